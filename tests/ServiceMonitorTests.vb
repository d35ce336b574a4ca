Imports Dramevio

' Job 14: Tools > SQL Service Monitor. Configure writes ServiceMonitor.txt; Start Monitoring opens
' the ServiceTab listing the SQL services of each machine, read through the ServiceController
' stand-in from services.txt beside the program (both files in the test bin folder).
Public Class ServiceMonitorTests

    ''' <summary>
    ''' Folder is the directory of the program's assembly, so both text files sit beside the program
    ''' that reads them.
    ''' </summary>
    Private Shared ReadOnly Folder As String = Path.GetDirectoryName(GetType(ServiceTab).Assembly.Location)
    Private Shared ReadOnly ServicesFile As String = Path.Combine(Folder, "services.txt")
    Private Shared ReadOnly MonitorFile As String = Path.Combine(Folder, "ServiceMonitor.txt")

    ''' <summary>
    ''' WriteAllLines replaces the whole file, so a second call swaps in a new service list rather
    ''' than adding to it; the LoadServices test relies on this to change a status between two
    ''' loads.
    ''' </summary>
    Private Shared Sub Services(ParamArray lines() As String)
        File.WriteAllLines(ServicesFile, lines)
    End Sub

    ''' <summary>
    ''' Clearing first means only the machines named here are monitored; each key is a machine name
    ''' and the value is just the current time as text.
    ''' </summary>
    Private Shared Sub Monitor(ParamArray machines() As String)
        Common.htServersToMonitor.Clear()
        For Each m In machines
            Common.htServersToMonitor.Add(m, Now.ToString)
        Next
    End Sub

    ''' <summary>
    ''' The answering timer is stopped first so it cannot answer forms opened by a later test;
    ''' deleting both files and emptying the machine list lets the next test start with no
    ''' configuration.
    ''' </summary>
    Private Shared Sub CleanUp()
        Support.StopAnswering()
        File.Delete(ServicesFile)
        File.Delete(MonitorFile)
        Common.htServersToMonitor.Clear()
    End Sub

    ''' <summary>
    ''' Joins each row's values with "|", so a row of DBHOST1, SQL Server (MSSQLSERVER) and Running
    ''' becomes "DBHOST1|SQL Server (MSSQLSERVER)|Running", the same shape as a services.txt line.
    ''' </summary>
    Private Shared Function Rows(table As DataTable) As String()
        Return table.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray()
    End Function

    Private Shared Sub Click(form As Form, text As String)
        ' Single throws when no button or more than one button has this caption, so a renamed or
        ' duplicated button fails here.
        form.Controls.OfType(Of Button).Single(Function(b) b.Text = text).PerformClick()
    End Sub

    <Fact>
    Public Sub ConfigureThenStartMonitoringListsTheSqlServices()
        ' Print Spooler has no "SQL" in its name and must not reach the grid, while DBHOST2's
        ' stopped agent must.
        Services("DBHOST1|SQL Server (MSSQLSERVER)|Running", "DBHOST1|Print Spooler|Running",
                 "DBHOST2|SQL Server Agent (SQLEXPRESS)|Stopped")
        ' With no ServiceMonitor.txt, Start Monitoring is expected to stay disabled until
        ' Configure writes the file.
        File.Delete(MonitorFile)
        ' Records whether the server list file already existed, so the Finally block deletes it
        ' only when this test created it.
        Dim treeSaved = File.Exists(Common.SrvConfigPath)
        Try
            ' For a Dialog2 the handler only closes it. On frmServerService it adds three
            ' machines, removes index 1, the second one added (OLDBOX), and saves, leaving the two
            ' lines checked after Configure.
            Support.Answer(Of Form)(DialogResult.OK,
                Sub(f)
                    If TypeOf f Is Dialog2 Then f.Close()
                    If TypeOf f IsNot frmServerService Then Return
                    For Each m In {"DBHOST1", "OLDBOX", "DBHOST2"}
                        f.Controls.OfType(Of TextBox).Single().Text = m
                        Click(f, "Add")
                    Next
                    f.Controls.OfType(Of ListBox).Single().SelectedIndex = 1
                    Click(f, "Remove")
                    Click(f, "Save")
                End Sub)
            Using main As New frmMain
                main.Show()
                ' Lets the main window finish its load work before its menu handlers are called.
                Support.Pump(300)
                ' Opening the SQL Service Monitor menu re-evaluates Start Monitoring, which stays
                ' off while no monitor file exists.
                Support.Invoke(main, "SQLServiceMonitorToolStripMenuItem_Click", main, EventArgs.Empty)
                Assert.False(main.StartMonitoringToolStripMenuItem.Enabled)
                Support.Invoke(main, "ConfigureToolStripMenuItem_Click", main, EventArgs.Empty)
                Assert.Equal({"DBHOST1", "DBHOST2"}, File.ReadAllLines(MonitorFile))
                ' Reopening the menu after Configure finds the file and enables Start Monitoring.
                Support.Invoke(main, "SQLServiceMonitorToolStripMenuItem_Click", main, EventArgs.Empty)
                Assert.True(main.StartMonitoringToolStripMenuItem.Enabled)
                Support.Invoke(main, "StartMonitoringToolStripMenuItem_Click", main, EventArgs.Empty)
                Dim tab = Assert.IsType(Of ServiceTab)(main.TheTabPage)
                ' Gives the new tab time for its first load to fill the grid.
                Support.Pump(200)
                ' The grid cells are joined with "|" the same way as Rows, so the Print Spooler
                ' row must be absent and both SQL rows present in this order.
                Assert.Equal({"DBHOST1|SQL Server (MSSQLSERVER)|Running", "DBHOST2|SQL Server Agent (SQLEXPRESS)|Stopped"},
                             tab.ServiceGrid.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))).ToArray())
                ' No message box means the load raised no error.
                Assert.Empty(Support.Messages)
                main.Close()
            End Using
        Finally
            CleanUp()
            If Not treeSaved Then File.Delete(Common.SrvConfigPath)
        End Try
    End Sub

    <Fact>
    Public Sub ReadInServersTakesOneMachinePerLine()
        Try
            Support.Answer(Of Form)(DialogResult.OK)
            ' A stale entry is planted to show that a failed read still leaves the list empty.
            Monitor("STALE")
            File.Delete(MonitorFile)
            Assert.False(Common.ReadInServers())
            Assert.Empty(Common.htServersToMonitor)
            ' The missing file is reported in one message that points the user to the Configure
            ' menu.
            Assert.Contains("Go to Tools\SQL Service Monitor\Configure", Assert.Single(Support.Messages))

            ' Five lines hold an exact repeat, a case variant and a blank line.
            File.WriteAllLines(MonitorFile, {"DBHOST1", "dbhost1", "DBHOST1", "", "DBHOST2"})
            Assert.True(Common.ReadInServers())
            ' Five lines give four keys: the exact repeat collapses, "dbhost1" stays separate
            ' because keys differ by case, and the blank line becomes an empty key. Ordinal
            ' ordering puts "" before the upper-case names and "dbhost1" last.
            Assert.Equal({"", "DBHOST1", "DBHOST2", "dbhost1"}, Common.htServersToMonitor.Keys.Cast(Of String).OrderBy(Function(k) k, StringComparer.Ordinal).ToArray())
            ' A successful read adds no message, so only the earlier one remains.
            Assert.Single(Support.Messages)
        Finally
            CleanUp()
        End Try
    End Sub

    <Fact>
    Public Sub LoadServicesKeepsNamesWithSqlOrLowerSqlAndReadsThemAgain()
        Try
            ' Only "SQL" or all-lower "sql" qualify: "mysql daemon" stays, "MySql Other" and Print
            ' Spooler go, and DBHOST2 is not monitored at all.
            Services("DBHOST1|SQL Server (MSSQLSERVER)|Running", "DBHOST1|mysql daemon|Paused",
                     "DBHOST1|MySql Other|Running", "DBHOST1|Print Spooler|Running", "DBHOST2|SQL Server Browser|StopPending")
            Monitor("DBHOST1")
            Using checker As New ServiceStatusChecker
                Assert.Equal({"DBHOST1|SQL Server (MSSQLSERVER)|Running", "DBHOST1|mysql daemon|Paused"}, Rows(checker.LoadServices()))
                ' The second load rereads the file, so the Running-to-Stopped change shows up.
                Services("DBHOST1|SQL Server (MSSQLSERVER)|Stopped", "DBHOST1|mysql daemon|Paused")
                Assert.Equal({"DBHOST1|SQL Server (MSSQLSERVER)|Stopped", "DBHOST1|mysql daemon|Paused"}, Rows(checker.LoadServices()))
                Assert.False(checker.HasError)
            End Using
        Finally
            CleanUp()
        End Try
    End Sub

    <Fact>
    Public Sub LoadServicesStopsAtAMachineItCannotRead()
        Try
            Services("DBHOST1|SQL Server (MSSQLSERVER)|Running", "DBHOST2|SQL Server Agent|Sleeping")
            Using checker As New ServiceStatusChecker
                ' Each case pairs the machines to monitor with the start of the expected error: an
                ' unknown machine, a good machine followed by a name with a backslash, and a
                ' status the loader does not recognise.
                For Each c In {({"NOWHERE"}, "Cannot open Service Control Manager on computer 'NOWHERE'"),
                               ({"DBHOST1", "a\b"}, "MachineName has invalid syntax:(a\b)"),
                               ({"DBHOST2"}, "Unknown status 'Sleeping'")}
                    Monitor(c.Item1)
                    ' A failure returns Nothing rather than a partial table, so DBHOST1's rows
                    ' read before "a\b" are not returned.
                    Assert.Null(checker.LoadServices())
                    Assert.True(checker.HasError)
                    Assert.StartsWith(c.Item2, checker.ErrorString)
                Next
            End Using

            ' The tab shows the message and stops refreshing.
            Monitor("NOWHERE")
            ' Answers the error message box the tab raises when a load fails.
            Support.Answer(Of Form)(DialogResult.OK)
            Using tab As New ServiceTab("t")
                ' Its first load, run by the designer's Colorize, already failed: the tab starts paused.
                Assert.False(tab.Timer1.Enabled)
                ' Drops the message from the first failed load, so only the message from the
                ' refresh is counted.
                Support.Messages.Clear()
                ' The timer is switched back on so the failing refresh can be seen switching it
                ' off again.
                tab.Timer1.Enabled = True
                Support.Invoke(tab, "tbRefresh_Click", tab, EventArgs.Empty)
                Assert.StartsWith("Cannot open Service Control Manager on computer 'NOWHERE'", Assert.Single(Support.Messages))
                Assert.False(tab.Timer1.Enabled)
                Assert.Equal("Paused", tab.tbMessage.Text)
            End Using
        Finally
            CleanUp()
        End Try
    End Sub

    <Fact>
    Public Sub ColorizeColoursStatusCellsUntilSwitchedOff()
        Try
            ' One row per status gives one colour each.
            Services("DBHOST1|SQL Server (MSSQLSERVER)|Stopped", "DBHOST1|SQL Server Agent|Paused", "DBHOST1|SQL Browser|Running")
            Monitor("DBHOST1")
            ' The tab is hosted in a shown form so its grid exists and its first load runs.
            Using f As New Form, tab As New ServiceTab("t")
                f.Controls.Add(tab)
                f.Show()
                Support.Pump(200)
                ' Builds a formatting event for column 2 (status) of a row, with a fresh style,
                ' and returns the back colour the handler set; Color.Empty means the handler left
                ' it unset.
                Dim colour = Function(row As Integer)
                                 Dim e As New DataGridViewCellFormattingEventArgs(2, row, tab.ServiceGrid.Rows(row).Cells(2).Value, GetType(String), New DataGridViewCellStyle)
                                 Support.Invoke(tab, "ServiceGrid_CellFormatting", tab.ServiceGrid, e)
                                 Return e.CellStyle.BackColor
                             End Function
                ' Stopped, Paused and Running map to red, yellow and dark sea green.
                Assert.Equal({Color.Red, Color.Yellow, Color.DarkSeaGreen}, {colour(0), colour(1), colour(2)})
                ' The first click switches colouring off and the second switches it back on.
                tab.tbColorize.PerformClick()
                Assert.Equal(Color.Empty, colour(0))
                tab.tbColorize.PerformClick()
                Assert.Equal(Color.Red, colour(0))
            End Using
        Finally
            CleanUp()
        End Try
    End Sub
End Class
