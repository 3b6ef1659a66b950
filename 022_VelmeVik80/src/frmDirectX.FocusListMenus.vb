' Declares, as public WithEvents fields of the partial frmDirectX class, the context menu strips
' and menu items for two popup menus on the form: a series menu and a columns menu. Each field
' stays Nothing until a control is assigned to it. Because of WithEvents, any Handles-clause
' handlers in this class detach from the old control and attach to the new one whenever a field is
' reassigned.
#Region "Imports"

Imports System.Timers
Imports System.Drawing.Drawing2D

#End Region

Partial Public Class frmDirectX
    Inherits VTBase80.frmBase

#Region "Members"

    Public WithEvents mnuPopupFL As System.Windows.Forms.ContextMenuStrip
    'Series Popup Menu
    Public WithEvents mnuPopupAddGroup As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupRenameGroup As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuRemoveGroupOrSymbol As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Separators are ToolStripSeparator fields: they take no clicks and only divide groups of
    ''' items visually.
    ''' </summary>
    Public WithEvents mnuPopupSeparator0 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuPopupAddSymbol As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupSeparator1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuPopupAddToWatchList As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupShowDataSource As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupSeparator3 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuPopupLoadAllData As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupReload As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupReloadAllData As System.Windows.Forms.ToolStripMenuItem
    'Columns Popup Menu
    Public WithEvents mnuPopupColumns As System.Windows.Forms.ContextMenuStrip
    Public WithEvents mnuPopupColumnsAdd As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupColumnsRemove As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPopupAlertsDeleteAllWatchlistItems As System.Windows.Forms.ToolStripMenuItem

#End Region

End Class
