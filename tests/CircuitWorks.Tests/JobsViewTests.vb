Imports System.IO
Imports CircuitWorks
Imports cwUDTDEF
Imports cwDatabase
Imports DevComponents.DotNetBar

' Jobs C (preview and windows), D (filters), E (properties) and F (tree actions) run from the main
' window as a user runs them. F1, F2 and E4 write the component library: a store of the test's own.
<Collection("Library store")>
Public Class JobsViewTests
    Implements IDisposable

    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "cwview-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(folder)
        Assert.True(clsLibrary.Instance.SetupCWLibrary(folder, True))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
    End Sub

#Region "Helpers"
    Private Shared Function OpenIDF(ByVal frm As frmCWMain) As frmCWChild
        Assert.True(frm.OpenECADFile(CopyOfData("IDF/small.emn", "IDF/small.emp")))
        Return DirectCast(frm.MdiChildren.Last(), frmCWChild)
    End Function

    ' Board B1 (40 x 30 mm, layers TOP and BOTTOM): R0805 with R1 at (10, 10) and R2 at (25, 10), a
    ' test-point keep-out TP1. With a change it is an EDMD board whose revision 1 moves R2 to (30, 10).
    Private Function OpenB1(ByVal frm As frmCWMain, Optional ByVal withChange As Boolean = False) As frmCWChild
        Dim revs As New clsECADRevisions With {.BoardName = "B1",
            .SourceFormat = If(withChange, clsECADRevisions.eSourceFormat.EDMD120, clsECADRevisions.eSourceFormat.UDT)}
        revs.AddRevision()
        Dim b = revs.objECAD.NewBoard("B1")
        b.Height = 1.6
        Rect(b.Shape.AddExtrusion(, 1.6), 0, 0, 40, 30)
        Dim c = NewR0805(b)
        c.NewInstance("R1").Xpos = 10 : c.Instances(0).Ypos = 10
        c.NewInstance("R2").Xpos = 25 : c.Instances(1).Ypos = 10
        Rect(b.NewKeepout("PK", "TP1").Shape.AddExtrusion(, 1), 2, 20, 6, 24)
        revs.objECAD.AddLayer("TOP", clsLayer.layerType.cwTopLayer, 0.035)
        revs.objECAD.AddLayer("BOTTOM", clsLayer.layerType.cwBottomLayer, 0.035)
        If withChange Then
            Dim rev = revs.AddRevision()
            rev.EDMDChangeFile = "c1.idx"
            Dim i = NewR0805(rev.objECAD.NewBoard("B1")).NewInstance("R2")
            i.Xpos = 30 : i.Ypos = 10 : i.Changed = clsInstance.InstanceChanged.Changed : i.dLocation.Xpos = 5
        End If
        Dim file = Path.Combine(folder, Guid.NewGuid().ToString("N") & ".cwx")
        Assert.True(New clsSerializer().SerializeAsXML(file, revs))
        Assert.True(frm.OpenECADFile(file))
        Return DirectCast(frm.MdiChildren.Last(), frmCWChild)
    End Function

    Private Shared Function NewR0805(ByVal b As clsBoard) As clsComponent
        Dim c = b.NewComponent("R0805", "RES-10K")
        c.Height = 0.6
        Rect(c.Shape.AddExtrusion(, 0.6), -1, -0.6, 1, 0.6)
        Return c
    End Function

    ' Runs a job in a new main window holding the IDF board (or what open opens), then closes the
    ' window as the user does, answering No when it offers to save the edited board.
    Private Shared Sub Run(ByVal job As Action(Of frmCWMain, frmCWChild), Optional ByVal open As Func(Of frmCWMain, frmCWChild) = Nothing)
        Dim frm = NewMain()
        Try
            job(frm, If(open Is Nothing, OpenIDF(frm), open(frm)))
        Finally
            Answer(Press("No"))
            CloseMain(frm)
        End Try
    End Sub

    Private Shared Function Btn(ByVal frm As frmCWMain, ByVal name As String) As ButtonItem
        Return DirectCast(Member(frm, name), ButtonItem)
    End Function

    Private Shared Function Pane(ByVal frm As frmCWMain, ByVal name As String) As Bar
        Return DirectCast(Member(frm, name), Bar)
    End Function

    Private Shared Function Status(ByVal frm As frmCWMain) As String
        Return DirectCast(Member(frm, "lblFeedback"), LabelItem).Text
    End Function

    Private Shared Function Tree(ByVal ctl As Control) As TreeView
        Return ctl.Controls.OfType(Of TreeView)().Single()
    End Function

    ' The node with this caption in a board window's tree control.
    Private Shared Function Node(ByVal ctl As Control, ByVal text As String) As TreeNode
        Dim open As New Stack(Of TreeNode)(Tree(ctl).Nodes.Cast(Of TreeNode)())
        Do While open.Count > 0
            Dim n = open.Pop()
            If n.Text = text Then Return n
            For Each c As TreeNode In n.Nodes : open.Push(c) : Next
        Loop
        Return Nothing
    End Function

    ' Selects a node of a board window's tree (lower = the revision tree) as a click does.
    Private Shared Sub Pick(ByVal child As frmCWChild, ByVal text As String, Optional ByVal lower As Boolean = False)
        Dim ctl = If(lower, child.ctlUDTTree2, child.ctlUDTTree)
        Tree(ctl).SelectedNode = Node(ctl, text)
        Assert.Equal(text, Tree(ctl).SelectedNode.Text)
        Application.DoEvents()
    End Sub

    ' A command of the tree's context menu (one the menu offers).
    Private Shared Sub Command(ByVal child As frmCWChild, ByVal text As String, Optional ByVal lower As Boolean = False)
        Dim item = Tree(If(lower, child.ctlUDTTree2, child.ctlUDTTree)).ContextMenuStrip.Items.Cast(Of ToolStripItem).Single(Function(m) m.Text = text)
        Assert.True(item.Available, text)
        item.PerformClick()
        Application.DoEvents()
    End Sub

    ' A right-click on a node of the board tree: the mouse moves onto it and the context menu opens.
    Private Shared Sub RightClick(ByVal child As frmCWChild, ByVal text As String)
        Dim tv = Tree(child.ctlUDTTree), n = Node(child.ctlUDTTree, text)
        n.EnsureVisible()
        Dim p As New Point(n.Bounds.X + 5, n.Bounds.Y + n.Bounds.Height \ 2)
        Cursor.Position = tv.PointToScreen(p)
        tv.ContextMenuStrip.Show(tv, p)
        Application.DoEvents()
    End Sub

    ' An editor or button of a panel by its name.
    Private Shared Function Part(ByVal panel As Control, ByVal name As String) As Control
        Return AllControls(panel).First(Function(c) c.Name = name)
    End Function

    Private Shared Sub Invoke(ByVal target As Object, ByVal method As String, ParamArray args() As Object)
        target.GetType().GetMethod(method, AnyMember).Invoke(target, args)
    End Sub

    ' The preview as drawn (a hash of its screen image).
    Private Shared Function Shot(ByVal child As frmCWChild) As String
        Using ms As New MemoryStream, md5 = Security.Cryptography.MD5.Create()
            DirectCast(Member(child.ctlPreview, "mScreen"), Bitmap).Save(ms, Imaging.ImageFormat.Bmp)
            Return Convert.ToBase64String(md5.ComputeHash(ms.ToArray()))
        End Using
    End Function

    Private Shared Function View(ByVal child As frmCWChild, ByVal field As String) As Object
        Return Member(Member(child.ctlPreview, "mView"), field)
    End Function

    ' A click in the preview at board point (x, y) mm.
    Private Shared Sub ClickPreview(ByVal child As frmCWChild, ByVal x As Double, ByVal y As Double)
        Dim p = CType(Member(child.ctlPreview, "mView").P(x, y), PointF)
        Invoke(child.ctlPreview, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, CInt(p.X), CInt(p.Y), 0))
        Invoke(child.ctlPreview, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, CInt(p.X), CInt(p.Y), 0))
        Application.DoEvents()
    End Sub

    ' Adds a rule "first field = value" in a filter panel.
    Private Shared Sub AddRule(ByVal panel As Control, ByVal value As String)
        Part(panel, "Value").Text = value
        DirectCast(Part(panel, "Add"), Button).PerformClick()
        Application.DoEvents()
    End Sub
