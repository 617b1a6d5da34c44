Imports System.IO
Imports Devices.AVMatrixSwitch
Imports Devices.BaseObjects
Imports Devices.WMPInterface
Imports Remote
Imports Xunit

''' <summary>
''' Helpers shared by both player tests: one writes the audio files, one points an iTunes-type
''' library at them, and one polls for a condition with a timeout.
''' </summary>
Friend Module PlayerTestHelpers
    ''' <summary>
    ''' A silent 8 kHz 8-bit mono WAV file of the given length.
    ''' </summary>
    Public Sub MakeSilentWav(ByVal file As String, ByVal seconds As Integer)
        ' Sample count, which for 8-bit mono at 8000 Hz is also the data size in bytes; for
        ' example, 5 seconds gives 40000 bytes.
        Dim n As Integer = 8000 * seconds
        Using w As New BinaryWriter(IO.File.Create(file))
            ' The RIFF size counts everything after this field: 4 bytes for "WAVE", 24 for the fmt
            ' chunk and 8 for the data chunk header, plus n. For 5 s that is 36 + 40000 = 40036.
            w.Write(Text.Encoding.ASCII.GetBytes("RIFF")) : w.Write(36 + n)
            w.Write(Text.Encoding.ASCII.GetBytes("WAVEfmt ")) : w.Write(16)
            ' The fmt fields in order: PCM format 1, one channel, 8000 samples/s, byte rate 8000
            ' (8000 × 1 channel × 1 byte), block align 1, and 8 bits per sample.
            w.Write(CShort(1)) : w.Write(CShort(1)) : w.Write(8000) : w.Write(8000) : w.Write(CShort(1)) : w.Write(CShort(8))
            w.Write(Text.Encoding.ASCII.GetBytes("data")) : w.Write(n)
            ' 8-bit PCM is unsigned, so 128 is the midpoint and the whole file is silence.
            w.Write(Enumerable.Repeat(CByte(128), n).ToArray())
        End Using
    End Sub

    ''' <summary>
    ''' A sync-folder library (type iTunes) holding the album "Blue" with the given song files, in order.
    ''' </summary>
    Public Function SyncFolderAlbum(ByVal ParamArray files() As String) As MediaLibrarySelection
        ' A fresh GUID-named folder per call, so each test gets its own library and runs never
        ' read each other's files.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "syncplayer-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Path.Combine(folder, "Library"))
        Dim songs As String = ""
        For i As Integer = 0 To files.Length - 1
            ' ID and Track are the 1-based position of the file in the argument list, so the
            ' argument order becomes the album's track order. Every song gets Duration 5000.
            songs &= String.Format("<Song ID=""{0}"" Title=""{1}"" Album=""Blue"" AlbumID=""alb-blue"" Artists=""The Band"" Genres=""Rock"" Duration=""{2}"" Location=""{3}"" Track=""{0}"" />",
                                   i + 1, Path.GetFileNameWithoutExtension(files(i)), 5000, files(i))
        Next
        File.WriteAllText(Path.Combine(folder, "Library", "Home.xml"), "<Library ID=""library-1"" Name=""Home"" Type=""iTunes"" Version=""1""><Songs>" & songs & "</Songs></Library>")
        ' The existing iTunes library is removed before the sync folder is changed and the library
        ' enabled again, so the new Home.xml is the one that gets loaded.
        MediaLibrary.RemoveMediaLibrary(MediaItemTypeEnum.iTunes)
        MediaLibrary.LanraLorSyncFolder = folder
        MediaLibrary.EnableMediaLibrary(MediaItemTypeEnum.iTunes) = True
        Return New MediaLibrarySelection(MediaItemTypeEnum.iTunes) With {.MediaLibraryID = MediaLibrary.iTunesLibraryID, .SelectionType = MediaLibrarySelectionEnum.ByAlbum, .Album = "Blue"}
    End Function

    ''' <summary>
    ''' Checks the condition every 50 ms. If it still fails after the given number of seconds (10 by
    ''' default), it throws TimeoutException, so a stuck player fails the test instead of hanging
    ''' it.
    ''' </summary>
    Public Sub WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 10)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        While Not condition()
            If sw.Elapsed.TotalSeconds > seconds Then Throw New TimeoutException("condition not met in time")
            Threading.Thread.Sleep(50)
        End While
    End Sub
End Module

''' <summary>
''' Tests in the same xUnit collection never run in parallel. These tests build a demo matrix on the
''' shared BaseGlobals.RootObj.
''' </summary>
<Collection("Devices object tree")>
Public Class PlayerTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new class instance per test, so each test gets its own demo matrix.
    ''' </summary>
    Private ReadOnly demo As New LanraLorDemo(BaseGlobals.RootObj)

    Public Sub New()
        demo.Init()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The first four sources are closed as media player sources before the demo is disposed.
        ' The cast means each of them must be an AVSource_WMP.
        For i As Integer = 0 To 3
            DirectCast(demo.Sources(i), AVSource_WMP).Close()
        Next
        demo.Dispose()
    End Sub

    <Fact>
    Public Sub AnAlbumOfTheSyncFolderLibraryPlaysPausesSkipsRepeatsAndStopsOnTheSoundDevice()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "songs-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        Dim files As String() = {"One", "Two", "Three"}.Select(Function(t) Path.Combine(folder, t & ".wav")).ToArray()
        For Each f As String In files
            MakeSilentWav(f, 5)
        Next
        Dim selection As MediaLibrarySelection = SyncFolderAlbum(files)
        Dim player As Devices.MediaPlayer.Player = DirectCast(demo.Sources(0), AVSource_WMP).Player
        ' the song is up once the sound device plays it
        Dim playing As Action(Of String) = Sub(title)
                                               WaitFor(Function() player.Title = title AndAlso player.IsSongPlaying)
                                               Threading.Thread.Sleep(300)
                                           End Sub

        ' AddToNowPlayingList returns the number of songs queued: all three tracks of album
        ' "Blue".
        Assert.Equal(3, player.AddToNowPlayingList(selection, False, True))
        playing("One")
        Assert.Equal("The Band", player.Artist)
        Assert.Equal("Blue", player.Album)
        Assert.Equal(5, player.Duration)
        Assert.Equal(NowPlayingStatusEnum.Playing, player.PlayerStatus)

        ' another source on the same sound device closing leaves this one's song playing
        DirectCast(demo.Sources(1), AVSource_WMP).Close()
        ' Seek to 3 s, pause, then wait 700 ms. Progress still reading 3 shows that the pause
        ' really stopped playback.
        player.SetPosition(3)
        Assert.Equal(3, player.Progress)
        player.PauseMusic()
        Assert.True(player.IsPaused())
        Threading.Thread.Sleep(700)
        Assert.Equal(3, player.Progress)
        player.PlayMusic()
        Assert.Equal(NowPlayingStatusEnum.Playing, player.PlayerStatus)

        player.NextMusic()
        playing("Two")
        player.PreviousMusic()
        playing("One")

        ' at the end of the queue, repeat starts it again from the first song
        player.NowPlayingSkipToSongByIndex(2)
        playing("Three")
        ' With repeat on, Next from the last song wraps to index 0, "One", instead of ending the
        ' queue.
        player.Repeat = RepeatModeEnum.RepeatOn
        player.NextMusic()
        playing("One")

        ' shuffle keeps the song playing at the head of the queue
        player.Shuffle = True
        Assert.Equal(0, player.GetNowPlayingSongIndex())
        Assert.Equal(3, player.GetNowPlayingListCount())

        ' After a stop, Title becomes Nothing. The test waits for that because the stop takes
        ' effect on the player's own thread.
        player.StopMusic(False)
        WaitFor(Function() player.Title Is Nothing)
        Assert.Equal(NowPlayingStatusEnum.Stopped, player.PlayerStatus)
        Assert.False(player.IsSongPlaying)
    End Sub

    <Fact>
    Public Sub DeletingThePausedSongReturnsAndLeavesTheRestOfTheQueue()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "songs-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        Dim files As String() = {"One", "Two"}.Select(Function(t) Path.Combine(folder, t & ".wav")).ToArray()
        For Each f As String In files
            MakeSilentWav(f, 5)
        Next
        Dim player As Devices.MediaPlayer.Player = DirectCast(demo.Sources(0), AVSource_WMP).Player
        Assert.Equal(2, player.AddToNowPlayingList(SyncFolderAlbum(files), False, True))
        WaitFor(Function() player.Title = "One" AndAlso player.IsSongPlaying)
        player.PauseMusic()
        Assert.True(player.IsPaused())

        ' DeleteSong runs on a pool thread with a 5 s limit. If it blocks while the song is
        ' paused, the assertion fails and the test moves on instead of hanging.
        Assert.True(Task.Run(Sub() player.DeleteSong(0)).Wait(5000), "DeleteSong did not return")
        ' Deleting index 0 leaves only "Two" in the queue.
        Assert.Equal(1, player.GetNowPlayingListCount())
        player.StopMusic(False)
    End Sub
End Class
