' Provides a MediaPortal window for managing web-radio favourite lists: creating, renaming,
' deleting and saving named lists, and removing stations from them. On page load the favourites
' are read from disk and their titles fill the Fav list. Clicking a favourite selects it alone and
' refills the Sen list with its stations. The label of the selected favourite is the key that
' every edit uses to find its MyFavorit. Saving first recomputes each stream's Love flag from all
' favourites, then writes both the favourites and the streams.
Imports MediaPortal.GUI.Library
Imports MediaPortal.Util
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Security
Imports MediaPortal.Dialogs

Public Class ClassFavoriten
    Inherits GUIWindow
    ''' <summary>
    ''' The attribute numbers bind these fields to the controls with those ids in the skin XML, so
    ''' they must match the skin file.
    ''' </summary>
    <SkinControlAttribute(5)> Protected NewList As GUIButtonControl = Nothing
    <SkinControlAttribute(6)> Protected DeleteList As GUIButtonControl = Nothing
    <SkinControlAttribute(7)> Protected RenameList As GUIButtonControl = Nothing
    <SkinControlAttribute(8)> Protected SaveList As GUIButtonControl = Nothing
    <SkinControlAttribute(20)> Protected Fav As GUICheckListControl = Nothing
    <SkinControlAttribute(21)> Protected Sen As GUICheckListControl = Nothing
    Public Overrides Property GetID() As Integer
        Get
            ' The setter ignores its value, so the id always stays fixed.
            Return 5673
        End Get
        Set(ByVal value As Integer)

        End Set
    End Property
    Public Overrides Function Init() As Boolean
        Return Load(GUIGraphicsContext.Skin + "\MyWebradioFavoriten.xml")
    End Function
    Protected Overrides Sub OnPageLoad()
        GUIPropertyManager.SetProperty("#currentmodule", "MyWebradio Favoriten")
        ' Favourites are read before L_Load so the list shows the stored state, and unsaved edits
        ' from an earlier visit are replaced.
        Sharepoint.ReadFavoriten(Sharepoint.FavoritenPfad)
        L_Load()
        MyBase.OnPageLoad()
    End Sub
    Protected Overrides Sub OnClicked(ByVal controlId As Integer, ByVal control As GUIControl, ByVal actionType As MediaPortal.GUI.Library.Action.ActionType)
        If control Is NewList Then
            L_Create()
        End If
        If control Is DeleteList Then
            L_Delete()
        End If
        If control Is RenameList Then
            L_Rename()
        End If
        If control Is SaveList Then
            L_Save()
        End If
        If control Is Fav Then
            ' SelectFav runs first so that ShowSenderbyFav sees the new selection. After a
            ' deselect, the label is "" and Sen stays empty unless a favourite has an empty title.
            SelectFav()
            ShowSenderbyFav()
        End If
        If control Is Sen Then
            SelectSen()
        End If
        MyBase.OnClicked(controlId, control, actionType)
    End Sub
    Public Overrides Sub OnAction(ByVal action As MediaPortal.GUI.Library.Action)
        MyBase.OnAction(action)
    End Sub
    Public Overrides Function OnMessage(ByVal message As GUIMessage) As Boolean
        Return MyBase.OnMessage(message)
    End Function

#Region "SelectFav /  RemoveFav / AddFav"
    ''' <summary>
    ''' Gives the checklist single-choice behaviour: clicking the checked row unchecks it, and any
    ''' other row becomes the only checked one.
    ''' </summary>
    Private Sub SelectFav()
        If Fav.SelectedListItem.Selected = True Then
            Fav.SelectedListItem.Selected = False
        Else
            For Each gli As GUIListItem In Fav.ListItems
                gli.Selected = False
            Next
            Fav.SelectedListItem.Selected = True
        End If
    End Sub
    ''' <summary>
    ''' Clicking a checked station removes it from the favourite. Clicking an unchecked one only
    ''' re-checks it and does not add it back. Any exception here is swallowed.
    ''' </summary>
    Private Sub SelectSen()
        Try
            If Sen.SelectedListItem.Selected = True Then
                Sen.SelectedListItem.Selected = False
                RemoveSender(Sen.SelectedListItem.ItemId, Sen.SelectedListItemIndex)
            Else
                Sen.SelectedListItem.Selected = True
            End If
        Catch ex As Exception

        End Try
    End Sub
    Sub ShowSenderbyFav()
        Sen.Clear()
        Dim fLab As String = GetSelFavLabel()
        ' Each station id is parsed with CDbl and matched against the stream list. Ids with no
        ' matching stream add no row. Every row is then checked to show membership.
        For Each fv As MyFavorit In (From f1 As MyFavorit In Favoriten.FavoritenList Where f1.Titel = fLab)
            For Each fid As String In fv.fIDs
                Dim gli As New GUIListItem
                For Each rs In (From s1 As MyStream In Radios.StreamList Where s1.ID = CDbl(fid))
                    gli.Label = rs.Titel
                    gli.ItemId = rs.ID
                    Sen.Add(gli)
                    Exit For
                Next
            Next
        Next
        For Each gl In Sen.ListItems
            gl.Selected = True
        Next
    End Sub
    ''' <summary>
    ''' Leaving the loop right after Remove stops the enumeration from continuing over the changed
    ''' fIDs collection.
    ''' </summary>
    Private Sub RemoveSender(ByVal sender As String, ByVal index As Integer)
        For Each fv As MyFavorit In (From f1 As MyFavorit In Favoriten.FavoritenList Where f1.Titel = GetSelFavLabel())
            For Each fid As String In fv.fIDs
                If fid = sender Then
                    fv.fIDs.Remove(fid)
                    Sen.RemoveItem(index)
                    Exit For
                End If
            Next
        Next
    End Sub
