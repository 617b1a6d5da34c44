' Lists the kinds of iPod device, with None as zero.
Imports Devices.WMPInterface
Namespace Global.Devices.iPod
    Public Enum iPodDeviceTypeEnum
        None = 0
        iTouchiPhone = 1
        [Standard] = 2
    End Enum
End Namespace
