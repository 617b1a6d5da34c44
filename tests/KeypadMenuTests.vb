Imports System.IO
Imports Devices.AVMatrixSwitch
Imports LanraLor.Keypads.Base
Imports Remote
Imports Xunit

''' <summary>
''' Generic keypad menus on a Russound CAV6.6 whose keypads are KP121s, driven over the Barix TCP
''' path (the test holds the device end), in an AppDomain of its own whose config points the data
''' and media folders at a temp folder. The keys come as the RNET keypad frames the matrix sends and
''' the menu shows as its RNET display frames. The artwork cache is machine-wide, hence the
''' MediaLibrary collection.
''' </summary>
<Collection("MediaLibrary")>
Public Class KeypadMenuTests
    Implements IDisposable

    Private Const Rewind As Byte = 48, FastForward As Byte = 47, [Next] As Byte = 104, Enter As Byte = 17

    Private ReadOnly Folder As String = MediaTestFiles.NewFolder("keypadmenus")
    Private ReadOnly _Domain As AppDomain
    Private ReadOnly Host As KeypadMenuHost
    Private ReadOnly Device As New GatewayEnd()

    Public Sub New()
        Dim media As String = Path.Combine(Folder, "Media")
        MediaTestFiles.MakeWav(Path.Combine(media, "a1.wav"), "Blue Sky", "Open Air", "The Clouds", "Pop", 1)
        MediaTestFiles.MakeWav(Path.Combine(media, "a2.wav"), "Grey Rain", "Open Air", "The Clouds", "Pop", 2)
        MediaTestFiles.MakeWav(Path.Combine(media, "b1.wav"), "Night Drive", "Late Hours", "Motor Club", "Rock", 1)
        Dim config As String = Path.Combine(Folder, "keypad.config")
        File.WriteAllText(config,
            "<?xml version=""1.0"" encoding=""utf-8""?><configuration><appSettings>" &
            "<add key=""ApplicationDataPath"" value=""" & Folder & """ />" &
            "<add key=""WMPMediaFolder"" value=""" & media & """ />" &
            "<add key=""BarixSerialTcpPort"" value=""" & System.Configuration.ConfigurationManager.AppSettings("BarixSerialTcpPort") & """ />" &
            "</appSettings></configuration>")
        Dim setup As New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = config}
        Devices.WMPInterface.AlbumArtworkCache.Close()
        _Domain = AppDomain.CreateDomain("KeypadMenuTests", Nothing, setup)
        Host = CType(_Domain.CreateInstanceAndUnwrap(GetType(KeypadMenuHost).Assembly.FullName, GetType(KeypadMenuHost).FullName), KeypadMenuHost)
        Host.Start()
        Device.Accept()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Host.Close()
        Device.Dispose()
        MusicServicesDomain.Unload(_Domain)
        Try
            Directory.Delete(Folder, True)
        Catch ex As IOException
        End Try
    End Sub

    ''' <summary>A key pressed on zone 1's keypad (its RNET keypad frame); returns the menu item shown once the key is handled.</summary>
    Private Function Press(ByVal code As Byte) As String
        Dim handled As Integer = Host.KeysHandled
        Dim frame As Byte() = {&HF0, 0, 0, &H7F, 0, 0, &H71, 5, 3, 2, 0, 0, 2, 4, 3, code, 0, 0, 0, 0, 0, 1, 0, &HF7}
        frame(22) = CByte((frame.Take(22).Sum(Function(b) CInt(b)) + 22) And &H7F)
        Device.Send(frame)
        Dim until As Date = Now.AddSeconds(5)
        Do While Host.KeysHandled = handled AndAlso Now < until
            Threading.Thread.Sleep(20)
        Loop
        Return Host.Current
    End Function

    ''' <summary>Presses Next until the menu shows Text, at most 20 times.</summary>
    Private Function MoveTo(ByVal Text As String) As Boolean
        For i As Integer = 1 To 20
            If Host.Current = Text Then Return True
            Press([Next])
        Next
        Return False
    End Function

    ''' <summary>The text of the next keypad display frame (RNET) the matrix sends.</summary>
    Private Function DisplayText() As String
        Do
            Dim frame As Byte() = Device.ReadUntil(&HF7)
            If frame.Length = 36 AndAlso frame(1) = &H7F AndAlso frame(3) = &H79 Then
                Return Text.Encoding.ASCII.GetString(frame, 21, 12).TrimEnd(ChrW(0))
            End If
        Loop
    End Function

    <Fact>
    Public Sub KeysBrowseTheMenuPlayASelectionAndSetShuffleAndRepeat()
        ' Rewind outside the menus opens them and the keypad shows the first item; Next and Enter move and select
        Assert.Equal("Clear All Songs", Press(Rewind))
        Do
        Loop Until DisplayText() = "Clear All So"
        Assert.True(MoveTo("Windows Music"))
        Press(Enter)
        Assert.True(MoveTo("Albums"))
        Press(Enter)
        Assert.True(MoveTo("Open Air"))
        Press(Enter)
        Assert.True(MoveTo("[Play All]"))
        Press(Enter)
        Assert.Equal("All songs added", Host.Message)
        Assert.Equal(2, Host.QueueCount)

        ' up to the top closes the menus; Rewind opens them again at the first item
        For i As Integer = 1 To 5
            If Host.MenusOpen Then Press(Rewind)
        Next
        Assert.False(Host.MenusOpen)
        Assert.Equal("Clear All Songs", Press(Rewind))
        Assert.True(MoveTo("Shuffle Mode"))
        Assert.Equal("On", Press(Enter))
        Press(Enter)
        Assert.Equal("Shuffle On", Host.Message)
        Assert.True(Host.Shuffle)

        ' a setting goes back to its parent item
        Assert.Equal("Shuffle Mode", Host.Current)
        Assert.True(MoveTo("Repeat Mode"))
        Press(Enter)
        Assert.True(MoveTo("Once"))
        Press(Enter)
        Assert.Equal("Repeat Once", Host.Message)
        Assert.Equal(CInt(RepeatModeEnum.RepeatOnceOnly), Host.RepeatMode)
    End Sub

    <Fact>
    Public Sub ForwardGoesToTheNextSongAndFastForwardSelectsInAnOpenMenu()
        ' Forward, the key a NUVO keypad's FWD gives, outside the menus
        Host.Key(AVKeypadButtons.KP_Forward)
        Assert.Equal("Next Song...", Host.Message)
        Press(Rewind)
        Assert.True(MoveTo("Shuffle Mode"))
        Assert.Equal("On", Press(FastForward))
    End Sub
