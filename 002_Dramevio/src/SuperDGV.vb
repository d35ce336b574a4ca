''' <summary>
''' DataGridView that shows its Text as a caption in the empty space below the rows.
''' </summary>
Public Class SuperDGV
    Inherits DataGridView

    Public Sub New()
        SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        MyBase.OnTextChanged(e)
        ' OnPaint draws the text, so a new Text needs a repaint.
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        If String.IsNullOrEmpty(Text) Then Return
        ' The caption's bottom edge sits 2 pixels above the client bottom, or above the horizontal
        ' scroll bar when it shows.
        Dim bottom As Integer = ClientSize.Height - If(HorizontalScrollBar.Visible, HorizontalScrollBar.Height, 0) - 2
        Dim used As Integer = If(ColumnHeadersVisible, ColumnHeadersHeight, 0)
        Dim last As Integer = Rows.GetLastRow(DataGridViewElementStates.Displayed)
        ' The used space ends at the last displayed row, or at the column headers when no row is
        ' displayed.
        If last >= 0 Then used = GetRowDisplayRectangle(last, False).Bottom
        Dim top As Integer = bottom - Font.Height
        ' The caption is skipped when it would overlap the rows, for example when rows fill the
        ' grid.
        If top < used Then Return
        TextRenderer.DrawText(e.Graphics, Text, Font, New Point(2, top), ForeColor)
    End Sub
End Class
