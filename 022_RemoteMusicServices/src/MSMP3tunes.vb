' Exposes an MP3tunes locker account as a music-service library that the media player layer can
' browse, search and play. One shared instance registers a MediaLibraryDefinition whose delegates
' route item lookups and play preparation back into this class. Enable ties that registration to a
' verified MP3TunesLogin held in a shared field, and every service query uses that login.
' Browsing, playing and lookup all pass string IDs of the form "[MPID]kind/ResultSet[/key=value]",
' or item IDs with a trailing track ID, which the methods split, page and re-emit so each returned
' entry links to the next level. A separate group of methods writes an XML snapshot of the locker
' to disk, reloads it into sorted in-memory tables and answers paged or text queries from them.
Imports System.Collections.Generic
Imports LanraLor.MusicServices.MP3TunesLib
Imports System.Xml.Linq
Imports System.Diagnostics.Debug
Imports Remote
Imports Devices.WMPInterface
Imports LanraLor
Imports LanraLor.AppStatusNotification
Imports ApplicationGlobals
Imports Globals = ApplicationGlobals.Globals

Public Class MSMP3Tunes
    Inherits MSBase

    ''' <summary>
    ''' This value is the library ID, the MusicServiceID and the ID of the top-level collection.
    ''' GetMediaCollection treats an exact match on it as a request for the root menu.
    ''' </summary>
    Const MP3TunesLibraryID As String = "9CFEFBAB-11D2-4cb9-9509-2120E2CEEC97"
    ''' <summary>
    ''' Every ID this class hands out starts with this prefix. IsMusicServiceItemID tests for it and
    ''' the ID parsers strip it, so "[MPID]album/0" is parsed as "album/0".
    ''' </summary>
    Const MP3TunesIdentifier = "[MPID]"
    Public Const ServiceType As String = "MP3tunes"
    ''' <summary>
    ''' It is shared so the shared GetMediaLibraryDefinitions can return it without an instance. It
    ''' is built once, by the first constructor call that finds _Me unset.
    ''' </summary>
    Private Shared _MP3TunesLibDefinition As MediaLibraryDefinition

    Public Sub New()
        ' Only the first instance sets the type, config and library definition and records itself
        ' in _Me. Any later instance skips the whole block.
        If _Me Is Nothing Then
            Type = MusicServiceTypeEnum.MP3Tunes
            Me.Config = New MP3TunesConfig

            ' The definition is bound to the player settings of the MP3TunesConfig created just
            ' above, so it has to be built after Config is assigned.
            _MP3TunesLibDefinition = New MediaLibraryDefinition(MP3TunesLibraryID, CType(Config, MP3TunesConfig).PlayerSettings)
            With _MP3TunesLibDefinition
                ' populate config data
                .Enabled = Config.Enabled
                .IsMusicService = True
                .GetMetaDataFromStream = False
                .LibraryName = ServiceType
                .LibraryType = MediaItemTypeEnum.MusicService
                ' The media layer calls back through these two delegates. Item lookups arrive at
                ' GetMP3tunesMediaItem, and before playback PrepareMediaItemForPlaying refreshes
                ' the session key in the item's URLs.
                .MediaItemDeleg = AddressOf GetMP3tunesMediaItem
                .PrepareMediaItemForPlayDeleg = AddressOf PrepareMediaItemForPlaying
                .GroupName = "Internet Music"
            End With
            _Me = Me
        End If
    End Sub

    Public Shared ReadOnly Property LibraryID() As String
        Get
            Return MP3TunesLibraryID
        End Get
    End Property

    Private _Enable As Boolean = False

    ''' <summary>
    ''' Setting this writes the flag to Config and to the library definition, then keeps player
    ''' registration in step with the login. Turning it on creates a login from the stored
    ''' credentials if none exists, and registers the library and raises LibraryAdded only when that
    ''' login verifies. Every other outcome, including turning it off, deregisters the library and
    ''' raises LibraryRemoved.
    ''' </summary>
    Public Overrides Property Enable() As Boolean
        Get
            Return _Enable
        End Get
        Set(ByVal value As Boolean)
            Config.Enabled = value
            _MP3TunesLibDefinition.Enabled = value
            _Enable = value
            If value Then
                If _MP3Login Is Nothing Then
                    Try
                        ' Both credentials must be non-null, or _MP3Login stays Nothing and the
                        ' branch below deregisters. An exception while building the login is
                        ' swallowed and has the same effect.
                        If Not (CType(Config, MP3TunesConfig).Username Is Nothing) And Not (CType(Config, MP3TunesConfig).Password Is Nothing) Then
                            _MP3Login = New MP3TunesLogin(CType(Config, MP3TunesConfig).Username, CType(Config, MP3TunesConfig).Password)
                        End If
                    Catch ex As Exception
                    End Try
                End If
                ' AndAlso keeps VerifyLoginStatus from being called when no login exists.
                If Not _MP3Login Is Nothing AndAlso _MP3Login.VerifyLoginStatus Then
                    Devices.WMPInterface.MediaLibrary.RegisterMusicServicesLibrary(_MP3TunesLibDefinition)
                    NotifyLibraryChanged(_MP3TunesLibDefinition, MediaLibraryChangeReasonEnum.LibraryAdded)
                Else
                    Devices.WMPInterface.MediaLibrary.DeregisterMusicServicesLibrary(_MP3TunesLibDefinition.LibraryID)
                    NotifyLibraryChanged(_MP3TunesLibDefinition, MediaLibraryChangeReasonEnum.LibraryRemoved)
                End If
            Else
                Devices.WMPInterface.MediaLibrary.DeregisterMusicServicesLibrary(_MP3TunesLibDefinition.LibraryID)
                NotifyLibraryChanged(_MP3TunesLibDefinition, MediaLibraryChangeReasonEnum.LibraryRemoved)
            End If
        End Set
    End Property


    'Custom menu registration setup
    Dim TopMenuItems() As String = {"Albums", "Artists", "Playlists"}
    ''' <summary>
    ''' These three arrays run in parallel. Entry i of each gives the title, description and ID of
    ''' one root menu entry, and the root loop takes its bound from TopMenuItems, so all three must
    ''' keep the same length and order.
    ''' </summary>
    Dim TopMenuItemDescriptions() As String = {"Play your MP3tunes albums", "Play your MP3tunes by artist", "Play your MP3tunes playlists"}
    ''' <summary>
    ''' Each root ID asks for result set 0 with no filter. GetMediaCollection adds
    ''' MP3TunesIdentifier in front when it builds the root entries.
    ''' </summary>
    Dim TopMenuItemIDs() As String = {"album/0", "artist/0", "playlist/0"}


    ' Methods
    Public Overrides Sub Init()
        ' The handler is attached before the first Enable, so later config edits re-run the login
        ' and registration steps.
        AddHandler ConfigChangedEvent, AddressOf ConfigChangedHandler

        ' Applies the stored enabled flag through the Enable setter, which logs in and then
        ' registers or deregisters the library.
        Enable = Config.Enabled
    End Sub


    ''' <summary>
    ''' Returns a one-element list holding the shared definition while the shared instance is
    ''' enabled, and Nothing otherwise. It relies on the constructor having already set _Me.
    ''' </summary>
    Public Shared Function GetMediaLibraryDefinitions() As List(Of MediaLibraryDefinition)
        If _Me.Enable Then
            Dim defs As New List(Of MediaLibraryDefinition)
            defs.Add(_MP3TunesLibDefinition)
            Return defs
        Else
            Return Nothing
        End If
    End Function

    Public Overrides Function GetMediaLibraryIDforMediaItem(ID As String) As String
        ' Any ID that IsMusicServiceItemID accepts maps to this single library. Other IDs give
        ' Nothing, so another service can claim them.
        If IsMusicServiceItemID(ID) Then
            Return MP3TunesLibraryID
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Rebuilds the shared state after a config change. It takes the page size used for track
    ''' listings, discards the old login, creates a new one from the current credentials and then
    ''' reapplies Enable. The login is replaced before Enable runs because Enable only creates a
    ''' login when none exists, so the new credentials are the ones used.
    ''' </summary>
    Public Sub ConfigChangedHandler(ByVal sender As MSBase, ByVal e As EventArgs)
        Try
            _MaxItemsPerQuery = CType(Config, MP3TunesConfig).MaxItemsPerQuery

            _MP3Login = Nothing

            If Not CType(Config, MP3TunesConfig).Username Is Nothing And Not CType(Config, MP3TunesConfig).Password Is Nothing Then
                _MP3Login = New MP3TunesLogin(CType(Config, MP3TunesConfig).Username, CType(Config, MP3TunesConfig).Password)
            End If
        Catch x As Exception
            ' A login failure is only logged. _MP3Login is left Nothing, and the Enable call below
            ' then deregisters the library.
            Globals.Log("Unable to login to MP3tunes: " & x.ToString)
        End Try

        Enable = Config.Enabled
    End Sub

    Public Overrides Sub Close()
    End Sub

    Public Overrides Sub Refresh(LibID As String)
    End Sub

    ' Configuration
    Public Overrides Sub LoadConfigFromXML(ByVal ConfigElem As System.Xml.Linq.XElement)
        ' A new MP3TunesConfig is installed before the base loader runs, so the common settings
        ' land in the same object that the credential fields are then added to.
        Config = New MP3TunesConfig
        MyBase.LoadConfigFromXML(ConfigElem)

        With CType(Config, MP3TunesConfig)

            ' Only direct child elements named Password or Username are read here. Any other
            ' element is left to the base loader.
            For Each node In ConfigElem.Nodes.OfType(Of XElement)()
                Select Case node.Name
                    Case "Password"
                        .Password = node.Value
                    Case "Username"
                        .Username = node.Value
                End Select
            Next
        End With

    End Sub
    ''' <summary>
    ''' Writes the base settings first and then the two credential elements, using the same element
    ''' names that LoadConfigFromXML reads back.
    ''' </summary>
    Public Overrides Sub SaveConfigAsXml(ByVal ConfigElem As System.Xml.Linq.XElement)
        MyBase.SaveConfigAsXml(ConfigElem)
        With CType(Config, MP3TunesConfig)
            ConfigElem.Add(New XElement("Password", .Password))
            ConfigElem.Add(New XElement("Username", .Username))
        End With
    End Sub


    'Account Properties
    Public Overrides Function GetMusicServiceSubscriptionLevel(ByVal UserName As String, ByVal Password As String) As Integer
        'no subscription levels
        Return 0
    End Function

    Public Overrides Function IsMusicServiceNativelyScrobbled() As Boolean
        Return False
    End Function

    ' MediaItem based commands
    Public Overrides Function VerifyMusicServiceCredentials(ByVal UserName As String, ByVal Password As String, ByVal p1 As String, ByVal p2 As String) As Boolean
        ' Replaces the shared login with one built from the supplied credentials, so a credential
        ' check also changes the session that every other method uses. p1 and p2 are not used. The
        ' check succeeds only when a login object exists and its Status is positive; otherwise the
        ' service's error message is logged and False is returned.
        Try
            _MP3Login = Nothing
            If Not UserName Is Nothing And Not Password Is Nothing Then
                _MP3Login = New MP3TunesLogin(UserName, Password)
            End If
        Catch x As Exception
            Globals.Log("Unable to login to MP3tunes: " & x.ToString)
        End Try

        If Not _MP3Login Is Nothing Then
            If _MP3Login.Status > 0 Then
                Return True
            Else
                Globals.Log("MP3Tunes Login Error Message: " & _MP3Login.ErrorMessage)
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' The library definition calls this just before playback. It rewrites the stream and artwork
    ''' URLs so their sid argument carries the current login's session ID. The item must be a
    ''' MusicServiceStreamItem or the cast throws.
    ''' </summary>
    Public Overrides Function PrepareMediaItemForPlaying(mediaItem As Devices.WMPInterface.MediaItemBase) As Devices.WMPInterface.MediaItemBase
        Dim strmItm As MusicServiceStreamItem = CType(mediaItem, MusicServiceStreamItem)
        strmItm.FileOrStreamURL = UpdateSessionKey(strmItm.FileOrStreamURL)
        strmItm.Artwork = UpdateSessionKey(strmItm.Artwork)
        Return strmItm
    End Function

    ''' <summary>
    ''' For "path?sid=old&amp;k=v", the text up to and including "?" is kept. Each &amp;-separated
    ''' argument that starts with "sid" becomes "sid=" followed by the current SessionID, and the
    ''' other arguments are copied in order, giving "path?sid=NEW&amp;k=v". A URL that is Nothing or
    ''' has no "?" comes back unchanged, and no sid argument is added where none was present.
    ''' </summary>
    Private Function UpdateSessionKey(initURL As String) As String
        If Not initURL Is Nothing Then
            Dim sidIdx As Integer = initURL.IndexOf("?")
            If sidIdx <> -1 Then
                Dim rURL As String
                rURL = initURL.Substring(0, sidIdx + 1)

                Dim argV() As String = initURL.Substring(sidIdx + 1).Split(New Char() {"&"c})
                For idx As Integer = 0 To argV.Length - 1
                    If idx <> 0 Then
                        rURL &= "&"
                    End If
                    ' StartsWith matches any argument whose name begins with "sid", not only an
                    ' argument named exactly "sid".
                    If argV(idx).StartsWith("sid") Then
                        ' This reads the shared login, so a login must exist whenever a URL with a
                        ' query string passes through here.
                        rURL &= String.Format("sid={0}", _MP3Login.SessionID)
                    Else
                        rURL &= argV(idx)
                    End If
                Next
                Return rURL
            End If
        End If
        Return initURL
    End Function

    ' Music Service commands
    Default Public Overrides Property RateTrackOrStreamOrStation(ByVal ID As String) As Integer
        Get
            ' Ratings are not kept: reading always gives 0 and writing has no effect.
            Return 0
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property

    Public Shared ReadOnly Property MusicServiceID() As String
        Get
            Return MP3TunesLibraryID
        End Get
    End Property

    'Music Service commands
    Public Overrides Function GetBrowseContent(ByVal MediaItem As MediaItemBase) As String
        ' Builds a "display" XML fragment whose lines attribute counts its line elements. The
        ' title always fills the first line. Artists and album share a second line when both are
        ' present, and either one fills it alone otherwise, so the count is 1 or 2. Example: a
        ' track with title, artist and album gives lines="2".
        If Not MediaItem Is Nothing Then
            Dim dT As MediaItemTrackOrStream = CType(MediaItem, MediaItemTrackOrStream)
            Dim iLines As Integer = 0

            Dim di As New XElement("display")
            di.Add(New XElement("line", New XElement("title", dT.Title)))
            iLines += 1

            If Not dT.Artists Is Nothing And Not dT.Album Is Nothing Then
                di.Add(New XElement("line", New XElement("artists", dT.Artists), New XElement("album", dT.Album)))
                iLines += 1
            ElseIf Not dT.Artists Is Nothing Then
                di.Add(New XElement("line", New XElement("artists", dT.Artists)))
                iLines += 1
            ElseIf Not dT.Album Is Nothing Then
                di.Add(New XElement("line", New XElement("album", dT.Album)))
                iLines += 1
            End If

            di.Add(New XAttribute("lines", iLines))
            Return di.ToString

        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Unlike the browse view, each non-null field here gets its own line and the title is
    ''' optional, so lines ranges from 0 to 3. Example: title and album only gives two lines and no
    ''' artists element.
    ''' </summary>
    Public Overrides Function GetNowPlayingContent(ByVal MediaItem As MediaItemBase) As String
        If Not MediaItem Is Nothing Then
            Dim dT As MediaItemTrackOrStream = CType(MediaItem, MediaItemTrackOrStream)

            Dim di As New XElement("display")
            Dim iLines As Integer = 0
            If Not dT.Title Is Nothing Then
                di.Add(New XElement("line", New XElement("title", dT.Title)))
                iLines += 1
            End If

            If Not dT.Artists Is Nothing Then
                di.Add(New XElement("line", New XElement("artists", dT.Artists)))
                iLines += 1
            End If

            If Not dT.Album Is Nothing Then
                di.Add(New XElement("line", New XElement("album", dT.Album)))
                iLines += 1
            End If

            di.Add(New XAttribute("lines", iLines))
            Return di.ToString
        End If
        Return Nothing
    End Function

    'Our Music Service interaction
    Public Function GetMP3tunesMediaItem(ByVal LibID As String, ByVal ID As String, ByVal ForceRefresh As Boolean) As MediaItemTrackOrStream
        ' Matches the signature of the definition's item delegate. The library ID argument is
        ' ignored because every item here belongs to the one library.
        Return GetMediaItem(ID, ForceRefresh)
    End Function

    ''' <summary>
    ''' Resolves an item ID from the cache, or on a miss by re-fetching the track list it came from.
    ''' Item IDs have the form "[MPID]item/ResultSet/key=value/TrackID"; for example
    ''' "[MPID]item/0/album_id=12/345" splits into four parts. Any other part count is logged and
    ''' yields Nothing, and ForceRefresh is not consulted.
    ''' </summary>
    Public Overrides Function GetMediaItem(ByVal ID As String, ByVal ForceRefresh As Boolean) As MusicServiceStreamItem
        Dim trk As MusicServiceStreamItem = Nothing
        'first try to get it from the cache
        trk = CType(MediaItemCache.Lookup(ID), MusicServiceStreamItem)
        If trk Is Nothing Then
            'use the Filter to specify a MediaID
            Dim fparams As New Dictionary(Of String, String)
            Dim itemID As String
            If ID.StartsWith(MP3TunesIdentifier) Then
                itemID = ID.Substring(MP3TunesIdentifier.Length)
            Else
                itemID = ID
            End If
            Dim idparts() As String = itemID.Split(New Char() {"/"c})
            If idparts.Length <> 4 Then
                Globals.Log("Unexpected ID in MP3Tunes::GetMediaCollection()")
                Return Nothing
            End If

            ' item/ResultSet/Filter=Value/MediaID
            Dim iResultSet As Integer = CInt(idparts(1))
            ' The last segment must be numeric or CInt throws. The parsed numbers are not used
            ' further, because the match below compares whole IDs.
            Dim MediaID As Integer = CInt(idparts(3))
            Dim fparts() As String = idparts(2).Split(New Char() {"="c})

            fparams = New Dictionary(Of String, String)
            ' The filter segment becomes a one-entry dictionary: "album_id=12" gives key album_id
            ' with value 12. A segment without "=" has no fparts(1) and throws.
            fparams.Add(fparts(0), fparts(1))

            ' Fetches the filtered list with 0 for both result set and page size, and caches every
            ' returned item with 900 as the lifetime argument, so sibling tracks resolve from the
            ' cache on later calls. The requested item is chosen by comparing full IDs, prefix
            ' included.
            Dim itemMediaItems As List(Of MediaItemBase) = GetTracks(0, 0, fparams)
            If Not itemMediaItems Is Nothing Then
                For Each mitm As MediaItemBase In itemMediaItems
                    If mitm.ID = ID Then
                        trk = CType(mitm, MusicServiceStreamItem)
                    End If
                    MediaItemCache.AddToCache(CStr(mitm.ID), mitm, 900)
                Next
            End If
        End If
        Return trk
    End Function

    Private Function ConvertMP3TrackToMediaItem(ByVal ID As String, ByVal Track As MP3Track) As MediaItemTrackOrStream
        Dim itmTrack As MediaItemTrack = Nothing
        If Not Track Is Nothing Then
            ' Maps an MP3Track onto a track media item under the supplied ID. A null track gives
            ' Nothing.
            itmTrack = New MediaItemTrackOrStream(MP3TunesLibraryID, MediaItemFlagsEnum.TrackItem)
            With CType(itmTrack, MediaItemTrackOrStream)
                .Album = Track.AlbumTitle
                .Artists = Track.ArtistName
                .Artwork = Track.AlbumArtworkURL
                .FileOrStreamURL = Track.PlayURL
                .ID = ID
                .Released = Track.AlbumYear
                .Title = Track.Title
                .ServiceType = ServiceType
                .Type = MediaItemTypeEnum.MusicService
            End With
        End If
        Return itmTrack

    End Function

    ''' <summary>
    ''' Produces one level of browsing. The root ID yields the three menu entries. Any other ID,
    ''' once the prefix is stripped, is split into a kind, a result-set number and an optional
    ''' key=value filter. The matching page is fetched from the service and turned into child
    ''' entries whose IDs point at the next level, with a "More ..." entry added when the page is
    ''' full. The finished list is then windowed by StartIndex and MaxItems, and Filter is not used.
    ''' </summary>
    Public Overrides Function GetMediaCollection(ByVal ID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal Filter As String) As MusicServiceCollectionItem
        'This call fetches an ordered collection of MediaItems identified by the supplied ID, starting at the supplied start index and returning a maximum of the number of items specified by the maxitems parameter.
        If Not ID Is Nothing Then
            ' The collection echoes the requested ID as its own ID.
            Dim itmc As New MusicServiceCollectionItem(MP3TunesLibraryID)
            Dim iIndex As Integer
            Dim itmCollection As New List(Of MediaItemBase)     'the list of items to be added to the collection

            itmc.CollectionFlags = MusicServiceCollectionFlagsEnum.MediaCollection
            itmc.Type = MediaItemTypeEnum.MusicService
            itmc.ServiceType = ServiceType
            itmc.MediaItems = New List(Of MediaItemBase)
            itmc.ID = ID

            'top level for MP3tunes
            If ID = MP3TunesLibraryID Then
                itmc.Title = ServiceType
                itmc.Description = "Your Music Everywhere"

                For iIndex = 0 To TopMenuItems.Length - 1
                    Dim itm As New MusicServiceCollectionItem(MP3TunesLibraryID)
                    With itm
                        ' Only the first root entry, Albums, gets AllowSelect and AllowRefresh.
                        ' Artists and Playlists keep the flags a new collection item starts with.
                        If iIndex = 0 Then
                            .CollectionFlags = MusicServiceCollectionFlagsEnum.MediaCollection Or MusicServiceCollectionFlagsEnum.AllowSelect Or MusicServiceCollectionFlagsEnum.AllowRefresh
                        End If
                        .ID = MP3TunesIdentifier & TopMenuItemIDs(iIndex)
                        .Title = TopMenuItems(iIndex)
                        .Description = TopMenuItemDescriptions(iIndex)
                        .Type = MediaItemTypeEnum.MusicService
                    End With
                    itmCollection.Add(itm)
                Next

            Else

                Dim fparams As Dictionary(Of String, String) = Nothing

                Dim itemID As String
                If ID.StartsWith(MP3TunesIdentifier) Then
                    itemID = ID.Substring(MP3TunesIdentifier.Length)
                Else
                    itemID = ID
                End If

                'ID Formats
                'Entry          ID
                'Albums         album/ResultSet[/Filter=Value]
                'Artists        artist/ResultSet[/Filter=Value]
                'Playlists      playlist/ResultSet[/Filter=Value]
                'Tracks         track/ResultSet[/Filter=Value]

                Dim idparts() As String = itemID.Split(New Char() {"/"c})
                ' With fewer than two segments there is no result-set number, so the ID is logged
                ' and rejected. The second segment must be numeric or CInt throws.
                If idparts.Length < 2 Then
                    Globals.Log("Unexpected ID in MP3Tunes::GetMediaCollection()")
                    Return Nothing
                End If

                Dim idPrefix As String = idparts(0)
                Dim iResultSet As Integer = CInt(idparts(1))

                ' Only the third segment is read as a filter, so "album/0/artist_id=7" gives
                ' {artist_id: 7}. Any segments after it are ignored.
                If idparts.Length > 2 Then
                    Dim fparts() As String = idparts(2).Split(New Char() {"="c})

                    fparams = New Dictionary(Of String, String)
                    fparams.Add(fparts(0), fparts(1))
                End If

                Select Case idPrefix
                    Case "album"
                        itmc.Title = "Albums"
                        itmc.Description = "MP3tunes - Your Music Everywhere"

                        ' Without a verified login no albums are fetched, and the collection comes
                        ' back titled but empty.
                        If Not _MP3Login Is Nothing AndAlso _MP3Login.VerifyLoginStatus Then
                            ' The page size comes from config here, and the result-set number
                            ' comes from the ID.
                            Dim albumList As List(Of MP3Album) = MP3Album.GetAlbums(_MP3Login, iResultSet, CType(Config, MP3TunesConfig).MaxItemsPerQuery, fparams)
                            'stream list of albums
                            For Each album In albumList
                                Dim newItm As New MusicServiceCollectionItem(MP3TunesLibraryID)
                                With newItm
                                    .CollectionFlags = MusicServiceCollectionFlagsEnum.MediaCollection Or MusicServiceCollectionFlagsEnum.AllowSelect Or MusicServiceCollectionFlagsEnum.AllowRefresh
                                    ' Opening an album lists its tracks: the child ID asks for
                                    ' result set 0 of the track kind, filtered by album_id.
                                    .ID = MP3TunesIdentifier & String.Format("track/0/album_id={0}", album.ID)
                                    .Title = album.Title
                                    .Description = album.ArtistName
                                    .ImageURL = album.ArtworkURL
                                End With
                                itmCollection.Add(newItm)
                            Next
                            'do we have another set that we need to retrieve
                            If albumList.Count = CType(Config, MP3TunesConfig).MaxItemsPerQuery Then
                                Dim nextMPSet As New MusicServiceCollectionItem(MP3TunesLibraryID)
                                With nextMPSet
                                    If fparams Is Nothing Then
                                        .ID = MP3TunesIdentifier & String.Format("album/{0}", iResultSet + 1)
                                    Else
                                        .ID = MP3TunesIdentifier & String.Format("album/{0}/{1}", iResultSet + 1, idparts(2))
                                    End If
                                    .Title = "More Albums"
                                End With
                                itmCollection.Add(nextMPSet)
                            End If

                        End If
                        ' The album list as a whole can be refreshed but, unlike the album entries
                        ' inside it, not selected.
                        itmc.CollectionFlags = MusicServiceCollectionFlagsEnum.MediaCollection Or MusicServiceCollectionFlagsEnum.AllowRefresh

                    Case "artist"
                        itmc.Title = "Artists"
                        itmc.Description = "MP3tunes - Your Music Everywhere"

                        If Not _MP3Login Is Nothing AndAlso _MP3Login.VerifyLoginStatus Then
                            Dim artistList As List(Of MP3Artist) = MP3Artist.GetArtists(_MP3Login, iResultSet, CType(Config, MP3TunesConfig).MaxItemsPerQuery, fparams)
                            'stream list of artists
                            For Each artist In artistList
                                Dim newItm As New MusicServiceCollectionItem(MP3TunesLibraryID)
                                With newItm
                                    .CollectionFlags = MusicServiceCollectionFlagsEnum.MediaCollection Or MusicServiceCollectionFlagsEnum.AllowRefresh
                                    ' Opening an artist lists that artist's albums through an
                                    ' artist_id filter on the album kind, so artists reuse the
                                    ' album branch rather than having their own track listing.
                                    .ID = MP3TunesIdentifier & String.Format("album/0/artist_id={0}", artist.ID)
                                    .Title = artist.Name
                                End With
                                itmCollection.Add(newItm)
                            Next
                            'do we have another set that we need to retrieve
                            If artistList.Count = CType(Config, MP3TunesConfig).MaxItemsPerQuery Then
                                Dim nextMPSet As New MusicServiceCollectionItem(MP3TunesLibraryID)
                                With nextMPSet
                                    If fparams Is Nothing Then
                                        .ID = MP3TunesIdentifier & String.Format("artist/{0}", iResultSet + 1)
                                    Else
                                        .ID = MP3TunesIdentifier & String.Format("artist/{0}/{1}", iResultSet + 1, idparts(2))
                                    End If

                                    .Title = "More Artists"
                                End With
                                itmCollection.Add(nextMPSet)
                            End If

                        End If
                        itmc.CollectionFlags = MusicServiceCollectionFlagsEnum.MediaCollection


                    Case "playlist"
                        itmc.Title = "Playlists"
                        itmc.Description = "MP3tunes - Your Music Everywhere"

                        If Not _MP3Login Is Nothing AndAlso _MP3Login.VerifyLoginStatus Then
                            Dim lPlaylist As List(Of MP3Playlist) = MP3Playlist.GetPlaylists(_MP3Login, iResultSet, CType(Config, MP3TunesConfig).MaxItemsPerQuery, fparams)
                            'stream list of playlists
                            For Each playlist In lPlaylist
                                ' Empty playlists are left out of the list. The full-page test
                                ' below still counts the unfiltered page, so "More Playlists"
                                ' appears whenever the service returned a full page.
                                If playlist.Count > 0 Then
                                    Dim newItm As New MusicServiceCollectionItem(MP3TunesLibraryID)
                                    With newItm
                                        .CollectionFlags = MusicServiceCollectionFlagsEnum.MediaCollection Or MusicServiceCollectionFlagsEnum.AllowSelect Or MusicServiceCollectionFlagsEnum.AllowRefresh
                                        ' A playlist opens as a track listing filtered by
                                        ' playlist_id, which the track branch handles.
                                        .ID = MP3TunesIdentifier & String.Format("track/0/playlist_id={0}", playlist.ID)
                                        .Title = playlist.Title
                                    End With
                                    itmCollection.Add(newItm)
                                End If
                            Next

                            If lPlaylist.Count = CType(Config, MP3TunesConfig).MaxItemsPerQuery Then
                                Dim nextMPSet As New MusicServiceCollectionItem(MP3TunesLibraryID)
                                With nextMPSet
                                    If fparams Is Nothing Then
                                        .ID = MP3TunesIdentifier & String.Format("playlist/{0}", iResultSet + 1)
                                    Else
                                        .ID = MP3TunesIdentifier & String.Format("playlist/{0}/{1}", iResultSet + 1, idparts(2))
                                    End If
                                    .Title = "More Playlists"
                                End With
                                itmCollection.Add(nextMPSet)
                            End If
                        End If
                        itmc.CollectionFlags = MusicServiceCollectionFlagsEnum.MediaCollection


                    Case "track"
                        Dim sTitle As String = Nothing

                        ' Track pages are sized by the shared _MaxItemsPerQuery, which
                        ' ConfigChangedHandler sets and which starts at 50, rather than by reading
                        ' Config as the other branches do. GetTracks returns Nothing when there
                        ' are no tracks or a call fails; the collection is then Nothing and the
                        ' windowing step below is skipped.
                        itmCollection = GetTracks(iResultSet, _MaxItemsPerQuery, fparams)
                        If Not itmCollection Is Nothing Then
                            If itmCollection.Count = _MaxItemsPerQuery Then
                                Dim nextMPSet As New MusicServiceCollectionItem(MP3TunesLibraryID)
                                With nextMPSet
                                    If fparams Is Nothing Then
                                        .ID = MP3TunesIdentifier & String.Format("track/{0}", iResultSet + 1)
                                    Else
                                        .ID = MP3TunesIdentifier & String.Format("track/{0}/{1}", iResultSet + 1, idparts(2))
                                    End If
                                    .Title = "More Songs"
                                End With
                                itmCollection.Add(nextMPSet)
                            End If
                            ' The title is the album name of the first entry, which for an album
                            ' filter is that album's title. When there are no tracks the title
                            ' stays Nothing.
                            sTitle = CType(itmCollection.Item(0), MediaItemTrackOrStream).Album
                        End If

                        itmc.Title = sTitle
                        itmc.Description = "MP3tunes - Your Music Everywhere"
                        itmc.CollectionFlags = MusicServiceCollectionFlagsEnum.MediaCollection Or MusicServiceCollectionFlagsEnum.AllowSelect Or MusicServiceCollectionFlagsEnum.AllowRefresh

                End Select
            End If

            ' Windowing example: with 5 built entries, StartIndex 2 and MaxItems 2 keep entries 2
            ' and 3. TotalItemsAvailable is the size of the whole built list, including any "More"
            ' entry, not the size of the window.
            If Not itmCollection Is Nothing Then
                itmc.TotalItemsAvailable = itmCollection.Count
                For iIndex = 0 To itmCollection.Count - 1
                    If (iIndex >= StartIndex) And (itmc.MediaItems.Count < MaxItems) Then
                        itmc.MediaItems.Add(itmCollection.Item(iIndex))
                    End If
                Next
            End If
            Return itmc
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Fetches one page of tracks and wraps each one as a stream item. Each ID records where the
    ''' track came from, "[MPID]item/ResultSet/key=value/TrackID", so GetMediaItem can re-query the
    ''' same list later. Returns Nothing when the page is empty, the login does not verify, or
    ''' anything throws, since every exception is swallowed.
    ''' </summary>
    Private Function GetTracks(ByVal ResultSetParam As Integer, ByVal MaxItemsPerQuery As Integer, ByVal FilterParams As Dictionary(Of String, String)) As List(Of MediaItemBase)
        Dim mbrc As List(Of MediaItemBase) = Nothing
        Try
            Dim mpTrackFilter As String = Nothing
            If Not FilterParams Is Nothing Then
                ' Only the first filter entry is encoded, so {album_id: 12} becomes "album_id=12".
                ' Every caller in this class passes at most one entry.
                mpTrackFilter = FilterParams.Keys(0) + "=" + FilterParams.Values(0)
            End If
            If _MP3Login.VerifyLoginStatus Then
                Dim lTracks As List(Of MP3Track) = MP3Track.GetTracks(_MP3Login, ResultSetParam, MaxItemsPerQuery, FilterParams)
                If lTracks.Count > 0 Then
                    mbrc = New List(Of MediaItemBase)
                    For Each track In lTracks
                        Dim newItm As New MusicServiceStreamItem(MP3TunesLibraryID)
                        With newItm
                            .ID = MP3TunesIdentifier & String.Format("item/{0}/{1}/{2}", ResultSetParam, mpTrackFilter, track.ID)
                            ' Adds the stream-item flag to whatever flags the new item already
                            ' carries.
                            .Flags = .Flags Or MediaItemFlagsEnum.StreamItem
                            .Title = track.Title
                            .Album = track.AlbumTitle
                            .Artists = track.ArtistName
                            .FileOrStreamURL = track.PlayURL
                            .Type = MediaItemTypeEnum.MusicService
                            .ServiceType = ServiceType

                            .Artwork = track.AlbumArtworkURL
                        End With
                        mbrc.Add(newItm)
                    Next
                End If
            End If
        Catch ex As Exception
        End Try

        Return mbrc
    End Function

    ' Search support
    Private Const SEARCH_MAX_ALBUMS As Integer = 10
    ''' <summary>
    ''' Search returns at most 10 albums, 10 artists and 30 tracks whatever MaxItems is. MaxItems
    ''' only windows the combined list.
    ''' </summary>
    Private Const SEARCH_MAX_ARTISTS As Integer = 10
    Private Const SEARCH_MAX_TRACKS As Integer = 30

    ''' <summary>
    ''' Runs three service searches and joins albums, artists and then tracks into one flat list
    ''' tagged by GroupName, then windows it the same way as GetMediaCollection. A Nothing
    ''' SearchText or an unverified login gives an empty "Search Results" collection, and any
    ''' exception gives Nothing.
    ''' </summary>
    Public Overrides Function SearchMediaCollection(ByVal ID As String, ByVal StartIndex As Integer, ByVal MaxItems As Integer, ByVal SearchText As String) As MusicServiceCollectionItem

        Try
            Dim itmc As New MusicServiceCollectionItem(MP3TunesLibraryID)
            Dim iIndex As Integer
            Dim itmCollection As New List(Of MediaItemBase)     'the list of items to be added to the collection

            With itmc
                .CollectionFlags = MusicServiceCollectionFlagsEnum.None
                .Type = MediaItemTypeEnum.MusicService
                .Title = "Search Results"
                .ID = ID
                .MediaItems = New List(Of MediaItemBase)
            End With

            If Not SearchText Is Nothing Then
                If _MP3Login.VerifyLoginStatus Then
                    'search the service for albums, artists and tracks
                    Dim foundAlbums As List(Of MP3Album) = MP3Album.SearchAlbums(_MP3Login, Nothing, SEARCH_MAX_ALBUMS, SearchText)
                    Dim foundArtists As List(Of MP3Artist) = MP3Artist.SearchArtists(_MP3Login, Nothing, SEARCH_MAX_ARTISTS, SearchText)
                    Dim foundTracks As List(Of MP3Track) = MP3Track.SearchTracks(_MP3Login, Nothing, SEARCH_MAX_TRACKS, SearchText)

                    'stream list of albums
                    For Each album In foundAlbums
                        Dim newItm As New MusicServiceCollectionItem(MP3TunesLibraryID)
                        With newItm
                            .CollectionFlags = MusicServiceCollectionFlagsEnum.MediaCollection Or MusicServiceCollectionFlagsEnum.AllowSelect Or MusicServiceCollectionFlagsEnum.AllowRefresh
                            ' Album hits open the album's track list and artist hits open the
                            ' artist's albums. These are the same IDs GetMediaCollection builds,
                            ' so search results browse like the menus.
                            .ID = MP3TunesIdentifier & String.Format("track/0/album_id={0}", album.ID)
                            .Title = album.Title
                            .Description = album.ArtistName
                            .Type = MediaItemTypeEnum.MusicService
                            .ServiceType = ServiceType
                            .GroupName = "Albums"
                        End With
                        itmCollection.Add(newItm)
                    Next

                    'stream list of artists
                    For Each artist In foundArtists
                        Dim newItm As New MusicServiceCollectionItem(MP3TunesLibraryID)
                        With newItm
                            .CollectionFlags = MusicServiceCollectionFlagsEnum.MediaCollection Or MusicServiceCollectionFlagsEnum.AllowSelect Or MusicServiceCollectionFlagsEnum.AllowRefresh
                            .ID = MP3TunesIdentifier & String.Format("album/0/artist_id={0}", artist.ID)
                            .Title = artist.Name
                            .Type = MediaItemTypeEnum.MusicService
                            .ServiceType = ServiceType
                            .GroupName = "Artists"
                        End With
                        itmCollection.Add(newItm)
                    Next

                    'stream list of tracks
                    For Each track In foundTracks
                        Dim newItm As New MusicServiceStreamItem(MP3TunesLibraryID)
                        With newItm
                            ' Track hits get item IDs filtered by their own album, so GetMediaItem
                            ' can resolve them by re-listing that album's tracks.
                            .ID = MP3TunesIdentifier & String.Format("item/0/album_id={0}/{1}", track.AlbumID, track.ID)
                            .Title = track.Title
                            .Album = track.AlbumTitle
                            .Artists = track.ArtistName
                            .FileOrStreamURL = track.PlayURL
                            .Type = MediaItemTypeEnum.MusicService
                            .ServiceType = ServiceType
                            .GroupName = "Tracks"
                        End With
                        itmCollection.Add(newItm)
                    Next


                End If
            End If
            With itmc
                .TotalItemsAvailable = itmCollection.Count
                For iIndex = 0 To itmCollection.Count - 1
                    If iIndex >= StartIndex And .MediaItems.Count < MaxItems Then
                        .MediaItems.Add(itmCollection.Item(iIndex))
                    End If
                Next
            End With
            Return itmc
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Expands a browse ID into a flat list of per-track selections. "album" IDs, which include
    ''' artist drill-downs because those use album/.../artist_id=, expand each listed album into its
    ''' tracks. "track" IDs, which cover album and playlist track lists, expand directly, and "item"
    ''' IDs are queued as given. Fetched tracks are cached as in GetMediaItem so they resolve at
    ''' play time.
    ''' </summary>
    Public Overrides Function PlayMediaCollectionOrItem(ByVal ID As String, ByVal Filter As String) As List(Of MediaLibrarySelection)
        Dim mls As New List(Of MediaLibrarySelection)
        If _MP3Login.VerifyLoginStatus Then
            Dim fparams As Dictionary(Of String, String) = Nothing

            Dim itemID As String
            If ID.StartsWith(MP3TunesIdentifier) Then
                itemID = ID.Substring(MP3TunesIdentifier.Length)
            Else
                itemID = ID
            End If

            Dim idparts() As String = itemID.Split(New Char() {"/"c})
            ' A malformed ID returns Nothing, whereas an unverified login or an unhandled kind
            ' returns an empty list.
            If idparts.Length < 2 Then
                Globals.Log("Unexpected ID in MP3Tunes::GetMediaCollection()")
                Return Nothing
            End If

            Dim idPrefix As String = idparts(0)
            Dim iResultSet As Integer = CInt(idparts(1))

            If idparts.Length > 2 Then
                Dim fparts() As String = idparts(2).Split(New Char() {"="c})
                fparams = New Dictionary(Of String, String)
                fparams.Add(fparts(0), fparts(1))
            End If

            Select Case idPrefix
                Case "album"
                    ' Passes 0 for both result set and page size, the same as GetMediaItem does
                    ' for tracks.
                    Dim albumList As List(Of MP3Album) = MP3Album.GetAlbums(_MP3Login, 0, 0, fparams)
                    'stream list of albums
                    For Each album In albumList
                        Dim albumParams As New Dictionary(Of String, String)
                        ' Each album is re-queried by its own album_id, so selections come album
                        ' by album, with tracks in each album in the order the service returns
                        ' them.
                        albumParams.Add("album_id", album.ID)
                        Dim lTracks As List(Of MediaItemBase) = GetTracks(0, 0, albumParams)
                        For Each mI As Devices.WMPInterface.MediaItemBase In lTracks
                            mls = AddTrackSelection(mls, CStr(mI.ID))
                            MediaItemCache.AddToCache(CStr(mI.ID), mI, 900)
                        Next
                    Next
                Case "track"
                    Dim lTracks As List(Of MediaItemBase) = GetTracks(0, 0, fparams)
                    For Each mI As Devices.WMPInterface.MediaItemBase In lTracks
                        mls = AddTrackSelection(mls, CStr(mI.ID))
                        MediaItemCache.AddToCache(CStr(mI.ID), mI, 900)
                    Next
                Case "item"
                    ' The caller's ID is already an item ID, so it is queued unchanged with its
                    ' prefix.
                    mls = AddTrackSelection(mls, ID)
                Case Else
                    'can't play other types of ID's
            End Select
        End If
        Return mls
    End Function

    ''' <summary>
    ''' Appends one by-item selection whose ItemID and StationID are both the given ID, and returns
    ''' the same list it received.
    ''' </summary>
    Private Function AddTrackSelection(Selections As List(Of MediaLibrarySelection), ID As String) As List(Of MediaLibrarySelection)
        Dim mls As New MediaLibrarySelection(MediaItemTypeEnum.MusicService)
        With mls
            .MediaLibraryID = MP3TunesLibraryID
            .SelectionType = MediaLibrarySelectionEnum.ByItem
            .ItemID = ID
            .StationID = .ItemID

        End With
        Selections.Add(mls)
        Return Selections
    End Function

    Public Overrides Function IsMusicServiceItemID(ByVal ID As String) As Boolean
        ' True for the library ID itself or any prefixed ID. Or evaluates both sides, so ID must
        ' not be Nothing.
        If ID = MP3TunesLibraryID Or ID.StartsWith(MP3TunesIdentifier) Then
            Return True
        Else
            Return False
        End If
    End Function

