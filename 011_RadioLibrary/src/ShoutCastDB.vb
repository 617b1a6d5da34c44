' Reads the SHOUTcast directory XML over HTTP into sorted tables. GetShoutCastCategories fetches
' the genre list and keys each genre by its lower-cased name. GetShoutCastStationsByCategory then
' fetches one genre's stations and adds them to the shared ShoutCastStations list, keyed by the
' station name attribute. A station that appears under several genres is stored once, with the
' extra genre names appended to its text. The cache-file header, genre and station classes
' describe a serializable cache layout built from these tables. ShoutCastStations must already
' hold a SortedList before stations are fetched.
Imports System.Net
Imports System.Xml
Imports System.Web
Imports System.Collections.Generic
Imports RadioLibrary.Radio

''' <summary>
''' The constructor sets only the version, so CreationDate stays at DateTime.MinValue and both
''' counts stay at zero until they are assigned.
''' </summary>
<Serializable()> _
Public Structure ShoutCastCFHeader
    Public CreationDate As DateTime
    Public NumberOfGenres As Integer
    Public NumberOfStations As Integer
    Public CacheFileVersion As String

    Public Sub New(ByVal Version As String)
        Me.CacheFileVersion = Version
    End Sub
End Structure

Public Class ShoutCastCacheFile
    Public Header As ShoutCastCFHeader
    Public Genres() As ShoutCastCFGenre
    Public Stations() As ShoutCastCFStation
End Class

Public Class ShoutCastCFGenre
    Public Name As String
    Public StationIndex As ArrayList

    Public Sub New(ByVal GenreName As String)
        Me.Name = GenreName
    End Sub
End Class

Public Class ShoutCastCFStation
    Public ID As String
    Public BitRate As Integer
    Public ListenerCount As Integer
    Public GenreText As String
    Public GenreIndex As ArrayList
End Class


