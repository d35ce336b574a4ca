Imports System.ComponentModel
Imports System.Reflection
Imports ComponentFactory.Krypton.Toolkit
Imports Dramevio.ISpySQL.Threading

''' <summary>
''' The "Database Activity" monitor: one bar per database (getDBlist.sql) showing how busy it is in
''' percent (DataBaseBusyPercent.sql), refreshed in the background every ToolStripNum1 seconds.
''' </summary>
Public Class DatabaseActivityGraphTab
    Inherits TheTabDoc

    ''' <summary>
    ''' Holds the TabText set in the constructor. Each query is given it as the tab's title.
    ''' </summary>
    Private tabTextTitle As String
    ''' <summary>
    ''' The connection string after FixAppConnectionName. Both queries of every scan use it.
    ''' </summary>
    Private sConnectionString As String
    ''' <summary>
    ''' Set by the pause button and on closing. While it is set, RunWorkerCompleted does not restart
    ''' the timer, so scanning stops after the current scan.
    ''' </summary>
    Private blnPaused As Boolean
    ''' <summary>
    ''' Start of the elapsed time shown in the header. It is reset on load and on each resume.
    ''' </summary>
    Private mStartTime As DateTime = Date.Now
    Private dtActivity As DataTable ' column 0 = database name, column 1 = busy percent 0..100

    Friend WithEvents khgDB As New KryptonHeaderGroup
    Friend WithEvents DBGraph As New PictureBox
    Friend WithEvents ToolStrip1 As New ToolStrip
    Friend WithEvents tbPause As New ToolStripButton
    Friend WithEvents ToolStripLabel1 As New ToolStripLabel("Refresh Rate:")
    Friend WithEvents ToolStripNum1 As New Dramevio.ToolStripNum
    Friend WithEvents tbMessage As New ToolStripLabel
    Friend WithEvents tbInfo As New ToolStripButton
    Friend WithEvents Timer1 As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Runs each scan off the UI thread. Timer1 stays stopped while a scan runs, so only one scan
    ''' is active at a time.
    ''' </summary>
    Private WithEvents mBkWorkerEx As New BackgroundWorkerEx

    ''' <summary>
    ''' tag becomes the control's Tag, s is the server name used in the tab text, and RefreshRate is
    ''' in seconds.
    ''' </summary>
    Public Sub New(ByVal tag As String, ByVal s As String, ByVal ConnectionStr As String, ByVal RefreshRate As Integer, ByVal FromSavedLayout As Boolean)
        MyBase.New()
        ' Kept both in the private field the worker reads and in TheConnectionStr, which the base
        ' class carries for saving.
        sConnectionString = FixAppConnectionName(ConnectionStr)
        TheConnectionStr = sConnectionString
        ServerName = s
        Me.Tag = tag
        ' A restored layout keeps its saved rate; MinValue is set after GetRefreshRate has read the override.
        If Not FromSavedLayout Then RefreshRate = GetRefreshRate("DA")
        ToolStripNum1.MinValue = OverrideRefreshVal
        ToolStripNum1.Value = RefreshRate
        ToolStripNum1.AutoSize = False
        ToolStripNum1.Width = 50
        ' Must be True, or CancelAsync in the Closing handler throws InvalidOperationException.
        mBkWorkerEx.WorkerSupportsCancellation = True

        tbPause.DisplayStyle = ToolStripItemDisplayStyle.Image
        ' The icon is read from disk under sAppPath, so a missing file makes the constructor
        ' throw.
        tbPause.Image = Image.FromFile(sAppPath & "/images/servicepaused.ico")
        tbPause.ToolTipText = "Pause"
        tbInfo.DisplayStyle = ToolStripItemDisplayStyle.Image
        tbInfo.Image = My.Resources.Resources.shell32_dll_Ico1106_ico_Ico1
        tbInfo.ToolTipText = "Feature Information"
        ToolStrip1.GripStyle = ToolStripGripStyle.Hidden
        ToolStrip1.Items.AddRange(New ToolStripItem() {tbPause, New ToolStripSeparator, ToolStripLabel1, ToolStripNum1, New ToolStripSeparator, tbMessage, New ToolStripSeparator, tbInfo})

        khgDB.ValuesPrimary.Image = Nothing
        khgDB.ValuesPrimary.Heading = "Database Activity"
        khgDB.HeaderStylePrimary = HeaderStyle.Secondary
        khgDB.ValuesSecondary.Heading = "Displays how busy each database of the SQL Server is, in percent"
        DBGraph.BackColor = Color.White
        DBGraph.Dock = DockStyle.Fill
        khgDB.Panel.Controls.Add(DBGraph)
        ' The fill-docked header is added before the strip so the strip takes the top edge.
        Me.Controls.Add(khgDB)
        khgDB.Dock = DockStyle.Fill
        Me.Controls.Add(ToolStrip1)
        ToolStrip1.Dock = DockStyle.Top
        Me.TabText = s & "\Database Activity"
        tabTextTitle = Me.TabText
    End Sub

    Private Sub DatabaseActivityGraphTab_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Timer intervals are in milliseconds. For example, a value of 5 gives 5000.
        Timer1.Interval = ToolStripNum1.Value * 1000
        ' Keeps RefreshRate equal to the strip value so the layout saves the rate in use.
        RefreshRate = ToolStripNum1.Value
        mStartTime = Date.Now
        tbMessage.Text = "Welcome!"
        ' The first scan starts at once; each completed scan restarts the timer.
        If Not mBkWorkerEx.IsBusy Then mBkWorkerEx.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Pausing first means a scan that is still running does not restart the timer when it
    ''' completes. CancelAsync only sets CancellationPending, which DoWork checks once, before its
    ''' first query.
    ''' </summary>
    Private Sub DatabaseActivityGraphTab_Closing(ByVal sender As Object, ByVal e As TD.SandDock.DockControlClosingEventArgs) Handles MyBase.Closing
        blnPaused = True
        Timer1.Stop()
        mBkWorkerEx.CancelAsync()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        ' Stopped while a scan runs, so scans never overlap; RunWorkerCompleted starts it again.
        Timer1.Stop()
        If Not mBkWorkerEx.IsBusy And Not mBkWorkerEx.CancellationPending Then mBkWorkerEx.RunWorkerAsync()
    End Sub

