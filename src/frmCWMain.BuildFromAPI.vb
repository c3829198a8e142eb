' Builds the CAD part files and the board assembly from the ECAD board data held in objRevisions.
' ModelCADAssyFromAPI passes the board array, the component array and, unless keepouts are
' modelled as features, each keepout, keepin and outline array to BuildCADModelsFromAPI. It then
' creates the assembly and adds the components and notes. BuildCADModelsFromAPI decides for each
' entry whether to build it, skip it or only add configurations, and calls BuildCADModelFromAPI to
' create, model, save and check in one part. objRevisions.BuildStage is the shared signal: a
' cancel or an exception moves it off BuildCAD, and that stops any further builds.
Option Explicit On

Imports swCADFunc
Imports cwEDMDUDT
Imports cwErrorCodeDefs
Imports cwLanguage
Imports cwLibrary
Imports cwUDTDEF
Imports cwOPTDEF
Imports cwDatabase
Imports cwFilterCtl.cwFilterControl
Imports cwPreviewCtl.cwPreviewControl
Imports cwPropertiesCtl.cwPropertiesControl
Imports cwUDTTreeCtl.cwUDTTreeControl
Imports DevComponents.DotNetBar
Imports System.Reflection


Partial Public Class frmCWMain
    Inherits Office2007RibbonForm

#Region "LOCAL VARIABLES"
#End Region
#Region "UPDATE FROM FILE ROUTINES"