''' <summary>
''' Value holds a semicolon-separated genre list, and Stations starts as Nothing.
''' </summary>
Public Class ShoutCastCategory
    Public Key As String
    Public Value As String
    Public Stations As SortedList

    Public Sub New(ByVal CategoryKey As String, ByVal CategoryValue As String)
        Me.Key = CategoryKey
        Me.Value = CategoryValue
        Me.Stations = Nothing
    End Sub

    Public ReadOnly Property Categories() As String()
        Get
            ' For example, "Rock; Pop" gives {"Rock", "Pop"} after trimming. An empty Value gives
            ' a single empty entry.
            Dim c() As String = Value.Split(";")
            For idx As Integer = 0 To c.Length - 1
                c(idx) = c(idx).Trim()
            Next
            Return c
        End Get

    End Property
End Class

Public Class ShoutCastDB


#Region "Private Variables"

    Private ShoutCastFileHeader As ShoutCastCFHeader
    Private ShoutCastStations As SortedList
    Private genres As SortedList

    Const ShoutCastPreID As String = "[SCID]:"
    Const CacheFileVersion As String = "1.0"

    Public Event Notify(ByVal Message As String)

#End Region

#Region "Private Functions"

    Private Function GetShoutCastCategories() As SortedList

        Dim httpReq As HttpWebRequest = Nothing
        Dim httpResponse As HttpWebResponse = Nothing
        Try
            httpReq = CType(HttpWebRequest.Create("http://yp.shoutcast.com/sbin/newxml.phtml"), HttpWebRequest)
            ' Sends the current process credentials with the request.
            httpReq.Credentials = CredentialCache.DefaultCredentials
            httpResponse = CType(httpReq.GetResponse(), HttpWebResponse)

            Dim doc As New XmlDocument()
            ' With no resolver, external DTDs and entities referenced by the response are not
            ' fetched.
            doc.XmlResolver = Nothing
            doc.Load(httpResponse.GetResponseStream())

            Dim shoutCastCategories As New SortedList

            ' Only genre elements directly under a top-level genrelist element are read.
            For Each node As XmlNode In doc.ChildNodes()
                If String.Compare(node.LocalName, "genrelist") = 0 Then
                    For Each cNode As XmlNode In node.ChildNodes()
                        If cNode.Attributes("name") IsNot Nothing Then
                            Dim categoryValue As String = cNode.Attributes("name").Value
                            If categoryValue IsNot Nothing Then
                                ' Lower-casing the key merges names that differ only in case. The
                                ' first spelling seen is the one stored in the genre.
                                Dim categoryKey As String = categoryValue.ToLower
                                If Not shoutCastCategories.Contains(categoryKey) Then
                                    shoutCastCategories.Add(categoryKey, New ShoutCastCFGenre(categoryValue))
                                End If
                            End If
                        End If
                    Next
                End If
            Next
            ' On success the table is returned here, and the Finally block still closes the
            ' response.
            Return shoutCastCategories
        Catch ex As Exception
            Debug.WriteLine("ShoutCast.GetCategories() Exception: " & ex.Message)
        Finally
            If httpResponse IsNot Nothing Then httpResponse.Close()
        End Try
        ' Reached only after an exception, so a failed request or parse gives Nothing rather than
        ' a partial table.
        Return Nothing
    End Function

    Private Sub GetShoutCastStationsByCategory(ByVal Genre As ShoutCastCFGenre)
        Try
            ' UrlEncode turns spaces into '+', so a name like "Classic Rock" is sent as one query
            ' value.
            Dim httpReq As HttpWebRequest = CType(HttpWebRequest.Create("http://yp.shoutcast.com/sbin/newxml.phtml?" +
                                                                        "genre=" + _
                                                                        HttpUtility.UrlEncode(Genre.Name)), HttpWebRequest)
            httpReq.Credentials = CredentialCache.DefaultCredentials
            Dim httpResponse As HttpWebResponse = CType(httpReq.GetResponse(), HttpWebResponse)

            Dim doc As New XmlDocument()
            doc.XmlResolver = Nothing
            Try
                doc.Load(httpResponse.GetResponseStream())
            Finally
                ' Closed whether or not the load succeeded. After a load the document is fully
                ' in memory, so the response can be closed before parsing.
                httpResponse.Close()
            End Try

            For Each node As XmlNode In doc.ChildNodes()
                If String.Compare(node.LocalName, "stationlist") = 0 Then
                    For Each cNode As XmlNode In node.ChildNodes()
                        If String.Compare(cNode.LocalName, "station") = 0 Then
                            Try
                                ' A missing attribute or a non-numeric br or lc value throws here.
                                ' The inner catch skips only that station.
                                Dim URLname As String = cNode.Attributes("name").Value
                                Dim stationGenre As String = cNode.Attributes("genre").Value
                                Dim bitrate As Integer = CInt(cNode.Attributes("br").Value)
                                Dim listenerCount As Integer = CInt(cNode.Attributes("lc").Value)

                                ' The first occurrence of a name fixes its bitrate and listener
                                ' count, and later genres only extend GenreText.
                                If Not ShoutCastStations.ContainsKey(URLname) Then
                                    Dim scStation As New ShoutCastCFStation
                                    With scStation
                                        .ID = URLname
                                        .BitRate = bitrate
                                        .GenreText = stationGenre
                                        .ListenerCount = listenerCount
                                    End With
                                    ShoutCastStations.Add(URLname, scStation)
                                Else
                                    Dim scStation As ShoutCastCFStation = CType(ShoutCastStations(URLname), ShoutCastCFStation)
                                    ' This is a case-sensitive substring test. With "Rock" already
                                    ' present, fetching "Pop" gives "Rock Pop", but "Classic Rock"
                                    ' text stops "Rock" from being appended.
                                    If Not scStation.GenreText.Contains(Genre.Name) Then
                                        With scStation
                                            .GenreText = .GenreText & " " & Genre.Name
                                        End With
                                    End If
                                End If

                            Catch ex As Exception
                                Debug.WriteLine("ShoutCast.GetStationsByCategory() Formatted Station Exception: " & ex.Message)
                            End Try
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            ' A failed request or load ends this genre early. Stations already added to
            ' ShoutCastStations stay there.
            Debug.WriteLine("ShoutCast.GetStationsByCategory() Exception: " & ex.Message)
        End Try

    End Sub

#End Region

#Region "Public Functions"


#End Region

End Class
