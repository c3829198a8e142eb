Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>Rule geometries of clsRule.RuleGeometry. Any value not listed addresses the keep-out,
''' keep-in, group and other-outline lists.</summary>
Public Module modCWUDTDEF
    Public Const cgRULE_GEOMETRY_COMPONENT As Integer = 1
    Public Const cgRULE_GEOMETRY_NONPLATEDHOLE As Integer = 2
    Public Const cgRULE_GEOMETRY_HOLE As Integer = 3
    Public Const cgRULE_GEOMETRY_TRACE As Integer = 4
    Public Const cgRULE_GEOMETRY_PAD As Integer = 5
    Public Const cgRULE_GEOMETRY_SOLIDREGION As Integer = 6
    Public Const cgRULE_GEOMETRY_TEXT As Integer = 7
    Public Const cgRULE_GEOMETRY_VIA As Integer = 8
    Public Const cgRULE_GEOMETRY_OUTLINE As Integer = 9
End Module

Public NotInheritable Class cwConstants
    Public Enum iOVERWRITE_GEOMETRY As Byte
        None = 0
        Yes = 1
        YesToAll = 2
        No = 3
        NoToAll = 4
    End Enum
End Class

Friend Module modUDTUtil
    ''' <summary>
    ''' Near treats two values as equal when they differ by at most this, e.g. 2.0000004 and 2.0
    ''' match, 2.000002 and 2.0 do not.
    ''' </summary>
    Friend Const Tol As Double = 0.000001

    Friend Sub Push(Of T)(ByRef a() As T, ByVal x As T)
        ' A Nothing array becomes one element; otherwise the array is copied one slot longer, so x
        ' always lands in the last slot.
        If a Is Nothing Then ReDim a(0) Else ReDim Preserve a(a.Length)
        a(a.Length - 1) = x
    End Sub

    Friend Sub RemoveAt(Of T)(ByRef a() As T, ByVal i As Integer)
        Dim l As New List(Of T)(a)
        l.RemoveAt(i)
        ' Removing the last element leaves Nothing, not an empty array, which Cnt counts as 0 and
        ' Push accepts.
        a = If(l.Count = 0, Nothing, l.ToArray())
    End Sub

    Friend Function Cnt(ByVal a As Array) As Integer
        Return If(a Is Nothing, 0, a.Length)
    End Function

    Friend Function Near(ByVal a As Double, ByVal b As Double) As Boolean
        ' Inclusive: a difference of exactly Tol still counts as near.
        Return Math.Abs(a - b) <= Tol
    End Function

    ''' <summary>Deep copy through the binary formatter (the whole model is Serializable).</summary>
    Friend Function DeepCopy(Of T)(ByVal o As T) As T
        If o Is Nothing Then Return Nothing
        Dim f As New BinaryFormatter
        Using ms As New MemoryStream
            f.Serialize(ms, o)
            ' Rewind so Deserialize reads from the start of what Serialize just wrote.
            ms.Position = 0
            Return CType(f.Deserialize(ms), T)
        End Using
    End Function

    Friend Function SameText(ByVal a As String, ByVal b As String) As Boolean
        ' Nothing compares as an empty string, so Nothing and "" are the same text; case is
        ' ignored ordinally.
        Return String.Equals(If(a, ""), If(b, ""), StringComparison.OrdinalIgnoreCase)
    End Function
End Module
