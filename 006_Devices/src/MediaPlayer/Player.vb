Imports System.Runtime.Serialization.Formatters.Binary
Imports Devices.WMPInterface
Imports Devices.AudioRenderer
Imports ApplicationGlobals.Globals
Imports System.Threading
Imports System.Timers
Imports System.Configuration
Imports LanraLor.MusicServices
Namespace MediaPlayer
''' <summary>
''' Player drives one audio source. A background thread polls CurrentPlayerMode every 100 ms and
''' plays items from the NowPlaying queue through the renderer that GetPlayer picks. Public methods,
''' renderer notifications and timers only change the mode and flag fields that this thread reads.
''' Status is reported through the shared events declared below.
''' </summary>
Public Class Player
    ''' <summary>
    ''' Shared across every Player. It starts at 1 and each constructor adds 1, so after three
    ''' players have been built it holds 4.
    ''' </summary>
    Private Shared InstanceCount As Integer = 1

    ''' <summary>
    ''' One shared configuration that GetPlayer asks to map a file extension, or the key "net", to a
    ''' MediaPlayerTypeEnum value.
    ''' </summary>
    Private Shared MPConfig As New Devices.MediaPlayer.Configuration.MediaPlayerConfig

    ''' <summary>
    ''' Runs BackgroundPlayer for the life of the instance. Close waits briefly for it to end and
    ''' aborts it if it is still running.
    ''' </summary>
    Dim PlayerThread As Threading.Thread
    Dim IsWMPlayer As Boolean = True
    ''' <summary>
    ''' Set only when the source type is "WMP". GetVolumeLevels relies on it before casting currWMP
    ''' to BassPlayer.
    ''' </summary>
    Dim IsBassPlayer As Boolean = False
    Dim _Source As Devices.AVMatrixSwitch.AVSource_AudioPlayer
    Dim _Matrix As Devices.AVMatrixSwitch.AVMatrixSwitchBase
    ''' <summary>
    ''' Playing is the first PlayerMode member, so a new player starts in Playing. On its first pass
    ''' the thread looks for a song. If the queue yields ID 0, the end-of-list branch switches the
    ''' mode to Stopped.
    ''' </summary>
    Dim CurrentPlayerMode As PlayerMode
    ''' <summary>
    ''' ID of the queue item chosen by the player thread. Zero means none, and FindNextSongToPlay
    ''' then starts from the first queued item. Stop and retry actions reset it to zero.
    ''' </summary>
    Dim CurrentSongID As Integer
    ''' <summary>
    ''' Position of the current song in the NP queue. DeleteSong moves it down when an earlier entry
    ''' is removed so that it still points at the same song.
    ''' </summary>
    Dim CurrentSongIndex As Integer
    ''' <summary>
    ''' Counted in 100 ms ticks by the wait loop in BackgroundPlayer, so 300 means 30 seconds.
    ''' ScrobbleTrack compares it against its thresholds and resets it only when it posts.
    ''' </summary>
    Dim CurrentSongPlayingTime As Integer
    ''' <summary>
    ''' Cleared by PrevMusic. FindNextSongToPlay reads it to step backwards and then sets it back to
    ''' True, so each PrevMusic affects one selection only.
    ''' </summary>
    Dim Forward As Boolean = True
    ''' <summary>
    ''' True while a renderer is playing the current item. The wait loop in BackgroundPlayer ends
    ''' when this goes False. That happens on renderer "COMPLETED"/"STOPPED" or error messages, and
    ''' in the stop/retry branch of PlayerControl.
    ''' </summary>
    Dim SongPlaying As Boolean
    ''' <summary>
    ''' Set together with SkipSongID by NowPlayingSkipToSongByIndex. The player thread then plays
    ''' SkipSongID instead of asking FindNextSongToPlay, and clears the flag.
    ''' </summary>
    Dim skip As Boolean
    Dim SkipSongID As Integer
    ''' <summary>
    ''' Incremented by the player thread each time it selects a song. DeleteSong waits for it to
    ''' change to know the thread has moved off the song being removed.
    ''' </summary>
    Dim SongSelectCount As Integer
    ''' <summary>
    ''' Both totals are recomputed by CalculateTotalItemsAndDuration after every queue change. They
    ''' are not maintained incrementally.
    ''' </summary>
    Dim _TotalItems As Integer
    Dim _TotalTime As Integer

    ''' <summary>
    ''' The last state sent to the keypad display. The player thread compares against it so that
    ''' each state is sent once rather than on every 100 ms poll.
    ''' </summary>
    Dim _LastDisplayTrackInfoState As Devices.AVMatrixSwitch.PlayerStateEnum = Devices.AVMatrixSwitch.PlayerStateEnum.Normal
    ''' <summary>
    ''' The selections that built the current queue. SaveMusicSelections serializes them, and
    ''' RestartMusic rebuilds the queue from the saved copy.
    ''' </summary>
    Dim _MusicSelections As New ArrayList

    ''' <summary>
    ''' These events are Shared, so one handler receives them from every Player. Handlers with a
    ''' sender parameter get _Source to tell the players apart. The two scrobble events carry only
    ''' the media item.
    ''' </summary>
    Public Shared Event ScrobbleTrackNowPlayingEvent(ByVal MediaItem As WMPInterface.MediaItemTrackOrStream)
    Public Shared Event ScrobbleTrackCompletedEvent(ByVal MediaItem As WMPInterface.MediaItemTrackOrStream)
    Public Shared Event MediaPlayerError(ByVal Sender As Devices.AVMatrixSwitch.AVSource, ByVal e As MediaPlayerErrorEventArgs)

    Public Shared Event MediaPlayerSongCompleted(ByVal Sender As Devices.AVMatrixSwitch.AVSource, ByVal e As MediaPlayerSongCompletedEventArgs)
    Public Shared Event MediaPlayerStatusChange(ByVal sender As Devices.AVMatrixSwitch.AVSource, ByVal e As MediaPlayerChangeEventArgs)
    Public Shared Event MediaPlayerMusicLevel(ByVal sender As Devices.AVMatrixSwitch.AVSource, ByVal RightChannel As Integer, ByVal LeftChannel As Integer)


    ''' <summary>
    ''' The ordered, optionally shuffled queue of items. It is shared by the player thread and the
    ''' public queue methods.
    ''' </summary>
    Dim NP As NowPlaying

    ''' <summary>
    ''' The two renderers are injected by the caller. currWMP is whichever one GetPlayer chose for
    ''' the current item. The constructor seeds it from the source type.
    ''' </summary>
    Dim BassWMP As AudioRenderer.AudioPlayer
    Dim BarixMP3 As AudioRenderer.AudioPlayer
    Dim currWMP As AudioRenderer.AudioPlayer


    Dim currLocation As String = Nothing
    Dim currMediaItem As MediaItemTrackOrStream
    Dim currMetaData As AudioRenderer.MediaMetaData
    ''' <summary>
    ''' Images for stream items. Picture returns the first one as JPEG bytes, and every stop clears
    ''' the list.
    ''' </summary>
    Dim currPict As New ArrayList
    Dim ClearQueue As Boolean
    ''' <summary>
    ''' The flags below are defaults. Each can be overridden by an appSettings key of the same name
    ''' read in the constructor.
    ''' </summary>
    Dim UpdateMetaDataFromMusicService As Boolean = True
    Dim EnableNowPlayingImages As Boolean = True
    Dim EnableMetaDataSync As Boolean = True
    Dim ReInitDriver As Boolean = False
    Private appTerminating As Boolean = False

    ''' <summary>
    ''' One-shot 5000 ms timer, restarted on every metadata notification. UpdateStreamMetaData
    ''' therefore runs once, 5 s after the last change in a burst.
    ''' </summary>
    Dim WithEvents UpdateMetaDataTimer As New System.Timers.Timer
    ''' <summary>
    ''' Configured number of retries for a failing network stream. A value of -1 retries without
    ''' limit, and 0 stops on the first error.
    ''' </summary>
    Dim NetworkStreamRetryCount As Integer = 0
    ''' <summary>
    ''' Remaining retries in the current failure series. It is refilled from NetworkStreamRetryCount
    ''' on any completed or stopped playback and when a stream gives up.
    ''' </summary>
    Dim CurrentNetworkStreamRetryCount As Integer = 0
    ''' <summary>
    ''' Delay before a retry, in seconds. It is multiplied by 1000 for RetryTimeout, and 0 or less
    ''' retries immediately.
    ''' </summary>
    Dim NetworkStreamRetryDelay As Integer = 10
    ''' <summary>
    ''' One-shot timer whose Elapsed handler issues PlayMusic after the retry delay. PlayerControl
    ''' stops it first on every action, so any user action cancels a pending retry.
    ''' </summary>
    Dim WithEvents RetryTimeout As New System.Timers.Timer

    Public Sub New(ByVal source As AVMatrixSwitch.AVSource, ByVal BassPlayer As AudioRenderer.AudioPlayer, ByVal BarixPlayer As AudioRenderer.AudioPlayer)

        _Source = source
        ' The matrix is the source's grandparent object. All keypad display calls and capability
        ' checks go through it.
        _Matrix = source.Parent.Parent

        NP = New NowPlaying

        Me.BassWMP = BassPlayer
        Me.BarixMP3 = BarixPlayer

        ' Each appSettings key is optional: a missing key keeps the field's default. A present
        ' value that CBool or CInt cannot convert throws out of the constructor.
        If Not (ConfigurationManager.AppSettings("ClearQueueAfterPlaybackCompleted") Is Nothing) Then
            ClearQueue = CBool(ConfigurationManager.AppSettings("ClearQueueAfterPlaybackCompleted"))
        End If

        If Not (ConfigurationManager.AppSettings("UpdateMetaDataFromMusicService") Is Nothing) Then
            UpdateMetaDataFromMusicService = CBool(ConfigurationManager.AppSettings("UpdateMetaDataFromMusicService"))
        End If

        If Not (ConfigurationManager.AppSettings("EnableNowPlayingImages") Is Nothing) Then
            EnableNowPlayingImages = CBool(ConfigurationManager.AppSettings("EnableNowPlayingImages"))
        End If

        If Not (ConfigurationManager.AppSettings("NetworkStreamRetryCount") Is Nothing) Then
            NetworkStreamRetryCount = CInt(ConfigurationManager.AppSettings("NetworkStreamRetryCount"))
        End If
        ' The retry budget starts full, so the first stream failure gets the whole configured
        ' count.
        CurrentNetworkStreamRetryCount = NetworkStreamRetryCount

        If Not (ConfigurationManager.AppSettings("NetworkStreamRetryDelay") Is Nothing) Then
            NetworkStreamRetryDelay = CInt(ConfigurationManager.AppSettings("NetworkStreamRetryDelay"))
        End If

        If Not (ConfigurationManager.AppSettings("EnableMetaDataSync") Is Nothing) Then
            EnableMetaDataSync = CBool(ConfigurationManager.AppSettings("EnableMetaDataSync"))
        End If

        ' A "WMP" source plays through the BassWMP renderer and also listens for its stream
        ' metadata and driver reinitialization events. Any other source type uses BarixMP3 and
        ' only its player notifications.
        If (_Source.Type = "WMP") Then
            AddHandler CType(Me.BassWMP, Devices.AudioRenderer.BassPlayer).NotifyMetaDataChangedEvent, New Devices.AudioRenderer.BassPlayer.NotifyMetaDataChangedEventEventHandler(AddressOf MetaDataChangedHandler)
            ' ReInitializeDriverEvent is a shared event, so every WMP-type Player sets its own
            ' ReInitDriver flag when it fires.
            AddHandler Devices.AudioRenderer.BassPlayer.ReInitializeDriverEvent, New Devices.AudioRenderer.BassPlayer.ReInitializeDriverEventEventHandler(AddressOf ReinitializeDriverEventHandler)
            currWMP = BassPlayer
            IsBassPlayer = True
            AddHandler BassPlayer.NotifyPlayerEvent, New Devices.AudioRenderer.AudioPlayer.NotifyPlayerEventEventHandler(AddressOf PlayerNotificationEventHandler)
        Else
            currWMP = BarixPlayer
            AddHandler BarixPlayer.NotifyPlayerEvent, New Devices.AudioRenderer.AudioPlayer.NotifyPlayerEventEventHandler(AddressOf PlayerNotificationEventHandler)
        End If

        InstanceCount += 1


        ' Only volume and balance changes made by the program are acted on.
        ' SrcVolumeBalanceChangedHandler filters by ChangeBy and property name.
        AddHandler _Source.NotifyPropertyChanged, New Devices.BaseObjects.BaseObject.NotifyPropertyChangedEventHandler(AddressOf SrcVolumeBalanceChangedHandler)
        ' Shared event raised for every docked device. The handler removes queued items whose
        ' media library ID matches the one that was undocked.
        AddHandler Devices.iPod.iPodDevice.iPodDockedStatusChanged, New Devices.iPod.iPodDevice.iPodDockedStatusChangedEventHandler(AddressOf iPodDockedStatusChangedHandler)
        UpdateMetaDataTimer.AutoReset = False
        UpdateMetaDataTimer.Interval = 5000

        ' The thread starts at the end of the constructor because BackgroundPlayer reads NP, the
        ' renderers, _Matrix and the configuration fields on its first pass.
        PlayerThread = New Threading.Thread(New System.Threading.ThreadStart(AddressOf BackgroundPlayer))
        PlayerThread.Name = "Player"
        PlayerThread.Start()

    End Sub

#Region "Desctructors"
    ''' <summary>
    ''' Returns the Bass renderer's music level only when this is a Bass player with a song playing
    ''' and a renderer assigned. In every other case it returns 0.
    ''' </summary>
    Public Function GetVolumeLevels() As Integer

        If IsBassPlayer Then
            If SongPlaying Then
                If Not currWMP Is Nothing Then
                    Dim bassWMP As Devices.AudioRenderer.BassPlayer
                    bassWMP = currWMP
                    Return bassWMP.GetMusicVolumeLevel
                End If
            End If
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Runs on the renderer's event thread and only sets a flag. The actual reinitialization
    ''' happens on the player thread once its wait loop sees the flag.
    ''' </summary>
    Sub ReinitializeDriverEventHandler(ByVal sender As Object, ByVal e As EventArgs)
        ReInitDriver = True
    End Sub
    ''' <summary>
    ''' Called from BackgroundPlayer after its wait loop. StopMusic(True) keeps the saved selections
    ''' file, clears SongPlaying and sets CurrentSongID to 0, which is why the earlier value is
    ''' captured first. PlayMusic afterwards only sets the mode back to Playing. With the ID at 0,
    ''' the next pass starts from the queue's first item.
    ''' </summary>
    Sub ReInitializeDriver()

        Dim WasSongPlaying As Boolean = SongPlaying
        Log("Stopping player before Re-initializing the driver")
        StopMusic(True)
        Dim BassWMP As Devices.AudioRenderer.BassPlayer
        BassWMP = CType(Me.BassWMP, BassPlayer)
        BassWMP.ReInitializeDevice()
        If WasSongPlaying Then
            Log("Restarting player after Re-initializing the driver")
            PlayMusic()
        End If
        ' Cleared only after the device has been reinitialized. The next song's wait loop would
        ' exit at once while it is still True.
        ReInitDriver = False


    End Sub
    ''' <summary>
    ''' Restarting the one-shot timer debounces metadata bursts. Three notifications 1 s apart
    ''' produce one update 5 s after the third.
    ''' </summary>
    Public Sub MetaDataChangedHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        UpdateMetaDataTimer.Stop()
        UpdateMetaDataTimer.Start()
    End Sub
    Private Sub UpdateMetaDataTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles UpdateMetaDataTimer.Elapsed
        UpdateStreamMetaData()
    End Sub

    ''' <summary>
    ''' Runs on the timer thread. It copies the stream's tags into currMediaItem, detects a track
    ''' change, and scrobbles the previous track from a snapshot.
    ''' </summary>
    Sub UpdateStreamMetaData()

        ' Static, so the same object survives between calls and holds the previous track's fields
        ' for the change comparison below.
        Static av As New MediaItemTrackOrStream(MediaLibrary.WinLibId, MediaItemFlagsEnum.StreamItem)

        ' Metadata is always read from the Bass renderer. This handler is only subscribed for
        ' "WMP" sources, which use that renderer.
        currMetaData = CType(BassWMP, BassPlayer).GetMetaDataFromStream

        If (Not currMediaItem Is Nothing) And (Not currMetaData Is Nothing) Then

            ' The snapshot must be taken before the tags overwrite currMediaItem, or the change
            ' test below could never see a difference.
            With av
                .Album = currMediaItem.Album
                .Artists = currMediaItem.Artists
                .Duration = currMediaItem.Duration
                .ID = currMediaItem.ID
                .LastPlayed = currMediaItem.LastPlayed
                .Title = currMediaItem.Title
            End With

            With currMetaData
                Select Case .EncodedBy
                    ' Stream tags of this kind carry album, artist, title and genre, and all four
                    ' replace the item's values.
                    Case MetaDataEncodedByEnum.icy
                        currMediaItem.Album = .Album
                        currMediaItem.Artists = .Artist
                        currMediaItem.Title = .Title
                        currMediaItem.Genres = .Genre

                    Case MetaDataEncodedByEnum.wma
                        ' PC-MC specific attempt to query what is playing
                        ' at the MusicService (assuming that it is reporting the now
                        ' playing.... (Not luck).  Use the track number (station ID) of
                        ' the currently playing not to lookup the artist and track.

                        If UpdateMetaDataFromMusicService And Not NP.GetMetaDataFromStream Then
                            ' Replaces currMediaItem with the queue entry looked up at
                            ' CurrentSongIndex, with the second argument True. Otherwise only the
                            ' stream title is kept and the other fields are blanked.
                            currMediaItem = NP.GetNowPlayingItem(CurrentSongIndex, True)
                        Else
                            currMediaItem.Album = ""
                            currMediaItem.Artists = ""
                            currMediaItem.Title = .Title
                            currMediaItem.Genres = ""
                        End If

                End Select
            End With
            ' Stamped on every update, so LastPlayed reflects the latest metadata change rather
            ' than the start of the stream.
            currMediaItem.LastPlayed = Now

            With av
                ' A change is either a differing artist or a differing title. A snapshot of
                ' "A"/"X" followed by tags "A"/"Y" counts as a new track. ScrobbleTrack then
                ' judges the old track from the snapshot using the accumulated play time.
                If (.Artists <> currMediaItem.Artists) Or (.Title <> currMediaItem.Title) Then
                    ' The track changed.
                    ScrobbleTrack(av)

                    ' The now-playing event is raised only when both artist and title are known.
                    If (Not currMediaItem.Artists Is Nothing) And (Not currMediaItem.Title Is Nothing) Then
                        RaiseEvent ScrobbleTrackNowPlayingEvent(currMediaItem)
                    End If
                    If (EnableNowPlayingImages) Then
                        currMediaItem.ArtistImagePictsAvailable = MusicInfo.MusicInfo.GetArtistImages(currMediaItem.Artists)
                    End If
                End If
            End With

        End If

        ' Raised on every call, even when no item or metadata was available, so listeners refresh
        ' their displays.
        RaiseEvent MediaPlayerStatusChange(Me._Source, New MediaPlayerChangeEventArgs(MediaPlayerStateChangeEnum.MetaDataChange))

    End Sub
#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' Reacts only when the program changed this player's own source and the property is its volume
    ''' or balance. User-driven changes and other sources are ignored.
    ''' </summary>
    Public Sub SrcVolumeBalanceChangedHandler(ByVal source As BaseObjects.BaseObject, ByVal e As BaseObjects.PropertyChangedEvent)
        If e.ChangeBy = BaseObjects.ChangedByEnum.Program Then
            If CType(source, AVMatrixSwitch.AVSource) Is _Source Then
                Select Case e.PropertyName
                    Case "Source Volume", "Source Balance"
                        SetVolumeAndBalance()
                End Select
            End If
        End If
    End Sub
    ''' <summary>
    ''' Pushes the source's balance and volume to the current renderer, only when the matrix is the
    ''' MultiSource_MediaPlayer model. The player thread calls it after each PlaySong because the
    ''' renderer can change between items.
    ''' </summary>
    Public Sub SetVolumeAndBalance()

        If Not Matrix Is Nothing Then
            If Matrix.ManufacturerModel.Value = AVMatrixSwitch.MatrixTypes.MultiSource_MediaPlayer Then
                If Not currWMP Is Nothing Then
                    currWMP.Balance = _Source.SrcBalance.Value
                    currWMP.Volume = _Source.SrcVolume.Value
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Walks the queue from the end so that deleting entry i - 1 does not shift entries still to be
    ''' visited. With five items where entries 1 and 3 match, it deletes 3 and then 1. Exceptions
    ''' are logged and the remaining entries stay queued.
    ''' </summary>
    Public Sub iPodDockedStatusChangedHandler(ByVal e As Devices.iPod.iPodEventArgs)
        If e.Docked = False Then
            Try
                Dim i As Integer = NP.GetNowPlayingList.Count
                While i > 0
                    If NP.GetNowPlayingItemMediaLibraryID(i - 1) = e.ID Then
                        DeleteSong(i - 1)
                    End If
                    i -= 1
                End While
            Catch ex As Exception
                glbAppTracer.TraceEvent(TraceEventType.Error, 200, "Exception in iPodDockedStatusChangedHandler: " + ex.Message + vbCrLf + "Stack: " + ex.StackTrace)

            End Try
        End If
    End Sub
#End Region

#Region "Cleanup and Closingdesctructors"
    ''' <summary>
    ''' The order matters. appTerminating is set first so the player thread's loops end, and the
    ''' retry timer is stopped so it cannot restart playback. Handlers are removed from the shared
    ''' events so this instance no longer receives them. Only one renderer is closed: BassWMP when
    ''' present, otherwise BarixMP3.
    ''' </summary>
    Public Sub Close()
        Try
            Log("Closing Media Player: " & _Source.DisplayName.Value)
            appTerminating = True
            If Not RetryTimeout Is Nothing Then
                RetryTimeout.Stop()
            End If
            If IsSongPlaying Then
                StopMusic(True)
            End If

            RemoveHandler _Source.NotifyPropertyChanged, AddressOf SrcVolumeBalanceChangedHandler
            RemoveHandler Devices.iPod.iPodDevice.iPodDockedStatusChanged, AddressOf iPodDockedStatusChangedHandler
            RemoveHandler Devices.AudioRenderer.BassPlayer.ReInitializeDriverEvent, AddressOf ReinitializeDriverEventHandler


            If Not BassWMP Is Nothing Then
                RemoveHandler BassWMP.NotifyPlayerEvent, AddressOf PlayerNotificationEventHandler
                RemoveHandler CType(Me.BassWMP, BassPlayer).NotifyMetaDataChangedEvent, AddressOf MetaDataChangedHandler
                BassWMP.Close()
            ElseIf Not (BarixMP3 Is Nothing) Then
                RemoveHandler BarixMP3.NotifyPlayerEvent, AddressOf PlayerNotificationEventHandler
                BarixMP3.Close()
            End If

            ' Polls every 20 ms for up to 11 polls, about 220 ms, for the thread to finish. If it
            ' is still alive it is aborted and given another 100 ms to end.
            If Not PlayerThread Is Nothing Then
                Dim i As Integer = 0
                While True
                    If Not PlayerThread.IsAlive Then
                        Exit While
                    End If
                    Threading.Thread.Sleep(20)
                    i += 1
                    If i > 10 Then
                        Exit While
                    End If
                End While
                If PlayerThread.IsAlive Then
                    PlayerThread.Abort()
                    PlayerThread.Join(100)
                End If
                PlayerThread = Nothing
            End If
            Log("Closed Media Player: " & _Source.DisplayName.Value)

        Catch ex As Exception
            ' Any failure during shutdown is logged and not rethrown, so callers closing several
            ' players continue with the rest.
            Log("Exception in Player.Close(): " + ex.ToString())
        End Try
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property NowPlaying() As NowPlaying
        Get
            Return NP
        End Get
    End Property

    Public ReadOnly Property Matrix() As AVMatrixSwitch.AVMatrixSwitchBase
        Get
            Return _Matrix
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return _Source.DisplayName.Value
        End Get
    End Property

#Region "Player States"
    ''' <summary>
    ''' Assigning True re-sorts the queue even when shuffle is already on, so this reshuffles in
    ''' place.
    ''' </summary>
    Public Sub ReShuffle()
        Shuffle = True
    End Sub
    ''' <summary>
    ''' The setter stores the value on the source and re-sorts NP around NowPlayingSongIndex, which
    ''' is -1 when nothing is playing. It then refreshes the keypad display and notifies listeners.
    ''' </summary>
    Public Property Shuffle() As Boolean
        Get
            Return _Source.Shuffle.Value
        End Get
        Set(value As Boolean)
            _Source.Shuffle(BaseObjects.ChangedByEnum.Program) = value
            NP.SortNowPlayingList(value, NowPlayingSongIndex)
            If (Matrix.Capabilities And AVMatrixSwitch.MatrixCapabilityFlags.Keypad_DisplayTrackStatus) <> 0 Then
                Matrix.DisplayTrackProgress(_Source.SourceID.Value, _LastDisplayTrackInfoState, (Duration * 10), (Progress * 10))
            End If
            RaiseEvent MediaPlayerStatusChange(_Source, New MediaPlayerChangeEventArgs(MediaPlayerStateChangeEnum.MetaDataChange))
        End Set
    End Property
    ''' <summary>
    ''' FindNextSongToPlay also writes this property, turning RepeatOnceOnly into RepeatOff after
    ''' one wrap-around.
    ''' </summary>
    Public Property Repeat() As AVMatrixSwitch.RepeatModeEnum
        Get
            Return _Source.RepeatEx.Value
        End Get
        Set(value As AVMatrixSwitch.RepeatModeEnum)
            _Source.RepeatEx(BaseObjects.ChangedByEnum.Program) = value
            If (Matrix.Capabilities And AVMatrixSwitch.MatrixCapabilityFlags.Keypad_DisplayTrackStatus) <> 0 Then
                Matrix.DisplayTrackProgress(_Source.SourceID.Value, _LastDisplayTrackInfoState, Duration * 10, Progress * 10)
            End If
            RaiseEvent MediaPlayerStatusChange(_Source, New MediaPlayerChangeEventArgs(MediaPlayerStateChangeEnum.MetaDataChange))
        End Set
    End Property
#End Region

#Region "Track Info Properties"
    ''' <summary>
    ''' Returns 0 when no item is current.
    ''' </summary>
    Public ReadOnly Property Type() As Remote.MediaItemTypeEnum
        Get
            If Not (currMediaItem Is Nothing) Then
                Return currMediaItem.Type
            Else
                Return 0
            End If

        End Get
    End Property

    ''' <summary>
    ''' Network radio items are not MediaItemTrack, so they return Nothing instead of being cast.
    ''' </summary>
    Public ReadOnly Property Track() As String
        Get
            If Not (currMediaItem Is Nothing) Then
                If currMediaItem.Type <> Remote.MediaItemTypeEnum.iNetRadio Then
                    Return CType(currMediaItem, WMPInterface.MediaItemTrack).Track
                End If
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property AlbumCoverArtID() As String
        Get
            If Not (currMediaItem Is Nothing) Then
                Return currMediaItem.Artwork
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Default indexed property that returns artist image URLs meeting the given minimum size and
    ''' format. Without a current item or artist it returns Nothing.
    ''' </summary>
    Default Public ReadOnly Property GetNowPlayingImageURLs(ByVal MinWidth As Integer, ByVal MinHeight As Integer, ByVal PictFormat As Remote.PictureFormatEnum) As List(Of String)
        Get
            If Not (currMediaItem Is Nothing OrElse (currMediaItem.Artists Is Nothing)) Then
                Return MusicInfo.MusicInfo.GetArtistImagesURLs(currMediaItem.Artists, MinWidth, MinHeight, PictFormat)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Released() As String
        Get
            If Not (currMediaItem Is Nothing) Then
                If currMediaItem.Type <> Remote.MediaItemTypeEnum.iNetRadio Then
                    Return CType(currMediaItem, WMPInterface.MediaItemTrack).Released
                End If
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Library items return artwork from the artwork cache by their Artwork key. Radio items
    ''' re-encode the first stored image as JPEG, or return Nothing when there is none.
    ''' </summary>
    Public ReadOnly Property Picture() As Byte()

        Get


            If Not (currMediaItem Is Nothing) Then
                If (currMediaItem.Type <> Remote.MediaItemTypeEnum.iNetRadio) Then
                    Return WMPInterface.MediaLibrary.Artwork.Cache.GetArtworkFromCache(currMediaItem.Artwork)
                Else
                    If currPict.Count > 0 Then
                        Dim mstream As System.IO.MemoryStream = New System.IO.MemoryStream()
                        CType(currPict(0), Drawing.Image).Save(mstream, System.Drawing.Imaging.ImageFormat.Jpeg)
                        Dim b() As Byte = mstream.GetBuffer()
                        mstream.Close()
                        Return b
                    End If
                End If
            End If
            Return Nothing

        End Get
    End Property

    Public ReadOnly Property MediaLibraryID() As String
        Get

            If Not (currMediaItem Is Nothing) Then
                Return currMediaItem.MediaLibraryID
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get

            If Not (currMediaItem Is Nothing) Then
                Return currMediaItem.Title

            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Only radio items carry a description, read after casting to MusicServiceStreamItem.
    ''' </summary>
    Public ReadOnly Property StationDescription() As String
        Get
            If Not (currMediaItem Is Nothing) Then
                If currMediaItem.Type = Remote.MediaItemTypeEnum.iNetRadio Then
                    Return CType(currMediaItem, MusicServiceStreamItem).Description
                End If
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Album() As String
        Get
            If Not (currMediaItem Is Nothing) Then
                Return currMediaItem.Album
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property IsStreamURL() As Boolean
        Get
            If Not (currMediaItem Is Nothing) Then
                If currMediaItem.Type = Remote.MediaItemTypeEnum.iNetRadio Then
                    Return True
                End If
            End If

            Return False
        End Get
    End Property

    Public ReadOnly Property Artist() As String
        Get
            If Not (currMediaItem Is Nothing) Then
                Return currMediaItem.Artists
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Composer() As String
        Get
            If Not (currMediaItem Is Nothing) Then
                Return currMediaItem.Composers
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Conductor() As String
        Get
            If Not (currMediaItem Is Nothing) Then
                Return currMediaItem.Conductors
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Genre() As String
        Get
            If Not (currMediaItem Is Nothing) Then
                Return currMediaItem.Genres
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Zero unless a song is playing. Callers multiply it by 10 before passing it to
    ''' DisplayTrackProgress.
    ''' </summary>
    Public ReadOnly Property Duration() As Integer
        Get
            If (SongPlaying) Then
                If Not (currMediaItem Is Nothing) Then
                    Return currMediaItem.Duration
                End If
            End If


            Return 0
        End Get
    End Property

    Public ReadOnly Property ID() As String
        Get

            If Not (currMediaItem Is Nothing) Then
                Return currMediaItem.ID
            Else
                Return Nothing
            End If
        End Get
    End Property