#Region "CAD GENERATION"

    '=================================================
    ' Summary: Builds the CAD models and the board assembly from the ECAD data
    '=================================================
    Private Function ModelCADAssyFromAPI() As Boolean

        ' Any exception in the sequence below returns False. A cancel still reaches the Cancelled
        ' label and returns True.
        Try
            Dim strBoardName As String

            ' Resets the overwrite choice, so no geometry-overwrite answer from an earlier run
            ' carries into this build.
            objOverwriteForm.OverwriteStatus = cwConstants.iOVERWRITE_GEOMETRY.None
            ' BuildCADModelsFromAPI refuses to start a part unless the stage is BuildCAD, so it
            ' has to be set before the first array is passed.
            objRevisions.BuildStage = clsECADRevisions.eBuildStage.BuildCAD

            'Add the board
            If objRevisions.objECAD.nBoards > 0 Then
                ' Each group call returns BuildCancelledByUser when the user cancels. The GoTo
                ' then skips every remaining group, the assembly creation and the notes, and goes
                ' straight to the cleanup at Cancelled.
                If BuildCADModelsFromAPI(objRevisions.objECAD.Boards) = enumBuildStatus.BuildCancelledByUser Then GoTo Cancelled
            End If

            ' Every group from here on is read from the first board only. A group is passed only
            ' when its count is above zero, because BuildCADModelsFromAPI reads the type of entry
            ' 0.
            If objRevisions.objECAD.Boards(0).nComponents > 0 Then
                If BuildCADModelsFromAPI(objRevisions.objECAD.Boards(0).Components) = enumBuildStatus.BuildCancelledByUser Then GoTo Cancelled
            End If

            ' When KeepoutsAsFeatures is on, none of the keepout, keepin or other-outline groups
            ' get part files here.
            If Not cwOPTDEF.clsOptions.Instance.KeepoutsAsFeatures Then
                If objRevisions.objECAD.Boards(0).nCompKeepOuts > 0 Then
                    If BuildCADModelsFromAPI(objRevisions.objECAD.Boards(0).CompKeepOuts) = enumBuildStatus.BuildCancelledByUser Then GoTo Cancelled
                End If

                If objRevisions.objECAD.Boards(0).nRouteKeepOuts > 0 Then
                    If BuildCADModelsFromAPI(objRevisions.objECAD.Boards(0).RouteKeepOuts) = enumBuildStatus.BuildCancelledByUser Then GoTo Cancelled
                End If

                If objRevisions.objECAD.Boards(0).nViaKeepOuts > 0 Then
                    If BuildCADModelsFromAPI(objRevisions.objECAD.Boards(0).ViaKeepOuts) = enumBuildStatus.BuildCancelledByUser Then GoTo Cancelled
                End If

                If objRevisions.objECAD.Boards(0).nTraceKeepOuts > 0 Then
                    If BuildCADModelsFromAPI(objRevisions.objECAD.Boards(0).TraceKeepOuts) = enumBuildStatus.BuildCancelledByUser Then GoTo Cancelled
                End If

                If objRevisions.objECAD.Boards(0).nTestPKeepOuts > 0 Then
                    If BuildCADModelsFromAPI(objRevisions.objECAD.Boards(0).TestPKeepOuts) = enumBuildStatus.BuildCancelledByUser Then GoTo Cancelled
                End If

                If objRevisions.objECAD.Boards(0).nSilkKeepOuts > 0 Then
                    If BuildCADModelsFromAPI(objRevisions.objECAD.Boards(0).SilkKeepOuts) = enumBuildStatus.BuildCancelledByUser Then GoTo Cancelled
                End If

                If objRevisions.objECAD.Boards(0).nHoleKeepOuts > 0 Then
                    If BuildCADModelsFromAPI(objRevisions.objECAD.Boards(0).HoleKeepOuts) = enumBuildStatus.BuildCancelledByUser Then GoTo Cancelled
                End If

                If objRevisions.objECAD.Boards(0).nSoldermaskKeepOuts > 0 Then
                    If BuildCADModelsFromAPI(objRevisions.objECAD.Boards(0).SoldermaskKeepOuts) = enumBuildStatus.BuildCancelledByUser Then GoTo Cancelled
                End If

                If objRevisions.objECAD.Boards(0).nCompKeepIns > 0 Then
                    If BuildCADModelsFromAPI(objRevisions.objECAD.Boards(0).CompKeepIns) = enumBuildStatus.BuildCancelledByUser Then GoTo Cancelled
                End If

                If objRevisions.objECAD.Boards(0).nRouteKeepIns > 0 Then
                    If BuildCADModelsFromAPI(objRevisions.objECAD.Boards(0).RouteKeepIns) = enumBuildStatus.BuildCancelledByUser Then GoTo Cancelled
                End If

                If objRevisions.objECAD.Boards(0).nOtherOutlines > 0 Then
                    If BuildCADModelsFromAPI(objRevisions.objECAD.Boards(0).OtherOutlines) = enumBuildStatus.BuildCancelledByUser Then GoTo Cancelled
                End If
            End If

            ' Chooses the assembly name. The ECAD file name is used only when a file path exists
            ' and no board name is set. For example, a path ending in main.brd with an empty
            ' BoardName gives main. In every other case BoardName is used, and invalid characters
            ' are removed either way.
            If objRevisions.ECADFilePath <> "" Then
                If objRevisions.BoardName = "" Then
                    strBoardName = RemoveInvalidChars(System.IO.Path.GetFileNameWithoutExtension(objRevisions.ECADFilePath))
                Else
                    strBoardName = RemoveInvalidChars(objRevisions.BoardName)
                End If
            Else
                strBoardName = RemoveInvalidChars(objRevisions.BoardName)
            End If

            ' The assembly file name is the board name followed by CADAssyExt from the options. If
            ' creating the assembly fails, no components or notes are added.
            If objCADInterface.CreateCADAssembly(strBoardName & cwOPTDEF.clsOptions.Instance.CADAssyExt) = True Then

                ' Notes are added only after all the components were added and the first board has
                ' at least one note.
                If AddComponentsToAssemblyFromAPI() = True Then
                    If objRevisions.objECAD.Boards(0).nNotes > 0 Then
                        AddNotesToAssembly()
                    End If
                End If
            End If

