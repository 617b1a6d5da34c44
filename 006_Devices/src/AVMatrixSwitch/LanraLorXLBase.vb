' Drives a multi-zone audio card through a controller object: Init loads the driver, waits for the
' card, reads its system info and starts two background threads. Zone and source changes come in
' through ChangeProperty and the Zone* methods. These build LanraLorCommand objects and put them
' on a synchronized queue. The ProcessCommands thread drains that queue one command at a time,
' calling the controller and sleeping after each call. The CheckStatus thread polls the trigger
' input and periodically resends one zone's setup. Both threads stop once Close sets
' AppTerminating; while DeviceOpen is False, QueueCommand drops new commands.
Imports ZalteVex
Imports System.Threading
Imports System.Runtime.InteropServices
Imports Devices.BaseObjects
Imports System.Configuration
Imports ApplicationGlobals
Imports Remote

Namespace AVMatrixSwitch
    ''' <summary>
    ''' Subclasses get zones from CreateZone as LanraLorXL_Zone, and the zone methods below cast to
    ''' that type, so every zone in Zones must be one.
    ''' </summary>
    Public MustInherit Class LanraLorXLBase
        Inherits AVMatrixSwitchBase

		''' <summary>
		''' Mask for bit 0 of the status value GetTriggerIn returns; ControllerStatusChangedHandler
		''' tests only this bit.
		''' </summary>
		Const TRIGGER_IN_BIT As Integer = &H1

		Const DefaultControllerID As Integer = 1
		''' <summary>
		''' InitDriver writes its status into its ByRef argument, and 0 means loaded; the Shared
		''' helpers further down compare against a literal 0 instead.
		''' </summary>
		Const DriverLoadedSuccessfully As Integer = 0

		''' <summary>
		''' Created once in the constructor. Init and IsLanraLorXLCardInstalled call it directly,
		''' but after start-up zone traffic reaches it only through the command queue, so those
		''' calls run one at a time on the processing thread.
		''' </summary>
		Private WithEvents CTController As CController
		''' <summary>
		''' Filled by GetSystemInfo in Init and again by a queued GetSystemInfo command; numUnits
		''' bounds the trigger-out methods and numInternalSources bounds ConfigureInternalSources.
		''' </summary>
		Private SystemInfo As CONTROLLER_CONFIG
		Private LanraLorSMBusAddress As Integer
		Private NumberLanraLorControllers As Integer
		''' <summary>
		''' Last value read from GetTriggerIn; ProcessCommands compares the old and new values so
		''' ControllerStatusChangedEvent fires only on a change.
		''' </summary>
		Private ControllerStatus As Integer


		''' <summary>
		''' Passed as the first parameter of every queued command, so it selects which card each
		''' command addresses.
		''' </summary>
		Public ControllerID As PropertyInteger

		''' <summary>
		''' Compared against ExtPageMuteEnableEnum: Disable turns trigger handling off, EnableMute
		''' mutes zones, and any other value pages them.
		''' </summary>
		Public ExtPageMuteEnabled As PropertyInteger
		Public ExtPageMuteTrigger As PropertyInteger
		''' <summary>
		''' The default of -1 fails the range check in SetupExternalPage, so paging does nothing
		''' until a valid source index is set.
		''' </summary>
		Public ExtPageSourceID As PropertyInteger
		Public ResetVolumeOnPage As PropertyBoolean

		Public TriggerOutMode1 As PropertyInteger
		Public TriggerOutMode2 As PropertyInteger
		Public TriggerOutMode3 As PropertyInteger
		Public TriggerOutMode4 As PropertyInteger
		Public TriggerOutMode5 As PropertyInteger

		Public TriggerOutValue1 As PropertyInteger
		Public TriggerOutValue2 As PropertyInteger
		Public TriggerOutValue3 As PropertyInteger
		Public TriggerOutValue4 As PropertyInteger
		Public TriggerOutValue5 As PropertyInteger

		Public MajorVersion As PropertyInteger
		Public MinorVersion As PropertyInteger
		Public ReportedUnits As PropertyInteger
		Public XLHardwareType As LanraLorXLTypeEnum


		Public Event NumberControllersChangedEvent(ByVal numControllers As Integer)
		Public Event ControllerStatusChangedEvent(ByVal newStatus As Integer)
		Public Event SystemInfoChangedEvent(ByVal systemInfo As ZalteVex.CONTROLLER_CONFIG)
		''' <summary>
		''' Set True only after Init passes the hardware-status check; QueueCommand drops commands
		''' while it is False.
		''' </summary>
		Dim DeviceOpen As Boolean

		Private ProcessCommandThread As Thread
		Private CheckStatusThread As Thread
		''' <summary>
		''' Created in Init only on the success path and wrapped by Queue.Synchronized. Only
		''' ProcessCommands dequeues; QueueCommand enqueues, and CheckStatus and Shutdown read
		''' Count.
		''' </summary>
		Private ProcessCommandQueue As Queue
		Private EnableCheckStatus As Boolean
		''' <summary>
		''' Milliseconds slept after most commands. The debug test derives its rate from it: 1000 \
		''' 20 = 50 commands per second.
		''' </summary>
		Private PerCommandDelay As Integer
		Private ZoneSetupDelay As Integer
		Private AppTerminating As Boolean
		''' <summary>
		''' Counted in CheckStatus loop passes of 300 ms each: 180 × 300 ms = 54 s of sleep between
		''' full zone refreshes, plus the time each pass takes.
		''' </summary>
		Private Const MinuteTimeout = 60 * 3
		Private DebugTestRunning As Boolean
		''' <summary>
		''' Indexed by the absolute balance value; each entry is the amount subtracted from the
		''' opposite channel. It has 8 entries, so the balance must lie between -7 and 7.
		''' </summary>
		Private VolumeBalanceTable() As Integer

		''' <summary>
		''' Base class for the LanraLor XL card: the card's settings, its trigger outputs and the
		''' controller object the driver talks through.
		''' </summary>
		Public Sub New(ByVal Parent As BaseObject, ByVal Type As String, ByVal Name As String)
			MyBase.New(Parent, Type, Name)
			ControllerID = New PropertyInteger(Me, "Controller ID", DefaultControllerID)
			ExtPageMuteEnabled = New PropertyInteger(Me, "PageOrMute Enable", 0)
			ExtPageMuteTrigger = New PropertyInteger(Me, "PageOrMute Trigger Level", 0)
			ExtPageSourceID = New PropertyInteger(Me, "Change Page Source", -1)
			ResetVolumeOnPage = New PropertyBoolean(Me, "Page Volume Reset", True)
			TriggerOutMode1 = New PropertyInteger(Me, "Trigger Out Mode1", 0)
			TriggerOutMode2 = New PropertyInteger(Me, "Trigger Out Mode2", 0)
			TriggerOutMode3 = New PropertyInteger(Me, "Trigger Out Mode3", 0)
			TriggerOutMode4 = New PropertyInteger(Me, "Trigger Out Mode4", 0)
			TriggerOutMode5 = New PropertyInteger(Me, "Trigger Out Mode5", 0)
			TriggerOutValue1 = New PropertyInteger(Me, "Trigger Out Values1", 0)
			TriggerOutValue2 = New PropertyInteger(Me, "Trigger Out Values2", 0)
			TriggerOutValue3 = New PropertyInteger(Me, "Trigger Out Values3", 0)
			TriggerOutValue4 = New PropertyInteger(Me, "Trigger Out Values4", 0)
			TriggerOutValue5 = New PropertyInteger(Me, "Trigger Out Values5", 0)
			' What the card reports about itself; read again on every start, so not saved.
			MajorVersion = New PropertyInteger(Me, "Major Version", 0, ReadWritePropertyEnum.ReadOnlyProperty)
			MinorVersion = New PropertyInteger(Me, "Minor Version", 0, ReadWritePropertyEnum.ReadOnlyProperty)
			ReportedUnits = New PropertyInteger(Me, "Reported Units", 0, ReadWritePropertyEnum.ReadOnlyProperty)
			MajorVersion.Persist = False
			MinorVersion.Persist = False
			ReportedUnits.Persist = False

			' Attenuation grows faster toward the extremes: balance 1 takes 2 off the other side,
			' balance 7 takes 80, which is the whole volume range set in Init.
			VolumeBalanceTable = New Integer() {0, 2, 5, 10, 20, 30, 50, 80}
			PerCommandDelay = 20

			' The driver is created here, but InitDriver is not called until Init or
			' IsLanraLorXLCardInstalled runs.
			CTController = New CControllerClass()

			Capabilities = CType(7488, MatrixCapabilityFlags)
		End Sub
		'==========================================================================
		'     	      	Basic IAVDevice Methods
		'==========================================================================
		Public Overrides Sub Init()
			' This guard stops a repeated Init from reloading the driver or starting a second pair
			' of threads.
			If Not Initialized Then
				MyBase.Init()

				Dim ReturnStatus As Integer
				Try
					VolumeRangeMin = 0 ' This driver uses dB ranges for volume when communicating with a source
					VolumeRangeMax = 80
					VolumeRangeStep = 1

					' These ranges are set on the base class; this class passes bass, treble and
					' gain values to the card unchanged.
					EQRangeMin = -7
					EQRangeMax = 7
					EQRangeStep = 1

					GainRangeMin = -20
					GainRangeMax = 20
					GainRangeStep = 1

					CTController.InitDriver(ReturnStatus)
					If ReturnStatus = DriverLoadedSuccessfully Then
						' Polls once a second for up to 100 tries (about 100 s). If the card never
						' answers, the loop still exits and the hwStatus check below decides
						' whether to go on.
						Dim LoadWaitTime As Integer = 100
						While Not IsLanraLorXLCardInstalled()
							Thread.Sleep(1000)
							LoadWaitTime -= 1
							If LoadWaitTime = 0 Then
								Exit While
							End If
						End While

						' Preset to a nonzero value, so if GetSystemInfo leaves the field
						' unwritten the check below treats it as an error.
						SystemInfo.hwStatus = 1
						CTController.GetSystemInfo(ControllerID.Value, SystemInfo)
						If Not SystemInfo.hwStatus = 0 Then
							Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 201, String.Format("LanraLor Controller Hardware Error: {0}.  Reseting Hardware.", SystemInfo.hwStatus))
							' Returning here leaves DeviceOpen False and starts no threads, so
							' every later QueueCommand call is dropped.
							Return
						End If

						DeviceOpen = True
						' The queue is created before either thread starts, because both threads
						' read it on their first pass.
						ProcessCommandQueue = Queue.Synchronized(New Queue())
						' The processing thread starts first, so the status poller never queues
						' work that nothing is draining.
						ProcessCommandThread = New Thread(AddressOf ProcessCommands)
						ProcessCommandThread.Name = "LanraLor XL Process Command Thread"
						ProcessCommandThread.Start()
						Thread.Sleep(10)
						CheckStatusThread = New Thread(AddressOf CheckStatus)
						CheckStatusThread.Name = "LanraLor XL Check Status Thread"
						CheckStatusThread.Start()
						Thread.Sleep(10)

						Dim cmdRxWaitTime As Integer = 1 ' This is timing in between each byte coming and going across the SMBUS
						Dim cmdTxWaitTime As Integer = 5 ' This is the timing of the Read command and waiting for data to arrive before trying to read it.
						' These values work good for a 50MHz processor. A 200MHz processor can probably get away with 0 (even less).
						If Not System.Configuration.ConfigurationManager.AppSettings("LanraLorXLTxWaitTime") Is Nothing Then
							' AppSettings returns a String, so this assignment converts it
							' implicitly to Integer; a non-numeric value throws, and the Catch
							' below logs it.
							cmdTxWaitTime = System.Configuration.ConfigurationManager.AppSettings("LanraLorXLTxWaitTime")
						End If
						If Not System.Configuration.ConfigurationManager.AppSettings("LanraLorXLRxWaitTime") Is Nothing Then
							cmdRxWaitTime = System.Configuration.ConfigurationManager.AppSettings("LanraLorXLRxWaitTime")
						End If
						' Applied after the threads start, but before Init queues any zone
						' command.
						CTController.SetReadWriteDelays(ControllerID.Value, cmdTxWaitTime, cmdRxWaitTime)

						' Get the Hardware revision info and units connected.
						MajorVersion.Value = SystemInfo.fwMajorVersion
						MinorVersion.Value = SystemInfo.fwMinorVersion
						ReportedUnits.Value = SystemInfo.numUnits
						' The raw hardware type is cast to the enum for the log line; Enum.GetName
						' returns Nothing for a value the enum does not define.
						XLHardwareType = CType(SystemInfo.hwControllerType, LanraLorXLTypeEnum)
						Globals.Log(TraceEventType.Information, ApplicationGlobals.Globals.AppEventEnum.LanraLorHardwareInfo, String.Format("LanraLor XL Hardware Information - Type:{0}, Units:{1}, Firmware Version:{2}:{3}", [Enum].GetName(XLHardwareType.GetType(), XLHardwareType), SystemInfo.numUnits, SystemInfo.fwMajorVersion, SystemInfo.fwMinorVersion))

						' Zones saved as powered on are set up again now that DeviceOpen is True.
						' Each call ends in SetupZone, so each one only queues commands.
						For Zone = 0 To NumberOfZones.Value - 1
							If Zones(Zone).Power.Value = True Then ZonePower(Zone, True)
						Next

					Else
						Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 201, "Unable to load LanraLor Controller Audio Driver Error")
					End If
				Catch COMEx As COMException
					Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 201, String.Format("LanraLor Controller COMException: {0}, Message: {1}", COMEx.ErrorCode, COMEx.Message))
				Catch ex As Exception
					Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 201, String.Format("LanraLor Controller Error: {0}", ex.Message))
				End Try
			End If
		End Sub

		''' <summary>
		''' Returns True only when the driver loads and the first 11 ID bytes compare equal to
		''' "LanraLorXL". Any exception returns False.
		''' </summary>
		Public Function IsLanraLorXLCardInstalled() As Boolean
			Try
				' InitDriver is called again here, so this check also works when Init's own load
				' attempt gave no usable result.
				Dim ReturnStatus As Short = -1
				CTController.InitDriver(ReturnStatus)
				If ReturnStatus = DriverLoadedSuccessfully Then
					' We expect the driver to return from InitDriver with a status = 0
					' and we expect the Controller ID data return from calling GetID to 
					' equal "LanraLorXL" on the first 11 bytes of this function call.
					Dim TheID As ID_DATA
					' In VB, New Byte(20) gives upper bound 20, so the buffer holds 21 bytes.
					TheID.Data = New Byte(20) {}
					CTController.GetID(CShort(Me.ControllerID.Value), TheID)

					Dim SomethingString As String
					' Decodes the first 11 bytes as ASCII; any trailing NUL bytes become part of
					' the string being compared.
					SomethingString = System.Text.Encoding.ASCII.GetString(TheID.Data, 0, 11)
					If SomethingString.CompareTo("LanraLorXL") = 0 Then
						Return True
					Else
						Globals.Log("LanraLor XL care not found")
					End If
				Else
					Globals.Log("LanraLor XL driver not found")
				End If
			Catch ex As Exception
				Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 201, String.Format("IsLanraLorXLCardInstalled() Error: {0}", ex.Message))
			End Try
			Return False
		End Function

		Public Overrides Sub Close()
			' Both flags are cleared first so that each thread loop ends at its next check and
			' QueueCommand refuses new work.
			DeviceOpen = False
			AppTerminating = True
			Try
				If Not CheckStatusThread Is Nothing Then
					Dim i As Integer
					' Waits up to 31 × 20 ms ≈ 620 ms. CheckStatus sleeps 300 ms per pass, so it
					' normally ends within this time without needing Abort.
					For i = 0 To 30
						If Not CheckStatusThread.IsAlive Then Exit For
						Thread.Sleep(20)
					Next
					If CheckStatusThread.IsAlive Then
						CheckStatusThread.Abort()
						CheckStatusThread.Join(100)
					End If
				End If
			Catch
			Finally
				CheckStatusThread = Nothing
			End Try

			Try
				If Not ProcessCommandThread Is Nothing Then
					Dim i As Integer
					' Waits up to 51 × 20 ms ≈ 1 s. ProcessCommands drains every queued command
					' before it rechecks AppTerminating, so a long queue or a SetAllOff sleep can
					' outlast this wait.
					For i = 0 To 50
						If Not ProcessCommandThread.IsAlive Then Exit For
						Thread.Sleep(20)
					Next
					If ProcessCommandThread.IsAlive Then
						ProcessCommandThread.Abort()
						ProcessCommandThread.Join(100)
					End If
				End If
			Catch
			Finally
				ProcessCommandThread = Nothing
			End Try
			' The base close runs only after both worker threads have exited or been aborted.
			MyBase.Close()
		End Sub

		'==========================================================================
		Public Sub CheckStatus()
			' Periodically check the status of the controller
			Dim CheckTimeout As Integer = MinuteTimeout
			' Do … Loop While runs the body at least once, even if AppTerminating is already True.
			Do
				If DebugTestRunning Then
					' Fills the queue up to about one second of work. Example: 20 ms delay and 10
					' commands pending gives 50 - 10 = 40 SetupZone calls, cycling the zones
					' through Mod. With 50 or more commands pending the loop does not run.
					Dim maxZones As Integer = 1000 \ PerCommandDelay - ProcessCommandQueue.Count
					For i = 0 To maxZones - 1
						SetupZone(i Mod NumberOfZones.Value)
					Next
				End If
				If EnableCheckStatus Then
					' Polls only when the queue is empty, so GetTriggerIn requests never pile up
					' behind zone commands.
					If ProcessCommandQueue.Count = 0 Then
						QueueCommand(LanraLorCommandsEnum.GetTriggerIn, ControllerID.Value)
					End If
					CheckTimeout -= 1
					If CheckTimeout <= 0 Then ' Check status every minute to make sure we are still connected
						CheckTimeout = MinuteTimeout
						' Resends the last zone's full setup as the periodic connectivity check.
						SetupZone(NumberOfZones.Value - 1)
					End If
				End If
				Thread.Sleep(300)
			Loop While Not AppTerminating
		End Sub



		Public Sub QueueCommand(ByVal Cmd As LanraLorCommandsEnum, Optional ByVal parm1 As Object = Nothing, Optional ByVal parm2 As Object = Nothing, Optional ByVal parm3 As Object = Nothing, Optional ByVal parm4 As Object = Nothing)
			' While the device is not open, commands are discarded without any error.
			If DeviceOpen Then
				Dim ACmd As New LanraLorCommand(Cmd, parm1, parm2, parm3, parm4)
				' The SyncLock on SyncRoot pairs with the one in ProcessCommands, so enqueue and
				' dequeue never overlap.
				SyncLock ProcessCommandQueue.SyncRoot
					ProcessCommandQueue.Enqueue(ACmd)
				End SyncLock
			End If
		End Sub


		Public Sub ProcessCommands()
			Dim LastError As Integer
			Dim Command As LanraLorCommand
			Dim NumCtrls As Integer

			Do
				If DeviceOpen Then
					' Only this thread dequeues, so a nonzero Count read outside the lock cannot
					' drop to zero before Dequeue runs.
					While ProcessCommandQueue.Count > 0
						SyncLock ProcessCommandQueue.SyncRoot
							Command = CType(ProcessCommandQueue.Dequeue(), LanraLorCommand)
							Globals.Log("LanraLor Command: " & Command.Command.ToString())
						End SyncLock

						Try
							' p1 to p4 are Object, so each controller call converts them at run
							' time; a queued value of the wrong type throws and is logged below.
							Select Case Command.Command

								' NumCtrls is reused here to hold the previous value for the
								' comparison after the call.
								Case LanraLorCommandsEnum.GetNumberControllers
									NumCtrls = NumberLanraLorControllers
									CTController.GetNumberControllers(NumberLanraLorControllers)
									If Not NumberLanraLorControllers = NumCtrls Then
										RaiseEvent NumberControllersChangedEvent(NumberLanraLorControllers)
									End If
								Case LanraLorCommandsEnum.GetSystemInfo
									CTController.GetSystemInfo(Command.p1, SystemInfo)
									RaiseEvent SystemInfoChangedEvent(SystemInfo)

								Case LanraLorCommandsEnum.GetTriggerIn
									NumCtrls = ControllerStatus
									' The argument 1 is passed as the trigger input ID; the result
									' overwrites ControllerStatus directly.
									CTController.GetTriggerIn(Command.p1, 1, ControllerStatus)
									CTController.GetLastError(LastError)
									' The previous status is kept only when the driver reports no
									' error, so a failed read does not raise a spurious change
									' event.
									If LastError = 0 Then
										If NumCtrls <> ControllerStatus Then
											RaiseEvent ControllerStatusChangedEvent(ControllerStatus)
										End If
									End If
									Thread.Sleep(PerCommandDelay)
								Case LanraLorCommandsEnum.Reset
									CTController.Reset(Command.p1)

								Case LanraLorCommandsEnum.SendIR
									CTController.SendIR(Command.p1, Command.p2)
									Thread.Sleep(PerCommandDelay)

								Case LanraLorCommandsEnum.SetAllOff
									CTController.SetAllOff(Command.p1)
									' Scales the wait by the number of zones; for example, 20 ms ×
									' 8 zones = 160 ms.
									Thread.Sleep(PerCommandDelay * NumberOfZones.Value)

								Case LanraLorCommandsEnum.SetBass
									CTController.SetBass(Command.p1, Command.p2, Command.p3)
									Thread.Sleep(PerCommandDelay)

								Case LanraLorCommandsEnum.SetLoudness
									CTController.SetLoudnessCompensation(Command.p1, Command.p2, Command.p3)
									Thread.Sleep(PerCommandDelay)

								Case LanraLorCommandsEnum.SetTreble
									CTController.SetTreble(Command.p1, Command.p2, Command.p3)
									Thread.Sleep(PerCommandDelay)

								Case LanraLorCommandsEnum.SetTriggerOut
									CTController.SetTriggerOut(Command.p1, Command.p2, Command.p3)
									Thread.Sleep(PerCommandDelay)

								Case LanraLorCommandsEnum.SetTriggerOutMode
									CTController.SetTriggerOutMode(Command.p1, Command.p2, Command.p3)
									Thread.Sleep(PerCommandDelay)

								Case LanraLorCommandsEnum.SetVolume
									CTController.SetVolume(Command.p1, Command.p2, Command.p3, Command.p4)
									Thread.Sleep(PerCommandDelay)

								Case LanraLorCommandsEnum.SetZoneInfo
									CTController.SetZoneInfo(Command.p1, Command.p2, Command.p3)
									Thread.Sleep(ZoneSetupDelay)

								Case LanraLorCommandsEnum.UpdateFirmware
									CTController.UpdateFirmware(Command.p1, Command.p2, Command.p3)
									Thread.Sleep(PerCommandDelay)

								Case LanraLorCommandsEnum.Shutdown
									CTController.Shutdown(Command.p1)
									Thread.Sleep(PerCommandDelay)

							End Select
						Catch ex As Exception
							Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 200, "Exception: " & ex.Message & vbCrLf & "Stack Trace: " & ex.StackTrace)
						End Try
					End While
					' Idle wait between drain passes when the queue is empty.
					Thread.Sleep(100)
				End If
			Loop While Not AppTerminating
		End Sub