#End Region

#Region "C: preview and windows"
    ' S1: the ribbon is set up when the window shows; the view commands' own checks (no window) hold.
    <Fact>
    Public Sub WithNoBoardTheDocumentCommandsAreOffAndTheViewCommandsDoNothing()
        Run(Sub(frm, none)
                For Each b In {"btnSave", "btnSaveAs", "btnCompare", "btnComponents", "btnImportFilters", "btnToCAD", "btnShowLayers", "btnZoomExtents"}
                    Assert.False(Btn(frm, b).Enabled, b)
                Next
                For Each b In {"btnZoomExtents", "btnZoomWindow", "btnZoom", "btnPan", "btnRedraw", "btnSelComps", "btnShowComponents"}
                    ClickItem(frm, b)
                Next
                Invoke(Btn(frm, "btnShowLayers"), "RaisePopupOpen")   ' the layer list does not exist yet
            End Sub, Function(frm) Nothing)
    End Sub

    ' C1-C4: the mode buttons follow the preview's mode; zoom extents frames the board again.
    <Fact>
    Public Sub ZoomAndPanModesAreCheckedAsThePreviewReportsThemAndZoomExtentsRefits()
        Run(Sub(frm, child)
                Dim scale = CDbl(View(child, "S"))
                Dim modes = Function() {Btn(frm, "btnPan").Checked, Btn(frm, "btnZoomWindow").Checked, Btn(frm, "btnZoom").Checked}
                ClickItem(frm, "btnZoomWindow")
                Assert.Equal({False, True, False}, modes())
                ClickItem(frm, "btnZoom")
                Assert.Equal({False, False, True}, modes())
                ClickItem(frm, "btnPan")
                Assert.Equal({True, False, False}, modes())
                ClickItem(frm, "btnPan")
                Assert.Equal({False, False, False}, modes())
                Member(child.ctlPreview, "mView").S = scale * 4
                ClickItem(frm, "btnZoomExtents")
                Assert.Equal(scale, CDbl(View(child, "S")), 6)
            End Sub)
    End Sub

    ' C5
    <Fact>
    Public Sub BottomViewMirrorsThePreviewAndTopViewTurnsItBack()
        Run(Sub(frm, child)
                Dim state = Function() {Btn(frm, "btnTopView").Checked, Btn(frm, "btnBottomView").Checked, child.ShowingTop, CBool(View(child, "Top"))}
                ClickItem(frm, "btnBottomView")
                Assert.Equal({False, True, False, False}, state())
                ClickItem(frm, "btnTopView")
                Assert.Equal({True, False, True, True}, state())
            End Sub)
    End Sub

    ' C6: each toggle hides its layer of the preview; the keep-outs button drives the outlines.
    <Fact>
    Public Sub ShowTogglesHideAndShowTheirEntities()
        Run(Sub(frm, child)
                Dim drawn = Shot(child)
                Assert.True(Btn(frm, "btnShowComponents").Checked)
                ClickItem(frm, "btnShowComponents")
                Assert.False(Btn(frm, "btnShowComponents").Checked Or child.ShowingComponents)
                Assert.NotEqual(drawn, Shot(child))
                ClickItem(frm, "btnShowKeepouts")
                Assert.False(child.ShowingOutlines)
                ClickItem(frm, "btnShowComponents")
                ClickItem(frm, "btnShowKeepouts")
                Assert.Equal(drawn, Shot(child))
            End Sub)
    End Sub

    ' C7: the popup shows each layer's state; a box hides its layer, All shows every layer.
    <Fact>
    Public Sub LayerBoxesHideALayerAndAllShowsEveryLayer()
        Run(Sub(frm, child)
                Dim layers = child.GetobjRevisions.objECAD.Layers
                Assert.True(Btn(frm, "btnShowLayers").Enabled)
                Dim boxes = DirectCast(Member(frm, "objLayersCheckBoxes"), CheckBoxItem())
                Assert.Equal({" All", " TOP", " BOTTOM"}, boxes.Select(Function(b) b.Text))
                Invoke(Btn(frm, "btnShowLayers"), "RaisePopupOpen")
                Assert.True(boxes.All(Function(b) b.Checked))
                Invoke(boxes(1), "PerformClick")
                Assert.False(layers(0).visible Or Node(child.ctlUDTTree, "TOP (0.035 mm)").Checked)
                Invoke(Btn(frm, "btnShowLayers"), "RaisePopupOpen")
                Assert.Equal({False, False, True}, boxes.Select(Function(b) b.Checked))
                Invoke(boxes(0), "PerformClick")
                Assert.True(layers(0).visible And layers(1).visible And boxes(1).Checked)
            End Sub, Function(frm) OpenB1(frm))
    End Sub

    ' C8: Redraw draws the board data as it is now.
    <Fact>
    Public Sub RedrawShowsTheDataAsItIsNow()
        Run(Sub(frm, child)
                Dim drawn = Shot(child)
                child.GetobjRevisions.objECAD.Boards(0).Components(0).Instances(0).Xpos += 20
                Assert.Equal(drawn, Shot(child))
                ClickItem(frm, "btnRedraw")
                Assert.NotEqual(drawn, Shot(child))
            End Sub)
    End Sub

    ' C9: a pick-filter button takes its entity out of what a click in the preview may select.
    <Fact>
    Public Sub PickFilterButtonsSetWhatThePreviewMaySelect()
        Run(Sub(frm, child)
                ClickItem(frm, "btnSelComps")
                Assert.False(child.SelectionFilter.HasFlag(cwPreviewCtl.clsPreview.enSelectionFilter.Components))
                ClickPreview(child, 10, 10)
                Assert.Equal(0, child.GetobjRevisions.nSelectedItems)
            End Sub, Function(frm) OpenB1(frm))
    End Sub

    ' C10: tiling needs two windows.
    <Fact>
    Public Sub TileAndCascadeLayOutTheBoardWindows()
        Run(Sub(frm, a)
                Assert.False(Btn(frm, "btnHorizontal").Enabled)
                Dim b = OpenB1(frm)
                Assert.True(Btn(frm, "btnHorizontal").Enabled And Btn(frm, "btnVertical").Enabled And Btn(frm, "btnArrange").Enabled)
                ClickItem(frm, "btnHorizontal")
                Assert.True(a.Left = b.Left And a.Top <> b.Top)
                ClickItem(frm, "btnVertical")
                Assert.True(a.Top = b.Top And a.Left <> b.Left)
                ClickItem(frm, "btnArrange")
                Assert.True(a.Top <> b.Top And a.Left <> b.Left)
            End Sub)
    End Sub

    ' C11 and S8: switching boards brings each board's ribbon, filter data and pick filter back.
    <Fact>
    Public Sub SwitchingBoardsRestoresEachBoardsRibbonFiltersAndPickFilter()
        Run(Sub(frm, a)
                Dim b = OpenB1(frm)
                Dim state = Function() Tuple.Create(Btn(frm, "btnShowLayers").Enabled, Btn(frm, "btnSelKeepouts").Checked, Part(frm.ctlAdvComponentFilter, "Summary").Text)
                Assert.True(Btn(frm, "btnSelKeepouts").Checked)
                ClickItem(frm, "btnSelKeepouts")
                Assert.False(b.SelectionFilter.HasFlag(cwPreviewCtl.clsPreview.enSelectionFilter.Keepouts))
                TitleClick(a)
                Assert.Contains("small.emn", frm.Text)
                Assert.Same(a.GetobjRevisions, Member(frm, "objRevisions"))
                Assert.Equal(Tuple.Create(False, True, "0 of 2 components filtered out"), state())
                TitleClick(b)
                Assert.Equal(Tuple.Create(True, False, "0 of 1 components filtered out"), state())
            End Sub)
    End Sub

    ' A press on a board window's title bar as Mono's window manager gets it, with the focus on the
    ' ribbon as after a ribbon command: the window losing its turn then hears no Deactivate, and Mono
    ' raises no Activated when it comes back (C11 under Mono).
    Private Shared Sub TitleClick(ByVal child As Form)
        DirectCast(Member(child.MdiParent, "RibbonMain"), Control).Focus()
        Dim p = child.PointToScreen(New Point(60, -8))
        For Each m In {&HA1, &HA2}
            GetType(Form).GetMethod("WndProc", AnyMember).Invoke(child, {Message.Create(child.Handle, m, New IntPtr(2), New IntPtr(p.Y << 16 Or p.X))})
        Next
        Application.DoEvents()
    End Sub

    ' C12: a tree pick highlights in the preview and shows its properties; a preview pick marks the tree.
    <Fact>
    Public Sub PickingInTheTreeOrThePreviewHighlightsAndShowsProperties()
        Run(Sub(frm, child)
                ClickItem(frm, "btnProperties")
                Pick(child, "R2")
                Assert.Equal("R2", child.ctlPreview.SelectedInstances.Single().Key.RefDes)
                Assert.True(frm.ctlInstance.Visible)
                Assert.Equal("R2", Part(frm.ctlInstance, "Reference").Text)
                ClickPreview(child, 10, 10)
                Assert.Equal("R1", Tree(child.ctlUDTTree).SelectedNode.Text)
                Assert.Equal("R1", Part(frm.ctlInstance, "Reference").Text)
            End Sub, Function(frm) OpenB1(frm))
    End Sub

    ' C13, and the revision tree's status line tells the change of the revision picked (S16).
    <Fact>
    Public Sub AnimateShowsTheChangeOfTheRevisionPicked()
        Run(Sub(frm, child)
                Pick(child, "R2 - moved", True)
                Assert.Equal(cwLanguage.clsLanguage.langStr(1395), Status(frm))
                Command(child, "Animate Change", True)
                Assert.Equal(3, child.ctlPreview.DisplayedRevision)
                Assert.True(child.ctlPreview.IsAnimating)
                child.ctlPreview.lAnimating = 0     ' a window does not close while it animates
            End Sub, Function(frm) OpenB1(frm, True))
    End Sub