#End Region
#Region "Create / Delete / Rename / Save / Load / SelLabel"
    ''' <summary>
    ''' The new favourite starts with no stations. After the reload, it is the last row, hence the
    ''' scroll to the end.
    ''' </summary>
    Private Sub L_Create()
        Dim vb As VirtualKeyboard = DirectCast(GUIWindowManager.GetWindow(GUIWindow.Window.WINDOW_VIRTUAL_KEYBOARD), VirtualKeyboard)
        If vb Is Nothing Then
            Return
        End If
        vb.IsSearchKeyboard = True
        vb.Reset()
        vb.DoModal(GetID)
        If Not vb.IsConfirmed Then Return
        Dim fn As New MyFavorit
        fn.Titel = vb.Text
        Favoriten.FavoritenList.Add(fn)
        L_Load()
        For Each gli In (From li1 As GUIListItem In Fav.ListItems Where li1.Label = fn.Titel)
            gli.Selected = True
            Fav.ScrollToEnd()
        Next
    End Sub
    Private Sub L_Delete()
        ' Exit For after Remove is needed because the collection being enumerated has changed.
        ' With nothing selected, only a favourite titled "" would match.
        For Each f1 As MyFavorit In Favoriten.FavoritenList
            If f1.Titel = GetSelFavLabel() Then
                Favoriten.FavoritenList.Remove(f1)
                Exit For
            End If
        Next
        ' Rebuilding the list drops the selection, but Sen keeps its rows.
        L_Load()
    End Sub
    Private Sub L_Rename()
        ' The keyboard is pre-filled with the current title, and only the first favourite with
        ' that title is renamed.
        If GetSelFavLabel() <> "" Then
            Dim vb As VirtualKeyboard = DirectCast(GUIWindowManager.GetWindow(GUIWindow.Window.WINDOW_VIRTUAL_KEYBOARD), VirtualKeyboard)
            If vb Is Nothing Then
                Return
            End If
            vb.IsSearchKeyboard = True
            vb.Reset()
            vb.Text = GetSelFavLabel()
            vb.DoModal(Me.GetID)
            If Not vb.IsConfirmed Then Return
            For Each f1 As MyFavorit In (From f2 As MyFavorit In Favoriten.FavoritenList Where f2.Titel = GetSelFavLabel())
                f1.Titel = vb.Text
                Exit For
            Next
            L_Load()
            For Each gli In (From li1 As GUIListItem In Fav.ListItems Where li1.Label = vb.Text)
                gli.Selected = True
            Next
        End If
    End Sub
    Private Sub L_Save()
        ' Love flags must be updated before the streams file is written, or it would store stale
        ' flags.
        SaveFavInStreams()
        Sharepoint.WriteFavoriten(Sharepoint.FavoritenPfad, Sharepoint.Favoriten)
        Sharepoint.WriteRadioStreams(Sharepoint.SenderPfad, Sharepoint.Radios)
    End Sub
    ''' <summary>
    ''' The rows are rebuilt unchecked, so callers that need a selection must restore it afterwards.
    ''' </summary>
    Private Sub L_Load()
        If Favoriten IsNot Nothing Then
            Fav.Clear()
            For Each f1 As MyFavorit In Favoriten.FavoritenList
                Dim gl As New GUIListItem
                gl.Label = f1.Titel
                Fav.Add(gl)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Builds the distinct union of station ids over all favourites. For example, A {"3","7"} and B
    ''' {"7"} give {"3","7"}, so stream 7 gets Love True and stream 5 gets False.
    ''' </summary>
    Private Sub SaveFavInStreams()
        Dim Lst As New List(Of String)
        For Each f1 As MyFavorit In Favoriten.FavoritenList
            For Each fid As String In f1.fIDs
                If Lst.Contains(fid) = False Then
                    Lst.Add(fid)
                End If
            Next
        Next
        For Each s1 As MyStream In Radios.StreamList
            If Lst.Contains(s1.ID) = True Then
                s1.Love = True
            Else
                s1.Love = False
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns the label of the last checked row, or "" when none is checked.
    ''' </summary>
    Private Function GetSelFavLabel() As String
        Dim s As String = ""
        For Each li1 As GUIListItem In (From li2 As GUIListItem In Fav.ListItems Where li2.Selected = True)
            s = li1.Label
        Next
        Return s
    End Function
#End Region
End Class
