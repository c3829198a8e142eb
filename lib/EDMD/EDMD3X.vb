Namespace EDMD3X
    ' The schema 1.3 ("IDX 3.0") dialect: the EDMD classes, always writing schema 1.3 and reading into
    ' sets of format EDMD300, with the callers' own types for overload resolution.

    Public MustInherit Class EDMDBase
        Inherits EDMD.EDMDBase
    End Class

    ''' <summary>
    ''' NewChange in this dialect's EDMDMain creates changes of this type, so every change it reads
    ''' or builds matches the typed lookup below.
    ''' </summary>
    Public Class EDMDAbstractChange
        Inherits EDMD.EDMDAbstractChange
    End Class

    Public Class EDMDChanges
        Inherits EDMD.EDMDChanges

        ''' <summary>
        ''' The CType holds because this dialect's NewChange fills the list. A change of the base
        ''' type found here would make the cast throw; a miss returns Nothing.
        ''' </summary>
        Public Shadows Function FindAbstractChangeByIdentifier(ByVal id As String) As EDMDAbstractChange
            Return CType(MyBase.FindAbstractChangeByIdentifier(id), EDMDAbstractChange)
        End Function
    End Class

    Public Class EDMDMain
        Inherits EDMD.EDMDMain

        ''' <summary>
        ''' mChanges is filled only through the NewChanges override below, so it is this dialect's
        ''' EDMDChanges, or Nothing for a baseline.
        ''' </summary>
        Public Shadows ReadOnly Property changes As EDMDChanges
            Get
                Return CType(mChanges, EDMDChanges)
            End Get
        End Property

        Friend Overrides Function NewChange() As EDMD.EDMDAbstractChange
            Return New EDMDAbstractChange
        End Function

        Friend Overrides Function NewChanges() As EDMD.EDMDChanges
            Return New EDMDChanges
        End Function

        ''' <summary>
        ''' The version argument is ignored. The base class maps it to Min(version, 2), but this
        ''' dialect always writes schema 1.3.
        ''' </summary>
        Friend Overrides Function SchemaFor(ByVal version As Byte) As EDMD.Namespaces.EDMDSchemaVersion
            Return EDMD.Namespaces.EDMDSchemaVersion.OneThree
        End Function

        ''' <summary>
        ''' ToRevisions stamps this value as SourceFormat on a new revision set, in place of the
        ''' base choice between EDMD120 and EDMD200.
        ''' </summary>
        Friend Overrides ReadOnly Property Format As clsECADRevisions.eSourceFormat
            Get
                Return clsECADRevisions.eSourceFormat.EDMD300
            End Get
        End Property

        Public Shadows Shared Function Load(ByVal fileIn As String, ByVal decimalDelimiter As String, ByRef errors() As clsImportError) As EDMDMain
            ' LoadAs(Of EDMDMain) here names this dialect's type. That way ReadHead runs the
            ' overrides above. Shared members cannot be overridden, so each entry point is
            ' shadowed.
            Return LoadAs(Of EDMDMain)(fileIn, decimalDelimiter, errors)
        End Function

        Public Shadows Shared Function ToUDTAll(ByVal fileIn As String, ByVal decimalDelimiter As String, ByRef errors() As clsImportError,
                                                ByVal main As EDMDMain, ByVal rotate As Boolean, ByVal existing As clsECADRevisions) As clsECADRevisions
            ' A message passed in must already be of this dialect's type; only a missing one is
            ' loaded here.
            If main Is Nothing Then main = Load(fileIn, decimalDelimiter, errors)
            Return If(main Is Nothing, Nothing, main.ToRevisions(rotate, existing, errors))
        End Function

        ''' <summary>As EDMD.EDMDMain.FromUDT; description (when not empty) is the header description.</summary>
        Public Shadows Shared Function FromUDT(ByVal boardName As String, ByVal revs As clsECADRevisions, ByVal revisionIndex As Integer,
                                               ByVal units As UnitsEnum, ByVal angUnits As AngularUnitsEnum, ByVal creatorSystem As String,
                                               ByVal version As Byte, ByVal decimalDelimiter As String, ByVal rotate As Boolean,
                                               ByVal description As String) As EDMDMain
            ' Build creates this dialect's type, so SchemaFor yields OneThree whatever version is.
            ' angUnits is not passed on.
            Dim m = Build(Of EDMDMain)(revs, revisionIndex, units, creatorSystem, version, decimalDelimiter, rotate, boardName)
            m.dataset.Header.Description = If(description, "")
            Return m
        End Function

        Public Shadows Shared Function GetRevisionsToBeSaved(ByVal sharedFolder As String, ByVal ext As String, ByVal revs As clsECADRevisions,
                                                             ByVal units As UnitsEnum, ByVal angUnits As AngularUnitsEnum, ByVal version As Byte,
                                                             ByVal decimalDelimiter As String, ByVal rotate As Boolean, ByRef messages() As EDMDMain) As clsRevision()
            ' T is inferred from messages() as this dialect's EDMDMain.
            Return RevisionsCore(sharedFolder, ext, revs, units, version, decimalDelimiter, rotate, messages)
        End Function
    End Class
End Namespace