#End Region

#Region "D: filters"
    ' D1: a rule in a panel filters the board; the tree and the status bar follow.
    <Fact>
    Public Sub ComponentFilterPanelRuleFiltersTheBoard()
        Run(Sub(frm, child)
                ClickItem(frm, "btnComponents")
                Assert.True(Pane(frm, "barFilters").Visible And frm.ctlAdvComponentFilter.Visible)
                Assert.Equal(cwLanguage.clsLanguage.langStr(177), Pane(frm, "barFilters").Text)
                AddRule(frm.ctlAdvComponentFilter, "R0805")
                Assert.True(child.GetobjRevisions.objECAD.Boards(0).Components(0).IsFilteredOut)
                Assert.NotNull(Node(child.ctlUDTTree, "Components (2, 1 off)"))
                Assert.Equal("1 of 2 components filtered out", Status(frm))
                ClickItem(frm, "btnOutlines")
                AddRule(frm.ctlOutlineFilter, "OO")
                Assert.Equal("1 of 7 outlines filtered out", Status(frm))
            End Sub)
    End Sub

    ' D2, and a cancelled file dialog is no error (no message takes the second answer).
    <Fact>
    Public Sub ImportedFilterFileIsAppliedAndShown()
        Dim file = RulesFile("R0805")
        Run(Sub(frm, child)
                Answer(Press("Cancel"), Press("OK"))
                ClickItem(frm, "btnImportFilters")
                Assert.Equal(1, PendingAnswers())
            End Sub)
        Run(Sub(frm, child)
                Dim rules = child.GetobjRules
                Answer(ChooseFile(file), Press("Cancel"))      ' Cancel in the preview: the board keeps its rules
                ClickItem(frm, "btnImportFilters")
                Assert.Same(rules, child.GetobjRules)
                Answer(ChooseFile(file), Press("Apply"))
                ClickItem(frm, "btnImportFilters")
                Assert.Equal(0, PendingAnswers())
                Assert.True(child.GetobjRevisions.objECAD.Boards(0).Components(0).IsFilteredOut)
                Assert.Equal(1, child.GetobjRules.nRules)
                Assert.NotNull(Node(child.ctlUDTTree, "Components (2, 1 off)"))
            End Sub)
    End Sub

    ' D3
    <Fact>
    Public Sub ExportWritesTheBoardsRulesToAFilterFile()
        Dim file = Path.Combine(folder, "out.cwf")
        Run(Sub(frm, child)
                ClickItem(frm, "btnComponents")
                AddRule(frm.ctlAdvComponentFilter, "SOIC8")
                Answer(ChooseFile(file), Press("OK"))
                ClickItem(frm, "btnExportFilters")
                Assert.Equal(0, PendingAnswers())
            End Sub)
        Dim ok As Boolean, rules = New clsRulesSerializer().LoadRules(file, ok)
        Assert.True(ok)
        Assert.Equal("SOIC8", rules.Rules(0).Items(0).Value)
    End Sub

    ' D4
    <Fact>
    Public Sub TheDefaultFilterFileIsAppliedToABoardOnOpen()
        Dim opts = cwOPTDEF.clsLocalOptions.Instance, was = (opts.ApplyFilters, opts.FiltersFile)
        Try
            opts.ApplyFilters = True : opts.FiltersFile = RulesFile("SOIC8")
            Run(Sub(frm, child)
                    Assert.True(child.GetobjRevisions.objECAD.Boards(0).Components(1).IsFilteredOut)
                    Assert.Equal(1, child.GetobjRules.nRules)
                End Sub)
        Finally
            opts.ApplyFilters = was.Item1 : opts.FiltersFile = was.Item2
        End Try
    End Sub

    ' A filter file with the component rule "Name = name".
    Private Function RulesFile(ByVal name As String) As String
        Dim file = Path.Combine(folder, name & ".cwf"), rules As New clsRules, rule As New clsRule With {.RuleGeometry = 1}
        rule.AddItem("Name", clsRuleItem.enmOperator.Equals, name)
        rules.AddRule(rule)
        Assert.True(New clsRulesSerializer().SaveRules(file, rules))
        Return file
    End Function
