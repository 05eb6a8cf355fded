' A MediaPortal window that lists web radio stations and lets the user narrow the list by a stored
' filter, a favourite list or a title search, hide stations, edit favourite lists and play the
' selected stream. Station, favourite and filter data live in shared state on Sharepoint.
' OnPageLoad reads that data from its paths, and each change (hidden flag, love flag, play count,
' favourites) is written back through a Sharepoint write method right after the in-memory change.
' Each list item carries the station ID in both ItemId and DVDLabel, and SetInfo, Play and
' Remove_Station read it back from there. _radios holds only what Load_Faced shows, while
' filtering, favourites, info and removal always work on the full Sharepoint.Radios.
#Region "Usings"

Imports System.Linq
Imports System.Windows.Forms
Imports MediaPortal.Dialogs
Imports MediaPortal.GUI.Library
Imports MediaPortal.Player
Imports MediaPortal.Util

#End Region

''' <summary>
''' Serves both as the window shown by the window manager and as the plugin description read by
''' setup, and both use the window ID 5670.
''' </summary>
Public Class ClassTitel : Inherits GUIWindow : Implements ISetupForm

#Region "Skin"

    ''' <summary>
    ''' These fields are bound by SkinControl id to controls in MyWebradio.xml when Load runs in
    ''' Init. OnClicked tells buttons apart by comparing the clicked control with these fields by
    ''' reference.
    ''' </summary>
    <SkinControl(50)> Protected CntrlFacade As GUIFacadeControl = Nothing
    <SkinControl(6)> Protected SetFilter As GUIButtonControl = Nothing
    <SkinControl(7)> Protected SortCountrys As GUIButtonControl = Nothing
    <SkinControl(8)> Protected SortCitys As GUIButtonControl = Nothing
    <SkinControl(9)> Protected SortBitrate As GUIButtonControl = Nothing
    <SkinControl(10)> Protected SaveFilter As GUIButtonControl = Nothing
    <SkinControl(11)> Protected SetFavoriten As GUIButtonControl = Nothing
    <SkinControl(12)> Protected AddFavoriten As GUIButtonControl = Nothing
    <SkinControl(13)> Protected DelFavoriten As GUIButtonControl = Nothing
    <SkinControl(14)> Protected Search As GUIButtonControl = Nothing
    <SkinControl(15)> Protected RemoveStation As GUIButtonControl = Nothing
    <SkinControl(19)> Protected ResetStations As GUIButtonControl = Nothing

#End Region

#Region "Properties"

    ''' <summary>
    ''' Returns the same 5670 as GetWindowId, so keep the two equal when changing either one; the
    ''' setter ignores any assigned value.
    ''' </summary>
    Public Overrides Property GetID() As Integer
        Get
            Return 5670
        End Get
        Set(value As Integer)
        End Set
    End Property

    ''' <summary>
    ''' The station list Load_Faced shows: either Sharepoint.Radios itself or a subset built by
    ''' Search_Now from entries of Sharepoint.Radios.
    ''' </summary>
    Private _radios As MyStreams
    ''' <summary>
    ''' Set by Play to the ID of the station it last started.
    ''' </summary>
    Public Property ActStreamId As Integer = 0

#End Region

#Region "SetupForm"

    Public Function PluginName() As String Implements ISetupForm.PluginName
        Return "MyWebradio"
    End Function

    Function Description() As String Implements ISetupForm.Description
        Return "MyWebradio"
    End Function

    Function Author() As String Implements ISetupForm.Author
        Return "GarleNix"
    End Function

    Sub ShowPlugin() Implements ISetupForm.ShowPlugin
    End Sub

    Function CanEnable() As Boolean Implements ISetupForm.CanEnable
        Return True
    End Function

    Function GetWindowId() As Integer Implements ISetupForm.GetWindowId
        Return 5670
    End Function

    Function DefaultEnabled() As Boolean Implements ISetupForm.DefaultEnabled
        Return True
    End Function

    Function HasSetup() As Boolean Implements ISetupForm.HasSetup
        Return False
    End Function

    Function GetHome(ByRef strButtonText As String, ByRef strButtonImage As String, _
                     ByRef strButtonImageFocus As String, ByRef strPictureImage As String) _
                     As Boolean Implements ISetupForm.GetHome
        ' Returning True with this label and empty image names gives the plugin a home entry named
        ' after PluginName.
        strButtonText = PluginName()
        strButtonImage = String.Empty
        strButtonImageFocus = String.Empty
        strPictureImage = String.Empty
        Return True
    End Function