#End Region


    ''' <summary>
    ''' The renderer's position, and zero when nothing is playing. Like Duration it is multiplied by
    ''' 10 for the keypad display.
    ''' </summary>
    Public ReadOnly Property Progress() As Integer
        Get
            If (SongPlaying) Then
                If Not (currWMP Is Nothing) And Not (currMediaItem Is Nothing) Then
                    Return currWMP.CurrentPosition
                End If
            End If
            Return 0
        End Get
    End Property

    Public ReadOnly Property TotalItems() As Integer
        Get
            Return _TotalItems
        End Get
    End Property
    Public ReadOnly Property TotalDuration() As Integer
        Get
            Return _TotalTime
        End Get
    End Property
    Public ReadOnly Property TotalProgress() As Integer
        Get
            Return 0
        End Get
    End Property
    Public ReadOnly Property IsSongPlaying() As Boolean
        Get
            Return SongPlaying
        End Get
    End Property
    ''' <summary>
    ''' Returns -1 when nothing is playing. Otherwise it is the current position in NP of
    ''' CurrentSongID.
    ''' </summary>
    Public ReadOnly Property NowPlayingSongIndex() As Integer
        Get
            Dim I As Integer = -1
            If (IsSongPlaying) Then
                I = NP.FindNowPlayingSongByID(CurrentSongID)
            End If
            Return I
        End Get
    End Property
    ''' <summary>
    ''' Ignored unless a song is playing. The keypad display gets the new position scaled by 10, and
    ''' listeners get a position change event.
    ''' </summary>
    Public Sub SetPosition(ByVal newPosition As Integer)
        If IsSongPlaying Then
            currWMP.SetPosition(newPosition)
            If (Matrix.Capabilities And AVMatrixSwitch.MatrixCapabilityFlags.Keypad_DisplayTrackStatus) <> 0 Then
                Matrix.DisplayTrackProgress(_Source.SourceID.Value, Devices.AVMatrixSwitch.PlayerStateEnum.Playing, currMediaItem.Duration * 10, newPosition * 10)
            End If
            RaiseEvent MediaPlayerStatusChange(_Source, New MediaPlayerChangeEventArgs(MediaPlayerStateChangeEnum.SongPositionChange))
        End If
    End Sub
