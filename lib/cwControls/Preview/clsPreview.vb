Imports cwUDTDEF
Imports cwOPTDEF
Imports cwPropertiesCtl

Namespace cwPreviewCtl

    ''' <summary>The 2D preview of one board window. Each layer (board, filled areas, traces, pads, vias,
    ''' holes, outlines, components, notes) is drawn by its DrawX into its own off-screen bitmap;
    ''' PutPreviewOnScreen composes them with the highlight. One View maps board mm to pixels for
    ''' drawing, picking, zoom, the mirrored bottom view, printing and the trace decals.</summary>
    Public Class clsPreview
        Inherits UserControl

        <Flags>
        Public Enum enSelectionFilter
            None = 0
            Components = 1
            NPTHoles = 2
            PTHoles = 4
            Traces = 8
            Pads = 16
            FilledAreas = 32
            Vias = 64
            Keepouts = 128
        End Enum

        Public Event BoardSideChanged(ByVal TopView As Boolean)
        ''' <summary>0 none (a click picks), 1 pan, 2 zoom, 3 zoom window.</summary>
        Public Event PanModeChanged(ByVal NewMode As Byte)
        Public Event uMouseClick()

        ' layers in drawing order; HL is the highlight overlay
        Private Const LBoard = 0, LFilled = 1, LTraces = 2, LPads = 3, LVias = 4, LNPTH = 5, LPTH = 6, LOutlines = 7, LComps = 8, LNotes = 9, HL = 10
        ''' <summary>
        ''' Pick tries the layers in this order and stops at the first layer with a hit, so a click
        ''' over a component standing on a pad selects the component. The board and the notes are
        ''' not listed here, so they can never be picked.
        ''' </summary>
        Private Shared ReadOnly PickOrder() As Integer = {LComps, LPTH, LNPTH, LVias, LPads, LTraces, LFilled, LOutlines}
        ''' <summary>
        ''' Indexed by the layer constants LBoard to LNotes, so the entries must follow their order.
        ''' Pick tests each layer's flag against SelectionFilter. The board and the notes get None,
        ''' which never passes that test.
        ''' </summary>
        Private Shared ReadOnly PickFlag() As enSelectionFilter = {enSelectionFilter.None, enSelectionFilter.FilledAreas,
            enSelectionFilter.Traces, enSelectionFilter.Pads, enSelectionFilter.Vias, enSelectionFilter.NPTHoles,
            enSelectionFilter.PTHoles, enSelectionFilter.Keepouts, enSelectionFilter.Components, enSelectionFilter.None}
        ' option colour key of each layer (components and outlines use their item's own)
        Private Shared ReadOnly ColourKey() As Integer = {1, 55, 53, 56, 54, 57, 58, 31, 2, 59}
        Private Shared ReadOnly Background As Color = Color.White
        Private Shared ReadOnly Highlight As Color = Color.Magenta
        ''' <summary>
        ''' The number of timer ticks in one animation. At the timer's 40 ms interval, 25 frames
        ''' take about one second.
        ''' </summary>
        Private Const Frames = 25
        ''' <summary>
        ''' Indexed by the mode number that SetMode receives, 0 to 3.
        ''' </summary>
        Private Shared ReadOnly ModeCursors() As Cursor = {Cursors.Default, Cursors.Hand, Cursors.SizeNS, Cursors.Cross}

        ''' <summary>
        ''' mData is the objECAD of revision mRev of mRevs. Everything drawn comes from its first
        ''' board only.
        ''' </summary>
        Private mRevs As clsECADRevisions, mRev As Integer = 1, mData As clsUDTDEF
        Private ReadOnly mView As New View
        ' The board size seen (mm) when the scale was last set other than by a resize, and the scale a resize last set.
        Private mSeenW, mSeenH, mSized As Double
        ''' <summary>
        ''' Holds HL + 1 client-sized bitmaps, one per drawn layer plus the highlight overlay.
        ''' PutPreviewOnScreen stacks them in index order.
        ''' </summary>
        Private ReadOnly mLayers(HL) As Bitmap
        Private mScreen As Bitmap
        ''' <summary>
        ''' One flag per drawn layer, LBoard to LNotes. The highlight overlay has no flag of its
        ''' own.
        ''' </summary>
        Private ReadOnly mShow() As Boolean = {True, True, True, True, True, True, True, True, True, True}
        ''' <summary>
        ''' DrawLayer sets mHLStale and DrawHighlight clears it, so the overlay is repainted only
        ''' when a layer under it may have changed.
        ''' </summary>
        Private mOrigins As Boolean, mRefDes As Boolean = True, mFiltered As Boolean = True, mHLStale As Boolean
        ''' <summary>
        ''' Caches colours by option colour key so the options are read once per key. RefreshPens
        ''' empties it.
        ''' </summary>
        Private ReadOnly mColours As New Dictionary(Of Integer, Color)
        ''' <summary>
        ''' Holds both items and instances. IsHighlighted checks an entry's item and its instance
        ''' against it.
        ''' </summary>
        Private ReadOnly mHL As New HashSet(Of Object)
        Private ReadOnly mSelected As New Dictionary(Of clsInstance, clsBaseComponent)
        ''' <summary>
        ''' mDown holds a value only while the left button is held. mLast is the previous mouse
        ''' position, used for step-by-step pan and zoom. mBand is the zoom-window rectangle in
        ''' pixels.
        ''' </summary>
        Private mMode As Byte, mDown As Point?, mLast As Point, mBand As Rectangle
        ''' <summary>
        ''' Maps each moving instance to its displacement. Placed interpolates along it while
        ''' lAnimating counts down.
        ''' </summary>
        Private ReadOnly mMoves As New Dictionary(Of clsInstance, clsLocation)
        Private WithEvents mTimer As New Windows.Forms.Timer With {.Interval = 40}
        Private WithEvents mPrint As New Printing.PrintDocument

        ''' <summary>Animation frames still to show; 0 stops the animation.</summary>
        Public lAnimating As Long
        ''' <summary>
        ''' 255 sets all eight flags, so every pickable layer is allowed.
        ''' </summary>
        Public Property SelectionFilter As enSelectionFilter = CType(255, enSelectionFilter)
        ''' <summary>Kept for the host; this control has one renderer.</summary>
        Public Property UseNew As Boolean = True
        ''' <summary>The revision Animate works on (1 = current data, n >= 2 = Revisions(n - 2)).</summary>
        Public Property DisplayedRevision As Integer = 1
        ''' <summary>Where the top and bottom copper images are written when the board has traces ("" = none).</summary>
        Public Property topTracesBMP As String = ""
        Public Property bottomTracesBMP As String = ""

        Public ReadOnly Property IsAnimating As Boolean
            Get
                Return lAnimating <> 0
            End Get
        End Property

        ''' <summary>The instances picked or highlighted, with their items.</summary>
        Public ReadOnly Property SelectedInstances As Dictionary(Of clsInstance, clsBaseComponent)
            Get
                Return mSelected
            End Get
        End Property

        ''' <summary>
        ''' At this point mView has W = 0, so NewBitmaps only records the size and skips the
        ''' scale-keeping step.
        ''' </summary>
        Public Sub New()
            SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
            NewBitmaps()
        End Sub

#Region "Data and layers"

        ''' <summary>Shows revision Rev of the set (below 2 the current data, else Revisions(Rev - 2)).</summary>
        Public Sub ShowPreview(ByVal objRevisions As clsECADRevisions, ByVal Rev As Integer)
            ' Showing another revision of the same set keeps the pan and zoom. A new set, or
            ' Nothing, fits the board again.
            Dim keepView = objRevisions IsNot Nothing AndAlso objRevisions Is mRevs
            ' Moves belong to the revision that was animated, so they are dropped. Any remaining
            ' frames then draw instances at their own places.
            mRevs = objRevisions : mRev = Rev : mMoves.Clear()
            ' With no set, mData stays Nothing and Board returns Nothing, so every layer draws
            ' empty.
            mData = Nothing
            If mRevs IsNot Nothing Then mData = RevisionOf(mRevs, Rev).objECAD
            ' Done before drawing so the highlight matches the selection list of the new revision.
            LoadSelection()
            DrawPreview(Not keepView)
        End Sub

        ''' <summary>Redraws every layer (with ZoomToExtents after fitting the board) and shows it.</summary>
        Public Sub DrawPreview(Optional ByVal ZoomToExtents As Boolean = False)
            ' ZoomExtents itself ends in RedrawAll, so either branch repaints every layer and
            ' composes the screen once.
            If ZoomToExtents Then ZoomExtents() Else RedrawAll()
            WriteDecals()
        End Sub

        Public Sub DrawBoard()
            DrawLayer(LBoard)
        End Sub

        Public Sub DrawComponents()
            DrawLayer(LComps)
        End Sub

        Public Sub DrawNonPlatedHoles()
            DrawLayer(LNPTH)
        End Sub

        Public Sub DrawPlatedHoles()
            DrawLayer(LPTH)
        End Sub

        Public Sub DrawOutlines()
            DrawLayer(LOutlines)
        End Sub

        Public Sub DrawTraces()
            DrawLayer(LTraces)
            WriteDecals()
        End Sub

        Public Sub DrawPads()
            DrawLayer(LPads)
        End Sub

        Public Sub DrawFilledAreas()
            DrawLayer(LFilled)
        End Sub

        Public Sub DrawVias()
            DrawLayer(LVias)
        End Sub

        Public Sub DrawAnnotations()
            DrawLayer(LNotes)
        End Sub

        ''' <summary>Composes the layers, the highlight and the zoom rectangle into the visible image.</summary>
        Public Sub PutPreviewOnScreen()
            ' The overlay is repainted lazily here, because DrawLayer only marks it stale.
            If mHLStale Then DrawHighlight()
            Using g = Graphics.FromImage(mScreen)
                g.Clear(Background)
                ' The index order of mLayers is the stacking order: the board lies at the bottom
                ' and the highlight on top.
                For Each b In mLayers
                    g.DrawImageUnscaled(b, 0, 0)
                Next
                ' mBand is empty except during a zoom-window drag.
                If Not mBand.IsEmpty Then
                    Using p As New Pen(Color.Black) With {.DashStyle = Drawing2D.DashStyle.Dash}
                        g.DrawRectangle(p, mBand)
                    End Using
                End If
            End Using
            ' OnPaint then copies mScreen to the control.
            Invalidate()
        End Sub

        ''' <summary>Takes the colours from the options again (the next draw uses them).</summary>
        Public Sub RefreshPens()
            ' Nothing is redrawn here. ColourOf refills the cache from the options on the next
            ' draw.
            mColours.Clear()
        End Sub

        Private Sub RedrawAll()
            ' Runs to LNotes and leaves out HL. Each DrawLayer marks the overlay stale, so
            ' PutPreviewOnScreen repaints it too.
            For k = LBoard To LNotes
                DrawLayer(k)
            Next
            PutPreviewOnScreen()
        End Sub

        Private Sub DrawLayer(ByVal k As Integer)
            Using g = Graphics.FromImage(mLayers(k))
                ' Cleared to transparent so the layers below show through. A hidden layer stays a
                ' fully transparent bitmap.
                g.Clear(Color.Transparent)
                If mShow(k) Then PaintLayer(g, mView, k, 0, False)
            End Using
            ' The highlight is painted from the same entries as the layers, for example components
            ' moved by an animation frame, so it must follow any layer change.
            mHLStale = True
        End Sub

        Private Sub DrawHighlight()
            Using g = Graphics.FromImage(mLayers(HL))
                g.Clear(Color.Transparent)
                ' Render with hl set paints only the highlighted entries of each shown layer.
                If mHL.Count > 0 Then Render(g, mView, True)
            End Using
            mHLStale = False
        End Sub

        Private Sub Render(ByVal g As Graphics, ByVal v As View, ByVal hl As Boolean)
            For k = LBoard To LNotes
                If mShow(k) Then PaintLayer(g, v, k, 0, hl)
            Next
        End Sub

        Private Sub NewBitmaps()
            ' Clamped to 1 because a Bitmap cannot be 0 pixels wide, which the client size can be,
            ' for example when the control is minimised.
            Dim w = Math.Max(1, ClientSize.Width), h = Math.Max(1, ClientSize.Height)
            For k = 0 To HL
                If mLayers(k) IsNot Nothing Then mLayers(k).Dispose()
                mLayers(k) = New Bitmap(w, h)
            Next
            If mScreen IsNot Nothing Then mScreen.Dispose()
            mScreen = New Bitmap(w, h)
            ' Skipped until a real size has been recorded, so the first sizing keeps S as it is.
            If mView.W > 1 AndAlso mView.H > 1 Then
                ' what was seen when the scale was last set stays in sight at any size, so a resize and its undoing cancel out
                If mView.S <> mSized Then mSeenW = mView.W / mView.S : mSeenH = mView.H / mView.S
                ' For example, at 800x600 px and S = 2 the seen board is 400x300 mm. Shrinking to
                ' 400x600 gives S = min(1, 2) = 1 and mSized = 1. Growing back finds S = mSized,
                ' keeps 400x300 mm and restores S = 2.
                mView.S = Math.Min(w / mSeenW, h / mSeenH) : mSized = mView.S
            End If
            ' Updated last, because the seen size above is worked out from the old W and H.
            mView.W = w : mView.H = h
        End Sub

        Private Function Board() As clsBoard
            Return If(mData Is Nothing, Nothing, mData.Boards(0))
        End Function

#End Region

#Region "Items"

        ''' <summary>One drawable, pickable item (or component instance) in board mm.</summary>
        Private Class Ent
            ''' <summary>
            ''' The values Pick hands to AddSelectedItem: the node code, the 1-based item number,
            ''' and the 1-based instance number or 0.
            ''' </summary>
            Public Code As String, Cpt, Inst As Integer
            Public Item As clsBaseComponent, I As clsInstance
            ''' <summary>
            ''' Each loop is a polyline in board mm. Closed entries are filled even-odd over all of
            ''' their loops.
            ''' </summary>
            Public Loops As New List(Of PointF())
            ''' <summary>
            ''' Open and Width are set only for traces. Filtered is set by NewEnt.
            ''' </summary>
            Public Open As Boolean, Width As Single, Filtered As Boolean
            ''' <summary>0 both sides or inner layer, 1 top, 2 bottom.</summary>
            Public Side As Integer
            ''' <summary>
            ''' The item's or placed instance's position. It anchors note text and origin marks, and
            ''' Extent uses it when the entry has no loops.
            ''' </summary>
            Public Origin As PointF
        End Class

        ''' <summary>The items of layer k, the side away from the viewer first.</summary>
        Private Function Entries(ByVal k As Integer, ByVal v As View) As List(Of Ent)
            ' Nothing is cached: every draw, pick and extent rebuilds the entries and flattens the
            ' geometry again.
            Dim l As New List(Of Ent), b = Board()
            If b Is Nothing Then Return l
            Select Case k
                Case LBoard
                    ' a change revision without board data shows the current outline
                    Dim bb = If(b.Shape.nExtrusions = 0, mRevs.objECAD.Boards(0), b)
                    AddShape(NewEnt(l, "BO", 0, 0, bb, Nothing), bb.Shape, 0, 0, Nothing)
                ' The relative flag is set for pads, vias, holes and notes, whose shapes are
                ' offset by their own position. Filled areas and traces are added unmoved.
                Case LFilled : AddItems(l, "FA", b.FilledAreas, False)
                Case LTraces : AddItems(l, "TR", b.Traces, False)
                Case LPads : AddItems(l, "PD", b.Pads, True)
                Case LVias : AddItems(l, "VA", b.Vias, True)
                Case LNPTH : AddItems(l, "NH", b.NonPlatedHoles, True)
                Case LPTH : AddItems(l, "PH", b.PlatedHoles, True)
                Case LNotes : AddItems(l, "NN", b.Notes, True)
                Case LOutlines
                    ' Each keep-out code is added with its own code, so a pick records the node
                    ' the outline came from.
                    For Each code In clsBoard.KeepoutCodes
                        AddItems(l, code, b.KeepoutList(code), False)
                    Next
                Case LComps
                    For i = 0 To b.nComponents - 1
                        Dim c = b.Components(i)
                        For j = 0 To c.nInstances - 1
                            ' While an animation runs, this is an interpolated copy, not the
                            ' stored instance.
                            Dim at = Placed(c.Instances(j))
                            ' Instances are numbered 1-based within the component, and the
                            ' component 1-based within the board, for the selection list.
                            Dim e = NewEnt(l, "CO", i + 1, j + 1, c, c.Instances(j))
                            e.Side = If(at.OnTop, 1, 2)
                            e.Origin = New PointF(CSng(at.Xpos), CSng(at.Ypos))
                            ' Component shapes are placed point by point through the instance with
                            ' clsTransform.ToBoardXY. A component without extrusions uses
                            ' Fallback's shape.
                            AddShape(e, If(c.Shape.nExtrusions > 0, c.Shape, Fallback(c)), 0, 0, at)
                        Next
                    Next
            End Select
            ' OrderBy is stable, so the order within each group is kept. Far-side items (key 0)
            ' come first and near items last. Painting therefore puts near items on top, and
            ' Pick's backward scan finds them first.
            Return l.OrderBy(Function(e) If(IsNear(e, v), 1, 0)).ToList()
        End Function

        Private Sub AddItems(ByVal l As List(Of Ent), ByVal code As String, ByVal items() As clsBaseComponent, ByVal relative As Boolean)
            ' A Nothing array gives an upper bound of -1, so the loop adds nothing.
            For i = 0 To If(items Is Nothing, 0, items.Length) - 1
                Dim it = items(i), lay = LayerName(it)
                ' An item on an invisible layer gets no entry at all, so it is neither drawn,
                ' picked nor counted in an extent. An item without a layer name always passes.
                If Not LayerVisible(lay) Then Continue For
                ' Inst stays 0. The entry's instance is the item's first one, or Nothing.
                Dim e = NewEnt(l, code, i + 1, 0, it, If(it.nInstances > 0, it.Instances(0), Nothing))
                ' The side comes from the layer when there is one. One-sided keep-outs take the
                ' side of their first instance, top when they have none. Everything else stays 0,
                ' meaning near in both views.
                If lay IsNot Nothing Then
                    e.Side = LayerSide(lay)
                ElseIf TypeOf it Is clsKeepout AndAlso Not CType(it, clsKeepout).BothSides Then
                    e.Side = If(e.I Is Nothing OrElse e.I.OnTop, 1, 2)
                End If
                If TypeOf it Is clsTrace Then e.Open = True : e.Width = CSng(CType(it, clsTrace).Width)
                e.Origin = New PointF(CSng(it.Xpos), CSng(it.Ypos))
                ' A note keeps its own shape even when it is empty, so only its text appears.
                ' Other items without extrusions get Fallback's shape.
                Dim g = If(it.Shape.nExtrusions > 0 OrElse TypeOf it Is clsNote, it.Shape, Fallback(it))
                AddShape(e, g, If(relative, it.Xpos, 0), If(relative, it.Ypos, 0), Nothing)
            Next
        End Sub

        Private Shared Function NewEnt(ByVal l As List(Of Ent), ByVal code As String, ByVal cpt As Integer, ByVal inst As Integer,
                                       ByVal it As clsBaseComponent, ByVal i As clsInstance) As Ent
            ' An entry counts as filtered when its item, the item's shape or its instance is
            ' filtered out.
            Dim e As New Ent With {.Code = code, .Cpt = cpt, .Inst = inst, .Item = it, .I = i,
                .Filtered = it.IsFilteredOut OrElse it.Shape.IsFilteredOut OrElse (i IsNot Nothing AndAlso i.IsFilteredOut)}
            l.Add(e)
            Return e
        End Function

        ''' <summary>Adds the loops of g moved by (ox, oy), or placed by inst (bottom side mirrored).</summary>
        Private Shared Sub AddShape(ByVal e As Ent, ByVal g As clsBaseGeometry, ByVal ox As Double, ByVal oy As Double, ByVal inst As clsInstance)
            For n = 0 To g.nExtrusions - 1
                Dim pts = Flatten(g.Extrusions(n))
                Dim w(pts.Count - 1) As PointF
                For j = 0 To pts.Count - 1
                    Dim x As Double = pts(j).X, y As Double = pts(j).Y
                    ' Only with an instance are the points placed through it. Otherwise they are
                    ' shifted by (ox, oy) alone.
                    If inst IsNot Nothing Then clsTransform.ToBoardXY(inst, pts(j).X, pts(j).Y, x, y)
                    w(j) = New PointF(CSng(ox + x), CSng(oy + y))
                Next
                ' A loop with no points is dropped, so it cannot affect extents or picking.
                If w.Length > 0 Then e.Loops.Add(w)
            Next
        End Sub

        ''' <summary>The points of a loop with its arcs and circles (angle 360 about the previous point) as short lines.</summary>
        Private Shared Function Flatten(ByVal ex As clsExtrusion) As List(Of PointF)
            Dim r As New List(Of PointF)
            For j = 0 To ex.nPoints - 1
                Dim p = ex.Points(j)
                ' Angle 0 is a straight segment to p. The first point of a loop has no previous
                ' point, so it is always taken as it is.
                If j = 0 OrElse p.Angle = 0 Then
                    r.Add(New PointF(CSng(p.X), CSng(p.Y)))
                    Continue For
                End If
                Dim q = ex.Points(j - 1), cx, cy, sweep As Double, full = Math.Abs(p.Angle) >= 360
                If full Then
                    ' A full circle is centred on the previous point, which is only the centre.
                    ' That point is removed and the circle runs through p.
                    cx = q.X : cy = q.Y : sweep = Math.Sign(p.Angle) * 360 : r.RemoveAt(r.Count - 1)
                Else
                    ' Otherwise the arc runs from q to p, sweeping p.Angle degrees about the
                    ' centre that ArcCentre finds.
                    clsExtrusion.ArcCentre(q.X, q.Y, p.X, p.Y, p.Angle, cx, cy) : sweep = p.Angle
                End If
                Dim rad = Math.Sqrt((p.X - cx) ^ 2 + (p.Y - cy) ^ 2)
                ' A full circle starts at p's angle about the centre, an arc at q's angle, since q
                ' is already in the list.
                Dim a0 = If(full, Math.Atan2(p.Y - cy, p.X - cx), Math.Atan2(q.Y - cy, q.X - cx))
                ' One segment per 10 degrees, with at least 2. A 90° arc gives 9 segments, so s
                ' runs 1 to 9 and adds 9 points. A full circle gives 36 segments and 37 points,
                ' the last repeating the first.
                Dim n = Math.Max(2, CInt(Math.Ceiling(Math.Abs(sweep) / 10)))
                For s = If(full, 0, 1) To n
                    Dim a = a0 + sweep * Math.PI / 180 * s / n
                    r.Add(New PointF(CSng(cx + rad * Math.Cos(a)), CSng(cy + rad * Math.Sin(a))))
                Next
            Next
            Return r
        End Function

        ''' <summary>A shape for items read without one: holes and vias by diameter, pads by size, else a 1 mm square.</summary>
        Private Shared Function Fallback(ByVal it As clsBaseComponent) As clsBaseGeometry
            ' The defaults give a 1 mm square, with the half-sizes w and h of 0.5.
            Dim g As New clsBaseGeometry, w = 0.5, h = 0.5, rot = 0.0
            ' Holes become a circle of their diameter, and vias a circle of the larger of pad and
            ' drill diameter. Round pads and pads with no length become a circle of their width.
            ' Anything that is neither a component nor a pad gets an empty geometry.
            If TypeOf it Is clsHole Then
                g.AddCircle(0, 0, CType(it, clsHole).Diameter / 2)
            ElseIf TypeOf it Is clsVia Then
                g.AddCircle(0, 0, Math.Max(CType(it, clsVia).PadDiameter, CType(it, clsVia).Diameter) / 2)
            ElseIf TypeOf it Is clsPad AndAlso (CType(it, clsPad).Length <= 0 OrElse UCase(CType(it, clsPad).PadType).StartsWith("ROUND")) Then
                g.AddCircle(0, 0, CType(it, clsPad).Width / 2)
            ElseIf Not (TypeOf it Is clsComponent OrElse TypeOf it Is clsPad) Then
                Return g
            End If
            ' Only components and rectangular pads reach the square below.
            If g.nExtrusions > 0 Then Return g
            If TypeOf it Is clsPad Then
                Dim p = CType(it, clsPad)
                w = p.Width / 2 : h = p.Length / 2 : rot = p.Rotation * Math.PI / 180
            End If
            ' The four corners at ±w, ±h are rotated by rot, and the fifth point repeats the first
            ' to close the loop. For a pad 2 wide, 1 long and rotated 90°, the first corner (-1,
            ' -0.5) turns into about (0.5, -1).
            Dim e = g.AddExtrusion(), sx = {-1, 1, 1, -1, -1}, sy = {-1, -1, 1, 1, -1}
            For j = 0 To 4
                e.AddPoint(sx(j) * w * Math.Cos(rot) - sy(j) * h * Math.Sin(rot), sx(j) * w * Math.Sin(rot) + sy(j) * h * Math.Cos(rot))
            Next
            Return g
        End Function

        ''' <summary>Where an instance is drawn: its place, or between its old and new place while animating.</summary>
        Private Function Placed(ByVal inst As clsInstance) As clsInstance
            Dim d As clsLocation = Nothing
            If Not mMoves.TryGetValue(inst, d) Then Return inst
            ' f runs from 1 to 0 as lAnimating counts from Frames down to 0. For example,
            ' lAnimating = 10 gives f = 1 - (1 - 0.4) = 0.4, so the instance is drawn 40% of its
            ' displacement back from its stored place.
            Dim f = 1 - Math.Min(1.0, 1 - lAnimating / Frames)
            ' An instance that changed side flips to its other side halfway through, once f drops
            ' to 0.5.
            Return New clsInstance With {.Xpos = inst.Xpos - d.Xpos * f, .Ypos = inst.Ypos - d.Ypos * f,
                .Rotation = inst.Rotation - d.Rotation * f, .OnTop = If(d.SideChanged AndAlso f > 0.5, Not inst.OnTop, inst.OnTop)}
        End Function

        Private Shared Function LayerName(ByVal it As clsBaseComponent) As String
            If TypeOf it Is clsTrace Then Return CType(it, clsTrace).Layer
            If TypeOf it Is clsPad Then Return CType(it, clsPad).Layer
            If TypeOf it Is clsFilledArea Then Return CType(it, clsFilledArea).Layer
            If TypeOf it Is clsNote Then Return CType(it, clsNote).Layer
            Return Nothing
        End Function

        Private Function FindLayer(ByVal name As String) As clsLayer
            ' Looks in the current data first and then in the shown revision, so a layer named in
            ' both takes the current one's settings.
            For Each d In {mRevs.objECAD, mData}
                For i = 0 To d.nLayers - 1
                    If String.Equals(d.Layers(i).name, name, StringComparison.OrdinalIgnoreCase) Then Return d.Layers(i)
                Next
            Next
            Return Nothing
        End Function

        Private Function LayerVisible(ByVal name As String) As Boolean
            Dim l = If(String.IsNullOrEmpty(name), Nothing, FindLayer(name))
            ' An empty name, or a layer not found, counts as visible.
            Return l Is Nothing OrElse l.visible
        End Function

        Private Function LayerSide(ByVal name As String) As Integer
            Dim l = FindLayer(name)
            If l IsNot Nothing Then
                Select Case l.type
                    Case clsLayer.layerType.cwTopLayer, clsLayer.layerType.TopSilk, clsLayer.layerType.TopSolderMask, clsLayer.layerType.TopPaste : Return 1
                    Case clsLayer.layerType.cwBottomLayer, clsLayer.layerType.BottomSilk, clsLayer.layerType.BottomSolderMask, clsLayer.layerType.BottomPaste : Return 2
                    Case clsLayer.layerType.cwInnerLayer, clsLayer.layerType.cwPlaneLayer, clsLayer.layerType.cwDielectric : Return 0
                End Select
            End If
            ' Unknown layers and layer types not listed above are sided by name: a name containing
            ' "BOT", such as "BottomCopper", means the bottom, and any other name the top.
            Return If(UCase(name).Contains("BOT"), 2, 1)
        End Function

        Private Shared Function IsNear(ByVal e As Ent, ByVal v As View) As Boolean
            ' An entry is near when it belongs to both sides, or when its side is the one facing
            ' the viewer (top in the top view, bottom in the mirrored view).
            Return e.Side = 0 OrElse (e.Side = 1) = v.Top
        End Function

        ''' <summary>The box around the items (Nothing when they have no points).</summary>
        Private Shared Function Extent(ByVal l As IEnumerable(Of Ent)) As RectangleF?
            ' Starts inverted, so when no point is seen x0 stays above x1 and Nothing is returned.
            ' Entries without loops count by their origin.
            Dim x0 = Single.MaxValue, y0 = Single.MaxValue, x1 = Single.MinValue, y1 = Single.MinValue
            For Each e In l
                For Each p In If(e.Loops.Count > 0, e.Loops.SelectMany(Function(a) a), {e.Origin})
                    x0 = Math.Min(x0, p.X) : y0 = Math.Min(y0, p.Y) : x1 = Math.Max(x1, p.X) : y1 = Math.Max(y1, p.Y)
                Next
            Next
            If x0 > x1 Then Return Nothing
            Return RectangleF.FromLTRB(x0, y0, x1, y1)
        End Function

        Private Function AllEntries(ByVal onlyShown As Boolean) As IEnumerable(Of Ent)
            ' Range(LBoard, LNotes + 1) yields the ten drawn layers 0 to 9, and HL is left out.
            Return Enumerable.Range(LBoard, LNotes + 1).Where(Function(k) Not onlyShown OrElse mShow(k)).SelectMany(Function(k) Entries(k, mView))
        End Function

        Private Function IsHighlighted(ByVal e As Ent) As Boolean
            ' A component picked whole marks its item, which lights every instance. A single
            ' picked instance matches only its own entry.
            Return mHL.Contains(e.Item) OrElse (e.I IsNot Nothing AndAlso mHL.Contains(e.I))
        End Function

