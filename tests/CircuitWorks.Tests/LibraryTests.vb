Imports cwDatabase
Imports cwUDTDEF
Imports cwUDTDEF.clsBaseComponent

' The store is one per program (clsLibrary.Instance): every test class that opens it belongs to this collection.
<Collection("Library store")>
Public Class LibraryTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own folder under the temp directory, so the store files of one test are
    ''' never read by another. Dispose deletes the folder recursively.
    ''' </summary>
    Private ReadOnly folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "cwlib-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' clsLibrary.Instance is one store shared by the whole program. That is why this class and
    ''' MessagingTests sit in the same xUnit collection, which keeps them from running in parallel.
    ''' </summary>
    Private ReadOnly store As clsLibrary = clsLibrary.Instance

    Public Sub New()
        ' The constructor passes True to open the folder. Reload passes False to reopen the same
        ' folder, so each check after a reload reads what earlier calls saved.
        Assert.True(store.SetupCWLibrary(folder, True))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(folder, True)
    End Sub

    ''' <summary>
    ''' Used between steps so that the assertions that follow check what was persisted, not only the
    ''' in-memory tables.
    ''' </summary>
    Private Function Reload() As Boolean
        Return store.SetupCWLibrary(folder, False)
    End Function

    ''' <summary>
    ''' The defaults are the name and part number the first test adds, so Part() with no arguments
    ''' looks up that same library entry.
    ''' </summary>
    Private Shared Function Part(Optional ByVal name As String = "R0805", Optional ByVal pn As String = "RES-10K") As clsComponent
        Return New clsComponent With {.Name = name, .PartNumber = pn, .Height = 0.6}
    End Function

    <Fact>
    Public Sub ComponentIsAddedFoundUpdatedAndDeletedAcrossReloads()
        Dim c = Part()
        c.CADPath = "/models/r0805.sldprt" : c.CADConfig = "0.6mm"
        Assert.True(store.AddComponent(c, ""))
        Assert.True(Reload())

        ' "r0805 " and "res-10k" are expected to match the stored "R0805" and "RES-10K". The match
        ' copies CADPath, CADConfig, Buildstatus CAD and the stored ID into the object passed in.
        Dim found = Part("r0805 ", "res-10k")      ' case and spaces do not matter
        Assert.True(store.IsComponentInLibrary(found, False, True, False, False))
        Assert.Equal(("/models/r0805.sldprt", "0.6mm", enmBuildStatus.CAD, c.ID),
                     (found.CADPath, found.CADConfig, found.Buildstatus, found.ID))

        found.CADPath = "/models/r0805b.sldprt"
        Assert.True(store.UpdateComponent(CInt(found.ID), found, ""))
        Dim other = Part("C0603", "CAP-1U")
        other.CADPath = "/models/c0603.sldprt"
        store.AddComponent(other, "")
        ' other is added after a reload, yet its ID differs from c's, so IDs keep counting across
        ' reloads instead of starting over.
        Assert.NotEqual(c.ID, other.ID)            ' ids go on after a reload
        Assert.True(Reload())
        Dim again = Part()
        Assert.True(store.IsComponentInLibrary(again, False, True, False, False))
        Assert.Equal("/models/r0805b.sldprt", again.CADPath)
        ' There are two rows, the updated R0805 and C0603. UpdateComponent replaced the R0805 row
        ' rather than adding a third.
        Assert.Equal(2, store.ComponentTable.Rows.Count)

        Assert.True(store.DeleteComponent(again.ID))
        ' A second delete of the same ID returns False.
        Assert.False(store.DeleteComponent(again.ID))
        Assert.True(Reload())
        Dim gone = Part()
        ' Buildstatus is preset to CAD so the test can see that a failed lookup sets it back to
        ' CanBuild.
        gone.Buildstatus = enmBuildStatus.CAD
        Assert.False(store.IsComponentInLibrary(gone, False, True, False, False))
        Assert.Equal(enmBuildStatus.CanBuild, gone.Buildstatus)    ' no longer marked as having a model
        Assert.True(store.IsComponentInLibrary(Part("C0603", "CAP-1U"), False, False, False, False))
    End Sub

    <Fact>
    Public Sub AddingNeedsAModelAndStaleGeneratedModelsAreBuiltAgain()
        Dim updated As Boolean
        Dim noModel = Part()
        ' With the second argument True but no CADPath, the part is not added: the call returns
        ' False and leaves updated False.
        Assert.False(store.IsComponentInLibrary(noModel, True, True, False, updated))
        Assert.False(updated)

        Dim built = Part()
        built.CADPath = "/models/r0805.sldprt" : built.InHouseComponent = True
        ' Once CADPath and InHouseComponent are set, the same call adds the part and sets updated
        ' True. The next line shows that a different part number does not match.
        Assert.True(store.IsComponentInLibrary(built, True, False, False, updated))
        Assert.True(updated)
        Assert.False(store.IsComponentInLibrary(Part("R0805", "RES-22K"), False, False, False, False))

        Dim taller = Part() : taller.Height = 1.2
        ' A height difference still matches when the fourth argument is False. With True the
        ' lookup fails and the part is marked CanRebuild.
        Assert.True(store.IsComponentInLibrary(taller, False, True, False, False))   ' height alone is no mismatch
        Assert.False(store.IsComponentInLibrary(taller, False, True, True, False))
        Assert.Equal(enmBuildStatus.CanRebuild, taller.Buildstatus)
    End Sub

    <Fact>
    Public Sub ModelDocumentsAreFoundByFileName()
        store.AddBoardComponent(New clsBoard With {.CADPath = "/boards/main.sldprt"}, "PLM-7", "")
        store.AddComponent(New clsComponent With {.Name = "U1", .CADPath = "/models/u1.sldprt", .swDocID = "D-3"}, "")
        Dim id As String = Nothing, path As String = ""
        ' And (not AndAlso) runs both lookups. With True, "main" finds the board added by
        ' AddBoardComponent. With False, "U1.SLDPRT" and "u1.sldprt" both find the component. With
        ' True, "u1" finds nothing and sets path to Nothing.
        Assert.True(store.GetPLMIDForDocument("main", id, True) And store.GetCachePathForDocument("main", path, True))
        Assert.Equal(("PLM-7", "/boards/main.sldprt"), (id, path))
        Assert.True(store.GetPLMIDForDocument("U1.SLDPRT", id, False) And store.GetCachePathForDocument("u1.sldprt", path, False))
        Assert.Equal(("D-3", "/models/u1.sldprt"), (id, path))
        Assert.False(store.GetCachePathForDocument("u1", path, True))
        Assert.Null(path)
    End Sub

    <Fact>
    Public Sub MessagesAndTheirReadStateSurviveAReload()
        ' Messages are keyed by Filename. A second SaveMessage for the same file returns False and
        ' updates the stored Timestamp to 30.
        Dim inbox = New clsDatabase.Message With {.Filename = "/share/B1/ECAD_1.idx", .MessageType = "Change", .Timestamp = 20}
        Assert.True(clsDatabase.SaveMessage(inbox))
        inbox.Timestamp = 30
        Assert.False(clsDatabase.SaveMessage(inbox))         ' same file: updated, not added
        clsDatabase.SaveMessage(New clsDatabase.Message With {.Filename = "/share/B1/ECAD_0.idx", .MessageType = "New", .Timestamp = 10})
        clsDatabase.SaveMessage(New clsDatabase.Message With {.Filename = "/share/B1/MCAD_1.idx", .Mailbox = 1})
        ' The lower-case name finds "/share/B1/ECAD_0.idx", so file names match regardless of
        ' case.
        Assert.True(clsDatabase.MarkRead("/share/b1/ecad_0.idx"))
        Dim synced = New Date(2024, 5, 6, 7, 8, 9)
        clsDatabase.LastSynchronisation = synced
        Assert.True(Reload())

        ' Mailbox 0 lists the newest first (timestamp 30 before 10). The MCAD file saved with
        ' Mailbox 1 does not appear.
        Assert.Equal({"/share/B1/ECAD_1.idx", "/share/B1/ECAD_0.idx"}, clsDatabase.GetMessages(0).Select(Function(m) m.Filename))
        ' IsRead is kept as a number: the ECAD_0 message marked read comes back as 1 after the
        ' reload.
        Assert.Equal({1}, clsDatabase.GetMessages(0).Skip(1).Select(Function(m) m.IsRead))
        ' The second argument True leaves out the read ECAD_0, so only ECAD_1 remains.
        Assert.Equal({"/share/B1/ECAD_1.idx"}, clsDatabase.GetMessages(0, True).Select(Function(m) m.Filename))
        Assert.Equal(30L, clsDatabase.GetMessage("/share/B1/ECAD_1.idx").Timestamp)
        Assert.Single(clsDatabase.GetMessages(1))
        Assert.Equal(synced, clsDatabase.LastSynchronisation)

        Assert.True(clsDatabase.DeleteMessage("/share/B1/MCAD_1.idx"))
        ' MarkRead returns False for a message that has been deleted.
        Assert.False(clsDatabase.MarkRead("/share/B1/MCAD_1.idx"))
        Assert.True(Reload())
        Assert.Empty(clsDatabase.GetMessages(1))
    End Sub

    <Fact>
    Public Sub AMissingOrBrokenStoreIsNotOpened()
        ' A folder that does not exist is not opened. A truncated XML file is not opened even with
        ' True. After that, StorePath is empty and LastSynchronisation is Date.MinValue.
        Assert.False(store.SetupCWLibrary(IO.Path.Combine(folder, "none"), False))
        Dim broken = IO.Path.Combine(folder, "broken.xml")
        IO.File.WriteAllText(broken, "<CWLibrary><Components>")
        Assert.False(store.SetupCWLibrary(broken, True))
        Assert.Equal("", store.StorePath)
        Assert.Equal(Date.MinValue, clsDatabase.LastSynchronisation)
    End Sub

End Class
