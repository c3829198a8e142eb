' Declares the controls of a DotNetBar Office 2007 ribbon form, as one part of a partial class.
' Every field is WithEvents, so handlers anywhere in frmCWMain can bind to it with a Handles
' clause. Each field is Nothing until code assigns it. Assigning a new instance moves those
' handlers to the new object. The fields fall into property controls, filter controls, a user32
' SendMessage import, and a results list with its context menus.
Partial Class frmCWMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

#Region "Private Declarations"

#Region "Custom Properties Controls Declarations"
    ' Custom Properties conrols. 
    Friend WithEvents QatCustomizeItem1 As DevComponents.DotNetBar.QatCustomizeItem

    Friend WithEvents ctlTrace As cwPropertiesCtl.ctlTrace
    Friend WithEvents ctlPad As cwPropertiesCtl.ctlPad
    Friend WithEvents ctlFilledArea As cwPropertiesCtl.ctlFilledArea
    Friend WithEvents ctlHole As cwPropertiesCtl.ctlHole
    Friend WithEvents ctlComponent As cwPropertiesCtl.ctlComponent
    Friend WithEvents ctlInstance As cwPropertiesCtl.ctlInstance
    Friend WithEvents ctlGroup As cwPropertiesCtl.ctlGroup
    Friend WithEvents ctlText As cwPropertiesCtl.ctlText
    Friend WithEvents ctlFileInfo As cwPropertiesCtl.ctlFileInfo
    Friend WithEvents ctlOutline As cwPropertiesCtl.ctlOutline
    Friend WithEvents ctlBoard As cwPropertiesCtl.ctlBoard

    ''' <summary>
    ''' This field has the same type, clsHoleFilter, as ctlNonPlatedFilter. The two separate
    ''' WithEvents fields let each instance raise events to its own Handles clauses, even though
    ''' they share a class.
    ''' </summary>
    Friend WithEvents ctlPlatedFilter As cwFilterCtl.clsHoleFilter
    Friend WithEvents ctlAdvComponentFilter As cwFilterCtl.AdvComponentFilter
    Friend WithEvents ctlOutlineFilter As cwFilterCtl.ctlOutlines
    Friend WithEvents ctlFilledAreaFilter As cwFilterCtl.ctlFilledAreaFilter
    Friend WithEvents ctlPadFilter As cwFilterCtl.ctlPadFilter
    Friend WithEvents ctlTraceFilter As cwFilterCtl.ctlTraceFilter
    Friend WithEvents ctlNonPlatedFilter As cwFilterCtl.clsHoleFilter
    Friend WithEvents ctlTextFilter As cwFilterCtl.ctlTextFilter

#End Region

    ' Inter-Process Communication Declarations
    <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, _
     EntryPoint:="SendMessage", SetLastError:=True)> _
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, _
                                        ByVal Msg As UInteger, _
                                        ByVal wParam As IntPtr, _
                                        ByVal lParam As IntPtr) _
    As IntPtr


    End Function

#Region "Compare Functions Declarations"

    ''' <summary>
    ''' This field is Private, while the others are Friend, so only code inside frmCWMain can reach
    ''' the status bar.
    ''' </summary>
    Private WithEvents barStatus As DevComponents.DotNetBar.Bar
    ''' <summary>
    ''' The list is paired with the column headers colResults, colDetails and colComponent, which
    ''' are declared as separate fields.
    ''' </summary>
    Friend WithEvents lvResults As System.Windows.Forms.ListView
    Friend WithEvents colResults As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDetails As System.Windows.Forms.ColumnHeader
    Friend WithEvents mnuCompare As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuUpdate1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuUpdate2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ilListView As System.Windows.Forms.ImageList
    Friend WithEvents mnuSep As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents colComponent As System.Windows.Forms.ColumnHeader
    Friend WithEvents mnuRes1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRes2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProgress As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuSaveText As System.Windows.Forms.ToolStripMenuItem
#End Region


#End Region
End Class
