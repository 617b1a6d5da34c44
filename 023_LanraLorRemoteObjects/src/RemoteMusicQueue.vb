Imports Remote
Imports ApplicationGlobals
Imports Devices
Imports Devices.AVMatrixSwitch
Imports Devices.WMPInterface
Imports Devices.MediaPlayer
Imports BelnoVio

''' -----------------------------------------------------------------------------
''' <summary>
''' The application Music Queue .
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class RemoteMusicQueue
       Inherits MarshalByRefObject
       Implements Remote.iMusicQueue

	''' <summary>
	''' This is separate from the field in RemoteMusicPlayer. It is set only by this class's
	''' handler and stays Nothing until NotifyMatrixChanged is raised.
	''' </summary>
	Private Shared matrix As AVMatrixSwitchBase

       Public Sub New()
		RemoveHandler CurrentMatrix.NotifyMatrixChanged, AddressOf NotifyMatrixChangedHandler
		' A single shared handler is attached for all instances, and writing the shared field
		' updates every instance.
		AddHandler CurrentMatrix.NotifyMatrixChanged, AddressOf NotifyMatrixChangedHandler

       End Sub

	Public Shared Sub NotifyMatrixChangedHandler(ByVal sender As Devices.AVMatrixSwitch.AVMatrixSwitchBase, ByVal e As EventArgs)
		matrix = sender
	End Sub

	Private Function GetSource(ByVal sourceID As Integer) As AVSource_AudioPlayer
		Try
			' While matrix is still Nothing this returns Nothing. Callers then fail on
			' source.Player and trace a NullReferenceException instead.
			If Not matrix Is Nothing Then
				' The cast means a source that is not an audio player, such as a tuner, throws
				' here. That and any bad source ID are rethrown as a new Exception, which each
				' caller traces.
				Return DirectCast(matrix.Sources(sourceID), AVSource_AudioPlayer)
			End If

		Catch ex As Exception
			Throw New Exception("matrix in GetSource has not been initialized.  Error: " & ex.Message)
		End Try
		Return Nothing
	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Add items to now playing list
	''' </summary>
	''' <param name="SelectionList"></param>
	''' <param name="AddToQueue">Inssert at end of Playing Queue</param>
	''' <remarks>
	''' Note: Will break queue, so next song will play after SelectionList, unless MQReShuffle() is called
	''' </remarks>
	''' -----------------------------------------------------------------------------
	Public Sub MQAddItems(ByVal sourceID As Integer, ByVal SelectionList As MediaLibrarySelection, ByVal AddToQueue As Boolean) Implements Remote.iMusicQueue.MQAddItems

		Try
			Dim source As AVSource_AudioPlayer = GetSource(sourceID)

			' AddToQueue is passed through as given. The third argument is always True from
			' here.
			source.Player.AddToNowPlayingList(SelectionList, AddToQueue, True)
		Catch ex As Exception
			' Queue errors are traced with event ID 201 and the method name, and are never
			' passed back to the client.
			glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error in MQAddItems():" & ex.Message & ControlChars.NewLine & ex.StackTrace)
		End Try

	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Clear Playing Queue
	''' </summary>
	''' <remarks>
	''' </remarks>
	''' -----------------------------------------------------------------------------
	Public Sub MQClearItems(ByVal sourceID As Integer) Implements Remote.iMusicQueue.MQClearItems
		Try
			Dim source As AVSource_AudioPlayer = GetSource(sourceID)

			source.Player.ClearNowPlayingList()

		Catch ex As Exception
			glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error in MQClearItems():" & ex.Message & ControlChars.NewLine & ex.StackTrace)
		End Try
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Delete a song from the queue
	''' </summary>
	''' <param name="ItemID">Zero Based queue position of item to be removed</param>
	''' <remarks>
	''' </remarks>
	''' -----------------------------------------------------------------------------
	Public Sub MQDeleteItem(ByVal sourceID As Integer, ByVal itemID As Integer) Implements Remote.iMusicQueue.MQDeleteItem

		Try
			Dim source As AVSource_AudioPlayer = GetSource(sourceID)

			' itemID is a zero-based queue position and is forwarded to the player without a
			' range check.
			source.Player.DeleteSong(itemID)
		Catch ex As Exception
			glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error in MQDeleteItem():" & ex.Message & ControlChars.NewLine & ex.StackTrace)
		End Try
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Return current items id (0 based)
	''' </summary>
	''' <returns></returns>
	''' <remarks>
	''' </remarks>
	''' -----------------------------------------------------------------------------
	Public Function MQGetCurrentItemID(ByVal sourceID As Integer) As Integer Implements Remote.iMusicQueue.MQGetCurrentItemID
		Try
			Dim source As AVSource_AudioPlayer = GetSource(sourceID)

			Return source.Player.GetNowPlayingSongIndex()

		Catch ex As Exception
			glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error in MQGetCurrentItemID():" & ex.Message & ControlChars.NewLine & ex.StackTrace)

		End Try

           ' Returning Nothing from an Integer function yields 0, so a failure reads the same as
           ' the first queue position.
           Return Nothing
	End Function


	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Called by MusicQueuePageBase::GetImageUrl to retrieve image. Timing between connection of
	''' device and launch of music player can sometimes cause a failure to find the AudioPlayer
	''' </summary>
	''' <param name="SourceID"></param>
	''' <param name="ItemID">Zero Based queue position of item</param>
	''' <returns></returns>
	''' <remarks>
	''' </remarks>
	''' -----------------------------------------------------------------------------
	Public Function MQGetItemAlbumCoverArtID(ByVal SourceID As Integer, ByVal ItemID As Integer) As String Implements Remote.iMusicQueue.MQGetItemAlbumCoverArtID

		Try
			Dim mi As MediaItemTrackOrStream
			Dim source As AVSource_AudioPlayer = GetSource(SourceID)
			' ItemID reaches the player unchecked. An out-of-range position ends with Nothing
			' here, whether the player returns Nothing or throws.
			mi = source.Player.GetNowPlayingitem(ItemID)

			If Not mi Is Nothing Then
				Return mi.Artwork
			End If
		Catch ex As Exception
			glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error in MQGetItemAlbumCoverArtID():" & ex.Message & ControlChars.NewLine & ex.StackTrace)

		End Try

		Return Nothing
	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Return a Now Playing List item
	''' </summary>
	''' <param name="ItemID"></param>
	''' <returns></returns>
	''' <remarks>
	''' </remarks>
	''' -----------------------------------------------------------------------------
	Public Function MQGetItem(ByVal SourceID As Integer, ByVal ItemID As Integer) As Remote.MediaItem Implements Remote.iMusicQueue.MQGetItem
		Try
			Dim mi As MediaItemTrackOrStream
			Dim source As AVSource_AudioPlayer = GetSource(SourceID)
			mi = source.Player.GetNowPlayingitem(ItemID)

			If Not mi Is Nothing Then
				Return CreateMusicPlayerItem(mi)
			End If
		Catch ex As Exception
			glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error in MQGetItem():" & ex.Message & ControlChars.NewLine & ex.StackTrace)
		End Try

		Return Nothing
	End Function

	''' <summary>
	''' Builds the queue-row form of an item. It sets no Progress or Controls, always assigns
	''' IsFavorite, and copies StationName into StationSetting. An empty description stays
	''' empty. Nothing in gives Nothing out.
	''' </summary>
	Public Function CreateMusicPlayerItem(ByVal mItem As MediaItemTrackOrStream) As Remote.MediaItem
		Dim mp As New Remote.MediaItem

		If Not mItem Is Nothing Then
			With mp
				.Album = mItem.Album
				.AlbumCoverArtID = mItem.Artwork
				.Artist = mItem.Artists
				.SongOrTitle = mItem.Title
				.GenreOrCategory = mItem.Genres
				.Composer = mItem.Composers
				.Conductor = mItem.Conductors
				.Duration = mItem.Duration
				.Type = mItem.Type
				.ServiceType = mItem.ServiceType

				Select Case mItem.Flags
					Case MediaItemFlagsEnum.StreamItem, MediaItemFlagsEnum.StreamItem Or MediaItemFlagsEnum.AllowAddToQueue
						' Items flagged as streams must be MusicServiceStreamItem, and tracks
						' must be MediaItemTrack. A mismatch throws to the caller instead of
						' returning Nothing.
						With DirectCast(mItem, MusicServiceStreamItem)
							If .Rating > 0 Then
								mp.IsFavorite = True
							Else
								mp.IsFavorite = False
							End If

							mp.StationDescription = .Description
							mp.StationSetting = .StationName
						End With

						.Features = MediaItemFeaturesEnum.Streamed
					Case MediaItemFlagsEnum.TrackItem, MediaItemFlagsEnum.TrackItem Or MediaItemFlagsEnum.AllowAddToQueue
						With DirectCast(mItem, MediaItemTrack)
							mp.YearReleased = .Released
							mp.Track = .Track
							mp.LocationOrUrl = .FileOrStreamURL

						End With

				End Select

			End With

			Return mp
		Else
			Return Nothing
		End If

	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Return a subset of Now Playing List items
	''' </summary>
	''' <param name="StartIndex"></param>
	''' <param name="NumberItems"></param>
	''' <returns></returns>
	''' <remarks>
	''' </remarks>
	''' -----------------------------------------------------------------------------
	Public Function MQGetItems(ByVal SourceID As Integer, ByVal StartIndex As Integer, ByVal NumberItems As Integer) As System.Collections.ArrayList Implements Remote.iMusicQueue.MQGetItems
		Dim ni As New ArrayList
		Try
			Dim source As AVSource_AudioPlayer = GetSource(SourceID)

			' Up to NumberItems items come back. For
			' example, StartIndex 5 with NumberItems 10 asks for indices 5 through 14, and
			' NumberItems 0 asks for none. A negative NumberItems gives an empty list.
			For i As Integer = StartIndex To StartIndex + NumberItems - 1
				' The count is read again on every pass. Indices at or beyond it are skipped
				' rather than failing.
				If i < source.Player.GetNowPlayingList().Count Then
					ni.Add(CreateMusicPlayerItem(source.Player.GetNowPlayingitem(i)))
				End If
			Next
		Catch ex As Exception
			' An exception part way through, such as a failed cast in CreateMusicPlayerItem,
			' stops the loop and returns the items gathered so far. An unset matrix gives an
			' empty list, so this never returns Nothing.
			glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error in MQGetItems():" & ex.Message & ControlChars.NewLine & ex.StackTrace)

		End Try

		Return ni
	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Move to a specific song in Now Playing List (0 based index)
	''' </summary>
	''' <param name="ItemID">Zero based Index of item in queue</param>
	''' <remarks>
	''' </remarks>
	''' -----------------------------------------------------------------------------
	Public Sub MQMoveToItem(ByVal sourceID As Integer, ByVal itemID As Integer) Implements Remote.iMusicQueue.MQMoveToItem
		Try
			Dim source As AVSource_AudioPlayer = GetSource(sourceID)

			' itemID is forwarded unchecked, and a failed skip is only traced.
			source.Player.NowPlayingSkipToSongByIndex(itemID)
		Catch ex As Exception
			glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Unable to move to item in MQMoveToItem():" & ex.Message & ControlChars.NewLine & ex.StackTrace)

		End Try
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Move to next song in Playing List
	''' </summary>
	''' <remarks>
	''' </remarks>
	''' -----------------------------------------------------------------------------
	Public Sub MQMoveToNextItem(ByVal sourceID As Integer) Implements Remote.iMusicQueue.MQMoveToNextItem
		Try
			Dim source As AVSource_AudioPlayer = GetSource(sourceID)

			source.Player.NextMusic()
		Catch ex As Exception
			glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Unable to move to item in MQMoveToNextItem():" & ex.Message & ControlChars.NewLine & ex.StackTrace)
		End Try
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Move to previous item in Now Playing List
	''' </summary>
	''' <remarks>
	''' </remarks>
	''' -----------------------------------------------------------------------------
	Public Sub MQMoveToPreviousItem(ByVal sourceID As Integer) Implements Remote.iMusicQueue.MQMoveToPreviousItem
		Try
			Dim source As AVSource_AudioPlayer = GetSource(sourceID)

			source.Player.PreviousMusic()
		Catch ex As Exception
			glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Unable to move to item in MQMoveToPreviousItem():" & ex.Message & ControlChars.NewLine & ex.StackTrace)
		End Try
	End Sub

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Returns number of items already played
	''' </summary>
	''' <returns></returns>
	''' <remarks>
	''' </remarks>
	''' -----------------------------------------------------------------------------
	Public Function MQPlayedItems(ByVal sourceID As Integer) As Integer Implements Remote.iMusicQueue.MQPlayedItems
		Try
			Dim source As AVSource_AudioPlayer = GetSource(sourceID)

			' The current item counts as played, so a current index of 2 gives 3.
			Return source.Player.GetNowPlayingSongIndex() + 1
		Catch ex As Exception
			glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error in MQPlayedItems():" & ex.Message & ControlChars.NewLine & ex.StackTrace)

		End Try

		' Failure returns 0.
		Return Nothing
	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Return total duration for all items in the Now Playing List
	''' </summary>
	''' <returns></returns>
	''' <remarks>
	''' </remarks>
	''' -----------------------------------------------------------------------------
	Public Function MQTotalDuration(ByVal SourceID As Integer) As Integer Implements Remote.iMusicQueue.MQTotalDuration
		Try
			Dim source As AVSource_AudioPlayer = GetSource(SourceID)

			Return source.Player.TotalDuration

		Catch ex As Exception
			glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error in MQTotalDuration():" & ex.Message & ControlChars.NewLine & ex.StackTrace)
		End Try
		' Failure returns 0, which reads the same as an empty queue.
		Return Nothing
	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Return total number items in Now Playing List
	''' </summary>
	''' <returns></returns>
	''' <remarks>
	''' </remarks>
	''' -----------------------------------------------------------------------------
	Public Function MQTotalItems(ByVal sourceID As Integer) As Integer Implements Remote.iMusicQueue.MQTotalItems
		Try
			Dim source As AVSource_AudioPlayer = GetSource(sourceID)

			Return source.Player.TotalItems
		Catch ex As Exception
			glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error in MQTotalItems():" & ex.Message & ControlChars.NewLine & ex.StackTrace)
		End Try
		' Failure returns 0, which reads the same as an empty queue.
		Return Nothing

	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Returns total number seconds played for all Now Playing List items
	''' </summary>
	''' <returns></returns>
	''' <remarks>
	''' </remarks>
	''' -----------------------------------------------------------------------------
	Public Function MQTotalProgress(ByVal sourceID As Integer) As Integer Implements Remote.iMusicQueue.MQTotalProgress
		Try
			Dim source As AVSource_AudioPlayer = GetSource(sourceID)

			Return source.Player.TotalProgress
		Catch ex As Exception
			glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error in MQTotalProgress():" & ex.Message & ControlChars.NewLine & ex.StackTrace)

		End Try
		' Failure returns 0, which reads the same as nothing played.
		Return Nothing
	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Used to implement shuffle
	''' </summary>
	''' <remarks>
	''' Broken queue selection, so next song will play after SelectionList
	''' </remarks>
	''' -----------------------------------------------------------------------------
	Public Sub MQReShuffle(ByVal sourceID As Integer) Implements Remote.iMusicQueue.MQReShuffle
		Try
			Dim source As AVSource_AudioPlayer = GetSource(sourceID)
			source.Player.ReShuffle()

		Catch ex As Exception
			glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error in MQReShuffle():" & ex.Message & ControlChars.NewLine & ex.StackTrace)
		End Try

	End Sub

End Class
