' Drives the main form's docked panes: the progress/feedback tree, the compare results list, the
' EDMD message tree and the progress bar, plus thin annotation calls into objCADInterface.
' ShowFeedbackWindow picks a mode for tvProgress and stores it in tvProgress.Tag. ShowFeedback
' then writes log lines into the tree, while ShowMailItems fills it with grouped messages. The
' double-click, Delete-key and delete routines read that Tag to decide what to do. Cancelling only
' sets objRevisions.BuildStage to Cancelling, and both bars refuse to close while BuildStage is
' BuildCAD. Progress numbers go through ProgressBarValue, which does nothing while IsAPICall is
' set.
Option Strict Off
Option Explicit On

Imports ADODB
Imports cwLanguage.clsLanguage
Imports swconst.swUserPreferenceStringValue_e
Imports swconst.swUserPreferenceIntegerValue_e
Imports swconst.swUserPreferenceDoubleValue_e
Imports EDMD.EDMDMain
Imports System.IO
Imports DevComponents.DotNetBar
Imports System.Drawing.Color
Imports EDMD
Imports System.Runtime.InteropServices
Imports cwLibrary.clsGeneral
Imports DevComponents.AdvTree
Imports DevComponents.DotNetBar.Rendering
Imports DevComponents.Resources
Imports System.Windows.Forms
Imports System.Drawing
Imports cwUDTDEF
Imports cwDatabase
Imports cwOPTDEF

Partial Public Class frmCWMain
  Inherits DevComponents.DotNetBar.Office2007RibbonForm

