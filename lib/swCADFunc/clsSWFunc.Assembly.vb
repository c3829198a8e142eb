Imports cwUDTDEF
Imports cwOPTDEF
Imports cwLanguage
Imports SldWorks
Imports swconst

' The board assembly: placing parts at their ECAD positions, changing and deleting them, notes, and reading it back.
Partial Public Class clsSWFunc

    Private Const AnnotationPrefix As String = "CW_Annotation"
    ' what the export wizard asked for: board, components, notes; used by the next ExportAssembly
    Private mExportWhat As Boolean() = {True, True, True}

#Region "Placement: ECAD instance <-> component transform"

    Private Shared Function Mul(ByVal a As Double(), ByVal b As Double()) As Double()
        Dim c(8) As Double
        For i = 0 To 2
            For j = 0 To 2
                c(3 * i + j) = a(3 * i) * b(j) + a(3 * i + 1) * b(3 + j) + a(3 * i + 2) * b(6 + j)
            Next
        Next
        Return c
    End Function

    Private Shared Function Transp(ByVal a As Double()) As Double()
        Return {a(0), a(3), a(6), a(1), a(4), a(7), a(2), a(5), a(8)}
    End Function

    Private Shared Function MulV(ByVal a As Double(), ByVal v As Double()) As Double()
        Return {a(0) * v(0) + a(1) * v(1) + a(2) * v(2), a(3) * v(0) + a(4) * v(1) + a(5) * v(2), a(6) * v(0) + a(7) * v(1) + a(8) * v(2)}
    End Function

    ''' <summary>Transform data (rotation rows, translation in m, scale) of an instance: turned by Rotation about the
    ''' board's up axis, flipped over for the bottom side, standing Zpos (mm) above the top face (top = thickness)
    ''' or hanging Zpos below the bottom face. Parts and board share the orientation o.</summary>
    Friend Shared Function MakeTransform(ByVal inst As clsInstance, ByVal o As Integer, ByVal top As Double) As Double()
        Dim a = inst.Rotation * Math.PI / 180, c = Math.Cos(a), s = Math.Sin(a)
        Dim r = If(inst.OnTop, New Double() {c, -s, 0, s, c, 0, 0, 0, 1}, New Double() {-c, -s, 0, -s, c, 0, 0, 0, -1})
        Dim b = Basis(o), m = Mul(Mul(b, r), Transp(b))
        Dim p = MulV(b, {inst.Xpos * MM, inst.Ypos * MM, If(inst.OnTop, top + inst.Zpos, -inst.Zpos) * MM})
        Return m.Concat(p).Concat({1.0, 0, 0, 0}).ToArray()
    End Function

    ''' <summary>The instance an assembly component stands for (RefDes = its name).</summary>
    Friend Shared Function ReadInstance(ByVal c As Component2, ByVal o As Integer, ByVal top As Double) As clsInstance
        Dim t = CType(c.Transform2.ArrayData, Double())
        Dim b = Basis(o), bt = Transp(b)
        Dim r = Mul(Mul(bt, t.Take(9).ToArray()), b), p = MulV(bt, {t(9), t(10), t(11)})
        Dim inst As New clsInstance With {.RefDes = c.Name2, .OnTop = r(8) >= 0}
        Dim a = If(inst.OnTop, Math.Atan2(r(3), r(0)), Math.Atan2(-r(3), -r(0))) * 180 / Math.PI
        inst.Rotation = Math.Round((a + 360) Mod 360, 9) Mod 360
        inst.Xpos = Math.Round(p(0) / MM, 9) : inst.Ypos = Math.Round(p(1) / MM, 9)
        inst.Zpos = Math.Round(If(inst.OnTop, p(2) / MM - top, -p(2) / MM), 9)
        Return inst
    End Function

    Private Function Place(ByVal a As AssemblyDoc, ByVal path As String, ByVal cfg As String, ByVal inst As clsInstance, ByVal o As Integer, ByVal top As Double) As Component2
        Dim t = MakeTransform(inst, o, top)
        Dim c = a.AddComponent5(path, swAddComponentConfigOptions_e.swAddComponentConfigOptions_CurrentSelectedConfig, "", cfg <> "", cfg, t(9), t(10), t(11))
        If c IsNot Nothing Then MoveTo(c, inst, o, top)
        Return c
    End Function

    Private Sub MoveTo(ByVal c As Component2, ByVal inst As clsInstance, ByVal o As Integer, ByVal top As Double)
        c.Transform2 = CType(CType(mApp.GetMathUtility(), MathUtility).CreateTransform(MakeTransform(inst, o, top)), MathTransform)
    End Sub

    Friend Shared Function Comps(ByVal a As AssemblyDoc) As Component2()
        Dim l = TryCast(a?.GetComponents(True), Object())
        Return If(l Is Nothing, {}, l.Cast(Of Component2)().ToArray())
    End Function

    Friend Shared Function FindComp(ByVal a As AssemblyDoc, ByVal name As String) As Component2
        Return Comps(a).FirstOrDefault(Function(c) String.Equals(c.Name2, name, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Shared Function PartOf(ByVal c As Component2) As ModelDoc2
        Return TryCast(c.GetModelDoc2(), ModelDoc2)
    End Function

    ''' <summary>The component whose part is a board part (CW_Type 1).</summary>
    Friend Shared Function BoardComp(ByVal a As AssemblyDoc) As Component2
        Return Comps(a).FirstOrDefault(Function(c) PartOf(c) IsNot Nothing AndAlso GetProp(PartOf(c), "", "CW_Type") = "1")
    End Function

    ''' <summary>The board part: d itself, or the board of assembly d.</summary>
    Friend Shared Function BoardPart(ByVal d As ModelDoc2) As ModelDoc2
        If TypeOf d Is AssemblyDoc Then
            Dim c = BoardComp(DirectCast(d, AssemblyDoc))
            Return If(c Is Nothing, Nothing, PartOf(c))
        End If
        Return If(d IsNot Nothing AndAlso GetProp(d, "", "CW_Type") = "1", d, Nothing)
    End Function

    ''' <summary>Board orientation recorded in the board part (else the option's) and its thickness in mm.</summary>
    Private Shared Sub BoardFrame(ByVal a As ModelDoc2, ByRef o As Integer, ByRef top As Double)
        Dim p = BoardPart(a)
        o = Orient(CInt(Val(GetProp(p, "", "CW_Orientation"))))
        top = If(p Is Nothing, 0, DepthIn(p, ""))
    End Sub

#End Region

#Region "Adding, moving, deleting components"

    ''' <summary>Inserts each item's part: a component once per instance at its ECAD place (named after its RefDes, in
    ''' the configuration of its height), boards and outline parts at the origin (top outlines on the board's top).
    ''' OnlyChanged takes only changed, not removed instances; Replace deletes a component of the same name first.
    ''' Then fixes and sorts the components as the options say, records the source file and app, and saves the
    ''' assembly when it has a file. False when a part could not be inserted.</summary>
    Public Function AddComponentsToAssembly(ByVal Components() As clsBaseComponent, ByVal SourceApp As String, ByVal SetSourceFile As Boolean,
                                            ByVal ECADFilePath As String, ByVal OnlyChanged As Boolean, ByVal Replace As Boolean) As Boolean
        Dim a = ActiveAssembly
        If a Is Nothing OrElse Components Is Nothing Then Return False
        Dim o As Integer, top As Double
        BoardFrame(a, o, top)
        Dim bd = Components.OfType(Of clsBoard)().FirstOrDefault()
        If bd IsNot Nothing Then o = Orient(bd.Orientation) : top = bd.Height
        Dim ok = True, added As New List(Of Component2)
        For i = 0 To Components.Length - 1
            Dim item = Components(i)
            If item Is Nothing OrElse item.IsFilteredOut Then Continue For
            If TypeOf item Is clsComponent Then
                For Each inst In If(item.Instances, {})
                    If inst.IsFilteredOut OrElse (OnlyChanged AndAlso (inst.Changed = 0 OrElse (inst.Changed And clsInstance.InstanceChanged.Removed) <> 0)) Then Continue For
                    If Replace Then DeleteComp(a, inst.RefDes)
                    Dim c = Place(a, item.CADPath, InstanceConfig(item, inst), inst, o, top)
                    If c Is Nothing Then
                        ok = False : Feedback(clsLanguage.langStr(141, inst.RefDes, item.CADPath), ERR)
                        Continue For
                    End If
                    If inst.RefDes <> "" Then c.Name2 = inst.RefDes
                    added.Add(c)
                Next
            Else
                Dim onTop = Not TypeOf item Is clsBoard AndAlso (item.nInstances = 0 OrElse item.Instances(0).OnTop)
                Dim c = Place(a, item.CADPath, "", New clsInstance, o, If(onTop, top, 0))
                If c Is Nothing Then ok = False : Feedback(clsLanguage.langStr(139, item.CADPath), ERR) Else added.Add(c)
            End If
            RaiseEvent SendProgress(i + 1, Components.Length)
        Next
        If clsOptions.Instance.FixComponents AndAlso added.Count > 0 Then
            For Each c In added
                c.Select4(True, Nothing, False)
            Next
            a.FixComponent()
            a.ClearSelection2(True)
        End If
        If clsOptions.Instance.FeatureTreeName > 0 Then
            Dim board = BoardComp(a)
            a.ReorderComponents(Comps(a).OrderBy(Function(c) If(c Is board, "", c.Name2), StringComparer.OrdinalIgnoreCase).ToArray(), Nothing,
                                swReorderComponentsWhere_e.swReorderComponents_LastInFolder)
        End If
        If SetSourceFile Then PutProp(a, "", "CW_SourceFile", ECADFilePath)
        If Not String.IsNullOrEmpty(SourceApp) Then PutProp(a, "", "CW_SourceApp", SourceApp)
        a.ForceRebuild3(False)
        If a.GetPathName() <> "" Then SaveDoc(a, a.GetPathName())
        Return ok
    End Function

    ''' <summary>Moves the instance to its place on a board BoardHeight mm thick.</summary>
    Public Sub UpdateComponentPosition(ByVal Component As clsComponent, ByVal InstanceNo As Integer, ByVal BoardHeight As Double,
                                       ByVal Flag As Boolean, ByVal IsProstep As Boolean)
        Dim a = ActiveAssembly, o As Integer, top As Double
        Dim c = FindComp(a, Component.Instances(InstanceNo).RefDes)
        If c Is Nothing Then Return
        BoardFrame(a, o, top)
        MoveTo(c, Component.Instances(InstanceNo), o, BoardHeight)
    End Sub

    ''' <summary>Moves the instance to its place, or inserts it when the assembly does not hold it yet.</summary>
    Public Function UpdateComponentPosition2(ByVal Component As clsComponent, ByVal InstanceNo As Integer, ByVal Flag As Boolean, ByVal SourceApp As String) As Boolean
        Dim a = ActiveAssembly, o As Integer, top As Double
        If a Is Nothing Then Return False
        Dim inst = Component.Instances(InstanceNo)
        BoardFrame(a, o, top)
        Dim c = FindComp(a, inst.RefDes)
        If c Is Nothing Then
            c = Place(a, Component.CADPath, InstanceConfig(Component, inst), inst, o, top)
            If c Is Nothing Then Return False
            c.Name2 = inst.RefDes
        Else
            MoveTo(c, inst, o, top)
        End If
        Return True
    End Function

    Public Function DeleteComponentByRefDes(ByVal RefDes As String) As Boolean
        Return DeleteComp(ActiveAssembly, RefDes)
    End Function

    Public Function DeleteComponentByName(ByVal Name As String) As Boolean
        Return DeleteComp(ActiveAssembly, Name)
    End Function

    Private Shared Function DeleteComp(ByVal a As AssemblyDoc, ByVal name As String) As Boolean
        Dim c = FindComp(a, name)
        If c Is Nothing Then Return False
        c.Select4(False, Nothing, False)
        Return a.Extension.DeleteSelection2(0)
    End Function

    ''' <summary>Name of the board component ("PCB-1") of the assembly (Nothing = the active one), "" when none.</summary>
    Public Function GetBoardComponentName(ByVal Assembly As Object) As String
        Dim c = BoardComp(If(TryCast(Assembly, AssemblyDoc), ActiveAssembly))
        Return If(c Is Nothing, "", c.Name2)
    End Function

    Public Function FindFeatureName(ByVal Name As String, ByRef Found As Boolean) As Object
        Dim f = If(ActiveModel Is Nothing, Nothing, ActiveModel.FeatureByName(Name))
        Found = f IsNot Nothing
        Return f
    End Function

    ''' <summary>Changes the board part in place where that is possible: a new thickness (the cut-outs go as deep, the keep-outs
    ''' and components on top move with the top face). Changed outlines, holes or keep-outs need the board rebuilt: False.</summary>
    Public Function UpdateBoardEntities(ByVal AssemblyName As String, ByVal Changes As clsBoard, ByVal Current As clsBoard, ByVal ItemToUpdate As String) As Boolean
        Dim a = ActiveAssembly
        Dim bc = FindComp(a, AssemblyName)
        Dim p = If(bc Is Nothing, Nothing, PartOf(bc))
        If p Is Nothing OrElse Changes Is Nothing Then Return False
        If Changes.nNonPlatedHoles > 0 OrElse Changes.nPlatedHoles > 0 OrElse Changes.nKeepouts > 0 Then Return False
        Dim bits = If(Changes.nInstances > 0, Changes.Instances(0).Changed, clsInstance.InstanceChanged.NoChange)
        If (bits And Not clsInstance.InstanceChanged.HeightChanged) <> 0 Then Return False
        If bits = 0 Then Return True
        Dim o As Integer, top As Double
        BoardFrame(a, o, top)
        ' as a rebuild at the new thickness: the body and the blind cuts through the board take the new depth, and
        ' what starts on or above the top face (keep-outs, top copper) moves up with it
        Dim body = BodyFeature(p), up = If(o > 3, -1, 1)
        For Each f In Features(p).Where(Function(x) x.GetTypeName2() = "Extrusion" OrElse x.GetTypeName2() = "Cut").ToList()
            Dim def = CType(f.GetDefinition(), ExtrudeFeatureData2)
            Dim deeper = (f Is body OrElse f.GetTypeName2() = "Cut") AndAlso FeatureDepth(f) = top
            Dim higher = def.FromOffsetDistance / MM * If(def.FromOffsetReverse, -up, up) >= top - 0.000001
            If deeper Then def.SetDepth(True, Changes.Height * MM)
            If higher Then def.FromOffsetDistance += (Changes.Height - top) * MM
            If (deeper OrElse higher) AndAlso Not f.ModifyDefinition(def, p, Nothing) Then Return False
        Next
        If Not SaveDoc(p, p.GetPathName()) Then Return False
        For Each c In Comps(a).Where(Function(x) x IsNot bc)
            Dim inst = ReadInstance(c, o, top)
            If inst.OnTop Then MoveTo(c, inst, o, Changes.Height)
        Next
        Return True
    End Function

    ''' <summary>Opens the board part of the named component and deletes what CircuitWorks built in it (all but the
    ''' base planes, with the recorded sketch ids); the part stays open and active for the rebuild.</summary>
    Public Function DeleteComponentsFeatures(ByVal AssemblyName As String) As Boolean
        Dim c = FindComp(ActiveAssembly, AssemblyName)
        Dim p = If(c Is Nothing, Nothing, OpenPart(c.GetPathName()))
        If p Is Nothing Then Return False
        For Each f In Features(p).Skip(3).ToList()
            f.Select2(True, 0)
        Next
        p.Extension.DeleteSelection2(swDeleteSelectionOptions_e.swDelete_Children)
        For Each n In PropNames(p).Where(Function(x) x.StartsWith("CW_ID:") OrElse x.StartsWith("CW_SID:"))
            p.Extension.CustomPropertyManager("").Delete2(n)
        Next
        Return True
    End Function

#End Region

#Region "Notes"

    ''' <summary>An ECAD note as a note of the active assembly at its place on the board (bottom-side notes under it);
    ''' a saved assembly is saved again, as after AddComponentsToAssembly.</summary>
    Public Sub AddAnnotation(ByVal Note As clsNote, ByVal Flag As Boolean)
        Dim a = ActiveModel, o As Integer, top As Double
        If a Is Nothing OrElse Note Is Nothing Then Return
        BoardFrame(a, o, top)
        Dim bottom = Note.nInstances > 0 AndAlso Not Note.Instances(0).OnTop
        PlaceNote(a, Note.Text, o, Note.Xpos, Note.Ypos, If(bottom, 0, top))
        If a.GetPathName() <> "" Then SaveDoc(a, a.GetPathName())
    End Sub

    Private Shared Function PlaceNote(ByVal a As ModelDoc2, ByVal text As String, ByVal o As Integer, ByVal x As Double, ByVal y As Double, ByVal z As Double) As Note
        Dim n = CType(a.InsertNote(text), Note)
        Dim p = MulV(Basis(o), {x * MM, y * MM, z * MM})
        CType(n.GetAnnotation(), Annotation).SetPosition2(p(0), p(1), p(2))
        Return n
    End Function

    ''' <summary>Labels each component on the top (or bottom) side with a note: the values of the Primary and Secondary
    ''' properties (RefDes, or a part property; PartNumber and Name fall back to CW_Number and CW_Name) joined by the
    ''' delimiter (0 "_", 1 "-", 2 " ", else a character code). Stops when CancelledScan is set.</summary>
    Public Function AddAssyAnnotations(ByVal Primary As String, ByVal Secondary As String, ByVal Delimiter As Integer, ByVal Flag As Boolean,
                                       ByVal Top As Boolean, ByRef Message As String) As Boolean
        CancelledScan = False
        Dim a = ActiveAssembly, o As Integer, thick As Double
        If a Is Nothing Then Message = clsLanguage.langStr(62) : Return False
        BoardFrame(a, o, thick)
        Dim sep = If(Delimiter >= 0 AndAlso Delimiter <= 2, {"_", "-", " "}(Delimiter), ChrW(Delimiter).ToString())
        Dim board = BoardComp(a), k = 0
        For Each c In Comps(a).Where(Function(x) x IsNot board).ToList()
            Application.DoEvents()
            If CancelledScan Then Message = clsLanguage.langStr(39) : Return False
            Dim inst = ReadInstance(c, o, thick), p = PartOf(c)
            If inst.OnTop <> Top OrElse p Is Nothing Then Continue For
            Dim text = LabelValue(c, p, Primary)
            If Not String.IsNullOrEmpty(Secondary) Then text &= sep & LabelValue(c, p, Secondary)
            Dim h = DepthIn(p, c.ReferencedConfiguration)
            k += 1
            PlaceNote(a, text, o, inst.Xpos, inst.Ypos, If(Top, thick + inst.Zpos + h, -inst.Zpos - h)).SetName(AnnotationPrefix & k)
        Next
        Message = clsLanguage.langStr(61)
        Return True
    End Function

    Private Shared Function LabelValue(ByVal c As Component2, ByVal p As ModelDoc2, ByVal key As String) As String
        If String.Equals(key, "RefDes", StringComparison.OrdinalIgnoreCase) Then Return c.Name2
        Dim found As Boolean, v = GetProp(p, c.ReferencedConfiguration, key, found)
        If Not found Then v = GetProp(p, "", key, found)
        If Not found AndAlso String.Equals(key, "PartNumber", StringComparison.OrdinalIgnoreCase) Then v = GetProp(p, "", "CW_Number")
        If Not found AndAlso String.Equals(key, "Name", StringComparison.OrdinalIgnoreCase) Then v = GetProp(p, "", "CW_Name")
        Return v
    End Function

    ''' <summary>Removes the notes AddAssyAnnotations made.</summary>
    Public Function DeleteAnnotations() As Boolean
        Dim a = ActiveModel
        If a Is Nothing Then Return False
        Dim ann = TryCast(a.GetFirstAnnotation2(), Annotation), n = 0
        a.ClearSelection2(True)
        While ann IsNot Nothing
            If ann.GetName().StartsWith(AnnotationPrefix) Then ann.Select3(True, Nothing) : n += 1
            ann = TryCast(ann.GetNext3(), Annotation)
        End While
        Return n = 0 OrElse a.Extension.DeleteSelection2(0)
    End Function

#End Region

#Region "Reading the model back"

    ''' <summary>Reads the active assembly (or board part) into a new revision set: the board (name, thickness,
    ''' outline, holes with their recorded ids and names), the components (CW_Name, CW_Number, height, body outline)
    ''' with an instance per assembly component at its ECAD place, and the notes. After the export wizard only what
    ''' it asked for. Raises FillMainFormHolesList with the hole names kept in the board part.</summary>
    Public Function ExportAssembly(ByRef Success As Boolean, ByVal ForAnnotations As Boolean) As clsECADRevisions
        Success = False
        Dim d = ActiveModel, what = mExportWhat
        If Not ForAnnotations Then mExportWhat = {True, True, True}
        Dim bp = BoardPart(d), a = TryCast(d, AssemblyDoc)
        If d Is Nothing OrElse (bp Is Nothing AndAlso a Is Nothing) Then Return Nothing
        Dim o As Integer, top As Double
        BoardFrame(d, o, top)
        Dim revs As New clsECADRevisions With {.SourceAppName = clsOptions.Instance.CADSystemName, .MCADNativeFilePath = d.GetPathName(),
                                               .BoardName = GetProp(bp, "", "CW_BoardName")}
        If revs.BoardName = "" Then revs.BoardName = IO.Path.GetFileNameWithoutExtension(d.GetTitle())
        revs.AddRevision().Owner = clsRevision.RevisionOwner.roSldWks
        Dim b = revs.objECAD.NewBoard(revs.BoardName)
        b.Orientation = CType(o, clsBaseComponent.ePCBOrientation)
        If bp IsNot Nothing AndAlso what(0) Then
            b.Height = top : b.CADPath = bp.GetPathName()
            If BodyFeature(bp) IsNot Nothing Then b.Shape = ReadShape(bp, BodyFeature(bp).Name)
            Dim holes As New clsHolesList
            For Each plated In {False, True}
                Dim fn = HoleFeature(plated), l = If(plated, holes.listPlatedHoles, holes.listNonPlatedHoles)
                For Each h In ReadHoles(bp, fn, plated)
                    b.AddHole(h)
                Next
                For Each n In PropNames(bp).Where(Function(x) x.EndsWith(If(plated, "_PTH", "_NPTH")))
                    l.Add(New clsHolesInfo With {.CircuitWorksFeatureName = n.Substring(0, n.LastIndexOf("_"c)), .userDefinedName = GetProp(bp, "", n)})
                Next
            Next
            If Not ForAnnotations Then RaiseEvent FillMainFormHolesList(holes)
        End If
        Dim board = If(a Is Nothing, Nothing, BoardComp(a))
        Dim byPart As New Dictionary(Of String, clsComponent)(StringComparer.OrdinalIgnoreCase)
        For Each c In Comps(a).Where(Function(x) x IsNot board AndAlso what(1))
            Dim p = PartOf(c), cmp As clsComponent = Nothing, t = Val(GetProp(p, "", "CW_Type"))
            If p Is Nothing OrElse t = 1 OrElse t >= 20 Then Continue For ' other boards, outline parts
            If Not byPart.TryGetValue(c.GetPathName(), cmp) Then
                cmp = ReadComponent(p, c.GetPathName())
                b.AddComponent(cmp)
                byPart(c.GetPathName()) = cmp
            End If
            Dim inst = ReadInstance(c, o, top)
            Dim h = DepthIn(p, c.ReferencedConfiguration)
            If Math.Abs(h - cmp.Height) > 0.000001 Then inst.InstanceHeight = h
            inst.PartNumber = cmp.PartNumber : inst.parentComponent = cmp
            cmp.Instances = If(cmp.Instances, {}).Concat({inst}).ToArray()
        Next
        Dim ann = If(what(2), TryCast(d.GetFirstAnnotation2(), Annotation), Nothing)
        While ann IsNot Nothing
            If Not ann.GetName().StartsWith(AnnotationPrefix) Then
                Dim pos = MulV(Transp(Basis(o)), CType(ann.GetPosition(), Double()))
                b.AddNote(New clsNote With {.Text = CType(ann.GetSpecificAnnotation(), Note).GetText(), .Xpos = Math.Round(pos(0) / MM, 9), .Ypos = Math.Round(pos(1) / MM, 9)})
            End If
            ann = TryCast(ann.GetNext3(), Annotation)
        End While
        Success = True
        Return revs
    End Function

    Private Shared Function ReadComponent(ByVal p As ModelDoc2, ByVal path As String) As clsComponent
        Dim cmp As New clsComponent With {.Name = GetProp(p, "", "CW_Name"), .PartNumber = GetProp(p, "", "CW_Number"), .CADPath = path,
                                          .Buildstatus = clsBaseComponent.enmBuildStatus.CanRebuild, .CADConfig = FirstConfig(p)}
        If cmp.Name = "" Then cmp.Name = IO.Path.GetFileNameWithoutExtension(path)
        Dim t = Val(GetProp(p, "", "CW_Type"))
        If t >= 2 Then cmp.Type = CType(t, clsBaseComponent.ComponentType)
        cmp.Height = DepthIn(p, cmp.CADConfig)
        Dim body = BodyFeature(p)
        If body IsNot Nothing Then cmp.Shape = ReadShape(p, body.Name)
        cmp.HasCWX = HasUCS(p)
        Return cmp
    End Function

    Private Shared Function HoleFeature(ByVal plated As Boolean) As String
        Return clsOptions.Instance.GetCADFeatureName(If(plated, clsBaseComponent.ComponentType.PLATED_HOLE, clsBaseComponent.ComponentType.NON_PLATED_HOLE))
    End Function

    ''' <summary>The circles of a hole feature as holes, with the ids and names recorded for its sketch.</summary>
    Private Shared Function ReadHoles(ByVal bp As ModelDoc2, ByVal fn As String, ByVal plated As Boolean) As List(Of clsHole)
        Dim f = TryCast(bp.FeatureByName(fn), Feature), l As New List(Of clsHole)
        If f Is Nothing Then Return l
        Dim ids = GetProp(bp, "", "CW_ID:" & fn).Split("|"c), names = GetProp(bp, "", "CW_SID:" & fn).Split("|"c)
        For Each e In ReadLoops(TryCast(f.GetFirstSubFeature(), Sketch)).Where(Function(x) x.nPoints = 2 AndAlso x.Points(1).Angle = 360)
            Dim c = e.Points(0), k = l.Count + 1
            Dim h As New clsHole(c.X, c.Y, Math.Round(2 * (e.Points(1).X - c.X), 9), plated)
            If k < ids.Length Then h.ID = ids(k)
            If k < names.Length Then h.Name = names(k)
            l.Add(h)
        Next
        Return l
    End Function

    ''' <summary>For holes without an id: the id their circle was recorded with (their position), so that the compare
    ''' matches them with the holes read from the model.</summary>
    Public Sub GetSketchIds(ByVal Plated As Boolean, ByRef Holes() As clsHole)
        Dim bp = BoardPart(ActiveModel)
        If bp Is Nothing OrElse Holes Is Nothing Then Return
        Dim ids = GetProp(bp, "", "CW_ID:" & HoleFeature(Plated)).Split("|"c)
        For Each h In Holes.Where(Function(x) x.ID = "")
            If ids.Contains(PosKey(h.Xpos, h.Ypos)) Then h.ID = PosKey(h.Xpos, h.Ypos)
        Next
    End Sub

    ''' <summary>Does the component's part (in the active assembly) hold the CircuitWorks coordinate system.</summary>
    Public Function CheckCWX(ByVal Component As clsComponent) As Boolean
        Dim c = Comps(ActiveAssembly).FirstOrDefault(Function(x) String.Equals(x.GetPathName(), Component.CADPath, StringComparison.OrdinalIgnoreCase))
        Return c IsNot Nothing AndAlso PartOf(c) IsNot Nothing AndAlso HasUCS(PartOf(c))
    End Function

    Private Shared Function HasUCS(ByVal p As ModelDoc2) As Boolean
        Return Features(p).Any(Function(f) f.GetTypeName2() = "CoordSys" AndAlso f.Name = clsOptions.Instance.UCSName)
    End Function

#End Region

End Class
