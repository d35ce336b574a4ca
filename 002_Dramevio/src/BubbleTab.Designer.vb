<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BubbleTab
    Inherits Dramevio.TheTabDoc

    'Component overrides dispose to clean up component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            If Not mBkWorkerEx Is Nothing Then
                mBkWorkerEx.Dispose()
                mBkWorkerEx = Nothing
            End If
            If Not _font Is Nothing Then
                _font.Dispose()
            End If
            _font = Nothing
            Ellipse1Brush.Dispose()
            Ellipse1Pen.Dispose()
            lMode = Nothing
            table.Dispose()
            table = Nothing
            If Not ds Is Nothing Then
                ds.Dispose()
                ds = Nothing
            End If
            If Not BubbleGraph.Image Is Nothing Then
                BubbleGraph.Image.Dispose()
            End If
            BubbleGraph.Image = Nothing
            If Not ConnTypeDisplayCntl Is Nothing Then
                ConnTypeDisplayCntl.Dispose()
                ConnTypeDisplayCntl = Nothing
            End If
        Finally
            MyBase.Dispose(disposing)
            ForceGarbageCollection()
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BubbleTab))
        Me.BubbleGraph = New System.Windows.Forms.PictureBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.tbPause = New System.Windows.Forms.ToolStripButton
        Me.tbRefresh = New System.Windows.Forms.ToolStripButton
        Me.tbCopy = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripNum1 = New Dramevio.ToolStripNum
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.tbMessage = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.tbInfo = New System.Windows.Forms.ToolStripButton
        CType(Me.BubbleGraph, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'BubbleGraph
        '
        Me.BubbleGraph.BackColor = System.Drawing.Color.Black
        Me.BubbleGraph.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BubbleGraph.Location = New System.Drawing.Point(24, 0)
        Me.BubbleGraph.Name = "BubbleGraph"
        Me.BubbleGraph.Size = New System.Drawing.Size(465, 266)
        Me.BubbleGraph.TabIndex = 3
        Me.BubbleGraph.TabStop = False
        '
        'ToolTip1
        '
        Me.ToolTip1.BackColor = System.Drawing.Color.Black
        Me.ToolTip1.ForeColor = System.Drawing.Color.DeepSkyBlue
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        '
        'Timer1
        '
        Me.Timer1.Interval = 5000
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Left
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbPause, Me.tbRefresh, Me.tbCopy, Me.ToolStripSeparator1, Me.ToolStripLabel1, Me.ToolStripSeparator2, Me.ToolStripNum1, Me.ToolStripSeparator3, Me.tbMessage, Me.ToolStripSeparator4, Me.tbInfo})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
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
        Me.tbRefresh.ToolTipText = "Force Reload"
        '
        'tbCopy
        '
        Me.tbCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbCopy.Image = CType(resources.GetObject("tbCopy.Image"), System.Drawing.Image)
        Me.tbCopy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbCopy.Name = "tbCopy"
        Me.tbCopy.Size = New System.Drawing.Size(73, 20)
        Me.tbCopy.Text = "Copy Image to Clipboard"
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
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(73, 6)
        '
        'tbInfo
        '
        Me.tbInfo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbInfo.Image = My.Resources.shell32_dll_Ico1106_ico_Ico1
        Me.tbInfo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbInfo.Name = "tbInfo"
        Me.tbInfo.Size = New System.Drawing.Size(73, 20)
        Me.tbInfo.Text = "ToolStripButton1"
        Me.tbInfo.ToolTipText = "Feature Information"
        '
        'BubbleTab
        '
        Me.AllowDockBottom = True
        Me.AllowDockLeft = True
        Me.AllowDockRight = True
        Me.AllowDockTop = True
        Me.AllowFloat = True
        Me.AllowKeyboardFocus = True
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PrimaryControl = Me.BubbleGraph
        Me.Text = "Connection Bubble Graph"
        CType(Me.BubbleGraph, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BubbleGraph As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tbRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbPause As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbCopy As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripNum1 As Dramevio.ToolStripNum
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbMessage As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbInfo As System.Windows.Forms.ToolStripButton

End Class
