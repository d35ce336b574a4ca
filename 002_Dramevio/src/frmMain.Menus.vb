' Handles the main form's menu and docking events: window commands, closing and tiling tabbed
' documents, and adding or removing servers in the server tree. Tile rebuilds the layout of the
' active document's container and gets its grid size from CalculateRowsAndCols. Adding a server
' runs the registration dialog, then BuildConnString, then a version probe through Common, then
' AddNewServerToTree, and finally QuickSaveTreeList writes the tree encrypted to disk.
' QuickLoadTree rebuilds XTree from the decrypted tree file. Several steps pass state through
' shared Common fields such as ErrCode and MajorVersionSQL, which are reset to zero around each
' use.
Imports System.Data.SqlClient
Imports System.security.permissions
Imports System.Text
Imports System.IO
Imports Microsoft.Win32

Partial Public Class frmMain
  Inherits System.Windows.Forms.Form


''' <summary>
''' Tiles the open documents in one vertical split and then moves keyboard focus back to the object
''' tree window.
''' </summary>
Private Sub VerticalToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VerticalToolStripMenuItem.Click
  Me.Tile("vert")
  Me.dcwObjTree.Focus()
End Sub

''' <summary>
''' Gathers the documents back into a single tabbed container and then returns focus to the object
''' tree window.
''' </summary>
Private Sub MergeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MergeToolStripMenuItem.Click
  Me.Tile("merge")
  Me.dcwObjTree.Focus()
End Sub

Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
  Me.Close()
End Sub

Private Sub mnuCloseAllBut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCloseAllBut.Click
  ' Passes the active document's hash code, and CloseAllTabs disposes every document whose hash
  ' code differs. With no active document there is nothing to keep or close.
  If Me.SandDockManager1.ActiveTabbedDocument Is Nothing Then Return
  Me.CloseAllTabs(Me.SandDockManager1.ActiveTabbedDocument.GetHashCode)
End Sub

Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClose.Click
  Try
    ' With no documents there is nothing to close. If ActiveTabbedDocument is still Nothing, the
    ' resulting NullReferenceException goes to the error handler.
    If Me.SandDockManager1.Documents Is Nothing OrElse Me.SandDockManager1.Documents.Length = 0 Then Return
    Me.SandDockManager1.ActiveTabbedDocument.Close()

  Catch nEx As NullReferenceException
    mxErrorHandler.ErrHandler(nEx, System.Reflection.MethodBase.GetCurrentMethod().Name)

  End Try
End Sub

Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
  ' The dialog is modal, so Dispose runs only after the user closes it. Refresh then repaints the
  ' main form.
  Dim AboutBox As New AboutBox
  AboutBox.ShowDialog()
  AboutBox.Dispose()
  Me.Refresh()

End Sub

Private Sub ShowServerTreeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowServerTreeToolStripMenuItem.Click
  ' Does nothing if the tree window is already open. Otherwise it reopens the window in its last
  ' state: floating if it was floating, or at its last docked position.
  If Me.dcwObjTree.IsOpen Then Exit Sub
  If Me.dcwObjTree.IsAccessible Then Exit Sub
  If Not Me.dcwObjTree.IsDocked Then
    Me.dcwObjTree.OpenFloating(TD.SandDock.WindowOpenMethod.OnScreenActivate)
  Else
    Me.dcwObjTree.OpenDocked(Me.dcwObjTree.LastDockedPosition)
  End If
End Sub

Private Sub mnuVisitFensaRel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVisitFensaRel.Click
  Help.ShowHelp(Me, "http://www.dbinspector.example")
End Sub

Private Sub PreferncesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreferncesToolStripMenuItem.Click
  ' The Finally block reloads settings through Common.ReadRegSetParams whether the dialog closed
  ' normally or threw, so any changes it saved take effect right away.
  Dim tmpDlg As frmPreferences
  Try
    tmpDlg = New frmPreferences
    tmpDlg.ShowDialog()
    tmpDlg.Dispose()

  Catch ex As Exception
    mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod().Name)
    If tmpDlg IsNot Nothing Then tmpDlg.Dispose()
  Finally
    Common.ReadRegSetParams()

  End Try

End Sub

