Imports System.IO
Imports System.Net.Sockets
Imports System.Threading
Imports Devices.WMPInterface
Imports Remote.MusicServices
Imports Xunit

''' <summary>
''' Scrobbling of a played track with the Last.fm session of the music service, in the test's
''' own AppDomain. The stand-in server runs as its own process here, so that it can be stopped.
''' </summary>
<Collection("Music services")>
Public Class ScrobbleTests
    Implements IDisposable

    Private ReadOnly _Folder As String = NewFolder("ScrobbleTests")
    Private ReadOnly _Port As Integer = FreePort()
    Private ReadOnly _Domain As AppDomain
    Private ReadOnly _Scrobbling As ScrobblingInDomain
    Private _Server As Process

    Public Sub New()
        _Domain = Create(Of ScrobblingInDomain)(_Folder, _Port)
        _Scrobbling = Make(Of ScrobblingInDomain)(_Domain)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        StopServer()
        _Scrobbling.Close()
        Unload(_Domain)
        Directory.Delete(_Folder, True)
    End Sub

    Private Sub StartServer()
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MusicWebServices.exe")
        _Server = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & _Port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        _Server.BeginOutputReadLine()
        Dim until As Date = Now.AddSeconds(10)
        Do
            Try
                Using c As New TcpClient("127.0.0.1", _Port)
                End Using
                Exit Do
            Catch ex As SocketException When Now < until
                Thread.Sleep(100)
            End Try
        Loop
    End Sub

    Private Sub StopServer()
        If _Server IsNot Nothing AndAlso Not _Server.HasExited Then _Server.Kill() : _Server.WaitForExit()
    End Sub

    <Fact>
    Public Sub APlayedTrackIsKeptInScrobbleXmlUntilItCanBeSent()
        StartServer()
        ' signed out: the play waits in the queue and is saved on close
        Assert.Equal({"The Band|Morning"}, _Scrobbling.Play(SignIn:=False, WaitSeconds:=0))
        ' signed in, then the service goes away: the play is tried, kept, and saved again
        Assert.True(_Scrobbling.SignIn())
        StopServer()
        Assert.Equal({"The Band|Morning"}, _Scrobbling.Play(SignIn:=False, WaitSeconds:=7))
        ' the service is back: the saved play is sent and the file is left empty
        StartServer()
        Assert.Empty(_Scrobbling.Play(SignIn:=True, WaitSeconds:=7))
    End Sub
End Class

Public Class ScrobblingInDomain
    Inherits MarshalByRefObject

    Private ReadOnly _LastFm As New MSLastFm
    Private _Played As Boolean = False

    Private ReadOnly Property ScrobbleFile As String
        Get
            Return FileIO.SpecialDirectories.AllUsersApplicationData & "\scrobble.xml"
        End Get
    End Property

    Public Sub New()
        File.Delete(ScrobbleFile)
    End Sub

    Public Sub Close()
        MediaLibrary.Close()
        File.Delete(ScrobbleFile)
    End Sub

    Public Function SignIn() As Boolean
        Return _LastFm.VerifyMusicServiceCredentials("listener", "listen", "standinkey", "standinsecret")
    End Function

    ''' <summary>
    ''' Starts a scrobbler with the service's session (it loads scrobble.xml), plays the track the
    ''' first time, lets the worker run, closes the scrobbler and returns the plays left in
    ''' scrobble.xml (artist|title).
    ''' </summary>
    Public Function Play(ByVal SignIn As Boolean, ByVal WaitSeconds As Integer) As String()
        If SignIn Then Me.SignIn()
        Dim scrobbler As New Lastfm.Scrobbling.Scrobble
        scrobbler.LastFMSession = MSLastFm.LastFmSession
        If Not _Played Then
            scrobbler.TrackScrobble(New MusicServiceStreamItem("lib") With {.Artists = "The Band", .Title = "Morning", .Album = "Blue Sky", .LastPlayed = Now})
            _Played = True
        End If
        ' the worker sends one item a pass, every 5 s
        Thread.Sleep(WaitSeconds * 1000)
        scrobbler.Close()
        Return XElement.Load(ScrobbleFile).<ScrobbleItem>.Select(Function(i) i.<artist>.Value & "|" & i.<track>.Value).ToArray()
    End Function
End Class
