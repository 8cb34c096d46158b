' Fetches a plain-text list of the latest published version for each program and returns one
' program's listed version only when it is newer than the running version; otherwise it returns an
' empty string. Each CheckUpdate overload works out a program name and a three-part version, then
' passes them to the first overload. That overload refills the shared dictionary through
' BuildDictionary before NewExists reads it, so this order must hold. Network, parsing and
' comparison failures all end in an empty result.
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.IO

Public Class clsUpdate

    Private Const VersionFile As String = "http://versions.example/Versions.txt"

    Private Shared dict As Dictionary(Of String, String)

#Region "Methods"

    ''' <summary>
    ''' Returns the listed version string when an update exists and String.Empty otherwise; every
    ''' early exit and every caught exception gives the empty string.
    ''' </summary>
    Public Shared Function CheckUpdate(ProgName As String, CurrentVersion As String) As String
        Dim Ret As String
        Try
            'just bail if there's no connection available anyway
            If Not NetworkInterface.GetIsNetworkAvailable Then
                Return String.Empty
            End If
            'the file is strictly formatted for easy processing
            If Not BuildDictionary() Then
                Return String.Empty
            End If
            'If file broken or program not listed / no update
            If Not dict.ContainsKey(ProgName) Then
                Return String.Empty
            End If
            'Allow for versioning ;-)
            If dict(ProgName) = CurrentVersion Then
                Return String.Empty
            End If
            'Check if the new version is actually new
            Dim newVersion As String = dict(ProgName)
            If Not NewExists(ProgName, CurrentVersion) Then
                Return String.Empty
            End If
            Ret = newVersion
        Catch ex As Exception
            clsError.ShowError(ex)
            Ret = String.Empty
        End Try
        Return Ret
    End Function

    Public Shared Function CheckUpdate(assembly As Reflection.Assembly) As String
        Dim nameElements As String() = assembly.FullName.Split(",")
        Dim ProgName As String = nameElements(0)
        Dim versionElements As String() = nameElements(1).Split("=")(1).Split(".")
        Dim CurVersion As String = String.Join(".", {versionElements(0), versionElements(1), versionElements(2)})
        Return CheckUpdate(ProgName, CurVersion)
    End Function

    Public Shared Function CheckUpdate() As String
        Dim ver As Version = My.Application.Info.Version
        Dim vers As String = $"{ver.Major}.{ver.Minor}.{ver.Build}"
        Return CheckUpdate(My.Application.Info.ProductName, vers)
    End Function

    Private Shared Function BuildDictionary() As Boolean
        Dim streamOK As Boolean = False
        Try
            dict = New Dictionary(Of String, String)
            Using wClient As New WebClient()
                Dim stream As Stream
                Dim lines As String()
                Try
                    wClient.Headers.Add("User-Agent: Other")
                    ' A failed request returns False without reporting an error.
                    stream = wClient.OpenRead(VersionFile)
                Catch ex As Exception
                    Return False
                End Try
                ' Closing the response, also when reading fails, frees its connection for the next
                ' check.
                Using tstream As New StreamReader(stream)
                    While tstream.Peek() >= 0
                        ' An empty separator array splits on whitespace, so only lines of exactly
                        ' two tokens, name then version, are kept. A repeated name makes Add
                        ' throw; the outer handler reports it, and the result is True only if an
                        ' earlier line was stored.
                        lines = tstream.ReadLine().Split(New [Char]() {})
                        If lines.Count = 2 Then
                            dict.Add(lines(0), lines(1))
                            streamOK = True
                        End If
                    End While
                End Using
            End Using
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return streamOK
    End Function

    Private Shared Function NewExists(ProgName As String, CurrentVersion As String) As Boolean

        Try
            Dim cva As String() = CurrentVersion.Split(".")
            Dim nva As String() = dict(ProgName).Split(".")

            ' Parts compare as integers in the order major, minor, build. For example, current
            ' 1.2.9 against listed 1.10.0 ties on 1, then 2 < 10 gives True. Equal versions reach
            ' the final False, and so do non-numeric or missing parts, through the handler.
            If CInt(cva(0)) > CInt(nva(0)) Then
                Return False
            End If
            If CInt(cva(0)) < CInt(nva(0)) Then
                Return True
            End If
            If CInt(cva(1)) > CInt(nva(1)) Then
                Return False
            End If
            If CInt(cva(1)) < CInt(nva(1)) Then
                Return True
            End If
            If CInt(cva(2)) > CInt(nva(2)) Then
                Return False
            End If
            If CInt(cva(2)) < CInt(nva(2)) Then
                Return True
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return False

    End Function

#End Region

End Class
