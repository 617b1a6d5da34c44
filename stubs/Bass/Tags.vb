' Stand-in for the tags add-on of the BASS .NET wrapper (Un4seen.Bass.AddOn.Tags), which can't be
' had here. File tags and pictures are read with TagLibSharp; a URL stream's tags come from the
' ICY headers of its HTTP reply.
Imports System.Collections.Generic
Imports System.Drawing

Namespace Global.Un4seen.Bass.AddOn.Tags

    Public Class TAG_INFO
        Public album As String = ""
        Public albumartist As String = ""
        Public artist As String = ""
        Public bitrate As Integer
        Public bpm As String = ""
        Public comment As String = ""
        Public composer As String = ""
        Public copyright As String = ""
        Public duration As Double
        Public encodedby As String = ""
        Public filename As String = ""
        Public genre As String = ""
        Public publisher As String = ""
        Public title As String = ""
        Public track As String = ""
        Public year As String = ""
        Friend Pictures As New List(Of TagLib.IPicture)

        Public ReadOnly Property PictureCount() As Integer
            Get
                Return Pictures.Count
            End Get
        End Property

        Public Function PictureGetDescription(ByVal i As Integer) As String
            Return Pictures(i).Description
        End Function

        Public Function PictureGetType(ByVal i As Integer) As String
            Return Pictures(i).Type.ToString()
        End Function

        Public Function PictureGetImage(ByVal i As Integer) As Image
            Using ms As New IO.MemoryStream(Pictures(i).Data.Data)
                Return New Bitmap(Image.FromStream(ms))
            End Using
        End Function
    End Class

    Public NotInheritable Class BassTags

        ''' <summary>Tags of a file stream, read from the file.</summary>
        Public Shared Function BASS_TAG_GetFromFile(ByVal handle As Integer, ByVal tags As TAG_INFO) As Boolean
            Dim c As Global.Un4seen.Bass.Bass.Channel = Global.Un4seen.Bass.Bass.GetChannel(handle)
            If c Is Nothing OrElse c.IsUrl Then Return False
            Try
                Using f As TagLib.File = TagLib.File.Create(c.Source)
                    Dim t As TagLib.Tag = f.Tag
                    tags.filename = c.Source
                    tags.album = If(t.Album, "")
                    tags.albumartist = If(t.FirstAlbumArtist, "")
                    tags.artist = If(t.FirstPerformer, "")
                    tags.title = If(t.Title, "")
                    tags.genre = If(t.FirstGenre, "")
                    tags.comment = If(t.Comment, "")
                    tags.composer = If(t.FirstComposer, "")
                    tags.copyright = If(t.Copyright, "")
                    tags.publisher = If(t.Publisher, "")
                    tags.track = If(t.Track = 0, "", t.Track.ToString())
                    tags.year = If(t.Year = 0, "", t.Year.ToString())
                    tags.bpm = If(t.BeatsPerMinute = 0, "", t.BeatsPerMinute.ToString())
                    tags.duration = f.Properties.Duration.TotalSeconds
                    tags.bitrate = f.Properties.AudioBitrate
                    tags.Pictures = New List(Of TagLib.IPicture)(t.Pictures)
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>Tags of a URL stream, from the ICY headers of its reply.</summary>
        Public Shared Function BASS_TAG_GetFromURL(ByVal handle As Integer, ByVal tags As TAG_INFO) As Boolean
            Dim c As Global.Un4seen.Bass.Bass.Channel = Global.Un4seen.Bass.Bass.GetChannel(handle)
            If c Is Nothing OrElse Not c.IsUrl OrElse c.Headers Is Nothing Then Return False
            Dim name As String = c.Headers("icy-name")
            ' A reply without icy-name gives False here, and only four ICY headers are read, so no
            ' stream title is ever filled in.
            If name Is Nothing Then Return False
            tags.filename = c.Source
            tags.album = name
            tags.genre = If(c.Headers("icy-genre"), "")
            tags.comment = If(c.Headers("icy-url"), "")
            Integer.TryParse(c.Headers("icy-br"), tags.bitrate)
            Return True
        End Function
    End Class
End Namespace
