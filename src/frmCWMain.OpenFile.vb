' Opens a board file picked in a dialog or passed in by path, chooses a translator from the file
' extension, turns the file into a revisions object and shows it in an MDI child window.
' GetECADObject does the translation. It stores its result in the form-level objRevisions, which
' OpenECADFile, ApplyFiltersOnOpenedFile and BuildinCAD then read. The child-window lookups search
' the open MDI children by board name, file path or folder. The EDMD loader uses the folder lookup
' to merge an incoming message into data that is already open. ApplyFiltersOnOpenedFile has to run
' after objRevisions and objChildForm are set, which is why OpenECADFile calls it near its end.
#Region "Imports"
Imports System.IO
Imports System.Xml
Imports DevComponents.AdvTree
Imports DevComponents.DotNetBar
Imports cwUDTDEF.clsBaseComponent
Imports cwUDTDEF.clsBoard
Imports cwUDTDEF.clsECADRevisions
Imports cwUDTDEF.clsRevision
Imports cwUDTDEF.clsImportError
Imports cwUDTDEF.clsRules
Imports cwUDTDEF.clsUDTDEF
Imports cwUDTDEF.clsFilterTypes
Imports cwUDTDEF.clsIDFNodes
Imports cwUDTDEF.clsComponent
Imports cwUDTDEF.clsKeepout
Imports cwIDF4UDT
Imports cwPADSUDT
Imports cwIDFUDT
Imports cwDatabase.clsLibrary
Imports cwOPTDEF
Imports cwOPTDEF.clsOptions
Imports cwOPTDEF.clsLocalOptions
Imports swCADFunc.clsSWFunc
Imports cwEDMDUDT.Messaging
Imports cwUDTDEF
Imports cwLanguage.clsLanguage
Imports System.Windows.Forms

#End Region
Partial Public Class frmCWMain
    Inherits Office2007RibbonForm

