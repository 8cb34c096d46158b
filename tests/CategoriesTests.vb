Imports System.IO
Imports Xunit

''' <summary>
''' Every test here shares the static clsCategories state, so each one sets g_connectionstring and
''' calls Initialize before it reads the mapping.
''' </summary>
Public Class CategoriesTests

    <Fact>
    Public Sub MergedCategoriesExpandAndAreSavedInTheDatabase()
        UseCopyOfDatabase()
        clsCategories.Initialize()
        Dim index As SortedList(Of Integer, Integer) = clsCategories.CatIndex
        ' ID 0 is never mapped, hence Skip(1); equal keys and values means that in the fresh copy
        ' every category maps to itself.
        Assert.Equal(clsCategories.CategoryList.Keys.Skip(1), index.Keys)
        Assert.Equal(index.Keys, index.Values)

        ' The editor clears the mapping and refills it, here with ACTOR (1) under ACTOR IN A
        ' LEADING ROLE (2).
        Dim edited = index.ToList()
        ' CatIndex is a ReadOnly field that the Get methods read, so edits must clear and refill
        ' this same instance rather than replace it.
        index.Clear()
        For Each pair In edited
            index.Add(pair.Key, If(pair.Key = 1, 2, pair.Value))
        Next
        ' Both keys 1 and 2 now map to 2, and the sorted keys give them in ascending order, which
        ' the names then follow.
        Assert.Equal({1, 2}, clsCategories.GetExpandedCategoryIDs(2))
        Assert.Equal({"ACTOR", "ACTOR IN A LEADING ROLE"}, clsCategories.GetExpandedCategoryNames(2))
        ' Distinct lists 2 once; no key maps to 1 any more.
        Assert.DoesNotContain(1, clsCategories.GetConflatedCategories())
        Assert.Contains(2, clsCategories.GetConflatedCategories())
        Assert.Empty(clsCategories.GetExpandedCategoryNames(0))

        clsCategories.SaveIndex()
        clsCategories.Initialize()
        ' Initialize clears and refills the same instance, so 1 mapping to 2 here can only come
        ' from the saved row.
        Assert.Same(index, clsCategories.CatIndex)
        Assert.Equal(2, index(1))
        Assert.Equal({1, 2}, clsCategories.GetExpandedCategoryIDs(2))
    End Sub

    <Fact>
    Public Sub AFailedStartLeavesNothingToSave()
        Dim missing As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        g_connectionstring = $"Data Source={missing};Version=3;"
        ' Initialize clears the mapping before it reads, so the failure cannot leave the previous
        ' test's mapping behind.
        Assert.ThrowsAny(Of Exception)(Sub() clsCategories.Initialize())
        Assert.Empty(clsCategories.CatIndex)
        ' Closing the window saves; with no mapping loaded, nothing reaches the database.
        clsCategories.SaveIndex()
    End Sub

End Class
