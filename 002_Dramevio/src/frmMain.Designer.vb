Imports System.Resources

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents ConfigureToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StartMonitoringToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RefreshConnectionInformationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents KryptonManager1 As ComponentFactory.Krypton.Toolkit.KryptonManager
    Friend WithEvents ThemeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripComboBox1 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents kryptonPaletteSparkleBlue As ComponentFactory.Krypton.Toolkit.KryptonPalette
    Friend WithEvents kryptonPaletteOffice2003 As ComponentFactory.Krypton.Toolkit.KryptonPalette
    Friend WithEvents kryptonPaletteSystem As ComponentFactory.Krypton.Toolkit.KryptonPalette
    Friend WithEvents kryptonPaletteOffice2007Blue As ComponentFactory.Krypton.Toolkit.KryptonPalette
    Friend WithEvents kryptonPaletteOffice2007Silver As ComponentFactory.Krypton.Toolkit.KryptonPalette
    Friend WithEvents kryptonPaletteOffice2007Black As ComponentFactory.Krypton.Toolkit.KryptonPalette
    Friend WithEvents kryptonPaletteSparklePurple As ComponentFactory.Krypton.Toolkit.KryptonPalette
    Friend WithEvents kryptonPaletteSparkleOrange As ComponentFactory.Krypton.Toolkit.KryptonPalette
    Friend WithEvents khgServerTree As ComponentFactory.Krypton.Toolkit.KryptonHeaderGroup
    Private WithEvents bsServerTree As ComponentFactory.Krypton.Toolkit.ButtonSpecHeaderGroup
    Private WithEvents ctxServerTree As ComponentFactory.Krypton.Toolkit.KryptonContextMenu
    Friend WithEvents KryptonContextMenuItems1 As ComponentFactory.Krypton.Toolkit.KryptonContextMenuItems
    Friend WithEvents KryptonContextMenuItem1 As ComponentFactory.Krypton.Toolkit.KryptonContextMenuItem
    Friend WithEvents KryptonContextMenuHeading1 As ComponentFactory.Krypton.Toolkit.KryptonContextMenuHeading
    Friend WithEvents KryptonContextMenuItem2 As ComponentFactory.Krypton.Toolkit.KryptonContextMenuItem
    Friend WithEvents kcOpenSQLRegWin As ComponentFactory.Krypton.Toolkit.KryptonCommand
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RemoveThisSQLServerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCopyConnectionStr As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PreferncesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveLayoutToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SetLayoutToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CloseAllTabsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents bSpecServerTreeCmd As ComponentFactory.Krypton.Toolkit.KryptonCommand
    Public Sub New()
        MyBase.New()
        mTagString = String.Empty
        guidArray = New ArrayList
        InitializeComponent()
        Try
            ' Double buffer the form.
            Me.SetStyle(ControlStyles.UserPaint, True)
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            Me.SetStyle(ControlStyles.DoubleBuffer, True)

            CType(ToolStripManager.Renderer, ToolStripProfessionalRenderer).RoundedEdges = False
            Cursor.Current = Cursors.Default
        Catch exp As InvalidCastException
            ErrHandler(exp, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub 'New


    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Component Designer generated code"
    Friend WithEvents imgLst_meta As System.Windows.Forms.ImageList
    Friend WithEvents XTree As System.Windows.Forms.TreeView
    Friend WithEvents mnuStartRecord As System.Windows.Forms.MenuItem
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpRoot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpOdessa As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVisitFensaRel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuAbout As System.Windows.Forms.ToolStripMenuItem

    'Builds the main window: menus, server tree in its dockable window, context menus, status bar, docking and palettes.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.imgLst_meta = New System.Windows.Forms.ImageList(Me.components)
        Me.XTree = New System.Windows.Forms.TreeView()
        Me.khgServerTree = New ComponentFactory.Krypton.Toolkit.KryptonHeaderGroup()
        Me.bsServerTree = New ComponentFactory.Krypton.Toolkit.ButtonSpecHeaderGroup()
        Me.ctxServerTree = New ComponentFactory.Krypton.Toolkit.KryptonContextMenu()
        Me.KryptonContextMenuItems1 = New ComponentFactory.Krypton.Toolkit.KryptonContextMenuItems()
        Me.KryptonContextMenuHeading1 = New ComponentFactory.Krypton.Toolkit.KryptonContextMenuHeading()
        Me.KryptonContextMenuItem1 = New ComponentFactory.Krypton.Toolkit.KryptonContextMenuItem()
        Me.KryptonContextMenuItem2 = New ComponentFactory.Krypton.Toolkit.KryptonContextMenuItem()
        Me.kcOpenSQLRegWin = New ComponentFactory.Krypton.Toolkit.KryptonCommand()
        Me.bSpecServerTreeCmd = New ComponentFactory.Krypton.Toolkit.KryptonCommand()
        Me.KryptonManager1 = New ComponentFactory.Krypton.Toolkit.KryptonManager()
        Me.kryptonPaletteOffice2003 = New ComponentFactory.Krypton.Toolkit.KryptonPalette()
        Me.kryptonPaletteOffice2007Black = New ComponentFactory.Krypton.Toolkit.KryptonPalette()
        Me.kryptonPaletteOffice2007Blue = New ComponentFactory.Krypton.Toolkit.KryptonPalette()
        Me.kryptonPaletteOffice2007Silver = New ComponentFactory.Krypton.Toolkit.KryptonPalette()
        Me.kryptonPaletteSystem = New ComponentFactory.Krypton.Toolkit.KryptonPalette()
        Me.kryptonPaletteSparkleBlue = New ComponentFactory.Krypton.Toolkit.KryptonPalette()
        Me.kryptonPaletteSparkleOrange = New ComponentFactory.Krypton.Toolkit.KryptonPalette()
        Me.kryptonPaletteSparklePurple = New ComponentFactory.Krypton.Toolkit.KryptonPalette()
        Me.SandDockManager1 = New TD.SandDock.SandDockManager(Me.components)
        Me.dcwObjTree = New TD.SandDock.DockableWindow()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem("&File")
        Me.PreferncesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("&Preferences...")
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveLayoutToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem("&Save Layout")
        Me.SetLayoutToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem("Se&t Layout")
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.CloseAllTabsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("&Close All Tabs")
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem("E&xit")
        Me.ViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("&View")
        Me.TabLayoutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("&Tab Layout")
        Me.HortToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("&Horizontal")
        Me.VerticalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("&Vertical")
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.MergeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("&Merge")
        Me.ShowActiveTabMenuToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Show &Active Tab Menu")
        Me.ShowServerTreeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Show &Server Tree")
        Me.ThemeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("T&heme")
        Me.ToolStripComboBox1 = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("&Tools")
        Me.SQLServiceMonitorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("SQL &Service Monitor")
        Me.ConfigureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("&Configure...")
        Me.StartMonitoringToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("&Start Monitoring")
        Me.mnuHelpRoot = New System.Windows.Forms.ToolStripMenuItem("&Help")
        Me.mnuHelpOdessa = New System.Windows.Forms.ToolStripMenuItem("Dramevio &Help")
        Me.mnuVisitFensaRel = New System.Windows.Forms.ToolStripMenuItem("&Visit web site")
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem("&About Dramevio...")
        Me.mnuStartRecord = New System.Windows.Forms.MenuItem("Start Recording")
        Me.ctxReports = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RefreshConnectionInformationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Refresh Connection Information")
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.RemoveThisSQLServerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Remove this SQL Server")
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuCopyConnectionStr = New System.Windows.Forms.ToolStripMenuItem("Copy Connection String")
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ReportsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Reports")
        Me.JobDependenciesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Job Dependencies")
        Me.LoginToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Logins")
        Me.UserDefinedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("User Defined")
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.DataFileAutoGrowthToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Data File Auto Growth")
        Me.LogFileAutoGrowthToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Log File Auto Growth")
        Me.MissingColumnStatisticsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem("Missing Column Statistics")
        Me.mnuTraceFileReports = New System.Windows.Forms.ToolStripMenuItem("Trace File Reports")
        Me.ctxTabMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuClose = New System.Windows.Forms.ToolStripMenuItem("&Close")
        Me.mnuCloseAllBut = New System.Windows.Forms.ToolStripMenuItem("Close &All But This")
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.Panel0 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SuspendLayout()
        For Each c As System.ComponentModel.IComponent In New System.ComponentModel.IComponent() {Me.bsServerTree, Me.ctxServerTree, Me.kcOpenSQLRegWin, Me.bSpecServerTreeCmd, Me.KryptonManager1, _
                Me.kryptonPaletteOffice2003, Me.kryptonPaletteOffice2007Black, Me.kryptonPaletteOffice2007Blue, Me.kryptonPaletteOffice2007Silver, _
                Me.kryptonPaletteSystem, Me.kryptonPaletteSparkleBlue, Me.kryptonPaletteSparkleOrange, Me.kryptonPaletteSparklePurple}
            Me.components.Add(c)
        Next
        'palettes, in the order of the theme names
        Me.kryptonPaletteOffice2003.BasePaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.ProfessionalOffice2003
        Me.kryptonPaletteOffice2007Black.BasePaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.Office2007Black
        Me.kryptonPaletteOffice2007Blue.BasePaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.Office2007Blue
        Me.kryptonPaletteOffice2007Silver.BasePaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.Office2007Silver
        Me.kryptonPaletteSystem.BasePaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.ProfessionalSystem
        Me.kryptonPaletteSparkleBlue.BasePaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.SparkleBlue
        Me.kryptonPaletteSparkleOrange.BasePaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.SparkleOrange
        Me.kryptonPaletteSparklePurple.BasePaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.SparklePurple
        'imgLst_meta: 13 tree images (0 root, 1 server, 2 user connections, 3 database activity, 5 activity monitors, 6 selected, 10 live monitoring, 11 CPU, 12 bubbles)
        Me.imgLst_meta.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imgLst_meta.ImageSize = New System.Drawing.Size(16, 16)
        For Each clr As System.Drawing.Color In New System.Drawing.Color() {Color.SteelBlue, Color.SeaGreen, Color.DarkOrange, Color.MediumPurple, Color.Gray, Color.Firebrick, _
                Color.Gold, Color.Teal, Color.Olive, Color.Sienna, Color.RoyalBlue, Color.Crimson, Color.DeepSkyBlue}
            Dim bmp As New System.Drawing.Bitmap(16, 16)
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp), br As New System.Drawing.SolidBrush(clr)
                g.FillEllipse(br, 2, 2, 12, 12)
            End Using
            Me.imgLst_meta.Images.Add(bmp)
        Next
        'XTree
        Me.XTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XTree.HideSelection = False
        Me.XTree.ImageList = Me.imgLst_meta
        Me.XTree.Name = "XTree"
        'ctxServerTree: heading, reload item, register item
        Me.KryptonContextMenuHeading1.Text = "SQL Servers"
        Me.KryptonContextMenuItem1.Text = "Reload server list"
        Me.KryptonContextMenuItem2.Text = "Register SQL Server"
        Me.KryptonContextMenuItems1.Items.Add(Me.KryptonContextMenuHeading1)
        Me.KryptonContextMenuItems1.Items.Add(Me.KryptonContextMenuItem1)
        Me.KryptonContextMenuItems1.Items.Add(Me.KryptonContextMenuItem2)
        Me.ctxServerTree.Items.Add(Me.KryptonContextMenuItems1)
        Me.kcOpenSQLRegWin.Text = "Register SQL Server"
        Me.bSpecServerTreeCmd.Text = "Server Tree"
        'bsServerTree opens ctxServerTree
        Me.bsServerTree.Text = "Servers"
        Me.bsServerTree.KryptonContextMenu = Me.ctxServerTree
        'khgServerTree
        Me.khgServerTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.khgServerTree.Name = "khgServerTree"
        Me.khgServerTree.ValuesPrimary.Heading = "Server Tree"
        Me.khgServerTree.ButtonSpecs.Add(Me.bsServerTree)
        Me.khgServerTree.Panel.Controls.Add(Me.XTree)
        'menus
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PreferncesToolStripMenuItem, Me.ToolStripSeparator7, Me.SaveLayoutToolStripMenuItem1, _
                Me.SetLayoutToolStripMenuItem1, Me.ToolStripSeparator9, Me.CloseAllTabsToolStripMenuItem, Me.ToolStripSeparator8, Me.mnuExit})
        Me.TabLayoutToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HortToolStripMenuItem, Me.VerticalToolStripMenuItem, Me.ToolStripSeparator3, Me.MergeToolStripMenuItem})
        Me.ShowActiveTabMenuToolStripMenuItem.CheckOnClick = True
        Me.ToolStripComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBox1.Size = New System.Drawing.Size(180, 23)
        Me.ToolStripComboBox1.Items.AddRange(New Object() {"Professional - Office 2003", "Office 2007 - Black", "Office 2007 - Blue", "Office 2007 - Silver", _
                "Professional - System", "Sparkle - Blue", "Sparkle - Orange", "Sparkle - Purple"})
        Me.ThemeToolStripMenuItem.DropDownItems.Add(Me.ToolStripComboBox1)
        Me.ViewToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TabLayoutToolStripMenuItem, Me.ShowActiveTabMenuToolStripMenuItem, _
                Me.ShowServerTreeToolStripMenuItem, Me.ThemeToolStripMenuItem})
        Me.SQLServiceMonitorToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConfigureToolStripMenuItem, Me.StartMonitoringToolStripMenuItem})
        Me.ToolsToolStripMenuItem.DropDownItems.Add(Me.SQLServiceMonitorToolStripMenuItem)
        Me.mnuHelpRoot.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpOdessa, Me.mnuVisitFensaRel, Me.ToolStripSeparator2, Me.mnuAbout})
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.ViewToolStripMenuItem, Me.ToolsToolStripMenuItem, Me.mnuHelpRoot})
        Me.MenuStrip1.Dock = System.Windows.Forms.DockStyle.Top
        Me.MenuStrip1.Name = "MenuStrip1"
        'ctxReports (server node) and ctxTabMenu (tab)
        Me.ReportsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.JobDependenciesToolStripMenuItem, Me.LoginToolStripMenuItem, _
                Me.UserDefinedToolStripMenuItem, Me.ToolStripSeparator5, Me.DataFileAutoGrowthToolStripMenuItem, Me.LogFileAutoGrowthToolStripMenuItem, _
                Me.MissingColumnStatisticsToolStripMenuItem, Me.mnuTraceFileReports})
        Me.ctxReports.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RefreshConnectionInformationToolStripMenuItem, Me.ToolStripSeparator6, _
                Me.RemoveThisSQLServerToolStripMenuItem, Me.ToolStripSeparator1, Me.mnuCopyConnectionStr, Me.ToolStripSeparator4, Me.ReportsToolStripMenuItem})
        Me.ctxReports.Name = "ctxReports"
        Me.ctxTabMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuClose, Me.mnuCloseAllBut})
        Me.ctxTabMenu.Name = "ctxTabMenu"
        'StatusStrip1
        Me.Panel0.Name = "Panel0"
        Me.Panel0.Spring = True
        Me.Panel0.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.StatusStrip1.Items.Add(Me.Panel0)
        Me.StatusStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusStrip1.Name = "StatusStrip1"
        'frmMain
        Me.ClientSize = New System.Drawing.Size(1000, 700)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Dramevio"
        'SandDockManager1 and the server tree window docked left
        Me.SandDockManager1.OwnerForm = Me
        Me.dcwObjTree.Manager = Me.SandDockManager1
        Me.dcwObjTree.Name = "dcwObjTree"
        Me.dcwObjTree.Text = "Server Tree"
        Me.dcwObjTree.TabText = "Server Tree"
        Me.dcwObjTree.Size = New System.Drawing.Size(250, 600)
        Me.dcwObjTree.Controls.Add(Me.khgServerTree)
        Me.dcwObjTree.OpenDocked(TD.SandDock.ContainerDockLocation.Left)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

#End Region
End Class 'frmMain
