' Polls a SQL Server for CPU usage on a timer and plots each reading on a line graph inside a
' docked tab. Each Timer1 tick stops the timer and starts the background worker. Its DoWork
' handler calls GetFinalValue on the worker thread, which sends status text to the UI through
' Invoke and runs the CPU script. RunWorkerCompleted then updates the graph and heading and
' restarts the timer unless the user has paused. Because the timer stays stopped until a result
' comes back, at most one query is in flight. The refresh rate, in seconds, comes from the tool
' strip number box.
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Threading
Imports System.Text.RegularExpressions
Imports Microsoft.Win32
Imports ComponentFactory.Krypton.Toolkit
Imports Dramevio.ISpySQL.Threading
Public Class CPUGraph
    Inherits TheTabDoc
    ''' <summary>
    ''' Captured once, at the end of the constructor, from the final tab caption.
    ''' </summary>
    Private tabTextTitle As String
    Friend WithEvents KryptonHeaderGroup1 As ComponentFactory.Krypton.Toolkit.KryptonHeaderGroup = New ComponentFactory.Krypton.Toolkit.KryptonHeaderGroup
    Private sConnectionString As String
    ''' <summary>
    ''' True while the user has paused; the completion handler and the interval change handler read
    ''' it so that neither one restarts polling while paused.
    ''' </summary>
    Private blnPaused As Boolean
    ''' <summary>
    ''' Latest plotted reading; it is assigned from CInt, so it holds whole percentages.
    ''' </summary>
    Private GraphPoint As Single
    ''' <summary>
    ''' One worker is reused for every tick. Disposed sets it to Nothing, and resuming from pause
    ''' recreates it if it is Nothing.
    ''' </summary>
    Private WithEvents mBkWorkerEx As BackgroundWorkerEx = New BackgroundWorkerEx
    Private mRefreshValue As Integer = 5000
    ''' <summary>
    ''' Origin of the elapsed time shown in the header description; it is reset on load, on resume
    ''' and on clearing the graph.
    ''' </summary>
    Private mStartTime As DateTime = Date.Now
    Private mFinishTime As DateTime