#End Region

#Region "laden"

    Public Overrides Function Init() As Boolean
        Return Load(GUIGraphicsContext.Skin & "\MyWebradio.xml")
    End Function

    Protected Overrides Sub OnPageLoad()
        ' Favourites and filters are read again on every page load, so edits to their files show
        ' up on the next visit.
        Sharepoint.ReadFavoriten(Sharepoint.FavoritenPfad)
        Sharepoint.ReadFilter(Sharepoint.FilterPfad)
        ' Search_Now replaces _radios with its matches, so after a search this stays set and
        ' Load_Faced lists the search result; the reset button lists all stations again.
        If _radios Is Nothing Then
            ' The station file is read only while _radios is still Nothing. After that, play
            ' counts and hidden flags stay in memory and are written to disk as they change.
            Sharepoint.ReadRadioStream(Sharepoint.SenderPfad)
            _radios = Sharepoint.Radios
        End If
        'listMode ON
        CntrlFacade.CurrentLayout = GUIFacadeControl.Layout.List
        Load_Faced()
        MyBase.OnPageLoad()
    End Sub

#End Region

#Region "Player Interface"

    ''' <summary>
    ''' Rebuilds the list from _radios and leaves out hidden (Block) stations, so with three
    ''' stations of which one is hidden, #itemcount gets the label for 2. After the rebuild it fills
    ''' the info properties for the item that ends up selected; on an empty list the previous info
    ''' values stay.
    ''' </summary>
    Sub Load_Faced()
        CntrlFacade.Clear()
        For Each t In _radios.StreamList
            ' Lets pending window messages run once per station, so a long list does not block the
            ' UI while each logo is looked up on disk.
            Application.DoEvents()
            If Not t.Block Then
                Dim item1 As New GUIListItem
                item1.Path = t.URL
                item1.ItemId = t.ID
                item1.Label = t.Titel
                ' SetInfo, Play and Remove_Station parse this text back into the station ID, so it
                ' must stay the plain numeric ID.
                item1.DVDLabel = CStr(t.ID)
                item1.ThumbnailImage = GetLogo(t)
                item1.IconImage = GetLogo(t)
                GUIControl.AddListItemControl(GetID, CntrlFacade.GetID, item1)
            End If
        Next
        GUIPropertyManager.SetProperty("#itemcount", Utils.GetObjectCountLabel(CntrlFacade.Count))
        GUIPropertyManager.SetProperty("#currentmodule", "Sender")
        GUIPropertyManager.SetProperty("#stream.sort", "Sender")
        If CntrlFacade.Count > 0 Then
            GUIControl.SelectItemControl(GetID, CntrlFacade.GetID, CntrlFacade.SelectedListItem.ItemId)
            SetInfo(CntrlFacade.SelectedListItem.DVDLabel)
        End If
    End Sub

    ''' <summary>
    ''' After the base handler has processed the key, for example by moving the selection, the info
    ''' panel is refreshed for the newly selected item. Any exception from either step is discarded.
    ''' </summary>
    Public Overrides Sub OnAction(ByVal action As Action)
        Try
            MyBase.OnAction(action)
            SetInfo(CntrlFacade.SelectedListItem.DVDLabel)
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Info"

    ''' <summary>
    ''' id is a DVDLabel text, and CDbl turns it into a number to compare with n.ID; text that is
    ''' not a number throws. The search runs over the full Sharepoint.Radios, so it finds stations
    ''' from any of the list views. The first matching ID wins, and if none matches all properties
    ''' keep their previous values.
    ''' </summary>
    Sub SetInfo(ByVal id As String)
        For Each n In Sharepoint.Radios.StreamList
            If n.ID = CDbl(id) Then
                'rating scale 0 ... 10
                Dim rating As Integer
                ' CInt rounds half to even: 37 plays give 3.7 and rating 4, 45 give 4.5 and rating
                ' 4, 55 give 5.5 and rating 6, and 100 or more give 10.
                If n.PlayCount < 100 Then
                    rating = CInt(n.PlayCount / 10)
                Else
                    rating = 10
                End If
                GUIPropertyManager.SetProperty("#stream.rating", CStr(rating))
                GUIPropertyManager.SetProperty("#stream.genre", n.Genres)
                GUIPropertyManager.SetProperty("#stream.bitrate", n.Bitrate)
                GUIPropertyManager.SetProperty("#stream.playcount", CStr(n.PlayCount))
                GUIPropertyManager.SetProperty("#stream.description", n.Description)
                GUIPropertyManager.SetProperty("#stream.country", n.Country)
                GUIPropertyManager.SetProperty("#stream.city", n.City)
                ' The skin shows these image names, and clearing the value hides the image.
                If n.Love Then
                    GUIPropertyManager.SetProperty("#stream.love", "love.png")
                Else
                    GUIPropertyManager.SetProperty("#stream.love", "")
                End If
                If n.Home <> "" Then
                    GUIPropertyManager.SetProperty("#stream.www", "www.png")
                Else
                    GUIPropertyManager.SetProperty("#stream.www", "")
                End If
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Also clears the facebook and twitter properties, which SetInfo never sets. Set_Favoriten
    ''' calls it so that no info from the old list remains.
    ''' </summary>
    Private Shared Sub ClearInfo()
        GUIPropertyManager.SetProperty("#stream.rating", "")
        GUIPropertyManager.SetProperty("#stream.genre", "")
        GUIPropertyManager.SetProperty("#stream.bitrate", "")
        GUIPropertyManager.SetProperty("#stream.playcount", "")
        GUIPropertyManager.SetProperty("#stream.description", "")
        GUIPropertyManager.SetProperty("#stream.country", "")
        GUIPropertyManager.SetProperty("#stream.city", "")
        GUIPropertyManager.SetProperty("#stream.love", "")
        GUIPropertyManager.SetProperty("#stream.www", "")
        GUIPropertyManager.SetProperty("#stream.facebook", "")
        GUIPropertyManager.SetProperty("#stream.twitter", "")
    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Each check is independent and compares the clicked control by reference. Any exception from
    ''' a handler is discarded, and the base OnClicked still runs afterwards.
    ''' </summary>
    Protected Overrides Sub OnClicked(ByVal controlId As Integer, ByVal control As GUIControl, ByVal actionType As Action.ActionType)
        Try
            'Filter
            If control Is SetFilter Then
                FilterStreams()
            End If
            'Favoriten
            If control Is SetFavoriten Then
                Set_Favoriten()
            End If
            If control Is AddFavoriten Then
                Add_Favoriten()
            End If
            If control Is DelFavoriten Then
                Del_Favoriten()
            End If
            'Search
            If control Is Search Then
                Search_Now()
            End If
            'Remove Station
            If control Is RemoveStation Then
                Remove_Station()
            End If
            If control Is ResetStations Then
                ' Points _radios back at the full list, which undoes a search. Hidden stations
                ' still stay out because Load_Faced skips them.
                _radios = Sharepoint.Radios
                Load_Faced()
            End If

            'play music
            If control Is CntrlFacade And actionType = Action.ActionType.ACTION_SELECT_ITEM Then
                Play()
            End If
        Catch ex As Exception
        End Try
        MyBase.OnClicked(controlId, control, actionType)
    End Sub

