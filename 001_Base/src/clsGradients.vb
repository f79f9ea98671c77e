' Gives controls a diagonal gradient background. It draws a linear gradient from the top-left to
' the bottom-right corner into a bitmap the size of the control, then sets that bitmap as the
' stretched background image. Every overload takes the same steps: build the brush, fill a new
' bitmap through a Graphics, hand the bitmap to the control, then dispose the brush and Graphics.
' The overload is chosen by the declared type of the argument, and the TabControl one paints each
' of its pages in turn.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

''' <summary>
''' Paint the interface background with linear gradients
''' </summary>
''' <remarks>
''' importante: need to override your backColor with a transparent one for it to be visible
''' </remarks>
Public Class clsGradients

    ''' <summary>
    ''' paint a control with a gradient from startcolor to endcolor
    ''' </summary>
    ''' <param name="ctl">A form, a group box, a TableLayoutPanel or a panel are the main candidates</param>
    ''' <param name="StartColor">Color at top-left</param>
    ''' <param name="EndColor">Final color at the bottom-right corner</param>
    ''' <remarks>Gradient direction is always top-left to bottom-right</remarks>
    Public Shared Sub PaintControl(ByRef ctl As Control, ByRef StartColor As Color, ByRef EndColor As Color)
        ' For a 300 by 200 control the gradient runs from (0,0) to (300,200). Math.Max keeps each
        ' extent at 1 or more, so a control that has no size yet still gets a usable brush and
        ' bitmap instead of a zero-size one.
        Dim brsBackground As LinearGradientBrush = New LinearGradientBrush( _
        New Point(0, 0), _
        New Point(Math.Max(ctl.Width, 1), Math.Max(ctl.Height, 1)), _
        StartColor, _
        EndColor)
        ' Beyond the span between the two points, the gradient repeats mirrored instead of
        ' starting again at StartColor.
        brsBackground.WrapMode = WrapMode.TileFlipX

        Dim bmpBackground As Bitmap = New Bitmap(Math.Max(ctl.Width, 1), Math.Max(ctl.Height, 1))

        Dim g As Graphics = Graphics.FromImage(bmpBackground)
        g.FillRectangle(brsBackground, New Rectangle(0, 0, Math.Max(ctl.Width, 1), Math.Max(ctl.Height, 1)))
        ' The control goes on using this bitmap, so it is not disposed here, unlike the brush and
        ' Graphics below.
        ctl.BackgroundImage = bmpBackground
        ' Stretch scales the bitmap to any later size, so the gradient still covers the control
        ' after a resize without a repaint.
        ctl.BackgroundImageLayout = ImageLayout.Stretch

        brsBackground.Dispose()
        g.Dispose()
    End Sub  'PaintControl

    Public Shared Sub PaintControl(ByRef oTabControl As TabControl, ByRef StartColor As Color, ByRef EndColor As Color)
        ' Only the pages get a background; the tab strip is left as it is.
        For Each page As TabPage In oTabControl.TabPages
            Dim brsBackground As LinearGradientBrush = _
                New LinearGradientBrush(New Point(0, 0), _
                New Point(Math.Max(page.Width, 1), Math.Max(page.Height, 1)), StartColor, EndColor)
            brsBackground.WrapMode = WrapMode.TileFlipX

            ' The height gets one extra row instead of a Math.Max clamp, which still turns a page
            ' of height 0 into a valid 1-row bitmap.
            Dim bmpBackground As Bitmap = New Bitmap(Math.Max(page.Width, 1), page.Height + 1)

            Dim g As Graphics = Graphics.FromImage(bmpBackground)
            g.FillRectangle(brsBackground, _
                New Rectangle(0, 0, _
                Math.Max(page.Width, 1), Math.Max(page.Height, 1)))
            page.BackgroundImage = bmpBackground
            page.BackgroundImageLayout = ImageLayout.Stretch
            brsBackground.Dispose()
            g.Dispose()
        Next
    End Sub  'PaintControl

    ''' <summary>
    ''' Same steps as the Control overload, for one tab page.
    ''' </summary>
    Public Shared Sub PaintControl(ByRef ctl As TabPage, ByRef StartColor As Color, ByRef EndColor As Color)
        Dim brsBackground As LinearGradientBrush = New LinearGradientBrush( _
            New Point(0, 0), _
            New Point(Math.Max(ctl.Width, 1), Math.Max(ctl.Height, 1)), _
            StartColor, _
            EndColor)
        brsBackground.WrapMode = WrapMode.TileFlipX

        Dim bmpBackground As Bitmap = New Bitmap(Math.Max(ctl.Width, 1), ctl.Height + 1)

        Dim g As Graphics = Graphics.FromImage(bmpBackground)
        g.FillRectangle(brsBackground, _
            New Rectangle(0, 0, _
            Math.Max(ctl.Width, 1), Math.Max(ctl.Height, 1)))
        ctl.BackgroundImage = bmpBackground
        ctl.BackgroundImageLayout = ImageLayout.Stretch
        brsBackground.Dispose()
        g.Dispose()
    End Sub  'PaintControl

    ''' <summary>
    ''' Same steps again, chosen when the argument is declared as a Panel.
    ''' </summary>
    Public Shared Sub PaintControl(ByRef ctl As Panel, ByRef StartColor As Color, ByRef EndColor As Color)
        Dim brsBackground As LinearGradientBrush = New LinearGradientBrush( _
            New Point(0, 0), _
            New Point(Math.Max(ctl.Width, 1), Math.Max(ctl.Height, 1)), _
            StartColor, _
            EndColor)
        brsBackground.WrapMode = WrapMode.TileFlipX

        Dim bmpBackground As Bitmap = New Bitmap(Math.Max(ctl.Width, 1), ctl.Height + 1)

        Dim g As Graphics = Graphics.FromImage(bmpBackground)
        g.FillRectangle(brsBackground, _
            New Rectangle(0, 0, _
            Math.Max(ctl.Width, 1), Math.Max(ctl.Height, 1)))
        ctl.BackgroundImage = bmpBackground
        ctl.BackgroundImageLayout = ImageLayout.Stretch
        brsBackground.Dispose()
        g.Dispose()
    End Sub  'PaintControl

End Class
