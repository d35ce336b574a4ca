' Polls a database on a timer and shows its connection states as coloured bubbles. Timer1_Tick
' stops the timer and starts mBkWorkerEx. The worker thread runs RunBlueBalls, which executes
' sBubbleScript and returns the first result table. On the UI thread,
' mBkWorkerEx_RunWorkerCompleted reads four counts from that table's first row, rebuilds table
' with one randomly placed row per bubble, updates ConnTypeDisplayCntl and restarts Timer1 unless
' blnPaused is set. BubbleGraph_Paint then draws every row of table; table, the counts and
' blnPaused are the state these handlers share.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.ComponentModel
Imports ComponentFactory.Krypton.Toolkit
Imports Dramevio.ISpySQL.Threading
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Reflection

Partial Public Class BubbleTab
    Inherits TheTabDoc

#Region " Class Level Declarations "

    Private mRefreshValue As Integer
    Private tabTextTitle As String
    Private WithEvents ConnTypeDisplayCntl As ConnectionTypeDisplay
    Private _font As System.Drawing.Font
    Private sConnectionString As String
    Private blnPaused As Boolean
    ''' <summary>
    ''' Shown in the secondary header; it matches the BubbleType colours used in BubbleGraph_Paint:
    ''' 0 green, 1 blue, 2 red, 3 yellow.
    ''' </summary>
    Private Const Legend As String = "Blue=Awaiting Command, Green=Executing Command, Yellow=Wait Time >0, Red=Blocked"
    ''' <summary>
    ''' Counts from the last completed scan; TotalBubbles is their sum and is shown in the window
    ''' text.
    ''' </summary>
    Private SleepingBubbles As Integer
    Private ActionBubbles As Integer
    Private BlockedBubbles As Integer
    Private WaitTimeBubbles As Integer
    Private TotalBubbles As Integer
    ''' <summary>
    ''' Written by GenerateRandomNumber and read straight afterwards into the next bubble row.
    ''' </summary>
    Private mLeft As Integer
    Private mTop As Integer
    ''' <summary>
    ''' One row per bubble with Int32 columns mL, mT and BubbleType; rebuilt in
    ''' mBkWorkerEx_RunWorkerCompleted and read by BubbleGraph_Paint, both on the UI thread.
    ''' </summary>
    Private table As DataTable
    ''' <summary>
    ''' Copies of the counts, taken at the end of every completed scan.
    ''' </summary>
    Private iOldSleepingValue As Integer
    Private iOldActionValue As Integer
    Private iOldBlockedValue As Integer
    Private iOldWaitTimeValue As Integer
    ''' <summary>
    ''' Assigned once in the constructor and mapped to BubbleType values in BubbleGraph_Paint.
    ''' </summary>
    Private cYellow As Color
    Private cLtBlue As Color
    Private cRed As Color
    Private cGreen As Color
    Private cUnknown As Color
    Private mServer As String
    Private _NewBrush As SolidBrush
    ''' <summary>
    ''' One gradient brush shared by every bubble; BubbleGraph_Paint moves and recolours it for each
    ''' one instead of creating a new brush.
    ''' </summary>
    Private Ellipse1Brush As LinearGradientBrush
    Private Ellipse1Pen As Pen
    Private Ellipse1 As Rectangle
    Private lMode As System.Drawing.Drawing2D.LinearGradientMode
    ''' <summary>
    ''' Reused across scans; RunBlueBalls clears it and replaces it with the DataSet the query
    ''' returns.
    ''' </summary>
    Private ds As DataSet

#End Region

    Friend WithEvents khgBubble As KryptonHeaderGroup
    Friend WithEvents bsBubble As ButtonSpecHeaderGroup

    ''' <summary>
    ''' RefreshRate is in seconds. The timer is only configured here; BubbleTab_Load enables it, so
    ''' the first scan runs one interval after the tab loads.
    ''' </summary>
    Public Sub New(ByVal TabName As String, ByVal tag As String, ByVal s As String, ByVal sConnectionString As String, ByVal RefreshRate As Integer, ByVal FromSavedLayout As Boolean)
        MyBase.New()
        InitializeComponent()
        Me.sConnectionString = FixAppConnectionName(sConnectionString)
        TheConnectionStr = Me.sConnectionString
        ServerName = s
        mServer = s
        Me.Tag = tag
        ' A restored layout keeps its saved rate; MinValue is set after GetRefreshRate has read the override.
        If Not FromSavedLayout Then RefreshRate = GetRefreshRate("BG")
        ToolStripNum1.MinValue = OverrideRefreshVal
        ToolStripNum1.Value = RefreshRate
        ' Converts seconds to milliseconds, e.g. a value of 10 gives a 10000 ms interval.
        Timer1.Interval = ToolStripNum1.Value * 1000
        ' Cancellation is requested by BubbleTab_Closing; progress is enabled, but its handler
        ' does nothing.
        mBkWorkerEx = New BackgroundWorkerEx
        mBkWorkerEx.WorkerReportsProgress = True
        mBkWorkerEx.WorkerSupportsCancellation = True
        ds = New DataSet
        ' Builds the empty three-column table, so a paint before the first scan draws no bubbles.
        CreateTable()
        cGreen = Color.LimeGreen : cLtBlue = Color.RoyalBlue : cRed = Color.Red : cYellow = Color.Yellow : cUnknown = Color.Gray
        lMode = LinearGradientMode.ForwardDiagonal
        ' The gradient spans 0,0 to 30,30, the same size as one bubble; BubbleGraph_Paint shifts
        ' it to each bubble's corner.
        Ellipse1Brush = New LinearGradientBrush(New Rectangle(0, 0, 30, 30), Color.White, cGreen, lMode)
        Ellipse1Pen = New Pen(Color.Gray)
        _font = New Font("Arial", 8.25!, FontStyle.Bold)
        ConnTypeDisplayCntl = New ConnectionTypeDisplay
        ConnTypeDisplayCntl.Font = _font
        khgBubble = New KryptonHeaderGroup
        bsBubble = New ButtonSpecHeaderGroup
        khgBubble.ButtonSpecs.Add(bsBubble)
        khgBubble.ValuesPrimary.Image = Nothing
        khgBubble.ValuesPrimary.Heading = TabName
        khgBubble.HeaderStylePrimary = HeaderStyle.Secondary
        khgBubble.ValuesSecondary.Heading = Legend
        ' Fill-docked controls are added first so the docked ones beside them take their edge first.
        khgBubble.Panel.Controls.Add(BubbleGraph)
        khgBubble.Panel.Controls.Add(ConnTypeDisplayCntl)
        ' The state counts sit in a 40 pixel strip below the graph.
        ConnTypeDisplayCntl.Dock = DockStyle.Bottom
        ConnTypeDisplayCntl.Height = 40
        Me.Controls.Add(khgBubble)
        khgBubble.Dock = DockStyle.Fill
        Me.Controls.Add(ToolStrip1)
        ' For example, server SRV1 and tab name Bubbles give "SRV1\Bubbles". tabTextTitle keeps
        ' this text for the query call.
        Me.TabText = s & "\" & TabName
        tabTextTitle = Me.TabText
        AddHandler Me.Load, AddressOf BubbleTab_Load
        AddHandler Me.Closing, AddressOf BubbleTab_Closing
        AddHandler Me.Resize, AddressOf BubbleTab_Resize
    End Sub

    ''' <summary>
    ''' Draws one shaded bubble per row of table at its mL, mT position, coloured by BubbleType.
    ''' </summary>
    Private Sub BubbleGraph_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles BubbleGraph.Paint
        ' Skips drawing until a table exists and the client area is wider and taller than 1 pixel.
        If table Is Nothing OrElse Not CanDraw(BubbleGraph.ClientRectangle) Then Exit Sub
        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
        For Each dr As DataRow In table.Rows
            Dim c As Color = cUnknown
            ' A BubbleType outside 0 to 3 leaves the bubble grey (cUnknown).
            Select Case CInt(dr("BubbleType"))
                Case 0 : c = cGreen
                Case 1 : c = cLtBlue
                Case 2 : c = cRed
                Case 3 : c = cYellow
            End Select
            ' Positions come from the graph size at scan time and are not recomputed on resize, so
            ' they stay where the last scan placed them.
            Ellipse1 = New Rectangle(CInt(dr("mL")), CInt(dr("mT")), 30, 30)
            ' Without ResetTransform, each translation would add to the previous one. The gradient
            ' would then drift further away with every bubble.
            Ellipse1Brush.ResetTransform()
            Ellipse1Brush.TranslateTransform(Ellipse1.X, Ellipse1.Y)
            ' The gradient runs from white to the state colour along the forward diagonal, which
            ' gives each bubble a highlight at its top-left.
            Ellipse1Brush.LinearColors = New Color() {Color.White, c}
            e.Graphics.FillEllipse(Ellipse1Brush, Ellipse1)
            e.Graphics.DrawEllipse(Ellipse1Pen, Ellipse1)
        Next
    End Sub