#Region "Main Menu"

    ''' <summary>
    ''' Returns True only when a board was translated and displayed. It returns False on a cancelled
    ''' dialog, a missing or zero-length file, a declined library prompt, a failed EDMD load or a
    ''' critical error confirmed in the error dialog. An empty PathIn opens a file dialog first. On
    ''' success it also updates objRevisions, objChildForm, nWindows, the last folder option and the
    ''' MRU list.
    ''' </summary>
    Public Function OpenECADFile(ByVal PathIn As String) As Boolean
        Dim dlgOpen As New OpenFileDialog
        Dim objWait As frmWait
        Dim objErrors As clsImportError() = Nothing
        Dim EDMDInformationCollected As Boolean = False

        Dim strFile As String = ""
        Dim strLibraryFile As String = ""
        Dim dlgAnswer As DialogResult
        ' This starts as OK so that a path passed in by the caller gets past the Cancel test
        ' further down without any dialog being shown.
        Dim dlgResponse As DialogResult = Windows.Forms.DialogResult.OK

        Dim ErrorsFound As Boolean = False
        Dim fileExtension As String

        Dim Success As Boolean = True
        Dim objChildWindow As frmCWChild = Nothing

        ' GetECADObject fills this ByRef. It becomes True when the EDMD data was built on top of
        ' revisions already held by an open window in the same folder, so that window is reused
        ' instead of a new one being created.
        Dim EDMDMessagesProcessed As Boolean = False

        If (PathIn = "") Then
            ' On first use there is no remembered folder, so the dialog starts in the Examples
            ' folder under the application path.
            If (clsOptions.Instance.LastFolder = "") Then
                clsOptions.Instance.LastFolder = App_Path() & "Examples\"
            End If

            dlgOpen.Title = langStr(480)
            ' The first filter entry combines every supported extension so that all loadable files
            ' show by default. The entries after it narrow the list to one format each.
            dlgOpen.Filter = "IDF, PADS, ProStep and " & ShortAppname & " files (*.emn;*.brd;*.bdf;*.idb;*.asc;*.idf;*.idx;*.xml;*.idz;*.cwx)|*.emn;*.brd;*.bdf;*.idb;*.asc;*.idf;*.idx;*.xml;*.idz;*.cwx|" &
                             "PADS 2005/2007 File (*.asc)|*.asc|" &
                             "IDF 2/3 File (*.emn)|*.emn|" &
                             "IDF 2/3 File (*.brd)|*.brd|" &
                             "IDF 2/3 File (*.bdf)|*.bdf|" &
                             "IDF 2/3 File (*.idb)|*.idb|" &
                             "ProStep EDMD File (*.idx)|*.idx|" &
                             "ProStep EDMD File (*.xml)|*.xml|" &
                             "ProStep EDMD Archive (*.idz)|*.idz|" &
                             "IDF 4 File (*.idf)|*.idf|" &
                             ShortAppname & " Data File (*.cwx)|*.cwx"

            dlgOpen.InitialDirectory = clsOptions.Instance.LastFolder
            dlgOpen.FileName = ""
            dlgResponse = dlgOpen.ShowDialog

            If (dlgResponse = Windows.Forms.DialogResult.Cancel) Then
                Return False
            End If

            strFile = dlgOpen.FileName
        Else
            strFile = PathIn
        End If

        Dim fileDetails As FileInfo = My.Computer.FileSystem.GetFileInfo(strFile)

        ' A missing file only clears Success. The shared tail below still runs, so an already open
        ' child window gets activated again.
        If (dlgResponse = Windows.Forms.DialogResult.Cancel Or Not File.Exists(strFile)) Then
            Success = False
        Else
            ' An empty file is rejected with a message before any translator or wait form is
            ' created, and the function returns at once.
            If fileDetails.Length = 0 Then
                MessageBoxEx.Show(langStr(2214),
                        Appname,
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Information)
                Return False
            End If

            If (strFile <> "") Then
                objWait = New frmWait

                ' The extension is lowercased so that upper-case names such as BOARD.ASC match the
                ' same cases as lower-case ones.
                fileExtension = System.IO.Path.GetExtension(strFile).ToLower

                ' .asc goes to the PADS reader, .idf to IDF 4, .cwx to the serialized UDT format
                ' and .idx/.xml/.idz to EDMD. Every other extension, such as .emn, .brd, .bdf or
                ' .idb, is read as IDF 3, which also needs a library file.
                Select Case fileExtension
                    Case ".asc" 'PADS

                        ' The wait form is shown and DoEvents is called so the form paints before
                        ' the translation blocks the UI thread. Every branch closes it again
                        ' afterwards.
                        objWait.Show() : Application.DoEvents()
                        objRevisions = GetECADObject(strFile, "", clsECADRevisions.eSourceFormat.PADS, ErrorsFound, objErrors)
                        objWait.Close()

                    Case ".idf" 'IDF 4
                        objWait.Show() : Application.DoEvents()
                        objRevisions = GetECADObject(strFile, "", clsECADRevisions.eSourceFormat.IDF40, ErrorsFound, objErrors)
                        objWait.Close()

                    Case ".cwx" ' ECADModelWorks
                        objWait.Show() : Application.DoEvents()
                        objRevisions = GetECADObject(strFile, "", clsECADRevisions.eSourceFormat.UDT, ErrorsFound, objErrors)
                        objWait.Close()

                    ' EDMD200 here only selects the EDMD branch in GetECADObject, which detects
                    ' the schema version from the file contents. EDMDInformationCollected later
                    ' makes the window caption use the board name instead of the file name.
                    Case ".idx", ".xml", ".idz" 'ProSTEP or archive.
                        EDMDInformationCollected = True
                        objWait.Show() : Application.DoEvents()
                        objRevisions = GetECADObject(strFile, "", clsECADRevisions.eSourceFormat.EDMD200, ErrorsFound, objErrors, EDMDMessagesProcessed)

                        If Not (objRevisions Is Nothing) Then
                            ' After a merge, the window holding the earlier data is found through
                            ' the folder of the first revision's file path, and that window
                            ' receives the combined revisions.
                            If EDMDMessagesProcessed Then
                                objChildWindow = GetChildWindowFromFolderName(
                                    objRevisions.Revisions(0).ECADFilePath, False)
                            End If

                            For Each rev As clsRevision In objRevisions.Revisions
                                UpdateMessage(rev.ECADFilePath, 1)
                            Next

                            ' If we open an EDMD file, use EDMD and don't allow to change setting.
                            clsOptions.Instance.UseEDMD = True
                        Else
                            Success = False
                        End If

                        objWait.Close()
                        ' The sync button is disabled after any EDMD open attempt, whether or not
                        ' the load succeeded.
                        btnSync.Enabled = False

                    Case Else
                        ' When FindLibraryFile finds no companion library, the user chooses. Yes
                        ' browses for a library, No asks whether to open the board without one,
                        ' and Cancel aborts.
                        If Not FindLibraryFile(strFile, strLibraryFile, True) Then
                            dlgAnswer = ShowMessage(langStr(15), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

                            If (dlgAnswer = Windows.Forms.DialogResult.Yes) Then
                                dlgOpen.FileName = ""
                                ' The same dialog object is reused for the library. FileName is
                                ' cleared so the board file name is not offered again, and the
                                ' filter switches to library extensions.
                                dlgOpen.Filter = "IDF Library Files (*.emp;*.lib;*.pro;*.ldf;*.idl)|*.emp;*.lib;*.pro;*.ldf;*.idl"

                                dlgOpen.ShowDialog()
                                strLibraryFile = dlgOpen.FileName

                                ' Closing the library dialog without choosing a file leaves
                                ' FileName empty, and that is treated as an abort.
                                If (strLibraryFile = "") Then
                                    Success = False
                                Else
                                    objWait.Show() : Application.DoEvents()
                                    objRevisions = GetECADObject(strFile, strLibraryFile, clsECADRevisions.eSourceFormat.IDF30, ErrorsFound, objErrors)
                                    objWait.Close()
                                End If
                            ElseIf dlgAnswer = DialogResult.Cancel Then
                                Success = False
                            Else
                                'Open the board without a library file?
                                dlgAnswer = ShowMessage(langStr(16, ShortAppname), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                                If (dlgAnswer = Windows.Forms.DialogResult.Yes) Then
                                    'Yes: open it without one.
                                    objWait.Show() : Application.DoEvents()
                                    ' strLibraryFile is still empty on this path, so the IDF 3
                                    ' translator receives "" as the library.
                                    objRevisions = GetECADObject(strFile, strLibraryFile, clsECADRevisions.eSourceFormat.IDF30, ErrorsFound, objErrors)
                                    objWait.Close()
                                Else
                                    Success = False
                                End If


                            End If
                        Else
                            objWait.Show() : Application.DoEvents()
                            objRevisions = GetECADObject(strFile, strLibraryFile, clsECADRevisions.eSourceFormat.IDF30, ErrorsFound, objErrors)
                            objWait.Close()
                        End If
                End Select

                ' The load-error dialog is shown only for interactive use. Under API calls the
                ' dialog and its critical-error check are skipped, so Success keeps the value set
                ' above.
                If (ErrorsFound And Not IsAPICall) Then
                    Dim objLoadErrors As New frmLoadErrors
                    objLoadErrors.BoardFileName = strFile
                    objLoadErrors.LibraryFileName = strLibraryFile

                    objLoadErrors.SetMessage(objErrors)

                    objLoadErrors.ShowDialog()

                    ' A critical error confirmed in the dialog discards the translated data, so
                    ' nothing is displayed.
                    If objLoadErrors.CriticalError Then
                        objRevisions = Nothing
                        Success = False
                    End If
                End If
            Else
                Success = False
            End If
        End If

        Windows.Forms.Cursor.Current = Cursors.WaitCursor

        If (Success) Then
            ' The opened file path is stamped on a revision unless the data is EDMD with its own
            ' path already set, or comes from PADS. An EDMD result with an empty ECADFilePath
            ' still gets the path. With three revisions the path goes on Revisions(2), and with
            ' one revision on Revisions(0).
            If (Not (objRevisions.SourceFormat = clsECADRevisions.eSourceFormat.EDMD200) Or objRevisions.ECADFilePath = "") _
                        AndAlso objRevisions.SourceFormat <> clsECADRevisions.eSourceFormat.PADS Then
                If objRevisions.nRevisions = 1 Then
                    objRevisions.Revisions(0).ECADFilePath = strFile
                Else
                    objRevisions.Revisions(objRevisions.nRevisions - 1).ECADFilePath = strFile
                End If
            End If

            MarkLibraryComponents(objRevisions, False, False)

            ' LastFolder receives the full file path of the board, the same value GetECADObject
            ' stores after an error-free load. It is then saved with the other options.
            clsOptions.Instance.LastFolder = strFile
            clsOptions.Instance.Save()

            objMRU.AddItem(strFile)
            RefreshMRU()

            ' A new child window is created unless the EDMD merge found an existing one. nWindows
            ' is counted only for new windows, and the count drives the layout choices below.
            If objChildWindow Is Nothing Then
                objChildForm = New frmCWChild()
                ' When opening a new board in API, DO NOT ALLOW TO MODIFY SETTINGS
                objChildForm.IsAPICall = Me.IsAPICall

                nWindows = nWindows + 1

                objChildForm.UseNewPreview = UseNewPreview
                If EDMDInformationCollected Then
                    ' EDMD windows are titled with the board name from the data, and other windows
                    ' with the bare file name.
                    objChildForm.FormCaption = objRevisions.BoardName
                Else
                    objChildForm.FormCaption = System.IO.Path.GetFileName(strFile)
                End If
                objChildForm.MdiParent = Me

                objChildForm.SetobjRevisions(objRevisions)
            Else
                ' When a window is reused, only its revisions are replaced. The toolbars and the
                ' main form are refreshed here so they reflect the merged data.
                objChildForm = objChildWindow

                objChildForm.SetobjRevisions(objRevisions)

                SetToolbars(objRevisions)
                Me.Refresh()
            End If

            ' The first window opens maximized. The second one makes the main form tile both
            ' windows vertically at the end of this block, and later windows keep their default
            ' placement.
            If nWindows = 1 Then objChildForm.WindowState = FormWindowState.Maximized
            objChildForm.Visible = True
            ' Both forms are made visible and the main form is restored from minimized so that the
            ' loaded board ends up on screen.
            Me.Visible = True

            If Me.WindowState = FormWindowState.Minimized Then
                Me.WindowState = FormWindowState.Normal
            End If

            'Open DECALS and assign images for preview and model
            If objRevisions.objECAD.Boards(0).nTraces > 0 Then
                ' Trace decal bitmaps are prepared only when the first board has traces. The board
                ' name is cut at its last dot and then after its last forward slash. For example,
                ' "lib/pcb1.cpf" becomes "pcb1". A name without a dot is left unchanged.
                Try
                    Dim BMP_TopTracesFile As String
                    Dim BMP_BottomTracesFile As String
                    Dim boardName As String = objRevisions.objECAD.Boards(0).Name

                    'In new mode, board name is filename. Else board name is cpf file name.
                    Dim dotpos As Integer = boardName.LastIndexOf(".", System.StringComparison.InvariantCultureIgnoreCase)
                    If dotpos <> -1 Then
                        boardName = boardName.Substring(0, dotpos)

                        ' In standard mode the CPF file includes the path.
                        ' We need to remove that. Check if there is anything that looks like a path separator in it.
                        If boardName.Contains("/") Then
                            boardName = boardName.Substring(boardName.LastIndexOf("/") + 1)
                        End If
                    End If
                    Dim strPathComp As String = clsLocalOptions.Instance.ComponentPath

                    dotpos = strPathComp.LastIndexOf("Components", System.StringComparison.InvariantCultureIgnoreCase)
                    If dotpos <> -1 Then
                        strPathComp = strPathComp.Substring(0, dotpos)
                    End If

                    ' DecalsPath is concatenated directly, so it has to end with a separator.
                    ' Board "pcb1" gives "pcb1_top.bmp" and "pcb1_bottom.bmp" in that folder.
                    BMP_TopTracesFile = clsLocalOptions.Instance.DecalsPath & boardName & "_top.bmp"
                    BMP_BottomTracesFile = clsLocalOptions.Instance.DecalsPath & boardName & "_bottom.bmp"

                    objChildForm.ctlPreview.topTracesBMP = BMP_TopTracesFile
                    objChildForm.ctlPreview.bottomTracesBMP = BMP_BottomTracesFile
                    objCADInterface.SetDecalImages(BMP_TopTracesFile, BMP_BottomTracesFile)

                    ' Only the paths are assigned in this block. The folder is created so the
                    ' bitmaps can be written there later.
                    If Not Directory.Exists(clsLocalOptions.Instance.DecalsPath) Then
                        Directory.CreateDirectory(clsLocalOptions.Instance.DecalsPath)
                    End If
                Catch ex As Exception
                    'Could not set decals so don't use them
                    objChildForm.ctlPreview.topTracesBMP = String.Empty
                    objChildForm.ctlPreview.bottomTracesBMP = String.Empty
                    objCADInterface.SetDecalImages(String.Empty, String.Empty)
                    ' Any exception while setting decals clears both paths and turns off trace
                    ' decals and storing decals in the model, so the open continues without them.
                    objCADInterface.useTracesDecal = False
                    objCADInterface.storeDecalsInModel = False
                End Try
            End If

            ' The window is displayed before filters are applied. ApplyFiltersOnOpenedFile
            ' redisplays it if it loads any rules.
            objChildForm.DisplayData(False)


            ApplyFiltersOnOpenedFile()


            ' Boards with more than one revision get the split tree so the revisions can be
            ' compared.
            If objRevisions.nRevisions > 1 Then objChildForm.ShowSplitTree()

            If (nWindows = 2) Then Me.LayoutMdi(MdiLayout.TileVertical)
        Else

            ' On failure no new window appears, so an existing child is activated again to restore
            ' focus.
            If (nWindows > 0) Then ActivateChildForm()
        End If

        objWait = Nothing

        Windows.Forms.Cursor.Current = Cursors.Default

        Return Success
    End Function

    ''' <summary>
    ''' Filters apply only when the ApplyFilters option is on and the trimmed filter file path is
    ''' not blank. The current rule format is tried first, then the earlier one. If both fail, the
    ''' routine returns without applying anything and leaves the wait cursor on, which OpenECADFile
    ''' resets to the default afterwards.
    ''' </summary>
    Public Sub ApplyFiltersOnOpenedFile()
        Dim FilterFileName As String = ""
        Dim CurrentFilters As clsRules = Nothing
        Dim SerRules As New cwUDTDEF.clsRulesSerializer
        Dim ErrorsFound As Boolean = False

        If clsLocalOptions.Instance.ApplyFilters Then
            FilterFileName = Trim(clsLocalOptions.Instance.FiltersFile)
            If FilterFileName <> "" Then

                Windows.Forms.Cursor.Current = Cursors.WaitCursor

                CurrentFilters = SerRules.LoadRules(FilterFileName, ErrorsFound)
                If ErrorsFound Then
                    CurrentFilters = SerRules.LoadRulesFromEarlierFile(FilterFileName, ErrorsFound)
                    If ErrorsFound Then
                        Exit Sub
                    End If
                End If

                ' The rules are applied to the first board only. They are then handed to the child
                ' window and to LoadFilterData before the redisplay, so the view and the filter
                ' data share one rule set.
                objRevisions.objECAD.boards(0).ApplyRules(CurrentFilters)

                objChildForm.SetobjRules(CurrentFilters)

                LoadFilterData(objRevisions.objECAD, CurrentFilters)

                objChildForm.DisplayData(False)

            End If
        End If
    End Sub

    ''' <summary>
    ''' True for the three EDMD source formats.
    ''' </summary>
    Private Function IsSourceProstep(ByVal srcFormat As clsECADRevisions.eSourceFormat) As Boolean
        Return (srcFormat = clsECADRevisions.eSourceFormat.EDMD120 _
                    Or srcFormat = clsECADRevisions.eSourceFormat.EDMD200 _
                    Or srcFormat = clsECADRevisions.eSourceFormat.EDMD300)
    End Function

    ''' <summary>
    ''' Board names match case-insensitively after RemoveInvalidChars is applied to both sides. An
    ''' empty name on either side never matches, and the first matching window is returned.
    ''' </summary>
    Public Function GetChildWindowFromBoardName(ByVal BoardName As String) As frmCWChild
        If Not Me.MdiChildren Is Nothing Then
            For Each objChildForm As frmCWChild In Me.MdiChildren
                If Not (objChildForm.GetobjRevisions Is Nothing) Then
                    If objChildForm.GetobjRevisions.BoardName <> "" And BoardName <> "" Then
                        If (RemoveInvalidChars(objChildForm.GetobjRevisions.BoardName.ToUpper) = RemoveInvalidChars(BoardName.ToUpper)) Then
                            Return objChildForm
                        End If
                    End If
                End If
            Next
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns the first window in which any revision's file path equals FileName, ignoring case.
    ''' An empty FileName returns Nothing without searching.
    ''' </summary>
    Public Function GetChildWindowFromFileName(ByVal FileName As String) As frmCWChild
        If (FileName = "") Then Return Nothing

        If Not Me.MdiChildren Is Nothing Then
            For Each objChildForm As frmCWChild In Me.MdiChildren
                If Not (objChildForm.GetobjRevisions Is Nothing) Then
                    For Each rev As clsRevision In objChildForm.GetobjRevisions.Revisions
                        If (rev.ECADFilePath <> "" AndAlso rev.ECADFilePath.ToUpper = FileName.ToUpper) Then
                            Return objChildForm
                        End If
                    Next
                End If
            Next
        End If

        Return Nothing
    End Function


    ''' <summary>
    ''' Matches a window in which any revision's file lies in the same directory as FileName,
    ''' ignoring case. The first revision in that directory decides the result. With checkFileName
    ''' True, an exact path match returns Nothing, so the caller opens another window. For example,
    ''' an open a.idx and a requested b.idx in the same folder return that window, but a requested
    ''' a.idx with checkFileName True returns Nothing.
    ''' </summary>
    Public Function GetChildWindowFromFolderName(ByVal FileName As String, ByVal checkFileName As Boolean) As frmCWChild
        If (FileName = "") Then Return Nothing

        If Not Me.MdiChildren Is Nothing Then
            For Each objChildForm As frmCWChild In Me.MdiChildren
                If Not (objChildForm.GetobjRevisions Is Nothing) Then
                    For Each rev As clsRevision In objChildForm.GetobjRevisions.Revisions
                        If (rev.ECADFilePath <> "" AndAlso
                                Path.GetDirectoryName(rev.ECADFilePath).ToUpper = Path.GetDirectoryName(FileName).ToUpper) Then

                            If checkFileName And rev.ECADFilePath.ToUpper = FileName.ToUpper Then
                                ' If we open the exact same board file, return Nothing to open another window
                                Return Nothing
                            Else
                                Return objChildForm
                            End If
                        End If
                    Next
                End If
            Next
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Uses a plain case-insensitive comparison, without the RemoveInvalidChars step that
    ''' GetChildWindowFromBoardName applies, and returns the window's revisions instead of the
    ''' window.
    ''' </summary>
    Public Function GetECADObjectFromChildWindow(ByVal BoardName As String) As clsECADRevisions
        If Not Me.MdiChildren Is Nothing Then
            For Each objChildForm As frmCWChild In Me.MdiChildren
                If Not (objChildForm.GetobjRevisions Is Nothing) Then
                    If objChildForm.GetobjRevisions.BoardName <> "" And BoardName <> "" Then
                        If objChildForm.GetobjRevisions.BoardName.ToUpper = BoardName.ToUpper Then
                            Return objChildForm.GetobjRevisions
                        End If
                    End If
                End If
            Next
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the revisions of the window found by folder only when they came from one of the EDMD
    ''' formats. Any other source format yields Nothing, so non-EDMD boards are never merged with.
    ''' </summary>
    Public Function GetECADObjectFromChildWindowByFolder(ByVal fileName As String) As clsECADRevisions
        Dim Win As frmCWChild = GetChildWindowFromFolderName(fileName, False)
        Dim Rev As clsECADRevisions

        If Not (Win Is Nothing) Then
            Rev = Win.GetobjRevisions

            If Not (Rev Is Nothing) Then
                If Not IsSourceProstep(Rev.SourceFormat) Then
                    Rev = Nothing
                End If
            End If

            Return Rev
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Assigns the form-level objRevisions and also returns it. ErrorsFound is reset first, and
    ''' each translator sets it ByRef. AddToCurrentEDMDObject is written only on the EDMD branch and
    ''' reports whether new data was built on an open window's revisions.
    ''' </summary>
    Private Function GetECADObject(ByVal BoardFile As String, ByVal LibraryFile As String, ByVal FileType As clsECADRevisions.eSourceFormat, ByRef ErrorsFound As Boolean, ByRef objErrors As clsImportError(), Optional ByRef AddToCurrentEDMDObject As Boolean = False) As clsECADRevisions
        ErrorsFound = False

        'Determine the filetype and call the appropriate interface routine to translate data 
        'to the UDT.  UDT routine returns a collection of clsRevision objects containing the 
        'board and component information for every recorded revision of the file.

        Select Case FileType
            Case clsECADRevisions.eSourceFormat.UDT

                Dim Ser As New clsSerializer
                objRevisions = Ser.DeserializeFromXML(BoardFile, ErrorsFound, objErrors) 'If you have it then return it

            Case clsECADRevisions.eSourceFormat.IDF40
                Dim objTranslateIDF4UDT As New clsIDF4UDT
                objRevisions = objTranslateIDF4UDT.IDF4FiletoUDT(BoardFile, ErrorsFound, objErrors)

            Case clsECADRevisions.eSourceFormat.PADS
                ' The PADS reader receives the inverse of the PADSSwapName option.
                objRevisions = clsPADS.PADSFiletoUDT(BoardFile, ErrorsFound, objErrors, Not clsOptions.Instance.PADSSwapName)


            Case clsECADRevisions.eSourceFormat.EDMD120,
                 clsECADRevisions.eSourceFormat.EDMD200,
                 clsECADRevisions.eSourceFormat.EDMD300

                ' A failed load must not hand back the previously opened board.
                objRevisions = Nothing

                Dim objEDMD3XMain As EDMD3X.EDMDMain
                Dim objEDMD3X As clsECADRevisions

                Dim objEDMDMain As EDMD.EDMDMain
                Dim objEDMD As clsECADRevisions

                ' The schema version is read from the file itself. Version OneThree goes to the
                ' EDMD3X loader, and every other version goes to the EDMD loader.
                Dim vers As EDMD.Namespaces.EDMDSchemaVersion = EDMD.SendInformation.GetEDMDVersion(BoardFile)
                If vers = EDMD.Namespaces.EDMDSchemaVersion.OneThree Then
                    objEDMD3XMain = EDMD3X.EDMDMain.Load(BoardFile,
                                                        clsOptions.Instance.GetEDMDDecimalDelimiter,
                                                        objErrors)
                    ' If Load returns Nothing, objRevisions stays Nothing and the check at the end
                    ' of this branch sets ErrorsFound.
                    If Not objEDMD3XMain Is Nothing Then
                        ' We need to know if the file we are loading is already present
                        objEDMD3X = GetECADObjectFromChildWindowByFolder(objEDMD3XMain.fileName)

                        ' For a message of type "New", open data from the same folder is reused
                        ' only if its first revision has exactly the same file path. Otherwise a
                        ' fresh object is built. Other message types always build on the folder's
                        ' data when it exists.
                        If (objEDMD3XMain.MessageType = "New") And Not (objEDMD3X Is Nothing) Then
                            ' Do not re-use data in a new file if it comes
                            ' from a different complete path.
                            If Not objEDMD3X.Revisions Is Nothing Then
                                If Not objEDMD3X.Revisions(0).ECADFilePath Is Nothing Then
                                    If objEDMD3X.Revisions(0).ECADFilePath.ToUpper <> objEDMD3XMain.fileName.ToUpper Then
                                        objEDMD3X = Nothing
                                    End If
                                End If
                            End If
                        End If

                        ' Return the fact that we are adding data to the current window
                        AddToCurrentEDMDObject = (Not objEDMD3X Is Nothing)

                        ' The existing revisions, or Nothing, are passed as the last argument so
                        ' the translation can add to the data of the open window.
                        objRevisions = EDMD3X.EDMDMain.ToUDTAll(BoardFile,
                                                                     clsOptions.Instance.GetEDMDDecimalDelimiter,
                                                                     objErrors,
                                                                     objEDMD3XMain,
                                                                     clsOptions.Instance.EDMDRotate,
                                                                     objEDMD3X)
                    End If

                    ' Read with latest version of EDMD
                Else
                    objEDMDMain = EDMD.EDMDMain.Load(BoardFile,
                                                        clsOptions.Instance.GetEDMDDecimalDelimiter,
                                                        objErrors)
                    If Not objEDMDMain Is Nothing Then
                        ' We need to know if the file we are loading is already present
                        objEDMD = GetECADObjectFromChildWindowByFolder(objEDMDMain.fileName)

                        ' This applies the same reuse rule as the EDMD3X branch, using the loader
                        ' for all schema versions other than OneThree.
                        If (objEDMDMain.MessageType = "New") And Not (objEDMD Is Nothing) Then
                            ' Do not re-use data in a new file if it comes
                            ' from a different complete path.
                            If Not objEDMD.Revisions Is Nothing Then
                                If Not objEDMD.Revisions(0).ECADFilePath Is Nothing Then
                                    If objEDMD.Revisions(0).ECADFilePath.ToUpper <> objEDMDMain.fileName.ToUpper Then
                                        objEDMD = Nothing
                                    End If
                                End If
                            End If
                        End If

                        ' Return the fact that we are adding data to the current window
                        AddToCurrentEDMDObject = (Not objEDMD Is Nothing)

                        objRevisions = EDMD.EDMDMain.ToUDTAll(BoardFile,
                                                                     clsOptions.Instance.GetEDMDDecimalDelimiter,
                                                                     objErrors,
                                                                     objEDMDMain,
                                                                     clsOptions.Instance.EDMDRotate,
                                                                     objEDMD)
                    End If
                End If


                ' For EDMD, any returned error array or a Nothing result counts as an error. The
                ' other branches rely on the flag set by their translator.
                If Not (objErrors Is Nothing) Or (objRevisions Is Nothing) Then
                    ErrorsFound = True
                Else
                    ErrorsFound = False
                End If

            Case Else
                Dim objTranslateIDFUDT As New clsIDFUDT
                objRevisions = objTranslateIDFUDT.IDFFiletoUDT(BoardFile, LibraryFile, ErrorsFound, objErrors)

        End Select

        ' The board path is remembered and saved only after an error-free translation.
        If Not ErrorsFound Then
            clsOptions.Instance.LastFolder = BoardFile
            clsOptions.Instance.Save()
        End If

        Return objRevisions
    End Function

    ''' <summary>
    ''' The Node code selects what to build: "BD" or "BO" builds the first board, "CO" builds the
    ''' component at 1-based index Cpt, and "CK" builds the component keepout at 1-based index Cpt.
    ''' For example, Cpt 3 builds Components(2). A Cpt of zero or less, or an unknown code, builds
    ''' nothing.
    ''' </summary>
    Private Sub BuildinCAD(ByVal Node As String, ByVal Cpt As Integer, ByVal Inst As Integer)
        Dim Succeeded As Boolean
        Dim Curstep As Byte = 1
        Dim saveCreationOption As Boolean

        ' ShowCreation is forced on for the duration of the build, and the saved value is restored
        ' at the end whatever the outcome.
        saveCreationOption = clsOptions.Instance.ShowCreation : clsOptions.Instance.ShowCreation = True

        Select Case Node
            Case "BD", "BO"
                Succeeded = BuildCADModel(objRevisions.objECAD.Boards(0), False, Curstep)
                ShowFeedback(langStr(1115, False), 8)
            Case "CO"
                If Cpt > 0 Then
                    Succeeded = BuildCADModel(objRevisions.objECAD.Boards(0).Components(Cpt - 1), False, Curstep)

                    If Succeeded Then
                        ' A component that built successfully must then be found in the library
                        ' through objDatabase. If it is not found, an error naming the component
                        ' is shown.
                        Succeeded = objDatabase.IsComponentInLibrary(objRevisions.objECAD.Boards(0).Components(Cpt - 1), True, True, False, False)
                        If Not Succeeded Then _
                                ShowFeedback(langStr(33, objRevisions.objECAD.Boards(0).Components(Cpt - 1).Name, False), ERR)
                    Else
                        ShowFeedback(langStr(55, False), ERR)
                    End If
                    ShowFeedback(langStr(1115, False), 8)
                End If
            Case "CK"
                If Cpt > 0 Then
                    Succeeded = BuildCADModel(objRevisions.objECAD.Boards(0).CompKeepOuts(Cpt - 1), False, Curstep)
                    If Not Succeeded Then ShowFeedback(langStr(56, False), ERR)
                    ShowFeedback(langStr(1115, False), 8)
                End If
        End Select

        ' Properties are shown only after a successful build. Succeeded stays False for codes that
        ' build nothing.
        If Succeeded Then ShowProperties(False)

        ' The build stage returns to Idle whatever happened above.
        objRevisions.BuildStage = clsECADRevisions.eBuildStage.Idle
        clsOptions.Instance.ShowCreation = saveCreationOption
    End Sub

    ''' <summary>
    ''' Appends one line to timerFileName only when the IsSwXDotWorks option is set and the CAD
    ''' interface's log flag is the string "1". File.AppendText creates the file if it is missing,
    ''' and the writer is closed after each line.
    ''' </summary>
    Public Sub WriteTimerData(ByVal value As String)
        If clsOptions.Instance.IsSwXDotWorks And objCADInterface.GetLogFilesFlag = "1" Then
            Dim objSw As StreamWriter
            objSw = File.AppendText(timerFileName)
            objSw.WriteLine(value)
            objSw.Close()
        End If
    End Sub

#End Region

End Class
