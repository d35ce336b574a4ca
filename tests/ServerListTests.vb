Imports System.Text.RegularExpressions
Imports Dramevio

' Jobs 2, 3, 4 and 16: register a server, reload the list, a server's context menu (refresh, copy,
' remove), exit saves the list; then the checks they rest on.
Public Class ServerListTests
    Implements IDisposable

    ''' <summary>
    ''' Each test deletes this file before and after it runs, so no test sees another test's server
    ''' list.
    ''' </summary>
    Private ReadOnly listPath As String = Common.SrvConfigPath
    ''' <summary>
    ''' This is the string the program is expected to build for a SQL login; clipboard copy and
    ''' reload are compared against it.
    ''' </summary>
    Private ReadOnly conn As String = "Data Source=" & Support.SqlServer & ";Initial Catalog=master;User ID=" & Support.SqlLogin & ";Password=" & Support.SqlPassword
    ''' <summary>
    ''' The pattern matches a label that ends in the server name followed by a version beginning
    ''' with 10, in parentheses. Seeded entries read "(9.0)" instead, so a match shows the label
    ''' came from the live server.
    ''' </summary>
    Private ReadOnly versionLabel As String = Regex.Escape(Support.SqlServer) & " \(10\.[0-9.]+\)$"

    Public Sub New()
        File.Delete(listPath)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Support.StopAnswering()
        File.Delete(listPath)
    End Sub

    ''' <summary>Writes the saved list as the program does: a root and one server node per name, labelled "NAME (9.0)".</summary>
    Private Sub SeedList(ParamArray servers() As String)
        ' The tree is never shown; it only feeds TreeViewDataAccess, and the result is encrypted
        ' with the machine key and written as UTF-16, the same encoding the tests read back with.
        Dim tree As New TreeView
        Dim root As New zNode With {.Text = "SQL Servers", .Tag = "root", .ConnectionString = "--", .SQLServer = "--"}
        For Each s In servers
            ' Each connection string is conn with the name swapped, so only an entry named
            ' Support.SqlServer can reach a live server.
            root.Nodes.Add(New zNode With {.Text = s & " (9.0)", .Tag = "ss", .MajorVersion = 9, .SQLServer = s, .ConnectionString = conn.Replace(Support.SqlServer, s)})
        Next
        tree.Nodes.Add(root)
        File.WriteAllText(listPath, safeNativeMethods.Encrypt(safeNativeMethods.KeyType.MachineKey, TreeViewDataAccess.SaveToHashTableTreeViewData(tree)), Text.Encoding.Unicode)
    End Sub

    ''' <summary>Server-tree menu -> Register SQL Server, with frmReg filled in and saved.</summary>
    Private Sub Register(main As frmMain, server As String, uid As String, pwd As String, Optional win As Boolean = False)
        ' The answer is registered before the menu handler runs, because the handler opens the
        ' dialog and waits on it.
        Support.Answer(Of frmReg)(DialogResult.OK,
            Sub(f)
                f.chkWinAuth.Checked = win
                f.txtServer.Text = server : f.txtUID.Text = uid : f.txtPassword.Text = pwd
                f.btnSave.PerformClick()
            End Sub)
        Support.Invoke(main, "KryptonContextMenuItem2_Click", main, EventArgs.Empty)
    End Sub

    Private Function Servers(main As frmMain) As TreeNodeCollection
        Return main.XTree.Nodes(0).Nodes
    End Function

    Private Sub RightClick(main As frmMain, node As TreeNode)
        node.EnsureVisible()
        Dim b = node.Bounds
        ' A right-button MouseUp a few pixels inside the node, at half its height, makes the menu
        ' items clicked next act on this node; EnsureVisible above gives Bounds real coordinates.
        Support.Invoke(main, "XTree_MouseUp", main.XTree, New MouseEventArgs(MouseButtons.Right, 1, b.X + 2, b.Y + b.Height \ 2, 0))
    End Sub

    <Fact>
    Public Sub RegisterAddsTheServerWithItsMonitorsAndSavesTheList()
        Using main = Support.OpenMain()
            Register(main, Support.SqlServer, Support.SqlLogin, Support.SqlPassword)
            ' No message means registration ran without an error.
            Assert.Empty(Support.Messages)
            Dim server = CType(Servers(main)(0), zNode)
            Assert.Matches(versionLabel, server.Text)
            Assert.Equal(10, server.MajorVersion)
            Assert.Equal(Support.SqlServer, server.SQLServer)
            Dim live = server.Nodes(0)
            Assert.Equal("Live Monitoring", live.Text)
            Assert.Equal({"Activity Monitors", "User Connections", "Database Activity", "Connection Bubble Graph", "CPU Monitor"},
                         live.Nodes.Cast(Of zNode).Select(Function(n) n.Text))
            ' Every monitor node carries the server's own connection string.
            Assert.All(live.Nodes.Cast(Of zNode), Sub(n) Assert.Equal(server.ConnectionString, n.ConnectionString))
            Dim raw = File.ReadAllText(listPath, Text.Encoding.Unicode)
            ' Neither the password nor the monitor label text appears in the raw file.
            Assert.DoesNotContain(Support.SqlPassword, raw)
            Assert.DoesNotContain("Live Monitoring", raw)
            main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ReloadPutsTheSavedListBack()
        SeedList("SRV1", "SRV2")
        Using main = Support.OpenMain()
            ' The first server is removed only in memory, so the reload below is shown to come
            ' from the file rather than from the live tree.
            Servers(main)(0).Remove()
            Support.Invoke(main, "KryptonContextMenuItem1_Click", main, EventArgs.Empty)
            Assert.Equal({"SRV1 (9.0)", "SRV2 (9.0)"}, Servers(main).Cast(Of TreeNode).Select(Function(n) n.Text))
            main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ServerMenuRefreshesCopiesAndRemovesTheRightClickedServer()
        ' Only the second entry names the real server, so a refresh of it can reach the database.
        SeedList("OTHER", Support.SqlServer)
        Using main = Support.OpenMain()
            RightClick(main, Servers(main)(1))
            ' The refresh replaces the seeded "(9.0)" label with the live version.
            main.RefreshConnectionInformationToolStripMenuItem.PerformClick()
            Assert.Matches(versionLabel, Servers(main)(1).Text)

            Support.Answer(Of Form)(DialogResult.OK)
            RightClick(main, Servers(main)(1))
            main.mnuCopyConnectionStr.PerformClick()
            ' The copy places the seeded string for the real server on the clipboard and shows
            ' exactly one confirmation.
            Assert.Equal(conn, Clipboard.GetText())
            Assert.Equal({"Connection String has been copied to Clipboard"}, Support.Messages)

            ' No keeps the server; the tree is reloaded from the file, which holds the refreshed label.
            Support.Answer(Of Form)(DialogResult.No)
            RightClick(main, Servers(main)(1))
            main.RemoveThisSQLServerToolStripMenuItem.PerformClick()
            ' Only the prompt was shown, and it names the server with its refreshed 10.x label.
            Assert.Equal(1, Support.Messages.Count)
            Assert.StartsWith("Remove " & Support.SqlServer & " (10.", Support.Messages(0))
            Assert.Equal(2, Servers(main).Count)
            Assert.Matches(versionLabel, Servers(main)(1).Text)

            ' Yes removes the server, leaving only OTHER.
            Support.Answer(Of Form)(DialogResult.Yes)
            RightClick(main, Servers(main)(1))
            main.RemoveThisSQLServerToolStripMenuItem.PerformClick()
            Assert.Equal({"OTHER (9.0)"}, Servers(main).Cast(Of TreeNode).Select(Function(n) n.Text))
            main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ExitSavesTheListAndTheNextStartLoadsIt()
        SeedList("SRV1", Support.SqlServer)
        Using main = Support.OpenMain()
            ' Deleting the file after start shows that Exit writes it anew, rather than the seeded
            ' file surviving.
            File.Delete(listPath)
            main.mnuExit.PerformClick()
            Assert.True(File.Exists(listPath))
        End Using
        Using main = Support.OpenMain()
            ' The next start shows the saved labels and connection strings just as they were
            ' written.
            Assert.Equal({"SRV1 (9.0)", Support.SqlServer & " (9.0)"}, Servers(main).Cast(Of TreeNode).Select(Function(n) n.Text))
            Assert.Equal(conn, CType(Servers(main)(1), zNode).ConnectionString)
            main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub RegistrationStopsBadInputWithItsMessage()
        SeedList(Support.SqlServer)
        ' At the end this copy shows that no failed attempt rewrote the file.
        Dim saved = File.ReadAllText(listPath, Text.Encoding.Unicode)
        ' Once the replacement takes effect, the text differs from the registered name, so it
        ' passes the uniqueness check and reaches the connection attempt.
        Dim other = Support.SqlServer.Replace("127.0.0.1", "localhost")
        Using main = Support.OpenMain()
            ' Each case gives server, login, password and "win" for Windows authentication, plus
            ' the one message expected. The upper-case copy of the registered name is refused, so
            ' the uniqueness check ignores case.
            For Each c In {({"", Support.SqlLogin, Support.SqlPassword, ""}, "Please provide a SQL Server!"),
                           ({other, "", "", ""}, "Please provide a login or use Windows Authorization"),
                           ({Support.SqlServer.ToUpperInvariant, Support.SqlLogin, Support.SqlPassword, ""}, "Server names must be unique"),
                           ({other, Support.SqlLogin, "wrong", ""}, "SQL Server is not responding or is offline"),
                           ({other, "", "", "win"}, "SQL Server is not responding or is offline")}
                Dim a = c.Item1
                Register(main, a(0), a(1), a(2), a(3) = "win")
                Assert.Equal({c.Item2}, Support.Messages)
            Next
            ' None of the refused attempts added a node.
            Assert.Equal(1, Servers(main).Count)
            Assert.Equal(saved, File.ReadAllText(listPath, Text.Encoding.Unicode))
            main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub VersionLookupsGiveTheCodesRegistrationActsOn()
        Dim bad = conn.Replace(Support.SqlPassword, "wrong")
        Using main = Support.OpenMain()
            ' For the live server, the major version is 10. A failed login gives -200 and an empty
            ' string gives 0. RetrieveSQLVersion mirrors this with the full text, "200" and "".
            Assert.Equal(10, Common.GetSQLVersion(conn))
            Assert.Equal(-200, Common.GetSQLVersion(bad))
            Assert.Equal(0, Common.GetSQLVersion(""))
            Assert.Matches("^10\.[0-9.]+$", Common.RetrieveSQLVersion(conn))
            Assert.Equal("200", Common.RetrieveSQLVersion(bad))
            Assert.Equal("", Common.RetrieveSQLVersion(""))
            ' An error that an earlier query left behind does not fail a later lookup.
            Dim failed As New DataSet
            ' The failing query runs once before each kind of lookup, so both GetSQLVersion and
            ' RetrieveSQLVersion are checked straight after a failure.
            Common.ExecuteTheDamnQuery("x", "SELECT 1", bad, failed, "", "")
            Assert.Equal(10, Common.GetSQLVersion(conn))
            Common.ExecuteTheDamnQuery("x", "SELECT 1", bad, failed, "", "")
            Assert.Matches("^10\.[0-9.]+$", Common.RetrieveSQLVersion(conn))
            ' AddNewServerToTree refuses a version below 7 (with a message) and an unreadable server (without).
            Support.Answer(Of Form)(DialogResult.OK)
            Support.Invoke(main, "AddNewServerToTree", "SRV", conn, 6)
            Assert.Equal({"MajorVersion is out of range: AddNewServerToTree"}, Support.Messages)
            ' A good version with a bad connection adds no message; the count stays at the one
            ' from the call above, and no node is added.
            Support.Invoke(main, "AddNewServerToTree", "SRV", bad, 10)
            Assert.Equal(1, Support.Messages.Count)
            Assert.Empty(Servers(main))
            ' Only a readable server with version 7 or above is added, and the call returns True.
            Assert.True(CBool(Support.Invoke(main, "AddNewServerToTree", "SRV", conn, 10)))
            Assert.Equal(1, Servers(main).Count)
            main.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ConnectionStringsAreBuiltAndChecked()
        ' BuildConnString is private and Shared, so it is reached by reflection, with Nothing as
        ' the target and the four arguments in order.
        Dim build = Function(s As String, useWin As Boolean, u As String, p As String) CStr(GetType(frmMain).GetMethod("BuildConnString",
                        Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, New Object() {s, useWin, u, p}))
        Dim sql = build("SRV", False, "u", "p")
        Dim b As New Data.SqlClient.SqlConnectionStringBuilder(sql)
        ' A SQL-login string names master as its initial catalog.
        Assert.Equal({"SRV", "master", "u", "p"}, New String() {b.DataSource, b.InitialCatalog, b.UserID, b.Password})
        Assert.True(frmMain.IsValidSQLConnectionString(sql))
        ' Windows authentication gives Trusted_Connection=yes and no User ID, even though a user
        ' and password are passed.
        Dim win = build("SRV", True, "u", "p")
        Assert.Contains("Trusted_Connection=yes", win)
        Assert.DoesNotContain("User ID", win)
        Assert.True(frmMain.IsValidSQLConnectionString(win))
        ' A SQL login missing either the user or the password is refused, as is an empty data
        ' source with either kind of authentication.
        Assert.False(frmMain.IsValidSQLConnectionString(build("SRV", False, "", "p")))
        Assert.False(frmMain.IsValidSQLConnectionString(build("SRV", False, "u", "")))
        Assert.False(frmMain.IsValidSQLConnectionString(build("", False, "u", "p")))
        Assert.False(frmMain.IsValidSQLConnectionString(build("", True, "", "")))
        ' A string holding only a data source and Trusted_Connection is refused, although the
        ' built Windows string above passes.
        Assert.False(frmMain.IsValidSQLConnectionString("Data Source=SRV;Trusted_Connection=yes"))
        ' Text that is not a connection string gives False.
        Assert.False(frmMain.IsValidSQLConnectionString("not a connection string"))
    End Sub

    <Fact>
    Public Sub NodeNameExistsFindsANameInTheTreeAndItsGroups()
        Dim root As New zNode With {.Text = "SQL Servers"}
        Assert.False(TreeSupport.NodeNameExists(root, "SRV1"))
        root.Nodes.Add(New zNode With {.Text = "SRV1 (10.0.1600.22)"})
        Dim group As New zNode With {.Text = "Group"}
        group.Nodes.Add(New zNode With {.Text = "127.0.0.1,1433 (9.00.1)"})
        root.Nodes.Add(group)
        ' The match ignores case and reaches servers nested under a group; a name containing a
        ' comma, such as host,port, also matches.
        Assert.True(TreeSupport.NodeNameExists(root, "srv1"))
        Assert.True(TreeSupport.NodeNameExists(root, "127.0.0.1,1433"))
        ' A bare prefix of a name does not match, nor does a label without a version part, such as
        ' the group's, even by its full text.
        Assert.False(TreeSupport.NodeNameExists(root, "SRV"))
        Assert.False(TreeSupport.NodeNameExists(root, "Group"))
        Assert.False(TreeSupport.NodeNameExists(root, Nothing))
    End Sub

    <Fact>
    Public Sub TheListIsSavedEncryptedAndLoadsBackWithItsConnections()
        Using main = Support.OpenMain()
            ' With no list on disk, saving the tree as it opens writes no file.
            Support.Invoke(main, "QuickSaveTreeList")
            Assert.False(File.Exists(listPath))
            Dim root As New zNode With {.Text = "SQL Servers", .Tag = "root", .ConnectionString = "--", .SQLServer = "--"}
            root.Nodes.Add(New zNode With {.Text = "SRV1 (10.0)", .Tag = "ss", .MajorVersion = 10, .SQLServer = "SRV1", .ConnectionString = conn})
            main.XTree.Nodes.Add(root)
            Support.Invoke(main, "QuickSaveTreeList")
            Dim raw = File.ReadAllText(listPath, Text.Encoding.Unicode)
            ' Neither the server name nor the password is readable in the raw file.
            Assert.DoesNotContain("SRV1", raw)
            Assert.DoesNotContain(Support.SqlPassword, raw)
            ' The tree is cleared so that everything shown after the load comes from the file.
            main.XTree.Nodes.Clear()
            Support.Invoke(main, "QuickLoadTree")
            Dim r = CType(main.XTree.Nodes(0), zNode), s = CType(r.Nodes(0), zNode)
            ' Text, Tag, ConnectionString and SQLServer survive the round trip for both the root
            ' and the server, and MajorVersion is checked below.
            Assert.Equal({"SQL Servers", "root", "--", "--"}, New String() {r.Text, CStr(r.Tag), r.ConnectionString, r.SQLServer})
            Assert.Equal({"SRV1 (10.0)", "ss", conn, "SRV1"}, New String() {s.Text, CStr(s.Tag), s.ConnectionString, s.SQLServer})
            Assert.Equal(10, s.MajorVersion)
            main.Close()
        End Using
    End Sub
End Class