Private Sub CloseAllTabsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseAllTabsToolStripMenuItem.Click
  Me.CloseAllTabs()
End Sub

Private Sub ShowActiveTabMenuToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowActiveTabMenuToolStripMenuItem.Click
  ' A checked item turns the docking manager's overflow menu off (None). An unchecked item shows
  ' the list as a Menu.
  If Me.ShowActiveTabMenuToolStripMenuItem.Checked = True Then
    Me.SandDockManager1.DocumentOverflow = TD.SandDock.DocumentOverflowMode.None
  Else
    Me.SandDockManager1.DocumentOverflow = TD.SandDock.DocumentOverflowMode.Menu
  End If
End Sub
 
Private Sub SandDockManager1_DockControlActivated(ByVal sender As Object, ByVal e As TD.SandDock.DockControlEventArgs) Handles SandDockManager1.DockControlActivated
  ' Only tabbed documents update the status panel. Other dock controls, such as the tree window,
  ' leave Panel0's text as it was.
  If TypeOf e.DockControl Is TD.SandDock.TabbedDocument Then
    If Me.SandDockManager1.Documents.Length > 0 Then
      Me.Panel0.Text = e.DockControl.TabText
    End If
  End If
End Sub

Private Sub SandDockManager1_DockControlAdded(ByVal sender As Object, ByVal e As TD.SandDock.DockControlEventArgs) Handles SandDockManager1.DockControlAdded
  ' Re-optimizes the document layout after a control is added, but only while at least one
  ' document exists.
  If Me.SandDockManager1.Documents Is Nothing Then Exit Sub
  If Me.SandDockManager1.Documents.Length > 0 Then
    Me.SandDockManager1.DocumentContainer.LayoutSystem.Optimize()
  End If

End Sub

Private Sub SandDockManager1_DockControlRemoved(ByVal sender As Object, ByVal e As TD.SandDock.DockControlEventArgs) Handles SandDockManager1.DockControlRemoved
  ' Re-optimizes the layout after a removal, but only if documents remain. When the last document
  ' closes, nothing is done.
  If Me.SandDockManager1.Documents Is Nothing Then Exit Sub
  If Me.SandDockManager1.Documents.Length > 0 Then
    Me.SandDockManager1.DocumentContainer.LayoutSystem.Optimize()
  End If
End Sub

Private Sub SandDockManager1_ShowActiveFilesList(ByVal sender As Object, ByVal e As TD.SandDock.ActiveFilesListEventArgs) Handles SandDockManager1.ShowActiveFilesList
  Dim theMenuItems As MenuItem()
  Dim cm As ContextMenu
  Dim ni As frmMain.ActiveFileMenuItem

  Try
    ' Builds one ActiveFileMenuItem per window, in the order of e.Windows. With zero windows the
    ' upper bound is -1, so the array is empty and the menu is shown with no items.
    theMenuItems = New MenuItem(e.Windows.Length - 1) {}

    For i As Integer = 0 To e.Windows.Length - 1
      ni = New ActiveFileMenuItem(e.Windows(i))
      theMenuItems(i) = ni
    Next

    ' The popup opens on the control and at the position supplied by the event, so it appears
    ' where the docking manager requested the list.
    cm = New ContextMenu(theMenuItems)
    cm.Show(e.Control, e.Position)

  Catch nEx As NullReferenceException
    mxErrorHandler.ErrHandler(nEx, System.Reflection.MethodBase.GetCurrentMethod().Name)

  Catch ioEx As IndexOutOfRangeException
    mxErrorHandler.ErrHandler(ioEx, System.Reflection.MethodBase.GetCurrentMethod().Name)

  Catch aEx As ArithmeticException
    mxErrorHandler.ErrHandler(aEx, System.Reflection.MethodBase.GetCurrentMethod().Name)

  End Try
End Sub

