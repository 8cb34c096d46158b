Public Class clsAward

    Public Movie As String
    Public Year As String
    Public Category As String
    Public Nominee As String
    Public Won As Boolean

    ''' <summary>
    ''' Parameters share the field names, so Me. is needed to reach the fields. VB ignores case, so
    ''' Me.won is the Won field.
    ''' </summary>
    Public Sub New(ByVal Movie As String, Year As String, Category As String, nominee As String, Won As Boolean)
        Me.Movie = Movie
        Me.Year = Year
        Me.Category = Category
        Me.Nominee = nominee
        Me.won = won
    End Sub

End Class
