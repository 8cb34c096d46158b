Imports Xunit

Public Class MovieAwardsTests

    <Fact>
    Public Sub AwardsAreGroupedByCategoryAndResult()
        UseCopyOfDatabase()
        ' Network (7): won and nominated in one category, won in another, nominated in a third.
        Dim awards As Dictionary(Of String, List(Of String)) = clsMovieAwards.GetMovieAwards(7, "Network")
        Assert.Equal(4, awards.Count)
        Assert.Equal({"Peter Finch"}, awards("ACTOR IN A LEADING ROLE (Winner)"))
        Assert.Equal({"William Holden"}, awards("ACTOR IN A LEADING ROLE (Nominated)"))
        Assert.Equal({"Faye Dunaway"}, awards("ACTRESS IN A LEADING ROLE (Winner)"))
        Assert.Equal({"Sidney Lumet"}, awards("DIRECTING (Nominated)"))

        ' The Godfather Part II (3): an award shared by two nominees.
        awards = clsMovieAwards.GetMovieAwards(3, "The Godfather Part II")
        Assert.Equal({"Francis Ford Coppola", "Mario Puzo"}, awards("WRITING (Screenplay Adapted from Other Material) (Winner)").OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub TitlesFollowTheTitleCaseRules()
        ' First and last words are capitalised, small words between them are not.
        Assert.Equal("Of Mice and Men", clsTitleCase.ToTitleCase("of mice and men"))
        Assert.Equal("Something to Hold on To", clsTitleCase.ToTitleCase("something to hold on to"))
        ' Hyphenated words follow the same rules inside.
        Assert.Equal("Arrow-in-the-Head", clsTitleCase.ToTitleCase("arrow-in-the-head"))
        ' Roman numerals and all-capital words are kept as given.
        Assert.Equal("The Godfather Part II", clsTitleCase.ToTitleCase("the godfather part II"))
        Assert.Equal("The FBI Story", clsTitleCase.ToTitleCase("the FBI story"))
        ' Leading and trailing punctuation is set aside for the rules.
        Assert.Equal("...And Justice for All", clsTitleCase.ToTitleCase("...and justice for all"))
        Assert.Equal("What's up, Doc?", clsTitleCase.ToTitleCase("what's up, doc?"))
    End Sub

End Class
