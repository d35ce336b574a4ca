' A scrolling strip-chart control built on PictureBox: callers set Value, call RefreshGraph to
' append it as a sample, and then repaint. The Paint handler draws every stored sample as a trace
' anchored to the right edge, 2 px per sample. RefreshGraph also shifts the vertical grid offset
' and lengthens MoveList, so grid lines and the time marker slide left by the same 2 px per
' sample. Clear only raises a flag; the next paint blanks the surface, empties the sample list and
' resets the marker. Errors during painting or sampling are caught and written to ErrorString
' instead of propagating.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
<Serializable()> _
Partial Public Class TheGraph
    Inherits PictureBox
#Region "Private Variable Section"

    ''' <summary>
    ''' Brushes and pens are marked NonSerialized so serialization of the control skips these GDI+
    ''' objects.
    ''' </summary>
    <NonSerialized()> Private _TimeLineTextColor As Brush = New SolidBrush(Color.LightGray)
    Private _TimeLineColor As Color = Color.WhiteSmoke
    <NonSerialized()> Private _TextColor As Brush = New SolidBrush(Color.LightCoral)
    Private _ShowLastUpdatedDate As Boolean
    Private _CommentText As String
    Private _CommentXPos As Integer
    Private _CommentYPos As Integer
    Private _ErrorString As String
    ''' <summary>
    ''' Font shared by the timeline timestamp and the last-updated text.
    ''' </summary>
    Private _font As New Font("Tahoma", 8.0!)
    Private cBackColor As Color = Color.Black
    Private cGridColor As Color = Color.Black
    Private cGraphLineColor As Color = Color.Lime
    Private blnHideTimeLine As Boolean
    Private _Clear As Boolean
    ''' <summary>
    ''' True means Line style and False means Fill; the GraphStyle property maps between this flag
    ''' and GraphStyleEnum.
    ''' </summary>
    Private _GraphStyle As Boolean = True
    <NonSerialized()> Private pen As New Pen(System.Drawing.Color.White)
    ''' <summary>
    ''' Horizontal offset of the vertical grid lines; RefreshGraph steps it 0, 2, ..., 22 and back
    ''' to 0, so the grid appears to scroll left by one 24 px cell every 12 samples.
    ''' </summary>
    Private mover As Integer
    ''' <summary>
    ''' Grid cell size in pixels, used for both rows and columns.
    ''' </summary>
    Private mGrid As Integer = 24
    Private Const intDivision As Integer = 2
    ''' <summary>
    ''' Samples appended by RefreshGraph, oldest first; the list is emptied only by the paint that
    ''' follows Clear.
    ''' </summary>
    Private values As New System.Collections.ArrayList
    ''' <summary>
    ''' One entry per sample since the current time marker started; only its Count is used, and it
    ''' sets how far the marker has moved left.
    ''' </summary>
    Private MoveList As New System.Collections.ArrayList
    Private GraphPoint As Single
    <NonSerialized()> Private YPen As New Pen(cGraphLineColor, 1)
    <NonSerialized()> Private GLPen As New Pen(cGridColor, 1)
    ''' <summary>
    ''' Lower end of the vertical scale; Paint overwrites it with 2 on every pass.
    ''' </summary>
    Private bottomValue As Integer = 1
    ''' <summary>
    ''' Value drawn at the top edge; larger samples give a negative y and fall above the visible
    ''' area.
    ''' </summary>
    Private MaxValue As Integer = 100
    ''' <summary>
    ''' Time captured when the current marker started; it is redrawn unchanged as the marker moves.
    ''' </summary>
    Private mTimeStamp As String = String.Empty
    ''' <summary>
    ''' X of the current time marker; zero or less makes the next paint start a new marker at the
    ''' right edge.
    ''' </summary>
    Private mPosition As Integer
    Private gx As Graphics = CreateGraphics()

#End Region

