' Adapts its inherited matrix protocol to this device family. It switches to 19200 baud and
' generic 12-character keypads, and it restarts the device after initialization. It also replaces
' the send loop with one that paces commands and times out unacknowledged ones. The loop polls the
' send queue every 50 ms and keeps a command that waits for acknowledgement at the head of the
' queue while its timeout runs down.
Imports Remote
Imports Devices.BaseObjects
Imports ApplicationGlobals

Namespace AVMatrixSwitch
Public Class Russound_ACA_Base
    Inherits Russound_CAV_6_6
    Public Sub New(ByVal Parent As BaseObject, ByVal Type As String, ByVal Name As String)
        MyBase.New(Parent, Type, Name)
        KeypadWidth.Value = 12
        KeypadType.Value = KeypadTypeEnum.Generic

        BaudRate = 19200

        ExternalSourceKeypadID = &H71
        ' No chime, treble, volume contour or balance settings: none of the setting bits is set.
        Capabilities = MatrixCapabilityFlags.None
    End Sub

    ''' <summary>
    ''' The base initialization runs before DeviceRestart is called.
    ''' </summary>
    Public Overrides Sub Init()
        MyBase.Init()
        DeviceRestart()
    End Sub

    Public Shared ReadOnly Property DefaultNumberOfZonesPerController() As Integer
        Get
            Return 8
        End Get
    End Property

    Public Shared ReadOnly Property DefaultNumberOfControllers() As Integer
        Get
            Return 6
        End Get
    End Property

    ''' <summary>
    ''' Never returns, so it needs a thread of its own. The head command is only peeked without the
    ''' lock; each removal takes the SyncRoot lock that producers also use.
    ''' </summary>
    Public Overrides Sub ProcessSendMessageQueue()

        Dim j As Integer
        Dim elem As QueueElement, continueTime As New Integer

        Do
            continueTime = 50

            If SerialPortOnline() Then

                ' *** Send next command in queue if it is not waiting for an ACK
                If SendMessageQueue.Count > 0 Then
                    elem = CType(SendMessageQueue.Peek, QueueElement)
                    If elem.InProcess Then
                        ' Each 50 ms tick subtracts 50 from the remaining timeout. With AckTimeout
                        ' 200, the command is dropped on the fifth tick after sending, when the
                        ' count reaches -50.
                        elem.AckTimeout -= 50
                        If elem.AckTimeout < 0 Then
                            SyncLock SendMessageQueue.SyncRoot
                                elem = CType(SendMessageQueue.Dequeue, QueueElement)
                            End SyncLock

                            Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 204, "Command timed out")
                        End If
                    Else
                        If elem.WaitForAck Then
                            ' The command is marked in process and left at the head: it is sent on
                            ' this tick, and nothing behind it is sent until it leaves the queue.
                            elem.InProcess = True
                        Else
                            SyncLock SendMessageQueue.SyncRoot
                                elem = CType(SendMessageQueue.Dequeue, QueueElement)
                            End SyncLock
                            ' Commands that need no acknowledgement are removed at once, and the
                            ' loop then waits their PostCommandDelay instead of 50 ms.
                            continueTime = elem.PostCommandDelay

                        End If

                        Globals.Log("Command (ID " & elem.ID.ToString("X2") & "): ")
                        For j = 0 To elem.Size - 1
                            Globals.Log(elem.Message(j).ToString("X2") & " ")
                        Next
                        Globals.Log(vbNewLine)

                        Try
                            ' A send failure is traced and the command is not resent; a waiting
                            ' command stays in process until it times out.
                            SerialPortSendCommand(elem.Message, elem.Size)
                        Catch ex As Exception
                            Globals.glbAppTracer.TraceEvent(TraceEventType.Error, 200, "Exception: " & ex.Message & vbNewLine & "Stack Trace: " & ex.StackTrace)
                        End Try

                    End If
                End If
            End If
            ' The Integer is used as a condition: a zero delay skips the sleep, so the next
            ' command follows at once.
            If continueTime Then Threading.Thread.Sleep(continueTime)

        Loop
    End Sub


End Class
End Namespace
