' Handles three jobs for the main form: saving revisions to the EDMD shared folder, showing the
' EDMD message inbox and sent items, and applying the rows of the compare-results list. SyncToECAD
' asks the EDMD or EDMD3X library for the revisions to save and lets the user review them in
' frmEDMDChanges. It then saves each chosen revision, copies its creator, system, file and write
' time onto the paired UDT revision, can mail the files, and marks revisions synchronised. Each
' compare row's Tag holds "code,component,instance". UpdateSelected, UpdateAll and ListItemUpdate
' parse it, and the "XX,0,0" tag marks the "no differences" placeholder row. The menu Tags "CW"
' and "SW" choose between merging through objCompare and pushing to CAD under BuildStage BuildCAD.
Option Explicit On
Imports cwDatabase
Imports System.ComponentModel
Imports cwUDTDEF
Imports cwEDMDUDT
Imports cwLibrary
Imports cwPropertiesCtl
Imports cwLanguage.clsLanguage
Partial Public Class frmCWMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

    'for sorting
    Private SortingColumn As ColumnHeader
#Region "Synchronizing with eCAD"
    ''' <summary>
    ''' Saves the pending revisions of objRevisions as EDMD idx files in the shared folder and
    ''' records each file's metadata on its UDT revision. When checkAuto is False, the options gate
    ''' below is skipped and the sync always runs.
    ''' </summary>
    Public Sub SyncToECAD(ByVal checkAuto As Boolean)
        Dim BrowseDialog As FolderBrowserDialog
        Dim sharedFolder As String = cwOPTDEF.clsOptions.Instance.EDMDSharedFolder
        Dim Folder As String = ""
        Dim boards1() As EDMD.EDMDMain = Nothing   'from EDMD.dll
        Dim boards3() As EDMD3X.EDMDMain = Nothing 'from EDMD.3X.dll
        Dim rev1 As EDMD.EDMDMain
        Dim rev3 As EDMD3X.EDMDMain
        Dim revisions() As clsRevision = Nothing
        Dim FilesToSend As String = ""

        ' An automatic call exits if EDMD is off, if auto-sync is off, or if there is at most one
        ' revision. For example, with checkAuto True and one revision, nothing happens.
        If checkAuto AndAlso (Not cwOPTDEF.clsOptions.Instance.UseEDMD Or Not cwOPTDEF.clsOptions.Instance.EDMDAutoSync Or objRevisions.Revisions.Count <= 1) Then
            Exit Sub
        End If
        If sharedFolder = "" Then
            BrowseDialog = New FolderBrowserDialog
            BrowseDialog.Description = langStr(1351)
            If BrowseDialog.ShowDialog = DialogResult.OK Then
                sharedFolder = BrowseDialog.SelectedPath
                ' The chosen folder is saved to the options so later calls do not prompt again. If
                ' the dialog is cancelled, sharedFolder stays empty and the check below exits.
                cwOPTDEF.clsOptions.Instance.EDMDSharedFolder = sharedFolder
                cwOPTDEF.clsOptions.Instance.Save()
            End If
        End If
        If sharedFolder = "" Then
            'no shared directory is defined
            Exit Sub
        End If
        ' When the current revisions object has no boards loaded, the child form's object is used
        ' instead. It is handed back to the child form at the end.
        If objRevisions IsNot Nothing AndAlso objRevisions.objECAD.Boards Is Nothing Then
            objRevisions = objChildForm.objRevisions
        End If
        ' EDMD300 sources go through the EDMD3X library and all other formats through EDMD. The
        ' boards array passed last is the one later given to frmEDMDChanges. Angles are always
        ' exported in degrees.
        If objRevisions.SourceFormat = clsECADRevisions.eSourceFormat.EDMD300 Then
            revisions = EDMD3X.EDMDMain.GetRevisionsToBeSaved(sharedFolder, ".idx", objRevisions, EDMD.EDMDBase.UnitsEnumFromExportUnits(cwOPTDEF.clsOptions.Instance.EDMDExportUnits), EDMD3X.EDMDBase.AngularUnitsEnum.angunit_degree, cwOPTDEF.clsOptions.Instance.EDMDExportVersion, cwOPTDEF.clsOptions.Instance.GetEDMDDecimalDelimiter, cwOPTDEF.clsOptions.Instance.EDMDRotate, boards3)
        Else
            revisions = EDMD.EDMDMain.GetRevisionsToBeSaved(sharedFolder, ".idx", objRevisions, EDMD.EDMDBase.UnitsEnumFromExportUnits(cwOPTDEF.clsOptions.Instance.EDMDExportUnits), EDMD.EDMDBase.AngularUnitsEnum.angunit_degree, cwOPTDEF.clsOptions.Instance.EDMDExportVersion, cwOPTDEF.clsOptions.Instance.GetEDMDDecimalDelimiter, cwOPTDEF.clsOptions.Instance.EDMDRotate, boards1)
        End If
        ' With nothing to save, no dialog is shown and no revision is marked synchronised.
        If revisions Is Nothing OrElse revisions.Count = 0 Then
            Exit Sub
        End If
        Dim frmChanges As frmEDMDChanges
        If objRevisions.SourceFormat = clsECADRevisions.eSourceFormat.EDMD300 Then
            frmChanges = New frmEDMDChanges(boards3, revisions)
        Else
            frmChanges = New frmEDMDChanges(boards1, revisions)
        End If
        ' Cancelling the review dialog leaves files, flags and messages untouched.
        If frmChanges.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If
        ' A new UDT revision created by the dialog joins the revision list, and the child form is
        ' redrawn to show it.
        If frmChanges.NewUDTRev IsNot Nothing Then
            objRevisions.AddExistingRevision(frmChanges.NewUDTRev)
            objChildForm.DisplayData(True)
        End If
        Dim idx As Integer
        ' mEDMDRevs and mUDTRevs are read with the same index, so entry idx of one is paired with
        ' entry idx of the other.
        If Not frmChanges.mEDMDRevs Is Nothing Then
            For idx = 0 To frmChanges.mEDMDRevs.Count - 1
                rev1 = frmChanges.mEDMDRevs(idx)
                Dim udtRev As clsRevision = frmChanges.mUDTRevs(idx)
                'save the revision to the EDMD idx file and update udtRevision and objRevision with date and user
                rev1.Save(rev1.fileName, rev1.changes Is Nothing, True, cwOPTDEF.clsOptions.Instance.EDMDExportVersion, cwOPTDEF.clsOptions.Instance.GetEDMDDecimalDelimiter, False)
                ' Folder ends up holding the directory of the last saved file. That directory is
                ' what the completion message at the end refers to.
                Folder = System.IO.Path.GetDirectoryName(rev1.fileName)
                udtRev.EDMDChangedBy = rev1.dataset.Header.Creator
                udtRev.EDMDChangedDate = New System.IO.FileInfo(rev1.fileName).LastWriteTime
                udtRev.EDMDChangeSystem = rev1.dataset.Header.CreatorSystem
                udtRev.EDMDChangeFile = System.IO.Path.GetFileName(rev1.fileName)
                ' Paths are joined with semicolons for the mail attachment list, e.g. "a.idx" then
                ' "b.idx" gives "a.idx;b.idx".
                If FilesToSend <> "" Then
                    FilesToSend = FilesToSend & ";"
                End If
                FilesToSend = FilesToSend & rev1.fileName
            Next
            ' Communication mode 1 mails the saved files through MAPI. The subject comes from
            ' language string 1367 with the first board's name. A failure only shows a message
            ' box, and the files stay saved.
            If cwOPTDEF.clsOptions.Instance.EDMDCommunication = 1 Then
                Try
                    Dim strSlagWort As String = langStr(1367, boards1(0).boardInfo.boardName)
                    '27.8.2010#
                    MAPI.SendMail(cwOPTDEF.clsOptions.Instance.EDMDReceiverEmail, strSlagWort, "", FilesToSend)
                Catch ex As Exception
                    MessageBox.Show("Error in sending email attachments!")
                End Try
            End If
        ElseIf Not frmChanges.mEDMD3XRevs Is Nothing Then
            For idx = 0 To frmChanges.mEDMD3XRevs.Count - 1
                rev3 = frmChanges.mEDMD3XRevs(idx)
                Dim udtRev As clsRevision = frmChanges.mUDTRevs(idx)
                'save the revision to EDMD3x idx file and update udtRevision and objRevision with date and user
                rev3.Save(rev3.fileName, rev3.changes Is Nothing, True, cwOPTDEF.clsOptions.Instance.EDMDExportVersion, cwOPTDEF.clsOptions.Instance.GetEDMDDecimalDelimiter, False)
                ' The IDX3 rewrite happens before the file info is read, so the recorded write
                ' time is that of the rewritten file.
                If cwOPTDEF.clsOptions.Instance.UseNewIDX3Project Then
                    objChildForm.AlterIDXFileToIDX3Format(rev3.fileName)
                End If
                Folder = System.IO.Path.GetDirectoryName(rev3.fileName)
                udtRev.EDMDChangedBy = rev3.dataset.Header.Creator
                udtRev.EDMDChangedDate = New System.IO.FileInfo(rev3.fileName).LastWriteTime
                udtRev.EDMDChangeSystem = rev3.dataset.Header.CreatorSystem
                udtRev.EDMDChangeFile = System.IO.Path.GetFileName(rev3.fileName)
                If FilesToSend <> "" Then
                    FilesToSend = FilesToSend & ";"
                End If
                FilesToSend = FilesToSend & rev3.fileName
            Next
            If cwOPTDEF.clsOptions.Instance.EDMDCommunication = 1 Then
                Try
                    ' Same mailing step as the EDMD branch, with the board name taken from the
                    ' EDMD3X boards array.
                    Dim strSlagWort As String = langStr(1367, boards3(0).boardInfo.boardName)
                    MAPI.SendMail(cwOPTDEF.clsOptions.Instance.EDMDReceiverEmail, strSlagWort, "", FilesToSend)
                Catch ex As Exception
                    MessageBox.Show("Error in sending email attachments!")
                End Try
            End If
        End If
        ' Every revision is flagged synchronised first. The new revision, if one was created, is
        ' then flagged back as unsynchronised.
        For Each rev As clsRevision In objRevisions.Revisions
            rev.synchronised = True
        Next
        ' The source format follows the exported idx version, so the next sync picks the matching
        ' library.
        objRevisions.SourceFormat = frmCWChild.GetSourceFormatFromEDMDVersion(cwOPTDEF.clsOptions.Instance.EDMDExportVersion) 'set the file format corresponding to the exported idx version
        If Not frmChanges.NewUDTRev Is Nothing Then
            frmChanges.NewUDTRev.synchronised = False
        Else 'there were no changes
            ' No new revision means nothing is left to send, so the sync button is disabled.
            btnSync.Enabled = False
        End If
        Messaging.UpdateMessage(Folder, 1, 1) 'send completed message
        ' tvProgress.Tag records which list is showing, 1 for inbox and 2 for sent items. That
        ' list is reloaded so it shows the new message.
        If tvProgress.Tag IsNot Nothing Then
            If tvProgress.Tag = 1 Then
                ShowMailItems(Messaging.GetMessages(cwOPTDEF.clsOptions.Instance.EDMDSharedFolder, True, False, 0)) '26.8.2010#
            ElseIf tvProgress.Tag = 2 Then
                ShowMailItems(Messaging.GetMessages(cwOPTDEF.clsOptions.Instance.EDMDSharedFolder, True, True, 1)) '26.8.2010#
            End If
        End If
        ' Hands the possibly replaced revisions object back to the child form and refreshes its
        ' tree.
        objChildForm.SetobjRevisions(objRevisions)
        objChildForm.ctlUDTTree2.RefreshTree("", False, False)
    End Sub
#End Region
#Region "Process EDMD Messages Inbox/Outbox"
    ''' <summary>
    ''' Brings the message database up to date if it has never been synced, then reads the shared
    ''' folder and shows the inbox in feedback mode 1.
    ''' </summary>
    Private Sub btnInbox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInbox.Click
        Dim cwitems() As clsDatabase.Message = Nothing
        SyncEDMDMessagesDatabase()
        cwitems = Messaging.GetMessages(cwOPTDEF.clsOptions.Instance.EDMDSharedFolder, True, False, 0) 'update from EDMD Exchange Folder
        ShowFeedbackWindow(1, True, False, True)
        ShowMailItems(cwitems)
        RefreshMainForm()
    End Sub
    ''' <summary>
    ''' The full folder-to-database sync runs only while GetLastSynchronisation returns the default
    ''' date, i.e. no sync has been recorded yet.
    ''' </summary>
    Private Sub SyncEDMDMessagesDatabase()
        Dim lst As Date = Messaging.GetLastSynchronisation
        If lst <> Nothing Then Exit Sub
        Dim frmWaiting As frmWait
        frmWaiting = New frmWait(cwOPTDEF.clsOptions.Instance.ShortAppName, langStr(1357))
        frmWaiting.Show()
        ' Lets the wait form paint before the blocking SyncToDB call holds the UI thread.
        Application.DoEvents()
        Messaging.SyncToDB(cwOPTDEF.clsOptions.Instance.EDMDSharedFolder, True, False)
        frmWaiting.Close()
    End Sub
    ''' <summary>
    ''' Unlike the inbox, this path does no database sync first and reads messages with different
    ''' flags.
    ''' </summary>
    Private Sub btnSentItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSentItems.Click
        Dim cwitems() As clsDatabase.Message = Nothing
        ShowFeedbackWindow(2, True, False, True) 'fill the sent items list, 1 for inbox files, 2 for sent items
        cwitems = Messaging.GetMessages(cwOPTDEF.clsOptions.Instance.EDMDSharedFolder, True, True, 1)
        ShowMailItems(cwitems)
        RefreshMainForm()
    End Sub
#End Region
#Region "Compare and apply changes on a RevisionCompare results"
    Private Sub mnuUpdate1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuUpdate1.Click
        UpdateSelected()
    End Sub
    ''' <summary>
    ''' Applies the selected compare rows. In "CW" mode it merges the change of the first selected
    ''' row only. In "SW" mode it pushes every selected row to CAD. In both cases it then rebuilds
    ''' the assembly and resets BuildStage to Idle.
    ''' </summary>
    Private Sub UpdateSelected()
        Dim Str() As String, strBoardName As String
        Dim intComponent As Integer
        Dim j As Integer
        Dim Cleared As Boolean = False

        If lvResults.SelectedItems.Count > 0 Then
            ' Tag fields are text, e.g. "CO,3,1" gives "CO", component 3, instance 1. The two
            ' numeric fields must parse with CInt.
            Str = Split(lvResults.SelectedItems(0).Tag, ",")
            strBoardName = Str(0) : intComponent = CInt(Str(1)) : j = CInt(Str(2))
            If mnuUpdate1.Tag = "CW" Then
                If objCompare.MergeChange(strBoardName, intComponent, j, True) Then
                    RefreshChildForms(False, False, "", True, True)
                    ' After a successful merge, each row whose three Tag fields all match the
                    ' merged change is removed from the list.
                    For Each objItem As System.Windows.Forms.ListViewItem In lvResults.Items
                        Str = Split(objItem.Tag, ",")
                        If Str(0) = strBoardName And CInt(Str(1)) = intComponent And CInt(Str(2)) = j Then
                            objItem.Remove() 'the change has been applied: remove it from the Compare Result ListView
                        End If
                    Next
                End If
            ElseIf mnuUpdate1.Tag = "SW" Then
                Dim lvItem As ListViewItem
                Dim intResult As Integer
                Dim i As Integer = 1
                Me.Cursor = Cursors.WaitCursor
                ShowProgressBar(True)
                ProgressBarMessage(langStr(1084)) 'BUILDING ASSEMBLY...
                ' The selected-row count is the total for the progress bar, so row i shows
                ' progress i of that count.
                intResult = lvResults.SelectedItems.Count
                ' BuildStage stays BuildCAD during the loop. If anything resets it, the remaining rows
                ' are skipped.
                objRevisions.BuildStage = clsECADRevisions.eBuildStage.BuildCAD
                For Each lvItem In lvResults.SelectedItems
                    ListItemUpdate(objCompare.objResults, lvItem)
                    ProgressBarValue(i, intResult)
                    i += 1
                    If objRevisions.BuildStage <> clsECADRevisions.eBuildStage.BuildCAD Then Exit For
                Next
                objRevisions.BuildStage = clsECADRevisions.eBuildStage.Idle
                Me.Cursor = Cursors.Default
                ShowFeedback(langStr(1115), 8) 'update completed
            End If
        End If
        ' An emptied list gets one placeholder row tagged "XX,0,0". CompareListEmpty treats that
        ' row as an empty list.
        If lvResults.Items.Count = 0 Then  '#8-Aug-2014: just checking if not already removed (otherwise Collection changed exception may arise)
            Dim tmp As New System.Windows.Forms.ListViewItem
            tmp.Text = ""
            tmp.SubItems.Add(" (" & langStr(183) & ")")          'no differences (english)
            tmp.ImageIndex = 0
            tmp.Tag = "XX,0,0"
            lvResults.Items.Add(tmp)
        ElseIf Cleared Then  'restore columns width if list has been cleared
            lvResults.Columns(0).Width = 80
            lvResults.Columns(1).Width = 100
            lvResults.Columns(2).Width = lvResults.Width - 190
        End If
        ' The assembly is rebuilt whichever branch ran, even if no row was applied.
        objCADInterface.RebuildAssembly()
        objRevisions.BuildStage = clsECADRevisions.eBuildStage.Idle
        ProgressBarMessage("")
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub mnuUpdate2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuUpdate2.Click
        UpdateAll(False)
    End Sub
    ''' <summary>
    ''' Applies all compare results. Returns True when it finishes and False when an exception
    ''' occurs, and in both cases it resets BuildStage, the progress message and the cursor.
    ''' UserCancelled is set only when UpdateAllComponents reports it did not complete.
    ''' </summary>
    Private Function UpdateAll(ByRef UserCancelled As Boolean) As Boolean
        Dim str() As String, strBoardName As String
        Dim intComponent As Integer
        Dim j As Integer
        Dim Cleared As Boolean = False
        Try
            UserCancelled = False
            ' In "CW" mode only the first selected row is merged, with MergeChange's last argument
            ' False rather than True as in UpdateSelected.
            If mnuUpdate2.Tag = "CW" Then
                If lvResults.SelectedItems.Count > 0 Then
                    str = Split(lvResults.SelectedItems(0).Tag, ",")
                    strBoardName = str(0) : intComponent = CInt(str(1)) : j = CInt(str(2))
                    If objCompare.MergeChange(strBoardName, intComponent, j, False) Then
                        RefreshChildForms(False, False, "", True, True)
                        For Each objLvItem As System.Windows.Forms.ListViewItem In lvResults.Items
                            str = Split(objLvItem.Tag, ",")
                            If str(0) = strBoardName And CInt(str(1)) = intComponent And CInt(str(2)) = j Then
                                'the change has been applied: remove it from the Compare Result ListView
                                objLvItem.Remove()
                            End If
                        Next
                    End If
                End If
            ElseIf mnuUpdate2.Tag = "SW" Then
                If lvResults.Items.Count > 0 Then
                    objRevisions.BuildStage = clsECADRevisions.eBuildStage.BuildCAD
                    ' On success the whole list is cleared, and the placeholder row is added
                    ' below. On cancellation the rows stay for another attempt.
                    If UpdateAllComponents(objCompare.objResults) Then
                        ShowFeedback(langStr(1115), 8) 'update completed
                        lvResults.Items.Clear()
                    Else
                        UserCancelled = True
                    End If
                End If
            End If
            If lvResults.Items.Count = 0 Then  '#8-Aug-2014: just checking if not already removed (otherwise Collection changed exception may arise)
                Dim tmp As New System.Windows.Forms.ListViewItem
                tmp.Text = ""
                tmp.ImageIndex = 0
                tmp.Tag = "XX,0,0"
                tmp.SubItems.Add(" (" & langStr(183) & ")")          'no differences (english)
                lvResults.Items.Add(tmp)
            ElseIf Cleared Then  'restore columns width if list has been cleared
                lvResults.Columns(0).Width = 80
                lvResults.Columns(1).Width = 100
                lvResults.Columns(2).Width = lvResults.Width - 190
            End If
            objCADInterface.RebuildAssembly()
            objRevisions.BuildStage = clsECADRevisions.eBuildStage.Idle
            ProgressBarMessage("")
            Me.Cursor = Cursors.Default
            UpdateAll = True
        Catch ex As Exception
            objRevisions.BuildStage = clsECADRevisions.eBuildStage.Idle
            ProgressBarMessage("")
            Me.Cursor = Cursors.Default
            UpdateAll = False
        End Try
    End Function
    ''' <summary>
    ''' Returns True for a list with no rows, or with only the "XX,0,0" placeholder row.
    ''' </summary>
    Private Function CompareListEmpty() As Boolean
        If lvResults.Items.Count = 0 Then
            CompareListEmpty = True
        ElseIf lvResults.Items.Count = 1 And lvResults.Items(0).Tag = "XX,0,0" Then
            CompareListEmpty = True
        Else
            CompareListEmpty = False
        End If
    End Function
    ''' <summary>
    ''' Applies one compare row to CAD according to its Tag code. Board-level codes update board 0
    ''' as a whole. "CO" updates one component instance. Any other code returns False without
    ''' changing anything.
    ''' </summary>
    Private Function ListItemUpdate(ByRef objResultsIn As cwUDTDEF.clsRevision, ByRef item As System.Windows.Forms.ListViewItem) As Boolean
        Dim str() As String
        Dim strChangeType As String
        Dim intCompIndex As Integer 'index into components
        Dim intInstIndex As Integer 'index into instances

        str = Split(item.Tag, ",")
        strChangeType = str(0) : intCompIndex = CInt(str(1)) : intInstIndex = CInt(str(2))
        Select Case strChangeType
            Case "BD", "RI", "CI", "RK", "CK", "VK", "TK", "PK", "SK", "HK", "OO", "NH", "PH", "CG", "UG"
                ' A single board update covers every board-level change, so on success every row
                ' with any of these codes is removed, not just this one.
                If ApplyBoardUpdate(objResultsIn.objECAD.Boards(0), "") Then
                    For Each lvItem As System.Windows.Forms.ListViewItem In lvResults.Items
                        If lvItem.Tag.ToString.StartsWith("BD") Or lvItem.Tag.ToString.StartsWith("RI") Or lvItem.Tag.ToString.StartsWith("CI") Or lvItem.Tag.ToString.StartsWith("RK") Or lvItem.Tag.ToString.StartsWith("CK") Or lvItem.Tag.ToString.StartsWith("VK") Or lvItem.Tag.ToString.StartsWith("TK") Or lvItem.Tag.ToString.StartsWith("PK") Or lvItem.Tag.ToString.StartsWith("SK") Or lvItem.Tag.ToString.StartsWith("HK") Or lvItem.Tag.ToString.StartsWith("OO") Or lvItem.Tag.ToString.StartsWith("NH") Or lvItem.Tag.ToString.StartsWith("PH") Or lvItem.Tag.ToString.StartsWith("CG") Or lvItem.Tag.ToString.StartsWith("UG") Then
                            lvItem.Remove()
                        End If
                    Next
                    objResultsIn.objECAD.Boards(0).FilterOut()
                    ListItemUpdate = True
                Else
                    item.SubItems(1).Text = "[" & langStr(1082) & "]"             'update failed (english)
                    item.EnsureVisible()
                    ListItemUpdate = False
                End If
            Case "CO"
                ' The Tag's numeric fields index the component and then its instance on board 0. A
                ' successful update filters that instance out and removes the row.
                If ApplyComponentUpdate(objResultsIn.objECAD.Boards(0).Components(intCompIndex), intInstIndex) Then
                    objResultsIn.objECAD.Boards(0).Components(intCompIndex).Instances(intInstIndex).FilterOut()
                    item.Remove()
                    ListItemUpdate = True
                Else
                    item.SubItems(1).Text = "[" & langStr(1082) & "]"             'update failed (english)
                    ' On failure, column 2 is set to wording for the instance's change kind:
                    ' added, changed or removed. Any other kind leaves column 2 as it was.
                    Select Case objResultsIn.objECAD.Boards(0).Components(intCompIndex).Instances(intInstIndex).Changed
                        Case clsInstance.InstanceChanged.Added
                            item.SubItems(2).Text = langStr(1085)
                        Case clsInstance.InstanceChanged.Changed
                            item.SubItems(2).Text = langStr(1086)
                        Case clsInstance.InstanceChanged.Removed
                            item.SubItems(2).Text = langStr(1087)
                    End Select
                    item.EnsureVisible()
                    ListItemUpdate = False
                End If
            Case Else
                ListItemUpdate = False
        End Select
    End Function
    ''' <summary>
    ''' Rebuilds the context menu for the current row each time it opens, just as a selection change
    ''' does.
    ''' </summary>
    Private Sub mnuCompare_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles mnuCompare.Opening
        ShowCompareMenuForItem()
    End Sub
    ''' <summary>
    ''' mnuRes1 and mnuRes2 act as a pair: checking one unchecks the other. Obj1View picks which
    ''' side the results are shown from before they are redisplayed.
    ''' </summary>
    Private Sub mnuRes1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRes1.Click
        mnuRes2.Checked = Not mnuRes1.Checked
        Obj1View = True
        DisplayCompareResults(objCompare)
    End Sub

    Private Sub mnuRes2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRes2.Click
        mnuRes1.Checked = Not mnuRes2.Checked
        Obj1View = False
        DisplayCompareResults(objCompare)
    End Sub
#End Region 'End Section Compare Results Menu
#Region "Sort Columns"
    Private Sub lvResults_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvResults.ColumnClick
        SortColumns(e.Column)
    End Sub
    ''' <summary>
    ''' Sorts lvResults by the clicked column. A first click, or a click on a different column,
    ''' sorts ascending.
    ''' </summary>
    Private Sub SortColumns(ByVal ColumnToSort As Integer)
        ' Get the new sorting column.
        Dim new_sorting_column As ColumnHeader = lvResults.Columns(ColumnToSort)
        Dim sort_order As SortOrder

        If SortingColumn Is Nothing Then
            ' New column. Sort ascending.
            sort_order = SortOrder.Ascending
        Else
            ' See if this is the same column.
            If new_sorting_column.Equals(SortingColumn) Then
                ' Same column. Switch the sort order.
                If SortAscending Then
                    ' On repeated clicks of the same column, SortAscending picks the order used
                    ' now and is flipped for the next click, so the order alternates.
                    sort_order = SortOrder.Ascending
                    SortAscending = False
                Else
                    sort_order = SortOrder.Descending
                    SortAscending = True
                End If
            Else
                ' New column. Sort ascending.
                sort_order = SortOrder.Ascending
            End If
        End If

        ' Display the new sort order.
        SortingColumn = new_sorting_column
        ' A new comparer carrying the column and order is installed, and Sort applies it.
        lvResults.ListViewItemSorter = New ListViewCompare(ColumnToSort, sort_order)

        ' Sort.
        lvResults.Sort()
    End Sub
  ''' <summary>
  ''' Column 2 takes the width left over after columns 0 and 1 plus a 10-pixel margin. For example,
  ''' width 500 with columns of 80 and 100 gives 310. A result of zero or less leaves it unchanged.
  ''' </summary>
  Private Sub lvResults_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvResults.Resize
    Dim intWidth As Integer = 0
    With Me.lvResults
      intWidth = .Width - (.Columns(0).Width + .Columns(1).Width + 10)
      If intWidth > 0 Then lvResults.Columns(2).Width = intWidth
    End With
  End Sub
  Private Sub lvResults_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvResults.SelectedIndexChanged
      ShowCompareMenuForItem()
  End Sub

#End Region
End Class