#End Region

#Region "Player Methods"

    ''' <summary>
    ''' Playing must stay the first member because it is the default value of CurrentPlayerMode.
    ''' </summary>
    Private Enum PlayerMode
        Playing
        Stopped
        Paused
        WaitingToRetry
        Buffering
    End Enum
    Private Enum PlayerActions
        PlayMusic
        StopMusic
        PauseMusic
        NextMusic
        PrevMusic
        RetryMusic
    End Enum

    Public Sub PlayMusic()
        PlayerControl(PlayerActions.PlayMusic)
    End Sub

    ''' <summary>
    ''' With keepAutoRestartList False the saved selections file is deleted, so RestartMusic finds
    ''' nothing to restore.
    ''' </summary>
    Public Sub StopMusic(ByVal keepAutoRestartList As Boolean)
        If Not keepAutoRestartList Then
            DeleteMusicSelections()
        End If

        PlayerControl(PlayerActions.StopMusic)
    End Sub

    ''' <summary>
    ''' Rebuilds the queue from the saved selections without starting it. The matrix's
    ''' AutoResumeOnStartup is then called for this source ID. Failures are logged only.
    ''' </summary>
    Public Sub RestartMusic()
        Try
            Dim MList As List(Of Remote.MediaLibrarySelection)
            MList = LoadMusicSelections()
            If (Not MList Is Nothing) Then
                AddToNowPlayingList(MList, Remote.AddToQueueEnum.ReplaceAndPlayNow, False)
            End If
            _Matrix.AutoResumeOnStartup(_Source.SourceID.Value)
        Catch ex As Exception
            glbAppTracer.TraceEvent(Diagnostics.TraceEventType.Error, 200, "Exception in RestartMusic: " + ex.Message + vbCrLf + "Stack: " + ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Only FromIndex is range-checked here. ToIndex goes to NP unchanged, and the totals are
    ''' recomputed afterwards.
    ''' </summary>
    Public Sub MoveSong(ByVal FromIndex As Integer, ByVal ToIndex As Integer)

        If (FromIndex >= 0) And (FromIndex < NP.GetNowPlayingList.Count) Then
            NP.MoveNowPlayingItem(FromIndex, ToIndex)
            CalculateTotalItemsAndDuration()
        End If
    End Sub

    ''' <summary>
    ''' Deleting the only item stops playback, deletes the saved selections and clears the queue.
    ''' Deleting the current song first advances and then waits, in 100 ms steps, until the player
    ''' thread has selected another song or left Playing/Buffering. If the current index was 2 and
    ''' entry 2 is removed, the thread moves to index 3, which the decrement then shifts back to 2
    ''' for the same song.
    ''' </summary>
    Public Sub DeleteSong(ByVal index As Integer)

        If (index >= 0) And (index < NP.GetNowPlayingList.Count) Then
            If NP.GetNowPlayingList.Count = 1 Then
                StopMusic(False)
                NP.ClearNowPlayingList()
            Else
                If (CurrentSongIndex = index) Then
                    Dim SongPass As Integer = SongSelectCount
                    NextMusic()
                    Do
                        Threading.Thread.Sleep(100)
                    Loop While SongPass = SongSelectCount AndAlso (CurrentPlayerMode = PlayerMode.Playing Or CurrentPlayerMode = PlayerMode.Buffering)
                End If
                NP.DeleteNowPlayingItem(index)
                If CurrentSongIndex > index Then
                    CurrentSongIndex = CurrentSongIndex - 1
                End If
            End If
            CalculateTotalItemsAndDuration()

        End If
    End Sub

    ''' <summary>
    ''' Network radio cannot be paused, so the call is ignored for it. Otherwise PlayerControl
    ''' toggles between pause and play.
    ''' </summary>
    Public Sub PauseMusic()
        If (Me.Type <> Remote.MediaItemTypeEnum.iNetRadio) Then
            PlayerControl(PlayerActions.PauseMusic)
        End If
    End Sub

    Public Sub NextMusic()
        PlayerControl(PlayerActions.NextMusic)
    End Sub

    Public Sub PreviousMusic()
        PlayerControl(PlayerActions.PrevMusic)
    End Sub

    Public Function IsPaused() As Boolean
        Return CurrentPlayerMode = PlayerMode.Paused
    End Function

