''' <summary>
''' The data classes stored in the station, favourites and filter files. Every list starts empty.
''' </summary>
Public Class MyStream
    Public Property ID As Integer
    Public Property Titel As String = ""
    Public Property URL As String = ""
    Public Property Country As String = ""
    Public Property City As String = ""
    ''' <summary>Comma-separated, such as "Rock, Pop".</summary>
    Public Property Genres As String = ""
    ''' <summary>Such as "128 kbps".</summary>
    Public Property Bitrate As String = ""
    Public Property Description As String = ""
    Public Property Home As String = ""
    Public Property Logo As String = ""
    Public Property Love As Boolean
    Public Property Block As Boolean
    Public Property PlayCount As Integer
End Class

Public Class MyStreams
    Public Property StreamList As New List(Of MyStream)
End Class

Public Class MyFavorit
    Public Property Titel As String = ""
    ''' <summary>Station IDs as text, in stored order.</summary>
    Public Property fIDs As New List(Of String)
End Class

Public Class MyFavoriten
    Public Property FavoritenList As New List(Of MyFavorit)
End Class

Public Class MyFilter
    Public Property Titel As String = ""
    Public Property fCountrys As New List(Of String)
    Public Property fCitys As New List(Of String)
    Public Property fGenres As New List(Of String)
    Public Property fBitrate As New List(Of String)
End Class

Public Class MyFilters
    Public Property FilterList As New List(Of MyFilter)
End Class