End Class

''' <summary>
''' Runs the matrix, the service and the keypad menus inside the test's AppDomain, joined as the
''' service joins them: the keypad list built for the matrix, its refresh timer, its key handler.
''' </summary>
Public Class KeypadMenuHost
    Inherits MarshalByRefObject

    Private Matrix As Russound_CAV_6_6
    Private Handled As Integer

    Public Sub Start()
        Dim nav As Object = BelnoVio.SystemSvc.Music
        Devices.WMPInterface.MediaLibrary.EnableMediaLibrary(MediaItemTypeEnum.WM) = True
        Dim services As New Remote.MusicServices.MSManager
        services.LoadMusicServicesConfig()
        LanraLor.AppStatusNotification.NotifyAppStatus.AppInitialized = True
        Matrix = New Russound_CAV_6_6(Devices.BaseObjects.BaseGlobals.RootObj)
        Matrix.BarixIPAddress.Value = "127.0.0.1"
        Matrix.BarixPort.Value = True
        Matrix.Init()
        Matrix.KeypadType.Value = Russound_CAV_6_6.KeypadTypeEnum.kepTypeKP121
        Matrix.Sources(0).SourceType.Value = SourceTypeDef.WMPDevice
        CType(Matrix.Sources(0), AVSource_WMP).AudioDriver.Value = CStr(New Devices.WMPInterface.AudioDevices().GetList(0))
        Matrix.Zones(0).Power.Value = True
        CurrentMatrix.Matrix = Matrix
        ApplicationGlobals.Globals.glbRefreshKeypadTimer = New System.Timers.Timer(ApplicationGlobals.Globals.glbRefreshKeypadInterval)
        AddHandler ApplicationGlobals.Globals.glbRefreshKeypadTimer.Elapsed, AddressOf Keypad.RefreshKeypadTimerElapsed
        Keypad.BuildKeypadList(Matrix)
        AddHandler AVMatrixSwitchBase.NotifyKeypadEvent, AddressOf Keypad.KeypadEventHandler
        AddHandler AVMatrixSwitchBase.NotifyKeypadEvent, Sub(sender, e) Threading.Interlocked.Increment(Handled)
    End Sub

    ''' <summary>A key as a matrix's keypad parser hands it on.</summary>
    Public Sub Key(ByVal key As AVKeypadButtons)
        Matrix.ProcessKeypadEvent(0, 0, key)
    End Sub

    Public Function KeysHandled() As Integer
        Return Handled
    End Function

    Public Function Current() As String
        Return Server().Peek(0)
    End Function

    Public Function Message() As String
        Return Server().DisplayMessage
    End Function

    Public Function MenusOpen() As Boolean
        Return Server().MenusActivated
    End Function

    Public Function QueueCount() As Integer
        Dim song As BelnoVio.NowPlayingMediaItem2 = New BelnoVio.SystemSvc().GetCurrentSongBySource2(Matrix.Sources(0))
        Return If(song Is Nothing, 0, song.QueueCount)
    End Function

    Public Function Shuffle() As Boolean
        Return DirectCast(Matrix.Sources(0), AVSource_AudioPlayer).Player.Shuffle
    End Function

    Public Function RepeatMode() As Integer
        Return DirectCast(Matrix.Sources(0), AVSource_AudioPlayer).RepeatEx.Value
    End Function

    Private Function Server() As KeypadMenuController
        For Each kp As KeypadDisplayDevice In Keypad.KeypadDisplayDevices
            If kp.SourceID = 0 Then Return kp.MediaServer
        Next
        Return Nothing
    End Function

    Public Sub Close()
        ApplicationGlobals.Globals.glbRefreshKeypadTimer.Stop()
        Call New BelnoVio.SystemSvc().StopSong(0)
        Matrix.Close()
        Matrix.Dispose()
    End Sub

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class
