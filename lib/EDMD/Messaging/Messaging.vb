Imports cwDatabase

Namespace cwEDMDUDT
    ''' <summary>EDMD messaging over the shared folder: a watcher on the folder and its board folders records
    ''' each new message file (.idx/.idz) in the message store (cwDatabase.clsDatabase) and raises
    ''' MessageCreated; the program's own files (name contains MCAD_) are kept as sent items and raise nothing.
    ''' Mailbox 0 is the inbox, 1 the sent items.</summary>
    Public Class Messaging
        ''' <summary>sender is the message's EDMD.EDMDMain (header only). Raised on the watcher's thread.</summary>
        Public Shared Event MessageCreated(ByVal sender As Object, ByVal msg As clsDatabase.Message)

        Private Shared mWatcher As FileSystemWatcher
        ' files the current watcher has taken (Created and Changed both fire for one new file)
        Private Shared ReadOnly mSeen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly mGate As New Object
        Private Const WaitMs As Integer = 5000

        ''' <summary>Watches sharedFolder (after reading into the store what arrived while nobody watched).</summary>
        Public Shared Sub Start(ByVal sharedFolder As String)
            [Stop]()
            If String.IsNullOrEmpty(sharedFolder) OrElse Not Directory.Exists(sharedFolder) Then Return
            Dim w As New FileSystemWatcher(sharedFolder) With {.IncludeSubdirectories = True,
                .NotifyFilter = NotifyFilters.FileName Or NotifyFilters.DirectoryName Or NotifyFilters.LastWrite}
            AddHandler w.Created, AddressOf OnEvent
            AddHandler w.Changed, AddressOf OnEvent
            AddHandler w.Renamed, AddressOf OnEvent
            AddHandler w.Deleted, AddressOf OnEvent
            SyncLock mGate
                mWatcher = w
            End SyncLock
            w.EnableRaisingEvents = True
            SyncToDB(sharedFolder, True, False)
        End Sub

        Public Shared Sub Reset(ByVal sharedFolder As String)
            [Stop]()
            Start(sharedFolder)
        End Sub

        Public Shared Sub [Stop]()
            Dim w As FileSystemWatcher
            SyncLock mGate
                w = mWatcher : mWatcher = Nothing : mSeen.Clear()
            End SyncLock
            If w Is Nothing Then Return
            w.EnableRaisingEvents = False
            w.Dispose()
        End Sub

        ''' <summary>The messages of a mailbox (sent items when sentItems) under sharedFolder, newest first:
        ''' all of them, or only the unread ones (the new-mail icons). Nothing when none.</summary>
        Public Shared Function GetMessages(ByVal sharedFolder As String, ByVal allMessages As Boolean, ByVal sentItems As Boolean,
                                           ByVal mailbox As Integer) As clsDatabase.Message()
            Dim list = clsDatabase.GetMessages(If(sentItems, 1, mailbox), Not allMessages).
                Where(Function(m) IsUnder(m.Filename, sharedFolder)).ToArray()
            Return If(list.Length = 0, Nothing, list)
        End Function

        ''' <summary>A file: sets its read state (1 read). A folder: registers its message files of the mailbox
        ''' (1 the MCAD_ files, 0 the others, -1 all) with that state, e.g. the sent files after a sync.</summary>
        Public Shared Sub UpdateMessage(ByVal fileOrFolder As String, ByVal state As Integer, Optional ByVal mailbox As Integer = -1)
            If String.IsNullOrEmpty(fileOrFolder) Then Return
            If Not Directory.Exists(fileOrFolder) Then
                clsDatabase.MarkRead(fileOrFolder, state)
                Return
            End If
            For Each f In MessageFiles(fileOrFolder, SearchOption.TopDirectoryOnly)
                If mailbox >= 0 AndAlso BoxOf(f) <> mailbox OrElse clsDatabase.MarkRead(f, state) Then Continue For
                Dim main = Load(f)
                If main IsNot Nothing Then Register(main, f, state, False)
            Next
        End Sub

        ''' <summary>Reads sharedFolder into the store: files not yet stored are added (read with markRead);
        ''' with removeMissing, messages whose files are gone are removed.</summary>
        Public Shared Sub SyncToDB(ByVal sharedFolder As String, ByVal removeMissing As Boolean, ByVal markRead As Boolean)
            If removeMissing Then
                For Each m In clsDatabase.GetMessages(0).Concat(clsDatabase.GetMessages(1))
                    If Not File.Exists(m.Filename) Then clsDatabase.DeleteMessage(m.Filename)
                Next
            End If
            If String.IsNullOrEmpty(sharedFolder) OrElse Not Directory.Exists(sharedFolder) Then Return
            For Each f In MessageFiles(sharedFolder, SearchOption.AllDirectories)
                If clsDatabase.GetMessage(f) IsNot Nothing Then Continue For
                Dim main = Load(f)
                If main IsNot Nothing Then Register(main, f, If(markRead, 1, 0), True)
            Next
            clsDatabase.LastSynchronisation = Date.Now
        End Sub

        ''' <summary>Removes the messages and their files; a message whose file cannot be deleted stays.</summary>
        Public Shared Sub DeleteMessages(ByVal messages As clsDatabase.Message())
            If messages Is Nothing Then Return
            For Each m In messages
                If m Is Nothing Then Continue For
                Try
                    If File.Exists(m.Filename) Then File.Delete(m.Filename)
                    clsDatabase.DeleteMessage(m.Filename)
                Catch ex As Exception
                    ' locked or read-only: the entry stays listed
                End Try
            Next
        End Sub

        ''' <summary>When the store last read the shared folder; Nothing (MinValue) when never.</summary>
        Public Shared Function GetLastSynchronisation() As Date
            Return clsDatabase.LastSynchronisation
        End Function

