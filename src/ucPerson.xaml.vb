' Lets the user search people by name and view one person's awards, all inside the one list
' lstPersons. Pressing Enter in txtPerson, or Backspace or XButton1 in the list, builds a LIKE
' pattern (wrapped in % when rbContains is checked). SearchPerson then fills the list with
' ListBoxItems that hold the name as Content and the PersonID as Tag. Double-clicking such an item
' replaces the list with a bold heading plus one TextBlock per Awards row, each built by ListAward
' from two further lookups. Escape clears the box and the list.
Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class ucPerson
    ''' <summary>
    ''' Name of the person whose awards are on show; set only on double-click and used in the
    ''' heading.
    ''' </summary>
    Private m_Nominee As String

    ''' <summary>
    ''' Adds one award line for a row of Awards, looking up the category name and movie title by ID
    ''' and ending the line with nominatedTag or winTag depending on won.
    ''' </summary>
    Private Sub ListAward(ByVal year As String, ByVal categoryID As Integer,
                          ByVal movieID As Integer, ByVal won As Boolean)
        Try
            Dim category As String
            Dim movie As String
            Dim awardTag As String

            ' Get the year's category winner.
            Using cn As New SQLiteConnection(modCommon.g_connectionstring)
                cn.Open()

                Dim cmdtext As String
                cmdtext = "SELECT CategoryName FROM Categories WHERE CategoryID = @categoryID"
                Using cmd As New SQLiteCommand(cmdtext, cn)
                    cmd.Parameters.AddWithValue("@categoryID", categoryID)
                    Using rdr As SQLiteDataReader = cmd.ExecuteReader()
                        ' Only the first matching row is read.
                        rdr.Read()
                        category = rdr.GetString(0)
                    End Using
                End Using

                ' Get the movie name
                cmdtext = "SELECT Title FROM Movies WHERE MovieID = @movieID"
                Using cmd2 As New SQLiteCommand(cmdtext, cn)
                    cmd2.Parameters.AddWithValue("@movieID", movieID)
                    movie = clsTitleCase.ToTitleCase(CStr(cmd2.ExecuteScalar()))
                End Using

                awardTag = nominatedTag
                If won Then
                    awardTag = winTag
                End If

                Dim forMovie As String = String.Empty
                ' With an empty title the "for" part is left out, so the format below then leaves
                ' two spaces before the tag.
                If movie <> String.Empty Then
                    forMovie = String.Format("for {0}", movie)
                End If

                ' For example, year "1999", category "Best Actor" and title "Some Film" give "1999
                ' Best Actor for Some Film " followed by the tag.
                Dim strAward As String = String.Format("{0} {1} {2} {3}",
                                                       year, category, forMovie, awardTag)
                Dim tbAward = New TextBlock With {.Text = strAward}
                ' Won awards stand out in bold italic; nominations keep the default style.
                If won Then
                    tbAward.FontWeight = FontWeights.Bold
                    tbAward.FontStyle = FontStyles.Italic
                End If

                lstPersons.Items.Add(tbAward)
            End Using

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only person rows are ListBoxItems, while the heading and award lines are bare TextBlocks, so
    ''' this handler tells the two views apart by the selected item's type.
    ''' </summary>
    Private Sub lstPersons_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) _
                Handles lstPersons.MouseDoubleClick
        Try
            If lstPersons.SelectedIndex >= 0 Then
                If TypeOf lstPersons.SelectedItem Is ListBoxItem Then
                    Dim li As ListBoxItem = CType(lstPersons.SelectedItem, ListBoxItem)
                    m_Nominee = CStr(li.Content)
                    ' SearchPerson stored the PersonID in Tag, so it converts straight back to an
                    ' Integer.
                    Dim NomineeID As Integer = CInt(li.Tag)

                    ' Clearing the list drops the search results; Backspace or XButton1 in the
                    ' list runs the search again to bring them back.
                    lstPersons.Items.Clear()

                    Dim tbTitle As New TextBlock()
                    tbTitle.Text = String.Format("Awards for {0}", m_Nominee)
                    tbTitle.FontWeight = FontWeights.Bold
                    tbTitle.FontSize = 14
                    lstPersons.Items.Add(tbTitle)

                    ' Find the person's awards.
                    Using cn As New SQLiteConnection(modCommon.g_connectionstring)
                        cn.Open()

                        Dim cmdtext As String =
                            "SELECT Year, CategoryID, MovieID, Won FROM Awards " +
                            "WHERE NomineeID = @nomineeID"
                        Using cmd As New SQLiteCommand(cmdtext, cn)
                            cmd.Parameters.AddWithValue("@nomineeID", NomineeID)
                            Using rdr As SQLiteDataReader = cmd.ExecuteReader()
                                ' Each award calls ListAward, which opens its own connection while
                                ' this reader is still open; with no ORDER BY, rows come in
                                ' whatever order SQLite returns them.
                                While rdr.Read()
                                    Dim year As String = rdr.GetString(0)
                                    Dim cat As Integer = rdr.GetInt32(1)
                                    Dim mov As Integer = rdr.GetInt32(2)
                                    ' Won is stored as an integer; only 1 counts as a win, and any
                                    ' other value shows as a nomination.
                                    Dim won As Boolean = rdr.GetInt32(3) = 1
                                    ListAward(year, cat, mov, won)
                                End While
                            End Using
                        End Using
                    End Using
                Else
                    ' Double-clicking the heading or an award line opens winXyzzy as a modal
                    ' dialog owned by the main window.
                    Dim w As New winXyzzy() With {.Owner = My.Application.MainWindow}
                    w.ShowDialog()
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub scroller_PreviewMouseWheel(sender As Object, e As System.Windows.Input.MouseWheelEventArgs) _
                Handles scroller.PreviewMouseWheel
        ' Subtracting Delta means a wheel turn away from the user (positive Delta, e.g. 120)
        ' lowers the offset by 120 and scrolls up. A turn toward the user raises it and scrolls
        ' down.
        scroller.ScrollToVerticalOffset(scroller.VerticalOffset - e.Delta)
    End Sub

    ''' <summary>
    ''' Replaces the list with every person whose name matches the LIKE pattern; callers add any %
    ''' wildcards, so without them the text must match the whole name.
    ''' </summary>
    Private Sub SearchPerson(ByVal searcharg As String)
        Try
            lstPersons.Items.Clear()
            Using cn = New SQLiteConnection(modCommon.g_connectionstring)
                cn.Open()

                Dim cmdtext As String

                ' Search.
                cmdtext = "SELECT PersonName, PersonID " +
                            "From Persons " +
                            "WHERE PersonName LIKE @searcharg"
                Using cmd = New SQLiteCommand(cmdtext, cn)
                    cmd.Parameters.AddWithValue("@searcharg", searcharg)

                    Using r As SQLiteDataReader = cmd.ExecuteReader()
                        While r.Read()
                            Dim name As String = r.GetString(0)
                            Dim id As Integer = r.GetInt32(1)

                            ' The name goes in Content for display and the PersonID in Tag, which
                            ' the double-click handler reads back.
                            Dim li As New ListBoxItem
                            li.Content = name
                            li.Tag = id
                            lstPersons.Items.Add(li)
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub txtPerson_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) _
                    Handles txtPerson.KeyUp
        Try
            ' Searches only on Enter and only when the box holds more than whitespace, so an empty
            ' search never clears the list here.
            If e.Key = Key.Return AndAlso txtPerson.Text.Trim().Length > 0 Then
                Dim searcharg As String = txtPerson.Text.Trim()

                ' Specified or contains.
                If rbContains.IsChecked Then
                    ' Contains mode wraps the text, so "ann" becomes "%ann%"; otherwise the
                    ' trimmed text must equal the whole name.
                    searcharg = String.Format("%{0}%", searcharg)
                End If

                SearchPerson(searcharg)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The preview event catches Escape from any child, including the text box and the list.
    ''' </summary>
    Private Sub ucPerson_PreviewKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.PreviewKeyUp
        Try
            If e.Key = Key.Escape Then
                txtPerson.Text = String.Empty
                lstPersons.Items.Clear()
                txtPerson.Focus()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub lstPersons_PreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) _
                Handles lstPersons.PreviewKeyDown
        Try
            ' Backspace goes back from the awards view to fresh results; unlike Enter, it also
            ' runs on empty text, where Contains mode gives "%%", which matches every name.
            If e.Key = Key.Back Then
                Dim searcharg As String = txtPerson.Text.Trim()

                ' SPECIFIED OR CONTAINS.
                If rbContains.IsChecked Then
                    searcharg = String.Format("%{0}%", searcharg)
                End If

                SearchPerson(searcharg)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub lstPersons_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) _
                Handles lstPersons.MouseDown
        Try
            ' The XButton1 mouse button does the same return to the results as Backspace.
            If e.ChangedButton = MouseButton.XButton1 Then
                Dim searcharg As String = txtPerson.Text.Trim()

                ' SPECIFIED OR CONTAINS.
                If rbContains.IsChecked Then
                    searcharg = String.Format("%{0}%", searcharg)
                End If

                SearchPerson(searcharg)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