#End Region

#Region "Button 6 Filter"

    ''' <summary>
    ''' Rebuilds the list from the full station list, keeping stations that are not hidden and
    ''' match every part of the chosen filter.
    ''' </summary>
    Sub FilterStreams()
        'Dialog für Auswahl einblenden
        Dim dlg2 As GUIDialogSelect2 = DirectCast(GUIWindowManager.GetWindow(GUIWindow.Window.WINDOW_DIALOG_SELECT2), GUIDialogSelect2)
        ' The dialog offers every filter title in list order.
        dlg2.SetHeading("Select Filter")

        For Each m In Sharepoint.Filter.FilterList
            Dim item1 As New GUIListItem()
            item1.Label = m.Titel
            dlg2.Add(item1)
        Next

        'anzeigen
        dlg2.DoModal(GUIWindowManager.ActiveWindow)
        'Ergebnis abfragen
        Dim filter As String = dlg2.SelectedLabelText
        'Filter auf neue Liste übertragen
        Dim actFilter = New MyFilter
        ' With duplicate titles, the first filter wins. If the returned label matches no title,
        ' for example when the dialog is closed without a choice, actFilter stays a new MyFilter,
        ' and the result then depends on how the Matches methods treat its default fields.
        For Each m In Sharepoint.Filter.FilterList
            If m.Titel = filter Then
                actFilter = m
                Exit For
            End If
        Next
        'DoFilter
        Dim query As IEnumerable(Of MyStream) = From s In Sharepoint.Radios.StreamList _
                                                Where Sharepoint.MatchesFilter(actFilter.fCountrys, s.Country) _
                                                And Sharepoint.MatchesFilter(actFilter.fCitys, s.City) _
                                                And Sharepoint.MatchesGenreFilter(actFilter.fGenres, s.Genres) _
                                                And Sharepoint.MatchesFilter(actFilter.fBitrate, s.Bitrate) _
                                                And Not s.Block _
                                                Select s Distinct
        ' The query is lazy and runs over Sharepoint.Radios only in the loop below, after the list
        ' has been cleared.
        CntrlFacade.Clear()
        For Each m In query
            Dim item1 As New GUIListItem
            item1.Path = m.URL
            item1.ItemId = m.ID
            item1.Label = m.Titel
            item1.DVDLabel = CStr(m.ID)
            item1.ThumbnailImage = GetLogo(m)
            item1.IconImage = GetLogo(m)
            GUIControl.AddListItemControl(GetID, CntrlFacade.GetID, item1)
        Next
        GUIPropertyManager.SetProperty("#itemcount", Utils.GetObjectCountLabel(CntrlFacade.Count))
        ' The header shows the chosen filter title in place of the module name.
        GUIPropertyManager.SetProperty("#currentmodule", filter)
        GUIPropertyManager.SetProperty("#stream.sort", "Filter")
        GUIControl.SelectItemControl(GetID, CntrlFacade.GetID, 1)
    End Sub

