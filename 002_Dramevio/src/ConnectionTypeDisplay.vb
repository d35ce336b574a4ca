''' <summary>
''' Counts and legend of the connection bubble graph: a dot in each bubble colour with its count
''' (blue awaiting command, green executing, red blocked, yellow wait time above zero).
''' </summary>
Public Class ConnectionTypeDisplay
    Inherits Control

    Private ReadOnly counts(3) As Integer
    Private Shared ReadOnly names() As String = {"Awaiting command", "Executing", "Blocked", "Wait time > 0"}
    Private Shared ReadOnly colors() As Color = {Color.RoyalBlue, Color.LimeGreen, Color.Red, Color.Yellow}

    Public Sub New()
        DoubleBuffered = True
        SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

    Public Property Waiting As Integer
        Get
            Return counts(0)
        End Get
        Set(ByVal value As Integer)
            SetCount(0, value)
        End Set
    End Property

    Public Property Executing As Integer
        Get
            Return counts(1)
        End Get
        Set(ByVal value As Integer)
            SetCount(1, value)
        End Set
    End Property

    Public Property Blocked As Integer
        Get
            Return counts(2)
        End Get
        Set(ByVal value As Integer)
            SetCount(2, value)
        End Set
    End Property

    Public Property WaitOverZero As Integer
        Get
            Return counts(3)
        End Get
        Set(ByVal value As Integer)
            SetCount(3, value)
        End Set
    End Property

    Private Sub SetCount(ByVal i As Integer, ByVal value As Integer)
        counts(i) = value
        Invalidate()
    End Sub

    ''' <summary>Items run left to right and wrap to a new line when the width is used up.</summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Dim fh As Integer = Font.Height, x As Integer = 4, y As Integer = 4
        For i As Integer = 0 To 3
            Dim txt As String = names(i) & ": " & counts(i)
            Dim itemW As Integer = fh + 4 + TextRenderer.MeasureText(txt, Font).Width + 12
            If x > 4 AndAlso x + itemW > ClientSize.Width Then x = 4 : y += fh + 4
            Using b As New SolidBrush(colors(i))
                e.Graphics.FillEllipse(b, x, y, fh - 1, fh - 1)
            End Using
            e.Graphics.DrawEllipse(Pens.Gray, x, y, fh - 1, fh - 1)
            TextRenderer.DrawText(e.Graphics, txt, Font, New Point(x + fh + 4, y), ForeColor)
            x += itemW
        Next
    End Sub
End Class
