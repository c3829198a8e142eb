Imports cwUDTDEF
Imports cwLanguage.clsLanguage
Imports cwPropertiesCtl
Imports IC = cwUDTDEF.clsInstance.InstanceChanged
Imports RS = cwUDTDEF.clsRevision.RevisionStatus

Namespace cwUDTTree

    ''' <summary>The board tree of a board window (upper pane) or, with ShowData(..., True), its revision
    ''' tree (lower pane). A selection is written to the revision set's SelectedItems: revisionID 1 for
    ''' the current data, i + 2 for Revisions(i); node code; cptID = 1-based index in the item's list
    ''' (0 = the node itself); instID = 1-based instance (components); extrudeID = 0-based board
    ''' extrusion, Shape.Extrusions(extrudeID) as the board panel reads it (the board node: 0, its outline).</summary>
    Public Class ctlUDTTree
        Inherits UserControl

        ''' <summary>
        ''' Raised from BeforeSelect, before the selected node changes, and before a plain click
        ''' shrinks a multi-selection to one node; never while mQuiet is set, so rebuilding the tree
        ''' raises nothing.
        ''' </summary>
        Public Event NodeSelectionChanged()
        ''' <summary>
        ''' Raised only by Pick, after the revision set's SelectedItems has been rewritten from
        ''' mSelected; the argument is always True in this control.
        ''' </summary>
        Public Event NodeSelected(ByVal updatePreview As Boolean)
        ''' <summary>
        ''' Raised on a double-click in the revision tree on any node but a revision node, and after
        ''' a component's check box changes in the board tree (Cpt 0 when the whole branch was
        ''' toggled).
        ''' </summary>
        Public Event NodeChanged(ByVal Rev As Integer, ByVal Node As String, ByVal Cpt As Integer, ByVal Inst As Integer)
        ''' <summary>
        ''' Carries the code of the node whose check box changed, for every node that is not a
        ''' component: layers, other item branches and their items.
        ''' </summary>
        Public Event DataChange(ByVal Node As String)
        ''' <summary>
        ''' Raised after an accepted revision, and after a reject or undo only when the revision
        ''' held UndoData before the call.
        ''' </summary>
        Public Event DataMajorChange()
        Public Event ZoomExtents()
        Public Event ZoomSelected()
        ''' <summary>
        ''' Properties through ShowReport are raised by the context menu items built in New;
        ''' Associate, Disassociate, Animate and ShowReport read the current node only when their
        ''' item is clicked.
        ''' </summary>
        Public Event Properties()
        Public Event BuildinCAD()
        Public Event Associate(ByVal cpt As Integer)
        Public Event Disassociate(ByVal cpt As Integer)
        ''' <summary>
        ''' Raised after a valid rename, deferred through BeginInvoke when the handle exists, so the
        ''' label edit completes before the host rebuilds the branch.
        ''' </summary>
        Public Event UpdateRefDes()
        Public Event Animate(ByVal Rev As Integer, ByVal Node As String, ByVal Cpt As Integer, ByVal Inst As Integer)
        ''' <summary>
        ''' ChangeAccepted, ChangeRejected and ChangeUndone carry the revisionID (index + 2), not
        ''' the index into Revisions.
        ''' </summary>
        Public Event ChangeAccepted(ByVal Rev As Integer)
        Public Event ChangeRejected(ByVal Rev As Integer)
        Public Event ChangeUndone(ByVal Rev As Integer)
        Public Event ShowReport(ByVal rev As Integer)

        ''' <summary>What a node stands for (the fields of clsSelectedItem); Off = filtered out or hidden.</summary>
        Private Class NodeRef
            ''' <summary>
            ''' Cpt and Inst are 1-based, with 0 meaning the branch or item node itself; Extrude is
            ''' non-zero only on board extrusion nodes. Off mirrors the item's IsFilteredOut or the
            ''' layer's hidden state; SetOff updates it and Restyle greys the node from it.
            ''' </summary>
            Public Rev As Integer, Code As String, Cpt As Integer, Inst As Integer, Extrude As Integer, Off As Boolean
        End Class

        ' Item branches in the order shown; the layers (LY) follow them.
        Private Shared ReadOnly ItemCodes() As String = {"CO", "NH", "PH", "VA", "TR", "PD", "FA", "NN",
            "CK", "RK", "VK", "TK", "PK", "SK", "HK", "SM", "CI", "RI", "CG", "OO"}

        ' Branch caption and item name per node code; "#n" is text n of the language table.
        Private Shared ReadOnly Names As New Dictionary(Of String, String()) From {
            {"BO", {"#508", "#508"}}, {"CO", {"#581", "Component"}}, {"NH", {"#580", "#1571"}}, {"PH", {"#579", "#1571"}},
            {"VA", {"#1508", "Via"}}, {"TR", {"#592", "Trace"}}, {"PD", {"#593", "Pad"}}, {"FA", {"#594", "Filled area"}},
            {"NN", {"#1364", "Note"}}, {"LY", {"#1501", "Layer"}},
            {"CK", {"Placement keep-outs", "Keep-out"}}, {"RK", {"Route keep-outs", "Keep-out"}},
            {"VK", {"Via keep-outs", "Keep-out"}}, {"TK", {"Trace keep-outs", "Keep-out"}},
            {"PK", {"Test-point keep-outs", "Keep-out"}}, {"SK", {"Silkscreen keep-outs", "Keep-out"}},
            {"HK", {"Hole keep-outs", "Keep-out"}}, {"SM", {"Solder-mask keep-outs", "Keep-out"}},
            {"CI", {"Placement keep-ins", "Keep-in"}}, {"RI", {"Route keep-ins", "Keep-in"}},
            {"CG", {"Component groups", "Group"}}, {"OO", {"Other outlines", "Outline"}}}

        ''' <summary>
        ''' Indexed by CInt(SourceFormat), clamped in BuildBoardTree so a value out of range shows
        ''' the first or last name.
        ''' </summary>
        Private Shared ReadOnly FormatNames() As String = {"CWX", "IDF 2.0", "IDF 3.0", "IDF 4.0", "PADS", "EDMD 1.2", "EDMD 2.0", "EDMD 3.x"}
        ''' <summary>
        ''' Indexed by CInt(Status) of a revision; index 0 adds no word to the caption. The same
        ''' index picks the image key r0..r5.
        ''' </summary>
        Private Shared ReadOnly StatusWords() As String = {"", "accepted", "accepted, pending", "accepted, to rebuild", "current", "rejected"}
        ' Words for the bits of clsInstance.InstanceChanged, lowest bit first.
        Private Shared ReadOnly ChangeWords() As String = {"moved", "added", "removed", "flagged", "height changed", "part changed", "outline changed"}

        ''' <summary>
        ''' HideSelection False keeps the selected node highlighted while focus is elsewhere, so the
        ''' selection stays visible.
        ''' </summary>
        Private WithEvents tv As New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False}
        Private WithEvents menu As New ContextMenuStrip
        ''' <summary>
        ''' Filled in New with one keyed square per colour; the keys are what AddNode stores as
        ''' ImageKey.
        ''' </summary>
        Private ReadOnly images As New ImageList
        ''' <summary>
        ''' Kept as fields so UpdateMenu can show, hide and enable them and Decide can tell by
        ''' sender which decision was clicked.
        ''' </summary>
        Private mnuProps, mnuZoomAll, mnuZoomSel, mnuBuild, mnuAssoc, mnuDisassoc, mnuRefDes,
            mnuAccept, mnuReject, mnuUndo, mnuAnimate, mnuReport As ToolStripMenuItem

        ''' <summary>
        ''' Nothing until ShowData is first called; the public refresh methods return early while it
        ''' is Nothing.
        ''' </summary>
        Private mRevs As clsECADRevisions
        ''' <summary>
        ''' The revisionID whose data the board tree shows and SetOff and the rename write to: 1 for
        ''' the current data, i + 2 for Revisions(i).
        ''' </summary>
        Private mRev As Integer = 1
        ''' <summary>
        ''' mRevisionTree selects which tree is built and disables checking and editing; mInCW gates
        ''' the CAD items in UpdateMenu.
        ''' </summary>
        Private mRevisionTree, mInCW As Boolean
        ''' <summary>
        ''' Set by FillTreeViewHolesList and read by HoleText on every later rebuild.
        ''' </summary>
        Private mHoles As clsHolesList
        ''' <summary>
        ''' Selected nodes in selection order; the last one is also tv.SelectedNode, and Restyle
        ''' paints all of them highlighted once there are two or more.
        ''' </summary>
        Private ReadOnly mSelected As New List(Of TreeNode)
        ' True while the tree is filled or restored in code: no events then.
        Private mQuiet As Boolean

        Public Sub New()
            ' Image keys: b0..b3 build status, br branch, id file, ly layer, add/del/chg change state, r0..r5 revision status.
            Dim colours = {"b0", "SteelBlue", "b1", "Orange", "b2", "ForestGreen", "b3", "Goldenrod", "br", "Silver",
                "id", "DimGray", "ly", "Sienna", "add", "LimeGreen", "del", "Crimson", "chg", "DarkOrange",
                "r0", "LightGray", "r1", "ForestGreen", "r2", "Orange", "r3", "ForestGreen", "r4", "DarkGreen", "r5", "Crimson"}
            ' Walks the array in pairs: colours(k) is the image key and colours(k + 1) the colour
            ' name, e.g. k = 0 gives key "b0" in SteelBlue.
            For k = 0 To colours.Length - 1 Step 2
                Dim bmp As New Bitmap(16, 16)
                Using g = Graphics.FromImage(bmp), br As New SolidBrush(Color.FromName(colours(k + 1)))
                    g.FillRectangle(br, 3, 3, 10, 10)
                    g.DrawRectangle(Pens.Black, 3, 3, 10, 10)
                End Using
                images.Images.Add(colours(k), bmp)
            Next
            tv.ImageList = images
            tv.ContextMenuStrip = menu
            Controls.Add(tv)
            ' Each item raises its event through a lambda; the component items pass Current().Cpt,
            ' read only when clicked, and UpdateMenu shows them only while a node is current.
            mnuProps = AddItem(langStr(167), Sub() RaiseEvent Properties())
            mnuZoomAll = AddItem(langStr(1080), Sub() RaiseEvent ZoomExtents())
            mnuZoomSel = AddItem("Zoom to Selection", Sub() RaiseEvent ZoomSelected())
            mnuBuild = AddItem("Build in CAD", Sub() RaiseEvent BuildinCAD())
            mnuAssoc = AddItem("Associate Model...", Sub() RaiseEvent Associate(Current().Cpt))
            mnuDisassoc = AddItem("Remove Association", Sub() RaiseEvent Disassociate(Current().Cpt))
            ' Opens label editing on the current node; BeforeLabelEdit still cancels it for
            ' anything but a component instance.
            mnuRefDes = AddItem("Rename Reference Designator", Sub() tv.SelectedNode.BeginEdit())
            ' Accept, Reject and Undo share Decide, which tells them apart by comparing sender
            ' with these fields.
            mnuAccept = AddItem("Accept Change", AddressOf Decide)
            mnuReject = AddItem("Reject Change", AddressOf Decide)
            mnuUndo = AddItem("Undo Decision", AddressOf Decide)
            mnuAnimate = AddItem("Animate Change", Sub() RaiseEvent Animate(Current().Rev, Current().Code, Current().Cpt, Current().Inst))
            mnuReport = AddItem("Show Report", Sub() RaiseEvent ShowReport(Current().Rev))
        End Sub

        ''' <summary>
        ''' Items are appended to the menu in call order, so the order of calls in New is the menu
        ''' order.
        ''' </summary>
        Private Function AddItem(ByVal text As String, ByVal handler As EventHandler) As ToolStripMenuItem
            Dim m As New ToolStripMenuItem(text, Nothing, handler)
            menu.Items.Add(m)
            Return m
        End Function

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' tv is a child control and goes with the base Dispose; the menu and image list are
            ' not children, so they are disposed here.
            If disposing Then menu.Dispose() : images.Dispose()
            MyBase.Dispose(disposing)
        End Sub

        Protected Overrides Sub OnBackColorChanged(ByVal e As EventArgs)
            MyBase.OnBackColorChanged(e)
            ' Keeps the tree's background matching the control's whenever the host changes it.
            tv.BackColor = BackColor
        End Sub

#Region "Methods the board window calls"
        ''' <summary>Hosted in the main program: offers Build in CAD and (dis)associating models.</summary>
        Public Sub ShownInCW(ByVal Value As Boolean)
            ' Takes effect at the next UpdateMenu, which runs on every selection, rebuild and menu
            ' opening.
            mInCW = Value
        End Sub

        ''' <summary>Shows revision Rev (1 = the current data, i + 2 = Revisions(i)) as the board tree,
        ''' or every revision with its changes when RevisionTree is True.</summary>
        Public Sub ShowData(ByVal objRevisions As clsECADRevisions, ByVal Rev As Integer, Optional ByVal RevisionTree As Boolean = False)
            ' Open nodes are kept only when the set, revision and mode are all unchanged;
            ' otherwise the rebuild just expands the top-level nodes.
            Dim same = objRevisions Is mRevs AndAlso Rev = mRev AndAlso RevisionTree = mRevisionTree
            mRevs = objRevisions : mRev = Rev : mRevisionTree = RevisionTree
            ' Check boxes (filtering, layer visibility) and renaming exist only in the board tree.
            tv.CheckBoxes = Not RevisionTree
            tv.LabelEdit = Not RevisionTree
            ' Passing "" makes Rebuild look for a branch keyed with an empty code, which no node
            ' has, so the whole tree is rebuilt.
            Rebuild("", same)
        End Sub

        ''' <summary>Re-reads captions, icons and check marks from the data: NodeType limits it to that
        ''' branch of the board tree ("" = all; the revision tree is always read whole). Captions,
        ''' reference designators included, are always re-read, so RefDesChanged needs no extra step.
        ''' ShowSelected scrolls the last selected node into view.</summary>
        Public Sub RefreshTree(Optional ByVal NodeType As String = "", Optional ByVal RefDesChanged As Boolean = False, Optional ByVal ShowSelected As Boolean = False)
            If mRevs Is Nothing Then Return
            ' The revision tree has no branch nodes to refill, so it is always rebuilt whole; open
            ' nodes are kept.
            Rebuild(If(mRevisionTree, "", NodeType), True)
            ' The last node of mSelected is the one Rebuild made tv.SelectedNode.
            If ShowSelected AndAlso mSelected.Count > 0 Then mSelected(mSelected.Count - 1).EnsureVisible()
        End Sub

        ''' <summary>Re-captions the hole nodes (after a hole was renamed).</summary>
        Public Sub UpdateHoleNames()
            ' Hole branches exist only in the board tree.
            If mRevs Is Nothing OrElse mRevisionTree Then Return
            For Each code In {"NH", "PH"}
                ' Branch nodes carry cpt, inst and extrude 0, e.g. key "1:NH:0:0:0" for the
                ' non-plated holes of the current data.
                Dim br = Find(mRev, code, 0, 0, 0)
                If br Is Nothing Then Continue For
                ' The same list FillBranch read, so a child's Cpt - 1 indexes it; hole nodes have
                ' no instance children.
                Dim a = ItemsOf(Data().Boards(0), code)
                For Each n As TreeNode In br.Nodes
                    Dim r = RefOf(n)
                    ' HoleText gets the 0-based index, so the node with Cpt 3 gets the default
                    ' caption numbered 3.
                    n.Text = HoleText(code, CType(a(r.Cpt - 1), clsHole), r.Cpt - 1)
                Next
            Next
        End Sub

        ''' <summary>Takes the names the holes were given in CAD (keyed by their default caption "Hole n").</summary>
        Public Sub FillTreeViewHolesList(ByRef objHolesList As clsHolesList)
            ' Only kept and applied; HoleText reads it again on every rebuild, so the CAD names
            ' survive refreshes.
            mHoles = objHolesList
            UpdateHoleNames()
        End Sub
