' Moves board data between the open CAD assembly and the ECAD revision history that the child
' windows keep. ImportFromCAD and UpdateAssembly both read the assembly through GetobjECADfromSW
' and run it through the shared objCompare against a child window's latest revision. They then
' either record the differences as a revision or push them into the CAD model.
' OpenReferencedECADFile links the active CAD document to its EDMD source through the
' CW_SourceFile custom property, which UpdateAssembly also rewrites. ApplyBoardUpdate and
' ApplyComponentUpdate apply one board or component-instance change to the model, rebuilding and
' re-adding parts when an in-place update is not possible. Along the way they read and temporarily
' change form state such as objRevisions, objChildForm, nWindows and the clsOptions singleton.
Imports cwLanguage.clsLanguage
Imports cwOPTDEF
Imports cwOPTDEF.clsOptions
Imports System.IO
Imports cwUDTDEF


Imports cwUDTTreeCtl
Imports cwProgress
Imports cwLibrary
Imports System.ComponentModel


Imports DevComponents.DotNetBar
Imports DevComponents.AdvTree
Imports System.Runtime.InteropServices
Imports cwEDMDUDT

Partial Public Class frmCWMain
    Inherits Office2007RibbonForm


#Region " CircuitWorks Objects"

#End Region

#Region " Specific EDMD Procedures "



    ''' <summary>
    ''' Imports ECAD Data From SW of Referenced EDMD File if Open
    ''' Imports ECAD Data from CAD if referenced is closed
    ''' </summary>
    '''<returns>Returns true if the Import was successfull</returns>
    Private Function ImportFromCAD() As Boolean

        ' Starts as False, so a GetobjECADfromSW call that leaves it untouched (no open document,
        ' or a view-only assembly) counts as a failure.
        Dim Success As Boolean
        Dim objRevisionsBase As clsECADRevisions = Nothing

        'import changes into existing open file
        Dim frmECADChild As frmCWChild = OpenReferencedECADFile()

        ' The referenced EDMD window is opened before the Try, so an exception raised while
        ' opening it is not caught by the handler below.
        Try

            'import changes into new file
            If objRevisions IsNot Nothing Then
                ' The merge-into-existing-window path runs only for Prostep sources with revisions
                ' already loaded. All other cases fall through to the new-window path further
                ' down.
                If IsSourceProstep(objRevisions.SourceFormat) Then
                    tvProgress.Nodes.Clear()
                    ' Exported without dialogs; Success is set here and decides both the merge
                    ' below and the early return after it.
                    Dim objrevisionsNew As clsECADRevisions = GetobjECADfromSW(False, Success)
                    If clsOptions.Instance.ShowErrorPrompt Then WarnImportErrors(True)
                    Dim frmECADInBoard As frmCWChild = Nothing
                    ' Prefers the window found through the CW_SourceFile property. Only when that
                    ' is missing is a window located by the exported board name.
                    If Not frmECADChild Is Nothing Then
                        frmECADInBoard = frmECADChild
                    ElseIf objrevisionsNew IsNot Nothing Then
                        ' If neither lookup finds a window and the export succeeded, control
                        ' continues to the new-window path and exports the assembly a second time,
                        ' with dialogs.
                        frmECADInBoard = GetChildWindowFromBoardName(objrevisionsNew.BoardName)
                    End If


                    If Not frmECADInBoard Is Nothing Then
                        'record any modified components for later comparison
                        frmECADInBoard.FillModifiedList(objMainFormHoleslist)

                    End If
                    ' The base board is Boards(0) only; other boards in the base revision are not
                    ' examined here.
                    If Success And Not frmECADInBoard Is Nothing Then
                        Dim FileOut As String = ""
                        objRevisionsBase = frmECADInBoard.objRevisions


                        ' Sketch IDs for the base board's plated and non-plated holes are gathered
                        ' from the CAD side before the comparison uses that board.
                        objCADInterface.GetSketchIds(True, objRevisionsBase.latest.objECAD.Boards(0).PlatedHoles)
                        objCADInterface.GetSketchIds(False, objRevisionsBase.latest.objECAD.Boards(0).NonPlatedHoles)


                        'Otherwise do the comparison and apply the results to the board file
                        Success = objCompare.Compare(objRevisionsBase.latest,
                                                     objRevisionsBase.SourceAppVersion,
                                                     objrevisionsNew.latest,
                                                     objrevisionsNew.SourceAppVersion,
                                                     "",
                                                     "", True, clsOptions.Instance.IgnoreFilteredCpts, False, FileOut, True, False, False)

                        ' FileOut is filled by Compare and is shown only when the comparison
                        ' fails.
                        If Success Then
                            ' Zero boards in the results means the comparison produced nothing to
                            ' record, so no revision is added and the child window is left as it
                            ' was.
                            If objCompare.objResults.objECAD.nBoards = 0 Then
                                MessageBoxEx.Show(langStr(1354), Appname, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                            Else


                                'Ensure only one revision has been started

                                If objRevisionsBase.Revisions(objRevisionsBase.nRevisions - 1).GetRevisionStatus = clsRevision.RevisionStatus.None And objRevisionsBase.Revisions(objRevisionsBase.nRevisions - 1).Owner = clsRevision.RevisionOwner.roSldWks And
                           Not (objRevisionsBase.Revisions(objRevisionsBase.nRevisions - 1).synchronised) And objRevisionsBase.nRevisions > 1 Then


                                    ' Reached only when the last revision is unresolved (None),
                                    ' owned by the CAD side, not synchronised, and not the first
                                    ' revision. Yes overwrites that revision's data with the new
                                    ' results. No or Cancel abandon the import.
                                    If MessageBoxEx.Show(langStr(1414, objRevisionsBase.nRevisions - 1), Appname, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
                                        objRevisionsBase.Revisions(objRevisionsBase.nRevisions - 1).objECAD = objCompare.objResults.objECAD.CopyOf()
                                    Else
                                        Return False
                                    End If

                                Else
                                    ' The new revision is owned by the CAD side, holds its own
                                    ' copy of the results so later edits do not alter objCompare,
                                    ' and is passed to AcceptRejectRevision at the position
                                    ' GetRevisionPosition reports for it.
                                    Dim objRevision = objRevisionsBase.AddRevision()
                                    objRevision.Owner = clsRevision.RevisionOwner.roSldWks
                                    objRevision.objECAD = objCompare.objResults.objECAD.CopyOf()
                                    objRevisionsBase.AcceptRejectRevision(objRevisionsBase.GetRevisionPosition(objRevision), True, True, False, False, False)

                                End If



                                ' The modified revision set is handed back to the window and
                                ' redrawn, and the toolbars are refreshed to match it.
                                frmECADInBoard.SetobjRevisions(objRevisionsBase)
                                frmECADInBoard.DisplayData(False)
                                SetToolbars(objRevisionsBase)

                            End If
                            ' True is returned both when a revision was written and when the
                            ' comparison found no boards.
                            Return True
                        Else
                            MessageBoxEx.Show(FileOut, "CircuitWorks", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Return False
                        End If
                    End If
                    ' Export failures end here. A successful export with no target window
                    ' continues past this point to the new-window path.
                    If Not Success Then Return False
                End If
            End If

            'otherwise create a new window and import file

            Dim objRevisionsNew1 As clsECADRevisions = GetobjECADfromSW(True, Success)

            ' The dialog-enabled export replaces the form's objRevisions only on success; on
            ' failure the current set is kept.
            If Success Then
                objRevisions = objRevisionsNew1
                'Display cwChild window
                objChildForm = New frmCWChild
                ' nWindows counts child windows opened through this path and decides the layout
                ' below.
                nWindows += 1
                ' Only the first window is maximized. Later windows take the form's UseNewPreview
                ' setting instead.
                If nWindows = 1 Then
                    objChildForm.WindowState = FormWindowState.Maximized
                Else
                    objChildForm.UseNewPreview = UseNewPreview
                End If


                ' Modified components are recorded before the revisions are attached, matching the
                ' order used for an existing window above.
                objChildForm.FillModifiedList(objMainFormHoleslist)

                objChildForm.FormCaption = objRevisions.BoardName
                objChildForm.MdiParent = Me


                objChildForm.SetobjRevisions(objRevisions)
                objChildForm.DisplayData(False)
                ' The window is marked dirty because the imported data has not been saved to a
                ' file yet.
                objChildForm.SetDirtyFlag()
                objChildForm.Visible = True
                ' Tiling happens only when the count reaches exactly two; a third or later window
                ' does not trigger a re-tile.
                If nWindows = 2 Then LayoutMdi(System.Windows.Forms.MdiLayout.TileVertical)
                If clsOptions.Instance.ShowErrorPrompt Then WarnImportErrors(False)
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ' Any exception is shown in full (ex.ToString) and reported as a failed import.
            ShowMessage(ex.ToString, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Looks up the active document's CW_SourceFile property, opens that file if it is an EDMD file
    ''' not yet open, and returns its window. The second lookup returns Nothing if the open did not
    ''' produce a window. An empty property or a non-EDMD path also returns Nothing.
    ''' </summary>
    Public Function OpenReferencedECADFile() As frmCWChild

        Dim InSelected As Boolean
        Dim InComponent As String = objCADInterface.GetCustomProperty("", "CW_SourceFile", InSelected)
        If InComponent <> "" Then


            If EDMD.EDMDMain.IsEDMDFile(InComponent) Then
                'See whether the EDMD file is already open.

                If GetChildWindowFromFileName(InComponent) Is Nothing Then OpenECADFile(InComponent)

                Return GetChildWindowFromFileName(InComponent)
            End If
        End If

        Return Nothing
    End Function


    ''' <summary>
    ''' Exports the active assembly into a new revision set. On export failure or an exception it
    ''' returns Nothing with Success False. With no open document, or a view-only assembly, it
    ''' returns an empty clsECADRevisions and leaves Success as the caller passed it.
    ''' </summary>
    Private Function GetobjECADfromSW(ShowDialogs As Boolean, ByRef Success As Boolean) As clsECADRevisions


        Dim objRevisionsNew As New clsECADRevisions
        Try

            If objCADInterface.CurrentlyOpenDocument Then


                If objCADInterface.IsAssemblyViewOnly Then

                    ShowMessage(langStr(1387), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Else
                    ' ShowDialogs is forwarded only to the feedback window; the export itself is
                    ' always called with the same arguments.
                    ShowFeedbackWindow(0, ShowDialogs, True, True)


                    objRevisionsNew = objCADInterface.ExportAssembly(Success, False)

                    If Success = True Then
                        ' After a successful export the main form is made visible and restored
                        ' from minimized so the results can be shown.
                        If Not Me.Visible Then Me.Visible = True
                        If Me.WindowState = FormWindowState.Minimized Then
                            Me.WindowState = System.Windows.Forms.FormWindowState.Normal
                            Me.BringToFront()
                        End If

                        ' Components of the exported data are checked against the library before
                        ' the caller compares them.
                        MarkLibraryComponents(objRevisionsNew, False, False)
                    Else
                        objRevisionsNew = Nothing
                    End If

                End If
            End If

            Return objRevisionsNew

        Catch ex As Exception
            ShowMessage(ex.ToString, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Success = False
            Return Nothing
        End Try

    End Function



    ''' <summary>
    ''' Updates the CAD assembly from objRevisionsCW. For Prostep sources it compares the exported
    ''' assembly with the latest revision, optionally checks the pending revision, asks the user and
    ''' applies the changes. Otherwise it either runs UpdateAll on an existing compare list or
    ''' starts a fresh comparison. Outside the Prostep branch's explicit returns, every path ends at
    ''' Return True, including cancellation and failed export.
    ''' </summary>
    Private Function UpdateAssembly(ByRef objRevisionsCW As clsECADRevisions) As Boolean


        Dim FileOut As String = ""

        Dim Success As Boolean = False

        Cursor = Cursors.WaitCursor


        ' The active document name is read up front; the non-Prostep path compares it with the
        ' board name before transferring.
        Dim AssyName As String = objCADInterface.GetActiveDocName

        If IsSourceProstep(objRevisions.SourceFormat) Then
            ShowProgressBar(True)
            ProgressBarMessage(langStr(1083))

            ' The exported assembly is the first argument to Compare here, the reverse of the
            ' order used in ImportFromCAD.
            Dim objRevisionsECADnew = GetobjECADfromSW(False, Success)



            If Success Then


                Success = objCompare.Compare(objRevisionsECADnew.latest,
                                            objRevisionsECADnew.SourceAppVersion,
                                            objRevisionsCW.latest,
                                            objRevisionsCW.SourceAppVersion,
                                            objRevisionsECADnew.BoardName,
                                            objRevisionsCW.BoardName, True, clsOptions.Instance.IgnoreFilteredCpts, False, FileOut, True, True, clsOptions.Instance.UseNewIDX3Project)


                ' phase2Compare starts as a new comparer. With a single revision it becomes an
                ' alias of objCompare, so both names refer to the same results.
                Dim phase2Compare As New clsCWCompare

                'check for changes to pending changes first
                If objRevisionsCW.nRevisions > 1 Then
                    ' The pending revision is compared with the phase-one results only when the
                    ' option is on and phase one found boards. Otherwise phase2Compare keeps
                    ' whatever results it started with.
                    If clsOptions.Instance.EDMDCheckChangeInSW And objCompare.objResults.objECAD.nBoards > 0 Then

                        Success = phase2Compare.Compare(objRevisionsCW.Revisions(objRevisionsCW.nRevisions - 1),
                                                        objRevisionsCW.SourceAppVersion,
                                                        objCompare.objResults,
                                                        objRevisionsCW.SourceAppVersion,
                                                        objRevisionsCW.BoardName,
                                                        objRevisionsCW.BoardName,
                                                        True, clsOptions.Instance.IgnoreFilteredCpts, False, FileOut, True, False, clsOptions.Instance.UseNewIDX3Project)

                    End If
                Else
                    phase2Compare = objCompare

                End If

                If Success Then


                    ' When phase2Compare holds no results, the phase-one changes are applied
                    ' straight away without prompting.
                    If phase2Compare.objResults IsNot Nothing Then

                        If phase2Compare.objResults.objECAD.nBoards > 0 Then

                            DisplayCompareResults(phase2Compare)
                            Cursor = Cursors.Default


                            ' Compare results are displayed before the question, and the cursor is
                            ' reset so the user can answer.
                            Dim UpdateConfirm As DialogResult = MessageBoxEx.Show(langStr(1413), Appname, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

                            Cursor = Cursors.WaitCursor

                            ShowCompareWindow(False)
                            ShowProgressBar(False)

                            Select Case UpdateConfirm
                                ' Yes records the phase-two results as a new revision. The CAD
                                ' model is still updated from the phase-one results in objCompare.
                                Case Windows.Forms.DialogResult.Yes
                                    'begin new revision - add all changes as pending

                                    objRevisions.AddRevision()

                                    ' AddRevision's slot is immediately replaced by a copy of the
                                    ' results, so the revision object it created is discarded.
                                    objRevisions.Revisions(objRevisions.nRevisions - 1) = phase2Compare.objResults.CopyOf

                                    objRevisions.AcceptRejectRevision(objRevisions.nRevisions - 1, True, True, False, True, False)


                                    ' A failed update is reported below, as for No.
                                    Success = ApplyAllChangesToSW(objCompare.objResults)

                                    'rev status cannot be none for accept reject function to work 
                                    'and there can only be one revision if changes are made in cw in the child window
                                    objRevisions.Revisions(objRevisions.nRevisions - 1).Owner = clsRevision.RevisionOwner.roSldWks

                                    ' UndoChange runs on the last revision after ownership is set
                                    ' to the CAD side.
                                    objRevisions.UndoChange(objRevisions.nRevisions - 1, True)


                                    RefreshChildForms(True, True, "", True, False)


                                Case Windows.Forms.DialogResult.No
                                    ' No applies the phase-one changes without adding a revision;
                                    ' Cancel returns False before anything is applied.
                                    Success = ApplyAllChangesToSW(objCompare.objResults)

                                Case Else
                                    Cursor = Cursors.Default
                                    Return False
                            End Select

                            Cursor = Cursors.Default


                        Else
                            ' The return value of this apply is not stored, so Success stays True
                            ' from the comparison and the pending changes are accepted below.
                            ApplyAllChangesToSW(objCompare.objResults)


                        End If
                    Else
                        ApplyAllChangesToSW(objCompare.objResults)
                    End If

                    If Success Then
                        ' Accepts pending changes on the form's objRevisions, then redraws
                        ' objChildForm. The property written below comes from objRevisionsCW, so
                        ' both are expected to refer to the same data.
                        objRevisions.AcceptPendingChanges()

                        objChildForm.DisplayData(True)
                        ' Revisions.Count - 1 selects the newest revision; its ECAD file path
                        ' becomes the document's CW_SourceFile link.
                        objCADInterface.SetCustomProperty("", "CW_SourceFile", objRevisionsCW.Revisions(objRevisionsCW.Revisions.Count - 1).ECADFilePath)

                        MessageBoxEx.Show(langStr(1341), Appname, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        ClearProgress()

                        Return True
                    Else
                        'result has not been resolved, don't change the document name.
                        MessageBoxEx.Show(langStr(1342), Appname, MessageBoxButtons.OK, MessageBoxIcon.Warning)


                        Return False

                    End If
                Else
                    ' Reached when the pending-revision comparison fails; FileOut carries that
                    ' comparison's output.
                    Cursor = Cursors.Default
                    DisplayCompareError(FileOut)
                    Return False
                End If
            Else
                ' Reached when the export or the first comparison fails. If the export failed,
                ' FileOut is still empty.
                Cursor = Cursors.Default
                DisplayCompareError(FileOut)
                Return False
            End If
        Else

            ' An existing comparison is reused only when the Update menu is tagged "SW", the
            ' compare list has entries and objCompare already has results.
            If mnuUpdate2.Tag = "SW" And Not CompareListEmpty() And (objCompare.objResults IsNot Nothing) Then
                Cursor = Cursors.Default

                Dim UpdateConfirm As DialogResult = MessageBoxEx.Show(langStr(1344), Appname, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

                If UpdateConfirm = Windows.Forms.DialogResult.Yes Then

                    Cursor = Cursors.WaitCursor

                    Dim boolCanceled As Boolean = False
                    ' UpdateAll reports cancellation through boolCanceled; a cancelled run shows
                    ' no success or failure message.
                    Success = UpdateAll(boolCanceled)

                    Cursor = Cursors.Default

                    If Not boolCanceled Then
                        If Success Then
                            MessageBoxEx.Show(langStr(1341), Appname, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            MessageBoxEx.Show(langStr(1342), Appname, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End If
                    End If
                End If
            Else
                Cursor = Cursors.Default

                ' The second button is the default, so pressing Enter does not start a transfer.
                Dim UpdateConfirm As DialogResult = ShowMessage(langStr(1343), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

                If UpdateConfirm = Windows.Forms.DialogResult.Yes Then

                    'check that the names are the same before transfer
                    If RemoveInvalidChars(AssyName.ToUpper) <> RemoveInvalidChars(objRevisionsCW.BoardName.ToUpper) Then
                        Dim msg As String = langStr(2401, AssyName, objRevisionsCW.BoardName)
                        Dim msg2 As String = langStr(2402)
                        UpdateConfirm = ShowMessage(msg & vbCrLf & msg2, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)

                        ' Declining the name warning ends the update without changes but still
                        ' returns True.
                        If UpdateConfirm <> Windows.Forms.DialogResult.Yes Then Return True

                    End If


                    Cursor = Cursors.WaitCursor

                    ShowProgressBar(True)

                    ProgressBarMessage(langStr(1083))
                    Dim objRevisionsNew = GetobjECADfromSW(False, Success)

                    If Success Then


                        'if an outdated library component has been updated in CW then the
                        'following line will update 

                        For i = 0 To objRevisionsNew.latest.objECAD.Boards(0).nComponents - 1

                            objRevisionsNew.latest.objECAD.Boards(0).Components(i).HasCWX = objCADInterface.CheckCWX(objRevisionsNew.latest.objECAD.Boards(0).Components(i))
                        Next


                        ' Unlike the Prostep call, the eleventh argument here is False.
                        Success = objCompare.Compare(objRevisionsNew.latest,
                                                    objRevisionsNew.SourceAppVersion,
                                                    objRevisionsCW.latest,
                                                    objRevisionsCW.SourceAppVersion,
                                                    objRevisionsNew.BoardName,
                                                    objRevisionsCW.BoardName, True, clsOptions.Instance.IgnoreFilteredCpts, False, FileOut, False, True, False)



                        'Add the filename 
                        Dim FNameTo As String
                        If objRevisionsCW.ECADFilePath <> "" Then
                            FNameTo = Path.GetFileName(objRevisionsCW.ECADFilePath)
                        Else
                            FNameTo = objRevisionsCW.BoardName
                        End If
                        Dim FNameFrom As String = ""
                        If objRevisionsNew.ECADFilePath <> "" Then
                            FNameFrom = Path.GetFileName(objRevisionsNew.ECADFilePath)
                        Else
                            FNameFrom = objRevisionsNew.BoardName & ".sldasm"
                        End If


                        ' The link is taken from the form's objRevisions, not objRevisionsCW, and
                        ' is written before the results are shown, whether or not the comparison
                        ' succeeded.
                        objCADInterface.SetCustomProperty("", "CW_SourceFile", objRevisions.Revisions(objRevisions.Revisions.Count - 1).ECADFilePath)


                        Cursor = Cursors.Default


                        ' The comparison results are only displayed here; applying them is left to
                        ' a later update through the "SW" path above.
                        DisplayCompareResults(objCompare)

                    Else
                        Cursor = Cursors.Default
                        ShowMessage(langStr(2001), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)

                    End If


                ElseIf UpdateConfirm = Windows.Forms.DialogResult.No Then
                    Cursor = Cursors.Default
                    ' langStr(57) is formatted with the application name and the CAD system name
                    ' twice.
                    ShowMessage(langStr(57, Appname, CADSystemName, CADSystemName), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                End If
            End If

        End If


        Return True

    End Function


    ''' <summary>
    ''' Applies the Property Changes To SW comparing the tag of the item passed to find the ItemType.
    ''' </summary>
    ''' <param name="objBoardChangesIn">A board entity containing header fields or CAD preferences that have been changed by the user</param>
    ''' <param name="itemToUpdate">The Name of the change being processed eg " PCB Material"</param>
    ''' <returns>True if the value applied successfully (or requires no change in the model). False if the value has not been applied.</returns>
    Private Function ApplyBoardUpdate(ByRef objBoardChangesIn As clsBoard, itemToUpdate As String) As Boolean


        ' ApplyBoardUpdate returns True straight away when the in-place update succeeds. Otherwise
        ' it either rebuilds the board in place (Yes) or deletes the board component and builds a
        ' renamed board file that is then added to the assembly (No, or any mated board).
        Dim Success As Boolean

        Dim MatingFound As Boolean = False
        'Add attribute will throw an error if there are problems with the file
        Dim Response As DialogResult

        ' UpdateDepth is passed to BuildCADModel below and starts at 1.
        Dim UpdateDepth As Byte = 1

        Dim AssemblyName As String = ""

        'Find out whether the board is a mated board. If it is then behaviour should be different
        AssemblyName = objCADInterface.GetBoardComponentName(Nothing)

        'Track changes to instance datums
        objCADInterface.FindFeatureName("MateReferences", MatingFound)
        ' In-place updates are attempted only when no "MateReferences" feature is found. A mated
        ' board is always treated as failed and rebuilt under a new name.
        If MatingFound = False Then
            ' The changed board is compared against Boards(0) of the form's current revisions.
            Success = objCADInterface.UpdateBoardEntities(AssemblyName, objBoardChangesIn, objRevisions.objECAD.Boards(0), itemToUpdate)

        Else
            Success = False
        End If


        If Not Success Then


            ' This initial value is always overwritten in the branch below.
            Response = Me.DialogResult

            'Cancel is the default
            If Not MatingFound Then
                Response = MessageBoxEx.Show(langStr(2000), Appname, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            Else
                ' Mated boards skip the question and take the No path without prompting.
                Response = DialogResult.No
            End If

            If Response = Windows.Forms.DialogResult.Cancel Then 'Cancel
                Return False
            End If

            ' Yes keeps the existing board file and remodels it. When copper is not modelled as
            ' pads, a second warning must also be answered Yes.
            If Response = Windows.Forms.DialogResult.Yes Then

                'delete the EDMD board component
                'Change New Board File Name

                If clsOptions.Instance.ModelCopperFeaturesAs <> clsOptions.eModelCopperFeaturesAs.PADS Then
                    Dim Pads As Integer = objRevisions.objECAD.Boards(0).nPads - objRevisions.objECAD.Boards(0).nFilteredPads
                    Dim PadLimit As Integer = clsOptions.Instance.PadWarning

                    Dim Traces As Integer = objRevisions.objECAD.Boards(0).nTraces - objRevisions.objECAD.Boards(0).nFilteredTraces
                    Dim TraceLimit As Integer = clsOptions.Instance.TraceWarning

                    Dim Areas As Integer = objRevisions.objECAD.Boards(0).nFilledAreas - objRevisions.objECAD.Boards(0).nFilteredFilledAreas
                    Dim AreaLimit As Integer = clsOptions.Instance.AreaWarning

                    Response = MessageBoxEx.Show(langStr(2002), Appname, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning)

                    If Response <> Windows.Forms.DialogResult.Yes Then Return False
                End If

                'If SW add attribute has created the _0 file it will not actually delete the board component.
                'Therefore delete goes after the attribute add succeeds.
                'Otherwise the additional board file would need to be deleted

                'Get the current orientation settings

                Dim Orientation As Byte = objCADInterface.GetCurrentAssyAlignment
                ' The option's orientation is saved so it can be restored after ModelBoard, which
                ' may run with the assembly's current alignment instead.
                Dim TempOrientation As Byte = clsOptions.Instance.Orientation

                ' Success now reflects only the feature deletion; the results of ModelBoard and
                ' the save are not reflected in it.
                Success = objCADInterface.DeleteComponentsFeatures(AssemblyName)

                ' An alignment of 0 leaves the option's orientation unchanged for the rebuild.
                If Orientation <> 0 Then
                    clsOptions.Instance.Orientation = Orientation
                End If

                ModelBoard()
                'Restore the original orientation settings
                clsOptions.Instance.Orientation = TempOrientation

                Dim SaveErr As String = ""
                ' SaveErr receives any save message, which is not checked here.
                objCADInterface.SaveActivePartDoc("", True, SaveErr, True)

            Else 'delete the component

                'delete the EDMD board file
                'Build a new EDMD Board Model

                Success = objCADInterface.DeleteComponentByName(AssemblyName)

                'create a new CW board file
                Dim strFile As String
                ' The name is cut at its last dash before a free file name is searched for.
                Dim name As String = RemoveDash(AssemblyName)
                'find a board file name that isn't being used.
                'don't try incrementing a file name more than 999 times
                If Success Then
                    ' Candidates are tried from _1 to _999. If all of them exist, Name and CADPath
                    ' stay as they were and Success stays True.
                    For i As Integer = 1 To 999
                        ' A trailing numeric suffix is replaced instead of stacked. "Board"
                        ' becomes "Board_1", and if that exists the next pass strips "_1" to give
                        ' "Board_2". "My_Board" becomes "My_Board_1", because "Board" is not
                        ' numeric.
                        Dim Position As Integer = name.LastIndexOf("_")
                        'if there is an underscore in the file name

                        If Position > 0 Then
                            'if what follows the underscore is an integer
                            If IsNumeric(name.Substring(Position + 1)) Then

                                'then remove it
                                name = name.Substring(0, name.LastIndexOf("_"))
                                ' An underscore at index 0 does not count (Position > 0), so "_5"
                                ' becomes "_5_1".
                                name = name & "_" & CStr(i)
                            Else
                                name = name & "_" & CStr(i)
                            End If
                        Else
                            name = name & "_" & CStr(i)
                        End If


                        ' Existence is checked on BoardPath, name and CADPartExt joined directly,
                        ' so BoardPath must end with a path separator.
                        strFile = clsOptions.Instance.BoardPath & name & clsOptions.Instance.CADPartExt

                        If Not My.Computer.FileSystem.FileExists(strFile) Then

                            objBoardChangesIn.Name = name
                            objBoardChangesIn.CADPath = strFile
                            Exit For
                        End If
                    Next
                End If


                If Success Then

                    ' ShowCreation is forced on for this build and restored afterwards, so the
                    ' user's setting is unchanged once the build returns.
                    Dim TempCreation As Boolean = clsOptions.Instance.ShowCreation


                    clsOptions.Instance.ShowCreation = True

                    ' The board takes the option's orientation, unlike the Yes branch, which may
                    ' use the assembly's alignment.
                    objBoardChangesIn.Orientation = clsOptions.Instance.Orientation

                    Success = BuildCADModel(objBoardChangesIn, True, UpdateDepth)

                    'This clears the feedback so that the build is not repeated on the second call to UpdateAssembly

                    clsOptions.Instance.ShowCreation = TempCreation

                End If


                'Update the Name of the Board Component and add it to the assembly.
                Dim board(0) As cwUDTDEF.clsBaseComponent
                ' The board is wrapped in a one-element array because AddComponentsToAssembly
                ' takes a list of components.
                board(0) = objBoardChangesIn
                ' It is added only when the steps above succeeded, and the add's result is returned.
                If Success Then Success = objCADInterface.AddComponentsToAssembly(board, "", False, "", False, False)

            End If

        End If
        ' Zooms to isometric on every path that reaches the end, including the in-place success.
        objCADInterface.ZoomIsometric()

        Return Success

    End Function

    ''' <summary>
    ''' Returns the text before the last dash. InStrRev is 1-based, so for "PCB-1" Position is 4 and
    ''' Substring(0, 3) gives "PCB". A leading dash such as "-X" gives an empty string, and text
    ''' without a dash is returned unchanged.
    ''' </summary>
    Private Function RemoveDash(StringIn As String) As String
        Dim Position As Integer = InStrRev(StringIn, "-")
        If Position > 0 Then
            Return StringIn.Substring(0, Position - 1)
        Else
            Return StringIn
        End If

    End Function


    ''' <summary>
    ''' Applies one instance change to the CAD model. The returned value is always the result of the
    ''' final delete or position update; the BuildCADModel and library-check results stored in
    ''' result are not returned.
    ''' </summary>
    Private Function ApplyComponentUpdate(ByRef ComponentIn As clsComponent, InstanceNo As Integer) As Boolean

        Dim UpdateDepth As Byte = 1
        Dim result As Boolean


        ' Added instances are built as models only when no library entry matches. The second
        ' IsComponentInLibrary call, with its second argument True, follows the build.
        If ComponentIn.Instances(InstanceNo).Changed = clsInstance.InstanceChanged.Added Then


            If Not objDatabase.IsComponentInLibrary(ComponentIn, False, True, False, False) Then

                Dim TempCreation As Boolean = clsOptions.Instance.ShowCreation

                clsOptions.Instance.ShowCreation = True

                ' The new model takes the orientation currently set in the options.
                ComponentIn.Orientation = clsOptions.Instance.Orientation


                result = BuildCADModel(ComponentIn, True, UpdateDepth)

                result = objDatabase.IsComponentInLibrary(ComponentIn, True, True, False, False)

                clsOptions.Instance.ShowCreation = TempCreation

                ' Library flags and child windows are refreshed so the newly built component shows
                ' as present in the library.
                MarkLibraryComponents(objRevisions, False, False)
                RefreshChildForms(True, True, "CO", False, False)
            End If

        ElseIf ComponentIn.Instances(InstanceNo).Changed = clsInstance.InstanceChanged.HeightChanged Then

            'could potentially be more than one configuration contained in the SolidWorks part

            Dim nHeight As Double = ComponentIn.Instances(InstanceNo).InstanceHeight - ComponentIn.Instances(InstanceNo).dLocation.instanceHeight

            ' The height change is passed as a difference: an InstanceHeight of 5.0 with a stored
            ' dLocation height of 3.5 sends 1.5.
            objCADInterface.ChangeConfigurationByRefDes(ComponentIn, InstanceNo, nHeight)
        End If

        ' This check runs after the Added and HeightChanged handling. Every instance not marked
        ' Removed, including added and height-changed ones, also gets its position updated.
        If ComponentIn.Instances(InstanceNo).Changed = clsInstance.InstanceChanged.Removed Then

            Return objCADInterface.DeleteComponentByRefDes(ComponentIn.Instances(InstanceNo).RefDes)

        Else

            ' SourceAppName from the form's revisions is forwarded with the position update.
            Return objCADInterface.UpdateComponentPosition2(ComponentIn, InstanceNo, True, objRevisions.SourceAppName)

        End If


    End Function


#End Region

End Class
