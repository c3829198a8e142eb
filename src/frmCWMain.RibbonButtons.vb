' Handles the ribbon commands of the main MDI form: opening, saving and printing boards, zooming
' and panning the preview, showing or hiding each kind of board item and each layer, editing and
' moving filter rules, comparing two open boards, building to and from the CAD model, help topics
' and window layout. Most handlers only forward to the active child form in objChildForm or to the
' board data in objRevisions, so they share that state instead of holding their own. The display
' toggles all work the same way: the click handler flips the button's Checked state first, then
' passes the new state to a private Show helper that forwards it to the child form. Layer
' visibility is kept in step between objLayersCheckBoxes and objRevisions.objECAD.Layers. HelpID
' is set while a tooltip is open and is reset when it closes, and the Help button reads it.
Imports System.IO 'Text file support including IO Stream objects

Imports cwPropertiesCtl.clsProperty
Imports DevComponents.DotNetBar
Imports cwLanguage.clsLanguage
Imports cwUDTDEF.clsUDTDEF
Imports cwUDTDEF.clsRules
Imports cwUDTDEF.clsRule
Imports cwUDTDEF.clsRuleItem
Imports cwUDTDEF.clsRevision
Imports cwUDTDEF.clsECADRevisions
Imports cwUDTDEF.clsBaseComponent.ComponentType
Imports cwUDTDEF.clsBaseComponent
Imports cwUDTDEF.clsECAD
Imports cwUDTDEF.clsNote
Imports cwUDTDEF.clsCWCompare
Imports cwEDMDUDT.clsEDMD
Imports cwDatabase.clsDB
Imports cwLibrary.clsLibComponent
Imports cwLibrary.clsLibrary
Imports cwPropertiesCtl.clsProperty.GetTypes
Imports cwFilterCtl.clsFilter.States
Imports swCADFunc.clsSWFunc
Imports cwCommonFunctions
Imports cwOptions.clsOptions
Imports cwOPTDEF.clsOptions.enumBuildModels
Imports cwOPTDEF.clsOptions
Imports cwEnvironment
Imports cwUDTIDF4.clsIDF4

Partial Public Class frmCWMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