#Region " Background worker "

    ''' <summary>
    ''' DoWork runs on a worker thread, so status text goes through Invoke to reach tbMessage on the
    ''' UI thread.
    ''' </summary>
    Private Delegate Sub DisplayStatusDelegate(ByVal Text As String)

    Private Sub DisplayStatus(ByVal Text As String)
        tbMessage.Text = Text
    End Sub

    ''' <summary>
    ''' Result is a table of every listed database with its busy percent (0 when the busy script
    ''' has no row for it), or Nothing after a failed query.
    ''' </summary>
    Private Sub mBkWorkerEx_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles mBkWorkerEx.DoWork
        If mBkWorkerEx.CancellationPending Then
            e.Cancel = True
            Return
        End If
        ' Invoke waits until the UI thread has shown the text before the queries start.
        Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "Requesting Data...")
        Dim busy As DataTable = Nothing
        ' The database list is read first, and the activity query runs only if the list came back.
        ' So busy is still Nothing when either query fails.
        Dim dbs As DataTable = GetTableFromDataSetByNumber(ExecuteTheDamnQuery("dblist", getDBScript, sConnectionString, New DataSet, tabTextTitle, Me.Guid.ToString), 0)
        If Not dbs Is Nothing Then busy = GetTableFromDataSetByNumber(ExecuteTheDamnQuery("dbactivity", sDBActivityScript, sConnectionString, New DataSet, tabTextTitle, Me.Guid.ToString), 0)
        If busy Is Nothing Then
            ' SQL errors come back through the shared GlobalSqlException, as for the other tabs.
            Dim msg As String = "No data returned"
            ' The shared error is read once and cleared here, so a later scan does not report it
            ' again.
            If Not GlobalSqlException Is Nothing Then msg = GetSQLError(GlobalSqlException) : GlobalSqlException = Nothing
            If msg Is Nothing OrElse msg.Length = 0 Then msg = "SQL Error..."
            If msg Like "*Timeout* expired*" Then msg = "Connection Timeout. Waiting on Response..."
            ' Cuts the message to 50 characters plus "...". For example, a 70-character error
            ' shows its first 50. e.Result stays Nothing, so the graph keeps the data of the last
            ' good scan.
            Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), Mid(msg, 1, 50) & If(msg.Length > 50, "...", ""))
            Return
        End If
        Dim result As New DataTable
        ' The invariant locale keeps name matching and sorting independent of the user's culture.
        result.Locale = Globalization.CultureInfo.InvariantCulture
        result.Columns.Add("name")
        result.Columns.Add("percent", GetType(Integer))
        ' Every listed database gets exactly one row. Busy rows are matched by name, ignoring
        ' case, and the last match wins. A name with no match keeps 0.
        For Each db As DataRow In dbs.Rows
            Dim pct As Double = 0
            For Each b As DataRow In busy.Rows
                If String.Equals(b(0).ToString, db(0).ToString, StringComparison.OrdinalIgnoreCase) Then pct = Val(b(1).ToString)
            Next
            ' Val gives 0 for non-numeric text. The value is clamped before CInt. For example, 130
            ' becomes 100, -3 becomes 0, and 42.6 rounds to 43.
            result.Rows.Add(db(0).ToString, CInt(Math.Max(0, Math.Min(100, pct))))
        Next
        ' The table reaches RunWorkerCompleted on the UI thread through e.Result.
        e.Result = result
        Invoke(New DisplayStatusDelegate(AddressOf DisplayStatus), "Last Scan Complete")
    End Sub

    Private Sub mBkWorkerEx_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles mBkWorkerEx.RunWorkerCompleted
        ' The tab can be closed and disposed while a scan is still running. Its controls are then
        ' left alone.
        If IsDisposed Then Return
        ' Cancelled and Error are checked first: reading Result after either throws.
        If Not e.Error Is Nothing Then
            ' Exceptions thrown inside DoWork arrive here rather than at the thread that started
            ' the scan.
            ErrHandler(e.Error, MethodBase.GetCurrentMethod.Name)
        ElseIf e.Cancelled Then
            tbMessage.Text = "Operation Stopped"
        ElseIf Not e.Result Is Nothing Then
            ' dtActivity changes only on a successful scan. After a failure or cancel, the
            ' previous bars stay.
            dtActivity = DirectCast(e.Result, DataTable)
        End If
        ' Runs after every scan, failed or not, so the header and graph update and the timer
        ' restarts unless paused.
        khgDB.ValuesPrimary.Description = ElapsedTime(Date.Now, mStartTime)
        DBGraph.Invalidate()
        If Not blnPaused Then Timer1.Start()
    End Sub

