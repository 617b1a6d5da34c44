Imports System.IO.Ports
Imports System.Configuration

Namespace SerialInterface

    ''' <summary>
    ''' COM port over System.IO.Ports.SerialPort. A reader thread passes every byte received to
    ''' RxByte; a read failure is reported through RxException. The port name is "COM" and the
    ''' number, unless the SerialPortNameFormat setting gives another pattern ({0} = the number).
    ''' </summary>
    Public Class DotNetSerialPort
        Inherits SerialPortBase

        Private _Port As SerialPort
        Private _COMPort As Integer
        Private ReaderThread As Threading.Thread
        Private Closing As Boolean

        Public Sub New(ByVal COMPort As Integer, ByVal Baud As Integer, ByVal HS As Handshake)
            MyBase.New(COMPort, Baud, HS)
            _COMPort = COMPort
            ' Framing is fixed at no parity, 8 data bits and 1 stop bit, and the properties below
            ' can change it.
            _Port = New SerialPort(PortName(COMPort), Baud, Parity.None, 8, StopBits.One)
            _Port.Handshake = HS
            ' The 500 ms timeout wakes a blocked read often enough for ReadLoop to see Closing.
            _Port.ReadTimeout = 500
        End Sub

        ''' <summary>
        ''' Shared so OriginalSerialPort builds the same name. With no setting or an empty one, port
        ''' 3 gives "COM3". A setting of "/dev/ttyS{0}" gives "/dev/ttyS3".
        ''' </summary>
        Public Shared Function PortName(ByVal COMPort As Integer) As String
            Dim Format As String = ConfigurationManager.AppSettings("SerialPortNameFormat")
            If Format Is Nothing OrElse Format.Length = 0 Then Format = "COM{0}"
            Return String.Format(Format, COMPort)
        End Function

        ''' <summary>
        ''' Each property reads or writes the matching SerialPort setting directly, so the values in
        ''' use are whatever _Port holds.
        ''' </summary>
        Public Overrides Property BaudRate() As Integer
            Get
                Return _Port.BaudRate
            End Get
            Set(ByVal value As Integer)
                _Port.BaudRate = value
            End Set
        End Property

        Public Overrides Property COMPort() As Integer
            Get
                Return _COMPort
            End Get
            Set(ByVal value As Integer)
                _COMPort = value
                ' SerialPort throws if the name is changed while the port is open, so a new number
                ' is normally set between Close and Open.
                _Port.PortName = PortName(value)
            End Set
        End Property

        Public Overrides Property DataBits() As Integer
            Get
                Return _Port.DataBits
            End Get
            Set(ByVal value As Integer)
                _Port.DataBits = value
            End Set
        End Property

        Public Overrides Property Handshake() As Handshake
            Get
                Return _Port.Handshake
            End Get
            Set(ByVal value As Handshake)
                _Port.Handshake = value
            End Set
        End Property

        Public Overrides Property Parity() As Parity
            Get
                Return _Port.Parity
            End Get
            Set(ByVal value As Parity)
                _Port.Parity = value
            End Set
        End Property

        Public Overrides Property StopBits() As StopBits
            Get
                Return _Port.StopBits
            End Get
            Set(ByVal value As StopBits)
                _Port.StopBits = value
            End Set
        End Property

        Public Overrides Function Online() As Boolean
            Return _Port.IsOpen
        End Function

        ''' <summary>
        ''' On failure the SerialPort object is kept as it is, so Open can be called again after the
        ''' cause is cleared.
        ''' </summary>
        Public Overrides Function Open() As Boolean
            Try
                _Port.Open()
                Closing = False
                ReaderThread = New Threading.Thread(AddressOf ReadLoop)
                ReaderThread.IsBackground = True
                ReaderThread.Name = "Serial Port Reader " & _Port.PortName
                ReaderThread.Start()
                Return True
            Catch ex As Exception
                ApplicationGlobals.Globals.Log("DotNetSerialPort.Open " & _Port.PortName & ": " & ex.Message)
                Return False
            End Try
        End Function

        Private Sub ReadLoop()
            Dim Buffer(255) As Byte
            ' Each pass reads whatever has arrived, up to 256 bytes, and hands the bytes to the
            ' base class one at a time in order.
            Do While Not Closing
                Try
                    Dim Count As Integer = _Port.BaseStream.Read(Buffer, 0, Buffer.Length)
                    For i As Integer = 0 To Count - 1
                        RxByteReceived(Buffer(i))
                    Next
                Catch ex As TimeoutException
                Catch ex As Exception
                    ' Any other error is passed on unless Close caused it, and reading then stops.
                    ' Bytes are not delivered again until the port is closed and opened once more.
                    If Not Closing Then RxExceptionRaised("DotNetSerialPort " & _Port.PortName & ": " & ex.Message)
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
                ' Throws when the port is not open, so the caller gets False and a log entry.
                _Port.Write(Buffer, 0, Count)
                Return True
            Catch ex As Exception
                ApplicationGlobals.Globals.Log("DotNetSerialPort.SendCommand " & _Port.PortName & ": " & ex.Message)
                Return False
            End Try
        End Function

        Public Overrides Sub Flush()
            ' Checked because BaseStream throws on a closed port.
            If _Port.IsOpen Then _Port.BaseStream.Flush()
        End Sub

        Public Overrides Sub Close()
            ' Set before the port closes so the read error this causes is not raised as
            ' RxException. The join waits up to one second, which covers one 500 ms read timeout.
            Closing = True
            If _Port.IsOpen Then _Port.Close()
            If ReaderThread IsNot Nothing Then ReaderThread.Join(1000)
        End Sub
    End Class

End Namespace
