Imports System.Globalization
Imports cwUDTDEF
Imports cwOPTDEF
Imports cwLanguage
Imports SldWorks
Imports swconst
Imports CT = cwUDTDEF.clsBaseComponent.ComponentType
Imports LT = cwUDTDEF.clsLayer.layerType

' Modelling a part: planes, sketches of the model's loops, extrusions, copper, decals.
Partial Public Class clsSWFunc

    Private mSketchOrient As Integer = 1
    Private mLastFeature As Feature
    ' the board part being built and its thickness (mm): keep-out features stand on it
    Private mBoardDoc As ModelDoc2, mBoardTop As Double

#Region "Orientation: which base plane the board lies on"

    ''' <summary>1..6 = front, top, right plane, board up along the plane's normal, then against it;
    ''' anything else is the option's orientation.</summary>
    Friend Shared Function Orient(ByVal o As Integer) As Integer
        If o >= 1 AndAlso o <= 6 Then Return o
        o = clsOptions.Instance.Orientation
        Return If(o >= 1 AndAlso o <= 6, o, 1)
    End Function

    ''' <summary>Row-major 3x3 whose columns are the board's X, Y and up directions in model space.</summary>
    Friend Shared Function Basis(ByVal o As Integer) As Double()
        Dim s = If(Orient(o) > 3, -1, 1)
        Select Case (Orient(o) - 1) Mod 3
            Case 0 : Return {1, 0, 0, 0, 1, 0, 0, 0, s}         ' front plane: X, Y, Z
            Case 1 : Return {1, 0, 0, 0, 0, s, 0, -1, 0}        ' top plane: X, -Z, Y
            Case Else : Return {0, 0, s, 0, 1, 0, -1, 0, 0}     ' right plane: -Z, Y, X
        End Select
    End Function

    Private Function SelectBasePlane(ByVal d As ModelDoc2, ByVal o As Integer) As Boolean
        Dim i = (Orient(o) - 1) Mod 3
        For attempt = 0 To 1
            If mPlanes Is Nothing OrElse attempt = 1 Then
                mPlanes = Features(d).Where(Function(f) f.GetTypeName2() = "RefPlane").Take(3).Select(Function(f) f.Name).ToArray()
            End If
            If mPlanes.Length = 3 AndAlso d.Extension.SelectByID2(mPlanes(i), "PLANE", 0, 0, 0, False, 0, Nothing, 0) Then Return True
        Next
        Return False
    End Function

#End Region

#Region "Features"

    Friend Shared Iterator Function Features(ByVal d As ModelDoc2) As IEnumerable(Of Feature)
        Dim f = TryCast(d.FirstFeature(), Feature)
        While f IsNot Nothing
            Yield f
            f = TryCast(f.GetNextFeature(), Feature)
        End While
    End Function

    ''' <summary>The first boss of a part: the board or component body.</summary>
    Friend Shared Function BodyFeature(ByVal d As ModelDoc2) As Feature
        Return Features(d).FirstOrDefault(Function(f) f.GetTypeName2() = "Extrusion")
    End Function

    ''' <summary>Depth in mm in the active configuration; 0 for a cut through all.</summary>
    Friend Shared Function FeatureDepth(ByVal f As Feature) As Double
        Dim def = TryCast(f.GetDefinition(), ExtrudeFeatureData2)
        If def Is Nothing OrElse def.GetEndCondition(True) = swEndConditions_e.swEndCondThroughAll Then Return 0
        Return Math.Round(def.GetDepth(True) / MM, 9)
    End Function

    Public Sub CreateZOffsetPlane(ByVal Z As Double, ByVal Name As String)
        Dim d = ActiveModel, o = Orient(0)
        If d Is Nothing OrElse Not SelectBasePlane(d, o) Then Return
        Dim zN = Z * MM * If(o > 3, -1, 1)
        Dim c = swRefPlaneReferenceConstraints_e.swRefPlaneReferenceConstraint_Distance Or If(zN < 0, swRefPlaneReferenceConstraints_e.swRefPlaneReferenceConstraint_OptionFlip, 0)
        Dim f = TryCast(d.FeatureManager.InsertRefPlane(c, Math.Abs(zN), 0, 0, 0, 0), Feature)
        If f IsNot Nothing Then f.Name = Name
    End Sub

    ''' <summary>The CircuitWorks coordinate system at the part origin, Z along the board's up direction.</summary>
    Public Sub CreateCoOrdinateSystem(ByVal Orientation As Integer, ByVal Name As String)
        Dim d = ActiveModel
        If d Is Nothing Then Return
        Dim neg = Orient(Orientation) > 3
        Dim f = d.FeatureManager.InsertCoordinateSystem(False, neg, neg)
        If f IsNot Nothing Then f.Name = Name
    End Sub

    Public Sub InsertSketch(ByVal Orientation As Byte, ByVal Flag As Boolean)
        Dim d = ActiveModel
        If d Is Nothing Then Return
        If d.SketchManager.ActiveSketch IsNot Nothing Then d.SketchManager.InsertSketch(True)
        mSketchOrient = Orient(Orientation)
        If SelectBasePlane(d, mSketchOrient) Then d.SketchManager.InsertSketch(True)
    End Sub

    ''' <summary>Closes the open sketch; an empty one is deleted.</summary>
    Public Sub ExitSketch()
        Dim d = ActiveModel
        Dim sk = If(d Is Nothing, Nothing, d.SketchManager.ActiveSketch)
        If sk Is Nothing Then Return
        d.SketchManager.InsertSketch(True)
        If sk.GetSketchSegments() Is Nothing Then sk.Select2(False, 0) : d.Extension.DeleteSelection2(0)
        d.ClearSelection2(True)
    End Sub

    Public Function ModelGeometry(ByVal Component As clsBaseComponent, ByVal Mode As Byte, ByVal Orientation As Byte, ByVal Name As String,
                                  ByVal R As Byte, ByVal G As Byte, ByVal B As Byte, ByVal T As Byte, ByVal ForceNegative As Boolean,
                                  ByRef RecreateBaseID As String, ByRef RecreateBaseSpecialID As String) As Boolean
        Return ModelGeometry(Component, Mode, Orientation, Name, R, G, B, T, 0, 0, 0, ForceNegative, False, RecreateBaseID, RecreateBaseSpecialID)
    End Function

    ''' <summary>Mode 0 draws the item's loops into the open sketch and adds its id (else its position) and name to the
    ''' two lists for AddSketchAttributeIdStrings. Modes 1 and 2 make one sketch and one boss or cut per loop, named
    ''' Name, Name:1, Name:2 ... (colour R, G, B, transparency T %). The loops are moved by the offsets (mm) and start
    ''' at Shape.Zpos + OffsetZ; keep-outs stand on the board being built, bottom-side ones point down, as does
    ''' everything with ForceNegative. OnlyCuts takes only cut loops. True when something was drawn or made.</summary>
    Public Function ModelGeometry(ByVal Component As clsBaseComponent, ByVal Mode As Byte, ByVal Orientation As Byte, ByVal Name As String,
                                  ByVal R As Byte, ByVal G As Byte, ByVal B As Byte, ByVal T As Byte,
                                  ByVal OffsetX As Double, ByVal OffsetY As Double, ByVal OffsetZ As Double, ByVal ForceNegative As Boolean,
                                  ByVal OnlyCuts As Boolean, ByRef RecreateBaseID As String, ByRef RecreateBaseSpecialID As String) As Boolean
        Dim d = ActiveModel
        If d Is Nothing OrElse Component Is Nothing OrElse Component.Shape Is Nothing Then Return False
        PutProp(d, "", "CW_Type", CStr(CInt(Component.Type)), , False)
        Dim bd = TryCast(Component, clsBoard)
        If bd IsNot Nothing Then PutProp(d, "", "CW_BoardName", bd.Name) : mBoardDoc = d : mBoardTop = bd.Height
        Dim o = Orient(Orientation), made = False, k = 0
        Dim z0 = Component.Shape.Zpos + OffsetZ, up = Not ForceNegative
        Dim ko = TryCast(Component, clsKeepout)
        If ko IsNot Nothing AndAlso ko.nInstances > 0 AndAlso Not ko.Instances(0).OnTop Then
            z0 = -z0 : up = False
        ElseIf ko IsNot Nothing AndAlso d Is mBoardDoc Then
            z0 += mBoardTop
        End If
        For Each e In If(Component.Shape.Extrusions, {})
            If e Is Nothing OrElse (OnlyCuts AndAlso e.ExtrudeType <> clsExtrusion.enmExtrudeType.CUT) Then Continue For
            If Mode = 0 Then
                made = DrawLoop(d, e, OffsetX, OffsetY) Or made
                Continue For
            End If
            If Not SelectBasePlane(d, o) Then Exit For
            d.SketchManager.InsertSketch(True)
            mSketchOrient = o
            If Not DrawLoop(d, e, OffsetX, OffsetY) Then ExitSketch() : Continue For
            Dim cut = e.ExtrudeType = clsExtrusion.enmExtrudeType.CUT
            Dim depth = If(e.Depth > 0 OrElse cut, e.Depth, If(Component.Height > 0 OrElse Not IsCopper(Component), Component.Height, 0.035))
            Dim f = Extrude(d, cut, depth, z0, up, ko Is Nothing, If(k = 0, Name, Name & ":" & k), R, G, B, T)
            If f IsNot Nothing Then k += 1 : made = True
        Next
        If Mode = 0 AndAlso made Then
            RecreateBaseID &= "|" & If(Component.ID <> "", Component.ID, PosKey(Component.Xpos, Component.Ypos))
            RecreateBaseSpecialID &= "|" & Component.Name
        End If
        Return made
    End Function

    ''' <summary>Draws the shape's loops into the open sketch (one is opened when none is), moved by X, Y.</summary>
    Public Function SketchShape(ByVal Shape As clsBaseGeometry, ByVal Mode As Byte, ByVal Orientation As Byte, ByVal Name As String,
                                ByVal R As Byte, ByVal G As Byte, ByVal B As Byte, ByVal T As Byte,
                                ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal ForceNegative As Boolean) As Boolean
        Dim d = ActiveModel
        If d Is Nothing OrElse Shape Is Nothing Then Return False
        If d.SketchManager.ActiveSketch Is Nothing Then InsertSketch(Orientation, False)
        Dim made = False
        For Each e In If(Shape.Extrusions, {})
            made = DrawLoop(d, e, X, Y) Or made
        Next
        Return made
    End Function

    ''' <summary>Closes the open sketch into one boss or cut (Extrusion's type and depth, 0 = cut through all) from Z (mm).</summary>
    Public Sub ExtrudeAndColour(ByVal Name As String, ByVal Extrusion As clsExtrusion, ByVal R As Byte, ByVal G As Byte, ByVal B As Byte,
                                ByVal T As Byte, ByVal Z As Double, ByVal Flag As Boolean)
        Dim d = ActiveModel
        If d Is Nothing OrElse Extrusion Is Nothing OrElse d.SketchManager.ActiveSketch Is Nothing Then Return
        Extrude(d, Extrusion.ExtrudeType = clsExtrusion.enmExtrudeType.CUT, Extrusion.Depth, Z, True, True, Name, R, G, B, T)
    End Sub

    ''' <summary>Keeps the ids and names of the items drawn into the last feature's sketch (see ModelGeometry mode 0).</summary>
    Public Sub AddSketchAttributeIdStrings(ByVal BaseID As String, ByVal SpecialID As String)
        Dim d = ActiveModel
        If d Is Nothing OrElse mLastFeature Is Nothing OrElse d.FeatureByName(mLastFeature.Name) IsNot mLastFeature Then Return
        PutProp(d, "", "CW_ID:" & mLastFeature.Name, BaseID)
        PutProp(d, "", "CW_SID:" & mLastFeature.Name, SpecialID)
    End Sub

    Private Shared Function IsCopper(ByVal x As clsBaseComponent) As Boolean
        Return TypeOf x Is clsPad OrElse TypeOf x Is clsVia OrElse TypeOf x Is clsTrace OrElse TypeOf x Is clsFilledArea
    End Function

    Friend Shared Function PosKey(ByVal x As Double, ByVal y As Double) As String
        Return Math.Round(x, 4).ToString(CultureInfo.InvariantCulture) & "," & Math.Round(y, 4).ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Closes the open sketch into a boss (blind) or cut (blind, or through all at depth 0), going along the
    ''' board's up direction (down when Not up) from z mm. A boss without depth (a flat outline) stays the named sketch.</summary>
    Private Function Extrude(ByVal d As ModelDoc2, ByVal cut As Boolean, ByVal depth As Double, ByVal z As Double, ByVal up As Boolean, ByVal merge As Boolean,
                             ByVal name As String, ByVal R As Byte, ByVal G As Byte, ByVal B As Byte, ByVal T As Byte) As Feature
        If Not cut AndAlso depth <= 0 Then
            mLastFeature = d.SketchManager.ActiveSketch
            d.SketchManager.InsertSketch(True)
            mLastFeature.Name = name
            Return mLastFeature
        End If
        Dim s = If(mSketchOrient > 3, -1, 1), zN = z * s * MM, reverse = If(up, s, -s) < 0
        Dim t0 = If(zN <> 0, swStartConditions_e.swStartOffset, swStartConditions_e.swStartSketchPlane)
        Dim t1 = If(depth <= 0, swEndConditions_e.swEndCondThroughAll, swEndConditions_e.swEndCondBlind)
        Dim fm = d.FeatureManager, f As Feature
        If cut Then
            f = fm.FeatureCut4(True, False, reverse, t1, 0, depth * MM, 0, False, False, False, False, 0, 0, False, False, False, False,
                               False, True, True, False, False, False, t0, Math.Abs(zN), zN < 0, False)
        Else
            f = fm.FeatureExtrusion2(True, False, reverse, t1, 0, depth * MM, 0, False, False, False, False, 0, 0, False, False, False, False,
                                     merge, True, True, t0, Math.Abs(zN), zN < 0)
        End If
        If f Is Nothing Then Return Nothing
        f.Name = name
        f.SetMaterialPropertyValues2(New Double() {R / 255, G / 255, B / 255, 1, 1, 0.5, 0.4, T / 100, 0}, swInConfigurationOpts_e.swAllConfiguration, Nothing)
        mLastFeature = f
        Return f
    End Function

#End Region

#Region "Loops: model points (mm) to sketch segments (m) and back"

    ''' <summary>Draws a loop: Angle 0 = line, else an arc of that included angle (+ anticlockwise), 360 = circle
    ''' about the previous point.</summary>
    Private Shared Function DrawLoop(ByVal d As ModelDoc2, ByVal e As clsExtrusion, ByVal dx As Double, ByVal dy As Double) As Boolean
        Dim sm = d.SketchManager, n = 0
        If sm.ActiveSketch Is Nothing Then Return False
        For i = 1 To e.nPoints - 1
            Dim px = e.Points(i - 1).X + dx, py = e.Points(i - 1).Y + dy, qx = e.Points(i).X + dx, qy = e.Points(i).Y + dy, a = e.Points(i).Angle
            If Math.Abs(a) >= 360 Then
                sm.CreateCircleByRadius(px * MM, py * MM, 0, Math.Sqrt((qx - px) ^ 2 + (qy - py) ^ 2) * MM)
            ElseIf px = qx AndAlso py = qy Then
                Continue For
            ElseIf a = 0 Then
                sm.CreateLine(px * MM, py * MM, 0, qx * MM, qy * MM, 0)
            Else
                Dim cx, cy As Double
                clsExtrusion.ArcCentre(px, py, qx, qy, a, cx, cy)
                sm.CreateArc(cx * MM, cy * MM, 0, px * MM, py * MM, 0, qx * MM, qy * MM, 0, If(a > 0, 1S, -1S))
            End If
            n += 1
        Next
        Return n > 0
    End Function

    ''' <summary>The loops of a sketch: chained lines and arcs, circles on their own.</summary>
    Friend Shared Function ReadLoops(ByVal sk As Sketch) As List(Of clsExtrusion)
        Dim loops As New List(Of clsExtrusion), cur As clsExtrusion = Nothing
        Dim segs = TryCast(sk?.GetSketchSegments(), Object())
        For Each seg As SketchSegment In If(segs, {})
            Dim arc = TryCast(seg, SketchArc)
            If arc IsNot Nothing AndAlso arc.IsCircle() = 1 Then
                Dim c = CType(arc.GetCenterPoint2(), SketchPoint)
                cur = New clsExtrusion
                cur.AddPoint(Mm_(c.X), Mm_(c.Y)) : cur.AddPoint(Mm_(c.X + arc.GetRadius()), Mm_(c.Y), 360)
                loops.Add(cur) : cur = Nothing
                Continue For
            End If
            Dim p = CType(seg.GetStartPoint2(), SketchPoint), q = CType(seg.GetEndPoint2(), SketchPoint)
            Dim last = If(cur Is Nothing, Nothing, cur.Points(cur.nPoints - 1))
            If last Is Nothing OrElse Math.Abs(last.X - Mm_(p.X)) > 0.000001 OrElse Math.Abs(last.Y - Mm_(p.Y)) > 0.000001 Then
                cur = New clsExtrusion : cur.AddPoint(Mm_(p.X), Mm_(p.Y)) : loops.Add(cur)
            End If
            Dim ang As Double = 0
            If arc IsNot Nothing Then
                Dim c = CType(arc.GetCenterPoint2(), SketchPoint)
                ang = (Math.Atan2(q.Y - c.Y, q.X - c.X) - Math.Atan2(p.Y - c.Y, p.X - c.X)) * 180 / Math.PI
                If arc.GetRotationDir() > 0 Then ang = If(ang <= 0, ang + 360, ang) Else ang = If(ang >= 0, ang - 360, ang)
                ang = Math.Round(ang, 9)
            End If
            cur.AddPoint(Mm_(q.X), Mm_(q.Y), ang)
        Next
        Return loops
    End Function

    Private Shared Function Mm_(ByVal metres As Double) As Double
        Return Math.Round(metres / MM, 9)
    End Function

    ''' <summary>The shape made by ModelGeometry as features Name, Name:1 ... of a part.</summary>
    Friend Shared Function ReadShape(ByVal d As ModelDoc2, ByVal name As String) As clsBaseGeometry
        Dim g As New clsBaseGeometry
        For Each f In Features(d).Where(Function(x) (x.GetTypeName2() = "Extrusion" OrElse x.GetTypeName2() = "Cut") AndAlso
                                            (x.Name = name OrElse x.Name.StartsWith(name & ":")))
            Dim l = ReadLoops(TryCast(f.GetFirstSubFeature(), Sketch))
            If l.Count = 0 Then Continue For
            l(0).ExtrudeType = If(f.GetTypeName2() = "Cut", clsExtrusion.enmExtrudeType.CUT, clsExtrusion.enmExtrudeType.BOSS)
            l(0).Depth = FeatureDepth(f)
            g.Extrusions = If(g.Extrusions, {}).Concat({l(0)}).ToArray()
        Next
        Return g
    End Function

#End Region

#Region "Copper and trace decals"

    ''' <summary>Models traces, pads, filled areas and via lands of board 0: per kind and copper layer one sketch and
    ''' one boss of the layer's thickness on the board's top (bottom layer: under it; inner layers: at their height).
    ''' With useTracesDecal the trace pictures are laid on the board instead of the traces, where the files exist.
    ''' Returns 3 when the build was cancelled, else the build stage.</summary>
    Public Function ModelTracesPads(ByVal Revisions As clsECADRevisions, ByVal R As Byte, ByVal G As Byte, ByVal B As Byte, ByVal T As Byte,
                                    ByVal Flag As Boolean, ByVal Feedback As SendFeedbackHandler, ByVal Progress As SendProgressHandler,
                                    ByVal OnlyTopAndBottom As Boolean) As Byte
        Dim d = ActiveModel
        If d Is Nothing OrElse Revisions Is Nothing Then Return 1
        Dim u = Revisions.objECAD, bd = u.Boards(0), o = Orient(bd.Orientation)
        Dim decals = useTracesDecal AndAlso AddTraceDecals(d)
        Dim kinds = {Tuple.Create(CT.COPPER_TRACE, 10, 11, 22, If(decals, Nothing, CType(bd.Traces, clsBaseComponent()))),
                     Tuple.Create(CT.CWPAD, 4, 49, 20, CType(bd.Pads, clsBaseComponent())),
                     Tuple.Create(CT.filledArea, 35, 36, 21, CType(bd.FilledAreas, clsBaseComponent())),
                     Tuple.Create(CT.WIRE, 1539, 1540, 36, CType(bd.Vias, clsBaseComponent()))}
        For Each kd In kinds
            Dim items = If(kd.Item5, {}).Where(Function(x) Not x.IsFilteredOut).ToArray()
            If items.Length = 0 Then Continue For
            Feedback?.Invoke(clsLanguage.langStr(kd.Item2, items.Length), 0)
            Dim groups = items.SelectMany(Function(x) CopperLayers(u, x).Select(Function(l) Tuple.Create(l, x))).
                               GroupBy(Function(p) p.Item1, StringComparer.OrdinalIgnoreCase).ToList()
            For n = 0 To groups.Count - 1
                Dim li = LayerNo(u, groups(n).Key)
                Dim ty = If(li < 0, LT.cwTopLayer, u.Layers(li).type)
                If OnlyTopAndBottom AndAlso ty <> LT.cwTopLayer AndAlso ty <> LT.cwBottomLayer Then Continue For
                Dim cu = If(li >= 0 AndAlso u.Layers(li).height > 0, u.Layers(li).height, 0.035)
                Dim z = If(ty = LT.cwBottomLayer, 0, If(ty = LT.cwTopLayer, bd.Height, u.LayerZmax(li) - cu))
                If Not SelectBasePlane(d, o) Then Return 1
                d.SketchManager.InsertSketch(True)
                mSketchOrient = o
                Dim drawn = False
                For Each p In groups(n)
                    For Each e In CopperLoops(p.Item2)
                        drawn = DrawLoop(d, e, p.Item2.Xpos, p.Item2.Ypos) Or drawn
                    Next
                Next
                If drawn Then
                    Extrude(d, False, cu, z, ty <> LT.cwBottomLayer, True, clsOptions.Instance.GetCADFeatureName(kd.Item1) & " " & groups(n).Key, R, G, B, T)
                Else
                    ExitSketch()
                End If
                Progress?.Invoke(n + 1, groups.Count)
                Application.DoEvents()
                If Revisions.BuildStage = clsECADRevisions.eBuildStage.Cancelling Then Return 3
            Next
            Feedback?.Invoke(clsLanguage.langStr(kd.Item3, items.Length), kd.Item4)
        Next
        Return CByte(Revisions.BuildStage)
    End Function

    Private Shared Function LayerNo(ByVal u As clsUDTDEF, ByVal name As String) As Integer
        For i = 0 To u.nLayers - 1
            If String.Equals(u.Layers(i).name, name, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return -1
    End Function

    ''' <summary>The layers an item's copper is on; a via has lands on its start and end layer (outer layers when unnamed).</summary>
    Private Shared Function CopperLayers(ByVal u As clsUDTDEF, ByVal x As clsBaseComponent) As String()
        Dim outer = Function(t As LT) If(u.Layers?.FirstOrDefault(Function(y) y.type = t)?.name, If(t = LT.cwTopLayer, "TOP", "BOTTOM"))
        Dim v = TryCast(x, clsVia)
        If v IsNot Nothing Then Return {If(v.StartLayer <> "", v.StartLayer, outer(LT.cwTopLayer)), If(v.EndLayer <> "", v.EndLayer, outer(LT.cwBottomLayer))}.Distinct().ToArray()
        Dim l = If(TryCast(x, clsTrace)?.Layer, If(TryCast(x, clsPad)?.Layer, If(TryCast(x, clsFilledArea)?.Layer, "")))
        Return {If(l <> "", l, outer(LT.cwTopLayer))}
    End Function

    ''' <summary>Copper outlines in item coordinates: a trace's centreline widened, a pour with its voids, the lands of pads and vias.</summary>
    Private Shared Iterator Function CopperLoops(ByVal x As clsBaseComponent) As IEnumerable(Of clsExtrusion)
        Dim tr = TryCast(x, clsTrace)
        If tr Is Nothing Then
            For Each e In If(x.Shape.Extrusions, {})
                If TypeOf x Is clsFilledArea OrElse e.ExtrudeType = clsExtrusion.enmExtrudeType.BOSS Then Yield e
            Next
            Return
        End If
        Dim c = If(tr.Shape.nExtrusions > 0, tr.Shape.Extrusions(0), Nothing), w = tr.Width / 2
        If c Is Nothing OrElse w <= 0 Then Return
        For i = 1 To c.nPoints - 1
            Dim p = c.Points(i - 1), q = c.Points(i), a = q.Angle, e As New clsExtrusion
            If a = 0 OrElse Math.Abs(a) >= 360 Then
                Dim len = Math.Sqrt((q.X - p.X) ^ 2 + (q.Y - p.Y) ^ 2)
                If len = 0 Then Continue For
                Dim nx = -(q.Y - p.Y) / len * w, ny = (q.X - p.X) / len * w
                e.AddPoint(p.X + nx, p.Y + ny) : e.AddPoint(q.X + nx, q.Y + ny) : e.AddPoint(q.X - nx, q.Y - ny)
                e.AddPoint(p.X - nx, p.Y - ny) : e.AddPoint(p.X + nx, p.Y + ny)
            Else
                Dim cx, cy As Double
                clsExtrusion.ArcCentre(p.X, p.Y, q.X, q.Y, a, cx, cy)
                Dim r = Math.Sqrt((p.X - cx) ^ 2 + (p.Y - cy) ^ 2)
                If r = 0 Then Continue For
                Dim fo = (r + w) / r, fi = Math.Max(r - w, 0) / r
                e.AddPoint(cx + (p.X - cx) * fo, cy + (p.Y - cy) * fo) : e.AddPoint(cx + (q.X - cx) * fo, cy + (q.Y - cy) * fo, a)
                e.AddPoint(cx + (q.X - cx) * fi, cy + (q.Y - cy) * fi) : e.AddPoint(cx + (p.X - cx) * fi, cy + (p.Y - cy) * fi, -a)
                e.AddPoint(cx + (p.X - cx) * fo, cy + (p.Y - cy) * fo)
            End If
            Yield e
        Next
    End Function

    ''' <summary>Lays the top and bottom trace pictures that exist on the board body. With storeDecalsInModel the
    ''' picture used is a copy in an "InModel" folder beside it, which the build leaves in place.</summary>
    Private Function AddTraceDecals(ByVal d As ModelDoc2) As Boolean
        Dim body = BodyFeature(d), n = 0
        If body Is Nothing Then Return False
        For Each bmp In {mTopBMP, mBottomBMP}
            If bmp = "" OrElse Not IO.File.Exists(bmp) Then Continue For
            Dim file = bmp
            If storeDecalsInModel Then
                file = IO.Path.Combine(IO.Path.GetDirectoryName(bmp), "InModel", IO.Path.GetFileName(bmp))
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(file))
                IO.File.Copy(bmp, file, True)
            End If
            Dim dc = CType(d.Extension.CreateDecal(), Decal), id As Integer
            dc.TextureFilename = file
            If dc.AddEntity(body) AndAlso d.Extension.AddDecal(dc, id) Then n += 1
        Next
        Return n > 0
    End Function

#End Region

End Class
