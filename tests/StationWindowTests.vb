Imports MediaPortal.Player

''' <summary>The station window, 5670, as the host opens it on the example stations.</summary>
Public Class StationWindowTests : Inherits HostTest

    ''' <summary>
    ''' Expected rows of list 50 when no station is blocked; T11 and T12 compare against it, and T3
    ''' indexes into the same order, so index 2 is Hafen Rock and index 3 is Isar Klassik.
    ''' </summary>
    Private ReadOnly All As String() = {"Alpenwelle", "Donau Jazz", "Hafen Rock", "Isar Klassik", "Spree Pop", "Limmat Radio"}

    <Fact> Public Sub T1_HomeButtonOpensWindow5670()
        Dim text = "", image = "", focus = "", picture = ""
        ' GetHome fills the four strings passed by reference and must return True before the
        ' button caption can be checked.
        Assert.True(Setup.GetHome(text, image, focus, picture))
        Assert.Equal("MyWebradio", text)
        Run("open " & Setup.GetWindowId())
        Assert.Equal(5670, GUIWindowManager.ActiveWindow)
    End Sub

    <Fact> Public Sub T2_ListsStationsThatAreNotBlocked_AndReopensAfterASearchThatFoundNone()
        Run("open 5670")
        Assert.Equal(All, Rows(50))
        ' Contains rather than Equal, so the property may carry text around the count of six.
        Assert.Contains("6", Prop("#itemcount"))
        Assert.Equal("Sender", Prop("#currentmodule"))
        Assert.Equal("Sender", Prop("#stream.sort"))
        ' A search for "zzz" matches no title, which leaves an empty list behind when the test
        ' leaves for window 5673 and comes back.
        Run("click 14", "zzz")
        Run("open 5673")
        ' Run returns text, and coming back to an emptied list must not produce a plug-in error.
        Assert.DoesNotContain("plug-in error", Run("back"))
        Assert.Empty(Rows(50))
    End Sub

    <Fact> Public Sub T3_LogoFileThenLogoValueThenDefault()
        Dim logos = Path.Combine(Folder, "MyWebradioLogos")
        Directory.CreateDirectory(logos)
        File.WriteAllText(Path.Combine(logos, "Hafen Rock.gif"), "")
        ' With both a .gif and a .jpeg for Hafen Rock, the .jpeg is expected, so that extension is
        ' preferred over .gif.
        File.WriteAllText(Path.Combine(logos, "Hafen Rock.jpeg"), "")
        Run("open 5670")
        Dim icons = List(50).ListItems.Select(Function(li) li.IconImage).ToArray()
        ' Alpenwelle has no logo file, so the default image is expected; Isar Klassik has no file
        ' either and gets its stored logo URL.
        Assert.Equal("DefaultMyRadioStreamBIG.png", icons(0))
        Assert.Equal(Path.Combine(logos, "Hafen Rock.jpeg"), icons(2))
        Assert.Equal("http://www.example.org/logos/isarklassik.png", icons(3))
    End Sub

    <Fact> Public Sub T4_InfoFollowsTheCursor()
        Run("open 5670")
        ' Right after opening, the cursor rests on Donau Jazz, id 2, as T9 and T11 show, so down 2
        ' lands on Isar Klassik, id 4.
        Run("down 2")
        Assert.Equal("10", Prop("#stream.rating"))
        Assert.Equal("Classical", Prop("#stream.genre"))
        Assert.Equal("128 kbps", Prop("#stream.bitrate"))
        Assert.Equal("140", Prop("#stream.playcount"))
        Assert.Equal("Klassik am Morgen", Prop("#stream.description"))
        Assert.Equal("Germany", Prop("#stream.country"))
        Assert.Equal("Muenchen", Prop("#stream.city"))
        Assert.Equal("", Prop("#stream.love"))
        Assert.Equal("", Prop("#stream.www"))
        Run("up 2")
        Assert.Equal("2", Prop("#stream.rating"))
        Assert.Equal("love.png", Prop("#stream.love"))
        Assert.Equal("www.png", Prop("#stream.www"))
    End Sub

    <Fact> Public Sub T5_PlayCountsAndSaves()
        Run("open 5670")
        Run("down 2")
        Run("select")
        Assert.Equal("http://stream.example.org/isarklassik", g_Player.CurrentFile)
        Assert.Equal("Isar Klassik", Prop("#active.Station"))
        ' T4 read a play count of 140 for this station, so one select adds exactly one and is
        ' saved.
        Assert.Equal(141, Station(4).PlayCount)
    End Sub

    <Fact> Public Sub T6_FilterKeepsStationsMatchingEveryPart()
        Dim filter As New MyFilter With {.Titel = "Deutsch", .fCountrys = {"Germany"}.ToList(), .fGenres = {"Pop", "Rock"}.ToList()}
        Sharepoint.WriteFilter(Sharepoint.FilterPfad, New MyFilters With {.FilterList = {filter}.ToList()})
        Run("open 5670")
        Run("click 6", "Deutsch")
        ' Only German stations whose genre matches Pop or Rock remain: every filter part must
        ' match, while any single genre is enough.
        Assert.Equal({"Hafen Rock", "Spree Pop"}, Rows(50))
        Assert.Equal("Deutsch", Prop("#currentmodule"))
        Assert.Equal("Filter", Prop("#stream.sort"))
    End Sub

    <Fact> Public Sub T7_ShowsAFavouriteListInStoredOrder_AndAnEmptyChoiceClearsTheInfo()
        StoreFavoriten(Favorit("Abend", "5", "99", "2"))
        Run("open 5670")
        Run("click 11", "Abend")
        ' Rows follow the stored id order 5 then 2, and id 99, which matches no station, adds no
        ' row.
        Assert.Equal({"Spree Pop", "Donau Jazz"}, Rows(50))
        Assert.Equal("Favoriten", Prop("#stream.sort"))
        ' Choosing nothing empties the list, and the loop below checks that each info property is
        ' cleared too.
        Run("click 11", "")
        Assert.Empty(Rows(50))
        For Each name In {"rating", "genre", "bitrate", "playcount", "description", "country", "city", "love", "www"}
            Assert.Equal("", Prop("#stream." & name))
        Next
    End Sub

    <Fact> Public Sub T8_AddsTheStationOnce()
        StoreFavoriten(Favorit("Abend"))
        Run("open 5670")
        Run("down")
        Run("click 12", "Abend")
        ' The second add of the same station must not store its id 3 a second time.
        Run("click 12", "Abend")
        Assert.Equal({"3"}, StoredFavoriten()(0).fIDs)
        Assert.True(Station(3).Love)
        Assert.Equal("love.png", Prop("#stream.love"))
    End Sub

    <Fact> Public Sub T9_RemovesFromAListThatHoldsTheStation()
        StoreFavoriten(Favorit("Morgen", "1"), Favorit("Abend", "2"))
        Run("open 5670")
        ' Only Abend held id 2, so only it loses that entry, and Morgen keeps "1".
        Run("click 13", "1")
        Dim lists = StoredFavoriten()
        Assert.Equal({"1"}, lists(0).fIDs)
        Assert.Empty(lists(1).fIDs)
        Assert.False(Station(2).Love)
    End Sub

    <Fact> Public Sub T10_SearchesTitlesIgnoringCase()
        Run("open 5670")
        Run("click 14", "jAZZ")
        Assert.Equal({"Donau Jazz"}, Rows(50))
        Assert.Equal("jAZZ", Prop("#currentmodule"))
        Assert.Equal("Search", Prop("#stream.sort"))
    End Sub

    <Fact> Public Sub T11_HidesAStationOnlyWhenConfirmed()
        Run("open 5670")
        ' Answering no must leave all six stations listed; only yes blocks the focused Donau Jazz.
        Run("click 15", "no")
        Assert.Equal(All, Rows(50))
        Run("click 15", "yes")
        Assert.DoesNotContain("Donau Jazz", Rows(50))
        Assert.True(Station(2).Block)
    End Sub

    <Fact> Public Sub T12_ResetListsAllStationsAfterASearch_WithoutBlockedOnes()
        Run("open 5670")
        Run("click 14", "jazz")
        Assert.Equal({"Donau Jazz"}, Rows(50))
        ' Button 19 reloads every station, and blocked ones stay hidden.
        Run("click 19")
        Assert.Equal(All, Rows(50))
    End Sub

    <Fact> Public Sub MissingStationFileLeavesTheHostRunning()
        ' Without the station file the window still opens, and both the list and a later search
        ' stay empty.
        File.Delete(Path.Combine(Folder, "MyWebradioSender.xml"))
        Run("open 5670")
        Assert.Equal(5670, GUIWindowManager.ActiveWindow)
        Assert.Empty(Rows(50))
        Run("click 14", "x")
        Assert.Empty(Rows(50))
    End Sub

End Class
