Imports System.Xml.Serialization

<Serializable>
Public Class clsProperty
    Public Name As String = ""
    Public Value As String = ""
End Class

''' <summary>Base of every placeable item: board, component, keep-out, hole, via, trace, pad,
''' filled area, note. Lengths in mm.</summary>
<Serializable>
Public Class clsBaseComponent

    ''' <summary>Kinds of items. Each keep-out list has its own value (see
    ''' clsBoard.ListCodes) because nComponentsOfType maps a value to one list.</summary>
    Public Enum ComponentType
        COMP_BOARD = 1
        ' electrical part
        COMP_CMOS_CHIP = 2
        ' mechanical part
        COMP_PCB_PART = 3
        ConnectorComponent = 4
        ' outline-filter vocabulary (never an item type)
        clsCPTTypeBoardOutline = 15
        ' keep-out lists, in the order of clsBoard.ListCodes
        kPlacementKeepout = 20
        kRouteKeepout = 21
        kViaKeepout = 22
        kTraceKeepout = 23
        TestPKeepOut = 24
        kSilkKeepout = 25
        HoleKeepOut = 26
        SoldermaskKeepOut = 27
        kPlacementKeepin = 28
        kRouteKeepin = 29
        kCompGroup = 30
        kOtherOutline = 31
        ' kinds no list holds
        COMP_BOARD_CENTERLINE = 40 : COMP_VIA = 41 : FiducialKeepOut = 42 : CIREcadLevel = 43
        ' copper and drilling (item types of the other lists; also option keys)
        LAY_TOP = 50 : LAY_BOTT = 51 : pin = 52
        COPPER_TRACE = 53
        WIRE = 54
        filledArea = 55
        CWPAD = 56
        NON_PLATED_HOLE = 57
        PLATED_HOLE = 58
        Annotation = 59
    End Enum

    ''' <summary>CanBuild (= new, also a library match whose part file is missing), CanRebuild (a part
    ''' exists), CAD (linked to a library part), Database (library entry without a part).</summary>
    Public Enum enmBuildStatus
        CanBuild = 0
        CanRebuild = 1
        CAD = 2
        Database = 3
    End Enum

    ''' <summary>Orientation codes of the options: 0 not determined, 1 front Z+, 2 top Z+, 3 right Z+,
    ''' 4 front Z-, 5 top Z-, 6 right Z-.</summary>
    Public Enum ePCBOrientation As Byte
        COMP_ORIENT_NOT_DETERMINED = 0
        FrontZPlus = 1 : TopZPlus = 2 : RightZPlus = 3 : FrontZMinus = 4 : TopZMinus = 5 : RightZMinus = 6
    End Enum

    Public Property [Type] As ComponentType
    Public Property Buildstatus As enmBuildStatus
    Public Property Orientation As ePCBOrientation
    Public Name As String = ""
    Public PartNumber As String = ""
    Public CADPath As String = ""
    Public swDocID As String = ""
    ''' <summary>Library ID of a component (numeric text), EDMD identifier or CAD sketch ID.</summary>
    Public ID As String = ""
    Public Height As Double
    ''' <summary>Origin of Shape on the board (holes, vias, pads, notes); 0 where the shape is in
    ''' board coordinates (board, keep-outs, traces, filled areas).</summary>
    Public Xpos As Double
    Public Ypos As Double
    Public InHouseComponent As Boolean
    Public Property IsFilteredOut As Boolean
    Public Shape As New clsBaseGeometry
    Public Instances() As clsInstance
    Public Properties() As clsProperty

    ''' <summary>Sets the usual Type of each kind of item.</summary>
    Public Sub New()
        If TypeOf Me Is clsBoard Then
            [Type] = ComponentType.COMP_BOARD
        ElseIf TypeOf Me Is clsComponent Then
            [Type] = ComponentType.COMP_CMOS_CHIP
        ElseIf TypeOf Me Is clsTrace Then
            [Type] = ComponentType.COPPER_TRACE
        ElseIf TypeOf Me Is clsPad Then
            [Type] = ComponentType.CWPAD
        ElseIf TypeOf Me Is clsFilledArea Then
            [Type] = ComponentType.filledArea
        ElseIf TypeOf Me Is clsNote Then
            [Type] = ComponentType.Annotation
        ElseIf TypeOf Me Is clsVia Then
            [Type] = ComponentType.WIRE
        ElseIf TypeOf Me Is clsHole Then
            [Type] = ComponentType.NON_PLATED_HOLE
        End If
    End Sub

    Public ReadOnly Property nInstances As Integer
        Get
            Return Cnt(Instances)
        End Get
    End Property

    <XmlIgnore>
    Public Property nProperties As Integer
        Get
            Return Cnt(Properties)
        End Get
        Set(ByVal value As Integer)
            If value <= 0 Then Properties = Nothing Else ReDim Preserve Properties(value - 1)
        End Set
    End Property

    Public Function NewInstance(Optional ByVal refDes As String = "") As clsInstance
        Dim i As New clsInstance With {.RefDes = refDes, .parentComponent = Me}
        Push(Instances, i)
        Return i
    End Function

    Public Sub AddProperty(ByVal name As String, ByVal value As String)
        Push(Properties, New clsProperty With {.Name = name, .Value = value})
    End Sub

    Public Function GetProperty(ByVal name As String) As String
        For i = 0 To nProperties - 1
            If SameText(Properties(i).Name, name) Then Return Properties(i).Value
        Next
        Return Nothing
    End Function

    ''' <summary>Marks the item as handled or hidden (compare rows applied to CAD).</summary>
    Public Sub FilterOut()
        IsFilteredOut = True
    End Sub

    Friend Function RemoveInstance(ByVal inst As clsInstance) As Boolean
        Dim i = If(Instances Is Nothing, -1, Array.IndexOf(Instances, inst))
        If i >= 0 Then RemoveAt(Instances, i)
        Return i >= 0
    End Function

    Friend Sub LinkInstances()
        For i = 0 To nInstances - 1
            Instances(i).parentComponent = Me
        Next
    End Sub
End Class

''' <summary>One placement of an item. Xpos/Ypos/Zpos in mm (Zpos = offset above its board side),
''' Rotation in degrees anticlockwise seen from the top, OnTop = top side. InstanceHeight 0 means the
''' item's own Height.</summary>
<Serializable>
Public Class clsInstance
    ''' <summary>Compare/revision state, a bit set: 1 moved, 2 added, 4 removed, 8 flagged (outline or
    ''' attribute), 16 height, 32 part changed (configuration), 64 geometry.</summary>
    <Flags>
    Public Enum InstanceChanged
        NoChange = 0
        Changed = 1
        Added = 2
        Removed = 4
        FLAGGED = 8
        HeightChanged = 16
        Configuration = 32
        Geometry = 64
    End Enum

    <XmlType("InstanceStatus")>
    Public Enum RevisionStatus
        None = 0
        Accepted = 1
        Rejected = 2
    End Enum

    Public RefDes As String = ""
    Public PartNumber As String = ""
    Public ID As String = ""
    Public Xpos As Double
    Public Ypos As Double
    Public Zpos As Double
    Public Rotation As Double
    Public OnTop As Boolean = True
    Public InstanceHeight As Double
    ''' <summary>Absolute Z of the item's base (e.g. board thickness for top copper).</summary>
    Public ZAbs As Double
    Public Property Changed As InstanceChanged
    Public Status As RevisionStatus
    Public Property IsFilteredOut As Boolean
    Public dLocation As New clsLocation
    Public EDMDChangeNote As String = ""
    Public EDMDResponseNote As String = ""
    <XmlIgnore> Public parentComponent As clsBaseComponent

    Public Sub FilterOut()
        IsFilteredOut = True
    End Sub

    Friend Function SamePlace(ByVal o As clsInstance) As Boolean
        Return Near(Xpos, o.Xpos) AndAlso Near(Ypos, o.Ypos) AndAlso Near(Zpos, o.Zpos) AndAlso
            Near(AngleDiff(Rotation, o.Rotation), 0) AndAlso OnTop = o.OnTop
    End Function

    Friend Shared Function AngleDiff(ByVal a As Double, ByVal b As Double) As Double
        Dim d = (b - a) Mod 360
        If d > 180 Then d -= 360
        If d <= -180 Then d += 360
        Return d
    End Function

    Friend Sub CopyPlaceFrom(ByVal o As clsInstance)
        Xpos = o.Xpos : Ypos = o.Ypos : Zpos = o.Zpos : Rotation = o.Rotation : OnTop = o.OnTop
        ZAbs = o.ZAbs : InstanceHeight = o.InstanceHeight
    End Sub
End Class

<Serializable>
Public Class clsComponent
    Inherits clsBaseComponent
    Public CADConfig As String = ""
    Public HasCWX As Boolean
    ''' <summary>The footprint pads, positions and outlines relative to the component origin (the CAD build draws them with no offset).</summary>
    Public Pins() As clsPad

    Public ReadOnly Property nPins As Integer
        Get
            Return Cnt(Pins)
        End Get
    End Property
