''' <summary>The matching rules that the station filter and the filter editor rest on.</summary>
Public Class RulesTests

    <Fact> Public Sub EmptyPartMatchesAll_GenresMatchOneByOne()
        Assert.True(Sharepoint.MatchesFilter(New List(Of String), "Austria"))
        Assert.False(Sharepoint.MatchesFilter({"Austria"}.ToList(), "Germany"))
        Assert.True(Sharepoint.MatchesGenreFilter(New List(Of String), "Rock"))
        Assert.True(Sharepoint.MatchesGenreFilter({"Blues"}.ToList(), "Jazz,Blues"))
        Assert.True(Sharepoint.MatchesGenreFilter({"Pop"}.ToList(), "Folk, Pop"))
        Assert.False(Sharepoint.MatchesGenreFilter({"Po"}.ToList(), "Folk, Pop"))
    End Sub

End Class
