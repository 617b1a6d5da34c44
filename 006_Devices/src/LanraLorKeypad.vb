' Models keypads grouped under keypad hubs on an AV matrix switch, plus a watcher for USB device
' arrivals and removals. A hub adds itself to its parent matrix's KeypadHubs when constructed. On
' first Init it fills its Keypads array with six keypads whose IDs are their slot indexes, and the
' first NumberOfZones of them get matching zones. A keypad's KeypadID change handler stores the
' keypad in its hub's array at that index. Shared members find hubs in CurrentMatrix.Matrix by
' HubID and read or set zones by 1-based keypad number. USBDeviceManager pumps window messages on
' a background thread and re-raises the device-change event.
Imports System.Windows.Forms
Imports ApplicationGlobals
Imports Devices.AVMatrixSwitch
Imports Devices.BaseObjects
Imports Devices.Register
Imports Microsoft.VisualBasic
Imports Remote
Imports WHA


Public Class LanraLorKeypad
    Inherits BaseDevice

    ' --- Property Declarations
    Public KeypadID As PropertyInteger
    ''' <summary>
    ''' Stays -1 until a zone is assigned, and -1 is also what KeypadZoneID reports when no keypad
    ''' is found.
    ''' </summary>
    Public ZoneID As PropertyInteger

    Private KeypadHub As LanraLorKeypadHub
    ''' <summary>
    ''' Shared across all keypads and advanced only by the single-argument constructor, so generated
    ''' names run Keypad1, Keypad2 and so on across every hub.
    ''' </summary>
    Shared UniqueKeypadID As Integer = 1

    ' --- Constructor
    Public Sub New(ByVal Parent As BaseDevice,
                   ByVal Type As String,
                   ByVal Name As String)
        ' --- Pass the config to the base constructor, which will set up the Parent links
        MyBase.New(Parent, Type, Name)
        Me.KeypadID = New PropertyInteger(Me,
                                        "Keypad ID",
                                        -1,
                                        ReadWritePropertyEnum.ReadWriteProperty)
        Me.ZoneID = New PropertyInteger(Me,
                                        "Zone ID",
                                        -1,
                                        ReadWritePropertyEnum.ReadWriteProperty)
        ' CommonNew must come after the property setup, because it subscribes to KeypadID's change
        ' event.
        CommonNew(Parent)
    End Sub
    Public Sub New(ByVal Parent As BaseDevice)
        ' The name uses the counter before it is increased, so the first keypad made this way is
        ' Keypad1.
        MyBase.New(Parent,
                   "LanraLorKeypad",
                   "Keypad" & UniqueKeypadID
                   )

        Me.KeypadID = New PropertyInteger(Me,
                                        "Keypad ID",
                                        -1,
                                        ReadWritePropertyEnum.ReadWriteProperty)
        Me.ZoneID = New PropertyInteger(Me,
                                        "Zone ID",
                                        -1,
                                        ReadWritePropertyEnum.ReadWriteProperty)
        UniqueKeypadID = UniqueKeypadID + 1
        CommonNew(Parent)
    End Sub

    Public Sub CommonNew(ByVal Parent As BaseDevice)
        ' The parent must be a LanraLorKeypadHub.
        Me.KeypadHub = CType(Parent, LanraLorKeypadHub)

        AddHandler Me.KeypadID.NotifyPropertyChanged, AddressOf KeypadIDChangedHandler


    End Sub
    Public Sub KeypadIDChangedHandler(ByVal sender As BaseObject,
                                 ByVal e As PropertyChangedEvent)

        ' The new ID is used directly as the array index, so ID 3 puts this keypad in Keypads(3).
        ' An ID outside the array's bounds throws.
        Me.KeypadHub.Keypads(CInt(e.NewValue)) = Me
    End Sub

    Public Overrides Sub Init()
        If Initialized = False Then
            MyBase.Init()
        End If
    End Sub
End Class

