Imports System.IO
Imports Remote
Imports System.Drawing
Imports System.Xml

Partial Public Class WMMediaLibrary
    Inherits MediaLibraryBase

    ''' <summary>
    ''' One player is shared by all instances, so Close on any instance closes it for every one.
    ''' </summary>
    Private Shared WithEvents _Player As WMPLib.WindowsMediaPlayer = New WMPLib.WindowsMediaPlayer
    Shared WMPVersion As Integer = 10

    Sub New()
        ' These defaults are set before the Try, so a failure below leaves folder.jpg enabled and
        ' no custom file name.
        useFolderJPG = True
        CustomJPGFilename = Nothing
        Try
            ' The registry value's default is "10,0", so a missing value still parses. Only the
            ' text before the first comma is kept, e.g. "12,0,7601" gives 12. Without a comma,
            ' WMPVersion stays 10. A non-numeric part throws, and the app settings below are then
            ' never read because they share this Try.
            Dim wmpVerStr As String = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Active Setup\Installed Components\{6BF52A52-394A-11d3-B153-00C04F79FAA6}", "Version", "10,0"), String)
            If wmpVerStr IsNot Nothing Then
                Dim commaPos As Integer = wmpVerStr.IndexOf(",")
                If commaPos <> -1 Then
                    WMPVersion = CType(wmpVerStr.Substring(0, commaPos), Integer)
                End If
            End If
            ' Get the UseFolderJPG Flag
            If System.Configuration.ConfigurationManager.AppSettings("UseFolderJPG") IsNot Nothing Then
                useFolderJPG = CType(System.Configuration.ConfigurationManager.AppSettings("UseFolderJPG"), Boolean)
            End If
            If System.Configuration.ConfigurationManager.AppSettings("CustomJPGFilename") IsNot Nothing Then
                CustomJPGFilename = System.Configuration.ConfigurationManager.AppSettings("CustomJPGFilename")
            End If
        Catch ex As Exception

        End Try


    End Sub

    Default Public Overrides ReadOnly Property Album(ByVal MediaObj As Object) As String
        Get
            ' A missing title and an empty title give the same placeholder text.
            Dim tmpAlbum As String = HelperFunctions.StripNonPrintable(CType(MediaObj, WMPLib.IWMPMedia3).getItemInfo("WM/AlbumTitle"))
            If tmpAlbum IsNot Nothing Then
                If tmpAlbum.Length = 0 Then
                    Return "Album information not available"
                Else
                    Return tmpAlbum
                End If
            Else
                Return "Album information not available"
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property Artists(ByVal MediaObj As Object) As String
        Get
            ' The album artist is preferred, with the track's Author as the fallback.
            Dim tmpArtist As String = HelperFunctions.StripNonPrintable(GetMultiValueAttribute(CType(MediaObj, WMPLib.IWMPMedia3), "WM/AlbumArtist"))
            If tmpArtist IsNot Nothing Then
                If tmpArtist.Length > 0 Then
                    Return tmpArtist
                End If
            End If
            tmpArtist = HelperFunctions.StripNonPrintable(GetMultiValueAttribute(CType(MediaObj, WMPLib.IWMPMedia3), "Author"))
            If tmpArtist IsNot Nothing Then
                If tmpArtist.Length > 0 Then
                    Return tmpArtist
                End If
            End If
            Return "Artist information not available"
        End Get
    End Property

    Public Overrides Sub RefreshMediaLibrary()
        BuildMediaLibrary()
    End Sub

    Public Sub CreateXMLMediaLibrary()
        Try
            AlbumList.Clear()
            ArtistList.Clear()
            GenreList.Clear()
            _PlaylistCollection = New WMPlaylistCollection
            _Library = _Player.mediaCollection
            If Not _Library Is Nothing Then
                ' _PlayList holds only audio items. GetMediaObject(Index) and MediaItemCount index
                ' into it, so it must be set before CreateMediaLibrary runs.
                _PlayList = _Player.mediaCollection.getByAttribute("MediaType", "Audio")

                ' This fills AlbumList, so the cover caching below must come after it.
                CreateMediaLibrary(Remote.MediaItemTypeEnum.WM)
                ' Now Make sure that all the current album covers are cached
                For Each ai As AlbumInfo In AlbumList.GetValueList()
                    AddAlbumToCache(ai)
                Next
            End If
        Catch ex As Exception
            ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 200, "Error creating Windos Media Library: " & ex.Message & ControlChars.CrLf & "Stack Trace: " & ex.StackTrace)
        End Try
    End Sub

    Public Overrides Sub BuildMediaLibrary(Optional p1 As Object = Nothing)
        Try

            ' The lists are emptied first so that a rebuild does not add duplicates.
            AlbumList.Clear()
            ArtistList.Clear()
            GenreList.Clear()
            _PlaylistCollection = New WMPlaylistCollection
            _Library = _Player.mediaCollection
            If Not _Library Is Nothing Then
                _PlayList = _Player.mediaCollection.getByAttribute("MediaType", "Audio")

                CreateMediaLibrary(Remote.MediaItemTypeEnum.WM)
                ' Now Make sure that all the current album covers are cached
                For Each ai As AlbumInfo In AlbumList.GetValueList()
                    AddAlbumToCache(ai)
                Next
            End If
        Catch ex As Exception
            ' Any failure is logged only, and the lists may be left partly filled.
            ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 200, "Error creating Windos Media Library: " & ex.Message & ControlChars.CrLf & "Stack Trace: " & ex.StackTrace)
        End Try

    End Sub

    Private Sub AddAlbumToCache(ByVal ai As AlbumInfo)
        Dim artSource As ArtworkSourceEnum = ArtworkSourceEnum.FromWindows
        ' Each album must hold at least one song. The first song supplies the artwork ID and the
        ' player's cover-file lookup.
        Dim md3 As WMPLib.IWMPMedia3 = CType(GetMediaObject(ai.Songs(0)), WMPLib.IWMPMedia3)
        Dim artID As String = ArtworkID(md3)
        If artID.Length > 0 Then
            ' Cached albums are skipped entirely, so a rebuild only searches for art that is not
            ' yet in the cache.
            If MediaLibrary.Artwork.Cache.isArtworkInCache(artID) = ArtworkCacheStatus.NotAvailable Then
                ' We have no album art in the cache
                Dim imageArray As Byte() = GetAlbumArtByCollectionID(md3)
                If imageArray Is Nothing Then
                    ' See if we can get the embedded art from one of the album's tracks
                    For Each ndx As Integer In ai.Songs
                        Try
                            md3 = CType(GetMediaObject(ndx), WMPLib.IWMPMedia3)
                            imageArray = GetEmbeddedImage(Location(md3))
                        Catch ex As Exception
                            ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 201, ex.Message)
                        End Try
                        If imageArray IsNot Nothing Then
                            artSource = ArtworkSourceEnum.Embedded
                            Exit For
                        End If
                    Next
                End If
                If imageArray Is Nothing Then
                    ' md3 here is the last track the embedded-art loop reached, so the folder
                    ' searched is that track's folder, not necessarily the first song's.
                    imageArray = GetFolderAlbumArt(md3)
                    artSource = ArtworkSourceEnum.FolderJpg
                End If
                If imageArray IsNot Nothing Then
                    Using ms As New MemoryStream(imageArray)
                        Dim img As Image = Nothing
                        Try
                            ' Decoding checks that the bytes are an image and gives its size.
                            ' Bytes that fail to decode are logged but neither cached nor recorded
                            ' as missing.
                            img = Image.FromStream(ms)
                            If img IsNot Nothing Then
                                ' Every cached image is marked JPEG, whichever of the three
                                ' sources it came from.
                                MediaLibrary.Artwork.Cache.AddArtworkToCache(artID, imageArray, artSource, ArtworkTypeEnum.JPEG, img.Height, img.Width, False)
                            End If
                        Catch ex As Exception
                            ApplicationGlobals.Globals.Log(TraceEventType.Error, ApplicationGlobals.Globals.AppEventEnum.WMLibrary, "Error reading image from stream, for Album ID: " & artID & ControlChars.CrLf & ex.ToString)
                        Finally
                            If img IsNot Nothing Then
                                img.Dispose()
                            End If
                        End Try
                    End Using
                Else
                    ' Only reached when no source gave any bytes.
                    MediaLibrary.Artwork.MissingArtwork.AddMissingAlbumArtwork(artID, Album(md3),
                                                                                  Artists(md3),
                                                                                  Released(md3))

                End If
            End If
        End If
    End Sub

    Public Function GetAlbumArtByCollectionID(ByVal MediaObj As Object) As Byte()
        Try
            Dim albumInfoFolder As String = ""

            Dim fullPath As String = Location(MediaObj)
            If fullPath IsNot Nothing Then
                ' The folder is everything before the last backslash, e.g. "\\srv\music\A\01.mp3"
                ' gives "\\srv\music\A". Without a backslash the folder stays "", so the file is
                ' looked for as "\AlbumArt_...".
                Dim ndx As Integer = fullPath.LastIndexOf("\"c)
                If ndx <> -1 Then
                    albumInfoFolder = fullPath.Substring(0, ndx)
                End If
                Dim collID As String = CType(MediaObj, WMPLib.IWMPMedia3).getItemInfo("WM/WMCollectionID")
                If collID IsNot Nothing Then
                    If collID.Length > 0 And collID.CompareTo("{00000000-0000-0000-0000-000000000000}") <> 0 Then
                        ' e.g. "\\srv\music\A\AlbumArt_{id}_Large.jpg".
                        Dim jpgFilename As String = albumInfoFolder & "\" & "AlbumArt_" & collID & "_Large.jpg"
                        If System.IO.File.Exists(jpgFilename) Then
                            Return GetJPGImage(jpgFilename)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
        End Try
        Return Nothing

    End Function

    Public Function GetFolderAlbumArt(ByVal MediaObj As Object) As Byte()
        Try
            Dim albumInfoFolder As String = ""

            Dim fullPath As String = Location(MediaObj)
            If fullPath IsNot Nothing Then
                Dim ndx As Integer = fullPath.LastIndexOf("\"c)
                If ndx <> -1 Then
                    albumInfoFolder = fullPath.Substring(0, ndx)
                End If
                ' The custom file name is checked before folder.jpg, so it wins when both exist.
                If (Not CustomJPGFilename Is Nothing) AndAlso (CustomJPGFilename.Length > 0) Then
                    Dim jpgFilename As String = albumInfoFolder & "\" & CustomJPGFilename
                    If System.IO.File.Exists(jpgFilename) Then
                        Return GetJPGImage(jpgFilename)
                    End If
                End If
                If useFolderJPG Then
                    Dim jpgFilename As String = albumInfoFolder & "\" & "folder.jpg"
                    If System.IO.File.Exists(jpgFilename) Then
                        Return GetJPGImage(jpgFilename)
                    End If
                End If
            End If
        Catch ex As Exception
            Return Nothing
        End Try
        Return Nothing

    End Function

    Public Function GetEmbeddedImage(ByVal path As String) As Byte()
        Dim albumArtPic As TagLib.IPicture = Nothing
        Dim mediaFile As TagLib.File = Nothing
        Try
            mediaFile = TagLib.File.Create(path)
            If mediaFile IsNot Nothing Then
                If mediaFile.Tag.Pictures.Length > 0 Then
                    ' The first picture is the fallback. A front cover, if present, replaces it.
                    albumArtPic = mediaFile.Tag.Pictures(0)
                    For Each pic As TagLib.IPicture In mediaFile.Tag.Pictures
                        If pic.Type = TagLib.PictureType.FrontCover Then
                            albumArtPic = pic
                            Exit For
                        End If
                    Next
                End If
                If albumArtPic IsNot Nothing Then
                    Return albumArtPic.Data.Data
                End If
            End If
        Catch ex As Exception
            ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Failed to parse tags in: " & path & ControlChars.CrLf & ex.Message)
        End Try
        Return Nothing
    End Function

    Private Function GetJPGImage(ByVal path As String) As Byte()
        Try
            Dim sr As System.IO.FileStream = New System.IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            If sr IsNot Nothing Then
                ' A VB array bound is the last index, so this allocates exactly sr.Length bytes.
                Dim imageArray(CInt(sr.Length - 1)) As Byte
                sr.Read(imageArray, 0, CInt(sr.Length))
                sr.Close()

                Return imageArray
            End If
        Catch ex As Exception
            System.Diagnostics.Debug.WriteLine("GetAlbumCoverArt: " & ex.Message)
        End Try
        Return Nothing

    End Function

    '''''' MULTI-VALUE ISSUE RESOLUTION ''''''
    Public Function GetMultiValueAttribute(ByVal MediaObj As WMPLib.IWMPMedia3, ByVal AttrName As String) As String
        Dim AttrOut As String = Nothing
        ' Multiple values are joined with "/", e.g. "A" and "B" give "A/B". With zero values the
        ' result is Nothing, which callers treat as missing.
        Dim AttrCnt As Integer = MediaObj.getAttributeCountByType(AttrName, "")

        For AttrIdx As Integer = 0 To AttrCnt - 1
            If AttrIdx <> 0 Then
                AttrOut += "/"
            End If
            AttrOut &= MediaObj.getItemInfoByType(AttrName, "", AttrIdx)
        Next


        Return AttrOut
    End Function

    Protected Friend _PlaylistCollection As WMPlaylistCollection
    Public Overrides ReadOnly Property PlaylistCollection() As PlaylistCollectionBase
        Get
            Return _PlaylistCollection
        End Get
    End Property

    Public Overrides ReadOnly Property Composers(ByVal MediaObj As Object) As String
        Get
            Dim tmpArtist As String = HelperFunctions.StripNonPrintable(GetMultiValueAttribute(CType(MediaObj, WMPLib.IWMPMedia3), "WM/Composer"))
            If tmpArtist Is Nothing OrElse tmpArtist.Length = 0 Then
                Return "Composer information not available"
            End If
            Return tmpArtist
        End Get
    End Property

    Public Overrides ReadOnly Property Conductors(ByVal MediaObj As Object) As String
        Get
            Dim tmpArtist As String = HelperFunctions.StripNonPrintable(GetMultiValueAttribute(CType(MediaObj, WMPLib.IWMPMedia3), "WM/Conductor"))
            If tmpArtist Is Nothing OrElse tmpArtist.Length = 0 Then
                Return "Conductor information not available"
            End If
            Return tmpArtist
        End Get
    End Property

    Public Overrides ReadOnly Property Duration(ByVal MediaObj As Object) As Double
        Get
            Dim val As Double = 0
            Try
                ' A missing or unparseable duration gives 0.
                Dim secs As String = CType(MediaObj, WMPLib.IWMPMedia3).getItemInfo("Duration")
                If secs.Length > 0 Then
                    Return CDbl(secs)
                End If
            Catch ex As Exception
            End Try
            Return val
        End Get
    End Property

    Public Overrides ReadOnly Property Genre(ByVal MediaObj As Object) As String
        Get
            Dim tmpGenre As String = HelperFunctions.StripNonPrintable(GetMultiValueAttribute(CType(MediaObj, WMPLib.IWMPMedia3), "WM/Genre"))
            If tmpGenre Is Nothing Then
                ' Both a missing genre and an empty genre become "Other".
                Return "Other"
            Else
                If tmpGenre.Length = 0 Then
                    Return "Other"
                End If
                Return tmpGenre
            End If
        End Get
    End Property

    Public Overrides Function GetMediaObject(ByVal Index As Integer) As Object
        ' An out-of-range index returns Nothing instead of throwing.
        If Index >= 0 And Index < _PlayList.count Then
            Return _PlayList.Item(Index)
        Else
            Return Nothing
        End If
    End Function

    Public Overrides Function GetMediaObject(ByVal mediaObjectID As String) As Object
        ' This searches the whole library by TrackingID, not just the audio list, and returns the
        ' first match.
        Dim aList As WMPLib.IWMPPlaylist = _Library.getByAttribute("TrackingID", mediaObjectID)
        If aList.count > 0 Then
            Debug.WriteLine(aList.Item(0).name)
            Return aList.Item(0)
        Else
            Return Nothing
        End If

    End Function

    Public Overrides ReadOnly Property ID(ByVal MediaObj As Object) As Object
        Get
            Return CType(MediaObj, WMPLib.IWMPMedia3).getItemInfo("TrackingID")
        End Get
    End Property

    Public Overrides ReadOnly Property Location(ByVal MediaObj As Object) As String
        Get
            Return MediaLibraryBase.ConvertMappedDriveToUNCpath(CType(MediaObj, WMPLib.IWMPMedia3).getItemInfo("SourceURL"))
        End Get
    End Property

    Public Overrides ReadOnly Property Released(ByVal MediaObj As Object) As String
        Get
            Dim tmpRelease As String = CType(MediaObj, WMPLib.IWMPMedia3).getItemInfo("ReleaseDateYear")
            ' A missing year becomes "".
            If tmpRelease Is Nothing Then
                Return ""
            Else
                Return tmpRelease
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property Title(ByVal MediaObj As Object) As String
        Get
            Dim tmpTitle As String = HelperFunctions.StripNonPrintable(CType(MediaObj, WMPLib.IWMPMedia3).getItemInfo("Title"))
            If tmpTitle Is Nothing Then
                Return "Song name not available"
            Else
                If tmpTitle.Length = 0 Then
                    Return "Song name not available"
                End If
                Return tmpTitle
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property AlbumID(ByVal MediaObj As Object) As String
        Get
            Dim tmpID As String = CType(MediaObj, WMPLib.IWMPMedia3).getItemInfo("AlbumID")
            If tmpID IsNot Nothing Then
                If tmpID.Length = 0 Then
                    ' The fallback ID is the album text followed by the artist text, e.g. "Blue"
                    ' and "Joni" give "BlueJoni". Placeholder texts can end up in it.
                    tmpID = Album(MediaObj) & Artists(MediaObj)
                End If
            Else
                tmpID = Album(MediaObj) & Artists(MediaObj)
            End If
            ' Every "&" becomes "_", e.g. "Tom & Jerry" gives "Tom _ Jerry".
            Return tmpID.Replace("&"c, "_"c)
        End Get
    End Property


    Public Overrides ReadOnly Property ArtworkID(ByVal MediaObj As Object) As String
        Get
            Return ApplicationGlobals.Globals.MapNameToUniqueID(AlbumID(MediaObj))
        End Get
    End Property
    Public Overrides ReadOnly Property Track(ByVal MediaObj As Object) As String
        Get
            Return HelperFunctions.StripNonPrintable(CType(MediaObj, WMPLib.IWMPMedia3).getItemInfo("WM/TrackNumber"))
        End Get
    End Property

    Public Overrides Sub Close()
        If _Player IsNot Nothing Then
            _Player.close()
        End If
    End Sub

    Public Overrides ReadOnly Property MediaItemCount() As Integer
        Get
            Return _PlayList.count
        End Get
    End Property

    ''' <summary>
    ''' Shared handler for the shared player's Error event.
    ''' </summary>
    Private Shared Sub _Player_Error() Handles _Player.Error
        WMPHelper.DisplayMediaPlayerError(_Player)
    End Sub


    Public Overrides ReadOnly Property DRMProtected(ByVal MediaObj As Object) As Boolean
        Get
            ' The DRM flag is only read when the path contains ".wma" anywhere, in any case.
            If Location(MediaObj).ToLower.Contains(".wma") Then
                Dim drmProt As String = CType(MediaObj, WMPLib.IWMPMedia3).getItemInfo("Is_Protected")
                If drmProt IsNot Nothing Then
                    Return CBool(drmProt)
                End If
            End If
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property Type() As Remote.MediaItemTypeEnum
        Get
            Return MediaItemTypeEnum.WM
        End Get
    End Property

    Public Overrides Sub SerializeAsXML(ByVal xw As XmlWriter, ByVal mItem As MediaItemTrack)
    End Sub
End Class