#Region "Watcher"
        Private Shared Sub OnEvent(ByVal sender As Object, ByVal e As FileSystemEventArgs)
            ' an exception on the watcher's thread would end the program
            Try
                Dim renamed = TryCast(e, RenamedEventArgs)
                If renamed IsNot Nothing Then Forget(renamed.OldFullPath)
                If e.ChangeType = WatcherChangeTypes.Deleted Then
                    Forget(e.FullPath)
                ElseIf Directory.Exists(e.FullPath) Then
                    ' a new board folder: its files may be written before the folder is watched
                    If e.ChangeType = WatcherChangeTypes.Changed Then Return
                    For Each f In MessageFiles(e.FullPath, SearchOption.AllDirectories)
                        Arrived(sender, f, True)
                    Next
                Else
                    Arrived(sender, e.FullPath, e.ChangeType <> WatcherChangeTypes.Changed)
                End If
            Catch ex As Exception
            End Try
        End Sub

        Private Shared Sub Forget(ByVal file As String)
            SyncLock mGate
                mSeen.Remove(file)
            End SyncLock
            If IsMessageFile(file) Then clsDatabase.DeleteMessage(file)
        End Sub

        ''' <summary>A new (or changed, not yet stored) message file: wait until it can be read, store it and
        ''' raise MessageCreated once, unless it is the program's own.</summary>
        Private Shared Sub Arrived(ByVal watcher As Object, ByVal file As String, ByVal created As Boolean)
            If Not IsMessageFile(file) Then Return
            SyncLock mGate
                If watcher IsNot mWatcher OrElse mSeen.Contains(file) Then Return
                ' a write to a file stored before (e.g. at Start) is no new message
                If Not created AndAlso clsDatabase.GetMessage(file) IsNot Nothing Then Return
                mSeen.Add(file)
            End SyncLock
            Dim main As EDMD.EDMDMain = Nothing
            Dim until = Date.UtcNow.AddMilliseconds(WaitMs)
            Do While IO.File.Exists(file)
                main = Load(file)
                If main IsNot Nothing OrElse Date.UtcNow > until Then Exit Do
                Threading.Thread.Sleep(100)
            Loop
            If main Is Nothing Then
                ' unreadable: a later write may try again
                SyncLock mGate
                    mSeen.Remove(file)
                End SyncLock
                Return
            End If
            Dim own = BoxOf(file) = 1
            Dim msg = Register(main, file, 0, own)
            If own OrElse watcher IsNot mWatcher Then Return
            RaiseEvent MessageCreated(main, msg)
        End Sub
#End Region

        ''' <summary>Stores the message of a loaded file; with keep an already stored one is left as it is
        ''' (a sent item registered after a sync keeps its read state).</summary>
        Private Shared Function Register(ByVal main As EDMD.EDMDMain, ByVal file As String, ByVal isRead As Integer, ByVal keep As Boolean) As clsDatabase.Message
            Dim msg As New clsDatabase.Message With {.Filename = file, .MessageType = main.MessageType,
                .Description = If(main.dataset.Header.Description, ""), .Timestamp = IO.File.GetLastWriteTime(file).Ticks,
                .IsRead = isRead, .Mailbox = BoxOf(file)}
            SyncLock mGate
                Dim old = If(keep, clsDatabase.GetMessage(file), Nothing)
                If old IsNot Nothing Then Return old
                clsDatabase.SaveMessage(msg)
            End SyncLock
            Return msg
        End Function

        Private Shared Function Load(ByVal file As String) As EDMD.EDMDMain
            Dim errs() As cwUDTDEF.clsImportError = Nothing
            Return EDMD.EDMDMain.Load(file, ".", errs)
        End Function

        Private Shared Function BoxOf(ByVal file As String) As Integer
            Return If(Path.GetFileName(file).ToUpperInvariant().Contains("MCAD_"), 1, 0)
        End Function

        Private Shared Function IsMessageFile(ByVal file As String) As Boolean
            Dim ext = Path.GetExtension(file).ToLowerInvariant()
            Return ext = ".idx" OrElse ext = ".idz"
        End Function

        Private Shared Function MessageFiles(ByVal folder As String, ByVal opt As SearchOption) As String()
            Return Directory.GetFiles(folder, "*", opt).Where(AddressOf IsMessageFile).ToArray()
        End Function

        Private Shared Function IsUnder(ByVal file As String, ByVal folder As String) As Boolean
            If String.IsNullOrEmpty(folder) Then Return True
            Dim f = folder.TrimEnd("\"c, "/"c)
            Return file.Length > f.Length AndAlso file.StartsWith(f, StringComparison.OrdinalIgnoreCase) AndAlso "\/".IndexOf(file(f.Length)) >= 0
        End Function
    End Class

    ''' <summary>A mailbox as the new-mail icons test it: Nothing when GetMessages found nothing.</summary>
    Public Class clsMailBox
        Public ReadOnly Messages As clsDatabase.Message()

        Private Sub New(ByVal messages As clsDatabase.Message())
            Me.Messages = messages
        End Sub

        Public Shared Widening Operator CType(ByVal messages As clsDatabase.Message()) As clsMailBox
            Return If(messages Is Nothing OrElse messages.Length = 0, Nothing, New clsMailBox(messages))
        End Operator
    End Class
End Namespace
