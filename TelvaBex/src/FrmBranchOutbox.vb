' A dialog that shows how much of a branch's work has reached the company, lists the documents
' held back with their reasons, and runs the send, sync, local-copy refresh, file export, release
' and retry commands. Each command captures its inputs on the UI thread, runs its work as a task,
' and marshals a done handler back through BeginInvoke. The done handler clears the busy state and
' then starts a quiet re-read of the counts. The re-read goes through RefreshCounts,
' ContinueCounts, CountsDone and Bind, which fills both grids. The Friend override properties
' replace the database, store and dialog calls when they are set.
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base

Imports DevExpress.Utils

''' <summary>
''' The branch's screen for carrying its work to the company: what has arrived, what is
''' still waiting and why, and the commands to send, sync, refresh the local copy,
''' export a sync file and link the company.
''' </summary>
Public Class FrmBranchOutbox

    ''' <summary>
    ''' Title passed to the confirmation and notice dialogs raised by the accept-company command.
    ''' </summary>
    Private Const Caption As String = "صندوق الفرع"

    '----- test seams (production leaves every one unset) -----
    Friend Property ReadCountsOverride As Func(Of SilaBranchOutboxCounts)
    ''' <summary>
    ''' When ReadCountsOverride is set, RefreshCounts reads the counts synchronously and, if this is
    ''' also set, puts the held list straight into _held. The pool-thread path is skipped in that
    ''' case.
    ''' </summary>
    Friend Property ReadHeldOverride As Func(Of List(Of SilaBranchHeldRow))
    Friend Property SendOverride As Func(Of Task(Of SilaBranchOutboxSendResult))
    Friend Property ExportOverride As Func(Of String, Task(Of String))
    Friend Property ReleaseOverride As Func(Of SilaBranchHeldRow, Task(Of String))
    Friend Property RejudgeOverride As Func(Of SilaBranchHeldRow, Task(Of Integer))
    Friend Property ConfirmReleaseOverride As Func(Of SilaBranchHeldRow, Boolean)
    Friend Property OpenDocumentOverride As Action(Of SilaBranchHeldRow)
    Friend Property RefreshNowOverride As Func(Of Task(Of VelratoBranchRemoteCopyResult))
    Friend Property SyncOverride As Func(Of Task(Of VelratoBranchSyncResult))
    ''' <summary>
    ''' ModeReadOverride also makes LoadMode treat the branch as configured, so the sync row shows
    ''' even without a stored profile.
    ''' </summary>
    Friend Property ModeReadOverride As Func(Of Boolean)
    Friend Property ModeWriteOverride As Func(Of Boolean, Boolean)

    ''' <summary>
    ''' Set by ArmBusy and cleared by RelaxBusy. Every command and RefreshCounts return early while
    ''' it is set, so only one press runs at a time.
    ''' </summary>
    Private _busy As Boolean
    ''' <summary>
    ''' Suppresses AlwaysLocalToggle_Toggled while the code itself sets the toggle, so a
    ''' programmatic change is never written back to the profile.
    ''' </summary>
    Private _modeLoading As Boolean
    ''' <summary>
    ''' The held rows currently bound to HeldGrid. FocusedHeldRow indexes into this list, so it must
    ''' only be replaced just before BindHeld rebuilds the grid.
    ''' </summary>
    Private _held As List(Of SilaBranchHeldRow)
    ''' <summary>
    ''' The held rows from the last background read, moved into _held on the UI thread just before
    ''' the held grid is rebound.
    ''' </summary>
    Private _heldRead As List(Of SilaBranchHeldRow)
    ''' <summary>
    ''' Status text to keep across the next Bind. RefreshCountsQuietly saves the current line here,
    ''' Bind shows it instead of the computed headline, and Bind or CountsDone reset it to Nothing
    ''' afterwards.
    ''' </summary>
    Private _actionLine As String
    ''' <summary>
    ''' Note shown beside the released-count row in Bind.
    ''' </summary>
    Friend Const KeptByCompanyLine As String =
        "أبقت الشركة نسختها من هذا المستند، وسيظهر كما في الشركة بعد التحديث."
    ''' <summary>
    ''' Shown by SendDone when the send result is "not_provisioned" with the message "disabled".
    ''' </summary>
    Friend Const CompanyOfflineOffLine As String =
        "العمل دون اتصال غير مفعّل في إعدادات الشركة (الإعدادات ← عام)."

    ''' <summary>
    ''' Runs the screen modally and disposes it on return. The Using block also triggers the
    ''' Disposed handler that unsubscribes from the mailbox event.
    ''' </summary>
    Friend Shared Sub OpenOnBranch(owner As IWin32Window)
        Using screen As New FrmBranchOutbox()
            screen.ShowDialog(owner)
        End Using
    End Sub

    ''' <summary>
    ''' The connection string this screen reads and writes: the branch's local profile when
    ''' the open database is not the branch's and a profile exists, otherwise the connected
    ''' data source.
    ''' </summary>
    Private ReadOnly Property BranchConnection() As String
        Get
            ' The profile is consulted only when the open database is not the branch's and at
            ' least one profile is stored. Otherwise, or when TryLoad finds nothing, the connected
            ' SQLconn string is returned.
            If Not SilaBranchMode.IsBranchDatabase AndAlso VelratoBranchProfileStore.HasAny() Then
                Dim profile = VelratoBranchProfileStore.TryLoad(Convert.ToString(DataBaseName))
                If profile IsNot Nothing Then
                    Return profile.ConnectionString(15)
                End If
            End If
            Return OBJ.SQLconn.ConnectionString
        End Get
    End Property

    ''' <summary>
    ''' Closes at once when there is nothing to show: not a branch database, no stored profile, and
    ''' no test override for the counts.
    ''' </summary>
    Private Sub FrmBranchOutbox_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not SilaBranchMode.IsBranchDatabase AndAlso ReadCountsOverride Is Nothing AndAlso
           Not VelratoBranchProfileStore.HasAny() Then
            Close()
            Return
        End If
        StatusLine.Text = "يُعرض ما وصل من عمل الفرع إلى الشركة وما الذي ما زال هنا."
        LoadMode()
        ' The first read skips re-judging the held documents but does ask the company for waiting
        ' answers.
        RefreshCounts(rejudge:=False, answers:=True)
        ' The handler is on a Shared event, which keeps a reference to this form. Removing it on
        ' Disposed is what lets a closed screen stop receiving the event and be collected.
        AddHandler SilaBranchMailboxTransport.AnswersApplied, AddressOf MailboxAnswersApplied
        AddHandler Disposed, Sub(s, a)
                                 RemoveHandler SilaBranchMailboxTransport.AnswersApplied,
                                     AddressOf MailboxAnswersApplied
                             End Sub
    End Sub

    ''' <summary>
    ''' Answers were applied elsewhere while this screen is open - re-read the counts
    ''' quietly on the owner thread.
    ''' </summary>
    Private Sub MailboxAnswersApplied(sender As Object, e As EventArgs)
        ' The event may be raised on any thread, so the refresh is posted to the UI thread. The
        ' handle can be destroyed between the check and BeginInvoke, which is why the two
        ' exceptions below are swallowed.
        Try
            If IsDisposed OrElse Not IsHandleCreated Then Return
            BeginInvoke(CType(Sub()
                                  ' Checked again inside the posted delegate because the form may
                                  ' close after posting but before the delegate runs.
                                  If IsDisposed Then Return
                                  RefreshCountsQuietly()
                              End Sub, Action))
        Catch ex As InvalidOperationException
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    ''' <summary>
    ''' Shows the sync row only on a configured branch and reads the always-local mode.
    ''' </summary>
    Private Sub LoadMode()
        ' The profile is looked up by CurrentCompanyKey here, while BranchConnection looks it up
        ' by DataBaseName.
        Dim profile = If(VelratoBranchProfileStore.HasAny(),
                         VelratoBranchProfileStore.TryLoad(VelratoBranchSync.CurrentCompanyKey()), Nothing)
        ' The sync row and the always-local toggle appear only when a profile for the current
        ' company key exists or a test seam is set.
        Dim configured = profile IsNot Nothing OrElse SyncOverride IsNot Nothing OrElse ModeReadOverride IsNot Nothing
        SyncRow.Visible = configured
        If configured Then
            ' Raised around the assignment so the Toggled handler does not save a value that was
            ' only just read.
            _modeLoading = True
            Try
                AlwaysLocalToggle.IsOn = If(ModeReadOverride IsNot Nothing,
                                            ModeReadOverride.Invoke(),
                                            profile IsNot Nothing AndAlso profile.AlwaysLocal)
            Finally
                _modeLoading = False
            End Try
            ' Hides Send now to match the loaded mode. When the row is not configured, the Send
            ' button keeps its designer visibility.
            ShowSendOrSync()
        End If
    End Sub

    ''' <summary>
    ''' The always-local mode read fresh from the stored local profile.
    ''' </summary>
    Private Function IsAlwaysLocalNow() As Boolean
        ' Reads the store again instead of the toggle, so SendButton_Click follows what is saved
        ' even if the toggle was reverted or has not loaded.
        If ModeReadOverride IsNot Nothing Then Return ModeReadOverride.Invoke()
        If Not VelratoBranchProfileStore.HasAny() Then Return False
        Dim profile = VelratoBranchProfileStore.TryLoad(VelratoBranchSync.CurrentCompanyKey())
        Return profile IsNot Nothing AndAlso profile.AlwaysLocal
    End Function

    ''' <summary>
    ''' 'Send now' hides while the branch always works locally.
    ''' </summary>
    Private Sub ShowSendOrSync()
        ' In always-local mode Send now is hidden. SendButton_Click also reroutes to sync if it is
        ' pressed anyway.
        SendButton.Visible = Not AlwaysLocalToggle.IsOn
    End Sub

    Private Sub AlwaysLocalToggle_Toggled(sender As Object, e As EventArgs) Handles AlwaysLocalToggle.Toggled
        ' Ignores changes made by LoadMode or by the revert below.
        If _modeLoading Then Return
        Dim [on] = AlwaysLocalToggle.IsOn
        Dim saved = If(ModeWriteOverride IsNot Nothing,
                       ModeWriteOverride.Invoke([on]),
                       VelratoBranchProfileStore.SetAlwaysLocal(VelratoBranchSync.CurrentCompanyKey(), [on]))
        ' On a failed save the toggle is flipped back under the _modeLoading guard, so the screen
        ' keeps showing the stored mode and the revert is not saved in turn.
        If Not saved Then
            _modeLoading = True
            AlwaysLocalToggle.IsOn = Not [on]
            _modeLoading = False
            StatusLine.Text = "تعذر حفظ الاختيار الآن. أعد المحاولة بعد لحظات."
            Return
        End If
        ' Only a successful save changes Send now visibility. The message says the mode applies
        ' from the next start.
        ShowSendOrSync()
        StatusLine.Text = If([on],
                             "حُفظ الاختيار: يُفتح البرنامج على نسخة الفرع مباشرة في المرة القادمة. اضغط «مزامنة» حين تريد.",
                             "حُفظ الاختيار: يعود البرنامج إلى العمل المتصل بالشركة في المرة القادمة.")
    End Sub

    ''' <summary>
    ''' The 'Sync' command: one manual run of the whole cycle under the working user's
    ''' session, reporting its progress on the status line.
    ''' </summary>
    Private Sub SyncButton_Click(sender As Object, e As EventArgs) Handles SyncButton.Click
        ' Sync is refused while any other press is running.
        If _busy Then Return
        Dim work As Task(Of VelratoBranchSyncResult)
        If SyncOverride IsNot Nothing Then
            work = SyncOverride.Invoke()
        Else
            ' The first open main form that is not disposed becomes the session owner. It may be
            ' Nothing when no main form is open.
            Dim owner = Application.OpenForms.OfType(Of FrmMain)().FirstOrDefault(Function(f) Not f.IsDisposed)
            work = VelratoBranchSync.RunWithSessionAsync(
                owner, Me, Sub(text)
                               ' The progress callback can be called from a pool thread, so each
                               ' text is posted to the UI thread. It is dropped once the form is
                               ' disposed.
                               If Not IsDisposed Then BeginInvoke(CType(Sub() StatusLine.Text = text, Action))
                           End Sub)
        End If
        ' ArmBusy runs after the task has started. The done handler is only queued by
        ' ContinueWith, so it cannot run before this line finishes on the UI thread.
        ArmBusy("يُرسل عملك إلى الشركة…")
        work.ContinueWith(Sub(done)
                              ' The continuation usually runs on a pool thread, so SyncDone is
                              ' posted back. This same pattern is repeated for every command
                              ' below.
                              If InvokeRequired Then
                                  BeginInvoke(CType(Sub() SyncDone(done), Action))
                                  Return
                              End If
                              SyncDone(done)
                          End Sub)
    End Sub

    Private Sub SyncDone(task As Task(Of VelratoBranchSyncResult))
        RelaxBusy()
        ' The checks use OrElse so Result is never read from a faulted or cancelled task, which
        ' would rethrow. A Nothing result gets the same generic line.
        If task.IsFaulted OrElse task.IsCanceled OrElse task.Result Is Nothing Then
            StatusLine.Text = "وصل بعض العمل إلى الشركة وبقي بعضه. أعد المزامنة بعد لحظات."
        Else
            StatusLine.Text = task.Result.Line
        End If
        ' RelaxBusy has already cleared _busy, so this quiet re-read is not skipped, and the
        ' sync's own line stays on the status bar.
        RefreshCountsQuietly()
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' F5 behaves like the Refresh button and returns True so the key goes no further.
        If keyData = Keys.F5 Then
            RefreshCounts(rejudge:=True, answers:=True)
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub RefreshButton_Click(sender As Object, e As EventArgs) Handles RefreshButton.Click
        RefreshCounts(rejudge:=True, answers:=True)
    End Sub

    ''' <summary>
    ''' Without arguments (the quiet path) it neither re-judges held documents nor asks the company
    ''' for answers. It does not set _busy, so the command buttons stay enabled during the read.
    ''' </summary>
    Private Sub RefreshCounts(Optional rejudge As Boolean = False, Optional answers As Boolean = False)
        If _busy Then Return

        Dim readCounts As Func(Of SilaBranchOutboxCounts) = ReadCountsOverride
        Dim readHeld As Func(Of List(Of SilaBranchHeldRow)) = ReadHeldOverride
        Dim work As Task(Of SilaBranchOutboxCounts)
        If readCounts IsNot Nothing Then
            ' The override path runs synchronously on the UI thread. _heldRead stays Nothing, so
            ' Bind keeps the _held just set.
            work = Task.FromResult(readCounts.Invoke())
            If readHeld IsNot Nothing Then _held = readHeld.Invoke()
        Else
            ' The connection string is read here on the UI thread. The pool thread only receives
            ' the captured string.
            Dim connectionString = BranchConnection
            work = Task.Run(Function()
                                ' With rejudge, every held document is re-examined first (Nothing
                                ' family, key 0), so the counts read right after reflect the new
                                ' verdicts.
                                If rejudge Then SilaBranchOutbox.RejudgeHeld(connectionString, Nothing, 0L)
                                Dim counts = SilaBranchOutbox.ReadCounts(connectionString)
                                ' The list is stored aside on the pool thread before the counts
                                ' are returned. Bind moves it into _held just before the grid is
                                ' rebound.
                                _heldRead = SilaBranchOutbox.ReadHeld(connectionString)
                                Return counts
                            End Function)
        End If
        ' A quiet refresh keeps the saved line. Only a fresh refresh shows the reading message.
        If _actionLine Is Nothing Then StatusLine.Text = "تُقرأ حالة الصندوق…"
        ContinueCounts(work)

        'A requested refresh also asks the company for its waiting answers.
        If answers AndAlso readCounts Is Nothing Then
            ' The answers request runs beside the counts read and triggers its own quiet refresh
            ' only if something was applied. Test overrides skip it.
            ReadAnswersInBackground(BranchConnection, SilaCompanyLinkState.IsLost)
        End If
    End Sub

    ''' <summary>
    ''' Reads the company's waiting answers in the background and, when any were applied,
    ''' re-reads the counts quietly on the owner thread.
    ''' </summary>
    Private Sub ReadAnswersInBackground(connectionString As String, linkLost As Boolean)
        Try
            Task.Run(Function()
                         ' When the company link is marked lost and the mailbox is not enabled for
                         ' this connection, no request is made. The -1 result then skips the
                         ' refresh below.
                         If linkLost AndAlso Not SilaBranchMailboxSettings.Enabled(connectionString) Then
                             Return -1
                         End If
                         Return VelratoBranchOutboxUpload.ReadAnswersIfWaiting(connectionString)
                     End Function).ContinueWith(Sub(done)
                                                    Try
                                                        ' A refresh happens only when the read finished
                                                        ' normally and applied at least one answer. A result
                                                        ' of 0 or -1, a fault, or a closed form all end
                                                        ' here.
                                                        If done.Status <> TaskStatus.RanToCompletion OrElse done.Result <= 0 OrElse IsDisposed Then Return
                                                        BeginInvoke(CType(Sub()
                                                                              If IsDisposed Then Return
                                                                              RefreshCountsQuietly()
                                                                          End Sub, Action))
                                                    Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                                                    End Try
                                                End Sub)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
        End Try
    End Sub

    ''' <summary>
    ''' Joins the counts task to CountsDone on the UI thread, whether the task is a completed
    ''' override result or a pool read.
    ''' </summary>
    Private Sub ContinueCounts(task As Task(Of SilaBranchOutboxCounts))
        task.ContinueWith(Sub(done)
                              If InvokeRequired Then
                                  BeginInvoke(CType(Sub() CountsDone(done), Action))
                                  Return
                              End If
                              CountsDone(done)
                          End Sub)
    End Sub

    Private Sub CountsDone(done As Task(Of SilaBranchOutboxCounts))
        If done.IsFaulted Then
            ' The saved quiet-refresh line is dropped on failure, so the next successful Bind
            ' shows the computed headline.
            _actionLine = Nothing
            StatusLine.Text = "تعذرت قراءة حالة الصندوق. اضغط «تحديث» للمحاولة مرة أخرى."
        Else
            Bind(done.Result)
        End If
    End Sub

    ''' <summary>
    ''' Fills the headline, the counts grid and the status line from the outbox counts.
    ''' </summary>
    Friend Sub Bind(counts As SilaBranchOutboxCounts)
        ' A Nothing result or a branch without capture installed shows only the preparing line.
        ' The grids are not rebuilt and _heldRead is left as it was.
        If counts Is Nothing OrElse Not counts.CaptureInstalled Then
            _actionLine = Nothing
            HeadlineLabel.Text = "خادم الفرع يُجهَّز الآن"
            StatusLine.Text = "خادم الفرع يُجهَّز الآن؛ لا حالة بعد."
            Return
        End If
        HeadlineLabel.Text = HeadlineLine(counts)

        Dim table As New DataTable("Counts")
        table.Columns.Add("State", GetType(String))
        table.Columns.Add("Count", GetType(Long))
        table.Columns.Add("Note", GetType(String))
        table.Rows.Add("لم يرسل بعد", counts.NotSent, "")
        table.Rows.Add("أُرسل وينتظر الجواب", SentRowCount(counts), "")
        ' The cloud row is added only when something is in the cloud. The sent row beside it
        ' already subtracts those envelopes.
        If counts.InCloud > 0 Then
            table.Rows.Add("في سحابة سيلا بانتظار جهاز الشركة", counts.InCloud, "")
        End If
        table.Rows.Add("وصل إلى الشركة", counts.Answered, "")
        Dim waitingNotes As New List(Of String)
        For Each bucket In counts.WaitingReasons
            ' Each waiting cause becomes "count line" without the line's own full stop. For
            ' example, 2 period-locked and 1 number-used give the two parts joined by the Arabic
            ' comma, with a single full stop appended at the end.
            waitingNotes.Add(bucket.Value.ToString("N0", Globalization.CultureInfo.CurrentCulture) & " " & WaitingLine(bucket.Key).TrimEnd("."c))
        Next
        table.Rows.Add("ينتظر مراجعة الشركة", counts.WaitingAtCompany,
                       String.Join("، ", waitingNotes) & If(waitingNotes.Count > 0, ".", ""))
        Dim stayNotes As New List(Of String)
        For Each bucket In counts.StayReasons
            ' Stay reasons are phrased by SilaBranchOutbox.ReasonLine, the same text the held grid
            ' uses, and are joined in the same way as the waiting notes.
            stayNotes.Add(bucket.Value.ToString("N0", Globalization.CultureInfo.CurrentCulture) & " " & SilaBranchOutbox.ReasonLine(bucket.Key).TrimEnd("."c))
        Next
        table.Rows.Add("يبقى في الفرع", counts.StaysAtBranch,
                       String.Join("، ", stayNotes) & If(stayNotes.Count > 0, ".", ""))
        If counts.Released > 0 Then
            table.Rows.Add("اعتمدت نسخة الشركة", counts.Released, KeptByCompanyLine)
        End If
        CountsGrid.DataSource = table
        CountsView.BestFitColumns()

        ' Any nonzero Unsettled, including a negative one, gives the "some work not yet arrived"
        ' line. Only zero gives the all-arrived line.
        Dim headline = If(counts.Unsettled <> 0,
                          "بقي " & counts.Unsettled.ToString("N0", Globalization.CultureInfo.CurrentCulture) &
                          " من عمل الفرع لم يصل إلى الشركة بعد.",
                          "كل شيء وصل إلى الشركة؛ يمكن تحديث الفرع من الشركة.")
        Dim migration = VelratoBranchMigration.CurrentLine
        ' A saved action line wins over the computed headline. The migration line is appended only
        ' when it is not empty.
        StatusLine.Text = If(_actionLine,
                             If(migration.Length > 0, headline & " " & migration, headline))
        _actionLine = Nothing
        ' The held list read on the pool thread is swapped in here, immediately before BindHeld,
        ' so FocusedHeldRow never indexes a list that differs from the grid.
        If _heldRead IsNot Nothing Then
            _held = _heldRead
            _heldRead = Nothing
        End If
        BindHeld()
    End Sub

    ''' <summary>
    ''' The "sent and awaiting the answer" count: sent envelopes less those in the cloud.
    ''' </summary>
    Friend Shared Function SentRowCount(counts As SilaBranchOutboxCounts) As Long
        ' Clamps both values so the row never goes negative. For example, Sent 5 and InCloud 2
        ' give 3; Sent 1 and InCloud 3 give 0; a negative InCloud counts as 0, so Sent 5 gives 5.
        If counts Is Nothing Then Return 0
        Return Math.Max(0L, counts.Sent - Math.Max(0L, counts.InCloud))
    End Function

    ''' <summary>
    ''' The one headline line for the branch's work.
    ''' </summary>
    Friend Shared Function HeadlineLine(counts As SilaBranchOutboxCounts) As String
        If counts Is Nothing OrElse Not counts.CaptureInstalled Then Return "خادم الفرع يُجهَّز الآن"
        ' Documents needing a decision take precedence. Cloud-only work comes next, then anything
        ' still to send, then the all-arrived line.
        Dim held = counts.StaysAtBranch + counts.WaitingAtCompany
        Dim pending = counts.NotSent + counts.Sent
        If held > 0 Then
            ' Counts of 1 and 2 use their own dual wording. Larger counts go through Documents.
            Return If(held = 1, "مستند واحد يحتاج قرارًا",
                      If(held = 2, "مستندان يحتاجان قرارًا",
                         Documents(held) & " تحتاج قرارًا"))
        ElseIf counts.InCloud > 0 AndAlso counts.NotSent <= 0 Then
            Return If(counts.InCloud = 1, "مستند واحد في سحابة سيلا — ينتظر جهاز الشركة",
                   If(counts.InCloud = 2, "مستندان في سحابة سيلا — ينتظران جهاز الشركة",
                      Documents(counts.InCloud) & " في سحابة سيلا — تنتظر جهاز الشركة"))
        ElseIf pending > 0 OrElse counts.Unsettled > 0 Then
            ' When something is in the cloud, this branch is reached only with NotSent above zero,
            ' so only the unsent documents are counted. For example, InCloud 2, NotSent 3 and Sent
            ' 4 gives Documents(3). Otherwise it counts NotSent plus Sent, or Unsettled when those
            ' are zero, so the count is always at least 1.
            Dim count = If(counts.InCloud > 0, counts.NotSent,
                         If(pending > 0, pending, counts.Unsettled))
            Return If(count = 1, "مستند واحد ينتظر الإرسال — يُرسل وحده عند الاتصال",
                   If(count = 2, "مستندان ينتظران الإرسال — يُرسلان وحدهما عند الاتصال",
                      Documents(count) & " تنتظر الإرسال — تُرسل وحدها عند الاتصال"))
        End If
        Return "كل عمل الفرع وصل إلى الشركة ✓"
    End Function

    Private Shared Function Documents(count As Long) As String
        ' The count is formatted with group separators in the current culture. The noun takes one
        ' form for counts up to ten and another above ten.
        Return count.ToString("N0", Globalization.CultureInfo.CurrentCulture) &
               If(count <= 10, " مستندات", " مستندًا")
    End Function

    ''' <summary>
    ''' The list under the counts: the documents that stayed at the branch, with the
    ''' reason and the action owed for each.
    ''' </summary>
    Private Sub BindHeld()
        ' The table is rebuilt on every bind. Row order follows _held, which FocusedHeldRow relies
        ' on.
        Dim table As New DataTable("Held")
        table.Columns.Add("Kind", GetType(String))
        table.Columns.Add("Number", GetType(String))
        table.Columns.Add("Date", GetType(String))
        table.Columns.Add("Reason", GetType(String))
        table.Columns.Add("Action", GetType(String))
        If _held IsNot Nothing Then
            For Each row In _held
                table.Rows.Add(row.KindName, row.Number,
                               If(row.DocDate.HasValue,
                                  row.DocDate.Value.ToString("yyyy/MM/dd", Globalization.CultureInfo.CurrentCulture),
                                  ""),
                               SilaBranchOutbox.ReasonLine(row.Reason),
                               HeldActionLine(row))
            Next
        End If
        HeldGrid.DataSource = table
        HeldView.BestFitColumns()
        ' Rebinding can move or clear the focused row, so the command states are recomputed.
        UpdateHeldCommands()
    End Sub

    Private Function FocusedHeldRow() As SilaBranchHeldRow
        ' The data-source index matches _held because BindHeld adds rows in _held order, and grid
        ' sorting does not change that index. The bounds check covers a _held and a grid that do
        ' not have the same row count.
        Dim index = HeldView.GetFocusedDataSourceRowIndex()
        ' A negative index means no focused row, for example when the grid is empty.
        If index < 0 OrElse _held Is Nothing OrElse index >= _held.Count Then Return Nothing
        Return _held(index)
    End Function

    Private Sub HeldView_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles HeldView.FocusedRowChanged
        UpdateHeldCommands()
    End Sub

    ''' <summary>
    ''' Enables the held-row commands for the focused row.
    ''' </summary>
    Private Sub UpdateHeldCommands()
        Dim row = FocusedHeldRow()
        OpenDocumentButton.Enabled = row IsNot Nothing
        RetryButton.Enabled = row IsNot Nothing
        ' Accepting the company's version needs a releasable row that is neither missing at the
        ' company nor refused. Open and Retry only need a focused row.
        AcceptCompanyButton.Enabled =
            row IsNot Nothing AndAlso row.CanRelease AndAlso
            Not String.Equals(row.Reason, "NOT_AT_COMPANY", StringComparison.Ordinal) AndAlso
            Not SilaBranchOutbox.IsRefused(row.Reason)
    End Sub

    ''' <summary>
    ''' One action line per held reason.
    ''' </summary>
    Private Shared Function HeldActionLine(row As SilaBranchHeldRow) As String
        ' Refused reasons are tested before the specific codes, so a refused row always gets the
        ' resend line.
        If SilaBranchOutbox.IsRefused(row.Reason) Then
            Return "يُرسل من جديد مع «مزامنة»، أو اضغط «أعد المحاولة»."
        End If
        ' A Nothing reason is treated as empty and falls to the generic review line.
        Select Case If(row.Reason, String.Empty)
            Case "KIND_NOT_CARRIED"
                Return "ينتظر تحديث البرنامج ثم يُرسل تلقائيًا."
            Case "CURRENCY_NOT_CARRIED"
                Return "يُرسل عند الاتصال بالشركة."
            Case "NEW_CARD"
                Return "ينتظر وصول البطاقة الجديدة إلى الشركة."
            Case "MEMO_DRAFT"
                Return "افتح المذكرة من «مذكرة جرد» واعتمدها، أو احذفها إن لم تعد تلزم."
            Case "NOT_AT_COMPANY"
                Return "يُفحص مع الشركة تلقائيًا ويخرج من هنا حين تستلمه."
            Case "CHANGED_AFTER_SENDING"
                ' Matches the accept button: the "accept the company's version" advice appears
                ' only when the row can be released.
                Return If(row.CanRelease,
                          "اعتمد نسخة الشركة أو انتظر جوابها.",
                          "أعد المحاولة بعد وصول جوابها.")
            Case Else
                Return "راجع السبب ثم اضغط «أعد المحاولة»."
        End Select
    End Function

    ''' <summary>
    ''' Opens the held row's own document screen, selected on that document; families
    ''' without a screen leave a plain line instead.
    ''' </summary>
    Private Sub OpenDocumentButton_Click(sender As Object, e As EventArgs) Handles OpenDocumentButton.Click
        Dim row = FocusedHeldRow()
        If row Is Nothing Then Return
        If OpenDocumentOverride IsNot Nothing Then
            OpenDocumentOverride.Invoke(row)
            Return
        End If
        Try
            Select Case row.Family
                Case "F"
                    Dim receipt = New FrmFatora() With {
                        .FormType_Number = row.Kind,
                        .DocumentType_Sheet = row.Sheet,
                        .SelectedFatoraID = row.DocumentId,
                        .Text = row.KindName}
                    ' The document screens open modeless and owned by this dialog, so they stay
                    ' above it and close with it.
                    VelratoFormPlacement.CenterOnOwner(receipt, Me, False)
                    receipt.Show(Me)
                Case "E"
                    Dim voucher = New FrmEsal() With {
                        .DocumentType_Sheet = row.Sheet,
                        .SelectedEsalID = row.DocumentId}
                    VelratoFormPlacement.CenterOnOwner(voucher, Me, False)
                    voucher.Show(Me)
                Case "Q"
                    Dim invoice = New FrmQaidMaly() With {
                        .FormType_Number = If(row.Kind > 0, row.Kind, 11),
                        .DocumentType_Sheet = row.Sheet,
                        .SelectedQaidID = row.KeyId}
                    VelratoFormPlacement.CenterOnOwner(invoice, Me, False)
                    invoice.Show(Me)
                Case "T"
                    Dim journal = New FrmFinancialVoucher() With {
                        .DocumentType_Sheet = row.Sheet,
                        .SelectedFinancialTxnID = row.DocumentId}
                    VelratoFormPlacement.CenterOnOwner(journal, Me, False)
                    journal.Show(Me)
                Case "I"
                    ' Item cards and the account chart open modally inside Using blocks and are
                    ' disposed when they close.
                    Using itemCard As New FrmItem With {.SelectedItemID = row.KeyId}
                        itemCard.MinimizeBox = False
                        itemCard.ShowDialog(Me)
                    End Using
                Case "A"
                    Using chart = SilaAccountScreens.CreateChart()
                        chart.MinimizeBox = False
                        ' Selecting the record is deferred to Shown, after the chart has loaded,
                        ' and the whole tree is switched on first so the record can be found.
                        AddHandler chart.Shown, Sub()
                                                    chart.ShowAllTree.Checked = True
                                                    chart.OpenArchiveRecord(row.KeyId)
                                                End Sub
                        chart.ShowDialog(Me)
                    End Using
                ' Unknown families give a line pointing to the document's usual screen instead of
                ' opening anything.
                Case Else
                    StatusLine.Text = "افتح هذا المستند من دفتره في شاشته المعتادة."
            End Select
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            StatusLine.Text = "تعذر فتح شاشة المستند. افتحه من دفتره في شاشته المعتادة."
        End Try
    End Sub

    ''' <summary>
    ''' The retry command: re-examines this document now; nothing is uploaded here.
    ''' </summary>
    Private Sub RetryButton_Click(sender As Object, e As EventArgs) Handles RetryButton.Click
        If _busy Then Return
        Dim row = FocusedHeldRow()
        If row Is Nothing Then Return
        Dim work As Task(Of Integer)
        If RejudgeOverride IsNot Nothing Then
            work = RejudgeOverride.Invoke(row)
        Else
            Dim connectionString = BranchConnection
            ' Family and key are copied out before the task so the pool thread never touches the
            ' grid row.
            Dim family = row.Family
            Dim keyId = row.KeyId
            work = Task.Run(Function() SilaBranchOutbox.RejudgeHeld(connectionString, family, keyId))
        End If
        ArmBusy("يُعاد فحص المستند…")
        work.ContinueWith(Sub(done)
                              If InvokeRequired Then
                                  BeginInvoke(CType(Sub() RetryDone(done), Action))
                                  Return
                              End If
                              RetryDone(done)
                          End Sub)
    End Sub

    Private Sub RetryDone(task As Task(Of Integer))
        RelaxBusy()
        If task.IsFaulted Then
            StatusLine.Text = "تعذرت إعادة المحاولة الآن. اضغط «تحديث» بعد لحظات."
            Return
        End If
        ' A positive count means the re-examination changed something. Zero means the reason still
        ' holds.
        StatusLine.Text = If(task.Result > 0,
                             "أُعيد فحص المستند؛ إن صار يمكن إرساله أرسله الصندوق من تلقاء نفسه.",
                             "لا جديد في هذا المستند الآن؛ السبب ما زال قائمًا.")
        RefreshCountsQuietly()
    End Sub

    Private Function MayAcceptCompanyVersion() As Boolean
        ' With no logged-in user row, the check allows the action.
        If UserDr Is Nothing Then Return True
        ' An administrator is recognised by UserNo. The missing-column and DBNull checks keep a
        ' partial user row from throwing.
        If UserDr.Table.Columns.Contains("UserNo") AndAlso Not IsDBNull(UserDr("UserNo")) Then
            Dim userNo = Convert.ToInt64(UserDr("UserNo"), Globalization.CultureInfo.InvariantCulture)
            If SilaOfflineActor.IsSilaAdministrator(userNo) Then Return True
        End If
        ' Otherwise any nonzero BarSecurity grants the right. A zero, DBNull or missing column
        ' refuses it.
        Return UserDr.Table.Columns.Contains("BarSecurity") AndAlso
               Not IsDBNull(UserDr("BarSecurity")) AndAlso
               Convert.ToDecimal(UserDr("BarSecurity"), Globalization.CultureInfo.InvariantCulture) <> 0D
    End Function

    ''' <summary>
    ''' Keeps the company's version of the focused document and closes it at the branch;
    ''' only for an administrator or a user with the security right, after confirmation.
    ''' </summary>
    Private Sub AcceptCompanyButton_Click(sender As Object, e As EventArgs) Handles AcceptCompanyButton.Click
        If _busy Then Return
        Dim row = FocusedHeldRow()
        If row Is Nothing Then Return
        ' Checked again here even though the button is disabled for such rows, and before the
        ' permission and confirmation steps, so the user is never asked about a document the
        ' company never had.
        If Not row.CanRelease Then
            StatusLine.Text = "هذا المستند لم يصل إلى الشركة أبدًا؛ لا يُعتمد لها نسخة لا تملكها. أرسله أولًا أو احذفه."
            Return
        End If
        If Not MayAcceptCompanyVersion() Then
            VelratoOfflineDialogs.NoticeOne(Me, Caption,
                                         "اعتماد نسخة الشركة يحتاج دخول مسؤول النظام أو صلاحية إدارة الصلاحيات.",
                                         VelratoOfflineDialogs.DialogIcon.Warning)
            Return
        End If
        Dim confirm = If(ConfirmReleaseOverride IsNot Nothing,
                         ConfirmReleaseOverride.Invoke(row),
                         VelratoOfflineDialogs.AskOne(Me, Caption,
                                                   "ما تغيّر في هذا المستند هنا لن يصل إلى الشركة، ويبقى ما عندها هو المعتمد. متابعة؟",
                                                   "متابعة", "رجوع", False,
                                                   VelratoOfflineDialogs.DialogIcon.Warning))
        ' Declining the confirmation leaves everything untouched, and busy is never armed.
        If Not confirm Then Return

        Dim work As Task(Of String)
        If ReleaseOverride IsNot Nothing Then
            work = ReleaseOverride.Invoke(row)
        Else
            Dim connectionString = BranchConnection
            Dim family = row.Family
            Dim keyId = row.KeyId
            ' A negative user number is clamped to 0.
            Dim actor = Math.Max(0L, VelratoWorkspaceAuthorizationService.CurrentUserNumber())
            work = Task.Run(Function()
                                Dim line As String = String.Empty
                                Using store = VelratoBranchOutboxUpload.TryOpenOutboxStore(connectionString, line)
                                    ' When the outbox store cannot be opened, the task returns
                                    ' "store_busy", which ReleaseDone reports as the busy line.
                                    ' The store is disposed as soon as Release returns.
                                    If store Is Nothing Then Return "store_busy"
                                    Return SilaBranchOutbox.Release(connectionString, store, family, keyId, actor)
                                End Using
                            End Function)
        End If
        ArmBusy("يُعتمد ما عند الشركة…")
        work.ContinueWith(Sub(done)
                              If InvokeRequired Then
                                  BeginInvoke(CType(Sub() ReleaseDone(done), Action))
                                  Return
                              End If
                              ReleaseDone(done)
                          End Sub)
    End Sub

    Private Sub ReleaseDone(task As Task(Of String))
        RelaxBusy()
        If task.IsFaulted Then
            StatusLine.Text = "تعذر اعتماد نسخة الشركة الآن. أعد المحاولة بعد لحظات."
            Return
        End If
        ' Release results arrive as text codes. Any code not listed falls to the final line.
        Select Case task.Result
            Case "released"
                StatusLine.Text = "اعتُمدت نسخة الشركة؛ هذا المستند لم يعد يمنع تحديث الفرع."
            Case "never_reached"
                StatusLine.Text = "هذا المستند لم يصل إلى الشركة أبدًا؛ أرسله أولًا أو احذفه."
            Case "not_held"
                StatusLine.Text = "تغيّرت حالته قبل الاعتماد؛ اضغط «تحديث» ثم أعد المحاولة."
            Case "store_busy"
                StatusLine.Text = "الصندوق مشغول بعملية أخرى؛ أعد المحاولة بعد لحظات."
            Case Else
                StatusLine.Text = "تعذر كتاب إشعار الاعتماد في صندوق الفرع. أعد المحاولة على جهاز خادم الفرع."
        End Select
        RefreshCountsQuietly()
    End Sub

    ''' <summary>
    ''' One line per waiting cause reported by the company.
    ''' </summary>
    Private Shared Function WaitingLine(code As String) As String
        ' Maps company waiting codes to their lines. A Nothing or unknown code gets the generic
        ' company-review line.
        Select Case If(code, String.Empty)
            Case "WEB_DESKTOP_PERIOD_LOCKED" : Return "فترة مقفلة."
            Case "WEB_DESKTOP_NUMBER_USED" : Return "رقم مستند مستعمل."
            Case "WEB_DESKTOP_CARD_CHANGED" : Return "الشركة غيّرت البطاقة أيضًا."
            Case "WEB_DESKTOP_CARD_STOPPED" : Return "البطاقة موقوفة عند الشركة."
            Case "WEB_DESKTOP_CARD_DELETED" : Return "البطاقة محذوفة عند الشركة."
            Case "WEB_DESKTOP_CARD_NO_RIGHT" : Return "لا صلاحية تعديل البطاقة عند الشركة."
            Case Else : Return "يحتاج مراجعة عند الشركة."
        End Select
    End Function

    ''' <summary>
    ''' 'Send now': one manual send over the saved link; while the branch always works
    ''' locally the press becomes a sync.
    ''' </summary>
    Private Sub SendButton_Click(sender As Object, e As EventArgs) Handles SendButton.Click
        If _busy Then Return
        ' Uses the stored mode, so a press made while always-local is saved runs a full sync
        ' instead of a bare send.
        If IsAlwaysLocalNow() Then
            SyncButton_Click(sender, e)
            Return
        End If
        Dim work As Task(Of SilaBranchOutboxSendResult)
        If SendOverride IsNot Nothing Then
            work = SendOverride.Invoke()
        Else
            Dim connectionString = BranchConnection
            work = Task.Run(Function() VelratoBranchOutboxUpload.SendNow(connectionString))
        End If
        ArmBusy("يُرسل العمل إلى الشركة…")
        work.ContinueWith(Sub(done)
                              If InvokeRequired Then
                                  BeginInvoke(CType(Sub() SendDone(done), Action))
                                  Return
                              End If
                              SendDone(done)
                          End Sub)
    End Sub

    Private Sub SendDone(task As Task(Of SilaBranchOutboxSendResult))
        RelaxBusy()
        ' A Nothing result is reported as a failed send. OrElse keeps Result from being read on a
        ' fault.
        If task.IsFaulted OrElse task.Result Is Nothing Then
            StatusLine.Text = "تعذر الإرسال الآن. تأكد من الاتصال بالشركة ثم أعد المحاولة."
            Return
        End If
        Dim result = task.Result
        Select Case result.Status
            Case "ok", "nothing"
                ' "nothing" with zero envelopes built gives the nothing-new line. "ok", or
                ' "nothing" with some built, gives the arrived line.
                StatusLine.Text = If(result.Status = "nothing" AndAlso result.Built = 0,
                                     "لا شيء جديد يُرسل الآن.",
                                     "وصل ما أُرسل إلى الشركة.")
            Case "no_link", "not_provisioned"
                ' A not-provisioned result with the "disabled" message means offline work is
                ' switched off at the company. Any other no-link case points to linking or to file
                ' sync.
                StatusLine.Text = If(result.Status = "not_provisioned" AndAlso
                                     String.Equals(result.Message, "disabled", StringComparison.Ordinal),
                                     CompanyOfflineOffLine,
                                     "لا يوجد ربط بالشركة على هذا الجهاز. اضغط «ربط الشركة» أو استخدم «مزامنة بملف».")
            Case "store_busy"
                StatusLine.Text = "الصندوق مشغول بعملية أخرى؛ أعد المحاولة بعد لحظات."
            Case "other_company"
                StatusLine.Text = "مستندات هذا الفرع لم تُرسل لأن النسخة لا تخص الشركة المتصلة."
            Case "company_older"
                StatusLine.Text = "برنامج الشركة أقدم من برنامج الفرع؛ يُرسل العمل بعد تحديث برنامج الشركة."
            Case Else
                ' Unknown statuses are treated as a partial send, and the problem text comes from
                ' SendProblem.
                StatusLine.Text = "وصل بعض العمل إلى الشركة. ما تعذر: " & SendProblem(result) &
                                  " (أعد المحاولة لاحقًا)."
        End Select
        RefreshCountsQuietly()
    End Sub

    Private Shared Function SendProblem(result As SilaBranchOutboxSendResult) As String
        ' Uses the message when one is present, otherwise the status code, cut to at most 60
        ' characters. For example, a 75-character message keeps its first 60.
        Dim text As String = If(result.Message, result.Status)
        Return If(text.Length > 60, text.Substring(0, 60), text)
    End Function

    ''' <summary>
    ''' 'Refresh now': requests a fresh copy from the company and updates the branch's
    ''' local database now.
    ''' </summary>
    Private Sub RefreshNowButton_Click(sender As Object, e As EventArgs) Handles RefreshNowButton.Click
        If _busy Then Return
        Dim work As Task(Of VelratoBranchRemoteCopyResult)
        If RefreshNowOverride IsNot Nothing Then
            work = RefreshNowOverride.Invoke()
        Else
            Dim connectionString = BranchConnection
            ' The refresh runs with no progress sink and a token that is never cancelled.
            ' RefreshNowDone still handles a cancelled task.
            work = Task.Run(Function() VelratoBranchLocalCopyService.RefreshNow(connectionString, Nothing, Threading.CancellationToken.None))
        End If
        ArmBusy("يُطلب تحديث النسخة المحلية من الشركة…")
        work.ContinueWith(Sub(done)
                              If InvokeRequired Then
                                  BeginInvoke(CType(Sub() RefreshNowDone(done), Action))
                                  Return
                              End If
                              RefreshNowDone(done)
                          End Sub)
    End Sub

    Private Sub RefreshNowDone(task As Task(Of VelratoBranchRemoteCopyResult))
        RelaxBusy()
        ' Failure, cancellation and a Nothing result share one line saying the branch data was
        ' left unchanged.
        If task.IsFaulted OrElse task.IsCanceled OrElse task.Result Is Nothing Then
            StatusLine.Text = "لم يكتمل تحديث النسخة المحلية، وبقيت بيانات الفرع كما كانت. تُعاد المحاولة تلقائيًا."
        Else
            StatusLine.Text = task.Result.Line
        End If
        RefreshCountsQuietly()
    End Sub

    ''' <summary>
    ''' 'Sync via file': one folder pick and one background export of the branch's work
    ''' to a single file.
    ''' </summary>
    Private Sub FileButton_Click(sender As Object, e As EventArgs) Handles FileButton.Click
        If _busy Then Return
        Using picker As New DevExpress.XtraEditors.XtraFolderBrowserDialog()
            picker.Description = "اختر مكان الملف الذي يحمل عمل الفرع إلى الشركة."
            ' Cancelling the folder dialog ends the press before busy is armed.
            If picker.ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then Return
            Dim folder = picker.SelectedPath
            Dim work As Task(Of String)
            If ExportOverride IsNot Nothing Then
                work = ExportOverride.Invoke(folder)
            Else
                Dim connectionString = BranchConnection
                work = Task.Run(Function()
                                    Dim line As String = String.Empty
                                    ' ExportToFile returns a status code that FileDone turns into
                                    ' a line. The text written to the out parameter is not used.
                                    Return VelratoBranchOutboxUpload.ExportToFile(connectionString, folder, line)
                                End Function)
            End If
            ArmBusy("يُكتب ملف المزامنة…")
            work.ContinueWith(Sub(done)
                                  If InvokeRequired Then
                                      BeginInvoke(CType(Sub() FileDone(done), Action))
                                      Return
                                  End If
                                  FileDone(done)
                              End Sub)
        End Using
    End Sub

    Private Sub FileDone(task As Task(Of String))
        RelaxBusy()
        ' A fault or cancellation is reported as "io_error", the same line as a missing folder.
        StatusLine.Text = FileStatusLine(If(task.IsFaulted OrElse task.IsCanceled, "io_error", task.Result))
        RefreshCountsQuietly()
    End Sub

    Friend Shared Function FileStatusLine(status As String) As String
        ' A Nothing status is treated as empty and falls to the generic retry line.
        Select Case If(status, String.Empty)
            Case "ok" : Return "كُتب ملف المزامنة في المكان الذي اخترته. سلّمه لأي جهاز متصل بالشركة ليستورده من «مركز المزامنة»."
            Case "not_provisioned" : Return "اضغط «إرسال الآن» مرة واحدة والشركة متصلة ليُسجَّل الفرع، ثم أعد المزامنة بملف."
            Case "empty" : Return "لا عمل جديد يُكتب في ملف الآن؛ ما في الصندوق وصل إلى الشركة أو ما زال ينتظر سببه."
            Case "store_busy" : Return "الصندوق مشغول بعملية أخرى؛ أعد المحاولة بعد لحظات."
            Case "io_error", "folder_missing" : Return "تعذر كتابة ملف المزامنة في هذا المكان. اختر مكانًا آخر وأعد المحاولة."
            Case Else : Return "تعذر كتابة ملف المزامنة الآن. أعد المحاولة بعد لحظات."
        End Select
    End Function

    ''' <summary>
    ''' Opens the company link screen for this branch's store folder.
    ''' </summary>
    Private Sub LinkButton_Click(sender As Object, e As EventArgs) Handles LinkButton.Click
        Using wizard As New FrmBranchOutboxLink()
            ' The store folder is worked out from the same connection the screen reads, so the
            ' link screen sees this branch's store.
            wizard.StoreFolder = VelratoBranchOutboxUpload.StoreFolderFor(BranchConnection)
            wizard.ShowDialog(Me)
        End Using
    End Sub

    Private Sub CloseButton_Click(sender As Object, e As EventArgs) Handles CloseButton.Click
        Close()
    End Sub

    ''' <summary>
    ''' Disables the commands while a press is running and shows its line.
    ''' </summary>
    Private Sub ArmBusy(line As String)
        ' Every button is disabled, including the held-row commands, whatever row is focused.
        _busy = True
        StatusLine.Text = line
        SendButton.Enabled = False
        FileButton.Enabled = False
        RefreshButton.Enabled = False
        LinkButton.Enabled = False
        RefreshNowButton.Enabled = False
        SyncButton.Enabled = False
        AlwaysLocalToggle.Enabled = False
        OpenDocumentButton.Enabled = False
        RetryButton.Enabled = False
        AcceptCompanyButton.Enabled = False
    End Sub

    ''' <summary>
    ''' The held-row buttons are not simply re-enabled. UpdateHeldCommands sets them from the
    ''' focused row, so a non-releasable row keeps accept disabled.
    ''' </summary>
    Private Sub RelaxBusy()
        _busy = False
        SendButton.Enabled = True
        FileButton.Enabled = True
        RefreshButton.Enabled = True
        LinkButton.Enabled = True
        RefreshNowButton.Enabled = True
        SyncButton.Enabled = True
        AlwaysLocalToggle.Enabled = True
        UpdateHeldCommands()
    End Sub

    ''' <summary>
    ''' A quiet background re-read of the counts that keeps the current status line.
    ''' </summary>
    Private Sub RefreshCountsQuietly()
        ' Skipped while a press is running. Every done handler calls RelaxBusy first, so its
        ' follow-up refresh does run.
        If _busy Then Return
        ' The line now showing, usually the result of the last press, is saved so Bind keeps it
        ' instead of replacing it with the headline.
        _actionLine = StatusLine.Text
        RefreshCounts()
    End Sub

End Class
