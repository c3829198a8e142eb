Imports System.IO
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Xml.Serialization
Imports cwUDTDEF
Imports cwPADSUDT

Public Class PADSTests

    ' 2 x 1 inch board (top edge an arc, a round cut-out), R1 on top, R2 on the bottom turned 90, a route
    ' from R1.2 over a via to R2.1, a pour on the bottom, a via keep-out, a note; 60 mil core, 1.4 mil top copper.
    Private Const Asc As String = "!PADS-POWERPCB-V2007.0-MILS! DESIGN DATABASE ASCII FILE 1.0
*PCB*        GENERAL PARAMETERS OF THE PCB DESIGN
MAXIMUMLAYER 2
*TEXT*       FREE TEXT
100 100 0.000 26 50 5 N LEFT DOWN
Regular <Romansim Stroke Font>
REV A
*LINES*      LINES ITEMS
BOARD BOARD 0 0 2 0
CLOSED 5 10 0 0
0 0
2000 0
2000 1000 0 1800 0 0 2000 2000
0 1000
0 0
CIRCLE 2 10 0 0
1450 500
1550 500
KO1 KEEPOUT 0 0 1 0
KPTCLS 4 0 0 0 V
1200 100
1400 100
1300 300
1200 100
*VIA*        ITEMS
STDVIA 12 3
-2 24 R
-1 24 R
0 24 R
*PARTDECAL*  ITEMS
R0603 I 0 0 1 2 1 0 0
CLOSED 5 5 0 26
-50 -25
50 -25
50 25
-50 25
-50 -25
T-30 0 -30 0 1
T30 0 30 0 2
PAD 0 3
-2 25 S 0 0
-1 0 R
0 0 R
*PARTTYPE*   ITEMS
RES R0603 I UND 1 0 0 0 0
{
Geometry.Height 0.5mm
}
GATE 0 2 0
*PART*       ITEMS
R1 RES 500 500 0.000 U N 0 -1 0 -1 0
R2 RES 1000 500 90.000 U M 0 -1 0 -1 0
*ROUTE*
*SIGNAL* N1 0 -2
R1.2 R2.1
530 500 1 8 0
800 500 2 10 0 STDVIA
800 700 2 10 0
1000 700 2 10 0
1000 530 65 10 0
*POUR*       POUR ITEMS
GND1 POUROUT 0 0 1 0 GND1 GND
POLY 3 0 10 2
100 100
400 100
400 300
*MISC*      MISCELLANEOUS PARAMETERS
LAYER DATA
{
LAYER 1
{
LAYER_NAME Top
LAYER_THICKNESS 60
COPPER_THICKNESS 1.4
}
}
*END*     OF ASCII OUTPUT FILE"

    Private Shared Function Temp(ByVal text As String) As String
        Dim f = Path.Combine(Path.GetTempPath(), "pads_" & Guid.NewGuid().ToString("N") & ".asc")
        File.WriteAllText(f, text)
        Return f
    End Function

    Private Shared Function Read(ByVal file As String, ByRef errs() As clsImportError, Optional ByVal nameFromDecal As Boolean = True) As clsECADRevisions
        Dim found As Boolean
        Dim revs = clsPADS.PADSFiletoUDT(file, found, errs, nameFromDecal)
        Assert.Equal(errs IsNot Nothing, found)
        Return revs
    End Function

    <Fact>
    Public Sub AscFileIsReadIntoPartsPadsViasAndTraces()
        Dim f = Temp(Asc), errs() As clsImportError = Nothing
        Dim revs = Read(f, errs)
        Assert.Null(errs)
        Assert.Equal(clsECADRevisions.eSourceFormat.PADS, revs.SourceFormat)
        Assert.Equal(f, revs.Revisions(0).ECADFilePath)
        Dim b = revs.objECAD.Boards(0)
        Assert.Equal(Path.GetFileName(f), b.Name)
        Assert.Equal(3, revs.objECAD.nLayers)                    ' Top, core, Bottom
        Assert.Equal(61.4 * 0.0254 + 0.035, b.Height, 6)
        Assert.Equal(clsExtrusion.enmExtrudeType.CUT, b.Shape.Extrusions(1).ExtrudeType)
        Assert.Equal(180.0, b.Shape.Extrusions(0).Points(3).Angle)  ' the arc ends at the 4th corner
        Dim c = b.Components.Single()
        Assert.Equal({"R0603", "RES"}, {c.Name, c.PartNumber})
        Assert.Equal(0.5, c.Height)
        Assert.Equal({"1", "2"}, c.Pins.Select(Function(p) p.Name))
        Assert.Equal(-30 * 0.0254, c.Pins(0).Xpos, 6)
        Dim r2 = c.Instances(1)
        Assert.False(r2.OnTop)
        Assert.Equal(90.0, r2.Rotation)
        ' R2.1: mirrored to x = +30, turned to (0, 30), on the bottom copper
        Dim pad = b.Pads.Single(Function(p) p.Name = "R2.1")
        Assert.Equal({1000 * 0.0254, 530 * 0.0254, 0}, {Math.Round(pad.Xpos, 6), Math.Round(pad.Ypos, 6), 0})
        Assert.Equal("Bottom", pad.Layer)
        Assert.Equal(4, b.nPads())
        Dim v = b.Vias.Single()
        Assert.Equal({12 * 0.0254, 24 * 0.0254, 800 * 0.0254}, {v.Diameter, v.PadDiameter, v.Xpos})
        Assert.Equal(2, b.nTraces())                             ' the layer changes at the via
        Assert.Equal({"Top", "Bottom"}, b.Traces.Select(Function(t) t.Layer))
        Assert.Equal(8 * 0.0254, b.Traces(0).Width, 6)
        Assert.Equal(4, b.Traces(1).Shape.Extrusions(0).nPoints)
        Assert.Equal("Bottom", b.FilledAreas.Single().Layer)
        Assert.Equal(4, b.FilledAreas(0).Shape.Extrusions(0).nPoints) ' the open loop is closed
        Assert.True(b.ViaKeepOuts.Single().BothSides)
        Assert.Equal("REV A", b.Notes.Single().Text)
        ' the caller's swap option: the part type becomes the name
        Assert.Equal("RES", Read(f, errs, False).objECAD.Boards(0).Components(0).Name)
    End Sub

    ' The data as XML, numbers rounded to 4 places (the file name left out).
    Private Shared Function Digest(revs As clsECADRevisions) As String
        Dim sw As New StringWriter
        revs.objECAD.Boards(0).Name = ""
        Call New XmlSerializer(GetType(clsUDTDEF)).Serialize(sw, revs.objECAD)
        Return Regex.Replace(sw.ToString(), "-?\d+\.\d+(E-?\d+)?", Function(m) (Math.Round(Double.Parse(m.Value, CultureInfo.InvariantCulture), 4) + 0.0).ToString(CultureInfo.InvariantCulture))
    End Function

    <Fact>
    Public Sub WrittenFileReadsBackUnchanged()
        Dim errs() As clsImportError = Nothing
        ' a drilled, unplated finger pad and a route with an arc as well
        Dim text = Asc.Replace("T30 0 30 0 2", "T30 0 30 0 2" & vbLf & "PAD 2 3" & vbLf & "-2 20 RF 45 60 5 0 35 N" & vbLf & "-1 20 R" & vbLf & "0 20 R") _
                      .Replace("R0603 I 0 0 1 2 1 0 0", "R0603 I 0 0 1 2 2 0 0") _
                      .Replace("800 700 2 10 0", "800 700 2 10 0" & vbLf & "900 700 2 10 0 CW")
        Dim revs = Read(Temp(text), errs)
        Assert.Null(errs)
        Assert.Equal(2, revs.objECAD.Boards(0).nNonPlatedHoles())
        Dim f = Temp("")
        ' as frmCWChild.SaveECADObject calls it (here in mm, the test file is in mils)
        Dim pads = clsPADS.FromUDT(revs, CType(1, clsPADS.UnitsEnum), False)
        Assert.True(pads.ToFile(f))
        Assert.Null(pads.GetErrorInfo())
        Assert.Equal(Digest(revs), Digest(Read(f, errs)))
        Assert.Null(errs)
    End Sub

    <Fact>
    Public Sub WhatPADSCannotHoldIsReportedOnExport()
        Dim errs() As clsImportError = Nothing
        Dim revs = Read(Temp(Asc), errs)
        Dim b = revs.objECAD.Boards(0)
        b.AddHole(New clsHole(5, 5, 3, False))
        b.NewKeepout("RI", "zone")
        Dim pads = clsPADS.FromUDT(revs, clsPADS.UnitsEnum.MILS, False)
        Assert.True(pads.ToFile(Temp("")))
        Dim info = pads.GetErrorInfo()
        Assert.Equal({"1 keep-outs RI", "1 holes"}, info.Select(Function(e) e.ErrorString))
        Assert.All(info, Sub(e) Assert.Equal(clsImportError.enumSeverity.Warning, e.ErrorSeverity))
        Assert.Equal(clsImportError.enumCodes.ER6_UNIDENTIFIED_GEOMETRY, info(0).ErrorCode)
        ' a file that cannot be written: False and one more entry
        Assert.False(pads.ToFile(Path.Combine(Path.GetTempPath(), "no_such_dir", "x.asc")))
        Assert.Equal(3, pads.GetErrorInfo().Length)
    End Sub

    <Fact>
    Public Sub ReadProblemsAreReportedWithTheirLine()
        Dim errs() As clsImportError = Nothing
        ' a bad number in R1 and an unknown part type: both parts are left out, the rest is read
        Dim revs = Read(Temp(Asc.Replace("R1 RES 500 500", "R1 RES 5x0 500").Replace("R2 RES", "R2 CAP")), errs)
        Dim lines = Asc.Split(ControlChars.Lf).ToList()
        Assert.Equal({6, 13}, errs.Select(Function(e) CInt(e.ErrorCode)))
        Assert.Equal({CLng(lines.FindIndex(Function(l) l.StartsWith("R1 RES"))) + 1, CLng(lines.FindIndex(Function(l) l.StartsWith("R2 RES"))) + 1}, errs.Select(Function(e) e.ErrorLine))
        Assert.Equal("R2", errs(1).ErrorString)
        Assert.Equal(0, revs.objECAD.Boards(0).nComponents())
        Assert.Equal(2, revs.objECAD.Boards(0).nTraces())
        ' not a PADS file: nothing, with a critical entry
        Assert.Null(Read(Temp("*PADS-LOGIC-V9.0*"), errs))
        Assert.Equal(clsImportError.enumSeverity.Critical, errs.Single().ErrorSeverity)
    End Sub

End Class
