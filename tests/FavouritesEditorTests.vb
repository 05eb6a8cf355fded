''' <summary>The favourites editor, 5673, opened from the station window.</summary>
Public Class FavouritesEditorTests : Inherits HostTest

    ''' <summary>
    ''' Each test starts from two stored lists: Morgen with station 1, and Abend with stations 5
    ''' then 3. The editor is opened from 5670, so 5670 is pushed onto the window history.
    ''' </summary>
    Public Sub New()
        StoreFavoriten(Favorit("Morgen", "1"), Favorit("Abend", "5", "3"))
        Run("open 5670")
        Run("open 5673")
    End Sub

    <Fact> Public Sub V1_ListsTheTitles()
        Assert.Equal({"Morgen", "Abend"}, Rows(20))
    End Sub

    <Fact> Public Sub V2_ShowsTheTickedListsStations()
        ' The first select ticks Morgen. Moving down and selecting Abend leaves only Abend ticked,
        ' so the assert shows that one tick replaces the other.
        Run("select")
        Run("down")
        Run("select")
        Assert.Equal({"Abend"}, Ticked(20))
        Assert.Equal({"Spree Pop", "Hafen Rock"}, Rows(21))
        Assert.Equal(Rows(21), Ticked(21))
    End Sub

    <Fact> Public Sub V3_DropsAStation()
        Run("down")
        Run("select")
        Run("focus 21")
        Run("select")
        Assert.Equal({"Hafen Rock"}, Rows(21))
        Assert.Equal({"3"}, Sharepoint.Favoriten.FavoritenList(1).fIDs)
    End Sub

    <Fact> Public Sub V4_AppendsANewList_ButNotWhenTheKeyboardIsCancelled()
        ' An empty answer makes the keyboard report no confirmation, so the list must keep its two
        ' titles.
        Run("click 5", "")
        Assert.Equal({"Morgen", "Abend"}, Rows(20))
        Run("click 5", "Nacht")
        Assert.Equal({"Morgen", "Abend", "Nacht"}, Rows(20))
        Assert.Equal({"Nacht"}, Ticked(20))
        Assert.Equal(2, List(20).SelectedListItemIndex)
    End Sub

    <Fact> Public Sub V5_DeletesTheTickedList()
        Run("select")
        Run("click 6")
        Assert.Equal({"Abend"}, Rows(20))
    End Sub

    <Fact> Public Sub V6_RenamesTheTickedList()
        Run("select")
        Run("click 7", "Frueh")
        Assert.Equal({"Frueh", "Abend"}, Rows(20))
        Assert.Equal({"Frueh"}, Ticked(20))
    End Sub

    <Fact> Public Sub V7_SaveGivesLoveToListedStationsOnly()
        Run("click 8")
        ' Stations 1, 3 and 5 are the ones named in the two stored lists; 2 and 4 are in neither
        ' list.
        Assert.Equal({True, False, True, False, True}, {1, 2, 3, 4, 5}.Select(Function(id) Station(id).Love))
        Assert.Equal(2, StoredFavoriten().Count)
    End Sub

End Class
