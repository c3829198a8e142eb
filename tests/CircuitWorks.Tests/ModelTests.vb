Imports System.IO
Imports cwUDTDEF
Imports IC = cwUDTDEF.clsInstance.InstanceChanged

Public Class ModelTests

    ' A 100 x 80 mm board: R1..R3 (R0805, 0.6 mm high), C1, route keep-out RK1, two holes, two layers.
    Private Shared Function NewBoard() As clsECADRevisions
        ' Builds one revision whose objECAD holds one board. The tests reach it as
        ' objECAD.Boards(0), with R0805 as Components(0).
        Dim revs As New clsECADRevisions With {.BoardName = "PCB1"}
        revs.AddRevision()
        Dim b = revs.objECAD.NewBoard("PCB1")
        b.Height = 1.6
        Rect(b.Shape.AddExtrusion(, 1.6), 0, 0, 100, 80)
        Dim r = b.NewComponent("R0805", "RES-10K")
        r.Height = 0.6
        Rect(r.Shape.AddExtrusion(, 0.6), -1, -0.6, 1, 0.6)
        For i = 1 To 3
            Dim inst = r.NewInstance("R" & i)
            inst.Xpos = 10 * i : inst.Ypos = 10
        Next
        ' C0603 is given COMP_PCB_PART explicitly, while R0805 takes the default type.
        Dim c = b.NewComponent("C0603", "CAP-1U", clsBaseComponent.ComponentType.COMP_PCB_PART)
        c.Height = 0.8
        c.NewInstance("C1").Xpos = 40
        Dim k = b.NewKeepout("RK", "RK1")
        k.Height = 2
        Rect(k.Shape.AddExtrusion(, 2), 60, 60, 70, 70)
        b.AddHole(New clsHole(5, 5, 3, False))
        b.AddHole(New clsHole(95, 75, 1, True))
        revs.objECAD.AddLayer("TOP", clsLayer.layerType.cwTopLayer, 0.035)
        revs.objECAD.AddLayer("BOTTOM", clsLayer.layerType.cwBottomLayer, 0.035)
        Return revs
    End Function

    ' RefDes -> list of (changes, component index, instance index) of a compare result
    Private Shared Function ResultRows(ByVal res As clsUDTDEF) As Dictionary(Of String, List(Of Tuple(Of IC, Integer, Integer)))
        ' Each RefDes holds a list because the result is read component by component and instance
        ' by instance, and nothing here rules out a repeated RefDes.
        Dim d As New Dictionary(Of String, List(Of Tuple(Of IC, Integer, Integer)))
        If res.nBoards = 0 Then Return d
        For j = 0 To res.Boards(0).nComponents - 1
            For k = 0 To res.Boards(0).Components(j).nInstances - 1
                Dim i = res.Boards(0).Components(j).Instances(k)
                If Not d.ContainsKey(i.RefDes) Then d(i.RefDes) = New List(Of Tuple(Of IC, Integer, Integer))
                d(i.RefDes).Add(Tuple.Create(i.Changed, j, k))
            Next
        Next
        Return d
    End Function

    Private Shared Function Compare(ByVal cmp As clsCWCompare, ByVal a As clsECADRevisions, ByVal b As clsECADRevisions, Optional ByVal edmdMode As Boolean = False) As clsUDTDEF
        Dim err As String = ""
        ' Compares the latest revision of a (named "A") with that of b (named "B"). Only edmdMode
        ' varies between calls, and the result model is objResults.objECAD.
        Assert.True(cmp.Compare(a.latest, "", b.latest, "", "A", "B", True, False, True, err, edmdMode, False, False))
        Return cmp.objResults.objECAD
    End Function

    <Fact>
    Public Sub CompareFindsMovedAddedRemovedAndHeightChangesAndMergeAppliesOne()
        Dim a = NewBoard(), b = NewBoard()
        Dim r1 = Inst(b, "R1")
        ' R1 moves +2 in X and turns to 90 degrees, so a single Changed row covers both.
        r1.Xpos += 2 : r1.Rotation = 90
        Inst(b, "R2").InstanceHeight = 1.2
        b.objECAD.Boards(0).RemoveInstanceFromBoard(Inst(b, "R3"))
        b.objECAD.Boards(0).Components(0).NewInstance("R4").Xpos = 50

        Dim cmp As New clsCWCompare
        Dim res = Compare(cmp, a, b)
        Dim rows = ResultRows(res)
        ' Only instances that differ are listed; C1 and the unchanged parts are absent.
        Assert.Equal({"R1", "R2", "R3", "R4"}, rows.Keys.OrderBy(Function(x) x).ToArray())
        Assert.Equal(IC.Changed, rows("R1").Single().Item1)
        Assert.Equal(IC.HeightChanged, rows("R2").Single().Item1)
        Assert.Equal(IC.Removed, rows("R3").Single().Item1)
        Assert.Equal(IC.Added, rows("R4").Single().Item1)
        Dim moved = res.Boards(0).Components(rows("R1")(0).Item2).Instances(rows("R1")(0).Item3)
        ' dLocation holds the difference, not the new place: Xpos 2 is 12 - 10, and Rotation 90 is
        ' the turn.
        Assert.Equal(2, moved.dLocation.Xpos, 6)
        Assert.Equal(90, moved.dLocation.Rotation, 6)
        Assert.False(moved.dLocation.OnTop)
        ' the CAD update takes InstanceHeight - dLocation.instanceHeight as the height change
        Dim h = res.Boards(0).Components(rows("R2")(0).Item2).Instances(rows("R2")(0).Item3)
        ' 1.2 - 0.6 = 0.6 is the height change for R2.
        Assert.Equal(1.2 - 0.6, h.InstanceHeight - h.dLocation.instanceHeight, 6)
        Assert.Equal(0, res.nLayers)
        ' Unchanged keep-outs, holes, layers and board rows are left out of the result.
        Assert.Equal(0, res.Boards(0).nKeepouts() + res.Boards(0).nNonPlatedHoles() + res.Boards(0).nPlatedHoles() + res.Boards(0).nInstances)
        Assert.Equal("A", cmp.GetobjAName())
        Assert.True(cmp.GetCWtoCW())

        ' "update A from B" for the moved row, then for the removed one
        Assert.True(cmp.MergeChange("CO", rows("R1")(0).Item2, rows("R1")(0).Item3, False))
        Assert.Equal(12, Inst(a, "R1").Xpos, 6)
        Assert.Same(a.objECAD.Boards(0).Components(0), Inst(a, "R1").parentComponent)
        ' Merging a Removed row deletes R3 from A.
        Assert.True(cmp.MergeChange("CO", rows("R3")(0).Item2, rows("R3")(0).Item3, False))
        Assert.Null(Inst(a, "R3"))
        ' A fresh compare after both merges leaves only R2 and R4 different.
        rows = ResultRows(Compare(New clsCWCompare, a, b))
        Assert.Equal({"R2", "R4"}, rows.Keys.OrderBy(Function(x) x).ToArray())
    End Sub

    <Fact>
    Public Sub CompareMarksKeepoutsHolesLayersAndBoardAndReportsNoBoardWhenEqual()
        Dim a = NewBoard(), b = NewBoard()
        Dim cmp As New clsCWCompare
        Dim same = Compare(cmp, a, b)
        ' Equal models give no boards and no layers.
        Assert.Equal(0, same.nBoards)
        Assert.Equal(0, same.nLayers)

        Dim bb = b.objECAD.Boards(0)
        ' Shifting the keep-out 3 in X and raising it from 2 to 4 yields one row flagged Changed
        ' Or HeightChanged, with dLocation.Xpos 3.
        For Each p In bb.RouteKeepOuts(0).Shape.Extrusions(0).Points
            p.X += 3
        Next
        bb.RouteKeepOuts(0).Height = 4
        ' Replacing the hole list gives the old hole at (5,5) as Removed and the new one at
        ' (50,50) as Added.
        bb.NonPlatedHoles = Nothing
        bb.AddHole(New clsHole(50, 50, 2, False))
        ' Height and extrusion Depth change together. The result has a HeightChanged
        ' board-instance row, Height 2.0, and no component rows.
        bb.Height = 2 : bb.Shape.Extrusions(0).Depth = 2     ' as the Properties pane sets a thickness: no outline row
        b.objECAD.Layers(1).height = 0.07
        Dim res = Compare(cmp, a, b)
        Dim k = res.Boards(0).RouteKeepOuts.Single()
        Assert.Equal(IC.Changed Or IC.HeightChanged, k.Instances(0).Changed)
        Assert.Equal(3, k.Instances(0).dLocation.Xpos, 6)
        Assert.Equal("RK", k.TypeCode)
        Assert.Equal({IC.Added, IC.Removed}, res.Boards(0).NonPlatedHoles.Select(Function(x) x.Changed).OrderBy(Function(x) x).ToArray())
        Assert.Equal(IC.HeightChanged, res.Layers.Single().Changed)
        Assert.Equal(IC.HeightChanged, res.Boards(0).Instances(0).Changed)
        Assert.Equal(2.0, res.Boards(0).Height)
        Assert.Equal(0, res.Boards(0).nComponents())
        ' the EDMD mode leaves out a thickness one side lacks (the J1 job), not one both boards carry
        Assert.Equal(IC.HeightChanged, Compare(New clsCWCompare, a, b, True).Boards(0).Instances(0).Changed)

        ' keep-out rows merge by their list code; both directions
        Assert.True(cmp.MergeChange("RK", 0, 0, False))
        Assert.Equal(4.0, a.objECAD.Boards(0).RouteKeepOuts(0).Height)
        Assert.Equal(63, a.objECAD.Boards(0).RouteKeepOuts(0).Shape.Extrusions(0).Points(0).X, 6)
        ' With True the merge goes the other way, putting A's 0.035 back into B's second layer.
        Assert.True(cmp.MergeChange("LY", 0, 0, True))
        Assert.Equal(0.035, b.objECAD.Layers(1).height)
    End Sub

    <Fact>
    Public Sub RulesFilterTheirItemsAndTheCountsFollow()
        Dim revs = NewBoard()
        Dim b = revs.objECAD.Boards(0)
        ' Two TOP traces, 0.1 and 0.5 wide; only the 0.1 trace meets Width < 0.25.
        Dim t1 = b.AddTrace(New clsTrace With {.Width = 0.1, .Layer = "TOP"})
        b.AddTrace(New clsTrace With {.Width = 0.5, .Layer = "TOP"})
        Dim rules As New clsRules
        ' "r3" matches the RefDes R3 regardless of case.
        rules.AddRule(New clsRule With {.RuleGeometry = cgRULE_GEOMETRY_COMPONENT}).AddItem("RefDes", clsRuleItem.enmOperator.StartsWith, "r3")
        rules.AddRule(New clsRule With {.RuleGeometry = cgRULE_GEOMETRY_TRACE}).AddItem("Width", clsRuleItem.enmOperator.LessThan, "0.25")
        b.ApplyRules(rules)

        Dim n As Integer
        Assert.Equal(1, b.nFilteredComponents())
        Assert.True(b.Components(0).IsFilteredOut)
        ' nComponentsOfType returns 2 for the type of Components(1) and sets n to 1.
        Assert.Equal(2, b.nComponentsOfType(b.Components(1).Type, n))
        Assert.Equal(1, n)
        Assert.Equal(1, b.nFilteredTraces())
        Assert.True(t1.IsFilteredOut)
        Assert.Equal(0, b.nFilteredNonPlatedHoles())

        ' an item must meet every condition (MatchAll) or any of them
        Dim rule = rules.Rules(0)
        ' With every condition required, a component must start with r3 and also be higher than
        ' 0.7. R0805 is 0.6, so none match. With MatchAll False, R0805 (through R3) and C0603
        ' (0.8) both match, which gives 2.
        rule.AddItem("Height", clsRuleItem.enmOperator.GreaterThan, "0.7")
        b.ApplyRules(rules)
        Assert.Equal(0, b.nFilteredComponents())
        rule.MatchAll = False
        b.ApplyRules(rules)
        Assert.Equal(2, b.nFilteredComponents())
        ' ToString joins the conditions with "or" when MatchAll is False.
        Assert.Equal("Components: RefDes starts with r3 or Height > 0.7", rule.ToString())

        ' a rule without conditions takes every item of its geometry; other kinds go to the outlines
        rules.AddRule(New clsRule With {.RuleGeometry = cgRULE_GEOMETRY_OUTLINE})
        b.ApplyRules(rules)
        Assert.Equal(1, b.nFilteredRouteKeepOuts())
        b.ApplyRules(Nothing)
        Assert.Equal(0, b.nFilteredComponents() + b.nFilteredTraces() + b.nFilteredRouteKeepOuts())
    End Sub

    <Fact>
    Public Sub CwxAndCwfFilesReadBackTheSameModelAndRules()
        Dim revs = NewBoard()
        Dim b = revs.objECAD.Boards(0)
        Dim t = b.AddTrace(New clsTrace With {.Width = 0.2, .Layer = "TOP"})
        t.Shape.AddExtrusion().AddPoint(1, 1)
        ' The second trace point carries an angle of 90.
        t.Shape.Extrusions(0).AddPoint(5, 1, 90)
        b.AddVia(New clsVia(3, 3, 0.3, 0.6))
        b.AddNote(New clsNote With {.Text = "FAB NOTE", .Xpos = 2, .TextHeight = 1.5})
        b.Components(0).Instances(1).OnTop = False
        b.Orientation = clsBaseComponent.ePCBOrientation.TopZPlus
        Dim dir = Path.Combine(Path.GetTempPath(), "cwudt" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            Dim ser As New clsSerializer
            Dim f1 = Path.Combine(dir, "a.cwx"), f2 = Path.Combine(dir, "b.cwx")
            Assert.True(ser.SerializeAsXML(f1, revs))
            Dim errs() As clsImportError = Nothing, bad As Boolean
            Dim back = ser.DeserializeFromXML(f1, bad, errs)
            Assert.False(bad)
            Assert.True(ser.SerializeAsXML(f2, back))
            ' Writing the read-back model produces identical text, so the round trip keeps
            ' everything the writer outputs.
            Assert.Equal(File.ReadAllText(f1), File.ReadAllText(f2))
            Dim bb = back.objECAD.Boards(0)
            ' After reading, instances point back to their own component, and the latest objECAD
            ' is the same object as Revisions(0).objECAD.
            Assert.Same(bb.Components(0), bb.Components(0).Instances(0).parentComponent)
            Assert.Same(back.objECAD, back.Revisions(0).objECAD)
            Assert.False(bb.Components(0).Instances(1).OnTop)
            ' The hole outline's second point reads back with angle 360.
            Assert.Equal(360.0, bb.NonPlatedHoles(0).Shape.Extrusions(0).Points(1).Angle)
            Assert.Equal("FAB NOTE", bb.Notes(0).Text)

            ' A missing file returns Nothing, sets bad, and gives exactly one Critical error.
            Assert.Null(ser.DeserializeFromXML(Path.Combine(dir, "none.cwx"), bad, errs))
            Assert.True(bad)
            Assert.Equal(clsImportError.enumSeverity.Critical, errs.Single().ErrorSeverity)

            ' .cwf: LoadRules flags the current format, LoadRulesFromEarlierFile the earlier (binary) one
            Dim rules As New clsRules
            rules.AddRule(New clsRule With {.RuleGeometry = cgRULE_GEOMETRY_VIA, .MatchAll = False}).AddItem("Diameter", clsRuleItem.enmOperator.GreaterOrEqual, "0.3")
            Dim rs As New clsRulesSerializer, flag As Boolean
            Dim cwf = Path.Combine(dir, "f.cwf"), old = Path.Combine(dir, "old.cwf")
            ' flag is True when LoadRules reads this format. LoadRulesFromEarlierFile also reads
            ' it but leaves flag False.
            Assert.True(rs.SaveRules(cwf, rules))
            Assert.Equal(rules.Rules(0).ToString(), rs.LoadRules(cwf, flag).Rules(0).ToString())
            Assert.True(flag)
            Assert.Equal(rules.Rules(0).ToString(), rs.LoadRulesFromEarlierFile(cwf, flag).Rules(0).ToString())
            Assert.False(flag)
            ' Writes the rules with BinaryFormatter as the earlier format. LoadRules reads it with
            ' flag False, and the earlier reader reads it with flag True.
            Using s As New FileStream(old, FileMode.Create)
                Call New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(s, rules)
            End Using
            Assert.Equal(1, rs.LoadRules(old, flag).nRules)
            Assert.False(flag)
            Assert.Equal(1, rs.LoadRulesFromEarlierFile(old, flag).nRules)
            Assert.True(flag)
            ' A file that is no filter gives zero rules and flag False.
            File.WriteAllText(old, "not a filter")
            Assert.Equal(0, rs.LoadRules(old, flag).nRules)
            Assert.False(flag)
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub AcceptedRevisionChangesTheDataAndUndoRestoresIt()
        Dim revs = NewBoard(), moved = NewBoard()
        Inst(moved, "R1").Ypos = 30
        Dim cmp As New clsCWCompare
        Compare(cmp, revs, moved)
        ' The new revision holds a copy of the compare result, owned by roSldWks, which makes
        ' ReadyToSync True.
        Dim rev = revs.AddRevision()
        rev.objECAD = cmp.objResults.objECAD.CopyOf()
        rev.Owner = clsRevision.RevisionOwner.roSldWks
        Assert.True(revs.ReadyToSync())

        ' Accepting puts R1 at Ypos 30 in the latest model while revision 0 keeps 10.
        revs.AcceptRejectRevision(revs.GetRevisionPosition(rev), True, True, False, False, False)
        Assert.Equal(30.0, Inst(revs, "R1").Ypos)
        Assert.Equal(10.0, revs.Revisions(0).objECAD.Boards(0).Components(0).Instances(0).Ypos)
        Assert.True(revs.AnyChangesOfType(clsRevision.RevisionStatus.Changed, clsRevision.RevisionOwner.roSldWks))
        Assert.False(revs.AnyChangesOfType(clsRevision.RevisionStatus.Changed, clsRevision.RevisionOwner.eECAD))
        ' The single changed instance of the accepted revision is marked Accepted.
        Assert.Equal(clsInstance.RevisionStatus.Accepted, rev.objECAD.Boards(0).GetAllInstances().Single().Status)

        ' Undoing revision 1, the one added above, restores Ypos 10 and sets its status back to
        ' None.
        revs.UndoChange(1, False)
        Assert.Equal(10.0, Inst(revs, "R1").Ypos)
        Assert.Equal(clsRevision.RevisionStatus.None, rev.GetRevisionStatus())

        ' pending (CAD update running) becomes current once the update is done
        revs.AcceptRejectRevision(1, True, True, False, True, False)
        Assert.True(revs.AnyChangesOfType(clsRevision.RevisionStatus.Pending))
        revs.AcceptPendingChanges()
        Assert.Equal(clsRevision.RevisionStatus.REV_CURRENT, rev.Status)
    End Sub

    <Fact>
    Public Sub UntickedInstancesMoveToACopyWithoutInstances()
        Dim revs = NewBoard()
        Dim rev = revs.Revisions(0)
        Dim all = rev.objECAD.Boards(0).GetAllInstances()
        ' 4 component instances (R1 to R3 and C1), 2 holes and 1 keep-out. all(6) is RK1's
        ' instance, whose RefDes is empty.
        Assert.Equal(4 + 2 + 1, all.Length)
        ' CopyOf(False) copies without instances, and GetAllInstances on it gives Nothing rather
        ' than an empty array.
        Dim copy = rev.CopyOf(False)
        Assert.Null(copy.objECAD.Boards(0).GetAllInstances())
        For Each i In {all(1), all(6)}
            ' Adding RK1's instance with True brings the keep-out itself into the copy. Removing
            ' it from rev leaves 0 keep-outs there and 5 instances.
            copy.objECAD.Boards(0).AddInstance(i, True)
            rev.objECAD.Boards(0).RemoveInstanceFromBoard(i)
        Next
        Assert.Equal({"R2", ""}, copy.objECAD.Boards(0).GetAllInstances().Select(Function(x) x.RefDes).ToArray())
        Assert.Equal("RK1", copy.objECAD.Boards(0).RouteKeepOuts(0).Name)
        Assert.Equal(0, rev.objECAD.Boards(0).nRouteKeepOuts())
        Assert.Equal(5, rev.objECAD.Boards(0).GetAllInstances().Length)
    End Sub
End Class
