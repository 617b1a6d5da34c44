' Sets up an audio-player source that plays through a BassPlayer. It uses the first entry of a
' sound-card list, shared by all instances, as the default driver. Handlers on AudioDriver and
' AudioSpeakers pass changes on to the BassPlayer. Changes tagged Ignore, which this class uses
' for its own defaults and resets, are skipped so they do not loop back. Close closes the player
' before closing the base source.
#Region "Imports"

Imports Devices.MediaPlayer
Imports Devices.BaseObjects

#End Region

Namespace AVMatrixSwitch
Public Class AVSource_WMP
	Inherits AVSource_AudioPlayer


#Region "Storage Variables"
	''' <summary>
	''' Shared, so the device list is built only once, by the first instance constructed.
	''' </summary>
	Private Shared SoundCards As WMPInterface.AudioDevices
	Private BassPlayerDevice As AudioRenderer.BassPlayer = Nothing
    Private useBassPlayer As Boolean = True

#End Region

#Region "Public Properties"

    Public AudioDriver As PropertyString = New PropertyString(Me, "Audio Device", "", ReadWritePropertyEnum.ReadWriteProperty)
    Public AudioSpeakers As PropertyInteger = New PropertyInteger(Me, "Audio Speakers", -1, ReadWritePropertyEnum.ReadWriteProperty)
    Public EnableSpeakerSelection As PropertyBoolean = New PropertyBoolean(Me, "Enable Speaker Selection", False, ReadWritePropertyEnum.ReadWriteProperty)
#End Region

#Region "c'tor and Init"
    Public Sub New(ByVal Parent As BaseObject)
        MyBase.New(Parent, "WMP", "WindowsMediaPlayer" & AVSource.InstanceCount)

		EnableSpeakerSelection.Persist = False
		If SoundCards Is Nothing Then SoundCards = New WMPInterface.AudioDevices
		If SoundCards.GetList.Count > 0 Then
			AudioDriver(ChangedByEnum.Ignore) = SoundCards.GetList(0)
		End If
        If useBassPlayer Then
            EnableSpeakerSelection(ChangedByEnum.Ignore) = True
            ' The renderer gets the driver and speaker values as they are at construction, with -1
            ' speakers by default. Later changes reach it only through the two handlers.
            BassPlayerDevice = New AudioRenderer.BassPlayer("BassPlayer" & AVSource.InstanceCount, AudioDriver.Value, AudioSpeakers.Value)
        End If
		Player = New MediaPlayer.Player(Me, BassPlayerDevice, Nothing)
		AddHandler AudioDriver.NotifyPropertyChanged, AddressOf AudioDriverChangedEventHandler
		AddHandler AudioSpeakers.NotifyPropertyChanged, AddressOf AudioSpeakersChangedEventHandler

	End Sub
	Public Overrides Sub Init()
		MyBase.Init()
        Dim atuostart As Boolean = True
        ' Defaults to True when the setting is absent. CBool throws if the setting text is not a
        ' boolean.
        If System.Configuration.ConfigurationManager.AppSettings("AutoRestartPlaylist") IsNot Nothing Then atuostart = CBool(System.Configuration.ConfigurationManager.AppSettings("AutoRestartPlaylist"))

	End Sub
#End Region

#Region "Speaker Selection"
    Public Sub AudioSpeakersChangedEventHandler(ByVal sender As BaseObject, ByVal e As Devices.BaseObjects.PropertyChangedEvent)
        If e.ChangeBy <> ChangedByEnum.Ignore Then
            If BassPlayerDevice IsNot Nothing Then
                BassPlayerDevice.SpeakerPair = e.NewValue
            End If
        End If
    End Sub
#End Region

    Sub AudioDriverChangedEventHandler(ByVal sender As BaseObject, ByVal e As Devices.BaseObjects.PropertyChangedEvent)
        Dim DriverFound As Boolean
        If e.ChangeBy <> ChangedByEnum.Ignore Then
            ' Matching is by prefix, so "Speakers" matches "Speakers (USB)", and an empty value
            ' matches any entry. The BassPlayer receives the value as entered, not the full list
            ' entry. An unmatched value resets the property to empty with Ignore, so this handler
            ' skips that reset.
            For Each driver As String In SoundCards.GetList
                If driver.StartsWith(e.NewValue) Then
                    DriverFound = True
                    Exit For
                End If
            Next
            If Not DriverFound Then
                AudioDriver(ChangedByEnum.Ignore) = ""
            Else
                If BassPlayerDevice IsNot Nothing Then BassPlayerDevice.DriverName = e.NewValue
            End If
        End If
    End Sub

	Public Overrides Sub Close()
        If Not (Player Is Nothing) Then
            Player.Close()
        End If
        MyBase.Close()
	End Sub

End Class
End Namespace
