' Holds one outgoing device command: a private copy of the message bytes, its declared size, a
' send flag, a post-command delay and a sequence ID assigned when the element is built.
' WaitForAck, AckTimeout, InProcess and ResponseData hold their type defaults until they are set
' through their properties.
Namespace AVMatrixSwitch
  ''' <summary>
  ''' Used in the AVSerialDevice Send Queue.  Is an internal structure and should not be used outside of 
  ''' AVSerialDevice and AVTCPDevice.
  ''' </summary>
  ''' <remarks></remarks>
  Public Class QueueElement

#Region "Private Variables"
    Private _Message As Byte()
    Private _SizeOfMessage As Integer
    Private _Send As Boolean
    Private _ID As Integer
    Private _WaitTime As Integer
    Private _WaitForAck As Boolean
    Private _AckTimeout As Integer
    Private _InProcess As Boolean
    Private _ResponseData As String


    ''' <summary>
    ''' This is the shared counter behind ID. Every write to it happens under _UniqueIDLock, so
    ''' elements built on different threads never receive the same number.
    ''' </summary>
    Shared _UniqueID As Integer = 0
    Private Shared ReadOnly _UniqueIDLock As New Object()


#End Region

#Region "Constructor"
    Public Sub New(ByVal Message As Byte(), ByVal Size As Integer, ByVal Send As Boolean)
      ' The post-command delay defaults to 100.
      InitQueueElem(Message, Size, Send, 100)
    End Sub

    Public Sub New(ByVal Message As Byte(), ByVal Size As Integer, ByVal Send As Boolean, ByVal WaitTime As Integer)
      InitQueueElem(Message, Size, Send, WaitTime)
    End Sub

    Private Sub InitQueueElem(ByVal Message As Byte(), ByVal Size As Integer, ByVal Send As Boolean, ByVal WaitTime As Integer)
      ' Clone copies the array, so later changes to the caller's buffer do not alter the queued
      ' bytes. A Nothing message throws here. Size is stored as given and is not checked against
      ' the array length.
      _Message = CType(Message.Clone(), Byte())
      _Send = Send
      _SizeOfMessage = Size
      _WaitTime = WaitTime
      SyncLock _UniqueIDLock
        _UniqueID += 1
        ' IDs count up from 1 in the order the elements are created, across all instances.
        _ID = _UniqueID
      End SyncLock
    End Sub

#End Region

#Region "Properties"
    Public Property AckTimeout() As Integer
      Get
        Return _AckTimeout
      End Get
      Set(ByVal value As Integer)
        _AckTimeout = value
      End Set
    End Property

    Public Property InProcess() As Boolean
      Get
        Return _InProcess
      End Get
      Set(ByVal value As Boolean)
        _InProcess = value
      End Set
    End Property

    Public Property PostCommandDelay() As Integer
      Get
        Return _WaitTime
      End Get
      Set(ByVal value As Integer)
        _WaitTime = value
      End Set
    End Property
    Public Property ResponseData() As String
      Get
        Return _ResponseData
      End Get
      Set(ByVal value As String)
        _ResponseData = value
      End Set
    End Property
    Public ReadOnly Property Size() As Integer
      Get
        Return _SizeOfMessage
      End Get
    End Property
    ''' <summary>
    ''' Returns the internal copy itself, so any change made through this array changes the queued
    ''' bytes.
    ''' </summary>
    Public ReadOnly Property Message() As Byte()
      Get
        Return _Message
      End Get
    End Property
    Public ReadOnly Property Send() As Boolean
      Get
        Return _Send
      End Get
    End Property
    Public ReadOnly Property ID() As Integer
      Get
        Return _ID
      End Get
    End Property

    Public Property WaitForAck() As Boolean
      Get
        Return _WaitForAck
      End Get
      Set(ByVal value As Boolean)
        _WaitForAck = value
      End Set
    End Property
#End Region

  End Class
End Namespace
