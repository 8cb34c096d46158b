Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Controls

Public Class ucCategories

#Region "Fields"

    '' The title of the column
    Private Const cYear As String = "Year"
    Private Const cTitle As String = "Title"
    Private Const cNominees As String = "Nominees"
    ''' <summary>
    ''' These names serve both as the DataTable column names and as the grid's property names, so
    ''' renaming one changes the header test in grdNominees_AutoGeneratingColumn.
    ''' </summary>
    Private Const cOriginal As String = "Original"

    Private m_Table As DataTable

#End Region

#Region "Construction Destruction"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Creates a fresh four-column table, replacing any earlier one along with its rows.
    ''' </summary>
    Private Sub InitializeTable()
        Try
            m_Table = New DataTable

            Dim col1 As New DataColumn(cYear)
            Dim col2 As New DataColumn(cTitle)
            Dim col3 As New DataColumn(cNominees)
            Dim col4 As New DataColumn(cOriginal)

            m_Table.Columns.Add(col1)
            m_Table.Columns.Add(col2)
            m_Table.Columns.Add(col3)
            m_Table.Columns.Add(col4)

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Sub LoadCategories()
        Try
            ' Only categories whose key is in this array become combo items, and each item carries
            ' its numeric key in Tag for the selection handler.
            Dim conflated As Integer() = clsCategories.GetConflatedCategories
            Dim sl As SortedList(Of Integer, String) = clsCategories.CategoryList
            cboCategories.Items.Clear()
            For li As Integer = 0 To sl.Count - 1
                Dim val As String = sl.Values(li)
                Dim key As Integer = sl.Keys(li)
                ' Only really real categories included
                If conflated.Contains(key) Then
                    Dim cbi As New ComboBoxItem
                    cbi.Content = val
                    cbi.Tag = key
                    cboCategories.Items.Add(cbi)
                End If
            Next
            InitializeTable()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

#End Region

#Region "Methods"

    Private Sub AddToTable(key As String, Data As String)
        Try
            ' The key was built as "year|title|category", so parts 0, 1 and 2 map back to those
            ' columns. The nominee text is everything in Data before any "|".
            Dim year As String = key.Split("|")(0)
            Dim title As String = key.Split("|")(1)
            Dim nominees As String = Data.Split("|")(0)
            Dim original As String = key.Split("|")(2)

            Dim row As DataRow = m_Table.NewRow()
            row(cYear) = year
            row(cTitle) = title
            row(cNominees) = nominees
            row(cOriginal) = original
            m_Table.Rows.Add(row)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Structure MovieNomineeIDs
        Public MovieId As Integer
        Public NomineeId As Integer
        Public Year As String
    End Structure

#End Region

#Region "Event Handlers"

    Private Sub cboCategories_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cboCategories.SelectionChanged
        Try
            Dim sl As New SortedList(Of String, String)
            ' Rows from the previous selection are removed first, so clearing the selection leaves
            ' an empty grid.
            m_Table.Clear()
            ' Only select winners here
            If cboCategories.SelectedIndex >= 0 Then
                Dim cbi As ComboBoxItem = DirectCast(cboCategories.SelectedItem, ComboBoxItem)
                Dim CategoryId As Integer = CInt(cbi.Tag)
                Dim expCatList = clsCategories.GetExpandedCategoryIDs(CategoryId)
                ' The expanded IDs become a comma list such as "3,7" for the SQL IN clause, and
                ' Won = 1 keeps only winners.
                Dim ExpandedCategoryId As String = String.Join(Of Integer)(",", expCatList)
                Using cn As New SQLiteConnection(g_connectionstring)
                    cn.Open()
                    Dim sql As String = "SELECT Awards.Year, Movies.Title, Persons.PersonName, Categories.CategoryName FROM Awards " &
                                        "JOIN Categories ON Awards.CategoryID = Categories.CategoryID " &
                                        "JOIN Movies ON Awards.MovieID = Movies.MovieID " &
                                        "JOIN Persons ON Awards.NomineeID  = Persons.PersonID " &
                                        $"WHERE Categories.CategoryId IN ({ExpandedCategoryId}) AND  Awards.Won = 1"
                    Using cm As New SQLiteCommand(sql, cn)
                        Using dr As SQLiteDataReader = cm.ExecuteReader
                            Do While dr.Read
                                Dim Year As String = dr.GetString(0)
                                Dim Title As String = clsTitleCase.ToTitleCase(dr.GetString(1))
                                Dim Nominee As String = dr.GetString(2)
                                Dim Orig As String = dr.GetString(3)
                                ' Rows with the same year, converted title and category share a
                                ' key, so their nominees are joined by line breaks. For example,
                                ' winners A and B give one row whose Nominees reads "A", a
                                ' newline, then "B". The SortedList orders rows by key text, year
                                ' first.
                                Dim Key As String = $"{Year}|{Title}|{Orig}"
                                If sl.ContainsKey(Key) Then
                                    sl(Key) = $"{sl(Key)}{vbCrLf}{Nominee}"
                                Else
                                    sl.Add(Key, $"{Nominee}")
                                End If
                            Loop
                        End Using
                    End Using
                End Using

                For li As Integer = 0 To sl.Count - 1
                    AddToTable(sl.Keys(li), sl.Values(li))
                Next

                ' Binding the DefaultView makes the grid generate one column per table column,
                ' raising AutoGeneratingColumn for each. Scrolling to the first item resets the
                ' view after a reload.
                grdNominees.ItemsSource = m_Table.DefaultView
                If grdNominees.Items.Count > 0 Then
                    grdNominees.ScrollIntoView(grdNominees.Items(0))
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub grdNominees_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles grdNominees.MouseDoubleClick
        Try
            ' Setting the main window as owner keeps the dialog above it, and ShowDialog blocks
            ' until the dialog closes. A double-click anywhere on the grid opens it, whichever row
            ' is under the pointer.
            Dim wnd As New winXyzzy With {
                .Owner = My.Application.MainWindow
            }
            wnd.ShowDialog()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub grdNominees_AutoGeneratingColumn(sender As Object, e As DataGridAutoGeneratingColumnEventArgs) Handles grdNominees.AutoGeneratingColumn
        Try
            If e.PropertyName = cOriginal Then
                e.Column.Header = "Original category"
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

#End Region

End Class
