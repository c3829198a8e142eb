Imports System.IO
Imports cwUDTDEF
Imports cwUDTDEF.clsBaseComponent

''' <summary>
''' The component library and the EDMD message store (clsDatabase): one DataSet kept in one XML file,
''' CWLibrary.xml in the component folder of the options unless SetupCWLibrary names another. Every change
''' is written at once. Members lock the DataSet, as messaging calls arrive on file-watcher threads.
''' A library entry is keyed by component name and part number and holds the model file, its configuration,
''' the CAD document id, whether the program made the model from the ECAD outline (InHouse) and the component's
''' custom properties (one "name<TAB>value" line each).
''' </summary>
Public Class clsLibrary

    Public Const StoreFileName As String = "CWLibrary.xml"
    ' generated models whose stored height differs by more than this are built again (overwrite2DCpts)
    Private Const HeightTolerance As Double = 0.0001

    Private Shared ReadOnly mInstance As New Lazy(Of clsLibrary)(Function() New clsLibrary())
    Friend ReadOnly Store As DataSet = NewStore()
    ' Nothing until the store is opened; "" when the file could not be read (changes then stay in memory)
    Private mStorePath As String

    Public Shared Function Instance() As clsLibrary
        Return mInstance.Value
    End Function

    Private Sub New()
    End Sub

    Private Shared Function NewStore() As DataSet
        Dim ds As New DataSet("CWLibrary")
        Dim t = AddTable(ds, "Components", "Name", "PartNumber", "Height:Double", "ModelPath", "Configuration", "DocID", "InHouse:Boolean", "Properties")
        With t.Columns.Add("ID", GetType(Integer))
            .AutoIncrement = True : .AutoIncrementSeed = 1 : .SetOrdinal(0)
        End With
        t.PrimaryKey = {t.Columns("ID")}
        AddTable(ds, "Boards", "FileName", "PLMID", "CachePath")
        AddTable(ds, "Messages", "Filename", "MessageType", "Description", "Timestamp:Int64", "IsRead:Int32", "Mailbox:Int32")
        AddTable(ds, "Settings", "Key", "Value")
        Return ds
    End Function

    ' columns as "Name" (text) or "Name:Type" (a System type), each with an empty default
    Private Shared Function AddTable(ByVal ds As DataSet, ByVal name As String, ParamArray columns() As String) As DataTable
        Dim t = ds.Tables.Add(name)
        For Each c In columns
            Dim p = c.Split(":"c)
            Dim type = If(p.Length > 1, System.Type.GetType("System." & p(1)), GetType(String))
            t.Columns.Add(p(0), type).DefaultValue = If(type Is GetType(String), "", Activator.CreateInstance(type))
        Next
        Return t
    End Function

    ''' <summary>The store file in use ("" when it could not be read or written).</summary>
    Public ReadOnly Property StorePath As String
        Get
            SyncLock Store
                Ready()
                Return mStorePath
            End SyncLock
        End Get
    End Property

    ''' <summary>The library entries, for the library window (bind it, then call SaveLibrary after edits).</summary>
    Public ReadOnly Property ComponentTable As DataTable
        Get
            SyncLock Store
                Return Table("Components")
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Opens the store: path is a folder (the file is CWLibrary.xml in it) or an .xml file; "" takes the
    ''' component folder of the options. A missing file is made when create is set, else False.
    ''' </summary>
    Public Function SetupCWLibrary(ByVal path As String, ByVal create As Boolean) As Boolean
        If String.IsNullOrEmpty(path) Then path = cwOPTDEF.clsLocalOptions.Instance.ComponentPath
        If Not path.EndsWith(".xml", StringComparison.OrdinalIgnoreCase) Then path = IO.Path.Combine(path, StoreFileName)
        SyncLock Store
            Store.Clear()
            mStorePath = ""
            Try
                If File.Exists(path) Then
                    Store.ReadXml(path, XmlReadMode.IgnoreSchema)
                ElseIf create Then
                    Directory.CreateDirectory(IO.Path.GetDirectoryName(IO.Path.GetFullPath(path)))
                    Store.WriteXml(path)
                Else
                    Return False
                End If
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse
                                       TypeOf ex Is Xml.XmlException OrElse TypeOf ex Is ConstraintException
                Store.Clear()
                Return False
            End Try
            Store.AcceptChanges()
            mStorePath = path
            Return True
        End SyncLock
    End Function

    ' callers hold the lock
    Private Sub Ready()
        If mStorePath Is Nothing Then SetupCWLibrary("", True)
    End Sub

    ''' <summary>Writes the store file (after edits made through ComponentTable).</summary>
    Public Sub SaveLibrary()
        SyncLock Store
            Ready()
            If mStorePath <> "" Then Store.WriteXml(mStorePath)
            Store.AcceptChanges()
        End SyncLock
    End Sub

    ''' <summary>One table of the opened store; callers hold the lock.</summary>
    Friend Function Table(ByVal name As String) As DataTable
        Ready()
        Return Store.Tables(name)
    End Function

    ''' <summary>The first current row whose column equals value (case ignored), or Nothing; callers hold the lock.</summary>
    Friend Function FindRow(ByVal tableName As String, ByVal column As String, ByVal value As String, Optional ByVal column2 As String = Nothing, Optional ByVal value2 As String = Nothing) As DataRow
        Return Table(tableName).Select().FirstOrDefault(
            Function(r) SameText(r(column), value) AndAlso (column2 Is Nothing OrElse SameText(r(column2), value2)))
    End Function

    Private Shared Function SameText(ByVal a As Object, ByVal b As String) As Boolean
        Return String.Equals(Convert.ToString(a).Trim(), If(b, "").Trim(), StringComparison.OrdinalIgnoreCase)
    End Function

#Region "Components"

    Private Function EntryOf(ByVal cpt As clsBaseComponent) As DataRow
        Return FindRow("Components", "Name", cpt.Name, "PartNumber", cpt.PartNumber)
    End Function

    Private Function EntryByID(ByVal id As String) As DataRow
        Dim t = Table("Components"), n As Integer
        Return If(Integer.TryParse(id, n), t.Rows.Find(n), Nothing)
    End Function

    ''' <summary>
    ''' Looks the component up by name and part number. When found, cpt.ID becomes the entry's id and, with
    ''' updateComponent, its model path, configuration and document id come from the entry, the stored custom
    ''' properties it lacks are added and its status becomes Library. With overwrite2DCpts a model the program
    ''' made at another height is not used: the component is set to CanRebuild (the build adds the height)
    ''' and False comes back. When missing, addIfMissing adds a component that has a model path (dbUpdated
    ''' set, status Library); otherwise, with updateComponent, a component still marked Library goes back
    ''' to CanBuild.
    ''' </summary>
    Public Function IsComponentInLibrary(ByVal cpt As clsBaseComponent, ByVal addIfMissing As Boolean, ByVal updateComponent As Boolean,
                                         ByVal overwrite2DCpts As Boolean, ByRef dbUpdated As Boolean) As Boolean
        If cpt Is Nothing Then Return False
        SyncLock Store
            Dim row = EntryOf(cpt)
            If row Is Nothing Then
                If addIfMissing AndAlso Not String.IsNullOrEmpty(cpt.CADPath) Then
                    WriteEntry(Nothing, cpt)
                    cpt.Buildstatus = enmBuildStatus.CAD
                    dbUpdated = True
                    Return True
                End If
                If updateComponent AndAlso cpt.Buildstatus = enmBuildStatus.CAD Then cpt.Buildstatus = enmBuildStatus.CanBuild
                Return False
            End If
            cpt.ID = CStr(row("ID"))
            If overwrite2DCpts AndAlso CBool(row("InHouse")) AndAlso Math.Abs(CDbl(row("Height")) - cpt.Height) > HeightTolerance Then
                If updateComponent Then cpt.Buildstatus = enmBuildStatus.CanRebuild
                Return False
            End If
            If updateComponent Then
                cpt.CADPath = CStr(row("ModelPath"))
                cpt.swDocID = CStr(row("DocID"))
                cpt.InHouseComponent = CBool(row("InHouse"))
                If TypeOf cpt Is clsComponent Then DirectCast(cpt, clsComponent).CADConfig = CStr(row("Configuration"))
                For Each line In CStr(row("Properties")).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                    Dim p = line.Split({vbTab}, 2, StringSplitOptions.None)
                    If p.Length = 2 AndAlso cpt.GetProperty(p(0)) Is Nothing Then cpt.AddProperty(p(0), p(1))
                Next
                cpt.Buildstatus = enmBuildStatus.CAD
            End If
            Return True
        End SyncLock
    End Function

    ''' <summary>Adds the component as an entry (or refreshes the entry of the same name and part number); cpt.ID becomes its id.
    ''' The last argument is not used (the program always passes "").</summary>
    Public Function AddComponent(ByVal cpt As clsBaseComponent, ByVal note As String) As Boolean
        If cpt Is Nothing Then Return False
        SyncLock Store
            WriteEntry(EntryOf(cpt), cpt)
        End SyncLock
        Return True
    End Function

    ''' <summary>Writes the component into entry id, or into the entry of its name and part number when there is no such id.</summary>
    Public Function UpdateComponent(ByVal id As String, ByVal cpt As clsBaseComponent, ByVal note As String) As Boolean
        If cpt Is Nothing Then Return False
        SyncLock Store
            Dim row = If(EntryByID(id), EntryOf(cpt))
            If row Is Nothing Then Return False
            WriteEntry(row, cpt)
        End SyncLock
        Return True
    End Function

    Public Function DeleteComponent(ByVal id As String) As Boolean
        SyncLock Store
            Dim row = EntryByID(id)
            If row Is Nothing Then Return False
            row.Delete()
            SaveLibrary()
        End SyncLock
        Return True
    End Function

    ' row Nothing adds an entry; callers hold the lock
    Private Sub WriteEntry(ByVal row As DataRow, ByVal cpt As clsBaseComponent)
        Dim t = Store.Tables("Components")
        Dim isNew = row Is Nothing
        If isNew Then row = t.NewRow()
        row("Name") = If(cpt.Name, "") : row("PartNumber") = If(cpt.PartNumber, "") : row("Height") = cpt.Height
        row("ModelPath") = If(cpt.CADPath, "") : row("DocID") = If(cpt.swDocID, "") : row("InHouse") = cpt.InHouseComponent
        row("Configuration") = If(TryCast(cpt, clsComponent)?.CADConfig, "")
        row("Properties") = String.Join(vbLf, From p In If(cpt.Properties, {}) Where p IsNot Nothing AndAlso p.Name <> ""
                                              Select OneLine(p.Name) & vbTab & OneLine(p.Value))
        If isNew Then t.Rows.Add(row)
        cpt.ID = CStr(row("ID"))
        SaveLibrary()
    End Sub

    Private Shared Function OneLine(ByVal text As String) As String
        Return If(text, "").Replace(vbTab, " ").Replace(vbCr, " ").Replace(vbLf, " ")
    End Function

#End Region

#Region "Board and outline models, PDM"

    ''' <summary>Records a board or outline model (its file name without extension) with its PLM id; the model path is its cache path.</summary>
    Public Function AddBoardComponent(ByVal model As clsBaseComponent, ByVal plmId As String, ByVal note As String) As Boolean
        If model Is Nothing OrElse String.IsNullOrEmpty(model.CADPath) Then Return False
        Dim name = Path.GetFileNameWithoutExtension(model.CADPath)
        SyncLock Store
            Dim row = FindRow("Boards", "FileName", name)
            If row Is Nothing Then row = Store.Tables("Boards").Rows.Add()
            row("FileName") = name : row("PLMID") = If(plmId, "") : row("CachePath") = model.CADPath
            SaveLibrary()
        End SyncLock
        Return True
    End Function

    ' boards by file name without extension, components by the file name of their model
    Private Function FindDocument(ByVal docName As String, ByVal isBoardTable As Boolean) As DataRow
        If isBoardTable Then Return FindRow("Boards", "FileName", docName)
        Return Table("Components").Select().FirstOrDefault(Function(r) SameText(Path.GetFileName(CStr(r("ModelPath"))), docName))
    End Function

    ''' <summary>The PLM id of a recorded model ("" and False when unknown); for components it is the CAD document id.</summary>
    Public Function GetPLMIDForDocument(ByVal docName As String, ByRef plmId As String, ByVal isBoardTable As Boolean) As Boolean
        SyncLock Store
            Dim row = FindDocument(docName, isBoardTable)
            plmId = If(row Is Nothing, "", CStr(row(If(isBoardTable, "PLMID", "DocID"))))
            Return row IsNot Nothing
        End SyncLock
    End Function

    ''' <summary>The local path of a recorded model; Nothing and False when unknown.</summary>
    Public Function GetCachePathForDocument(ByVal docName As String, ByRef cachePath As String, ByVal isBoardTable As Boolean) As Boolean
        SyncLock Store
            Dim row = FindDocument(docName, isBoardTable)
            cachePath = If(row Is Nothing, Nothing, CStr(row(If(isBoardTable, "CachePath", "ModelPath"))))
            Return row IsNot Nothing
        End SyncLock
    End Function

    ''' <summary>No document management system is attached: a saved model stays where it is; True when it exists.</summary>
    Public Function CheckInToPDM(ByVal path As String, ByVal keepCheckedOut As Boolean, ByVal quiet As Boolean) As Boolean
        Return File.Exists(path)
    End Function

#End Region

End Class