#Region "Event Handlers"
		Private Sub NotifyTriggerInEventHandler(ByVal TriggerControllerID As Short, ByVal TriggerInID As Short, ByVal TriggerInValue As Short)

		End Sub
		Private Sub NotifyHardwareEventHandler(ByVal ControllerID As Short, ByVal HardwareEventCode As Short)

		End Sub
		Private Sub NotifyControllerIDChangedHandler(ByVal sender As BaseObject, ByVal e As PropertyChangedEvent)

		End Sub
#End Region


		'==========================================================================
		'Shared function to instantiate a controller to shutdown the LanraLorXL card
		Public Shared Function ShutdownController() As Boolean
			' This Shared helper builds its own controller, so it works without any instance; it
			' always addresses controller 1. It returns True only when the driver loads and
			' Shutdown does not throw.
			Dim success As Boolean = False
			Try
				Dim controller As CController
				Dim returnStatus As Short = -1
				controller = New CControllerClass()
				controller.InitDriver(returnStatus)
				If returnStatus = 0 Then
					controller.Shutdown(1)
					success = True
				End If

			Catch ex As Exception
				Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 201, String.Format("LanraLorXLBase.ShutdownController() Error: {0}", ex.ToString))
			End Try
			Return success
		End Function

		'==========================================================================
		'Shared function to reset the LanraLorXL card
		Public Shared Sub ResetController()
			' Same pattern as ShutdownController but resets controller 1, and it reports failure
			' only through the trace log.
			Try
				Dim controller As CController
				Dim returnStatus As Short = -1
				controller = New CControllerClass()
				controller.InitDriver(returnStatus)
				If returnStatus = 0 Then
					controller.Reset(1)
				End If
			Catch ex As Exception
				Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 201, String.Format("LanraLorXLBase.ResetController() Error: {0}", ex.ToString))
			End Try
		End Sub

		''' <summary>
		''' Applies only to the LanraLorXL model on Vista. Index 4 maps to 8, 5 maps to 4, 6 maps to
		''' 5, and so on. Indexes 0-3 and all other models are unchanged.
		''' </summary>
		Private Function MapInternalSources(ByVal index As Integer) As Integer
			' For unknown reason there is a skip in the internal bank index at index 5
			' Insert a skip here so it works like the RMC-MINI
			Select Case Me.ManufacturerModel.Value
				Case MatrixTypes.LanraLorXLe_Matrix
					'********************************************************************************
					'********************************************************************************
					'NOTE. vista fix for error in library driver
					If Globals.IsVista Then
						If index = 4 Then
							Return 8
						ElseIf index > 4 Then
							Return index - 1
						End If
					End If
					'********************************************************************************

			End Select
			Return index
		End Function

		''' <summary>
		''' Loops over the card's reported internal source count; MapInternalSources converts each
		''' index to a slot in Sources.
		''' </summary>
		Private Sub ConfigureInternalSources()
			Dim Loop1 As Integer
			For Loop1 = 0 To SystemInfo.numInternalSources - 1
				' Only sources not already typed LanraLorXL are reset, so user edits to configured
				' sources are kept. The CType below throws if the source is not an AVSource_WMP.
				If Not Sources(MapInternalSources(Loop1)).SourceType.Value = SourceTypeDef.WMPDevice Then
					Sources(MapInternalSources(Loop1)).SourceType.Value = SourceTypeDef.WMPDevice
					With CType(Sources(MapInternalSources(Loop1)), AVSource_WMP)
						' Player names are 1-based: index 0 becomes "Player 1".
						.DisplayName.Value = "Player " & (Loop1 + 1)
						.AudioDriver.Value = "Default DirectSound Device"
						' Internal sources 0 to 3 are mapped to speaker sets 0 to 3; sources
						' beyond that keep their existing speaker settings.
						If Loop1 < 4 Then ' There are only 4 normal speaker sets 
							.AudioSpeakers.Value = Loop1 ' Default to mapping sources to 1:1 to Music playing zone
							.EnableSpeakerSelection.Value = True
						End If
					End With
					' This runs once for each source that was retyped, not once per loop.
					NotifyConfigChanged(ConfigurationChangeEnum.SourceSettings)
				End If
			Next
		End Sub


		Private Sub ControllerStatusChangedHandler(ByVal status As Integer)
			Dim bTurnOn As Boolean = False

			' When the setting is Disable the whole handler does nothing, including the restore
			' step.
			If ExtPageMuteEnabled.Value <> ExtPageMuteEnableEnum.Disable Then
				' Example: with trigger level WhenTriggerInHighEnable, status 3 has bit 0 set, so
				' zones are muted or paged; status 2 has it clear, so zones are restored.
				If (status And TRIGGER_IN_BIT) = TRIGGER_IN_BIT Then
					If ExtPageMuteTrigger.Value = ExtPageMuteTriggerEnum.WhenTriggerInHighEnable Then
						bTurnOn = True
					End If
				ElseIf (status And TRIGGER_IN_BIT) = 0 Then
					If ExtPageMuteTrigger.Value = ExtPageMuteTriggerEnum.WhenTriggerInLowEnable Then
						bTurnOn = True
					End If
				End If

				If bTurnOn = True Then
					If ExtPageMuteEnabled.Value = ExtPageMuteEnableEnum.EnableMute Then ' Enable the zones that are part of the MutePageZone Group
						SetupExternalMute()
					Else
						SetupExternalPage()
					End If
				Else
					' Disable the zones that may have been affected by the ExtPageMute or ExtPageChangeSource calls earlier
					' This restores the zones that are affected.
					RestoreSetupPriorToPageMute()
				End If
			End If
		End Sub

		Private Sub SetupExternalMute()
			Try
				' Sends volume 0/0 straight to the card without changing the stored Volume.
				' Because of that, RestoreSetupPriorToPageMute can bring back the previous level
				' through SetupZone.
				For ZoneIndex As Integer = 0 To NumberOfZones.Value - 1
					Dim ZoneInfo As LanraLorXL_Zone = CType(Zones(ZoneIndex), LanraLorXL_Zone)
					If ZoneInfo.EnableZonePageMute.Value And Not ZoneInfo.DND.Value Then
						QueueCommand(LanraLorCommandsEnum.SetVolume, ControllerID.Value, ZoneIndex, 0, 0)
					End If
				Next
			Catch
			End Try
		End Sub

		Private Sub SetupExternalPage()
			Try
				' The page source must index an existing source, because SetupZoneForPaging reads
				' its InputGain.
				If ExtPageSourceID.Value >= 0 And ExtPageSourceID.Value < NumberOfSources.Value Then
					For ZoneIndex As Integer = 0 To NumberOfZones.Value - 1
						Dim ZoneInfo As LanraLorXL_Zone = CType(Zones(ZoneIndex), LanraLorXL_Zone)
						If ZoneInfo.EnableZonePageMute.Value And Not ZoneInfo.DND.Value Then
							SetupZoneForPaging(ZoneIndex)
						End If
					Next
				End If
			Catch
			End Try
		End Sub

		Private Sub RestoreSetupPriorToPageMute()
			Try
				' Restores only zones that page/mute could have changed (enabled and not DND),
				' rebuilding each one from its stored properties.
				For ZoneIndex As Integer = 0 To NumberOfZones.Value - 1
					Dim ZoneInfo As LanraLorXL_Zone = CType(Zones(ZoneIndex), LanraLorXL_Zone)
					If ZoneInfo.EnableZonePageMute.Value And Not ZoneInfo.DND.Value Then
						SetupZone(ZoneIndex)
					End If
				Next
			Catch
			End Try
		End Sub

		Public Sub StartStopDebugTest()
			' Each call flips the flag. While it is True, CheckStatus floods the queue with
			' SetupZone calls on every pass.
			DebugTestRunning = Not DebugTestRunning
		End Sub
