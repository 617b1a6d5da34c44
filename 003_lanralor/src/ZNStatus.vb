''' <summary>
''' Holds a serializable snapshot of zone, zone-group and source arrays; each count is its own
''' field, not read from its array's length.
''' </summary>
<Serializable()> _
Public Class ZNStatus
    Public NumZones As Integer
    Public NumZoneGroups As Integer
    Public NumSources As Integer
    Public Zones As Remote.ZoneInfo()
    Public ZoneGroups As Remote.ZoneGroupInfo()
    Public Sources As Remote.SourceInfo()
End Class
