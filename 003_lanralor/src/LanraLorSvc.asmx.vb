Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Net
Imports lanralor.com.WebService._2009._07

''' <summary>
''' Exposes a web service that script clients can call, and forwards each call to .NET Remoting
''' objects on machineName at port httpChannel. Every method builds a new proxy with
''' Activator.GetObject for one .soap object URI. Almost every method swallows exceptions and
''' reports failure as Nothing, False, ActivationErrorEnum.Unknown or simply by returning.
''' CacheDuration:=0 on the methods keeps ASP.NET from serving cached responses, so each call
''' reaches the remote host.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<System.Web.Script.Services.ScriptService()> _
Public Class LanraLorSvc1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Port placed in every proxy URL. The constructor may replace the 7007 default from the
    ''' httpChannel AppSetting.
    ''' </summary>
    Dim httpChannel As Integer = 7007
    ''' <summary>
    ''' Host placed in every proxy URL. The constructor replaces it from the machineName AppSetting
    ''' and then runs it through ConvertMachineName.
    ''' </summary>
    Dim machineName As String = "localhost"
    ''' <summary>
    ''' Zone groups share one ID space with plain zones by being shown to clients with 1000 added.
    ''' For example, remote group 2 appears as zone 1002. isZoneGroup treats any ID of 1000 or more
    ''' as a group, and callers subtract this offset before calling the remote object, so plain zone
    ''' IDs must stay below 1000.
    ''' </summary>
    Private Const ZoneGroupIDOffset As Integer = 1000
    ''' <summary>
    ''' Longest media library type name that GetMediaLibraryTypes returns. Longer names are cut to
    ''' MaxMenuWidth - 3 characters plus "...", so the result is exactly 15 characters.
    ''' </summary>
    Const MaxMenuWidth As Integer = 15

    ''' <summary>
    ''' Runs whenever the service class is instantiated, so channel registration and config reading
    ''' happen again for each new instance.
    ''' </summary>
    Public Sub New()

        Try
            ' The channel gets a client sink provider from Remote.BinaryClientSinks.Create and no
            ' server sink provider, so it can only make outgoing calls. Remoting refuses a second
            ' channel registered under the same name. The GetChannel("http") check therefore skips
            ' registration after the first instance has registered the channel.
            Dim objHttpChannel As New System.Runtime.Remoting.Channels.Http.HttpChannel(Nothing, Remote.BinaryClientSinks.Create(), Nothing)

            ' No listening channel is required:
            If System.Runtime.Remoting.Channels.ChannelServices.GetChannel("http") Is Nothing Then System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(objHttpChannel, False)

            ' The AppSetting string is converted implicitly to Integer. A non-numeric value throws
            ' into the empty Catch. That skips the machineName lines below, leaving machineName at
            ' its literal default and never passing it through ConvertMachineName.
            If System.Configuration.ConfigurationManager.AppSettings("httpChannel") IsNot Nothing Then httpChannel = System.Configuration.ConfigurationManager.AppSettings("httpChannel")
            If System.Configuration.ConfigurationManager.AppSettings("machineName") IsNot Nothing Then machineName = System.Configuration.ConfigurationManager.AppSettings("machineName")

            ' Must run after the config override, so that a configured value of localhost is also
            ' replaced by the real computer name.
            machineName = ConvertMachineName(machineName)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The comparison ignores case, so "LocalHost" or "LOCALHOST" returns My.Computer.Name. Any
    ''' other value, including an IP address, comes back unchanged.
    ''' </summary>
    Private Function ConvertMachineName(ByVal name As String) As String

        If String.Compare(name, "localhost", True) = 0 Then
            Return My.Computer.Name
        End If

        Return name

    End Function

    ''' <summary>
    ''' Returns plain zones and zone groups in one list. Each group is converted to a ZoneInfo whose
    ''' ID carries ZoneGroupIDOffset, so callers can pass either kind of ID back to the setters. Any
    ''' failure, including a Nothing list from the remote object, returns Nothing.
    ''' </summary>
    <WebMethod(CacheDuration:=0)> _
    Public Function GetZones() As ArrayList

        Dim returnThis As Boolean = True

        Try

            Dim remObject As Remote.iSysInfo
            ' Activator.GetObject only builds a transparent proxy and sends no request. Connection
            ' errors surface at the first member call, GetZoneInfo, and are caught below.
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteMatrixObject.soap")
            Dim zn As ArrayList = remObject.GetZoneInfo

            ' Get Zone Group Info
            Dim zngrp As ArrayList = remObject.GetZoneGroupInfo()

            ' AppendZoneGroups is converted from its string to Boolean, so "True" or "False" is
            ' expected. A missing setting keeps the default True, which appends the groups after
            ' the zones.
            If System.Configuration.ConfigurationManager.AppSettings("AppendZoneGroups") IsNot Nothing Then returnThis = System.Configuration.ConfigurationManager.AppSettings("AppendZoneGroups")

            Dim counter As Integer
            For counter = 0 To zngrp.Count - 1
                Dim zg As Remote.ZoneGroupInfo = CType(zngrp(counter), Remote.ZoneGroupInfo)

                If returnThis Then
                    zn.Add(Convert2Zone(zg))
                Else
                    ' Inserting at counter keeps the groups in their original order ahead of all
                    ' zones. For example, zones [Z0, Z1] and groups [G0, G1] give G0, G1, Z0, Z1;
                    ' appending gives Z0, Z1, G0, G1.
                    zn.Insert(counter, Convert2Zone(zg))
                End If

            Next

            ' The list returned is the one obtained from GetZoneInfo, with the converted groups
            ' added to it.
            Return zn

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the remote group list as is. Unlike the group entries from GetZones, these IDs do
    ''' not have ZoneGroupIDOffset added.
    ''' </summary>
    <WebMethod(CacheDuration:=0)> _
    Public Function GetZoneGroups() As ArrayList

        Try
            ' A failed proxy call and a Nothing result both reach the caller as Nothing.
            Dim remObject As Remote.iSysInfo = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteMatrixObject.soap")
            Return remObject.GetZoneGroupInfo
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    <WebMethod(CacheDuration:=0)> _
   Public Function GetSystemInfo() As Remote.SystemInfo

        Try
            Dim remObject As Remote.iSysInfo
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteMatrixObject.soap")
            ' Returns the remote SystemInfo directly, or Nothing if the call throws.
            Return remObject.GetSystemInfo()
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    <WebMethod(CacheDuration:=0)> _
    Public Function GetSources() As ArrayList

        Try
            Dim remObject As Remote.iSysInfo
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteMatrixObject.soap")
            ' The returned ArrayList holds Remote.SourceInfo items. GetAllZonesInfo and
            ' GetWakeupHTMLForSourceAndPlaylistPage rely on that element type.
            Return remObject.GetSourceInfo
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ' get All ZN INFO
    <WebMethod(CacheDuration:=0)> _
    Public Function GetAllZonesInfo() As ZNStatus


        ' Packs zones and sources into the arrays of one ZNStatus. Zones come from GetZones, so
        ' NumZones counts plain zones plus converted groups. If GetZones returns Nothing,
        ' zones.Count throws and the whole method returns Nothing.
        Dim ret As New ZNStatus

        ' Configure Server Connection
        Try
            Dim remObject As Remote.iSysInfo
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteMatrixObject.soap")

            Dim zones As ArrayList = GetZones()

            ' Configure Zones
            ret.NumZones = zones.Count
            ' ReDim to Count - 1 sizes the array exactly. With no zones, ReDim(-1) gives an empty
            ' array and the loop below does not run.
            ReDim ret.Zones(zones.Count - 1)

            Dim i As Integer
            For i = 0 To ret.NumZones - 1
                ' The cast holds for group entries too, because Convert2Zone already turned each
                ' group into a Remote.ZoneInfo.
                ret.Zones(i) = CType(zones(i), Remote.ZoneInfo)
            Next

            ' Configure Sources
            ReDim ret.Sources(remObject.GetSystemInfo.NumberSources - 1)
            ' The Sources array is sized from NumberSources, while the items come from a separate
            ' GetSourceInfo call. If that list holds fewer items, indexing throws and the caller
            ' gets Nothing instead of a partial result.
            ret.NumSources = remObject.GetSystemInfo.NumberSources

            ' Reuses the zones variable to hold the source list.
            zones = remObject.GetSourceInfo()

            For i = 0 To ret.NumSources - 1
                ret.Sources(i) = CType(zones(i), Remote.SourceInfo)
            Next

            ' Return Zone Status object.
            Return ret
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Classifies an ID purely by range. With the 1000 offset, 999 is a plain zone, 1000 is remote
    ''' group 0, and negative IDs count as plain zones.
    ''' </summary>
    Private Function isZoneGroup(ByVal zoneID As Integer) As Boolean

        If zoneID < ZoneGroupIDOffset Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Copies only ID, Mute, Name, Power, SourceID, Volume and MaxVolume; every other ZoneInfo
    ''' field keeps its default. The ID is shifted by ZoneGroupIDOffset, so group 3 becomes zone
    ''' 1003.
    ''' </summary>
    Private Function Convert2Zone(ByVal ZoneGroup As Remote.ZoneGroupInfo) As Remote.ZoneInfo

        Dim zone As New Remote.ZoneInfo()

        With ZoneGroup

            zone.ID = .ID + ZoneGroupIDOffset
            zone.Mute = .Mute
            zone.Name = .Name
            zone.Power = .Power
            zone.SourceID = .SourceID
            zone.Volume = .Volume
            zone.MaxVolume = .MaxVolume

        End With

        Return zone

    End Function

    ' Set Mute Mode
    <WebMethod(CacheDuration:=0)> _
        Public Sub SetMuteMode(ByVal zone As Integer, ByVal value As Boolean)

        ' Optionally sends an HTTP notification to the MuteURL AppSetting, then sets mute on the
        ' remote object. The notification sits in its own Try, so an unreachable URL does not stop
        ' the mute from being applied. A missing or empty MuteURL skips the notification entirely.
        Try
            ' Configure Server Connection
            ' See if the extended URL is available.

            Dim uriString As String
            Dim uri As Uri
            Dim req As WebRequest
            Dim resp As WebResponse

            If System.Configuration.ConfigurationManager.AppSettings("MuteURL") IsNot Nothing Then

                uriString = System.Configuration.ConfigurationManager.AppSettings("MuteURL")

                If uriString.Length > 0 Then

                    ' The zone goes into the query exactly as the client sent it, so a group
                    ' appears with its offset, for example zone=1002. For zone 5 muted on, the URL
                    ' becomes MuteURL + "?command=mute&zone=5&mode=on".
                    uriString = uriString & "?command=mute&zone=" & zone

                    If value Then
                        uriString = uriString & "&mode=on"
                    Else
                        uriString = uriString & "&mode=off"
                    End If

                    Try
                        uri = New Uri(uriString)

                        req = WebRequest.Create(uri)
                        ' GetResponse blocks until the endpoint answers, and the body is never
                        ' read. Closing the response releases the connection. An HTTP error status
                        ' throws a WebException into the inner empty Catch.
                        resp = req.GetResponse

                        resp.Close()
                    Catch
                    End Try

                End If

            End If

            Dim remObject As Remote.iSysInfo
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteMatrixObject.soap")

            ' Groups are addressed by their remote group ID with the Boolean group flag set to
            ' True. Plain zones pass their own ID with False. The same split is used by the other
            ' zone setters.
            If isZoneGroup(zone) Then
                remObject.Mute(zone - ZoneGroupIDOffset, True) = value
            Else
                remObject.Mute(zone, False) = value
            End If

        Catch ex As Exception
        End Try

    End Sub

    ' Advanced Settings
    <WebMethod(CacheDuration:=0)> _
    Public Sub SetSleepMode(ByVal zoneID As Integer, ByVal delay As Integer)

        ' Schedules power-off: Power is set to False with delay passed through to the remote
        ' object. A zoneID of -1 means every zone that is currently on.
        Try

            Dim remObject As Remote.iSysInfo
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteMatrixObject.soap")

            ' In the -1 case the loop position i is passed as the zone ID with the group flag
            ' False. Zone groups are not part of GetZoneInfo's list and are not touched.
            If zoneID = -1 Then

                Dim zn As ArrayList = remObject.GetZoneInfo

                If zn IsNot Nothing Then
                    Dim i As Integer
                    For i = 0 To zn.Count - 1

                        Dim z As Remote.ZoneInfo = CType(zn(i), Remote.ZoneInfo)

                        ' Only zones reporting Power = True get the delayed power-off; zones
                        ' already off are skipped.
                        If z.Power Then
                            remObject.Power(i, False, delay) = False
                        End If

                    Next
                End If

            Else

                If isZoneGroup(zoneID) Then
                    remObject.Power(zoneID - ZoneGroupIDOffset, True, delay) = False
                Else
                    remObject.Power(zoneID, False, delay) = False
                End If

            End If

        Catch ex As Exception
        End Try

    End Sub

    ' Advanced Settings
    <WebMethod(CacheDuration:=0)> _
    Public Sub SetWakeupSchedule(ByVal zoneID As Integer, ByVal DailyWakeupSchedule() As Remote.Schedule)

        ' Passes the client's schedule array straight to the remote Wakeup property, after mapping
        ' group IDs the same way as the other setters.
        Try
            Dim remObject As Remote.iSysInfo
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteMatrixObject.soap")

            If isZoneGroup(zoneID) Then
                remObject.Wakeup(zoneID - ZoneGroupIDOffset, True) = DailyWakeupSchedule
            Else
                remObject.Wakeup(zoneID, False) = DailyWakeupSchedule
            End If

        Catch ex As Exception
        End Try

    End Sub

    ' Advanced Settings
    <WebMethod(CacheDuration:=0)> _
    Public Function GetWakeupSchedule(ByVal zoneID As Integer) As Remote.Schedule()

        ' Starting at Nothing means a remote failure before assignment makes the method return
        ' Nothing. A remote call that succeeds but returns Nothing triggers the default schedule
        ' below.
        Dim retA As Remote.Schedule() = Nothing

        Try

            Dim remObject As Remote.iSysInfo
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteMatrixObject.soap")

            If isZoneGroup(zoneID) Then
                retA = remObject.Wakeup(zoneID - ZoneGroupIDOffset, True)
            Else
                retA = remObject.Wakeup(zoneID, False)
            End If

            If retA Is Nothing Then

                ' ReDim retA(6) makes seven entries, indexes 0 to 6. Entry i gets the single flag
                ' 1 << i, so entry 0 gets 1 and entry 3 gets 8. Every entry is disabled and set to
                ' 7:30.
                ReDim retA(6)
                Dim i As Integer
                For i = 0 To 6
                    retA(i) = New Remote.Schedule

                    With retA(i)
                        .DaysOfWeek = CType((1 << i), Remote.DaysOfWeekEnum)
                        .Enabled = False
                        .Hour = 7
                        .Minute = 30
                    End With

                Next


            End If

        Catch ex As Exception
        End Try

        Return retA

    End Function

    ''' <summary>
    ''' Refresh is sent only for plain zones. A group ID is ignored without error.
    ''' </summary>
    <WebMethod(CacheDuration:=0)> _
    Public Sub RefreshZone(ByVal zone As Integer)

        Try
            If Not isZoneGroup(zone) Then
                ' Configure Server Connection
                Dim remObject As Remote.iSysInfo
                remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteMatrixObject.soap")
                remObject.Refresh(zone, False)
            End If
        Catch ex As Exception
        End Try

    End Sub

    ' This method is used to power all zones on or off
    <WebMethod(CacheDuration:=0)> _
    Public Sub PowerAllZones(ByVal power As Boolean)

        ' Passes 0 as the delay, so the power change is requested without a delay.
        Try
            ' Configure Server Connection
            Dim remObject As Remote.iSysInfo
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteMatrixObject.soap")
            remObject.PowerAllZones(power, 0)
        Catch ex As Exception
        End Try

    End Sub

    <WebMethod(CacheDuration:=0)> _
    Public Sub SetDND(ByVal ZoneID As Integer, ByVal value As Boolean)

        Try
            Dim remObject As Remote.iSysInfo
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteMatrixObject.soap")
            ' DND, like LockKeypad, PartyMode and Master in the next methods, is set only for
            ' plain zones. A group ID (1000 or more) makes the call do nothing.
            If Not isZoneGroup(ZoneID) Then
                remObject.DND(ZoneID) = value
            End If
        Catch ex As Exception
        End Try

    End Sub

    <WebMethod(CacheDuration:=0)> _
    Public Sub SetLock(ByVal ZoneID As Integer, ByVal value As Boolean)

        Try
            Dim remObject As Remote.iSysInfo
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteMatrixObject.soap")
            If Not isZoneGroup(ZoneID) Then
                remObject.LockKeypad(ZoneID) = value
            End If
        Catch ex As Exception
        End Try

    End Sub

    <WebMethod(CacheDuration:=0)> _
    Public Sub SetPartyMode(ByVal ZoneID As Integer, ByVal value As Boolean)

        Try
            Dim remObject As Remote.iSysInfo
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteMatrixObject.soap")
            If Not isZoneGroup(ZoneID) Then
                remObject.PartyMode(ZoneID) = value
            End If
        Catch ex As Exception
        End Try

    End Sub

    <WebMethod(CacheDuration:=0)> _
    Public Sub SetMasterMode(ByVal ZoneID As Integer, ByVal value As Boolean)

        Try
            Dim remObject As Remote.iSysInfo
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteMatrixObject.soap")
            If Not isZoneGroup(ZoneID) Then
                remObject.Master(ZoneID) = value
            End If

        Catch ex As Exception

        End Try
    End Sub

    ' Manipulate sources
    <WebMethod(CacheDuration:=0)> _
    Public Sub KeypadPress(ByVal zone As Integer, ByVal key As Remote.AVKeypadButtons)

        ' Keys KP_Input1 through KP_Input8 become a source change whose source ID is the key's
        ' distance from KP_Input1, so KP_Input1 selects source 0. They go through SetZoneSource so
        ' the ChangeSourceURL notification and group mapping apply. Every other key is sent as a
        ' simulated keypad press with the zone unchanged, without group mapping.
        Try
            If key >= Remote.AVKeypadButtons.KP_Input1 And key <= Remote.AVKeypadButtons.KP_Input8 Then
                SetZoneSource(zone, key - Remote.AVKeypadButtons.KP_Input1)
            Else
                ' Configure Server Connection
                Dim remObject As Remote.iSysInfo
                remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteMatrixObject.soap")
                remObject.SimulateKeypadPress(zone, key)

            End If
        Catch ex As Exception
        End Try

    End Sub

    ' Set Zone power
    <WebMethod(CacheDuration:=0)> _
    Public Sub SetZonePower(ByVal zone As Integer, ByVal value As Boolean, ByVal delay As Integer)

        ' Same pattern as SetMuteMode, using the PowerURL AppSetting. The query carries
        ' command=power, the zone as sent and mode=on or off; the delay is sent only to the remote
        ' object.
        Try
            ' See if the extended URL is available.

            Dim uriString As String
            Dim uri As Uri
            Dim req As WebRequest
            Dim resp As WebResponse

            If System.Configuration.ConfigurationManager.AppSettings("PowerURL") IsNot Nothing Then

                uriString = System.Configuration.ConfigurationManager.AppSettings("PowerURL")

                If uriString.Length > 0 Then

                    uriString = uriString & "?command=power&zone=" & zone

                    If value Then
                        uriString = uriString & "&mode=on"
                    Else
                        uriString = uriString & "&mode=off"
                    End If

                    Try
                        uri = New Uri(uriString)

                        req = WebRequest.Create(uri)
                        resp = req.GetResponse

                        resp.Close()
                    Catch
                    End Try

                End If


            End If

            ' Configure Server Connection
            Dim remObject As Remote.iSysInfo
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteMatrixObject.soap")

            If isZoneGroup(zone) Then
                ' For groups, the delay and the new power state go to the remote group with the
                ' offset removed.
                remObject.Power(zone - ZoneGroupIDOffset, True, delay) = value
            Else
                remObject.Power(zone, False, delay) = value
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' A CynenixService instance is created per call. Using disposes it even on the Return inside
    ''' the block. A failure returns Nothing.
    ''' </summary>
    <WebMethod(CacheDuration:=0)> _
    Public Function GetBrowserDisplayInfo(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.BrowserInfo()

        Try
            Using svc As New CynenixService
                Return svc.GetBrowserDisplayOptionsForDevice(ZoneID)
            End Using
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    <WebMethod(CacheDuration:=0)> _
    Public Sub SetRating(ByVal ZoneID As Integer, ByVal Rating As Integer)

        Try
            Using svc As New CynenixService
                ' Forwards the zone and rating unchanged; failures are swallowed.
                svc.SetRating(ZoneID, Rating)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    <WebMethod(CacheDuration:=0)> _
    Public Sub SaveQueueAsPlaylist(ByVal ZoneID As Integer, ByVal PlaylistName As String)

        Try
            Using svc As New CynenixService
                ' Forwards the zone and playlist name unchanged; failures are swallowed.
                svc.SaveQueueAsPlaylist(ZoneID, PlaylistName)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    <WebMethod(CacheDuration:=0)> _
    Public Sub TunerSelectBand(ByVal ZoneID As Integer, ByVal Band As Integer)

        Try
            Using svc As New CynenixService
                ' The band is forwarded as a plain Integer with no range check.
                svc.TunerSelectBand(ZoneID, Band)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    <WebMethod(CacheDuration:=0)> _
    Public Sub SetRepeatMode(ByVal ZoneID As Integer, ByVal value As Integer)

        Try
            Using svc As New CynenixService
                ' The client's Integer is passed to SetQueueRepeatMode without validation.
                svc.SetQueueRepeatMode(ZoneID, value)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ' Manipulate sources
    <WebMethod(CacheDuration:=0)> _
    Public Sub iPodEject()

        Try
            ' Configure Server Connection
            Dim remObject As Remote.iSysInfo
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteMatrixObject.soap")
            remObject.iPodEject()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Keyed by source, not zone, so every zone listening to that source shares the setting.
    ''' </summary>
    <WebMethod(CacheDuration:=0)> _
  Public Sub SetShuffleMode(ByVal source As Integer, ByVal value As Boolean)

        Try

            Dim remObject As Remote.iSysInfo
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteMatrixObject.soap")
            remObject.ShuffleMode(source) = value

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Uses the music queue endpoint rather than the matrix endpoint.
    ''' </summary>
    <WebMethod(CacheDuration:=0)> _
 Public Sub ReShuffle(ByVal sourceID As Integer)

        Try
            Dim remObject As Remote.iMusicQueue
            remObject = Activator.GetObject(GetType(Remote.iMusicQueue), "http://" & machineName & ":" & httpChannel & "/RemoteMusicQueueObject.soap")
            remObject.MQReShuffle(sourceID)
        Catch ex As Exception

        End Try
    End Sub

    ' Adjust Zone volume
    <WebMethod(CacheDuration:=0)> _
    Public Sub AdjustZoneVolume(ByVal zone As Integer, ByVal up As Boolean)

        ' Steps volume in the direction given by up. Groups go through the offset mapping.
        Try

            Dim remObject As Remote.iSysInfo
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteMatrixObject.soap")

            If isZoneGroup(zone) Then
                remObject.AdjustVolume(zone - ZoneGroupIDOffset, True, up)
            Else
                remObject.AdjustVolume(zone, False, up)
            End If

        Catch ex As Exception
        End Try

    End Sub

    ' Set Zone volume
    <WebMethod(CacheDuration:=0)> _
    Public Sub SetZoneVolume(ByVal zone As Integer, ByVal volume As Integer)

        ' Same notification pattern as SetMuteMode, using the VolumeURL AppSetting. The query
        ' carries command=volume, the zone as sent and level, for example
        ' "?command=volume&zone=4&level=30".
        Try
            ' See if the extended URL is available.

            Dim uriString As String
            Dim uri As Uri
            Dim req As WebRequest
            Dim resp As WebResponse

            If System.Configuration.ConfigurationManager.AppSettings("VolumeURL") IsNot Nothing Then

                uriString = System.Configuration.ConfigurationManager.AppSettings("VolumeURL")

                If uriString.Length > 0 Then

                    uriString = uriString & "?command=volume&zone=" & zone

                    uriString = uriString & "&level=" & volume

                    Try
                        uri = New Uri(uriString)

                        req = WebRequest.Create(uri)
                        resp = req.GetResponse

                        resp.Close()
                    Catch
                    End Try

                End If

            End If

            Dim remObject As Remote.iSysInfo
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteMatrixObject.soap")

            If isZoneGroup(zone) Then
                remObject.Volume(zone - ZoneGroupIDOffset, True) = volume
            Else
                remObject.Volume(zone, False) = volume
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Called directly by web clients and by KeypadPress. The ChangeSourceURL notification carries
    ''' command=changesource, the zone as sent and the source, for example
    ''' "?command=changesource&amp;zone=1003&amp;source=2". The remote call then receives group 3.
    ''' </summary>
    <WebMethod(CacheDuration:=0)> _
        Public Sub SetZoneSource(ByVal zone As Integer, ByVal sourceID As Integer)

        Try

            ' See if the extended URL is available.

            Dim uriString As String
            Dim uri As Uri
            Dim req As WebRequest
            Dim resp As WebResponse

            If System.Configuration.ConfigurationManager.AppSettings("ChangeSourceURL") IsNot Nothing Then

                uriString = System.Configuration.ConfigurationManager.AppSettings("ChangeSourceURL")

                If uriString.Length > 0 Then

                    uriString = uriString & "?command=changesource&zone=" & zone

                    uriString = uriString & "&source=" & sourceID

                    Try
                        uri = New Uri(uriString)

                        req = WebRequest.Create(uri)
                        resp = req.GetResponse

                        resp.Close()
                    Catch
                    End Try

                End If

            End If

            Dim remObject As Remote.iSysInfo
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteMatrixObject.soap")

            If isZoneGroup(zone) Then
                remObject.Source(zone - ZoneGroupIDOffset, True) = sourceID
            Else
                remObject.Source(zone, False) = sourceID
            End If

        Catch ex As Exception
        End Try

    End Sub

    ' Media Library Functions

    <WebMethod(CacheDuration:=0)> _
    Public Sub SetNewSongPosition(ByVal sourceID As Integer, ByVal newSongPosition As Integer)

        ' All music player calls here are keyed by source ID and use the RemoteMusicPlayerObject
        ' endpoint.
        Try
            Dim remObject As Remote.iMusicPlayer
            remObject = Activator.GetObject(GetType(Remote.iMusicPlayer), "http://" & machineName & ":" & httpChannel & "/RemoteMusicPlayerObject.soap")
            remObject.MPSetPosition(sourceID, newSongPosition)
        Catch ex As Exception
        End Try
    End Sub

    <WebMethod(CacheDuration:=0)> _
    Public Sub StopSong(ByVal sourceID As Integer)

        Try
            Dim remObject As Remote.iMusicPlayer
            remObject = Activator.GetObject(GetType(Remote.iMusicPlayer), "http://" & machineName & ":" & httpChannel & "/RemoteMusicPlayerObject.soap")
            ' Forwards the stop to the remote music player for that source.
            remObject.MPStop(sourceID)
        Catch ex As Exception
        End Try

    End Sub

    <WebMethod(CacheDuration:=0)> _
    Public Sub PauseSong(ByVal sourceID As Integer)

        Try
            Dim remObject As Remote.iMusicPlayer
            remObject = Activator.GetObject(GetType(Remote.iMusicPlayer), "http://" & machineName & ":" & httpChannel & "/RemoteMusicPlayerObject.soap")
            ' Calls mppause on the music player proxy; the same endpoint is used for play and
            ' stop.
            remObject.mppause(sourceID)
        Catch ex As Exception
        End Try
    End Sub

    <WebMethod(CacheDuration:=0)> _
    Public Sub PlaySong(ByVal sourceID As Integer)

        Try
            Dim remObject As Remote.iMusicPlayer
            remObject = Activator.GetObject(GetType(Remote.iMusicPlayer), "http://" & machineName & ":" & httpChannel & "/RemoteMusicPlayerObject.soap")
            ' Calls mpplay on the music player proxy for that source.
            remObject.mpplay(sourceID)
        Catch ex As Exception
        End Try
    End Sub

    <WebMethod(CacheDuration:=0)> _
    Public Sub PreviousSong(ByVal sourceID As Integer)

        Try
            Dim remObject As Remote.iMusicQueue
            remObject = Activator.GetObject(GetType(Remote.iMusicQueue), "http://" & machineName & ":" & httpChannel & "/RemoteMusicQueueObject.soap")
            ' Queue navigation goes to the music queue endpoint, not the music player endpoint.
            remObject.MQMoveToPreviousItem(sourceID)
        Catch ex As Exception
        End Try

    End Sub

    <WebMethod(CacheDuration:=0)>
    Public Sub NextSong(ByVal sourceID As Integer)

        Try
            Dim remObject As Remote.iMusicQueue
            remObject = Activator.GetObject(GetType(Remote.iMusicQueue), "http://" & machineName & ":" & httpChannel & "/RemoteMusicQueueObject.soap")
            ' Moves the queue for this source to its next item; failures are swallowed.
            remObject.MQMoveToNextItem(sourceID)
        Catch ex As Exception

        End Try

    End Sub

    ' get Now Playing Song
    <WebMethod(CacheDuration:=0)> _
    Public Function GetCurrentSong(ByVal sourceID As Integer) As Remote.MediaItem

        ' A successful call returns inside the Try. A thrown error falls through to the final
        ' Return Nothing.
        Try
            Dim remObject As Remote.iMusicPlayer
            remObject = Activator.GetObject(GetType(Remote.iMusicPlayer), "http://" & machineName & ":" & httpChannel & "/RemoteMusicPlayerObject.soap")
            Return remObject.mpgetcurrentsong(sourceID)
        Catch ex As Exception
        End Try

        Return Nothing

    End Function

    ' Radio Functions

    <WebMethod(CacheDuration:=0)> _
    Public Function GetCategories(ByVal SourceID As Integer) As String()

        ' Copies the remote ArrayList into a String array, converting each element implicitly. An
        ' empty list returns Nothing, like a failure, so callers cannot tell "no categories" from
        ' an error. The same 0 and 100 arguments are used by GetStationsByCategory and
        ' GetFavoriteStations.
        Try
            Dim remObject As Remote.iRadioPlayer
            remObject = Activator.GetObject(GetType(Remote.iRadioPlayer), "http://" & machineName & ":" & httpChannel & "/RemoteRadioPlayerObject.soap")

            Dim cats As ArrayList = remObject.GetCategories(SourceID, 0, 100)

            If cats.Count > 0 Then
                Dim catsA(cats.Count - 1) As String
                Dim i As Integer
                For i = 0 To cats.Count - 1
                    catsA(i) = cats(i)
                Next

                Return catsA

            End If

        Catch ex As Exception

        End Try

        Return Nothing

    End Function

    ' Radio Functions

    <WebMethod(CacheDuration:=0)> _
    Public Function GetStationsByCategory(ByVal SourceID As Integer, ByVal Category As String) As Remote.RadioLibraryItem()

        Try
            Dim remObject As Remote.iRadioPlayer
            remObject = Activator.GetObject(GetType(Remote.iRadioPlayer), "http://" & machineName & ":" & httpChannel & "/RemoteRadioPlayerObject.soap")

            ' Same copy-to-array pattern as GetCategories: an empty result or a Nothing list from
            ' the remote call ends as Nothing.
            Dim items As ArrayList = remObject.GetStationsByCategory(SourceID, Category, 0, 100)

            If items.Count > 0 Then
                Dim itemsA(items.Count - 1) As Remote.RadioLibraryItem
                Dim i As Integer
                For i = 0 To items.Count - 1
                    itemsA(i) = items(i)
                Next

                Return itemsA

            End If

        Catch ex As Exception

        End Try

        Return Nothing

    End Function

    ' Radio Functions

    <WebMethod(CacheDuration:=0)> _
    Public Function GetFavoriteStations(ByVal SourceID As Integer) As Remote.RadioLibraryItem()

        Try
            Dim remObject As Remote.iRadioPlayer
            remObject = Activator.GetObject(GetType(Remote.iRadioPlayer), "http://" & machineName & ":" & httpChannel & "/RemoteRadioPlayerObject.soap")

            ' Same copy-to-array pattern as GetCategories; no favorites gives Nothing rather than
            ' an empty array.
            Dim items As ArrayList = remObject.GetFavoriteStations(SourceID, 0, 100)

            If items.Count > 0 Then
                Dim itemsA(items.Count - 1) As Remote.RadioLibraryItem
                Dim i As Integer
                For i = 0 To items.Count - 1
                    itemsA(i) = items(i)
                Next

                Return itemsA

            End If

        Catch ex As Exception

        End Try

        Return Nothing

    End Function

    <WebMethod(CacheDuration:=0)> _
Public Function GetMediaLibraryTypes() As Remote.MediaLibraryType()

        ' Shortens long names before returning. A 20-character name becomes its first 12
        ' characters plus "...". A name of exactly 15 characters is left alone. A type whose Name
        ' is Nothing throws, and the caller gets Nothing for the whole list.
        Try
            Dim remObject As Remote.iMediaLibrary
            remObject = Activator.GetObject(GetType(Remote.iMediaLibrary), "http://" & machineName & ":" & httpChannel & "/RemoteMediaLibraryObject.soap")

            Dim items() As Remote.MediaLibraryType = remObject.GetMediaLibraryTypes()

            Dim i As Integer
            For i = 0 To items.Length - 1
                If items(i).Name.Length > MaxMenuWidth Then items(i).Name = items(i).Name.Substring(0, MaxMenuWidth - 3) & "..."
            Next

            Return items

        Catch ex As Exception

        End Try

        Return Nothing

    End Function

    <WebMethod(CacheDuration:=0)> _
Public Function GetMediaLibraryTypeByIndex(ByVal index As Integer) As Remote.MediaLibraryType

        ' Reads the full type list again and picks one entry. No truncation is applied here, so
        ' names can be longer than in GetMediaLibraryTypes. An index outside 0 to Length - 1
        ' returns Nothing.
        Try

            Dim remObject As Remote.iMediaLibrary
            remObject = Activator.GetObject(GetType(Remote.iMediaLibrary), "http://" & machineName & ":" & httpChannel & "/RemoteMediaLibraryObject.soap")

            Dim typesA() As Remote.MediaLibraryType = remObject.GetMediaLibraryTypes()

            If index >= 0 And index < typesA.Length Then
                Return typesA(index)
            End If

        Catch ex As Exception

        End Try

        Return Nothing

    End Function

    ' Never called for sources which offer caching
    <WebMethod(CacheDuration:=0)> _
      Public Sub PlayAllMusic(ByVal sourceID As Integer)

        ' Builds a selection with SelectionType ByItem and MediaType WM and no further fields, and
        ' passes it with False as the third argument.
        Dim mli As New Remote.MediaLibrarySelection

        Try
            Dim remObject As Remote.iMediaLibrary
            remObject = Activator.GetObject(GetType(Remote.iMediaLibrary), "http://" & machineName & ":" & httpChannel & "/RemoteMediaLibraryObject.soap")

            mli.SelectionType = Remote.MediaLibrarySelectionEnum.ByItem
            mli.MediaType = Remote.MediaItemTypeEnum.WM
            remObject.PlaySelections(sourceID, mli, False)

        Catch ex As Exception

        End Try

    End Sub

    <WebMethod(CacheDuration:=0)> _
        Public Function GetWakeupScheduleForZone(ByVal ZoneID As Integer) As lanralor.com.WebService._2009._07.WakeupScheduleItem()

        ' Forwards to CynenixService; the zone ID is passed as sent, with no group mapping.
        Try
            Using svc As New CynenixService
                Return svc.GetWakeupScheduleForZone(ZoneID)
            End Using
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    <WebMethod(CacheDuration:=0)> _
        Public Function GetZoneStatus(ByVal zone As Integer) As CTStatus

        ' Builds one CTStatus with the zone, its current source, lock state, application status
        ' and now-playing item. The extra fields filled depend on the source's SourceType. Any
        ' remote failure, including an index out of range, ends in Nothing.
        Dim ret As CTStatus

        ' Configure Server Connection
        Try
            ret = New CTStatus()

            Dim remObject As Remote.iSysInfo
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteMatrixObject.soap")

            ' The Nothing check only guards the proxy object. If it fails, execution reaches the
            ' final Return Nothing.
            If remObject IsNot Nothing Then

                If isZoneGroup(zone) Then
                    ' Groups are fetched by remote ID and converted back, so ret.Zone.ID carries
                    ' the offset again, for example 1003 for group 3.
                    ret.Zone = Convert2Zone(remObject.GetZoneGroupInfoByID(zone - ZoneGroupIDOffset))
                Else
                    ' For a plain zone, the ID is used as the index into GetZoneInfo's list. An ID
                    ' past the end throws and the method returns Nothing.
                    ret.Zone = CType(remObject.GetZoneInfo()(zone), Remote.ZoneInfo)
                End If

                ' The zone's SourceID is likewise used as the index into GetSourceInfo's list.
                ret.Source = CType(remObject.GetSourceInfo()(ret.Zone.SourceID), Remote.SourceInfo)

                ' Clear description for music player.
                ret.MPStatus = Remote.NowPlayingStatusEnum.Stopped
                ret.MPAllowSetPosition = False

                ret.ApplicationStatus = remObject.GetApplicationStatus()
                ' For a group, ret.Zone.ID includes the offset, so it is compared with
                ' SourceLockedByZone in that form.
                ret.SourceLocked = SourceLocked(ret.Zone, ret.Source)

                If ret.SourceLocked Then
                    ' SourceLockedByZone is used as the index into a fresh GetZoneInfo list to
                    ' read the locking zone's name.
                    ret.SourceLockedZoneName = CType(remObject.GetZoneInfo()(ret.Source.SourceLockedByZone), Remote.ZoneInfo).Name
                End If

                Using svc As New CynenixService
                    ' The now-playing item comes from CynenixService using the zone ID exactly as
                    ' the client sent it.
                    ret.NPMediaItem = svc.GetCurrentSong(zone)
                End Using

                Select Case ret.Source.SourceType

                    ' Source types 1 to 4 and 10 to 16 get tuner capabilities and the music
                    ' player's current song. MPStatus stays Stopped for them.
                    Case 1 To 4, 10 To 16
                        Dim remTunerObject As Remote.iTuner
                        remTunerObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteTunerObject.soap")
                        ret.TunerCapabilities = remTunerObject.TunerGetInfo(ret.Zone.SourceID).Capabilities

                        Dim remMPObject As Remote.iMusicPlayer
                        remMPObject = Activator.GetObject(GetType(Remote.iMusicPlayer), "http://" & machineName & ":" & httpChannel & "/RemoteMusicPlayerObject.soap")
                        ret.MPCurrentSong = remMPObject.mpgetcurrentsong(ret.Zone.SourceID)

                    ' Types 6 and 7 are the same set IsMediaPlayer reports as players.
                    ' MQGetCurrentItemID is called twice, and both results get 1 added. A current
                    ' item ID of 4 yields MPNextSong = queue item 5 and MPCurrentItem = 5.
                    Case 6, 7
                        Dim remMPObject As Remote.iMusicPlayer
                        remMPObject = Activator.GetObject(GetType(Remote.iMusicPlayer), "http://" & machineName & ":" & httpChannel & "/RemoteMusicPlayerObject.soap")
                        ret.MPStatus = remMPObject.MPGetStatus2(ret.Zone.SourceID)
                        ret.MPCurrentSong = remMPObject.mpgetcurrentsong(ret.Zone.SourceID)

                        Dim remMQObject As Remote.iMusicQueue
                        remMQObject = Activator.GetObject(GetType(Remote.iMusicQueue), "http://" & machineName & ":" & httpChannel & "/RemoteMusicQueueObject.soap")
                        ret.MPNextSong = remMQObject.MQGetItem(ret.Zone.SourceID, remMQObject.MQGetCurrentItemID(ret.Zone.SourceID) + 1)
                        ret.MPCurrentItem = remMQObject.MQGetCurrentItemID(ret.Zone.SourceID) + 1
                        ret.MPTotalItems = remMQObject.MQTotalItems(ret.Zone.SourceID)
                        ret.MPTotalProgress = remMQObject.MQTotalProgress(ret.Zone.SourceID)
                        ret.MPTotalDuration = remMQObject.MQTotalDuration(ret.Zone.SourceID)

                        ' Set seekable for UPnP audio
                        If ret.Source.SourceType = Remote.SourceTypeEnum.BarixEstreamerPlayer Then
                            ret.MPAllowSetPosition = True
                        End If

                End Select

                ' Sources outside both Case ranges return with their tuner and player fields left
                ' at defaults.
                Return ret

            End If

        Catch ex As Exception
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' SourceLockedByZone = -1 means no lock. A source locked by the zone asking is not locked for
    ''' that zone. If zone 2 holds the lock, zone 2 gets False and zone 3 gets True.
    ''' </summary>
    Public Function SourceLocked(ByVal zone As Remote.ZoneInfo, ByVal source As Remote.SourceInfo) As Boolean

        If source.SourceLockedByZone = -1 Then
            Return False
        End If

        If source.SourceLockedByZone = zone.ID Then
            Return False
        End If

        Return True

    End Function

    <WebMethod(CacheDuration:=0)> _
       Public Sub SetTunerStationByID(ByVal sourceID As Integer, ByVal stationID As String)

        Try
            Dim remObject As Remote.iRadioPlayer
            remObject = Activator.GetObject(GetType(Remote.iRadioPlayer), "http://" & machineName & ":" & httpChannel & "/RemoteRadioPlayerObject.soap")
            ' Plays a station by its ID through the radio player endpoint. SetTunerStation below
            ' instead tunes the tuner directly from a station string.
            remObject.PlayStation(sourceID, stationID)
        Catch ex As Exception
        End Try

    End Sub

    <WebMethod(CacheDuration:=0)> _
    Public Sub SetTunerStation(ByVal sourceID As Integer, ByVal station As String)

        Try
            Dim remObject As Remote.iTuner
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteTunerObject.soap")
            ' The station string goes unchanged to TunerTuneDirect on the RemoteTunerObject
            ' endpoint.
            remObject.TunerTuneDirect(sourceID, station)
        Catch ex As Exception
        End Try

    End Sub

    ' tuner Control
    <WebMethod(CacheDuration:=0)> _
    Public Sub TunerTune(ByVal sourceID As Integer, ByVal up As Boolean)

        Try
            Dim remObject As Remote.iTuner
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteTunerObject.soap")
            ' Steps the tuner in the direction given by up; TunerSeek below is the seek variant
            ' with the same argument shape.
            remObject.TunerTuneStep(sourceID, up)
        Catch ex As Exception
        End Try

    End Sub

    <WebMethod(CacheDuration:=0)> _
    Public Sub TunerSeek(ByVal sourceID As Integer, ByVal up As Boolean)

        Try
            Dim remObject As Remote.iTuner
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteTunerObject.soap")
            ' Sends the direction flag up unchanged to the tuner's seek call.
            remObject.TunerSeek(sourceID, up)
        Catch ex As Exception
        End Try

    End Sub

    ' tuner Control
    <WebMethod(CacheDuration:=0)> _
    Public Sub TunerScan(ByVal sourceID As Integer, ByVal start As Boolean)

        Try
            Dim remObject As Remote.iTuner
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteTunerObject.soap")
            ' The second argument is always True; only start comes from the client.
            remObject.TunerScan(sourceID, True, start)
        Catch ex As Exception
        End Try

    End Sub

    ' Rebuild Media library
    <WebMethod(CacheDuration:=0)> _
    Public Sub RebuildMediaLibrary(ByVal mediaType As Remote.MediaItemTypeEnum)

        Try
            Dim remObject As Remote.iMediaLibrary
            remObject = Activator.GetObject(GetType(Remote.iMediaLibrary), "http://" & machineName & ":" & httpChannel & "/RemoteMediaLibraryObject.soap")
            ' Asks the remote media library to refresh for one media type. The call returns once
            ' the remote method does.
            remObject.RefreshMediaLibrary(mediaType)
        Catch ex As Exception
        End Try

    End Sub

    <WebMethod(CacheDuration:=0)> _
    Public Function IsIpodDocked() As Boolean

        Try
            Dim remObject As Remote.iMediaLibrary
            remObject = Activator.GetObject(GetType(Remote.iMediaLibrary), "http://" & machineName & ":" & httpChannel & "/RemoteMediaLibraryObject.soap")
            ' A failure returns False, the same value as "not docked".
            Return remObject.IsiPodDocked
        Catch ex As Exception
        End Try

        Return False

    End Function

    ' Setup Wizard and License Screen
    <WebMethod(CacheDuration:=0)> _
       Public Function IsAppSetupRequired() As Boolean

        Try
            Dim remObject As Remote.iSettings
            remObject = Activator.GetObject(GetType(Remote.iSettings), "http://" & machineName & ":" & httpChannel & "/RemoteSettingsObject.soap")
            ' A failure returns False, so an unreachable host reports that setup is not required.
            Return remObject.IsAppSetupRequired
        Catch ex As Exception
        End Try

        Return False

    End Function

    ' Setup Wizard and License Screen
    <WebMethod(CacheDuration:=0)> _
    Public Function ApplicationStatus() As Remote.AppStatus

        Try
            Dim remObject As Remote.iSysInfo
            remObject = Activator.GetObject(GetType(Remote.iSysInfo), "http://" & machineName & ":" & httpChannel & "/RemoteMatrixObject.soap")
            If remObject IsNot Nothing Then
                ' Returns the remote AppStatus, or Nothing when the proxy is Nothing or the call
                ' fails.
                Return remObject.GetApplicationStatus
            End If
        Catch ex As Exception

        End Try

        Return Nothing

    End Function

    <WebMethod(CacheDuration:=0)> _
    Public Function GetSetupInformation() As Remote.Settings

        Try
            Dim remObject As Remote.iSettings
            remObject = Activator.GetObject(GetType(Remote.iSettings), "http://" & machineName & ":" & httpChannel & "/RemoteSettingsObject.soap")
            ' Returns the whole remote Settings object, of which GetLicenseSettings uses only the
            ' License part.
            Return remObject.GetSettings

        Catch ex As Exception
        End Try

        Return Nothing

    End Function

    <WebMethod(CacheDuration:=0)> _
    Public Function ActivateLicense(ByVal licSettings As Remote.LicenseSettings) As Remote.ActivationErrorEnum

        Try
            Dim remObject As Remote.iSettings
            remObject = Activator.GetObject(GetType(Remote.iSettings), "http://" & machineName & ":" & httpChannel & "/RemoteSettingsObject.soap")
            ' The full license settings are stored on the remote object before activation is
            ' requested with the serial number. The order means activation runs against the
            ' settings just sent. Any failure returns ActivationErrorEnum.Unknown.
            remObject.License = licSettings

            Return remObject.ActivateApplication(licSettings.SerialNumber)

        Catch ex As Exception
        End Try

        Return Remote.ActivationErrorEnum.Unknown

    End Function

    <WebMethod(CacheDuration:=0)> _
    Public Function DeActivateLicense(ByVal licSettings As Remote.LicenseSettings) As Remote.ActivationErrorEnum

        Try
            Dim remObject As Remote.iSettings
            remObject = Activator.GetObject(GetType(Remote.iSettings), "http://" & machineName & ":" & httpChannel & "/RemoteSettingsObject.soap")
            ' Only the serial number is used. The stored License settings are not replaced, unlike
            ' in ActivateLicense.
            Return remObject.DeActivateApplication(licSettings.SerialNumber)

        Catch ex As Exception
        End Try

        Return Remote.ActivationErrorEnum.Unknown

    End Function

    <WebMethod(CacheDuration:=0)> _
    Public Function GetLicenseSettings() As Remote.LicenseSettings

        Try
            Dim remObject As Remote.iSettings
            remObject = Activator.GetObject(GetType(Remote.iSettings), "http://" & machineName & ":" & httpChannel & "/RemoteSettingsObject.soap")
            ' Fetches the full Settings to read just License. A Nothing Settings throws into the
            ' Catch and returns Nothing.
            Return remObject.GetSettings.License
        Catch ex As Exception
        End Try

        Return Nothing

    End Function

    <WebMethod(CacheDuration:=0)> _
      Public Function GetUpgradeVersionInfo() As Remote.AppVersionInformation

        Try
            Dim remObject As Remote.iSettings
            remObject = Activator.GetObject(GetType(Remote.iSettings), "http://" & machineName & ":" & httpChannel & "/RemoteSettingsObject.soap")
            ' Returns the remote version information, or Nothing on failure.
            Return remObject.GetAppVersionInformation()
        Catch ex As Exception

        End Try

        Return Nothing

    End Function

    <WebMethod(CacheDuration:=0)> _
Public Function SelectNextPrevFavorite(ByVal radioType As Remote.MediaItemTypeEnum, ByVal StationID As String, ByVal [next] As Boolean) As Remote.RadioLibraryItem

        Try
            Dim remObject As Remote.iRadioPlayer
            remObject = Activator.GetObject(GetType(Remote.iRadioPlayer), "http://" & machineName & ":" & httpChannel & "/RemoteRadioPlayerObject.soap")
            ' next is bracketed because Next is a Visual Basic keyword.
            Return remObject.SelectNextPrevFavorite(radioType, StationID, [next])
        Catch ex As Exception
        End Try

        Return Nothing

    End Function

    <WebMethod(CacheDuration:=0)> _
Public Function SelectNextPrevCategory(ByVal radioType As Remote.MediaItemTypeEnum, ByVal Category As String, ByVal [next] As Boolean) As Remote.RadioLibraryItem

        Try
            Dim remObject As Remote.iRadioPlayer
            remObject = Activator.GetObject(GetType(Remote.iRadioPlayer), "http://" & machineName & ":" & httpChannel & "/RemoteRadioPlayerObject.soap")
            ' Moves to the next or previous category for the given radio type and returns the
            ' resulting station item, or Nothing on failure.
            Return remObject.SelectNextPrevCategory(radioType, Category, [next])
        Catch ex As Exception
        End Try

        Return Nothing

    End Function


    <WebMethod(CacheDuration:=0)> _
Public Function SelectNextPrevStationByCategory(ByVal radioType As Remote.MediaItemTypeEnum, ByVal StationID As String, ByVal Category As String, ByVal [next] As Boolean) As Remote.RadioLibraryItem

        Try
            Dim remObject As Remote.iRadioPlayer
            remObject = Activator.GetObject(GetType(Remote.iRadioPlayer), "http://" & machineName & ":" & httpChannel & "/RemoteRadioPlayerObject.soap")
            ' Combines the station and category navigation: steps within Category starting from
            ' StationID.
            Return remObject.SelectNextPrevStationInCategory(radioType, StationID, Category, [next])
        Catch ex As Exception
        End Try

        Return Nothing

    End Function

    ' Radio Functions

    <WebMethod(CacheDuration:=0)> _
    Public Sub SetFavorite(ByVal ZoneID As Integer, ByVal Favorite As Boolean)

        Try
            Dim remObject As Remote.iRadioPlayer
            remObject = Activator.GetObject(GetType(Remote.iRadioPlayer), "http://" & machineName & ":" & httpChannel & "/RemoteRadioPlayerObject.soap")
            ' A zone ID, not a source ID, is forwarded to SetFavorite2.
            remObject.SetFavorite2(ZoneID, Favorite)
        Catch ex As Exception
        End Try

    End Sub

    <WebMethod(CacheDuration:=0)> _
    Public Sub ChangeRadioStationFavorites(ByVal sourceID As Integer, ByVal RadioType As Remote.MediaItemTypeEnum, ByVal StationID As String, ByVal StationSetting As String, ByVal Favorite As Boolean)

        ' Adding needs the radio type, station ID and station setting. Removal is by station ID
        ' alone.
        Try
            Dim remObject As Remote.iRadioPlayer
            remObject = Activator.GetObject(GetType(Remote.iRadioPlayer), "http://" & machineName & ":" & httpChannel & "/RemoteRadioPlayerObject.soap")

            If Favorite Then
                remObject.AddStationToFavorites(RadioType, StationID, StationSetting)
            Else
                remObject.RemoveStationFromFavorites(StationID)
            End If
        Catch ex As Exception

        End Try

    End Sub

    <WebMethod(CacheDuration:=0)> _
    Public Sub SetWakeupScheduleForZoneAndIndex(ByVal ZoneID As Integer, ByVal Index As Integer, ByVal Enabled As Boolean, ByVal DaysOfTheWeek As Integer, ByVal StartHour As Integer, ByVal StartMinute As Integer, ByVal EndTimeEnabled As Boolean, ByVal EndHour As Integer, ByVal EndMinute As Integer, ByVal StartVolume As Integer, ByVal EndVolume As Integer, ByVal SourceID As Integer, ByVal PlaylistID As String)

        ' Flattens the form fields into one WakeupScheduleItem. StartTime and EndTime are created
        ' first so their Hour and Minute can be set. DaysOfTheWeek uses the same bit layout as
        ' GetDaysOfTheWeek, for example 62 for weekdays.
        Try
            Using svc As New CynenixService
                Dim SchedItem As New lanralor.com.WebService._2009._07.WakeupScheduleItem

                With SchedItem
                    .StartTime = New lanralor.com.WebService._2009._07.TimeSetting
                    .EndTime = New lanralor.com.WebService._2009._07.TimeSetting

                    .Enabled = Enabled
                    .DaysOfTheWeek = DaysOfTheWeek
                    .StartTime.Hour = StartHour
                    .StartTime.Minute = StartMinute
                    .EnabledEndTime = EndTimeEnabled
                    .EndTime.Hour = EndHour
                    .EndTime.Minute = EndMinute
                    .StartVolume = StartVolume
                    .EndVolume = EndVolume
                    .SourceID = SourceID
                    ' PlaylistID is assigned only when non-empty, so an empty string from the form
                    ' leaves the property unassigned rather than holding "".
                    If PlaylistID IsNot Nothing AndAlso PlaylistID.Length > 0 Then .PlaylistID = PlaylistID
                End With

                svc.SetWakeupScheduleForZoneAndIndex(ZoneID, Index, SchedItem)
            End Using
        Catch ex As Exception

        End Try

    End Sub


    <WebMethod(CacheDuration:=0)> _
    Public Function GetWakeupScheduleForZoneAndIndex(ByVal ZoneID As Integer, ByVal Index As Integer) As lanralor.com.WebService._2009._07.WakeupScheduleItem

        ' Reads the zone's full schedule and returns one item. An Index at or past Length returns
        ' Nothing. A negative Index throws into the Catch and also returns Nothing.
        Try
            Using svc As New CynenixService

                Dim schedA() As lanralor.com.WebService._2009._07.WakeupScheduleItem
                schedA = svc.GetWakeupScheduleForZone(ZoneID)

                If schedA IsNot Nothing AndAlso schedA.Length > Index Then
                    Return schedA(Index)
                End If

            End Using
        Catch ex As Exception
        End Try

        Return Nothing

    End Function


    <WebMethod(CacheDuration:=0)> _
Public Sub DeleteWakeupScheduleForZoneAndIndex(ByVal ZoneID As Integer, ByVal Index As Integer)

        Try
            ' Forwards the zone and index unchanged. These are the same positions that
            ' GetWakeupScheduleHTML writes into its element IDs.
            Using svc As New CynenixService
                svc.DeleteWakeupScheduleForZoneAndIndex(ZoneID, Index)
            End Using
        Catch ex As Exception

        End Try

    End Sub

    <WebMethod(CacheDuration:=0)> _
Public Sub EnableWakeupScheduleForZoneAndIndex(ByVal ZoneID As Integer, ByVal Index As Integer, ByVal Enable As Boolean)

        Try
            ' Forwards the enable flag for one schedule position without reading the item first.
            Using svc As New CynenixService
                svc.EnableWakeupScheduleForZoneAndIndex(ZoneID, Index, Enable)
            End Using
        Catch ex As Exception

        End Try

    End Sub

    <WebMethod(CacheDuration:=0)> _
    Public Function GetBlankScheduleItem() As lanralor.com.WebService._2009._07.WakeupScheduleItem

        ' Default event for a new schedule: every day, enabled, starting 8:00 at volume 0, end
        ' time 9:00 at volume 20 but turned off. SourceID -1 matches the "None Specified" option
        ' value in GetWakeupHTMLForSourceAndPlaylistPage.
        Dim ret As New lanralor.com.WebService._2009._07.WakeupScheduleItem

        With ret

            .DaysOfTheWeek = EveryDay
            .Enabled = True
            .EnabledEndTime = False
            .EndTime = New lanralor.com.WebService._2009._07.TimeSetting
            .EndTime.Hour = 9
            .EndTime.Minute = 0
            .EndVolume = 20
            .SourceID = -1
            .PlaylistID = Nothing
            .StartVolume = 0
            .StartTime = New lanralor.com.WebService._2009._07.TimeSetting
            .StartTime.Hour = 8
            .StartTime.Minute = 0

        End With

        Return ret

    End Function

    <WebMethod(CacheDuration:=0)> _
    Public Function GetWakeupScheduleHTML(ByVal ZoneID As Integer) As String

        ' Returns the "New Event" markup followed by one WakeupEvent_Item per schedule entry.
        ' Entry ctr gets IDs "sd" & ctr and "sdcb" & ctr, tying the markup to the Index used by
        ' the ...ForZoneAndIndex methods. An enabled weekday entry at position 1, from 6:05 to
        ' 7:00, gets title "6:05 AM - 7:00 AM", subtitle "Week Days" and IDs sd1 and sdcb1.
        Try
            Using svc As New CynenixService

                Dim sched() As lanralor.com.WebService._2009._07.WakeupScheduleItem = svc.GetWakeupScheduleForZone(ZoneID)

                Dim schedB As New Text.StringBuilder(WakeupEvent_NewHTML)

                ' A Nothing schedule still returns the "New Event" markup on its own.
                If sched IsNot Nothing Then
                    Dim ctr As Integer
                    For ctr = 0 To sched.Length - 1
                        schedB.Append(String.Format(WakeupEvent_Item, GetWakeupEventTime(sched(ctr)), GetDaysOfTheWeek(sched(ctr).DaysOfTheWeek), "sdcb" & ctr, GetSchedItemEnabled(sched(ctr).Enabled), "sd" & ctr))
                    Next
                End If

                Return schedB.ToString

            End Using
        Catch ex As Exception

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' The result fills placeholder {3} of WakeupEvent_Item: the checked attribute text when
    ''' enabled, otherwise an empty string.
    ''' </summary>
    Private Function GetSchedItemEnabled(ByVal enabled As Boolean) As String

        If enabled Then Return "checked='checked'"

        Return ""

    End Function

    ''' <summary>
    ''' Bit n of dow selects DaysOfWeek(n), with bit 0 for Sunday. 127 gives "Every Day" and 62
    ''' gives "Week Days". 65 (bits 0 and 6) gives "Sun, Sat". 0 gives an empty string. Bits above 6
    ''' are ignored.
    ''' </summary>
    Private Function GetDaysOfTheWeek(ByVal dow As Integer) As String

        If dow = EveryDay Then Return "Every Day"
        If dow = WeekDays Then Return "Week Days"

        Dim sb As New System.Text.StringBuilder

        For ctr As Integer = 0 To 6
            If (dow And 1 << ctr) <> 0 Then
                If sb.Length > 0 Then sb.Append(", ")
                sb.Append(DaysOfWeek(ctr))
            End If
        Next

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Shows only the start time unless EnabledEndTime is set, for example "8:00 AM" or "8:00 AM -
    ''' 9:00 AM".
    ''' </summary>
    Private Function GetWakeupEventTime(ByVal SchedItem As lanralor.com.WebService._2009._07.WakeupScheduleItem) As String

        Dim sb As New System.Text.StringBuilder(GetTimeFromTimerSetting(SchedItem.StartTime))

        If SchedItem.EnabledEndTime Then
            sb.Append(" - ")
            sb.Append(GetTimeFromTimerSetting(SchedItem.EndTime))
        End If

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Converts a 24-hour TimeSetting to 12-hour text. Hours 0 and 12 both show as 12 and are told
    ''' apart by AM or PM. Minutes under 10 get a leading zero. Hour 0, minute 5 gives "12:05 AM";
    ''' hour 13, minute 30 gives "1:30 PM".
    ''' </summary>
    Private Function GetTimeFromTimerSetting(ByVal tm As lanralor.com.WebService._2009._07.TimeSetting) As String

        Dim sb As New System.Text.StringBuilder

        If (tm.Hour Mod 12) = 0 Then
            sb.Append("12")
        Else
            sb.Append(tm.Hour Mod 12)
        End If

        sb.Append(":")

        If tm.Minute < 10 Then
            sb.Append("0")
        End If

        sb.Append(tm.Minute)

        If tm.Hour >= 12 Then
            sb.Append(" PM")
        Else
            sb.Append(" AM")
        End If

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Fills the two select lists of SourceIDandPlaylistIDHTML. Index -1 means a new event, so
    ''' "None Specified" and the placeholder playlist option start selected. An existing event
    ''' preselects its stored source and playlist instead.
    ''' </summary>
    <WebMethod(CacheDuration:=0)> _
Public Function GetWakeupHTMLForSourceAndPlaylistPage(ByVal ZoneID As Integer, ByVal Index As Integer) As String

        Try

            ' This first value is replaced on every path below. Only the selected attribute of the
            ' "None Specified" option differs.
            Dim sb As New System.Text.StringBuilder("<option value='-1' selected='selected'>None Specified</option>")

            Dim SchedItem As lanralor.com.WebService._2009._07.WakeupScheduleItem = Nothing

            If Index <> -1 Then

                ' Calls the web method in-process, so a missing item or a failed lookup both give
                ' Nothing here.
                SchedItem = GetWakeupScheduleForZoneAndIndex(ZoneID, Index)

                If SchedItem Is Nothing OrElse SchedItem.SourceID = -1 Then
                    sb = New Text.StringBuilder("<option value='-1' selected='selected'>None Specified</option>")
                Else
                    sb = New Text.StringBuilder("<option value='-1'>None Specified</option>")
                End If

            Else

                sb = New Text.StringBuilder("<option value='-1' selected='selected'>None Specified</option>")

            End If

            ' If GetSources fails it returns Nothing, the For Each throws, and the whole method
            ' returns Nothing.
            Dim sources As ArrayList = GetSources()

            For Each si As Remote.SourceInfo In sources

                If SchedItem IsNot Nothing AndAlso SchedItem.SourceID = si.ID Then

                    ' isplayer carries the Boolean's text, True or False, from IsMediaPlayer.
                    ' Source names go through EncodeHtml before being placed in the markup.
                    sb.Append("<option selected='selected' value='" & si.ID & "' isplayer='" & IsMediaPlayer(si.SourceType) & "'>" & EncodeHtml(si.Name) & "</option>")

                Else

                    sb.Append("<option value='" & si.ID & "' isplayer='" & IsMediaPlayer(si.SourceType) & "'>" & EncodeHtml(si.Name) & "</option>")

                End If

            Next

            Using svc As New CynenixService

                Dim pl() As lanralor.com.WebService._2009._07.CTPlaylistInfo = svc.GetLanraLorPlaylists

                Dim selectPlaylistString As String

                ' Sets only the label of the empty-value first option, depending on whether any
                ' playlists exist.
                If pl IsNot Nothing AndAlso pl.Length > 0 Then
                    selectPlaylistString = "No Playlist Selected"
                Else
                    selectPlaylistString = "No Playlists Available"
                End If

                Dim PlaylistsB As Text.StringBuilder

                ' the default value for a particular zone / index is the selected one
                If Index <> -1 Then
                    If SchedItem Is Nothing OrElse SchedItem.PlaylistID Is Nothing Then
                        PlaylistsB = New Text.StringBuilder("<option value='' selected='selected'>" & selectPlaylistString & "</option>")
                    Else
                        PlaylistsB = New Text.StringBuilder("<option value=''>" & selectPlaylistString & "</option>")
                    End If

                Else
                    PlaylistsB = New Text.StringBuilder("<option value='' selected='selected'>" & selectPlaylistString & "</option>")
                End If

                If pl IsNot Nothing Then
                    Dim ctr As Integer
                    For ctr = 0 To pl.Length - 1
                        ' An option is marked selected when its PlaylistID equals the stored one.
                        ' Both the ID in the value attribute and the name are encoded.
                        If SchedItem IsNot Nothing AndAlso SchedItem.PlaylistID = pl(ctr).PlaylistID Then
                            PlaylistsB.Append("<option selected='selected' value='" & EncodeHtml(pl(ctr).PlaylistID) & "'>" & EncodeHtml(pl(ctr).Name) & "</option>")
                        Else
                            PlaylistsB.Append("<option value='" & EncodeHtml(pl(ctr).PlaylistID) & "'>" & EncodeHtml(pl(ctr).Name) & "</option>")
                        End If
                    Next
                End If

                ' {0} receives the source options and {1} the playlist options.
                Return String.Format(SourceIDandPlaylistIDHTML, sb.ToString, PlaylistsB.ToString)

            End Using

        Catch ex As Exception

        End Try

        Return Nothing

    End Function
    ''' <summary>
    ''' Source types 6 and 7 count as players, the same set that gets queue details in
    ''' GetZoneStatus.
    ''' </summary>
    Private Function IsMediaPlayer(ByVal SourceType As Integer) As Boolean

        If SourceType = 7 Or SourceType = 6 Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Nothing becomes an empty string. After HtmlEncode, apostrophes become &amp;#39; because the
    ''' markup built here uses single-quoted attribute values.
    ''' </summary>
    Private Function EncodeHtml(ByVal text As String) As String

        If text Is Nothing Then Return String.Empty

        Return System.Web.HttpUtility.HtmlEncode(text).Replace("'", "&#39;")

    End Function

    ''' <summary>
    ''' Returns the fixed virtualKeyboardHTML markup; no remote call is made.
    ''' </summary>
    <WebMethod()> _
    Public Function GetVirtualKeyboardHTMLAsString() As String
        Return virtualKeyboardHTML
    End Function

    <WebMethod(CacheDuration:=0)> _
   Public Function SearchMediaCollectionByZone(ByVal ZoneID As Integer, ByVal SearchText As String) As lanralor.com.WebService._2009._07.MediaItem2

        Try
            Using svc As New CynenixService
                Return svc.SearchMediaCollectionByZone(ZoneID, SearchText, True)
            End Using
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    <WebMethod(CacheDuration:=0)> _
        Public Sub PlayMediaCollectionOrItem(ByVal ZoneID As Integer, ByVal ItemID As String, ByVal Filter As String, ByVal AddToQueue As Integer)

        Try
            Using svc As New CynenixService
                svc.PlayMediaCollectionOrItem(ZoneID, ItemID, Filter, AddToQueue)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Index equals the bit position used in day masks: index 0 is Sun and bit 0, index 6 is Sat
    ''' and bit 6.
    ''' </summary>
    Dim DaysOfWeek() As String = {"Sun", "Mon", "Tue", "Wed", "Thu", "Fri", "Sat"}
    ''' <summary>
    ''' All seven day bits set: binary 1111111 = 127.
    ''' </summary>
    Const EveryDay As Integer = 127
    ''' <summary>
    ''' Bits 1 to 5 set, Mon to Fri: 2 + 4 + 8 + 16 + 32 = 62.
    ''' </summary>
    Const WeekDays As Integer = 62

    ''' <summary>
    ''' Keyboard markup with three letter rows of class vkb-abc and three symbol rows of class
    ''' vkb-123. The symbol rows start hidden with display:none. The last row holds the #123 keys
    ''' and the space bar.
    ''' </summary>
    Const virtualKeyboardHTML As String = "<table cellpadding='0' cellspacing='0'><tr><td><div id='vkb-cancel' class='vkb-commands'>Cancel</div><div id='vkb-ok' class='vkb-commands'>OK</div><input id='vkb-text' type='text' title='' value=''/></td></tr><tr class='vkb-abc'><td><div class='vkb-item'>@</div><div class='vkb-item'>P</div><div class='vkb-item'>O</div><div class='vkb-item'>I</div><div class='vkb-item'>U</div><div class='vkb-item'>Y</div><div class='vkb-item'>T</div><div class='vkb-item'>R</div><div class='vkb-item'>E</div><div class='vkb-item'>W</div><div class='vkb-item'>Q</div></td></tr><tr class='vkb-abc'><td><div class='vkb-backspace'>delete</div><div class='vkb-item'>A</div><div class='vkb-item'>S</div><div class='vkb-item'>D</div><div class='vkb-item'>F</div><div class='vkb-item'>G</div><div class='vkb-item'>H</div><div class='vkb-item'>J</div><div class='vkb-item'>K</div><div class='vkb-item'>L</div></td></tr><tr class='vkb-abc'><td><div class='vkb-item'>.</div><div class='vkb-item'>-</div><div class='vkb-item'>M</div><div class='vkb-item'>N</div><div class='vkb-item'>B</div><div class='vkb-item'>V</div><div class='vkb-item'>C</div><div class='vkb-item'>X</div><div class='vkb-item'>Z</div><div class='vkb-shift-item vkb-caps'>caps lock</div></td></tr><tr class='vkb-123' style='display:none'><td><div class='vkb-item'>0</div><div class='vkb-item'>9</div><div class='vkb-item'>8</div><div class='vkb-item'>7</div><div class='vkb-item'>6</div><div class='vkb-item'>5</div><div class='vkb-item'>4</div><div class='vkb-item'>3</div><div class='vkb-item'>2</div><div class='vkb-item'>1</div><div class='vkb-item'>!</div></td></tr><tr class='vkb-123' style='display:none'><td><div class='vkb-backspace'>delete</div><div class='vkb-item'>]</div><div class='vkb-item'>[</div><div class='vkb-item'>*</div><div class='vkb-item'>:</div><div class='vkb-item'>.</div><div class='vkb-item'>?</div><div class='vkb-item'>&gt;</div><div class='vkb-item'>&lt;</div><div class='vkb-item'>_</div></td></tr><tr class='vkb-123' style='display:none'><td><div class='vkb-item'>&quot;</div><div class='vkb-item'>'</div><div class='vkb-item'>&frasl;</div><div class='vkb-item'>&#92;</div><div class='vkb-item'>}</div><div class='vkb-item'>{</div><div class='vkb-item'>&amp;</div><div class='vkb-item'>-</div><div class='vkb-item'>+</div><div class='vkb-item'>)</div><div class='vkb-item'>(</div></td></tr><tr><td><div class='vkb-shift-types'>#123</div><div class='vkb-spacebar'>&nbsp;</div><div class='vkb-shift-types'>#123</div></td></tr></table>"

    ''' <summary>
    ''' First entry of the schedule list built by GetWakeupScheduleHTML, written once before any
    ''' items.
    ''' </summary>
    Const WakeupEvent_NewHTML As String = "<div class='wiz-listitem-new'><div class='ct-image ct-image-add wiz-listitem-button'></div><div class='wiz-item-title'>New Event</div></div>"
    ''' <summary>
    ''' Placeholders: {0} time text, {1} days text, {2} toggle ID sdcbN, {3} enabled attribute text,
    ''' {4} item ID sdN.
    ''' </summary>
    Const WakeupEvent_Item As String = "<div id='{4}' class='wiz-listitem'><div class='ct-image ct-image-delete wiz-listitem-button'></div><div class='wiz-listitem-content'><div class='wiz-item-title'>{0}</div><div class='wiz-item-subtitle'>{1}</div></div><div class='itoggle wiz-listitem-toggle'><div id='{2}' class='toggleswitch' value='{3}'></div></div></div>"

    ''' <summary>
    ''' {0} receives the source options and {1} the playlist options. The selects use IDs
    ''' wup-sourceid and wup-playlistid.
    ''' </summary>
    Const SourceIDandPlaylistIDHTML As String = "<fieldset><table cellpadding='0' cellspacing='0' width='100%'><tr><td class='wiz-label'><div>Source:</div></td><td class='wiz-content'><div style='display:inline'><select id='wup-sourceid' class='wiz-select'>{0}</select></div></td></tr></table></fieldset><fieldset><table cellpadding='0' cellspacing='0' width='100%'><tr><td class='wiz-label'><div>Playlist:</div></td><td class='wiz-content'><div style='display:inline'><select id='wup-playlistid' class='wiz-select'>{1}</select></div></td></tr></table></fieldset>"

End Class
