' A dialog that lists the problems reported by an import or save run, with each message translated
' through clsLanguage, and marks the run as critical or as a warning. The constructor sets the
' title and fixed captions in the current language. The caller sets BoardFileName and
' LibraryFileName, then passes the error array to SetMessage, which turns each error code into a
' list row tagged "ERn". It then selects the first row, which fires the selection handler.
' btnView_Click reads the selected row's tag and trailing number to open frmViewError on the
' matching file.
Imports cwUDTDEF.clsImportError
Imports System.ComponentModel
Imports cwLanguage
Imports cwOPTDEF


Imports cwUDTDEF

Public Class frmSaveErrors
    Inherits DevComponents.DotNetBar.Office2007Form


    ''' <summary>
    ''' Reset to False at the start of SetMessage and set to True if any entry has Critical
    ''' severity, so callers can read it once SetMessage returns.
    ''' </summary>
    Public CriticalError As Boolean = False
    ''' <summary>
    ''' Holds the viewer that btnView_Click creates, replaced by a new instance on each click.
    ''' </summary>
    Dim frmViewError As frmViewError

    ''' <summary>
    ''' Read by btnView_Click for ER4 rows, while lLibraryFileName serves ER5 and ER17 rows.
    ''' </summary>
    Private lBoardFileName As String
    Private lLibraryFileName As String

    ''' <summary>
    ''' Takes the ErrorLine of each ER4, ER5 or ER17 entry, so after the loop it holds the line of
    ''' the last such entry in the array.
    ''' </summary>
    Dim lErrorLine As Long
    Dim ShortAppName As String
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = clsOptions.Instance.AppName

        ' Kept for the critical caption that SetMessage builds with string 215.
        ShortAppName = clsOptions.Instance.ShortAppName

        ' Set before TranslateForm runs, so the captions below are looked up after the language
        ' has been chosen.
        clsLanguage.CurrentLanguage = clsOptions.Instance.CurrentLanguage

        Call TranslateForm()

    End Sub

    ''' <summary>
    ''' Only the fixed captions are set here; SetMessage later replaces lblCaption with a critical
    ''' or warning caption.
    ''' </summary>
    Private Sub TranslateForm()
        lblCaption.Text = clsLanguage.langStr(1283)
        gbErrors.Text = clsLanguage.langStr(722)
        btnOK.Text = clsLanguage.langStr(724)

    End Sub
    ''' <summary>
    ''' Should be set before the user views an ER4 row, since that file is handed to frmViewError.
    ''' </summary>
    Public Property BoardFileName() As String
        Get
            Return lBoardFileName
        End Get
        Set(ByVal value As String)
            lBoardFileName = value
        End Set
    End Property
    Public Property LibraryFileName() As String
        Get
            Return lLibraryFileName
        End Get
        Set(ByVal value As String)
            lLibraryFileName = value
        End Set
    End Property
    ''' <summary>
    ''' Builds one list row per recognised error code, then picks the icon and caption from the
    ''' severities. A Nothing array makes UBound throw, and the empty Catch swallows it. For an
    ''' empty array (UBound of -1) the loop is skipped and the icon and caption are set as a
    ''' warning. Items(0) then throws, and that is swallowed too.
    ''' </summary>
    Public Sub SetMessage(ByRef ErrorsIn() As clsImportError)
        CriticalError = False

        Try
            Dim lStr As String


            ' Rows are added in array order, so the first array entry with a recognised code
            ' becomes the row selected at the end.
            For I As Integer = 0 To UBound(ErrorsIn)

                ' A code with no Case here adds no row, but its severity is still checked after
                ' the Select.
                Select Case ErrorsIn(I).ErrorCode
                    Case enumCodes.ER1_PROGRAM_ABORTED
                        Call AddListItem(clsLanguage.langStr(197), "ER1")
                    Case enumCodes.ER2_NO_DATA
                        Call AddListItem(clsLanguage.langStr(198), "ER2")
                    Case enumCodes.ER3_UNMATCHABLE_OUTLINE
                        Call AddListItem(clsLanguage.langStr(199), "ER3")
                    Case enumCodes.ER4_UNROTATABLE_GEOMETRY
                        ' The line number is passed into the translated text, and btnView_Click
                        ' later reads it back as the last space-separated word of the row. If the
                        ' text does not end with that number, CLng fails and the view does
                        ' nothing.
                        Call AddListItem(clsLanguage.langStr(200, ErrorsIn(I).ErrorLine.ToString), "ER4")
                        lErrorLine = ErrorsIn(I).ErrorLine
                    Case enumCodes.ER5_UNMIRRORABLE_GEOMETRY
                        Call AddListItem(clsLanguage.langStr(201, ErrorsIn(I).ErrorLine.ToString), "ER5")
                        lErrorLine = ErrorsIn(I).ErrorLine
                    Case enumCodes.ER6_UNIDENTIFIED_GEOMETRY
                        ' ER6 gets both the line number and the unrecognised item's string, but
                        ' its row has no view action in btnView_Click.
                        Call AddListItem(clsLanguage.langStr(202, ErrorsIn(I).ErrorLine.ToString, ErrorsIn(I).ErrorString), "ER6")
                    Case enumCodes.ER7_NO_MODELS
                        Call AddListItem(clsLanguage.langStr(203), "ER7")
                    Case enumCodes.ER8_NO_BOARD_MODEL
                        Call AddListItem(clsLanguage.langStr(204), "ER8")
                    Case enumCodes.ER9_NO_PART_MODELS
                        Call AddListItem(clsLanguage.langStr(205), "ER9")
                    Case enumCodes.ER10_NO_PARTS
                        Call AddListItem(clsLanguage.langStr(206), "ER10")
                    Case enumCodes.ER11_BOARD_IDENTIFIED_BUT_ECAD_NOT
                        Call AddListItem(clsLanguage.langStr(207, ErrorsIn(I).ErrorString), "ER11")
                    Case enumCodes.ER12_BOARD_IDENTIFIED_BUT_LIB_NOT
                        Call AddListItem(clsLanguage.langStr(208, ErrorsIn(I).ErrorString), "ER12")
                    Case enumCodes.ER13_COMPONENT_IDENTIFIED_BUT_ECAD_NOT
                        lStr = clsLanguage.langStr(209, ErrorsIn(I).ErrorString)
                        ' With an empty name the template leaves a pair of adjacent single quotes,
                        ' and Replace removes every such pair so no empty quoted name shows.
                        If ErrorsIn(I).ErrorString = "" Then
                            lStr = Replace(lStr, "''", "")
                        End If
                        Call AddListItem(lStr, "ER13")
                    Case enumCodes.ER14_DEVICE_TYPE_NOT_FOUND
                        Call AddListItem(clsLanguage.langStr(210), "ER14")
                    Case enumCodes.ER15_PROTOTYPICAL_PART_ERROR
                        Call AddListItem(clsLanguage.langStr(211, ErrorsIn(I).ErrorString), "ER15")
                    Case enumCodes.ER16_CELL_ERROR
                        Call AddListItem(clsLanguage.langStr(212, ErrorsIn(I).ErrorString), "ER16")
                    Case enumCodes.ER17_UNMIRRORABLE_AND_UNROTATABLE_GEOMETRY
                        Call AddListItem(clsLanguage.langStr(213, ErrorsIn(I).ErrorLine.ToString), "ER17")
                        lErrorLine = ErrorsIn(I).ErrorLine
                    Case enumCodes.ER18_BOARD_NOT_IN_IDF
                        Call AddListItem(clsLanguage.langStr(214, ErrorsIn(I).ErrorString), "ER18")
                    Case enumCodes.ER19_MATERIAL_CODE_NOT_HANDLED_RULE_1
                        Call AddListItem(clsLanguage.langStr(1063), "ER19")
                    Case enumCodes.ER20_MATERIAL_CODE_NOT_HANDLED_RULE_2
                        Call AddListItem(clsLanguage.langStr(1064), "ER20")
                    Case enumCodes.ER21_MULTIPLE_MATERIAL_CODES_FOUND_RULE_2
                        Call AddListItem(clsLanguage.langStr(1065), "ER21")
                    Case enumCodes.ER22_MULTIPLE_MATERIAL_CODES_FOUND
                        Call AddListItem(clsLanguage.langStr(1066), "ER22")
                    Case enumCodes.ER23_COMPOUND_CIRCUIT_NOT_PROCESSED
                        Call AddListItem(clsLanguage.langStr(1067), "ER23")
                    Case enumCodes.ER24_COMPOUND_CIRCUIT_HAS_RULE
                        Call AddListItem(clsLanguage.langStr(1068), "ER24")
                    Case enumCodes.ER25_MORE_THAN_ONE_RULE_AVAILABLE
                        Call AddListItem(clsLanguage.langStr(1069, ErrorsIn(I).ErrorString), "ER25")
                    Case enumCodes.ER26_MORE_THAN_ONE_RULE_AVAILABLE_SEVERE
                        Call AddListItem(clsLanguage.langStr(1070, ErrorsIn(I).ErrorString), "ER26")
                    Case enumCodes.ER27_NO_RULES_AVAILABLE
                        Call AddListItem(clsLanguage.langStr(1071), "ER27")
                    Case enumCodes.ER28_MATERIAL_CODE_NO_MODEL_DEF
                        Call AddListItem(clsLanguage.langStr(1072), "ER28")
                    Case enumCodes.ER29_ROTATION_BY_USER_BLOCKED
                        Call AddListItem(clsLanguage.langStr(1073), "ER29")
                    Case enumCodes.ER30_UNEXPECTED_ERROR
                        Call AddListItem(clsLanguage.langStr(1074), "ER30")
                    Case enumCodes.ER31_NO_PURE_SHAPES
                        Call AddListItem(clsLanguage.langStr(1075), "ER31")
                    Case enumCodes.ER32_PURE_SHAPES_NO_GOOD_MATCH
                        Call AddListItem(clsLanguage.langStr(1076, ErrorsIn(I).ErrorString), "ER32")
                    Case enumCodes.ER33_NO_RULES_FOUND_PURE_SHAPE
                        Call AddListItem(clsLanguage.langStr(1077, ErrorsIn(I).ErrorString), "ER33")
                    Case enumCodes.ER34_NO_VALID_DEVICE_TYPES
                        Call AddListItem(clsLanguage.langStr(1078), "ER34")
                    Case enumCodes.ER35_MULTIPLE_GEOS_WITHIN_GRAPHIC_BLOCK
                        Call AddListItem(clsLanguage.langStr(1079), "ER35")
                    ' These codes carry enum names rather than ERn names, but the rows are still
                    ' tagged ER36 to ER40. Each passes both ErrorString and ErrorString2 into the
                    ' template except the last two, which pass only ErrorString.
                    Case enumCodes.enumFilletRadiusCleaned
                        Call AddListItem(clsLanguage.langStr(1284, ErrorsIn(I).ErrorString, ErrorsIn(I).ErrorString2), "ER36")
                    Case enumCodes.enumLineTypeAdded
                        Call AddListItem(clsLanguage.langStr(1285, ErrorsIn(I).ErrorString, ErrorsIn(I).ErrorString2), "ER37")
                    Case enumCodes.enumFilletRadiusInit
                        Call AddListItem(clsLanguage.langStr(1286, ErrorsIn(I).ErrorString, ErrorsIn(I).ErrorString2), "ER38")
                    Case enumCodes.enumNoSketchPSpline
                        Call AddListItem(clsLanguage.langStr(1287, ErrorsIn(I).ErrorString), "ER39")
                    Case enumCodes.enumNoAuxilliaryFeatureFound
                        Call AddListItem(clsLanguage.langStr(1290, ErrorsIn(I).ErrorString), "ER40")
                End Select
                ' Runs for every entry whether or not the Select matched, so one critical entry of
                ' any code sets the critical state.
                If ErrorsIn(I).ErrorSeverity = cwUDTDEF.clsImportError.enumSeverity.Critical Then
                    CriticalError = True
                End If
            Next
            ' The two pictures are toggled as a pair so only one icon shows. The critical caption
            ' includes the short application name, while the warning caption takes no argument.
            If CriticalError = True Then
                picCritical.Visible = True
                picWarning.Visible = False
                lblCaption.Text = clsLanguage.langStr(215, ShortAppName)
            Else
                picCritical.Visible = False
                picWarning.Visible = True
                lblCaption.Text = clsLanguage.langStr(1288)
            End If
            ' Selecting the first row fires lvErrors_SelectedIndexChanged, so the info picture
            ' appears at once when that row is ER1 to ER18.
            Me.lvErrors.Items.Item(0).Selected = True

        Catch

        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Me.Close()

    End Sub

    Private Sub AddListItem(ByVal TextIn As String, ByVal TagIn As String, Optional ByVal ImageNo As Byte = 0)
        ' The leading space pads the text. It also gives Split an empty first element, which does
        ' not matter because btnView_Click reads only the last element.
        TextIn = " " & TextIn
        Dim ListItem As ListViewItem
        If ImageNo < 0 Then
            ListItem = Me.lvErrors.Items.Add(TextIn)
        Else
            ListItem = Me.lvErrors.Items.Add(TextIn, ImageNo)
        End If
        ' The ERn tag, not the translated text, is what the selection and view handlers switch on,
        ' so text changes from translation do not affect them.
        ListItem.Tag = TagIn
        ' Scrolls the list so the newest row is in view as rows are added.
        ListItem.EnsureVisible()
        ListItem = Nothing
    End Sub

    ''' <summary>
    ''' Shows picInfo for rows tagged ER1 to ER18; other tags leave its visibility as it was. When
    ''' the selection is cleared the event also fires, SelectedItems(0) throws, and the empty Catch
    ''' ignores it.
    ''' </summary>
    Private Sub lvErrors_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvErrors.SelectedIndexChanged
        Try


            Select Case Me.lvErrors.SelectedItems(0).Tag.ToString

                Case "ER1"
                    Me.picInfo.Visible = True
                Case "ER2"
                    Me.picInfo.Visible = True
                Case "ER3"
                    Me.picInfo.Visible = True
                Case "ER4"
                    Me.picInfo.Visible = True
                Case "ER5"
                    Me.picInfo.Visible = True
                Case "ER6"
                    Me.picInfo.Visible = True
                Case "ER7"
                    Me.picInfo.Visible = True
                Case "ER8"
                    Me.picInfo.Visible = True
                Case "ER9"
                    Me.picInfo.Visible = True
                Case "ER10"
                    Me.picInfo.Visible = True
                Case "ER11"
                    Me.picInfo.Visible = True
                Case "ER12"
                    Me.picInfo.Visible = True
                Case "ER13"
                    Me.picInfo.Visible = True
                Case "ER14"
                    Me.picInfo.Visible = True
                Case "ER15"
                    Me.picInfo.Visible = True
                Case "ER16"
                    Me.picInfo.Visible = True
                Case "ER17"
                    Me.picInfo.Visible = True
                Case "ER18"
                    Me.picInfo.Visible = True
            End Select

        Catch

        End Try
    End Sub

    Private Sub frmSaveErrors_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Opens the error viewer for rows that carry a line number. A row text ending in "... 42"
    ''' splits on spaces with a last element of "42", so CLng gives 42 and the viewer opens at that
    ''' line. Other tags, no selection, or a non-numeric last word open nothing.
    ''' </summary>
    Private Sub btnView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' The wait cursor is restored in Finally, so it comes back even when parsing or
            ' opening the viewer fails.
            Cursor.Current = Cursors.WaitCursor
            Dim Temp() As String = Split(Me.lvErrors.SelectedItems(0).Text, " ")
            Select Case Me.lvErrors.SelectedItems(0).Tag.ToString
                Case "ER4"
                    ' ER4 rows point at the board file, and ShowDialog blocks this form until the
                    ' viewer closes.
                    frmViewError = New frmViewError(Me.lBoardFileName, CLng(Temp(UBound(Temp))))
                    frmViewError.ShowDialog()
                ' Both unmirrorable and combined unmirrorable-unrotatable geometry are shown
                ' against the library file.
                Case "ER5", "ER17"
                    frmViewError = New frmViewError(Me.lLibraryFileName, CLng(Temp(UBound(Temp))))
                    frmViewError.ShowDialog()
            End Select
        Catch

        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub frmSaveErrors_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Keeps the single column 2 pixels narrower than the list as the form resizes, so row text
        ' uses the full width.
        Me.lvErrors.Columns(0).Width = Me.lvErrors.Width - 2
    End Sub
End Class