#End Region

#Region "Painting"

        Private Function ColourOf(ByVal k As Integer, ByVal it As clsBaseComponent) As Color
            Dim key = ColourKey(k)
            ' Components are coloured by their in-house flag, and outlines by their item's Type
            ' used as the key.
            If k = LComps Then key = If(it.InHouseComponent, clsOptions.eCADFeature.InHouseComponent, clsOptions.eCADFeature.Component)
            If k = LOutlines Then key = it.Type
            Dim c As Color
            If Not mColours.TryGetValue(key, c) Then
                Dim r, g, b, t As Byte
                clsOptions.Instance.GetGeometryColour(False, key, r, g, b, t)
                ' t is treated as a transparency percentage with a floor of 40 alpha. t = 30 gives
                ' 255 * 70 \ 100 = 178, and t = 100 gives 0, raised to 40.
                c = Color.FromArgb(Math.Max(40, 255 * (100 - Math.Min(CInt(t), 100)) \ 100), r, g, b)
                mColours(key) = c
            End If
            Return c
        End Function

        ''' <summary>Draws layer k: all items, or only those of one side (1 top, 2 bottom: decals), or with hl
        ''' only the highlighted ones in the highlight colour. Filtered items appear grey with ShowFiltered.</summary>
        Private Sub PaintLayer(ByVal g As Graphics, ByVal v As View, ByVal k As Integer, ByVal onlySide As Integer, ByVal hl As Boolean)
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            For Each e In Entries(k, v)
                ' Filtered entries appear only when ShowFiltered is on, and only in on-screen
                ' passes (onlySide 0). Decals never contain them.
                If e.Filtered AndAlso Not (mFiltered AndAlso onlySide = 0) Then Continue For
                ' In a decal pass (onlySide 1 or 2), entries of side 0 such as inner layers are
                ' left out too.
                If (onlySide <> 0 AndAlso e.Side <> onlySide) OrElse (hl AndAlso Not IsHighlighted(e)) Then Continue For
                ' The highlight colour wins, then semi-transparent grey for filtered entries, then
                ' the option colour.
                Dim c = If(hl, Highlight, If(e.Filtered, Color.FromArgb(128, Color.Gray), ColourOf(k, e.Item)))
                Dim near = IsNear(e, v)
                ' Far-side entries keep a third of their alpha, so items seen through the board
                ' look faint.
                If Not near Then c = Color.FromArgb(c.A \ 3, c)
                Dim pts = e.Loops.Select(Function(lp) lp.Select(Function(p) v.P(p.X, p.Y)).ToArray()).ToList()
                If e.Open Then
                    ' The pen is the trace width in pixels, at least 1. The highlight pen is 4 px
                    ' wider, so it rims the trace beneath it. A 0.25 mm trace at S = 8 is 2 px
                    ' wide and its highlight 6 px.
                    Using pen As New Pen(c, CSng(Math.Max(1, e.Width * v.S) + If(hl, 4, 0))) With {.StartCap = Drawing2D.LineCap.Round,
                            .EndCap = Drawing2D.LineCap.Round, .LineJoin = Drawing2D.LineJoin.Round}
                        For Each lp In pts.Where(Function(a) a.Length > 1)
                            g.DrawLines(pen, lp)
                        Next
                    End Using
                ElseIf pts.Count > 0 Then
                    ' The Alternate fill mode gives even-odd filling, so inner loops show as
                    ' cut-outs. The outline pen is 3 px when highlighting and half alpha on the
                    ' far side.
                    Using path As New Drawing2D.GraphicsPath(Drawing2D.FillMode.Alternate), pen As New Pen(Color.FromArgb(If(near, 255, 128), c), If(hl, 3, 1))
                        For Each lp In pts.Where(Function(a) a.Length > 1)
                            ' A two-point loop becomes a line in the path, so it adds an edge but
                            ' no filled area.
                            If lp.Length > 2 Then path.AddPolygon(lp) Else path.AddLines(lp)
                        Next
                        ' The highlight pass only outlines. Far-side components are outlined but
                        ' not filled, so the near side under them stays visible.
                        If Not hl AndAlso (near OrElse k <> LComps) Then
                            Using br As New SolidBrush(c)
                                g.FillPath(br, path)
                            End Using
                        End If
                        If Not near Then pen.DashStyle = Drawing2D.DashStyle.Dash
                        g.DrawPath(pen, path)
                    End Using
                End If
                If k = LNotes Then
                    Dim n = CType(e.Item, clsNote)
                    ' Text is placed at the note's origin. The angle is negated because screen Y
                    ' points down, and M flips it again in the mirrored view.
                    Label(g, n.Text, v.P(e.Origin.X, e.Origin.Y), CSng(n.TextHeight * v.S), CSng(-n.Rotation * v.M), Color.FromArgb(255, c), False)
                ElseIf k = LComps AndAlso Not hl Then
                    Dim o = v.P(e.Origin.X, e.Origin.Y)
                    If mOrigins Then
                        g.DrawLine(Pens.Red, o.X - 4, o.Y, o.X + 4, o.Y) : g.DrawLine(Pens.Red, o.X, o.Y - 4, o.X, o.Y + 4)
                    End If
                    Dim r = Extent({e})
                    If mRefDes AndAlso r.HasValue Then
                        ' The text size is 40% of the shorter side of the component's extent in
                        ' pixels, capped at 14. A 3x2 mm part at S = 5 gets 4 px, which Label
                        ' skips, and at S = 10 it gets 8 px.
                        Dim px = CSng(Math.Min(14, 0.4 * Math.Min(r.Value.Width, r.Value.Height) * v.S))
                        Label(g, e.I.RefDes, v.P(r.Value.X + r.Value.Width / 2, r.Value.Y + r.Value.Height / 2), px, 0, Color.White, True)
                    End If
                End If
            Next
        End Sub

        Private Shared Sub Label(ByVal g As Graphics, ByVal text As String, ByVal at As PointF, ByVal px As Single, ByVal angle As Single, ByVal c As Color, ByVal centred As Boolean)
            ' Text under 6 px is not drawn, and the font is capped at 400 px.
            If String.IsNullOrEmpty(text) OrElse px < 6 Then Return
            Using f As New Font(FontFamily.GenericSansSerif, Math.Min(px, 400), GraphicsUnit.Pixel), br As New SolidBrush(c),
                  sf As New StringFormat With {.Alignment = If(centred, StringAlignment.Center, StringAlignment.Near),
                                               .LineAlignment = If(centred, StringAlignment.Center, StringAlignment.Far)}
                ' The transform is saved and restored so each label's translation and rotation do
                ' not carry over to later drawing.
                Dim st = g.Save()
                g.TranslateTransform(at.X, at.Y)
                g.RotateTransform(angle)
                g.DrawString(text, f, br, 0, 0, sf)
                g.Restore(st)
            End Using
        End Sub

        ''' <summary>
        ''' Left empty because OnPaint covers the whole client area with mScreen, so erasing first
        ''' would only add flicker.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            e.Graphics.DrawImageUnscaled(mScreen, 0, 0)
            MyBase.OnPaint(e)
        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            MyBase.OnSizeChanged(e)
            If mView Is Nothing Then Return ' called from the base constructor
            ' The bitmaps are recreated at the new size, keeping the seen board area, and every
            ' layer is then repainted into them.
            NewBitmaps()
            RedrawAll()
        End Sub

        ''' <summary>Writes the copper of each side (filled areas, traces, pads; the bottom as seen from below)
        ''' over the board extents to topTracesBMP / bottomTracesBMP, for the CAD decals.</summary>
        Private Sub WriteDecals()
            Dim b = Board()
            ' Without traces it returns before writing, so no decal file is made or updated.
            If b Is Nothing OrElse b.nTraces = 0 Then Return
            Dim r = Extent(Entries(LBoard, mView))
            If Not r.HasValue Then Return
            For side = 1 To 2
                Dim file = If(side = 1, topTracesBMP, bottomTracesBMP)
                If String.IsNullOrEmpty(file) Then Continue For
                Try
                    ' The longer board side becomes 4000 px, at most 10 px per mm. A 100x80 mm
                    ' board gives 10 px/mm and 1000x800 px, and an 800x500 mm board gives 5 px/mm
                    ' and 4000x2500 px. The bottom decal uses the mirrored view.
                    Dim v As New View With {.Top = side = 1, .S = Math.Min(10, 4000 / Math.Max(r.Value.Width, r.Value.Height)),
                        .Cx = r.Value.X + r.Value.Width / 2, .Cy = r.Value.Y + r.Value.Height / 2}
                    v.W = Math.Max(1, CInt(r.Value.Width * v.S)) : v.H = Math.Max(1, CInt(r.Value.Height * v.S))
                    Using bmp As New Bitmap(v.W, v.H), g = Graphics.FromImage(bmp)
                        ' The image starts opaque in the board colour, so only copper of that side
                        ' is drawn over it.
                        g.Clear(Color.FromArgb(255, ColourOf(LBoard, b)))
                        For Each k In {LFilled, LTraces, LPads}
                            PaintLayer(g, v, k, side, False)
                        Next
                        ' The target folder is created first, so Save does not fail on a missing
                        ' directory.
                        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(IO.Path.GetFullPath(file)))
                        bmp.Save(file, Imaging.ImageFormat.Bmp)
                    End Using
                Catch ex As Exception
                    ' no decal then: the CAD build applies only images that exist
                End Try
            Next
        End Sub

#End Region

#Region "View"

        ''' <summary>Board mm to pixels: (Cx, Cy) at the centre, S pixels per mm, X mirrored in the bottom view.</summary>
        Private Class View
            ''' <summary>
            ''' S is pixels per mm. Cx and Cy are the board point shown at the centre, and W and H
            ''' the image size in pixels.
            ''' </summary>
            Public S As Double = 1, Cx, Cy As Double, W, H As Integer, Top As Boolean = True

            ''' <summary>
            ''' The sign applied to X: -1 mirrors the bottom view about the centre.
            ''' </summary>
            Public ReadOnly Property M As Integer
                Get
                    Return If(Top, 1, -1)
                End Get
            End Property

            Public Function P(ByVal x As Double, ByVal y As Double) As PointF
                ' Screen Y grows downward, hence the minus sign. With W = 800, H = 600, S = 2 and
                ' centre (50, 40), board point (60, 40) maps to (420, 300), or to (380, 300) in
                ' the bottom view.
                Return New PointF(CSng(W / 2 + S * M * (x - Cx)), CSng(H / 2 - S * (y - Cy)))
            End Function

            Public Function World(ByVal p As Point) As PointF
                ' The exact inverse of P, used to turn mouse positions into board mm.
                Return New PointF(CSng(Cx + (p.X - W / 2) / (S * M)), CSng(Cy - (p.Y - H / 2) / S))
            End Function

            Public Sub Fit(ByVal r As RectangleF, ByVal share As Double)
                ' The share below 1 leaves a margin. The 0.001 floor keeps a flat or single-point
                ' extent from dividing by zero.
                S = share * Math.Min(W / Math.Max(r.Width, 0.001), H / Math.Max(r.Height, 0.001))
                Cx = r.X + r.Width / 2 : Cy = r.Y + r.Height / 2
            End Sub
        End Class

        ''' <summary>Top view, or the bottom view (mirrored, bottom-side items in front).</summary>
        Public Sub ShowFront(ByVal Top As Boolean)
            ' Only the side changes. Centre and scale stay, so the same area is shown mirrored.
            mView.Top = Top
            RedrawAll()
            RaiseEvent BoardSideChanged(Top)
        End Sub

        Public Sub ZoomExtents()
            Dim r = Extent(Entries(LBoard, mView))
            ' A board without an outline is fitted to all items, hidden layers included.
            If Not r.HasValue Then r = Extent(AllEntries(False))
            If r.HasValue Then mView.Fit(r.Value, 0.95)
            RedrawAll()
        End Sub

        ''' <summary>Fits the highlighted items (at least 5 mm across).</summary>
        Public Sub ZoomToSelection()
            If mHL.Count = 0 Then Return
            Dim r = Extent(AllEntries(True).Where(AddressOf IsHighlighted))
            If Not r.HasValue Then Return
            Dim a = r.Value
            ' Each side grows by half the shortfall to 5 mm. A 2x8 mm selection grows by 1.5 on
            ' the left and right to 5x8, and is then fitted to 80% of the view.
            a.Inflate(CSng(Math.Max(0, 5 - a.Width) / 2), CSng(Math.Max(0, 5 - a.Height) / 2))
            mView.Fit(a, 0.8)
            RedrawAll()
        End Sub

        ''' <summary>Activate: drag a rectangle with the left button to zoom to it; else back to picking.</summary>
        Public Sub ZoomWindow(ByVal Activate As Boolean)
            SetMode(If(Activate, 3, 0))
        End Sub

        ''' <summary>Activate: dragging up zooms in, down zooms out.</summary>
        Public Sub ZoomView(ByVal Activate As Boolean)
            SetMode(If(Activate, 2, 0))
        End Sub

        Public Sub PanView(ByVal Activate As Boolean)
            SetMode(If(Activate, 1, 0))
        End Sub

        Private Sub SetMode(ByVal mode As Integer)
            mMode = CByte(mode)
            ' The mode also indexes ModeCursors, so it must stay between 0 and 3.
            Cursor = ModeCursors(mode)
            RaiseEvent PanModeChanged(mMode)
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            ' Only the left button starts a drag, and mLast is reset so the first move does not
            ' jump.
            If e.Button = MouseButtons.Left Then mDown = e.Location : mLast = e.Location
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If Not mDown.HasValue Then Return
            Select Case mMode
                Case 1
                    ' The centre moves against the drag so the board follows the mouse. Dividing
                    ' by M reverses X in the mirrored view.
                    mView.Cx -= (e.X - mLast.X) / (mView.S * mView.M) : mView.Cy += (e.Y - mLast.Y) / mView.S
                    RedrawAll()
                Case 2
                    ' Dragging up 100 px multiplies the scale by e (about 2.7), and dragging down
                    ' divides it. The centre stays fixed, so zooming is about the middle of the
                    ' view.
                    mView.S *= Math.Exp((mLast.Y - e.Y) / 100)
                    RedrawAll()
                Case 3
                    ' Normalised so a drag in any direction gives a positive rectangle.
                    mBand = Rectangle.FromLTRB(Math.Min(mDown.Value.X, e.X), Math.Min(mDown.Value.Y, e.Y), Math.Max(mDown.Value.X, e.X), Math.Max(mDown.Value.Y, e.Y))
                    PutPreviewOnScreen()
            End Select
            mLast = e.Location
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If Not mDown.HasValue Then Return
            Dim d = mDown.Value
            mDown = Nothing
            If mMode = 3 Then
                mBand = Rectangle.Empty
                ' A band under 4 px in either direction counts as cancelled: the band is cleared
                ' and the mode is kept.
                If Math.Abs(e.X - d.X) > 3 AndAlso Math.Abs(e.Y - d.Y) > 3 Then
                    Dim a = mView.World(d), b = mView.World(e.Location)
                    ' Both corners are taken to board mm and fitted with no margin. The smaller
                    ' scale of the two axes keeps the whole rectangle in view. The mode then
                    ' returns to picking.
                    mView.Fit(RectangleF.FromLTRB(Math.Min(a.X, b.X), Math.Min(a.Y, b.Y), Math.Max(a.X, b.X), Math.Max(a.Y, b.Y)), 1)
                    RedrawAll()
                    SetMode(0)
                Else
                    PutPreviewOnScreen()
                End If
            ElseIf mMode = 0 AndAlso Math.Abs(e.X - d.X) + Math.Abs(e.Y - d.Y) < 4 Then
                Pick(e.Location, (ModifierKeys And Keys.Control) <> 0)
            End If
        End Sub

#End Region

#Region "Selection"

        ''' <summary>Selects the item under p (within SelectionFilter) into the set's selection list; Ctrl adds to it.</summary>
        Private Sub Pick(ByVal p As Point, ByVal add As Boolean)
            If mRevs Is Nothing Then Return
            ' The tolerance is 3 px expressed in mm, for example 0.3 mm at S = 10.
            Dim w = mView.World(p), tol = 3 / mView.S, hit As Ent = Nothing
            For Each k In PickOrder
                If Not mShow(k) OrElse (SelectionFilter And PickFlag(k)) = 0 Then Continue For
                Dim l = Entries(k, mView)
                ' Scanned backward because Entries puts near items last, so the item drawn on top
                ' is found first.
                For i = l.Count - 1 To 0 Step -1
                    ' Filtered entries can be hit only while ShowFiltered draws them.
                    If (mFiltered OrElse Not l(i).Filtered) AndAlso Hits(l(i), w, tol) Then hit = l(i) : Exit For
                Next
                If hit IsNot Nothing Then Exit For
            Next
            ' A plain click clears the list even when nothing is hit, so clicking empty board
            ' deselects. Ctrl keeps the list and adds to it.
            If Not add Then mRevs.ClearSelectedItems()
            If hit IsNot Nothing Then mRevs.AddSelectedItem(mRev, hit.Code, hit.Cpt, hit.Inst, 0)
            ' The highlight is rebuilt from the set's list, so it shows what the list now holds.
            HighlightEntity()
            RaiseEvent uMouseClick()
        End Sub

        ''' <summary>Inside a closed item (even-odd over its loops, so cut-outs are outside) or within
        ''' tol of its lines; a trace within half its width of the centreline.</summary>
        Private Shared Function Hits(ByVal e As Ent, ByVal p As PointF, ByVal tol As Double) As Boolean
            Dim inside = False
            For Each lp In e.Loops
                ' Open traces start at 1 so no closing segment joins their last point back to
                ' their first.
                For n = If(e.Open, 1, 0) To lp.Length - 1
                    Dim a = lp(If(n = 0, lp.Length - 1, n - 1)), b = lp(n)
                    Dim dx = b.X - a.X, dy = b.Y - a.Y, l2 = dx * dx + dy * dy
                    ' t is the projection of p onto segment ab, clamped to its ends. A zero-length
                    ' segment uses its start point.
                    Dim t = If(l2 = 0, 0, Math.Max(0, Math.Min(1, ((p.X - a.X) * dx + (p.Y - a.Y) * dy) / l2)))
                    ' A trace of width 0.5 mm with tol 0.3 is hit within 0.55 mm of its
                    ' centreline. Closed shapes are hit within tol of any edge.
                    If Math.Sqrt((p.X - a.X - t * dx) ^ 2 + (p.Y - a.Y - t * dy) ^ 2) <= If(e.Open, e.Width / 2, 0) + tol Then Return True
                    ' An even-odd ray cast: each edge crossing p's horizontal line to the right of
                    ' p toggles inside. dy cannot be 0 here, because the first test needs a and b
                    ' on opposite sides of p.Y.
                    If (a.Y > p.Y) <> (b.Y > p.Y) AndAlso p.X < dx * (p.Y - a.Y) / dy + a.X Then inside = Not inside
                Next
            Next
            ' An open item counts only as a near-line hit, which returns above.
            Return inside AndAlso Not e.Open
        End Function

        ''' <summary>Highlights what the set's selection list holds on the revision shown.</summary>
        Public Sub HighlightEntity()
            ' Reloads the selection from the set's list before repainting the overlay.
            LoadSelection()
            DrawHighlight()
            PutPreviewOnScreen()
        End Sub

        ''' <summary>Highlights the component instance with this reference designator.</summary>
        Public Sub HighlightEntity(ByVal RefDes As String)
            ' Leaves the set's selection list untouched and replaces the highlight with every
            ' instance whose designator matches, ignoring case.
            mHL.Clear() : mSelected.Clear()
            Dim b = Board()
            ' With no board the bound is -1, so nothing is marked.
            For i = 0 To If(b Is Nothing, 0, b.nComponents) - 1
                For Each inst In If(b.Components(i).Instances, New clsInstance() {})
                    If String.Equals(inst.RefDes, RefDes, StringComparison.OrdinalIgnoreCase) Then Mark(inst, b.Components(i))
                Next
            Next
            DrawHighlight()
            PutPreviewOnScreen()
        End Sub

        Public Sub ClearSelectedInstances()
            mSelected.Clear() : mHL.Clear()
            DrawHighlight()
            PutPreviewOnScreen()
        End Sub

        Private Sub Mark(ByVal o As Object, ByVal it As clsBaseComponent)
            mHL.Add(o)
            ' An instance maps to its own item. A whole item maps each of its instances, and none
            ' when it has no instances.
            If TypeOf o Is clsInstance Then
                mSelected(CType(o, clsInstance)) = it
            Else
                For Each inst In If(it.Instances, New clsInstance() {})
                    mSelected(inst) = it
                Next
            End If
        End Sub

        ''' <summary>mHL and SelectedInstances from the selection list: node code, 1-based item (0 = all of
        ''' the node) and instance (0 = every instance of the item).</summary>
        Private Sub LoadSelection()
            ' Both are rebuilt from scratch, so entries for other revisions or removed items leave
            ' nothing behind.
            mHL.Clear() : mSelected.Clear()
            Dim b = Board()
            If b Is Nothing Then Return
            For s = 0 To mRevs.nSelectedItems - 1
                Dim sel = mRevs.SelectedItems(s)
                ' Values below 1 count as 1, so revision 0 and 1 both mean the current data. Only
                ' entries for the shown revision are used.
                If Math.Max(sel.revisionID, 1) <> Math.Max(mRev, 1) Then Continue For
                Dim code = UCase(sel.nodeType)
                ' "BO" and "BD" both name the board itself. Other codes come from ItemsOf.
                Dim list As clsBaseComponent() = If(code = "BO" OrElse code = "BD", {b}, ItemsOf(b, code))
                For i = 0 To If(list Is Nothing, 0, list.Length) - 1
                    ' cptID 0 marks every item of the node. Otherwise only the 1-based item cptID
                    ' is marked.
                    If sel.cptID > 0 AndAlso i <> sel.cptID - 1 Then Continue For
                    Dim it = list(i)
                    ' An instance number is used only for components and only when it is in range.
                    ' Otherwise the whole item is marked.
                    If sel.instID > 0 AndAlso TypeOf it Is clsComponent AndAlso sel.instID <= it.nInstances Then
                        Mark(it.Instances(sel.instID - 1), it)
                    Else
                        Mark(it, it)
                    End If
                Next
            Next
        End Sub

