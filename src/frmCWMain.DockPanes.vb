' Declares, as part of the main ribbon form, the control fields for its dock panes, ribbon bars, a
' progress tree and context menu items. Every field is declared WithEvents, so any method of the
' class can attach to its events with a Handles clause. Private fields are visible only inside
' this class. The Friend fields can also be reached from other code in the same assembly.
Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.Win32
Imports VB = Microsoft.VisualBasic

Imports DevComponents.Editors
Imports DevComponents.Editors.DateTimeAdv
Imports DevComponents.Editors.IntegerInput
Imports DevComponents.AdvTree
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Rendering
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar.TabStrip
Imports DevComponents.DotNetBar.Controls

Imports cwEDMDUDT
Imports cwUDTDEF
Imports cwPADSUDT
Imports cwIDF4UDT
Imports cwOPTDEF
Imports cwLibrary.clsGeneral
Imports cwLibrary.clsLibrary

Partial Public Class frmCWMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

    Private WithEvents btnLibrary As DevComponents.DotNetBar.ButtonItem
    ''' <summary>
    ''' The Compare pane is declared as three fields: a Bar, a PanelDockContainer and a
    ''' DockContainerItem. The Properties, Filters and Progress panes below follow the same
    ''' three-part pattern.
    ''' </summary>
    Private WithEvents barCompare As Bar
    Private WithEvents panelCompare As DevComponents.DotNetBar.PanelDockContainer
    Private WithEvents DockContainerCompare As DevComponents.DotNetBar.DockContainerItem
    ''' <summary>
    ''' The Properties pane uses the same Bar, panel and dock-item trio as Compare.
    ''' </summary>
    Private WithEvents barProperties As Bar
    Private WithEvents PropertiesDockContainer As DevComponents.DotNetBar.PanelDockContainer
    Private WithEvents DockContainerItemProperties As DevComponents.DotNetBar.DockContainerItem
    ''' <summary>
    ''' The Filters pane uses the same three-part pane pattern.
    ''' </summary>
    Private WithEvents barFilters As Bar
    Private WithEvents FiltersDockContainer As DevComponents.DotNetBar.PanelDockContainer
    Private WithEvents DockContainerItemFilters As DevComponents.DotNetBar.DockContainerItem
    Private WithEvents lblFeedback As DevComponents.DotNetBar.LabelItem
    Private WithEvents ItemContainer19 As DevComponents.DotNetBar.ItemContainer
    Private WithEvents btnShowOrigins As DevComponents.DotNetBar.ButtonItem
    Private WithEvents btnShowRefDes As DevComponents.DotNetBar.ButtonItem
    Private WithEvents btnRedraw As DevComponents.DotNetBar.ButtonItem
    ''' <summary>
    ''' The Progress pane also uses the Bar, panel and dock-item trio, and ProgressBar and the two
    ''' labels follow it.
    ''' </summary>
    Private WithEvents barProgress As Bar
    Private WithEvents ProgressDockContainer As DevComponents.DotNetBar.PanelDockContainer
    Private WithEvents DockContainerItemProgress As DevComponents.DotNetBar.DockContainerItem
    Private WithEvents ProgressBar As DevComponents.DotNetBar.ProgressBarItem
    Private WithEvents lblCount As DevComponents.DotNetBar.LabelItem
    Private WithEvents lblStatus As DevComponents.DotNetBar.LabelItem
    Private WithEvents btnProperties As DevComponents.DotNetBar.ButtonItem
    ''' <summary>
    ''' This control comes from the cwPropertiesCtl assembly, like ctlLayer and ctlVia, and is
    ''' Friend rather than Private.
    ''' </summary>
    Friend WithEvents ctlRevision As cwPropertiesCtl.ctlRevision
    Private WithEvents rbProperties As DevComponents.DotNetBar.RibbonBar
    Private WithEvents RibbonPanel3 As DevComponents.DotNetBar.RibbonPanel
    Private WithEvents rbTabChanges As DevComponents.DotNetBar.RibbonTabItem
    ''' <summary>
    ''' Changes and Messages each pair a RibbonBar with an ItemContainer that groups their buttons.
    ''' </summary>
    Private WithEvents rbChanges As DevComponents.DotNetBar.RibbonBar
    Private WithEvents ItemContainer14 As DevComponents.DotNetBar.ItemContainer
    Private WithEvents btnSync As DevComponents.DotNetBar.ButtonItem
    Private WithEvents rbMessages As DevComponents.DotNetBar.RibbonBar
    Private WithEvents ItemContainer15 As DevComponents.DotNetBar.ItemContainer
    Private WithEvents btnInbox As DevComponents.DotNetBar.ButtonItem
    Private WithEvents btnSentItems As DevComponents.DotNetBar.ButtonItem
    ''' <summary>
    ''' An AdvTree with three ColumnHeader fields for messages, notes and EDMD file names, and a
    ''' NodeConnector and ElementStyle declared after them.
    ''' </summary>
    Private WithEvents tvProgress As DevComponents.AdvTree.AdvTree
    Private WithEvents colMessages As DevComponents.AdvTree.ColumnHeader
    Private WithEvents colNotes As DevComponents.AdvTree.ColumnHeader
    Private WithEvents colEDMDFilenames As DevComponents.AdvTree.ColumnHeader
    Friend WithEvents NodeConnector1 As DevComponents.AdvTree.NodeConnector
    Friend WithEvents ElementStyle1 As DevComponents.DotNetBar.ElementStyle
    ''' <summary>
    ''' These are WinForms ToolStrip menu items, not DotNetBar items, with mnuSep2 as a separator
    ''' between them.
    ''' </summary>
    Friend WithEvents mnuShowAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShowCurrent As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRemoveFromList As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuOpenItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctlLayer As cwPropertiesCtl.ctlLayer
    ''' <summary>
    ''' There are three DevComponents ComboItem entries.
    ''' </summary>
    Friend WithEvents ComboItem1 As DevComponents.Editors.ComboItem
    Friend WithEvents ComboItem2 As DevComponents.Editors.ComboItem
    Friend WithEvents ComboItem3 As DevComponents.Editors.ComboItem
    Friend WithEvents ctlVia As cwPropertiesCtl.ctlVia
    ''' <summary>
    ''' Unlike the other cw controls, this one comes from the cwFilterCtl assembly.
    ''' </summary>
    Friend WithEvents ctlViaFilter As cwFilterCtl.ctlViaFilterCtl
    ''' <summary>
    ''' This is a standard WinForms SplitContainer, declared Friend.
    ''' </summary>
    Friend WithEvents SplitContainerProperties As System.Windows.Forms.SplitContainer
End Class
