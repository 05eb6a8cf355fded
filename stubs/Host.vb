' Stand-in for the host program's start: loads the plug-in, registers its windows and the
' dialogs, opens the plug-in's home window, then takes typed commands from standard input and
' prints the active window after each.
Imports System.Reflection
Imports MediaPortal.Configuration
Imports MediaPortal.Dialogs
Imports MediaPortal.GUI.Library

Public Module Host

    ''' <summary>Arguments: the plug-in's DLL, the skin folder and the config folder.</summary>
    Public Sub Main(args As String())
        Dim setup = Start(Assembly.LoadFrom(args(0)), args(1), args(2))
        Dim buttonText = "", image = "", imageFocus = "", picture = ""
        setup.GetHome(buttonText, image, imageFocus, picture)
        Console.WriteLine("home button: " & buttonText)
        Dim line = "open " & setup.GetWindowId()
        Do While line IsNot Nothing
            Execute(line)
            Show()
            line = Console.ReadLine()
        Loop
    End Sub

    ''' <summary>
    ''' Creates every window class of the plug-in, calls its Init() and registers it, then the
    ''' dialogs. Returns the plug-in's ISetupForm.
    ''' </summary>
    Public Function Start(plugin As Assembly, skin As String, configFolder As String) As ISetupForm
        GUIGraphicsContext.Skin = skin
        Config.SetFolder(Config.Dir.Config, configFolder)
        Dim setup As ISetupForm = Nothing
        For Each windowType In plugin.GetTypes().Where(Function(t) t.IsSubclassOf(GetType(GUIWindow)))
            Dim window = DirectCast(Activator.CreateInstance(windowType), GUIWindow)
            window.Init()
            GUIWindowManager.Add(window)
            If TypeOf window Is ISetupForm Then setup = DirectCast(window, ISetupForm)
        Next
        GUIWindowManager.Add(New GUIDialogSelect2)
        GUIWindowManager.Add(New GUIDialogYesNo)
        GUIWindowManager.Add(New VirtualKeyboard)
        Return setup
    End Function

    ''' <summary>
    ''' One typed command: open N, back, focus C, down [n], up [n], select, click C. An exception
    ''' from the plug-in is printed and the host goes on.
    ''' </summary>
    Public Sub Execute(command As String)
        Dim words = command.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
        If words.Length = 0 Then Return
        Dim window = GUIWindowManager.GetWindow(GUIWindowManager.ActiveWindow)
        Try
            Dim number = If(words.Length > 1, CInt(words(1)), 1)
            Select Case words(0)
                Case "open" : GUIWindowManager.ActivateWindow(number)
                Case "back" : window.OnAction(New Action(Action.ActionType.ACTION_PREVIOUS_MENU))
                Case "focus" : window.FocusedControlId = number
                Case "down", "up"
                    For i = 1 To number
                        window.OnAction(New Action(If(words(0) = "down", Action.ActionType.ACTION_MOVE_DOWN, Action.ActionType.ACTION_MOVE_UP)))
                    Next
                Case "select" : window.OnAction(New Action(Action.ActionType.ACTION_SELECT_ITEM))
                Case "click"
                    window.FocusedControlId = number
                    window.OnAction(New Action(Action.ActionType.ACTION_SELECT_ITEM))
                Case Else : Console.WriteLine("unknown command: " & command)
            End Select
        Catch ex As Exception
            Console.WriteLine("plug-in error: " & ex.Message)
        End Try
    End Sub

    Private Sub Show()
        Dim window = GUIWindowManager.GetWindow(GUIWindowManager.ActiveWindow)
        Console.WriteLine("== window {0}, focus {1}", window.GetID, window.FocusedControlId)
        For Each p In GUIPropertyManager.Properties
            Console.WriteLine("{0} = {1}", p.Key, p.Value)
        Next
        For Each list In window.Controls.OfType(Of GUIListControl)()
            Console.WriteLine("list {0}:", list.GetID)
            For i = 0 To list.Count - 1
                Dim item = list.ListItems(i)
                Console.WriteLine("  {0}{1} {2}  {3}", If(i = list.SelectedListItemIndex, ">", " "),
                                  If(item.Selected, "[x]", "[ ]"), item.Label, item.IconImage)
            Next
        Next
    End Sub

End Module
