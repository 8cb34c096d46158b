Namespace ProfilerData

    ''' <summary>
    ''' One profile of the collection export.
    ''' </summary>
    Public Class clsProfile

        Public ID As String
        Public Title As String
        ''' <summary>
        ''' Empty when the export has no original title.
        ''' </summary>
        Public OriginalTitle As String
        Public ProductionYear As String
        ''' <summary>
        ''' The film review on the five-star scale, half the export's 0 to 10; 0 when not reviewed.
        ''' </summary>
        Public ReviewMovie As Double

    End Class

End Namespace
