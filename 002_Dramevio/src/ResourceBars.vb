''' <summary>
''' The Activity Monitors tab's resource distribution: three vertical bars, CPU, Memory and IO,
''' each showing a share of 0..100.
''' </summary>
Public Class ResourceBars
    Inherits UserControl

    ''' <summary>One bar; setting Value (clipped to 0..100) repaints the control.</summary>
    Public Class Bar
        ''' <summary>
        ''' Invalidated on every Value set, so one changed bar repaints the whole control.
        ''' </summary>
        Private ReadOnly owner As Control
        Private _value As Integer
        Friend ReadOnly Caption As String
        Friend ReadOnly BarColor As Color

        Friend Sub New(ByVal owner As Control, ByVal caption As String, ByVal barColor As Color)
            Me.owner = owner
            Me.Caption = caption
            Me.BarColor = barColor
        End Sub

        Public Property Value As Integer
            Get
                Return _value
            End Get
            Set(ByVal v As Integer)
                ' Clipped to the range. For example, 130 is stored as 100 and -5 as 0.
                _value = Math.Max(0, Math.Min(100, v))
                owner.Invalidate()
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Public fields, so callers set spbCPU.Value and the like directly. Each bar repaints this
    ''' control.
    ''' </summary>
    Public ReadOnly spbCPU As New Bar(Me, "CPU", Color.LimeGreen)
    Public ReadOnly spbMem As New Bar(Me, "Memory", Color.DodgerBlue)
    Public ReadOnly spbIO As New Bar(Me, "IO", Color.Orange)

    Public Sub New()
        BackColor = Color.Black
        ForeColor = Color.White
        ' Double buffering and ResizeRedraw make a resize repaint the whole control without
        ' flicker.
        DoubleBuffered = True
        SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim bars() As Bar = {spbCPU, spbMem, spbIO}
        ' Each bar gets a third of the width. The percent text sits above top and the caption
        ' below bottom, each in a band one font height plus 6 pixels.
        Dim fh As Integer = Font.Height, w As Integer = ClientSize.Width \ 3
        Dim top As Integer = fh + 6, bottom As Integer = ClientSize.Height - fh - 6
        ' Nothing is drawn when the height is at most two font heights plus 12, or when a third of
        ' the width is under 6 pixels.
        If bottom <= top OrElse w < 6 Then Return
        Dim text As New SolidBrush(ForeColor), center As New StringFormat With {.Alignment = StringAlignment.Center}
        For i As Integer = 0 To 2
            ' The bar is inset by a sixth of its third on each side. For example, w = 90 gives an
            ' offset of 15 and a width of 60.
            Dim x As Integer = i * w + w \ 6, bw As Integer = w - w \ 3
            ' Integer-scaled. For example, a 150-pixel track at 37% gives 150 * 37 \ 100 = 55
            ' pixels, filled upward from bottom.
            Dim h As Integer = (bottom - top) * bars(i).Value \ 100
            Using track As New SolidBrush(Color.FromArgb(40, 40, 40)), fill As New SolidBrush(bars(i).BarColor)
                e.Graphics.FillRectangle(track, x, top, bw, bottom - top)
                e.Graphics.FillRectangle(fill, x, bottom - h, bw, h)
            End Using
            ' Centred on the bar and not clipped, so "Memory" may run past its third.
            e.Graphics.DrawString(bars(i).Value & "%", Font, text, i * w + w / 2.0F, 3, center)
            e.Graphics.DrawString(bars(i).Caption, Font, text, i * w + w / 2.0F, bottom + 3, center)
        Next
        text.Dispose()
        center.Dispose()
    End Sub
End Class