End Class

''' <summary>Keep-out, keep-in, component group or other outline. TypeCode is its list's node code
''' (clsBoard.ListCodes); Instances(0) carries side (OnTop), change state and location.</summary>
<Serializable>
Public Class clsKeepout
    Inherits clsBaseComponent
    Public TypeCode As String = ""
    ''' <summary>Layers of a route keep-out/keep-in, e.g. "TOP", "BOTTOM", "BOTH", "ALL" or names.</summary>
    Public RoutingLayersAsString As String = ""
    Public BothSides As Boolean
End Class

''' <summary>A drilled hole at (Xpos, Ypos); Shape holds its cut circle.</summary>
<Serializable>
Public Class clsHole
    Inherits clsBaseComponent
    Public Diameter As Double
    Public Plated As Boolean
    ''' <summary>IDF hole type: PIN, VIA, MTG, TOOL, OTHER.</summary>
    Public HoleType As String = ""
    Public customName As String = ""
    Public Property Changed As clsInstance.InstanceChanged

    Public Sub New()
    End Sub

    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal diameter As Double, ByVal plated As Boolean)
        Xpos = x : Ypos = y : Me.Diameter = diameter : Me.Plated = plated
        If plated Then [Type] = ComponentType.PLATED_HOLE
        Shape.AddCircle(0, 0, diameter / 2, clsExtrusion.enmExtrudeType.CUT)
        NewInstance()
    End Sub
End Class

''' <summary>A via at (Xpos, Ypos): Shape holds the land (boss, if PadDiameter > 0) and the drill (cut).</summary>
<Serializable>
Public Class clsVia
    Inherits clsBaseComponent
    Public Diameter As Double
    Public PadDiameter As Double
    Public StartLayer As String = ""
    Public EndLayer As String = ""

    Public Sub New()
    End Sub

    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal diameter As Double, Optional ByVal padDiameter As Double = 0)
        Xpos = x : Ypos = y : Me.Diameter = diameter : Me.PadDiameter = padDiameter
        If padDiameter > 0 Then Shape.AddCircle(0, 0, padDiameter / 2)
        Shape.AddCircle(0, 0, diameter / 2, clsExtrusion.enmExtrudeType.CUT)
        NewInstance()
    End Sub
