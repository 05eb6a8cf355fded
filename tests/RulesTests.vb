''' <summary>The matching rules that the station filter and the filter editor rest on.</summary>
Public Class RulesTests

    <Fact> Public Sub EmptyPartMatchesAll_GenresMatchOneByOne()
        Assert.True(Sharepoint._contains(New List(Of String), "Austria"))
        Assert.False(Sharepoint._contains({"Austria"}.ToList(), "Germany"))
        Assert.True(Sharepoint._contains2(New List(Of String), "Rock"))
        Assert.True(Sharepoint._contains2({"Blues"}.ToList(), "Jazz,Blues"))
        Assert.True(Sharepoint._contains2({"Pop"}.ToList(), "Folk, Pop"))
        Assert.False(Sharepoint._contains2({"Po"}.ToList(), "Folk, Pop"))
    End Sub

End Class
