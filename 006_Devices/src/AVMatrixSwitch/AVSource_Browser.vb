' Builds the list of browser devices and their screen layouts by scanning a web-sources folder.
' Each subfolder is a device, and each folder inside that is a display option. An option folder
' named after an entry in an embedded XML table gets a copy of that entry's screen info. Any other
' option folder is parsed as a custom "WIDTHxHEIGHT" resolution, where a trailing "m" marks a
' touch screen. The table is cached in a shared lookup on the first GetAvailableDevices call, and
' GetWellKnownDisplayResolutions depends on it being filled.
Imports System.Configuration
Imports System.IO
Imports Devices.BaseObjects
Imports XMLHelper
Imports System.Xml

Namespace AVMatrixSwitch
Public Class AVSource_Browser : Inherits AVSource
    Public DeviceName As New PropertyString(Me, "DeviceName", "", ReadWritePropertyEnum.ReadWriteProperty)
    Public StartPage As New PropertyString(Me, "StartPage", "", ReadWritePropertyEnum.ReadWriteProperty)
    Public BackgroundColor As New PropertyInteger(Me, "BackColor", 0, ReadWritePropertyEnum.ReadWriteProperty)
    Public BackgroundImageURL As New PropertyString(Me, "BackImage", "", ReadWritePropertyEnum.ReadWriteProperty)

    ''' <summary>
    ''' Shared by all instances and stays Nothing until GetAvailableDevices first runs. After that,
    ''' the XML table is never parsed again.
    ''' </summary>
    Private Shared LookupWellKnownBrowserDisplayOption As SortedList(Of String, Remote.BrowserDeviceDisplayOption) = Nothing

    Public Sub New(Parent As BaseObject)
        ' The instance name takes the current count as a suffix, so a count of 3 gives "Browser3".
        MyBase.New(Parent, "Browser", "Browser" & AVSource.InstanceCount)
    End Sub

    ''' <summary>
    ''' Each Device element's Name attribute becomes the key, and unrecognised child elements are
    ''' ignored. Add throws on a repeated name, and CInt or CBool throws on bad text, so the whole
    ''' table load fails in either case.
    ''' </summary>
    Private Shared Function GetWellKnownBrowserDisplayOptions() As SortedList(Of String, Remote.BrowserDeviceDisplayOption)
        Dim _DisplayOptions As New Collections.Generic.SortedList(Of String, Remote.BrowserDeviceDisplayOption)
        Dim xDoc As XDocument
        xDoc = <?xml version="1.0" encoding="utf-8" standalone="yes"?>
               <Devices>
                   <Device Name="iPhone">
                       <FriendlyName>iPhone/iPod touch (Portrait Mode)</FriendlyName>
                       <Width>320</Width>
                       <Height>372</Height>
                       <TouchEnabled>True</TouchEnabled>
                   </Device>
               </Devices>

        For Each _Device As XElement In xDoc.Descendants("Device")
            Dim DisplayOption As New Remote.BrowserDeviceDisplayOption
            With DisplayOption
                .WellKnownScreenInfoName = _Device.@Name

                For Each Element As XElement In _Device.Elements
                    Select Case Element.Name
                        Case "FriendlyName"
                            .ScreenInfoFriendlyName = Element.Value
                        Case "Width"
                            .Width = CInt(Element.Value)
                        Case "Height"
                            .Height = CInt(Element.Value)
                        Case "TouchEnabled"
                            .TouchEnabled = CBool(Element.Value)
                    End Select
                Next
                _DisplayOptions.Add(.WellKnownScreenInfoName, DisplayOption)
            End With
        Next
        Return _DisplayOptions
    End Function

    ''' <summary>
    ''' The caller checks ContainsKey before calling. A new object is returned so that setting its
    ''' BaseURL never changes the cached entry.
    ''' </summary>
    Private Shared Function GetWellKnownDisplayResolutions(Name As String) As Remote.BrowserDeviceDisplayOption
        If LookupWellKnownBrowserDisplayOption(Name) IsNot Nothing Then
            Dim WellKnownInstance As Remote.BrowserDeviceDisplayOption = LookupWellKnownBrowserDisplayOption(Name)
            Dim Instance As New Remote.BrowserDeviceDisplayOption
            Instance.ScreenInfoFriendlyName = WellKnownInstance.ScreenInfoFriendlyName
            Instance.Height = WellKnownInstance.Height
            Instance.Width = WellKnownInstance.Width
            Instance.WellKnownScreenInfoName = Name
            Instance.TouchEnabled = WellKnownInstance.TouchEnabled
            Return Instance
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Matches the folder name case-insensitively and rescans the disk on every call. Returns
    ''' Nothing when no device folder matches.
    ''' </summary>
    Public Shared Function GetBrowserResolutionOptions(BrowserDeviceName As String) As ArrayList
        For Each item In GetAvailableDevices()
            If String.Compare(item.Name, BrowserDeviceName, True) = 0 Then
                Return item.DisplayOptions
            End If
        Next
        Return Nothing
    End Function

    Public Shared Function GetAvailableDevices() As List(Of Remote.BrowserDeviceInfo)
        Dim _AvailableDevices As New List(Of Remote.BrowserDeviceInfo)
        If LookupWellKnownBrowserDisplayOption Is Nothing Then LookupWellKnownBrowserDisplayOption = GetWellKnownBrowserDisplayOptions()
        ' The default root is on the system drive. A WebSourcesPath entry in the app settings
        ' replaces it.
        Dim WebSourcesPath As String = System.Environment.SystemDirectory.Substring(0, 1) & ":\inetpub\wwwroot\LanraLor\WebSources"
        If ConfigurationManager.AppSettings("WebSourcesPath") IsNot Nothing Then
            WebSourcesPath = ConfigurationManager.AppSettings("WebSourcesPath")
        End If
        For Each Path In Directory.GetDirectories(WebSourcesPath)
            Dim Device As New Remote.BrowserDeviceInfo
            With Device
                .DisplayOptions = New ArrayList
                .DisplayPages = New ArrayList
                ' The device name is the last path segment, which is the folder's own name.
                .Name = Path.Substring(Path.LastIndexOf("\") + 1)

                For Each DisplayOptionPath In Directory.GetDirectories(Path)
                    Dim DisplayOption As New Remote.BrowserDeviceDisplayOption
                    Dim DisplayOptionType As String = DisplayOptionPath.Substring(DisplayOptionPath.LastIndexOf("\") + 1)
                    ' For device folder "Kiosk" and option folder "1024x768", this gives
                    ' "~/WebSources/Kiosk/1024x768/".
                    Dim RelativeDisplayOptionPath As String = String.Format("~/WebSources/{0}/{1}/", Device.Name, DisplayOptionType)
                    If LookupWellKnownBrowserDisplayOption.ContainsKey(DisplayOptionType) Then
                        DisplayOption = GetWellKnownDisplayResolutions(DisplayOptionType)
                        DisplayOption.BaseURL = RelativeDisplayOptionPath
                        .DisplayOptions.Add(DisplayOption)
                    Else
                        Try
                            ' "480x800m" splits into "480" and "800m", giving width 480, height
                            ' 800 and touch enabled. A name without exactly one "x" is skipped.
                            ' Non-numeric parts make CInt throw, and the empty Catch drops that
                            ' option without an error.
                            Dim Parts = DisplayOptionType.Split({"x"c})
                            If Parts.Length = 2 Then
                                With DisplayOption
                                    .Width = CInt(Parts(0))
                                    ' The "m" suffix is checked without regard to case, so "800M"
                                    ' also counts as touch.
                                    If Parts(1).EndsWith("m", StringComparison.OrdinalIgnoreCase) Then
                                        .Height = CInt(Parts(1).Substring(0, Parts(1).Length - 1))
                                        .TouchEnabled = True
                                        .ScreenInfoFriendlyName = String.Format("Custom Resolution: {0}W x {1}H [Touch Screen Enabled]", .Width, .Height)
                                    Else
                                        .Height = CInt(Parts(1))
                                        .ScreenInfoFriendlyName = String.Format("Custom Resolution: {0}W x {1}H", .Width, .Height)
                                    End If
                                    .BaseURL = RelativeDisplayOptionPath
                                End With
                                .DisplayOptions.Add(DisplayOption)
                            End If
                        Catch ex As Exception

                        End Try
                    End If

                    ' Pages are gathered from every option folder, including ones skipped above.
                    ' They are merged into one list per device with each file name appearing once,
                    ' so the same page under two resolutions is listed only once.
                    For Each _File In Directory.GetFiles(DisplayOptionPath, "*.htm")
                        Dim PageName As String = _File.Substring(_File.LastIndexOf("\") + 1)
                        If Not .DisplayPages.Contains(PageName) Then .DisplayPages.Add(PageName)
                    Next
                Next
            End With
            ' A device is added even if none of its folders produced a display option.
            _AvailableDevices.Add(Device)
        Next
        Return _AvailableDevices
    End Function
End Class
End Namespace
