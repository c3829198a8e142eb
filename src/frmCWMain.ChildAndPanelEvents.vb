' Connects the main MDI window to its child document windows and its docked panels. Events from
' the active child (objChildForm) and from the property and filter controls become redraws of that
' child's preview, refreshes of its tree, and updates to toolbars and the group view.
' objChildForm, objRevisions and nWindows are shared state: ActivateChildForm points the first two
' at whichever child gains focus, and the close handler keeps nWindows in step. Property controls
' redraw one layer and refresh one tree branch, and filter controls do the same without the group
' view. Options, help, window placement and recent-file buttons are handled here too.
#Region "Imports statements"
Imports System.IO
Imports System.Runtime.InteropServices
Imports cwUDTDEF
Imports cwLanguage
Imports cwOPTDEF
Imports cwEDMDUDT
Imports cwDatabase
Imports swCADFunc

Imports DevComponents.DotNetBar
#End Region
Partial Public Class frmCWMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

#Region " Private Methods "

    ''' <summary>
    ''' Switches the docked area from properties to filters and shows the one filter control that
    ''' matches BaseComponentType, with its help topic and localized title. Every filter is hidden
    ''' first, so at most one is visible afterwards. A type with no matching Case leaves all filters
    ''' hidden and the title empty, but filter data is still loaded. The rules come from
    ''' objChildForm, so the active child must be set before this is called.
    ''' </summary>
    Private Sub ShowFilters(ByRef objECAD As clsUDTDEF, ByVal BaseComponentType As clsBaseComponent.ComponentType)

        ' Show filters.

        barFilters.Text = ""

        ' Hide all filters.
        Me.ctlAdvComponentFilter.Visible = False
        Me.ctlPlatedFilter.Visible = False
        Me.ctlNonPlatedFilter.Visible = False
        Me.ctlOutlineFilter.Visible = False
        Me.ctlTraceFilter.Visible = False
        Me.ctlPadFilter.Visible = False
        Me.ctlFilledAreaFilter.Visible = False
        Me.ctlTextFilter.Visible = False
        Me.ctlViaFilter.Visible = False

        'hide the properties window
        If barProperties.Visible Then
            ' Properties and filters share the same docking area, so the properties bar is hidden
            ' before the filter bar is shown.
            barProperties.Visible = False
        End If

        'show the filter window
        If Not barFilters.Visible Then
            ' The filter container and its dock item are made visible only together with the bar;
            ' if the bar is already showing they are left as they are.
            barFilters.Visible = True
            FiltersDockContainer.Visible = True
            Me.DockContainerItemFilters.Visible = True
        End If

        With objChildForm
            Select Case BaseComponentType
                Case clsBaseComponent.ComponentType.PLATED_HOLE
                    Me.HelpID = 330
                    Me.ctlPlatedFilter.Visible = True
                    ' The bar and its dock tab always get the same language string, so the two
                    ' titles cannot drift apart.
                    barFilters.Text = clsLanguage.langStr(175)
                    Me.DockContainerItemFilters.Text = clsLanguage.langStr(175)

                Case clsBaseComponent.ComponentType.NON_PLATED_HOLE
                    Me.HelpID = 330
                    Me.ctlNonPlatedFilter.Visible = True
                    barFilters.Text = clsLanguage.langStr(176)
                    Me.DockContainerItemFilters.Text = clsLanguage.langStr(176)

                ' Both component kinds share the advanced component filter and the same help
                ' topic.
                Case clsBaseComponent.ComponentType.COMP_BOARD, clsBaseComponent.ComponentType.COMP_CMOS_CHIP
                    Me.HelpID = 350
                    Me.ctlAdvComponentFilter.Visible = True
                    barFilters.Text = clsLanguage.langStr(177)
                    Me.DockContainerItemFilters.Text = clsLanguage.langStr(177)

                ' Board outlines and connector components share the outline filter.
                Case clsBaseComponent.ComponentType.clsCPTTypeBoardOutline, clsBaseComponent.ComponentType.ConnectorComponent

                    Me.HelpID = 327
                    Me.ctlOutlineFilter.Visible = True
                    barFilters.Text = clsLanguage.langStr(178)
                    Me.DockContainerItemFilters.Text = clsLanguage.langStr(178)

                Case clsBaseComponent.ComponentType.COPPER_TRACE
                    Me.HelpID = 324
                    Me.ctlTraceFilter.Visible = True
                    barFilters.Text = clsLanguage.langStr(179)
                    Me.DockContainerItemFilters.Text = clsLanguage.langStr(179)

                Case clsBaseComponent.ComponentType.CWPAD
                    Me.HelpID = 325
                    Me.ctlPadFilter.Visible = True
                    barFilters.Text = clsLanguage.langStr(180)
                    Me.DockContainerItemFilters.Text = clsLanguage.langStr(180)

                Case clsBaseComponent.ComponentType.filledArea
                    Me.HelpID = 326
                    Me.ctlFilledAreaFilter.Visible = True
                    barFilters.Text = clsLanguage.langStr(181)
                    Me.DockContainerItemFilters.Text = clsLanguage.langStr(181)

                Case clsBaseComponent.ComponentType.Annotation
                    Me.HelpID = 328
                    Me.ctlTextFilter.Visible = True
                    barFilters.Text = clsLanguage.langStr(182)
                    Me.DockContainerItemFilters.Text = clsLanguage.langStr(182)

                ' WIRE entities use the via filter control, with their own title string.
                Case clsBaseComponent.ComponentType.WIRE
                    Me.HelpID = 321
                    Me.ctlViaFilter.Visible = True
                    barFilters.Text = clsLanguage.langStr(1554)
                    Me.DockContainerItemFilters.Text = clsLanguage.langStr(1554)
            End Select
            ' Every filter is reloaded here, not just the visible one, using the rules of the
            ' active child.
            LoadFilterData(objECAD, .GetobjRules)
        End With
    End Sub

    ''' <summary>
    ''' Pushes the same ECAD data and rules into all nine filter controls. ActivateChildForm also
    ''' calls this, so the filters follow whichever child window is in front. The plated and
    ''' non-plated filters take a third flag, True and False respectively.
    ''' </summary>
    Private Sub LoadFilterData(ByRef objECAD As clsUDTDEF, ByRef objRules As clsRules)

        ctlAdvComponentFilter.LoadData(objECAD, objRules)
        ctlPlatedFilter.LoadData(objECAD, objRules, True)
        ctlNonPlatedFilter.LoadData(objECAD, objRules, False)

        ctlTextFilter.LoadData(objECAD, objRules)
        ctlOutlineFilter.LoadData(objECAD, objRules)
        ctlTraceFilter.LoadData(objECAD, objRules)
        ctlFilledAreaFilter.LoadData(objECAD, objRules)
        ctlPadFilter.LoadData(objECAD, objRules)
        ctlViaFilter.LoadData(objECAD, objRules)
    End Sub

    ''' <summary>
    ''' Places the form at the saved location, or centres it when both saved coordinates are 0,
    ''' which is read as "no saved position". Example: on a 1920 by 1080 screen with a saved size of
    ''' 1000 by 600, Left = 960 - 500 = 460 and Top = 540 - 300 = 240. A form actually saved at the
    ''' top-left corner is therefore centred as well.
    ''' </summary>
    Private Sub GetFormPosition()

        If My.Settings.frmLocX = 0 And My.Settings.frmLocY = 0 Then
            Dim ScreenWidth As Double = My.Computer.Screen.Bounds.Width
            Dim ScreenHeight As Double = My.Computer.Screen.Bounds.Height

            Me.Left = CInt((ScreenWidth / 2) - (My.Settings.frmWidth / 2))
            Me.Top = CInt((ScreenHeight / 2) - (My.Settings.frmHeight / 2))
        Else
            Me.Left = My.Settings.frmLocX
            Me.Top = My.Settings.frmLocY
        End If

    End Sub

    ''' <summary>
    ''' Redraws previews and/or refreshes trees, either in the active child only or in every MDI
    ''' child. RebuildTree wins over RefreshTree: when both are True the tree is rebuilt through
    ''' DisplayData and TreeNodesToRefresh is ignored. With nWindows at 0 or below, nothing happens.
    ''' </summary>
    Private Sub RefreshChildForms(ByVal CurrentWindowOnly As Boolean, ByVal RefreshTree As Boolean, _
            ByVal TreeNodesToRefresh As String, ByVal RebuildTree As Boolean, ByVal RefreshPreview As Boolean)

        ' Update the preview and/or the nodes of the tree.

        If nWindows <= 0 Then Exit Sub

        ' The single-window path works on objChildForm, which ActivateChildForm keeps pointed at
        ' the active child, and checks it for Nothing first.
        If CurrentWindowOnly Then
            ' Update current window only.
            With objChildForm
                If objChildForm Is Nothing = False Then
                    If RefreshPreview Then
                        ' The wait cursor is shown only on this single-window path; the
                        ' all-windows loop below redraws without it.
                        Cursor.Current = Cursors.WaitCursor
                        .ctlPreview.RefreshPens()
                        .ctlPreview.DrawPreview(False)
                        Cursor.Current = Cursors.Default
                    End If
                    If RebuildTree Then
                        .DisplayData(True)
                    ElseIf RefreshTree Then
                        .ctlUDTTree.RefreshTree(TreeNodesToRefresh)
                    End If
                End If
            End With

        Else
            ' Update all windows.
            Dim frmChild As frmCWChild

            ' The For Each treats each MDI child as a frmCWChild, so every child of this form has
            ' to be that type.
            For Each frmChild In Me.MdiChildren
                With frmChild
                    If RefreshPreview Then
                        .ctlPreview.RefreshPens()
                        .ctlPreview.DrawPreview(False)
                    End If
                    If RebuildTree Then
                        .DisplayData(True)
                    ElseIf RefreshTree Then
                        .ctlUDTTree.RefreshTree(TreeNodesToRefresh)
                    End If
                End With
            Next
        End If
    End Sub ' RefreshChildForms

    ''' <summary>
    ''' Selects the entity in the first MDI child and, when a second window is open, in the second
    ''' as well. Children beyond index 1 are not touched. The indices follow MdiChildren order, not
    ''' which window is active.
    ''' </summary>
    Private Sub HighlightInPreviews(ByVal EntityID As String)

        ' Highlight the entity with the given ID in the previews.

        Dim frmChild As frmCWChild

        If nWindows <= 0 Then Exit Sub

        ' Index 0 is safe to read here because the nWindows check above has already returned when
        ' no window is open.
        frmChild = CType(Me.MdiChildren(0), frmCWChild)
        frmChild.SelectEntity(EntityID)

        If nWindows > 1 Then
            frmChild = CType(Me.MdiChildren(1), frmCWChild)
            frmChild.SelectEntity(EntityID)
        End If
    End Sub

    'show the help file index
    Public Sub ShowHelpTopics(ByVal ShowIndex As Boolean, ByVal TopicID As Integer)

        ' ShowIndex opens fixed topic 50 instead of TopicID. In either branch, a False from
        ' ShowCWHelp produces a warning naming the configured help file and the passed TopicID.
        If ShowIndex Then
            If objCADInterface.ShowCWHelp(Me, 50) = False Then
                ShowMessage(clsLanguage.langStr(156, clsOptions.Instance.HelpFile) & ": " & TopicID, _
                    System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            End If
        ElseIf objCADInterface.ShowCWHelp(Me, TopicID) = False Then
            ShowMessage(clsLanguage.langStr(156, clsOptions.Instance.HelpFile) & ": " & TopicID, _
                System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
        End If

    End Sub

    ''' <summary>
    ''' Pressing F1 on the main form opens the topic last stored in HelpID, which ShowFilters sets
    ''' for each component type.
    ''' </summary>
    Private Sub frmCWMain_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        ShowHelpTopics(False, HelpID)
    End Sub
    ''' <summary>
    ''' Reset us to the folder designated in the options...
    ''' so we are set up properly for future messaging
    ''' </summary>
    Private Sub ResetEDMDMessaging()
        ' With EDMD on, messaging restarts on the configured shared folder; with it off, messaging
        ' is stopped. Because ShowOptions calls this right after the dialog closes, a changed
        ' option takes effect immediately.
        If clsOptions.Instance.UseEDMD Then
            Messaging.Reset(clsOptions.Instance.EDMDSharedFolder)
        Else
            Messaging.Stop()
        End If
    End Sub

    'show the options dialog box
    Public Function ShowOptions() As Object
        ' Any exception from the dialog or the refresh steps below is caught and reported only by
        ' a False return. True is returned only when every step completes. The return type is
        ' Object, so callers receive a boxed Boolean.
        Try
            Dim frmOptionDialog As New cwOptions.frmOptions(False)

            frmOptionDialog.ShowDialog()
            ' The library and EDMD messaging are reset after the dialog closes whatever the user
            ' chose, because the dialog result is never checked.
            objDatabase.SetupCWLibrary("", True)
            ResetEDMDMessaging()

            'update components with current properties
            If Not (objRevisions Is Nothing) Then
                'revert from SolidWorks part file to comp lib part file for all features
                RefreshChildForms(False, False, "", False, True)

                'flag all library components
                MarkLibraryComponents(objRevisions, False, False)

                'refresh tree if a document is open
                RefreshChildForms(True, True, "CO", False, False)
                ' After the "CO" refresh above, the active child's tree is rebuilt in full. This
                ' runs only while a child form is set and at least one window is open.
                If objChildForm Is Nothing = False And nWindows > 0 Then
                    objChildForm.DisplayData(True)
                End If
            End If

            'set the toolbar to reflect what revision history is loaded
            SetToolbars(objRevisions)
            Me.Refresh()

            objCADInterface.ResetSketchPlaneName()
            ShowOptions = True
        Catch
            ShowOptions = False
        End Try
    End Function

    ''' <summary>
    ''' Every message box from this form uses Appname as its caption; the default button is the
    ''' first one unless another is given.
    ''' </summary>
    Private Function ShowMessage(ByVal TextIn As String, ByVal ButtonsIn As System.Windows.Forms.MessageBoxButtons, ByVal IconIn As System.Windows.Forms.MessageBoxIcon, Optional ByVal DefaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As DialogResult
        Return DevComponents.DotNetBar.MessageBoxEx.Show(TextIn, Appname, ButtonsIn, IconIn, DefaultButton)
    End Function


    ' Refresh the main form.
    Private Sub RefreshMainForm()
        ' Nudging Width up and back down makes the form go through a resize and relayout without
        ' changing its final size.
        Me.Width = Me.Width + 1
        Me.Width = Me.Width - 1
    End Sub

    'set the window on top or not on top
    Private Sub FormOnTop(ByVal OnTop As Boolean)

        ' Does nothing while the form is hidden. With OnTop, the CAD application's window handle
        ' is written into the form's window data at index -8 and the form is shown in the taskbar.
        ' Otherwise that value is set back to 0 and ShowInTaskbar is left unchanged.
        If Me.Visible = False Then Exit Sub

        If OnTop Then
            Call SetWindowLong(Me.Handle.ToInt32, -8, objCADInterface.GetWindowHandle)
            Me.ShowInTaskbar = True
        Else
            Call SetWindowLong(Me.Handle.ToInt32, -8, 0)
        End If
    End Sub

    Private Sub frmCWMain_MdiChildActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MdiChildActivate

        ActivateChildForm()

    End Sub

    ''' <summary>
    ''' Runs on every MDI activation and is where objChildForm and objRevisions are switched to the
    ''' newly active child. The toolbars, preview toolbars and filter data are then reloaded from
    ''' that child. When no child is active, only the caption is reset.
    ''' </summary>
    Private Sub ActivateChildForm()
        If Me.ActiveMdiChild Is Nothing Then
            'there is no active child
            Me.Text = Appname
        Else
            'update toolbars
            SetActiveSelectionFilterStatus()

            ' objRevisions is taken from the child each time, so later toolbar, build and property
            ' handlers all act on the document in front.
            objChildForm = CType(Me.ActiveMdiChild, frmCWChild)
            objRevisions = objChildForm.GetobjRevisions

            ' The child's caption is added to the title only when two or more windows are open;
            ' with one window the title is just Appname.
            If nWindows = 1 Then
                Me.Text = Appname
            Else
                Me.Text = Appname & " - " & "[" & objChildForm.FormCaption & "]"

            End If

            Call SetToolbars(objRevisions)
            Call SetPreviewToolbars(objChildForm.PanViewMode)

            ' Filter data follows the active window, so each filter shows the ECAD data and rules
            ' of the document now in front.
            Dim objRules As clsRules = objChildForm.GetobjRules
            Dim objECAD As clsUDTDEF = objRevisions.objECAD
            LoadFilterData(objECAD, objRules)
        End If
    End Sub


    ''' <summary>
    ''' Accepting, rejecting or undoing a change only alters the revision state, so this handler and
    ''' the two below just refresh the toolbars from objRevisions. Rev is not used.
    ''' </summary>
    Private Sub objChildForm_ChangeAccepted(ByVal Rev As Integer) Handles objChildForm.ChangeAccepted
        Call SetToolbars(objRevisions)
    End Sub

    Private Sub objChildForm_ChangeRejected(ByVal Rev As Integer) Handles objChildForm.ChangeRejected
        Call SetToolbars(objRevisions)
    End Sub

    Private Sub objChildForm_ChangeUndone(ByVal Rev As Integer) Handles objChildForm.ChangeUndone
        Call SetToolbars(objRevisions)
    End Sub

    ''' <summary>
    ''' nWindows is decremented here on each child close. RefreshChildForms, HighlightInPreviews and
    ''' ActivateChildForm all read this count.
    ''' </summary>
    Private Sub objChildForm_ChildFormClosed() Handles objChildForm.ChildFormClosed
        nWindows = nWindows - 1

        Select Case nWindows

            ' When the last window closes, the docked panels and the compare and feedback windows
            ' are hidden and objRevisions is cleared. The SetToolbars call below therefore
            ' receives Nothing.
            Case 0
                'no windows open
                'hide properties and filters
                If barProperties.Visible Then
                    barProperties.Visible = False
                End If
                If barFilters.Visible Then
                    barFilters.Visible = False
                End If

                ShowCompareWindow(False)
                ShowFeedbackWindow(Nothing, False, False, True)
                'free existing objects
                objRevisions = Nothing


            ' When one window is left, it is maximized through objChildForm and the compare window
            ' is hidden. Counts of two or more change only the toolbars.
            Case 1
                'one window open, maximize it
                objChildForm.WindowState = FormWindowState.Maximized
                ShowCompareWindow(False)
        End Select
        Call SetToolbars(objRevisions)
    End Sub

    'build the selected feature with SolidWorks, 
    'if in SolidWorks
    Private Sub objChildForm_BuildinCAD() Handles objChildForm.BuildinCAD
        ' Selected items are built in order.
        If objRevisions.nSelectedItems > 0 Then
            ' Selected items are built one at a time from index 0 upwards, each identified by its
            ' node type, component ID and instance ID. With nothing selected, nothing is built.
            For i As Integer = 0 To objRevisions.nSelectedItems - 1

                BuildinCAD(objRevisions.SelectedItems(i).nodeType, objRevisions.SelectedItems(i).cptID, objRevisions.SelectedItems(i).instID)

            Next i
        End If

    End Sub


    ''' <summary>
    ''' ShowForm decides whether the properties panel opens, and Tree is passed on to the status
    ''' message.
    ''' </summary>
    Private Sub objChildForm_ShowProperties(ByVal Tree As Byte, ByVal ShowForm As Boolean) Handles objChildForm.ShowProperties
        ShowProperties(ShowForm)
        ShowStatusMessage(Tree)
    End Sub

    Private Sub objChildForm_SaveProperties(ByVal Tree As Byte, ByVal ShowForm As Boolean) Handles objChildForm.SaveProperties
        ' The event arguments are ignored; SaveProperties is given Nothing.
        SaveProperties(Nothing)
    End Sub

    Private Sub objChildForm_ShowBottomView() Handles objChildForm.ShowingBottomView

        ' Keeps the two view buttons mutually exclusive and in step with the child's preview; the
        ' top-view handler below mirrors this.
        btnTopView.Checked = False
        btnBottomView.Checked = True

    End Sub

    Private Sub objChildForm_ShowTopView() Handles objChildForm.ShowingTopView
        btnTopView.Checked = True
        btnBottomView.Checked = False

    End Sub


    Private Sub objChildForm_PreviewPanModeChanged(ByVal NewMode As Byte) Handles objChildForm.PreviewPanModeChanged
        ' The preview's new pan mode is mirrored on the preview toolbar buttons.
        SetPreviewToolbars(NewMode)
    End Sub

#End Region

#Region " Events for controls "

    Private Sub ctlRevision_CloseControl() Handles ctlRevision.CloseControl
        ' Closing a properties control hides the properties bar together with its dock container
        ' and dock item. The other CloseControl and CancelButton handlers below do the same.
        barProperties.Visible = False
        Me.PropertiesDockContainer.Visible = False
        Me.DockContainerItemProperties.Visible = False
    End Sub

    Private Sub ctlBoard_CloseControl() Handles ctlBoard.CloseControl
        barProperties.Visible = False
        Me.PropertiesDockContainer.Visible = False
        Me.DockContainerItemProperties.Visible = False
    End Sub

    'Changes have been made on Board Properties Control
    Private Sub ctlBoard_Recalculated() Handles ctlBoard.Recalculated

        ' Board changes redraw only the board layer, put the drawing on screen, then refresh the
        ' whole tree. The group view is refreshed only when it is showing.
        objChildForm.ctlPreview.DrawBoard()
        objChildForm.ctlPreview.PutPreviewOnScreen()
        objChildForm.ctlUDTTree.RefreshTree()
        If Me.ctlGroup.Visible Then
            Me.ctlGroup.RefreshCurrentView()
        End If

    End Sub

    Private Sub ctlInstance_CloseControl() Handles ctlInstance.CloseControl
        barProperties.Visible = False
        Me.PropertiesDockContainer.Visible = False
        Me.DockContainerItemProperties.Visible = False

    End Sub

    Private Sub ctlInstance_Recalculated(ByVal RefDesChanged As Boolean) Handles ctlInstance.Recalculated

        ' The scan stops at the first selected instance that belongs to a component (non-Nothing
        ' parentComponent); finding one means the whole preview is redrawn. Example: with three
        ' selected instances where only the second has a parent component, the loop exits at index
        ' 1 and DrawPreview runs.
        Dim lFlushSelectedSet As Boolean = False

        With objChildForm
            For lPtr As Integer = 0 To .ctlPreview.SelectedInstances.Count - 1
                Dim lInst As cwUDTDEF.clsInstance = .ctlPreview.SelectedInstances.Keys(lPtr)
                If Not IsNothing(lInst) Then
                    If Not IsNothing(CType(lInst.parentComponent, cwUDTDEF.clsComponent)) Then
                        lFlushSelectedSet = True
                        Exit For
                    End If
                End If
            Next
        End With


        With objChildForm
            ' Update preview and property page
            If lFlushSelectedSet Then
                .ctlPreview.DrawPreview(False)
            Else
                ' Without such an instance, only the component layer is redrawn and put on screen.
                .ctlPreview.DrawComponents()
                .ctlPreview.PutPreviewOnScreen()
            End If

            ' The first argument is left at its default and RefDesChanged is passed as the second.
            .ctlUDTTree.RefreshTree(, RefDesChanged)

            If Me.ctlGroup.Visible Then
                Me.ctlGroup.RefreshCurrentView()
            End If

        End With

    End Sub

    Private Sub ctlInstance_ClearSelectedInstances() Handles ctlInstance.ClearSelectedInstances
        ' Clears the preview's selected instances when the instance control asks for it.
        objChildForm.ctlPreview.ClearSelectedInstances()
    End Sub

    Private Sub ctlComponent_CancelButton() Handles ctlComponent.CancelButton
        barProperties.Visible = False
        Me.PropertiesDockContainer.Visible = False
        Me.DockContainerItemProperties.Visible = False
    End Sub

    Private Sub ctlComponent_OKButton() Handles ctlComponent.OKButton
        barProperties.Visible = False
        Me.PropertiesDockContainer.Visible = False
        Me.DockContainerItemProperties.Visible = False

        ' After the properties panel is hidden, a component whose build status is CAD is written
        ' to the library. It is updated by its ID, with custom properties updated first, when the
        ' library already holds it, and added otherwise. Components with any other build status
        ' are not written.
        Dim lcptGeneric As clsComponent = ctlComponent.GetComponent

        If lcptGeneric.buildStatus = clsBaseComponent.enmBuildStatus.CAD Then

            If clsLibrary.Instance().IsComponentInLibrary(lcptGeneric, False, False, False, False) Then
                cwLibrary.frmMain.UpdateCustomProperties(lcptGeneric)
                clsLibrary.Instance().UpdateComponent(CInt(lcptGeneric.ID), lcptGeneric, "")

            Else
                clsLibrary.Instance().AddComponent(lcptGeneric, "")
                lcptGeneric.buildStatus = clsBaseComponent.enmBuildStatus.CAD

            End If

        End If

    End Sub

    Private Sub ctlComponent_GetCompFileNameAndDocID(ByVal strFileNameIn As String, ByRef docNameOut As String, ByRef docIDOut As String) Handles ctlComponent.GetComponentFileNameAndDocID
        ' Looks up the file name and document ID through the CAD helper singleton and returns them
        ' in the ByRef arguments.
        clsSWFunc.Instance().GetFileNameAndDocID(strFileNameIn, docNameOut, docIDOut)
    End Sub

    Private Sub ctlComponent_Recalculated() Handles ctlComponent.Recalculated
        ' Changes have been made on ComponentControl.
        With objChildForm
            ' Update preview and property page.

            .ctlPreview.DrawComponents()
            .ctlPreview.PutPreviewOnScreen()

            ' Refreshes only the "CO" tree nodes, the same key that ShowOptions and
            ' UpdateRefDesignators pass for components.
            .ctlUDTTree.RefreshTree("CO", False, True)

            If Me.ctlGroup.Visible Then
                Me.ctlGroup.RefreshCurrentView()
            End If
        End With

    End Sub

    Private Sub ctlHole_CloseControl() Handles ctlHole.CloseControl
        barProperties.Visible = False
        Me.PropertiesDockContainer.Visible = False
        Me.DockContainerItemProperties.Visible = False
    End Sub


    Private Sub ctlHole_UpdateHoleName() Handles ctlHole.UpdateHoleName
        With objChildForm
            ' Renaming a hole needs no redraw; only the hole names in the tree and, when shown,
            ' the group view are updated.
            .ctlUDTTree.UpdateHoleNames()
            If Me.ctlGroup.Visible Then
                Me.ctlGroup.RefreshCurrentView()
            End If
        End With
    End Sub

    Private Sub ctlHole_Recalculated() Handles ctlHole.Recalculated
        ' Changes have been made on HoleControl.
        With objChildForm
            ' Update preview and property page.
            .ctlPreview.DrawNonPlatedHoles()
            ' Holes are drawn as two layers, non-plated then plated, and a single
            ' PutPreviewOnScreen shows both.
            .ctlPreview.DrawPlatedHoles()
            .ctlPreview.PutPreviewOnScreen()

            ' The whole tree is refreshed, because no node key is passed here.
            .ctlUDTTree.RefreshTree()

            If Me.ctlGroup.Visible Then
                Me.ctlGroup.RefreshCurrentView()
            End If
        End With
    End Sub

    Private Sub ctlOutline_CloseControl() Handles ctlOutline.CloseControl

        barProperties.Visible = False
        Me.PropertiesDockContainer.Visible = False
        Me.DockContainerItemProperties.Visible = False

    End Sub

    Private Sub ctlOutline_Recalculated() Handles ctlOutline.Recalculated
        ' Changes have been made on outline control.
        With objChildForm
            ' Update preview and tree.

            .ctlPreview.DrawOutlines()
            ' Outline edits follow the same order as the other Recalculated handlers: redraw the
            ' layer, put it on screen, then refresh the tree.
            .ctlPreview.PutPreviewOnScreen()

            .ctlUDTTree.RefreshTree()

            If Me.ctlGroup.Visible Then
                Me.ctlGroup.RefreshCurrentView()
            End If
        End With
    End Sub


    Private Sub ctlFileInfo_CloseControl() Handles ctlFileInfo.CloseControl
        barProperties.Visible = False
        Me.PropertiesDockContainer.Visible = False
        Me.DockContainerItemProperties.Visible = False

    End Sub


    Private Sub ctlFileInfo_Recalculated() Handles ctlFileInfo.Recalculated

        'Changes have been made on File Info Control 
        With objChildForm
            ' File info changes affect only the tree, so the preview is not redrawn.
            .ctlUDTTree.RefreshTree()
        End With

    End Sub


    Private Sub ctlTrace_CloseControl() Handles ctlTrace.CloseControl
        barProperties.Visible = False
        Me.PropertiesDockContainer.Visible = False
        Me.DockContainerItemProperties.Visible = False

    End Sub


    Private Sub ctlTrace_Recalculated() Handles ctlTrace.Recalculated
        ' Changes have been made on trace control.
        With objChildForm
            ' Update preview and tree.
            .ctlPreview.DrawTraces()
            .ctlPreview.PutPreviewOnScreen()

            ' Only the trace layer is redrawn and only the "TR" nodes refreshed. The pad,
            ' filled-area, via, text and layer handlers do the same with their own keys.
            .ctlUDTTree.RefreshTree("TR", False, True)

            If Me.ctlGroup.Visible Then
                Me.ctlGroup.RefreshCurrentView()
            End If
        End With
    End Sub

    Private Sub ctlPad_CloseControl() Handles ctlPad.CloseControl
        barProperties.Visible = False
        Me.PropertiesDockContainer.Visible = False
        Me.DockContainerItemProperties.Visible = False

    End Sub


    Private Sub ctlPad_Recalculated() Handles ctlPad.Recalculated
        ' Changes have been made on pad control.
        With objChildForm
            ' Update preview and tree.
            .ctlPreview.DrawPads()
            .ctlPreview.PutPreviewOnScreen()

            .ctlUDTTree.RefreshTree("PD", False, True)

            If Me.ctlGroup.Visible Then
                Me.ctlGroup.RefreshCurrentView()
            End If
        End With
    End Sub

    Private Sub ctlFilledArea_CloseControl() Handles ctlFilledArea.CloseControl
        barProperties.Visible = False
        Me.PropertiesDockContainer.Visible = False
        Me.DockContainerItemProperties.Visible = False

    End Sub

    Private Sub ctlFilledArea_Recalculated() Handles ctlFilledArea.Recalculated
        ' Changes have been made on filled area control.
        With objChildForm
            ' Update preview and tree.
            .ctlPreview.DrawFilledAreas()
            .ctlPreview.PutPreviewOnScreen()

            .ctlUDTTree.RefreshTree("FA", False, True)

            If Me.ctlGroup.Visible Then
                Me.ctlGroup.RefreshCurrentView()
            End If
        End With
    End Sub

    'Update RefDes? OK
    Private Sub UpdateRefDesignators() Handles objChildForm.UpdateRefDesignators

        ' Returns at once if the main form is already disposed, since the controls used below
        ' belong to it.
        If Me.IsDisposed Then Exit Sub

        With objChildForm
            .ctlPreview.DrawComponents()
            .ctlPreview.DrawBoard()
            .ctlPreview.PutPreviewOnScreen()
            ' Components and the board are both redrawn before one PutPreviewOnScreen, and the
            ' "CO" refresh passes True as its second argument.
            .ctlUDTTree.RefreshTree("CO", True, True)
            If objRevisions.nSelectedItems > 0 Then
                ' The properties shown are those of the last selected item (index nSelectedItems -
                ' 1); with three items selected, item 2 is shown.
                Dim objSI As clsSelectedItem = objRevisions.SelectedItems(objRevisions.nSelectedItems - 1)
                If Not IsNothing(objSI) Then
                    ShowItemProperties(objSI)
                End If
            End If

            If Me.ctlGroup.Visible Then
                Me.ctlGroup.RefreshCurrentView()
            End If
        End With
    End Sub

    Private Sub ctlVia_CloseControl() Handles ctlVia.CloseControl
        barProperties.Visible = False
        Me.PropertiesDockContainer.Visible = False
        Me.DockContainerItemProperties.Visible = False
    End Sub

    Private Sub ctlVia_Recalculated() Handles ctlVia.Recalculated
        ' Changes have been made on via control.
        With objChildForm
            ' Update preview and tree.
            .ctlPreview.DrawVias()
            .ctlPreview.PutPreviewOnScreen()

            ' Via edits refresh only the "VA" branch of the tree.
            .ctlUDTTree.RefreshTree("VA", False, True)

            'call this so that filters get updated properly only
            'for the current view...
            If Me.ctlGroup.Visible Then
                Me.ctlGroup.RefreshCurrentView()
            End If
        End With
    End Sub

    Private Sub ctlText_CloseControl() Handles ctlText.CloseControl
        barProperties.Visible = False
        Me.PropertiesDockContainer.Visible = False
        Me.DockContainerItemProperties.Visible = False
    End Sub

    Private Sub ctlText_Recalculated() Handles ctlText.Recalculated
        ' Changes have been made on note control.
        With objChildForm
            ' Update preview and tree.
            .ctlPreview.DrawAnnotations()
            .ctlPreview.PutPreviewOnScreen()

            ' Text edits refresh only the "NN" branch of the tree.
            .ctlUDTTree.RefreshTree("NN", False, True)

            'call this so that filters get updated properly only
            'for the current view...
            If Me.ctlGroup.Visible Then
                Me.ctlGroup.RefreshCurrentView()
            End If
        End With
    End Sub

    Private Sub ctlLayer_CloseControl() Handles ctlLayer.CloseControl
        barProperties.Visible = False
        Me.PropertiesDockContainer.Visible = False
        Me.DockContainerItemProperties.Visible = False
    End Sub

    Private Sub ctlLayer_Recalculated() Handles ctlLayer.Recalculated
        ' Changes have been made on layer control.
        With objChildForm
            ' Update tree.
            .ctlUDTTree.RefreshTree("LY", False, True)
        End With
    End Sub

    Private Sub ctlGroup_SelectComponent(ByRef objSelectedItem As clsSelectedItem) Handles ctlGroup.SelectComponent

        ' The properties being edited are saved before the item chosen in the group view is shown.
        SaveProperties(objSelectedItem)
        ShowItemProperties(objSelectedItem)
    End Sub
    Private Sub ctlBoard_SendMessage(ByVal MessageText As String, ByVal Type As Byte) Handles ctlBoard.SendMessage
        ' Status messages from the board and filter controls are forwarded unchanged, along with
        ' their Type code.
        StatusMessage(MessageText, Type)

    End Sub

    ''' <summary>
    ''' A filter change redraws only the filtered layer and refreshes the whole tree. Unlike the
    ''' property handlers, the filter handlers do not refresh the group view.
    ''' </summary>
    Private Sub ctlAdvComponentFilter_Recalculated() Handles ctlAdvComponentFilter.Recalculated
        ' Changes have been made on Adv filter control.
        With objChildForm
            ' Update preview and tree.
            .ctlPreview.DrawComponents()
            .ctlPreview.PutPreviewOnScreen()
            .ctlUDTTree.RefreshTree()
        End With
    End Sub

    Private Sub ctlAdvComponentFilter_SendMessage(ByVal MessageText As String, ByVal Type As Byte) Handles ctlAdvComponentFilter.SendMessage
        StatusMessage(MessageText, Type)
    End Sub


    Private Sub ctlPlatedFilter_Recalculated() Handles ctlPlatedFilter.Recalculated
        ' Changes have been made in the filter
        With objChildForm
            ' Update preview and tree.
            .ctlPreview.DrawPlatedHoles()
            .ctlPreview.PutPreviewOnScreen()
            .ctlUDTTree.RefreshTree()
        End With
    End Sub


    Private Sub ctlPlatedFilter_SendMessage(ByVal MessageText As String, ByVal Type As Byte) Handles ctlPlatedFilter.SendMessage
        StatusMessage(MessageText, Type)
    End Sub

    Private Sub ctlNonPlatedFilter_Recalculated() Handles ctlNonPlatedFilter.Recalculated
        ' Changes have been made in the filter
        With objChildForm
            ' Update preview and tree.
            .ctlPreview.DrawNonPlatedHoles()
            .ctlPreview.PutPreviewOnScreen()
            .ctlUDTTree.RefreshTree()
        End With
    End Sub


    Private Sub ctlNonPlatedFilter_SendMessage(ByVal MessageText As String, ByVal Type As Byte) Handles ctlNonPlatedFilter.SendMessage
        StatusMessage(MessageText, Type)
    End Sub

    Private Sub ctlOutlineFilter_Recalculated() Handles ctlOutlineFilter.Recalculated
        ' Changes have been made in the filter
        With objChildForm
            ' Update preview and tree.
            .ctlPreview.DrawOutlines()
            .ctlPreview.PutPreviewOnScreen()
            .ctlUDTTree.RefreshTree()
        End With
    End Sub


    Private Sub ctlOutlineFilter_SendMessage(ByVal MessageText As String, ByVal Type As Byte) Handles ctlOutlineFilter.SendMessage
        StatusMessage(MessageText, Type)
    End Sub


    Private Sub ctlTraceFilter_Recalculated() Handles ctlTraceFilter.Recalculated
        ' Changes have been made in the filter
        With objChildForm
            ' Update preview and tree.
            .ctlPreview.DrawTraces()
            .ctlPreview.PutPreviewOnScreen()
            .ctlUDTTree.RefreshTree()
        End With
    End Sub


    Private Sub ctlTraceFilter_SendMessage(ByVal MessageText As String, ByVal Type As Byte) Handles ctlTraceFilter.SendMessage
        StatusMessage(MessageText, Type)
    End Sub


    Private Sub ctlPadFilter_Recalculated() Handles ctlPadFilter.Recalculated
        ' Changes have been made in the filter
        With objChildForm
            ' Update preview and tree.
            .ctlPreview.DrawPads()
            .ctlPreview.PutPreviewOnScreen()
            .ctlUDTTree.RefreshTree()
        End With
    End Sub


    Private Sub ctlPadFilter_SendMessage(ByVal MessageText As String, ByVal Type As Byte) Handles ctlPadFilter.SendMessage
        StatusMessage(MessageText, Type)
    End Sub


    Private Sub ctlFilledAreaFilter_Recalculated() Handles ctlFilledAreaFilter.Recalculated
        ' Changes have been made in the filter
        With objChildForm
            ' Update preview and tree.
            .ctlPreview.DrawFilledAreas()
            .ctlPreview.PutPreviewOnScreen()
            .ctlUDTTree.RefreshTree()
        End With
    End Sub


    Private Sub ctlFilledAreaFilter_SendMessage(ByVal MessageText As String, ByVal Type As Byte) Handles ctlFilledAreaFilter.SendMessage
        StatusMessage(MessageText, Type)
    End Sub


    Private Sub ctlTextFilter_Recalculated() Handles ctlTextFilter.Recalculated
        ' Changes have been made in the filter
        With objChildForm
            ' Update preview and tree.
            .ctlPreview.DrawAnnotations()
            .ctlPreview.PutPreviewOnScreen()
            .ctlUDTTree.RefreshTree()
        End With
    End Sub


    Private Sub ctlTextFilter_SendMessage(ByVal MessageText As String, ByVal Type As Byte) Handles ctlTextFilter.SendMessage
        StatusMessage(MessageText, Type)
    End Sub


    Private Sub ctlViaFilter_Recalculated() Handles ctlViaFilter.Recalculated
        ' Changes have been made in the filter
        With objChildForm
            ' Update preview and tree.
            .ctlPreview.DrawVias()
            .ctlPreview.PutPreviewOnScreen()
            .ctlUDTTree.RefreshTree()
        End With
    End Sub


    Private Sub ctlViaFilter_SendMessage(ByVal MessageText As String, ByVal Type As Byte) Handles ctlViaFilter.SendMessage
        StatusMessage(MessageText, Type)
    End Sub


    Private Sub objCADInterface_SendFeedback(ByVal MessageIn As String, ByVal ImageNo As Integer)
        ' Forwards CAD feedback text and its image number to the feedback display.
        ShowFeedback(MessageIn, ImageNo)
    End Sub

    Private Sub objCADInterface_SendProgress(ByVal No As Integer, ByVal OutOf As Integer)
        ' Progress arrives as No out of OutOf and is passed straight to the progress bar.
        ProgressBarValue(No, OutOf)
    End Sub

    Public Sub DetachEventHandlers()
        ' Public so that code outside the form can release the CAD interface's event hooks.
        objCADInterface.DetachEventHandlers()

    End Sub
#End Region

#Region "MRU Stuff"
    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        ' An empty path is passed to OpenECADFile from the Open button.
        OpenECADFile("")
    End Sub

    Private Sub btnMRU1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMRU1.Click
        ' The button's Tag is the key into the recent-file list. An empty path from the lookup is
        ' removed and the menu rebuilt, and a path that fails to open is removed as well.
        Dim strPath As String = objMRU.GetPath(CStr(btnMRU1.Tag))
        If strPath = "" Then
            objMRU.RemoveItem(strPath)
            RefreshMRU()
        Else
            If Not OpenECADFile(strPath) Then
                objMRU.RemoveItem(strPath)
                RefreshMRU()
            End If
        End If
    End Sub

    Private Sub btnMRU2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMRU2.Click
        ' Uses the same lookup as btnMRU1. A successful open also calls AddItem, and the menu is
        ' rebuilt after either result.
        Dim strPath As String = objMRU.GetPath(CStr(btnMRU2.Tag))
        If strPath = "" Then
            objMRU.RemoveItem(strPath)
            RefreshMRU()
        Else
            If OpenECADFile(strPath) Then
                objMRU.AddItem(strPath)
            Else
                objMRU.RemoveItem(strPath)
            End If
            RefreshMRU()
        End If

    End Sub

#End Region

End Class
