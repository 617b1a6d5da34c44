' Drives a NUVO multi-zone audio controller over a serial ASCII protocol by turning zone, source
' and keypad changes into text commands and parsing the replies back into zone and source
' properties. Outgoing commands are built by a shared NuvoCommands instance, ASCII-encoded and
' placed on the send queue. Incoming bytes are framed between "#" and a carriage return, queued,
' and then routed by their prefix to zone, source, name, display-string or keypad handlers. Zone
' indexes are 0-based inside the program and 1-based on the wire, so most calls add or subtract
' one. Volume is stored inverted against 78 on both send and receive.
Imports System.Threading
Imports Devices.BaseObjects
Imports System.Collections.Generic
Imports Remote
Imports ApplicationGlobals


Namespace AVMatrixSwitch
	Public Class NUVOMatrixSwitch
		Inherits AVMatrixSwitchBase

		Private Const MAX_NUVO_CONTROLLERS As Integer = 2
		Private Const MAX_NUVO_ZONES_PER_CONTROLLER As Integer = 8
		Private Const MAX_NUVO_SOURCES As Integer = 6
		''' <summary>
		''' Shared by every instance and created by the first constructor that finds it Nothing;
		''' every outgoing command string is built through it.
		''' </summary>
		Shared Ncmd As NuvoCommands

#Region "Contructor"
		Public Sub New(ByVal Parent As BaseObject)
			MyBase.New(Parent, "NUVO Matrix", "NUVO")
			If (Ncmd Is Nothing) Then
				Ncmd = New NuvoCommands
			End If

			Version.UIHelpTip = "Firmware Version Information"
			Version.UILabel = "Firmware"
			Version.ReadWriteFlag = ReadWritePropertyEnum.ReadOnlyProperty

			' Defaults describe one controller with 8 zones and 6 sources; the controller count
			' may be raised to 2, which doubles the zones scanned during name discovery.
			ManufacturerModel(ChangedByEnum.Device) = 0

			NumberOfSources(ChangedByEnum.Device) = MAX_NUVO_SOURCES
			ZonesPerController = MAX_NUVO_ZONES_PER_CONTROLLER
			NumberOfZones(ChangedByEnum.Device) = MAX_NUVO_ZONES_PER_CONTROLLER
			NumberOfControllers(ChangedByEnum.Device) = 1
			NumberOfControllers.MaxRange = MAX_NUVO_CONTROLLERS
			NumberOfControllers.MinRange = 1

			BaudRate = 9600
			Capabilities = MatrixCapabilityFlags.All
		End Sub
#End Region

		Public Overrides Sub Init()
			' The guard keeps the version query and the name discovery from running more than once
			' per device.
			If Not Me.Initialized Then
				MyBase.Init()
				SendCommand(NuvoCommandTypes.SysVersion, Nothing, Nothing)
				DiscoverSourceAndZoneNames()

				' Ranges are in UI units. Volume 0-78 is turned into wire values by the 78 - x
				' mapping, and EQ moves in steps of 2 from -18 to 18.
				VolumeRangeMin = 0
				VolumeRangeMax = 78
				VolumeRangeStep = 1
				EQRangeMin = -18
				EQRangeMax = 18
				EQRangeStep = 2
				GainRangeMin = 0
				GainRangeMax = 14
				GainRangeStep = 1
			End If
		End Sub


		''' <summary>
		''' Asks the controller for every zone name and source name, waits, then makes sure at least
		''' one zone is visible.
		''' </summary>
		Public Sub DiscoverSourceAndZoneNames()
			' Set names for all controllers and sources
			Dim zone As Integer
			Dim source As Integer
			' The zone count is computed from the constant, not from NumberOfZones, so with 2
			' controllers this asks for zones 1 to 16.
			Dim numZones As Integer = MAX_NUVO_ZONES_PER_CONTROLLER * Me.NumberOfControllers.Value
			For zone = 1 To numZones
				SendCommand(NuvoCommandTypes.FindZoneName, zone, Nothing)
			Next
			For source = 1 To MAX_NUVO_SOURCES
				SendCommand(NuvoCommandTypes.FindSourceName, source, Nothing)
			Next

			' Wait for enough time to get responses
			For z As Integer = 1 To 20
				' Sleeps about one second in total, blocking the caller so replies to the name
				' queries can be received before the zone state below is read.
				Thread.Sleep(50)
			Next

			' Despite its name, this counts zones whose Hide is False, that is visible zones; if
			' none is visible, zone 0 is shown.
			Dim numhiddenzones As Integer = 0
			For zone = 0 To (MAX_NUVO_ZONES_PER_CONTROLLER * Me.NumberOfControllers.Value) - 1
				If Not Zones(zone).Hide.Value Then
					numhiddenzones += 1
				End If
			Next
			If numhiddenzones = 0 Then
				Zones(0).Hide.Value = False
			End If
		End Sub