#Region " Thread Management "

    Private WithEvents mBkWorkerEx As BackgroundWorkerEx
    Private mStartTime As DateTime
    Private mFinishTime As DateTime

    Private Sub mBkWorkerEx_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles mBkWorkerEx.DoWork
        Dim worker As BackgroundWorkerEx = DirectCast(sender, BackgroundWorkerEx)
        ' Runs on the worker thread. The returned table, or Nothing after a cancel, SQL error or
        ' caught exception, arrives as e.Result in mBkWorkerEx_RunWorkerCompleted.
        e.Result = RunBlueBalls(worker, e)
    End Sub

    Private Sub mBkWorkerEx_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles mBkWorkerEx.ProgressChanged
    End Sub

    ''' <summary>
    ''' Runs on the UI thread once a scan ends. Every path reaches the Finally block, which updates
    ''' the title and elapsed time and restarts polling.
    ''' </summary>
    Private Sub mBkWorkerEx_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles mBkWorkerEx.RunWorkerCompleted
        Try

#Region " Error "

            If Not e.Error Is Nothing Then
                ErrHandler(e.Error, MethodBase.GetCurrentMethod.Name)
                Exit Try
            End If

#End Region

#Region " Cancelled "

            If e.Cancelled Then
                Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "Operation Stopped")
                Exit Try
            End If

