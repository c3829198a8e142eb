#Region " Directives "

#End Region


Imports DevComponents.DotNetBar
Imports Microsoft.Win32
Imports cwOPTDEF
Imports cwLanguage


Partial Public Class frmCWMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

    ' translate from (user) language one:
    Private Sub TranslateForm()
        ' Rebuilds every caption, tooltip and icon of the main window that depends on language or
        ' icon style. UseNewIcons picks between the 20-pixel "_20" resources and the classic ones.
        ' strOEM stays empty only when OEMName is exactly "SolidWorks"; the comparison is
        ' case-sensitive, and any other name, including an empty one, switches the names that take
        ' the suffix to their "_OEM" variants.
        Dim strOEM As String = ""
        If clsOptions.OEMName <> "SolidWorks" Then
            ' The suffix goes at the very end of each name it is joined to, after any size part.
            ' So "Pan_20" becomes "Pan_20_OEM" and the classic "Pan" becomes "Pan_OEM". Only names
            ' written with "& strOEM" below are affected, and every other resource name stays the
            ' same under any OEM name.
            strOEM = "_OEM"
        End If

        ' This is set before the first langStr lookup below. The same value is compared against
        ' "japanese" and "chinese" when the print menu is sized at the end.
        clsLanguage.CurrentLanguage = clsOptions.Instance.CurrentLanguage

        ' The three tab captions are set first. String 622 is also given to the rbPreview group
        ' further down, and 1332 to the rbChanges group, so each tab and its group read alike
        ' after every call.
        rbTabTools.Text = clsLanguage.langStr(621)
        rbTabPreview.Text = clsLanguage.langStr(622)
        rbTabChanges.Text = clsLanguage.langStr(1332)
        ' Filter Tab:
        If UseNewIcons Then
            ' from Visual Studio Resources:
            Dim bmpTemp(17) As Image
            ' Each image is read out before the Clear below, because the old entries are gone
            ' after it. The list must already hold at least 18 images here, or Images(n) throws
            ' ArgumentOutOfRangeException. A repeated call rebuilds the same list: positions 2, 3,
            ' 6 and 11 are reloaded from resources and the rest are copied back.
            bmpTemp(0) = ilListView.Images(0)
            ' The copies are taken in index order before anything is changed. If the list is short
            ' and one of these reads throws, the Clear below has not run yet, so the old images
            ' are still in place when the exception leaves this method.
            bmpTemp(1) = ilListView.Images(1)
            bmpTemp(2) = ilListView.Images(2)
            bmpTemp(3) = ilListView.Images(3)
            bmpTemp(4) = ilListView.Images(4)
            bmpTemp(5) = ilListView.Images(5)
            bmpTemp(6) = ilListView.Images(6)
            bmpTemp(7) = ilListView.Images(7)
            bmpTemp(8) = ilListView.Images(8)
            bmpTemp(9) = ilListView.Images(9)
            bmpTemp(10) = ilListView.Images(10)
            bmpTemp(11) = ilListView.Images(11)
            bmpTemp(12) = ilListView.Images(12)
            bmpTemp(13) = ilListView.Images(13)
            bmpTemp(14) = ilListView.Images(14)
            bmpTemp(15) = ilListView.Images(15)
            bmpTemp(16) = ilListView.Images(16)
            bmpTemp(17) = ilListView.Images(17)
            ' Clearing comes after the copies and before the format changes, so the list is empty
            ' when its size and depth change and every image below is added in the new format.
            ilListView.Images.Clear()

            ' ImageList stores each added image at its ImageSize and ColorDepth, so the retained
            ' images are rescaled to 20 x 20 at 24 bits as they are re-added.
            ilListView.TransparentColor = Color.Transparent
            ilListView.ColorDepth = ColorDepth.Depth24Bit
            ' Worked through: a 16 x 16 image copied out above is stored at 20 x 20 when it is
            ' added back below. Each resource image loaded below is also stored at 20 x 20 and 24
            ' bits, whatever its own size.
            ilListView.ImageSize = New Size(20, 20)
            ' Adding in ascending order keeps each key equal to its position, e.g. key "5" sits at
            ' index 5, so picking an image by index or by key gives the same one. Keys 0 to 17
            ' keep their old positions and 18 to 37 are appended after them.
            ilListView.Images.Add("0", bmpTemp(0))
            ' Each key is the decimal text of its position, so "1" can be looked up by key and
            ' also sits at index 1. Skipping or reordering any Add would move every later index
            ' away from its key.
            ilListView.Images.Add("1", bmpTemp(1))
            ' Positions 2, 3, 6 and 11 take resource images instead of the saved copies but keep
            ' their keys and positions.
            ilListView.Images.Add("2", CType(rm.GetObject("Save_20"), System.Drawing.Image))
            ' Key 2 uses the same "Save_20" resource that the new-style Save buttons load further
            ' down. Key 3 uses a component image. Both replace whatever the list held at those
            ' positions before.
            ilListView.Images.Add("3", CType(rm.GetObject("I_CWComponentNew_20"), System.Drawing.Image))
            ilListView.Images.Add("4", bmpTemp(4))
            ilListView.Images.Add("5", bmpTemp(5))
            ilListView.Images.Add("6", CType(rm.GetObject("I_CWNonPlatedHoles_20"), System.Drawing.Image))
            ilListView.Images.Add("7", bmpTemp(7))
            ilListView.Images.Add("8", bmpTemp(8))
            ilListView.Images.Add("9", bmpTemp(9))
            ilListView.Images.Add("10", bmpTemp(10))
            ilListView.Images.Add("11", CType(rm.GetObject("I_CWComponentRemove_20"), System.Drawing.Image))
            ilListView.Images.Add("12", bmpTemp(12))
            ilListView.Images.Add("13", bmpTemp(13))
            ilListView.Images.Add("14", bmpTemp(14))
            ilListView.Images.Add("15", bmpTemp(15))
            ilListView.Images.Add("16", bmpTemp(16))
            ilListView.Images.Add("17", bmpTemp(17))
            ' Positions 18 to 37 exist only after this branch runs. In classic mode the whole
            ' block is skipped, so the list keeps the images it already had and gains none of
            ' these keys.
            ilListView.Images.Add("18", CType(rm.GetObject("I_CWPlatedHoles_20"), System.Drawing.Image))
            ilListView.Images.Add("19", CType(rm.GetObject("I_CWKeepout_20"), System.Drawing.Image))
            ilListView.Images.Add("20", CType(rm.GetObject("I_CWPads_20"), System.Drawing.Image))
            ilListView.Images.Add("21", CType(rm.GetObject("I_CWFilledAreas_20"), System.Drawing.Image))
            ilListView.Images.Add("22", CType(rm.GetObject("I_CWTraces_20"), System.Drawing.Image))
            ilListView.Images.Add("23", CType(rm.GetObject("I_CWComponentMoved_20"), System.Drawing.Image))
            ilListView.Images.Add("24", CType(rm.GetObject("I_CWPCBNew_20"), System.Drawing.Image))
            ilListView.Images.Add("25", CType(rm.GetObject("I_CWMailRejected_20"), System.Drawing.Image))
            ilListView.Images.Add("26", CType(rm.GetObject("I_CWMailAccepted_20"), System.Drawing.Image))
            ilListView.Images.Add("27", CType(rm.GetObject("I_CWMailChanged_20"), System.Drawing.Image))
            ilListView.Images.Add("28", CType(rm.GetObject("I_CWOutline_20"), System.Drawing.Image))
            ilListView.Images.Add("29", CType(rm.GetObject("I_CWOutlineAdded_20"), System.Drawing.Image))
            ilListView.Images.Add("30", CType(rm.GetObject("I_CWOutlineMoved_20"), System.Drawing.Image))
            ilListView.Images.Add("31", CType(rm.GetObject("I_CWOutlineRemoved_20"), System.Drawing.Image))
            ' Key 32 loads "Inbox2_new_20", the same resource that SetEDMDMailIcons puts on
            ' btnInbox in new-icon mode when the inbox lookup returns a mailbox.
            ilListView.Images.Add("32", CType(rm.GetObject("Inbox2_new_20"), System.Drawing.Image))
            ilListView.Images.Add("33", CType(rm.GetObject("I_CWLayer_20"), System.Drawing.Image))
            ilListView.Images.Add("34", CType(rm.GetObject("I_CWConductiveLayer_20"), System.Drawing.Image))
            ilListView.Images.Add("35", CType(rm.GetObject("I_CWLayerHidden_20"), System.Drawing.Image))
            ' Key 36 uses "I_CWVias_20", which is also the new-style image of btnShowVias set
            ' further down in this method.
            ilListView.Images.Add("36", CType(rm.GetObject("I_CWVias_20"), System.Drawing.Image))
            ilListView.Images.Add("37", CType(rm.GetObject("I_Critical2"), System.Drawing.Image))
        End If

        ' String 623 names the filter group here and is reused for barFilters and
        ' DockContainerItemFilters near the end, so all three change together when that one entry
        ' changes.
        rbFilter.Text = clsLanguage.langStr(623)
        ' Caption 581 is shared by btnComponents, btnSelComps and btnShowComponents, so the
        ' filter, select and show buttons for components always carry the same word. The same
        ' three-way sharing holds for captions 580, 579, 592, 593, 594, 1508 and 624 below.
        btnComponents.Text = clsLanguage.langStr(581)
        ' The tooltip body below loads the same resource name as the button image in each branch.
        ' Renaming an icon therefore means changing all four places.
        If UseNewIcons Then
            btnComponents.Image = CType(rm.GetObject("I_CWComponentFilter_20"), System.Drawing.Image)
        Else
            btnComponents.Image = CType(rm.GetObject("Component_Filtered_16x16"), System.Drawing.Image)
        End If
        ' Each button gets a fresh SuperTooltipInfo on every call. SetTooltipFooter fills only the
        ' colour, footer text and footer image, and the With block sets only header, body and body
        ' image, so the two never write the same property.
        Dim ttComponents As New SuperTooltipInfo
        SetTooltipFooter(ttComponents)
        With ttComponents
            ' Filter-button tooltips use pairs of consecutive strings: components 648/649,
            ' non-plated 650/651, plated 652/653, traces 654/655 and pads 656/657. The pairs do
            ' not follow button order after that: outlines use 658/659, notes 660/661, filled
            ' areas 662/663 and vias 1552/1553.
            .HeaderText = clsLanguage.langStr(648)
            .BodyText = clsLanguage.langStr(649)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWComponentFilter_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Component_Filtered_16x16"), System.Drawing.Image)
            End If
        End With
        ' The tooltip is attached only after the With block has finished, so it is complete when
        ' passed. Each later call of this method passes a newly built object for the same button.
        SuperTooltip1.SetSuperTooltip(btnComponents, ttComponents)
        btnNonPlated.Text = clsLanguage.langStr(580)
        If UseNewIcons Then
            btnNonPlated.Image = CType(rm.GetObject("I_CWNonPlatedHolesFilter_20"), System.Drawing.Image)
        Else
            btnNonPlated.Image = CType(rm.GetObject("NonPlatedHoles_Filtered_16x16"), System.Drawing.Image)
        End If
        Dim ttNonPlated As New SuperTooltipInfo
        ' SetTooltipFooter takes the object ByRef but only sets its properties and never reassigns
        ' the reference, so ttNonPlated still names the same object afterwards.
        SetTooltipFooter(ttNonPlated)
        With ttNonPlated
            .HeaderText = clsLanguage.langStr(650)
            .BodyText = clsLanguage.langStr(651)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWNonPlatedHolesFilter_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("NonPlatedHoles_Filtered_16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnNonPlated, ttNonPlated)
        btnPlated.Text = clsLanguage.langStr(579)
        If UseNewIcons Then
            btnPlated.Image = CType(rm.GetObject("I_CWPlatedHolesFilter_20"), System.Drawing.Image)
        Else
            btnPlated.Image = CType(rm.GetObject("PlatedHoles_Filtered_16x16"), System.Drawing.Image)
        End If
        Dim ttPlated As New SuperTooltipInfo
        SetTooltipFooter(ttPlated)
        With ttPlated
            .HeaderText = clsLanguage.langStr(652)
            .BodyText = clsLanguage.langStr(653)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWPlatedHolesFilter_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("PlatedHoles_Filtered_16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnPlated, ttPlated)
        ' The traces, pads, filled-area, vias, outline and notes buttons that follow repeat the
        ' same steps as components: caption, image, new tooltip, footer, then header, body and
        ' body image, then attach.
        btnTraces.Text = clsLanguage.langStr(592)
        If UseNewIcons Then
            btnTraces.Image = CType(rm.GetObject("I_CWTracesFilter_20"), System.Drawing.Image)
        Else
            btnTraces.Image = CType(rm.GetObject("Traces_16x16_Filter"), System.Drawing.Image)
        End If
        Dim ttTraces As New SuperTooltipInfo
        SetTooltipFooter(ttTraces)
        With ttTraces
            .HeaderText = clsLanguage.langStr(654)
            .BodyText = clsLanguage.langStr(655)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWTracesFilter_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Traces_16x16_Filter"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnTraces, ttTraces)
        btnPads.Text = clsLanguage.langStr(593)
        If UseNewIcons Then
            btnPads.Image = CType(rm.GetObject("I_CWPadsFilter_20"), System.Drawing.Image)
        Else
            btnPads.Image = CType(rm.GetObject("Pads_16x16_Filter"), System.Drawing.Image)
        End If
        Dim ttPads As New SuperTooltipInfo
        SetTooltipFooter(ttPads)
        With ttPads
            .HeaderText = clsLanguage.langStr(656)
            .BodyText = clsLanguage.langStr(657)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWPadsFilter_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Pads_16x16_Filter"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnPads, ttPads)
        btnFilledAreas.Text = clsLanguage.langStr(594)
        If UseNewIcons Then
            btnFilledAreas.Image = CType(rm.GetObject("I_CWFilledAreasFilter_20"), System.Drawing.Image)
        Else
            btnFilledAreas.Image = CType(rm.GetObject("Filled_Areas_16x16_Filter"), System.Drawing.Image)
        End If
        Dim ttFilledAreas As New SuperTooltipInfo
        SetTooltipFooter(ttFilledAreas)
        With ttFilledAreas
            .HeaderText = clsLanguage.langStr(662)
            .BodyText = clsLanguage.langStr(663)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWFilledAreasFilter_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Filled_Areas_16x16_Filter"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnFilledAreas, ttFilledAreas)
        ' Vias use strings in the 1500 range throughout: caption 1508 here, tooltip 1552/1553, and
        ' the show-button tooltip 1509/1511 further down.
        btnVias.Text = clsLanguage.langStr(1508)
        If UseNewIcons Then
            btnVias.Image = CType(rm.GetObject("I_CWViasFilter_20"), System.Drawing.Image)
        Else
            btnVias.Image = CType(rm.GetObject("Vias_Filtered_16x16"), System.Drawing.Image)
        End If
        Dim ttVias As New SuperTooltipInfo
        SetTooltipFooter(ttVias)
        With ttVias
            .HeaderText = clsLanguage.langStr(1552)
            .BodyText = clsLanguage.langStr(1553)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWViasFilter_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Vias_Filtered_16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnVias, ttVias)
        ' btnOutlines carries the keepout caption 624 and keepout images. btnSelKeepouts and
        ' btnShowKeepouts reuse 624 below.
        btnOutlines.Text = clsLanguage.langStr(624)
        If UseNewIcons Then
            btnOutlines.Image = CType(rm.GetObject("I_CWKeepoutFilter_20"), System.Drawing.Image)
        Else
            btnOutlines.Image = CType(rm.GetObject("Keepout_16x16_Filter"), System.Drawing.Image)
        End If
        Dim ttOutlines As New SuperTooltipInfo
        SetTooltipFooter(ttOutlines)
        With ttOutlines
            .HeaderText = clsLanguage.langStr(658)
            .BodyText = clsLanguage.langStr(659)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWKeepoutFilter_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Keepout_16x16_Filter"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnOutlines, ttOutlines)
        ' Notes take caption 595, which btnShowNotes reuses. The show-button tooltip for notes
        ' uses 690/691 instead.
        btnNotes.Text = clsLanguage.langStr(595)
        If UseNewIcons Then
            btnNotes.Image = CType(rm.GetObject("I_CWTextFilter_20"), System.Drawing.Image)
        Else
            btnNotes.Image = CType(rm.GetObject("Text_16x16_Filter"), System.Drawing.Image)
        End If
        Dim ttNotes As New SuperTooltipInfo
        SetTooltipFooter(ttNotes)
        With ttNotes
            .HeaderText = clsLanguage.langStr(660)
            .BodyText = clsLanguage.langStr(661)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWTextFilter_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Text_16x16_Filter"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnNotes, ttNotes)
        ' rbFilterSettings holds the import and export buttons. SetToolbars enables both only
        ' while no ECAD-owned revision needs rebuilding, and disables both when no document is
        ' open.
        rbFilterSettings.Text = clsLanguage.langStr(625)
        btnImportFilters.Text = clsLanguage.langStr(626)
        If UseNewIcons Then
            btnImportFilters.Image = CType(rm.GetObject("I_CWOpenFilters_20"), System.Drawing.Image)
        Else
            btnImportFilters.Image = CType(rm.GetObject("Open_Filters_16x16"), System.Drawing.Image)
        End If
        Dim ttImportFilters As New SuperTooltipInfo
        SetTooltipFooter(ttImportFilters)
        With ttImportFilters
            ' The tooltip header reuses caption string 626, so changing that entry changes both
            ' the button and its tooltip.
            .HeaderText = clsLanguage.langStr(626)
            .BodyText = clsLanguage.langStr(665)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWOpenFilters_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Open_Filters_16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnImportFilters, ttImportFilters)
        ' Export follows the same steps as Import, with caption 627 and body 666 in place of 626
        ' and 665.
        btnExportFilters.Text = clsLanguage.langStr(627)
        If UseNewIcons Then
            btnExportFilters.Image = CType(rm.GetObject("I_CWSaveFilters_20"), System.Drawing.Image)
        Else
            btnExportFilters.Image = CType(rm.GetObject("Save_Filters_16x16"), System.Drawing.Image)
        End If
        Dim ttExportFilters As New SuperTooltipInfo
        SetTooltipFooter(ttExportFilters)
        With ttExportFilters
            ' The tooltip header reuses caption string 627.
            .HeaderText = clsLanguage.langStr(627)
            .BodyText = clsLanguage.langStr(666)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWSaveFilters_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Save_Filters_16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnExportFilters, ttExportFilters)
        ' SetToolbars hides rbLibrary for the Viewer and Translator app types. Its caption is
        ' still set here in every mode, so it is ready if the group is shown.
        rbLibrary.Text = clsLanguage.langStr(628)
        ' The group and its button share string 628, so they always show the same text.
        btnLibrary.Text = clsLanguage.langStr(628)
        If UseNewIcons Then
            btnLibrary.Image = CType(rm.GetObject("I_Library_20"), System.Drawing.Image)
        Else
            btnLibrary.Image = CType(rm.GetObject("Library_16x16"), System.Drawing.Image)
        End If
        Dim ttLibrary As New SuperTooltipInfo
        SetTooltipFooter(ttLibrary)
        With ttLibrary
            .HeaderText = clsLanguage.langStr(628)
            .BodyText = clsLanguage.langStr(667)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_Library_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Library_16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnLibrary, ttLibrary)
        ' String 167 here is the first of five uses of the same entry in this method.
        rbProperties.Text = clsLanguage.langStr(167)
        ' The group, the button and the tooltip header all use string 167. The Properties bar and
        ' dock item at the end use it too.
        btnProperties.Text = clsLanguage.langStr(167)
        If UseNewIcons Then
            btnProperties.Image = CType(rm.GetObject("Properties_20"), System.Drawing.Image)
        Else
            btnProperties.Image = CType(rm.GetObject("Properties"), System.Drawing.Image)
        End If
        Dim ttProperties As New SuperTooltipInfo
        SetTooltipFooter(ttProperties)
        With ttProperties
            .HeaderText = clsLanguage.langStr(167)
            ' Body 1320 is the only Properties string not shared with the group or bar captions.
            .BodyText = clsLanguage.langStr(1320)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("Properties_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Properties"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnProperties, ttProperties)
        ' SetToolbars enables btnCompare only when exactly two windows are open with a document.
        rbCompare.Text = clsLanguage.langStr(629)
        ' The group, the button, the tooltip header and the Compare bar caption below all use
        ' string 629.
        btnCompare.Text = clsLanguage.langStr(629)
        If UseNewIcons Then
            btnCompare.Image = CType(rm.GetObject("Compare_20"), System.Drawing.Image)
        Else
            btnCompare.Image = CType(rm.GetObject("Compare_16x16"), System.Drawing.Image)
        End If
        Dim ttCompare As New SuperTooltipInfo
        SetTooltipFooter(ttCompare)
        With ttCompare
            .HeaderText = clsLanguage.langStr(629)
            .BodyText = clsLanguage.langStr(668)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("Compare_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Compare_16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnCompare, ttCompare)
        ' Caption 630 set here is the text measured below to size this group, so the width check
        ' has to come after this line.
        rbSolidWorks.Text = clsLanguage.langStr(630)
        ' The header repeats caption 631. SetToolbars disables this button while any ECAD-owned
        ' revision needs rebuilding.
        btnToCAD.Text = clsLanguage.langStr(631)
        If UseNewIcons Then
            ' Resource names built with strOEM need both a plain entry and an "_OEM" entry,
            ' because either one can be requested depending on OEMName.
            btnToCAD.Image = CType(rm.GetObject("I_BuildSWAssembly_20" & strOEM), System.Drawing.Image)
        Else
            ' Example: when OEMName is anything other than "SolidWorks", the classic image is read
            ' from "To_SW_OEM". When it is exactly "SolidWorks", it is read from "To_SW".
            btnToCAD.Image = CType(rm.GetObject("To_SW" & strOEM), System.Drawing.Image)
        End If
        Dim ttToCAD As New SuperTooltipInfo
        SetTooltipFooter(ttToCAD)
        With ttToCAD
            .HeaderText = clsLanguage.langStr(631)
            .BodyText = clsLanguage.langStr(1114)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_BuildSWAssembly_20" & strOEM), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("To_SW" & strOEM), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnToCAD, ttToCAD)
        ' btnFromCAD follows the same OEM naming as btnToCAD, with caption 632 and body 670.
        btnFromCAD.Text = clsLanguage.langStr(632)
        If UseNewIcons Then
            btnFromCAD.Image = CType(rm.GetObject("I_CWFromSW_20" & strOEM), System.Drawing.Image)
        Else
            btnFromCAD.Image = CType(rm.GetObject("From_SW" & strOEM), System.Drawing.Image)
        End If

        Dim ttFromCAD As New SuperTooltipInfo
        SetTooltipFooter(ttFromCAD)
        With ttFromCAD
            .HeaderText = clsLanguage.langStr(632)
            .BodyText = clsLanguage.langStr(670)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWFromSW_20" & strOEM), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("From_SW" & strOEM), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnFromCAD, ttFromCAD)

        btnToBMPart.Text = clsLanguage.langStr(2301)
        If UseNewIcons Then
            btnToBMPart.Image = CType(rm.GetObject("I_BuildSWPart_20" & strOEM), System.Drawing.Image)
        Else
            ' The classic image of btnToBMPart is the same "From_SW" resource as btnFromCAD, so in
            ' classic mode the two buttons show one picture. SetToolbars enables this button only
            ' for .emn, .brd, .bdf and .idb files.
            btnToBMPart.Image = CType(rm.GetObject("From_SW" & strOEM), System.Drawing.Image)
        End If

        Dim ttToBMPart As New SuperTooltipInfo
        SetTooltipFooter(ttToBMPart)
        With ttToBMPart
            .HeaderText = clsLanguage.langStr(2301)
            .BodyText = clsLanguage.langStr(2302)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_BuildSWPart_20" & strOEM), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("From_SW" & strOEM), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnToBMPart, ttToBMPart)

        ' This widens the group to fit its translated caption plus a 32-pixel margin, measured in
        ' the form's font. Example: a caption 150 pixels wide gives a MinimumSize of 182 x 0 when
        ' the group is narrower than 182, and a group already 200 wide is left alone. A zero
        ' height leaves the height unconstrained, and this step only ever raises the minimum
        ' width.
        Dim textWidth As Integer = TextRenderer.MeasureText(rbSolidWorks.Text, Me.Font).Width
        If rbSolidWorks.Width < textWidth + 32 Then
            rbSolidWorks.MinimumSize = New Size(textWidth + 32, 0)
        End If

        ' preview tab:
        rbPreview.Text = clsLanguage.langStr(622)
        ' Caption 1080 also heads the tooltip. Bodies 671 to 675 serve the preview-tab buttons in
        ' order.
        btnZoomExtents.Text = clsLanguage.langStr(1080)
        If UseNewIcons Then
            ' The button image takes the OEM suffix, but the tooltip body image below loads the
            ' plain name. With strOEM set to "_OEM", the button shows "Zoom_Extent_SW2005_20_OEM"
            ' while its tooltip shows "Zoom_Extent_SW2005_20". The zoom window, zoom, pan, top and
            ' bottom buttons follow the same split.
            btnZoomExtents.Image = CType(rm.GetObject("Zoom_Extent_SW2005_20" & strOEM), System.Drawing.Image)
        Else
            btnZoomExtents.Image = CType(rm.GetObject("Zoom_Extent_SW2005" & strOEM), System.Drawing.Image)
        End If
        Dim ttZoomExtents As New SuperTooltipInfo
        SetTooltipFooter(ttZoomExtents)
        With ttZoomExtents
            .HeaderText = clsLanguage.langStr(1080)
            .BodyText = clsLanguage.langStr(671)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("Zoom_Extent_SW2005_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Zoom_Extent_SW2005"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnZoomExtents, ttZoomExtents)
        ' In SetPreviewToolbars, zoom window is the mode checked for PanMode 3.
        btnZoomWindow.Text = clsLanguage.langStr(1081)
        If UseNewIcons Then
            btnZoomWindow.Image = CType(rm.GetObject("Zoom_Window_20" & strOEM), System.Drawing.Image)
        Else
            btnZoomWindow.Image = CType(rm.GetObject("Zoom_Window" & strOEM), System.Drawing.Image)
        End If
        Dim ttZoomWindow As New SuperTooltipInfo
        SetTooltipFooter(ttZoomWindow)
        With ttZoomWindow
            .HeaderText = clsLanguage.langStr(1081)
            .BodyText = clsLanguage.langStr(672)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("Zoom_Window_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Zoom_Window"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnZoomWindow, ttZoomWindow)
        ' Zoom is the mode checked for PanMode 2 in SetPreviewToolbars. Its caption 635 is also
        ' the tooltip header.
        btnZoom.Text = clsLanguage.langStr(635)
        If UseNewIcons Then
            btnZoom.Image = CType(rm.GetObject("Zoom_In_Out_20" & strOEM), System.Drawing.Image)
        Else
            btnZoom.Image = CType(rm.GetObject("Zoom_In_Out" & strOEM), System.Drawing.Image)
        End If
        Dim ttZoom As New SuperTooltipInfo
        SetTooltipFooter(ttZoom)
        With ttZoom
            .HeaderText = clsLanguage.langStr(635)
            .BodyText = clsLanguage.langStr(673)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("Zoom_In_Out_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Zoom_In_Out"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnZoom, ttZoom)
        ' Pan is the mode checked for PanMode 1 in SetPreviewToolbars.
        btnPan.Text = clsLanguage.langStr(636)
        If UseNewIcons Then
            btnPan.Image = CType(rm.GetObject("Pan_20" & strOEM), System.Drawing.Image)
        Else
            btnPan.Image = CType(rm.GetObject("Pan" & strOEM), System.Drawing.Image)
        End If
        Dim ttPan As New SuperTooltipInfo
        SetTooltipFooter(ttPan)
        With ttPan
            .HeaderText = clsLanguage.langStr(636)
            .BodyText = clsLanguage.langStr(674)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("Pan_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Pan"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnPan, ttPan)
        ' SetToolbars checks top and bottom view opposite each other. Their tooltips differ in
        ' header (637 and 638) but share body 675.
        btnTopView.Text = clsLanguage.langStr(637)
        If UseNewIcons Then
            btnTopView.Image = CType(rm.GetObject("I_ViewOrientTop_20" & strOEM), System.Drawing.Image)
        Else
            btnTopView.Image = CType(rm.GetObject("Top" & strOEM), System.Drawing.Image)
        End If
        Dim ttTopView As New SuperTooltipInfo
        SetTooltipFooter(ttTopView)
        With ttTopView
            .HeaderText = clsLanguage.langStr(637)
            .BodyText = clsLanguage.langStr(675)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_ViewOrientTop_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Top"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnTopView, ttTopView)
        ' SetToolbars checks this button exactly when objChildForm is not showing the top.
        btnBottomView.Text = clsLanguage.langStr(638)
        If UseNewIcons Then
            btnBottomView.Image = CType(rm.GetObject("I_ViewOrientBottom_20" & strOEM), System.Drawing.Image)
        Else
            btnBottomView.Image = CType(rm.GetObject("Bottom" & strOEM), System.Drawing.Image)
        End If
        Dim ttBottomView As New SuperTooltipInfo
        SetTooltipFooter(ttBottomView)
        With ttBottomView
            .HeaderText = clsLanguage.langStr(638)
            ' Body 675 is the same string as in the top-view tooltip, so only the header tells the
            ' two tooltips apart.
            .BodyText = clsLanguage.langStr(675)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_ViewOrientBottom_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Bottom"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnBottomView, ttBottomView)

        ' select filters tab:
        rbSelectFilter.Text = clsLanguage.langStr(2003)
        ' In classic mode the select buttons keep the icons they already have. The new style
        ' replaces them as an Icon rather than as an Image.
        btnSelComps.Text = clsLanguage.langStr(581)
        ' In classic mode only the captions of the select buttons change. Each Icon assignment
        ' below runs only under the new style.
        If UseNewIcons Then
            ' The cast needs the returned object to be an Icon or Nothing. An object of another
            ' type stored under this name would throw InvalidCastException here. The select
            ' buttons are the only ones in this method assigned an Icon.
            btnSelComps.Icon = CType(rm.GetObject("I_SelectChip"), System.Drawing.Icon)
        End If
        btnSelNPTH.Text = clsLanguage.langStr(580)
        If UseNewIcons Then
            btnSelNPTH.Icon = CType(rm.GetObject("I_SelectNonPlatedHoles"), System.Drawing.Icon)
        End If
        btnSelPTH.Text = clsLanguage.langStr(579)
        If UseNewIcons Then
            btnSelPTH.Icon = CType(rm.GetObject("I_SelectPlatedHoles"), System.Drawing.Icon)
        End If
        btnSelTraces.Text = clsLanguage.langStr(592)
        If UseNewIcons Then
            btnSelTraces.Icon = CType(rm.GetObject("I_SelectTraces"), System.Drawing.Icon)
        End If
        btnSelPads.Text = clsLanguage.langStr(593)
        If UseNewIcons Then
            btnSelPads.Icon = CType(rm.GetObject("I_SelectPads"), System.Drawing.Icon)
        End If
        btnSelFilledAreas.Text = clsLanguage.langStr(594)
        If UseNewIcons Then
            btnSelFilledAreas.Icon = CType(rm.GetObject("I_SelectFilledAreas"), System.Drawing.Icon)
        End If
        btnSelVias.Text = clsLanguage.langStr(1508)
        If UseNewIcons Then
            btnSelVias.Icon = CType(rm.GetObject("I_SelectVias"), System.Drawing.Icon)
        End If
        btnSelKeepouts.Text = clsLanguage.langStr(624)
        If UseNewIcons Then
            btnSelKeepouts.Icon = CType(rm.GetObject("I_SelectKeepout"), System.Drawing.Icon)
        End If

        ' Each select button takes its own consecutive pair of numbers, 2004/2005 through
        ' 2018/2019, in the same order as the captions above.
        AddTooltip(btnSelComps, 2004, 2005)
        AddTooltip(btnSelNPTH, 2006, 2007)
        AddTooltip(btnSelPTH, 2008, 2009)
        AddTooltip(btnSelTraces, 2010, 2011)
        AddTooltip(btnSelPads, 2012, 2013)
        AddTooltip(btnSelFilledAreas, 2014, 2015)
        AddTooltip(btnSelVias, 2016, 2017)
        AddTooltip(btnSelKeepouts, 2018, 2019)

        ' rbShow holds the visibility toggles whose Checked states SetToolbars copies from
        ' objChildForm.
        rbShow.Text = clsLanguage.langStr(639)
        ' The show buttons' tooltips use their own strings rather than the caption. Components use
        ' 676/677, and each later button adds two, through 696/697 for reference designators. Vias
        ' and layers instead take strings in the 1500 range.
        btnShowComponents.Text = clsLanguage.langStr(581)
        If UseNewIcons Then
            btnShowComponents.Image = CType(rm.GetObject("I_CWChip_20"), System.Drawing.Image)
        Else
            btnShowComponents.Image = CType(rm.GetObject("Chip16x16"), System.Drawing.Image)
        End If
        Dim ttShowComponents As New SuperTooltipInfo
        SetTooltipFooter(ttShowComponents)
        With ttShowComponents
            .HeaderText = clsLanguage.langStr(676)
            .BodyText = clsLanguage.langStr(677)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWChip_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Chip16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnShowComponents, ttShowComponents)
        btnShowNonPlatedHoles.Text = clsLanguage.langStr(580)
        If UseNewIcons Then
            ' I_CWNonPlatedHoles_20 is the same resource placed at key 6 of ilListView above.
            btnShowNonPlatedHoles.Image = CType(rm.GetObject("I_CWNonPlatedHoles_20"), System.Drawing.Image)
        Else
            btnShowNonPlatedHoles.Image = CType(rm.GetObject("NonPlatedHoles_16x16"), System.Drawing.Image)
        End If
        Dim ttShowNonPlatedHoles As New SuperTooltipInfo
        SetTooltipFooter(ttShowNonPlatedHoles)
        With ttShowNonPlatedHoles
            .HeaderText = clsLanguage.langStr(678)
            .BodyText = clsLanguage.langStr(679)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWNonPlatedHoles_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("NonPlatedHoles_16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnShowNonPlatedHoles, ttShowNonPlatedHoles)
        btnShowPlatedHoles.Text = clsLanguage.langStr(579)
        If UseNewIcons Then
            ' Key 18 of ilListView holds this same I_CWPlatedHoles_20 resource.
            btnShowPlatedHoles.Image = CType(rm.GetObject("I_CWPlatedHoles_20"), System.Drawing.Image)
        Else
            btnShowPlatedHoles.Image = CType(rm.GetObject("PlatedHoles_16x16"), System.Drawing.Image)
        End If
        Dim ttShowPlatedHoles As New SuperTooltipInfo
        SetTooltipFooter(ttShowPlatedHoles)
        With ttShowPlatedHoles
            .HeaderText = clsLanguage.langStr(680)
            .BodyText = clsLanguage.langStr(681)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWPlatedHoles_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("PlatedHoles_16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnShowPlatedHoles, ttShowPlatedHoles)
        btnShowTraces.Text = clsLanguage.langStr(592)
        If UseNewIcons Then
            ' Key 22 of ilListView holds this same I_CWTraces_20 resource.
            btnShowTraces.Image = CType(rm.GetObject("I_CWTraces_20"), System.Drawing.Image)
        Else
            btnShowTraces.Image = CType(rm.GetObject("Traces_16x16"), System.Drawing.Image)
        End If
        Dim ttShowTraces As New SuperTooltipInfo
        SetTooltipFooter(ttShowTraces)
        With ttShowTraces
            .HeaderText = clsLanguage.langStr(682)
            .BodyText = clsLanguage.langStr(683)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWTraces_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Traces_16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnShowTraces, ttShowTraces)
        btnShowPads.Text = clsLanguage.langStr(593)
        If UseNewIcons Then
            ' Key 20 of ilListView holds this same I_CWPads_20 resource.
            btnShowPads.Image = CType(rm.GetObject("I_CWPads_20"), System.Drawing.Image)
        Else
            btnShowPads.Image = CType(rm.GetObject("Pads_16x16"), System.Drawing.Image)
        End If
        Dim ttShowPads As New SuperTooltipInfo
        SetTooltipFooter(ttShowPads)
        With ttShowPads
            .HeaderText = clsLanguage.langStr(684)
            .BodyText = clsLanguage.langStr(685)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWPads_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Pads_16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnShowPads, ttShowPads)
        btnShowFilledAreas.Text = clsLanguage.langStr(594)
        If UseNewIcons Then
            ' Key 21 of ilListView holds this same I_CWFilledAreas_20 resource.
            btnShowFilledAreas.Image = CType(rm.GetObject("I_CWFilledAreas_20"), System.Drawing.Image)
        Else
            btnShowFilledAreas.Image = CType(rm.GetObject("Filled_Areas_16x16"), System.Drawing.Image)
        End If
        Dim ttShowFilledAreas As New SuperTooltipInfo
        SetTooltipFooter(ttShowFilledAreas)
        With ttShowFilledAreas
            .HeaderText = clsLanguage.langStr(686)
            .BodyText = clsLanguage.langStr(687)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWFilledAreas_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Filled_Areas_16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnShowFilledAreas, ttShowFilledAreas)
        btnShowKeepouts.Text = clsLanguage.langStr(624)
        If UseNewIcons Then
            ' Key 19 of ilListView holds this same I_CWKeepout_20 resource.
            btnShowKeepouts.Image = CType(rm.GetObject("I_CWKeepout_20"), System.Drawing.Image)
        Else
            btnShowKeepouts.Image = CType(rm.GetObject("Keepout_16x16"), System.Drawing.Image)
        End If
        Dim ttShowKeepouts As New SuperTooltipInfo
        SetTooltipFooter(ttShowKeepouts)
        With ttShowKeepouts
            .HeaderText = clsLanguage.langStr(688)
            .BodyText = clsLanguage.langStr(689)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWKeepout_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Keepout_16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnShowKeepouts, ttShowKeepouts)
        btnShowVias.Text = clsLanguage.langStr(1508)
        If UseNewIcons Then
            btnShowVias.Image = CType(rm.GetObject("I_CWVias_20"), System.Drawing.Image)
        Else
            btnShowVias.Image = CType(rm.GetObject("Vias_16x16"), System.Drawing.Image)
        End If
        Dim ttShowVias As New SuperTooltipInfo
        SetTooltipFooter(ttShowVias)
        With ttShowVias
            ' Vias and layers interleave their strings. Vias take header 1509 and body 1511, and
            ' layers take 1510 and 1512, so neither pair is consecutive.
            .HeaderText = clsLanguage.langStr(1509)
            .BodyText = clsLanguage.langStr(1511)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWVias_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Vias_16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnShowVias, ttShowVias)
        ' Caption 1503 labels the layer toggle. SetToolbars enables it only when the board has
        ' more than one layer.
        btnShowLayers.Text = clsLanguage.langStr(1503)
        If UseNewIcons Then
            btnShowLayers.Image = CType(rm.GetObject("I_CWLayers_20"), System.Drawing.Image)
        Else
            btnShowLayers.Image = CType(rm.GetObject("Layers16x16"), System.Drawing.Image)
        End If
        Dim ttShowLayers As New SuperTooltipInfo
        SetTooltipFooter(ttShowLayers)
        With ttShowLayers
            .HeaderText = clsLanguage.langStr(1510)
            .BodyText = clsLanguage.langStr(1512)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWLayers_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Layers16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnShowLayers, ttShowLayers)
        btnShowNotes.Text = clsLanguage.langStr(595)
        If UseNewIcons Then
            btnShowNotes.Image = CType(rm.GetObject("I_CWText_20"), System.Drawing.Image)
        Else
            btnShowNotes.Image = CType(rm.GetObject("Text_16x16"), System.Drawing.Image)
        End If
        Dim ttShowNotes As New SuperTooltipInfo
        SetTooltipFooter(ttShowNotes)
        With ttShowNotes
            .HeaderText = clsLanguage.langStr(690)
            .BodyText = clsLanguage.langStr(691)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWText_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Text_16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnShowNotes, ttShowNotes)
        ' btnShowFiltered, btnShowOrigins and btnShowRefDes take captions 640, 641 and 642.
        ' SetToolbars enables these three whenever a document is open, whatever the board
        ' contains.
        btnShowFiltered.Text = clsLanguage.langStr(640)
        If UseNewIcons Then
            btnShowFiltered.Image = CType(rm.GetObject("Filter_20"), System.Drawing.Image)
        Else
            btnShowFiltered.Image = CType(rm.GetObject("Filter_16x16"), System.Drawing.Image)
        End If
        Dim ttShowFiltered As New SuperTooltipInfo
        SetTooltipFooter(ttShowFiltered)
        With ttShowFiltered
            .HeaderText = clsLanguage.langStr(692)
            .BodyText = clsLanguage.langStr(693)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("Filter_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Filter_16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnShowFiltered, ttShowFiltered)
        btnShowOrigins.Text = clsLanguage.langStr(641)
        If UseNewIcons Then
            btnShowOrigins.Image = CType(rm.GetObject("I_CWOrigins_20"), System.Drawing.Image)
        Else
            btnShowOrigins.Image = CType(rm.GetObject("Origins16x16"), System.Drawing.Image)
        End If
        Dim ttShowOrigins As New SuperTooltipInfo
        SetTooltipFooter(ttShowOrigins)
        With ttShowOrigins
            .HeaderText = clsLanguage.langStr(694)
            .BodyText = clsLanguage.langStr(695)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWOrigins_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Origins16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnShowOrigins, ttShowOrigins)
        btnShowRefDes.Text = clsLanguage.langStr(642)
        If UseNewIcons Then
            btnShowRefDes.Image = CType(rm.GetObject("I_CWRefDes_20"), System.Drawing.Image)
        Else
            btnShowRefDes.Image = CType(rm.GetObject("RefDes"), System.Drawing.Image)
        End If
        Dim ttShowRefDes As New SuperTooltipInfo
        SetTooltipFooter(ttShowRefDes)
        With ttShowRefDes
            .HeaderText = clsLanguage.langStr(696)
            .BodyText = clsLanguage.langStr(697)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWRefDes_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("RefDes"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnShowRefDes, ttShowRefDes)
        ' Redraw's tooltip pair 698/699 continues the show-button sequence right after reference
        ' designators. SetToolbars enables it exactly when a document is open.
        btnRedraw.Text = clsLanguage.langStr(643)
        If UseNewIcons Then
            btnRedraw.Image = CType(rm.GetObject("Redraw_20"), System.Drawing.Image)
        Else
            btnRedraw.Image = CType(rm.GetObject("Redraw"), System.Drawing.Image)
        End If
        Dim ttRedraw As New SuperTooltipInfo
        SetTooltipFooter(ttRedraw)
        With ttRedraw
            .HeaderText = clsLanguage.langStr(698)
            .BodyText = clsLanguage.langStr(699)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("Redraw_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Redraw"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnRedraw, ttRedraw)

        ' Captions 645 to 647 of the window-arrangement buttons double as their tooltip headers,
        ' with bodies 700 to 702. SetToolbars enables all three only when more than one window is
        ' open.
        rbWindows.Text = clsLanguage.langStr(644)
        btnHorizontal.Text = clsLanguage.langStr(645)
        If UseNewIcons Then
            btnHorizontal.Image = CType(rm.GetObject("Tile_Horizontal_20"), System.Drawing.Image)
        Else
            btnHorizontal.Image = CType(rm.GetObject("Tile_Horizontal"), System.Drawing.Image)
        End If
        Dim ttHorizontal As New SuperTooltipInfo
        SetTooltipFooter(ttHorizontal)
        With ttHorizontal
            .HeaderText = clsLanguage.langStr(645)
            .BodyText = clsLanguage.langStr(700)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("Tile_Horizontal_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Tile_Horizontal"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnHorizontal, ttHorizontal)
        btnVertical.Text = clsLanguage.langStr(646)
        If UseNewIcons Then
            btnVertical.Image = CType(rm.GetObject("Tile_Vertical_20"), System.Drawing.Image)
        Else
            btnVertical.Image = CType(rm.GetObject("Tile_Vertical"), System.Drawing.Image)
        End If
        Dim ttVertical As New SuperTooltipInfo
        SetTooltipFooter(ttVertical)
        With ttVertical
            .HeaderText = clsLanguage.langStr(646)
            .BodyText = clsLanguage.langStr(701)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("Tile_Vertical_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Tile_Vertical"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnVertical, ttVertical)
        btnArrange.Text = clsLanguage.langStr(647)
        If UseNewIcons Then
            btnArrange.Image = CType(rm.GetObject("I_CWTileCascade_20"), System.Drawing.Image)
        Else
            btnArrange.Image = CType(rm.GetObject("Tile_Cascade"), System.Drawing.Image)
        End If
        Dim ttArrange As New SuperTooltipInfo
        SetTooltipFooter(ttArrange)
        With ttArrange
            .HeaderText = clsLanguage.langStr(647)
            .BodyText = clsLanguage.langStr(702)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWTileCascade_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Tile_Cascade"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnArrange, ttArrange)

        ' This shares string 1332 with the Changes tab caption set at the top.
        rbChanges.Text = clsLanguage.langStr(1332)
        ' String 1363 is also the caption of the first tvProgress column at the end.
        rbMessages.Text = clsLanguage.langStr(1363)

        ' Sync commands
        btnSync.Text = clsLanguage.langStr(1345)
        ' SetToolbars sets btnSync's enabled state from ReadyToSync, but only while the Changes
        ' tab is visible.
        If UseNewIcons Then
            btnSync.Image = CType(rm.GetObject("I_CWSync3_20"), System.Drawing.Image)
        Else
            btnSync.Image = CType(rm.GetObject("Sync3_16x16"), System.Drawing.Image)
        End If
        Dim ttSync As New SuperTooltipInfo
        SetTooltipFooter(ttSync)
        With ttSync
            .HeaderText = clsLanguage.langStr(1345)
            .BodyText = clsLanguage.langStr(1323)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWSync3_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Sync3_16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnSync, ttSync)
        ' The inbox image is reset to the plain icon here. SetEDMDMailIcons, run from SetToolbars
        ' when EDMD is in use, may swap it for the "new" icon. Calling this method after
        ' SetToolbars therefore shows the plain icon until SetToolbars runs again.
        btnInbox.Text = clsLanguage.langStr(1334)
        If UseNewIcons Then
            btnInbox.Image = CType(rm.GetObject("I_CWInbox_20"), System.Drawing.Image)
        Else
            btnInbox.Image = CType(rm.GetObject("Inbox_16x16"), System.Drawing.Image)
        End If
        Dim ttInbox As New SuperTooltipInfo
        SetTooltipFooter(ttInbox)
        With ttInbox
            .HeaderText = clsLanguage.langStr(1334)
            .BodyText = clsLanguage.langStr(1336)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWInbox_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Inbox_16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnInbox, ttInbox)
        ' Sent items are reset the same way, and SetEDMDMailIcons may again replace this image on
        ' its next run.
        btnSentItems.Text = clsLanguage.langStr(1335)
        If UseNewIcons Then
            btnSentItems.Image = CType(rm.GetObject("I_CWSentItems_20"), System.Drawing.Image)
        Else
            btnSentItems.Image = CType(rm.GetObject("Sent_Items_16x16"), System.Drawing.Image)
        End If
        Dim ttSentItems As New SuperTooltipInfo
        SetTooltipFooter(ttSentItems)
        With ttSentItems
            .HeaderText = clsLanguage.langStr(1335)
            .BodyText = clsLanguage.langStr(1337)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_CWSentItems_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Sent_Items_16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnSentItems, ttSentItems)

        ' Help button
        Dim ttHelp As New SuperTooltipInfo
        With ttHelp
            ' The color is given as the raw value 18 of eTooltipColor, so it depends on the
            ' numeric order of that enum's members. Unlike the ribbon buttons above,
            ' SetTooltipFooter is not called for this tooltip.
            .Color = CType(18, eTooltipColor)
            ' Header 703 and body 704. No footer is set on this tooltip, so it carries no
            ' online-help footer text or image.
            .HeaderText = clsLanguage.langStr(703)
            .BodyText = clsLanguage.langStr(704)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("Help_20"), System.Drawing.Image)
                ' btnHelp.Image has no leading dot, so it is set on the button and not on ttHelp,
                ' even though it sits inside the With block.
                btnHelp.Image = CType(rm.GetObject("Help_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Help_16x16"), System.Drawing.Image)
                btnHelp.Image = CType(rm.GetObject("Help_16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnHelp, ttHelp)
        ' load/Open, save buttons
        Dim ttOpen As New SuperTooltipInfo
        ' The Open tooltip uses header 705 and body 481, the same two strings btnOpenMain's
        ' tooltip uses below.
        SetTooltipFooter(ttOpen)
        With ttOpen
            .HeaderText = clsLanguage.langStr(705)
            .BodyText = clsLanguage.langStr(481)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("Open_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Open_16x16"), System.Drawing.Image)
            End If
        End With
        ' btnOpen gets its tooltip here, while its caption and image are set further down. The
        ' tooltip carries its own body image, so it does not rely on the button image set later.
        SuperTooltip1.SetSuperTooltip(btnOpen, ttOpen)
        Dim ttSave As New SuperTooltipInfo
        SetTooltipFooter(ttSave)
        With ttSave
            .HeaderText = clsLanguage.langStr(706)
            .BodyText = clsLanguage.langStr(707)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("Save_20"), System.Drawing.Image)
                ' btnSave.Image is assigned here and again with the same resource in the
                ' express-toolbar part below, so the later line decides what shows.
                btnSave.Image = CType(rm.GetObject("Save_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Save_16x16"), System.Drawing.Image)
                btnSave.Image = CType(rm.GetObject("Save_16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnSave, ttSave)

        ' btnOpenMain and btnOpen carry different captions, 708 and 1026, while their tooltips are
        ' identical.
        btnOpenMain.Text = clsLanguage.langStr(708)
        If UseNewIcons Then
            btnOpenMain.Image = CType(rm.GetObject("Open_20"), System.Drawing.Image)
        Else
            btnOpenMain.Image = CType(rm.GetObject("Open_16x16"), System.Drawing.Image)
        End If
        Dim ttOpenMain As New SuperTooltipInfo
        SetTooltipFooter(ttOpenMain)
        With ttOpenMain
            ' This uses the same header and body strings as the Open tooltip above, so both show
            ' identical text.
            .HeaderText = clsLanguage.langStr(705)
            .BodyText = clsLanguage.langStr(481)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("Open_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Open_16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnOpenMain, ttOpenMain)
        ' btnSaveMain takes caption 709, and btnSave takes 1027 below. SetToolbars hides
        ' btnSaveMain in Viewer mode, whatever caption is set here.
        btnSaveMain.Text = clsLanguage.langStr(709)
        If UseNewIcons Then
            btnSaveMain.Image = CType(rm.GetObject("Save_20"), System.Drawing.Image)
        Else
            btnSaveMain.Image = CType(rm.GetObject("Save_16x16"), System.Drawing.Image)
        End If
        Dim ttSaveMain As New SuperTooltipInfo
        SetTooltipFooter(ttSaveMain)
        With ttSaveMain
            ' This uses the same header and body strings as the Save tooltip above.
            .HeaderText = clsLanguage.langStr(706)
            .BodyText = clsLanguage.langStr(707)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("Save_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Save_16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnSaveMain, ttSaveMain)
        btnSaveAs.Text = clsLanguage.langStr(710)
        If UseNewIcons Then
            ' Save As has its own images in both styles. SetToolbars hides this button in Viewer
            ' mode along with the other save buttons.
            btnSaveAs.Image = CType(rm.GetObject("I_SpaceClaim_SaveAs_20"), System.Drawing.Image)
        Else
            btnSaveAs.Image = CType(rm.GetObject("SpaceClaim_SaveAs_16x16"), System.Drawing.Image)
        End If
        Dim ttSaveAs As New SuperTooltipInfo
        SetTooltipFooter(ttSaveAs)
        With ttSaveAs
            ' The tooltip header uses string 346 rather than the button caption 710, so the two
            ' can read differently.
            .HeaderText = clsLanguage.langStr(346)
            .BodyText = clsLanguage.langStr(712)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("I_SpaceClaim_SaveAs_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("SpaceClaim_SaveAs_16x16"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnSaveAs, ttSaveAs)
        ' options:
        btnOptions.Text = clsLanguage.langStr(713)
        ' The Options caption 713 differs from its tooltip header 714, so the two strings can be
        ' translated separately.
        If UseNewIcons Then
            btnOptions.Image = CType(rm.GetObject("Options_20"), System.Drawing.Image)
        Else
            btnOptions.Image = CType(rm.GetObject("Options"), System.Drawing.Image)
        End If
        Dim ttOptions As New SuperTooltipInfo
        SetTooltipFooter(ttOptions)
        With ttOptions
            .HeaderText = clsLanguage.langStr(714)
            .BodyText = clsLanguage.langStr(715)
            If UseNewIcons Then
                .BodyImage = CType(rm.GetObject("Options_20"), System.Drawing.Image)
            Else
                .BodyImage = CType(rm.GetObject("Options"), System.Drawing.Image)
            End If
        End With
        SuperTooltip1.SetSuperTooltip(btnOptions, ttOptions)

        ' express toolbar icons:
        btnOpen.Text = clsLanguage.langStr(1026)
        ' These captions are set after the tooltips above. btnOpen's image is assigned only here,
        ' while btnSave's repeats the value assigned earlier.
        If UseNewIcons Then
            btnOpen.Image = CType(rm.GetObject("Open_20"), System.Drawing.Image)
        Else
            btnOpen.Image = CType(rm.GetObject("Open_16x16"), System.Drawing.Image)
        End If
        btnSave.Text = clsLanguage.langStr(1027)
        If UseNewIcons Then
            btnSave.Image = CType(rm.GetObject("Save_20"), System.Drawing.Image)
        Else
            btnSave.Image = CType(rm.GetObject("Save_16x16"), System.Drawing.Image)
        End If

        ' btnStart takes string 414 as plain text, unlike the markup labels that follow.
        btnStart.Text = clsLanguage.langStr(414)
        ' These captions are DotNetBar text markup, and translated strings are placed into them as
        ' they are. A translation containing markup characters such as "<" would be read as part
        ' of the markup.
        lblRecentDocuments.Text = "<b>" & clsLanguage.langStr(957) & "</b>"
        ' Caption 958 appears again in btnPrintSub below, in bold with "..." appended.
        btnPrint.Text = clsLanguage.langStr(958)

        ' In classic mode the print entries keep the images they already have, because only the
        ' new style assigns one here.
        If UseNewIcons Then
            btnPrint.Image = CType(rm.GetObject("Print_20"), System.Drawing.Image)
        End If
        ' lblPrintMenu shows 959 as plain text, without the bold markup used for
        ' lblRecentDocuments.
        lblPrintMenu.Text = clsLanguage.langStr(959)
        ' The description wraps at a fixed 170 pixels in every language; only the container width
        ' below changes per language.
        btnPrintSub.Text = "<b>" & clsLanguage.langStr(958) & "...</b><div padding=""0,0,2,0"" width=""170"">" & clsLanguage.langStr(960) & "</div>"
        If UseNewIcons Then
            btnPrintSub.Image = CType(rm.GetObject("Print_20"), System.Drawing.Image)
        End If

        ' This follows the same layout as btnPrintSub: a bold title from 961, then a 170-pixel
        ' description from 962. Page setup below uses 963 and 964 the same way.
        btnPrintPreview.Text = "<b>" & clsLanguage.langStr(961) & "</b><div padding=""0,0,2,0"" width=""170"">" & clsLanguage.langStr(962) & "</div>"
        If UseNewIcons Then
            btnPrintPreview.Image = CType(rm.GetObject("Print_Preview_20"), System.Drawing.Image)
        End If

        ' Page Setup menu entry
        btnPageSetup.Text = "<b>" & clsLanguage.langStr(963) & "</b><div padding=""0,0,2,0"" width=""170"">" & clsLanguage.langStr(964) & "</div>"
        If UseNewIcons Then
            btnPageSetup.Image = CType(rm.GetObject("Page_Setup_20"), System.Drawing.Image)
        End If
        ' btnExit takes string 965 as plain text with no markup.
        btnExit.Text = clsLanguage.langStr(965)

        ' wider print menu for Japanese and Chinese
        Dim spacer2 As Size = ItemContainerPrint.Size
        ' The match is exact and lower-case. "Or" evaluates both comparisons, which has no side
        ' effect here.
        If clsLanguage.CurrentLanguage = "japanese" Or clsLanguage.CurrentLanguage = "chinese" Then
            ' Worked: with CurrentLanguage "japanese" the minimum width becomes 340, and with
            ' "english" or any other value it becomes 280. Both leave room beyond the 170-pixel
            ' description width set in the markup above.
            spacer2.Width = 340
        Else
            spacer2.Width = 280
        End If
        ' spacer2 is a copy of a Size structure, so changing its Width does not touch
        ' ItemContainerPrint until this assignment, and the minimum height is whatever height the
        ' container had. Because the value is reassigned on every call, switching back from
        ' Japanese lowers the minimum to 280. The rbSolidWorks width, in contrast, only ever
        ' grows.
        ItemContainerPrint.MinimumSize = spacer2

        ' word Compare:
        barCompare.Text = clsLanguage.langStr(629)
        ' results list:
        lvResults.Columns(0).Text = clsLanguage.langStr(1056)
        ' lvResults must have at least three columns by this point, because the Columns indexer
        ' throws ArgumentOutOfRangeException for a missing one.
        lvResults.Columns(1).Text = clsLanguage.langStr(1057)
        ' Column 2 takes 1005, while columns 0 and 1 take 1056 and 1057.
        lvResults.Columns(2).Text = clsLanguage.langStr(1005)
        ' barProperties uses 167, the same string as rbProperties, btnProperties and its tooltip
        ' header.
        barProperties.Text = clsLanguage.langStr(167)
        barFilters.Text = clsLanguage.langStr(623)
        ' String 1133 for the progress bar is used again only by its dock item below.
        barProgress.Text = clsLanguage.langStr(1133)
        ' The dock container items repeat the bar captions (167, 623 and 1133), so each bar and
        ' its dock item show the same text.
        DockContainerItemProperties.Text = clsLanguage.langStr(167)
        DockContainerItemFilters.Text = clsLanguage.langStr(623)
        DockContainerItemProgress.Text = clsLanguage.langStr(1133)
        ' fill progress view
        tvProgress.Columns(0).Text = clsLanguage.langStr(1363)
        ' tvProgress must already have five columns, since indexes 0 to 4 are filled here.
        tvProgress.Columns(1).Text = clsLanguage.langStr(508)
        ' Captions 508, 1364, 1382 and 1383 are matched to columns by index, after 1363 in column
        ' 0. Reordering the columns would pair these captions with different columns.
        tvProgress.Columns(2).Text = clsLanguage.langStr(1364)
        tvProgress.Columns(3).Text = clsLanguage.langStr(1382)
        tvProgress.Columns(4).Text = clsLanguage.langStr(1383)
        ' 'Choose File to Compare' menu:
        mnuSaveText.Text = clsLanguage.langStr(1101)
        ' The menu entries after mnuSaveText take four consecutive strings, 1376 to 1379, in the
        ' order listed.
        mnuOpenItem.Text = clsLanguage.langStr(1376)
        mnuRemoveFromList.Text = clsLanguage.langStr(1377)
        mnuShowAll.Text = clsLanguage.langStr(1378)
        ' This is the last assignment. The method never calls SetToolbars, so enabled and checked
        ' states are left as they were before the call.
        mnuShowCurrent.Text = clsLanguage.langStr(1379)
    End Sub

End Class
