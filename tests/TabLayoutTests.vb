Imports System.Xml
Imports System.Xml.Linq
Imports Dramevio
Imports TD.SandDock

' Jobs 10 and 11: tab management (tab menu, close all, tiling, active tab list, server tree, status
' bar) and saving and restoring the layout; then the rules they rest on.
Public Class TabLayoutTests
    Implements IDisposable

    ''' <summary>
    ''' Connects to the server at Support.SqlServer with a SQL login, used by every monitor tab
    ''' these tests open.
    ''' </summary>
    Private ReadOnly conn As String = "Data Source=" & Support.SqlServer & ";Initial Catalog=master;User ID=" & Support.SqlLogin & ";Password=" & Support.SqlPassword
    ''' <summary>
    ''' The saved-layout files under res are deleted before and after each test, so no saved layout
    ''' passes from one test to another.
    ''' </summary>
    Private ReadOnly resFiles As String() = {"savedlayout.xsd", "savedlayout.xml", "savedlayoutBase.xml"}

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test and Dispose after
    ''' it.
    ''' </summary>
    Public Sub New()
        DeleteRes()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Support.StopAnswering()
        DeleteRes()
        File.Delete(Common.SrvConfigPath)
    End Sub

    Private Sub DeleteRes()
        For Each f In resFiles
            File.Delete(Path.Combine(Application.StartupPath, "res", f))
        Next
    End Sub

    ''' <summary>Opens Activity Monitors, CPU Monitor and Database Activity for server S1, as the tree does.</summary>
    Private Sub OpenMonitors(main As frmMain)
        ' The tag's part after the last backslash names the monitor; the pump afterwards lets the
        ' three tabs open and lay out.
        main.AddNewGraphTab("t\Activity Monitors", "S1", conn, "", 0, False)
        main.AddNewCPUTab("t\CPU Monitor", "S1", conn, "", 0, False)
        main.AddNewDatabaseActivityTab("t\Database Activity", "S1", conn, "", 0, False)
        Support.Pump(300)
    End Sub

    ''' <summary>The document area's arrangement: H(...)/V(...) for splits, the tab count for a tab group.</summary>
    Private Shared Function Shape(main As frmMain) As String
        ' Reads the dock manager's layout XML and starts the walk from its first element.
        Return Shape(XElement.Parse(main.SandDockManager1.GetLayout()).Elements.First)
    End Function

    Private Shared Function Shape(x As XElement) As String
        If x.Name = "Document" Then Return CStr(x.Elements("Control").Count)
        ' A split becomes H or V with its children in order. For example, two vertical splits of
        ' two single-tab groups inside a horizontal split give "H(V(1,1),V(1,1))".
        Return If(x.@SplitMode = "Vertical", "V", "H") & "(" & String.Join(",", x.Elements.Select(Function(k) Shape(k))) & ")"
    End Function

    Private Shared Sub Click(main As frmMain, handler As String)
        ' The main window is passed as sender, and the pump lets the dock manager redo its layout
        ' before the result is read.
        Support.Invoke(main, handler, main, EventArgs.Empty)
        Support.Pump(100)
    End Sub

    <Fact>
    Public Sub TabsAreTiledListedClosedAndTheServerTreeComesBack()
        Dim main = Support.OpenMain()
        Try
            OpenMonitors(main)
            main.AddNewBubbleTab("Connection Bubble Graph", "t\Connection Bubble Graph", "S1", conn, "", 0, False)
            Support.Pump(300)
            Dim docs = main.SandDockManager1.Documents
            Assert.Equal(4, docs.Length)
            ' The status bar names the server and feature of the latest tab.
            Assert.Equal("S1\Connection Bubble Graph", main.Panel0.Text)

            ' Horizontal tiling of four tabs makes two rows of two, vertical makes four columns,
            ' and merging puts all four tabs in one group.
            Click(main, "HortToolStripMenuItem_Click")
            Assert.Equal("H(V(1,1),V(1,1))", Shape(main))
            Click(main, "VerticalToolStripMenuItem_Click")
            Assert.Equal("V(1,1,1,1)", Shape(main))
            Click(main, "MergeToolStripMenuItem_Click")
            Assert.Matches("^[HV]\(4\)$", Shape(main))

            ' The active tab list: clicking an entry activates that tab, and the status bar names it.
            Dim item = CType(Activator.CreateInstance(GetType(frmMain).GetNestedType("ActiveFileMenuItem", Reflection.BindingFlags.NonPublic), docs(1)), MenuItem)
            item.PerformClick()
            Assert.Same(docs(1), main.SandDockManager1.ActiveTabbedDocument)
            Assert.Equal("S1\CPU Monitor", main.Panel0.Text)
            ' The menu item toggles the overflow menu off and then back on.
            main.ShowActiveTabMenuToolStripMenuItem.PerformClick()
            Assert.Equal(DocumentOverflowMode.None, main.SandDockManager1.DocumentOverflow)
            main.ShowActiveTabMenuToolStripMenuItem.PerformClick()
            Assert.Equal(DocumentOverflowMode.Menu, main.SandDockManager1.DocumentOverflow)

            ' The tab's context menu: Close, then Close All But This.
            Support.Invoke(main, "SandDockManager1_ShowControlContextMenu", main.SandDockManager1, New ShowControlContextMenuEventArgs(docs(1), Point.Empty))
            Assert.True(main.ctxTabMenu.Visible)
            main.mnuClose.PerformClick()
            Assert.Equal({docs(0), docs(2), docs(3)}, main.SandDockManager1.Documents)
            Assert.True(docs(1).IsDisposed)
            docs(2).Activate()
            ' Close All But This keeps the active tab, docs(2).
            main.mnuCloseAllBut.PerformClick()
            Assert.Equal({docs(2)}, main.SandDockManager1.Documents)
            main.ctxTabMenu.Close()

            main.dcwObjTree.Close()
            Assert.False(main.dcwObjTree.IsOpen)
            main.ShowServerTreeToolStripMenuItem.PerformClick()
            Assert.True(main.dcwObjTree.IsOpen AndAlso main.dcwObjTree.IsDocked AndAlso main.dcwObjTree.Visible)

            main.CloseAllTabsToolStripMenuItem.PerformClick()
            Assert.Empty(main.SandDockManager1.Documents)
            ' Running Close All But This with no tabs open must not throw.
            main.mnuCloseAllBut.PerformClick()
        Finally
            Support.CloseMain(main)
        End Try
    End Sub

    <Fact>
    Public Sub SavedLayoutComesBackWithItsServersRatesGuidsAndContent()
        Dim main = Support.OpenMain()
        Try
            ' Answers the two message boxes shown when there is nothing to save or restore.
            Support.Answer(Of Form)(DialogResult.OK)
            Click(main, "SaveLayoutToolStripMenuItem1_Click")
            Click(main, "SetLayoutToolStripMenuItem1_Click")
            Assert.Equal({"No features defined. Open one or more features, set the layout and refresh rate(s) as you would like them and try again",
                          "No saved layout files found"}, Support.Messages)
            Assert.False(File.Exists(Path.Combine(Application.StartupPath, "res", "savedlayout.xml")))

            OpenMonitors(main)
            Dim docs = main.SandDockManager1.Documents
            ' Each tab gets a different rate, so a mix-up on restore would show.
            CType(docs(0), ActivityGraphTab).ToolStripNum1.Value = 7
            CType(docs(1), CPUGraph).ToolStripNum1.Value = 4
            CType(docs(2), DatabaseActivityGraphTab).ToolStripNum1.Value = 11
            main.SandDockManager1.Documents(0).Activate()
            Dim Describe = Function() main.SandDockManager1.Documents.Cast(Of TheTabDoc).Select(
                Function(t) String.Join("|", t.GetType().Name, t.Guid, t.TabText, t.ServerName, t.TheConnectionStr, t.RefreshRate)).ToArray()
            Dim before = Describe()
            ' The refresh rate is the last field of each description.
            Assert.Equal({"7", "4", "11"}, before.Select(Function(b) b.Split("|"c).Last()))
            Dim layout = main.SandDockManager1.GetLayout()
            Click(main, "SaveLayoutToolStripMenuItem1_Click")
            Click(main, "CloseAllTabsToolStripMenuItem_Click")
            Assert.Empty(main.SandDockManager1.Documents)

            Click(main, "SetLayoutToolStripMenuItem1_Click")
            Support.Pump(300)
            ' The restored tabs match the saved ones in type, Guid, text, server, connection and
            ' rate, in the same order.
            Assert.Equal(before, Describe())
            Assert.Equal(layout, main.SandDockManager1.GetLayout())
            Assert.Equal("H(3)", Shape(main))
            ' Restoring shows no message, so only the two from the start remain.
            Assert.Equal(2, Support.Messages.Count)

            ' Every restored tab shows its content on screen, not the empty document area behind it.
            Dim area = main.SandDockManager1.DocumentContainer
            For Each d In main.SandDockManager1.Documents
                d.Activate()
                Support.Pump(300)
                ' A half-size region is copied from a third of the way into the area, and 20
                ' points along its diagonal are sampled. A 600×400 area gives a 300×200 shot,
                ' sampled at (15k, 10k).
                Using shot As New Bitmap(area.Width \ 2, area.Height \ 2)
                    Using g = Graphics.FromImage(shot)
                        g.CopyFromScreen(area.PointToScreen(New Point(area.Width \ 3, area.Height \ 3)), Point.Empty, shot.Size)
                    End Using
                    Assert.True(Enumerable.Range(0, 20).Any(Function(k) shot.GetPixel(k * shot.Width \ 20, k * shot.Height \ 20).ToArgb <> area.BackColor.ToArgb), d.TabText & " shows nothing")
                End Using
            Next
        Finally
            Support.CloseMain(main)
        End Try
    End Sub

    <Fact>
    Public Sub RowsAndColumnsFollowTheTabCountAndHorizontalFillsRowByRow()
        Dim main = Support.OpenMain()
        Try
            main.SandDockManager1.SerializeTabbedDocuments = True
            ' Expected rows and columns for 0 to 9 open tabs, taken before each new tab opens; for
            ' example, 4 tabs give 2,2 and 9 give 4,3.
            Dim expected = {"1,0", "1,1", "1,2", "1,3", "2,2", "2,3", "3,2", "3,3", "4,2", "4,3"}
            For n = 0 To 9
                ' Reflection writes the ByRef results back into args, where they are read after
                ' the call.
                Dim args As Object() = {0, 0}
                Support.Invoke(main, "CalculateRowsAndCols", args)
                Assert.Equal(expected(n), args(0) & "," & args(1))
                Dim d As New TabbedDocument With {.Manager = main.SandDockManager1, .Text = "D" & n}
                d.Open()
            Next
            ' Closing the last five leaves five tabs to tile.
            For n = 9 To 5 Step -1
                main.SandDockManager1.Documents(n).Close()
            Next
            Support.Invoke(main, "Tile", "horz")
            ' Horizontal tiling fills rows first: three tabs in the first row and two in the
            ' second.
            Assert.Equal("H(V(1,1,1),V(1,1))", Shape(main))
            Support.Invoke(main, "Tile", "vert")
            Assert.Equal("V(1,1,1,1,1)", Shape(main))
        Finally
            Support.CloseMain(main)
        End Try
    End Sub

    <Fact>
    Public Sub SavedTabTextsPickTheMonitorAfterTheLastBackslashAndABadRowStopsTheRest()
        Dim dt As New DataTable("xxx")
        ' The table has the saved layout's columns and is written as schema and data into res,
        ' where the program looks for a saved layout.
        For Each c In {"tabGUID", "tabText", "connectStr", "tabTag", "ServerName"}
            dt.Columns.Add(c, GetType(String))
        Next
        dt.Columns.Add("RefreshRate", GetType(Integer))
        Dim g1 = Guid.NewGuid, g2 = Guid.NewGuid
        ' The monitor is the part after the last backslash, while the server name keeps both
        ' parts.
        dt.Rows.Add(g1.ToString, "SRV\INST\CPU Monitor", conn, "t\CPU Monitor", "SRV\INST", 6)
        ' A text without a backslash and an unknown monitor name open no tab, yet loading goes on
        ' past them.
        dt.Rows.Add(Guid.NewGuid.ToString, "CPU Monitor", conn, "t", "S", 6)
        dt.Rows.Add(Guid.NewGuid.ToString, "S\Unknown Monitor", conn, "t", "S", 6)
        ' The monitor name matches regardless of case.
        dt.Rows.Add(g2.ToString, "S2\database ACTIVITY", conn, "t\Database Activity", "S2", 9)
        ' The empty refresh rate is the bad row, so S4's tab after it never opens.
        dt.Rows.Add(Guid.NewGuid.ToString, "S3\CPU Monitor", conn, "t", "S3", DBNull.Value)
        dt.Rows.Add(Guid.NewGuid.ToString, "S4\CPU Monitor", conn, "t", "S4", 5)
        dt.WriteXmlSchema(Path.Combine(Application.StartupPath, "res", "savedlayout.xsd"), True)
        dt.WriteXml(Path.Combine(Application.StartupPath, "res", "savedlayout.xml"), True)
        Dim main = Support.OpenMain()
        Try
            ' LoadSavedFeatures returns False after stopping at the bad row.
            Assert.False(CBool(Support.Invoke(main, "LoadSavedFeatures")))
            Assert.Equal({"CPUGraph|" & g1.ToString & "|SRV\INST|6", "DatabaseActivityGraphTab|" & g2.ToString & "|S2|9"},
                         main.SandDockManager1.Documents.Cast(Of TheTabDoc).Select(Function(t) String.Join("|", t.GetType().Name, t.Guid, t.ServerName, t.RefreshRate)))
        Finally
            Support.CloseMain(main)
        End Try
    End Sub

    <Fact>
    Public Sub ControlGuidsAreCollectedFromNestedElementsInnerFirst()
        Dim main = Support.OpenMain()
        Try
            Dim ids = Enumerable.Range(0, 4).Select(Function(k) Guid.NewGuid).ToArray()
            Dim x As New XmlDocument
            ' Controls are nested, and ids(3) sits on a non-Control element as well as on a
            ' Control.
            x.LoadXml(String.Format("<Layout><Split><Document><Control Guid='{0}'/><Control Guid='{1}'><Control Guid='{2}'/></Control></Document></Split>" &
                                    "<Other Guid='{3}'/><Control Guid='{3}'/></Layout>", ids(0), ids(1), ids(2), ids(3)))
            Support.Invoke(main, "GetControlGuids", x.DocumentElement)
            Dim found = CType(GetType(frmMain).GetField("guidArray", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(main), ArrayList)
            ' Inner Guids come before their parent's (ids(2) before ids(1)), and ids(3) appears
            ' only once.
            Assert.Equal({ids(0), ids(2), ids(1), ids(3)}, found.Cast(Of Guid))
        Finally
            Support.CloseMain(main)
        End Try
    End Sub
End Class
