Imports System.Collections
Imports System.IO
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Messaging

''' <summary>
''' Client sink chain for the Remoting HttpChannel: the binary formatter, then a sink that reads each
''' reply to its end. Under Mono the SOAP formatter cannot read back a Date field (LicenseSettings.InstallDate),
''' and the binary formatter stops before the end of the reply, so the HTTP connection is never released and
''' the third call waits forever for a free one. The server's default HttpChannel answers binary requests.
''' </summary>
Public Class BinaryClientSinks
    Public Shared Function Create() As IClientChannelSinkProvider
        Dim formatter As New BinaryClientFormatterSinkProvider()
        formatter.Next = New ReplyReaderProvider()
        Return formatter
    End Function

    Private Class ReplyReaderProvider
        Implements IClientChannelSinkProvider
        Private nextProvider As IClientChannelSinkProvider

        Public Property [Next] As IClientChannelSinkProvider Implements IClientChannelSinkProvider.Next
            Get
                Return nextProvider
            End Get
            Set(value As IClientChannelSinkProvider)
                nextProvider = value
            End Set
        End Property

        Public Function CreateSink(channel As IChannelSender, url As String, remoteChannelData As Object) As IClientChannelSink Implements IClientChannelSinkProvider.CreateSink
            Return New ReplyReader(nextProvider.CreateSink(channel, url, remoteChannelData))
        End Function
    End Class

    Private Class ReplyReader
        Implements IClientChannelSink
        Private ReadOnly nextSink As IClientChannelSink

        Public Sub New(nextSink As IClientChannelSink)
            Me.nextSink = nextSink
        End Sub

        Public ReadOnly Property NextChannelSink As IClientChannelSink Implements IClientChannelSink.NextChannelSink
            Get
                Return nextSink
            End Get
        End Property

        Public ReadOnly Property Properties As IDictionary Implements IChannelSinkBase.Properties
            Get
                Return nextSink.Properties
            End Get
        End Property

        Public Sub ProcessMessage(msg As IMessage, requestHeaders As ITransportHeaders, requestStream As Stream, ByRef responseHeaders As ITransportHeaders, ByRef responseStream As Stream) Implements IClientChannelSink.ProcessMessage
            nextSink.ProcessMessage(msg, requestHeaders, requestStream, responseHeaders, responseStream)
            Dim reply As New MemoryStream()
            responseStream.CopyTo(reply)
            responseStream.Close()
            reply.Position = 0
            responseStream = reply
        End Sub

        Public Sub AsyncProcessRequest(sinkStack As IClientChannelSinkStack, msg As IMessage, headers As ITransportHeaders, stream As Stream) Implements IClientChannelSink.AsyncProcessRequest
            nextSink.AsyncProcessRequest(sinkStack, msg, headers, stream)
        End Sub

        Public Sub AsyncProcessResponse(sinkStack As IClientResponseChannelSinkStack, state As Object, headers As ITransportHeaders, stream As Stream) Implements IClientChannelSink.AsyncProcessResponse
            sinkStack.AsyncProcessResponse(headers, stream)
        End Sub

        Public Function GetRequestStream(msg As IMessage, headers As ITransportHeaders) As Stream Implements IClientChannelSink.GetRequestStream
            Return nextSink.GetRequestStream(msg, headers)
        End Function
    End Class
End Class
