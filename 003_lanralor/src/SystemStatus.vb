' Packs application info, system info and the source array into one data-contract object so the
' serializer writes them together.
Imports System.Runtime.Serialization
Imports lanralor.com.WebService._2009._07

<DataContract()> _
Public Class SystemStatus
    <DataMember()> _
    Public AppInfo As ApplicationInfo

    <DataMember()> _
    Public SystemInfo As SystemInfo

    <DataMember()> _
    Public Sources() As SourceInfo
End Class
