Imports System.Xml.Serialization

''' <summary>The board data: Boards(0) always exists (a dummy until a board is read); nBoards tells
''' how many boards are really held (0 in a compare result without differences).</summary>
<Serializable>
Public Class clsUDTDEF
    Public Boards() As clsBoard = {New clsBoard}
    Public nBoards As Integer
    Public Layers() As clsLayer

    Public ReadOnly Property nLayers As Integer
        Get
            Return Cnt(Layers)
        End Get
    End Property

    Public ReadOnly Property nVisibleLayers As Integer
        Get
            Dim n = 0
            For i = 0 To nLayers - 1
                If Layers(i).visible Then n += 1
            Next
            Return n
        End Get
    End Property

    ''' <summary>Z of the top face of layer i, the bottom of the stack being at 0.</summary>
    Public Function LayerZmax(ByVal i As Integer) As Double
        Dim z As Double = 0
        For j = i To nLayers - 1
            z += Layers(j).height
        Next
        Return z
    End Function

    ''' <summary>Boards(0) for the first board, a new one after that.</summary>
    Public Function NewBoard(Optional ByVal name As String = "") As clsBoard
        If nBoards > 0 Then Push(Boards, New clsBoard)
        nBoards += 1
        Boards(nBoards - 1).Name = name
        Return Boards(nBoards - 1)
    End Function

    Public Function AddLayer(ByVal name As String, ByVal type As clsLayer.layerType, ByVal height As Double) As clsLayer
        Dim l As New clsLayer With {.name = name, .type = type, .height = height}
        Push(Layers, l)
        Return l
    End Function

    Public Function CopyOf() As clsUDTDEF
        Return DeepCopy(Me)
    End Function

    ''' <summary>Restores instance back-references (not kept in the XML).</summary>
    Friend Sub Relink()
        For Each b In Boards
            b.LinkInstances()
            For Each it In b.FilterableItems()
                it.LinkInstances()
            Next
        Next
    End Sub

    ''' <summary>Applies a compare result or change revision (absolute target states) to this data.</summary>
    Friend Sub ApplyChanges(ByVal d As clsUDTDEF)
        For i = 0 To d.nLayers - 1
            Dim l = d.Layers(i)
            Dim j = LayerIndex(l.name)
            If l.Changed = clsInstance.InstanceChanged.Removed Then
                If j >= 0 Then RemoveAt(Layers, j)
            ElseIf j >= 0 Then
                Layers(j).height = l.height
            Else
                Push(Layers, clsBoard.Clean(l))
                Layers(nLayers - 1).Changed = 0
            End If
        Next
        If d.nBoards = 0 Then Return
        If nBoards = 0 Then nBoards = 1
        Dim t = Boards(0), s = d.Boards(0)
        If s.nInstances > 0 Then
            If (s.Instances(0).Changed And clsInstance.InstanceChanged.Changed) <> 0 Then
                t.Shape = DeepCopy(s.Shape)
                If t.nInstances > 0 Then t.Instances(0).CopyPlaceFrom(s.Instances(0))
            End If
            If (s.Instances(0).Changed And clsInstance.InstanceChanged.HeightChanged) <> 0 Then t.Height = s.Height
        End If
        For Each holes In {s.NonPlatedHoles, s.PlatedHoles}
            For Each h In If(holes, New clsHole() {})
                t.SetHole(clsBoard.HoleKey(h), h.Plated, If(h.Changed = clsInstance.InstanceChanged.Removed, Nothing, h))
            Next
        Next
        For Each code In clsBoard.KeepoutCodes
            Dim a = s.KeepoutList(code)
            For i = 0 To Cnt(a) - 1
                Dim removed = a(i).nInstances > 0 AndAlso (a(i).Instances(0).Changed And clsInstance.InstanceChanged.Removed) <> 0
                t.SetKeepout(code, clsBoard.ItemKey(a(i), i), If(removed, Nothing, a(i)))
            Next
        Next
        For i = 0 To s.nComponents() - 1
            Dim c = s.Components(i)
            For j = 0 To c.nInstances - 1
                t.SetInstance(clsBoard.InstKey(c, j), If(c.Instances(j).Changed = clsInstance.InstanceChanged.Removed, Nothing, c.Instances(j)), c)
            Next
        Next
    End Sub

    ''' <summary>Puts the items of change d back as they are in before (removing those before lacks).</summary>
    Friend Sub RestoreItems(ByVal d As clsUDTDEF, ByVal before As clsUDTDEF)
        Dim t = Boards(0), s = d.Boards(0), b = before.Boards(0)
        For Each holes In {s.NonPlatedHoles, s.PlatedHoles}
            For Each h In If(holes, New clsHole() {})
                Dim a = If(h.Plated, b.PlatedHoles, b.NonPlatedHoles), i = clsBoard.FindItem(a, clsBoard.HoleKey(h))
                t.SetHole(clsBoard.HoleKey(h), h.Plated, If(i >= 0, a(i), Nothing))
            Next
        Next
        For Each code In clsBoard.KeepoutCodes
            Dim a = s.KeepoutList(code), o = b.KeepoutList(code)
            For i = 0 To Cnt(a) - 1
                Dim key = clsBoard.ItemKey(a(i), i), j = clsBoard.FindItem(o, key)
                t.SetKeepout(code, key, If(j >= 0, o(j), Nothing))
            Next
        Next
        For i = 0 To s.nComponents() - 1
            For j = 0 To s.Components(i).nInstances - 1
                Dim key = clsBoard.InstKey(s.Components(i), j), c As clsComponent = Nothing
                t.SetInstance(key, b.FindInstance(key, c), c)
            Next
        Next
    End Sub

    Friend Function LayerIndex(ByVal name As String) As Integer
        For i = 0 To nLayers - 1
            If SameText(Layers(i).name, name) Then Return i
        Next
        Return -1
    End Function
End Class

''' <summary>One step of the ECAD/MCAD exchange: a full board (first revision) or a set of changes
''' (later revisions, in the form of a compare result).</summary>
<Serializable>
Public Class clsRevision
    Public Enum RevisionStatus
        None = 0
        Changed = 1
        Pending = 2
        rvsRebuild = 3
        REV_CURRENT = 4
        Rejected = 5
    End Enum

    Public Enum RevisionOwner
        eECAD = 0
        roSldWks = 1
    End Enum

    Public objECAD As New clsUDTDEF
    Public Owner As RevisionOwner
    Public Status As RevisionStatus
    Public synchronised As Boolean
    Public ECADFilePath As String = ""
    Public ECADLibraryFilePath As String = ""
    Public EDMDChangeFile As String = ""
    Public EDMDChangedBy As String = ""
    Public EDMDChangedDate As Date
    Public EDMDChangeSystem As String = ""
    ''' <summary>The current data as it was before this revision was applied (for UndoChange).</summary>
    Public UndoData As clsUDTDEF

    Public Function GetRevisionStatus() As RevisionStatus
        Return Status
    End Function

    ''' <summary>With resetInstances and status None the instances' accept/reject marks are cleared too.</summary>
    Public Sub SetRevisionStatus(ByVal status As RevisionStatus, ByVal resetInstances As Boolean)
        Me.Status = status
        If resetInstances AndAlso status = RevisionStatus.None Then SetInstanceStatus(clsInstance.RevisionStatus.None)
    End Sub

    Friend Sub SetInstanceStatus(ByVal s As clsInstance.RevisionStatus)
        For Each b In objECAD.Boards
            For Each i In If(b.GetAllInstances(), New clsInstance() {})
                i.Status = s
            Next
        Next
    End Sub

    ''' <summary>A deep copy; without instances it keeps the board-level data but no components,
    ''' holes or keep-outs (AddInstance brings them back with their instances).</summary>
    Public Function CopyOf(Optional ByVal copyInstances As Boolean = True) As clsRevision
        Dim r = DeepCopy(Me)
        If Not copyInstances Then
            For Each b In r.objECAD.Boards
                b.Components = Nothing : b.NonPlatedHoles = Nothing : b.PlatedHoles = Nothing
                For Each c In clsBoard.KeepoutCodes
                    b.SetKeepoutList(c, Nothing)
                Next
            Next
        End If
        Return r
    End Function
End Class

<Serializable>
Public Class clsSelectedItem
    ''' <summary>Below 2 the latest data; from 2 on Revisions(revisionID - 2).</summary>
    Public revisionID As Integer
    ''' <summary>Node code: ID, RV, BO/BD, CO, NH, PH, CK, RK, VK, TK, PK, SK, HK, SM, CI, RI, CG, OO, TR, PD, FA, VA, NN, LY.</summary>
    Public nodeType As String = ""
    ''' <summary>1-based item index in its list; 0 = the node itself.</summary>
    Public cptID As Integer
    ''' <summary>1-based instance index; 0 = the item itself.</summary>
    Public instID As Integer
    Public extrudeID As Integer
End Class

''' <summary>One open board file: its revisions, the current data (latest / objECAD), file facts,
''' the build stage and the tree/preview selection.</summary>
<Serializable>
Public Class clsECADRevisions
    ''' <summary>Every EDMD value is at least EDMD120 (the revision tree depends on that).</summary>
    Public Enum eSourceFormat
        UDT = 0
        IDF20 = 1
        IDF30 = 2
        IDF40 = 3
        PADS = 4
        EDMD120 = 5
        EDMD200 = 6
        EDMD300 = 7
    End Enum

    ''' <summary>0 idle, 1 building/comparing, 2 board only, 3 cancelled, 4 cancelled by the visibility filter.</summary>
    Public Enum eBuildStage As Byte
        Idle = 0
        BuildCAD = 1
        DoBoardOnly = 2
        Cancelling = 3
        BuildCancelledByVisFilter = 4
        Saved = 5
    End Enum

    Public SourceFormat As eSourceFormat
    Public SourceAppName As String = ""
    Public SourceAppVersion As String = ""
    Public BoardName As String = ""
    Public ECADFilePath As String = ""
    Public MCADNativeFilePath As String = ""
    ''' <summary>The current data; objECAD is latest.objECAD.</summary>
    Public latest As New clsRevision
    Public Revisions() As clsRevision
    <XmlIgnore> Public BuildStage As eBuildStage
    <XmlIgnore> Public SelectedItems() As clsSelectedItem

    <XmlIgnore>
    Public Property objECAD As clsUDTDEF
        Get
            Return latest.objECAD
        End Get
        Set(ByVal value As clsUDTDEF)
            latest.objECAD = value
        End Set
    End Property

    Public ReadOnly Property nRevisions As Integer
        Get
            Return Cnt(Revisions)
        End Get
    End Property

    Public ReadOnly Property nSelectedItems As Integer
        Get
            Return Cnt(SelectedItems)
        End Get
    End Property

    Public Sub AddSelectedItem(ByVal revisionID As Integer, ByVal nodeType As String, ByVal cptID As Integer, ByVal instID As Integer, ByVal extrudeID As Integer)
        Push(SelectedItems, New clsSelectedItem With {.revisionID = revisionID, .nodeType = nodeType, .cptID = cptID, .instID = instID, .extrudeID = extrudeID})
    End Sub

    Public Sub ClearSelectedItems()
        SelectedItems = Nothing
    End Sub

    ''' <summary>The first revision shares the current data (readers fill it); a later one starts empty
    ''' and is filled with changes.</summary>
    Public Function AddRevision() As clsRevision
        Dim r As New clsRevision
        If nRevisions = 0 Then r.objECAD = objECAD
        AddExistingRevision(r)
        Return r
    End Function

    Public Sub AddExistingRevision(ByVal rev As clsRevision)
        ' Once there is a history, the first revision keeps its own snapshot of the data.
        If nRevisions = 1 AndAlso Revisions(0).objECAD Is objECAD Then Revisions(0).objECAD = objECAD.CopyOf()
        Push(Revisions, rev)
    End Sub

    Public Function GetRevisionPosition(ByVal rev As clsRevision) As Integer
        Return If(Revisions Is Nothing, -1, Array.IndexOf(Revisions, rev))
    End Function

    ''' <summary>Accepts (marks every instance Accepted, and with applyToData applies the changes to the
    ''' current data) or rejects a revision. An accepted revision becomes Pending with pending, else
    ''' Changed (an ECAD-owned one then waits for the CAD build). A decision on an ECAD revision is still
    ''' to be answered to ECAD unless markSynchronised.</summary>
    Public Sub AcceptRejectRevision(ByVal index As Integer, ByVal accept As Boolean, ByVal applyToData As Boolean,
                                    ByVal markSynchronised As Boolean, ByVal pending As Boolean, ByVal unused As Boolean)
        Dim r = Revisions(index)
        If accept Then
            If applyToData AndAlso index > 0 Then
                r.UndoData = objECAD.CopyOf()
                objECAD.ApplyChanges(r.objECAD)
            End If
            r.Status = If(pending, clsRevision.RevisionStatus.Pending, clsRevision.RevisionStatus.Changed)
            r.SetInstanceStatus(clsInstance.RevisionStatus.Accepted)
        Else
            ' A revision already in the data (held back from an accepted change) is taken out of it.
            If applyToData AndAlso r.UndoData IsNot Nothing Then objECAD.RestoreItems(r.objECAD, r.UndoData)
            r.Status = clsRevision.RevisionStatus.Rejected
            r.SetInstanceStatus(clsInstance.RevisionStatus.Rejected)
        End If
        If markSynchronised Then
            r.synchronised = True
        ElseIf r.Owner = clsRevision.RevisionOwner.eECAD Then
            r.synchronised = False
        End If
    End Sub

    ''' <summary>Returns a revision to undecided; unless keepData, the current data goes back to what it
    ''' was before the decision.</summary>
    Public Sub UndoChange(ByVal index As Integer, ByVal keepData As Boolean)
        Dim r = Revisions(index)
        If r.Status = clsRevision.RevisionStatus.Rejected AndAlso r.UndoData IsNot Nothing Then
            ' a revision rejected out of the data goes back in, to be decided again
            If Not keepData Then objECAD.ApplyChanges(r.objECAD)
        Else
            If Not keepData AndAlso r.UndoData IsNot Nothing Then
                objECAD = r.UndoData
                objECAD.Relink()
            End If
            r.UndoData = Nothing
        End If
        r.SetRevisionStatus(clsRevision.RevisionStatus.None, True)
    End Sub

    ''' <summary>After a CAD build or update: Pending revisions and accepted ECAD revisions become current.</summary>
    Public Sub AcceptPendingChanges()
        For Each r In If(Revisions, New clsRevision() {})
            If r.Status = clsRevision.RevisionStatus.Pending OrElse (r.Status = clsRevision.RevisionStatus.Changed AndAlso r.Owner = clsRevision.RevisionOwner.eECAD) Then r.Status = clsRevision.RevisionStatus.REV_CURRENT
        Next
    End Sub

    Public Function AnyChangesOfType(ByVal status As clsRevision.RevisionStatus, Optional ByVal owner As clsRevision.RevisionOwner? = Nothing) As Boolean
        For Each r In If(Revisions, New clsRevision() {})
            If r.Status = status AndAlso (Not owner.HasValue OrElse r.Owner = owner.Value) Then Return True
        Next
        Return False
    End Function

    ''' <summary>True when a revision has not been sent to ECAD yet.</summary>
    Public Function ReadyToSync() As Boolean
        For Each r In If(Revisions, New clsRevision() {})
            If Not r.synchronised Then Return True
        Next
        Return False
    End Function

    ''' <summary>After reading XML: instance back-references, and a lone first revision written
    ''' without data (clsSerializer) sharing the current data again.</summary>
    Friend Sub Relink()
        objECAD.Relink()
        For Each r In If(Revisions, New clsRevision() {})
            r.objECAD.Relink()
            If r.UndoData IsNot Nothing Then r.UndoData.Relink()
        Next
        Dim r0 = If(nRevisions = 1, Revisions(0).objECAD, Nothing)
        If r0 IsNot Nothing AndAlso r0.nBoards = 0 AndAlso r0.nLayers = 0 Then Revisions(0).objECAD = objECAD
    End Sub