#Region "Overrides"

		Public Shared ReadOnly Property DefaultNumberOfZonesPerController As Integer
			Get
				Return MAX_NUVO_ZONES_PER_CONTROLLER
			End Get
		End Property

		Public Shared ReadOnly Property DefaultNumberOfControllers As Integer
			Get
				Return MAX_NUVO_CONTROLLERS
			End Get
		End Property

		Public Shared ReadOnly Property DefaultNumberOfSources As Integer
			Get
				Return MAX_NUVO_SOURCES
			End Get
		End Property


		''' <summary>
		''' Applies a program-side property change to the hardware. Only changes made by the program
		''' while initialized are sent, so values written back with ChangedByEnum.Device from parsed
		''' replies do not produce echo commands.
		''' </summary>
		Public Overrides Sub ChangeProperty(ByVal Zone As Integer, ByVal Prop As String, ByVal Value As String, ByVal By As BaseObjects.ChangedByEnum)
			' Callers pass a 0-based zone; the wire uses 1-based zones, so Zone - 1 is used
			' wherever the local Zones list is indexed.
			Zone += 1
			If (Initialized = True) And (By = ChangedByEnum.Program) Then
				Select Case Prop
					Case "All Off"
						SendCommand(NuvoCommandTypes.SysAllOff, Nothing, Nothing)
						' The hardware is not asked for each zone's state here; every local Power
						' flag is cleared directly after the single all-off command.
						For i As Integer = 0 To NumberOfZones.Value - 1
							Zones(i).Power(ChangedByEnum.Device) = False
						Next
					Case "All On"
						For c As Integer = 1 To Me.NumberOfZones.Value
							' One ZoneOn is queued per zone, 1 to NumberOfZones, with a 200 ms
							' pause between each, blocking the caller for the whole loop.
							SendCommand(NuvoCommandTypes.ZoneOn, c, Nothing)
							Thread.Sleep(200)
						Next
					Case "Auto-Blank"
						If CBool(Value) = True Then
							SendCommand(NuvoCommandTypes.ZoneAutoBlank, Zone, 1)
						Else
							SendCommand(NuvoCommandTypes.ZoneAutoBlank, Zone, 0)
						End If
					Case "Balance"
						' The sign of the balance picks the command: positive goes right, negative
						' goes left, and exactly 0 centres it with no value.
						If CDbl(Value) > 0 Then
							SendCommand(NuvoCommandTypes.ZoneBalanceRight, Zone, Value)
						ElseIf CDbl(Value) < 0 Then
							SendCommand(NuvoCommandTypes.ZoneBalanceLeft, Zone, Value)
						Else
							SendCommand(NuvoCommandTypes.ZoneBalanceCenter, Zone, Nothing)
						End If
					Case "Bass"
						Dim sveq As String
						' Positive levels get an explicit "+" (e.g. "4" becomes "+4"); negative
						' values already carry "-" and 0 is sent as is.
						If CDbl(Value) > 0 Then
							sveq = "+" & Value
						Else
							sveq = Value
						End If
						SendCommand(NuvoCommandTypes.ZoneBass, Zone, sveq)
					Case "DND"
						If CBool(Value) = True Then
							SendCommand(NuvoCommandTypes.ZoneDND, Zone, 1)
						Else
							SendCommand(NuvoCommandTypes.ZoneDND, Zone, 0)
						End If
					Case "Input Source"
						Connect(CInt(Value), Zone - 1, AVFlags.AudioAndVideo)
						' When the changed zone is the party master, its new source is pushed to
						' the other zones as well.
						If CType(Zones(Zone - 1), NUVOZone).Master.Value = True Then
							UpdatePartyModeSources(Zone - 1, CInt(Value))
						End If
					Case "IR Mode"
						SendCommand(NuvoCommandTypes.ZoneSetNoIR, Zone, Value)
					Case "Lock"
						If CBool(Value) = True Then
							SendCommand(NuvoCommandTypes.ZoneLock, Zone, 1)
						Else
							SendCommand(NuvoCommandTypes.ZoneLock, Zone, 0)
						End If
					Case "Loudness"
						If CBool(Value) = True Then
							SendCommand(NuvoCommandTypes.ZoneLoudness, Zone, 1)
						Else
							SendCommand(NuvoCommandTypes.ZoneLoudness, Zone, 0)
						End If
					Case "Master"
						If CBool(Value) = True Then
							SendCommand(NuvoCommandTypes.ZoneMaster, Zone, 1)
							' Marks the zone as master locally and copies its current source and
							' volume to the other zones.
							SetupMasterZone(Zone - 1)
						Else
							SendCommand(NuvoCommandTypes.ZoneMaster, Zone, 0)
						End If
					Case "Max Volume"
						' UI volume runs 0 to 78 and the wire value is 78 minus it, so UI 60 is
						' sent as 18 and UI 78 as 0.
						SendCommand(NuvoCommandTypes.ZoneMaxVolume, Zone, 78 - CInt(Value))
					Case "Toggle Mute"
						SendCommand(NuvoCommandTypes.ZoneMuteToggle, Zone, Nothing)
					Case "Open Source"
						If CBool(Value) = True Then
							SendCommand(NuvoCommandTypes.ZoneSetOpenSourceControl, Zone, 1)
						Else
							SendCommand(NuvoCommandTypes.ZoneSetOpenSourceControl, Zone, 0)
						End If
					Case "Power"
						If CBool(Value) = True Then
							SendCommand(NuvoCommandTypes.ZoneOn, Zone, Nothing)
						Else
							SendCommand(NuvoCommandTypes.ZoneOff, Zone, Nothing)
						End If
					Case "Security Code"
						' The security code is system-wide, so the zone number is not passed.
						SendCommand(NuvoCommandTypes.SysChangeSecurityCode, Value, Nothing)
					Case "Secure Advanced Mode"
						If CBool(Value) = True Then
							SendCommand(NuvoCommandTypes.ZoneSetSecureAdvancedMenu, Zone, 1)
						Else
							SendCommand(NuvoCommandTypes.ZoneSetSecureAdvancedMenu, Zone, 0)
						End If
					Case "Secure Master Mode"
						If CBool(Value) = True Then
							SendCommand(NuvoCommandTypes.ZoneSetSecureMaster, Zone, 1)
						Else
							SendCommand(NuvoCommandTypes.ZoneSetSecureMaster, Zone, 0)
						End If
					Case "Source Group"
						SendCommand(NuvoCommandTypes.ZoneGroup, Zone, Value)
					Case "Treble"
						Dim trl As String
						If CDbl(Value) > 0 Then
							trl = "+" & Value
						Else
							trl = Value
						End If
						SendCommand(NuvoCommandTypes.ZoneTreble, Zone, trl)
					Case "Turn On Volume"
						SendCommand(NuvoCommandTypes.ZoneInitialVolume, Zone, 78 - CInt(Value))
					Case "VersionInfo"
						SendCommand(NuvoCommandTypes.SysVersion, Nothing, Nothing)
					Case "Volume"
						' Same 78 - x mapping as Max Volume; a master zone's UI value (not the
						' wire value) is then copied to the other zones.
						SendCommand(NuvoCommandTypes.ZoneVolume, Zone, 78 - CInt(Value))

						If CType(Me.Zones(Zone - 1), NUVOZone).Master.Value = True Then
							UpdatePartyModeVolume(Zone - 1, CInt(Value))
						End If
					Case "Volume Reset"
						If CBool(Value) = True Then
							SendCommand(NuvoCommandTypes.ZoneSetVolumeReset, Zone, 1)
						Else
							SendCommand(NuvoCommandTypes.ZoneSetVolumeReset, Zone, 0)
						End If
					Case Else
				End Select
				' Runs after every property, including names no case matches.
				NotifyConfigChanged(ConfigurationChangeEnum.ControllerSettings)
			End If
		End Sub

		''' <summary>
		''' The master flag is set with ChangedByEnum.Device, so ChangeProperty is not re-entered
		''' for it.
		''' </summary>
		Sub SetupMasterZone(ByVal zoneID As Integer)
			Dim z As NUVOZone
			z = CType(Zones(zoneID), NUVOZone)
			z.Master(ChangedByEnum.Device) = True
			UpdatePartyModeSources(zoneID, z.Source.Value)
			UpdatePartyModeVolume(zoneID, z.Volume.Value)
		End Sub

		''' <summary>
		''' Clears Master on every zone except zoneID and gives the source to those that are powered
		''' and not in DND; zones that are off or in DND keep their source.
		''' </summary>
		Sub UpdatePartyModeSources(ByVal zoneID As Integer, ByVal sourceID As Integer)
			For i As Integer = 0 To Me.NumberOfZones.Value - 1
				If i <> zoneID Then
					Dim z As NUVOZone = CType(Zones(i), NUVOZone)
					z.Master(ChangedByEnum.Device) = False
					If (z.Power.Value = True) And (z.DND.Value = False) Then
						z.Source(ChangedByEnum.Device) = sourceID
					End If
					z = Nothing
				End If
			Next
		End Sub


		''' <summary>
		''' Unlike the source update, this leaves the Master flags alone and only copies the volume
		''' to powered zones not in DND.
		''' </summary>
		Sub UpdatePartyModeVolume(ByVal zoneID As Integer, ByVal volume As Integer)
			For i As Integer = 0 To Me.NumberOfZones.Value - 1
				If i <> zoneID Then
					Dim z As NUVOZone = CType(Zones(i), NUVOZone)
					If (z.Power.Value = True) And (z.DND.Value = False) Then
						z.Volume(ChangedByEnum.Device) = volume
					End If
					z = Nothing
				End If
			Next
		End Sub

		''' <summary>
		''' The command text from Ncmd is ASCII-encoded and queued; nothing is written to the port
		''' here, and the whole byte array becomes one queue element.
		''' </summary>
		Friend Sub SendCommand(ByVal type As NuvoCommandTypes, ByVal p1 As Object, ByVal p2 As Object)
			Dim sbytes() As Byte = System.Text.Encoding.ASCII.GetBytes(Ncmd.BuildCommand(type, p1, p2))
			EnqueueMessage(New QueueElement(sbytes, sbytes.Length, True))
		End Sub

		' Queue to hold messages to send
		Public Sub EnqueueMessage(ByVal elem As QueueElement)
			' Enqueues under the queue's SyncRoot so additions are serialized with any other code
			' that locks the same object.
			SyncLock SendMessageQueue.SyncRoot
				SendMessageQueue.Enqueue(elem)
			End SyncLock
		End Sub

		Sub TimeStampZone(ByVal zone As Integer)
			Zones(zone).LastCommandSent = Now()
		End Sub

		''' <summary>
		''' Sources are plain AVSource objects, unlike zones, which get the NUVO-specific type.
		''' </summary>
		Public Overrides Function CreateSource(ByVal Parent As BaseDevice) As AVSource
			Return New AVSource(Parent)
		End Function

		Public Overrides Function CreateZone(ByVal Parent As BaseDevice) As AVZone
			' Returning NUVOZone is required by the many CType(..., NUVOZone) casts in this class,
			' which would fail on any other zone type.
			Return New NUVOZone(Parent)
		End Function

		Public Overrides Sub MakeConnection(ByVal source As Integer, ByVal zone As Integer, ByVal flags As AVFlags)
			' Both indexes arrive 0-based and are sent 1-based; source 0 to zone 2 is sent as
			' source 1, zone 3.
			SendCommand(NuvoCommandTypes.ZoneChangeSource, zone + 1, source + 1)
		End Sub

		Public Overrides Sub RefreshZoneInformation(ByVal zone As Integer)
			' Three queries per zone; their replies come back as "#Z" messages and update the zone
			' through ProcessZoneSetting.
			SendCommand(NuvoCommandTypes.ZoneStatus, zone + 1, Nothing)
			SendCommand(NuvoCommandTypes.ZoneSettings, zone + 1, Nothing)
			SendCommand(NuvoCommandTypes.ZoneAuxSettings, zone + 1, Nothing)
		End Sub

		Public Overrides Sub SetSourceInputGain(ByVal SourceID As Integer, ByVal gain As Integer)
			SendCommand(NuvoCommandTypes.SourceSetInputGain, SourceID + 1, gain)
		End Sub
