Imports CircuitWorks

''' <summary>
''' Does what the CAD add-in does with CircuitWorks: creates the main window with New frmCWMain(False), which starts EDMD
''' messaging on the shared folder of the options, calls the window's public members for one command as an API call,
''' prints the result and leaves the window to the user (closing it ends the host).
''' Host.exe open|build|annotate|unannotate|cancelannotate|properties|referenced|export|sync &lt;board file&gt; [assembly path]
''' Host.exe library|options|help [topic]
''' </summary>
Module Host

    Private frm As frmCWMain

    Sub Main(ByVal args() As String)
        Application.EnableVisualStyles()
        Dim cmd = If(args.Length > 0, args(0).ToLowerInvariant(), "")
        Dim file = If(args.Length > 1, IO.Path.GetFullPath(args(1)), "")
        frm = New frmCWMain(False)
        frm.Show()
        frm.IsAPICall = True
        Dim ok As Boolean = True
        Select Case cmd
            Case "library" : frm.ShowLibrary(False)
            Case "options" : ok = frm.ShowOptions()
            Case "help" : frm.ShowHelpTopics(False, If(args.Length > 1, CInt(args(1)), 50))
            Case "open" : ok = Open(file)
            Case "sync" : ok = Open(file) : frm.SyncToECAD(False)
            Case "build" : ok = Open(file) AndAlso frm.Build(True, If(args.Length > 2, IO.Path.GetFullPath(args(2)), ""))
            Case Else
                ok = Open(file) AndAlso frm.Build(True)
                If Not ok Then Exit Select
                Select Case cmd
                    Case "annotate" : ok = frm.AddAnnotations("RefDes", "PartNumber", 0, True)
                    Case "unannotate" : ok = frm.AddAnnotations("RefDes", "", 0, True) AndAlso frm.DeleteAnnotations()
                    Case "cancelannotate"
                        ' the user cancels while the add-in scans the components: the cancel waits in the window's queue
                        ' and lands at the scan's first DoEvents, however short the scan
                        frm.BeginInvoke(New MethodInvoker(AddressOf frm.CancelAnnotations))
                        ok = Not frm.AddAnnotations("RefDes", "", 0, True)
                    Case "properties"
                        ' the user picks the first component in the CAD assembly
                        CreateObject("SldWorks.Application").ActiveDoc.GetComponents(True)(0).Select4(False, Nothing, False)
                        frm.ShowPropertiesInSW()
                    Case "referenced"
                        frm.ActiveMdiChild.Close()
                        Dim child = frm.OpenReferencedECADFile()
                        ok = child IsNot Nothing
                        If ok Then Console.WriteLine("reopened " & child.Text)
                    Case "export" : frm.ShowExportWizard()
                    Case Else
                        Console.WriteLine("unknown command: " & cmd) : ok = False
                End Select
        End Select
        Console.WriteLine(cmd & If(ok, " done", " failed"))
        frm.IsAPICall = False
        Application.Run(frm)
        frm.DetachEventHandlers()
    End Sub

    ' Opens the board as the add-in does and reports what the window holds.
    Private Function Open(ByVal file As String) As Boolean
        If Not frm.OpenECADFile(file) Then Return False
        frm.ApplyFiltersOnOpenedFile()
        Dim name = CType(frm.ActiveMdiChild, frmCWChild).objRevisions.BoardName
        Dim revs = frm.GetECADObjectFromChildWindow(name)
        Console.WriteLine(name & ": " & revs.objECAD.Boards(0).nComponents & " components, " & revs.nRevisions & " revision(s)")
        Return True
    End Function

End Module
