Imports System.IO
Imports System.Xml.Serialization
Imports MediaPortal.Configuration

''' <summary>
''' The plug-in's data shared by its windows: stations, favourite lists and filters, kept as XML
''' files in the host's config folder.
''' </summary>
Public Module Sharepoint

    Public ReadOnly Property SenderPfad As String
        Get
            Return InConfig("MyWebradioSender.xml")
        End Get
    End Property

    Public ReadOnly Property FavoritenPfad As String
        Get
            Return InConfig("MyWebradioFavoriten.xml")
        End Get
    End Property

    Public ReadOnly Property FilterPfad As String
        Get
            Return InConfig("MyWebradioFilter.xml")
        End Get
    End Property

    ''' <summary>Ends with a separator, since GetLogo appends the title to it.</summary>
    Public ReadOnly Property LogoPfad As String
        Get
            Return InConfig("MyWebradioLogos") & Path.DirectorySeparatorChar
        End Get
    End Property

    Private Function InConfig(ByVal name As String) As String
        Return Path.Combine(Config.GetFolder(Config.Dir.Config), name)
    End Function

    Public Radios As New MyStreams
    Public Favoriten As New MyFavoriten
    Public Filter As New MyFilters

    Public Sub ReadRadioStream(ByVal pfad As String)
        Radios = Read(Of MyStreams)(pfad)
    End Sub

    Public Sub ReadFavoriten(ByVal pfad As String)
        Favoriten = Read(Of MyFavoriten)(pfad)
    End Sub

    Public Sub ReadFilter(ByVal pfad As String)
        Filter = Read(Of MyFilters)(pfad)
    End Sub

    Public Sub WriteRadioStreams(ByVal pfad As String, ByVal streams As MyStreams)
        Write(pfad, streams)
    End Sub

    Public Sub WriteFavoriten(ByVal pfad As String, ByVal favoriten As MyFavoriten)
        Write(pfad, favoriten)
    End Sub

    Public Sub WriteFilter(ByVal pfad As String, ByVal filter As MyFilters)
        Write(pfad, filter)
    End Sub

    ''' <summary>A missing file gives empty data.</summary>
    Private Function Read(Of T As New)(ByVal pfad As String) As T
        If Not File.Exists(pfad) Then Return New T
        Using reader As New StreamReader(pfad)
            Return DirectCast(New XmlSerializer(GetType(T)).Deserialize(reader), T)
        End Using
    End Function

    Private Sub Write(Of T)(ByVal pfad As String, ByVal data As T)
        Using writer As New StreamWriter(pfad)
            Call New XmlSerializer(GetType(T)).Serialize(writer, data)
        End Using
    End Sub

    ''' <summary>True when the list is empty or holds the value.</summary>
    Public Function MatchesFilter(ByVal list As List(Of String), ByVal value As String) As Boolean
        Return list.Count = 0 OrElse list.Contains(value)
    End Function

    ''' <summary>
    ''' True when the list is empty or holds one of the station's genres, split as Sort_Genres
    ''' splits them.
    ''' </summary>
    Public Function MatchesGenreFilter(ByVal list As List(Of String), ByVal genres As String) As Boolean
        Return list.Count = 0 OrElse Split(genres.Replace(", ", ","), ",").Any(Function(g) list.Contains(g))
    End Function

End Module
