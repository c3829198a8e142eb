Imports System.IO
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports cwUDTDEF
Imports cwPADSUDT.clsPADS
Imports ET = cwUDTDEF.clsExtrusion.enmExtrudeType
Imports EC = cwUDTDEF.clsImportError.enumCodes
Imports ES = cwUDTDEF.clsImportError.enumSeverity

Namespace cwPADSUDT

    ''' <summary>PADS PowerPCB ASCII (.asc): read into the board model (PADSFiletoUDT) and written from it
    ''' (FromUDT, ToFile). Only the sections the model holds are read; see clsPADS.Write.vb for the writer.</summary>
    Partial Public Class clsPADS

        ''' <summary>File units; the numbers are the stored option PADSExportUnits and the *PCB* UNITS code.</summary>
        Public Enum UnitsEnum
            ''' <summary>
            ''' Values 0 to 3 are the codes stored for the export option and written as the *PCB*
            ''' UNITS number; Run picks one from the word at the end of the header line.
            ''' </summary>
            MILS = 0
            METRIC = 1
            INCHES = 2
            BASIC = 3
        End Enum

        Friend Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

        ''' <summary>mm per file unit (BASIC is 1/38100 mil).</summary>
        Friend Shared Function UnitScale(u As UnitsEnum) As Double
            Select Case u
                Case UnitsEnum.METRIC : Return 1
                Case UnitsEnum.INCHES : Return 25.4
                ' BASIC units are 1/38100 of a mil, so 38100 of them make 0.0254 mm.
                Case UnitsEnum.BASIC : Return 0.0254 / 38100
            End Select
            ' MILS, and any value not listed above, falls through to 0.0254 mm per unit.
            Return 0.0254
        End Function

        ''' <summary>Reads a PADS ASCII file. With nameFromDecal (the caller passes Not PADSSwapName) a component
        ''' is named after its decal and numbered after its part type; without it the two are swapped.
        ''' Problems come back in errors (ErrorLine = 1-based line, as the other readers); a critical one returns Nothing.</summary>
        Public Shared Function PADSFiletoUDT(FileName As String, ByRef ErrorsFound As Boolean, ByRef objErrors() As clsImportError,
                                             nameFromDecal As Boolean) As clsECADRevisions
            ' Each call gets its own reader, so no parse state is carried between files.
            Dim r As New PADSReader With {.NameFromDecal = nameFromDecal}
            Dim revs As clsECADRevisions = Nothing
            Try
                ' Exceptions that escape Run are recorded as a critical error and revs stays
                ' Nothing. Errors caught inside Parse become warnings instead.
                revs = r.Run(FileName)
            Catch ex As Exception
                clsImportError.AddError(r.Errs, EC.ER1_PROGRAM_ABORTED, ES.Critical, 0, ex.Message)
            End Try
            objErrors = r.Errs
            ' Errs is only created when an error is added, so ErrorsFound is True exactly when at
            ' least one error or warning was recorded.
            ErrorsFound = objErrors IsNot Nothing
            Return revs
        End Function

        ''' <summary>Copies the loops of src into dst, mirrored in X (arcs turn the other way), rotated and then moved by (dx, dy).</summary>
        Friend Shared Sub CopyShape(src As clsBaseGeometry, dst As clsBaseGeometry, deg As Double, mirror As Boolean,
                                     Optional depth As Double = -1, Optional dx As Double = 0, Optional dy As Double = 0)
            ' Each point is mirrored first (X negated), then rotated about the origin, then moved.
            ' For example, (1, 0) at 90° gives (0, 1), and with mirror it gives (0, -1).
            Dim c = Math.Cos(deg * Math.PI / 180), s = Math.Sin(deg * Math.PI / 180)
            For i = 0 To src.nExtrusions - 1
                Dim e = src.Extrusions(i)
                ' A negative depth keeps each source loop's own depth; ReadPart passes the
                ' component height here.
                Dim n = dst.AddExtrusion(e.ExtrudeType, If(depth < 0, e.Depth, depth))
                For Each p In e.Points
                    Dim x = If(mirror, -p.X, p.X)
                    ' An angle of 360 marks the rim point of a full circle, whose direction has no
                    ' meaning, so only real arc sweeps change sign under the mirror.
                    n.AddPoint(x * c - p.Y * s + dx, x * s + p.Y * c + dy, If(mirror AndAlso p.Angle <> 360, -p.Angle, p.Angle))
                Next
            Next
        End Sub

        ''' <summary>Diameter of the drill (the CUT circle) of a pad, 0 for a surface pad.</summary>
        Friend Shared Function PadDrill(p As clsPad) As Double
            For i = 0 To p.Shape.nExtrusions - 1
                Dim e = p.Shape.Extrusions(i)
                ' This matches the form written by Corners for circles and by NewPad for drills: a
                ' centre point followed by a rim point at angle 360. The first such CUT loop wins.
                If e.ExtrudeType = ET.CUT AndAlso e.nPoints = 2 AndAlso e.Points(1).Angle = 360 Then
                    ' The centre-to-rim distance is the radius. For example, a centre at (0, 0)
                    ' and a rim at (0.4, 0) give a diameter of 0.8.
                    Return 2 * Math.Sqrt((e.Points(1).X - e.Points(0).X) ^ 2 + (e.Points(1).Y - e.Points(0).Y) ^ 2)
                End If
            Next
            Return 0
        End Function

    End Class

    ''' <summary>One read of a file: the sections are parsed into the board, Finish completes it.</summary>
    Friend Class PADSReader
        Private Class PadDef
            ''' <summary>
            ''' Shape is the PADS pad shape code. The sizes are in mm, and Len and Off only matter
            ''' for finger shapes. The defaults (round, size 0, plated) stand for a pin with no
            ''' stack.
            ''' </summary>
            Public Shape As String = "R", Size, Ori, Len, Off, Drill As Double, Plated As Boolean = True, Bottom As Boolean
        End Class

        Private Class PinDef
            Public Name As String, X, Y As Double, Pad As PadDef
        End Class

        Private Class Decal
            Public Outline As New clsBaseGeometry, Pins As New List(Of PinDef)
        End Class

        Private Class PartType
            Public Decals() As String, Height As Double
        End Class

        Public NameFromDecal As Boolean
        Public Errs() As clsImportError
        ''' <summary>
        ''' L holds the file lines, and k is the index of the next line to read. cur is the index of
        ''' the last line taken by Tk or Raw, which is the line that error messages point at.
        ''' </summary>
        Private L() As String, k, cur As Integer
        Private sc As Double = 0.0254, fontLine, lineStyle As Boolean
        ''' <summary>
        ''' nCu is the copper layer count: 2 until MAXIMUMLAYER is read. layerNo is the LAYER block
        ''' being read, or -1 before the first one.
        ''' </summary>
        Private nCu As Integer = 2, layerNo As Integer = -1
        ''' <summary>
        ''' These maps are keyed by copper level number. They are filled by ReadLayerData and read
        ''' by Finish and LName.
        ''' </summary>
        Private ReadOnly names As New Dictionary(Of Integer, String), cuT As New Dictionary(Of Integer, Double), dielT As New Dictionary(Of Integer, Double)
        Private ReadOnly decals As New Dictionary(Of String, Decal)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly ptypes As New Dictionary(Of String, PartType)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly viaDefs As New Dictionary(Of String, Double())(StringComparer.OrdinalIgnoreCase)
        ''' <summary>
        ''' Components are keyed by decal name, a tab, then part type name. Parts sharing both reuse
        ''' one component and add instances to it.
        ''' </summary>
        Private ReadOnly comps As New Dictionary(Of String, clsComponent)(StringComparer.OrdinalIgnoreCase)
        Private lastPT As PartType
        Private b As clsBoard
        ' route state: signal name, connection (pin pair), previous corner {x, y, layer, width}, pending arc centre {x, y, dir}
        Private sig, conn As String, pv(), ctr() As Double, tr As clsTrace

        Public Function Run(file As String) As clsECADRevisions
            L = IO.File.ReadAllLines(file)
            ' k becomes the index just after the first non-blank line. With no such line,
            ' FindIndex gives -1, k becomes 0, and the empty string fails the header match.
            k = Array.FindIndex(L, Function(s) s.Trim() <> "") + 1
            ' Group 1 is the product name, group 2 the version number and group 3 the units word.
            ' For example, !PADS-X-V9.5-METRIC gives X, 9.5 and METRIC.
            Dim m = Regex.Match(If(k > 0, L(k - 1), ""), "^\s*!PADS-(.+?)-V([\d.]+)-(\w+)", RegexOptions.IgnoreCase)
            If Not m.Success Then
                clsImportError.AddError(Errs, EC.ER2_NO_DATA, ES.Critical, 0, file)
                Return Nothing
            End If
            Dim u = UnitsEnum.MILS
            Select Case UCase(m.Groups(3).Value)
                Case "METRIC", "MM" : u = UnitsEnum.METRIC
                Case "INCH", "INCHES" : u = UnitsEnum.INCHES
                Case "BASIC" : u = UnitsEnum.BASIC
            End Select
            sc = UnitScale(u)
            ' font lines came with 2005, line styles and pad corner radii with 2007 (later versions restart at 9)
            Dim v = Val(m.Groups(2).Value)
            ' Examples: V2005.0 turns font lines on but not line styles. V2007.0 and V9.5 turn
            ' both on. V5.0 turns both off.
            fontLine = v >= 2005 OrElse (v >= 6 AndAlso v < 100)
            lineStyle = v >= 2007 OrElse (v >= 6 AndAlso v < 100)
            Dim revs As New clsECADRevisions With {.SourceFormat = clsECADRevisions.eSourceFormat.PADS, .ECADFilePath = file,
                .BoardName = Path.GetFileNameWithoutExtension(file), .SourceAppName = "PADS " & m.Groups(1).Value, .SourceAppVersion = m.Groups(2).Value}
            revs.AddRevision().ECADFilePath = file
            b = revs.objECAD.NewBoard(Path.GetFileName(file))
            ' Parse must run before Finish, because Finish needs the layer data and the level
            ' numbers that Parse stores on every item.
            Parse()
            Finish(revs.objECAD)
            Return revs
        End Function

        Private Sub Parse()
            ' sec is the current section header (empty before the first one). depth counts open
            ' braces within that section.
            Dim sec = "", depth = 0
            While k < L.Length
                ' start is kept so that, after the header checks, k can be wound back and the
                ' section reader sees this same line through Tk.
                Dim s = L(k).Trim(), start = k
                k += 1
                If s = "" Then Continue While
                Dim t = Split(s), w = UCase(t(0))
                If w = "*REMARK*" Then Continue While
                If w.Length > 2 AndAlso w.StartsWith("*") AndAlso w.EndsWith("*") Then
                    If w = "*END*" Then Exit While
                    ' A new section drops any route in progress, so corners never join across
                    ' sections.
                    sec = w : depth = 0 : pv = Nothing : ctr = Nothing : tr = Nothing
                    ' The *SIGNAL* header line carries the net name used for every trace until the
                    ' next section.
                    If w = "*SIGNAL*" Then sig = If(t.Length > 1, t(1), "") : conn = ""
                    Continue While
                End If
                ' Brace lines only change depth and never reach a reader, so ReadPartType and
                ' ReadPart are told whether they are inside an attribute block.
                If w = "{" OrElse w = "}" Then depth += If(w = "{", 1, -1) : Continue While
                ' Every branch below reads this line again, either through Tk or as the first step
                ' of its reader.
                k = start
                Try
                    Select Case sec
                        Case "*PCB*"
                            Tk()
                            ' A level count below 1 is raised to 1, so Finish always builds at
                            ' least one copper layer.
                            If w = "MAXIMUMLAYER" Then nCu = Math.Max(1, CInt(t(1)))
                        Case "*TEXT*" : ReadText()
                        Case "*LINES*" : ReadLines()
                        Case "*VIA*" : ReadVia()
                        Case "*PARTDECAL*" : ReadDecal()
                        Case "*PARTTYPE*" : Tk() : ReadPartType(t, s, depth)
                        Case "*PART*"
                            Tk()
                            ' Lines inside braces in *PART* are attribute data and are skipped
                            ' without being parsed.
                            If depth = 0 Then ReadPart(t)
                        Case "*SIGNAL*" : Tk() : ReadCorner(t)
                        Case "*POUR*" : ReadPour()
                        ' Every section not named above goes here. Only LAYER blocks and their
                        ' properties change anything; other lines are consumed and ignored.
                        Case Else : Tk() : ReadLayerData(w, t, s)
                    End Select
                Catch ex As Exception
                    ' cur + 1 turns the index of the failing line into the 1-based ErrorLine. At
                    ' end of file cur may point past the last line, so the text is then left
                    ' empty.
                    clsImportError.AddError(Errs, EC.ER6_UNIDENTIFIED_GEOMETRY, ES.Warning, cur + 1, If(cur < L.Length, L(cur).Trim(), ""))
                    ' go on after the item: the next line for one-line items, else the next blank line or section
                    k = cur + 1
                    ' Items in the four named sections are one line each, so reading resumes on
                    ' the next line. Elsewhere, the rest of the broken item is skipped. sec = ""
                    ' is tested on its own because IndexOf of an empty string is 0.
                    If "*PCB* *PART* *PARTTYPE* *SIGNAL*".IndexOf(sec) < 0 OrElse sec = "" Then
                        While k < L.Length AndAlso L(k).Trim() <> "" AndAlso Not L(k).TrimStart().StartsWith("*")
                            k += 1
                        End While
                    End If
                End Try
            End While
        End Sub

        Private Shared Function Split(s As String) As String()
            ' Fields are split on runs of spaces or tabs, with empty entries dropped.
            Return s.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        End Function

        ''' <summary>The tokens of the next non-blank line.</summary>
        Private Function Tk() As String()
            While k < L.Length
                cur = k : k += 1
                If L(cur).Trim() <> "" Then Return Split(L(cur).Trim())
            End While
            ' Running out of lines in the middle of an item throws, and Parse turns that into a
            ' warning.
            Throw New EndOfStreamException()
        End Function

        ''' <summary>
        ''' Unlike Tk, the line is returned whole and may be blank. Text strings and font lines are
        ''' read this way, so an empty text still takes its line.
        ''' </summary>
        Private Function Raw() As String
            If k >= L.Length Then Throw New EndOfStreamException()
            cur = k : k += 1
            Return L(cur).Trim()
        End Function

        ''' <summary>A length in file units, in mm.</summary>
        Private Function D(s As String) As Double
            Return A(s) * sc
        End Function

        Private Shared Function A(s As String) As Double
            ' Numbers are parsed in the invariant culture, so a dot is always the decimal sign
            ' whatever the machine locale.
            Return Double.Parse(s, NumberStyles.Float, Inv)
        End Function

        ''' <summary>Text items and labels: a position line, a font line (2005 on) and the text.</summary>
        Private Sub SkipTexts(n As Integer)
            For j = 1 To n
                Tk()
                ' Each text or label takes two lines, or three when the version has font lines. A
                ' wrong count would shift every later item in the section.
                If fontLine Then Raw()
                Raw()
            Next
        End Sub

        ''' <summary>n corner lines added as a loop of g, moved by (ox, oy). A corner with a begin and a delta
        ''' angle (tenths of a degree) starts an arc that ends at the next corner; a circle is given by two
        ''' opposite points.</summary>
        Private Function Corners(g As clsBaseGeometry, n As Integer, ox As Double, oy As Double,
                                 circle As Boolean, closed As Boolean) As clsExtrusion
            Dim e = g.AddExtrusion()
            Dim ang As Double = 0
            For j = 1 To n
                Dim t = Tk()
                ' The angle stored on a point is the one carried over from the previous corner, so
                ' an arc ends on the corner after the one that defines it.
                e.AddPoint(ox + D(t(0)), oy + D(t(1)), ang)
                ' The fourth field is the delta angle in tenths of a degree. For example, 900
                ' makes a 90° arc ending at the next corner, and a corner without it gives a
                ' straight edge.
                ang = If(t.Length >= 4, A(t(3)) / 10, 0)
            Next
            If e.nPoints = 0 Then Return e
            Dim p = e.Points(0), q = e.Points(e.nPoints - 1)
            If circle AndAlso e.nPoints = 2 Then
                ' From opposite points (0, 0) and (2, 0), r is 1, and the loop is rebuilt as
                ' centre (1, 0) plus rim (2, 0) with angle 360.
                Dim r = Math.Sqrt((q.X - p.X) ^ 2 + (q.Y - p.Y) ^ 2) / 2
                e.Points = Nothing
                e.AddPoint((p.X + q.X) / 2, (p.Y + q.Y) / 2)
                e.AddPoint((p.X + q.X) / 2 + r, (p.Y + q.Y) / 2, 360)
            ElseIf closed AndAlso (Math.Abs(p.X - q.X) > 0.0000001 OrElse Math.Abs(p.Y - q.Y) > 0.0000001 OrElse ang <> 0) Then
                e.AddPoint(p.X, p.Y, ang)
            End If
            Return e
        End Function

        ''' <summary>One piece: TYPE CORNERS WIDTH [LINESTYLE] LEVEL [RESTRICTIONS|PIN] and its corners.</summary>
        Private Function Piece(g As clsBaseGeometry, ox As Double, oy As Double, ByRef kind As String,
                               ByRef level As Integer, ByRef restr As String, ByRef width As Double) As clsExtrusion
            ' j is the index of LEVEL, which moves one field to the right when a LINESTYLE column
            ' is present.
            Dim t = Tk(), j = If(lineStyle, 4, 3)
            kind = UCase(t(0))
            width = D(t(2))
            level = If(t.Length > j, CInt(t(j)), 0)
            restr = If(t.Length > j + 1, UCase(t(j + 1)), "")
            ' Circle kinds are always treated as closed. The other closed kinds are marked by a
            ' CLS suffix, CLOSED or BRDCUT.
            Dim circ = kind.EndsWith("CIR") OrElse kind = "CIRCLE" OrElse kind = "BRDCCO"
            Return Corners(g, CInt(t(1)), ox, oy, circ, circ OrElse kind.EndsWith("CLS") OrElse kind = "CLOSED" OrElse kind = "BRDCUT")
        End Function

        ' X Y ORI LEVEL HEIGHT WIDTH MIRRORED HJUST VJUST, font, text
        Private Sub ReadText()
            Dim t = Tk()
            ' The layer is kept as a level number and replaced by the layer name in Finish.
            Dim n As New clsNote With {.Xpos = D(t(0)), .Ypos = D(t(1)), .Rotation = A(t(2)), .Layer = CStr(CInt(t(3))), .TextHeight = D(t(4))}
            If fontLine Then Raw()
            n.Text = Raw()
            b.AddNote(n)
        End Sub

        ' NAME TYPE XLOC YLOC PIECES TEXT ...: board outline and cut-outs, keep-outs, copper
        Private Sub ReadLines()
            Dim t = Tk()
            Dim typ = UCase(t(1)), ox = D(t(2)), oy = D(t(3)), np = CInt(t(4))
            Dim ko As clsKeepout = Nothing
            For j = 1 To np
                Dim kind = "", lev = 0, restr = "", w = 0.0
                Dim g As New clsBaseGeometry
                Dim e = Piece(g, ox, oy, kind, lev, restr, w)
                If typ = "BOARD" AndAlso (kind = "CLOSED" OrElse kind = "CIRCLE" OrElse kind.StartsWith("BRD")) Then
                    ' The first closed board piece becomes the outline (BOSS). Later closed
                    ' pieces, and any BRD piece, become CUT cut-outs. The type is set on e before
                    ' it is copied into the board shape.
                    e.ExtrudeType = If(kind.StartsWith("BRD") OrElse b.Shape.nExtrusions > 0, ET.CUT, ET.BOSS)
                    CopyShape(g, b.Shape, 0, False)
                ElseIf typ = "KEEPOUT" AndAlso kind.StartsWith("KPT") Then
                    If ko Is Nothing Then
                        ' restriction letters by priority: placement, route, via, test point, copper
                        Dim code = {"PCK", "RRK", "VVK", "TPK", "CTK"}.FirstOrDefault(Function(x) restr.Contains(x(0)))
                        ko = b.NewKeepout(If(code Is Nothing, "RK", code.Substring(1)), t(0))
                        ' Level 0 means every layer and both sides. The keepout counts as top
                        ' unless it sits on the last copper level of a multi-layer board.
                        ko.BothSides = lev = 0
                        ko.RoutingLayersAsString = If(lev = 0, "ALL", CStr(lev))
                        ko.Instances(0).OnTop = lev <> nCu OrElse nCu = 1
                    End If
                    CopyShape(g, ko.Shape, 0, False)
                ElseIf typ = "COPPER" AndAlso kind = "COPOPN" Then
                    ' Open copper pieces become traces of the piece width. Any other COP piece
                    ' becomes a filled area.
                    CopyShape(g, b.AddTrace(New clsTrace With {.Name = t(0), .Width = w, .Layer = CStr(lev)}).Shape, 0, False)
                ElseIf typ = "COPPER" AndAlso kind.StartsWith("COP") Then
                    CopyShape(g, b.AddFilledArea(New clsFilledArea With {.Name = t(0), .Layer = CStr(lev)}).Shape, 0, False)
                End If
            Next
            ' The item's text count is the sixth header field; when that field is missing, no text
            ' lines are skipped.
            SkipTexts(If(t.Length > 5, CInt(t(5)), 0))
        End Sub

        ' NAME DRILL STACKLINES [START END], then LEVEL SIZE SHAPE lines
        Private Sub ReadVia()
            Dim t = Tk()
            Dim drill = D(t(1)), pad = 0.0
            For j = 1 To CInt(t(2))
                Dim s = Tk()
                ' The pad diameter is the first positive size on level -2. Until one is found, it
                ' is the size of the first stack line.
                If s(0) = "-2" AndAlso D(s(1)) > 0 Then pad = D(s(1)) Else If pad = 0 Then pad = D(s(1))
            Next
            ' Each entry is stored as {drill, pad, start level, end level}. Without both level
            ' fields the via spans 1 to nCu, using whatever nCu has been read so far.
            viaDefs(t(0)) = {drill, pad, If(t.Length > 4, CInt(t(3)), 1), If(t.Length > 4, CInt(t(4)), nCu)}
        End Sub

        ' NAME UNITS ORIX ORIY PIECES TERMINALS STACKS TEXT LABELS; pieces, texts, labels, T lines, PAD stacks
        Private Sub ReadDecal()
            Dim t = Tk()
            ' x1, y1, x2 and y2 track the bounding box of every piece, open or closed. They start
            ' inverted so the first point sets them.
            Dim dc As New Decal, g As New clsBaseGeometry, x1 = Double.MaxValue, y1 = x1, x2 = -x1, y2 = -x1
            For j = 1 To CInt(t(4))
                Dim kind = "", lev = 0, restr = "", w = 0.0
                Dim e = Piece(g, 0, 0, kind, lev, restr, w)
                ' Only closed and circle pieces are copied into the component outline.
                If kind = "CLOSED" OrElse kind = "CIRCLE" Then CopyShape(New clsBaseGeometry With {.Extrusions = {e}}, dc.Outline, 0, False)
                For Each p In e.Points
                    x1 = Math.Min(x1, p.X) : y1 = Math.Min(y1, p.Y) : x2 = Math.Max(x2, p.X) : y2 = Math.Max(y2, p.Y)
                Next
            Next
            ' drawn only with open lines: the box around them stands for the outline
            If dc.Outline.nExtrusions = 0 AndAlso x2 > x1 AndAlso y2 > y1 Then
                Dim e = dc.Outline.AddExtrusion()
                e.AddPoint(x1, y1) : e.AddPoint(x2, y1) : e.AddPoint(x2, y2) : e.AddPoint(x1, y2) : e.AddPoint(x1, y1)
            End If
            SkipTexts(CInt(t(7)) + CInt(t(8)))
            For j = 1 To CInt(t(5))
                Dim s = Tk()
                ' A terminal may start with a separate T token, or with T stuck to its X value;
                ' either way the fields are then X, Y, two more fields and the pin name.
                If UCase(s(0)) = "T" Then s = s.Skip(1).ToArray() Else s(0) = s(0).Substring(1)
                dc.Pins.Add(New PinDef With {.X = D(s(0)), .Y = D(s(1)), .Name = s(4)})
            Next
            Dim stacks As New Dictionary(Of Integer, PadDef)
            For j = 1 To CInt(t(6))
                Dim s = Tk()
                ' Each PAD line gives a pin number and a count of stack lines. Pin 0 is the
                ' default stack for pins that have no stack of their own.
                stacks(CInt(s(1))) = ReadStack(CInt(s(2)))
            Next
            For j = 0 To dc.Pins.Count - 1
                ' Pins are numbered from 1 in terminal order. A pin with neither its own stack nor
                ' a default gets an empty round pad.
                If Not stacks.TryGetValue(j + 1, dc.Pins(j).Pad) AndAlso Not stacks.TryGetValue(0, dc.Pins(j).Pad) Then dc.Pins(j).Pad = New PadDef
            Next
            decals(t(0)) = dc
        End Sub

        ' LEVEL SIZE SHAPE [IDIA | FINORI FINLENGTH FINOFFSET] [CORNERRADIUS] [DRILL [PLATED]]; the pad is the
        ' one on the mounting side (-2), else on the other side (0), else inner (-1)
        Private Function ReadStack(n As Integer) As PadDef
            Dim p As New PadDef, best = 0
            For j = 1 To n
                Dim t = Tk()
                ' i is the index of the drill field, which sits after any finger fields. For
                ' example, R gives 3, OF gives 6, and RF with line styles gives 7 because of the
                ' corner radius.
                Dim lev = CInt(t(0)), size = D(t(1)), shp = UCase(t(2)), i = 3, ori = 0.0, ln = size, off = 0.0
                Select Case shp
                    Case "RF", "OF"
                        ori = A(t(3)) : ln = D(t(4)) : off = D(t(5))
                        i = If(shp = "RF" AndAlso lineStyle, 7, 6)
                    Case "S" : i = If(lineStyle, 4, 3)
                    Case "A" : i = 4
                End Select
                ' The drill is the largest found on any level, and the plated flag comes from the
                ' last line that has one.
                If t.Length > i Then p.Drill = Math.Max(p.Drill, D(t(i)))
                If t.Length > i + 1 Then p.Plated = UCase(t(i + 1)) <> "N"
                Dim rank = If(lev = -2, 3, If(lev = 0, 2, 1))
                ' Levels with size 0 never set the shape, and a tie in rank keeps the earlier
                ' line.
                If size > 0 AndAlso rank > best Then
                    best = rank
                    p.Shape = shp : p.Size = size : p.Ori = ori : p.Len = ln : p.Off = off : p.Bottom = lev = 0
                End If
            Next
            Return p
        End Function

        ' NAME DECALNM ...; an attribute block { ... } may give Geometry.Height
        Private Sub ReadPartType(t() As String, s As String, depth As Integer)
            ' Only part types whose first decal (before any ':') is already known are kept, so
            ' *PARTDECAL* must come first. The ':'-separated list gives the alternate decals.
            If depth = 0 AndAlso t.Length >= 2 AndAlso decals.ContainsKey(t(1).Split(":"c)(0)) Then
                lastPT = New PartType With {.Decals = t(1).Split(":"c)}
                ptypes(t(0)) = lastPT
            ElseIf depth > 0 AndAlso lastPT IsNot Nothing Then
                ' A height line may be quoted, as in "Geometry.Height" 2.5 mm, and its unit is
                ' optional.
                Dim m = Regex.Match(s, "^""?Geometry\.Height""?\s+([-+\d.eE]+)\s*([a-z""]*)$", RegexOptions.IgnoreCase)
                If m.Success Then
                    Dim u = m.Groups(2).Value.ToLowerInvariant()
                    ' For example, 2.5 mm gives 2.5, 100 mil gives 2.54, 0.1 in gives 2.54, and a
                    ' bare number is taken in file units.
                    lastPT.Height = A(m.Groups(1).Value) * If(u = "mm", 1, If(u.StartsWith("mil") OrElse u = "th", 0.0254, If(u.StartsWith("in") OrElse u = """", 25.4, sc)))
                End If
            End If
        End Sub

        ' REFNM PTYPENM[@DECAL] X Y ORI GLUE MIRROR ALT CLSTID CLSTATTR BROTHERID LABELS
        Private Sub ReadPart(t() As String)
            ' ln keeps the part line's index, because SkipTexts moves cur before the missing-decal
            ' warning is raised.
            Dim ref = t(0), pt = t(1), dn = "", at = pt.IndexOf("@"c), ln = cur
            If at >= 0 Then dn = pt.Substring(at + 1) : pt = pt.Substring(0, at)
            Dim x = D(t(2)), y = D(t(3)), ori = A(t(4)), bottom = t.Length > 6 AndAlso UCase(t(6)) = "M"
            Dim ptd As PartType = Nothing, dc As Decal = Nothing
            ' TryGetValue fills ptd even when an explicit @DECAL is given, so the part-type height
            ' still applies. An alternate index that is out of range falls back to the first
            ' decal.
            If ptypes.TryGetValue(pt, ptd) AndAlso dn = "" Then
                Dim alt = If(t.Length > 7, CInt(t(7)), 0)
                dn = ptd.Decals(If(alt > 0 AndAlso alt < ptd.Decals.Length, alt, 0))
            End If
            ' Label lines are skipped before the decal check, so a part that is not found still
            ' leaves the reader on the next part.
            SkipTexts(If(t.Length > 11, CInt(t(11)), 0))
            If Not decals.TryGetValue(dn, dc) Then
                clsImportError.AddError(Errs, EC.ER13_COMPONENT_IDENTIFIED_BUT_ECAD_NOT, ES.Warning, ln + 1, ref)
                Return
            End If
            Dim c As clsComponent = Nothing
            If Not comps.TryGetValue(dn & vbTab & pt, c) Then
                ' The decal and part-type names go into the name and part number, or the other way
                ' round, as NameFromDecal chooses.
                c = b.NewComponent(If(NameFromDecal, dn, pt), If(NameFromDecal, pt, dn),
                    If(dc.Pins.Count = 0, clsBaseComponent.ComponentType.COMP_PCB_PART, clsBaseComponent.ComponentType.COMP_CMOS_CHIP))
                c.Height = If(ptd Is Nothing, 0, ptd.Height)
                CopyShape(dc.Outline, c.Shape, 0, False, c.Height)
                ' Pins are built once per component in decal coordinates, and Finish places them
                ' for every instance.
                c.Pins = dc.Pins.Select(AddressOf NewPad).ToArray()
                comps(dn & vbTab & pt) = c
            End If
            Dim i = c.NewInstance(ref)
            ' ORI is taken in degrees as it stands, and MIRROR = M puts the instance on the bottom
            ' side.
            i.Xpos = x : i.Ypos = y : i.Rotation = ori : i.OnTop = Not bottom : i.PartNumber = c.PartNumber
        End Sub

        ''' <summary>A pin of a decal as a pad at its terminal, its outline in the decal's coordinates; Layer is the
        ''' copper level until Finish.</summary>
        Private Function NewPad(pd As PinDef) As clsPad
            Dim d = pd.Pad
            ' Finger shapes (RF, OF) use their finger length; every other shape has Length equal
            ' to Size. The layer is level 1, or nCu for a pad taken from level 0.
            Dim p As New clsPad With {.Name = pd.Name, .Xpos = pd.X, .Ypos = pd.Y, .PadType = d.Shape, .Width = d.Size,
                .Length = If(d.Shape.EndsWith("F"), d.Len, d.Size), .Rotation = d.Ori, .Layer = If(d.Bottom, CStr(nCu), "1")}
            Dim h = d.Size / 2, g As New clsBaseGeometry
            If d.Shape = "S" OrElse d.Shape = "RF" Then
                Dim e = g.AddExtrusion(), l = p.Length / 2
                ' Square and rectangular-finger pads are drawn as a Length by Size box centred at
                ' Off on the X axis.
                e.AddPoint(d.Off - l, -h) : e.AddPoint(d.Off + l, -h) : e.AddPoint(d.Off + l, h) : e.AddPoint(d.Off - l, h) : e.AddPoint(d.Off - l, -h)
            ElseIf d.Shape = "OF" AndAlso d.Len > d.Size Then
                Dim e = g.AddExtrusion(), l = d.Len / 2 - h
                ' An oval finger is drawn as straight sides plus 180° end arcs. For example, Size
                ' 1 and Len 3 give h = 0.5, l = 1, and a total length of 3.
                e.AddPoint(d.Off - l, -h) : e.AddPoint(d.Off + l, -h) : e.AddPoint(d.Off + l, h, 180) : e.AddPoint(d.Off - l, h) : e.AddPoint(d.Off - l, -h, 180)
            ElseIf h > 0 Then
                ' Round, short oval and any other shape become a circle of radius Size / 2 at the
                ' offset.
                g.AddCircle(d.Off, 0, h)
            End If
            ' The shape is rotated by the pad orientation about the terminal origin, then moved to
            ' the terminal position.
            CopyShape(g, p.Shape, d.Ori, False, , pd.X, pd.Y)
            ' The drill circle uses the centre-and-rim form that PadDrill reads back in Finish.
            If d.Drill > 0 Then p.Shape.AddCircle(pd.X, pd.Y, d.Drill / 2, ET.CUT)
            If d.Drill > 0 AndAlso Not d.Plated Then p.AddProperty("PLATED", "N")
            If d.Off <> 0 Then p.AddProperty("OFFSET", d.Off.ToString("R", Inv))
            Return p
        End Function

        ' a connection line REF.PIN REF.PIN starts a route; a corner X Y LAYER WIDTH FLAGS [VIA | CW | CCW] ends
        ' the segment from the previous corner, which lies on that corner's layer with its width
        Private Sub ReadCorner(t() As String)
            Dim dummy As Double
            ' A line whose first field is not a number is a pin-pair connection. It starts a new
            ' route with no previous corner.
            If Not Double.TryParse(t(0), NumberStyles.Float, Inv, dummy) Then
                conn = String.Join(" ", t) : pv = Nothing : ctr = Nothing : tr = Nothing
                Return
            End If
            Dim x = D(t(0)), y = D(t(1)), lay = CInt(t(2)), w = D(t(3))
            Dim extra = t.Skip(5).Select(Function(s) UCase(s)).ToList()
            ' A CW or CCW corner is only the centre of the next arc, with the direction stored as
            ' +1 (CCW) or -1 (CW). The previous corner stays the arc's start.
            If extra.Contains("CW") OrElse extra.Contains("CCW") Then ctr = {x, y, If(extra.Contains("CCW"), 1, -1)} : Return
            If pv IsNot Nothing Then
                Dim ang = 0.0
                If ctr IsNot Nothing Then
                    ' ang is the sweep from the previous corner to this one around the centre, in
                    ' degrees.
                    ang = (Math.Atan2(y - ctr(1), x - ctr(0)) - Math.Atan2(pv(1) - ctr(1), pv(0) - ctr(0))) * 180 / Math.PI
                    ' These loops bring the sweep into the range (0, 360] with the sign of the
                    ' direction. For example, centre (0, 0), from (1, 0) to (0, 1) gives 90 for
                    ' CCW and -270 for CW.
                    While ang * ctr(2) <= 0.000001 : ang += 360 * ctr(2) : End While
                    While Math.Abs(ang) > 360 : ang -= 360 * ctr(2) : End While
                    ctr = Nothing
                End If
                Dim pl = CInt(pv(2))
                If pl >= 1 AndAlso pl <= nCu Then
                    ' A new trace starts when there is none or when the layer or width changes.
                    ' Otherwise the corner extends the trace's single polyline.
                    If tr Is Nothing OrElse tr.Layer <> CStr(pl) OrElse Math.Abs(tr.Width - pv(3)) > 0.0000001 Then
                        tr = b.AddTrace(New clsTrace With {.Name = sig, .Width = pv(3), .Layer = CStr(pl)})
                        tr.AddProperty("PINS", conn)
                        tr.Shape.AddExtrusion().AddPoint(pv(0), pv(1))
                    End If
                    tr.Shape.Extrusions(0).AddPoint(x, y, ang)
                Else
                    tr = Nothing
                End If
            End If
            For Each v In t.Skip(5)
                Dim vd As Double() = Nothing
                ' Any field after FLAGS that names a known via places that via at this corner.
                If viaDefs.TryGetValue(v, vd) Then
                    b.AddVia(New clsVia(x, y, vd(0), vd(1)) With {.Name = v, .StartLayer = CStr(vd(2)), .EndLayer = CStr(vd(3))})
                End If
            Next
            ' The corner is kept even when its segment was dropped, so the next segment still
            ' starts here.
            pv = {x, y, lay, w}
        End Sub

        ' NAME TYPE XLOC YLOC PIECES FLAGS [OWNER SIGNAL]; pieces PIECETYPE CORNERS ARCS WIDTH LEVEL.
        ' Only the drawn outline (POUROUT) is kept; the computed fill (HATOUT, VOIDOUT) is skipped.
        Private Sub ReadPour()
            Dim t = Tk()
            Dim ox = D(t(2)), oy = D(t(3)), fa As clsFilledArea = Nothing
            ' Items other than POUROUT are still read into throwaway geometry, which uses up their
            ' lines. The name is the eighth field when it is present.
            If UCase(t(1)) = "POUROUT" Then fa = b.AddFilledArea(New clsFilledArea With {.Name = If(t.Length > 7, t(7), "")})
            For j = 1 To CInt(t(4))
                Dim p = Tk(), kind = UCase(p(0))
                Dim e = Corners(If(fa Is Nothing, New clsBaseGeometry, fa.Shape), CInt(p(1)), ox, oy, kind.StartsWith("CIR"), True)
                ' Pieces whose kind starts with CUT become holes in the pour. All other pieces are
                ' BOSS.
                e.ExtrudeType = If(kind.StartsWith("CUT") OrElse kind = "CIRCUT", ET.CUT, ET.BOSS)
                ' The area takes the level of its last piece.
                If fa IsNot Nothing Then fa.Layer = CStr(CInt(p(4)))
            Next
        End Sub

        ' LAYER n { LAYER_NAME .. LAYER_THICKNESS (dielectric below) COPPER_THICKNESS .. }
        Private Sub ReadLayerData(w As String, t() As String, s As String)
            Dim n As Integer
            ' Only a bare LAYER n line switches the current layer. Property lines before the first
            ' one are ignored.
            If w = "LAYER" AndAlso t.Length = 2 AndAlso Integer.TryParse(t(1), n) Then
                layerNo = n
            ElseIf layerNo >= 0 AndAlso t.Length > 1 Then
                ' The text after the 10-character keyword LAYER_NAME is kept whole, so names with
                ' spaces survive.
                If w = "LAYER_NAME" Then names(layerNo) = s.Substring(10).Trim()
                If w = "LAYER_THICKNESS" Then dielT(layerNo) = D(t(1))
                If w = "COPPER_THICKNESS" Then cuT(layerNo) = D(t(1))
            End If
        End Sub

        ''' <summary>Layer stack and board thickness, layer names in place of level numbers, and the pads
        ''' and pin holes of every placed part.</summary>
        Private Sub Finish(ecad As clsUDTDEF)
            ' The default dielectric is whatever is left of 1.6 mm after 0.035 mm per copper
            ' layer, split across the gaps. For example, 2 layers give 1.53 mm, and 4 layers give
            ' about 0.487 mm each.
            Dim defDiel = (1.6 - nCu * 0.035) / Math.Max(nCu - 1, 1), v As Double
            For i = 1 To nCu
                If Not names.ContainsKey(i) Then names(i) = If(i = 1, "Top", If(i = nCu, "Bottom", "Inner " & i))
                ecad.AddLayer(names(i), If(i = 1, clsLayer.layerType.cwTopLayer, If(i = nCu, clsLayer.layerType.cwBottomLayer, clsLayer.layerType.cwInnerLayer)),
                              If(cuT.TryGetValue(i, v), v, 0.035))
                ' A dielectric follows each copper layer except the last; a single-layer board
                ' still gets one under its copper.
                If i < nCu OrElse nCu = 1 Then ecad.AddLayer("Dielectric " & i, clsLayer.layerType.cwDielectric, If(dielT.TryGetValue(i, v) AndAlso v > 0, v, defDiel))
            Next
            b.Height = ecad.LayerZmax(0)
            ' Every board loop, outline and cut-outs alike, is set to the full board thickness.
            For Each e In If(b.Shape.Extrusions, {}) : e.Depth = b.Height : Next
            If b.Shape.nExtrusions = 0 Then clsImportError.AddError(Errs, EC.ER8_NO_BOARD_MODEL, ES.Warning, 0, "")
            For Each it In If(b.Traces, {}) : it.Layer = LName(it.Layer) : Next
            For Each it In If(b.FilledAreas, {}) : it.Layer = LName(it.Layer) : Next
            For Each it In If(b.Notes, {}) : it.Layer = LName(it.Layer) : Next
            For Each it In If(b.Vias, {}) : it.StartLayer = LName(it.StartLayer) : it.EndLayer = LName(it.EndLayer) : Next
            For Each code In clsBoard.KeepoutCodes
                ' Keepouts on all layers keep "ALL", since LName returns non-numeric text
                ' unchanged.
                For Each it In If(b.KeepoutList(code), {}) : it.RoutingLayersAsString = LName(it.RoutingLayersAsString) : Next
            Next
            For Each c In If(b.Components, {})
                For Each pin In If(c.Pins, {}) : pin.Layer = LName(pin.Layer) : Next
                For Each inst In c.Instances
                    For Each pin In If(c.Pins, {})
                        Dim p As New clsPad With {.Name = inst.RefDes & "." & pin.Name, .PadType = pin.PadType, .Width = pin.Width, .Length = pin.Length,
                            .Rotation = (If(inst.OnTop, pin.Rotation, 180 - pin.Rotation) + inst.Rotation) Mod 360, .Layer = pin.Layer}
                        ' On bottom parts the first and last copper layers swap, and inner layers
                        ' stay the same.
                        If Not inst.OnTop Then p.Layer = If(pin.Layer = names(1), names(nCu), If(pin.Layer = names(nCu), names(1), pin.Layer))
                        clsTransform.ToBoardXY(inst, pin.Xpos, pin.Ypos, p.Xpos, p.Ypos)
                        ' The pin shape is rotated by the instance, mirrored on the bottom side,
                        ' and moved by the instance position less the pad's board position.
                        CopyShape(pin.Shape, p.Shape, inst.Rotation, Not inst.OnTop, , inst.Xpos - p.Xpos, inst.Ypos - p.Ypos)
                        b.AddPad(p)
                        Dim drill = PadDrill(pin)
                        ' Every drilled pin gets a PIN hole at the pad centre, plated unless its
                        ' pad was marked PLATED = N.
                        If drill > 0 Then b.AddHole(New clsHole(p.Xpos, p.Ypos, drill, pin.GetProperty("PLATED") <> "N") With {.HoleType = "PIN", .Name = p.Name})
                    Next
                Next
            Next
        End Sub

        Private Function LName(s As String) As String
            Dim n As Integer, r As String = Nothing
            ' Text that is not a number is returned as is, and a level with no name gives Layer_n.
            If Not Integer.TryParse(s, n) Then Return s
            Return If(names.TryGetValue(n, r), r, "Layer_" & n)
        End Function
    End Class
End Namespace
