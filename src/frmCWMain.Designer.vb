Partial Class frmCWMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCWMain))
        Me.RibbonMain = New DevComponents.DotNetBar.RibbonControl()
        Me.RibbonPanel2 = New DevComponents.DotNetBar.RibbonPanel()
        Me.rbSelectFilter = New DevComponents.DotNetBar.RibbonBar()
        Me.ItemContainer21 = New DevComponents.DotNetBar.ItemContainer()
        Me.btnSelComps = New DevComponents.DotNetBar.ButtonItem()
        Me.btnSelNPTH = New DevComponents.DotNetBar.ButtonItem()
        Me.btnSelPTH = New DevComponents.DotNetBar.ButtonItem()
        Me.ItemContainer22 = New DevComponents.DotNetBar.ItemContainer()
        Me.btnSelTraces = New DevComponents.DotNetBar.ButtonItem()
        Me.btnSelPads = New DevComponents.DotNetBar.ButtonItem()
        Me.btnSelFilledAreas = New DevComponents.DotNetBar.ButtonItem()
        Me.ItemContainer23 = New DevComponents.DotNetBar.ItemContainer()
        Me.btnSelVias = New DevComponents.DotNetBar.ButtonItem()
        Me.rbWindows = New DevComponents.DotNetBar.RibbonBar()
        Me.ItemContainer17 = New DevComponents.DotNetBar.ItemContainer()
        Me.btnHorizontal = New DevComponents.DotNetBar.ButtonItem()
        Me.btnVertical = New DevComponents.DotNetBar.ButtonItem()
        Me.btnArrange = New DevComponents.DotNetBar.ButtonItem()
        Me.rbShow = New DevComponents.DotNetBar.RibbonBar()
        Me.ItemContainer9 = New DevComponents.DotNetBar.ItemContainer()
        Me.btnShowComponents = New DevComponents.DotNetBar.ButtonItem()
        Me.btnShowNonPlatedHoles = New DevComponents.DotNetBar.ButtonItem()
        Me.btnShowPlatedHoles = New DevComponents.DotNetBar.ButtonItem()
        Me.ItemContainer10 = New DevComponents.DotNetBar.ItemContainer()
        Me.btnShowTraces = New DevComponents.DotNetBar.ButtonItem()
        Me.btnShowPads = New DevComponents.DotNetBar.ButtonItem()
        Me.btnShowFilledAreas = New DevComponents.DotNetBar.ButtonItem()
        Me.ItemContainer20 = New DevComponents.DotNetBar.ItemContainer()
        Me.btnShowVias = New DevComponents.DotNetBar.ButtonItem()
        Me.btnShowKeepouts = New DevComponents.DotNetBar.ButtonItem()
        Me.btnShowLayers = New DevComponents.DotNetBar.ButtonItem()
        Me.LayersItemContainer = New DevComponents.DotNetBar.ItemContainer()
        Me.ItemContainer11 = New DevComponents.DotNetBar.ItemContainer()
        Me.btnShowNotes = New DevComponents.DotNetBar.ButtonItem()
        Me.btnShowOrigins = New DevComponents.DotNetBar.ButtonItem()
        Me.btnShowRefDes = New DevComponents.DotNetBar.ButtonItem()
        Me.ItemContainer19 = New DevComponents.DotNetBar.ItemContainer()
        Me.btnShowFiltered = New DevComponents.DotNetBar.ButtonItem()
        Me.btnRedraw = New DevComponents.DotNetBar.ButtonItem()
        Me.rbPreview = New DevComponents.DotNetBar.RibbonBar()
        Me.ItemContainer12 = New DevComponents.DotNetBar.ItemContainer()
        Me.btnZoomExtents = New DevComponents.DotNetBar.ButtonItem()
        Me.btnZoomWindow = New DevComponents.DotNetBar.ButtonItem()
        Me.btnZoom = New DevComponents.DotNetBar.ButtonItem()
        Me.ItemContainer13 = New DevComponents.DotNetBar.ItemContainer()
        Me.btnPan = New DevComponents.DotNetBar.ButtonItem()
        Me.btnTopView = New DevComponents.DotNetBar.ButtonItem()
        Me.btnBottomView = New DevComponents.DotNetBar.ButtonItem()
        Me.RibbonPanel1 = New DevComponents.DotNetBar.RibbonPanel()
        Me.rbSolidWorks = New DevComponents.DotNetBar.RibbonBar()
        Me.ItemContainer18 = New DevComponents.DotNetBar.ItemContainer()
        Me.btnToCAD = New DevComponents.DotNetBar.ButtonItem()
        Me.btnFromCAD = New DevComponents.DotNetBar.ButtonItem()
        Me.btnToBMPart = New DevComponents.DotNetBar.ButtonItem()
        Me.rbCompare = New DevComponents.DotNetBar.RibbonBar()
        Me.btnCompare = New DevComponents.DotNetBar.ButtonItem()
        Me.rbProperties = New DevComponents.DotNetBar.RibbonBar()
        Me.btnProperties = New DevComponents.DotNetBar.ButtonItem()
        Me.rbLibrary = New DevComponents.DotNetBar.RibbonBar()
        Me.btnLibrary = New DevComponents.DotNetBar.ButtonItem()
        Me.rbFilterSettings = New DevComponents.DotNetBar.RibbonBar()
        Me.ItemContainer16 = New DevComponents.DotNetBar.ItemContainer()
        Me.btnImportFilters = New DevComponents.DotNetBar.ButtonItem()
        Me.btnExportFilters = New DevComponents.DotNetBar.ButtonItem()
        Me.rbFilter = New DevComponents.DotNetBar.RibbonBar()
        Me.ItemContainer6 = New DevComponents.DotNetBar.ItemContainer()
        Me.btnComponents = New DevComponents.DotNetBar.ButtonItem()
        Me.btnNonPlated = New DevComponents.DotNetBar.ButtonItem()
        Me.btnPlated = New DevComponents.DotNetBar.ButtonItem()
        Me.ItemContainer7 = New DevComponents.DotNetBar.ItemContainer()
        Me.btnTraces = New DevComponents.DotNetBar.ButtonItem()
        Me.btnPads = New DevComponents.DotNetBar.ButtonItem()
        Me.btnFilledAreas = New DevComponents.DotNetBar.ButtonItem()
        Me.ItemContainer8 = New DevComponents.DotNetBar.ItemContainer()
        Me.btnVias = New DevComponents.DotNetBar.ButtonItem()
        Me.btnOutlines = New DevComponents.DotNetBar.ButtonItem()
        Me.btnNotes = New DevComponents.DotNetBar.ButtonItem()
        Me.RibbonPanel3 = New DevComponents.DotNetBar.RibbonPanel()
        Me.rbMessages = New DevComponents.DotNetBar.RibbonBar()
        Me.ItemContainer15 = New DevComponents.DotNetBar.ItemContainer()
        Me.btnInbox = New DevComponents.DotNetBar.ButtonItem()
        Me.btnSentItems = New DevComponents.DotNetBar.ButtonItem()
        Me.rbChanges = New DevComponents.DotNetBar.RibbonBar()
        Me.ItemContainer14 = New DevComponents.DotNetBar.ItemContainer()
        Me.btnSync = New DevComponents.DotNetBar.ButtonItem()
        Me.rbTabTools = New DevComponents.DotNetBar.RibbonTabItem()
        Me.rbTabPreview = New DevComponents.DotNetBar.RibbonTabItem()
        Me.rbTabChanges = New DevComponents.DotNetBar.RibbonTabItem()
        Me.btnHelp = New DevComponents.DotNetBar.ButtonItem()
        Me.btnStart = New DevComponents.DotNetBar.Office2007StartButton()
        Me.ItemContainer1 = New DevComponents.DotNetBar.ItemContainer()
        Me.ItemContainer2 = New DevComponents.DotNetBar.ItemContainer()
        Me.ItemContainer3 = New DevComponents.DotNetBar.ItemContainer()
        Me.btnOpenMain = New DevComponents.DotNetBar.ButtonItem()
        Me.btnSaveMain = New DevComponents.DotNetBar.ButtonItem()
        Me.btnSaveAs = New DevComponents.DotNetBar.ButtonItem()
        Me.btnPrint = New DevComponents.DotNetBar.ButtonItem()
        Me.ItemContainerPrint = New DevComponents.DotNetBar.ItemContainer()
        Me.lblPrintMenu = New DevComponents.DotNetBar.LabelItem()
        Me.btnPrintSub = New DevComponents.DotNetBar.ButtonItem()
        Me.btnPrintPreview = New DevComponents.DotNetBar.ButtonItem()
        Me.btnPageSetup = New DevComponents.DotNetBar.ButtonItem()
        Me.ItemContainer4 = New DevComponents.DotNetBar.ItemContainer()
        Me.lblRecentDocuments = New DevComponents.DotNetBar.LabelItem()
        Me.btnMRU1 = New DevComponents.DotNetBar.ButtonItem()
        Me.btnMRU2 = New DevComponents.DotNetBar.ButtonItem()
        Me.btnMRU3 = New DevComponents.DotNetBar.ButtonItem()
        Me.btnMRU4 = New DevComponents.DotNetBar.ButtonItem()
        Me.ItemContainer5 = New DevComponents.DotNetBar.ItemContainer()
        Me.btnOptions = New DevComponents.DotNetBar.ButtonItem()
        Me.btnExit = New DevComponents.DotNetBar.ButtonItem()
        Me.btnOpen = New DevComponents.DotNetBar.ButtonItem()
        Me.btnSave = New DevComponents.DotNetBar.ButtonItem()
        Me.QatCustomizeItem1 = New DevComponents.DotNetBar.QatCustomizeItem()
        Me.SuperTooltip1 = New DevComponents.DotNetBar.SuperTooltip()
        Me.DockContainerItem1 = New DevComponents.DotNetBar.DockContainerItem()
        Me.DockContainerItem2 = New DevComponents.DotNetBar.DockContainerItem()
        Me.DockContainerItem3 = New DevComponents.DotNetBar.DockContainerItem()
        Me.DockContainerItem4 = New DevComponents.DotNetBar.DockContainerItem()
        Me.DockSite4 = New DevComponents.DotNetBar.DockSite()
        Me.barCompare = New DevComponents.DotNetBar.Bar()
        Me.panelCompare = New DevComponents.DotNetBar.PanelDockContainer()
        Me.lvResults = New System.Windows.Forms.ListView()
        Me.colComponent = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colResults = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colDetails = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.mnuCompare = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuUpdate1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUpdate2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSep = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuRes1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRes2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ilListView = New System.Windows.Forms.ImageList(Me.components)
        Me.DockContainerCompare = New DevComponents.DotNetBar.DockContainerItem()
        Me.barProgress = New DevComponents.DotNetBar.Bar()
        Me.ProgressDockContainer = New DevComponents.DotNetBar.PanelDockContainer()
        Me.tvProgress = New DevComponents.AdvTree.AdvTree()
        Me.colMessages = New DevComponents.AdvTree.ColumnHeader()
        Me.colBoard = New DevComponents.AdvTree.ColumnHeader()
        Me.colNotes = New DevComponents.AdvTree.ColumnHeader()
        Me.colEDMDFilenames = New DevComponents.AdvTree.ColumnHeader()
        Me.colDate = New DevComponents.AdvTree.ColumnHeader()
        Me.mnuProgress = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuSaveText = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOpenItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRemoveFromList = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuShowAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShowCurrent = New System.Windows.Forms.ToolStripMenuItem()
        Me.NodeConnector1 = New DevComponents.AdvTree.NodeConnector()
        Me.ElementStyle1 = New DevComponents.DotNetBar.ElementStyle()
        Me.DockContainerItemProgress = New DevComponents.DotNetBar.DockContainerItem()
        Me.DockSite1 = New DevComponents.DotNetBar.DockSite()
        Me.DockSite2 = New DevComponents.DotNetBar.DockSite()
        Me.barProperties = New DevComponents.DotNetBar.Bar()
        Me.PropertiesDockContainer = New DevComponents.DotNetBar.PanelDockContainer()
        Me.SplitContainerProperties = New System.Windows.Forms.SplitContainer()
        Me.ctlGroup = New cwPropertiesCtl.ctlGroup()
        Me.ctlVia = New cwPropertiesCtl.ctlVia()
        Me.ctlPad = New cwPropertiesCtl.ctlPad()
        Me.ctlTrace = New cwPropertiesCtl.ctlTrace()
        Me.ctlFilledArea = New cwPropertiesCtl.ctlFilledArea()
        Me.ctlInstance = New cwPropertiesCtl.ctlInstance()
        Me.ctlComponent = New cwPropertiesCtl.ctlComponent()
        Me.ctlHole = New cwPropertiesCtl.ctlHole()
        Me.ctlOutline = New cwPropertiesCtl.ctlOutline()
        Me.ctlFileInfo = New cwPropertiesCtl.ctlFileInfo()
        Me.ctlText = New cwPropertiesCtl.ctlText()
        Me.ctlBoard = New cwPropertiesCtl.ctlBoard()
        Me.ctlRevision = New cwPropertiesCtl.ctlRevision()
        Me.ctlLayer = New cwPropertiesCtl.ctlLayer()
        Me.DockContainerItemProperties = New DevComponents.DotNetBar.DockContainerItem()
        Me.barFilters = New DevComponents.DotNetBar.Bar()
        Me.FiltersDockContainer = New DevComponents.DotNetBar.PanelDockContainer()
        Me.ctlViaFilter = New cwFilterCtl.ctlViaFilterCtl()
        Me.ctlTextFilter = New cwFilterCtl.ctlTextFilter()
        Me.ctlFilledAreaFilter = New cwFilterCtl.ctlFilledAreaFilter()
        Me.ctlPadFilter = New cwFilterCtl.ctlPadFilter()
        Me.ctlTraceFilter = New cwFilterCtl.ctlTraceFilter()
        Me.ctlNonPlatedFilter = New cwFilterCtl.clsHoleFilter()
        Me.ctlOutlineFilter = New cwFilterCtl.ctlOutlines()
        Me.ctlPlatedFilter = New cwFilterCtl.clsHoleFilter()
        Me.ctlAdvComponentFilter = New cwFilterCtl.AdvComponentFilter()
        Me.DockContainerItemFilters = New DevComponents.DotNetBar.DockContainerItem()
        Me.DockSite8 = New DevComponents.DotNetBar.DockSite()
        Me.DockSite5 = New DevComponents.DotNetBar.DockSite()
        Me.DockSite6 = New DevComponents.DotNetBar.DockSite()
        Me.DockSite7 = New DevComponents.DotNetBar.DockSite()
        Me.DockSite3 = New DevComponents.DotNetBar.DockSite()
        Me.barStatus = New DevComponents.DotNetBar.Bar()
        Me.lblFeedback = New DevComponents.DotNetBar.LabelItem()
        Me.lblStatus = New DevComponents.DotNetBar.LabelItem()
        Me.ProgressBar = New DevComponents.DotNetBar.ProgressBarItem()
        Me.lblCount = New DevComponents.DotNetBar.LabelItem()
        Me.DotNetBarManager1 = New DevComponents.DotNetBar.DotNetBarManager(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ComboItem2 = New DevComponents.Editors.ComboItem()
        Me.ComboItem3 = New DevComponents.Editors.ComboItem()
        Me.ComboItem1 = New DevComponents.Editors.ComboItem()
        Me.btnSelKeepouts = New DevComponents.DotNetBar.ButtonItem()
        Me.RibbonMain.SuspendLayout()
        Me.RibbonPanel2.SuspendLayout()
        Me.RibbonPanel1.SuspendLayout()
        Me.RibbonPanel3.SuspendLayout()
        Me.DockSite4.SuspendLayout()
        CType(Me.barCompare, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.barCompare.SuspendLayout()
        Me.panelCompare.SuspendLayout()
        Me.mnuCompare.SuspendLayout()
        CType(Me.barProgress, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.barProgress.SuspendLayout()
        Me.ProgressDockContainer.SuspendLayout()
        CType(Me.tvProgress, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.mnuProgress.SuspendLayout()
        Me.DockSite2.SuspendLayout()
        CType(Me.barProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.barProperties.SuspendLayout()
        Me.PropertiesDockContainer.SuspendLayout()
        CType(Me.SplitContainerProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerProperties.Panel1.SuspendLayout()
        Me.SplitContainerProperties.Panel2.SuspendLayout()
        Me.SplitContainerProperties.SuspendLayout()
        CType(Me.barFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.barFilters.SuspendLayout()
        Me.FiltersDockContainer.SuspendLayout()
        CType(Me.barStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonMain
        '
        Me.RibbonMain.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.RibbonMain.CaptionVisible = True
        Me.RibbonMain.Controls.Add(Me.RibbonPanel2)
        Me.RibbonMain.Controls.Add(Me.RibbonPanel1)
        Me.RibbonMain.Controls.Add(Me.RibbonPanel3)
        Me.RibbonMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.RibbonMain.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.rbTabTools, Me.rbTabPreview, Me.rbTabChanges, Me.btnHelp})
        Me.RibbonMain.KeyTipsFont = New System.Drawing.Font("Tahoma", 7.0!)
        Me.RibbonMain.Location = New System.Drawing.Point(5, 1)
        Me.RibbonMain.Name = "RibbonMain"
        Me.RibbonMain.Padding = New System.Windows.Forms.Padding(0, 0, 0, 2)
        Me.RibbonMain.QuickToolbarItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnStart, Me.btnOpen, Me.btnSave, Me.QatCustomizeItem1})
        Me.RibbonMain.Size = New System.Drawing.Size(1241, 162)
        Me.RibbonMain.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.RibbonMain.SystemText.MaximizeRibbonText = "&Maximize the Ribbon"
        Me.RibbonMain.SystemText.MinimizeRibbonText = "Mi&nimize the Ribbon"
        Me.RibbonMain.SystemText.QatAddItemText = "&Add to Quick Access Toolbar"
        Me.RibbonMain.SystemText.QatCustomizeMenuLabel = "<b>Customize Quick Access Toolbar</b>"
        Me.RibbonMain.SystemText.QatCustomizeText = "&Customize Quick Access Toolbar..."
        Me.RibbonMain.SystemText.QatDialogAddButton = "&Add >>"
        Me.RibbonMain.SystemText.QatDialogCancelButton = "Cancel"
        Me.RibbonMain.SystemText.QatDialogCaption = "Customize Quick Access Toolbar"
        Me.RibbonMain.SystemText.QatDialogCategoriesLabel = "&Choose commands from:"
        Me.RibbonMain.SystemText.QatDialogOkButton = "OK"
        Me.RibbonMain.SystemText.QatDialogPlacementCheckbox = "&Place Quick Access Toolbar below the Ribbon"
        Me.RibbonMain.SystemText.QatDialogRemoveButton = "&Remove"
        Me.RibbonMain.SystemText.QatPlaceAboveRibbonText = "&Place Quick Access Toolbar above the Ribbon"
        Me.RibbonMain.SystemText.QatPlaceBelowRibbonText = "&Place Quick Access Toolbar below the Ribbon"
        Me.RibbonMain.SystemText.QatRemoveItemText = "&Remove from Quick Access Toolbar"
        Me.RibbonMain.TabGroupHeight = 14
        Me.RibbonMain.TabIndex = 0
        Me.RibbonMain.Text = "RibbonControl1"
        '
        'RibbonPanel2
        '
        Me.RibbonPanel2.AutoSize = True
        Me.RibbonPanel2.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.RibbonPanel2.Controls.Add(Me.rbSelectFilter)
        Me.RibbonPanel2.Controls.Add(Me.rbWindows)
        Me.RibbonPanel2.Controls.Add(Me.rbShow)
        Me.RibbonPanel2.Controls.Add(Me.rbPreview)
        Me.RibbonPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonPanel2.Location = New System.Drawing.Point(0, 56)
        Me.RibbonPanel2.Name = "RibbonPanel2"
        Me.RibbonPanel2.Padding = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.RibbonPanel2.Size = New System.Drawing.Size(1241, 91)
        '
        '
        '
        Me.RibbonPanel2.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.RibbonPanel2.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.RibbonPanel2.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.RibbonPanel2.TabIndex = 2
        '
        'rbSelectFilter
        '
        Me.rbSelectFilter.AutoOverflowEnabled = True
        Me.rbSelectFilter.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbSelectFilter.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbSelectFilter.ContainerControlProcessDialogKey = True
        Me.rbSelectFilter.Dock = System.Windows.Forms.DockStyle.Left
        Me.rbSelectFilter.DragDropSupport = True
        Me.rbSelectFilter.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ItemContainer21, Me.ItemContainer22, Me.ItemContainer23})
        Me.rbSelectFilter.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.rbSelectFilter.Location = New System.Drawing.Point(778, 0)
        Me.rbSelectFilter.Name = "rbSelectFilter"
        Me.rbSelectFilter.Size = New System.Drawing.Size(302, 88)
        Me.rbSelectFilter.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.rbSelectFilter.TabIndex = 8
        Me.rbSelectFilter.Text = "Selection Filter"
        Me.rbSelectFilter.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbSelectFilter.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'ItemContainer21
        '
        Me.ItemContainer21.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer21.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainer21.Name = "ItemContainer21"
        Me.ItemContainer21.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnSelComps, Me.btnSelNPTH, Me.btnSelPTH})
        Me.ItemContainer21.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'btnSelComps
        '
        Me.btnSelComps.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnSelComps.Image = CType(resources.GetObject("btnSelComps.Image"), System.Drawing.Image)
        Me.btnSelComps.Name = "btnSelComps"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnSelComps, New DevComponents.DotNetBar.SuperTooltipInfo("Filter Components", "Press F1 for more help.", "Filter components out of the ECAD data by their size, name, part number, refere" & _
        "nce designator or other properties.", CType(resources.GetObject("btnSelComps.SuperTooltip"), System.Drawing.Image), CType(resources.GetObject("btnSelComps.SuperTooltip1"), System.Drawing.Image), DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnSelComps.Tag = "350"
        Me.btnSelComps.Text = " Components"
        '
        'btnSelNPTH
        '
        Me.btnSelNPTH.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnSelNPTH.Image = CType(resources.GetObject("btnSelNPTH.Image"), System.Drawing.Image)
        Me.btnSelNPTH.Name = "btnSelNPTH"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnSelNPTH, New DevComponents.DotNetBar.SuperTooltipInfo("Filter Non-Plated Holes", "Press F1 for more help.", "Filter non-plated holes out of the ECAD data by their size or electrical propert" & _
        "ies.", CType(resources.GetObject("btnSelNPTH.SuperTooltip"), System.Drawing.Image), CType(resources.GetObject("btnSelNPTH.SuperTooltip1"), System.Drawing.Image), DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnSelNPTH.Tag = "330"
        Me.btnSelNPTH.Text = " Non-Plated Holes"
        '
        'btnSelPTH
        '
        Me.btnSelPTH.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnSelPTH.Image = CType(resources.GetObject("btnSelPTH.Image"), System.Drawing.Image)
        Me.btnSelPTH.Name = "btnSelPTH"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnSelPTH, New DevComponents.DotNetBar.SuperTooltipInfo("Filter Plated Holes", "Press F1 for more help.", "Filter plated holes out of the ECAD data by their size or electrical properties." & _
        "", CType(resources.GetObject("btnSelPTH.SuperTooltip"), System.Drawing.Image), CType(resources.GetObject("btnSelPTH.SuperTooltip1"), System.Drawing.Image), DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnSelPTH.Tag = "330"
        Me.btnSelPTH.Text = "Plated Holes"
        '
        'ItemContainer22
        '
        Me.ItemContainer22.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer22.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainer22.Name = "ItemContainer22"
        Me.ItemContainer22.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnSelTraces, Me.btnSelPads, Me.btnSelFilledAreas})
        Me.ItemContainer22.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'btnSelTraces
        '
        Me.btnSelTraces.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnSelTraces.Image = CType(resources.GetObject("btnSelTraces.Image"), System.Drawing.Image)
        Me.btnSelTraces.Name = "btnSelTraces"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnSelTraces, New DevComponents.DotNetBar.SuperTooltipInfo("Filter Traces", "Press F1 for more help.", "Filter traces out of the ECAD data by their width.", CType(resources.GetObject("btnSelTraces.SuperTooltip"), System.Drawing.Image), CType(resources.GetObject("btnSelTraces.SuperTooltip1"), System.Drawing.Image), DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnSelTraces.Tag = "324"
        Me.btnSelTraces.Text = " Traces"
        '
        'btnSelPads
        '
        Me.btnSelPads.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnSelPads.Image = CType(resources.GetObject("btnSelPads.Image"), System.Drawing.Image)
        Me.btnSelPads.Name = "btnSelPads"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnSelPads, New DevComponents.DotNetBar.SuperTooltipInfo("Filter Pads", "Press F1 for more help.", "Filter pads out of the ECAD data by their type.", CType(resources.GetObject("btnSelPads.SuperTooltip"), System.Drawing.Image), CType(resources.GetObject("btnSelPads.SuperTooltip1"), System.Drawing.Image), DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnSelPads.Tag = "325"
        Me.btnSelPads.Text = " Pads"
        '
        'btnSelFilledAreas
        '
        Me.btnSelFilledAreas.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnSelFilledAreas.Image = CType(resources.GetObject("btnSelFilledAreas.Image"), System.Drawing.Image)
        Me.btnSelFilledAreas.Name = "btnSelFilledAreas"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnSelFilledAreas, New DevComponents.DotNetBar.SuperTooltipInfo("Filter Filled Areas", "Press F1 for more help.", "Filter filled areas out of the ECAD data.", CType(resources.GetObject("btnSelFilledAreas.SuperTooltip"), System.Drawing.Image), CType(resources.GetObject("btnSelFilledAreas.SuperTooltip1"), System.Drawing.Image), DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnSelFilledAreas.Tag = "326"
        Me.btnSelFilledAreas.Text = " Filled Areas"
        '
        'ItemContainer23
        '
        Me.ItemContainer23.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer23.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainer23.Name = "ItemContainer23"
        Me.ItemContainer23.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnSelVias, Me.btnSelKeepouts})
        Me.ItemContainer23.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'btnSelVias
        '
        Me.btnSelVias.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnSelVias.Image = CType(resources.GetObject("btnSelVias.Image"), System.Drawing.Image)
        Me.btnSelVias.Name = "btnSelVias"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnSelVias, New DevComponents.DotNetBar.SuperTooltipInfo("Filter Vias", "Press F1 for more help.", "Filter vias out of the ECAD data by size, or filter via containing specific wo" & _
        "rds or letters.", CType(resources.GetObject("btnSelVias.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnSelVias.Tag = "321"
        Me.btnSelVias.Text = "Vias"
        '
        'rbWindows
        '
        Me.rbWindows.AutoOverflowEnabled = True
        Me.rbWindows.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbWindows.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbWindows.ContainerControlProcessDialogKey = True
        Me.rbWindows.Dock = System.Windows.Forms.DockStyle.Left
        Me.rbWindows.DragDropSupport = True
        Me.rbWindows.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ItemContainer17})
        Me.rbWindows.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.rbWindows.Location = New System.Drawing.Point(669, 0)
        Me.rbWindows.Name = "rbWindows"
        Me.rbWindows.Size = New System.Drawing.Size(109, 88)
        Me.rbWindows.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.rbWindows.TabIndex = 4
        Me.rbWindows.Text = "Windows"
        Me.rbWindows.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbWindows.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'ItemContainer17
        '
        Me.ItemContainer17.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer17.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainer17.Name = "ItemContainer17"
        Me.ItemContainer17.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnHorizontal, Me.btnVertical, Me.btnArrange})
        Me.ItemContainer17.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'btnHorizontal
        '
        Me.btnHorizontal.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnHorizontal.Image = CType(resources.GetObject("btnHorizontal.Image"), System.Drawing.Image)
        Me.btnHorizontal.ImagePaddingHorizontal = 12
        Me.btnHorizontal.Name = "btnHorizontal"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnHorizontal, New DevComponents.DotNetBar.SuperTooltipInfo("Tile Horizontal", "Press F1 for more help.", "Tile two or more windows horizontally.", CType(resources.GetObject("btnHorizontal.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnHorizontal.Tag = "303"
        Me.btnHorizontal.Text = "Tile Horizontal"
        '
        'btnVertical
        '
        Me.btnVertical.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnVertical.Image = CType(resources.GetObject("btnVertical.Image"), System.Drawing.Image)
        Me.btnVertical.ImagePaddingHorizontal = 12
        Me.btnVertical.Name = "btnVertical"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnVertical, New DevComponents.DotNetBar.SuperTooltipInfo("Tile Vertical", "Press F1 for more help.", "Tile two or more windows vertically.", CType(resources.GetObject("btnVertical.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnVertical.Tag = "303"
        Me.btnVertical.Text = "Tile Vertical"
        '
        'btnArrange
        '
        Me.btnArrange.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnArrange.Image = CType(resources.GetObject("btnArrange.Image"), System.Drawing.Image)
        Me.btnArrange.ImagePaddingHorizontal = 12
        Me.btnArrange.Name = "btnArrange"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnArrange, New DevComponents.DotNetBar.SuperTooltipInfo("Cascade", "Press F1 for more help.", "Arrange all the open windows in a cascade.", CType(resources.GetObject("btnArrange.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnArrange.Tag = "303"
        Me.btnArrange.Text = "Cascade"
        '
        'rbShow
        '
        Me.rbShow.AutoOverflowEnabled = True
        Me.rbShow.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbShow.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbShow.ContainerControlProcessDialogKey = True
        Me.rbShow.Dock = System.Windows.Forms.DockStyle.Left
        Me.rbShow.DragDropSupport = True
        Me.rbShow.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ItemContainer9, Me.ItemContainer10, Me.ItemContainer20, Me.ItemContainer11, Me.ItemContainer19})
        Me.rbShow.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.rbShow.Location = New System.Drawing.Point(199, 0)
        Me.rbShow.Name = "rbShow"
        Me.rbShow.Size = New System.Drawing.Size(470, 88)
        Me.rbShow.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.rbShow.TabIndex = 2
        Me.rbShow.Text = "Show"
        Me.rbShow.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbShow.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'ItemContainer9
        '
        Me.ItemContainer9.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer9.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainer9.Name = "ItemContainer9"
        Me.ItemContainer9.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnShowComponents, Me.btnShowNonPlatedHoles, Me.btnShowPlatedHoles})
        Me.ItemContainer9.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'btnShowComponents
        '
        Me.btnShowComponents.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnShowComponents.Image = CType(resources.GetObject("btnShowComponents.Image"), System.Drawing.Image)
        Me.btnShowComponents.Name = "btnShowComponents"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnShowComponents, New DevComponents.DotNetBar.SuperTooltipInfo("Show Components", "Press F1 for more help.", "Toggle on and off the display of Components in the preview image.", CType(resources.GetObject("btnShowComponents.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnShowComponents.Tag = "303"
        Me.btnShowComponents.Text = " Components"
        '
        'btnShowNonPlatedHoles
        '
        Me.btnShowNonPlatedHoles.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnShowNonPlatedHoles.Image = CType(resources.GetObject("btnShowNonPlatedHoles.Image"), System.Drawing.Image)
        Me.btnShowNonPlatedHoles.Name = "btnShowNonPlatedHoles"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnShowNonPlatedHoles, New DevComponents.DotNetBar.SuperTooltipInfo("Show Non-Plated Holes", "Press F1 for more help.", "Toggle on and off the display of Non-Plated Holes in the preview image.", CType(resources.GetObject("btnShowNonPlatedHoles.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnShowNonPlatedHoles.Tag = "303"
        Me.btnShowNonPlatedHoles.Text = " Non-Plated Holes"
        '
        'btnShowPlatedHoles
        '
        Me.btnShowPlatedHoles.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnShowPlatedHoles.Image = CType(resources.GetObject("btnShowPlatedHoles.Image"), System.Drawing.Image)
        Me.btnShowPlatedHoles.Name = "btnShowPlatedHoles"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnShowPlatedHoles, New DevComponents.DotNetBar.SuperTooltipInfo("Show Plated Holes", "Press F1 for more help.", "Toggle on and off the display of Plated Holes in the preview image.", CType(resources.GetObject("btnShowPlatedHoles.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnShowPlatedHoles.Tag = "303"
        Me.btnShowPlatedHoles.Text = "Plated Holes"
        '
        'ItemContainer10
        '
        Me.ItemContainer10.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer10.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainer10.Name = "ItemContainer10"
        Me.ItemContainer10.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnShowTraces, Me.btnShowPads, Me.btnShowFilledAreas})
        Me.ItemContainer10.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'btnShowTraces
        '
        Me.btnShowTraces.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnShowTraces.Image = CType(resources.GetObject("btnShowTraces.Image"), System.Drawing.Image)
        Me.btnShowTraces.Name = "btnShowTraces"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnShowTraces, New DevComponents.DotNetBar.SuperTooltipInfo("Show Traces", "Press F1 for more help.", "Toggle on and off the display of Traces in the preview image.", CType(resources.GetObject("btnShowTraces.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnShowTraces.Tag = "303"
        Me.btnShowTraces.Text = " Traces"
        '
        'btnShowPads
        '
        Me.btnShowPads.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnShowPads.Image = CType(resources.GetObject("btnShowPads.Image"), System.Drawing.Image)
        Me.btnShowPads.Name = "btnShowPads"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnShowPads, New DevComponents.DotNetBar.SuperTooltipInfo("Show Pads", "Press F1 for more help.", "Toggle on and off the display of Pads in the preview image.", CType(resources.GetObject("btnShowPads.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnShowPads.Tag = "303"
        Me.btnShowPads.Text = " Pads"
        '
        'btnShowFilledAreas
        '
        Me.btnShowFilledAreas.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnShowFilledAreas.Image = CType(resources.GetObject("btnShowFilledAreas.Image"), System.Drawing.Image)
        Me.btnShowFilledAreas.Name = "btnShowFilledAreas"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnShowFilledAreas, New DevComponents.DotNetBar.SuperTooltipInfo("Show Filled Areas", "Press F1 for more help.", "Toggle on and off the display of Filled Areas in the preview image.", CType(resources.GetObject("btnShowFilledAreas.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnShowFilledAreas.Tag = "303"
        Me.btnShowFilledAreas.Text = " Filled Areas"
        '
        'ItemContainer20
        '
        Me.ItemContainer20.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer20.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainer20.Name = "ItemContainer20"
        Me.ItemContainer20.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnShowVias, Me.btnShowKeepouts, Me.btnShowLayers})
        Me.ItemContainer20.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'btnShowVias
        '
        Me.btnShowVias.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnShowVias.Image = CType(resources.GetObject("btnShowVias.Image"), System.Drawing.Image)
        Me.btnShowVias.Name = "btnShowVias"
        Me.btnShowVias.Text = " Vias"
        '
        'btnShowKeepouts
        '
        Me.btnShowKeepouts.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnShowKeepouts.Image = CType(resources.GetObject("btnShowKeepouts.Image"), System.Drawing.Image)
        Me.btnShowKeepouts.Name = "btnShowKeepouts"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnShowKeepouts, New DevComponents.DotNetBar.SuperTooltipInfo("Show Outlines", "Press F1 for more help.", "Toggle on and off the display of Outlines in the preview image.", CType(resources.GetObject("btnShowKeepouts.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnShowKeepouts.Tag = "303"
        Me.btnShowKeepouts.Text = " Outlines"
        '
        'btnShowLayers
        '
        Me.btnShowLayers.AutoExpandOnClick = True
        Me.btnShowLayers.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnShowLayers.Image = CType(resources.GetObject("btnShowLayers.Image"), System.Drawing.Image)
        Me.btnShowLayers.Name = "btnShowLayers"
        Me.btnShowLayers.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.LayersItemContainer})
        Me.btnShowLayers.Text = " Layers"
        '
        'LayersItemContainer
        '
        Me.LayersItemContainer.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LayersItemContainer.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.LayersItemContainer.MinimumSize = New System.Drawing.Size(170, 180)
        Me.LayersItemContainer.MultiLine = True
        Me.LayersItemContainer.Name = "LayersItemContainer"
        Me.LayersItemContainer.ResizeItemsToFit = False
        Me.LayersItemContainer.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'ItemContainer11
        '
        Me.ItemContainer11.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer11.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainer11.Name = "ItemContainer11"
        Me.ItemContainer11.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnShowNotes, Me.btnShowOrigins, Me.btnShowRefDes})
        Me.ItemContainer11.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'btnShowNotes
        '
        Me.btnShowNotes.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnShowNotes.Image = CType(resources.GetObject("btnShowNotes.Image"), System.Drawing.Image)
        Me.btnShowNotes.Name = "btnShowNotes"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnShowNotes, New DevComponents.DotNetBar.SuperTooltipInfo("Show Annotations", "Press F1 for more help.", "Toggle on and off the display of Annotations in the preview image.", CType(resources.GetObject("btnShowNotes.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnShowNotes.Tag = "303"
        Me.btnShowNotes.Text = " Annotations"
        '
        'btnShowOrigins
        '
        Me.btnShowOrigins.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnShowOrigins.Image = CType(resources.GetObject("btnShowOrigins.Image"), System.Drawing.Image)
        Me.btnShowOrigins.Name = "btnShowOrigins"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnShowOrigins, New DevComponents.DotNetBar.SuperTooltipInfo("Show Origins", "Press F1 for more help.", "Toggle on and off the display of Component Origins in the preview image.", CType(resources.GetObject("btnShowOrigins.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnShowOrigins.Tag = "303"
        Me.btnShowOrigins.Text = "Origins"
        '
        'btnShowRefDes
        '
        Me.btnShowRefDes.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnShowRefDes.Image = CType(resources.GetObject("btnShowRefDes.Image"), System.Drawing.Image)
        Me.btnShowRefDes.Name = "btnShowRefDes"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnShowRefDes, New DevComponents.DotNetBar.SuperTooltipInfo("Show Reference Designators", "Press F1 for more help.", "Toggle on and off the display of Component Reference Designators in the preview " & _
        "image.", CType(resources.GetObject("btnShowRefDes.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnShowRefDes.Tag = "303"
        Me.btnShowRefDes.Text = "Designators"
        '
        'ItemContainer19
        '
        Me.ItemContainer19.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer19.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainer19.Name = "ItemContainer19"
        Me.ItemContainer19.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnShowFiltered, Me.btnRedraw})
        Me.ItemContainer19.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'btnShowFiltered
        '
        Me.btnShowFiltered.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnShowFiltered.Checked = True
        Me.btnShowFiltered.Image = CType(resources.GetObject("btnShowFiltered.Image"), System.Drawing.Image)
        Me.btnShowFiltered.Name = "btnShowFiltered"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnShowFiltered, New DevComponents.DotNetBar.SuperTooltipInfo("Show Filtered Items", "Press F1 for more help.", "Toggle on and off the display of Filtered Items in the preview image.", CType(resources.GetObject("btnShowFiltered.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnShowFiltered.Tag = "303"
        Me.btnShowFiltered.Text = "Filtered Items"
        '
        'btnRedraw
        '
        Me.btnRedraw.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnRedraw.Image = CType(resources.GetObject("btnRedraw.Image"), System.Drawing.Image)
        Me.btnRedraw.Name = "btnRedraw"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnRedraw, New DevComponents.DotNetBar.SuperTooltipInfo("Redraw Preview", "Press F1 for more help.", "Redraw the preview image.", CType(resources.GetObject("btnRedraw.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnRedraw.Tag = "303"
        Me.btnRedraw.Text = "Redraw"
        '
        'rbPreview
        '
        Me.rbPreview.AutoOverflowEnabled = True
        Me.rbPreview.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbPreview.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbPreview.ContainerControlProcessDialogKey = True
        Me.rbPreview.Dock = System.Windows.Forms.DockStyle.Left
        Me.rbPreview.DragDropSupport = True
        Me.rbPreview.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ItemContainer12, Me.ItemContainer13})
        Me.rbPreview.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.rbPreview.Location = New System.Drawing.Point(3, 0)
        Me.rbPreview.Name = "rbPreview"
        Me.rbPreview.Size = New System.Drawing.Size(196, 88)
        Me.rbPreview.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.rbPreview.TabIndex = 0
        Me.rbPreview.Text = "Preview"
        Me.rbPreview.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbPreview.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'ItemContainer12
        '
        Me.ItemContainer12.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer12.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainer12.Name = "ItemContainer12"
        Me.ItemContainer12.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnZoomExtents, Me.btnZoomWindow, Me.btnZoom})
        Me.ItemContainer12.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'btnZoomExtents
        '
        Me.btnZoomExtents.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnZoomExtents.Image = CType(resources.GetObject("btnZoomExtents.Image"), System.Drawing.Image)
        Me.btnZoomExtents.Name = "btnZoomExtents"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnZoomExtents, New DevComponents.DotNetBar.SuperTooltipInfo("Zoom Extents", "Press F1 for more help.", "Zoom out the preview image to show the full extents of the board.", CType(resources.GetObject("btnZoomExtents.SuperTooltip"), System.Drawing.Image), CType(resources.GetObject("btnZoomExtents.SuperTooltip1"), System.Drawing.Image), DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnZoomExtents.Tag = "303"
        Me.btnZoomExtents.Text = " Zoom Extents"
        '
        'btnZoomWindow
        '
        Me.btnZoomWindow.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnZoomWindow.Image = CType(resources.GetObject("btnZoomWindow.Image"), System.Drawing.Image)
        Me.btnZoomWindow.Name = "btnZoomWindow"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnZoomWindow, New DevComponents.DotNetBar.SuperTooltipInfo("Zoom Window", "Press F1 for more help.", "Use the left hand mouse button to drag a window around an area of the preview a" & _
        "nd zoom in on that area.", CType(resources.GetObject("btnZoomWindow.SuperTooltip"), System.Drawing.Image), CType(resources.GetObject("btnZoomWindow.SuperTooltip1"), System.Drawing.Image), DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnZoomWindow.Tag = "303"
        Me.btnZoomWindow.Text = " Zoom Window"
        '
        'btnZoom
        '
        Me.btnZoom.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnZoom.Image = CType(resources.GetObject("btnZoom.Image"), System.Drawing.Image)
        Me.btnZoom.Name = "btnZoom"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnZoom, New DevComponents.DotNetBar.SuperTooltipInfo("Zoom In/Out", "Press F1 for more help.", "Hold down the left hand mouse button and drag the mouse up or down on the preview" & _
        " to zoom in or out of the image.", CType(resources.GetObject("btnZoom.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnZoom.Tag = "303"
        Me.btnZoom.Text = " Zoom In/Out"
        '
        'ItemContainer13
        '
        Me.ItemContainer13.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer13.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainer13.Name = "ItemContainer13"
        Me.ItemContainer13.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnPan, Me.btnTopView, Me.btnBottomView})
        Me.ItemContainer13.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'btnPan
        '
        Me.btnPan.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnPan.Image = CType(resources.GetObject("btnPan.Image"), System.Drawing.Image)
        Me.btnPan.Name = "btnPan"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnPan, New DevComponents.DotNetBar.SuperTooltipInfo("Pan", "Press F1 for more help.", "Drag the image with the left hand mouse button held down to pan the preview.", CType(resources.GetObject("btnPan.SuperTooltip"), System.Drawing.Image), CType(resources.GetObject("btnPan.SuperTooltip1"), System.Drawing.Image), DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnPan.Tag = "303"
        Me.btnPan.Text = "Pan"
        '
        'btnTopView
        '
        Me.btnTopView.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnTopView.Checked = True
        Me.btnTopView.Image = CType(resources.GetObject("btnTopView.Image"), System.Drawing.Image)
        Me.btnTopView.Name = "btnTopView"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnTopView, New DevComponents.DotNetBar.SuperTooltipInfo("Top View", "Press F1 for more help.", "Show the Top view of the board in the Preview Image.", CType(resources.GetObject("btnTopView.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnTopView.Tag = "303"
        Me.btnTopView.Text = "Top View"
        '
        'btnBottomView
        '
        Me.btnBottomView.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnBottomView.Image = CType(resources.GetObject("btnBottomView.Image"), System.Drawing.Image)
        Me.btnBottomView.Name = "btnBottomView"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnBottomView, New DevComponents.DotNetBar.SuperTooltipInfo("Bottom View", "Press F1 for more help.", "Show the Bottom view of the board in the Preview Image.", CType(resources.GetObject("btnBottomView.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnBottomView.Tag = "303"
        Me.btnBottomView.Text = "Bottom View"
        '
        'RibbonPanel1
        '
        Me.RibbonPanel1.AutoSize = True
        Me.RibbonPanel1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.RibbonPanel1.Controls.Add(Me.rbSolidWorks)
        Me.RibbonPanel1.Controls.Add(Me.rbCompare)
        Me.RibbonPanel1.Controls.Add(Me.rbProperties)
        Me.RibbonPanel1.Controls.Add(Me.rbLibrary)
        Me.RibbonPanel1.Controls.Add(Me.rbFilterSettings)
        Me.RibbonPanel1.Controls.Add(Me.rbFilter)
        Me.RibbonPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonPanel1.Location = New System.Drawing.Point(0, 56)
        Me.RibbonPanel1.Name = "RibbonPanel1"
        Me.RibbonPanel1.Padding = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.RibbonPanel1.Size = New System.Drawing.Size(1241, 91)
        '
        '
        '
        Me.RibbonPanel1.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.RibbonPanel1.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.RibbonPanel1.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.RibbonPanel1.TabIndex = 1
        Me.RibbonPanel1.Visible = False
        '
        'rbSolidWorks
        '
        Me.rbSolidWorks.AutoOverflowEnabled = True
        Me.rbSolidWorks.AutoSizeItems = False
        Me.rbSolidWorks.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbSolidWorks.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbSolidWorks.ContainerControlProcessDialogKey = True
        Me.rbSolidWorks.Dock = System.Windows.Forms.DockStyle.Left
        Me.rbSolidWorks.DragDropSupport = True
        Me.rbSolidWorks.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ItemContainer18})
        Me.rbSolidWorks.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.rbSolidWorks.Location = New System.Drawing.Point(675, 0)
        Me.rbSolidWorks.Name = "rbSolidWorks"
        Me.rbSolidWorks.Size = New System.Drawing.Size(99, 88)
        Me.rbSolidWorks.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.rbSolidWorks.TabIndex = 6
        Me.rbSolidWorks.Text = "SolidWorks"
        Me.rbSolidWorks.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbSolidWorks.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'ItemContainer18
        '
        Me.ItemContainer18.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer18.HorizontalItemAlignment = DevComponents.DotNetBar.eHorizontalItemsAlignment.Center
        Me.ItemContainer18.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainer18.Name = "ItemContainer18"
        Me.ItemContainer18.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnToCAD, Me.btnFromCAD, Me.btnToBMPart})
        Me.ItemContainer18.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer18.VerticalItemAlignment = DevComponents.DotNetBar.eVerticalItemsAlignment.Middle
        '
        'btnToCAD
        '
        Me.btnToCAD.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnToCAD.Image = CType(resources.GetObject("btnToCAD.Image"), System.Drawing.Image)
        Me.btnToCAD.Name = "btnToCAD"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnToCAD, New DevComponents.DotNetBar.SuperTooltipInfo("Build Model", "Press F1 for more help.", "Build a SolidWorks assembly from the data currently open in CircuitWorks.", CType(resources.GetObject("btnToCAD.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnToCAD.Tag = "370"
        Me.btnToCAD.Text = "Build Model"
        '
        'btnFromCAD
        '
        Me.btnFromCAD.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnFromCAD.Image = CType(resources.GetObject("btnFromCAD.Image"), System.Drawing.Image)
        Me.btnFromCAD.Name = "btnFromCAD"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnFromCAD, New DevComponents.DotNetBar.SuperTooltipInfo("Import Model", "Press F1 for more help.", "Import the part or assembly currently open in SolidWorks into CircuitWorks.", CType(resources.GetObject("btnFromCAD.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnFromCAD.Tag = "501"
        Me.btnFromCAD.Text = "Import Model"
        '
        'btnToBMPart
        '
        Me.btnToBMPart.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnToBMPart.Image = CType(resources.GetObject("btnToBMPart.Image"), System.Drawing.Image)
        Me.btnToBMPart.Name = "btnToBMPart"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnToBMPart, New DevComponents.DotNetBar.SuperTooltipInfo("Build Model as Part", "Press F1 for more help.", "Build a SolidWorks assembly from the data currently open in CircuitWorks.", CType(resources.GetObject("btnToBMPart.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnToBMPart.Tag = "502"
        Me.btnToBMPart.Text = "Import Model as Part"
        '
        'rbCompare
        '
        Me.rbCompare.AutoOverflowEnabled = True
        Me.rbCompare.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbCompare.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbCompare.ContainerControlProcessDialogKey = True
        Me.rbCompare.Dock = System.Windows.Forms.DockStyle.Left
        Me.rbCompare.DragDropSupport = True
        Me.rbCompare.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnCompare})
        Me.rbCompare.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.rbCompare.Location = New System.Drawing.Point(579, 0)
        Me.rbCompare.Name = "rbCompare"
        Me.rbCompare.Size = New System.Drawing.Size(96, 88)
        Me.rbCompare.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.rbCompare.TabIndex = 5
        Me.rbCompare.Text = "Compare"
        Me.rbCompare.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbCompare.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'btnCompare
        '
        Me.btnCompare.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnCompare.Image = CType(resources.GetObject("btnCompare.Image"), System.Drawing.Image)
        Me.btnCompare.Name = "btnCompare"
        Me.btnCompare.SubItemsExpandWidth = 14
        Me.SuperTooltip1.SetSuperTooltip(Me.btnCompare, New DevComponents.DotNetBar.SuperTooltipInfo("Compare", "Press F1 for more help.", "Compare the differences between two files and move changes between them.", CType(resources.GetObject("btnCompare.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnCompare.Tag = "348"
        Me.btnCompare.Text = "Compare"
        '
        'rbProperties
        '
        Me.rbProperties.AutoOverflowEnabled = True
        Me.rbProperties.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbProperties.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbProperties.ContainerControlProcessDialogKey = True
        Me.rbProperties.Dock = System.Windows.Forms.DockStyle.Left
        Me.rbProperties.DragDropSupport = True
        Me.rbProperties.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnProperties})
        Me.rbProperties.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.rbProperties.Location = New System.Drawing.Point(486, 0)
        Me.rbProperties.Name = "rbProperties"
        Me.rbProperties.Size = New System.Drawing.Size(93, 88)
        Me.rbProperties.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.rbProperties.TabIndex = 4
        Me.rbProperties.Text = "Properties"
        Me.rbProperties.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbProperties.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'btnProperties
        '
        Me.btnProperties.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnProperties.Enabled = False
        Me.btnProperties.Image = CType(resources.GetObject("btnProperties.Image"), System.Drawing.Image)
        Me.btnProperties.Name = "btnProperties"
        Me.btnProperties.SubItemsExpandWidth = 14
        Me.btnProperties.Tag = "450"
        Me.btnProperties.Text = "Properties"
        '
        'rbLibrary
        '
        Me.rbLibrary.AutoOverflowEnabled = True
        Me.rbLibrary.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbLibrary.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbLibrary.ContainerControlProcessDialogKey = True
        Me.rbLibrary.Dock = System.Windows.Forms.DockStyle.Left
        Me.rbLibrary.DragDropSupport = True
        Me.rbLibrary.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnLibrary})
        Me.rbLibrary.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.rbLibrary.Location = New System.Drawing.Point(402, 0)
        Me.rbLibrary.Name = "rbLibrary"
        Me.rbLibrary.Size = New System.Drawing.Size(84, 88)
        Me.rbLibrary.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.rbLibrary.TabIndex = 3
        Me.rbLibrary.Text = "Library"
        Me.rbLibrary.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbLibrary.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'btnLibrary
        '
        Me.btnLibrary.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnLibrary.Image = CType(resources.GetObject("btnLibrary.Image"), System.Drawing.Image)
        Me.btnLibrary.Name = "btnLibrary"
        Me.btnLibrary.SubItemsExpandWidth = 14
        Me.SuperTooltip1.SetSuperTooltip(Me.btnLibrary, New DevComponents.DotNetBar.SuperTooltipInfo("Library", "Press F1 for more help.", "Add, remove and manage the SolidWorks models that CircuitWorks uses in the asse" & _
        "mblies it builds.", CType(resources.GetObject("btnLibrary.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnLibrary.Tag = "600"
        Me.btnLibrary.Text = "Library"
        '
        'rbFilterSettings
        '
        Me.rbFilterSettings.AutoOverflowEnabled = True
        Me.rbFilterSettings.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbFilterSettings.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbFilterSettings.ContainerControlProcessDialogKey = True
        Me.rbFilterSettings.Dock = System.Windows.Forms.DockStyle.Left
        Me.rbFilterSettings.DragDropSupport = True
        Me.rbFilterSettings.HorizontalItemAlignment = DevComponents.DotNetBar.eHorizontalItemsAlignment.Center
        Me.rbFilterSettings.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ItemContainer16})
        Me.rbFilterSettings.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.rbFilterSettings.Location = New System.Drawing.Point(303, 0)
        Me.rbFilterSettings.Name = "rbFilterSettings"
        Me.rbFilterSettings.Size = New System.Drawing.Size(99, 88)
        Me.rbFilterSettings.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.rbFilterSettings.TabIndex = 2
        Me.rbFilterSettings.Text = "Filter Settings"
        Me.rbFilterSettings.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbFilterSettings.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'ItemContainer16
        '
        Me.ItemContainer16.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer16.HorizontalItemAlignment = DevComponents.DotNetBar.eHorizontalItemsAlignment.Center
        Me.ItemContainer16.ItemSpacing = 6
        Me.ItemContainer16.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainer16.Name = "ItemContainer16"
        Me.ItemContainer16.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnImportFilters, Me.btnExportFilters})
        Me.ItemContainer16.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer16.VerticalItemAlignment = DevComponents.DotNetBar.eVerticalItemsAlignment.Middle
        '
        'btnImportFilters
        '
        Me.btnImportFilters.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnImportFilters.Image = CType(resources.GetObject("btnImportFilters.Image"), System.Drawing.Image)
        Me.btnImportFilters.Name = "btnImportFilters"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnImportFilters, New DevComponents.DotNetBar.SuperTooltipInfo("Import Filters", "Press F1 for more help.", "Import filter settings that have been previously saved to a file and apply them t" & _
        "o the ECAD file in currently open in CircuitWorks.", CType(resources.GetObject("btnImportFilters.SuperTooltip"), System.Drawing.Image), CType(resources.GetObject("btnImportFilters.SuperTooltip1"), System.Drawing.Image), DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnImportFilters.Tag = "323"
        Me.btnImportFilters.Text = "Import Filters"
        '
        'btnExportFilters
        '
        Me.btnExportFilters.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnExportFilters.Image = CType(resources.GetObject("btnExportFilters.Image"), System.Drawing.Image)
        Me.btnExportFilters.Name = "btnExportFilters"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnExportFilters, New DevComponents.DotNetBar.SuperTooltipInfo("Export Filters", "Press F1 for more help.", "Save the current filter settings to a file so they can be easily reused in future" & _
        ".", CType(resources.GetObject("btnExportFilters.SuperTooltip"), System.Drawing.Image), CType(resources.GetObject("btnExportFilters.SuperTooltip1"), System.Drawing.Image), DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnExportFilters.Tag = "323"
        Me.btnExportFilters.Text = "Export Filters"
        '
        'rbFilter
        '
        Me.rbFilter.AutoOverflowEnabled = True
        Me.rbFilter.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbFilter.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbFilter.ContainerControlProcessDialogKey = True
        Me.rbFilter.Dock = System.Windows.Forms.DockStyle.Left
        Me.rbFilter.DragDropSupport = True
        Me.rbFilter.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ItemContainer6, Me.ItemContainer7, Me.ItemContainer8})
        Me.rbFilter.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.rbFilter.Location = New System.Drawing.Point(3, 0)
        Me.rbFilter.Name = "rbFilter"
        Me.rbFilter.Size = New System.Drawing.Size(300, 88)
        Me.rbFilter.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.rbFilter.TabIndex = 1
        Me.rbFilter.Text = "Filter"
        Me.rbFilter.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbFilter.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'ItemContainer6
        '
        Me.ItemContainer6.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer6.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainer6.Name = "ItemContainer6"
        Me.ItemContainer6.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnComponents, Me.btnNonPlated, Me.btnPlated})
        Me.ItemContainer6.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'btnComponents
        '
        Me.btnComponents.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnComponents.Image = CType(resources.GetObject("btnComponents.Image"), System.Drawing.Image)
        Me.btnComponents.Name = "btnComponents"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnComponents, New DevComponents.DotNetBar.SuperTooltipInfo("Filter Components", "Press F1 for more help.", "Filter components out of the ECAD data by their size, name, part number, refere" & _
        "nce designator or other properties.", CType(resources.GetObject("btnComponents.SuperTooltip"), System.Drawing.Image), CType(resources.GetObject("btnComponents.SuperTooltip1"), System.Drawing.Image), DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnComponents.Tag = "350"
        Me.btnComponents.Text = " Components"
        '
        'btnNonPlated
        '
        Me.btnNonPlated.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnNonPlated.Image = CType(resources.GetObject("btnNonPlated.Image"), System.Drawing.Image)
        Me.btnNonPlated.Name = "btnNonPlated"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnNonPlated, New DevComponents.DotNetBar.SuperTooltipInfo("Filter Non-Plated Holes", "Press F1 for more help.", "Filter non-plated holes out of the ECAD data by their size or electrical propert" & _
        "ies.", CType(resources.GetObject("btnNonPlated.SuperTooltip"), System.Drawing.Image), CType(resources.GetObject("btnNonPlated.SuperTooltip1"), System.Drawing.Image), DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnNonPlated.Tag = "330"
        Me.btnNonPlated.Text = " Non-Plated Holes"
        '
        'btnPlated
        '
        Me.btnPlated.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnPlated.Image = CType(resources.GetObject("btnPlated.Image"), System.Drawing.Image)
        Me.btnPlated.Name = "btnPlated"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnPlated, New DevComponents.DotNetBar.SuperTooltipInfo("Filter Plated Holes", "Press F1 for more help.", "Filter plated holes out of the ECAD data by their size or electrical properties." & _
        "", CType(resources.GetObject("btnPlated.SuperTooltip"), System.Drawing.Image), CType(resources.GetObject("btnPlated.SuperTooltip1"), System.Drawing.Image), DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnPlated.Tag = "330"
        Me.btnPlated.Text = "Plated Holes"
        '
        'ItemContainer7
        '
        Me.ItemContainer7.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer7.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainer7.Name = "ItemContainer7"
        Me.ItemContainer7.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnTraces, Me.btnPads, Me.btnFilledAreas})
        Me.ItemContainer7.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'btnTraces
        '
        Me.btnTraces.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnTraces.Image = CType(resources.GetObject("btnTraces.Image"), System.Drawing.Image)
        Me.btnTraces.Name = "btnTraces"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnTraces, New DevComponents.DotNetBar.SuperTooltipInfo("Filter Traces", "Press F1 for more help.", "Filter traces out of the ECAD data by their width.", CType(resources.GetObject("btnTraces.SuperTooltip"), System.Drawing.Image), CType(resources.GetObject("btnTraces.SuperTooltip1"), System.Drawing.Image), DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnTraces.Tag = "324"
        Me.btnTraces.Text = " Traces"
        '
        'btnPads
        '
        Me.btnPads.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnPads.Image = CType(resources.GetObject("btnPads.Image"), System.Drawing.Image)
        Me.btnPads.Name = "btnPads"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnPads, New DevComponents.DotNetBar.SuperTooltipInfo("Filter Pads", "Press F1 for more help.", "Filter pads out of the ECAD data by their type.", CType(resources.GetObject("btnPads.SuperTooltip"), System.Drawing.Image), CType(resources.GetObject("btnPads.SuperTooltip1"), System.Drawing.Image), DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnPads.Tag = "325"
        Me.btnPads.Text = " Pads"
        '
        'btnFilledAreas
        '
        Me.btnFilledAreas.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnFilledAreas.Image = CType(resources.GetObject("btnFilledAreas.Image"), System.Drawing.Image)
        Me.btnFilledAreas.Name = "btnFilledAreas"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnFilledAreas, New DevComponents.DotNetBar.SuperTooltipInfo("Filter Filled Areas", "Press F1 for more help.", "Filter filled areas out of the ECAD data.", CType(resources.GetObject("btnFilledAreas.SuperTooltip"), System.Drawing.Image), CType(resources.GetObject("btnFilledAreas.SuperTooltip1"), System.Drawing.Image), DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnFilledAreas.Tag = "326"
        Me.btnFilledAreas.Text = " Filled Areas"
        '
        'ItemContainer8
        '
        Me.ItemContainer8.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer8.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainer8.Name = "ItemContainer8"
        Me.ItemContainer8.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnVias, Me.btnOutlines, Me.btnNotes})
        Me.ItemContainer8.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'btnVias
        '
        Me.btnVias.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnVias.Image = CType(resources.GetObject("btnVias.Image"), System.Drawing.Image)
        Me.btnVias.Name = "btnVias"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnVias, New DevComponents.DotNetBar.SuperTooltipInfo("Filter Vias", "Press F1 for more help.", "Filter vias out of the ECAD data by size, or filter via containing specific wo" & _
        "rds or letters.", CType(resources.GetObject("btnVias.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnVias.Tag = "321"
        Me.btnVias.Text = "Vias"
        '
        'btnOutlines
        '
        Me.btnOutlines.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnOutlines.Image = CType(resources.GetObject("btnOutlines.Image"), System.Drawing.Image)
        Me.btnOutlines.Name = "btnOutlines"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnOutlines, New DevComponents.DotNetBar.SuperTooltipInfo("Filter Outlines", "Press F1 for more help.", "Filter keep-out areas, keep-in areas and other outlines out of the ECAD data by " & _
        "their type.", CType(resources.GetObject("btnOutlines.SuperTooltip"), System.Drawing.Image), CType(resources.GetObject("btnOutlines.SuperTooltip1"), System.Drawing.Image), DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnOutlines.Tag = "327"
        Me.btnOutlines.Text = " Outlines"
        '
        'btnNotes
        '
        Me.btnNotes.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnNotes.Image = CType(resources.GetObject("btnNotes.Image"), System.Drawing.Image)
        Me.btnNotes.Name = "btnNotes"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnNotes, New DevComponents.DotNetBar.SuperTooltipInfo("Filter Annotations", "Press F1 for more help.", "Filter annotations out of the ECAD data by size, or filter annotations containing" & _
        " specific words or letters.", CType(resources.GetObject("btnNotes.SuperTooltip"), System.Drawing.Image), CType(resources.GetObject("btnNotes.SuperTooltip1"), System.Drawing.Image), DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnNotes.Tag = "328"
        Me.btnNotes.Text = " Annotations"
        '
        'RibbonPanel3
        '
        Me.RibbonPanel3.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.RibbonPanel3.Controls.Add(Me.rbMessages)
        Me.RibbonPanel3.Controls.Add(Me.rbChanges)
        Me.RibbonPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RibbonPanel3.Location = New System.Drawing.Point(0, 56)
        Me.RibbonPanel3.Name = "RibbonPanel3"
        Me.RibbonPanel3.Padding = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.RibbonPanel3.Size = New System.Drawing.Size(846, 91)
        '
        '
        '
        Me.RibbonPanel3.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.RibbonPanel3.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.RibbonPanel3.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.RibbonPanel3.TabIndex = 3
        Me.RibbonPanel3.Visible = False
        '
        'rbMessages
        '
        Me.rbMessages.AutoOverflowEnabled = True
        Me.rbMessages.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbMessages.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbMessages.ContainerControlProcessDialogKey = True
        Me.rbMessages.Dock = System.Windows.Forms.DockStyle.Left
        Me.rbMessages.DragDropSupport = True
        Me.rbMessages.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ItemContainer15})
        Me.rbMessages.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.rbMessages.Location = New System.Drawing.Point(119, 0)
        Me.rbMessages.Name = "rbMessages"
        Me.rbMessages.Size = New System.Drawing.Size(94, 88)
        Me.rbMessages.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.rbMessages.TabIndex = 1
        Me.rbMessages.Text = "Messages"
        Me.rbMessages.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbMessages.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'ItemContainer15
        '
        Me.ItemContainer15.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer15.HorizontalItemAlignment = DevComponents.DotNetBar.eHorizontalItemsAlignment.Center
        Me.ItemContainer15.ItemSpacing = 6
        Me.ItemContainer15.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainer15.Name = "ItemContainer15"
        Me.ItemContainer15.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnInbox, Me.btnSentItems})
        Me.ItemContainer15.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer15.VerticalItemAlignment = DevComponents.DotNetBar.eVerticalItemsAlignment.Middle
        '
        'btnInbox
        '
        Me.btnInbox.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnInbox.Image = CType(resources.GetObject("btnInbox.Image"), System.Drawing.Image)
        Me.btnInbox.Name = "btnInbox"
        Me.btnInbox.Tag = "467"
        Me.btnInbox.Text = "Inbox"
        '
        'btnSentItems
        '
        Me.btnSentItems.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnSentItems.Image = CType(resources.GetObject("btnSentItems.Image"), System.Drawing.Image)
        Me.btnSentItems.Name = "btnSentItems"
        Me.btnSentItems.Tag = "467"
        Me.btnSentItems.Text = "Sent Items"
        '
        'rbChanges
        '
        Me.rbChanges.AutoOverflowEnabled = True
        Me.rbChanges.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbChanges.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbChanges.ContainerControlProcessDialogKey = True
        Me.rbChanges.Dock = System.Windows.Forms.DockStyle.Left
        Me.rbChanges.DragDropSupport = True
        Me.rbChanges.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ItemContainer14})
        Me.rbChanges.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.rbChanges.Location = New System.Drawing.Point(3, 0)
        Me.rbChanges.Name = "rbChanges"
        Me.rbChanges.Size = New System.Drawing.Size(116, 88)
        Me.rbChanges.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.rbChanges.TabIndex = 0
        Me.rbChanges.Text = "EDMD"
        Me.rbChanges.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.rbChanges.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'ItemContainer14
        '
        Me.ItemContainer14.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer14.HorizontalItemAlignment = DevComponents.DotNetBar.eHorizontalItemsAlignment.Center
        Me.ItemContainer14.ItemSpacing = 6
        Me.ItemContainer14.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainer14.Name = "ItemContainer14"
        Me.ItemContainer14.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnSync})
        Me.ItemContainer14.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer14.VerticalItemAlignment = DevComponents.DotNetBar.eVerticalItemsAlignment.Middle
        '
        'btnSync
        '
        Me.btnSync.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnSync.Enabled = False
        Me.btnSync.Image = CType(resources.GetObject("btnSync.Image"), System.Drawing.Image)
        Me.btnSync.Name = "btnSync"
        Me.btnSync.Tag = "467"
        Me.btnSync.Text = "Sync with ECAD"
        '
        'rbTabTools
        '
        Me.rbTabTools.Name = "rbTabTools"
        Me.rbTabTools.Panel = Me.RibbonPanel1
        Me.rbTabTools.Text = "Tools"
        '
        'rbTabPreview
        '
        Me.rbTabPreview.Checked = True
        Me.rbTabPreview.Name = "rbTabPreview"
        Me.rbTabPreview.Panel = Me.RibbonPanel2
        Me.rbTabPreview.Text = "Preview"
        '
        'rbTabChanges
        '
        Me.rbTabChanges.Name = "rbTabChanges"
        Me.rbTabChanges.Panel = Me.RibbonPanel3
        Me.rbTabChanges.Tag = "467"
        Me.rbTabChanges.Text = "EDMD"
        '
        'btnHelp
        '
        Me.btnHelp.Image = My.Resources.Resources.Help_16x16
        Me.btnHelp.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Stretch = True
        Me.SuperTooltip1.SetSuperTooltip(Me.btnHelp, New DevComponents.DotNetBar.SuperTooltipInfo("CircuitWorks Help", "", "Get help using CircuitWorks.", My.Resources.Resources.Help_16x16, Nothing, DevComponents.DotNetBar.eTooltipColor.Yellow))
        '
        'btnStart
        '
        Me.btnStart.AutoExpandOnClick = True
        Me.btnStart.CanCustomize = False
        Me.btnStart.HotTrackingStyle = DevComponents.DotNetBar.eHotTrackingStyle.Image
        Me.btnStart.Image = CType(resources.GetObject("btnStart.Image"), System.Drawing.Image)
        Me.btnStart.ImagePaddingHorizontal = 2
        Me.btnStart.ImagePaddingVertical = 2
        Me.btnStart.Name = "btnStart"
        Me.btnStart.ShowSubItems = False
        Me.btnStart.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ItemContainer1})
        Me.btnStart.Text = "&File"
        '
        'ItemContainer1
        '
        '
        '
        '
        Me.ItemContainer1.BackgroundStyle.Class = "RibbonFileMenuContainer"
        Me.ItemContainer1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer1.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainer1.Name = "ItemContainer1"
        Me.ItemContainer1.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ItemContainer2, Me.ItemContainer5})
        Me.ItemContainer1.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'ItemContainer2
        '
        Me.ItemContainer2.BackgroundStyle.Class = "RibbonFileMenuTwoColumnContainer"
        Me.ItemContainer2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer2.ItemSpacing = 0
        Me.ItemContainer2.Name = "ItemContainer2"
        Me.ItemContainer2.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ItemContainer3, Me.ItemContainer4})
        Me.ItemContainer2.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'ItemContainer3
        '
        '
        '
        '
        Me.ItemContainer3.BackgroundStyle.Class = "RibbonFileMenuColumnOneContainer"
        Me.ItemContainer3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer3.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainer3.MinimumSize = New System.Drawing.Size(120, 0)
        Me.ItemContainer3.Name = "ItemContainer3"
        Me.ItemContainer3.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnOpenMain, Me.btnSaveMain, Me.btnSaveAs, Me.btnPrint})
        Me.ItemContainer3.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'btnOpenMain
        '
        Me.btnOpenMain.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnOpenMain.Image = CType(resources.GetObject("btnOpenMain.Image"), System.Drawing.Image)
        Me.btnOpenMain.Name = "btnOpenMain"
        Me.btnOpenMain.SubItemsExpandWidth = 24
        Me.SuperTooltip1.SetSuperTooltip(Me.btnOpenMain, New DevComponents.DotNetBar.SuperTooltipInfo("Open (Ctrl+O)", "Press F1 for more help.", "Open a previously saved IDF or PADS (*.asc) file in CircuitWorks.", CType(resources.GetObject("btnOpenMain.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnOpenMain.Tag = "304"
        Me.btnOpenMain.Text = "&Open..."
        '
        'btnSaveMain
        '
        Me.btnSaveMain.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnSaveMain.Image = CType(resources.GetObject("btnSaveMain.Image"), System.Drawing.Image)
        Me.btnSaveMain.Name = "btnSaveMain"
        Me.btnSaveMain.SubItemsExpandWidth = 24
        Me.SuperTooltip1.SetSuperTooltip(Me.btnSaveMain, New DevComponents.DotNetBar.SuperTooltipInfo("Save (Ctrl+S)", "Press F1 for more help.", "Save the active document to disk. ", CType(resources.GetObject("btnSaveMain.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnSaveMain.Text = "&Save..."
        '
        'btnSaveAs
        '
        Me.btnSaveAs.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnSaveAs.Image = CType(resources.GetObject("btnSaveAs.Image"), System.Drawing.Image)
        Me.btnSaveAs.Name = "btnSaveAs"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnSaveAs, New DevComponents.DotNetBar.SuperTooltipInfo("Save As", "Press F1 for more help.", "Save the active document to disk with a different filename or as a different file " & _
        "format.", CType(resources.GetObject("btnSaveAs.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnSaveAs.Text = "Save &As..."
        '
        'btnPrint
        '
        Me.btnPrint.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnPrint.Image = CType(resources.GetObject("btnPrint.Image"), System.Drawing.Image)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ItemContainerPrint})
        Me.btnPrint.SubItemsExpandWidth = 24
        Me.btnPrint.Text = "&Print..."
        '
        'ItemContainerPrint
        '
        Me.ItemContainerPrint.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainerPrint.ItemSpacing = 4
        Me.ItemContainerPrint.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainerPrint.MinimumSize = New System.Drawing.Size(280, 240)
        Me.ItemContainerPrint.Name = "ItemContainerPrint"
        Me.ItemContainerPrint.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.lblPrintMenu, Me.btnPrintSub, Me.btnPrintPreview, Me.btnPageSetup})
        Me.ItemContainerPrint.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'lblPrintMenu
        '
        Me.lblPrintMenu.BackColor = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(231, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.lblPrintMenu.BorderType = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.lblPrintMenu.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(21, Byte), Integer), CType(CType(110, Byte), Integer))
        Me.lblPrintMenu.Name = "lblPrintMenu"
        Me.lblPrintMenu.PaddingBottom = 5
        Me.lblPrintMenu.PaddingLeft = 5
        Me.lblPrintMenu.PaddingRight = 5
        Me.lblPrintMenu.PaddingTop = 5
        Me.lblPrintMenu.Text = "Preview and print the document"
        '
        'btnPrintSub
        '
        Me.btnPrintSub.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnPrintSub.Image = CType(resources.GetObject("btnPrintSub.Image"), System.Drawing.Image)
        Me.btnPrintSub.Name = "btnPrintSub"
        Me.btnPrintSub.Text = "<b>&Print...</b><div padding=""0,0,2,0"" width=""170"">Select a printer, number of copi" & _
            "es, and then print the current preview image.</div>"
        '
        'btnPrintPreview
        '
        Me.btnPrintPreview.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnPrintPreview.Image = CType(resources.GetObject("btnPrintPreview.Image"), System.Drawing.Image)
        Me.btnPrintPreview.Name = "btnPrintPreview"
        Me.btnPrintPreview.Text = "<b>Print Preview...</b><div padding=""0,0,2,0"" width=""170"">Preview the image befor" & _
            "e printing.</div>"
        '
        'btnPageSetup
        '
        Me.btnPageSetup.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnPageSetup.Image = CType(resources.GetObject("btnPageSetup.Image"), System.Drawing.Image)
        Me.btnPageSetup.Name = "btnPageSetup"
        Me.btnPageSetup.Text = "<b>Page Setup...</b><div padding=""0,0,2,0"" width=""170"">Make changes to page layou" & _
            "t before printing.</div>"
        '
        'ItemContainer4
        '
        '
        '
        '
        Me.ItemContainer4.BackgroundStyle.Class = "RibbonFileMenuColumnTwoContainer"
        Me.ItemContainer4.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer4.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainer4.MinimumSize = New System.Drawing.Size(180, 0)
        Me.ItemContainer4.Name = "ItemContainer4"
        Me.ItemContainer4.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.lblRecentDocuments, Me.btnMRU1, Me.btnMRU2, Me.btnMRU3, Me.btnMRU4})
        Me.ItemContainer4.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'lblRecentDocuments
        '
        Me.lblRecentDocuments.BorderSide = DevComponents.DotNetBar.eBorderSide.Bottom
        Me.lblRecentDocuments.BorderType = DevComponents.DotNetBar.eBorderType.Etched
        Me.lblRecentDocuments.CanCustomize = False
        Me.lblRecentDocuments.Name = "lblRecentDocuments"
        Me.lblRecentDocuments.PaddingBottom = 2
        Me.lblRecentDocuments.PaddingTop = 2
        Me.lblRecentDocuments.Stretch = True
        Me.lblRecentDocuments.Text = "<b>Recent Documents</b>"
        '
        'btnMRU1
        '
        Me.btnMRU1.Name = "btnMRU1"
        '
        'btnMRU2
        '
        Me.btnMRU2.Name = "btnMRU2"
        '
        'btnMRU3
        '
        Me.btnMRU3.Name = "btnMRU3"
        '
        'btnMRU4
        '
        Me.btnMRU4.Name = "btnMRU4"
        '
        'ItemContainer5
        '
        '
        '
        '
        Me.ItemContainer5.BackgroundStyle.Class = "RibbonFileMenuBottomContainer"
        Me.ItemContainer5.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer5.HorizontalItemAlignment = DevComponents.DotNetBar.eHorizontalItemsAlignment.Right
        Me.ItemContainer5.Name = "ItemContainer5"
        Me.ItemContainer5.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnOptions, Me.btnExit})
        Me.ItemContainer5.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'btnOptions
        '
        Me.btnOptions.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnOptions.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.btnOptions.Image = CType(resources.GetObject("btnOptions.Image"), System.Drawing.Image)
        Me.btnOptions.Name = "btnOptions"
        Me.btnOptions.SubItemsExpandWidth = 24
        Me.SuperTooltip1.SetSuperTooltip(Me.btnOptions, New DevComponents.DotNetBar.SuperTooltipInfo("CircuitWorks Options", "Press F1 for more help.", "Show the CircuitWorks options dialog box.", CType(resources.GetObject("btnOptions.SuperTooltip"), System.Drawing.Image), My.Resources.Resources.Help_16x16, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnOptions.Tag = "805"
        Me.btnOptions.Text = "Opt&ions "
        '
        'btnExit
        '
        Me.btnExit.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnExit.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.btnExit.Image = CType(resources.GetObject("btnExit.Image"), System.Drawing.Image)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.SubItemsExpandWidth = 24
        Me.btnExit.Text = "E&xit "
        '
        'btnOpen
        '
        Me.btnOpen.Image = CType(resources.GetObject("btnOpen.Image"), System.Drawing.Image)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlO)
        Me.SuperTooltip1.SetSuperTooltip(Me.btnOpen, New DevComponents.DotNetBar.SuperTooltipInfo("Open (Ctrl+O)", "", "Open a previously saved IDF or PADS (*.asc) file in CircuitWorks.", CType(resources.GetObject("btnOpen.SuperTooltip"), System.Drawing.Image), Nothing, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnOpen.Tag = "304"
        Me.btnOpen.Text = "Open"
        '
        'btnSave
        '
        Me.btnSave.Image = CType(resources.GetObject("btnSave.Image"), System.Drawing.Image)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlS)
        Me.SuperTooltip1.SetSuperTooltip(Me.btnSave, New DevComponents.DotNetBar.SuperTooltipInfo("Save (Ctrl+S)", "", "Save the active document as an IDF 2.0, IDF 3.0 or IDF 4.0 file. ", CType(resources.GetObject("btnSave.SuperTooltip"), System.Drawing.Image), Nothing, DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnSave.Text = "Save"
        '
        'QatCustomizeItem1
        '
        Me.QatCustomizeItem1.Name = "QatCustomizeItem1"
        '
        'SuperTooltip1
        '
        Me.SuperTooltip1.DefaultTooltipSettings = New DevComponents.DotNetBar.SuperTooltipInfo("", "", "", Nothing, Nothing, DevComponents.DotNetBar.eTooltipColor.Lemon)
        Me.SuperTooltip1.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        '
        'DockContainerItem1
        '
        Me.DockContainerItem1.Name = "DockContainerItem1"
        '
        'DockContainerItem2
        '
        Me.DockContainerItem2.Name = "DockContainerItem2"
        '
        'DockContainerItem3
        '
        Me.DockContainerItem3.Name = "DockContainerItem3"
        '
        'DockContainerItem4
        '
        Me.DockContainerItem4.Name = "DockContainerItem4"
        '
        'DockSite4
        '
        Me.DockSite4.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite4.Controls.Add(Me.barCompare)
        Me.DockSite4.Controls.Add(Me.barProgress)
        Me.DockSite4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DockSite4.DocumentDockContainer = New DevComponents.DotNetBar.DocumentDockContainer(New DevComponents.DotNetBar.DocumentBaseContainer() {New DevComponents.DotNetBar.DocumentBarContainer(Me.barCompare, 798, 108), New DevComponents.DotNetBar.DocumentBarContainer(Me.barProgress, 798, 120)}, DevComponents.DotNetBar.eOrientation.Vertical)
        Me.DockSite4.Location = New System.Drawing.Point(5, 280)
        Me.DockSite4.Name = "DockSite4"
        Me.DockSite4.Size = New System.Drawing.Size(798, 234)
        Me.DockSite4.TabIndex = 7
        Me.DockSite4.TabStop = False
        '
        'barCompare
        '
        Me.barCompare.AccessibleDescription = "DotNetBar Bar (barCompare)"
        Me.barCompare.AccessibleName = "DotNetBar Bar"
        Me.barCompare.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me.barCompare.AutoCreateCaptionMenu = False
        Me.barCompare.AutoSyncBarCaption = True
        Me.barCompare.CanHide = True
        Me.barCompare.CloseSingleTab = True
        Me.barCompare.Controls.Add(Me.panelCompare)
        Me.barCompare.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.barCompare.GrabHandleStyle = DevComponents.DotNetBar.eGrabHandleStyle.Caption
        Me.barCompare.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.DockContainerCompare})
        Me.barCompare.LayoutType = DevComponents.DotNetBar.eLayoutType.DockContainer
        Me.barCompare.Location = New System.Drawing.Point(0, 3)
        Me.barCompare.Name = "barCompare"
        Me.barCompare.Size = New System.Drawing.Size(798, 108)
        Me.barCompare.Stretch = True
        Me.barCompare.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.barCompare.TabIndex = 0
        Me.barCompare.TabStop = False
        Me.barCompare.Text = "Compare"
        Me.barCompare.Visible = False
        '
        'panelCompare
        '
        Me.panelCompare.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.panelCompare.Controls.Add(Me.lvResults)
        Me.panelCompare.DisabledBackColor = System.Drawing.Color.Empty
        Me.panelCompare.Location = New System.Drawing.Point(3, 23)
        Me.panelCompare.Name = "panelCompare"
        Me.panelCompare.Size = New System.Drawing.Size(792, 82)
        '
        '
        '
        Me.panelCompare.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.panelCompare.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.panelCompare.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.panelCompare.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.panelCompare.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.panelCompare.Style.GradientAngle = 90
        Me.panelCompare.TabIndex = 0
        Me.panelCompare.Visible = False
        '
        'lvResults
        '
        Me.lvResults.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colComponent, Me.colResults, Me.colDetails})
        Me.lvResults.ContextMenuStrip = Me.mnuCompare
        Me.lvResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvResults.FullRowSelect = True
        Me.lvResults.LargeImageList = Me.ilListView
        Me.lvResults.Location = New System.Drawing.Point(0, 0)
        Me.lvResults.Name = "lvResults"
        Me.lvResults.ShowItemToolTips = True
        Me.lvResults.Size = New System.Drawing.Size(792, 82)
        Me.lvResults.SmallImageList = Me.ilListView
        Me.lvResults.TabIndex = 2
        Me.lvResults.UseCompatibleStateImageBehavior = False
        Me.lvResults.View = System.Windows.Forms.View.Details
        '
        'colComponent
        '
        Me.colComponent.Text = "Component"
        Me.colComponent.Width = 80
        '
        'colResults
        '
        Me.colResults.Text = "Change"
        Me.colResults.Width = 300
        '
        'colDetails
        '
        Me.colDetails.Text = "Details"
        Me.colDetails.Width = 300
        '
        'mnuCompare
        '
        Me.mnuCompare.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuUpdate1, Me.mnuUpdate2, Me.mnuSep, Me.mnuRes1, Me.mnuRes2})
        Me.mnuCompare.Name = "ContextMenuStrip1"
        Me.mnuCompare.Size = New System.Drawing.Size(263, 98)
        '
        'mnuUpdate1
        '
        Me.mnuUpdate1.Name = "mnuUpdate1"
        Me.mnuUpdate1.Size = New System.Drawing.Size(262, 22)
        Me.mnuUpdate1.Text = "Update 'example 1'"
        '
        'mnuUpdate2
        '
        Me.mnuUpdate2.Name = "mnuUpdate2"
        Me.mnuUpdate2.Size = New System.Drawing.Size(262, 22)
        Me.mnuUpdate2.Text = "Update 'example 2'"
        '
        'mnuSep
        '
        Me.mnuSep.Name = "mnuSep"
        Me.mnuSep.Size = New System.Drawing.Size(259, 6)
        '
        'mnuRes1
        '
        Me.mnuRes1.Checked = True
        Me.mnuRes1.CheckOnClick = True
        Me.mnuRes1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuRes1.Name = "mnuRes1"
        Me.mnuRes1.Size = New System.Drawing.Size(262, 22)
        Me.mnuRes1.Text = "Show results in terms of 'example 1'"
        '
        'mnuRes2
        '
        Me.mnuRes2.CheckOnClick = True
        Me.mnuRes2.Name = "mnuRes2"
        Me.mnuRes2.Size = New System.Drawing.Size(262, 22)
        Me.mnuRes2.Text = "Show results in terms of 'example 2'"
        '
        'ilListView
        '
        Me.ilListView.ImageStream = CType(resources.GetObject("ilListView.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilListView.TransparentColor = System.Drawing.Color.Transparent
        Me.ilListView.Images.SetKeyName(0, "")
        Me.ilListView.Images.SetKeyName(1, "")
        Me.ilListView.Images.SetKeyName(2, "")
        Me.ilListView.Images.SetKeyName(3, "")
        Me.ilListView.Images.SetKeyName(4, "")
        Me.ilListView.Images.SetKeyName(5, "")
        Me.ilListView.Images.SetKeyName(6, "")
        Me.ilListView.Images.SetKeyName(7, "")
        Me.ilListView.Images.SetKeyName(8, "Accept_large.ico")
        Me.ilListView.Images.SetKeyName(9, "")
        Me.ilListView.Images.SetKeyName(10, "")
        Me.ilListView.Images.SetKeyName(11, "")
        Me.ilListView.Images.SetKeyName(12, "")
        Me.ilListView.Images.SetKeyName(13, "")
        Me.ilListView.Images.SetKeyName(14, "")
        Me.ilListView.Images.SetKeyName(15, "")
        Me.ilListView.Images.SetKeyName(16, "")
        Me.ilListView.Images.SetKeyName(17, "NonPlatedHoles16x16_New.ico")
        Me.ilListView.Images.SetKeyName(18, "PlatedHoles16x16_New.ico")
        Me.ilListView.Images.SetKeyName(19, "Keepout New 16x16.ico")
        Me.ilListView.Images.SetKeyName(20, "Pads 16x16.ico")
        Me.ilListView.Images.SetKeyName(21, "Filled_Areas 16x16.ico")
        Me.ilListView.Images.SetKeyName(22, "Traces 16x16.ico")
        Me.ilListView.Images.SetKeyName(23, "Component Moved.ico")
        Me.ilListView.Images.SetKeyName(24, "PCB New 16x16.ico")
        Me.ilListView.Images.SetKeyName(25, "Mail_Rejected 16x16.ico")
        Me.ilListView.Images.SetKeyName(26, "Mail_Accepted 16x16.ico")
        Me.ilListView.Images.SetKeyName(27, "Mail_Changed 16x16.ico")
        Me.ilListView.Images.SetKeyName(28, "Outline 16x16.ico")
        Me.ilListView.Images.SetKeyName(29, "Outline Added 16x16.ico")
        Me.ilListView.Images.SetKeyName(30, "Outline Moved 16x16.ico")
        Me.ilListView.Images.SetKeyName(31, "Outline Removed 16x16.ico")
        Me.ilListView.Images.SetKeyName(32, "Inbox2_new_16x16.ico")
        Me.ilListView.Images.SetKeyName(33, "Layer16x16.ico")
        Me.ilListView.Images.SetKeyName(34, "Conductive_Layer16x16.ico")
        Me.ilListView.Images.SetKeyName(35, "Layer16x16_hidden.ico")
        Me.ilListView.Images.SetKeyName(36, "Vias 16x16.png")
        '
        'DockContainerCompare
        '
        Me.DockContainerCompare.Control = Me.panelCompare
        Me.DockContainerCompare.DefaultFloatingSize = New System.Drawing.Size(300, 300)
        Me.DockContainerCompare.Name = "DockContainerCompare"
        Me.DockContainerCompare.Text = "Compare"
        '
        'barProgress
        '
        Me.barProgress.AccessibleDescription = "DotNetBar Bar (barProgress)"
        Me.barProgress.AccessibleName = "DotNetBar Bar"
        Me.barProgress.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me.barProgress.AutoCreateCaptionMenu = False
        Me.barProgress.AutoSyncBarCaption = True
        Me.barProgress.CanHide = True
        Me.barProgress.CloseSingleTab = True
        Me.barProgress.Controls.Add(Me.ProgressDockContainer)
        Me.barProgress.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.barProgress.GrabHandleStyle = DevComponents.DotNetBar.eGrabHandleStyle.Caption
        Me.barProgress.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.DockContainerItemProgress})
        Me.barProgress.LayoutType = DevComponents.DotNetBar.eLayoutType.DockContainer
        Me.barProgress.Location = New System.Drawing.Point(0, 114)
        Me.barProgress.Name = "barProgress"
        Me.barProgress.Size = New System.Drawing.Size(798, 120)
        Me.barProgress.Stretch = True
        Me.barProgress.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.barProgress.TabIndex = 1
        Me.barProgress.TabStop = False
        Me.barProgress.Text = "Progress"
        Me.barProgress.Visible = False
        '
        'ProgressDockContainer
        '
        Me.ProgressDockContainer.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.ProgressDockContainer.Controls.Add(Me.tvProgress)
        Me.ProgressDockContainer.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ProgressDockContainer.DisabledBackColor = System.Drawing.Color.Empty
        Me.ProgressDockContainer.Location = New System.Drawing.Point(3, 23)
        Me.ProgressDockContainer.Name = "ProgressDockContainer"
        Me.ProgressDockContainer.Size = New System.Drawing.Size(792, 94)
        '
        '
        '
        Me.ProgressDockContainer.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.ProgressDockContainer.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.ProgressDockContainer.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.ProgressDockContainer.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.ProgressDockContainer.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.ProgressDockContainer.Style.GradientAngle = 90
        Me.ProgressDockContainer.TabIndex = 0
        Me.ProgressDockContainer.Visible = False
        '
        'tvProgress
        '
        Me.tvProgress.AccessibleRole = System.Windows.Forms.AccessibleRole.Outline
        Me.tvProgress.AllowDrop = True
        Me.tvProgress.BackColor = System.Drawing.SystemColors.Window
        '
        '
        '
        Me.tvProgress.BackgroundStyle.Class = "TreeBorderKey"
        Me.tvProgress.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.tvProgress.Columns.Add(Me.colMessages)
        Me.tvProgress.Columns.Add(Me.colBoard)
        Me.tvProgress.Columns.Add(Me.colNotes)
        Me.tvProgress.Columns.Add(Me.colEDMDFilenames)
        Me.tvProgress.Columns.Add(Me.colDate)
        Me.tvProgress.ContextMenuStrip = Me.mnuProgress
        Me.tvProgress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvProgress.ImageList = Me.ilListView
        Me.tvProgress.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.tvProgress.Location = New System.Drawing.Point(0, 0)
        Me.tvProgress.Name = "tvProgress"
        Me.tvProgress.NodesConnector = Me.NodeConnector1
        Me.tvProgress.NodeStyle = Me.ElementStyle1
        Me.tvProgress.PathSeparator = ";"
        Me.tvProgress.Size = New System.Drawing.Size(792, 94)
        Me.tvProgress.Styles.Add(Me.ElementStyle1)
        Me.tvProgress.TabIndex = 1
        Me.tvProgress.Text = "AdvTree1"
        '
        'colMessages
        '
        Me.colMessages.Editable = False
        Me.colMessages.Name = "colMessages"
        Me.colMessages.Text = "Messages"
        Me.colMessages.Width.Absolute = 120
        Me.colMessages.Width.AutoSize = True
        Me.colMessages.Width.AutoSizeMinHeader = True
        '
        'colBoard
        '
        Me.colBoard.Name = "colBoard"
        Me.colBoard.Text = "Board"
        Me.colBoard.Width.Absolute = 150
        Me.colBoard.Width.AutoSize = True
        Me.colBoard.Width.AutoSizeMinHeader = True
        '
        'colNotes
        '
        Me.colNotes.Name = "colNotes"
        Me.colNotes.Text = "Notes"
        Me.colNotes.Width.Absolute = 300
        Me.colNotes.Width.AutoSize = True
        Me.colNotes.Width.AutoSizeMinHeader = True
        '
        'colEDMDFilenames
        '
        Me.colEDMDFilenames.Name = "colEDMDFilenames"
        Me.colEDMDFilenames.Text = "Filename"
        Me.colEDMDFilenames.Width.Absolute = 150
        Me.colEDMDFilenames.Width.AutoSize = True
        Me.colEDMDFilenames.Width.AutoSizeMinHeader = True
        '
        'colDate
        '
        Me.colDate.Name = "colDate"
        Me.colDate.Text = "Date"
        Me.colDate.Width.Absolute = 150
        Me.colDate.Width.AutoSize = True
        Me.colDate.Width.AutoSizeMinHeader = True
        '
        'mnuProgress
        '
        Me.mnuProgress.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSaveText, Me.mnuOpenItem, Me.mnuRemoveFromList, Me.mnuSep2, Me.mnuShowAll, Me.mnuShowCurrent})
        Me.mnuProgress.Name = "mnuProgress"
        Me.mnuProgress.Size = New System.Drawing.Size(294, 120)
        '
        'mnuSaveText
        '
        Me.mnuSaveText.Name = "mnuSaveText"
        Me.mnuSaveText.Size = New System.Drawing.Size(293, 22)
        Me.mnuSaveText.Text = "Save progress to disk..."
        '
        'mnuOpenItem
        '
        Me.mnuOpenItem.Name = "mnuOpenItem"
        Me.mnuOpenItem.Size = New System.Drawing.Size(293, 22)
        Me.mnuOpenItem.Text = "Open item"
        '
        'mnuRemoveFromList
        '
        Me.mnuRemoveFromList.Name = "mnuRemoveFromList"
        Me.mnuRemoveFromList.Size = New System.Drawing.Size(293, 22)
        Me.mnuRemoveFromList.Text = "Remove item from list"
        '
        'mnuSep2
        '
        Me.mnuSep2.Name = "mnuSep2"
        Me.mnuSep2.Size = New System.Drawing.Size(290, 6)
        '
        'mnuShowAll
        '
        Me.mnuShowAll.Checked = True
        Me.mnuShowAll.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuShowAll.Name = "mnuShowAll"
        Me.mnuShowAll.Size = New System.Drawing.Size(293, 22)
        Me.mnuShowAll.Text = "Show all items"
        '
        'mnuShowCurrent
        '
        Me.mnuShowCurrent.Name = "mnuShowCurrent"
        Me.mnuShowCurrent.Size = New System.Drawing.Size(293, 22)
        Me.mnuShowCurrent.Text = "Show only items relating to current board"
        '
        'NodeConnector1
        '
        Me.NodeConnector1.LineColor = System.Drawing.SystemColors.ControlText
        '
        'ElementStyle1
        '
        Me.ElementStyle1.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ElementStyle1.Name = "ElementStyle1"
        Me.ElementStyle1.TextColor = System.Drawing.SystemColors.ControlText
        '
        'DockContainerItemProgress
        '
        Me.DockContainerItemProgress.Control = Me.ProgressDockContainer
        Me.DockContainerItemProgress.Name = "DockContainerItemProgress"
        Me.DockContainerItemProgress.Text = "Progress"
        '
        'DockSite1
        '
        Me.DockSite1.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite1.Dock = System.Windows.Forms.DockStyle.Left
        Me.DockSite1.DocumentDockContainer = New DevComponents.DotNetBar.DocumentDockContainer()
        Me.DockSite1.Location = New System.Drawing.Point(5, 150)
        Me.DockSite1.Name = "DockSite1"
        Me.DockSite1.Size = New System.Drawing.Size(0, 384)
        Me.DockSite1.TabIndex = 4
        Me.DockSite1.TabStop = False
        '
        'DockSite2
        '
        Me.DockSite2.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite2.Controls.Add(Me.barProperties)
        Me.DockSite2.Controls.Add(Me.barFilters)
        Me.DockSite2.Dock = System.Windows.Forms.DockStyle.Right
        Me.DockSite2.DocumentDockContainer = New DevComponents.DotNetBar.DocumentDockContainer(New DevComponents.DotNetBar.DocumentBaseContainer() {New DevComponents.DotNetBar.DocumentDockContainer(New DevComponents.DotNetBar.DocumentBaseContainer() {New DevComponents.DotNetBar.DocumentBarContainer(Me.barProperties, 218, 364)}, DevComponents.DotNetBar.eOrientation.Vertical), New DevComponents.DotNetBar.DocumentBarContainer(Me.barFilters, 219, 364)}, DevComponents.DotNetBar.eOrientation.Horizontal)
        Me.DockSite2.Location = New System.Drawing.Point(803, 150)
        Me.DockSite2.Name = "DockSite2"
        Me.DockSite2.Size = New System.Drawing.Size(443, 364)
        Me.DockSite2.TabIndex = 5
        Me.DockSite2.TabStop = False
        '
        'barProperties
        '
        Me.barProperties.AccessibleDescription = "DotNetBar Bar (barProperties)"
        Me.barProperties.AccessibleName = "DotNetBar Bar"
        Me.barProperties.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me.barProperties.AutoCreateCaptionMenu = False
        Me.barProperties.AutoSyncBarCaption = True
        Me.barProperties.CanHide = True
        Me.barProperties.CloseSingleTab = True
        Me.barProperties.Controls.Add(Me.PropertiesDockContainer)
        Me.barProperties.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.barProperties.GrabHandleStyle = DevComponents.DotNetBar.eGrabHandleStyle.Caption
        Me.barProperties.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.DockContainerItemProperties})
        Me.barProperties.LayoutType = DevComponents.DotNetBar.eLayoutType.DockContainer
        Me.barProperties.Location = New System.Drawing.Point(3, 0)
        Me.barProperties.Name = "barProperties"
        Me.barProperties.Size = New System.Drawing.Size(218, 364)
        Me.barProperties.Stretch = True
        Me.barProperties.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.barProperties.TabIndex = 0
        Me.barProperties.TabStop = False
        Me.barProperties.Text = "Properties"
        Me.barProperties.Visible = False
        '
        'PropertiesDockContainer
        '
        Me.PropertiesDockContainer.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.PropertiesDockContainer.Controls.Add(Me.SplitContainerProperties)
        Me.PropertiesDockContainer.DisabledBackColor = System.Drawing.Color.Empty
        Me.PropertiesDockContainer.Location = New System.Drawing.Point(3, 23)
        Me.PropertiesDockContainer.Name = "PropertiesDockContainer"
        Me.PropertiesDockContainer.Size = New System.Drawing.Size(212, 338)
        '
        '
        '
        Me.PropertiesDockContainer.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.PropertiesDockContainer.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.PropertiesDockContainer.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.PropertiesDockContainer.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.PropertiesDockContainer.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.PropertiesDockContainer.Style.GradientAngle = 90
        Me.PropertiesDockContainer.TabIndex = 0
        Me.PropertiesDockContainer.Visible = False
        '
        'SplitContainerProperties
        '
        Me.SplitContainerProperties.BackColor = System.Drawing.Color.Transparent
        Me.SplitContainerProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerProperties.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerProperties.Name = "SplitContainerProperties"
        Me.SplitContainerProperties.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainerProperties.Panel1
        '
        Me.SplitContainerProperties.Panel1.BackColor = System.Drawing.Color.DarkGray
        Me.SplitContainerProperties.Panel1.Controls.Add(Me.ctlGroup)
        Me.SplitContainerProperties.Panel1MinSize = 1
        '
        'SplitContainerProperties.Panel2
        '
        Me.SplitContainerProperties.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.SplitContainerProperties.Panel2.Controls.Add(Me.ctlVia)
        Me.SplitContainerProperties.Panel2.Controls.Add(Me.ctlPad)
        Me.SplitContainerProperties.Panel2.Controls.Add(Me.ctlTrace)
        Me.SplitContainerProperties.Panel2.Controls.Add(Me.ctlFilledArea)
        Me.SplitContainerProperties.Panel2.Controls.Add(Me.ctlInstance)
        Me.SplitContainerProperties.Panel2.Controls.Add(Me.ctlComponent)
        Me.SplitContainerProperties.Panel2.Controls.Add(Me.ctlHole)
        Me.SplitContainerProperties.Panel2.Controls.Add(Me.ctlOutline)
        Me.SplitContainerProperties.Panel2.Controls.Add(Me.ctlFileInfo)
        Me.SplitContainerProperties.Panel2.Controls.Add(Me.ctlText)
        Me.SplitContainerProperties.Panel2.Controls.Add(Me.ctlBoard)
        Me.SplitContainerProperties.Panel2.Controls.Add(Me.ctlRevision)
        Me.SplitContainerProperties.Panel2.Controls.Add(Me.ctlLayer)
        Me.SplitContainerProperties.Size = New System.Drawing.Size(212, 338)
        Me.SplitContainerProperties.SplitterDistance = 106
        Me.SplitContainerProperties.SplitterWidth = 2
        Me.SplitContainerProperties.TabIndex = 14
        '
        'ctlGroup
        '
        Me.ctlGroup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlGroup.BackColor = System.Drawing.Color.Transparent
        Me.ctlGroup.Location = New System.Drawing.Point(0, 0)
        Me.ctlGroup.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlGroup.Name = "ctlGroup"
        Me.ctlGroup.Size = New System.Drawing.Size(212, 104)
        Me.ctlGroup.TabIndex = 9
        '
        'ctlVia
        '
        Me.ctlVia.BackColor = System.Drawing.Color.Transparent
        Me.ctlVia.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlVia.Location = New System.Drawing.Point(0, 0)
        Me.ctlVia.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlVia.Name = "ctlVia"
        Me.ctlVia.Size = New System.Drawing.Size(212, 230)
        Me.ctlVia.TabIndex = 13
        Me.ctlVia.Visible = False
        '
        'ctlPad
        '
        Me.ctlPad.BackColor = System.Drawing.Color.Transparent
        Me.ctlPad.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlPad.Location = New System.Drawing.Point(0, 0)
        Me.ctlPad.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlPad.Name = "ctlPad"
        Me.ctlPad.Size = New System.Drawing.Size(212, 230)
        Me.ctlPad.TabIndex = 0
        Me.ctlPad.Visible = False
        '
        'ctlTrace
        '
        Me.ctlTrace.BackColor = System.Drawing.Color.Transparent
        Me.ctlTrace.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlTrace.Location = New System.Drawing.Point(0, 0)
        Me.ctlTrace.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlTrace.Name = "ctlTrace"
        Me.ctlTrace.Size = New System.Drawing.Size(212, 230)
        Me.ctlTrace.TabIndex = 1
        Me.ctlTrace.Visible = False
        '
        'ctlFilledArea
        '
        Me.ctlFilledArea.BackColor = System.Drawing.Color.Transparent
        Me.ctlFilledArea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlFilledArea.Location = New System.Drawing.Point(0, 0)
        Me.ctlFilledArea.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlFilledArea.Name = "ctlFilledArea"
        Me.ctlFilledArea.Size = New System.Drawing.Size(212, 230)
        Me.ctlFilledArea.TabIndex = 2
        Me.ctlFilledArea.Visible = False
        '
        'ctlInstance
        '
        Me.ctlInstance.BackColor = System.Drawing.Color.Transparent
        Me.ctlInstance.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlInstance.Location = New System.Drawing.Point(0, 0)
        Me.ctlInstance.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlInstance.Name = "ctlInstance"
        Me.ctlInstance.Size = New System.Drawing.Size(212, 230)
        Me.ctlInstance.TabIndex = 3
        Me.ctlInstance.Visible = False
        '
        'ctlComponent
        '
        Me.ctlComponent.BackColor = System.Drawing.Color.Transparent
        Me.ctlComponent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlComponent.Location = New System.Drawing.Point(0, 0)
        Me.ctlComponent.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlComponent.Name = "ctlComponent"
        Me.ctlComponent.Size = New System.Drawing.Size(212, 230)
        Me.ctlComponent.TabIndex = 4
        Me.ctlComponent.Visible = False
        '
        'ctlHole
        '
        Me.ctlHole.BackColor = System.Drawing.Color.Transparent
        Me.ctlHole.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlHole.Location = New System.Drawing.Point(0, 0)
        Me.ctlHole.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlHole.Name = "ctlHole"
        Me.ctlHole.Size = New System.Drawing.Size(212, 230)
        Me.ctlHole.TabIndex = 5
        Me.ctlHole.Visible = False
        '
        'ctlOutline
        '
        Me.ctlOutline.BackColor = System.Drawing.Color.Transparent
        Me.ctlOutline.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlOutline.Location = New System.Drawing.Point(0, 0)
        Me.ctlOutline.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlOutline.Name = "ctlOutline"
        Me.ctlOutline.Size = New System.Drawing.Size(212, 230)
        Me.ctlOutline.TabIndex = 6
        Me.ctlOutline.Visible = False
        '
        'ctlFileInfo
        '
        Me.ctlFileInfo.BackColor = System.Drawing.Color.Transparent
        Me.ctlFileInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlFileInfo.Location = New System.Drawing.Point(0, 0)
        Me.ctlFileInfo.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlFileInfo.Name = "ctlFileInfo"
        Me.ctlFileInfo.Size = New System.Drawing.Size(212, 230)
        Me.ctlFileInfo.TabIndex = 7
        Me.ctlFileInfo.Visible = False
        '
        'ctlText
        '
        Me.ctlText.BackColor = System.Drawing.Color.Transparent
        Me.ctlText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlText.Location = New System.Drawing.Point(0, 0)
        Me.ctlText.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlText.Name = "ctlText"
        Me.ctlText.Size = New System.Drawing.Size(212, 230)
        Me.ctlText.TabIndex = 8
        Me.ctlText.Visible = False
        '
        'ctlBoard
        '
        Me.ctlBoard.BackColor = System.Drawing.Color.Transparent
        Me.ctlBoard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlBoard.Location = New System.Drawing.Point(0, 0)
        Me.ctlBoard.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlBoard.Name = "ctlBoard"
        Me.ctlBoard.Size = New System.Drawing.Size(212, 230)
        Me.ctlBoard.TabIndex = 10
        Me.ctlBoard.Visible = False
        '
        'ctlRevision
        '
        Me.ctlRevision.BackColor = System.Drawing.Color.Transparent
        Me.ctlRevision.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlRevision.Location = New System.Drawing.Point(0, 0)
        Me.ctlRevision.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlRevision.Name = "ctlRevision"
        Me.ctlRevision.Size = New System.Drawing.Size(212, 230)
        Me.ctlRevision.TabIndex = 11
        Me.ctlRevision.Visible = False
        '
        'ctlLayer
        '
        Me.ctlLayer.BackColor = System.Drawing.Color.Transparent
        Me.ctlLayer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlLayer.Location = New System.Drawing.Point(0, 0)
        Me.ctlLayer.Name = "ctlLayer"
        Me.ctlLayer.Size = New System.Drawing.Size(212, 230)
        Me.ctlLayer.TabIndex = 12
        Me.ctlLayer.Visible = False
        '
        'DockContainerItemProperties
        '
        Me.DockContainerItemProperties.Control = Me.PropertiesDockContainer
        Me.DockContainerItemProperties.DefaultFloatingSize = New System.Drawing.Size(300, 300)
        Me.DockContainerItemProperties.Name = "DockContainerItemProperties"
        Me.DockContainerItemProperties.Text = "Properties"
        '
        'barFilters
        '
        Me.barFilters.AccessibleDescription = "DotNetBar Bar (barFilters)"
        Me.barFilters.AccessibleName = "DotNetBar Bar"
        Me.barFilters.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me.barFilters.AutoCreateCaptionMenu = False
        Me.barFilters.AutoSyncBarCaption = True
        Me.barFilters.CanHide = True
        Me.barFilters.CloseSingleTab = True
        Me.barFilters.Controls.Add(Me.FiltersDockContainer)
        Me.barFilters.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.barFilters.GrabHandleStyle = DevComponents.DotNetBar.eGrabHandleStyle.Caption
        Me.barFilters.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.DockContainerItemFilters})
        Me.barFilters.LayoutType = DevComponents.DotNetBar.eLayoutType.DockContainer
        Me.barFilters.Location = New System.Drawing.Point(224, 0)
        Me.barFilters.Name = "barFilters"
        Me.barFilters.Size = New System.Drawing.Size(219, 364)
        Me.barFilters.Stretch = True
        Me.barFilters.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.barFilters.TabIndex = 1
        Me.barFilters.TabStop = False
        Me.barFilters.Text = "Filters"
        Me.barFilters.Visible = False
        '
        'FiltersDockContainer
        '
        Me.FiltersDockContainer.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.FiltersDockContainer.Controls.Add(Me.ctlViaFilter)
        Me.FiltersDockContainer.Controls.Add(Me.ctlTextFilter)
        Me.FiltersDockContainer.Controls.Add(Me.ctlFilledAreaFilter)
        Me.FiltersDockContainer.Controls.Add(Me.ctlPadFilter)
        Me.FiltersDockContainer.Controls.Add(Me.ctlTraceFilter)
        Me.FiltersDockContainer.Controls.Add(Me.ctlNonPlatedFilter)
        Me.FiltersDockContainer.Controls.Add(Me.ctlOutlineFilter)
        Me.FiltersDockContainer.Controls.Add(Me.ctlPlatedFilter)
        Me.FiltersDockContainer.Controls.Add(Me.ctlAdvComponentFilter)
        Me.FiltersDockContainer.DisabledBackColor = System.Drawing.Color.Empty
        Me.FiltersDockContainer.Location = New System.Drawing.Point(3, 23)
        Me.FiltersDockContainer.Name = "FiltersDockContainer"
        Me.FiltersDockContainer.Size = New System.Drawing.Size(213, 338)
        '
        '
        '
        Me.FiltersDockContainer.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.FiltersDockContainer.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.FiltersDockContainer.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.FiltersDockContainer.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.FiltersDockContainer.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.FiltersDockContainer.Style.GradientAngle = 90
        Me.FiltersDockContainer.TabIndex = 0
        Me.FiltersDockContainer.Visible = False
        '
        'ctlViaFilter
        '
        Me.ctlViaFilter.BackColor = System.Drawing.Color.Transparent
        Me.ctlViaFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlViaFilter.Location = New System.Drawing.Point(0, 0)
        Me.ctlViaFilter.MinimumSize = New System.Drawing.Size(100, 100)
        Me.ctlViaFilter.Name = "ctlViaFilter"
        Me.ctlViaFilter.Size = New System.Drawing.Size(213, 338)
        Me.ctlViaFilter.TabIndex = 8
        '
        'ctlTextFilter
        '
        Me.ctlTextFilter.BackColor = System.Drawing.Color.Transparent
        Me.ctlTextFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlTextFilter.Location = New System.Drawing.Point(0, 0)
        Me.ctlTextFilter.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlTextFilter.MinimumSize = New System.Drawing.Size(100, 100)
        Me.ctlTextFilter.Name = "ctlTextFilter"
        Me.ctlTextFilter.Size = New System.Drawing.Size(213, 338)
        Me.ctlTextFilter.TabIndex = 7
        '
        'ctlFilledAreaFilter
        '
        Me.ctlFilledAreaFilter.BackColor = System.Drawing.Color.Transparent
        Me.ctlFilledAreaFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlFilledAreaFilter.Location = New System.Drawing.Point(0, 0)
        Me.ctlFilledAreaFilter.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlFilledAreaFilter.MinimumSize = New System.Drawing.Size(100, 100)
        Me.ctlFilledAreaFilter.Name = "ctlFilledAreaFilter"
        Me.ctlFilledAreaFilter.Size = New System.Drawing.Size(213, 338)
        Me.ctlFilledAreaFilter.TabIndex = 6
        '
        'ctlPadFilter
        '
        Me.ctlPadFilter.BackColor = System.Drawing.Color.Transparent
        Me.ctlPadFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlPadFilter.Location = New System.Drawing.Point(0, 0)
        Me.ctlPadFilter.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlPadFilter.MinimumSize = New System.Drawing.Size(100, 100)
        Me.ctlPadFilter.Name = "ctlPadFilter"
        Me.ctlPadFilter.Size = New System.Drawing.Size(213, 338)
        Me.ctlPadFilter.TabIndex = 5
        '
        'ctlTraceFilter
        '
        Me.ctlTraceFilter.BackColor = System.Drawing.Color.Transparent
        Me.ctlTraceFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlTraceFilter.Location = New System.Drawing.Point(0, 0)
        Me.ctlTraceFilter.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlTraceFilter.MinimumSize = New System.Drawing.Size(100, 100)
        Me.ctlTraceFilter.Name = "ctlTraceFilter"
        Me.ctlTraceFilter.Size = New System.Drawing.Size(213, 338)
        Me.ctlTraceFilter.TabIndex = 4
        '
        'ctlNonPlatedFilter
        '
        Me.ctlNonPlatedFilter.BackColor = System.Drawing.Color.Transparent
        Me.ctlNonPlatedFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlNonPlatedFilter.Location = New System.Drawing.Point(0, 0)
        Me.ctlNonPlatedFilter.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlNonPlatedFilter.MinimumSize = New System.Drawing.Size(100, 100)
        Me.ctlNonPlatedFilter.Name = "ctlNonPlatedFilter"
        Me.ctlNonPlatedFilter.Size = New System.Drawing.Size(213, 338)
        Me.ctlNonPlatedFilter.TabIndex = 3
        '
        'ctlOutlineFilter
        '
        Me.ctlOutlineFilter.BackColor = System.Drawing.Color.Transparent
        Me.ctlOutlineFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlOutlineFilter.Location = New System.Drawing.Point(0, 0)
        Me.ctlOutlineFilter.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlOutlineFilter.MinimumSize = New System.Drawing.Size(100, 100)
        Me.ctlOutlineFilter.Name = "ctlOutlineFilter"
        Me.ctlOutlineFilter.Size = New System.Drawing.Size(213, 338)
        Me.ctlOutlineFilter.TabIndex = 2
        '
        'ctlPlatedFilter
        '
        Me.ctlPlatedFilter.BackColor = System.Drawing.Color.Transparent
        Me.ctlPlatedFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlPlatedFilter.Location = New System.Drawing.Point(0, 0)
        Me.ctlPlatedFilter.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlPlatedFilter.MinimumSize = New System.Drawing.Size(100, 100)
        Me.ctlPlatedFilter.Name = "ctlPlatedFilter"
        Me.ctlPlatedFilter.Size = New System.Drawing.Size(213, 338)
        Me.ctlPlatedFilter.TabIndex = 1
        '
        'ctlAdvComponentFilter
        '
        Me.ctlAdvComponentFilter.BackColor = System.Drawing.Color.Transparent
        Me.ctlAdvComponentFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlAdvComponentFilter.Location = New System.Drawing.Point(0, 0)
        Me.ctlAdvComponentFilter.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlAdvComponentFilter.MinimumSize = New System.Drawing.Size(100, 100)
        Me.ctlAdvComponentFilter.Name = "ctlAdvComponentFilter"
        Me.ctlAdvComponentFilter.Size = New System.Drawing.Size(213, 338)
        Me.ctlAdvComponentFilter.TabIndex = 0
        '
        'DockContainerItemFilters
        '
        Me.DockContainerItemFilters.Control = Me.FiltersDockContainer
        Me.DockContainerItemFilters.DefaultFloatingSize = New System.Drawing.Size(300, 300)
        Me.DockContainerItemFilters.Name = "DockContainerItemFilters"
        Me.DockContainerItemFilters.Text = "Filters"
        '
        'DockSite8
        '
        Me.DockSite8.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite8.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DockSite8.Location = New System.Drawing.Point(5, 534)
        Me.DockSite8.Name = "DockSite8"
        Me.DockSite8.Size = New System.Drawing.Size(1241, 0)
        Me.DockSite8.TabIndex = 11
        Me.DockSite8.TabStop = False
        '
        'DockSite5
        '
        Me.DockSite5.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite5.Dock = System.Windows.Forms.DockStyle.Left
        Me.DockSite5.Location = New System.Drawing.Point(5, 150)
        Me.DockSite5.Name = "DockSite5"
        Me.DockSite5.Size = New System.Drawing.Size(0, 384)
        Me.DockSite5.TabIndex = 8
        Me.DockSite5.TabStop = False
        '
        'DockSite6
        '
        Me.DockSite6.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite6.Dock = System.Windows.Forms.DockStyle.Right
        Me.DockSite6.Location = New System.Drawing.Point(1246, 150)
        Me.DockSite6.Name = "DockSite6"
        Me.DockSite6.Size = New System.Drawing.Size(0, 384)
        Me.DockSite6.TabIndex = 9
        Me.DockSite6.TabStop = False
        '
        'DockSite7
        '
        Me.DockSite7.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite7.Dock = System.Windows.Forms.DockStyle.Top
        Me.DockSite7.Location = New System.Drawing.Point(5, 150)
        Me.DockSite7.Name = "DockSite7"
        Me.DockSite7.Size = New System.Drawing.Size(1241, 0)
        Me.DockSite7.TabIndex = 10
        Me.DockSite7.TabStop = False
        '
        'DockSite3
        '
        Me.DockSite3.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite3.Dock = System.Windows.Forms.DockStyle.Top
        Me.DockSite3.DocumentDockContainer = New DevComponents.DotNetBar.DocumentDockContainer()
        Me.DockSite3.Location = New System.Drawing.Point(5, 150)
        Me.DockSite3.Name = "DockSite3"
        Me.DockSite3.Size = New System.Drawing.Size(1241, 0)
        Me.DockSite3.TabIndex = 6
        Me.DockSite3.TabStop = False
        '
        'barStatus
        '
        Me.barStatus.AccessibleDescription = "DotNetBar Bar (barStatus)"
        Me.barStatus.AccessibleName = "DotNetBar Bar"
        Me.barStatus.AccessibleRole = System.Windows.Forms.AccessibleRole.StatusBar
        Me.barStatus.AntiAlias = True
        Me.barStatus.BarType = DevComponents.DotNetBar.eBarType.StatusBar
        Me.barStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.barStatus.GrabHandleStyle = DevComponents.DotNetBar.eGrabHandleStyle.ResizeHandle
        Me.barStatus.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.lblFeedback, Me.lblStatus, Me.ProgressBar, Me.lblCount})
        Me.barStatus.ItemSpacing = 2
        Me.barStatus.Location = New System.Drawing.Point(5, 514)
        Me.barStatus.Name = "barStatus"
        Me.barStatus.Size = New System.Drawing.Size(1241, 20)
        Me.barStatus.Stretch = True
        Me.barStatus.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.barStatus.TabIndex = 13
        Me.barStatus.TabStop = False
        '
        'lblFeedback
        '
        Me.lblFeedback.Name = "lblFeedback"
        '
        'lblStatus
        '
        Me.lblStatus.Name = "lblStatus"
        '
        'ProgressBar
        '
        Me.ProgressBar.BackStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ProgressBar.ChunkGradientAngle = 0.0!
        Me.ProgressBar.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.RecentlyUsed = False
        Me.ProgressBar.Stretch = True
        Me.ProgressBar.Visible = False
        Me.ProgressBar.Width = 500
        '
        'lblCount
        '
        Me.lblCount.Name = "lblCount"
        Me.lblCount.Text = "0/0"
        Me.lblCount.TextAlignment = System.Drawing.StringAlignment.Center
        Me.lblCount.Visible = False
        '
        'DotNetBarManager1
        '
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.F1)
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlC)
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlA)
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlV)
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlX)
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlZ)
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlY)
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.Del)
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.Ins)
        Me.DotNetBarManager1.BottomDockSite = Me.DockSite4
        Me.DotNetBarManager1.EnableFullSizeDock = False
        Me.DotNetBarManager1.LeftDockSite = Me.DockSite1
        Me.DotNetBarManager1.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.DotNetBarManager1.ParentForm = Me
        Me.DotNetBarManager1.RightDockSite = Me.DockSite2
        Me.DotNetBarManager1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.DotNetBarManager1.ToolbarBottomDockSite = Me.DockSite8
        Me.DotNetBarManager1.ToolbarLeftDockSite = Me.DockSite5
        Me.DotNetBarManager1.ToolbarRightDockSite = Me.DockSite6
        Me.DotNetBarManager1.ToolbarTopDockSite = Me.DockSite7
        Me.DotNetBarManager1.TopDockSite = Me.DockSite3
        '
        'ComboItem2
        '
        Me.ComboItem2.Text = "Layer1"
        '
        'ComboItem3
        '
        Me.ComboItem3.Text = "Layer2"
        '
        'ComboItem1
        '
        Me.ComboItem1.Image = CType(resources.GetObject("ComboItem1.Image"), System.Drawing.Image)
        Me.ComboItem1.Text = "Layers..."
        '
        'btnSelKeepouts
        '
        Me.btnSelKeepouts.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnSelKeepouts.Image = CType(resources.GetObject("btnSelKeepouts.Image"), System.Drawing.Image)
        Me.btnSelKeepouts.Name = "btnSelKeepouts"
        Me.SuperTooltip1.SetSuperTooltip(Me.btnSelKeepouts, New DevComponents.DotNetBar.SuperTooltipInfo("Filter Traces", "Press F1 for more help.", "Filter traces out of the ECAD data by their width.", CType(resources.GetObject("btnSelKeepouts.SuperTooltip"), System.Drawing.Image), CType(resources.GetObject("btnSelKeepouts.SuperTooltip1"), System.Drawing.Image), DevComponents.DotNetBar.eTooltipColor.Yellow))
        Me.btnSelKeepouts.Tag = "324"
        Me.btnSelKeepouts.Text = "Outlines"
        '
        'frmCWMain
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.ProgressDockContainer
        Me.ClientSize = New System.Drawing.Size(1251, 536)
        Me.Controls.Add(Me.DockSite4)
        Me.Controls.Add(Me.DockSite2)
        Me.Controls.Add(Me.barStatus)
        Me.Controls.Add(Me.DockSite1)
        Me.Controls.Add(Me.DockSite3)
        Me.Controls.Add(Me.DockSite5)
        Me.Controls.Add(Me.DockSite6)
        Me.Controls.Add(Me.DockSite7)
        Me.Controls.Add(Me.DockSite8)
        Me.Controls.Add(Me.RibbonMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.EnableGlass = False
        Me.IsMdiContainer = True
        Me.KeyPreview = True
        Me.Name = "frmCWMain"
        Me.Text = "CircuitWorks"
        Me.RibbonMain.ResumeLayout(False)
        Me.RibbonMain.PerformLayout()
        Me.RibbonPanel2.ResumeLayout(False)
        Me.RibbonPanel1.ResumeLayout(False)
        Me.RibbonPanel3.ResumeLayout(False)
        Me.DockSite4.ResumeLayout(False)
        CType(Me.barCompare, System.ComponentModel.ISupportInitialize).EndInit()
        Me.barCompare.ResumeLayout(False)
        Me.panelCompare.ResumeLayout(False)
        Me.mnuCompare.ResumeLayout(False)
        CType(Me.barProgress, System.ComponentModel.ISupportInitialize).EndInit()
        Me.barProgress.ResumeLayout(False)
        Me.ProgressDockContainer.ResumeLayout(False)
        CType(Me.tvProgress, System.ComponentModel.ISupportInitialize).EndInit()
        Me.mnuProgress.ResumeLayout(False)
        Me.DockSite2.ResumeLayout(False)
        CType(Me.barProperties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.barProperties.ResumeLayout(False)
        Me.PropertiesDockContainer.ResumeLayout(False)
        Me.SplitContainerProperties.Panel1.ResumeLayout(False)
        Me.SplitContainerProperties.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerProperties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerProperties.ResumeLayout(False)
        CType(Me.barFilters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.barFilters.ResumeLayout(False)
        Me.FiltersDockContainer.ResumeLayout(False)
        CType(Me.barStatus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
