<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UserConnTab
    Inherits TheTabDoc

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
                If Not connection Is Nothing Then
                    connection.Close()
                    connection.Dispose()
                    connection = Nothing
                End If
                If GridBindingSource IsNot Nothing Then GridBindingSource.Dispose()
                If mBkWorkerEx IsNot Nothing Then mBkWorkerEx.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
            ForceGarbageCollection()
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UserConnTab))
        Me.tmrScan = New System.Windows.Forms.Timer(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tbPause = New System.Windows.Forms.ToolStripButton()
        Me.tbSaveAs = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbFilter = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripNum1 = New Dramevio.ToolStripNum()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblFilterDisplayText = New System.Windows.Forms.ToolStripLabel()
        Me.tbMessage = New System.Windows.Forms.ToolStripLabel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.lblFilter = New System.Windows.Forms.ToolStripStatusLabel()
        Me.cboColumns = New System.Windows.Forms.ToolStripDropDownButton()
        Me.cboExpressions = New System.Windows.Forms.ToolStripDropDownButton()
        Me.tbFilterOn = New System.Windows.Forms.ToolStripSplitButton()
        Me.txtFilterOn = New System.Windows.Forms.ToolStripTextBox()
        Me.lblLastUpdated = New System.Windows.Forms.ToolStripStatusLabel()
        Me.kDataGridView = New Dramevio.SuperDGV()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbInfo = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.kDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tmrScan
        '
        Me.tmrScan.Interval = 2300
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbPause, Me.tbSaveAs, Me.ToolStripSeparator2, Me.tbFilter, Me.ToolStripSeparator1, Me.ToolStripLabel1, Me.ToolStripSeparator4, Me.ToolStripNum1, Me.ToolStripSeparator3, Me.lblFilterDisplayText, Me.tbMessage, Me.ToolStripSeparator5, Me.tbInfo})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 3)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip1.Size = New System.Drawing.Size(24, 94)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tbPause
        '
        Me.tbPause.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbPause.Image = CType(resources.GetObject("tbPause.Image"), System.Drawing.Image)
        Me.tbPause.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbPause.Name = "tbPause"
        Me.tbPause.Size = New System.Drawing.Size(23, 20)
        Me.tbPause.ToolTipText = "Pause"
        '
        'tbSaveAs
        '
        Me.tbSaveAs.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbSaveAs.Image = CType(resources.GetObject("tbSaveAs.Image"), System.Drawing.Image)
        Me.tbSaveAs.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbSaveAs.Name = "tbSaveAs"
        Me.tbSaveAs.Size = New System.Drawing.Size(23, 20)
        Me.tbSaveAs.ToolTipText = "Create Report"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 6)
        '
        'tbFilter
        '
        Me.tbFilter.CheckOnClick = True
        Me.tbFilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbFilter.Image = My.Resources.Resources.Filter2HS
        Me.tbFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbFilter.Name = "tbFilter"
        Me.tbFilter.Size = New System.Drawing.Size(23, 20)
        Me.tbFilter.ToolTipText = "Turn On\Off Filtering"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 6)
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(75, 13)
        Me.ToolStripLabel1.Text = "Refresh Rate:"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 6)
        '
        'ToolStripNum1
        '
        Me.ToolStripNum1.AutoSize = False
        Me.ToolStripNum1.MaxValue = 120
        Me.ToolStripNum1.MinValue = 3
        Me.ToolStripNum1.Name = "ToolStripNum1"
        Me.ToolStripNum1.Size = New System.Drawing.Size(120, 20)
        Me.ToolStripNum1.Value = 5
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 6)
        '
        'lblFilterDisplayText
        '
        Me.lblFilterDisplayText.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.lblFilterDisplayText.Name = "lblFilterDisplayText"
        Me.lblFilterDisplayText.Size = New System.Drawing.Size(0, 0)
        Me.lblFilterDisplayText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbMessage
        '
        Me.tbMessage.Name = "tbMessage"
        Me.tbMessage.Size = New System.Drawing.Size(0, 0)
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 15000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        Me.ToolTip1.ShowAlways = True
        Me.ToolTip1.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ToolTip1.ToolTipTitle = "User Connection Information"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblFilter, Me.cboColumns, Me.cboExpressions, Me.tbFilterOn, Me.lblLastUpdated})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 0)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.ManagerRenderMode
        Me.StatusStrip1.Size = New System.Drawing.Size(200, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 0
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'lblFilter
        '
        Me.lblFilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.lblFilter.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFilter.Name = "lblFilter"
        Me.lblFilter.Size = New System.Drawing.Size(55, 17)
        Me.lblFilter.Text = "Filtering:"
        Me.lblFilter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboColumns
        '
        Me.cboColumns.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.cboColumns.Image = CType(resources.GetObject("cboColumns.Image"), System.Drawing.Image)
        Me.cboColumns.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cboColumns.Name = "cboColumns"
        Me.cboColumns.Size = New System.Drawing.Size(60, 20)
        Me.cboColumns.Text = "Columns"
        '
        'cboExpressions
        '
        Me.cboExpressions.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.cboExpressions.Image = CType(resources.GetObject("cboExpressions.Image"), System.Drawing.Image)
        Me.cboExpressions.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cboExpressions.Name = "cboExpressions"
        Me.cboExpressions.Size = New System.Drawing.Size(77, 20)
        Me.cboExpressions.Text = "Expressions"
        Me.cboExpressions.ToolTipText = "Expressions"
        '
        'tbFilterOn
        '
        Me.tbFilterOn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tbFilterOn.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.txtFilterOn})
        Me.tbFilterOn.Image = CType(resources.GetObject("tbFilterOn.Image"), System.Drawing.Image)
        Me.tbFilterOn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbFilterOn.Name = "tbFilterOn"
        Me.tbFilterOn.Size = New System.Drawing.Size(79, 20)
        Me.tbFilterOn.Text = "Filter On ..."
        Me.tbFilterOn.ToolTipText = "Filter on text"
        '
        'txtFilterOn
        '
        Me.txtFilterOn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtFilterOn.Name = "txtFilterOn"
        Me.txtFilterOn.Size = New System.Drawing.Size(100, 21)
        '
        'lblLastUpdated
        '
        Me.lblLastUpdated.Name = "lblLastUpdated"
        Me.lblLastUpdated.Size = New System.Drawing.Size(75, 13)
        Me.lblLastUpdated.Spring = True
        Me.lblLastUpdated.Text = "Last Updated:"
        Me.lblLastUpdated.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'kDataGridView
        '
        Me.kDataGridView.AllowUserToAddRows = False
        Me.kDataGridView.AllowUserToDeleteRows = False
        Me.kDataGridView.AllowUserToOrderColumns = True
        Me.kDataGridView.AllowUserToResizeRows = False
        Me.kDataGridView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.kDataGridView.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.kDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.kDataGridView.GridColor = System.Drawing.Color.LightGray
        Me.kDataGridView.Location = New System.Drawing.Point(0, 0)
        Me.kDataGridView.Name = "kDataGridView"
        Me.kDataGridView.ReadOnly = True
        Me.kDataGridView.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.kDataGridView.RowHeadersWidth = 25
        Me.kDataGridView.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.kDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.kDataGridView.ShowEditingIcon = False
        Me.kDataGridView.Size = New System.Drawing.Size(240, 150)
        Me.kDataGridView.TabIndex = 0
        Me.kDataGridView.VirtualMode = True
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 6)
        '
        'tbInfo
        '
        Me.tbInfo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbInfo.Image = My.Resources.Resources.shell32_dll_Ico1106_ico_Ico1
        Me.tbInfo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbInfo.Name = "tbInfo"
        Me.tbInfo.Size = New System.Drawing.Size(23, 20)
        Me.tbInfo.Text = "ToolStripButton1"
        Me.tbInfo.ToolTipText = "Feature Information"
        '
        'UserConnTab
        '
        Me.AllowDockBottom = True
        Me.AllowDockLeft = True
        Me.AllowDockRight = True
        Me.AllowDockTop = True
        Me.AllowDrop = True
        Me.AllowFloat = True
        Me.AllowKeyboardFocus = True
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PersistState = True
        Me.Text = "User Connections"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        CType(Me.kDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tmrScan As System.Windows.Forms.Timer
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tbSaveAs As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbPause As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents lblFilter As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents cboColumns As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents cboExpressions As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents tbFilterOn As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents txtFilterOn As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents tbFilter As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblLastUpdated As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblFilterDisplayText As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents kDataGridView As Dramevio.SuperDGV
    Friend WithEvents ToolStripNum1 As Dramevio.ToolStripNum
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbMessage As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbInfo As System.Windows.Forms.ToolStripButton
End Class