#End Region

#Region "Button 15 Remove"
    ''' <summary>
    ''' Hides the selected station instead of deleting it. Block is set on the entry in
    ''' Sharepoint.Radios and saved, so it stays hidden in every view and after a reset, because
    ''' every listing skips blocked stations.
    ''' </summary>
    Sub Remove_Station()
        ' Read before the dialog opens, because the ID must belong to the item the user confirms.
        Dim id As String = CntrlFacade.SelectedListItem.DVDLabel
        Dim dlg As GUIDialogYesNo = DirectCast(GUIWindowManager.GetWindow(GUIWindow.Window.WINDOW_DIALOG_YES_NO), GUIDialogYesNo)
        dlg.SetHeading("                   remove " + CntrlFacade.SelectedListItem.Label + " ?")
        dlg.DoModal(GUIWindowManager.ActiveWindow)
        If dlg.IsConfirmed Then
            For Each t In Sharepoint.Radios.StreamList
                If t.ID = CDbl(id) Then
                    t.Block = True
                    CntrlFacade.RemoveSubItem(id)
                    Exit For
                End If
            Next
            ' The whole station list is written after any confirmation, even when no entry matched
            ' the ID.
            Sharepoint.WriteRadioStreams(Sharepoint.SenderPfad, Sharepoint.Radios)
        End If
    End Sub
#End Region

#Region "Button 14 Search"
    ''' <summary>
    ''' Case-insensitive substring match on the titles of stations that are not hidden. An empty
    ''' input matches each of them, because InStr returns the start position for an empty search
    ''' string.
    ''' </summary>
    Private Sub Search_Now()
        ' If the keyboard window is not available, the method returns and leaves both the list and
        ' _radios unchanged.
        Dim keyboard As VirtualKeyboard = DirectCast(GUIWindowManager.GetWindow(GUIWindow.Window.WINDOW_VIRTUAL_KEYBOARD), VirtualKeyboard)
        If keyboard Is Nothing Then
            Return
        End If
        keyboard.Reset()
        keyboard.DoModal(Me.GetID)
        ' Read after DoModal returns, so it holds what the user typed.
        Dim text As String = keyboard.Text

        CntrlFacade.Clear()
        ' The matches also become _radios, so OnPageLoad shows this subset afterwards.
        _radios = New MyStreams()

        For Each t In Sharepoint.Radios.StreamList
            ' InStr returns the 1-based match position or 0. For example, "rock" in "Classic Rock
            ' FM" gives 9 with the case-insensitive CompareMethod.Text. Both conditions are always
            ' evaluated, because the operator is And.
            If InStr(1, t.Titel, text, CompareMethod.Text) <> 0 And Not t.Block Then
                Dim item1 As New GUIListItem
                item1.Path = t.URL
                item1.ItemId = t.ID
                item1.Label = t.Titel
                item1.DVDLabel = CStr(t.ID)
                item1.ThumbnailImage = GetLogo(t)
                item1.IconImage = GetLogo(t)
                GUIControl.AddListItemControl(GetID, CntrlFacade.GetID, item1)
                _radios.StreamList.Add(t)
            End If
        Next
        GUIPropertyManager.SetProperty("#itemcount", Utils.GetObjectCountLabel(CntrlFacade.Count))
        GUIPropertyManager.SetProperty("#currentmodule", text)
        GUIPropertyManager.SetProperty("#stream.sort", "Search")
        ' The header shows the search text, and _radios now holds exactly the listed matches.
        GUIControl.SelectItemControl(GetID, CntrlFacade.GetID, 1)
    End Sub
