Imports System
Imports System.IO
Imports System.Xml.Serialization

Namespace Bitwise
#Region "Bitwise Event"

    ''' <summary>
    ''' Fields are public so serializers read and write them directly. The initializers below run
    ''' before the constructor body on every new instance.
    ''' </summary>
    <Serializable()> _
    Public Class BitwiseEvent

        ''' <summary>
        ''' A value of True (default) allows the bitwise variable to be used as an event trigger
        ''' A value of False suppresses firing of the bitwise event.
        ''' </summary>
        Public Enabled As Boolean = True

        ''' <summary>
        ''' Determines whether to treat the bitwise variable as a trigger for a particular zone or source or as 
        ''' a data point for the zone or source. NOTE: for internally generated zone and source variables, this 
        ''' name identifies the zone or source's ID number. This allows sources to be renamed without having to pass this info back
        ''' </summary>
        Public ZoneEventType As BitwiseEventTypeEnum = BitwiseEventTypeEnum.None

        ''' <summary>
        ''' BcxID has no initializer, so it stays Nothing until assigned.
        ''' </summary>
        Public BcxID As String

        ''' <summary>
        ''' Intuitive macro number that corresponds to it's definition in the remote BCX program
        ''' Allows macros to be moved around in the remote BCX program without affecting the VarID.
        ''' </summary>
        Public MacroNum As Integer = 0

        ''' <summary>
        ''' ONLY IF ZoneEventType is one of BitwiseEventTypeEnum.SourceLevel, BitwiseEventTypeEnum.ZoneLevel:
        ''' Identifies a specific zone/source ID this variable pertains to
        ''' </summary>
        Public ZoneOrSourceID As Integer = -1

        ''' <summary>
        ''' The BCX Program variable associated with this bitwise event
        ''' Note that the VarID +1 is the expected setting for this event
        ''' For example, when Database.Zones(1).ActiveState = 2, the remote's stream mode is DAB.
        ''' This event's VarID is 12 to allow subscripted array designations in the BCX program
        ''' Note the following mapping between a machine's physical inputs and outputs (BinaryIO) 
        ''' and the equivalent bitwise variable used in the BCX program:
        '''   BinaryIO(0) -> BVar(1)
        '''   BinaryIO(1) -> BVar(2)
        '''   BinaryIO(2) -> BVar(3)
        ''' Therefore: Database.Zones(2).Binaryio(0) = BVar(12)
        ''' So going from a binary number to a corresponding Integer VarID requires the following formula:
        ''' BVar(VarID) = (Database.Zones(x).Binaryio(y) \ (2 ^ y)) + 1
        ''' where x is the zone ID in question, and y is the bit in question (either 0 or 1)
        '''   if y = 0, bvar(Varid) = 12
        '''   if y = 1, bvar(VarID) = 13
        ''' VarID =  (x * 10) + y
        ''' Therefore, if X = 1 and Y = 0, VarID = 10
        ''' if X = 1 and Y = 1, VarID = 11
        ''' if X = 2 and Y = 0, VarID = 12
        ''' if X = 2 and Y = 1, VarID = 13
        ''' So going from a Varid to an x and y value for a particular zone looks like this:
        ''' x = int(Varid\10)
        ''' y = varid-(x*10) 
        ''' x = 1 and y = 0; varid = 10
        ''' x = 1 and y = 1; varid = 11
        ''' x = 2 and y = 0; varid = 12
        ''' x = 2 and y = 1; varid = 13
        ''' </summary>
        Public VarID As Integer = 0

        ''' <summary>
        ''' The initializers leave Enabled True, ZoneOrSourceID -1 (no zone or source), and MacroNum
        ''' and VarID 0. This constructor keeps a public parameterless one available to serializers.
        ''' </summary>
        Sub New()

        End Sub

    End Class
#End Region
#Region "BCX List"

    ''' <summary>
    ''' One macro of a BCX program: its index in the program and its name.
    ''' </summary>
    <Serializable()> _
    Public Class BCXMacro
        Public Index As Integer
        Public Name As String
    End Class

    ''' <summary>
    ''' Name and MACAddress are plain pass-through properties. XML serialization writes them like
    ''' the public fields. Binary serialization stores the private fields _Name and _MACAddress
    ''' instead, so renaming those breaks data saved earlier.
    ''' </summary>
    <Serializable()> _
    Public Class BCX

        Public Property MACAddress() As String
            Get
                Return _MACAddress
            End Get
            Set(ByVal Value As String)
                _MACAddress = Value
            End Set
        End Property


        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal Value As String)
                _Name = Value
            End Set
        End Property

        ''' <summary>
        ''' Addresses and port numbers are stored as given, with no range or format check. Ports
        ''' read 0 until assigned.
        ''' </summary>
        Public IPAddress As String
        Public TCPPortNumber As Integer
        Public UDPInPortNumber As Integer
        Public UDPOutPortNumber As Integer

        Public Firmware As String
        Public BuildDate As String
        Public BCXType As String
        Public Hardware As String
        Public Description As String
        ''' <summary>
        ''' Macros stays Nothing until assigned, so check it before enumerating.
        ''' </summary>
        Public Macros As ArrayList

        Sub New()

        End Sub

        Private _Name As String
        Private _MACAddress As String

    End Class

#End Region

End Namespace
