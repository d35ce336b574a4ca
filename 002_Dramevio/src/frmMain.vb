' Declares the fields of the main form: a SandDock manager with a tabbed document and a dockable
' window, menu items for tab layout, view, tools and reports, two context menus, a status strip
' and a tooltip, plus private strings, a component container and an ArrayList. Controls declared
' WithEvents can be wired to handlers through Handles clauses elsewhere in the class.
Imports System.Data.SqlClient

Partial Public Class frmMain
   Inherits System.Windows.Forms.Form

   Private sPaletteString As String
   ''' <summary>
   ''' Friend rather than Private, so other code in the same assembly can read or replace this
   ''' tabbed document reference.
   ''' </summary>
   Friend TheTabPage As TD.SandDock.TabbedDocument


    Private mTagString As String

   ''' <summary>
   ''' Because these fields are WithEvents, assigning a new instance moves any Handles-bound event
   ''' handlers to it and detaches them from the old one.
   ''' </summary>
   Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
   Friend WithEvents SandDockManager1 As TD.SandDock.SandDockManager
   Friend WithEvents TabLayoutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
   Friend WithEvents HortToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
   Friend WithEvents VerticalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
   Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
   Friend WithEvents MergeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
   Friend WithEvents ViewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
   Friend WithEvents ShowActiveTabMenuToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
   Friend WithEvents ctxTabMenu As System.Windows.Forms.ContextMenuStrip
   Friend WithEvents mnuClose As System.Windows.Forms.ToolStripMenuItem
   Friend WithEvents mnuCloseAllBut As System.Windows.Forms.ToolStripMenuItem
   Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
   ''' <summary>
   ''' Despite its name, this is a status label item on the strip, not a Panel control.
   ''' </summary>
   Friend WithEvents Panel0 As System.Windows.Forms.ToolStripStatusLabel
   Friend WithEvents dcwObjTree As TD.SandDock.DockableWindow

   Friend WithEvents ShowServerTreeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
   Friend WithEvents ToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

   Friend WithEvents SQLServiceMonitorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

   Friend WithEvents ctxReports As System.Windows.Forms.ContextMenuStrip
   Friend WithEvents ReportsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
   Friend WithEvents JobDependenciesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
   Friend WithEvents UserDefinedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
   Friend WithEvents mnuTraceFileReports As System.Windows.Forms.ToolStripMenuItem
   Friend WithEvents LoginToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
   Friend WithEvents DataFileAutoGrowthToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
   Friend WithEvents LogFileAutoGrowthToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
   Friend WithEvents MissingColumnStatisticsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
   Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
   Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator

   Private components As System.ComponentModel.IContainer

   ''' <summary>
   ''' Untyped ArrayList, so each item is stored as Object and must be cast back when read.
   ''' </summary>
   Private guidArray As System.Collections.ArrayList

End Class