#End Region

#Region "Toggles"

        Public Sub ShowComponents(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)
            Toggle(LComps, Show, RefreshPreview)
        End Sub

        Public Sub ShowNonPlatedHoles(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)
            Toggle(LNPTH, Show, RefreshPreview)
        End Sub

        Public Sub ShowPlatedHoles(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)
            Toggle(LPTH, Show, RefreshPreview)
        End Sub

        Public Sub ShowTraces(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)
            Toggle(LTraces, Show, RefreshPreview)
        End Sub

        Public Sub ShowPads(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)
            Toggle(LPads, Show, RefreshPreview)
        End Sub

        Public Sub ShowFilledAreas(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)
            Toggle(LFilled, Show, RefreshPreview)
        End Sub

        ''' <summary>Keep-outs, keep-ins, component groups and other outlines.</summary>
        Public Sub ShowOutlines(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)
            Toggle(LOutlines, Show, RefreshPreview)
        End Sub

        Public Sub ShowAnnotations(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)
            Toggle(LNotes, Show, RefreshPreview)
        End Sub

        Public Sub ShowVias(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)
            Toggle(LVias, Show, RefreshPreview)
        End Sub

        Public Sub ShowOrigins(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)
            mOrigins = Show
            ' Origin marks are painted by the component layer, so that layer is redrawn with its
            ' visibility unchanged.
            Toggle(LComps, mShow(LComps), RefreshPreview)
        End Sub

        Public Sub ShowRefDes(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)
            mRefDes = Show
            ' Designators are painted by the component layer too, so it is redrawn with its
            ' visibility unchanged.
            Toggle(LComps, mShow(LComps), RefreshPreview)
        End Sub

        ''' <summary>Filtered-out items drawn grey (and pickable), or left out.</summary>
        Public Sub ShowFiltered(ByVal Show As Boolean, ByVal RefreshPreview As Boolean)
            mFiltered = Show
            ' Filtering affects every layer and picking, so all layers are redrawn.
            If RefreshPreview Then RedrawAll()
        End Sub

        Private Sub Toggle(ByVal k As Integer, ByVal show As Boolean, ByVal refresh As Boolean)
            mShow(k) = show
            ' Without refresh the flag is only stored, and the next DrawLayer or RedrawAll uses
            ' it.
            If refresh Then DrawLayer(k) : PutPreviewOnScreen()
        End Sub

