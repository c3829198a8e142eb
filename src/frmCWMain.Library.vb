' Part of the main form that opens and refreshes the library window, checks components against the
' library database and pairs board files with their library files. It also loads and saves filter
' rules files, builds CAD file names from the options and drives the top/bottom view buttons and
' the properties pane. The shared state is the form-level objRevisions, whose selection and first
' board most methods read. When the library window reports a change, components are re-marked
' first, then child forms and the properties pane are refreshed, in that order. Folder, naming and
' invalid-character settings all come from the option singletons.
Imports System.IO
Imports cwUDTDEF
Imports cwEDMDUDT
Imports cwPreviewCtl
Imports cwLibrary
Imports cwOPTDEF
Imports swCADFunc
Imports cwDatabase
Imports cwLanguage
Imports cwUDTIDF
Imports cwPropertiesCtl

Partial Public Class frmCWMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

#Region "Library functions"

#Region "Library Form"
    ''' <summary>
    ''' Only one library window is kept in objLibrary. A live one is restored and brought forward
    ''' instead of opening a second; a closed, disposed one cannot be shown again, so a new one
    ''' replaces it.
    ''' </summary>
    Public Sub ShowLibrary(ByVal FromToolbar As Boolean)
        If Not IsNothing(objLibrary) Then
            If Not objLibrary.IsDisposed Then
                objLibrary.WindowState = FormWindowState.Normal
                objLibrary.BringToFront()
            Else
                objLibrary = New cwLibrary.frmMain
                objLibrary.Show()
            End If
        Else
            objLibrary = New cwLibrary.frmMain
            objLibrary.Show()
        End If
    End Sub

    ''' <summary>
    ''' Does nothing while the main form is hidden or no revisions are loaded. Otherwise it re-marks
    ''' every component without overwriting 2D ones, then refreshes the child forms and, through
    ''' ShowProperties(False), the properties pane only if it is already open.
    ''' </summary>
    Private Sub objLibrary_LibraryInfoChanged() Handles objLibrary.LibraryInfoChanged
        If Me.Visible Then
            If Not objRevisions Is Nothing Then
                Cursor.Current = Cursors.WaitCursor
                MarkLibraryComponents(objRevisions, False, False)
                RefreshChildForms(True, True, "CO", False, True)
                ShowProperties(False)
                Cursor.Current = Cursors.Default
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Checks each component of board 0 in every revision, and in the latest revision, against the
    ''' library database. When OnlyLibraryComponents is set, only components whose status is CAD are
    ''' checked. Returns True when the loop finishes and False on any exception, in which case
    ''' components already handled keep their new state.
    ''' </summary>
    Private Function MarkLibraryComponents(ByRef objECADRevisionsIn As clsECADRevisions, ByVal Overwrite2DCpts As Boolean, ByVal OnlyLibraryComponents As Boolean) As Boolean
        Dim updateDB As Boolean = False
        Try
            Dim i As Integer

            For i = 0 To objECADRevisionsIn.nRevisions - 1
                For j As Integer = 0 To objECADRevisionsIn.Revisions(i).objECAD.Boards(0).nComponents - 1
                    ' With OnlyLibraryComponents True, a component with any status other than CAD
                    ' is skipped, so the database is not asked about it.
                    If OnlyLibraryComponents = True And objECADRevisionsIn.Revisions(i).objECAD.Boards(0).Components(j).Buildstatus <> clsBaseComponent.enmBuildStatus.CAD Then
                        Continue For
                    End If

                    ' updateDB is passed by reference and shared across every call in both loops,
                    ' so whatever the database sets on one component carries into the next call.
                    Dim isComponentInLibrary As Boolean = objDatabase.IsComponentInLibrary(objECADRevisionsIn.Revisions(i).objECAD.Boards(0).Components(j), False, True, Overwrite2DCpts, updateDB)
                    ' Only when the IsSwXDotWorks option is off: a component the library knows but
                    ' whose CAD file is missing on disk goes back to CanBuild, so it can be built
                    ' again.
                    If (cwOPTDEF.clsOptions.Instance.IsSwXDotWorks = False) Then
                        If isComponentInLibrary = True Then
                            If Not My.Computer.FileSystem.FileExists(objECADRevisionsIn.Revisions(i).objECAD.Boards(0).Components(j).CADPath) Then
                                objECADRevisionsIn.Revisions(i).objECAD.Boards(0).Components(j).Buildstatus = clsBaseComponent.enmBuildStatus.CanBuild
                            End If
                        End If
                    End If
                Next
            Next

            ' latest is handled on its own after the revision loop, with the same checks, and only
            ' when it exists.
            If Not objECADRevisionsIn.latest Is Nothing Then
                For j As Integer = 0 To objECADRevisionsIn.latest.objECAD.Boards(0).nComponents - 1
                    If OnlyLibraryComponents = True And objECADRevisionsIn.latest.objECAD.Boards(0).Components(j).Buildstatus <> clsBaseComponent.enmBuildStatus.CAD Then
                        Continue For
                    End If
                    Dim isComponentInLibrary As Boolean = objDatabase.IsComponentInLibrary(objECADRevisionsIn.latest.objECAD.Boards(0).Components(j), False, True, Overwrite2DCpts, updateDB)
                    If (cwOPTDEF.clsOptions.Instance.IsSwXDotWorks = False) Then
                        If isComponentInLibrary = True Then
                            If Not My.Computer.FileSystem.FileExists(objECADRevisionsIn.latest.objECAD.Boards(0).Components(j).CADPath) Then
                                objECADRevisionsIn.latest.objECAD.Boards(0).Components(j).Buildstatus = clsBaseComponent.enmBuildStatus.CanBuild
                            End If
                        End If
                    End If
                Next
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' FileNameIn's extension (its last four characters) is lowered in place and, for a library
    ''' file found with Find set, replaced with its board file path, so the caller's string changes.
    ''' It must be at least four characters long; shorter, Pos - 3 drops below 1 and Mid throws.
    ''' </summary>
    Private Function FindLibraryFile(ByRef FileNameIn As String, ByRef LibraryFile As String, ByVal Find As Boolean) As Boolean
        ' Pos is the length after lowering the extension; strExt holds the last four characters,
        ' the dot included.
        Dim Pos As Integer
        Dim strExt As String

        LibraryFile = ""
        ' Example: "Board.EMN" has length 9, so Mid(1, 5) gives "Board" and Mid(6) gives ".EMN",
        ' lowered to ".emn". The caller then gets "Board.emn" back.
        FileNameIn = Mid(FileNameIn, 1, Len(FileNameIn) - 4) & Mid(FileNameIn, Len(FileNameIn) - 3).ToLower

        Pos = Len(FileNameIn)
        strExt = Mid(FileNameIn, Pos - 3).ToLower

        ' Board extensions map to their library partner, with ".pro" as a fallback. Library
        ' extensions map back to their board file and rewrite FileNameIn. Any other extension
        ' leaves LibraryFile empty and the function ends with the Boolean default, False.
        Select Case strExt
            Case ".emn" 'From Mentor Graphics Expedition (BoardstationEM)
                LibraryFile = Replace(FileNameIn, ".emn", ".emp")
                ' Without Find, the partner path is only derived, never checked on disk, and True
                ' is returned.
                If Find Then
                    If Not My.Computer.FileSystem.FileExists(LibraryFile) Then
                        ' Only reached when the ".emp" partner is missing; when the ".pro" file is
                        ' missing too, LibraryFile is cleared and False is returned.
                        LibraryFile = Replace(FileNameIn, ".emn", ".pro")
                        If Not My.Computer.FileSystem.FileExists(LibraryFile) Then
                            LibraryFile = ""
                            Return False
                        Else
                            Return True
                        End If
                    Else
                        Return True
                    End If
                Else
                    Return True
                End If
            Case ".brd" 'From Mentor Graphics Board Station
                LibraryFile = Replace(FileNameIn, ".brd", ".lib")
                If Find Then
                    If Not My.Computer.FileSystem.FileExists(LibraryFile) Then
                        LibraryFile = Replace(FileNameIn, ".brd", ".pro")
                        If Not My.Computer.FileSystem.FileExists(LibraryFile) Then
                            LibraryFile = ""
                            Return False
                        Else
                            Return True
                        End If
                    Else
                        Return True
                    End If
                Else
                    Return True
                End If
            Case ".bdf" 'From Mentor Graphics Design Architect
                LibraryFile = Replace(FileNameIn, ".bdf", ".ldf")
                If Find Then
                    If Not My.Computer.FileSystem.FileExists(LibraryFile) Then
                        LibraryFile = Replace(FileNameIn, ".bdf", ".pro")
                        If Not My.Computer.FileSystem.FileExists(LibraryFile) Then
                            LibraryFile = ""
                            Return False
                        Else
                            Return True
                        End If
                    Else
                        Return True
                    End If
                Else
                    Return True
                End If
            Case ".idb" 'From Mentor Graphics I-Design
                LibraryFile = Replace(FileNameIn, ".idb", ".idl")
                If Find Then
                    If Not My.Computer.FileSystem.FileExists(LibraryFile) Then
                        LibraryFile = Replace(FileNameIn, ".idb", ".pro")
                        If Not My.Computer.FileSystem.FileExists(LibraryFile) Then
                            LibraryFile = ""
                            Return False
                        Else
                            Return True
                        End If
                    Else
                        Return True
                    End If
                Else
                    Return True
                End If
            ' From here on, the input is itself the library file. With Find, FileNameIn is
            ' rewritten to the board path, and it stays rewritten even when that board is missing
            ' and False is returned.
            Case ".emp" 'From Mentor Graphics Expedition (BoardstationEM)
                LibraryFile = FileNameIn
                If Find Then
                    FileNameIn = Replace(FileNameIn, ".emp", ".emn")
                    If My.Computer.FileSystem.FileExists(FileNameIn) Then
                        Return True
                    Else
                        LibraryFile = ""
                        Return False
                    End If
                Else
                    Return True
                End If
            Case ".lib" 'From Mentor Graphics Board Station
                LibraryFile = FileNameIn
                If Find Then
                    FileNameIn = Replace(FileNameIn, ".lib", ".brd")
                    If My.Computer.FileSystem.FileExists(FileNameIn) Then
                        Return True
                    Else
                        LibraryFile = ""
                        Return False
                    End If
                Else
                    Return True
                End If
            Case ".pro" 'From Mentor Graphics Board Station
                LibraryFile = FileNameIn
                If Find Then
                    ' A ".pro" input always maps back to ".brd", even though ".pro" is also the
                    ' fallback for the other board types.
                    FileNameIn = Replace(FileNameIn, ".pro", ".brd")
                    If My.Computer.FileSystem.FileExists(FileNameIn) Then
                        Return True
                    Else
                        LibraryFile = ""
                        Return False
                    End If
                Else
                    Return True
                End If
            Case ".ldf" 'From Mentor Graphics Design Architect
                LibraryFile = FileNameIn
                If Find Then
                    FileNameIn = Replace(FileNameIn, ".ldf", ".bdf")
                    If My.Computer.FileSystem.FileExists(FileNameIn) Then
                        Return True
                    Else
                        LibraryFile = ""
                        Return False
                    End If
                Else
                    Return True
                End If
            Case ".idl" 'From Mentor Graphics I-Design
                LibraryFile = FileNameIn
                If Find Then
                    FileNameIn = Replace(FileNameIn, ".idl", ".idb")
                    If My.Computer.FileSystem.FileExists(FileNameIn) Then
                        Return True
                    Else
                        LibraryFile = ""
                        Return False
                    End If
                Else
                    Return True
                End If
            Case Else
        End Select

    End Function

    ''' <summary>
    ''' With an empty FullPath a file dialog is shown and FullPath is set to the chosen file, or to
    ''' "" on cancel. Returns the loaded rules, or Nothing on cancel or failed load. Rules are still
    ''' returned when the import dialog is cancelled, but are only applied to board 0 when it is
    ''' accepted.
    ''' </summary>
    Public Function OpenFilterRulesFile(ByRef FullPath As String, ByRef Success As Boolean, ByRef UserCancelled As Boolean) As clsRules
        Dim objRules As clsRules = Nothing
        Dim ImportRules As New clsRulesSerializer
        Dim objOpenFile As New OpenFileDialog
        Dim strPath As String = ""
        ' Starts as OK, so a FullPath passed in skips the dialog and goes straight to loading.
        Dim DialogResult As DialogResult = Windows.Forms.DialogResult.OK

        If FullPath = "" Then
            If cwOPTDEF.clsOptions.Instance.LastFolder = "" Then
                ' The first time with no remembered folder, the dialog opens in the Examples
                ' folder next to the executable.
                cwOPTDEF.clsOptions.Instance.LastFolder = App_Path() & "Examples\"
            End If
            objOpenFile.Title = clsLanguage.langStr(24, ShortAppname)
            objOpenFile.Filter = ShortAppname & " filter file (*.cwf)|*.cwf"
            objOpenFile.InitialDirectory = cwOPTDEF.clsOptions.Instance.LastFolder
            DialogResult = objOpenFile.ShowDialog()
            strPath = objOpenFile.FileName
            FullPath = strPath

        Else
            strPath = FullPath
        End If

        ' A cancelled dialog sets Success to False here. When the path is empty without a cancel,
        ' Success is left as the caller passed it.
        If DialogResult = Windows.Forms.DialogResult.Cancel Then
            UserCancelled = True
            Success = False
        Else
            UserCancelled = False
            If strPath <> "" Then
                Cursor.Current = Cursors.WaitCursor
                objRules = ImportRules.LoadRules(strPath, Success)
                Cursor.Current = Cursors.Default

                ' Falls back to the loader for the earlier file layout; Success then reflects that
                ' second attempt only.
                If Success = False Then
                    'If could not load filter from the current version of the serialized object, try to load filter from earlier file version
                    objRules = ImportRules.LoadRulesFromEarlierFile(strPath, Success)
                End If

                If Success = True Then
                    Dim frm As New frmImportFilters
                    frmImportFilters.SetRules(objRules)
                    frmImportFilters.ShowDialog()

                    If frmImportFilters.UserCancelled Then
                        UserCancelled = True
                    Else
                        ' Applying the rules changes board 0 of the loaded revisions, so
                        ' objRevisions must be set before a file is opened.
                        objRevisions.objECAD.Boards(0).ApplyRules(objRules)
                    End If
                End If
            End If
        End If

        Return objRules

    End Function

    ''' <summary>
    ''' True as soon as any non-plated or plated hole in the main hole list has a non-empty
    ''' user-defined name; non-plated holes are checked first. False when both lists are empty or no
    ''' hole has a name.
    ''' </summary>
    Public Function IsFileContainsCustomNames() As Boolean
        For i As Integer = 0 To objMainFormHoleslist.listNonPlatedHoles.Count - 1
            Dim userDefinedname As String = objMainFormHoleslist.listNonPlatedHoles(i).userDefinedName
            If (Not (userDefinedname Is Nothing) AndAlso Not String.IsNullOrEmpty(userDefinedname)) Then
                Return True
            End If
        Next

        For i As Integer = 0 To objMainFormHoleslist.listPlatedHoles.Count - 1
            Dim userDefinedname As String = objMainFormHoleslist.listPlatedHoles(i).userDefinedName
            If Not (userDefinedname Is Nothing) AndAlso Not (String.IsNullOrEmpty(userDefinedname)) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The dialog is seeded with the board name as the file name. Returns the serializer's result
    ''' after a message about success or failure. Returns False on dialog cancel, and the Boolean
    ''' default False after an exception is shown.
    ''' </summary>
    Public Function SaveFilterRulesFile(ByRef objRules As clsRules) As Boolean
        Dim objSaveFile As New SaveFileDialog
        Dim fileName As String = ""
        Dim objSerializer As clsRulesSerializer = New clsRulesSerializer
        Try
            If cwOPTDEF.clsOptions.Instance.LastFolder = "" Then
                cwOPTDEF.clsOptions.Instance.LastFolder = App_Path()
            End If
            objSaveFile.Filter = ShortAppname & " Filter File (*.cwf)|*.cwf"
            ' LastFolder is stored with a trailing backslash, so GetDirectoryName gives the folder
            ' itself: "C:\App\" becomes "C:\App".
            objSaveFile.InitialDirectory = Path.GetDirectoryName(cwOPTDEF.clsOptions.Instance.LastFolder)

            fileName = objRevisions.BoardName
            objSaveFile.FileName = fileName
            If objSaveFile.ShowDialog = DialogResult.OK Then
                fileName = objSaveFile.FileName
                Cursor.Current = Cursors.WaitCursor
                Dim blnSuccessful As Boolean = objSerializer.SaveRules(fileName, objRules)
                Cursor.Current = Cursors.Default

                If blnSuccessful = True Then
                    ShowMessage(clsLanguage.langStr(25, fileName), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Else
                    ShowMessage(clsLanguage.langStr(26, fileName), MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                End If
                Return blnSuccessful
            Else
                Return False
            End If
        Catch ex As Exception
            ShowMessage(ex.ToString, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End Try
    End Function
#End Region

#Region "Functions"
    ''' <summary>
    ''' False when no CAD interface object exists or it reports an empty executable path; True
    ''' otherwise.
    ''' </summary>
    Private Function IsCADInstalled() As Boolean
        If objCADInterface Is Nothing Then
            Return False
        ElseIf objCADInterface.GetCADExePath = "" Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Removes every character of the library list plus the user list, one at a time. Example: with
    ''' the lists "/" and "\", "a/b\c" becomes "abc". Empty lists return the input unchanged, and a
    ''' character listed twice does no harm.
    ''' </summary>
    Private Function RemoveInvalidChars(ByVal StringIn As String) As String
        Dim CharList As String
        Dim InvalidChar As String
        Dim Pos As Integer

        CharList = cwOPTDEF.clsOptions.Instance.LibraryInvalidChars & cwOPTDEF.clsOptions.Instance.UserInvalidChars

        Pos = Len(CharList)

        For i As Integer = 1 To Pos
            InvalidChar = Mid(CharList, i, 1)
            StringIn = Replace(StringIn, InvalidChar, "")
        Next i

        Return StringIn
    End Function

    Private Function App_Path() As String
        ' The trailing backslash lets callers append folder or file names directly, as in
        ' "Examples\".
        Return Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) & "\"
    End Function

    ''' <summary>
    ''' Builds the full CAD file path for a component from the naming options. Boards go under
    ''' BoardPath, chips and PCB parts under ComponentPath, and all other types under OutlinePath
    ''' with the board name as a prefix. Any exception returns just the component name, with no
    ''' folder or extension.
    ''' </summary>
    Private Function GenerateCADName(ByRef ComponentIn As clsBaseComponent, ByVal BoardName As String) As String
        Dim BaseName As String = ""
        Dim CADName As String = ""

        Try
            Select Case ComponentIn.Type
                Case clsBaseComponent.ComponentType.COMP_BOARD
                    CADName = cwOPTDEF.clsLocalOptions.Instance.BoardPath & RemoveInvalidChars(ComponentIn.Name) & cwOPTDEF.clsOptions.Instance.CADPartExt
                Case clsBaseComponent.ComponentType.COMP_CMOS_CHIP, clsBaseComponent.ComponentType.COMP_PCB_PART
                    ' PrimaryName 0 bases the name on the part name; any other value uses the part
                    ' number.
                    Select Case cwOPTDEF.clsOptions.Instance.PrimaryName
                        Case 0
                            BaseName = RemoveInvalidChars(ComponentIn.Name)
                        Case Else
                            BaseName = RemoveInvalidChars(ComponentIn.PartNumber)
                    End Select

                    ' A SecondaryName of 0 means no suffix and no delimiter. An unknown delimiter
                    ' value adds nothing between the two parts.
                    If cwOPTDEF.clsOptions.Instance.SecondaryName > 0 Then
                        Select Case cwOPTDEF.clsOptions.Instance.NameDelimiter
                            Case 0 '---- Underscore
                                BaseName = BaseName & "_"
                            Case 1 '---- Minus
                                BaseName = BaseName & "-" '---- Use "-" instead of MINUS because somehow it doesn't get processed correctly
                            Case 2 '---- Space
                                BaseName = BaseName & " "
                        End Select

                        Select Case cwOPTDEF.clsOptions.Instance.SecondaryName
                            Case 1 '---- Custom value 
                                ' Takes the first number from 1 to 1000 whose file does not yet
                                ' exist in the component folder. When all 1000 exist, no number is
                                ' appended.
                                For i As Integer = 1 To 1000
                                    If Not My.Computer.FileSystem.FileExists(cwOPTDEF.clsLocalOptions.Instance.ComponentPath & BaseName & i & cwOPTDEF.clsLocalOptions.Instance.CADPartExt) Then
                                        BaseName = BaseName & i
                                        Exit For
                                    End If
                                Next
                            Case 2 '---- Part Name
                                ' Example: PrimaryName 1, part number "10k", delimiter 0 and
                                ' SecondaryName 2 with name "R1" give ComponentPath & "10k_R1" &
                                ' the CAD extension.
                                BaseName = BaseName & RemoveInvalidChars(ComponentIn.Name)
                            Case 3 '---- Part Number
                                BaseName = BaseName & RemoveInvalidChars(ComponentIn.PartNumber)
                        End Select
                        CADName = cwOPTDEF.clsLocalOptions.Instance.ComponentPath & BaseName & cwOPTDEF.clsOptions.Instance.CADPartExt
                    Else
                        CADName = cwOPTDEF.clsLocalOptions.Instance.ComponentPath & BaseName & cwOPTDEF.clsOptions.Instance.CADPartExt
                    End If
                Case Else
                    ' Example: board "Main" and outline "Top" give OutlinePath & "Main_Top" & the
                    ' CAD extension, both parts stripped of invalid characters.
                    CADName = cwOPTDEF.clsLocalOptions.Instance.OutlinePath & RemoveInvalidChars(BoardName) & "_" & RemoveInvalidChars(ComponentIn.Name) & cwOPTDEF.clsOptions.Instance.CADPartExt

            End Select
            Return CADName
        Catch ex As Exception
            Return ComponentIn.Name
        End Try

    End Function

    ''' <summary>
    ''' The two view buttons act as a pair, one checked. The child preview is only told when
    ''' UpdatePreview is set, so a caller that got the change from the preview can just sync the
    ''' buttons.
    ''' </summary>
    Private Sub ShowBottomView(ByVal UpdatePreview As Boolean)
        btnTopView.Checked = False
        btnBottomView.Checked = True
        If UpdatePreview Then
            objChildForm.ShowBottomView()
        End If
    End Sub

    ''' <summary>
    ''' Mirror of ShowBottomView: checks Top, unchecks Bottom, and redraws the preview only on
    ''' request.
    ''' </summary>
    Private Sub ShowTopView(ByVal UpdatePreview As Boolean)
        btnTopView.Checked = True
        btnBottomView.Checked = False
        If UpdatePreview Then
            objChildForm.ShowTopView()
        End If
    End Sub

#Region "Properties"

    ''' <summary>
    ''' With ShowForm False this only refreshes a pane already shown. With ShowForm True it opens
    ''' the pane and hides the filters pane. Several selected items, or one item with cptID 0 whose
    ''' node type is neither RV nor ID, show group properties. Every other single selection shows
    ''' item properties.
    ''' </summary>
    Private Sub ShowProperties(ByVal ShowForm As Boolean)
        Dim blnShowGroupProperties As Boolean
        If ShowForm = False And barProperties.Visible = False Then
            Exit Sub
        End If

        If barFilters.Visible And ShowForm Then barFilters.Visible = False

        ' No selection leaves the pane as it is, even when ShowForm asked for it to open.
        If objRevisions.nSelectedItems = 0 Then
            Exit Sub
        ElseIf objRevisions.nSelectedItems > 1 Then
            blnShowGroupProperties = True
        ElseIf objRevisions.selectedItems(0).cptID = 0 Then
            If objRevisions.selectedItems(0).nodeType = "RV" Or objRevisions.selectedItems(0).nodeType = "ID" Then
                blnShowGroupProperties = False
            Else
                blnShowGroupProperties = True
            End If
        End If

        If barProperties.Visible = False And ShowForm = True Then
            ' The library-specific controls of the component panel are hidden each time the pane
            ' is opened from hidden.
            ctlComponent.HideCWLibrarySpecificControls()
            barProperties.Visible = True
            PropertiesDockContainer.Visible = True
            DockContainerItemProperties.Visible = True
        End If
        If blnShowGroupProperties = True Then
            HelpID = 457
            ' Panel2 is hidden while the splitter moves to a third of the height and then shown
            ' again, with the group control loaded with the revisions.
            If SplitContainerProperties.SplitterDistance < 2 Then
                SplitContainerProperties.Panel2.Hide()
            End If
            SplitContainerProperties.SplitterDistance = CInt(SplitContainerProperties.Height / 3)
            ctlGroup.Visible = True
            ctlGroup.LoadObjECAD(objRevisions, True, True)
            SplitContainerProperties.Panel2.Show()
        Else
            ' The splitter closes to 0 so only the item panel shows. It is filled from the most
            ' recently selected item, the last one in selectedItems.
            If SplitContainerProperties.SplitterDistance > 2 Then
                SplitContainerProperties.Panel2.Hide()
            End If
            SplitContainerProperties.SplitterDistance = 0
            ctlGroup.Visible = False
            ShowItemProperties(objRevisions.selectedItems(objRevisions.nSelectedItems - 1))
            SplitContainerProperties.Panel2.Show()

        End If
    End Sub

    ''' <summary>
    ''' Saves the given item, or the last selected item when Nothing is passed. Does nothing when no
    ''' item is selected, even if one was passed.
    ''' </summary>
    Private Sub SaveProperties(ByRef objSelectedItem As clsSelectedItem)
        If objRevisions.nSelectedItems = 0 Then
            Exit Sub
        Else
            If IsNothing(objSelectedItem) Then
                SaveItemProperties(objRevisions.selectedItems(objRevisions.nSelectedItems - 1))
            Else
                SaveItemProperties(objSelectedItem)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Passes straight to the shared clsSWFunc instance.
    ''' </summary>
    Public Sub ShowPropertiesInSW()
        clsSWFunc.Instance().ShowProperties()
    End Sub

#End Region

#End Region
End Class
