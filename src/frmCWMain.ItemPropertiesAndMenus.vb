Imports DevComponents.DotNetBar
Imports cwOPTDEF
Imports cwUDTDEF

''' <summary>
''' The main window's members that its other parts call: the designer's component container,
''' showing the properties of the selected item, the compare menu state, the CAD key press, the
''' progress pane's context menu and the preview pick.
''' </summary>
Partial Public Class frmCWMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the panel of the selected item and shows it alone. The mirror of SaveItemProperties:
    ''' a revision ID below 2 is the latest data (mode 0), from 2 upward Revisions(revisionID - 2)
    ''' (mode 1, read-only); cptID and instID are 1-based.
    ''' </summary>
    Private Sub ShowItemProperties(ByRef objSelectedItem As clsSelectedItem)
        Dim myMode As Integer = If(objSelectedItem.revisionID < 2, 0, 1)
        Dim myRevision As clsRevision = If(myMode = 0, objRevisions.latest, objRevisions.Revisions(objSelectedItem.revisionID - 2))
        Dim myBoard As clsBoard = myRevision.objECAD.Boards(0)
        Dim myIndex As Integer = objSelectedItem.cptID - 1
        Dim myPanel As Control = Nothing

        For Each ctl As Control In SplitContainerProperties.Panel2.Controls
            ctl.Visible = False
        Next
        Select Case objSelectedItem.nodeType
            Case "ID"
                ctlFileInfo.LoadUDT(objRevisions, myMode) : myPanel = ctlFileInfo
            Case "RV"
                ctlRevision.LoadUDT(myRevision) : myPanel = ctlRevision
            Case "BO", "BD"
                ctlBoard.LoadObjECAD(myRevision, objSelectedItem.extrudeID, True, myMode) : myPanel = ctlBoard
            Case "CO"
                If objSelectedItem.instID = 0 Then
                    HelpID = 452
                    ctlComponent.LoadComponent(myBoard.Components(myIndex), myMode) : myPanel = ctlComponent
                Else
                    HelpID = 453
                    ctlInstance.LoadObjECAD(myBoard.Components(myIndex).Instances(objSelectedItem.instID - 1), myMode) : myPanel = ctlInstance
                End If
            Case "NH"
                ctlHole.LoadUDT(myBoard.NonPlatedHoles(myIndex), myMode) : myPanel = ctlHole
            Case "PH"
                ctlHole.LoadUDT(myBoard.PlatedHoles(myIndex), myMode) : myPanel = ctlHole
            Case "CK", "RK", "VK", "TK", "PK", "SK", "HK", "SM", "CI", "RI", "CG", "OO"
                ctlOutline.LoadUDT(myRevision, myBoard.KeepoutList(objSelectedItem.nodeType)(myIndex).Type, myIndex, myMode) : myPanel = ctlOutline
            Case "TR"
                ctlTrace.LoadUDT(myRevision, myIndex, myMode) : myPanel = ctlTrace
            Case "FA"
                ctlFilledArea.LoadUDT(myRevision, myIndex, myMode) : myPanel = ctlFilledArea
            Case "PD"
                ctlPad.LoadUDT(myRevision, myIndex, myMode) : myPanel = ctlPad
            Case "NN"
                ctlText.LoadUDT(myRevision, myIndex, myMode) : myPanel = ctlText
            Case "VA"
                ctlVia.LoadUDT(myRevision, myIndex, myMode) : myPanel = ctlVia
            Case "LY"
                ctlLayer.LoadUDT(myRevision, myIndex, myMode) : myPanel = ctlLayer
        End Select
        If myPanel IsNot Nothing Then myPanel.Visible = True
    End Sub

    ''' <summary>
    ''' Enables the compare menu's update commands for what they act on: applying to another board
    ''' ("CW") takes the selected row; in the CAD model ("SW") one command takes the selected rows,
    ''' the other every row.
    ''' </summary>
    Private Sub ShowCompareMenuForItem()
        Dim blnRowSelected As Boolean = lvResults.SelectedItems.Count > 0 AndAlso Not CompareListEmpty()
        mnuUpdate1.Enabled = blnRowSelected
        mnuUpdate2.Enabled = If(mnuUpdate2.Tag = "SW", Not CompareListEmpty(), blnRowSelected)
    End Sub

    ''' <summary>Esc pressed in the CAD window during a build asks to cancel it, as a click on the progress pane does.</summary>
    Private Sub objCADInterface_SWKeypress(ByVal KeyCode As Integer)
        If KeyCode = Keys.Escape AndAlso objRevisions IsNot Nothing Then barProgress_Click(barProgress, EventArgs.Empty)
    End Sub

    ''' <summary>Brings this window to the front (the prompt for a new EDMD message).</summary>
    Private Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
        Dim frm As Form = TryCast(Control.FromHandle(hWnd), Form)
        If frm Is Nothing Then Return False
        frm.Activate()
        Return True
    End Function

    ' A click on a ribbon panel moves the focus away from the quick-access customize menu, which closes.
    Private Sub RibbonPanel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RibbonPanel1.Click, RibbonPanel2.Click
        If QuickAccessPopUp IsNot Nothing Then QuickAccessPopUp.ClosePopup()
    End Sub

    ' A pick in the preview has replaced the selection: the tree marks it and the properties follow.
    Private Sub objChildForm_uMouseClick() Handles objChildForm.uMouseClick
        objChildForm.ctlUDTTree.RefreshTree("", False, True)
        ShowProperties(False)
        ShowStatusMessage(1)
    End Sub

#Region "Progress pane menu"
    ' tvProgress.Tag: 0 feedback, 1 inbox, 2 sent items (ShowFeedbackWindow).
    Private Sub mnuProgress_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles mnuProgress.Opening
        Dim intView As Integer = If(tvProgress.Tag Is Nothing, 0, CInt(tvProgress.Tag))
        mnuOpenItem.Enabled = intView = 1 AndAlso tvProgress.SelectedNode IsNot Nothing
        mnuRemoveFromList.Enabled = intView <> 0 AndAlso tvProgress.SelectedNode IsNot Nothing
        mnuShowAll.Enabled = intView <> 0
        mnuShowAll.Checked = Not clsOptions.Instance.EDMDShowCurrentFilesOnly
        mnuShowCurrent.Enabled = intView <> 0 AndAlso objRevisions IsNot Nothing
        mnuShowCurrent.Checked = clsOptions.Instance.EDMDShowCurrentFilesOnly
    End Sub

    Private Sub mnuRemoveFromList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRemoveFromList.Click
        DeleteSelectedItem(CByte(tvProgress.Tag))
    End Sub

    Private Sub mnuShowItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuShowAll.Click, mnuShowCurrent.Click
        clsOptions.Instance.EDMDShowCurrentFilesOnly = sender Is mnuShowCurrent
        clsOptions.Instance.Save()
        If CInt(tvProgress.Tag) = 2 Then btnSentItems_Click(sender, e) Else btnInbox_Click(sender, e)
    End Sub

    ' Writes the lines of the progress pane, with their columns, to a text file.
    Private Sub mnuSaveText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSaveText.Click
        Dim dlgSave As New SaveFileDialog With {.Filter = "Text (*.txt)|*.txt", .FileName = "CircuitWorks.txt"}
        If dlgSave.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Exit Sub
        Using sw As New System.IO.StreamWriter(dlgSave.FileName)
            For Each n As DevComponents.AdvTree.Node In tvProgress.Nodes
                Dim cells As New List(Of String)
                For Each c As DevComponents.AdvTree.Cell In n.Cells
                    cells.Add(c.Text.Trim())
                Next
                sw.WriteLine(String.Join(vbTab, cells))
            Next
        End Using
    End Sub
#End Region

End Class
