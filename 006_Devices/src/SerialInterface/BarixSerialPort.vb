Imports System.Net
Imports System.Net.Sockets
Imports System.Configuration

Namespace SerialInterface

    ''' <summary>
    ''' A serial port reached through a Barix serial-to-TCP gateway: a TCP connection to the
    ''' gateway's address on its serial port (12302, or the BarixSerialTcpPort setting). The baud
    ''' rate and handshake are set on the gateway itself and are only kept here. A reader thread
    ''' passes every byte received to RxByte.
    ''' </summary>
    Public Class BarixSerialPort
        Implements IDisposable

        ''' <summary>
        ''' Raised on the reader thread, once for each byte and in the order received, so a handler
        ''' runs on that thread and the next read waits until it returns.
        ''' </summary>
        Public Event RxByte(ByVal ByteReceived As Byte)

        Private _Address As IPAddress
        ''' <summary>
        ''' Default gateway port; the constructor replaces it when the BarixSerialTcpPort setting is
        ''' present.
        ''' </summary>
        Private _TcpPort As Integer = 12302
        Private _BaudRate As Integer
        Private _Handshake As CommBase.Handshake
        Private _Client As TcpClient
        Private _Stream As NetworkStream
        Private ReaderThread As Threading.Thread
        ''' <summary>
        ''' Set by Dispose before the client is closed, so the exception this makes in the blocked
        ''' reader is not logged as a failure.
        ''' </summary>
        Private Closing As Boolean

        Public Sub New(ByVal Address As IPAddress, ByVal Baud As Integer)
            Me.New(Address, Baud, CommBase.Handshake.None)
        End Sub

        Public Sub New(ByVal Address As IPAddress, ByVal Baud As Integer, ByVal HS As CommBase.Handshake)
            _Address = Address
            _BaudRate = Baud
            _Handshake = HS
            ' CInt throws on a setting that is not a number, so a bad value makes the constructor
            ' fail rather than fall back to 12302.
            If ConfigurationManager.AppSettings("BarixSerialTcpPort") IsNot Nothing Then
                _TcpPort = CInt(ConfigurationManager.AppSettings("BarixSerialTcpPort"))
            End If
        End Sub

        Public ReadOnly Property BaudRate() As Integer
            Get
                Return _BaudRate
            End Get
        End Property

        Public ReadOnly Property Online() As Boolean
            Get
                ' TcpClient.Connected reflects the socket state as of its last operation, so this
                ' can stay True after the gateway drops the link until a read or write finds out.
                Return _Client IsNot Nothing AndAlso _Client.Connected
            End Get
        End Property

        ''' <summary>
        ''' Connects synchronously. Any failure is logged and Dispose is called, which leaves
        ''' _Client Nothing so Online reports False, and the method returns False.
        ''' </summary>
        Public Function Open() As Boolean
            Try
                _Client = New TcpClient()
                _Client.Connect(_Address, _TcpPort)
                _Stream = _Client.GetStream()
                ' Cleared before the reader starts, because an earlier Dispose left it True and
                ' the new loop would otherwise exit at once.
                Closing = False
                ReaderThread = New Threading.Thread(AddressOf ReadLoop)
                ReaderThread.IsBackground = True
                ReaderThread.Name = "Barix Serial Port Reader " & _Address.ToString
                ReaderThread.Start()
                Return True
            Catch ex As Exception
                ApplicationGlobals.Globals.Log(String.Format("BarixSerialPort.Open {0}:{1}: {2}", _Address, _TcpPort, ex.Message))
                Dispose()
                Return False
            End Try
        End Function

        Private Sub ReadLoop()
            Dim Buffer(255) As Byte
            Try
                Do While Not Closing
                    ' Blocks until at least one byte arrives and returns up to 256. A count of 0
                    ' means the gateway closed the connection, which ends the loop and the thread.
                    Dim Count As Integer = _Stream.Read(Buffer, 0, Buffer.Length)
                    If Count = 0 Then Exit Do
                    For i As Integer = 0 To Count - 1
                        RaiseEvent RxByte(Buffer(i))
                    Next
                Loop
            Catch ex As Exception
                If Not Closing Then ApplicationGlobals.Globals.Log("BarixSerialPort read: " & ex.Message)
            End Try
        End Sub

        Public Function SendCommand(ByVal Command As String) As Boolean
            ' Encoding.ASCII turns any character above 127 into "?"; for example "AB" becomes the
            ' two bytes 65 and 66.
            Dim Bytes() As Byte = Text.Encoding.ASCII.GetBytes(Command)
            Return SendCommand(Bytes, Bytes.Length)
        End Function

        Public Function SendCommand(ByVal Buffer() As Byte, ByVal Count As Integer) As Boolean
            Try
                ' Before Open or after Dispose _Stream is Nothing, so the call throws, and the
                ' exception is logged and reported as False.
                _Stream.Write(Buffer, 0, Count)
                Return True
            Catch ex As Exception
                ApplicationGlobals.Globals.Log("BarixSerialPort.SendCommand: " & ex.Message)
                Return False
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Does not wait for the reader thread. Closing is set first so the read that fails
            ' when the client closes ends quietly.
            Closing = True
            If _Client IsNot Nothing Then
                _Client.Close()
                _Client = Nothing
            End If
            _Stream = Nothing
        End Sub
    End Class

End Namespace