#Region "Properties"
		'==========================================================================
		'     	Other Public Methods
		'==========================================================================

		Public Overrides Sub ChangeProperty(ByVal ZoneID As Integer, ByVal Prop As String, ByVal Value As String, ByVal By As ChangedByEnum)
			' Acts only on program-originated changes after Init; changes made with
			' ChangedByEnum.Device by the methods below are not handled here.
			If Initialized And By = ChangedByEnum.Program Then
				Select Case Prop
					Case "All Off"
						For Loop1 As Integer = 0 To NumberOfZones.Value - 1
							If Not Zones(Loop1).DND.Value Then ZonePower(Loop1, False)
						Next
					Case "All On"
						For Loop1 As Integer = 0 To NumberOfZones.Value - 1
							ZonePower(Loop1, True)
						Next
					Case "All Mute"
					' Case lines with no body do nothing. VB does not fall through, so only
					' "Number Reported Units" reaches ReconfigureNumberZones.
					Case "Balance"
						ZoneBalance(ZoneID)
					Case "Bass"
						ZoneBass(ZoneID, CInt(Value))
					Case "DND"
						SetSourceDNDLock(ZoneID, CBool(Value))
					Case "Input Source"
						Me.Connect(CInt(Value), ZoneID, AVFlags.AudioAndVideo)
					Case "Send IR"
					Case "Loudness"
						ZoneLoudness(ZoneID, CBool(Value))
					Case "Max Volume"
						ZoneMaxVolume(ZoneID, CInt(Value))
					Case "Name"
					Case "Page Volume"
					Case "Power"
						ZonePower(ZoneID, CBool(Value))
					Case "Sources Enabled"
					Case "Toggle Mute"
						ZoneToggleMute(ZoneID)
					Case "Treble"
						ZoneTreble(ZoneID, CInt(Value))
					Case "Turn On Volume"
					Case "Volume"
						ZoneVolume(ZoneID, CInt(Value))
					Case "PageOrMute Zone Enable"
					Case "PageOrMute Enable"
					Case "PageOrMute Trigger Level"
					Case "Change Page Source"
					Case "Major Firmware Version"
					Case "Minor Firmware Version"
					Case "Number Reported Units"
						ReconfigureNumberZones()

					Case Else
				End Select
				' Raised for every property name once initialized, including names with no
				' handler.
				NotifyConfigChanged(ConfigurationChangeEnum.ControllerSettings)
			End If
		End Sub

		'==========================================================================
		Public Sub ZonePower(ByVal ZoneID As Integer, ByVal PowerOn As Boolean)
			Dim zoneInfo As LanraLorXL_Zone = CType(Zones(ZoneID), LanraLorXL_Zone)
			' The property is written with ChangedByEnum.Device, which is not the Program value
			' ChangeProperty acts on.
			zoneInfo.Power(ChangedByEnum.Device) = PowerOn
			If PowerOn Then
				If ZoneID >= 0 And ZoneID < NumberOfZones.Value Then
					If zoneInfo.ResetVolumeOnPowerOn.Value Then
						' The turn-on volume replaces the stored volume only when the zone's
						' ResetVolumeOnPowerOn is set; SetupZone then sends that level.
						zoneInfo.Volume(ChangedByEnum.Device) = zoneInfo.TurnOnVolume.Value
					End If
				End If
			Else
				' Powering a zone off also clears its DND flag.
				zoneInfo.DND.Value = False
			End If
			SetupZone(ZoneID)
		End Sub

		Public Sub ZoneBalance(ByVal ZoneID As Integer)
			If ZoneID >= 0 And ZoneID < NumberOfZones.Value Then
				With Zones(ZoneID)
					' Resends only the left/right volume pair, leaving source and tone on the card
					' as they were.
					QueueCommand(LanraLorCommandsEnum.SetVolume, ControllerID.Value, ZoneID, Me.VolumeLeft(.Volume.Value, .Balance.Value), Me.VolumeRight(.Volume.Value, .Balance.Value))
				End With
			End If
		End Sub

		Public Sub ZoneBass(ByVal ZoneID As Integer, ByVal BassLevel As Integer)
			Try
				If ZoneID >= 0 And ZoneID < NumberOfZones.Value Then
					QueueCommand(LanraLorCommandsEnum.SetBass, ControllerID.Value, ZoneID, BassLevel)
				End If
			Catch ex As Exception
			End Try
		End Sub

		Public Sub ZoneTreble(ByVal ZoneID As Integer, ByVal TrebleLevel As Integer)
			Try
				If ZoneID >= 0 And ZoneID < NumberOfZones.Value Then
					QueueCommand(LanraLorCommandsEnum.SetTreble, ControllerID.Value, ZoneID, TrebleLevel)
				End If
			Catch ex As Exception
			End Try
		End Sub

		Public Sub ZoneVolume(ByVal ZoneID As Integer, ByVal Volume As Integer)
			Try
				If ZoneID >= 0 And ZoneID < NumberOfZones.Value Then
					With Zones(ZoneID)
						' If the zone's power is off turn it on
						If Not .Power.Value Then
							' Power is set on the property only; this method queues just
							' SetVolume, not a full zone setup.
							.Power.Value = True
						End If
						' If the volume  >  max volume
						If Volume > .MaxVolume.Value Then Volume = CInt(.MaxVolume.Value)

						QueueCommand(LanraLorCommandsEnum.SetVolume, ControllerID.Value, ZoneID, Me.VolumeLeft(Volume, .Balance.Value), Me.VolumeRight(Volume, .Balance.Value))
					End With
				End If
			Catch ex As Exception
			End Try
		End Sub

		Public Sub ZoneMaxVolume(ByVal ZoneID As Integer, ByVal MaxVol As Integer)
			Try
				If ZoneID >= 0 And ZoneID < NumberOfZones.Value Then
					With Zones(ZoneID)
						' Only lowers the live volume when it exceeds the new maximum; raising the
						' maximum sends nothing.
						If MaxVol < .Volume.Value Then
							ZoneVolume(ZoneID, MaxVol)
						End If
					End With
				End If
			Catch ex As Exception
			End Try
		End Sub

		Public Sub ZoneLoudness(ByVal ZoneID As Integer, ByVal Loudness As Boolean)
			Try
				If ZoneID >= 0 And ZoneID < NumberOfZones.Value Then
					With Zones(ZoneID)
						If Loudness = True Then
							QueueCommand(LanraLorCommandsEnum.SetLoudness, ControllerID.Value, ZoneID, 1)
						Else
							QueueCommand(LanraLorCommandsEnum.SetLoudness, ControllerID.Value, ZoneID, 0)
						End If
					End With
				End If
			Catch ex As Exception
			End Try
		End Sub

		Public Overrides Sub SetSourceInputGain(ByVal sourceID As Integer, ByVal gain As Integer)
			MyBase.SetSourceInputGain(sourceID, gain)
			' Input gain is part of each zone's SetZoneInfo, so every zone currently on this
			' source has its setup resent.
			For ZoneIndex As Integer = 0 To NumberOfZones.Value - 1
				If Zones(ZoneIndex).Source.Value = sourceID Then
					SetupZone(ZoneIndex)
				End If
			Next
		End Sub

		Public Sub ZoneToggleMute(ByVal ZoneID As Integer)
			Try
				With Zones(ZoneID)
					' SetupZone reads this flag: muted sends volume 0/0, unmuted sends the full
					' stored setup.
					.Mute.Value = Not .Mute.Value
					SetupZone(ZoneID)
				End With
			Catch ex As Exception
			End Try
		End Sub


