Imports Remote.MusicServices
Imports Devices
Imports Devices.WMPInterface
Imports System.Xml.Linq

''' <summary>
''' Music source backed by the Windows Media Player music library; Enable reads and writes the
''' library's state rather than a stored field.
''' </summary>
Public Class MSWindowsMedia
    Inherits MSBase

    Public Const ServiceType = "Windows Media"

    Public Sub New()
      MyBase.New()
      Type = MusicServiceTypeEnum.WindowsMedia   'Assign a type of media service
      Config = New WindowsMediaConfig()   'Create the default config element
    End Sub

    Public Overrides Property Enable() As Boolean
      Get
        Return WMPInterface.MediaLibrary.EnableMediaLibrary(MediaItemTypeEnum.WM)
      End Get
      Set(ByVal value As Boolean)
        WMPInterface.MediaLibrary.EnableMediaLibrary(MediaItemTypeEnum.WM) = value
      End Set
    End Property

    'Initialise the music service
    Public Overrides Sub Init()
      ' Each call adds another handler, so config changes re-apply exclusions and the enabled
      ' state once per Init call.
      AddHandler ConfigChangedEvent, AddressOf Me.ConfigChangedHandler
      'Setup the excluded playlists for WMP
      WMPlaylistCollection.ExcludedPlaylists = DirectCast(Config, WindowsMediaConfig).ExcludePlaylists
      'Update dynamic properties
      Enable = Config.Enabled
      'Need to extract the list of playlists from WMPInterface.PlaylistCollection into the service to allow them to be displayed in config
      DirectCast(Config, WindowsMediaConfig).Playlists = WMPlaylistCollection.UnfilteredPlaylists
    End Sub

    'Respond to config changed events
    Public Sub ConfigChangedHandler(ByVal sender As MSBase, ByVal e As EventArgs)
      WMPlaylistCollection.ExcludedPlaylists = DirectCast(Config, WindowsMediaConfig).ExcludePlaylists
      Me.Enable = Config.Enabled
    End Sub

    'Close the music service
    Public Overrides Sub Close()
      Devices.WMPInterface.MediaLibrary.Close(MediaItemTypeEnum.WM)
    End Sub

    'Refresh the music library
    Public Overrides Sub Refresh(ByVal LibID As String)
      ' LibID is not used; the refresh always targets the music library with its current enabled
      ' state.
      Devices.WMPInterface.MediaLibrary.RefreshMediaLibrary(MediaItemTypeEnum.WM, Enable)
      'Need to extract the list of playlists from WMPInterface.PlaylistCollection into the service to allow them to be displayed in config
      DirectCast(Config, WindowsMediaConfig).Playlists = WMPlaylistCollection.UnfilteredPlaylists
    End Sub

    'Load the config
    Public Overrides Sub LoadConfigFromXML(ByVal ConfigElem As System.Xml.Linq.XElement)
      Dim Ident As XElement
      Dim SubIdent As XElement
      'Load base config
      MyBase.LoadConfigFromXML(ConfigElem)
      'Now extract data for properties added at this level
      With DirectCast(Config, WindowsMediaConfig)
        For Each Ident In ConfigElem.Nodes.OfType(Of XElement)()
          Select Case Ident.Name
            Case "ExcludePlaylists" 'Save ArrayList of paths to exclude
              ' The list is replaced only when this element exists, so a config without it keeps
              ' the existing exclusions. An empty element clears them.
              .ExcludePlaylists = New ArrayList
              ' Descendants matches Playlist elements at any depth below ExcludePlaylists.
              For Each SubIdent In Ident.Descendants("Playlist")
                .ExcludePlaylists.Add(SubIdent.Value)
              Next
          End Select
        Next
      End With
    End Sub

    'Save config
    Public Overrides Sub SaveConfigAsXml(ByVal ConfigElem As System.Xml.Linq.XElement)
      MyBase.SaveConfigAsXml(ConfigElem)
      With DirectCast(Config, WindowsMediaConfig)
        Dim ExcludeElem As New XElement("ExcludePlaylists")
        For Each Path In .ExcludePlaylists
          ' Writes one Playlist element per path, the same shape LoadConfigFromXML reads back.
          ExcludeElem.Add(New XElement("Playlist", Path))
        Next
        ConfigElem.Add(ExcludeElem)
      End With
    End Sub

    'Determine if an ID is one belonging to Music Service
    Public Overrides Function IsMusicServiceItemID(ByVal ID As String) As Boolean
      ' Always False: this service claims no IDs.
      Return False
    End Function

    'Return the ID to allow this service to be browsed
    Public Overrides Function GetBrowseContent(ByVal MediaItem As WMPInterface.MediaItemBase) As String
      If MediaItem IsNot Nothing Then
        ' MediaItem must be a MediaItemTrack; any other subtype throws InvalidCastException here.
        With DirectCast(MediaItem, WMPInterface.MediaItemTrack)
          Return GetTrackBrowseContent(.Title, .Artists, .Album)
        End With
      Else
        Return Nothing
      End If
    End Function

    'Return the ID to allow this service to give now playing info
    Public Overrides Function GetNowPlayingContent(ByVal MediaItem As WMPInterface.MediaItemBase) As String
      If MediaItem IsNot Nothing Then
        ' MediaItem must be a MediaItemTrack; any other subtype throws InvalidCastException here.
        With DirectCast(MediaItem, WMPInterface.MediaItemTrack)
          Return GetTrackNowPlayingContent(.Title, .Artists, .Album, .Genres, .Released)
        End With
      Else
        Return Nothing
      End If
    End Function

  End Class