#End Region

#Region "Animation and printing"

        ''' <summary>Shows DisplayedRevision and slides its moved component instances from their old
        ''' place to the new one; False when it has no move.</summary>
        Public Function Animate() As Boolean
            If mRevs Is Nothing Then Return False
            ' The revision is switched only when it differs, with 0 and 1 counting as the same.
            ' ShowPreview keeps the view, because the set is the same.
            If Math.Max(DisplayedRevision, 1) <> Math.Max(mRev, 1) Then ShowPreview(mRevs, DisplayedRevision)
            mMoves.Clear()
            Dim b = Board()
            For i = 0 To b.nComponents - 1
                For Each inst In If(b.Components(i).Instances, New clsInstance() {})
                    ' Only instances flagged Changed that carry a dLocation slide.
                    If (inst.Changed And clsInstance.InstanceChanged.Changed) <> 0 AndAlso inst.dLocation IsNot Nothing Then mMoves(inst) = inst.dLocation
                Next
            Next
            If mMoves.Count = 0 Then Return False
            ' Starting at Frames gives f = 1 in Placed, so the first frame shows the old places.
            lAnimating = Frames
            ' Only the component layer changes between frames, so it alone is repainted, with the
            ' overlay following through mHLStale.
            DrawLayer(LComps)
            PutPreviewOnScreen()
            mTimer.Start()
            Return True
        End Function

        Private Sub mTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mTimer.Tick
            If lAnimating > 0 Then lAnimating -= 1
            ' At zero the moves are cleared, so the last frame draws every instance at its stored
            ' place.
            If lAnimating <= 0 Then mTimer.Stop() : lAnimating = 0 : mMoves.Clear()
            DrawLayer(LComps)
            PutPreviewOnScreen()
        End Sub

        Public Sub ShowPageSetup()
            ' The settings are kept in mPrint, which printing and both preview paths share.
            Using d As New PageSetupDialog With {.Document = mPrint}
                d.ShowDialog(Me)
            End Using
        End Sub

        ''' <summary>Prints the current view after the print dialog; False when printing failed.</summary>
        Public Function PrintImage() As Boolean
            ' Cancelling the dialog still returns True. Only an exception gives False.
            Return Attempt(Sub()
                               Using d As New PrintDialog With {.Document = mPrint}
                                   If d.ShowDialog(Me) = DialogResult.OK Then mPrint.Print()
                               End Using
                           End Sub)
        End Function

        Public Function ShowPrintPreview() As Boolean
            Return Attempt(Sub()
                               If Printing.PrinterSettings.InstalledPrinters.Count > 0 Then
                                   ' The standard preview draws its pages through
                                   ' mPrint_PrintPage.
                                   Using d As New PrintPreviewDialog With {.Document = mPrint}
                                       d.ShowDialog(Me)
                                   End Using
                                   Return
                               End If
                               ' Mono previews only through an installed printer: without one the page
                               ' (A4 at 100 dpi, 1 inch margins) is drawn here and shown as it is.
                               Using page As New Bitmap(827, 1169), g = Graphics.FromImage(page),
                                     f As New Form With {.Text = "Print preview", .ClientSize = New Size(425, 600), .ShowInTaskbar = False}
                                   g.Clear(Color.White)
                                   ' The margin rectangle lies 100 px in from each edge, one inch
                                   ' at 100 dpi, inside the 827x1169 page.
                                   mPrint_PrintPage(mPrint, New Printing.PrintPageEventArgs(g, New Rectangle(100, 100, 627, 969), New Rectangle(0, 0, 827, 1169), Nothing))
                                   ' The page image is zoomed to fit the 425x600 window.
                                   f.Controls.Add(New PictureBox With {.Dock = DockStyle.Fill, .Image = page, .SizeMode = PictureBoxSizeMode.Zoom, .BackColor = SystemColors.AppWorkspace})
                                   f.ShowDialog(Me)
                               End Using
                           End Sub)
        End Function

        Private Shared Function Attempt(ByVal a As Action) As Boolean
            Try
                a()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>The current view scaled into the page margins.</summary>
        Private Sub mPrint_PrintPage(ByVal sender As Object, ByVal e As Printing.PrintPageEventArgs) Handles mPrint.PrintPage
            ' f fits the on-screen view into the margins, keeping its aspect. An 800x600 view in
            ' 650x900 margins gives f = min(0.8125, 1.5) = 0.8125, or 650x487.
            Dim m = e.MarginBounds, f = Math.Min(m.Width / mView.W, m.Height / mView.H)
            ' Same centre and side, with the scale multiplied by f, so the printed area matches
            ' the screen.
            Dim v As New View With {.Top = mView.Top, .S = mView.S * f, .Cx = mView.Cx, .Cy = mView.Cy, .W = CInt(mView.W * f), .H = CInt(mView.H * f)}
            e.Graphics.TranslateTransform(m.X, m.Y)
            ' Clipped to the scaled view, so drawing that would fall off-screen does not spill
            ' over the page.
            e.Graphics.SetClip(New Rectangle(0, 0, v.W, v.H))
            ' Painted straight onto the page rather than from the layer bitmaps, with the
            ' highlight drawn over it when there is one.
            Render(e.Graphics, v, False)
            If mHL.Count > 0 Then Render(e.Graphics, v, True)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                mTimer.Dispose() : mPrint.Dispose()
                ' Every layer bitmap and the screen bitmap are released.
                For Each b In mLayers.Concat({mScreen})
                    b.Dispose()
                Next
            End If
            MyBase.Dispose(disposing)
        End Sub

#End Region

    End Class

End Namespace
