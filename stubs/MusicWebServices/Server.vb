' Local stand-in for the music web services that can't be had here: the Last.fm web services
' API 2.0, the SHOUTcast directory (legacy, station and genre XML, tune-in playlists), the
' RadioTime OPML guide (Browse, Search, Describe, Preset, Report, Account, Tune), the radio
' master list radiostations.xml and the MP3tunes locker API. One HttpListener on 127.0.0.1
' answers them all from the data file MusicWebServices.xml (or the file named on the command
' line), filtering and paging it per request; changes (presets, loves, bans, tuned stations,
' scrobbles) are kept in memory only.
' Start: mono MusicWebServices.exe [port] [datafile]     (port 8989 by default)
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading

Public Module Program
    Public Sub Main(ByVal args() As String)
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 8989)
        Dim data As String = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MusicWebServices.xml"))
        Dim server As New StandInServer(data, port)
        server.Start()
        Console.WriteLine("Music web services stand-in listening on " & server.BaseURL)
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module

Public Class StandInServer
    Private ReadOnly _Data As XElement
    Private ReadOnly _Listener As New HttpListener
    Private ReadOnly _Lock As New Object
    Private ReadOnly _LastfmSessions As New Dictionary(Of String, String)    ' sk -> user
    Private ReadOnly _Tuned As New Dictionary(Of String, XElement)           ' sk -> tuned station
    Private ReadOnly _Rated As New Dictionary(Of String, String)             ' user|artist|title -> love/ban
    Private ReadOnly _MP3Sessions As New Dictionary(Of String, String)       ' sid -> user
    Public ReadOnly BaseURL As String

    Private Class Reply
        Public Status As Integer = 200
        Public ContentType As String = "text/xml"
        Public Body As String
    End Class

    Public Sub New(ByVal DataFile As String, ByVal Port As Integer)
        _Data = XElement.Load(DataFile)
        BaseURL = "http://127.0.0.1:" & Port & "/"
        _Listener.Prefixes.Add(BaseURL)
    End Sub

    Public Sub Start()
        _Listener.Start()
        Dim t As New Thread(AddressOf Listen)
        t.IsBackground = True
        t.Start()
    End Sub

    Public Sub [Stop]()
        _Listener.Close()
    End Sub

    Private Sub Listen()
        While _Listener.IsListening
            Try
                Dim ctx As HttpListenerContext = _Listener.GetContext()
                ThreadPool.QueueUserWorkItem(Sub() Handle(ctx))
            Catch ex As Exception
                Exit While
            End Try
        End While
    End Sub

    Private Sub Handle(ByVal ctx As HttpListenerContext)
        Dim r As Reply
        Try
            Dim raw As String = ctx.Request.RawUrl
            Dim q As Integer = raw.IndexOf("?"c)
            Dim p As Specialized.NameValueCollection = ParseQuery(If(q >= 0, raw.Substring(q + 1), ""))
            If ctx.Request.HasEntityBody Then
                Using rd As New StreamReader(ctx.Request.InputStream, Encoding.UTF8)
                    p.Add(ParseQuery(rd.ReadToEnd))
                End Using
            End If
            Dim pth As String = If(q >= 0, raw.Substring(0, q), raw).ToLowerInvariant
            SyncLock _Lock
                r = Route(pth, p)
            End SyncLock
        Catch ex As Exception
            r = New Reply With {.Status = 500, .ContentType = "text/plain", .Body = ex.Message}
        End Try
        Console.WriteLine("{0} {1} -> {2}", ctx.Request.HttpMethod, ctx.Request.RawUrl, r.Status)
        Try
            Dim bytes() As Byte = Encoding.UTF8.GetBytes(r.Body)
            ctx.Response.StatusCode = r.Status
            ctx.Response.ContentType = r.ContentType & "; charset=utf-8"
            ctx.Response.ContentLength64 = bytes.Length
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Form or query string into names and values (UTF-8, "+" is a space). Written here because
    ''' System.Web's parser swaps the configuration system of the AppDomain on Mono, which empties
    ''' the appSettings of a program that runs this server in-process.
    ''' </summary>
    Private Shared Function ParseQuery(ByVal Text As String) As Specialized.NameValueCollection
        Dim p As New Specialized.NameValueCollection
        For Each pair As String In Text.Split("&"c)
            If pair = "" Then Continue For
            Dim i As Integer = pair.IndexOf("="c)
            Dim name As String = If(i >= 0, pair.Substring(0, i), pair)
            Dim value As String = If(i >= 0, pair.Substring(i + 1), "")
            p.Add(Uri.UnescapeDataString(name.Replace("+", " ")), Uri.UnescapeDataString(value.Replace("+", " ")))
        Next
        Return p
    End Function

    Private Function Route(ByVal pth As String, ByVal p As Specialized.NameValueCollection) As Reply
        Select Case pth
            Case "/2.0", "/2.0/"
                Return Lastfm(p)
            Case "/legacy/stationsearch", "/legacy/top500", "/legacy/genresearch", "/station/randomstations",
                 "/genre/primary", "/genre/secondary", "/sbin/tunein-station.pls"
                Return SHOUTcast(pth, p)
            Case "/browse.ashx", "/search.ashx", "/describe.ashx", "/preset.ashx", "/account.ashx", "/tune.ashx", "/report.ashx"
                Return RadioTime(pth, p)
            Case "/other/radio/radiostations.xml"
                Return New Reply With {.Body = New XDocument(_Data.Element("RadioStations")).ToString}
            Case "/api/v1/login", "/api/v1/lockerdata", "/api/v1/lockersearch", "/api/v1/lastupdate"
                Return MP3tunes(pth.Substring(8), p)
        End Select
        Return New Reply With {.Status = 404, .ContentType = "text/plain", .Body = "Not found"}
    End Function

    ''' <summary>Data-file paths starting with "/" are served as URLs on this server.</summary>
    Private Function Abs(ByVal Value As String) As String
        If Value IsNot Nothing AndAlso Value.StartsWith("/") Then Return BaseURL & Value.Substring(1)
        Return Value
    End Function

    Private Shared Function Has(ByVal Text As String, ByVal Find As String) As Boolean
        Return Text IsNot Nothing AndAlso Text.IndexOf(Find, StringComparison.OrdinalIgnoreCase) >= 0
    End Function

    Private Shared Function Same(ByVal a As String, ByVal b As String) As Boolean
        Return String.Equals(a, b, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>Every word of the query is found in one of the texts.</summary>
    Private Shared Function MatchesWords(ByVal Query As String, ByVal ParamArray Texts() As String) As Boolean
        For Each w As String In Query.Split(New Char() {" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
            If Not Texts.Any(Function(t) Has(t, w)) Then Return False
        Next
        Return True
    End Function

    Private Shared Function Int(ByVal Text As String, ByVal DefaultValue As Integer) As Integer
        Dim v As Integer
        If Integer.TryParse(Text, v) Then Return v
        Return DefaultValue
    End Function

#Region "Last.fm web services 2.0"
    Private Function LfmOk(ByVal ParamArray Content() As Object) As Reply
        Return New Reply With {.Body = New XDocument(<lfm status="ok"><%= Content %></lfm>).ToString}
    End Function

    Private Function LfmError(ByVal Code As Integer, ByVal Text As String) As Reply
        Return New Reply With {.Status = 400, .Body = New XDocument(<lfm status="failed"><error code=<%= Code %>><%= Text %></error></lfm>).ToString}
    End Function

    Private Function Lastfm(ByVal p As Specialized.NameValueCollection) As Reply
        Dim lf As XElement = _Data.Element("Lastfm")
        Dim key As XElement = lf.Elements("ApiKey").FirstOrDefault(Function(k) k.@key = p("api_key"))
        If key Is Nothing Then Return LfmError(10, "Invalid API key - You must be granted a valid key by last.fm")
        If p("api_sig") IsNot Nothing Then
            Dim sig As New StringBuilder
            For Each n As String In p.AllKeys.Where(Function(k) k <> "api_sig" And k <> "format" And k <> "callback").OrderBy(Function(k) k, StringComparer.Ordinal)
                sig.Append(n).Append(p(n))
            Next
            If MD5(sig.ToString & key.@secret) <> p("api_sig") Then Return LfmError(13, "Invalid method signature supplied")
        End If
        Dim user As String = Nothing
        If p("sk") IsNot Nothing AndAlso Not _LastfmSessions.TryGetValue(p("sk"), user) Then Return LfmError(9, "Invalid session key - Please re-authenticate")
        Dim method As String = If(p("method"), "").ToLowerInvariant
        Select Case method
            Case "user.getrecentstations", "track.love", "track.ban", "radio.tune", "radio.getplaylist", "track.updatenowplaying", "track.scrobble"
                If user Is Nothing OrElse p("api_sig") Is Nothing Then Return LfmError(9, "Invalid session key - Please re-authenticate")
        End Select

        Select Case method
            Case "auth.getmobilesession"
                Dim u As XElement = lf.Elements("User").FirstOrDefault(Function(x) Same(x.@name, p("username")))
                If u Is Nothing OrElse MD5(u.@name & MD5(u.@password)) <> p("authToken") Then Return LfmError(4, "Authentication Failed - You do not have permissions to access the service")
                Dim sk As String = Guid.NewGuid.ToString("N")
                _LastfmSessions(sk) = u.@name
                Return LfmOk(<session><name><%= u.@name %></name><key><%= sk %></key><subscriber><%= If(u.@subscriber, "0") %></subscriber></session>)

            Case "user.getinfo"
                Dim u As XElement = lf.Elements("User").FirstOrDefault(Function(x) Same(x.@name, If(p("user"), user)))
                If u Is Nothing Then Return LfmError(6, "User not found")
                ' Last.fm's user.getInfo also returns fields such as the real name, play count,
                ' profile URL and images. This stub answers with only the name and the subscriber
                ' flag.
                Return LfmOk(<user><name><%= u.@name %></name><subscriber><%= If(u.@subscriber, "0") %></subscriber></user>)

            Case "user.getrecentstations"
                Dim u As XElement = lf.Elements("User").FirstOrDefault(Function(x) Same(x.@name, p("user")))
                If u Is Nothing Then Return LfmError(6, "User not found")
                Return LfmOk(<recentstations user=<%= u.@name %>>
                                 <%= From s In u.Elements("RecentStation").Take(Int(p("limit"), 10))
                                     Select <station><type><%= StationType(s.@url) %></type><name><%= s.@name %></name><url><%= s.@url %></url></station> %>
                             </recentstations>)

            Case "artist.getimages"
                Dim a As XElement = lf.Elements("Artist").FirstOrDefault(Function(x) Same(x.@name, p("artist")))
                If a Is Nothing Then Return LfmError(6, "The artist you supplied could not be found")
                Dim limit As Integer = Int(p("limit"), 50), page As Integer = Int(p("page"), 1)
                Dim imgs As List(Of XElement) = a.Elements("Image").ToList
                Return LfmOk(<images artist=<%= a.@name %> page=<%= page %> perPage=<%= limit %> totalPages=<%= Math.Ceiling(imgs.Count / limit) %> total=<%= imgs.Count %>>
                                 <%= From i In imgs.Skip((page - 1) * limit).Take(limit)
                                     Select <image><title><%= i.@title %></title><format><%= i.@format %></format>
                                                <sizes><%= From s In i.Elements("Size") Select <size name=<%= s.@name %> width=<%= s.@width %> height=<%= s.@height %>><%= Abs(s.Value) %></size> %></sizes>
                                            </image> %>
                             </images>)

            Case "artist.search", "tag.search"
                Dim kind As String = method.Substring(0, method.IndexOf("."c))
                Dim text As String = p(kind)
                If String.IsNullOrEmpty(text) Then Return LfmError(6, "Invalid parameters - You must supply " & kind)
                Dim names As List(Of String)
                If kind = "artist" Then
                    names = (From a In lf.Elements("Artist") Where Has(a.@name, text) Select a.@name).ToList
                Else
                    names = AllTags(lf).Where(Function(t) Has(t, text)).ToList
                End If
                Dim limit As Integer = Int(p("limit"), 30), page As Integer = Int(p("page"), 1)
                ' Last.fm's search replies put totalResults, startIndex and itemsPerPage in the
                ' OpenSearch namespace, and each match carries more than its name, such as its
                ' URL. Here those counters are plain elements, and each match holds only a name.
                Return LfmOk(<results for=<%= text %>><totalResults><%= names.Count %></totalResults><startIndex><%= (page - 1) * limit %></startIndex><itemsPerPage><%= limit %></itemsPerPage>
                                 <<%= kind & "matches" %>><%= From n In names.Skip((page - 1) * limit).Take(limit) Select <<%= kind %>><name><%= n %></name></> %></>
                             </results>)

            Case "track.love", "track.ban"
                If String.IsNullOrEmpty(p("artist")) Or String.IsNullOrEmpty(p("track")) Then Return LfmError(6, "Invalid parameters - You must supply artist and track")
                _Rated((user & "|" & p("artist") & "|" & p("track")).ToLowerInvariant) = method.Substring(6)
                Return LfmOk()

            Case "radio.tune"
                Dim st As XElement = Tune(lf, If(p("station"), ""))
                If st Is Nothing Then Return LfmError(6, "Invalid station")
                _Tuned(p("sk")) = st
                Dim u As XElement = lf.Elements("User").First(Function(x) x.@name = user)
                u.Elements("RecentStation").Where(Function(s) s.@url = st.@url).Remove()
                u.AddFirst(<RecentStation name=<%= st.@name %> url=<%= st.@url %>/>)
                Return LfmOk(<station><type><%= StationType(st.@url) %></type><name><%= st.@name %></name><url><%= st.@url %></url></station>)

            Case "radio.getplaylist"
                Dim st As XElement = Nothing
                If Not _Tuned.TryGetValue(p("sk"), st) Then Return LfmError(6, "Tune a station first")
                Dim tracks As List(Of XElement) = (From t In StationTracks(lf, st)
                                                   Where Not _Rated.ContainsKey((user & "|" & t.@artist & "|" & t.@title).ToLowerInvariant) OrElse
                                                         _Rated((user & "|" & t.@artist & "|" & t.@title).ToLowerInvariant) <> "ban").ToList
                ' each fetch goes on where the last one stopped, so the station moves on
                Dim pos As Integer = Int(st.@pos, 0)
                Dim take As List(Of XElement) = Enumerable.Range(0, Math.Min(5, tracks.Count)).Select(Function(i) tracks((pos + i) Mod tracks.Count)).ToList
                st.@pos = CStr(pos + take.Count)
                Return LfmOk(<playlist><title><%= st.@name %></title><trackList>
                                 <%= From t In take Select <track><location><%= Abs(t.@location) %></location><title><%= t.@title %></title>
                                                               <identifier><%= t.@id %></identifier><album><%= t.@album %></album><creator><%= t.@artist %></creator>
                                                               <duration><%= t.@duration %></duration><image><%= Abs(t.@image) %></image></track> %>
                                 </trackList></playlist>)

            Case "track.updatenowplaying", "track.scrobble"
                If String.IsNullOrEmpty(p("artist")) Or String.IsNullOrEmpty(p("track")) Then Return LfmError(6, "Invalid parameters - You must supply artist and track")
                If method = "track.scrobble" Then
                    If String.IsNullOrEmpty(p("timestamp")) Then Return LfmError(6, "Invalid parameters - You must supply timestamp")
                    Console.WriteLine("scrobbled for {0}: {1} - {2} ({3}) at {4}", user, p("artist"), p("track"), p("album"), p("timestamp"))
                    ' Every scrobble is accepted and none is stored. The reply always says
                    ' accepted 1 and ignored 0, with no ignored message or correction flags, while
                    ' Last.fm can ignore a scrobble and report the reason.
                    Return LfmOk(<scrobbles accepted="1" ignored="0"><scrobble><track><%= p("track") %></track><artist><%= p("artist") %></artist>
                                                                                <album><%= p("album") %></album><timestamp><%= p("timestamp") %></timestamp></scrobble></scrobbles>)
                End If
                Console.WriteLine("now playing for {0}: {1} - {2}", user, p("artist"), p("track"))
                ' The now-playing notice is only written to the console. The reply echoes the
                ' given track, artist and album without the correction flags and ignored message
                ' that Last.fm adds.
                Return LfmOk(<nowplaying><track><%= p("track") %></track><artist><%= p("artist") %></artist><album><%= p("album") %></album></nowplaying>)
        End Select
        Return LfmError(3, "Invalid Method - No method with that name in this package")
    End Function

    Private Shared Function AllTags(ByVal lf As XElement) As IEnumerable(Of String)
        Return lf.Elements("Track").SelectMany(Function(t) If(t.@tags, "").Split(","c)).Select(Function(t) t.Trim).Where(Function(t) t <> "").Distinct(StringComparer.OrdinalIgnoreCase)
    End Function

    Private Shared Function StationType(ByVal Url As String) As String
        Dim parts() As String = Url.Replace("lastfm://", "").Split("/"c)
        Return If(parts(0) = "globaltags", "tag", parts(0))
    End Function

    ''' <summary>
    ''' The station a lastfm:// address names, or Nothing: artist/A/similarartists,
    ''' globaltags/T, user/U/library|recommended|neighbours.
    ''' </summary>
    Private Shared Function Tune(ByVal lf As XElement, ByVal Url As String) As XElement
        Dim parts() As String = Url.Replace("lastfm://", "").Split("/"c)
        Dim name As String = Nothing
        If parts.Length = 3 AndAlso parts(0) = "artist" AndAlso parts(2) = "similarartists" Then
            Dim a As XElement = lf.Elements("Artist").FirstOrDefault(Function(x) Same(x.@name, parts(1)))
            If a IsNot Nothing Then name = a.@name & " Similar Artists"
        ElseIf parts.Length = 2 AndAlso parts(0) = "globaltags" Then
            Dim t As String = AllTags(lf).FirstOrDefault(Function(x) Same(x, parts(1)))
            If t IsNot Nothing Then name = t & " Tag Radio"
        ElseIf parts.Length = 3 AndAlso parts(0) = "user" Then
            Dim u As XElement = lf.Elements("User").FirstOrDefault(Function(x) Same(x.@name, parts(1)))
            If u IsNot Nothing Then
                Select Case parts(2)
                    Case "library" : name = u.@name & "'s Library"
                    Case "recommended" : name = u.@name & "'s Recommended Radio"
                    Case "neighbours" : name = u.@name & "'s Neighbourhood"
                End Select
            End If
        End If
        If name Is Nothing Then Return Nothing
        Return <Station name=<%= name %> url=<%= Url %>/>
    End Function

    ''' <summary>
    ''' An artist station plays the artist and the artists sharing a tag with it; a tag station
    ''' plays the tracks with that tag; a user station plays every track.
    ''' </summary>
    Private Shared Function StationTracks(ByVal lf As XElement, ByVal Station As XElement) As IEnumerable(Of XElement)
        Dim parts() As String = Station.@url.Replace("lastfm://", "").Split("/"c)
        Dim tagsOf = Function(t As XElement) If(t.@tags, "").Split(","c).Select(Function(x) x.Trim.ToLowerInvariant)
        Select Case parts(0)
            Case "artist"
                Dim own = lf.Elements("Track").Where(Function(t) Same(t.@artist, parts(1)))
                Dim tags As New HashSet(Of String)(own.SelectMany(tagsOf))
                Return own.Concat(lf.Elements("Track").Where(Function(t) Not Same(t.@artist, parts(1)) AndAlso tagsOf(t).Any(Function(x) tags.Contains(x))))
            Case "globaltags"
                Return lf.Elements("Track").Where(Function(t) tagsOf(t).Contains(parts(1).ToLowerInvariant))
        End Select
        Return lf.Elements("Track")
    End Function

    Private Shared Function MD5(ByVal Text As String) As String
        Using h As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
            Return String.Concat(h.ComputeHash(Encoding.UTF8.GetBytes(Text)).Select(Function(b) b.ToString("x2")))
        End Using
    End Function
#End Region

#Region "SHOUTcast directory"
    Private Function SHOUTcast(ByVal pth As String, ByVal p As Specialized.NameValueCollection) As Reply
        Dim sc As XElement = _Data.Element("SHOUTcast")
        ' Any non-empty developer key is accepted. The SHOUTcast directory instead rejects a key
        ' it does not know.
        If String.IsNullOrEmpty(p("k")) Then Return New Reply With {.Status = 401, .Body = <response><statusCode>401</statusCode><statusText>Missing developer key</statusText></response>.ToString}
        ' limit is "count" or "start,count"
        Dim start As Integer = 0, count As Integer = 500
        If p("limit") IsNot Nothing Then
            Dim l() As String = p("limit").Split(","c)
            If l.Length = 2 Then start = Int(l(0), 0) : count = Int(l(1), 500) Else count = Int(l(0), 500)
        End If
        Dim stations As IEnumerable(Of XElement) = sc.Elements("Station")
        Select Case pth
            Case "/legacy/stationsearch"
                stations = stations.Where(Function(s) MatchesWords(If(p("search"), ""), s.@name, s.@genre, s.@ct))
            Case "/legacy/top500"
                stations = stations.OrderByDescending(Function(s) Int(s.@lc, 0)).Take(500)
            Case "/legacy/genresearch"
                stations = stations.Where(Function(s) MatchesWords(If(p("genre"), ""), s.@genre))
            Case "/station/randomstations"
                Dim rnd As New Random
                stations = stations.OrderBy(Function(s) rnd.Next).ToList
            Case "/genre/primary", "/genre/secondary"
                Dim parent As String = If(pth = "/genre/primary", "0", p("parentid"))
                Dim genres = sc.Elements("Genre").Where(Function(g) g.@parentid = parent)
                Return New Reply With {.Body = <response><statusCode>200</statusCode><statusText>Ok</statusText><data><genrelist>
                                                   <%= From g In genres Select <genre id=<%= g.@id %> name=<%= g.@name %> parentid=<%= g.@parentid %>
                                                                                   haschildren=<%= sc.Elements("Genre").Any(Function(c) c.@parentid = g.@id).ToString.ToLower %>/> %>
                                                   </genrelist></data></response>.ToString}
            Case "/sbin/tunein-station.pls"
                Dim s As XElement = stations.FirstOrDefault(Function(x) x.@id = p("id"))
                If s Is Nothing Then Return New Reply With {.Status = 404, .ContentType = "text/plain", .Body = "Station not found"}
                Return New Reply With {.ContentType = "audio/x-scpls",
                                       .Body = String.Format("[playlist]{0}numberofentries=1{0}File1={1}{0}Title1={2}{0}Length1=-1{0}Version=2{0}", vbLf, Abs(s.@url), s.@name)}
        End Select
        Dim page = From s In stations.Skip(start).Take(count)
                   Select <station name=<%= s.@name %> mt=<%= s.@mt %> id=<%= s.@id %> br=<%= s.@br %> genre=<%= s.@genre %> ct=<%= s.@ct %> lc=<%= s.@lc %>/>
        If pth = "/station/randomstations" Then
            Return New Reply With {.Body = <response><statusCode>200</statusCode><statusText>Ok</statusText><data><stationlist><%= page %></stationlist></data></response>.ToString}
        End If
        ' Only the .pls tune-in base is named and served. The SHOUTcast directory's tunein element
        ' also names .m3u and .xspf bases.
        Return New Reply With {.Body = <stationlist><tunein base="/sbin/tunein-station.pls"/><%= page %></stationlist>.ToString}
    End Function
#End Region

#Region "RadioTime OPML"
    Private Function Opml(ByVal Status As Integer, ByVal Title As String, ByVal ParamArray Outlines() As Object) As Reply
        Return New Reply With {.Status = Status,
                               .Body = New XDocument(<opml version="1"><head><title><%= Title %></title><status><%= Status %></status></head><body><%= Outlines %></body></opml>).ToString}
    End Function

    Private Function RadioTime(ByVal pth As String, ByVal p As Specialized.NameValueCollection) As Reply
        Dim rt As XElement = _Data.Element("RadioTime")
        Dim account As XElement = Nothing
        If Not String.IsNullOrEmpty(p("username")) Then account = rt.Elements("Account").FirstOrDefault(Function(a) Same(a.@username, p("username")))
        Dim stations As IEnumerable(Of XElement) = rt.Elements("Station")
        ' links carry the partner and user on to the next page
        Dim carry As String = If(p("partnerId") IsNot Nothing, "&partnerId=" & Uri.EscapeDataString(p("partnerId")), "") &
                              If(account IsNot Nothing, "&username=" & Uri.EscapeDataString(account.@username), "")
        Dim audio = Function(s As XElement) <outline type="audio" text=<%= s.@name %> URL=<%= BaseURL & "Tune.ashx?id=" & s.@guide_id & carry %>
                                                guide_id=<%= s.@guide_id %> bitrate=<%= s.@bitrate %> reliability=<%= s.@reliability %> image=<%= Abs(s.@logo) %>
                                                subtext=<%= If(s.@current_song, s.@slogan) %> item="station"
                                                is_preset=<%= If(account Is Nothing, Nothing, IsPreset(account, s.@guide_id).ToString.ToLower) %>/>
        Dim link = Function(c As XElement) <outline type="link" text=<%= c.@text %> URL=<%= BaseURL & "Browse.ashx?id=" & c.@id & carry %> guide_id=<%= c.@id %>/>

        Select Case pth
            Case "/browse.ashx"
                If p("id") IsNot Nothing Then
                    Dim c As XElement = rt.Descendants("Category").FirstOrDefault(Function(x) x.@id = p("id"))
                    If c Is Nothing Then Return Opml(404, "Not found")
                    Return Opml(200, c.@text, c.Elements("Category").Select(link), stations.Where(Function(s) s.@category = c.@id).Select(audio))
                End If
                Select Case If(p("c"), "").ToLowerInvariant
                    Case "local"
                        Return Opml(200, "Local Radio", stations.Where(Function(s) s.@local = "true").Select(audio))
                    Case "presets"
                        If account Is Nothing Then Return Opml(401, "Unknown user")
                        Return Opml(200, "Presets", stations.Where(Function(s) IsPreset(account, s.@guide_id)).Select(audio))
                End Select
                Dim top As IEnumerable(Of XElement) = rt.Elements("Category").Select(link)
                If account IsNot Nothing Then top = top.Concat({<outline type="link" text="Presets" URL=<%= BaseURL & "Browse.ashx?c=presets" & carry %> key="presets"/>})
                Return Opml(200, "Browse", top)

            Case "/search.ashx"
                Dim found As IEnumerable(Of XElement)
                If p("query") IsNot Nothing Then
                    found = stations.Where(Function(s) MatchesWords(p("query"), s.@name, s.@call_sign, s.@slogan, s.@frequency, s.@zip,
                                                                     rt.Elements("Genre").FirstOrDefault(Function(g) g.@guide_id = s.@genre_id)?.@text))
                ElseIf p("city") IsNot Nothing Then
                    found = stations.Where(Function(s) Same(s.@city, p("city")) And (p("country") Is Nothing OrElse Same(s.@country, p("country"))))
                Else
                    Return Opml(400, "Missing query")
                End If
                Return Opml(200, "Search Results", found.Select(audio))

            Case "/describe.ashx"
                If Same(p("c"), "genres") Then
                    Return Opml(200, "Genres", From g In rt.Elements("Genre") Select <outline type="text" guide_id=<%= g.@guide_id %> text=<%= g.@text %>/>)
                End If
                Dim s As XElement = stations.FirstOrDefault(Function(x) x.@guide_id = p("id"))
                If s Is Nothing Then Return Opml(404, "Station not found")
                Dim withGenre As Boolean = Has(p("detail"), "genre")
                Return Opml(200, s.@name, <outline type="object" text=<%= s.@name %>><station>
                                              <%= From a In s.Attributes Where Not {"category", "local", "url", "zip", "city", "country"}.Contains(a.Name.LocalName) And
                                                                                (withGenre Or a.Name.LocalName <> "genre_id")
                                                  Select New XElement(a.Name.LocalName, If(a.Name.LocalName = "logo", Abs(a.Value), a.Value)) %>
                                              <%= If(withGenre, <genre_name><%= rt.Elements("Genre").FirstOrDefault(Function(g) g.@guide_id = s.@genre_id)?.@text %></genre_name>, Nothing) %>
                                              <%= If(account IsNot Nothing, <is_preset><%= IsPreset(account, s.@guide_id).ToString.ToLower %></is_preset>, Nothing) %>
                                          </station></outline>)

            Case "/preset.ashx", "/account.ashx"
                If account Is Nothing OrElse account.@password <> p("password") Then Return Opml(401, "Invalid username or password")
                If pth = "/account.ashx" Then Return Opml(200, "Account")
                If Not stations.Any(Function(s) s.@guide_id = p("id")) Then Return Opml(404, "Station not found")
                Select Case p("c")
                    Case "add" : If Not IsPreset(account, p("id")) Then account.Add(<Preset id=<%= p("id") %>/>)
                    Case "remove" : account.Elements("Preset").Where(Function(x) x.@id = p("id")).Remove()
                    Case Else : Return Opml(400, "Unknown command")
                End Select
                Return Opml(200, "Presets")

            Case "/tune.ashx"
                Dim s As XElement = stations.FirstOrDefault(Function(x) x.@guide_id = p("id"))
                If s Is Nothing Then Return New Reply With {.Status = 404, .ContentType = "text/plain", .Body = "Station not found"}
                Return New Reply With {.ContentType = "audio/x-mpegurl", .Body = Abs(s.@url) & vbLf}

            Case "/report.ashx"
                Console.WriteLine("stream failure reported: {0} error {1} {2}", p("streamUrl"), p("error"), p("message"))
                Return Opml(200, "Report")
        End Select
        Return Opml(404, "Not found")
    End Function

    Private Shared Function IsPreset(ByVal Account As XElement, ByVal GuideID As String) As Boolean
        Return Account.Elements("Preset").Any(Function(x) x.@id = GuideID)
    End Function
#End Region

#Region "MP3tunes locker"
    Private Function MP3tunes(ByVal Name As String, ByVal p As Specialized.NameValueCollection) As Reply
        Dim mt As XElement = _Data.Element("MP3tunes")
        Dim fail = Function(msg As String) New Reply With {.Body = <mp3tunes><status>0</status><errorMessage><%= msg %></errorMessage></mp3tunes>.ToString}
        If Name = "login" Then
            Dim a As XElement = mt.Elements("Account").FirstOrDefault(Function(x) Same(x.@username, p("username")) And x.@password = p("password"))
            If a Is Nothing Then Return fail("Invalid username or password")
            Dim sid As String = Guid.NewGuid.ToString("N")
            _MP3Sessions(sid) = a.@username
            Return New Reply With {.Body = <mp3tunes><status>1</status><session_id><%= sid %></session_id><errorMessage/></mp3tunes>.ToString}
        End If
        Dim sid1 As String = p("sid")
        If sid1 Is Nothing OrElse Not _MP3Sessions.ContainsKey(sid1) Then Return fail("Invalid session")
        If Name = "lastupdate" Then Return New Reply With {.Body = <mp3tunes><status>1</status><timestamp><%= mt.@lastUpdate %></timestamp></mp3tunes>.ToString}

        Dim type As String = p("type")
        Dim items As IEnumerable(Of XElement)
        Dim album = Function(id As String) mt.Elements("Album").FirstOrDefault(Function(x) x.@id = id)
        Dim artist = Function(id As String) mt.Elements("Artist").FirstOrDefault(Function(x) x.@id = id)
        Dim art = Function(al As XElement) If(al.@art = "true", BaseURL & "storage/albumartget/" & al.@id & "?sid=" & sid1, Nothing)
        Select Case type
            Case "artist"
                items = mt.Elements("Artist").OrderBy(Function(x) x.@name)
                If p("s") IsNot Nothing Then items = items.Where(Function(x) Has(x.@name, p("s")))
                items = items.Select(Function(x) <item><artistId><%= x.@id %></artistId><artistName><%= x.@name %></artistName></item>)
            Case "album"
                items = mt.Elements("Album").OrderBy(Function(x) x.@title)
                If p("artist_id") IsNot Nothing Then items = items.Where(Function(x) x.@artist_id = p("artist_id"))
                If p("s") IsNot Nothing Then items = items.Where(Function(x) Has(x.@title, p("s")))
                items = items.Select(Function(x) <item><albumId><%= x.@id %></albumId><albumTitle><%= x.@title %></albumTitle><artistId><%= x.@artist_id %></artistId>
                                                     <artistName><%= artist(x.@artist_id).@name %></artistName><albumArtURL><%= art(x) %></albumArtURL></item>)
            Case "playlist"
                items = mt.Elements("Playlist").OrderBy(Function(x) x.@title).
                    Select(Function(x) <item><playlistId><%= x.@id %></playlistId><playlistTitle><%= x.@title %></playlistTitle>
                                           <fileCount><%= x.Elements("Item").Count %></fileCount><fileName><%= x.@file %></fileName></item>)
            Case "track"
                Dim tracks As IEnumerable(Of XElement) = mt.Elements("Track").OrderBy(Function(t) album(t.@album_id).@title).ThenBy(Function(t) Int(t.@number, 0))
                If p("playlist_id") IsNot Nothing Then
                    Dim pl As XElement = mt.Elements("Playlist").FirstOrDefault(Function(x) x.@id = p("playlist_id"))
                    tracks = If(pl Is Nothing, Enumerable.Empty(Of XElement), pl.Elements("Item").Select(Function(i) mt.Elements("Track").First(Function(t) t.@id = i.@track_id)))
                End If
                If p("album_id") IsNot Nothing Then tracks = tracks.Where(Function(t) t.@album_id = p("album_id"))
                If p("artist_id") IsNot Nothing Then tracks = tracks.Where(Function(t) album(t.@album_id).@artist_id = p("artist_id"))
                If p("s") IsNot Nothing Then tracks = tracks.Where(Function(t) Has(t.@title, p("s")))
                items = tracks.Select(Function(t)
                                          Dim al As XElement = album(t.@album_id)
                                          Return <item><trackId><%= t.@id %></trackId><trackTitle><%= t.@title %></trackTitle><trackNumber><%= t.@number %></trackNumber>
                                                     <trackFileName><%= t.@file %></trackFileName><trackFileSize><%= t.@size %></trackFileSize>
                                                     <playURL><%= BaseURL & "storage/lockerplay/" & t.@id & "?sid=" & sid1 %></playURL>
                                                     <downloadURL><%= BaseURL & "storage/lockerget/" & t.@id & "?sid=" & sid1 %></downloadURL>
                                                     <albumId><%= al.@id %></albumId><albumTitle><%= al.@title %></albumTitle><albumYear><%= al.@year %></albumYear>
                                                     <artistId><%= al.@artist_id %></artistId><artistName><%= artist(al.@artist_id).@name %></artistName>
                                                     <albumArtURL><%= art(al) %></albumArtURL></item>
                                      End Function)
            Case Else
                Return fail("Unknown type")
        End Select
        Dim all As List(Of XElement) = items.ToList
        Dim count As Integer = Int(p("count"), 0), set1 As Integer = Int(p("set"), 0)
        Dim page As IEnumerable(Of XElement) = If(count = 0, all, all.Skip(set1 * count).Take(count))
        Return New Reply With {.Body = <mp3tunes><status>1</status><summary><type><%= type %></type><totalResults><%= all.Count %></totalResults></summary>
                                           <<%= type & "List" %>><%= page %></></mp3tunes>.ToString}
    End Function
#End Region

End Class
