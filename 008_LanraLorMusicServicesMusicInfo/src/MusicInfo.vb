' Fetches artist pictures from Last.fm, keeps them in a shared cache that ignores letter case, and
' serves filtered URL lists from that cache. Callers set the API key and secret, call
' GetArtistImages to fill the cache for an artist, then call GetArtistImagesURLs.
' GetArtistImagesURLs only reads the cache and returns Nothing for an artist not yet loaded.
' GetArtistImages builds one shared Last.fm session on first need, gets the artist's images XML
' and passes it to ParseArtistImages, which reduces each image element to its largest size.
Imports LanraLor.MusicServices.MusicInfo.MusicPict
Imports LastFMServices = Lastfm.Services
Imports System.Xml.Linq
Imports System.Xml
Imports Remote

Public Class MusicInfo
    Private Shared _LastFmAPIKey As String = Nothing
    Private Shared _LastFmAPISecret As String = Nothing
    ''' <summary>
    ''' Built once on first need from the key and secret; later changes to the key or secret don't
    ''' replace a session that already exists.
    ''' </summary>
    Private Shared _LastFMSession As Lastfm.Session = Nothing

    Public Shared Property LastFmAPIKey() As String
        Get
            Return _LastFmAPIKey
        End Get
        Set(ByVal value As String)
            _LastFmAPIKey = value
        End Set
    End Property
    Public Shared Property LastFmAPISecret() As String
        Get
            Return _LastFmAPISecret
        End Get
        Set(ByVal value As String)
            _LastFmAPISecret = value
        End Set
    End Property

    ''' <summary>
    ''' Keyed by the lowercased artist name, so "Muse" and "muse" share one entry; each picture in a
    ''' list is already reduced to its largest size.
    ''' </summary>
    Private Shared _ArtistImageCache As New SortedList(Of String, List(Of MusicPict))

    Public Shared Function GetArtistImagesURLs(ByVal ArtistName As String, ByVal MinWidth As Integer, ByVal MinHeight As Integer, ByVal PictFormat As PictureFormatEnum) As List(Of String)
        If ArtistName IsNot Nothing Then
            If _ArtistImageCache.ContainsKey(ArtistName.ToLower) Then
                Dim ImagesList As List(Of MusicPict) = _ArtistImageCache(ArtistName.ToLower)
                Dim Res As New List(Of String)
                For Each MusicPict As MusicPict In ImagesList
                    Dim OKFormat As Boolean = False
                    ' A square image passes both Portrait and Landscape, so 300x300 matches
                    ' either; any other enum value leaves OKFormat False and drops the image.
                    Select Case PictFormat
                        Case Remote.PictureFormatEnum.Portrait
                            If MusicPict.Height >= MusicPict.Width Then OKFormat = True
                        Case Remote.PictureFormatEnum.Landscape
                            If MusicPict.Width >= MusicPict.Height Then OKFormat = True
                        Case Remote.PictureFormatEnum.All
                            OKFormat = True
                    End Select
                    If OKFormat Then
                        If MusicPict.Height >= MinHeight And MusicPict.Width >= MinWidth Then
                            Res.Add(MusicPict.URL)
                        End If
                    End If
                Next
                Return Res
            End If
        End If
        Return Nothing
    End Function

    Private Shared Function IsNullOrEmpty(ByVal Text As String) As Boolean
        If Text IsNot Nothing Then
            If Text.Length > 0 Then
                Return False
            End If
        End If
        Return True
    End Function

    Public Shared Function GetArtistImages(ByVal ArtistName As String) As Boolean
        If ArtistName IsNot Nothing AndAlso ArtistName.Length > 0 Then
            If _ArtistImageCache.ContainsKey(ArtistName.ToLower) Then
                Return True
            End If
            Try
                ' If the key or secret is still empty, no session is made and the call returns
                ' False; nothing is cached, so a later call after the credentials are set tries
                ' again.
                If _LastFMSession Is Nothing Then
                    If Not IsNullOrEmpty(_LastFmAPIKey) And Not IsNullOrEmpty(_LastFmAPISecret) Then
                        _LastFMSession = New lastfm.Session(_LastFmAPIKey, _LastFmAPISecret)
                    End If
                End If

                If _LastFMSession IsNot Nothing Then
                    Dim Artist As New LastFMServices.Artist(ArtistName, _LastFMSession)
                    If Artist IsNot Nothing Then
                        Dim ImagesXML As XmlDocument = Artist.GetImages()
                        If ImagesXML IsNot Nothing Then
                            Dim ImgList As List(Of MusicPict) = ParseArtistImages(ImagesXML.InnerXml)
                            If ImgList IsNot Nothing Then
                                ' ParseArtistImages never returns Nothing, so an artist with no
                                ' usable images is cached as an empty list, and later calls return
                                ' True without asking Last.fm again.
                                _ArtistImageCache.Add(ArtistName.ToLower(), ImgList)
                                Return True
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
        End If
        Return False
    End Function

    Private Shared Function ParseArtistImages(ByVal xml As String) As List(Of MusicPict)
        Dim ImgList As New List(Of MusicPict)
        ' A parse error ends the loop early, but images already added are still returned.
        Try
            Dim RootElem As XDocument = XDocument.Parse(xml)
            For Each ImgElem As XElement In RootElem.Descendants(XName.Get("image", ""))
                Dim MusicPict As New MusicPict
                MusicPict.Height = 0
                MusicPict.Width = 0
                MusicPict.URL = Nothing
                For Each SizeElem As XElement In ImgElem.Descendants(XName.Get("size", ""))
                    ' Keeps a size only if it beats the current pick in both width and height; for
                    ' sizes 126x80, 252x160 and 500x300 the 500x300 URL wins, while a size that is
                    ' wider but not taller is skipped.
                    If SizeElem.@width > MusicPict.Width And _
                        SizeElem.@height > MusicPict.Height Then
                        MusicPict.Width = CInt(SizeElem.@width)
                        MusicPict.Height = CInt(SizeElem.@height)
                        MusicPict.URL = SizeElem.Value()
                    End If
                Next
                ' An image with no size element of positive width and height is left out.
                If MusicPict.URL IsNot Nothing Then
                    ImgList.Add(MusicPict)
                End If
            Next
        Catch ex As Exception
        End Try
        Return ImgList
    End Function

End Class