''' <summary>
''' Rows is taken from the document count and Cols is the ceiling of count divided by rows. For 6
''' documents: r=3, c=2. For 5: r=2, c=3. For 8: r=4, c=2. For 3: r=1, c=3. If an
''' ArithmeticException occurs, Rows and Cols keep the values the caller passed in.
''' </summary>
Private Sub CalculateRowsAndCols(ByRef Rows As Integer, ByRef Cols As Integer)
  Dim r As Integer, c As Integer
  Try
    r = 1 : c = 1

    Select Case Me.SandDockManager1.Documents.Length
      Case Is > 7 : r = 4
      Case Is > 5 : r = 3
      Case Is > 3 : r = 2
      Case Else : r = 1
    End Select
    c = CInt(Math.Ceiling(Me.SandDockManager1.Documents.Length / r))
    Rows = r : Cols = c

  Catch ae As ArithmeticException
  End Try
End Sub

Private Sub Tile(ByVal TileHow As String)
  Dim ContainerMain As TD.SandDock.DockContainer
  Dim lswManager As TD.SandDock.DocumentLayoutSystem
  Dim splitLSW As TD.SandDock.SplitLayoutSystem
  Dim dd As TD.SandDock.TabbedDocument
  Dim row As Integer, col As Integer
  Try
    ' An empty or missing document list leaves the layout untouched, so the code below can rely on
    ' at least one document.
    If Me.SandDockManager1.Documents Is Nothing OrElse Me.SandDockManager1.Documents.Length = 0 Then Return
    ' Every other document is docked next to the active one, so all of them share the active
    ' document's container. That container is the one whose LayoutSystem gets replaced below.
    dd = Me.SandDockManager1.ActiveTabbedDocument
    'open all
    For Each tdd As TD.SandDock.TabbedDocument In Me.SandDockManager1.Documents
      If tdd IsNot dd Then tdd.DockNextTo(dd)
    Next tdd

    ContainerMain = Me.SandDockManager1.ActiveTabbedDocument.LayoutSystem.DockContainer

    'create new manager
    splitLSW = New TD.SandDock.SplitLayoutSystem
    row = 1 : col = 1
    ' Row and column counts are only used by the "horz" branch. The 1 and 1 defaults remain if
    ' CalculateRowsAndCols fails.
    CalculateRowsAndCols(row, col)

    If String.Compare(TileHow, "vert", StringComparison.OrdinalIgnoreCase) = 0 Then
      'first copy original array then create a layout system for each document and add to the split container
      splitLSW.SplitMode = System.Windows.Forms.Orientation.Vertical
      ' Works from a copy of the Documents array taken before any document is moved, then gives
      ' each document its own DocumentLayoutSystem inside one vertical split.
      Dim tddSaved As TD.SandDock.TabbedDocument() = _
      New TD.SandDock.TabbedDocument(Me.SandDockManager1.Documents.Length - 1) {}
      Array.Copy(Me.SandDockManager1.Documents, tddSaved, tddSaved.Length)
      For Each tdd As TD.SandDock.TabbedDocument In tddSaved
        lswManager = New TD.SandDock.DocumentLayoutSystem
        lswManager.Controls.Add(tdd)
        splitLSW.LayoutSystems.Add(lswManager)
      Next tdd

      'set up and dock the controls
      tddSaved = Nothing
      ' Assigning the split as the container's layout system applies the new arrangement.
      ' Reactivating dd keeps the previously active document selected.
      ContainerMain.LayoutSystem = splitLSW
      dd.Activate()

    ElseIf String.Compare(TileHow, "horz", StringComparison.OrdinalIgnoreCase) = 0 Then
      splitLSW.SplitMode = System.Windows.Forms.Orientation.Horizontal
      Dim tddSaved As TD.SandDock.TabbedDocument() = _
      New TD.SandDock.TabbedDocument(Me.SandDockManager1.Documents.Length - 1) {}
      Array.Copy(Me.SandDockManager1.Documents, tddSaved, tddSaved.Length)

      'top level split manager has a number of child split managers
      For i As Integer = 0 To row - 1
        Dim implantSplitLSW As New TD.SandDock.SplitLayoutSystem

        implantSplitLSW.SplitMode = System.Windows.Forms.Orientation.Vertical
        For j As Integer = 0 To col - 1
          If (i * col) + j < tddSaved.Length Then
            Dim tdd As TD.SandDock.TabbedDocument = tddSaved(i * col + j)
            lswManager = New TD.SandDock.DocumentLayoutSystem
            lswManager.Controls.Add(tdd)
            implantSplitLSW.LayoutSystems.Add(lswManager)
          End If
        Next
        ' Each row split is added to the outer horizontal split even when it holds fewer than col
        ' documents.
        splitLSW.LayoutSystems.Add(implantSplitLSW)
      Next i
      tddSaved = Nothing
      ContainerMain.LayoutSystem = splitLSW
      dd.Activate()
      'end of new TileHow = "horz"
    ElseIf String.Compare(TileHow, "merge", StringComparison.OrdinalIgnoreCase) = 0 Then
      ' Adds the documents back to the manager's DocumentContainer in reverse order of the
      ' Documents array, which merges them into tabs of that container.
      Dim tddSaved As TD.SandDock.TabbedDocument() = _
      New TD.SandDock.TabbedDocument(Me.SandDockManager1.Documents.Length - 1) {}
      Array.Copy(Me.SandDockManager1.Documents, tddSaved, tddSaved.Length)
      Array.Reverse(tddSaved)
      lswManager = New TD.SandDock.DocumentLayoutSystem
      For Each tdd As TD.SandDock.TabbedDocument In tddSaved
        Me.SandDockManager1.DocumentContainer.Controls.Add(tdd)
      Next tdd
      tddSaved = Nothing
    End If
  Catch ex As InvalidCastException
    mxErrorHandler.ErrHandler(ex, System.Reflection.MethodBase.GetCurrentMethod.Name)

  Catch ae As ArithmeticException
    mxErrorHandler.ErrHandler(ae, System.Reflection.MethodBase.GetCurrentMethod.Name)

  End Try
End Sub

''' <summary>
''' Disposes every document whose hash code differs from tdHashCode. Any exception is swallowed
''' silently, so a failure partway through leaves some documents open.
''' </summary>
Private Sub CloseAllTabs(ByVal tdHashCode As Integer)
  Dim dd As TD.SandDock.TabbedDocument
  Try
    If Not Me.SandDockManager1.Documents Is Nothing And Me.SandDockManager1.Documents.Length > 0 Then
      For Each dd In Me.SandDockManager1.Documents
        If Not dd.GetHashCode.Equals(tdHashCode) Then dd.Dispose()
      Next
    End If

  Catch
  End Try
End Sub

Private Sub SandDockManager1_ShowControlContextMenu(ByVal sender As Object, ByVal e As TD.SandDock.ShowControlContextMenuEventArgs) Handles SandDockManager1.ShowControlContextMenu
  ' Replaces the docking manager's own tab menu with ctxTabMenu, shown over the clicked dock
  ' control.
  Me.ctxTabMenu.Show(e.DockControl, e.Position)
End Sub

Private Sub KryptonContextMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KryptonContextMenuItem2.Click
  ' Registers a new server in the tree. It validates the dialog input, makes sure a root node
  ' exists or rejects a duplicate name, probes the server version, and only then adds the node and
  ' saves the tree.
  Dim tmpRegDlg As New frmReg
  Dim pwd As String = "", uid As String = "", server As String = ""
  Dim ConStr As String = ""
  tmpRegDlg.ShowDialog()
  If tmpRegDlg.Save Then
    server = tmpRegDlg.Server : uid = tmpRegDlg.uid : pwd = tmpRegDlg.pwd
    Dim loginType As Boolean = tmpRegDlg.UseWin  'False=sql True=win
    Try
      If server.Length = 0 Then
        MessageBox.Show("Please provide a SQL Server!", _
       "No SQL Server Provided", _
       MessageBoxButtons.OK, _
       MessageBoxIcon.Hand, _
       MessageBoxDefaultButton.Button1, _
       Common.GetMessageBoxOptions)
        Exit Sub 'it gets to finally so no need to clean up here
      End If


      ' A login name is required only for SQL authentication. Windows authentication may leave uid
      ' empty.
      If Not loginType AndAlso uid.Length = 0 Then
        MessageBox.Show("Please provide a login or use Windows Authorization", _
       "Login type not provided", _
       MessageBoxButtons.OK, _
       MessageBoxIcon.Hand, _
       MessageBoxDefaultButton.Button1, _
       Common.GetMessageBoxOptions)
        Exit Sub
      End If

      If (Me.XTree.Nodes Is Nothing) = False Then
        If Me.XTree.Nodes.Count > 0 Then
          ' Checks the new name against the existing nodes under the first top-level node, since
          ' server names in the tree must be unique.
          If TreeSupport.NodeNameExists(CType(Me.XTree.Nodes(0), zNode), server) Then
            MessageBox.Show("Server names must be unique", _
            "Duplicate Server Name Warning", _
            MessageBoxButtons.OK, _
            MessageBoxIcon.Hand, _
            MessageBoxDefaultButton.Button1, _
            Common.GetMessageBoxOptions)
            Exit Sub
          End If
        Else
          ' When the tree has no nodes, it creates the "SQL Servers" root first. "--" fills the
          ' connection and server fields, and Tag "root" marks the node.
          Dim TopLevelNode As New zNode
          With TopLevelNode
            .Text = "SQL Servers"
            .MajorVersion = 0
            .ConnectionString = "--"
            .ImageIndex = 0
            .SelectedImageIndex = 0
            .Tag = "root"
            .SQLServer = "--"
          End With
          Me.XTree.Nodes.Add(TopLevelNode)
        End If
      Else
        Dim TopLevelNode As New zNode
        With TopLevelNode
          .Text = "SQL Servers"
          .MajorVersion = 0
          .ConnectionString = "--"
          .ImageIndex = 0
          .SelectedImageIndex = 0
          .Tag = "root"
          .SQLServer = "--"
        End With
        Me.XTree.Nodes.Add(TopLevelNode)
      End If

      System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

      ' ErrCode is cleared before the probe so that any nonzero value afterward comes from
      ' GetSQLVersion on this connection string.
      Common.ErrCode = 0
      ConStr = frmMain.BuildConnString(server, loginType, uid, pwd)

      Common.MajorVersionSQL = Common.GetSQLVersion(ConStr)
      ' A version of zero or less means the probe failed. Only -200 shows a message; any other
      ' such value exits silently.
      If Common.MajorVersionSQL <= 0 Then
        If Common.MajorVersionSQL = -200 Then
          MessageBox.Show("SQL Server is not responding or is offline", _
       "SQL Error", _
       MessageBoxButtons.OK, _
       MessageBoxIcon.Hand, _
       MessageBoxDefaultButton.Button1, _
       Common.GetMessageBoxOptions)
        End If
        Exit Sub
      End If
      ' Error code 198 discards the entered server and credentials and clears ErrCode before
      ' leaving.
      If Common.ErrCode = 198 Then
        uid = "" : pwd = "" : server = ""
        Common.ErrCode = 0
        Exit Sub
      End If

      System.Windows.Forms.Cursor.Current = Cursors.Default
      ' Codes -1 and 170 exit silently. Codes 17, 18456 and 18452 show the messages below. Each
      ' case resets ErrCode to 0 before exiting, so the shared field does not leak into the next
      ' operation.
      Select Case Common.ErrCode
        Case -1 : Common.ErrCode = 0 : Exit Sub
        Case 170 : Common.ErrCode = 0 : Exit Sub
        Case 17
          MessageBox.Show("SQL Server does not exist or login incorrect.", _
       "Connection Error 17", _
       MessageBoxButtons.OK, _
       MessageBoxIcon.Hand, _
       MessageBoxDefaultButton.Button1, _
       Common.GetMessageBoxOptions)
          Common.ErrCode = 0 : Exit Sub

        Case 18456
          MessageBox.Show("Login failed for " & uid, _
         "Connection Error 18456", _
         MessageBoxButtons.OK, _
         MessageBoxIcon.Hand, _
         MessageBoxDefaultButton.Button1, _
         Common.GetMessageBoxOptions)
          Common.ErrCode = 0 : Exit Sub

        Case 18452
          MessageBox.Show("Not a Windows Account", _
         "Connection Error 18452", _
         MessageBoxButtons.OK, _
         MessageBoxIcon.Hand, _
         MessageBoxDefaultButton.Button1, _
         Common.GetMessageBoxOptions)
          Common.ErrCode = 0 : Exit Sub
      End Select

      Common.ErrCode = 0
      If Common.MajorVersionSQL <= 0 Then Exit Sub

      ' Values 70, 80, 90 and 10 are accepted, and 70 also shows a compatibility notice. Any other
      ' value shows "Version Unknown", but execution still continues to the add step.
      Select Case Common.MajorVersionSQL
        Case 70
          System.Windows.Forms.Cursor.Current = Cursors.Default
          MessageBox.Show("This version of SQL SPY is designed for SQL Server 2000 and above. Most features will work with SQL Server 7 SP3.", _
         "Version Response", _
         MessageBoxButtons.OK, _
         MessageBoxIcon.Hand, _
         MessageBoxDefaultButton.Button1, _
         Common.GetMessageBoxOptions)

          Common.ErrCode = 0
        Case 80
          Common.ErrCode = 0
        Case 90
          Common.ErrCode = 0

        Case 10
          Common.ErrCode = 0

        Case Else
          MessageBox.Show("Version Unknown", _
         "Param Error", _
         MessageBoxButtons.OK, _
         MessageBoxIcon.Hand, _
         MessageBoxDefaultButton.Button1, _
         Common.GetMessageBoxOptions())

      End Select

      If Common.ErrCode = 0 Then
        ' The server is added with its probed version only if the connection string passes
        ' IsValidSQLConnectionString. The tree is then saved immediately so the new entry
        ' persists.
        If IsValidSQLConnectionString(ConStr) Then
          AddNewServerToTree(server, ConStr, Common.MajorVersionSQL)
          Me.QuickSaveTreeList()
        End If
      End If

    Catch ioex As InvalidCastException
      mxErrorHandler.ErrHandler(ioex, System.Reflection.MethodBase.GetCurrentMethod.Name)

    Catch aex As ArgumentOutOfRangeException
      mxErrorHandler.ErrHandler(aex, System.Reflection.MethodBase.GetCurrentMethod.Name)

    Catch iox As IndexOutOfRangeException
      mxErrorHandler.ErrHandler(iox, System.Reflection.MethodBase.GetCurrentMethod.Name)

    Catch sex As System.Data.SqlClient.SqlException
      mxErrorHandler.ErrHandler(sex, System.Reflection.MethodBase.GetCurrentMethod.Name)

    Finally
      ' Runs on every exit from the Try, including the early Exit Sub paths: it restores the
      ' cursor and disposes the dialog.
      System.Windows.Forms.Cursor.Current = Cursors.Default
      If Not tmpRegDlg Is Nothing Then tmpRegDlg.Dispose()
    End Try
  Else
    ' The user cancelled without saving, so only the dialog needs disposing.
    tmpRegDlg.Dispose()
  End If
End Sub

Private Sub QuickLoadTree()
  Dim strTree As String, ue As New UnicodeEncoding
  Try
    ' With no saved file the current tree is left as it is.
    If Not File.Exists(Common.SrvConfigPath) Then Exit Sub

    ' Reads the file as UTF-16 text and decrypts it before parsing. Layout is suspended while the
    ' nodes are cleared and rebuilt, then resumed with a forced layout.
    strTree = safeNativeMethods.Decrypt(My.Computer.FileSystem.ReadAllText(Common.SrvConfigPath, ue))
    Me.XTree.SuspendLayout()
    Me.XTree.Nodes.Clear()
    TreeViewDataAccess.LoadFromHashTableTreeViewData(Me.XTree, strTree)
    Me.XTree.ResumeLayout(True)

  Catch nEx As NullReferenceException
    mxErrorHandler.ErrHandler(nEx, System.Reflection.MethodBase.GetCurrentMethod.Name)

  Catch ae As AccessViolationException
    mxErrorHandler.ErrHandler(ae, System.Reflection.MethodBase.GetCurrentMethod.Name)

  Catch ioe As IOException
    mxErrorHandler.ErrHandler(ioe, System.Reflection.MethodBase.GetCurrentMethod.Name)
  End Try
End Sub

''' <summary>
''' The loginType argument selects the template. True gives a trusted connection with Windows
''' authentication. False gives SQL authentication with Persist Security Info=False. Both templates
''' target the master catalog and tag the connection with Common.AppConnName.
''' </summary>
Private Shared Function BuildConnString(ByVal servername As String, ByVal loginType As Boolean, ByVal login As String, ByVal pwd As String) As String
  Dim ConStr As String = String.Empty

  If loginType Then 'winAuth
    ConStr = "Data Source=[~6];Initial Catalog=master;Application Name=" & Common.AppConnName & ";Trusted_Connection=yes"
    ConStr = ConStr.Replace(Common.STR_6, servername)

  Else
    ConStr = "Password=???;Persist Security Info=False;User ID=[~7];Initial Catalog=master;Application Name=" & Common.AppConnName & ";Data Source=[~6]"
    ' Replaces the Common.STR_6, STR_7 and STR_QuestionMarks tokens in the template with the
    ' server, login and password, in that order.
    ConStr = ConStr.Replace(Common.STR_6, servername)
    ConStr = ConStr.Replace(Common.STR_7, login)
    ConStr = ConStr.Replace(Common.STR_QuestionMarks, pwd)

  End If

  Return ConStr
