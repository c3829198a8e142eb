Imports System.IO
Imports cwDatabase
Imports cwEDMDUDT
Imports cwUDTDEF

<Collection("Library store")>
Public Class MessagingTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets a unique root. The watched folder is root\shared, and the store lives in
    ''' root\store, outside the watched tree.
    ''' </summary>
    Private ReadOnly mRoot As String = Path.Combine(Path.GetTempPath(), "cwmsg-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly mShared As String = Path.Combine(mRoot, "shared")
    ''' <summary>
    ''' The MessageCreated handler adds to this list while RaisedFiles reads it during polling, so
    ''' both lock on the list itself.
    ''' </summary>
    Private ReadOnly mRaised As New List(Of (Sender As Object, Msg As clsDatabase.Message))

    Public Sub New()
        Directory.CreateDirectory(mShared)
        Assert.True(clsLibrary.Instance.SetupCWLibrary(Path.Combine(mRoot, "store"), True))
        ' The handler is added per test instance and removed in Dispose. Without the removal, the
        ' shared Messaging event would keep writing into the list of a finished test.
        AddHandler Messaging.MessageCreated, AddressOf OnCreated
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Watching stops before the handler is removed and before the folder it watches is
        ' deleted.
        Messaging.Stop()
        RemoveHandler Messaging.MessageCreated, AddressOf OnCreated
        Directory.Delete(mRoot, True)
    End Sub

    Private Sub OnCreated(ByVal sender As Object, ByVal msg As clsDatabase.Message)
        SyncLock mRaised
            mRaised.Add((sender, msg))
        End SyncLock
    End Sub

    ' A small baseline of board PCB1 written as <shared>\PCB1\<name>.
    Private Function Drop(ByVal name As String) As String
        ' The outline is a 50 x 40 mm closed polygon; the last point repeats (0,0) to close it.
        Dim revs As New clsECADRevisions With {.BoardName = "PCB1"}
        revs.AddRevision()
        Dim b = revs.objECAD.NewBoard("PCB1")
        b.Height = 1.6
        Dim o = b.Shape.AddExtrusion(, 1.6)
        o.AddPoint(0, 0) : o.AddPoint(50, 0) : o.AddPoint(50, 40) : o.AddPoint(0, 0)
        Dim f = Path.Combine(mShared, "PCB1", name)
        Assert.True(EDMD.EDMDMain.FromUDT("PCB1", revs, -1, EDMD.EDMDBase.UnitsEnum.unit_mm, EDMD.EDMDBase.AngularUnitsEnum.angunit_degree,
                                           "ECADSYSTEM", 1, ".", False).Save(f, True, False, 1, ".", True))
        Return f
    End Function

    ''' <summary>
    ''' Polls every 50 ms and fails the test with "timed out" once 8000 ms pass without cond
    ''' returning True.
    ''' </summary>
    Private Shared Sub WaitFor(ByVal cond As Func(Of Boolean))
        Dim sw = Diagnostics.Stopwatch.StartNew()
        Do Until cond()
            Assert.True(sw.ElapsedMilliseconds < 8000, "timed out")
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    Private Function RaisedFiles() As String()
        SyncLock mRaised
            Return mRaised.Select(Function(r) r.Msg.Filename).ToArray()
        End SyncLock
    End Function

    Private Function Inbox(ByVal all As Boolean) As String()
        Dim m = Messaging.GetMessages(mShared, all, False, 0)
        Return If(m Is Nothing, Nothing, m.Select(Function(x) x.Filename).ToArray())
    End Function

    <Fact>
    Public Sub NewMessageRaisesOnceIsUnreadThenReadThenDeleted()
        Messaging.Start(mShared)
        ' This drop also creates the PCB1 folder, yet the final check expects a single raise for
        ' a.
        Dim a = Drop("ECAD_a.idx")       ' its board folder is new as well
        WaitFor(Function() RaisedFiles().Length >= 1)
        Dim b = Drop("ECAD_b.idz")       ' events arrive in order: a second raise for a would come before b's
        WaitFor(Function() RaisedFiles().Length >= 2)
        Assert.Equal({a, b}, RaisedFiles())

        ' The event sender is the EDMDMain read from the dropped file.
        Dim main = Assert.IsAssignableFrom(Of EDMD.EDMDMain)(mRaised(0).Sender)
        Assert.Equal((a, "PCB1"), (main.fileName, main.boardInfo.boardName))
        Dim msg = mRaised(0).Msg
        Assert.Equal(("New", 0, 0), (msg.MessageType, msg.IsRead, msg.Mailbox))
        Assert.Equal({b, a}.OrderBy(Function(x) x), Inbox(False).OrderBy(Function(x) x))
        ' The same GetMessages result is assignable to clsMailBox.
        Dim icon As clsMailBox = Messaging.GetMessages(mShared, False, False, 0)
        Assert.NotNull(icon)

        ' Once both are marked read (1), the unread view (False) is Nothing while the full view
        ' still holds both.
        Messaging.UpdateMessage(a, 1)
        Messaging.UpdateMessage(b, 1)
        Assert.Null(Inbox(False))
        Assert.Equal(2, Inbox(True).Length)

        ' A Nothing argument is accepted. Deleting a's message removes the file from disk too,
        ' leaving only b.
        Messaging.DeleteMessages(Nothing)
        Messaging.DeleteMessages(Messaging.GetMessages(mShared, True, False, 0).Where(Function(m) m.Filename = a).ToArray())
        Assert.False(File.Exists(a))
        Assert.Equal({b}, Inbox(True))
    End Sub

    <Fact>
    Public Sub OwnMessageIsASentItemAndRaisesNothing()
        Messaging.Start(mShared)
        Dim own = Drop("MCAD_Change_20240101_120000_1.idx")
        Dim other = Drop("ECAD_c.idx")
        ' The raise count alone does not show that the sent item was stored, so the wait also
        ' polls mailbox 1.
        WaitFor(Function() RaisedFiles().Length >= 1 AndAlso Messaging.GetMessages(mShared, True, True, 1) IsNot Nothing)
        Assert.Equal({other}, RaisedFiles())
        Assert.Equal({other}, Inbox(True))
        Assert.Equal(own, Messaging.GetMessages(mShared, False, False, 1).Single().Filename)

        ' after a sync the sent files of the board folder are registered as read
        Messaging.UpdateMessage(Path.GetDirectoryName(own), 1, 1)
        Assert.Null(Messaging.GetMessages(mShared, False, False, 1))
        Assert.Equal(own, Messaging.GetMessages(mShared, True, True, 1).Single().Filename)
        Assert.Equal({other}, Inbox(False))
    End Sub

    <Fact>
    Public Sub SyncReadsFilesWrittenWhileNotWatchingAndDropsMissingOnes()
        Dim a = Drop("ECAD_a.idx")
        ' junk.idx is not a valid message, and gone.idx is in the store but not on disk. After
        ' SyncToDB, only a is listed.
        File.WriteAllText(Path.Combine(mShared, "PCB1", "junk.idx"), "not a message")
        clsDatabase.SaveMessage(New clsDatabase.Message With {.Filename = Path.Combine(mShared, "PCB1", "gone.idx")})
        Assert.Equal(Date.MinValue, Messaging.GetLastSynchronisation())

        Messaging.SyncToDB(mShared, True, False)
        Assert.Equal({a}, Inbox(False))
        Assert.NotEqual(Date.MinValue, Messaging.GetLastSynchronisation())
        ' A folder outside the synchronised root gives Nothing.
        Assert.Null(Messaging.GetMessages(Path.Combine(mRoot, "other"), True, False, 0))

        ' a file the store already knows raises nothing when written again after Start
        Messaging.UpdateMessage(a, 1)
        Messaging.Start(mShared)
        ' Writing a again raises nothing because the store already holds it; only b is raised.
        Drop("ECAD_a.idx")
        Dim b = Drop("ECAD_b.idx")
        WaitFor(Function() RaisedFiles().Length >= 1)
        Assert.Equal({b}, RaisedFiles())
        Assert.Equal({b}, Inbox(False))
    End Sub
End Class