#Region "Control Events"
    ''' <summary>
    ''' The button's Tag is the key for objMRU.GetPath. If the file opens, its path is added to the
    ''' list again; if it fails to open, the path is removed. RefreshMRU runs on every branch so the
    ''' menu always matches the list after a click.
    ''' </summary>
    Private Sub btnMRU3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMRU3.Click
        Dim sPath As String = objMRU.GetPath(btnMRU3.Tag)
        If sPath = "" Then
            'Can happen if file was deleted after being added to the MRU list.
            objMRU.RemoveItem(sPath)
            RefreshMRU()
        Else
            If OpenECADFile(sPath) Then
                objMRU.AddItem(sPath)
            Else
                objMRU.RemoveItem(sPath)
            End If
            RefreshMRU()
        End If
    End Sub

    ''' <summary>
    ''' Same logic as the third MRU slot, for the fourth slot. Keep the two in step when either one
    ''' changes.
    ''' </summary>
    Private Sub btnMRU4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMRU4.Click
        Dim sPath As String = objMRU.GetPath(btnMRU4.Tag)
        If sPath = "" Then
            'Can happen if file was deleted after being added to the MRU list.
            objMRU.RemoveItem(sPath)
            RefreshMRU()
        Else
            If OpenECADFile(sPath) Then
                objMRU.AddItem(sPath)
            Else
                objMRU.RemoveItem(sPath)
            End If
            RefreshMRU()
        End If
    End Sub

    Private Sub btnOpenMain_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpenMain.Click
        ' Unlike the MRU handlers, this passes an empty path and ignores the result, so the MRU
        ' list is not touched here.
        OpenECADFile("")
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveMain.Click, btnSave.Click
        ' Save and Save As ask the same yes/no question when IsFileContainsCustomNames reports
        ' true. Answering No leaves the handler before anything is written.
        If IsFileContainsCustomNames() Then
            If MessageBoxEx.Show(langStr(2306), Appname, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
        End If
        ' False selects a plain save, while Save As passes True. The caption is set again from
        ' objRevisions.ECADFilePath whether or not the save succeeded.
        Dim saved As Boolean = objChildForm.SaveECADFile(False)
        objChildForm.FormCaption = Path.GetFileName(objRevisions.ECADFilePath)
        ' Only a plain save that succeeded clears the dirty flag here.
        If saved Then objChildForm.ResetDirtyFlag()
    End Sub

    Private Sub btnSaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveAs.Click
        If IsFileContainsCustomNames() Then
            If MessageBoxEx.Show(langStr(2306), Appname, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
        End If
        ' Save As ignores the save result, so the dirty flag is not cleared by this handler.
        objChildForm.SaveECADFile(True)
        objChildForm.FormCaption = Path.GetFileName(objRevisions.ECADFilePath)
    End Sub

    Private Sub btnPageSetup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPageSetup.Click
        ' This reaches ctlPreview directly, so a child form must be open.
        objChildForm.ctlPreview.ShowPageSetup()
    End Sub

    Private Sub btnPrintSub_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrintSub.Click
        ' Same code as btnPrint_Click. A False result from PrintImage is shown only as a warning;
        ' nothing is retried.
        If Not objChildForm.ctlPreview.PrintImage() Then
            ShowMessage(langStr(192), MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End If
    End Sub

    Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        If Not objChildForm.ctlPreview.PrintImage() Then
            ShowMessage(langStr(192), MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End If
    End Sub

    Private Sub btnPrintPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrintPreview.Click
        ' A separate message string is used here so a failed preview can be told apart from a
        ' failed print.
        If Not objChildForm.ctlPreview.ShowPrintPreview() Then
            ShowMessage(langStr(193), MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End If
    End Sub

    Private Sub btnExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    Private Sub btnZoomExtents_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnZoomExtents.Click
        ' The zoom and pan handlers do nothing when no board window is open.
        If objChildForm IsNot Nothing Then objChildForm.ctlPreview.ZoomExtents()
    End Sub
    Private Sub btnZoomWindow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnZoomWindow.Click
        ' Passes True when the button is unchecked at click time, i.e. the inverse of its current
        ' Checked state.
        If objChildForm IsNot Nothing Then objChildForm.ctlPreview.ZoomWindow(btnZoomWindow.Checked = False)
    End Sub

    Private Sub btnZoom_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnZoom.Click
        ' Uses the same inverted Checked rule as the zoom-window button.
        If objChildForm IsNot Nothing Then objChildForm.ctlPreview.ZoomView(btnZoom.Checked = False)
    End Sub
    Private Sub btnPan_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPan.Click
        ' Pan follows the same inverted Checked rule as the two zoom modes.
        If objChildForm IsNot Nothing Then objChildForm.ctlPreview.PanView(btnPan.Checked = False)
    End Sub

    Private Sub btnBottomView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBottomView.Click
        ShowBottomView(True)
    End Sub

    Private Sub btnTopView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTopView.Click
        ShowTopView(True)
    End Sub

    Private Sub btnShowComponents_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShowComponents.Click
        ' Flipping Checked before the call makes the button state the one source of truth for what
        ' the child form is told to show.
        btnShowComponents.Checked = Not btnShowComponents.Checked
        ShowComponents(btnShowComponents.Checked)
    End Sub

    ''' <summary>
    ''' RefreshPreview defaults to True. Callers that change several display flags at once can pass
    ''' False to skip a redraw for each one.
    ''' </summary>
    Private Sub ShowComponents(ByVal Show As Boolean, Optional ByVal RefreshPreview As Boolean = True)
        If objChildForm IsNot Nothing Then objChildForm.ShowComponents(Show, RefreshPreview)
    End Sub

    Private Sub btnShowNonPlatedHoles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShowNonPlatedHoles.Click
        btnShowNonPlatedHoles.Checked = Not btnShowNonPlatedHoles.Checked
        ShowNonPlatedHoles(btnShowNonPlatedHoles.Checked)
    End Sub

    Private Sub ShowNonPlatedHoles(ByVal Show As Boolean, Optional ByVal RefreshPreview As Boolean = True)
        ' Like every Show helper here, this is a no-op when no child form is open, but the button
        ' state has already been flipped.
        If objChildForm IsNot Nothing Then objChildForm.ShowNonPlatedHoles(Show, RefreshPreview)
    End Sub

    Private Sub btnShowPlatedHoles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShowPlatedHoles.Click
        btnShowPlatedHoles.Checked = Not btnShowPlatedHoles.Checked
        ShowPlatedHoles(btnShowPlatedHoles.Checked)
    End Sub

    Private Sub ShowPlatedHoles(ByVal Show As Boolean, Optional ByVal RefreshPreview As Boolean = True)
        If objChildForm IsNot Nothing Then objChildForm.ShowPlatedHoles(Show, RefreshPreview)
    End Sub

    Private Sub btnShowTraces_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShowTraces.Click
        btnShowTraces.Checked = Not btnShowTraces.Checked
        ShowTraces(btnShowTraces.Checked)
    End Sub

    Private Sub ShowTraces(ByVal Show As Boolean, Optional ByVal RefreshPreview As Boolean = True)
        If objChildForm IsNot Nothing Then objChildForm.ShowTraces(Show, RefreshPreview)
    End Sub

    Private Sub btnShowPads_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShowPads.Click
        btnShowPads.Checked = Not btnShowPads.Checked
        ShowPads(btnShowPads.Checked)
    End Sub

    Private Sub ShowPads(ByVal Show As Boolean, Optional ByVal RefreshPreview As Boolean = True)
        If objChildForm IsNot Nothing Then objChildForm.ShowPads(Show, RefreshPreview)
    End Sub

    Private Sub btnShowVias_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShowVias.Click
        btnShowVias.Checked = Not btnShowVias.Checked
        ShowVias(btnShowVias.Checked)
    End Sub

    Private Sub ShowVias(ByVal Show As Boolean, Optional ByVal RefreshPreview As Boolean = True)
        If objChildForm IsNot Nothing Then objChildForm.ShowVias(Show, RefreshPreview)
    End Sub

    Private Sub btnShowFilledAreas_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShowFilledAreas.Click
        btnShowFilledAreas.Checked = Not btnShowFilledAreas.Checked
        ShowFilledAreas(btnShowFilledAreas.Checked)
    End Sub

    Private Sub ShowFilledAreas(ByVal Show As Boolean, Optional ByVal RefreshPreview As Boolean = True)
        If objChildForm IsNot Nothing Then objChildForm.ShowFilledAreas(Show, RefreshPreview)
    End Sub

    Private Sub btnShowNotes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShowNotes.Click
        btnShowNotes.Checked = Not btnShowNotes.Checked
        ShowNotes(btnShowNotes.Checked)
    End Sub

    Private Sub ShowNotes(ByVal Show As Boolean, Optional ByVal RefreshPreview As Boolean = True)
        ' The notes toggle is forwarded to the child form's ShowAnnotations.
        If objChildForm IsNot Nothing Then objChildForm.ShowAnnotations(Show, RefreshPreview)
    End Sub

    Private Sub btnShowOrigins_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShowOrigins.Click
        btnShowOrigins.Checked = Not btnShowOrigins.Checked
        ShowOrigins(btnShowOrigins.Checked)
    End Sub

    Private Sub ShowOrigins(ByVal Show As Boolean, Optional ByVal RefreshPreview As Boolean = True)
        If objChildForm IsNot Nothing Then objChildForm.ShowOrigins(Show, RefreshPreview)
    End Sub

    Private Sub btnShowRefDes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShowRefDes.Click
        btnShowRefDes.Checked = Not btnShowRefDes.Checked
        ShowRefDes(btnShowRefDes.Checked)
    End Sub

    Private Sub ShowRefDes(ByVal Show As Boolean, Optional ByVal RefreshPreview As Boolean = True)
        If objChildForm IsNot Nothing Then objChildForm.ShowRefDes(Show, RefreshPreview)
    End Sub

    Private Sub btnShowFiltered_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShowFiltered.Click
        btnShowFiltered.Checked = Not btnShowFiltered.Checked
        ShowFilteredItems(btnShowFiltered.Checked)
    End Sub

    Private Sub ShowFilteredItems(ByVal Show As Boolean, Optional ByVal RefreshPreview As Boolean = True)
        ' The filtered-items toggle maps to the child form's ShowFiltered.
        If objChildForm IsNot Nothing Then objChildForm.ShowFiltered(Show, RefreshPreview)
    End Sub

    Private Sub btnShowKeepouts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShowKeepouts.Click
        btnShowKeepouts.Checked = Not btnShowKeepouts.Checked
        ShowKeepouts(btnShowKeepouts.Checked)
    End Sub

    Private Sub ShowKeepouts(ByVal Show As Boolean, Optional ByVal RefreshPreview As Boolean = True)
        ' The keepouts toggle is forwarded to the child form's ShowOutlines.
        If objChildForm IsNot Nothing Then objChildForm.ShowOutlines(Show, RefreshPreview)
    End Sub

    Private Sub btnRedraw_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRedraw.Click
        ' The layer toggle also calls RefreshChildForms, but this call passes False as the second
        ' argument and an empty code instead of "LY".
        RefreshChildForms(True, False, "", False, True)
    End Sub

    ''' <summary>
    ''' Checkbox 0 is the All Layers box, and checkbox i stands for Layers(i - 1). Example: with
    ''' four boxes (All plus three layers), three visible layers give nVisible = 3 = Count - 1, so
    ''' All is checked; two visible layers leave it unchecked.
    ''' </summary>
    Private Sub btnShowLayers_PopupOpen(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.PopupOpenEventArgs) Handles btnShowLayers.PopupOpen
        'Check or uncheck the layer checkboxes:
        Dim nVisible As Integer
        ' nVisible starts at zero because VB initialises Integers, so it counts only the visible
        ' layers found in this pass.
        Dim i As Integer
        If objLayersCheckBoxes IsNot Nothing Then
            ' If the collection holds only the All box, the loop does not run and 0 = Count - 1,
            ' so All ends up checked.
            For i = 1 To objLayersCheckBoxes.Count - 1
                objLayersCheckBoxes(i).Checked = objRevisions.objECAD.Layers(i - 1).visible
                If objRevisions.objECAD.Layers(i - 1).visible Then nVisible = nVisible + 1
            Next
            If nVisible = objLayersCheckBoxes.Count - 1 Then
                objLayersCheckBoxes(0).Checked = True
            Else
                objLayersCheckBoxes(0).Checked = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' No Handles clause wires this handler, and sender is used late-bound. Its Tag must hold the
    ''' checkbox index: 0 for All Layers, otherwise the layer number plus one.
    ''' </summary>
    Private Sub objLayerCheckBoxes_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Windows.Forms.Cursor.Current = Cursors.WaitCursor

        'Show or hide one or all layers:
        Dim CurrentLayerIndex As Integer = sender.tag

        ' Choosing All copies the clicked box's Checked state to every layer box and to every
        ' layer's visible flag.
        If CurrentLayerIndex = 0 Then
            'All layers: Show or hide all layers:
            If objLayersCheckBoxes IsNot Nothing Then
                For i = 1 To objLayersCheckBoxes.Count - 1
                    objLayersCheckBoxes(i).Checked = sender.Checked
                    objRevisions.objECAD.Layers(i - 1).visible = sender.Checked
                Next
            End If
        Else
            'Individual layer: Show or hide the layer:
            objRevisions.objECAD.Layers(CurrentLayerIndex - 1).visible = sender.Checked
            ' Unchecking one layer always clears All. Checking one sets All provisionally, then
            ' clears it at the first unchecked box. For example, if layers 1 and 3 are checked but
            ' 2 is not, All ends unchecked. This relies on the clicked box already showing its new
            ' state.
            If sender.Checked = False Then
                objLayersCheckBoxes(0).Checked = False
            Else
                'Check all other layers before checking All Layers:
                objLayersCheckBoxes(0).Checked = True
                For i = 1 To objLayersCheckBoxes.Count - 1
                    If objLayersCheckBoxes(i).Checked = False Then
                        objLayersCheckBoxes(0).Checked = False
                        Exit For
                    End If
                Next
            End If
        End If

        'Refresh the preview:
        RefreshChildForms(True, True, "LY", False, True)
        ' The wait cursor is restored only after the preview refresh has finished.
        Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Each of these buttons opens ShowFilters on the current board for one component type. The
    ''' button-to-type mapping exists only in these handlers, e.g. btnVias passes WIRE and
    ''' btnOutlines passes clsCPTTypeBoardOutline.
    ''' </summary>
    Private Sub btnComponents_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnComponents.Click
        ShowFilters(objRevisions.objECAD, COMP_CMOS_CHIP)
    End Sub

    Private Sub btnNonPlated_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNonPlated.Click
        ShowFilters(objRevisions.objECAD, NON_PLATED_HOLE)
    End Sub

    Private Sub btnPlated_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPlated.Click
        ShowFilters(objRevisions.objECAD, PLATED_HOLE)
    End Sub

    Private Sub btnTraces_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTraces.Click
        ShowFilters(objRevisions.objECAD, cwUDTDEF.clsBaseComponent.ComponentType.COPPER_TRACE)
    End Sub

    Private Sub btnPads_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPads.Click
        ShowFilters(objRevisions.objECAD, cwUDTDEF.clsBaseComponent.ComponentType.CWPAD)
    End Sub

    Private Sub btnFilledAreas_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFilledAreas.Click
        ShowFilters(objRevisions.objECAD, FilledArea)
    End Sub

    Private Sub btnVias_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnVias.Click
        ShowFilters(objRevisions.objECAD, cwUDTDEF.clsBaseComponent.ComponentType.WIRE)
    End Sub

    Private Sub btnOutlines_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOutlines.Click
        ShowFilters(objRevisions.objECAD, clsCPTTypeBoardOutline)
    End Sub

    Private Sub btnNotes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNotes.Click
        ShowFilters(objRevisions.objECAD, Annotation)
    End Sub

    Private Sub btnOptions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOptions.Click
        ShowOptions()
    End Sub

    Private Sub btnImportFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnImportFilters.Click
        Dim blnOK As Boolean
        Dim blnCanceled As Boolean
        Dim sFilterPath As String = ""
        ' blnOK and blnCanceled are filled in by the call. A canceled dialog is silent; any other
        ' failure shows warning 194.
        Dim objRules As clsRules = OpenFilterRulesFile(sFilterPath, blnOK, blnCanceled)
        If blnOK And Not blnCanceled Then
            ' The rules go to the child form first, are then loaded into the board, and only then
            ' does the display refresh, so the displayed data reflects the imported rules.
            objChildForm.SetobjRules(objRules)
            LoadFilterData(objRevisions.objECAD, objRules)
            objChildForm.DisplayData(False)
        Else
            If blnCanceled = False Then
                ShowMessage(langStr(194, ShortAppname), MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            End If
        End If
    End Sub

    Private Sub btnExportFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExportFilters.Click
        ' Exports the rules held by the active child form, not the board data.
        Dim objRules As clsRules = objChildForm.GetobjRules()
        SaveFilterRulesFile(objRules)
    End Sub

    Private Sub btnCompare_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCompare.Click
        'Note: At this time, only comparing the latest revision of two boards in 2 windows is supported.
        If nWindows <> 2 Then Exit Sub

        Dim sErrMsg As String = ""
        Cursor.Current = Cursors.WaitCursor

        Dim objRevision1 As clsRevision
        Dim objRevision2 As clsRevision

        ' The first two MDI children are cast to frmCWChild. For each one, the latest revision,
        ' source application version and board name are collected.
        Dim objChild1 As frmCWChild = CType(MdiChildren(0), frmCWChild)
        objRevision1 = objChild1.GetLatestRevision()
        Dim sSourceAppVersion1 As String = objChild1.GetSourceAppVersion()
        Dim sBoardName1 As String = objChild1.GetBoardName()

        Dim objChild2 As frmCWChild = CType(MdiChildren(1), frmCWChild)
        objRevision2 = objChild2.GetLatestRevision()
        Dim sSourceAppVersion2 As String = objChild2.GetSourceAppVersion()
        Dim sBoardName2 As String = objChild2.GetBoardName()
        ' The IgnoreFilteredCpts option decides whether filtered components take part. The
        ' remaining literal flags are fixed for this ribbon compare. sErrMsg is filled in when the
        ' compare fails.
        Dim blnOK As Boolean = objCompare.Compare(objRevision1, sSourceAppVersion1, _
                                                  objRevision2, sSourceAppVersion2, _
                                                  sBoardName1, sBoardName2, True, cwOPTDEF.clsOptions.Instance.IgnoreFilteredCpts, True, sErrMsg, False, False, False)
        ' The cursor is restored before either the results or the error message is shown.
        Cursor.Current = Cursors.Default
        If blnOK Then
            DisplayCompareResults(objCompare)
        Else
            DisplayCompareError(sErrMsg)
        End If
    End Sub

    Private Sub btnProperties_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnProperties.Click
        RibbonMain.Refresh()
        ' A selection entry is added only when nothing is selected, so the properties view always
        ' has at least one item to show.
        If objRevisions.nSelectedItems = 0 Then
            objRevisions.AddSelectedItem(0, "ID", 0, 0, 0) 'Passing the revision ID as the reference ID since ECAD components do not have iDs and there is no possible conflict in this situation.
        End If
        ShowProperties(True)
    End Sub

    Private Sub btnLibrary_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLibrary.Click
        ShowLibrary(False)
    End Sub

    Private Sub btnToCAD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnToCAD.Click
        Dim blnOK As Boolean
        Dim blnUseDefaultCADModelPath As Boolean = True
        ' For a Prostep source, a stored native MCAD path is kept only if the file still exists
        ' and the user answers Yes. In every other case the path is cleared to "" before Build, so
        ' the default model path is used.
        If IsSourceProstep(objRevisions.SourceFormat) Then
            If objRevisions.MCADNativeFilePath <> "" Then
                If File.Exists(objRevisions.MCADNativeFilePath) Then
                    If MessageBoxEx.Show(langStr(1421, objRevisions.MCADNativeFilePath), _
                                         Appname, _
                                         MessageBoxButtons.YesNo, _
                                         MessageBoxIcon.Question, _
                                         MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                        blnUseDefaultCADModelPath = False
                    End If
                End If
            End If
            If blnUseDefaultCADModelPath = True Then
                objRevisions.MCADNativeFilePath = ""
            End If
            ' Build receives the stored path or "", and the view zooms to isometric only on
            ' success.
            blnOK = Build(False, objRevisions.MCADNativeFilePath)
            If blnOK = True Then
                'Zoom to isometric view if the build was successful:
                objCADInterface.ZoomIsometric()
            End If
        Else 'Standard build:
            ' A non-Prostep source always builds with an empty model path.
            blnOK = Build(False, "")
            If blnOK = True Then
                'Zoom to isometric view if the build was successful:
                objCADInterface.ZoomIsometric()
            End If
        End If
        'Automatically synchronize the CAD model to EDMD if an ECAD revision is created (even if there are no differences):
        If blnOK = True And cwOPTDEF.clsOptions.Instance.UseEDMD = True Then
            If objRevisions IsNot Nothing Then
                ' The index nRevisions - 1 is the latest revision, so at least one revision must
                ' exist. The sync runs only when that revision's EDMD change file name lacks
                ' "MCAD_".
                If objRevisions.Revisions(objRevisions.nRevisions - 1).EDMDChangeFile.Contains("MCAD_") = False Then
                    ' True marks this as the automatic sync after a build, while the Sync button
                    ' passes False.
                    SyncToECAD(True)
                End If
            End If
        End If
    End Sub

    Private Sub btnFromCAD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFromCAD.Click
        ' The two False arguments are fixed for this ribbon entry.
        objCADInterface.ShowExportWizard(False, False)
    End Sub

    Private Sub btnToBuildModelAsPart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnToBMPart.Click
        'copy the .emn and .emp files to temp names and try to create a part from it in Build Model As Part mode in CircuitWorks:
        Dim iResult As Integer = 0
        Try
            ' Temp names are built from the board name. For example, with board Main and an .emn
            ' file, ChangeExtension(..., "") gives "Main_temp$." and the names become
            ' Main_temp$.emn and Main_temp$.emp. The .brd, .bdf and .idb files pair with .pro,
            ' .ldf and .ldl.
            Dim sPath As String = Path.GetDirectoryName(objRevisions.ECADFilePath)
            Dim sTemp As String = objRevisions.BoardName & "_temp$"
            Dim sProject As String = objRevisions.BoardName & "_temp$"
            sProject = Path.ChangeExtension(sProject, "")
            sTemp = Path.ChangeExtension(sTemp, "")
            Dim Extension As String = Path.GetExtension(objRevisions.ECADFilePath).ToLower()
            Select Case Extension
                Case ".emn"
                    sProject = sTemp + "emp"
                    sTemp = sTemp + "emn"
                Case ".brd"
                    sProject = sTemp + "pro"
                    sTemp = sTemp + "brd"
                Case ".bdf"
                    sProject = sTemp + "ldf"
                    sTemp = sTemp + "bdf"
                Case ".idb"
                    sProject = sTemp + "ldl"
                    sTemp = sTemp + "idb"
            End Select
            sTemp = sPath + "\\" + sTemp
            sProject = sPath + "\\" + sProject
            If Not IsNothing(objChildForm) Then
                ' The board is saved to the temp files through the child form, and the part is
                ' built only if that step reports True.
                iResult = objChildForm.SaveECADFileForCWlite(sTemp, sProject, objRevisions.SourceFormat)
            End If

            If iResult = True Then
                iResult = objCADInterface.BuildModelAsPart(sTemp)
            End If
            ' The temp files are deleted whether or not the part build succeeded.
            System.IO.File.Delete(sTemp)
            System.IO.File.Delete(sProject)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        ' HelpID holds the topic set by the tooltip handlers below.
        ShowHelpTopics(False, HelpID)
    End Sub

    Private Sub SuperTooltip1_BeforeTooltipDisplay(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperTooltipEventArgs) Handles SuperTooltip1.BeforeTooltipDisplay
        ' A tooltip source with no Tag leaves HelpID unchanged. An empty Tag falls back to topic
        ' 50, and any other Tag is converted with CInt.
        If e.Source.tag IsNot Nothing Then
            Dim sTag As String = e.Source.tag.ToString
            If sTag = "" Then sTag = "50"
            HelpID = CInt(sTag)
        End If
    End Sub

    Private Sub SuperTooltip1_TooltipClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles SuperTooltip1.TooltipClosed
        ' HelpID therefore names a specific control's topic only while that control's tooltip is
        ' open.
        HelpID = 50 'CircuitWorks Landing page
    End Sub

    Private Sub btnHorizontal_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHorizontal.Click
        ' Tiles all open board windows horizontally.
        Me.LayoutMdi(MdiLayout.TileHorizontal)
    End Sub

    Private Sub btnVertical_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnVertical.Click
        ' Tiles all open board windows vertically.
        Me.LayoutMdi(MdiLayout.TileVertical)
    End Sub

    Private Sub btnArrange_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnArrange.Click
        ' Cascades all open board windows.
        Me.LayoutMdi(MdiLayout.Cascade)
    End Sub

    Private Sub btnSync_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSync.Click
        ' False marks this as a sync started by the user, unlike the automatic sync after a build.
        SyncToECAD(False)
    End Sub

#End Region

End Class
