' Moves edits from the property panels back into the board data, and shows a status-bar message
' about the item selected in a tree. SaveItemProperties picks a property control from the selected
' node's two-letter type and tells it to write into either the latest data or one stored revision.
' ShowStatusMessage reads that same shared objRevisions data and its selection list to choose a
' warning, a change message or an empty status. Both methods use the same numbering: revision IDs
' below 2 mean the latest data, higher IDs map to Revisions(revisionID - 2), and component numbers
' count from 1, so they are lowered by one to index zero-based collections.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports DotNetBarX = DevComponents.DotNetBar
Imports Microsoft.VisualBasic.Compatibility.VB6

Imports System.Windows.Forms
Imports System.Xml.XPath
Imports System.Xml.XmlNode
Imports cwLanguage
Imports cwDatabase
Imports cwLibrary
Imports cwFilterControl.ctlFilter
Imports cwUDTDEF
Imports cwUDTTreeCtl
Imports cwPropertiesCtl


Partial Public Class frmCWMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

    'Saves the currently selected item
    Private Sub SaveItemProperties(ByRef objSelectedItem As clsSelectedItem)
        ' The item's fields are copied into locals once and every branch reads only these copies;
        ' this method never writes back to the item even though it is passed ByRef.
        Dim myRevisionID As Integer = objSelectedItem.revisionID
        Dim myNodeType As String = objSelectedItem.nodeType
        Dim myCptID As Integer = objSelectedItem.cptID
        Dim myInstID As Integer = objSelectedItem.instID
        ' Only the BO/BD branch uses the extrude ID; every other branch ignores it.
        Dim myExtrudeID As Integer = objSelectedItem.extrudeID
        ' Each case handles one node type. Types with no case here, such as HK, SM or any unknown
        ' code, match nothing, so nothing is saved.
        Select Case myNodeType
            Case "ID" 'Name & Info string at first level
                ' The save runs only while the panel for this node type is showing. If the panel
                ' is hidden, the call is skipped and nothing is written.
                If ctlFileInfo.Visible = True Then
                    ' Revision IDs 0 and 1 save with mode 0 and IDs 2 and up with mode 1. This
                    ' branch hands the whole objRevisions object to the control rather than a
                    ' single revision.
                    If myRevisionID < 2 Then
                        ctlFileInfo.SaveUDT(objRevisions, 0)
                    Else
                        ctlFileInfo.SaveUDT(objRevisions, 1)
                    End If
                End If
            Case "RV" 'Revision string 
                If ctlRevision.Visible = True Then
                End If

            ' BO and BD nodes share one save. The extrude ID from the selection is passed through
            ' unchanged along with the fixed True argument.
            Case "BO", "BD" 'Board Data
                If ctlBoard.Visible = True Then
                    If myRevisionID < 2 Then
                        ctlBoard.SaveObjECAD(objRevisions.latest, myExtrudeID, True, 0)
                    Else
                        ' Stored revisions are numbered from 2 in the tree, so revisionID 4 saves
                        ' into Revisions(2) with mode 1, while revisionID 0 or 1 saves into
                        ' objRevisions.latest with mode 0.
                        ctlBoard.SaveObjECAD(objRevisions.Revisions(myRevisionID - 2), myExtrudeID, True, 1)
                    End If
                End If
            Case "CO" 'Components
                ' instID 0 selects the component's own properties, and any other value selects one
                ' of its instances. ShowStatusMessage reads the same selection as Instances(instID
                ' - 1).
                If myInstID = 0 Then
                    ' HelpID is set here, next to the save, so the help context follows whether a
                    ' component or an instance was saved.
                    HelpID = 452 'Old HelpID =circuitworks.chm::/104.htm
                    If myRevisionID < 2 Then
                        ' Both revision branches call the same parameterless save, so the revision
                        ' ID does not change what happens for components.
                        ctlComponent.SaveComponent()
                    Else
                        ctlComponent.SaveComponent()
                    End If
                Else
                    ' An instance selection sets its own help ID before the instance panel saves.
                    HelpID = 453 'Old HelpID =circuitworks.chm::/107.htm
                    If myRevisionID < 2 Then
                        ' As with components, the latest-data branch and the stored-revision
                        ' branch make the identical call.
                        ctlInstance.SaveObjECAD()
                    Else
                        ctlInstance.SaveObjECAD()
                    End If
                End If
            ' Non-plated holes use the shared ctlHole panel and its parameterless save, whatever
            ' the revision.
            Case "NH" 'Board Non Plated Holes
                If ctlHole.Visible = True Then
                    If myRevisionID < 2 Then
                        ctlHole.SaveUDT()
                    Else
                        ctlHole.SaveUDT()
                    End If
                End If
            ' Plated holes go through exactly the same panel and call as non-plated holes.
            Case "PH" 'Board Plated Holes
                If ctlHole.Visible = True Then
                    If myRevisionID < 2 Then
                        ctlHole.SaveUDT()
                    Else
                        ctlHole.SaveUDT()
                    End If
                End If
            ' Keepout, keepin, group and other-outline nodes all save through ctlOutline, and only
            ' the component type differs. cptID - 1 turns the tree's 1-based number into a
            ' zero-based index, so cptID 3 saves entry 2.
            Case "CK" 'Board Keepout Areas
                If ctlOutline.Visible = True Then
                    If myRevisionID < 2 Then
                        ctlOutline.SaveUDT(objRevisions.latest, clsBaseComponent.ComponentType.kPlacementKeepout, myCptID - 1, 0)
                    Else
                        ctlOutline.SaveUDT(objRevisions.Revisions(myRevisionID - 2), clsBaseComponent.ComponentType.kPlacementKeepout, myCptID - 1, 1)
                    End If
                End If
            ' Route keepouts follow the same revision selection and zero-based index as placement
            ' keepouts.
            Case "RK" 'Board Keepout Areas
                If ctlOutline.Visible = True Then
                    If myRevisionID < 2 Then
                        ctlOutline.SaveUDT(objRevisions.latest, clsBaseComponent.ComponentType.kRouteKeepout, myCptID - 1, 0)
                    Else
                        ctlOutline.SaveUDT(objRevisions.Revisions(myRevisionID - 2), clsBaseComponent.ComponentType.kRouteKeepout, myCptID - 1, 1)
                    End If
                End If
            ' Via keepouts use the same outline save, changing only the component type.
            Case "VK" 'Board Keepout Areas
                If ctlOutline.Visible = True Then
                    If myRevisionID < 2 Then
                        ctlOutline.SaveUDT(objRevisions.latest, clsBaseComponent.ComponentType.kViaKeepout, myCptID - 1, 0)
                    Else
                        ctlOutline.SaveUDT(objRevisions.Revisions(myRevisionID - 2), clsBaseComponent.ComponentType.kViaKeepout, myCptID - 1, 1)
                    End If
                End If
            ' Trace keepouts use the same outline save, changing only the component type.
            Case "TK" 'Board Keepout Areas
                If ctlOutline.Visible = True Then
                    If myRevisionID < 2 Then
                        ctlOutline.SaveUDT(objRevisions.latest, clsBaseComponent.ComponentType.kTraceKeepout, myCptID - 1, 0)
                    Else
                        ctlOutline.SaveUDT(objRevisions.Revisions(myRevisionID - 2), clsBaseComponent.ComponentType.kTraceKeepout, myCptID - 1, 1)
                    End If
                End If
            ' PK is saved as a test-point keepout, SK as a silk keepout.
            Case "PK", "SK" 'Board Keepout Areas
                ' The type is chosen before the visibility check, so the same value serves both
                ' the latest-data call and the stored-revision call.
                Dim keepoutType = If(myNodeType = "PK", clsBaseComponent.ComponentType.TestPKeepOut, clsBaseComponent.ComponentType.kSilkKeepout)
                If ctlOutline.Visible = True Then
                    If myRevisionID < 2 Then
                        ctlOutline.SaveUDT(objRevisions.latest, keepoutType, myCptID - 1, 0)
                    Else
                        ctlOutline.SaveUDT(objRevisions.Revisions(myRevisionID - 2), keepoutType, myCptID - 1, 1)
                    End If
                End If
            ' Placement keepins use the outline panel with the keepin component type.
            Case "CI" 'Board Keepin Areas
                If ctlOutline.Visible = True Then
                    If myRevisionID < 2 Then
                        ctlOutline.SaveUDT(objRevisions.latest, clsBaseComponent.ComponentType.kPlacementKeepin, myCptID - 1, 0)
                    Else
                        ctlOutline.SaveUDT(objRevisions.Revisions(myRevisionID - 2), clsBaseComponent.ComponentType.kPlacementKeepin, myCptID - 1, 1)
                    End If
                End If
            ' Route keepins mirror placement keepins, changing only the component type.
            Case "RI" 'Board Keepin Areas
                If ctlOutline.Visible = True Then
                    If myRevisionID < 2 Then
                        ctlOutline.SaveUDT(objRevisions.latest, clsBaseComponent.ComponentType.kRouteKeepin, myCptID - 1, 0)
                    Else
                        ctlOutline.SaveUDT(objRevisions.Revisions(myRevisionID - 2), clsBaseComponent.ComponentType.kRouteKeepin, myCptID - 1, 1)
                    End If
                End If
            ' Component groups are saved as outlines with the kCompGroup type.
            Case "CG" 'Board Component Groups
                If ctlOutline.Visible = True Then
                    If myRevisionID < 2 Then
                        ctlOutline.SaveUDT(objRevisions.latest, clsBaseComponent.ComponentType.kCompGroup, myCptID - 1, 0)
                    Else
                        ctlOutline.SaveUDT(objRevisions.Revisions(myRevisionID - 2), clsBaseComponent.ComponentType.kCompGroup, myCptID - 1, 1)
                    End If
                End If
            ' Other outlines use the outline panel with the kOtherOutline type.
            Case "OO" 'Board Other Outlines
                If ctlOutline.Visible = True Then
                    If myRevisionID < 2 Then
                        ctlOutline.SaveUDT(objRevisions.latest, clsBaseComponent.ComponentType.kOtherOutline, myCptID - 1, 0)
                    Else
                        ctlOutline.SaveUDT(objRevisions.Revisions(myRevisionID - 2), clsBaseComponent.ComponentType.kOtherOutline, myCptID - 1, 1)
                    End If
                End If
            ' Traces, filled areas, pads, text, vias and layers each have their own panel. All of
            ' them take the same target, zero-based index and 0/1 mode as the outline saves.
            Case "TR" 'Traces
                If ctlTrace.Visible = True Then
                    If myRevisionID < 2 Then
                        ctlTrace.SaveUDT(objRevisions.latest, myCptID - 1, 0)
                    Else
                        ctlTrace.SaveUDT(objRevisions.Revisions(myRevisionID - 2), myCptID - 1, 1)
                    End If
                End If
            ' Filled areas follow the same target, index and mode pattern as traces.
            Case "FA" 'Filled Areas
                If ctlFilledArea.Visible = True Then
                    If myRevisionID < 2 Then
                        ctlFilledArea.SaveUDT(objRevisions.latest, myCptID - 1, 0)
                    Else
                        ctlFilledArea.SaveUDT(objRevisions.Revisions(myRevisionID - 2), myCptID - 1, 1)
                    End If
                End If
            ' Pads follow the same target, index and mode pattern.
            Case "PD" 'Pads
                If ctlPad.Visible = True Then
                    If myRevisionID < 2 Then
                        ctlPad.SaveUDT(objRevisions.latest, myCptID - 1, 0)
                    Else
                        ctlPad.SaveUDT(objRevisions.Revisions(myRevisionID - 2), myCptID - 1, 1)
                    End If
                End If
            ' NN nodes save through the text panel with the same pattern.
            Case "NN" 'Text
                If ctlText.Visible = True Then
                    If myRevisionID < 2 Then
                        ctlText.SaveUDT(objRevisions.latest, myCptID - 1, 0)
                    Else
                        ctlText.SaveUDT(objRevisions.Revisions(myRevisionID - 2), myCptID - 1, 1)
                    End If
                End If
            ' VA nodes save through ctlVia.
            Case "VA" 'Drill/Slot
                If ctlVia.Visible = True Then
                    If myRevisionID < 2 Then
                        ctlVia.SaveUDT(objRevisions.latest, myCptID - 1, 0)
                    Else
                        ctlVia.SaveUDT(objRevisions.Revisions(myRevisionID - 2), myCptID - 1, 1)
                    End If
                End If
            ' Layers save through ctlLayer. This is the last case, so any code after LY in the
            ' tree saves nothing.
            Case "LY" 'Layers
                If ctlLayer.Visible = True Then
                    If myRevisionID < 2 Then
                        ctlLayer.SaveUDT(objRevisions.latest, myCptID - 1, 0)
                    Else
                        ctlLayer.SaveUDT(objRevisions.Revisions(myRevisionID - 2), myCptID - 1, 1)
                    End If
                End If

        End Select

    End Sub
    ''' <summary>
    ''' Shows a status message for the single selected tree item. Tree = 1 is the default-properties
    ''' tree, which always reads the latest data. Any other value is the revisions tree, which reads
    ''' Revisions(revisionID - 2), as SaveItemProperties does.
    ''' </summary>
    Private Sub ShowStatusMessage(ByVal Tree As Byte)
        ' Any exception raised while reading the data, such as an index outside a collection, is
        ' caught and ignored. The method then ends without setting a new status.
        Try
            ' With no selection or with several selected items, the status bar is left as it is.
            If objRevisions.nSelectedItems = 1 Then
                ' The tree numbers Revisions(i) as i + 2 (1 is the latest data), so this counts from 1.
                Dim myRevisionID As Integer = objRevisions.selectedItems(0).revisionID - 1
                ' The node type, component number and instance number are read from the single
                ' selected item, just as SaveItemProperties reads them.
                Dim myNodeType As String = objRevisions.selectedItems(0).nodeType
                Dim myCptID As Integer = objRevisions.selectedItems(0).cptID
                Dim myInstID As Integer = objRevisions.selectedItems(0).instID
                ' The revisions-tree branches for holes, keepouts, keepins and outlines assign
                ' this variable, and then query its change state.
                Dim instance As clsInstance
                ' In the default-properties tree, only board and component nodes can raise a
                ' warning; every other type clears the message.
                If Tree = 1 Then 'Default Props.
                    Select Case myNodeType
                        Case "BO"
                            ' A board whose height is zero gets a warning. Any other height clears
                            ' the message.
                            If objRevisions.latest.objECAD.Boards(0).Height = 0 Then
                                StatusMessage(cwLanguage.clsLanguage.langStr(407), LVL.warning)
                            Else
                                StatusMessage("", LVL.normal)
                            End If
                        Case "CO"
                            ' For the component itself, a positive component number with zero
                            ' height gives a warning. Component number 0 only clears the message.
                            If myInstID = 0 Then
                                If myCptID > 0 Then
                                    If objRevisions.latest.objECAD.Boards(0).Components(myCptID - 1).Height = 0 Then
                                        StatusMessage(cwLanguage.clsLanguage.langStr(1238), LVL.warning)
                                    Else
                                        StatusMessage("", LVL.normal)
                                    End If
                                Else
                                    StatusMessage("", LVL.normal)
                                End If
                            Else
                                If myInstID > 0 Then
                                    ' Both numbers count from 1, so cptID 2 with instID 3 reads
                                    ' Components(1).Instances(2). An empty RefDes warns; a
                                    ' negative instID skips this check and clears.
                                    If objRevisions.latest.objECAD.Boards(0).Components(myCptID - 1).Instances(myInstID - 1).RefDes = "" Then
                                        StatusMessage(cwLanguage.clsLanguage.langStr(476), LVL.warning)
                                    Else
                                        StatusMessage("", LVL.normal)
                                    End If
                                Else
                                    StatusMessage("", LVL.normal)
                                End If
                            End If
                        ' Every other node type in the default tree clears the message.
                        Case Else
                            StatusMessage("", LVL.normal)
                    End Select
                Else
                    ' The latest data (0 here) has no entry in Revisions, so no message is set or
                    ' cleared for it.
                    If myRevisionID > 0 Then
                        ' Revision messages are raised at error level rather than warning level.
                        ' Each object kind has its own set of message strings.
                        Select Case myNodeType
                            Case "BO" 'Board Data
                                ' In a stored revision, a board whose shape has at least one
                                ' extrusion shows a message; with no extrusions, the message is
                                ' cleared.
                                If objRevisions.Revisions(myRevisionID - 1).objECAD.Boards(0).Shape.nExtrusions > 0 Then
                                    StatusMessage(cwLanguage.clsLanguage.langStr(1412), LVL.error)
                                Else
                                    StatusMessage("", LVL.normal)
                                End If
                            Case "CO" 'Components
                                ' Both numbers must be positive. Otherwise this branch has no
                                ' Else, so no message is set or cleared. Example: revisionID 3
                                ' gives myRevisionID 2, which reads Revisions(1).
                                If myCptID > 0 And myInstID > 0 Then
                                    ' The instance reports one of four change states, each with
                                    ' its own message. Any other state clears the status.
                                    Select Case objRevisions.Revisions(myRevisionID - 1).objECAD.Boards(0).Components(myCptID - 1).Instances(myInstID - 1).Changed()
                                        Case clsInstance.InstanceChanged.ADDED
                                            StatusMessage(cwLanguage.clsLanguage.langStr(474), LVL.error)
                                        Case clsInstance.InstanceChanged.Removed
                                            StatusMessage(cwLanguage.clsLanguage.langStr(475), LVL.error)
                                        Case clsInstance.InstanceChanged.FLAGGED
                                            StatusMessage(cwLanguage.clsLanguage.langStr(1394), LVL.error)
                                        Case clsInstance.InstanceChanged.CHANGED
                                            StatusMessage(cwLanguage.clsLanguage.langStr(1395), LVL.error)
                                        Case Else
                                            StatusMessage("", LVL.normal)
                                    End Select
                                End If
                            ' For holes, only the first instance, Instances(0), of the chosen hole
                            ' is checked. cptID 0 leaves the status unchanged.
                            Case "NH", "PH" 'Board Holes. Holes (2nd level)
                                If myCptID > 0 Then
                                    If myNodeType = "NH" Then
                                        ' NH reads the non-plated hole list, and PH reads the
                                        ' plated list.
                                        instance = objRevisions.Revisions(myRevisionID - 1).objECAD.Boards(0).NonPlatedHoles(myCptID - 1).Instances(0)
                                    Else
                                        instance = objRevisions.Revisions(myRevisionID - 1).objECAD.Boards(0).PlatedHoles(myCptID - 1).Instances(0)
                                    End If
                                    ' Plated and non-plated holes share one set of four change
                                    ' messages.
                                    Select Case instance.Changed()
                                        Case clsInstance.InstanceChanged.ADDED
                                            StatusMessage(cwLanguage.clsLanguage.langStr(1404), LVL.error)
                                        Case clsInstance.InstanceChanged.Removed
                                            StatusMessage(cwLanguage.clsLanguage.langStr(1396), LVL.error)
                                        Case clsInstance.InstanceChanged.FLAGGED
                                            StatusMessage(cwLanguage.clsLanguage.langStr(1400), LVL.error)
                                        Case clsInstance.InstanceChanged.CHANGED
                                            StatusMessage(cwLanguage.clsLanguage.langStr(1408), LVL.error)
                                        Case Else
                                            StatusMessage("", LVL.normal)
                                    End Select
                                End If
                            ' This list also covers HK and SM, which SaveItemProperties has no
                            ' case for. CK falls to the inner Case Else and reads CompKeepOuts.
                            Case "CK", "RK", "VK", "TK", "PK", "SK", "HK", "SM" 'Board Keepout Areas. KeepOuts (2nd level)
                                If myCptID > 0 Then
                                    ' The node type only picks which keepout list to read. After
                                    ' that, every keepout kind is judged through the first
                                    ' instance of the chosen entry.
                                    Select Case myNodeType
                                        Case "RK"
                                            instance = objRevisions.Revisions(myRevisionID - 1).objECAD.Boards(0).RouteKeepOuts(myCptID - 1).Instances(0)
                                        Case "VK"
                                            instance = objRevisions.Revisions(myRevisionID - 1).objECAD.Boards(0).ViaKeepOuts(myCptID - 1).Instances(0)
                                        Case "TK"
                                            instance = objRevisions.Revisions(myRevisionID - 1).objECAD.Boards(0).TraceKeepOuts(myCptID - 1).Instances(0)
                                        Case "PK"
                                            instance = objRevisions.Revisions(myRevisionID - 1).objECAD.Boards(0).TestPKeepOuts(myCptID - 1).Instances(0)
                                        Case "SK"
                                            instance = objRevisions.Revisions(myRevisionID - 1).objECAD.Boards(0).SilkKeepOuts(myCptID - 1).Instances(0)
                                        Case "HK"
                                            instance = objRevisions.Revisions(myRevisionID - 1).objECAD.Boards(0).HoleKeepOuts(myCptID - 1).Instances(0)
                                        Case "SM"
                                            instance = objRevisions.Revisions(myRevisionID - 1).objECAD.Boards(0).SoldermaskKeepOuts(myCptID - 1).Instances(0)
                                        Case Else
                                            ' Only CK reaches this Case Else, because the outer
                                            ' case admits just the eight listed codes.
                                            instance = objRevisions.Revisions(myRevisionID - 1).objECAD.Boards(0).CompKeepOuts(myCptID - 1).Instances(0)
                                    End Select
                                    ' All eight keepout kinds share one set of four change
                                    ' messages.
                                    Select Case instance.Changed()
                                        Case clsInstance.InstanceChanged.ADDED
                                            StatusMessage(cwLanguage.clsLanguage.langStr(1405), LVL.error)
                                        Case clsInstance.InstanceChanged.Removed
                                            StatusMessage(cwLanguage.clsLanguage.langStr(1397), LVL.error)
                                        Case clsInstance.InstanceChanged.FLAGGED
                                            StatusMessage(cwLanguage.clsLanguage.langStr(1401), LVL.error)
                                        Case clsInstance.InstanceChanged.CHANGED
                                            StatusMessage(cwLanguage.clsLanguage.langStr(1409), LVL.error)
                                        Case Else
                                            StatusMessage("", LVL.normal)
                                    End Select
                                End If
                            ' CI reads CompKeepIns and RI reads RouteKeepIns, each through its
                            ' first instance.
                            Case "CI", "RI" 'Board Keepin Areas
                                If myCptID > 0 Then
                                    If myNodeType = "CI" Then
                                        instance = objRevisions.Revisions(myRevisionID - 1).objECAD.Boards(0).CompKeepIns(myCptID - 1).Instances(0)
                                    Else
                                        instance = objRevisions.Revisions(myRevisionID - 1).objECAD.Boards(0).RouteKeepIns(myCptID - 1).Instances(0)
                                    End If
                                    ' Both keepin kinds share one set of change messages.
                                    Select Case instance.Changed()
                                        Case clsInstance.InstanceChanged.ADDED
                                            StatusMessage(cwLanguage.clsLanguage.langStr(1406), LVL.error)
                                        Case clsInstance.InstanceChanged.Removed
                                            StatusMessage(cwLanguage.clsLanguage.langStr(1398), LVL.error)
                                        Case clsInstance.InstanceChanged.FLAGGED
                                            StatusMessage(cwLanguage.clsLanguage.langStr(1402), LVL.error)
                                        Case clsInstance.InstanceChanged.CHANGED
                                            StatusMessage(cwLanguage.clsLanguage.langStr(1410), LVL.error)
                                        Case Else
                                            StatusMessage("", LVL.normal)
                                    End Select
                                End If
                            ' CG reads CompGroups and OO reads OtherOutlines, and both kinds share
                            ' the same four messages below.
                            Case "CG", "OO" 'Board Component Groups
                                If myCptID > 0 Then
                                    If myNodeType = "CG" Then
                                        instance = objRevisions.Revisions(myRevisionID - 1).objECAD.Boards(0).CompGroups(myCptID - 1).Instances(0)
                                    Else
                                        instance = objRevisions.Revisions(myRevisionID - 1).objECAD.Boards(0).OtherOutlines(myCptID - 1).Instances(0)
                                    End If
                                    ' As with the other outline-type nodes, only the first
                                    ' instance's change state decides the message.
                                    Select Case instance.Changed()
                                        Case clsInstance.InstanceChanged.ADDED
                                            StatusMessage(cwLanguage.clsLanguage.langStr(1407), LVL.error)
                                        Case clsInstance.InstanceChanged.Removed
                                            StatusMessage(cwLanguage.clsLanguage.langStr(1399), LVL.error)
                                        Case clsInstance.InstanceChanged.FLAGGED
                                            StatusMessage(cwLanguage.clsLanguage.langStr(1403), LVL.error)
                                        Case clsInstance.InstanceChanged.CHANGED
                                            StatusMessage(cwLanguage.clsLanguage.langStr(1411), LVL.error)
                                        Case Else
                                            StatusMessage("", LVL.normal)
                                    End Select
                                End If
                            ' Any other node type in a stored revision, such as traces or pads,
                            ' clears the message.
                            Case Else
                                StatusMessage("", LVL.normal)
                        End Select
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
