' Forwards playback events from the media player to one Last.fm scrobbler, created in the
' constructor together with its event subscriptions and starting session. Session-change events
' swap the scrobbler's session, while now-playing and completed events hand the track over unless
' its service scrobbles natively.
Imports Lastfm.Services, Lastfm

Public Enum ScrobbleItemTypeEnum
    NowPlaying
    ScrobbleTrack
End Enum

Public Class ScrobbleManager
    Private scrobbler As Scrobble
    Public Sub New()
        scrobbler = New Scrobble()
        AddHandler Remote.MusicServices.MSLastFm.LastFMSessionChanged, AddressOf LastFMConfigChangedHandler
        AddHandler Devices.MediaPlayer.Player.ScrobbleTrackNowPlayingEvent, AddressOf LastFMScrobbleTrackNowPlayingEventHandler
        AddHandler Devices.MediaPlayer.Player.ScrobbleTrackCompletedEvent, AddressOf ScrobbleTrackCompletedEventHandler
        ' Copies the session current at construction; later changes arrive through the
        ' session-changed handler.
        If Not scrobbler Is Nothing Then scrobbler.LastFMSession = Remote.MusicServices.MSLastFm.LastFmSession
    End Sub

    Public Sub Close()
        If Not scrobbler Is Nothing Then scrobbler.Close()
    End Sub

    Private Sub LastFMConfigChangedHandler(ByVal newSession As Session)
        If Not scrobbler Is Nothing Then scrobbler.LastFMSession = newSession
    End Sub

    Private Sub LastFMScrobbleTrackNowPlayingEventHandler(ByVal MItem As Devices.WMPInterface.MediaItemTrackOrStream)
        ' Both checks use non-short-circuit And, which is harmless here because neither side
        ' dereferences anything.
        If Not scrobbler Is Nothing And Not MItem Is Nothing Then
            ' The item's ID identifies its music service; natively scrobbled services are skipped.
            If Not Remote.MusicServices.MSManager.IsMusicServiceNativelyScrobbled(CStr(CType(MItem, Devices.WMPInterface.MediaItemBase).ID)) Then scrobbler.UpdateNowPlaying(MItem)
        End If
    End Sub

    Private Sub ScrobbleTrackCompletedEventHandler(ByVal MItem As Devices.WMPInterface.MediaItemTrackOrStream)
        If Not scrobbler Is Nothing And Not MItem Is Nothing Then
            If Not Remote.MusicServices.MSManager.IsMusicServiceNativelyScrobbled(CStr(CType(MItem, Devices.WMPInterface.MediaItemBase).ID)) Then scrobbler.TrackScrobble(MItem)
        End If
    End Sub
End Class
