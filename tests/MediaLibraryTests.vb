Imports System.Drawing
Imports System.IO
Imports Devices.WMPInterface
Imports Remote
Imports Xunit

' The media libraries, their registry and the artwork cache are shared (static) state, so the
' classes that use them run one after another.
<CollectionDefinition("MediaLibrary")>
Public Class MediaLibraryCollection
End Class

''' <summary>
''' Helpers that build test input on disk: fresh folders, PNG images of a given size, and tagged WAV
''' files.
''' </summary>
Friend Module MediaTestFiles
    Public Function NewFolder(ByVal name As String) As String
        ' A GUID suffix gives each call its own folder, so no test sees files from another run.
        Dim folder As String = Path.Combine(Path.GetTempPath(), name & "-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Public Function PngBytes(ByVal width As Integer, ByVal height As Integer) As Byte()
        ' The PNG is encoded in memory; its width and height are what the artwork tests read back.
        Using bmp As New Bitmap(width, height), ms As New MemoryStream
            bmp.SetPixel(0, 0, Color.Red)
            bmp.Save(ms, Imaging.ImageFormat.Png)
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' A half-second silent PCM WAV file, tagged through TagLibSharp.
    ''' </summary>
    Public Sub MakeWav(ByVal file As String, ByVal title As String, ByVal album As String, ByVal artist As String, ByVal genre As String,
                       ByVal track As Integer, Optional ByVal cover As Byte() = Nothing)
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        Dim samples As Integer = 4000
        Using w As New BinaryWriter(IO.File.Create(file))
            ' The RIFF size is 36 plus the data size. The 36 is "WAVE" (4 bytes), the fmt chunk
            ' header (8), its body (16) and the data header (8).
            w.Write(System.Text.Encoding.ASCII.GetBytes("RIFF")) : w.Write(36 + samples * 2)
            w.Write(System.Text.Encoding.ASCII.GetBytes("WAVEfmt ")) : w.Write(16)
            ' The format fields are PCM format 1, one channel, 8000 samples a second, 16000 bytes
            ' a second (8000 × 2), 2-byte blocks and 16 bits. So 4000 samples of 2 bytes each are
            ' half a second.
            w.Write(CShort(1)) : w.Write(CShort(1)) : w.Write(8000) : w.Write(16000) : w.Write(CShort(2)) : w.Write(CShort(16))
            w.Write(System.Text.Encoding.ASCII.GetBytes("data")) : w.Write(samples * 2)
            ' The samples are 8000 zero bytes of silence.
            w.Write(New Byte(samples * 2 - 1) {})
        End Using
        ' TagLib reopens the finished file and adds an ID3v2 tag, created because True is passed.
        ' The tag holds title, album, artist, genre, track and the optional front cover.
        Using f As TagLib.File = TagLib.File.Create(file)
            Dim tag As TagLib.Tag = f.GetTag(TagLib.TagTypes.Id3v2, True)
            tag.Title = title
            tag.Album = album
            tag.Performers = {artist}
            tag.AlbumArtists = {artist}
            tag.Genres = {genre}
            tag.Track = CUInt(track)
            If cover IsNot Nothing Then
                tag.Pictures = {New TagLib.Picture(New TagLib.ByteVector(cover)) With {.Type = TagLib.PictureType.FrontCover, .MimeType = "image/png"}}
            End If
            f.Save()
        End Using
    End Sub

    Public Function Names(ByVal items As ArrayList) As String()
        ' Each row is either an AlbumInfo, reduced to its Name, or another value converted with
        ' CStr, so the views compare as plain strings.
        Return items.Cast(Of Object).Select(Function(o) If(TypeOf o Is AlbumInfo, DirectCast(o, AlbumInfo).Name, CStr(o))).ToArray()
    End Function
End Module

<Collection("MediaLibrary")>
Public Class LanraLorMediaLibraryTests
    ''' <summary>
    ''' Three songs in two albums. The playlist names tracks 3, 1 and 9, but 9 is not a song, so the
    ''' playlist asserted below holds two. Only song 1 has a Duration: 245000, read back as 245.0.
    ''' </summary>
    Private Const LibraryXml As String =
        "<Library ID=""library-1"" Name=""Home"" Type=""iTunes"" Version=""1""><Songs>" &
        "<Song ID=""1"" Title=""Love Song"" Album=""First"" AlbumID=""alb-1"" Artists=""The Band"" Genres=""Rock"" Duration=""245000"" Location=""C:\Music\1.mp3"" Track=""1"" />" &
        "<Song ID=""2"" Title=""Rain"" Album=""First"" AlbumID=""alb-1"" Artists=""The Band"" Genres=""Rock"" Location=""C:\Music\2.mp3"" Track=""2"" />" &
        "<Song ID=""3"" Title=""Lovely Day"" Album=""Second"" AlbumID=""alb-2"" Artists=""Solo"" Genres=""Soul"" Location=""C:\Music\3.mp3"" />" &
        "</Songs><Playlists><Playlist Name=""Party""><Track ID=""3"" /><Track ID=""1"" /><Track ID=""9"" /></Playlist></Playlists></Library>"

    <Fact>
    Public Sub TheSyncFolderLibraryListsItsAlbumsArtistsGenresSongsAndPlaylists()
        Dim folder As String = NewFolder("syncfolder")
        Directory.CreateDirectory(Path.Combine(folder, "Library"))
        File.WriteAllText(Path.Combine(folder, "Library", "Home.xml"), LibraryXml)
        ' a library file of another type is not part of the iTunes library
        File.WriteAllText(Path.Combine(folder, "Library", "Other.xml"), "<Library ID=""library-2"" Type=""WMP""><Songs><Song ID=""8"" Title=""Elsewhere"" Location=""C:\Music\8.mp3"" /></Songs></Library>")
        Directory.CreateDirectory(Path.Combine(folder, "Artwork"))
        File.WriteAllBytes(Path.Combine(folder, "Artwork", "first.png"), PngBytes(3, 2))
        ' Artwork.xml maps album alb-1 to first.png by its full path, which is how song 1's
        ' artwork comes to be available in the cache.
        File.WriteAllText(Path.Combine(folder, "Artwork", "Artwork.xml"), "<Artwork><Albums><Album AlbumID=""alb-1"" Path=""" & Path.Combine(folder, "Artwork", "first.png") & """ /></Albums></Artwork>")

        ' Removing the iTunes library first makes enabling it read the folder set here, instead of
        ' keeping a library loaded by an earlier test.
        MediaLibrary.RemoveMediaLibrary(MediaItemTypeEnum.iTunes)
        MediaLibrary.LanraLorSyncFolder = folder
        MediaLibrary.EnableMediaLibrary(MediaItemTypeEnum.iTunes) = True
        Dim library As MediaLibraryBase = MediaLibrary.GetMediaLibraryByID(MediaLibrary.iTunesLibraryID)

        ' A count of 3 shows that the song in Other.xml, whose Type is WMP, was not added.
        Assert.Equal(3, library.MediaItemCount)
        Assert.Equal({"First", "Second"}, Names(library.GetMediaLibraryObjects(MediaViews.ByAlbum, Nothing, Nothing, Nothing, Nothing)))
        ' A leading "The" moves to the end of the artist name, so "The Band" lists as "Band, The".
        Assert.Equal({"Band, The", "Solo"}, Names(library.GetMediaLibraryObjects(MediaViews.ByArtist, Nothing, Nothing, Nothing, Nothing)))
        Assert.Equal({"Rock", "Soul"}, Names(library.GetMediaLibraryObjects(MediaViews.ByGenre, Nothing, Nothing, Nothing, Nothing)))
        ' The album name "First" narrows the All view to that album's two songs.
        Dim songs As ArrayList = library.GetMediaLibraryObjects(MediaViews.All, "First", Nothing, Nothing, Nothing)
        Assert.Equal({"Love Song", "Rain"}, songs.Cast(Of Object).Select(Function(s) library.Title(s)).ToArray())
        Assert.Equal(245.0, library.Duration(songs(0)))

        ' The name lookup ignores case, so "party" finds "Party". The playlist keeps its order,
        ' song 3 then song 1.
        Dim party As PlaylistBase = library.PlaylistCollection.GetByName("party")
        Assert.Equal({"Lovely Day", "Love Song"}, party.Cast(Of Object).Select(Function(s) library.Title(s)).ToArray())

        ' "LOVE" finds songs 1 and 3, whose titles contain "Love" in another case, and not song 2.
        Dim found As SearchResults = library.Search(SearchByAttributeEnum.SearchAll, {"LOVE"})
        Assert.Equal({"1", "3"}, found.TrackList.Cast(Of Object).Select(Function(s) CStr(library.ID(s))).ToArray())

        Assert.Equal(ArtworkCacheStatus.Available, MediaLibrary.Artwork.Cache.isArtworkInCache(library.ArtworkID(songs(0))))
    End Sub

    <Fact>
    Public Sub ALibraryFileThatStartsWithAnXmlDeclarationIsLoaded()
        Dim folder As String = NewFolder("syncfolder")
        Directory.CreateDirectory(Path.Combine(folder, "Library"))
        ' The same library with an XML declaration in front must give the same three songs and two
        ' albums.
        File.WriteAllText(Path.Combine(folder, "Library", "Home.xml"), "<?xml version=""1.0"" encoding=""utf-8""?>" & LibraryXml)

        MediaLibrary.RemoveMediaLibrary(MediaItemTypeEnum.iTunes)
        MediaLibrary.LanraLorSyncFolder = folder
        MediaLibrary.EnableMediaLibrary(MediaItemTypeEnum.iTunes) = True
        Dim library As MediaLibraryBase = MediaLibrary.GetMediaLibraryByID(MediaLibrary.iTunesLibraryID)

        Assert.Equal(3, library.MediaItemCount)
        Assert.Equal({"First", "Second"}, Names(library.GetMediaLibraryObjects(MediaViews.ByAlbum, Nothing, Nothing, Nothing, Nothing)))
    End Sub
End Class

<Collection("MediaLibrary")>
Public Class iPodMediaLibraryTests
    <Fact>
    Public Sub RefreshingAnIPodLibraryKeepsOneEntryForItsDevice()
        ' Refreshing twice with the same device ID must leave one entry. It is removed afterwards
        ' so the shared registry is left without it.
        MediaLibrary.RefreshMediaLibrary(MediaItemTypeEnum.iPod, "ipod-1", True)
        MediaLibrary.RefreshMediaLibrary(MediaItemTypeEnum.iPod, "ipod-1", True)
        Assert.Equal(1, MediaLibrary.GetMediaLibrarylistByType(MediaItemTypeEnum.iPod).Count)
        MediaLibrary.RemoveMediaLibrary(MediaItemTypeEnum.iPod)
    End Sub
End Class

<Collection("MediaLibrary")>
Public Class WMMediaLibraryTests
    <Fact>
    Public Sub TheWindowsMediaLibraryReadsTheAudioFilesAndPlaylistsOfTheMediaFolder()
        ' the stand-in player reads the folder the setting WMPMediaFolder names
        Dim folder As String = Path.GetFullPath(System.Configuration.ConfigurationManager.AppSettings("WMPMediaFolder"))
        ' The media folder is deleted first, so the library sees exactly these three files and one
        ' playlist.
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        MakeWav(Path.Combine(folder, "a", "1.wav"), "Morning", "Blue Sky", "The Band", "Rock", 1, PngBytes(4, 4))
        MakeWav(Path.Combine(folder, "a", "2.wav"), "Noon", "Blue Sky", "The Band", "Rock", 2)
        MakeWav(Path.Combine(folder, "b", "3.wav"), "Midnight", "Night", "Solo", "Jazz", 1)
        ' The playlist paths are relative to the folder and use forward slashes. The playlist
        ' keeps their order, song 3 then song 1.
        File.WriteAllLines(Path.Combine(folder, "Evening.m3u"), {"b/3.wav", "a/1.wav"})

        ' The files are all written before the library is enabled, and the counts are checked
        ' right after.
        MediaLibrary.EnableMediaLibrary(MediaItemTypeEnum.WM) = True
        Dim library As MediaLibraryBase = MediaLibrary.GetMediaLibraryByID(MediaLibrary.WindowsLibraryID)

        Assert.Equal(3, library.MediaItemCount)
        Assert.Equal({"Blue Sky", "Night"}, Names(library.GetMediaLibraryObjects(MediaViews.ByAlbum, Nothing, Nothing, Nothing, Nothing)))
        Assert.Equal({"Band, The", "Solo"}, Names(library.GetMediaLibraryObjects(MediaViews.ByArtist, Nothing, Nothing, Nothing, Nothing)))
        Assert.Equal({"Jazz", "Rock"}, Names(library.GetMediaLibraryObjects(MediaViews.ByGenre, Nothing, Nothing, Nothing, Nothing)))
        ' an album's songs come in the order of their files' paths
        Assert.Equal({"Morning", "Noon"}, library.GetMediaLibraryObjects(MediaViews.All, "Blue Sky", Nothing, Nothing, Nothing).Cast(Of Object).Select(Function(s) library.Title(s)).ToArray())

        Dim evening As PlaylistBase = library.PlaylistCollection.GetByName("evening")
        Assert.Equal({"Midnight", "Morning"}, evening.Cast(Of Object).Select(Function(s) library.Title(s)).ToArray())

        ' the embedded cover of one album is cached; the other album has none and is listed as missing
        Dim blueSky As AlbumInfo = library.GetAlbumInfo("Blue Sky")
        Assert.Equal(ArtworkCacheStatus.Available, MediaLibrary.Artwork.Cache.isArtworkInCache(blueSky.ArtworkID))
        ' Width 4 is the width of the PNG embedded in song 1.
        Assert.Equal(4, MediaLibrary.Artwork.Cache.GetArtworkInfoFromCache(blueSky.ArtworkID).Width)
        Assert.Contains(library.GetAlbumInfo("Night").ArtworkID, MediaLibrary.Artwork.MissingArtwork.GetMissingAlbumArtworkList(0, 100))
    End Sub
End Class

<Collection("MediaLibrary")>
Public Class AlbumArtworkCacheTests
    <Fact>
    Public Sub ArtworkAddedFromAFileIsReadBackAfterTheCacheIsClosedAndOpenedAgain()
        ' The cover is 5 × 3, and the width read back after reopening must be 5.
        Dim file As String = Path.Combine(NewFolder("artwork"), "cover.png")
        IO.File.WriteAllBytes(file, PngBytes(5, 3))
        Dim id As String = Guid.NewGuid.ToString()
        Dim cache As AlbumArtworkCache = MediaLibrary.Artwork.Cache

        ' The image is added under a fresh GUID id with source FolderJpg, and both must survive
        ' the close and reopen.
        cache.AddArtworkToCache(id, IO.File.ReadAllBytes(file), ArtworkSourceEnum.FolderJpg, ArtworkTypeEnum.PNG, 3, 5, False)
        ' images fetched by their web addresses are kept as well, also when the downloads end together
        Dim url As String = New Uri(file).AbsoluteUri
        Dim urls As New List(Of String) From {url}
        For i As Integer = 1 To 20
            IO.File.WriteAllBytes(Path.Combine(Path.GetDirectoryName(file), i & ".png"), PngBytes(i, 3))
            urls.Add(New Uri(Path.Combine(Path.GetDirectoryName(file), i & ".png")).AbsoluteUri)
        Next
        urls.ForEach(Sub(u) cache.AddArtworkFromURLToCache(u))
        ' the cache is listed while images are still being added
        Dim adding As Threading.Tasks.Task = Threading.Tasks.Task.Run(Sub() Enumerable.Range(0, 300).ToList().ForEach(Sub(n) cache.AddArtworkToCache(Guid.NewGuid.ToString(), PngBytes(1, 1), ArtworkSourceEnum.FromURL, ArtworkTypeEnum.PNG, 1, 1, False)))
        While Not adding.IsCompleted
            Assert.NotEmpty(cache.GetCachedItems(0, 1000))
        End While
        Dim until As Date = Now.AddSeconds(10)
        ' URL fetches complete on their own. This waits up to 10 s until none is InProcess, so all
        ' of them are stored before the cache closes.
        While urls.Any(Function(u) cache.isArtworkInCache(u) = ArtworkCacheStatus.InProcess) AndAlso Now < until
            Threading.Thread.Sleep(50)
        End While
        ' Close is shared, and the new instance must load everything from what was written to
        ' disk.
        AlbumArtworkCache.Close()

        Dim reopened As New AlbumArtworkCache
        Dim info As ArtworkInfo = reopened.GetArtworkInfoFromCache(id)
        Assert.Equal(IO.File.ReadAllBytes(file), info.ImageData)
        Assert.Equal(ArtworkCacheStatus.Available, info.Status)
        Assert.Equal(ArtworkSourceEnum.FolderJpg, info.Source)
        Assert.Equal(5, info.Width)
        Assert.Equal(IO.File.ReadAllBytes(file), reopened.GetArtworkFromCache(url))
        ' Each URL must read back as the bytes of its own file.
        Assert.All(urls, Sub(u) Assert.Equal(IO.File.ReadAllBytes(New Uri(u).LocalPath), reopened.GetArtworkFromCache(u)))
    End Sub

    <Fact>
    Public Sub AnIndexThatDoesNotMatchTheImageFileIsStartedAfresh()
        Dim id As String = Guid.NewGuid.ToString()
        MediaLibrary.Artwork.Cache.AddArtworkToCache(id, PngBytes(2, 2), ArtworkSourceEnum.FromURL, ArtworkTypeEnum.PNG, 2, 2, False)
        AlbumArtworkCache.Close()
        ' Appending one byte to the image file makes it no longer match the index written on
        ' close.
        Using images As New FileStream(FileIO.SpecialDirectories.AllUsersApplicationData & "\AlbumCacheImages.bin", FileMode.Append)
            images.WriteByte(0)
        End Using

        Dim reopened As New AlbumArtworkCache
        ' The entry added before is gone and the count is 0: the stale index was dropped whole,
        ' not partly loaded.
        Assert.Equal(ArtworkCacheStatus.NotAvailable, reopened.isArtworkInCache(id))
        Assert.Equal(0, reopened.GetCachedItemCount())
        ' reading the stale index again is refused and keeps none of its entries
        Assert.False(reopened.LoadCache())
        Assert.Equal(ArtworkCacheStatus.NotAvailable, reopened.isArtworkInCache(id))
    End Sub
End Class