#End Region

#Region "Button 11 Favoriten abrufen"

    Private Sub Set_Favoriten()
        'Dialog für Auswahl einblenden
        Dim dlg2 As GUIDialogSelect2 = DirectCast(GUIWindowManager.GetWindow(GUIWindow.Window.WINDOW_DIALOG_SELECT2), GUIDialogSelect2)
        ' Every favourite list title is offered. The list chosen decides which stations appear.
        dlg2.SetHeading("Favoriten")

        For Each m In Sharepoint.Favoriten.FavoritenList
            Dim item1 As New GUIListItem()
            item1.Label = m.Titel
            dlg2.Add(item1)
        Next

        'anzeigen
        dlg2.DoModal(GUIWindowManager.ActiveWindow)
        'Ergebnis abfragen
        Dim favorit As String = dlg2.SelectedLabelText

        ' Stays empty when no title matches the selection. After a match it refers to that
        ' favourite's own fIDs list, which this method only reads.
        Dim tmpList As New List(Of String)
        For Each m In Sharepoint.Favoriten.FavoritenList
            If favorit = m.Titel Then
                tmpList = m.fIDs
                Exit For
            End If
        Next
        CntrlFacade.Clear()
        ClearInfo()
        ' With no match or an empty favourite list, the view stays empty with cleared info.
        ' _radios is not changed, so the next page load lists it again.
        If tmpList.Count > 0 Then
            ' Items follow the order of IDs stored in the favourite list, not the station order.
            ' IDs with no matching station are skipped.
            For Each id In tmpList
                For Each t In Sharepoint.Radios.StreamList
                    ' Stored IDs are strings, so each one is parsed with CDbl; an entry that is
                    ' not numeric throws and ends the rebuild through OnClicked.
                    If CDbl(id) = t.ID Then
                        Dim item1 As New GUIListItem
                        item1.Path = t.URL
                        item1.ItemId = t.ID
                        item1.Label = t.Titel
                        item1.DVDLabel = CStr(t.ID)
                        item1.ThumbnailImage = GetLogo(t)
                        item1.IconImage = GetLogo(t)
                        GUIControl.AddListItemControl(GetID, CntrlFacade.GetID, item1)
                        Exit For
                    End If
                Next
            Next
            GUIControl.SelectItemControl(GetID, CntrlFacade.GetID, 1)
            SetInfo(CntrlFacade.SelectedListItem.DVDLabel)
        End If
        GUIPropertyManager.SetProperty("#itemcount", Utils.GetObjectCountLabel(CntrlFacade.Count))
        GUIPropertyManager.SetProperty("#currentmodule", favorit)
        GUIPropertyManager.SetProperty("#stream.sort", "Favoriten")
    End Sub
