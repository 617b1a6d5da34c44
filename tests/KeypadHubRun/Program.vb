Imports Devices.AVMatrixSwitch
Imports LanraLor.Keypads.LanraLor

''' <summary>
''' The USB keypad hub driver (020) in a process of its own, for the test that plays the hub on a
''' pty: Mono's SerialPort opens a pty only in a process started with the pty stand-in
''' (stubs/PtyModemLines) in LD_PRELOAD. The hub on the port numbered by the argument is created
''' and opened as ConfigureCTKeypads does for a hub it finds, over the keypad zone interface of the
''' system service, with a LanraLor Demo as the current matrix. Each change of a zone's power goes to
''' standard output. A line on standard input names a system service call and its arguments
''' ("SetZonePower 1 True"), made as the WCF service makes it; an empty line (or the end) closes the hub.
''' </summary>
Module Program
    Sub Main(ByVal args() As String)
        Dim matrix As New LanraLorDemo(Devices.BaseObjects.BaseGlobals.RootObj)
        matrix.Init()
        CurrentMatrix.Matrix = matrix
        LanraLor.AppStatusNotification.NotifyAppStatus.AppInitialized = True
        AddHandler AVZone.NotifyZonePropertyChanged, Sub(zone, e) If e.PropertyName = "Power" Then Console.WriteLine("zone " & zone.ZoneID.Value & " power " & zone.Power.Value)
        Dim CTi As New CTKeypadInterface
        CTi.Open(New BelnoVio.SystemSvc)
        Dim hub As New USBxKeypadHub(CTi, CInt(args(0)))
        hub.Open()
        Console.WriteLine(hub.Status.ToString())
        Dim line As String = Console.In.ReadLine()
        Do While Not String.IsNullOrEmpty(line)
            CallByName(New BelnoVio.SystemSvc, line.Split(" "c)(0), CallType.Method, line.Split(" "c).Skip(1).ToArray())
            line = Console.In.ReadLine()
        Loop
        hub.Close()
        matrix.Close()
    End Sub
End Module