End Class

''' <summary>A copper trace: centreline in Shape.Extrusions(0).Points (open polyline, board
''' coordinates), Width in mm, on the layer named Layer.</summary>
<Serializable>
Public Class clsTrace
    Inherits clsBaseComponent
    Public Width As Double
    Public Layer As String = ""
End Class

''' <summary>A pad at (Xpos, Ypos): Shape holds its outline relative to that point.</summary>
<Serializable>
Public Class clsPad
    Inherits clsBaseComponent
    ''' <summary>Pad shape or pad-stack name, e.g. ROUND, RECT, OVAL.</summary>
    Public PadType As String = ""
    Public Layer As String = ""
    Public Width As Double
    Public Length As Double
    Public Rotation As Double
End Class

''' <summary>A copper pour: Shape holds the outer loop (boss) and voids (cuts) in board coordinates.</summary>
<Serializable>
Public Class clsFilledArea
    Inherits clsBaseComponent
    Public Layer As String = ""
End Class

''' <summary>A text note at (Xpos, Ypos); TextHeight and TextLength in mm, Rotation in degrees.</summary>
<Serializable>
Public Class clsNote
    Inherits clsBaseComponent
    Public Text As String = ""
    Public TextHeight As Double
    Public TextLength As Double
    Public Rotation As Double
    Public Layer As String = ""
End Class

''' <summary>A board layer; Layers(0) is the top of the stack, height is its thickness in mm.</summary>
<Serializable>
Public Class clsLayer
    Public Enum layerType
        cwTopLayer = 0
        cwBottomLayer = 1
        cwInnerLayer = 2
        cwPlaneLayer = 3
        cwDielectric = 4
        TopSilk = 5
        BottomSilk = 6
        TopSolderMask = 7
        BottomSolderMask = 8
        TopPaste = 9
        BottomPaste = 10
        Other = 11
    End Enum

    Public name As String = ""
    Public [type] As layerType
    Public height As Double
    Public conductivePercentage As Double
    Public visible As Boolean = True
    Public Changed As clsInstance.InstanceChanged
End Class
