' Stand-in for the host program's modal dialogs (MediaPortal.Dialogs): each prints what it asks
' and takes its answer from the next line of standard input.
Imports MediaPortal.GUI.Library

Namespace MediaPortal.Dialogs

    Public Class GUIDialogSelect2 : Inherits GUIWindow
        Private ReadOnly _items As New List(Of GUIListItem)
        Private _heading As String = ""

        Public Sub New()
            GetID = Window.WINDOW_DIALOG_SELECT2
        End Sub

        Public ReadOnly Property SelectedLabelText As String = ""

        Public Sub SetHeading(heading As String)
            _heading = heading
        End Sub

        Public Sub Add(item As GUIListItem)
            _items.Add(item)
        End Sub

        ''' <summary>
        ''' Takes a number or a label; an empty or unknown answer gives "". The items are dropped
        ''' afterwards, so the next use starts empty.
        ''' </summary>
        Public Sub DoModal(parentId As Integer)
            Console.WriteLine("[{0}]", _heading)
            For i = 0 To _items.Count - 1
                Console.WriteLine("  {0}. {1}", i + 1, _items(i).Label)
            Next
            Dim answer = If(Console.ReadLine(), "").Trim()
            Dim number As Integer
            Dim chosen = If(Integer.TryParse(answer, number) AndAlso number >= 1 AndAlso number <= _items.Count,
                            _items(number - 1), _items.FirstOrDefault(Function(li) li.Label = answer))
            _SelectedLabelText = If(chosen Is Nothing, "", chosen.Label)
            _items.Clear()
        End Sub
    End Class

    Public Class GUIDialogYesNo : Inherits GUIWindow
        Private _heading As String = ""

        Public Sub New()
            GetID = Window.WINDOW_DIALOG_YES_NO
        End Sub

        Public ReadOnly Property IsConfirmed As Boolean

        Public Sub SetHeading(heading As String)
            _heading = heading
        End Sub

        Public Sub DoModal(parentId As Integer)
            Console.WriteLine("[{0}] yes/no", _heading.Trim())
            _IsConfirmed = If(Console.ReadLine(), "").Trim().StartsWith("y", StringComparison.OrdinalIgnoreCase)
        End Sub
    End Class

    Public Class VirtualKeyboard : Inherits GUIWindow
        Public Sub New()
            GetID = Window.WINDOW_VIRTUAL_KEYBOARD
        End Sub

        Public Property IsSearchKeyboard As Boolean
        Public Property Text As String = ""
        Public ReadOnly Property IsConfirmed As Boolean

        Public Sub Reset()
            Text = ""
        End Sub

        ''' <summary>The line read becomes Text; an empty line or the end of input cancels.</summary>
        Public Sub DoModal(parentId As Integer)
            Console.WriteLine("[keyboard] {0}", Text)
            Dim line = Console.ReadLine()
            _IsConfirmed = Not String.IsNullOrEmpty(line)
            If IsConfirmed Then Text = line
        End Sub
    End Class

End Namespace