#Region " Background worker "
    ''' <summary>
    ''' Runs on the worker thread. Cancellation is only checked after the query returns, so a
    ''' CancelAsync during a query still lets it finish, but the run is reported as Cancelled.
    ''' </summary>
    Private Sub mBkWorkerEx_DoWork( _
ByVal sender As Object, _
ByVal e As System.ComponentModel.DoWorkEventArgs) Handles mBkWorkerEx.DoWork

        e.Result = GetFinalValue()
        If mBkWorkerEx.CancellationPending Then

            e.Cancel = True

        End If
    End Sub
    ''' <summary>
    ''' Usually runs on the UI thread. Most failures inside GetFinalValue are caught there and
    ''' return 0, so a failed query normally arrives here as a result of 0, not through e.Error.
    ''' </summary>
    Private Sub mBkWorkerEx_RunWorkerCompleted( _
          ByVal sender As Object, _
          ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles mBkWorkerEx.RunWorkerCompleted

        Try
            Dim TestValue As Boolean = False
            Dim intValue As Integer = 0

            If e.Cancelled = True Then
                'Canceled
                Me.Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "Operation Stopped")

            ElseIf Not (e.Error Is Nothing) Then
                mxErrorHandler.ErrHandler(e.Error, System.Reflection.MethodBase.GetCurrentMethod().Name)

            ElseIf Not (e.Result Is Nothing) Then
                ' TryParse guards the CInt below; a result of 37 parses, is plotted, and the
                ' heading becomes "CPU Usage: 37%".
                TestValue = Int32.TryParse(e.Result.ToString, intValue)

                If TestValue = True Then
                    GraphPoint = CInt(e.Result)
                    Me.GraphWorkload.Value = GraphPoint
                    Me.KryptonHeaderGroup1.ValuesPrimary.Heading = "CPU Usage: " + Me.GraphPoint.ToString + "%"
                    ' RefreshGraph adds the new value, and Invalidate forces the control to
                    ' repaint with it.
                    Me.GraphWorkload.RefreshGraph()
                    Me.GraphWorkload.Invalidate()
                Else
                    mxErrorHandler.WriteToErrorLog(e.Error.ToString + vbNewLine _
                                                   + System.Reflection.MethodBase.GetCurrentMethod().Name + vbNewLine _
                                                    + "CPU Monitor")
                    ' On a parse failure the graph plots 0, but the heading shows -1% so the user
                    ' can tell it apart from a real zero reading.
                    Me.GraphPoint = 0
                    Me.GraphWorkload.Value = GraphPoint
                    Me.KryptonHeaderGroup1.ValuesPrimary.Heading = "CPU Usage: -1%"
                    Me.GraphWorkload.RefreshGraph()
                    Me.GraphWorkload.Invalidate()
                End If
            End If

        Catch exIC As InvalidCastException
            mxErrorHandler.ErrHandler(exIC, System.Reflection.MethodBase.GetCurrentMethod().Name)
            ' A Return inside Try still runs the Finally block, so polling resumes after an error.
            Return
        Catch tie As System.Reflection.TargetInvocationException
            mxErrorHandler.ErrHandler(tie, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return
        Catch ex As System.Threading.ThreadAbortException
            ' ResetAbort cancels the pending abort so the handler completes and the Finally
            ' restarts the timer unless paused.
            System.Threading.Thread.ResetAbort()
        Catch exth As Exception
            mxErrorHandler.ErrHandler(exth, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return
        Finally
            ' Runs on every path, so the elapsed-time text and the timer restart happen even after
            ' an exception.
            ForceGarbageCollection()
            mFinishTime = DateTime.Now
            Me.KryptonHeaderGroup1.ValuesPrimary.Description = Common.ElapsedTime(mFinishTime, mStartTime)
            ' The next tick is scheduled one interval after completion, not after the start. With
            ' a 5-second rate and a 2-second query, readings arrive about 7 seconds apart.
            If Me.blnPaused = False Then Me.Timer1.Start()
        End Try
    End Sub

#Region " Display status "
    ''' <summary>
    ''' Lets the worker thread push status text onto the UI thread through Me.Invoke.
    ''' </summary>
    Private Delegate Sub DisplayStatusDelegate( _
ByVal Text As String)

    Private Overloads Sub DisplayStatus( _
                ByVal Text As String)
        Me.tbMessage.Text = Text
    End Sub
#End Region
    ''' <summary>
    ''' Runs on the worker thread. It returns 0 on cancellation or on any caught failure, so the
    ''' graph drops to 0 instead of stalling.
    ''' </summary>
    Private Function GetFinalValue() As Integer
        Try
            ' Skips the query entirely if a cancel was requested before this run began.
            If mBkWorkerEx.CancellationPending Then
                Return 0
            End If

            If Not (mBkWorkerEx Is Nothing) Then
                Me.Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), _
                            "Requesting Data...")
            End If
            ' Passes the normalized connection string, this tab's Guid text, the CPU script text
            ' and the tab caption.
            Return GlobalGetFinalValue(sConnectionString, Me.Guid.ToString(), sCPUScript.ToString(), Me.TabText)
        Catch ex As System.Threading.ThreadAbortException
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Catch exSql As SqlException
            ' Stored in the shared field so SetSQLMessage can read it back through
            ' Common.GlobalSqlException.
            GlobalSqlException = exSql
            ' For Number 0 the status bar keeps showing "Requesting Data...".
            Select Case exSql.Number
                Case 0
                    ' Timeout Only - Just ignore the warning.
                Case Else
                    SetSQLMessage()
            End Select
            Return 0
        Catch ioe As InvalidOperationException
            ' The pattern matches any message containing "Timeout" followed later by "expired".
            If ioe.Message Like "*Timeout* expired*" Then
                If Not (mBkWorkerEx Is Nothing) Then
                    Me.Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "Connection Timeout. Waiting on Response...")
                End If
            Else
                If Not (mBkWorkerEx Is Nothing) Then
                    ' Shows only the first 50 characters; an 80-character message appears as 50
                    ' characters plus "...".
                    Me.Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), Mid(ioe.Message, 1, 50) + "...")

                End If
            End If
            Return 0
        Catch ex As Exception
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
            Return 0
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Parameter s is used as the server name. After either validation dialog calls Close,
    ''' execution continues, so the rest of the setup still runs.
    ''' </summary>
    Public Sub New(ByVal tag As String, ByVal s As String, ByVal ConnectionStr As String, ByVal RefreshRate As Integer, ByVal FromSavedLayout As Boolean)
        MyBase.new()

        ' These three styles make the control paint double-buffered, which reduces flicker as the
        ' graph redraws every interval.
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        ' ToolStripManager.Renderer is shared by every tool strip in the application. This cast
        ' throws InvalidCastException if the renderer is not a ToolStripProfessionalRenderer.
        CType(ToolStripManager.Renderer, ToolStripProfessionalRenderer).RoundedEdges = False

        InitializeComponent()
        If s Is Nothing OrElse s.Length = 0 Then
            'Crash bug reported by an error report.
            mxErrorHandler.WriteToErrorLog("CPU Usage Error)Input param is null, srv= " + s)
            MessageBox.Show("Server is null. Input param is null, please send the ErrorLog.txt located in the install folder of this app to; support@monitor.example", "Error", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error, _
                           MessageBoxDefaultButton.Button1, GetMessageBoxOptions())
            Me.Close()

        End If
        ' The normalized string is also copied into the base members TheConnectionStr and
        ' ServerName.
        sConnectionString = FixAppConnectionName(ConnectionStr)
        TheConnectionStr = sConnectionString
        ServerName = s
        ' The refresh rate is limited to the range from OverrideRefreshVal to 120 seconds.
        ToolStripNum1.MinValue = OverrideRefreshVal
        ToolStripNum1.MaxValue = 120
        ' A new tab uses the stored default for "CPU", while a tab restored from a saved layout
        ' uses the rate passed in.
        If FromSavedLayout = False Then
            ToolStripNum1.Value = GetRefreshRate("CPU")
        Else
            ToolStripNum1.Value = RefreshRate
        End If
        ToolStripNum1.Width = 50
        ' Converts seconds to milliseconds; a value of 10 becomes 10000.
        Timer1.Interval = ToolStripNum1.Value * 1000
        ToolStripNum1.AutoToolTip = True
        ToolStrip1.RenderMode = ToolStripRenderMode.ManagerRenderMode
        mBkWorkerEx.WorkerReportsProgress = True
        mBkWorkerEx.WorkerSupportsCancellation = True


        Me.Tag = tag

        ' The Fill header group is added before the Top tool strip, so the strip takes the top
        ' edge and the group fills the remaining space.
        Me.Controls.Add(Me.KryptonHeaderGroup1)
        Me.KryptonHeaderGroup1.Dock = DockStyle.Fill
        Me.KryptonHeaderGroup1.Panel.Controls.Add(Me.GraphWorkload)
        Me.GraphWorkload.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom Or AnchorStyles.Top
        Me.GraphWorkload.Left = 0
        Me.GraphWorkload.Top = 0
        Me.GraphWorkload.Width = Me.KryptonHeaderGroup1.Panel.Width
        Me.GraphWorkload.Height = Me.KryptonHeaderGroup1.Panel.Height
        Me.KryptonHeaderGroup1.ValuesPrimary.Image = Nothing
        Me.KryptonHeaderGroup1.ValuesPrimary.Heading = "CPU Usage: " + "0%"
        Me.KryptonHeaderGroup1.HeaderStylePrimary = HeaderStyle.Secondary
        Me.KryptonHeaderGroup1.ValuesSecondary.Heading = "Displays a graph that represents the actual CPU usage of the SQL Server"

        Me.Controls.Add(Me.ToolStrip1)
        ToolStrip1.Dock = DockStyle.Top
        ' The caption takes the form "server\CPU Monitor".
        Me.TabText = s + "\" + "CPU Monitor"
        With Me.GraphWorkload
            .BackColor = Color.Black
            .GraphBackColor = Color.Black
            .GraphLineColor = Color.Yellow
            .GraphStyle = Graph.TheGraph.GraphStyleEnum.Line
            .GridColor = Color.Black
            .ContextMenuStrip = mContextMnu
            .ShowLastUpdatedDate = True
        End With


        ' sCPUScript is the shared script text; without it, no query can run.
        If sCPUScript Is Nothing OrElse sCPUScript.Length = 0 Then
            'Crash bug reported by an error report.
            mxErrorHandler.WriteToErrorLog("No script. cpuUsage.sql")
            MessageBox.Show("cpuUsage.sql is empty or missing", "Script Error", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error, _
                           MessageBoxDefaultButton.Button1, GetMessageBoxOptions())
            Me.Close()
        End If
        tabTextTitle = Me.TabText
    End Sub

    ''' <summary>
    ''' Both the TextChanged and ValueChanged handlers keep the base RefreshRate in step with the
    ''' box.
    ''' </summary>
    Private Sub ToolStripNum1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripNum1.TextChanged
        Me.RefreshRate = ToolStripNum1.Value
    End Sub

    ''' <summary>
    ''' Disabling the timer before changing Interval restarts the countdown with the new value.
    ''' While paused, the timer is left off.
    ''' </summary>
    Private Sub ToolStripNum1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripNum1.ValueChanged
        Me.Timer1.Enabled = False
        Me.Timer1.Interval = ToolStripNum1.Value * 1000
        If Me.blnPaused = False Then
            Me.Timer1.Enabled = True
        End If
        Me.RefreshRate = ToolStripNum1.Value
    End Sub

    ''' <summary>
    ''' blnPaused is always derived from Timer1.Enabled, so the two cannot disagree. Pausing does
    ''' not cancel a query already running; its completion sees blnPaused and does not restart the
    ''' timer.
    ''' </summary>
    Private Sub tbPause_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPause.Click
        If Me.blnPaused = False Then
            Me.Timer1.Enabled = False
            Me.blnPaused = Not Me.Timer1.Enabled
            Me.tbPause.Image = Bitmap.FromFile(sAppPath & "/images/servicerunning.ico")
            Me.tbPause.ToolTipText = "Start"
            Me.TabText = Me.TabText.Trim
            Me.Text = Me.TabText
            Me.tbMessage.Text = "Paused"
        Else

            If Me.blnPaused = True Then
                ' Removes any "Stopped" marker from the caption.
                Me.TabText = Regex.Replace(Me.TabText, "Stopped", "")
                ' The worker is Nothing after disposal, so it is rebuilt with the same settings
                ' used in the constructor.
                If Me.mBkWorkerEx Is Nothing Then

                    Me.mBkWorkerEx = New BackgroundWorkerEx
                    Me.mBkWorkerEx.WorkerReportsProgress = True
                    Me.mBkWorkerEx.WorkerSupportsCancellation = True
                End If

                Me.Timer1.Enabled = True
                Me.blnPaused = Not Me.Timer1.Enabled
                Me.Timer1.Start()
                Me.tbPause.Image = Bitmap.FromFile(sAppPath & "/images/servicepaused.ico")
                Me.tbPause.ToolTipText = "Pause"
                Me.Text = Me.TabText
                ' Resets the elapsed-time origin so the header measures from the moment of
                ' resuming.
                mStartTime = DateTime.Now
                Me.tbMessage.Text = "Please Wait..."
            Else

            End If
        End If
    End Sub

    Private Sub tbCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbCopy.Click
        Common.CopyImage(Me.GraphWorkload)
    End Sub

    Private Sub tbClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbClear.Click
        Dim Rs As DialogResult = MessageBox.Show("Reset Graph?", "Warning", _
                                                  MessageBoxButtons.YesNo, _
                                                  MessageBoxIcon.Question, _
                                                 MessageBoxDefaultButton.Button2, GetMessageBoxOptions())
        If Rs = DialogResult.Yes Then
            ' Clearing also resets the elapsed-time origin, so the header matches the now-empty
            ' graph.
            Me.GraphWorkload.Clear(True)
            mStartTime = DateTime.Now
        End If
    End Sub

    Private Sub CPUGraph_Closing(ByVal sender As Object, ByVal e As TD.SandDock.DockControlClosingEventArgs) Handles Me.Closing
        ' Every error in this handler is ignored.
        On Error Resume Next
        If Not Me.mBkWorkerEx Is Nothing And Me.mBkWorkerEx.CancellationPending = False Then
            ' Only requests a stop; DoWork notices the request after its current query returns.
            Me.mBkWorkerEx.CancelAsync()
        End If
    End Sub

    ''' <summary>
    ''' Setting the fields to Nothing lets the Nothing checks elsewhere, such as in Timer1_Tick, the
    ''' resume path and SetSQLMessage, detect disposal.
    ''' </summary>
    Private Sub CPUGraph_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If Not (mBkWorkerEx Is Nothing) Then
            mBkWorkerEx.Dispose()
            mBkWorkerEx = Nothing
        End If
        If Not (Me.GraphWorkload Is Nothing) Then
            Me.GraphWorkload.Dispose()
            Me.GraphWorkload = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Enabling the timer here starts polling, so the first reading arrives one interval after the
    ''' tab loads.
    ''' </summary>
    Private Sub CPUGraph_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.GraphPoint = 0
        Timer1.Interval = ToolStripNum1.Value * 1000
        Me.Timer1.Enabled = True
        Me.RefreshRate = ToolStripNum1.Value
        mStartTime = DateTime.Now
        Me.tbMessage.Text = "Welcome!"
    End Sub

    ''' <summary>
    ''' Stopping the timer first prevents further ticks while the query runs; the completion handler
    ''' restarts it.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Me.Timer1.Stop()

        ' Starts a run only when the worker exists, is idle and has no pending cancel.
        If Not (mBkWorkerEx Is Nothing) And Not mBkWorkerEx.IsBusy _
         And Not mBkWorkerEx.CancellationPending Then
            mBkWorkerEx.RunWorkerAsync()
        End If
    End Sub

    ''' <summary>
    ''' Each of the three color handlers applies the chosen color to a single graph property and
    ''' leaves it unchanged if the user cancels the dialog.
    ''' </summary>
    Private Sub muBackColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles muBackColor.Click
        Dim ColorDialog1 As New ColorDialog
        ColorDialog1.AllowFullOpen = True
        ColorDialog1.AnyColor = True
        ColorDialog1.FullOpen = True

        If ColorDialog1.ShowDialog = DialogResult.OK Then
            Me.GraphWorkload.BackColor = ColorDialog1.Color
        End If
        ColorDialog1.Dispose()
        Me.Refresh()
    End Sub

    Private Sub muGridColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles muGridColor.Click
        Dim ColorDialog1 As New ColorDialog
        ColorDialog1.AllowFullOpen = True
        ColorDialog1.AnyColor = True
        ColorDialog1.FullOpen = True

        If ColorDialog1.ShowDialog = DialogResult.OK Then
            Me.GraphWorkload.GridColor = ColorDialog1.Color
        End If
        ColorDialog1.Dispose()
        Me.Refresh()
    End Sub

    Private Sub muLineColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles muLineColor.Click
        Dim ColorDialog1 As New ColorDialog
        ColorDialog1.AllowFullOpen = True
        ColorDialog1.AnyColor = True
        ColorDialog1.FullOpen = True

        If ColorDialog1.ShowDialog = DialogResult.OK Then
            Me.GraphWorkload.GraphLineColor = ColorDialog1.Color
        End If
        ColorDialog1.Dispose()
        Me.Refresh()
    End Sub

    Private Sub mnHideTimeLine_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnHideTimeLine.Click
        ' The graph's HideTimeLine setting follows the menu item's check state.
        Me.GraphWorkload.HideTimeLine = Me.mnHideTimeLine.Checked

    End Sub
    ''' <summary>
    ''' Reads the shared SqlException and shows a status line. An empty message shows "SQL
    ''' Error...", a timeout match shows the waiting text, up to 50 characters are shown whole, and
    ''' a 120-character message shows its first 50 characters plus "...". It returns the full
    ''' message.
    ''' </summary>
    Private Function SetSQLMessage() As String

        Dim SQLMessage As String = mxErrorHandler.GetSQLError(Common.GlobalSqlException)
        ' When the worker is Nothing, it returns before calling Invoke.
        If Me.mBkWorkerEx Is Nothing Then
            Return SQLMessage
        End If
        If SQLMessage Is Nothing OrElse SQLMessage.Length = 0 Then
            Me.Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), _
                                        "SQL Error...")
            Return "SQL Error"
        Else
            Select Case SQLMessage.Length
                Case 0
                    Me.Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), _
                                                "SQL Error...")

                Case 1 To 50

                    If SQLMessage Like "*Timeout* expired*" Then
                        Me.Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), _
                                                  "Connection Timeout. Waiting on Response...")
                    Else
                        Me.Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), _
                                      SQLMessage)
                    End If

                Case Is > 50
                    If SQLMessage Like "*Timeout* expired*" Then
                        Me.Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), _
                                                  "Connection Timeout. Waiting on Response...")

                    Else
                        Me.Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), _
                                      Mid(SQLMessage, 1, 50) + "...")

                    End If
            End Select

            Return SQLMessage
        End If
    End Function

    Private Sub tbInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbInfo.Click
        ' Opens the bundled HTML help page from the includes folder as a modal dialog, then
        ' disposes it.
        Dim myFrmInfo As New frmInfo(My.Application.Info.DirectoryPath + "\includes\cpuGraphInfo.html")
        myFrmInfo.ShowDialog()
        myFrmInfo.Dispose()
    End Sub
End Class
