Imports System.IO
Imports System.Reflection
Imports CircuitWorks
Imports cwDatabase
Imports cwEDMDUDT
Imports cwOPTDEF
Imports cwUDTDEF
Imports DevComponents.AdvTree
Imports EDMD

''' <summary>Jobs I (library, options, help) and J (EDMD messages through the shared folder) run from the main window.</summary>
<Collection("Library store")>
Public Class JobsEDMDTests
    Implements IDisposable

    ''' <summary>
    ''' Every path the fixture writes (shared folder, outbox, library, CAD folder) lies under this
    ''' one uniquely named temp folder, so Dispose can remove it all with a single recursive delete
    ''' and parallel instances never share files.
    ''' </summary>
    Private ReadOnly mRoot As String = Path.Combine(Path.GetTempPath(), "cwjedmd-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The EDMD shared folder that the constructor puts into the options. EcadBaseline writes each
    ''' board's messages into a subfolder named after the board.
    ''' </summary>
    Private ReadOnly mShared As String = Path.Combine(mRoot, "shared")
    ''' <summary>
    ''' The constructor does not create this folder. Only the mail outbox variable points here, and
    ''' the tests read the *.eml files found in it after a Sync.
    ''' </summary>
    Private ReadOnly mOutbox As String = Path.Combine(mRoot, "outbox")
    ''' <summary>
    ''' Holds the option values the constructor overwrites, in a fixed order: indexes 0 to 6 come
    ''' from clsOptions and 7 to 9 from clsLocalOptions. Dispose restores them by index, so both
    ''' lists must keep the same order.
    ''' </summary>
    Private ReadOnly mOld() As Object
    ''' <summary>
    ''' Can be Nothing when the variable was unset. Passing Nothing back to SetEnvironmentVariable
    ''' in Dispose then removes the variable again.
    ''' </summary>
    Private ReadOnly mOldOutbox As String = Environment.GetEnvironmentVariable("CW_MAIL_OUTBOX")

    Public Sub New()
        ' CreateDirectory also creates mRoot, because it is the parent of the shared folder.
        Directory.CreateDirectory(mShared)
        Dim o = clsOptions.Instance, l = clsLocalOptions.Instance
        ' The old values are captured before any option is changed, so Dispose puts back what was
        ' there before the fixture ran.
        mOld = {o.UseEDMD, o.EDMDSharedFolder, o.EDMDExportVersion, o.EDMDCommunication, o.EDMDReceiverEmail, o.EDMDShowCurrentFilesOnly, o.AppType,
                l.ComponentPath, l.BoardPath, l.OutlinePath}
        ' These are the defaults each test starts from. A test that needs mail or a different
        ' setting changes it after construction, and Dispose restores it all the same.
        o.UseEDMD = True : o.EDMDSharedFolder = mShared : o.EDMDExportVersion = 1 : o.EDMDCommunication = 0 : o.EDMDShowCurrentFilesOnly = False
        ' Outlines go to the same folder as boards.
        l.ComponentPath = Path.Combine(mRoot, "lib") : l.BoardPath = Path.Combine(mRoot, "cad") : l.OutlinePath = l.BoardPath
        ' The assert makes construction fail, and so the test, if the library cannot be set up
        ' under mRoot.
        Assert.True(clsLibrary.Instance.SetupCWLibrary(l.ComponentPath, True))
        Environment.SetEnvironmentVariable("CW_MAIL_OUTBOX", mOutbox)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Teardown runs in this order: messaging is stopped, pop-ups are cleared and CAD documents
        ' closed, options are restored, and the folder is deleted last.
        Messaging.Stop()
        swCADFunc.modSWFunc.ClearPopUps()
        Dim sw = swCADFunc.clsSWFunc.Instance()
        ' Closes the active document repeatedly until none is open, so no document from one test
        ' stays open into the next.
        While sw.CurrentlyOpenDocument()
            sw.CloseActiveDoc(True)
        End While
        Dim o = clsOptions.Instance, l = clsLocalOptions.Instance
        o.UseEDMD = mOld(0) : o.EDMDSharedFolder = mOld(1) : o.EDMDExportVersion = mOld(2) : o.EDMDCommunication = mOld(3)
        o.EDMDReceiverEmail = mOld(4) : o.EDMDShowCurrentFilesOnly = mOld(5) : o.AppType = mOld(6)
        l.ComponentPath = mOld(7) : l.BoardPath = mOld(8) : l.OutlinePath = mOld(9)
        ' Writes the restored values back to storage. Without this, a value saved through the
        ' options dialog (OptionsDialogSavesWhatOKAppliesAndCancelKeepsThem saves UseEDMD = True)
        ' would outlive the test.
        o.Save()
        Environment.SetEnvironmentVariable("CW_MAIL_OUTBOX", mOldOutbox)
        ' Recursive delete, which removes the shared, outbox, lib and cad folders together.
        Directory.Delete(mRoot, True)
    End Sub

#Region "Boards and messages"
    ' Board PCB1 (50 x 40 mm) with R1 and R2 (R0805, RES 10K) at (10, 10) and (20, 10), written by the ECAD side as <shared>\PCB1\<name>.
    Private Function EcadBaseline(Optional ByVal board As String = "PCB1", Optional ByVal name As String = "ECAD_base.idx") As String
        ' The revision set starts empty. AddRevision creates the single baseline revision that the
        ' board is added to.
        Dim revs As New clsECADRevisions With {.BoardName = board}
        revs.AddRevision()
        Dim b = revs.objECAD.NewBoard(board)
        b.Height = 1.6
        ' The board outline runs from (0, 0) to (50, 40), extruded to the board height of 1.6.
        Rect(b.Shape.AddExtrusion(, 1.6), 0, 0, 50, 40)
        Dim c = b.NewComponent("R0805", "RES 10K")
        c.Height = 0.6
        ' A 2 x 1.2 body centred on each instance's origin, 0.6 high.
        Rect(c.Shape.AddExtrusion(, 0.6), -1, -0.6, 1, 0.6)
        With c.NewInstance("R1") : .Xpos = 10 : .Ypos = 10 : End With
        With c.NewInstance("R2") : .Xpos = 20 : .Ypos = 10 : End With
        Dim f = Path.Combine(mShared, board, name)
        ' The board is written with ECADSYSTEM as the sending system, in millimetres and degrees
        ' with "." as the decimal sign. The assert stops the test if the save fails.
        Assert.True(EDMDMain.FromUDT(board, revs, -1, EDMDBase.UnitsEnum.unit_mm, EDMDBase.AngularUnitsEnum.angunit_degree, "ECADSYSTEM", 1, ".", False).Save(f, True, False, 1, ".", True))
        Return f
    End Function

    ' A revision of the board moving R1 to x, as an import from CAD leaves it (not yet synchronised).
    Private Shared Sub MoveR1(ByVal revs As clsECADRevisions, ByVal x As Double)
        ' The first component of the first board in the current data supplies the name, part
        ' number, height and shape that the new revision copies.
        Dim src = revs.objECAD.Boards(0).Components(0)
        Dim rev = revs.AddRevision()
        ' The owner marks the revision as coming from the CAD side, and the Changed flag on the
        ' instance marks it as a change to send.
        rev.Owner = clsRevision.RevisionOwner.roSldWks
        Dim c = rev.objECAD.NewBoard(revs.BoardName).NewComponent(src.Name, src.PartNumber)
        c.Height = src.Height : c.Shape = src.Shape
        ' Only R1 is placed in the new revision. For example, MoveR1(revs, 12) puts R1 at (12,
        ' 10), 2 mm right of its baseline position, and R2 is absent from that revision.
        With c.NewInstance("R1") : .Xpos = x : .Ypos = 10 : .Changed = clsInstance.InstanceChanged.Changed : End With
    End Sub

    ' The ECAD side moves R1 to x 30 and R2 to x 40 on its baseline (or only R2, to r2) and writes the change message next to it as name.
    Private Function EcadChange(ByVal baseline As String, ByVal name As String, Optional ByVal r2 As Double() = Nothing) As String
        Dim errs() As clsImportError = Nothing
        ' Reads the baseline back as the ECAD side's revision set. Import errors collect in errs
        ' and are not checked.
        Dim ecad = EDMDMain.ToUDTAll(baseline, ".", errs, EDMDMain.Load(baseline, ".", errs), False, Nothing)
        MoveR1(ecad, 30)
        ' MoveR1 made the second revision, so its first component already holds R1 at x 30.
        Dim c = ecad.Revisions(1).objECAD.Boards(0).Components(0)
        ' When r2 is given, R1 is dropped again, so only R2 moves. Called with {25.0, 15.0}, the
        ' revision holds R2 at (25, 15) alone. Without r2 it holds R1 at (30, 10) and R2 at (40,
        ' 10).
        If r2 IsNot Nothing Then c.Instances = Nothing
        r2 = If(r2, {40.0, 10.0})
        With c.NewInstance("R2") : .Xpos = r2(0) : .Ypos = r2(1) : .Changed = clsInstance.InstanceChanged.Changed : End With
        Dim msgs() As EDMDMain = Nothing
        ' Fills msgs with the messages for the revisions not yet saved. Only the first one is
        ' written.
        EDMDMain.GetRevisionsToBeSaved(mShared, ".idx", ecad, EDMDBase.UnitsEnum.unit_mm, EDMDBase.AngularUnitsEnum.angunit_degree, 1, ".", False, msgs)
        Dim f = Path.Combine(Path.GetDirectoryName(baseline), name)
        ' The change is written in the board's own folder, next to its baseline.
        Assert.True(msgs(0).Save(f, False, True, 1, ".", True))
        Return f
    End Function
#End Region

#Region "Window helpers"
    ''' <summary>
    ''' Index 0 is the first MDI child. The EDMD tests keep one window open, so this is the board's
    ''' window.
    ''' </summary>
    Private Shared Function Child(ByVal frm As frmCWMain, Optional ByVal i As Integer = 0) As frmCWChild
        Return DirectCast(frm.MdiChildren(i), frmCWChild)
    End Function

    ' Runs the revision tree's command cmd on the revision whose caption starts with rev.
    Private Shared Sub Decide(ByVal frm As frmCWMain, ByVal rev As String, ByVal cmd As String)
        ' Single asserts that the tree control holds exactly one TreeView.
        Dim tv = Child(frm).ctlUDTTree2.Controls.OfType(Of TreeView)().Single()
        ' Exactly one top-level node may begin with the given caption, otherwise Single throws.
        tv.SelectedNode = tv.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text.StartsWith(rev))
        ' The item must match the text exactly. PerformClick fires its Click handler just as a
        ' menu click would.
        tv.ContextMenuStrip.Items.Cast(Of ToolStripItem)().Single(Function(m) m.Text = cmd).PerformClick()
    End Sub

    ' Answers the Sync dialog with R2 unticked under the first revision.
    Private Shared Sub AnswerWithR2Unticked()
        Answer(Sub(d)
                   ' The dialog must hold one AdvTree. Nodes(0) is the first revision, and its
                   ' child rows are instances identified by their first cell. Clearing R2's check
                   ' box holds R2 back for that revision only.
                   AllControls(d).OfType(Of AdvTree)().Single().Nodes(0).Nodes.Cast(Of Node)().Single(Function(n) n.Cells(0).Text = "R2").Cells(0).Checked = False
                   Press("OK")(d)
               End Sub)
    End Sub

    Private Shared Function MailList(ByVal frm As frmCWMain) As AdvTree
        ' tvProgress is reached by name. The same list shows mail messages and build feedback, as
        ' DeleteKeyInTheBuildFeedbackKeepsTheLines relies on.
        Return DirectCast(Member(frm, "tvProgress"), AdvTree)
    End Function

    ' The file column of each listed message (the shared folder shown as [EDMD]:\).
    Private Shared Function Listed(ByVal frm As frmCWMain) As String()
        ' The fourth cell of each row holds the message's file path.
        Return MailList(frm).Nodes.Cast(Of Node)().Select(Function(n) n.Cells(3).Text).ToArray()
    End Function

    ' The user goes down the list to the first row showing rowText, then gives a key or a double click.
    Private Shared Sub OnList(ByVal frm As frmCWMain, ByVal rowText As String, ByVal method As String, ByVal e As EventArgs)
        Dim tv = MailList(frm)
        ' The current selection is tested before each Down key, for at most Count + 1 tries. If no
        ' row matches, the method is still raised on whatever is selected last. An empty rowText
        ' matches any selected row.
        For i = 0 To tv.Nodes.Count
            Dim n = tv.SelectedNode
            If n IsNot Nothing AndAlso String.Join("|", n.Cells.Cast(Of Cell)().Select(Function(c) c.Text)).Contains(rowText) Then Exit For
            Raise(tv, "OnKeyDown", New KeyEventArgs(Keys.Down))
        Next
        Raise(tv, method, e)
    End Sub

    Private Shared Sub Raise(ByVal c As Control, ByVal method As String, ByVal e As EventArgs)
        ' The On* handlers of Control are protected, so reflection is used. Because they are
        ' overridable, the list's own override runs. DoEvents then lets the messages this posts be
        ' handled before the test checks anything.
        GetType(Control).GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {e})
        Application.DoEvents()
    End Sub

    ' Closes the main window, not saving the boards the job changed.
    Private Shared Sub Done(ByVal frm As frmCWMain)
        ' Two No answers are queued before the close, for the save questions it can raise.
        Answer(Press("No"), Press("No"))
        CloseMain(frm)
    End Sub

    Private Shared Sub WaitFor(ByVal cond As Func(Of Boolean))
        Dim sw = Diagnostics.Stopwatch.StartNew()
        ' Polls the condition every 20 ms and pumps messages, so work the UI thread must do (such
        ' as an arriving message) can happen. It fails after 10 seconds.
        Do Until cond()
            Assert.True(sw.ElapsedMilliseconds < 10000, "timed out")
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub
#End Region

#Region "I: library, options, help"
    <Fact>
    Public Sub LibraryWindowMarksTheBoardsComponentsAndIsReplacedOnceClosed()
        Dim model = Path.Combine(mRoot, "R0805.sldprt")
        ' The model file is empty because only its path is stored in the library entry.
        File.WriteAllText(model, "")
        Dim frm = NewMain()
        Try
            Assert.True(frm.OpenECADFile(EcadBaseline()))
            ClickItem(frm, "btnLibrary")
            ' Single also asserts that exactly one library window opened.
            Dim lib1 = Application.OpenForms.OfType(Of cwLibrary.frmMain)().Single()
            Press("Add")(lib1)
            Dim grid = AllControls(lib1).OfType(Of DataGridView)().Single()
            ' the user types the name, Tab, the part number, Enter (each key as the grid gets it), then the model
            Dim key = Sub(k As Keys)
                          ' ProcessDialogKey is not public, so it is reached by reflection. This
                          ' feeds Tab and Enter to the grid the way its own key handling receives
                          ' them.
                          grid.GetType().GetMethod("ProcessDialogKey", AnyMember).Invoke(grid, {k})
                          Application.DoEvents()
                      End Sub
            grid.EditingControl.Text = "R0805" : key(Keys.Tab)
            grid.BeginEdit(True) : grid.EditingControl.Text = "RES 10K" : key(Keys.Enter)
            grid.CurrentRow.Cells("ModelPath").Value = model
            grid.BeginEdit(False)
            grid.EndEdit()      ' the user leaves the row: the entry is stored
            Application.DoEvents()
            Dim cpt = Child(frm).objRevisions.objECAD.Boards(0).Components(0)
            ' The new library entry changes the component already open in the board window, giving
            ' it CAD build status and the model's path.
            Assert.Equal((clsBaseComponent.enmBuildStatus.CAD, model), (cpt.Buildstatus, cpt.CADPath))

            ClickItem(frm, "btnLibrary")    ' the open window is brought forward
            Assert.Single(Application.OpenForms.OfType(Of cwLibrary.frmMain)())
            lib1.Close()
            ClickItem(frm, "btnLibrary")
            Dim lib2 = Application.OpenForms.OfType(Of cwLibrary.frmMain)().Single()
            ' Once the first window is closed, the button creates a new library window instead of
            ' reusing the old one.
            Assert.NotSame(lib1, lib2)
            lib2.Close()
        Finally
            Done(frm)
        End Try
    End Sub

    ' The editor of an option on the dialog's page: the control after its label.
    Private Shared Function OptionEditor(ByVal dlg As Form, ByVal label As String) As Control
        Dim l = AllControls(dlg).OfType(Of Label)().First(Function(c) c.Text = label)
        ' Relies on the editor coming straight after its label in the parent's Controls
        ' collection.
        Return l.Parent.Controls(l.Parent.Controls.IndexOf(l) + 1)
    End Function

    <Fact>
    Public Sub OptionsDialogSavesWhatOKAppliesAndCancelKeepsThem()
        ' EDMD is off before the window opens, so rbChanges starts disabled and enabling it can be
        ' seen.
        clsOptions.Instance.UseEDMD = False
        Dim frm = NewMain()
        Try
            Assert.True(frm.OpenECADFile(CopyOfData("IDF/small.emn", "IDF/small.emp")))
            ' Cancel runs first, so the ticked box must be discarded (UseEDMD stays False). OK
            ' runs second and must apply it.
            For Each choice In {"Cancel", "OK"}     ' the user ticks Use EDMD, then cancels or confirms
                Answer(Sub(dlg)
                           DirectCast(OptionEditor(dlg, "Use EDMD"), CheckBox).Checked = True
                           Press(choice)(dlg)
                       End Sub)
                ClickItem(frm, "btnOptions")
                Assert.Equal(choice = "OK", clsOptions.Instance.UseEDMD)
                Assert.Equal(choice = "OK", DirectCast(Member(frm, "rbChanges"), Control).Enabled)
            Next
            ' A new clsOptions reads the stored values, so True shows that OK saved the setting
            ' rather than only changing it in memory.
            Assert.True(New clsOptions().UseEDMD)     ' saved
        Finally
            Done(frm)
        End Try
    End Sub

    <Fact>
    Public Sub HelpButtonShowsTheHelpTopic()
        Dim frm = NewMain()
        Try
            ClickItem(frm, "btnHelp")
            Dim help = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Text = cwLanguage.clsLanguage.langStr(703))
            Assert.Contains("CircuitWorks", help.Controls(0).Text)
        Finally
            Done(frm)
        End Try
    End Sub
#End Region

#Region "J: EDMD"
    <Fact>
    Public Sub SyncWritesAndMailsTheChangeAndTheAnswerMergesIntoTheBoard()
        ' Communication mode 1 is the mode under which the Sync below leaves a .eml file in the
        ' outbox.
        clsOptions.Instance.EDMDCommunication = 1
        clsOptions.Instance.EDMDReceiverEmail = "ecad@example.com"
        Dim baseline = EcadBaseline()
        Dim frm = NewMain()
        Try
            Assert.True(frm.OpenECADFile(baseline))
            Dim revs = Child(frm).objRevisions
            MoveR1(revs, 12)
            ' Lists the MCAD_* files in the board's folder afresh on each call, so later steps can
            ' compare before and after.
            Dim written = Function() Directory.GetFiles(Path.GetDirectoryName(baseline), "MCAD_*")

            Answer(Press("Cancel"))
            ClickItem(frm, "btnSync")
            ' A cancelled Sync dialog writes no file.
            Assert.Empty(written())

            Answer(Press("OK"))
            ClickItem(frm, "btnSync")
            Dim change = Assert.Single(written())
            Assert.Contains("MCAD_Change_", change)
            ' After the sync every revision is marked synchronised, which lets the ECAD answer
            ' below merge into this window.
            Assert.All(revs.Revisions, Sub(r) Assert.True(r.synchronised))
            Dim mail = File.ReadAllText(Assert.Single(Directory.GetFiles(mOutbox, "*.eml")))
            Assert.Contains("To: ecad@example.com", mail)
            Assert.Contains("filename=""" & Path.GetFileName(change) & """", mail)

            ClickItem(frm, "btnSentItems")
            ' The shared folder is shown as [EDMD]:\ followed by the board's folder and the file
            ' name.
            Assert.Equal({"[EDMD]:\PCB1" & Path.DirectorySeparatorChar & Path.GetFileName(change)}, Listed(frm))

            ' ECAD's answer to the synchronised board merges into its window
            Assert.True(frm.OpenECADFile(EcadChange(baseline, "ECAD_Change_1.idx")))
            Assert.Single(frm.MdiChildren)
            ' Three revisions: the baseline, R1 moved to 12, and the ECAD change (R1 to 30, R2 to
            ' 40).
            Assert.Equal(3, revs.nRevisions)

            ' the user accepts it in the revision tree and answers with R2 unticked: R1 is accepted, R2 held back
            Decide(frm, "Revision 2", "Accept Change")
            AnswerWithR2Unticked()
            ClickItem(frm, "btnSync")
            Dim response = Assert.Single(written().Where(Function(f) f.Contains("MCAD_Response_")))
            Assert.Contains("IsAccepted>true<", File.ReadAllText(response))
            ' The response is mailed as well, giving two messages in the outbox.
            Assert.Equal(2, Directory.GetFiles(mOutbox, "*.eml").Length)
            ' rejecting the held-back R2 puts it back where it was; that answer is sent, and the build agrees
            Decide(frm, "Revision 3", "Reject Change")
            ' Maps each reference designator to its X rounded to two places, so computed positions
            ' compare exactly with 20.0 or 40.0.
            Dim xOf = Function(d As clsUDTDEF) d.Boards(0).Components(0).Instances.ToDictionary(Function(i) i.RefDes, Function(i) Math.Round(i.Xpos, 2))
            ' Rejecting the change puts R2 back at its baseline x of 20.
            Assert.Equal(20.0, xOf(revs.objECAD)("R2"))
            Decide(frm, "Revision 3", "Undo Decision")           ' undone: R2 is moved again, to be decided anew
            Assert.Equal(40.0, xOf(revs.objECAD)("R2"))
            Decide(frm, "Revision 3", "Reject Change")
            Assert.Equal(20.0, xOf(revs.objECAD)("R2"))
            Answer(Press("OK"))
            ClickItem(frm, "btnSync")
            ' The new response is the MCAD_Response_ file other than the first one.
            Assert.Contains("IsAccepted>false<", File.ReadAllText(written().Where(Function(f) f.Contains("MCAD_Response_")).Except({response}).Single()))
            ' Sync is disabled once every decision has been sent.
            Assert.False(DirectCast(Member(frm, "btnSync"), DevComponents.DotNetBar.ButtonItem).Enabled)
            Assert.True(frm.Build(True))
            Dim ok As Boolean
            Dim built = xOf(swCADFunc.clsSWFunc.Instance().ExportAssembly(ok, False).objECAD)
            ' The build follows the decisions: R1 at 30 from the accepted ECAD change (replacing
            ' the local 12), and R2 at 20 after the rejection.
            Assert.Equal((30.0, 20.0), (built("R1"), built("R2")))
            Assert.Equal(clsRevision.RevisionStatus.REV_CURRENT, revs.Revisions(2).Status)
            ' a further change moves R2 to (25, 15): the update of the built board applies it with no question of a board change
            Assert.True(frm.OpenECADFile(EcadChange(baseline, "ECAD_Change_2.idx", {25.0, 15.0})))
            Decide(frm, "Revision 4", "Accept Change")
            Dim said = ""
            Answer(Sub(d)
                       said = TextOf(d)
                       d.CancelButton.PerformClick()
                   End Sub)
            ' The dialog's text is kept in said so that a failed build reports it.
            Assert.True(frm.Build(True), said)
            Assert.Equal("The changes were applied.", said)
            Dim moved = swCADFunc.clsSWFunc.Instance().ExportAssembly(ok, False).objECAD.Boards(0).Components(0).Instances.Single(Function(i) i.RefDes = "R2")
            Assert.Equal((25.0, 15.0), (Math.Round(moved.Xpos, 2), Math.Round(moved.Ypos, 2)))
            ' then the user moves R1 on by 5 mm: the update lists that move alone, records it, and Sync sends it as a move
            Inst(revs, "R1").Xpos = 35
            Dim rows As String() = Nothing
            Answer(Sub(d)
                       ' The results list is read while the question is still open, before Yes is
                       ' pressed.
                       rows = DirectCast(Member(frm, "lvResults"), ListView).Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(1).Text).ToArray()
                       Press("Yes")(d)
                   End Sub, Press("OK"))
            Assert.True(frm.Build(True))
            Assert.Equal({"R1 was modified in PCB1"}, rows)
            Dim sent = written()
            Answer(Press("OK"))
            ClickItem(frm, "btnSync")
            Dim xml = File.ReadAllText(written().Except(sent).Single(Function(f) f.Contains("MCAD_Change_")))
            ' Splitting on a tag gives one more piece than the tag occurs, so a text with one
            ' occurrence splits into two pieces. One NewItem with one PredecessorItem means a
            ' single item is sent together with what it replaces.
            Assert.Equal((1, 1), (xml.Split({"<computational:NewItem>"}, 0).Length - 1, xml.Split({"<computational:PredecessorItem>"}, 0).Length - 1))
            ' R1 holds the local 35, and R2 keeps 25 from the second change.
            Assert.Equal((35.0, 25.0), (xOf(revs.objECAD)("R1"), xOf(revs.objECAD)("R2")))
        Finally
            Done(frm)
        End Try
    End Sub

    ' J1 answering two changes at once: R2 unticked under the first is held back from that revision alone.
    <Fact>
    Public Sub SyncHoldsBackTheInstancesUntickedUnderEachRevision()
        Dim baseline = EcadBaseline()
        Dim frm = NewMain()
        Try
            Assert.True(frm.OpenECADFile(baseline))
            Dim revs = Child(frm).objRevisions
            Assert.True(frm.OpenECADFile(EcadChange(baseline, "ECAD_Change_1.idx")))
            Assert.True(frm.OpenECADFile(EcadChange(baseline, "ECAD_Change_2.idx", {25.0, 15.0})))
            Decide(frm, "Revision 1", "Accept Change")
            Decide(frm, "Revision 2", "Accept Change")
            AnswerWithR2Unticked()
            ClickItem(frm, "btnSync")
            ' Revisions(3) is the fourth revision, created by the sync from the instances held
            ' back.
            Dim held = revs.Revisions(3)                       ' the first change's R2, held back as a revision of its own
            Assert.Equal(("ECAD_Change_1.idx", 40.0), (held.EDMDChangeFile, Inst(held.objECAD.Boards(0), "R2").Xpos))
            ' The second change's own R2 move to 25 stays in its revision.
            Assert.Equal(25.0, Inst(revs.Revisions(2).objECAD.Boards(0), "R2").Xpos)
        Finally
            Done(frm)
        End Try
    End Sub

    <Fact>
    Public Sub InboxListsOpensShowsTheCurrentBoardsAndDeletesMessages()
        Dim pcb1 = EcadBaseline(), pcb2 = EcadBaseline("PCB2")
        ' With current files only, the inbox lists messages only for boards that are open.
        clsOptions.Instance.EDMDShowCurrentFilesOnly = True
        Dim frm = NewMain()
        Try
            ClickItem(frm, "btnInbox")
            Assert.Empty(Listed(frm))       ' only the open board's messages, and none is open
            ClickItem(frm, "mnuShowAll")
            Assert.Equal(2, Listed(frm).Length)
            ' A non-null result means unread messages exist.
            Assert.NotNull(Messaging.GetMessages(mShared, False, False, 0))    ' unread: the new-mail icon

            OnList(frm, "PCB1", "OnDoubleClick", EventArgs.Empty)
            Assert.Equal("PCB1", Child(frm).objRevisions.BoardName)
            ' Opening a message by double click marks only that message as read.
            Assert.Equal(1, clsDatabase.GetMessage(pcb1).IsRead)
            Assert.Equal(0, clsDatabase.GetMessage(pcb2).IsRead)

            ClickItem(frm, "mnuShowCurrent")
            Assert.Contains("PCB1", Assert.Single(Listed(frm)))
            ClickItem(frm, "mnuShowAll")
            Assert.Equal(2, Listed(frm).Length)

            Dim txt = Path.Combine(mRoot, "list.txt")
            Answer(ChooseFile(txt))
            ClickItem(frm, "mnuSaveText")
            ' Both boards' baselines are named ECAD_base.idx in different folders, so both lines
            ' appear in the saved list.
            Assert.Equal(2, File.ReadAllLines(txt).Count(Function(l) l.Contains("ECAD_base.idx")))

            OnList(frm, "PCB2", "OnKeyUp", New KeyEventArgs(Keys.Delete))
            ' Delete on an inbox row removes the message file itself from the shared folder.
            Assert.False(File.Exists(pcb2))
            Assert.Single(Listed(frm))
            Assert.Null(Messaging.GetMessages(mShared, False, False, 0))       ' all read: the plain icon
        Finally
            Done(frm)
        End Try
    End Sub

    <Fact>
    Public Sub DeleteKeyInTheBuildFeedbackKeepsTheLines()
        Dim frm = NewMain()
        Try
            Assert.True(frm.OpenECADFile(EcadBaseline()))
            Assert.True(frm.Build(True))
            Dim lines = MailList(frm).Nodes.Count
            Assert.True(lines > 0)
            OnList(frm, "", "OnKeyUp", New KeyEventArgs(Keys.Delete))
            ' The same key on build feedback lines removes none of them.
            Assert.Equal(lines, MailList(frm).Nodes.Count)
        Finally
            Done(frm)
        End Try
    End Sub

    ' J6, with EDMD turned on in the options of the running program: messaging starts then.
    <Fact>
    Public Sub NewMessageForAnOpenBoardAsksAndMergesIt()
        ' EDMD is off when the window opens, so messaging starts only when the options dialog
        ' turns it on.
        clsOptions.Instance.UseEDMD = False
        Dim baseline = EcadBaseline(), prompt = ""
        Dim frm = NewMain()
        Try
            Assert.True(frm.OpenECADFile(baseline))
            Dim revs = Child(frm).objRevisions
            Answer(Sub(dlg)
                       DirectCast(OptionEditor(dlg, "Use EDMD"), CheckBox).Checked = True
                       Press("OK")(dlg)
                   End Sub)
            ClickItem(frm, "btnOptions")
            ' Queued ahead of time for the question the program asks when the new message arrives.
            Answer(Sub(dlg)
                       prompt = AllControls(dlg).OfType(Of Label)().Single().Text
                       Press("Yes")(dlg)
                   End Sub)
            EcadChange(baseline, "ECAD_Change_1.idx")
            ' Waits up to 10 seconds for the merged change to become the board's second revision.
            WaitFor(Function() revs.nRevisions = 2)
            Assert.Single(frm.MdiChildren)
            ' Every queued answer was used, which shows the question was actually asked.
            Assert.Equal(0, PendingAnswers())
            Assert.Equal(cwLanguage.clsLanguage.langStr(1358, "PCB1"), prompt)
        Finally
            Done(frm)
        End Try
    End Sub
#End Region

End Class