#Region " Progress Windows Code "

  ''' <summary>
  ''' Adds one lvResults row for each change flag set on the keepout's first instance. Only
  ''' Instances(0) is examined. The flags are tested bitwise, so a keepout with several flags gets
  ''' several rows. Every row's Tag is "TypeCode,KeepoutNo,0".
  ''' </summary>
  Private Sub DisplayKeepoutResults(ByRef tmpKeepout As clsKeepout, ByVal UnitsFactor As Double, ByVal UnitsString As String, ByVal KeepoutNo As Integer)
    'Display the differences between keepouts
    Dim strValue As String = ""
    Dim dblTemp As Double
    Dim strProductObjAName As String
    Dim strProductObjBName As String

    ' These product names fill the added/removed messages below.
    strProductObjAName = objCompare.GetobjAName
    strProductObjBName = objCompare.GetobjBName

    'DISPLAY ON-SURFACE CHANGE DETAILS
    If (tmpKeepout.Instances(0).Changed And clsInstance.InstanceChanged.Changed) = clsInstance.InstanceChanged.Changed Then
      ' On-surface change row: strValue collects only the non-zero location parts, each converted
      ' to display units.
      Dim Result As Windows.Forms.ListViewItem
      Result = New Windows.Forms.ListViewItem
      Result.Text = tmpKeepout.Name
      Result.SubItems.Add(langStr(1346, tmpKeepout.Name))
      'Add component Position details
      If tmpKeepout.Instances(0).dLocation.Xpos <> 0 Then
                ' The offset is divided by UnitsFactor and rounded to 4 places, and its sign is
                ' reversed when Obj1View is set. For example, Xpos 0.0508 with UnitsFactor 0.0254
                ' gives 2, which is shown as -2 in Obj1View.
                If Obj1View Then dblTemp = -Math.Round(tmpKeepout.Instances(0).dLocation.Xpos / UnitsFactor, 4) Else dblTemp = Math.Round(tmpKeepout.Instances(0).dLocation.Xpos / UnitsFactor, 4)
                strValue = langStr(185, dblTemp) & UnitsString
      End If
            If tmpKeepout.Instances(0).dLocation.Ypos <> 0 Then
                If Obj1View Then dblTemp = -Math.Round(tmpKeepout.Instances(0).dLocation.Ypos / UnitsFactor, 4) Else dblTemp = Math.Round(tmpKeepout.Instances(0).dLocation.Ypos / UnitsFactor, 4)
                strValue = strValue & langStr(186, dblTemp) & UnitsString
            End If
            If tmpKeepout.Instances(0).dLocation.Zpos <> 0 Then
                If Obj1View Then dblTemp = -Math.Round(tmpKeepout.Instances(0).dLocation.Zpos / UnitsFactor, 4) Else dblTemp = Math.Round(tmpKeepout.Instances(0).dLocation.Zpos / UnitsFactor, 4)
                strValue = strValue & langStr(187, dblTemp) & UnitsString
            End If
            If tmpKeepout.Instances(0).dLocation.Rotation <> 0 Then
                ' Rotation is rounded but not scaled. The sign after flipping picks message 188
                ' for positive values and 189 otherwise. A tiny rotation such as 0.00001 passes
                ' the <> 0 test but rounds to 0, so it takes 189.
                If Obj1View Then dblTemp = -Math.Round(tmpKeepout.Instances(0).dLocation.Rotation, 4) Else dblTemp = Math.Round(tmpKeepout.Instances(0).dLocation.Rotation, 4)
                If dblTemp > 0 Then
                    strValue = strValue & langStr(188, dblTemp)
                Else
                    strValue = strValue & langStr(189, dblTemp)
                End If
            End If
            ' OnTop appends message 190 whether or not any offset was found.
            If tmpKeepout.Instances(0).dLocation.OnTop Then strValue = strValue & langStr(190)

      'Add Result to console listing 
      Result.ImageIndex = 30
      Result.SubItems.Add(strValue)
      'Add last components details so double clicking the line will select it
      Result.Tag = tmpKeepout.TypeCode & "," & CStr(KeepoutNo) & "," & "0"
      'Add tooltip 
      Result.ToolTipText = Result.Text & ": " & strValue
      'Add the faulting component
      lvResults.Items.Add(Result)
    End If

    'DISPLAY CHANGED DESIGN BASE INFO
    If (tmpKeepout.Instances(0).Changed And clsInstance.InstanceChanged.Removed) = clsInstance.InstanceChanged.Removed Then
      ' strValue is not reset between blocks, so this row's tooltip carries the on-surface text
      ' when that flag was also set, and is empty otherwise.
      Dim Result As Windows.Forms.ListViewItem
      Result = New Windows.Forms.ListViewItem
      Result.Text = tmpKeepout.Name
      If Obj1View Then  'Component exists in Rev B only
        ' Removed and Added (below) use the same message/icon pair with the roles swapped by
        ' Obj1View. 1347 with icon 31 names product B, and 1348 with icon 29 names product A.
        Result.SubItems.Add(langStr(1347, tmpKeepout.Name, strProductObjBName))
        Result.ImageIndex = 31
      Else
        Result.SubItems.Add(langStr(1348, tmpKeepout.Name, strProductObjAName))
        Result.ImageIndex = 29  'A deleted component
      End If
      'Add last components details so double clicking the line will select it
      Result.Tag = tmpKeepout.TypeCode & "," & CStr(KeepoutNo) & "," & "0"
      'Add tooltip 
      Result.ToolTipText = Result.Text & ": " & strValue
      'Add the faulting component
      lvResults.Items.Add(Result)
    End If

    'DISPLAY CHANGED ASSY BASE INFO
    If (tmpKeepout.Instances(0).Changed And clsInstance.InstanceChanged.Added) = clsInstance.InstanceChanged.Added Then
      Dim Result As Windows.Forms.ListViewItem
      Result = New Windows.Forms.ListViewItem
      Result.Text = tmpKeepout.Name
      If Obj1View Then  'Component exists in Rev B only
        Result.SubItems.Add(langStr(1348, tmpKeepout.Name, strProductObjBName))
        Result.ImageIndex = 29  'A deleted component
      Else
        Result.SubItems.Add(langStr(1347, tmpKeepout.Name, strProductObjAName))
        Result.ImageIndex = 31
      End If
      'Add last components details so double clicking the line will select it
      Result.Tag = tmpKeepout.TypeCode & "," & CStr(KeepoutNo) & "," & "0"
      'Add tooltip 
      Result.ToolTipText = Result.Text & ": " & strValue
      'Add the faulting component
      lvResults.Items.Add(Result)
    End If

    'DISPLAY EDMDATTRIB CHANGES
    If (tmpKeepout.Instances(0).Changed And clsInstance.InstanceChanged.FLAGGED) = clsInstance.InstanceChanged.FLAGGED Then
      Dim Result As Windows.Forms.ListViewItem
            ' FLAGGED rows show only message 1353. Their tooltip reuses any strValue built
            ' earlier.
            Result = New Windows.Forms.ListViewItem
            Result.Text = tmpKeepout.Name
            Result.SubItems.Add(langStr(1353))
            Result.ImageIndex = 28
            Result.Tag = tmpKeepout.TypeCode & "," & CStr(KeepoutNo) & "," & "0"
            'Add tooltip
            Result.ToolTipText = Result.Text & ": " & strValue
            'Add the faulting component
            lvResults.Items.Add(Result)
        End If

        'DISPLAY HEIGHT CHANGES
        If (tmpKeepout.Instances(0).Changed And clsInstance.InstanceChanged.HeightChanged) = clsInstance.InstanceChanged.HeightChanged Then
            Dim Result As Windows.Forms.ListViewItem
            Result = New Windows.Forms.ListViewItem
            Result.Text = tmpKeepout.Name
            Result.SubItems.Add(langStr(1419))
            Result.ImageIndex = 28
            ' Height is shown in display units to 4 places; for example, Height 0.005 with
            ' UnitsFactor 0.001 gives 5. This row adds a third subitem and overwrites strValue.
            dblTemp = Math.Round(tmpKeepout.Height / UnitsFactor, 4)
            strValue = langStr(1420, dblTemp) & UnitsString
            Result.SubItems.Add(strValue)
            Result.Tag = tmpKeepout.TypeCode & "," & CStr(KeepoutNo) & "," & "0"
            'Add tooltip
            Result.ToolTipText = Result.Text & ": " & strValue
            'Add the faulting component
            lvResults.Items.Add(Result)
        End If

    End Sub

  ''' <summary>
  ''' Shows a single error row in the compare list. ShowCompareWindow(True) clears the list and
  ''' hides the feedback pane first. MDI children are tiled when more than one window is open.
  ''' </summary>
  Private Sub DisplayCompareError(ByVal ErrorMessage As String)
    Dim Result As Windows.Forms.ListViewItem

    Result = New Windows.Forms.ListViewItem
    ShowCompareWindow(True)
    If nWindows > 1 Then Me.LayoutMdi(Windows.Forms.MdiLayout.TileVertical)

    lvResults.Columns(0).Width = 80
    lvResults.Columns(1).Width = 750
    ' The third column is collapsed because an error row has no detail value.
    lvResults.Columns(2).Width = 0

    Result.Text = langStr(1282)     ' "No changes made"
    Result.SubItems.Add(ErrorMessage)
    Result.ImageIndex = 7
    ' "XX,0,0" follows the TypeCode,Number,0 tag layout used by the keepout rows, but it carries
    ' no real item number.
    Result.Tag = "XX,0,0"
    Result.ToolTipText = Result.Text & ": " & ErrorMessage
    lvResults.Items.Add(Result)

  End Sub

  ''' <summary>
  ''' Pushes the compare results into the CAD model. BuildStage is BuildCAD for the whole update,
  ''' which makes barProgress_Closing and barCompare_Closing refuse to close.
  ''' </summary>
  Private Function ApplyAllChangesToSW(ByRef objResultsIn As clsRevision) As Boolean
    'Apply all changes to SWDocMgr DataVault
    Dim blnSuccess As Boolean

    'Update all components
    objRevisions.BuildStage = clsECADRevisions.eBuildStage.BuildCAD
      ' The update works from objCompare.objResults.
      blnSuccess = UpdateAllComponents(objCompare.objResults)
      ' When the newest revision came from ECAD, that ECAD file path is recorded as the external
      ' location of the current CAD document.
      If objRevisions.Revisions(objRevisions.Revisions.Length - 1).Owner = clsRevision.RevisionOwner.eECAD Then
        EDMDMain.SetExternalLocation(objRevisions.Revisions(objRevisions.Revisions.Count - 1).ECADFilePath, swCADFunc.clsSWFunc.Instance.GetCurrentDocName, True, clsOptions.Instance.GetEDMDDecimalDelimiter)
      End If
      objRevisions.BuildStage = clsECADRevisions.eBuildStage.Idle
      ' Icon 8 lets this message through even when ShowProgressMessages is 1.
      ShowFeedback(langStr(1115, False), 8)

    ProgressBarMessage("")
    Me.Cursor = Windows.Forms.Cursors.Default
    Return blnSuccess
  End Function

  ''' <summary>
  ''' WindowUse 1 and 2 show column headers with an autosized first column. Any other value gives a
  ''' header-less single column fixed to the tree width, which suits plain log lines. The mode is
  ''' kept in tvProgress.Tag for the double-click and Delete handlers. ShowProgressBar runs at the
  ''' end whether the pane is shown or hidden.
  ''' </summary>
  Private Sub ShowFeedbackWindow(ByVal WindowUse As Byte, ByVal ShowWindow As Boolean, ByVal ShowProgBar As Boolean, ByVal ClearWindow As Boolean)
    'Show or hide the progress window

    If ShowWindow = True Then
      Select Case WindowUse
        Case 1
          'Show All
          barProgress.Text = langStr(1334)
          DockContainerItemProgress.Text = langStr(1334)
          tvProgress.ColumnsVisible = True
          tvProgress.Columns(0).Width.AutoSize = True
          tvProgress.Columns(0).Width.AutoSizeMinHeader = True
        Case 2
          'Show Errors
          barProgress.Text = langStr(1335)
          DockContainerItemProgress.Text = langStr(1335)
          tvProgress.ColumnsVisible = True
          tvProgress.Columns(0).Width.AutoSize = True
          tvProgress.Columns(0).Width.AutoSizeMinHeader = True
        Case Else
          'Show Feedback
          barProgress.Text = langStr(1133)
          DockContainerItemProgress.Text = langStr(1133)
          tvProgress.ColumnsVisible = False
          tvProgress.Columns(0).Width.AutoSize = False
          tvProgress.Columns(0).Width.AutoSizeMinHeader = False
          tvProgress.Columns(0).Width.Absolute = tvProgress.Width
      End Select
      tvProgress.Tag = WindowUse

      ' The three dock parts are switched together, and only when barProgress visibility actually
      ' changes.
      If barProgress.Visible = False Then
        barProgress.Visible = True
        ProgressDockContainer.Visible = True
        DockContainerItemProgress.Visible = True
      End If

      ' Nodes are cleared only on request, but lblFeedback is blanked every time the pane is
      ' shown.
      If ClearWindow Then tvProgress.Nodes.Clear()
      lblFeedback.Text = ""

    Else
      ' Hiding ignores ClearWindow, so existing nodes stay in the tree.
      If barProgress.Visible Then
        DockContainerItemProgress.Visible = False
        ProgressDockContainer.Visible = False
        barProgress.Visible = False
      End If
    End If
    ShowProgressBar(ShowProgBar)

  End Sub

  ''' <summary>
  ''' Appends one line to tvProgress, and only while the form is visible. ShowProgressMessages 0
  ''' shows every line, 1 shows only icons 7 and 8, and any other value shows nothing.
  ''' </summary>
  Private Sub ShowFeedback(ByVal MessageIn As String, ByVal ImageNo As Integer)
    'Show some feedback in the taskpane window
        If Me.Visible = True Then
            If clsOptions.Instance.ShowProgressMessages = 0 Or _
               (clsOptions.Instance.ShowProgressMessages = 1 And ImageNo = 7) Or _
               (clsOptions.Instance.ShowProgressMessages = 1 And ImageNo = 8) Then
        ' The column may have been autosized by a headed mode, so it is forced back to the tree
        ' width for plain log lines.
        If tvProgress.Columns(0).Width.Absolute <> tvProgress.Width Then
          tvProgress.Columns(0).Width.AutoSize = False
          tvProgress.Columns(0).Width.AutoSizeMinHeader = False
          tvProgress.Columns(0).Width.Absolute = tvProgress.Width
        End If
        'If no image has been specified, add a node with no image
        MessageIn = " " & MessageIn
        Dim NewItem As Node
        ' A negative ImageNo adds a line without an image and with Tag "0". Otherwise the Tag is
        ' the image number as text, and WarnImportErrors looks for "7" in that Tag.
        If ImageNo < 0 Then
          NewItem = New Node(MessageIn)
          NewItem.Tag = "0"
        Else
          'If an image has been specified, add it.
          NewItem = New Node(MessageIn)
          NewItem.Image = ilListView.Images(ImageNo)
          NewItem.Tag = ImageNo.ToString
        End If
        tvProgress.Nodes.Add(NewItem)
        NewItem.EnsureVisible()
        'Force the tvProgress to update
        Application.DoEvents()
        NewItem = Nothing
      End If
    End If

  End Sub

  ''' <summary>
  ''' Rebuilds tvProgress from messages, grouped by the directory of each Filename. The first
  ''' message seen in a directory creates the parent node and supplies all its cells. Later messages
  ''' from that directory are only appended to the ArrayList in that node's Tag. The tree is cleared
  ''' even when messages is Nothing.
  ''' </summary>
  Private Sub ShowMailItems(ByVal messages As clsDatabase.Message())
    ' Display eda<-->ecad messages in a treeview 
    Dim parentNode As Node
    Dim newCell As Cell
    Dim childNode As Node
    Dim hash As Hashtable
    Dim cellItems As String()
    Dim msgs As ArrayList = New ArrayList
    tvProgress.Nodes.Clear()
    If Not messages Is Nothing Then
      hash = New Hashtable(messages.Length)

      For Each m As clsDatabase.Message In messages
        If Not hash.ContainsKey(IO.Path.GetDirectoryName(m.Filename)) Then
          msgs = New ArrayList
          msgs.Add(m)
          parentNode = New Node(m.MessageType)
          newCell = New Cell
          Select Case m.MessageType
            Case "Response"
              parentNode.ImageIndex = 26
            Case "Change"
              parentNode.ImageIndex = 27
            Case Else
              parentNode.ImageIndex = 32 'Exclam
          End Select
          ' relativeFolder is the folder with the shared folder path removed. It is compared with the current
          ' board name below.
          Dim relativeFolder As String = IO.Path.GetDirectoryName(m.Filename).Replace(clsOptions.Instance.EDMDSharedFolder, "")
          ' For example, if the shared folder ends in a separator and the message directory is
          ' that folder plus "Board1", the cell shows "Board1", which can then match
          ' objRevisions.BoardName.
          newCell = New Cell(relativeFolder)

          parentNode.Cells.Add(newCell)
          If m.Description <> "" Then
            ' A description such as "a;b" gives two child nodes, [1] with "a" and [2] with "b". A
            ' description without ";" adds no children and appears only in the parent's
            ' description cell.
            cellItems = m.Description.Split(";")
            If cellItems.Length > 1 Then
              For n = 0 To (cellItems.Length - 1)
                childNode = New Node("[" & (n + 1).ToString & "]")
                newCell = New Cell(IO.Path.GetDirectoryName(m.Filename).Replace(clsOptions.Instance.EDMDSharedFolder, ""))
                childNode.Cells.Add(newCell)
                newCell = New Cell(cellItems(n))
                childNode.Cells.Add(newCell)
                parentNode.Nodes.Add(childNode)
              Next
            End If
          End If
          newCell = New Cell(m.Description)
          parentNode.Cells.Add(newCell)
          ' The "[EDMD]:\" placeholder is turned back into the full path by OpenSelectedItem.
          newCell = New Cell(m.Filename.Replace(clsOptions.Instance.EDMDSharedFolder, "[EDMD]:\"))
          parentNode.Cells.Add(newCell)
          Dim dt As New DateTime
                    ' Timestamp is taken as ticks (100-nanosecond units) added to the default
                    ' DateTime.
                    dt = dt.AddTicks(m.Timestamp)
          newCell = New Cell(dt.ToString())
          parentNode.Cells.Add(newCell)
          parentNode.Tag = msgs

          ' Read messages are drawn gray. Nodes for the current board are highlighted pink if read
          ' and red if unread, but only when all folders are listed.
          If m.IsRead = 1 Then
            parentNode.Style = New ElementStyle
            parentNode.Style.TextColor = Color.Gray
            If Not objRevisions Is Nothing AndAlso (relativeFolder = objRevisions.BoardName And Not clsOptions.Instance.EDMDShowCurrentFilesOnly) Then
              parentNode.Style.BackColor = Color.LightPink
            End If
          Else
            If Not objRevisions Is Nothing AndAlso (relativeFolder = objRevisions.BoardName And Not clsOptions.Instance.EDMDShowCurrentFilesOnly) Then
              parentNode.Style = New ElementStyle
              parentNode.Style.BackColor = Color.Red
            End If
          End If
          ' In current-files-only mode, nodes for other folders are never added to the tree. They
          ' still go into hash, so later messages from those folders are grouped and dropped as
          ' well.
          If clsOptions.Instance.EDMDShowCurrentFilesOnly Then
            If Not objRevisions Is Nothing AndAlso relativeFolder = objRevisions.BoardName Then
              tvProgress.Nodes.Add(parentNode)
            End If
          Else
            tvProgress.Nodes.Add(parentNode)
          End If
          hash.Add(IO.Path.GetDirectoryName(m.Filename), parentNode)
        Else
          parentNode = CType(hash.Item(IO.Path.GetDirectoryName(m.Filename)), Node)
          msgs = CType(parentNode.Tag, ArrayList)
          msgs.Add(m)
        End If
      Next
    End If
    Application.DoEvents()
    tvProgress.Columns(4).Sort(True) 'sort date descending
    parentNode = Nothing
  End Sub

  ''' <summary>
  ''' Offers to reload a changed EDMD file. Names containing "MCAD_" in any letter case are ignored.
  ''' The user is asked only when an open child window matches the file's folder, and the file is
  ''' reopened on Yes.
  ''' </summary>
  Private Sub EDMDReloadFile(ByVal EDMDFile As EDMDMain)
    If Not EDMDFile.fileName.ToUpper.Contains("MCAD_") Then
      If Not GetChildWindowFromFolderName(EDMDFile.fileName, True) Is Nothing Then
        SetForegroundWindow(Me.Handle)
        If MessageBoxEx.Show(langStr(1358, EDMDFile.boardInfo.boardName), clsOptions.Instance.ShortAppName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
          OpenECADFile(EDMDFile.fileName)
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' The event may arrive off the UI thread, so the sender is marshalled through Invoke to
  ''' EDMDReloadFile. On the UI thread a Nothing sender is ignored.
  ''' </summary>
  Private Sub EDMDMessageCreated(ByVal sender As Object, ByVal msg As clsDatabase.Message)
    ' RENEW
    ' Occurs when sync message is created
    Dim args(0) As Object

    If Me.InvokeRequired Then
      args(0) = sender
      Invoke(New ProcessMessageDelegate(AddressOf EDMDReloadFile), args)
    Else
      If Not sender Is Nothing Then
        EDMDReloadFile(CType(sender, EDMDMain))
      End If
    End If

  End Sub

  ''' <summary>
  ''' Shows frmProcessErrors at most once, on the first top-level node tagged "7" by ShowFeedback.
  ''' With ShowWindow set, the pane is then switched to feedback mode without clearing its nodes.
  ''' </summary>
  Private Sub WarnImportErrors(ByVal ShowWindow As Boolean)
    For Each n As Node In tvProgress.Nodes
      If n.Tag = "7" Then 'catch first error
        Dim errofrm As frmProcessErrors = New frmProcessErrors
        errofrm.ShowDialog()
        If ShowWindow = False Then Exit For
        ShowFeedbackWindow(0, True, False, False) 'give feedback via circuitworks
        Exit For ' just warn once
      End If
    Next
  End Sub

  ''' <summary>
  ''' Collects every message held in the ArrayList Tags of the selected parent nodes. Child nodes
  ''' from split descriptions have no ArrayList Tag and add nothing. The result is Nothing when
  ''' nothing is found, and it grows by one element per message.
  ''' </summary>
  Private Function GetSelectedMsgsFromMailbox() As clsDatabase.Message()
    'Loop through all the treenodes in the log and see what actions the user has taken
    Dim messages As clsDatabase.Message() = Nothing
    Dim intMsgCount As Integer
    If tvProgress.SelectedNodes Is Nothing Then Exit Function

    For Each n As Node In tvProgress.SelectedNodes
      If TypeOf n.Tag Is ArrayList Then
        For Each m As clsDatabase.Message In n.Tag
          ReDim Preserve messages(intMsgCount)
          messages(intMsgCount) = m
          intMsgCount += 1
        Next
      End If
    Next
    Return messages
  End Function

  ''' <summary>
  ''' Maps the header click's X position to a column by adding up column widths, with a 3-pixel
  ''' allowance each. For example, with widths 100 and 200, X=150 fails the &lt; 103 test but passes
  ''' &lt; 306, so column 1 is sorted. Clicks to the right of the fifth column sort nothing.
  ''' </summary>
  Private Sub tvProgress_ColumnHeaderMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvProgress.ColumnHeaderMouseUp
    Dim intPos1, intPos2, intPos3, intPos4, intPos5, intPos6, intWidth As Integer

    intPos1 = e.X
    intWidth = 3

    intPos2 = tvProgress.Columns(0).Bounds.Width + intWidth
    intPos3 = tvProgress.Columns(1).Bounds.Width + intWidth
    intPos4 = tvProgress.Columns(2).Bounds.Width + intWidth
    intPos5 = tvProgress.Columns(3).Bounds.Width + intWidth
    intPos6 = tvProgress.Columns(4).Bounds.Width + intWidth

    If intPos1 < intPos2 Then
      tvProgress.Columns(0).Sort()
    ElseIf intPos1 < intPos2 + intPos3 Then
      tvProgress.Columns(1).Sort()
    ElseIf intPos1 < intPos2 + intPos3 + intPos4 Then
      tvProgress.Columns(2).Sort()
    ElseIf intPos1 < intPos2 + intPos3 + intPos4 + intPos5 Then
      tvProgress.Columns(3).Sort()
    ElseIf intPos1 < intPos2 + intPos3 + intPos4 + intPos5 + intPos6 Then
      tvProgress.Columns(4).Sort()
    End If
  End Sub

  Private Sub tvProgress_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvProgress.DoubleClick
        ' Tag holds the Byte stored by ShowFeedbackWindow. Under Option Strict Off it is compared
        ' late-bound, so only mode 1 opens items.
        If sender.Tag = 1 Then OpenSelectedItem() '1 ie eda???.mail
  End Sub

  ''' <summary>
  ''' Restores the full path from the filename cell and opens it. It then reloads the messages with
  ''' the same query as mailbox 1 in DeleteSelectedItem and refreshes the mail icons.
  ''' </summary>
  Private Sub OpenSelectedItem() Handles mnuOpenItem.Click
    If Not tvProgress.SelectedNode Is Nothing Then
      OpenECADFile(tvProgress.SelectedNode.Cells(3).Text.Replace("[EDMD]:\", clsOptions.Instance.EDMDSharedFolder))
      'refresh messages
      ShowMailItems(cwEDMDUDT.Messaging.GetMessages(clsOptions.Instance.EDMDSharedFolder, True, False, 0))
      'colorize
      SetEDMDMailIcons()
    End If

  End Sub

  Private Sub tvProgress_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvProgress.KeyUp
    If e.KeyCode = Keys.Delete Then DeleteSelectedItem(sender.Tag)
  End Sub

  ''' <summary>
  ''' Deletes the selected messages, then reloads the tree. Mailbox 1 and 2 use different
  ''' GetMessages arguments, and any other value deletes without refreshing the tree.
  ''' </summary>
  Private Sub DeleteSelectedItem(ByVal mailbox As Byte)
    ' Delete selected items from treeview
    Dim selectedMessages As clsDatabase.Message() = GetSelectedMsgsFromMailbox()
    cwEDMDUDT.Messaging.DeleteMessages(selectedMessages)

    Select Case mailbox
      Case 1 'eda
        ShowMailItems(cwEDMDUDT.Messaging.GetMessages(clsOptions.Instance.EDMDSharedFolder, True, False, 0))
      Case 2 'ecad
        ShowMailItems(cwEDMDUDT.Messaging.GetMessages(clsOptions.Instance.EDMDSharedFolder, True, True, 1))
    End Select

  End Sub

  ''' <summary>
  ''' Hiding also resets the value, the "0/0" count and the status text. Showing forces an immediate
  ''' repaint.
  ''' </summary>
  Private Sub ShowProgressBar(ByVal Show As Boolean)
    'Show or hide the progress bar
    If Not Show Then
      ProgressBarValue(0, 0)
      lblCount.Text = "0/0"
      lblStatus.Text = ""
    End If
    ProgressBar.Visible = Show
    lblCount.Visible = Show
    lblStatus.Visible = Show
        If Show = True Then
            Me.Refresh()
            Application.DoEvents()
        End If
    End Sub

  ''' <summary>
  ''' Maximum is set before Value, and NoIn is capped at OutOf so Value never exceeds Maximum. For
  ''' example, (12, 10) displays 10/10.
  ''' </summary>
  Private Sub ProgressBarValue(ByVal NoIn As Integer, ByVal OutOf As Integer)
    'Set the current value of the progress bar
    If Not IsAPICall Then
      ProgressBar.Maximum = OutOf
      If NoIn > OutOf Then NoIn = OutOf
      ProgressBar.Value = NoIn
      lblCount.Text = " " & NoIn & "/" & OutOf
    End If
  End Sub

  Private Sub ProgressBarMessage(ByVal TextIn As String)
    'Set the message in the progress status bar
    lblStatus.Text = TextIn
  End Sub

  ''' <summary>
  ''' Under IsAPICall the bar values are left as they were, but the status text is still cleared.
  ''' </summary>
  Private Sub ClearProgress()
    ProgressBarValue(0, 0)
    lblStatus.Text = ""
  End Sub

  ''' <summary>
  ''' Redraws the active child form when the progress bar changes its auto-hide state.
  ''' </summary>
  Private Sub barProgress_AutoHideChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    If objChildForm IsNot Nothing Then objChildForm.Refresh()
  End Sub

  Private Sub barProgress_AutoHideDisplay(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.AutoHideDisplayEventArgs)
    If objChildForm IsNot Nothing Then objChildForm.Refresh()
  End Sub

  ''' <summary>
  ''' A cancel request needs a loaded board, a non-Idle build stage, and Yes on a prompt that
  ''' defaults to No. The handler only sets BuildStage to Cancelling and stops nothing directly.
  ''' </summary>
  Private Sub barProgress_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles barProgress.Click
    'Cancel the current task
    If Not objRevisions.objECAD.Boards(0) Is Nothing AndAlso objRevisions.BuildStage <> clsECADRevisions.eBuildStage.Idle AndAlso ShowMessage(langStr(240), _
      MessageBoxButtons.YesNo, MessageBoxIcon.Question, Windows.Forms.MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
      objRevisions.BuildStage = clsECADRevisions.eBuildStage.Cancelling

    End If
  End Sub

  Private Sub barProgress_Closing(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.BarClosingEventArgs) Handles barProgress.Closing
    ' With no board loaded, the pane always closes.
    If objRevisions.objECAD.Boards(0) Is Nothing Then
      ClearProgress()
      ShowProgressBar(False)
    Else
      ' The pane cannot be closed while the model is being updated.
      If objRevisions.BuildStage = clsECADRevisions.eBuildStage.BuildCAD Then
        e.Cancel = True
      Else
        ClearProgress()
        ShowProgressBar(False)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Always clears and hides the progress bar first. Types 1 and 2 show MessageText, and any other
  ''' type leaves lblFeedback visible but blank.
  ''' </summary>
  Private Sub StatusMessage(ByVal MessageText As String, ByVal Type As Byte)
    'Show a status message dependant on the recipient

    ClearProgress()
    ShowProgressBar(False)

    Select Case Type
      Case 1
        lblFeedback.Text = MessageText
        lblFeedback.Visible = True
      Case 2
        lblFeedback.Text = MessageText
        lblFeedback.Visible = True
      Case Else
        lblFeedback.Text = ""
        lblFeedback.Visible = True
    End Select

  End Sub

  ''' <summary>
  ''' lvResults is cleared in both cases. Showing the compare pane hides the feedback pane and its
  ''' progress bar, but does not clear the tree's nodes.
  ''' </summary>
  Private Sub ShowCompareWindow(ByVal Show As Boolean)
    'Show or hide the compare progress bar
    lvResults.Items.Clear()
    If Show Then
      ShowFeedbackWindow(0, False, False, True)
      barCompare.Visible = True
      panelCompare.Visible = True
      DockContainerCompare.Visible = True
    Else
      DockContainerCompare.Visible = False
      panelCompare.Visible = False
      barCompare.Visible = False
    End If

  End Sub

  ''' <summary>
  ''' Same cancel flow as barProgress_Click, but without the board check and with prompt 1091.
  ''' </summary>
  Private Sub barCompare_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles barCompare.Click
    'Cancel the compare

    If objRevisions.BuildStage <> clsECADRevisions.eBuildStage.Idle AndAlso ShowMessage(langStr(1091), _
      MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
      objRevisions.BuildStage = clsECADRevisions.eBuildStage.Cancelling

    End If
  End Sub

  ''' <summary>
  ''' Closing is refused only while the CAD model is being built.
  ''' </summary>
  Private Sub barCompare_Closing(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.BarClosingEventArgs) Handles barCompare.Closing
    If objRevisions.BuildStage = clsECADRevisions.eBuildStage.BuildCAD Then
      e.Cancel = True
    Else
      ClearProgress()
      ShowProgressBar(False)
    End If
  End Sub

#End Region

#Region "Annotations"

  ''' <summary>
  ''' Adds text annotations to the current assembly. A positive alignment value triggers
  ''' ExportAssembly with blnSuccess, while zero or negative values skip it. Annotations are added
  ''' only if blnSuccess is still True. AnnotateTop picks the side, strMessage is discarded, and any
  ''' exception returns False.
  ''' </summary>
  Public Function AddAnnotations(ByVal PrimaryAnno As String, ByVal SecondaryAnno As String, ByVal Delimiter As Integer, ByVal AnnotateTop As Boolean) As Boolean
    ' RENEW
    ' Cloned from EDMDCad.AddAnnotations 
    Dim swOrient As Byte
    Dim blnSuccess As Boolean = True
    Dim strMessage As String = ""

    Try
      'Add some dimtext style annotations
      swOrient = objCADInterface.GetCurrentAssyAlignment()
      If swOrient <> 0 Then
        If swOrient > 0 Then
          'Set the assembly to orient to south view
          objCADInterface.ExportAssembly(blnSuccess, True)
        End If
      End If
      If blnSuccess Then
        If AnnotateTop Then
          blnSuccess = objCADInterface.AddAssyAnnotations(PrimaryAnno, SecondaryAnno, Delimiter, False, True, strMessage)
        Else
          blnSuccess = objCADInterface.AddAssyAnnotations(PrimaryAnno, SecondaryAnno, Delimiter, False, False, strMessage)
        End If
      End If
    Catch ex As Exception
      blnSuccess = False
    End Try
    Return blnSuccess
  End Function

  ''' <summary>
  ''' Returns whatever objCADInterface.DeleteAnnotations reports.
  ''' </summary>
  Public Function DeleteAnnotations() As Boolean
    ' RENEW
    ' Cloned from EDMDCad.DeleteAnnotations 
    Return objCADInterface.DeleteAnnotations()
  End Function

  ''' <summary>
  ''' Only sets objCADInterface.CancelledScan to True.
  ''' </summary>
  Public Sub CancelAnnotations()
    ' RENEW
    ' Cloned from EDMDCad.CancelAnnotations
    objCADInterface.CancelledScan = True
  End Sub

#End Region

End Class
