' Drives a tuner over RS232 using framed packets. SendCommand builds each request and queues it on
' the base class. The base class uses IsStartOfMessage, IsEndOfMessage and MaxMessageSize to
' assemble replies and hands each one to ProcessRxMessage. ProcessRxMessage turns reply data into
' the shared station, band, power and version properties. Some replies send further requests: a
' CurrentStationInfo reply asks for the tuner preset, and that reply asks for the preset's
' details, which go to the global radio database. Init must run before TunerStep, because Init
' creates the timer that TunerStep uses.
Imports System.Timers
Imports System.Text
Imports Devices.BaseObjects
Imports Remote
Imports RadioLibrary.Radio

Namespace AVMatrixSwitch
Public Class AVSource_Arcam_T32
	Inherits AVSource_Tuner_RS232

	''' <summary>
	''' These are filled from RequestSoftwareVersion replies, chosen by the first data byte: F0 sets
	''' the RS232 version, F1 the software version and F3 the DAB version.
	''' </summary>
	Public TunerSoftwareVersion As PropertyString = New PropertyString(Me, "Tuner Software Version", "", ReadWritePropertyEnum.ReadWriteProperty)
	Public TunerRS232Version As PropertyString = New PropertyString(Me, "Tuner RS232 Version", "", ReadWritePropertyEnum.ReadWriteProperty)
	Public TunerDABVersion As PropertyString = New PropertyString(Me, "Tuner DAB Version", "", ReadWritePropertyEnum.ReadWriteProperty)

	Private Const PACKET_HEADER_BYTE As Byte = &H21	'Should always be '!' [0x21]
	Private Const ZONE_BYTE As Byte = &H1
	Private Const PACKET_FOOTER_BYTE As Byte = &HD	'Should always be CR [0x0D] Carriage Return 

	''' <summary>
	''' A request is header, zone, command, data length, data bytes and footer. Its size is 5 plus
	''' the data count, with the length at offset 3 and the first data byte at offset 4.
	''' </summary>
	Private Const REQ_PACKET_SIZE_NO_DATA As Integer = 5
	Private Const REQ_PACKET_DATA_LENGTH_OFFSET As Integer = 3
	Private Const REQ_PACKET_DATA_OFFSET As Integer = 4

	''' <summary>
	''' A reply has one extra byte, an answer code at offset 3. This moves the length to offset 4
	''' and the data to offset 5. The maximum of 261 is 6 plus the largest length byte, 255.
	''' </summary>
	Private Const RSP_PACKET_SIZE_NO_DATA As Integer = 6
	Private Const RSP_PACKET_DATA_LENGTH_OFFSET As Integer = 4
	Private Const RSP_PACKET_DATA_OFFSET As Integer = 5
	Private Const RSP_MAX_PACKET_SIZE As Integer = 261

	Private Const REQ_CURRENT_BAND As Byte = &HF3
	Private Const REQ_STATE As Byte = &HF0

	Private Const MAX_TUNE_TIMEOUT_IN_MS As Integer = 2000
	''' <summary>
	''' This is a one-shot timer created in Init. About 2000 ms after the last DAB or Sirius step,
	''' it fires once and sends a follow-up remote code.
	''' </summary>
	Private TuningTimeoutTimer As Timers.Timer

	Public Sub New(ByVal Parent As BaseObject)
		MyBase.New(Parent, "Arcam T32", "Arcam T32" & AVSource.InstanceCount)

		TunerTypesConfigured = MediaItemTypeEnum.AM Or MediaItemTypeEnum.FM
		TunerControls = CType(25007, TunerCapabilitiesEnum)
		BaudRate.Value = 38400

	End Sub

	''' <summary>
	''' The Initialized guard stops the timer and its handler from being created twice. Power is set
	''' locally without sending anything. The band is cleared to 0 until the SelectBand reply sets
	''' the real band through ProcessRxMessage.
	''' </summary>
	Public Overrides Sub Init()
		If Not Me.Initialized Then
			MyBase.Init()

			TuningTimeoutTimer = New Timers.Timer(MAX_TUNE_TIMEOUT_IN_MS)
			TuningTimeoutTimer.AutoReset = False
			AddHandler TuningTimeoutTimer.Elapsed, AddressOf TuningTimeoutHandler

			TunerTypesConfigured = MediaItemTypeEnum.AM Or MediaItemTypeEnum.FM

			'Set the current state of the tuner
			Me.Power.Value = True

			SendCommand(ArcamT32CommandsEnum.RequestSoftwareVersion, 1, REQ_STATE)
			SendCommand(ArcamT32CommandsEnum.RequestSoftwareVersion, 1, &HF1)

			SendCommand(ArcamT32CommandsEnum.RequestSoftwareVersion, 1, REQ_CURRENT_BAND)
			StationBand(ChangedByEnum.Device) = 0
			SendCommand(ArcamT32CommandsEnum.SelectBand, 1, REQ_CURRENT_BAND)
		End If
	End Sub

	''' <summary>
	''' Callers pass 0 to 2 data bytes, and the Select writes the footer right after the last one.
	''' Example: one parameter p1 gives 21 01 cmd 01 p1 0D, and the queue element is told the packet
	''' is 5 + 1 = 6 bytes long.
	''' </summary>
	Friend Sub SendCommand(ByVal cmd As ArcamT32CommandsEnum, ByVal paramCount As Integer, _
		ByVal p1 As Byte, Optional ByVal p2 As Byte = 0)

		Dim message(REQ_PACKET_SIZE_NO_DATA + paramCount) As Byte 'size(bytes) = number of parameters + 5 bytes (header, zone, command, size and footer)
		message(0) = PACKET_HEADER_BYTE '-- Send format first byte
		message(1) = ZONE_BYTE '-- 02=amp zone 2
		message(2) = cmd
		message(REQ_PACKET_DATA_LENGTH_OFFSET) = paramCount

		Select Case paramCount
			Case 0
				message(4) = PACKET_FOOTER_BYTE
			Case 1
				message(4) = p1
				message(5) = PACKET_FOOTER_BYTE
			Case 2
				message(4) = p1
				message(5) = p2
				message(6) = PACKET_FOOTER_BYTE
		End Select

		EnqueueMessage(New QueueElement(message, REQ_PACKET_SIZE_NO_DATA + paramCount, True))

	End Sub

	''' <summary>
	''' A CR ends a reply only when the byte count so far equals 6 plus the length byte at offset 4,
	''' so CR bytes inside the data are not taken as the footer. With a length of 2, the reply ends
	''' at 8 bytes.
	''' </summary>
	Public Overrides Function IsEndOfMessage(ByVal RxByte As Byte, ByVal Message() As Byte, ByVal Size As Byte) As Boolean
		If RxByte = PACKET_FOOTER_BYTE Then
			If Size > RSP_PACKET_DATA_LENGTH_OFFSET Then
				Dim MessageLength As Byte = Message(RSP_PACKET_DATA_LENGTH_OFFSET)

				If Size = RSP_PACKET_SIZE_NO_DATA + MessageLength Then
					Return True
				End If
			End If
		End If
		Return False
	End Function

	Public Overrides Function IsStartOfMessage(ByVal RxByte As Byte) As Boolean
		If RxByte = PACKET_HEADER_BYTE Then
			Return True
		End If
		Return False
	End Function

	Public Overrides Function MaxMessageSize() As Integer
		Return RSP_MAX_PACKET_SIZE
	End Function

	''' <summary>
	''' Only replies whose answer code at offset 3 is zero are handled; all others are dropped. The
	''' command byte at offset 2 picks the case. Any exception, for example a length byte that
	''' reaches past the buffer, is caught and logged with the command name.
	''' </summary>
	Public Overrides Sub ProcessRxMessage(ByVal Message() As Byte, ByVal size As Integer, ByVal ID As Integer)
		Dim Command As ArcamT32CommandsEnum
		Try
			If Message(3) = 0 Then
				Command = Message(2)
				Select Case Command
					Case ArcamT32CommandsEnum.RadioData
					Case ArcamT32CommandsEnum.Power
						' A data byte of 0 means off, and any other value means on.
						If Message(5) = 0 Then
							Me.Power(ChangedByEnum.Device) = False
						Else
							Me.Power(ChangedByEnum.Device) = True
						End If
					Case ArcamT32CommandsEnum.EnableRDS
					Case ArcamT32CommandsEnum.MonoStereo
					Case ArcamT32CommandsEnum.RDSPresent
					Case ArcamT32CommandsEnum.EnableStereoOrMono
						' A data byte of 0 sets MonoOrStereo to 1, and any other value sets it to
						' 0. SetTunerMode sends 1 for mono.
						If Message(5) = 0 Then
							Me.MonoOrStereo(ChangedByEnum.Device) = 1
						Else
							Me.MonoOrStereo(ChangedByEnum.Device) = 0
						End If
					' Offset 5 holds the preset number and offset 6 the source type. Types 0 (AM)
					' and 1 (FM) are followed by two frequency bytes. Other types are followed by
					' text that is the length minus 2 bytes long, the 2 being the preset and type
					' bytes. The preset is always put in bank 1.
					Case ArcamT32CommandsEnum.GetPresetInfo
						If Not ApplicationGlobals.Globals.glbRadioDB Is Nothing Then
							Dim Station As RadioStation = New RadioStation
							Select Case Message(6)
								Case 0
									Station.RadioType = MediaItemTypeEnum.AM
									Station.Setting = GetStationFrequency(MediaItemTypeEnum.AM, Message(7), Message(8))
									Station.Description = Station.Setting & "AM"
								Case 1
									Station.RadioType = MediaItemTypeEnum.FM
									Station.Setting = GetStationFrequency(MediaItemTypeEnum.FM, Message(7), Message(8))
									Station.Description = Station.Setting & "FM"
								Case 2
									Station.RadioType = MediaItemTypeEnum.FM
									Station.Description = System.Text.Encoding.ASCII.GetString(Message, 7, Message(4) - 2)
								Case 3
									Station.RadioType = MediaItemTypeEnum.DAB
									Station.Description = System.Text.Encoding.ASCII.GetString(Message, 7, Message(4) - 2)
								Case 4
									Station.RadioType = MediaItemTypeEnum.Sirius
									Station.Description = System.Text.Encoding.ASCII.GetString(Message, 7, Message(4) - 2)
							End Select
							Station.PresetBankID = 1
							Station.PresetID = Message(5)
							StationPresetBankID.Value = Station.PresetBankID
							StationPresetID.Value = Station.PresetID
							ApplicationGlobals.Globals.glbRadioDB.NotifyTunerPreset(Station)
						End If
					Case ArcamT32CommandsEnum.StationAutostore
						'Message(5) = Preset (Hex)
					Case ArcamT32CommandsEnum.RequestFMGenre, ArcamT32CommandsEnum.RequestCategoryInfo
						' Text fields copy as many ASCII characters as the length byte gives,
						' starting at offset 5.
						StationCategory.Value = Encoding.ASCII.GetString(Message, REQ_PACKET_DATA_OFFSET + 1, Message(RSP_PACKET_DATA_LENGTH_OFFSET))
					Case ArcamT32CommandsEnum.RDSText
						'Text message 
					Case ArcamT32CommandsEnum.RequestRDSInfo
						StationTitle.Value = Encoding.ASCII.GetString(Message, REQ_PACKET_DATA_OFFSET + 1, Message(RSP_PACKET_DATA_LENGTH_OFFSET))
					Case ArcamT32CommandsEnum.RDSTime
					Case ArcamT32CommandsEnum.RequestStationInfo
						StationChannelInfo.Value = Encoding.ASCII.GetString(Message, REQ_PACKET_DATA_OFFSET + 1, Message(RSP_PACKET_DATA_LENGTH_OFFSET))
					Case ArcamT32CommandsEnum.RequestSoftwareVersion
						Select Case Message(5)
							Case &HF0
								TunerRS232Version.Value = String.Format("{0}.{1}", Message(6), Message(6))
							Case &HF1
								TunerSoftwareVersion.Value = String.Format("{0}.{1}", Message(6), Message(6))
							Case &HF3
								TunerDABVersion.Value = String.Format("{0}.{1}", Message(6), Message(6))
						End Select
					Case ArcamT32CommandsEnum.RequestMusicInfo
						StationDescription.Value = System.Text.Encoding.ASCII.GetString(Message, REQ_PACKET_DATA_OFFSET + 1, Message(RSP_PACKET_DATA_LENGTH_OFFSET))
					Case ArcamT32CommandsEnum.TestMode
					Case ArcamT32CommandsEnum.RequestTunerPreset 'FE 03 24 01 F3 - 01 = byte containing status.  




						' The first reply data byte is sent back as the preset number of a
						' GetPresetInfo request, whose reply is handled above.
						SendCommand(ArcamT32CommandsEnum.GetPresetInfo, 1, Message(REQ_PACKET_DATA_OFFSET + 1))
					Case ArcamT32CommandsEnum.PresetDefined
						'Arcam T32 Documentation indicates that there is no PresetDefined here 
					Case ArcamT32CommandsEnum.NoSpanBand
					Case ArcamT32CommandsEnum.SelectBand

						' Codes 0 FM, 1 AM, 2 DAB and 3 Sirius match the codes SetTunerBand sends.
						' Any other code leaves NewBand at 0, so the band and presets stay
						' unchanged.
						Dim NewBand As MediaItemTypeEnum = 0
						Select Case (Message(REQ_PACKET_DATA_OFFSET + 1))
							Case 0 : NewBand = MediaItemTypeEnum.FM
							Case 1 : NewBand = MediaItemTypeEnum.AM
							Case 2 : NewBand = MediaItemTypeEnum.DAB
							Case 3 : NewBand = MediaItemTypeEnum.Sirius
						End Select
						If NewBand <> 0 Then
							StationPresetBankID.Value = 0
							StationPresetID.Value = 0
							StationBand(ChangedByEnum.Device) = NewBand
						End If
					Case ArcamT32CommandsEnum.Tune

					Case ArcamT32CommandsEnum.CurrentStationInfo
						' The presets are cleared here, and the RequestTunerPreset sent at the end
						' leads, through the GetPresetInfo chain, to them being set again.
						StationPresetBankID.Value = 0
						StationPresetID.Value = 0

						If StationBand.Value = MediaItemTypeEnum.AM Or StationBand.Value = MediaItemTypeEnum.FM Then
							' Only AM and FM frequencies are decoded. If the database has no
							' match, the description is the band name plus the frequency, for
							' example FM98.05.
							StationSetting(ChangedByEnum.Device) = GetStationFrequency(StationBand.Value, Message(REQ_PACKET_DATA_OFFSET + 1), Message(REQ_PACKET_DATA_OFFSET + 2))
							Dim CurrentStation As RadioStation = LookupStationInfo(StationBand.Value, StationSetting.Value)
							If Not CurrentStation Is Nothing Then
								StationDescription(ChangedByEnum.Device) = CurrentStation.Description
								StationCategory.Value = CurrentStation.Category
							Else
								StationDescription(ChangedByEnum.Device) = System.Enum.GetName(GetType(MediaItemTypeEnum), StationBand.Value) & StationSetting.Value
							End If
						End If

						SendCommand(ArcamT32CommandsEnum.RequestTunerPreset, 1, REQ_STATE, 0)
				End Select
			End If

		Catch ex As Exception
			ApplicationGlobals.Globals.Log("Exception in ProcessRxMessage: Command: " & System.Enum.GetName(Command.GetType, Command))
		End Try
	End Sub

	''' <summary>
	''' Returns Nothing when there is no global radio database. Otherwise it returns whatever
	''' GetStationBySetting gives for the band and frequency text.
	''' </summary>
	Private Function LookupStationInfo(ByVal Band As MediaItemTypeEnum, ByVal Frequency As String) As RadioStation
		If Not ApplicationGlobals.Globals.glbRadioDB Is Nothing Then
			Dim RadioStation2 As RadioStation = ApplicationGlobals.Globals.glbRadioDB.GetStationBySetting(Band, Frequency)
			Return RadioStation2
		End If
		Return Nothing
	End Function

	''' <summary>
	''' AM bytes hold four packed decimal digits, one per nibble, so 0x15 and 0x30 give 15.30. Other
	''' bands print the bytes as a whole part and a two-digit fraction, so 98 and 5 give 98.05.
	''' </summary>
	Private Function GetStationFrequency(ByVal Band As MediaItemTypeEnum, ByVal p1 As Byte, ByVal p2 As Byte) As String
		If Band = MediaItemTypeEnum.AM Then
			Return String.Format("{0:d}{1:d}.{2:d}{3:d}", (p1 >> 4) And &HF, p1 And &HF, (p2 >> 4) And &HF, p2 And &HF)
		Else
			Return String.Format("{0:d}.{1:d2}", p1, p2)
		End If
	End Function
	''' <summary>
	''' Sends requests for the current band's details, and ProcessRxMessage stores each reply: genre
	''' or category goes to StationCategory, RDS info to StationTitle, station info to
	''' StationChannelInfo and music info to StationDescription. RequestTunerPreset is sent whatever
	''' the band, even a band that matches no case.
	''' </summary>
	Public Overrides Sub GetTunerStatus()
		Select Case StationBand.Value
			Case MediaItemTypeEnum.AM
				SendCommand(ArcamT32CommandsEnum.Tune, 1, REQ_STATE)
			Case MediaItemTypeEnum.FM
				SendCommand(ArcamT32CommandsEnum.EnableRDS, 1, &H0)
				SendCommand(ArcamT32CommandsEnum.Tune, 1, REQ_STATE)

				SendCommand(ArcamT32CommandsEnum.RequestFMGenre, 1, REQ_STATE)
				SendCommand(ArcamT32CommandsEnum.RequestRDSInfo, 1, REQ_STATE)

				SendCommand(ArcamT32CommandsEnum.RequestStationInfo, 1, REQ_STATE)
			Case MediaItemTypeEnum.DAB, MediaItemTypeEnum.Sirius
				SendCommand(ArcamT32CommandsEnum.RequestStationInfo, 1, REQ_STATE)
				SendCommand(ArcamT32CommandsEnum.RequestCategoryInfo, 1, REQ_STATE)
				SendCommand(ArcamT32CommandsEnum.RequestMusicInfo, 1, REQ_STATE)
		End Select
		SendCommand(ArcamT32CommandsEnum.RequestTunerPreset, 1, REQ_STATE, 0)
	End Sub

	''' <summary>
	''' BankID is ignored. PresetID is narrowed to a Byte, so it must be between 0 and 255.
	''' </summary>
	Public Overrides Sub ProgramPreset(ByVal BankID As Integer, ByVal PresetID As Integer)
		SendCommand(ArcamT32CommandsEnum.ProgramPreset, 1, PresetID)
	End Sub

	''' <summary>
	''' AM and FM step with a Tune command, with data 1 for up and 0 for down. Other bands send a
	''' simulated remote code. Stopping and restarting the one-shot timer delays the follow-up code
	''' until 2000 ms pass with no further step.
	''' </summary>
	Public Overrides Sub TunerStep(ByVal up As Boolean)
		If StationBand.Value = MediaItemTypeEnum.AM Or StationBand.Value = MediaItemTypeEnum.FM Then
			If up Then
				SendCommand(ArcamT32CommandsEnum.Tune, 1, &H1, 0)
			Else
				SendCommand(ArcamT32CommandsEnum.Tune, 1, &H0, 0)

			End If

		Else
			TuningTimeoutTimer.Stop()
			If up Then
				SendCommand(ArcamT32CommandsEnum.SimulateRC, 2, 17, 80)
				TuningTimeoutTimer.Start()

			Else
				SendCommand(ArcamT32CommandsEnum.SimulateRC, 2, 17, 81)
				TuningTimeoutTimer.Start()

			End If
		End If
	End Sub

	''' <summary>
	''' Elapsed runs on a thread-pool thread, so this queues its command from outside the caller's
	''' thread.
	''' </summary>
	Private Sub TuningTimeoutHandler(ByVal Sender As Timers.Timer, ByVal e As ElapsedEventArgs)
		SendCommand(ArcamT32CommandsEnum.SimulateRC, 2, 17, 87)
	End Sub

	''' <summary>
	''' As in ProgramPreset, BankID is ignored and PresetID must fit in a Byte.
	''' </summary>
	Public Overrides Sub TuneToPreset(ByVal BankID As Integer, ByVal PresetID As Integer)
		'Request preset, not Dab or Sirius
		SendCommand(ArcamT32CommandsEnum.SelectPreset, 1, PresetID)

	End Sub

	Public Overrides Sub TuneToStation(ByVal station As String)
		'DO Nothing here since we have no control over the Arcam Tuner
	End Sub

	Public Overrides Sub TuneToStation(ByVal station As String, ByVal mode As TunerModeTypes)
		' DO Nothing here since we have no control over the Arcam Tuner
	End Sub

	Public Overrides Sub SetTunerBand(ByVal band As MediaItemTypeEnum)

		Select Case band
			Case MediaItemTypeEnum.FM
				SendCommand(ArcamT32CommandsEnum.SelectBand, 1, 0)
			Case MediaItemTypeEnum.AM
				SendCommand(ArcamT32CommandsEnum.SelectBand, 1, 1)
			Case MediaItemTypeEnum.DAB
				SendCommand(ArcamT32CommandsEnum.SelectBand, 1, 2)
			Case MediaItemTypeEnum.Sirius
				SendCommand(ArcamT32CommandsEnum.SelectBand, 1, 3)
		End Select
	End Sub

	''' <summary>
	''' Acts only on the FM band; on any other band nothing is sent.
	''' </summary>
	Public Overrides Sub SetTunerMode(ByVal mode As TunerModeTypes)
		If StationBand.Value = MediaItemTypeEnum.FM Then
			If mode = TunerModeTypes.Mono Then
				SendCommand(ArcamT32CommandsEnum.EnableStereoOrMono, 1, 1, 0)
			Else
				SendCommand(ArcamT32CommandsEnum.EnableStereoOrMono, 1, 0, 0)
			End If
		End If
	End Sub

	Public Overrides Sub SetTunerPower(ByVal PowerOn As Boolean)
		If PowerOn Then
			SendCommand(ArcamT32CommandsEnum.Power, 1, 1, 0)
		Else
			SendCommand(ArcamT32CommandsEnum.Power, 1, 0, 0)
		End If
	End Sub

	Public Overrides Sub TunerScan(ByVal Start As Boolean)
		'Not Implemented
	End Sub

	''' <summary>
	''' The direction goes in the data byte: F0 for up and F1 for down.
	''' </summary>
	Public Overrides Sub TunerSeek(ByVal up As Boolean)
		If (up) Then
			SendCommand(ArcamT32CommandsEnum.Seek, 1, REQ_STATE)
		Else
			SendCommand(ArcamT32CommandsEnum.Seek, 1, &HF1)
		End If

	End Sub
End Class
End Namespace
