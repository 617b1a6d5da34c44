' Presents the tracks on a connected iPod as a media library built on MediaLibraryBase. The
' constructor looks up the device by ID, and BuildMediaLibrary, also reached through
' RefreshMediaLibrary, clears the album, artist and genre lists, creates the playlist collection
' and reads the device name from it. It then fills the lists through the base CreateMediaLibrary
' and copies the largest artwork of each album into the artwork cache. Per-track properties expect
' a SharePodLib iTunesDB Track and read its fields, putting placeholder text in place of a missing
' album, artist or genre. When no device is held, counts, lookups and caching fall back to zero or
' Nothing.
Imports Devices.iPod
Imports SharePodLib
Imports Remote
Imports System.Xml
Imports WMPLib
Imports iTunesLib
Imports Devices.WMPInterface.MediaLibrary
Imports System.IO
Imports System.Drawing
Imports ApplicationGlobals.Globals
Public Class iPodMediaLibrary
    Inherits MediaLibraryBase
    ''' <summary>
    ''' Nothing when the device lookup finds nothing; members that touch the device check this
    ''' before using it.
    ''' </summary>
    Friend iPod As SharePodLib.IPod
    Private iPodLibraryID As String
    ''' <summary>
    ''' Created only by BuildMediaLibrary, so PlaylistCollection returns Nothing until the first
    ''' build.
    ''' </summary>
    Private plc As iPodPlaylistCollection
    Private iPodName As String

    Public Sub New(ByVal DeviceID As String)
        iPod = iPodDevice.GetiPodDevice(DeviceID)
        iPodLibraryID = DeviceID
    End Sub

    Public Overrides Sub Close()
        MyBase.Close()
    End Sub


    Public ReadOnly Property Name() As String
        Get
            ' Falls back to a generic label until a build sets the name from the playlist
            ' collection.
            If iPodName IsNot Nothing Then Return iPodName
            Return "iPod Music"
        End Get
    End Property

    Public ReadOnly Property IsIPhoneOrITouch() As Boolean
        Get
            If iPod IsNot Nothing Then
                ' Or evaluates all three comparisons, and any one of these device families counts
                ' as a match.
                If iPod.DeviceInfo.Family = SharePodLib.FamilyEnum.iPhone3G Or _
                    iPod.DeviceInfo.Family = SharePodLib.FamilyEnum.iPhoneiPodTouch Or _
                    iPod.DeviceInfo.Family = SharePodLib.FamilyEnum.iPhoneiPodTouch3G Then
                    Return True
                End If
            End If
            Return False
        End Get
    End Property

    Public Function CacheIPodSong(ByVal Source As String) As String
        ' The destination is the all-users application data folder plus a new GUID plus the source
        ' extension with its dot, so "x.mp3" becomes "<folder>\<guid>.mp3"; a source without a dot
        ' makes Substring throw here, outside the Try below.
        Dim sDest As String = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\" & System.Guid.NewGuid().ToString() & Source.Substring(Source.LastIndexOf("."))
        Return CacheIPodSong(Source, sDest)
    End Function

    Public Function CacheIPodSong(ByVal Source As String, ByVal Dest As String) As String
        ' Copy errors are traced and swallowed, so the caller gets Nothing, just as when no device
        ' is held.
        Try
            If iPod IsNot Nothing Then
                iPod.FileSystem.CopyFileFromDevice(Source, Dest)
                Return Dest
            End If
        Catch ex As Exception
            glbAppTracer.TraceEvent(TraceEventType.Error, 200, "Error caching Ipod file: " & ex.ToString())
        End Try
        Return Nothing
    End Function

    Public ReadOnly Property DriveLetter() As Char
        Get
            If iPod IsNot Nothing Then
                ' CChar keeps only the first character of the drive letter string.
                Return CChar(iPod.FileSystem.DriveLetter)
            End If
            ' Nothing converts to the Char default, ChrW(0), when no device is held.
            Return Nothing
        End Get
    End Property

    Default Public Overrides ReadOnly Property Album(ByVal MediaObj As Object) As String
        Get
            ' DirectCast throws InvalidCastException if MediaObj is not an iTunesDB Track; the
            ' other per-track properties behave the same way.
            Dim t As SharePodLib.Parsers.iTunesDB.Track = DirectCast(MediaObj, SharePodLib.Parsers.iTunesDB.Track)
            Dim s As String = t.Album
            If s IsNot Nothing Then
                ' An empty album and a missing album both give the same placeholder text.
                If s.Length = 0 Then Return "Album information not available"
                Return s
            End If
            Return "Album information not available"
        End Get
    End Property


    Public Overrides ReadOnly Property ArtworkID(ByVal MediaObj As Object) As String
        Get
            ' The artwork key is derived from the album text, so tracks with the same album text
            ' map to the same artwork entry.
            Return ApplicationGlobals.Globals.MapNameToUniqueID(AlbumID(MediaObj))
        End Get
    End Property

    Public Overrides ReadOnly Property AlbumID(ByVal MediaObj As Object) As String
        Get
            Dim t As SharePodLib.Parsers.iTunesDB.Track = DirectCast(MediaObj, SharePodLib.Parsers.iTunesDB.Track)
            If t.Album Is Nothing Then Return String.Empty
            ' A missing album gives an empty string; otherwise each ampersand becomes an
            ' underscore.
            Return t.Album.Replace("&", "_")
        End Get
    End Property

    Public Overrides ReadOnly Property Artists(ByVal MediaObj As Object) As String
        Get
            Dim t As SharePodLib.Parsers.iTunesDB.Track = DirectCast(MediaObj, SharePodLib.Parsers.iTunesDB.Track)
            Dim s As String = t.Artist
            If s IsNot Nothing Then
                If s.Length = 0 Then Return "Artist information not available"
                Return s
            End If
            Return "Artist information not available"
        End Get
    End Property

    Public Overrides Sub RefreshMediaLibrary()
        BuildMediaLibrary()
    End Sub

    Public Overrides Sub BuildMediaLibrary(Optional ByVal p1 As Object = Nothing)
        Try
            ' The lists are cleared before the device check, so with no device the library ends up
            ' empty.
            AlbumList.Clear()
            ArtistList.Clear()
            GenreList.Clear()

            If iPod IsNot Nothing Then
                ' The collection is built first so the device name is set before the base class
                ' fills the album, artist and genre lists.
                plc = New iPodPlaylistCollection(Me)
                iPodName = plc.iPodName
                CreateMediaLibrary(MediaItemTypeEnum.iPod)
                ' Artwork is cached only after CreateMediaLibrary has filled AlbumList.
                For Each ai As AlbumInfo In AlbumList.GetValueList()
                    AddAlbumToCache(ai)
                Next
            End If
        Catch ex As Exception
            ' Any failure is traced and the build stops, which can leave the lists partly filled.
            glbAppTracer.TraceEvent(TraceEventType.Error, 200, "Error creating iPod Media Library: " & ex.ToString())
        End Try
    End Sub


    Private Sub AddAlbumToCache(ByVal ai As AlbumInfo)
        ' Only albums that have an artwork key and are not yet in the cache are loaded from the
        ' device.
        If ai.ArtworkID.Length > 0 Then
            If Artwork.Cache.isArtworkInCache(ai.ArtworkID) = ArtworkCacheStatus.NotAvailable Then
                'Try to load the image from the iPod Cache
                Dim MaxSize As Integer
                Dim MaxIndex As Integer
                For Each song As Integer In ai.Songs
                    ' Each song value is an index into the device track list; GetMediaObject
                    ' returns Nothing for an out-of-range index, and that song is skipped.
                    Dim t As SharePodLib.Parsers.iTunesDB.Track = CType(GetMediaObject(song), SharePodLib.Parsers.iTunesDB.Track)
                    If t IsNot Nothing Then
                        If t.Artwork.Count > 0 Then
                            For i As Integer = 0 To t.Artwork.Count - 1
                                If t.Artwork(i).ImageSize > MaxSize Then
                                    MaxIndex = i
                                    MaxSize = CInt(t.Artwork(i).ImageSize)
                                End If
                            Next
                            Dim m As MemoryStream = New MemoryStream
                            Dim img As Image = t.Artwork(MaxIndex).LoadFromFile()
                            ' The image is re-encoded as JPEG whatever format the device stored,
                            ' which matches the JPEG type given to the cache.
                            img.Save(m, System.Drawing.Imaging.ImageFormat.Jpeg)
                            ' In Visual Basic the bound is the last index, so the array holds
                            ' exactly m.Length bytes.
                            Dim imageContent(m.Length - 1) As Byte
                            ' Save leaves the stream position at the end, so it must be rewound
                            ' before reading.
                            m.Position = 0
                            m.Read(imageContent, 0, m.Length)
                            Artwork.Cache.AddArtworkToCache(ai.ArtworkID, imageContent, ArtworkSourceEnum.FromiPod, ArtworkTypeEnum.JPEG, img.Height, img.Width, False)
                            img.Dispose()
                            ' This leaves the song loop, so each album is cached from at most one
                            ' track.
                            Exit For
                        End If
                    End If
                Next
            End If
        End If
    End Sub


    Public Overrides ReadOnly Property Composers(ByVal MediaObj As Object) As String
        Get
            Dim t As SharePodLib.Parsers.iTunesDB.Track = DirectCast(MediaObj, SharePodLib.Parsers.iTunesDB.Track)
            Return t.Composer
        End Get
    End Property

    Public Overrides ReadOnly Property Conductors(ByVal MediaObj As Object) As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property DRMProtected(ByVal MediaObj As Object) As Boolean
        Get
            Return False
        End Get
    End Property



    Public Overrides ReadOnly Property Duration(ByVal MediaObj As Object) As Double
        Get
            Dim t As SharePodLib.Parsers.iTunesDB.Track = DirectCast(MediaObj, SharePodLib.Parsers.iTunesDB.Track)
            ' The track length is held as a TimeSpan and converted to seconds here.
            Return t.Length.TotalSeconds
        End Get
    End Property


    Public Overrides ReadOnly Property Genre(ByVal MediaObj As Object) As String
        Get
            Dim t As SharePodLib.Parsers.iTunesDB.Track = DirectCast(MediaObj, SharePodLib.Parsers.iTunesDB.Track)
            Dim s As String = t.Genre
            If s IsNot Nothing Then
                ' A missing or empty genre is grouped under "Other".
                If s.Length = 0 Then Return "Other"
                Return s
            End If
            Return "Other"
        End Get
    End Property

    Public Overloads Overrides Function GetMediaObject(ByVal Index As Integer) As Object
        If iPod IsNot Nothing Then
            ' Indices outside the track list give Nothing instead of an exception.
            If Index >= 0 And Index < iPod.Tracks.Count Then Return iPod.Tracks(Index)
        End If
        Return Nothing
    End Function


    Public Overloads Overrides Function GetMediaObject(ByVal mediaObjectID As String) As Object
        ' CInt throws if the ID is not numeric; otherwise whatever FindById returns is passed
        ' through.
        If iPod IsNot Nothing Then Return iPod.Tracks.FindById(CInt(mediaObjectID))
        Return Nothing
    End Function

    Public Overrides ReadOnly Property ID(ByVal MediaObj As Object) As Object
        Get
            Return CType(MediaObj, SharePodLib.Parsers.iTunesDB.Track).Id()
        End Get
    End Property


    Public Overrides ReadOnly Property Location(ByVal MediaObj As Object) As String
        Get
            ' On these device families FilePath is returned as stored; on others it is joined to
            ' the drive letter, so drive E and path "a\b.mp3" give "E:\a\b.mp3" before UNC
            ' conversion.
            If IsIPhoneOrITouch Then
                Return CType(MediaObj, SharePodLib.Parsers.iTunesDB.Track).FilePath()
            Else
                Return ConvertMappedDriveToUNCpath(CStr(DriveLetter) & ":\" & CType(MediaObj, SharePodLib.Parsers.iTunesDB.Track).FilePath())
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property MediaItemCount() As Integer
        Get
            If iPod Is Nothing Then Return 0
            Return iPod.Tracks.Count
        End Get
    End Property

    Public Overrides ReadOnly Property PlaylistCollection() As PlaylistCollectionBase
        Get
            Return plc
        End Get
    End Property

    Public Overrides ReadOnly Property Released(ByVal MediaObj As Object) As String
        Get
            Dim t As SharePodLib.Parsers.iTunesDB.Track = DirectCast(MediaObj, SharePodLib.Parsers.iTunesDB.Track)
            ' The year is turned into text as is, so a year of 0 gives "0".
            Return CStr(t.Year)
        End Get
    End Property

    Public Overrides ReadOnly Property Title(ByVal MediaObj As Object) As String
        Get
            Dim t As SharePodLib.Parsers.iTunesDB.Track = DirectCast(MediaObj, SharePodLib.Parsers.iTunesDB.Track)
            Return t.Title
        End Get
    End Property

    Public Overrides ReadOnly Property Track(ByVal MediaObj As Object) As String
        Get
            Dim t As SharePodLib.Parsers.iTunesDB.Track = DirectCast(MediaObj, SharePodLib.Parsers.iTunesDB.Track)
            Return CStr(t.TrackNumber)
        End Get
    End Property

    Public Overrides ReadOnly Property Type() As MediaItemTypeEnum
        Get
            Return MediaItemTypeEnum.iPod
        End Get
    End Property

    ''' <summary>
    ''' Nothing is written for iPod items.
    ''' </summary>
    Public Overrides Sub SerializeAsXML(ByVal xw As System.Xml.XmlWriter, ByVal mItem As MediaItemTrack)

    End Sub


End Class
