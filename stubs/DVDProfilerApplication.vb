' Stand-in for DVD Profiler's automation object, the Windows host program that the collection
' comes from; it is not rebuilt. The tests compile it in, the program does not. CreateObject finds
' it by its ProgId; it only keeps the profile ID it was asked to select.
Imports System.Runtime.InteropServices

<ProgId("DVDProfiler.Application")>
Public Class DVDProfilerApplication

    ''' <summary>
    ''' The profile ID of the last SelectProfile call, for a caller to see.
    ''' </summary>
    Public Shared SelectedID As String

    Public Sub SelectProfile(ID As String)
        SelectedID = ID
    End Sub

End Class
