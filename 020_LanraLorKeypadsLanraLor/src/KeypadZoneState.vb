' Draws a 128-by-16-pixel status strip for one keypad zone and hands it to KeypadRender.Render at
' the top-left of that keypad's display. Each instance owns its own bitmap and Graphics. The four
' icon images, their x positions and the font are loaded once into shared fields by the first
' instance constructed. RenderZoneState reads the zone's flags from the CTKeypadInterface on every
' call, so the strip only changes when it is called again. A shared event lets only one instance
' draw and send at a time.
Imports System.Drawing
Imports System.Threading
Imports System.Resources

Public Class KeypadZoneState

    'composite bitmap
    Dim ZoneStateBMap As Bitmap
    Dim ZoneStateGr As Graphics

    Dim Kp As KeypadDevice
    Dim CT As CTKeypadInterface
    ''' <summary>
    ''' Created signalled so the first caller passes; WaitOne and Set in RenderZoneState serialize
    ''' rendering across every instance, not just per keypad.
    ''' </summary>
    Shared ResAvailable As AutoResetEvent = New AutoResetEvent(True)
    Shared Initialized As Boolean = False
    Shared ZoneStateSpacing As Integer = 0
    Const ZoneStateYOffset As Integer = 6
    Const ZoneStateHeight As Integer = 16

    'icons
    Shared DNDImg As Bitmap
    Shared LockImg As Bitmap
    Shared MasterImg As Bitmap
    Shared AlarmImg As Bitmap

    'icon offset
    Shared DNDXOffset As Integer
    Shared MasterXOffset As Integer
    Shared LockXOffset As Integer
    Shared AlarmXOffset As Integer
    Shared KpFont As Font


    Public Sub New(ByVal Keypad As KeypadDevice, ByVal CTInterface As CTKeypadInterface)
        ZoneStateBMap = New Bitmap(128, ZoneStateHeight, Imaging.PixelFormat.Format24bppRgb)

        ZoneStateGr = Graphics.FromImage(ZoneStateBMap)
        ZoneStateGr.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAliasGridFit
        ZoneStateGr.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality

        Kp = Keypad
        CT = CTInterface

        If Initialized = False Then
            Initialized = True
            DNDImg = My.Resources.dnd
            LockImg = My.Resources.lock
            AlarmImg = My.Resources.alarm
            MasterImg = My.Resources.master
            ' Splits the width left over after the four icons into five equal gaps, one before
            ' each icon and one after the last, and rounds the Double result into the Integer. For
            ' example, four 20-pixel icons leave 48 pixels, giving a gap of 10 and offsets 10, 40,
            ' 70 and 100.
            ZoneStateSpacing = (128 - (DNDImg.Width + LockImg.Width + AlarmImg.Width + MasterImg.Width)) / 5
            DNDXOffset = ZoneStateSpacing
            MasterXOffset = DNDXOffset + DNDImg.Width + ZoneStateSpacing
            LockXOffset = MasterXOffset + MasterImg.Width + ZoneStateSpacing
            AlarmXOffset = LockXOffset + LockImg.Width + ZoneStateSpacing
            ' Built from the first keypad's font settings, then shared by every later instance.
            KpFont = New Drawing.Font(Kp.FontFamily, Kp.XSmallSizeFont, FontStyle.Regular, GraphicsUnit.Pixel)
        End If
    End Sub

    Public Sub RenderZoneState()
        ResAvailable.WaitOne()
        Try

        ' Becomes True once any icon is drawn; the source name is drawn only when it stays False.
        Dim NoIcons As Boolean = False

        ' Clears the whole strip so icons from the previous render don't linger.
        ZoneStateGr.FillRectangle(Brushes.Black, New Rectangle(0, 0, 128, ZoneStateHeight))


        If CT.DND(Kp.ZoneID) Then
            ZoneStateGr.DrawImage(DNDImg, New Point(DNDXOffset, ZoneStateYOffset))
            NoIcons = True
        End If

        If CT.Master(Kp.ZoneID) Then
            ZoneStateGr.DrawImage(MasterImg, New Point(MasterXOffset, ZoneStateYOffset))
            NoIcons = True
        End If

        If CT.Lock(Kp.ZoneID) Then
            ZoneStateGr.DrawImage(LockImg, New Point(LockXOffset, ZoneStateYOffset))
            NoIcons = True
        End If

        If CT.WakeUp(Kp.ZoneID) Then
            ZoneStateGr.DrawImage(AlarmImg, New Point(AlarmXOffset, ZoneStateYOffset))
            NoIcons = True
        End If

        If NoIcons = False Then
            ZoneStateGr.DrawString(CT.GetSourceName(Kp.ZoneID).ToUpper, KpFont, Brushes.White, ZoneStateYOffset, 0)
        End If

        KeypadRender.Render(Kp.KeypadHub, Kp.ID, ZoneStateBMap, 0, 0, 128, ZoneStateHeight)
        Finally
            ResAvailable.Set()
        End Try
    End Sub
End Class
