Imports System.IO
Imports System.Text
Imports cwUDTDEF
Imports cwIDFCommon

Namespace cwUDTIDF

    ''' <summary>Writes board 0 of the current data as an IDF 2.0 or 3.0 board file and library file (in MM).
    ''' Filtered-out items are left out; traces, pads, filled areas, layers and the keep-out kinds IDF
    ''' 2.0/3.0 has no section for are not written (the save path warns about traces). IDF 2.0 gets
    ''' no owner fields, no Z offset and no notes.</summary>
    Public Class clsUDTIDF
        Public Function UDTtoIDFfile(ByVal objRevisions As clsECADRevisions, ByVal IDFVersion As Integer,
                                     ByVal BoardFile As String, ByVal LibraryFile As String) As Boolean
            Try
                ' An empty library path returns False before anything is built, so neither file is
                ' written.
                If LibraryFile = "" Then Return False
                ' Any version of 3 or higher writes as 3.0; for example, IDFVersion 4 gives the
                ' header "3.0". The owner text is appended to section headers and hole records, so
                ' IDF 2.0 lines carry no owner field.
                Dim v3 = IDFVersion >= 3, ver = If(v3, "3.0", "2.0"), own = If(v3, " UNOWNED", "")
                Dim b = objRevisions.objECAD.Boards(0), nl = Environment.NewLine
                ' When the data has no board name, the board file name without its extension is
                ' used; for example, "…\main.emn" gives "main".
                Dim name = BoardNameOf(objRevisions)
                If name = "" Then name = Path.GetFileNameWithoutExtension(BoardFile)
                Dim stamp = FileDate()

                Dim w As New StringBuilder
                ' The header's record 2 holds file type, version, source, date and board file
                ' version 1. Record 3 holds the board name and the MM unit.
                w.Append(".HEADER" & nl & "BOARD_FILE " & ver & " """ & Source & """ " & stamp & " 1" & nl & Q(name) & " MM" & nl & ".END_HEADER" & nl)
                ' For the outline, record 2 is the board thickness.
                Section(w, "BOARD_OUTLINE", own, Fmt(b.Height), b.Shape)
                ' IDF3Codes and IDF3Sections are parallel arrays indexed by i. Each shown keep-out
                ' of a code gets its own section.
                For i = 0 To IDF3Codes.Length - 1
                    For Each k In ShownItems(b.KeepoutList(IDF3Codes(i)))
                        ' For codes Record2 does not list, it returns Nothing, and Section then
                        ' writes no record 2 line.
                        Section(w, IDF3Sections(i), own, Record2(IDF3Codes(i), k, v3), k.Shape)
                    Next
                Next

                ' Shown plated holes, then non-plated holes, then vias all go into one
                ' DRILLED_HOLES section.
                w.Append(".DRILLED_HOLES" & nl)
                For Each h In ShownItems(b.PlatedHoles).Concat(ShownItems(b.NonPlatedHoles))
                    ' An empty hole name becomes BOARD and an empty hole type becomes MTG.
                    w.Append(Fmt(h.Diameter) & " " & Fmt(h.Xpos) & " " & Fmt(h.Ypos) & If(h.Plated, " PTH ", " NPTH ") &
                             Q(If(h.Name <> "", h.Name, "BOARD")) & " " & Q(If(h.HoleType <> "", h.HoleType, "MTG")) & own & nl)
                Next
                For Each v In ShownItems(b.Vias)
                    ' Each via is written as a plated, board-owned hole of type VIA.
                    w.Append(Fmt(v.Diameter) & " " & Fmt(v.Xpos) & " " & Fmt(v.Ypos) & " PTH BOARD VIA" & own & nl)
                Next
                w.Append(".END_DRILLED_HOLES" & nl)

                ' The notes section is written only for 3.0, and only when the board has at least
                ' one note.
                If v3 AndAlso b.nNotes > 0 Then
                    w.Append(".NOTES" & nl)
                    For Each n In ShownItems(b.Notes)
                        ' Double quotes inside the note text become single quotes, so the quoted
                        ' field stays closed.
                        w.Append(Fmt(n.Xpos) & " " & Fmt(n.Ypos) & " " & Fmt(n.TextHeight) & " " & Fmt(n.TextLength) & " """ & n.Text.Replace("""", "'") & """" & nl)
                    Next
                    w.Append(".END_NOTES" & nl)
                End If

                ' Filtering runs once, because the same list feeds both the placement section and
                ' the library file.
                Dim comps = ShownItems(b.Components).ToList()
                w.Append(".PLACEMENT" & nl)
                For Each c In comps
                    ' Each shown instance becomes a two-line placement record. The Z offset sits
                    ' between Y and rotation only in 3.0.
                    For Each i In ShownInstances(c)
                        w.Append(Q(c.Name) & " " & Q(c.PartNumber) & " " & Q(If(i.RefDes <> "", i.RefDes, "NOREFDES")) & nl &
                                 Fmt(i.Xpos) & " " & Fmt(i.Ypos) & If(v3, " " & Fmt(i.Zpos), "") & " " & Fmt(i.Rotation) &
                                 If(i.OnTop, " TOP ", " BOTTOM ") & GetStatus(c, i) & nl)
                    Next
                Next
                w.Append(".END_PLACEMENT" & nl)

                Dim l As New StringBuilder
                l.Append(".HEADER" & nl & "LIBRARY_FILE " & ver & " """ & Source & """ " & stamp & " 1" & nl & ".END_HEADER" & nl)
                ' Components whose shape has no extrusions get no library section, even though
                ' their instances are still placed.
                For Each c In comps.Where(Function(x) x.Shape.nExtrusions > 0)
                    Dim props = String.Concat(FileProps(c).Select(Function(p) "PROP " & Q(p.Name) & " " & Q(p.Value) & nl))
                    ' COMP_PCB_PART becomes MECHANICAL and every other type ELECTRICAL. Library
                    ' sections have no owner, and the PROP lines go in just before the END line.
                    Section(l, If(c.Type = clsBaseComponent.ComponentType.COMP_PCB_PART, "MECHANICAL", "ELECTRICAL"), "",
                            Q(c.Name) & " " & Q(c.PartNumber) & " MM " & Fmt(c.Height), c.Shape, props)
                Next

                ' Both texts are built completely before anything is written, so an exception
                ' while building leaves no files.
                File.WriteAllText(BoardFile, w.ToString())
                File.WriteAllText(LibraryFile, l.ToString())
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>Record 2 of a keep-out section as the reader expects it (Nothing for via keep-outs).</summary>
        Private Shared Function Record2(ByVal code As String, ByVal k As clsKeepout, ByVal v3 As Boolean) As String
            Select Case code
                ' For OO, record 2 is name and height. In 3.0 a side is added, where any side
                ' other than BOTTOM is written as TOP.
                Case "OO" : Return Q(k.Name) & " " & Fmt(k.Height) & If(v3, " " & If(SideOf(k) = "BOTTOM", "BOTTOM", "TOP"), "")
                ' RI and RK take the quoted routing layers. CI and CK take side and height, and CG
                ' takes side and name.
                Case "RI", "RK" : Return Q(LayersOf(k))
                Case "CI", "CK" : Return SideOf(k) & " " & Fmt(k.Height)
                Case "CG" : Return SideOf(k) & " " & Q(k.Name)
            End Select
            Return Nothing
        End Function

        ''' <summary>A section: header with owner, record 2, then the loops labelled 0 (outline) and 1 (cut-outs).</summary>
        Private Shared Sub Section(ByVal w As StringBuilder, ByVal name As String, ByVal owner As String, ByVal rec2 As String,
                                   ByVal g As clsBaseGeometry, Optional ByVal tail As String = "")
            Dim nl = Environment.NewLine
            ' The owner text comes straight after the section name on the header line.
            w.Append("." & name & owner & nl)
            If rec2 IsNot Nothing Then w.Append(rec2 & nl)
            ' Extrusions with fewer than two points are skipped. The label follows the array
            ' index, so the first extrusion is labelled 0 and all later ones 1, even when the
            ' first is skipped.
            For i = 0 To g.nExtrusions - 1
                If g.Extrusions(i).nPoints > 1 Then w.Append(PointsText(g.Extrusions(i), If(i = 0, "0 ", "1 "), nl, True) & nl)
            Next
            ' The tail, such as library PROP lines, is placed before the END line.
            w.Append(tail & ".END_" & name & nl)
        End Sub
    End Class
End Namespace
