' Collects the loaded ECAD revision's boards, board-0 components and, optionally, board-0 keep-in,
' keep-out and outline records into one array and passes it to the CAD interface to build an
' assembly. It also holds the main form's closing and ribbon handlers, a four-slot recent-files
' list and a list view comparer. On closing, the window geometry and any changed quick access
' toolbar layout are saved before pop-ups and handlers are cleared. The recent-files list loads
' its slots from My.Settings, and every add or remove writes all slots back. The comparer splits
' each cell into a text prefix and a trailing number, so names such as "R2" sort before "R10".
#Region " Imports "
Imports cwUDTDEF
Imports cwUDTDEF.modCWUDTDEF
Imports cwOPTDEF
Imports cwOPTDEF.modCWOPT
Imports cwDatabase.modDB
Imports cwUDTIDF.modIDF
Imports cwUDTIDF4.modIDF4
Imports cwUDTTreeCtl.modTree
Imports cwLanguage.modLanguage
Imports swCADFunc
Imports swCADFunc.modSWFunc
Imports cwFilterCtl.modFiltCtl
Imports DevComponents.DotNetBar
Imports cwPreviewCtl.modPrevCtl
Imports cwEDMDUDT.modEDMDUDT
Imports cwUDTPADS.modPADS
Imports cwPropertiesCtl.modPropCtl
#End Region

Partial Public Class frmCWMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

#Region " Delegates "
    Delegate Sub ProcessMessageDelegate(ByVal item As Object)
#End Region

