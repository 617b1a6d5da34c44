' Finds BCX controllers on the local network over UDP and sends them text commands over TCP. The
' constructor starts a background thread that binds the discovery port and listens. Discover
' broadcasts a query. Each accepted reply becomes a BCX record, has its macro names read over a
' TCP connection, is stored by MAC address and is announced through BCXDeviceAddedEvent. The by-ID
' methods look a controller up in that shared dictionary, which is guarded by SyncLock on each
' access, and then send through SendCommand. Close ends the listener thread.
Imports System.Management
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports ApplicationGlobals.Globals
Imports Remote

''' <summary>
''' Manages topics, macros, etc..
''' </summary>
''' <remarks></remarks>
Public Class BitwiseService

    ''' <summary>
    ''' Used both as the broadcast target in Discover and as the local port the listener binds, so
    ''' the listener only hears datagrams arriving on this port.
    ''' </summary>
    Private Const BcxUdpDiscoveryPort As Integer = 30303

    Private Const BcxDiscoveryCommand As String = "bwc:discover:"
    ''' <summary>
    ''' Upper bound of the index scan in GetBCXMacroList, which asks for indices 1 through 500 one
    ''' at a time.
    ''' </summary>
    Private Const BcxMaxMacros As Integer = 500
    Private Const BcxGetMacroNameHttpCommand As String = "http://{0}/bwc.xml?bwc=bwc:get:macro:{1}:2:" & vbCr
    ''' <summary>
    ''' The format argument is the macro index. For index 7 the command is "bwc:get:macro:7:2:"
    ''' followed by a carriage return.
    ''' </summary>
    Private Const BcxGetMacroNameCommand As String = "bwc:get:macro:{0}:2:" & vbCr
    Private Const BcxGetMacroNameResponse As String = "bwr:macro:"

    'The bitwise moniker will show up BCX-XXXX (XXXX is always the last 4 of the CPU's lan MAC address
    'The last 12 HEX values of that MAC address will always correspond to the CPU's serial number AAAAAAAAFFFF......
    'and can be used to fetch the MAC address with this scheme 
    'This is the best way to walk through the network DNS server to find all BCX's

    'Think bitwise nipped this problem in the bud by defining a UDP discovery protocol - huzzah for them!

    Private DiscoveryInProcess As Boolean = False

    ' Закрывается ли приложение
    Private Closing As Boolean = False

    ' Нить обнаружения
    Private DiscoveryThread As Thread = Nothing

    ' Клиент UDP
    Private duc As UdpClient = Nothing

    ''' <summary>
    ''' Discovered controllers keyed by their MAC address text, so GetBCXListByID expects that text
    ''' as its ID. The discovery thread writes it and callers read it, hence the SyncLock around
    ''' each access.
    ''' </summary>
    Private BCXList As Dictionary(Of String, Bitwise.BCX)


#Region "Events"

    ''' <summary>
    ''' Raised on the discovery thread after the controller's macro list has been read and the
    ''' controller stored, so handlers run off the caller's thread.
    ''' </summary>
    Public Event BCXDeviceAddedEvent(ByVal BCX As Bitwise.BCX)

#End Region

    Public Sub New()
        Me.BCXList = New Dictionary(Of String, Bitwise.BCX)
        ' The listener needs its own thread because UdpClient.Receive blocks until a datagram
        ' arrives.
        DiscoveryThread = New Thread(AddressOf ListenForBCXNotifications)
        DiscoveryThread.Name = "Bitwise Discovery Thread"
        DiscoveryThread.Start()
        Thread.Sleep(10)
    End Sub

    Public Sub Close()
        ' Set first so the listener loop stops once Receive returns. Closing the socket next makes
        ' a pending Receive throw, which ends the thread through its outer Catch.
        Closing = True

        If Not duc Is Nothing Then duc.Close()

        ' Polls up to 11 times at 10 ms, about 110 ms, for the thread to finish on its own before
        ' it is aborted.
        For i As Integer = 0 To 10
            If DiscoveryThread Is Nothing OrElse Not DiscoveryThread.IsAlive Then Exit For
            Thread.Sleep(10)
        Next

        If Not DiscoveryThread Is Nothing AndAlso DiscoveryThread.IsAlive Then
            DiscoveryThread.Abort()
            DiscoveryThread.Join(100)
        End If
    End Sub

    Public Sub Discover()

        Try

            ' Each call broadcasts again, even when an earlier broadcast got no reply. The flag
            ' is cleared by the listener after the first valid reply, or here if sending throws.
            DiscoveryInProcess = True

            ' A separate short-lived client sends the query, so the bound listener socket is only
            ' used for receiving.
            Using d As New UdpClient()
                ' The appSetting BitwiseDiscoveryAddress replaces the broadcast address.
                Dim ep1 As New IPEndPoint(If(System.Configuration.ConfigurationManager.AppSettings("BitwiseDiscoveryAddress") Is Nothing, IPAddress.Broadcast, IPAddress.Parse(System.Configuration.ConfigurationManager.AppSettings("BitwiseDiscoveryAddress"))), BcxUdpDiscoveryPort)
                d.EnableBroadcast = True
                ' The byte count is the string length. This matches the encoded size because ASCII
                ' uses one byte per character.
                d.Send(Encoding.ASCII.GetBytes(BcxDiscoveryCommand), BcxDiscoveryCommand.Length, ep1)
                d.Close()
            End Using

        Catch ex As Exception

            DiscoveryInProcess = False

            Debug.WriteLine("StartDiscovery Exception: " & ex.ToString)

        End Try

    End Sub

    Public Function GetBCXListByID(ByVal BcxID As String) As Bitwise.BCX
        ' Returns Nothing when no controller with that MAC key has been discovered. A Return
        ' inside SyncLock still releases the lock.
        SyncLock Me.BCXList
            If Me.BCXList.ContainsKey(BcxID) Then
                Return Me.BCXList(BcxID)
            End If
        End SyncLock
        Return Nothing
    End Function

    Public Function GetAvailableBCX() As List(Of Bitwise.BCX)
        SyncLock Me.BCXList
            ' ToList copies the values while the lock is held, so callers get a snapshot that
            ' later discoveries do not change.
            Return Me.BCXList.Values.ToList
        End SyncLock
    End Function

    Private Sub ListenForBCXNotifications()

        Try

            duc = New UdpClient()
            ' ReuseAddress has to be set before Bind so the port can be bound while another socket
            ' on the machine also uses it.
            duc.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, 1)
            duc.Client.Bind(New IPEndPoint(IPAddress.Any, BcxUdpDiscoveryPort))
            Dim ep1 As New IPEndPoint(IPAddress.Any, 0)
            Dim buf As Byte()

            Do Until Closing

                ' Receive fills ep1 with the sender's address, which is not used further.
                buf = duc.Receive(ep1)

                Dim r As String = Encoding.ASCII.GetString(buf)
                Debug.WriteLine("Rx: " & r)

                ' Datagrams are ignored unless a Discover call is pending and the text starts with
                ' the "bws:discover" reply prefix.
                If DiscoveryInProcess And r.StartsWith("bws:discover") Then

                    ' For example, a reply "bws:discover:..." splits so that str(0) is "bws" and
                    ' str(1) is "discover". Fields 2 through 12 carry the device data, so at least
                    ' 13 pieces are needed.
                    Dim str() As String = r.Split(":")
                    If str.Length >= 13 Then
                        Try
                            Dim bcx As New Bitwise.BCX()
                            With bcx
                                .Name = str(2)
                                .MACAddress = str(3)
                                .IPAddress = str(4)
                                .TCPPortNumber = str(5)
                                .UDPInPortNumber = str(6)
                                .UDPOutPortNumber = str(7)
                                .Firmware = str(8)
                                .BuildDate = str(9)
                                .BCXType = str(10)
                                .Hardware = str(11)
                                .Description = str(12)
                            End With

                            ' The macro scan runs on the listener thread, so no further datagrams
                            ' are read until it finishes. It can wait up to about 3 seconds for
                            ' each macro index.
                            bcx.Macros = GetBCXMacroList(bcx)
                            SyncLock BCXList
                                ' A controller that is discovered again replaces its old entry, so
                                ' Add never meets a duplicate key.
                                If BCXList.ContainsKey(bcx.MACAddress) Then
                                    BCXList.Remove(bcx.MACAddress)
                                End If
                                BCXList.Add(bcx.MACAddress, bcx)
                            End SyncLock
                            RaiseEvent BCXDeviceAddedEvent(bcx)
                            DiscoveryInProcess = False
                        Catch ex As Exception
                            Debug.WriteLine("ListenForBCXNotifications: malformed discovery reply: " & ex.ToString)
                        End Try
                    Else
                        Debug.WriteLine("ListenForBCXNotifications: malformed discovery reply")
                    End If

                End If

            Loop

        Catch ex As Exception

            Debug.WriteLine("ListenForBCXNotifications Exception: " & ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Returns the reply text only when it starts with ExpectedResponse. When ExpectedResponse is
    ''' Nothing, the command is written and Nothing is returned. Connection or I/O errors are logged
    ''' and also yield Nothing.
    ''' </summary>
    Private Function SendCommand(ByVal b As Bitwise.BCX, ByVal cmd As String, ByVal ExpectedResponse As String) As String
        Try

            'Send them the command
            Using tc As TcpClient = New TcpClient()
                tc.Connect(System.Net.IPAddress.Parse(b.IPAddress), b.TCPPortNumber)

                ' Get a client stream for reading and writing.
                Using stream As NetworkStream = tc.GetStream()

                    stream.Write(Encoding.ASCII.GetBytes(cmd), 0, cmd.Length)

                    'if we are expecting some kind of response
                    If ExpectedResponse IsNot Nothing Then
                        ' Polls 31 times at 100 ms, so the wait for the first bytes is at most
                        ' about 3.1 seconds.
                        For i As Integer = 0 To 30

                            'wait up to 3 seconds for the response
                            If stream.DataAvailable Then
                                Exit For
                            Else
                                Thread.Sleep(100)
                            End If

                        Next

                        If stream.DataAvailable Then
                            ' VB array bounds are inclusive, so this buffer holds
                            ' ReceiveBufferSize + 1 bytes and one Read takes at most
                            ' ReceiveBufferSize of them. Only that single Read is decoded, so the
                            ' reply has to arrive in one chunk.
                            Dim responseData As [Byte]() = New [Byte](tc.ReceiveBufferSize) {}
                            If stream.Read(responseData, 0, tc.ReceiveBufferSize) > 0 Then
                                Dim response As String = Encoding.ASCII.GetString(responseData)
                                If response.StartsWith(ExpectedResponse) Then
                                    Return response
                                End If

                            End If
                        End If
                    End If
                    stream.Close()
                End Using
                tc.Close()
            End Using
        Catch ex As Exception
            Log("Exception in BitwiseService:SendCommand: " & ex.ToString)
        End Try
        Return Nothing
    End Function


    Public Sub SetUserVariable(ByVal BCXID As String, ByVal Index As Integer, ByVal value As Integer)
        Dim b As Bitwise.BCX = Me.GetBCXListByID(BCXID)
        If b IsNot Nothing Then
            Me.SetUserVariable(b, Index, value)
        End If
    End Sub

    Public Sub SetUserVariable(ByVal b As Bitwise.BCX, ByVal Index As Integer, ByVal value As Integer)
        ' The variable index is offset by 57 in the state number, so Index 3 sends
        ' "bwc:set:state:60:" followed by the value. The reply is waited for and matched but not
        ' used.
        SendCommand(b, String.Format("bwc:set:state:{0}:{1}:" & vbCr, 57 + Index, value), "bwr:set:state")
    End Sub

    Public Function GetUserVariable(ByVal b As Bitwise.BCX, ByVal Index As Integer) As Integer
        Try
            ' Reads state 57 + Index and returns the fifth colon-separated field of the reply,
            ' converted implicitly to Integer.
            Dim r As String = SendCommand(b, String.Format("bwc:get:state:{0}:" & vbCr, 57 + Index), "bwr:get:state")
            If r IsNot Nothing Then
                Dim s() As String = r.Split(":")
                Return s(4)
            Else
                ' Sends the missing-reply case into the Catch so it is logged. The function then
                ' ends without Return and yields 0, the Integer default.
                Throw New Exception()
            End If
        Catch ex As Exception
            Log(String.Format("Unable to get user variable {0} on BCX:{1}", Index, b.Name))
        End Try

    End Function

    ''' <summary>
    ''' Does nothing when the ID is not a discovered MAC key.
    ''' </summary>
    Public Sub ExecuteMacro(ByVal BcxID As String, ByVal Index As Integer)
        Dim b As Bitwise.BCX = Me.GetBCXListByID(BcxID)
        If b IsNot Nothing Then
            Me.ExecuteMacro(b, Index)
        End If
    End Sub

    Public Sub ExecuteMacro(ByVal b As Bitwise.BCX, ByVal Index As Integer)
        ' No response is expected, so SendCommand returns right after the write.
        SendCommand(b, String.Format("bwc:macro:{0}:" & vbCr, Index), Nothing)
    End Sub

    ''' <summary>
    ''' Keeps one TCP connection open and asks for macro names by index in order. It stops at the
    ''' first NAK, short reply or index with no reply, and returns whatever it has gathered even if
    ''' the connection fails partway.
    ''' </summary>
    Private Function GetBCXMacroList(ByVal b As Bitwise.BCX) As ArrayList
        Dim macros As New ArrayList
        Try

            'Ask the BCX for its macro names
            Using tc As TcpClient = New TcpClient()
                tc.Connect(System.Net.IPAddress.Parse(b.IPAddress), b.TCPPortNumber)

                ' Get a client stream for reading and writing.
                Using stream As NetworkStream = tc.GetStream()

                    For c As Integer = 1 To BcxMaxMacros

                        'bwc:get:macro:1:2:
                        Dim clist As String = String.Format(BcxGetMacroNameCommand, c)

                        stream.Write(Encoding.ASCII.GetBytes(clist), 0, clist.Length)
                        ' The same 31 × 100 ms wait as in SendCommand, applied to each macro
                        ' index.
                        For i As Integer = 0 To 30

                            'wait up to 3 seconds for the response
                            If stream.DataAvailable Then
                                Exit For
                            Else
                                Thread.Sleep(100)
                            End If

                        Next

                        Try

                            If stream.DataAvailable Then
                                Dim responseData As [Byte]() = New [Byte](tc.ReceiveBufferSize) {}
                                If stream.Read(responseData, 0, tc.ReceiveBufferSize) > 0 Then

                                    Dim res As String = Encoding.ASCII.GetString(responseData)
                                    Dim resArray() = res.Split(":")
                                    ' A NAK reply ends the scan early. A timeout with no data
                                    ' also ends the scan.
                                    If Not resArray(0) = "NAK" AndAlso resArray.Length >= 4 Then
                                        ' A reply without the name field adds no macro.
                                        If resArray.Length >= 5 Then
                                            ' For example, a reply "bwr:macro:7:2:Lights" takes
                                            ' Index from field 2, the 7, and Name from field 4.
                                            ' Index is set from text by implicit conversion.
                                            Dim mm As New Bitwise.BCXMacro
                                            With mm
                                                .Name = resArray(4)
                                                .Index = resArray(2)
                                            End With
                                            macros.Add(mm)
                                            Log("BitwiseService: Discovered Macro: " & mm.Name & " at location: " & mm.Index)
                                        End If
                                    Else
                                        'hit end of list
                                        Exit For
                                    End If

                                End If
                            Else
                                'no reply within the wait, stop asking
                                Exit For
                            End If
                        Catch ex As SocketException
                            ' An exception for one index is logged, and the scan moves on to the
                            ' next index rather than stopping.
                            Log("Socket Exception in BitwiseService:GetBCXMacroList: " & ex.ToString)
                        Catch ex As Exception
                            Log("Exception in BitwiseService:GetBCXMacroList: " & ex.ToString)

                        End Try
                    Next

                    stream.Close()
                End Using

                tc.Close()
            End Using

        Catch ex As Exception
            Log("Exception in BitwiseService:GetBCXMacroList: " & ex.ToString)
        End Try

        Return macros
    End Function

End Class
