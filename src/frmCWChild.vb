' Shows one board's revision set in a window with an upper tree (ctlUDTTree), a lower tree
' (ctlUDTTree2) and a preview control (ctlPreview). It relays their activity to the owning form
' through its own events and keeps the preview in step with tree selection and edits.
' SetobjRevisions must run before anything else: it decides whether the lower tree is visible and
' records a fingerprint of the board data, and DisplayData then fills both trees and the preview.
' Saving starts in SaveECADFile, which settles a path and format, optionally through a save
' dialog, and hands off to SaveECADObject for the XML, IDF, PADS or EDMD writer. On close the
' fingerprint is recomputed and compared to decide whether to prompt.
Imports System.IO
Imports System.Drawing.Imaging
Imports cwLanguage
Imports cwLanguage.clsLanguage
Imports System.ComponentModel
Imports cwOPTDEF
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports cwUDTDEF
Imports cwUDTDEF.clsBaseComponent
Imports cwUDTDEF.clsECADRevisions
Imports cwUDTDEF.clsUDTDEF
Imports cwPreviewCtl.clsPreview


Public Class frmCWChild

    ''' <summary>
    ''' Board data for this window, set by SetobjRevisions. Nearly every method dereferences it, so
    ''' it must be set before DisplayData, the tree and preview handlers, saving or closing run.
    ''' </summary>
    Public objRevisions As cwUDTDEF.clsECADRevisions
    ''' <summary>
    ''' Shared library instance. Association and disassociation use it to look up, add, update and
    ''' delete component entries.
    ''' </summary>
    Private objDatabase As cwDatabase.clsLibrary = cwDatabase.clsLibrary.Instance
    ''' <summary>
    ''' Starts as a fresh rule set; SetobjRules replaces it, and GetobjRules returns whichever
    ''' instance is current.
    ''' </summary>
    Private objRules As New cwUDTDEF.clsRules
    Private Appname As String
    Private ShortAppname As String
    ''' <summary>
    ''' Each visibility flag holds the last value passed to its Show… method. The Showing…
    ''' properties return these cached flags rather than asking ctlPreview.
    ''' </summary>
    Dim TopViewShown As Boolean = True
    Dim ComponentsShown As Boolean = True
    Dim NonPlatedHolesShown As Boolean = True
    Dim PlatedHolesShown As Boolean = True
    Dim TracesShown As Boolean = True
    Dim PadsShown As Boolean = True
    Dim FilledAreasShown As Boolean = True
    Dim OutlinesShown As Boolean = True
    Dim AnnotationsShown As Boolean = True
    Dim ViasShown As Boolean = True
    Dim LayersShown As Boolean = True
    Dim OriginsShown As Boolean = False
    Dim RefDesShown As Boolean = True
    Dim FilteredShown As Boolean = True
    ''' <summary>
    ''' Fingerprint string from GetUniqueID, taken by ResetDirtyFlag and compared in FormClosing; a
    ''' different fingerprint at close means the board data changed.
    ''' </summary>
    Dim DirtyFlag As String
    ''' <summary>
    ''' Last pan mode reported by ctlPreview through PanModeChanged, read back through PanViewMode.
    ''' </summary>
    Dim PanMode As Byte = 0
    ''' <summary>
    ''' True when the most recent node selection came from the lower tree; ctlUDTTree2_NodeSelected
    ''' uses it to choose between a full revision redraw and a plain highlight.
    ''' </summary>
    Dim LowerTreeActive As Boolean = False
    ''' <summary>
    ''' Set through IsAPICall. When True, closing a changed single-revision board skips the save
    ''' prompt and proceeds as if the answer were No.
    ''' </summary>
    Dim isAPI As Boolean = False


#Region "Dot Works Control"

    ''' <summary>
    ''' The handlers below pass a Tree argument of 1 from the upper tree and 2 from the lower tree.
    ''' ShowForm is True only for the explicit Properties requests.
    ''' </summary>
    Public Event ChildFormClosed()
    Public Event BuildinCAD()
    Public Event ShowProperties(ByVal Tree As Byte, ByVal ShowForm As Boolean)
    Public Event SaveProperties(ByVal Tree As Byte, ByVal ShowForm As Boolean)
    Public Event ShowingTopView()
    Public Event ShowingBottomView()
    Public Event PreviewPanModeChanged(ByVal NewMode As Byte)
    Public Event uMouseClick()
    Public Event ChangeAccepted(ByVal Rev As Integer)
    Public Event ChangeRejected(ByVal Rev As Integer)
    Public Event ChangeUndone(ByVal Rev As Integer)
    Public Event UpdateRefDesignators()

    ''' <summary>
    ''' Pass-through to ctlPreview; no copy is kept on this form.
    ''' </summary>
    Public Property SelectionFilter() As cwPreviewCtl.clsPreview.enSelectionFilter
        Get
            Return Me.ctlPreview.SelectionFilter
        End Get

        Set(ByVal value As cwPreviewCtl.clsPreview.enSelectionFilter)
            Me.ctlPreview.SelectionFilter = value
        End Set
    End Property

    ''' <summary>
    ''' Pass-through to ctlPreview.UseNew; no copy is kept on this form.
    ''' </summary>
    Public Property UseNewPreview() As Boolean
        Get
            Return Me.ctlPreview.UseNew
        End Get

        Set(ByVal value As Boolean)
            Me.ctlPreview.UseNew = value
        End Set
    End Property


    Public Property IsAPICall() As Boolean
        Get
            Return Me.isAPI
        End Get

        Set(ByVal value As Boolean)
            Me.isAPI = value
        End Set
    End Property

    ''' <summary>
    ''' Appname and ShortAppname are copied from the options singleton once. They serve as message
    ''' captions and as part of the save filter text, so later option changes do not reach an open
    ''' form.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        CurrentLanguage = cwOPTDEF.clsOptions.Instance().CurrentLanguage
        Appname = cwOPTDEF.clsOptions.Instance().AppName
        ShortAppname = cwOPTDEF.clsOptions.Instance().ShortAppName
    End Sub

    ''' <summary>
    ''' Only the reference is stored. The lower tree is shown when the source format is ordered at
    ''' or after EDMD120 in eSourceFormat and holds at least two revisions; every other case hides
    ''' it.
    ''' </summary>
    Public Sub SetobjRevisions(ByRef objRevisionsIn As cwUDTDEF.clsECADRevisions)
        objRevisions = objRevisionsIn

        If (objRevisions.SourceFormat >= cwUDTDEF.clsECADRevisions.eSourceFormat.EDMD120) Then
            ' Example: an EDMD source with one revision hides the lower tree, while one with three
            ' revisions shows it split evenly with the upper tree.
            If (objRevisions.nRevisions < 2) Then
                Me.HideSplitTree()
            Else
                Me.ShowSplitTree()
            End If
        Else
            Me.HideSplitTree()
        End If

        ' Resetting here makes the data just attached the baseline, so closing without edits finds
        ' no change.
        ResetDirtyFlag()


    End Sub

    ''' <summary>
    ''' The height guard leaves very small containers alone. The splitter goes to half the height,
    ''' with CInt rounding half to even: a height of 301 gives 150.
    ''' </summary>
    Public Sub ShowSplitTree()
        If (Me.SplitContainer2.Height > 50) Then
            Me.SplitContainer2.Panel2Collapsed = False
            Me.SplitContainer2.SplitterDistance = CInt(Me.SplitContainer2.Height / 2)
        End If
    End Sub

    ''' <summary>
    ''' At a height of 50 or less nothing is collapsed, and the panel keeps whatever state it had.
    ''' </summary>
    Public Sub HideSplitTree()
        If (Me.SplitContainer2.Height > 50) Then
            Me.SplitContainer2.Panel2Collapsed = True
        End If
    End Sub

    Public Function GetobjRevisions() As cwUDTDEF.clsECADRevisions
        GetobjRevisions = objRevisions
    End Function

    Public Function GetLatestRevision() As cwUDTDEF.clsRevision
        GetLatestRevision = objRevisions.latest
    End Function

    Public Function GetSourceAppVersion() As String
        GetSourceAppVersion = objRevisions.SourceAppVersion
    End Function

    Public Function GetBoardName() As String
        GetBoardName = objRevisions.BoardName
    End Function

    Public Function GetobjRules() As cwUDTDEF.clsRules
        GetobjRules = objRules
    End Function

    ''' <summary>
    ''' Only the upper tree is given the list.
    ''' </summary>
    Public Sub FillModifiedList(ByRef objHolesList As cwUDTDEF.clsHolesList)
        Me.ctlUDTTree.FillTreeViewHolesList(objHolesList)
    End Sub

    Public Sub SetobjRules(ByRef objRulesIn As cwUDTDEF.clsRules)

        objRules = objRulesIn
    End Sub

    ''' <summary>
    ''' Both trees always show revision 1 first. TreeOnly True skips the preview, which is left as
    ''' it was.
    ''' </summary>
    Public Sub DisplayData(ByVal TreeOnly As Boolean)
        ' Any exception from the trees or the preview is caught and ignored, and the Finally block
        ' still restores the default cursor.
        Try

            Cursor.Current = Cursors.WaitCursor

            ctlUDTTree.ShownInCW(True)
            ctlUDTTree2.ShownInCW(True)
            ctlUDTTree.ShowData(objRevisions, 1)
            ctlUDTTree2.ShowData(objRevisions, 1, True)

            ' Processes pending window messages so the freshly filled trees can repaint before the
            ' preview is built.
            Application.DoEvents()
            If TreeOnly = False Then
                ctlPreview.ShowPreview(objRevisions, 1)
                Application.DoEvents()

            End If

        Catch
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Public Sub ResetDirtyFlag()
        ' Any code that calls this makes the current data the baseline that FormClosing compares
        ' against. A failed fingerprint stores an empty string.
        DirtyFlag = GetUniqueID(objRevisions.objECAD)
    End Sub

    Public Sub SetDirtyFlag()
        ' Assigning 0 stores the string "0". A fingerprint from GetUniqueID is either 28
        ' characters (a Base64 SHA-1 digest) or empty, so it never equals "0", and the next close
        ' always treats the board as modified.
        DirtyFlag = 0
    End Sub

    ''' <summary>
    ''' The flag is set after ctlPreview switches sides. ShowingTop reports only calls made through
    ''' this method and ShowTopView.
    ''' </summary>
    Public Sub ShowBottomView()

        Me.ctlPreview.ShowFront(False)
        TopViewShown = False
    End Sub

    Public Sub ShowTopView()

        Me.ctlPreview.ShowFront(True)
        TopViewShown = True
    End Sub

    Public ReadOnly Property ShowingTop() As Boolean
        Get
            ShowingTop = TopViewShown
        End Get
    End Property

    ''' <summary>
    ''' Zooming happens before highlighting, so the highlight is drawn at the new zoom level.
    ''' </summary>
    Public Sub Highlight(ByVal Zoom As Boolean)
        If Zoom Then Call Me.ctlPreview.ZoomToSelection()

        Call Me.ctlPreview.HighlightEntity()
    End Sub

    Public Property FormCaption() As String
        Get
            Return Me.Text
        End Get
        Set(ByVal Value As String)
            Me.Text = Value
        End Set
    End Property
    ''' <summary>
    ''' Each Show… method follows the same pattern: forward the flag and the RefreshPreview request
    ''' to ctlPreview, then record the flag for its Showing… property.
    ''' </summary>
    Public Sub ShowComponents(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)
        ctlPreview.ShowComponents(Show, RefreshPreview)
        ComponentsShown = Show
    End Sub
    Public ReadOnly Property ShowingComponents() As Boolean
        Get
            ShowingComponents = ComponentsShown
        End Get
    End Property
    Public Sub ShowNonPlatedHoles(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)
        ctlPreview.ShowNonPlatedHoles(Show, RefreshPreview)
        NonPlatedHolesShown = Show
    End Sub

    Public ReadOnly Property ShowingNonPlatedHoles() As Boolean
        Get
            ShowingNonPlatedHoles = NonPlatedHolesShown
        End Get
    End Property

    Public Sub ShowPlatedHoles(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)
        ctlPreview.ShowPlatedHoles(Show, RefreshPreview)
        PlatedHolesShown = Show
    End Sub
    Public ReadOnly Property ShowingPlatedHoles() As Boolean
        Get
            ShowingPlatedHoles = PlatedHolesShown
        End Get
    End Property


    Public Sub ShowTraces(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)
        ctlPreview.ShowTraces(Show, RefreshPreview)
        TracesShown = Show
    End Sub
    Public ReadOnly Property ShowingTraces() As Boolean
        Get
            ShowingTraces = TracesShown
        End Get
    End Property


    Public Sub ShowPads(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)
        ctlPreview.ShowPads(Show, RefreshPreview)
        PadsShown = Show
    End Sub
    Public ReadOnly Property ShowingPads() As Boolean
        Get
            ShowingPads = PadsShown
        End Get
    End Property


    Public Sub ShowFilledAreas(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)
        ctlPreview.ShowFilledAreas(Show, RefreshPreview)
        FilledAreasShown = Show
    End Sub
    Public ReadOnly Property ShowingFilledAreas() As Boolean
        Get
            ShowingFilledAreas = FilledAreasShown
        End Get
    End Property

    Public Sub ShowOutlines(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)
        ctlPreview.ShowOutlines(Show, RefreshPreview)
        OutlinesShown = Show
    End Sub
    Public ReadOnly Property ShowingOutlines() As Boolean
        Get
            ShowingOutlines = OutlinesShown
        End Get
    End Property

    Public Sub ShowAnnotations(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)
        ctlPreview.ShowAnnotations(Show, RefreshPreview)
        AnnotationsShown = Show
    End Sub
    Public ReadOnly Property ShowingAnnotations() As Boolean
        Get
            ShowingAnnotations = AnnotationsShown
        End Get
    End Property

    Public ReadOnly Property ShowingVias() As Boolean
        Get
            ShowingVias = ViasShown
        End Get
    End Property

    Public Sub ShowVias(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)
        ctlPreview.ShowVias(Show, RefreshPreview)
        ViasShown = Show
    End Sub

    Public ReadOnly Property ShowingLayers() As Boolean
        Get
            ShowingLayers = LayersShown
        End Get
    End Property

    ''' <summary>
    ''' Only the flag changes. ctlPreview is not called, so ShowingLayers reports the requested
    ''' state while the preview stays as it is.
    ''' </summary>
    Public Sub ShowLayers(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)
        'Not Shown Yet
        LayersShown = Show
    End Sub

    Public Sub ShowOrigins(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)
        ctlPreview.ShowOrigins(Show, RefreshPreview)
        OriginsShown = Show
    End Sub
    Public ReadOnly Property ShowingOrigins() As Boolean
        Get
            ShowingOrigins = OriginsShown
        End Get
    End Property

    Public Sub ShowRefDes(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)
        ctlPreview.ShowRefDes(Show, RefreshPreview)
        RefDesShown = Show
    End Sub
    Public ReadOnly Property ShowingRefDes() As Boolean
        Get
            ShowingRefDes = RefDesShown
        End Get
    End Property


    Public Sub ShowFiltered(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)

        ctlPreview.ShowFiltered(Show, RefreshPreview)

        FilteredShown = Show


    End Sub
    Public ReadOnly Property ShowingFiltered() As Boolean
        Get
            Return FilteredShown
        End Get
    End Property

    ''' <summary>
    ''' Reflects only changes reported by ctlPreview_PanModeChanged.
    ''' </summary>
    Public ReadOnly Property PanViewMode() As Byte
        Get
            PanViewMode = PanMode
        End Get
    End Property

    ''' <summary>
    ''' Highlights whatever ctlPreview currently has selected, then asks the host to refresh
    ''' properties for the given tree without opening the form.
    ''' </summary>
    Public Sub SelectEntity(ByVal Tree As Byte, ByVal Rev As Integer, ByVal Node As String, ByVal Cpt As Integer, ByVal Inst As Integer, ExtrudeNo As Integer)
        ctlPreview.HighlightEntity()

        RaiseEvent ShowProperties(Tree, False)

    End Sub

    ''' <summary>
    ''' Highlights by reference designator only; no properties event is raised.
    ''' </summary>
    Public Sub SelectEntity(ByVal RefDes As String)
        ctlPreview.HighlightEntity(RefDes)
    End Sub

    ''' <summary>
    ''' Only IDF 2.0, 3.0 and 4.0 are written; any other format returns False. BoardFile is ByVal,
    ''' so FindLibraryFile lower-cases the extension of only this copy, and that path is the one written.
    ''' </summary>
    Public Function SaveECADFileForCWlite(ByVal BoardFile As String, ByVal Libraryfile As String, ByVal FileType As eSourceFormat) As Boolean
        Cursor.Current = Cursors.WaitCursor
        Select Case FileType
            Case cwUDTDEF.clsECADRevisions.eSourceFormat.IDF20
                ' Example: a BoardFile of "C:\b\Board.EMN" with no library becomes
                ' "C:\b\Board.emn" with library "C:\b\Board.emp". An extension FindLibraryFile
                ' does not handle leaves the library empty.
                If Libraryfile = "" Then FindLibraryFile(BoardFile, Libraryfile, False)
                SaveECADFileForCWlite = (New cwUDTIDF.clsUDTIDF).UDTtoIDFfile(objRevisions, 2, BoardFile, Libraryfile)

            Case cwUDTDEF.clsECADRevisions.eSourceFormat.IDF30
                If Libraryfile = "" Then FindLibraryFile(BoardFile, Libraryfile, False)
                SaveECADFileForCWlite = (New cwUDTIDF.clsUDTIDF).UDTtoIDFfile(objRevisions, 3, BoardFile, Libraryfile)
            Case cwUDTDEF.clsECADRevisions.eSourceFormat.IDF40
                ' IDF 4.0 is written as a single file, so no library path is derived.
                SaveECADFileForCWlite = (New cwUDTIDF4.clsUDTIDF4).UDTtoIDF4file(objRevisions, BoardFile)
        End Select
        Cursor.Current = Cursors.Default

    End Function
#End Region

    ''' <summary>
    ''' Returns True only when a writer reports success. When a dialog is used, the chosen path and
    ''' format are stored on objRevisions and in LastFolder before writing.
    ''' </summary>
    Public Function SaveECADFile(ByVal ShowDialog As Boolean) As Boolean

        Dim BoardFileIn As String
        Dim LibraryOut As String
        Dim DialogResult As DialogResult
        Dim vbResult As DialogResult
        Dim FormatName As String
        Dim SaveResult As Boolean
        Dim SourceFormat As eSourceFormat

        BoardFileIn = "" : LibraryOut = "" : SaveResult = False

        ' A board collection with no boards needs explicit confirmation; anything but Yes stops
        ' here with False.
        If objRevisions.objECAD.nBoards = 0 Then
            vbResult = DevComponents.DotNetBar.MessageBoxEx.Show(langStr(18, Appname), Appname, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning)
            If vbResult <> DialogResult.Yes Then
                Return False
            End If
        End If

        BoardFileIn = objRevisions.ECADFilePath

        ' With no stored path there is nowhere to save silently, so the dialog is forced.
        If BoardFileIn = "" Then ShowDialog = True

        ' PADS sources always ask first, with No as the default button, and any other answer
        ' returns False before the dialog opens.
        If objRevisions.SourceFormat = eSourceFormat.PADS Then
            If DevComponents.DotNetBar.MessageBoxEx.Show(langStr(1550) & vbCrLf & langStr(1551), Appname, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return False
        End If


        If ShowDialog = True Then

            Dim SaveFileDialog As New SaveFileDialog()

            ' Starts as Yes so that only a declined conversion prompt further down can block the
            ' save; formats needing no prompt go straight through.
            DialogResult = System.Windows.Forms.DialogResult.Yes

            SaveFileDialog.Filter = "IDF 2.0 File (*.emn/*.emp)|*.emn|IDF 2.0 File (*.brd/*.pro)|*.brd|IDF 2.0 File (*.bdf/*.ldf)|*.bdf|" & _
                                       "IDF 2.0 File (*.idb/*.idl)|*.idb|IDF 2.0 File (*.brd/*.lib)|*.brd|" & _
                                       "IDF 3.0 File (*.emn/*.emp)|*.emn|IDF 3.0 File (*.brd/*.pro)|*.brd|" & _
                                       "IDF 3.0 File (*.bdf/*.ldf)|*.bdf|IDF 3.0 File (*.idb/*.idl)|*.idb|" & _
                                       "IDF 3.0 File (*.brd/*.lib)|*.brd|IDF 4.0 File (*.idf)|*.idf|" & _
                                       ShortAppname & " Data File (*.cwx)|*.cwx|PowerPCB 2007 File (*.asc)|*.asc|" & _
                                       "ProStep EDMD 1.2 Baseline File (*.idx)|*.idx|ProStep EDMD 2.0 Baseline File (*.idx)|*.idx|" & _
                                       "ProStep EDMD 3.0 Baseline File (*.idx)|*.idx|ProStep EDMD 1.2 Archive (*.idz)|*.idz|" & _
                                       "ProStep EDMD 2.0 Archive (*.idz)|*.idz|ProStep EDMD 3.0 Archive (*.idz)|*.idz"


            ' LastFolder holds the last board path, or App_Path, which ends in a backslash, so
            ' GetDirectoryName returns that folder itself: "C:\App\" gives "C:\App".
            If cwOPTDEF.clsOptions.Instance.LastFolder = "" Then cwOPTDEF.clsOptions.Instance.LastFolder = App_Path()

            If BoardFileIn = "" Then
                SaveFileDialog.InitialDirectory = System.IO.Path.GetDirectoryName(cwOPTDEF.clsOptions.Instance.LastFolder)
            Else
                ' An existing board path opens the dialog in that board's own folder.
                SaveFileDialog.InitialDirectory = System.IO.Path.GetDirectoryName(BoardFileIn)
            End If

            ' The suggested file name comes from BoardName, not from the stored path.
            BoardFileIn = objRevisions.BoardName

            ' Preselects the 1-based filter entry for the current format: 1 for IDF 2.0 emn, 6 for
            ' IDF 3.0 emn, 11 for IDF 4.0, 12 for cwx and 13 for PADS. EDMD sources keep the
            ' dialog's default index.
            Select Case objRevisions.SourceFormat
                Case eSourceFormat.UDT
                    SaveFileDialog.FilterIndex = 12
                Case eSourceFormat.IDF20
                    SaveFileDialog.FilterIndex = 1
                Case eSourceFormat.IDF30
                    SaveFileDialog.FilterIndex = 6
                Case eSourceFormat.IDF40
                    SaveFileDialog.FilterIndex = 11
                Case eSourceFormat.PADS
                    SaveFileDialog.FilterIndex = 13
            End Select

            ' An empty extension keeps the dot, so "Board.emn" becomes "Board.". The next line
            ' trims that dot, and the dialog shows "Board". An empty name stays empty and skips
            ' the trim.
            BoardFileIn = System.IO.Path.ChangeExtension(BoardFileIn, "")
            If BoardFileIn <> "" Then BoardFileIn = BoardFileIn.Substring(0, BoardFileIn.Length - 1)
            SaveFileDialog.FileName = BoardFileIn

            vbResult = SaveFileDialog.ShowDialog()

            BoardFileIn = SaveFileDialog.FileName

            ' Here the trailing dot is kept, so each case below appends only a bare extension. For
            ' example, "C:\x\Board.emn" becomes "C:\x\Board.", and entry 2 then yields
            ' "C:\x\Board.brd" and "C:\x\Board.pro".
            BoardFileIn = System.IO.Path.ChangeExtension(BoardFileIn, "")

            ' Maps the chosen filter entry to board path, library path, format and display name.
            ' Entry 1 and any unlisted index fall to Case Else, which is IDF 2.0 emn/emp.
            Select Case SaveFileDialog.FilterIndex

                Case 2  'brd/pro

                    LibraryOut = BoardFileIn & "pro"
                    BoardFileIn = BoardFileIn & "brd"
                    SourceFormat = eSourceFormat.IDF20
                    FormatName = "IDF 2.0"

                Case 3  'bdf/ldf

                    LibraryOut = BoardFileIn & "ldf"
                    BoardFileIn = BoardFileIn & "bdf"
                    SourceFormat = eSourceFormat.IDF20
                    FormatName = "IDF 2.0"


                Case 4  'idb/idl

                    LibraryOut = BoardFileIn & "idl"
                    BoardFileIn = BoardFileIn & "idb"
                    SourceFormat = eSourceFormat.IDF20
                    FormatName = "IDF 2.0"


                Case 5  'brd/lib

                    LibraryOut = BoardFileIn & "lib"
                    BoardFileIn = BoardFileIn & "brd"
                    SourceFormat = eSourceFormat.IDF20
                    FormatName = "IDF 2.0"

                Case 6  'emn/emp

                    LibraryOut = BoardFileIn & "emp"
                    BoardFileIn = BoardFileIn & "emn"
                    SourceFormat = eSourceFormat.IDF30
                    FormatName = "IDF 3.0"

                Case 7 'brd/pro

                    LibraryOut = BoardFileIn & "pro"
                    BoardFileIn = BoardFileIn & "brd"
                    SourceFormat = eSourceFormat.IDF30
                    FormatName = "IDF 3.0"

                Case 8 ' bdf/ldf

                    LibraryOut = BoardFileIn & "ldf"
                    BoardFileIn = BoardFileIn & "bdf"
                    SourceFormat = eSourceFormat.IDF30
                    FormatName = "IDF 3.0"

                Case 9 'idb/idl

                    LibraryOut = BoardFileIn & "idl"
                    BoardFileIn = BoardFileIn & "idb"
                    SourceFormat = eSourceFormat.IDF30
                    FormatName = "IDF 3.0"
                Case 10 'brd/lib

                    LibraryOut = BoardFileIn & "lib"
                    BoardFileIn = BoardFileIn & "brd"
                    SourceFormat = eSourceFormat.IDF30
                    FormatName = "IDF 3.0"
                Case 11 'idf

                    ' From entry 11 on, every format is a single file, so LibraryOut stays empty.
                    LibraryOut = ""
                    BoardFileIn = BoardFileIn & "idf"
                    SourceFormat = eSourceFormat.IDF40
                    FormatName = "IDF 4.0"
                Case 12 'udt

                    LibraryOut = ""
                    BoardFileIn = BoardFileIn & "cwx"
                    SourceFormat = eSourceFormat.UDT
                    FormatName = ShortAppname & " Data File"

                Case 13 'PADS

                    LibraryOut = ""
                    BoardFileIn = BoardFileIn & "asc"
                    SourceFormat = eSourceFormat.PADS
                    FormatName = "PowerPCB 2007"

                Case 14 'EDMD 1.2 Baseline

                    ' Baseline and archive entries of the same EDMD version share one format value
                    ' and differ only in extension, idx or idz.
                    LibraryOut = ""
                    BoardFileIn = BoardFileIn & "idx"
                    SourceFormat = eSourceFormat.EDMD120
                    FormatName = "ProStep EDMD"

                Case 15 'EDMD 2.0 Baseline

                    LibraryOut = ""
                    BoardFileIn = BoardFileIn & "idx"
                    SourceFormat = eSourceFormat.EDMD200
                    FormatName = "ProStep EDMD"

                Case 16 'EDMD 3.0 Baseline

                    LibraryOut = ""
                    BoardFileIn = BoardFileIn & "idx"
                    SourceFormat = eSourceFormat.EDMD300
                    FormatName = "ProStep EDMD"

                Case 17 'EDMD 1.2 Archive

                    LibraryOut = ""
                    BoardFileIn = BoardFileIn & "idz"
                    SourceFormat = eSourceFormat.EDMD120
                    FormatName = "ProStep EDMD"

                Case 18 'EDMD 2.0 Archive

                    LibraryOut = ""
                    BoardFileIn = BoardFileIn & "idz"
                    SourceFormat = eSourceFormat.EDMD200
                    FormatName = "ProStep EDMD"

                Case 19 'EDMD 3.0 Archive

                    LibraryOut = ""
                    BoardFileIn = BoardFileIn & "idz"
                    SourceFormat = eSourceFormat.EDMD300
                    FormatName = "ProStep EDMD"

                Case Else

                    LibraryOut = BoardFileIn & "emp"
                    BoardFileIn = BoardFileIn & "emn"
                    SourceFormat = eSourceFormat.IDF20
                    FormatName = "IDF 2.0"

            End Select

            ' Saving to an older IDF version than the source asks first: IDF 2.0 from an IDF 3.0
            ' or 4.0 source, or IDF 3.0 from 4.0. Any answer but Yes leaves DialogResult blocking
            ' the save.
            Select Case SaveFileDialog.FilterIndex

                Case 1, 2, 3, 4, 5  'IDF 2.0

                    If objRevisions.SourceFormat = cwUDTDEF.clsECADRevisions.eSourceFormat.IDF30 Then
                        DialogResult = DevComponents.DotNetBar.MessageBoxEx.Show(langStr(19), Appname, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                    End If

                    If objRevisions.SourceFormat = cwUDTDEF.clsECADRevisions.eSourceFormat.IDF40 Then
                        DialogResult = DevComponents.DotNetBar.MessageBoxEx.Show(langStr(20), Appname, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                    End If

                Case 6, 7, 8, 9, 10 'IDF 3.0

                    If objRevisions.SourceFormat = cwUDTDEF.clsECADRevisions.eSourceFormat.IDF40 Then
                        DialogResult = DevComponents.DotNetBar.MessageBoxEx.Show(langStr(21), Appname, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                    End If

                Case Else

            End Select


            ' The save runs only when the dialog returned OK and no conversion prompt was
            ' declined.
            If vbResult = System.Windows.Forms.DialogResult.OK And DialogResult = System.Windows.Forms.DialogResult.Yes Then
                If BoardFileIn <> "" Then
                    ' IDF 2.0 and 3.0 targets check every board for traces or trace keepouts. A No
                    ' returns False at once, without the failure message below.
                    If SourceFormat = eSourceFormat.IDF30 Or SourceFormat = eSourceFormat.IDF20 Then
                        For i As Integer = 0 To objRevisions.objECAD.nBoards - 1
                            If objRevisions.objECAD.Boards(i).nTraces <> 0 Or objRevisions.objECAD.Boards(i).nTraceKeepOuts <> 0 Then
                                If DevComponents.DotNetBar.MessageBoxEx.Show(langStr(2210) & vbCrLf & langStr(1551), Appname, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
                                    Return False
                                Else
                                    ' A single Yes covers all boards, so the question is asked at
                                    ' most once.
                                    Exit For
                                End If
                            End If

                        Next
                    End If

                    ' Path, format and LastFolder are updated before writing, so they hold the new
                    ' choice whatever SaveECADObject returns. LastFolder gets the full file path,
                    ' which the dialog setup above reduces to its folder.
                    objRevisions.ECADFilePath = BoardFileIn
                    objRevisions.SourceFormat = SourceFormat
                    cwOPTDEF.clsOptions.Instance.LastFolder = BoardFileIn
                    SaveResult = SaveECADObject(BoardFileIn, LibraryOut, SourceFormat)
                End If
            End If

            ' The success message names the display format and the final path. For example, entry
            ' 6 with "C:\x\Board." reports IDF 3.0 and "C:\x\Board.emn".
            If SaveResult = True Then
                DevComponents.DotNetBar.MessageBoxEx.Show(langStr(22, FormatName, BoardFileIn), Appname, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                ' A cancelled dialog shows no failure message.
                If vbResult <> System.Windows.Forms.DialogResult.Cancel Then DevComponents.DotNetBar.MessageBoxEx.Show(langStr(23, FormatName), Appname, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        Else
            ' Without a dialog, the board is rewritten to its stored path in its stored format.
            ' LibraryOut is empty, so the IDF branches derive the library from the board name.
            SaveResult = SaveECADObject(BoardFileIn, LibraryOut, objRevisions.SourceFormat)
        End If

        ' A board with no name takes the path just used as its name.
        If objRevisions.BoardName = "" Then objRevisions.BoardName = BoardFileIn

        SaveECADFile = SaveResult

    End Function

    ''' <summary>
    ''' Switches the preview to the requested revision before animating. A False result from Animate
    ''' triggers exactly one more call.
    ''' </summary>
    Private Sub ctlUDTTree2_Animate(ByVal Rev As Integer, ByVal Node As String, ByVal Cpt As Integer, ByVal Inst As Integer) Handles ctlUDTTree2.Animate
        If Not Me.IsDisposed Then

            ctlPreview.DisplayedRevision = Rev
            If Not Me.ctlPreview.Animate() Then

                Me.ctlPreview.Animate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Links a component to the file and document ID returned by GetFileNameAndDocID. Nothing
    ''' happens unless that call succeeds with a non-empty file name.
    ''' </summary>
    Private Sub AssociateDotWorksComponent(ByVal cpt As Integer)
        Dim Component As cwUDTDEF.clsComponent
        Dim CADFile As String = ""
        Dim swDocID As String = ""
        Dim Ret As Boolean = False

        ' cpt is 1-based, and only board 0 of the latest revision is used.
        Component = objRevisions.latest.objECAD.Boards(0).Components(cpt - 1)

        Ret = swCADFunc.clsSWFunc.Instance.GetFileNameAndDocID("", CADFile, swDocID)
        If Ret = True And CADFile <> "" Then
            Component.CADPath = CADFile
            Component.swDocID = swDocID
            ' An existing library entry is updated in place; otherwise a new entry is added.
            If Me.objDatabase.IsComponentInLibrary(Component, False, True, False, False) Then
                Ret = Me.objDatabase.UpdateComponent(Component.ID, Component, "")
            Else
                Ret = Me.objDatabase.AddComponent(Component, "")
                If Ret = True Then
                    ' Only a newly added component that was still at Database status moves to CAD,
                    ' and only then is the upper tree's "CO" branch refreshed.
                    If Component.Buildstatus = enmBuildStatus.Database Then
                        Component.Buildstatus = enmBuildStatus.CAD
                        ctlUDTTree.RefreshTree("CO", False, False)
                    End If
                End If
            End If
            ' Properties are refreshed whether or not the database call succeeded.
            RaiseEvent ShowProperties(1, False)

            If Ret Then
                ' Only the file name appears in this message, while the non-DotWorks path below
                ' shows the full path.
                MsgBox(langStr(1665, IO.Path.GetFileName(CADFile), Component.Name), MsgBoxStyle.Information, Appname)
            Else
                MsgBox(langStr(1666, IO.Path.GetFileName(CADFile), Component.Name), MsgBoxStyle.Critical, Appname)
            End If

        End If
    End Sub


    ''' <summary>
    ''' With the DotWorks option on, the work is delegated to AssociateDotWorksComponent and no file
    ''' dialog is shown.
    ''' </summary>
    Private Sub ctlUDTTree_Associate(ByVal cpt As Integer) Handles ctlUDTTree.Associate
        Dim Component As cwUDTDEF.clsComponent
        Dim dlgOpenFile As New OpenFileDialog()
        Dim CADFile As String = ""
        Dim Ret As Boolean

        If cwOPTDEF.clsOptions.Instance().IsSwXDotWorks Then
            Call AssociateDotWorksComponent(cpt)
            Return
        End If

        ' Any exception, including an out-of-range cpt, is caught and dropped without a message.
        Try
            Component = objRevisions.latest.objECAD.Boards(0).Components(cpt - 1)
            ' An empty LastLibraryFolder falls back to the configured component path, so the
            ' dialog always has a starting folder.
            If cwOPTDEF.clsOptions.Instance.LastLibraryFolder = "" Then cwOPTDEF.clsOptions.Instance.LastLibraryFolder = cwOPTDEF.clsOptions.Instance().ComponentPath

            With dlgOpenFile
                .Title = langStr(358)
                ' The dialog offers two filters, sldprt and sldasm files, with localized labels.
                .Filter = langStr(359) & " (*.sldprt)|*.sldprt|" & langStr(360) & (" (*.sldasm)|*.sldasm")
                .InitialDirectory = cwOPTDEF.clsOptions.Instance.LastLibraryFolder
                .FileName = ""
            End With
            If dlgOpenFile.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

                CADFile = dlgOpenFile.FileName
                cwOPTDEF.clsOptions.Instance.LastLibraryFolder = IO.Path.GetDirectoryName(CADFile)

                ' The chosen folder is saved to options right away, before any database work, so
                ' it is kept even if that work fails.
                cwOPTDEF.clsOptions.Instance().Save()

                ' The library lookup runs before CADPath is assigned, so it sees the component as
                ' it was before this association.
                Dim InLibrary As Boolean = Me.objDatabase.IsComponentInLibrary(Component, False, True, False, False)
                Component.CADPath = CADFile

                If InLibrary Then
                    Ret = Me.objDatabase.UpdateComponent(Component.ID, Component, "")
                Else
                    Ret = Me.objDatabase.AddComponent(Component, "")
                    If Ret = True Then
                        If Component.Buildstatus = enmBuildStatus.Database Then
                            Component.Buildstatus = enmBuildStatus.CAD
                            ctlUDTTree.RefreshTree("CO", False, False)
                        End If
                    End If
                End If

                RaiseEvent ShowProperties(1, False)

                If Ret Then
                    MsgBox(langStr(1665, CADFile, Component.Name), MsgBoxStyle.Information, Appname)
                Else
                    MsgBox(langStr(1666, CADFile, Component.Name), MsgBoxStyle.Critical, Appname)
                End If

            End If

        Catch ex As Exception


        End Try
    End Sub

    ''' <summary>
    ''' Works on every selected item in objRevisions, not just the cpt passed in; only components at
    ''' CAD status are offered for removal.
    ''' </summary>
    Private Sub ctlUDTTree_Disassociate(ByVal cpt As Integer) Handles ctlUDTTree.Disassociate
        Dim i As Integer
        Dim Component As cwUDTDEF.clsComponent
        Dim frmDeleteComponent As New frmDelete
        Dim CADFile As String = ""


        Try
            For i = 0 To objRevisions.nSelectedItems - 1

                ' cptID is 1-based, and only board 0 of the latest revision is used.
                Component = objRevisions.latest.objECAD.Boards(0).Components(objRevisions.selectedItems(i).cptID - 1)

                If Component.Buildstatus = enmBuildStatus.CAD Then
                    CADFile = Component.CADPath
                    ' With the DotWorks option on, the prompt shows only the file name; otherwise
                    ' it shows the full path.
                    frmDeleteComponent.SetCaption(Component.Name, If(cwOPTDEF.clsOptions.Instance().IsSwXDotWorks, System.IO.Path.GetFileName(CADFile), CADFile))
                    frmDeleteComponent.ShowDialog()

                    ' Only DeleteStatus 2 proceeds with removal; any other value leaves this
                    ' component untouched and moves to the next.
                    If frmDeleteComponent.DeleteStatus = 2 Then

                        ' On a successful database delete, the component reverts to Database
                        ' status with empty path and configuration. On failure, it keeps its CAD
                        ' link and a message is shown.
                        If objDatabase.DeleteComponent(Component.ID) Then
                            Component.Buildstatus = enmBuildStatus.Database
                            Component.CADPath = ""
                            Component.CADConfig = ""
                            Me.ctlUDTTree.RefreshTree("CO", False, False)

                        Else
                            DevComponents.DotNetBar.MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(341, Component.Name), Appname, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                        End If
                        ' File deletion does not depend on the database result. CADFile still
                        ' holds the path read before CADPath was cleared.
                        If frmDeleteComponent.DeleteParts = True AndAlso System.IO.File.Exists(CADFile) Then
                            System.IO.File.Delete(CADFile)
                        End If

                        ' The same frmDelete instance is reused for each selected item, so its
                        ' status is reset before the next prompt.
                        frmDeleteComponent.DeleteStatus = 0
                        RaiseEvent ShowProperties(1, False)
                    End If
                End If
            Next
        Catch ex As Exception

            ' CADFile names the last component that had a CAD path when the exception occurred, or
            ' is empty if none had been reached.
            DevComponents.DotNetBar.MessageBoxEx.Show(cwLanguage.clsLanguage.langStr(341, CADFile) & " " & cwLanguage.clsLanguage.langStr(342), Appname, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            ' Resets the form's cursor on every exit path.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' An upper-tree node change redraws only the component layer, pushes it to screen, then
    ''' refreshes properties for tree 1.
    ''' </summary>
    Private Sub ctlUDTTree_NodeChanged(ByVal Rev As Integer, ByVal Node As String, ByVal Cpt As Integer, ByVal Inst As Integer) _
                        Handles ctlUDTTree.NodeChanged
        If Not Me.IsDisposed Then
            Me.ctlPreview.DrawComponents()

            Me.ctlPreview.PutPreviewOnScreen()
            RaiseEvent ShowProperties(1, False)
        End If
    End Sub

    ''' <summary>
    ''' Passes tree 2 and the node details on to SelectEntity, which highlights and raises
    ''' ShowProperties for the lower tree.
    ''' </summary>
    Private Sub ctlUDTTree2_NodeChanged(ByVal Rev As Integer, ByVal Node As String, ByVal Cpt As Integer, ByVal Inst As Integer) _
            Handles ctlUDTTree2.NodeChanged
        If Not Me.IsDisposed Then
            SelectEntity(2, Rev, Node, Cpt, Inst, 0)
        End If
    End Sub

    Private Sub ctlUDTTree_ZoomExtents() Handles ctlUDTTree.ZoomExtents
        If Not Me.IsDisposed Then
            Me.ctlPreview.ZoomExtents()
        End If
    End Sub

    Private Sub ctlUDTTree2_ZoomExtents() Handles ctlUDTTree2.ZoomExtents
        If Not Me.IsDisposed Then
            Me.ctlPreview.ZoomExtents()
        End If
    End Sub

    ''' <summary>
    ''' Zoom requests from both trees end in Highlight(True): zoom to the selection, then highlight
    ''' it.
    ''' </summary>
    Private Sub ctlUDTTree_ZoomSelected() Handles ctlUDTTree.ZoomSelected
        If Not Me.IsDisposed Then
            ZoomSelected()
        End If
    End Sub

    Private Sub ctlUDTTree2_ZoomSelected() Handles ctlUDTTree2.ZoomSelected
        If Not Me.IsDisposed Then
            ZoomSelected()
        End If

    End Sub

    ''' <summary>
    ''' Shared target of both trees' ZoomSelected handlers.
    ''' </summary>
    Private Sub ZoomSelected()
        Highlight(True)
    End Sub


    ''' <summary>
    ''' Nothing is raised without a selection. RaiseEvent returns only after the host's handlers
    ''' finish, so the upper tree's "CO" branch is refreshed after the build.
    ''' </summary>
    Private Sub ctlUDTTree_BuildinCAD() Handles ctlUDTTree.BuildinCAD
        If objRevisions.nSelectedItems > 0 Then
            RaiseEvent BuildinCAD()

            Me.ctlUDTTree.RefreshTree("CO", False, False)
        End If
    End Sub

    ''' <summary>
    ''' The lower tree also refreshes the upper tree, since that is where component build status is
    ''' shown.
    ''' </summary>
    Private Sub ctlUDTTree2_BuildinCAD() Handles ctlUDTTree2.BuildinCAD
        If objRevisions.nSelectedItems > 0 Then
            RaiseEvent BuildinCAD()

            Me.ctlUDTTree.RefreshTree("CO", False, False)
        End If
    End Sub


    ''' <summary>
    ''' Refreshes tree-1 properties and optionally highlights, then clears LowerTreeActive so the
    ''' next lower-tree selection does a full revision redraw.
    ''' </summary>
    Private Sub ctlUDTTree_NodeSelected(ByVal updatePreview As Boolean) Handles ctlUDTTree.NodeSelected
        If Not Me.IsDisposed Then
            If objRevisions.selectedItems.Length > 0 Then
                Dim Rev As Integer
                Dim NodeType As String

                Rev = objRevisions.selectedItems(0).revisionID
                NodeType = objRevisions.selectedItems(0).nodeType
                RaiseEvent ShowProperties(1, False)

                If updatePreview Then Me.ctlPreview.HighlightEntity()
                LowerTreeActive = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Asks the host to save the properties for tree 1; tree 2 below does the same with tree number
    ''' 2.
    ''' </summary>
    Private Sub ctlUDTTree_NodeSelectionChanged() Handles ctlUDTTree.NodeSelectionChanged
        If Not Me.IsDisposed Then
            RaiseEvent SaveProperties(1, False)
        End If
    End Sub

    Private Sub ctlUDTTree2_NodeSelectionChanged() Handles ctlUDTTree2.NodeSelectionChanged
        If Not Me.IsDisposed Then
            RaiseEvent SaveProperties(2, False)
        End If
    End Sub


    ''' <summary>
    ''' The first lower-tree selection after the upper tree was used, or any "RV" node, redraws the
    ''' whole preview for that node's revision. Later selections only highlight.
    ''' </summary>
    Private Sub ctlUDTTree2_NodeSelected(ByVal updatePreview As Boolean) Handles ctlUDTTree2.NodeSelected
        If Not Me.IsDisposed Then
            If objRevisions.selectedItems.Length > 0 Then
                Dim Rev As Integer
                Dim NodeType As String

                Rev = objRevisions.selectedItems(0).revisionID
                NodeType = objRevisions.selectedItems(0).nodeType
                RaiseEvent ShowProperties(2, False)
                If updatePreview Then
                    If NodeType = "RV" Or Not LowerTreeActive Then

                        Me.ctlPreview.ShowPreview(objRevisions, Rev)

                    Else

                        Me.ctlPreview.HighlightEntity()
                    End If

                End If
                ' Set regardless of updatePreview. For example, a click in the upper tree followed
                ' by two non-RV clicks here gives one full redraw, then one highlight.
                LowerTreeActive = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Explicit requests open the properties form, which is why ShowForm is True only here and in
    ''' the tree-2 counterpart.
    ''' </summary>
    Private Sub ctlUDTTree_Properties() Handles ctlUDTTree.Properties
        If Not Me.IsDisposed Then
            RaiseEvent ShowProperties(1, True)
        End If
    End Sub

    Private Sub ctlUDTTree2_Properties() Handles ctlUDTTree2.Properties
        If Not Me.IsDisposed Then
            RaiseEvent ShowProperties(2, True)
        End If

    End Sub

    ''' <summary>
    ''' Upper-tree edits redraw the full preview, then refresh tree-1 properties.
    ''' </summary>
    Private Sub ctlUDTTree_DataChange(ByVal Node As String) Handles ctlUDTTree.DataChange
        If Not Me.IsDisposed Then
            Me.ctlPreview.DrawPreview(False)
            RaiseEvent ShowProperties(1, False)
        End If

    End Sub

    ''' <summary>
    ''' Lower-tree edits redraw only the layer matching the node code and push it to screen. Any
    ''' other code redraws the whole preview under a wait cursor.
    ''' </summary>
    Private Sub ctlUDTTree2_DataChange(ByVal Node As String) Handles ctlUDTTree2.DataChange
        If Not Me.IsDisposed Then
            Select Case Node
                Case "BO"
                    Me.ctlPreview.DrawBoard()
                    Me.ctlPreview.PutPreviewOnScreen()
                Case "CO"
                    Me.ctlPreview.DrawComponents()
                    Me.ctlPreview.PutPreviewOnScreen()
                Case "NH"
                    Me.ctlPreview.DrawNonPlatedHoles()
                    Me.ctlPreview.PutPreviewOnScreen()
                Case "PH"
                    Me.ctlPreview.DrawPlatedHoles()
                    Me.ctlPreview.PutPreviewOnScreen()
                ' This group of codes all redraw through DrawOutlines.
                Case "CK", "RK", "VK", "TK", "PK", "SK", "HK", "CI", "RI", "CG", "OO", "UG", "SM"
                    Me.ctlPreview.DrawOutlines()
                    Me.ctlPreview.PutPreviewOnScreen()
                Case "TR"
                    Me.ctlPreview.DrawTraces()
                    Me.ctlPreview.PutPreviewOnScreen()
                Case "PD"
                    Me.ctlPreview.DrawPads()
                    Me.ctlPreview.PutPreviewOnScreen()
                Case "FA"
                    Me.ctlPreview.DrawFilledAreas()
                    Me.ctlPreview.PutPreviewOnScreen()
                Case "VA"
                    Me.ctlPreview.DrawVias()
                    Me.ctlPreview.PutPreviewOnScreen()
                Case "NN"
                    Me.ctlPreview.DrawAnnotations()
                    Me.ctlPreview.PutPreviewOnScreen()
                Case Else
                    Cursor.Current = Cursors.WaitCursor
                    Me.ctlPreview.DrawPreview(False)
                    Cursor.Current = Cursors.Default
            End Select

            ' After any lower-tree edit the upper tree is refreshed with an empty branch argument,
            ' so both trees reflect the change.
            Me.ctlUDTTree.RefreshTree("", False, False)
        End If

    End Sub

    ''' <summary>
    ''' Major changes rebuild the preview from revision 1, the same starting point DisplayData uses.
    ''' </summary>
    Private Sub ctlUDTTree_DataMajorChange() Handles ctlUDTTree.DataMajorChange
        If Not Me.IsDisposed Then
            Me.ctlPreview.ShowPreview(objRevisions, 1)
        End If
    End Sub

    ''' <summary>
    ''' A major change from the lower tree also reloads the upper tree at revision 1, keeping the
    ''' two trees in step.
    ''' </summary>
    Private Sub ctlUDTTree2_DataMajorChange() Handles ctlUDTTree2.DataMajorChange
        If Not Me.IsDisposed Then
            Me.ctlPreview.ShowPreview(objRevisions, 1)
            ctlUDTTree.ShowData(objRevisions, 1)
        End If
    End Sub

    ''' <summary>
    ''' The accept, reject and undo notifications from the lower tree are forwarded unchanged to the
    ''' host.
    ''' </summary>
    Private Sub ctlUDTTree2_ChangeAccepted(ByVal Rev As Integer) Handles ctlUDTTree2.ChangeAccepted
        RaiseEvent ChangeAccepted(Rev)
    End Sub

    Private Sub ctlUDTTree2_ChangeRejected(ByVal Rev As Integer) Handles ctlUDTTree2.ChangeRejected
        RaiseEvent ChangeRejected(Rev)
    End Sub

    Private Sub ctlUDTTree2_ChangeUndone(ByVal Rev As Integer) Handles ctlUDTTree2.ChangeUndone
        RaiseEvent ChangeUndone(Rev)
    End Sub

    ''' <summary>
    ''' Only the host is notified; TopViewShown changes only through ShowTopView and ShowBottomView.
    ''' </summary>
    Private Sub ctlPreview_BoardSideChanged(ByVal TopView As Boolean) Handles ctlPreview.BoardSideChanged
        If TopView = True Then
            RaiseEvent ShowingTopView()
        Else
            RaiseEvent ShowingBottomView()

        End If
    End Sub

    ''' <summary>
    ''' The mode is cached before the host hears of it, so PanViewMode already returns the new mode
    ''' inside the host's handler.
    ''' </summary>
    Private Sub ctlPreview_PanModeChanged(ByVal NewMode As Byte) Handles ctlPreview.PanModeChanged
        PanMode = NewMode
        RaiseEvent PreviewPanModeChanged(NewMode)
    End Sub

    Private Sub ctlPreview_uMouseClick() Handles ctlPreview.uMouseClick
        If Not Me.IsDisposed Then RaiseEvent uMouseClick()
    End Sub

    Private Sub ctlUDTTree_UpdateRefDes() Handles ctlUDTTree.UpdateRefDes
        If Not Me.IsDisposed Then RaiseEvent UpdateRefDesignators()
    End Sub

    ''' <summary>
    ''' Dispatches on FileType to one writer and returns its result. A FileType outside these cases
    ''' returns False. The cursor is a wait cursor during the write.
    ''' </summary>
    Private Function SaveECADObject(ByVal BoardFile As String, ByVal Libraryfile As String, ByVal FileType As eSourceFormat) As Boolean

        Dim SaveData As Boolean
        Dim ErrorInfo As clsImportError()

        Cursor.Current = Cursors.WaitCursor
        SaveData = False

        Select Case FileType
            Case eSourceFormat.UDT

                ' The native format is the whole revision set serialized as XML.
                SaveData = (New cwUDTDEF.clsSerializer).SerializeAsXML(BoardFile, objRevisions)

            Case eSourceFormat.IDF20
                ' An empty library path is derived from the board extension. Because BoardFile is
                ' ByVal, only this copy gets its extension lower-cased, and that path is the one
                ' written.
                If Libraryfile = "" Then FindLibraryFile(BoardFile, Libraryfile, False)
                SaveData = (New cwUDTIDF.clsUDTIDF).UDTtoIDFfile(objRevisions, 2, BoardFile, Libraryfile)

            Case eSourceFormat.IDF30
                If Libraryfile = "" Then FindLibraryFile(BoardFile, Libraryfile, False)
                SaveData = (New cwUDTIDF.clsUDTIDF).UDTtoIDFfile(objRevisions, 3, BoardFile, Libraryfile)

            Case eSourceFormat.IDF40

                SaveData = (New cwUDTIDF4.clsUDTIDF4).UDTtoIDF4file(objRevisions, BoardFile)

            Case eSourceFormat.PADS
                ' Convert to PADS.
                Dim padsData As cwPADSUDT.clsPADS = cwPADSUDT.clsPADS.FromUDT(objRevisions, CType(cwOPTDEF.clsOptions.Instance.PADSExportUnits, cwPADSUDT.clsPADS.UnitsEnum), cwOPTDEF.clsOptions.Instance.PADSSwapNameExport)
                ' Units and the name-swap flag come from options. The file is written first, and
                ' the error list is read afterward.
                SaveData = padsData.ToFile(BoardFile)
                ErrorInfo = padsData.GetErrorInfo()
                ' A non-null error list is shown in a modal dialog with both file names; the
                ' result changes only if that dialog flags a critical error.
                If ErrorInfo IsNot Nothing Then
                    Dim ErrForm As New frmSaveErrors
                    ErrForm.BoardFileName = BoardFile
                    ErrForm.LibraryFileName = Libraryfile
                    ErrForm.SetMessage(ErrorInfo)
                    ErrForm.ShowDialog()
                    If ErrForm.CriticalError Then
                        ' A critical export error forces a False result; the board stays open.
                        SaveData = False
                    End If
                End If
            Case eSourceFormat.EDMD120, eSourceFormat.EDMD200, eSourceFormat.EDMD300
                ' EDMD 3.0 uses the EDMD3X library, whose FromUDT takes one more argument; 1.2 and
                ' 2.0 share the EDMD library. Both pass the version byte from
                ' GetEDMDVersionFromSourceFormat to creation and to Save.
                If FileType = eSourceFormat.EDMD300 Then
                    SaveData = EDMD3X.EDMDMain.FromUDT(objRevisions.BoardName, objRevisions, -1, EDMD3X.EDMDBase.UnitsEnumFromExportUnits(cwOPTDEF.clsOptions.Instance.EDMDExportUnits), EDMD3X.EDMDBase.AngularUnitsEnum.angunit_degree, "MCADSYSTEM", GetEDMDVersionFromSourceFormat(FileType), cwOPTDEF.clsOptions.Instance.GetEDMDDecimalDelimiter, cwOPTDEF.clsOptions.Instance.EDMDRotate, "").Save(BoardFile, True, False, GetEDMDVersionFromSourceFormat(FileType), cwOPTDEF.clsOptions.Instance.GetEDMDDecimalDelimiter, True)
                    ' The rewrite runs whenever the option is on, independent of SaveData.
                    If cwOPTDEF.clsOptions.Instance.UseNewIDX3Project Then AlterIDXFileToIDX3Format(BoardFile)
                Else
                    SaveData = EDMD.EDMDMain.FromUDT(objRevisions.BoardName, objRevisions, -1, EDMD.EDMDBase.UnitsEnumFromExportUnits(cwOPTDEF.clsOptions.Instance.EDMDExportUnits), EDMD.EDMDBase.AngularUnitsEnum.angunit_degree, "MCADSYSTEM", GetEDMDVersionFromSourceFormat(FileType), cwOPTDEF.clsOptions.Instance.GetEDMDDecimalDelimiter, cwOPTDEF.clsOptions.Instance.EDMDRotate).Save(BoardFile, True, False, GetEDMDVersionFromSourceFormat(FileType), cwOPTDEF.clsOptions.Instance.GetEDMDDecimalDelimiter, True)
                End If
        End Select

        Cursor.Current = Cursors.Default
        SaveECADObject = SaveData

    End Function

    ''' <summary>
    ''' Rewrites the saved file line by line through a temporary file in the same folder, renaming
    ''' two element prefixes, then copies the result over the original and deletes the temp file.
    ''' </summary>
    Public Sub AlterIDXFileToIDX3Format(ByVal boardFile As String)
        Dim index As Integer
        Dim nextLine As String
        Dim tempFile As String
        Dim fileStream As StreamReader
        Dim tempIDXFileStream As StreamWriter

        ' The folder is taken from the last backslash. Example: "C:\out\b.idx" gives the temp file
        ' "C:\out\TempIDX.txt"; a path with no backslash is left untouched.
        index = boardFile.LastIndexOf("\", StringComparison.InvariantCultureIgnoreCase)
        If (-1 <> index) Then
            tempFile = boardFile.Substring(0, index) + "\" + "TempIDX.txt"
            tempIDXFileStream = File.CreateText(tempFile)
            fileStream = File.OpenText(boardFile)
            nextLine = fileStream.ReadLine
            While (Not IsNothing(nextLine))
                ' Empty lines are dropped, so the output has no blank lines.
                If (0 < nextLine.Length) Then
                    ' Replace swaps every occurrence within the line, so opening and closing tags
                    ' such as "</foundation:EDMDCurveSet2d>" are both renamed.
                    nextLine = nextLine.Replace("pdm:nItemInstances", "pdm:ItemInstance")
                    nextLine = nextLine.Replace("foundation:EDMDCurveSet2d", "d2:EDMDCurveSet2d")
                    tempIDXFileStream.WriteLine(nextLine)
                End If
                nextLine = fileStream.ReadLine
            End While

            fileStream.Close()
            tempIDXFileStream.Close()

            ' Both streams are closed first so the temp file can be copied over the original and
            ' then deleted.
            System.IO.File.Copy(tempFile, boardFile, True)
            System.IO.File.Delete(tempFile)
        End If

    End Sub

    ''' <summary>
    ''' Inverse of GetEDMDVersionFromSourceFormat for versions 0 to 2, so EDMD200 maps to 1 and back
    ''' to EDMD200. Any other byte gives UDT.
    ''' </summary>
    Public Shared Function GetSourceFormatFromEDMDVersion(ByVal version As Byte) As cwUDTDEF.clsECADRevisions.eSourceFormat
        Select Case version
            Case 0 ' EDMD120
                Return cwUDTDEF.clsECADRevisions.eSourceFormat.EDMD120
            Case 1 ' EDMD200
                Return cwUDTDEF.clsECADRevisions.eSourceFormat.EDMD200
            Case 2 ' EDMD300
                Return cwUDTDEF.clsECADRevisions.eSourceFormat.EDMD300
            Case Else
                Return cwUDTDEF.clsECADRevisions.eSourceFormat.UDT
        End Select
    End Function

    ''' <summary>
    ''' Returns the version byte that both EDMD writers receive. The mapping is 0, 1 and 2 for EDMD
    ''' 1.2, 2.0 and 3.0.
    ''' </summary>
    Private Function GetEDMDVersionFromSourceFormat(ByVal srcFormat As cwUDTDEF.clsECADRevisions.eSourceFormat) As Byte
        Select Case srcFormat
            Case clsECADRevisions.eSourceFormat.EDMD120
                Return 0
            Case clsECADRevisions.eSourceFormat.EDMD200
                Return 1
            Case clsECADRevisions.eSourceFormat.EDMD300
                Return 2
            Case Else
                Return 1 ' All other unsupported formats are exported as EDMD 2.0
        End Select
    End Function

    ''' <summary>
    ''' Fingerprints the board data for change tracking. The object is binary-serialized into
    ''' memory, and the SHA-1 digest of those bytes is turned into a Base64 string. Only equality
    ''' with DirtyFlag matters, not the form of the string. Any failure, such as a type in the
    ''' graph that BinaryFormatter cannot serialize, returns an empty string.
    ''' </summary>
    Private Function GetUniqueID(ByRef objECADin As cwUDTDEF.clsUDTDEF) As String
        Dim sha1 As New System.Security.Cryptography.SHA1CryptoServiceProvider
        Dim bytes() As Byte
        Dim hash As String
        Try
            Dim ms As System.IO.Stream = New MemoryStream
            ' Create a serializer that will be used to write the object to a memory stream as binary formatted data.
            Dim bf As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = _
            New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            ' The whole object graph reachable from objECADin is serialized, so a change anywhere
            ' in it changes the digest.
            bf.Serialize(ms, objECADin)
            bytes = DirectCast(ms, MemoryStream).ToArray()
            hash = Convert.ToBase64String(sha1.ComputeHash(bytes))
            ms.Close()
            Return hash
        Catch ex As Exception
            Return ""
        End Try

    End Function

#Region "Library Functions"

    ''' <summary>
    ''' Pairs an IDF board file with its library file. It returns True if the pair was formed, and
    ''' with Find set, only if the other file exists on disk.
    ''' </summary>
    Private Function FindLibraryFile(ByRef FileNameIn As String, ByRef LibraryFile As String, ByVal Find As Boolean) As Boolean

        Dim fName As String
        Dim Ext As String
        Dim Length As Integer

        LibraryFile = ""
        ' FileNameIn is ByRef, so the caller's file name comes back with its extension lower-cased. With Find set on a
        ' library extension, it comes back as the matching board path. The extension is taken as
        ' the last four characters, so the name needs at least four; Mid rejects a start below 1.
        FileNameIn = Mid(FileNameIn, 1, Len(FileNameIn) - 4) & Mid(FileNameIn, Len(FileNameIn) - 3).ToLower
        Length = Len(FileNameIn)
        Ext = Mid(FileNameIn, Length - 3).ToLower

        ' No matching extension leaves LibraryFile empty, and the function returns its default,
        ' False.
        Select Case Ext

            Case ".emn"

                LibraryFile = Replace(FileNameIn, ".emn", ".emp")
                ' With Find set, the usual partner is tried first, then the same name with ".pro".
                ' Example: "C:\b\X.brd" tries "C:\b\X.lib", then "C:\b\X.pro", else clears
                ' LibraryFile and returns False.
                If Find Then

                    If Not My.Computer.FileSystem.FileExists(LibraryFile) Then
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

            Case ".brd"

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

            Case ".bdf"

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

            Case ".idb"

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

            ' A library extension is its own library path. With Find set, FileNameIn is rewritten
            ' to the board path, and success depends on that board file existing.
            Case ".emp"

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

            Case ".lib"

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

            ' ".pro" maps back only to ".brd", even though ".emn", ".bdf" and ".idb" also fall
            ' back to ".pro" above.
            Case ".pro"

                LibraryFile = FileNameIn

                If Find Then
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

            Case ".ldf"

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

            Case ".idl"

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

        End Select

    End Function

#End Region

    ''' <summary>
    ''' Folder of the running assembly with a trailing backslash, which lets GetDirectoryName in
    ''' SaveECADFile return that folder itself.
    ''' </summary>
    Private Function App_Path() As String

        Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) & "\"

    End Function

    ''' <summary>
    ''' Checks run in a fixed order: an unfinished build, then unsaved changes, then a running
    ''' animation. Setting e.Cancel at any step keeps the form open.
    ''' </summary>
    Private Sub frmCWChild_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        Dim vbResult As MsgBoxResult
        Dim HasChanges As Boolean
        Dim DialogResult As DialogResult


        ' Any build stage past Idle needs confirmation. Yes marks the stage Saved and lets the
        ' close go on; No cancels the close.
        If objRevisions.BuildStage > clsECADRevisions.eBuildStage.Idle Then

            vbResult = DevComponents.DotNetBar.MessageBoxEx.Show(langStr(240), Appname, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)


            ' MessageBoxEx returns a DialogResult, and comparing it with MsgBoxResult.Yes works
            ' because both enums give Yes the value 6.
            If vbResult = MsgBoxResult.Yes Then
                objRevisions.BuildStage = clsECADRevisions.eBuildStage.Saved
            Else
                e.Cancel = True
                Exit Sub

            End If

        End If


        Cursor.Current = Cursors.WaitCursor

        ' A failed fingerprint here or at reset is an empty string, so changes are detected only
        ' when the two strings differ.
        If GetUniqueID(objRevisions.objECAD) <> DirtyFlag Then
            HasChanges = True

        Else
            HasChanges = False
        End If


        Cursor.Current = Cursors.Default

        If HasChanges = True Then


            ' Revisions that still hold changes of status Changed need explicit confirmation
            ' before the save prompt; anything but Yes cancels the close.
            If objRevisions.AnyChangesOfType(clsRevision.RevisionStatus.Changed) Then
                DialogResult = DevComponents.DotNetBar.MessageBoxEx.Show(langStr(1339, Me.Text), cwOPTDEF.clsOptions.Instance.ShortAppName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning)
                If DialogResult <> DialogResult.Yes Then
                    e.Cancel = True
                    Exit Sub
                End If

            End If
            ' Only a single-revision board opened outside the API gets the save prompt.
            ' Multi-revision boards and API calls close without saving.
            If objRevisions.nRevisions = 1 Then
                If Not IsAPICall Then
                    DialogResult = DevComponents.DotNetBar.MessageBoxEx.Show(langStr(152, Me.Text), cwOPTDEF.clsOptions.Instance.ShortAppName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                Else
                    DialogResult = System.Windows.Forms.DialogResult.No
                End If
            Else

                DialogResult = System.Windows.Forms.DialogResult.No

            End If

            ' Yes opens the save dialog through SaveECADFile(True). No closes without saving, and
            ' Cancel keeps the form open.
            Select Case DialogResult
                Case DialogResult.Yes
                    ' A cancelled or failed save keeps the form open.
                    If Not SaveECADFile(True) Then e.Cancel = True
                Case DialogResult.No
                    'Do nothing close.
                Case Else
                    e.Cancel = True

            End Select

        End If


        ' A running animation is stopped by zeroing lAnimating, and this close is cancelled even
        ' after a successful save, so the next close request goes through.
        If ctlPreview.IsAnimating Then
            ctlPreview.lAnimating = 0
            e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' Raised after closing has completed, so the host is told only about closes that were not
    ''' cancelled.
    ''' </summary>
    Private Sub frmCWChild_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        RaiseEvent ChildFormClosed()
    End Sub

    ''' <summary>
    ''' Opens the EDMD report over this form's revision set as a modal dialog.
    ''' </summary>
    Private Sub ctlUDTTree2_ShowReport(ByVal rev As Integer) Handles ctlUDTTree2.ShowReport
        Dim frm As New frmEDMDReport(objRevisions)
        frm.ShowDialog()
    End Sub
End Class