#Region " Private Member Variables "
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Each candidate record is kept only when it is not filtered out and the file at its CADPath
    ''' exists. Records that fail either test are skipped silently. The result is whatever
    ''' AddComponentsToAssembly returns, or True when nothing qualified.
    ''' </summary>
    Private Function AddComponentsToAssemblyFromAPI() As Boolean

        ' This array stays Nothing until the first record qualifies, and the test near the end
        ' depends on that to tell "nothing to add" apart from a real list.
        Dim arrComps() As clsBaseComponent = Nothing
        ' This is both the number of collected records and the next free index. Each ReDim
        ' Preserve grows the array by exactly one slot before the record is stored at this index.
        Dim nComps As Integer = 0
        ' This counts every record visited, including skipped ones, so it can be larger than
        ' nComps.
        Dim nComponents As Integer = 0
        Dim lIndex As Integer = 0
        ' The sum covers the board count plus four of board 0's lists only. The other keep-out and
        ' outline lists walked below are not included. For example, 1 board, 50 components, 2
        ' component keep-outs, 3 route keep-outs and 1 route keep-in give 57.
        Dim nTotal As Integer = (objRevisions.objECAD.nBoards + _
                                 objRevisions.objECAD.Boards(0).nComponents + _
                                 objRevisions.objECAD.Boards(0).nCompKeepOuts + _
                                 objRevisions.objECAD.Boards(0).nRouteKeepOuts + _
                                 objRevisions.objECAD.Boards(0).nRouteKeepIns)


        ' Boards are walked across every index, but all later loops read only Boards(0).
        For lIndex = 0 To objRevisions.objECAD.nBoards - 1
            If objRevisions.objECAD.Boards(lIndex).IsFilteredOut = False Then

                If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(lIndex).CADPath) Then

                    'Update number remaining to process
                    ReDim Preserve arrComps(nComps)
                    arrComps(nComps) = objRevisions.objECAD.Boards(lIndex)
                    nComps += 1
                End If
            End If

            'Update number remaining to process
            nComponents += 1

        Next lIndex

        ' Only the first board's components are considered here.
        For lIndex = 0 To objRevisions.objECAD.Boards(0).nComponents - 1

            ' Zero-height components are skipped unless the ZeroHeightComponents option is on.
            ' VB's And evaluates both sides. The GoTo bypasses the filter and file checks but
            ' still reaches the visit counter below.
            If ((objRevisions.objECAD.Boards(0).Components(lIndex).Height = 0) And (clsOptions.Instance.ZeroHeightComponents = False)) Then GoTo SkipComponent

            If objRevisions.objECAD.Boards(0).Components(lIndex).IsFilteredOut = False Then

                If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(0).Components(lIndex).CADPath) Then

                    'Update number remaining to process
                    ReDim Preserve arrComps(nComps)
                    arrComps(nComps) = objRevisions.objECAD.Boards(0).Components(lIndex)
                    nComps += 1

                End If
            End If

' This is the jump target for skipped zero-height components, so they are still counted as
' visited.
SkipComponent:
            'Update number remaining to process
            nComponents += 1

        Next lIndex

        ' When keep-outs are to become features, this whole block is skipped. That includes
        ' keep-ins and OtherOutlines, so none of them reach the assembly array through this
        ' method.
        If clsOptions.Instance.KeepoutsAsFeatures = False Then

            ''Get keepins
            For lIndex = 0 To objRevisions.objECAD.Boards(0).nRouteKeepIns - 1
                If objRevisions.objECAD.Boards(0).RouteKeepIns(lIndex).IsFilteredOut = False Then

                    If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(0).RouteKeepIns(lIndex).CADPath) Then
                        'Update number remaining to process
                        ReDim Preserve arrComps(nComps)
                        arrComps(nComps) = objRevisions.objECAD.Boards(0).RouteKeepIns(lIndex)
                        nComps += 1
                    End If

                End If
                'Update number remaining to process
                nComponents += 1

            Next lIndex

            ' The loop order fixes the array order after boards and components: route keep-ins,
            ' component keep-ins, route keep-outs, component keep-outs, via, trace, test point,
            ' silk, hole, other outlines, then soldermask.
            For lIndex = 0 To objRevisions.objECAD.Boards(0).nCompKeepIns - 1

                If objRevisions.objECAD.Boards(0).CompKeepIns(lIndex).IsFilteredOut = False Then

                    If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(0).CompKeepIns(lIndex).CADPath) Then
                        'Update number remaining to process
                        ReDim Preserve arrComps(nComps)
                        arrComps(nComps) = objRevisions.objECAD.Boards(0).CompKeepIns(lIndex)
                        nComps += 1
                    End If
                End If
                'Update number remaining to process
                nComponents += 1

            Next lIndex

            For lIndex = 0 To objRevisions.objECAD.Boards(0).nRouteKeepOuts - 1

                If objRevisions.objECAD.Boards(0).RouteKeepOuts(lIndex).IsFilteredOut = False Then

                    If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(0).RouteKeepOuts(lIndex).CADPath) Then
                        'Update number remaining to process
                        ReDim Preserve arrComps(nComps)
                        arrComps(nComps) = objRevisions.objECAD.Boards(0).RouteKeepOuts(lIndex)
                        nComps += 1
                    End If
                End If
                'Update number remaining to process
                nComponents += 1

            Next lIndex

            For lIndex = 0 To objRevisions.objECAD.Boards(0).nCompKeepOuts - 1

                If objRevisions.objECAD.Boards(0).CompKeepOuts(lIndex).IsFilteredOut = False Then

                    If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(0).CompKeepOuts(lIndex).CADPath) Then
                        'Update number remaining to process
                        ReDim Preserve arrComps(nComps)
                        arrComps(nComps) = objRevisions.objECAD.Boards(0).CompKeepOuts(lIndex)
                        nComps += 1
                    End If
                End If
                'Update number remaining to process
                nComponents += 1

            Next lIndex

            For lIndex = 0 To objRevisions.objECAD.Boards(0).nViaKeepOuts - 1

                If objRevisions.objECAD.Boards(0).ViaKeepOuts(lIndex).IsFilteredOut = False Then

                    If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(0).ViaKeepOuts(lIndex).CADPath) Then
                        'Update number remaining to process
                        ReDim Preserve arrComps(nComps)
                        arrComps(nComps) = objRevisions.objECAD.Boards(0).ViaKeepOuts(lIndex)
                        nComps += 1
                    End If
                End If
                'Update number remaining to process
                nComponents += 1

            Next lIndex

            For lIndex = 0 To objRevisions.objECAD.Boards(0).nTraceKeepOuts - 1

                If objRevisions.objECAD.Boards(0).TraceKeepOuts(lIndex).IsFilteredOut = False Then

                    If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(0).TraceKeepOuts(lIndex).CADPath) Then
                        'Update number remaining to process
                        ReDim Preserve arrComps(nComps)
                        arrComps(nComps) = objRevisions.objECAD.Boards(0).TraceKeepOuts(lIndex)
                        nComps += 1
                    End If
                End If
                'Update number remaining to process
                nComponents += 1

            Next lIndex

            For lIndex = 0 To objRevisions.objECAD.Boards(0).nTestPKeepOuts - 1

                If objRevisions.objECAD.Boards(0).TestPKeepOuts(lIndex).IsFilteredOut = False Then

                    If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(0).TestPKeepOuts(lIndex).CADPath) Then
                        'Update number remaining to process
                        ReDim Preserve arrComps(nComps)
                        arrComps(nComps) = objRevisions.objECAD.Boards(0).TestPKeepOuts(lIndex)
                        nComps += 1
                    End If
                End If
                'Update number remaining to process
                nComponents += 1

            Next lIndex

            For lIndex = 0 To objRevisions.objECAD.Boards(0).nSilkKeepOuts - 1

                If objRevisions.objECAD.Boards(0).SilkKeepOuts(lIndex).IsFilteredOut = False Then

                    If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(0).SilkKeepOuts(lIndex).CADPath) Then
                        'Update number remaining to process
                        ReDim Preserve arrComps(nComps)
                        arrComps(nComps) = objRevisions.objECAD.Boards(0).SilkKeepOuts(lIndex)
                        nComps += 1
                    End If
                End If
                'Update number remaining to process
                nComponents += 1

            Next lIndex

            For lIndex = 0 To objRevisions.objECAD.Boards(0).nHoleKeepOuts - 1

                If objRevisions.objECAD.Boards(0).HoleKeepOuts(lIndex).IsFilteredOut = False Then

                    If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(0).HoleKeepOuts(lIndex).CADPath) Then
                        'Update number remaining to process
                        ReDim Preserve arrComps(nComps)
                        arrComps(nComps) = objRevisions.objECAD.Boards(0).HoleKeepOuts(lIndex)
                        nComps += 1
                    End If
                End If
                'Update number remaining to process
                nComponents += 1

            Next lIndex

            ' Other outlines are gated by the same KeepoutsAsFeatures option as the keep-outs,
            ' even though they are not keep-outs.
            For lIndex = 0 To objRevisions.objECAD.Boards(0).nOtherOutlines - 1

                If objRevisions.objECAD.Boards(0).OtherOutlines(lIndex).IsFilteredOut = False Then

                    If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(0).OtherOutlines(lIndex).CADPath) Then
                        'Update number remaining to process
                        ReDim Preserve arrComps(nComps)
                        arrComps(nComps) = objRevisions.objECAD.Boards(0).OtherOutlines(lIndex)
                        nComps += 1
                    End If
                End If
                'Update number remaining to process
                nComponents += 1

            Next lIndex

            For lIndex = 0 To objRevisions.objECAD.Boards(0).nSoldermaskKeepOuts - 1

                If objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(lIndex).IsFilteredOut = False Then

                    If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(lIndex).CADPath) Then
                        'Update number remaining to process
                        ReDim Preserve arrComps(nComps)
                        arrComps(nComps) = objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(lIndex)
                        nComps += 1
                    End If
                End If
                'Update number remaining to process
                nComponents += 1
            Next lIndex
        End If

        ' A non-Nothing array always holds at least one record, because it is only created by the
        ' first ReDim.
        If Not (arrComps Is Nothing) Then
            ' The collected records are passed with the revision's source application name and
            ' ECAD file path. The three Boolean arguments are fixed in this call.
            Return objCADInterface.AddComponentsToAssembly(arrComps, objRevisions.SourceAppName, True, objRevisions.ECADFilePath, False, False)
        Else
            'No board files or components, so just return 
            Return True
        End If

    End Function

#End Region

#Region " Private Methods "
    ''' <summary>
    ''' Settings are persisted only when the close was not cancelled by an earlier handler.
    ''' </summary>
    Private Sub frmCWMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If e.Cancel = False Then

            ''Save the current window's dimensions and position
            My.Settings.frmWidth = Me.Width
            My.Settings.frmHeight = Me.Height
            My.Settings.frmLocX = Me.Location.X
            My.Settings.frmLocY = Me.Location.Y

            ' The stored QAT layout is overwritten only when the ribbon reports a change, so an
            ' untouched toolbar keeps whatever layout was saved before.
            If RibbonMain.QatLayoutChanged = True Then
                My.Settings.QATLayout = RibbonMain.QatLayout
            End If

            ' Settings are written before ClearPopUps and RemoveHandlers run, so a failure in
            ' either of those still leaves the window geometry saved.
            My.Settings.Save()

            ClearPopUps()
            RemoveHandlers()

        End If

    End Sub

    ''' <summary>
    ''' Closing this bar sets the same help topic value as closing barFilters.
    ''' </summary>
    Private Sub barProperties_Closing(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.BarClosingEventArgs) Handles barProperties.Closing
        'Updates the Help ID so help comes up properly
        HelpID = 50
    End Sub

    Private Sub barFilters_Closing(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.BarClosingEventArgs) Handles barFilters.Closing
        'Updates the Help ID so help comes up properly
        HelpID = 50
    End Sub

    Private Sub rbTabPreview_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbTabPreview.Click
        'Updates the Help ID so help comes up properly
        HelpID = 71

        ' The flag is cleared after the first refresh, so later clicks on this tab only change the
        ' help ID.
        If isPreviewTabClickedFirstTime Then
            'when user clicks on the preview tab the first time refresh the preview window 
            'to bottom scroll bar size is not changed 
            RefreshMainForm()
            isPreviewTabClickedFirstTime = False
        End If

    End Sub

    Private Sub rbTabChanges_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbTabChanges.Click
        'Updates the Help ID so help comes up properly
        HelpID = 467

        ' This follows the same one-time refresh pattern as the preview tab, but uses its own
        ' flag.
        If isEDMDTabClickedFirstTime Then
            'when user clicks on the edmd tab the first time refresh the edmd window 
            'to bottom scroll bar size is not changed 
            RefreshMainForm()
            isEDMDTabClickedFirstTime = False
        End If
    End Sub

    Private Sub rbTabTools_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbTabTools.Click
        'Updates the Help ID so help comes up properly
        HelpID = 70
    End Sub

    ''' <summary>
    ''' sender is typed Object, so Checked is resolved late-bound at run time. The toggle happens
    ''' before SetPreviewSelectionFilter, so the filter reads the new state.
    ''' </summary>
    Private Sub btnSelComps_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSelComps.Click

        'switch between bitmaps
        sender.Checked = Not sender.Checked

        SetPreviewSelectionFilter()

    End Sub

    ''' <summary>
    ''' Each selection button below uses the same pattern: flip its own checked state, then rebuild
    ''' the preview selection filter.
    ''' </summary>
    Private Sub btnSelNPTH_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSelNPTH.Click
        sender.Checked = Not sender.Checked

        SetPreviewSelectionFilter()
    End Sub

    Private Sub btnSelPTH_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSelPTH.Click
        sender.Checked = Not sender.Checked

        SetPreviewSelectionFilter()
    End Sub

    Private Sub btnSelTraces_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSelTraces.Click
        sender.Checked = Not sender.Checked

        SetPreviewSelectionFilter()
    End Sub

    Private Sub btnSelPads_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSelPads.Click
        sender.Checked = Not sender.Checked

        SetPreviewSelectionFilter()
    End Sub

    Private Sub btnSelFilledAreas_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSelFilledAreas.Click
        sender.Checked = Not sender.Checked

        SetPreviewSelectionFilter()
    End Sub

    Private Sub btnSelVias_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSelVias.Click
        sender.Checked = Not sender.Checked

        SetPreviewSelectionFilter()
    End Sub

    ''' <summary>
    ''' SaveProperties is called with Nothing whenever a properties dock tab is closing.
    ''' </summary>
    Private Sub barProperties_DockTabClosing(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.DockTabClosingEventArgs) Handles barProperties.DockTabClosing

        SaveProperties(Nothing)

    End Sub


