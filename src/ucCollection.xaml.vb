''' <summary>
''' Shows a tree of a collection's titles that have Oscar records, each with its rating, award
''' categories and nominees, filtered by category and by winners. Load starts ProData reading the
''' file and fills the category list. When ProData reports completion, Run clears the tree and runs
''' CollectMovies on a worker thread, which matches each profile against the SQLite Movies table and
''' gathers awards into m_MovieList and ratings and IDs into m_InfoDict. Back on the UI thread,
''' AddMovie builds one node per title from those two maps, and ShowNodes later hides nodes to match
''' the category box and the radio buttons. A right click offers selecting the profile, and the flag
''' menu writes the IDs of the visible titles to a list file.
''' </summary>
Class ucCollection
    Private m_DictMovies As Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' Keyed "title|year", or "title (original)|year" when there is an original title.
    ''' CollectMovies fills it for every profile, and AddMovie looks it up to get the rating and
    ''' unique ID. Only the first profile with a given key is kept.
    ''' </summary>
    Private m_InfoDict As Dictionary(Of String, InfoStruct)
    ''' <summary>
    ''' Empty means no category filter; ShowNodes tests this string, not the ID, to decide whether
    ''' to filter.
    ''' </summary>
    Private m_SelectedCategory As String = String.Empty
    ''' <summary>
    ''' Code of the chosen conflated category, 0 for any; it is passed to
    ''' clsCategories.GetExpandedCategoryNames to get the award names it covers.
    ''' </summary>
    Private m_SelectedCategoryID As Integer
    Private Structure InfoStruct
        Dim ID As String
        Dim Review As Double
    End Structure
    Private m_Dict As Dictionary(Of String, ProfilerData.clsProfile)
    Private m_List() As ProfilerData.ProData.TitleID
    ''' <summary>
    ''' Keyed by the text shown for a title, "title (year)" or "title (original) (year)", and
    ''' mapping award text to nominees. Being sorted, it sets the order of titles in the tree.
    ''' AddMovie relies on this key ending in the year in parentheses.
    ''' </summary>
    Private m_MovieList As SortedList(Of String, Dictionary(Of String, List(Of String)))
    Private m_objData As ProfilerData.ProData
    ''' <summary>
    ''' Single top node of tvMovies; ShowNodes reaches it as tvMovies.Items(0), and the flag export
    ''' walks its children.
    ''' </summary>
    Private m_Root As TreeViewItem
    ''' <summary>
    ''' Handlers are attached before LoadCategories, so setting its selection runs
    ''' cboCategories_SelectionChanged. The options panel stays disabled until Run has built the
    ''' tree.
    ''' </summary>
    Public Sub Load(Filename As String)
        Try
            dpOptions.IsEnabled = False
            m_objData = New ProfilerData.ProData
            AddHandler m_objData.ProgressChanged, AddressOf objData_ProgressChanged
            AddHandler m_objData.RunWorkerCompleted, AddressOf objData_RunWorkerCompleted
            AddHandler cboCategories.SelectionChanged, AddressOf cboCategories_SelectionChanged
            AddHandler rbAll.Checked, AddressOf rbAll_Checked

            pbarLoad.Value = 0
            m_objData.Load(Filename, "")
            LoadCategories()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub objData_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs)
        pbarLoad.Value = e.ProgressPercentage
    End Sub
    Private Sub objData_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Try
            ' Fresh maps on each completion keep a new load from mixing with earlier results; Run
            ' then does the slow matching off the UI thread.
            m_MovieList = New SortedList(Of String, Dictionary(Of String, List(Of String)))
            m_Dict = m_objData.ProfilerDictionary
            m_InfoDict = New Dictionary(Of String, InfoStruct)
            m_List = m_objData.TitleList
            Run()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Sub LoadCategories()
        Try
            cboCategories.Items.Clear()
            ' Deal with the "Any" category by hand. Its code is 0.
            Dim anyItem As New ComboBoxItem
            anyItem.Content = "Any category"
            ' Stored as a string, unlike the integer codes of the other items;
            ' cboCategories_SelectionChanged never reads the tag at index 0, so the type
            ' difference does not matter.
            anyItem.Tag = "0"
            cboCategories.Items.Add(anyItem)

            Dim arr() As Integer = clsCategories.GetConflatedCategories()
            Dim srt As SortedList(Of Integer, String) = clsCategories.CategoryList
            ' Only categories found both in CategoryList and in the conflated list are offered, in
            ' ascending code order, because CategoryList is a SortedList keyed by code.
            For kx As Integer = 0 To srt.Count - 1
                Dim name As String = srt.Values(kx)
                Dim code As Integer = srt.Keys(kx)
                If arr.Contains(code) Then
                    Dim item As New ComboBoxItem
                    item.Content = name
                    item.Tag = code
                    cboCategories.Items.Add(item)
                End If
            Next

            ' Selecting index 0 raises SelectionChanged, which applies the any-category filter.
            cboCategories.SelectedIndex = 0
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Builds one title node from a m_MovieList entry, parsing the title and year back out of the
    ''' display text to rebuild the m_InfoDict key. For "Casablanca (1942)" the last "(" is at 10,
    ''' so istart is 11, iend is 15, syear is "1942", stitle is "Casablanca" and skey is
    ''' "Casablanca|1942". A title with no m_InfoDict entry gets rating 0 and an empty ID.
    ''' </summary>
    Private Sub AddMovie(Movie As String, dictAwards As Dictionary(Of String, List(Of String)))
        Try
            Dim rating As Double = 0
            Dim istart As Integer = Movie.LastIndexOf("(") + 1
            Dim iend As Integer = Movie.LastIndexOf(")")
            Dim syear As String = Movie.Substring(istart, iend - istart)
            Dim stitle As String = Movie.Substring(0, istart - 1).Trim
            Dim skey As String = String.Format("{0}|{1}", stitle, syear)
            Dim sID As String = String.Empty
            If m_InfoDict.ContainsKey(skey) Then
                rating = m_InfoDict(skey).Review
                sID = m_InfoDict(skey).ID
            End If
            Dim star As New ucRating
            star.SetStars(rating)
            star.Margin = New Windows.Thickness(10, 0, 0, 0)
            Dim head As New StackPanel
            head.Orientation = Orientation.Horizontal
            Dim titem As New TextBlock With {
                .Text = Movie
            }
            head.Children.Add(titem)
            ' The rating control must stay second in the header panel, since the flag export reads
            ' Children(1) as ucRating.
            head.Children.Add(star)

            Dim node As New TreeViewItem
            node.Header = head
            ' The node starts expanded but is collapsed as soon as it gets an award, so only a
            ' title without awards is shown open.
            node.IsExpanded = True
            node.Tag = sID ' save the UniqueID
            AddHandler node.MouseDown, AddressOf MovieNode_MouseDown
            m_Root.Items.Add(node)

            ' Collect its awards
            For Each strCategory As String In dictAwards.Keys ' strCategory = "Best Actress in a supporting role (Nominated)"
                Dim subNode As New TreeViewItem
                Dim tblock As New TextBlock
                tblock.Text = strCategory
                ' Awards ending in winTag are drawn bold italic; ShowNodes uses the same test to
                ' find winners.
                If strCategory.EndsWith(winTag) Then
                    tblock.FontStyle = FontStyles.Italic
                    tblock.FontWeight = FontWeights.Bold
                End If
                subNode.Header = tblock
                node.Items.Add(subNode)
                node.IsExpanded = False
                ' One or more nominees for each award
                For Each strNominee As String In dictAwards(strCategory)
                    Dim subSubNode As New TreeViewItem
                    subSubNode.Header = strNominee
                    subNode.Items.Add(subSubNode)
                    ' Each award node is expanded so its nominees show as soon as the title is
                    ' opened.
                    subNode.IsExpanded = True
                Next
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub cboCategories_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Try
            ' Index 0 is the any-category item; other items carry their integer code in Tag.
            If cboCategories.SelectedIndex > 0 Then
                m_SelectedCategory = CType(cboCategories.SelectedItem, ComboBoxItem).Content
                m_SelectedCategoryID = CType(cboCategories.SelectedItem, ComboBoxItem).Tag
            Else
                m_SelectedCategory = String.Empty
                m_SelectedCategoryID = 0
            End If
            ShowNodes(rbWinner.IsChecked.Value)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Runs on a worker thread started by Run, so it reaches the progress bar only through SetBar.
    ''' For each profile it records the rating and ID in m_InfoDict, then looks up the title (or
    ''' original title) and year in the Movies table. Each matching MovieID yields its awards from
    ''' clsMovieAwards; a profile with no match never reaches m_MovieList.
    ''' </summary>
    Private Sub CollectMovies()
        Try
            Using conn As SQLite.SQLiteConnection = New SQLite.SQLiteConnection(modCommon.g_connectionstring)
                conn.Open()
                ' The bar is updated every hundredth of the profiles, but at most every 5th: 1234
                ' profiles give steps 12, while 300 give 3, which becomes 5.
                Dim steps As Integer = m_Dict.Count \ 100
                If steps < 5 Then steps = 5
                For cx As Integer = 0 To m_Dict.Count - 1
                    If cx Mod steps = 0 Then
                        SetBar(cx)
                    End If
                    Dim profile As ProfilerData.clsProfile = m_Dict.Values(cx)
                    Dim stitle As String = profile.Title
                    Dim soriginal As String = profile.OriginalTitle
                    Dim syear As String = profile.ProductionYear

                    Dim info As New InfoStruct
                    info.Review = profile.ReviewMovie
                    info.ID = profile.ID
                    Dim key As String = String.Format("{0}|{1}", stitle, syear)
                    If soriginal <> String.Empty Then
                        key = String.Format("{0} ({1})|{2}", stitle, soriginal, syear)
                    End If
                    If m_InfoDict.ContainsKey(key) = False Then
                        m_InfoDict.Add(key, info)
                    End If
                    Dim sql As String
                    If soriginal <> String.Empty Then
                        ' LIKE without wildcards acts much as equality, except that SQLite's LIKE
                        ' ignores case for ASCII letters.
                        sql = "SELECT MovieID from Movies WHERE (Title LIKE @title Or Title LIKE @original) AND (Year LIKE @year)"
                    Else
                        sql = "SELECT MovieID from Movies WHERE Title LIKE @title AND Year LIKE @year"
                    End If
                    Using cmd As New SQLite.SQLiteCommand(sql, conn)
                        cmd.Parameters.AddWithValue("@title", stitle)
                        cmd.Parameters.AddWithValue("@year", syear)
                        cmd.Parameters.AddWithValue("@original", soriginal)
                        Using reader As SQLite.SQLiteDataReader = cmd.ExecuteReader()
                            Do While reader.Read()
                                ' Awards are fetched for each matching row, but only the first
                                ' row's awards are kept for a key, since later rows find the key
                                ' already present.
                                Dim dict As Dictionary(Of String, List(Of String)) = clsMovieAwards.GetMovieAwards(reader.GetInt32(0), stitle)

                                ' Build a key
                                Dim skey As String = String.Format("{0} ({1})", stitle, syear)
                                If soriginal <> String.Empty Then
                                    skey = String.Format("{0} ({1}) ({2})", stitle, soriginal, syear)
                                End If
                                If m_MovieList.ContainsKey(skey) = False Then
                                    m_MovieList.Add(skey, dict)
                                End If

                            Loop
                        End Using
                    End Using

                Next
            End Using
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub ContextMenuClick(sender As Object, e As RoutedEventArgs)
        Try
            ' The unique ID comes from the menu item's Tag, which MovieNode_MouseDown copies from
            ' the title node's Tag.
            Dim uniqueID As String = CType(sender, MenuItem).Tag
            clsProfiler.SelectProfile(uniqueID)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' This strips the trailing "(Winner)" or "(Nominated)". For example, "Best Director (Winner)"
    ''' gives "Best Director". Text without "(" reports an error and returns an empty string.
    ''' </summary>
    Private Function ExtractCategory(Data As String) As String
        Dim Category As String = String.Empty
        Try
            ' Using the last "(" keeps any parentheses earlier in the award name; Trim then drops
            ' the space before the suffix.
            Dim ipos As Integer = Data.LastIndexOf("(")
            Category = Data.Substring(0, ipos).Trim
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return Category
    End Function
    Private Sub mnuFlag_Click(sender As Object, e As RoutedEventArgs) Handles mnuFlagAll.Click, mnuFlagUnwatched.Click
        Try
            ' Get location of Flag files
            Dim strPath As String = CStr(Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Invelos Software\DVD Profiler").GetValue("PathFlagSets"))
            ' Build string
            Dim sb As New Text.StringBuilder
            Dim AllTitles As Boolean = (sender Is mnuFlagAll)
            ' Save a file
            Dim dlg As Microsoft.Win32.SaveFileDialog = New Microsoft.Win32.SaveFileDialog
            dlg.DefaultExt = ".lst"
            dlg.InitialDirectory = strPath
            dlg.Filter = "Flg sets (*.lst)|*.lst"
            dlg.FilterIndex = 0
            dlg.FileName = "JaldeTro.lst"
            If dlg.ShowDialog.GetValueOrDefault Then
                ' Walk tree
                For Each node As TreeViewItem In m_Root.Items
                    ' The rating is read back from the ucRating in the header; 0 is also what
                    ' AddMovie sets when a title has no m_InfoDict entry.
                    Dim rating As Double = CType(CType(node.Header, StackPanel).Children(1), ucRating).Rating
                    Dim ID As String = CStr(node.Tag)
                    If node.Visibility = Visibility.Visible Then
                        If AllTitles Then
                            sb.AppendLine(ID) ' Include everything
                        Else
                            If rating = 0 Then sb.AppendLine(ID) ' Include only unwatched
                        End If
                    End If
                Next
                System.IO.File.WriteAllText(dlg.FileName, sb.ToString)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub MovieNode_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Try
            ' A new context menu is built on each right press, replacing the earlier one; the
            ' title's unique ID travels in the menu item's Tag.
            If e.ChangedButton = MouseButton.Right Then
                If TypeOf sender Is TreeViewItem Then
                    Dim node As TreeViewItem = CType(sender, TreeViewItem)
                    Dim uniqueID As String = node.Tag
                    Dim cxt As New ContextMenu
                    Dim item As New MenuItem
                    item.Tag = uniqueID
                    item.Header = "Select profile"
                    AddHandler item.Click, AddressOf ContextMenuClick
                    cxt.Items.Add(item)
                    node.ContextMenu = cxt
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub rbAll_Checked(sender As Object, e As RoutedEventArgs)
        ShowNodes(False)
    End Sub
    Private Sub rbWinner_Checked(sender As Object, e As RoutedEventArgs) Handles rbWinner.Checked
        ShowNodes(True)
    End Sub
    Private Sub SetBar(index As Integer)
        ' CollectMovies runs off the UI thread, so the bar update is queued on the control's
        ' Dispatcher; BeginInvoke does not wait for it.
        Dispatcher.BeginInvoke(Sub()
                                   pbarLoad.Value = index
                               End Sub)
    End Sub
    ''' <summary>
    ''' Works in passes over the title nodes. The first pass shows every title with an award among
    ''' the selected category's expanded names, or any award when no category is chosen, and shows
    ''' just those awards. When rbWinner is checked, a second pass hides the visible titles again
    ''' and shows only awards that also end in winTag. A last pass counts the visible titles for
    ''' ShowNumHits.
    ''' </summary>
    Private Sub ShowNodes(WinnersOnly As Boolean)
        Try
            Dim iCount As Integer = 0
            Dim awds As String() = clsCategories.GetExpandedCategoryNames(m_SelectedCategoryID)
            If tvMovies IsNot Nothing Then
                Dim root As TreeViewItem = tvMovies.Items(0)
                ' A title is shown when at least one of its awards falls in the selected category,
                ' and only those awards are shown. An empty m_SelectedCategory means any category.
                For i As Integer = 0 To root.Items.Count - 1
                    Dim node As TreeViewItem = root.Items(i)
                    ' Everything is hidden first, so a title stays hidden unless one of its awards
                    ' passes.
                    node.Visibility = Visibility.Collapsed
                    For Each child As TreeViewItem In node.Items
                        child.Visibility = Visibility.Collapsed
                        Dim cat As String = ExtractCategory(CType(child.Header, TextBlock).Text)
                        If m_SelectedCategory = String.Empty OrElse awds.Contains(cat) Then
                            node.Visibility = Visibility.Visible
                            child.Visibility = Visibility.Visible
                        End If
                    Next
                Next
                If rbWinner.IsChecked.GetValueOrDefault Then
                    For i As Integer = 0 To root.Items.Count - 1
                        Dim node As TreeViewItem = root.Items(i)
                        If node.Visibility = Visibility.Visible Then
                            node.Visibility = Visibility.Collapsed
                            For Each child As TreeViewItem In node.Items
                                child.Visibility = Visibility.Collapsed
                                Dim sstring As String = CType(child.Header, TextBlock).Text.Trim
                                Dim cat As String = ExtractCategory(sstring)
                                Dim bWinner As Boolean = sstring.EndsWith(winTag)
                                If m_SelectedCategory = String.Empty OrElse awds.Contains(cat) Then
                                    If bWinner Then
                                        node.Visibility = Visibility.Visible
                                        child.Visibility = Visibility.Visible
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
                For i As Integer = 0 To root.Items.Count - 1
                    Dim node As TreeViewItem = root.Items(i)
                    If node.Visibility = Visibility.Visible Then iCount += 1
                Next
                ShowNumHits(iCount)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' A negative count clears the text; Run passes -1 while processing.
    ''' </summary>
    Private Sub ShowNumHits(Hits As Integer)
        Try
            If Hits >= 0 Then
                txtNumHits.Text = String.Format("{0} titles.", Hits)
            Else
                txtNumHits.Text = String.Empty
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Async so that CollectMovies runs on a pool thread while the UI stays responsive. The code
    ''' after Await resumes on the UI thread, where AddMovie can build tree nodes. The options panel
    ''' is enabled only after every title has been added.
    ''' </summary>
    Private Async Sub Run()
        Try
            m_Root = New TreeViewItem
            m_Root.Header = "Processing ..."
            tvMovies.Items.Clear()
            tvMovies.Items.Add(m_Root)
            ShowNumHits(-1)
            pbarLoad.Value = 0
            ' The maximum is Count - 1 to match the zero-based profile index that CollectMovies
            ' reports through SetBar.
            pbarLoad.Maximum = m_Dict.Count - 1
            pbarLoad.Visibility = Visibility.Visible
            Await Task.Run(Sub() CollectMovies())
            pbarLoad.Value = 0
            pbarLoad.Visibility = Visibility.Hidden
            m_Root.Header = "Oscar nominated movies"
            m_Root.IsExpanded = True
            For i As Integer = 0 To m_MovieList.Count - 1
                AddMovie(m_MovieList.Keys(i), m_MovieList.Values(i))
            Next
            ' The count covers every added title, since no filter has been applied to the new
            ' nodes yet.
            ShowNumHits(m_MovieList.Count)
            dpOptions.IsEnabled = True
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


End Class
