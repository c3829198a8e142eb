Imports IC = cwUDTDEF.clsInstance.InstanceChanged
Imports BT = cwUDTDEF.clsExtrusion.enmExtrudeType

Namespace EDMD
    Partial Public Class EDMDMain
        ''' <summary>
        ''' Each element of Body (or of the whole document when there is no Body) that has an id
        ''' attribute is stored here. A later duplicate id replaces the earlier one. Ref resolves
        ''' every reference through this map.
        ''' </summary>
        Private mIds As Dictionary(Of String, XElement)
        ''' <summary>XML id of a top-level item -> the model object read from it.</summary>
        Private mObjects As Dictionary(Of String, Object)

        ''' <summary>
        ''' The type parameter lets a dialect create its own subclass, so its NewChange, NewChanges
        ''' and SchemaFor take effect while ReadHead runs.
        ''' </summary>
        Friend Shared Function LoadAs(Of T As {EDMDMain, New})(ByVal fileIn As String, ByVal delim As String, ByRef errors() As clsImportError) As T
            Dim m As New T With {.fileName = fileIn, .Delim = NzDelim(delim)}
            ' Any failure becomes one critical ER2_NO_DATA entry and a Nothing result: an
            ' unreadable file, bad XML, or the wrong root element.
            Try
                m.Doc = ReadDoc(fileIn)
                ' Only the local name is checked, so any namespace passes; ReadHead derives Schema
                ' from the namespace.
                If m.Doc.Root.Name.LocalName <> "EDMDDataSet" Then Throw New InvalidDataException("no EDMDDataSet")
                m.idzFileName = If(IsIdz(fileIn), fileIn, "")
                ' Only header and changes are read here; the body items are read on first call of
                ' GetData.
                m.ReadHead()
                Return m
            Catch ex As Exception
                clsImportError.AddError(errors, clsImportError.enumCodes.ER2_NO_DATA, clsImportError.enumSeverity.Critical, 0, fileIn & ": " & ex.Message)
                Return Nothing
            End Try
        End Function

        ''' <summary>Header, units, board name, message type and the list of changes.</summary>
        Private Sub ReadHead()
            Dim root = Doc.Root, h = Kid(root, "Header")
            Schema = Namespaces.VersionOf(root.Name.NamespaceName)
            With dataset.Header
                .Description = Txt(h, "Description")
                .Creator = Txt(h, "CreatorName")
                If .Creator = "" Then .Creator = Txt(h, "Creator")
                .CreatorCompany = Txt(h, "CreatorCompany")
                .CreatorSystem = Txt(h, "CreatorSystem")
                .GlobalUnitLength = Txt(h, "GlobalUnitLength")
                ' A date that fails to parse stays at Nothing (MinValue). SetFacts then falls back
                ' to the file's write time.
                Date.TryParse(Txt(h, "CreationDateTime"), Inv, Globalization.DateTimeStyles.None, .CreationDateTime)
                Date.TryParse(Txt(h, "ModifiedDateTime"), Inv, Globalization.DateTimeStyles.None, .ModifiedDateTime)
                ' An unknown or empty unit name gives IndexOf -1, which Max turns into 0, the
                ' first entry of UnitNames. For example, "" becomes unit 0.
                Units = CType(Math.Max(0, Array.IndexOf(UnitNames, .GlobalUnitLength.ToUpperInvariant())), UnitsEnum)
            End With
            Dim body = Kid(root, "Body")
            mIds = New Dictionary(Of String, XElement)
            For Each el In If(body, root).Descendants()
                Dim id = CStr(el.Attribute("id"))
                If id IsNot Nothing Then mIds(id) = el
            Next
            Dim board = Kids(body, "Item").FirstOrDefault(Function(i) Geo(i) = "BOARD_OUTLINE")
            ' a change message holds no board item: the board folder it lies in names the board
            boardInfo.boardName = If(board Is Nothing, Path.GetFileName(Path.GetDirectoryName(Path.GetFullPath(fileName))), Txt(board, "Name"))
            Dim pi = Kid(root, "ProcessInstruction")
            ' Without a SendChanges instruction the message stays a baseline: MessageType "New"
            ' and no changes.
            If pi Is Nothing OrElse Not Kind(pi).EndsWith("SendChanges") Then Return
            mChanges = NewChanges()
            For Each c In Kids(pi, "Changes")
                Dim ch = NewChange(), newRef = Txt(c, "NewItem"), oldRef = Txt(c, "PredecessorItem")
                ' No predecessor means Added; a predecessor without a new item means Removed; both
                ' present means Changed.
                ch.ChangeType = If(oldRef = "", IC.Added, If(newRef = "", IC.Removed, IC.Changed))
                ' The reference points at the new item when there is one, so GetData can attach
                ' the object read from it. A removal points at the predecessor.
                ch.ItemRef = If(newRef <> "", newRef, oldRef)
                Dim it As XElement = Nothing
                mIds.TryGetValue(ch.ItemRef, it)
                ch.Identifier = Txt(Kid(it, "Identifier"), "Number")
                ' When the referenced item has no identifier number, the XML reference itself
                ' serves as the identifier.
                If ch.Identifier = "" Then ch.Identifier = ch.ItemRef
                ch.AttributeChanged = Txt(c, "IsAttributeChanged").ToLowerInvariant() = "true"
                Dim acc = Txt(c, "IsAccepted").ToLowerInvariant()
                ' When IsAccepted is absent, the change stays undecided; any value other than
                ' "true" counts as a rejection.
                If acc <> "" Then ch.IsAccepted = acc = "true"
                ch.SetDescription(Txt(c, "Description"))
                mChanges.Items.Add(ch)
            Next
            ' The type comes from content. One change carrying an accept or reject makes the whole
            ' message a Response; otherwise it is a Change.
            MessageType = If(mChanges.Items.Any(Function(x) x.IsAccepted.HasValue), "Response", "Change")
        End Sub

        ''' <summary>The board data of the body (items that cannot be read become warnings).</summary>
        Friend Function GetData(ByRef errors() As clsImportError) As clsUDTDEF
            ' The board data is cached. Later calls return the same object and add no further
            ' errors; FromUDT's Build sets Data directly, so Save never reads.
            If Data IsNot Nothing Then Return Data
            Data = New clsUDTDEF
            Dim b = Data.NewBoard(boardInfo.boardName)
            mObjects = New Dictionary(Of String, Object)
            ' Keyed by package element, so all instances placed from one package share one
            ' clsComponent.
            Dim comps As New Dictionary(Of XElement, clsComponent)
            For Each it In Kids(Kid(Doc.Root, "Body"), "Item")
                ' An item that throws becomes an ER6 warning, and reading goes on with the next
                ' item.
                Try
                    ReadItem(it, b, comps)
                Catch ex As Exception
                    clsImportError.AddError(errors, clsImportError.enumCodes.ER6_UNIDENTIFIED_GEOMETRY, clsImportError.enumSeverity.Warning, 0,
                                            Txt(it, "Name") & ": " & ex.Message)
                End Try
            Next
            For Each c In If(mChanges?.Items, New List(Of EDMDAbstractChange))
                ' The change's Source is set to the object read from ItemRef. It becomes Nothing
                ' when that reference was not a top-level item read into mObjects, such as a
                ' removed item absent from the body.
                mObjects.TryGetValue(c.ItemRef, c.Source)
            Next
            Return Data
        End Function

        Private Sub ReadItem(ByVal it As XElement, ByVal b As clsBoard, ByVal comps As Dictionary(Of XElement, clsComponent))
            Dim gt = Geo(it), ident = Txt(Kid(it, "Identifier"), "Number"), name = Txt(it, "Name")
            ' Of the non-assembly items, only the board outline is read. Packages are reached
            ' through the ItemInstances that reference them.
            If Txt(it, "ItemType") <> "assembly" Then
                If gt <> "BOARD_OUTLINE" Then Return ' other pkg items are read through their instances
                b.Name = name : b.ID = ident
                ReadShape(it, b)
                ReadProps(it, b)
                mObjects(CStr(it.Attribute("id"))) = b
                Return
            End If
            For Each ii In Kids(it, "ItemInstance")
                ' A missing package reference throws in Ref, which turns the whole assembly item
                ' into a warning.
                Dim pkg = Ref(Txt(ii, "Item")), tr = Kid(ii, "Transformation")
                If gt = "" Then gt = Geo(pkg)
                ' Missing matrix entries default to the identity matrix.
                Dim xx = NumOr(tr, "xx", 1), xy = NumOr(tr, "xy", 0), yx = NumOr(tr, "yx", 0), yy = NumOr(tr, "yy", 1)
                ' A negative determinant of the 2×2 part means the placement is mirrored, i.e.
                ' seen from the bottom.
                Dim mirrored = xx * yy - xy * yx < 0
                ' For a mirrored matrix, the angle is read from the negated first column. Example:
                ' xx=-1, xy=0, yx=0, yy=1 gives a determinant of -1 and Atan2(0, 1) = 0°, where
                ' the unmirrored formula would give 180°.
                Dim rot = If(mirrored, Math.Atan2(-yx, -xx), Math.Atan2(yx, xx)) * 180 / Math.PI
                Dim side = (Txt(it, "AssembleToName") & Txt(ii, "AssembleToName")).ToUpperInvariant()
                ' The side text joins the item's and the instance's AssembleToName. Any "BOTTOM"
                ' means bottom; other non-empty text means top; empty text falls back to
                ' mirroring.
                Dim top = If(side.Contains("BOTTOM"), False, If(side <> "", True, Not mirrored))
                If Not top AndAlso Rotate Then rot = -rot
                ' Rounded to 6 decimals and folded into [0, 360). For example, -90 Mod 360 = -90,
                ' and adding 360 gives 270; 360 becomes 0.
                rot = Math.Round(rot, 6) Mod 360 : If rot < 0 Then rot += 360
                Dim x = Mm(tr, "tx"), y = Mm(tr, "ty"), obj As clsBaseComponent
                ' The lambda captures this ItemInstance's rotation, side and transformation. Every
                ' instance of the object read from it is placed alike.
                Dim place = Sub(i As clsInstance)
                                i.Rotation = rot : i.OnTop = top : i.Zpos = Mm(tr, "zOffset") : i.ID = ident
                            End Sub
                Select Case gt
                    Case "COMPONENT", "COMPONENT_MECHANICAL"
                        Dim c As clsComponent = Nothing
                        If Not comps.TryGetValue(pkg, c) Then
                            ' The geometry type "COMPONENT" becomes an electrical part;
                            ' "COMPONENT_MECHANICAL" becomes a PCB part. Shape and properties are
                            ' read once per package.
                            c = b.NewComponent(Txt(pkg, "Name"), "", If(gt = "COMPONENT", clsBaseComponent.ComponentType.COMP_CMOS_CHIP, clsBaseComponent.ComponentType.COMP_PCB_PART))
                            ReadShape(pkg, c)
                            ReadProps(pkg, c)
                            comps(pkg) = c
                        End If
                        Dim inst = c.NewInstance(Txt(ii, "InstanceName"))
                        ' The instance name gives the reference designator; without one, the
                        ' assembly item's name is used.
                        If inst.RefDes = "" Then inst.RefDes = name
                        place(inst)
                        ' PartNumber comes from the component, which the package's PARTNUMBER
                        ' property set. ZAbs is the board height on top and 0 on the bottom.
                        inst.Xpos = x : inst.Ypos = y : inst.PartNumber = c.PartNumber : inst.ZAbs = If(top, b.Height, 0)
                        ' INSTANCE_HEIGHT on the assembly item sets this instance's height;
                        ' ReadProps passes over that key.
                        Dim ih = Kids(it, "UserProperty").FirstOrDefault(Function(u) Txt(u, "Key") = "INSTANCE_HEIGHT")
                        If ih IsNot Nothing Then inst.InstanceHeight = Mm(ih, "Value")
                        ' With several ItemInstances, the map keeps the last instance. Continue
                        ' For skips the naming and property steps below.
                        mObjects(CStr(it.Attribute("id"))) = inst
                        Continue For
                    Case "VIA", "HOLE_PLATED", "HOLE_NON_PLATED"
                        Dim g As New clsComponent
                        ReadShape(pkg, g)
                        ' The drill comes from the CUT circle and the land from the BOSS circle;
                        ' each is 0 when absent.
                        Dim drill = CircleDia(g.Shape, BT.CUT), land = CircleDia(g.Shape, BT.BOSS)
                        If gt = "VIA" Then
                            ' Example: drill 0.3 and land 0.6 give a via (0.3, 0.6). A land of 0.6
                            ' alone gives (0.6, 0).
                            obj = b.AddVia(New clsVia(x, y, If(drill > 0, drill, land), If(drill > 0, land, 0)))
                        Else
                            obj = b.AddHole(New clsHole(x, y, If(drill > 0, drill, land), gt = "HOLE_PLATED"))
                            ' A hole keeps the read shape only when the package had extrusions;
                            ' otherwise it keeps the shape its constructor made.
                            If g.Shape.nExtrusions > 0 Then obj.Shape = g.Shape
                        End If
                    Case Else
                        Dim ki = Array.IndexOf(EDMDWriter.KeepoutTypes, gt)
                        ' KeepoutTypes and KeepoutCodes are read by the same index. An unknown
                        ' geometry type becomes code "OO".
                        Dim k As New clsKeepout With {.TypeCode = If(ki < 0, "OO", clsBoard.KeepoutCodes(ki))}
                        ReadShape(pkg, k)
                        k.BothSides = side = "BOTH"
                        obj = b.AddKeepout(k)
                        ' The position goes onto the first instance. The loop below then sets
                        ' rotation, side, Z offset and ID on every instance.
                        k.Instances(0).Xpos = x : k.Instances(0).Ypos = y
                End Select
                obj.Name = name : obj.ID = ident
                For Each i In obj.Instances
                    place(i)
                Next
                ' The package's properties are read first and the assembly item's second, so a
                ' field both set ends with the assembly item's value.
                ReadProps(pkg, obj)
                ReadProps(it, obj)
                mObjects(CStr(it.Attribute("id"))) = obj
            Next
        End Sub

        ''' <summary>User properties: the known keys set fields, the others become item properties.</summary>
        Private Sub ReadProps(ByVal el As XElement, ByVal it As clsBaseComponent)
            For Each u In Kids(el, "UserProperty")
                Dim key = Txt(u, "Key"), v = Txt(u, "Value")
                ' HOLE_TYPE, START_LAYER, END_LAYER and ROUTING_LAYERS cast to the item's class.
                ' On another class the cast throws, and GetData records the item as a warning.
                Select Case key
                    Case "PARTNUMBER" : it.PartNumber = v
                    Case "HEIGHT" : it.Height = Mm(u, "Value")
                    Case "HOLE_TYPE" : CType(it, clsHole).HoleType = v
                    Case "START_LAYER" : CType(it, clsVia).StartLayer = v
                    Case "END_LAYER" : CType(it, clsVia).EndLayer = v
                    Case "ROUTING_LAYERS" : CType(it, clsKeepout).RoutingLayersAsString = v
                    ' This key is stored on the message rather than the item; ToRevisions copies
                    ' it to the revision set.
                    Case NativeKey : NativeFile = v
                    Case "INSTANCE_HEIGHT"
                    Case Else : it.AddProperty(key, v)
                End Select
            Next
        End Sub

        ''' <summary>The item's shape elements as loops (Zpos and Height from the first).</summary>
        Private Sub ReadShape(ByVal item As XElement, ByVal it As clsBaseComponent)
            ' Only the first shape element gives the item's Zpos and Height; later elements just
            ' add extrusions.
            Dim g = it.Shape, first = True
            For Each s In Kids(item, "Shape")
                For Each se In ShapeElements(Ref(s.Value.Trim()))
                    Dim cs = Ref(Txt(se, "DefiningShape")), lo = Mm(cs, "LowerBound"), hi = Mm(cs, "UpperBound")
                    If first Then g.Zpos = lo : it.Height = hi - lo : first = False
                    For Each d In Kids(cs, "DetailedGeometricModelElement")
                        ' Each detailed curve becomes its own extrusion, with depth hi - lo.
                        ' Inverted shape elements cut; the others add material.
                        AddCurve(g.AddExtrusion(If(Txt(se, "Inverted").ToLowerInvariant() = "true", BT.CUT, BT.BOSS), hi - lo), Ref(d.Value.Trim()))
                    Next
                Next
            Next
        End Sub

        ''' <summary>A shape element, or the shape elements of a stratum that lists them.</summary>
        Private Function ShapeElements(ByVal el As XElement) As IEnumerable(Of XElement)
            If Kind(el) = "ShapeElement" Then Return {el}
            ' A stratum is followed through its ShapeElement references, recursively, down to the
            ' shape elements themselves.
            Return Kids(el, "ShapeElement").SelectMany(Function(r) ShapeElements(Ref(r.Value.Trim()))).ToList()
        End Function

        Private Sub AddCurve(ByVal e As clsExtrusion, ByVal c As XElement)
            Select Case Kind(c)
                Case "PolyLine"
                    For Each p In Kids(c, "Point")
                        AddPt(e, Ref(p.Value.Trim()), 0)
                    Next
                Case "CircleCenter"
                    ' A circle is stored as two points: the centre, then a point one radius to the
                    ' right with angle 360. Example: diameter 2 at (0,0) gives (0,0) and
                    ' (1,0,360). CircleDia reads this form back as 2.
                    Dim ctr = Ref(Txt(c, "CenterPoint")), r = Mm(c, "Diameter") / 2
                    e.AddPoint(Mm(ctr, "X"), Mm(ctr, "Y"))
                    e.AddPoint(Mm(ctr, "X") + r, Mm(ctr, "Y"), 360)
                Case "Arc"
                    AddPt(e, Ref(Txt(c, "StartPoint")), 0)
                    ' The arc's angle rides on its end point; the start point is a straight join.
                    AddPt(e, Ref(Txt(c, "EndPoint")), Num(Txt(c, "Angle")))
                Case "CompositeCurve"
                    For Each k In Kids(c, "Curve")
                        ' Pieces of a composite usually share end points. AddPt drops the repeated
                        ' join points.
                        AddCurve(e, Ref(k.Value.Trim()))
                    Next
                Case Else
                    ' An unknown curve type throws, which turns the item into a warning.
                    Throw New InvalidDataException("curve type " & Kind(c) & " not read")
            End Select
        End Sub

        ''' <summary>Adds a point; a straight join onto the previous point (pieces of a composite) is skipped.</summary>
        Private Sub AddPt(ByVal e As clsExtrusion, ByVal p As XElement, ByVal angle As Double)
            Dim x = Mm(p, "X"), y = Mm(p, "Y")
            ' Only straight points are skipped as duplicates, within 0.000001 mm. An arc end on
            ' the same spot is kept.
            If angle = 0 AndAlso e.nPoints > 0 AndAlso Near(e.Points(e.nPoints - 1).X, x) AndAlso Near(e.Points(e.nPoints - 1).Y, y) Then Return
            e.AddPoint(x, y, angle)
        End Sub

        Private Shared Function CircleDia(ByVal g As clsBaseGeometry, ByVal type As BT) As Double
            For Each e In If(g.Extrusions, New clsExtrusion() {})
                ' Only the two-point form written for CircleCenter counts as a circle. The
                ' diameter is twice the centre-to-rim distance.
                If e.ExtrudeType = type AndAlso e.nPoints = 2 AndAlso e.Points(1).Angle = 360 Then
                    Return 2 * Math.Sqrt((e.Points(1).X - e.Points(0).X) ^ 2 + (e.Points(1).Y - e.Points(0).Y) ^ 2)
                End If
            Next
            Return 0
        End Function

        Private Function Ref(ByVal id As String) As XElement
            Dim el As XElement = Nothing
            ' An empty or unknown reference throws, so a broken link ends reading of the current
            ' item or message.
            If id = "" OrElse Not mIds.TryGetValue(id, el) Then Throw New InvalidDataException("missing element " & id)
            Return el
        End Function

        Private Function Num(ByVal s As String) As Double
            If s = "" Then Return 0
            ' The message's decimal delimiter is turned into "." before the invariant parse.
            ' Example: with delimiter ",", "1,5" reads as 1.5.
            Return Double.Parse(If(Delim <> ".", s.Replace(Delim, "."), s), Globalization.NumberStyles.Float, Inv)
        End Function

        Private Function NumOr(ByVal el As XElement, ByVal name As String, ByVal dflt As Double) As Double
            Dim s = Txt(el, name)
            Return If(s = "", dflt, Num(s))
        End Function

        ''' <summary>A length child in mm.</summary>
        Private Function Mm(ByVal el As XElement, ByVal name As String) As Double
            ' The value is scaled by the factor of the header's unit, so the model holds mm.
            Return Num(Txt(el, name)) * UnitMM(Units)
        End Function

#Region "To the model"
        Friend Function ToRevisions(ByVal rot As Boolean, ByVal existing As clsECADRevisions, ByRef errors() As clsImportError) As clsECADRevisions
            ' The rotation setting only matters before the first GetData, because the data is
            ' cached after that.
            If Data Is Nothing Then Rotate = rot
            Dim d = GetData(errors)
            If existing IsNot Nothing AndAlso MessageType <> "New" Then
                ' A file already recorded as one of the set's revisions is not added again; the
                ' set comes back unchanged.
                If If(existing.Revisions, New clsRevision() {}).Any(Function(r) SameText(r.ECADFilePath, fileName)) Then Return existing
                ' Merging against the open board leaves only the changed items (and the board) in
                ' the new revision.
                MarkChanges(d.Boards(0), existing.objECAD.Boards(0))
                Dim rev As New clsRevision With {.objECAD = d}
                SetFacts(rev)
                existing.AddExistingRevision(rev)
                ' The set's native MCAD path changes only when the message carried one.
                If NativeFile <> "" Then existing.MCADNativeFilePath = NativeFile
                Return existing
            End If
            Dim revs As New clsECADRevisions With {.SourceFormat = Format, .SourceAppName = dataset.Header.CreatorSystem, .ECADFilePath = fileName,
                .MCADNativeFilePath = NativeFile, .BoardName = If(boardInfo.boardName <> "", boardInfo.boardName, Path.GetFileNameWithoutExtension(fileName))}
            revs.objECAD = d
            ' A Change or Response with no open set gets its change marks, but nothing is removed,
            ' since there is no board to compare with.
            If MessageType <> "New" Then MarkChanges(d.Boards(0), Nothing)
            SetFacts(revs.AddRevision())
            Return revs
        End Function

        Private Sub SetFacts(ByVal r As clsRevision)
            ' Read revisions count as synchronised and ECAD-owned, so RevisionsCore never sends
            ' them back.
            r.ECADFilePath = fileName : r.synchronised = True : r.Owner = clsRevision.RevisionOwner.eECAD
            r.EDMDChangeFile = Path.GetFileName(fileName)
            r.EDMDChangedBy = dataset.Header.Creator : r.EDMDChangeSystem = dataset.Header.CreatorSystem
            r.EDMDChangedDate = If(dataset.Header.CreationDateTime <> Nothing, dataset.Header.CreationDateTime, File.GetLastWriteTime(fileName))
        End Sub

        ''' <summary>Gives each changed item its change bits, accept or reject and note. Merged into an
        ''' open board (cur), a modification's bits come from the difference to the current item, and
        ''' only the changed items (with the board) stay in the revision.</summary>
        Private Sub MarkChanges(ByVal b As clsBoard, ByVal cur As clsBoard)
            Dim used As New HashSet(Of Object)
            For Each c In mChanges.Items.Where(Function(x) x.Source IsNot Nothing)
                used.Add(c.Source)
                Dim st = StateOf(c.Source)
                ' For a modification, the bits are computed by ModifyFlags; Added and Removed are
                ' kept as read.
                st.Changed = If(c.ChangeType = IC.Changed, ModifyFlags(c.Source, cur, c.AttributeChanged), c.ChangeType)
                ' Holes keep their own copy of the change bits, which Build ORs with the
                ' instance's.
                If TypeOf c.Source Is clsHole Then CType(c.Source, clsHole).Changed = st.Changed
                ' Accept or reject is set only when the message decided it.
                If c.IsAccepted.HasValue Then st.Status = If(c.IsAccepted.Value, clsInstance.RevisionStatus.Accepted, clsInstance.RevisionStatus.Rejected)
                If MessageType = "Response" Then st.EDMDResponseNote = c.Description Else st.EDMDChangeNote = c.Description
            Next
            If cur Is Nothing Then Return
            For Each i In If(b.GetAllInstances(), New clsInstance() {})
                ' An instance stays only when it, or its parent component, is the source of a
                ' change.
                If Not used.Contains(i) AndAlso Not used.Contains(i.parentComponent) Then b.RemoveInstanceFromBoard(i)
            Next
            b.Vias = Nothing
        End Sub

        ''' <summary>Moved, HeightChanged, Configuration (part changed) or FLAGGED (attributes) against
        ''' the current item, with the deltas in dLocation; Moved when nothing tells more.</summary>
        Private Shared Function ModifyFlags(ByVal o As Object, ByVal cur As clsBoard, ByVal attr As Boolean) As IC
            Dim f As IC = 0, old = Counterpart(o, cur)
            If TypeOf o Is clsHole Then Return IC.Changed
            If TypeOf o Is clsInstance AndAlso old IsNot Nothing Then
                Dim n = CType(o, clsInstance), a = CType(old, clsInstance), d = n.dLocation
                Dim nc = n.parentComponent, ac = a.parentComponent
                d.Xpos = n.Xpos - a.Xpos : d.Ypos = n.Ypos - a.Ypos : d.Zpos = n.Zpos - a.Zpos
                ' The rotation delta is wrapped into [-180, 180). Example: new 10, old 350 gives
                ' (10 - 350 + 540) Mod 360 = 200, and 200 - 180 = 20.
                d.Rotation = (n.Rotation - a.Rotation + 540) Mod 360 - 180
                ' OnTop in the delta is True only when the side changed and the item is now on
                ' top.
                d.SideChanged = n.OnTop <> a.OnTop : d.OnTop = d.SideChanged AndAlso n.OnTop
                If Not (Near(d.Xpos, 0) AndAlso Near(d.Ypos, 0) AndAlso Near(d.Zpos, 0) AndAlso Near(d.Rotation, 0) AndAlso Not d.SideChanged) Then f = IC.Changed
                ' The effective height is the instance height when set, else the component's
                ' height.
                Dim ea = If(a.InstanceHeight > 0, a.InstanceHeight, ac.Height), en = If(n.InstanceHeight > 0, n.InstanceHeight, nc.Height)
                ' Example: old instance height 0 with component height 5 gives ea = 5. A new
                ' instance height of 7 gives en = 7, so the delta is 5 + 7 - 7 = 5.
                If Not Near(ea, en) Then f = f Or IC.HeightChanged : d.instanceHeight = ea + n.InstanceHeight - en
                ' A differing name or part number means Configuration. So does an attribute change
                ' in the message when no other difference was found.
                If Not SameText(ac.Name, nc.Name) OrElse Not SameText(ac.PartNumber, nc.PartNumber) OrElse (attr AndAlso f = 0) Then f = f Or IC.Configuration
            ElseIf old IsNot Nothing Then
                Dim n = CType(o, clsBaseComponent), a = CType(old, clsBaseComponent), d = StateOf(n).dLocation
                If Not Near(a.Height, n.Height) Then f = IC.HeightChanged
                ' Only the first extrusion's outline is compared. A different point count means
                ' Changed.
                Dim pa = If(a.Shape.nExtrusions > 0, a.Shape.Extrusions(0).Points, Nothing), pn = If(n.Shape.nExtrusions > 0, n.Shape.Extrusions(0).Points, Nothing)
                If If(pa?.Length, 0) <> If(pn?.Length, 0) Then
                    f = f Or IC.Changed
                ElseIf pa IsNot Nothing Then
                    d.Xpos = pn(0).X - pa(0).X : d.Ypos = pn(0).Y - pa(0).Y
                    ' The first points' offset goes into dLocation. Any point off that offset, or
                    ' any non-zero offset, means Changed. Example: every point moved by (2, 0)
                    ' gives dLocation (2, 0) and Changed.
                    If pa.Where(Function(p, j) Not Near(pn(j).X - p.X, d.Xpos) OrElse Not Near(pn(j).Y - p.Y, d.Ypos)).Any() OrElse
                       Not Near(d.Xpos, 0) OrElse Not Near(d.Ypos, 0) Then f = f Or IC.Changed
                End If
                ' A keepout with no difference found except the message's attribute flag gets
                ' FLAGGED.
                If attr AndAlso f = 0 AndAlso TypeOf o Is clsKeepout Then f = IC.FLAGGED
            End If
            ' When no difference was found, or there is no counterpart, the result falls back to
            ' plain Changed.
            Return If(f = 0, IC.Changed, f)
        End Function
#End Region
    End Class
End Namespace
