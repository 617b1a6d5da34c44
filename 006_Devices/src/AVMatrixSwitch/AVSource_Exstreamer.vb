Imports System.Net
Imports Devices.AudioRenderer
Imports Devices.BaseObjects
Imports Devices.MediaPlayer

Namespace AVMatrixSwitch
Public Class AVSource_Exstreamer : Inherits AVSource_AudioPlayer
    Public IPAddress As New PropertyString(Me, "IP Address", "0.0.0.0", ReadWritePropertyEnum.ReadWriteProperty)
    Public TCPCommandPort As New PropertyInteger(Me, "TCP Command Port", "12302", ReadWritePropertyEnum.ReadWriteProperty)
    Public TCPStreamingPort As New PropertyInteger(Me, "TCP Streaming Port", "2020", ReadWritePropertyEnum.ReadWriteProperty)
    Public Status As New PropertyString(Me, "Connection Status", "Closed", ReadWritePropertyEnum.ReadOnlyProperty)
    Dim SerialGateway As Boolean = False
    Dim _PlayerDevice As ExStreamerPlayer

    Public Sub New(ByVal Parent As BaseObject)
        MyBase.New(Parent, "Exstreamer", "ExstreamerPlayer" & AVSource.InstanceCount)
        TCPCommandPort.Hidden = True
        TCPStreamingPort.Hidden = True
        SrcVolume.UIControlType = ControlTypeEnum.TrackBar
        ' The player takes 0 to 100, so this 0 to 20 value is scaled at the "Source Volume" case.
        SrcVolume.MinRange = 0
        SrcVolume.MaxRange = 20

        'Create the player device
        _PlayerDevice = New ExStreamerPlayer("ExstreamerPlayer" & AVSource.InstanceCount)

        'Initialize media player that's used to play audio (if any)
        Me.Player = New MediaPlayer.Player(Me, Nothing, _PlayerDevice)
        AddHandler NotifyPropertyChanged, AddressOf PropertyChangedEventHandler
    End Sub

    Public Overrides Sub Init()
        MyBase.Init()
        'Configure the exstreamer object
        Dim TargetAddress As System.Net.IPAddress = Nothing
        If Not System.Net.IPAddress.TryParse(IPAddress.Value, TargetAddress) Then Exit Sub
        _PlayerDevice.TargetIPAddress = TargetAddress
        _PlayerDevice.TargetCommandPort = TCPCommandPort.Value
        _PlayerDevice.TargetStreamerPort = TCPStreamingPort.Value

        'Restart streaming, this causes an open if not already started and a reset if already started
        _PlayerDevice.Reconnect()

        'Tell the Media player to play the nowplaying item from the zone
        Me.Player.RestartMusic()
    End Sub

    Public Sub PropertyChangedEventHandler(sender As BaseObject, e As PropertyChangedEvent)
        ' Changes tagged Ignore or XML, such as loading settings or the Status writes below, skip
        ' the Select. This keeps a settings load from reconnecting the player.
        If e.ChangeBy <> ChangedByEnum.Ignore And e.ChangeBy <> ChangedByEnum.XML Then
            Select Case e.PropertyName
                Case "IP Address"
                    ' A new address reruns the whole Init, which reconnects and restarts the
                    ' music.
                    Init()
                Case "TCP Command Port"
                    ' Port changes only update the player's targets here and do not reconnect.
                    _PlayerDevice.TargetCommandPort = e.NewValue
                Case "TCP Streaming Port"
                    _PlayerDevice.TargetStreamerPort = e.NewValue
                ' Serial settings are matched here so that they are deliberately ignored.
                Case "Serial IP Address", "Serial Port Source", "Serial Port Dest"

                Case "Source Volume"
                    'Cant set volume if player is not open
                    If _PlayerDevice.Connected Then
                        _PlayerDevice.Volume = Me.SrcVolume.Value * 5
                    End If
            End Select
        End If

        'Set the connection status property
        If _PlayerDevice.Connected() Then
            Status(ChangedByEnum.Ignore) = "Open"
        Else
            Status(ChangedByEnum.Ignore) = "Closed"
        End If
    End Sub

    Public Overrides Sub Close()
        ' The player is closed before the base class closes.
        If Me.Player IsNot Nothing Then Me.Player.Close()
        MyBase.Close()
    End Sub
End Class
End Namespace