#End Region

    ''' <summary>
    ''' The keep-outs button follows the same toggle-then-rebuild pattern as the other selection
    ''' buttons.
    ''' </summary>
    Private Sub btnSelKeepouts_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSelKeepouts.Click
        sender.Checked = Not sender.Checked

        SetPreviewSelectionFilter()
    End Sub

End Class

#Region " Class clsMRU "
''' <summary>
''' Four fixed slots each pair a display name with a full path. Slot 1 is the most recent, and the
''' slot order is the recency order.
''' </summary>
Public Class clsMRU

#Region " Properties "
    Public MRU1Name As String
    Public MRU1Path As String
    Public MRU2Name As String
    Public MRU2Path As String
    Public MRU3Name As String
    Public MRU3Path As String
    Public MRU4Name As String
    Public MRU4Path As String

#End Region

#Region " Constructors "
    ''' <summary>
    ''' The slots are seeded from the stored settings, so a new instance reflects the last saved
    ''' list.
    ''' </summary>
    Public Sub New()

        MRU1Name = My.Settings.MRU1Name
        MRU1Path = My.Settings.MRU1Path
        MRU2Name = My.Settings.MRU2Name
        MRU2Path = My.Settings.MRU2Path
        MRU3Name = My.Settings.MRU3Name
        MRU3Path = My.Settings.MRU3Path
        MRU4Name = My.Settings.MRU4Name
        MRU4Path = My.Settings.MRU4Path

    End Sub

