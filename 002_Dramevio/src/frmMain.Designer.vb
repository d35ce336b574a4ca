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
    Friend WithEvents khgServerTRee As ComponentFactory.Krypton.Toolkit.KryptonHeaderGroup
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
            ErrHandler(exp, System.Reflection.MethodBase.GetCurrentMethod().Name.ToString)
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

#End Region
End Class 'frmMain
