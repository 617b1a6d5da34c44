Imports System.IO
Imports System.Configuration

Partial Public Class GetAlbumCoverArt

    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
#Region " Page Members "

    ''' <summary>
    ''' Default remoting port and host for the remote objects. Page_Load overwrites them from the
    ''' appSettings keys "httpChannel" and "machineName" when those keys exist. Both Get methods
    ''' build their endpoint URLs from these fields, so Page_Load must set them before calling
    ''' either method.
    ''' </summary>
    Private httpChannel As Integer = 7007 ' change for production
    Private machineName As String = "localhost"

#End Region

#Region " Web Form Designer Generated Code "

#End Region

#Region " Page Events "


    ''' <summary>
    ''' Reads settings and query values, then fetches cover-art bytes from the remote player or
    ''' library object chosen by Target. If no bytes come back, it substitutes a bundled image. It
    ''' resizes when both sizes are given and streams the result as JPEG. Any exception instead
    ''' yields an empty text/plain 500 response.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim thumbFolder As String = Nothing

        Dim bytes() As Byte = Nothing

        'see if the call is targeting a playlist
        Dim mediaType As Remote.MediaItemTypeEnum = Remote.MediaItemTypeEnum.Unknown
        ' Zero means no resizing. Height and Width must both be nonzero for the player to be asked
        ' for a sized image and for the local transform to run.
        Dim Height As Integer = 0
        Dim Width As Integer = 0

        Try

            If Not System.Configuration.ConfigurationManager.AppSettings("httpChannel") Is Nothing Then
                httpChannel = CType(ConfigurationManager.AppSettings("httpChannel"), Integer)
            End If
            If Not System.Configuration.ConfigurationManager.AppSettings("machineName") Is Nothing Then
                machineName = CType(ConfigurationManager.AppSettings("machineName"), String)
            End If
            ' "localhost" in any letter case becomes this computer's name, so the remote URL names
            ' a real host. Other values pass through unchanged.
            machineName = ConvertMachineName(machineName)

            ' CType throws on a non-numeric value. That lands in the outer Catch, so Height=abc
            ' produces a 500 response.
            If Not Request.QueryString("Height") Is Nothing Then
                Height = CType(Request.QueryString("Height"), Integer)
            End If
            If Not Request.QueryString("Width") Is Nothing Then
                Width = CType(Request.QueryString("Width"), Integer)
            End If

            Dim target As String = Request.QueryString("Target")
            If Not target Is Nothing Then
                ' Target is matched case-insensitively. An unrecognised or missing Target leaves
                ' bytes as Nothing, so the fallback image is sent.
                Select Case target.ToLower
                    Case "nowplaying"
                        ' ------------------------------------------------------------------------
                        'get the media type for the nowplaying object - the target of the image
                        ' ------------------------------------------------------------------------
                        If Not Request.QueryString("MediaType") Is Nothing Then
                            ' MediaType only affects the fallback. With iNetRadio and no bytes,
                            ' the radio image is sent instead of the not-found image.
                            mediaType = CType(CType(Request.QueryString("MediaType"), Integer), Remote.MediaItemTypeEnum)
                        End If

                        Dim sourceID As String = Request.QueryString("Source")
                        If Not sourceID Is Nothing Then
                            ' ------------------------------------------------------------------------
                            'get the cover art image from the nowplaying object
                            ' ------------------------------------------------------------------------
                            bytes = GetMediaPlayerCoverArt(CType(sourceID, Integer), Height, Width)
                        End If
                    Case "musiclibrary"
                        ' ------------------------------------------------------------------------
                        'get the cover art image of a library album (AlbumImage = its cover art ID)
                        ' ------------------------------------------------------------------------
                        Dim albumImage As String = Request.QueryString("AlbumImage")
                        If Not albumImage Is Nothing Then
                            bytes = GetMediaLibraryCoverArt(albumImage)
                        End If
                End Select

            End If

            Dim image As System.Drawing.Image

            ' Nothing and a zero-length array both count as no cover art. This includes the
            ' Nothing returned when a remote call failed.
            If bytes Is Nothing OrElse bytes.Length = 0 Then
                If mediaType = Remote.MediaItemTypeEnum.iNetRadio Then
                    image = System.Drawing.Image.FromFile(Page.MapPath("Images\iNetRadio.jpg"))
                Else
                    '======================================
                    'send a not found jpg since there is no cover art
                    '======================================
                    image = System.Drawing.Image.FromFile(Page.MapPath("Images\NoCoverArt.jpg"))
                End If
            Else
                ' The bytes are written to the stream and then rewound so FromStream reads from
                ' the start. Copying into a new Bitmap lets the image outlive the stream, which is
                ' disposed when the Using block ends.
                Using memStream As New MemoryStream 'create stream for drawing image
                    memStream.Write(bytes, 0, bytes.Length)
                    memStream.Seek(0, SeekOrigin.Begin)
                    Using srcImage As System.Drawing.Image = System.Drawing.Image.FromStream(memStream) 'create image from bytes
                        image = New System.Drawing.Bitmap(srcImage)
                    End Using
                End Using

            End If

            ' For nowplaying with sizes, the bytes were already requested at that size and still
            ' pass through TransformImage. The replaced source image is disposed once the new one
            ' exists.
            If Height <> 0 And Width <> 0 Then
                Dim thumb As New ImageSvc
                Dim srcImage As System.Drawing.Image = image
                image = thumb.TransformImage(image, ImageModeEnum.AspectFill, Width, Height, 0, 255, System.Drawing.Color.Black)
                srcImage.Dispose()
            End If


            Response.ContentType = "image/jpeg"
            Response.Clear()
            Response.BufferOutput = True

            If Not image Is Nothing Then
                'send the image to the browser, then dispose of the bitmap
                image.Save(Me.Response.OutputStream, System.Drawing.Imaging.ImageFormat.Jpeg)
                image.Dispose()
            End If

            Response.Flush()

        Catch ex As Exception
            ' The error path discards any buffered output and sends status 500 with no body.
            Response.Clear()
            Response.ContentType = "text/plain"
            Response.StatusCode = 500
        End Try

    End Sub

    Private Function ConvertMachineName(ByVal name As String) As String
        If String.Compare(name, "localhost", True) = 0 Then
            Return My.Computer.Name
        Else
            Return name
        End If
    End Function

    ''' <summary>
    ''' Connects through .NET Remoting to the player's SOAP endpoint on machineName:httpChannel. It
    ''' uses the sized call only when both dimensions are nonzero, passing Height before Width. Any
    ''' failure is swallowed and Nothing is returned, which makes Page_Load send a fallback image.
    ''' </summary>
    Public Function GetMediaPlayerCoverArt(ByVal sourceID As Integer, ByVal Height As Integer, ByVal Width As Integer) As Byte()

        Try
            Dim iMp As Remote.iMusicPlayer = CType(Activator.GetObject(GetType(Remote.iMusicPlayer), "http://" & machineName & ":" + CType(httpChannel, String) & "/RemoteMusicPlayerObject.soap"), Remote.iMusicPlayer)
            If Not Height = 0 And Not Width = 0 Then
                Return iMp.MPGetCurrentSongCoverArt2(sourceID, Height, Width)
            Else
                Return iMp.MPGetCurrentSongCoverArt(sourceID)
            End If

        Catch ex As Exception

        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Asks the remote media library for an album's cover-art bytes by ID. Errors are swallowed and
    ''' Nothing is returned, so Page_Load falls back to the not-found image.
    ''' </summary>
    Public Function GetMediaLibraryCoverArt(ByVal AlbumCoverArtID As String) As Byte()

        Try
            Dim iMl As Remote.iMediaLibrary = CType(Activator.GetObject(GetType(Remote.iMediaLibrary), "http://" & machineName & ":" + CType(httpChannel, String) & "/RemoteMediaLibraryObject.soap"), Remote.iMediaLibrary)
            Return iMl.GetAlbumCoverArt(AlbumCoverArtID)

        Catch ex As Exception

        End Try
        Return Nothing
    End Function


#End Region


End Class
