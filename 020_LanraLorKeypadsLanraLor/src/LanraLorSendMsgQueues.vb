''' <summary>
''' Keeps one outgoing command queue per keypad ID plus one for the USBx device, and sends at most
''' one command per queue at a time. Callers get messages from the KeypadMessageQueue pool and route
''' them by the ID in byte 2 through QueueCommand. They then poll GetNextCommand, which serves the
''' queues round-robin and resends or abandons commands whose acknowledgement is late.
''' ProcessCommandAcknowledge releases the in-flight command so its queue can send the next one, and
''' the clearing methods return discarded messages to the pool.
''' </summary>
Public Class SendMessageQueue
    Public m As Queue = Queue.Synchronized(New Queue)
    Public LastCommandSent As KeypadMessage
    Public TimeLastCommandSent As Long
End Class

Public Class USBxSendMessageQueues

    Dim kpMessageQueue As KeypadMessageQueue

    Private Const MAX_KEYPAD_ID As Byte = 6
    Private Const USBX_KEYPAD_ID As Byte = 128
    ''' <summary>
    ''' Upper bound 7 gives eight slots, but only 0 to 6 are filled and served: slot 0 holds
    ''' USBX_KEYPAD_ID and slots 1 to 6 hold the keypads with those IDs.
    ''' </summary>
    Dim _List(MAX_KEYPAD_ID + 1) As SendMessageQueue
    ''' <summary>
    ''' In 100-nanosecond ticks, so 3,500,000 is 350 ms.
    ''' </summary>
    Private Const COMMAND_DEFAULT_RETRY_TIME As Long = 3500000

    Private USBxRetryTime As Long = COMMAND_DEFAULT_RETRY_TIME

    Public Sub New(ByVal KPMsgQ As KeypadMessageQueue)
        Dim i As Integer
        kpMessageQueue = KPMsgQ
        For i = 0 To MAX_KEYPAD_ID
            _List(i) = New SendMessageQueue
        Next

        If (System.Configuration.ConfigurationManager.AppSettings("USBxRetryTime") IsNot Nothing) Then
            'The attribute was found.
            USBxRetryTime = CDbl(System.Configuration.ConfigurationManager.AppSettings("USBxRetryTime")) * TimeSpan.TicksPerMillisecond
        End If

    End Sub

    ''' <summary>
    ''' Maps IDs 1 to 6 to their own slot and 128 to slot 0; any other ID, including 0, yields
    ''' Nothing.
    ''' </summary>
    Private Function GetQueue(ByVal keypadID As Integer) As SendMessageQueue
        If (keypadID > 0 And keypadID <= MAX_KEYPAD_ID) Then
            Return _List(keypadID)
        ElseIf keypadID = USBX_KEYPAD_ID Then
            Return _List(0)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Same mapping, taking the ID from byte 2 of the message; a null message yields Nothing.
    ''' </summary>
    Private Function GetQueue(ByVal msg As KeypadMessage) As SendMessageQueue
        Dim kpid As Integer
        If msg IsNot Nothing Then
            kpid = msg.Data(2)
            If kpid > 0 And kpid <= MAX_KEYPAD_ID Then
                Return _List(kpid)
            ElseIf kpid = USBX_KEYPAD_ID Then
                Return _List(0)
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the command awaiting acknowledgement, not the head of the waiting queue.
    ''' </summary>
    Public Function PeekQueue(ByVal keypadID As Integer) As KeypadMessage
        If (keypadID > 0 And keypadID <= MAX_KEYPAD_ID) Then
            Return _List(keypadID).LastCommandSent
        ElseIf keypadID = USBX_KEYPAD_ID Then
            Return _List(0).LastCommandSent
        End If
        Return Nothing
    End Function

    Public Sub ClearCommandQueue()
        Dim i As Integer

        ClearCommandQueue(USBX_KEYPAD_ID)
        For i = 1 To MAX_KEYPAD_ID
            ClearCommandQueue(i)
        Next

    End Sub

    ''' <summary>
    ''' Installs a fresh queue that keeps the in-flight command and its send time, so a later
    ''' acknowledgement still matches it. Every waiting drawing command (LCD_START_DATA and
    ''' above) goes back to the pool; the others, such as ZONE_POWER, wait on in the new queue.
    ''' </summary>
    Public Sub RemoveAllDrawingCommandsFromQueue(ByVal keypadID As Integer)
        Dim msg As KeypadMessage
        Dim q As SendMessageQueue = GetQueue(keypadID)
        Dim newQueue As SendMessageQueue

        If q IsNot Nothing Then
            newQueue = New SendMessageQueue

            SyncLock q.m
                newQueue.LastCommandSent = q.LastCommandSent
                newQueue.TimeLastCommandSent = q.TimeLastCommandSent
                ' The slot index follows GetQueue, with 128 mapped to slot 0.
                _List(If(keypadID = USBX_KEYPAD_ID, 0, keypadID)) = newQueue
            End SyncLock

            Do While q.m.Count > 0
                msg = q.m.Dequeue()
                ' Kept commands stay in their original relative order.
                If msg.Data(3) < KeypadCommandEnum.DORDALIX_COMMAND_LCD_START_DATA Then
                    newQueue.m.Enqueue(msg)
                Else
                    kpMessageQueue.FreeKeypadMessage(msg)
                End If
            Loop
        End If
    End Sub

    Public Sub ClearCommandQueue(ByVal keypadID As Integer)
        Dim q As SendMessageQueue
        Dim msg As KeypadMessage

        q = GetQueue(keypadID)

        If q IsNot Nothing Then
            ' With no in-flight command, GetNextCommand treats the slot as free to send once
            ' something is queued again.
            q.LastCommandSent = Nothing

            SyncLock q.m
                Do While q.m.Count > 0
                    msg = q.m.Dequeue()
                    kpMessageQueue.FreeKeypadMessage(msg)
                Loop
            End SyncLock
        End If
    End Sub

    Public Sub QueueCommand(ByVal msg As KeypadMessage)
        Dim kpid As Integer
        If msg IsNot Nothing Then
            kpid = msg.Data(2)
            ' Messages whose byte 2 is not 1 to 6 or 128 are ignored.
            If kpid > 0 And kpid <= MAX_KEYPAD_ID Then
                SyncLock _List(kpid).m
                    _List(kpid).m.Enqueue(msg)
                End SyncLock
            ElseIf kpid = USBX_KEYPAD_ID Then
                SyncLock _List(0).m
                    _List(0).m.Enqueue(msg)
                End SyncLock
            End If
        End If
    End Sub

    Public Function GetNextCommand() As KeypadMessage
        ' Static keeps the last served slot between calls, so each call starts after it; if slot 3
        ' was served last, the loop checks 4, 5, 6, 0, 1, 2 and finally 3.
        Static nextQueueServe As Integer = 0
        Dim q As Integer = nextQueueServe

        Do
            nextQueueServe = (nextQueueServe + 1) Mod (MAX_KEYPAD_ID + 1)
            If _List(nextQueueServe).LastCommandSent Is Nothing Then
                SyncLock _List(nextQueueServe).m
                    If _List(nextQueueServe).m.Count > 0 Then
                        ' The dequeued message stays in flight until it is acknowledged, cleared
                        ' or abandoned.
                        _List(nextQueueServe).LastCommandSent = _List(nextQueueServe).m.Dequeue
                    End If
                End SyncLock

                If _List(nextQueueServe).LastCommandSent IsNot Nothing Then
                    _List(nextQueueServe).LastCommandSent.RxOrTxTimer = Now.Ticks
                    ' The slot's send time drives the timeout check below.
                    _List(nextQueueServe).TimeLastCommandSent = Now.Ticks
                    Return _List(nextQueueServe).LastCommandSent
                End If
            Else
                'found and outstanding command
                If _List(nextQueueServe).LastCommandSent.Data(3) <> 7 _
                    And _List(nextQueueServe).LastCommandSent.Data(3) <> 8 Then
                    ' Commands whose byte 3 is 7 or 8 skip this check, so only an acknowledgement
                    ' or a clear releases them.
                    Dim delta As Long = Now.Ticks - _List(nextQueueServe).TimeLastCommandSent
                    If delta > USBxRetryTime Then
                        'Timed out send it again
                        _List(nextQueueServe).LastCommandSent.RetryCount -= 1
                        ' RetryCount starts at 3, so a command is resent on its first three
                        ' timeouts and abandoned on the fourth, when the count reaches -1.
                        If _List(nextQueueServe).LastCommandSent.RetryCount < 0 Then
                            'Timed out no longer retrying the command
                            If nextQueueServe = 0 Then
                                ' Slot 0 is reported as ID 128, the same ID used to route its
                                ' commands.
                                ClearCommandQueue(USBX_KEYPAD_ID)
                                RaiseEvent CommandTimeoutEvent(USBX_KEYPAD_ID)
                            Else
                                ClearCommandQueue(nextQueueServe)
                                RaiseEvent CommandTimeoutEvent(nextQueueServe)
                            End If
                        Else
                            _List(nextQueueServe).TimeLastCommandSent = Now.Ticks
                            _List(nextQueueServe).LastCommandSent.RxOrTxTimer = Now.Ticks
                            Return _List(nextQueueServe).LastCommandSent
                        End If
                    End If
                End If
            End If
        Loop While nextQueueServe <> q

        ' Reached when no slot has a new or overdue command.
        Return Nothing
    End Function

    Public Event CommandTimeoutEvent(ByVal KeypadID As Integer)

    Public Sub ProcessCommandAcknowledge(ByVal msg As KeypadMessage)
        Dim q As SendMessageQueue = GetQueue(msg)

        If q IsNot Nothing Then
            If q.LastCommandSent IsNot Nothing Then
                ' Releases the in-flight command if byte 4 matches between command and
                ' acknowledgement, if the acknowledgement's byte 3 is 2 or 11, or if the command's
                ' byte 3 is 10. Otherwise the command stays in flight and may be retried.
                If q.LastCommandSent.Data(4) = msg.Data(4) Or _
                    msg.Data(3) = 2 Or _
                    msg.Data(3) = 11 Or _
                    q.LastCommandSent.Data(3) = 10 Then
                    ' Freeing the slot lets the next GetNextCommand call send this queue's next
                    ' command.
                    kpMessageQueue.FreeKeypadMessage(q.LastCommandSent)
                    q.LastCommandSent = Nothing
                End If
            End If
        End If
    End Sub
End Class

Public Class KeypadMessageQueue
    ''' <summary>
    ''' Starts with 20 messages and grows whenever it runs empty, as freed messages are added back.
    ''' </summary>
    Private FreeQueue As Queue = Queue.Synchronized(New Queue)
    Private Const INIT_QUEUE_ELEMS As Integer = 20

    Public Sub New()
        Dim i As Integer
        For i = 1 To INIT_QUEUE_ELEMS
            FreeQueue.Enqueue(New KeypadMessage)
        Next
    End Sub


    Public Function AllocKeypadMessage(ByVal Message() As Byte, ByVal Size As Integer) As KeypadMessage
        Return GetKeypadMessage(Message, Size)
    End Function

    Public Function GetKeypadMessage(ByVal Message() As Byte, ByVal Size As Integer) As KeypadMessage
        Dim m As KeypadMessage

        m = Nothing
        ' Holding SyncRoot makes the Count check and Dequeue one step, so another thread can't
        ' empty the queue between them.
        SyncLock FreeQueue.SyncRoot
            If FreeQueue.Count > 0 Then
                m = FreeQueue.Dequeue
            End If
        End SyncLock

        If m Is Nothing Then
            m = New KeypadMessage
        End If

        m.SetKeypadMessageData(Message, Size)
        ' Every message handed out starts with three retries for GetNextCommand.
        m.RetryCount = 3
        Return m
    End Function

    Public Sub FreeKeypadMessage(ByVal KpMsg As KeypadMessage)
        If KpMsg IsNot Nothing Then
            SyncLock FreeQueue.SyncRoot
                FreeQueue.Enqueue(KpMsg)
            End SyncLock
        End If
    End Sub


End Class

Public Class KeypadMessage

    Private Const MAX_BUFFER_SIZE As Integer = 64

    ''' <summary>
    ''' Upper bound 64 gives 65 bytes, indexes 0 to 64.
    ''' </summary>
    Private _Data(MAX_BUFFER_SIZE) As Byte
    Private _SizeOfMessage As Integer
    Private _retryCount As Integer = 3
    Private _RxOrTxTicks As Long
    Private Const INVALID_SIZE_STRING As String = "Buffer Size is out of range"

    Property Size() As Integer
        Get
            Return _SizeOfMessage
        End Get
        Set(ByVal value As Integer)
            If value > MAX_BUFFER_SIZE Then
                Throw New System.Exception(INVALID_SIZE_STRING)
            End If

            ' Sizes of 0 or less are ignored and keep the previous size.
            If value > 0 And value <= MAX_BUFFER_SIZE Then
                _SizeOfMessage = value
            End If
        End Set
    End Property

    ReadOnly Property Data() As Byte()
        Get
            Return _Data
        End Get
    End Property

    Public Sub SetKeypadMessageData(ByVal srcData() As Byte, ByVal Size As Integer)
        If Size > MAX_BUFFER_SIZE Then
            Throw New System.Exception(INVALID_SIZE_STRING)
        End If

        ' Unlike the Size property, a size of 0 or less is stored as given, and then nothing is
        ' copied.
        _SizeOfMessage = Size
        _retryCount = 3

        If Size > 0 Then
            ' Only the first Size bytes are overwritten; later bytes keep whatever a previous use
            ' of this pooled message left.
            Array.Copy(srcData, _Data, Size)
        End If

    End Sub

    Property RetryCount() As Integer
        Get
            Return _retryCount
        End Get

        Set(ByVal value As Integer)
            _retryCount = value
        End Set
    End Property

    ''' <summary>
    ''' GetNextCommand sets this to the current ticks each time it sends the message.
    ''' </summary>
    Property RxOrTxTimer() As Long
        Get
            Return _RxOrTxTicks
        End Get

        Set(ByVal value As Long)
            _RxOrTxTicks = value
        End Set
    End Property
End Class
