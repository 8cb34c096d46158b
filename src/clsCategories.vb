Imports System.Data.SQLite

''' <summary>
''' The award categories and the mapping of each category onto its standard category, kept in the
''' database that g_connectionstring names.
''' </summary>
Public Class clsCategories

    ''' <summary>
    ''' CategoryID to CategoryName. The IDs run 0, 1, 2, ... and ID 0 is no award category.
    ''' </summary>
    Private Shared m_CategoryList As New SortedList(Of Integer, String)
    ''' <summary>
    ''' Category ID to standard category ID, for every ID from 1 up. The editor clears and refills
    ''' this instance in place.
    ''' </summary>
    Private Shared ReadOnly m_CatIndex As New SortedList(Of Integer, Integer)

#Region "Properties"

    Public Shared ReadOnly Property CategoryList() As SortedList(Of Integer, String)
        Get
            Return m_CategoryList
        End Get
    End Property

    Public Shared ReadOnly Property CatIndex() As SortedList(Of Integer, Integer)
        Get
            Return m_CatIndex
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Reads the categories and the stored mapping; a category with no stored entry maps to
    ''' itself. A failure is left to the caller, and leaves the mapping empty.
    ''' </summary>
    Public Shared Sub Initialize()
        m_CatIndex.Clear()
        GetCategories()
        Dim stored As New Dictionary(Of Integer, Integer)
        Using cn As New SQLiteConnection(g_connectionstring)
            cn.Open()
            Using cm As New SQLiteCommand("SELECT CategoryID, StandardID FROM CategoryIndex", cn)
                Using dr As SQLiteDataReader = cm.ExecuteReader
                    Do While dr.Read
                        stored(dr.GetInt32(0)) = dr.GetInt32(1)
                    Loop
                End Using
            End Using
        End Using
        For Each key As Integer In m_CategoryList.Keys
            If key > 0 Then m_CatIndex.Add(key, If(stored.ContainsKey(key), stored(key), key))
        Next
    End Sub

    ''' <summary>
    ''' Reads the category list again; the mapping in memory is kept. A failure is left to the
    ''' caller.
    ''' </summary>
    Public Shared Sub GetCategories()
        Dim cats As New SortedList(Of Integer, String)
        Using cn As New SQLiteConnection(g_connectionstring)
            cn.Open()
            Using cm As New SQLiteCommand("SELECT CategoryID, CategoryName FROM Categories", cn)
                Using dr As SQLiteDataReader = cm.ExecuteReader
                    Do While dr.Read
                        cats.Add(dr.GetInt32(0), dr.GetString(1))
                    Loop
                End Using
            End Using
        End Using
        m_CategoryList = cats
    End Sub

    ''' <summary>
    ''' Writes the mapping back to the database. With nothing loaded, nothing is written.
    ''' </summary>
    Public Shared Sub SaveIndex()
        Try
            If m_CatIndex.Count = 0 Then Return
            Using cn As New SQLiteConnection(g_connectionstring)
                cn.Open()
                Using tr As SQLiteTransaction = cn.BeginTransaction()
                    Using cm As New SQLiteCommand("DELETE FROM CategoryIndex", cn, tr)
                        cm.ExecuteNonQuery()
                    End Using
                    Using cm As New SQLiteCommand("INSERT INTO CategoryIndex (CategoryID, StandardID) VALUES (@id, @std)", cn, tr)
                        For Each pair As KeyValuePair(Of Integer, Integer) In m_CatIndex
                            cm.Parameters.Clear()
                            cm.Parameters.AddWithValue("@id", pair.Key)
                            cm.Parameters.AddWithValue("@std", pair.Value)
                            cm.ExecuteNonQuery()
                        Next
                    End Using
                    tr.Commit()
                End Using
            End Using
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The standard categories in use, each once.
    ''' </summary>
    Public Shared Function GetConflatedCategories() As Integer()
        Dim ret As Integer() = {}
        Try
            ret = m_CatIndex.Values.Distinct().ToArray()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' The IDs of the categories mapped to the standard category id.
    ''' </summary>
    Public Shared Function GetExpandedCategoryIDs(id As Integer) As Integer()
        Dim ret As Integer() = {}
        Try
            ret = (From pair In m_CatIndex Where pair.Value = id Select pair.Key).ToArray()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' The names of the categories mapped to the standard category id; none for 0.
    ''' </summary>
    Public Shared Function GetExpandedCategoryNames(id As Integer) As String()
        Dim ret As String() = {}
        Try
            ret = (From key In GetExpandedCategoryIDs(id) Select m_CategoryList(key)).ToArray()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return ret
    End Function

#End Region

End Class
