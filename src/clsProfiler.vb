''' <summary>
''' Talks to the running DVD Profiler, where the collection comes from.
''' </summary>
Public Class clsProfiler

    ''' <summary>
    ''' The ProgId of DVD Profiler's automation object.
    ''' </summary>
    Private Const ProgID As String = "DVDProfiler.Application"

#Region "Methods"

    ''' <summary>
    ''' Asks DVD Profiler to select the profile with this ID.
    ''' </summary>
    Public Shared Sub SelectProfile(uniqueID As String)
        Try
            Dim profiler As Object = CreateObject(ProgID)
            profiler.SelectProfile(uniqueID)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

#End Region

End Class
