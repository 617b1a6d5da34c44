Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO

''' <summary>
''' Turns an image given as a URL, a local path or an ID into JPEG or PNG bytes, after
''' TransformImage has fitted it to a requested size.
''' </summary>
Public Class ImageSvc

    ''' <summary>
    ''' Returns the encoded bytes, or Nothing when any step throws, because the empty Catch falls
    ''' through to the last Return. A missing or unreadable source falls back to the image at
    ''' NoCoverArtPath.
    ''' </summary>
    Public Function GetArtwork(ByVal ID As String, _
                               ByVal ImageTransform As Integer, _
                               ByVal ImageType As ImageTypeEnum, _
                               ByVal Width As Integer, _
                               ByVal Height As Integer, _
                               ByVal ReflectionPercent As Integer, _
                               ByVal Alpha As Integer, _
                               ByVal BackgroundColor As Integer, _
                               ByVal MinWidthBeforeScaling As Integer, _
                               ByVal MinHeightBeforeScaling As Integer, _
                               ByVal MaxScale As Integer, _
                               ByVal Compression As Integer, _
                               ByVal NoCoverArtPath As String) As Byte()
        Dim SysSvcClient As SystemSvcClient = Nothing
        Dim ms As System.IO.MemoryStream = Nothing
        Dim Img As Image = Nothing
        Try
            If Not ID Is Nothing Then
                Dim ImgBytes() As Byte = Nothing
                ' IDs are sorted by prefix: "http:" is downloaded, a UNC or drive-letter path
                ' (":\" after the first character) is read from disk, and anything else is passed
                ' to the system service client as an ID.
                If ID.StartsWith("http:") Then
                    ImgBytes = DownloadImageForURL(ID)
                ElseIf ID.StartsWith("\\") Or ID.Substring(1).StartsWith(":\") Then
                    ' Only a file inside the web application's folder is read.
                    Dim FullPath As String = Path.GetFullPath(ID)
                    ' GetFullPath resolves any ".." segments before the prefix test, so the test
                    ' sees the final location; a rejected or absent file leaves ImgBytes as
                    ' Nothing and leads to the no-cover fallback.
                    If FullPath.StartsWith(AppDomain.CurrentDomain.BaseDirectory, StringComparison.OrdinalIgnoreCase) AndAlso File.Exists(FullPath) Then
                        ImgBytes = File.ReadAllBytes(FullPath)
                    End If
                Else
                    SysSvcClient = New SystemSvcClient
                    ImgBytes = SysSvcClient.GetImageAsBytes(ID)
                End If
                If Not ImgBytes Is Nothing Then
                    ' The stream is not disposed here because GDI+ needs it open for the whole
                    ' life of an Image made by FromStream; Finally disposes it after Img.
                    ms = New System.IO.MemoryStream
                    ms.Write(ImgBytes, 0, ImgBytes.Length)
                    ms.Seek(0, SeekOrigin.Begin)
                    Img = System.Drawing.Image.FromStream(ms)
                End If
            End If
            If Img Is Nothing Then
                Img = System.Drawing.Image.FromFile(NoCoverArtPath)
            End If
            ' A source smaller than either minimum is passed to TransformImage with mode 0 instead
            ' of the requested transform.
            If Img.Height < MinHeightBeforeScaling Or Img.Width < MinWidthBeforeScaling Then ImageTransform = 0
            ' Caps the size at MaxScale percent of the source, using floating division. Example: a
            ' 200x300 source asked for 400x600 with MaxScale 150 gives 600*100/300 = 200 > 150, so
            ' Height becomes 450 and Width 300, keeping the source's proportions rather than the
            ' requested ones.
            If (Height * 100 / Img.Height > MaxScale) Or (Width * 100 / Img.Width > MaxScale) Then
                Height = Img.Height * MaxScale / 100
                Width = Img.Width * MaxScale / 100
            End If
            ' TransformImage draws into a new bitmap, so the source can be disposed at once; if it
            ' fails it returns Nothing, the Save below throws, and the result is Nothing.
            Dim SrcImg As Image = Img
            Img = Me.TransformImage(Img, ImageTransform, Width, Height, ReflectionPercent, Alpha, Color.FromArgb(BackgroundColor))
            SrcImg.Dispose()
            Using ImgMemStream As New MemoryStream()
                If ImageType = ImageTypeEnum.JPG Then
                    ' A value outside 0 to 100 uses the encoder's default quality; inside the
                    ' range it becomes the JPEG Quality parameter.
                    If Compression < 0 Or Compression > 100 Then
                        Img.Save(ImgMemStream, Imaging.ImageFormat.Jpeg)
                    Else
                        Dim jpgEncoder = GetEncoder(Imaging.ImageFormat.Jpeg)
                        Dim ImgEncoder = System.Drawing.Imaging.Encoder.Quality
                        Dim myEncoderParameters = New System.Drawing.Imaging.EncoderParameters(1)
                        ' Save the Image using this codec as a jpeg with a CompressionLevel parameter (0-100)...
                        Dim myEncoderParameter = New EncoderParameter(ImgEncoder, Compression)
                        myEncoderParameters.Param(0) = myEncoderParameter
                        Img.Save(ImgMemStream, jpgEncoder, myEncoderParameters)
                    End If
                Else
                    Img.Save(ImgMemStream, Imaging.ImageFormat.Png)
                End If
                ImgMemStream.Seek(0, SeekOrigin.Begin)
                Return ImgMemStream.ToArray()
            End Using
        Catch ex As Exception
        Finally
            Try
                If Not Img Is Nothing Then Img.Dispose()
                If Not ms Is Nothing Then ms.Dispose()
                If Not SysSvcClient Is Nothing Then
                    SysSvcClient.Close()
                End If
            Catch ex As Exception
                SysSvcClient.Abort()
            End Try
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the first installed codec whose FormatID equals the format's Guid, or Nothing when
    ''' none matches.
    ''' </summary>
    Private Function GetEncoder(ByVal format As ImageFormat) As ImageCodecInfo
        Dim codecs As ImageCodecInfo() = ImageCodecInfo.GetImageDecoders()
        Dim codec As ImageCodecInfo
        For Each codec In codecs
            If codec.FormatID = format.Guid Then
                Return codec
            End If
        Next codec
        Return Nothing
    End Function

    ''' <summary>
    ''' Any download error is swallowed and Nothing is returned, which sends GetArtwork to the
    ''' no-cover image.
    ''' </summary>
    Private Function DownloadImageForURL(URL As String) As Byte()
        Try
            Using wc As New System.Net.WebClient
                Return wc.DownloadData(URL)
            End Using
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Draws SourceImg onto a new 32-bit ARGB bitmap, placed by TransformMode, with an optional
    ''' faded mirror image underneath. The caller owns the returned bitmap and SourceImg is left
    ''' undisposed; on any exception the partial bitmap is disposed and Nothing is returned.
    ''' </summary>
    Function TransformImage(ByVal SourceImg As Image, ByVal TransformMode As ImageModeEnum, ByVal Width As Integer, ByVal Height As Integer, ByVal Reflection As Integer, ByVal Alpha As Integer, ByVal BackgroundColor As Color) As Image
        Dim Bm As Bitmap = Nothing
        Dim DestGraphics As Graphics = Nothing
        Try
            ' reflectY and reflectYEnd give the top and height of the band copied from the canvas,
            ' reflectHeight the height of the faded strip, and reflectEndHeight the row it starts
            ' on; the aspect-fit modes overwrite these defaults.
            Dim reflectY As Integer = 0
            Dim reflectYEnd As Integer = Height
            Dim reflectHeight As Integer = 0
            Dim reflectEndHeight As Integer = Height

            ' Determine Reflection Height and New Height/Width
            If Not (Reflection = 0) Then
                ' Example: Height 200 with Reflection 30 gives reflectHeight 60, so the canvas is
                ' 260 tall.
                reflectHeight = Reflection * Height / 100
            End If

            ' Create a New Bitmap.  Not using pixel format GDI as some systems fallback to GDI rendering if
            ' unrecognized format.
            Bm = New Bitmap(Width, Height + reflectHeight, Imaging.PixelFormat.Format32bppArgb)

            ' Grabs graphics context
            DestGraphics = Graphics.FromImage(Bm)

            ' Prep the alpha channel for any images having their opacity modified and flipped.
            Dim cm As New System.Drawing.Imaging.ColorMatrix()
            ' Only the AspectFill and AspectFit draws pass attr, so Alpha changes opacity in just
            ' those two modes.
            Dim attr As New System.Drawing.Imaging.ImageAttributes()
            ' Graphic's default ColorMatrix uses a premultiplied matrix for alpha values.  Need to apply custom 4x4 matrix
            ' to set opacity.

            If Not (Alpha = 255) Then
                ' ColorMatrix starts as identity and Matrix33 multiplies alpha; Alpha 128 scales
                ' it by about 0.502.
                cm.Matrix33 = CSng(Alpha / 255) ' Used for modifying Alpha
            End If

            attr.SetColorMatrix(cm) ' Attach the Alpha Matrix to the Image Attributes

            ' Set Smoothing Modes for quality enhancement 
            DestGraphics.SmoothingMode = SmoothingMode.HighQuality
            DestGraphics.CompositingQuality = CompositingQuality.HighQuality
            DestGraphics.InterpolationMode = InterpolationMode.High

            ' Distill Image Tranformation and Set appropriate case
            Select Case TransformMode
                Case ImageModeEnum.Raw
                    DestGraphics.DrawImageUnscaled(SourceImg, 0, 0)
                Case ImageModeEnum.AspectFill
                    Dim heightration As Single = CSng(SourceImg.Height / Height)
                    Dim widthratio As Single = CSng(SourceImg.Width / Width)

                    Dim cropY As Single
                    Dim cropX As Single
                    Dim cropRectangle As Rectangle

                    If (widthratio > heightration) Then
                        'crop our left and right
                        cropX = SourceImg.Width / heightration

                        ' Scaling by the height ratio fills the height and overflows sideways.
                        ' Example: a 400x200 source into 100x100 gives ratios 4 and 2, cropX 200
                        ' and a rectangle at x = -50, so 50 pixels are clipped on each side.
                        cropRectangle = New Rectangle((Width - cropX) / 2, 0, cropX, Height)
                    Else
                        'crop our top and bottom
                        cropY = SourceImg.Height / widthratio
                        cropRectangle = New Rectangle(0, (Height - cropY) / 2, Width, cropY)
                    End If
                    DestGraphics.DrawImage(SourceImg, cropRectangle, 0, 0, SourceImg.Width, SourceImg.Height, GraphicsUnit.Pixel, attr)
                Case ImageModeEnum.AspectFit ' Preserver and Fit within Height and Width
                    Dim heightration As Single = CSng(SourceImg.Height / Height)
                    Dim widthratio As Single = CSng(SourceImg.Width / Width)

                    Dim resizeY As Single
                    Dim resizeX As Single
                    Dim resizeRectangle As Rectangle

                    If (widthratio > heightration) Then
                        'crop our left and right
                        resizeY = SourceImg.Height / widthratio
                        ' Here the width limits, so the image is letterboxed: a 400x200 source
                        ' into 100x100 gives resizeY 50 at y = 25.
                        resizeRectangle = New Rectangle(0, (Height - resizeY) / 2, Width, resizeY)

                        ' The reflection then follows the drawn image: rows 25 to 75 in that
                        ' example are copied and mirrored from row 75, with a height scaled from
                        ' resizeY.
                        reflectYEnd = resizeRectangle.Height
                        reflectY = resizeRectangle.Top
                        reflectHeight = resizeY * Reflection / 100
                        reflectEndHeight = resizeRectangle.Bottom
                    Else
                        'crop our top and bottom
                        resizeX = SourceImg.Width / heightration
                        resizeRectangle = New Rectangle((Width - resizeX) / 2, 0, resizeX, Height)
                    End If
                    DestGraphics.DrawImage(SourceImg, resizeRectangle, 0, 0, SourceImg.Width, SourceImg.Height, GraphicsUnit.Pixel, attr)
                ' Unlike AspectFit, this mode swaps the canvas for one sized to the scaled image,
                ' and it draws without attr, so Alpha has no effect.
                Case ImageModeEnum.MinAspectFit ' Preserver and Fit within Height and Width
                    Dim heightration As Single = CSng(SourceImg.Height / Height)
                    Dim widthratio As Single = CSng(SourceImg.Width / Width)

                    Dim resizeY As Single
                    Dim resizeX As Single

                    If (widthratio > heightration) Then
                        'crop our left and right
                        resizeX = SourceImg.Width / heightration

                        ' Example: a 400x200 source into 100x100 gives heightration 2 and resizeX
                        ' 200, so the new canvas is 200 wide.
                        Dim newWidth As Integer = resizeX
                        DestGraphics.Dispose()
                        Bm.Dispose()
                        Bm = New Bitmap(newWidth, Height + reflectHeight, Imaging.PixelFormat.Format32bppArgb)
                        DestGraphics = Graphics.FromImage(Bm)
                        DestGraphics.DrawImage(SourceImg, 0, 0, resizeX, Height)
                    Else
                        'crop our top and bottom
                        resizeY = SourceImg.Height / widthratio

                        ' Only set and resize Bitmaps if a reflection is used.  Otherwise we can avoid this step because the despis in the bitmap
                        ' is not embedded.
                        If Not (Reflection = 0) Then
                            ' Example: a 200x400 source into 100x100 gives resizeY 200, so the
                            ' canvas is 100 by 200 plus reflectHeight, with the mirror drawn from
                            ' row 200.
                            reflectYEnd = resizeY
                            reflectY = 0
                            reflectHeight = resizeY * Reflection / 100
                            reflectEndHeight = resizeY
                        End If
                        DestGraphics.Dispose()
                        Bm.Dispose()
                        Bm = New Bitmap(Width, resizeY + reflectHeight, Imaging.PixelFormat.Format32bppArgb)
                        DestGraphics = Graphics.FromImage(Bm)
                        DestGraphics.DrawImage(SourceImg, 0, 0, Width, resizeY)
                    End If
                Case ImageModeEnum.ScaleToFit
                    DestGraphics.DrawImage(SourceImg, 0, 0, Width, Height)
                ' The anchored modes draw at native size; a source larger than the canvas gets
                ' negative offsets and is clipped. Example: a 60-wide source on a 100-wide canvas
                ' lands at x = 20.
                Case ImageModeEnum.Center
                    DestGraphics.DrawImageUnscaled(SourceImg, (Width - SourceImg.Width) / 2, (Height - SourceImg.Height) / 2)
                Case ImageModeEnum.CenterLeft
                    DestGraphics.DrawImageUnscaled(SourceImg, 0, (Height - SourceImg.Height) / 2)
                Case ImageModeEnum.CenterRight
                    DestGraphics.DrawImageUnscaled(SourceImg, Width - SourceImg.Width, (Height - SourceImg.Height) / 2)
                Case ImageModeEnum.BottomCenter
                    DestGraphics.DrawImageUnscaled(SourceImg, (Width - SourceImg.Width) / 2, (Height - SourceImg.Height))
                Case ImageModeEnum.BottomLeft
                    DestGraphics.DrawImageUnscaled(SourceImg, 0, (Height - SourceImg.Height))
                Case ImageModeEnum.BottomRight
                    DestGraphics.DrawImageUnscaled(SourceImg, Width - SourceImg.Width, Height - SourceImg.Height)
                Case ImageModeEnum.TopCenter
                    DestGraphics.DrawImageUnscaled(SourceImg, (Width - SourceImg.Width) / 2, 0)
                Case ImageModeEnum.TopLeft
                    DestGraphics.DrawImageUnscaled(SourceImg, 0, 0)
                Case ImageModeEnum.TopRight
                    DestGraphics.DrawImageUnscaled(SourceImg, Width - SourceImg.Width, 0)
            End Select

            If Not (reflectHeight = 0) Then
                ' Need to draw reflection and apply alpha gradient at end
                Using ReflectionImage As New Bitmap(Width, reflectYEnd, Imaging.PixelFormat.Format32bppArgb)
                    Using ReflectionG As Graphics = Graphics.FromImage(ReflectionImage)
                        Dim destRect As New Rectangle(0, reflectY, Width, reflectYEnd)
                        ' Copies the band from row reflectY, including any empty canvas inside it,
                        ' to the temporary bitmap's origin.
                        ReflectionG.DrawImage(Bm, 0, 0, destRect, GraphicsUnit.Pixel)

                        ' Flipping puts the band's bottom row next to the image so it reads as a
                        ' mirror; rows below the canvas are clipped.
                        ReflectionImage.RotateFlip(RotateFlipType.RotateNoneFlipY)
                        DestGraphics.DrawImageUnscaled(ReflectionImage, 0, reflectEndHeight)
                    End Using
                End Using

                ' This sets up the gradient effect on the reflection
                Dim source As Bitmap = Bm
                Dim rect As New Rectangle(0, reflectEndHeight, Width, reflectHeight)
                ' In Format32bppArgb each pixel is four bytes with alpha fourth, hence offset 4 *
                ' x + 3 inside a row of Stride bytes.
                Dim data As BitmapData = source.LockBits(rect, ImageLockMode.ReadWrite, Imaging.PixelFormat.Format32bppArgb)

                Dim y As Integer
                ' This renders the reflection with transparency

                For y = 0 To data.Height - 1
                    Dim x As Integer
                    For x = 0 To data.Width - 1
                        Dim av As Byte = System.Runtime.InteropServices.Marshal.ReadByte(data.Scan0, data.Stride * y + 4 * x + 3)
                        If (av = 0) Then Continue For

                        ' Alpha is overwritten rather than scaled, fading from 128 towards 0 since
                        ' data.Height equals reflectHeight: with 60 rows, row 0 gets 128, row 30
                        ' gets 64 and row 59 gets 2; fully transparent pixels were skipped.
                        Dim new_av As Byte = ((reflectHeight - y) * 128) / data.Height

                        System.Runtime.InteropServices.Marshal.WriteByte(data.Scan0, data.Stride * y + 4 * x + 3, new_av)

                    Next
                Next

                Bm.UnlockBits(data)

            End If
            Return Bm
        Catch ex As Exception
            ' Setting both to Nothing stops Finally disposing the Graphics twice and makes the
            ' last Return give Nothing.
            If Not DestGraphics Is Nothing Then DestGraphics.Dispose()
            DestGraphics = Nothing
            If Not Bm Is Nothing Then Bm.Dispose()
            Bm = Nothing
        Finally
            If Not DestGraphics Is Nothing Then DestGraphics.Dispose()
        End Try
        Return Bm
    End Function
End Class
