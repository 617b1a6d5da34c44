Imports Devices.WMPInterface
Imports SharePodLib
Imports ApplicationGlobals.Globals

''' <summary>
''' Only its window handle is used, passed to SharePodLib.Device.ListenForDeviceChanges.
''' </summary>
Public Class Dummy

End Class

Namespace Global.Devices.iPod
Public Module Globals
    Public glbiPod As iPodDevice = Nothing
End Module
#Region "EventArgs"
Public Class iPodEventArgs
    Inherits EventArgs
    Public Docked As Boolean
    Public ID As String
    Public DeviceType As iPodDeviceTypeEnum
    Public Sub New(ByVal ID As String, ByVal docked As Boolean, ByVal Type As iPodDeviceTypeEnum)
        Me.Docked = docked
        Me.ID = ID
        Me.DeviceType = Type
    End Sub
End Class
#End Region
''' <remarks>
''' We may have a situation where some iPod functinality is handled be SharePodLib
''' and some is handled directly.  Perhaps we will try to wrap all the core functionality
''' in this class so that if we choose to change the lower level implementation, this class
''' will not be affected
''' </remarks>
Public Class iPodDevice
#Region "Member Variables"
    'Shared Variable for Device Enable/Disable
    Private Shared _Enabled As Boolean
    Private Shared _IPhoneITouchSupported As Boolean = False
    Private Shared _FirstTime As Boolean = True
    Private Shared iPodDeviceList As Dictionary(Of String, CTiPodDevice)
    Private DummyFrm As Dummy
    Private AppTerminating As Boolean = True
#End Region


#Region "Device Arrival/Removal"
    ''' <summary>
    ''' Only the first instance, which finds the shared list Nothing, starts the watch thread. Later
    ''' instances keep iPodConnectThread as Nothing.
    ''' </summary>
    Public Sub New()
        iPodConnectThread = Nothing
        If iPodDeviceList Is Nothing Then
            SharePodLib.SharePodLib.SetLicence("DordaLix", "YOUR_SHAREPODLIB_LICENCE_KEY")
            iPodDeviceList = New Dictionary(Of String, CTiPodDevice)
            iPodConnectThread = New Threading.Thread(AddressOf iPodConnectWatch)
            iPodConnectThread.Name = "iPod Watch Thread"
            iPodConnectThread.Start()
        End If
    End Sub
    Private iPodConnectThread As Threading.Thread
    Public Sub iPodConnectWatch()
        Try
            ' The form is created on this thread, so its handle belongs to this thread.
            ' Application.Run pumps messages here until ExitThread is called on this same thread.
            ' Exceptions end the thread silently.
            DummyFrm = New Dummy
            AddHandler SharePodLib.Device.IPodConnected, AddressOf iTouchConnectedHandler
            AddHandler SharePodLib.Device.IPodDisconnected, AddressOf iTouchDisconnectedHandler
            SharePodLib.Device.ListenForDeviceChanges(DummyFrm.Handle)
            ' any user action non-forced termination
            Application.Run()
        Catch ex As Exception
        Finally
            ' one way or another end the thread - init, not user, forced app termnination
        End Try
    End Sub
    'This Delegate will be called by the MediaLibrary Analyzer 
    'to terminate the IPod Watchdog thread
    Delegate Sub TerminateIPodRunLoopDelegate()
    ''' <summary>
    ''' Application.ExitThread ends only the current thread's message loop. This therefore has to
    ''' run on the "iPod Watch Thread" to stop Application.Run, and the logged thread name shows
    ''' which thread it ran on.
    ''' </summary>
    Public Sub TerminateIPodRunLoop()
        Try
            RemoveHandler SharePodLib.Device.IPodConnected, AddressOf iTouchConnectedHandler
            RemoveHandler SharePodLib.Device.IPodDisconnected, AddressOf iTouchDisconnectedHandler
            SharePodLib.Device.StopListeningForDeviceChanges()
        Catch ex As Exception
            Log("Exception in TerminateIPodLoop(): " & ex.ToString)
        End Try
        Log("In iPodTerminateIPodRunLoop")
        If (Not System.Threading.Thread.CurrentThread.Name Is Nothing) Then
            Log("Thread Name: " + System.Threading.Thread.CurrentThread.Name)
        End If
        Application.ExitThread()
        Log("In iPodTerminateIPodRunLoop after Application.Exit")
    End Sub
    Public Delegate Sub iPodDockedStatusChangedEventHandler(ByVal e As iPodEventArgs)
    Public Shared Event iPodDockedStatusChanged As iPodDockedStatusChangedEventHandler
    Public Sub iTouchConnectedHandler(ByVal dev As SharePodLib.IPod)
        ' we can get notification for Pod drive mounting twice
        ' in device app State, iTouch/iPhone connect once
        Dim newDevice As New CTiPodDevice
        newDevice.iPod = dev
        Log("In iTouchConnectedHandler")
        Dim keyToAdd As String
        ' Phones and touch devices are keyed by serial number, others by drive letter. This
        ' matches the values the disconnect handler extracts, so removal can find the entry.
        If ((dev.DeviceInfo.Family = SharePodLib.FamilyEnum.iPhoneiPodTouch) Or _
                (dev.DeviceInfo.Family = SharePodLib.FamilyEnum.iPhoneiPodTouch3G) Or _
                (dev.DeviceInfo.Family = SharePodLib.FamilyEnum.iPhone3G)) Then
            newDevice.DeviceType = iPodDeviceTypeEnum.iTouchiPhone
            keyToAdd = dev.DeviceInfo.SerialNumber
            Log("Found iPhone/iPad/iTouch Device with Serial #: " + dev.DeviceInfo.SerialNumber)
        Else
            Log("Found Standard Device on Drive: " + dev.FileSystem.DriveLetter)
            newDevice.DeviceType = iPodDeviceTypeEnum.Standard
            keyToAdd = dev.FileSystem.DriveLetter
        End If
        ' The key check drops duplicate connect notifications and devices already added by Open.
        If Not iPodDeviceList.ContainsKey(keyToAdd) Then
            ' The ID passed to the media library and the event is always the serial number, even
            ' when the key is the drive letter.
            newDevice.ID = dev.DeviceInfo.SerialNumber
            iPodDeviceList.Add(keyToAdd, newDevice)
            WMPInterface.MediaLibrary.RefreshMediaLibrary(Remote.MediaItemTypeEnum.iPod, newDevice.ID, _Enabled)
            RaiseEvent iPodDockedStatusChanged(New iPodEventArgs(newDevice.ID, True, newDevice.DeviceType))
        End If
    End Sub
    '
    Public Sub iTouchDisconnectedHandler(ByVal e As EventArgs)
        ' Any other EventArgs type leaves item as Nothing, which RemoveiPodDevice ignores.
        Dim item As String = Nothing
        Log("In iTouchDisconnectedHandler")
        ' if e is of the type IPhoneConnectEventArgs then iPhone/iPad/iTouch
        If TypeOf e Is SharePodLib.IPhoneDisconnectEventArgs Then
            item = DirectCast(e, SharePodLib.IPhoneDisconnectEventArgs).Device.SerialNumber
        ElseIf TypeOf e Is SharePodLib.StandardIPodDisconnectEventArgs Then
            item = DirectCast(e, SharePodLib.StandardIPodDisconnectEventArgs).DriveLetter
        End If
        RemoveiPodDevice(item)
    End Sub
    Private Sub RemoveiPodDevice(ByVal ID As String)
        If ID Is Nothing Then Exit Sub
        ' if we have a key (unique ID for the device, then it has been removed
        ' have we "mounted" the Device up?  IF so remove it from our Media Library
        ' Note: that when we receive the volume change notification, WMP has already
        ' destroyed its playlist items within the Library
        If iPodDeviceList.ContainsKey(ID) Then
            Dim sourceDevice As CTiPodDevice = iPodDeviceList.Item(ID)
            iPodDeviceList.Remove(ID)
            WMPInterface.MediaLibrary.RemoveMediaLibrary(Remote.MediaItemTypeEnum.iPod, sourceDevice.ID)
            RaiseEvent iPodDockedStatusChanged(New iPodEventArgs(sourceDevice.ID, False, sourceDevice.DeviceType))
        End If
    End Sub
