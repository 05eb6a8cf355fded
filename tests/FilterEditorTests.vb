''' <summary>The filter editor, 5672, opened from the station window.</summary>
Public Class FilterEditorTests : Inherits HostTest

    Public Sub New()
        Run("open 5670")
    End Sub

    ''' <summary>
    ''' Rereads the filter file into Sharepoint.Filter, so the asserts check what was written to
    ''' disk rather than what is held in memory.
    ''' </summary>
    Private Function StoredFilters() As List(Of MyFilter)
        Sharepoint.ReadFilter(Sharepoint.FilterPfad)
        Return Sharepoint.Filter.FilterList
    End Function

    <Fact> Public Sub F1_OpenWritesTheFileAndListsDistinctSortedParts()
        Run("open 5672")
        Assert.True(File.Exists(Sharepoint.FilterPfad))
        Assert.Equal({"Austria", "Germany", "Switzerland"}, Rows(201))
        Assert.Equal({"Berlin", "Dresden", "Hamburg", "Innsbruck", "Muenchen", "Wien", "Zuerich"}, Rows(202))
        Assert.Equal({"Ambient", "Blues", "Classical", "Dance", "Folk", "Jazz", "Metal", "Pop", "Rock"}, Rows(203))
        Assert.Equal({"64 kbps", "96 kbps", "128 kbps", "192 kbps"}, Rows(204))
        ' Before any filter is opened or ticked, the count property reads "0".
        Assert.Equal("0", Prop("#streams.count"))
    End Sub

    <Fact> Public Sub F2_TicksToggleAndCountriesAndCitiesTickEachOther()
        Run("open 5672")
        Run("select")
        Assert.Equal({"Austria"}, Ticked(201))
        Assert.Equal({"Innsbruck", "Wien"}, Rows(202).Take(2))
        Assert.Equal({"Innsbruck", "Wien"}, Ticked(202))
        ' The text before the backslash is the open filter's title, empty until one is opened, as
        ' F4's "A \ 2" shows.
        Assert.Equal(" \ 2", Prop("#streams.count"))
        Run("focus 202")
        ' Austria's cities head the city list, so moving down 2 from Innsbruck lands on the first
        ' city past them; ticking it also ticks Germany.
        Run("down 2")
        Run("select")
        Assert.Equal({"Austria", "Germany"}, Ticked(201))
        Assert.Equal(" \ 3", Prop("#streams.count"))
        Run("select")
        Assert.Equal({"Wien", "Berlin"}, Ticked(202))
    End Sub

    <Fact> Public Sub F3_SavesTheTicksAsANewFilterOfItsOwn()
        Run("open 5672")
        Run("select")
        Run("click 8", "A")
        Run("focus 203")
        ' In F1's sorted genre list, index 5 is Jazz (Ambient 0, Blues 1, Classical 2, Dance 3,
        ' Folk 4), which is what filter B stores.
        Run("down 5")
        Run("select")
        Run("click 8", "B")
        Dim saved = StoredFilters()
        Assert.Equal({"A", "B"}, saved.Select(Function(f) f.Titel))
        Assert.Equal({"Austria"}, saved(0).fCountrys)
        Assert.Equal({"Innsbruck", "Wien"}, saved(0).fCitys)
        Assert.Empty(saved(0).fGenres)
        Assert.Equal({"Jazz"}, saved(1).fGenres)
        ' The Austria tick stays after the first save, so B carries it as well.
        Assert.Equal({"Austria"}, saved(1).fCountrys)
    End Sub

    <Fact> Public Sub F4_OpensAFilterSavedInTheSameVisit()
        Run("open 5672")
        Run("select")
        Run("click 8", "A")
        Run("click 5", "A")
        Assert.Equal("Austria", Rows(201)(0))
        Assert.Equal({"Austria"}, Ticked(201))
        Assert.Equal("A \ 2", Prop("#streams.count"))
    End Sub

    <Fact> Public Sub F5_DeletesTheChosenFilter()
        ' Two filters are stored before the editor opens; the answer "X" below picks X by its
        ' label in the select dialog.
        Sharepoint.WriteFilter(Sharepoint.FilterPfad, New MyFilters With {.FilterList = {New MyFilter With {.Titel = "X"}, New MyFilter With {.Titel = "Y"}}.ToList()})
        Run("open 5672")
        Run("click 7", "X")
        Assert.Equal({"Y"}, StoredFilters().Select(Function(f) f.Titel))
    End Sub

    <Fact> Public Sub F6_LeavingClearsTicksAndOffersTheNewFilter()
        Run("open 5672")
        Run("select")
        Run("click 8", "A")
        Run("back")
        Assert.Equal(5670, GUIWindowManager.ActiveWindow)
        ' On the station window, clicking control 6 and answering "A" lists only the two stations
        ' that filter A lets through.
        Run("click 6", "A")
        Assert.Equal({"Alpenwelle", "Donau Jazz"}, Rows(50))
        Run("open 5672")
        Run("down 2")
        Run("select")
        ' The empty title shows that leaving the editor dropped both the ticks and the opened
        ' filter.
        Assert.Equal(" \ 1", Prop("#streams.count"))
    End Sub

End Class
