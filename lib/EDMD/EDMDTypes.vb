Imports System.IO.Compression
Imports System.Xml
Imports IC = cwUDTDEF.clsInstance.InstanceChanged

Namespace EDMD
    ''' <summary>The EDMD schema versions read and written, and their XML namespaces. The export
    ''' version byte (0, 1, 2: the "EDMD 1.2 / 2.0 / 3.0" choices) selects schema 1.0, 1.2, 1.3.</summary>
    Public Class Namespaces
        Public Enum EDMDSchemaVersion
            Unknown = -1
            OneZero = 0
            OneTwo = 1
            OneThree = 2
        End Enum

        Friend Shared Function Uri(ByVal v As EDMDSchemaVersion, ByVal part As String) As String
            Return "http://www.prostep.org/EDMD/" & {"1.0", "1.2", "1.3"}(Math.Max(0, CInt(v))) & "/" & part
        End Function

        ''' <summary>Other writers may name the IDX release (2.x, 3.x) instead of the schema.</summary>
        Friend Shared Function VersionOf(ByVal uri As String) As EDMDSchemaVersion
            If uri.Contains("/1.3") OrElse uri.Contains("/3.") Then Return EDMDSchemaVersion.OneThree
            If uri.Contains("/1.2") OrElse uri.Contains("/2.") Then Return EDMDSchemaVersion.OneTwo
            Return EDMDSchemaVersion.OneZero
        End Function
    End Class

    ''' <summary>The baseline process instruction. GetEDMDVersion reads only the root element of a file
    ''' (.idx, .xml, or the message inside an .idz).</summary>
    Public Class SendInformation
        Public Shared Function GetEDMDVersion(ByVal fileIn As String) As Namespaces.EDMDSchemaVersion
            Try
                Using s = OpenXml(fileIn), r = XmlReader.Create(s)
                    r.MoveToContent()
                    If r.LocalName = "EDMDDataSet" Then Return Namespaces.VersionOf(r.NamespaceURI)
                End Using
            Catch ex As Exception
            End Try
            Return Namespaces.EDMDSchemaVersion.Unknown
        End Function
    End Class

    ''' <summary>Length units of GlobalUnitLength and the angle units (angles are always degrees).</summary>
    Public MustInherit Class EDMDBase
        Public Enum UnitsEnum
            unit_mm = 0
            unit_inch = 1
            unit_mil = 2
            unit_cm = 3
            unit_micron = 4
        End Enum

        Public Enum AngularUnitsEnum
            angunit_degree = 0
        End Enum

        Friend Shared ReadOnly UnitNames() As String = {"UNIT_MM", "UNIT_INCH", "UNIT_MIL", "UNIT_CM", "UNIT_MICRON"}
        Friend Shared ReadOnly UnitMM() As Double = {1, 25.4, 0.0254, 10, 0.001}

        ''' <summary>The option value (0 mm, 1 inch, 2 mil, 3 cm, 4 micron; anything else mm).</summary>
        Public Shared Function UnitsEnumFromExportUnits(ByVal exportUnits As Integer) As UnitsEnum
            Return If(exportUnits > 0 AndAlso exportUnits < UnitNames.Length, CType(exportUnits, UnitsEnum), UnitsEnum.unit_mm)
        End Function
    End Class

    Public Class EDMDHeader
        Public Description As String = ""
        ''' <summary>CreatorName (older files: Creator).</summary>
        Public Creator As String = ""
        Public CreatorCompany As String = ""
        Public CreatorSystem As String = ""
        Public GlobalUnitLength As String = "UNIT_MM"
        Public CreationDateTime As Date
        Public ModifiedDateTime As Date
    End Class

    Public Class EDMDDataSet
        Public Header As New EDMDHeader
    End Class

    Public Class EDMDBoardInfo
        Public boardName As String = ""
    End Class

    ''' <summary>One entry of a SendChanges message: an item added, deleted or modified, in a response
    ''' with its accept or reject; the note is its description.</summary>
    Public Class EDMDAbstractChange
        Private mDescription As String = ""
        ''' <summary>The EDMD identifier of the item (clsInstance.ID of the changed instance).</summary>
        Friend Identifier As String = ""
        ''' <summary>Added, Removed or Changed (modified).</summary>
        Friend ChangeType As IC = IC.Changed
        Friend AttributeChanged As Boolean
        Friend IsAccepted As Boolean?
        ''' <summary>XML id of the item in the loaded file.</summary>
        Friend ItemRef As String = ""
        ''' <summary>The model object: clsInstance, clsHole, clsKeepout or clsBoard.</summary>
        Friend Source As Object

        Public ReadOnly Property Description As String
            Get
                Return mDescription
            End Get
        End Property

        Public Sub SetDescription(ByVal desc As String)
            mDescription = If(desc, "")
        End Sub
    End Class

    Public Class EDMDChanges
        Friend ReadOnly Items As New List(Of EDMDAbstractChange)

        Public Function FindAbstractChangeByIdentifier(ByVal id As String) As EDMDAbstractChange
            If String.IsNullOrEmpty(id) Then Return Nothing
            Return Items.FirstOrDefault(Function(c) String.Equals(c.Identifier, id, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    ''' <summary>Reading helpers: elements are matched by local name, so any namespace version reads.</summary>
    Friend Module EDMDXml
        Friend ReadOnly Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        Friend ReadOnly XsiNs As XNamespace = XNamespace.Get("http://www.w3.org/2001/XMLSchema-instance")

        ''' <summary>The xsi:type without prefix and "EDMD" (EDMDPolyLine -> PolyLine), else the element name.</summary>
        Friend Function Kind(ByVal el As XElement) As String
            Dim t = CStr(el.Attribute(XsiNs + "type"))
            If String.IsNullOrEmpty(t) Then Return el.Name.LocalName
            t = t.Substring(t.IndexOf(":"c) + 1)
            Return If(t.StartsWith("EDMD"), t.Substring(4), t)
        End Function

        Friend Function Kids(ByVal el As XElement, ByVal name As String) As IEnumerable(Of XElement)
            If el Is Nothing Then Return Enumerable.Empty(Of XElement)()
            Return el.Elements().Where(Function(e) e.Name.LocalName = name)
        End Function

        Friend Function Kid(ByVal el As XElement, ByVal name As String) As XElement
            Return Kids(el, name).FirstOrDefault()
        End Function

        ''' <summary>Text of a child, looking through a property:Value or foundation:ObjectName wrapper.</summary>
        Friend Function Txt(ByVal el As XElement, ByVal name As String) As String
            Dim k = Kid(el, name)
            If k IsNot Nothing AndAlso k.HasElements Then k = If(Kid(k, "Value"), Kid(k, "ObjectName"))
            Return If(k Is Nothing, "", k.Value.Trim())
        End Function

        Friend Function Geo(ByVal el As XElement) As String
            Return If(CStr(el.Attribute("geometryType")), "").ToUpperInvariant()
        End Function

        Friend Function IsIdz(ByVal fileIn As String) As Boolean
            Return fileIn.EndsWith(".idz", StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>The XML of a file; for an .idz the first .idx/.xml entry (else the first entry).</summary>
        Friend Function OpenXml(ByVal fileIn As String) As Stream
            ' shared so that reading a message (the folder watcher) never makes its writer fail
            Dim fs As New FileStream(fileIn, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete)
            If Not IsIdz(fileIn) Then Return fs
            Using z As New ZipArchive(fs, ZipArchiveMode.Read)
                Dim e = z.Entries.FirstOrDefault(Function(x) x.Name.EndsWith(".idx", StringComparison.OrdinalIgnoreCase) OrElse
                                                             x.Name.EndsWith(".xml", StringComparison.OrdinalIgnoreCase))
                If e Is Nothing Then e = z.Entries.First()
                Dim ms As New MemoryStream
                Using es = e.Open()
                    es.CopyTo(ms)
                End Using
                ms.Position = 0
                Return ms
            End Using
        End Function

        Friend Function ReadDoc(ByVal fileIn As String) As XDocument
            Using s = OpenXml(fileIn)
                Return XDocument.Load(s)
            End Using
        End Function

        ''' <summary>Writes indented XML (one element per line); an .idz name gets a zip holding one .idx.</summary>
        Friend Sub WriteDoc(ByVal doc As XDocument, ByVal fileIn As String)
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(fileIn)))
            Dim settings As New XmlWriterSettings With {.Indent = True, .Encoding = New Text.UTF8Encoding(False)}
            Using fs As New FileStream(fileIn, FileMode.Create, FileAccess.Write, FileShare.Read)
                If Not IsIdz(fileIn) Then
                    Using w = XmlWriter.Create(fs, settings)
                        doc.Save(w)
                    End Using
                    Return
                End If
                Using z As New ZipArchive(fs, ZipArchiveMode.Create), es = z.CreateEntry(Path.GetFileNameWithoutExtension(fileIn) & ".idx").Open(),
                      w = XmlWriter.Create(es, settings)
                    doc.Save(w)
                End Using
            End Using
        End Sub
    End Module
End Namespace