#End Region

#Region "Utility functions"
		'==========================================================================
		'     	Utility functions
		'==========================================================================


		Default Public ReadOnly Property VolumeLeft(ByVal Volume As Integer, ByVal Balance As Integer) As Integer
			Get
				' A positive balance lowers the left channel. Example: volume 40, balance 3 gives
				' 40 - 10 = 30 on the left; volume 20, balance 7 gives 20 - 80, clamped to 0.
				If Balance > 0 Then
					Return Math.Max(0, Volume - VolumeBalanceTable(Balance))
				Else
					Return Math.Max(0, Volume)
				End If
			End Get
		End Property

		Public ReadOnly Property VolumeRight(ByVal Volume As Integer, ByVal Balance As Integer) As Integer
			Get
				If Balance < 0 Then
					' A negative balance lowers the right channel. Example: volume 40, balance -5
					' gives 40 - 30 = 10.
					Return Math.Max(0, Volume - VolumeBalanceTable(0 - Balance))
				Else
					Return Math.Max(0, Volume)
				End If
			End Get
		End Property


#End Region

#Region "Other Public methods not derived from AVMatrixSwitchBase or IAVDevice"

		Public Sub Shutdown()
			If DeviceOpen Then
				' Blocks the caller, polling every 100 ms. Count reaches zero when the command is
				' dequeued, so this can return before the controller has finished the Shutdown
				' call.
				QueueCommand(LanraLorCommandsEnum.Shutdown, ControllerID.Value, LanraLorXLShutdownEnum.Enable)
				While ProcessCommandQueue.Count > 0
					Thread.Sleep(100)
				End While
			End If
		End Sub

		Private Sub SetupZoneForPaging(ByVal ZoneID As Integer)
			Try
				If ZoneID >= 0 And ZoneID < NumberOfZones.Value Then
					Dim zoneInfo As ZONE_INFO
					Dim ZoneParams As LanraLorXL_Zone = CType(Zones(ZoneID), LanraLorXL_Zone)
					With ZoneParams
						zoneInfo.Bass = CShort(.Bass.Value)
						' Gain and source come from the page source, not the zone's own source;
						' bass, treble and loudness stay the zone's own.
						zoneInfo.Gain = CShort(Sources(ExtPageSourceID.Value).InputGain.Value)
						zoneInfo.LoudnessCompensation = CShort(IIf(.Loudness.Value, 1, 0))
						zoneInfo.SourceID = CShort(MapInternalSources(ExtPageSourceID.Value))
						zoneInfo.Treble = CShort(.Treble.Value)
						' With ResetVolumeOnPage the zone plays the page at its PageVolume;
						' otherwise it keeps its current level, or its muted level if muted.
						If ResetVolumeOnPage.Value Then
							zoneInfo.VolumeLeft = CShort(Me.VolumeLeft(.PageVolume.Value, .Balance.Value))
							zoneInfo.VolumeRight = CShort(Me.VolumeRight(.PageVolume.Value, .Balance.Value))
						Else
							If .Mute.Value Then
								zoneInfo.VolumeLeft = CShort(Me.VolumeLeft(.MutedVolumeLevel.Value, .Balance.Value))
								zoneInfo.VolumeRight = CShort(Me.VolumeRight(.MutedVolumeLevel.Value, .Balance.Value))
							Else
								zoneInfo.VolumeLeft = CShort(Me.VolumeLeft(.Volume.Value, .Balance.Value))
								zoneInfo.VolumeRight = CShort(Me.VolumeRight(.Volume.Value, .Balance.Value))
							End If
						End If
						' ZONE_INFO is a structure; passed as Object, it is boxed into the
						' command.
						QueueCommand(LanraLorCommandsEnum.SetZoneInfo, ControllerID.Value, ZoneID, zoneInfo)
					End With
				End If
			Catch ex As Exception
				Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 200, "LanraLorXL_Base:SetupZoneForPaging Error: " & ex.Message)
			End Try
		End Sub

		Private Sub SetupZone(ByVal ZoneID As Integer)
			Try
				If ZoneID >= 0 And ZoneID < NumberOfZones.Value Then
					Dim zoneInfo As ZONE_INFO
					Dim ZoneParams As LanraLorXL_Zone = CType(Zones(ZoneID), LanraLorXL_Zone)
					With ZoneParams
						' A zone that is off or muted gets only volume 0/0; its source and tone
						' settings on the card are left unchanged.
						If Not .Power.Value Or .Mute.Value Then
							QueueCommand(LanraLorCommandsEnum.SetVolume, ControllerID.Value, ZoneID, 0, 0)
						Else
							zoneInfo.Bass = CShort(.Bass.Value)
							' Gain follows the zone's current source, so changing the source also
							' changes the gain sent to the card.
							zoneInfo.Gain = CShort(Sources(.Source.Value).InputGain.Value)
							zoneInfo.LoudnessCompensation = CShort(IIf(.Loudness.Value, 1, 0))
							zoneInfo.SourceID = CShort(MapInternalSources(.Source.Value))
							zoneInfo.Treble = CShort(.Treble.Value)
							zoneInfo.VolumeLeft = CShort(Me.VolumeLeft(.Volume.Value, .Balance.Value))
							zoneInfo.VolumeRight = CShort(Me.VolumeRight(.Volume.Value, .Balance.Value))
							QueueCommand(LanraLorCommandsEnum.SetZoneInfo, ControllerID.Value, ZoneID, zoneInfo)
						End If
					End With
				End If
			Catch ex As Exception
				Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 200, "LanraLorXL_Base:SetupZone Error: " & ex.Message)
			End Try
		End Sub


		Public Sub ReconfigureNumberZones()
			' Only grows NumberOfControllers. Example: numUnits 3 with 2 controllers gives 3;
			' numUnits 1, or a card reporting 0 units, leaves it unchanged.
			If SystemInfo.numUnits <> Me.NumberOfControllers.Value Then
				If SystemInfo.numUnits > 0 Then
					If SystemInfo.numUnits > NumberOfControllers.Value Then
						NumberOfControllers.Value = SystemInfo.numUnits
					End If
				End If
			End If
		End Sub

		Public Function GetNumberOfExpansionBoxes() As Integer
			Return SystemInfo.numUnits
		End Function

		Public Sub SetTriggerOutMode(ByVal ExpansionBoxID As Integer, ByVal Mode As Integer)
			Try
				' Bounded by numUnits from SystemInfo, which stays 0 until Init reads it. IDs 0 to
				' 3 are mirrored into TriggerOutMode1 to TriggerOutMode4, and the command is
				' queued for any in-range ID.
				If ExpansionBoxID >= 0 And ExpansionBoxID < Me.SystemInfo.numUnits Then
					Select Case ExpansionBoxID
						Case 0 : TriggerOutMode1(ChangedByEnum.Device) = Mode
						Case 1 : TriggerOutMode2(ChangedByEnum.Device) = Mode
						Case 2 : TriggerOutMode3(ChangedByEnum.Device) = Mode
						Case 3 : TriggerOutMode4(ChangedByEnum.Device) = Mode
					End Select
					QueueCommand(LanraLorCommandsEnum.SetTriggerOutMode, ControllerID.Value, ExpansionBoxID, Mode)
				End If
			Catch ex As Exception
			End Try
		End Sub

		Public Sub SetTriggerOutValues(ByVal ExpansionBoxID As Integer, ByVal Value As Integer)
			Try
				' Same bounds and mirroring as SetTriggerOutMode, but into TriggerOutValue1 to
				' TriggerOutValue4 with a SetTriggerOut command.
				If ExpansionBoxID >= 0 And ExpansionBoxID < Me.SystemInfo.numUnits Then
					Select Case ExpansionBoxID
						Case 0 : TriggerOutValue1(ChangedByEnum.Device) = Value
						Case 1 : TriggerOutValue2(ChangedByEnum.Device) = Value
						Case 2 : TriggerOutValue3(ChangedByEnum.Device) = Value
						Case 3 : TriggerOutValue4(ChangedByEnum.Device) = Value
					End Select
					QueueCommand(LanraLorCommandsEnum.SetTriggerOut, ControllerID.Value, ExpansionBoxID, Value)
				End If
			Catch ex As Exception
			End Try

		End Sub
