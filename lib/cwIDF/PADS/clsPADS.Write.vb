Imports System.IO
Imports cwUDTDEF
Imports cwIDFCommon
Imports ET = cwUDTDEF.clsExtrusion.enmExtrudeType
Imports EC = cwUDTDEF.clsImportError.enumCodes
Imports ES = cwUDTDEF.clsImportError.enumSeverity
Imports LT = cwUDTDEF.clsLayer.layerType

Namespace cwPADSUDT

    ' The writer: FromUDT builds the text of board 0 of the latest data (PADS 2007 layout), ToFile writes it.
    ' What PADS cannot hold (free holes, pads and vias, keep-out kinds without a PADS restriction) is left
    ' out and reported by GetErrorInfo.
    Partial Public Class clsPADS
        ''' <summary>
        ''' Out holds the file lines in order; ToFile joins them with CRLF.
        ''' </summary>
        Private ReadOnly Out As New List(Of String)
        ''' <summary>
        ''' errs stays Nothing until the first AddError.
        ''' </summary>
        Private errs() As clsImportError
        ''' <summary>
        ''' failed is set when Build throws, which makes ToFile return False.
        ''' </summary>
        Private failed As Boolean
        Private sc As Double, basic, metric As Boolean, nCu As Integer
        ''' <summary>
        ''' lvl maps a copper layer name, in any case, to its level from 1 to nCu. Lv and Stack read
        ''' it.
        ''' </summary>
        Private ReadOnly lvl As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>The PADS text of the data in these units; with swapName the decal is taken from the part
        ''' number and the part type from the name (the option PADSSwapNameExport).</summary>
        Public Shared Function FromUDT(objRevisions As clsECADRevisions, Units As UnitsEnum, swapName As Boolean) As clsPADS
            ' Build's exceptions are caught here. Out may then hold a partial file, but ToFile
            ' refuses to write it.
            Dim w As New clsPADS
            Try
                w.Build(objRevisions, Units, swapName)
            Catch ex As Exception
                w.failed = True
                clsImportError.AddError(w.errs, EC.ER30_UNEXPECTED_ERROR, ES.Warning, 0, ex.Message)
            End Try
            Return w
        End Function

        Public Function ToFile(FileName As String) As Boolean
            If failed Then Return False
            Try
                ' A CRLF also follows the last line.
                File.WriteAllText(FileName, String.Join(vbCrLf, Out) & vbCrLf)
                Return True
            Catch ex As Exception
                clsImportError.AddError(errs, EC.ER30_UNEXPECTED_ERROR, ES.Warning, 0, ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>What could not be written; Nothing when all went well.</summary>
        Public Function GetErrorInfo() As clsImportError()
            Return errs
        End Function

        Private Sub Build(revs As clsECADRevisions, u As UnitsEnum, swap As Boolean)
            sc = UnitScale(u) : basic = u = UnitsEnum.BASIC : metric = u = UnitsEnum.METRIC
            Dim ecad = revs.objECAD, b = ecad.Boards(0)
            ' copper layers with the dielectric below each
            Dim cu As New List(Of String), cuT As New List(Of Double), dT As New List(Of Double)
            ' Layers of a type up to cwPlaneLayer count as copper. Each dielectric's thickness is
            ' added to the copper layer seen last, so each copper row carries the dielectric below
            ' it. Dielectric before the first copper layer is dropped.
            For i = 0 To ecad.nLayers - 1
                Dim l = ecad.Layers(i)
                If l.type <= LT.cwPlaneLayer Then
                    cu.Add(l.name) : cuT.Add(l.height) : dT.Add(0)
                ElseIf l.type = LT.cwDielectric AndAlso dT.Count > 0 Then
                    dT(dT.Count - 1) += l.height
                End If
            Next
            ' Without copper layers, Top and Bottom are used. The dielectric is the board height
            ' less both coppers; for example, 1.6 - 0.07 = 1.53, with height 0 taken as 1.6 and
            ' the result kept at 0 or more.
            If cu.Count = 0 Then
                cu.AddRange({"Top", "Bottom"}) : cuT.AddRange({0.035, 0.035}) : dT.AddRange({Math.Max(If(b.Height > 0, b.Height, 1.6) - 0.07, 0), 0})
            End If
            nCu = cu.Count
            ' Walking from last to first means that when two copper layers share a name, the lower
            ' level wins.
            For i = nCu - 1 To 0 Step -1
                lvl(cu(i)) = i + 1
            Next

            ' The unit word is chosen by the enum value: 0 MILS, 1 METRIC, 2 INCHES, 3 BASIC.
            Out.Add("!PADS-POWERPCB-V2007.0-" & {"MILS", "METRIC", "INCHES", "BASIC"}(CInt(u)) & "! DESIGN DATABASE ASCII FILE 1.0")
            Sec("*PCB*        GENERAL PARAMETERS OF THE PCB DESIGN")
            ' BASIC writes UNITS 0, and the other units write their enum value.
            Out.AddRange({"UNITS        " & If(basic, 0, CInt(u)), "MAXIMUMLAYER " & nCu, "JOBNAME      " & Tok(BoardNameOf(revs))})

            Sec("*TEXT*       FREE TEXT")
            For Each n In If(b.Notes, {})
                ' Notes default to level 26. The second size field is a tenth of the text height.
                Out.AddRange({String.Join(" ", F(n.Xpos), F(n.Ypos), R(n.Rotation), Lv(n.Layer, 26), F(n.TextHeight), F(n.TextHeight / 10), "N LEFT DOWN"),
                              "Regular <Romansim Stroke Font>", n.Text})
            Next

            Sec("*LINES*      LINES ITEMS")
            If b.Shape.nExtrusions > 0 Then
                ' The piece count on the BOARD line equals the number of extrusions, each written
                ' by Piece.
                Out.Add("BOARD BOARD 0 0 " & b.Shape.nExtrusions & " 0")
                For Each e In b.Shape.Extrusions
                    Dim boss = e.ExtrudeType = ET.BOSS
                    ' Boss extrusions are outline pieces and the others are board cut-outs;
                    ' circles get the circle variants.
                    Out.AddRange(Piece(e, If(boss, "CLOSED", "BRDCUT"), If(boss, "CIRCLE", "BRDCCO"), "0 0 0", False))
                Next
            Else
                clsImportError.AddError(errs, EC.ER8_NO_BOARD_MODEL, ES.Warning, 0, "")
            End If
            ' Keep-out codes are mapped to PADS restriction letters. Codes missing from this map
            ' are counted as lost and not written.
            Dim letters As New Dictionary(Of String, String) From {{"CK", "P"}, {"RK", "R"}, {"VK", "V"}, {"TK", "C"}, {"PK", "T"}}
            Dim nk = 0
            For Each code In clsBoard.KeepoutCodes
                Dim kos = If(b.KeepoutList(code), {})
                If Not letters.ContainsKey(code) Then Lost(kos.Length, "keep-outs " & code) : Continue For
                For Each ko In kos
                    nk += 1
                    ' Level 0 means both sides. No instance or a top instance gives level 1, and a
                    ' bottom instance gives the last copper level.
                    Dim lev = If(ko.BothSides, 0, If(ko.nInstances = 0 OrElse ko.Instances(0).OnTop, 1, nCu))
                    ' Unnamed keep-outs are numbered across all codes; for example, an unnamed
                    ' third keep-out becomes KO3.
                    Out.Add(If(ko.Name <> "", Tok(ko.Name), "KO" & nk) & " KEEPOUT 0 0 " & ko.Shape.nExtrusions & " 0")
                    For Each e In If(ko.Shape.Extrusions, {})
                        Out.AddRange(Piece(e, "KPTCLS", "KPTCIR", "0 0 " & lev & " " & letters(code), False))
                    Next
                Next
            Next

            Sec("*VIA*        ITEMS")
            ' Vias with the same name, diameters and layer span share one definition. viaName maps
            ' each via to it for the route section.
            Dim viaName As New Dictionary(Of clsVia, String), defs As New Dictionary(Of String, String)
            For Each v In If(b.Vias, {})
                Dim s = Lv(v.StartLayer, 1), en = Lv(v.EndLayer, nCu), nm = If(v.Name <> "", Tok(v.Name), "STDVIA"), vn As String = Nothing
                Dim key = nm & " " & F(v.Diameter) & " " & F(v.PadDiameter) & " " & s & " " & en
                If Not defs.TryGetValue(key, vn) Then
                    ' When the same name has a different geometry, it gets the definition count as
                    ' a suffix; for example, STDVIA with one definition already made becomes
                    ' STDVIA_1.
                    vn = If(defs.ContainsValue(nm), nm & "_" & defs.Count, nm)
                    defs(key) = vn
                    ' The layer span is written only when the via does not run from level 1 to
                    ' nCu.
                    Out.Add(vn & " " & F(v.Diameter) & " 3" & If(s = 1 AndAlso en = nCu, "", " " & s & " " & en))
                    ' The round pad of pad-diameter size is set on the -2, -1 and 0 stack lines.
                    Out.AddRange({"-2 " & F(v.PadDiameter) & " R", "-1 " & F(v.PadDiameter) & " R", "0 " & F(v.PadDiameter) & " R"})
                End If
                viaName(v) = vn
            Next

            ' one decal per decal name and one part type per part type name: the first component gives them
            Dim decs As New Dictionary(Of String, clsComponent), pts As New Dictionary(Of String, clsComponent)
            Dim parts As New List(Of String), refs As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            ' Every component and instance is written here, not only the shown ones. Part lines
            ' are collected now but output after the decals and part types.
            For Each c In If(b.Components, {})
                Dim dn = "", pn = ""
                Names(c, swap, dn, pn)
                If Not decs.ContainsKey(dn) Then decs(dn) = c
                If Not pts.ContainsKey(pn) Then pts(pn) = c
                For Each i In If(c.Instances, {})
                    ' An instance without a refdes is named from its 1-based position among all
                    ' part lines; for example, the fourth becomes X4.
                    Dim ref = If(i.RefDes <> "", Tok(i.RefDes), "X" & parts.Count + 1)
                    refs.Add(ref)
                    ' N marks a top-side part and M a bottom-side one. The part type and decal are
                    ' joined as type@decal.
                    parts.Add(String.Join(" ", ref, pn & "@" & dn, F(i.Xpos), F(i.Ypos), R(i.Rotation), "U", If(i.OnTop, "N", "M"), "0 -1 0 -1 0"))
                Next
            Next
            Sec("*PARTDECAL*  ITEMS")
            For Each kv In decs
                Dim c = kv.Value, pins = If(c.Pins, {})
                ' The header gives decal name, unit letter, piece count and the pin count twice.
                Out.Add(String.Join(" ", kv.Key, If(metric, "M", "I"), "0 0", c.Shape.nExtrusions, pins.Length, pins.Length, "0 0"))
                For Each e In If(c.Shape.Extrusions, {})
                    Out.AddRange(Piece(e, "CLOSED", "CIRCLE", "0 0 26", False))
                Next
                For j = 0 To pins.Length - 1
                    Dim xy = F(pins(j).Xpos) & " " & F(pins(j).Ypos)
                    ' The terminal line repeats the pin position and then the pin name, or its
                    ' 1-based index when the name is empty.
                    Out.Add("T" & xy & " " & xy & " " & If(pins(j).Name <> "", Tok(pins(j).Name), CStr(j + 1)))
                Next
                For j = 0 To pins.Length - 1
                    ' Each pad stack has three lines, built by Stack.
                    Out.Add("PAD " & (j + 1) & " 3")
                    Out.AddRange(Stack(pins(j)))
                Next
                Out.Add("")
            Next
            Sec("*PARTTYPE*   ITEMS")
            For Each kv In pts
                Dim dn = "", pn = "", h = kv.Value.Height
                Names(kv.Value, swap, dn, pn)
                ' A positive height adds one attribute, written in mm with up to six decimals.
                Out.Add(String.Join(" ", kv.Key, dn, If(metric, "M", "I"), "UND", If(h > 0, 1, 0), "0 0 0 0"))
                If h > 0 Then Out.AddRange({"{", "Geometry.Height " & h.ToString("0.######", Inv) & "mm", "}"})
            Next
            Sec("*PART*       ITEMS")
            Out.AddRange(parts)
            ' Holes of any type other than PIN are counted as lost, since PADS gets no free holes.
            Lost(If(b.PlatedHoles, {}).Concat(If(b.NonPlatedHoles, {})).Count(Function(h) h.HoleType <> "PIN"), "holes")
            ' A pad is kept only when the text before its last dot is a written refdes; for
            ' example, U1.3 is kept if U1 was written. A pad name without a dot always counts as
            ' lost.
            Lost(If(b.Pads, {}).Count(Function(p) Not refs.Contains(If(p.Name.Contains("."), p.Name.Substring(0, p.Name.LastIndexOf("."c)), ""))), "pads")

            ' each trace is a route of its signal (the trace name), vias sit on the corners they match
            Sec("*ROUTE*")
            Dim left As New List(Of clsVia)(If(b.Vias, {}))
            ' Traces are grouped into signals by name, and unnamed traces go to NET.
            For Each grp In If(b.Traces, {}).GroupBy(Function(t) If(t.Name <> "", Tok(t.Name), "NET"))
                Out.Add("*SIGNAL* " & grp.Key & " 0 -2")
                For Each t In grp
                    If t.Shape.nExtrusions = 0 Then Continue For
                    ' Only the first extrusion of a trace is written. The PINS property, when
                    ' present, is the connection line; otherwise a placeholder pair is used.
                    Dim conn = t.GetProperty("PINS"), lay = Lv(t.Layer, 1), w = F(t.Width), e = t.Shape.Extrusions(0)
                    Out.Add(If(String.IsNullOrEmpty(conn), "TRACE.1 TRACE.2", conn))
                    For j = 0 To e.nPoints - 1
                        Dim p = e.Points(j)
                        ' An arc ending at corner j gets an arc-centre line before that corner,
                        ' CCW for a positive angle. A full 360 angle is written as a plain corner.
                        If j > 0 AndAlso p.Angle <> 0 AndAlso Math.Abs(p.Angle) < 360 Then
                            Dim q = e.Points(j - 1), cx, cy As Double
                            clsExtrusion.ArcCentre(q.X, q.Y, p.X, p.Y, p.Angle, cx, cy)
                            Out.Add(String.Join(" ", F(cx), F(cy), lay, w, 0, If(p.Angle > 0, "CCW", "CW")))
                        End If
                        Dim s = String.Join(" ", F(p.X), F(p.Y), lay, w, 0)
                        ' A via sits on a corner that matches it within 0.0001 mm. Each via is
                        ' used once, and the ones never matched are reported as lost.
                        Dim v = left.FirstOrDefault(Function(x) Math.Abs(x.Xpos - p.X) < 0.0001 AndAlso Math.Abs(x.Ypos - p.Y) < 0.0001)
                        If v IsNot Nothing Then s &= " " & viaName(v) : left.Remove(v)
                        Out.Add(s)
                    Next
                Next
            Next
            Lost(left.Count, "vias")

            Sec("*POUR*       POUR ITEMS")
            Dim np = 0
            For Each fa In If(b.FilledAreas, {})
                np += 1
                ' Pours are numbered POUR1, POUR2 and so on. A named pour adds its number and
                ' name.
                Out.Add("POUR" & np & " POUROUT 0 0 " & fa.Shape.nExtrusions & " 0" & If(fa.Name <> "", " POUR" & np & " " & Tok(fa.Name), ""))
                For Each e In If(fa.Shape.Extrusions, {})
                    Dim boss = e.ExtrudeType = ET.BOSS
                    ' Pour pieces carry an arc count in their header because withArcs is True.
                    Out.AddRange(Piece(e, If(boss, "POLY", "CUTOUT"), If(boss, "CIRCLE", "CIRCUT"), "0 " & Lv(fa.Layer, 1), True))
                Next
            Next

            Sec("*MISC*      MISCELLANEOUS PARAMETERS")
            Out.AddRange({"LAYER DATA", "{"})
            For i = 0 To nCu - 1
                ' LAYER_THICKNESS is the dielectric summed below that copper layer.
                Out.AddRange({"LAYER " & (i + 1), "{", "LAYER_NAME " & cu(i), "LAYER_TYPE ROUTING", "LAYER_THICKNESS " & F(dT(i)), "COPPER_THICKNESS " & F(cuT(i)), "}"})
            Next
            Out.Add("}")
            Sec("*END*     OF ASCII OUTPUT FILE")
        End Sub

        Private Sub Sec(title As String)
            ' Each section title has a blank line before and after it.
            Out.AddRange({"", title, ""})
        End Sub

        Private Sub Lost(n As Integer, what As String)
            ' A warning is added only for a positive count, for example "3 holes".
            If n > 0 Then clsImportError.AddError(errs, EC.ER6_UNIDENTIFIED_GEOMETRY, ES.Warning, 0, n & " " & what)
        End Sub

        ''' <summary>Decal and part type names of a component (PADS names have no blanks).</summary>
        Private Shared Sub Names(c As clsComponent, swap As Boolean, ByRef dn As String, ByRef pn As String)
            dn = Tok(If(swap, c.PartNumber, c.Name)) : pn = Tok(If(swap, c.Name, c.PartNumber))
            ' For example, an empty name with part number "A 1" gives decal and part type "A_1".
            ' When both are empty, both become PART.
            If dn = "" Then dn = If(pn = "", "PART", pn)
            If pn = "" Then pn = dn
        End Sub

        Private Shared Function Tok(s As String) As String
            ' Nothing becomes "". The text is trimmed and inner spaces become underscores.
            Return If(s, "").Trim().Replace(" "c, "_"c)
        End Function

        ''' <summary>A length in mm as a number in the file units.</summary>
        Private Function F(mm As Double) As String
            ' BASIC rounds to whole units. Other units keep up to eight decimals; for example,
            ' with sc 0.0254, 1 mm gives 39.37007874.
            Return If(basic, Math.Round(mm / sc).ToString(Inv), (mm / sc).ToString("0.########", Inv))
        End Function

        Private Shared Function R(deg As Double) As String
            ' Angles keep up to four decimals in the invariant culture.
            Return Math.Round(deg, 4).ToString("0.####", Inv)
        End Function

        ''' <summary>The copper level of a layer name: a copper layer of the data, Layer_n, n, else def.</summary>
        Private Function Lv(name As String, def As Integer) As Integer
            Dim n As Integer
            name = If(name, "")
            If lvl.TryGetValue(name, n) Then Return n
            ' A Layer_n name or a plain number is taken as level n, even above nCu; for example,
            ' "Layer_3" gives 3.
            If name.StartsWith("Layer_", StringComparison.OrdinalIgnoreCase) AndAlso Integer.TryParse(name.Substring(6), n) Then Return n
            Return If(Integer.TryParse(name, n), n, def)
        End Function

        ''' <summary>Piece header (TYPE CORNERS [ARCS] tail) and corner lines. An arc is written on the corner
        ''' where it starts: begin and delta angle in tenths of a degree, then the box of its circle; a circle
        ''' as two opposite points.</summary>
        Private Function Piece(e As clsExtrusion, kind As String, circKind As String, tail As String, withArcs As Boolean) As List(Of String)
            Dim res As New List(Of String), arcs = 0
            ' A two-point extrusion whose second angle is 360 is a circle. It is written as its
            ' leftmost and rightmost points; for example, centre (0,0) with point (0,5) gives
            ' (-5,0) and (5,0).
            If e.nPoints = 2 AndAlso e.Points(1).Angle = 360 Then
                Dim c = e.Points(0), rad = Math.Sqrt((e.Points(1).X - c.X) ^ 2 + (e.Points(1).Y - c.Y) ^ 2)
                res.AddRange({F(c.X - rad) & " " & F(c.Y), F(c.X + rad) & " " & F(c.Y)})
                kind = circKind
            Else
                For j = 0 To e.nPoints - 1
                    Dim p = e.Points(j), s = F(p.X) & " " & F(p.Y)
                    ' The angle stored on the next point describes the arc that starts at this
                    ' corner.
                    Dim a = If(j + 1 < e.nPoints, e.Points(j + 1).Angle, 0)
                    If a <> 0 AndAlso Math.Abs(a) < 360 Then
                        Dim q = e.Points(j + 1), cx, cy As Double
                        clsExtrusion.ArcCentre(p.X, p.Y, q.X, q.Y, a, cx, cy)
                        Dim rad = Math.Sqrt((p.X - cx) ^ 2 + (p.Y - cy) ^ 2)
                        ' For example, an arc starting straight above its centre gives a begin
                        ' angle of 900. A 90-degree sweep gives a delta of 900, and the last four
                        ' numbers are the box of the circle.
                        s &= " " & String.Join(" ", R(Math.Atan2(p.Y - cy, p.X - cx) * 1800 / Math.PI), R(a * 10), F(cx - rad), F(cy - rad), F(cx + rad), F(cy + rad))
                        arcs += 1
                    End If
                    res.Add(s)
                Next
            End If
            ' The header is inserted after counting, so it holds the number of corner lines and,
            ' for pours, the number of arcs.
            res.Insert(0, kind & " " & res.Count & If(withArcs, " " & arcs, "") & " " & tail)
            Return res
        End Function

        ''' <summary>The pad stack of a pin: the pad on the mounting side (-2), inner (-1) and other side (0);
        ''' a drilled pad on all three, the drill on the first line.</summary>
        Private Function Stack(p As clsPad) As String()
            ' The OFFSET property is read in the invariant culture, and 0 is used when it is
            ' missing.
            Dim o = p.GetProperty("OFFSET"), off = If(o Is Nothing, 0.0, Double.Parse(o, Inv)), shp = UCase(p.PadType), args As String
            If shp.StartsWith("OV") OrElse shp.StartsWith("OB") Then shp = "OF"
            ' A rectangle or square pad is S when width and length are equal, otherwise RF.
            If shp.StartsWith("RECT") OrElse shp.StartsWith("SQ") Then shp = If(Math.Abs(p.Width - p.Length) < 0.000001, "S", "RF")
            Select Case shp
                Case "S" : args = " S 0"
                Case "RF" : args = " RF " & R(p.Rotation) & " " & F(p.Length) & " " & F(off) & " 0"
                Case "OF" : args = " OF " & R(p.Rotation) & " " & F(p.Length) & " " & F(off)
                Case "A", "O" : args = " " & shp & If(shp = "A", " 0", "")
                Case Else : args = " R"
            End Select
            Dim pad = F(p.Width) & args, drill = PadDrill(p), n As Integer
            ' A PLATED property of N marks the drill as unplated.
            Dim dr = " " & F(drill) & If(p.GetProperty("PLATED") = "N", " N", "")
            ' A drilled pad has the pad on all three lines, with the drill on the mounting line.
            If drill > 0 Then Return {"-2 " & pad & dr, "-1 " & pad, "0 " & pad}
            If nCu > 1 AndAlso lvl.TryGetValue(If(p.Layer, ""), n) AndAlso n = nCu Then Return {"-2 0 R" & dr, "-1 0 R", "0 " & pad}
            ' Any other undrilled pad has the pad only on the mounting line.
            Return {"-2 " & pad & dr, "-1 0 R", "0 0 R"}
        End Function
    End Class
End Namespace
