' Wraps a SystemSvc connection as a per-zone keypad model. Each read of zone state queries the
' service at that moment, and each write goes straight to the matching service setter. Zone, zone
' group and media player notifications are turned into this class's own events, keyed by an
' integer ID. Open must run first, because it stores the service that the other instance members
' use and subscribes the handlers to the device events. Zone groups share the zone ID space by
' adding ZoneGroupIDOffset to their IDs, and IsZoneGroup relies on that to tell the two apart.
Imports Devices
Imports Remote
Imports System.Configuration
Imports BelnoVio

Public Class CTKeypadInterface
    ''' <summary>
    ''' Set only by Open and Nothing until then, so any instance member that uses it fails if Open
    ''' has not been called.
    ''' </summary>
    Private _svc As SystemSvc
    ''' <summary>
    ''' Added to a zone group's ID before the ID goes out in any event, so zones and groups share
    ''' one integer ID space. For example, group 2 is reported as 1002, and IsZoneGroup treats any
    ''' ID of 1000 or more as a group, so zone IDs must stay below 1000.
    ''' </summary>
    Private Const ZoneGroupIDOffset As Integer = 1000

    ''' <summary>
    ''' Raised for DND, master or lock changes and carries only the ID, so the new flags have to be
    ''' read back through the DND, Master and Lock properties.
    ''' </summary>
    Public Event ZoneStateChangedEvent(ByVal ZoneID As Integer)
    Public Event PowerStateChangedEvent(ByVal ZoneID As Integer, ByVal Power As Boolean)
    Public Event MuteStateChangedEvent(ByVal ZoneID As Integer, ByVal Mute As Boolean)
    Public Event VolumeChangedEvent(ByVal ZoneID As Integer, ByVal Volume As Integer)
    Public Event SourceChangedEvent(ByVal ZoneID As Integer, ByVal SourceID As Integer)
    Public Event MetaDataChanged(ByVal zone As AVMatrixSwitch.AVZone)
    Public Event ProgressChanged(ByVal zone As AVMatrixSwitch.AVZone)
    Public Event SongChanged(ByVal Source As AVMatrixSwitch.AVSource, ByVal e As MediaPlayer.MediaPlayerChangeEventArgs)

    Private Shared _PlaylistIndex As Integer = 0

    ''' <summary>
    ''' The three handlers are attached through type names rather than instances, so each call to
    ''' Open adds another set of handlers, and calling it twice would raise every event twice.
    ''' </summary>
    Public Sub Open(ByVal svc As SystemSvc)
        _svc = svc
        AddHandler AVMatrixSwitch.AVZone.NotifyZonePropertyChanged, AddressOf ZonePropertyChangedHandler
        AddHandler AVMatrixSwitch.MultiZoneGroup.NotifyZoneGroupPropertyChanged, AddressOf MultiZoneGroupPropertyChangedHandler
        AddHandler MediaPlayer.Player.MediaPlayerStatusChange, AddressOf MediaPlayerStatusChangeHandler
    End Sub

    Public Sub MediaPlayerStatusChangeHandler(ByVal sender As AVMatrixSwitch.AVSource, ByVal e As MediaPlayer.MediaPlayerChangeEventArgs)
        ' Only a metadata change (a new song) raises SongChanged. Every other player status
        ' change is dropped here.
        If (e.StatusChanged = Devices.MediaPlayer.MediaPlayerStateChangeEnum.MetaDataChange) Then
            RaiseEvent SongChanged(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' The property name is lower-cased before matching, so "Power" and "POWER" both reach the
    ''' power case, and names not listed are ignored. The new value is read from the sender when the
    ''' handler runs, not from the event arguments.
    ''' </summary>
    Public Sub ZonePropertyChangedHandler(ByVal sender As AVMatrixSwitch.AVZone, ByVal e As BaseObjects.PropertyChangedEvent)
        Dim newargs As CTEventArgs = New CTEventArgs

        Select Case e.PropertyName.ToLower
            Case "power"
                RaiseEvent PowerStateChangedEvent(sender.ZoneID.Value, sender.Power.Value)
            Case "toggle mute"
                RaiseEvent MuteStateChangedEvent(sender.ZoneID.Value, sender.Mute.Value)
            Case "volume"
                RaiseEvent VolumeChangedEvent(sender.ZoneID.Value, sender.Volume.Value)
            Case "input source"
                RaiseEvent SourceChangedEvent(sender.ZoneID.Value, sender.Source.Value)
            Case "dnd", "master", "lock"
                RaiseEvent ZoneStateChangedEvent(sender.ZoneID.Value)
        End Select
    End Sub

    ''' <summary>
    ''' Mirrors ZonePropertyChangedHandler for multi-zone groups and raises the same events, but
    ''' shifts the group ID by ZoneGroupIDOffset so listeners can tell a group from a zone.
    ''' </summary>
    Public Sub MultiZoneGroupPropertyChangedHandler(ByVal sender As AVMatrixSwitch.MultiZoneGroup, ByVal e As BaseObjects.PropertyChangedEvent)
        Dim newargs As CTEventArgs = New CTEventArgs

        Select Case e.PropertyName.ToLower
            Case "power"
                RaiseEvent PowerStateChangedEvent(sender.ZoneGroupID.Value + ZoneGroupIDOffset, sender.Power.Value)
            Case "toggle mute"
                RaiseEvent MuteStateChangedEvent(sender.ZoneGroupID.Value + ZoneGroupIDOffset, sender.Mute.Value)
            Case "volume"
                RaiseEvent VolumeChangedEvent(sender.ZoneGroupID.Value + ZoneGroupIDOffset, sender.Volume.Value)
            Case "input source"
                RaiseEvent SourceChangedEvent(sender.ZoneGroupID.Value + ZoneGroupIDOffset, sender.Source.Value)
            Case "dnd", "master", "lock"
                RaiseEvent ZoneStateChangedEvent(sender.ZoneGroupID.Value + ZoneGroupIDOffset)
        End Select
    End Sub

    ''' <summary>
    ''' Returns the service's list as it comes back, with no filtering or copying here.
    ''' </summary>
    Public Function GetZones() As List(Of BelnoVio.ZoneInfo)
        Dim MyCurrentZones As List(Of BelnoVio.ZoneInfo)
        MyCurrentZones = _svc.GetAllZonesInfo
        Return MyCurrentZones
    End Function

    Public Function GetSystemInfo() As BelnoVio.SystemInfo
        Return _svc.GetSystemInfo
    End Function

    Public Shared ReadOnly Property KeypadTitle() As String
        Get
            ' If the KeypadTitle app setting is missing, the title falls back to "LanraLor".
            If CStr(ConfigurationManager.AppSettings("KeypadTitle")) IsNot Nothing Then
                Return CStr(ConfigurationManager.AppSettings("KeypadTitle"))
            End If
            Return "LanraLor"
        End Get
    End Property

    ''' <summary>
    ''' Default property, so an instance can be indexed directly as keypad(zoneID) to read or set
    ''' power. Like the other zone getters, it asks the service on every read and returns False when
    ''' no zone info comes back.
    ''' </summary>
    Default Public Property [Power](ByVal ZoneID As Integer) As Boolean
        Get
            Dim MyZoneInfo As BelnoVio.ZoneInfo
            MyZoneInfo = _svc.GetZoneInfo(ZoneID)
            If (MyZoneInfo IsNot Nothing) Then
                Return MyZoneInfo.Power
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            _svc.SetZonePower(ZoneID, value)
        End Set
    End Property

    ''' <summary>
    ''' Always passes True, so this can only turn sleep on, and Delay is handed to the service
    ''' unchanged.
    ''' </summary>
    Public Sub SetZoneSleep(ByVal ZoneID As Integer, ByVal Delay As Integer)
        _svc.SetZoneSleep(ZoneID, True, Delay)
    End Sub

    ''' <summary>
    ''' Applies one power state to all zones in a single service call, with Delay passed through.
    ''' </summary>
    Public Sub PowerAllZones(ByVal PowerOn As Boolean, ByVal Delay As Integer)
        _svc.SetAllZonesPower(PowerOn, Delay)
    End Sub


    Public Property Mute(ByVal ZoneID As Integer) As Boolean
        Get
            Dim MyZoneInfo As BelnoVio.ZoneInfo
            MyZoneInfo = _svc.GetZoneInfo(ZoneID)
            If (MyZoneInfo IsNot Nothing) Then
                Return MyZoneInfo.Mute
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            _svc.SetZoneMute(ZoneID, value)
        End Set
    End Property

    Public Property DND(ByVal ZoneID As Integer) As Boolean
        Get
            Dim MyZoneInfo As BelnoVio.ZoneInfo
            MyZoneInfo = _svc.GetZoneInfo(ZoneID)
            If (MyZoneInfo IsNot Nothing) Then
                Return MyZoneInfo.DND
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            _svc.SetZoneDND(ZoneID, value)
        End Set
    End Property

    ''' <summary>
    ''' Read-only, so this class can report a scheduled wake-up but cannot change it.
    ''' </summary>
    Public ReadOnly Property WakeUp(ByVal ZoneID As Integer) As Boolean
        Get
            Dim MyZoneInfo As BelnoVio.ZoneInfo
            MyZoneInfo = _svc.GetZoneInfo(ZoneID)
            If (MyZoneInfo IsNot Nothing) Then
                Return MyZoneInfo.WakeupScheduled
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property Master(ByVal ZoneID As Integer) As Boolean
        Get
            Dim MyZoneInfo As BelnoVio.ZoneInfo
            MyZoneInfo = _svc.GetZoneInfo(ZoneID)
            If (MyZoneInfo IsNot Nothing) Then
                Return MyZoneInfo.MasterMode
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property Lock(ByVal ZoneID As Integer) As Boolean
        Get
            Dim MyZoneInfo As BelnoVio.ZoneInfo
            MyZoneInfo = _svc.GetZoneInfo(ZoneID)
            If (MyZoneInfo IsNot Nothing) Then
                Return MyZoneInfo.KeypadLock
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when system info is available and the 16384 bit is set in
    ''' ControllerFeatures. For example, a value of 16385 passes and a value of 1 fails.
    ''' </summary>
    Public Function IsEQSettingsSupported() As Boolean
        Dim MySystemInfo As BelnoVio.SystemInfo
        MySystemInfo = _svc.GetSystemInfo()
        If (MySystemInfo Is Nothing) OrElse ((MySystemInfo.ControllerFeatures And 16384) <> 16384) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Only the lowest bit of VolumeControlType decides the result, so a type of 3 passes and 2
    ''' fails, and a missing zone also gives False.
    ''' </summary>
    Public Function IsAbsoluteVolumeSupported(ByVal ZoneID As Integer) As Boolean
        Dim MyZoneInfo As BelnoVio.ZoneInfo
        MyZoneInfo = _svc.GetZoneInfo(ZoneID)
        If (MyZoneInfo Is Nothing) OrElse ((MyZoneInfo.VolumeControlType And 1) <> 1) Then
            Return False
        End If
        Return True
    End Function

    Public Property Balance(ByVal ZoneID As Integer) As Integer
        Get
            Dim MyZoneInfo As BelnoVio.ZoneInfo
            MyZoneInfo = _svc.GetZoneInfo(ZoneID)
            If (MyZoneInfo IsNot Nothing) Then
                Return MyZoneInfo.Balance
            End If
            Return 0
        End Get
        Set(ByVal value As Integer)
            _svc.SetZoneBalance(ZoneID, value)
        End Set
    End Property

    Public Property Bass(ByVal ZoneID As Integer) As Integer
        Get
            Dim MyZoneInfo As BelnoVio.ZoneInfo
            MyZoneInfo = _svc.GetZoneInfo(ZoneID)
            If (MyZoneInfo IsNot Nothing) Then
                Return MyZoneInfo.Bass
            End If
            Return 0
        End Get
        Set(ByVal value As Integer)
            _svc.SetZoneBass(ZoneID, value)
        End Set
    End Property


    Public Property Treble(ByVal ZoneID As Integer) As Integer
        Get
            Dim MyZoneInfo As BelnoVio.ZoneInfo
            MyZoneInfo = _svc.GetZoneInfo(ZoneID)
            If (MyZoneInfo IsNot Nothing) Then
                Return MyZoneInfo.Treble
            End If
            Return 0
        End Get
        Set(ByVal value As Integer)
            _svc.SetZoneTreble(ZoneID, value)
        End Set
    End Property

    Public Property Loudness(ByVal ZoneID As Integer) As Boolean
        Get
            Dim MyZoneInfo As BelnoVio.ZoneInfo
            MyZoneInfo = _svc.GetZoneInfo(ZoneID)
            If (MyZoneInfo IsNot Nothing) Then
                Return MyZoneInfo.Loudness
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            _svc.SetZoneLoudness(ZoneID, value)
        End Set
    End Property


    ''' <summary>
    ''' Steps the volume by exactly one unit up or down; setting a level directly goes through the
    ''' Volume setter instead.
    ''' </summary>
    Public Sub AdjustVolume(ByVal ZoneID As Integer, ByVal Up As Boolean)
        If (Up) Then
            _svc.AdjustZoneVolume(ZoneID, 1)
        Else
            _svc.AdjustZoneVolume(ZoneID, -1)
        End If
    End Sub

    Public Property Volume(ByVal ZoneID As Integer) As Integer
        Get
            Dim MyZoneInfo As BelnoVio.ZoneInfo
            MyZoneInfo = _svc.GetZoneInfo(ZoneID)
            If (MyZoneInfo IsNot Nothing) Then
                Return MyZoneInfo.Volume
            End If
            Return 0
        End Get
        Set(ByVal value As Integer)
            _svc.SetZoneVolume(ZoneID, value)
        End Set
    End Property

    Public Property Source(ByVal ZoneID As Integer) As Integer
        Get
            Dim MyZoneInfo As BelnoVio.ZoneInfo
            MyZoneInfo = _svc.GetZoneInfo(ZoneID)
            If (MyZoneInfo IsNot Nothing) Then
                Return MyZoneInfo.SourceID
            End If
            Return 0
        End Get
        Set(ByVal value As Integer)
            _svc.SetZoneSource(ZoneID, value)
        End Set
    End Property

    ''' <summary>
    ''' Reads shuffle from the item now playing in the zone rather than from zone info, so it
    ''' reports False whenever nothing is playing. The setter acts on the zone's queue.
    ''' </summary>
    Public Property Shuffle(ByVal ZoneID As Integer) As Boolean
        Get
            Dim CurrentSong As NowPlayingMediaItem2
            CurrentSong = _svc.GetCurrentSong3(ZoneID)
            If (CurrentSong IsNot Nothing) Then
                Return CurrentSong.ShuffleMode
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            _svc.SetQueueShuffleMode(ZoneID, value)
        End Set
    End Property

    ''' <summary>
    ''' Like Shuffle, this reads from the current item and returns 0 when nothing is playing, and
    ''' the value written is passed to the queue unchanged.
    ''' </summary>
    Public Property Repeat(ByVal ZoneID As Integer) As Integer
        Get
            Dim CurrentSong As NowPlayingMediaItem2
            CurrentSong = _svc.GetCurrentSong3(ZoneID)
            If (CurrentSong IsNot Nothing) Then
                Return CurrentSong.RepeatMode
            End If
            Return 0
        End Get
        Set(ByVal value As Integer)
            _svc.SetQueueRepeatMode(ZoneID, value)
        End Set
    End Property

    ''' <summary>
    ''' Looks up the type of the zone's current source and acts only for media players and tuners. A
    ''' media player advances only when the 32 bit is set in the item's Controls, and a tuner seeks
    ''' when the 4 bit is set and steps otherwise. Any exception is caught and dropped, so a failure
    ''' leaves the zone as it was with no error reported.
    ''' </summary>
    Public Sub NextTrack(ByVal ZoneID As Integer)
        Try
            Dim SourceInfo As BelnoVio.SourceInfo = _svc.GetSourceInfo(Source(ZoneID))
            Dim CurrentSong As NowPlayingMediaItem2 = _svc.GetCurrentSong3(ZoneID)
            If (CurrentSong IsNot Nothing) Then
                Select Case SourceInfo.Type
                    Case SourceCategoryTypeEnum.MediaPlayerType
                        If ((CurrentSong.Controls And 32) = 32) Then
                            _svc.NextSong(ZoneID)
                        End If
                    Case SourceCategoryTypeEnum.TunerType
                        If ((CurrentSong.Controls And 4) = 4) Then
                            _svc.TunerSeek2(ZoneID, -1, True)
                        Else
                            _svc.TunerStep2(ZoneID, -1, True)
                        End If
                End Select
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Counterpart of NextTrack: it checks the 64 bit for the media player and the 8 bit to choose
    ''' a tuner seek over a step, and passes False where NextTrack passes True.
    ''' </summary>
    Public Sub PreviousTrack(ByVal ZoneID As Integer)
        Try
            Dim SourceInfo As BelnoVio.SourceInfo = _svc.GetSourceInfo(Source(ZoneID))
            Dim CurrentSong As NowPlayingMediaItem2 = _svc.GetCurrentSong3(ZoneID)
            If (CurrentSong IsNot Nothing) Then
                Select Case SourceInfo.Type
                    Case SourceCategoryTypeEnum.MediaPlayerType
                        If ((CurrentSong.Controls And 64) = 64) Then
                            _svc.PreviousSong(ZoneID)
                        End If
                    Case SourceCategoryTypeEnum.TunerType
                        If ((CurrentSong.Controls And 8) = 8) Then
                            _svc.TunerSeek2(ZoneID, -1, False)
                        Else
                            _svc.TunerStep2(ZoneID, -1, False)
                        End If
                End Select
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Treats the zone's source ID as a position in the list of all sources and moves to the next
    ''' visible one, wrapping at the end. With 4 sources and source 3 selected, (3 + 1) Mod 4 gives
    ''' 0, and if entry 0 is hidden the loop moves on to 1.
    ''' </summary>
    Public Function GetNextSource(ByVal ZoneID As Integer) As String
        Dim SourceID As Integer
        Dim SourceInfo As List(Of BelnoVio.SourceInfo)

        SourceID = Source(ZoneID)
        SourceInfo = _svc.GetAllSourcesInfo()
        Do
            SourceID = (SourceID + 1) Mod SourceInfo.Count
        Loop While (SourceInfo.Item(SourceID).Hidden)

        ' Switches the zone to the chosen source before returning its name, so calling this both
        ' reads and changes state.
        Source(ZoneID) = SourceID
        Return SourceInfo.Item(SourceID).Name
    End Function

    Public Function GetZoneName(ByVal ZoneID As Integer) As String
        Dim MyZoneInfo As BelnoVio.ZoneInfo

        MyZoneInfo = _svc.GetZoneInfo(ZoneID)
        If (MyZoneInfo IsNot Nothing) Then
            Return MyZoneInfo.Name
        End If

        ' An unknown zone yields an empty name rather than Nothing.
        Return ""
    End Function

    Public Function GetSourceName(ByVal ZoneID As Integer) As String
        ' Source returns 0 when the zone has no info, so an unknown zone yields the name of source
        ' 0.
        Return _svc.GetSourceInfo(Source(ZoneID)).Name
    End Function

    Public Function IsZoneGroup(ByVal ZoneOrZoneGroupID As Integer) As Boolean
        ' A plain range check against ZoneGroupIDOffset: 999 is a zone, while 1000 and above are
        ' groups.
        Return (ZoneOrZoneGroupID >= ZoneGroupIDOffset)
    End Function

    Public Sub PlaybackControl(ByVal ZoneID As Integer, ByVal Command As PlayPauseStopEnum)
        ' Commands other than Pause, Play and Stop fall through and do nothing.
        Select Case Command
            Case PlayPauseStopEnum.Pause
                _svc.PauseSong(ZoneID)
            Case PlayPauseStopEnum.Play
                _svc.PlaySong(ZoneID)
            Case PlayPauseStopEnum.Stop
                _svc.StopSong(ZoneID)
        End Select
    End Sub

    ''' <summary>
    ''' Updates and returns the same object the caller passed in. The old State is saved into
    ''' PreviousState first so the caller can compare the two and spot transitions; State is then
    ''' set to Stopped and overwritten only if something is playing. When nothing plays, position,
    ''' duration, repeat and shuffle keep their earlier values, so a zone that stops shows
    ''' PreviousState as the old status and State as Stopped.
    ''' </summary>
    Public Function GetProgressDataToDisplay(ByVal ZoneID As Integer, ByVal srcProgress As SourceProgressData) As SourceProgressData
        Dim CurrentSong As NowPlayingMediaItem2

        srcProgress.PreviousState = srcProgress.State
        srcProgress.State = Remote.NowPlayingStatusEnum.Stopped
        CurrentSong = _svc.GetCurrentSong3(ZoneID)
        If (CurrentSong IsNot Nothing) Then
            srcProgress.State = CurrentSong.Status
            srcProgress.CurrentPosition = CurrentSong.Progress
            srcProgress.Duration = CurrentSong.Duration
            srcProgress.Repeat = CurrentSong.RepeatMode
            srcProgress.Shuffle = CurrentSong.ShuffleMode
        End If
        Return srcProgress
    End Function

    ''' <summary>
    ''' Returns True for Nothing or an empty string; a string of spaces such as " " returns False.
    ''' </summary>
    Private Function IsStringNullOrEmptyOrBlank(ByVal [text] As String) As Boolean
        Return String.IsNullOrEmpty([text]) OrElse ([text].Length = 0)
    End Function

End Class

''' <summary>
''' Holds a list of metadata strings together with a position into that list, which starts at 0.
''' </summary>
Public Class SourceMetaDataDisplay
    Public MetaData As List(Of String)
    Public Index As Integer = 0
End Class
