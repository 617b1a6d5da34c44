' Packs application info, the zone array and now-playing items into one data-contract object so
' the serializer writes them together.
Imports System.Runtime.Serialization
Imports lanralor.com.WebService._2009._07

<DataContract()> _
Public Class AppStatus
    <DataMember()> _
    Public AppInfo As ApplicationInfo

    <DataMember()> _
    Public Zones() As ZoneInfo

    <DataMember()> _
    Public NowPlayingInfo() As NowPlayingMediaItem2

End Class
