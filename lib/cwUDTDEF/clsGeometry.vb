''' <summary>A placement in mm and degrees. In compare results (clsInstance.dLocation) it holds the
''' differences B - A; OnTop is then B's side when the side changed, and SideChanged tells so.</summary>
<Serializable>
Public Class clsLocation
    Public Xpos As Double
    Public Ypos As Double
    Public Zpos As Double
    Public Rotation As Double
    Public OnTop As Boolean
    Public instanceHeight As Double
    Public SideChanged As Boolean
End Class

''' <summary>One point of an outline loop. Angle is the included angle in degrees of the segment that
''' ends here (0 = straight line, positive = anticlockwise arc); 360 = full circle centred on the
''' previous point and passing through this one (as in IDF).</summary>
<Serializable>
Public Class clsPoint
    Public X As Double
    Public Y As Double
    Public Angle As Double

    Public Sub New()
    End Sub

    Public Sub New(ByVal x As Double, ByVal y As Double, Optional ByVal angle As Double = 0)
        Me.X = x : Me.Y = y : Me.Angle = angle
    End Sub
End Class

''' <summary>One loop (or open polyline for traces) extruded by Depth mm as a boss or a cut.</summary>
<Serializable>
Public Class clsExtrusion
    Public Enum enmExtrudeType
        BOSS = 0
        CUT = 1
    End Enum

    Public ExtrudeType As enmExtrudeType
    Public Depth As Double
    Public Points() As clsPoint

    Public ReadOnly Property nPoints As Integer
        Get
            Return Cnt(Points)
        End Get
    End Property

    Public ReadOnly Property nLineSegments As Integer
        Get
            Return Math.Max(0, nPoints - 1)
        End Get
    End Property

    Public Function AddPoint(ByVal x As Double, ByVal y As Double, Optional ByVal angle As Double = 0) As clsPoint
        Dim p As New clsPoint(x, y, angle)
        Push(Points, p)
        Return p
    End Function

    ''' <summary>Centre of the arc from (x1,y1) to (x2,y2) with the included angle in degrees.</summary>
    Public Shared Sub ArcCentre(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double,
                                ByVal angle As Double, ByRef cx As Double, ByRef cy As Double)
        Dim mx = (x1 + x2) / 2, my = (y1 + y2) / 2
        Dim half = (x2 - x1) / 2, halfY = (y2 - y1) / 2
        Dim d = Math.Sqrt(half * half + halfY * halfY)
        Dim t = Math.Tan(angle * Math.PI / 360)
        If d = 0 OrElse t = 0 Then cx = mx : cy = my : Return
        Dim h = d / t ' distance from the chord midpoint to the centre, to the left of the chord
        cx = mx - halfY / d * h
        cy = my + half / d * h
    End Sub
End Class

''' <summary>The shape of an item: its extrusions (loop 0 usually the boss, further loops cuts).
''' Zpos is where the extrusions start; the other location fields are not used by the shape.</summary>
<Serializable>
Public Class clsBaseGeometry
    Inherits clsLocation

    Public Extrusions() As clsExtrusion
    Public Property IsFilteredOut As Boolean

    Public ReadOnly Property nExtrusions As Integer
        Get
            Return Cnt(Extrusions)
        End Get
    End Property

    Public Function AddExtrusion(Optional ByVal type As clsExtrusion.enmExtrudeType = clsExtrusion.enmExtrudeType.BOSS,
                                 Optional ByVal depth As Double = 0) As clsExtrusion
        Dim e As New clsExtrusion With {.ExtrudeType = type, .Depth = depth}
        Push(Extrusions, e)
        Return e
    End Function

    ''' <summary>A circle loop: centre point, then a point on the circle with angle 360.</summary>
    Public Function AddCircle(ByVal cx As Double, ByVal cy As Double, ByVal radius As Double,
                              Optional ByVal type As clsExtrusion.enmExtrudeType = clsExtrusion.enmExtrudeType.BOSS,
                              Optional ByVal depth As Double = 0) As clsExtrusion
        Dim e = AddExtrusion(type, depth)
        e.AddPoint(cx, cy)
        e.AddPoint(cx + radius, cy, 360)
        Return e
    End Function

    ''' <summary>0 = same points, 1 = every point moved by (dx, dy), 2 = different; withDepth False leaves the
    ''' extrusion depths out (a board's depth is its thickness, compared as its height).</summary>
    Friend Function CompareTo(ByVal other As clsBaseGeometry, ByRef dx As Double, ByRef dy As Double, Optional ByVal withDepth As Boolean = True) As Integer
        dx = 0 : dy = 0
        If nExtrusions <> other.nExtrusions Then Return 2
        Dim first = True
        For i = 0 To nExtrusions - 1
            Dim a = Extrusions(i), b = other.Extrusions(i)
            If a.nPoints <> b.nPoints OrElse a.ExtrudeType <> b.ExtrudeType OrElse (withDepth AndAlso Not Near(a.Depth, b.Depth)) Then Return 2
            For j = 0 To a.nPoints - 1
                If Not Near(a.Points(j).Angle, b.Points(j).Angle) Then Return 2
                Dim ex = b.Points(j).X - a.Points(j).X, ey = b.Points(j).Y - a.Points(j).Y
                If first Then
                    dx = ex : dy = ey : first = False
                ElseIf Not Near(ex, dx) OrElse Not Near(ey, dy) Then
                    Return 2
                End If
            Next
        Next
        Return If(Near(dx, 0) AndAlso Near(dy, 0), 0, 1)
    End Function
End Class

''' <summary>Places item-local points on the board: mirror X on the bottom side, rotate anticlockwise
''' by Rotation degrees, then move by (Xpos, Ypos).</summary>
Public NotInheritable Class clsTransform
    Public Shared Sub ToBoardXY(ByVal inst As clsInstance, ByVal x As Double, ByVal y As Double, ByRef bx As Double, ByRef by As Double)
        If Not inst.OnTop Then x = -x
        Dim r = inst.Rotation * Math.PI / 180
        bx = inst.Xpos + x * Math.Cos(r) - y * Math.Sin(r)
        by = inst.Ypos + x * Math.Sin(r) + y * Math.Cos(r)
    End Sub
End Class