' Reached by normal completion and by every cancel GoTo alike.
Cancelled:

            ' objRevisions is checked here because a cancel can leave it set to Nothing. In either
            ' case the build stage returns to Idle and the first revision is marked current.
            If Not objRevisions Is Nothing Then
                objRevisions.BuildStage = clsECADRevisions.eBuildStage.Idle
                objRevisions.Revisions(0).SetRevisionStatus(clsRevision.RevisionStatus.REV_CURRENT, True)
            End If

            Return True
        Catch ex As Exception

            ' The stage and revision cleanup at Cancelled does not run on this path, so BuildStage
            ' keeps whatever value it had when the exception happened.
            Return False

        End Try

    End Function

    '=================================================
    ' Summary: Loops thru the array and builds the CAD model if appropriate
    '-------------------------------------------------
    ' Parameters: 
    '	ComponentsIn - the array of components to build
    '-------------------------------------------------
    ' Modification history:
    '
    ' Date		Reason
    ' 04/14/10	Added checks for zero height components and their library entry status
    '=================================================
    Private Function BuildCADModelsFromAPI(ByRef ComponentsIn() As clsBaseComponent) As Byte

        Dim ModelIn As clsBaseComponent
        Dim bResults As Boolean = False
        Dim nStartComp, nEndComp As Integer
        Dim iCADLoop As Integer

        Dim iCountComp As Integer = 0
        Dim iCountCAD As Integer = 0

        ' The loop bound comes from nComponentsOfType, called with the type of the first entry.
        ' Index 0 must therefore exist, which the count checks in ModelCADAssyFromAPI ensure.
        nEndComp = objRevisions.objECAD.Boards(0).nComponentsOfType(ComponentsIn(0).Type, iCountComp)
        nStartComp = nEndComp - iCountComp

        For iCADLoop = 0 To nEndComp - 1
            ModelIn = ComponentsIn(iCADLoop)

            ' The Do loop runs at most twice per entry. A CanRebuild entry that is not in the
            ' library is switched to CanBuild and goes round again to be built. One that is in the
            ' library leaves by Exit Do.
            Do
                If ModelIn.Buildstatus = clsBaseComponent.enmBuildStatus.CanBuild And Not ModelIn.IsFilteredOut() Then
                    ' With ZeroHeightComponents off, a zero-height entry is skipped before any
                    ' build and is not counted in iCountCAD.
                    If ModelIn.Height = 0 And Not cwOPTDEF.clsOptions.Instance.ZeroHeightComponents Then
                        Continue For
                    End If

                    ' BuildCADModelFromAPI sets the stage to Idle when it throws. The
                    ' next entry to build then stops here, and the stage value itself is returned
                    ' as the status.
                    If objRevisions.BuildStage <> clsECADRevisions.eBuildStage.BuildCAD Then Return objRevisions.BuildStage

                    ' A part that fails to build does not stop the loop. Only a stage change or a
                    ' cancel ends the pass early.
                    bResults = BuildCADModelFromAPI(ModelIn, True)

                    ' The cancel is checked right after each part, so a cancel during a long part
                    ' build stops the pass before the next entry.
                    If objRevisions Is Nothing Then
                        Return enumBuildStatus.BuildCancelledByUser
                    ElseIf objRevisions.BuildStage = clsECADRevisions.eBuildStage.Cancelling Then
                        Return enumBuildStatus.BuildCancelledByUser
                    End If

                    ' A successful chip or PCB part build is followed by a library lookup of that
                    ' component. Board and keepout parts get no lookup.
                    If bResults = True AndAlso (ModelIn.Type = clsBaseComponent.ComponentType.COMP_CMOS_CHIP Or ModelIn.Type = clsBaseComponent.ComponentType.COMP_PCB_PART) Then
                        bResults = objDatabase.IsComponentInLibrary(ModelIn, True, False, False, False)
                    End If
                    ' Counts every entry that reached a build attempt, whether the attempt
                    ' succeeded or not.
                    iCountCAD = iCountCAD + 1

                    Continue For
                ElseIf ModelIn.Buildstatus = clsBaseComponent.enmBuildStatus.CanRebuild And Not ModelIn.IsFilteredOut() Then
                    ' Here the library lookup is called with its third flag set, unlike the lookup
                    ' after a build. Only a component not found this way is rebuilt.
                    If Not objDatabase.IsComponentInLibrary(ModelIn, True, True, False, False) Then
                        ModelIn.Buildstatus = clsBaseComponent.enmBuildStatus.CanBuild
                    Else
                        Exit Do
                    End If
                Else
                    ' Entries with any other build status, and filtered-out entries, are left
                    ' untouched.
                    Continue For
                End If
            Loop
            ' Reached only through Exit Do, which happens for a CanRebuild entry already in the
            ' library. Entries built in this pass leave by Continue For and skip this
            ' configuration step.
            objCADInterface.CheckAndAddComponentConfigurations(ModelIn)
        Next
        ' Also returned when every entry was skipped.
        Return enumBuildStatus.BuildSuccess
    End Function

    '=================================================
    ' Summary:	Used to create individual parts in the CAD system based on
    '			different component classifications.
    '-------------------------------------------------
    ' Parameters:
    '	ModelIn - A reference to a clsBaseComponent structure that contains
    '				general information about building the model.
    '	CloseFile - a boolean indicating if the generated file should
    '				be closed when completed
    '=================================================
    Private Function BuildCADModelFromAPI(ByRef ModelIn As clsBaseComponent, ByVal CloseFile As Boolean) As Boolean

        Dim bGeneratedModel As Boolean

        Try

            ' Forced back to BuildCAD for every part, so each call starts in the model stage
            ' whatever the previous part left.
            objRevisions.BuildStage = clsECADRevisions.eBuildStage.BuildCAD

            ' Opens a new part document in the CAD system. If that fails, the active document is
            ' closed and False is returned without modelling anything.
            bGeneratedModel = objCADInterface.CreateCADPart()

            If bGeneratedModel = True Then
                ' An undetermined orientation is replaced by the default from the options. The new
                ' value stays on the component for later steps, including the coordinate system
                ' below.
                If ModelIn.Orientation = clsBaseComponent.ePCBOrientation.COMP_ORIENT_NOT_DETERMINED Then ModelIn.Orientation = cwOPTDEF.clsOptions.Instance.Orientation

                ' The CAD path is generated after the orientation default is applied and before
                ' the type dispatch. The board branch further down may still change it.
                ModelIn.CADPath = GenerateCADName(ModelIn, objRevisions.objECAD.Boards(0).Name)

                Select Case ModelIn.Type

                    Case clsBaseComponent.ComponentType.COMP_BOARD

                        bGeneratedModel = Me.ModelBoard
                        ' Dir with the Directory attribute returns an empty string when the folder
                        ' does not exist, so the output folder is created only after a successful
                        ' model and only when it is missing.
                        If bGeneratedModel AndAlso Dir(cwOPTDEF.clsOptions.Instance.BoardPath, FileAttribute.Directory) = "" Then
                            My.Computer.FileSystem.CreateDirectory(cwOPTDEF.clsOptions.Instance.BoardPath)
                        End If

                    Case clsBaseComponent.ComponentType.COMP_CMOS_CHIP, clsBaseComponent.ComponentType.COMP_PCB_PART

                        ' The assignment narrows ModelIn to clsComponent. If the object is not a
                        ' clsComponent, this throws, and the Catch returns False.
                        Dim ModelX As clsComponent = ModelIn
                        bGeneratedModel = Me.ModelComponent(ModelX)
                        ' Writing ModelX back makes ModelIn refer to whatever ModelX holds after
                        ' the modelling call, so the later steps use that object.
                        ModelIn = ModelX

                        ' Component parts use ComponentPath from the local options, not from the
                        ' shared options that the board and outline folders come from.
                        If bGeneratedModel And Dir(cwOPTDEF.clsLocalOptions.Instance.ComponentPath, FileAttribute.Directory) = "" Then
                            My.Computer.FileSystem.CreateDirectory(cwOPTDEF.clsLocalOptions.Instance.ComponentPath)
                        End If

                    Case clsBaseComponent.ComponentType.kCompGroup
                        Dim ModelX As clsKeepout = ModelIn
                        bGeneratedModel = Me.ModelKeepoutPart(ModelX)
                        ModelIn = ModelX

                        If bGeneratedModel AndAlso Dir(cwOPTDEF.clsOptions.Instance.OutlinePath, FileAttribute.Directory) = "" Then
                            My.Computer.FileSystem.CreateDirectory(cwOPTDEF.clsOptions.Instance.OutlinePath)
                        End If

                    Case clsBaseComponent.ComponentType.kPlacementKeepin
                        Dim ModelX As clsKeepout = ModelIn
                        bGeneratedModel = Me.ModelKeepoutPart(ModelX)
                        ModelIn = ModelX

                        If bGeneratedModel AndAlso Dir(cwOPTDEF.clsOptions.Instance.OutlinePath, FileAttribute.Directory) = "" Then
                            My.Computer.FileSystem.CreateDirectory(cwOPTDEF.clsOptions.Instance.OutlinePath)
                        End If

                    Case clsBaseComponent.ComponentType.kRouteKeepout
                        Dim ModelX As clsKeepout = ModelIn
                        bGeneratedModel = Me.ModelKeepoutPart(ModelX)
                        ModelIn = ModelX

                        If bGeneratedModel AndAlso Dir(cwOPTDEF.clsOptions.Instance.OutlinePath, FileAttribute.Directory) = "" Then
                            My.Computer.FileSystem.CreateDirectory(cwOPTDEF.clsOptions.Instance.OutlinePath)
                        End If

                    Case clsBaseComponent.ComponentType.kViaKeepout
                        Dim ModelX As clsKeepout = ModelIn
                        bGeneratedModel = Me.ModelKeepoutPart(ModelX)
                        ModelIn = ModelX

                        If bGeneratedModel AndAlso Dir(cwOPTDEF.clsOptions.Instance.OutlinePath, FileAttribute.Directory) = "" Then
                            My.Computer.FileSystem.CreateDirectory(cwOPTDEF.clsOptions.Instance.OutlinePath)
                        End If

                    Case clsBaseComponent.ComponentType.TestPKeepOut
                        Dim ModelX As clsKeepout = ModelIn
                        bGeneratedModel = Me.ModelKeepoutPart(ModelX)
                        ModelIn = ModelX

                        If bGeneratedModel AndAlso Dir(cwOPTDEF.clsOptions.Instance.OutlinePath, FileAttribute.Directory) = "" Then
                            My.Computer.FileSystem.CreateDirectory(cwOPTDEF.clsOptions.Instance.OutlinePath)
                        End If

                    Case clsBaseComponent.ComponentType.kSilkKeepout
                        Dim ModelX As clsKeepout = ModelIn
                        bGeneratedModel = Me.ModelKeepoutPart(ModelX)
                        ModelIn = ModelX

                        If bGeneratedModel AndAlso Dir(cwOPTDEF.clsOptions.Instance.OutlinePath, FileAttribute.Directory) = "" Then
                            My.Computer.FileSystem.CreateDirectory(cwOPTDEF.clsOptions.Instance.OutlinePath)
                        End If

                    Case clsBaseComponent.ComponentType.SoldermaskKeepOut
                        Dim ModelX As clsKeepout = ModelIn
                        bGeneratedModel = Me.ModelKeepoutPart(ModelX)
                        ModelIn = ModelX

                        If bGeneratedModel AndAlso Dir(cwOPTDEF.clsOptions.Instance.OutlinePath, FileAttribute.Directory) = "" Then
                            My.Computer.FileSystem.CreateDirectory(cwOPTDEF.clsOptions.Instance.OutlinePath)
                        End If

                    Case clsBaseComponent.ComponentType.CIREcadLevel
                        Dim ModelX As clsKeepout = ModelIn
                        bGeneratedModel = Me.ModelKeepoutPart(ModelX)
                        ModelIn = ModelX

                        If bGeneratedModel AndAlso Dir(cwOPTDEF.clsOptions.Instance.OutlinePath, FileAttribute.Directory) = "" Then
                            My.Computer.FileSystem.CreateDirectory(cwOPTDEF.clsOptions.Instance.OutlinePath)
                        End If

                    Case clsBaseComponent.ComponentType.HoleKeepOut
                        Dim ModelX As clsKeepout = ModelIn
                        bGeneratedModel = Me.ModelKeepoutPart(ModelX)
                        ModelIn = ModelX

                        If bGeneratedModel AndAlso Dir(cwOPTDEF.clsOptions.Instance.OutlinePath, FileAttribute.Directory) = "" Then
                            My.Computer.FileSystem.CreateDirectory(cwOPTDEF.clsOptions.Instance.OutlinePath)
                        End If

                    Case clsBaseComponent.ComponentType.FiducialKeepOut
                        Dim ModelX As clsKeepout = ModelIn
                        bGeneratedModel = Me.ModelKeepoutPart(ModelX)
                        ModelIn = ModelX

                        If bGeneratedModel AndAlso Dir(cwOPTDEF.clsOptions.Instance.OutlinePath, FileAttribute.Directory) = "" Then
                            My.Computer.FileSystem.CreateDirectory(cwOPTDEF.clsOptions.Instance.OutlinePath)
                        End If

                    ' Any type not listed is treated as a keepout, so it must convert to
                    ' clsKeepout or the Catch returns False.
                    Case Else

                        Dim ModelX As clsKeepout = ModelIn
                        bGeneratedModel = Me.ModelKeepoutPart(ModelX)
                        ModelIn = ModelX

                        If bGeneratedModel AndAlso Dir(cwOPTDEF.clsOptions.Instance.OutlinePath, FileAttribute.Directory) = "" Then
                            My.Computer.FileSystem.CreateDirectory(cwOPTDEF.clsOptions.Instance.OutlinePath)
                        End If
                End Select

                'We can add a co-ordinate system if we want
                If bGeneratedModel = True Then

                    ' A coordinate system is added only to chips and PCB parts, and only when
                    ' AddCWXtoComponent is set. It uses the orientation already resolved above.
                    If cwOPTDEF.clsOptions.Instance.AddCWXtoComponent And (ModelIn.Type = clsBaseComponent.ComponentType.COMP_CMOS_CHIP Or ModelIn.Type = clsBaseComponent.ComponentType.COMP_PCB_PART) Then

                        objCADInterface.CreateCoOrdinateSystem(ModelIn.Orientation, cwOPTDEF.clsOptions.Instance.UCSName)

                    End If

                    ' Board parts never overwrite an existing file. When Board.sldprt exists,
                    ' Board_1.sldprt is tried next, then Board_2.sldprt, and the first name not on
                    ' disk becomes CADPath.
                    If ModelIn.Type = clsBaseComponent.ComponentType.COMP_BOARD Then
                        Dim basefname As String = ModelIn.CADPath
                        Dim Dot As Char = "."c

                        ' A path with no dot gives -1 here, so Substring throws and the Catch
                        ' returns False.
                        Dim position As Integer = basefname.LastIndexOf(Dot)
                        Dim strLeft As String = basefname.Substring(0, position)
                        Dim found As Boolean = True
                        Dim itest As Integer = 1

                        While found
                            If System.IO.File.Exists(basefname) Then
                                ' Every numbered candidate ends in .sldprt, whatever extension
                                ' CADPath had.
                                basefname = strLeft & "_" & itest.ToString & ".sldprt"
                                itest = itest + 1
                            Else
                                found = False
                                ModelIn.CADPath = basefname
                            End If
                        End While
                    End If

                    ' CloseFile decides whether the saved part stays open. BuildCADModelsFromAPI
                    ' always passes True.
                    bGeneratedModel = objCADInterface.SaveActivePartDoc(ModelIn.CADPath, CloseFile, "", False)

                    If bGeneratedModel = True Then
                        ' Changed to checkIN! (right!)
                        objDatabase.CheckInToPDM(ModelIn.CADPath, True, False)
                    End If

                Else
                    ' A failed modelling step closes the half-built part without saving, so the
                    ' next CreateCADPart starts from a clean document.
                    objCADInterface.CloseActiveDoc(True)
                    Return False

                End If

            Else
                '..failed to create the part
                objCADInterface.CloseActiveDoc(True)
                Return False

            End If

            ' False when the save failed.
            Return bGeneratedModel

        Catch ex As Exception
            ' Leaving the BuildCAD stage here is what stops BuildCADModelsFromAPI before its next
            ' build.
            objRevisions.BuildStage = clsECADRevisions.eBuildStage.Idle
            ' The part being built is closed here as well, so an exception leaves no open document
            ' behind.
            objCADInterface.CloseActiveDoc(True)
            Return False

        End Try

    End Function

#End Region

#End Region

End Class
