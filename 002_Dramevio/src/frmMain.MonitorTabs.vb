' Startup, shutdown and tree-driven tab opening for the main form. Load applies the stored palette
' and settings, builds scripts, the status bar and the server tree, and Closing saves the tree and
' settings in that order. A double-click on a non-root tree node checks its connection and SQL
' major version, finds the server node above it, and routes by node text to one of five AddNew*Tab
' methods. Each of those methods validates its strings, builds a dock tab into the shared
' TheTabPage field, attaches it to SandDockManager1 and opens it. A right-click on a server node
' enables or disables the trace report item by major version and shows the reports menu.
Imports System
Imports System.Data.SqlClient
Imports System.Threading
Imports System.IO
Imports System.Configuration
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Math
Imports TD.SandDock
Imports ComponentFactory.Krypton.Toolkit

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Ctx Menu Events "

    ''' <summary>
    ''' Runs on each close request. Tree state is saved before the settings, and the close is never
    ''' cancelled here.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        QuickSaveTreeList()
        SaveRegVal()

    End Sub

    ''' <summary>
    ''' Order matters: the palette and stored parameters are applied before scripts, the status bar
    ''' and the tree are built, so those controls are created under the chosen palette.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' ReadRegVal supplies the palette choice; ReadRegSetParams then loads the remaining
            ' stored settings.
            SetGlobalPalette(ReadRegVal())
            Call ReadRegSetParams()

            Text = "SQL SPY 6 Live Monitoring Edition " + My.Application.Info.Version.ToString

            ' The status bar is added before the "Loading..." text is set on Panel0.
            LoadScripts()
            LoadStatusBar()

            Panel0.Text = "Loading..."

            ' The tree is loaded while Panel0 still shows "Loading..."; the Finally block switches
            ' it to "Ready...".
            QuickLoadTree()

            ToolTip1.ToolTipTitle = "Filter Help"
            ToolTip1.ToolTipIcon = Common.ToolTipIcon
            ToolTip1.UseAnimation = True
            ToolTip1.UseFading = True
            ToolTip1.BackColor = ToolTipBackColor
            ToolTip1.ForeColor = ToolTipForeColor


        Catch ex As System.Configuration.ConfigurationException
            ' A configuration error is not shown to the user. The config file it names is deleted
            ' when that file exists. The name comes from the exception, or from an inner
            ' ConfigurationException when the outer one names no file.
            Dim filename As String = ""
            If (Not String.IsNullOrEmpty(ex.Filename)) Then
                filename = ex.Filename
            Else
                Dim innerConfigurationException As ConfigurationException = TryCast(ex.InnerException, ConfigurationException)
                If (Not (innerConfigurationException Is Nothing) AndAlso Not String.IsNullOrEmpty(innerConfigurationException.Filename)) Then filename = innerConfigurationException.Filename
            End If

            If (IO.File.Exists(filename)) Then
                IO.File.Delete(filename)
            End If

        Catch ex As System.NullReferenceException
            ' Only NullReferenceException is logged here. Any other exception type leaves the
            ' method after the Finally block has run.
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
        Finally
            ' Runs whether loading succeeded or failed, so the cursor and status text never stay
            ' in their loading state.
            System.Windows.Forms.Cursor.Current = Cursors.Default
            Panel0.Text = "Ready..."
            ' Runs even after a failed load. Shows the palette applied above, or item 4
            ' ("Professional - System") when its name is not in the list (at least five items).
            ToolStripComboBox1.SelectedIndex = If(ToolStripComboBox1.Items.Contains(sPaletteString), ToolStripComboBox1.Items.IndexOf(sPaletteString), 4)
        End Try

    End Sub

    Private Sub frmMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Only first-time users see the dialog and the tree menu; later starts do nothing here.
        If (isFirstTimeUser()) Then
            Dim procDialog = New Dialog2
            ' Shown modally, so the tree menu appears only after the dialog closes. The dialog is
            ' disposed at once, since it is not reused.
            procDialog.ShowDialog()
            procDialog.Dispose()
            procDialog = Nothing

            Try
                ' Places the menu at the right edge of the tree header group, 80 pixels below its
                ' top; the menu takes a point on the screen.
                Dim ctxPoint As New Point(khgServerTree.Right, khgServerTree.Top + 80)
                ctxServerTree.Show(khgServerTree.Parent.PointToScreen(ctxPoint))
            Catch ex As Exception
                ' Any failure to place the menu is shown to the user as the full exception text.
                ' Nothing is logged.
                System.Windows.Forms.MessageBox.Show(ex.ToString())
            End Try
        End If

    End Sub

