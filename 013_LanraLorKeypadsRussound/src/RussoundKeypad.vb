Imports System.Text
Imports Remote

''' <summary>
''' Numeric event codes received as EventCode in PeripheralEventMessageHandler; codes not listed
''' here match no case and are ignored.
''' </summary>
Public Enum RNET_PeripheralEventCode
    Pause = 30
    Plus = 47
    Minus = 48
    Previous = 15
    [Next] = 14
End Enum


Public Class RussoundKeypad

    ''' <summary>
    ''' Set by each constructor from the global service; while it is Nothing, button events and
    ''' status lookups do nothing.
    ''' </summary>
    Private Shared _svc As BelnoVio.SystemSvc

    ''' <summary>
    ''' Playlist shown on a keypad and waiting for Pause to confirm it; Nothing means no menu choice
    ''' is pending.
    ''' </summary>
    Private Shared DisplayedPlaylistID As String = Nothing
    ''' <summary>
    ''' Held as a String but compared with Integer source IDs through VB's implicit conversion;
    ''' identifies which source's keypad shows the menu.
    ''' </summary>
    Private Shared DisplayedSourceID As String = Nothing

    ''' <summary>
    ''' Restarted on every Plus/Minus press, so the menu stays up for five seconds after the last
    ''' press.
    ''' </summary>
    Private Shared WithEvents PlaylistMenuTimer As New Timers.Timer(5000)

    Public Sub New()
        ' One-shot: the timer fires once per Start rather than repeating.
        PlaylistMenuTimer.AutoReset = False

        _svc = ApplicationGlobals.Globals.glbWCFSvc

        AddHandler Devices.AVMatrixSwitch.Russound_CAV_6_6.PeripheralEvent, AddressOf PeripheralEventMessageHandler
        AddHandler Devices.AVMatrixSwitch.Russound_CAV_6_6.PeripheralNowPlayingState, AddressOf PeripheralNowPlayingStateHandler
    End Sub

    Public Sub Close()
        If PlaylistMenuTimer IsNot Nothing Then
            PlaylistMenuTimer.Stop()
        End If
        ' Close must run before the instance is dropped, or the matrix events keep calling these
        ' handlers.
        RemoveHandler Devices.AVMatrixSwitch.Russound_CAV_6_6.PeripheralEvent, AddressOf PeripheralEventMessageHandler
        RemoveHandler Devices.AVMatrixSwitch.Russound_CAV_6_6.PeripheralNowPlayingState, AddressOf PeripheralNowPlayingStateHandler
    End Sub


    ''' <summary>
    ''' Message is ByRef so the matrix can show this text instead of its own; it is left unchanged
    ''' when no status is found.
    ''' </summary>
    Private Sub PeripheralNowPlayingStateHandler(ByVal matrix As Devices.AVMatrixSwitch.Russound_CAV_6_6, ByVal SourceID As Integer, ByRef Message As String)
        Dim msg As String = GetCurrentMessage(matrix, SourceID)
        If msg IsNot Nothing Then
            Message = msg
        End If
    End Sub

    ''' <summary>
    ''' Returns "Paused" or "Stopped" for those states, otherwise the value of the media item's
    ''' "ServiceType" attribute, otherwise Nothing; any exception, such as a bad source index, also
    ''' yields Nothing.
    ''' </summary>
    Private Shared Function GetCurrentMessage(ByVal matrix As Devices.AVMatrixSwitch.Russound_CAV_6_6, ByVal SourceID As Integer) As String
        Try
            Dim source As Devices.AVMatrixSwitch.AVSource = matrix.Sources(SourceID)
            If source IsNot Nothing AndAlso source.IsMediaPlayerDevice Then
                If _svc IsNot Nothing Then
                    Dim info As BelnoVio.NowPlayingMediaItem2 = _svc.GetCurrentSongBySource3(source)
                    If info IsNot Nothing Then
                        If info.Status = Remote.NowPlayingStatusEnum.Paused Then
                            Return "Paused"
                        ElseIf info.Status = Remote.NowPlayingStatusEnum.Stopped Then
                            Return "Stopped"
                        End If

                        If info.MediaItem IsNot Nothing AndAlso info.MediaItem.Attributes IsNot Nothing Then
                            For Each attribute In info.MediaItem.Attributes
                                If attribute.Key = "ServiceType" Then
                                    Return attribute.Value
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Private Sub PeripheralEventMessageHandler(ByVal matrix As Devices.AVMatrixSwitch.Russound_CAV_6_6, ByVal SourceID As Integer, ByVal EventCode As Integer)
        Dim source As Devices.AVMatrixSwitch.AVSource = matrix.Sources(SourceID)
        If source IsNot Nothing AndAlso source.IsMediaPlayerDevice Then
            If _svc IsNot Nothing Then
                Select Case CType(EventCode, RNET_PeripheralEventCode)
                    Case RNET_PeripheralEventCode.Plus, RNET_PeripheralEventCode.Minus
                        PlaylistMenuTimer.Stop()

                        Dim playlistsSvc As New BelnoVio.CTPlaylists
                        Dim playlists As List(Of BelnoVio.CTPlaylistInfo) = playlistsSvc.GetLanraLorPlaylists

                        Dim playlistID As String = Nothing
                        If playlists IsNot Nothing AndAlso playlists.Count > 0 Then
                            ' Cycling continues only when a playlist is already shown for this
                            ' same source; otherwise the menu starts at the first playlist.
                            If DisplayedPlaylistID IsNot Nothing And DisplayedSourceID = SourceID Then
                                ' If the shown playlist is no longer in the list, the index stays
                                ' -1, so Minus wraps to the last entry and Plus moves to 0. With 3
                                ' playlists, Minus at 0 gives -1, which wraps to 2; Plus at 2
                                ' gives 3, which wraps to 0.
                                Dim currentIndex As Integer = -1
                                For i As Integer = 0 To playlists.Count - 1
                                    If playlists(i).PlaylistID = DisplayedPlaylistID Then
                                        currentIndex = i
                                        Exit For
                                    End If
                                Next

                                If EventCode = RNET_PeripheralEventCode.Minus Then
                                    currentIndex -= 1
                                    If currentIndex < 0 Then
                                        currentIndex = playlists.Count - 1
                                    End If
                                Else
                                    currentIndex += 1
                                    If currentIndex >= playlists.Count Then
                                        currentIndex = 0
                                    End If
                                End If

                                playlistID = playlists(currentIndex).PlaylistID
                            Else
                                playlistID = playlists(0).PlaylistID
                                DisplayedSourceID = SourceID
                            End If
                        End If

                        If playlistID IsNot Nothing Then
                            DisplayedPlaylistID = playlistID
                            DisplayedSourceID = SourceID

                            ' The playlist name is sent as ASCII bytes to the keypad's second
                            ' display line.
                            matrix.SendRNETBroadcastMessage(SourceID, ASCIIEncoding.ASCII.GetBytes(playlistsSvc.GetPlaylistNameByID(playlistID)), Devices.AVMatrixSwitch.BroadcastMultiFieldEnum.Line2)

                            PlaylistMenuTimer.Start()
                        Else
                            ' Clearing the choice makes a later Pause fall back to play/pause.
                            DisplayedPlaylistID = Nothing
                            matrix.SendRNETBroadcastMessage(SourceID, ASCIIEncoding.ASCII.GetBytes("No Playlists Available"), Devices.AVMatrixSwitch.BroadcastMultiFieldEnum.Line2)
                        End If

                    Case RNET_PeripheralEventCode.Pause
                        'Special case for activiting playlist
                        If DisplayedPlaylistID IsNot Nothing And SourceID = DisplayedSourceID Then
                            Dim playlistssvc As New BelnoVio.CTPlaylists
                            playlistssvc.PlayLanraLorPlaylist2(SourceID, DisplayedPlaylistID, Remote.AddToQueueEnum.ReplaceAndPlayNow)
                            DisplayedPlaylistID = Nothing
                        Else

                            'Standard case for play/pause
                            Dim info As BelnoVio.NowPlayingMediaItem2 = _svc.GetCurrentSongBySource3(source)
                            If info IsNot Nothing Then
                                ' Stopped or paused starts playback. Playing without the CanPause
                                ' flag stops playback; otherwise it pauses.
                                If info.Status = Remote.NowPlayingStatusEnum.Stopped Or info.Status = Remote.NowPlayingStatusEnum.Paused Then
                                    _svc.PlaySong(source)
                                ElseIf (info.Controls And BelnoVio.NowPlayingControlsEnum.CanPause) = 0 Then
                                    _svc.StopSong(source)
                                Else
                                    _svc.PauseSong(source)
                                End If

                                ' Refreshes the keypad display with the state after the command.
                                Dim message As String = GetCurrentMessage(matrix, SourceID)
                                If message IsNot Nothing Then
                                    matrix.SendRNETBroadcastMessage(SourceID, ASCIIEncoding.ASCII.GetBytes(message), Devices.AVMatrixSwitch.BroadcastMultiFieldEnum.Line2)
                                End If
                            End If
                        End If

                    ' Previous and Next are passed straight to the service without a display
                    ' update.
                    Case RNET_PeripheralEventCode.Previous
                        _svc.PreviousSong(source)

                    Case RNET_PeripheralEventCode.Next
                        _svc.NextSong(source)

                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on a timer thread and uses the globally current matrix and the last DisplayedSourceID.
    ''' Clearing DisplayedPlaylistID ends the menu, so Pause goes back to toggling playback.
    ''' </summary>
    Private Shared Sub PlaylistMenuTimer_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles PlaylistMenuTimer.Elapsed
        Dim message As String = GetCurrentMessage(CType(Devices.AVMatrixSwitch.CurrentMatrix.Matrix, Devices.AVMatrixSwitch.Russound_CAV_6_6), DisplayedSourceID)
        If message IsNot Nothing Then
            CType(Devices.AVMatrixSwitch.CurrentMatrix.Matrix, Devices.AVMatrixSwitch.Russound_CAV_6_6).SendRNETBroadcastMessage(DisplayedSourceID, ASCIIEncoding.ASCII.GetBytes(message), Devices.AVMatrixSwitch.BroadcastMultiFieldEnum.Line2)
        End If
        DisplayedPlaylistID = Nothing
    End Sub
End Class