#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Matching on the path ignores case. A path already in slot k moves to slot 1, and the slots
    ''' above it shift down one. For example, A,B,C,D after adding C becomes C,A,B,D. A new path E
    ''' pushes everything down and drops D, giving E,A,B,C.
    ''' </summary>
    Public Sub AddItem(ByVal FullPathIn As String)

        'Temporarily store MRU1 so we don't lose it.
        Dim lCWFileName As String = MRU1Name
        Dim lCWFilePath As String = MRU1Path

        ' Adding the path already in slot 1, in any letter case, leaves the order unchanged.
        If FullPathIn.ToLower <> MRU1Path.ToLower Then

            ' When an existing entry is promoted, it keeps its stored name. Only a brand-new path
            ' gets a name derived from FullPathIn.
            If FullPathIn.ToLower = MRU2Path.ToLower Then
                MRU1Name = MRU2Name
                MRU1Path = MRU2Path
                MRU2Name = lCWFileName
                MRU2Path = lCWFilePath

            ElseIf FullPathIn.ToLower = MRU3Path.ToLower Then

                MRU1Name = MRU3Name
                MRU1Path = MRU3Path
                MRU3Name = MRU2Name
                MRU3Path = MRU2Path

                MRU2Name = lCWFileName
                MRU2Path = lCWFilePath

            ElseIf FullPathIn.ToLower = MRU4Path.ToLower Then

                MRU1Name = MRU4Name
                MRU1Path = MRU4Path

                MRU4Name = MRU3Name
                MRU4Path = MRU3Path
                MRU3Name = MRU2Name
                MRU3Path = MRU2Path

                MRU2Name = lCWFileName
                MRU2Path = lCWFilePath

            Else
                'MRU4 gets dumped and anything that was in 3 goes in 4, etc

                MRU4Name = MRU3Name
                MRU4Path = MRU3Path
                MRU3Name = MRU2Name
                MRU3Path = MRU2Path
                MRU2Name = MRU1Name
                MRU2Path = MRU1Path

                ' The name is just the file-name part. For example, "C:\jobs\board.idf" gives
                ' "board.idf".
                MRU1Name = IO.Path.GetFileName(FullPathIn)
                MRU1Path = FullPathIn

            End If

        Else
            'If the new item was already at the top, do nothing

        End If

        ' This runs on every call, including when nothing moved.
        SaveSettings()

    End Sub

    ''' <summary>
    ''' All eight fields are copied back to settings and saved together, so the stored list always
    ''' matches this instance's slots.
    ''' </summary>
    Private Sub SaveSettings()
        My.Settings.MRU1Name = MRU1Name
        My.Settings.MRU1Path = MRU1Path
        My.Settings.MRU2Name = MRU2Name
        My.Settings.MRU2Path = MRU2Path
        My.Settings.MRU3Name = MRU3Name
        My.Settings.MRU3Path = MRU3Path
        My.Settings.MRU4Name = MRU4Name
        My.Settings.MRU4Path = MRU4Path

        My.Settings.Save()

    End Sub

    Public Sub RemoveItem(ByVal FullPathIn As String)

        ' Unlike AddItem, this compare is case-sensitive. The entries below the match move up and
        ' slot 4 is blanked. For example, A,B,C,D with B removed becomes A,C,D and an empty slot.
        If FullPathIn = MRU1Path Then

            MRU1Name = MRU2Name
            MRU1Path = MRU2Path

            MRU2Name = MRU3Name
            MRU2Path = MRU3Path

            MRU3Name = MRU4Name
            MRU3Path = MRU4Path

            MRU4Name = ""
            MRU4Path = ""

        ElseIf FullPathIn = MRU2Path Then

            MRU2Name = MRU3Name
            MRU2Path = MRU3Path

            MRU3Name = MRU4Name
            MRU3Path = MRU4Path

            MRU4Name = ""
            MRU4Path = ""

        ElseIf FullPathIn = MRU3Path Then

            MRU3Name = MRU4Name
            MRU3Path = MRU4Path

            MRU4Name = ""
            MRU4Path = ""
        ElseIf FullPathIn = MRU4Path Then

            MRU4Name = ""
            MRU4Path = ""
        End If
        ' This saves even when no slot matched, which rewrites the settings unchanged.
        SaveSettings()

    End Sub

    ''' <summary>
    ''' The name match is exact and case-sensitive, and slots are checked from most to least recent.
    ''' If two slots share a file name from different folders, the more recent path is returned. No
    ''' match returns an empty string.
    ''' </summary>
    Public Function GetPath(ByVal FileNameIn As String) As String

        If FileNameIn = MRU1Name Then

            Return MRU1Path

        ElseIf FileNameIn = MRU2Name Then

            Return MRU2Path

        ElseIf FileNameIn = MRU3Name Then

            Return MRU3Path

        ElseIf FileNameIn = MRU4Name Then

            Return MRU4Path

        Else

            Return ""

        End If

    End Function
