Imports System.Runtime.Serialization

''' <summary>
''' The fault error numbers from previous Cynenix releases.
''' The actual ranges reserved for the LanraLor server are 7000 through 7999.
''' </summary>
<DataContract()> _
Public Enum LanraLorErrorEnum
    ''' <summary>
    ''' Error when unable to access the service with the correct binding (basic or net.tcp)
    ''' </summary>
    <EnumMember()> _
    RemotingNotAvailable = 7000

    ''' <summary>
    ''' Error when the service is not installed
    ''' </summary>
    <EnumMember()> _
    ServiceNotFound = 7001
    ''' <summary>
    ''' Service not running
    ''' </summary>
    <EnumMember()> _
    ServiceNotRunning = 7002
End Enum
