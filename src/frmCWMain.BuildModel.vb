' Builds and saves one CAD part for a component. It opens a new part through objCADInterface, sets
' orientation and target path, then branches on the component type to decide whether to model
' geometry, keep an existing file or cancel. Board and PCB-part/chip types can ask an admin user
' about overwriting an existing file, while other types go straight to ModelKeepoutPart. A
' successful model is saved, recorded in the boards table for some types, and checked in.
' objRevisions.BuildStage is set to BuildCAD on entry and to Cancelling or Idle on some exits, and
' FormOnTop is turned on here and off in Finally.
Imports cwUDTDEF
Imports cwOPTDEF
Imports DevComponents.DotNetBar
Imports cwLanguage


Partial Public Class frmCWMain
    Inherits Office2007RibbonForm

#Region "Build Functions"

    'Accepts a model for the current component and fills in the various locations:
    'Prompts users to save board files, etc
    Private Function BuildCADModel(ByRef ModelIn As clsBaseComponent, ByVal CloseFile As Boolean, ByRef RetVal As Byte) As Boolean

        ' Returns True only after the part has been modelled and saved. Any False return closes
        ' the active CAD document. RetVal starts at 1 and is changed to 4 only when the save step
        ' fails, so callers can tell a failed save from a skipped or failed model.
        Try

            Call ShowFeedbackWindow(0, True, True, True)

            RetVal = 1

            objRevisions.BuildStage = clsECADRevisions.eBuildStage.BuildCAD

            ' Pumps pending window messages so the feedback window just shown can paint before the
            ' CAD calls block the UI thread.
            Application.DoEvents()
            FormOnTop(True)

            ' Every later step works on the part document created here. If creation fails, the
            ' outer Else reports the error with CADSystemName and closes the document.
            Dim iReturn = objCADInterface.CreateCADPart

            If iReturn Then

                ' An undetermined orientation is replaced by the global option, so every later
                ' modelling call sees a concrete orientation.
                If ModelIn.Orientation = clsBaseComponent.ePCBOrientation.COMP_ORIENT_NOT_DETERMINED Or ModelIn.Orientation = clsBaseComponent.ePCBOrientation.COMP_ORIENT_NOT_DETERMINED Then
                    ModelIn.Orientation = clsOptions.Instance.Orientation
                End If

                ' The default path is derived from the first board's name, so Boards(0) must
                ' exist. An empty board list throws here and lands in the Catch block.
                ModelIn.CADPath = GenerateCADName(ModelIn, objRevisions.objECAD.Boards(0).Name)

                Select Case ModelIn.Type

                    Case clsBaseComponent.ComponentType.COMP_BOARD

                        ' The board decision starts from the saved overwrite status. The steps
                        ' below replace it with RebuildModel or the dialog's answer, and the
                        ' Select Case further down acts on the final value.
                        Dim lastButtonVal As Byte = clsOptions.Instance.LastOverwriteStatusForBoard
                        Dim bCADExists As Boolean = False
                        Dim sPLMID As String = ""
                        Dim swpath As String = ""

                        'Added 1/16/2020 for SWXDotWorks Integration
                        If clsOptions.Instance.IsSwXDotWorks Then

                            ' In SwXDotWorks mode, existence is judged by whether the database has
                            ' a PLM ID for the board file's base name, not by the local file
                            ' system. When one is found, CADPath is switched to the cache path for
                            ' that document.
                            Dim fileName As String = System.IO.Path.GetFileNameWithoutExtension(objRevisions.objECAD.Boards(0).CADPath)
                            iReturn = objDatabase.GetPLMIDForDocument(fileName, sPLMID, True)
                            iReturn = objDatabase.GetCachePathForDocument(fileName, swpath, True)
                            If sPLMID <> "" Then
                                bCADExists = True
                                ModelIn.CADPath = swpath
                            End If
                        Else
                            ' Outside SwXDotWorks mode, the board counts as existing only if the
                            ' generated path is already on disk.
                            If My.Computer.FileSystem.FileExists(ModelIn.CADPath) Then
                                bCADExists = True
                            End If

                        End If

                        If bCADExists Then

                            'New command 12/8/2015
                            If clsOptions.Instance.PromptBoardSave And clsOptions.Instance.IsAdminUser Then

                                'New command 5/24/2016
                                If IsAPICall Then

                                    ' API callers are never shown a dialog and always rebuild the
                                    ' board.
                                    lastButtonVal = clsOptions.enumBuildModels.RebuildModel

                                Else
                                    Dim shownPath As Object = ModelIn.CADPath

                                    'Added 1/16/2020 for SWXDotWorks Integration 
                                    If clsOptions.Instance.IsSwXDotWorks Then

                                        ' In SwXDotWorks mode the dialog shows only the file name,
                                        ' not the full cache path.
                                        shownPath = System.IO.Path.GetFileName(ModelIn.CADPath)

                                    End If

                                    Dim formBrdOverwrite As New frmOverwriteBoard(shownPath)
                                    formBrdOverwrite.ShowDialog()

                                    ' With "don't remind" unchecked, the dialog's button decides.
                                    ' With it checked, the saved board status is used instead of
                                    ' the dialog's answer.
                                    If Not formBrdOverwrite.chkDontRemind.Checked Then

                                        lastButtonVal = formBrdOverwrite.formReturnVal

                                        formBrdOverwrite = Nothing
                                    Else

                                        lastButtonVal = clsOptions.Instance.LastOverwriteStatusForBoard

                                    End If
                                    If formBrdOverwrite IsNot Nothing Then formBrdOverwrite.Dispose()

                                End If

                            Else

                                ' When not prompting, a saved status of 0 would mean cancelling
                                ' every build, so it is turned into a rebuild. Any other saved
                                ' value is used as is.
                                If clsOptions.Instance.LastOverwriteStatusForBoard = 0 Then
                                    lastButtonVal = clsOptions.enumBuildModels.RebuildModel
                                End If
                            End If

                        Else

                            ' A board with no existing file always gets built.
                            lastButtonVal = clsOptions.enumBuildModels.RebuildModel

                        End If

                        Select Case lastButtonVal
                            ' A value of 0 cancels the build: the stage becomes Cancelling, the
                            ' new document is closed and the function returns False with RetVal
                            ' still 1.
                            Case 0

                                objRevisions.BuildStage = clsECADRevisions.eBuildStage.Cancelling
                                objCADInterface.CloseActiveDoc(True)

                                Return False

                            Case clsOptions.enumBuildModels.RebuildModel

                                Call ShowFeedback(LangStr(44, False), 4)

                                ' Models the board geometry. Custom names are added to the file
                                ' whether or not modelling succeeded, and the board directory is
                                ' created only on success.
                                iReturn = ModelBoard()

                                AddCustomNamesToFile()

                                If iReturn Then

                                    ' Dir$ with vbDirectory returns an empty string when the
                                    ' folder is missing, which is the cue to create it.
                                    If Dir$(clsLocalOptions.Instance.BoardPath, vbDirectory) = "" Then
                                        My.Computer.FileSystem.CreateDirectory(clsLocalOptions.Instance.BoardPath)
                                    End If

                                    Call ShowFeedback(LangStr(45, False), NORMAL)

                                Else
                                    Call ShowFeedback(LangStr(54, False), ERR)

                                End If

                            ' Keeps the existing board. iReturn is set to False, so control
                            ' reaches the branch that closes the new document and returns False
                            ' without saving over the existing file.
                            Case clsOptions.enumBuildModels.UseExistingModel
                                'save copy at different location

                                'Added 1/16/2020 for SWXDotWorks Integration
                                If clsOptions.Instance.IsSwXDotWorks Then

                                    If Not My.Computer.FileSystem.FileExists(ModelIn.CADPath) Then
                                        ' In SwXDotWorks mode, if the cached file is not present
                                        ' locally, it is downloaded using the PLM ID and cache
                                        ' path found earlier, and CADPath points at the downloaded
                                        ' copy.
                                        iReturn = swCADFunc.clsSWFunc.Instance.DownloadFileFromPlatform(sPLMID, swpath)
                                        ModelIn.CADPath = swpath
                                    End If

                                End If

                                Call ShowFeedback(LangStr(65, False), NORMAL)

                                iReturn = False

                            ' Any other status leaves iReturn as last set, so the save step below
                            ' runs on whatever it holds.
                            Case Else

                        End Select

                    Case clsBaseComponent.ComponentType.COMP_CMOS_CHIP, clsBaseComponent.ComponentType.COMP_PCB_PART


                        'Test for user config on saving components

                        'Added 1/16/2020 for SWXDotWorks Integration
                        If clsOptions.Instance.IsSwXDotWorks Then

                            ' Looks up the component by its base file name with the .sldprt
                            ' extension. It downloads only when a PLM ID is found, and switches
                            ' CADPath only when the download filled in a path. Otherwise the
                            ' generated path stays.
                            Dim swpath As String = ""
                            Dim plmid As String = ""
                            Dim path As String
                            path = System.IO.Path.GetFileNameWithoutExtension(ModelIn.CADPath)
                            path += ".sldprt"
                            If objDatabase.GetPLMIDForDocument(path, plmid, False) Then swCADFunc.clsSWFunc.Instance.DownloadFileFromPlatform(plmid, swpath)

                            If swpath <> "" Then
                                ModelIn.CADPath = swpath
                            End If

                        End If


                        ' The overwrite decision for components is kept in the shared
                        ' objOverwriteForm. When no dialog is shown, OverwriteStatus keeps
                        ' whatever an earlier call left there.
                        If My.Computer.FileSystem.FileExists(ModelIn.CADPath) Then


                            If clsOptions.Instance.PromptComponentSave And clsOptions.Instance.IsAdminUser Then

                                'New COmmand 5/24/2016
                                If Not IsAPICall Then

                                    Dim shownPath As Object = ModelIn.CADPath

                                    'Added 1/16/2020 for SWXDotWorks Integration 
                                    If clsOptions.Instance.IsSwXDotWorks Then

                                        shownPath = System.IO.Path.GetFileName(ModelIn.CADPath)

                                    End If

                                    objOverwriteForm.SetCaption(shownPath)
                                    objOverwriteForm.ShowDialog()

                                Else

                                    ' API callers skip the dialog and are treated as YesToAll, so
                                    ' the component is remodelled.
                                    objOverwriteForm.OverwriteStatus = cwConstants.iOVERWRITE_GEOMETRY.YesToAll

                                End If

                            End If

                            ' With "don't remind" checked, the saved component status replaces
                            ' whatever the form holds. This override also applies when no dialog
                            ' was shown in this call.
                            If objOverwriteForm.chkDontRemind.Checked Then objOverwriteForm.OverwriteStatus = clsOptions.Instance.LastOverwriteStatusForComponents

                            ' Statuses ordered below No in iOVERWRITE_GEOMETRY mean overwrite. No
                            ' and anything above it keep the file, set iReturn to False and so end
                            ' in the close-and-return-False branch.
                            If objOverwriteForm.OverwriteStatus < cwConstants.iOVERWRITE_GEOMETRY.No Then

                                Call ShowFeedback(LangStr(66, ModelIn.Name, False), 3)

                                iReturn = ModelComponent(ModelIn)

                                If iReturn Then
                                    Call ShowFeedback(LangStr(32, ModelIn.Name, False), NORMAL)
                                Else
                                    Call ShowFeedback(LangStr(34, ModelIn.Name, False), ERR)
                                End If

                            Else

                                Call ShowFeedback(LangStr(67, False), NORMAL)

                                iReturn = False

                            End If


                        Else   'File Does not exist

                            ' A new component is modelled only when it has extrusions and the
                            ' first one has line segments. Otherwise iReturn keeps the True from
                            ' CreateCADPart, the success message is shown and the empty part is
                            ' still saved. An empty, non-Nothing extrusion array throws at the
                            ' index and goes to the Catch block.
                            If Not IsNothing(ModelIn.Shape.Extrusions) Then

                                If ModelIn.Shape.Extrusions(0).nLineSegments <> 0 Then
                                    iReturn = ModelComponent(ModelIn)
                                End If

                            End If

                            If iReturn Then
                                Call ShowFeedback(LangStr(32, ModelIn.Name, False), NORMAL)
                            Else
                                Call ShowFeedback(LangStr(34, ModelIn.Name, False), ERR)
                            End If

                        End If

                        ' The component directory is created only after a successful model, just
                        ' before the part is saved into it.
                        If iReturn And Dir$(clsLocalOptions.Instance.ComponentPath, vbDirectory) = "" Then
                            My.Computer.FileSystem.CreateDirectory(clsLocalOptions.Instance.ComponentPath)
                        End If

                    ' This and each keepout-style case below follow the same pattern: a
                    ' type-specific progress message, ModelKeepoutPart, creation of OutlinePath
                    ' when it is missing, and a type-specific result message.
                    Case clsBaseComponent.ComponentType.kOtherOutline

                        Call ShowFeedback(LangStr(68, ModelIn.Name, False), 3)

                        iReturn = ModelKeepoutPart(ModelIn)

                        If iReturn Then
                            If Dir$(clsOptions.Instance.OutlinePath, vbDirectory) = "" Then
                                My.Computer.FileSystem.CreateDirectory(clsOptions.Instance.OutlinePath)
                            End If
                            Call ShowFeedback(LangStr(70, ModelIn.Name, False), NORMAL)
                        Else
                            Call ShowFeedback(LangStr(71, ModelIn.Name, False), ERR)
                        End If

                    Case clsBaseComponent.ComponentType.kRouteKeepout

                        Call ShowFeedback(LangStr(72, ModelIn.Name, False), 3)

                        iReturn = ModelKeepoutPart(ModelIn)

                        If iReturn Then
                            If Dir$(clsOptions.Instance.OutlinePath, vbDirectory) = "" Then
                                My.Computer.FileSystem.CreateDirectory(clsOptions.Instance.OutlinePath)
                            End If
                            Call ShowFeedback(LangStr(73, ModelIn.Name, False), NORMAL)
                        Else
                            Call ShowFeedback(LangStr(74, ModelIn.Name, False), ERR)
                        End If

                    Case clsBaseComponent.ComponentType.kCompGroup

                        Call ShowFeedback(LangStr(75, ModelIn.Name, False), 3)

                        iReturn = ModelKeepoutPart(ModelIn)

                        If iReturn Then
                            If Dir$(clsOptions.Instance.OutlinePath, vbDirectory) = "" Then
                                My.Computer.FileSystem.CreateDirectory(clsOptions.Instance.OutlinePath)
                            End If
                            Call ShowFeedback(LangStr(76, ModelIn.Name, False), NORMAL)
                        Else
                            Call ShowFeedback(LangStr(77, ModelIn.Name, False), ERR)
                        End If

                    Case clsBaseComponent.ComponentType.kPlacementKeepout

                        Call ShowFeedback(LangStr(78, ModelIn.Name, False), 3)

                        iReturn = ModelKeepoutPart(ModelIn)

                        If iReturn Then
                            If Dir$(clsOptions.Instance.OutlinePath, vbDirectory) = "" Then
                                My.Computer.FileSystem.CreateDirectory(clsOptions.Instance.OutlinePath)
                            End If
                            Call ShowFeedback(LangStr(79, ModelIn.Name, False), NORMAL)
                        Else
                            Call ShowFeedback(LangStr(80, ModelIn.Name, False), ERR)
                        End If
                    Case clsBaseComponent.ComponentType.kRouteKeepin

                        Call ShowFeedback(LangStr(81, ModelIn.Name, False), 3)

                        iReturn = ModelKeepoutPart(ModelIn)

                        If iReturn Then
                            If Dir$(clsOptions.Instance.OutlinePath, vbDirectory) = "" Then
                                My.Computer.FileSystem.CreateDirectory(clsOptions.Instance.OutlinePath)
                            End If
                            Call ShowFeedback(LangStr(82, ModelIn.Name, False), NORMAL)
                        Else
                            Call ShowFeedback(LangStr(83, ModelIn.Name, False), ERR)
                        End If
                    Case clsBaseComponent.ComponentType.kViaKeepout

                        Call ShowFeedback(LangStr(84, ModelIn.Name, False), 3)

                        iReturn = ModelKeepoutPart(ModelIn)

                        If iReturn Then
                            If Dir$(clsOptions.Instance.OutlinePath, vbDirectory) = "" Then
                                My.Computer.FileSystem.CreateDirectory(clsOptions.Instance.OutlinePath)
                            End If
                            Call ShowFeedback(LangStr(85, ModelIn.Name, False), NORMAL)
                        Else
                            Call ShowFeedback(LangStr(86, ModelIn.Name, False), ERR)
                        End If
                    Case clsBaseComponent.ComponentType.kPlacementKeepin

                        Call ShowFeedback(LangStr(87, ModelIn.Name, False), 3)

                        iReturn = ModelKeepoutPart(ModelIn)

                        If iReturn Then
                            If Dir$(clsOptions.Instance.OutlinePath, vbDirectory) = "" Then
                                My.Computer.FileSystem.CreateDirectory(clsOptions.Instance.OutlinePath)
                            End If
                            Call ShowFeedback(LangStr(88, ModelIn.Name, False), NORMAL)
                        Else
                            Call ShowFeedback(LangStr(89, ModelIn.Name, False), ERR)
                        End If

                    Case clsBaseComponent.ComponentType.COMP_BOARD_CENTERLINE
                        Call ShowFeedback(LangStr(2704, ModelIn.Name, False), 3)

                        iReturn = ModelKeepoutPart(ModelIn)

                        If iReturn Then
                            If Dir$(clsOptions.Instance.OutlinePath, vbDirectory) = "" Then
                                My.Computer.FileSystem.CreateDirectory(clsOptions.Instance.OutlinePath)
                            End If
                            Call ShowFeedback(LangStr(2705, ModelIn.Name, False), NORMAL)
                        Else
                            Call ShowFeedback(LangStr(2706, ModelIn.Name, False), ERR)
                        End If
                    Case clsBaseComponent.ComponentType.COMP_VIA

                        Call ShowFeedback(LangStr(90, ModelIn.Name, False), 3)

                        iReturn = ModelKeepoutPart(ModelIn)

                        If iReturn Then
                            If Dir$(clsOptions.Instance.OutlinePath, vbDirectory) = "" Then
                                My.Computer.FileSystem.CreateDirectory(clsOptions.Instance.OutlinePath)
                            End If
                            Call ShowFeedback(LangStr(91, ModelIn.Name, False), NORMAL)
                        Else
                            Call ShowFeedback(LangStr(92, ModelIn.Name, False), ERR)
                        End If

                    Case clsBaseComponent.ComponentType.kTraceKeepout

                        Call ShowFeedback(LangStr(93, ModelIn.Name, False), 3)

                        iReturn = ModelKeepoutPart(ModelIn)

                        If iReturn Then
                            If Dir$(clsOptions.Instance.OutlinePath, vbDirectory) = "" Then
                                My.Computer.FileSystem.CreateDirectory(clsOptions.Instance.OutlinePath)
                            End If
                            Call ShowFeedback(LangStr(94, ModelIn.Name, False), NORMAL)
                        Else
                            Call ShowFeedback(LangStr(95, ModelIn.Name, False), ERR)
                        End If


                    ' Types not listed above are still modelled as keepout parts, with their own
                    ' generic messages.
                    Case Else

                        Call ShowFeedback(LangStr(96, ModelIn.Name, False), 3)

                        iReturn = ModelKeepoutPart(ModelIn)

                        If iReturn Then
                            If Dir$(clsOptions.Instance.OutlinePath, vbDirectory) = "" Then
                                My.Computer.FileSystem.CreateDirectory(clsOptions.Instance.OutlinePath)
                            End If
                            Call ShowFeedback(LangStr(97, ModelIn.Name, False), NORMAL)
                        Else
                            Call ShowFeedback(LangStr(98, ModelIn.Name, False), ERR)
                        End If

                End Select

                If iReturn Then

                    ' The named coordinate system is added only to chip and PCB-part models, and
                    ' only when AddCWXtoComponent is on.
                    If clsOptions.Instance.AddCWXtoComponent And (ModelIn.Type = clsBaseComponent.ComponentType.COMP_CMOS_CHIP Or ModelIn.Type = clsBaseComponent.ComponentType.COMP_PCB_PART) Then
                        objCADInterface.CreateCoOrdinateSystem(1, clsOptions.Instance.UCSName)
                    End If

                    Dim blnDontRecord As Boolean = False
                    ' Boards and the outline, route-keepout and trace-keepout types are saved with
                    ' the don't-record flag set. These same types are the ones added to the boards
                    ' table below.
                    If ModelIn.Type = clsBaseComponent.ComponentType.COMP_BOARD Or ModelIn.Type = clsBaseComponent.ComponentType.kOtherOutline Or ModelIn.Type = clsBaseComponent.ComponentType.kRouteKeepout Or ModelIn.Type = clsBaseComponent.ComponentType.kTraceKeepout Then
                        blnDontRecord = True
                    End If

                    Dim strIDN As String = ""

                    ' Saves to CADPath and may close the file, depending on CloseFile. strIDN
                    ' receives an identifier for the saved document, which may stay empty.
                    iReturn = objCADInterface.SaveActivePartDoc(ModelIn.CADPath, CloseFile, strIDN, blnDontRecord)

                    If iReturn Then
                        'for now, add to database here

                        If ModelIn.Type = clsBaseComponent.ComponentType.COMP_BOARD Then AddModelTo3DXBOARDSTable(ModelIn, strIDN)

                        ' The outline and keepout types get their own table entry only when
                        ' keepouts are not kept as features.
                        If clsOptions.Instance.KeepoutsAsFeatures = False AndAlso (ModelIn.Type = clsBaseComponent.ComponentType.kOtherOutline Or ModelIn.Type = clsBaseComponent.ComponentType.kRouteKeepout Or ModelIn.Type = clsBaseComponent.ComponentType.kTraceKeepout) Then
                            AddModelTo3DXBOARDSTable(ModelIn, strIDN)
                        End If

                        ' swDocID is overwritten only when the save returned a non-empty
                        ' identifier, so an earlier value survives an empty result.
                        If iReturn And strIDN <> "" Then ModelIn.swDocID = strIDN

                        'get last part of path to read back
                        Dim pathString As Object = ModelIn.CADPath

                        'Added 1/16/2020 for SWXDotWorks Integration 
                        If clsOptions.Instance.IsSwXDotWorks Then

                            pathString = System.IO.Path.GetFileName(ModelIn.CADPath)

                        End If

                        If iReturn Then
                            Call ShowFeedback(LangStr(27, pathString, False), 2)

                            ' The check-in to PDM happens only after a successful save, using the
                            ' full CADPath even in SwXDotWorks mode, where the message shows just
                            ' the file name.
                            objDatabase.CheckInToPDM(ModelIn.CADPath, True, False)
                        Else
                            Call ShowFeedback(LangStr(28, pathString, False), ERR)

                        End If

                    Else
                        ' The save-failure message names the board or component folder for those
                        ' types; other types get no message. RetVal 4 marks this case for the
                        ' caller.
                        If ModelIn.Type = clsBaseComponent.ComponentType.COMP_BOARD Then Call ShowFeedback(LangStr(2716, clsOptions.Instance.BoardPath, False), ERR) Else If ModelIn.Type = clsBaseComponent.ComponentType.COMP_PCB_PART Or ModelIn.Type = clsBaseComponent.ComponentType.COMP_CMOS_CHIP Then Call ShowFeedback(LangStr(2717, clsOptions.Instance.ComponentPath, False), ERR)

                        RetVal = 4
                        Return False
                    End If
                Else
                    ' Reached when modelling failed or an existing file was kept. The unsaved
                    ' document is closed before returning False.
                    objCADInterface.CloseActiveDoc(True)

                    Return False
                End If

            Else
                Call ShowFeedback(LangStr(29, CADSystemName, False), ERR)

                objCADInterface.CloseActiveDoc(True)

                Return False

            End If

            Return True

        Catch ex As Exception

            ' Any exception resets the build stage to Idle, unlike a user cancel which leaves it
            ' at Cancelling, and closes the active document.
            Call ShowFeedback(LangStr(30, False), ERR)
            objRevisions.BuildStage = clsECADRevisions.eBuildStage.Idle
            objCADInterface.CloseActiveDoc(True)

            Return False

        Finally
            ' Runs on every exit, including the early Return statements, so the always-on-top
            ' state set at the start is always released.
            FormOnTop(False)
        End Try

    End Function

#End Region

End Class
