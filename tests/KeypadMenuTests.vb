Imports System.IO
Imports Devices.AVMatrixSwitch
Imports LanraLor.Keypads.Base
Imports Remote
Imports Xunit

''' <summary>
''' Generic keypad menus on the LanraLor Demo matrix (its sources are media players, its keypads
''' here taken to show messages), in an AppDomain of its own whose config points the data and
''' media folders at a temp folder. Keys reach the menus as the matrix reports them, through
''' Keypad.KeypadEventHandler. The artwork cache is machine-wide, hence the MediaLibrary collection.
''' </summary>
<Collection("MediaLibrary")>
Public Class KeypadMenuTests
    Implements IDisposable

    Private ReadOnly Folder As String = MediaTestFiles.NewFolder("keypadmenus")
    Private ReadOnly _Domain As AppDomain
    Private ReadOnly Host As KeypadMenuHost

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
            "</appSettings></configuration>")
        Dim setup As New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = config}
        Devices.WMPInterface.AlbumArtworkCache.Close()
        _Domain = AppDomain.CreateDomain("KeypadMenuTests", Nothing, setup)
        Host = CType(_Domain.CreateInstanceAndUnwrap(GetType(KeypadMenuHost).Assembly.FullName, GetType(KeypadMenuHost).FullName), KeypadMenuHost)
        Host.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        MusicServicesDomain.Unload(_Domain)
        Try
            Directory.Delete(Folder, True)
        Catch ex As IOException
        End Try
    End Sub

    <Fact>
    Public Sub KeysBrowseTheMenuPlayASelectionAndSetShuffleAndRepeat()
        ' Cancel outside the menus opens them; Next and Enter move and select
        Assert.Equal("Clear All Songs", Host.Press(AVKeypadButtons.KP_MenuExit))
        Assert.True(Host.MoveTo("Windows Music"))
        Host.Press(AVKeypadButtons.KP_Enter)
        Assert.True(Host.MoveTo("Albums"))
        Host.Press(AVKeypadButtons.KP_Enter)
        Assert.True(Host.MoveTo("Open Air"))
        Host.Press(AVKeypadButtons.KP_Enter)
        Assert.True(Host.MoveTo("[Play All]"))
        Host.Press(AVKeypadButtons.KP_Enter)
        Assert.Equal("All songs added", Host.Message)
        Assert.Equal(2, Host.QueueCount)

        ' up to the top closes the menus; Cancel opens them again at the first item
        For i As Integer = 1 To 5
            If Host.MenusOpen Then Host.Press(AVKeypadButtons.KP_MenuExit)
        Next
        Assert.False(Host.MenusOpen)
        Assert.Equal("Clear All Songs", Host.Press(AVKeypadButtons.KP_MenuExit))
        Assert.True(Host.MoveTo("Shuffle Mode"))
        Assert.Equal("On", Host.Press(AVKeypadButtons.KP_Enter))
        Host.Press(AVKeypadButtons.KP_Enter)
        Assert.Equal("Shuffle On", Host.Message)
        Assert.True(Host.Shuffle)

        ' a setting goes back to its parent item
        Assert.Equal("Shuffle Mode", Host.Current)
        Assert.True(Host.MoveTo("Repeat Mode"))
        Host.Press(AVKeypadButtons.KP_Enter)
        Assert.True(Host.MoveTo("Once"))
        Host.Press(AVKeypadButtons.KP_Enter)
        Assert.Equal("Repeat Once", Host.Message)
        Assert.Equal(CInt(RepeatModeEnum.RepeatOnceOnly), Host.RepeatMode)
    End Sub
End Class

''' <summary>Runs the matrix, the service and the keypad menus inside the test's AppDomain.</summary>
Public Class KeypadMenuHost
    Inherits MarshalByRefObject

    Private Matrix As LanraLorDemo

    Public Sub Start()
        Dim nav As Object = BelnoVio.SystemSvc.Music
        Devices.WMPInterface.MediaLibrary.EnableMediaLibrary(MediaItemTypeEnum.WM) = True
        Dim services As New Remote.MusicServices.MSManager
        services.LoadMusicServicesConfig()
        LanraLor.AppStatusNotification.NotifyAppStatus.AppInitialized = True
        Matrix = New LanraLorDemo(Devices.BaseObjects.BaseGlobals.RootObj)
        Matrix.Init()
        Matrix.Capabilities = Matrix.Capabilities Or MatrixCapabilityFlags.Display_Keypad_Message
        CurrentMatrix.Matrix = Matrix
        ApplicationGlobals.Globals.glbRefreshKeypadTimer = New System.Timers.Timer(ApplicationGlobals.Globals.glbRefreshKeypadInterval)
        Keypad.BuildKeypadList(Matrix)
    End Sub

    Public Function Press(ByVal key As AVKeypadButtons) As String
        Keypad.KeypadEventHandler(Matrix, New KeypadEventArgs(0, 0, key))
        Return Current()
    End Function

    Public Function Current() As String
        Return Server().Peek(0)
    End Function

    ''' <summary>Presses Next until the menu shows Text, at most 20 times.</summary>
    Public Function MoveTo(ByVal Text As String) As Boolean
        For i As Integer = 1 To 20
            If Current() = Text Then Return True
            Press(AVKeypadButtons.KP_Next)
        Next
        Return False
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

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class
