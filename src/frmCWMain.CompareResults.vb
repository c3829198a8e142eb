' Fills the comparison results list on the main form from a comparison object, one section at a
' time. The sections run in order: layer changes, then the first board's location, height and hole
' counts, then its keepins, keepouts, groups and outlines through DisplayKeepoutResults, then a
' row per component instance. A unit conversion factor and suffix are chosen once from the
' display-units option and used by every section that prints a length. Obj1View decides which
' design name a row mentions and, for component deltas, whether values are negated. Each row's Tag
' holds a two-letter section code and two indices; a placeholder row is added when no section
' produced rows, and the list is sorted last.
Imports cwLanguage.clsLanguage

Partial Public Class frmCWMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm


    ''' <summary>
    ''' Reads the change flags of layers, the board and components from
    ''' objCompareIn.objResults.objECAD. Only Boards(0) is examined, and each board section sits
    ''' inside an nBoards &gt; 0 test so Boards(0) is not indexed on an empty set.
    ''' </summary>
    Private Sub DisplayCompareResults(ByRef objCompareIn As cwUDTDEF.clsCWCompare)
        'This initializes the comparison to display. first, show the window.
        '
        Dim conversion As Double, suffix As String, StrResult As String = ""
        ' DisplayedResults becomes True as soon as any section adds or hands off rows; if it stays
        ' False, the placeholder row at the end is added.
        Dim dAngle As Double, DisplayedResults As Boolean = False
        Dim sNameA, sNameB As String
        Dim NewItem As ListViewItem
        ' The three counters are shared by the non-plated and plated hole passes, so each pass
        ' resets them before counting.
        Dim nAdded As Integer = 0, nRemoved As Integer = 0, nChanged As Integer = 0

        ' The wait cursor set here is put back to Default only on the last line, after sorting.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        'Clear the display for the next
        ShowCompareWindow(True)

        ' if multiple windows open - tile them to make it easier.
        If nWindows > 1 Then Me.LayoutMdi(MdiLayout.TileVertical)

        ' The two design names feed the window title, the menu texts and each row's description,
        ' where they are swapped according to Obj1View.
        sNameA = objCompareIn.GetobjAName()
        sNameB = objCompareIn.GetobjBName()

        'set window title per preferences for system of units.
        DockContainerCompare.Text = langStr(195, sNameA, sNameB) ' "Design Comparison Results"

        'set the Update Boards button title per preference.
        mnuRes1.Text = langStr(1062, sNameB)
        ' Each results menu item names the other design: mnuRes1 uses sNameB and mnuRes2 uses
        ' sNameA.
        mnuRes2.Text = langStr(1062, sNameA)
        ' When GetCWtoCW is true, both update items carry the names in both orders and Tag "CW".
        ' Otherwise both name only sNameB with different texts and carry Tag "SW", so the Tag
        ' tells which case was built.
        If objCompareIn.GetCWtoCW Then
            mnuUpdate1.Text = langStr(196, sNameA, sNameB)
            mnuUpdate1.Tag = "CW"
            mnuUpdate2.Text = langStr(196, sNameB, sNameA)
            mnuUpdate2.Tag = "CW"
        Else
            mnuUpdate1.Text = langStr(1051, sNameB)
            mnuUpdate1.Tag = "SW"
            mnuUpdate2.Text = langStr(1052, sNameB)
            mnuUpdate2.Tag = "SW"
        End If

        'set placement of columns.
        lvResults.Columns(0).Width = 120
        lvResults.Columns(1).Width = 300
        ' The third column takes the list width minus 390 pixels. For example, a list 1000 wide
        ' gives a third column of 610.
        lvResults.Columns(2).Width = lvResults.Width - (300 + 90)

        'create conversion factors and set window suffixes
        Select Case cwOPTDEF.clsOptions.Instance.DisplayUnits
            ' Lengths are stored in mm: 0 shows them as they are, any other value in mils (/ 0.0254).
            Case 0
                conversion = 1
                ' The suffix starts with a space and ends with ". " so it can be appended straight
                ' after a rounded number.
                suffix = " " & langStr(1015) & ". " 'Millimeters"
            Case Else
                conversion = 25.4 / 1000
                suffix = " " & langStr(1014) & ". " 'Mils"
        End Select

        'first: layer changes.
        For i As Integer = 0 To objCompareIn.objResults.objECAD.nLayers - 1
            ' Layers are matched by exact value, so a layer whose Changed holds anything other
            ' than Removed, Added or HeightChanged adds no row.
            Select Case objCompareIn.objResults.objECAD.Layers(i).Changed
                Case cwUDTDEF.clsInstance.InstanceChanged.Removed
                    NewItem = New ListViewItem
                    NewItem.Text = langStr(1501)
                    ' The layer type picks both the label and the icon: top silk gets 34, bottom
                    ' silk 33 and any other layer 35. The same mapping is repeated in the Added
                    ' and HeightChanged branches.
                    Select Case objCompareIn.objResults.objECAD.Layers(i).type
                        Case cwUDTDEF.clsLayer.layerType.TopSilk
                            NewItem.SubItems.Add(langStr(1589, objCompareIn.objResults.objECAD.Layers(i).name))
                            NewItem.ImageIndex = 34
                        Case cwUDTDEF.clsLayer.layerType.BottomSilk
                            NewItem.SubItems.Add(langStr(1590, objCompareIn.objResults.objECAD.Layers(i).name))
                            NewItem.ImageIndex = 33
                        Case Else
                            NewItem.SubItems.Add(langStr(1591, objCompareIn.objResults.objECAD.Layers(i).name))
                            NewItem.ImageIndex = 35
                    End Select
                    ' For a removed layer the first view uses text 1592 with sNameB, and the other
                    ' view uses 1593 with sNameA. The Added branch uses the same two texts the
                    ' other way round.
                    If Obj1View Then
                        NewItem.SubItems.Add(langStr(1592, objCompareIn.objResults.objECAD.Layers(i).name, sNameB))
                    Else
                        NewItem.SubItems.Add(langStr(1593, objCompareIn.objResults.objECAD.Layers(i).name, sNameA))
                    End If
                    ' The Tag keeps the layer's index; for example, the fourth layer gives
                    ' "LY,3,0".
                    NewItem.Tag = "LY," & i & ",0"
                    ' StrResult is only assigned in the component section further down. For layer,
                    ' board and hole rows it is still empty, so the tooltip is the row text
                    ' followed by ": ".
                    NewItem.ToolTipText = NewItem.Text & ": " & StrResult  'Set the comment above.

                    lvResults.Items.Add(NewItem)
                    DisplayedResults = True
                Case cwUDTDEF.clsInstance.InstanceChanged.Added
                    NewItem = New ListViewItem
                    NewItem.Text = langStr(1501)
                    Select Case objCompareIn.objResults.objECAD.Layers(i).type
                        Case cwUDTDEF.clsLayer.layerType.TopSilk
                            NewItem.SubItems.Add(langStr(1589, objCompareIn.objResults.objECAD.Layers(i).name))
                            NewItem.ImageIndex = 34
                        Case cwUDTDEF.clsLayer.layerType.BottomSilk
                            NewItem.SubItems.Add(langStr(1590, objCompareIn.objResults.objECAD.Layers(i).name))
                            NewItem.ImageIndex = 33
                        Case Else
                            NewItem.SubItems.Add(langStr(1591, objCompareIn.objResults.objECAD.Layers(i).name))
                            NewItem.ImageIndex = 35
                    End Select
                    If Obj1View Then
                        NewItem.SubItems.Add(langStr(1593, objCompareIn.objResults.objECAD.Layers(i).name, sNameB))
                    Else
                        NewItem.SubItems.Add(langStr(1592, objCompareIn.objResults.objECAD.Layers(i).name, sNameA))
                    End If
                    NewItem.Tag = "LY," & i & ",0"
                    NewItem.ToolTipText = NewItem.Text & ": " & StrResult  'Set the comment above.

                    lvResults.Items.Add(NewItem)
                    DisplayedResults = True
                ' Unlike the added and removed cases, the third column here shows the layer height
                ' in the chosen units rather than a design name.
                Case cwUDTDEF.clsInstance.InstanceChanged.HeightChanged
                    NewItem = New ListViewItem
                    NewItem.Text = langStr(1501) '"Layers"
                    Select Case objCompareIn.objResults.objECAD.Layers(i).type
                        Case cwUDTDEF.clsLayer.layerType.TopSilk
                            NewItem.SubItems.Add(langStr(1589, objCompareIn.objResults.objECAD.Layers(i).name))
                            NewItem.ImageIndex = 34
                        Case cwUDTDEF.clsLayer.layerType.BottomSilk
                            NewItem.SubItems.Add(langStr(1590, objCompareIn.objResults.objECAD.Layers(i).name))
                            NewItem.ImageIndex = 33
                        Case Else
                            NewItem.SubItems.Add(langStr(1591, objCompareIn.objResults.objECAD.Layers(i).name))
                            NewItem.ImageIndex = 35
                    End Select
                    ' The layer height is divided by conversion and rounded, as the board height below.
                    NewItem.SubItems.Add(langStr(1420, Math.Round(objCompareIn.objResults.objECAD.Layers(i).height / conversion, 4)) & suffix)
                    NewItem.Tag = "LY," & i & ",0"
                    NewItem.ToolTipText = NewItem.Text & ": " & StrResult

                    lvResults.Items.Add(NewItem)
                    DisplayedResults = True
                Case Else
            End Select
        Next

        'board changes.
        If objCompareIn.objResults.objECAD.nBoards > 0 Then
            ' Board location and height come from the first instance of Boards(0). With no
            ' instance, neither row is added, but the hole sections below still run.
            If objCompareIn.objResults.objECAD.Boards(0).nInstances > 0 Then
                ' Changed is tested as a bit flag here. An instance whose value holds both the
                ' Changed and HeightChanged bits yields both a location row and a height row, each
                ' with Tag "BD,0,0".
                If (objCompareIn.objResults.objECAD.Boards(0).Instances(0).Changed And cwUDTDEF.clsInstance.InstanceChanged.Changed) = cwUDTDEF.clsInstance.InstanceChanged.Changed Then
                    NewItem = New ListViewItem
                    NewItem.Text = langStr(508) '"Board"
                    ' The location row gets only this one subitem, so its third column stays
                    ' empty, unlike the height row below.
                    NewItem.SubItems.Add(langStr(1222))   '" Location: 
                    NewItem.ImageIndex = 24
                    NewItem.Tag = "BD,0,0" 'board, location change
                    NewItem.ToolTipText = NewItem.Text & ": " & StrResult  'Set the comment above.

                    lvResults.Items.Add(NewItem)
                    DisplayedResults = True
                End If
                'also check board height
                If (objCompareIn.objResults.objECAD.Boards(0).Instances(0).Changed And cwUDTDEF.clsInstance.InstanceChanged.HeightChanged) = cwUDTDEF.clsInstance.InstanceChanged.HeightChanged Then
                    NewItem = New ListViewItem
                    NewItem.Text = langStr(508) '"Board"
                    NewItem.SubItems.Add(langStr(1418))   '" Height: 
                    ' Example of the board height: a stored height of 0.0508 mm with mils display
                    ' gives 2; with millimetres, conversion is 1 and the value only goes through
                    ' rounding.
                    NewItem.SubItems.Add(langStr(1420, Math.Round(objCompareIn.objResults.objECAD.Boards(0).Height / conversion, 4)) + suffix)
                    NewItem.ImageIndex = 24
                    NewItem.Tag = "BD,0,0" 'board, height change
                    NewItem.ToolTipText = NewItem.Text & ": " & StrResult  'Set the comment above.

                    lvResults.Items.Add(NewItem)
                    DisplayedResults = True
                End If
            End If

            'non-plated holes
            If objCompareIn.objResults.objECAD.Boards(0).nNonPlatedHoles > 0 Then
                ' Holes are summarised as one row per kind of change, with a count, not one row
                ' per hole. For example, three added holes and one removed hole give two rows.
                nAdded = 0 'reset counters
                nRemoved = 0
                nChanged = 0
                For i As Integer = 0 To objCompareIn.objResults.objECAD.Boards(0).nNonPlatedHoles - 1
                    ' Only exact Added, Removed and Changed values are counted; any other value is
                    ' ignored.
                    Select Case objCompareIn.objResults.objECAD.Boards(0).NonPlatedHoles(i).Changed
                        Case cwUDTDEF.clsInstance.InstanceChanged.Added
                            nAdded += 1
                        Case cwUDTDEF.clsInstance.InstanceChanged.Removed
                            nRemoved += 1
                        Case cwUDTDEF.clsInstance.InstanceChanged.Changed
                            nChanged += 1
                        Case Else
                    End Select
                Next

                ' Added and removed counts use texts 1223 and 1224, swapped by Obj1View, with
                ' sNameA in the first view and sNameB otherwise. Changed holes use 1276 in both
                ' views; only the name differs.
                If nAdded > 0 Then
                    NewItem = New ListViewItem
                    NewItem.Text = langStr(508) '"Board"
                    NewItem.SubItems.Add(langStr(1220))   '" Non-plated Holes
                    If Obj1View = True Then
                        NewItem.SubItems.Add(langStr(1223, nAdded.ToString, sNameA))
                    Else
                        NewItem.SubItems.Add(langStr(1224, nAdded.ToString, sNameB))
                    End If
                    NewItem.ImageIndex = 6
                    ' All non-plated hole rows share icon 6 and Tag "NH,0,0", so the Tag does not
                    ' tell the added, removed and changed rows apart.
                    NewItem.Tag = "NH,0,0"
                    NewItem.ToolTipText = NewItem.Text & ": " & StrResult  'Set the comment above.
                    lvResults.Items.Add(NewItem)

                    DisplayedResults = True
                End If

                If nRemoved > 0 Then
                    NewItem = New ListViewItem
                    NewItem.Text = langStr(508) '"Board"
                    NewItem.SubItems.Add(langStr(1220))   '" Non-plated Holes
                    If Obj1View = True Then
                        NewItem.SubItems.Add(langStr(1224, nRemoved.ToString, sNameA))
                    Else
                        NewItem.SubItems.Add(langStr(1223, nRemoved.ToString, sNameB))
                    End If

                    NewItem.ImageIndex = 6
                    NewItem.Tag = "NH,0,0"
                    NewItem.ToolTipText = NewItem.Text & ": " & StrResult  'Set the comment above.
                    lvResults.Items.Add(NewItem)

                    DisplayedResults = True
                End If

                If nChanged > 0 Then
                    NewItem = New ListViewItem
                    NewItem.Text = langStr(508) '"Board"
                    NewItem.SubItems.Add(langStr(1220))   '" Non-plated Holes
                    If Obj1View = True Then
                        NewItem.SubItems.Add(langStr(1276, nChanged.ToString, sNameA))
                    Else
                        NewItem.SubItems.Add(langStr(1276, nChanged.ToString, sNameB))
                    End If

                    NewItem.ImageIndex = 6
                    NewItem.Tag = "NH,0,0"
                    NewItem.ToolTipText = NewItem.Text & ": " & StrResult  'Set the comment above.
                    lvResults.Items.Add(NewItem)

                    DisplayedResults = True
                End If
            End If

            'plated holes
            If objCompareIn.objResults.objECAD.Boards(0).nPlatedHoles > 0 Then
                ' Reset here because the counters still hold the non-plated hole totals.
                nAdded = 0 'reset counters
                nRemoved = 0
                nChanged = 0
                For i As Integer = 0 To objCompareIn.objResults.objECAD.Boards(0).nPlatedHoles - 1
                    Select Case objCompareIn.objResults.objECAD.Boards(0).PlatedHoles(i).Changed
                        Case cwUDTDEF.clsInstance.InstanceChanged.Added
                            nAdded += 1
                        Case cwUDTDEF.clsInstance.InstanceChanged.Removed
                            nRemoved += 1
                        Case cwUDTDEF.clsInstance.InstanceChanged.Changed
                            nChanged += 1
                        Case Else
                    End Select
                Next

                ' Follows the same scheme as the non-plated holes: texts 1225 and 1226 swapped by
                ' Obj1View, 1277 for changes, icon 18 and Tag "PH,0,0".
                If nAdded > 0 Then
                    NewItem = New ListViewItem
                    NewItem.Text = langStr(508) '"Board"
                    NewItem.SubItems.Add(langStr(1221)) '" Plated Holes
                    If Obj1View = True Then
                        NewItem.SubItems.Add(langStr(1225, nAdded.ToString, sNameA))
                    Else
                        NewItem.SubItems.Add(langStr(1226, nAdded.ToString, sNameB))
                    End If

                    NewItem.ImageIndex = 18
                    NewItem.Tag = "PH,0,0"
                    NewItem.ToolTipText = NewItem.Text & ": " & StrResult  'Set the comment above.
                    lvResults.Items.Add(NewItem)
                    DisplayedResults = True
                End If

                If nRemoved > 0 Then
                    NewItem = New ListViewItem
                    NewItem.Text = langStr(508) '"Board"
                    NewItem.SubItems.Add(langStr(1221)) '" Plated Holes
                    If Obj1View = True Then
                        NewItem.SubItems.Add(langStr(1226, nRemoved.ToString, sNameA))
                    Else
                        NewItem.SubItems.Add(langStr(1225, nRemoved.ToString, sNameB))
                    End If

                    NewItem.ImageIndex = 18
                    NewItem.Tag = "PH,0,0"
                    NewItem.ToolTipText = NewItem.Text & ": " & StrResult  'Set the comment above.
                    lvResults.Items.Add(NewItem)
                    DisplayedResults = True
                End If

                If nChanged > 0 Then
                    NewItem = New ListViewItem
                    NewItem.Text = langStr(508) '"Board"
                    NewItem.SubItems.Add(langStr(1221)) '" Plated Holes
                    If Obj1View = True Then
                        NewItem.SubItems.Add(langStr(1277, nChanged.ToString, sNameA))
                    Else
                        NewItem.SubItems.Add(langStr(1277, nChanged.ToString, sNameB))
                    End If

                    NewItem.ImageIndex = 18
                    NewItem.Tag = "PH,0,0"
                    NewItem.ToolTipText = NewItem.Text & ": " & StrResult  'Set the comment above.
                    lvResults.Items.Add(NewItem)
                    DisplayedResults = True
                End If
            End If

        End If

        ' Every keepin, keepout, group and outline list is passed item by item to
        ' DisplayKeepoutResults with the same conversion and suffix. The index passed is the
        ' item's position within its own list, so it restarts at 0 for each list.
        If objCompareIn.objResults.objECAD.nBoards > 0 Then
            'add keepouts, silks, etc.
            If objCompareIn.objResults.objECAD.Boards(0).nRouteKeepIns > 0 Then
                For i As Integer = 0 To objCompareIn.objResults.objECAD.Boards(0).nRouteKeepIns - 1
                    DisplayKeepoutResults(objCompareIn.objResults.objECAD.Boards(0).RouteKeepIns(i), conversion, suffix, i)
                Next

                ' DisplayedResults is set whenever the list is non-empty, whatever
                ' DisplayKeepoutResults adds for each entry.
                DisplayedResults = True
            End If

            'component keepins
            If objCompareIn.objResults.objECAD.Boards(0).nCompKeepIns > 0 Then
                For i As Integer = 0 To objCompareIn.objResults.objECAD.Boards(0).nCompKeepIns - 1
                    DisplayKeepoutResults(objCompareIn.objResults.objECAD.Boards(0).CompKeepIns(i), conversion, suffix, i)
                Next

                DisplayedResults = True
            End If

            'route keepouts
            If objCompareIn.objResults.objECAD.Boards(0).nRouteKeepOuts > 0 Then
                For i As Integer = 0 To objCompareIn.objResults.objECAD.Boards(0).nRouteKeepOuts - 1
                    DisplayKeepoutResults(objCompareIn.objResults.objECAD.Boards(0).RouteKeepOuts(i), conversion, suffix, i)
                Next

                DisplayedResults = True
            End If

            'component keepouts
            If objCompareIn.objResults.objECAD.Boards(0).nCompKeepOuts > 0 Then
                For i As Integer = 0 To objCompareIn.objResults.objECAD.Boards(0).nCompKeepOuts - 1
                    DisplayKeepoutResults(objCompareIn.objResults.objECAD.Boards(0).CompKeepOuts(i), conversion, suffix, i)
                Next

                DisplayedResults = True
            End If

            'via keepouts
            If objCompareIn.objResults.objECAD.Boards(0).nViaKeepOuts > 0 Then
                For i As Integer = 0 To objCompareIn.objResults.objECAD.Boards(0).nViaKeepOuts - 1
                    DisplayKeepoutResults(objCompareIn.objResults.objECAD.Boards(0).ViaKeepOuts(i), conversion, suffix, i)
                Next

                DisplayedResults = True
            End If

            'trace keepouts
            If objCompareIn.objResults.objECAD.Boards(0).nTraceKeepOuts > 0 Then
                For i As Integer = 0 To objCompareIn.objResults.objECAD.Boards(0).nTraceKeepOuts - 1
                    DisplayKeepoutResults(objCompareIn.objResults.objECAD.Boards(0).TraceKeepOuts(i), conversion, suffix, i)
                Next

                DisplayedResults = True
            End If

            'testpoint keepouts
            If objCompareIn.objResults.objECAD.Boards(0).nTestPKeepOuts > 0 Then
                For i As Integer = 0 To objCompareIn.objResults.objECAD.Boards(0).nTestPKeepOuts - 1
                    DisplayKeepoutResults(objCompareIn.objResults.objECAD.Boards(0).TestPKeepOuts(i), conversion, suffix, i)
                Next

                DisplayedResults = True
            End If

            'silk keepouts
            If objCompareIn.objResults.objECAD.Boards(0).nSilkKeepOuts > 0 Then
                For i As Integer = 0 To objCompareIn.objResults.objECAD.Boards(0).nSilkKeepOuts - 1
                    DisplayKeepoutResults(objCompareIn.objResults.objECAD.Boards(0).SilkKeepOuts(i), conversion, suffix, i)
                Next

                DisplayedResults = True
            End If

            'hole keepouts
            If objCompareIn.objResults.objECAD.Boards(0).nHoleKeepOuts > 0 Then
                For i As Integer = 0 To objCompareIn.objResults.objECAD.Boards(0).nHoleKeepOuts - 1
                    DisplayKeepoutResults(objCompareIn.objResults.objECAD.Boards(0).HoleKeepOuts(i), conversion, suffix, i)
                Next

                DisplayedResults = True
            End If

            'soldermask keepouts
            If objCompareIn.objResults.objECAD.Boards(0).nSoldermaskKeepOuts > 0 Then
                For i As Integer = 0 To objCompareIn.objResults.objECAD.Boards(0).nSoldermaskKeepOuts - 1
                    DisplayKeepoutResults(objCompareIn.objResults.objECAD.Boards(0).SoldermaskKeepOuts(i), conversion, suffix, i)
                Next

                DisplayedResults = True
            End If

            'component groups
            If objCompareIn.objResults.objECAD.Boards(0).nCompGroups > 0 Then
                For i As Integer = 0 To objCompareIn.objResults.objECAD.Boards(0).nCompGroups - 1
                    DisplayKeepoutResults(objCompareIn.objResults.objECAD.Boards(0).CompGroups(i), conversion, suffix, i)
                Next

                DisplayedResults = True
            End If

            'other outlines
            If objCompareIn.objResults.objECAD.Boards(0).nOtherOutlines > 0 Then
                For i As Integer = 0 To objCompareIn.objResults.objECAD.Boards(0).nOtherOutlines - 1
                    DisplayKeepoutResults(objCompareIn.objResults.objECAD.Boards(0).OtherOutlines(i), conversion, suffix, i)
                Next

                DisplayedResults = True
            End If
        End If

        If objCompareIn.objResults.objECAD.nBoards > 0 Then
            If objCompareIn.objResults.objECAD.Boards(0).nComponents > 0 Then
                ' Every instance of every component gets a row, whatever its Changed value.
                ' DisplayedResults is set whenever there is at least one component.
                For j As Integer = 0 To objCompareIn.objResults.objECAD.Boards(0).nComponents - 1
                    For k As Integer = 0 To objCompareIn.objResults.objECAD.Boards(0).Components(j).nInstances - 1
                        NewItem = New ListViewItem
                        ' StrResult is reset for each instance so a delta text does not carry over
                        ' from the previous one.
                        StrResult = ""
                        NewItem.Text = objCompareIn.objResults.objECAD.Boards(0).Components(j).Instances(k).RefDes
                        Select Case objCompareIn.objResults.objECAD.Boards(0).Components(j).Instances(k).Changed
                            Case cwUDTDEF.clsInstance.InstanceChanged.Changed
                                ' The "modified" text names sNameA in the first view and sNameB
                                ' otherwise, through the inline If.
                                NewItem.SubItems.Add(langStr(1058, objCompareIn.objResults.objECAD.Boards(0).Components(j).Instances(k).RefDes, If(Obj1View, sNameA, sNameB))) '& " Was Modified in "
                                ' Only non-zero deltas are written. X starts StrResult afresh,
                                ' while Y, Z, rotation and top side append to it; each length is
                                ' followed by the suffix.
                                If objCompareIn.objResults.objECAD.Boards(0).Components(j).Instances(k).dLocation.Xpos <> 0 Then
                                    ' In the first view the rounded delta is negated. For example,
                                    ' an Xpos of 0.127 mm with mils display gives Round(0.127 /
                                    ' 0.0254, 4) = 5, shown as -5; the other view shows 5.
                                    If Obj1View Then
                                        'comment available in MCAD
                                        StrResult = langStr(185, -Math.Round(objCompareIn.objResults.objECAD.Boards(0).Components(j).Instances(k).dLocation.Xpos / conversion, 4)) & suffix
                                    Else
                                        'comment available in ECAD
                                        StrResult = langStr(185, Math.Round(objCompareIn.objResults.objECAD.Boards(0).Components(j).Instances(k).dLocation.Xpos / conversion, 4)) & suffix
                                    End If
                                End If
                                If objCompareIn.objResults.objECAD.Boards(0).Components(j).Instances(k).dLocation.Ypos <> 0 Then
                                    If Obj1View Then
                                        'comment available in MCAD
                                        StrResult = StrResult & langStr(186, -Math.Round(objCompareIn.objResults.objECAD.Boards(0).Components(j).Instances(k).dLocation.Ypos / conversion, 4)) & suffix
                                    Else
                                        'comment available in ECAD
                                        StrResult = StrResult & langStr(186, Math.Round(objCompareIn.objResults.objECAD.Boards(0).Components(j).Instances(k).dLocation.Ypos / conversion, 4)) & suffix
                                    End If
                                End If
                                If objCompareIn.objResults.objECAD.Boards(0).Components(j).Instances(k).dLocation.Zpos <> 0 Then
                                    If Obj1View Then
                                        'comment available in MCAD
                                        StrResult = StrResult & langStr(187, -Math.Round(objCompareIn.objResults.objECAD.Boards(0).Components(j).Instances(k).dLocation.Zpos / conversion, 4)) & suffix
                                    Else
                                        'comment available in ECAD
                                        StrResult = StrResult & langStr(187, Math.Round(objCompareIn.objResults.objECAD.Boards(0).Components(j).Instances(k).dLocation.Zpos / conversion, 4)) & suffix
                                    End If
                                End If
                                ' Rotation is an angle, so it is rounded but not divided by
                                ' conversion; it is negated in the first view like the lengths.
                                If objCompareIn.objResults.objECAD.Boards(0).Components(j).Instances(k).dLocation.Rotation <> 0 Then
                                    If Obj1View Then
                                        'comment available in MCAD
                                        dAngle = -Math.Round(objCompareIn.objResults.objECAD.Boards(0).Components(j).Instances(k).dLocation.Rotation, 4)
                                    Else
                                        'comment available in ECAD
                                        dAngle = Math.Round(objCompareIn.objResults.objECAD.Boards(0).Components(j).Instances(k).dLocation.Rotation, 4)
                                    End If

                                    ' Positive angles use text 188 and all others use 189. A
                                    ' rotation so small that it rounds to 0 at four places also
                                    ' lands in 189.
                                    If dAngle > 0 Then
                                        StrResult = StrResult & langStr(188, dAngle)
                                    Else
                                        StrResult = StrResult & langStr(189, dAngle)
                                    End If
                                End If
                                ' OnTop is appended whenever it is set on a changed instance, even
                                ' when no other delta was written.
                                If objCompareIn.objResults.objECAD.Boards(0).Components(j).Instances(k).dLocation.OnTop Then
                                    StrResult = StrResult & langStr(190) ' " On Top"
                                End If

                                NewItem.ImageIndex = 23
                            ' Removed and Added both choose between texts 1059 and 1060 and icons
                            ' 11 and 3 by Obj1View, swapped between the two cases. Here sNameB
                            ' goes with the first view and sNameA with the other, the reverse of
                            ' the hole rows. Both leave the delta column empty.
                            Case cwUDTDEF.clsInstance.InstanceChanged.Removed
                                If Obj1View Then
                                    NewItem.SubItems.Add(langStr(1059, objCompareIn.objResults.objECAD.Boards(0).Components(j).Instances(k).RefDes, sNameB))
                                    NewItem.ImageIndex = 11
                                    StrResult = ""
                                Else
                                    NewItem.SubItems.Add(langStr(1060, objCompareIn.objResults.objECAD.Boards(0).Components(j).Instances(k).RefDes, sNameA))
                                    NewItem.ImageIndex = 3
                                    StrResult = ""
                                End If
                            Case cwUDTDEF.clsInstance.InstanceChanged.Added
                                If Obj1View Then
                                    NewItem.SubItems.Add(langStr(1060, objCompareIn.objResults.objECAD.Boards(0).Components(j).Instances(k).RefDes, sNameB))
                                    NewItem.ImageIndex = 3
                                    StrResult = ""
                                Else
                                    NewItem.SubItems.Add(langStr(1059, objCompareIn.objResults.objECAD.Boards(0).Components(j).Instances(k).RefDes, sNameA))
                                    NewItem.ImageIndex = 11
                                    StrResult = ""
                                End If
                            ' A height change uses the modified icon 23 and puts only the height
                            ' delta in the last column, negated in the first view like the
                            ' location deltas.
                            Case cwUDTDEF.clsInstance.InstanceChanged.HeightChanged
                                NewItem.SubItems.Add(langStr(2161, objCompareIn.objResults.objECAD.Boards(0).Components(j).Instances(k).RefDes, If(Obj1View, sNameA, sNameB)))
                                NewItem.ImageIndex = 23
                                If objCompareIn.objResults.objECAD.Boards(0).Components(j).Instances(k).dLocation.instanceHeight <> 0 Then
                                    If Obj1View Then
                                        'comment available in MCAD
                                        StrResult = langStr(2162, -Math.Round(objCompareIn.objResults.objECAD.Boards(0).Components(j).Instances(k).dLocation.instanceHeight / conversion, 4)) & suffix
                                    Else
                                        'comment available in ECAD
                                        StrResult = langStr(2162, Math.Round(objCompareIn.objResults.objECAD.Boards(0).Components(j).Instances(k).dLocation.instanceHeight / conversion, 4)) & suffix
                                    End If
                                End If

                            ' An unchanged instance gets no description subitem, so the empty
                            ' StrResult below becomes its second column and the row shows only the
                            ' reference designator.
                            Case cwUDTDEF.clsInstance.InstanceChanged.NoChange
                        End Select

                        ' StrResult is added as the last subitem, which is the third column for
                        ' changed, added, removed and height rows.
                        NewItem.SubItems.Add(StrResult)
                        ' The Tag holds the component index j and the instance index k; for
                        ' example, the second instance of the first component gives "CO,0,1".
                        NewItem.Tag = "CO," & j & "," & k 'instance changed for this component
                        NewItem.ToolTipText = NewItem.Text & ": " & StrResult  'Set the comment above.
                        lvResults.Items.Add(NewItem)
                    Next
                Next

                DisplayedResults = True
            End If
        End If

        'if no results to display, add that value
        If DisplayedResults = False Then
            ' The placeholder row has empty Text; the message goes in the second column, with icon
            ' 0 and Tag "XX,0,0".
            NewItem = New ListViewItem
            NewItem.SubItems.Add(" (" & langStr(183) & ")")
            NewItem.ImageIndex = 0
            NewItem.Tag = "XX,0,0"  '+Change, change id, #1 ID, #2 ID
            lvResults.Items.Add(NewItem)
        End If
        'add all results to the listview. show sorted on section...
        SortAscending = True
        ' Sorting runs once, after every section has added its rows, with SortAscending set
        ' beforehand.
        SortColumns(0)
        ' The cursor is restored only here, so it stays a wait cursor for the whole fill and sort.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

End Class