#End Region

#Region "Loading Objects"

    ''' <summary>
    ''' Opens a user connection tab. Each of TabName, tag, s and sConnectionString must be
    ''' non-empty; otherwise an error box names the field and no tab is created. TabName is only
    ''' validated here and is not passed to the tab.
    ''' </summary>
    Public Sub AddNewUserConnTab(ByVal TabName As String, ByVal tag As String, ByVal s As String, ByVal sConnectionString As String, ByVal guidString As String, ByVal RefreshRate As Integer, FromSavedLayout As Boolean)
        Try
            If TabName Is Nothing OrElse TabName.Length = 0 Then
                System.Windows.Forms.MessageBox.Show("TabName is nothing: " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, Common.GetMessageBoxOptions())
                Return
            End If

            If tag Is Nothing OrElse tag.Length = 0 Then
                System.Windows.Forms.MessageBox.Show("tag is nothing: " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, Common.GetMessageBoxOptions())
                Return
            End If

            If s Is Nothing OrElse s.Length = 0 Then
                System.Windows.Forms.MessageBox.Show("Server Name is empty. Possible SQL Server registration issue. Please drop and then re-add the SQL Server.: " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, Common.GetMessageBoxOptions())
                Return
            End If

            If sConnectionString Is Nothing OrElse sConnectionString.Length = 0 Then
                System.Windows.Forms.MessageBox.Show("sConnectionString is nothing: " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, Common.GetMessageBoxOptions())
                Return
            End If

            ' Argument order differs between tab types: this constructor takes the server first
            ' and the tag third, while the others take the tag before the server. Check the order
            ' when adding a new type.
            TheTabPage = New UserConnTab(s, sConnectionString, tag, RefreshRate, FromSavedLayout)

            ' A non-empty guidString gives the tab a stored identity; the double-click path passes
            ' Nothing, so the tab keeps the Guid it was built with. A malformed string throws
            ' FormatException, which the NullReferenceException handler does not catch, so it
            ' reaches the caller after the Finally block runs.
            If Not (guidString Is Nothing OrElse guidString.Length <= 0) Then
                TheTabPage.Guid = New Guid(guidString)
            End If


            ' The manager must be set before Open. CloseAction.Dispose means closing the tab
            ' disposes it, so a closed tab cannot be opened again; a new one must be built.
            TheTabPage.Manager = SandDockManager1
            TheTabPage.CloseAction = DockControlCloseAction.Dispose

            TheTabPage.BorderStyle = Rendering.BorderStyle.Raised3D
            TheTabPage.PersistState = True
            ' This is a manager-wide setting, reassigned on every add.
            SandDockManager1.SerializeTabbedDocuments = True

            TheTabPage.Open(WindowOpenMethod.OnScreenActivate)

        Catch ex As NullReferenceException
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)

        Finally
            ' Runs even after a validation failure, so focus always returns to the tree window.
            dcwObjTree.Focus()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the user connection tab, but there is no tab name to check. It differs from the
    ''' others in one way: it gives the tab a white background.
    ''' </summary>
    Public Sub AddNewDatabaseActivityTab(ByVal mTagString As String, ByVal s As String, ByVal sConnectionString As String, ByVal guidString As String, ByVal RefreshRate As Integer, FromSavedLayout As Boolean)
        Try
            If mTagString Is Nothing OrElse mTagString.Length = 0 Then
                System.Windows.Forms.MessageBox.Show("tag is nothing: " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, Common.GetMessageBoxOptions())
                Return
            End If

            If s Is Nothing OrElse s.Length = 0 Then
                System.Windows.Forms.MessageBox.Show("Server Name is empty. Possible SQL Server registration issue. Please drop and then re-add the SQL Server.: " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, Common.GetMessageBoxOptions())
                Return
            End If

            If sConnectionString Is Nothing OrElse sConnectionString.Length = 0 Then
                System.Windows.Forms.MessageBox.Show("sConnectionString is nothing: " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, Common.GetMessageBoxOptions())
                Return
            End If

            ' The whole full-path tag is passed first, then the server name and the connection
            ' string.
            TheTabPage = New DatabaseActivityGraphTab(mTagString, s, sConnectionString, RefreshRate, FromSavedLayout)

            If Not (guidString Is Nothing OrElse guidString.Length <= 0) Then
                TheTabPage.Guid = New Guid(guidString)
            End If

            TheTabPage.Manager = SandDockManager1
            TheTabPage.CloseAction = DockControlCloseAction.Dispose
            TheTabPage.BorderStyle = Rendering.BorderStyle.Raised3D
            TheTabPage.PersistState = True
            TheTabPage.BackColor = Color.White

            SandDockManager1.SerializeTabbedDocuments = True

            TheTabPage.Open(WindowOpenMethod.OnScreenActivate)
        Catch ex As NullReferenceException
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)

        Finally
            dcwObjTree.Focus()
        End Try
    End Sub

    ''' <summary>
    ''' The bubble graph tab is the only one whose constructor receives TabName. The tag, server and
    ''' connection string follow it.
    ''' </summary>
    Public Sub AddNewBubbleTab(ByVal TabName As String, ByVal tag As String, ByVal s As String, ByVal sConnectionString As String, ByVal guidString As String, ByVal RefreshRate As Integer, FromSavedLayout As Boolean)
        Try

            If TabName Is Nothing OrElse TabName.Length = 0 Then
                System.Windows.Forms.MessageBox.Show("TabName is nothing: " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, Common.GetMessageBoxOptions())
                Return
            End If

            If tag Is Nothing OrElse tag.Length = 0 Then
                System.Windows.Forms.MessageBox.Show("tag is nothing: " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, Common.GetMessageBoxOptions())
                Return
            End If

            If s Is Nothing OrElse s.Length = 0 Then
                System.Windows.Forms.MessageBox.Show("Server Name is empty. Possible SQL Server registration issue. Please drop and then re-add the SQL Server.: " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, Common.GetMessageBoxOptions())
                Return
            End If

            If sConnectionString Is Nothing OrElse sConnectionString.Length = 0 Then
                System.Windows.Forms.MessageBox.Show("sConnectionString is nothing: " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, Common.GetMessageBoxOptions())
                Return
            End If

            TheTabPage = New BubbleTab(TabName, tag, s, sConnectionString, RefreshRate, FromSavedLayout)

            If Not (guidString Is Nothing OrElse guidString.Length <= 0) Then
                TheTabPage.Guid = New Guid(guidString)
            End If

            TheTabPage.Manager = SandDockManager1
            TheTabPage.CloseAction = DockControlCloseAction.Dispose

            TheTabPage.BorderStyle = Rendering.BorderStyle.Raised3D
            TheTabPage.PersistState = True
            SandDockManager1.SerializeTabbedDocuments = True

            TheTabPage.Open(WindowOpenMethod.OnScreenActivate)
        Catch ex As NullReferenceException
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)

        Finally
            dcwObjTree.Focus()

        End Try
    End Sub

    ''' <summary>
    ''' The activity graph tab validates only the tag, the server and the connection string, like
    ''' the CPU tab below.
    ''' </summary>
    Public Sub AddNewGraphTab(ByVal tag As String, ByVal s As String, ByVal sConnectionString As String, ByVal guidString As String, ByVal RefreshRate As Integer, FromSavedLayout As Boolean)
        Try
            If tag Is Nothing OrElse tag.Length = 0 Then
                System.Windows.Forms.MessageBox.Show("tag is nothing: " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, Common.GetMessageBoxOptions())
                Return
            End If

            If s Is Nothing OrElse s.Length = 0 Then
                System.Windows.Forms.MessageBox.Show("Server Name is empty. Possible SQL Server registration issue. Please drop and then re-add the SQL Server.: " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, Common.GetMessageBoxOptions())
                Return
            End If

            If sConnectionString Is Nothing OrElse sConnectionString.Length = 0 Then
                System.Windows.Forms.MessageBox.Show("sConnectionString is nothing: " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, Common.GetMessageBoxOptions())
                Return
            End If

            ' TheTabPage is a single shared field, overwritten on every add. It refers only to the
            ' most recently opened tab.
            TheTabPage = New ActivityGraphTab(tag, s, sConnectionString, RefreshRate, FromSavedLayout)

            If Not (guidString Is Nothing OrElse guidString.Length <= 0) Then
                TheTabPage.Guid = New Guid(guidString)
            End If

            TheTabPage.Manager = SandDockManager1
            TheTabPage.CloseAction = DockControlCloseAction.Dispose
            TheTabPage.BorderStyle = Rendering.BorderStyle.Raised3D
            TheTabPage.PersistState = True

            SandDockManager1.SerializeTabbedDocuments = True

            TheTabPage.Open(WindowOpenMethod.OnScreenActivate)
        Catch ex As NullReferenceException
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)

        Finally
            dcwObjTree.Focus()

        End Try
    End Sub

    ''' <summary>
    ''' The CPU graph tab follows the same validation, identity and docking steps as the activity
    ''' graph tab.
    ''' </summary>
    Public Sub AddNewCPUTab(ByVal tag As String, ByVal s As String, ByVal sConnectionString As String, ByVal guidString As String, ByVal RefreshRate As Integer, FromSavedLayout As Boolean)
        Try
            If tag Is Nothing OrElse tag.Length = 0 Then
                System.Windows.Forms.MessageBox.Show("tag is nothing: " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, Common.GetMessageBoxOptions())
                Return
            End If

            If s Is Nothing OrElse s.Length = 0 Then
                System.Windows.Forms.MessageBox.Show("Server Name is empty. Possible SQL Server registration issue. Please drop and then re-add the SQL Server.: " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, Common.GetMessageBoxOptions())
                Return
            End If

            If sConnectionString Is Nothing OrElse sConnectionString.Length = 0 Then
                System.Windows.Forms.MessageBox.Show("sConnectionString is nothing: " & System.Reflection.MethodBase.GetCurrentMethod().Name, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, Common.GetMessageBoxOptions())
                Return
            End If

            TheTabPage = New CPUGraph(tag, s, sConnectionString, RefreshRate, FromSavedLayout)

            If Not (guidString Is Nothing OrElse guidString.Length <= 0) Then
                TheTabPage.Guid = New Guid(guidString)
            End If

            TheTabPage.Manager = SandDockManager1
            TheTabPage.CloseAction = DockControlCloseAction.Dispose
            TheTabPage.BorderStyle = Rendering.BorderStyle.Raised3D
            TheTabPage.PersistState = True

            SandDockManager1.SerializeTabbedDocuments = True

            TheTabPage.Open(WindowOpenMethod.OnScreenActivate)
        Catch ex As NullReferenceException
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)

        Finally
            dcwObjTree.Focus()

        End Try

    End Sub

    ''' <summary>
    ''' A null SelectedNode or Tag throws here and is logged by the general handler. Nodes tagged
    ''' "root", compared without regard to case, are ignored.
    ''' </summary>
    Private Sub XTree_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XTree.DoubleClick

        Dim IsRoot As Boolean

        Try

            If String.Compare(XTree.SelectedNode.Tag.ToString(), "root", StringComparison.OrdinalIgnoreCase) = 0 Then IsRoot = True

            If IsRoot = False Then

                Dim ServerName As String = ""
                ' The cast assumes every tree node is a zNode. Any other node type ends in the
                ' InvalidCastException handler.
                Dim nSelectedNode As zNode = CType(XTree.SelectedNode, zNode)

                If nSelectedNode Is Nothing OrElse String.IsNullOrEmpty(nSelectedNode.Text) Then
                    mxErrorHandler.WriteToErrorLog("nSelectedNode is nothing")
                    Exit Sub
                End If

                Panel0.Text = "Processing Request..."
                ' The node's full tree path becomes the tab tag for whichever tab opens. It is
                ' kept in the form's mTagString field.
                mTagString = XTree.SelectedNode.FullPath.Trim

                If String.IsNullOrEmpty(mTagString) Then
                    mxErrorHandler.WriteToErrorLog("mTagString is nothing")
                    Exit Sub
                End If

                If String.IsNullOrEmpty(nSelectedNode.ConnectionString) Then
                    mxErrorHandler.WriteToErrorLog("nSelectedNode.ConnectionString is nothing")
                    Exit Sub
                End If

                ' The version lookup opens a connection with the node's connection string, and the
                ' result is stored in a shared field before any tab is built. Zero or negative
                ' results stop here. Only -200 shows the not-responding message; other values are
                ' only logged.
                Common.MajorVersionSQL = Common.GetSQLVersion(nSelectedNode.ConnectionString)
                If Common.MajorVersionSQL <= 0 Then
                    mxErrorHandler.WriteToErrorLog("MajorVersionSQL <=0")
                    If Common.MajorVersionSQL = -200 Then
                        MessageBox.Show("SQL Server is not responding or is offline", "SQL Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, Common.GetMessageBoxOptions())
                    End If
                    Exit Sub
                End If

                ' The tag tells how far up to look for the server node: "ss" is the server node
                ' itself, "unknown" sits one level below it, and "action" sits two levels below.
                ' For example, an "action" node takes its grandparent's text with the version
                ' stripped. Any other tag leaves ServerName empty.
                If String.Compare(nSelectedNode.Tag.ToString(), "ss", StringComparison.OrdinalIgnoreCase) = 0 Then
                    ServerName = Common.StripVersion(nSelectedNode.Text)
                ElseIf String.Compare(nSelectedNode.Tag.ToString(), "unknown", StringComparison.OrdinalIgnoreCase) = 0 Then
                    ServerName = Common.StripVersion(nSelectedNode.Parent.Text)
                ElseIf String.Compare(nSelectedNode.Tag.ToString(), "action", StringComparison.OrdinalIgnoreCase) = 0 Then
                    ServerName = Common.StripVersion(nSelectedNode.Parent.Parent.Text)
                End If

                If String.IsNullOrEmpty(ServerName) Then
                    ' An empty server name is rejected only when the node's SQLServer value is not
                    ' "--" and its tag is not "ss". Both parts are evaluated because And is used.
                    ' Otherwise the flow continues, and each AddNew method rejects an empty server
                    ' name with its own message.
                    If (String.Compare(nSelectedNode.SQLServer.ToString, "--", StringComparison.OrdinalIgnoreCase) <> 0) And _
                            (String.Compare(nSelectedNode.Tag.ToString, "ss", StringComparison.OrdinalIgnoreCase) <> 0) Then
                        mxErrorHandler.WriteToErrorLog("SQL Server name is null in xtree.double.click")
                        MessageBox.Show("SQL Server name is null", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, Common.GetMessageBoxOptions())
                        Exit Sub
                    End If
                End If

                ' Routing is by exact, case-sensitive node text. Every new tab gets no stored
                ' guid, a refresh rate of 999 and FromSavedLayout False.
                Select Case nSelectedNode.Text
                    Case "User Connections"
                        AddNewUserConnTab("User Connections", mTagString, ServerName, nSelectedNode.ConnectionString, Nothing, 999, False)
                    Case "Activity Monitors"
                        AddNewGraphTab(mTagString, ServerName, nSelectedNode.ConnectionString, Nothing, 999, False)
                    Case "Database Activity"
                        AddNewDatabaseActivityTab(mTagString, ServerName, nSelectedNode.ConnectionString, Nothing, 999, False)
                    Case "Connection Bubble Graph"
                        AddNewBubbleTab("Connection Bubble Graph", mTagString, ServerName, nSelectedNode.ConnectionString, Nothing, 999, False)
                    Case "CPU Monitor"
                        AddNewCPUTab(mTagString, ServerName, nSelectedNode.ConnectionString, Nothing, 999, False)
                    Case Else
                        ' This comparison is case-sensitive, unlike the check above. It only
                        ' updates the status text for server nodes whose text names no monitor.
                        If "ss".Equals(nSelectedNode.Tag) Then
                            Panel0.Text = "Last Action on: " + nSelectedNode.Text
                        End If
                End Select

            End If

        Catch ex As IndexOutOfRangeException
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)

        Catch ex As ArgumentException
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)

        Catch ex As InvalidCastException
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)

        Catch ex As Exception
            mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)

        Finally
            ' The tree window is refreshed on every path, including early exits.
            dcwObjTree.Refresh()

        End Try

    End Sub

    ''' <summary>
    ''' Only a right click is handled. The node under the pointer, not the previously selected one,
    ''' becomes the selection, so later menu commands act on it.
    ''' </summary>
    Private Sub XTree_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles XTree.MouseUp
        Try

            If e.Button = System.Windows.Forms.MouseButtons.Right Then

                If XTree Is Nothing OrElse XTree.Nodes.Count = 0 Then
                    Exit Sub
                End If

                Dim myPoint As New Point(e.X, e.Y)
                Dim nSelectedNode As zNode = CType(XTree.GetNodeAt(myPoint), zNode)

                If nSelectedNode Is Nothing Then
                    Exit Sub
                End If

                ' The point is converted from tree coordinates to screen coordinates and then to
                ' form coordinates, because the menu is shown relative to Me.
                Dim ctxPoint = XTree.PointToScreen(myPoint)
                Dim ctxFormPoint = Me.PointToClient(ctxPoint)

                If nSelectedNode Is Nothing Then
                    Exit Sub
                End If

                XTree.SelectedNode = nSelectedNode

                ' Only nodes whose tag is exactly "ss" (case-sensitive) get the reports menu;
                ' other nodes are selected without a menu.
                If nSelectedNode.Tag.ToString.Equals("ss") Then

                    Dim MajorVersion As Integer = nSelectedNode.MajorVersion

                    ' The trace file report item is enabled only for major versions 91 and 10. A
                    ' value of 0, 71, 88 or any other value disables it.
                    Select Case MajorVersion
                        Case 0
                            mnuTraceFileReports.Enabled = False
                        Case 71, 88
                            mnuTraceFileReports.Enabled = False
                        Case 91
                            mnuTraceFileReports.Enabled = True
                        Case 10
                            mnuTraceFileReports.Enabled = True
                        Case Else
                            mnuTraceFileReports.Enabled = False
                    End Select

                    ctxReports.Show(Me, ctxFormPoint)

                End If

            End If
        Catch ex As NullReferenceException
            '//forget it. 
        Catch ex As Exception
            ' A NullReferenceException is ignored silently. Any other exception is logged only
            ' when VB's Err.Number is nonzero.
            If Err.Number <> 0 Then mxErrorHandler.WriteToErrorLog(ex.ToString)
        End Try
    End Sub

#End Region


#Region "Load XML Functions"

    ''' <summary>
    ''' Returns the whole text of AppConnName.txt in the application folder, untrimmed, when that
    ''' file exists. Otherwise, or on an IOException, it returns the default title.
    ''' </summary>
    Private Shared Function GetAppConnName() As String
        Try
            Dim ic As String = "SQL SPY 6 Live Monitoring Edition"
            If IO.File.Exists(Common.sAppPath + "\AppConnName.txt") Then
                ic = My.Computer.FileSystem.ReadAllText(Common.sAppPath + "\AppConnName.txt")
            End If

            Return ic
        Catch ex As IO.IOException
            Return "SQL SPY 6 Live Monitoring Edition"
        End Try
    End Function

    Private Sub LoadStatusBar()

        ' Adds StatusStrip1 to the form's own controls.
        Controls.Add(Me.StatusStrip1)
    End Sub

#End Region
    Private Sub HortToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HortToolStripMenuItem.Click
        ' Tiles the open windows with the "horz" option, then returns focus to the tree window.
        Tile("horz")
        dcwObjTree.Focus()
    End Sub

End Class
