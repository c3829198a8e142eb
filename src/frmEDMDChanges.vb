' Presents the EDMD messages about to be sent to the ECAD system as a two-level check tree, lets
' the user untick single instance changes and type notes, and then writes those choices back into
' the message and revision objects. A constructor fills the tree through the matching AddRevs
' overload: one top-level node per message, tagged with an EDMDRevTag, and under it one child per
' board instance, tagged with an EDMDChangeTag. The check handlers keep each message's box in step
' with its children. On OK, GetInfoFromForm walks the tree through ProcessNode, hands each message
' its ticked changes and moves unticked instances into a separate revision held in NewUDTRev. Its
' result decides whether the dialog returns OK or Cancel, and whether mEDMDRevs was set decides if
' the classic or 3X path runs.
Imports System.Windows
Imports System.Reflection
Imports System.Resources
Imports System.ComponentModel.ComponentResourceManager
Imports DevComponents.AdvTree

Public Class frmEDMDChanges

    ''' <summary>
    ''' Stays Nothing unless ProcessUntickedInstances splits instances off; each such call replaces
    ''' it, so after OK it holds the copy made for the last message that had unticked instances.
    ''' </summary>
    Public NewUDTRev As cwUDTDEF.clsRevision = Nothing
    ''' <summary>
    ''' Always True here, so TranslateForm always loads the twelve images that AddRevs picks by
    ''' index; if it were False the image list would be left untouched.
    ''' </summary>
    Private UseNewIcons As Boolean = True
    ''' <summary>
    ''' Looks up the icons by name in the ResImages resources of the running assembly.
    ''' </summary>
    Dim rm As New ResourceManager("CircuitWorks.ResImages", System.Reflection.Assembly.GetExecutingAssembly())
    ''' <summary>
    ''' Only one of mEDMDRevs and mEDMD3XRevs is set, by the constructor used. GetInfoFromForm tests
    ''' whether mEDMDRevs is Nothing to pick the classic or 3X path, so the parameterless
    ''' constructor falls to the 3X path with an empty tree.
    ''' </summary>
    Public mEDMDRevs() As EDMD.EDMDMain
    Public mEDMD3XRevs() As EDMD3X.EDMDMain
    ''' <summary>
    ''' Paired with the message array by index: udtRevs(i) is the revision for message i.
    ''' </summary>
    Public mUDTRevs() As cwUDTDEF.clsRevision
    ''' <summary>
    ''' Check state a cell had just before the user clicked it; BeforeCheck records it and
    ''' AfterCheck reads it to turn the three-state box into a plain toggle.
    ''' </summary>
    Private mPreviousCheckedState As CheckState

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Set first so the strings fetched by TranslateForm come from the language chosen in the
        ' options.
        cwLanguage.clsLanguage.CurrentLanguage = cwOPTDEF.clsOptions.Instance.CurrentLanguage
        ' TranslateForm also fills ImageList1, which both AddRevs overloads index into, so it has
        ' to run before them.
        TranslateForm()

    End Sub

    Public Sub New(revs() As EDMD.EDMDMain, udtRevs() As cwUDTDEF.clsRevision)
        ' Chaining to the parameterless constructor builds the controls, translates them and loads
        ' the icons before AddRevs adds nodes.
        Me.New()
        mEDMDRevs = revs
        mUDTRevs = udtRevs
        AddRevs(revs, udtRevs)

    End Sub

    Public Sub New(revs3X() As EDMD3X.EDMDMain, udtRevs() As cwUDTDEF.clsRevision)
        Me.New()
        mEDMD3XRevs = revs3X
        mUDTRevs = udtRevs
        AddRevs(revs3X, udtRevs)

    End Sub

    ''' <summary>
    ''' Replaces the designer captions with translated strings and, when UseNewIcons is set,
    ''' rebuilds the image list with 20x20 24-bit icons.
    ''' </summary>
    Private Sub TranslateForm()
        Me.Text = cwLanguage.clsLanguage.langStr(1345)
        Me.lblCaption.Text = cwLanguage.clsLanguage.langStr(1362) '"Changes and responses were found and will be sent to the ECAD system. Please review below and add any notes to the ECAD user before synchronisation."
        Me.gbChanges.Text = cwLanguage.clsLanguage.langStr(1365)  '"Responses and changes to be sent on this ECAD synchronisation."
        Me.btnCancel.Text = cwLanguage.clsLanguage.langStr(719) '"Cancel"
        Me.btnOK.Text = cwLanguage.clsLanguage.langStr(724)  '"OK"
        Me.tvChanges.Columns(0).Text = cwLanguage.clsLanguage.langStr(1363) '"Messages"
        Me.tvChanges.Columns(1).Text = cwLanguage.clsLanguage.langStr(1364)  '"Notes"
        Me.tvChanges.Columns(2).Text = cwLanguage.clsLanguage.langStr(1361)

        If UseNewIcons Then
            ImageList1.ColorDepth = Windows.Forms.ColorDepth.Depth24Bit
            ImageList1.ImageSize = New System.Drawing.Size(20, 20)
            ImageList1.Images.Clear()
            ' AddRevs uses each image's position in the list: 0 for a change or other message, 1
            ' for a response, 7 for a changed instance, 8 for an added one, 9 for a removed one,
            ' 10 for rejected and 11 for accepted. The string keys mirror those positions, so the
            ' order of these adds must not change.
            ImageList1.Images.Add("0", CType(rm.GetObject("Inbox2_new_20"), Image))
            ImageList1.Images.Add("1", CType(rm.GetObject("I_CWMailAccepted_20"), Image))
            ImageList1.Images.Add("2", CType(rm.GetObject("I_CWMailRejected_20"), Image))
            ImageList1.Images.Add("3", CType(rm.GetObject("CircuitWorks_16x16"), Image))
            ImageList1.Images.Add("4", CType(rm.GetObject("I_CWKeepout_20"), Image))
            ImageList1.Images.Add("5", CType(rm.GetObject("I_CWPlatedHole_20"), Image))
            ImageList1.Images.Add("6", CType(rm.GetObject("I_CWNonPlatedHole_20"), Image))
            ImageList1.Images.Add("7", CType(rm.GetObject("I_CWMovedLarge_20"), Image))
            ImageList1.Images.Add("8", CType(rm.GetObject("I_CWAdd_20"), Image))
            ImageList1.Images.Add("9", CType(rm.GetObject("I_CWRemovedLarge_20"), Image))
            ImageList1.Images.Add("10", CType(rm.GetObject("I_CWRejectLarge_20"), Image))
            ImageList1.Images.Add("11", CType(rm.GetObject("Accept_large_20"), Image))
        End If


    End Sub

    ''' <summary>
    ''' Builds one top-level node per classic EDMD message, and under it one child per instance on
    ''' the first board of the paired revision. It then picks the caption from the counts of changes
    ''' and responses. udtRevs must have at least as many entries as revs, since it is read at the
    ''' same index. When revs is Nothing, nothing is added and the caption from TranslateForm is
    ''' kept.
    ''' </summary>
    Private Sub AddRevs(revs() As EDMD.EDMDMain, udtRevs() As cwUDTDEF.clsRevision)
        Dim msg As Cell

        Dim nChanges As Integer = 0
        Dim nResponses As Integer = 0
        If (IsNothing(revs) = False) Then
            For i = 0 To revs.Count - 1
                Dim rev As EDMD.EDMDMain = revs(i)
                Dim udtRev As cwUDTDEF.clsRevision = udtRevs(i)
                Dim tnMessage As New DevComponents.AdvTree.Node(rev.MessageType)
                ' These counts feed the caption below. A message type that is neither Response nor
                ' Change, such as New, gets the change icon but is counted in neither total.
                Select Case rev.MessageType

                    Case "Response"
                        tnMessage.Image = Me.ImageList1.Images(1)
                        nResponses = nResponses + 1
                    Case "Change"
                        tnMessage.Image = Me.ImageList1.Images(0)
                        nChanges = nChanges + 1
                    Case Else
                        tnMessage.Image = Me.ImageList1.Images(0)
                End Select

                tnMessage.Cells(0).Editable = False
                ' Column 1 holds the editable note, seeded with a bracketed placeholder.
                ' ProcessNode compares against this exact text to tell an untouched note from a
                ' typed one, so both places must build it the same way.
                msg = New Cell("<" & cwLanguage.clsLanguage.langStr(1366) & ">")
                msg.Editable = True
                msg.Selectable = True

                tnMessage.Cells.Add(msg)
                Dim filename As String = ""
                ' Column 2 shows only the file name, without its folder, and prefers idzFileName.
                ' Otherwise fileName is used, mapped through GetFilenameFromOptions when
                ' AppendEDMDFiles is on.
                If rev.idzFileName <> "" Then
                    filename = System.IO.Path.GetFileName(rev.idzFileName)
                Else
                    filename = System.IO.Path.GetFileName(rev.fileName)
                    'now, possibly, we have an EDMD filename with PDTYPE in square brackets.
                    If EDMD.EDMDMain.AppendEDMDFiles Then
                        filename = System.IO.Path.GetFileName(EDMD.EDMDMain.GetFilenameFromOptions(rev.fileName))
                    End If
                End If
                msg = New Cell(filename)
                msg.Editable = False
                tnMessage.Cells.Add(msg)
                'set tick box(and edmd file for filename)
                tnMessage.Cells(0).CheckBoxVisible = True
                ' Only the message node is three-state, so it can show Indeterminate when some of
                ' its children are unticked; AfterCheck keeps the user from choosing that state
                ' directly.
                tnMessage.Cells(0).CheckBoxThreeState = True
                tnMessage.Cells(0).Checked = True

                ' The tag carries the message and its revision to GetInfoFromForm. Its type is
                ' also how ProcessNode tells message nodes, which it skips, from instance nodes.
                tnMessage.Tag = New EDMDRevTag(rev, udtRev)

                'add changes
                If IsNothing(rev.changes) = False Then
                    'now, get the RefDes/PartNumber on which the change was recorded...
                    Dim insts() As cwUDTDEF.clsInstance
                    Dim desc As String = ""
                    ' Every instance on board 0 gets a child node, matched to the message's
                    ' changes by instance ID; instances on other boards are not listed.
                    insts = udtRev.objECAD.Boards(0).GetAllInstances()
                    If IsNothing(insts) = False Then
                        For Each inst In insts
                            ' The label falls back from RefDes to PartNumber to ID, taking the
                            ' first one that is not empty. For example, an instance with no RefDes
                            ' but a part number is shown by its part number.
                            If inst.RefDes <> "" Then
                                desc = inst.RefDes
                            Else
                                If inst.PartNumber <> "" Then
                                    desc = inst.PartNumber
                                Else
                                    desc = inst.ID
                                End If
                            End If

                            Dim tnChangeChild As New Node(desc)
                            ' The Response flag decides whether a note typed on this node later
                            ' lands in the instance's EDMDResponseNote or its EDMDChangeNote.
                            tnChangeChild.Tag = New EDMDChangeTag(rev.changes.FindAbstractChangeByIdentifier(inst.ID), inst, rev.MessageType = "Response")
                            tnChangeChild.Cells(0).Editable = False
                            tnChangeChild.Cells(0).CheckBoxVisible = True
                            tnChangeChild.Cells(0).Checked = True
                            msg = New Cell("<" & cwLanguage.clsLanguage.langStr(1366) & ">")
                            msg.Editable = True
                            msg.Selectable = True
                            ' Change messages show what happened to the instance. Any other type,
                            ' responses included, shows its accepted or rejected status. A value
                            ' matching no case leaves the node without an icon.
                            If rev.MessageType = "Change" Then
                                Select Case inst.Changed
                                    Case cwUDTDEF.clsInstance.InstanceChanged.Changed
                                        tnChangeChild.Image = Me.ImageList1.Images(7)
                                    Case cwUDTDEF.clsInstance.InstanceChanged.Removed
                                        tnChangeChild.Image = Me.ImageList1.Images(9)
                                    Case cwUDTDEF.clsInstance.InstanceChanged.Added
                                        tnChangeChild.Image = Me.ImageList1.Images(8)
                                End Select

                            Else
                                Select Case inst.Status
                                    Case cwUDTDEF.clsInstance.RevisionStatus.Accepted
                                        tnChangeChild.Image = Me.ImageList1.Images(11)
                                    Case cwUDTDEF.clsInstance.RevisionStatus.Rejected
                                        tnChangeChild.Image = Me.ImageList1.Images(10)
                                End Select
                            End If
                            tnChangeChild.Cells.Add(msg)
                            tnMessage.Nodes.Add(tnChangeChild)

                        Next
                    End If

                End If
                tvChanges.Nodes.Add(tnMessage)

            Next


            ' With no Change messages the caption is langStr(1374), even if responses exist. With
            ' changes but no responses it is langStr(1373), and with both it is langStr(1362).
            If nChanges = 0 Then
                Me.lblCaption.Text = cwLanguage.clsLanguage.langStr(1374)
            Else
                If nResponses = 0 Then
                    Me.lblCaption.Text = cwLanguage.clsLanguage.langStr(1373)
                Else
                    Me.lblCaption.Text = cwLanguage.clsLanguage.langStr(1362) '"Changes and responses were found and will be sent to the ECAD system. Please review below and add any notes to the ECAD user before synchronisation."
                End If

            End If

        End If
    End Sub
    ''' <summary>
    ''' Builds the same tree layout as the classic overload, but for EDMD 3X messages. ProcessNode
    ''' and the check handlers rely on that layout, so any layout change must be made in both
    ''' overloads.
    ''' </summary>
    Private Sub AddRevs(revs3X() As EDMD3X.EDMDMain, udtRevs() As cwUDTDEF.clsRevision)
        Dim msg As Cell

        Dim nChanges As Integer = 0
        Dim nResponses As Integer = 0
        If (IsNothing(revs3X) = False) Then
            For i = 0 To revs3X.Count - 1
                Dim rev As EDMD3X.EDMDMain = revs3X(i)
                Dim udtRev As cwUDTDEF.clsRevision = udtRevs(i)
                Dim tnMessage As New DevComponents.AdvTree.Node(rev.MessageType)
                Select Case rev.MessageType

                    Case "Response"
                        tnMessage.Image = Me.ImageList1.Images(1)
                        nResponses = nResponses + 1
                    Case "Change"
                        tnMessage.Image = Me.ImageList1.Images(0)
                        nChanges = nChanges + 1
                    Case Else
                        tnMessage.Image = Me.ImageList1.Images(0)
                End Select

                tnMessage.Cells(0).Editable = False
                msg = New Cell("<" & cwLanguage.clsLanguage.langStr(1366) & ">")
                msg.Editable = True
                msg.Selectable = True

                tnMessage.Cells.Add(msg)
                Dim filename As String = ""
                If rev.idzFileName <> "" Then
                    filename = System.IO.Path.GetFileName(rev.idzFileName)
                Else
                    filename = System.IO.Path.GetFileName(rev.fileName)
                    'now, possibly, we have an EDMD filename with PDTYPE in square brackets.
                    If EDMD.EDMDMain.AppendEDMDFiles Then
                        filename = System.IO.Path.GetFileName(EDMD.EDMDMain.GetFilenameFromOptions(rev.fileName))
                    End If
                End If
                msg = New Cell(filename)
                msg.Editable = False
                tnMessage.Cells.Add(msg)
                'set tick box(and edmd file for filename)
                tnMessage.Cells(0).CheckBoxVisible = True
                tnMessage.Cells(0).CheckBoxThreeState = True
                tnMessage.Cells(0).Checked = True

                ' This resolves to the 3X constructor, so EDMD3XRev is filled and EDMDRev stays
                ' Nothing.
                tnMessage.Tag = New EDMDRevTag(rev, udtRev)

                'add changes
                If IsNothing(rev.changes) = False Then
                    'now, get the RefDes/PartNumber on which the change was recorded...
                    Dim insts() As cwUDTDEF.clsInstance
                    Dim desc As String = ""
                    insts = udtRev.objECAD.Boards(0).GetAllInstances()
                    If IsNothing(insts) = False Then
                        For Each inst In insts
                            If inst.RefDes <> "" Then
                                desc = inst.RefDes
                            Else
                                If inst.PartNumber <> "" Then
                                    desc = inst.PartNumber
                                Else
                                    desc = inst.ID
                                End If
                            End If

                            Dim tnChangeChild As New Node(desc)
                            tnChangeChild.Tag = New EDMDChangeTag(rev.changes.FindAbstractChangeByIdentifier(inst.ID), inst, rev.MessageType = "Response")
                            tnChangeChild.Cells(0).Editable = False
                            tnChangeChild.Cells(0).CheckBoxVisible = True
                            tnChangeChild.Cells(0).Checked = True
                            msg = New Cell("<" & cwLanguage.clsLanguage.langStr(1366) & ">")
                            msg.Editable = True
                            msg.Selectable = True
                            If rev.MessageType = "Change" Then
                                Select Case inst.Changed
                                    Case cwUDTDEF.clsInstance.InstanceChanged.Changed
                                        tnChangeChild.Image = Me.ImageList1.Images(7)
                                    Case cwUDTDEF.clsInstance.InstanceChanged.Removed
                                        tnChangeChild.Image = Me.ImageList1.Images(9)
                                    Case cwUDTDEF.clsInstance.InstanceChanged.Added
                                        tnChangeChild.Image = Me.ImageList1.Images(8)
                                End Select

                            Else
                                Select Case inst.Status
                                    Case cwUDTDEF.clsInstance.RevisionStatus.Accepted
                                        tnChangeChild.Image = Me.ImageList1.Images(11)
                                    Case cwUDTDEF.clsInstance.RevisionStatus.Rejected
                                        tnChangeChild.Image = Me.ImageList1.Images(10)
                                End Select
                            End If
                            tnChangeChild.Cells.Add(msg)
                            tnMessage.Nodes.Add(tnChangeChild)

                        Next
                    End If

                End If
                tvChanges.Nodes.Add(tnMessage)

            Next


            If nChanges = 0 Then
                Me.lblCaption.Text = cwLanguage.clsLanguage.langStr(1374)
            Else
                If nResponses = 0 Then
                    Me.lblCaption.Text = cwLanguage.clsLanguage.langStr(1373)
                Else
                    Me.lblCaption.Text = cwLanguage.clsLanguage.langStr(1362) '"Changes and responses were found and will be sent to the ECAD system. Please review below and add any notes to the ECAD user before synchronisation."
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Collects the user's choices from the tree and writes them into the messages and revisions.
    ''' It returns True if at least one message had a ticked change or was of type New. Message
    ''' nodes are handled one at a time: ProcessNode gathers that node's ticked changes and unticked
    ''' instances, the unticked ones are split off when needed, and the message receives its ticked
    ''' changes through SetChanges.
    ''' </summary>
    Private Function GetInfoFromForm() As Boolean
        Dim evRev As EDMD.EDMDMain
        Dim ev3xRev As EDMD3X.EDMDMain
        Dim changes() As EDMD.EDMDAbstractChange
        Dim changes3X() As EDMD3X.EDMDAbstractChange
        Dim tickedInstances() As cwUDTDEF.clsInstance
        Dim untickedInstances() As cwUDTDEF.clsInstance
        Dim udtRev As cwUDTDEF.clsRevision
        ' Set once and never reset inside the loop. After the first message with ticked changes or
        ' of type New, every later message also has its unticked instances split off.
        Dim mNew As Boolean = False
        changes = Nothing
        changes3X = Nothing
        tickedInstances = Nothing
        untickedInstances = Nothing
        udtRev = Nothing
        If IsNothing(tvChanges.Nodes) = False Then
            For Each nod As DevComponents.AdvTree.Node In tvChanges.Nodes
                If IsNothing(mEDMDRevs) = False Then
                    ProcessNode(nod, changes, tickedInstances, untickedInstances)
                    evRev = DirectCast(nod.Tag, EDMDRevTag).EDMDRev
                Else
                    ProcessNode(nod, changes3X, tickedInstances, untickedInstances)
                    ev3xRev = DirectCast(nod.Tag, EDMDRevTag).EDMD3XRev
                End If
                udtRev = DirectCast(nod.Tag, EDMDRevTag).UDTRev
                If IsNothing(mEDMDRevs) = False Then
                    ' A message with nothing ticked and a type other than New leaves mNew as it
                    ' was; if no message qualifies, pressing OK closes the dialog with Cancel.
                    If (IsNothing(changes) = False Or evRev.MessageType = "New") Then
                        mNew = True
                    End If
                Else
                    If (IsNothing(changes3X) = False Or ev3xRev.MessageType = "New") Then
                        mNew = True
                    End If
                End If
                If mNew Then
                    'we need to create a new revision object. This new revision object will have the removed data.
                    'and cause revision to be incremented upon commit within the ECADFile object. This is still necessary (even if revisionNum automatically incremented)
                    ProcessUntickedInstances(untickedInstances, udtRev)
                End If
                ' SetChanges receives Nothing when nothing under this node was ticked.
                If IsNothing(mEDMDRevs) = False Then
                    evRev.SetChanges(changes)
                Else
                    ev3xRev.SetChanges(changes3X)
                End If
                ' Cleared for each message node, so each revision's SetChanges receives only the
                ' changes ticked beneath that node, and only its own unticked instances move.
                changes = Nothing
                changes3X = Nothing
                tickedInstances = Nothing
                untickedInstances = Nothing
            Next
        End If
        Return mNew

    End Function
    ''' <summary>
    ''' Moves each unticked instance out of udtRev into a fresh copy that has no instances, no board
    ''' ID, status None and empty file paths, and stores that copy in NewUDTRev. When the array is
    ''' Nothing nothing happens, and NewUDTRev keeps its previous value.
    ''' </summary>
    Private Sub ProcessUntickedInstances(untickedInstances() As cwUDTDEF.clsInstance, udtRev As cwUDTDEF.clsRevision)
        If IsNothing(untickedInstances) = False Then
            NewUDTRev = udtRev.CopyOf(False) ' False so we don't copy the instances.
            NewUDTRev.objECAD.Boards(0).ID = ""
            For Each untickedInstance In untickedInstances
                NewUDTRev.objECAD.Boards(0).AddInstance(untickedInstance, True)
                ' The instance is added to the new board before it is removed from the old one;
                ' both calls receive the same object.
                udtRev.objECAD.Boards(0).RemoveInstanceFromBoard(untickedInstance)
            Next
            NewUDTRev.SetRevisionStatus(cwUDTDEF.clsRevision.RevisionStatus.None, True)
            NewUDTRev.ECADFilePath = ""
            NewUDTRev.ECADLibraryFilePath = ""
        End If
    End Sub
    ''' <summary>
    ''' Walks a node's children depth-first. For each instance node it first applies the notes, then
    ''' appends the node either to changes and tickedInstances or to untickedInstances. The ByRef
    ''' arrays grow by one per node through ReDim Preserve: the first ticked node finds changes
    ''' Nothing, writes index 0 and leaves a length of 1, and the next writes index 1.
    ''' tickedInstances is sized from the length of changes, so the two arrays stay aligned index
    ''' for index.
    ''' </summary>
    Private Sub ProcessNode(nod As Node, ByRef changes() As EDMD.EDMDAbstractChange, ByRef tickedInstances() As cwUDTDEF.clsInstance, ByRef untickedInstances() As cwUDTDEF.clsInstance)
        Dim chng As EDMDChangeTag
        Dim idx As Integer = 0
        Dim idxNot As Integer = 0
        If IsNothing(nod.Nodes) = False Then
            For Each unkNode As Node In nod.Nodes
                'we need to find whether this node has descriptions and if so, apply descriptions.
                ProcessNode(unkNode, changes, tickedInstances, untickedInstances)
            Next
            If IsNothing(nod.Tag) = False Then
                If nod.Tag.GetType() Is GetType(EDMDChangeTag) Then
                    chng = DirectCast(nod.Tag, EDMDChangeTag)
                    If IsNothing(chng) = False Then
                        ' A note still equal to the placeholder is not written. If the change
                        ' still has no description after that, the message node's note is used
                        ' instead, so a note typed once on the message reaches each instance under
                        ' it whose change has none.
                        If nod.Cells(1).Text <> "<" & cwLanguage.clsLanguage.langStr(1366) & ">" Then
                            chng.SetDescription(nod.Cells(1).Text)
                        End If
                        'If we're at the TOP level for a particular instance, but there were no set of
                        'changes/notes, then we need to set the note anyway (in case of MOVE for instance, we need
                        'to import a CMF pair note message).
                        If chng.Description = "" And (nod.Parent.Cells(1).Text <> "<" & cwLanguage.clsLanguage.langStr(1366) & ">") Then
                            chng.SetDescription(nod.Parent.Cells(1).Text)

                        End If
                    End If
                    ' The node's check state alone decides which list it joins; an unticked node
                    ' still has its note applied above.
                    If nod.Cells(0).Checked Then
                        If IsNothing(changes) Then
                            idx = 0
                        Else
                            idx = changes.Length
                        End If
                        ReDim Preserve changes(idx)
                        changes(idx) = chng.EDMDChange
                        ReDim Preserve tickedInstances(idx)
                        tickedInstances(idx) = DirectCast(nod.Tag, EDMDChangeTag).UDTChangeInstance
                    Else
                        'we can't tick it, so, let's add the control note to the board, 
                        'and remove the instance from the board.
                        If IsNothing(untickedInstances) Then
                            idxNot = 0
                        Else
                            idxNot = untickedInstances.Length
                        End If
                        ReDim Preserve untickedInstances(idxNot)
                        untickedInstances(idxNot) = DirectCast(nod.Tag, EDMDChangeTag).UDTChangeInstance

                    End If
                End If

            End If
        End If
    End Sub
    ''' <summary>
    ''' 3X twin of the routine above. It differs only in storing EDMD3XChange, so it relies on the
    ''' tags having been built by the 3X AddRevs.
    ''' </summary>
    Private Sub ProcessNode(nod As Node, ByRef changes() As EDMD3X.EDMDAbstractChange, ByRef tickedInstances() As cwUDTDEF.clsInstance, ByRef untickedInstances() As cwUDTDEF.clsInstance)
        Dim chng As EDMDChangeTag
        Dim idx As Integer = 0
        Dim idxNot As Integer = 0
        If IsNothing(nod.Nodes) = False Then
            For Each unkNode As Node In nod.Nodes
                'we need to find whether this node has descriptions and if so, apply descriptions.
                ProcessNode(unkNode, changes, tickedInstances, untickedInstances)
            Next
            If IsNothing(nod.Tag) = False Then
                If nod.Tag.GetType() Is GetType(EDMDChangeTag) Then
                    chng = DirectCast(nod.Tag, EDMDChangeTag)
                    If IsNothing(chng) = False Then
                        If nod.Cells(1).Text <> "<" & cwLanguage.clsLanguage.langStr(1366) & ">" Then
                            chng.SetDescription(nod.Cells(1).Text)
                        End If
                        'If we're at the TOP level for a particular instance, but there were no set of
                        'changes/notes, then we need to set the note anyway (in case of MOVE for instance, we need
                        'to import a CMF pair note message).
                        If chng.Description = "" And (nod.Parent.Cells(1).Text <> "<" & cwLanguage.clsLanguage.langStr(1366) & ">") Then
                            chng.SetDescription(nod.Parent.Cells(1).Text)
                        End If
                    End If
                    If nod.Cells(0).Checked Then
                        If IsNothing(changes) Then
                            idx = 0
                        Else
                            idx = changes.Length
                        End If
                        ReDim Preserve changes(idx)
                        changes(idx) = chng.EDMD3XChange
                        ReDim Preserve tickedInstances(idx)
                        tickedInstances(idx) = DirectCast(nod.Tag, EDMDChangeTag).UDTChangeInstance
                    Else
                        'we can't tick it, so, let's add the control note to the board, 
                        'and remove the instance from the board.
                        If IsNothing(untickedInstances) Then
                            idxNot = 0
                        Else
                            idxNot = untickedInstances.Length
                        End If
                        ReDim Preserve untickedInstances(idxNot)
                        untickedInstances(idxNot) = DirectCast(nod.Tag, EDMDChangeTag).UDTChangeInstance

                    End If
                End If

            End If
        End If
    End Sub


    ''' <summary>
    ''' The dialog result follows GetInfoFromForm: OK only when some message ended up with ticked
    ''' changes or was of type New, and otherwise Cancel even though the user pressed OK. The notes
    ''' and SetChanges have been written back in both cases.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If GetInfoFromForm() Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
        Me.Close()

    End Sub

    ''' <summary>
    ''' Cancel skips GetInfoFromForm, so no notes, changes or unticked instances are written back.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' The title-bar help button and F1 both open help topic 462.
    ''' </summary>
    Private Sub frmEDMDChanges_HelpButtonClicked(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.HelpButtonClicked
        swCADFunc.clsSWFunc.Instance.ShowCWHelp(Me, 462)
    End Sub

    Private Sub frmEDMDChanges_HelpRequested(sender As Object, hlpevent As Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        swCADFunc.clsSWFunc.Instance.ShowCWHelp(Me, 462)
    End Sub

    ''' <summary>
    ''' Keeps the two tree levels consistent after a user click. Checks made by code are ignored;
    ''' only user actions run the logic below.
    ''' </summary>
    Private Sub tvChanges_AfterCheck(sender As Object, e As DevComponents.AdvTree.AdvTreeCellEventArgs) Handles tvChanges.AfterCheck
        Dim hasTicked As Boolean = False
        Dim hasNotTicked As Boolean = False
        If e.Action = DevComponents.AdvTree.eTreeAction.Code Then Exit Sub
        ' Clicking a three-state box can land on Indeterminate. This turns it into a plain toggle
        ' from the state saved in BeforeCheck: Checked goes to Unchecked, and Unchecked or
        ' Indeterminate go to Checked.
        If e.Cell.CheckState = System.Windows.Forms.CheckState.Indeterminate Then
            If mPreviousCheckedState = System.Windows.Forms.CheckState.Checked Then
                e.Cell.CheckState = System.Windows.Forms.CheckState.Unchecked
            Else
                e.Cell.CheckState = System.Windows.Forms.CheckState.Checked
            End If

        End If
        ' e.Cell.Parent is the node that owns the clicked cell. Its note cell is enabled unless
        ' the box is now Unchecked, since CheckState converts to False only for Unchecked.
        e.Cell.Parent.Cells(1).Enabled = e.Cell.CheckState

        ' Clicking a message node sets every child to the same state and enables or disables their
        ' notes to match.
        If e.Cell.Parent.HasChildNodes Then
            For Each nod As Node In e.Cell.Parent.Nodes
                nod.Cells(0).Checked = e.Cell.Checked
                nod.Cells(1).Enabled = e.Cell.Checked
            Next
        Else
            ' Clicking an instance node recomputes its message node from all siblings: a mix of
            ' ticked and unticked gives Indeterminate, all ticked gives Checked, and none ticked
            ' gives Unchecked. For example, unticking one of three instances leaves two ticked and
            ' one not, so the message shows Indeterminate.
            If Not e.Cell.Parent.Parent Is Nothing Then
                For Each changeNode As Node In e.Cell.Parent.Parent.Nodes
                    If changeNode.Cells(0).Checked Then
                        hasTicked = True
                    Else
                        hasNotTicked = True
                    End If
                Next
                If hasTicked = True And hasNotTicked = True Then
                    e.Cell.Parent.Parent.Cells(0).CheckState = System.Windows.Forms.CheckState.Indeterminate
                ElseIf hasTicked = True Then
                    e.Cell.Parent.Parent.Cells(0).CheckState = System.Windows.Forms.CheckState.Checked
                Else
                    e.Cell.Parent.Parent.Cells(0).CheckState = System.Windows.Forms.CheckState.Unchecked
                End If

            End If
        End If
    End Sub

    Private Sub tvChanges_BeforeCheck(sender As Object, e As DevComponents.AdvTree.AdvTreeCellBeforeCheckEventArgs) Handles tvChanges.BeforeCheck
        mPreviousCheckedState = e.Cell.CheckState
    End Sub
    ''' <summary>
    ''' Tag for a message node, pairing the message with its revision. Only the field for the
    ''' variant passed to the constructor is set; the other stays Nothing.
    ''' </summary>
    Public Class EDMDRevTag
        Public UDTRev As cwUDTDEF.clsRevision
        Public EDMDRev As EDMD.EDMDMain
        Public EDMD3XRev As EDMD3X.EDMDMain
        Public Sub New(EDMDRev As EDMD.EDMDMain, UDTRev As cwUDTDEF.clsRevision)
            Me.UDTRev = UDTRev
            Me.EDMDRev = EDMDRev
        End Sub
        Public Sub New(EDMD3XRev As EDMD3X.EDMDMain, UDTRev As cwUDTDEF.clsRevision)
            Me.UDTRev = UDTRev
            Me.EDMD3XRev = EDMD3XRev
        End Sub
    End Class
    ''' <summary>
    ''' Tag for an instance node. It pairs the matching change, classic or 3X depending on the
    ''' constructor used, with the instance, and remembers whether it came from a Response.
    ''' </summary>
    Public Class EDMDChangeTag
        Public EDMDChange As EDMD.EDMDAbstractChange
        Public EDMD3XChange As EDMD3X.EDMDAbstractChange
        Public UDTChangeInstance As cwUDTDEF.clsInstance
        Private mIsResponse As Boolean
        Public Sub New(EDMDChange As EDMD.EDMDAbstractChange, UDTChangeInstance As cwUDTDEF.clsInstance, isResponse As Boolean)
            Me.EDMDChange = EDMDChange
            Me.UDTChangeInstance = UDTChangeInstance
            Me.mIsResponse = isResponse
        End Sub
        Public Sub New(EDMD3XChange As EDMD3X.EDMDAbstractChange, UDTChangeInstance As cwUDTDEF.clsInstance, isResponse As Boolean)
            Me.EDMD3XChange = EDMD3XChange
            Me.UDTChangeInstance = UDTChangeInstance
            Me.mIsResponse = isResponse
        End Sub

        ''' <summary>
        ''' Writes the note to whichever change object is set, preferring the classic one. It also
        ''' writes the note to the instance, as its response note for responses and as its change
        ''' note otherwise. A change or instance that is Nothing is skipped.
        ''' </summary>
        Public Sub SetDescription(desc As String)
            If IsNothing(Me.EDMDChange) = False Then
                Me.EDMDChange.SetDescription(desc)
            Else
                If IsNothing(Me.EDMD3XChange) = False Then
                    Me.EDMD3XChange.SetDescription(desc)
                End If
            End If

            If IsNothing(Me.UDTChangeInstance) = False Then
                If mIsResponse Then
                    Me.UDTChangeInstance.EDMDResponseNote = desc
                Else
                    Me.UDTChangeInstance.EDMDChangeNote = desc
                End If

            End If
        End Sub
        ''' <summary>
        ''' Reads the description back from the same change object that SetDescription writes, and
        ''' gives an empty string when neither is set; ProcessNode treats that empty string as no
        ''' note yet.
        ''' </summary>
        Public ReadOnly Property Description As String
            Get
                If IsNothing(Me.EDMDChange) = False Then
                    Return Me.EDMDChange.Description
                Else
                    If IsNothing(Me.EDMD3XChange) = False Then
                        Return Me.EDMD3XChange.Description
                    Else
                        Return ""
                    End If
                End If
            End Get
        End Property
    End Class

End Class
