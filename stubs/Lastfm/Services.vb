' Stand-in for the Last.fm web services client library, namespace Lastfm.Services (requests,
' artists, tags, tracks, users). Written from the callers: each class makes the one web
' services API 2.0 call they need, over HTTP, to the base URL of the setting LastfmBaseURL.
Imports System.Configuration
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml

Namespace Lastfm.Services

    ''' <summary>Named parameters of one call; sorted by name, as the signature needs.</summary>
    Public Class RequestParameters
        Inherits SortedDictionary(Of String, String)

        Public Sub New()
            MyBase.New(StringComparer.Ordinal)
        End Sub
    End Class

    ''' <summary>The service answered status="failed": Type is its error code.</summary>
    Public Class ServiceException
        Inherits Exception

        Private ReadOnly _Type As Integer
        Private ReadOnly _Description As String

        Public Sub New(ByVal Type As Integer, ByVal Description As String)
            MyBase.New("Last.fm error " & Type & ": " & Description)
            _Type = Type
            _Description = Description
        End Sub

        Public ReadOnly Property Type() As Integer
            Get
                Return _Type
            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                Return _Description
            End Get
        End Property
    End Class

    ''' <summary>
    ''' One call of a web services method. The call carries api_key, the session key when the
    ''' session has one, and api_sig (MD5 of the sorted names and values and the secret).
    ''' </summary>
    Public Class Request
        Private ReadOnly _Root As String
        Private ReadOnly _Method As String
        Private ReadOnly _Session As Session
        Private ReadOnly _Parameters As RequestParameters

        Friend Shared ReadOnly Property RootURL() As String
            Get
                Dim url As String = ConfigurationManager.AppSettings("LastfmBaseURL")
                ' With no LastfmBaseURL setting, this stub falls back to a server on the local
                ' machine at port 8989, while the real library sends its calls to the public
                ' Last.fm web service.
                If String.IsNullOrEmpty(url) Then url = "http://127.0.0.1:8989/2.0/"
                Return url
            End Get
        End Property

        Public Sub New(ByVal Root As String, ByVal Method As String, ByVal Session As Session, ByVal Parameters As RequestParameters)
            _Root = Root
            _Method = Method
            _Session = Session
            _Parameters = If(Parameters, New RequestParameters)
        End Sub

        Friend Sub New(ByVal Method As String, ByVal Session As Session, ByVal Parameters As RequestParameters)
            Me.New(RootURL, Method, Session, Parameters)
        End Sub

        Public Function execute() As XmlDocument
            Dim p As New RequestParameters
            For Each kv As KeyValuePair(Of String, String) In _Parameters
                p(kv.Key) = kv.Value
            Next
            p("method") = _Method
            p("api_key") = _Session.APIKey
            If _Session.Authenticated Then p("sk") = _Session.SessionKey
            Dim sig As New StringBuilder
            For Each kv As KeyValuePair(Of String, String) In p
                sig.Append(kv.Key).Append(kv.Value)
            Next
            p("api_sig") = Utilities.MD5(sig.ToString & _Session.APISecret)

            Dim body As New StringBuilder
            For Each kv As KeyValuePair(Of String, String) In p
                If body.Length > 0 Then body.Append("&")
                body.Append(kv.Key).Append("=").Append(Uri.EscapeDataString(kv.Value))
            Next
            Dim data() As Byte = Encoding.UTF8.GetBytes(body.ToString)

            Dim req As HttpWebRequest = CType(WebRequest.Create(_Root), HttpWebRequest)
            req.Method = "POST"
            req.ContentType = "application/x-www-form-urlencoded"
            req.ContentLength = data.Length
            Using s As Stream = req.GetRequestStream()
                s.Write(data, 0, data.Length)
            End Using

            Dim resp As HttpWebResponse
            Try
                resp = CType(req.GetResponse(), HttpWebResponse)
            Catch ex As WebException When ex.Response IsNot Nothing
                ' errors come as HTTP 4xx with an <lfm status="failed"> body
                resp = CType(ex.Response, HttpWebResponse)
            End Try
            Dim doc As New XmlDocument
            Using resp
                Using s As Stream = resp.GetResponseStream()
                    doc.Load(s)
                End Using
            End Using
            Dim lfm As XmlElement = doc.DocumentElement
            If lfm Is Nothing OrElse lfm.Name <> "lfm" Then Throw New ServiceException(0, "No lfm response")
            If lfm.GetAttribute("status") <> "ok" Then
                Dim err As XmlElement = CType(lfm.SelectSingleNode("error"), XmlElement)
                If err Is Nothing Then Throw New ServiceException(0, "Failed")
                Throw New ServiceException(CInt(err.GetAttribute("code")), err.InnerText.Trim)
            End If
            Return doc
        End Function
    End Class

    Public Class Artist
        Private ReadOnly _Name As String
        Private ReadOnly _Session As Session

        Public Sub New(ByVal Name As String, ByVal Session As Session)
            _Name = Name
            _Session = Session
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return _Name
            End Get
        End Property

        ''' <summary>The artist's photos (artist.getImages), as the service sends them.</summary>
        Public Function GetImages() As XmlDocument
            Dim p As New RequestParameters
            p("artist") = _Name
            Return New Request("artist.getImages", _Session, p).execute()
        End Function
    End Class

    Public Class Tag
        Private ReadOnly _Name As String

        ''' <summary>
        ''' This stub ignores the session argument and keeps only the name, while the real library's
        ''' Tag holds its session for later calls.
        ''' </summary>
        Public Sub New(ByVal Name As String, ByVal Session As Session)
            _Name = Name
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return _Name
            End Get
        End Property
    End Class

    ''' <summary>Pages of artist.search results.</summary>
    Public Class ArtistSearch
        Private ReadOnly _Text As String
        Private ReadOnly _Session As Session
        Private _ItemsPerPage As Integer = 30

        Public Sub New(ByVal Text As String, ByVal Session As Session)
            _Text = Text
            _Session = Session
        End Sub

        Public Sub SpecifyItemsPerPage(ByVal Count As Integer)
            _ItemsPerPage = Count
        End Sub

        Public Function GetPage(ByVal Page As Integer) As Artist()
            Dim Names As List(Of String) = SearchPage(_Session, "artist", _Text, _ItemsPerPage, Page)
            Return Names.Select(Function(n) New Artist(n, _Session)).ToArray
        End Function

        ''' <summary>Names of one page of artist.search or tag.search matches.</summary>
        Friend Shared Function SearchPage(ByVal Session As Session, ByVal Kind As String, ByVal Text As String, ByVal ItemsPerPage As Integer, ByVal Page As Integer) As List(Of String)
            Dim p As New RequestParameters
            p(Kind) = Text
            p("limit") = CStr(ItemsPerPage)
            p("page") = CStr(Page)
            Dim doc As XmlDocument = New Request(Kind & ".search", Session, p).execute()
            Dim Names As New List(Of String)
            For Each n As XmlNode In doc.SelectNodes("/lfm/results/" & Kind & "matches/" & Kind & "/name")
                Names.Add(n.InnerText)
            Next
            Return Names
        End Function
    End Class

    ''' <summary>Pages of tag.search results.</summary>
    Public Class TagSearch
        Private ReadOnly _Text As String
        Private ReadOnly _Session As Session
        Private _ItemsPerPage As Integer = 30

        Public Sub New(ByVal Text As String, ByVal Session As Session)
            _Text = Text
            _Session = Session
        End Sub

        Public Sub SpecifyItemsPerPage(ByVal Count As Integer)
            _ItemsPerPage = Count
        End Sub

        Public Function GetPage(ByVal Page As Integer) As Tag()
            Dim Names As List(Of String) = ArtistSearch.SearchPage(_Session, "tag", _Text, _ItemsPerPage, Page)
            Return Names.Select(Function(n) New Tag(n, _Session)).ToArray
        End Function
    End Class

    ''' <summary>A track the authenticated user loves or bans.</summary>
    Public Class Track
        Private ReadOnly _Artist As String
        Private ReadOnly _Title As String
        Private ReadOnly _Session As Session

        Public Sub New(ByVal Artist As String, ByVal Title As String, ByVal Session As Session)
            _Artist = Artist
            _Title = Title
            _Session = Session
        End Sub

        Public Sub Love()
            Rate("track.love")
        End Sub

        Public Sub Ban()
            Rate("track.ban")
        End Sub

        Private Sub Rate(ByVal Method As String)
            Dim p As New RequestParameters
            p("artist") = _Artist
            p("track") = _Title
            Call New Request(Method, _Session, p).execute()
        End Sub
    End Class

    Public Class UserInfo
        Private ReadOnly _Subscriber As Boolean

        Friend Sub New(ByVal Subscriber As Boolean)
            _Subscriber = Subscriber
        End Sub

        ''' <summary>True for a paying subscriber.</summary>
        Public ReadOnly Property Subscriber() As Boolean
            Get
                Return _Subscriber
            End Get
        End Property
    End Class

    Public Class User
        Private ReadOnly _Name As String
        Private ReadOnly _Session As Session

        Public Sub New(ByVal Name As String, ByVal Session As Session)
            _Name = Name
            _Session = Session
        End Sub

        Public Function GetInfo() As UserInfo
            Dim p As New RequestParameters
            p("user") = _Name
            Dim doc As XmlDocument = New Request("user.getInfo", _Session, p).execute()
            Dim sub1 As XmlNode = doc.SelectSingleNode("/lfm/user/subscriber")
            Return New UserInfo(sub1 IsNot Nothing AndAlso sub1.InnerText.Trim = "1")
        End Function

        ''' <summary>The user's last stations, newest first (needs the user's session).</summary>
        Public Function GetRecentStations(ByVal Limit As Integer) As List(Of Radio.Station)
            Dim p As New RequestParameters
            p("user") = _Name
            p("limit") = CStr(Limit)
            Dim doc As XmlDocument = New Request("user.getRecentStations", _Session, p).execute()
            Dim Stations As New List(Of Radio.Station)
            For Each n As XmlNode In doc.SelectNodes("/lfm/recentstations/station")
                Stations.Add(New Radio.Station(n.SelectSingleNode("url").InnerText, _Session, n.SelectSingleNode("name").InnerText))
            Next
            Return Stations
        End Function
    End Class

End Namespace
