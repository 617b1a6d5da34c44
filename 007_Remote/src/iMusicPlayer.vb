''' <summary>
''' Transport control and now-playing queries for a player source, each keyed by sourceID. Cover art
''' comes either without a size or scaled to a given width and height, and status has two query
''' forms.
''' </summary>
Public Interface iMusicPlayer
  Sub MPPlay(ByVal sourceID As Int32)
  Sub MPStop(ByVal sourceID As Int32)
  Sub MPPause(ByVal sourceID As Int32)
  Sub MPSetPosition(ByVal sourceID As Int32, ByVal NewPosition As Int32)
  Function MPGetPosition(ByVal sourceID As Int32) As Int32
  Function MPGetCurrentSong(ByVal sourceID As Int32) As MediaItem
  Function MPGetCurrentSongCoverArt2(ByVal sourceID As Int32, ByVal Width As Int32, ByVal Height As Int32) As Byte()
  Function MPGetCurrentSongCoverArt(ByVal sourceID As Int32) As Byte()
  Function MPGetStatus(ByVal sourceID As Int32) As NowPlayingStatusEnum

    Function MPGetStatus2(ByVal sourceID As Int32) As NowPlayingStatusEnum
End Interface