#End Region

#Region "Abstract Overrides"
		Public Overrides Function CreateSource(ByVal Parent As Devices.BaseObjects.BaseDevice) As Devices.AVMatrixSwitch.AVSource
			Return New AVSource(Parent)
		End Function

		Public Overrides Function CreateZone(ByVal Parent As Devices.BaseObjects.BaseDevice) As Devices.AVMatrixSwitch.AVZone
			' Must return LanraLorXL_Zone, because SetupZone and the page/mute methods cast every
			' zone to that type.
			Return New LanraLorXL_Zone(Parent)
		End Function

		Public Overrides Sub DisplayKeypadMessage(ByVal source As Integer, ByVal Message As String, ByVal DisplayLineNumber As Integer)
		End Sub

		Public Overrides Sub MakeConnection(ByVal SourceID As Integer, ByVal ZoneID As Integer, ByVal flags As AVFlags)
			' SetupZone takes the source from the zone's stored Source property, not from SourceID
			' or flags.
			SetupZone(ZoneID)
		End Sub

		Public Overrides Sub ProcessRxByte(ByVal RxByte As Byte)

		End Sub

		Public Overrides Sub ProcessRxMessage(ByVal Message() As Byte, ByVal Size As Integer, ByVal ID As Integer)

		End Sub

		Public Overrides Sub RefreshZoneInformation(ByVal zone As Integer)

		End Sub
		Public Overrides Sub SendKeypadDigit(ByVal zone As Integer, ByVal digit As Integer)

		End Sub

		Public Overrides Sub SendKeypadMessage(ByVal zone As Integer, ByVal key As Remote.AVKeypadButtons)

		End Sub
#End Region

		Private Sub CTController_NotifyHardwareEvent(ByVal ControllerID As Short, ByVal HardwareEventCode As Short)

		End Sub

		Private Sub CTController_NotifyTriggerInEvent(ByVal ControllerID As Short, ByVal TriggerInID As Short, ByVal TriggerInValue As Short)

		End Sub

	End Class
End Namespace
