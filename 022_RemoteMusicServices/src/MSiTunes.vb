Imports ApplicationGlobals.Globals
Imports System.Xml.Linq

''' <summary>
''' Music service that publishes a local sync folder as the CynenixMusic network share and turns on
''' the WMP media library for this item type; the Enable setter does the registry, folder, share and
''' library setup, and Init makes every config change run that setter again.
''' </summary>
Public Class MSiTunes
    Inherits MSBase

    Public Const ServiceType As String = "iTunes"

    Public Sub New()
        Type = MusicServiceTypeEnum.iTunes
        Config = New iTunesConfig()
        ' Server systems put the sync folder under the all-users application data path. Other
        ' systems use the user's Music folder, and fall back to that same all-users path if
        ' resolving MyMusic throws.
        If IsWinServer() Then
            DirectCast(Config, iTunesConfig).SyncFolder = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Documents\My Music\LanraLor"
        Else
            Try
                DirectCast(Config, iTunesConfig).SyncFolder = My.Computer.FileSystem.SpecialDirectories.MyMusic & "\LanraLor"
            Catch ex As Exception
                DirectCast(Config, iTunesConfig).SyncFolder = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Documents\My Music\LanraLor"
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Migrated settings are applied only when migration data exists and sync was enabled in it.
    ''' The services config is then saved at once, so the copied values persist even if nothing else
    ''' triggers a save.
    ''' </summary>
    Public Overrides Sub ProcessMigratedConfigSettings()
        MyBase.ProcessMigratedConfigSettings()
        If glbMigratedConfigSettings IsNot Nothing Then
            If glbMigratedConfigSettings.SyncEnable Then
                With DirectCast(Config, iTunesConfig)
                    ' Enabled always receives True here, because the outer check already required
                    ' SyncEnable.
                    .Enabled = glbMigratedConfigSettings.SyncEnable
                    .AggregateLibraries = glbMigratedConfigSettings.SyncAggregate
                    .SyncFolder = glbMigratedConfigSettings.SyncFolder
                End With
                ' Save Config
                MSManager.SaveMusicServicesConfig()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks for "Windows Server" in the registry ProductName (case-sensitive Contains). A missing
    ''' value gives False; a read exception is logged and also gives False.
    ''' </summary>
    Private Function IsWinServer() As Boolean
        Try
            Dim p As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion", "ProductName", Nothing)
            If p IsNot Nothing Then Return p.Contains("Windows Server")
        Catch ex As Exception
            Log("Exception: Reading Windows Product Type from registry setting. " & ex.ToString)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The getter reports the media library's actual state, not Config.Enabled, so the two differ
    ''' when the setter's setup fails partway.
    ''' </summary>
    Public Overrides Property Enable() As Boolean
        Get
            Return Devices.WMPInterface.MediaLibrary.EnableMediaLibrary(MediaItemTypeEnum.iTunes)
        End Get
        Set(value As Boolean)

            If value Then

                ' iTunes requires Computer\HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Lsa\LmCompatibilityLevel must be 1 or less to access *SHARED* file shares
                ' (The AppPool identity of CynenixMediaSystem no access because it doess not have the network profile of the logged in user)
                ' Windows default for LanManServer and Ldap comms is 3 which means no access http://support.microsoft.com/kb/823659
                Dim lmcomp As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Lsa", "LmCompatibilityLevel", Nothing)
                ' A missing value is created as DWORD 1. An existing value is converted to a
                ' number and lowered to 1 only when above it, e.g. 3 becomes 1, while 0 or 1 is
                ' left unchanged.
                If lmcomp Is Nothing Then
                    ' LmCompatibilityLevel DWORD Key is not present. Create and set it
                    My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Lsa", "LmCompatibilityLevel", 1, Microsoft.Win32.RegistryValueKind.DWord)
                    Log("Changed HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Lsa\LmCompatibilityLevel to 1 for compatibility with LanraLorSync for the Mac")
                Else
                    If lmcomp > 1 Then
                        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Lsa", "LmCompatibilityLevel", 1, Microsoft.Win32.RegistryValueKind.DWord)
                        Log("Changed HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Lsa\LmCompatibilityLevel to 1 for compatibility with LanraLorSync for the Mac")
                    End If
                End If

                Dim Path As String = DirectCast(Config, iTunesConfig).SyncFolder
                ' An empty or null sync folder skips all folder, share and library work, so the
                ' library keeps whatever state it already had.
                If Not String.IsNullOrEmpty(Path) Then

                    Try

                        ' Create share subfolders if they dont exist
                        Dim SubFolder As String = Path & "\Library"
                        ' Directory.CreateDirectory also creates any missing parents, so the sync
                        ' folder itself is created here if it does not exist yet.
                        If Not System.IO.Directory.Exists(SubFolder) Then System.IO.Directory.CreateDirectory(SubFolder)

                        SubFolder = Path & "\Music"
                        If Not System.IO.Directory.Exists(SubFolder) Then System.IO.Directory.CreateDirectory(SubFolder)

                        ' Artwork files get created flat in root of media sync folder (even Artwork is disabled, WMP creates a "folder.jpg" file in the root of the media sync folder)
                        SubFolder = Path & "\Artwork"
                        If Not System.IO.Directory.Exists(SubFolder) Then System.IO.Directory.CreateDirectory(SubFolder)

                        ' If the share already points at the sync folder (case-insensitive
                        ' compare) it is kept. If it points elsewhere it is deleted and recreated.
                        ' If it is absent it is created.
                        Dim CreateMusicShare As Boolean = True
                        ' Make sure share doesnt exist with wrong folder path
                        Dim CurPath As String = Devices.NetShare.ShareExist(Nothing, "CynenixMusic")
                        If Not CurPath Is Nothing Then
                            If String.Compare(CurPath, Path, True) = 0 Then
                                CreateMusicShare = False
                            End If
                        End If
                        ' ShareError starts at 0, so when no share exists the creation step still
                        ' runs. A nonzero code from either delete or add skips the later steps and
                        ' leaves the library disabled.
                        Dim ShareError As Integer
                        If Not CurPath Is Nothing Then
                            If CreateMusicShare Then
                                ShareError = Devices.NetShare.DeleteShare(Nothing, "CynenixMusic")
                                If ShareError <> 0 Then
                                    glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error deleting CynenixMusic share: " & ShareError)
                                End If
                            End If
                        End If

                        If ShareError = 0 Then
                            If CreateMusicShare Then
                                ' Create LanraLorSync share for music
                                ShareError = CreateLanraLorSyncShare(Path)
                                If ShareError <> 0 Then
                                    glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error creating CynenixMusic share: " & ShareError)
                                End If
                            End If
                        End If

                        If ShareError = 0 Then

                            Dim cService As iTunesConfig = DirectCast(Config, iTunesConfig)
                            ' The aggregation flag and folder are pushed to the library before
                            ' enabling it, so the library starts with the current config.
                            Devices.WMPInterface.MediaLibrary.LanraLorSyncAggregate = cService.AggregateLibraries
                            Devices.WMPInterface.MediaLibrary.LanraLorSyncFolder = cService.SyncFolder

                            Devices.WMPInterface.MediaLibrary.EnableMediaLibrary(MediaItemTypeEnum.iTunes) = True

                        End If

                    Catch ex As Exception
                        ' Any folder or share exception is traced here, and the library state
                        ' stays as it was.
                        glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Error creating LanraLorSync folders: " & ex.ToString)
                    End Try

                End If

            Else
                ' Disabling only turns off the library. The share, folders and registry value all
                ' stay in place.
                Devices.WMPInterface.MediaLibrary.EnableMediaLibrary(MediaItemTypeEnum.iTunes) = False
            End If

        End Set
    End Property

    Public Overrides Sub Init()
        ' The handler is attached before the first Enable call, and each later ConfigChangedEvent
        ' reapplies Config.Enabled through the same setter.
        AddHandler ConfigChangedEvent, AddressOf ConfigChangedHandler
        Enable = Config.Enabled
    End Sub
    Sub ConfigChangedHandler(sender As MSBase, e As EventArgs)
        Enable = Config.Enabled
    End Sub
    Public Overrides Sub Close()
        ' Only the media library for this item type is closed; the share and folders are not
        ' touched.
        Devices.WMPInterface.MediaLibrary.Close(MediaItemTypeEnum.iTunes)
    End Sub

    ''' <summary>
    ''' Builds an unlimited-user, full-access disk share named CynenixMusic and passes Nothing as
    ''' the server argument. It returns AddShare's status code, which the Enable setter treats as
    ''' success only when it is 0.
    ''' </summary>
    Private Function CreateLanraLorSyncShare(Path As String) As Integer

        Dim shinfo As Devices.NetShare.ShareInfo = Nothing
        shinfo.MaxUsers = -1 ' Unlimited
        shinfo.Name = "CynenixMusic"
        shinfo.Password = Nothing ' Share level passwords not used in user-level security
        shinfo.Permissions = Devices.NetShare.ShareAccess.ACCESS_ALL
        shinfo.Remark = "LanraLorSync Music Share"
        shinfo.Type = Devices.NetShare.ShareType.STYPE_DISKTREE
        shinfo.Path = Path

        Return Devices.NetShare.AddShare(Nothing, shinfo)

    End Function

    Public Overrides Sub Refresh(LibID As String)
        ' Passes the current Enable getter value, so the refresh is told whether the library is
        ' actually enabled at this moment.
        Devices.WMPInterface.MediaLibrary.RefreshMediaLibrary(MediaItemTypeEnum.iTunes, LibID, Enable)
    End Sub

#Region "Config XML"

    Public Overrides Sub LoadConfigFromXML(ConfigXml As XElement)

        ' Base settings load first. Then only the AggregateLibraries and SyncFolder child elements
        ' are read: later duplicates overwrite earlier ones and unknown elements are ignored.
        MyBase.LoadConfigFromXML(ConfigXml)

        Dim cService As iTunesConfig = DirectCast(Config, iTunesConfig)

        For Each eData As XElement In ConfigXml.Nodes().OfType(Of XElement)

            Select Case eData.Name
                ' The element text is converted implicitly to Boolean, so text such as "True" or
                ' "False" is expected here.
                Case "AggregateLibraries" : cService.AggregateLibraries = eData.Value
                Case "SyncFolder" : cService.SyncFolder = eData.Value
            End Select

        Next

    End Sub

    Public Overrides Sub SaveConfigAsXml(ConfigElem As XElement)
        ' Writes the same two element names that LoadConfigFromXML reads, after the base class's
        ' elements.
        MyBase.SaveConfigAsXml(ConfigElem)
        With DirectCast(Config, iTunesConfig)
            ConfigElem.Add(New XElement("AggregateLibraries", .AggregateLibraries))
            ConfigElem.Add(New XElement("SyncFolder", .SyncFolder))
        End With
    End Sub

#End Region

    Public Overrides Function IsMusicServiceItemID(ID As String) As Boolean
        ' This service claims no item IDs, so every ID check returns False.
        Return False
    End Function

    Public Overrides Function GetBrowseContent(MediaItem As Devices.WMPInterface.MediaItemBase) As String

        If MediaItem IsNot Nothing Then

            ' MediaItem is converted to MediaItemTrack to read the title, artists and album. A
            ' Nothing item returns Nothing instead.
            Dim Track As Devices.WMPInterface.MediaItemTrack = MediaItem
            Return MSBase.GetTrackBrowseContent(Track.Title, Track.Artists, Track.Album)

        Else

            Return Nothing

        End If

    End Function

    Public Overrides Function GetNowPlayingContent(MediaItem As Devices.WMPInterface.MediaItemBase) As String

        If MediaItem IsNot Nothing Then

            Dim Track As Devices.WMPInterface.MediaItemTrack = MediaItem
            ' Now-playing content adds genres and release data to the fields used for browse
            ' content.
            Return MSBase.GetTrackNowPlayingContent(Track.Title, Track.Artists, Track.Album, Track.Genres, Track.Released)

        Else

            Return Nothing

        End If

    End Function

End Class