#End Region

            ' A Nothing result leads to the Else branch, which zeroes the counts and logs the
            ' empty result.
            If Not e.Result Is Nothing Then
                Dim values As Integer
                ' Columns 0 to 3 of the first row are read as waiting, executing, blocked and
                ' wait-time counts. A value that does not parse, such as DBNull whose text is
                ' empty, becomes 0. For example, "12", "3", DBNull, "1" gives counts 12, 3, 0 and
                ' 1, a total of 16. A table with no rows throws here and is handled by the general
                ' Catch.
                Dim result As Boolean = Integer.TryParse(DirectCast(e.Result, System.Data.DataTable).Rows(0)(0).ToString, values)
                If result = True Then
                    SleepingBubbles = DirectCast(e.Result, System.Data.DataTable).Rows(0)(0)
                Else
                    SleepingBubbles = 0
                End If
                ' ------------------------------------------------
                result = Integer.TryParse(DirectCast(e.Result, System.Data.DataTable).Rows(0)(1).ToString, values)
                If result = True Then
                    ActionBubbles = DirectCast(e.Result, System.Data.DataTable).Rows(0)(1)
                Else
                    ActionBubbles = 0
                End If
                ' ------------------------------------------------
                result = Integer.TryParse(DirectCast(e.Result, System.Data.DataTable).Rows(0)(2).ToString, values)
                If result = True Then
                    BlockedBubbles = DirectCast(e.Result, System.Data.DataTable).Rows(0)(2)
                Else
                    BlockedBubbles = 0
                End If
                ' ------------------------------------------------
                result = Integer.TryParse(DirectCast(e.Result, System.Data.DataTable).Rows(0)(3).ToString, values)
                If result = True Then
                    WaitTimeBubbles = DirectCast(e.Result, System.Data.DataTable).Rows(0)(3)
                Else
                    WaitTimeBubbles = 0
                End If
                TotalBubbles = SleepingBubbles + ActionBubbles + BlockedBubbles + WaitTimeBubbles
                ConnTypeDisplayCntl.Waiting = SleepingBubbles
                ConnTypeDisplayCntl.Executing = ActionBubbles
                ConnTypeDisplayCntl.Blocked = BlockedBubbles
                ConnTypeDisplayCntl.WaitOverZero = WaitTimeBubbles
                If table Is Nothing OrElse table.IsInitialized = False Then
                    CreateTable()
                End If
                ' Clear Cache  
                table.BeginLoadData()
                table.Clear()
                Dim i As Integer = 0
                ' Rows are added green, then blue, then red, then yellow. Paint draws them in row
                ' order, so red and yellow bubbles end up on top where bubbles overlap. A count of
                ' 0 skips its loop.
                For i = 0 To ActionBubbles - 1
                    ' generate X, Y
                    Call GenerateRandomNumber()
                    ' add the row
                    Dim dr As DataRow = table.NewRow
                    dr("mL") = mLeft
                    dr("mT") = mTop
                    dr("BubbleType") = 0
                    table.Rows.Add(dr)
                    table.AcceptChanges()
                Next
                '-----------------------------------------------------------
                For i = 0 To SleepingBubbles - 1
                    ' generate X, Y
                    Call GenerateRandomNumber()
                    ' add the row
                    Dim dr As DataRow = table.NewRow
                    dr("mL") = mLeft
                    dr("mT") = mTop
                    dr("BubbleType") = 1
                    table.Rows.Add(dr)
                    table.AcceptChanges()
                Next
                '-----------------------------------------------------------
                ' Add in RED bubbles next
                For i = 0 To BlockedBubbles - 1
                    ' generate X, Y
                    Call GenerateRandomNumber()
                    ' add the row
                    Dim dr As DataRow = table.NewRow
                    dr("mL") = mLeft
                    dr("mT") = mTop
                    dr("BubbleType") = 2
                    table.Rows.Add(dr)
                    table.AcceptChanges()
                Next
                '-----------------------------------------------------------
                ' Add in WAIT bubbles next
                For i = 0 To WaitTimeBubbles - 1
                    ' generate X, Y
                    Call GenerateRandomNumber()
                    ' add the row
                    Dim dr As DataRow = table.NewRow
                    dr("mL") = mLeft
                    dr("mT") = mTop
                    dr("BubbleType") = 3
                    table.Rows.Add(dr)
                    table.AcceptChanges()
                Next
                table.EndLoadData()
            Else
                ' TotalBubbles, table and ConnTypeDisplayCntl are not reset here. The graph, strip
                ' and window text therefore keep showing the last successful scan.
                SleepingBubbles = 0
                ActionBubbles = 0
                BlockedBubbles = 0
                WaitTimeBubbles = 0
                WriteToErrorLog("Results returned nothing for the Bubble Graph" & vbNewLine & MethodBase.GetCurrentMethod.Name & vbNewLine & "Bubble Graph")
            End If
            iOldSleepingValue = SleepingBubbles
            iOldActionValue = ActionBubbles
            iOldBlockedValue = BlockedBubbles
            iOldWaitTimeValue = WaitTimeBubbles
        Catch ex As InvalidCastException
            ErrHandler(ex, MethodBase.GetCurrentMethod.Name)
        Catch ex As Reflection.TargetInvocationException
            ErrHandler(ex, MethodBase.GetCurrentMethod.Name)
        Catch ex As System.Threading.ThreadAbortException
            ' Cancels a pending thread abort so that it does not propagate beyond this handler.
            System.Threading.Thread.ResetAbort()
        Catch ex As Exception
            ErrHandler(ex, MethodBase.GetCurrentMethod.Name)
        Finally
            ' For example: "SRV1 Connection Count: 16", formatted with the invariant culture.
            Me.Text = mServer & " Connection Count: " & TotalBubbles.ToString(CultureInfo.InvariantCulture)
            mFinishTime = Now
            ' Measured from mStartTime, which is set at load and on unpause, not at the start of
            ' each scan.
            khgBubble.ValuesPrimary.Description = ElapsedTime(mFinishTime, mStartTime)
            ' This Finally block runs after success, error and cancel alike, so it is the one
            ' place that restarts polling; Timer1_Tick stops the timer before each run, so the
            ' next interval is counted from when this run finished. A manual reload while paused
            ' leaves polling paused.
            If Not blnPaused Then Timer1.Start()
            ' Forces an immediate repaint, so BubbleGraph_Paint draws the rebuilt table.
            Me.Refresh()
            ForceGarbageCollection()
        End Try
    End Sub

    ''' <summary>
    ''' Lets code on the worker thread marshal status text onto the UI thread through Invoke.
    ''' </summary>
    Private Delegate Sub DisplayStatusDelegate(ByVal Text As String)

    Private Sub DisplayStatus(ByVal Text As String)
        Me.tbMessage.Text = Text
    End Sub

#End Region

#Region " Bubbles OLD "

    ''' <summary>
    ''' Accepts a drawing area only when both its width and its height exceed 1 pixel.
    ''' </summary>
    Protected Function CanDraw(ByVal r As Rectangle) As Boolean
        If r.Width <= 1 OrElse r.Height <= 1 Then
            Return False
        End If
        Return True
    End Function

