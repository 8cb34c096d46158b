' Lets the user search movie titles in a SQLite database and then open one movie's awards inside
' the same list box. Pressing Enter in the search box, Backspace in the list, or the mouse back
' button each builds a LIKE pattern from the text and calls SearchMovie. SearchMovie fills the
' list with ListBoxItems tagged with movie ids. Double-clicking one of those items replaces the
' list with that movie's award categories and nominees, and running the search again is how the
' user returns to the results. Escape clears both the box and the list.
Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class ucMovies

    Private Sub lstMovies_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles lstMovies.MouseDoubleClick
        Try
            If lstMovies.SelectedIndex >= 0 Then

                ' Only search results are ListBoxItems. After a drill-down the rows are TextBlocks
                ' and tab-prefixed strings, so a double-click there goes to the Else branch.
                If TypeOf lstMovies.SelectedItem Is ListBoxItem Then
                    Dim lstItem As System.Windows.Controls.ListBoxItem = CType(lstMovies.SelectedItem, ListBoxItem)

                    Dim movieid As Integer = CInt(lstItem.Tag)
                    ' Content is the "Title (Year)" string that SearchMovie formatted, so that
                    ' combined text, not the bare title, is passed on as the movie name.
                    Dim movieName As String = CStr(lstItem.Content)
                    Dim movieBox As New TextBlock With {.Text = movieName, .FontWeight = FontWeights.Bold, .FontSize = 14}

                    ' Clearing the list throws away the search results; a new search is the only
                    ' way to get them back.
                    lstMovies.Items.Clear()
                    lstMovies.Items.Add(movieBox)

                    Dim movieAwards As Dictionary(Of String, List(Of String)) = clsMovieAwards.GetMovieAwards(movieid, movieName)

                    ' Loop through the movies awards
                    For Each categoryName As String In movieAwards.Keys
                        Dim awardText As New TextBlock With {.Text = categoryName}
                        ' Category keys ending with winTag are shown bold italic, and the others
                        ' stay plain.
                        If categoryName.EndsWith(winTag) Then
                            awardText.FontStyle = FontStyles.Italic
                            awardText.FontWeight = FontWeights.Bold
                        End If

                        lstMovies.Items.Add(awardText)

                        For Each nominee As String In movieAwards.Item(categoryName)
                            ' The tab prefix makes each nominee read as indented under the
                            ' category added just before it.
                            lstMovies.Items.Add(vbTab & nominee)
                        Next
                    Next
                Else
                    Dim w As New winXyzzy With {.Owner = My.Application.MainWindow}
                    w.ShowDialog()
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub scroller_PreviewMouseWheel(sender As Object, e As MouseWheelEventArgs) Handles scroller.PreviewMouseWheel
        ' Rolling the wheel up gives a positive Delta, so subtracting it moves the offset toward
        ' the top.
        scroller.ScrollToVerticalOffset(scroller.VerticalOffset - e.Delta)
    End Sub

    Private Sub SearchMovie(ByVal searcharg As String)
        Try
            lstMovies.Items.Clear()
            Using conn As New SQLiteConnection(g_connectionstring)
                conn.Open()

                ' LIMIT 100 caps the rows returned. The pattern is bound as a parameter, so
                ' wildcards come only from the text the caller passes in.
                Const sqlSelect As String = "SELECT Title, MovieId, Year FROM Movies Where Title LIKE @searcharg LIMIT 100"
                Using dbcmd As New SQLiteCommand(sqlSelect, conn)
                    dbcmd.Parameters.AddWithValue("@searcharg", searcharg)

                    Using reader As SQLiteDataReader = dbcmd.ExecuteReader()
                        While reader.Read()
                            Dim title As String = clsTitleCase.ToTitleCase(reader.GetString(0))
                            Dim id As Integer = reader.GetInt32(1)
                            Dim year As String = reader.GetString(2)

                            Dim lstItem As New ListBoxItem()
                            lstItem.Content = String.Format("{0} ({1})", title, year)
                            lstItem.Tag = id
                            lstMovies.Items.Add(lstItem)
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub txtMovie_KeyUp(sender As Object, e As KeyEventArgs) Handles txtMovie.KeyUp
        Try
            If e.Key = Key.Enter AndAlso txtMovie.Text.Trim().Length > 0 Then
                Dim searchArg As String = txtMovie.Text.Trim()
                ' In contains mode, "star" becomes "%star%". Otherwise the trimmed text goes to
                ' LIKE as typed, so it has to match the whole title.
                If rbContains.IsChecked Then searchArg = String.Format("%{0}%", searchArg)

                SearchMovie(searchArg)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub ucMovies_PreviewKeyUp(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyUp
        Try
            If e.Key = Key.Escape Then
                txtMovie.Text = String.Empty
                lstMovies.Items.Clear()
                txtMovie.Focus()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub lstMovies_KeyDown(sender As Object, e As KeyEventArgs) Handles lstMovies.KeyDown
        Try
            If e.Key = Key.Back Then
                ' Unlike the Enter path, empty text is not rejected here. In contains mode it
                ' becomes "%%", which matches every title up to the 100-row limit.
                Dim searchArg As String = txtMovie.Text.Trim()
                If rbContains.IsChecked Then searchArg = String.Format("%{0}%", searchArg)

                SearchMovie(searchArg)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub lstMovies_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles lstMovies.MouseDown
        Try
            ' XButton1 is the mouse back button, and like Backspace it rebuilds the results from
            ' the current search text.
            If e.ChangedButton = MouseButton.XButton1 Then
                Dim searchArg As String = txtMovie.Text.Trim()
                If rbContains.IsChecked Then searchArg = String.Format("%{0}%", searchArg)

                SearchMovie(searchArg)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
