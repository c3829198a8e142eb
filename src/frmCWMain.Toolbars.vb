' Keeps the main ribbon form in step with the open documents and the user's language. Ribbon,
' Quick Access Toolbar and message-box captions come from the language table through langStr. The
' four recent-file buttons are refreshed from objMRU. SetToolbars is the central routine: from
' objRevisions, nWindows and the active objChildForm it rebuilds the Layers check-box menu and
' sets which buttons are enabled, checked or visible, and it calls SetEDMDMailIcons along the way.
' The Shown event runs it once the form is visible, because it does nothing while the form is
' hidden.
Imports System.IO
Imports cwCADFunc
Imports cwEDMDUDT
Imports cwEDMDUDT.cwEDMDUDTFunc
Imports cwFilterCtl
Imports cwIDF4UDT
Imports cwIDFUDT
Imports cwLanguage
Imports cwLanguage.clsLanguage
Imports cwLibrary
Imports cwLibrary.cwFunc
Imports cwOPTDEF
Imports cwOPTDEF.cwConst
Imports cwOPTDEF.clsOptions.RegOption
Imports cwOPTDEF.Enumerations
Imports cwOptions
Imports cwPADSUDT
Imports cwPreviewCtl
Imports cwPropertiesCtl
Imports cwUDTDEF
Imports cwUDTDEF.clsRevision
Imports cwUDTDEF.cwApplications
Imports cwUDTDEF.cwConstants
Imports cwUDTIDF
Imports cwUDTIDF4
Imports cwUDTTreeCtl
Imports DevComponents.DotNetBar

Partial Public Class frmCWMain
  Inherits DevComponents.DotNetBar.Office2007RibbonForm

  'Keep a collection of the Revision object for each file.

#Region " MRU Declarations "

#End Region

  ''' <summary>
  ''' Holds the last Quick Access Toolbar customize popup passed to BeforeCustomizeMenuPopup; it
  ''' stays Nothing until that menu has opened once, and each later opening replaces it.
  ''' </summary>
  Private QuickAccessPopUp As BaseItem

  'Layers check Boxes
  Private objLayersCheckBoxes As CheckBoxItem()

