' Builds the CAD assembly and its models from the ECAD data held in objRevisions. Build picks a
' path from the value CurrentlyOpenDocument2 reports: it updates an open assembly, runs a full
' build after the summary dialog, or warns and stops. The full build goes through ModelCADAssy,
' which calls BuildCADModels for the board outlines, the components and, unless keepouts are
' features, each keepout and keep-in list. It then creates the assembly and adds the components
' and notes to it. objRevisions.BuildStage is the shared state: it is set to BuildCAD at the
' start, checked before each component to detect a cancel, and reset to Idle in the Finally block.
' The hole-list helpers fill the plated and non-plated name lists and write any custom names to
' the file.
Imports System.IO
Imports cwUDTDEF
Imports cwDatabase
Imports swCADFunc
Imports cwOPTDEF
Imports cwLanguage
Imports cwDatabase.clsLibrary
Imports cwUDTDEF.clsUDTDEF
Imports swCADFunc.clsSWFunc
Imports cwUDTDEF.clsBaseComponent
Imports cwUDTDEF.clsComponent
Imports System.Runtime.InteropServices

Partial Public Class frmCWMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm


    ' Holds reference to child form user interacts with.

    Private Function ModelCADAssy() As Boolean

        ' Holds the last BuildCADModels result. It stays 0 if no list is built, so the Finally
        ' block then shows the resumed feedback rather than the filter-cancel one.
        Dim returnstatus As Byte

        Try

            objOverwriteForm.OverwriteStatus = cwConstants.iOVERWRITE_GEOMETRY.None

            ' BuildCADModels checks this stage before each component and ends its pass early once
            ' the stage is anything other than BuildCAD.
            objRevisions.BuildStage = clsECADRevisions.eBuildStage.BuildCAD
            ' The Finally block re-enables this menu on every exit, including Exit Try and
            ' exceptions.
            mnuSaveText.Enabled = False

            ' warn user if geometry constraint option not enabled; necessary when visibility option is
            ' turned off and visibility filter is switched from on to off compared to previous build (case 14968)
            If Not clsOptions.Instance.ConstrainGeometry And objCADInterface.UseConstrainedSketches Then
                ShowMessage(clsLanguage.langStr(58, ShortAppname) & vbCr & vbCr & clsLanguage.langStr(59, ShortAppname), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            End If

            ' Outlines are built before components. Exit Try on either kind of cancel skips
            ' creating the assembly and runs Finally, after which the function returns True, not
            ' False.
            If objRevisions.objECAD.nBoards > 0 Then 'outlines
                returnstatus = BuildCADModels(objRevisions.objECAD.Boards)
                If returnstatus = enumBuildStatus.BuildCancelledByUser Or returnstatus = enumBuildStatus.BuildCancelledByFilter Then Exit Try
            End If

            ' Only Boards(0) is used for components, keepouts, keep-ins and notes, so that board
            ' must exist.
            If objRevisions.objECAD.Boards(0).nComponents > 0 Then 'component models
                returnstatus = BuildCADModels(objRevisions.objECAD.Boards(0).Components)
                If returnstatus = enumBuildStatus.BuildCancelledByUser Or returnstatus = enumBuildStatus.BuildCancelledByFilter Then Exit Try
            End If

            'keep outs
            If Not clsOptions.Instance.KeepoutsAsFeatures Then

                ' Each keepout and keep-in list is built as its own set of models in a fixed
                ' order, and these passes test only for BuildCancelledByUser before going on to
                ' the next list.
                If objRevisions.objECAD.Boards(0).nCompKeepOuts > 0 Then 'component keepouts
                    returnstatus = BuildCADModels(objRevisions.objECAD.Boards(0).CompKeepOuts)
                    If returnstatus = enumBuildStatus.BuildCancelledByUser Then Exit Try
                End If

                If objRevisions.objECAD.Boards(0).nRouteKeepOuts > 0 Then 'route keepouts
                    returnstatus = BuildCADModels(objRevisions.objECAD.Boards(0).RouteKeepOuts)
                    If returnstatus = enumBuildStatus.BuildCancelledByUser Then Exit Try
                End If

                If objRevisions.objECAD.Boards(0).nViaKeepOuts > 0 Then 'via keepouts
                    returnstatus = BuildCADModels(objRevisions.objECAD.Boards(0).ViaKeepOuts)
                    If returnstatus = enumBuildStatus.BuildCancelledByUser Then Exit Try
                End If

                If objRevisions.objECAD.Boards(0).nTraceKeepOuts > 0 Then 'trace keepouts
                    returnstatus = BuildCADModels(objRevisions.objECAD.Boards(0).TraceKeepOuts)
                    If returnstatus = enumBuildStatus.BuildCancelledByUser Then Exit Try
                End If

                If objRevisions.objECAD.Boards(0).nTestPKeepOuts > 0 Then 'test probe keepouts
                    returnstatus = BuildCADModels(objRevisions.objECAD.Boards(0).TestPKeepOuts)
                    If returnstatus = enumBuildStatus.BuildCancelledByUser Then Exit Try
                End If

                If objRevisions.objECAD.Boards(0).nSilkKeepOuts > 0 Then 'silkscreen
                    returnstatus = BuildCADModels(objRevisions.objECAD.Boards(0).SilkKeepOuts)
                    If returnstatus = enumBuildStatus.BuildCancelledByUser Then Exit Try
                End If

                If objRevisions.objECAD.Boards(0).nHoleKeepOuts > 0 Then 'holes
                    returnstatus = BuildCADModels(objRevisions.objECAD.Boards(0).HoleKeepOuts)
                    If returnstatus = enumBuildStatus.BuildCancelledByUser Then Exit Try
                End If

                If objRevisions.objECAD.Boards(0).nSoldermaskKeepOuts > 0 Then 'soldermask
                    returnstatus = BuildCADModels(objRevisions.objECAD.Boards(0).SoldermaskKeepOuts)
                    If returnstatus = enumBuildStatus.BuildCancelledByUser Then Exit Try
                End If

                'keep ins
                If objRevisions.objECAD.Boards(0).nCompKeepIns > 0 Then 'component keepins
                    returnstatus = BuildCADModels(objRevisions.objECAD.Boards(0).CompKeepIns)
                    If returnstatus = enumBuildStatus.BuildCancelledByUser Then Exit Try
                End If

                If objRevisions.objECAD.Boards(0).nRouteKeepIns > 0 Then 'route keepins
                    returnstatus = BuildCADModels(objRevisions.objECAD.Boards(0).RouteKeepIns)
                    If returnstatus = enumBuildStatus.BuildCancelledByUser Then Exit Try
                End If

                If objRevisions.objECAD.Boards(0).nOtherOutlines > 0 Then 'other outlines
                    returnstatus = BuildCADModels(objRevisions.objECAD.Boards(0).OtherOutlines)
                    If returnstatus = enumBuildStatus.BuildCancelledByUser Then Exit Try
                End If

            End If

            ShowFeedback(clsLanguage.langStr(2, False), 2)

            ' The form stays on top only while CreateCADAssembly runs and is reset right after,
            ' whether or not creation succeeded.
            FormOnTop(True)


            ' Create a name for the new assembly
            Dim assyName As String

            ' Example: path "C:\pcb\main.emn" with an empty board name gives "main". A non-empty
            ' board name is used whenever it is set, whatever the path.
            If objRevisions.ECADFilePath <> "" Then

                If objRevisions.BoardName = "" Then
                    assyName = RemoveInvalidChars(System.IO.Path.GetFileNameWithoutExtension(objRevisions.ECADFilePath))
                Else
                    assyName = RemoveInvalidChars(objRevisions.BoardName)
                End If

            Else
                assyName = RemoveInvalidChars(objRevisions.BoardName)
            End If

            Dim CADAssyCreated As Boolean

            ' The assembly extension from the options is appended, so "main" becomes "main" plus
            ' CADAssyExt.
            CADAssyCreated = objCADInterface.CreateCADAssembly(assyName & clsOptions.Instance.CADAssyExt)


            FormOnTop(False)

            ' A failed creation returns False, and Finally still resets the stage, the revision
            ' status and the menu.
            If Not CADAssyCreated Then

                ShowFeedback(clsLanguage.langStr(3, False), ERR)
                Return False

            Else

                'now add components and sub assemblies to parent assembly; since all CAD files should be saved at this point, and none should be open, don't pass in an error message; otherwise it will stop the build

                If AddComponentsToAssembly() Then
                    ' Notes are added only after the components were added. If
                    ' AddComponentsToAssembly returns False, nothing is reported here and the
                    ' function still ends with True.
                    ShowFeedback(clsLanguage.langStr(60, False), NORMAL)

                    'now add notes to assembly, if any
                    If objRevisions.objECAD.Boards(0).nNotes > 0 Then

                        ' A notes failure is only reported and does not change the result of the
                        ' function.
                        If AddNotesToAssembly() Then
                            ShowFeedback(clsLanguage.langStr(61, False), NORMAL)
                        Else
                            ShowFeedback(clsLanguage.langStr(62, False), ERR)
                        End If

                    End If

                End If

            End If
        Catch ex As Exception
            ' The error is shown as a feedback line. The Finally block still runs after this
            ' return, so the build stage, revision status and menu are always restored.
            ShowFeedback(ex.Message, ERR)
            Return False
        Finally
            ' objRevisions can become Nothing during the build, as BuildCADModels also checks
            ' after each model, so the reset is guarded.
            If Not objRevisions Is Nothing Then
                objRevisions.BuildStage = clsECADRevisions.eBuildStage.Idle
                ' Revision 0 goes back to Pending. Build accepts pending changes afterwards only
                ' when this function returned True.
                objRevisions.Revisions(0).SetRevisionStatus(clsRevision.RevisionStatus.Pending, True)

                ' Only a filter cancel from the last list built selects the visibility-filter
                ' feedback. Every other outcome shows the resumed feedback.
                If returnstatus = enumBuildStatus.BuildCancelledByFilter Then
                    ShowFeedback(clsLanguage.langStr(1115, False), CWBuildOps.BuildCancelledByVisFilter)
                Else
                    ShowFeedback(clsLanguage.langStr(1115, False), CWBuildOps.BuildResumed)
                End If

            End If
            mnuSaveText.Enabled = True

        End Try

        ' Reached after a normal finish or after an Exit Try on cancel.
        Return True

    End Function

    ''' <summary>
    ''' Adds inserted model to board components table in database to prevent inadvertent deletion of same model.
    ''' </summary>
    ''' <param name="ModelIn">Inserted model to add.</param>
    Public Function AddModelTo3DXBOARDSTable(ByRef ModelIn As clsBaseComponent, ByRef plmId As String)
        ' Records the model and its plm id in the board components table through objDatabase,
        ' passing an empty string as the last argument.
        objDatabase.AddBoardComponent(ModelIn, plmId, "")
    End Function

    Public Function Build(ByVal SuppressWarnings As Boolean, Optional ByVal AssemblyPath As String = "") As Boolean

        'returns false if build should terminate, (if cancel pressed or error in processing), true if build should continue

        Try
            ' A value of 2 updates the open assembly from objRevisions. A value of 0 runs the full
            ' build. Any other value shows a warning and returns False.
            Select Case objCADInterface.CurrentlyOpenDocument2()
                Case 2
                    If Not UpdateAssembly(objRevisions) Then Return False

                Case 0
                    Dim CADAssyRebuilt As Boolean = False

                    ' With EDMD and a path, the existing assembly is opened and updated. If
                    ' opening or updating fails, CADAssyRebuilt stays False and the full build
                    ' through the summary dialog follows.
                    If clsOptions.Instance.UseEDMD AndAlso AssemblyPath <> "" Then
                        'open assy so we can access the plm component table data.
                        CADAssyRebuilt = objCADInterface.OpenCADPart(AssemblyPath, "")
                        If CADAssyRebuilt Then
                            CADAssyRebuilt = UpdateAssembly(objRevisions)
                        End If
                    End If

                    If Not CADAssyRebuilt Then
                        'prevent changes to other components after build summary dialog appears; component info for all components was extracted from ECAD file earlier
                        Dim objSummaryForm As New frmSummary()
                        ' Decal options are set only when the board has traces. The option is
                        ' hidden when either the top or the bottom bitmap path in the preview is
                        ' empty.
                        If objRevisions.objECAD.Boards(0).nTraces > 0 Then
                            objSummaryForm.UseTraceDecals = objCADInterface.useTracesDecal
                            objSummaryForm.StoreDecalInModel = objCADInterface.storeDecalsInModel
                            If objChildForm.ctlPreview.topTracesBMP = "" Or objChildForm.ctlPreview.bottomTracesBMP = "" Then
                                objSummaryForm.showUseTraceDecalsOption = False
                            End If
                        End If

                        'cancelled by user or by visibility filter

                        If SuppressWarnings = True Then
                            ' With SuppressWarnings the dialog is never shown and the build always
                            ' goes on, using the decal values the summary form was given above.
                            objSummaryForm.UserCancelled = False
                        Else
                            objSummaryForm.ShowWarnings(objRevisions.objECAD)
                            objSummaryForm.ShowDialog()
                        End If

                        If objSummaryForm.UserCancelled Then Return False

                        ' NoBoard marks board 0 as CanBuild before the build starts.
                        If objSummaryForm.NoBoard Then objRevisions.objECAD.Boards(0).Buildstatus = clsBaseComponent.enmBuildStatus.CanBuild

                        MarkLibraryComponents(objRevisions, True, True)

                        '3dxchange; refresh to populate url field in object first before building
                        RefreshChildForms(True, True, "CO", False, False)

                        ' The dialog's choices are written back so the decal file handling after
                        ' the Select can read them.
                        objCADInterface.useTracesDecal = objSummaryForm.UseTraceDecals
                        objCADInterface.storeDecalsInModel = objSummaryForm.StoreDecalInModel

                        ' A failed build returns False before pending revisions are accepted. A
                        ' cancelled one still accepts them and refreshes the child form.
                        Dim built As Boolean = ModelCADAssy()

                        If built AndAlso Not objRevisions Is Nothing Then
                            If objRevisions.AnyChangesOfType(clsRevision.RevisionStatus.Pending) Then objRevisions.AcceptPendingChanges()
                            objChildForm.DisplayData(True)
                        End If
                        ' On failure the form is released from top before returning, since the
                        ' shared FormOnTop(False) below is skipped.
                        If Not built Then FormOnTop(False) : Return False
                    End If

                    FormOnTop(False)

                Case Else
                    ' Any other document state ends the build with an exclamation message built
                    ' from two language strings.
                    Dim CWTitleMsg As String = clsLanguage.langStr(2405, Appname, CADSystemName)
                    Dim strPart1 As String = clsLanguage.langStr(2406, CADSystemName)
                    Dim MsgTitle As String = CWTitleMsg & vbCrLf & strPart1

                    ShowMessage(MsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)

                    Return False

            End Select

            SetToolbars(objRevisions)

            ' Decal bitmaps stored in the model are moved out of their folder into the system temp
            ' folder.
            If objCADInterface.useTracesDecal And objCADInterface.storeDecalsInModel Then
                Try

                    Dim strTempPath As String = System.IO.Path.GetTempPath
                    Dim chartofind As Char = System.IO.Path.DirectorySeparatorChar
                    ' look for the last folder separator to delineate the file name only by itself;
                    ' this keeps the file name from disappearing when the ECAD file name contained a separator.

                    Dim lastindexOf = objCADInterface.topTracesBMP.LastIndexOf(chartofind)
                    ' Example: "C:\work\top.bmp" gives "top.bmp", which is then joined to the temp
                    ' path. With no separator, LastIndexOf is -1 and Substring(0) keeps the whole
                    ' string.
                    Dim strConvertedtopTraceFilePath As String = objCADInterface.topTracesBMP.Substring(lastindexOf + 1)

                    strConvertedtopTraceFilePath = strTempPath & strConvertedtopTraceFilePath
                    ' Attributes are set to Normal so a read-only file can be deleted. Copy
                    ' overwrites any temp file of the same name, and only then is the original
                    ' deleted.
                    Dim ifFileExist = File.Exists(objCADInterface.topTracesBMP)
                    If ifFileExist Then
                        Call System.IO.File.SetAttributes(objCADInterface.topTracesBMP, System.IO.FileAttributes.Normal)
                        Call System.IO.File.Copy(objCADInterface.topTracesBMP, strConvertedtopTraceFilePath, True)
                        Call System.IO.File.Delete(objCADInterface.topTracesBMP)
                    End If


                    ' bottom image
                    lastindexOf = objCADInterface.bottomTracesBMP.LastIndexOf(chartofind)
                    strConvertedtopTraceFilePath = objCADInterface.bottomTracesBMP.Substring(lastindexOf + 1)
                    strConvertedtopTraceFilePath = strTempPath & strConvertedtopTraceFilePath
                    ifFileExist = File.Exists(objCADInterface.bottomTracesBMP)
                    If ifFileExist Then
                        Call System.IO.File.SetAttributes(objCADInterface.bottomTracesBMP, System.IO.FileAttributes.Normal)
                        Call System.IO.File.Copy(objCADInterface.bottomTracesBMP, strConvertedtopTraceFilePath, True)
                        Call System.IO.File.Delete(objCADInterface.bottomTracesBMP)
                    End If
                Catch ex As Exception
                    ' Errors while moving the bitmaps are only printed and do not fail the build.
                    Debug.Print(ex.Message)
                End Try
            End If

            ' For API calls with a path, the active document is saved to AssemblyPath and closed,
            ' and the child form is closed too.
            If IsAPICall And AssemblyPath <> "" Then

                objCADInterface.SaveActivePartDoc(AssemblyPath, True, "", False)
                objCADInterface.CloseActiveDoc(True)

                objChildForm.Close()

            End If

        Catch ex As Exception
            ' Any exception in Build returns False without showing feedback.
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Models Board Outline or Components
    ''' </summary>
    ''' <param name="ComponentsIn">List of components to insert</param>
    ''' <returns>Returns 1 for build success; returns 3 for user cancelled; 4 if user cancelled when visibility filter was activated</returns>

    Private Function BuildCADModels(ByRef ComponentsIn() As clsBaseComponent) As Byte

        Dim thisComponent As clsBaseComponent
        Dim fullname As String = ""

        Dim returnstatus As Byte = 1

        Dim status As Boolean = False

        Dim nComponentsOfType As Integer = 0
        Dim nComponentsToBuild As Integer = 0

        Dim nComponentsOfTypeKeepIn As Integer = 0
        Dim nComponentsAttempted As Integer = 0

        Dim statusmsg As String = ""

        ' The type comes from the first element, so ComponentsIn must not be empty. The call also
        ' returns the keep-in count. Example: 10 of the type with 3 keep-ins gives 7 to build for
        ' the form's progress, while the CAD progress bar counts all 10.
        nComponentsOfType = objRevisions.objECAD.Boards(0).nComponentsOfType(ComponentsIn(0).Type, nComponentsOfTypeKeepIn)
        nComponentsToBuild = nComponentsOfType - nComponentsOfTypeKeepIn

        objCADInterface.StartSWProgressBar(nComponentsOfType)

        ' The loop reads nComponentsOfType entries, so ComponentsIn must hold at least that many.
        For i As Integer = 0 To nComponentsOfType - 1

            thisComponent = ComponentsIn(i)

' Re-entered only from the CanRebuild branch, once a component is found missing from the library.
StartModel:
            ''3dxchange;check for train of images [bug 1597344]
            If thisComponent.Buildstatus = enmBuildStatus.CanBuild And Not thisComponent.IsFilteredOut Then
                ' Zero-height components are skipped unless the option allows them. A skipped
                ' component is not counted as attempted, but the progress bars still advance.
                statusmsg = clsLanguage.langStr(2409, (i + 1).ToString(), nComponentsOfType.ToString())
                ShowFeedback(statusmsg, NORMAL)

                ' check for zero height model; don't upload if height = 0
                If (thisComponent.Height = 0 And clsOptions.Instance.ZeroHeightComponents = False) Then GoTo NextModel


                'added because build could be cancelled when visibility filter is activated
                If objRevisions.BuildStage <> clsECADRevisions.eBuildStage.BuildCAD Then
                    ' Returns the current stage value itself, after closing the CAD progress bar.
                    objCADInterface.EndSWProgressBar()
                    Return objRevisions.BuildStage '3
                End If

                fullname = thisComponent.Name
                Dim bt2 As Date = Date.Now


                ' A False result together with returnstatus 4 ends the whole pass with 4.
                status = BuildCADModel(thisComponent, True, returnstatus)

                If status = False And returnstatus = 4 Then
                    objCADInterface.EndSWProgressBar()
                    Return 4
                End If

                ' Build time per model is written with the model's name.
                Dim timetaken As TimeSpan = Date.Now - bt2

                WriteTimerData("Time required to upload " & fullname & " is " & timetaken.TotalMilliseconds.ToString)

                ' These types are marked in-house whether or not the build succeeded.
                If thisComponent.Type = ComponentType.COMP_CMOS_CHIP Or thisComponent.Type = ComponentType.COMP_PCB_PART Or thisComponent.Type = ComponentType.ConnectorComponent Then
                    'mark inhouse component so correct color is applied
                    thisComponent.InHouseComponent = True


                End If

                'if revisions is nothing then object manager was closed
                If objRevisions Is Nothing Then objCADInterface.EndSWProgressBar() : Return enumBuildStatus.BuildCancelledByUser '3

                'added because build could be cancelled when visibility filter is activated
                If objRevisions.BuildStage = clsECADRevisions.eBuildStage.BuildCancelledByVisFilter Then objCADInterface.EndSWProgressBar() : Return enumBuildStatus.BuildCancelledByFilter '4

                ' Only chips and PCB parts are checked against the library. Message 32 reports
                ' found and message 33 reports not found; a failed build reports 34.
                If status = True Then
                    If thisComponent.Type = ComponentType.COMP_CMOS_CHIP Or thisComponent.Type = ComponentType.COMP_PCB_PART Then

                        'check if part is in CircuitWorks library; part will be added if option is enabled
                        status = objDatabase.IsComponentInLibrary(thisComponent, True, False, False, False)
                        If status = True Then
                            ShowFeedback(clsLanguage.langStr(32, fullname, False), 3)
                        Else
                            ShowFeedback(clsLanguage.langStr(33, fullname, False), ERR)
                        End If

                    End If

                Else
                    ShowFeedback(clsLanguage.langStr(34, fullname, False), ERR)
                End If


                ' Counts only CanBuild components that got past the height and stage checks, and
                ' drives the form's progress bar.
                nComponentsAttempted += 1

            ElseIf thisComponent.Buildstatus = enmBuildStatus.CanRebuild And Not thisComponent.IsFilteredOut Then

                ' A rebuild candidate missing from the library is switched to CanBuild and built
                ' from StartModel at the same index. Its status is now CanBuild, so this jump
                ' happens at most once per component.
                If objDatabase.IsComponentInLibrary(thisComponent, True, True, False, False) = False Then
                    thisComponent.Buildstatus = enmBuildStatus.CanBuild
                    GoTo StartModel
                End If

                statusmsg = clsLanguage.langStr(2410, (i + 1).ToString(), nComponentsOfType.ToString())
                ShowFeedback(statusmsg, NORMAL)
                ' A component already in the library only has its configurations checked and
                ' added.
                objCADInterface.CheckAndAddComponentConfigurations(thisComponent)

            End If

NextModel:
            ' Example: with 7 to build, the third attempted model sets the form's bar to 4 of 7.
            ProgressBarValue(nComponentsAttempted + 1, nComponentsToBuild)
            objCADInterface.UpdateSWProgressBar(i + 1)
        Next i

        objCADInterface.EndSWProgressBar()

        ' Reached only when every entry was processed without an early return.
        Return enumBuildStatus.BuildSuccess

    End Function

    Private Sub FillHolesListAfterBuildModel(ByRef clsHolesList() As clsHole, ByVal NonPlated As Boolean)

        ' A Nothing list leaves the existing hole list as it was, without clearing it.
        If Not clsHolesList Is Nothing Then

            If NonPlated Then

                ' Fill Non-Plated Holes List.

                objMainFormHoleslist.listNonPlatedHoles.Clear()

                ' The list is cleared first, and Insert at Counter appends in index order.
                For Counter As Integer = 0 To clsHolesList.Count - 1
                    Dim InstanceHolesList As New clsHolesInfo
                    ' The + binds tighter than the &, so Counter 0 gives the language text
                    ' followed by " 1".
                    InstanceHolesList.CircuitWorksFeatureName = clsLanguage.langStr(1571) & " " & Counter + 1
                    InstanceHolesList.userDefinedName = clsHolesList(Counter).customName
                    objMainFormHoleslist.listNonPlatedHoles.Insert(Counter, InstanceHolesList)
                Next

            Else

                ' Fill Plated Holes List.

                objMainFormHoleslist.listPlatedHoles.Clear()
                For Counter As Integer = 0 To clsHolesList.Count - 1
                    Dim InstanceHolesList As New clsHolesInfo
                    InstanceHolesList.CircuitWorksFeatureName = clsLanguage.langStr(1571) & " " & Counter + 1
                    InstanceHolesList.userDefinedName = clsHolesList(Counter).customName
                    objMainFormHoleslist.listPlatedHoles.Insert(Counter, InstanceHolesList)
                Next

            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes each custom hole name to the file under its generated feature name.
    ''' </summary>
    Private Sub AddCustomNamesToFile()

        ' Plated and Non-Plated.

        For Counter As Integer = 0 To objMainFormHoleslist.listNonPlatedHoles.Count - 1

            ' Only entries with a non-empty user name are written. Both lists number from 1 with
            ' the same text, so the _NPTH and _PTH suffixes keep their keys apart.
            If objMainFormHoleslist.listNonPlatedHoles(Counter).userDefinedName <> "" Then
                Call clsSWFunc.Instance.AddCustomHoleInfoToFile(objMainFormHoleslist.listNonPlatedHoles(Counter).CircuitWorksFeatureName & "_NPTH", objMainFormHoleslist.listNonPlatedHoles(Counter).userDefinedName, True)
            End If

        Next

        For Counter As Integer = 0 To objMainFormHoleslist.listPlatedHoles.Count - 1

            If objMainFormHoleslist.listPlatedHoles(Counter).userDefinedName <> "" Then
                Call clsSWFunc.Instance.AddCustomHoleInfoToFile(objMainFormHoleslist.listPlatedHoles(Counter).CircuitWorksFeatureName & "_PTH", objMainFormHoleslist.listPlatedHoles(Counter).userDefinedName, True)
            End If

        Next

    End Sub

End Class
