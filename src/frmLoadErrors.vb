' Shows the problems reported by an import as a list, with one row per error record and a critical
' or warning banner chosen from the records' severities. A caller builds the form, may set the
' board and library file names, calls SetMessage with the error array and then shows the form.
' SetMessage selects the first row, and the Load handler replays that selection so the description
' panel and the View button match the row. Each row carries a short "ERn" tag, and the selection
' and View handlers switch on that tag rather than on the numeric code. For rotation, mirroring
' and transform errors, View opens a viewer dialog on the relevant file at a line number read back
' from the row text.
Imports VB = Microsoft.VisualBasic
Imports cwUDTDEF
Imports cwLanguage
Imports cwOPTDEF

''' <summary>
''' Errors inside SetMessage, the selection handler and View are caught and dropped, so a bad record
''' or a missing selection leaves the form partly filled instead of raising to the caller.
''' </summary>
Public Class frmLoadErrors

#Region " Class Variables "
    ''' <summary>
    ''' The caller can read this after SetMessage; it is True when at least one record had Critical
    ''' severity.
    ''' </summary>
    Public CriticalError As Boolean = False
    ''' <summary>
    ''' Holds the most recently opened viewer dialog and is replaced on each View click.
    ''' </summary>
    Private frmViewError As CircuitWorks.frmViewError
    ''' <summary>
    ''' Passed to the viewer for ER4 rows; it stays Nothing unless the caller sets BoardFileName.
    ''' </summary>
    Private lBoardFileName As String
    ''' <summary>
    ''' Passed to the viewer for ER5 and ER17 rows.
    ''' </summary>
    Private lLibraryFileName As String
    Private lErrorLine As Long
    Private ShortAppName As String

#End Region

    Public Sub New()
        'Windows Form Designer generated code ----------------------------------
        MyBase.New()
        InitializeComponent()

        'Show the application name in the form's title bar ----------------------
        Me.Text = clsOptions.Instance.AppName
        ' Cached because several translated strings take the short name as an argument, both in
        ' the SetMessage banners and in the row descriptions.
        ShortAppName = clsOptions.Instance.ShortAppName

        'String Translation ---------------------------------------------------------
        clsLanguage.CurrentLanguage = clsOptions.Instance.CurrentLanguage

        'TRANSLATE FORM
        Call TranslateForm()
    End Sub

    ''' <summary>
    ''' The caption and feedback set here are only defaults; SetMessage overwrites both once it
    ''' knows whether any record is critical.
    ''' </summary>
    Private Sub TranslateForm()
        lblCaption.Text = clsLanguage.langStr(720)
        lblFeedback.Text = clsLanguage.langStr(721)
        gbErrors.Text = clsLanguage.langStr(722)
        btnView.Text = clsLanguage.langStr(723)
        btnOK.Text = clsLanguage.langStr(724)
    End Sub

#Region " Public Properties "
    'Optional -------------------------------------------------------------------
    Public Property BoardFileName() As String
        Get
            Return lBoardFileName
        End Get
        Set(ByVal Value As String)
            lBoardFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Read only by View for ER5 and ER17 rows, so set it before showing the form whenever such
    ''' rows can occur.
    ''' </summary>
    Public Property LibraryFileName() As String
        Get
            Return lLibraryFileName
        End Get
        Set(ByVal Value As String)
            lLibraryFileName = Value
        End Set
    End Property
#End Region


    ''' <summary>
    ''' Appends one row per record in array order and never clears the list, so a second call lists
    ''' both sets of records. The array is only read.
    ''' </summary>
    Public Sub SetMessage(ByRef ErrorsIn() As clsImportError)
        ' Reset so that the banner reflects only the records passed in this call.
        CriticalError = False
        Try
            Dim ErrorMessage As String
            ' For an empty array UBound gives -1 and the loop is skipped; the warning banner is
            ' still set, then selecting row 0 throws and the catch hides it. A Nothing array makes
            ' UBound throw before anything is shown.
            For i As Integer = 0 To UBound(ErrorsIn)
                ' A code with no case below adds no row, but its severity still counts toward
                ' CriticalError.
                Select Case ErrorsIn(i).ErrorCode
                    Case clsImportError.enumCodes.ER1_PROGRAM_ABORTED   'Program was not able to complete correctly
                        'ER1_PROGRAM_ABORTED = 1
                        Call AddListItem(clsLanguage.langStr(197), "ER1", 0)
                    Case clsImportError.enumCodes.ER2_NO_DATA           'IDF file appears to contain no data
                        'ER2_NO_DATA = 2
                        Call AddListItem(clsLanguage.langStr(198), "ER2", 0)
                    Case clsImportError.enumCodes.ER3_UNMATCHABLE_OUTLINE 'If none of the board outlines matches the library 3d models
                        'ER3_UNMATCHABLE_OUTLINE = 3
                        Call AddListItem(clsLanguage.langStr(199), "ER3", 0)
                    Case clsImportError.enumCodes.ER4_UNROTATABLE_GEOMETRY 'If geometry can't be rotated to fit the part
                        'ER4_UNROTATABLE_GEOMETRY = 4
                        Call AddListItem(clsLanguage.langStr(200, ErrorsIn(i).ErrorLine.ToString), "ER4", 0)
                        lErrorLine = ErrorsIn(i).ErrorLine
                    Case clsImportError.enumCodes.ER5_UNMIRRORABLE_GEOMETRY 'If geometry can't be mirrored to fit the part
                        'ER5_UNMIRRORABLE_GEOMETRY = 5
                        Call AddListItem(clsLanguage.langStr(201, ErrorsIn(i).ErrorLine.ToString), "ER5", 0)
                        lErrorLine = ErrorsIn(i).ErrorLine
                    Case clsImportError.enumCodes.ER6_UNIDENTIFIED_GEOMETRY 'If geometry can't be identified
                        'ER6_UNIDENTIFIED_GEOMETRY = 6
                        Call AddListItem(clsLanguage.langStr(202, ErrorsIn(i).ErrorLine.ToString, ErrorsIn(i).ErrorString), "ER6", 0)
                    Case clsImportError.enumCodes.ER7_NO_MODELS             'Part has no geometry
                        'ER7_NO_MODELS = 7
                        Call AddListItem(clsLanguage.langStr(203), "ER7", 0)
                    Case clsImportError.enumCodes.ER8_NO_BOARD_MODEL        'Board has no geometry
                        'ER8_NO_BOARD_MODEL = 8
                        Call AddListItem(clsLanguage.langStr(204), "ER8", 0)
                    Case clsImportError.enumCodes.ER9_NO_PART_MODELS        'Part has no geometry
                        'ER9_NO_PART_MODELS = 9
                        Call AddListItem(clsLanguage.langStr(205), "ER9", 0)
                    Case clsImportError.enumCodes.ER10_NO_PARTS             'No parts are defined in the library
                        'ER10_NO_PARTS = 10
                        Call AddListItem(clsLanguage.langStr(206), "ER10", 0)
                    Case clsImportError.enumCodes.ER11_BOARD_IDENTIFIED_BUT_ECAD_NOT 'Board refDes not in IDF, but component was found in LIB file
                        'ER11_BOARD_IDENTIFIED_BUT_ECAD_NOT = 11
                        Call AddListItem(clsLanguage.langStr(207, ErrorsIn(i).ErrorString), "ER11", 0)
                    Case clsImportError.enumCodes.ER12_BOARD_IDENTIFIED_BUT_LIB_NOT 'Board refDes not in IDF, but component was found in IDF file
                        'ER12_BOARD_IDENTIFIED_BUT_LIB_NOT = 12
                        Call AddListItem(clsLanguage.langStr(208, ErrorsIn(i).ErrorString), "ER12", 0)
                    Case clsImportError.enumCodes.ER13_COMPONENT_IDENTIFIED_BUT_ECAD_NOT 'Component refDes not in IDF, but was found in LIB file
                        'ER13_COMPONENT_IDENTIFIED_BUT_ECAD_NOT = 13
                        ErrorMessage = clsLanguage.langStr(209, ErrorsIn(i).ErrorString)
                        ' When the reference string is empty, every pair of adjacent single quotes
                        ' is removed from the formatted message, so the empty value leaves no bare
                        ' '' in the row.
                        If ErrorsIn(i).ErrorString = "" Then
                            ErrorMessage = VB.Replace(ErrorMessage, "''", "")
                        End If
                        Call AddListItem(ErrorMessage, "ER13", 0)
                    Case clsImportError.enumCodes.ER14_DEVICE_TYPE_NOT_FOUND   'No device defs found in Properties
                        'ER14_DEVICE_TYPE_NOT_FOUND = 14
                        Call AddListItem(clsLanguage.langStr(210), "ER14", 0)
                    Case clsImportError.enumCodes.ER15_PROTOTYPICAL_PART_ERROR 'Prototypical part access error
                        'ER15_PROTOTYPICAL_PART_ERROR = 15
                        Call AddListItem(clsLanguage.langStr(211, ErrorsIn(i).ErrorString), "ER15", 0)
                    Case clsImportError.enumCodes.ER16_CELL_ERROR           'Error inserting cell
                        'ER16_CELL_ERROR = 16
                        Call AddListItem(clsLanguage.langStr(212, ErrorsIn(i).ErrorString), "ER16", 0)
                    Case clsImportError.enumCodes.ER17_UNMIRRORABLE_AND_UNROTATABLE_GEOMETRY 'If geometry can't be transformed
                        'ER17_UNMIRRORABLE_AND_UNROTATABLE_GEOMETRY = 17
                        Call AddListItem(clsLanguage.langStr(213, ErrorsIn(i).ErrorLine.ToString), "ER17", 0)
                        lErrorLine = ErrorsIn(i).ErrorLine
                    Case clsImportError.enumCodes.ER18_BOARD_NOT_IN_IDF        'Board refDes not in IDF!
                        'ER18_BOARD_NOT_IN_IDF = 18
                        Call AddListItem(clsLanguage.langStr(214, ErrorsIn(i).ErrorString), "ER18", 0)

                    ' Codes ER19 to ER35 use string IDs 1063 to 1079, one per code in order. For
                    ' example, ER27 is 19 + 8, so it uses 1063 + 8 = 1071.
                    Case clsImportError.enumCodes.ER19_MATERIAL_CODE_NOT_HANDLED_RULE_1
                        'ER19_MATERIAL_CODE_NOT_HANDLED_RULE_1
                        Call AddListItem(clsLanguage.langStr(1063), "ER19", 0)
                    Case clsImportError.enumCodes.ER20_MATERIAL_CODE_NOT_HANDLED_RULE_2
                        'ER20_MATERIAL_CODE_NOT_HANDLED_RULE_2
                        Call AddListItem(clsLanguage.langStr(1064), "ER20", 0)
                    Case clsImportError.enumCodes.ER21_MULTIPLE_MATERIAL_CODES_FOUND_RULE_2
                        'ER21_MULTIPLE_MATERIAL_CODES_FOUND_RULE_2
                        Call AddListItem(clsLanguage.langStr(1065), "ER21", 0)
                    Case clsImportError.enumCodes.ER22_MULTIPLE_MATERIAL_CODES_FOUND
                        'ER22_MULTIPLE_MATERIAL_CODES_FOUND
                        Call AddListItem(clsLanguage.langStr(1066), "ER22", 0)
                    Case clsImportError.enumCodes.ER23_COMPOUND_CIRCUIT_NOT_PROCESSED
                        'ER23_COMPOUND_CIRCUIT_NOT_PROCESSED
                        Call AddListItem(clsLanguage.langStr(1067), "ER23", 0)
                    Case clsImportError.enumCodes.ER24_COMPOUND_CIRCUIT_HAS_RULE
                        'ER24_COMPOUND_CIRCUIT_HAS_RULE
                        Call AddListItem(clsLanguage.langStr(1068), "ER24", 0)
                    Case clsImportError.enumCodes.ER25_MORE_THAN_ONE_RULE_AVAILABLE
                        'ER25_MORE_THAN_ONE_RULE_AVAILABLE
                        Call AddListItem(clsLanguage.langStr(1069, ErrorsIn(i).ErrorString), "ER25", 0)
                    Case clsImportError.enumCodes.ER26_MORE_THAN_ONE_RULE_AVAILABLE_SEVERE
                        'ER26_MORE_THAN_ONE_RULE_AVAILABLE_SEVERE
                        Call AddListItem(clsLanguage.langStr(1070, ErrorsIn(i).ErrorString), "ER26", 0)
                    Case clsImportError.enumCodes.ER27_NO_RULES_AVAILABLE
                        'ER27_NO_RULES_AVAILABLE
                        Call AddListItem(clsLanguage.langStr(1071), "ER27", 0)
                    Case clsImportError.enumCodes.ER28_MATERIAL_CODE_NO_MODEL_DEF
                        'ER28_MATERIAL_CODE_NO_MODEL_DEF 
                        Call AddListItem(clsLanguage.langStr(1072), "ER28", 0)
                    Case clsImportError.enumCodes.ER29_ROTATION_BY_USER_BLOCKED
                        'ER29_ROTATION_BY_USER_BLOCKED
                        Call AddListItem(clsLanguage.langStr(1073), "ER29", 0)
                    Case clsImportError.enumCodes.ER30_UNEXPECTED_ERROR
                        'ER30_UNEXPECTED_ERROR
                        Call AddListItem(clsLanguage.langStr(1074), "ER30", 0)
                    Case clsImportError.enumCodes.ER31_NO_PURE_SHAPES
                        'ER31_NO_PURE_SHAPES
                        Call AddListItem(clsLanguage.langStr(1075), "ER31", 0)
                    Case clsImportError.enumCodes.ER32_PURE_SHAPES_NO_GOOD_MATCH
                        'ER32_PURE_SHAPES_NO_GOOD_MATCH
                        Call AddListItem(clsLanguage.langStr(1076, ErrorsIn(i).ErrorString), "ER32", 0)
                    Case clsImportError.enumCodes.ER33_NO_RULES_FOUND_PURE_SHAPE
                        'ER33_NO_RULES_FOUND_PURE_SHAPE
                        Call AddListItem(clsLanguage.langStr(1077, ErrorsIn(i).ErrorString), "ER33", 0)
                    Case clsImportError.enumCodes.ER34_NO_VALID_DEVICE_TYPES
                        'ER34_NO_VALID_DEVICE_TYPES
                        Call AddListItem(clsLanguage.langStr(1078), "ER34", 0)
                    Case clsImportError.enumCodes.ER35_MULTIPLE_GEOS_WITHIN_GRAPHIC_BLOCK
                        'ER35_MULTIPLE_GEOS_WITHIN_GRAPHIC_BLOCK
                        Call AddListItem(clsLanguage.langStr(1079), "ER35", 0)

                    ' Both missing-sheet codes share one message and the tag ER36.
                    Case clsImportError.enumCodes.ER50_MISSING_CELL_SHEET, clsImportError.enumCodes.ER51_MISSING_CELL_SHEET_ROW
                        'ER50_MISSING_CELL_SHEET
                        'ER51_MISSING_CELL_SHEET_ROW
                        Call AddListItem(clsLanguage.langStr(1331), "ER36", 0)

                    ' The row shows the record's own string untranslated, and both codes share the
                    ' tag ER37.
                    Case clsImportError.enumCodes.ER52_CELL_SKIPPED_ROW_FLAGGED, clsImportError.enumCodes.ER53_CELL_SKIPPED_DUPLICATE_REFDES
                        'ER52_CELL_SKIPPED_ROW_FLAGGED
                        'ER53_CELL_SKIPPED_DUPLICATE_REFDES
                        Call AddListItem(ErrorsIn(i).ErrorString, "ER37", 0)

                End Select

                ' Severity is checked for every record whatever its code, so one critical record
                ' anywhere sets the flag. For example, warnings at indexes 0 and 2 with a critical
                ' record at 1 still give True.
                If ErrorsIn(i).ErrorSeverity = clsImportError.enumSeverity.Critical Then
                    CriticalError = True
                End If
            Next

            ' The critical caption and both feedback texts take the short app name; the warning
            ' caption takes none.
            If CriticalError = True Then
                picCritical.Visible = True
                picWarning.Visible = False
                lblCaption.Text = clsLanguage.langStr(215, ShortAppName)
                lblFeedback.Text = clsLanguage.langStr(216, ShortAppName)
            Else
                picCritical.Visible = False
                picWarning.Visible = True
                lblCaption.Text = clsLanguage.langStr(217)
                lblFeedback.Text = clsLanguage.langStr(218, ShortAppName)
            End If

            ' Only marks the first row; the Load handler then calls the selection handler directly
            ' so the description fills in when the form opens.
            lvErrors.Items.Item(0).Selected = True

        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Every caller passes image 0, so all rows use the list's first image whatever their severity.
    ''' The leading space makes the first word of a split empty, which does not affect View because
    ''' it reads only the last word.
    ''' </summary>
    Private Sub AddListItem(ByVal TextIn As String, ByVal TagIn As String, ByVal ImageNo As Byte)
        Dim lvItem As ListViewItem

        TextIn = " " & TextIn
        If ImageNo < 0 Then
            lvItem = lvErrors.Items.Add(TextIn)
        Else
            lvItem = lvErrors.Items.Add(TextIn, ImageNo)
        End If
        ' The tag, not the text, drives the description and View handlers, so the row text can be
        ' translated freely.
        lvItem.Tag = TagIn
        ' Scrolls the list so the newest row is visible as rows are appended.
        lvItem.EnsureVisible()

        lvItem = Nothing
    End Sub

    ''' <summary>
    ''' Also fires when the selection is cleared. SelectedItems is then empty, Item(0) throws, and
    ''' the catch leaves the previous description and View state in place.
    ''' </summary>
    Private Sub lvErrors_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvErrors.SelectedIndexChanged
        Try
            Select Case lvErrors.SelectedItems.Item(0).Tag.ToString
                Case "ER1"
                    lblDescription.Text = clsLanguage.langStr(219, ShortAppName) 'Program was not able to complete correctly
                    lblDescription.Visible = True
                    picInfo.Visible = True
                    btnView.Enabled = False

                Case "ER2"
                    lblDescription.Text = clsLanguage.langStr(220, ShortAppName) 'IDF file appears to contain no data
                    lblDescription.Visible = True
                    picInfo.Visible = True
                    btnView.Enabled = False

                Case "ER3"
                    lblDescription.Text = clsLanguage.langStr(221, ShortAppName) 'If none of the board outlines matches the library 3d models
                    lblDescription.Visible = True
                    picInfo.Visible = True
                    btnView.Enabled = False

                ' View is enabled only for ER4, ER5 and ER17, the three tags btnView_Click acts
                ' on.
                Case "ER4"
                    lblDescription.Text = clsLanguage.langStr(222) 'If geometry can't be rotated to fit the part
                    lblDescription.Visible = True
                    picInfo.Visible = True
                    btnView.Enabled = True

                Case "ER5"
                    lblDescription.Text = clsLanguage.langStr(223) 'If geometry can't be mirrored to fit the part
                    lblDescription.Visible = True
                    picInfo.Visible = True
                    btnView.Enabled = True

                Case "ER6"
                    lblDescription.Text = clsLanguage.langStr(224, ShortAppName) 'If geometry is unidentified and cannot be used
                    lblDescription.Visible = True
                    picInfo.Visible = True
                    btnView.Enabled = False

                Case "ER7"
                    lblDescription.Text = clsLanguage.langStr(225, ShortAppName) 'If a part has no geometry
                    lblDescription.Visible = True
                    picInfo.Visible = True
                    btnView.Enabled = False

                Case "ER8"
                    lblDescription.Text = clsLanguage.langStr(226, ShortAppName) 'If a board has no geometry
                    lblDescription.Visible = True
                    picInfo.Visible = True
                    btnView.Enabled = False

                Case "ER9"
                    lblDescription.Text = clsLanguage.langStr(227)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                    btnView.Enabled = False

                Case "ER10"
                    lblDescription.Text = clsLanguage.langStr(228)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                    btnView.Enabled = False

                Case "ER11"
                    lblDescription.Text = clsLanguage.langStr(229)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                    btnView.Enabled = False

                Case "ER12"
                    lblDescription.Text = clsLanguage.langStr(230, ShortAppName)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                    btnView.Enabled = False

                Case "ER13"
                    lblDescription.Text = clsLanguage.langStr(231, ShortAppName)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                    btnView.Enabled = False

                Case "ER14"
                    lblDescription.Text = clsLanguage.langStr(232)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                    btnView.Enabled = False

                Case "ER15"
                    lblDescription.Text = clsLanguage.langStr(233, ShortAppName)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                    btnView.Enabled = False

                Case "ER16"
                    lblDescription.Text = clsLanguage.langStr(234, ShortAppName)
                    lblDescription.Visible = True
                    picInfo.Visible = True
                    btnView.Enabled = False

                Case "ER17"
                    lblDescription.Text = clsLanguage.langStr(235) 'If geometry can't be transformed to fit the part
                    lblDescription.Visible = True
                    picInfo.Visible = True
                    btnView.Enabled = True

                Case "ER18"
                    lblDescription.Text = clsLanguage.langStr(236) 'Board refDes not in IDF
                    lblDescription.Visible = True
                    picInfo.Visible = True
                    btnView.Enabled = False
            End Select

        Catch ex As Exception

        End Try
    End Sub

    Private Sub frmLoadErrors_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Load runs when the form is first shown. View is disabled, then enabled again when the
        ' item SetMessage selected supports viewing.
        btnView.Enabled = False
        ' Passing the list and empty arguments imitates the event; the handler reads only the
        ' current selection.
        lvErrors_SelectedIndexChanged(lvErrors, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Opens the viewer only for tags ER4, ER5 and ER17. For any other tag nothing happens apart
    ''' from the cursor change.
    ''' </summary>
    Private Sub btnView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnView.Click
        Try
            Dim VB6ItemStrings() As String
            Dim ErrorCode As String

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ' For example, a row whose text ends in "... 42" splits on spaces into words whose
            ' last element is "42", and CLng turns that into 42. If the last word is not numeric,
            ' CLng throws and the catch drops the click.
            VB6ItemStrings = Split(lvErrors.SelectedItems.Item(0).Text, " ")
            ErrorCode = lvErrors.SelectedItems.Item(0).Tag.ToString
            Select Case ErrorCode
                Case "ER4" 'Geometry can't be rotated to fit the part
                    ' ER4 opens the board file at the parsed line, while ER5 and ER17 open the
                    ' library file at that line.
                    frmViewError = New CircuitWorks.frmViewError(lBoardFileName, CLng(VB6ItemStrings(UBound(VB6ItemStrings))))
                    ' ShowDialog blocks until the viewer closes. The Finally block restores the
                    ' default cursor even when parsing or the dialog throws.
                    frmViewError.ShowDialog()
                Case "ER5", "ER17" 'Geometry can't be mirrored to fit the part
                    'Transformations errors
                    frmViewError = New CircuitWorks.frmViewError(lLibraryFileName, CLng(VB6ItemStrings(UBound(VB6ItemStrings))))
                    frmViewError.ShowDialog()
            End Select

        Catch ex As Exception

        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    Private Sub frmLoadErrors_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Keeps the single column filling the list's width. For example, a 400-pixel list gets a
        ' 398-pixel column.
        lvErrors.Columns(0).Width = lvErrors.Width - 2
    End Sub

End Class
