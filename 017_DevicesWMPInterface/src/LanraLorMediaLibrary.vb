' Loads tracks and playlists from XML library files in the sync folder's Library subfolder and
' serves them through the MediaLibraryBase overrides. BuildMediaLibrary scans every .xml file
' there, while BuildMediaLibraryByPath reads one named file. Both clear the shared track and
' playlist stores, create a new playlist collection, parse with processXmlLibraryFile, load album
' art with ProcessXmlArtworkFile and then call CreateMediaLibrary. RefreshMediaLibrary repeats the
' single-file build once BuildMediaLibraryByPath has set a path, because BuildMediaLibrary never
' clears _XmlFilePath; otherwise it repeats the folder scan. The per-item properties cast their
' argument to LanraLorTrack and read one field from it.
Imports System.Xml
Imports System.Xml.XPath
Imports System.IO
Imports ApplicationGlobals
Imports Devices.WMPInterface.MediaLibrary

''' <summary>
''' Read media library information from lanralor xml files
''' </summary>
Public Class LanraLorMediaLibrary
    Inherits MediaLibraryBase

    ''' <summary>
    ''' Tracks in load order. GetMediaObject(Integer) indexes into this list and MediaItemCount
    ''' counts it.
    ''' </summary>
    Private _Tracks As New ArrayList
    ''' <summary>
    ''' Keyed by raw Location. A song whose location is already present is skipped, even when it
    ''' comes from another file during a folder scan.
    ''' </summary>
    Private _TracksByLocation As New SortedList
    ''' <summary>
    ''' Keyed by track ID. Playlist entries resolve through this list, so they can only refer to
    ''' songs parsed earlier, either in the same file or in a file processed before it.
    ''' </summary>
    Private _TracksByID As New SortedList
    Private _Playlists As New ArrayList
    ''' <summary>
    ''' The library type filter, remembered for RefreshMediaLibrary. It is compared without regard
    ''' to case against each file's root Type attribute.
    ''' </summary>
    Private _ByType As String = "iTunes"
    ''' <summary>
    ''' Recreated on every build and returned by PlaylistCollection. It stays Nothing until the
    ''' first build runs.
    ''' </summary>
    Private _PlaylistCollection As LanraLorPlaylistCollection

    ' the path to the XML file to load, if set only this file is loaded
    Private _XmlFilePath As String = Nothing

    ''' <summary>
    ''' Default Constructor
    ''' </summary>
    Public Sub New()
    End Sub

    Default Public Overrides ReadOnly Property Album(ByVal MediaObj As Object) As String
        Get
            ' MediaObj must be a LanraLorTrack, such as one returned by GetMediaObject. Any
            ' other object makes the cast throw.
            Return CType(MediaObj, LanraLorTrack).Album
        End Get
    End Property

    Public Overrides ReadOnly Property ArtworkID(ByVal MediaObj As Object) As String
        Get
            ' The album ID goes through the same MapNameToUniqueID call that ProcessXmlArtworkFile
            ' uses as the cache key, so this ID matches the art stored for the album.
            Return MapNameToUniqueID(AlbumID(MediaObj))
        End Get
    End Property

    Public Overrides ReadOnly Property AlbumID(ByVal MediaObj As Object) As String
        Get
            Return CType(MediaObj, LanraLorTrack).AlbumID
        End Get
    End Property

    Public Overrides ReadOnly Property Artists(ByVal MediaObj As Object) As String
        Get
            Return CType(MediaObj, LanraLorTrack).Artists
        End Get
    End Property

    ''' <summary>
    ''' Returns a list of libraries that are available, optionally filtered by XmlLibType.
    ''' </summary>
    ''' <param name="FilterByType">Return only libraries of a particular type, ie: WMP or iTunes</param>
    ''' <returns>ArrayList of LanraLorMediaLibraryInfo objects</returns>
    Public Shared Function GetLibraryCollection(ByVal FilterByType As String) As ArrayList
        ' Returns an empty list, not Nothing, when the sync folder is unset or has no Library
        ' subfolder.
        Dim libraryList As New ArrayList
        If LanraLorSyncFolder IsNot Nothing _
            AndAlso Directory.Exists(LanraLorSyncFolder & "\Library") Then
            Dim libname As LanraLorMediaLibraryInfo
            For Each libfile As String In Directory.GetFiles(LanraLorSyncFolder & "\Library")
                ' The extension check ignores case, so "Main.XML" is included.
                If libfile.EndsWith(".xml", StringComparison.CurrentCultureIgnoreCase) Then
                    ' Returns Nothing only when loading the file throws. Any XML file that loads
                    ' yields an info object.
                    libname = getXmlLibraryInfo(libfile)
                    If libname IsNot Nothing Then
                        ' With a filter, a file is kept only if its Type matches ignoring case, so
                        ' files with no Type are dropped. Without a filter, every readable file is
                        ' kept.
                        If FilterByType IsNot Nothing Then
                            If libname.Type IsNot Nothing Then
                                If String.Compare(libname.Type, FilterByType, True) = 0 Then
                                    libraryList.Add(libname)
                                End If
                            End If
                        Else
                            libraryList.Add(libname)
                        End If
                    End If
                End If
            Next
        End If
        Return libraryList
    End Function

    ''' <summary>
    ''' Extracts Library ID, Name, Type and version from Xml Library file.
    ''' Returns nothing if the file is not a valid Library file.
    ''' </summary>
    ''' <param name="XmlFile">Path to an xml file returned from GetLibraryCollection</param>
    ''' <returns>LanraLorMediaLibraryInfo object if succesful or nothing</returns>
    Private Shared Function getXmlLibraryInfo(ByVal XmlFile As String) As LanraLorMediaLibraryInfo
        Try
            Dim libfile As New XmlDocument
            ' Clearing the resolver stops Load from fetching external DTDs or entities that a file
            ' refers to.
            libfile.XmlResolver = Nothing
            Dim libinfo As New LanraLorMediaLibraryInfo
            libfile.Load(XmlFile)
            ' The root element of the file must be the library element. A file that fails to
            ' load makes the catch return Nothing, so the file is skipped.
            Dim rootnode As XmlElement = libfile.DocumentElement
            If rootnode IsNot Nothing Then
                For Each att As XmlAttribute In rootnode.Attributes
                    ' Attribute names are lowercased before matching, so "ID", "Id" and "id" all
                    ' fill ID. Other attributes are ignored.
                    Select Case att.Name.ToLower
                        Case "id"
                            libinfo.ID = att.Value

                        Case "name"
                            libinfo.Name = att.Value

                        Case "type"
                            libinfo.Type = att.Value

                        Case "version"
                            libinfo.Version = att.Value

                    End Select
                Next
            End If
            ' Path is set even when the root has none of the four attributes, leaving those fields
            ' Nothing.
            libinfo.Path = XmlFile
            Return libinfo
        Catch ex As Exception
            glbAppTracer.TraceEvent(TraceEventType.Warning, 400, _
                "Error getting Library info from xml file: " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Build a library from the specified path and filtered by type
    ''' </summary>
    ''' <param name="XmlFilePath">Path to the specific library xml file</param>
    ''' <param name="XmlLibType">Library type, ie: iTunes or WMP</param>
    Public Sub BuildMediaLibraryByPath(ByVal XmlFilePath As String, ByVal XmlLibType As String)
        ' Stored before parsing so that RefreshMediaLibrary later repeats this single-file build
        ' with the same type.
        _ByType = XmlLibType
        _XmlFilePath = XmlFilePath

        ' All four stores must be emptied first. Otherwise, songs from a previous load would make
        ' every location look like a duplicate and every ID Add throw.
        _Tracks.Clear()
        _TracksByID.Clear()
        _TracksByLocation.Clear()
        _Playlists.Clear()

        ' Created after the clear and before parsing, because processXmlLibraryFile adds each
        ' playlist through this collection.
        _PlaylistCollection = New LanraLorPlaylistCollection(_Playlists)

        processXmlLibraryFile(XmlFilePath, XmlLibType)
        ' Art always comes from the shared Artwork\Artwork.xml, whichever library file was read.
        ' It runs here even when the folder is missing, since the method checks for the file
        ' itself.
        ProcessXmlArtworkFile()
        ' Passed the iTunes value whatever XmlLibType is, matching the Type property.
        CreateMediaLibrary(Remote.MediaItemTypeEnum.iTunes)
    End Sub

    ''' <summary>
    ''' Refresh the media library
    ''' </summary>
    ''' <remarks>We need to call BuildByPath if the path has been set, otherwise use the other build</remarks>
    Public Overrides Sub RefreshMediaLibrary()
        ' Nothing or an empty path means no single-file build has happened, so the folder scan
        ' runs with the remembered type.
        If String.IsNullOrEmpty(_XmlFilePath) Then

            BuildMediaLibrary(_ByType)

        Else

            BuildMediaLibraryByPath(_XmlFilePath, _ByType)

        End If
    End Sub

    ''' <summary>
    ''' Iterate over all xml files in the sync library folder
    ''' </summary>
    ''' <param name="p1">XmlLibType (iTunes/WMP)</param>
    Public Overrides Sub BuildMediaLibrary(Optional ByVal p1 As Object = Nothing)

        Dim XmlLibraryFile As String
        ' Used when p1 is Nothing. Otherwise p1 is converted with CStr, so any value CStr accepts
        ' becomes the filter.
        Dim XmlLibType As String = "iTunes"

        _Tracks.Clear()
        _TracksByID.Clear()
        _TracksByLocation.Clear()
        _Playlists.Clear()

        If p1 IsNot Nothing Then
            XmlLibType = CStr(p1)
        End If
        _ByType = XmlLibType

        _PlaylistCollection = New LanraLorPlaylistCollection(_Playlists)

        ' With no sync folder or Library subfolder, no files or art are read. CreateMediaLibrary
        ' still runs below on the emptied stores.
        If LanraLorSyncFolder IsNot Nothing Then
            If Directory.Exists(LanraLorSyncFolder & "\Library") Then
                For Each XmlLibraryFile In Directory.GetFiles(LanraLorSyncFolder & "\Library")
                    If XmlLibraryFile.EndsWith(".xml", StringComparison.CurrentCultureIgnoreCase) Then
                        ' Files are parsed in the order GetFiles returns them and share the
                        ' stores. The first file to supply a location wins, and later playlists
                        ' can use earlier files' tracks.
                        processXmlLibraryFile(XmlLibraryFile, XmlLibType)
                    End If
                Next

                ProcessXmlArtworkFile()
            End If
        End If
        CreateMediaLibrary(Remote.MediaItemTypeEnum.iTunes)
    End Sub

    Public Sub ProcessXmlArtworkFile()
        ' Any failure to open or parse Artwork.xml is swallowed by the outer catch without a
        ' trace, so the build continues with no new art.
        Try
            Dim XmlArt As New XmlDocument
            XmlArt.XmlResolver = Nothing
            Dim albid As String = ""
            Dim artpath As String = Nothing
            If LanraLorSyncFolder IsNot Nothing Then
                artpath = LanraLorSyncFolder & "\Artwork\Artwork.xml"
                If IO.File.Exists(artpath) Then
                    XmlArt.Load(artpath)
                    Dim rootnode As XmlElement = XmlArt.DocumentElement
                    If rootnode IsNot Nothing Then
                        ' Only the root's first child is read, and its children are taken as the
                        ' image entries.
                        Dim albumnode As XmlElement = rootnode.FirstChild
                        If albumnode IsNot Nothing Then

                            Dim imageNode As XmlElement
                            Dim albumid As String
                            Dim fpath As String
                            Dim imagedata As Byte()
                            Dim img As System.Drawing.Image
                            Dim imgstream As System.IO.MemoryStream

                            For Each imageNode In albumnode.ChildNodes
                                Try
                                    ' A missing AlbumID or Path attribute gives Nothing, so .Value
                                    ' throws. The inner catch then skips only that entry.
                                    albumid = imageNode.Attributes("AlbumID").Value
                                    fpath = imageNode.Attributes("Path").Value
                                    ' Images already cached under the mapped album ID are not
                                    ' reread, so repeated builds don't reload the same files.
                                    If Artwork.Cache.isArtworkInCache(MapNameToUniqueID(albumid)) = ArtworkCacheStatus.NotAvailable Then
                                        imagedata = GetImageFromFile(fpath)
                                        If imagedata IsNot Nothing Then
                                            imgstream = New  _
                                                IO.MemoryStream(imagedata)
                                            ' The image is decoded only to read its height and
                                            ' width for the cache entry. The raw file bytes are
                                            ' what get stored, tagged JPEG whatever the file
                                            ' holds.
                                            img = System.Drawing.Image.FromStream(imgstream)
                                            Artwork.Cache.AddArtworkToCache(MapNameToUniqueID(albumid), imagedata, ArtworkSourceEnum.FromiTunes, ArtworkTypeEnum.JPEG, img.Height, img.Width, False)
                                            img.Dispose()
                                            ' The stream is closed only after the image is
                                            ' disposed, because an image created by
                                            ' Image.FromStream needs its stream open for its whole
                                            ' lifetime.
                                            imgstream.Close()
                                        End If
                                    End If
                                Catch ex As Exception
                                    ' Just incase an artwork entry fails, trap it so that processing continues
                                End Try
                            Next

                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads a whole file into memory. It returns Nothing on any IO error, after writing the
    ''' message to the debug output.
    ''' </summary>
    Private Function GetImageFromFile(ByVal path As String) As Byte()
        Try
            Dim fs As New System.IO.FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read)
            If fs IsNot Nothing Then
                ' b(n - 1) declares n elements, so a 2048-byte file gives indices 0 to 2047. A
                ' zero-length file gives b(-1), an empty array, which is returned rather than
                ' Nothing, so the caller's Image.FromStream throws and the entry is skipped.
                Dim b(CInt(fs.Length - 1)) As Byte
                fs.Read(b, 0, CInt(fs.Length))
                fs.Close()
                Return b
            End If
        Catch ex As Exception
            ' file IO error has happened
            Debug.WriteLine("GetAlbumCoverArt: " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Adds one file's songs and playlists to the shared stores. The whole file is ignored unless
    ''' its root Type attribute matches byType without regard to case.
    ''' </summary>
    Public Sub processXmlLibraryFile(ByVal xmlfile As String, ByVal byType As String)
        'Parses the specified xml file for type & name
        'Extracts songs & playlists from the file
        Try
            Dim libfile As New XmlDocument
            libfile.XmlResolver = Nothing
            ' Stays "" when the root has no Name attribute, and that value is stamped on every
            ' playlist from this file.
            Dim libname As String = ""
            libfile.Load(xmlfile)
            Dim rootnode As XmlElement = libfile.DocumentElement
            If rootnode IsNot Nothing Then
                If rootnode.Attributes("Type") IsNot Nothing Then
                    If String.Compare(rootnode.Attributes("Type").Value, byType, True) = 0 Then
                        If rootnode.Attributes("Name") IsNot Nothing Then
                            libname = rootnode.Attributes("Name").Value
                        End If

                        ' Children are matched by lowercased local name. A songs element must come
                        ' before a playlists element, because playlist entries look up only tracks
                        ' that are already in _TracksByID.
                        For Each node As XmlElement In rootnode.ChildNodes
                            Select Case node.LocalName.ToLower
                                Case "songs"
                                    For Each song As XmlElement In node.ChildNodes

                                        Dim tr As New LanraLorTrack
                                        With tr

                                            For Each songAttrib As XmlAttribute In song.Attributes

                                                ' Attribute names are lowercased, and "genres" fills
                                                ' Genre. Attributes not listed leave their field
                                                ' unset.
                                                Select Case songAttrib.Name.ToLower

                                                    Case "album"
                                                        .Album = songAttrib.Value

                                                    Case "albumid"
                                                        .AlbumID = songAttrib.Value

                                                    Case "artists"
                                                        .Artists = songAttrib.Value

                                                    Case "composers"
                                                        .Composers = songAttrib.Value

                                                    Case "conductors"
                                                        .Conductors = songAttrib.Value

                                                    Case "drmprotected"
                                                        ' A value that CBool can't convert throws. Only
                                                        ' duration has its own catch, so the outer catch
                                                        ' ends the parse of the rest of this file.
                                                        .DRMProtected = CBool(songAttrib.Value)

                                                    Case "duration"
                                                        Try
                                                            If String.IsNullOrEmpty(songAttrib.Value) Then
                                                                .Duration = 0
                                                            Else
                                                                ' Milliseconds become seconds: "215000" gives 215. A
                                                                ' value that CDbl rejects leaves Duration at its
                                                                ' default through the local catch.
                                                                .Duration = CDbl(songAttrib.Value) / 1000
                                                            End If
                                                        Catch ex As Exception
                                                            ' trap silently - sometimes a value is not provided in Xml file
                                                        End Try

                                                    Case "genres"
                                                        .Genre = songAttrib.Value

                                                    Case "id"
                                                        .ID = songAttrib.Value

                                                    Case "location"
                                                        .Location = songAttrib.Value

                                                    Case "released"
                                                        .Released = songAttrib.Value

                                                    Case "title"
                                                        .Title = songAttrib.Value

                                                    Case "track"
                                                        .Track = songAttrib.Value

                                                End Select

                                            Next
                                            ' A song with no Location is dropped. For two songs
                                            ' with the same Location, only the first is kept.
                                            If Not String.IsNullOrEmpty(.Location) Then
                                                If Not _TracksByLocation.Contains(.Location) Then
                                                    ' Empty fields get display text. Released and Track
                                                    ' become "" so they are never Nothing.
                                                    If String.IsNullOrEmpty(tr.Album) Then tr.Album = "Album information not available"
                                                    If String.IsNullOrEmpty(tr.Artists) Then tr.Artists = "Artist information not available"
                                                    If String.IsNullOrEmpty(tr.Composers) Then tr.Composers = "Composer information not available"
                                                    If String.IsNullOrEmpty(tr.Conductors) Then tr.Conductors = "Conductor information not available"
                                                    If String.IsNullOrEmpty(tr.Genre) Then tr.Genre = "Other"
                                                    If String.IsNullOrEmpty(tr.Released) Then tr.Released = ""
                                                    If String.IsNullOrEmpty(tr.Title) Then tr.Title = "Song name not available"
                                                    If String.IsNullOrEmpty(tr.Track) Then tr.Track = ""
                                                    ' _TracksByID.Add runs first, and it throws on a
                                                    ' duplicate or Nothing ID. In that case the track
                                                    ' reaches neither of the other stores, and the outer
                                                    ' catch ends the file's parse.
                                                    _TracksByID.Add(.ID, tr)
                                                    _Tracks.Add(tr)
                                                    _TracksByLocation.Add(.Location, tr)
                                                End If
                                            End If
                                        End With
                                    Next
                                Case "playlists"
                                    For Each node2 As XmlElement In node.ChildNodes
                                        ' A playlist element without a Name attribute throws here,
                                        ' which ends the parse of the rest of the file.
                                        Dim playname As String = node2.Attributes("Name").Value
                                        Dim playlist1 As New LanraLorPlaylist(playname)
                                        playlist1.LibraryName = libname
                                        For Each subnode As XmlElement In node2.ChildNodes
                                            ' Entries with no ID, or with an ID that isn't loaded,
                                            ' are skipped silently. An ID listed twice adds the
                                            ' track twice.
                                            If subnode.Attributes("ID") IsNot Nothing Then
                                                If _TracksByID.Contains(subnode.Attributes("ID").Value) Then
                                                    playlist1.Tracks.Add(_TracksByID(subnode.Attributes("ID").Value))

                                                End If

                                            End If
                                        Next
                                        ' Added even when none of its entries resolved, so empty
                                        ' playlists appear.
                                        _PlaylistCollection.GetMyPlaylists.Add(playlist1)
                                    Next
                            End Select
                        Next
                    End If
                End If

            End If
        Catch ex As Exception
            ' Logged as a warning with event ID 400. Songs and playlists added before the failure
            ' stay in the stores.
            glbAppTracer.TraceEvent(TraceEventType.Warning, 400, _
            "Error parsing xml file: " & ex.Message)
        End Try

    End Sub

    Public Overrides ReadOnly Property Composers(ByVal MediaObj As Object) As String
        Get
            Return CType(MediaObj, LanraLorTrack).Composers
        End Get
    End Property

    Public Overrides ReadOnly Property Conductors(ByVal MediaObj As Object) As String
        Get
            Return CType(MediaObj, LanraLorTrack).Conductors
        End Get
    End Property

    Public Overrides ReadOnly Property DRMProtected(ByVal MediaObj As Object) As Boolean
        Get
            Return CType(MediaObj, LanraLorTrack).DRMProtected
        End Get
    End Property

    Public Overrides ReadOnly Property Duration(ByVal MediaObj As Object) As Double
        Get
            Return CType(MediaObj, LanraLorTrack).Duration
        End Get
    End Property

    Public Overrides ReadOnly Property Genre(ByVal MediaObj As Object) As String
        Get
            Return CType(MediaObj, LanraLorTrack).Genre
        End Get
    End Property

    Public Overrides Function GetMediaObject(ByVal Index As Integer) As Object
        ' Out-of-range indexes give Nothing. For example, with 5 tracks, Index 5 and Index -1 both
        ' return Nothing.
        If Index >= 0 And Index < _Tracks.Count Then
            Return _Tracks(Index)
        Else
            Return Nothing
        End If
    End Function

    Public Overrides Function GetMediaObject(ByVal mediaObjectID As String) As Object
        ' Scans _Tracks in load order and returns the first track whose ID compares equal, or
        ' Nothing. No track here has a Nothing ID, because _TracksByID.Add throws on a Nothing key
        ' before _Tracks.Add runs.
        For Each trk As LanraLorTrack In _Tracks
            If trk.ID.CompareTo(mediaObjectID) = 0 Then
                Return trk
            End If
        Next
        Return Nothing
    End Function

    Public Overrides ReadOnly Property ID(ByVal MediaObj As Object) As Object
        Get
            Return CType(MediaObj, LanraLorTrack).ID
        End Get
    End Property

    Public Overrides ReadOnly Property Location(ByVal MediaObj As Object) As String
        Get
            ' The stored Location is passed through ConvertMappedDriveToUNCpath on every read. The
            ' _TracksByLocation keys keep the raw path.
            Return MediaLibraryBase.ConvertMappedDriveToUNCpath(CType(MediaObj, LanraLorTrack).Location)
        End Get
    End Property

    Public Overrides ReadOnly Property MediaItemCount() As Integer
        Get
            ' Valid indexes for GetMediaObject(Integer) run from 0 to this count minus one.
            Return _Tracks.Count
        End Get
    End Property

    Public Overrides ReadOnly Property PlaylistCollection() As PlaylistCollectionBase
        Get
            ' Nothing until BuildMediaLibrary or BuildMediaLibraryByPath has run.
            Return _PlaylistCollection
        End Get
    End Property

    Public Overrides ReadOnly Property Released(ByVal MediaObj As Object) As String
        Get
            Return CType(MediaObj, LanraLorTrack).Released
        End Get
    End Property

    Public Overrides ReadOnly Property Title(ByVal MediaObj As Object) As String
        Get
            Return CType(MediaObj, LanraLorTrack).Title
        End Get
    End Property

    Public Overrides ReadOnly Property Track(ByVal MediaObj As Object) As String
        Get
            Return CType(MediaObj, LanraLorTrack).Track
        End Get
    End Property

    Public Overrides ReadOnly Property Type() As Remote.MediaItemTypeEnum
        Get
            ' Reports iTunes whatever Type attribute the loaded files carry.
            Return Remote.MediaItemTypeEnum.iTunes
        End Get
    End Property

    Public Overrides Sub SerializeAsXML(ByVal xw As Xml.XmlWriter, ByVal mItem As MediaItemTrack)

    End Sub

End Class
