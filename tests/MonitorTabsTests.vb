Imports System.Data.SqlClient
Imports System.Reflection
Imports Dramevio

' Jobs 5 to 9: the five monitor tabs, each opened by double-clicking its node under the SQL Server
' stand-in in frmMain's tree, with other sessions connected; then the rules the tabs rest on.
Public Class MonitorTabsTests
    Implements IDisposable

    ''' <summary>
    ''' Every extra connection opened by Connect is disposed in Dispose, so its session leaves the
    ''' server before the next test.
    ''' </summary>
    Private ReadOnly others As New List(Of SqlConnection)
    ''' <summary>
    ''' Open creates this window on first use, and later Open calls in the same test reuse it. xUnit
    ''' builds a new class instance for each test.
    ''' </summary>
    Private main As frmMain

    Public Sub Dispose() Implements IDisposable.Dispose
        Support.StopAnswering()
        If main IsNot Nothing Then
            ' Each tab document is closed, and 200 ms of messages are pumped, before the window
            ' itself is closed and disposed.
            For Each d In main.SandDockManager1.Documents : d.Close() : Next
            Support.Pump(200)
            main.Close() : main.Dispose()
        End If
        For Each c In others : c.Dispose() : Next
        ' This removes the server config, the saved column layout and the two reports written into
        ' tempbin. File.Delete does nothing when a file is missing.
        For Each f In {Common.SrvConfigPath, ColOrder, Temp("ruc.html"), Temp("User Connections.htm")} : File.Delete(f) : Next
    End Sub

    Private Shared Function Temp(name As String) As String
        Return Path.Combine(Common.sAppPath, "tempbin", name)
    End Function

    ''' <summary>Another session on the stand-in, under its own program name, that has run one query.</summary>
    Private Function Connect(program As String, Optional db As String = "master", Optional sql As String = "SELECT name FROM sys.databases") As SqlConnection
        ' Pooling=false makes Dispose really close the socket, so each connection is its own
        ' session. The Application Name is what the tabs show in the Program column.
        Dim c As New SqlConnection("Data Source=" & Support.SqlServer & ";Initial Catalog=" & db & ";User ID=" & Support.SqlLogin & ";Password=" & Support.SqlPassword & ";Application Name=" & program & ";Pooling=false")
        c.Open() : others.Add(c)
        Using cmd As New SqlCommand(sql, c)
            ' Running one query gives the session a last SQL text, which the Resource Usage Cost
            ' report later shows.
            cmd.ExecuteReader().Close()
        End Using
        Return c
    End Function

    ''' <summary>Opens the main window with the stand-in in its tree (as registering puts it there) and
    ''' double-clicks the named monitor under it.</summary>
    Private Function Open(monitor As String) As TheTabDoc
        If main Is Nothing Then
            main = Support.OpenMain()
            ' Invoke calls frmMain's private members by name: first it builds the connection
            ' string, then it adds the server to the tree with it.
            Dim conn = Support.Invoke(main, "BuildConnString", Support.SqlServer, False, Support.SqlLogin, Support.SqlPassword)
            Support.Invoke(main, "AddNewServerToTree", Support.SqlServer, conn, 10)
        End If
        ' The monitor nodes lie three levels below the tree's first root. First throws if no node
        ' has the given text.
        main.XTree.SelectedNode = main.XTree.Nodes(0).Nodes(0).Nodes(0).Nodes.Cast(Of TreeNode).First(Function(n) n.Text = monitor)
        Support.Invoke(main, "XTree_DoubleClick", main.XTree, EventArgs.Empty)
        ' The double-click opens a new tab and makes it the active document, which is why this
        ' takes the active document as that tab.
        Return CType(main.SandDockManager1.ActiveTabbedDocument, TheTabDoc)
    End Function

    ''' <summary>
    ''' This pumps messages in 100 ms steps so that timers and BackgroundWorker completions run on
    ''' this thread. It returns the condition's last value, so a condition that turns true right at
    ''' the deadline still passes.
    ''' </summary>
    Private Shared Function WaitFor(condition As Func(Of Boolean), Optional ms As Integer = 20000) As Boolean
        Dim until = Date.Now.AddMilliseconds(ms)
        Do Until condition() OrElse Date.Now > until
            Support.Pump(100)
        Loop
        Return condition()
    End Function

    ''' <summary>
    ''' A field is tried first, then a property. A name that is neither makes GetProperty return
    ''' Nothing and the GetValue call throw.
    ''' </summary>
    Private Shared Function Member(target As Object, name As String) As Object
        Const flags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        Dim f = target.GetType().GetField(name, flags)
        Return If(f IsNot Nothing, f.GetValue(target), target.GetType().GetProperty(name, flags).GetValue(target, Nothing))
    End Function

    Private Shared Sub SetMember(target As Object, name As String, value As Object)
        ' Only non-public instance fields are found here.
        target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(target, value)
    End Sub

    ''' <summary>
    ''' colOrder.dat sits beside the assembly that holds UserConnTab; that is where the tab's column
    ''' layout is read and written.
    ''' </summary>
    Private Shared ReadOnly ColOrder As String = Path.Combine(Path.GetDirectoryName(GetType(UserConnTab).Assembly.Location), "colOrder.dat")

    <Fact>
    Public Sub UserConnectionsListsTheSessionsReportsKillsAndKeepsTheLayout()
        ' TabsA opens in Sales, so its DB cell must read Sales; TabsB stays in master.
        Connect("TabsA", "Sales") : Connect("TabsB")
        File.Delete(ColOrder)
        Dim tab = CType(Open("User Connections"), UserConnTab)
        Dim grid = tab.kDataGridView
        Dim row = Function(p As String) grid.Rows.Cast(Of DataGridViewRow).FirstOrDefault(Function(r) CStr(r.Cells("Program").Value) = p)
        ' The grid fills from a background scan, so the test waits until both sessions appear in
        ' it.
        Assert.True(WaitFor(Function() row("TabsA") IsNot Nothing AndAlso row("TabsB") IsNot Nothing))
        Assert.Equal("Sales", row("TabsA").Cells("DB").Value)
        Assert.Matches("^Last Updated: \d{1,2}:\d\d:\d\d", tab.lblLastUpdated.Text)

        ' Double-click TabsA: its Resource Usage Cost report with the SQL it ran.
        grid.CurrentCell = row("TabsA").Cells(0)
        ' Double-clicking writes ruc.html into tempbin, describing the current row's session.
        Support.Invoke(tab, "kDataGridView_DoubleClick", grid, EventArgs.Empty)
        Dim ruc = File.ReadAllText(Temp("ruc.html"))
        Assert.Contains("SPID:" & CStr(row("TabsA").Cells("SPID").Value) & "<br>Login:sa<br>Program:TabsA<br>", ruc)
        Assert.Contains("SQL Code:</font></b><br>SELECT name FROM sys.databases<br>", ruc)

        ' Save as HTML: the rows go to tempbin (no browser opens here).
        Support.Invoke(tab, "tbSaveAs_Click", tab.tbSaveAs, EventArgs.Empty)
        Assert.Contains("<td>TabsA</td>", File.ReadAllText(Temp("User Connections.htm")))

        ' Sort by SPID (the first click sorts descending); the order holds through the next scans.
        Support.Invoke(tab, "kDataGridView_ColumnHeaderMouseClick", grid, New DataGridViewCellMouseEventArgs(grid.Columns("SPID").Index, -1, 1, 1, New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)))

        ' Kill TabsB as the grid's menu does; it is gone at the next scan.
        grid.ClearSelection() : row("TabsB").Selected = True
        ' GetSelectedRows fills Common.arrSelectedRows from the selected grid row. The kill menu
        ' and its confirmation then use that array.
        Support.Invoke(tab, "GetSelectedRows", grid)
        TerminateSPID.SetConnectionString = tab.TheConnectionStr
        ' The next dialog is answered Yes, and its text is recorded.
        Support.Answer(Of Form)(DialogResult.Yes)
        TerminateSPID.mnuKill.PerformClick()
        ' Exactly one message was shown: the confirmation naming the selected SPID.
        Assert.Equal({"Kill connection(s) " & CStr(Common.arrSelectedRows(0)) & "?"}, Support.Messages)
        Assert.True(WaitFor(Function() row("TabsB") Is Nothing))
        Assert.NotNull(row("TabsA"))
        Dim spids = grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CInt(r.Cells("SPID").Value)).ToList()
        ' After the rescans, the SPIDs are still in descending order, so the header click's sort
        ' survived them.
        Assert.Equal(spids.OrderByDescending(Function(n) n), spids)

        ' A width set by the user comes back after closing and reopening the tab.
        grid.Columns("Login").Width = 137
        tab.Close()
        ' Closing the tab writes the layout as comma-separated Name=...~Width=...!Index=...
        ' entries.
        Assert.Contains("Name=Login~Width=137!Index=3", File.ReadAllText(ColOrder))
        grid = CType(Open("User Connections"), UserConnTab).kDataGridView
        ' The reopened tab applies the saved width once its columns exist, so the test waits for
        ' both.
        Assert.True(WaitFor(Function() grid.ColumnCount > 0 AndAlso grid.Columns("Login").Width = 137))
    End Sub

    <Fact>
    Public Sub ActivityMonitorsPlotsTheWorkloadAndFillsTheBars()
        Connect("TabsA") : Connect("TabsB")
        Dim tab = CType(Open("Activity Monitors"), ActivityGraphTab)
        Assert.True(WaitFor(Function() tab.khgGraph.ValuesPrimary.Heading.StartsWith("Overall Activity: ")))
        ' The monitor's own session runs while the others sleep: a share above 0 and below 100.
        Dim share = CInt(tab.khgGraph.ValuesPrimary.Heading.Split(" "c)(2).TrimEnd("%"c))
        Assert.InRange(share, 1, 99)
        ' The graph receives the same value that the heading shows.
        Assert.Equal(CSng(share), tab.GraphWorkload.Value)
        Assert.InRange(tab.ResourceBars1.spbMem.Value, 1, 100)
        Support.Invoke(tab, "tbPause_Click", tab.tbPause, EventArgs.Empty)
        Assert.False(tab.tmrGraph.Enabled)
        Assert.Equal("Paused", tab.tbMessage.Text)
        Support.Invoke(tab, "tbPause_Click", tab.tbPause, EventArgs.Empty)
        Assert.True(tab.tmrGraph.Enabled)
    End Sub

    <Fact>
    Public Sub DatabaseActivityShowsEachDatabase()
        ' The recursive CTE returns 20000 rows, which gives Sales enough recorded work for a share
        ' above 0.
        Connect("TabsA", "Sales", "WITH r(n) AS (SELECT 1 UNION ALL SELECT n + 1 FROM r WHERE n < 20000) SELECT n FROM r")
        Dim tab = Open("Database Activity")
        Dim shown = Function() CType(Member(tab, "dtActivity"), DataTable)
        Assert.True(WaitFor(Function() shown() IsNot Nothing))
        Dim pct = shown().Rows.Cast(Of DataRow).ToDictionary(Function(r) CStr(r(0)), Function(r) CInt(r(1)))
        ' The keys are compared in ordinal order, where capitals sort first: 'I' 73 < 'S' 83 < 'm'
        ' 109.
        Assert.Equal({"Inventory", "Sales", "master", "model", "msdb", "tempdb"}, pct.Keys.OrderBy(Function(k) k, StringComparer.Ordinal))
        Assert.InRange(pct("Sales"), 1, 100)
    End Sub

    <Fact>
    Public Sub BubbleGraphCountsTheSessionsAndStaysPausedOnReload()
        Connect("TabsA") : Connect("TabsB")
        ' A session in WAITFOR DELAY waits without being blocked: "Wait time > 0".
        Dim sleeper As New SqlCommand("WAITFOR DELAY '00:00:10'", Connect("TabsC"))
        ' The delay runs on a task because it blocks for ten seconds. The task is awaited at the
        ' end, so the connection is not disposed while the command is still running.
        Dim delayed = Threading.Tasks.Task.Run(Sub() sleeper.ExecuteNonQuery())
        Dim tab = CType(Open("Connection Bubble Graph"), BubbleTab)
        Dim counts = Member(tab, "ConnTypeDisplayCntl")
        Assert.True(WaitFor(Function() CInt(Member(tab, "TotalBubbles")) > 0))
        ' At least the two idle sessions count as waiting, and at least one session counts as
        ' executing.
        Assert.InRange(CInt(Member(counts, "Waiting")), 2, 99)
        Assert.InRange(CInt(Member(counts, "Executing")), 1, 99)
        Assert.Equal(1, CInt(Member(counts, "WaitOverZero")))
        Assert.Equal(0, CInt(Member(counts, "Blocked")))
        ' The data table holds one row per bubble drawn.
        Assert.Equal(CInt(Member(tab, "TotalBubbles")), CType(Member(tab, "table"), DataTable).Rows.Count)
        Support.Invoke(tab, "tbPause_Click", tab.tbPause, EventArgs.Empty)
        Assert.False(tab.Timer1.Enabled)
        ' A reload while paused runs one scan. After it ends, the timer must still be off.
        Support.Invoke(tab, "tbRefresh_Click", tab.tbRefresh, EventArgs.Empty)
        Dim worker = CType(Member(tab, "mBkWorkerEx"), ComponentModel.BackgroundWorker)
        Assert.True(WaitFor(Function() Not worker.IsBusy))
        Support.Pump(300)
        Assert.False(tab.Timer1.Enabled)
        Assert.True(delayed.Wait(15000))
    End Sub

    <Fact>
    Public Sub MonitorsOpenAtRateTwoWithTheOverrideOn()
        Try
            ' This turns the override on and sets the three monitors' rates to 2. ClearOptions
            ' runs in Finally, so later tests see the defaults.
            For Each o In {"RefreshValOverRide=1", "AM=2", "CPU=2", "UC=2"}
                PreferencesTests.SetOpt(o.Split("="c)(0), o.Split("="c)(1))
            Next
            For Each monitor In {"Activity Monitors", "CPU Monitor", "User Connections"}
                Assert.Equal(2, CType(Member(Open(monitor), "ToolStripNum1"), ToolStripNum).Value)
            Next
            ' Three double-clicks gave three documents, so each monitor opened its own tab.
            Assert.Equal(3, main.SandDockManager1.Documents.Length)
        Finally
            PreferencesTests.ClearOptions()
        End Try
    End Sub

    <Fact>
    Public Sub PauseClickedDuringAScanStaysPausedAndAPausedDoubleClickWarns()
        Connect("TabsA")
        ' Each tuple holds the monitor node's text, its timer field and its pause handler.
        For Each t In {("Activity Monitors", "tmrGraph", "tbPause_Click"), ("CPU Monitor", "Timer1", "tbPause_Click"),
                       ("Connection Bubble Graph", "Timer1", "tbPause_Click"), ("User Connections", "tmrScan", "tbPause_Click")}
            Dim tab = Open(t.Item1)
            Support.Pump(200)
            Dim timer = CType(Member(tab, t.Item2), Timer), worker = CType(Member(tab, "mBkWorkerEx"), ComponentModel.BackgroundWorker)
            ' Calling Tick by hand starts a scan, so the worker is busy when pause is clicked.
            Support.Invoke(tab, t.Item2 & "_Tick", timer, EventArgs.Empty)
            Assert.True(worker.IsBusy)
            Support.Invoke(tab, t.Item3, Member(tab, "tbPause"), EventArgs.Empty)
            Assert.True(WaitFor(Function() Not worker.IsBusy))
            Support.Pump(300)
            ' Once the scan ends, the timer stays off; the monitor's name serves as the failure
            ' message.
            Assert.False(timer.Enabled, t.Item1)
        Next
        ' The last tab opened, User Connections, is active and still paused.
        Dim uc = CType(main.SandDockManager1.ActiveTabbedDocument, UserConnTab), grid = uc.kDataGridView
        Assert.True(WaitFor(Function() grid.RowCount > 0))
        grid.CurrentCell = grid.Rows(0).Cells(0)
        Support.Answer(Of Form)(DialogResult.OK)
        Support.Invoke(uc, "kDataGridView_DoubleClick", grid, EventArgs.Empty)
        ' The first recorded message is the warning that the monitor is paused.
        Assert.StartsWith("User Connection Monitor is paused!", Support.Messages.First())
    End Sub

    <Fact>
    Public Sub UserConnectionsScansAgainAfterAReadThatCannotStart()
        ' The shared script is saved here so that Finally restores it even when an assertion
        ' fails.
        Dim tab = CType(Open("User Connections"), UserConnTab), script = Common.sUserConnScriptMain
        Try
            Assert.True(WaitFor(Function() tab.lblLastUpdated.Text.StartsWith("Last Updated")))
            Support.Invoke(tab, "tbPause_Click", tab.tbPause, EventArgs.Empty)
            Dim worker = CType(Member(tab, "mBkWorkerEx"), ComponentModel.BackgroundWorker)
            ' The test waits until no scan is running, so the hand-started scans below cannot
            ' overlap a timer scan.
            Assert.True(WaitFor(Function() Not worker.IsBusy AndAlso Not CBool(Member(tab, "isExecuting"))))
            ' Each call sets the script, clears the label and ticks once. It returns True only if
            ' the label changes within 3 s.
            Dim scan = Function(sql As String)
                           Common.sUserConnScriptMain = sql
                           tab.lblLastUpdated.Text = ""
                           Support.Invoke(tab, "tmrScan_Tick", tab.tmrScan, EventArgs.Empty)
                           Return WaitFor(Function() tab.lblLastUpdated.Text <> "", 3000)
                       End Function
            ' No command text: the read fails to start, and the next scan still runs.
            Assert.False(scan(Nothing))
            Assert.True(scan(script))
        Finally
            Common.sUserConnScriptMain = script
        End Try
    End Sub

    <Fact>
    Public Sub CpuMonitorPlotsTheServersCpu()
        Dim expected As Double
        Using c = Connect("TabsA"), cmd As New SqlCommand(Common.sCPUScript, c)
            ' The expected value comes from running the same CPU script directly. The ±2 tolerance
            ' allows for CPU changing between the two reads.
            expected = CDbl(cmd.ExecuteScalar())
        End Using
        Dim tab = CType(Open("CPU Monitor"), CPUGraph)
        Assert.True(WaitFor(Function() Not String.IsNullOrEmpty(tab.KryptonHeaderGroup1.ValuesPrimary.Description)))
        Dim shown = CInt(tab.KryptonHeaderGroup1.ValuesPrimary.Heading.Split(" "c)(2).TrimEnd("%"c))
        Assert.InRange(shown, Common.FixVal(expected) - 2, Common.FixVal(expected) + 2)
        Assert.Equal(CSng(shown), tab.GraphWorkload.Value)
    End Sub

    ''' <summary>A User Connections tab that is not shown, its grid bound to two rows of made-up counters.</summary>
    Private Shared Function IdleTab() As UserConnTab
        Dim tab As New UserConnTab("SRV1", "Data Source=SRV1;Initial Catalog=master", "tag", 5, True)
        Dim table As New DataTable
        For Each c In {"SPID", "CPU", "IO", "Pages", "Minutes"} : table.Columns.Add(c, GetType(Integer)) : Next
        For Each c In {"Login", "Program", "Host", "DB", "Memory"} : table.Columns.Add(c) : Next
        ' These are the worked numbers for SPID 12: CPU 500, IO 200, Pages 280, Minutes 10 and
        ' Memory "10"; its Host is empty.
        table.Rows.Add(12, 500, 200, 280, 10, "sa", "BusyApp", "", "Sales", "10")
        table.Rows.Add(60, 50, 0, 1, 2, "web", "IdleApp", "h1", "master", "0.01")
        ' The tab is never placed on a form, so it is given its own BindingContext. Without one,
        ' the grid would build no rows from its data source.
        tab.BindingContext = New BindingContext
        CType(Member(tab, "GridBindingSource"), BindingSource).DataSource = table
        tab.kDataGridView.DataSource = Member(tab, "GridBindingSource")
        Return tab
    End Function

    <Fact>
    Public Sub FilterStringsFollowTheChosenColumnOperatorAndText()
        Using tab = IdleTab()
            Dim source = CType(Member(tab, "GridBindingSource"), BindingSource)
            ' The lambda sets the private column and operator fields and the filter text, then
            ' runs FilterSource. It returns "filter|visible rows".
            Dim filter = Function(col As String, op As String, text As String)
                             SetMember(tab, "colHeaderName", col) : SetMember(tab, "strExpress", op)
                             tab.txtFilterOn.Text = text
                             Support.Invoke(tab, "FilterSource")
                             Return If(source.Filter, "") & "|" & source.Count
                         End Function
            tab.tbFilter.CheckState = CheckState.Checked
            Assert.Equal("CPU > 100|1", filter("CPU", ">", "100"))
            ' Text that is not a number on a numeric column gives no filter, so both rows stay.
            Assert.Equal("|2", filter("CPU", ">", "abc"))
            ' The text is trimmed first. Numbers go in without quotes, and strings are quoted.
            Assert.Equal("CPU <= 50|1", filter("CPU", "<=", " 50"))
            Assert.Equal("Login = 'web'|1", filter("Login", "=", " web "))
            Assert.Equal("SPID <>12|1", filter("SPID", "<>", "12"))
            Assert.Equal("Login <> 'sa'|1", filter("Login", "<>", "sa"))
            Assert.Equal("Program like 'Busy*'|1", filter("Program", "Like", "Busy*"))
            Assert.Equal("Program Not Like 'Busy*'|1", filter("Program", "Not Like", "Busy*"))
            ' Empty text, or a non-number for SPID, clears the filter again.
            Assert.Equal("|2", filter("Program", "Like", ""))
            Assert.Equal("|2", filter("SPID", "=", "x"))
            filter("CPU", ">", "100")
            ' Unchecking the filter button drops the CPU filter, so both rows are visible again.
            tab.tbFilter.CheckState = CheckState.Unchecked
            Support.Invoke(tab, "FilterSource")
            Assert.Equal(2, source.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ResourceUsageCostRatesTheCurrentRow()
        Using tab = IdleTab()
            tab.kDataGridView.CurrentCell = tab.kDataGridView.Rows(0).Cells(0)
            ' An empty Host is reported as UnKnown. An SPID below 50 shows "SPID less than 50" in
            ' place of its SQL.
            Dim html = CStr(Support.Invoke(tab, "ConsumerStats", "12"))
            Assert.Contains("SQL Server:SRV1</font></b><br>SPID:12<br>Login:sa<br>Program:BusyApp<br>Host:UnKnown<br>Database:Sales<br>", html)
            Assert.Contains("CPU Usage: 500<br>I/O Usage: 200<br>Memory Usage in mb: 10<br>Pages used in Cache: 280<br>", html)
            Assert.Contains("SQL Code:</font></b><br>SPID less than 50<br>", html)
            ' 500 + 200 + 10 + 280 + 10 minutes = 1000 -> 1.0 x 1.064 x 4.256 (6 to 10 minutes).
            Assert.Contains("Resource Usage Cost: 4.528384 (Low)", html)
            ' The expected values fit this rule: (minutes + CPU) / 1000 × 1.064 × a minutes
            ' factor, where the factor is 2.128 at 0 or −4, 6.384 at 15 and 8.512 at 25. For
            ' example, 25 + 1000 = 1025 gives 1.025 × 1.064 × 8.512 = 9.2831872.
            Dim rate = Function(mins As Integer, cpu As Decimal) CStr(Support.Invoke(tab, "GenerateConsumedResources", mins, cpu, 0D, 0D, 0D))
            Assert.Equal("2.264192", rate(0, 1000D))
            Assert.Equal("2.264192", rate(-4, 1004D))
            Assert.Equal("6.792576", rate(15, 985D))
            Assert.Equal("9.2831872", rate(25, 1000D))
        End Using
        ' Zero or a negative cost gives "0". The asserted bands are Low at 0.5, Moderate at 848,
        ' High at 2541 and Heavy at 3000.
        Assert.Equal("0", Common.RUC_Scale(0))
        Assert.Equal("0", Common.RUC_Scale(-3))
        Assert.Equal("(Low)", Common.RUC_Scale(0.5))
        Assert.Equal("(Moderate)", Common.RUC_Scale(848))
        Assert.Equal("(High)", Common.RUC_Scale(2541))
        Assert.Equal("(Heavy)", Common.RUC_Scale(3000))
        ' A decimal comma in the user's culture is not read as a thousands separator.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            ' If the comma were dropped, 1000.5 would read as 10005, which is above 3000 and so
            ' Heavy.
            Assert.Equal("(Moderate)", Common.RUC_Scale(1000.5))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub SavedColumnLayoutIsAppliedOnceUpToABadEntry()
        Using tab = IdleTab()
            Dim col = Function(n As String) tab.kDataGridView.Columns(n)
            SetMember(tab, "blnCol", True)
            ' Login gets width 150 at index 0, and CPU's width of 0 leaves it at 30. The
            ' unreadable width "x" stops the pass, so the SPID entry after it is never applied.
            SetMember(tab, "sColDisplayValues", "Name=Login~Width=150!Index=0,Name=CPU~Width=0!Index=1,Name=IO~Width=x!Index=2,Name=SPID~Width=99!Index=0")
            Support.Invoke(tab, "SetColInfo")
            Assert.Equal(150, col("Login").Width)
            Assert.Equal(30, col("CPU").Width)
            Assert.NotEqual(99, col("SPID").Width)
            ' A second call changes nothing, because the layout is applied only once.
            SetMember(tab, "sColDisplayValues", "Name=Login~Width=40!Index=5")
            Support.Invoke(tab, "SetColInfo")
            Assert.Equal(150, col("Login").Width)
        End Using
    End Sub

    <Fact>
    Public Sub FinalValuesAreScaledAndOddResultsGiveZero()
        ' These results fit dividing by 10 until the value is at most 100, then taking a whole
        ' number: 123456 becomes 12.3456, then 12. Values below 1 give 0.
        Assert.Equal(0, Common.FixVal(-5))
        Assert.Equal(0, Common.FixVal(0.5))
        Assert.Equal(50, Common.FixVal(50.4))
        Assert.Equal(25, Common.FixVal(250))
        Assert.Equal(50, Common.FixVal(5000))
        Assert.Equal(12, Common.FixVal(123456))
        Dim conn = "Data Source=" & Support.SqlServer & ";Initial Catalog=master;User ID=" & Support.SqlLogin & ";Password=" & Support.SqlPassword
        ' A fresh GUID goes in on each call. NULL, empty text, text, no row and a failing query
        ' all give 0.
        Dim value = Function(sql As String) Common.GlobalGetFinalValue(conn, Guid.NewGuid.ToString, sql, "test")
        Assert.Equal(42, value("SELECT 42"))
        Assert.Equal(50, value("SELECT 5000"))
        Assert.Equal(0, value("SELECT NULL"))
        Assert.Equal(0, value("SELECT ''"))
        Assert.Equal(0, value("SELECT 'abc'"))
        Assert.Equal(0, value("SELECT 7 WHERE 1 = 0"))
        Assert.Equal(0, value("SELECT x FROM no_such_table"))
        ' The failed query's exception is kept in Common.GlobalSqlException. It is reset here so
        ' that later tests do not see it.
        Assert.NotNull(Common.GlobalSqlException)
        Common.GlobalSqlException = Nothing
    End Sub
End Class
