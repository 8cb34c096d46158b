' Builds a two-level tree that groups category names under their parent category names. Initialize
' reads the name list and the child-to-parent key index from clsCategories, groups the children by
' parent name, and then calls BuildTree to add one expanded node per parent. Once the grouping
' list exists, later Initialize calls do nothing.
Imports System.Windows.Controls

Public Class ucOverview

    Private m_cats As SortedList(Of Integer, String)
    Private m_Index As SortedList(Of Integer, Integer)
    Private m_overviewList As SortedList(Of String, List(Of String))

    Public Sub Initialize()
        Try
            If m_overviewList Is Nothing Then
                m_cats = clsCategories.CategoryList
                m_Index = clsCategories.CatIndex

                m_overviewList = New SortedList(Of String, List(Of String))

                ' Each m_Index entry pairs a category key with its parent key, and m_cats turns
                ' both keys into names.
                For i As Integer = 0 To (m_Index.Count - 1)
                    Dim categoryKey As Integer = m_Index.Keys(i)
                    Dim parentKey As Integer = m_Index.Values(i)

                    Dim categoryName As String = m_cats.Item(categoryKey)
                    Dim parentName As String = m_cats.Item(parentKey)

                    ' Keying by parent name merges parents that share a name. SortedList keeps the
                    ' parents in alphabetical order, while the children keep the order of the
                    ' index.
                    If m_overviewList.ContainsKey(parentName) Then
                        m_overviewList.Item(parentName).Add(categoryName)
                    Else
                        Dim categories As New List(Of String)
                        categories.Add(categoryName)
                        m_overviewList.Add(parentName, categories)
                    End If
                Next i

                BuildTree()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub BuildTree()
        Try
            tvOverview.Items.Clear()

            Dim parentName As String
            Dim categories As List(Of String)

            For i As Integer = 0 To (m_overviewList.Count - 1)
                parentName = m_overviewList.Keys(i)
                categories = m_overviewList.Values(i)

                Dim parentnode As New TreeViewItem()
                parentnode.Header = parentName

                For Each category As String In categories
                    Dim childnode As New TreeViewItem()
                    childnode.Header = category
                    parentnode.Items.Add(childnode)
                Next

                ' Each parent starts expanded, so all of its children are visible at once.
                parentnode.IsExpanded = True

                tvOverview.Items.Add(parentnode)
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
