Imports System.IO
Imports cwLanguage
Imports IC = cwUDTDEF.clsInstance.InstanceChanged

''' <summary>Compares two revisions (A, B). objResults.objECAD holds only the differences, each item
''' a copy of its B state (A state when removed): layers (Added, Removed, HeightChanged); Boards(0)
''' with B's board data, Instances(0).Changed = 1 moved/outline, 16 height; holes (Added, Removed,
''' Changed); keep-outs with Instances(0).Changed bits 1 moved, 2 added, 4 removed, 8 outline or
''' attributes, 16 height; component instances, one entry per kind of change: Moved (dLocation =
''' B - A), HeightChanged (InstanceHeight - dLocation.instanceHeight = new - old height),
''' Configuration (part or its outline/height changed), Added (only in B), Removed (only in A).
''' nBoards = 0 when the boards do not differ.</summary>
Public Class clsCWCompare
    ''' <summary>
    ''' Set to Nothing at the start of every Compare and replaced only when Compare succeeds;
    ''' MergeChange refuses to run while it is Nothing, and its row indexes point into this result.
    ''' </summary>
    Public objResults As clsRevision
    ''' <summary>
    ''' The revisions from the last Compare call; MergeChange edits their objECAD models in place.
    ''' </summary>
    Private mRevA, mRevB As clsRevision
    ''' <summary>
    ''' Filled by DisplayName in Compare, so they hold a name even when Compare fails its null
    ''' check.
    ''' </summary>
    Private mNameA As String = "", mNameB As String = ""
    ''' <summary>
    ''' Stored only to be returned by GetCWtoCW; nothing else in this class reads it.
    ''' </summary>
    Private mCWtoCW As Boolean

    Public Function GetobjAName() As String
        Return mNameA
    End Function

    Public Function GetobjBName() As String
        Return mNameB
    End Function

    Public Function GetCWtoCW() As Boolean
        Return mCWtoCW
    End Function

    ''' <summary>ignoreFiltered skips filtered items. With edmdMode or aFromCAD (one side read from
    ''' CAD) a list that is empty on one side, and a board outline or thickness that one side lacks, is not compared.
    ''' newIDX3Project does not change the result. When B is itself a set of differences (the first pass's results
    ''' in the EDMD update), the result holds B's own entries, each with its change, that A does not hold in the same state.</summary>
    Public Function Compare(ByVal revA As clsRevision, ByVal verA As String, ByVal revB As clsRevision, ByVal verB As String,
                            ByVal nameA As String, ByVal nameB As String, ByVal compareLocations As Boolean,
                            ByVal ignoreFiltered As Boolean, ByVal cwToCw As Boolean, ByRef errorText As String,
                            ByVal edmdMode As Boolean, ByVal aFromCAD As Boolean, ByVal newIDX3Project As Boolean) As Boolean
        ' Clearing first means a failed call leaves no old result for MergeChange to apply.
        objResults = Nothing
        mRevA = revA : mRevB = revB : mCWtoCW = cwToCw
        mNameA = DisplayName(nameA, revA, "A") : mNameB = DisplayName(nameB, revB, "B")
        If revA Is Nothing OrElse revB Is Nothing OrElse revA.objECAD Is Nothing OrElse revB.objECAD Is Nothing Then
            errorText = clsLanguage.langStr(1354)
            Return False
        End If
        Dim a = revA.objECAD, b = revB.objECAD
        ' skipEmpty never applies when B is itself a change set, because a change set normally
        ' lists only some items.
        Dim changes = IsChangeSet(b), skipEmpty = (edmdMode OrElse aFromCAD) AndAlso Not changes
        Dim r As New clsUDTDEF

        ' Layers are matched by name. The B loop finds added layers and height changes, and the A
        ' loop finds removed ones. A layer with the same name and height on both sides produces no
        ' entry.
        If Not (skipEmpty AndAlso (a.nLayers = 0 OrElse b.nLayers = 0)) Then
            For i = 0 To b.nLayers - 1
                Dim j = a.LayerIndex(b.Layers(i).name)
                If j < 0 Then
                    AddLayer(r, b.Layers(i), IC.Added)
                ElseIf Not Near(a.Layers(j).height, b.Layers(i).height) Then
                    AddLayer(r, b.Layers(i), IC.HeightChanged)
                End If
            Next
            For i = 0 To a.nLayers - 1
                If b.LayerIndex(a.Layers(i).name) < 0 Then AddLayer(r, a.Layers(i), IC.Removed)
            Next
        End If

        ' rb starts from B's board through Shell and collects only difference entries. ba and bb
        ' are the sources that are compared.
        Dim ba = a.Boards(0), bb = b.Boards(0), rb = bb.Shell()
        CompareBoard(ba, bb, rb, compareLocations, skipEmpty)
        ' Runs twice, once for non-plated holes and once for plated ones, with the same logic.
        For Each plated In {False, True}
            Dim la = If(plated, ba.PlatedHoles, ba.NonPlatedHoles), lb = If(plated, bb.PlatedHoles, bb.NonPlatedHoles)
            ' With skipEmpty, a list that is empty on one side is taken as not read, rather than
            ' as every hole added or removed.
            If skipEmpty AndAlso (Cnt(la) = 0 OrElse Cnt(lb) = 0) Then Continue For
            ' Holes are matched by HoleKey through KeyIndex, not by position. A hole whose key
            ' differs between A and B shows up as one Removed entry and one Added entry.
            Dim ka = clsBoard.KeyIndex(la), kb = clsBoard.KeyIndex(lb)
            For i = 0 To Cnt(lb) - 1
                ' A filtered B hole is skipped. A filtered A hole that matches a B hole suppresses
                ' the Changed check.
                If ignoreFiltered AndAlso lb(i).IsFilteredOut Then Continue For
                Dim j = Find(ka, clsBoard.HoleKey(lb(i)))
                If j < 0 Then
                    AddHole(rb, lb(i), IC.Added)
                ElseIf Not (ignoreFiltered AndAlso la(j).IsFilteredOut) AndAlso (Not Near(la(j).Diameter, lb(i).Diameter) OrElse
                        Not Near(la(j).Xpos, lb(i).Xpos) OrElse Not Near(la(j).Ypos, lb(i).Ypos)) Then
                    AddHole(rb, lb(i), IC.Changed)
                End If
            Next
            ' The second pass over A reports keys that are missing in B, using A's copy of the
            ' hole.
            For i = 0 To Cnt(la) - 1
                If Not (ignoreFiltered AndAlso la(i).IsFilteredOut) AndAlso Find(kb, clsBoard.HoleKey(la(i))) < 0 Then AddHole(rb, la(i), IC.Removed)
            Next
        Next
        ' Keep-outs follow the hole pattern for each code. ItemKey, however, also receives the
        ' item's position, and matched pairs get their change bits and delta from KeepoutBits.
        For Each code In clsBoard.KeepoutCodes
            Dim la = ba.KeepoutList(code), lb = bb.KeepoutList(code)
            If skipEmpty AndAlso (Cnt(la) = 0 OrElse Cnt(lb) = 0) Then Continue For
            Dim ka = clsBoard.KeyIndex(la), kb = clsBoard.KeyIndex(lb)
            For i = 0 To Cnt(lb) - 1
                If ignoreFiltered AndAlso lb(i).IsFilteredOut Then Continue For
                Dim key = clsBoard.ItemKey(lb(i), i), j = Find(ka, key)
                ' KeepoutBits fills d with the shift. For an Added entry, d stays empty.
                Dim d As New clsLocation
                If j < 0 Then
                    AddKeepout(rb, code, lb(i), key, IC.Added, d)
                ElseIf Not (ignoreFiltered AndAlso la(j).IsFilteredOut) Then
                    Dim bits = KeepoutBits(la(j), lb(i), d, compareLocations)
                    If bits <> 0 Then AddKeepout(rb, code, lb(i), key, bits, d)
                End If
            Next
            For i = 0 To Cnt(la) - 1
                Dim key = clsBoard.ItemKey(la(i), i)
                ' A removed keep-out carries A's copy and an empty delta.
                If Not (ignoreFiltered AndAlso la(i).IsFilteredOut) AndAlso Find(kb, key) < 0 Then AddKeepout(rb, code, la(i), key, IC.Removed, New clsLocation)
            Next
        Next
        CompareComponents(ba, bb, rb, compareLocations, ignoreFiltered)
        ' When B is a change set, the entries come from B itself. Layers come from a copy of B's
        ' layers, kept only where the fresh compare listed the name. Board entries come from
        ' EntriesListed, so each entry keeps B's own change value.
        If changes Then
            r.Layers = DeepCopy(b.Layers)?.Where(Function(l) r.LayerIndex(l.name) >= 0).ToArray()
            rb = EntriesListed(bb, rb)
        End If

        ' The board is attached only if CompareBoard gave it an instance or some item entry
        ' exists. Otherwise r keeps no board.
        If rb.nInstances > 0 OrElse rb.GetAllInstances() IsNot Nothing Then
            r.Boards(0) = rb
            r.nBoards = 1
        End If
        objResults = New clsRevision With {.objECAD = r}
        ' Returns True even when nothing differs; the result is then simply empty.
        Return True
    End Function

    Private Shared Function Find(ByVal d As Dictionary(Of String, Integer), ByVal key As String) As Integer
        Dim i As Integer
        ' -1 marks a missing key, matching the < 0 checks used with LayerIndex and FindItem.
        Return If(d.TryGetValue(key, i), i, -1)
    End Function

    ''' <summary>A set of differences (a compare result): every item, and the board when it is there, carries its change.</summary>
    Private Shared Function IsChangeSet(ByVal u As clsUDTDEF) As Boolean
        ' The board's own Instances are included, so a change set that holds only a board change
        ' still counts.
        Dim b = u.Boards(0), all = If(b.GetAllInstances(), New clsInstance() {}).Concat(If(b.Instances, New clsInstance() {}))
        ' Any() makes an empty board give False. A single instance with Changed = 0 also makes the
        ' whole revision count as ordinary data.
        Return all.Any() AndAlso all.All(Function(i) i.Changed <> 0)
    End Function

    ''' <summary>A copy of the change set's board bb without the entries whose items rb does not list.</summary>
    Private Shared Function EntriesListed(ByVal bb As clsBoard, ByVal rb As clsBoard) As clsBoard
        ' Works on a deep copy, so B's model is left untouched.
        Dim n = DeepCopy(bb)
        ' If the fresh compare found no board-level change, the copy's board entry is dropped.
        If rb.nInstances = 0 Then n.Instances = Nothing
        For Each it In n.InstanceHolders()
            ' Walks backwards because RemoveInstanceFromBoard removes entries while the loop runs;
            ' going backwards keeps the lower indexes valid.
            For j = it.nInstances - 1 To 0 Step -1
                If Not Lists(rb, it, j) Then n.RemoveInstanceFromBoard(it.Instances(j))
            Next
        Next
        Return n
    End Function

    ''' <summary>Whether rb lists the item of instance j of it; for a component, with a change of the same kind, or
    ''' at all when either side adds or removes it.</summary>
    Private Shared Function Lists(ByVal rb As clsBoard, ByVal it As clsBaseComponent, ByVal j As Integer) As Boolean
        ' Holes and keep-outs count as listed when their key is present in rb's matching list,
        ' whatever their change bits.
        If TypeOf it Is clsHole Then Return clsBoard.FindItem(If(CType(it, clsHole).Plated, rb.PlatedHoles, rb.NonPlatedHoles), clsBoard.HoleKey(it)) >= 0
        If TypeOf it Is clsKeepout Then Return clsBoard.FindItem(rb.KeepoutList(CType(it, clsKeepout).TypeCode), clsBoard.ItemKey(it, -1)) >= 0
        Dim key = clsBoard.InstKey(it, j), e = it.Instances(j).Changed
        For Each c In If(rb.Components, New clsComponent() {})
            For k = 0 To c.nInstances - 1
                Dim rc = c.Instances(k).Changed
                ' Example: B's entry moved (e = 1) while rb found only a height change (rc = 16).
                ' Then rc And e = 0, so the entry is not listed. An rc of Added, or an e of Added
                ' or Removed, is listed whenever the keys match.
                If SameText(clsBoard.InstKey(c, k), key) AndAlso (rc = IC.Added OrElse (e And (IC.Added Or IC.Removed)) <> 0 OrElse (rc And e) <> 0) Then Return True
            Next
        Next
        Return False
    End Function

    Private Shared Function DisplayName(ByVal name As String, ByVal rev As clsRevision, ByVal fallback As String) As String
        ' Order of preference: the given name, then the file name of ECADFilePath, then the board
        ' name, then the fallback letter.
        If name <> "" Then Return name
        If rev IsNot Nothing AndAlso rev.ECADFilePath <> "" Then Return Path.GetFileName(rev.ECADFilePath)
        If rev IsNot Nothing AndAlso rev.objECAD IsNot Nothing AndAlso rev.objECAD.Boards(0).Name <> "" Then Return rev.objECAD.Boards(0).Name
        Return fallback
    End Function

    Private Shared Sub AddLayer(ByVal r As clsUDTDEF, ByVal l As clsLayer, ByVal state As IC)
        ' Works on a copy, so setting Changed does not touch the revision's own layer.
        Dim c = DeepCopy(l)
        c.Changed = state
        Push(r.Layers, c)
    End Sub

    Private Shared Sub SetDelta(ByVal d As clsLocation, ByVal ia As clsInstance, ByVal ib As clsInstance)
        ' The delta is B minus A. For example, A at (10, 5) and B at (12, 5) give Xpos 2 and Ypos
        ' 0.
        d.Xpos = ib.Xpos - ia.Xpos : d.Ypos = ib.Ypos - ia.Ypos : d.Zpos = ib.Zpos - ia.Zpos
        d.Rotation = clsInstance.AngleDiff(ia.Rotation, ib.Rotation)
        ' OnTop in the delta is True only when the side flipped and B is on top. Flipping to the
        ' bottom gives SideChanged True and OnTop False.
        d.SideChanged = ia.OnTop <> ib.OnTop
        d.OnTop = d.SideChanged AndAlso ib.OnTop
    End Sub

    ''' <summary>Outline and placement give bit 1 (a pure shift sets the delta), height bit 16.</summary>
    Private Shared Sub CompareBoard(ByVal ba As clsBoard, ByVal bb As clsBoard, ByVal rb As clsBoard, ByVal compareLocations As Boolean, ByVal skipEmpty As Boolean)
        Dim bits As IC = 0, dx, dy As Double
        Dim d As New clsLocation
        ' The outline is compared only when compareLocations is set. Under skipEmpty, it is
        ' skipped when either side has no extrusions. A difference stores CompareTo's dx and dy
        ' shift.
        If compareLocations AndAlso Not (skipEmpty AndAlso (ba.Shape.nExtrusions = 0 OrElse bb.Shape.nExtrusions = 0)) AndAlso ba.Shape.CompareTo(bb.Shape, dx, dy, False) <> 0 Then
            bits = IC.Changed : d.Xpos = dx : d.Ypos = dy
        End If
        ' A placement difference replaces the outline shift in d with the full instance delta.
        If compareLocations AndAlso ba.nInstances > 0 AndAlso bb.nInstances > 0 AndAlso Not ba.Instances(0).SamePlace(bb.Instances(0)) Then
            bits = IC.Changed : SetDelta(d, ba.Instances(0), bb.Instances(0))
        End If
        ' The height bit is ORed in, so a board that both moved and changed height gets 1 Or 16 =
        ' 17.
        If Not (skipEmpty AndAlso (ba.Height = 0 OrElse bb.Height = 0)) AndAlso Not Near(ba.Height, bb.Height) Then bits = bits Or IC.HeightChanged
        If bits = 0 Then Return
        ' Uses a cleaned copy of B's board instance, or a new instance when B has none.
        Dim inst = If(bb.nInstances > 0, clsBoard.Clean(bb.Instances(0)), New clsInstance)
        inst.Changed = bits : inst.dLocation = d : inst.parentComponent = rb
        ' Replaces rb.Instances with this single entry, so Boards(0).Instances(0) carries the
        ' board change.
        rb.Instances = {inst}
    End Sub

    Private Shared Sub AddHole(ByVal rb As clsBoard, ByVal h As clsHole, ByVal state As IC)
        Dim c = clsBoard.Clean(h)
        c.Changed = state
        ' An instance is created when the copy has none, so the state can always be written to
        ' Instances(0).
        If c.nInstances = 0 Then c.NewInstance()
        c.Instances(0).Changed = state
        rb.AddHole(c)
    End Sub

    Private Shared Function KeepoutBits(ByVal ka As clsKeepout, ByVal kb As clsKeepout, ByVal d As clsLocation, ByVal compareLocations As Boolean) As IC
        Dim bits As IC = 0, dx, dy As Double
        ' The code treats CompareTo result 1 as a pure shift, recorded only with compareLocations,
        ' and result 2 as an outline change, flagged whatever the setting.
        Select Case ka.Shape.CompareTo(kb.Shape, dx, dy)
            Case 1 : If compareLocations Then bits = IC.Changed : d.Xpos = dx : d.Ypos = dy
            Case 2 : bits = IC.FLAGGED
        End Select
        ' A side with no instance is compared as a fresh clsInstance, so placement is still
        ' checked.
        Dim ia = If(ka.nInstances > 0, ka.Instances(0), New clsInstance), ib = If(kb.nInstances > 0, kb.Instances(0), New clsInstance)
        ' A placement difference overwrites the outline shift in d with the full delta.
        If compareLocations AndAlso Not ia.SamePlace(ib) Then bits = bits Or IC.Changed : SetDelta(d, ia, ib)
        If Not SameText(ka.RoutingLayersAsString, kb.RoutingLayersAsString) OrElse ka.BothSides <> kb.BothSides Then bits = bits Or IC.FLAGGED
        ' Height is compared even without compareLocations. A moved keep-out that also changed
        ' height gives 1 Or 16 = 17.
        If Not Near(ka.Height, kb.Height) Then bits = bits Or IC.HeightChanged
        Return bits
    End Function

    Private Shared Sub AddKeepout(ByVal rb As clsBoard, ByVal code As String, ByVal k As clsKeepout, ByVal key As String, ByVal bits As IC, ByVal d As clsLocation)
        Dim c = clsBoard.Clean(k)
        ' A keep-out with neither a name nor an ID gets its match key as ID, so the result entry
        ' still has an identifier.
        If c.Name = "" AndAlso c.ID = "" Then c.ID = key
        If c.nInstances = 0 Then c.NewInstance()
        c.Instances(0).Changed = bits : c.Instances(0).dLocation = d
        Dim a = rb.KeepoutList(code)
        Push(a, c)
        ' The list is written back because Push works on the local array variable a.
        rb.SetKeepoutList(code, a)
    End Sub

    Private Shared Function Index(ByVal b As clsBoard) As Dictionary(Of String, Tuple(Of clsComponent, Integer))
        ' Keys are compared without regard to case. If two instances share a key, the later one
        ' overwrites the earlier, so only that one is compared.
        Dim d As New Dictionary(Of String, Tuple(Of clsComponent, Integer))(StringComparer.OrdinalIgnoreCase)
        For i = 0 To b.nComponents() - 1
            For j = 0 To b.Components(i).nInstances - 1
                d(clsBoard.InstKey(b.Components(i), j)) = Tuple.Create(b.Components(i), j)
            Next
        Next
        Return d
    End Function

    Private Shared Sub CompareComponents(ByVal ba As clsBoard, ByVal bb As clsBoard, ByVal rb As clsBoard, ByVal compareLocations As Boolean, ByVal ignoreFiltered As Boolean)
        Dim da = Index(ba), db = Index(bb)
        For Each kv In db
            Dim cb = kv.Value.Item1, ib = cb.Instances(kv.Value.Item2)
            ' A filtered B component is skipped. When its A counterpart is filtered, every check
            ' is skipped, and since the key is in db, it is not reported as Removed either.
            If ignoreFiltered AndAlso cb.IsFilteredOut Then Continue For
            If Not da.ContainsKey(kv.Key) Then
                AddInstance(rb, cb, ib, kv.Key, IC.Added, Nothing)
                Continue For
            End If
            Dim ca = da(kv.Key).Item1, ia = ca.Instances(da(kv.Key).Item2)
            If ignoreFiltered AndAlso ca.IsFilteredOut Then Continue For
            Dim dx, dy As Double
            ' Configuration is set when the name, part number, component height or outline differ.
            ' One instance can therefore add up to three entries: Configuration, Changed and
            ' HeightChanged.
            If Not SameText(ca.Name, cb.Name) OrElse Not SameText(ca.PartNumber, cb.PartNumber) OrElse
               Not Near(ca.Height, cb.Height) OrElse ca.Shape.CompareTo(cb.Shape, dx, dy) <> 0 Then
                AddInstance(rb, cb, ib, kv.Key, IC.Configuration, Nothing)
            End If
            If compareLocations AndAlso Not ia.SamePlace(ib) Then
                Dim d As New clsLocation
                SetDelta(d, ia, ib)
                AddInstance(rb, cb, ib, kv.Key, IC.Changed, d)
            End If
            If Not Near(ia.InstanceHeight, ib.InstanceHeight) Then
                ' Example: A has instance height 0 and component height 2, so effA = 2. B has
                ' instance height 3, so effB = 3. The stored value is 2 + 3 − 3 = 2, and 3 − 2 = 1
                ' gives the new height minus the old.
                Dim effA = If(ia.InstanceHeight > 0, ia.InstanceHeight, ca.Height), effB = If(ib.InstanceHeight > 0, ib.InstanceHeight, cb.Height)
                AddInstance(rb, cb, ib, kv.Key, IC.HeightChanged, New clsLocation With {.instanceHeight = effA + ib.InstanceHeight - effB})
            End If
        Next
        For Each kv In da
            Dim ca = kv.Value.Item1
            ' Keys found only in A are reported as Removed, using A's component and instance.
            If Not db.ContainsKey(kv.Key) AndAlso Not (ignoreFiltered AndAlso ca.IsFilteredOut) Then
                AddInstance(rb, ca, ca.Instances(kv.Value.Item2), kv.Key, IC.Removed, Nothing)
            End If
        Next
    End Sub

    Private Shared Sub AddInstance(ByVal rb As clsBoard, ByVal comp As clsComponent, ByVal inst As clsInstance, ByVal key As String, ByVal state As IC, ByVal d As clsLocation)
        ' Entries are grouped under one result component per name and part number. The first entry
        ' creates that component from a cleaned copy.
        Dim rc = rb.FindComponent(comp.Name, comp.PartNumber)
        If rc Is Nothing Then rc = rb.AddComponent(clsBoard.Clean(comp))
        Dim ri = clsBoard.Clean(inst)
        ri.Changed = state
        If d IsNot Nothing Then ri.dLocation = d
        ' An instance with neither a RefDes nor an ID gets its match key as ID.
        If ri.RefDes = "" AndAlso ri.ID = "" Then ri.ID = key
        ' The parent is the result component, not the revision's own component.
        ri.parentComponent = rc
        Push(rc.Instances, ri)
    End Sub

    ''' <summary>Applies one result row between the two compared revisions: direction True updates B
    ''' from A, False A from B. code is the row's node code (CO, LY, NH, PH, BD or a keep-out code),
    ''' index/subIndex its indices into objResults.</summary>
    Public Function MergeChange(ByVal code As String, ByVal index As Integer, ByVal subIndex As Integer, ByVal direction As Boolean) As Boolean
        If objResults Is Nothing OrElse mRevA Is Nothing OrElse mRevB Is Nothing Then Return False
        ' With direction True, A is the source and B the destination. objResults is not updated
        ' afterwards, so later rows still use the indexes from Compare.
        Dim src = If(direction, mRevA, mRevB).objECAD, dst = If(direction, mRevB, mRevA).objECAD
        Dim res = objResults.objECAD
        Dim sb = src.Boards(0), tb = dst.Boards(0), rb = res.Boards(0)
        Try
            Select Case UCase(code)
                Case "LY"
                    ' Source missing the layer: remove it from the destination. Present on both
                    ' sides: replace it with a copy. Otherwise: append a copy.
                    Dim name = res.Layers(index).name, si = src.LayerIndex(name), di = dst.LayerIndex(name)
                    If si < 0 Then
                        If di >= 0 Then RemoveAt(dst.Layers, di)
                    ElseIf di >= 0 Then
                        dst.Layers(di) = clsBoard.Clean(src.Layers(si))
                    Else
                        Push(dst.Layers, clsBoard.Clean(src.Layers(si)))
                    End If
                Case "CO"
                    ' The key comes from the result entry. What FindInstance finds in the source,
                    ' and the component it sets, are passed on to SetInstance.
                    Dim key = clsBoard.InstKey(rb.Components(index), subIndex)
                    Dim sc As clsComponent = Nothing
                    Dim si = sb.FindInstance(key, sc)
                    tb.SetInstance(key, si, sc)
                Case "NH", "PH"
                    ' Replaces the destination's whole hole list with copies of the source's list;
                    ' index and subIndex are not used here.
                    Dim plated = UCase(code) = "PH"
                    Dim a() As clsHole = Nothing
                    For Each h In If(If(plated, sb.PlatedHoles, sb.NonPlatedHoles), New clsHole() {})
                        Push(a, clsBoard.Clean(h))
                    Next
                    If plated Then tb.PlatedHoles = a Else tb.NonPlatedHoles = a
                Case "BD", "BO"
                    tb.Height = sb.Height
                    tb.Shape = DeepCopy(sb.Shape)
                    ' Placement is copied only when both boards have an instance; height and
                    ' outline are always copied.
                    If tb.nInstances > 0 AndAlso sb.nInstances > 0 Then tb.Instances(0).CopyPlaceFrom(sb.Instances(0))
                Case Else
                    ' Any other code is treated as a keep-out code. A code with no result list
                    ' returns False.
                    Dim list = rb.KeepoutList(code)
                    If list Is Nothing Then Return False
                    Dim key = clsBoard.ItemKey(list(index), -1)
                    Dim sl = sb.KeepoutList(code), si = clsBoard.FindItem(sl, key)
                    ' Nothing is passed when the source lacks the keep-out.
                    tb.SetKeepout(code, key, If(si < 0, Nothing, sl(si)))
            End Select
            ' Makes sure the destination counts its board after something has been written into
            ' it.
            If dst.nBoards = 0 AndAlso src.nBoards > 0 Then dst.nBoards = 1
            Return True
        Catch ex As IndexOutOfRangeException
            Return False
        End Try
    End Function
End Class