#End Region


End Class
#End Region

#Region " Class ListViewCompare "
''' <summary>
''' Implements the complicated sorting for the differences list 
''' </summary>
''' <remarks></remarks>
Public Class ListViewCompare
    Implements IComparer

    ''' <summary>
    ''' This is the zero-based sub-item index whose text is compared.
    ''' </summary>
    Private m_ColumnNumber As Integer
    ''' <summary>
    ''' This sets the sort direction, and any value other than Ascending is treated as descending.
    ''' </summary>
    Private m_SortOrder As SortOrder

    Public Sub New(ByVal column_number As Integer, ByVal sort_order As SortOrder)
        m_ColumnNumber = column_number
        m_SortOrder = sort_order
    End Sub

    ' Compare the items in the appropriate column
    ' for objects x and y.
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

        ' The casts throw if the list holds anything other than ListViewItem objects.
        Dim item_x As ListViewItem = CType(x, ListViewItem)
        Dim item_y As ListViewItem = CType(y, ListViewItem)
        Dim string_x As String
        Dim string_y As String

        ''Get the sub-item values
        If item_x.SubItems.Count <= m_ColumnNumber Then
            ' A row with fewer sub-items than the column index is treated as having empty text
            ' there.
            string_x = ""
        Else
            string_x = item_x.SubItems(m_ColumnNumber).Text
        End If

        If item_y.SubItems.Count <= m_ColumnNumber Then
            string_y = ""
        Else
            string_y = item_y.SubItems(m_ColumnNumber).Text
        End If

        ''We want to seperate out the strings and numbers...
        Dim ObjectCompare As Integer
        Dim result As Integer = 0

        ' The text before any trailing digits is compared case-insensitively. When the prefixes
        ' match, only the trailing numbers are compared numerically. For example, "R10" and "R2"
        ' both have prefix "R", and 10 against 2 places R2 first.
        If GetNonNumericPortion(string_x).ToUpper = GetNonNumericPortion(string_y).ToUpper Then

            ''If the strings are the same, compare the numbers...
            ObjectCompare = GetNumericPortion(string_x).CompareTo(GetNumericPortion(string_y))
        Else
            ' Different prefixes fall back to comparing the full strings, where case does affect
            ' order.
            ObjectCompare = string_x.CompareTo(string_y)
        End If

        ' Return the sort ordering.
        If m_SortOrder = SortOrder.Ascending Then
            result = ObjectCompare
        Else
            ' Descending order is obtained by negating the ascending result.
            result = -ObjectCompare
        End If

        Return result

    End Function

    ''' <summary>
    ''' Only digits at the end are removed. For example, "U1A" is returned unchanged, and "123"
    ''' becomes an empty string.
    ''' </summary>
    Private Function GetNonNumericPortion(ByVal s As String) As String

        Dim chrSkipChars() As Char = {"1", "2", "3", "4", "5", "6", "7", "8", "9", "0"}

        ''Trim numeric portion from the end
        Return s.TrimEnd(chrSkipChars)

    End Function

    ''' <summary>
    ''' The prefix is removed with Replace, which deletes every occurrence of it, not just the
    ''' leading one. "C12" gives "12", which becomes 12.
    ''' </summary>
    Private Function GetNumericPortion(ByVal s As String) As Integer
        Dim compsString As String = GetNonNumericPortion(s)
        Dim intString As String

        ' An all-digit string has an empty prefix, so the whole string is converted.
        If compsString <> "" Then
            intString = s.Replace(compsString, "")
        Else
            intString = s
        End If

        ' Any conversion failure is swallowed, and the function then returns Integer's default of
        ' 0. For example, "R" leaves an empty string, CInt fails, and the result is 0. Digit runs
        ' too long for Integer also fail and become 0.
        Try
            Return CInt(intString)
        Catch ex As Exception

        End Try

    End Function
End Class
#End Region