#Region " Form Events "

  ''' <summary>
  ''' Fills the given tooltip in place with the shared footer: a fixed colour value, the localized
  ''' online-help hint text and the help icon from the resource manager.
  ''' </summary>
  Private Sub SetTooltipFooter(ByRef TooltipIn As SuperTooltipInfo)
    TooltipIn.Color = CType(18, eTooltipColor)
    TooltipIn.FooterText = langStr(664) '#Click on the button for Online Help
    TooltipIn.FooterImage = rm.GetObject("Help_16x16")
  End Sub

  Private Sub RibbonMain_BeforeCustomizeMenuPopup(ByVal sender As Object, ByVal e As RibbonCustomizeEventArgs) Handles RibbonMain.BeforeCustomizeMenuPopup
    'Pick up the popup so that can close it when we switch to another control.
    QuickAccessPopUp = e.PopupMenu
  End Sub

  ''' <summary>
  ''' Replaces every ribbon and QAT system caption with a language-table string and never reads e.
  ''' Some ids are used twice: 1017 is both the menu label and the dialog caption, and 1019 is both
  ''' the placement text and the placement checkbox.
  ''' </summary>
  Private Sub RibbonMain_LocalizeString(ByVal sender As Object, ByVal e As LocalizeEventArgs)
    With RibbonMain.SystemText
      .QatCustomizeMenuLabel = langStr(1017) '#Add Bar to Quick Access Toolbar
      .QatCustomizeText = langStr(1018) '#Customize Quick Access Toolbar
      .QatPlaceBelowRibbonText = langStr(1019) '#Show Below the Ribbon
      .QatPlaceAboveRibbonText = langStr(1020) '#Show Above the Ribbon
      .MinimizeRibbonText = langStr(1021) '#Minimize the Ribbon
      .MaximizeRibbonText = langStr(1022)
      .QatAddItemText = langStr(1033) '#Add To Quick Access Toolbar
      .QatRemoveItemText = langStr(1034) '#Remove From Quick Access Toolbar
      '#Buttons:
      .QatDialogAddButton = langStr(923) & " >>"
      .QatDialogRemoveButton = langStr(924)
      .QatDialogOkButton = langStr(724)
      .QatDialogCancelButton = langStr(719)

      '#Text:
      .QatDialogCaption = langStr(1017)
      .QatDialogCategoriesLabel = langStr(1023)
      .QatDialogPlacementCheckbox = langStr(1019)

    End With

  End Sub

  ''' <summary>
  ''' Answers only five keys. Each answered key gets a language-table string and Handled = True.
  ''' Every other key is left untouched, so the control keeps its own default text for it.
  ''' </summary>
  Private Sub LocalizeString(ByVal sender As Object, ByVal e As LocalizeEventArgs)
    Select Case e.Key
      Case LocalizationKeys.MessageBoxCancelButton
        e.LocalizedValue = langStr(719)
        e.Handled = True
      Case LocalizationKeys.MessageBoxNoButton
        e.LocalizedValue = langStr(734)
        e.Handled = True
      Case LocalizationKeys.MessageBoxYesButton
        e.LocalizedValue = langStr(732)
        e.Handled = True
      Case LocalizationKeys.MessageBoxOkButton
        e.LocalizedValue = langStr(724)
        e.Handled = True
      Case LocalizationKeys.QatCustomizeTooltip
        e.LocalizedValue = langStr(1017)
        e.Handled = True
    End Select

  End Sub

  ''' <summary>
  ''' SetToolbars returns at once while Me.Visible is False, so it must run here, after the form is
  ''' shown, not during load; the main form is refreshed afterwards.
  ''' </summary>
  Private Sub frmCWMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
    SetToolbars(objRevisions)
    RefreshMainForm()
  End Sub

  ''' <summary>
  ''' Each of the four fixed slots is filled or cleared on its own. A slot with a name gets an
  ''' access-key prefix, the name in Tag and the full path as its tooltip; for example, MRU2Name
  ''' "board.emn" gives the text "&amp;2. board.emn". An empty name blanks the slot and disables it,
  ''' so an entry that was dropped from the list cannot stay clickable.
  ''' </summary>
  Private Sub RefreshMRU()

    ' Ensure MRU changes are reflected in the form.
    If objMRU.MRU1Name <> "" Then
      btnMRU1.Text = "&1. " & objMRU.MRU1Name
      btnMRU1.Tag = objMRU.MRU1Name
      btnMRU1.Tooltip = objMRU.MRU1Path
      btnMRU1.Enabled = True
    Else
      btnMRU1.Text = ""
      btnMRU1.Tag = ""
      btnMRU1.Tooltip = ""
      btnMRU1.Enabled = False
    End If

    If objMRU.MRU2Name <> "" Then
      btnMRU2.Text = "&2. " & objMRU.MRU2Name
      btnMRU2.Tag = objMRU.MRU2Name
      btnMRU2.Tooltip = objMRU.MRU2Path
      btnMRU2.Enabled = True
    Else
      btnMRU2.Text = ""
      btnMRU2.Tag = ""
      btnMRU2.Tooltip = ""
      btnMRU2.Enabled = False
    End If

    If objMRU.MRU3Name <> "" Then
      btnMRU3.Text = "&3. " & objMRU.MRU3Name
      btnMRU3.Tag = objMRU.MRU3Name
      btnMRU3.Tooltip = objMRU.MRU3Path
      btnMRU3.Enabled = True
    Else
      btnMRU3.Text = ""
      btnMRU3.Tag = ""
      btnMRU3.Tooltip = ""
      btnMRU3.Enabled = False
    End If

    If objMRU.MRU4Name <> "" Then
      btnMRU4.Text = "&4. " & objMRU.MRU4Name
      btnMRU4.Tag = objMRU.MRU4Name
      btnMRU4.Tooltip = objMRU.MRU4Path
      btnMRU4.Enabled = True
    Else
      btnMRU4.Text = ""
      btnMRU4.Tag = ""
      btnMRU4.Tooltip = ""
      btnMRU4.Enabled = False
    End If

  End Sub

#End Region

#Region " Button Enabling / Disabling "

  ''' <summary>
  ''' bHaveDocument is False when there are no revisions or no open windows. With a document,
  ''' buttons are enabled per entity type, and the edit buttons stay disabled while any ECAD
  ''' revision is marked for rebuild. Without a document, everything is switched off. View, save,
  ''' print, window and application-type settings are applied after either branch.
  ''' </summary>
  Private Sub SetToolbars(ByRef objRevisions As cwUDTDEF.clsECADRevisions)

    Dim bHaveDocument As Boolean
    Dim bAnyChanges As Boolean = False

    'If CW is hidden, then don't do anything
    If Me.Visible Then

      ' The wait cursor set here is put back to the default at the end of the Visible block.
      Cursor.Current = Cursors.WaitCursor
      If objRevisions Is Nothing Or nWindows = 0 Then
        'When objRevisions exists and nWindows is 0, there are currently windows but the active doc
        'is being closed.
        bHaveDocument = False
      Else
        bHaveDocument = True
      End If


      If bHaveDocument Then
        'Some functionality (Viewer) doesn't use EDMD
        If clsOptions.Instance.UseEDMD Then
          'Enable the Change and Messages ribbon bars
          rbChanges.Enabled = True
          rbMessages.Enabled = True
          clsOptions.Instance.UseEDMD = True
        Else
          'Disable the Change and Messages ribbon bars
          rbChanges.Enabled = False
          rbMessages.Enabled = False
          ' When EDMD is off, the ribbon is also switched to the Tools tab, beside disabling the
          ' Changes and Messages bars.
          rbTabTools.Select()
        End If


        'Check the status of the objRevisions.Revisions to determine if anything needs rebuilding
        bAnyChanges = objRevisions.AnyChangesOfType(RevisionStatus.rvsRebuild, RevisionOwner.eECAD)

        Dim i As Integer
        Dim Ext As String

        'Set Toolbars
        If objRevisions.objECAD.nBoards > 0 Then

          'First, clear the menu
          LayersItemContainer.SubItems.Clear()

          'Clean up the existing check boxes
          If Not objLayersCheckBoxes Is Nothing Then
            ' The old check boxes are unhooked from the shared click handler before the array is
            ' replaced; clearing SubItems above only takes them out of the menu.
            For i = 0 To objLayersCheckBoxes.Count - 1
              RemoveHandler objLayersCheckBoxes(i).Click, AddressOf objLayerCheckBoxes_Click
            Next i
          End If

          If objRevisions.objECAD.nLayers > 0 Then

            ' ReDim takes an upper bound, so there are nLayers + 1 slots: slot 0 is "All" and slot
            ' k + 1 is Layers(k). For example, 3 layers give indexes 0 to 3.
            ReDim objLayersCheckBoxes(objRevisions.objECAD.nLayers)

            ' Setup Layer Menu
            objLayersCheckBoxes(0) = New CheckBoxItem
            LayersItemContainer.SubItems.Add(objLayersCheckBoxes(0))
            objLayersCheckBoxes(0).Text = " " & langStr(1602) '#All
            objLayersCheckBoxes(0).AutoCollapseOnClick = False
            ' "All" is checked only when every layer is visible; with 4 of 5 layers visible it
            ' starts unchecked.
            If objRevisions.objECAD.nVisibleLayers = objRevisions.objECAD.nLayers Then
              objLayersCheckBoxes(0).Checked = True
            Else
              objLayersCheckBoxes(0).Checked = False
            End If
            ' The Tag index lets the one shared click handler tell "All" (0) apart from layer box
            ' i + 1.
            objLayersCheckBoxes(0).Tag = 0
            AddHandler objLayersCheckBoxes(0).Click, AddressOf objLayerCheckBoxes_Click

            For i = 0 To objRevisions.objECAD.nLayers - 1
              objLayersCheckBoxes(i + 1) = New CheckBoxItem
              LayersItemContainer.SubItems.Add(objLayersCheckBoxes(i + 1))
              ' The per-layer boxes get no Checked value here, so they start in the CheckBoxItem
              ' default state.
              objLayersCheckBoxes(i + 1).Text = " " & objRevisions.objECAD.Layers(i).name
              objLayersCheckBoxes(i + 1).AutoCollapseOnClick = False
              objLayersCheckBoxes(i + 1).Tag = i + 1
              AddHandler objLayersCheckBoxes(i + 1).Click, AddressOf objLayerCheckBoxes_Click
            Next i

          End If

          'Boards(0) is a dummy board object that is used as the parent for all new PCBs and
          'passed between application sessions to preserve parameters.  To find out if we actually have
          'a PCB with data, check objECAD.nBoards, not objECAD.Boards(0).
          If objRevisions.objECAD.Boards(0).nComponents > 0 Then
            ' The pattern repeats for each entity count on Boards(0). The edit button needs
            ' entities and no pending rebuild. The Show toggle needs only entities, and it mirrors
            ' the matching Showing flag of the active child form. A zero count disables both
            ' buttons.
            btnComponents.Enabled = (Not bAnyChanges)
            btnShowComponents.Enabled = True
            btnShowComponents.Checked = objChildForm.ShowingComponents
          Else
            btnComponents.Enabled = False
            btnShowComponents.Enabled = False
          End If
          If objRevisions.objECAD.Boards(0).nNonPlatedHoles > 0 Then
            btnNonPlated.Enabled = (Not bAnyChanges)
            btnShowNonPlatedHoles.Enabled = True
            btnShowNonPlatedHoles.Checked = objChildForm.ShowingNonPlatedHoles
          Else
            btnNonPlated.Enabled = False
            btnShowNonPlatedHoles.Enabled = False
          End If
          If objRevisions.objECAD.Boards(0).nPlatedHoles > 0 Then
            btnPlated.Enabled = (Not bAnyChanges)
            btnShowPlatedHoles.Enabled = True
            btnShowPlatedHoles.Checked = objChildForm.ShowingPlatedHoles
          Else
            btnPlated.Enabled = False
            btnShowPlatedHoles.Enabled = False
          End If
          If objRevisions.objECAD.Boards(0).nKeepouts > 0 Then
            btnOutlines.Enabled = (Not bAnyChanges)
            btnShowKeepouts.Enabled = True
            btnShowKeepouts.Checked = objChildForm.ShowingOutlines
          Else
            btnOutlines.Enabled = False
            btnShowKeepouts.Enabled = False
          End If
          If objRevisions.objECAD.Boards(0).nTraces > 0 Then
            btnTraces.Enabled = (Not bAnyChanges)
            btnShowTraces.Enabled = True
            btnShowTraces.Checked = objChildForm.ShowingTraces
          Else
            btnTraces.Enabled = False
            btnShowTraces.Enabled = False
          End If
          If objRevisions.objECAD.Boards(0).nPads > 0 Then
            btnPads.Enabled = (Not bAnyChanges)
            btnShowPads.Enabled = True
            btnShowPads.Checked = objChildForm.ShowingPads
          Else
            btnPads.Enabled = False
            btnShowPads.Enabled = False
          End If
          If objRevisions.objECAD.Boards(0).nFilledAreas > 0 Then
            btnFilledAreas.Enabled = (Not bAnyChanges)
            btnShowFilledAreas.Enabled = True
            btnShowFilledAreas.Checked = objChildForm.ShowingFilledAreas
          Else
            btnFilledAreas.Enabled = False
            btnShowFilledAreas.Enabled = False
          End If
          If objRevisions.objECAD.Boards(0).nNotes > 0 Then
            btnNotes.Enabled = (Not bAnyChanges)
            btnShowNotes.Enabled = True
            btnShowNotes.Checked = objChildForm.ShowingAnnotations
          Else
            btnNotes.Enabled = False
            btnShowNotes.Enabled = False
          End If
          If objRevisions.objECAD.Boards(0).nVias > 0 Then
            btnVias.Enabled = (Not bAnyChanges)
            btnShowVias.Enabled = True
            btnShowVias.Checked = objChildForm.ShowingVias
          Else
            btnVias.Enabled = False
            btnShowVias.Enabled = False
          End If

          ' The layer toggle needs more than one layer; a single-layer board has nothing to
          ' switch.
          If objRevisions.objECAD.nLayers > 1 Then
            btnShowLayers.Enabled = True
            btnShowLayers.Checked = objChildForm.ShowingLayers
          Else
            btnShowLayers.Enabled = False
          End If
          ' Properties is enabled for any loaded board, whether or not a rebuild is pending.
          btnProperties.Enabled = True

        End If

        ' Sending back to CAD is blocked while any ECAD revision still needs rebuilding.
        If bAnyChanges Then
          btnToCAD.Enabled = False
        Else
          btnToCAD.Enabled = True
        End If
        ' The extension is lower-cased before the match, so "BOARD.BRD" qualifies. A path with no
        ' extension yields an empty string, which disables the button.
        Ext = System.IO.Path.GetExtension(objRevisions.ECADFilePath).ToLower()
        If Ext = ".emn" Or Ext = ".brd" Or Ext = ".bdf" Or Ext = ".idb" Then
          btnToBMPart.Enabled = True
        Else
          btnToBMPart.Enabled = False
        End If
        btnShowOrigins.Enabled = True
        btnShowOrigins.Checked = objChildForm.ShowingOrigins
        btnShowFiltered.Enabled = True
        btnShowFiltered.Checked = objChildForm.ShowingFiltered
        btnShowRefDes.Enabled = True
        btnShowRefDes.Checked = objChildForm.ShowingRefDes

        ' Top and bottom come from the one ShowingTop flag, so exactly one of them is checked.
        btnTopView.Checked = objChildForm.ShowingTop
        btnBottomView.Checked = Not objChildForm.ShowingTop

        ' Sync is recomputed only while the Changes tab is visible; otherwise it keeps its
        ' previous Enabled state.
        If rbTabChanges.Visible Then
          btnSync.Enabled = objRevisions.ReadyToSync()
        End If

        btnImportFilters.Enabled = Not bAnyChanges
        btnExportFilters.Enabled = Not bAnyChanges

      Else

        ' With no document, every document-dependent button listed here is disabled, whatever it
        ' showed for the previous document.
        btnComponents.Enabled = False
        btnShowComponents.Enabled = False
        btnNonPlated.Enabled = False
        btnShowNonPlatedHoles.Enabled = False
        btnPlated.Enabled = False
        btnShowPlatedHoles.Enabled = False
        btnOutlines.Enabled = False
        btnShowKeepouts.Enabled = False
        btnShowTraces.Enabled = False
        btnTraces.Enabled = False
        btnShowPads.Enabled = False
        btnPads.Enabled = False
        btnShowFilledAreas.Enabled = False
        btnFilledAreas.Enabled = False
        btnShowVias.Enabled = False
        btnVias.Enabled = False
        btnShowNotes.Enabled = False
        btnNotes.Enabled = False
        btnShowLayers.Enabled = False
        btnProperties.Enabled = False
        btnToCAD.Enabled = False
        btnShowOrigins.Enabled = False
        btnShowRefDes.Enabled = False
        btnShowFiltered.Enabled = False
        btnSync.Enabled = False
        btnImportFilters.Enabled = False
        btnExportFilters.Enabled = False

      End If

      ' View, save, print and selection-filter controls follow bHaveDocument directly, for both
      ' branches.
      btnRedraw.Enabled = bHaveDocument

      btnZoomExtents.Enabled = bHaveDocument
      btnZoomWindow.Enabled = bHaveDocument
      btnZoom.Enabled = bHaveDocument
      btnPan.Enabled = bHaveDocument
      btnTopView.Enabled = bHaveDocument
      btnBottomView.Enabled = bHaveDocument

      btnSave.Enabled = bHaveDocument
      btnSaveMain.Enabled = bHaveDocument
      btnSaveAs.Enabled = bHaveDocument

      btnPrint.Enabled = bHaveDocument
      btnPrintPreview.Enabled = bHaveDocument

      rbSelectFilter.Enabled = bHaveDocument

      ' Tiling needs at least two windows, and Compare needs exactly two. For example, 3 open
      ' windows enable Horizontal, Vertical and Arrange but disable Compare.
      If nWindows > 1 And bHaveDocument Then
        btnHorizontal.Enabled = True
        btnVertical.Enabled = True
        btnArrange.Enabled = True
        If nWindows = 2 Then
          btnCompare.Enabled = True
        Else
          btnCompare.Enabled = False
        End If
      Else
        btnHorizontal.Enabled = False
        btnVertical.Enabled = False
        btnArrange.Enabled = False
        btnCompare.Enabled = False
      End If

      ' The mailbox icons are rechecked, and the status line is cleared, on every toolbar refresh.
      SetEDMDMailIcons()

      StatusMessage("", cwFilterControl.ctlFilter.LVL.normal)

      'Override the options setting, based on the current application
      Select Case clsOptions.Instance.AppType
        Case clsOptions.eAppType.Viewer
          rbLibrary.Visible = False
          rbSolidWorks.Visible = False
          btnSave.Visible = False
          btnSaveMain.Visible = False
          btnSaveAs.Visible = False
        Case clsOptions.eAppType.Translator
          rbLibrary.Visible = False
          rbSolidWorks.Visible = False
      End Select

      Cursor.Current = Cursors.Default

    End If
  End Sub

  ''' <summary>
  ''' Acts like a radio group: 1 checks Pan, 2 checks Zoom, 3 checks Zoom Window, and any other
  ''' value leaves all three unchecked.
  ''' </summary>
  Private Sub SetPreviewToolbars(ByVal PanMode As Byte)
    Select Case PanMode
      Case 1
        btnPan.Checked = True
        btnZoomWindow.Checked = False
        btnZoom.Checked = False
      Case 2
        btnPan.Checked = False
        btnZoomWindow.Checked = False
        btnZoom.Checked = True
      Case 3
        btnPan.Checked = False
        btnZoomWindow.Checked = True
        btnZoom.Checked = False
      Case Else
        btnPan.Checked = False
        btnZoomWindow.Checked = False
        btnZoom.Checked = False
    End Select
  End Sub

  ''' <summary>
  ''' Only runs when EDMD is in use; otherwise the icons keep their current images. A Nothing result
  ''' from GetMessages shows the plain icon, and any mailbox object shows the "new" icon.
  ''' UseNewIcons chooses between the two icon sets.
  ''' </summary>
  Private Sub SetEDMDMailIcons()

    If clsOptions.Instance.UseEDMD Then
      'Check the Inbox
      Dim Mailbox As clsMailBox
      ' The last argument picks the mailbox: 0 is read here for the Inbox and 1 below for Sent
      ' Items.
      Mailbox = Messaging.GetMessages(clsOptions.Instance.EDMDSharedFolder, False, False, 0)
      If Mailbox Is Nothing Then
        If UseNewIcons Then
          btnInbox.Image = rm.GetObject("I_CWInbox_20")
        Else
          btnInbox.Image = rm.GetObject("Inbox_16x16")
        End If
      Else
        If UseNewIcons Then
          btnInbox.Image = rm.GetObject("Inbox2_new_20")
        Else
          btnInbox.Image = rm.GetObject("Inbox_new_16x16")
        End If
      End If
      'Check the Sent Items mailbox
      Mailbox = Messaging.GetMessages(clsOptions.Instance.EDMDSharedFolder, False, False, 1)
      If Mailbox Is Nothing Then
        If UseNewIcons Then
          btnSentItems.Image = rm.GetObject("I_CWSentItems_20")

        Else
          btnSentItems.Image = rm.GetObject("Sent_Items_16x16")
        End If
      Else
        ' In this branch the Sent Items button gets the same 16x16 image whatever UseNewIcons is.
        btnSentItems.Image = rm.GetObject("Sent_Items_new_16x16")
      End If

    End If

  End Sub

#End Region

End Class
