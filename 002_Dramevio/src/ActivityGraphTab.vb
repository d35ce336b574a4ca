' Polls a SQL Server on a timer and shows the results as an overall-activity graph plus three CPU,
' memory and I/O bars. tmrGraph ticks every ToolStripNum1 seconds. Tick stops the timer and starts
' mBkWorkerEx, whose DoWork calls GetFinalValue off the UI thread. RunWorkerCompleted plots that
' value, calls SetProgressBarValues to query and fill the bars, then restarts the timer unless
' blnPaused is set. Status text from either thread goes to tbMessage through Invoke and
' DisplayStatus, and failed scans leave zeros rather than stopping the cycle.
#Region " Imports "

Imports System.ComponentModel
Imports System.Threading
Imports System.Data.SqlClient
Imports System.Globalization.CultureInfo
Imports System.reflection
Imports ComponentFactory.Krypton.Toolkit
Imports Graph
#End Region


''' <summary>
''' Hosts one server's activity view inside a TheTabDoc. Only one scan runs at a time, because the
''' timer is stopped before each worker run and restarted only when that run completes.
''' </summary>
Public Class ActivityGraphTab
    Inherits TheTabDoc

#Region " Declarations "

    ''' <summary>
    ''' Holds khgResourceBars' width from when the bars were collapsed, so that expanding can put
    ''' the splitter back where it was.
    ''' </summary>
    Private _widthLeftRight As Integer
    ''' <summary>
    ''' Copy of the tab text taken at the end of the constructor; SetProgressBarValues passes it to
    ''' ExecuteTheDamnQuery.
    ''' </summary>
    Private tabTextTitle As String
    Private sConnectionString As String

    ''' <summary>
    ''' True only while the user has paused the graph. RunWorkerCompleted and
    ''' ToolStripNum1_ValueChanged read it to decide whether to restart the timer.
    ''' </summary>
    Private blnPaused As Boolean
    Private WithEvents lblResourceBarTitle As New Label      'to display message on ResourceBar1

    ''' <summary>
    ''' Last I/O, memory and CPU readings, kept in the range 0 to 100 before they are written to the
    ''' resource bars.
    ''' </summary>
    Private iIO As Long
    Private iMem As Long
    Private iCPU As Long

    ''' <summary>
    ''' Runs GetFinalValue in the background. tmrGraph_Tick starts it only when it is neither busy
    ''' nor being cancelled.
    ''' </summary>
    Private WithEvents mBkWorkerEx As New Dramevio.ISpySQL.Threading.BackgroundWorkerEx ' Background Worker

    ''' <summary>
    ''' Set back to 0 on Load and whenever the worker's result fails to parse.
    ''' </summary>
    Private GraphPoint As Single  'NOTE: USED TO STORE RSLT FROM FUNCTION 'GetFinalValue' in BACKGROUNDWORKER
    Private sServer As String

    ''' <summary>
    ''' Reset on Load, on resume and on graph clear. It is the base for the status-bar time and the
    ''' elapsed-time description.
    ''' </summary>
    Private mStartTime As Date = Date.Now
    Private mFinishTime As Date
    Private mRefreshValue As Integer = 5    ' init and set def value to 5 seconds; only used on init
#End Region

#Region "Procedures Called by Constructor Only"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Constructor used to Initialize this Control and child 
    ''' </summary>
    ''' <remarks> 
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub New(ByVal tag As String, ByVal s As String, ByVal ConnectionStr As String, ByVal RefreshRate As Integer, ByVal FromSavedLayout As Boolean)
        MyBase.new()
        InitializeComponent()

        ' A Nothing or empty server name is logged and reported to the user, and then the tab is
        ' closed.
        If s Is Nothing OrElse s.Length = 0 Then
            mxErrorHandler.WriteToErrorLog("Overall Workload Error)Input param is null, srv= " & s)
            MessageBox.Show("Server is null. Input param is null, please send the ErrorLog.txt located in the install folder of this app to; support@vendor.example", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, GetMessageBoxOptions)
            Me.Close()
        End If
        '-passing the sqlcon
        sConnectionString = FixAppConnectionName(ConnectionStr)
        TheConnectionStr = sConnectionString
        ServerName = s

        'place this window within the target window
        Me.Location = New Point(0, 0)
        ' User painting, painting only in WM_PAINT and double buffering together cut flicker when
        ' the graph redraws on every scan.
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.DoubleBuffer, True)

        ' The cast expects the shared ToolStripManager renderer to be a
        ' ToolStripProfessionalRenderer. Any tool strip using ManagerRenderMode, as ToolStrip1
        ' does below, loses rounded edges.
        CType(ToolStripManager.Renderer, ToolStripProfessionalRenderer).RoundedEdges = False

        ' The range is set before the value, and MinValue comes from OverrideRefreshVal instead
        ' of the designer's 3.
        ToolStripNum1.MinValue = OverrideRefreshVal
        ' The refresh rate is in seconds, so the longest gap between scans is two minutes.
        ToolStripNum1.MaxValue = 120

        ' A new tab takes the stored "AM" refresh rate; a tab restored from a saved layout takes
        ' the rate it was saved with.
        If Not FromSavedLayout Then
            ToolStripNum1.Value = GetRefreshRate("AM")
        Else
            ToolStripNum1.Value = RefreshRate
        End If
        ToolStripNum1.Width = 50

        ' The value is in seconds and the interval is in milliseconds, e.g. 5 becomes 5000.
        tmrGraph.Interval = ToolStripNum1.Value * 1000

        ToolStripNum1.AutoToolTip = True
        ToolStrip1.RenderMode = ToolStripRenderMode.ManagerRenderMode

        ' Cancellation support lets the Closing handler stop the worker.
        mBkWorkerEx.WorkerReportsProgress = True
        mBkWorkerEx.WorkerSupportsCancellation = True
        mBkWorkerEx.DelayAfterReportProgressMillisec = 100

        Me.Tag = tag
        Me.Controls.Add(SplitContainer1)

        SplitContainer1.Dock = DockStyle.Fill

        ' Styles bsRbar as a left arrow; clicking it runs OnLeftRight to collapse or expand the
        ' bars panel.
        bsRbar.Style = PaletteButtonStyle.BreadCrumb
        bsRbar.Type = PaletteButtonSpecStyle.ArrowLeft

        SplitContainer1.Panel1.Controls.Add(khgResourceBars)
        khgResourceBars.Dock = DockStyle.Fill

        'Hook controls
        khgResourceBars.Panel.Controls.Add(ResourceBars1)
        khgResourceBars.Panel.BackColor = Color.Black
        khgResourceBars.ValuesPrimary.Image = Nothing
        khgResourceBars.ValuesPrimary.Heading = "Resource Distribution"
        khgResourceBars.HeaderStylePrimary = HeaderStyle.Secondary
        khgResourceBars.ValuesSecondary.Heading = "Distributed percentages of CPU, I\O, Memory combined"

        'Add and hook the button spec 
        khgResourceBars.ButtonSpecs.Add(bsRbar)

        ' Anchoring on all four sides, with the starting size equal to the panel, keeps the bars
        ' stretched to the panel as it resizes.
        ResourceBars1.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

        ResourceBars1.Left = 0
        ResourceBars1.Top = 0
        ResourceBars1.Width = khgResourceBars.Panel.Width
        ResourceBars1.Height = khgResourceBars.Panel.Height

        SplitContainer1.Panel2.Controls.Add(khgGraph)
        khgGraph.Dock = DockStyle.Fill
        'Hook controls
        khgGraph.Panel.BackColor = Color.Black
        khgGraph.ValuesPrimary.Image = Nothing
        ' Placeholder until the first completed scan writes "Overall Activity: n%".
        khgGraph.ValuesPrimary.Heading = "Overall Activity 0%"
        khgGraph.ValuesSecondary.Heading = "Description: Value that represents the general workload of the SQL Server"

        khgGraph.Panel.Controls.Add(GraphWorkload)
        GraphWorkload.Dock = DockStyle.Fill

        'Add and hook the button spec 
        khgGraph.ButtonSpecs.Add(bsGraph)
        khgGraph.HeaderStylePrimary = HeaderStyle.Secondary

        'Add the toolstrip docked at the top
        Me.Controls.Add(ToolStrip1)
        ToolStrip1.Dock = DockStyle.Top

        ' For server "SRV1" the tab text becomes "SRV1\Activity Monitors"; tabTextTitle keeps this
        ' value.
        Me.TabText = s + "\Activity Monitors"
        tabTextTitle = Me.TabText

    End Sub

    ''' <summary>
    ''' Toggles the bars panel between collapsed and expanded, using FixedPanel.None to mean
    ''' expanded. Collapsing records the current width, pins Panel1 at 25 pixels, moves the header
    ''' to the right side and the button to the near edge. Expanding frees the splitter and restores
    ''' the recorded width, e.g. 200 pixels back to 200.
    ''' </summary>
    Private Sub OnLeftRight(ByVal sender As Object, ByVal e As EventArgs) Handles bsRbar.Click
        SplitContainer1.SuspendLayout()

        If SplitContainer1.FixedPanel = FixedPanel.None Then
            SplitContainer1.FixedPanel = FixedPanel.Panel1
            SplitContainer1.IsSplitterFixed = True
            _widthLeftRight = khgResourceBars.Width
            Dim size As Integer = 25
            SplitContainer1.Panel1MinSize = size
            SplitContainer1.SplitterDistance = size
            khgResourceBars.HeaderPositionPrimary = VisualOrientation.Right
            ' ButtonSpecs(0) is bsRbar, the only spec this constructor adds to khgResourceBars.
            khgResourceBars.ButtonSpecs(0).Edge = PaletteRelativeEdgeAlign.Near
        Else
            SplitContainer1.FixedPanel = FixedPanel.None
            SplitContainer1.IsSplitterFixed = False
            SplitContainer1.Panel1MinSize = 10
            SplitContainer1.SplitterDistance = _widthLeftRight
            khgResourceBars.HeaderPositionPrimary = VisualOrientation.Top
            khgResourceBars.ButtonSpecs(0).Edge = PaletteRelativeEdgeAlign.Far
        End If
        SplitContainer1.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Hides the base parameterless Dispose with the standard pattern: dispose managed resources,
    ''' then skip finalization.
    ''' </summary>
    Protected Overloads Sub Dispose()
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Loaded Event and Controls"
    Friend WithEvents StatusStrip1 As New System.Windows.Forms.StatusStrip
    Friend WithEvents lblStatusBar As New System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripSeparator1 As New System.Windows.Forms.ToolStripSeparator
    Friend WithEvents GraphWorkload As New Graph.TheGraph
    Friend WithEvents ResourceBars1 As New ResourceBars
    Friend WithEvents Panel2 As New System.Windows.Forms.Panel
    Friend WithEvents Label1 As New System.Windows.Forms.Label
    Friend WithEvents ToolStripSeparator2 As New System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ClearToolStripMenuItem As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents khgGraph As New ComponentFactory.Krypton.Toolkit.KryptonHeaderGroup
    Friend WithEvents khgResourceBars As New ComponentFactory.Krypton.Toolkit.KryptonHeaderGroup
    Friend WithEvents bsRbar As New ComponentFactory.Krypton.Toolkit.ButtonSpecHeaderGroup
    Friend WithEvents bsGraph As New ComponentFactory.Krypton.Toolkit.ButtonSpecHeaderGroup

    'This method is supposed to run very fast, as it is on the main UI thread
    Private Sub ActivityGraphTab_Closing(ByVal sender As Object, ByVal e As TD.SandDock.DockControlClosingEventArgs) Handles Me.Closing

        'send cancel request to bkWorker
        On Error Resume Next
        If mBkWorkerEx IsNot Nothing And Not mBkWorkerEx.CancellationPending Then
            mBkWorkerEx.CancelAsync()
        End If

    End Sub

    ''' <summary>
    ''' Starts the polling cycle; the first tick comes one full interval after Load. mStartTime is
    ''' reset here so elapsed time counts from when the tab appears.
    ''' </summary>
    Private Sub ActivityGraphTab_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        lblStatusBar.Text = "Starting ..."
        lblResourceBarTitle.Text = "Resource Distribution"
        lblResourceBarTitle.ForeColor = Color.DodgerBlue
        lblResourceBarTitle.BackColor = Color.Transparent
        lblResourceBarTitle.Location = New Point(0, 0)
        lblResourceBarTitle.Dock = DockStyle.Top
        Me.Text = "Activity: " & ServerName & "\" & DateTime.Now.ToString(System.Globalization.CultureInfo.InvariantCulture)
        mStartTime = Date.Now
        ToolTip1.ToolTipTitle = "Filter Help"
        ToolTip1.ToolTipIcon = ToolTipIcon
        ToolTip1.UseAnimation = True
        ToolTip1.UseFading = True
        ToolTip1.BackColor = ToolTipBackColor
        ToolTip1.ForeColor = ToolTipForeColor

        GraphWorkload.ContextMenuStrip = mContextMnu
        GraphPoint = 0
        ' Recomputed here so any change to ToolStripNum1 after construction is used.
        tmrGraph.Interval = ToolStripNum1.Value * 1000
        tmrGraph.Enabled = True
        tbMessage.Text = "Welcome!"

        RefreshRate = ToolStripNum1.Value

    End Sub

    ''' <summary>
    ''' Switches between paused and running, with the button icon and tooltip showing the action the
    ''' next click will take.
    ''' </summary>
    Private Sub tbPause_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tbPause.Click
        If Not blnPaused Then
            tmrGraph.Enabled = False
            ' blnPaused keeps the pause state, so that neither a refresh-rate change nor a scan
            ' that completes restarts a paused graph.
            blnPaused = Not tmrGraph.Enabled

            ' The icon is loaded from the images folder under sAppPath on each click. FromFile
            ' throws if the file is missing.
            tbPause.Image = System.Drawing.Image.FromFile(sAppPath & "/images/servicerunning.ico")
            tbPause.ToolTipText = "Start"
            tbMessage.Text = "Paused"

        ElseIf blnPaused Then

            ' The worker is recreated only if it has been set to Nothing, with progress and
            ' cancellation enabled as in the constructor.
            If mBkWorkerEx Is Nothing Then
                mBkWorkerEx = New ISpySQL.Threading.BackgroundWorkerEx
                mBkWorkerEx.WorkerReportsProgress = True
                mBkWorkerEx.WorkerSupportsCancellation = True
            End If
            tmrGraph.Enabled = True
            blnPaused = Not tmrGraph.Enabled
            tmrGraph.Start()

            tbPause.Image = System.Drawing.Image.FromFile(sAppPath & "/images/servicepaused.ico")
            tbPause.ToolTipText = "Pause"
            tbMessage.Text = "Please Wait..."

            'RESET START TIME BECAUSE USER STARTED UP THE ENGINE
            'TO SHOW A PROPER STARTTIME ELAPSED VALUE
            mStartTime = Date.Now

        End If
    End Sub

    ''' <summary>
    ''' Copies the current graph image with CopyImage.
    ''' </summary>
    Private Sub tbCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tbCopy.Click
        CopyImage(GraphWorkload)
    End Sub

    ''' <summary>
    ''' Applies the chosen colour only when the dialog returns OK. The dialog is disposed either
    ''' way, and Refresh repaints the tab. The grid and line colour handlers below follow the same
    ''' steps.
    ''' </summary>
    Private Sub muBackColor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles muBackColor.Click
        Dim ColorDialog1 As New ColorDialog
        ColorDialog1.AllowFullOpen = True
        ColorDialog1.AnyColor = True
        ColorDialog1.FullOpen = True
        If ColorDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            GraphWorkload.BackColor = ColorDialog1.Color

        End If
        ColorDialog1.Dispose()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Same flow as muBackColor_Click, but it sets the graph's grid colour.
    ''' </summary>
    Private Sub muGridColor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles muGridColor.Click
        Dim ColorDialog1 As New ColorDialog
        ColorDialog1.AllowFullOpen = True
        ColorDialog1.AnyColor = True
        ColorDialog1.FullOpen = True
        If ColorDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            GraphWorkload.GridColor = ColorDialog1.Color

        End If
        ColorDialog1.Dispose()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Same flow as muBackColor_Click, but it sets the plotted line's colour.
    ''' </summary>
    Private Sub muLineColor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles muLineColor.Click
        Dim ColorDialog1 As New ColorDialog
        ColorDialog1.AllowFullOpen = True
        ColorDialog1.AnyColor = True
        ColorDialog1.FullOpen = True
        If ColorDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            GraphWorkload.GraphLineColor = ColorDialog1.Color
        End If
        ColorDialog1.Dispose()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' The timeline is hidden while the menu item is checked.
    ''' </summary>
    Private Sub mnHideTimeLine_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnHideTimeLine.Click
        GraphWorkload.HideTimeLine = mnHideTimeLine.Checked
    End Sub

    ''' <summary>
    ''' The default button is No, so pressing Enter keeps the graph. On Yes, the start time is reset
    ''' as well, so elapsed time restarts with the cleared graph.
    ''' </summary>
    Private Sub tbClear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tbClear.Click

        'CLEAR THE GRAPH BUT DONT RESET Y VARIABLE
        Dim DlgResults As DialogResult = MessageBox.Show("Reset Graph?", "Warning", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, GetMessageBoxOptions)
        If DlgResults = DialogResult.Yes Then
            GraphWorkload.Clear(True)
            mStartTime = Date.Now
        End If
    End Sub

