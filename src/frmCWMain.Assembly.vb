Imports System.IO
Imports cwUDTDEF
Imports swCADFunc
Imports cwDatabase
Imports cwOPTDEF
Imports cwLanguage
Imports cwLanguage.clsLanguage
Imports System.Runtime.InteropServices

Partial Public Class frmCWMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

#Region "Private Data"

#End Region

#Region "Add Components To Assembly"
    ''' <summary>
    ''' Gathers the board outlines, components and keep areas whose model file exists on disk,
    ''' reports each missing one, and hands the list to the CAD interface for insertion. Items with
    ''' an empty CADPath give a warning; any other missing path gives an error naming that path.
    ''' </summary>
    Private Function AddComponentsToAssembly() As Boolean

        Dim boardComponentList() As clsBaseComponent = Nothing
        Dim listCount As Integer = 0
        Dim tempCount As Integer = 0
        Dim count As Integer = 0
        Dim i As Integer = 0

        'get total number of components to allocate progress bar
        'Increment progress bar by 1 everytime loop is run
        listCount = objRevisions.objECAD.nBoards
        ' Every board adds one for its outline, but components and keep areas are counted for
        ' board 0 only, one for each item the loops below go through. For example, 1 board, 20
        ' components, 3 component keep-outs, 2 route keep-outs and 1 route keep-in give 27.
        listCount += objRevisions.objECAD.Boards(0).nComponents
        listCount += objRevisions.objECAD.Boards(0).nCompKeepOuts
        listCount += objRevisions.objECAD.Boards(0).nRouteKeepOuts
        listCount += objRevisions.objECAD.Boards(0).nRouteKeepIns
        listCount += objRevisions.objECAD.Boards(0).nCompKeepIns
        listCount += objRevisions.objECAD.Boards(0).nViaKeepOuts
        listCount += objRevisions.objECAD.Boards(0).nTraceKeepOuts
        listCount += objRevisions.objECAD.Boards(0).nTestPKeepOuts
        listCount += objRevisions.objECAD.Boards(0).nSilkKeepOuts
        listCount += objRevisions.objECAD.Boards(0).nHoleKeepOuts
        listCount += objRevisions.objECAD.Boards(0).nOtherOutlines
        listCount += objRevisions.objECAD.Boards(0).nSoldermaskKeepOuts
        'listcount is being used to provide a max value for the progressbar and should only be initialized once
        lblCount.Text = " 0/" & listCount

        ' Outlines are gathered from every board, while everything after this loop comes from
        ' board 0 only.
        For i = 0 To objRevisions.objECAD.nBoards - 1  'need to add the board outline
            If Not objRevisions.objECAD.Boards(i).IsFilteredOut Then
                If clsOptions.Instance.IsSwXDotWorks Then  'Get the path to the cache folder from the local PDM database
                    Dim sBoardSLDPath As String = ""
                    Dim sBoardID As String = ""
                    Dim sName As String = System.IO.Path.GetFileNameWithoutExtension(objRevisions.objECAD.Boards(i).CADPath)
                    objDatabase.GetPLMIDForDocument(sName, sBoardID, True)
                    objDatabase.GetCachePathForDocument(sName, sBoardSLDPath, True)
                    'Download from SWX.Works environment if the cached document doesn't exist
                    If Not sBoardSLDPath Is Nothing AndAlso Not My.Computer.FileSystem.FileExists(sBoardSLDPath) Then
                        ' The download runs only when the database returned a cache path and no
                        ' file exists there yet. A Nothing path skips it and leaves CADPath
                        ' unchanged.
                        clsSWFunc.Instance.DownloadFileFromPlatform(sBoardID, sBoardSLDPath)
                        ' CADPath now points at the cache location, so if the download did not
                        ' produce a file, the check below reports that cache path as missing.
                        objRevisions.objECAD.Boards(i).CADPath = sBoardSLDPath
                    End If
                End If
                ' The existence check comes after any download, so a freshly cached file is
                ' accepted here.
                If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(i).CADPath) Then
                    ' tempCount is both the item count and the next free index. The array grows by
                    ' one per accepted item and stays Nothing if none is accepted, which the check
                    ' after the loops relies on.
                    ReDim Preserve boardComponentList(tempCount)
                    boardComponentList(tempCount) = objRevisions.objECAD.Boards(i)
                    tempCount += 1 'don't want to reset this to 0 if there is actually a board outline
                ElseIf objRevisions.objECAD.Boards(i).CADPath = "" Then
                    ShowFeedback(langStr(138, False), WARNING)
                Else
                    ShowFeedback(langStr(139, objRevisions.objECAD.Boards(i).CADPath, False), ERR)
                End If
            End If
            ' The count advances for every item, filtered out or not, so the bar moves once per
            ' item visited.
            count += 1
            Call ProgressBarValue(count, listCount)
        Next i

        For i = 0 To objRevisions.objECAD.Boards(0).nComponents - 1 'Only one board outline

            '<note:1-Aug-05> Add this if the height=0 restriction should remain
            If (Not (objRevisions.objECAD.Boards(0).Components(i).Height = 0 And clsOptions.Instance.ZeroHeightComponents = False)) Then

                ' This is reached only for non-zero height, or when ZeroHeightComponents is on.
                ' Skipped zero-height parts still advance the progress count below.
                If Not objRevisions.objECAD.Boards(0).Components(i).IsFilteredOut Then
                    If clsOptions.Instance.IsSwXDotWorks Then 'Get the path to the cache folder from the local PDM database
                        Dim sComponentSLDPath As String = ""
                        Dim sComponentPLMID As String = ""
                        ' Components are looked up by file name with its extension and pass False.
                        ' Boards and keep areas drop the extension and pass True, so keep these
                        ' lookups distinct when merging the loops.
                        Dim sName As String = System.IO.Path.GetFileName(objRevisions.objECAD.Boards(0).Components(i).CADPath)
                        objDatabase.GetPLMIDForDocument(sName, sComponentPLMID, False)
                        objDatabase.GetCachePathForDocument(sName, sComponentSLDPath, False)
                        'Download from SWX.Works environment if the cached document doesn't exist
                        If Not sComponentSLDPath Is Nothing AndAlso Not My.Computer.FileSystem.FileExists(sComponentSLDPath) Then
                            clsSWFunc.Instance.DownloadFileFromPlatform(sComponentPLMID, sComponentSLDPath)
                            objRevisions.objECAD.Boards(0).Components(i).CADPath = sComponentSLDPath
                        End If
                    End If
                    If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(0).Components(i).CADPath) Then
                        ReDim Preserve boardComponentList(tempCount)
                        boardComponentList(tempCount) = objRevisions.objECAD.Boards(0).Components(i)
                        tempCount += 1 'don't want to reset this to 0 if there is actually a board outline
                    ElseIf objRevisions.objECAD.Boards(0).Components(i).CADPath = "" Then
                        ShowFeedback(langStr(140, objRevisions.objECAD.Boards(0).Components(i).Name, False), WARNING)
                    Else
                        Dim sComponentPath As String = objRevisions.objECAD.Boards(0).Components(i).CADPath
                        ' In this mode the error names only the file, not the full cache path.
                        If clsOptions.Instance.IsSwXDotWorks Then
                            sComponentPath = System.IO.Path.GetFileName(sComponentPath)
                        End If
                        ShowFeedback(langStr(141, objRevisions.objECAD.Boards(0).Components(i).Name, sComponentPath, False), ERR)
                    End If
                End If

            Else
                '<note: 1-Aug-05>'this else is only associated with the zeroheightcomponents if statement
            End If
            count += 1
            Call ProgressBarValue(count, listCount)
        Next i

        ' When KeepoutsAsFeatures is True, no keep-in, keep-out or other outline is gathered, and
        ' the count stops short until the final call sets the bar to full.
        If clsOptions.Instance.KeepoutsAsFeatures = False Then

            ' Route keep-ins, and the via, trace, test point, silk, hole, other outline and solder
            ' mask loops, use CADPath as it stands, with no cache lookup or download.
            For i = 0 To objRevisions.objECAD.Boards(0).nRouteKeepIns - 1
                If objRevisions.objECAD.Boards(0).RouteKeepIns(i).IsFilteredOut = False Then
                    If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(0).RouteKeepIns(i).CADPath) Then
                        ReDim Preserve boardComponentList(tempCount)
                        boardComponentList(tempCount) = objRevisions.objECAD.Boards(0).RouteKeepIns(i)
                        tempCount += 1 'don't want to reset this to 0 if there is actually a board outline
                    ElseIf objRevisions.objECAD.Boards(0).RouteKeepIns(i).CADPath = "" Then
                        ShowFeedback(langStr(140, objRevisions.objECAD.Boards(0).RouteKeepIns(i).Name, False), WARNING)
                    Else
                        ShowFeedback(langStr(142, objRevisions.objECAD.Boards(0).RouteKeepIns(i).Name, objRevisions.objECAD.Boards(0).RouteKeepIns(i).CADPath, False), ERR)
                    End If
                End If
                count += 1
                Call ProgressBarValue(count, listCount)
            Next i

            For i = 0 To objRevisions.objECAD.Boards(0).nCompKeepIns - 1
                If objRevisions.objECAD.Boards(0).CompKeepIns(i).IsFilteredOut = False Then
                    If clsOptions.Instance.IsSwXDotWorks Then  'Get the path to the cache folder from the local PDM database
                        Dim sKeepInSLDPath As String = ""
                        Dim sKeepInPLMID As String = ""
                        ' Keep-in and keep-out lookups take their key from Name, not from CADPath
                        ' as the board and component lookups do.
                        Dim sName As String = System.IO.Path.GetFileNameWithoutExtension(objRevisions.objECAD.Boards(0).CompKeepIns(i).Name)
                        objDatabase.GetPLMIDForDocument(sName, sKeepInPLMID, True)
                        objDatabase.GetCachePathForDocument(sName, sKeepInSLDPath, True)
                        'Download from SWX.Works environment if the cached document doesn't exist
                        If Not sKeepInSLDPath Is Nothing AndAlso Not My.Computer.FileSystem.FileExists(sKeepInSLDPath) Then
                            clsSWFunc.Instance.DownloadFileFromPlatform(sKeepInPLMID, sKeepInSLDPath)
                            objRevisions.objECAD.Boards(0).CompKeepIns(i).CADPath = sKeepInSLDPath
                        End If
                    End If
                    If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(0).CompKeepIns(i).CADPath) Then
                        ReDim Preserve boardComponentList(tempCount)
                        boardComponentList(tempCount) = objRevisions.objECAD.Boards(0).CompKeepIns(i)
                        tempCount += 1 'don't want to reset this to 0 if there is actually a board outline
                    ElseIf objRevisions.objECAD.Boards(0).CompKeepIns(i).CADPath = "" Then
                        ShowFeedback(langStr(140, objRevisions.objECAD.Boards(0).CompKeepIns(i).Name, False), WARNING)
                    Else
                        ShowFeedback(langStr(143, objRevisions.objECAD.Boards(0).CompKeepIns(i).Name, objRevisions.objECAD.Boards(0).CompKeepIns(i).CADPath, False), ERR)
                    End If
                End If
                count += 1
                Call ProgressBarValue(count, listCount)
            Next i

            For i = 0 To objRevisions.objECAD.Boards(0).nRouteKeepOuts - 1
                If objRevisions.objECAD.Boards(0).RouteKeepOuts(i).IsFilteredOut = False Then
                    If clsOptions.Instance.IsSwXDotWorks Then  'Get the path to the cache folder from the local PDM database
                        Dim sKeepOutSLDPath As String = ""
                        Dim sKeepOutPLMID As String = ""
                        Dim sName As String = System.IO.Path.GetFileNameWithoutExtension(objRevisions.objECAD.Boards(0).RouteKeepOuts(i).Name)
                        objDatabase.GetPLMIDForDocument(sName, sKeepOutPLMID, True)
                        objDatabase.GetCachePathForDocument(sName, sKeepOutSLDPath, True)
                        'Download from SWX.Works environment if the cached document doesn't exist
                        If Not sKeepOutSLDPath Is Nothing AndAlso Not My.Computer.FileSystem.FileExists(sKeepOutSLDPath) Then
                            clsSWFunc.Instance.DownloadFileFromPlatform(sKeepOutPLMID, sKeepOutSLDPath)
                            objRevisions.objECAD.Boards(0).RouteKeepOuts(i).CADPath = sKeepOutSLDPath
                        End If
                    End If
                    If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(0).RouteKeepOuts(i).CADPath) Then
                        ReDim Preserve boardComponentList(tempCount)
                        boardComponentList(tempCount) = objRevisions.objECAD.Boards(0).RouteKeepOuts(i)
                        tempCount += 1 'don't want to reset this to 0 if there is actually a board outline
                    ElseIf objRevisions.objECAD.Boards(0).RouteKeepOuts(i).CADPath = "" Then
                        ShowFeedback(langStr(140, objRevisions.objECAD.Boards(0).RouteKeepOuts(i).Name, False), WARNING)
                    Else
                        ShowFeedback(langStr(144, objRevisions.objECAD.Boards(0).RouteKeepOuts(i).Name, objRevisions.objECAD.Boards(0).RouteKeepOuts(i).CADPath, False), ERR)
                    End If
                End If
                count += 1
                Call ProgressBarValue(count, listCount)
            Next i

            For i = 0 To objRevisions.objECAD.Boards(0).nCompKeepOuts - 1
                If objRevisions.objECAD.Boards(0).CompKeepOuts(i).IsFilteredOut = False Then
                    If clsOptions.Instance.IsSwXDotWorks Then 'Get the path to the cache folder from the local PDM database
                        Dim sKeepOutSLDPath As String = ""
                        Dim sKeepOutPLMID As String = ""
                        Dim sName As String = System.IO.Path.GetFileNameWithoutExtension(objRevisions.objECAD.Boards(0).CompKeepOuts(i).Name)
                        objDatabase.GetPLMIDForDocument(sName, sKeepOutPLMID, True)
                        objDatabase.GetCachePathForDocument(sName, sKeepOutSLDPath, True)
                        'Download from SWX.Works environment if the cached document doesn't exist
                        If Not sKeepOutSLDPath Is Nothing AndAlso Not My.Computer.FileSystem.FileExists(sKeepOutSLDPath) Then
                            clsSWFunc.Instance.DownloadFileFromPlatform(sKeepOutPLMID, sKeepOutSLDPath)
                            objRevisions.objECAD.Boards(0).CompKeepOuts(i).CADPath = sKeepOutSLDPath
                        End If
                    End If
                    If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(0).CompKeepOuts(i).CADPath) Then
                        ReDim Preserve boardComponentList(tempCount)
                        boardComponentList(tempCount) = objRevisions.objECAD.Boards(0).CompKeepOuts(i)
                        tempCount += 1 'don't want to reset this to 0 if there is actually a board outline
                    ElseIf objRevisions.objECAD.Boards(0).CompKeepOuts(i).CADPath = "" Then
                        ShowFeedback(langStr(140, objRevisions.objECAD.Boards(0).CompKeepOuts(i).Name, False), WARNING)
                    Else
                        ShowFeedback(langStr(145, objRevisions.objECAD.Boards(0).CompKeepOuts(i).Name, objRevisions.objECAD.Boards(0).CompKeepOuts(i).CADPath, False), ERR)
                    End If
                End If
                count += 1
                Call ProgressBarValue(count, listCount)
            Next i

            For i = 0 To objRevisions.objECAD.Boards(0).nViaKeepOuts - 1
                If objRevisions.objECAD.Boards(0).ViaKeepOuts(i).IsFilteredOut = False Then
                    If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(0).ViaKeepOuts(i).CADPath) Then
                        ReDim Preserve boardComponentList(tempCount)
                        boardComponentList(tempCount) = objRevisions.objECAD.Boards(0).ViaKeepOuts(i)
                        tempCount += 1 'don't want to reset this to 0 if there is actually a board outline
                    ElseIf objRevisions.objECAD.Boards(0).ViaKeepOuts(i).CADPath = "" Then
                        ShowFeedback(langStr(140, objRevisions.objECAD.Boards(0).ViaKeepOuts(i).Name, False), WARNING)
                    Else
                        ShowFeedback(langStr(146, objRevisions.objECAD.Boards(0).ViaKeepOuts(i).Name, objRevisions.objECAD.Boards(0).ViaKeepOuts(i).CADPath, False), ERR)
                    End If
                End If

                count += 1
                Call ProgressBarValue(count, listCount)
            Next i

            For i = 0 To objRevisions.objECAD.Boards(0).nTraceKeepOuts - 1
                If objRevisions.objECAD.Boards(0).TraceKeepOuts(i).IsFilteredOut = False Then
                    If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(0).TraceKeepOuts(i).CADPath) Then
                        ReDim Preserve boardComponentList(tempCount)
                        boardComponentList(tempCount) = objRevisions.objECAD.Boards(0).TraceKeepOuts(i)
                        tempCount += 1 'don't want to reset this to 0 if there is actually a board outline
                    ElseIf objRevisions.objECAD.Boards(0).TraceKeepOuts(i).CADPath = "" Then
                        ShowFeedback(langStr(140, objRevisions.objECAD.Boards(0).TraceKeepOuts(i).Name, False), WARNING)
                    Else
                        ShowFeedback(langStr(147, objRevisions.objECAD.Boards(0).TraceKeepOuts(i).Name, objRevisions.objECAD.Boards(0).TraceKeepOuts(i).CADPath, False), ERR)
                    End If
                End If

                count += 1
                Call ProgressBarValue(count, listCount)
            Next i

            For i = 0 To objRevisions.objECAD.Boards(0).nTestPKeepOuts - 1
                If objRevisions.objECAD.Boards(0).TestPKeepOuts(i).IsFilteredOut = False Then
                    If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(0).TestPKeepOuts(i).CADPath) Then
                        ReDim Preserve boardComponentList(tempCount)
                        boardComponentList(tempCount) = objRevisions.objECAD.Boards(0).TestPKeepOuts(i)
                        tempCount += 1 'don't want to reset this to 0 if there is actually a board outline
                    ElseIf objRevisions.objECAD.Boards(0).TestPKeepOuts(i).CADPath = "" Then
                        ShowFeedback(langStr(140, objRevisions.objECAD.Boards(0).TestPKeepOuts(i).Name, False), WARNING)
                    Else
                        ShowFeedback(langStr(148, objRevisions.objECAD.Boards(0).TestPKeepOuts(i).Name, objRevisions.objECAD.Boards(0).TestPKeepOuts(i).CADPath, False), ERR)
                    End If
                End If

                count += 1
                Call ProgressBarValue(count, listCount)
            Next i

            For i = 0 To objRevisions.objECAD.Boards(0).nSilkKeepOuts - 1
                If objRevisions.objECAD.Boards(0).SilkKeepOuts(i).IsFilteredOut = False Then
                    If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(0).SilkKeepOuts(i).CADPath) Then
                        ReDim Preserve boardComponentList(tempCount)
                        boardComponentList(tempCount) = objRevisions.objECAD.Boards(0).SilkKeepOuts(i)
                        tempCount += 1 'don't want to reset this to 0 if there is actually a board outline
                    ElseIf objRevisions.objECAD.Boards(0).SilkKeepOuts(i).CADPath = "" Then
                        ShowFeedback(langStr(140, objRevisions.objECAD.Boards(0).SilkKeepOuts(i).Name, False), WARNING)
                    Else
                        ShowFeedback(langStr(149, objRevisions.objECAD.Boards(0).SilkKeepOuts(i).Name, objRevisions.objECAD.Boards(0).SilkKeepOuts(i).CADPath, False), ERR)
                    End If
                End If
                count += 1
                Call ProgressBarValue(count, listCount)
            Next i

            For i = 0 To objRevisions.objECAD.Boards(0).nHoleKeepOuts - 1
                If objRevisions.objECAD.Boards(0).HoleKeepOuts(i).IsFilteredOut = False Then
                    If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(0).HoleKeepOuts(i).CADPath) Then
                        ReDim Preserve boardComponentList(tempCount)
                        boardComponentList(tempCount) = objRevisions.objECAD.Boards(0).HoleKeepOuts(i)
                        tempCount += 1 'don't want to reset this to 0 if there is actually a board outline
                    ElseIf objRevisions.objECAD.Boards(0).HoleKeepOuts(i).CADPath = "" Then
                        ShowFeedback(langStr(140, objRevisions.objECAD.Boards(0).HoleKeepOuts(i).Name, False), WARNING)
                    Else
                        ShowFeedback(langStr(150, objRevisions.objECAD.Boards(0).HoleKeepOuts(i).Name, objRevisions.objECAD.Boards(0).HoleKeepOuts(i).CADPath, False), ERR)
                    End If
                End If
                count += 1
                Call ProgressBarValue(count, listCount)
            Next i

            For i = 0 To objRevisions.objECAD.Boards(0).nOtherOutlines - 1
                If objRevisions.objECAD.Boards(0).OtherOutlines(i).IsFilteredOut = False Then
                    If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(0).OtherOutlines(i).CADPath) Then
                        ReDim Preserve boardComponentList(tempCount)
                        boardComponentList(tempCount) = objRevisions.objECAD.Boards(0).OtherOutlines(i)
                        tempCount += 1 'don't want to reset this to 0 if there is actually a board outline
                    ElseIf objRevisions.objECAD.Boards(0).OtherOutlines(i).CADPath = "" Then
                        ShowFeedback(langStr(140, objRevisions.objECAD.Boards(0).OtherOutlines(i).Name, False), WARNING)
                    Else
                        ShowFeedback(langStr(151, objRevisions.objECAD.Boards(0).OtherOutlines(i).Name, objRevisions.objECAD.Boards(0).OtherOutlines(i).CADPath, False), ERR)
                    End If
                End If
                count += 1
                Call ProgressBarValue(count, listCount)
            Next i

            For i = 0 To objRevisions.objECAD.Boards(0).nSoldermaskKeepOuts - 1
                If objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(i).IsFilteredOut = False Then
                    If My.Computer.FileSystem.FileExists(objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(i).CADPath) Then
                        ReDim Preserve boardComponentList(tempCount)
                        boardComponentList(tempCount) = objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(i)
                        tempCount += 1 'don't want to reset this to 0 if there is actually a board outline
                    ElseIf objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(i).CADPath = "" Then
                        ShowFeedback(langStr(140, objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(i).Name, False), WARNING)
                    Else
                        ShowFeedback(langStr(2711, objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(i).Name, objRevisions.objECAD.Boards(0).SoldermaskKeepOuts(i).CADPath, False), ERR)
                    End If
                End If
                count += 1
                Call ProgressBarValue(count, listCount)
            Next i
            'Note - alternative solder mask keepout export methodology has no code to support
            'adding alternative solder masks to the assembly.
        End If 'If option is set

        'make sure the progressbar is at 100%
        Call ProgressBarValue(listCount, listCount)

        ' The array is Nothing only when no item passed the existence check. That case shows a
        ' user message and still returns True, so callers do not treat it as a failure.
        If IsNothing(boardComponentList) = False Then

            ' The order of these tests decides which message appears; the first match wins.
            If clsOptions.Instance.FixComponents And clsOptions.Instance.FeatureTreeName > 0 Then
                ShowFeedback(langStr(40, False), NORMAL) 'this will auto-sort at the end of function objCADinterface.addComponentsToAssembly
            ElseIf clsOptions.Instance.FixComponents = False And clsOptions.Instance.FeatureTreeName > 0 Then
                ShowFeedback(langStr(41, False), NORMAL)
            ElseIf clsOptions.Instance.FixComponents And clsOptions.Instance.FeatureTreeName = 0 Then
                ShowFeedback(langStr(42, False), NORMAL)
            Else
                ShowFeedback(langStr(6, False), NORMAL)
            End If

            'the system will change the form to where we want it during inserting components.
            FormOnTop(True)

            ' The result of the insertion becomes this function's result, and the message above is
            ' shown before it begins.
            Return objCADInterface.AddComponentsToAssembly(boardComponentList, objRevisions.SourceAppName, True, objRevisions.ECADFilePath, False, False)

        Else
            ShowFeedback(langStr(43, False), ERR) 'nothing has come in.  The only time this should get hit is there is just two board outlines
            Return True
        End If

    End Function
#End Region

#Region "Add Notes to Assembly"
    ''' <summary>
    ''' Adds the notes of board 0 that are not filtered out. This always returns True, whatever
    ''' AddAnnotation does.
    ''' </summary>
    Private Function AddNotesToAssembly() As Boolean

        Dim count As Integer = 0

        ' Only board 0 holds the notes that are added.
        Dim iNumberOfNotes As Integer = objRevisions.objECAD.Boards(0).nNotes
        For count = 0 To iNumberOfNotes - 1
            If Not objRevisions.objECAD.Boards(0).Notes(count).IsFilteredOut Then
                objCADInterface.AddAnnotation(objRevisions.objECAD.Boards(0).Notes(count), False) 'just want to add notes first
            End If
        Next

        Return True

    End Function
#End Region

    ''' <summary>
    ''' Opens the export wizard, with the second flag set only when the document's CW_SourceFile
    ''' property names an EDMD file.
    ''' </summary>
    Public Sub ShowExportWizard()
        Dim bFound As Boolean
        Dim valout As String
        ' An empty document name is passed, and bFound reports whether the property exists.
        valout = objCADInterface.GetCustomProperty("", "CW_SourceFile", bFound)
        ' AndAlso stops at a missing or empty value, so IsEDMDFile never receives an empty string.
        If bFound AndAlso valout <> "" AndAlso EDMD.EDMDMain.IsEDMDFile(valout) Then
            objCADInterface.ShowExportWizard(False, True)
        Else
            objCADInterface.ShowExportWizard(False, False)
        End If
    End Sub

    ''' <summary>
    ''' Ignored unless ImportFromCAD is set.
    ''' </summary>
    Private Sub objCADInterface_WizardCompleted()
        If Not ImportFromCAD Then Exit Sub
        ' The form is shown again before syncing to ECAD.
        Me.Show()
        Call SyncToECAD(True)
    End Sub

    ''' <summary>
    ''' Only the plated and non-plated lists are taken over; other members of objMainFormHoleslist
    ''' keep their values. objMainFormHoleslist must already be set.
    ''' </summary>
    Private Sub objCADInterface_FillMainFormHolesList(ByRef objModifiedHolesList As clsHolesList)
        objMainFormHoleslist.listNonPlatedHoles = objModifiedHolesList.listNonPlatedHoles
        objMainFormHoleslist.listPlatedHoles = objModifiedHolesList.listPlatedHoles
    End Sub


End Class
