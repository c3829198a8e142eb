Imports System.Globalization
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.Serialization

''' <summary>The filter rules of one window. Each rule filters out the items of its geometry that
''' match it.</summary>
<Serializable>
Public Class clsRules
    ''' <summary>
    ''' Rule list of one window; it may be Nothing until the first AddRule, and the Cnt, Push and
    ''' RemoveAt helpers are the only code here that touch it.
    ''' </summary>
    Public Rules() As clsRule

    Public ReadOnly Property nRules As Integer
        Get
            Return Cnt(Rules)
        End Get
    End Property

    ''' <summary>
    ''' Returns the rule it was given, so a caller can add the rule and then fill its conditions
    ''' with AddItem in one expression.
    ''' </summary>
    Public Function AddRule(ByVal rule As clsRule) As clsRule
        Push(Rules, rule)
        Return rule
    End Function

    Public Sub RemoveRule(ByVal index As Integer)
        RemoveAt(Rules, index)
    End Sub
End Class

''' <summary>Items of RuleGeometry (a cgRULE_GEOMETRY_* value) match when all (MatchAll) or any of
''' the conditions hold; a rule without conditions matches every item of its geometry.</summary>
<Serializable>
Public Class clsRule
    ''' <summary>
    ''' New rules address components until RuleGeometry is set; MatchAll True means every condition
    ''' must hold.
    ''' </summary>
    Public RuleGeometry As Integer = cgRULE_GEOMETRY_COMPONENT
    Public MatchAll As Boolean = True
    Public Items() As clsRuleItem

    Public ReadOnly Property nItems As Integer
        Get
            Return Cnt(Items)
        End Get
    End Property

    Public Function AddItem(ByVal field As String, ByVal op As clsRuleItem.enmOperator, ByVal value As String) As clsRuleItem
        Dim i As New clsRuleItem With {.Field = field, .[Operator] = op, .Value = value}
        Push(Items, i)
        Return i
    End Function

    ''' <summary>
    ''' Chooses by item type which items this rule can filter; holes are split by their Plated flag,
    ''' and any RuleGeometry value not listed falls to keep-outs, which ToString shows as
    ''' "Outlines".
    ''' </summary>
    Friend Function Addresses(ByVal it As clsBaseComponent) As Boolean
        Select Case RuleGeometry
            Case cgRULE_GEOMETRY_COMPONENT : Return TypeOf it Is clsComponent
            Case cgRULE_GEOMETRY_NONPLATEDHOLE : Return TypeOf it Is clsHole AndAlso Not CType(it, clsHole).Plated
            Case cgRULE_GEOMETRY_HOLE : Return TypeOf it Is clsHole AndAlso CType(it, clsHole).Plated
            Case cgRULE_GEOMETRY_TRACE : Return TypeOf it Is clsTrace
            Case cgRULE_GEOMETRY_PAD : Return TypeOf it Is clsPad
            Case cgRULE_GEOMETRY_SOLIDREGION : Return TypeOf it Is clsFilledArea
            Case cgRULE_GEOMETRY_TEXT : Return TypeOf it Is clsNote
            Case cgRULE_GEOMETRY_VIA : Return TypeOf it Is clsVia
            Case Else : Return TypeOf it Is clsKeepout
        End Select
    End Function

    ''' <summary>
    ''' A rule without conditions matches every item it addresses. Otherwise the loop stops at the
    ''' first condition that disagrees with MatchAll. With MatchAll True, the first failing
    ''' condition returns False. With MatchAll False, the first passing condition returns True. If
    ''' no condition stops the loop, it returns MatchAll: True when all conditions held, False when
    ''' none did.
    ''' </summary>
    Friend Function Matches(ByVal it As clsBaseComponent) As Boolean
        If nItems = 0 Then Return True
        For Each c In Items
            If c.Matches(it) <> MatchAll Then Return Not MatchAll
        Next
        Return MatchAll
    End Function

    Public Overrides Function ToString() As String
        Dim s As String
        Select Case RuleGeometry
            Case cgRULE_GEOMETRY_COMPONENT : s = "Components"
            Case cgRULE_GEOMETRY_NONPLATEDHOLE : s = "Non-plated holes"
            Case cgRULE_GEOMETRY_HOLE : s = "Plated holes"
            Case cgRULE_GEOMETRY_TRACE : s = "Traces"
            Case cgRULE_GEOMETRY_PAD : s = "Pads"
            Case cgRULE_GEOMETRY_SOLIDREGION : s = "Filled areas"
            Case cgRULE_GEOMETRY_TEXT : s = "Notes"
            Case cgRULE_GEOMETRY_VIA : s = "Vias"
            Case Else : s = "Outlines"
        End Select
        ' A rule with conditions reads like "Pads: Width > 0.5 and Layer = TOP"; the joining word
        ' follows MatchAll.
        If nItems = 0 Then Return s & ": all"
        Dim parts As New List(Of String)
        For Each c In Items
            parts.Add(c.ToString())
        Next
        Return s & ": " & String.Join(If(MatchAll, " and ", " or "), parts)
    End Function
