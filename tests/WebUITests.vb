Imports System.IO
Imports System.Net
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Http
Imports System.Text.RegularExpressions
Imports Remote
Imports Xunit

''' <summary>
''' The service program (LanraLor.exe, fixed ports 7007/8731) in a folder of its own with three
''' songs in its media folder, and the web UI in front of it through 003_lanralor/serve.sh (nginx
''' and fastcgi-mono-server4 on free ports). The matrix is made as SetupHW makes it.
''' </summary>
Public Class WebUIServer
    Implements IDisposable

    Public ReadOnly Url As String
    ''' <summary>Where the home page sent a browser before setup.</summary>
    Public ReadOnly PageBeforeSetup As String
    Private ReadOnly Service As Process
    Private ReadOnly Web As Process
    Private ReadOnly Folder As String

    Public Sub New()
        Dim root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
        Folder = MediaTestFiles.NewFolder("webui")
        Dim music As String = Path.Combine(Folder, "data", "Music")
        MediaTestFiles.MakeWav(Path.Combine(music, "a1.wav"), "Blue Sky", "Open Air", "The Clouds", "Pop", 1, MediaTestFiles.PngBytes(4, 4))
        MediaTestFiles.MakeWav(Path.Combine(music, "a2.wav"), "Grey Rain", "Open Air", "The Clouds", "Pop", 2, MediaTestFiles.PngBytes(4, 4))
        MediaTestFiles.MakeWav(Path.Combine(music, "b1.wav"), "Night Drive", "Late Hours", "Motor Club", "Rock", 1)

        ' the service holds the machine-wide artwork cache files while it runs (see MusicServicesTests)
        Devices.WMPInterface.AlbumArtworkCache.Close()
        Service = ServiceProgram.Start(ServiceProgram.Exe, Folder)

        Dim port As Integer = MusicServicesDomain.FreePort()
        Url = "http://127.0.0.1:" & port & "/LanraLor/"
        Dim serve As New ProcessStartInfo("sh", """" & Path.Combine(root, "003_lanralor", "serve.sh") & """") With {.UseShellExecute = False}
        serve.EnvironmentVariables("PORT") = CStr(port)
        serve.EnvironmentVariables("FCGI") = CStr(MusicServicesDomain.FreePort())
        serve.EnvironmentVariables("RUN") = Path.Combine(Folder, "web")
        Web = Process.Start(serve)

        ' xunit does not dispose a fixture whose constructor throws, so the servers are stopped here
        Try
            WaitFor("ApplicationStatus", """Initialized"":true")
            PageBeforeSetup = New WebUIBrowser(Url, 0).Get("Default.aspx").Url
            SyncLock GetType(RemoteObjectsServer)
                If ChannelServices.GetChannel("RemoteObjectsTests client") Is Nothing Then
                    ChannelServices.RegisterChannel(New HttpClientChannel(New Hashtable From {{"name", "RemoteObjectsTests client"}}, Nothing), False)
                End If
            End SyncLock
            CType(Activator.GetObject(GetType(iSettings), "http://127.0.0.1:7007/RemoteSettingsObject.soap"), iSettings).Controller = New ControllerSettings With {.Type = ControllerTypeEnum.LanraLorDemo}
            WaitFor("IsAppSetupRequired", """d"":false")
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    Private Sub WaitFor(ByVal method As String, ByVal answer As String)
        Dim deadline As Date = Now.AddSeconds(90)
        Do
            Try
                If Json(method, "{}").Contains(answer) Then Return
            Catch ex As WebException
            End Try
            Threading.Thread.Sleep(500)
        Loop While Now < deadline
    End Sub

    ''' <summary>A JSON call to LanraLorSvc.asmx as the page scripts make it.</summary>
    Public Function Json(ByVal method As String, ByVal body As String) As String
        Using client As New WebClient()
            client.Headers.Add("Content-Type", "application/json; charset=utf-8")
            Return client.UploadString(Url & "LanraLorSvc.asmx/" & method, body)
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' serve.sh stops nginx and fastcgi-mono-server4 on SIGTERM
        Process.Start("kill", "-TERM " & Web.Id).WaitForExit()
        Web.WaitForExit(10000)
        Service.StandardInput.WriteLine()
        If Not Service.WaitForExit(30000) Then Service.Kill()
        ' rm does not follow the link to the web app's folder that serve.sh made inside RUN
        Process.Start("rm", "-rf """ & Folder & """").WaitForExit()
    End Sub
End Class

''' <summary>
''' A browser whose scripts are reduced to what they send: its cookies, the last page's hidden
''' fields on a postback, and the window size the page script reports.
''' </summary>
Public Class WebUIBrowser
    Private ReadOnly BaseUrl As String
    Private ReadOnly Cookies As New CookieContainer
    Public Page As String
    Public Url As String

    Public Sub New(ByVal baseUrl As String, ByVal zone As Integer)
        Me.BaseUrl = baseUrl
        Cookies.Add(New Cookie("LanraLorZone", CStr(zone), "/", "127.0.0.1"))
    End Sub

    Public Function [Get](ByVal name As String) As WebUIBrowser
        Return Send(BaseUrl & name, Nothing)
    End Function

    Public Function PostBack(ByVal target As String, ByVal argument As String) As WebUIBrowser
        Dim form As String = "__EVENTTARGET=" & Uri.EscapeDataString(target) & "&__EVENTARGUMENT=" & Uri.EscapeDataString(argument)
        For Each input As Match In Regex.Matches(Page, "<input type=""hidden""([^>]*)>")
            Dim name As String = Regex.Match(input.Groups(1).Value, "name=""([^""]*)""").Groups(1).Value
            Dim value As String = WebUtility.HtmlDecode(Regex.Match(input.Groups(1).Value, "value=""([^""]*)""").Groups(1).Value)
            If name = "__EVENTTARGET" OrElse name = "__EVENTARGUMENT" Then Continue For
            If name = "browserWindowHeightHF" Then value = "900"
            If name = "browserWindowWidthHF" Then value = "1400"
            form &= "&" & Uri.EscapeDataString(name) & "=" & Uri.EscapeDataString(value)
        Next
        Return Send(Url, form)
    End Function

    Private Function Send(ByVal address As String, ByVal form As String) As WebUIBrowser
        Dim request As HttpWebRequest = CType(WebRequest.Create(address), HttpWebRequest)
        request.CookieContainer = Cookies
        If form IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(form)
            Using body As Stream = request.GetRequestStream()
                body.Write(bytes, 0, bytes.Length)
            End Using
        End If
        Using response As WebResponse = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
            Page = reader.ReadToEnd()
            Url = response.ResponseUri.ToString()
        End Using
        Return Me
    End Function
End Class

Public Class WebUITests
    Implements IClassFixture(Of WebUIServer)

    Private ReadOnly Server As WebUIServer

    Public Sub New(ByVal server As WebUIServer)
        Me.Server = server
    End Sub

    <Fact>
    Public Sub TheMainPageShowsTheZoneThatTheWebServiceChanges()
        Assert.EndsWith("/LanraLor/CheckSetup.aspx", Server.PageBeforeSetup)

        Dim browser As New WebUIBrowser(Server.Url, 1)
        Dim page As String = browser.Get("Default.aspx").Page
        Assert.Contains("<span id=""miZone_Text"">Dining Rm</span>", page)
        Assert.Contains("<span id=""miSource_Text"">Player 1</span>", page)

        Server.Json("SetZonePower", "{""zone"":1,""value"":true,""delay"":0}")
        Server.Json("SetZoneVolume", "{""zone"":1,""volume"":27}")
        Server.Json("SetZoneSource", "{""zone"":1,""sourceID"":2}")
        Assert.Contains("""Name"":""Dining Rm"",""SourceID"":2,""Power"":true,""Volume"":27,""Mute"":false", Server.Json("GetZones", "{}"))
        Server.Json("SetMuteMode", "{""zone"":1,""value"":true}")
        Assert.Matches("""Name"":""Dining Rm""[^}]*""Mute"":true", Server.Json("GetZones", "{}"))
        Assert.Contains("Dining Rm<br>Player 3", browser.Get("Default.aspx").Page)

        Assert.Contains("name=""HFTotalNumberOfZones"" value=""12""", browser.Get("AllZones.aspx").Page)
        Server.Json("PowerAllZones", "{""power"":true}")
        Assert.DoesNotContain("""Power"":false", Server.Json("GetAllZonesInfo", "{}"))
    End Sub

    <Fact>
    Public Sub TheLibraryPlaysAnAlbumThatTheQueuePageListsAndClears()
        Dim browser As New WebUIBrowser(Server.Url, 0)
        Dim albums As String = browser.Get("SelectMusic.aspx").PostBack("", "").Page
        Assert.Contains("__doPostBack(&#39;SelectMusicCtl&#39;,&#39;Late Hours&#39;)", albums)
        Dim cover As Match = Regex.Match(albums, "&#39;Open Air&#39;\)"">\s*<img src=""/LanraLor/([^""]+)""")
        Using image As Drawing.Image = ImageAt(cover.Groups(1).Value)
            Assert.Equal(4, image.Width)
        End Using

        Dim album As String = browser.PostBack("SelectMusicCtl", "Open Air").Page
        Assert.Contains("Blue Sky", album)
        Assert.Contains("Grey Rain", album)
        browser.PostBack("miPlayNow", "")

        Dim queue As String = browser.Get("ViewMusicQueue.aspx").Page
        Assert.Contains("__doPostBack(&#39;MusicQueueCtl&#39;,&#39;1&#39;)", queue)
        Assert.DoesNotContain("__doPostBack(&#39;MusicQueueCtl&#39;,&#39;2&#39;)", queue)
        Using image As Drawing.Image = ImageAt(Regex.Match(queue, "src=""/LanraLor/(GetImage2\.aspx[^""]+)""").Groups(1).Value)
            Assert.Equal(200, image.Height)
        End Using
        Assert.Contains("No items in Queue.", browser.PostBack("miClearQueue", "").Page)
    End Sub

    Private Function ImageAt(ByVal htmlPath As String) As Drawing.Image
        Using client As New WebClient()
            Return Drawing.Image.FromStream(New MemoryStream(client.DownloadData(Server.Url & WebUtility.HtmlDecode(htmlPath))))
        End Using
    End Function

    <Fact>
    Public Sub TheLicencePageShowsTheEvaluationAndRefusesAnActivation()
        Dim browser As New WebUIBrowser(Server.Url, 0)
        Assert.Contains("You cannot activate an evaluation copy.", browser.Get("License.aspx").Page)
        Dim page As String = browser.PostBack("ActivateCMD", "").Page
        Assert.Matches("Evaluation Copy \(\d+ day\(s\) remaining\)", page)
        Assert.DoesNotContain("has been activated", page)
    End Sub

    <Fact>
    Public Sub CynenixServiceTakesItsParametersFromTheQueryString()
        Using client As New WebClient()
            client.Headers.Add("Content-Type", "application/json; charset=utf-8")
            client.UploadString(Server.Url & "CynenixService.svc/SetZoneVolume?ZoneID=3&Volume=41", "{}")
            client.Headers.Add("Content-Type", "application/json; charset=utf-8")
            Dim status As String = client.UploadString(Server.Url & "CynenixService.svc/GetAppStatus?ZoneID=3", "{}")
            Assert.Contains("""AppInitialized"":true", status)
            ' zone 3's fields, in name order, with no other zone's volume between
            Assert.Matches("""Volume"":41,((?!""Volume"").)*""ZoneID"":3}", status)
        End Using
    End Sub
End Class