End Function

Private Sub QuickSaveTreeList()
  Dim strTree As String
  Dim u As New UnicodeEncoding
  Dim strPath As String
  Try
    ' An empty tree writes nothing, so clearing the tree never overwrites the saved file with
    ' empty data.
    If Me.XTree.Nodes Is Nothing OrElse Me.XTree.Nodes.Count = 0 Then Exit Sub
    strTree = TreeViewDataAccess.SaveToHashTableTreeViewData(Me.XTree)
    strPath = (Common.sAppPath & "\c7f\srvs.dat")

    ' Deletes the old file first. WriteAllText with append False then writes the tree, encrypted
    ' with the machine key, as UTF-16 text.
    If File.Exists(strPath) Then File.Delete(strPath)
    My.Computer.FileSystem.WriteAllText(strPath, safeNativeMethods.Encrypt(safeNativeMethods.KeyType.MachineKey, strTree), False, u)

  Catch nEx As NullReferenceException
    mxErrorHandler.ErrHandler(nEx, System.Reflection.MethodBase.GetCurrentMethod.Name)

  Catch ae As AccessViolationException
    mxErrorHandler.ErrHandler(ae, System.Reflection.MethodBase.GetCurrentMethod.Name)

  Catch ioe As IOException
    mxErrorHandler.ErrHandler(ioe, System.Reflection.MethodBase.GetCurrentMethod.Name)
  End Try
