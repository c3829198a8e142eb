Imports System.IO
Imports CircuitWorks
Imports cwOPTDEF

''' <summary>Jobs A (board files), B (print) and the K dialogs they reach, run from the main window.</summary>
Public Class JobsFilesTests
    Implements IDisposable

    Private ReadOnly Said As New List(Of String)      ' the text of each dialog answered with Say
    Private ReadOnly Stray As New List(Of String)     ' dialogs left unanswered (closed after a while)
    Private WithEvents Guard As New Timer With {.Interval = 1000, .Enabled = True}
    Private ReadOnly KeepFilters As Boolean = clsLocalOptions.Instance.ApplyFilters

    Public Sub New()
        clsLocalOptions.Instance.ApplyFilters = False ' a default filter file would mark a freshly opened board changed
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Guard.Dispose()
        clsLocalOptions.Instance.ApplyFilters = KeepFilters
    End Sub

    ' A modal dialog still up after three ticks (answers take 50 ms) is noted and closed, so a wrong guess
    ' fails instead of hanging.
    Private mLast As Form, mTicks As Integer
    Private Sub Guard_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Guard.Tick
        Dim dlg = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
        If dlg Is Nothing OrElse dlg IsNot mLast Then mLast = dlg : mTicks = 0 : Return
        mTicks += 1
        If mTicks < 3 Then Return
        Stray.Add(TextOf(dlg))
        dlg.Close()
    End Sub

    ''' <summary>Notes the dialog's text, then presses the button.</summary>
    Private Function Say(ByVal caption As String) As Action(Of Form)
        Return Sub(dlg)
                   Said.Add(TextOf(dlg))
                   Press(caption)(dlg)
               End Sub
    End Function

    ''' <summary>Answers the Save As dialog: the file type entry (1-based, the FilterIndex) and the name;
    ''' the entry the dialog offered first goes into offered.</summary>
    Private Shared Function SaveAs(ByVal index As Integer, ByVal fileName As String, Optional ByVal offered As List(Of Integer) = Nothing) As Action(Of Form)
        Return Sub(dlg)
                   Dim types = AllControls(dlg).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDownList)
                   If offered IsNot Nothing Then offered.Add(types.SelectedIndex + 1)
                   types.SelectedIndex = index - 1
                   ChooseFile(fileName)(dlg)
               End Sub
    End Function

    ''' <summary>small.emn/.emp copied into a new folder as name.emn/.emp.</summary>
    Private Shared Function Board(ByVal name As String, Optional ByVal withLibrary As Boolean = True) As String
        Dim file = Path.Combine(Path.GetDirectoryName(CopyOfData("IDF/small.emn")), name & ".emn")
        System.IO.File.Move(Path.Combine(Path.GetDirectoryName(file), "small.emn"), file)
        If withLibrary Then System.IO.File.Copy(Path.Combine(DataFolder, "IDF", "small.emp"), Path.ChangeExtension(file, ".emp"))
        Return file
    End Function

    ''' <summary>name.idx: the board of small.emn as an EDMD baseline, next to its IDF pair.</summary>
    Private Shared Function EdmdBoard(ByVal name As String) As String
        Dim file = Path.ChangeExtension(Board(name), ".idx"), d = clsOptions.Instance.GetEDMDDecimalDelimiter
        Dim revs = (New cwIDFUDT.clsIDFUDT).IDFFiletoUDT(Path.ChangeExtension(file, ".emn"), Path.ChangeExtension(file, ".emp"), False, Nothing)
        Assert.True(EDMD.EDMDMain.FromUDT(name, revs, -1, EDMD.EDMDBase.UnitsEnum.unit_mm, EDMD.EDMDBase.AngularUnitsEnum.angunit_degree, "MCADSYSTEM", 1, d, False).Save(file, True, False, 1, d, True))
        Return file
    End Function

    ''' <summary>Runs a job on a new main window, then closes the window (an EDMD file opened sets UseEDMD).</summary>
    Private Sub OnMain(ByVal job As Action(Of frmCWMain))
        Dim frm = NewMain(), keepEdmd = clsOptions.Instance.UseEDMD
        Try
            job(frm)
        Finally
            CloseMain(frm)
            clsOptions.Instance.UseEDMD = keepEdmd
        End Try
        Assert.Empty(Stray)
    End Sub

    Private Sub OnBoard(ByVal name As String, ByVal job As Action(Of frmCWMain, String))
        Dim file = Board(name)
        OnMain(Sub(frm)
                   Assert.True(frm.OpenECADFile(file))
                   job(frm, file)
               End Sub)
    End Sub

    Private Shared Sub Moved(ByVal frm As frmCWMain)
        Child(frm).GetobjRevisions.objECAD.Boards(0).Components(0).Instances(0).Xpos += 1 ' an edit, as the property panel makes
    End Sub

    ' ---- A Board files ----

    <Fact>
    Public Sub A1_OpenDialogShowsTheLoadErrorsAndTheErrorLine()
        Dim file = Board("broken")
        System.IO.File.WriteAllText(file, System.IO.File.ReadAllText(file).Replace("2000.0 500.0 0.0 0.0 BOTTOM", "2000.0 500.0 0.0 xx BOTTOM").Replace("SOIC8 PN-U1 U1", "SOIC9 PN-U9 U1"))
        OnMain(Sub(frm)
            Answer(Press("Cancel"))
            ClickItem(frm, "btnOpen")
            Assert.Empty(frm.MdiChildren)

            Dim rows As String() = Nothing, excerpt = "", describes = ""
            Answer(ChooseFile(file),
                   Sub(dlg)
                       Dim lv = DirectCast(Member(dlg, "lvErrors"), ListView)
                       rows = lv.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()
                       lv.Items(0).Selected = False : lv.Items(1).Selected = True
                       describes = DirectCast(Member(dlg, "lblDescription"), Label).Text
                       lv.Items(1).Selected = False : lv.Items(0).Selected = True
                       dlg.BeginInvoke(New Action(AddressOf DirectCast(Member(dlg, "btnView"), Button).PerformClick))
                   End Sub,
                   Sub(viewer)
                       excerpt = DirectCast(Member(viewer, "rtfIDFFile"), RichTextBox).Text
                       viewer.Close()
                   End Sub,
                   Press("OK"))
            ClickItem(frm, "btnOpenMain")
            Assert.Equal({" The geometry cannot be rotated to fit the part, line 74", " The part has no geometry."}, rows)
            Assert.Equal("A part has no geometry, so CircuitWorks cannot build it.", describes) ' ER7's own text, not ER1's
            Assert.Contains("74>  2000.0 500.0 0.0 xx BOTTOM PLACED", excerpt)
            Assert.Equal("broken.emn", Child(frm).FormCaption)
            Assert.Equal(0, PendingAnswers())
        End Sub)
    End Sub

    <Fact>
    Public Sub A2_IdfBoardWithoutItsLibraryAsksWhatToDo()
        Dim file = Board("nolib", False), library = Board("elsewhere").Replace(".emn", ".emp")
        OnMain(Sub(frm)
            Answer(Say("Yes"), Press("Cancel"))           ' browse, then cancel the pick
            Assert.False(frm.OpenECADFile(file))
            Answer(Press("Yes"), ChooseFile(library))     ' browse and pick a library elsewhere
            Assert.True(frm.OpenECADFile(file))
            Assert.All(Child(frm).GetobjRevisions.objECAD.Boards(0).Components, Sub(c) Assert.True(c.Shape.nExtrusions > 0))
            Answer(Press("No"), Say("Yes"), Say("OK"))    ' go on without a library: the parts have no geometry
            Assert.True(frm.OpenECADFile(file))
            Assert.Equal(0, Child(frm).GetobjRevisions.objECAD.Boards(0).Components(0).Shape.nExtrusions)
            Assert.Equal(2, frm.MdiChildren.Length)
            Assert.Contains("library file for this board could not be found", Said(0))
            Assert.Contains("The following warnings were found", Said(2))
            Assert.True(frm.OpenECADFile(Board("MyBoard")))    ' capitals in the name: the pair opens with its parts, no question
            Assert.True(Child(frm).GetobjRevisions.objECAD.Boards(0).Components(0).Shape.nExtrusions > 0)
        End Sub)
    End Sub

    <Fact>
    Public Sub A3_EdmdFileOpensAndReopeningUpdatesItsWindow()
        Dim file = EdmdBoard("edmd")
        Dim broken = Path.Combine(Path.GetDirectoryName(file), "broken.idx")
        System.IO.File.WriteAllText(broken, "<EDMDDataSet")
        OnMain(Sub(frm)
            Assert.True(frm.OpenECADFile(file))
            Assert.Equal("small_board", Child(frm).FormCaption) ' an EDMD window is named after its board
            Assert.True(frm.OpenECADFile(file))               ' the same file again refills its window
            Assert.Single(frm.MdiChildren)
            Assert.Equal(2, Child(frm).GetobjRevisions.objECAD.Boards(0).nComponents)
            frm.IsAPICall = True                               ' the host sees no error dialog
            Assert.False(frm.OpenECADFile(broken))             ' and gets no copy of the open board
            Assert.Single(frm.MdiChildren)
            frm.IsAPICall = False
        End Sub)
    End Sub

    <Fact>
    Public Sub A4_RecentFilesReopenAndADeletedOneIsDropped()
        Dim first = Board("mru_first"), second = Board("mru_second")
        OnMain(Sub(frm)
            frm.OpenECADFile(first)
            frm.OpenECADFile(second)
            Dim mru2 = Member(frm, "btnMRU2")
            Assert.Equal("&2. mru_first.emn", mru2.Text)
            ClickItem(frm, "btnMRU2")
            Assert.Equal(3, frm.MdiChildren.Length)
            Assert.Equal("&1. mru_first.emn", Member(frm, "btnMRU1").Text)
            System.IO.File.Delete(second)
            ClickItem(frm, "btnMRU2")                          ' mru_second.emn is gone
            Assert.Equal(3, frm.MdiChildren.Length)
        End Sub)
        OnMain(Sub(frm)                                        ' and stays gone at the next start
            Dim names = {"btnMRU1", "btnMRU2", "btnMRU3", "btnMRU4"}.Select(Function(n) CStr(Member(frm, n).Text)).ToList()
            Assert.Equal("&1. mru_first.emn", names(0))
            Assert.DoesNotContain(names, Function(n) n.Contains("mru_second"))
        End Sub)
    End Sub

    <Fact>
    Public Sub A5_ABoardOnTheCommandLineOpensAtStart()
        Dim file = Board("cmdline"), home = Path.GetDirectoryName(file)
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CircuitWorks.exe")
        Dim info As New ProcessStartInfo("mono", """" & exe & """ """ & file & """") With {.UseShellExecute = False}
        info.EnvironmentVariables("HOME") = home                ' its own registry and settings
        Using p = Process.Start(info)
            Try
                Dim opened = False
                For i = 1 To 60
                    opened = Directory.GetFiles(home, "user.config", SearchOption.AllDirectories).
                        Any(Function(f) System.IO.File.ReadAllText(f).Contains(file)) ' the board went into the recent files
                    If opened OrElse p.WaitForExit(500) Then Exit For
                Next
                Assert.True(opened)
            Finally
                If Not p.HasExited Then p.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub A6_OpensTheEdmdFileTheOpenAssemblyCameFrom()
        Dim file = EdmdBoard("fromcad"), sw = swCADFunc.clsSWFunc.Instance()
        Try
            OnMain(Sub(frm)
                Assert.True(sw.CreateCADAssembly(Path.ChangeExtension(file, ".sldasm")))
                sw.SetCustomProperty("", "CW_SourceFile", Path.ChangeExtension(file, ".emn"))
                Assert.Null(frm.OpenReferencedECADFile())     ' not an EDMD file
                sw.SetCustomProperty("", "CW_SourceFile", file)
                Dim w = frm.OpenReferencedECADFile()
                Assert.Equal("small_board", w.FormCaption)
                Assert.Same(w, frm.OpenReferencedECADFile())  ' already open: the same window
                Assert.Single(frm.MdiChildren)
            End Sub)
        Finally
            While sw.CurrentlyOpenDocument()
                sw.CloseActiveDoc(True)
            End While
        End Try
    End Sub

    <Fact>
    Public Sub A7_SaveWritesTheFileAndAFailedSaveKeepsTheChangesMark()
        OnBoard("Save", Sub(frm, file)
            Moved(frm)
            ClickItem(frm, "btnSave")
            Assert.Contains("26.4 12.7 0 90 TOP", System.IO.File.ReadAllText(file)) ' R1 moved 1 mm...
            Directory.Delete(Path.GetDirectoryName(file), True)
            Moved(frm)
            ClickItem(frm, "btnSaveMain")                      ' ...the second save has no folder to go to
            Answer(Say("Cancel"))
            Child(frm).Close()
            Application.DoEvents()
            Assert.Single(frm.MdiChildren)                     ' still asks before the changes are lost
            Assert.Contains("save the changes to Save.emn", Said.Single())
            Answer(Press("No"))
        End Sub)
    End Sub

    <Fact>
    Public Sub A8_SaveAsWritesEachOfTheNineteenFormatsAndEachOpensAgain()
        Dim ext = {"emn", "brd", "bdf", "idb", "brd", "emn", "brd", "bdf", "idb", "brd", "idf", "cwx", "asc", "idx", "idx", "idx", "idz", "idz", "idz"}
        Dim offered As New List(Of Integer)
        OnBoard("saveas", Sub(frm, file)
            Dim w = Child(frm)
            Answer(Press("Cancel"))                            ' a cancelled dialog: no message, nothing changes
            ClickItem(frm, "btnSaveAs")
            Assert.Equal(file, w.GetobjRevisions.ECADFilePath)
            For i = 1 To 19
                Dim target = Path.Combine(Path.GetDirectoryName(file), "f" & i)
                Dim fmt = w.GetobjRevisions.SourceFormat
                If fmt = cwUDTDEF.clsECADRevisions.eSourceFormat.PADS Then Answer(Press("Yes")) ' PADS data: go on?
                Answer(SaveAs(i, target, offered))
                If i <= 5 AndAlso fmt = cwUDTDEF.clsECADRevisions.eSourceFormat.IDF30 Then Answer(Press("Yes")) ' IDF 3.0 to 2.0?
                If i = 13 Then Answer(Press("OK"))             ' PADS export warnings (frmSaveErrors)
                Answer(Say("OK"))
                w.Activate()
                ClickItem(frm, "btnSaveAs")
                Assert.Equal(0, PendingAnswers())
                Assert.Equal(target & "." & ext(i - 1), w.GetobjRevisions.ECADFilePath)
                Assert.Contains("format to " & target & "." & ext(i - 1), Said.Last())
                Assert.True(frm.OpenECADFile(w.GetobjRevisions.ECADFilePath), "format " & i)
                Assert.Equal(2, Child(frm).GetobjRevisions.objECAD.Boards(0).nComponents)
                Child(frm).Close()
                Application.DoEvents()
            Next
            Assert.Equal(12, offered(12))                      ' the .cwx board is offered its own entry
            Answer(Press("No"))                                ' Save As leaves the changes mark
        End Sub)
    End Sub

    <Fact>
    Public Sub A9_ClosingAChangedBoardAsksToSaveAndCancelKeepsIt()
        OnBoard("close", Sub(frm, file)
            frm.OpenECADFile(Board("other"))
            Dim r1 = Child(frm).GetobjRevisions.objECAD.Boards(0).Components(0).Instances(0)
            r1.Xpos = 1 : ClickItem(frm, "btnSave")           ' saved with R1 at x = 1...
            r1.Xpos = 1.5                                      ' ...then moved: the number differs in its high bytes alone
            Dim w = Child(frm)
            Answer(Press("Cancel"))
            w.Close()
            Application.DoEvents()
            Assert.Equal(2, frm.MdiChildren.Length)
            Answer(Press("Yes"), Press("Cancel"))              ' Yes to saving, then the save dialog cancelled
            w.Close()
            Application.DoEvents()
            Assert.Equal((0, 2), (PendingAnswers(), frm.MdiChildren.Length))
            frm.MdiChildren.First(Function(c) c IsNot w).Activate() ' the changed board's window is the inactive one now
            Application.DoEvents()
            Answer(Say("No"))
            w.Close()
            Application.DoEvents()
            Assert.Single(frm.MdiChildren)
            Assert.Contains("save the changes to other.emn", Said.Single())
            Assert.Equal(FormWindowState.Maximized, Child(frm).WindowState)
            Assert.False(Member(frm, "btnCompare").Enabled)    ' one board left to compare
            ClickItem(frm, "btnProperties")
            Child(frm).Close()                                 ' unchanged: no question
            Application.DoEvents()
            Assert.Empty(frm.MdiChildren)
            Assert.False(Member(frm, "btnSave").Enabled Or Member(frm, "barProperties").Visible) ' nothing left to save or show
        End Sub)
    End Sub

    <Fact>
    Public Sub A10_ExitKeepsTheWindowSizeUnlessTheCloseIsCancelled()
        Dim width = 0
        OnBoard("exit", Sub(frm, file)
            width = frm.Width
            Moved(frm)
            frm.Width = width + 40
            Answer(Press("Cancel"))                            ' save the changes? Cancel keeps the program open
            ClickItem(frm, "btnExit")
            Assert.True(frm.Visible)
            Answer(Press("No"))
            ClickItem(frm, "btnExit")
            Assert.False(frm.Visible)
        End Sub)
        OnMain(Sub(frm)
            Assert.Equal(width + 40, frm.Width)
            frm.Width = width
        End Sub)
    End Sub

    ' ---- B Print (no printer on this machine) ----

    <Fact>
    Public Sub B_PrintReportsTheMissingPrinterPreviewShowsThePage()
        OnBoard("print", Sub(frm, file)
            Answer(Press("OK"), Say("OK"))                     ' the print dialog, then the program's warning
            ClickItem(frm, "btnPrint")
            Assert.Equal("The preview could not be printed.", Said.Single())
            Dim inked = 0
            Answer(Sub(preview)
                       Dim page = DirectCast(AllControls(preview).OfType(Of PictureBox)().Single().Image, Bitmap)
                       For x = 0 To page.Width - 1 Step 10
                           If page.GetPixel(x, page.Height \ 4).G > page.GetPixel(x, page.Height \ 4).R + 50 Then inked += 1
                       Next
                       preview.Close()
                   End Sub)
            ClickItem(frm, "btnPrintPreview")
            Assert.InRange(inked, 20, 70)                      ' the green board across the width within the margins
            Answer(Press("OK"))                                ' Mono: no printers are installed
            ClickItem(frm, "btnPageSetup")
            Assert.Equal(0, PendingAnswers())
        End Sub)
    End Sub

End Class
