' Radio browsing contract: categories, all stations, stations of one category, and favorites, each
' read as a page from startIndex up to a maximum count for a source. Favorites are added with a
' type and setting and removed by station ID alone. The next and previous moves are keyed by radio
' type rather than source ID, and each returns a RadioLibraryItem.
Imports System.Collections

Public Interface iRadioPlayer
  Function GetCategories(ByVal SourceID As Int32, ByVal startIndex As Int32, ByVal MaxCategories As Int32) As ArrayList
  Function GetStations(ByVal SourceID As Int32, ByVal startIndex As Int32, ByVal MaxStations As Int32) As ArrayList
  Function GetStationsByCategory(ByVal SourceID As Int32, ByVal category As String, ByVal startIndex As Int32, ByVal MaxStations As Int32) As ArrayList
  Function GetFavoriteStations(ByVal SourceID As Int32, ByVal startIndex As Int32, ByVal MaxStations As Int32) As ArrayList

  ''' <summary>
  ''' Returns the stored RadioLibraryItem for the station just added.
  ''' </summary>
  Function AddStationToFavorites(ByVal type As MediaItemTypeEnum, ByVal stationID As String, ByVal stationSetting As String) As RadioLibraryItem
  Sub RemoveStationFromFavorites(ByVal stationID As String)

  Sub PlayStation(ByVal sourceID As Int32, ByVal StationID As String)

  ''' <summary>
  ''' The brackets let the reserved word Next serve as a parameter name.
  ''' </summary>
  Function SelectNextPrevCategory(ByVal radioType As MediaItemTypeEnum, ByVal Category As String, ByVal [next] As Boolean) As RadioLibraryItem
  Function SelectNextPrevStationInCategory(ByVal radioType As MediaItemTypeEnum, ByVal StationID As String, ByVal Category As String, ByVal [next] As Boolean) As RadioLibraryItem
  Function SelectNextPrevFavorite(ByVal radioType As MediaItemTypeEnum, ByVal StationID As String, ByVal [next] As Boolean) As RadioLibraryItem

    Sub RefreshRadioLibrary()

    ''' <summary>
    ''' This setter is keyed by zone, not by station ID.
    ''' </summary>
    Sub SetFavorite2(ByVal ZoneID As Integer, ByVal Favorite As Boolean)
End Interface