#End Region

#Region " Custom Procedures "

    ''' <summary>
    ''' Sets the same styles as the constructor plus ResizeRedraw, and UpdateStyles applies them to
    ''' the control at once.
    ''' </summary>
    Private Sub EnableDoubleBuffering()
        ' Set the value of the double-buffering style bits to true.
        Me.SetStyle(ControlStyles.DoubleBuffer Or _
        ControlStyles.UserPaint Or _
        ControlStyles.AllPaintingInWmPaint Or _
        ControlStyles.ResizeRedraw, True)

        Me.UpdateStyles()
    End Sub

    ''' <summary>
    ''' Subtracts mEnd from start and formats the seconds with Duration(…, 2). A negative difference
    ''' is set to zero before formatting.
    ''' </summary>
    Private Shared Function Datex(ByVal start As Date, ByVal mEnd As Date) As String
        Dim ts As TimeSpan = start.Subtract(mEnd)
        Dim timer As Double
        timer = ts.TotalSeconds

        If timer < 0 Then timer = 0
        Return Duration(timer, 2)
    End Function

    ''' <summary>
    ''' Runs on the worker thread through DoWork, so every status update is marshalled with Invoke.
    ''' Each failure path yields 0, so the graph plots a zero point rather than stopping.
    ''' </summary>
    Private Function GetFinalValue() As Integer
        Try
            If mBkWorkerEx.CancellationPending Then Return 0

            'DISPLAY REQUEST OF DATA
            If mBkWorkerEx IsNot Nothing Then
                Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "Requesting Data...")
            End If

            ' The result comes from GlobalGetFinalValue, using this tab's connection string, its
            ' Guid text, sSPIDQueryText and its tab text.
            Return GlobalGetFinalValue(sConnectionString, Guid.ToString(), sSPIDQueryText, TabText)


        Catch sqlEx As SqlException
            GlobalSqlException = sqlEx
            ' Error number 0 shows no message; that branch falls through to the function's
            ' implicit return of 0.
            Select Case sqlEx.Number
                Case 0	 '= Login Timed Out
                Case Else
                    If GlobalSqlException IsNot Nothing Then
                        SetSQLMessage()
                        'CLEAR OUT ERROR OBJECT
                        GlobalSqlException = Nothing
                    End If
                    Return 0
            End Select
        Catch topx As InvalidOperationException
            ' Timeout messages get a fixed status line. Other messages are cut to 50 characters
            ' plus "...", e.g. an 80-character message shows its first 50.
            If topx.Message Like "*Timeout* expired*" Then
                If mBkWorkerEx IsNot Nothing Then
                    Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "Connection Timeout. Waiting on Response...")
                End If
            Else
                If mBkWorkerEx IsNot Nothing Then
                    Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), Mid(topx.Message, 1, 50) & "...")
                End If
            End If
            Return 0
        Catch ex As Exception
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' The timer is stopped before the worker starts, so ticks cannot pile up during a slow query.
    ''' If the worker is still busy, its completion handler restarts the timer.
    ''' </summary>
    Private Sub tmrGraph_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrGraph.Tick

        lblStatusBar.Text = " (Time: " + Datex(mStartTime, Date.Now()) + ")"

        tmrGraph.Stop()

        If Not mBkWorkerEx.IsBusy And Not mBkWorkerEx.CancellationPending Then
            mBkWorkerEx.RunWorkerAsync()
        End If

    End Sub

    ''' <summary>
    ''' Called from RunWorkerCompleted's Finally, so it runs on the UI thread, and its Invoke calls
    ''' run directly. It reads CPU, memory and I/O from the first three columns; with several rows
    ''' the last row wins.
    ''' </summary>
    Private Sub SetProgressBarValues()
        Dim ds As New DataSet
        Dim dr As DataRow
        Try

            Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "Requesting Data...")

            ds = ExecuteTheDamnQuery("gauge", sResourceBarScript, sConnectionString, ds, tabTextTitle, Guid.ToString)

            ' An error left in GlobalSqlException is shown, cleared and ends the update; the bars
            ' keep their current values.
            If GlobalSqlException IsNot Nothing Then

                'CLEAR OUT ERROR OBJ
                SetSQLMessage()
                GlobalSqlException = Nothing
                Return
            End If

            ' With no table or no rows, only the stored values are zeroed; the method returns
            ' before the bars are assigned.
            If ds Is Nothing OrElse ds.Tables Is Nothing OrElse ds.Tables.Count <= 0 OrElse ds.Tables(0).Rows.Count <= 0 Then
                iCPU = 0
                iMem = 0
                iIO = 0
                Return
            End If

            For Each dr In ds.Tables(0).Rows
                ' Nulls and negative values become 0, and values above 100 are capped below. E.g.
                ' a row of (120, -5, 40) gives CPU 100, memory 0 and I/O 40.
                If IsDBNull(dr(0)) OrElse CInt(dr(0)) < 0 Then
                    iCPU = 0
                Else
                    iCPU = dr(0)
                End If
                If IsDBNull(dr(1)) OrElse CInt(dr(1)) < 0 Then
                    iMem = 0
                Else
                    iMem = dr(1)
                End If
                If IsDBNull(dr(2)) OrElse CInt(dr(2)) < 0 Then
                    iIO = 0
                Else
                    iIO = dr(2)
                End If
            Next

            If CInt(iCPU) > 100 Then iCPU = 100
            If CInt(iMem) > 100 Then iMem = 100
            If CInt(iIO) > 100 Then iIO = 100

            ResourceBars1.spbCPU.Value = iCPU
            ResourceBars1.spbIO.Value = iIO
            ResourceBars1.spbMem.Value = iMem
            Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "Last Scan Complete")

        Catch topx As InvalidOperationException
            If topx.Message Like "*Timeout* expired*" Then
                Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "Connection Timeout. Waiting on Response...")
            Else
                Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), Mid(topx.Message, 1, 50) & "...")
            End If
            ResourceBars1.spbCPU.Value = 0
            ResourceBars1.spbIO.Value = 0
            ResourceBars1.spbMem.Value = 0
        Catch ex As InvalidCastException

        Catch ex As NullReferenceException

        Catch ex As System.OverflowException
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)

        Catch ex As System.DivideByZeroException
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)

        Catch sqlEx As SqlException
            ' Number 0 is ignored. Any other SQL error is stored for SetSQLMessage, shown, and the
            ' bars are zeroed.
            Select Case sqlEx.Number
                Case 0	 '= Login Timed Out

                Case Else

                    GlobalSqlException = sqlEx
                    SetSQLMessage()
                    ResourceBars1.spbCPU.Value = 0
                    ResourceBars1.spbIO.Value = 0
                    ResourceBars1.spbMem.Value = 0
            End Select

        Finally
            ' The dataset is disposed on every path, including the early returns.
            If ds IsNot Nothing Then
                ds.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The Integer from GetFinalValue is boxed into e.Result for RunWorkerCompleted to plot.
    ''' </summary>
    Private Sub mBkWorkerEx_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles mBkWorkerEx.DoWork
        'POINT TO A SEPARATE THREAD TO EXECUTE IN BACKGROUND
        e.Result = GetFinalValue()
    End Sub

    ''' <summary>
    ''' Plots one scan's result, then refreshes the bars and starts the next cycle. Cancellation
    ''' shows "Operation Stopped", a worker error is logged, and a usable result updates the graph
    ''' and its heading.
    ''' </summary>
    Private Sub mBkWorkerEx_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles mBkWorkerEx.RunWorkerCompleted
        Try
            If e.Cancelled Then
                Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "Operation Stopped")
            ElseIf e.Error IsNot Nothing Then
                mxErrorHandler.ErrHandler(e.Error, System.Reflection.MethodBase.GetCurrentMethod.Name)
            ElseIf e.Result IsNot Nothing Then
                ' Only TryParse's success flag is used. The value plotted comes from casting
                ' e.Result itself.
                Dim pResult As Boolean = Int32.TryParse(e.Result.ToString(), 0)

                If pResult Then
                    ' E.g. a result of 37 plots 37 and sets the heading to "Overall Activity:
                    ' 37%".
                    GraphPoint = CType(e.Result, Integer)
                    GraphWorkload.Value = GraphPoint
                    khgGraph.ValuesPrimary.Heading = "Overall Activity: " & GraphPoint.ToString() & "%"
                    GraphWorkload.RefreshGraph()
                    GraphWorkload.Invalidate()
                Else
                    mxErrorHandler.WriteToErrorLog(e.Error.ToString() & vbCrLf & System.Reflection.MethodBase.GetCurrentMethod.Name & vbCrLf & "Activity Monitors")
                    GraphPoint = 0
                    GraphWorkload.Value = GraphPoint
                    GraphWorkload.RefreshGraph()
                    GraphWorkload.Invalidate()
                End If

            End If
        Catch icast As InvalidCastException
            mxErrorHandler.ErrHandler(icast, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Catch te As System.Reflection.TargetInvocationException
            mxErrorHandler.ErrHandler(te, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Catch tAbort As System.Threading.ThreadAbortException
            ' ResetAbort cancels the pending abort so the Finally block and timer restart still
            ' run.
            System.Threading.Thread.ResetAbort()
        Catch ex As Exception
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Finally
            'DOUBLE LAYER CONTROL
            'continue here if error
            mFinishTime = DateTime.Now
            ' Shows the time from the last start, reset, or clear up to this scan's finish.
            khgGraph.ValuesPrimary.Description = ElapsedTime(mFinishTime, mStartTime)
            SetProgressBarValues()
            ForceGarbageCollection()
            ' Restarting in Finally means every outcome schedules the next tick unless the graph
            ' is paused: a cancel, an error or a bad result. Elapsed time, resource bars and
            ' garbage collection all run first, so their cost adds to the gap before the next scan.
            If Not blnPaused Then tmrGraph.Start()
        End Try
    End Sub

    ''' <summary>
    ''' Lets the worker thread hand status text to the UI thread through Invoke.
    ''' </summary>
    Private Delegate Sub DisplayStatusDelegate(ByVal Text As String)

    Private Sub DisplayStatus(ByVal Text As String)
        tbMessage.Text = Text
    End Sub

    ''' <summary>
    ''' A right click opens the context menu at the click point relative to the graph; any click
    ''' repaints the tab.
    ''' </summary>
    Private Sub GraphWorkload_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            mContextMnu.Show(GraphWorkload, New Point(e.X, e.Y))
        End If
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Keeps RefreshRate in step while the user types in the number box.
    ''' </summary>
    Private Sub ToolStripNum1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripNum1.TextChanged
        RefreshRate = ToolStripNum1.Value
    End Sub

    'sets interval
    Private Sub ToolStripNum1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripNum1.ValueChanged
        tmrGraph.Enabled = False
        tmrGraph.Interval = ToolStripNum1.Value * 1000
        If Not blnPaused Then tmrGraph.Enabled = True
        RefreshRate = ToolStripNum1.Value
    End Sub

    ''' <summary>
    ''' Turns GlobalSqlException into text with GetSQLError and posts a short form to the status
    ''' box. A timeout message gets fixed wording; any other message up to 50 characters is shown as
    ''' is. A longer one is cut to 50 plus "...". It returns the full text, or "SQL Error" when
    ''' there is none.
    ''' </summary>
    Private Function SetSQLMessage() As String
        Dim pStr As String = mxErrorHandler.GetSQLError(GlobalSqlException)

        ' Without a worker, the text is returned without posting any status.
        If mBkWorkerEx Is Nothing Then Return pStr
        If pStr Is Nothing OrElse pStr.Length = 0 Then
            Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "SQL Error...")
            Return "SQL Error"
        End If
        Dim len As Integer = pStr.Length()
        If len = 0 Then
            Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "SQL Error...")
        ElseIf len >= 1 AndAlso len <= 50 Then
            If pStr Like "*Timeout* expired*" Then
                Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "Connection Timeout. Waiting on Response...")
            Else
                Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), pStr)
            End If
        ElseIf len > 50 Then
            If pStr Like "*Timeout* expired*" Then
                Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "Connection Timeout. Waiting on Response...")
            Else
                Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), Mid(pStr, 1, 50) & "...")
            End If
        End If
        Return pStr
    End Function

    ''' <summary>
    ''' Shows the help page from the includes folder under the application directory as a modal
    ''' dialog and disposes it on close.
    ''' </summary>
    Private Sub tbInfo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tbInfo.Click

        Dim info As New frmInfo(My.Application.Info.DirectoryPath & "\includes\ActivityMonitorInfo.html")
        info.ShowDialog()
        info.Dispose()

    End Sub


#End Region


End Class