#End Region

#Region "Filling the tree"
        Private Function Data() As clsUDTDEF
            ' Every board-tree read and write goes through this, so checking and renaming change
            ' the data of revision mRev.
            Return RevisionOf(mRevs, mRev).objECAD
        End Function

        ''' <summary>
        ''' Used as TreeNode.Name, so a node can be found again after a rebuild; e.g. (1, "CO", 3,
        ''' 2, 0) gives "1:CO:3:2:0". "BD" is mapped to "BO" so a board selection stored either way
        ''' finds the board node.
        ''' </summary>
        Private Shared Function Key(ByVal rev As Integer, ByVal code As String, ByVal cpt As Integer, ByVal inst As Integer, ByVal extrude As Integer) As String
            Return rev & ":" & If(code = "BD", "BO", code) & ":" & cpt & ":" & inst & ":" & extrude
        End Function

        Private Function Find(ByVal rev As Integer, ByVal code As String, ByVal cpt As Integer, ByVal inst As Integer, ByVal extrude As Integer) As TreeNode
            ' Searches the whole tree; with several matches the first found is returned, and
            ' Nothing when there is none.
            Dim f = tv.Nodes.Find(Key(rev, code, cpt, inst, extrude), True)
            Return If(f.Length > 0, f(0), Nothing)
        End Function

        Private Function Current() As NodeRef
            ' Nothing when no node is selected; each caller checks for it or runs only where a
            ' node is current.
            Return If(tv.SelectedNode Is Nothing, Nothing, RefOf(tv.SelectedNode))
        End Function

        Private Shared Function RefOf(ByVal n As TreeNode) As NodeRef
            ' AddNode sets the Tag of every node, so the cast always finds a NodeRef.
            Return DirectCast(n.Tag, NodeRef)
        End Function

        Private Shared Function T(ByVal s As String) As String
            ' "#508" becomes langStr(508); any text without a leading "#" is returned unchanged.
            Return If(s.StartsWith("#"), langStr(CInt(s.Substring(1))), s)
        End Function

        Private Function AddNode(ByVal parent As TreeNodeCollection, ByVal rev As Integer, ByVal code As String, ByVal cpt As Integer,
                                 ByVal inst As Integer, ByVal text As String, ByVal image As String, Optional ByVal off As Boolean = False,
                                 Optional ByVal extrude As Integer = 0) As TreeNode
            ' Every node is built here, so every node has both its key as Name and its NodeRef as
            ' Tag.
            Dim r As New NodeRef With {.Rev = rev, .Code = code, .Cpt = cpt, .Inst = inst, .Extrude = extrude, .Off = off}
            Dim n As New TreeNode(text) With {.Name = Key(rev, code, cpt, inst, extrude), .Tag = r, .ImageKey = image,
                .SelectedImageKey = image, .Checked = Not off}
            ' Restyle repeats this grey for off nodes that are not part of a multi-selection.
            If off Then n.ForeColor = Color.Gray
            parent.Add(n)
            Return n
        End Function

        ''' <summary>Rebuilds one branch (only = its code) or the whole tree, keeping open nodes open and
        ''' marking the nodes the revision set has selected.</summary>
        Private Sub Rebuild(ByVal only As String, ByVal keepOpen As Boolean)
            ' Expanded nodes are remembered by key, since every node object is replaced by the
            ' rebuild.
            Dim open As New HashSet(Of String)
            If keepOpen Then CollectOpen(tv.Nodes, open)
            ' Set before any change so that setting SelectedNode or Checked below raises no
            ' selection or check events to the host.
            mQuiet = True
            tv.BeginUpdate()
            Try
                ' A single branch is refilled only for "LY" or an item code whose branch node
                ' exists; e.g. RefreshTree("TR") after the trace branch was dropped for being
                ' empty finds no node and rebuilds the whole tree.
                Dim br = If(only = "" OrElse only = "LY" OrElse Array.IndexOf(ItemCodes, only) >= 0, Find(mRev, only, 0, 0, 0), Nothing)
                If br IsNot Nothing Then
                    FillBranch(br, only)
                    ' An emptied branch is dropped, as BuildBoardTree drops empty ones.
                    If br.Nodes.Count = 0 Then br.Remove()
                Else
                    tv.Nodes.Clear()
                    If mRevisionTree Then BuildRevisionTree() Else BuildBoardTree()
                End If
                ' With nothing remembered (first show or keepOpen False) only the top-level nodes
                ' open: the file node in the board tree, each revision in the revision tree.
                If open.Count = 0 Then
                    For Each n As TreeNode In tv.Nodes
                        n.Expand()
                    Next
                Else
                    ' Keys of nodes that no longer exist find nothing and are skipped.
                    For Each k In open
                        Dim f = tv.Nodes.Find(k, True)
                        If f.Length > 0 Then f(0).Expand()
                    Next
                End If
                ' The selection is taken again from the revision set because the old nodes were
                ' replaced; entries without a node here (another revision, a dropped branch) stay
                ' in the set but are not marked.
                mSelected.Clear()
                For k = 0 To mRevs.nSelectedItems - 1
                    Dim s = mRevs.SelectedItems(k)
                    Dim n = Find(s.revisionID, s.nodeType, s.cptID, s.instID, s.extrudeID)
                    If n IsNot Nothing Then mSelected.Add(n)
                Next
                ' Set while mQuiet is True, so it raises neither NodeSelectionChanged nor
                ' NodeSelected.
                tv.SelectedNode = If(mSelected.Count > 0, mSelected(mSelected.Count - 1), Nothing)
                For Each n In mSelected
                    Restyle(n)
                Next
            Finally
                ' Runs even if filling throws, so the tree is not left frozen with events muted.
                tv.EndUpdate()
                mQuiet = False
            End Try
            ' Called after mQuiet is cleared, from the new current node.
            UpdateMenu()
        End Sub

        Private Shared Sub CollectOpen(ByVal nodes As TreeNodeCollection, ByVal open As HashSet(Of String))
            For Each n As TreeNode In nodes
                ' Recurses into every level, so nested open nodes such as components are kept too.
                If n.IsExpanded Then open.Add(n.Name)
                CollectOpen(n.Nodes, open)
            Next
        End Sub

        Private Sub BuildBoardTree()
            Dim d = Data(), b = d.Boards(0)
            ' Falls back to the latest revision's file path, then to the board name when neither
            ' path is set.
            Dim file = If(mRevs.ECADFilePath <> "", mRevs.ECADFilePath, mRevs.latest.ECADFilePath)
            file = If(file <> "", IO.Path.GetFileName(file), mRevs.BoardName)
            ' The format index is clamped: a negative value shows the first name and one past the
            ' end shows the last.
            Dim info = FormatNames(Math.Max(0, Math.Min(CInt(mRevs.SourceFormat), FormatNames.Length - 1)))
            ' Trim drops the trailing space when the application version is empty.
            If mRevs.SourceAppName <> "" Then info &= ", " & Trim(mRevs.SourceAppName & " " & mRevs.SourceAppVersion)
            Dim root = AddNode(tv.Nodes, mRev, "ID", 0, 0, file & " (" & info & ")", "id")
            ' The image key is "b" plus the build status number, e.g. status 2 gives "b2"; keys b0
            ' to b3 exist.
            Dim bo = AddNode(root.Nodes, mRev, "BO", 0, 0, If(b.Name <> "", b.Name, langStr(508)), "b" & CInt(b.Buildstatus))
            ' Extrusion nodes share code "BO" and Cpt 0, told apart only by extrude; cut
            ' extrusions are captioned by their 0-based index, e.g. "Cut-out 1".
            For e = 0 To b.Shape.nExtrusions - 1
                Dim cut = b.Shape.Extrusions(e).ExtrudeType = clsExtrusion.enmExtrudeType.CUT
                AddNode(bo.Nodes, mRev, "BO", 0, 0, If(cut, "Cut-out " & e, "Outline"), "br", extrude:=e)
            Next
            ' Item branches come in ItemCodes order with the layers last; FillBranch sets the
            ' empty caption.
            For Each code In ItemCodes.Concat({"LY"})
                Dim br = AddNode(root.Nodes, mRev, code, 0, 0, "", "br")
                FillBranch(br, code)
                If br.Nodes.Count = 0 Then br.Remove()
            Next
        End Sub

        Private Sub FillBranch(ByVal br As TreeNode, ByVal code As String)
            ' Children are rebuilt from the data each time, so captions, icons and off states
            ' always reflect it.
            br.Nodes.Clear()
            Dim d = Data(), nOff = 0
            If code = "LY" Then
                For k = 0 To d.nLayers - 1
                    Dim l = d.Layers(k)
                    ' Layer nodes use Cpt = k + 1; the height keeps up to three decimals, e.g. 1.6
                    ' shows "1.6 mm" and 0.035 "0.035 mm".
                    AddNode(br.Nodes, mRev, code, k + 1, 0, l.name & " (" & l.height.ToString("0.###") & " mm)", "ly", Not l.visible)
                    If Not l.visible Then nOff += 1
                Next
            Else
                Dim a = ItemsOf(d.Boards(0), code)
                ' A Nothing list runs no iterations, leaving the branch empty so the caller drops
                ' it.
                For k = 0 To If(a Is Nothing, 0, a.Length) - 1
                    Dim it = a(k), img = "b" & CInt(it.Buildstatus)
                    Dim n = AddNode(br.Nodes, mRev, code, k + 1, 0, ItemText(code, it, k), img, it.IsFilteredOut)
                    If it.IsFilteredOut Then nOff += 1
                    ' Only components get instance children, with Inst j + 1 and the component's
                    ' image.
                    If code <> "CO" Then Continue For
                    For j = 0 To it.nInstances - 1
                        AddNode(n.Nodes, mRev, code, k + 1, j + 1, InstText(it, j), img, it.Instances(j).IsFilteredOut)
                    Next
                Next
            End If
            ' E.g. 12 items with 3 filtered out gives "<branch name> (12, 3 off)"; nOff counts
            ' item nodes only, never instances.
            br.Text = T(Names(code)(0)) & " (" & br.Nodes.Count & If(nOff > 0, ", " & nOff & " off", "") & ")"
            ' The branch stays checked while at least one child is on; all off, or no children,
            ' leaves it unchecked.
            br.Checked = nOff < br.Nodes.Count
        End Sub

        ''' <summary>One node per revision; under it the items the revision changes with their change
        ''' state (a later revision holds only changes; the first one is the full board).</summary>
        Private Sub BuildRevisionTree()
            For i = 0 To mRevs.nRevisions - 1
                ' id is the revisionID of Revisions(i). all is True after the first revision: a
                ' later revision holds only changes, so all its items are shown, while in the
                ' first only flagged ones are.
                Dim rv = mRevs.Revisions(i), id = i + 2, all = i > 0
                Dim s = "Revision " & i
                ' The EDMD change file wins over the ECAD file name; a revision with neither shows
                ' just "Revision i".
                If rv.EDMDChangeFile <> "" Then s &= " - " & rv.EDMDChangeFile Else If rv.ECADFilePath <> "" Then s &= " - " & IO.Path.GetFileName(rv.ECADFilePath)
                If rv.EDMDChangedBy <> "" Then s &= " (" & rv.EDMDChangedBy & ")"
                If StatusWords(CInt(rv.Status)) <> "" Then s &= " - " & StatusWords(CInt(rv.Status))
                Dim rn = AddNode(tv.Nodes, id, "RV", 0, 0, s, "r" & CInt(rv.Status))
                Dim d = rv.objECAD
                For k = 0 To d.nLayers - 1
                    ' Layer nodes are shown without a revision status, so only their change words
                    ' are appended.
                    If all OrElse d.Layers(k).Changed <> 0 Then AddNode(rn.Nodes, id, "LY", k + 1, 0, Changed(d.Layers(k).name, d.Layers(k).Changed, 0), ChangeImage(d.Layers(k).Changed))
                Next
                ' A revision with no board lists only its layers.
                If d.nBoards = 0 Then Continue For
                Dim b = d.Boards(0)
                ' The board node appears only when its first instance carries change bits, even
                ' when all is True.
                If b.nInstances > 0 AndAlso b.Instances(0).Changed <> 0 Then
                    AddNode(rn.Nodes, id, "BO", 0, 0, Changed(If(b.Name <> "", b.Name, langStr(508)), b.Instances(0).Changed, b.Instances(0).Status), ChangeImage(b.Instances(0).Changed))
                End If
                For Each code In ItemCodes
                    Dim a = ItemsOf(b, code)
                    For k = 0 To If(a Is Nothing, 0, a.Length) - 1
                        Dim it = a(k), st As IC = 0
                        ' The upper bound reads every instance of a component but only the first
                        ' of any other item: Math.Min(0, n - 1) is 0 with one or more instances
                        ' and -1, no iteration, with none.
                        For j = 0 To If(code = "CO", it.nInstances - 1, Math.Min(0, it.nInstances - 1))
                            st = st Or it.Instances(j).Changed
                        Next
                        ' Holes carry change bits of their own, merged with those of their
                        ' instance.
                        If TypeOf it Is clsHole Then st = st Or CType(it, clsHole).Changed
                        If Not all AndAlso st = 0 Then Continue For
                        ' The item's status comes from its first instance, or None when it has
                        ' none.
                        Dim status = If(it.nInstances > 0, it.Instances(0).Status, clsInstance.RevisionStatus.None)
                        Dim n = AddNode(rn.Nodes, id, code, k + 1, 0, Changed(ItemText(code, it, k), st, status), ChangeImage(st))
                        If code <> "CO" Then Continue For
                        For j = 0 To it.nInstances - 1
                            Dim inst = it.Instances(j)
                            ' Instance nodes appear under every component node added, with the
                            ' same rule as their parent: all, or their own change bits set.
                            If all OrElse inst.Changed <> 0 Then AddNode(n.Nodes, id, code, k + 1, j + 1, Changed(InstText(it, j), inst.Changed, inst.Status), ChangeImage(inst.Changed))
                        Next
                    Next
                Next
            Next
        End Sub

        Private Function ItemText(ByVal code As String, ByVal it As clsBaseComponent, ByVal k As Integer) As String
            ' The checks run in order: hole naming, note text over the name, ID for anything but
            ' components, then the generic item name with a 1-based number.
            If TypeOf it Is clsHole Then Return HoleText(code, CType(it, clsHole), k)
            Dim s = it.Name
            If TypeOf it Is clsNote AndAlso CType(it, clsNote).Text <> "" Then s = CType(it, clsNote).Text
            ' A component with no name skips its ID and falls through to the generic name, e.g.
            ' "Component 4".
            If s = "" AndAlso code <> "CO" Then s = it.ID
            If s = "" Then s = T(Names(code)(1)) & " " & (k + 1)
            ' The part number is appended only to components, and only when it differs from the
            ' name.
            If code = "CO" AndAlso it.PartNumber <> "" AndAlso it.PartNumber <> it.Name Then s &= " (" & it.PartNumber & ")"
            ' The first TryCast that matches gives the layer; for other types the result is
            ' Nothing, which compares equal to "" below, so nothing is appended.
            Dim layer = If(TryCast(it, clsTrace)?.Layer, If(TryCast(it, clsPad)?.Layer, If(TryCast(it, clsFilledArea)?.Layer, TryCast(it, clsNote)?.Layer)))
            If layer <> "" Then s &= " - " & layer
            Return s
        End Function

        ''' <summary>The hole's own name, else the name CAD gave "Hole n", else "Hole n" (n 1-based).</summary>
        Private Function HoleText(ByVal code As String, ByVal h As clsHole, ByVal k As Integer) As String
            ' A name set on the hole itself wins over any name from CAD.
            If h.customName <> "" Then Return h.customName
            ' k is 0-based, so k = 2 gives the default caption numbered 3.
            Dim def = langStr(1571) & " " & (k + 1)
            If mHoles IsNot Nothing Then
                ' Plated-hole nodes ("PH") look in the plated list; every other code uses the
                ' non-plated list.
                For Each e In If(code = "PH", mHoles.listPlatedHoles, mHoles.listNonPlatedHoles)
                    ' The first entry whose CAD feature name matches the default caption and has a
                    ' user name wins.
                    If e.CircuitWorksFeatureName = def AndAlso e.userDefinedName <> "" Then Return e.userDefinedName
                Next
            End If
            Return def
        End Function

        Private Shared Function InstText(ByVal it As clsBaseComponent, ByVal j As Integer) As String
            Dim inst = it.Instances(j)
            ' Reference designator first, then ID, then "#" with the 1-based index, e.g. j = 0
            ' gives "#1".
            Return If(inst.RefDes <> "", inst.RefDes, If(inst.ID <> "", inst.ID, "#" & (j + 1)))
        End Function

        Private Shared Function Changed(ByVal text As String, ByVal state As IC, ByVal status As clsInstance.RevisionStatus) As String
            Dim words As New List(Of String)
            ' Only bits 0 to 6 are read; e.g. a state of 5 (bits 0 and 2) gives "moved, flagged".
            For bit = 0 To ChangeWords.Length - 1
                If (CInt(state) And (1 << bit)) <> 0 Then words.Add(ChangeWords(bit))
            Next
            ' A status other than None adds its enum name in lower case after the change words.
            If status <> clsInstance.RevisionStatus.None Then words.Add(LCase(status.ToString()))
            ' With no words the caption is the plain text, e.g. an unchanged layer of a later
            ' revision.
            Return If(words.Count = 0, text, text & " - " & String.Join(", ", words))
        End Function

        Private Shared Function ChangeImage(ByVal state As IC) As String
            ' Added wins over Removed, which wins over any other state, e.g. Added or Moved gives
            ' "add"; a state of 0 also gets "chg".
            Return If((state And IC.Added) <> 0, "add", If((state And IC.Removed) <> 0, "del", "chg"))
        End Function

        Private Sub Restyle(ByVal n As TreeNode)
            ' With one selected node the TreeView's own highlight is left alone; only a
            ' multi-selection is painted here, so that all its nodes show.
            Dim r = RefOf(n), many = mSelected.Count > 1 AndAlso mSelected.Contains(n)
            n.BackColor = If(many, SystemColors.Highlight, Color.Empty)
            ' Off nodes outside a multi-selection go back to grey, matching AddNode.
            n.ForeColor = If(many, SystemColors.HighlightText, If(r.Off, Color.Gray, Color.Empty))
        End Sub
#End Region

#Region "Selection, check boxes, editing"
        Private Sub tv_BeforeSelect(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles tv.BeforeSelect
            ' The host saves the panel of the selection that is still current.
            If Not mQuiet Then RaiseEvent NodeSelectionChanged()
        End Sub

        Private Sub tv_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tv.AfterSelect
            ' Holding Ctrl while selecting adds the node to the selection instead of replacing it.
            If Not mQuiet Then Pick(e.Node, (Control.ModifierKeys And Keys.Control) = Keys.Control)
        End Sub

        ''' <summary>Selects node (Ctrl adds it to the selection), writes the selection to the revision
        ''' set, then tells the host.</summary>
        Private Sub Pick(ByVal node As TreeNode, ByVal add As Boolean)
            ' The previous selection is copied so nodes that drop out can be unstyled below.
            Dim old = mSelected.ToArray()
            If Not add Then mSelected.Clear()
            ' Removing then adding moves the node to the end, so it becomes the last, current one;
            ' Ctrl-selecting a node already selected never deselects it.
            mSelected.Remove(node)
            mSelected.Add(node)
            ' The set's selection is rewritten whole from mSelected, in selection order.
            mRevs.ClearSelectedItems()
            For Each n In mSelected
                Dim r = RefOf(n)
                mRevs.AddSelectedItem(r.Rev, r.Code, r.Cpt, r.Inst, r.Extrude)
            Next
            ' Old and new nodes are both restyled, so dropped nodes lose the highlight.
            For Each n In old.Concat(mSelected)
                Restyle(n)
            Next
            UpdateMenu()
            RaiseEvent NodeSelected(True)
        End Sub

        Private Sub tv_NodeMouseClick(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs) Handles tv.NodeMouseClick
            If e.Button = MouseButtons.Right Then
                ' A right-click on an unselected node selects it through AfterSelect; on a
                ' selected one the multi-selection is kept for the menu.
                If Not mSelected.Contains(e.Node) Then tv.SelectedNode = e.Node
            ElseIf e.Node Is tv.SelectedNode AndAlso mSelected.Count > 1 AndAlso (Control.ModifierKeys And Keys.Control) = 0 Then
                ' A plain click on the current node of a multi-selection makes it the only one.
                RaiseEvent NodeSelectionChanged()
                ' No AfterSelect comes for the node already current, so Pick is called here.
                Pick(e.Node, False)
            End If
        End Sub

        Private Sub tv_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs) Handles tv.NodeMouseDoubleClick
            Dim r = RefOf(e.Node)
            ' Double-clicks in the board tree raise nothing here.
            If mRevisionTree AndAlso r.Code <> "RV" Then RaiseEvent NodeChanged(r.Rev, r.Code, r.Cpt, r.Inst)
        End Sub

        ''' <summary>A check box shows an item (checked) or filters it out; on a layer it is its
        ''' visibility; on a branch it sets every item of the branch.</summary>
        Private Sub tv_AfterCheck(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tv.AfterCheck
            ' mQuiet also stops this handler from re-entering when it sets Checked below.
            If mQuiet OrElse mRevisionTree Then Return
            Dim r = RefOf(e.Node), off = Not e.Node.Checked
            mQuiet = True
            Try
                If r.Code = "ID" OrElse r.Code = "BO" Then
                    ' The node is re-checked without an event; Return still runs Finally, and no
                    ' event is raised. Extrusion nodes carry "BO" too and land here.
                    e.Node.Checked = True     ' the file and the board are always shown
                    Return
                ElseIf r.Cpt = 0 Then
                    For Each c As TreeNode In e.Node.Nodes
                        c.Checked = e.Node.Checked
                        SetOff(c, off)
                    Next
                Else
                    SetOff(e.Node, off)
                End If
            Finally
                mQuiet = False
            End Try
            ' Component checks go out as NodeChanged (Cpt 0 when the branch was toggled);
            ' everything else as DataChange with the node's code.
            If r.Code = "CO" Then RaiseEvent NodeChanged(r.Rev, r.Code, r.Cpt, r.Inst) Else RaiseEvent DataChange(r.Code)
        End Sub

        Private Sub SetOff(ByVal n As TreeNode, ByVal off As Boolean)
            ' Writes to the data of revision mRev, mapping the 1-based Cpt and Inst to 0-based
            ' indexes.
            Dim r = RefOf(n), d = Data()
            r.Off = off
            Restyle(n)
            If r.Code = "LY" Then
                d.Layers(r.Cpt - 1).visible = Not off
            Else
                Dim it = ItemsOf(d.Boards(0), r.Code)(r.Cpt - 1)
                If r.Inst > 0 Then it.Instances(r.Inst - 1).IsFilteredOut = off Else it.IsFilteredOut = off
            End If
        End Sub

        Private Sub tv_BeforeLabelEdit(ByVal sender As Object, ByVal e As NodeLabelEditEventArgs) Handles tv.BeforeLabelEdit
            Dim r = RefOf(e.Node)
            ' Only component instance nodes of the board tree can be renamed, whether via F2 or
            ' the menu.
            e.CancelEdit = mRevisionTree OrElse r.Code <> "CO" OrElse r.Inst = 0
        End Sub

        ''' <summary>A new reference designator must be non-empty and not used by another instance
        ''' (compare and CAD update find instances by it).</summary>
        Private Sub tv_AfterLabelEdit(ByVal sender As Object, ByVal e As NodeLabelEditEventArgs) Handles tv.AfterLabelEdit
            ' Label is Nothing when the edit ends without a new text, and nothing is changed then.
            If e.Label Is Nothing Then Return
            Dim r = RefOf(e.Node), b = Data().Boards(0), other As clsComponent = Nothing
            ' found is the instance FindInstance returns for the new text; keeping a node's own
            ' designator is allowed because found is inst.
            Dim inst = b.Components(r.Cpt - 1).Instances(r.Inst - 1), found = b.FindInstance(e.Label, other)
            ' A blank designator or one held by another instance cancels the edit, and the node
            ' keeps its old caption.
            If Trim(e.Label) = "" OrElse (found IsNot Nothing AndAlso found IsNot inst) Then
                e.CancelEdit = True
                Return
            End If
            inst.RefDes = e.Label
            ' The host rebuilds the branch; let the edit finish first.
            If IsHandleCreated Then BeginInvoke(New MethodInvoker(Sub() RaiseEvent UpdateRefDes())) Else RaiseEvent UpdateRefDes()
        End Sub

        Private Sub tv_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles tv.KeyDown
            ' F2 asks for the same edit as the menu item; BeforeLabelEdit decides whether it may
            ' start.
            If e.KeyCode = Keys.F2 AndAlso tv.SelectedNode IsNot Nothing Then tv.SelectedNode.BeginEdit()
        End Sub
#End Region

#Region "Context menu, revision decisions"
        Private Sub menu_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles menu.Opening
            ' Mono opens the menu before NodeMouseClick: the node under the mouse is selected first, as a right-click does.
            Dim n = tv.GetNodeAt(tv.PointToClient(Control.MousePosition))
            ' Selecting here goes through AfterSelect and Pick, replacing the selection unless
            ' Ctrl is held.
            If n IsNot Nothing AndAlso Not mSelected.Contains(n) Then tv.SelectedNode = n
            UpdateMenu()
            ' The menu does not open when no item is available.
            e.Cancel = Not menu.Items.Cast(Of ToolStripItem).Any(Function(m) m.Available)
        End Sub

        Private Sub UpdateMenu()
            ' up marks the board tree; i is the revision index (Rev - 2) in the revision tree and
            ' -1 in the board tree.
            Dim r = Current(), has = r IsNot Nothing, up = Not mRevisionTree
            Dim rv = has AndAlso mRevisionTree AndAlso r.Code = "RV", i = If(has AndAlso mRevisionTree, r.Rev - 2, -1)
            ' Associate is only for component and instance nodes of the board tree, and only when
            ' hosted in the main program.
            Dim cpt = has AndAlso up AndAlso mInCW AndAlso r.Code = "CO" AndAlso r.Cpt > 0
            mnuProps.Available = has
            mnuZoomSel.Available = has
            ' Build is offered for the board, components and their instances, and placement
            ' keep-outs.
            mnuBuild.Available = has AndAlso up AndAlso mInCW AndAlso (r.Code = "BO" OrElse ((r.Code = "CO" OrElse r.Code = "CK") AndAlso r.Cpt > 0))
            mnuAssoc.Available = cpt
            ' The host removes the link of every selected item, so all of them must be components.
            mnuDisassoc.Available = cpt AndAlso Data().Boards(0).Components(r.Cpt - 1).Buildstatus = clsBaseComponent.enmBuildStatus.CAD AndAlso
                mSelected.All(Function(n) RefOf(n).Code = "CO" AndAlso RefOf(n).Cpt > 0)
            mnuRefDes.Available = has AndAlso up AndAlso r.Code = "CO" AndAlso r.Inst > 0
            mnuAccept.Available = rv : mnuReject.Available = rv : mnuUndo.Available = rv
            ' Reject follows Accept's state, since both need the same order rule.
            mnuAccept.Enabled = rv AndAlso CanDecide(i) : mnuReject.Enabled = mnuAccept.Enabled
            mnuUndo.Enabled = rv AndAlso CanUndo(i)
            ' Animate shows for any node of a revision after the first; in the board tree i is -1,
            ' so never.
            mnuAnimate.Available = i > 0
            ' Show Report shows for any node in the revision tree, reporting on that node's
            ' revision.
            mnuReport.Available = has AndAlso mRevisionTree
        End Sub

        ' ECAD revisions are decided in order (each applies to the data the earlier ones left; a CAD revision
        ' is in the data from the start), and only the latest decision can be undone (its undo data predates
        ' every later one).
        Private Function CanDecide(ByVal i As Integer) As Boolean
            ' Revision 0 is the base and is never decided. E.g. with ECAD revision 1 undecided,
            ' revision 2 cannot be decided yet; if revision 1 is CAD-owned, revision 2 may be.
            If i < 1 OrElse i >= mRevs.nRevisions OrElse mRevs.Revisions(i).Status <> RS.None Then Return False
            For j = 1 To i - 1
                If mRevs.Revisions(j).Status = RS.None AndAlso mRevs.Revisions(j).Owner = clsRevision.RevisionOwner.eECAD Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' E.g. with revisions 1 and 2 decided and 3 not, only revision 2 can be undone.
        ''' </summary>
        Private Function CanUndo(ByVal i As Integer) As Boolean
            If i < 1 OrElse i >= mRevs.nRevisions Then Return False
            ' An undecided revision and the current one have nothing to undo.
            If mRevs.Revisions(i).Status = RS.None OrElse mRevs.Revisions(i).Status = RS.REV_CURRENT Then Return False
            For j = i + 1 To mRevs.nRevisions - 1
                If mRevs.Revisions(j).Status <> RS.None Then Return False
            Next
            Return True
        End Function

        ''' <summary>Accepts (applying the changes to the current data), rejects or undoes the selected
        ''' revision, then tells the host.</summary>
        Private Sub Decide(ByVal sender As Object, ByVal e As EventArgs)
            ' The decision items show only on revision nodes, but a node is checked again here
            ' before acting.
            Dim r = Current()
            If r Is Nothing OrElse r.Code <> "RV" Then Return
            Dim i = r.Rev - 2
            If sender Is mnuUndo Then
                If Not CanUndo(i) Then Return
                ' Read before the undo, so DataMajorChange follows the state the decision started
                ' from.
                Dim restores = mRevs.Revisions(i).UndoData IsNot Nothing
                mRevs.UndoChange(i, False)
                ' Rebuilt whole so every revision's status icon and caption are re-read, keeping
                ' open nodes open.
                Rebuild("", True)
                RaiseEvent ChangeUndone(r.Rev)
                If restores Then RaiseEvent DataMajorChange()
            ElseIf CanDecide(i) Then
                ' restores is read before the call, as for undo.
                Dim accept = sender Is mnuAccept, restores = mRevs.Revisions(i).UndoData IsNot Nothing
                mRevs.AcceptRejectRevision(i, accept, True, False, False, False)
                ' Rebuilt before the events, so handlers see the new statuses.
                Rebuild("", True)
                If accept Then
                    RaiseEvent ChangeAccepted(r.Rev)
                    ' An accept applies the changes to the current data, so the major change is
                    ' always raised.
                    RaiseEvent DataMajorChange()
                Else
                    RaiseEvent ChangeRejected(r.Rev)
                    ' A reject raises it only if the revision held UndoData.
                    If restores Then RaiseEvent DataMajorChange()
                End If
            End If
        End Sub
#End Region

    End Class

End Namespace
