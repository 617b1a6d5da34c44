Imports System.IO
Imports System.IO.Ports

Namespace SerialInterface

    ''' <summary>
    ''' The older port: the device is opened as a plain file stream (the same port name as
    ''' DotNetSerialPort) and used with the line settings it already has; the baud rate, handshake
    ''' and framing given here are kept but not applied. A reader thread passes every byte received
    ''' to RxByte; a read failure is reported through RxException.
    ''' </summary>
    Public Class OriginalSerialPort
        Inherits SerialPortBase

        ''' <summary>
        ''' Nothing whenever the port is closed or Open failed; Online and Flush test exactly this.
        ''' </summary>
        Private _Stream As FileStream
        Private _COMPort As Integer
        Private _BaudRate As Integer
        ''' <summary>
        ''' The framing fields start at 8 data bits, no parity and 1 stop bit. They, the baud rate
        ''' and the handshake are only returned by the properties and are never applied to the
        ''' device.
        ''' </summary>
        Private _DataBits As Integer = 8
        Private _Handshake As Handshake
        Private _Parity As Parity = Parity.None
        Private _StopBits As StopBits = StopBits.One
        Private ReaderThread As Threading.Thread
        Private Closing As Boolean

        Public Sub New(ByVal COMPort As Integer, ByVal Baud As Integer, ByVal HS As Handshake)
            MyBase.New(COMPort, Baud, HS)
            _COMPort = COMPort
            _BaudRate = Baud
            _Handshake = HS
        End Sub

        Public Overrides Property BaudRate() As Integer
            Get
                Return _BaudRate
            End Get
            Set(ByVal value As Integer)
                _BaudRate = value
            End Set
        End Property

        Public Overrides Property COMPort() As Integer
            Get
                Return _COMPort
            End Get
            Set(ByVal value As Integer)
                ' Only stored. It takes effect at the next Open, which builds the device name from
                ' it.
                _COMPort = value
            End Set
        End Property

        Public Overrides Property DataBits() As Integer
            Get
                Return _DataBits
            End Get
            Set(ByVal value As Integer)
                _DataBits = value
            End Set
        End Property

        Public Overrides Property Handshake() As Handshake
            Get
                Return _Handshake
            End Get
            Set(ByVal value As Handshake)
                _Handshake = value
            End Set
        End Property

        Public Overrides Property Parity() As Parity
            Get
                Return _Parity
            End Get
            Set(ByVal value As Parity)
                _Parity = value
            End Set
        End Property

        Public Overrides Property StopBits() As StopBits
            Get
                Return _StopBits
            End Get
            Set(ByVal value As StopBits)
                _StopBits = value
            End Set
        End Property

        ''' <summary>
        ''' True from a successful Open until Close, even if the device stops answering in between.
        ''' </summary>
        Public Overrides Function Online() As Boolean
            Return _Stream IsNot Nothing
        End Function

        Public Overrides Function Open() As Boolean
            ' Port 3 gives "COM3", and with a backslash path separator this becomes "\\.\COM3".
            ' Names such as "/dev/ttyS3" that do not start with COM are used unchanged.
            Dim Name As String = DotNetSerialPort.PortName(_COMPort)
            Try
                ' Windows opens a COM device under the \\.\ prefix.
                If Name.StartsWith("COM", StringComparison.OrdinalIgnoreCase) AndAlso Path.DirectorySeparatorChar = "\"c Then Name = "\\.\" & Name
                ' FileShare.None opens the device exclusively. A buffer size of 1 turns off
                ' FileStream buffering, so each Read and Write goes straight to the device.
                _Stream = New FileStream(Name, FileMode.Open, FileAccess.ReadWrite, FileShare.None, 1)
                Closing = False
                ReaderThread = New Threading.Thread(AddressOf ReadLoop)
                ReaderThread.IsBackground = True
                ReaderThread.Name = "Serial Port Reader " & Name
                ReaderThread.Start()
                Return True
            Catch ex As Exception
                ApplicationGlobals.Globals.Log("OriginalSerialPort.Open " & Name & ": " & ex.Message)
                ' Cleared so Online reports False after a failed Open.
                _Stream = Nothing
                Return False
            End Try
        End Function

        Private Sub ReadLoop()
            Dim Buffer(255) As Byte
            Do While Not Closing
                Try
                    Dim Count As Integer = _Stream.Read(Buffer, 0, Buffer.Length)
                    ' When a read returns nothing, the loop pauses 10 ms and tries again rather
                    ' than spinning. With a count of 0 the loop below does nothing.
                    If Count = 0 Then Threading.Thread.Sleep(10)
                    For i As Integer = 0 To Count - 1
                        RxByteReceived(Buffer(i))
                    Next
                Catch ex As Exception
                    ' The message names the port as "COM" and the number, whatever name format was
                    ' used to open it.
                    If Not Closing Then RxExceptionRaised("OriginalSerialPort COM" & _COMPort & ": " & ex.Message)
                    Exit Do
                End Try
            Loop
        End Sub

        Public Overrides Function SendCommand(ByVal Command As String) As Boolean
            Dim Bytes() As Byte = Text.Encoding.ASCII.GetBytes(Command)
            Return SendCommand(Bytes, Bytes.Length)
        End Function

        Public Overrides Function SendCommand(ByVal Buffer() As Byte, ByVal Count As Integer) As Boolean
            Try
                _Stream.Write(Buffer, 0, Count)
                ' Flushed on every send so the bytes are not held back in the stream.
                _Stream.Flush()
                Return True
            Catch ex As Exception
                ApplicationGlobals.Globals.Log("OriginalSerialPort.SendCommand COM" & _COMPort & ": " & ex.Message)
                Return False
            End Try
        End Function

        Public Overrides Sub Flush()
            ' Does nothing when the port is not open.
            If _Stream IsNot Nothing Then _Stream.Flush()
        End Sub

        Public Overrides Sub Close()
            ' Set first, so that when the reader fails on the closed stream or the cleared field,
            ' the error ends the loop without being reported. The reader thread is not waited for.
            Closing = True
            If _Stream IsNot Nothing Then
                _Stream.Close()
                _Stream = Nothing
            End If
        End Sub
    End Class

End Namespace
