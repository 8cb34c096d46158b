' Reads award rows from an SQLite database on a background task, groups them by person name, and
' shows every person with more than one row in a tree under a single root item. The tree has count
' groups in descending order, then the persons in each group, then one line per award, with wins
' in bold. The two radio buttons clear the root and reload with or without a winners-only filter.
' m_LatestAwards lets only the newest load fill the tree. The context-menu items hand their work
' to a one-shot DispatcherTimer that expands or collapses levels, and StatisticsDone is raised
' once a build has finished.
Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading

Public Class ucStatistics
    ''' <summary>
    ''' One award row for a person; Year is held as the string read from the database column.
    ''' </summary>
    Public Structure StructPerson
        Public Title As String
        Public Year As String
        Public Category As String
        Public Won As Boolean
    End Structure

    ''' <summary>
    ''' The header is picked from the state of rbAll after each build or collapse; "more than once"
    ''' matches the count &gt; 1 filter in BuildPersonTree.
    ''' </summary>
    Private Const RootHeaderNominations = "Number of times a person (or company) has been nominated more than once"
    Private Const RootHeaderWins = "Number of times a person (or company) has won more than once"

    ''' <summary>
    ''' Used as a one-shot timer: the menu handlers set Tag to "Names" or "Numbers" and start it,
    ''' and the first tick stops it, so the disabled root with its "Working ..." header can be drawn
    ''' before the tree is walked.
    ''' </summary>
    Private WithEvents m_DispTimer As New DispatcherTimer
    ''' <summary>
    ''' The only top-level item of tvPersons, added once in Loaded; its children are count groups,
    ''' their children persons, and theirs award lines.
    ''' </summary>
    Private m_PersonRoot As New TreeViewItem
    ''' <summary>
    ''' Set by the radio handlers before each load, then read inside the background task of
    ''' GetPersonStats to choose the WHERE clause.
    ''' </summary>
    Private m_WinnersOnly As Boolean = False
    ''' <summary>
    ''' The list of the latest load; a build for any other list is dropped.
    ''' </summary>
    Private m_LatestAwards As SortedList(Of String, List(Of StructPerson))
    Public Event StatisticsDone()

    ''' <summary>
    ''' Depth-first search of the visual tree that returns the first ScrollViewer found, o itself
    ''' included, or Nothing if there is none or an error was shown.
    ''' </summary>
    Private Function GetScrollViewer(o As DependencyObject) As ScrollViewer
        Try
            ' Return the DependencyObject if it is a ScrollViewer.
            If TypeOf o Is ScrollViewer Then
                Return CType(o, ScrollViewer)
            End If
            For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(o) - 1
                Dim child As DependencyObject = VisualTreeHelper.GetChild(o, i)
                Dim result As ScrollViewer = Me.GetScrollViewer(child)
                If result IsNot Nothing Then
                    Return result
                End If
            Next
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try

        Return Nothing
    End Function

    Private Sub ScrollToTop()
        Try
            ' Layout is forced first so the template and newly added items are in the visual tree
            ' before the search runs.
            Me.tvPersons.UpdateLayout()
            Dim scroller = GetScrollViewer(Me.tvPersons)
            If scroller IsNot Nothing Then
                scroller.ScrollToTop()
            End If
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' With "Numbers" every count group is collapsed, so only counts show; with "Names" groups are
    ''' expanded and every person is collapsed, so names show; any other value expands both levels.
    ''' The root is then re-enabled and given back the header the menu handler replaced.
    ''' </summary>
    Private Sub Collapse(Type As String)
        Try
            For Each child As TreeViewItem In Me.m_PersonRoot.Items
                child.IsExpanded = Type <> "Numbers"
                ' The inner loop runs only for expanded groups, so "Numbers" leaves the persons'
                ' own state untouched.
                If child.IsExpanded Then
                    For Each subChild As TreeViewItem In child.Items
                        subChild.IsExpanded = Type <> "Names"
                    Next
                End If
            Next
            Me.m_PersonRoot.IsExpanded = True
            Me.m_PersonRoot.IsEnabled = True
            If Me.rbAll.IsChecked Then
                Me.m_PersonRoot.Header = ucStatistics.RootHeaderNominations
            Else
                Me.m_PersonRoot.Header = ucStatistics.RootHeaderWins
            End If
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuCollapsToNames_Click(sender As Object, e As RoutedEventArgs) Handles mnuCollapsToNames.Click
        Try
            ' The root is disabled and deselected while the deferred collapse is pending; the tick
            ' restores it.
            Me.m_PersonRoot.IsEnabled = False
            Me.m_PersonRoot.IsSelected = False
            Me.m_PersonRoot.Header = "Working ..."
            Me.m_DispTimer.Tag = "Names"
            Me.m_DispTimer.Start()
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuCollapsToNumbers_Click(sender As Object, e As RoutedEventArgs) Handles mnuCollapsToNumbers.Click
        Try
            Me.m_PersonRoot.IsEnabled = False
            Me.m_PersonRoot.IsSelected = False
            Me.m_PersonRoot.Header = "Working ..."
            Me.m_DispTimer.Tag = "Numbers"
            Me.m_DispTimer.Start()
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub m_DispTimer_Tick(sender As Object, e As EventArgs) Handles m_DispTimer.Tick
        Try
            ' Stopping first makes the handler run once per Start; Tag is an Object and is
            ' converted to String for Collapse.
            Me.m_DispTimer.Stop()
            Collapse(Me.m_DispTimer.Tag)
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The counting runs on the thread pool; after the Await, the tree is built on the UI thread,
    ''' since the await resumes on the dispatcher context it was started from. For example, a person
    ''' with 3 rows ends up under "3 nominations", or "3 wins" when rbWinners was checked at build
    ''' time.
    ''' </summary>
    Private Async Sub BuildPersonTree(listAwards As SortedList(Of String, List(Of StructPerson)))
        Try
            ' How many times was a person nominated ?
            Dim slDuplicates As New SortedList(Of Integer, List(Of String))

            Await Task.Run(
                Sub()
                    For i As Integer = 0 To listAwards.Count - 1
                        Dim personName As String = listAwards.Keys(i)
                        ' The count is the key, so groups sort numerically, e.g. 10 after 9.
                        Dim count As Integer = listAwards.Values(i).Count
                        If count > 1 Then
                            If slDuplicates.ContainsKey(count) Then
                                slDuplicates.Item(count).Add(personName)
                            Else
                                Dim l As New List(Of String)
                                l.Add(personName)
                                slDuplicates.Add(count, l)
                            End If
                        End If
                    Next
                End Sub)
            ' A newer load has cleared the root since this one started, so its groups are not added.
            If listAwards IsNot Me.m_LatestAwards Then Return

            ' Add to tree view
            For i As Integer = slDuplicates.Count - 1 To 0 Step -1
                Dim tviPerNo As New TreeViewItem
                If Me.rbAll.IsChecked Then
                    tviPerNo.Header = $"{slDuplicates.Keys(i)} nominations"
                Else
                    tviPerNo.Header = $"{slDuplicates.Keys(i)} wins"
                End If
                tviPerNo.IsExpanded = True
                Dim persons As List(Of String) = slDuplicates.Values(i)
                Dim person As String
                ' Names inside a group come out in ascending order because listAwards was walked
                ' in its sorted key order.
                For Each person In persons
                    Dim tvPerson As New TreeViewItem
                    Dim tbPerson As New TextBlock
                    tbPerson.Text = person
                    tvPerson.Header = tbPerson

                    Dim listPerson = listAwards(person)
                    For Each struct In listPerson
                        Dim tvAward As New TreeViewItem
                        Dim tbAward As New TextBlock
                        tbAward.Text = $"{struct.Category}: {struct.Title} ({struct.Year})"
                        ' A person is bold if any of their rows is a win; in winners-only mode
                        ' every row and person is bold.
                        If struct.Won Then
                            tbAward.FontWeight = FontWeights.Bold
                            tbPerson.FontWeight = FontWeights.Bold
                        End If
                        tvAward.Header = tbAward
                        tvPerson.Items.Add(tvAward)
                    Next
                    tviPerNo.Items.Add(tvPerson)
                Next
                Me.m_PersonRoot.Items.Add(tviPerNo)
            Next

            If Me.rbAll.IsChecked Then
                Me.m_PersonRoot.Header = ucStatistics.RootHeaderNominations
            Else
                Me.m_PersonRoot.Header = ucStatistics.RootHeaderWins
            End If
            Me.ScrollToTop()

            ' ContextIdle lets pending layout and rendering finish before StatisticsDone is
            ' raised.
            Await Me.Dispatcher.BeginInvoke(New Action(Sub() RaiseEvent StatisticsDone()), DispatcherPriority.ContextIdle)
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A fresh list is stored as the latest before the query starts, so a build from an earlier,
    ''' still-running load sees the mismatch and adds nothing. Once the rows are read,
    ''' BuildPersonTree runs back on the UI thread.
    ''' </summary>
    Private Async Sub GetPersonStats()
        Try
            Dim listAwards = New SortedList(Of String, List(Of StructPerson))
            Me.m_LatestAwards = listAwards
            Await Task.Run(
                Sub()
                    Using con As New SQLiteConnection(g_connectionstring)
                        con.Open()
                        Dim winnersWhere = String.Empty
                        If Me.m_WinnersOnly Then
                            winnersWhere = "WHERE Awards.Won = 1 "
                        End If
                        ' The statement is built only from fixed text; the optional WHERE clause
                        ' sits between the joins and the ORDER BY.
                        Dim sql$ = $"SELECT Movies.Title, Awards.Year, Persons.PersonName, Categories.CategoryName, Awards.Won FROM Awards " &
                                   $" JOIN Movies ON Movies.MovieID = Awards.MovieID JOIN Persons ON Persons.PersonID = Awards.NomineeID JOIN Categories ON Categories.CategoryID = Awards.CategoryID " &
                                    $"{winnersWhere}" &
                                    $"ORDER BY Persons.PersonName ASC"
                        Using cmd As New SQLiteCommand(sql, con)
                            Using rdr As SQLiteDataReader = cmd.ExecuteReader
                                Dim movieTitle As String
                                Dim movieYear As String
                                Dim personName As String
                                Dim categoryName As String
                                Dim won As Boolean
                                Do While rdr.Read
                                    movieTitle = clsTitleCase.ToTitleCase(rdr.GetString(0))
                                    movieYear = rdr.GetString(1)
                                    personName = rdr.GetString(2)
                                    categoryName = rdr.GetString(3)
                                    ' The integer column becomes a Boolean: zero is False, any
                                    ' other value is True.
                                    won = rdr.GetInt32(4)
                                    Dim struct As StructPerson
                                    struct.Title = movieTitle
                                    struct.Year = movieYear
                                    struct.Category = categoryName
                                    struct.Won = won
                                    ' Rows are grouped by the exact person name string, so names
                                    ' differing only in case or spacing form separate entries.
                                    If listAwards.ContainsKey(personName) Then
                                        listAwards(personName).Add(struct)
                                    Else
                                        Dim list As New List(Of StructPerson)
                                        list.Add(struct)
                                        listAwards.Add(personName, list)
                                    End If
                                Loop
                            End Using
                        End Using
                    End Using
                End Sub)   ' End of run
            Me.BuildPersonTree(listAwards)
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub rbAll_Click(sender As Object, e As RoutedEventArgs) Handles rbAll.Click
        Try
            Me.m_WinnersOnly = False
            ' Old groups are removed before the refill, and a load still running is dropped, so
            ' results of the two filters never mix.
            Me.m_PersonRoot.Items.Clear()
            Me.m_PersonRoot.Header = "Working ..."
            Me.GetPersonStats()
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub rbWinners_Click(sender As Object, e As RoutedEventArgs) Handles rbWinners.Click
        Try
            Me.m_WinnersOnly = True
            Me.m_PersonRoot.Items.Clear()
            Me.m_PersonRoot.Header = "Working ..."
            Me.GetPersonStats()
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only an item with no children opens the winXyzzy dialog, modal and owned by the main window;
    ''' group and person items with children are ignored.
    ''' </summary>
    Private Sub tvPersons_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles tvPersons.MouseDoubleClick
        Try
            Dim tvi As TreeViewItem = Me.tvPersons.SelectedItem
            If Not IsNothing(tvi) Then
                If tvi.Items.Count = 0 Then
                    Dim wXyzzy As New winXyzzy
                    wXyzzy.Owner = My.Application.MainWindow
                    wXyzzy.ShowDialog()
                End If
            End If
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub ucStatistics_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Try
            ' Loaded can fire again when the control is re-shown; the Items check makes sure the
            ' root is added and the first load started only once.
            If Me.tvPersons.Items.Count = 0 Then
                ' 100 ms delay between a menu click and the collapse it starts.
                Me.m_DispTimer.Interval = New TimeSpan(0, 0, 0, 0, 100)
                Me.m_PersonRoot.Header = "Working ..."
                Me.m_PersonRoot.IsExpanded = True
                Me.tvPersons.Items.Add(Me.m_PersonRoot)
                Me.GetPersonStats()
            End If
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

End Class
