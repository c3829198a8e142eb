Imports DevComponents.DotNetBar
Imports System.Reflection

Imports cwUDTDEF.clsECADRevisions
Imports swCADFunc.clsSWFunc
Imports cwUDTDEF.clsCollectionOfRevisions
Imports cwPreviewCtl.ctlDraftSight
Imports cwUDTDEF.clsCollectionOfLibraryItems
Imports cwUDTDEF.clsInstance
Imports cwUDTDEF.clsTransform
Imports cwDatabase.clsDatabase
Imports cwDatabase.clsLibrary
Imports cwDatabase.clsLog
Imports cwUDTDEF.clsComponent
Imports cwUDTDEF
Imports VB = Microsoft.VisualBasic


Partial Public Class frmCWMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

#Region "- ' --- DECLARATIONS ---"

#End Region

#Region "- ' --- UPDATE ASSEMBLY WITH ALL CHANGES FROM PROSTEP ---"
    Private Function UpdateAllComponents(ByRef objResultsIn As cwUDTDEF.clsRevision) As Boolean
        Dim blnSimulationComps As Boolean = False
        Dim byReturnStatus As Byte = 1

        Me.Cursor = Cursors.WaitCursor

        Try
            Call ShowProgressBar(True)
            Call ProgressBarMessage(cwLanguage.clsLanguage.langStr(1084)) 'Checking components...'

            'HANDLE ERROR CAUSED IF WE FAILED TO BUILD THE MAIN BODY
            If objResultsIn.objECAD.nBoards > 0 AndAlso objResultsIn.objECAD.Boards(0).nInstances > 0 Then
                ' A failed board update aborts before any component is touched. Only board 0 is
                ' ever processed.
                If Not ApplyBoardUpdate(objResultsIn.objECAD.Boards(0), "") Then Return False
            End If
            'MAKE SURE THERE ARE COMPONENTS ON THE BOARD
            If objResultsIn.objECAD.nBoards > 0 AndAlso objResultsIn.objECAD.Boards(0).nComponents > 0 Then
                'LOOP THROUGH EACH COMPONENT ON THE BOARD
                For X As Integer = 0 To objResultsIn.objECAD.Boards(0).nComponents - 1
                    'LOOP THROUGH EACH INSTANCE OF AN INDIVIDUAL COMPONENT
                    For J As Integer = 0 To objResultsIn.objECAD.Boards(0).Components(X).nInstances - 1
                        'RUN FUNCTIONS COMMON TO BOTH ProSTEP & MANUALLY KEYED INTO DESIGN
                        'UPDATE COMPONENT POSITIONS BASED ON ProSTEP FILE OR DESIGN INPUT
                        Select Case objResultsIn.objECAD.Boards(0).Components(X).Instances(J).Changed
                            Case clsInstance.InstanceChanged.Changed
                                'UPDATE COMPONENT POSITION
                                Call objCADInterface.UpdateComponentPosition(objResultsIn.objECAD.Boards(0).Components(X), J, objRevisions.objECAD.Boards(0).Height, True, IsSourceProstep(objRevisions.SourceFormat))
                            Case clsInstance.InstanceChanged.Configuration
                                ' Configuration changes are only flagged here; rebuilds wait for a
                                ' second pass so that all moves, deletes and height changes are
                                ' applied first.
                                blnSimulationComps = True
                            Case clsInstance.InstanceChanged.Geometry
                            Case clsInstance.InstanceChanged.Added
                                'BUILD THE PART IF NEEDED AND INSERT THE NEW INSTANCE
                                Call ApplyComponentUpdate(objResultsIn.objECAD.Boards(0).Components(X), J)
                            Case clsInstance.InstanceChanged.Removed
                                Call objCADInterface.DeleteComponentByRefDes(objResultsIn.objECAD.Boards(0).Components(X).Instances(J).RefDes)
                            Case clsInstance.InstanceChanged.HeightChanged
                                'CHANGE CONFIGURATION BY THE DIFFERENCE IN INSTANCE HEIGHT
                                Dim dHeightChange As Double = objResultsIn.objECAD.Boards(0).Components(X).Instances(J).InstanceHeight - objResultsIn.objECAD.Boards(0).Components(X).Instances(J).dLocation.instanceHeight
                                Call objCADInterface.ChangeConfigurationByRefDes(objResultsIn.objECAD.Boards(0).Components(X), J, dHeightChange)
                        End Select
                    Next J
                    Call ProgressBarValue(X + 1, objResultsIn.objECAD.Boards(0).nComponents)
                Next X
                'PROCESS ANY 3D MODEL CHANGES
                If blnSimulationComps = True Then
                    'LOOP THROUGH EACH COMPONENT ON THE BOARD
                    For X As Integer = 0 To objResultsIn.objECAD.Boards(0).nComponents - 1
                        'LOOP THROUGH EACH INSTANCE OF AN INDIVIDUAL COMPONENT
                        For J As Integer = 0 To objResultsIn.objECAD.Boards(0).Components(X).nInstances - 1
                            Select Case objResultsIn.objECAD.Boards(0).Components(X).Instances(J).Changed
                                Case clsInstance.InstanceChanged.Configuration
                                    ' Exit For leaves only the instance loop, so each component is
                                    ' rebuilt at most once, on its first Configuration instance,
                                    ' and library components are skipped.
                                    If objDatabase.IsComponentInLibrary(objResultsIn.objECAD.Boards(0).Components(X), False, True, False, False) Then Exit For

                                    ' The global orientation option replaces the component's own
                                    ' before its model is rebuilt.
                                    objResultsIn.objECAD.Boards(0).Components(X).Orientation = cwOPTDEF.clsOptions.Instance.Orientation

                                    Call BuildCADModel(objResultsIn.objECAD.Boards(0).Components(X), True, byReturnStatus)

                                    ' Called again after the build with the second flag True; its
                                    ' result is not used.
                                    Call objDatabase.IsComponentInLibrary(objResultsIn.objECAD.Boards(0).Components(X), True, True, False, False)

                                    Exit For
                            End Select
                        Next J

                        Call ProgressBarValue(X + 1, objResultsIn.objECAD.Boards(0).nComponents)

                        ' Checked after each component. Once the stage leaves BuildCAD, this
                        ' returns True without adding components, marking library parts or
                        ' refreshing views.
                        If objRevisions.BuildStage <> cwUDTDEF.clsECADRevisions.eBuildStage.BuildCAD Then
                            Me.Cursor = Cursors.Default
                            Return True
                        End If
                    Next X

                    'ADD COMPONENTS TO SWX ASSEMBLY
                    Call objCADInterface.AddComponentsToAssembly(objResultsIn.objECAD.Boards(0).Components, objRevisions.SourceAppName, False, "", True, True)

                    Call MarkLibraryComponents(objRevisions, False, False)

                    'REFRESH VIEWS
                    Call RefreshChildForms(True, True, "CO", False, False)
                End If

            End If

            Me.Cursor = Cursors.Default
            Return True

        Catch Ex As Exception
            ' Any error returns False, and changes already applied to the assembly are not undone
            ' here.
            Return False
        Finally
            ' Restores the cursor on every exit, including the early returns.
            Me.Cursor = Cursors.Default
        End Try

    End Function

#End Region

End Class