#End Region

#Region "Button 12 Favoriten sichern"
    Private Sub Add_Favoriten()
        ' Only a selected item with a positive station ID can be added, so stations with ID 0 or
        ' below are never offered here.
        Dim idf As Integer = CntrlFacade.SelectedListItem.ItemId
        If idf > 0 Then
            'Dialog für Auswahl einblenden
            Dim dlg2 As GUIDialogSelect2 = DirectCast(GUIWindowManager.GetWindow(GUIWindow.Window.WINDOW_DIALOG_SELECT2), GUIDialogSelect2)
            dlg2.SetHeading("Add Favorites")

            For Each m In Sharepoint.Favoriten.FavoritenList
                Dim item1 As New GUIListItem()
                item1.Label = m.Titel
                dlg2.Add(item1)
            Next

            'anzeigen
            dlg2.DoModal(GUIWindowManager.ActiveWindow)
            'Ergebnis abfragen
            Dim favorit As String = dlg2.SelectedLabelText
            'In Favoritenliste speichern
            For Each m In Sharepoint.Favoriten.FavoritenList
                If favorit = m.Titel Then
                    ' The check stops the same ID from being stored twice in one list, and the
                    ' Love flag and station save happen only when the ID is really added.
                    If Not m.fIDs.Contains(CStr(idf)) Then
                        m.fIDs.Add(CStr(idf))
                        'Fav in Userdaten
                        For Each stream In Sharepoint.Radios.StreamList
                            If idf = stream.ID Then
                                ' Love on the station drives the love.png image in SetInfo. It is
                                ' saved at once with the whole station list.
                                stream.Love = True
                                Sharepoint.WriteRadioStreams(Sharepoint.SenderPfad, Sharepoint.Radios)
                                Exit For
                            End If
                        Next
                        Exit For
                    End If
                End If
            Next
            ' The favourites file is written on every call, even when nothing was added.
            Sharepoint.WriteFavoriten(Sharepoint.FavoritenPfad, Sharepoint.Favoriten)
        End If
    End Sub
#End Region