#Region "Dispose -Properties -Methods - "

    <Category("Appearance"), Browsable(True), Description("Color of timeline date text")> _
    Public Property TimeLineTextColor() As Brush
        Get
            TimeLineTextColor = _TimeLineTextColor
        End Get
        Set(ByVal Value As Brush)
            _TimeLineTextColor = Value
        End Set

    End Property


    <Category("Appearance"), Description("Color of timeline"), Browsable(True)> _
    Public Property TimeLineColor() As Color
        Get
            Return _TimeLineColor
        End Get
        Set(ByVal Value As Color)
            _TimeLineColor = Value
        End Set
    End Property

    '' TextColor
    <Category("Appearance"), Browsable(True), Description("Color of text that is displayed")> _
    Public Property TextColor() As Brush
        Get
            TextColor = _TextColor
        End Get
        Set(ByVal Value As Brush)
            _TextColor = Value
        End Set
    End Property

    <Category("TheGraph"), Description("Show\Hide Last updated date"), DefaultValue(False), Browsable(True)> Public Property ShowLastUpdatedDate() As Boolean
        Get
            Return _ShowLastUpdatedDate
        End Get
        Set(ByVal Value As Boolean)
            _ShowLastUpdatedDate = Value
        End Set
    End Property

    <Category("TheGraph"), Browsable(True), Description("Show or hide timeline"), DefaultValue(False)> Public Property HideTimeLine() As Boolean
        Get
            Return blnHideTimeLine
        End Get
        Set(ByVal Value As Boolean)
            blnHideTimeLine = Value
        End Set
    End Property

    <Category("TheGraph"), Browsable(True), Description("GridColor")> Public Property GridColor() As Color
        Get
            Return cGridColor
        End Get
        Set(ByVal Value As Color)
            cGridColor = Value
        End Set
    End Property

    <Category("TheGraph"), Browsable(True), Description("Graph BackColor")> Public Property GraphBackColor() As Color
        Get
            Return cBackColor
        End Get
        Set(ByVal Value As Color)
            cBackColor = Value
        End Set
    End Property

    <Category("TheGraph"), Browsable(True), Description("Graph Line Color")> _
    Public Property GraphLineColor() As Color
        Get
            Return cGraphLineColor
        End Get
        Set(ByVal Value As Color)
            cGraphLineColor = Value
        End Set
    End Property

    <Category("TheGraph"), Browsable(True), DefaultValue(0), Description("Value to display")> _
    Public Property Value() As Single
        Get
            ' Only stores the reading; nothing is plotted until RefreshGraph copies it into values
            ' and the control repaints.
            Return GraphPoint
        End Get
        Set(ByVal Value As Single)
            GraphPoint = Value
        End Set
    End Property


    <Category("TheGraph"), Browsable(True), Description("Style of Graph to display"), DefaultValue(GetType(GraphStyleEnum), "Line")> _
    Public Property GraphStyle() As GraphStyleEnum
        Get
            If _GraphStyle = True Then Return GraphStyleEnum.Line Else Return GraphStyleEnum.Fill
        End Get
        Set(ByVal Value As GraphStyleEnum)
            ' An unchanged style is ignored, and a change does not trigger a repaint by itself.
            If Value = GraphStyle Then Return
            _GraphStyle = (Value = GraphStyleEnum.Line)
        End Set
    End Property

    <Category("TheGraph"), Browsable(True), Description("Comment text written to control"), DefaultValue("Comment")> _
    Public Property Comment() As String
        Get
            Return _CommentText
        End Get
        Set(ByVal Value As String)
            _CommentText = Value
        End Set
    End Property

    <Category("Error Handling"), Browsable(True), Description("Error Handling"), DefaultValue("")> _
    Public Property ErrorString() As String
        Get
            Return _ErrorString
        End Get
        Set(ByVal Value As String)
            _ErrorString = Value
        End Set
    End Property

    <Category("TheGraph"), Browsable(True), Description("Comment x position"), DefaultValue(0)> _
    Public Property CommentXPosition() As Integer
        Get
            Return _CommentXPos
        End Get
        Set(ByVal Value As Integer)
            _CommentXPos = Value
        End Set
    End Property

    <Category("TheGraph"), Browsable(True), Description("Comment y position"), DefaultValue(0)> _
    Public Property CommentYPosition() As Integer
        Get
            Return _CommentYPos
        End Get
        Set(ByVal Value As Integer)
            _CommentYPos = Value
        End Set
    End Property
    ''' <summary>
    ''' Sets up the designer components and then switches on double-buffered user painting.
    ''' </summary>
    Sub New()

        '' Init Components
        InitializeComponent()
        '' Double Buffer our graph
        EnableDoubleBuffering()

    End Sub
    ''clear the panel 
    Public Sub Clear(ByVal ShouldInvalidate As Boolean)
        ' Only flags the reset; the work happens in the next Paint, so with ShouldInvalidate False
        ' the graph keeps its samples until something else repaints the control.
        _Clear = True
        If ShouldInvalidate Then
            Me.Invalidate()
        End If
    End Sub

#End Region

    Private Sub TheGraph_Paint(ByVal sender As Object, _
                                      ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        Try
            If (_Clear) Then
                ' The clearing pass paints only the background and leaves early; setting mPosition
                ' to 0 makes the next paint with the timeline shown also reset MoveList and start
                ' a fresh marker.
                e.Graphics.Clear(Me.BackColor)
                values.Clear()
                mPosition = 0
                _Clear = False
                Exit Sub
            End If

            ' Timestamp for the optional last-updated text, taken at paint time rather than at the
            ' last RefreshGraph.
            Dim strDate = String.Concat("Last Updated:", System.DateTime.Now.ToShortDateString, " ", System.DateTime.Now.ToLongTimeString)

            Dim i As Integer = 0

            e.Graphics.SmoothingMode = SmoothingMode.HighQuality
            e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.SystemDefault
            e.Graphics.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighSpeed

            GLPen.Color = cGridColor
            '' Compare Grid color with the GraphBackground coloiur
            Dim strbackColor As String = Me.BackColor.Name
            ' String.Compare returns 0 for equal names (case ignored), which converts to False, so
            ' the grid is drawn only when the control's BackColor and the grid color have
            ' different names.
            Dim strgridColor As String = GLPen.Color.Name

            ' Horisontale linjer
            If String.Compare(strbackColor, strgridColor, True, Globalization.CultureInfo.InvariantCulture) Then
                '' Draw Horizontal lines
                For i = 1 To CInt(Me.Height / mGrid)
                    ' Rows sit every 24 px starting at y 24; the count is Height/24 rounded by
                    ' CInt, so the last row may fall just below the bottom edge.
                    e.Graphics.DrawLine(GLPen, 0, i * mGrid, Me.Width, i * mGrid)
                Next

                '' Draw vertical lines
                i = 0

                For i = 1 To CInt(Me.Width / mGrid)
                    ' Subtracting mover shifts every column left as samples arrive; for example,
                    ' with mover 10 the first column is at x 14 instead of 24.
                    e.Graphics.DrawLine(GLPen, i * mGrid - mover, 0, i * mGrid - mover, Me.Height)
                Next
            End If

            ' Drawing height leaves a 5 px margin, so MaxValue maps to y 0 and bottomValue maps to
            ' y Height-5.
            Dim hoyde As Integer = Me.Height - 5
            bottomValue = 2


            Dim x2 As Integer = 0
            Dim x1 As Integer = 0
            Dim y1 As Integer = 0
            Dim y2 As Integer = 0

            YPen.Color = cGraphLineColor
            pen.Color = _TimeLineColor


            i = 0
            '' **************************Draw Graph START***********************************
            For i = 1 To values.Count - 1

                ' Each step joins sample i to sample i-1, so nothing is plotted until two samples
                ' exist; the newest sample sits at x Width-2, e.g. with Width 200 and 5 samples,
                ' i=4 joins x 198 to x 196.
                If (_GraphStyle) Then '' LINE

                    YPen.Width = 1

                    ' Each sample sits 2 px left of the next, with the newest at the right edge. Y
                    ' is scaled so MaxValue is at the top: with Height 105 (hoyde 100), MaxValue
                    ' 100 and bottomValue 2, a reading of 51 maps to 100*49/98 = 50.
                    e.Graphics.DrawLine(YPen, _
                                         Me.Width - (2 * (values.Count - i)), _
                                         CInt(((hoyde * (MaxValue - CInt(values(i)))) / (MaxValue - bottomValue))), _
                                         Me.Width - (2 * (values.Count - i + 1)), _
                                         CInt(((hoyde * (MaxValue - CInt(values(i - 1)))) / (MaxValue - bottomValue))))



                ElseIf Not (_GraphStyle) Then


                    YPen.Width = 2

                    ' Fill style draws, for each earlier sample, a short 2 px wide Bezier whose
                    ' start and first control point coincide at that sample and which curves up to
                    ' 4 px right and 10 px above it, giving a hatched look instead of a connected
                    ' line.
                    x1 = Me.Width - (2 * (values.Count - i + 1))
                    y1 = CInt((hoyde * (MaxValue - CInt(values(i - 1)))) / (MaxValue - bottomValue))
                    x2 = Me.Width - (2 * (values.Count - i + 1))
                    y2 = CInt((hoyde * (MaxValue - CInt(values(i - 1))) / (MaxValue - bottomValue)))

                    e.Graphics.DrawBezier(YPen, _
                                         x1, y1, _
                                         x2, y2, _
                                         x1 + 3, y1 - 3, _
                                         x1 + 4, y1 - 10)

                Else
                    YPen.Width = 1
                    e.Graphics.DrawLine(YPen, _
                                         Me.Width - (2 * (values.Count - i)), _
                                         CInt(((hoyde * (MaxValue - CInt(values(i)))) / (MaxValue - bottomValue))), _
                                         Me.Width - (2 * (values.Count - i + 1)), _
                                         CInt(((hoyde * (MaxValue - CInt(values(i - 1)))) / (MaxValue - bottomValue))))
                End If

            Next
            '' *************************** DRAW GRAPH END ********************************

            '' *************************** DRAW TIMELINE  START *****************************
            If (blnHideTimeLine = False) Then

                ' A marker starts when none is active or the old one has reached x 0: MoveList
                ' restarts with one entry, so the line is placed at the right edge and labelled
                ' with the current time.
                If mPosition <= 0 Then
                    MoveList.Clear()
                    MoveList.Add(1)
                    mPosition = Me.Width - (2 * (MoveList.Count - 1))
                    mTimeStamp = System.DateTime.Now.ToLongTimeString()
                    Dim loc As Point = New Point(mPosition, Convert.ToInt32((Me.Height / 2)))
                    ' The label's top-left corner is at the marker line, halfway down the control.
                    TextRenderer.DrawText(e.Graphics, mTimeStamp, _font, loc, Color.Coral)
                    e.Graphics.DrawLine(pen, mPosition, 1, mPosition, Me.Height - 1)
                Else

                    ' Each RefreshGraph adds an entry, so the marker moves 2 px left per sample in
                    ' step with the trace; with Width 200 it reaches x 0 after 100 samples, and
                    ' the following paint starts a new one.
                    mPosition = Me.Width - (2 * (MoveList.Count - 1))
                    Dim loc2 As Point = New Point(mPosition, Convert.ToInt32((Me.Height / 2)))
                    TextRenderer.DrawText(e.Graphics, mTimeStamp, _font, loc2, Color.Coral)
                    e.Graphics.DrawLine(pen, mPosition, 1, mPosition, Me.Height - 1)

                End If

            End If
            '' *************************** DRAW TIMELINE  - END *****************************

            If _ShowLastUpdatedDate Then e.Graphics.DrawString(strDate, _font, _TextColor, 2, 2)

        Catch om As OutOfMemoryException
            '' THrown if memory is low
            _ErrorString = om.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name
        Catch ex As Exception
            '' Exception .....
            _ErrorString = ex.ToString + " " + System.Reflection.MethodBase.GetCurrentMethod().Name
        Finally
            ' Exceptions from drawing are kept in ErrorString with this method's name, so a failed
            ' pass shows whatever was drawn before it; pending drawing is flushed here either way.
            If Not e.Graphics Is Nothing Then
                e.Graphics.Flush()
                e.Dispose()
                e = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Records one sample but does not repaint; the control must be invalidated or refreshed
    ''' afterwards for the sample to appear.
    ''' </summary>
    Public Sub RefreshGraph()

        '' Reset
        Try
            ' mover wraps at mGrid-2 = 22, so offsets run 0 to 22 in steps of 2 and the grid never
            ' shifts by a full cell.
            If (mover >= (mGrid - 2)) Then
                mover = 0
            Else
                mover += 2
            End If

            ' values and MoveList grow together, one entry per call; values keeps the Single
            ' reading, which Paint rounds with CInt when scaling.
            values.Add(GraphPoint)
            MoveList.Add(1)

        Catch ae As ArithmeticException
            _ErrorString = ae.Message + " " + System.Reflection.MethodBase.GetCurrentMethod().Name
        Catch ne As NullReferenceException
            _ErrorString = ne.Message + " " + System.Reflection.MethodBase.GetCurrentMethod().Name
        Catch ex As Exception
            _ErrorString = ex.Message + " " + System.Reflection.MethodBase.GetCurrentMethod().Name
        End Try


    End Sub


    Private Sub EnableDoubleBuffering()
        ' Set the value of the double-buffering style bits to true.
        Me.SetStyle(ControlStyles.DoubleBuffer Or _
                    ControlStyles.UserPaint Or _
                    ControlStyles.AllPaintingInWmPaint Or _
                    ControlStyles.ResizeRedraw, True)
        ' ResizeRedraw is needed because every x position is measured from the current Width, so a
        ' resize must repaint the whole trace.
        Me.UpdateStyles()
    End Sub

#Region "Public Enumeration"

    Public Enum GraphStyleEnum

        ''' <summary>
        ''' Line = 0 corresponds to the initial True value of _GraphStyle.
        ''' </summary>
        Line = 0
        Fill = 1

    End Enum

#End Region

End Class