#End Region


		''' <summary>
		''' Frames the incoming byte stream. The Static buffer and length survive between calls, so
		''' one message can span many calls.
		''' </summary>
		Public Overrides Sub ProcessRxByte(ByVal RxByte As Byte)
			Static InBuffer(100) As Byte
			Static MessageLength As Integer = 0

			Try
				Select Case RxByte
					Case StartOfMessage
						' A "#" always starts a fresh message, dropping any partial one, and is
						' kept as the first byte.
						MessageLength = 0
						InBuffer(MessageLength) = RxByte
						MessageLength += 1
					Case EndOfMessage
						SyncLock Me.ReceiveMessageQueue.SyncRoot
							' The carriage return itself is not stored; the bytes collected since
							' the last "#" are queued for ProcessRxMessage.
							Me.ReceiveMessageQueue.Enqueue(New QueueElement(InBuffer, MessageLength, False))
						End SyncLock
					Case Else
						' Bytes arriving before any "#" has been seen are discarded; a message
						' longer than the 101-byte buffer throws, and the exception is caught and
						' logged below.
						If Not (MessageLength = 0) Then
							InBuffer(MessageLength) = RxByte
							MessageLength += 1
						End If
				End Select
			Catch ex As Exception
				Globals.Log(ex.Message)
			End Try
		End Sub


		Private Const StartOfMessage As Integer = 35 ' "#"
		Private Const EndOfMessage As Integer = 13
		''' <summary>
		''' Routes a framed reply by its text. Exact "#OK" and "#ALLOFF" replies are ignored, and
		''' everything else is dispatched by its first two characters.
		''' </summary>
		Public Overrides Sub ProcessRxMessage(ByVal Message() As Byte, ByVal MessageSize As Integer, ByVal ID As Integer)
			Try
				Dim str As String = System.Text.ASCIIEncoding.ASCII.GetString(Message, 0, MessageSize)

				Select Case str
					Case "#OK"
					Case "#ALLOFF"

					Case Else
						Select Case str.Substring(0, 2)
							Case "#M" ' # = cmResponseChar und M = Response from a main function
								' Only replies starting "#MPU" are taken as the version string,
								' and the whole reply is stored.
								If str.StartsWith("#MPU") = True Then
									Me.Version(ChangedByEnum.Device) = str
								End If

							Case "#Z" ' # = cmResponseChar und Z = Response from a zone function
								ProcessZoneSetting(str)

							Case "#S" ' # = cmResponseChar und S = Response from a source function
								' Characters 3 to 5 name the source reply type, for example
								' "#S2NAME..." gives "NAM", and the single source digit sits at
								' index 2.
								Select Case str.Substring(3, 3)
									Case "NAM"
										ParseSourceName(str)
									Case "STR"
										If str.Substring(3).StartsWith("STR+") Then
											' The "STR+" form has one more character before the
											' text, hence offset 7 rather than 6; surrounding
											' double quotes are trimmed.
											ProcessDisplayStringMessage(CInt(str.Substring(2, 1)), str.Substring(7).Trim(Chr(34)))
										Else
											ProcessDisplayStringMessage(CInt(str.Substring(2, 1)), str.Substring(6).Trim(Chr(34)))
										End If
									Case "ING"
										' The gain is read from the two characters at index 9, and
										' the source digit at index 2 is turned into a 0-based
										' index.
										CType(Sources(CInt(str.Substring(2, 1)) - 1), AVSource).InputGain.Value = CInt(str.Substring(9, 2))
									Case Else
										' Any other source reply is treated as a keypad press, and
										' only the part before the first comma is parsed.
										Dim words() As String = str.Split(CChar(","))
										If words.Length > 0 Then
											ParseKeypadPress(words(0))
										End If
								End Select
						End Select
				End Select
			Catch ex As Exception
				Globals.Log("Exception in ProcessRxMessage: " & ex.ToString)
			End Try
		End Sub

		Public Sub ProcessDisplayStringMessage(ByVal source As Integer, ByVal message As String)
			' Display text is kept only for sources marked as tuners; the cast to AVSource_Tuner
			' relies on that flag.
			If CType(Me.Sources(source - 1), AVSource).IsTunerDevice = True Then
				CType(Me.Sources(source - 1), AVSource_Tuner).StationChannelInfo.Value = message
			End If
		End Sub


		Public Sub ParseKeypadPress(ByVal message As String)
			' The array index of each name is cast to AVKeypadButtons, so this order must match
			' the enum's order. Matching is by prefix and the first hit wins.
			Static _Keypad_Commands() As String = New String() _
				{"SETUP", "FRWD", "FFWD", "PLUS", "MINUS", _
				 "SOURCE", "POWER", "STOP", "PAUSE", "FAV1", _
				 "FAV2", "PLAY", "VOLUP", "VOLDN", "ZERO", "ONE", _
				 "TWO", "THREE", "FOUR", "FIVE", "SIX", _
				 "SEVEN", "EIGHT", "NINE", "HZERO", "HONE", _
				 "HTWO", "HTHREE", "HFOUR", "HFIVE", "HSIX", _
				 "HSEVEN", "HEIGHT", "HNINE", "RWD", "FFWD", _
				 "FWD", "+TEN", "ENT", "CONT", "SHUF", _
				 "GRP", "DISC", "MENU", "MUTE"}
			' Layout read here: source digit at index 2, two-digit zone at index 4, and key name
			' from index 6; both numbers are turned into 0-based indexes.
			If message.Length > 7 Then
				Dim s As String = message.Substring(6, message.Length - 6)
				For i As Integer = 0 To _Keypad_Commands.Length - 1
					If s.StartsWith(_Keypad_Commands(i)) Then
						ProcessKeypadEvent(CInt(message.Substring(4, 2)) - 1, CInt(message.Substring(2, 1)) - 1, CType(i, Remote.AVKeypadButtons))
						Exit For
					End If
				Next
			End If
		End Sub

		Public Sub ParseSourceName(ByVal message As String)
			Dim src As Integer
			src = CInt(message.Substring(2, 1)) - 1
			' Example: in "#S2NAME" followed by a quoted name, the name starts at index 7 and its
			' quotes are trimmed; replies of 9 characters or fewer leave the name unchanged.
			If message.Length > 9 Then
				Dim s = message.Substring(7)
				Sources(src).DisplayName.Value = s.Trim(Chr(34))
			End If
		End Sub

		Public Sub ProcessZoneSetting(ByVal message As String)
			Try
				' Parses a comma-separated zone reply such as "#Z03PWRON,SRC2,...". The two-digit
				' zone at index 2 becomes a 0-based index (03 gives 2), and the first four
				' characters are removed before splitting.
				If message.CompareTo("#ZoneInactive") <> 0 Then
					Dim words() As String
					Dim zone As Integer
					zone = CInt(message.Substring(2, 2)) - 1

					words = message.Remove(0, 4).Split(CChar(","))
					For Each w As String In words
						' A word starting with "G" carries the source group number; other words
						' shorter than 4 characters are skipped.
						If w.StartsWith("G") Then
							CType(Zones(zone), NUVOZone).SourceGroup(ChangedByEnum.Device) = CInt(w.Substring(1))
						ElseIf w.Length > 3 Then
							Dim s1 As String
							s1 = w.Substring(0, 3)
							Select Case s1
								Case "ABL"
									CType(Zones(zone), NUVOZone).AutoBlank.Value = (CInt(w.Substring(6, 1)) = 1)
								Case "BAL"
									Select Case w.Substring(3, 1)
										Case "C"
											Zones(zone).Balance(ChangedByEnum.Device) = 0
										Case "R"
											' The balance magnitude is read from index 5 on and
											' negated for the left side, so left and right map to
											' negative and positive as in ChangeProperty.
											Zones(zone).Balance(ChangedByEnum.Device) = CInt(w.Substring(5))
										Case "L"
											Zones(zone).Balance(ChangedByEnum.Device) = -CInt(w.Substring(5))
									End Select
								Case "BAS"
									Zones(zone).Bass(ChangedByEnum.Device) = CInt(w.Substring(4))
								Case "INI"
									' Turn-on and maximum volume use the same 78 - x inversion as
									' ChangeProperty, so wire 18 is stored as 60.
									CType(Zones(zone), NUVOZone).TurnOnVolume(ChangedByEnum.Device) = 78 - CInt(w.Substring(7))
								Case "LCO"
									CType(Zones(zone), NUVOZone).Loudness(ChangedByEnum.Device) = (CInt(w.Substring(5, 1)) = 1)
								Case "MAX"
									CType(Zones(zone), NUVOZone).MaxVolume(ChangedByEnum.Device) = 78 - CInt(w.Substring(7))
								Case "NAM"
									If w.Length > 10 Then
										' The name is taken from the whole message after index 8
										' rather than from the split word, so a name containing
										' commas stays whole.
										w = message.Substring(8)
										Zones(zone).DisplayName.Value = w.Trim(Chr(34))
									End If
								Case "NOI"
									CType(Zones(zone), NUVOZone).NoIR(ChangedByEnum.Device) = CInt(w.Substring(4))
								Case "OPN"
									CType(Zones(zone), NUVOZone).OpenSourceControl(ChangedByEnum.Device) = (CInt(w.Substring(6, 1)) = 1)
								Case "PWR"
									If w.StartsWith("PWRON") Then
										Zones(zone).Power(ChangedByEnum.Device) = True
									Else
										Zones(zone).Power(ChangedByEnum.Device) = False
									End If
								Case "SLA"
								Case "SMA"
									CType(Zones(zone), NUVOZone).SecureMasterMode(ChangedByEnum.Device) = (CInt(w.Substring(5, 1)) = 1)
								Case "SME"
									CType(Zones(zone), NUVOZone).SecureAdvancedMenu(ChangedByEnum.Device) = (CInt(w.Substring(5, 1)) = 1)
								Case "SRC"
									' "SRC2" is stored as source index 1.
									Zones(zone).Source(ChangedByEnum.Device) = CInt(w.Substring(3, 1)) - 1
								Case "TRE"
									Zones(zone).Treble(ChangedByEnum.Device) = CInt(w.Substring(4))
								Case "VOL"
									' VOLRST carries the reset flag, and VOLMT and VOLXM are
									' ignored; plain volume is read from two digits at index 4 and
									' inverted, so "VOL40" gives 38.
									If w.StartsWith("VOLRST") Then
										CType(Zones(zone), NUVOZone).VolumeReset(ChangedByEnum.Device) = (CInt(w.Substring(6, 1)) = 1)
									ElseIf w.StartsWith("VOLMT") Then
									ElseIf w.StartsWith("VOLXM") Then
									Else
										Zones(zone).Volume(ChangedByEnum.Device) = 78 - CInt(w.Substring(4, 2))
									End If
								Case Else
									Globals.Log("ProcessZoneSetting: No case for " & w)
							End Select
						End If
					Next
				End If
			Catch ex As Exception
				Globals.Log("ProcessZoneSetting: Exception for " & message)
			End Try
		End Sub

		''' <summary>
		''' Transport and number keys are sent to the zone's current source (stored 0-based, sent
		''' 1-based), while volume and source stepping address the zone itself.
		''' </summary>
		Public Overrides Sub SendKeypadMessage(ByVal zone As Integer, ByVal key As Remote.AVKeypadButtons)
			Dim src = Zones(zone).Source.Value + 1
			Select Case key
				Case AVKeypadButtons.KP_Disc
					SendCommand(NuvoCommandTypes.KeypadDisc, src, Nothing)
				Case AVKeypadButtons.KP_Eight
					SendCommand(NuvoCommandTypes.KeypadEight, src, Nothing)
				Case AVKeypadButtons.KP_Enter
					SendCommand(NuvoCommandTypes.KeypadEnter, src, Nothing)
				Case AVKeypadButtons.KP_Five
					SendCommand(NuvoCommandTypes.KeypadFive, src, Nothing)
				Case AVKeypadButtons.KP_Forward
					SendCommand(NuvoCommandTypes.KeypadForward, src, Nothing)
				Case AVKeypadButtons.KP_Four
					SendCommand(NuvoCommandTypes.KeypadFour, src, Nothing)
				Case AVKeypadButtons.KP_Group
					SendCommand(NuvoCommandTypes.KeypadGroup, src, Nothing)
				Case AVKeypadButtons.KP_Mute
					' Mute and power act through the zone's own properties rather than sending a
					' keypad command here.
					Zones(zone).MuteToggle.Invoke(ChangedByEnum.Device)
				Case AVKeypadButtons.KP_Next
					SendCommand(NuvoCommandTypes.KeypadNext, src, Nothing)
				Case AVKeypadButtons.KP_Nine
					SendCommand(NuvoCommandTypes.KeypadNine, src, Nothing)
				Case AVKeypadButtons.KP_One
					SendCommand(NuvoCommandTypes.KeypadOne, src, Nothing)
				Case AVKeypadButtons.KP_Pause
					SendCommand(NuvoCommandTypes.KeypadPause, src, Nothing)
				Case AVKeypadButtons.KP_Play
					SendCommand(NuvoCommandTypes.KeypadPlay, src, Nothing)
				Case AVKeypadButtons.KP_PlusTen
					SendCommand(NuvoCommandTypes.KeypadPlus10, src, Nothing)
				Case AVKeypadButtons.KP_PowerOnOff
					' Power is flipped through Value, without a ChangedByEnum argument.
					Zones(zone).Power.Value = Not (Zones(zone).Power.Value)
				Case AVKeypadButtons.KP_Previous
					SendCommand(NuvoCommandTypes.KeypadPrevious, src, Nothing)
				Case AVKeypadButtons.KP_Repeat
					SendCommand(NuvoCommandTypes.KeypadCont, src, Nothing)
				Case AVKeypadButtons.KP_Rewind
					SendCommand(NuvoCommandTypes.KeypadRewind, src, Nothing)
				Case AVKeypadButtons.KP_Seven
					SendCommand(NuvoCommandTypes.KeypadSeven, src, Nothing)
				Case AVKeypadButtons.KP_Shuffle
					SendCommand(NuvoCommandTypes.KeypadShuffle, src, Nothing)
				Case AVKeypadButtons.KP_Six
					SendCommand(NuvoCommandTypes.KeypadSix, src, Nothing)
				Case AVKeypadButtons.KP_SourceStep
					SendCommand(NuvoCommandTypes.ZoneCycleSource, zone + 1, Nothing)
				Case AVKeypadButtons.KP_Stop
					SendCommand(NuvoCommandTypes.KeypadStop, src, Nothing)
				Case AVKeypadButtons.KP_Three
					SendCommand(NuvoCommandTypes.KeypadThree, src, Nothing)
				Case AVKeypadButtons.KP_Two
					SendCommand(NuvoCommandTypes.KeypadTwo, src, Nothing)
				Case AVKeypadButtons.KP_VolDown
					SendCommand(NuvoCommandTypes.ZoneDecrementVolume, zone + 1, Nothing)
				Case AVKeypadButtons.KP_VolUp
					SendCommand(NuvoCommandTypes.ZoneIncrementVolume, zone + 1, Nothing)
				Case AVKeypadButtons.KP_Zero
					SendCommand(NuvoCommandTypes.KeypadZero, src, Nothing)
				Case AVKeypadButtons.KP_Shift_Eight
					SendCommand(NuvoCommandTypes.KeypadHotEight, src, Nothing)
				Case AVKeypadButtons.KP_Shift_Five
					SendCommand(NuvoCommandTypes.KeypadHotFive, src, Nothing)
				Case AVKeypadButtons.KP_Shift_Four
					SendCommand(NuvoCommandTypes.KeypadHotFour, src, Nothing)
				Case AVKeypadButtons.KP_Shift_Nine
					SendCommand(NuvoCommandTypes.KeypadHotNine, src, Nothing)
				Case AVKeypadButtons.KP_Shift_One
					SendCommand(NuvoCommandTypes.KeypadHotOne, src, Nothing)
				Case AVKeypadButtons.KP_Shift_Seven
					SendCommand(NuvoCommandTypes.KeypadHotSeven, src, Nothing)
				Case AVKeypadButtons.KP_Shift_Six
					SendCommand(NuvoCommandTypes.KeypadHotSix, src, Nothing)
				Case AVKeypadButtons.KP_Shift_Three
					SendCommand(NuvoCommandTypes.KeypadHotThree, src, Nothing)
				Case AVKeypadButtons.KP_Shift_Two
					SendCommand(NuvoCommandTypes.KeypadHotTwo, src, Nothing)
				Case AVKeypadButtons.KP_Shift_Zero
					SendCommand(NuvoCommandTypes.KeypadHotZero, src, Nothing)
				Case Else
			End Select
		End Sub

		Public Overrides Sub DisplayKeypadMessage(ByVal source As Integer, ByVal Message As String, ByVal DisplayLineNumber As Integer)
			' The text is upper-cased and sent to the 1-based source; the display line number does
			' not affect the command.
			SendCommand(NuvoCommandTypes.KeypadDispayStringPerm, source + 1, Message.ToUpper)
		End Sub

		Public Overrides Sub ProcessKeypadEvent(ByVal zone As Integer, ByVal source As Integer, ByVal Key As Remote.AVKeypadButtons)
			' Only passes the event to the base class, which handles what the parsed key press
			' does.
			MyBase.ProcessKeypadEvent(zone, source, Key)
		End Sub

		''' <summary>
		''' Only digits 0 to 9 send a keypad command to the zone's current source; any other value
		''' is ignored.
		''' </summary>
		Public Overrides Sub SendKeypadDigit(ByVal zone As Integer, ByVal digit As Integer)
			Dim src = Zones(zone).Source.Value + 1
			Select Case digit
				Case 1
					SendCommand(NuvoCommandTypes.KeypadOne, src, Nothing)
				Case 2
					SendCommand(NuvoCommandTypes.KeypadTwo, src, Nothing)
				Case 3
					SendCommand(NuvoCommandTypes.KeypadThree, src, Nothing)
				Case 4
					SendCommand(NuvoCommandTypes.KeypadFour, src, Nothing)
				Case 5
					SendCommand(NuvoCommandTypes.KeypadFive, src, Nothing)
				Case 6
					SendCommand(NuvoCommandTypes.KeypadSix, src, Nothing)
				Case 7
					SendCommand(NuvoCommandTypes.KeypadSeven, src, Nothing)
				Case 8
					SendCommand(NuvoCommandTypes.KeypadEight, src, Nothing)
				Case 9
					SendCommand(NuvoCommandTypes.KeypadNine, src, Nothing)
				Case 0
					SendCommand(NuvoCommandTypes.KeypadZero, src, Nothing)
				Case Else
			End Select
		End Sub
	End Class
End Namespace
