<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the plug-in in the host stand-in as its console start does, on a config folder of
''' its own seeded with the example station file, and drives it with typed commands.
''' </summary>
Public MustInherit Class HostTest : Implements IDisposable
    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Protected ReadOnly Setup As ISetupForm

    Protected Sub New()
        Directory.CreateDirectory(Folder)
        Dim output = AppDomain.CurrentDomain.BaseDirectory
        File.Copy(Path.Combine(output, "data", "MyWebradioSender.xml"), Path.Combine(Folder, "MyWebradioSender.xml"))
        GUIPropertyManager.Properties.Clear()
        Setup = Host.Start(GetType(ClassTitel).Assembly, Path.Combine(output, "skin"), Folder)
    End Sub

    ''' <summary>
    ''' Runs one typed command; the answers are the lines its dialogs read. Returns what the host
    ''' printed.
    ''' </summary>
    Protected Function Run(command As String, ParamArray answers As String()) As String
        Console.SetIn(New StringReader(String.Join(vbLf, answers)))
        Dim printed As New StringWriter
        Console.SetOut(printed)
        Host.Execute(command)
        Return printed.ToString()
    End Function

    Protected Function List(controlId As Integer) As GUIListControl
        Return DirectCast(GUIWindowManager.GetWindow(GUIWindowManager.ActiveWindow).GetControl(controlId), GUIListControl)
    End Function

    Protected Function Rows(controlId As Integer) As String()
        Return List(controlId).ListItems.Select(Function(li) li.Label).ToArray()
    End Function

    Protected Function Ticked(controlId As Integer) As String()
        Return List(controlId).ListItems.Where(Function(li) li.Selected).Select(Function(li) li.Label).ToArray()
    End Function

    Protected Shared Function Prop(name As String) As String
        Return GUIPropertyManager.GetProperty(name)
    End Function

    ''' <summary>The station as the station file holds it.</summary>
    Protected Shared Function Station(id As Integer) As MyStream
        Sharepoint.ReadRadioStream(Sharepoint.SenderPfad)
        Return Sharepoint.Radios.StreamList.Single(Function(s) s.ID = id)
    End Function

    Protected Shared Function StoredFavoriten() As List(Of MyFavorit)
        Sharepoint.ReadFavoriten(Sharepoint.FavoritenPfad)
        Return Sharepoint.Favoriten.FavoritenList
    End Function

    Protected Shared Function Favorit(titel As String, ParamArray ids As String()) As MyFavorit
        Return New MyFavorit With {.Titel = titel, .fIDs = ids.ToList()}
    End Function

    Protected Shared Sub StoreFavoriten(ParamArray lists As MyFavorit())
        Sharepoint.WriteFavoriten(Sharepoint.FavoritenPfad, New MyFavoriten With {.FavoritenList = lists.ToList()})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub
End Class
