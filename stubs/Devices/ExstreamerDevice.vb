' Stand-in for a Barix Exstreamer network audio player, which can't be had here. A plain device
' on 127.0.0.1: it accepts connections on its command port and its streaming port, logs each
' command it is sent (commands end with a 0 byte; an empty one is skipped) and counts the audio
' bytes streamed to it.
Imports System.Collections.Generic
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Class ExstreamerDevice
    Implements IDisposable

    Private ReadOnly CommandListener As New TcpListener(IPAddress.Loopback, 0)
    Private ReadOnly StreamListener As New TcpListener(IPAddress.Loopback, 0)
    Private ReadOnly _Commands As New List(Of String)
    Private _StreamedBytes As Long

    Public Sub New()
        CommandListener.Start()
        StreamListener.Start()
        Accept(CommandListener, True)
        Accept(StreamListener, False)
    End Sub

    Public ReadOnly Property CommandPort() As Integer
        Get
            Return CType(CommandListener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Public ReadOnly Property StreamPort() As Integer
        Get
            Return CType(StreamListener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    ''' <summary>The commands received so far, in order.</summary>
    Public Function Commands() As String()
        SyncLock _Commands
            Return _Commands.ToArray()
        End SyncLock
    End Function

    Public ReadOnly Property StreamedBytes() As Long
        Get
            Return Threading.Interlocked.Read(_StreamedBytes)
        End Get
    End Property

    Private Sub Accept(ByVal listener As TcpListener, ByVal commandPort As Boolean)
        listener.BeginAcceptTcpClient(Sub(ar)
                                          Dim client As TcpClient
                                          Try
                                              client = listener.EndAcceptTcpClient(ar)
                                          Catch ex As Exception
                                              Return ' stopped
                                          End Try
                                          Accept(listener, commandPort)
                                          Dim t As New Threading.Thread(Sub() Serve(client, commandPort))
                                          t.IsBackground = True
                                          t.Start()
                                      End Sub, Nothing)
    End Sub

    Private Sub Serve(ByVal client As TcpClient, ByVal commandPort As Boolean)
        Dim pending As New List(Of Byte)
        Dim buf(4095) As Byte
        Try
            Using client
                Dim s As NetworkStream = client.GetStream()
                Do
                    Dim n As Integer = s.Read(buf, 0, buf.Length)
                    If n <= 0 Then Exit Do
                    If Not commandPort Then
                        Threading.Interlocked.Add(_StreamedBytes, n)
                        Continue Do
                    End If
                    For i As Integer = 0 To n - 1
                        If buf(i) = 0 Then
                            If pending.Count = 0 Then Continue For ' a lone 0 byte is no command
                            SyncLock _Commands
                                _Commands.Add(Encoding.ASCII.GetString(pending.ToArray()))
                            End SyncLock
                            pending.Clear()
                        Else
                            pending.Add(buf(i))
                        End If
                    Next
                Loop
            End Using
        Catch ex As Exception
            ' the player closed the connection
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CommandListener.Stop()
        StreamListener.Stop()
    End Sub
End Class