End Sub

Private Sub RemoveSelectedServer()
  Dim result As DialogResult
  Try
    ' Only nodes tagged "ss" can be removed. If Tag is Nothing, the resulting
    ' NullReferenceException goes to the error handler.
    If Not Me.XTree.SelectedNode Is Nothing AndAlso _
    String.Compare(Me.XTree.SelectedNode.Tag.ToString, "ss", StringComparison.OrdinalIgnoreCase) = 0 Then
      ' The default button is No (Button2), so pressing Enter keeps the server.
      result = MessageBox.Show("Remove " & Me.XTree.SelectedNode.Text & " from the tree?", _
      "Warning", _
      MessageBoxButtons.YesNo, _
      MessageBoxIcon.Question, _
      MessageBoxDefaultButton.Button2, _
      Common.GetMessageBoxOptions)
      ' A confirmed removal is saved right away, so the file matches the tree.
      If result = DialogResult.Yes Then
        Me.XTree.SelectedNode.Remove()
        Me.QuickSaveTreeList()
      Else
        Exit Sub
      End If
    End If

  Catch nEx As NullReferenceException
    mxErrorHandler.ErrHandler(nEx, System.Reflection.MethodBase.GetCurrentMethod.Name)

  Catch ae As AccessViolationException
    mxErrorHandler.ErrHandler(ae, System.Reflection.MethodBase.GetCurrentMethod.Name)

  Catch ioe As IOException
    mxErrorHandler.ErrHandler(ioe, System.Reflection.MethodBase.GetCurrentMethod.Name)

  Finally
    ' Always reloads the tree from the saved file, even after No or an exception, so the displayed
    ' tree matches what is stored on disk.
    Me.QuickLoadTree()
  End Try

End Sub


End Class
