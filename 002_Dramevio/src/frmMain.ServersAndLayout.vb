' Builds the connection tree of SQL Servers and their monitor entries, answers the menu commands
' for servers, the service monitor and palettes, and saves and restores the docked tab layout.
' AddNewServerToTree checks a connection by querying its version, then hangs a server node tagged
' "ss" and a fixed group of monitor nodes under one shared root. Saving writes one row per open
' document to savedlayout.xml and .xsd, and writes the docking manager's own layout XML to
' savedlayoutBase.xml. Restoring runs in a fixed order: close every tab, recreate tabs from the
' rows under their saved Guids, open the documents whose Guids appear in the layout XML, then
' apply that layout. The guidArray field carries the Guids from GetControlGuids to loadGuids.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Drawing.Drawing2D
Imports System.Xml
Imports TD.SandDock
Imports ComponentFactory.Krypton.Toolkit
Imports System.Security.Permissions
Imports Microsoft.Win32

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


#Region " Windows Form Designer generated code "


#End Region


#Region "Connect to SQL servers"


    'pass in the text/label of the new node, passing also the connection string of the SQL server.
    Private Function AddNewServerToTree(ByVal servername As String, ByVal connStr As String, ByVal MajorVersion As Integer) As Boolean
        'parameters must not be blank/null
        If String.IsNullOrEmpty(servername) Then
            ' Each guard names the current method through reflection and returns False before the
            ' tree is touched, so BeginUpdate is not yet called on these paths.
            MessageBox.Show("servername is nothing: " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, GetMessageBoxOptions())
            Return False
        End If
        If String.IsNullOrEmpty(connStr) Then
            MessageBox.Show("connStr is nothing: " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, GetMessageBoxOptions())
            Return False
        End If
        ' Versions below 7 are refused here; the value is only stored on the nodes and is not
        ' compared with the version string queried below.
        If MajorVersion < 7 Then
            MessageBox.Show("MajorVersion is out of range: " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, GetMessageBoxOptions())
            Return False
        End If

        ' Painting stays suspended until EndUpdate, which the early return for a failed version
        ' query and the normal exit both call.
        XTree.BeginUpdate()

        ' The root is created on the first add and stays at index 0 afterwards. Its "--"
        ' placeholders and "root" tag keep handlers that test for "ss" from acting on it.
        If XTree.Nodes Is Nothing OrElse XTree.Nodes.Count = 0 Then 'create root node
            Dim rootNode As New zNode()
            With rootNode
                .Text = "SQL Servers"
                .MajorVersion = 0
                .ConnectionString = "--"
                .ImageIndex = 0
                .SelectedImageIndex = 0
                .Tag = "root"
                .SQLServer = "--"
            End With
            XTree.Nodes.Add(rootNode)
        End If

        With XTree

            Dim serverNode As New zNode()
            ' A result of "200" or an empty string counts as an unreachable server, so no node is
            ' added and False is returned. The refresh handler uses the same rule.
            Dim sVersion As String = RetrieveSQLVersion(connStr) 'get version of SQL Server by running a query on db
            Select Case sVersion
                Case "200", ""
                    .EndUpdate()
                    Return False
            End Select
            ' For example, servername "PROD01" with version text "X" gives the label "PROD01 (X)".
            ' The refresh handler rebuilds a label in the same form.
            serverNode.Text = servername & " (" & sVersion & ")"
            ' The "ss" tag marks a server node, and RefreshConnectionInformation acts only on
            ' nodes carrying it.
            serverNode.Tag = "ss"
            serverNode.MajorVersion = MajorVersion
            serverNode.ConnectionString = connStr
            serverNode.SQLServer = servername
            'set the server icon
            serverNode.ImageIndex = 1
            serverNode.SelectedImageIndex = 1

            ' The group node is tagged "unknown" while its five children are tagged "action", so
            ' the tag tells a group apart from a monitor entry. Every child copies the connection
            ' string and major version, so the clicked node alone holds what a monitor needs. Only
            ' the server node holds the real server name; the others hold "--".
            Dim liveNode As New zNode() 'live monitor node
            liveNode.SQLServer = "--"
            liveNode.Text = "Live Monitoring"
            liveNode.Tag = "unknown"
            liveNode.MajorVersion = MajorVersion
            liveNode.ConnectionString = connStr
            serverNode.Nodes.Add(liveNode)


            ' The five captions below are the same names LoadSavedFeatures matches,
            ' case-insensitively, against the end of a saved tab's text.
            Dim mnode As New zNode 'live monitors
            With mnode
                .SQLServer = "--"
                .Text = "Activity Monitors"
                .MajorVersion = MajorVersion
                .ConnectionString = connStr

                .ImageIndex = 5
                .SelectedImageIndex = 6
                .Tag = "action"
            End With

            liveNode.Nodes.Add(mnode)

            Dim connectNode As New zNode 'live connections monitor
            With connectNode
                .SQLServer = "--"
                .Text = "User Connections"
                .MajorVersion = MajorVersion
                .ConnectionString = connStr

                .ImageIndex = 2
                .SelectedImageIndex = 6
                .Tag = "action"
            End With
            liveNode.Nodes.Add(connectNode)

            Dim actNode As New zNode 'live user activity node
            With actNode
                .SQLServer = "--"
                .Text = "Database Activity"
                .MajorVersion = MajorVersion
                .ConnectionString = connStr

                .ImageIndex = 3
                .SelectedImageIndex = 6

                .Tag = "action"
            End With
            liveNode.Nodes.Add(actNode)

            Dim bubbleNode As New zNode 'connection bubble graph
            With bubbleNode
                .SQLServer = "--"
                .Text = "Connection Bubble Graph"
                .MajorVersion = MajorVersion
                .ConnectionString = connStr

                .ImageIndex = 12
                .SelectedImageIndex = 6
                .Tag = "action"
            End With
            liveNode.Nodes.Add(bubbleNode)

            Dim cpuNode As New zNode 'CPU monitor
            With cpuNode
                .SQLServer = "--"
                .Text = "CPU Monitor"
                .MajorVersion = MajorVersion
                .ConnectionString = connStr

                .ImageIndex = 11
                .SelectedImageIndex = 6
                .Tag = "action"
            End With
            liveNode.Nodes.Add(cpuNode)

            ' The group's icon is set only after its children have been added, and it uses the
            ' same index whether selected or not.
            liveNode.ImageIndex = 10
            liveNode.SelectedImageIndex = 10

            'New SQL Server connection is added to the Root
            XTree.Nodes(0).Nodes.Add(serverNode)
            ' The root is expanded so the new server shows at once, and EndUpdate then resumes
            ' painting.
            .Nodes(0).Expand()
            .EndUpdate()

        End With
        Return True

    End Function


    Private Sub KryptonContextMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KryptonContextMenuItem1.Click
        ' The whole tree is rebuilt through QuickLoadTree.
        QuickLoadTree()
    End Sub

    Private Sub RefreshConnectionInformationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshConnectionInformationToolStripMenuItem.Click
        If XTree.SelectedNode Is Nothing Then Exit Sub
        ' Only server nodes (tag "ss") go on; the root, group and monitor nodes are ignored.
        If XTree.SelectedNode.Tag.ToString <> "ss" Then Exit Sub
        Dim nSrvr As zNode = XTree.SelectedNode
        If nSrvr Is Nothing Then Exit Sub

        Try
            If nSrvr.ConnectionString.Length > 0 Then
                Dim SQLPlusConnectionString As String = nSrvr.ConnectionString
                Dim servername As String = nSrvr.SQLServer

                If String.IsNullOrEmpty(SQLPlusConnectionString) Then
                    Exit Sub
                End If
                Dim sVersion As String = RetrieveSQLVersion(SQLPlusConnectionString)
                ' This uses the same failure rule as AddNewServerToTree, but the "200" test here
                ' ignores case.
                If String.IsNullOrEmpty(sVersion) OrElse String.Compare(sVersion, "200", StringComparison.OrdinalIgnoreCase) = 0 Then
                    MessageBox.Show("SQL Server is offline or is not responding", "SQL Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, GetMessageBoxOptions())
                Else
                    ' Only the label is rebuilt, in the same "name (version)" form, and
                    ' QuickSaveTreeList then stores the changed tree. The connection string is
                    ' left as it was.
                    Dim newText As String = servername & " (" & sVersion & ")"
                    XTree.SelectedNode.Text = newText
                    QuickSaveTreeList()
                End If
            End If
        Catch ex As Exception
            ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    Private Sub RemoveThisSQLServerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveThisSQLServerToolStripMenuItem.Click
        ' The removal logic sits in RemoveSelectedServer.
        RemoveSelectedServer()
    End Sub
#End Region

    'Windows Service Monitor
    Private Sub SQLServiceMonitorToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SQLServiceMonitorToolStripMenuItem.Click
        ' Each click of this menu item enables Start Monitoring again, then disables it when
        ' ServiceMonitor.txt is absent from the application folder.
        StartMonitoringToolStripMenuItem.Enabled = True
        If Not File.Exists(My.Application.Info.DirectoryPath & "\ServiceMonitor.txt") Then
            StartMonitoringToolStripMenuItem.Enabled = False
        End If

    End Sub

    Private Sub OpenServiceMonitorTab()

        ' When ReadInServers returns False, the user is pointed to the Configure dialog and no tab
        ' is created.
        If Not ReadInServers() Then
            MessageBox.Show("There are no Servers configured to monitor. Go to Tools\SQL Service Monitor\Configure.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, GetMessageBoxOptions())
            Exit Sub
        End If

        ' The TheTabPage field is replaced with a new ServiceTab, and the constructor argument is
        ' passed as it stands.
        TheTabPage = New ServiceTab("45gert")

        With TheTabPage
            .Manager = SandDockManager1
            ' Closing the tab disposes it, so a later start builds a fresh one.
            .CloseAction = DockControlCloseAction.Dispose
            .BorderStyle = Rendering.BorderStyle.Raised3D
            .PersistState = True
            'add the tab
            .BackColor = Color.White
            ' The tab is opened and activated, and DoEvents lets it paint before this method
            ' returns.
            .Open(WindowOpenMethod.OnScreenActivate)
            Application.DoEvents()
        End With

    End Sub
    Private Sub StartMonitoringToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartMonitoringToolStripMenuItem.Click
        OpenServiceMonitorTab()
    End Sub

    Private Sub ConfigureToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConfigureToolStripMenuItem.Click
        'show frmServerSrvc
        Dim frm As New frmServerService
        ' The dialog is modal, and it is disposed explicitly because a form shown with ShowDialog
        ' is not disposed when it closes.
        frm.ShowDialog()
        frm.Dispose()

    End Sub

    Private Sub DelegateProgress(ByVal Message As String, ByVal PercentComplete As Integer)
        Try
            ' Only the message reaches the status panel. Any exception goes to ErrHandler instead
            ' of back to the caller.
            Panel0.Text = Message
        Catch ex As Exception
            ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    Private Sub mnuCopyConnectionStr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCopyConnectionStr.Click
        If XTree.SelectedNode Is Nothing Then Exit Sub
        ' Any selected node is cast and its string copied. The root yields "--", while group and
        ' monitor nodes yield their server's connection string.
        Dim serverNode As zNode = CType(XTree.SelectedNode, zNode)
        Clipboard.SetText(serverNode.ConnectionString)
        MessageBox.Show("Connection String has been copied to Clipboard")
    End Sub

    Private Sub SaveRegVal()
        Try

            ' The palette name in sPaletteString is stored in the "layout" value, and ReadRegVal
            ' reads the same value back.
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "layout", Me.sPaletteString)
        Catch ex As Exception
            ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
    Private Function ReadRegVal() As String
        Try
            ' "Professional - System" is returned when the key exists but has no "layout" value.
            Dim sVal As String = CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\AlveDex\SQL SPY 6\options", "layout", "Professional - System"))
            Return sVal
        Catch ex As Exception
            ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Function

    Private Sub ToolStripComboBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBox1.TextChanged
        ' Typing and picking a palette both apply it. Empty text is skipped, and applying the same
        ' name twice gives the same result.
        If ToolStripComboBox1.Text <> "" Then
            SetGlobalPalette(ToolStripComboBox1.Text)
        End If
    End Sub
    Private Sub ToolStripComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBox1.SelectedIndexChanged
        If ToolStripComboBox1.Text <> "" Then
            SetGlobalPalette(ToolStripComboBox1.Text)
        End If
    End Sub

    Private Sub SetGlobalPalette(ByVal txt As String)

        ' Empty input resets the combo and the stored name to the system palette but does not
        ' change GlobalPalette.
        If String.IsNullOrEmpty(txt) Then
            Me.ToolStripComboBox1.SelectedText = "Professional - System"
            Me.sPaletteString = "Professional - System"
            Exit Sub
        End If
        ' The combo's selected text is set from the registry before the requested palette is
        ' applied.
        Me.ToolStripComboBox1.SelectedText = ReadRegVal()
        ' Names must match exactly, case included. For example, "Sparkle - Green" falls to the
        ' system palette, yet sPaletteString still becomes "Sparkle - Green".
        Select Case txt
            Case "Professional - Office 2003"
                Me.KryptonManager1.GlobalPalette = kryptonPaletteOffice2003
            Case "Office 2007 - Black"
                KryptonManager1.GlobalPalette = kryptonPaletteOffice2007Black
            Case "Office 2007 - Blue"
                KryptonManager1.GlobalPalette = kryptonPaletteOffice2007Blue
            Case "Office 2007 - Silver"
                KryptonManager1.GlobalPalette = kryptonPaletteOffice2007Silver
            Case "Professional - System"
                KryptonManager1.GlobalPalette = kryptonPaletteSystem
            Case "Sparkle - Blue"
                KryptonManager1.GlobalPalette = kryptonPaletteSparkleBlue
            Case "Sparkle - Orange"
                KryptonManager1.GlobalPalette = kryptonPaletteSparkleOrange
            Case "Sparkle - Purple"
                KryptonManager1.GlobalPalette = kryptonPaletteSparklePurple
            Case Else
                KryptonManager1.GlobalPalette = kryptonPaletteSystem
        End Select

        Me.sPaletteString = txt
        ' The form is repainted, and the menu strip and its child controls are invalidated so the
        ' new palette shows at once.
        Me.Refresh()
        MenuStrip1.Invalidate(True)
    End Sub

    Private Function isFirstTimeUser() As Boolean
        Try
            ' False is returned only when the c7f folder holds at least one .dat file and
            ' ReadNeverShowDialogRegVal is nonzero. An IO or access error counts as a first-time
            ' user.
            If Directory.Exists(My.Application.Info.DirectoryPath & "\c7f") Then
                Dim fPath() As String = Directory.GetFiles(My.Application.Info.DirectoryPath & "\c7f", "*.dat")
                If fPath.Length > 0 AndAlso ReadNeverShowDialogRegVal() <> 0 Then
                    Return False
                Else
                    Return True
                End If
            End If
        Catch ioex As IOException
            Return True
        Catch uex As UnauthorizedAccessException
            Return True
        End Try
        ' No c7f folder yet, as on a fresh install: nothing has been saved.
        Return True

    End Function

    Private Sub SaveLayoutToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveLayoutToolStripMenuItem1.Click
        Try
            ' With no documents open, nothing is written and the earlier files are kept.
            If SandDockManager1.Documents Is Nothing OrElse SandDockManager1.Documents.Length = 0 Then
                MessageBox.Show("No features defined. Open one or more features, set the layout and refresh rate(s) as you would like them and try again", "Save Error", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, GetMessageBoxOptions())
            Else
                ' The per-tab rows are written first, then the docking layout. Restoring needs
                ' both: the rows rebuild the tabs and their Guids, and the layout places them.
                GetTabDocInfo()
                Dim saveTemp As String
                saveTemp = SandDockManager1.GetLayout()
                If Not saveTemp Is Nothing Then
                    ' An existing base layout file is overwritten, not appended to.
                    My.Computer.FileSystem.WriteAllText(My.Application.Info.DirectoryPath & "\res\savedlayoutBase.xml", saveTemp, False)
                End If
            End If

        Catch ex1 As IOException
            ' ErrHandler runs only when the VB Err object holds a nonzero number for the caught
            ' exception.
            If Not Err.Number = 0 Then
                ErrHandler(ex1, System.Reflection.MethodBase.GetCurrentMethod().Name)

            End If
        Catch ex As Exception
            If Not Err.Number = 0 Then
                ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)

            End If
        End Try
    End Sub

    Private Sub SetLayoutToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetLayoutToolStripMenuItem1.Click
        'close all tabs

        If Me.CloseAllTabs() Then
            ' Tabs are recreated only after every tab has closed. A failed close or a missing or
            ' unreadable row file stops the restore before the layout is read.
            If Not LoadSavedFeatures() Then
                Exit Sub
            End If
        Else : Exit Sub
        End If

        Try
            ' Without a base layout file, the recreated tabs stay open with no layout applied.
            If Not File.Exists(My.Application.Info.DirectoryPath & "\res\savedlayoutBase.xml") Then
                Exit Sub
            End If
            Dim openTemp As String = My.Computer.FileSystem.ReadAllText(My.Application.Info.DirectoryPath & "\res\savedlayoutBase.xml")
            If Not openTemp Is Nothing Then
                ' The recreated documents listed in the layout are opened before SetLayout, so the
                ' layout can place documents that already exist.
                loadGuids(openTemp)
            End If

            SandDockManager1.SetLayout(openTemp)

        Catch ex0 As NullReferenceException
            If Not Err.Number = 0 Then
                ErrHandler(ex0, System.Reflection.MethodBase.GetCurrentMethod().Name)

            End If
        Catch ex1 As IOException
            If Not Err.Number = 0 Then
                ErrHandler(ex1, System.Reflection.MethodBase.GetCurrentMethod().Name)

            End If
        Catch ex5 As Exception
            If Not Err.Number = 0 Then
                ErrHandler(ex5, System.Reflection.MethodBase.GetCurrentMethod().Name)

            End If
        End Try
    End Sub

    Private Function LoadSavedFeatures() As Boolean
        Dim dt As New DataTable
        Dim returnVal As Boolean = True

        ' Both the schema and the data file are required. If either is missing, the user is told
        ' and False stops the caller.
        If Not File.Exists(My.Application.Info.DirectoryPath & "\res\savedlayout.xsd") OrElse _
        Not File.Exists(My.Application.Info.DirectoryPath & "\res\savedlayout.xml") Then
            MessageBox.Show("No saved layout files found", "Layout File Error", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, GetMessageBoxOptions())
            returnVal = False
        End If

        If Not returnVal Then Return False

        ' The schema is read first, so RefreshRate comes back as Int32 as GetTabDocInfo declared
        ' it.
        dt.ReadXmlSchema(My.Application.Info.DirectoryPath & "\res\savedlayout.xsd")
        dt.ReadXml(My.Application.Info.DirectoryPath & "\res\savedlayout.xml")

        Dim tabGuid As String = ""
        Dim tabText As String = ""
        Dim connectStr = ""
        Dim tabTag As String = ""
        Dim servername As String = ""
        Dim refRate As Integer
        Dim newtabtext As String = ""
        Dim slashPos As Integer = 0

        Try
            For Each row As DataRow In dt.Rows
                tabGuid = row("tabGUID").ToString
                tabText = row("tabText").ToString
                connectStr = row("connectStr").ToString
                tabTag = row("tabTag").ToString
                servername = row("ServerName").ToString
                ' A missing or non-numeric RefreshRate throws here and the function returns False.
                ' Tabs created from earlier rows stay open.
                refRate = CInt(row("RefreshRate"))

                ' Only the text after the last backslash is matched. For "PROD01\CPU Monitor",
                ' InStrRev gives 7 and Mid(text, 8, 11) gives "CPU Monitor". Texts with no
                ' backslash, or with an unmatched name, create no tab.
                slashPos = InStrRev(tabText, "\")
                If slashPos > 0 Then
                    newtabtext = Mid(tabText, slashPos + 1, tabText.Length - slashPos)
                    Select Case newtabtext.ToUpperInvariant
                        Case "User Connections".ToUpperInvariant
                            ' The saved Guid is passed along with the other stored fields, so
                            ' loadGuids can later find this tab by the Guid recorded in the layout
                            ' XML.
                            AddNewUserConnTab("User Connections", tabTag, servername, connectStr, tabGuid, refRate, True)
                        Case "Database Activity".ToUpperInvariant
                            AddNewDatabaseActivityTab(tabTag, servername, connectStr, tabGuid, refRate, True)
                        Case "CPU Monitor".ToUpperInvariant
                            AddNewCPUTab(tabTag, servername, connectStr, tabGuid, refRate, True)
                        Case "Connection Bubble Graph".ToUpperInvariant
                            AddNewBubbleTab("Connection Bubble Graph", tabTag, servername, connectStr, tabGuid, refRate, True)
                        Case "Activity Monitors".ToUpperInvariant
                            AddNewGraphTab(tabTag, servername, connectStr, tabGuid, refRate, True)
                    End Select
                End If

            Next
            ' The Finally block still disposes the table after this Return.
            Return True

        Catch ext As Exception
            Return False
        Finally
            If Not dt Is Nothing Then
                dt.Dispose()
                dt = Nothing
            End If
        End Try


    End Function

    ''' <summary>
    ''' This method builds a six-column table with one row per open document and writes it as the
    ''' files LoadSavedFeatures reads. The column names must match the names read there.
    ''' </summary>
    Private Sub GetTabDocInfo()
        Dim tabGuid As String = ""
        Dim tabText As String = ""
        Dim connectStr = ""
        Dim tabTag As String = ""
        Dim servername As String = ""
        Dim refRate As Integer = 5

        Dim dt As New DataTable("xxx")
        Dim dc As DataColumn
        Dim row As DataRow = Nothing

        dc = New DataColumn()
        dc.DataType = System.Type.GetType("System.String")
        dc.ColumnName = "tabGUID"
        dt.Columns.Add(dc)

        dc = New DataColumn()
        dc.DataType = System.Type.GetType("System.String")
        dc.ColumnName = "tabText"
        dt.Columns.Add(dc)

        dc = New DataColumn()
        dc.DataType = System.Type.GetType("System.String")
        dc.ColumnName = "connectStr"
        dt.Columns.Add(dc)

        dc = New DataColumn()
        dc.DataType = System.Type.GetType("System.String")
        dc.ColumnName = "tabTag"
        dt.Columns.Add(dc)

        dc = New DataColumn()
        dc.DataType = System.Type.GetType("System.String")
        dc.ColumnName = "ServerName"
        dt.Columns.Add(dc)

        dc = New DataColumn()
        dc.DataType = System.Type.GetType("System.Int32")
        dc.ColumnName = "RefreshRate"
        dt.Columns.Add(dc)

        Dim mytab As TheTabDoc
        ' Each document is read as a TheTabDoc. Any exception here reaches the Catch in the
        ' save-layout handler.
        For Each mytab In SandDockManager1.Documents
            tabGuid = mytab.Guid.ToString
            tabText = mytab.TabText
            connectStr = mytab.TheConnectionStr
            tabTag = mytab.Tag.ToString
            servername = mytab.ServerName
            refRate = mytab.RefreshRate

            row = dt.NewRow()
            row("tabGUID") = tabGuid
            row("tabText") = tabText
            row("connectStr") = connectStr
            row("tabTag") = tabTag
            row("ServerName") = servername
            row("RefreshRate") = refRate
            dt.Rows.Add(row)

        Next

        ' Nothing is written when no document produced a row. Otherwise both files are
        ' overwritten.
        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
            ' With the True argument the schema is written with its hierarchy, so column types
            ' survive the round trip.
            dt.WriteXmlSchema(My.Application.Info.DirectoryPath & "\res\savedlayout.xsd", True)
            dt.WriteXml(My.Application.Info.DirectoryPath & "\res\savedlayout.xml", True)
        End If

    End Sub

    Private Sub loadGuids(ByVal strXML As String)
        Dim xDoc As New XmlDocument
        ' With a null resolver, no external DTD or entity the layout text names is fetched.
        xDoc.XmlResolver = Nothing
        xDoc.LoadXml(strXML)

        ' Only the first "Layout" element is searched. GetControlGuids appends what it finds to
        ' the guidArray field.
        Dim x As XmlNode = xDoc.GetElementsByTagName("Layout")(0)

        GetControlGuids(x)

        'guidArray now contains a list of Guids
        'get the associated control from the SandDockManager based on the Guid
        'When a match is found, open the control.

        Dim tabGuid As Guid
        Dim ctl As TabbedDocument
        ' Each Guid is compared as a string against every document, and a matching document is
        ' opened only if it has no parent yet. This keeps already-placed documents from being
        ' opened twice.
        For Each tabGuid In guidArray
            For Each ctl In SandDockManager1.Documents
                If ctl.Guid.ToString.Equals(tabGuid.ToString) Then
                    If ctl.Parent Is Nothing Then
                        ctl.Open()
                    End If
                End If
            Next
        Next


    End Sub

    ''' <summary>
    ''' Closes every document. If any close throws, False is returned and the restore stops.
    ''' </summary>
    Private Function CloseAllTabs() As Boolean
        'iterate through the collection of tabpages
        Try
            Dim tb As TabbedDocument
            ' Documents is an array (it has a Length), so closing inside the loop does not disturb
            ' the enumeration.
            For Each tb In SandDockManager1.Documents
                tb.Close()
            Next
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    Private Sub GetControlGuids(ByVal node As XmlNode)

        ' An element with no children ends the recursion.
        If node.ChildNodes.Count <= 0 Then Exit Sub
        Dim item As XmlNode
        For Each item In node.ChildNodes
            ' A child's descendants are visited before the child itself is checked, so nested
            ' Control Guids are added before the Guid of the Control that encloses them.
            GetControlGuids(item)
            If item.NodeType = System.Xml.XmlNodeType.Element AndAlso item.Name = "Control" Then
                ' Each "Control" element must carry a Guid attribute. A missing one throws
                ' NullReferenceException, which the set-layout handler catches.
                Dim controlGuid As New Guid(item.Attributes("Guid").Value)
                guidArray.Add(controlGuid)
            End If
        Next
    End Sub

End Class
