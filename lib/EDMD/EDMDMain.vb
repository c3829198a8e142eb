Imports IC = cwUDTDEF.clsInstance.InstanceChanged

Namespace EDMD
    ''' <summary>One EDMD (ProSTEP iViP PSI 5, IDX) message: a baseline ("New", SendInformation) or a
    ''' change proposal ("Change") or answer ("Response", SendChanges). Load reads a file's header,
    ''' type and changes; ToUDTAll turns it into a board, or into a new revision of an open set;
    ''' FromUDT and GetRevisionsToBeSaved build messages from the model and Save writes them.
    ''' Lengths in the model are mm; items are keyed by their EDMD identifier (the model's ID).</summary>
    Partial Public Class EDMDMain
        Inherits EDMDBase

        Public fileName As String = ""
        ''' <summary>The .idz archive the message was read from or written to, else "".</summary>
        Public idzFileName As String = ""
        ''' <summary>"New" (baseline), "Change" or "Response".</summary>
        Public MessageType As String = "New"
        Public dataset As New EDMDDataSet
        Public boardInfo As New EDMDBoardInfo
        Friend mChanges As EDMDChanges
        ''' <summary>The board data of the message (read from Doc on first use).</summary>
        Friend Data As clsUDTDEF
        Friend Doc As XDocument
        Friend Units As UnitsEnum
        Friend Delim As String = "."
        Friend Rotate As Boolean
        Friend Schema As Namespaces.EDMDSchemaVersion
        ''' <summary>The MCAD document recorded by SetExternalLocation.</summary>
        Friend NativeFile As String = ""
        Friend Const NativeKey As String = "MCAD_NATIVE_FILE"

        ''' <summary>The changes of a Change or Response message; Nothing for a baseline.</summary>
        Public ReadOnly Property changes As EDMDChanges
            Get
                Return mChanges
            End Get
        End Property

        ''' <summary>The changes to send (the ticked ones); a baseline keeps none.</summary>
        Public Sub SetChanges(ByVal list() As EDMDAbstractChange)
            If MessageType = "New" Then Return
            mChanges = NewChanges()
            If list IsNot Nothing Then mChanges.Items.AddRange(list.Where(Function(c) c IsNot Nothing).Distinct())
        End Sub

#Region "What EDMD3X changes"
        Friend Overridable Function NewChange() As EDMDAbstractChange
            Return New EDMDAbstractChange
        End Function

        Friend Overridable Function NewChanges() As EDMDChanges
            Return New EDMDChanges
        End Function

        Friend Overridable Function SchemaFor(ByVal version As Byte) As Namespaces.EDMDSchemaVersion
            Return CType(Math.Min(CInt(version), 2), Namespaces.EDMDSchemaVersion)
        End Function

        Friend Overridable ReadOnly Property Format As clsECADRevisions.eSourceFormat
            Get
                ' the IDX version read: schema 1.0 is IDX 1.2, 1.2 is IDX 2.0 (EDMD)
                Return If(Schema = Namespaces.EDMDSchemaVersion.OneZero, clsECADRevisions.eSourceFormat.EDMD120, clsECADRevisions.eSourceFormat.EDMD200)
            End Get
        End Property
#End Region

#Region "Shared API"
        ''' <summary>Reads a message's header, type, board name and changes; Nothing (with a critical
        ''' entry in errors) when the file cannot be read. errors stays Nothing when all went well.</summary>
        Public Shared Function Load(ByVal fileIn As String, ByVal decimalDelimiter As String, ByRef errors() As clsImportError) As EDMDMain
            Return LoadAs(Of EDMDMain)(fileIn, decimalDelimiter, errors)
        End Function

        ''' <summary>A baseline becomes a new revision set. A Change or Response with an open set
        ''' (existing) becomes a new revision of it, each instance with its change and accept or
        ''' reject; the set is returned. main is the loaded message (read again when Nothing).</summary>
        Public Shared Function ToUDTAll(ByVal fileIn As String, ByVal decimalDelimiter As String, ByRef errors() As clsImportError,
                                        ByVal main As EDMDMain, ByVal rotate As Boolean, ByVal existing As clsECADRevisions) As clsECADRevisions
            If main Is Nothing Then main = Load(fileIn, decimalDelimiter, errors)
            Return If(main Is Nothing, Nothing, main.ToRevisions(rotate, existing, errors))
        End Function

        ''' <summary>A baseline of the current data (revisionIndex -1) or a message of one revision.</summary>
        Public Shared Function FromUDT(ByVal boardName As String, ByVal revs As clsECADRevisions, ByVal revisionIndex As Integer,
                                       ByVal units As UnitsEnum, ByVal angUnits As AngularUnitsEnum, ByVal creatorSystem As String,
                                       ByVal version As Byte, ByVal decimalDelimiter As String, ByVal rotate As Boolean) As EDMDMain
            Return Build(Of EDMDMain)(revs, revisionIndex, units, creatorSystem, version, decimalDelimiter, rotate, boardName)
        End Function

        ''' <summary>The unsynchronised revisions and, index by index, their messages (revision 0 a
        ''' baseline, later MCAD revisions changes, decided ECAD revisions responses), named
        ''' MCAD_&lt;Baseline|Change|Response&gt;_&lt;yyyyMMdd_HHmmss&gt;_&lt;revision&gt;&lt;ext&gt; in the
        ''' board's folder under sharedFolder. Nothing when there is nothing to send.</summary>
        Public Shared Function GetRevisionsToBeSaved(ByVal sharedFolder As String, ByVal ext As String, ByVal revs As clsECADRevisions,
                                                     ByVal units As UnitsEnum, ByVal angUnits As AngularUnitsEnum, ByVal version As Byte,
                                                     ByVal decimalDelimiter As String, ByVal rotate As Boolean, ByRef messages() As EDMDMain) As clsRevision()
            Return RevisionsCore(sharedFolder, ext, revs, units, version, decimalDelimiter, rotate, messages)
        End Function

        Public Shared Function IsEDMDFile(ByVal fileIn As String) As Boolean
            Return Not String.IsNullOrEmpty(fileIn) AndAlso File.Exists(fileIn) AndAlso
                SendInformation.GetEDMDVersion(fileIn) <> Namespaces.EDMDSchemaVersion.Unknown
        End Function

        ''' <summary>Records the MCAD document in the file (a user property of the board item, else of
        ''' the first item); an existing entry is replaced only with overwrite.</summary>
        Public Shared Sub SetExternalLocation(ByVal ecadFile As String, ByVal mcadDocument As String, ByVal overwrite As Boolean, ByVal decimalDelimiter As String)
            Try
                Dim doc = ReadDoc(ecadFile)
                Dim items = Kids(Kid(doc.Root, "Body"), "Item").ToList()
                Dim target = If(items.FirstOrDefault(Function(i) Geo(i) = "BOARD_OUTLINE"), items.FirstOrDefault())
                If target Is Nothing Then Return
                Dim p = Kids(target, "UserProperty").FirstOrDefault(Function(u) Txt(u, "Key") = NativeKey)
                If p IsNot Nothing AndAlso Not overwrite Then Return
                If p IsNot Nothing Then p.Remove()
                target.Add(New EDMDWriter(Namespaces.VersionOf(doc.Root.Name.NamespaceName)).UserProp(NativeKey, mcadDocument))
                WriteDoc(doc, ecadFile)
            Catch ex As Exception
                ' best effort: the file stays as it was
            End Try
        End Sub

        ''' <summary>No option renames message files for display, so names are shown as stored.</summary>
        Public Shared ReadOnly Property AppendEDMDFiles As Boolean
            Get
                Return False
            End Get
        End Property

        Public Shared Function GetFilenameFromOptions(ByVal fileIn As String) As String
            Return fileIn
        End Function
#End Region

        ''' <summary>Writes the message (zipped when the name ends in .idz): a baseline (full data,
        ''' SendInformation) with baseline or when it holds no changes, else the changes.
        ''' isMessage and overwrite are the callers' sync/export flags; both paths write the same.</summary>
        Public Function Save(ByVal fileIn As String, ByVal baseline As Boolean, ByVal isMessage As Boolean, ByVal version As Byte,
                             ByVal decimalDelimiter As String, ByVal overwrite As Boolean) As Boolean
            Try
                Delim = NzDelim(decimalDelimiter)
                Schema = SchemaFor(version)
                Dim errs() As clsImportError = Nothing
                Dim doc = New EDMDWriter(Me).Document(GetData(errs), baseline OrElse mChanges Is Nothing)
                WriteDoc(doc, fileIn)
                fileName = fileIn
                idzFileName = If(IsIdz(fileIn), fileIn, "")
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Friend Shared Function NzDelim(ByVal d As String) As String
            Return If(String.IsNullOrEmpty(d), ".", d)
        End Function

#Region "Building messages from the model"
        Friend Shared Function RevisionsCore(Of T As {EDMDMain, New})(ByVal sharedFolder As String, ByVal ext As String, ByVal revs As clsECADRevisions,
                                                                      ByVal units As UnitsEnum, ByVal version As Byte, ByVal delim As String,
                                                                      ByVal rotate As Boolean, ByRef messages() As T) As clsRevision()
            messages = Nothing
            If revs Is Nothing OrElse String.IsNullOrEmpty(sharedFolder) Then Return Nothing
            If Not ext.StartsWith(".") Then ext = "." & ext
            Dim folder = BoardFolder(sharedFolder, revs)
            Dim out As New List(Of clsRevision), msgs As New List(Of T)
            For i = 0 To revs.nRevisions - 1
                If revs.Revisions(i).synchronised OrElse KindOf(revs, i) = "" Then Continue For
                Dim m = Build(Of T)(revs, i, units, "MCADSYSTEM", version, delim, rotate, revs.BoardName)
                Dim stem = Path.Combine(folder, "MCAD_" & If(m.MessageType = "New", "Baseline", m.MessageType) & "_" & Date.Now.ToString("yyyyMMdd_HHmmss", Inv) & "_" & i)
                m.fileName = stem & ext
                Dim n = 1
                While File.Exists(m.fileName) OrElse msgs.Any(Function(x) x.fileName = m.fileName)
                    m.fileName = stem & "_" & n & ext : n += 1
                End While
                m.idzFileName = If(IsIdz(m.fileName), m.fileName, "")
                out.Add(revs.Revisions(i)) : msgs.Add(m)
            Next
            If out.Count = 0 Then Return Nothing
            messages = msgs.ToArray()
            Return out.ToArray()
        End Function

        ''' <summary>The folder of the set's files when it lies directly under the shared folder, else
        ''' sharedFolder\&lt;board name&gt;.</summary>
        Private Shared Function BoardFolder(ByVal sharedFolder As String, ByVal revs As clsECADRevisions) As String
            Dim root = Path.GetFullPath(sharedFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
            For Each p In {revs.ECADFilePath, If(revs.nRevisions > 0, revs.Revisions(0).ECADFilePath, "")}
                If String.IsNullOrEmpty(p) Then Continue For
                Dim d = Path.GetDirectoryName(Path.GetFullPath(p))
                If String.Equals(Path.GetDirectoryName(d), root, StringComparison.OrdinalIgnoreCase) Then Return d
            Next
            Dim name = If(revs.BoardName <> "", revs.BoardName, revs.objECAD.Boards(0).Name)
            If name.IndexOfAny({"\"c, "/"c}) >= 0 Then name = Path.GetFileNameWithoutExtension(name)
            For Each c In Path.GetInvalidFileNameChars()
                name = name.Replace(c, "_"c)
            Next
            Return Path.Combine(root, If(name = "", "Board", name))
        End Function

        ''' <summary>"New" for revision 0 (or the current data), "Change" for an MCAD revision not rejected,
        ''' "Response" for a decided ECAD revision, "" when there is nothing to send.</summary>
        Private Shared Function KindOf(ByVal revs As clsECADRevisions, ByVal i As Integer) As String
            If i <= 0 OrElse i >= revs.nRevisions Then Return "New"
            Dim r = revs.Revisions(i)
            If r.Owner = clsRevision.RevisionOwner.roSldWks Then Return If(r.Status = clsRevision.RevisionStatus.Rejected, "", "Change")
            Return If(r.Status = clsRevision.RevisionStatus.None, "", "Response")
        End Function

        Friend Shared Function Build(Of T As {EDMDMain, New})(ByVal revs As clsECADRevisions, ByVal index As Integer, ByVal units As UnitsEnum,
                                                             ByVal creatorSystem As String, ByVal version As Byte, ByVal delim As String,
                                                             ByVal rotate As Boolean, ByVal boardName As String) As T
            Dim m As New T With {.Units = units, .Delim = NzDelim(delim), .Rotate = rotate}
            m.Schema = m.SchemaFor(version)
            With m.dataset.Header
                .Creator = Environment.UserName : .CreatorSystem = If(creatorSystem, "")
                .GlobalUnitLength = UnitNames(units) : .CreationDateTime = Date.Now : .ModifiedDateTime = .CreationDateTime
            End With
            m.boardInfo.boardName = If(boardName, "")
            If revs Is Nothing Then
                m.Data = New clsUDTDEF
                Return m
            End If
            m.NativeFile = revs.MCADNativeFilePath
            Dim r = If(index >= 0 AndAlso index < revs.nRevisions, revs.Revisions(index), Nothing)
            m.MessageType = KindOf(revs, index)
            If m.MessageType = "" Then m.MessageType = If(r.Owner = clsRevision.RevisionOwner.eECAD, "Response", "Change")
            m.Data = If(r Is Nothing, revs.objECAD, r.objECAD)
            Dim cur = revs.objECAD.Boards(0), b = m.Data.Boards(0)
            If m.MessageType = "New" Then
                For Each o In Objects(b, False)
                    EnsureId(o, cur)
                Next
                Return m
            End If
            m.mChanges = m.NewChanges()
            For Each o In Objects(b, True)
                Dim st = StateOf(o)
                Dim f As IC = st.Changed Or If(TypeOf o Is clsHole, CType(o, clsHole).Changed, IC.NoChange)
                Dim c = m.mChanges.FindAbstractChangeByIdentifier(EnsureId(o, cur))
                If c Is Nothing Then
                    c = m.NewChange()
                    c.Source = o : c.Identifier = IdOf(o) : c.ChangeType = 0
                    c.SetDescription(If(m.MessageType = "Response", st.EDMDResponseNote, st.EDMDChangeNote))
                    If m.MessageType = "Response" Then
                        c.IsAccepted = If(st.Status = clsInstance.RevisionStatus.None, r.Status <> clsRevision.RevisionStatus.Rejected, st.Status = clsInstance.RevisionStatus.Accepted)
                    End If
                    m.mChanges.Items.Add(c)
                End If
                ' compare results list one entry per kind of change of an item: merged into one change
                c.ChangeType = If((f And IC.Added) <> 0, IC.Added, If((f And IC.Removed) <> 0, IC.Removed, If(c.ChangeType = 0, IC.Changed, c.ChangeType)))
                c.AttributeChanged = c.AttributeChanged OrElse (f And (IC.HeightChanged Or IC.Configuration Or IC.Geometry Or IC.FLAGGED)) <> 0
            Next
            Return m
        End Function

        ''' <summary>The items of a board: with changedOnly the board only when it carries a change and no
        ''' vias (the model records no via changes).</summary>
        Friend Shared Function Objects(ByVal b As clsBoard, ByVal changedOnly As Boolean) As List(Of Object)
            Dim l As New List(Of Object)
            If Not changedOnly OrElse (b.nInstances > 0 AndAlso b.Instances(0).Changed <> 0) Then l.Add(b)
            For i = 0 To b.nComponents - 1
                If b.Components(i).Instances IsNot Nothing Then l.AddRange(b.Components(i).Instances)
            Next
            For Each h In {b.NonPlatedHoles, b.PlatedHoles}
                If h IsNot Nothing Then l.AddRange(h)
            Next
            If Not changedOnly AndAlso b.Vias IsNot Nothing Then l.AddRange(b.Vias)
            For Each code In clsBoard.KeepoutCodes
                If b.KeepoutList(code) IsNot Nothing Then l.AddRange(b.KeepoutList(code))
            Next
            Return l
        End Function

        ''' <summary>The instance that carries an item's change state, accept or reject and notes.</summary>
        Friend Shared Function StateOf(ByVal o As Object) As clsInstance
            If TypeOf o Is clsInstance Then Return CType(o, clsInstance)
            Dim it = CType(o, clsBaseComponent)
            If it.nInstances = 0 Then it.NewInstance()
            Return it.Instances(0)
        End Function

        Friend Shared Function IdOf(ByVal o As Object) As String
            Dim id = If(TypeOf o Is clsInstance, CType(o, clsInstance).ID, CType(o, clsBaseComponent).ID)
            Return If(id Is Nothing OrElse id.StartsWith("#"), "", id)
        End Function

        Friend Shared Sub SetId(ByVal o As Object, ByVal id As String)
            If TypeOf o Is clsInstance Then
                CType(o, clsInstance).ID = id
                Return
            End If
            Dim it = CType(o, clsBaseComponent)
            it.ID = id
            For i = 0 To it.nInstances - 1
                it.Instances(i).ID = id
            Next
        End Sub

        ''' <summary>The item's identifier: its own, else that of its counterpart in the current data,
        ''' else a new one (given to the counterpart too, so later messages name it alike).</summary>
        Friend Shared Function EnsureId(ByVal o As Object, ByVal cur As clsBoard) As String
            Dim id = IdOf(o)
            If id = "" Then
                Dim other = Counterpart(o, cur)
                If other IsNot Nothing Then id = IdOf(other)
                If id = "" Then id = "CW" & Guid.NewGuid().ToString("N").Substring(0, 16)
                If other IsNot Nothing AndAlso IdOf(other) = "" Then SetId(other, id)
            End If
            SetId(o, id)
            Return id
        End Function

        ''' <summary>The same item in board cur: by identifier, else by reference, name or position.</summary>
        Friend Shared Function Counterpart(ByVal o As Object, ByVal cur As clsBoard) As Object
            If cur Is Nothing Then Return Nothing
            Dim id = IdOf(o)
            Select Case True
                Case TypeOf o Is clsBoard
                    Return cur
                Case TypeOf o Is clsInstance
                    Dim i = CType(o, clsInstance), c As clsComponent = Nothing
                    If id <> "" Then
                        Dim hit = If(cur.GetAllInstances(), New clsInstance() {}).FirstOrDefault(Function(x) TypeOf x.parentComponent Is clsComponent AndAlso SameText(x.ID, id))
                        If hit IsNot Nothing Then Return hit
                    End If
                    Return If(i.RefDes = "", Nothing, cur.FindInstance(i.RefDes, c))
            End Select
            Dim it = CType(o, clsBaseComponent)
            Dim list As IEnumerable(Of clsBaseComponent)
            If TypeOf o Is clsKeepout Then
                list = cur.KeepoutList(CType(o, clsKeepout).TypeCode)
            ElseIf TypeOf o Is clsHole Then
                list = If(CType(o, clsHole).Plated, cur.PlatedHoles, cur.NonPlatedHoles)
            Else
                list = cur.Vias
            End If
            If list Is Nothing Then Return Nothing
            If id <> "" Then Return list.FirstOrDefault(Function(x) SameText(x.ID, id))
            If TypeOf o Is clsKeepout Then Return If(it.Name = "", Nothing, list.FirstOrDefault(Function(x) SameText(x.Name, it.Name)))
            Return list.FirstOrDefault(Function(x) Near(x.Xpos, it.Xpos) AndAlso Near(x.Ypos, it.Ypos))
        End Function
#End Region

        Friend Shared Function SameText(ByVal a As String, ByVal b As String) As Boolean
            Return String.Equals(If(a, ""), If(b, ""), StringComparison.OrdinalIgnoreCase)
        End Function

        Friend Shared Function Near(ByVal a As Double, ByVal b As Double) As Boolean
            Return Math.Abs(a - b) <= 0.000001
        End Function
    End Class
End Namespace
