Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports LanraLor.MusicServices.MusicInfo
Imports Remote
Imports Xunit

''' <summary>
''' Artist photos through MusicInfo and the Last.fm client, served by the music web services
''' stand-in on a free port. MusicInfo runs in its own AppDomain, whose config file sets
''' LastfmBaseURL to that server (and whose shared image cache starts empty).
''' </summary>
Public Class MusicInfoTests
    Implements IDisposable

    Private ReadOnly _Folder As String = Path.Combine(Path.GetTempPath(), "MusicInfoTests-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly _Server As MusicWebServices.StandInServer
    Private ReadOnly _Domain As AppDomain
    Private ReadOnly _Info As MusicInfoInDomain

    Public Sub New()
        Directory.CreateDirectory(_Folder)
        Dim data As String = Path.Combine(_Folder, "data.xml")
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        ' The ApiKey matches the key and secret that Load sets. The artist's photos are one
        ' landscape pair, one portrait pair and one square size, so all three orientations appear.
        Call <MusicWebServices><Lastfm>
                 <ApiKey key="testkey" secret="testsecret"/>
                 <Artist name="The Band">
                     <Image><Size width="126" height="80">/img/1s.jpg</Size><Size width="500" height="320">/img/1l.jpg</Size></Image>
                     <Image><Size width="80" height="126">/img/2s.jpg</Size><Size width="320" height="500">/img/2l.jpg</Size></Image>
                     <Image><Size width="300" height="300">/img/3.jpg</Size></Image>
                 </Artist>
             </Lastfm></MusicWebServices>.Save(data)
        _Server = New MusicWebServices.StandInServer(data, port)
        _Server.Start()

        Dim config As String = Path.Combine(_Folder, "musicinfo.config")
        Call <configuration><appSettings>
                 <add key="LastfmBaseURL" value=<%= _Server.BaseURL & "2.0/" %>/>
             </appSettings></configuration>.Save(config)
        ' ApplicationBase is this test's folder, so the new domain can load this assembly and
        ' MusicInfo.
        Dim setup As New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = config}
        _Domain = AppDomain.CreateDomain("MusicInfoTests", Nothing, setup)
        ' MusicInfoInDomain derives from MarshalByRefObject, so this returns a proxy. Every call
        ' on _Info runs inside the other domain against its own MusicInfo state.
        _Info = CType(_Domain.CreateInstanceAndUnwrap(GetType(MusicInfoInDomain).Assembly.FullName, GetType(MusicInfoInDomain).FullName), MusicInfoInDomain)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The domain reading the config file goes first. The server and the folder holding that
        ' file follow.
        AppDomain.Unload(_Domain)
        _Server.Stop()
        Directory.Delete(_Folder, True)
    End Sub

    <Fact>
    Public Sub ArtistImageURLsComeBackFilteredByOrientationAndSize()
        Assert.True(_Info.Load("The Band"))
        Dim img As String = _Server.BaseURL & "img/"
        ' each photo counts with its largest size; a square one is both landscape and portrait
        Assert.Equal({img & "1l.jpg", img & "3.jpg"}, _Info.URLs("the band", 300, 0, PictureFormatEnum.Landscape))
        ' Each photo is judged by its largest size, 320x500 and 300x300, so both qualify as
        ' portrait. "THE BAND" finds what Load stored for "The Band", so the artist match ignores
        ' case.
        Assert.Equal({img & "2l.jpg", img & "3.jpg"}, _Info.URLs("THE BAND", 0, 0, PictureFormatEnum.Portrait))
        ' A minimum height of 400 leaves only 2l.jpg at 500 high. 1l.jpg is 320 high and 3.jpg is
        ' 300.
        Assert.Equal({img & "2l.jpg"}, _Info.URLs("The Band", 0, 400, PictureFormatEnum.All))
    End Sub

    <Fact>
    Public Sub AnArtistTheServiceDoesNotKnowLoadsNothing()
        Assert.False(_Info.Load("Nobody"))
        ' An unknown artist gets Nothing, not an empty list, and URLs passes that Nothing through.
        Assert.Null(_Info.URLs("Nobody", 0, 0, PictureFormatEnum.All))
    End Sub
End Class

''' <summary>Calls MusicInfo inside the test's own AppDomain.</summary>
Public Class MusicInfoInDomain
    Inherits MarshalByRefObject

    Public Function Load(ByVal Artist As String) As Boolean
        MusicInfo.LastFmAPIKey = "testkey"
        MusicInfo.LastFmAPISecret = "testsecret"
        Return MusicInfo.GetArtistImages(Artist)
    End Function

    Public Function URLs(ByVal Artist As String, ByVal MinWidth As Integer, ByVal MinHeight As Integer, ByVal Format As PictureFormatEnum) As String()
        Dim list As List(Of String) = MusicInfo.GetArtistImagesURLs(Artist, MinWidth, MinHeight, Format)
        ' Nothing stays Nothing, so callers can tell an artist with no loaded images from an empty
        ' filtered result.
        Return If(list Is Nothing, Nothing, list.ToArray)
    End Function
End Class