End Class

<Serializable>
Public Class clsHolesInfo
    Public CircuitWorksFeatureName As String = ""
    Public userDefinedName As String = ""
End Class

''' <summary>User names given to holes in CAD.</summary>
<Serializable>
Public Class clsHolesList
    Public listNonPlatedHoles As New List(Of clsHolesInfo)
    Public listPlatedHoles As New List(Of clsHolesInfo)
End Class

''' <summary>A problem found by a reader or writer (code ERn = n); severity Critical discards the data.</summary>
<Serializable>
Public Class clsImportError
    Public Enum enumCodes
        ER1_PROGRAM_ABORTED = 1
        ER2_NO_DATA = 2
        ER3_UNMATCHABLE_OUTLINE = 3
        ER4_UNROTATABLE_GEOMETRY = 4
        ER5_UNMIRRORABLE_GEOMETRY = 5
        ER6_UNIDENTIFIED_GEOMETRY = 6
        ER7_NO_MODELS = 7
        ER8_NO_BOARD_MODEL = 8
        ER9_NO_PART_MODELS = 9
        ER10_NO_PARTS = 10
        ER11_BOARD_IDENTIFIED_BUT_ECAD_NOT = 11
        ER12_BOARD_IDENTIFIED_BUT_LIB_NOT = 12
        ER13_COMPONENT_IDENTIFIED_BUT_ECAD_NOT = 13
        ER14_DEVICE_TYPE_NOT_FOUND = 14
        ER15_PROTOTYPICAL_PART_ERROR = 15
        ER16_CELL_ERROR = 16
        ER17_UNMIRRORABLE_AND_UNROTATABLE_GEOMETRY = 17
        ER18_BOARD_NOT_IN_IDF = 18
        ER19_MATERIAL_CODE_NOT_HANDLED_RULE_1 = 19
        ER20_MATERIAL_CODE_NOT_HANDLED_RULE_2 = 20
        ER21_MULTIPLE_MATERIAL_CODES_FOUND_RULE_2 = 21
        ER22_MULTIPLE_MATERIAL_CODES_FOUND = 22
        ER23_COMPOUND_CIRCUIT_NOT_PROCESSED = 23
        ER24_COMPOUND_CIRCUIT_HAS_RULE = 24
        ER25_MORE_THAN_ONE_RULE_AVAILABLE = 25
        ER26_MORE_THAN_ONE_RULE_AVAILABLE_SEVERE = 26
        ER27_NO_RULES_AVAILABLE = 27
        ER28_MATERIAL_CODE_NO_MODEL_DEF = 28
        ER29_ROTATION_BY_USER_BLOCKED = 29
        ER30_UNEXPECTED_ERROR = 30
        ER31_NO_PURE_SHAPES = 31
        ER32_PURE_SHAPES_NO_GOOD_MATCH = 32
        ER33_NO_RULES_FOUND_PURE_SHAPE = 33
        ER34_NO_VALID_DEVICE_TYPES = 34
        ER35_MULTIPLE_GEOS_WITHIN_GRAPHIC_BLOCK = 35
        enumFilletRadiusCleaned = 36
        enumLineTypeAdded = 37
        enumFilletRadiusInit = 38
        enumNoSketchPSpline = 39
        enumNoAuxilliaryFeatureFound = 40
        ER50_MISSING_CELL_SHEET = 50
        ER51_MISSING_CELL_SHEET_ROW = 51
        ER52_CELL_SKIPPED_ROW_FLAGGED = 52
        ER53_CELL_SKIPPED_DUPLICATE_REFDES = 53
    End Enum

    Public Enum enumSeverity
        Information = 0
        Warning = 1
        Critical = 2
    End Enum

    Public ErrorCode As enumCodes
    Public ErrorSeverity As enumSeverity
    ''' <summary>Line number in the board (or library) file, 0 if none.</summary>
    Public ErrorLine As Long
    Public ErrorString As String = ""
    Public ErrorString2 As String = ""

    ''' <summary>Appends an error to errs (which may be Nothing).</summary>
    Public Shared Sub AddError(ByRef errs() As clsImportError, ByVal code As enumCodes, ByVal severity As enumSeverity,
                               ByVal line As Long, ByVal text As String, Optional ByVal text2 As String = "")
        Push(errs, New clsImportError With {.ErrorCode = code, .ErrorSeverity = severity, .ErrorLine = line, .ErrorString = text, .ErrorString2 = text2})
    End Sub
End Class
