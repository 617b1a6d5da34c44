Imports Remote
Imports Remote.MusicServices
Imports Devices
Imports Devices.AVMatrixSwitch
Imports Devices.WMPInterface
Imports Devices.MediaPlayer
Imports BelnoVio
Imports ApplicationGlobals


Public Class RemoteMusicPlayer
	Inherits MarshalByRefObject
	Implements Remote.iMusicPlayer

	''' <summary>
	''' This field is shared by every instance and written only by NotifyMatrixChangedHandler.
	''' It stays Nothing until CurrentMatrix raises NotifyMatrixChanged, and until then every
	''' source lookup yields Nothing.
	''' </summary>
	Private Shared matrix As AVMatrixSwitchBase

	Public Sub New()
		' The handler is Shared, so removing it first leaves one subscription for all instances.
		RemoveHandler CurrentMatrix.NotifyMatrixChanged, AddressOf NotifyMatrixChangedHandler
		AddHandler CurrentMatrix.NotifyMatrixChanged, AddressOf NotifyMatrixChangedHandler

	End Sub

	Public Shared Sub NotifyMatrixChangedHandler(ByVal sender As Devices.AVMatrixSwitch.AVMatrixSwitchBase, ByVal e As EventArgs)
		matrix = sender
	End Sub

	Private Function GetSource(ByVal sourceID As Integer) As AVSource
		Try
			If Not matrix Is Nothing Then
				Return matrix.Sources(sourceID)
			End If

		Catch ex As Exception
			' Any failure of the lookup, including an out-of-range source ID, is rethrown as a
			' new Exception carrying the original message.
			Throw New Exception("matrix in GetSource has not been initialized.  Error: " & ex.Message)
		End Try
		Return Nothing
	End Function

	Private Function GetSourceByZoneID(ByVal ZoneID As Integer) As AVSource
		Try
			If Not matrix Is Nothing Then
				' Zone IDs outside 0 to NumberOfZones - 1 return Nothing instead of throwing.
				' A valid zone resolves to the source it is currently switched to.
				If ZoneID >= 0 And ZoneID < matrix.NumberOfZones.Value Then
					Dim z As AVZone = matrix.Zones(ZoneID)
					Return matrix.Sources(z.Source.Value)
				End If
			End If

		Catch ex As Exception
			Throw New Exception("matrix in GetSource has not been initialized.  Error: " & ex.Message)
		End Try
		Return Nothing
	End Function

	''' <summary>
	''' Returns Nothing before the application has initialized, for sources that are neither
	''' media players nor tuners, and when nothing sits at the current queue index. Any
	''' exception is swallowed and also gives Nothing.
	''' </summary>
	Public Function MPGetCurrentSong(ByVal sourceID As Integer) As Remote.MediaItem Implements Remote.iMusicPlayer.MPGetCurrentSong

		Try
			If AppStatusNotification.NotifyAppStatus.AppInitialized Then

				If GetSource(sourceID).IsMediaPlayerDevice() Then
					'Read from Now Playing List
					Dim source As AVSource_AudioPlayer = DirectCast(GetSource(sourceID), AVSource_AudioPlayer)

					Dim mi As MediaItemTrackOrStream = source.Player.GetNowPlayingitem(source.Player.GetNowPlayingSongIndex)
					If Not mi Is Nothing Then
						Dim mp As New Remote.MediaItem

						With mp
							.Album = mi.Album
							.AlbumCoverArtID = mi.Artwork  'LanraLor is using the compilation album art id rather than the actual album art id
							.Artist = mi.Artists
							.SongOrTitle = mi.Title
							.GenreOrCategory = mi.Genres
							.Composer = mi.Composers
							.Conductor = mi.Conductors
							.Duration = mi.Duration
							.Progress = CType(source.Player, Devices.MediaPlayer.Player).Progress
							.Type = mi.Type
							.ServiceType = mi.ServiceType

							'Set flags based on media type
							Select Case mi.Flags
								Case MediaItemFlagsEnum.StreamItem, MediaItemFlagsEnum.StreamItem Or MediaItemFlagsEnum.AllowAddToQueue
									.Features = MediaItemFeaturesEnum.Streamed

									' A stream flag requires the item to be a
									' MusicServiceStreamItem. Any other type throws here, and
									' the whole call returns Nothing.
									With DirectCast(mi, MusicServiceStreamItem)
										If .Rating > 0 Then mp.IsFavorite = True
										mp.StationDescription = .Description

										'Some music services do not return song descriptions for streaming media.  If this is the case add the station name
										'to the station description as well
										If .Description = "" Then mp.StationDescription = .StationName
									End With
								Case MediaItemFlagsEnum.TrackItem, MediaItemFlagsEnum.TrackItem Or MediaItemFlagsEnum.AllowAddToQueue
									' Items whose flags match neither case keep the default
									' Features, location, year and track.
									.LocationOrUrl = mi.FileOrStreamURL
									.YearReleased = CType(mi, MediaItemTrack).Released
									.Track = CType(mi, MediaItemTrack).Track
							End Select

							Select Case mi.Type
								Case Remote.MediaItemTypeEnum.MusicService
									'This information is only available for LanraLor internet radio.  For now the only way to find out what music
									'services are available are by listing the music services in the library.  This list is not comprehensive when
									'allowing the addition of unsupported music servies that have been purchased by LanraLor, but it is the only
									'method currently available.
									Dim c As Remote.MusicServices.MSConfig = MSManager.Config(mi.MediaLibraryID)
									If Not c Is Nothing Then
										mp.Controls = SystemSvc.ConfigureMusicServiceControls(c.PlayerSettings)
										If c.ImplementsQueue Then
											If MSManager.IsNextOrPrevTrackEnabled(mi.ID, True) Then
												mp.Controls = mp.Controls Or PlayerControlsEnum.NextSong
											End If
											If MSManager.IsNextOrPrevTrackEnabled(mi.ID, False) Then
												mp.Controls = mp.Controls Or PlayerControlsEnum.PreviousSong
											End If
										Else
											If SystemSvc.IsNextTrackEnabled(source.Player) Then mp.Controls = mp.Controls Or PlayerControlsEnum.NextSong
											If SystemSvc.IsPrevTrackEnabled(source.Player) Then mp.Controls = mp.Controls Or PlayerControlsEnum.PreviousSong
										End If
									Else
										mp.Controls = (PlayerControlsEnum.Play Or PlayerControlsEnum.Pause)
									End If

									'CT deprecated the Internet Radio library, so all internet radio will be found in the Music Services library
									If DirectCast(mi, MusicServiceStreamItem).Rating > 0 Then mp.IsFavorite = True
								Case Remote.MediaItemTypeEnum.iNetRadio, Remote.MediaItemTypeEnum.Unknown
									mp.Controls = CType((PlayerControlsEnum.Play Or PlayerControlsEnum.Pause Or PlayerControlsEnum.StartOver Or PlayerControlsEnum.Shuffle Or PlayerControlsEnum.Repeat), PlayerControlsEnum)
									' Seek is offered only when the player reports a positive
									' duration, so a zero-duration item gets no seek control.
									If CType(source.Player, Devices.MediaPlayer.Player).Duration > 0 Then mp.Controls = mp.Controls Or PlayerControlsEnum.Seek

									If SystemSvc.IsNextTrackEnabled(source.Player) Then mp.Controls = mp.Controls Or PlayerControlsEnum.NextSong
									If SystemSvc.IsPrevTrackEnabled(source.Player) Then mp.Controls = mp.Controls Or PlayerControlsEnum.PreviousSong
							End Select

							'No need to check if cover art exists if player isn't playing.  If it did we would have to
							'get the timer started again to track progress info and cover art changes and get into endless loop
							'We will check for cover art anyways in 1 file.
							If source.Player.IsSongPlaying Then
								' Playlists is offered only when ShowCover is already among
								' the controls and the queue holds at least one item.
								If SystemSvc.AreBitsSet(mp.Controls, PlayerControlsEnum.ShowCover) Then
									If source.Player.TotalItems > 0 Then mp.Controls = mp.Controls Or PlayerControlsEnum.Playlists
								End If

								If mi.ArtistImagePictsAvailable Then
									mp.NowPlayingImagesAvailable = True
									mp.Controls = mp.Controls Or PlayerControlsEnum.NowPlayingImages
								End If
							End If
						End With

						Return mp
					End If

				ElseIf GetSource(sourceID).IsTunerDevice() Then
					' Tuner sources are answered by RemoteTuner with station info in place of
					' a track.
					Dim rt As New RemoteTuner
					Dim stationInfo As Remote.MediaItem = rt.TunerGetStationInfo(sourceID)

					Return stationInfo

				End If
			End If
		Catch ex As Exception

		End Try
		Return Nothing
	End Function

	''' <summary>
	''' On failure the exception is swallowed and the enum's default value is returned.
	''' </summary>
	Public Function MPGetStatus(ByVal sourceID As Integer) As Remote.NowPlayingStatusEnum Implements Remote.iMusicPlayer.MPGetStatus
		Try
			Dim source As AVSource_AudioPlayer = DirectCast(GetSource(sourceID), AVSource_AudioPlayer)

			Return source.Player.PlayerStatus()
		Catch ex As Exception

		End Try

	End Function

	''' <summary>
	''' On failure the exception is swallowed and the enum's default value is returned.
	''' </summary>
	Public Function MPGetStatus2(ByVal sourceID As Integer) As Remote.NowPlayingStatusEnum Implements Remote.iMusicPlayer.MPGetStatus2
		Try
			Dim source As AVSource_AudioPlayer = DirectCast(GetSource(sourceID), AVSource_AudioPlayer)

			Return source.Player.PlayerStatus2()
		Catch ex As Exception

		End Try
	End Function

	''' <summary>
	''' Transport commands swallow every failure, including an unknown source or one that is not
	''' an audio player, so the client gets no sign that nothing happened.
	''' </summary>
	Public Sub MPPause(ByVal sourceID As Integer) Implements Remote.iMusicPlayer.MPPause
		Try
			Dim source As AVSource_AudioPlayer = DirectCast(GetSource(sourceID), AVSource_AudioPlayer)
			source.Player.PauseMusic()

		Catch ex As Exception

		End Try
	End Sub

	Public Sub MPPlay(ByVal sourceID As Integer) Implements Remote.iMusicPlayer.MPPlay
		Try
			Dim source As AVSource_AudioPlayer = DirectCast(GetSource(sourceID), AVSource_AudioPlayer)
			source.Player.PlayMusic()

		Catch ex As Exception

		End Try
	End Sub

	Public Sub MPStop(ByVal sourceID As Integer) Implements Remote.iMusicPlayer.MPStop
		Try
			Dim source As AVSource_AudioPlayer = DirectCast(GetSource(sourceID), AVSource_AudioPlayer)
			source.Player.StopMusic(False)
		Catch ex As Exception

		End Try
	End Sub

	Public Sub MPSetPosition(ByVal sourceID As Integer, ByVal NewPosition As Integer) Implements Remote.iMusicPlayer.MPSetPosition
		Try
			Dim source As AVSource_AudioPlayer = DirectCast(GetSource(sourceID), AVSource_AudioPlayer)
			' The position is passed to the player unchanged, with no range check here.
			source.Player.SetPosition(NewPosition)
		Catch ex As Exception

		End Try
	End Sub

	Public Function MPGetCurrentSongCoverArt(ByVal sourceID As Integer) As Byte() Implements Remote.iMusicPlayer.MPGetCurrentSongCoverArt
		Try
			Dim source As AVSource_AudioPlayer = DirectCast(GetSource(sourceID), AVSource_AudioPlayer)

			Return source.Player.Picture()

		Catch ex As Exception
		End Try

		Return Nothing
	End Function

	''' <summary>
	''' This member has no handler. Lookup failures and a source that is not an audio player
	''' reach the client as exceptions, while an unset matrix returns 0.
	''' </summary>
	Public Function MPGetPosition(ByVal sourceID As Integer) As Integer Implements iMusicPlayer.MPGetPosition
		Dim source As AVSource_AudioPlayer = DirectCast(GetSource(sourceID), AVSource_AudioPlayer)
		If Not source Is Nothing Then
			Return source.Player.Progress()
		End If

	End Function

	Public Function MPGetCurrentSongCoverArt2(ByVal sourceID As Integer, ByVal Width As Integer, ByVal Height As Integer) As Byte() Implements iMusicPlayer.MPGetCurrentSongCoverArt2
		Try
			' Art comes from the player's AlbumCoverArtID, not the queue item's Artwork.
			' Nothing is returned for non-media-player sources, a missing ID, missing artwork
			' or any error.
			Dim source As AVSource = GetSource(sourceID)

			If Not source Is Nothing AndAlso source.IsMediaPlayerDevice Then
				Dim SystemSvc As New BelnoVio.SystemSvc()
				Dim player As Devices.MediaPlayer.Player = DirectCast(source, AVSource_AudioPlayer).Player
				If Not player.AlbumCoverArtID Is Nothing Then
					Dim thumb As Artwork = SystemSvc.GetArtwork2(player.AlbumCoverArtID, 1, Width, Height, 0, 0, 0, 0)
					If Not thumb Is Nothing Then
						Return thumb.Data
					End If
				End If
			End If

		Catch ex As Exception

		End Try

		Return Nothing
	End Function
End Class
