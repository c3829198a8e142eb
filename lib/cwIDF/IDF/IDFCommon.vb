Imports System.Globalization
Imports System.IO
Imports cwUDTDEF
Imports ER = cwUDTDEF.clsImportError.enumCodes
Imports SEV = cwUDTDEF.clsImportError.enumSeverity

' What the IDF 2.0/3.0 and IDF 4.0 readers and writers share: tokens, numbers, loops, the error list,
' the result set, library parts and the keep-out tables.
Namespace cwIDFCommon

    Friend Structure Tok
        Public Text As String
        Public Quoted As Boolean
        Public Line As Integer  ' 1-based line of the file

        Public Function Is_(ByVal word As String) As Boolean
            Return Not Quoted AndAlso String.Equals(Text, word, StringComparison.OrdinalIgnoreCase)
        End Function
    End Structure

    Friend Class LibPart
        Public Mech As Boolean
        Public Height As Double
        Public Shape As New clsBaseGeometry
        Public Props As New List(Of clsProperty)
    End Class

    Friend Module IDFText
        Friend ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
        Friend Const Source As String = "CircuitWorks"
        ' Component property that keeps an instance's IDF placement status when it is not PLACED.
        Friend Const StatusProp As String = "PLACEMENT_STATUS:"

        ' Keep-out lists written to IDF 2.0/3.0, in the section order of the specification.
        Friend ReadOnly IDF3Codes() As String = {"OO", "RI", "CI", "RK", "VK", "CK", "CG"}
        Friend ReadOnly IDF3Sections() As String = {"OTHER_OUTLINE", "ROUTE_OUTLINE", "PLACE_OUTLINE", "ROUTE_KEEPOUT", "VIA_KEEPOUT", "PLACE_KEEPOUT", "PLACE_REGION"}
        ' IDF 4.0 entity of each keep-out list, in the order of clsBoard.KeepoutCodes.
        Friend ReadOnly IDF4Keepouts() As String = {"Placement_Keepout", "Route_Keepout", "Via_Keepout", "Trace_Keepout", "Testpoint_Keepout",
            "Silkscreen_Keepout", "Hole_Keepout", "Soldermask_Keepout", "Placement_Keepin", "Route_Keepin", "Placement_Group_Area", "Other_Outline"}

        ''' <summary>Tokens of each non-empty line: blanks separate, "..." is one token, each character of
        ''' punct is a token of its own, # at the start of a token comments out the rest of the line.</summary>
        Friend Function Tokenize(ByVal lines() As String, ByVal punct As String) As List(Of List(Of Tok))
            Dim res As New List(Of List(Of Tok))
            For n = 0 To lines.Length - 1
                Dim s = lines(n), toks As New List(Of Tok), i = 0
                While i < s.Length
                    Dim c = s(i)
                    If Char.IsWhiteSpace(c) Then
                        i += 1
                    ElseIf c = "#"c Then
                        Exit While
                    ElseIf c = """"c Then
                        Dim j = s.IndexOf(""""c, i + 1)
                        If j < 0 Then j = s.Length
                        toks.Add(New Tok With {.Text = s.Substring(i + 1, j - i - 1), .Quoted = True, .Line = n + 1})
                        i = j + 1
                    Else
                        Dim j = i + 1
                        If punct.IndexOf(c) < 0 Then
                            While j < s.Length AndAlso Not Char.IsWhiteSpace(s(j)) AndAlso s(j) <> """"c AndAlso punct.IndexOf(s(j)) < 0
                                j += 1
                            End While
                        End If
                        toks.Add(New Tok With {.Text = s.Substring(i, j - i), .Line = n + 1})
                        i = j
                    End If
                End While
                If toks.Count > 0 Then res.Add(toks)
            Next
            Return res
        End Function

        ''' <summary>The lines of a file, or Nothing with an error entry of this code and severity.</summary>
        Friend Function ReadLines(ByVal file As String, ByVal e As ErrSink, ByVal code As ER, ByVal severity As SEV) As String()
            Try
                Return IO.File.ReadAllLines(file)
            Catch ex As Exception
                e.Add(code, severity, 0, file & ": " & ex.Message)
                Return Nothing
            End Try
        End Function

        Friend Function Num(ByVal s As String, ByRef v As Double) As Boolean
            Return Double.TryParse(s, NumberStyles.Float, Inv, v)
        End Function

        Friend Function Fmt(ByVal v As Double) As String
            Dim s = Math.Round(v, 6).ToString("0.######", Inv)
            Return If(s = "-0", "0", s)
        End Function

        ''' <summary>A name as an IDF 2.0/3.0 field: quoted when empty or holding blanks (inner quotes become ').</summary>
        Friend Function Q(ByVal s As String) As String
            s = If(s, "").Replace("""", "'")
            Return If(s = "" OrElse s.StartsWith(".") OrElse s.IndexOfAny({" "c, ChrW(9), "#"c}) >= 0, """" & s & """", s)
        End Function

        ''' <summary>Millimetres per file unit; 0 for units not known.</summary>
        Friend Function UnitScale(ByVal units As String) As Double
            Select Case UCase(units)
                Case "MM" : Return 1
                Case "THOU", "MIL", "MILS" : Return 0.0254
            End Select
            Return 0
        End Function

        Friend Function Key(ByVal name As String, ByVal pn As String) As String
            Return name & ChrW(9) & pn
        End Function

        ''' <summary>The result set with one revision and one board (with its instance at 0,0, top).</summary>
        Friend Function NewSet(ByVal fmt As clsECADRevisions.eSourceFormat, ByVal name As String, ByVal boardFile As String,
                               ByVal libFile As String, ByRef b As clsBoard) As clsECADRevisions
            If name = "" Then name = Path.GetFileNameWithoutExtension(boardFile)
            Dim revs As New clsECADRevisions With {.SourceFormat = fmt, .BoardName = name, .ECADFilePath = boardFile}
            Dim rev = revs.AddRevision()
            rev.ECADFilePath = boardFile
            rev.ECADLibraryFilePath = libFile
            b = revs.objECAD.NewBoard(name)
            b.NewInstance()
            Return revs
        End Function

        ''' <summary>An instance of package pkg / part number pn; the component is made from its library
        ''' part on first use (without one it has no geometry, and missing = True reports ER7).</summary>
        Friend Function Place(ByVal b As clsBoard, ByVal parts As Dictionary(Of String, LibPart), ByVal pkg As String, ByVal pn As String,
                              ByVal refDes As String, ByVal line As Integer, ByVal e As ErrSink, ByVal missing As Boolean) As clsInstance
            Dim c = b.FindComponent(pkg, pn)
            If c Is Nothing Then
                Dim lp As LibPart = Nothing
                parts.TryGetValue(Key(pkg, pn), lp)
                c = b.NewComponent(pkg, pn, If(lp IsNot Nothing AndAlso lp.Mech, clsBaseComponent.ComponentType.COMP_PCB_PART, clsBaseComponent.ComponentType.COMP_CMOS_CHIP))
                If lp IsNot Nothing Then
                    c.Height = lp.Height
                    c.Shape = lp.Shape
                    If lp.Props.Count > 0 Then c.Properties = lp.Props.ToArray()
                ElseIf missing Then
                    e.Add(ER.ER7_NO_MODELS, SEV.Warning, line, "no library part for " & pkg & " " & pn)
                End If
            End If
            Dim i = c.NewInstance(refDes)
            i.PartNumber = pn
            Return i
        End Function

        Friend Sub SetStatus(ByVal i As clsInstance, ByVal status As String)
            If status <> "" AndAlso Not status.Equals("PLACED", StringComparison.OrdinalIgnoreCase) Then i.parentComponent.AddProperty(StatusProp & i.RefDes, UCase(status))
        End Sub

        Friend Function GetStatus(ByVal c As clsBaseComponent, ByVal i As clsInstance) As String
            Return If(c.GetProperty(StatusProp & i.RefDes), "PLACED")
        End Function

        ''' <summary>The properties a writer writes: all but the placement statuses.</summary>
        Friend Function FileProps(ByVal c As clsBaseComponent) As IEnumerable(Of clsProperty)
            Return If(c.Properties, New clsProperty() {}).Where(Function(p) Not p.Name.StartsWith(StatusProp))
        End Function

        ''' <summary>A keep-out of list code with its instance; side TOP, BOTTOM, BOTH or ALL (INNER counts as top).</summary>
        Friend Function NewKeep(ByVal code As String, ByVal name As String, ByVal side As String, ByVal h As Double, ByVal layers As String) As clsKeepout
            Dim k As New clsKeepout With {.TypeCode = code, .Name = name, .Height = h, .RoutingLayersAsString = layers}
            k.NewInstance().OnTop = UCase(side) <> "BOTTOM"
            k.BothSides = UCase(side) = "BOTH" OrElse UCase(side) = "ALL"
            Return k
        End Function

        Friend Function SideOf(ByVal k As clsKeepout) As String
            If k.BothSides Then Return "BOTH"
            Return If(k.nInstances = 0 OrElse k.Instances(0).OnTop, "TOP", "BOTTOM")
        End Function

        Friend Function LayersOf(ByVal k As clsKeepout) As String
            Return If(k.RoutingLayersAsString <> "", k.RoutingLayersAsString, If(k.BothSides, "ALL", SideOf(k)))
        End Function

        ''' <summary>Whether a writer writes this item: the callers build and compare without filtered-out items.</summary>
        Friend Function Shown(ByVal it As clsBaseComponent) As Boolean
            Return Not it.IsFilteredOut AndAlso Not it.Shape.IsFilteredOut AndAlso
                (it.nInstances = 0 OrElse TypeOf it Is clsComponent OrElse Not it.Instances(0).IsFilteredOut)
        End Function

        Friend Function ShownItems(Of T As clsBaseComponent)(ByVal a() As T) As IEnumerable(Of T)
            Return If(a, New T() {}).Where(Function(x) Shown(x))
        End Function

        Friend Function ShownInstances(ByVal c As clsBaseComponent) As IEnumerable(Of clsInstance)
            Return If(c.Instances, New clsInstance() {}).Where(Function(x) Not x.IsFilteredOut)
        End Function

        ''' <summary>The name a writer gives the board: its own (the tree shows it, the board panel edits it), else the file's.</summary>
        Friend Function BoardNameOf(ByVal revs As clsECADRevisions) As String
            Dim b = revs.objECAD.Boards(0)
            Return If(b.Name <> "", b.Name, revs.BoardName)
        End Function

        ''' <summary>The date field of the IDF headers.</summary>
        Friend Function FileDate() As String
            Return Date.Now.ToString("yyyy\/MM\/dd\.HH\:mm\:ss", Inv)
        End Function

        ''' <summary>The points of loop e as "x y angle", each after prefix, joined by sep; closed loops
        ''' get their first point again at the end when it is missing.</summary>
        Friend Function PointsText(ByVal e As clsExtrusion, ByVal prefix As String, ByVal sep As String, ByVal closed As Boolean) As String
            Dim pts As New List(Of clsPoint)(If(e.Points, New clsPoint() {}))
            If closed AndAlso pts.Count > 1 AndAlso Not LoopBuilder.IsClosed(e) Then pts.Add(New clsPoint(pts(0).X, pts(0).Y))
            Return String.Join(sep, pts.Select(Function(p) prefix & Fmt(p.X) & " " & Fmt(p.Y) & " " & Fmt(p.Angle)))
        End Function
    End Module

    ''' <summary>Collects the read points into loops: a new loop starts when the label changes or the
    ''' current loop is closed; the first loop is the boss, the others are cuts.</summary>
    Friend Class LoopBuilder
        Private ReadOnly g As clsBaseGeometry, depth As Double
        Private cur As clsExtrusion, label As String

        Sub New(ByVal g As clsBaseGeometry, ByVal depth As Double)
            Me.g = g : Me.depth = depth
        End Sub

        Sub Add(ByVal lbl As String, ByVal x As Double, ByVal y As Double, ByVal a As Double)
            If cur Is Nothing OrElse lbl <> label OrElse IsClosed(cur) Then
                cur = g.AddExtrusion(If(g.nExtrusions = 0, clsExtrusion.enmExtrudeType.BOSS, clsExtrusion.enmExtrudeType.CUT), depth)
                label = lbl
            End If
            cur.AddPoint(x, y, a)
        End Sub

        Shared Function IsClosed(ByVal e As clsExtrusion) As Boolean
            Dim n = e.nPoints
            If n < 2 Then Return False
            Dim p = e.Points(n - 1), f = e.Points(0)
            Return Math.Abs(p.Angle) >= 359.9999 OrElse (n > 2 AndAlso Math.Abs(p.X - f.X) < 0.000001 AndAlso Math.Abs(p.Y - f.Y) < 0.000001)
        End Function
    End Class

    ''' <summary>The problems of one read, as the load-error dialog reads them (ErrorLine 1-based).</summary>
    Friend Class ErrSink
        Public Errs() As clsImportError
        Public Critical As Boolean
        Public File As String = ""

        Sub Add(ByVal code As ER, ByVal severity As SEV, ByVal line As Integer, ByVal text As String)
            clsImportError.AddError(Errs, code, severity, line, text)
            If severity = SEV.Critical Then Critical = True
        End Sub

        ''' <summary>A record that cannot be used (skipped).</summary>
        Sub Bad(ByVal line As Integer, ByVal what As String)
            Add(ER.ER6_UNIDENTIFIED_GEOMETRY, SEV.Warning, line, Path.GetFileName(File) & ": " & what)
        End Sub

        ''' <summary>Hands the entries to the caller; a critical one makes the result Nothing.</summary>
        Function Finish(ByVal revs As clsECADRevisions, ByRef found As Boolean, ByRef entries() As clsImportError) As clsECADRevisions
            entries = Errs
            found = Errs IsNot Nothing
            Return If(Critical, Nothing, revs)
        End Function
    End Class
End Namespace