#End Region

#Region "E: properties"
    ' E1: with nothing picked the file is shown; a pick shows its own panel.
    <Fact>
    Public Sub PropertiesShowTheFileThenThePickedItem()
        Run(Sub(frm, child)
                ClickItem(frm, "btnProperties")
                Assert.True(Pane(frm, "barProperties").Visible And frm.ctlFileInfo.Visible)
                Pick(child, "SOIC8 (PN-U1)")
                Assert.True(frm.ctlComponent.Visible And Not frm.ctlFileInfo.Visible)
                Assert.Equal("SOIC8", Part(frm.ctlComponent, "Name").Text)
                Pick(child, "Hole 1")
                Assert.True(frm.ctlHole.Visible)
                Pick(child, "Components (2)")                  ' a branch: the panel shows the list's first row
                Assert.True(frm.ctlComponent.Visible And Not frm.ctlHole.Visible)
                Assert.Equal("R0805", Part(frm.ctlComponent, "Name").Text)
            End Sub)
    End Sub

    ' E2: an edit is saved when the pick moves on; a test-point keep-out is written as itself; a new board name is saved (A7).
    <Fact>
    Public Sub AnEditIsSavedIntoTheItemWhenThePickMovesOn()
        Run(Sub(frm, child)
                Dim b = child.GetobjRevisions.objECAD.Boards(0)
                Pick(child, "TP1")
                ClickItem(frm, "btnProperties")
                Assert.True(frm.ctlOutline.Visible)
                Part(frm.ctlOutline, "Height").Text = "2"
                Pick(child, "R1")
                Assert.Equal(2 * If(cwOPTDEF.clsOptions.Instance.DisplayUnits = 0, 1, 0.0254), b.TestPKeepOuts(0).Height, 6)
                Assert.Null(b.SilkKeepOuts)
            End Sub, Function(frm) OpenB1(frm))
        Run(Sub(frm, child)     ' a new board name from either panel reaches the saved file
                Dim emn = child.GetobjRevisions.ECADFilePath
                Pick(child, "small_board")
                ClickItem(frm, "btnProperties")
                DirectCast(Part(frm.ctlGroup, "Items"), ListBox).SelectedIndex = 0
                Part(frm.ctlBoard, "Name").Text = "board_panel"
                DirectCast(Part(frm.ctlBoard, "Apply"), Button).PerformClick()
                ClickItem(frm, "btnSave")
                Assert.Contains("board_panel MM", File.ReadAllText(emn))
                Pick(child, Tree(child.ctlUDTTree).Nodes(0).Text)
                Part(frm.ctlFileInfo, "Board name").Text = "file_panel"
                DirectCast(Part(frm.ctlFileInfo, "Apply"), Button).PerformClick()
                ClickItem(frm, "btnSave")
                Assert.Contains("file_panel MM", File.ReadAllText(emn))
            End Sub)
    End Sub

    ' E3: Close saves the panel and hides it; the preview lets go of the pick.
    <Fact>
    Public Sub ClosingThePanelHidesIt()
        Run(Sub(frm, child)
                Pick(child, "R1")
                Dim scale = CDbl(View(child, "S"))
                ClickItem(frm, "btnProperties")
                DirectCast(Part(frm.ctlInstance, "Close"), Button).PerformClick()
                Assert.False(Pane(frm, "barProperties").Visible)
                Assert.Equal(scale, CDbl(View(child, "S")), 6)  ' C1-C12: the preview is back at its size and scale
                Assert.Empty(child.ctlPreview.SelectedInstances)
            End Sub, Function(frm) OpenB1(frm))
    End Sub

    ' E4: OK on a component with a CAD model writes it into the library; without one it only closes.
    <Fact>
    Public Sub ComponentOKWritesTheLibraryOnlyForAModelledComponent()
        Dim inLibrary = Function() clsLibrary.Instance.IsComponentInLibrary(New clsComponent With {.Name = "SOIC8", .PartNumber = "PN-U1"}, False, True, False, False)
        Run(Sub(frm, child)
                Pick(child, "SOIC8 (PN-U1)")
                ClickItem(frm, "btnProperties")
                DirectCast(Part(frm.ctlComponent, "OK"), Button).PerformClick()
                Assert.False(Pane(frm, "barProperties").Visible Or inLibrary())
                ClickItem(frm, "btnProperties")
                DirectCast(Part(frm.ctlComponent, "Build status"), ComboBox).SelectedIndex = 2
                Part(frm.ctlComponent, "CAD file").Text = Path.Combine(folder, "soic8.sldprt")
                DirectCast(Part(frm.ctlComponent, "OK"), Button).PerformClick()
                Assert.True(inLibrary())
            End Sub)
    End Sub
