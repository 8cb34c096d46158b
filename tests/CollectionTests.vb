Imports System.IO
Imports Xunit

Public Class CollectionTests

    <Fact>
    Public Sub ExportIsReadAndFilteredBeforeLoadReturns()
        Dim file As String = Path.GetTempFileName()
        ' The second DVD has an empty OriginalTitle and Film 0; the third has no Review and
        ' another CollectionType.
        IO.File.WriteAllText(file,
            "<?xml version=""1.0"" encoding=""utf-8""?><Collection>" &
            "<DVD><ID>111</ID><Title>Das Boot</Title><OriginalTitle>The Boat</OriginalTitle><ProductionYear>1981</ProductionYear><CollectionType>Owned</CollectionType><Review Film=""9"" Video=""7""/></DVD>" &
            "<DVD><ID>222</ID><Title>Network</Title><OriginalTitle/><ProductionYear>1976</ProductionYear><CollectionType>Owned</CollectionType><Review Film=""0""/></DVD>" &
            "<DVD><ID>333</ID><Title>Rocky</Title><OriginalTitle/><ProductionYear>1976</ProductionYear><CollectionType>Wish List</CollectionType></DVD>" &
            "</Collection>")
        Dim data As New ProfilerData.ProData
        Dim progress As New List(Of Integer)
        Dim completed As Boolean = False
        ' Load raises both events itself on this thread, so the handlers have run by the time Load
        ' returns and no waiting is needed.
        AddHandler data.ProgressChanged, Sub(s, e) progress.Add(e.ProgressPercentage)
        AddHandler data.RunWorkerCompleted, Sub(s, e) completed = True

        ' An empty CollectionType keeps all three profiles.
        data.Load(file, "")
        Assert.True(completed)
        ' Progress for the last of three DVDs is 3 * 100 \ 3 = 100.
        Assert.Equal(100, progress.Last())
        ' TitleList keeps the order of the export.
        Assert.Equal({"111", "222", "333"}, data.TitleList.Select(Function(t) t.ID))
        Dim boot As ProfilerData.clsProfile = data.ProfilerDictionary("111")
        Assert.Equal("Das Boot", boot.Title)
        Assert.Equal("The Boat", boot.OriginalTitle)
        Assert.Equal("1981", boot.ProductionYear)
        ' Film 9 is halved onto the five-star scale: Val("9") / 2 = 4.5.
        Assert.Equal(4.5, boot.ReviewMovie)
        Assert.Equal("", data.ProfilerDictionary("222").OriginalTitle)
        Assert.Equal(0, data.ProfilerDictionary("222").ReviewMovie)
        ' With no Review element the attribute is Nothing and Val gives 0.
        Assert.Equal(0, data.ProfilerDictionary("333").ReviewMovie)

        ' Each Load builds a new dictionary, so only the Wish List profile remains.
        data.Load(file, "Wish List")
        Assert.Equal({"333"}, data.ProfilerDictionary.Keys)
    End Sub

    <Fact>
    Public Sub SelectProfileReachesTheProfiler()
        ' SelectProfile creates the object by its ProgId and hands it the ID, which ends up in
        ' SelectedID.
        clsProfiler.SelectProfile("222")
        Assert.Equal("222", DVDProfilerApplication.SelectedID)
    End Sub

End Class
