' Watches window messages and finds attached keypad hubs. USBDeviceDetection installs a
' WH_CALLWNDPROC hook and raises USBDeviceChangedEvent when the window whose handle was given to
' its constructor receives WM_DEVICECHANGE. Callers construct it, then call Open to install the
' hook and Close to remove it. USBKeypadHub queries WMI for Plug and Play entities from one
' manufacturer. It keeps those whose device id carries vendor 1F9F and product 0101, each with a
' port number taken from its name and a status mapped from its configuration error code.
Imports Devices.Win32.LocalWindowsHook
Imports Devices.Win32
Imports System.Runtime.InteropServices
Imports System.Management
Imports System.Text.RegularExpressions
Imports CommBase
Imports System.Collections.Generic


Class USBDeviceDetection
    Inherits LocalWindowsHook



    Public Event USBDeviceChangedEvent()
    Private WinHandle As IntPtr
    Const WM_DEVICECHANGE As Integer = &H219

    Sub New(ByVal Handle As IntPtr)
        MyBase.New(HookType.WH_CALLWNDPROC)
        WinHandle = Handle
        ' The handler is attached in the constructor, before Open installs the hook, so it is in
        ' place for the first hooked call.
        AddHandler Me.HookInvoked, AddressOf USBDeviceChangedEventHandler
    End Sub
    Public Sub Open()
        MyBase.Install()
    End Sub

    Public Sub Close()
        MyBase.Uninstall()

    End Sub
    Sub USBDeviceChangedEventHandler(ByVal sender As Object, ByVal e As HookEventArgs)
        Dim Param As New CWP
        ' A WH_CALLWNDPROC hook's lParam points at the sent message's data. Marshalling it into
        ' CWP exposes the target window handle and the message code tested below.
        Param = CType(Marshal.PtrToStructure(e.lParam, Param.GetType), CWP)
        'Only interested in "window" messages for now...
        If Param.Handle = WinHandle Then
            If Param.Message = WM_DEVICECHANGE Then
                RaiseEvent USBDeviceChangedEvent()

            End If
        End If
    End Sub

End Class


Public Class USBxHubInfo
    Public SerialPort As Integer
    Public Status As KeypadHubStatusEnum
End Class

Public Class USBKeypadHub
    'Get a list of installed WMI USB keypad hubs.
    Public Shared Function GetLanraLorUSBxHubList() As ArrayList
        ' On any WMI failure the exception is only written to debug output, and the hubs added so
        ' far are returned, possibly none.
        Dim UsbHubList = New ArrayList
        Dim ProductID As String = Nothing
        Dim VendorID As String = Nothing
        Try

            Dim selectQuery As New SelectQuery("Win32_PNPEntity", "Manufacturer = 'DordaLix'", _
                                            New String() {"Name", "DeviceID", "ConfigManagerErrorCode"})
            Using search As ManagementObjectSearcher = New ManagementObjectSearcher(selectQuery)


                'Query system for Plug and Play device information
                Using queryCollection As ManagementObjectCollection = search.Get()
                    Dim m As ManagementBaseObject
                    For Each m In queryCollection


                        Dim USBHubInfoObject As New USBxHubInfo
                        Dim m_Prop As PropertyData
                        Dim propName As String
                        ' Reset for each device, so a device without a DeviceID cannot reuse the
                        ' previous device's ids and be accepted.
                        VendorID = Nothing
                        ProductID = Nothing

                        For Each m_Prop In m.Properties
                            ' One failing property skips only that property, not the whole device.
                            Try
                                propName = m_Prop.Name
                                If propName = "Name" Then
                                    ' Takes the first run of digits in the name, so a name ending
                                    ' in "(COM7)" yields 7. A name with no digits gives an empty
                                    ' match whose conversion throws and is swallowed below,
                                    ' leaving SerialPort at 0.
                                    Dim regexMatch As Match = Regex.Match(m_Prop.Value, "\d+")
                                    If Not regexMatch Is Nothing Then USBHubInfoObject.SerialPort = CType(regexMatch.Value, Integer)
                                ElseIf propName = "DeviceID" Then
                                    Dim regexMatch As Match
                                    'USB\VID_1F9F&PID_0101&MI_02
                                    regexMatch = Regex.Match(m_Prop.Value, "VID_.{4}")
                                    If Not regexMatch Is Nothing Then VendorID = regexMatch.Value.Substring(4)
                                    regexMatch = Regex.Match(m_Prop.Value, "PID_.{4}")
                                    If Not regexMatch Is Nothing Then ProductID = regexMatch.Value.Substring(4)
                                ElseIf propName = "ConfigManagerErrorCode" Then
                                    ' OK maps to OK, either disabled code maps to Disabled, and
                                    ' every other code maps to NotWorking.
                                    Dim state As USBConfigStatusEnum = CType(m_Prop.Value, USBConfigStatusEnum)
                                    If state = USBConfigStatusEnum.OK Then
                                        USBHubInfoObject.Status = KeypadHubStatusEnum.OK
                                    Else
                                        Select Case state
                                            Case USBConfigStatusEnum.DeviceIsDisabled, USBConfigStatusEnum.DeviceIsDisabled2
                                                USBHubInfoObject.Status = KeypadHubStatusEnum.Disabled
                                            Case Else
                                                USBHubInfoObject.Status = KeypadHubStatusEnum.NotWorking
                                        End Select

                                    End If

                                End If
                                Debug.WriteLine("Name: " + m_Prop.Name + " ,Value: " & m_Prop.Value)
                            Catch ex As Exception

                            End Try
                        Next
                        'Add it to the list if it is a USB HID device
                        If Not String.IsNullOrEmpty(VendorID) And Not String.IsNullOrEmpty(ProductID) Then
                            ' Both ids must be present and match exactly. A device lacking either
                            ' one is left out even though its port and status were read.
                            If VendorID.CompareTo("1F9F") = 0 And ProductID.CompareTo("0101") = 0 Then
                                UsbHubList.Add(USBHubInfoObject)
                            End If
                        End If
                    Next 'm
                End Using
            End Using

        Catch ex As Exception
            Debug.WriteLine(ex.Message)
        End Try
        Return UsbHubList
    End Function
End Class