Public Class LanraLorKeypadHub
    Inherits BaseDevice

    ' --- Property Declarations
    Public SerialPort As PropertyInteger
    Public Status As PropertyInteger
    Public HubID As PropertyInteger

    Const MAXKEYPADSPERHUB As Integer = 6
    Public Keypads() As LanraLorKeypad
    Private matrix As AVMatrixSwitchBase

    Private Shared UniqueKeypadHubID As Integer = 1


    Public Sub New(ByVal Parent As BaseDevice)
        MyBase.New(Parent,
                   "LanraLorKeypadHub",
                   "KeypadHub" & UniqueKeypadHubID
                   )

        Me.SerialPort = New PropertyInteger(Me,
                                            "Serial Port",
                                            -1,
                                            ReadWritePropertyEnum.ReadWriteProperty)
        Me.Status = New PropertyInteger(Me,
                                        "Status",
                                        1,
                                        ReadWritePropertyEnum.ReadWriteProperty)
        Me.HubID = New PropertyInteger(Me,
                                       "USBxHubID",
                                       -1,
                                       ReadWritePropertyEnum.ReadWriteProperty)
        ' An upper bound of 6 gives seven slots, indexes 0 to 6, while Init fills only 0 to 5.
        Me.Keypads = New LanraLorKeypad(6) {}
        Call NewCommon(Parent)

    End Sub
    Public Sub New(ByVal Parent As BaseDevice, ByVal Type As String, ByVal Name As String)
        MyBase.New(Parent,
                   Type,
                   Name
                   )

        Me.SerialPort = New PropertyInteger(Me,
                                            "Serial Port",
                                            -1,
                                            ReadWritePropertyEnum.ReadWriteProperty)
        Me.Status = New PropertyInteger(Me,
                                        "Status",
                                        1,
                                        ReadWritePropertyEnum.ReadWriteProperty)
        Me.HubID = New PropertyInteger(Me,
                                       "USBxHubID",
                                       -1,
                                       ReadWritePropertyEnum.ReadWriteProperty)
        Me.Keypads = New LanraLorKeypad(6) {}

        Call NewCommon(Parent)
    End Sub

    Public Sub NewCommon(ByVal Parent As BaseDevice)
        ' Joining the matrix's list is what lets searches of that matrix's hubs find this one. A
        ' parent that is not an AVMatrixSwitchBase throws here.
        matrix = CType(Parent, AVMatrixSwitchBase)
        matrix.KeypadHubs.Add(Me)

    End Sub

    Public Overrides Sub Init()
        If Initialized = False Then
            MyBase.Init()
            Dim i As Integer
            ' Keypads are generated only when slot 0 is empty. A keypad already placed there
            ' through its KeypadID handler stops generation entirely, for example during a config
            ' load, which creates all objects before any Init.
            If Keypads(0) Is Nothing Then
                For i = 0 To MAXKEYPADSPERHUB - 1
                    Me.Keypads(i) = New LanraLorKeypad(Me)
                    ' KeypadID is 0-based here, unlike the 1-based keypad number that KeypadZoneID
                    ' takes.
                    Me.Keypads(i).KeypadID.Value = i
                    ' With NumberOfZones 4, keypads 0 to 3 get zones 0 to 3, and keypads 4 and 5
                    ' keep -1.
                    If i < matrix.NumberOfZones.Value Then
                        Me.Keypads(i).ZoneID(ChangedByEnum.Ignore) = i
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the first hub in CurrentMatrix.Matrix whose HubID matches, or Nothing if none does.
    ''' </summary>
    Public Shared Function FindKeypadHubByID(ByVal ID As Integer) As LanraLorKeypadHub
        Dim hub As LanraLorKeypadHub
        For Each hub In CurrentMatrix.Matrix.KeypadHubs
            If hub.HubID.Value = ID Then
                Return hub
            End If
        Next
        Return Nothing


    End Function
    Public Shared Property KeypadZoneID(ByVal KeypadID As Integer, ByVal KeypadHubID As Integer) As Integer
        Get
            Dim hub As LanraLorKeypadHub = FindKeypadHubByID(KeypadHubID)
            If hub IsNot Nothing Then

                ' KeypadID is 1-based, so 1 reads Keypads(0). A missing hub, an ID outside 1 to
                ' the array length, or an empty slot all give -1.
                If KeypadID > 0 And KeypadID <= hub.Keypads.Length Then
                    Dim keypad As LanraLorKeypad = hub.Keypads(KeypadID - 1)
                    If keypad IsNot Nothing Then Return keypad.ZoneID.Value
                End If
            End If
            Return -1
        End Get

        Set(ByVal value As Integer)
            Dim hub As LanraLorKeypadHub = FindKeypadHubByID(KeypadHubID)
            If hub IsNot Nothing Then

                If KeypadID > 0 And KeypadID <= hub.Keypads.Length Then
                    Dim keypad As LanraLorKeypad = hub.Keypads(KeypadID - 1)

                    ' Setting the same zone again does nothing. Only a real change is stored, and
                    ' it is announced as a keypad settings change only when a current matrix
                    ' exists.
                    If keypad IsNot Nothing AndAlso keypad.ZoneID.Value <> value Then
                        keypad.ZoneID.Value = value
                        If Not CurrentMatrix.Matrix Is Nothing Then
                            CurrentMatrix.Matrix.NotifyConfigChanged(ConfigurationChangeEnum.KeypadSettings)
                        End If
                    End If
                End If
            End If

        End Set
    End Property
    Public Shared Function DiscoverUSBxHubs() As ArrayList
        Return USBKeypadHub.GetLanraLorUSBxHubList

    End Function

    Public Overrides Sub Close()
        MyBase.Close()
    End Sub

    Public Shared Function NumKeypadsPerHub() As Integer
        Return MAXKEYPADSPERHUB
    End Function


    Public Shared Sub RemoveKeypadHub(ByVal ID As String,
                                       ByVal mtrx As AVMatrixSwitchBase)

        Dim usbhub As New USBKeypadHub
        Dim keypadhub As LanraLorKeypadHub = Nothing
        Dim hub As LanraLorKeypadHub
        For Each hub In mtrx.KeypadHubs
            Dim KeypadHubID As Guid = hub.GUID
            ' ID is matched case-insensitively against the string form of each hub's GUID. If no
            ' hub matches, nothing changes.
            If String.Compare(KeypadHubID.ToString, ID, True) = 0 Then
                keypadhub = hub
                Exit For
            End If
        Next
        If keypadhub Is Nothing = False Then
            ' The hub is closed and disposed first, then each keypad present in its first six
            ' slots. After that the hub leaves the matrix's list and the change is announced.
            keypadhub.Close()
            keypadhub.Dispose()
            For i As Integer = 0 To NumKeypadsPerHub() - 1
                If keypadhub.Keypads(i) Is Nothing Then Continue For
                keypadhub.Keypads(i).Close()
                keypadhub.Keypads(i).Dispose()
            Next

            mtrx.KeypadHubs.Remove(keypadhub)

            mtrx.NotifyConfigChanged(ConfigurationChangeEnum.KeypadSettings)

        End If

    End Sub

End Class

Public Class USBDeviceManager

    Public Event USBDeviceAddedOrRemovedEvent()

    Dim USBDeviceDetectObj As USBDeviceDetection = Nothing
    Dim USBDeviceAddRemoveThread As Threading.Thread = Nothing
    Dim DummyFrm As Form
    Dim AppTerminating As Boolean = False

    Public Sub Init()

        ' Only one background thread is started. Further calls do nothing while the thread field
        ' is set, and Close clears it.
        If USBDeviceAddRemoveThread Is Nothing Then

            USBDeviceAddRemoveThread = New Threading.Thread(AddressOf CheckUSBDeviceAddRemoveInBackground)
            USBDeviceAddRemoveThread.Start()

        End If

    End Sub

    Public Sub Close()

        Try
            ' The background loop checks this flag after each 100 ms sleep and exits once it is
            ' set.
            AppTerminating = True

            CloseDeviceDetection()

            If USBDeviceAddRemoveThread Is Nothing = False Then
                ' Waits through up to eleven checks 20 ms apart, about 220 ms, for the loop to see
                ' the flag before the thread is aborted.
                For i As Integer = 0 To 10
                    If USBDeviceAddRemoveThread.IsAlive = False Then Exit For
                    Threading.Thread.Sleep(20)
                Next

                If USBDeviceAddRemoveThread.IsAlive = True Then
                    USBDeviceAddRemoveThread.Abort()
                    USBDeviceAddRemoveThread.Join(100)
                End If

            End If

        Catch ex As Exception
            ApplicationGlobals.Log("Exception in USBDeviceManager.Close(): " & ex.ToString)

        Finally
            USBDeviceAddRemoveThread = Nothing

        End Try

    End Sub

    Private Sub CheckUSBDeviceAddRemoveInBackground()

        ' The form is created on this thread so its window messages arrive here, where DoEvents
        ' dispatches them. The detection object is given the form's handle.
        DummyFrm = New Form

        USBDeviceDetectObj = New USBDeviceDetection(DummyFrm.Handle)

        AddHandler USBDeviceDetectObj.USBDeviceChangedEvent, AddressOf USBDeviceAddRemoveEventHandler
        USBDeviceDetectObj.Open()

        'Note- for cross thread calls we must call Application.DoEvents
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(100)
        Loop While AppTerminating = False

        CloseDeviceDetection()

    End Sub

    ''' <summary>
    ''' Called from Close and from the background thread as it ends; whichever comes first takes
    ''' the detection object and closes it, the other finds Nothing.
    ''' </summary>
    Private Sub CloseDeviceDetection()
        Dim detectObj As USBDeviceDetection = Threading.Interlocked.Exchange(USBDeviceDetectObj, Nothing)
        If detectObj Is Nothing = False Then
            ' The handler is detached before Close, so this manager stops forwarding events from
            ' the closed object.
            RemoveHandler detectObj.USBDeviceChangedEvent, AddressOf USBDeviceAddRemoveEventHandler
            detectObj.Close()
        End If
    End Sub

    Private Sub USBDeviceAddRemoveEventHandler()
        RaiseEvent USBDeviceAddedOrRemovedEvent()
    End Sub

End Class
