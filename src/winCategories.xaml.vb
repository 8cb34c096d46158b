Imports Newtonsoft.Json
Imports System.Windows
Imports System.Windows.Controls

Class winCategories

    ''' <summary>
    ''' This matches the 400 width of the first header column, so rows line up with the headers.
    ''' </summary>
    Private Const cWidth As Integer = 400

    Private m_cats As SortedList(Of Integer, String)
    Private m_Index As SortedList(Of Integer, Integer)

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        'Ignore any changes the user made
        DialogResult = False
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click

        'Save the changes
        UpdateIndex()
        DialogResult = True
    End Sub

    Private Sub fillcombo(cb As ComboBox)

        Dim txt As TextBlock

        Try
            'Create a combobox with the category names
            'Note that we use the actual category descriptions,
            'not necessarily the Oscar indices (the same Oscar index
            'can be used for more than 1 description
            For I As Integer = 1 To m_cats.Count - 1
                txt = New TextBlock
                txt.Width = cWidth
                txt.Text = m_cats.Values.Item(I)
                txt.TextWrapping = TextWrapping.Wrap
                ' Tag holds the key in m_cats. Position 0 is skipped, so combo item k has the key
                ' at position k+1.
                txt.Tag = m_cats.Keys.Item(I)
                cb.Items.Add(txt)
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Function GetIndex(cb As ComboBox, StdID As Integer) As Integer

        'Find the index in the combobox with the specified StdID
        GetIndex = 0  'Default

        Try
            ' If nothing matches, or on error, 0 is returned and the first standard category is
            ' selected.
            For I As Integer = 0 To cb.Items.Count - 1
                If CType(cb.Items.Item(I), TextBlock).Tag = StdID Then
                    GetIndex = I
                    Exit For
                End If
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Function

    Private Sub InitializeColumns()

        'Column headers are fixed in XAML, but column contents need
        'to be populated
        Dim cb As ComboBox
        Dim txt As TextBlock
        Dim spl As StackPanel

        Try
            'Remove any existing items
            lstCategories.Items.Clear()

            'Load the category list and index
            m_cats = clsCategories.CategoryList()
            m_Index = clsCategories.CatIndex()

            'Fill the list with the category name and a combobox
            'containing the list of standard categories to choose
            'from
            For I As Integer = 1 To m_cats.Count - 1
                'We're creating groups of controls for each row
                'The first item is the name of the user-defined category
                spl = New StackPanel
                spl.Orientation = Orientation.Horizontal

                'User-defined category name
                txt = New TextBlock
                txt.Text = m_cats.Values.Item(I)
                txt.Width = cWidth
                txt.TextWrapping = TextWrapping.Wrap

                'Combobox with the list of standard categories
                'Set the combo box to show the currently selected item
                cb = New ComboBox
                fillcombo(cb)
                ' The row's key looks up the stored value, which is then matched against the combo
                ' Tags, which are m_cats keys. The row's key is saved back in UpdateIndex.
                Dim idx As Integer = m_cats.Keys.Item(I)
                cb.SelectedIndex = GetIndex(cb, m_Index.Item(idx))
                cb.Tag = idx

                'Add the controls to the group
                spl.Children.Add(txt)
                spl.Children.Add(cb)

                'Add the group to the listbox
                lstCategories.Items.Add(spl)

            Next

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub mnuReset_Click(sender As Object, e As RoutedEventArgs) Handles mnuReset.Click

        'Change all of the combo boxes to point to their own index
        'i.e. no mapping to standard categories
        Dim cb As ComboBox

        Try
            For I As Integer = 0 To lstCategories.Items.Count - 1
                cb = CType(CType(lstCategories.Items(I), StackPanel).Children.Item(1), ComboBox)
                cb.SelectedIndex = I
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub mnuSuggested_Click(sender As Object, e As RoutedEventArgs) Handles mnuSuggested.Click

        'Load the suggested categories.  Fill in the combo boxes to point
        'to the suggested categories
        Dim cb As ComboBox
        Dim suggest As String
        Dim sug As SortedList(Of Integer, Integer)

        Try
            'Load the suggestions
            suggest = IO.File.ReadAllText(IO.Path.Combine(My.Application.Info.DirectoryPath, "Files\SuggestedCategories.json"))
            sug = JsonConvert.DeserializeObject(Of SortedList(Of Integer, Integer))(suggest)

            'Fill in the combo boxes
            For I As Integer = 0 To lstCategories.Items.Count - 1
                cb = CType(CType(lstCategories.Items(I), StackPanel).Children.Item(1), ComboBox)
                ' Suggested values are 1-based positions, applied to rows in key order. A value of
                ' 3 selects combo item 2, whose Tag is the key at position 3. If the file has fewer
                ' entries than there are rows, this stops at the first missing row, and the earlier
                ' rows keep their new selections.
                cb.SelectedIndex = sug.Values(I) - 1
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub UpdateIndex()

        'Get the index from the comboboxes
        Dim cb As ComboBox
        Dim uIdx, sIdx As Integer

        Try
            'Save the index from the combo boxes
            m_Index.Clear()

            For Each spl As StackPanel In lstCategories.Items
                cb = CType(spl.Children.Item(1), ComboBox)
                uIdx = cb.Tag         'User-defined category index
                ' A row with no selection throws here, and the rows after it are not saved.
                sIdx = CType(cb.SelectedItem, TextBlock).Tag  'Standard category index
                m_Index.Add(uIdx, sIdx)
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub winCategories_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        'Called when the window is first opened
        Try
            InitializeColumns()

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub tabMain_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles tabMain.SelectionChanged

        ' SelectionChanged also bubbles up from the combo boxes inside the tabs, so the tab index
        ' is checked. Initialize runs on every visit to Overview.
        If tabMain.SelectedIndex = 1 Then
            'Overview
            Overview.Initialize()
        End If

    End Sub

End Class
