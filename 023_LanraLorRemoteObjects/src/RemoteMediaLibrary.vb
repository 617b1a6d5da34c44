Imports Microsoft.VisualBasic
Imports System
Imports Remote
Imports System.Collections.Generic
Imports Devices.WMPInterface
Imports ApplicationGlobals
Imports Devices.iPod
Imports Remote.MusicServices
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Imports Devices
Imports System.Configuration
Imports Devices.AVMatrixSwitch

''' <summary>
''' Serves a remote client's media-library requests: browsing and counting library items, starting
''' playback on a matrix source, returning artwork bytes and announcing library refreshes. Because
''' the class inherits MarshalByRefObject, remoted callers work against the server-side instance
''' through a proxy. Browse requests are dispatched first by selection type and then by media type.
''' Radio types go to the radio database in glbRadioDB, and other types go to a library looked up by
''' ID; each raw result is turned into a MediaItem, AlbumItem or MediaLibraryContainer.
''' GetMediaLibraryItems and GetMediaLibraryItemCount follow the same branch structure, so a client
''' can count a set and then page through it. PlaySelections relies on the shared matrix field,
''' which is filled in only after the matrix-changed event fires.
''' </summary>
Public Class RemoteMediaLibrary
  Inherits MarshalByRefObject
  Implements iMediaLibrary
  ''' <summary>
  ''' Declared Shared, so every refresh raised by any instance reaches every subscriber; the only
  ''' payload is the library ID.
  ''' </summary>
  Public Shared Event refreshLibraryEvent(ByVal MediaLibraryID As String)
  Const InternetRadioID As String = "12DADA94-FFF1-4ec1-925B-FEDFB2D52596"
  Const AMRadioID As String = "2195BF65-9ECE-4030-B0B5-AA9A65DA4453"
  Const FMRadioID As String = "B47BA109-5403-4680-97AD-CADC087B045E"
  Const XMRadioID As String = "EAA7B60B-709D-4b16-B52B-E092F8FD062D"
  Const SiriusRadioID As String = "A7C30044-0594-4860-BC73-D3592D96B628"
  ''' <summary>
  ''' Shared by all instances and Nothing until NotifyMatrixChanged fires; while it is Nothing,
  ''' PlaySelections does nothing and returns 0.
  ''' </summary>
  Private Shared matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase

  Public Sub New()
    ' RemoveHandler only matches a delegate bound to this same new instance, so each constructed
    ' instance keeps its own subscription; all of them write the one shared matrix field.
    RemoveHandler CurrentMatrix.NotifyMatrixChanged, AddressOf MatrixChangedHandler
    AddHandler CurrentMatrix.NotifyMatrixChanged, AddressOf MatrixChangedHandler
  End Sub
  ''' <summary>
  ''' The sender becomes the matrix that every instance uses to resolve source IDs in
  ''' PlaySelections.
  ''' </summary>
  Public Sub MatrixChangedHandler(ByVal sender As AVMatrixSwitchBase, ByVal e As EventArgs)
    matrix = sender
  End Sub

  ''' <summary>
  ''' Returns False when the glbiPod global has not been created, so the global is never
  ''' dereferenced while it is Nothing.
  ''' </summary>
  Function IsiPodDocked() As Boolean Implements iMediaLibrary.IsiPodDocked
    If glbiPod Is Nothing = False Then
      Return glbiPod.iPodDocked
    End If
    Return False
  End Function
  ''' <summary>
  ''' Returns the player's AddToNowPlayingList result for audio-player sources and 0 in every other
  ''' case: no matrix, an unknown station, a radio selection on a non-tuner source, or a non-radio
  ''' selection on a source that is not a player. sourceID is used directly as the key into
  ''' matrix.Sources.
  ''' </summary>
  Function PlaySelections(ByVal sourceID As Int32, ByVal SelectionList As MediaLibrarySelection, ByVal AddToQueue As Boolean) As Integer Implements iMediaLibrary.PlaySelections
    If matrix IsNot Nothing Then
      Dim source As AVMatrixSwitch.AVSource = matrix.Sources(sourceID)

      Select Case SelectionList.MediaType
        Case MediaItemTypeEnum.iNetRadio, MediaItemTypeEnum.AM, MediaItemTypeEnum.FM, MediaItemTypeEnum.XM, MediaItemTypeEnum.Sirius
          Dim radioDB As RadioLibrary.Radio.RadioDataBase = glbRadioDB
          If radioDB Is Nothing = False Then
            Dim station As RadioLibrary.Radio.RadioStation = radioDB.GetStationByStationID(SelectionList.MediaType, SelectionList.StationID)
            If station Is Nothing = False Then
              ' A radio selection sent to a source that is not a tuner is ignored, and the method
              ' still returns 0.
              If source.IsTunerDevice Then
                Dim tuner As AVMatrixSwitch.AVSource_Tuner = source
                ' A non-empty Setting string takes precedence over the preset. If Setting is empty
                ' and PresetID is -1, the tuner is left as it was.
                If String.IsNullOrEmpty(station.Setting) = False Then
                  tuner.TuneToStation(station.Setting)
                Else
                  If station.PresetID <> -1 Then
                    tuner.TuneToPreset(station.PresetBankID, station.PresetID)
                  End If
                End If
              End If
            End If
          End If
        Case Else
          ' The non-short-circuit Or evaluates both device flags before the branch is taken.
          If source.IsWMPDevice Or source.IsExstreamerDevice Then
            ' Both device kinds are handled through the same AVSource_AudioPlayer view, and the
            ' third argument to AddToNowPlayingList is always True.
            Dim asource As AVMatrixSwitch.AVSource_AudioPlayer = source
            Return asource.Player.AddToNowPlayingList(SelectionList, AddToQueue, True)
          End If
      End Select
    End If
    Return 0
  End Function
  ''' <summary>
  ''' Copies the AlbumInfo fields one-to-one into a new AlbumItem and returns Nothing for Nothing
  ''' input. GetMediaLibraryItems skips those Nothing results, while
  ''' GetAlbumInfoForMediaLibraryItems keeps them.
  ''' </summary>
  Private Function BuildAlbumItemFromAlbumInfo(ByVal aInfo As AlbumInfo) As AlbumItem
    Dim album As New AlbumItem
    If aInfo Is Nothing = False Then
      With aInfo
        album.AlbumCoverArtID = .ArtworkID
        album.AlbumKey = .Key
        album.Artists = .Artists
        album.Duration = .Duration
        album.Genres = .Genres
        album.Name = .Name
        album.Released = .Released
        album.Tracks = .Tracks
      End With
      Return album
    End If
    Return Nothing
  End Function
  ''' <summary>
  ''' Returns one page of browse results. StartIndex is ByRef because AddPlaylists can rewrite it
  ''' when StartWithChar is given, which tells the caller where the page actually begins.
  ''' </summary>
  Public Function GetMediaLibraryItems(ByVal Selection As MediaLibrarySelection, _
                                       ByRef StartIndex As Integer, _
                                       ByVal NumItems As Integer, _
                                       ByVal StartWithChar As String) As System.Collections.ArrayList Implements iMediaLibrary.GetMediaLibraryItems


    Dim result As New System.Collections.ArrayList
    Dim filter As String = Nothing
    ' The filter is lowercased once here, and every branch receives the lowered value; a Nothing
    ' filter means no filtering.
    If Selection.Filter Is Nothing = False Then
      filter = Selection.Filter.ToLower
    End If
    Select Case Selection.SelectionType
      Case MediaLibrarySelectionEnum.ByAlbum, _
           MediaLibrarySelectionEnum.AlbumsByArtist, _
           MediaLibrarySelectionEnum.AlbumsByGenre
        'Display Album Listings
        Dim albums As System.Collections.ArrayList = Devices.WMPInterface.MediaLibrary.GetMediaLibraryByID(Selection.MediaLibraryID).GetMediaLibraryObjects2(MediaViews.ByAlbum, Selection.Album, Selection.Artist, Selection.Genre, filter, StartIndex, NumItems, StartWithChar)
        ' GetMediaLibraryObjects2 receives StartIndex and NumItems, so the returned list already
        ' is the requested page and is not sliced again here.
        For Each aInfo As AlbumInfo In albums
          Dim album As AlbumItem = BuildAlbumItemFromAlbumInfo(aInfo)
          If album Is Nothing = False Then
            result.Add(album)
          End If
        Next
      Case MediaLibrarySelectionEnum.ByArtist, _
           MediaLibrarySelectionEnum.ByGenre

        Select Case Selection.MediaType
          Case MediaItemTypeEnum.iNetRadio, MediaItemTypeEnum.AM, MediaItemTypeEnum.AllRadio, MediaItemTypeEnum.Sirius, MediaItemTypeEnum.FM, MediaItemTypeEnum.XM
            'Virtual Genres (Categories)
            Dim radioDB As RadioLibrary.Radio.RadioDataBase = glbRadioDB
            ' Paging and the starting character are handed to the radio database, which returns
            ' category names that are wrapped as containers.
            Dim categories As System.Collections.ArrayList = radioDB.GetCategories(Selection.MediaType, StartIndex, NumItems, StartWithChar)
            For Each cat As String In categories
              result.Add(New MediaLibraryContainer(cat))
            Next
          Case Else
            Dim genres As System.Collections.ArrayList = Devices.WMPInterface.MediaLibrary.GetMediaLibraryByID(Selection.MediaLibraryID).GetMediaLibraryObjects2(Selection.SelectionType, Selection.Album, Selection.Artist, Selection.Genre, filter, StartIndex, NumItems, StartWithChar)
            ' Caps the output at NumItems and stops early when the library returns fewer. For
            ' example, NumItems 10 with 4 genres gives 4 containers.
            For i As Integer = 0 To NumItems - 1
              If i < genres.Count Then
                result.Add(New MediaLibraryContainer(CStr(genres(i))))
              Else
                Exit For
              End If
            Next

        End Select

      ' Only AllRadio produces a category list here; any other media type returns an empty list.
      Case MediaLibrarySelectionEnum.ByAllGenres
        If Selection.MediaType = MediaItemTypeEnum.AllRadio Then
          Dim radioDB As RadioLibrary.Radio.RadioDataBase = glbRadioDB
          Dim genres As System.Collections.ArrayList = radioDB.GetAllCategories(Selection.MediaType, StartIndex, NumItems, StartWithChar)
          For Each genre As String In genres
            result.Add(New MediaLibraryContainer(genre))
          Next
        End If
      ' Favorites are not paged: every favorite station of the media type is returned, whatever
      ' StartIndex and NumItems are.
      Case MediaLibrarySelectionEnum.ByFavorites
        Select Case Selection.MediaType
          Case MediaItemTypeEnum.iNetRadio, MediaItemTypeEnum.AM, MediaItemTypeEnum.AllRadio, MediaItemTypeEnum.Sirius, MediaItemTypeEnum.FM, MediaItemTypeEnum.XM
            Dim radioDB As RadioLibrary.Radio.RadioDataBase = glbRadioDB
            If glbRadioDB Is Nothing = False Then
              Dim stations As System.Collections.ArrayList = radioDB.GetStationFavorites(Selection.MediaType, True)
              If stations Is Nothing = False Then
                For Each station As RadioLibrary.Radio.RadioStation In stations
                  ' A station that fails conversion becomes a Nothing entry in the result.
                  result.Add(BuildMediaItemFromRadioStation(station))
                Next
              End If
            End If

          Case Else
        End Select

      Case MediaLibrarySelectionEnum.ByItem
        Select Case Selection.MediaType
          Case MediaItemTypeEnum.AllRadio, MediaItemTypeEnum.iNetRadio, MediaItemTypeEnum.AM, MediaItemTypeEnum.Sirius, MediaItemTypeEnum.FM, MediaItemTypeEnum.XM
            Dim radioDB As RadioLibrary.Radio.RadioDataBase = glbRadioDB
            If glbRadioDB Is Nothing = False Then
              ' The database returns the whole category, and the page is cut out here. With
              ' StartIndex 20, NumItems 10 and 25 stations, indices 20 to 24 give five items.
              Dim stations As System.Collections.ArrayList = radioDB.GetStationsByCategory(Selection.MediaType, Selection.Genre)
              For i As Integer = StartIndex To StartIndex + NumItems - 1
                If i < stations.Count Then
                  result.Add(BuildMediaItemFromRadioStation(stations(i)))
                Else
                  Exit For
                End If
              Next
            End If
          Case Else
            ' Without a playlist name, the library does the paging; with one, paging is done
            ' locally over the playlist's entries.
            If Selection.Playlist Is Nothing Then
              Dim mediaitems As System.Collections.ArrayList = Devices.WMPInterface.MediaLibrary.GetMediaLibraryByID(Selection.MediaLibraryID).GetMediaLibraryObjects2(Selection.SelectionType, Selection.Album, Selection.Artist, Selection.Genre, filter, StartIndex, NumItems, StartWithChar)

              If mediaitems Is Nothing = False Then
                For i As Integer = 0 To mediaitems.Count - 1
                  ' An item whose accessors throw comes back as Nothing and is still added, so the
                  ' page can contain Nothing entries.
                  result.Add(BuildMediaItemFromMediaObj(mediaitems(i), Selection.MediaType, Selection.MediaLibraryID))
                Next
              End If
            Else
              Dim library As Devices.WMPInterface.MediaLibraryBase = Devices.WMPInterface.MediaLibrary.GetMediaLibraryByID(Selection.MediaLibraryID)
              Dim playlist As PlaylistBase = library.PlaylistCollection.GetByName(Selection.Playlist)
              If playlist Is Nothing = False Then
                Dim index As Integer = 0
                Dim matched As Integer = 0
                ' Without a filter, StartIndex counts playlist positions. With a filter, it counts
                ' matches only, through matched. If the filter matches entries 2, 5, 9 and 12,
                ' then StartIndex 1 with NumItems 2 returns entries 5 and 9.
                For index = 0 To playlist.Count - 1
                  If filter Is Nothing Then
                    If index >= StartIndex And index < StartIndex + NumItems Then
                      result.Add(BuildMediaItemFromMediaObj(playlist.Item(index), Selection.MediaType, Selection.MediaLibraryID))
                    End If
                  Else
                    If WMPInterface.HelperFunctions.ContainedInString(library.Title(playlist.Item(index)), filter) Then
                      If matched >= StartIndex And matched < StartIndex + NumItems Then
                        result.Add(BuildMediaItemFromMediaObj(playlist.Item(index), Selection.MediaType, Selection.MediaLibraryID))
                      End If
                      matched += 1
                    End If
                  End If
                  ' Stops scanning as soon as the page is full, so long playlists are not walked
                  ' to the end.
                  If result.Count >= NumItems Then
                    Exit For
                  End If
                Next
              End If
            End If

        End Select
      Case MediaLibrarySelectionEnum.ByPlaylist
        ' The whole result is replaced by AddPlaylists, which may also move StartIndex through its
        ' ByRef parameter.
        result = AddPlaylists(Devices.WMPInterface.MediaLibrary.GetMediaLibraryByID(Selection.MediaLibraryID).PlaylistCollection, filter, StartWithChar, NumItems, StartIndex)
    End Select
    Return result
  End Function
  ''' <summary>
  ''' Pages the playlists returned by GetMyPlaylists(filter). With StartsWithChar set, it first
  ''' looks for the first playlist whose name does not sort before that text, ignoring case, and
  ''' that position replaces the caller's StartIndex.
  ''' </summary>
  Function AddPlaylists(ByVal plCollection As WMPInterface.PlaylistCollectionBase, ByVal filter As String, ByVal StartsWithChar As String, ByVal NumItems As Integer, ByRef StartIndex As Integer) As System.Collections.ArrayList
    Dim returnList As New System.Collections.ArrayList
    Dim index As Integer = 0
    Dim GenList As System.Collections.IList = plCollection.GetMyPlaylists(filter)
    If StartsWithChar Is Nothing = False Then
      ' The search stops at Count - NumItems. With 30 playlists and NumItems 10, positions 0 to 20
      ' are checked; if none qualifies, index ends at 21 and the page holds 9 items. With fewer
      ' playlists than NumItems, the loop does not run and the page starts at 0.
      For index = 0 To GenList.Count - NumItems
        Dim pl As Devices.WMPInterface.PlaylistBase = GenList(index)
        ' A case-insensitive compare of zero or less means the name sorts at or after the text.
        ' "M" against "Metal" stops the search, while "M" against "Jazz" continues.
        If String.Compare(StartsWithChar, pl.Name, True) <= 0 Then
          Exit For
        End If
      Next
      StartIndex = index
    End If
    ' Starts from the search position when one was found, otherwise from 0. The range test then
    ' skips entries before StartIndex and entries past the page.
    For index = index To GenList.Count - 1
      Dim pl As Devices.WMPInterface.PlaylistBase = GenList(index)
      If index >= StartIndex And index < StartIndex + NumItems Then
        returnList.Add(New MediaLibraryContainer(pl.Name))
      End If
      If returnList.Count >= NumItems Then
        Exit For
      End If
    Next
    Return returnList
  End Function
  ''' <summary>
  ''' Reads each field through the library's accessor for the given object. Any exception, including
  ''' one caused by an unknown library ID, discards the whole item and returns Nothing.
  ''' </summary>
  Public Function BuildMediaItemFromMediaObj(ByVal MediaObj As Object, ByVal Type As MediaItemTypeEnum, ByVal MLID As String) As MediaItem
    Dim mi As New MediaItem
    Dim mediaLib As Devices.WMPInterface.MediaLibraryBase = Devices.WMPInterface.MediaLibrary.GetMediaLibraryByID(MLID)
    Try
      With mediaLib
        mi.Album = .Album(MediaObj)
        mi.AlbumCoverArtID = .ArtworkID(MediaObj)
        mi.Artist = .Artists(MediaObj)
        mi.Composer = .Composers(MediaObj)
        mi.Conductor = .Conductors(MediaObj)
        ' CInt rounds a fractional duration to the nearest integer, and an out-of-range value
        ' lands in the Catch.
        mi.Duration = CInt(.Duration(MediaObj))
        mi.GenreOrCategory = .Genre(MediaObj)

        ' AllRadio items get no location; every other type copies the library's Location.
        If Type <> MediaItemTypeEnum.AllRadio Then
          mi.LocationOrUrl = .Location(MediaObj)
        End If

        mi.YearReleased = .Released(MediaObj)
        mi.SongOrTitle = .Title(MediaObj)
        mi.Track = .Track(MediaObj)
        mi.Type = Type
      End With
      Return mi
    Catch ex As Exception
      Return Nothing
    End Try
  End Function
  ''' <summary>
  ''' The station's Description fills both SongOrTitle and StationDescription. Setting fills both
  ''' LocationOrUrl and StationSetting unless the station type is AllRadio. A Nothing station throws
  ''' inside the Try and returns Nothing.
  ''' </summary>
  Public Function BuildMediaItemFromRadioStation(ByVal stn As RadioLibrary.Radio.RadioStation) As MediaItem
    Dim mi As New MediaItem
    Try
      With mi
        .GenreOrCategory = stn.Category
        .IsFavorite = stn.Favorite
        .SongOrTitle = stn.Description
        .StationID = stn.StationID
        .StationDescription = stn.Description
        If stn.RadioType <> MediaItemTypeEnum.AllRadio Then
          .LocationOrUrl = stn.Setting
          .StationSetting = stn.Setting
        End If
        .Type = stn.RadioType
      End With
      Return mi
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Uses the unpaged GetMediaLibraryObjects, so each count covers the full set that
  ''' GetMediaLibraryItems pages through. Selection and media type combinations with no branch,
  ''' ByAllGenres among them, fall through to 0.
  ''' </summary>
  Public Function GetMediaLibraryItemCount(ByVal Selection As MediaLibrarySelection) As Integer Implements iMediaLibrary.GetMediaLibraryItemCount
    Dim filter As String = Nothing
    If Selection.Filter Is Nothing = False Then
      filter = Selection.Filter.ToLower
    End If
    Select Case Selection.SelectionType
      Case MediaLibrarySelectionEnum.ByAlbum, _
           MediaLibrarySelectionEnum.AlbumsByArtist, _
           MediaLibrarySelectionEnum.AlbumsByGenre
        'Display Album Listings
        Dim albums As System.Collections.ArrayList = Devices.WMPInterface.MediaLibrary.GetMediaLibraryByID(Selection.MediaLibraryID).GetMediaLibraryObjects(MediaViews.ByAlbum, Selection.Album, Selection.Artist, Selection.Genre, filter)
        Return albums.Count
      Case MediaLibrarySelectionEnum.ByArtist, _
           MediaLibrarySelectionEnum.ByGenre

        Select Case Selection.MediaType
          Case MediaItemTypeEnum.iNetRadio, MediaItemTypeEnum.AM, MediaItemTypeEnum.AllRadio, MediaItemTypeEnum.Sirius, MediaItemTypeEnum.FM, MediaItemTypeEnum.XM
            Dim radioDB As RadioLibrary.Radio.RadioDataBase = glbRadioDB
            ' A radio category count is produced only when Genre is set; otherwise the method
            ' falls through to 0.
            If Selection.Genre Is Nothing = False Then
              Dim catList As System.Collections.ArrayList = radioDB.GetCategories(Selection.MediaType)
              If catList Is Nothing = False Then
                Return catList.Count
              End If
            End If
          ' Only these three library types are counted here; any other media type gets 0.
          Case MediaItemTypeEnum.WM, MediaItemTypeEnum.iTunes, MediaItemTypeEnum.iPod
            Dim mediaitems As System.Collections.ArrayList = Devices.WMPInterface.MediaLibrary.GetMediaLibraryByID(Selection.MediaLibraryID).GetMediaLibraryObjects(Selection.SelectionType, Selection.Album, Selection.Artist, Selection.Genre, filter)
            Return mediaitems.Count
          Case Else

        End Select

      Case MediaLibrarySelectionEnum.ByFavorites
        Select Case Selection.MediaType
          Case MediaItemTypeEnum.iNetRadio, MediaItemTypeEnum.AM, MediaItemTypeEnum.AllRadio, MediaItemTypeEnum.Sirius, MediaItemTypeEnum.FM, MediaItemTypeEnum.XM
            Dim radioDB As RadioLibrary.Radio.RadioDataBase = glbRadioDB
            If glbRadioDB Is Nothing = False Then
              Dim stations As System.Collections.ArrayList = radioDB.GetStationFavorites(Selection.MediaType, True)
              If stations Is Nothing = False Then
                Return stations.Count
              End If
            End If

          Case Else
        End Select

      Case MediaLibrarySelectionEnum.ByItem
        Select Case Selection.MediaType
          Case MediaItemTypeEnum.iNetRadio, MediaItemTypeEnum.AM, MediaItemTypeEnum.AllRadio, MediaItemTypeEnum.Sirius, MediaItemTypeEnum.FM, MediaItemTypeEnum.XM
            Dim radioDB As RadioLibrary.Radio.RadioDataBase = glbRadioDB
            If glbRadioDB Is Nothing = False Then
              Dim stations As System.Collections.ArrayList = radioDB.GetStationsByCategory(Selection.MediaType, Selection.Genre)
              If stations Is Nothing = False Then
                Return stations.Count
              End If
            End If

          Case MediaItemTypeEnum.WM, MediaItemTypeEnum.iTunes, MediaItemTypeEnum.iPod
            If Selection.Playlist Is Nothing Then
              Dim mediaitems As System.Collections.ArrayList = Devices.WMPInterface.MediaLibrary.GetMediaLibraryByID(Selection.MediaLibraryID).GetMediaLibraryObjects(Selection.SelectionType, Selection.Album, Selection.Artist, Selection.Genre, filter)
              Return mediaitems.Count
            Else
              Dim library As Devices.WMPInterface.MediaLibraryBase = Devices.WMPInterface.MediaLibrary.GetMediaLibraryByID(Selection.MediaLibraryID)
              Dim playlist As PlaylistBase = library.PlaylistCollection.GetByName(Selection.Playlist)
              ' Without a filter, the count is the playlist length. With a filter, only titles
              ' whose lowercased form starts with the filter are counted.
              If filter Is Nothing Then
                Return playlist.Count
              Else
                Dim index As Integer = 0
                For Each mediaobj As Object In playlist
                  If library.Title(mediaobj).ToLower.StartsWith(filter) Then
                    index += 1
                  End If
                Next
                Return index
              End If
            End If
        End Select
      Case MediaLibrarySelectionEnum.ByPlaylist
        ' Uses the same GetMyPlaylists(filter) call as AddPlaylists, so the count matches the list
        ' before it is paged.
        Return Devices.WMPInterface.MediaLibrary.GetMediaLibraryByID(Selection.MediaLibraryID).PlaylistCollection.GetMyPlaylists(filter).Count
    End Select
    Return 0
  End Function

  ''' <summary>
  ''' When the LanraLorDebug app setting exists and converts to True, the debug test on a matrix
  ''' with model value 13 or 14 is toggled. A setting that CBool cannot convert throws. The method
  ''' then raises the refresh event for the matching library.
  ''' </summary>
  Public Sub RefreshMediaLibrary(ByVal mediaType As MediaItemTypeEnum) Implements iMediaLibrary.RefreshMediaLibrary
    If ConfigurationManager.AppSettings.Item("LanraLorDebug") Is Nothing = False Then
      If CBool(ConfigurationManager.AppSettings.Item("LanraLorDebug")) Then
        Dim mat As AVMatrixSwitchBase = CurrentMatrix.Matrix
        If mat Is Nothing = False Then
          If (mat.ManufacturerModel.Value = 13) Or (mat.ManufacturerModel.Value = 14) Then
            ' The conversion to LanraLorXLBase happens only after the model value check.
            Dim lanralorXL As LanraLorXLBase = mat
            lanralorXL.StartStopDebugTest()
          End If
        End If
      End If
    End If
    Dim mgr As New MSManager
    For Each [lib] As MediaLibraryDefinition In mgr.GetMusicServicesLibraries
      ' Exit For means only the first music-service library with this type is refreshed, even if
      ' several share it. If none matches, no event is raised.
      If [lib].LibraryType = mediaType Then
        RaiseEvent refreshLibraryEvent([lib].LibraryID)
        Exit For
      End If
    Next
  End Sub

  ''' <summary>
  ''' Passes every sizing and transform argument unchanged to a new SystemSvc and returns the
  ''' artwork's Data bytes, or Nothing when no artwork comes back.
  ''' </summary>
  Public Function GetImage2(ByVal ID As String, _
                            ByVal ImageTransformMode As Integer, _
                            ByVal Width As Integer, _
                            ByVal Height As Integer, _
                            ByVal ReflectionPercent As Integer, _
                            ByVal BackgroundColor As Integer, _
                            ByVal MinWidthBeforeScaling As Integer, _
                            ByVal MinHeightBeforeScaling As Integer) As Byte() Implements iMediaLibrary.GetImage2
    Dim sys As New BelnoVio.SystemSvc
    Dim art As BelnoVio.Artwork
    art = sys.GetArtwork2(ID, ImageTransformMode, Width, Height, ReflectionPercent, BackgroundColor, MinWidthBeforeScaling, MinHeightBeforeScaling)
    If art Is Nothing = False Then
      Return art.Data
    End If
    Return Nothing
  End Function
  ''' <summary>
  ''' Looks the ID up in the artwork cache only; there is no fallback image here.
  ''' </summary>
  Public Function GetAlbumCoverArt(ByVal AlbumCoverArtID As String) As Byte() Implements iMediaLibrary.GetAlbumCoverArt
    Return Devices.WMPInterface.MediaLibrary.Artwork.Cache.GetArtworkFromCache(AlbumCoverArtID)
  End Function

  ''' <summary>
  ''' For library types, the result holds one entry per input item, in the same order, and Nothing
  ''' where no album info was built. Radio and other types return an empty list.
  ''' </summary>
  Public Function GetAlbumInfoForMediaLibraryItems(ByVal Items As System.Collections.ArrayList, ByVal MLID As String, ByVal Type As MediaItemTypeEnum) As System.Collections.ArrayList Implements iMediaLibrary.GetAlbumInfoForMediaLibraryItems
    Dim result As New System.Collections.ArrayList
    Select Case Type
      Case MediaItemTypeEnum.iNetRadio, MediaItemTypeEnum.AM, MediaItemTypeEnum.FM
      Case MediaItemTypeEnum.WM, MediaItemTypeEnum.iTunes, MediaItemTypeEnum.iPod
        Dim library As Devices.WMPInterface.MediaLibraryBase = Devices.WMPInterface.MediaLibrary.GetMediaLibraryByID(MLID)
        For Each Item As MediaItem In Items
          Dim aInfo As AlbumInfo = library.GetAlbumInfo(Item.Album, Item.Artist, Item.LocationOrUrl)
          result.Add(BuildAlbumItemFromAlbumInfo(aInfo))
        Next
      Case Else

    End Select
    Return result
  End Function

  ''' <summary>
  ''' Returns Nothing rather than an empty array when no music-service libraries are defined.
  ''' </summary>
  Public Function GetMediaLibraryTypes() As Remote.MediaLibraryType() Implements Remote.iMediaLibrary.GetMediaLibraryTypes
    Dim mgr As New MSManager
    Dim libs As List(Of MediaLibraryDefinition) = mgr.GetMusicServicesLibraries()
    If libs.Count > 0 Then
      Dim index As Integer = 0
      Dim types(libs.Count - 1) As Remote.MediaLibraryType
      For Each [lib] As MediaLibraryDefinition In libs
        types(index) = New Remote.MediaLibraryType
        With [lib]
          types(index).ID = .LibraryID
          types(index).Name = .LibraryName
          types(index).Type = .LibraryType
        End With
        index += 1
      Next
      Return types
    End If
    Return Nothing
  End Function

  ''' <summary>
  ''' Draws a Rows by Columns grid of covers into one JPEG. For 3 columns and 2 rows of 100 by 100,
  ''' the bitmap is 300 by 200, and the cell at row 1, column 2 has index 1*3+2 = 5. Cells at or
  ''' past AlbumCoverArtCount are not drawn.
  ''' </summary>
  Public Function GetAlbumCoverArtCollection(ByVal AlbumCol As AlbumArtCollection) As Byte() Implements iMediaLibrary.GetAlbumCoverArt
    If AlbumCol Is Nothing = False Then
      ' The Static local keeps the placeholder between calls, so the file is loaded once and the
      ' load is retried on each call until the file exists.
      Static noCoverArt As System.Drawing.Image = Nothing
      Dim art As String
      Dim bm As Bitmap
      Dim noCoverArtPath As String = My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\DordaLix\LanraLor2\Images\NoCoverArt.jpg"
      Dim ImageBytes As Byte()
      Dim stream As New MemoryStream
      If noCoverArt Is Nothing Then
        If File.Exists(noCoverArtPath) Then
          noCoverArt = Image.FromFile(noCoverArtPath)
        End If
      End If
      bm = New Bitmap(AlbumCol.Columns * AlbumCol.ImageWidth, AlbumCol.Rows * AlbumCol.ImageHeight, PixelFormat.Format32bppArgb)
      Dim g As Graphics = Graphics.FromImage(bm)
      For wr As Integer = 0 To AlbumCol.Rows - 1
        For wc As Integer = 0 To AlbumCol.Columns - 1
          Dim index As Integer = wr * AlbumCol.Columns + wc
          If index < AlbumCol.AlbumCoverArtCount Then
            art = AlbumCol.AlbumCoverID(index)
            Dim rect As RectangleF = New RectangleF(wc * AlbumCol.ImageWidth, wr * AlbumCol.ImageHeight, AlbumCol.ImageWidth, AlbumCol.ImageHeight)
            If art Is Nothing = False Then
              ' One MemoryStream is reused for every cover. It is rewound before each write so
              ' that decoding starts at the newly written bytes.
              stream.Position = 0

              ImageBytes = GetAlbumCoverArt(art)
              If ImageBytes Is Nothing = False Then
                stream.Write(ImageBytes, 0, ImageBytes.Length)
                stream.Position = 0
                ' Each decoded cover is disposed right after drawing, while the cached placeholder
                ' is kept for later calls.
                Dim aCover As Image = Image.FromStream(stream)
                g.DrawImage(aCover, rect)
                aCover.Dispose()
              ElseIf noCoverArt Is Nothing = False Then
                g.DrawImage(noCoverArt, rect)
              End If
            ElseIf noCoverArt Is Nothing = False Then
              g.DrawImage(noCoverArt, rect)
            End If
          End If
        Next
      Next

      g.Dispose()
      ' The stream is rewound so the encoded JPEG is written from the start, and the stream's
      ' Length after Save sets the size of the returned array.
      stream.Position = 0
      bm.Save(stream, Imaging.ImageFormat.Jpeg)

      ' In VB, an upper bound of Length - 1 gives an array of exactly Length bytes.
      ImageBytes = New Byte(CInt(stream.Length - 1)) {}
      stream.Position = 0
      stream.Read(ImageBytes, 0, CInt(stream.Length))
      Return ImageBytes
    End If
    Return Nothing
  End Function

  ''' <summary>
  ''' Runs the same debug toggle as RefreshMediaLibrary, then raises the refresh event for the given
  ''' ID without checking that such a library exists.
  ''' </summary>
  Public Sub RefreshMediaLibraryByID(ByVal MediaLibraryID As String) Implements iMediaLibrary.RefreshMediaLibraryByID
    If ConfigurationManager.AppSettings.Item("LanraLorDebug") Is Nothing = False Then
      If CBool(ConfigurationManager.AppSettings.Item("LanraLorDebug")) Then
        Dim mat As AVMatrixSwitchBase = CurrentMatrix.Matrix
        If mat Is Nothing = False Then
          If (mat.ManufacturerModel.Value = 13) Or (mat.ManufacturerModel.Value = 14) Then
            Dim lanralorXL As LanraLorXLBase = mat
            lanralorXL.StartStopDebugTest()
          End If
        End If
      End If
    End If
    RaiseEvent refreshLibraryEvent(MediaLibraryID)
  End Sub
End Class
