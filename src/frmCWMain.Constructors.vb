Imports cwPreviewCtl
Imports cwLibrary
Imports cwOPTDEF
Imports cwEDMDUDT
Imports cwLanguage
Imports System.Reflection

Partial Public Class frmCWMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

    WithEvents colBoard As DevComponents.AdvTree.ColumnHeader
    WithEvents colDate As DevComponents.AdvTree.ColumnHeader

    Private WithEvents ItemContainer20 As DevComponents.DotNetBar.ItemContainer
    Private WithEvents btnShowVias As DevComponents.DotNetBar.ButtonItem
    Private WithEvents btnShowLayers As DevComponents.DotNetBar.ButtonItem
    Private WithEvents LayersItemContainer As DevComponents.DotNetBar.ItemContainer
    Private WithEvents btnVias As DevComponents.DotNetBar.ButtonItem
    Private WithEvents rbSelectFilter As DevComponents.DotNetBar.RibbonBar
    Private WithEvents ItemContainer21 As DevComponents.DotNetBar.ItemContainer
    Private WithEvents btnSelComps As DevComponents.DotNetBar.ButtonItem
    Private WithEvents btnSelNPTH As DevComponents.DotNetBar.ButtonItem
    Private WithEvents btnSelPTH As DevComponents.DotNetBar.ButtonItem
    Private WithEvents ItemContainer22 As DevComponents.DotNetBar.ItemContainer
    Private WithEvents btnSelTraces As DevComponents.DotNetBar.ButtonItem
    Private WithEvents btnSelPads As DevComponents.DotNetBar.ButtonItem
    Private WithEvents btnSelFilledAreas As DevComponents.DotNetBar.ButtonItem
    Private WithEvents ItemContainer23 As DevComponents.DotNetBar.ItemContainer
    Private WithEvents btnSelVias As DevComponents.DotNetBar.ButtonItem
    Private WithEvents btnSelKeepouts As DevComponents.DotNetBar.ButtonItem

    ''' <summary>
    ''' ImportFromCAD copies this into each child window after the first. The first window keeps its
    ''' own setting.
    ''' </summary>
    Private UseNewPreview As Boolean = True
    Private UseNewIcons As Boolean = True

    Private objCompare As New cwUDTDEF.clsCWCompare
    ''' <summary>
    ''' Both CAD and database objects come from shared Instance accessors, so every form using them
    ''' sees the same state.
    ''' </summary>
    Private objCADInterface As swCADFunc.clsSWFunc = swCADFunc.clsSWFunc.Instance()
    Private objDatabase As cwDatabase.clsLibrary = cwDatabase.clsLibrary.Instance
    Private objMRU As New clsMRU

    ''' <summary>
    ''' Images are looked up by name in the CircuitWorks.ResImages resource set of the running
    ''' assembly.
    ''' </summary>
    Private rm As New System.Resources.ResourceManager("CircuitWorks.ResImages", Assembly.GetExecutingAssembly)

    ''' <summary>
    ''' ImportFromCAD hands this list to FillModifiedList on both existing and new child windows.
    ''' </summary>
    Private objMainFormHoleslist As New cwUDTDEF.clsHolesList
    ''' <summary>
    ''' Refers to the most recently created child window. ImportFromCAD replaces it on each import,
    ''' so older windows drop out of this field.
    ''' </summary>
    Private WithEvents objChildForm As frmCWChild

    Private WithEvents objLibrary As cwLibrary.frmMain

    Private objOverwriteForm As New frmOverwrite
    Private tempPath As String = System.IO.Path.GetTempPath
    ''' <summary>
    ''' The file name is appended directly because GetTempPath returns a path ending in a directory
    ''' separator.
    ''' </summary>
    Private timerFileName As String = tempPath + "CW_timer.txt"
    ''' <summary>
    ''' Counts child windows opened by ImportFromCAD. At 1 the window opens maximised, and at 2 the
    ''' windows are tiled vertically.
    ''' </summary>
    Private nWindows As Integer = 0

    Private HelpID As Integer = 50
    Private SortAscending As Boolean = False
    Private Obj1View As Boolean = True

    Private isAPI As Boolean = False
    Private isPreviewTabClickedFirstTime As Boolean = True  'Added this var to change the selection filter in preview window when the preview tab is clicked. (version 3.11)
    Private isEDMDTabClickedFirstTime As Boolean = True 'Added this var to save import path when components were exported from EDMD into circuit works.

    ''' <summary>
    ''' The flag is stored here and copied to the current child window at the moment it is set. A
    ''' child created afterwards does not receive it from this setter.
    ''' </summary>
    Public Property IsAPICall() As Boolean
        Get
            Return isAPI
        End Get
        Set(ByVal value As Boolean)
            isAPI = value
            If Not IsNothing(objChildForm) Then objChildForm.IsAPICall = value
        End Set

    End Property

    ''' <summary>
    ''' Builds the preview filter by combining the checked selection buttons into one flags value.
    ''' For example, checking only Components and Pads gives Components Or Pads, and checking none
    ''' leaves None. The result is pushed to the active MDI child, which must be a frmCWChild or
    ''' DirectCast throws.
    ''' </summary>
    Sub SetPreviewSelectionFilter()
        Dim nSelectionFilter As clsPreview.enSelectionFilter = clsPreview.enSelectionFilter.None

        ' With no active child window there is nothing to filter, so the buttons are left unread.
        If Me.ActiveMdiChild Is Nothing Then Exit Sub

        If btnSelComps.Checked Then nSelectionFilter = clsPreview.enSelectionFilter.Components
        If btnSelFilledAreas.Checked Then nSelectionFilter = nSelectionFilter Or clsPreview.enSelectionFilter.FilledAreas
        If btnSelNPTH.Checked Then nSelectionFilter = nSelectionFilter Or clsPreview.enSelectionFilter.NPTHoles
        If btnSelPads.Checked Then nSelectionFilter = nSelectionFilter Or clsPreview.enSelectionFilter.Pads
        If btnSelPTH.Checked Then nSelectionFilter = nSelectionFilter Or clsPreview.enSelectionFilter.PTHoles
        If btnSelTraces.Checked Then nSelectionFilter = nSelectionFilter Or clsPreview.enSelectionFilter.Traces
        If btnSelVias.Checked Then nSelectionFilter = nSelectionFilter Or clsPreview.enSelectionFilter.Vias
        If btnSelKeepouts.Checked Then nSelectionFilter = nSelectionFilter Or clsPreview.enSelectionFilter.Keepouts

        DirectCast(Me.ActiveMdiChild, frmCWChild).SelectionFilter = nSelectionFilter
    End Sub

    ''' <summary>
    ''' Does the reverse of SetPreviewSelectionFilter: it reads the active child's filter back into
    ''' the buttons. With no active child the filter stays None, so every button is unchecked.
    ''' </summary>
    Sub SetActiveSelectionFilterStatus()

        Dim nSelectionFilter As clsPreview.enSelectionFilter = clsPreview.enSelectionFilter.None

        If Me.ActiveMdiChild IsNot Nothing Then
            nSelectionFilter = DirectCast(Me.ActiveMdiChild, frmCWChild).SelectionFilter
        End If

        btnSelComps.Checked = nSelectionFilter.HasFlag(clsPreview.enSelectionFilter.Components)
        btnSelFilledAreas.Checked = nSelectionFilter.HasFlag(clsPreview.enSelectionFilter.FilledAreas)
        btnSelNPTH.Checked = nSelectionFilter.HasFlag(clsPreview.enSelectionFilter.NPTHoles)
        btnSelPads.Checked = nSelectionFilter.HasFlag(clsPreview.enSelectionFilter.Pads)
        btnSelPTH.Checked = nSelectionFilter.HasFlag(clsPreview.enSelectionFilter.PTHoles)
        btnSelTraces.Checked = nSelectionFilter.HasFlag(clsPreview.enSelectionFilter.Traces)
        btnSelVias.Checked = nSelectionFilter.HasFlag(clsPreview.enSelectionFilter.Vias)
        btnSelKeepouts.Checked = nSelectionFilter.HasFlag(clsPreview.enSelectionFilter.Keepouts)

    End Sub

    ''' <summary>
    ''' The language is read from the CAD system and copied to both option and language classes
    ''' before handlers are attached and SetUpForm runs.
    ''' </summary>
    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        clsOptions.Instance.CurrentLanguage = objCADInterface.CurrentCADLang()
        clsLanguage.CurrentLanguage = clsOptions.Instance.CurrentLanguage

        AddHandlers()
        SetUpForm()
    End Sub

    ''' <summary>
    ''' This constructor marks the application as the EDMD type before anything else reads the
    ''' options.
    ''' </summary>
    Public Sub New(ByVal ShowViewOnly As Boolean)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        clsOptions.Instance.AppType = clsOptions.eAppType.cw_EDMD
        clsOptions.Instance.CurrentLanguage = objCADInterface.CurrentCADLang()
        clsLanguage.CurrentLanguage = clsOptions.Instance.CurrentLanguage
        AddHandlers()

        ' Start messaging for EDMD
        If clsOptions.Instance.UseEDMD Then Messaging.Start(clsOptions.Instance.EDMDSharedFolder)

        SetUpForm()

        ' Options saved below version 3 are reset to defaults once. Saving version 3 makes later
        ' launches skip this block.
        If clsOptions.Instance.Version < 3 Then
            ' Set all options to the defaults, and update version number
            clsOptions.Instance.ResetAllFeatures()
            clsOptions.Instance.Version = 3
            clsOptions.Instance.Save()
        End If

    End Sub

    ''' <summary>
    ''' Attaches seven handlers, and RemoveHandlers detaches the same seven. Calling this twice
    ''' without removing would run each handler twice per event. LocalizeString and MessageCreated
    ''' are reached through type names, so they are shared events that hold a reference to this form
    ''' until removed.
    ''' </summary>
    Private Sub AddHandlers()
        AddHandler objCADInterface.SendFeedback, AddressOf objCADInterface_SendFeedback
        AddHandler objCADInterface.SendProgress, AddressOf objCADInterface_SendProgress
        AddHandler objCADInterface.WizardCompleted, AddressOf objCADInterface_WizardCompleted
        AddHandler objCADInterface.FillMainFormHolesList, AddressOf objCADInterface_FillMainFormHolesList
        AddHandler objCADInterface.SWKeypress, AddressOf objCADInterface_SWKeypress
        AddHandler DevComponents.DotNetBar.LocalizationKeys.LocalizeString, AddressOf LocalizeString
        AddHandler Messaging.MessageCreated, AddressOf EDMDMessageCreated
    End Sub

    ''' <summary>
    ''' The order differs from AddHandlers, which does not matter for removal. Each RemoveHandler
    ''' must name the same method as its AddHandler, or that subscription stays attached.
    ''' </summary>
    Private Sub RemoveHandlers()
        RemoveHandler objCADInterface.SendFeedback, AddressOf objCADInterface_SendFeedback
        RemoveHandler objCADInterface.SendProgress, AddressOf objCADInterface_SendProgress
        RemoveHandler objCADInterface.SWKeypress, AddressOf objCADInterface_SWKeypress
        RemoveHandler objCADInterface.WizardCompleted, AddressOf objCADInterface_WizardCompleted
        RemoveHandler objCADInterface.FillMainFormHolesList, AddressOf objCADInterface_FillMainFormHolesList
        RemoveHandler DevComponents.DotNetBar.LocalizationKeys.LocalizeString, AddressOf LocalizeString
        RemoveHandler Messaging.MessageCreated, AddressOf EDMDMessageCreated
    End Sub

End Class
