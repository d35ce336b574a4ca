<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ServiceTab
    Inherits TD.SandDock.TabbedDocument

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
    End Sub

    'TabbedDocument overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            If Not Me.MyServiceChecker Is Nothing Then
                Me.MyServiceChecker.Dispose()
                Me.MyServiceChecker = Nothing
            End If
        Finally
            MyBase.Dispose(disposing)
            Common.ForceGarbageCollection()
        End Try
    End Sub

    'Required by the TabbedDocument Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the TabbedDocument Designer
    'It can be modified using the TabbedDocument Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ServiceTab))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tbPause = New System.Windows.Forms.ToolStripButton()
        Me.tbRefresh = New System.Windows.Forms.ToolStripButton()
        Me.tbColorize = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripNum1 = New Dramevio.ToolStripNum()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbMessage = New System.Windows.Forms.ToolStripLabel()
        Me.ValueLabel = New System.Windows.Forms.ToolStripLabel()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ServiceGrid = New Dramevio.SuperDGV()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbInfo = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.ServiceGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Left
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbPause, Me.tbRefresh, Me.tbColorize, Me.ToolStripSeparator1, Me.ToolStripLabel1, Me.ToolStripSeparator2, Me.ToolStripNum1, Me.ToolStripSeparator3, Me.tbMessage, Me.ToolStripSeparator4, Me.tbInfo})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip1.Size = New System.Drawing.Size(32, 266)
        Me.ToolStrip1.Stretch = True
        Me.ToolStrip1.TabIndex = 2
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tbPause
        '
        Me.tbPause.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbPause.Image = CType(resources.GetObject("tbPause.Image"), System.Drawing.Image)
        Me.tbPause.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbPause.Name = "tbPause"
        Me.tbPause.Size = New System.Drawing.Size(73, 20)
        Me.tbPause.Text = "Start and Stop"
        '
        'tbRefresh
        '
        Me.tbRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbRefresh.Image = CType(resources.GetObject("tbRefresh.Image"), System.Drawing.Image)
        Me.tbRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbRefresh.Name = "tbRefresh"
        Me.tbRefresh.Padding = New System.Windows.Forms.Padding(0, 1, 0, 2)
        Me.tbRefresh.Size = New System.Drawing.Size(73, 23)
        Me.tbRefresh.Text = "Reload"
        '
        'tbColorize
        '
        Me.tbColorize.Checked = True
        Me.tbColorize.CheckOnClick = True
        Me.tbColorize.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tbColorize.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbColorize.Image = My.Resources.Resources.ColorPal
        Me.tbColorize.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbColorize.Name = "tbColorize"
        Me.tbColorize.Size = New System.Drawing.Size(73, 20)
        Me.tbColorize.Text = "Colorize"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(73, 6)
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(73, 13)
        Me.ToolStripLabel1.Text = "Refresh Rate:"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(73, 6)
        '
        'ToolStripNum1
        '
        Me.ToolStripNum1.AutoSize = False
        Me.ToolStripNum1.MaxValue = 120
        Me.ToolStripNum1.MinValue = 3
        Me.ToolStripNum1.Name = "ToolStripNum1"
        Me.ToolStripNum1.Size = New System.Drawing.Size(43, 21)
        Me.ToolStripNum1.Value = 5
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(73, 6)
        '
        'tbMessage
        '
        Me.tbMessage.Name = "tbMessage"
        Me.tbMessage.Size = New System.Drawing.Size(73, 0)
        '
        'ValueLabel
        '
        Me.ValueLabel.BackColor = System.Drawing.Color.Transparent
        Me.ValueLabel.Name = "ValueLabel"
        Me.ValueLabel.Size = New System.Drawing.Size(70, 0)
        '
        'Timer1
        '
        '
        'ServiceGrid
        '
        Me.ServiceGrid.AllowUserToAddRows = False
        Me.ServiceGrid.AllowUserToOrderColumns = True
        Me.ServiceGrid.AllowUserToResizeRows = False
        Me.ServiceGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.ServiceGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ServiceGrid.GridColor = System.Drawing.Color.LightGray
        Me.ServiceGrid.Location = New System.Drawing.Point(0, 0)
        Me.ServiceGrid.Name = "ServiceGrid"
        Me.ServiceGrid.ReadOnly = True
        Me.ServiceGrid.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.ServiceGrid.RowHeadersWidth = 27
        Me.ServiceGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ServiceGrid.Size = New System.Drawing.Size(240, 150)
        Me.ServiceGrid.TabIndex = 0
        Me.ServiceGrid.VirtualMode = True
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(73, 6)
        '
        'tbInfo
        '
        Me.tbInfo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbInfo.Image = My.Resources.Resources.shell32_dll_Ico1106_ico_Ico1
        Me.tbInfo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbInfo.Name = "tbInfo"
        Me.tbInfo.Size = New System.Drawing.Size(73, 20)
        Me.tbInfo.Text = "ToolStripButton1"
        Me.tbInfo.ToolTipText = "Feature Information"
        '
        'ServiceTab
        '
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.ServiceGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tbPause As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripNum1 As Dramevio.ToolStripNum
    Friend WithEvents ValueLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ServiceGrid As Dramevio.SuperDGV
    Friend WithEvents tbColorize As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbMessage As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbInfo As System.Windows.Forms.ToolStripButton
End Class
