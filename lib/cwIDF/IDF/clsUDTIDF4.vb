Imports System.Text
Imports cwUDTDEF
Imports cwIDFCommon

Namespace cwUDTIDF4

    ''' <summary>Writes the current data as one IDF 4.0 file (in MM) in the record form clsIDF4UDT reads:
    ''' header, board part, layers, parts, instances, holes, vias, keep-outs/keep-ins, traces, filled
    ''' areas and notes. Filtered-out items are left out.</summary>
    Public Class clsUDTIDF4
        ''' <summary>
        ''' The whole file text is built in memory and written once. Any exception returns False.
        ''' </summary>
        Public Function UDTtoIDF4file(ByVal objRevisions As clsECADRevisions, ByVal BoardFile As String) As Boolean
            Try
                ' Each record ends with ";" and a newline. Only the "# IDF 4.0" first line ends
                ' with a plain newline.
                Dim b = objRevisions.objECAD.Boards(0), nl = ";" & Environment.NewLine
                Dim w As New StringBuilder("# IDF 4.0" & Environment.NewLine)
                w.Append("IDF_Header (Version ""4.0"", Source " & S(Source) & ", File_Version ""1"", Date " &
                         S(FileDate()) & ", Units MM)" & nl)
                ' Board name, thickness, then outline and cut-outs from Geo make up the board part
                ' record.
                w.Append("Board_Part (Name " & S(BoardNameOf(objRevisions)) & ", Thickness " & Fmt(b.Height) & Geo(b.Shape, True) & ")" & nl)
                ' When the data has no layer array, no Layer records are written.
                For Each l In If(objRevisions.objECAD.Layers, New clsLayer() {})
                    ' The layer type is written as its enum member name.
                    w.Append("Layer (Name " & S(l.name) & ", Type " & l.type.ToString() & ", Thickness " & Fmt(l.height) & ")" & nl)
                Next
                ' The shown components are taken once and reused for part records and instance
                ' records.
                Dim comps = ShownItems(b.Components).ToList()
                ' Every shown component gets a part record, whether or not its shape has points.
                ' Properties are nested as Property entries.
                For Each c In comps
                    w.Append(If(c.Type = clsBaseComponent.ComponentType.COMP_PCB_PART, "Mechanical_Part", "Electrical_Part") & " (Name " & S(c.Name) &
                             ", Part_Number " & S(c.PartNumber) & ", Height " & Fmt(c.Height) & Geo(c.Shape, True) &
                             String.Concat(FileProps(c).Select(Function(p) ", Property (Name " & S(p.Name) & ", Value " & S(p.Value) & ")")) & ")" & nl)
                Next
                ' Instances follow all part records, so each instance names a part written earlier
                ' in the file.
                For Each c In comps
                    For Each i In ShownInstances(c)
                        w.Append("Component_Instance (Refdes " & S(i.RefDes) & ", Part " & S(c.Name) & ", Part_Number " & S(c.PartNumber) &
                                 XY(i.Xpos, i.Ypos) & ", Z " & Fmt(i.Zpos) & ", Rotation " & Fmt(i.Rotation) & ", Side " & If(i.OnTop, "TOP", "BOTTOM") &
                                 ", Height " & Fmt(i.InstanceHeight) & ", Status " & GetStatus(c, i) & ")" & nl)
                    Next
                Next
                For Each h In ShownItems(b.PlatedHoles).Concat(ShownItems(b.NonPlatedHoles))
                    ' XY begins with ", ", so Substring(2) drops it when X and Y are the first
                    ' fields; for example, "X 1, Y 2".
                    w.Append("Hole (" & XY(h.Xpos, h.Ypos).Substring(2) & ", Diameter " & Fmt(h.Diameter) & ", Plating " & If(h.Plated, "PTH", "NPTH") &
                             ", Type " & S(h.HoleType) & ", Refdes " & S(h.Name) & ")" & nl)
                Next
                For Each v In ShownItems(b.Vias)
                    w.Append("Via (" & XY(v.Xpos, v.Ypos).Substring(2) & ", Diameter " & Fmt(v.Diameter) & ", Pad_Diameter " & Fmt(v.PadDiameter) &
                             ", Start_Layer " & S(v.StartLayer) & ", End_Layer " & S(v.EndLayer) & ")" & nl)
                Next
                ' IDF4Keepouts is indexed in step with clsBoard.KeepoutCodes, so entry i names the
                ' record for code i.
                For i = 0 To clsBoard.KeepoutCodes.Length - 1
                    For Each k In ShownItems(b.KeepoutList(clsBoard.KeepoutCodes(i)))
                        w.Append(IDF4Keepouts(i) & " (Name " & S(k.Name) & ", Side " & SideOf(k) & ", Layers " & S(k.RoutingLayersAsString) &
                                 ", Height " & Fmt(k.Height) & Geo(k.Shape, True) & ")" & nl)
                    Next
                Next
                For Each t In ShownItems(b.Traces)
                    ' Traces are written as open paths (Geo with closed False), so every extrusion
                    ' becomes a Path.
                    w.Append("Trace (Layer " & S(t.Layer) & ", Width " & Fmt(t.Width) & Geo(t.Shape, False) & ")" & nl)
                Next
                For Each f In ShownItems(b.FilledAreas)
                    w.Append("Filled_Area (Layer " & S(f.Layer) & Geo(f.Shape, True) & ")" & nl)
                Next
                For Each n In ShownItems(b.Notes)
                    w.Append("Note (Text " & S(n.Text) & XY(n.Xpos, n.Ypos) & ", Height " & Fmt(n.TextHeight) & ", Length " & Fmt(n.TextLength) &
                             ", Rotation " & Fmt(n.Rotation) & ", Layer " & S(n.Layer) & ")" & nl)
                Next
                ' The file is written only after the whole text is built.
                IO.File.WriteAllText(BoardFile, w.ToString())
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Nothing becomes "" and embedded double quotes become single quotes; for example, A"B is
        ''' written as "A'B".
        ''' </summary>
        Private Shared Function S(ByVal t As String) As String
            Return """" & If(t, "").Replace("""", "'") & """"
        End Function

        ''' <summary>
        ''' The leading ", " lets the pair be appended after earlier fields of a record.
        ''' </summary>
        Private Shared Function XY(ByVal x As Double, ByVal y As Double) As String
            Return ", X " & Fmt(x) & ", Y " & Fmt(y)
        End Function

        ''' <summary>", Outline (x y a, ...), Cutout (...)" (traces: ", Path (...)").</summary>
        Private Shared Function Geo(ByVal g As clsBaseGeometry, ByVal closed As Boolean) As String
            Dim r As New StringBuilder
            ' Extrusions with fewer than two points are skipped. For closed shapes, index 0 is
            ' labelled Outline and every other index Cutout, and points are separated by ", ".
            For i = 0 To g.nExtrusions - 1
                If g.Extrusions(i).nPoints > 1 Then
                    r.Append(If(Not closed, ", Path (", If(i = 0, ", Outline (", ", Cutout (")) & PointsText(g.Extrusions(i), "", ", ", closed) & ")")
                End If
            Next
            Return r.ToString()
        End Function
    End Class
End Namespace
