' Stand-in for the Last.fm web services client library (namespace Lastfm), which can't be had
' here. Only the members that the music services, artist images and scrobbling code call are
' written. The calls go over HTTP to the Last.fm web services API 2.0 at the base URL of the
' appSettings key LastfmBaseURL (default: the local stand-in server stubs/MusicWebServices).
Imports System.Text

Namespace Lastfm

    ''' <summary>
    ''' An API account (key and secret); after Authenticate it also holds the user's session key,
    ''' which the calls that act for the user send.
    ''' </summary>
    Public Class Session
        Friend ReadOnly APIKey As String
        Friend ReadOnly APISecret As String
        Friend SessionKey As String = Nothing

        Public Sub New(ByVal APIKey As String, ByVal APISecret As String)
            Me.APIKey = APIKey
            Me.APISecret = APISecret
        End Sub

        ''' <summary>
        ''' Gets a session key for the user (auth.getMobileSession); the token is the MD5 of the
        ''' user name and the MD5 of the password. A refused login throws ServiceException.
        ''' </summary>
        Public Sub Authenticate(ByVal Username As String, ByVal MD5Password As String)
            SessionKey = Nothing
            Dim p As New Services.RequestParameters
            p("username") = Username
            p("authToken") = Utilities.MD5(Username & MD5Password)
            Dim doc As Xml.XmlDocument = New Services.Request("auth.getMobileSession", Me, p).execute()
            SessionKey = doc.SelectSingleNode("/lfm/session/key").InnerText
        End Sub

        Public ReadOnly Property Authenticated() As Boolean
            Get
                Return Not String.IsNullOrEmpty(SessionKey)
            End Get
        End Property
    End Class

    Public Class Utilities
        ''' <summary>Lower-case hex MD5 of the UTF-8 text.</summary>
        Public Shared Function MD5(ByVal Text As String) As String
            Using h As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create()
                Dim sb As New StringBuilder
                For Each b As Byte In h.ComputeHash(Encoding.UTF8.GetBytes(Text))
                    sb.Append(b.ToString("x2"))
                Next
                Return sb.ToString
            End Using
        End Function

        ''' <summary>Seconds since 1970-01-01 UTC; a local time is converted to UTC first.</summary>
        Public Shared Function DateTimeToUTCTimestamp(ByVal dateTime As DateTime) As Long
            Return CLng((dateTime.ToUniversalTime - New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds)
        End Function
    End Class

End Namespace
