' Lists the fields a search can match, with SearchAll as zero.
#If Not DEFINE Then
#Const DEFINE = 1

Public Enum SearchByAttributeEnum
    'Search Settings
    SearchAll = 0
    SearchAlbums = 1
    SearchArtists = 2
    SearchGenres = 3
    SearchPlaylists = 4
    SearchTitles = 5
End Enum

#End If