#End Region

#Region " Blue Balls "

    ''' <summary>
    ''' Runs on the worker thread and returns the first table of the query result, or Nothing when
    ''' cancelled or on any error. Status text is passed back through Invoke, which waits for the UI
    ''' thread.
    ''' </summary>
    Private Function RunBlueBalls(ByVal worker As BackgroundWorkerEx, ByVal e As DoWorkEventArgs) As DataTable
        Try
            ' Abort the operation if the user has canceled.
            If (mBkWorkerEx.CancellationPending = True) Then
                Return Nothing
            End If
            Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "Requesting Data...")
            ' Recreates the DataSet with the invariant locale if it was lost. It is then cleared
            ' and replaced by whatever ExecuteTheDamnQuery returns.
            If ds Is Nothing Then
                ds = New DataSet
                ds.Locale = CultureInfo.InvariantCulture
            End If
            ds.Clear()
            ds = ExecuteTheDamnQuery("bubble", sBubbleScript, sConnectionString, ds, tabTextTitle, Me.Guid.ToString)
            ' A query failure arrives through the shared GlobalSqlException rather than as an
            ' exception. It is cleared after its message is shown, so the next scan does not see
            ' it again.
            If Not GlobalSqlException Is Nothing Then
                Call SetSQLMessage()
                GlobalSqlException = Nothing
                Return Nothing
            End If
            If Not mBkWorkerEx Is Nothing Then
                Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "Last Scan Complete")
            End If
            Return GetTableFromDataSetByNumber(ds, 0)
        Catch ex As VersionNotFoundException
            ErrHandler(ex, MethodBase.GetCurrentMethod.Name)
            Return Nothing
        Catch ioe As InvalidOperationException
            ' Messages containing "Timeout" followed later by "expired" get a fixed timeout text.
            ' Others are cut to their first 50 characters plus "...".
            If ioe.Message Like "*Timeout* expired*" Then
                Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "Connection Timeout. Waiting on Response...")
            Else
                Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), Mid(ioe.Message, 1, 50) & "...")
            End If
            Return Nothing
        Catch ex As IndexOutOfRangeException
            ErrHandler(ex, MethodBase.GetCurrentMethod.Name)
            Return Nothing
        Catch ex As ArithmeticException
            ErrHandler(ex, MethodBase.GetCurrentMethod.Name)
            Return Nothing
        Catch ex As NullReferenceException
            ErrHandler(ex, MethodBase.GetCurrentMethod.Name)
            Return Nothing
        Catch ex As Exception
            ErrHandler(ex, MethodBase.GetCurrentMethod.Name)
            Return Nothing
        End Try
    End Function

#Region " Bubbles "

    Private Shared Sub InitializeGraphics()

    End Sub

    ''' <summary>
    ''' The column names must match those read in BubbleGraph_Paint and written in
    ''' mBkWorkerEx_RunWorkerCompleted.
    ''' </summary>
    Private Sub CreateTable()
        table = New DataTable
        Dim column As DataColumn
        column = New DataColumn
        column.DataType = System.Type.GetType("System.Int32")
        column.ColumnName = "mL"
        table.Columns.Add(column)
        column = New DataColumn
        column.DataType = System.Type.GetType("System.Int32")
        column.ColumnName = "mT"
        table.Columns.Add(column)
        column = New DataColumn
        column.DataType = System.Type.GetType("System.Int32")
        column.ColumnName = "BubbleType"
        table.Columns.Add(column)
    End Sub

    ''' <summary>
    ''' Rnd is in [0,1), so mLeft is between 1 and the width minus 66, rounded. For a 400 pixel
    ''' graph: x2 = 334 and mLeft is 1 to 335, so a 30 pixel bubble ends by 365. If the graph is
    ''' narrower than 66 pixels, x2 is negative and positions fall at or left of 1.
    ''' </summary>
    Private Sub GenerateRandomNumber()
        ' randomly generate mL, mT
        Try
            Dim x2 As Integer = BubbleGraph.Width - 66
            Dim y2 As Integer = BubbleGraph.Height - 66
            mLeft = CInt((x2 * Rnd()) + 1)
            mTop = CInt((y2 * Rnd()) + 1)
        Catch ae As ArithmeticException
            ErrHandler(ae, MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Builds a grid style named name into dgs, with one 150 pixel text column per column of the
    ''' DataSet's first table. Nothing is built when the DataSet has no tables.
    ''' </summary>
    Private Sub CreateDGS(ByVal ds As DataSet, ByVal name As String)
        Try
            If ds.Tables.Count <= 0 Then
                Exit Sub
            End If
            dgs = New DataGridTableStyle()
            dgs.MappingName = name
            dgs.HeaderForeColor = Color.Black
            For Each column As DataColumn In ds.Tables(0).Columns
                Dim cts As New DataGridTextBoxColumn
                cts.MappingName = column.ColumnName
                cts.HeaderText = column.ColumnName
                cts.Width = 150
                dgs.GridColumnStyles.Add(cts)
            Next
        Catch ne As NullReferenceException
            ErrHandler(ne, MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

#End Region

#Region " Timer "

    ''' <summary>
    ''' Ticks that arrive while a scan is running or cancelling are skipped. The timer is stopped
    ''' before the run and restarted in the Finally block of mBkWorkerEx_RunWorkerCompleted.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        If (mBkWorkerEx.CancellationPending = False) And mBkWorkerEx.IsBusy = False Then
            Timer1.Stop()
            mBkWorkerEx.RunWorkerAsync()
        End If
    End Sub

#End Region

#Region " Form Events "

    ''' <summary>
    ''' Cancellation is only checked by RunBlueBalls before the query starts, so a query already in
    ''' progress runs to completion.
    ''' </summary>
    Private Sub BubbleTab_Closing(ByVal sender As Object, ByVal e As TD.SandDock.DockControlClosingEventArgs)
        On Error Resume Next
        If Not mBkWorkerEx Is Nothing And Not mBkWorkerEx.CancellationPending Then
            mBkWorkerEx.CancelAsync()
        End If
    End Sub

    ''' <summary>
    ''' Enabling the timer starts polling; mStartTime is the baseline for the elapsed time shown in
    ''' the header.
    ''' </summary>
    Private Sub BubbleTab_Load(ByVal sender As Object, ByVal e As EventArgs)
        ds.Locale = CultureInfo.InvariantCulture
        Timer1.Enabled = True
        mStartTime = Now
        Me.tbRefresh.ToolTipText = "Manual Refresh"
        tbMessage.Text = "Welcome!"
        RefreshRate = ToolStripNum1.Value
    End Sub

    Private Sub BubbleTab_Resize(ByVal sender As Object, ByVal e As EventArgs)
        Me.Refresh()
    End Sub

#End Region

#Region " Toolstrip "

    ''' <summary>
    ''' Starts a scan at once without stopping the timer. A tick during that scan is skipped, and
    ''' the Finally block restarts the interval when the scan ends.
    ''' </summary>
    Private Sub tbRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbRefresh.Click
        If (mBkWorkerEx.CancellationPending = False) And mBkWorkerEx.IsBusy = False Then
            mBkWorkerEx.RunWorkerAsync()
        End If
    End Sub

    Private Sub tbCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tbCopy.Click
        CopyImage(BubbleGraph)
    End Sub

    ''' <summary>
    ''' Toggles polling on and off. The button image switches between the two icons under
    ''' sAppPath\images to show which action a click will take next.
    ''' </summary>
    Private Sub tbPause_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tbPause.Click
        If Not blnPaused Then
            Timer1.Enabled = False
            ' blnPaused keeps the pause state after each toggle so that neither a rate change nor
            ' a completed scan resumes polling.
            blnPaused = Not Timer1.Enabled
            tbPause.Image = Image.FromFile(sAppPath & "/images/servicerunning.ico")
            tbPause.ToolTipText = "Start"
            Me.TabText = Me.TabText.Trim
            Me.Text = Me.TabText
            tbMessage.Text = "Paused"
        ElseIf blnPaused Then
            ' Removes any "Stopped" text from the tab title before polling resumes.
            Me.TabText = Regex.Replace(Me.TabText, "Stopped", "")
            Timer1.Enabled = True
            blnPaused = Not Timer1.Enabled
            Timer1.Start()
            tbPause.Image = Image.FromFile(sAppPath & "/images/servicepaused.ico")
            tbPause.ToolTipText = "Pause"
            Me.Text = Me.TabText
            mStartTime = Now
            Me.tbMessage.Text = "Please Wait..."
        End If
    End Sub

    Private Sub ToolStripNum1_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripNum1.TextChanged
        RefreshRate = ToolStripNum1.Value
    End Sub

    ''' <summary>
    ''' The timer is turned off while its interval changes and turned back on only if polling is not
    ''' paused. For example, a value of 15 gives a 15000 ms interval.
    ''' </summary>
    Private Sub ToolStripNum1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripNum1.ValueChanged
        Timer1.Enabled = False
        Timer1.Interval = ToolStripNum1.Value * 1000
        If Not blnPaused Then Timer1.Enabled = True
        RefreshRate = ToolStripNum1.Value
    End Sub

    ''' <summary>
    ''' Called from the worker thread, so status text goes through Invoke. An empty message shows
    ''' "SQL Error..."; messages of up to 50 characters are shown whole, and longer ones are cut to
    ''' 50 plus "...". Messages matching the timeout pattern are replaced by fixed text. The full
    ''' message is returned.
    ''' </summary>
    Private Function SetSQLMessage() As String
        Dim ErrorMsg As String = GetSQLError(GlobalSqlException)
        If mBkWorkerEx Is Nothing Then Return ErrorMsg
        If ErrorMsg Is Nothing OrElse ErrorMsg.Length = 0 Then
            ' Don't sweat it little buddy
            Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "SQL Error...")
            Return "SQL Error"
        End If
        Dim nLength As Integer = ErrorMsg.Length
        If nLength = 0 Then
            Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "SQL Error...")
        ElseIf nLength >= 1 AndAlso nLength <= 50 Then
            If ErrorMsg Like "*Timeout* expired*" Then
                Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "Connection Timeout. Waiting on Response...")
            Else
                Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), ErrorMsg)
            End If
        ElseIf nLength > 50 Then
            If ErrorMsg Like "*Timeout* expired*" Then
                Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "Connection Timeout. Waiting on Response...")
            Else
                Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), Mid(ErrorMsg, 1, 50) & "...")
            End If
        End If
        Return ErrorMsg
    End Function

#End Region

#Region " Info "

    ''' <summary>
    ''' Shows the help page as a modal dialog and disposes it after it closes.
    ''' </summary>
    Private Sub tbInfo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tbInfo.Click
        Dim info As New frmInfo(My.Application.Info.DirectoryPath & "\includes\BubbleGraphInfo.html")
        info.ShowDialog()
        info.Dispose()
    End Sub

#End Region

End Class
