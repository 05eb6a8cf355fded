' Stand-in for the host program's window library (MediaPortal.GUI.Library): only the members
' that the plug-in calls, doing their plain work without any drawing.
Imports System.Reflection

Namespace MediaPortal.GUI.Library

    Public Interface ISetupForm
        Function PluginName() As String
        Function Description() As String
        Function Author() As String
        Sub ShowPlugin()
        Function CanEnable() As Boolean
        Function GetWindowId() As Integer
        Function DefaultEnabled() As Boolean
        Function HasSetup() As Boolean
        Function GetHome(ByRef strButtonText As String, ByRef strButtonImage As String,
                         ByRef strButtonImageFocus As String, ByRef strPictureImage As String) As Boolean
    End Interface

    ''' <summary>Binds a window field to the skin control with this id.</summary>
    <AttributeUsage(AttributeTargets.Field)>
    Public Class SkinControlAttribute : Inherits Attribute
        Public ReadOnly Property ID As Integer
        Public Sub New(id As Integer)
            Me.ID = id
        End Sub
    End Class

    Public Class Action
        Public Enum ActionType
            ACTION_MOVE_UP
            ACTION_MOVE_DOWN
            ACTION_SELECT_ITEM
            ACTION_PREVIOUS_MENU
        End Enum
        Public ReadOnly Property wID As ActionType
        Public Sub New(wID As ActionType)
            Me.wID = wID
        End Sub
    End Class

    Public Class GUIMessage
        Public Enum MessageType
            GUI_MSG_WINDOW_INIT
            GUI_MSG_WINDOW_DEINIT
            GUI_MSG_CLICKED
        End Enum
        Public ReadOnly Property Message As MessageType
        Public ReadOnly Property SenderControlId As Integer
        Public ReadOnly Property Param1 As Integer
        Public Sub New(message As MessageType, senderControlId As Integer, param1 As Integer)
            Me.Message = message
            Me.SenderControlId = senderControlId
            Me.Param1 = param1
        End Sub
    End Class

    Public Class GUIGraphicsContext
        ''' <summary>The skin folder.</summary>
        Public Shared Property Skin As String = ""
    End Class

    Public Class GUIPropertyManager
        Public Shared ReadOnly Properties As New SortedDictionary(Of String, String)
        Public Shared Sub SetProperty(name As String, value As String)
            Properties(name) = value
        End Sub
        Public Shared Function GetProperty(name As String) As String
            Dim value As String = Nothing
            Return If(Properties.TryGetValue(name, value), value, "")
        End Function
    End Class

    Public Class GUIListItem
        Public Property Label As String = ""
        Public Property Path As String = ""
        Public Property ItemId As Integer
        Public Property DVDLabel As String = ""
        Public Property ThumbnailImage As String = ""
        Public Property IconImage As String = ""
        Public Property Selected As Boolean
    End Class

    Public Class GUIControl
        Public Property GetID As Integer

        Public Shared Sub AddListItemControl(windowId As Integer, controlId As Integer, item As GUIListItem)
            FindList(windowId, controlId).Add(item)
        End Sub

        ''' <summary>Moves the list's cursor; an index out of range leaves it where it is.</summary>
        Public Shared Sub SelectItemControl(windowId As Integer, controlId As Integer, index As Integer)
            Dim list = FindList(windowId, controlId)
            If index >= 0 AndAlso index < list.Count Then list.SelectedListItemIndex = index
        End Sub

        Private Shared Function FindList(windowId As Integer, controlId As Integer) As GUIListControl
            Return DirectCast(GUIWindowManager.GetWindow(windowId).GetControl(controlId), GUIListControl)
        End Function
    End Class

    Public Class GUIButtonControl : Inherits GUIControl
    End Class

    Public Class GUICheckButton : Inherits GUIControl
    End Class

    Public Class GUIListControl : Inherits GUIControl
        Public ReadOnly Property ListItems As New List(Of GUIListItem)
        Public Property SelectedListItemIndex As Integer

        Public ReadOnly Property Count As Integer
            Get
                Return ListItems.Count
            End Get
        End Property

        ''' <summary>The row under the cursor, Nothing when the list is empty.</summary>
        Public ReadOnly Property SelectedListItem As GUIListItem
            Get
                Return If(SelectedListItemIndex < Count, ListItems(SelectedListItemIndex), Nothing)
            End Get
        End Property

        Public Sub Add(item As GUIListItem)
            ListItems.Add(item)
        End Sub

        Public Sub Clear()
            ListItems.Clear()
            SelectedListItemIndex = 0
        End Sub

        Public Sub RemoveItem(index As Integer)
            ListItems.RemoveAt(index)
            If SelectedListItemIndex >= Count Then ScrollToEnd()
        End Sub

        Public Sub ScrollToEnd()
            SelectedListItemIndex = Math.Max(0, Count - 1)
        End Sub
    End Class

    Public Class GUICheckListControl : Inherits GUIListControl
    End Class

    Public Class GUIFacadeControl : Inherits GUIListControl
        Public Enum Layout
            List
        End Enum
        Public Property CurrentLayout As Layout

        ''' <summary>Removes the row whose DVDLabel is this id.</summary>
        Public Sub RemoveSubItem(id As Object)
            Dim index = ListItems.FindIndex(Function(li) li.DVDLabel = CStr(id))
            If index >= 0 Then RemoveItem(index)
        End Sub
    End Class

    Public Class GUIWindow
        Public Enum Window
            WINDOW_DIALOG_YES_NO = 100
            WINDOW_VIRTUAL_KEYBOARD = 1002
            WINDOW_DIALOG_SELECT2 = 2009
        End Enum

        Public ReadOnly Property Controls As New List(Of GUIControl)
        Public Property FocusedControlId As Integer
        Private _defaultControlId As Integer
        Public Overridable Property GetID As Integer

        Public Overridable Function Init() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Reads the skin file, creates its controls by type and id, and binds each field marked
        ''' SkinControl(id) to the control with that id.
        ''' </summary>
        Public Function Load(skinFile As String) As Boolean
            Dim skin = XDocument.Load(skinFile.Replace("\"c, IO.Path.DirectorySeparatorChar))
            Controls.Clear()
            For Each element In skin.Root.<controls>.<control>
                Dim control As GUIControl
                Select Case element.<type>.Value
                    Case "button" : control = New GUIButtonControl
                    Case "checkbutton" : control = New GUICheckButton
                    Case "checklistcontrol" : control = New GUICheckListControl
                    Case "facadeview" : control = New GUIFacadeControl
                    ' Any other control type in the skin becomes a plain GUIControl with no
                    ' behaviour of its own. MediaPortal instead builds labels, images and its
                    ' other skin controls as their own classes.
                    Case Else : control = New GUIControl
                End Select
                control.GetID = CInt(element.<id>.Value)
                Controls.Add(control)
            Next
            _defaultControlId = CInt(skin.Root.<defaultcontrol>.Value)
            For Each field In [GetType]().GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                Dim bind = field.GetCustomAttribute(Of SkinControlAttribute)()
                If bind IsNot Nothing Then field.SetValue(Me, GetControl(bind.ID))
            Next
            Return True
        End Function

        Public Function GetControl(id As Integer) As GUIControl
            Return Controls.FirstOrDefault(Function(c) c.GetID = id)
        End Function

        Protected Overridable Sub OnPageLoad()
        End Sub

        Protected Overridable Sub OnPageDestroy(newWindowId As Integer)
        End Sub

        Protected Overridable Sub OnClicked(controlId As Integer, control As GUIControl, actionType As Action.ActionType)
        End Sub

        Public Overridable Sub OnAction(action As Action)
            Dim list = TryCast(GetControl(FocusedControlId), GUIListControl)
            Select Case action.wID
                Case Action.ActionType.ACTION_MOVE_UP
                    If list IsNot Nothing AndAlso list.SelectedListItemIndex > 0 Then list.SelectedListItemIndex -= 1
                Case Action.ActionType.ACTION_MOVE_DOWN
                    If list IsNot Nothing AndAlso list.SelectedListItemIndex < list.Count - 1 Then list.SelectedListItemIndex += 1
                Case Action.ActionType.ACTION_SELECT_ITEM
                    OnMessage(New GUIMessage(GUIMessage.MessageType.GUI_MSG_CLICKED, FocusedControlId, action.wID))
                Case Action.ActionType.ACTION_PREVIOUS_MENU
                    GUIWindowManager.ShowPreviousWindow()
            End Select
        End Sub

        Public Overridable Function OnMessage(message As GUIMessage) As Boolean
            Select Case message.Message
                Case GUIMessage.MessageType.GUI_MSG_WINDOW_INIT
                    FocusedControlId = _defaultControlId
                    OnPageLoad()
                Case GUIMessage.MessageType.GUI_MSG_WINDOW_DEINIT
                    OnPageDestroy(message.Param1)
                Case GUIMessage.MessageType.GUI_MSG_CLICKED
                    OnClicked(message.SenderControlId, GetControl(message.SenderControlId), CType(message.Param1, Action.ActionType))
            End Select
            Return True
        End Function
    End Class

    Public Class GUIWindowManager
        Private Shared ReadOnly Windows As New Dictionary(Of Integer, GUIWindow)
        Private Shared ReadOnly History As New Stack(Of Integer)

        Public Shared ReadOnly Property ActiveWindow As Integer

        Public Shared Sub Add(window As GUIWindow)
            Windows(window.GetID) = window
        End Sub

        Public Shared Function GetWindow(id As Integer) As GUIWindow
            Dim window As GUIWindow = Nothing
            Windows.TryGetValue(id, window)
            Return window
        End Function

        ''' <summary>Leaves the active window (OnPageDestroy) and opens this one (OnPageLoad).</summary>
        Public Shared Sub ActivateWindow(id As Integer)
            If GetWindow(id) Is Nothing Then Return
            If GetWindow(ActiveWindow) IsNot Nothing Then History.Push(ActiveWindow)
            Switch(id)
        End Sub

        Public Shared Sub ShowPreviousWindow()
            If History.Count > 0 Then Switch(History.Pop())
        End Sub

        Private Shared Sub Switch(id As Integer)
            GetWindow(ActiveWindow)?.OnMessage(New GUIMessage(GUIMessage.MessageType.GUI_MSG_WINDOW_DEINIT, 0, id))
            _ActiveWindow = id
            GetWindow(id).OnMessage(New GUIMessage(GUIMessage.MessageType.GUI_MSG_WINDOW_INIT, 0, 0))
        End Sub
    End Class

End Namespace
