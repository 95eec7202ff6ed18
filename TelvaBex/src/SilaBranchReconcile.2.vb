' Reconciles the documents a branch database has queued for sending against what the company
' database recorded, then publishes the outcome. RunIfDue lets only one run proceed at a time,
' using an interlocked flag. It also decides whether a run is due from a daily timestamp and an
' after-send timestamp, both written under Gate, and then calls Run. Run reads the branch contract
' and queues documents that were never recorded for sending. It then takes outbox rows, overrides
' each row's send state from the offline store, and has ReadCompany query the company per document
' family in chunks. Judge turns each company answer into a difference, a requeue, a reset, a hold
' or a release. Publish writes a note file on the machine, which ReadNote reads back while it is
' fresh, and registers the result with the company.
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public NotInheritable Class SilaBranchReconcile

    Public Const MatchedText As String = "مطابق"
    ''' <summary>
    ''' Busy flag, 0 or 1, swapped with Interlocked.Exchange in RunIfDue, so a call that overlaps a
    ''' running reconcile returns at once instead of waiting.
    ''' </summary>
    Private Shared _busy As Integer

    ''' <summary>
    ''' ReadNote returns Nothing for a note whose CheckedUtc is more than this many hours before
    ''' now.
    ''' </summary>
    Public Const NoteFreshHours As Integer = 48
    Private Const ChunkSize As Integer = 400
    ''' <summary>
    ''' After a no_access result, RunIfDue pushes both the daily and the after-send timestamps this
    ''' many hours ahead.
    ''' </summary>
    Public Const AccessBackoffHours As Integer = 6
    ''' <summary>
    ''' Reason text that Judge puts on a line when a finished company request reports a DocState
    ''' other than 1.
    ''' </summary>
    Public Const DeletedAtCompanyLine As String = _
        "حُذف هذا المستند في الشركة."
    ''' <summary>
    ''' Keeps counts and note timestamps independent of the machine's locale.
    ''' </summary>
    Private Shared ReadOnly Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Chooses the noun form from the count. Zero or negative, 1 and 2 each have a fixed phrase.
    ''' For other counts, count Mod 100 decides: 3–10 takes one form, 11–99 another, and 0–2 the
    ''' bare noun. For example, 5 and 105 give the first form, 250 (remainder 50) the second, and
    ''' 100 or 101 the bare noun.
    ''' </summary>
    Public Shared Function DocumentsPhrase(ByVal count As Integer) As String
        If count <= 0 Then Return "لا مستندات"
        If count = 1 Then Return "مستند واحد"
        If count = 2 Then Return "مستندان"
        Select Case count Mod 100
            Case 3 To 10 : Return count.ToString(Inv) & " مستندات"
            Case Is >= 11 : Return count.ToString(Inv) & " مستندًا"
            Case Else : Return count.ToString(Inv) & " مستند"
        End Select
    End Function

    Public Shared Function DifferenceText(ByVal count As Integer) As String
        Return "فرق: " & DocumentsPhrase(count)
    End Function

    ''' <summary>
    ''' Shows the raw number, not DocumentsPhrase, so the count is never inflected.
    ''' </summary>
    Public Shared Function OnTheWayText(ByVal count As Integer) As String
        Return "قيد الإرسال: " & count.ToString(Inv)
    End Function

    ''' <summary>
    ''' Lock object for writes to the two schedule timestamps used by RunIfDue and ResetSchedule.
    ''' </summary>
    Private Shared ReadOnly Gate As New Object
    'once per day
    Private Shared _nextDailyUtc As DateTime = DateTime.MinValue
    ''' <summary>
    ''' Earliest time a run triggered by sentSomething may start. It is moved two minutes ahead
    ''' whenever a run is about to begin.
    ''' </summary>
    Private Shared _nextAfterSendUtc As DateTime = DateTime.MinValue

    ''' <summary>
    ''' Throttles NoteMirrorTargetIfDue to one attempt per 15 minutes. It is not guarded by Gate.
    ''' </summary>
    Private Shared _nextMirrorNoteUtc As DateTime = DateTime.MinValue

    ''' <summary>
    ''' Returns without running when another call holds _busy, or when neither the daily time nor,
    ''' after a send, the after-send time has arrived. Any exception other than OutOfMemoryException
    ''' is logged and swallowed, so the caller never sees a failure.
    ''' </summary>
    Friend Shared Sub RunIfDue(ByVal branchConnectionString As String, ByVal companyConnectionString As String, _
                        ByVal store As VelratoOfflineStore, ByVal sentSomething As Boolean)
        If Threading.Interlocked.Exchange(_busy, 1) = 1 Then Return
        Try
            Dim now As DateTime = DateTime.UtcNow
            Dim dailyDue As Boolean = now >= _nextDailyUtc
            Dim afterSendDue As Boolean = sentSomething AndAlso now >= _nextAfterSendUtc
            If Not dailyDue AndAlso Not afterSendDue Then Return

            'عقب يسبق خامد: ترجع قبل أن يفتح الترحيل صندوقه وتسحب
            'الشركة ثم الفرع الحزمة.
            If afterSendDue AndAlso Not dailyDue Then
                ' A send-triggered run outside the daily window goes ahead only when capture is
                ' installed and the outbox is empty. With NotSent 3 and Sent 0 it returns and
                ' waits for a later call.
                Dim counts As SilaBranchOutboxCounts = SilaBranchOutbox.ReadCounts(branchConnectionString)
                If Not counts.CaptureInstalled OrElse counts.NotSent + counts.Sent > 0L Then
                    Return
                End If
            End If

            ' Set before Run, so even a run that throws or ends as no_company or no_lane spaces
            ' the next after-send attempt by two minutes. The daily timestamp moves only for ok or
            ' not_branch (24 hours) and no_access (AccessBackoffHours); any other status leaves
            ' the daily run due on the next call.
            SyncLock Gate : _nextAfterSendUtc = now.AddMinutes(2) : End SyncLock
            Dim result As SilaBranchReconcileResult = Run(branchConnectionString, companyConnectionString, store)
            If result.Status = "ok" OrElse result.Status = "not_branch" Then
                SyncLock Gate : _nextDailyUtc = DateTime.UtcNow.AddHours(24) : End SyncLock
            ElseIf result.Status = "no_access" Then
                SyncLock Gate
                    _nextDailyUtc = DateTime.UtcNow.AddHours(AccessBackoffHours)
                    _nextAfterSendUtc = _nextDailyUtc
                End SyncLock
            End If
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch reconcile: " & ex.GetType().Name)
        Finally
            ' Cleared in Finally, so a throw never leaves the flag at 1, which would block every
            ' later run.
            Threading.Interlocked.Exchange(_busy, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Makes both the daily and the after-send runs due on the next RunIfDue call. The mirror note
    ''' timer is not touched.
    ''' </summary>
    Friend Shared Sub ResetSchedule()
        SyncLock Gate
            _nextDailyUtc = DateTime.MinValue
            _nextAfterSendUtc = DateTime.MinValue
        End SyncLock
    End Sub

    ''' <summary>
    ''' Status is set here only to not_branch, to a non-ok status from ReadCompany, or to no_company
    ''' when something throws; otherwise it keeps the result's default. Milliseconds is always
    ''' filled in by Finally.
    ''' </summary>
    Public Shared Function Run(ByVal branchConnectionString As String, ByVal companyConnectionString As String, _
                               ByVal store As VelratoOfflineStore) As SilaBranchReconcileResult
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Dim result As New SilaBranchReconcileResult() With {.CheckedUtc = DateTime.UtcNow}
        Try
            Dim contract As VelratoBranchServerRow = VelratoBranchServerStore.TryRead(branchConnectionString)
            ' Returns before Publish, so no note or registry entry is written for a missing or
            ' inactive contract.
            If contract Is Nothing OrElse Not contract.IsActive Then result.Status = "not_branch" : Return result

            Dim fromUtc As DateTime? = SilaBranchOutbox.ReconcileWindowStart(branchConnectionString, contract)
            result.FromDate = fromUtc
            ' With no window start, nothing is added or compared, and the empty result is still
            ' published.
            If fromUtc Is Nothing Then Publish(branchConnectionString, companyConnectionString, contract, result) : Return result

            ' Each document just queued gets one line. For example, added = 3 raises Differences
            ' by 3 and adds three identical lines: one before the loop and two from 2 To 3.
            Dim added As Integer = SilaBranchOutbox.ReconcileAddUnrecorded(branchConnectionString, contract, fromUtc.Value)
            result.Added = added
            If added > 0 Then
                result.Differences += added
                result.Lines.Add(New SilaBranchReconcileLine() _
                    With {.KindName = "مستند", .Why = "لم يُسجَّل للإرسال", .Fix = "أُضيف إلى الإرسال"})
                For i As Integer = 2 To added
                    result.Lines.Add(New SilaBranchReconcileLine() _
                        With {.KindName = "مستند", .Why = "لم يُسجَّل للإرسال", .Fix = "أُضيف إلى الإرسال"})
                Next i
            End If

            Dim rows As List(Of VelratoBranchReconcileRow) = SilaBranchOutbox.ReconcileRows(branchConnectionString, fromUtc.Value)
            result.Compared = rows.Count

            ' Nothing when the store is absent or not provisioned; in that case every row keeps
            ' its own SendState.
            Dim states As Dictionary(Of Long, SilaOfflineStateInfo) = StatesOf(store)

            Dim ask As New List(Of VelratoBranchReconcileRow)()
            ' Only rows in deposited, done or waiting are asked about at the company. Every other
            ' state, including an empty one, counts as on the way and never reaches Judge.
            For Each row As VelratoBranchReconcileRow In rows
                Dim state As String = row.SendState
                Dim info As SilaOfflineStateInfo = Nothing
                If states IsNot Nothing AndAlso states.TryGetValue(row.Seq, info) Then state = info.State
                If String.Equals(state, "deposited", StringComparison.Ordinal) OrElse _
                   String.Equals(state, "done", StringComparison.Ordinal) OrElse _
                   String.Equals(state, "waiting", StringComparison.Ordinal) Then
                    ask.Add(row)
                Else
                    result.OnTheWay += 1
                End If
            Next row

            If ask.Count > 0 Then
                Dim answers As New Dictionary(Of Guid, Answer)()
                Dim readStatus As String = ReadCompany(companyConnectionString, ask, answers)
                ' A failed company read ends the run before Judge and Publish, so the note and the
                ' registry keep the previous result.
                If readStatus <> "ok" Then result.Status = readStatus : Return result
                Judge(branchConnectionString, store, states, ask, answers, result)
            End If

            Publish(branchConnectionString, companyConnectionString, contract, result)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch reconcile run: " & ex.GetType().Name)
            ' Any other failure, including one from Publish, is reported as no_company.
            result.Status = "no_company"
        Finally
            watch.Stop()
            result.Milliseconds = watch.ElapsedMilliseconds
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Indexes offline entries by Seq. If two entries share a Seq, the later one wins.
    ''' </summary>
    Private Shared Function StatesOf(ByVal store As VelratoOfflineStore) As Dictionary(Of Long, SilaOfflineStateInfo)
        If store Is Nothing OrElse Not store.IsProvisioned Then Return Nothing
        Dim map As New Dictionary(Of Long, SilaOfflineStateInfo)()
        For Each info As SilaOfflineStateInfo In store.ListStates()
            map(info.Seq) = info
        Next info
        Return map
    End Function

    ''' <summary>
    ''' A row with no company answer is on the way when its mailed cloud copy is still deposited.
    ''' Otherwise it is a difference and is fixed in one of two ways. It is requeued from its own
    ''' offline entry when that entry matches the row. If not, the outbox row is reset and the old
    ''' offline entry is closed. A row with an answer is judged by the answer's State.
    ''' </summary>
    Private Shared Sub Judge(ByVal branchConnectionString As String, ByVal store As VelratoOfflineStore, _
                             ByVal states As Dictionary(Of Long, SilaOfflineStateInfo), _
                             ByVal ask As List(Of VelratoBranchReconcileRow), _
                             ByVal answers As Dictionary(Of Guid, Answer), _
                             ByVal result As SilaBranchReconcileResult)
        Dim mailed As List(Of Long())
        mailed = Nothing
        ' Mailed ranges are read only when the mailbox is enabled. Otherwise mailed stays Nothing,
        ' and every missing answer becomes a difference.
        If SilaBranchMailboxSettings.Enabled(branchConnectionString) Then mailed = MailedToCloud(store)
        For Each row As VelratoBranchReconcileRow In ask
            Dim answer As Answer = Nothing
            If Not answers.TryGetValue(row.RequestId, answer) Then
                If mailed IsNot Nothing AndAlso CloudWaiting(mailed, states, row.Seq) Then
                    result.OnTheWay += 1
                    Continue For
                End If
                Dim blank As SilaBranchReconcileLine = LineOf(row, "لم يصل إلى الشركة")
                result.Differences += 1
                Dim info As SilaOfflineStateInfo = Nothing
                Dim held As Boolean
                held = False
                ' Requeueing needs an offline entry that exists, is not voided, and carries the
                ' row's RequestId, compared case-insensitively in "D" format.
                If states IsNot Nothing AndAlso states.TryGetValue(row.Seq, info) AndAlso Not info.Voided Then
                    If String.Equals(info.RequestId, row.RequestId.ToString("D"), StringComparison.OrdinalIgnoreCase) Then
                        Try
                            ' The stored entry must be the row's own and not a desktop.gap entry.
                            ' Otherwise the thrown InvalidOperationException is caught below, held
                            ' stays False, and the row is reset instead.
                            Dim sealed As SilaOfflineStoredEntry = store.ReadEntry(row.Seq)
                            If sealed Is Nothing OrElse _
                               Not String.Equals(sealed.Entry.RequestId, row.RequestId.ToString("D"), StringComparison.OrdinalIgnoreCase) OrElse _
                               sealed.Entry.Kind = "desktop.gap" Then Throw New InvalidOperationException("not the row's own entry")
                            ' Returns the entry to pending and keeps its Attempts count.
                            store.SetState(row.Seq, "pending", String.Empty, String.Empty, info.Attempts)
                            held = True
                        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is IO.IOException OrElse _
                                                   TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is InvalidOperationException
                            Trace.WriteLine("Branch reconcile re-send: " & ex.GetType().Name)
                        End Try
                    End If
                End If
                If held Then
                    result.Requeued += 1
                    blank.Fix = "سيُعاد إرساله"
                    ' ReconcileHold runs only for rows not already held. Held is still counted for
                    ' every requeued row.
                    If Not row.HeldNotAtCompany Then SilaBranchOutbox.ReconcileHold(branchConnectionString, row.Family, row.KeyId)
                    result.Held += 1
                Else
                    SilaBranchOutbox.ReconcileReset(branchConnectionString, row.Family, row.KeyId)
                    result.Reset += 1
                    blank.Fix = "سيُعاد إنشاء الإرسال"
                End If
                ' After a reset, an offline entry that is not yet done is marked done with
                ' superseded. Failures are swallowed so one bad entry does not stop the loop.
                If (Not held) AndAlso states IsNot Nothing AndAlso states.TryGetValue(row.Seq, info) AndAlso _
                   info.State <> "done" Then
                    Try
                        store.SetState(row.Seq, "done", "superseded", String.Empty, info.Attempts)
                    Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is IO.IOException OrElse _
                                               TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is InvalidOperationException
                    End Try
                End If
                result.Lines.Add(blank)
                Continue For
            End If
            Select Case answer.State
                Case "done"
                    ' DocState 0 means the LEFT JOIN found no document row, and 2 means its Del
                    ' flag is set; either counts as deleted at the company.
                    If answer.DocState <> 1 Then
                        result.Differences += 1
                        result.Lines.Add(LineOf(row, DeletedAtCompanyLine))
                        ' A held row is released whether or not the document still exists at the
                        ' company.
                        If row.HeldNotAtCompany Then SilaBranchOutbox.ReconcileRelease(branchConnectionString, row.Family, row.KeyId)
                    Else
                        If row.HeldNotAtCompany Then SilaBranchOutbox.ReconcileRelease(branchConnectionString, row.Family, row.KeyId)
                        ' The company total is decimal(28,3), so a gap up to 0.0005 counts as
                        ' equal. For example, 10.000 against 10.0004 matches, but 10.000 against
                        ' 10.001 differs.
                        If Math.Abs(answer.Total - row.Total) > 0.0005D Then
                            result.Differences += 1
                            result.Lines.Add(LineOf(row, "المبلغ مختلف"))
                        End If
                    End If
                Case "awaiting_approval"
                    If row.HeldNotAtCompany Then SilaBranchOutbox.ReconcileRelease(branchConnectionString, row.Family, row.KeyId)
                Case "pending", "processing"
                    result.OnTheWay += 1
                ' Any other state is neither counted nor listed.
                Case Else
            End Select
        Next row
    End Sub

    ''' <summary>
    ''' True only when the seq's offline state is deposited and the seq falls inside an inclusive
    ''' range. A range {10, 20} contains both 10 and 20. The caller passes a non-Nothing mailed list
    ''' only when the store is provisioned, and then StatesOf has returned a map, so states is not
    ''' Nothing.
    ''' </summary>
    Private Shared Function CloudWaiting(ByVal mailed As List(Of Long()), _
                                         ByVal states As Dictionary(Of Long, SilaOfflineStateInfo), _
                                         ByVal seq As Long) As Boolean
        Dim growing As SilaOfflineStateInfo = Nothing
        If Not states.TryGetValue(seq, growing) Then Return False
        If Not String.Equals(growing.State, "deposited", StringComparison.Ordinal) Then Return False
        For Each range As Long() In mailed
            If seq >= range(0) AndAlso seq <= range(1) Then Return True
        Next range
        Return False
    End Function

    Private Shared Function MailedToCloud(ByVal store As VelratoOfflineStore) As List(Of Long())
        If store Is Nothing OrElse Not store.IsProvisioned Then Return Nothing
        ' Returning Nothing for an empty list makes Judge skip the cloud check entirely.
        Dim ranges As List(Of Long()) = SilaBranchMailboxTransport.MailedRanges(store.Folder)
        If ranges.Count = 0 Then Return Nothing
        Return ranges
    End Function

    ''' <summary>
    ''' Copies the row's identifying fields; Fix is left for the caller to fill in.
    ''' </summary>
    Private Shared Function LineOf(ByVal row As VelratoBranchReconcileRow, ByVal why As String) As SilaBranchReconcileLine
        Return New SilaBranchReconcileLine() _
            With {.Family = row.Family, .KindName = row.KindName,
                  .Number = row.Number, .DocDate = row.DocDate, .Why = why}
    End Function

    ''' <summary>
    ''' The family chooses the joined table and the number, delete and total columns. Any family
    ''' other than F, E or Q uses TblFinancialTxn with a total of 0. The Q total sums ma over the
    ''' non-deleted lines of the entry.
    ''' </summary>
    Private Shared Function CompanySql(ByVal family As String) As String
        Dim join As String, numberCol As String, delCol As String, totalCol As String
        Select Case family
            Case "F"
                join = "LEFT JOIN dbo.TblFatora d ON d.FatoraID = r.DocumentID AND d.DocumentType = r.SheetID"
                numberCol = "d.IDNumber" : delCol = "d.Del" : totalCol = "d.FatoraTotal"
            Case "E"
                join = "LEFT JOIN dbo.TblEsal d ON d.EsalID = r.DocumentID AND d.DocumentType = r.SheetID"
                numberCol = "d.IDNumber" : delCol = "d.Del" : totalCol = "d.EsalAlQema"
            Case "Q"
                join = "LEFT JOIN dbo.TblQaidNo d ON d.DocumentID = r.DocumentID AND d.DocumentType = r.SheetID"
                numberCol = "d.QaidID" : delCol = "d.Del" : totalCol = _
                    "(SELECT SUM(ISNULL(k.ma, 0)) FROM dbo.TblQaid k WHERE k.QaidID = d.QaidID AND ISNULL(k.Del, 0) = 0)"
            Case Else
                join = "LEFT JOIN dbo.TblFinancialTxn d ON d.FinancialTxnID = r.DocumentID AND d.DocumentType = r.SheetID"
                numberCol = "d.IDNumber" : delCol = "d.Del" : totalCol = "CONVERT(decimal(28, 3), 0)"
        End Select
        ' The result is 0 when the number column is null, 2 when Del is nonzero, and 1 otherwise.
        ' Ids are passed as a JSON array that OPENJSON expands; TRY_CONVERT turns a malformed id
        ' into NULL, and requests missing from sila_web.Request return no row. Every concatenated
        ' fragment comes from the literals above.
        Return "SELECT r.RequestID, r.State, " &
            "CONVERT(int, CASE WHEN " & numberCol & " IS NULL THEN 0 " &
            "WHEN ISNULL(" & delCol & ", 0) <> 0 THEN 2 ELSE 1 END) DocState, " &
            "CONVERT(decimal(28, 3), ISNULL(" & totalCol & ", 0)) Total " &
            "FROM sila_web.Request r " & join & " " &
            "WHERE r.RequestID IN (SELECT TRY_CONVERT(uniqueidentifier, j.[value]) FROM OPENJSON(@ids) j)"
    End Function

    ''' <summary>
    ''' Returns ReadCompany's status when the read is not ok, an empty string when the company has
    ''' no row, and otherwise "State:DocState", such as "done:1".
    ''' </summary>
    Public Shared Function ProbeCompany(ByVal companyConnectionString As String, _
                                        ByVal family As String, ByVal requestId As Guid) As String
        Dim ask As New List(Of VelratoBranchReconcileRow) From {New VelratoBranchReconcileRow() With {.Family = family, .RequestId = requestId}}
        Dim answers As New Dictionary(Of Guid, Answer)()
        Dim read As String
        read = ReadCompany(companyConnectionString, ask, answers)
        If read <> "ok" Then Return read
        Dim got As Answer = Nothing
        If Not answers.TryGetValue(requestId, got) _
            Then Return String.Empty
        Return got.State & ":" & got.DocState.ToString(Inv)
    End Function

    ''' <summary>
    ''' Returns no_lane without querying when sila_web.Request is absent. When TblFinancialTxn is
    ''' absent, T rows are removed from the caller's list, so Judge never sees them and they count
    ''' as neither difference nor on the way.
    ''' </summary>
    Private Shared Function ReadCompany(ByVal companyConnectionString As String, _
                                        ByVal ask As List(Of VelratoBranchReconcileRow), _
                                        ByVal answers As Dictionary(Of Guid, Answer)) As String
        Try
            Using company As New SqlConnection(companyConnectionString)
                company.Open()
                Using probe As New SqlCommand( _
                        "SELECT CONVERT(int, CASE WHEN OBJECT_ID(N'sila_web.Request', N'U') IS NULL THEN 0 ELSE 1 END), " & _
                        "CONVERT(int, CASE WHEN OBJECT_ID(N'dbo.TblFinancialTxn', N'U') IS NULL THEN 0 ELSE 1 END)", company) With {.CommandTimeout = 30}
                    Using reader As SqlDataReader = probe.ExecuteReader()
                        If Not reader.Read() OrElse reader.GetInt32(0) = 0 Then Return "no_lane"
                        If reader.GetInt32(1) = 0 Then
                            ask.RemoveAll(Function(r As VelratoBranchReconcileRow) r.Family = "T")
                        End If
                    End Using
                End Using
                'per family so the statement names one table
                For Each fam As String In New String() {"F", "E", "Q", "T"}
                    ' Families outside F, E, Q and T are never queried. Such rows get no answer,
                    ' and Judge treats them as missing.
                    Dim ids As New List(Of String)()
                    For Each row As VelratoBranchReconcileRow In ask
                        If row.Family = fam Then ids.Add(row.RequestId.ToString("D"))
                    Next row
                    ' Steps through the ids in slices. For 900 ids the slices are 0–399, 400–799
                    ' and 800–899, with the upper bound clamped by Math.Min.
                    For at As Integer = 0 To ids.Count - 1 Step ChunkSize
                        Dim slice As New JArray()
                        For i As Integer = at To Math.Min(ids.Count, at + ChunkSize) - 1
                            slice.Add(New JValue(ids(i)))
                        Next i
                        Using cmd As New SqlCommand(CompanySql(fam), company) With {.CommandTimeout = 60}
                            ' Size -1 makes the parameter nvarchar(max), so a full slice of 400
                            ' ids fits.
                            cmd.Parameters.Add("@ids", SqlDbType.NVarChar, -1).Value = slice.ToString(Formatting.None)
                            Using reader As SqlDataReader = cmd.ExecuteReader()
                                While reader.Read()
                                    ' Answers are keyed by RequestID; a repeated id keeps the last
                                    ' row read.
                                    answers(reader.GetGuid(0)) = New Answer() With {
                                        .State = reader.GetString(1),
                                        .DocState = reader.GetInt32(2),
                                        .Total = Convert.ToDecimal(reader.GetValue(3), Inv)}
                                End While
                            End Using
                        End Using
                    Next at
                Next fam
            End Using
            Return "ok"
        Catch ex As SqlException
            Trace.WriteLine("Branch reconcile company read: " & ex.Number.ToString(Inv))
            Select Case ex.Number
                ' These error numbers return no_access, which RunIfDue backs off by
                ' AccessBackoffHours. Every other SQL error returns no_company.
                Case 229, 230, 262, 297, 300, 371 : Return "no_access"
                Case Else : Return "no_company"
            End Select
        Catch ex As InvalidOperationException
            ' Exceptions other than these two propagate to Run, which also reports no_company.
            Return "no_company"
        End Try
    End Function

    ''' <summary>
    ''' The machine note is written first, so a registry failure cannot prevent it. The registry is
    ''' updated only when a company connection string is given. It receives BranchID clamped to
    ''' Int32.MaxValue, plus the text and tip joined by a newline when the tip is non-empty.
    ''' </summary>
    Private Shared Sub Publish(ByVal branchConnectionString As String, ByVal companyConnectionString As String, _
                               ByVal contract As VelratoBranchServerRow, ByVal result As SilaBranchReconcileResult)
        Dim ribbonText As String
        ribbonText = result.Text
        Dim ribbonTip As String
        ribbonTip = result.Tip
        WriteNote(SilaBranchOutboxHost.StoreKeyFor(branchConnectionString), result.CheckedUtc, result.Differences, ribbonText, ribbonTip)
        Try
            If Not String.IsNullOrWhiteSpace(companyConnectionString) Then
                VelratoBranchLocalCopyRegistry.NoteReconcile(companyConnectionString, CInt(Math.Min(2147483647L, contract.BranchID)), _
                    result.CheckedUtc, result.Differences, _
                    ribbonText & If(ribbonTip.Length > 0, vbLf & ribbonTip, String.Empty))
            End If
        Catch ex As Exception When TypeOf ex Is SqlException OrElse TypeOf ex Is InvalidOperationException
            Trace.WriteLine("Branch reconcile registry: " & ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>
    ''' A Nothing key gives an empty id, and keys longer than 16 characters are cut to their first
    ''' 16. Keys that share those 16 characters therefore share one file.
    ''' </summary>
    Private Shared Function NotePath(ByVal storeKey As String) As String
        Dim id As String
        id = If(storeKey Is Nothing, String.Empty, storeKey)
        If id.Length > 16 Then id = id.Substring(0, 16)
        Return IO.Path.Combine(VelratoBranchMachineStore.NoteFolder(), "reconcile-state-" & id & ".txt")
    End Function

    ''' <summary>
    ''' Writes "timestamp|differences|text" on the first line and the tip after it. Pipes become
    ''' spaces so the first line splits into exactly three fields, and newlines in the tip become "
    ''' · " so the tip stays on one line. The file is written as UTF-8 without a byte-order mark.
    ''' </summary>
    Private Shared Sub WriteNote(ByVal storeKey As String, ByVal whenUtc As DateTime, _
                                 ByVal differences As Integer, ByVal text As String, ByVal tip As String)
        Try
            Dim path As String
            path = NotePath(storeKey)
            VelratoBranchMachineStore.EnsureSharedFolder(IO.Path.GetDirectoryName(path))
            IO.File.WriteAllText(path, whenUtc.ToString("o", Inv) & "|" & differences.ToString(Inv) & "|" & _
                text.Replace("|", " ") & vbLf & tip.Replace(vbLf, " · ").Replace("|", " "), New System.Text.UTF8Encoding(False))
        Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Trace.WriteLine("Branch reconcile note: " & ex.GetType().Name)
        End Try
    End Sub

    'آخر مقارنة — للشريط.
    Public Shared Function ReadNote(ByVal storeKey As String) As SilaBranchReconcileNote
        ' Returns Nothing when the file is missing, has fewer than three fields, holds an
        ' unparseable date or count, is more than NoteFreshHours old, or cannot be read.
        Try
            Dim path As String
            path = NotePath(storeKey)
            If Not IO.File.Exists(path) Then Return Nothing
            Dim raw As String
            raw = IO.File.ReadAllText(path, System.Text.Encoding.UTF8)
            Dim first As Integer
            first = raw.IndexOf(vbLf, StringComparison.Ordinal)
            Dim parts As String()
            parts = (If(first >= 0, raw.Substring(0, first), raw)).Split("|"c)
            If parts.Length < 3 Then Return Nothing
            Dim note As New SilaBranchReconcileNote() With {.Text = parts(2), _
                .Tip = If(first >= 0, raw.Substring(first + 1), String.Empty)}
            ' RoundtripKind keeps the UTC kind that the "o" format wrote, so the age check below
            ' subtracts two UTC times.
            If Not DateTime.TryParse(parts(0), Inv, Globalization.DateTimeStyles.RoundtripKind, note.CheckedUtc) _
                Then Return Nothing
            If Not Integer.TryParse(parts(1), Globalization.NumberStyles.Integer, Inv, note.Differences) _
                Then Return Nothing
            If (DateTime.UtcNow - note.CheckedUtc).TotalHours > NoteFreshHours Then Return Nothing
            Return note
        Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' One company row per request: its State, a DocState of 0, 1 or 2 as produced by CompanySql,
    ''' and the document Total.
    ''' </summary>
    Private NotInheritable Class Answer
        Public State As String = String.Empty
        Public DocState As Integer
        Public Total As Decimal
    End Class

    'لا تفتح الحن بذلك في كل رسالة فشل؛ الترحيل يستدعيها كلما رجع.
    Friend Shared Sub NoteMirrorTargetIfDue(ByVal branchConnectionString As String)
        Try
            ' The timestamp is advanced before connecting, so a failing open or read is retried
            ' only after 15 minutes. Any exception other than OutOfMemoryException is logged and
            ' swallowed.
            If DateTime.UtcNow < _nextMirrorNoteUtc Then Return
            _nextMirrorNoteUtc = DateTime.UtcNow.AddMinutes(15)
            Using mirror As New SqlConnection(branchConnectionString)
                mirror.Open()
                Dim state As VelratoBranchSeedState
                state = VelratoBranchServerStore.TryReadState(mirror, Nothing)
                If state IsNot Nothing Then VelratoBranchMachineStore.NoteSecondDisk(state.SecondBackupPath)
            End Using
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch mirror target: " & ex.GetType().Name)
        End Try
    End Sub

End Class