#End Region

    ''' <summary>
    ''' One row per database: its name, a bar as long as its busy percent, and the percent.
    ''' </summary>
    Private Sub DBGraph_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles DBGraph.Paint
        If dtActivity Is Nothing OrElse dtActivity.Rows.Count = 0 Then Return
        ' Shares the height among the rows and keeps each row between 8 and 22 pixels. For
        ' example, a height of 300 with 10 databases gives 296 \ 10 = 29, capped to 22. With 50
        ' databases it gives 5, raised to 8, so the later rows fall below the visible area.
        Dim h As Integer = Math.Max(8, Math.Min(22, (DBGraph.ClientSize.Height - 4) \ dtActivity.Rows.Count))
        ' Leaves 150 pixels on the left for the name and about 50 on the right for the percent
        ' text, with the track at least 1 pixel wide.
        Dim w As Integer = Math.Max(1, DBGraph.ClientSize.Width - 200)
        For i As Integer = 0 To dtActivity.Rows.Count - 1
            Dim y As Integer = 2 + i * h
            ' Column 1 is an Integer already clamped to 0..100 by DoWork.
            Dim pct As Integer = CInt(dtActivity.Rows(i)(1))
            e.Graphics.DrawString(dtActivity.Rows(i)(0).ToString, Font, Brushes.Black, New RectangleF(4, y + 2, 142, h))
            ' The fill width is proportional to the percent. For example, a track of 400 at 37%
            ' fills 148 pixels.
            e.Graphics.FillRectangle(Brushes.SteelBlue, 150, y + 2, CInt(w * pct / 100), h - 4)
            e.Graphics.DrawRectangle(Pens.Gray, 150, y + 2, w, h - 4)
            e.Graphics.DrawString(pct & "%", Font, Brushes.Black, 156 + w, y + 2)
        Next
    End Sub

    Private Sub tbPause_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tbPause.Click
        blnPaused = Not blnPaused
        ' Resuming only re-enables the timer, so the next scan starts one interval later. Pausing
        ' does not cancel a scan that is running; that scan completes but does not restart the
        ' timer.
        Timer1.Enabled = Not blnPaused
        tbPause.Image = Image.FromFile(sAppPath & If(blnPaused, "/images/servicerunning.ico", "/images/servicepaused.ico"))
        tbPause.ToolTipText = If(blnPaused, "Start", "Pause")
        tbMessage.Text = If(blnPaused, "Paused", "Please Wait...")
        ' The elapsed time in the header counts from the last resume.
        If Not blnPaused Then mStartTime = Date.Now
    End Sub

    Private Sub ToolStripNum1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripNum1.ValueChanged
        ' While a scan runs the timer is stopped, and the new interval applies when
        ' RunWorkerCompleted starts it again.
        Timer1.Interval = ToolStripNum1.Value * 1000
        RefreshRate = ToolStripNum1.Value
    End Sub

    Private Sub tbInfo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tbInfo.Click
        ' frmInfo shows this HTML file as plain text.
        Dim info As New frmInfo(My.Application.Info.DirectoryPath & "\includes\DatabaseActivityInfo.html")
        info.ShowDialog()
        ' ShowDialog does not dispose the form when it closes, so it is disposed here.
        info.Dispose()
    End Sub

End Class
