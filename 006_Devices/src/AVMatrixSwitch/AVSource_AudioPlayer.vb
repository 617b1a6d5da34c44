' Wraps a Player, assigned through the Player property, as an audio source. Init attaches a
' handler that copies Shuffle and Repeat property changes onto the player. PowerDown and PowerUp
' halt and resume playback and keep the powered-down flag up to date. The player must be assigned
' first, because both methods use it without a null check.
Imports Devices.MediaPlayer
Imports Devices.BaseObjects

Namespace AVMatrixSwitch
Public Class AVSource_AudioPlayer

	Inherits AVSource


#Region "Storage Variables"
	Private _Player As Player
	Private _PoweredDown As Boolean = True
#End Region

#Region "Public Properties"
	Public iNetRadioMode As PropertyBoolean = New PropertyBoolean(Me, "InternetRadioMode", False, ReadWritePropertyEnum.ReadWriteProperty)
	Public Shuffle As PropertyBoolean = New PropertyBoolean(Me, "Shuffle", False, ReadWritePropertyEnum.ReadWriteProperty)
	Public Repeat As PropertyBoolean = New PropertyBoolean(Me, "Repeat", False, ReadWritePropertyEnum.ReadWriteProperty)
	Public RepeatEx As PropertyInteger = New PropertyInteger(Me, "RepeatEx", 0, ReadWritePropertyEnum.ReadWriteProperty)
#End Region
	Public Sub New(ByVal Parent As BaseObject, ByVal Type As String, ByVal Name As String)
		MyBase.New(Parent, Type, Name)
		Repeat.Persist = False
		iNetRadioMode.Persist = False
	End Sub

#Region "Overides"
	Public Overrides Sub Init()
		MyBase.Init()
		' Removing the handler before adding it stops repeated Init calls from attaching it twice.
		RemoveHandler NotifyPropertyChanged, AddressOf AudioPlayerPropertyChangedHandler
		AddHandler NotifyPropertyChanged, AddressOf AudioPlayerPropertyChangedHandler
	End Sub
#End Region

#Region "Power Handling"
	Public ReadOnly Property IsPoweredDown() As Boolean
		Get
			Return _PoweredDown
		End Get
	End Property

	''' <summary>
	''' Internet radio is stopped rather than paused. Other playback is paused only if it is not
	''' already paused. The flag is set even when nothing was playing.
	''' </summary>
	Sub PowerDown()
		If _Player.IsSongPlaying Then
			If iNetRadioMode.Value Then
				_Player.StopMusic(True)
			Else
				If Not _Player.IsPaused Then
					_Player.PauseMusic()
				End If
			End If
		End If
		_PoweredDown = True
	End Sub

	Sub PowerUp()
		If _Player.IsPaused Or Not _Player.IsSongPlaying Then
			ApplicationGlobals.Globals.Log("Auto restarting song")
			_Player.PlayMusic()
		End If
		_PoweredDown = False
	End Sub
#End Region

	Public Sub AudioPlayerPropertyChangedHandler(ByVal sender As BaseObject, ByVal e As Devices.BaseObjects.PropertyChangedEvent)
		Select Case e.PropertyName
			Case "Shuffle"
				If Player IsNot Nothing Then Player.Shuffle = e.NewValue
			Case "Repeat"
				If Player IsNot Nothing Then Player.Repeat = e.NewValue
		End Select
	End Sub


	Public Property Player() As Player
		Get
			Return _Player
		End Get
		Set(ByVal value As Player)
			_Player = value
		End Set
	End Property


End Class
End Namespace
