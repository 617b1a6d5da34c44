' Produces new 32-bit ARGB bitmaps from a source image with GDI+: a white-backed copy, a copy with
' a mirrored and darkened reflection beneath it, and a copy fitted to a requested width and height
' by one of several scale or alignment modes. Each method creates a Bitmap and a Graphics, draws
' into the bitmap, disposes the Graphics and returns the bitmap, which the caller then owns and
' must dispose. The methods share no state, but ReflectImage flips the source image in place while
' it runs, so that image must not be drawn elsewhere during the call.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

Public Class ImageServices

    Public Shared Function ConvertImageTo32ARGBFormat(SourceImg As Image, BackgroundColor As Color) As Image
        Dim newImg As Bitmap
        Dim g As Graphics
        Dim r As Rectangle
        Dim b As SolidBrush

        newImg = New Bitmap(SourceImg.Width, SourceImg.Height, PixelFormat.Format32bppArgb)
        g = Graphics.FromImage(newImg)
        r = New Rectangle(0, 0, SourceImg.Width, SourceImg.Height)
        b = New SolidBrush(Color.FromArgb(255, BackgroundColor))

        ' Filling with white first and then drawing with the default source-over blending turns
        ' transparent source pixels white, so the result is fully opaque; using the same rectangle
        ' as source and destination copies pixels one to one without scaling.
        g.FillRectangle(Brushes.White, r)
        g.DrawImage(SourceImg, r, r, GraphicsUnit.Pixel)
        g.Dispose()

        Return newImg

    End Function

    Public Shared Function ReflectImage(SourceImg As Image, PercentReflection As Integer, BackgroundColor As Color) As Image

        Dim ReflectionHeight As Integer
        Dim NewImg As Bitmap
        Dim g As Graphics

        ' The / operator yields a Double that is rounded when stored in the Integer: height 200 at
        ' 30 percent gives 60 rows, and height 101 at 25 percent gives 25.25, stored as 25. A
        ' result of 0 leaves the gradient rectangle below with zero height, and
        ' LinearGradientBrush throws on such a rectangle.
        ReflectionHeight = (SourceImg.Height * PercentReflection / 100)
        NewImg = New Bitmap(SourceImg.Width, SourceImg.Height + ReflectionHeight, PixelFormat.Format32bppArgb)
        g = Graphics.FromImage(NewImg)
        g.DrawImageUnscaled(SourceImg, 0, 0)

        ' Drawn at y equal to the source height, the flipped copy starts directly under the
        ' original; the bitmap ends ReflectionHeight rows later, so only the mirrored bottom part
        ' of the source is visible.
        SourceImg.RotateFlip(RotateFlipType.RotateNoneFlipY)
        g.DrawImageUnscaled(SourceImg, 0, SourceImg.Height)
        ' Flipped back, so the caller's image is left upright.
        SourceImg.RotateFlip(RotateFlipType.RotateNoneFlipY)

        Dim r = New Rectangle(0, SourceImg.Height, SourceImg.Width, ReflectionHeight)
        ' Black running from alpha 75 to fully opaque along the upper-left to lower-right diagonal
        ' darkens the reflection progressively and hides it completely at the far corner.
        Dim b = New LinearGradientBrush( _
                    r,
                    Color.FromArgb(75, Color.Black), _
                    Color.FromArgb(255, Color.Black), _
                    LinearGradientMode.ForwardDiagonal)
        g.FillRectangle(b, 0, SourceImg.Height, SourceImg.Width, ReflectionHeight)
        g.Dispose()

        Return NewImg

    End Function

    Public Shared Function TransformImage(SourceImg As Image, TransformMode As ImageModeEnum, Width As Integer, Height As Integer, BackgroundColor As Color) As Image

        Dim newImg As Bitmap
        Dim g As Graphics
        Dim b As SolidBrush

        ' Raw returns the caller's own instance rather than a copy, so disposing the result also
        ' disposes the source.
        If TransformMode = ImageModeEnum.Raw Then
            Return SourceImg
        Else
            ' Width and Height must both be positive, or the Bitmap constructor throws before any
            ' ratio is computed.
            newImg = New Bitmap(Width, Height, PixelFormat.Format32bppArgb)
            g = Graphics.FromImage(newImg)
            b = New SolidBrush(Color.FromArgb(255, BackgroundColor))

            g.FillRectangle(Brushes.White, 0, 0, Width, Height)

            Select Case TransformMode
                Case ImageModeEnum.AspectFill

                    Dim ratioH, ratioW, newW, newH As Single

                    ' The ratios use floating division. AspectFill scales by the smaller ratio so
                    ' that the image covers the target: a 400x200 source into 100x100 gives ratioW
                    ' 4 and ratioH 2, so it is drawn 200x100 at x = -50, cropping 50 pixels off
                    ' each side.
                    ratioH = SourceImg.Height / Height
                    ratioW = SourceImg.Width / Width

                    If ratioW > ratioH Then
                        newW = SourceImg.Width / ratioH
                        g.DrawImage(SourceImg, (Width - newW) / 2, 0, newW, Height)
                    Else
                        newH = SourceImg.Height / ratioW
                        g.DrawImage(SourceImg, 0, (Height - newH) / 2, Width, newH)
                    End If

                Case ImageModeEnum.AspectFit

                    Dim ratioH, ratioW, newW, newH As Single

                    ratioH = SourceImg.Height / Height
                    ratioW = SourceImg.Width / Width

                    ' AspectFit scales by the larger ratio instead: the same 400x200 source into
                    ' 100x100 is drawn 100x50 at y = 25, leaving white bands above and below.
                    If ratioW > ratioH Then
                        newH = SourceImg.Height / ratioW
                        g.DrawImage(SourceImg, 0, (Height - newH) / 2, Width, newH)
                    Else
                        newW = SourceImg.Width / ratioH
                        g.DrawImage(SourceImg, (Width - newW) / 2, 0, newW, Height)
                    End If

                Case ImageModeEnum.MinAspectFit

                    Dim ratioH, ratioW, newW, newH As Single

                    ratioH = SourceImg.Height / Height
                    ratioW = SourceImg.Width / Width

                    ' MinAspectFit replaces the bitmap with one sized to the covering scale, so
                    ' nothing is cropped and one side exceeds the request: a 400x200 source into
                    ' 100x100 yields a 200x100 image.
                    If ratioW > ratioH Then
                        newW = SourceImg.Width / ratioH
                        newImg = New Bitmap(CInt(newW), Height, PixelFormat.Format32bppArgb)
                        g = Graphics.FromImage(newImg)
                        g.DrawImage(SourceImg, 0, 0, newW, Height)
                    Else
                        newH = SourceImg.Height / ratioW
                        newImg = New Bitmap(Width, CInt(newH), PixelFormat.Format32bppArgb)
                        g = Graphics.FromImage(newImg)
                        g.DrawImage(SourceImg, 0, 0, Width, newH)
                    End If
                Case ImageModeEnum.ScaleToFit
                    g.DrawImage(SourceImg, 0, 0, Width, Height)
                Case ImageModeEnum.Center
                    ' The unscaled modes draw the image at its own size; a source larger than the
                    ' target gets negative offsets and is cropped on those sides.
                    g.DrawImageUnscaled(SourceImg, CInt((Width - SourceImg.Width) / 2), CInt((Height - SourceImg.Height) / 2))
                Case ImageModeEnum.CenterLeft
                    g.DrawImageUnscaled(SourceImg, 0, CInt((Height - SourceImg.Height) / 2))
                Case ImageModeEnum.CenterRight
                    g.DrawImageUnscaled(SourceImg, Width - SourceImg.Width, CInt((Height - SourceImg.Height) / 2))
                Case ImageModeEnum.BottomCenter
                    g.DrawImageUnscaled(SourceImg, CInt((Width - SourceImg.Width) / 2), Height - SourceImg.Height)
                Case ImageModeEnum.BottomLeft
                    g.DrawImageUnscaled(SourceImg, 0, Height - SourceImg.Height)
                Case ImageModeEnum.BottomRight
                    g.DrawImageUnscaled(SourceImg, Width - SourceImg.Width, Height - SourceImg.Height)
                Case ImageModeEnum.TopCenter
                    g.DrawImageUnscaled(SourceImg, CInt((Width - SourceImg.Width) / 2), 0)
                Case ImageModeEnum.TopLeft
                    g.DrawImageUnscaled(SourceImg, 0, 0)
                Case ImageModeEnum.TopRight
                    g.DrawImageUnscaled(SourceImg, Width - SourceImg.Width, 0)
            End Select

            g.Dispose()

            Return newImg

        End If

    End Function

End Class