#End Region

#Region "F: tree actions"
    ' F1, and a cancelled file dialog leaves the library as it was.
    <Fact>
    Public Sub AssociateLinksTheComponentToTheChosenModel()
        Dim opts = cwOPTDEF.clsOptions.Instance, was = opts.LastLibraryFolder
        Dim model = Path.Combine(folder, "u1.sldprt"), found As New clsComponent With {.Name = "SOIC8", .PartNumber = "PN-U1"}
        File.WriteAllText(model, "")
        Try
            Run(Sub(frm, child)
                    RightClick(child, "SOIC8 (PN-U1)")
                    Answer(Press("Cancel"))
                    Command(child, "Associate Model...")
                    Assert.False(clsLibrary.Instance.IsComponentInLibrary(found, False, True, False, False))
                    Answer(ChooseFile(model), Press("OK"))
                    Command(child, "Associate Model...")
                    Assert.Equal(0, PendingAnswers())
                End Sub)
            Assert.True(clsLibrary.Instance.IsComponentInLibrary(found, False, True, False, False))
            Assert.Equal(model, found.CADPath)
        Finally
            opts.LastLibraryFolder = was : opts.Save()
        End Try
    End Sub

    ' F2: a component with a library model is let go of (frmDelete, Yes), its model file deleted too; with
    ' DotWorks the dialog names the file alone.
    <Fact>
    Public Sub DisassociateRemovesTheLibraryEntry()
        Dim model = Path.Combine(folder, "r.sldprt"), opts = cwOPTDEF.clsOptions.Instance
        File.WriteAllText(model, "")
        clsLibrary.Instance.AddComponent(New clsComponent With {.Name = "R0805", .PartNumber = "RES 10K", .CADPath = model}, "")
        Run(Sub(frm, child)
                Dim c = child.GetobjRevisions.objECAD.Boards(0).Components(0)
                Assert.Equal(clsBaseComponent.enmBuildStatus.CAD, c.Buildstatus)
                Pick(child, "R0805 (RES 10K)")
                Answer(Sub(d)
                           DirectCast(Member(d, "chkDeleteParts"), CheckBox).Checked = True
                           Press("Yes")(d)
                       End Sub)
                opts.IsSwXDotWorks = True
                Try
                    Command(child, "Remove Association")
                Finally
                    opts.IsSwXDotWorks = False
                End Try
                Assert.Equal((clsBaseComponent.enmBuildStatus.Database, ""), (c.Buildstatus, c.CADPath))
            End Sub)
        Assert.False(clsLibrary.Instance.IsComponentInLibrary(New clsComponent With {.Name = "R0805", .PartNumber = "RES 10K"}, False, True, False, False))
        Assert.False(File.Exists(model))
    End Sub

    ' F4: a decision in the revision tree changes the board, redraws it (F6, major change) and sets the ribbon;
    ' an accepted change not built yet makes closing ask.
    <Fact>
    Public Sub AcceptUndoAndRejectAChange()
        Run(Sub(frm, child)
                Dim revs = child.GetobjRevisions, drawn = Shot(child)
                Dim r2 = Function() revs.objECAD.Boards(0).Components(0).Instances(1).Xpos
                Pick(child, "Revision 1 - c1.idx", True)
                Command(child, "Accept Change", True)
                Assert.Equal(30.0, r2())
                Assert.NotEqual(drawn, Shot(child))
                Assert.True(Btn(frm, "btnToCAD").Enabled)       ' the accepted change can be built
                Answer(Press("Cancel"))
                child.Close()
                Assert.Equal((0, 1), (PendingAnswers(), frm.MdiChildren.Length))
                Pick(child, "Revision 1 - c1.idx - accepted", True)
                Command(child, "Undo Decision", True)
                Assert.Equal(25.0, r2())
                Pick(child, "Revision 1 - c1.idx", True)
                Command(child, "Reject Change", True)
                Assert.Equal(clsRevision.RevisionStatus.Rejected, revs.Revisions(1).Status)
                Assert.Equal(25.0, r2())
            End Sub, Function(frm) OpenB1(frm, True))
    End Sub

    ' F5
    <Fact>
    Public Sub TheReportListsEachRevisionAndItsChanges()
        Dim rows As String() = Nothing
        Run(Sub(frm, child)
                Pick(child, "Revision 1 - c1.idx", True)
                Answer(Sub(d)
                           rows = DirectCast(d, frmEDMDReport).lvReport.Items.Cast(Of ListViewItem).Select(
                               Function(i) If(i.Text <> "", i.Text, i.SubItems(1).Text & " " & i.SubItems(2).Text)).ToArray()
                           d.Close()
                       End Sub)
                Command(child, "Show Report", True)
            End Sub, Function(frm) OpenB1(frm, True))
        Assert.Equal({"Revision 0", "Revision 1", "R2 " & cwLanguage.clsLanguage.langStr(1086)}, rows)
    End Sub

    ' F6: unchecking a branch in the tree filters it out and redraws the preview.
    <Fact>
    Public Sub ATreeEditRedrawsThePreview()
        Run(Sub(frm, child)
                Dim drawn = Shot(child)
                Node(child.ctlUDTTree, "Non-Plated Holes (1)").Checked = False
                Application.DoEvents()
                Assert.True(child.GetobjRevisions.objECAD.Boards(0).NonPlatedHoles(0).IsFilteredOut)
                Assert.NotEqual(drawn, Shot(child))
            End Sub)
    End Sub
#End Region

End Class
