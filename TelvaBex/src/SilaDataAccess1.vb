' Stages journal rows for an invoice in memory and commits them later inside a bounded retry loop.
' When no batch has been started, rows are written straight to TblQaid instead.
' BeginInvoiceJournalBatch must run first. Each Stage call then appends one entry to each of four
' parallel lists at the same index. CommitInvoiceJournalBatch collects the TreeID account numbers
' from those rows and hands everything to CommitInvoiceJournalBatchOnce. Separate helpers read an
' invoice's distinct item and account keys over their own connection with deadlock retry, and a
' locked schema cache can drop single entries.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.CompilerServices
Imports PrivaFen.MainLibalary

Partial Public Class SilaDataAccess
    Inherits EvnolorLibalary


    ''' <summary>
    ''' Looks up, removes and disposes a cached schema table while holding the cache's gate; a key
    ''' that is not cached does nothing. Doing all three under one lock keeps callers that use the
    ''' same gate from getting a table that is about to be disposed.
    ''' </summary>
    Private Sub RemoveCachedLegacyInsertSchema(ByVal cacheKey As String)

        SyncLock Me.LegacyInsertSchemaCacheGate
            Dim schema As DataTable = Nothing

            If Me.LegacyInsertSchemaCache.TryGetValue(cacheKey, schema) Then
                Me.LegacyInsertSchemaCache.Remove(cacheKey)
                schema.Dispose()
            End If
        End SyncLock
    End Sub

#Region "SqlParameter"

    ''' <summary>
    ''' Replaces any earlier staged lists with four new empty ones. They are parallel lists, so
    ''' index i in each one describes the same journal row.
    ''' </summary>
    Public Sub BeginInvoiceJournalBatch()

        ' هذا الاستدعاء متزامن بالكامل، ولذلك يمكن ربط كل إضافة بلوبك ترحيل الفاتورة الذي استدعاه دون انتظار أو
        ' تبديل خيط. لا يفتح اتصالاً ولا يحاول أي كتابة؛ الكتابة تتم لاحقاً داخل ترانزكشن الفاتورة نفسها.
        _invoiceJournalBatch = New List(Of InvoiceJournalFields)
        _invoiceJournalRoles = New List(Of InvoiceJournalLegRole)
        _invoiceJournalPairKeys = New List(Of Long)
        _invoiceJournalCostStores = New List(Of Long)

    End Sub

    ''' <summary>
    ''' Stages one row given as a raw field=value string. CostDebit and CostCredit roles always get
    ''' pair key 1, overriding neutralPairKey, while other roles keep the key passed in. Legacy rows
    ''' always carry cost store 0. Returns an empty string once the row is staged.
    ''' </summary>
    Public Function StageInvoiceJournalRow(ByVal fieldAndValue As String,
                                           Optional ByVal role As InvoiceJournalLegRole = InvoiceJournalLegRole.Normal,
                                           Optional ByVal neutralPairKey As Long = 0) As String

        ' With no open batch the row is inserted at once, blocking on the async call, and its
        ' result is returned.
        If _invoiceJournalBatch Is Nothing Then
            ' مسار احتياطي للنداءات الخارجية خارج مسار الفاتورة نفسه.
            Return Me.AddNewRowAsync("TblQaid", fieldAndValue).GetAwaiter().GetResult()
        End If
        _invoiceJournalBatch.Add(New InvoiceJournalFields With {.Legacy = fieldAndValue})
        _invoiceJournalRoles.Add(role)
        _invoiceJournalPairKeys.Add(If(role = InvoiceJournalLegRole.CostDebit OrElse role = InvoiceJournalLegRole.CostCredit, 1L, neutralPairKey))
        _invoiceJournalCostStores.Add(0)
        Return ""

    End Function

    ''' <summary>
    ''' Same as StageInvoiceJournalFieldsWithStore with a cost store of 0.
    ''' </summary>
    Public Function StageInvoiceJournalFields(ByVal values As IEnumerable(Of KeyValuePair(Of String, Object)),
                                              Optional ByVal role As InvoiceJournalLegRole = InvoiceJournalLegRole.Normal,
                                              Optional ByVal neutralPairKey As Long = 0) As String

        Return Me.StageInvoiceJournalFieldsWithStore(values, role, neutralPairKey, 0)

    End Function

    Public Function StageInvoiceJournalFieldsWithStore(ByVal values As IEnumerable(Of KeyValuePair(Of String, Object)),
                                                       ByVal role As InvoiceJournalLegRole,
                                                       ByVal neutralPairKey As Long,
                                                       ByVal costStoreID As Long) As String

        ' The values go through SnapshotFieldValues before the branch, so the immediate insert and
        ' the staged entry both use the same captured list.
        Dim snapshot As List(Of KeyValuePair(Of String, Object)) = SnapshotFieldValues(values)

        If _invoiceJournalBatch Is Nothing Then
            ' مسار احتياطي للنداءات الخارجية خارج مسار الفاتورة نفسه.
            Return Me.AddFieldRowAsync("TblQaid", snapshot).GetAwaiter().GetResult()
        End If
        _invoiceJournalBatch.Add(New InvoiceJournalFields With {.Values = snapshot})
        _invoiceJournalRoles.Add(role)
        _invoiceJournalPairKeys.Add(If(role = InvoiceJournalLegRole.CostDebit OrElse role = InvoiceJournalLegRole.CostCredit, 1L, neutralPairKey))
        ' The store ID sits at the same index as its row and can be nonzero only through this
        ' method.
        _invoiceJournalCostStores.Add(costStoreID)
        Return ""

    End Function

    Public Sub CommitInvoiceJournalBatch(ByVal invoice As Long,
                                         ByVal sheet As Long,
                                         ByVal qaid As Long,
                                         ByVal waitState As Decimal,
                                         Optional ByVal refreshBalances As Boolean = False,
                                         Optional ByVal refreshStock As Boolean = False,
                                         Optional ByVal costAsLastPurchase As Boolean = False,
                                         Optional ByVal expectedSnapshot As String = Nothing,
                                         Optional ByVal formType As Integer = 0,
                                         Optional ByVal relatedPosting As Action(Of SqlConnection, SqlTransaction) = Nothing,
                                         Optional ByVal sales As VelratoSalesInvoicePosting = Nothing)

        ' Fails before any work when no batch is open or invoice or sheet is not positive. A qaid
        ' of 0 or less is accepted only when a sales posting object is supplied.
        If _invoiceJournalBatch Is Nothing OrElse invoice <= 0 OrElse sheet <= 0 OrElse (qaid <= 0 AndAlso sales Is Nothing) Then Throw New InvalidOperationException("بيانات دفعة قيد الفاتورة غير مكتملة.")

        Dim invoiceItemIDs As New HashSet(Of Long)
        ' Account numbers are gathered only when there is no relatedPosting; otherwise the set
        ' handed on stays empty.
        If relatedPosting Is Nothing Then

            For Each entry As InvoiceJournalFields In _invoiceJournalBatch
                If entry.Values IsNot Nothing Then
                    For Each pair As KeyValuePair(Of String, Object) In entry.Values
                        Dim itemReference As Decimal

                        ' Only a key named TreeID, in any letter case, counts. Its value is parsed
                        ' as an invariant-culture number and must be above zero, so 15 adds 15,
                        ' while 0, an empty value or DBNull adds nothing.
                        If String.Equals(pair.Key, "TreeID", StringComparison.OrdinalIgnoreCase) AndAlso pair.Value IsNot Nothing AndAlso pair.Value IsNot DBNull.Value AndAlso Decimal.TryParse(Convert.ToString(pair.Value, System.Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, itemReference) AndAlso itemReference > 0 Then invoiceItemIDs.Add(Convert.ToInt64(itemReference))

                    Next

                Else


                    ' Legacy rows are plain strings, so TreeID is found by pattern. In "Debit=10,
                    ' TreeID=42" the group captures 42, and only the first match is used.
                    Dim entryMatch As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(If(entry.Legacy, ""), "(?:^|,)\s*TreeID\s*=\s*([0-9]+)", Text.RegularExpressions.RegexOptions.IgnoreCase) '(?:^|,)\s* بداية السطر او بعد كومة، \s* اي مسافات، TreeID\s*= مطابقة كلمة TreeID مع السماحية بوجود مسافة الي اليسار و اليمين، \s*([0-9]+) استخراج رقم كود الحساب

                    If entryMatch.Success Then ' اي تطابق بدون شروط

                        Dim numericReference As Decimal
                        If Decimal.TryParse(entryMatch.Groups(1).Value, Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, numericReference) AndAlso numericReference > 0 Then invoiceItemIDs.Add(Convert.ToInt64(numericReference))

                    End If

                End If
            Next


        End If

        ' Declared outside the loop so that a snapshot failure seen on one attempt is passed to
        ' every later attempt.
        Dim snapshotUnavailable As Boolean = False

        ' At most four attempts are made. An exception that neither filter accepts, or any
        ' exception on the fourth attempt, reaches the caller.
        Dim attempt As Integer = 1
        Do
            ' Reset on every attempt. Both filters require it to be true, so a failure before
            ' CommitInvoiceJournalBatchOnce reports the flush as started is never retried.
            Dim flushStarted As Boolean = False
            Try

                Me.CommitInvoiceJournalBatchOnce(invoice, sheet, qaid, waitState,
                                                    refreshBalances, refreshStock,
                                                    costAsLastPurchase,
                                                    expectedSnapshot, formType,
                                                    relatedPosting, sales, invoiceItemIDs,
                                                    flushStarted, snapshotUnavailable)

                ' نجحت الترحيل هنا ويمكن ترك الباك داتيد الثاني يعمل. أي إخفاق لاحق لا يمنع الفاتورة.
                Try : SilaBackdatedCostReplay.NotifySaved(SQLconn.ConnectionString, invoice, sheet, Math.Max(0, VelratoWorkspaceAuthorizationService.CurrentUserNumber())) : Catch : End Try
                Exit Do
            Catch journalException As Exception When flushStarted AndAlso attempt < 4 AndAlso SilaPostingLocks.IsSnapshotUnavailable(journalException)
                ' Clears the remembered availability and sets the flag. Exit Try then falls
                ' through to the attempt counter with no delay.
                SilaPostingLocks.ForgetAvailability()
                snapshotUnavailable = True
                Exit Try
            Catch journalException As Exception When flushStarted AndAlso attempt < 4 AndAlso SilaPostingLocks.IsRetryable(journalException)
                ' يحدث هذا لحالة الدادلوك يروح يبدا حتى لو كانت العمليتين تستهدفان حسابين مختليفن
                Threading.Thread.Sleep(40 * attempt + (Environment.TickCount And 31))
            End Try

            ' Reached after either retry branch. For attempts 1, 2 and 3 the deadlock delay is
            ' 40–71, 80–111 and 120–151 ms, because TickCount And 31 adds 0 to 31 ms of jitter.
            attempt += 1
        Loop While attempt <= 4


    End Sub

    ''' <summary>
    ''' Reads on a fresh connection, separate from any open posting transaction. Using closes it
    ''' even when the query throws.
    ''' </summary>
    Private Shared Function ReadInvoiceJournalKeys(ByVal connectionString As String, ByVal invoice As Long, ByVal sheet As Long) As InvoiceJournalKeyPrediction

        ' النسخة الاحتياطية المستقلة تقرأ في قراءة عادية معتمدة تلقائيا، فلا تطلب قيودا غير موجودة.
        Using predictor As New SqlConnection(connectionString)
            predictor.Open()
            Return QueryInvoiceJournalKeys(predictor, invoice, sheet)
        End Using

    End Function

    ''' <summary>
    ''' Runs two queries in one batch. The distinct positive ItemIDs of the invoice's lines fill
    ''' Items, and after NextResult the distinct positive TreeIDs of its journal rows fill Accounts.
    ''' Both filter on invoice and document type.
    ''' </summary>
    Private Shared Function QueryInvoiceJournalKeys(ByVal predictor As SqlConnection, ByVal invoice As Long, ByVal sheet As Long) As InvoiceJournalKeyPrediction

        Dim prediction As New InvoiceJournalKeyPrediction
        ' The SET statement changes the isolation level for the whole session of predictor, not
        ' just this command.
        Using cmd As New SqlCommand("SET TRANSACTION ISOLATION LEVEL READ COMMITTED; " &
                                    "SELECT DISTINCT ItemID FROM dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet AND ItemID>0; " &
                                    "SELECT DISTINCT TreeID FROM dbo.TblQaid WHERE DocumentID=@invoice AND DocumentType=@sheet AND TreeID>0", predictor)
            cmd.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
            cmd.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
            Using rd As SqlDataReader = cmd.ExecuteReader()
                While rd.Read()
                    prediction.Items.Add(Convert.ToInt64(rd(0), System.Globalization.CultureInfo.InvariantCulture))
                End While
                rd.NextResult()
                While rd.Read()
                    prediction.Accounts.Add(Convert.ToInt64(rd(0), System.Globalization.CultureInfo.InvariantCulture))
                End While
            End Using
        End Using
        Return prediction

    End Function

    ''' <summary>
    ''' Calls readKeys up to four times, retrying only SqlException 1205, which SQL Server raises
    ''' for a deadlock victim. Other errors propagate at once, and a 1205 on the fourth call
    ''' propagates too.
    ''' </summary>
    Private Shared Function ReadInvoiceJournalKeysWithRetry(Of TResult)(ByVal readKeys As Func(Of TResult)) As TResult

        ' ليست هناك عتبة ترحيل، فالقراءة المجردة لا تحتجز قفلا دائما وتعيد خطأ الحظر حتى تكتمل.

        Dim attempt As Integer = 1
        Do
            Try
                Return readKeys()
            Catch predictorException As SqlException When predictorException.Number = 1205 AndAlso attempt < 4
                ' Uses the same jittered delay as the commit loop, so the first retry waits 40–71
                ' ms.
                Threading.Thread.Sleep(40 * attempt + (Environment.TickCount And 31))
                attempt += 1
                Continue Do
            End Try
        Loop

    End Function

#End Region

End Class