#End Region

#Region "Select which player to use"

    ''' <summary>
    ''' When SourceType is 6, network streams use the player configured for "net". Local or cached
    ''' files use the player configured for their extension, the text after the last dot, so
    ''' "track.flac" is looked up as "flac". Only a BassPlayer mapping returns a renderer. Other
    ''' source types use BarixMP3 for existing .mp3 files. A Nothing result makes the player thread
    ''' skip the item.
    ''' </summary>
    Private Function GetPlayer(ByVal Location As String, ByVal IsCached As Boolean) As Devices.AudioRenderer.AudioPlayer

        'Decision on which media player to use
        'Check source type
        '   if type =stream then
        '       -Get player based on network player settings 'net'
        '   else if type = local audio player then
        '       -Search config on file extension
        Dim mediaPlayer As Configuration.MediaPlayerTypeEnum = Configuration.MediaPlayerTypeEnum.NoPlayerDefined

        If (_Source.SourceType.Value = 6) Then
            If Not Location Is Nothing Then
                Dim netStream As Boolean = IsNetStream(Location)
                If netStream Then
                    mediaPlayer = MPConfig.GetMediaPlayerType("net")
                Else 'Not a net stream
                    ' Cached items are accepted without a file check because the path is only
                    ' copied to a temporary local file later.
                    If IsCached Or IO.File.Exists(Location) Then
                        Dim i As Integer = Location.LastIndexOf("."c)
                        If i <> -1 Then
                            Dim extension As String = Location.Substring(i + 1)
                            mediaPlayer = MPConfig.GetMediaPlayerType(extension)
                        End If
                    Else
                        mediaPlayer = Configuration.MediaPlayerTypeEnum.NoPlayerDefined
                    End If
                End If
            End If

            Select Case mediaPlayer
                'Return the player object
                Case Configuration.MediaPlayerTypeEnum.BassPlayer
                    Return BassWMP
            End Select
        Else
            If (IO.File.Exists(Location)) Then
                If (Location.EndsWith(".mp3", StringComparison.InvariantCultureIgnoreCase)) Then
                    Return BarixMP3
                End If
            End If
        End If

        'Default. No Player defined, return nothing
        Return Nothing
    End Function

    ''' <summary>
    ''' Case-insensitive test for the http, https, ftp, mms and rtsp scheme prefixes. Nothing is not
    ''' a stream.
    ''' </summary>
    Private Function IsNetStream(ByVal streamName As String) As Boolean
        If Not streamName Is Nothing Then
            If (streamName.StartsWith("http:", StringComparison.CurrentCultureIgnoreCase) Or
        streamName.StartsWith("https:", StringComparison.CurrentCultureIgnoreCase) Or
        streamName.StartsWith("ftp:", StringComparison.CurrentCultureIgnoreCase) Or
        streamName.StartsWith("mms:", StringComparison.CurrentCultureIgnoreCase) Or
        streamName.StartsWith("rtsp:", StringComparison.CurrentCultureIgnoreCase)) Then

                Return True

            End If
        End If

        Return False
    End Function

#End Region

#Region "Private Player methods"
    ''' <summary>
    ''' The play time is compared in 100 ms ticks. Streams, which have duration 0, post after more
    ''' than 300 ticks. Otherwise the threshold is half the duration, capped at 240 and raised to at
    ''' least 30, then times 10. Duration 200 needs over 1000 ticks, 600 needs over 2400, and 40
    ''' needs over 300. Duration / 2 is a Double, so 61 gives 30.5, which rounds to 30 on
    ''' assignment.
    ''' </summary>
    Private Sub ScrobbleTrack(ByVal mItem As WMPInterface.MediaItemTrackOrStream)
        Dim PostLastFM As Boolean = False

        If Not mItem Is Nothing Then

            ' Processing for last FM.
            ' Required final processing at the end of the track to sends the data to last fm tagged as played
            ' Parameters:  Length of the track or at least half of the track  (or a maximum of 4 minutes)
            ' and the track was played for half of the track length (or Min of 30 seconds, max of 4 minutes)

            If (mItem.Duration = 0) Then
                'Duration is Zero for Streamed media items
                If (CurrentSongPlayingTime > 300) Then  ' 30 Seconds
                    PostLastFM = True
                End If
            Else
                Dim PlayTime As Integer = Math.Min((mItem.Duration / 2), 240)
                PlayTime = Math.Max(30, PlayTime)
                If (CurrentSongPlayingTime > (PlayTime * 10)) Then
                    PostLastFM = True
                End If
            End If
            If PostLastFM Then
                ' Reset only when posting, so a continuous stream keeps accumulating time until a
                ' track change qualifies.
                CurrentSongPlayingTime = 0
                RaiseEvent ScrobbleTrackCompletedEvent(mItem)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The single loop that performs playback. Each pass sleeps 100 ms and acts on
    ''' CurrentPlayerMode. In Playing it selects, starts and then waits on one song per pass, and
    ''' when none is left it switches to Stopped. It ends only when appTerminating is set.
    ''' </summary>
    Private Sub BackgroundPlayer()
        Dim tempFileLocation As String = Nothing
        Dim netStream As Boolean
        Dim CachedLocation As Boolean = False

        Do
            Threading.Thread.Sleep(100)


            Select Case CurrentPlayerMode
                Case PlayerMode.Playing

                    ' A pending skip wins over the normal next-song logic and is consumed here.
                    If skip Then
                        CurrentSongID = SkipSongID
                        skip = False
                    Else
                        CurrentSongID = FindNextSongToPlay(CurrentSongID)
                    End If
                    SongSelectCount += 1

                    ' ID 0 means the queue is exhausted, with no repeat or no items, and is
                    ' handled by the end-of-list branch.
                    If (CurrentSongID <> 0) Then
                        Try
                            CurrentSongIndex = NP.FindNowPlayingSongByID(CurrentSongID)
                            currMediaItem = NP.GetNextPlayingItem(CurrentSongIndex, False)
                            If Not (currMediaItem Is Nothing) Then
                                CachedLocation = False
                                tempFileLocation = Nothing
                                ' Items from a phone or touch library must be copied to a local
                                ' file before they can play, so CachedLocation is set.
                                If (currMediaItem.Type = Remote.MediaItemTypeEnum.iPod) Then
                                    Dim aLibrary As Devices.WMPInterface.iPodMediaLibrary
                                    aLibrary = MediaLibrary.GetMediaLibraryByID(currMediaItem.MediaLibraryID)
                                    If aLibrary.IsIPhoneOrITouch Then
                                        'This is an iPod, it needs to be cached. 
                                        CachedLocation = True
                                    End If
                                End If
                                currWMP = GetPlayer(currMediaItem.FileOrStreamURL, CachedLocation)
                                If Not (currWMP Is Nothing) Then

                                    netStream = IsNetStream(currMediaItem.FileOrStreamURL)
                                    If netStream Then
                                        ' The item's library prepares a network stream before it
                                        ' is played, and its result replaces currMediaItem.
                                        currMediaItem = MediaLibrary.PrepareMediaItemForPlaying(currMediaItem.MediaLibraryID, currMediaItem)

                                    End If

                                    currLocation = currMediaItem.FileOrStreamURL
                                    ' Set before PlaySong, so a completion or error notification
                                    ' raised before PlaySong returns still clears it and ends the
                                    ' wait loop.
                                    SongPlaying = True

                                    If CachedLocation Then
                                        'This is likely an iPod or iTouch.  It needs to be cached to a local file
                                        Dim aLibrary As Devices.WMPInterface.iPodMediaLibrary
                                        aLibrary = MediaLibrary.GetMediaLibraryByID(currMediaItem.MediaLibraryID)
                                        ' The song is copied to a temporary file, which the
                                        ' Finally block deletes after playback.
                                        tempFileLocation = aLibrary.CacheIPodSong(currLocation)
                                        currWMP.PlaySong(tempFileLocation, currMediaItem.Duration, EnableMetaDataSync)
                                    Else
                                        'Play from the current location
                                        If netStream Then
                                            ' Listeners see Buffering while PlaySong opens the
                                            ' stream. Afterwards the mode returns to Playing only
                                            ' if nothing else, such as a stop, changed it
                                            ' meanwhile.
                                            CurrentPlayerMode = PlayerMode.Buffering
                                            RaiseEvent MediaPlayerStatusChange(_Source, New MediaPlayerChangeEventArgs(MediaPlayerStateChangeEnum.MetaDataChange))
                                        End If
                                        currWMP.PlaySong(currLocation, currMediaItem.Duration, EnableMetaDataSync)
                                        If CurrentPlayerMode = PlayerMode.Buffering Then
                                            CurrentPlayerMode = PlayerMode.Playing
                                        End If
                                    End If
                                    SetVolumeAndBalance()

                                    ' Network streams have no progress to show, so the keypad
                                    ' display is updated only for local items.
                                    If Not netStream Then
                                        If (Matrix.Capabilities And AVMatrixSwitch.MatrixCapabilityFlags.Keypad_DisplayTrackStatus) <> 0 Then
                                            Matrix.DisplayTrackProgress(_Source.SourceID.Value, Devices.AVMatrixSwitch.PlayerStateEnum.Playing, currMediaItem.Duration * 10, 0)
                                            _LastDisplayTrackInfoState = Devices.AVMatrixSwitch.PlayerStateEnum.Playing
                                        End If
                                    End If
                                    RaiseEvent MediaPlayerStatusChange(_Source, New MediaPlayerChangeEventArgs(MediaPlayerStateChangeEnum.MetaDataChange))

                                Else
                                    SongPlaying = False
                                End If
                            Else
                                SongPlaying = False
                            End If

                            CurrentSongPlayingTime = 0 ' Reset the "played" time
                            If SongPlaying Then
                                currMediaItem.LastPlayed = Now
                                RaiseEvent ScrobbleTrackNowPlayingEvent(currMediaItem)

                                ' Cleared first so the flag never carries over from the previous
                                ' item. The images event is raised only when artist images are
                                ' found.
                                currMediaItem.ArtistImagePictsAvailable = False
                                If (EnableNowPlayingImages) Then
                                    If MusicInfo.MusicInfo.GetArtistImages(currMediaItem.Artists) Then
                                        currMediaItem.ArtistImagePictsAvailable = True
                                        RaiseEvent MediaPlayerStatusChange(_Source, New MediaPlayerChangeEventArgs(MediaPlayerStateChangeEnum.NowPlayingImagesAvailableChange))
                                    End If
                                End If

                                ' Counts 100 ms ticks until the renderer reports the end, the
                                ' application closes, or a driver reinitialization is requested.
                                ' These ticks feed ScrobbleTrack.
                                While SongPlaying And Not appTerminating And Not ReInitDriver
                                    CurrentSongPlayingTime += 1
                                    Threading.Thread.Sleep(100)
                                End While

                                ScrobbleTrack(currMediaItem)

                                If ReInitDriver Then
                                    ReInitializeDriver()
                                End If
                            End If
                        Catch ex As Exception
                            glbAppTracer.TraceEvent(TraceEventType.Error, 200, "Exception in Background Player: " + ex.Message + vbCrLf + "Stack Trace: " + ex.StackTrace)
                        Finally
                            Try
                                ' Failures while deleting the temporary copy are ignored so that
                                ' they cannot stop the loop.
                                If CachedLocation And (Not tempFileLocation Is Nothing) Then
                                    System.IO.File.Delete(tempFileLocation)
                                End If
                            Catch ex As Exception
                            End Try

                        End Try
                    Else
                        ' End of queue: the keypad display is reset once and the mode becomes
                        ' Stopped. When ClearQueueAfterPlaybackCompleted is set, a non-empty queue
                        ' and its saved selections are removed.
                        If Not (_LastDisplayTrackInfoState = Devices.AVMatrixSwitch.PlayerStateEnum.Normal) Then
                            If (Matrix.Capabilities And AVMatrixSwitch.MatrixCapabilityFlags.Keypad_DisplayTrackStatus) <> 0 Then
                                Matrix.DisplayTrackProgress(_Source.SourceID.Value, Devices.AVMatrixSwitch.PlayerStateEnum.Normal, 0, 0)
                            End If
                            _LastDisplayTrackInfoState = Devices.AVMatrixSwitch.PlayerStateEnum.Normal
                        End If
                        CurrentPlayerMode = PlayerMode.Stopped
                        CurrentSongIndex = 0

                        currMediaItem = Nothing
                        currMetaData = Nothing
                        currLocation = Nothing
                        currPict.Clear()
                        If Not (_Source.Player Is Nothing) Then
                            If _Source.Player.TotalItems > 0 Then
                                If ClearQueue Then
                                    _Source.Player.ClearNowPlayingList()
                                    _Source.Player.DeleteMusicSelections()
                                End If
                            End If
                        End If

                        RaiseEvent MediaPlayerStatusChange(_Source, New MediaPlayerChangeEventArgs(MediaPlayerStateChangeEnum.MetaDataChange))
                    End If

                ' Runs on every stopped pass and clears the current song so that property getters
                ' report no item.
                Case PlayerMode.Stopped

                    If Not (_LastDisplayTrackInfoState = Devices.AVMatrixSwitch.PlayerStateEnum.Normal) Then
                        If (Matrix.Capabilities And AVMatrixSwitch.MatrixCapabilityFlags.Keypad_DisplayTrackStatus) <> 0 Then
                            Matrix.DisplayTrackProgress(_Source.SourceID.Value, Devices.AVMatrixSwitch.PlayerStateEnum.Normal, 0, 0)
                        End If
                        _LastDisplayTrackInfoState = Devices.AVMatrixSwitch.PlayerStateEnum.Normal
                    End If

                    CurrentSongID = 0
                    CurrentSongIndex = 0
                    currLocation = Nothing
                    currMediaItem = Nothing
                    currMetaData = Nothing
                    currPict.Clear()

                ' The display receives the Normal state with zero times while the recorded state
                ' becomes Paused, so the call is made once per pause.
                Case PlayerMode.Paused
                    If Not (_LastDisplayTrackInfoState = Devices.AVMatrixSwitch.PlayerStateEnum.Paused) Then
                        If (Matrix.Capabilities And AVMatrixSwitch.MatrixCapabilityFlags.Keypad_DisplayTrackStatus) <> 0 Then
                            Matrix.DisplayTrackProgress(_Source.SourceID.Value, AVMatrixSwitch.PlayerStateEnum.Normal, 0, 0)
                        End If
                        _LastDisplayTrackInfoState = Devices.AVMatrixSwitch.PlayerStateEnum.Paused
                    End If


                ' Nothing happens here. RetryTimeout or an explicit PlayMusic moves the player out
                ' of this mode.
                Case PlayerMode.WaitingToRetry
            End Select
        Loop Until appTerminating
    End Sub

    ''' <summary>
    ''' An ID of 0 starts at the first item, and an ID no longer in the queue returns 0 at once.
    ''' Items whose library is a continuous stream repeat the same ID. Others step one entry
    ''' forwards or backwards.
    ''' </summary>
    Private Function FindNextSongToPlay(ByVal LastSongID As Integer) As Integer
        Dim RetVal As Integer
        Dim li As Integer


        If LastSongID = 0 Then
            RetVal = NP.GetNowPlayingItemID(0)
        Else
            li = NP.FindNowPlayingSongByID(LastSongID)
            If (li = -1) Then
                Return 0
            End If

            ' When no library definition is found, RetVal stays 0 and the repeat check below
            ' decides whether playback wraps.
            Dim MediaLibraryObj As MediaLibraryDefinition = MediaLibrary.GetMediaLibraryDefinitionByID(NP.GetNowPlayingItemMediaLibraryID(li))
            If Not (MediaLibraryObj Is Nothing) Then
                If ((MediaLibraryObj.PlayerSettings And Remote.MusicServices.PlayerSettingsEnum.IsContinuousStream) = Remote.MusicServices.PlayerSettingsEnum.IsContinuousStream) Then
                    RetVal = LastSongID
                Else
                    If Forward Then
                        RetVal = NP.GetNowPlayingItemID(li + 1)
                    Else
                        RetVal = NP.GetNowPlayingItemID(li - 1)
                    End If
                End If
            End If
        End If

        'Process the repeat all and ending of the currently playing list
        If RetVal = 0 And (Repeat = AVMatrixSwitch.RepeatModeEnum.RepeatOn Or Repeat = AVMatrixSwitch.RepeatModeEnum.RepeatOnceOnly) Then
            ' With repeat on, running off either end wraps to the first item (forwards) or the
            ' last item (backwards). RepeatOnceOnly allows a single wrap before it turns itself
            ' off.
            If Forward Then
                RetVal = NP.GetNowPlayingItemID(0)
            Else
                RetVal = NP.GetNowPlayingItemID(NP.GetNowPlayingList.Count - 1)
            End If
            If Repeat = AVMatrixSwitch.RepeatModeEnum.RepeatOnceOnly Then
                'Turn off the Repeat All
                Repeat = AVMatrixSwitch.RepeatModeEnum.RepeatOff
            End If
        End If

        'reset to normal forward
        Forward = True
        Return RetVal
    End Function

    ''' <summary>
    ''' Runs on the renderer's thread. "COMPLETED" and "STOPPED" end the current song and refill the
    ''' retry budget. "PAUSED" and "PLAYING" are ignored. Any other message while a song is playing
    ''' is an error: it is reported, and for network streams it may be retried.
    ''' </summary>
    Private Sub PlayerNotificationEventHandler(ByVal sender As Devices.AudioRenderer.AudioPlayer, ByVal e As Devices.AudioRenderer.PlayerEvent)
        Select Case e.Message
            Case "COMPLETED", "STOPPED"
                SongPlaying = False
                CurrentNetworkStreamRetryCount = NetworkStreamRetryCount
            Case "PAUSED"
            Case "PLAYING"
            Case Else
                If SongPlaying Then
                    SongPlaying = False
                    RaiseEvent MediaPlayerError(_Source, New MediaPlayerErrorEventArgs(e.Code, e.Message, currMediaItem))
                    If Not currMediaItem Is Nothing Then
                        If IsNetStream(currLocation) Then
                            ' With a count of 3, the first three consecutive errors retry (3, 2
                            ' and 1 left before each) and the fourth stops playback. A count of -1
                            ' never decrements.
                            If (CurrentNetworkStreamRetryCount > 0) Or (NetworkStreamRetryCount = -1) Then
                                ' RetryMusic cancels the renderer, sets WaitingToRetry and resets
                                ' CurrentSongID to 0, so the retried play begins from the queue's
                                ' first item.
                                PlayerControl(PlayerActions.RetryMusic)
                                Log("Internet Radio Retry Count: " & CurrentNetworkStreamRetryCount)
                                If (NetworkStreamRetryCount <> -1) Then
                                    CurrentNetworkStreamRetryCount = CurrentNetworkStreamRetryCount - 1
                                End If
                                If NetworkStreamRetryDelay > 0 Then
                                    CurrentPlayerMode = PlayerMode.WaitingToRetry
                                    RetryTimeout.AutoReset = False
                                    RetryTimeout.Interval = NetworkStreamRetryDelay * 1000
                                    RetryTimeout.Start()
                                    Log("Internet Radio Wait for Retry: " & NetworkStreamRetryDelay)
                                Else
                                    Log("Internet Radio Retrying")
                                    PlayerControl(PlayerActions.PlayMusic)
                                End If
                            Else
                                PlayerControl(PlayerActions.StopMusic)
                                CurrentNetworkStreamRetryCount = NetworkStreamRetryCount
                            End If
                        Else
                            PlayerControl(PlayerActions.StopMusic)
                        End If
                    End If
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Runs on the timer thread. PlayMusic only changes the mode when the queue is not empty.
    ''' </summary>
    Private Sub RetryTimeout_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles RetryTimeout.Elapsed
        Log("Internet Radio Retrying")
        PlayerControl(PlayerActions.PlayMusic)
    End Sub

    ''' <summary>
    ''' Every action first cancels a pending retry. The player thread does the real work: this
    ''' method only cancels the renderer and sets mode fields. Cancel is relied on to produce a
    ''' notification that clears SongPlaying and ends the thread's wait loop.
    ''' </summary>
    Private Sub PlayerControl(ByVal action As PlayerActions)
        If Not (RetryTimeout Is Nothing) Then
            RetryTimeout.Stop()
        End If

        Select Case action
            Case PlayerActions.PlayMusic
                If NP.GetNowPlayingListCount > 0 Then
                    CurrentPlayerMode = PlayerMode.Playing
                    ' A song still loaded, such as after a pause, is resumed directly. Otherwise
                    ' the player thread starts one on its next poll.
                    If SongPlaying Then
                        currWMP.Play()
                        _LastDisplayTrackInfoState = Devices.AVMatrixSwitch.PlayerStateEnum.Playing
                    End If
                    RaiseEvent MediaPlayerStatusChange(_Source, New MediaPlayerChangeEventArgs(MediaPlayerStateChangeEnum.PlayingStatusChange))
                End If
            Case PlayerActions.PauseMusic
                If Not (currWMP Is Nothing) Then
                    ' Pause toggles: a second PauseMusic resumes playback through the PlayMusic
                    ' branch.
                    If CurrentPlayerMode = PlayerMode.Paused Then
                        PlayerControl(PlayerActions.PlayMusic)
                        _LastDisplayTrackInfoState = Devices.AVMatrixSwitch.PlayerStateEnum.Playing
                    Else
                        If Not (currMediaItem Is Nothing) Then
                            If currMediaItem.Type <> Remote.MediaItemTypeEnum.iNetRadio Then
                                currWMP.Pause()
                                CurrentPlayerMode = PlayerMode.Paused
                                _LastDisplayTrackInfoState = Devices.AVMatrixSwitch.PlayerStateEnum.Paused
                            End If
                        End If
                    End If

                    RaiseEvent MediaPlayerStatusChange(_Source, New MediaPlayerChangeEventArgs(MediaPlayerStateChangeEnum.PlayingStatusChange))

                End If
            Case PlayerActions.StopMusic, PlayerActions.RetryMusic
                If Not (currWMP Is Nothing) Then
                    currWMP.Cancel()
                End If
                If (action = PlayerActions.StopMusic) Then
                    CurrentPlayerMode = PlayerMode.Stopped
                Else
                    CurrentPlayerMode = PlayerMode.WaitingToRetry
                End If
                SongPlaying = False
                ' The 500 ms pause spans several of the player thread's 100 ms polls. The thread
                ' has left its wait loop before CurrentSongID and skip are reset.
                System.Threading.Thread.Sleep(500)
                CurrentSongID = 0
                skip = False

                _LastDisplayTrackInfoState = Devices.AVMatrixSwitch.PlayerStateEnum.Normal

                RaiseEvent MediaPlayerStatusChange(_Source, New MediaPlayerChangeEventArgs(MediaPlayerStateChangeEnum.PlayingStatusChange))
            Case PlayerActions.NextMusic
                If Not (currWMP Is Nothing) Then
                    currWMP.Cancel()
                End If
            Case PlayerActions.PrevMusic
                If Not (currWMP Is Nothing) Then
                    ' Forward is set before cancelling, so the player thread's next selection
                    ' steps back one entry.
                    Forward = False
                    currWMP.Cancel()
                End If
        End Select

        ' Every action refreshes the keypad display with the current state, duration and progress,
        ' scaled by 10.
        If (Matrix.Capabilities And AVMatrixSwitch.MatrixCapabilityFlags.Keypad_DisplayTrackStatus) <> 0 Then
            Matrix.DisplayTrackProgress(_Source.SourceID.Value, _LastDisplayTrackInfoState, (Duration * 10), (Progress * 10))
        End If


    End Sub


    ''' <summary>
    ''' Reports Retrying and Buffering separately. PlayerStatus below reports both of them as
    ''' Stopped.
    ''' </summary>
    Public Overloads Function PlayerStatus2() As Remote.NowPlayingStatusEnum
        Select Case CurrentPlayerMode
            Case PlayerMode.Paused
                Return Remote.NowPlayingStatusEnum.Paused
            Case PlayerMode.Stopped
                Return Remote.NowPlayingStatusEnum.Stopped
            Case PlayerMode.WaitingToRetry
                Return Remote.NowPlayingStatusEnum.Retrying
            Case PlayerMode.Buffering
                Return Remote.NowPlayingStatusEnum.Buffering
            Case Else
                Return Remote.NowPlayingStatusEnum.Playing
        End Select

    End Function
    Public Overloads Function PlayerStatus() As Remote.NowPlayingStatusEnum
        Select Case CurrentPlayerMode
            Case PlayerMode.Paused
                Return Remote.NowPlayingStatusEnum.Paused
            Case PlayerMode.Playing
                Return Remote.NowPlayingStatusEnum.Playing
            Case Else
                Return Remote.NowPlayingStatusEnum.Stopped
        End Select

    End Function
#End Region

#Region "NowPlaying Methods"

    ''' <summary>
    ''' Stops playback and empties the queue, totals and in-memory selections. The saved selections
    ''' file is left in place.
    ''' </summary>
    Public Sub ClearNowPlayingList()
        PlayerControl(PlayerActions.StopMusic)
        NP.ClearNowPlayingList()
        CalculateTotalItemsAndDuration()
        _MusicSelections.Clear()
        RaiseEvent MediaPlayerStatusChange(_Source, New MediaPlayerChangeEventArgs(MediaPlayerStateChangeEnum.QueueChange))
    End Sub

    ''' <summary>
    ''' Returns the number of songs added, or 0 for an empty list or on failure. If the current
    ''' item, or the only queued item, does not allow queueing, the request becomes
    ''' ReplaceAndPlayNow. AddAndPlayNow starts playback at the first new item: with 5 queued and 3
    ''' added, playback starts at index 5.
    ''' </summary>
    Public Function AddToNowPlayingList(ByVal SelectionList As List(Of Remote.MediaLibrarySelection), ByVal AddToQueue As Remote.AddToQueueEnum, ByVal AutoStart As Boolean) As Integer
        Dim mySelection As Remote.MediaLibrarySelection
        Dim TotalItems As Integer = 0
        Dim SongCount As Integer = 0

        Try

            If Not (SelectionList Is Nothing) AndAlso (SelectionList.Count > 0) Then

                If Not (currMediaItem Is Nothing) Then
                    If Not ((currMediaItem.Flags And Devices.WMPInterface.MediaItemFlagsEnum.AllowAddToQueue) = Devices.WMPInterface.MediaItemFlagsEnum.AllowAddToQueue) Then
                        AddToQueue = Remote.AddToQueueEnum.ReplaceAndPlayNow
                    End If
                ElseIf (NP.GetNowPlayingListCount = 1) Then
                    If Not ((NP.GetNowPlayingItem(0, False).Flags And Devices.WMPInterface.MediaItemFlagsEnum.AllowAddToQueue) = Devices.WMPInterface.MediaItemFlagsEnum.AllowAddToQueue) Then
                        AddToQueue = Remote.AddToQueueEnum.ReplaceAndPlayNow
                    End If
                End If

                Select Case AddToQueue
                    Case Remote.AddToQueueEnum.AddAndPlayNow
                        TotalItems = _TotalItems
                    Case Remote.AddToQueueEnum.AddToQueue
                    Case Remote.AddToQueueEnum.ReplaceAndPlayNow
                        PlayerControl(PlayerActions.StopMusic)
                        NP.ClearNowPlayingList()
                        _MusicSelections.Clear()
                End Select

                ' Each selection is kept for SaveMusicSelections and expanded into items by
                ' BuildSelectionList before being appended.
                For Each mySelection In SelectionList
                    _MusicSelections.Add(mySelection)
                    SongCount += NP.AppendToNowPlaylingList(BuildSelectionList(mySelection), mySelection.MediaType, mySelection.MediaLibraryID)
                Next

                ' Re-sorted around the current song so shuffling leaves the playing item where it
                ' is.
                NP.SortNowPlayingList(_Source.Shuffle.Value, NowPlayingSongIndex)
                ProcessNowPlayingList(TotalItems, AutoStart)
                SaveMusicSelections()
                Return SongCount
            End If
        Catch ex As Exception

            ' A failure leaves the player stopped with an empty queue and no selections rather
            ' than a partly built list.
            PlayerControl(PlayerActions.StopMusic)
            NP.ClearNowPlayingList()
            _MusicSelections.Clear()
            glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error in AddToNowPlayingList: " + ex.Message + vbCrLf + ex.StackTrace)

        End Try
        Return 0

    End Function
    ''' <summary>
    ''' Wraps one selection in a list. AddToList chooses AddToQueue, otherwise the queue is
    ''' replaced.
    ''' </summary>
    Public Function AddToNowPlayingList(ByVal Selection As Remote.MediaLibrarySelection, ByVal AddToList As Boolean, ByVal AutoStart As Boolean) As Integer
        Dim SelectionList As New List(Of Remote.MediaLibrarySelection)

        If Not (Selection Is Nothing) Then
            SelectionList.Add(Selection)

            If (AddToList) Then
                Return AddToNowPlayingList(SelectionList, Remote.AddToQueueEnum.AddToQueue, AutoStart)
            Else
                Return AddToNowPlayingList(SelectionList, Remote.AddToQueueEnum.ReplaceAndPlayNow, AutoStart)
            End If


        End If
        Return 0
    End Function

    ''' <summary>
    ''' Expands one selection into the item objects to queue. Library media types clear
    ''' iNetRadioMode, and a radio selection yields only its StationID and sets that mode. Other
    ''' media types return an empty list. On an exception the items gathered so far are still
    ''' returned.
    ''' </summary>
    Public Function BuildSelectionList(ByVal Selection As Remote.MediaLibrarySelection) As ArrayList
        Dim RetVal As New ArrayList
        Dim MList As ArrayList
        Dim SL As New ArrayList
        Dim ai As AlbumInfo
        Dim S As String
        Dim Item As Object
        Dim PlayList As String
        Dim MySelection As Remote.MediaLibrarySelection
        Dim MyTrack As ArrayList
        Dim MyTrack2 As Object
        Dim PList As WMPInterface.PlaylistBase
        Dim PTrack As Object
        Dim myStrP As String
        Dim myALst As ArrayList
        Dim ms2 As Remote.MediaLibrarySelection

        Try
            Select Case Selection.MediaType
                Case Remote.MediaItemTypeEnum.WM, Remote.MediaItemTypeEnum.iTunes, Remote.MediaItemTypeEnum.Other
                    _Source.iNetRadioMode.Value = False
                    'Music or other media
                    Select Case Selection.SelectionType
                        Case Remote.MediaLibrarySelectionEnum.ByArtist, Remote.MediaLibrarySelectionEnum.ByGenre, Remote.MediaLibrarySelectionEnum.ByAlbum
                            MySelection = Selection
                            ' A named album is used directly. Otherwise the matching album keys
                            ' are listed first and every item of each album is then fetched.
                            If Not (MySelection.Album Is Nothing) Then
                                SL.Add(MySelection.Album)
                            Else
                                MList = MediaLibrary.GetMediaLibraryByID(MySelection.MediaLibraryID).GetMediaLibraryObjects2(MySelection.SelectionType, MySelection.Album, MySelection.Artist, MySelection.Genre, MySelection.Filter, 0, 1000000, Nothing)
                                For Each ai In MList
                                    SL.Add(ai.Key)
                                Next
                            End If
                            For Each S In SL

                                For Each Item In MediaLibrary.GetMediaLibraryByID(MySelection.MediaLibraryID).GetMediaLibraryObjects2(MediaViews.All, S, Nothing, Nothing, Nothing, 0, 1000000, Nothing)
                                    RetVal.Add(Item)
                                Next

                            Next

                        Case Remote.MediaLibrarySelectionEnum.ArtistTracks, Remote.MediaLibrarySelectionEnum.GenreTracks
                            MySelection = Selection
                            ' First lists the matching artist or genre names, then fetches all
                            ' items for each name.
                            MList = MediaLibrary.GetMediaLibraryByID(MySelection.MediaLibraryID).GetMediaLibraryObjects2(MySelection.SelectionType, MySelection.Album, MySelection.Artist, MySelection.Genre, MySelection.Filter, 0, 1000000, Nothing)
                            For Each S In MList
                                SL.Add(S)
                            Next
                            For Each S In SL
                                If MySelection.SelectionType = Remote.MediaLibrarySelectionEnum.ArtistTracks Then
                                    MList = MediaLibrary.GetMediaLibraryByID(MySelection.MediaLibraryID).GetMediaLibraryObjects2(MediaViews.All, Nothing, S, Nothing, Nothing, 0, 1000000, Nothing)
                                Else
                                    MList = MediaLibrary.GetMediaLibraryByID(MySelection.MediaLibraryID).GetMediaLibraryObjects2(MediaViews.All, Nothing, Nothing, S, Nothing, 0, 1000000, Nothing)
                                End If
                                For Each Item In MList
                                    RetVal.Add(Item)
                                Next
                            Next

                        Case Remote.MediaLibrarySelectionEnum.ByItem, Remote.MediaLibrarySelectionEnum.ByItemDetail

                            ' An ItemID selects one object directly. Without it the filtered query
                            ' runs, and ByItemDetail keeps only the entry at ItemIndex when the
                            ' result has more than ItemIndex entries.
                            If Not (Selection.ItemID Is Nothing) Then
                                MyTrack2 = MediaLibrary.GetMediaLibraryByID(Selection.MediaLibraryID).GetMediaObject(Selection.ItemID)
                                If Not (MyTrack2 Is Nothing) Then
                                    RetVal.Add(MyTrack2)
                                End If

                            Else
                                ms2 = Selection
                                MyTrack = MediaLibrary.GetMediaLibraryByID(ms2.MediaLibraryID).GetMediaLibraryObjects2(MediaViews.All, ms2.Album, ms2.Artist, ms2.Genre, ms2.Filter, 0, 1000000, Nothing)
                                If ms2.SelectionType = Remote.MediaLibrarySelectionEnum.ByItemDetail Then
                                    If (MyTrack.Count > ms2.ItemIndex) Then
                                        RetVal.Add(MyTrack(ms2.ItemIndex))
                                    End If

                                Else
                                    For Each MyTrack2 In MyTrack
                                        RetVal.Add(MyTrack2)
                                    Next
                                End If
                            End If

                        Case Remote.MediaLibrarySelectionEnum.ByPlaylist, Remote.MediaLibrarySelectionEnum.ByItemDetailForPlaylist

                            MySelection = Selection

                            ' Without a playlist name, every playlist matching Filter is expanded.
                            ' ByItemDetailForPlaylist takes one entry at ItemIndex from each
                            ' playlist.
                            If (MySelection.Playlist Is Nothing) Then
                                myALst = MediaLibrary.GetMediaLibraryByID(MySelection.MediaLibraryID).PlaylistCollection.GetMyPlaylists(MySelection.Filter)
                                For Each myStrP In myALst
                                    SL.Add(myStrP)
                                Next
                            Else
                                SL.Add(MySelection.Playlist)
                            End If
                            For Each PlayList In SL

                                PList = MediaLibrary.GetMediaLibraryByID(MySelection.MediaLibraryID).PlaylistCollection.GetByName(PlayList)
                                If MySelection.SelectionType = Remote.MediaLibrarySelectionEnum.ByItemDetailForPlaylist Then
                                    If (PList.Count >= MySelection.ItemIndex) Then
                                        RetVal.Add(PList(MySelection.ItemIndex))
                                    End If

                                Else
                                    For Each PTrack In PList
                                        RetVal.Add(PTrack)
                                    Next
                                End If
                            Next

                    End Select
                Case Remote.MediaItemTypeEnum.iNetRadio

                    Dim StreamSelection As Remote.MediaLibrarySelection
                    StreamSelection = Selection
                    RetVal.Add(StreamSelection.StationID)
                    _Source.iNetRadioMode.Value = True
            End Select

        Catch ex As Exception
            glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error in BuildSelectionList(): " + ex.Message + vbCrLf + ex.StackTrace)

        End Try


        Return RetVal

    End Function

    ''' <summary>
    ''' Counts every queued entry and sums the durations of those that resolve to an item. If
    ''' reading the queue fails, the queue is cleared and both totals are set to zero.
    ''' </summary>
    Private Sub CalculateTotalItemsAndDuration()
        _TotalItems = 0
        _TotalTime = 0

        Try

            Dim CurrentIndex As Integer = GetNowPlayingSongIndex()
            For i As Integer = 0 To NP.GetNowPlayingList.Count - 1
                Dim m As MediaItemTrackOrStream
                _TotalItems += 1
                m = NP.GetNowPlayingItem(i, False)
                If Not (m Is Nothing) Then
                    _TotalTime += m.Duration
                End If
            Next
        Catch ex As Exception
            glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error in CalculateTotalItemsAndDuration(): " + ex.Message + vbCrLf + ex.StackTrace)
            NP.ClearNowPlayingList()
            _TotalItems = 0
            _TotalTime = 0
        End Try
    End Sub

    ''' <summary>
    ''' A nonzero StartSongIndex inside the queue skips to that entry before playing. With 8 items,
    ''' index 5 skips there, while index 8 or 0 plays from the start. Nothing starts when AutoStart
    ''' is False, but listeners are always notified.
    ''' </summary>
    Public Sub ProcessNowPlayingList(ByVal StartSongIndex As Integer, ByVal AutoStart As Boolean)
        CalculateTotalItemsAndDuration()
        If AutoStart Then 'If the source is off do not automatically start the source
            If StartSongIndex <> 0 And NP.GetNowPlayingListCount > StartSongIndex Then
                'Do not start from the beginning
                NowPlayingSkipToSongByIndex(StartSongIndex)
                PlayerControl(PlayerActions.PlayMusic)
            ElseIf NP.GetNowPlayingListCount > 0 Then
                'Start it from the beginning
                PlayerControl(PlayerActions.PlayMusic)
            End If
        End If
        RaiseEvent MediaPlayerStatusChange(_Source, New MediaPlayerChangeEventArgs(MediaPlayerStateChangeEnum.MetaDataChange))
    End Sub

    Public Function GetNowPlayingList() As ArrayList
        Return NP.GetNowPlayingList()
    End Function

    Public Function GetNowPlayingListCount() As Integer
        Return NP.GetNowPlayingListCount()
    End Function

    Public Function GetNowPlayingSongID() As Integer
        Return CurrentSongID
    End Function

    ''' <summary>
    ''' The current index returns the live currMediaItem, which carries stream metadata updates.
    ''' Other indexes return the queue's stored item.
    ''' </summary>
    Public Function GetNowPlayingitem(ByVal index As Integer) As MediaItemTrackOrStream

        Dim currentIndex As Integer
        currentIndex = GetNowPlayingSongIndex()

        If index = currentIndex Then
            Return currMediaItem
        Else
            Return NP.GetNowPlayingItem(index, False)
        End If

    End Function

    Public Function GetNowPlayingSongIndex() As Integer
        Return NP.FindNowPlayingSongByID(CurrentSongID)
    End Function

    ''' <summary>
    ''' Records the target ID and cancels the current song. The player thread then plays the target
    ''' on its next Playing pass instead of the normal next song.
    ''' </summary>
    Public Sub NowPlayingSkipToSongByIndex(ByVal Index As Integer)
        skip = True
        SkipSongID = NP.GetNowPlayingItemID(Index)
        PlayerControl(PlayerActions.NextMusic)
    End Sub

    ''' <summary>
    ''' Writes the selections with BinaryFormatter to a file named after the source GUID. The folder
    ''' is ApplicationDataPath when configured, otherwise the all-users application data folder.
    ''' With no selections nothing is written and any earlier file stays. Errors are logged only.
    ''' </summary>
    Public Sub SaveMusicSelections()
        Try
            If _MusicSelections.Count <> 0 Then
                Dim MySearialFile As String
                MySearialFile = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData
                If Not (System.Configuration.ConfigurationManager.AppSettings("ApplicationDataPath") Is Nothing) Then
                    MySearialFile = System.Configuration.ConfigurationManager.AppSettings("ApplicationDataPath")
                End If
                MySearialFile += ("\" + _Source.GUID.ToString + ".xml")
                Dim s As New IO.FileStream(MySearialFile, IO.FileMode.OpenOrCreate, IO.FileAccess.Write, IO.FileShare.None)
                Dim bf As New BinaryFormatter
                bf.Serialize(s, _MusicSelections)
                s.Close()
            End If
        Catch ex As Exception
            glbAppTracer.TraceEvent(TraceEventType.Error, 200, "Exception in SaveMusicSelections: " + ex.Message + vbCrLf + "Stack: " + ex.StackTrace)
        End Try
    End Sub

    Public Function GetMusicSelections() As ArrayList
        Return _MusicSelections

    End Function

    ''' <summary>
    ''' Reads the file written by SaveMusicSelections from the same path. It returns Nothing when
    ''' the file is missing or cannot be read, and otherwise a list with each stored selection.
    ''' </summary>
    Public Function LoadMusicSelections() As List(Of Remote.MediaLibrarySelection)
        'Deserialization of an object
        Dim RetVal As New List(Of Remote.MediaLibrarySelection)
        Try

            Dim VolatileFile As String
            VolatileFile = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData
            If Not (System.Configuration.ConfigurationManager.AppSettings("ApplicationDataPath") Is Nothing) Then
                VolatileFile = System.Configuration.ConfigurationManager.AppSettings("ApplicationDataPath")
            End If
            VolatileFile += ("\" + _Source.GUID.ToString + ".xml")
            If (System.IO.File.Exists(VolatileFile)) Then
                Dim sfile As New System.IO.FileStream(VolatileFile, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
                Try

                Dim bf As New BinaryFormatter
                Dim newUserName As ArrayList = DirectCast(bf.Deserialize(sfile), ArrayList)
                For Each MediaSelection As Remote.MediaLibrarySelection In newUserName

                    RetVal.Add(MediaSelection)
                Next
                Finally
                    sfile.Close()
                End Try
                Return RetVal
            End If
        Catch ex As Exception
            glbAppTracer.TraceEvent(TraceEventType.Error, 200, "Exception in LoadMusicSelections: " + ex.Message + vbCrLf + "Stack: " + ex.StackTrace)

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Removes the saved selections file from the same path, so RestartMusic has nothing to
    ''' restore.
    ''' </summary>
    Public Sub DeleteMusicSelections()
        Try
            Dim VolatileFile As String
            VolatileFile = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData
            If Not (System.Configuration.ConfigurationManager.AppSettings("ApplicationDataPath") Is Nothing) Then
                VolatileFile = System.Configuration.ConfigurationManager.AppSettings("ApplicationDataPath")
            End If
            VolatileFile += ("\" + _Source.GUID.ToString + ".xml")
            If (System.IO.File.Exists(VolatileFile)) Then
                System.IO.File.Delete(VolatileFile)
            End If
        Catch ex As Exception
            glbAppTracer.TraceEvent(TraceEventType.Error, 200, "Exception in DeleteMusicSelections: " + ex.Message + vbCrLf + "Stack: " + ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Re-raises MetaDataChange only while a song with a current item is playing, so listeners can
    ''' refresh on demand.
    ''' </summary>
    Public Sub UpdateSongInfo()
        If IsSongPlaying Then
            If Not (currMediaItem Is Nothing) Then
                RaiseEvent MediaPlayerStatusChange(_Source, New MediaPlayerChangeEventArgs(MediaPlayerStateChangeEnum.MetaDataChange))
            End If
        End If
    End Sub

#End Region


End Class
End Namespace
