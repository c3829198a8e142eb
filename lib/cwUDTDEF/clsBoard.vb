''' <summary>A board: its outline (Shape, Height = thickness) and every item on it. Counts are read
''' from the arrays (an empty list may be Nothing).</summary>
<Serializable>
Public Class clsBoard
    Inherits clsBaseComponent

    ''' <summary>Node codes of the keep-out lists; list i holds items of ComponentType 20 + i.</summary>
    Public Shared ReadOnly KeepoutCodes() As String = {"CK", "RK", "VK", "TK", "PK", "SK", "HK", "SM", "CI", "RI", "CG", "OO"}

    ''' <summary>
    ''' Every item array starts as Nothing and stays Nothing while empty; the n… functions count
    ''' through Cnt, so code that reads a field directly has to check for Nothing first.
    ''' </summary>
    Public Components() As clsComponent
    ''' <summary>
    ''' One array per keep-out list, in the order of KeepoutCodes; KeepoutList and SetKeepoutList
    ''' are the only code-to-field maps, so a new list needs a code in KeepoutCodes, a case in both
    ''' Select blocks and a ComponentType value at 20 plus its index.
    ''' </summary>
    Public CompKeepOuts(), RouteKeepOuts(), ViaKeepOuts(), TraceKeepOuts(), TestPKeepOuts(), SilkKeepOuts(),
        HoleKeepOuts(), SoldermaskKeepOuts(), CompKeepIns(), RouteKeepIns(), CompGroups(), OtherOutlines() As clsKeepout
    ''' <summary>
    ''' AddHole, AddInstance, RemoveItem and SetHole each pick the list from Plated, so a hole's
    ''' Plated has to match the array it sits in, or RemoveItem searches the other one.
    ''' </summary>
    Public NonPlatedHoles(), PlatedHoles() As clsHole
    ''' <summary>
    ''' Vias, traces, pads, filled areas and notes are not in InstanceHolders, so GetAllInstances,
    ''' AddInstance and RemoveInstanceFromBoard never reach them; only FilterableItems and the count
    ''' functions do.
    ''' </summary>
    Public Vias() As clsVia
    Public Traces() As clsTrace
    Public Pads() As clsPad
    Public FilledAreas() As clsFilledArea
    Public Notes() As clsNote

    ''' <summary>
    ''' Each n… function is the length of one array, 0 when that array is Nothing.
    ''' </summary>
    Public Function nComponents() As Integer
        Return Cnt(Components)
    End Function
    Public Function nCompKeepOuts() As Integer
        Return Cnt(CompKeepOuts)
    End Function
    Public Function nRouteKeepOuts() As Integer
        Return Cnt(RouteKeepOuts)
    End Function
    Public Function nViaKeepOuts() As Integer
        Return Cnt(ViaKeepOuts)
    End Function
    Public Function nTraceKeepOuts() As Integer
        Return Cnt(TraceKeepOuts)
    End Function
    Public Function nTestPKeepOuts() As Integer
        Return Cnt(TestPKeepOuts)
    End Function
    Public Function nSilkKeepOuts() As Integer
        Return Cnt(SilkKeepOuts)
    End Function
    Public Function nHoleKeepOuts() As Integer
        Return Cnt(HoleKeepOuts)
    End Function
    Public Function nSoldermaskKeepOuts() As Integer
        Return Cnt(SoldermaskKeepOuts)
    End Function
    Public Function nCompKeepIns() As Integer
        Return Cnt(CompKeepIns)
    End Function
    Public Function nRouteKeepIns() As Integer
        Return Cnt(RouteKeepIns)
    End Function
    Public Function nCompGroups() As Integer
        Return Cnt(CompGroups)
    End Function
    Public Function nOtherOutlines() As Integer
        Return Cnt(OtherOutlines)
    End Function
    Public Function nNonPlatedHoles() As Integer
        Return Cnt(NonPlatedHoles)
    End Function
    Public Function nPlatedHoles() As Integer
        Return Cnt(PlatedHoles)
    End Function
    Public Function nVias() As Integer
        Return Cnt(Vias)
    End Function
    Public Function nTraces() As Integer
        Return Cnt(Traces)
    End Function
    Public Function nPads() As Integer
        Return Cnt(Pads)
    End Function
    Public Function nFilledAreas() As Integer
        Return Cnt(FilledAreas)
    End Function
    Public Function nNotes() As Integer
        Return Cnt(Notes)
    End Function

    ''' <summary>
    ''' Each nFiltered… function counts the items of one list whose IsFilteredOut is set, as last
    ''' written by ApplyRules or FilterOut.
    ''' </summary>
    Public Function nFilteredComponents() As Integer
        Return Filtered(Components)
    End Function
    Public Function nFilteredCompKeepOuts() As Integer
        Return Filtered(CompKeepOuts)
    End Function
    Public Function nFilteredRouteKeepOuts() As Integer
        Return Filtered(RouteKeepOuts)
    End Function
    Public Function nFilteredViaKeepOuts() As Integer
        Return Filtered(ViaKeepOuts)
    End Function
    Public Function nFilteredTraceKeepOuts() As Integer
        Return Filtered(TraceKeepOuts)
    End Function
    Public Function nFilteredTestPKeepOuts() As Integer
        Return Filtered(TestPKeepOuts)
    End Function
    Public Function nFilteredSilkKeepOuts() As Integer
        Return Filtered(SilkKeepOuts)
    End Function
    Public Function nFilteredHoleKeepOuts() As Integer
        Return Filtered(HoleKeepOuts)
    End Function
    Public Function nFilteredSoldermaskKeepOuts() As Integer
        Return Filtered(SoldermaskKeepOuts)
    End Function
    Public Function nFilteredCompKeepIns() As Integer
        Return Filtered(CompKeepIns)
    End Function
    Public Function nFilteredRouteKeepIns() As Integer
        Return Filtered(RouteKeepIns)
    End Function
    Public Function nFilteredCompGroups() As Integer
        Return Filtered(CompGroups)
    End Function
    Public Function nFilteredOtherOutlines() As Integer
        Return Filtered(OtherOutlines)
    End Function
    Public Function nFilteredNonPlatedHoles() As Integer
        Return Filtered(NonPlatedHoles)
    End Function
    Public Function nFilteredPlatedHoles() As Integer
        Return Filtered(PlatedHoles)
    End Function
    Public Function nFilteredVias() As Integer
        Return Filtered(Vias)
    End Function
    Public Function nFilteredTraces() As Integer
        Return Filtered(Traces)
    End Function
    Public Function nFilteredPads() As Integer
        Return Filtered(Pads)
    End Function
    Public Function nFilteredFilledAreas() As Integer
        Return Filtered(FilledAreas)
    End Function

    ''' <summary>Items of all keep-out, keep-in, group and other-outline lists.</summary>
    Public Function nKeepouts() As Integer
        Dim n = 0
        ' Walks KeepoutCodes rather than the fields, so a list added to KeepoutCodes and
        ' KeepoutList is counted here without change.
        For Each c In KeepoutCodes
            n += Cnt(KeepoutList(c))
        Next
        Return n
    End Function

    ''' <summary>
    ''' Takes a clsBaseComponent array so that any item array can be passed through .NET array
    ''' covariance; a Nothing array counts 0.
    ''' </summary>
    Private Shared Function Filtered(ByVal a() As clsBaseComponent) As Integer
        Dim n = 0
        If a IsNot Nothing Then
            For Each x In a
                If x.IsFilteredOut Then n += 1
            Next
        End If
        Return n
    End Function

    Public Function KeepoutList(ByVal code As String) As clsKeepout()
        ' The code is upper-cased first, so "rk" and "RK" give the same list; an unknown or empty
        ' code gives Nothing, which callers can't tell apart from an empty list.
        Select Case UCase(code)
            Case "CK" : Return CompKeepOuts
            Case "RK" : Return RouteKeepOuts
            Case "VK" : Return ViaKeepOuts
            Case "TK" : Return TraceKeepOuts
            Case "PK" : Return TestPKeepOuts
            Case "SK" : Return SilkKeepOuts
            Case "HK" : Return HoleKeepOuts
            Case "SM" : Return SoldermaskKeepOuts
            Case "CI" : Return CompKeepIns
            Case "RI" : Return RouteKeepIns
            Case "CG" : Return CompGroups
            Case "OO" : Return OtherOutlines
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Needed after any change that may replace an array held in a local (Push, RemoveAt), because
    ''' KeepoutList hands out only the reference; an unknown code is ignored and the array is
    ''' dropped.
    ''' </summary>
    Friend Sub SetKeepoutList(ByVal code As String, ByVal a() As clsKeepout)
        Select Case UCase(code)
            Case "CK" : CompKeepOuts = a
            Case "RK" : RouteKeepOuts = a
            Case "VK" : ViaKeepOuts = a
            Case "TK" : TraceKeepOuts = a
            Case "PK" : TestPKeepOuts = a
            Case "SK" : SilkKeepOuts = a
            Case "HK" : HoleKeepOuts = a
            Case "SM" : SoldermaskKeepOuts = a
            Case "CI" : CompKeepIns = a
            Case "RI" : RouteKeepIns = a
            Case "CG" : CompGroups = a
            Case "OO" : OtherOutlines = a
        End Select
    End Sub

    Public Shared Function KeepoutCode(ByVal type As ComponentType) As String
        ' Maps ComponentType 20 to 31 to the code at that offset, e.g. kViaKeepout = 22 gives
        ' index 2 and "VK"; any other type, including 0, gives "".
        Dim i = CInt(type) - 20
        Return If(i >= 0 AndAlso i < KeepoutCodes.Length, KeepoutCodes(i), "")
    End Function

    ''' <summary>The list that holds items of this type (a board type gives this board).</summary>
    Public Function ItemsOfType(ByVal type As ComponentType) As clsBaseComponent()
        Select Case type
            ' The board type returns a fresh one-element array holding this board, so adding to
            ' that array changes nothing on the board.
            Case ComponentType.COMP_BOARD : Return {Me}
            Case ComponentType.COMP_CMOS_CHIP, ComponentType.COMP_PCB_PART, ComponentType.ConnectorComponent : Return Components
            Case ComponentType.COPPER_TRACE : Return Traces
            Case ComponentType.WIRE : Return Vias
            Case ComponentType.filledArea : Return FilledAreas
            Case ComponentType.CWPAD : Return Pads
            Case ComponentType.NON_PLATED_HOLE : Return NonPlatedHoles
            Case ComponentType.PLATED_HOLE : Return PlatedHoles
            Case ComponentType.Annotation : Return Notes
        End Select
        ' Every type not listed above goes through KeepoutCode; non-keep-out types such as LAY_TOP
        ' or COMP_VIA give "" and so Nothing.
        Return KeepoutList(KeepoutCode(type))
    End Function

    ''' <summary>Size of the list holding this type; n receives how many of them are filtered out.</summary>
    Public Function nComponentsOfType(ByVal type As ComponentType, ByRef n As Integer) As Integer
        ' Both counts come from the same list: e.g. 5 traces of which 2 are filtered returns 5
        ' with n = 2; a type with no list returns 0 with n = 0.
        Dim a = ItemsOfType(type)
        n = Filtered(a)
        Return Cnt(a)
    End Function

    ''' <summary>Components of zero height; n receives how many of them are filtered out.</summary>
    Public Function nZeroHeightComponents(ByRef n As Integer) As Integer
        Dim total = 0
        n = 0
        For i = 0 To nComponents() - 1
            ' Only an exact 0 height counts; a tiny non-zero height left by rounding is not
            ' caught.
            If Components(i).Height = 0 Then
                total += 1
                If Components(i).IsFilteredOut Then n += 1
            End If
        Next
        Return total
    End Function

    ''' <summary>Components still to be built new (not from the library).</summary>
    Public Function nNewComponents(ByVal includeFiltered As Boolean) As Integer
        Dim n = 0
        For i = 0 To nComponents() - 1
            ' With includeFiltered False, a CanBuild component hidden by ApplyRules or FilterOut
            ' is left out of the count.
            If Components(i).Buildstatus = enmBuildStatus.CanBuild AndAlso (includeFiltered OrElse Not Components(i).IsFilteredOut) Then n += 1
        Next
        Return n
    End Function

    Public Function GetViaHoles(ByVal onlyUnfiltered As Boolean) As clsVia()
        ' Returns Nothing, not an empty array, when no via passes.
        Dim r() As clsVia = Nothing
        For i = 0 To nVias() - 1
            If Not (onlyUnfiltered AndAlso Vias(i).IsFilteredOut) Then Push(r, Vias(i))
        Next
        Return r
    End Function

    Public Function AddComponent(ByVal c As clsComponent) As clsComponent
        ' There is no check for an existing component with the same Name and PartNumber;
        ' FindComponent then finds only the first of such duplicates.
        Return Add(Components, c)
    End Function

    Public Function NewComponent(ByVal name As String, ByVal partNumber As String,
                                 Optional ByVal type As ComponentType = ComponentType.COMP_CMOS_CHIP) As clsComponent
        Return AddComponent(New clsComponent With {.Name = name, .PartNumber = partNumber, .Type = type})
    End Function

    ''' <summary>Adds k to the list named by its TypeCode (set from its Type when empty), with an
    ''' Instances(0) if it has none.</summary>
    Public Function AddKeepout(ByVal k As clsKeepout) As clsKeepout
        ' A keep-out made by New has Type 0, for which KeepoutCode is "", so an empty TypeCode
        ' falls through to "OO".
        If k.TypeCode = "" Then k.TypeCode = KeepoutCode(k.Type)
        If k.TypeCode = "" Then k.TypeCode = "OO"
        ' Type follows TypeCode when they disagree: e.g. NewKeepout("ri") gives TypeCode "RI" and
        ' Type 0, whose code "" differs, so Type becomes 20 + 9 = kRouteKeepin.
        If KeepoutCode(k.Type) <> UCase(k.TypeCode) Then k.Type = CType(20 + Array.IndexOf(KeepoutCodes, UCase(k.TypeCode)), ComponentType)
        ' Instances(0) carries a keep-out's side, change state and location, so one is made here
        ' when the keep-out has none.
        If k.nInstances = 0 Then k.NewInstance()
        ' Read, grow and write back: the local array may be replaced as it grows.
        Dim a = KeepoutList(k.TypeCode)
        Push(a, k)
        SetKeepoutList(k.TypeCode, a)
        Return k
    End Function

    Public Function NewKeepout(ByVal code As String, Optional ByVal name As String = "") As clsKeepout
        Return AddKeepout(New clsKeepout With {.TypeCode = UCase(code), .Name = name})
    End Function

    Public Function AddHole(ByVal h As clsHole) As clsHole
        ' Type is forced from Plated here, overriding whatever the constructor or caller set.
        h.Type = If(h.Plated, ComponentType.PLATED_HOLE, ComponentType.NON_PLATED_HOLE)
        If h.Plated Then Push(PlatedHoles, h) Else Push(NonPlatedHoles, h)
        Return h
    End Function

    Public Function AddVia(ByVal v As clsVia) As clsVia
        Return Add(Vias, v)
    End Function

    Public Function AddTrace(ByVal t As clsTrace) As clsTrace
        Return Add(Traces, t)
    End Function

    Public Function AddPad(ByVal p As clsPad) As clsPad
        Return Add(Pads, p)
    End Function

    Public Function AddFilledArea(ByVal f As clsFilledArea) As clsFilledArea
        Return Add(FilledAreas, f)
    End Function

    Public Function AddNote(ByVal n As clsNote) As clsNote
        Return Add(Notes, n)
    End Function

    ''' <summary>
    ''' The array is passed ByRef so a grown array replaces the board's field itself, which is why
    ''' the Add… wrappers need no write-back, unlike the keep-out lists.
    ''' </summary>
    Private Shared Function Add(Of T)(ByRef a() As T, ByVal x As T) As T
        Push(a, x)
        Return x
    End Function

    ''' <summary>Every item that carries instances: components, holes, then the keep-out lists.</summary>
    Friend Function InstanceHolders() As List(Of clsBaseComponent)
        ' The order is components, non-plated holes, plated holes, then the keep-out lists in
        ' KeepoutCodes order; GetAllInstances returns instances in this same order.
        Dim l As New List(Of clsBaseComponent)
        If Components IsNot Nothing Then l.AddRange(Components)
        If NonPlatedHoles IsNot Nothing Then l.AddRange(NonPlatedHoles)
        If PlatedHoles IsNot Nothing Then l.AddRange(PlatedHoles)
        For Each c In KeepoutCodes
            If KeepoutList(c) IsNot Nothing Then l.AddRange(KeepoutList(c))
        Next
        Return l
    End Function

    ''' <summary>Every item a rule can filter.</summary>
    Friend Function FilterableItems() As List(Of clsBaseComponent)
        Dim l = InstanceHolders()
        ' The items without key or instance handling are appended after the instance holders; a
        ' Nothing list is skipped.
        For Each a In New clsBaseComponent()() {Vias, Traces, Pads, FilledAreas, Notes}
            If a IsNot Nothing Then l.AddRange(a)
        Next
        Return l
    End Function

    Public Function GetAllInstances() As clsInstance()
        ' Returns Nothing when the board has no instance at all.
        Dim r() As clsInstance = Nothing
        For Each it In InstanceHolders()
            For i = 0 To it.nInstances - 1
                Push(r, it.Instances(i))
            Next
        Next
        Return r
    End Function

    ''' <summary>Adds inst to the item of this board matching its parentComponent; with addParent a
    ''' copy of that item (without its other instances) is added when none matches.</summary>
    Public Sub AddInstance(ByVal inst As clsInstance, ByVal addParent As Boolean)
        Dim p = inst.parentComponent
        ' An instance with no parent can't be matched to any item, so it is ignored.
        If p Is Nothing Then Return
        Dim target As clsBaseComponent = Nothing
        If TypeOf p Is clsComponent Then
            target = FindComponent(p.Name, p.PartNumber)
        ElseIf TypeOf p Is clsKeepout Then
            ' The key is built with index -1, so an unnamed keep-out without an ID gives "", while
            ' FindItem keys such list entries as "#i"; that keep-out never matches and is copied
            ' when addParent is set.
            Dim code = CType(p, clsKeepout).TypeCode, i = FindItem(KeepoutList(code), ItemKey(p, -1))
            If i >= 0 Then target = KeepoutList(code)(i)
        ElseIf TypeOf p Is clsHole Then
            ' Holes are matched by ID, else by position rounded to 4 decimals, in the list chosen
            ' by the parent's Plated.
            Dim i = FindItem(If(CType(p, clsHole).Plated, PlatedHoles, NonPlatedHoles), HoleKey(p))
            If i >= 0 Then target = If(CType(p, clsHole).Plated, PlatedHoles(i), NonPlatedHoles(i))
        End If
        If target Is Nothing Then
            If Not addParent Then Return
            ' The copy takes the parent's fields, including its filter and change state, but none
            ' of its instances; only inst is attached below.
            target = DeepCopy(p)
            target.Instances = Nothing
            If TypeOf target Is clsComponent Then
                AddComponent(CType(target, clsComponent))
            ElseIf TypeOf target Is clsKeepout Then
                Dim k = CType(target, clsKeepout)
                ' Pushed straight into the list of its TypeCode rather than through AddKeepout, so
                ' TypeCode and Type stay as copied and no Instances(0) is made.
                Dim a = KeepoutList(k.TypeCode) : Push(a, k) : SetKeepoutList(k.TypeCode, a)
            Else
                AddHole(CType(target, clsHole))
            End If
        End If
        ' inst is attached and re-parented; nothing here takes it out of the Instances of its old
        ' parent.
        Push(target.Instances, inst)
        inst.parentComponent = target
    End Sub

    ''' <summary>Removes this instance object; an item left without instances is removed too.</summary>
    Public Sub RemoveInstanceFromBoard(ByVal inst As clsInstance)
        ' Matches the object itself (clsInstance has no Equals of its own), in InstanceHolders
        ' order, and stops at the first holder that had it.
        For Each it In InstanceHolders()
            If it.RemoveInstance(inst) Then
                ' After this call no item stays on the board with zero instances.
                If it.nInstances = 0 Then RemoveItem(it)
                Return
            End If
        Next
    End Sub

    Friend Sub RemoveItem(ByVal it As clsBaseComponent)
        ' The list is found from the item's own type and, for holes, from Plated; an item of any
        ' other type is left in place.
        If TypeOf it Is clsComponent Then
            RemoveAt(Components, Array.IndexOf(Components, it))
        ElseIf TypeOf it Is clsHole Then
            If CType(it, clsHole).Plated Then RemoveAt(PlatedHoles, Array.IndexOf(PlatedHoles, it)) Else RemoveAt(NonPlatedHoles, Array.IndexOf(NonPlatedHoles, it))
        ElseIf TypeOf it Is clsKeepout Then
            ' Read, remove and write back, as in AddKeepout.
            Dim a = KeepoutList(CType(it, clsKeepout).TypeCode)
            RemoveAt(a, Array.IndexOf(a, it))
            SetKeepoutList(CType(it, clsKeepout).TypeCode, a)
        End If
    End Sub

    Public Function FindComponent(ByVal name As String, ByVal partNumber As String) As clsComponent
        For i = 0 To nComponents() - 1
            ' Both fields are compared with SameText; the first match wins.
            If SameText(Components(i).Name, name) AndAlso SameText(Components(i).PartNumber, partNumber) Then Return Components(i)
        Next
        Return Nothing
    End Function

    ''' <summary>The component instance with this key (RefDes, else ID, else "#name#index").</summary>
    Public Function FindInstance(ByVal key As String, ByRef comp As clsComponent) As clsInstance
        ' Linear over all components and their instances, so a key shared by two instances
        ' resolves to the first; comp is set to Nothing when none matches.
        For i = 0 To nComponents() - 1
            For j = 0 To Components(i).nInstances - 1
                If SameText(InstKey(Components(i), j), key) Then
                    comp = Components(i)
                    Return Components(i).Instances(j)
                End If
            Next
        Next
        comp = Nothing
        Return Nothing
    End Function

    Friend Shared Function InstKey(ByVal c As clsBaseComponent, ByVal j As Integer) As String
        Dim inst = c.Instances(j)
        If inst.RefDes <> "" Then Return inst.RefDes
        If inst.ID <> "" Then Return inst.ID
        ' The fallback key comes from the position in the list, e.g. the third unnamed instance of
        ' component "C1" gives "#C1#2"; it shifts when an earlier instance is removed.
        Return "#" & c.Name & "#" & j
    End Function

    ''' <summary>Name, else ID, else "#index" (keep-outs are often unnamed).</summary>
    Friend Shared Function ItemKey(ByVal it As clsBaseComponent, ByVal index As Integer) As String
        If it.Name <> "" Then Return it.Name
        ' With index < 0 the ID is returned even when empty; otherwise an unnamed, ID-less item at
        ' index 3 gives "#3".
        If it.ID <> "" OrElse index < 0 Then Return it.ID
        Return "#" & index
    End Function

    Friend Shared Function HoleKey(ByVal h As clsBaseComponent) As String
        If h.ID <> "" Then Return h.ID
        ' Invariant culture keeps the decimal point fixed: Xpos 12.34567 and Ypos 5 give
        ' "12.3457,5"; two ID-less holes within rounding of each other share a key.
        Return Math.Round(h.Xpos, 4).ToString(Globalization.CultureInfo.InvariantCulture) & "," &
               Math.Round(h.Ypos, 4).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    Friend Shared Function FindItem(ByVal a() As clsBaseComponent, ByVal key As String) As Integer
        For i = 0 To Cnt(a) - 1
            ' Returns the first index whose key matches, or -1.
            If SameText(AnyKey(a(i), i), key) Then Return i
        Next
        Return -1
    End Function

    Private Shared Function AnyKey(ByVal it As clsBaseComponent, ByVal i As Integer) As String
        ' Holes are always keyed by HoleKey and all other items by ItemKey with their index, which
        ' is what both FindItem and KeyIndex compare.
        Return If(TypeOf it Is clsHole, HoleKey(it), ItemKey(it, i))
    End Function

    ''' <summary>Key -> index of the items of a list (the first of equal keys).</summary>
    Friend Shared Function KeyIndex(ByVal a() As clsBaseComponent) As Dictionary(Of String, Integer)
        Dim d As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        ' Walking backwards lets the first of equal keys overwrite later ones: keys equal at
        ' indexes 1 and 4 store 4, then 1.
        For i = Cnt(a) - 1 To 0 Step -1
            d(AnyKey(a(i), i)) = i
        Next
        Return d
    End Function

    ''' <summary>Makes the instance with this key equal to src, placed under the component named like
    ''' srcComp (added, or given srcComp's height and outline), or removes it when src is Nothing.</summary>
    Friend Sub SetInstance(ByVal key As String, ByVal src As clsInstance, ByVal srcComp As clsComponent)
        Dim c As clsComponent = Nothing
        ' The old instance is removed first; a component left empty is dropped unless it is the
        ' one src goes under, in which case it is kept and refilled below.
        Dim old = FindInstance(key, c)
        If old IsNot Nothing Then
            c.RemoveInstance(old)
            ' With src Nothing, OrElse stops before srcComp is read, so srcComp may be Nothing
            ' only in that case.
            If c.nInstances = 0 AndAlso (src Is Nothing OrElse Not SameText(c.Name, srcComp.Name) OrElse Not SameText(c.PartNumber, srcComp.PartNumber)) Then RemoveItem(c)
        End If
        If src Is Nothing Then Return
        c = FindComponent(srcComp.Name, srcComp.PartNumber)
        Dim dx, dy As Double
        If c Is Nothing Then
            ' Clean copies srcComp without its instances, so only the new instance ends up under
            ' it.
            c = AddComponent(Clean(srcComp))
        ElseIf Not Near(c.Height, srcComp.Height) OrElse c.Shape.CompareTo(srcComp.Shape, dx, dy) <> 0 Then
            c.Height = srcComp.Height
            c.Shape = DeepCopy(srcComp.Shape)
        End If
        Dim n = Clean(src)
        ' An ID beginning with "#" has the form of the generated InstKey fallback, so it is
        ' cleared rather than stored as a real ID.
        If n.ID.StartsWith("#") Then n.ID = ""
        Push(c.Instances, n)
        ' Clean drops parentComponent, so every instance of c is linked back to c.
        c.LinkInstances()
    End Sub

    ''' <summary>Makes the keep-out with this key in list code equal to src, or removes it.</summary>
    Friend Sub SetKeepout(ByVal code As String, ByVal key As String, ByVal src As clsKeepout)
        Dim a = KeepoutList(code)
        ' key has to be built like FindItem's keys, e.g. "#i" for an unnamed ID-less keep-out;
        ' removing one shifts the "#i" keys of later unnamed entries.
        Dim i = FindItem(a, key)
        If src Is Nothing Then
            If i >= 0 Then RemoveAt(a, i)
        Else
            Dim k = Clean(src)
            If k.ID.StartsWith("#") Then k.ID = ""
            ' Replacing in place keeps the list order and the index keys of the other entries;
            ' src's TypeCode is not checked against code.
            If i >= 0 Then a(i) = k Else Push(a, k)
        End If
        SetKeepoutList(code, a)
    End Sub

    Friend Sub SetHole(ByVal key As String, ByVal plated As Boolean, ByVal src As clsHole)
        ' key is the HoleKey of the hole; the list comes from the plated argument, not from
        ' src.Plated.
        Dim a = If(plated, PlatedHoles, NonPlatedHoles)
        Dim i = FindItem(a, key)
        If src Is Nothing Then
            If i >= 0 Then RemoveAt(a, i)
        ElseIf i >= 0 Then
            a(i) = Clean(src)
        Else
            Push(a, Clean(src))
        End If
        If plated Then PlatedHoles = a Else NonPlatedHoles = a
    End Sub

    ''' <summary>A copy of the board-level data (outline, height, names) without any item.</summary>
    Friend Function Shell() As clsBoard
        ' MemberwiseClone copies references only, so each item list is cleared and Shape and
        ' Properties are deep-copied to keep the shell from sharing them with this board.
        Dim b = CType(MemberwiseClone(), clsBoard)
        b.Components = Nothing : b.NonPlatedHoles = Nothing : b.PlatedHoles = Nothing : b.Vias = Nothing
        b.Traces = Nothing : b.Pads = Nothing : b.FilledAreas = Nothing : b.Notes = Nothing : b.Instances = Nothing
        For Each c In KeepoutCodes
            b.SetKeepoutList(c, Nothing)
        Next
        b.Shape = DeepCopy(Shape) : b.Properties = DeepCopy(Properties)
        Return b
    End Function

    ''' <summary>A copy with compare/revision marks cleared (for data taken from results or another board).</summary>
    Friend Shared Function Clean(Of T)(ByVal o As T) As T
        ' a component is copied without its instances, an instance without its parent
        Dim srcComp = TryCast(o, clsComponent), srcInst = TryCast(o, clsInstance)
        ' Instances and parentComponent are detached from the source during the copy, so the copy
        ' carries neither; keep-outs and holes keep their instances.
        Dim insts = If(srcComp Is Nothing, Nothing, srcComp.Instances)
        Dim parent = If(srcInst Is Nothing, Nothing, srcInst.parentComponent)
        If srcComp IsNot Nothing Then srcComp.Instances = Nothing
        If srcInst IsNot Nothing Then srcInst.parentComponent = Nothing
        Dim c As T
        Try
            c = DeepCopy(o)
        Finally
            If srcComp IsNot Nothing Then srcComp.Instances = insts
            If srcInst IsNot Nothing Then srcInst.parentComponent = parent
        End Try
        Dim b = TryCast(c, clsBaseComponent)
        If b IsNot Nothing Then
            ' The item's filter mark, a hole's own change state and the marks of every copied
            ' instance are reset.
            b.IsFilteredOut = False
            If TypeOf b Is clsHole Then CType(b, clsHole).Changed = 0
            For i = 0 To b.nInstances - 1
                CleanInstance(b.Instances(i))
            Next
        End If
        Dim inst = TryCast(c, clsInstance)
        If inst IsNot Nothing Then CleanInstance(inst)
        Return c
    End Function

    Private Shared Sub CleanInstance(ByVal i As clsInstance)
        ' dLocation gets a new clsLocation, so the cleaned instance shares none with the source.
        i.Changed = 0 : i.Status = 0 : i.IsFilteredOut = False : i.dLocation = New clsLocation
    End Sub

    ''' <summary>Sets IsFilteredOut on every item from the rules (Nothing = no rules).</summary>
    Public Sub ApplyRules(ByVal rules As clsRules)
        Dim items = FilterableItems()
        ' All filter marks are cleared first, so Nothing for rules leaves every filterable item
        ' shown.
        For Each it In items
            it.IsFilteredOut = False
        Next
        If rules Is Nothing Then Return
        For r = 0 To rules.nRules - 1
            Dim rule = rules.Rules(r)
            For Each it In items
                ' An item is filtered when any rule both addresses and matches it; once filtered
                ' it is not tested again by later rules.
                If Not it.IsFilteredOut AndAlso rule.Addresses(it) AndAlso rule.Matches(it) Then it.IsFilteredOut = True
            Next
        Next
    End Sub
End Class
