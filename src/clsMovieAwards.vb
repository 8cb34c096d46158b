Imports System.Data.SQLite

''' <summary>
''' Reads the awards of one film.
''' </summary>
Public Class clsMovieAwards

#Region "Methods"

    ''' <summary>
    ''' Returns the film's awards keyed by category name and winTag or nominatedTag, e.g.
    ''' "ACTOR (Winner)", each with the names of that award's nominees. It opens its own
    ''' connection, so it can run on a worker thread.
    ''' </summary>
    Public Shared Function GetMovieAwards(movieID As Integer, title As String) As Dictionary(Of String, List(Of String))
        Dim ret As New Dictionary(Of String, List(Of String))
        Try
            Dim awards As New List(Of clsAward)
            Using cn As New SQLiteConnection(g_connectionstring)
                cn.Open()
                Dim sql As String = "SELECT Awards.Year, Categories.CategoryName, Persons.PersonName, Awards.Won FROM Awards " &
                                    "JOIN Categories ON Awards.CategoryID = Categories.CategoryID " &
                                    "JOIN Persons ON Awards.NomineeID = Persons.PersonID " &
                                    "WHERE Awards.MovieID = @movieID ORDER BY Awards.Year, Categories.CategoryName"
                Using cm As New SQLiteCommand(sql, cn)
                    cm.Parameters.AddWithValue("@movieID", movieID)
                    Using dr As SQLiteDataReader = cm.ExecuteReader
                        Do While dr.Read
                            awards.Add(New clsAward(title, dr.GetString(0), dr.GetString(1), dr.GetString(2), dr.GetInt32(3) = 1))
                        Loop
                    End Using
                End Using
            End Using

            For Each award As clsAward In awards
                Dim key As String = String.Format("{0} {1}", award.Category, If(award.Won, winTag, nominatedTag))
                If Not ret.ContainsKey(key) Then ret.Add(key, New List(Of String))
                ret(key).Add(award.Nominee)
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return ret
    End Function

#End Region

End Class
