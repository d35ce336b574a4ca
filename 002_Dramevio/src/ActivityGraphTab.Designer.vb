<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ActivityGraphTab
    Inherits Dramevio.TheTabDoc

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            If disposing AndAlso mBkWorkerEx IsNot Nothing Then
                mBkWorkerEx.Dispose()
                mBkWorkerEx = Nothing
            End If
            If disposing AndAlso GraphWorkload IsNot Nothing Then
                GraphWorkload.Dispose()
                GraphWorkload = Nothing
            End If
            If disposing AndAlso ResourceBars1 IsNot Nothing Then
                ResourceBars1.Dispose()
                ResourceBars1 = Nothing
            End If
        Finally
            MyBase.Dispose(disposing)
            ForceGarbageCollection()
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ActivityGraphTab))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.mContextMnu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.muBackColor = New System.Windows.Forms.ToolStripMenuItem
        Me.muGridColor = New System.Windows.Forms.ToolStripMenuItem
        Me.muLineColor = New System.Windows.Forms.ToolStripMenuItem
        Me.mnHideTimeLine = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tmrGraph = New System.Windows.Forms.Timer(Me.components)
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.tbPause = New System.Windows.Forms.ToolStripButton
        Me.tbCopy = New System.Windows.Forms.ToolStripButton
        Me.tbClear = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripNum1 = New Dramevio.ToolStripNum()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.tbMessage = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.tbInfo = New System.Windows.Forms.ToolStripButton
        Me.SplitContainer1.SuspendLayout()
        Me.mContextMnu.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.BackColor = System.Drawing.Color.Black
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.BackColor = System.Drawing.Color.Black
        Me.SplitContainer1.Size = New System.Drawing.Size(724, 332)
        Me.SplitContainer1.SplitterDistance = 124
        Me.SplitContainer1.TabIndex = 32
        '
        'mContextMnu
        '
        Me.mContextMnu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.muBackColor, Me.muGridColor, Me.muLineColor, Me.mnHideTimeLine})
        Me.mContextMnu.Name = "mContextMnu"
        Me.mContextMnu.Size = New System.Drawing.Size(137, 92)
        '
        'muBackColor
        '
        Me.muBackColor.Image = CType(resources.GetObject("muBackColor.Image"), System.Drawing.Image)
        Me.muBackColor.Name = "muBackColor"
        Me.muBackColor.Size = New System.Drawing.Size(136, 22)
        Me.muBackColor.Text = "Back Color"
        '
        'muGridColor
        '
        Me.muGridColor.Image = CType(resources.GetObject("muGridColor.Image"), System.Drawing.Image)
        Me.muGridColor.Name = "muGridColor"
        Me.muGridColor.Size = New System.Drawing.Size(136, 22)
        Me.muGridColor.Text = "Grid Color"
        '
        'muLineColor
        '
        Me.muLineColor.Image = CType(resources.GetObject("muLineColor.Image"), System.Drawing.Image)
        Me.muLineColor.Name = "muLineColor"
        Me.muLineColor.Size = New System.Drawing.Size(136, 22)
        Me.muLineColor.Text = "Line Color"
        '
        'mnHideTimeLine
        '
        Me.mnHideTimeLine.CheckOnClick = True
        Me.mnHideTimeLine.Name = "mnHideTimeLine"
        Me.mnHideTimeLine.Size = New System.Drawing.Size(136, 22)
        Me.mnHideTimeLine.Text = "Hide Timeline"
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 15000
        Me.ToolTip1.ForeColor = System.Drawing.Color.Black
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        Me.ToolTip1.ShowAlways = True
        Me.ToolTip1.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ToolTip1.ToolTipTitle = "SQL SPY Information"
        '
        'tmrGraph
        '
        Me.tmrGraph.Interval = 3000
        '
        'ColorDialog1
        '
        Me.ColorDialog1.Color = System.Drawing.Color.Blue
        Me.ColorDialog1.FullOpen = True
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbPause, Me.tbCopy, Me.tbClear, Me.ToolStripSeparator3, Me.ToolStripLabel1, Me.ToolStripSeparator4, Me.ToolStripNum1, Me.ToolStripSeparator5, Me.tbMessage, Me.ToolStripSeparator6, Me.tbInfo})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip1.Size = New System.Drawing.Size(831, 25)
        Me.ToolStrip1.TabIndex = 30
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tbPause
        '
        Me.tbPause.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbPause.Image = CType(resources.GetObject("tbPause.Image"), System.Drawing.Image)
        Me.tbPause.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbPause.Name = "tbPause"
        Me.tbPause.Size = New System.Drawing.Size(23, 22)
        Me.tbPause.ToolTipText = "Start and Stop"
        '
        'tbCopy
        '
        Me.tbCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbCopy.Image = CType(resources.GetObject("tbCopy.Image"), System.Drawing.Image)
        Me.tbCopy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbCopy.Name = "tbCopy"
        Me.tbCopy.Size = New System.Drawing.Size(23, 22)
        Me.tbCopy.ToolTipText = "Copy Graph to Clipboard"
        '
        'tbClear
        '
        Me.tbClear.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbClear.Image = CType(resources.GetObject("tbClear.Image"), System.Drawing.Image)
        Me.tbClear.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbClear.Name = "tbClear"
        Me.tbClear.Size = New System.Drawing.Size(23, 22)
        Me.tbClear.Text = "Clear"
        Me.tbClear.ToolTipText = "Clear and Reset Graph"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(75, 22)
        Me.ToolStripLabel1.Text = "Refresh Rate:"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripNum1
        '
        Me.ToolStripNum1.AutoSize = False
        Me.ToolStripNum1.MaxValue = 120
        Me.ToolStripNum1.MinValue = 3
        Me.ToolStripNum1.Name = "ToolStripNum1"
        Me.ToolStripNum1.Size = New System.Drawing.Size(45, 21)
        Me.ToolStripNum1.ToolTipText = "Refresh Rate"
        Me.ToolStripNum1.Value = 5
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'tbMessage
        '
        Me.tbMessage.Name = "tbMessage"
        Me.tbMessage.Size = New System.Drawing.Size(0, 22)
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'tbInfo
        '
        Me.tbInfo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbInfo.Image = Global.Dramevio.My.Resources.Resources.shell32_dll_Ico1106_ico_Ico1
        Me.tbInfo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbInfo.Name = "tbInfo"
        Me.tbInfo.Size = New System.Drawing.Size(23, 22)
        Me.tbInfo.Text = "Feature Information"
        '
        'ActivityGraphTab
        '
        Me.AllowDockBottom = True
        Me.AllowDockLeft = True
        Me.AllowDockRight = True
        Me.AllowDockTop = True
        Me.AllowDrop = True
        Me.AllowFloat = True
        Me.AllowKeyboardFocus = True
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Text = "Activity Graph"
        Me.SplitContainer1.ResumeLayout(False)
        Me.mContextMnu.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As New System.Windows.Forms.SplitContainer
    Friend WithEvents mContextMnu As New System.Windows.Forms.ContextMenuStrip
    Friend WithEvents muBackColor As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents muGridColor As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents muLineColor As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnHideTimeLine As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTip1 As New System.Windows.Forms.ToolTip
    Friend WithEvents tmrGraph As New System.Windows.Forms.Timer
    Friend WithEvents ColorDialog1 As New System.Windows.Forms.ColorDialog
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tbPause As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbCopy As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripNum1 As Dramevio.ToolStripNum
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbClear As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbMessage As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbInfo As System.Windows.Forms.ToolStripButton
End Class
