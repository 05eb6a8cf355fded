' Lets the user build a radio-stream filter by ticking countries, cities, genres and bitrates,
' shows how many streams match, and saves, loads or deletes named filters. On page load it makes
' sure the filter file exists and reads it through Sharepoint. It then builds sorted, distinct
' value lists from Sharepoint.Radios.StreamList and fills the four check lists from them. Each
' click on a list item goes through SetFilter, which updates the matching tick list, may tick
' linked cities or countries, moves ticked items to the top of every list and recounts through
' ByAll. The _sorted lists hold every available value, and the _s lists hold the current ticks;
' both are matched to the list controls by label text.
Imports MediaPortal.GUI.Library
Imports MediaPortal.Dialogs
Imports System.Windows.Forms
Imports MediaPortal.Util

Public Class ClassFilter
    Inherits GUIWindow

    ''' <summary>
    ''' Title of the filter last loaded or saved. It is shown in front of the match count and reset
    ''' to empty on every page load.
    ''' </summary>
    Private _filterTitel As String = ""
    Public Enum EFilter
        Countrys
        Citys
        Genre
        Bitrate
        Stars
    End Enum

    ''' <summary>
    ''' Every distinct value found in the stream list, sorted. The Sort_ methods rebuild these on
    ''' page load, and they give the full item set whenever a check list is rebuilt.
    ''' </summary>
    Private ReadOnly _sortedCountrys As New List(Of String)
    Private ReadOnly _sortedCitys As New List(Of String)
    Private ReadOnly _sortedGenres As New List(Of String)
    Private ReadOnly _sortedBitrate As New List(Of String)

    ''' <summary>
    ''' Labels currently ticked in each list. ByAll matches streams against them, SaveTheFilter
    ''' copies them, and OnPageDestroy empties them.
    ''' </summary>
    Private ReadOnly _sCountrys As New List(Of String)
    Private ReadOnly _sCitys As New List(Of String)
    Private ReadOnly _sGenres As New List(Of String)
    Private ReadOnly _sBitrate As New List(Of String)

    <SkinControl(5)> Protected OpenFilter As GUIButtonControl = Nothing
    <SkinControl(6)> Protected NewFilter As GUIButtonControl = Nothing
    <SkinControl(7)> Protected DeleteFilter As GUIButtonControl = Nothing
    <SkinControl(8)> Protected SaveFilter As GUIButtonControl = Nothing

    <SkinControl(201)> Protected ListCountrys As GUICheckListControl = Nothing
    <SkinControl(202)> Protected ListCitys As GUICheckListControl = Nothing
    <SkinControl(203)> Protected ListGenres As GUICheckListControl = Nothing
    <SkinControl(204)> Protected ListBitrate As GUICheckListControl = Nothing

    <SkinControl(211)> Protected IsCountrys As GUICheckButton = Nothing
    <SkinControl(212)> Protected IsCitys As GUICheckButton = Nothing
    <SkinControl(213)> Protected IsGenres As GUICheckButton = Nothing
    <SkinControl(214)> Protected IsBitrate As GUICheckButton = Nothing

    ''' <summary>
    ''' Fixed window id; the setter ignores its value. The same id is passed as the parent window
    ''' when the keyboard opens.
    ''' </summary>
    Public Overrides Property GetID As Int32
        Get
            Return 5672
        End Get
        Set(ByVal value As Int32)

        End Set
    End Property

    Public Overrides Function Init() As Boolean
        Return Load(GUIGraphicsContext.Skin + "\MyWebradioFilter.xml")
    End Function

    Protected Overrides Sub OnPageLoad()
        GUIPropertyManager.SetProperty("#currentmodule", "MyWebradio Filter")
        GUIPropertyManager.SetProperty("#streams.count", 0)


        _filterTitel = ""

        ' Writes the in-memory Sharepoint.Filter when the file is missing, so that ReadFilter
        ' always has a file to read.
        If Not My.Computer.FileSystem.FileExists(Sharepoint.FilterPfad) Then
            Sharepoint.WriteFilter(Sharepoint.FilterPfad, Sharepoint.Filter)
        End If
        Sharepoint.ReadFilter(Sharepoint.FilterPfad)

        ' These must run before FillFilter, which reads the _sorted lists they fill.
        Sort_Countrys()
        Sort_Citys()
        Sort_Genres()
        Sort_Bitrate()

        FillFilter(ListCountrys, _sortedCountrys)
        FillFilter(ListCitys, _sortedCitys)
        FillFilter(ListGenres, _sortedGenres)
        FillFilter(ListBitrate, _sortedBitrate)

        MyBase.OnPageLoad()
    End Sub

    Protected Overrides Sub OnPageDestroy(ByVal newWindowId As Integer)
        ' Empties the ticks so the next visit starts from the freshly filled, unticked lists.
        _sCountrys.Clear()
        _sCitys.Clear()
        _sGenres.Clear()
        _sBitrate.Clear()
        MyBase.OnPageDestroy(newWindowId)
    End Sub

    Protected Overrides Sub OnClicked(controlId As Integer, control As GUIControl, actionType As MediaPortal.GUI.Library.Action.ActionType)
        ' Each check list passes its own category to SetFilter. The buttons are checked below, and
        ' every click still reaches the base class.
        If control Is ListCountrys Then SetFilter(DirectCast(control, GUICheckListControl), EFilter.Countrys)
        If control Is ListCitys Then SetFilter(DirectCast(control, GUICheckListControl), EFilter.Citys)
        If control Is ListGenres Then SetFilter(DirectCast(control, GUICheckListControl), EFilter.Genre)
        If control Is ListBitrate Then SetFilter(DirectCast(control, GUICheckListControl), EFilter.Bitrate)

        If control Is OpenFilter Then
            ImportFilter()
        End If

        If control Is SaveFilter Then
            SaveTheFilter()
        End If

        If control Is DeleteFilter Then
            DeleteTheFilter()
        End If

        MyBase.OnClicked(controlId, control, actionType)
    End Sub

    Public Overrides Sub OnAction(action As Action)
        MyBase.OnAction(action)
    End Sub

    Public Overrides Function OnMessage(message As GUIMessage) As Boolean
        Return MyBase.OnMessage(message)
    End Function

    Private Sub ImportFilter()
        ' The first filter whose title equals the chosen label is loaded; if no title matches,
        ' nothing changes.
        Dim titel As String = SelectFilter()

        For Each f As MyFilter In Sharepoint.Filter.FilterList
            If f.Titel = titel Then
                _sCountrys.Clear()
                _sCitys.Clear()
                _sGenres.Clear()
                _sBitrate.Clear()

                FillFilter(ListCountrys, _sortedCountrys)
                FillFilter(ListCitys, _sortedCitys)
                FillFilter(ListGenres, _sortedGenres)
                FillFilter(ListBitrate, _sortedBitrate)

                ' The _s lists take the saved values, so later clicks and ByAll start from the
                ' loaded filter. Linked cities or countries are not added here.
                _sCountrys.AddRange(f.fCountrys)
                _sCitys.AddRange(f.fCitys)
                _sGenres.AddRange(f.fGenres)
                _sBitrate.AddRange(f.fBitrate)

                ' Puts the saved values first and ticks them. For example, saved ["Spain"] with
                ' all values ["France","Germany","Spain"] gives Spain (ticked), France, Germany.
                SortListenTyp2(f.fCountrys, _sortedCountrys, ListCountrys)
                SortListenTyp2(f.fCitys, _sortedCitys, ListCitys)
                SortListenTyp2(f.fGenres, _sortedGenres, ListGenres)
                SortListenTyp2(f.fBitrate, _sortedBitrate, ListBitrate)

                _filterTitel = f.Titel

                ByAll()
                Exit For
            End If
        Next
    End Sub


    Private Sub SaveTheFilter()
        Dim fi As New MyFilter
        fi.Titel = SetFilterTitel()
        ' A cancelled keyboard saves nothing.
        If fi.Titel Is Nothing Then Return
        ' Copies of the current ticks, so later ticks and ImportFilter leave the saved filter alone.
        fi.fCountrys = New List(Of String)(_sCountrys)
        fi.fCitys = New List(Of String)(_sCitys)
        fi.fGenres = New List(Of String)(_sGenres)
        fi.fBitrate = New List(Of String)(_sBitrate)

        ' Adds a new entry even when the title already exists. Selecting by title then finds the
        ' earlier entry first.
        Sharepoint.Filter.FilterList.Add(fi)
        Sharepoint.WriteFilter(Sharepoint.FilterPfad, Sharepoint.Filter)

        _filterTitel = fi.Titel

    End Sub

    ''' <summary>
    ''' Removes the first entry whose title equals the chosen label and rewrites the whole filter
    ''' file.
    ''' </summary>
    Private Sub DeleteTheFilter()
        Dim titel As String = SelectFilter()

        For Each f As MyFilter In Sharepoint.Filter.FilterList
            If titel = f.Titel Then
                Sharepoint.Filter.FilterList.Remove(f)
                Sharepoint.WriteFilter(Sharepoint.FilterPfad, Sharepoint.Filter)
                ' Leaving the loop right after Remove keeps the For Each from moving on over a
                ' list that has just changed.
                Exit For
            End If
        Next
    End Sub

    Private Function SelectFilter() As String
        ' Lists the filter titles in stored order, so duplicates show as separate rows with the
        ' same label.
        Dim dlg As GUIDialogSelect2 = DirectCast(GUIWindowManager.GetWindow(GUIWindow.Window.WINDOW_DIALOG_SELECT2), GUIDialogSelect2)

        dlg.SetHeading("Select Filter")

        Dim li As GUIListItem

        For Each f As MyFilter In Sharepoint.Filter.FilterList
            li = New GUIListItem
            li.Label = f.Titel
            dlg.Add(li)
        Next

        dlg.DoModal(GUIWindowManager.ActiveWindow)
        Return dlg.SelectedLabelText
    End Function

    ''' <summary>
    ''' Returns "" when no keyboard window is found, Nothing when input is not confirmed, and the
    ''' typed text otherwise. SaveTheFilter stops only on Nothing.
    ''' </summary>
    Private Function SetFilterTitel() As String
        Dim keyboard As VirtualKeyboard = DirectCast(GUIWindowManager.GetWindow(GUIWindow.Window.WINDOW_VIRTUAL_KEYBOARD) _
     , VirtualKeyboard)

        If keyboard Is Nothing Then Return ""
        keyboard.IsSearchKeyboard = True
        keyboard.Reset()
        keyboard.DoModal(GetID)
        If Not keyboard.IsConfirmed Then Return Nothing
        Return keyboard.Text
    End Function

    ''' <summary>
    ''' Counts the streams that pass all four category checks. With no ticks at all the count stays
    ''' 0 rather than the total. The property reads "title \ count", for example "Rock \ 12", or " \
    ''' 0" when no title is set.
    ''' </summary>
    Public Sub ByAll()
        Dim count As Integer = 0
        If (_sCountrys.Count + _sCitys.Count + _sBitrate.Count + _sGenres.Count > 0) Then

            Dim ls As IEnumerable(Of MyStream) = From ts In Sharepoint.Radios.StreamList _
                                                 Where Sharepoint.MatchesFilter(_sCountrys, ts.Country) _
                                                 And Sharepoint.MatchesFilter(_sCitys, ts.City) _
                                                 And Sharepoint.MatchesGenreFilter(_sGenres, ts.Genres) _
                                                 And Sharepoint.MatchesFilter(_sBitrate, ts.Bitrate) _
                                                 Select ts Distinct

            count = ls.Count()
        End If
        GUIPropertyManager.SetProperty("#streams.count", _filterTitel & " \ " & count)
    End Sub

    ''' <summary>
    ''' Only acts for True: it ticks every city that has a stream in any ticked country and adds it
    ''' to _sCitys. Unticking a country leaves its cities ticked. For example, ticking "Germany"
    ''' where its streams list "Berlin" and "Hamburg" ticks both. The country must already be in
    ''' _sCountrys, which SetFilter ensures.
    ''' </summary>
    Public Sub ByCountrys(sel As Boolean)
        If sel Then
            Dim ls As IEnumerable(Of MyStream) = From ts In Sharepoint.Radios.StreamList _
                                                Where _sCountrys.Contains(ts.Country) _
                                                Select ts Distinct
            For Each st As MyStream In ls
                For Each li As GUIListItem In ListCitys.ListItems
                    If st.City = li.Label Then
                        li.Selected = sel
                        If Not _sCitys.Contains(st.City) Then
                            _sCitys.Add(st.City)
                        End If
                    End If
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' Mirror of ByCountrys: ticking a city ticks and records the country of every stream in any
    ''' ticked city.
    ''' </summary>
    Public Sub ByCitys(sel As Boolean)
        If sel Then
            Dim ls As IEnumerable(Of MyStream) = From ts In Sharepoint.Radios.StreamList _
                                                Where _sCitys.Contains(ts.City) _
                                                Select ts Distinct

            For Each st As MyStream In ls
                For Each li As GUIListItem In ListCountrys.ListItems
                    If st.Country = li.Label Then
                        li.Selected = sel
                        If Not _sCountrys.Contains(st.Country) Then
                            _sCountrys.Add(st.Country)
                        End If
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds a list with ticked labels first, in their current display order, followed by the
    ''' unticked values in sorted order. The ticks are then set again because Clear dropped the old
    ''' items. Example: full [A,B,C] with B ticked becomes B (ticked), A, C.
    ''' </summary>
    Private Sub SortListen(ls As List(Of String), lv As GUICheckListControl)
        Dim aktiv As List(Of String) = (From li As GUIListItem In lv.ListItems Where li.Selected Select li.Label).ToList
        lv.Clear()

        Dim item As GUIListItem
        For Each eintrag1 As String In aktiv
            item = New GUIListItem
            item.Label = eintrag1
            lv.Add(item)
        Next

        For Each eintrag As String In ls.Where(Function(s1) Not aktiv.Contains(s1))
            item = New GUIListItem
            item.Label = eintrag
            lv.Add(item)
        Next

        For Each li1 As GUIListItem In lv.ListItems.Where(Function(li2) aktiv.Contains(li2.Label))
            li1.Selected = True
        Next
    End Sub

    ''' <summary>
    ''' Same layout as SortListen, but the ticked set comes from ls (a saved filter) instead of the
    ''' control. Saved values that are missing from lAll still appear at the top.
    ''' </summary>
    Private Sub SortListenTyp2(ls As List(Of String), lAll As List(Of String), lv As GUICheckListControl)
        lv.Clear()

        Dim item As GUIListItem
        For Each eintrag1 As String In ls
            item = New GUIListItem
            item.Label = eintrag1
            lv.Add(item)
        Next

        For Each eintrag As String In lAll.Where(Function(s1) Not ls.Contains(s1))
            item = New GUIListItem
            item.Label = eintrag
            lv.Add(item)
        Next

        For Each li1 As GUIListItem In lv.ListItems.Where(Function(li2) ls.Contains(li2.Label))
            li1.Selected = True
        Next
    End Sub

    ''' <summary>
    ''' Toggles the item under the cursor. When unticking, the By call does nothing and the label is
    ''' removed. When ticking, the label is added before the By call so its query includes the new
    ''' value. All four lists are re-sorted because a link can tick items in another list.
    ''' </summary>
    Private Sub SetFilter(lc As GUICheckListControl, f As EFilter)
        If lc.SelectedListItem.Selected Then
            lc.SelectedListItem.Selected = False
            Select Case f
                Case EFilter.Countrys
                    ByCountrys(False)
                    _sCountrys.Remove(lc.SelectedListItem.Label)
                Case EFilter.Citys
                    ByCitys(False)
                    _sCitys.Remove(lc.SelectedListItem.Label)
                Case EFilter.Genre
                    _sGenres.Remove(lc.SelectedListItem.Label)
                Case EFilter.Bitrate
                    _sBitrate.Remove(lc.SelectedListItem.Label)
            End Select
        Else
            lc.SelectedListItem.Selected = True
            Select Case f
                Case EFilter.Countrys
                    _sCountrys.Add(lc.SelectedListItem.Label)
                    ByCountrys(True)
                Case EFilter.Citys
                    _sCitys.Add(lc.SelectedListItem.Label)
                    ByCitys(True)
                Case EFilter.Genre
                    _sGenres.Add(lc.SelectedListItem.Label)
                Case EFilter.Bitrate
                    _sBitrate.Add(lc.SelectedListItem.Label)
            End Select
        End If

        SortListen(_sortedCountrys, ListCountrys)
        SortListen(_sortedCitys, ListCitys)
        SortListen(_sortedGenres, ListGenres)
        SortListen(_sortedBitrate, ListBitrate)

        ByAll()

    End Sub

    ''' <summary>
    ''' Replaces the control's items with one unticked item per value, keeping the list order.
    ''' </summary>
    Private Shared Sub FillFilter(filter As GUICheckListControl, list As List(Of String))
        filter.Clear()
        Dim li As GUIListItem
        For Each eintrag As String In list
            li = New GUIListItem
            li.Label = eintrag
            filter.Add(li)
        Next

    End Sub

    Private Sub Sort_Countrys()
        _sortedCountrys.Clear()

        ' Where is evaluated lazily, so Contains sees countries added in earlier passes; this is
        ' what removes duplicates. Empty countries are skipped.
        For Each s As MyStream In Sharepoint.Radios.StreamList.Where(Function(s1) Not _sortedCountrys.Contains(s1.Country) And Not s1.Country = "")
            _sortedCountrys.Add(s.Country)
        Next
        _sortedCountrys.Sort()
    End Sub

    Private Sub Sort_Citys()
        _sortedCitys.Clear()
        Dim li As New List(Of String)
        ' Deduplicates through li as Sort_Countrys does, but empty cities are only removed after
        ' sorting.
        For Each s As MyStream In Sharepoint.Radios.StreamList.Where(Function(s1) Not li.Contains(s1.City))
            li.Add(s.City)
        Next
        li.Sort()
        For Each s As String In li.Where(Function(c1) Not c1 = "")
            _sortedCitys.Add(s)
        Next
    End Sub

    Private Sub Sort_Genres()
        _sortedGenres.Clear()
        Dim li As New List(Of String)

        For Each s As MyStream In Sharepoint.Radios.StreamList
            ' Streams whose genre text contains "<" are skipped entirely. InStr returns a
            ' position, so any non-zero value counts as True.
            If InStr(s.Genres, "<") Then Continue For
            ' Genres are comma-separated; ", " is first reduced to "," so "Rock, Pop" yields
            ' "Rock" and "Pop". Empty parts are dropped.
            Dim gg() As String = Split(s.Genres.Replace(", ", ","), ",")
            For Each g As String In gg
                If Not li.Contains(g) And Not g = "" Then li.Add(g)
            Next
        Next
        li.Sort()
        For Each g1 As String In li.Where(Function(g2) Not g2 = "")
            _sortedGenres.Add(g1)
        Next
    End Sub

    Private Sub Sort_Bitrate()
        _sortedBitrate.Clear()
        Dim li As New List(Of String)
        Dim s0 As String
        For Each s As MyStream In Sharepoint.Radios.StreamList
            ' Pads to five digits so the text sort orders bitrates by number: "96 kbps" becomes
            ' "00096" and sorts before "00128". Longer values are kept whole.
            s0 = s.Bitrate.Replace(" kbps", "").PadLeft(5, "0"c)
            If Not li.Contains(s0) Then
                li.Add(s0)
            End If
        Next
        li.Sort()
        ' Any bitrate text that is still not a number after " kbps" is removed makes CInt throw.
        For Each s0 In li
            ' CInt drops the padding again, so "00096" is shown as "96 kbps".
            _sortedBitrate.Add(CInt(s0) & " kbps")
        Next
    End Sub


End Class
