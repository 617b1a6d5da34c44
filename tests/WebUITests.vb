Imports System.IO
Imports System.Net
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

    ''' <summary>
    ''' This is the web UI's base address, ending in "/LanraLor/", and page names and service paths
    ''' are appended to it.
    ''' </summary>
    Public ReadOnly Url As String
    ''' <summary>Where the home page sent a browser before setup.</summary>
    Public ReadOnly PageBeforeSetup As String
    ''' <summary>
    ''' Dispose stops the service with a line on its standard input and kills it if it has not
    ''' exited after 30 s.
    ''' </summary>
    Private ReadOnly Service As Process
    ''' <summary>
    ''' This is the serve.sh shell process, and Dispose sends it SIGTERM.
    ''' </summary>
    Private ReadOnly Web As Process
    ''' <summary>
    ''' The folder holds the service's data, its media and the web UI's RUN folder, and Dispose
    ''' removes it.
    ''' </summary>
    Private ReadOnly Folder As String

    Public Sub New()
        ' serve.sh is looked up four folders above the test binaries.
        Dim root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
        Folder = MediaTestFiles.NewFolder("webui")
        Dim music As String = Path.Combine(Folder, "data", "Music")
        ' Two tracks of one album have a 4x4 cover and a third track from another artist has none;
        ' the tests count on these tags, such as "Open Air" having two tracks and a cover 4 pixels
        ' wide.
        MediaTestFiles.MakeWav(Path.Combine(music, "a1.wav"), "Blue Sky", "Open Air", "The Clouds", "Pop", 1, MediaTestFiles.PngBytes(4, 4))
        MediaTestFiles.MakeWav(Path.Combine(music, "a2.wav"), "Grey Rain", "Open Air", "The Clouds", "Pop", 2, MediaTestFiles.PngBytes(4, 4))
        MediaTestFiles.MakeWav(Path.Combine(music, "b1.wav"), "Night Drive", "Late Hours", "Motor Club", "Rock", 1)

        ' the service holds the machine-wide artwork cache files while it runs (see MusicServicesTests)
        Devices.WMPInterface.AlbumArtworkCache.Close()
        ' The service is started after the cache is closed and before the web UI that talks to it.
        Service = ServiceProgram.Start(ServiceProgram.Exe, Folder)

        Dim port As Integer = MusicServicesDomain.FreePort()
        Url = "http://127.0.0.1:" & port & "/LanraLor/"
        ' serve.sh takes its settings from the environment: PORT is the port Url points at, FCGI
        ' is a second free port and RUN is a folder under Folder.
        Dim serve As New ProcessStartInfo("sh", """" & Path.Combine(root, "003_lanralor", "serve.sh") & """") With {.UseShellExecute = False}
        serve.EnvironmentVariables("PORT") = CStr(port)
        serve.EnvironmentVariables("FCGI") = CStr(MusicServicesDomain.FreePort())
        serve.EnvironmentVariables("RUN") = Path.Combine(Folder, "web")
        Web = Process.Start(serve)

        ' xunit does not dispose a fixture whose constructor throws, so the servers are stopped here
        Try
            ' The order matters: the home page is asked for only once the service reports itself
            ' initialised, so PageBeforeSetup records where it sent a browser while setup was
            ' still required; after the demo controller is set, IsAppSetupRequired is polled until
            ' it answers false.
            WaitFor("ApplicationStatus", """Initialized"":true")
            ' Redirects are followed, so this is the address the browser ended at, not
            ' Default.aspx.
            PageBeforeSetup = New WebUIBrowser(Url, 0).Get("Default.aspx").Url
            ' The controller is set over the remoting channel on port 7007, not through the web
            ' UI.
            RemoteObjectsServer.ClientAt(Of iSettings)("http://127.0.0.1:7007/RemoteSettingsObject.soap").Controller = New ControllerSettings With {.Type = ControllerTypeEnum.LanraLorDemo}
            WaitFor("IsAppSetupRequired", """d"":false")
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' It polls a web service method every half second for up to 90 s until the reply contains the
    ''' text, and a WebException counts as a miss; on timeout it returns without failing, and a
    ''' later assertion reports the problem.
    ''' </summary>
    Private Sub WaitFor(ByVal method As String, ByVal answer As String)
        Dim deadline As Date = Now.AddSeconds(90)
        Do
            Try
                ' Contains is a plain substring test, so the answer must match the JSON text
                ' exactly, quotes included.
                If Json(method, "{}").Contains(answer) Then Return
            Catch ex As WebException
            End Try
            Threading.Thread.Sleep(500)
        Loop While Now < deadline
    End Sub

    ''' <summary>A JSON call to LanraLorSvc.asmx as the page scripts make it.</summary>
    Public Function Json(ByVal method As String, ByVal body As String) As String
        ' Each call uses a new client, so the header is set every time, and an error status throws
        ' WebException.
        Using client As New WebClient()
            client.Headers.Add("Content-Type", "application/json; charset=utf-8")
            Return client.UploadString(Url & "LanraLorSvc.asmx/" & method, body)
        End Using
    End Function

    ''' <summary>A zone as the service's WCF GetZoneInfo gives it (SOAP reply).</summary>
    Public Function ZoneInfo(ByVal id As Integer) As String
        ' It skips the web UI and asks the service's own SOAP endpoint on port 8731, so tests can
        ' check what a page changed in the service itself.
        Using client As New WebClient()
            client.Headers.Add("Content-Type", "text/xml; charset=utf-8")
            client.Headers.Add("SOAPAction", """http://LanraLor.com/WebService/2009/07/ISystemSvc/GetZoneInfo""")
            ' The reply is raw SOAP XML, and tests look for elements such as <Power>true</Power>
            ' in it.
            Return client.UploadString("http://127.0.0.1:8731/BelnoVio/SystemSvc/Basic", "<s:Envelope xmlns:s=""http://schemas.xmlsoap.org/soap/envelope/""><s:Body><GetZoneInfo xmlns=""http://LanraLor.com/WebService/2009/07""><ZoneID>" & id & "</ZoneID></GetZoneInfo></s:Body></s:Envelope>")
        End Using
    End Function

    ''' <summary>
    ''' The web servers are stopped first, then the service they call, and then the folder is
    ''' removed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' serve.sh stops nginx and fastcgi-mono-server4 on SIGTERM
        Process.Start("kill", "-TERM " & Web.Id).WaitForExit()
        ' The kill command is waited on first, then the shell gets 10 s to exit.
        Web.WaitForExit(10000)
        ' An empty line on standard input asks the service program to stop.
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
    ''' <summary>
    ''' Get prefixes names with BaseUrl, while PostBack instead posts to Url, the last page's
    ''' address.
    ''' </summary>
    Private ReadOnly BaseUrl As String
    ''' <summary>
    ''' One container serves every request, so session and zone cookies carry over from page to
    ''' page.
    ''' </summary>
    Private ReadOnly Cookies As New CookieContainer
    ''' <summary>
    ''' Page and Url hold the HTML and the final address of the last response, and PostBack reads
    ''' both.
    ''' </summary>
    Public Page As String
    Public Url As String

    ''' <summary>
    ''' The LanraLorZone cookie names the current zone for the pages, the same cookie the main
    ''' page's spinner leaves in a real browser.
    ''' </summary>
    Public Sub New(ByVal baseUrl As String, ByVal zone As Integer)
        Me.BaseUrl = baseUrl
        Cookies.Add(New Cookie("LanraLorZone", CStr(zone), "/", "127.0.0.1"))
    End Sub

    Public Function [Get](ByVal name As String) As WebUIBrowser
        Return Send(BaseUrl & name, Nothing)
    End Function

    ''' <summary>
    ''' It sends what __doPostBack would send: the target and argument as __EVENTTARGET and
    ''' __EVENTARGUMENT, plus every other hidden field of the last page as it was; visible fields
    ''' are not sent, and a prior Get or PostBack must have set Page and Url.
    ''' </summary>
    Public Function PostBack(ByVal target As String, ByVal argument As String) As WebUIBrowser
        Dim form As String = "__EVENTTARGET=" & Uri.EscapeDataString(target) & "&__EVENTARGUMENT=" & Uri.EscapeDataString(argument)
        ' The pattern finds only inputs written with type="hidden" right after "<input", and a
        ' field without a value attribute is sent empty.
        For Each input As Match In Regex.Matches(Page, "<input type=""hidden""([^>]*)>")
            Dim name As String = Regex.Match(input.Groups(1).Value, "name=""([^""]*)""").Groups(1).Value
            Dim value As String = WebUtility.HtmlDecode(Regex.Match(input.Groups(1).Value, "value=""([^""]*)""").Groups(1).Value)
            ' The page's own __EVENTTARGET and __EVENTARGUMENT fields are skipped so those names
            ' are not sent twice.
            If name = "__EVENTTARGET" OrElse name = "__EVENTARGUMENT" Then Continue For
            ' The page script would fill these with the window size, and here the server always
            ' sees a window 1400 wide and 900 high.
            If name = "browserWindowHeightHF" Then value = "900"
            If name = "browserWindowWidthHF" Then value = "1400"
            form &= "&" & Uri.EscapeDataString(name) & "=" & Uri.EscapeDataString(value)
        Next
        Return Send(Url, form)
    End Function

    ''' <summary>
    ''' A form of Nothing means a GET, and otherwise the form is posted as UTF-8; HttpWebRequest
    ''' follows redirects, so Url can differ from address, and an error status throws WebException.
    ''' </summary>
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
        ' Page and Url are both replaced and Me is returned, so calls chain and always read the
        ' newest response.
        Using response As WebResponse = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
            Page = reader.ReadToEnd()
            Url = response.ResponseUri.ToString()
        End Using
        Return Me
    End Function
End Class

''' <summary>
''' Debian's headless Chromium showing one page, driven through its DevTools protocol: Run
''' evaluates a script expression (single quotes only) in the page and gives the reply.
''' </summary>
Public Class Chromium
    Implements IDisposable

    ''' <summary>
    ''' Standard error is redirected and read asynchronously so Chromium's output is drained while
    ''' it runs.
    ''' </summary>
    Private ReadOnly Browser As Process
    ''' <summary>
    ''' Each instance gets a new profile folder, which Dispose removes.
    ''' </summary>
    Private ReadOnly Profile As String = MediaTestFiles.NewFolder("chromium")
    Private ReadOnly Socket As New WebSockets.ClientWebSocket
    ''' <summary>
    ''' Id numbers the DevTools requests, and Run uses it to pick out its reply.
    ''' </summary>
    Private Id As Integer

    Public Sub New(ByVal url As String)
        Dim port As Integer = MusicServicesDomain.FreePort()
        Browser = Process.Start(New ProcessStartInfo("chromium", "--headless --no-sandbox --disable-gpu --disable-background-networking --no-first-run --user-data-dir=""" & Profile & """ --remote-debugging-port=" & port & " """ & url & """") With {.UseShellExecute = False, .RedirectStandardError = True})
        Browser.BeginErrorReadLine()
        Dim pages As String = ""
        Dim deadline As Date = Now.AddSeconds(30)
        ' It polls /json/list every 300 ms for up to 30 s until a page target with a WebSocket
        ' address appears, and a WebException while Chromium starts counts as a miss.
        Do Until pages.Contains("webSocketDebuggerUrl") OrElse Now > deadline
            Threading.Thread.Sleep(300)
            Try
                pages = New WebClient().DownloadString("http://127.0.0.1:" & port & "/json/list")
            Catch ex As WebException
            End Try
        Loop
        ' The first webSocketDebuggerUrl is taken, which is the single page Chromium was started
        ' with.
        Socket.ConnectAsync(New Uri(Regex.Match(pages, """webSocketDebuggerUrl"":\s*""([^""]+)""").Groups(1).Value), Nothing).Wait()
    End Sub

    Public Function Run(ByVal expression As String) As String
        Id += 1
        ' The expression goes into the JSON string unescaped, so a double quote in it would end
        ' that string early; "\n" in a VB string stays a backslash and n, which JSON reads as a
        ' newline in the script.
        Dim request As Byte() = Text.Encoding.UTF8.GetBytes("{""id"":" & Id & ",""method"":""Runtime.evaluate"",""params"":{""expression"":""" & expression & """,""returnByValue"":true}}")
        Socket.SendAsync(New ArraySegment(Of Byte)(request), WebSockets.WebSocketMessageType.Text, True, Nothing).Wait()
        ' Messages are read until one starts with this request's id, and events or other replies
        ' in between are dropped; a message larger than the buffer arrives in parts and is joined
        ' in reply.
        Do
            Dim reply As New MemoryStream, buffer(65535) As Byte, part As WebSockets.WebSocketReceiveResult
            Do
                part = Socket.ReceiveAsync(New ArraySegment(Of Byte)(buffer), Nothing).Result
                reply.Write(buffer, 0, part.Count)
            Loop Until part.EndOfMessage
            Dim answer As String = Text.Encoding.UTF8.GetString(reply.ToArray())
            ' The match needs "id" as the reply's first field, and the whole JSON reply is
            ' returned unparsed.
            If answer.StartsWith("{""id"":" & Id & ",") Then Return answer
        Loop
    End Function

    ''' <summary>Runs the expression until its reply holds the text (30 s at most); gives the last reply.</summary>
    Public Function WaitFor(ByVal expression As String, ByVal text As String) As String
        ' The test is a substring match on the raw JSON reply, so text must be written as it
        ' appears there: a newline as \n, and a string value inside quotes, as in "value":"1"; on
        ' timeout the last reply comes back and the caller's assertion fails.
        Dim deadline As Date = Now.AddSeconds(30)
        Dim reply As String
        Do
            reply = Run(expression)
            If reply.Contains(text) Then Exit Do
            Threading.Thread.Sleep(300)
        Loop While Now < deadline
        Return reply
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Browser.Kill()
        ' The profile folder is removed only after Chromium has exited.
        Browser.WaitForExit()
        Process.Start("rm", "-rf """ & Profile & """").WaitForExit()
    End Sub
End Class

''' <summary>
''' All tests share one WebUIServer, so the zone power, sources and queue left by one test are seen
''' by the next, and tests that need a state set it first.
''' </summary>
Public Class WebUITests
    Implements IClassFixture(Of WebUIServer)

    Private ReadOnly Server As WebUIServer

    Public Sub New(ByVal server As WebUIServer)
        Me.Server = server
    End Sub

    <Fact>
    Public Sub TheMainPageShowsTheZoneThatTheWebServiceChanges()
        ' This page was taken in the fixture before setup was done, so it records the redirect to
        ' CheckSetup.aspx.
        Assert.EndsWith("/LanraLor/CheckSetup.aspx", Server.PageBeforeSetup)

        ' Zone cookie 1 makes Default.aspx show zone 1, named "Dining Rm".
        Dim browser As New WebUIBrowser(Server.Url, 1)
        Dim page As String = browser.Get("Default.aspx").Page
        Assert.Contains("<span id=""miZone_Text"">Dining Rm</span>", page)
        Assert.Contains("<span id=""miSource_Text"">Player 1</span>", page)

        ' These calls change zone 1 in the service directly, and the page fetched again afterwards
        ' must show them without any postback.
        Server.Json("SetZonePower", "{""zone"":1,""value"":true,""delay"":0}")
        Server.Json("SetZoneVolume", "{""zone"":1,""volume"":27}")
        ' Source IDs count from 0 and their names from 1, so sourceID 2 shows as "Player 3".
        Server.Json("SetZoneSource", "{""zone"":1,""sourceID"":2}")
        Assert.Contains("""Name"":""Dining Rm"",""SourceID"":2,""Power"":true,""Volume"":27,""Mute"":false", Server.Json("GetZones", "{}"))
        Server.Json("SetMuteMode", "{""zone"":1,""value"":true}")
        ' A regex is used because other fields sit between Name and Mute, and [^}]* keeps the
        ' match inside Dining Rm's object.
        Assert.Matches("""Name"":""Dining Rm""[^}]*""Mute"":true", Server.Json("GetZones", "{}"))
        Assert.Contains("Dining Rm<br>Player 3", browser.Get("Default.aspx").Page)

        ' The hidden field holds the zone count, which is 12.
        Assert.Contains("name=""HFTotalNumberOfZones"" value=""12""", browser.Get("AllZones.aspx").Page)
        Server.Json("PowerAllZones", "{""power"":true}")
        Dim all As String = Server.Json("GetAllZonesInfo", "{}")
        Assert.DoesNotContain("""Power"":false", all)
        Assert.DoesNotContain("null]", all)
    End Sub

    <Fact>
    Public Sub TheLibraryPlaysAnAlbumThatTheQueuePageListsAndClears()
        Dim browser As New WebUIBrowser(Server.Url, 0)
        ' The album list is read from the reply to an empty postback, and its onclick arguments
        ' are HTML-encoded, so the quotes appear as &#39;.
        Dim albums As String = browser.Get("SelectMusic.aspx").PostBack("", "").Page
        Assert.Contains("__doPostBack(&#39;SelectMusicCtl&#39;,&#39;Late Hours&#39;)", albums)
        ' The cover's src follows the Open Air link, relative to /LanraLor/, and decoding it must
        ' give the 4-pixel-wide PNG from the fixture.
        Dim cover As Match = Regex.Match(albums, "&#39;Open Air&#39;\)"">\s*<img src=""/LanraLor/([^""]+)""")
        Using image As Drawing.Image = ImageAt(cover.Groups(1).Value)
            Assert.Equal(4, image.Width)
        End Using

        ' Posting the album's name to SelectMusicCtl lists both of its tracks, and miPlayNow then
        ' queues them.
        Dim album As String = browser.PostBack("SelectMusicCtl", "Open Air").Page
        Assert.Contains("Blue Sky", album)
        Assert.Contains("Grey Rain", album)
        browser.PostBack("miPlayNow", "")

        Dim queue As String = browser.Get("ViewMusicQueue.aspx").Page
        ' With the album's two tracks queued, an entry posts back 1 but none posts back 2.
        Assert.Contains("__doPostBack(&#39;MusicQueueCtl&#39;,&#39;1&#39;)", queue)
        Assert.DoesNotContain("__doPostBack(&#39;MusicQueueCtl&#39;,&#39;2&#39;)", queue)
        ' the summary's info line is the track, not the artist again
        Assert.Matches("id=""qItemInfo"">\s*Track \d", queue)
        ' The queue's image comes from GetImage2.aspx, which serves the 4-pixel cover 200 pixels
        ' high.
        Using image As Drawing.Image = ImageAt(Regex.Match(queue, "src=""/LanraLor/(GetImage2\.aspx[^""]+)""").Groups(1).Value)
            Assert.Equal(200, image.Height)
        End Using
        ' Posting miClearQueue empties the queue, and the reply shows the empty text.
        Assert.Contains("No items in Queue.", browser.PostBack("miClearQueue", "").Page)
    End Sub

    <Fact>
    Public Sub TheMainPageScriptSwitchesAZoneOnAndSetsItsVolumeAndSource()
        ' Zones are put in a known state first because earlier tests on the shared server may have
        ' changed them.
        Server.Json("PowerAllZones", "{""power"":false}")
        Server.Json("SetZoneSource", "{""zone"":1,""sourceID"":0}")
        Using page As New Chromium(Server.Url & "Default.aspx")
            Dim state As String = "document.getElementById('pageSubTitleLbl').innerText"
            ' The label's three lines are zone, source and power, and the JSON reply escapes the
            ' newlines, hence \n in the text.
            page.WaitFor(state, "Kitchen\nPlayer 1\nOff")
            ' The second link of the zone menu selects zone 1.
            page.Run("document.querySelectorAll('#miZone a')[1].click()")
            page.WaitFor(state, "Dining Rm\nPlayer 1\nOff")
            page.Run("document.getElementById('miPower').click()")
            page.WaitFor(state, "On, volume")
            ' out of range: the service holds the volume at the zone's maximum
            page.Run("document.getElementById('volumeTB').value = '150'; document.getElementById('volumeSet').click()")
            page.WaitFor(state, "On, volume 100")
            ' The second source link is source ID 1, shown as Player 2.
            page.Run("document.querySelectorAll('#miSource a')[1].click()")
            Assert.Contains("Dining Rm\nPlayer 2\nOn, volume 100", page.WaitFor(state, "Player 2"))
        End Using
        ' The change is checked through the service's SOAP endpoint, and zone 0, which was not
        ' touched, is still off.
        Dim zone As String = Server.ZoneInfo(1)
        Assert.Contains("<Power>true</Power>", zone)
        Assert.Contains("<SourceID>1</SourceID>", zone)
        Assert.Contains("<Volume>100</Volume>", zone)
        Assert.Contains("<Power>false</Power>", Server.ZoneInfo(0))
    End Sub

    <Fact>
    Public Sub AZoneChosenWithTheMainPageSpinnerStaysChosenOnTheNextPages()
        Using page As New Chromium(Server.Url & "Default.aspx")
            Dim state As String = "document.getElementById('pageSubTitleLbl').innerText"
            page.WaitFor(state, "Kitchen")
            ' the server writes the zone and source lines; the script's state line comes after it has the zones
            page.WaitFor(state & ".split('\n').length", """value"":3")
            page.Run("document.querySelectorAll('#miZone a')[1].click()")
            ' Leaving the page waits until the spinner's partial postback has ended, so the zone
            ' choice has reached the server.
            page.WaitFor("Sys.WebForms.PageRequestManager.getInstance().get_isInAsyncPostBack()", """value"":false")
            page.Run("location.href = 'AllZones.aspx'")
            ' AllZones.aspx starts its list at the chosen zone.
            Assert.Contains("""value"":""1""", page.WaitFor("document.getElementById('HFFirstZoneToDisplay').value", """value"":""1"""))
            page.Run("location.href = 'Default.aspx'")
            Assert.Contains("Dining Rm", page.WaitFor(state, "Dining Rm"))
            ' The choice is kept in the LanraLorZone cookie, which the next pages read.
            Assert.Contains("LanraLorZone=1", page.Run("document.cookie"))
        End Using
    End Sub

    <Fact>
    Public Sub TheAllZonesScriptListsAPageOfZonesAndSwitchesThemAllOnAndOff()
        Server.Json("PowerAllZones", "{""power"":false}")
        Using page As New Chromium(Server.Url & "AllZones.aspx")
            Dim list As String = "document.getElementById('AllZones').innerText"
            ' innerText separates cells with a tab, hence \t; Master is not on the first page of
            ' zones, and Kitchen is not on the second.
            Assert.DoesNotContain("Master", page.WaitFor(list, "Pool\tOff"))
            page.Run("document.getElementById('pageDownButton').click()")
            Assert.DoesNotContain("Kitchen", page.WaitFor(list, "Master\tOff"))
            page.Run("document.getElementById('allOnButton').click()")
            page.WaitFor(list, "Master\tOn")
            ' The all-on button reached the service, since zone 0, on the other page, is now on.
            Assert.Contains("<Power>true</Power>", Server.ZoneInfo(0))
            page.Run("document.getElementById('allOffButton').click()")
            page.WaitFor(list, "Master\tOff")
        End Using
        Assert.Contains("<Power>false</Power>", Server.ZoneInfo(6))
    End Sub

    <Fact>
    Public Sub TheAllZonesScriptSwitchesAndLocksEachZoneAndSwitchesAGroup()
        Server.Json("PowerAllZones", "{""power"":false}")
        ' The group is made over the remoting channel with zone 3 in it, and the Finally removes
        ' the group so later tests don't see it.
        Dim sys As iSysInfo = RemoteObjectsServer.ClientAt(Of iSysInfo)("http://127.0.0.1:7007/RemoteMatrixObject.soap")
        Dim group As ZoneGroupInfo = sys.AddZoneGroup("Downstairs")
        sys.AddZoneToZoneGroup(group.ID, 3, 0, True)
        Try
            Using page As New Chromium(Server.Url & "AllZones.aspx")
                Dim list As String = "document.getElementById('AllZones').innerText"
                ' The template finds the table row whose first cell is the name filled in for {0}
                ' by String.Format.
                Dim row As String = "[...document.querySelectorAll('#AllZones tr')].find(r => r.cells[0].innerText == '{0}')"
                ' the service lists the group first (AppendZoneGroups is false), a page up from the first zone
                page.WaitFor(list, "Kitchen")
                page.Run("document.getElementById('pageUpButton').click()")
                page.WaitFor(list, "Downstairs\tOff")
                ' The group's row has a single input, Power, and no Lock button.
                Assert.Contains("""value"":1", page.Run(String.Format(row, "Downstairs") & ".querySelectorAll('input').length"))
                page.Run(String.Format(row, "Kitchen") & ".querySelector('[value=Power]').click()")
                page.Run(String.Format(row, "Dining Rm") & ".querySelector('[value=Lock]').click()")
                page.Run(String.Format(row, "Downstairs") & ".querySelector('[value=Power]').click()")
                ' Waiting for the lock to show as active and the group to show On makes the checks
                ' below run after the clicks have taken effect.
                page.WaitFor(String.Format(row, "Dining Rm") & ".querySelector('[value=Lock]').className", "menuItem_Active")
                page.WaitFor(list, "Downstairs\tOn")
            End Using
        Finally
            sys.RemoveZoneGroup(group.ID)
        End Try
        ' Kitchen (zone 0) is on, Dining Rm (zone 1) is locked and still off, and zone 3 is on
        ' through the group.
        Assert.Contains("<Power>true</Power>", Server.ZoneInfo(0))
        Dim locked As String = Server.ZoneInfo(1)
        Assert.Contains("<KeypadLock>true</KeypadLock>", locked)
        Assert.Contains("<Power>false</Power>", locked)
        Assert.Contains("<Power>true</Power>", Server.ZoneInfo(3))
    End Sub

    <Fact>
    Public Sub TheMusicBrowserScriptSearchesBrowsesPlaysAndQueues()
        ' The search term comes in the query string, so the list shows Grey Rain but not Blue Sky.
        Using page As New Chromium(Server.Url & "SelectMusic2.aspx?search=Rain")
            Dim items As String = "document.getElementById('musicItems').innerText"
            Assert.DoesNotContain("Blue Sky", page.WaitFor(items, "Grey Rain"))
            ' An item's first input plays it, leaving one item in zone 0's queue.
            page.Run("document.querySelector('#musicItems input').click()")
            page.WaitFor("document.getElementById('musicMessage').innerText", "Playing Grey Rain")
            Assert.Contains("""MPTotalItems"":1,", Server.Json("GetZoneStatus", "{""zone"":0}"))
            page.Run("document.getElementById('musicBack').click()")
            ' Each level is waited for before its link is clicked: Windows Music, then Albums,
            ' then Open Air.
            For Each name As String In {"Windows Music", "Albums", "Open Air"}
                page.WaitFor(items, name)
                page.Run("[...document.querySelectorAll('#musicItems a')].find(a => a.innerText == '" & name & "').click()")
            Next
            page.WaitFor(items, "Blue Sky")
            ' Blue Sky's second input adds it to the queue, making two items.
            page.Run("[...document.querySelectorAll('.musicItem')].find(d => d.innerText.startsWith('Blue Sky')).querySelectorAll('input')[1].click()")
            page.WaitFor("document.getElementById('musicMessage').innerText", "Added to the queue: Blue Sky")
        End Using
        Assert.Contains("""MPTotalItems"":2,", Server.Json("GetZoneStatus", "{""zone"":0}"))
    End Sub

    <Fact>
    Public Sub ARatingFromThePageLeavesTheQueueRepeatModeAsItWas()
        Dim sys As iSysInfo = RemoteObjectsServer.ClientAt(Of iSysInfo)("http://127.0.0.1:7007/RemoteMatrixObject.soap")
        ' Zone 2 is put on source 0, whose repeat mode is read through the remoting interface.
        Server.Json("SetZonePower", "{""zone"":2,""value"":true,""delay"":0}")
        Server.Json("SetZoneSource", "{""zone"":2,""sourceID"":0}")
        sys.RepeatMode(0) = False
        ' After the rating is sent for zone 2, source 0's repeat mode must still be False.
        Server.Json("SetRating", "{""ZoneID"":2,""Rating"":1}")
        Assert.False(sys.RepeatMode(0))
    End Sub

    ''' <summary>
    ''' htmlPath comes from an HTML attribute, so entities such as &amp;amp; are decoded before it
    ''' is used in the URL.
    ''' </summary>
    Private Function ImageAt(ByVal htmlPath As String) As Drawing.Image
        Using client As New WebClient()
            Return Drawing.Image.FromStream(New MemoryStream(client.DownloadData(Server.Url & WebUtility.HtmlDecode(htmlPath))))
        End Using
    End Function

    <Fact>
    Public Sub TheLicencePageShowsTheEvaluationAndRefusesAnActivation()
        Dim browser As New WebUIBrowser(Server.Url, 0)
        ' The demo is an evaluation copy, so activation is refused, and the posted page still
        ' shows the days remaining.
        Assert.Contains("You cannot activate an evaluation copy.", browser.Get("License.aspx").Page)
        Dim page As String = browser.PostBack("ActivateCMD", "").Page
        Assert.Matches("Evaluation Copy \(\d+ day\(s\) remaining\)", page)
        Assert.DoesNotContain("has been activated", page)
    End Sub

    <Fact>
    Public Sub AWakeupIndexPastTheZonesScheduleGivesTheSourceAndPlaylistChoices()
        ' Index 5 is past zone 2's wakeup entries, and both the asmx and the svc endpoints give
        ' the default choices.
        Assert.Contains("None Specified", Server.Json("GetWakeupHTMLForSourceAndPlaylistPage", "{""ZoneID"":2,""Index"":5}"))
        Using client As New WebClient()
            client.Headers.Add("Content-Type", "application/json; charset=utf-8")
            Assert.Contains("None Specified", client.UploadString(Server.Url & "CynenixService.svc/GetWakeupHTMLForSourceAndPlaylistPage?ZoneID=2&Index=5", "{}"))
        End Using
    End Sub

    <Fact>
    Public Sub TheErrorPageSaysWhenItsTroubleTicketCannotBeSent()
        Dim browser As New WebUIBrowser(Server.Url, 0)
        Assert.Contains("Session Timed Out", browser.Get("CTError.Aspx").Page)
        ' Posting SubmitCMD keeps the timed-out text and adds that the ticket was not sent.
        Dim page As String = browser.PostBack("SubmitCMD", "").Page
        Assert.Contains("Session Timed Out", page)
        Assert.Contains("The trouble ticket could not be sent.", page)
    End Sub

    <Fact>
    Public Sub CynenixServiceTakesItsParametersFromTheQueryString()
        Using client As New WebClient()
            client.Headers.Add("Content-Type", "application/json; charset=utf-8")
            ' The parameters come from the query string and the JSON body is empty; the header is
            ' set again before the second call.
            client.UploadString(Server.Url & "CynenixService.svc/SetZoneVolume?ZoneID=3&Volume=41", "{}")
            client.Headers.Add("Content-Type", "application/json; charset=utf-8")
            Dim status As String = client.UploadString(Server.Url & "CynenixService.svc/GetAppStatus?ZoneID=3", "{}")
            Assert.Contains("""AppInitialized"":true", status)
            ' zone 3's fields, in name order, with no other zone's volume between
            Assert.Matches("""Volume"":41,((?!""Volume"").)*""ZoneID"":3}", status)
        End Using
    End Sub
End Class
