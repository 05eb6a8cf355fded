' Stand-in for the host program's helpers, player and configuration folders: the player plays
' nothing, it keeps the URL and prints it.

Namespace MediaPortal.Util
    Public Class Utils
        Public Shared Function GetObjectCountLabel(count As Integer) As String
            Return count & " Objects"
        End Function
    End Class
End Namespace

Namespace MediaPortal.Player
    Public Class g_Player
        Public Shared ReadOnly Property CurrentFile As String = ""

        Public Shared Function PlayAudioStream(url As String) As Boolean
            _CurrentFile = url
            Console.WriteLine("playing " & url)
            Return True
        End Function
    End Class
End Namespace

Namespace MediaPortal.Configuration
    Public Class Config
        Public Enum Dir
            Config
        End Enum

        Private Shared ReadOnly Folders As New Dictionary(Of Dir, String)

        Public Shared Sub SetFolder(dir As Dir, folder As String)
            Folders(dir) = folder
        End Sub

        Public Shared Function GetFolder(dir As Dir) As String
            Return Folders(dir)
        End Function
    End Class
End Namespace