#End Region

#Region "Properties"
    Public Shared Property Enabled() As Boolean
        Get
            Return _Enabled
        End Get
        Set(ByVal value As Boolean)
            _Enabled = value
        End Set
    End Property

    Public ReadOnly Property iPodDocked() As Boolean
        Get
            ' Throws if no instance has been constructed, because the shared list is still
            ' Nothing.
            If iPodDeviceList.Count > 0 Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public Shared Function GetiPodDevice(ByVal ID As String) As SharePodLib.IPod
        If iPodDeviceList IsNot Nothing Then
            For Each tidevice As CTiPodDevice In iPodDeviceList.Values
                ' Matches on the serial-number ID, not the dictionary key. String.Equals accepts
                ' Nothing on either side.
                If String.Equals(ID, tidevice.ID) Then
                    Return tidevice.iPod
                End If
            Next
        End If
        Return Nothing
    End Function
#End Region

#Region "Device Control"
    Public Sub Eject(ByVal ID As String)
        'Do we have a Serial Number?
        Dim itemsToBeRemoved As New ArrayList
        If iPodDeviceList IsNot Nothing Then
            For Each tidevice As CTiPodDevice In iPodDeviceList.Values
                ' did we specify any sourceDevice?
                If ID Is Nothing Then
                    tidevice.iPod.Eject()
                    itemsToBeRemoved.Add(tidevice.ID)
                Else
                    If String.Equals(ID, tidevice.ID) Then
                        tidevice.iPod.Eject()
                        itemsToBeRemoved.Add(tidevice.ID)
                    End If
                End If
            Next
            ' now remove the device we just wet ejected
            ' since the media library does have a player controlling it any longer
            For Each itemID As String In itemsToBeRemoved
                RemoveiPodDevice(itemID)
            Next
        End If
    End Sub
#End Region

#Region "Unmanaged Interface"
    ''' <summary>
    ''' Unregisters the same handlers as TerminateIPodRunLoop, but does not end the watch thread's
    ''' message loop.
    ''' </summary>
    Public Sub Close()
        AppTerminating = True
        Try
            RemoveHandler SharePodLib.Device.IPodConnected, AddressOf iTouchConnectedHandler
            RemoveHandler SharePodLib.Device.IPodDisconnected, AddressOf iTouchDisconnectedHandler
            SharePodLib.Device.StopListeningForDeviceChanges()
        Catch ex As Exception
            Log("Exception in TerminateIPodLoop(): " & ex.ToString)
        End Try
    End Sub

    Public Sub Open()
        ' Already-connected devices go through the connect handler so they are added like
        ' hot-plugged ones. The shared list must exist, so an instance has to have been
        ' constructed first.
        Dim devices As List(Of SharePodLib.IPod) = SharePodLib.IPod.GetAllConnectedIPods(SharePodLib.IPodLoadAction.JustLoadBasics)
        Dim dev As SharePodLib.IPod
        For Each dev In devices
            iTouchConnectedHandler(dev)
        Next
    End Sub
#End Region
End Class
Class CTiPodDevice
    Public iPod As SharePodLib.IPod
    Public ID As String
    Public DeviceType As iPodDeviceTypeEnum
End Class
End Namespace