#Region "Static MP3tunes Methods"
    ''' <summary>
    ''' Scans the name-sorted album table built by CreateOrLoadMP3tunesCache and copies each match
    ''' into an MP3Album. Only the cached name is lower-cased, so SearchText is expected in lower
    ''' case. The scan stops once the count equals MaxItems; with MaxItems 0 that never happens, and
    ''' every match is returned.
    ''' </summary>
    Public Function SearchAlbumsFromCache(ByVal MaxItems As Integer, ByVal SearchText As String) As List(Of MP3Album)
        Dim foundAlbums As New List(Of MP3Album)
        For Each cachedAlbum In AlbumsByName
            If cachedAlbum.Name.ToLower.Contains(SearchText) Then
                Dim album As New MP3Album
                With album
                    .ArtistID = cachedAlbum.ArtistID
                    .ArtistName = cachedAlbum.ArtistName
                    .ArtworkURL = cachedAlbum.ArtworkURL
                    .Title = cachedAlbum.Name
                    .ID = cachedAlbum.ID
                End With
                foundAlbums.Add(album)
                If foundAlbums.Count = MaxItems Then
                    Exit For
                End If
            End If
        Next

        Return foundAlbums
    End Function
    ''' <summary>
    ''' Follows the same matching and MaxItems rule as the album search, over the name-sorted artist
    ''' table.
    ''' </summary>
    Public Function SearchArtistsFromCache(ByVal MaxItems As Integer, ByVal SearchText As String) As List(Of MP3Artist)
        Dim foundArtists As New List(Of MP3Artist)
        For Each cachedArtist In ArtistByName
            If cachedArtist.Name.ToLower.Contains(SearchText) Then
                Dim artist As New MP3Artist
                artist.ID = cachedArtist.ID
                artist.Name = cachedArtist.Name
                foundArtists.Add(artist)
                If foundArtists.Count = MaxItems Then
                    Exit For
                End If
            End If
        Next

        Return foundArtists

    End Function
    ''' <summary>
    ''' Scans tracks in track-ID key order. Album fields come from the Albums table, which the
    ''' loader fills for every AlbumID it sees on a song, so every cached track finds its album.
    ''' </summary>
    Public Function SearchTracksFromCache(ByVal MaxItems As Integer, ByVal SearchText As String) As List(Of MP3Track)
        Dim foundTracks As New List(Of MP3Track)
        For Each cachedTrack In Tracks.Values
            If cachedTrack.Name.ToLower.Contains(SearchText) Then
                Dim track As New MP3Track
                With track
                    Dim album As album = Albums.Item(cachedTrack.AlbumID)
                    .AlbumArtworkURL = album.ArtworkURL
                    .AlbumTitle = album.Name
                    .ArtistName = album.ArtistName
                    .AlbumYear = album.Release
                    .ID = cachedTrack.ID
                    .Number = cachedTrack.Track
                    .PlayURL = cachedTrack.PlayURL
                    .Title = cachedTrack.Name
                End With
                foundTracks.Add(track)
                If foundTracks.Count = MaxItems Then
                    Exit For
                End If
            End If
        Next

        Return foundTracks
    End Function
    ''' <summary>
    ''' Pages through the name-sorted albums, optionally limited to one artist_id. StartIndex is an
    ''' item offset, not a result-set number: matches are counted and the first StartIndex are
    ''' skipped. With StartIndex 10 and MaxItems 5, matches 11 to 15 are copied and the 16th ends
    ''' the loop. MaxItems 0 returns every match after the offset, and a filter dictionary without
    ''' artist_id throws.
    ''' </summary>
    Public Function GetAlbumsFromCache(StartIndex As Integer, ByVal MaxItems As Integer, ByVal FilterParams As Dictionary(Of String, String)) As List(Of MP3Album)
        Dim albumList As New List(Of MP3Album)

        Dim IsFilter As Boolean = False
        Dim FilterArtistID As String = Nothing
        If Not FilterParams Is Nothing Then
            IsFilter = True
            FilterArtistID = FilterParams("artist_id")
        End If

        Dim iIndex As Integer = 0
        For Each cachedAlbum In AlbumsByName
            ' An album is included when there is no filter, or when its ArtistID equals the filter
            ' value.
            If Not (IsFilter AndAlso Not (IsFilter And (cachedAlbum.ArtistID = FilterArtistID))) Then
                iIndex += 1
                If (iIndex > StartIndex) Then
                    If MaxItems <> 0 AndAlso iIndex - StartIndex > MaxItems Then
                        Exit For
                    Else
                        Dim album As New MP3Album
                        With album
                            .ArtistID = cachedAlbum.ArtistID
                            .ArtistName = cachedAlbum.ArtistName
                            .ArtworkURL = cachedAlbum.ArtworkURL
                            .Title = cachedAlbum.Name
                            .ID = cachedAlbum.ID
                        End With
                        albumList.Add(album)
                    End If
                End If
            End If
        Next

        Return albumList
    End Function
    ''' <summary>
    ''' Returns a slice of the name-sorted playlists by position, from StartIndex to
    ''' StartIndex+MaxItems-1 and clipped at the end of the list. MaxItems 0 gives an empty list and
    ''' FilterParams is ignored. Count is the length of the stored track ID list, including IDs with
    ''' no entry in Tracks.
    ''' </summary>
    Public Function GetPlaylistsFromCache(StartIndex As Integer, ByVal MaxItems As Integer, ByVal FilterParams As Dictionary(Of String, String)) As List(Of MP3Playlist)
        Dim playlistList As New List(Of MP3Playlist)

        For i As Integer = StartIndex To StartIndex + MaxItems - 1
            If (i < PlaylistsByName.Count) Then
                Dim playlist As New MP3Playlist
                Dim cachePlaylist As playlist = PlaylistsByName(i)
                playlist.ID = cachePlaylist.ID
                playlist.PlaylistTitle = cachePlaylist.Name
                playlist.Title = cachePlaylist.Name
                playlist.Count = cachePlaylist.TrackIDList.Count
                playlistList.Add(playlist)
            End If
        Next

        Return playlistList
    End Function
    ''' <summary>
    ''' Takes the same positional slice over name-sorted artists. The bound uses Artists.Count,
    ''' which equals ArtistByName's count after loading because that list is built from
    ''' Artists.Values.
    ''' </summary>
    Public Function GetArtistsFromCache(StartIndex As Integer, ByVal MaxItems As Integer, ByVal FilterParams As Dictionary(Of String, String)) As List(Of MP3Artist)
        Dim artistList As New List(Of MP3Artist)

        For i As Integer = StartIndex To StartIndex + MaxItems - 1
            If (i < Artists.Count) Then
                Dim artist As New MP3Artist
                Dim cacheArtist As artist = ArtistByName(i)
                artist.ID = cacheArtist.ID
                artist.Name = cacheArtist.Name
                artistList.Add(artist)
            End If
        Next

        Return artistList
    End Function
    ''' <summary>
    ''' Uses the same offset and MaxItems paging as GetAlbumsFromCache, over tracks filtered by
    ''' album_id. With no filter dictionary, every cached track is a match.
    ''' </summary>
    Public Function GetAlbumTracksFromCache(StartIndex As Integer, ByVal MaxItems As Integer, ByVal FilterParams As Dictionary(Of String, String)) As List(Of MP3Track)
        Dim trackList As New List(Of MP3Track)

        Dim IsFilter As Boolean = False
        Dim filterAlbumID As String = Nothing
        If Not FilterParams Is Nothing Then
            IsFilter = True
            filterAlbumID = FilterParams("album_id")
        End If

        Dim iIndex As Integer = 0
        ' SortedList enumerates by key, so tracks come in track-ID string order, "10" before "9",
        ' rather than in track-number order.
        For Each cachedTrack In Tracks.Values
            If Not (IsFilter AndAlso Not (IsFilter And (cachedTrack.AlbumID = filterAlbumID))) Then
                iIndex += 1
                If (iIndex > StartIndex) Then
                    If MaxItems <> 0 AndAlso iIndex - StartIndex > MaxItems Then
                        Exit For
                    Else
                        Dim track As New MP3Track
                        With track
                            Dim album As album = Albums.Item(cachedTrack.AlbumID)
                            .AlbumArtworkURL = album.ArtworkURL
                            .AlbumTitle = album.Name
                            .ArtistName = album.ArtistName
                            .AlbumYear = album.Release
                            .ID = cachedTrack.ID
                            .Number = cachedTrack.Track
                            .PlayURL = cachedTrack.PlayURL
                            .Title = cachedTrack.Name
                        End With
                        trackList.Add(track)
                    End If
                End If
            End If
        Next

        Return trackList
    End Function
    ''' <summary>
    ''' Returns a positional slice of one playlist's track IDs; MaxItems 0 means the whole playlist.
    ''' IDs absent from Tracks are skipped, so the result can be shorter than the slice. A missing
    ''' playlist_id key or an unknown playlist is swallowed and yields an empty list.
    ''' </summary>
    Public Function GetPlaylistTracksFromCache(StartIndex As Integer, ByVal MaxItems As Integer, ByVal FilterParams As Dictionary(Of String, String)) As List(Of MP3Track)
        Dim trackList As New List(Of MP3Track)

        Try
            'Get the playlist
            Dim pl As playlist = Playlists(FilterParams("playlist_id"))
            If MaxItems = 0 Then
                MaxItems = pl.TrackIDList.Count
            End If

            For i As Integer = StartIndex To StartIndex + MaxItems - 1
                If (i < pl.TrackIDList.Count) Then
                    If Tracks.ContainsKey(pl.TrackIDList.Item(i)) Then
                        Dim trk As trk = Tracks.Item(pl.TrackIDList.Item(i))
                        Dim track As New MP3Track
                        With track
                            Dim album As album = Albums.Item(trk.AlbumID)
                            .AlbumArtworkURL = album.ArtworkURL
                            .AlbumTitle = album.Name
                            .ArtistName = album.ArtistName
                            .AlbumYear = album.Release
                            .ID = trk.ID
                            .Number = trk.Track
                            .PlayURL = trk.PlayURL
                            .Title = trk.Name
                        End With
                        trackList.Add(track)
                    End If
                End If
            Next
        Catch ex As Exception
        End Try

        Return trackList
    End Function
    ''' <summary>
    ''' Dispatches on the first filter key: album_id and playlist_id go to their own readers, and
    ''' every other case goes to the album-track reader, which with no filter returns all tracks.
    ''' </summary>
    Public Function GetTracksFromCache(StartIndex As Integer, ByVal MaxItems As Integer, ByVal FilterParams As Dictionary(Of String, String)) As List(Of MP3Track)
        Dim albumList As New List(Of MP3Album)

        Dim IsFilter As Boolean = False
        Dim FilterAlbumID As String = Nothing

        If Not FilterParams Is Nothing Then
            Select Case FilterParams.Keys(0)
                Case "album_id"
                    Return GetAlbumTracksFromCache(StartIndex, MaxItems, FilterParams)
                Case "playlist_id"
                    Return GetPlaylistTracksFromCache(StartIndex, MaxItems, FilterParams)
            End Select
        End If
        'Default is to return all the tracks in the system
        Return GetAlbumTracksFromCache(StartIndex, MaxItems, FilterParams)
    End Function

    ''' <summary>
    ''' Holds the ID and Name shared by the cache rows below, which lets one comparer sort albums,
    ''' artists and playlists.
    ''' </summary>
    Private Class TrackAlbumArtistPlaylistBase
        Public ID As String
        Public Name As String
    End Class

    ''' <summary>
    ''' One cached song. Its IDs link it to rows in Albums and Artists.
    ''' </summary>
    Private Class trk
        Inherits TrackAlbumArtistPlaylistBase
        Public PlayURL As String
        Public AlbumID As String
        Public ArtistID As String
        Public Track As Integer
    End Class

    ''' <summary>
    ''' Built from the first song seen with its AlbumID. ArtworkURL is filled later, from AlbumCover
    ''' elements.
    ''' </summary>
    Private Class album
        Inherits TrackAlbumArtistPlaylistBase
        Public ArtworkURL As String
        Public ArtistID As String
        Public ArtistName As String
        Public Release As String
    End Class

    Private Class artist
        Inherits TrackAlbumArtistPlaylistBase
    End Class

    ''' <summary>
    ''' TrackIDList keeps the order of the Track elements in the cache file.
    ''' </summary>
    Private Class playlist
        Inherits TrackAlbumArtistPlaylistBase
        Public TrackIDList As List(Of String)
    End Class

    Private Class SortByNameAndID
        Implements IComparer(Of TrackAlbumArtistPlaylistBase)

        Public Function Compare(ByVal x As TrackAlbumArtistPlaylistBase, ByVal y As TrackAlbumArtistPlaylistBase) As Integer Implements Collections.Generic.IComparer(Of TrackAlbumArtistPlaylistBase).Compare
            ' Names and IDs are joined and compared as one string, so entries with equal names are
            ' told apart by ID. Example: "Abba"+"12" gives "Abba12", which sorts before "Abba7"
            ' because the comparison goes character by character, not numerically.
            Return String.Compare(x.Name & x.ID, y.Name & y.ID)
        End Function
    End Class

    ''' <summary>
    ''' Holds the LastUpdated value read from the cache file. It starts at 0, so when no file exists
    ''' any positive locker timestamp counts as stale.
    ''' </summary>
    Private CacheFileLastUpdated As Double = 0
    ''' <summary>
    ''' These tables are keyed by service ID, and SortedList enumerates them in key order. Only
    ''' CreateOrLoadMP3tunesCache fills them.
    ''' </summary>
    Private Tracks As New SortedList(Of String, trk)
    Private Albums As New SortedList(Of String, album)
    Private Artists As New SortedList(Of String, artist)
    Private Playlists As New SortedList(Of String, playlist)

    Private Shared _CollectionList As New SortedDictionary(Of String, String)
    ''' <summary>
    ''' Holds the first constructed instance, set in the constructor. Shared members reach instance
    ''' state through it.
    ''' </summary>
    Private Shared _Me As MSMP3Tunes = Nothing
    ' MP3Tunes.login fields
    Private Shared _MP3Login As MP3TunesLogin = Nothing
    ''' <summary>
    ''' This is the page size for track listings only. ConfigChangedHandler overwrites it from
    ''' config.
    ''' </summary>
    Private Shared _MaxItemsPerQuery As Integer = 50 'Default to reasonable size

    ''' <summary>
    ''' These lists are sorted with SortByNameAndID. They stay Nothing until the cache is loaded, so
    ''' the FromCache methods that read them need the loader to have run first.
    ''' </summary>
    Private AlbumsByName As List(Of album)
    Private ArtistByName As List(Of artist)
    Private PlaylistsByName As List(Of playlist)

    ''' <summary>
    ''' Reads LastUpdated from an existing file, rebuilds the file through BuildCacheFile and
    ''' reloads it when IsCacheFileStale says so, and then fills the tables and name-sorted lists.
    ''' Returns True once a document has been processed. Returns False when there was no file and no
    ''' rebuild, or when any step threw, in which case the tables may be partly filled.
    ''' </summary>
    Private Function CreateOrLoadMP3tunesCache(ByVal Path As String) As Boolean
        Try
            Dim xdoc As XDocument = Nothing
            If System.IO.File.Exists(Path) Then
                xdoc = XDocument.Load(Path)
                ' An XDocument has a single root, so this loop runs at most once.
                For Each xelem In xdoc.Elements("Library")
                    CacheFileLastUpdated = CDbl(xelem.@LastUpdated)
                Next
            End If

            If IsCacheFileStale() Then
                BuildCacheFile(Path)
                xdoc = XDocument.Load(Path)
            End If

            If Not xdoc Is Nothing Then
                ' Each song adds one track row, and creates album and artist rows the first time
                ' their IDs appear. A repeated song ID makes SortedList.Add throw, which ends the
                ' load with False.
                For Each song In xdoc.Descendants("Song")
                    Dim track As New trk
                    track.ID = song.@ID
                    track.Name = song.@Title
                    track.PlayURL = song.@PlayURL
                    track.AlbumID = song.@AlbumID
                    track.ArtistID = song.@ArtistID
                    track.Track = CInt(song.@Track)
                    Tracks.Add(track.ID, track)
                    If Not Albums.ContainsKey(track.AlbumID) Then
                        Dim album As New album
                        album.ID = track.AlbumID
                        album.ArtistID = track.ArtistID
                        album.Name = song.@Album
                        album.ArtistName = song.@Artists
                        album.Release = song.@Released
                        Albums.Add(track.AlbumID, album)
                    End If
                    If Not Artists.ContainsKey(track.ArtistID) Then
                        Dim artist As New artist
                        artist.Name = song.@Artists
                        artist.ID = track.ArtistID
                        Artists.Add(track.ArtistID, artist)
                    End If
                Next

                For Each playlist In xdoc.Descendants("Playlist")
                    Dim p As New playlist

                    p.ID = playlist.@ID
                    p.Name = playlist.@Name
                    p.TrackIDList = New List(Of String)

                    For Each track In playlist.Elements("Track")
                        p.TrackIDList.Add(track.@ID)
                    Next
                    ' Playlists are keyed by ID, and a repeated ID throws just as a repeated song
                    ' does.
                    Playlists.Add(playlist.@ID, p)
                Next

                ' Covers are attached only to albums already created from songs. Covers for other
                ' album IDs are ignored.
                For Each cover In xdoc.Descendants("AlbumCover")
                    If Albums.ContainsKey(cover.@AlbumID) Then
                        Albums(cover.@AlbumID).ArtworkURL = cover.@Path
                    End If
                Next

                ' These lists are ordered by name, then by ID.
                Dim nameSorter As New SortByNameAndID
                AlbumsByName = Albums.Values.ToList
                AlbumsByName.Sort(AddressOf nameSorter.Compare)

                ArtistByName = Artists.Values.ToList
                ArtistByName.Sort(AddressOf nameSorter.Compare)

                PlaylistsByName = Playlists.Values.ToList
                PlaylistsByName.Sort(AddressOf nameSorter.Compare)

                Return True
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Compares the service's locker timestamp with the one recorded in the cache file. Any
    ''' failure, including having no login, returns False, so whatever cache is already present is
    ''' used.
    ''' </summary>
    Public Function IsCacheFileStale() As Boolean
        Try
            Dim mp3i As New MP3TunesLastUpdate(_MP3Login)
            If mp3i.LockerTimestamp > CacheFileLastUpdated Then
                Return True
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Downloads the whole locker and writes a "Library" XML document with Songs, Playlists holding
    ''' track ID lists, and AlbumCovers. The root's LastUpdated attribute records the locker
    ''' timestamp that IsCacheFileStale compares against. Progress is reported from 0 to 100, and an
    ''' exception abandons the build before Save, so no file is written.
    ''' </summary>
    Private Sub BuildCacheFile(ByVal Path As String)
        Try
            Dim collectedalbums As New List(Of String)
            Dim dicTracksParams As New Dictionary(Of String, String)

            NotifyAppStatus.Update("Building MP3tunes cache", 0)

            Dim lastUpdate As New MP3TunesLastUpdate(_MP3Login)

            Dim xdoc As New XDocument()
            Dim xlibrary As New XElement("Library")
            xlibrary.Add(New XAttribute("ID", "Something here"))
            xlibrary.Add(New XAttribute("Type", ServiceType))
            ' CreateOrLoadMP3tunesCache reads this attribute back into CacheFileLastUpdated.
            xlibrary.Add(New XAttribute("LastUpdated", lastUpdate.LockerTimestamp))
            xlibrary.Add(New XAttribute("Name", _MP3Login.Username))
            xdoc.Add(xlibrary)

            'Top level for MP3tunes
            'Songs
            Dim xSongs As New XElement("Songs")
            xlibrary.Add(xSongs)
            NotifyAppStatus.Update("Building MP3tunes cache", 10)
            Dim moreSongs As Boolean = False
            Dim nextResultSet As Integer = 0
            Dim trackList As List(Of MP3Track)
            ' Fetches pages of 100 until a short page arrives, so moreSongs being True means the
            ' last page has been seen. 250 tracks take three requests (100, 100, 50); exactly 200
            ' take three requests, the last one returning nothing.
            Do
                trackList = MP3Track.GetTracks(_MP3Login, nextResultSet, 100, Nothing)
                If trackList.Count < 100 Then
                    moreSongs = True
                End If
                nextResultSet += 1
                For Each track In trackList
                    Dim trackElem As New XElement("Song")
                    AddXAttribute(trackElem, "AlbumID", track.AlbumID)
                    AddXAttribute(trackElem, "Album", track.AlbumTitle)
                    AddXAttribute(trackElem, "Released", track.AlbumYear)
                    AddXAttribute(trackElem, "ArtistID", track.ArtistID)
                    AddXAttribute(trackElem, "Artists", track.ArtistName)
                    AddXAttribute(trackElem, "DownloadURL", track.DownloadURL)
                    AddXAttribute(trackElem, "Filename", track.FileName)
                    AddXAttribute(trackElem, "Size", track.FileSize)
                    AddXAttribute(trackElem, "ID", track.ID)
                    AddXAttribute(trackElem, "Track", track.Number)
                    If Not track.PlayURL Is Nothing Then
                        ' Only the part of the URL before "?" is stored, so query arguments such
                        ' as the session ID are not kept in the file.
                        AddXAttribute(trackElem, "PlayURL", track.PlayURL.Substring(0, track.PlayURL.IndexOf("?")))
                    End If
                    AddXAttribute(trackElem, "Title", track.Title)
                    xSongs.Add(trackElem)

                    ' Records which album IDs have songs, so the cover pass below only writes
                    ' covers for those albums.
                    If Not collectedalbums.Contains(track.AlbumID) Then
                        collectedalbums.Add(track.AlbumID)
                    End If
                Next
            Loop While Not moreSongs

            NotifyAppStatus.Update("Building MP3tunes cache", 50)

            'Playlists
            Dim xElPlaylists As New XElement("Playlists")
            xlibrary.Add(xElPlaylists)
            Dim moreSets As Boolean = False
            Dim nRS As Integer = 0
            Dim playlistList As List(Of MP3Playlist)
            Do
                playlistList = MP3Playlist.GetPlaylists(_MP3Login, nRS, 100, Nothing)
                If playlistList.Count < 100 Then
                    moreSets = True
                End If
                nRS += 1
                For Each playlist In playlistList
                    Dim rootCover As New XElement("Playlist")
                    AddXAttribute(rootCover, "ID", playlist.ID)
                    AddXAttribute(rootCover, "Name", playlist.Title)
                    AddXAttribute(rootCover, "Filename", playlist.Filename)
                    xElPlaylists.Add(rootCover)
                    Globals.Log("MP3tunes: Downloading Playlist information for " & playlist.Title)
                    Dim ParamsforTrack As New Dictionary(Of String, String)
                    ParamsforTrack.Add("playlist_id", playlist.ID)
                    ' The song paging flags are reset for each playlist so its tracks are fetched
                    ' from result set 0 again.
                    moreSongs = False
                    nextResultSet = 0
                    Do
                        trackList = MP3Track.GetTracks(_MP3Login, nextResultSet, 100, ParamsforTrack)
                        If trackList.Count < 100 Then
                            moreSongs = True
                        End If
                        nextResultSet += 1
                        For Each track In trackList
                            Dim trackElem As New XElement("Track")
                            AddXAttribute(trackElem, "ID", track.ID)
                            rootCover.Add(trackElem)
                        Next
                    Loop While Not moreSongs
                Next
            Loop While Not moreSets


            Dim xAlbumCovers As New XElement("AlbumCovers")
            xlibrary.Add(xAlbumCovers)
            NotifyAppStatus.Update("Building MP3tunes cache", 80)
            'Fetch all the Album Covers for the collected Album ID's
            Dim moreAlbums As Boolean = True
            nextResultSet = 0
            ' Album paging uses the opposite flag sense: moreAlbums starts True and is cleared by
            ' the first page shorter than 100.
            Do
                Dim albumList As List(Of MP3Album) = Nothing
                albumList = MP3Album.GetAlbums(_MP3Login, nextResultSet, 100, Nothing)
                For Each album In albumList
                    If Not album.ArtworkURL Is Nothing Then
                        ' A cover is written only when the album has artwork and at least one of
                        ' its songs was collected above.
                        If collectedalbums.Contains(album.ID) Then
                            Dim albumCovers As New XElement("AlbumCover")
                            AddXAttribute(albumCovers, "AlbumID", album.ID)
                            AddXAttribute(albumCovers, "Path", album.ArtworkURL)
                            xAlbumCovers.Add(albumCovers)
                        End If
                    End If
                Next
                nextResultSet += 1
                If albumList.Count < 100 Then
                    moreAlbums = False
                End If
            Loop While moreAlbums

            NotifyAppStatus.Update("Building MP3tunes cache", 90)

            xdoc.Save(Path)

            NotifyAppStatus.Update("Building MP3tunes cache", 100)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Skips attributes whose value or key is Nothing, so missing string fields leave no attribute
    ''' at all, while value-type fields such as Number are always written.
    ''' </summary>
    Private Sub AddXAttribute(Elem As XElement, AttrKey As String, AttrValue As Object)
        If Not AttrValue Is Nothing AndAlso Not AttrKey Is Nothing Then
            Elem.Add(New XAttribute(AttrKey, AttrValue))
        End If
    End Sub

#End Region

End Class
