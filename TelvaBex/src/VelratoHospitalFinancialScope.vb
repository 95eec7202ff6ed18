' Serialises financial work on hospital documents with named SQL Server application locks, whose
' names are built from a document type and id, and writes hospital journal lines inside one
' transaction. Every lock and review routine opens its own connection from the caller's connection
' string, so its locks and transactions stay off the caller's session. Acquire holds a
' session-owned lock until Dispose. The toggle and review-all routines take transaction-owned
' locks that end with their commit or rollback, and they re-read each journal's document identity
' under UPDLOCK, HOLDLOCK before writing. The journal writer instead borrows the caller's open
' connection, starts a named transaction on it, and accepts writes until Commit or Rollback.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' قفل مُسمّى على مستند مالي للمستشفى <c>VelratoHospitalFin:doctype:docid</c> يؤخذ عبر
''' <c>sp_getapplock</c> على اتصال مستقل، مع دوال لمراجعة قيود المستشفى ضمن معاملة.
''' </summary>
Public NotInheritable Class VelratoHospitalFinancialScope
    Implements IDisposable

    ''' <summary>
    ''' Dedicated connection opened by Acquire; the session-owned lock lives on this session, so the
    ''' connection must stay open until Dispose releases the lock.
    ''' </summary>
    Private _connection As SqlConnection
    Private _resource As String
    ''' <summary>
    ''' Acquire constructs instances only after the lock is granted, so this is True for every
    ''' instance it returns; RecheckJournalReviewed and Dispose still test it.
    ''' </summary>
    Private _acquired As Boolean
    ''' <summary>
    ''' Set by the first Dispose, so a second call neither releases nor closes again.
    ''' </summary>
    Private _released As Boolean

    ''' <summary>
    ''' Private, so instances come only from Acquire.
    ''' </summary>
    Private Sub New(ByVal connection As SqlConnection, ByVal resource As String, ByVal acquired As Boolean)
        _connection = connection
        _resource = resource
        _acquired = acquired
    End Sub

    ''' <summary>يفتح اتصالاً مستقلاً ويأخذ قفل المستند المُسمّى على مستوى الجلسة حتى المهلة؛ يعيد <c>Nothing</c> عند التعذّر.</summary>
    Public Shared Function Acquire(ByVal templateConnection As SqlConnection,
                                   ByVal documentType As Long,
                                   ByVal documentID As Long,
                                   ByVal timeoutMs As Integer) As VelratoHospitalFinancialScope
        ' A non-positive document id yields Nothing without opening a connection; documentType is
        ' not range-checked, so any value becomes part of the name.
        If templateConnection Is Nothing OrElse documentID <= 0 Then Return Nothing
        Dim resource = ResourceName(documentType, documentID)
        Dim connection As SqlConnection = Nothing
        Try
            ' Only the connection string is copied, so the lock's session is separate from the
            ' caller's and unaffected by the caller's transactions.
            connection = New SqlConnection(templateConnection.ConnectionString)
            connection.Open()
            ' sp_getapplock returns 0 or 1 when the lock is granted, immediately or after waiting,
            ' and a negative code on timeout, cancellation, deadlock or error. The trailing SELECT
            ' surfaces that code as a scalar, and LockTimeout is in milliseconds.
            Using cmd = New SqlCommand("DECLARE @r int; EXEC @r = sp_getapplock @Resource=@res, @LockMode='Exclusive', @LockOwner='Session', @LockTimeout=@t; SELECT @r AS donr", connection)
                cmd.Parameters.AddWithValue("@res", resource)
                cmd.Parameters.AddWithValue("@t", timeoutMs)
                Dim applockRc = cmd.ExecuteScalar()
                ' Closing here means no connection is left behind when Nothing is returned.
                If applockRc Is Nothing OrElse Convert.ToInt32(applockRc, CultureInfo.InvariantCulture) < 0 Then
                    connection.Close()
                    Return Nothing
                End If
            End Using
        Catch
            ' Any failure while opening or locking also returns Nothing; a close error is
            ' swallowed, so the caller only ever sees Nothing.
            If connection IsNot Nothing Then
                Try
                    connection.Close()
                Catch
                End Try
            End If
            Return Nothing
        End Try
        ' Ownership of the open connection passes to the new instance, and the caller must Dispose
        ' it to release the lock.
        Return New VelratoHospitalFinancialScope(connection, resource, True)
    End Function

    ''' <summary>يقرأ حالة مراجعة القيد تحت قفل المستند؛ ‎-1‎ عند التعذّر أو عدم وجود القيد.</summary>
    Public Function RecheckJournalReviewed(ByVal qaidID As Long,
                                           ByVal documentType As Long,
                                           ByVal documentID As Long) As Integer
        ' -1 means the state could not be checked, here because no lock or connection is held.
        If Not _acquired OrElse _connection Is Nothing Then Return -1
        ' A non-positive journal id reports 0, not reviewed, without querying.
        If qaidID <= 0 Then Return 0
        Try
            ' The row must match all three keys, so a journal moved to another document counts as
            ' absent and gives -1 rather than a stale state.
            Using cmd = New SqlCommand("SELECT QaidDon FROM TblQaidNo WITH (UPDLOCK, HOLDLOCK) WHERE QaidID=@q AND DocumentType=@dt AND DocumentID=@doc", _connection)
                cmd.Parameters.AddWithValue("@q", qaidID)
                cmd.Parameters.AddWithValue("@dt", documentType)
                cmd.Parameters.AddWithValue("@doc", documentID)
                Dim v = cmd.ExecuteScalar()
                ' ExecuteScalar gives Nothing when no row matches; a row whose QaidDon is NULL
                ' gives DBNull and counts as 0.
                If v Is Nothing Then Return -1
                If IsDBNull(v) Then Return 0
                Return Convert.ToInt32(v, CultureInfo.InvariantCulture)
            End Using
        Catch
            ' Query errors collapse to -1, the same code as a missing row.
            Return -1
        End Try
    End Function

    Public ReadOnly Property Acquired As Boolean
        Get
            Return _acquired
        End Get
    End Property

    Public ReadOnly Property Resource As String
        Get
            Return _resource
        End Get
    End Property

    ''' <summary>
    ''' For example, type 5 and id 1200 give "VelratoHospitalFin:5:1200". Invariant formatting
    ''' keeps the name identical across cultures, and every caller must build the same name to
    ''' contend for the same lock.
    ''' </summary>
    Public Shared Function ResourceName(ByVal documentType As Long, ByVal documentID As Long) As String
        Return "VelratoHospitalFin:" & documentType.ToString(CultureInfo.InvariantCulture) & ":" & documentID.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' يبدّل حالة مراجعة القيد <c>QaidID</c> داخل معاملة على اتصال مستقل: يقرأ هوية المستند،
    ''' ويأخذ قفل المستند المُسمّى ضمن المعاملة، ثم يتحقق من أن الهوية لم تتغير قبل الكتابة.
    ''' يعيد القيمة الجديدة، و‎-1‎ عند التعذّر مع السبب في <paramref name="failureReason"/>.
    ''' </summary>
    Public Shared Function TryToggleJournalReviewed(ByVal templateConnection As SqlConnection,
                                                    ByVal qaidID As Long,
                                                    ByVal timeoutMs As Integer,
                                                    ByRef failureReason As String) As Integer
        ' Cleared first, so a successful return always leaves an empty reason.
        failureReason = ""
        If templateConnection Is Nothing Then
            failureReason = "لا يوجد اتصال بقاعدة البيانات"
            Return -1
        End If
        If qaidID <= 0 Then
            failureReason = "رقم قيد غير صالح"
            Return -1
        End If
        Dim connection As SqlConnection = Nothing
        Try
            ' Uses its own connection and transaction: any early Return inside the Using disposes
            ' the uncommitted transaction, which rolls it back, and Finally closes the connection.
            connection = New SqlConnection(templateConnection.ConnectionString)
            connection.Open()
            Using tx = connection.BeginTransaction()
                Dim documentType As Long = 0
                Dim documentID As Long = 0
                ' This first read takes no row lock; it only learns which document's lock to
                ' request, and the identity is checked again once the lock is held.
                Using reader = New SqlCommand("SELECT DocumentType, DocumentID FROM TblQaidNo WHERE QaidID=@q", connection, tx)
                    reader.Parameters.AddWithValue("@q", qaidID)
                    Using r = reader.ExecuteReader()
                        If Not r.Read() Then
                            failureReason = "لا يوجد قيد بهذا الرقم (QaidID=" & qaidID.ToString(CultureInfo.InvariantCulture) & ")"
                            Return -1
                        End If
                        ' NULL columns stay 0, which matches the ISNULL(...,0) comparisons in the
                        ' later UPDATE.
                        If Not r.IsDBNull(0) Then documentType = Convert.ToInt64(r(0), CultureInfo.InvariantCulture)
                        If Not r.IsDBNull(1) Then documentID = Convert.ToInt64(r(1), CultureInfo.InvariantCulture)
                    End Using
                End Using
                ' Journals with no positive document id are toggled without any named lock.
                If documentID > 0 Then
                    ' Owner 'Transaction' ties the lock to tx, so the commit on success or the
                    ' rollback on any failure path releases it without an explicit release call.
                    Using applockCmd = New SqlCommand("DECLARE @r int; EXEC @r = sp_getapplock @Resource=@res, @LockMode='Exclusive', @LockOwner='Transaction', @LockTimeout=@t; SELECT @r AS donr", connection, tx)
                        applockCmd.Parameters.AddWithValue("@res", ResourceName(documentType, documentID))
                        applockCmd.Parameters.AddWithValue("@t", timeoutMs)
                        Dim applockRc = applockCmd.ExecuteScalar()
                        If applockRc Is Nothing OrElse Convert.ToInt32(applockRc, CultureInfo.InvariantCulture) < 0 Then
                            failureReason = "المستند المرتبط بالقيد قيد استخدام مالي الآن. أعد المحاولة"
                            Return -1
                        End If
                    End Using
                End If
                Dim currentState As Integer = 0
                ' The second read runs under UPDLOCK, HOLDLOCK, which keeps the row locked until
                ' commit, so nobody can change it between this check and the UPDATE.
                Using qcmd = New SqlCommand("SELECT DocumentType, DocumentID, QaidDon FROM TblQaidNo WITH (UPDLOCK, HOLDLOCK) WHERE QaidID=@q", connection, tx)
                    qcmd.Parameters.AddWithValue("@q", qaidID)
                    Using qr = qcmd.ExecuteReader()
                        If Not qr.Read() Then
                            failureReason = "تغيرت هوية القيد أثناء التبديل ولم تُنفَّذ أي كتابة"
                            Return -1
                        End If
                        Dim drawnDoctype As Long = 0
                        Dim drawnDocid As Long = 0
                        If Not qr.IsDBNull(0) Then drawnDoctype = Convert.ToInt64(qr(0), CultureInfo.InvariantCulture)
                        If Not qr.IsDBNull(1) Then drawnDocid = Convert.ToInt64(qr(1), CultureInfo.InvariantCulture)
                        ' If the journal moved to another document while this call waited, the
                        ' lock held is for the wrong document, so the toggle aborts with nothing
                        ' written. For example, a first read of (5,1200) and a re-read of (5,1300)
                        ' returns -1.
                        If drawnDoctype <> documentType OrElse drawnDocid <> documentID Then
                            failureReason = "تغيرت هوية القيد أثناء التبديل ولم تُنفَّذ أي كتابة"
                            Return -1
                        End If
                        ' A NULL state reads as 0.
                        If Not qr.IsDBNull(2) Then currentState = Convert.ToInt32(qr(2), CultureInfo.InvariantCulture)
                    End Using
                End Using
                ' Only 1 flips to 0; 0, NULL or any other value becomes 1. For example, QaidDon
                ' NULL gives currentState 0 and nextState 1.
                Dim nextState As Integer = If(currentState = 1, 0, 1)
                ' The WHERE repeats the identity condition with ISNULL so rows with NULL keys
                ' match the 0 defaults; anything other than exactly one affected row aborts before
                ' Commit.
                Using uq = New SqlCommand("UPDATE TblQaidNo SET QaidDon=@new WHERE QaidID=@q AND ISNULL(DocumentType,0)=@dt AND ISNULL(DocumentID,0)=@doc", connection, tx)
                    uq.Parameters.AddWithValue("@new", nextState)
                    uq.Parameters.AddWithValue("@q", qaidID)
                    uq.Parameters.AddWithValue("@dt", documentType)
                    uq.Parameters.AddWithValue("@doc", documentID)
                    If uq.ExecuteNonQuery() <> 1 Then
                        failureReason = "تغيرت هوية القيد أثناء التبديل ولم تُنفَّذ أي كتابة"
                        Return -1
                    End If
                End Using
                ' The commit also releases the transaction-owned named lock and the row lock.
                tx.Commit()
                Return nextState
            End Using
        Catch ex As Exception
            ' The exception message is appended to the reason, and the uncommitted transaction is
            ' rolled back when it is disposed.
            failureReason = "تعذر تبديل مراجعة القيد: " & ex.Message
            Return -1
        Finally
            If connection IsNot Nothing Then
                Try
                    connection.Close()
                Catch
                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' يعلّم كل القيود غير المراجَعة كمراجَعة داخل معاملة واحدة. قيود مستندات المستشفى تُراجَع
    ''' فقط إن أُخذ قفل مستندها المُسمّى ولم تتغير هويتها؛ المستندات المشغولة تُتخطّى وتُعدّ في
    ''' <paramref name="skippedBusy"/>. يعيد عدد القيود المُعدَّلة، و‎-1‎ عند التعذّر مع السبب في
    ''' <paramref name="failureReason"/>.
    ''' </summary>
    Public Shared Function TryReviewAllJournals(ByVal templateConnection As SqlConnection,
                                                ByVal timeoutMs As Integer,
                                                ByRef skippedBusy As Integer,
                                                ByRef failureReason As String
    ) As Integer
        ' Both ByRef outputs are reset first, so skippedBusy counts only this call.
        skippedBusy = 0
        failureReason = ""
        If templateConnection Is Nothing Then
            failureReason = "لا يوجد اتصال بقاعدة البيانات"
            Return -1
        End If
        Dim connection As SqlConnection = Nothing
        Try
            connection = New SqlConnection(templateConnection.ConnectionString)
            connection.Open()
            Using tx = connection.BeginTransaction()
                ' Holds the SheetID values read below; later steps compare each journal's
                ' DocumentType against this set.
                Dim hospitalSheets As New HashSet(Of Long)
                Try
                    Using sheetReader = New SqlCommand("SELECT SheetID FROM TblSheet WHERE DocumentType=@hospital", connection, tx)
                        sheetReader.Parameters.AddWithValue("@hospital", 22)
                        Using r = sheetReader.ExecuteReader()
                            While r.Read()
                                If Not r.IsDBNull(0) Then hospitalSheets.Add(Convert.ToInt64(r(0), CultureInfo.InvariantCulture))
                            End While
                        End Using
                    End Using
                Catch ex As Exception
                    ' A failure reading the sheets aborts before any UPDATE, so nothing is
                    ' reviewed.
                    failureReason = "تعذر قراءة أوراق دفاتر المستشفى (TblSheet)؛ لم تُنفَّذ أي مراجعة: " & ex.Message
                    Return -1
                End Try
                Dim corrected As Integer = 0
                ' With no matching sheets no journal needs a lock, so one UPDATE reviews every
                ' unreviewed row and commits; this branch also guarantees the later NOT IN list is
                ' never empty.
                If hospitalSheets.Count = 0 Then
                    Using reviewAllCmd = New SqlCommand("UPDATE TblQaidNo SET QaidDon=1 WHERE ISNULL(QaidDon,0)<>1", connection, tx)
                        corrected = reviewAllCmd.ExecuteNonQuery()
                    End Using
                    tx.Commit()
                    Return corrected
                End If
                Dim candidates As New List(Of Long())
                ' Snapshot of every unreviewed journal with its identity, with NULL keys read as
                ' 0; it takes no row locks, so it is rechecked after the named locks are held.
                Using candidatesCmd = New SqlCommand("SELECT QaidID, DocumentType, DocumentID FROM TblQaidNo WHERE ISNULL(QaidDon,0)<>1", connection, tx)
                    Using r = candidatesCmd.ExecuteReader()
                        While r.Read()
                            Dim qaidID As Long = Convert.ToInt64(r(0), CultureInfo.InvariantCulture)
                            Dim doctype As Long = 0
                            Dim docid As Long = 0
                            If Not r.IsDBNull(1) Then doctype = Convert.ToInt64(r(1), CultureInfo.InvariantCulture)
                            If Not r.IsDBNull(2) Then docid = Convert.ToInt64(r(2), CultureInfo.InvariantCulture)
                            candidates.Add(New Long() {qaidID, doctype, docid})
                        End While
                    End Using
                End Using
                Dim hospitalQaids As New List(Of Long())
                For Each c In candidates
                    ' c holds {QaidID, DocumentType, DocumentID}; a journal is handled as hospital
                    ' work only with a positive DocumentID and a DocumentType found among the
                    ' sheet ids.
                    If c(2) > 0 AndAlso hospitalSheets.Contains(c(1)) Then hospitalQaids.Add(c)
                Next
                ' Sorting by DocumentType, DocumentID, then QaidID makes lock requests follow one
                ' fixed order, and journals of the same document request the same resource back to
                ' back, which the transaction already holding it is granted again.
                hospitalQaids.Sort(
                    Function(left, right)
                        Dim bySheet = left(1).CompareTo(right(1))
                        If bySheet <> 0 Then Return bySheet
                        Dim bySerial = left(2).CompareTo(right(2))
                        If bySerial <> 0 Then Return bySerial
                        Return left(0).CompareTo(right(0))
                    End Function)
                Dim busyQaids As New List(Of Long)
                ' One sp_getapplock runs per hospital journal, not per document, so a busy
                ' document with three unreviewed journals adds 3 to skippedBusy.
                For Each q In hospitalQaids
                    Using applockCmd = New SqlCommand("DECLARE @r int; EXEC @r = sp_getapplock @Resource=@res, @LockMode='Exclusive', @LockOwner='Transaction', @LockTimeout=@t; SELECT @r AS donr", connection, tx)
                        applockCmd.Parameters.AddWithValue("@res", ResourceName(q(1), q(2)))
                        applockCmd.Parameters.AddWithValue("@t", timeoutMs)
                        ' A negative code counts as busy; each failed wait can take up to
                        ' timeoutMs, so total time grows with the number of busy journals.
                        Dim applockRc = applockCmd.ExecuteScalar()
                        If applockRc Is Nothing OrElse Convert.ToInt32(applockRc, CultureInfo.InvariantCulture) < 0 Then
                            skippedBusy += 1
                        Else
                            ' busyQaids collects the journals whose lock was granted; the skipped
                            ' ones stay unreviewed.
                            busyQaids.Add(q(0))
                        End If
                    End Using
                Next
                ' Records each journal's {DocumentType, DocumentID} from the first snapshot, keyed
                ' by QaidID, for comparison once the locks are held.
                Dim drawnIdentities As New Dictionary(Of Long, Long())(candidates.Count)
                For Each c In candidates
                    drawnIdentities(c(0)) = New Long() {c(1), c(2)}
                Next
                Dim removable As New List(Of Long)(busyQaids.Count)
                ' Each command carries at most 400 parameters. For example, 1000 ids run at start
                ' 0, 400 and 800 with 400, 400 and 200 ids, since Math.Min(399, 1000-1-800) is
                ' 199.
                For start As Integer = 0 To busyQaids.Count - 1 Step 400
                    Dim resolvedNow As New Dictionary(Of Long, Long())
                    Using resolveCmd = New SqlCommand("", connection, tx)
                        Dim resolvedParams As New List(Of String)
                        For j As Integer = 0 To Math.Min(399, busyQaids.Count - 1 - start)
                            Dim param = "@rq" & j.ToString(CultureInfo.InvariantCulture)
                            resolveCmd.Parameters.AddWithValue(param, busyQaids(start + j))
                            resolvedParams.Add(param)
                        Next
                        ' The re-read under UPDLOCK, HOLDLOCK holds these rows until commit; only
                        ' parameter names are spliced into the text, never values.
                        resolveCmd.CommandText = "SELECT QaidID, DocumentType, DocumentID " &
                                                 "FROM TblQaidNo WITH (UPDLOCK, HOLDLOCK) " &
                                                 "WHERE QaidID IN (" & String.Join(",", resolvedParams.ToArray()) & ")"
                        Using r = resolveCmd.ExecuteReader()
                            While r.Read()
                                Dim qaidID = Convert.ToInt64(r(0), CultureInfo.InvariantCulture)
                                Dim doctype As Long = 0
                                Dim docid As Long = 0
                                If Not r.IsDBNull(1) Then doctype = Convert.ToInt64(r(1), CultureInfo.InvariantCulture)
                                If Not r.IsDBNull(2) Then docid = Convert.ToInt64(r(2), CultureInfo.InvariantCulture)
                                resolvedNow(qaidID) = New Long() {doctype, docid}
                            End While
                        End Using
                        For i As Integer = 0 To Math.Min(399, busyQaids.Count - 1 - start)
                            Dim qaidID As Long = busyQaids(start + i)
                            Dim drawn As Long() = Nothing
                            Dim current As Long() = Nothing
                            ' A journal becomes removable only if it still exists and its identity
                            ' equals the snapshot; a deleted row or one moved to another document
                            ' is left untouched even though its lock was granted.
                            If drawnIdentities.TryGetValue(qaidID, drawn) AndAlso resolvedNow.TryGetValue(qaidID, current) _
                               AndAlso current(0) = drawn(0) AndAlso current(1) = drawn(1) Then
                                removable.Add(qaidID)
                            End If
                        Next
                    End Using
                Next
                ' Sheet ids are formatted with the invariant culture before being spliced into the
                ' SQL text, so each entry contains only digits and possibly a minus sign.
                Dim hospitalSheetsText As New List(Of String)
                For Each sheetID In hospitalSheets
                    hospitalSheetsText.Add(sheetID.ToString(CultureInfo.InvariantCulture))
                Next
                ' Reviews every unreviewed journal outside the hospital set, meaning no positive
                ' DocumentID or a DocumentType outside the sheet ids, without a named lock; the
                ' list is non-empty because the empty case returned earlier.
                Using sweepCmd = New SqlCommand("UPDATE TblQaidNo SET QaidDon=1 " &
                                                "WHERE ISNULL(QaidDon,0)<>1 AND (ISNULL(DocumentID,0)<=0 OR ISNULL(DocumentType,0) NOT IN (" & String.Join(",", hospitalSheetsText.ToArray()) & "))", connection, tx)
                    corrected += sweepCmd.ExecuteNonQuery()
                End Using
                ' Same 400-per-batch scheme as the re-read, applied only to the confirmed
                ' journals.
                For start As Integer = 0 To removable.Count - 1 Step 400
                    Dim wipeParams As New List(Of String)
                    Using wipeCmd = New SqlCommand("", connection, tx)
                        For j As Integer = 0 To Math.Min(399, removable.Count - 1 - start)
                            Dim param = "@bq" & j.ToString(CultureInfo.InvariantCulture)
                            wipeCmd.Parameters.AddWithValue(param, removable(start + j))
                            wipeParams.Add(param)
                        Next
                        ' Keeping ISNULL(QaidDon,0)<>1 means rows that are already reviewed are
                        ' not counted again in corrected.
                        wipeCmd.CommandText = "UPDATE TblQaidNo SET QaidDon=1 " &
                                              "WHERE ISNULL(QaidDon,0)<>1 AND QaidID IN (" & String.Join(",", wipeParams.ToArray()) & ")"
                        corrected += wipeCmd.ExecuteNonQuery()
                    End Using
                Next
                ' Committing releases all transaction-owned named locks and row locks together; an
                ' exception before this point rolls the transaction back and returns -1.
                tx.Commit()
                Return corrected
            End Using
        Catch ex As Exception
            failureReason = "تعذر تنفيذ مراجعة كافة القيود: " & ex.Message
            Return -1
        Finally
            If connection IsNot Nothing Then
                Try
                    connection.Close()
                Catch
                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Releases the session lock, then closes the connection. Release errors are swallowed, and
    ''' _released is set and the connection closed regardless.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If _acquired AndAlso Not _released AndAlso _connection IsNot Nothing Then
            Try
                Using releaseCmd = New SqlCommand("EXEC sp_releaseapplock @Resource=@res, @LockOwner='Session'", _connection)
                    releaseCmd.Parameters.AddWithValue("@res", _resource)
                    releaseCmd.ExecuteNonQuery()
                End Using
            Catch
            End Try
            _released = True
            Try
                _connection.Close()
            Catch
            End Try
        End If
    End Sub

End Class

''' <summary>
''' كاتب سطور قيود المستشفى في الجدول <c>TblQaid</c> ضمن معاملة واحدة على الاتصال المُعطى:
''' حذف وإدراج، ثم تثبيت أو تراجع.
''' </summary>
Public NotInheritable Class VelratoHospitalJournalWriter
    Implements IDisposable

    ''' <summary>
    ''' Borrowed from the caller; the writer never opens or closes it.
    ''' </summary>
    Private ReadOnly _connection As SqlConnection
    Private ReadOnly _transaction As SqlTransaction
    ''' <summary>
    ''' Set by a successful Commit or by Rollback; after that every write method returns a message
    ''' instead of running SQL.
    ''' </summary>
    Private _completed As Boolean

    Private Sub New(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction)
        _connection = connection
        _transaction = transaction
    End Sub

    ''' <summary>يبدأ معاملة على الاتصال المُعطى؛ يعيد <c>Nothing</c> عند التعذّر.</summary>
    Public Shared Function Begin(ByVal connection As SqlConnection) As VelratoHospitalJournalWriter
        If connection Is Nothing Then Return Nothing
        Try
            ' Any failure, for example a closed connection, returns Nothing instead of throwing.
            Dim transaction = connection.BeginTransaction("VelratoHospitalJournal")
            Return New VelratoHospitalJournalWriter(connection, transaction)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>المعاملة الجارية، لمن يكتب أوامر أخرى ضمنها.</summary>
    Public ReadOnly Property Transaction As SqlTransaction
        Get
            Return _transaction
        End Get
    End Property

    ''' <summary>
    ''' Returns "" on success and an error message otherwise, never throwing; the table name only
    ''' guards the call, since the statement always targets dbo.TblQaid.
    ''' </summary>
    Public Function InsertRow(ByVal tableName As String, ByVal fieldAndValue As String) As String
        If _completed Then Return "المعاملة منتهية؛ لا يمكن إضافة سطور"
        ' The comparison ignores case, so "tblqaid" is accepted.
        If Not String.Equals(tableName, "TblQaid", StringComparison.OrdinalIgnoreCase) Then
            Return "كاتب قيد المستشفى يقبل جدول TblQaid فقط: " & tableName
        End If
        Try
            Dim pairs = ParsePairs(fieldAndValue)
            If pairs.Count = 0 Then Return "لا توجد أعمدة لإضافتها في سطر القيد"
            Dim columns(pairs.Count - 1) As String
            Dim params(pairs.Count - 1) As String
            For i = 0 To pairs.Count - 1
                ' Column names come from the caller's text and are bracket-quoted, while values
                ' travel only through @p0, @p1 and so on. For example, "QaidID=7, Debit=100" gives
                ' INSERT INTO dbo.TblQaid ([QaidID], [Debit]) VALUES (@p0, @p1).
                columns(i) = QuoteColumn(pairs(i).Key)
                params(i) = "@p" & i.ToString(CultureInfo.InvariantCulture)
            Next
            Dim sql = "INSERT INTO dbo.TblQaid (" & String.Join(", ", columns) & ") VALUES (" & String.Join(", ", params) & ")"
            Using cmd = New SqlCommand(sql, _connection, _transaction)
                cmd.CommandTimeout = 300
                For i = 0 To pairs.Count - 1
                    ' Every value is passed as a string, leaving conversion to the column type to
                    ' the server; a conversion failure comes back as the returned message.
                    cmd.Parameters.AddWithValue(params(i), pairs(i).Value)
                Next
                cmd.ExecuteNonQuery()
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Deletes every TblQaid row whose criteriaName column equals criteriaValue, then inserts one
    ''' row from fieldAndValue, both in the writer's transaction. A failed delete returns its
    ''' message with nothing inserted, and after a failed insert the delete stays pending until
    ''' Commit or Rollback.
    ''' </summary>
    Public Function ReplaceRows(ByVal criteriaName As String, ByVal criteriaValue As String, ByVal fieldAndValue As String) As String
        If _completed Then Return "المعاملة منتهية؛ لا يمكن الحذف"
        Try
            Using cmd = New SqlCommand("DELETE FROM dbo.TblQaid WHERE " & QuoteColumn(criteriaName) & "=@criteria", _connection, _transaction)
                cmd.CommandTimeout = 300
                ' A Nothing criteria value is compared as an empty string.
                cmd.Parameters.AddWithValue("@criteria", If(criteriaValue, ""))
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Return ex.Message
        End Try
        Return InsertRow("TblQaid", fieldAndValue)
    End Function

    Private Shared Function QuoteColumn(ByVal name As String) As String
        ' Trims the name and doubles any closing bracket. For example, " a]b " gives "[a]]b]", and
        ' Nothing gives "[]".
        Return "[" & If(name, "").Trim().Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Runs the given text unchanged inside the transaction and returns "" or the error message.
    ''' </summary>
    Public Function ExecuteDelete(ByVal deleteSql As String) As String
        If _completed Then Return "المعاملة منتهية؛ لا يمكن الحذف"
        Try
            Using cmd = New SqlCommand(deleteSql, _connection, _transaction)
                cmd.CommandTimeout = 300
                cmd.ExecuteNonQuery()
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' A repeated Commit returns "" without work. _completed is set only after a successful commit,
    ''' so a failed commit leaves the writer open, and a later Rollback or Dispose still rolls back.
    ''' </summary>
    Public Function Commit() As String
        If _completed Then Return ""
        Try
            _transaction.Commit()
            _completed = True
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Rollback errors are swallowed and the writer is marked completed either way, so it cannot be
    ''' written to again.
    ''' </summary>
    Public Sub Rollback()
        If Not _completed Then
            Try
                _transaction.Rollback()
            Catch
            End Try
            _completed = True
        End If
    End Sub

    ''' <summary>
    ''' Dispose after Commit does nothing; without a Commit, disposing rolls back every write.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Rollback()
    End Sub

    ''' <summary>
    ''' Splits on commas, so a value cannot itself contain a comma. Entries without "=" or starting
    ''' with "=" are dropped, and only the first "=" separates key from value. For example, "A=1, B
    ''' = x=y ,=3,C" gives (A,"1") and (B,"x=y").
    ''' </summary>
    Private Shared Function ParsePairs(ByVal fieldAndValue As String) As List(Of KeyValuePair(Of String, String))
        Dim result As New List(Of KeyValuePair(Of String, String))
        If String.IsNullOrWhiteSpace(fieldAndValue) Then Return result
        Dim pairs = fieldAndValue.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        For Each pair In pairs
            Dim cleaned = pair.Trim()
            If cleaned.Length = 0 Then Continue For
            Dim eq = cleaned.IndexOf("="c)
            If eq <= 0 Then Continue For
            Dim key = cleaned.Substring(0, eq).Trim()
            Dim value = cleaned.Substring(eq + 1).Trim()
            If key.Length = 0 Then Continue For
            result.Add(New KeyValuePair(Of String, String)(key, value))
        Next
        Return result
    End Function

End Class
