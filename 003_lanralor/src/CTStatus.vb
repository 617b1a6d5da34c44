''' <summary>
''' Holds a serializable snapshot of remote playback state (application, zone, source, media player
''' position and items, now-playing item, source lock and tuner capabilities) in public fields, so
''' it can be filled and transferred as one object.
''' </summary>
<Serializable()> _
Public Class CTStatus
    Public ApplicationStatus As Remote.AppStatus
    Public Zone As Remote.ZoneInfo
    Public Source As Remote.SourceInfo
    Public MPStatus As Remote.NowPlayingStatusEnum
    Public MPCurrentSong As Remote.MediaItem
    Public MPNextSong As Remote.MediaItem
    ''' <summary>
    ''' Nothing sets these integers, so each stays zero until a caller assigns it.
    ''' </summary>
    Public MPCurrentItem As Integer
    Public MPTotalItems As Integer
    Public MPTotalProgress As Integer
    Public MPTotalDuration As Integer
    Public MPAllowSetPosition As Boolean
    Public NPMediaItem As lanralor.com.WebService._2009._07.NowPlayingMediaItem2
    Public SourceLocked As Boolean
    Public SourceLockedZoneName As String
    Public TunerCapabilities As Remote.TunerCapabilitiesEnum
End Class
