''' <summary>
''' Code to provide playlist interfaces to Windows Media Player
''' </summary>
''' <remarks></remarks>
Public Class WMPlaylistCollection
    Inherits PlaylistCollectionBase


    ''' <summary>
    ''' Singleton used to hold the class handle
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared WithEvents _Player As New WMPLib.WindowsMediaPlayer
    ''' <summary>
    ''' Playlists that should be hidden for some device reason
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _ExcludedPlaylists As ArrayList
    ''' <summary>
    ''' Holds contents of Windows Media Administrative playlists
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _UnfilteredPlaylists As ArrayList
    ''' <summary>
    ''' Holds the instance of the playlist collection
    ''' </summary>
    ''' <remarks></remarks>
    Private _Collection As WMPLib.IWMPPlaylistCollection 'holds playlists
    ''' <summary>
    ''' Generates unique playlists for naming
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _UniquePlaylist As Integer

    ''' <summary>
    ''' List of the playlists in Windows Media Player Readonly
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' All instances share this one player object, so every collection reads the same library.
        _Collection = _Player.playlistCollection
        RefreshPlaylists()
        ' The event is shared, so assigning ExcludedPlaylists refreshes every live collection, not
        ' only this one.
        AddHandler PlaylistsChanged, AddressOf RefreshPlaylists
    End Sub
    ''' <summary>
    ''' Reloads the playlists into the collection
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub RefreshPlaylists()
        Try
            ' The list is emptied before the player is queried, so a failure part way through
            ' leaves only the playlists read so far.
            myPlaylists.Clear()

            If _Player IsNot Nothing Then
                Dim playlists As WMPLib.IWMPPlaylist
                _UnfilteredPlaylists = New ArrayList
                playlists = _Player.mediaCollection.getByAttribute("MediaType", "Playlist")

                For i As Integer = 0 To playlists.count - 1
                    Dim attrib As String = playlists.Item(i).getItemInfo("MediaContentTypes")
                    ' Only entries whose MediaContentTypes is empty, "1" or "3" are considered;
                    ' any other value is skipped.
                    If attrib.Length = 0 Or attrib.CompareTo("1") = 0 Or attrib.CompareTo("3") = 0 Then
                        Dim cuttoff As String = playlists.Item(i).getItemInfo("Title")
                        ' Titles are compared case-insensitively against what is already loaded,
                        ' so of two playlists named "Rock" and "rock" only the first is kept.
                        If IsPlaylistNameUnique(cuttoff) Then
                            Dim playlistsbyname As WMPLib.IWMPPlaylistArray
                            playlistsbyname = _Player.playlistCollection.getByName(cuttoff)
                            If playlistsbyname.count <> 0 Then
                                Try
                                    ' Empty playlists are left out of both lists. An error on one
                                    ' playlist is swallowed so the rest still load.
                                    If playlistsbyname.Item(0).count <> 0 Then
                                        ' The name is recorded before exclusion is applied, so the
                                        ' unfiltered list also holds hidden playlists.
                                        _UnfilteredPlaylists.Add(playlistsbyname.Item(0).name)
                                        If IsPlaylistExcluded(playlistsbyname.Item(0).name) = False Then
                                            myPlaylists.Add(New WMPlaylist(playlistsbyname.Item(0)))
                                        End If
                                    End If
                                Catch ex As Exception

                                End Try
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 200, "Error Reading Playlists.  Please check to make sure your playlists run correctly under Windows Media." & vbCrLf & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Returns true if the playlist should be hidden by the program
    ''' </summary>
    ''' <param name="Name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsPlaylistExcluded(ByVal Name As String) As Boolean
        ' A list that was never assigned hides nothing.
        If _ExcludedPlaylists IsNot Nothing Then
            For i As Integer = 0 To _ExcludedPlaylists.Count - 1
                ' Matching is exact and case-sensitive, unlike the case-insensitive uniqueness
                ' check.
                If Object.Equals(_ExcludedPlaylists.Item(i), Name) Then Return True
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Nothing until the first refresh, then replaced with a new list on each refresh.
    ''' </summary>
    Public Shared ReadOnly Property UnfilteredPlaylists() As ArrayList
        Get
            Return _UnfilteredPlaylists
        End Get
    End Property
    ''' <summary>
    ''' Creates a playlist and makes WMP aware of it
    ''' </summary>
    ''' <param name="name">Name of the playlist</param>
    ''' <returns>Base interface for playlists</returns>
    ''' <remarks></remarks>
    Public Overrides Function CreatePlaylist(ByVal name As String) As PlaylistBase
        Dim wmp As WMPlaylist = Nothing
        Dim wmpPlaylist As WMPLib.IWMPPlaylist

        ' Nothing or an empty name gets a generated one.
        If String.IsNullOrEmpty(name) Then name = CreateUniquePlaylistName()
        wmpPlaylist = _Collection.newPlaylist(name)
        ' The new playlist is added locally without a refresh; Nothing is returned if the player
        ' did not create one.
        If wmpPlaylist IsNot Nothing Then
            wmp = New WMPlaylist(wmpPlaylist)
            myPlaylists.Add(wmp)
        End If
        Return wmp
    End Function

    Public Function CreateUniquePlaylistName() As String
        Do
            ' The counter is shared and never reset, so numbers keep rising across calls and
            ' instances; with "New Playlist1" already loaded the first call returns "New
            ' Playlist2".
            _UniquePlaylist += 1
        Loop While Not IsPlaylistNameUnique("New Playlist" & _UniquePlaylist)
        Return "New Playlist" & _UniquePlaylist
    End Function

    Private Function IsPlaylistNameUnique(ByVal name As String) As Boolean
        For Each play As WMPlaylist In myPlaylists
            If String.Compare(name, play.Name, True) = 0 Then Return False
        Next
        Return True
    End Function

    Public Overrides Sub RemovePlaylist(ByVal playlist As PlaylistBase)
        ' The argument must be a WMPlaylist. The local entry is removed before the cast, so any
        ' other type is gone locally but still in the player.
        myPlaylists.Remove(playlist)
        _Collection.remove(CType(playlist, WMPlaylist)._PlayList)
    End Sub

    Private Shared Sub _Player_Error() Handles _Player.Error
        WMPHelper.DisplayMediaPlayerError(_Player)
    End Sub

    Public Shared Property ExcludedPlaylists() As ArrayList
        Get
            Return _ExcludedPlaylists
        End Get
        Set(ByVal value As ArrayList)
            _ExcludedPlaylists = value
            ' Only assignment refreshes; changing the existing list in place raises no event.
            RaiseEvent PlaylistsChanged()
        End Set
    End Property

    Public Shared Event PlaylistsChanged()

End Class

Module WMPHelper

    Public Sub DisplayMediaPlayerError(ByVal player As WMPLib.WindowsMediaPlayer)
        ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 200, "Error Count: " & player.Error.errorCount)
        For i As Integer = 0 To player.Error.errorCount - 1
            ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 200, CType(player.Error(i), String))
        Next
        ApplicationGlobals.Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 200, "WMP Error Reporting Completed")
        ' Clearing the queue after logging keeps the next error event from reporting the same
        ' entries again.
        player.Error.clearErrorQueue()
    End Sub

End Module
