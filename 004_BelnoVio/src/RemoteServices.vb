Imports System.Runtime
Imports System.Runtime.Serialization

''' <summary>
''' IP Multicast info
''' </summary>
''' <remarks></remarks>
<Runtime.Serialization.DataContract(Namespace:="http://LanraLor.com/WebService/2009/07")> _
Public Class IPMulticastGroupInfo
    ''' <summary>
    ''' Address and port are stored as given. The string is not parsed here, and an unset port
    ''' serializes as 0.
    ''' </summary>
    Private _IPAddress As String


    <DataMember()> _
    Public Property IPAddress() As String
        Get
            Return Me._IPAddress
        End Get
        Set(ByVal value As String)
            Me._IPAddress = value
        End Set
    End Property


    Private _PortNumber As Integer

    <DataMember()> _
    Public Property PortNumber() As Integer
        Get
            Return Me._PortNumber
        End Get
        Set(ByVal value As Integer)
            Me._PortNumber = value
        End Set
    End Property

End Class

''' <summary>
''' Infomation about cached images that can be used to so that client applications can evict
''' any of their cached images that are no longer needed.
''' </summary>
<Runtime.Serialization.DataContract(Namespace:="http://LanraLor.com/WebService/2009/07")> _
Public Class ImageCacheInfo
    Private _TotalItems As Integer

    <DataMember()> _
    Public Property TotalItems() As Integer
        Get
            Return Me._TotalItems
        End Get
        Set(ByVal value As Integer)
            Me._TotalItems = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored array itself, so changing an element changes this object.
    ''' TotalItems is a separate member, and nothing here keeps it equal to the array's length.
    ''' </summary>
    Private _ImageIDList As String()

    <DataMember()> _
    Public Property ImageIDList() As String()
        Get
            Return Me._ImageIDList
        End Get
        Set(ByVal value As String())
            Me._ImageIDList = value
        End Set
    End Property
End Class
