' TheGraph: samples added with Value and RefreshGraph are painted at the heights the scale gives.
Public Class GraphTests

    ' Raises the control's own Paint on a bitmap, as WM_PAINT would.
    Private Class PaintedGraph
        Inherits Graph.TheGraph
        ''' <summary>
        ''' This calls OnPaint directly with a Graphics on the bitmap, so painting is checked
        ''' without showing the control or running a message loop. The clip rectangle covers the
        ''' whole bitmap.
        ''' </summary>
        Public Function PaintTo(bmp As Bitmap) As Bitmap
            Using g = Graphics.FromImage(bmp)
                OnPaint(New PaintEventArgs(g, New Rectangle(0, 0, bmp.Width, bmp.Height)))
            End Using
            Return bmp
        End Function
    End Class

    Private Shared Function NewGraph() As PaintedGraph
        ' Height 105 gives a plotting height of 100; grid colour = back colour hides the grid.
        Return New PaintedGraph With {.Size = New Size(200, 105), .BackColor = Color.Black, .GridColor = Color.Black,
                                     .GraphLineColor = Color.Lime, .HideTimeLine = True}
    End Function

    ''' <summary>
    ''' Each sample is set on Value and then committed with RefreshGraph, one pair of calls per
    ''' sample. The last argument therefore becomes the newest sample.
    ''' </summary>
    Private Shared Function Add(g As PaintedGraph, ParamArray samples() As Single) As PaintedGraph
        For Each s In samples
            g.Value = s
            g.RefreshGraph()
        Next
        Return g
    End Function

    ''' <summary>
    ''' The test checks that green clearly dominates rather than matching exact Lime, so smoothed
    ''' line pixels still count, while the black background and a red grid never do.
    ''' </summary>
    Private Shared Function IsLine(c As Color) As Boolean
        Return c.G > 128 AndAlso c.R < 100 AndAlso c.B < 100
    End Function

    <Fact>
    Public Sub SamplesArePaintedAtTheirScaledHeightAndClearWipesThem()
        Dim g = NewGraph()
        Add(g, 51, 51)
        Dim bmp = g.PaintTo(New Bitmap(200, 105))
        ' 51 on a 0..100 scale: y = 100 * (100 - 51) / (100 - 2) = 50, between the two newest x.
        Assert.True(IsLine(bmp.GetPixel(197, 50)))
        ' Well above the line, and far left of the two samples, there is nothing in the line
        ' colour.
        Assert.False(IsLine(bmp.GetPixel(197, 20)))
        Assert.False(IsLine(bmp.GetPixel(150, 50)))

        g.Clear(False)
        Using fresh As New Bitmap(200, 105)
            Using gr = Graphics.FromImage(fresh)
                gr.Clear(Color.Black)
            End Using
            ' The graph is painted twice onto a black bitmap, so neither paint may bring back a
            ' cleared sample. Every row of the newest column must stay free of the line colour.
            g.PaintTo(fresh)
            g.PaintTo(fresh)
            For y = 0 To 104
                Assert.False(IsLine(fresh.GetPixel(197, y)))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub NewestSampleIsAtTheRightEdgeAndOlderOnesMoveLeft()
        Dim g = Add(NewGraph(), 100, 100, 2, 2)
        Dim bmp = g.PaintTo(New Bitmap(200, 105))
        ' 2 is the bottom of the scale (y = 100), 100 the top (y = 0); 2 px per sample.
        Assert.True(IsLine(bmp.GetPixel(197, 100)))
        ' The two 100 samples sit two samples (4 px) left of the newest, at x 193 on the top row.
        Assert.True(IsLine(bmp.GetPixel(193, 0)))
    End Sub

    <Fact>
    Public Sub FillStyleDrawsEachSampleAsAShortCurveUpFromItsHeight()
        Dim g = Add(NewGraph(), 51, 51)
        g.GraphStyle = Graph.TheGraph.GraphStyleEnum.Fill
        Dim bmp = g.PaintTo(New Bitmap(200, 105))
        ' This scans every pixel as p = y * 200 + x and keeps the row (p \ 200) of each
        ' line-coloured one.
        Dim rows = Enumerable.Range(0, 200 * 105).Where(Function(p) IsLine(bmp.GetPixel(p Mod 200, p \ 200))).Select(Function(p) p \ 200).ToList()
        ' The sample's height is y = 50; its curve rises at most 10 px from there and never falls.
        Assert.NotEmpty(rows)
        ' The bounds leave about 2 px of slack around the 40 to 50 band that the curve should
        ' cover.
        Assert.InRange(rows.Min(), 38, 50)
        Assert.InRange(rows.Max(), 40, 52)
    End Sub

    <Fact>
    Public Sub LastUpdatedTextIsPaintedInTheTextColourOnlyWhenShown()
        Dim g = NewGraph()
        g.TextColor = Brushes.Red
        Dim red = Function()
                      Dim bmp = g.PaintTo(New Bitmap(200, 105))
                      ' This counts opaque, strongly red pixels. With the text hidden there are
                      ' none, and with it shown there must be at least 20.
                      Return Enumerable.Range(0, 200 * 105).Select(Function(p) bmp.GetPixel(p Mod 200, p \ 200)).Count(Function(c) c.A > 128 AndAlso c.R > 200 AndAlso c.G < 60)
                  End Function
        Assert.Equal(0, red())
        g.ShowLastUpdatedDate = True
        Assert.InRange(red(), 20, 200 * 105)
    End Sub

    <Fact>
    Public Sub DisposingAGraphLeavesTheSharedBrushesUsable()
        NewGraph().Dispose()
        Using bmp As New Bitmap(4, 4), gr = Graphics.FromImage(bmp)
            ' If disposing the graph had disposed these shared system brushes, filling with them
            ' here would throw.
            gr.FillRectangle(Brushes.LightCoral, 0, 0, 4, 4)
            gr.FillRectangle(Brushes.LightGray, 0, 0, 4, 4)
        End Using
    End Sub

    <Fact>
    Public Sub GridIsDrawnOnlyWhenItsColourDiffersFromTheBackColour()
        Dim g = NewGraph()
        g.GridColor = Color.Red
        Dim bmp = g.PaintTo(New Bitmap(200, 105))
        ' The pixel at (5, 24) lies on a grid line, so with a red grid it is exactly red.
        Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(5, 24).ToArgb())
        g.GridColor = Color.Black
        Using plain As New Bitmap(200, 105)
            Using gr = Graphics.FromImage(plain)
                gr.Clear(Color.White)
            End Using
            ' OnPaint does not fill the back colour, so the white underlay stays wherever no grid
            ' line is drawn.
            g.PaintTo(plain)
            Assert.Equal(Color.White.ToArgb(), plain.GetPixel(5, 24).ToArgb())
        End Using
    End Sub
End Class