End Class

''' <summary>A condition "Field Operator Value". Fields: Name, PartNumber, RefDes (any instance),
''' Height, Type (number), TypeCode, Layer, Width, PadType, Diameter, Text, TextHeight, Side (TOP or
''' BOTTOM); any other field names a property. Numbers compare as numbers, text ignores case.</summary>
<Serializable>
Public Class clsRuleItem
    Public Enum enmOperator
        Equals = 0
        NotEquals = 1
        Contains = 2
        NotContains = 3
        StartsWith = 4
        EndsWith = 5
        LessThan = 6
        GreaterThan = 7
        LessOrEqual = 8
        GreaterOrEqual = 9
    End Enum

    ''' <summary>
    ''' Indexed by the enmOperator value, so this order must stay the same as the enum's.
    ''' </summary>
    Private Shared ReadOnly OpText() As String = {"=", "<>", "contains", "does not contain", "starts with", "ends with", "<", ">", "<=", ">="}

    Public Field As String = "Name"
    Public [Operator] As enmOperator
    Public Value As String = ""

    Public Overrides Function ToString() As String
        Return Field & " " & OpText(CInt([Operator])) & " " & Value
    End Function

    ''' <summary>
    ''' Test checks the positive form of NotEquals and NotContains, and the final XOR turns the
    ''' result round. For a field with several values (RefDes over instances, a via's two layers), a
    ''' positive operator needs one value to pass and a negative one needs every value to fail. A
    ''' field with no value for this item type gives False for positive operators and True for
    ''' negative ones.
    ''' </summary>
    Friend Function Matches(ByVal it As clsBaseComponent) As Boolean
        Dim negative = [Operator] = enmOperator.NotEquals OrElse [Operator] = enmOperator.NotContains
        Dim found = False
        For Each v In FieldValues(it)
            If Test(v) Then found = True : Exit For
        Next
        Return found <> negative
    End Function

    ''' <summary>For the negative operators this tests the positive form.</summary>
    Private Function Test(ByVal v As String) As Boolean
        ' A missing field value is treated as empty text.
        v = If(v, "")
        Dim a, b As Double
        ' Both sides are compared as numbers only when both parse in the invariant culture;
        ' otherwise the comparison is ordinal and ignores case. Thus "10" > "9" numerically, but
        ' "R10" < "R9" as text, because '1' sorts before '9'.
        Dim numeric = Double.TryParse(v, NumberStyles.Float, CultureInfo.InvariantCulture, a) AndAlso
                      Double.TryParse(Value, NumberStyles.Float, CultureInfo.InvariantCulture, b)
        Dim cmp = If(numeric, a.CompareTo(b), String.Compare(v, Value, StringComparison.OrdinalIgnoreCase))
        Select Case [Operator]
            ' Numeric equality allows Near's tolerance, while the ordering operators below use
            ' exact CompareTo.
            Case enmOperator.Equals, enmOperator.NotEquals : Return If(numeric, Near(a, b), cmp = 0)
            ' Contains is always textual, even for numbers: "12.5" contains "2.5".
            Case enmOperator.Contains, enmOperator.NotContains : Return v.IndexOf(Value, StringComparison.OrdinalIgnoreCase) >= 0
            Case enmOperator.StartsWith : Return v.StartsWith(Value, StringComparison.OrdinalIgnoreCase)
            Case enmOperator.EndsWith : Return v.EndsWith(Value, StringComparison.OrdinalIgnoreCase)
            Case enmOperator.LessThan : Return cmp < 0
            Case enmOperator.GreaterThan : Return cmp > 0
            Case enmOperator.LessOrEqual : Return cmp <= 0
            ' Covers GreaterOrEqual, the only operator left.
            Case Else : Return cmp >= 0
        End Select
    End Function

    ''' <summary>
    ''' The field name is matched without regard to case. Numbers are written in the invariant
    ''' culture so that Test can parse them back. Fields that do not apply to the item's type add
    ''' nothing. RefDes adds one value per instance. Side uses only the first instance and adds
    ''' nothing when there are no instances.
    ''' </summary>
    Private Function FieldValues(ByVal it As clsBaseComponent) As List(Of String)
        Dim r As New List(Of String)
        Dim n = Function(d As Double) d.ToString(CultureInfo.InvariantCulture)
        Select Case UCase(Field)
            Case "NAME" : r.Add(it.Name)
            Case "PARTNUMBER" : r.Add(it.PartNumber)
            Case "HEIGHT" : r.Add(n(it.Height))
            Case "TYPE" : r.Add(CInt(it.Type).ToString())
            Case "REFDES"
                For i = 0 To it.nInstances - 1
                    r.Add(it.Instances(i).RefDes)
                Next
            Case "SIDE" : If it.nInstances > 0 Then r.Add(If(it.Instances(0).OnTop, "TOP", "BOTTOM"))
            Case "TYPECODE" : If TypeOf it Is clsKeepout Then r.Add(CType(it, clsKeepout).TypeCode)
            Case "LAYER"
                If TypeOf it Is clsTrace Then r.Add(CType(it, clsTrace).Layer)
                If TypeOf it Is clsPad Then r.Add(CType(it, clsPad).Layer)
                If TypeOf it Is clsFilledArea Then r.Add(CType(it, clsFilledArea).Layer)
                If TypeOf it Is clsNote Then r.Add(CType(it, clsNote).Layer)
                ' A via gives both its layers, so a Layer condition can match either one.
                If TypeOf it Is clsVia Then r.Add(CType(it, clsVia).StartLayer) : r.Add(CType(it, clsVia).EndLayer)
            Case "WIDTH"
                If TypeOf it Is clsTrace Then r.Add(n(CType(it, clsTrace).Width))
                If TypeOf it Is clsPad Then r.Add(n(CType(it, clsPad).Width))
            Case "PADTYPE" : If TypeOf it Is clsPad Then r.Add(CType(it, clsPad).PadType)
            Case "DIAMETER"
                If TypeOf it Is clsHole Then r.Add(n(CType(it, clsHole).Diameter))
                If TypeOf it Is clsVia Then r.Add(n(CType(it, clsVia).Diameter))
            Case "TEXT" : If TypeOf it Is clsNote Then r.Add(CType(it, clsNote).Text)
            Case "TEXTHEIGHT" : If TypeOf it Is clsNote Then r.Add(n(CType(it, clsNote).TextHeight))
            ' Any other field name is looked up as an item property; when GetProperty returns
            ' Nothing, no value is added.
            Case Else
                Dim p = it.GetProperty(Field)
                If p IsNot Nothing Then r.Add(p)
        End Select
        Return r
    End Function
End Class

''' <summary>Reads and writes .cwf filter files: XML of clsRules; the earlier format is the binary
''' serialized clsRules. Both loaders read both formats and return empty rules for an unreadable
''' file, so each of the two callers gets the rules whichever way it reads the flag: LoadRules sets
''' it when the file was in the current format, LoadRulesFromEarlierFile when it was in the earlier one.</summary>
Public Class clsRulesSerializer
    ''' <summary>
    ''' Always writes XML. A Nothing rule set is saved as an empty one, and the result is False when
    ''' writing failed.
    ''' </summary>
    Public Function SaveRules(ByVal path As String, ByVal rules As clsRules) As Boolean
        Return clsSerializer.WriteXml(path, If(rules, New clsRules))
    End Function

    ''' <summary>
    ''' Tries XML first and sets the flag only when that succeeds. It then falls back to the binary
    ''' form, and finally to empty rules, so it never returns Nothing.
    ''' </summary>
    Public Function LoadRules(ByVal path As String, ByRef currentFormat As Boolean) As clsRules
        Dim r = ReadXml(path)
        currentFormat = r IsNot Nothing
        Return If(r, If(ReadBinary(path), New clsRules))
    End Function

    ''' <summary>
    ''' The same fallback chain as LoadRules, but the binary form is tried first and sets the flag.
    ''' </summary>
    Public Function LoadRulesFromEarlierFile(ByVal path As String, ByRef earlierFormat As Boolean) As clsRules
        Dim r = ReadBinary(path)
        earlierFormat = r IsNot Nothing
        Return If(r, If(ReadXml(path), New clsRules))
    End Function

    Private Shared Function ReadXml(ByVal path As String) As clsRules
        Try
            ' clsSerializer.ReadXml throws on a missing or unreadable file; the exception is
            ' turned into Nothing here so the loaders can try the other format.
            Return clsSerializer.ReadXml(Of clsRules)(path)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Shared Function ReadBinary(ByVal path As String) As clsRules
        Try
            Using s As New FileStream(path, FileMode.Open, FileAccess.Read)
                ' TryCast yields Nothing when the stream holds some other type, which sends the
                ' loaders on to their next format.
                Return TryCast(New BinaryFormatter().Deserialize(s), clsRules)
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class

''' <summary>Reads and writes .cwx files: the whole clsECADRevisions as XML.</summary>
Public Class clsSerializer
    Public Function SerializeAsXML(ByVal path As String, ByVal revisions As clsECADRevisions) As Boolean
        ' a single revision shares the current data: written once, linked again on reading
        Dim shared0 = revisions.nRevisions = 1 AndAlso revisions.Revisions(0).objECAD Is revisions.objECAD
        ' Clears the shared reference only for the duration of the write. Finally restores it even
        ' when WriteXml fails. On reading, Relink links it again when revision 0 has no boards and
        ' no layers.
        If shared0 Then revisions.Revisions(0).objECAD = Nothing
        Try
            Return WriteXml(path, revisions)
        Finally
            If shared0 Then revisions.Revisions(0).objECAD = revisions.objECAD
        End Try
    End Function

    ''' <summary>
    ''' StreamWriter creates or overwrites the file. Any failure, whether in opening or in
    ''' serializing, gives False rather than an exception.
    ''' </summary>
    Friend Shared Function WriteXml(Of T)(ByVal path As String, ByVal o As T) As Boolean
        Try
            Using w As New StreamWriter(path)
                Call New XmlSerializer(GetType(T)).Serialize(w, o)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike WriteXml, this lets exceptions through; every caller shown here catches them.
    ''' </summary>
    Friend Shared Function ReadXml(Of T)(ByVal path As String) As T
        Using s As New StreamReader(path)
            Return CType(New XmlSerializer(GetType(T)).Deserialize(s), T)
        End Using
    End Function

    ''' <summary>
    ''' The back-references are not stored in the XML, so Relink must run before the revisions are
    ''' used. Any failure in reading or relinking returns Nothing and sets ErrorsFound.
    ''' </summary>
    Public Function DeserializeFromXML(ByVal path As String, ByRef ErrorsFound As Boolean, ByRef objErrors() As clsImportError) As clsECADRevisions
        ErrorsFound = False
        Try
            Dim r = ReadXml(Of clsECADRevisions)(path)
            r.Relink()
            Return r
        Catch ex As Exception
            ErrorsFound = True
            clsImportError.AddError(objErrors, clsImportError.enumCodes.ER2_NO_DATA, clsImportError.enumSeverity.Critical, 0,
                                    path, If(ex.InnerException, ex).Message)
            Return Nothing
        End Try
    End Function
End Class
