Imports System.IO
Imports Devices.AVMatrixSwitch
Imports LanraLor.Keypads.NuvoNet
Imports Remote
Imports Xunit

''' <summary>
''' The NuVoNet adapter on a NUVO Grand Concerto whose serial port is one end of a pty pair (socat,
''' through the FileStream port chosen by UseDotNetSerialPort=false); the test holds the other
''' end as the control pads' side of the line. Matrix, service and adapter run in an AppDomain of
''' their own whose config names the port's path.
''' </summary>
<Collection("MediaLibrary")>
Public Class NuvoNetAdapterTests
    Implements IDisposable

    Private ReadOnly Folder As String = MediaTestFiles.NewFolder("nuvonet")
    Private ReadOnly Socat As Process
    Private ReadOnly Line As FileStream
    Private ReadOnly _Domain As AppDomain
    Private ReadOnly Host As NuvoNetHost
    Private ReadOnly Received As New List(Of String)
    Private ReadOnly Reader As Threading.Thread

    Public Sub New()
        Dim media As String = Path.Combine(Folder, "Media")
        MediaTestFiles.MakeWav(Path.Combine(media, "a1.wav"), "Blue Sky", "Open Air", "The Clouds", "Pop", 1)
        MediaTestFiles.MakeWav(Path.Combine(media, "a2.wav"), "Grey Rain", "Open Air", "The Clouds", "Pop", 2)
        Socat = PtyPair.Start(Path.Combine(Folder, "pads"), Path.Combine(Folder, "ttyNV1"))
        Line = New FileStream(Path.Combine(Folder, "pads"), FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
        Reader = New Threading.Thread(AddressOf ReadLines) With {.IsBackground = True}
        Reader.Start()

        Dim config As String = Path.Combine(Folder, "nuvo.config")
        File.WriteAllText(config,
            "<?xml version=""1.0"" encoding=""utf-8""?><configuration><appSettings>" &
            "<add key=""ApplicationDataPath"" value=""" & Folder & """ />" &
            "<add key=""WMPMediaFolder"" value=""" & media & """ />" &
            "<add key=""UseDotNetSerialPort"" value=""false"" />" &
            "<add key=""SerialPortNameFormat"" value=""" & Path.Combine(Folder, "ttyNV{0}") & """ />" &
            "<add key=""NuvoPostCommandDelay"" value=""0"" />" &
            "</appSettings></configuration>")
        Dim setup As New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = config}
        Devices.WMPInterface.AlbumArtworkCache.Close()
        _Domain = AppDomain.CreateDomain("NuvoNetAdapterTests", Nothing, setup)
        Host = CType(_Domain.CreateInstanceAndUnwrap(GetType(NuvoNetHost).Assembly.FullName, GetType(NuvoNetHost).FullName), NuvoNetHost)
        Host.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Host.Close()
        MusicServicesDomain.Unload(_Domain)
        Line.Close()
        Socat.Kill()
        Socat.WaitForExit()
        Try
            Directory.Delete(Folder, True)
        Catch ex As IOException
        End Try
    End Sub

    Private Sub ReadLines()
        Dim sb As New System.Text.StringBuilder
        Try
            Do
                Dim b As Integer = Line.ReadByte()
                If b < 0 Then Exit Do
                If b = 13 Then
                    SyncLock Received
                        Received.Add(sb.ToString)
                    End SyncLock
                    sb.Clear()
                Else
                    sb.Append(ChrW(b))
                End If
            Loop
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Send(ByVal Message As String)
        Dim bytes As Byte() = System.Text.Encoding.ASCII.GetBytes(Message & vbCr)
        Line.Write(bytes, 0, bytes.Length)
        Line.Flush()
    End Sub

    ''' <summary>Waits up to 5 s for lines sent after From that start with Prefix.</summary>
    Private Function WaitFor(ByVal From As Integer, ByVal Prefix As String, Optional ByVal Count As Integer = 1) As List(Of String)
        Dim until As Date = Now.AddSeconds(5)
        Do
            SyncLock Received
                Dim found As List(Of String) = Received.Skip(From).Where(Function(l) l.StartsWith(Prefix)).ToList
                If found.Count >= Count Then Return found
            End SyncLock
            Threading.Thread.Sleep(20)
        Loop While Now < until
        Return New List(Of String)
    End Function

    Private Function Mark() As Integer
        SyncLock Received
            Return Received.Count
        End SyncLock
    End Function

    ''' <summary>The menu ID ("0x..") of the item with this text in MENUITEM lines.</summary>
    Private Shared Function ItemID(ByVal Lines As List(Of String), ByVal Text As String) As String
        Dim item As String = Lines.First(Function(l) l.EndsWith("""" & Text & """"))
        Return item.Substring(item.IndexOf("MENUITEM") + 8).Split(","c)(0)
    End Function

    Private Function Request(ByVal MenuID As String) As List(Of String)
        Dim m As Integer = Mark()
        Send("#Z1S1MENUREQ" & MenuID & ",0,0,0")
        Dim header As List(Of String) = WaitFor(m, "*S1Z1MENU0x")
        If header.Count = 0 Then Return header
        ' the header's seventh field is the number of items that follow
        Return WaitFor(m, "*S1Z1MENU", CInt(header(0).Split(","c)(6)) + 1)
    End Function

    <Fact>
    Public Sub AMenuRequestIsAnsweredWithItsItemsAndAnItemIsPlayed()
        ' the adapter announces the media player sources and the top menu
        Assert.Equal({"*SNUMBERS1,0,0,0,0,0"}, WaitFor(0, "*SNUMBERS"))
        Assert.Single(WaitFor(0, "*S1MENU0x"))

        ' the root comes back as 0xFFFFFFFF, the ID the adapter gave it
        Dim root As List(Of String) = Request("0xFFFFFFFF")
        Assert.StartsWith("*S1Z1MENU0xFFFFFFFF,", root(0))
        Assert.EndsWith(",""Root""", root(0))
        Dim albums As List(Of String) = Request(ItemID(Request(ItemID(root, "Windows Music")), "Albums"))

        ' Play on an album queues its songs and shows a message on the pads
        Dim m As Integer = Mark()
        Send("#Z1S1BUTTON2,1,0x1," & ItemID(albums, "Open Air") & ",0")
        Assert.Contains(WaitFor(m, "*S1Z"), Function(l) l.Contains("MSG""All songs added"""))
        Assert.Equal(2, Host.QueueCount)
    End Sub
End Class

''' <summary>Runs the matrix, the service and the NuVoNet adapter inside the test's AppDomain.</summary>
Public Class NuvoNetHost
    Inherits MarshalByRefObject

    Private Matrix As NUVO_Grand_Concerto
    Private Adapter As NUVO_NetAdapter

    Public Sub Start()
        Dim nav As Object = BelnoVio.SystemSvc.Music
        Devices.WMPInterface.MediaLibrary.EnableMediaLibrary(MediaItemTypeEnum.WM) = True
        Dim services As New Remote.MusicServices.MSManager
        services.LoadMusicServicesConfig()
        LanraLor.AppStatusNotification.NotifyAppStatus.AppInitialized = True
        Matrix = New NUVO_Grand_Concerto(Devices.BaseObjects.BaseGlobals.RootObj)
        Matrix.Init()
        Matrix.Sources(0).SourceType.Value = SourceTypeDef.WMPDevice
        CurrentMatrix.Matrix = Matrix
        ApplicationGlobals.Globals.glbRefreshKeypadTimer = New System.Timers.Timer(ApplicationGlobals.Globals.glbRefreshKeypadInterval)
        Adapter = New NUVO_NetAdapter(Matrix)
        Adapter.ReInitializeAdapter()
    End Sub

    Public Function QueueCount() As Integer
        Dim song As BelnoVio.NowPlayingMediaItem2 = New BelnoVio.SystemSvc().GetCurrentSongBySource2(Matrix.Sources(0))
        Return If(song Is Nothing, 0, song.QueueCount)
    End Function

    Public Sub Close()
        Adapter.Close()
        Matrix.CloseSerialPort()
    End Sub

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class