#Region "Button 13 Favoriten entfernen"
    ''' <summary>
    ''' The dialog offers only the favourite lists that already contain the selected station.
    ''' </summary>
    Private Sub Del_Favoriten()
        Dim id As Integer = CntrlFacade.SelectedListItem.ItemId
        'Dialog für Auswahl einblenden
        If id > 0 Then
            Dim dlg2 As GUIDialogSelect2 = DirectCast(GUIWindowManager.GetWindow(GUIWindow.Window.WINDOW_DIALOG_SELECT2), GUIDialogSelect2)
            dlg2.SetHeading("Remove from Favorites")

            For Each m In Sharepoint.Favoriten.FavoritenList
                If m.fIDs.Contains(CStr(id)) Then
                    Dim item1 As New GUIListItem()
                    item1.Label = m.Titel
                    dlg2.Add(item1)
                End If
            Next
            'anzeigen
            dlg2.DoModal(GUIWindowManager.ActiveWindow)
            'Ergebnis abfragen
            Dim favorit As String = dlg2.SelectedLabelText
            'Aus Favoritenliste entfernen
            For Each m In Sharepoint.Favoriten.FavoritenList
                If favorit = m.Titel Then
                    ' Remove drops the first matching ID text and does nothing when it is absent.
                    m.fIDs.Remove(CStr(id))
                    'Fav in Userdaten
                    For Each stream In Sharepoint.Radios.StreamList
                        If id = stream.ID Then
                            ' Love stays only while another list still holds the station.
                            stream.Love = Sharepoint.Favoriten.FavoritenList.Any(Function(f) f.fIDs.Contains(CStr(id)))
                            Sharepoint.WriteRadioStreams(Sharepoint.SenderPfad, Sharepoint.Radios)
                            Exit For
                        End If
                    Next
                    Exit For
                End If
            Next
            ' The favourites are saved after the Love flag, so both files reflect the removal.
            Sharepoint.WriteFavoriten(Sharepoint.FavoritenPfad, Sharepoint.Favoriten)
        End If
    End Sub
#End Region

#Region "Play"

    ''' <summary>
    ''' The label, ActStreamId and play count all come from the item selected when the action
    ''' arrives. The list item Path is the stream URL.
    ''' </summary>
    Private Sub Play()
        GUIPropertyManager.SetProperty("#active.Station", CntrlFacade.SelectedListItem.Label)
        ActStreamId = CInt(CntrlFacade.SelectedListItem.DVDLabel)
        g_Player.PlayAudioStream(CntrlFacade.SelectedListItem.Path)
        SetPlaycount(CInt(CntrlFacade.SelectedListItem.DVDLabel))
    End Sub

    ''' <summary>
    ''' Only the first station with this ID is counted, and each play rewrites the whole station
    ''' file.
    ''' </summary>
    Private Shared Sub SetPlaycount(ByVal id As Integer)
        Dim query As IEnumerable(Of MyStream) = From s1 In Sharepoint.Radios.StreamList Where s1.ID = id
        For Each t In query
            t.PlayCount += 1
            Sharepoint.WriteRadioStreams(Sharepoint.SenderPfad, Sharepoint.Radios)
            Exit For
        Next
    End Sub

#End Region

#Region "Cover Manager"

    ''' <summary>
    ''' The logo is looked up in LogoPfad under the station title with the extensions png, jpg, jpeg
    ''' and gif, in that order. For "Radio X" with both "Radio X.jpg" and "Radio X.gif" present, the
    ''' jpg is returned. Without any local file, the stream's own Logo value is used if set, and
    ''' otherwise the default image.
    ''' </summary>
    Private Shared Function GetLogo(ByVal stream As MyStream) As String
        ' LogoPfad is joined without a separator, so it must end with one for these names to point
        ' inside that folder.
        Dim png As String = Sharepoint.LogoPfad + stream.Titel + ".png"
        Dim jpg As String = Sharepoint.LogoPfad + stream.Titel + ".jpg"
        Dim jpeg As String = Sharepoint.LogoPfad + stream.Titel + ".jpeg"
        Dim gif As String = Sharepoint.LogoPfad + stream.Titel + ".gif"
        If My.Computer.FileSystem.FileExists(png) Then
            Return png
        End If
        If My.Computer.FileSystem.FileExists(jpg) Then
            Return jpg
        End If
        If My.Computer.FileSystem.FileExists(jpeg) Then
            Return jpeg
        End If
        If My.Computer.FileSystem.FileExists(gif) Then
            Return gif
        End If
        If stream.Logo <> "" Then
            Return stream.Logo
        End If
        Return "DefaultMyRadioStreamBIG.png"
    End Function

#End Region
End Class
