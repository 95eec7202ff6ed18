' Saves a receipt, its journal header and its journal lines to SQL Server as one batch, then reads
' back the header ID and the account and currency balances. Commit opens its own connection and
' transaction and commits or rolls back; CommitWithin and ReplaceWithin run inside a transaction
' the caller owns. All three switch the thread culture to the request's culture while they work
' and restore it afterwards. CommitInTransaction does the work in a fixed order: take an
' application lock and reserve a receipt ID, resolve any pending party accounts, choose the
' document number, build and check the journal lines, and send one batch. Table schemas are cached
' per connection string and table for building rows and typing parameters; WarmSchemas fills the
' cache in the background, TryNewRows builds rows only from that cache, and ForgetSchemas empties
' it.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading

''' <summary>
''' Compact save engine for receipt journal forms.
''' </summary>
Public NotInheritable Class VelratoReceiptFastSave
    ''' <summary>
    ''' Private so the class cannot be instantiated; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Called with the open connection, the transaction, a party ID and a control tree ID, and must
    ''' return a positive tree ID. It must be set before any request with a pending debit or credit
    ''' party is saved, or the save throws before any write.
    ''' </summary>
    Public Shared Property PartyLeafResolver As Func(Of SqlConnection, SqlTransaction, Long, Long, Long)

    ''' <summary>
    ''' Keyed by connection string, a NUL character and the upper-cased table name, e.g. "TblEsal"
    ''' is stored under connection &amp; NUL &amp; "TBLESAL". Values are GetSchemaTable results; a
    ''' copy is stored and a copy is handed out on each hit, so callers can change their table
    ''' without touching the cache.
    ''' </summary>
    Private Shared ReadOnly SchemaCache As New ConcurrentDictionary(Of String, DataTable)(StringComparer.Ordinal)
    ''' <summary>
    ''' Accepts names that start with "TblEsal", continue with letters only, end in "No" and may
    ''' carry an "_" plus digits, e.g. "TblEsalNo" and "TblEsalCashNo_2" match, "TblEsal_No" and
    ''' "TblEsalNo;" do not.
    ''' </summary>
    Private Shared ReadOnly SafeNumberTable As New Regex("^TblEsal[A-Za-z]*No(_[0-9]+)?$", RegexOptions.CultureInvariant)

    ''' <summary>
    ''' True only when the row has a FastSave column whose value converts to exactly 1, so 1 and 1.0
    ''' enable it while 2, 0 or DBNull do not. A non-numeric value such as "yes" makes
    ''' Convert.ToDecimal throw instead of returning False.
    ''' </summary>
    Public Shared Function Enabled(programRow As DataRow) As Boolean
        If programRow Is Nothing OrElse programRow.Table Is Nothing OrElse
           Not programRow.Table.Columns.Contains("FastSave") Then Return False
        Dim value = programRow("FastSave")
        If value Is Nothing OrElse IsDBNull(value) Then Return False
        Return Convert.ToDecimal(value, CultureInfo.InvariantCulture) = 1D
    End Function

    Public Shared Function IsSafeNumberTable(tableName As String) As Boolean
        ' Null, empty or whitespace names return False before the regex runs; other names are
        ' trimmed first, so surrounding spaces do not block a match.
        Return Not String.IsNullOrWhiteSpace(tableName) AndAlso SafeNumberTable.IsMatch(tableName.Trim())
    End Function

    ''' <summary>
    ''' Runs the whole save in its own connection and ReadCommitted transaction and returns the
    ''' result with the elapsed time filled in. Any failure rolls back, restores the request fields
    ''' that party resolution changes, and rethrows the original exception.
    ''' </summary>
    Public Shared Function Commit(request As VelratoReceiptFastSaveRequest) As VelratoReceiptFastSaveResult
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        If String.IsNullOrWhiteSpace(request.ConnectionString) Then Throw New InvalidOperationException("تعذر تحديد اتصال الشركة.")
        ' Each side needs either a positive tree ID or a pending party that will be resolved into
        ' one.
        If request.SheetID <= 0 OrElse
           (request.DebitTreeID <= 0 AndAlso Not request.HasPendingDebit) OrElse
           (request.CreditTreeID <= 0 AndAlso Not request.HasPendingCredit) Then Throw New InvalidOperationException("بيانات الإيصال غير مكتملة.")
        ' A pending side must not already have a tree ID and must name a positive control tree for
        ' the resolver to work from.
        If (request.HasPendingDebit AndAlso (request.DebitTreeID > 0 OrElse request.PendingDebitControlTreeID <= 0)) OrElse
           (request.HasPendingCredit AndAlso (request.CreditTreeID > 0 OrElse request.PendingCreditControlTreeID <= 0)) Then _
            Throw New InvalidOperationException("بيانات بطاقة الجهة غير مكتملة.")
        ' Checked before any connection is opened, so a missing resolver fails without touching
        ' the database.
        If request.HasPendingDebit OrElse request.HasPendingCredit Then
            If PartyLeafResolver Is Nothing Then _
                Throw New InvalidOperationException("تعذر ربط بطاقة الجهة بحساب تحليلي في هذا المسار.")
        End If
        If Not IsSafeNumberTable(request.NumberTable) Then Throw New InvalidOperationException("جدول أرقام الدفتر غير صالح.")
        If request.EsalRow Is Nothing OrElse request.QaidNoRow Is Nothing Then Throw New InvalidOperationException("لم تُلتقط بيانات الإيصال.")

        ' The culture matters because document numbers, IDs and amounts are turned into text with
        ' the current culture and parsed back with it when journal rows are built.
        Dim priorCulture = Thread.CurrentThread.CurrentCulture
        Dim priorUiCulture = Thread.CurrentThread.CurrentUICulture
        ' Started before the connection opens, so ElapsedMilliseconds includes connecting and the
        ' lock wait.
        Dim clock = Stopwatch.StartNew()
        Try
            If request.Culture IsNot Nothing Then Thread.CurrentThread.CurrentCulture = request.Culture
            If request.UiCulture IsNot Nothing Then Thread.CurrentThread.CurrentUICulture = request.UiCulture

            Using connection As New SqlConnection(request.ConnectionString)
                connection.Open()
                Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                    ' ResolvePendingParties overwrites these fields on the request. Restoring them
                    ' on failure puts the request back into the state the checks above accept,
                    ' since a pending side is rejected once its tree ID is positive, so the same
                    ' request can be saved again.
                    Dim originalDebitTreeId = request.DebitTreeID
                    Dim originalCreditTreeId = request.CreditTreeID
                    Dim originalDebitText = request.DebitTreeText
                    Dim originalCreditText = request.CreditTreeText
                    Dim originalBalanceGridTreeId = request.BalanceGridTreeID
                    Try
                        Dim result = CommitInTransaction(request, connection, transaction)
                        transaction.Commit()
                        ' Set only after the commit succeeds, so the reported time includes the
                        ' commit.
                        result.ElapsedMilliseconds = clock.ElapsedMilliseconds
                        Return result
                    Catch
                        ' A rollback can itself fail when the server has already ended the
                        ' transaction; that error is swallowed so the original exception is the
                        ' one rethrown.
                        Try
                            transaction.Rollback()
                        Catch
                            ' Transaction is already aborted.
                        End Try
                        request.DebitTreeID = originalDebitTreeId
                        request.CreditTreeID = originalCreditTreeId
                        request.DebitTreeText = originalDebitText
                        request.CreditTreeText = originalCreditText
                        request.BalanceGridTreeID = originalBalanceGridTreeId
                        Throw
                    End Try
                End Using
            End Using
        Finally
            ' Runs after the connection is disposed, on success and on failure alike.
            Thread.CurrentThread.CurrentCulture = priorCulture
            Thread.CurrentThread.CurrentUICulture = priorUiCulture
        End Try
    End Function

    ''' <summary>
    ''' Same save as Commit but inside a connection and transaction the caller owns: it never
    ''' commits or rolls back, restores no request fields and leaves ElapsedMilliseconds unset. Both
    ''' tree IDs must already be positive.
    ''' </summary>
    Friend Shared Function CommitWithin(request As VelratoReceiptFastSaveRequest,
                                        connection As SqlConnection,
                                        transaction As SqlTransaction) As VelratoReceiptFastSaveResult
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        If connection Is Nothing OrElse transaction Is Nothing Then Throw New InvalidOperationException("WEB_TRANSACTION_REQUIRED")
        If request.SheetID <= 0 OrElse request.DebitTreeID <= 0 OrElse request.CreditTreeID <= 0 Then _
            Throw New InvalidOperationException("بيانات الإيصال غير مكتملة.")
        If Not IsSafeNumberTable(request.NumberTable) Then Throw New InvalidOperationException("جدول أرقام الدفتر غير صالح.")
        If request.EsalRow Is Nothing OrElse request.QaidNoRow Is Nothing Then _
            Throw New InvalidOperationException("لم تُلتقط بيانات الإيصال.")
        Dim priorCulture = Thread.CurrentThread.CurrentCulture
        Dim priorUi = Thread.CurrentThread.CurrentUICulture
        Try
            If request.Culture IsNot Nothing Then Thread.CurrentThread.CurrentCulture = request.Culture
            If request.UiCulture IsNot Nothing Then Thread.CurrentThread.CurrentUICulture = request.UiCulture
            Return CommitInTransaction(request, connection, transaction)
        Finally
            Thread.CurrentThread.CurrentCulture = priorCulture
            Thread.CurrentThread.CurrentUICulture = priorUi
        End Try
    End Function
    ''' <summary>
    ''' Builds empty receipt and header rows from the schemas for the caller to fill. The TblQaid
    ''' schema is read only to load it into the cache for later saves.
    ''' </summary>
    Friend Shared Sub NewRowsWithin(connectionString As String,
                                    connection As SqlConnection, transaction As SqlTransaction,
                                    ByRef esalRow As DataRow, ByRef qaidNoRow As DataRow)
        esalRow = SilaDataAccess.NewLegacyInsertTable(Schema(connectionString, "TblEsal", connection, transaction)).NewRow()
        qaidNoRow = SilaDataAccess.NewLegacyInsertTable(Schema(connectionString, "TblQaidNo", connection, transaction)).NewRow()
        Schema(connectionString, "TblQaid", connection, transaction)
    End Sub

    ''' <summary>
    ''' Does every write of a new receipt and fills the result with the receipt ID, document number,
    ''' header ID, resolved tree IDs and balances. Both callers wrap it in a transaction; nothing
    ''' here commits.
    ''' </summary>
    Private Shared Function CommitInTransaction(request As VelratoReceiptFastSaveRequest,
                                                connection As SqlConnection,
                                                transaction As SqlTransaction) As VelratoReceiptFastSaveResult
        Dim result As New VelratoReceiptFastSaveResult()
        Dim esalSchema = Schema(request.ConnectionString, "TblEsal", connection, transaction)
        Dim qaidNoSchema = Schema(request.ConnectionString, "TblQaidNo", connection, transaction)
        Dim qaidSchema As DataTable = Schema(request.ConnectionString, "TblQaid", connection, transaction)
        ' Stays empty when the sheet has no earlier receipt, which is what GetNextSerial then
        ' receives.
        Dim pendingNumber As String = ""

        ' The exclusive lock is owned by the transaction, so it holds until commit or rollback and
        ' other saves that take the same resource name wait up to 20000 ms. A negative return
        ' means no lock and raises error 51000 with the shown message. The batch then inserts a
        ' row into the numbering table to get a new EsalID through OUTPUT, and reads the newest
        ' DocumentNo stored for this sheet.
        Using numberCommand = New SqlCommand("DECLARE @lock int; " &
                "EXEC @lock=sys.sp_getapplock @Resource=N'Velrato.Invoice.InventoryPosting',@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=20000; " &
                "IF @lock<0 THROW 51000,N'تعذر بدء حفظ الإيصال؛ توجد عملية أخرى قيد الحفظ. أعد المحاولة بعد اكتمالها.',1; " &
                "DECLARE @ids TABLE(ID bigint); " &
                "INSERT INTO " & SilaDataAccess.QuoteTableName(request.NumberTable) &
                " (SaveUser) OUTPUT INSERTED.EsalID INTO @ids(ID) VALUES (@user); " &
                "SELECT ID FROM @ids; " &
                "SELECT TOP(1) DocumentNo FROM TblEsal a WHERE EsalID<>0  AND DocumentType=@sheet ORDER BY EsalID DESC;", connection, transaction)
            ' 30 seconds outlasts the 20-second lock timeout, so a busy lock surfaces as the THROW
            ' message rather than as a command timeout.
            numberCommand.CommandTimeout = 30
            numberCommand.Parameters.Add("@user", SqlDbType.BigInt).Value = request.UserNo
            numberCommand.Parameters.Add("@sheet", SqlDbType.BigInt).Value = request.SheetID
            Using reader = numberCommand.ExecuteReader()
                ' The first result set must hold the new ID; an empty or NULL result aborts the
                ' save before anything else is written.
                If Not reader.Read() OrElse reader.IsDBNull(0) Then _
                    Throw New InvalidOperationException("تعذر حجز رقم الإيصال.")
                result.EsalID = Convert.ToInt64(reader(0), CultureInfo.InvariantCulture)
                ' The second result set is optional; with no earlier receipt for the sheet,
                ' pendingNumber stays empty.
                If reader.NextResult() AndAlso reader.Read() AndAlso Not reader.IsDBNull(0) Then _
                    pendingNumber = Convert.ToString(reader(0), CultureInfo.CurrentCulture)
            End Using
        End Using

        If result.EsalID <= 0 Then Throw New InvalidOperationException("تعذر حجز رقم الإيصال.")

        ' Runs after the ID is reserved and inside the same transaction, so whatever the resolver
        ' writes rolls back with the rest of the save.
        ResolvePendingParties(request, result, connection, transaction)

        ' Concatenating with "" turns a Nothing TypedDocumentNo into "". Order of choice: the
        ' typed number, then the numbering service seeded with the serial after the last stored
        ' number, then the receipt ID itself. Example: nothing typed and an empty result from the
        ' service with EsalID 1045 gives "1045".
        Dim documentNo = (request.TypedDocumentNo & "").Trim()
        If documentNo = "" Then documentNo = VelratoDocumentNumbering.NextOrClassic(
            connection, transaction, request.SheetID, TelvaBexModule.GetNextSerial(pendingNumber))
        If documentNo.Trim() = "" Then documentNo = result.EsalID.ToString(CultureInfo.CurrentCulture).Trim()
        result.DocumentNo = documentNo

        ' The ID text goes into the rows, the header note and the journal lines, so all of them
        ' show the same text.
        Dim esalText = result.EsalID.ToString(CultureInfo.CurrentCulture)
        Dim esalRow = request.EsalRow
        ' SetIfColumn skips columns the row lacks, so rows built from a schema without these
        ' columns are still accepted.
        SetIfColumn(esalRow, "EsalID", esalText)
        SetIfColumn(esalRow, "DocumentNo", documentNo)

        Dim qaidNoRow = request.QaidNoRow
        SetIfColumn(qaidNoRow, "DocumentID", esalText)
        ' The note is the prefix followed by the receipt ID, e.g. prefix P and ID 1045 give
        ' "P1045".
        SetIfColumn(qaidNoRow, "QaidNote", request.QaidNotePrefix & esalText)
        SetIfColumn(qaidNoRow, "DocumentNo", documentNo)
        SetIfColumn(qaidNoRow, "EsalID", esalText)

        ' A caller-supplied JournalLines delegate replaces the built-in builder and gets the
        ' receipt ID text and the final document number. Each entry is a "Field=value, ..." string
        ' that ApplyLegacyFieldValues parses.
        Dim journalLines = If(request.JournalLines IsNot Nothing, request.JournalLines.Invoke(esalText, documentNo), BuildJournalLines(request, esalText))
        If journalLines Is Nothing OrElse journalLines.Count = 0 Then Throw New InvalidOperationException("لا توجد سطور قيد للإيصال.")

        Dim qaidTable = SilaDataAccess.NewLegacyInsertTable(qaidSchema)
        ' Field values were turned into text with the current culture, so the table parses them
        ' with the same culture.
        qaidTable.Locale = CultureInfo.CurrentCulture
        Dim rows As New List(Of DataRow)()
        For Each entry In journalLines
            Dim row = qaidTable.NewRow()
            SilaDataAccess.ApplyLegacyFieldValues(row, entry)
            ' Every line must name a positive TreeID. The check runs before any SQL is sent, so
            ' one bad line stops the whole save.
            If row.IsNull("TreeID") OrElse Convert.ToDecimal(row("TreeID"), CultureInfo.InvariantCulture) <= 0D Then _
                Throw New InvalidOperationException("يوجد خطأ في ملف الحسابات, يجب الإتصال بمسـؤول النظـام")
            rows.Add(row)
        Next

        ' Distinct IDs sorted ascending, so every save refreshes its accounts in the same order;
        ' e.g. lines on 30, 10, 30 give 10, 30.
        Dim accountIds As New List(Of Long)()
        For Each row In rows
            Dim id = Convert.ToInt64(row("TreeID"), CultureInfo.InvariantCulture)
            If Not accountIds.Contains(id) Then accountIds.Add(id)
        Next
        accountIds.Sort()
        Dim currencyIds As New List(Of Long)()
        ' Without a currency list only the base currency is used; zero, negative and repeated IDs
        ' are dropped, e.g. {0, 3, 3, 1} becomes {3, 1}.
        For Each id In If(request.CurrencyIds, New List(Of Long) From {request.BaseCurrencyID})
            If id > 0 AndAlso Not currencyIds.Contains(id) Then currencyIds.Add(id)
        Next

        ' Every following write goes in this one command, so the server runs them as one batch
        ' within the transaction.
        Using sql As New SqlCommand()
            sql.Connection = connection
            sql.Transaction = transaction
            sql.CommandTimeout = 60
            Dim batch As New StringBuilder()
            sql.Parameters.Add("@esal", SqlDbType.BigInt).Value = result.EsalID
            sql.Parameters.Add("@sheet", SqlDbType.BigInt).Value = request.SheetID
            ' The table variable captures the new header ID from OUTPUT so the later statements
            ' can use it as @qaid.
            batch.Append("DECLARE @qaidIds TABLE(ID bigint); DECLARE @qaid bigint; ")
            batch.Append(SilaDataAccess.AppendLegacyInsert(
                sql, SilaDataAccess.QuoteTableName("TblEsal"), esalSchema, esalRow, "@e", Nothing)).Append("; ")
            ' Clears lines and headers already stored for this receipt ID and sheet, and any with
            ' DocumentID 0, before the new header is written.
            batch.Append("DELETE FROM TblQaid WHERE (DocumentID=@esal  AND DocumentType=@sheet) OR DocumentID=0; ")
            batch.Append("DELETE FROM TblQaidNo WHERE (DocumentID=@esal  AND DocumentType=@sheet) OR DocumentID=0; ")
            Dim qaidNoInsertSql = SilaDataAccess.AppendLegacyInsert(
                sql, SilaDataAccess.QuoteTableName("TblQaidNo"), qaidNoSchema, qaidNoRow, "@n", Nothing)
            ' Splices an OUTPUT clause into the generated insert by replacing its ") VALUES ("
            ' text. If that text were absent, no ID would be captured and the THROW on the next
            ' line would stop the batch.
            batch.Append(qaidNoInsertSql.Replace(") VALUES (", ") OUTPUT INSERTED.QaidID INTO @qaidIds(ID) VALUES (")).Append("; ")
            batch.Append("SELECT @qaid=ID FROM @qaidIds; IF ISNULL(@qaid,0)<=0 THROW 51000,N'تعذر إنشاء رأس القيد.',1; ")
            ' Links the receipt to its header once the header ID is known.
            batch.Append("UPDATE TblEsal SET QaidID=@qaid WHERE EsalID=@esal  AND DocumentType=@sheet; ")
            batch.Append("DELETE FROM TblQaid WHERE QaidID=@qaid; ")
            ' Makes every line's QaidID the @qaid variable instead of the "0" written into the
            ' line text.
            Dim qaidIdAssignment As New Dictionary(Of String, String)(StringComparer.Ordinal) From {
                {"QaidID", "@qaid"}}

            ' Each line gets its own parameter prefix (@q0_, @q1_, ...) so parameter names never
            ' collide within the single command.
            For index = 0 To rows.Count - 1
                batch.Append(SilaDataAccess.AppendLegacyInsert(
                    sql, SilaDataAccess.QuoteTableName("TblQaid"), qaidSchema, rows(index),
                    "@q" & index.ToString(CultureInfo.InvariantCulture) & "_", qaidIdAssignment)).Append("; ")
            Next

            ' Appended after the line inserts because the branch update targets the lines that now
            ' carry @qaid.
            AppendDimensionSync(batch, request)
            sql.Parameters.Add("@baseCurrency", SqlDbType.BigInt).Value = request.BaseCurrencyID
            ' The base currency is reset only when it is one of the currencies in this save.
            If currencyIds.Contains(request.BaseCurrencyID) Then _
                batch.Append("UPDATE TblCurrency SET CurrCost=1, CurrMelsavel=0 WHERE CurrID=@baseCurrency; ")
            ' One refresh per distinct account, each with its own parameter @acct0, @acct1 and so
            ' on.
            For index = 0 To accountIds.Count - 1
                Dim parameter = "@acct" & index.ToString(CultureInfo.InvariantCulture)
                sql.Parameters.Add(parameter, SqlDbType.BigInt).Value = accountIds(index)
                batch.Append(SilaInventoryAtomicOperations.RefreshAccountSql(parameter, False, False)).Append(" ")
            Next
            sql.Parameters.Add("@debit", SqlDbType.BigInt).Value = request.DebitTreeID
            sql.Parameters.Add("@credit", SqlDbType.BigInt).Value = request.CreditTreeID
            ' BalanceGridTreeID may have been filled by ResolvePendingParties from a resolved
            ' tree.
            sql.Parameters.Add("@gridTree", SqlDbType.BigInt).Value = request.BalanceGridTreeID
            ' The reader below expects exactly this order of result sets: header ID, the two
            ' account balances, then the per-currency grid.
            batch.Append("SELECT @qaid; ")
            batch.Append("SELECT (SELECT TreeMelsavel FROM TblTree WHERE TreeID=@debit), (SELECT TreeMelsavel FROM TblTree WHERE TreeID=@credit); ")
            ' Sums Currma minus Currda per currency for the grid account, leaving out rows with
            ' DocumentWait or Del equal to 1. Format returns text, so the grid column is a string
            ' such as "1,250.000".
            batch.Append("SELECT (SELECT CurrName FROM TblCurrency WHERE CurrID=a.CurrID) AS CurrName, " &
                         "Format(SUM(Currma-Currda), 'n3') AS CurrMelsavel " &
                         "FROM TblQaid a WHERE TreeID=@gridTree AND a.DocumentWait<>1 AND a.Del<>1  " &
                         "GROUP BY CurrID ;")

            sql.CommandText = batch.ToString()
            Using reader = sql.ExecuteReader()
                If Not reader.Read() OrElse reader.IsDBNull(0) Then _
                    Throw New InvalidOperationException("تعذر إنشاء رأس القيد.")
                result.QaidID = Convert.ToInt64(reader(0), CultureInfo.InvariantCulture)
                If Not reader.NextResult() OrElse Not reader.Read() Then _
                    Throw New InvalidOperationException("تعذر قراءة أرصدة الحسابات بعد الحفظ.")
                ' A tree ID with no TblTree row gives NULL, which is reported as a zero balance.
                result.DebitBalance = If(reader.IsDBNull(0), 0D, Convert.ToDecimal(reader(0), CultureInfo.InvariantCulture))
                result.CreditBalance = If(reader.IsDBNull(1), 0D, Convert.ToDecimal(reader(1), CultureInfo.InvariantCulture))
                If Not reader.NextResult() Then _
                    Throw New InvalidOperationException("تعذر قراءة أرصدة العملات بعد الحفظ.")
                Dim balances As New DataTable()
                ' Load consumes the last result set, so the reader is spent after this.
                balances.Load(reader)
                result.CurrencyBalances = balances
            End Using
        End Using

        ' Runs after the batch, still inside the transaction, for each non-base currency. CInt
        ' throws OverflowException for IDs beyond the Int32 range.
        For Each currencyId In currencyIds
            If currencyId <> request.BaseCurrencyID Then _
                SilaReceiptEntryService.RecalculateCurrencyCost(
                    connection, transaction, CInt(currencyId), CInt(request.BaseCurrencyID))
        Next

        Return result
    End Function

    ''' <summary>
    ''' Turns each pending party into a tree ID through PartyLeafResolver and writes it to the
    ''' request, the receipt row and the result. With no pending party it changes nothing.
    ''' </summary>
    Private Shared Sub ResolvePendingParties(request As VelratoReceiptFastSaveRequest, result As VelratoReceiptFastSaveResult,
                                             connection As SqlConnection, transaction As SqlTransaction)
        If request.HasPendingDebit OrElse request.HasPendingCredit Then
            Dim resolver = PartyLeafResolver
            ' Checked again because the shared property can change after Commit's check, and
            ' CommitWithin does not check it at all.
            If resolver Is Nothing Then Throw New InvalidOperationException("تعذر ربط بطاقة الجهة بحساب تحليلي في هذا المسار.")

            If request.HasPendingDebit Then
                Dim treeId = resolver(connection, transaction, request.PendingDebitPartyID, request.PendingDebitControlTreeID)
                If treeId <= 0 Then Throw New InvalidOperationException("لم يُحدَّد الحساب التحليلي لبطاقة الجهة.")
                request.DebitTreeID = treeId
                request.DebitTreeText = treeId.ToString(CultureInfo.InvariantCulture)
                ' The receipt row is already built, so the resolved tree must also be written into
                ' its column.
                SetIfColumn(request.EsalRow, "TreeID_ma", request.DebitTreeText)
                result.DebitTreeID = treeId
            End If
            If request.HasPendingCredit Then
                Dim treeId = resolver(connection, transaction, request.PendingCreditPartyID, request.PendingCreditControlTreeID)
                If treeId <= 0 Then Throw New InvalidOperationException("لم يُحدَّد الحساب التحليلي لبطاقة الجهة.")
                request.CreditTreeID = treeId
                request.CreditTreeText = treeId.ToString(CultureInfo.InvariantCulture)
                SetIfColumn(request.EsalRow, "TreeID_da", request.CreditTreeText)
                result.CreditTreeID = treeId
            End If

            ' Fills only an unset grid tree: form type 9 shows the debit account, every other type
            ' the credit account. Example: type 8 with credit resolved to 552 shows 552.
            If request.BalanceGridTreeID <= 0 Then _
                request.BalanceGridTreeID = If(request.FormType = 9, request.DebitTreeID, request.CreditTreeID)

            ' Forms 8, 9 and 12 reject a receipt whose two sides share both account and cost
            ' center. This runs only when a party was pending.
            If request.FormType = 8 OrElse request.FormType = 9 OrElse request.FormType = 12 Then
                If request.DebitTreeID = request.CreditTreeID AndAlso request.DebitCostCenterID = request.CreditCostCenterID Then _
                    Throw New InvalidOperationException("لا يمكن إختـيار نفس الحساب في الإيصـال")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the journal line strings for form types 8, 9 and 12 and throws for any other type.
    ''' Amounts and IDs are joined with &amp;, which formats them with the current culture, matching
    ''' the culture the rows are later parsed with. A zero discount gives two lines; any other
    ''' discount, negative included, gives four.
    ''' </summary>
    Friend Shared Function BuildJournalLines(request As VelratoReceiptFastSaveRequest, esalText As String) As List(Of String)
        Dim lines As New List(Of String)()
        ' Placeholder QaidID; the insert replaces it with the @qaid variable.
        Dim qaidNo As String = "0"
        Dim amount = request.CurrencyAmount
        Dim discount = request.CurrencyDiscount
        Dim enterNo = ", EnterNo=" & request.EnterNo
        ' Discount lines carry this note instead of request.Note, e.g. prefix D and receipt 1045
        ' give "D1045".
        Dim discountNote = request.DiscountNotePrefix & esalText
        ' ProjectTag is inserted as-is between TreeCostID and GarmetraAmalID, so it must carry its
        ' own leading ", " separator.
        Dim projectTag = If(request.ProjectTag, "")

        ' Types 8 and 12: debit amount line, a debit discount line on AllowedDiscountDebitTree,
        ' the credit amount line, then a credit discount line on the credit tree.
        If request.FormType = 8 OrElse request.FormType = 12 Then
            ' The debit line puts the amount in Currma and the local amount in ma, with Currda and
            ' da zero.
            lines.Add("QaidID=" & qaidNo & ", DocumentType=" & request.SheetID & ", DocumentID=" & esalText &
                      ", TreeID=" & request.DebitTreeText & ", TreeCostID=" & request.DebitCostCenterID & projectTag &
                      ", GarmetraAmalID=" & request.GarmetraAmalID & enterNo & ", Currma=" & amount & ", Currda=0, ma=" & request.LocalAmount &
                      ", da=0, DocumentWait=0, Note=" & request.Note & ", CurrID=" & request.CurrencyID & ", CurrSarf=" & request.CurrencyRate & ", Del=" & request.DelValue & " ")
            If discount <> 0D Then
                lines.Add("QaidID=" & qaidNo & ", DocumentType=" & request.SheetID & ", DocumentID=" & esalText &
                          ", TreeID=" & Convert.ToString(request.AllowedDiscountDebitTree) & ", TreeCostID=" & request.DebitCostCenterID & projectTag &
                          ", GarmetraAmalID=" & request.GarmetraAmalID & enterNo & ", Currma=" & discount & ", Currda=0, ma=" & request.LocalDiscount &
                          ", da=0, DocumentWait=0, Note=" & discountNote & ", CurrID=" & request.CurrencyID & ", CurrSarf=" & request.CurrencyRate & ", Del=" & request.DelValue & " ")
            End If
            ' Mirror of the debit line: the amount goes in Currda and da on the credit tree.
            lines.Add("QaidID=" & qaidNo & ", DocumentType=" & request.SheetID & ", DocumentID=" & esalText &
                      ", TreeID=" & request.CreditTreeText & ", TreeCostID=" & request.CreditCostCenterID & projectTag &
                      ", GarmetraAmalID=" & request.GarmetraAmalID & enterNo & ", Currma=0, Currda=" & amount & ", ma=0, da=" & request.LocalAmount &
                      ", DocumentWait=0, Note=" & request.Note & ", CurrID=" & request.CurrencyID & ", CurrSarf=" & request.CurrencyRate & ", Del=" & request.DelValue & " ")
            If discount <> 0D Then
                lines.Add("QaidID=" & qaidNo & ", DocumentType=" & request.SheetID & ", DocumentID=" & esalText &
                          ", TreeID=" & request.CreditTreeText & ", TreeCostID=" & request.CreditCostCenterID & projectTag &
                          ", GarmetraAmalID=" & request.GarmetraAmalID & enterNo & ", Currma=0, Currda=" & discount & ", ma=0, da=" & request.LocalDiscount &
                          ", DocumentWait=0, Note=" & discountNote & ", CurrID=" & request.CurrencyID & ", CurrSarf=" & request.CurrencyRate & ", Del=" & request.DelValue & " ")
            End If
        ElseIf request.FormType = 9 Then
            lines.Add("QaidID=" & qaidNo & ", DocumentType=" & request.SheetID & ", DocumentID=" & esalText &
                      ", TreeID=" & request.DebitTreeText & ", TreeCostID=" & request.DebitCostCenterID & projectTag &
                      ", GarmetraAmalID=" & request.GarmetraAmalID & enterNo & ", Currma=" & amount & ", Currda=0, ma=" & request.LocalAmount &
                      ", da=0, DocumentWait=0, Note=" & request.Note & ", CurrID=" & request.CurrencyID & ", CurrSarf=" & request.CurrencyRate & ", Del=" & request.DelValue & " ")
            If discount <> 0D Then
                lines.Add("QaidID=" & qaidNo & ", DocumentType=" & request.SheetID & ", DocumentID=" & esalText &
                          ", TreeID=" & request.DebitTreeText & ", TreeCostID=" & request.DebitCostCenterID & projectTag &
                          ", GarmetraAmalID=" & request.GarmetraAmalID & enterNo & ", Currma=" & discount & ", Currda=0, ma=" & request.LocalDiscount &
                          ", da=0, DocumentWait=0, Note=" & discountNote & ", CurrID=" & request.CurrencyID & ", CurrSarf=" & request.CurrencyRate & ", Del=" & request.DelValue & " ")
            End If
            lines.Add("QaidID=" & qaidNo & ", DocumentType=" & request.SheetID & ", DocumentID=" & esalText &
                      ", TreeID=" & request.CreditTreeText & ", TreeCostID=" & request.CreditCostCenterID & projectTag &
                      ", GarmetraAmalID=" & request.GarmetraAmalID & enterNo & ", Currma=0, Currda=" & amount & ", ma=0, da=" & request.LocalAmount &
                      ", DocumentWait=0, Note=" & request.Note & ", CurrID=" & request.CurrencyID & ", CurrSarf=" & request.CurrencyRate & ", Del=" & request.DelValue & " ")
            If discount <> 0D Then
                lines.Add("QaidID=" & qaidNo & ", DocumentType=" & request.SheetID & ", DocumentID=" & esalText &
                          ", TreeID=" & Convert.ToString(request.EarnedDiscountCreditTree) & ", TreeCostID=" & request.CreditCostCenterID & projectTag &
                          ", GarmetraAmalID=" & request.GarmetraAmalID & enterNo & ", Currma=0, Currda=" & discount & ", ma=0, da=" & request.LocalDiscount &
                          ", DocumentWait=0, Note=" & discountNote & ", CurrID=" & request.CurrencyID & ", CurrSarf=" & request.CurrencyRate & ", Del=" & request.DelValue & " ")
            End If
        Else
            Throw New InvalidOperationException("نوع الإيصال غير مدعوم في الحفظ السريع.")
        End If

        Return lines
    End Function

    ''' <summary>
    ''' Appends updates that set branch and project on the header, and branch on its lines. Each
    ''' update runs only where the stored value differs, with NULL treated as 0.
    ''' </summary>
    Private Shared Sub AppendDimensionSync(sql As StringBuilder, request As VelratoReceiptFastSaveRequest)
        Dim projectId = SilaDimensionTags.ToId(request.ProjectID)
        ' A project item is written only under a positive project; otherwise it is 0.
        Dim projectItemId As Long = If(projectId > 0, SilaDimensionTags.ToId(request.ProjectItemID), 0L)
        ' Runs when a project is given or projects are enabled, so with projects enabled a 0
        ' project is still written to the header.
        If projectId <> 0 OrElse request.ProjectsEnabled Then
            Dim projectText = projectId.ToString(CultureInfo.InvariantCulture)
            sql.Append(
                "UPDATE TblQaidNo SET ProjectID=" &
                SilaDimensionTags.SqlValue(projectId) &
                " WHERE QaidID=@qaid AND ISNULL(ProjectID,0)<>" &
                projectText & "; ")
            ' Run through sp_executesql behind a COL_LENGTH test because naming a missing
            ' ProjectItemID column directly would stop the whole batch from compiling on databases
            ' without it. @qaid is passed in as the inner @q.
            sql.Append(
                "IF COL_LENGTH(N'dbo.TblQaidNo',N'ProjectItemID') IS NOT NULL EXEC sp_executesql " &
                "N'UPDATE TblQaidNo SET ProjectItemID=" & SilaDimensionTags.SqlValue(projectItemId) &
                " WHERE QaidID=@q AND ISNULL(ProjectItemID,0)<>" &
                projectItemId.ToString(CultureInfo.InvariantCulture) &
                "',N'@q bigint',@qaid; ")
        End If
        Dim branchId = SilaDimensionTags.ToId(request.BranchID)
        ' Runs when a branch is given or a branch session is active, so an active session with
        ' branch 0 still writes 0.
        If branchId <> 0 OrElse request.BranchSessionActive Then
            Dim branchText = branchId.ToString(CultureInfo.InvariantCulture)
            sql.Append(
                "UPDATE TblQaidNo SET BranchID=" &
                SilaDimensionTags.SqlValue(branchId) &
                " WHERE QaidID=@qaid AND ISNULL(BranchID,0)<>" &
                branchText & "; ")
            ' Limited to this receipt's lines under the new header, so lines of other documents
            ' keep their branch.
            sql.Append(
                "UPDATE TblQaid SET BranchID=" &
                SilaDimensionTags.SqlValue(branchId) &
                " WHERE DocumentType=@sheet AND DocumentID=@esal AND QaidID=@qaid" &
                " AND ISNULL(BranchID,0)<>" & branchText & "; ")
        End If
    End Sub

    ''' <summary>
    ''' Rewrites an existing receipt in place, keeping its receipt ID, header ID and document
    ''' number. Only the listed columns are updated, the lines are replaced, and balances are
    ''' refreshed for both old and new accounts, so an account dropped from the entry is refreshed
    ''' too. Example: old lines on 10 and 20 and new lines on 20 and 30 refresh 10, 20 and 30. The
    ''' caller must supply JournalLines; there is no built-in builder here.
    ''' </summary>
    Friend Shared Sub ReplaceWithin(request As VelratoReceiptFastSaveRequest,
                                    connection As SqlConnection, transaction As SqlTransaction,
                                    esalId As Long, qaidId As Long, documentNo As String,
                                    receiptColumns As IEnumerable(Of String),
                                    qaidNoColumns As IEnumerable(Of String))
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        If connection Is Nothing OrElse transaction Is Nothing Then Throw New InvalidOperationException("WEB_TRANSACTION_REQUIRED")
        If request.SheetID <= 0 OrElse esalId <= 0 OrElse qaidId <= 0 OrElse
           request.EsalRow Is Nothing OrElse request.QaidNoRow Is Nothing OrElse
           request.JournalLines Is Nothing Then Throw New InvalidOperationException("WEB_POSTING_CONTEXT")

        Dim priorCulture = Thread.CurrentThread.CurrentCulture
        Dim priorUi = Thread.CurrentThread.CurrentUICulture
        Try
            If request.Culture IsNot Nothing Then Thread.CurrentThread.CurrentCulture = request.Culture
            If request.UiCulture IsNot Nothing Then Thread.CurrentThread.CurrentUICulture = request.UiCulture

            Dim esalSchema = Schema(request.ConnectionString, "TblEsal", connection, transaction)
            Dim qaidNoSchema = Schema(request.ConnectionString, "TblQaidNo", connection, transaction)
            Dim qaidSchema As DataTable = Schema(request.ConnectionString, "TblQaid", connection, transaction)
            ' The ID text is produced after the culture switch, so it matches the culture the
            ' lines are parsed with.
            Dim journalLines = request.JournalLines.Invoke(esalId.ToString(CultureInfo.CurrentCulture), documentNo)
            If journalLines Is Nothing OrElse journalLines.Count = 0 Then Throw New InvalidOperationException("WEB_POSTING_CONTEXT")

            Dim qaidTable = SilaDataAccess.NewLegacyInsertTable(qaidSchema)
            qaidTable.Locale = CultureInfo.CurrentCulture
            Dim rows As New List(Of DataRow)()
            For Each entry In journalLines
                Dim row = qaidTable.NewRow()
                SilaDataAccess.ApplyLegacyFieldValues(row, entry)
                ' Checked before any write, so one bad line leaves the stored receipt untouched.
                If row.IsNull("TreeID") OrElse Convert.ToDecimal(row("TreeID"), CultureInfo.InvariantCulture) <= 0D Then _
                    Throw New InvalidOperationException("WEB_ACCOUNT_UNAVAILABLE")
                rows.Add(row)
            Next

            Dim accountIds As New List(Of Long)()
            ' Old accounts are read before the batch deletes the old lines, otherwise they could
            ' no longer be found.
            Using balanceCommand As New SqlCommand("SELECT DISTINCT TreeID FROM TblQaid WHERE QaidID=@q AND ISNULL(TreeID,0)>0", connection, transaction)
                balanceCommand.Parameters.Add("@q", SqlDbType.BigInt).Value = qaidId
                Using reader = balanceCommand.ExecuteReader()
                    While reader.Read()
                        accountIds.Add(Convert.ToInt64(reader(0), CultureInfo.InvariantCulture))
                    End While
                End Using
            End Using
            For Each row In rows
                Dim accountId = Convert.ToInt64(row("TreeID"), CultureInfo.InvariantCulture)
                If Not accountIds.Contains(accountId) Then accountIds.Add(accountId)
            Next
            accountIds.Sort()

            Using sql As New SqlCommand()
                sql.Connection = connection
                sql.Transaction = transaction
                sql.CommandTimeout = 60
                Dim batch As New StringBuilder()
                sql.Parameters.Add("@esal", SqlDbType.BigInt).Value = esalId
                sql.Parameters.Add("@sheet", SqlDbType.BigInt).Value = request.SheetID
                sql.Parameters.Add("@qaid", SqlDbType.BigInt).Value = qaidId
                ' Parameters are named @e0, @e1 and so on, and @n0, @n1 for the header, so the two
                ' lists do not collide.
                Dim esalSet = SetList(sql, "@e", esalSchema, request.EsalRow, receiptColumns)
                ' With no listed columns, only the audit fields below are written.
                batch.Append("UPDATE TblEsal SET ").Append(If(esalSet = "", "", esalSet & ", "))
                ' The user number is put into the SQL as invariant digits. The delete stamps are
                ' cleared so the edited receipt carries none.
                batch.Append("EditUser=" & request.UserNo.ToString(CultureInfo.InvariantCulture) &
                             ", EditDate=CONVERT(date,SYSDATETIME()), EditTime=CONVERT(time(0),SYSDATETIME()), " &
                             "DeleteUser=NULL, DeleteDate=NULL, DeleteTime=NULL WHERE EsalID=@esal AND DocumentType=@sheet; ")
                ' The print lock set at save time must not survive an actual edit.
                batch.Append("IF COL_LENGTH(N'dbo.TblEsal',N'EsalPrinted') IS NOT NULL " &
                             "UPDATE TblEsal SET EsalPrinted=0 WHERE Del<>1 AND EsalID=@esal AND DocumentType=@sheet; ")
                Dim qaidNoSet = SetList(sql, "@n", qaidNoSchema, request.QaidNoRow, qaidNoColumns)
                batch.Append("UPDATE TblQaidNo SET ").Append(If(qaidNoSet = "", "", qaidNoSet & ", "))
                batch.Append("EditUser=" & request.UserNo.ToString(CultureInfo.InvariantCulture) &
                             ", EditDate=CONVERT(date,SYSDATETIME()), EditTime=CONVERT(time(0),SYSDATETIME()) WHERE QaidID=@qaid; ")
                ' Old lines are deleted and the new ones inserted under the same QaidID, so the
                ' header ID never changes.
                batch.Append("DELETE FROM TblQaid WHERE QaidID=@qaid; ")
                Dim qaidIdAssignment As New Dictionary(Of String, String)(StringComparer.Ordinal) From {
                    {"QaidID", "@qaid"}}
                For index = 0 To rows.Count - 1
                    batch.Append(SilaDataAccess.AppendLegacyInsert(
                        sql, SilaDataAccess.QuoteTableName("TblQaid"), qaidSchema, rows(index),
                        "@q" & index.ToString(CultureInfo.InvariantCulture) & "_", qaidIdAssignment)).Append("; ")
                Next
                AppendDimensionSync(batch, request)
                sql.Parameters.Add("@baseCurrency", SqlDbType.BigInt).Value = request.BaseCurrencyID
                ' Unlike a new save, the base currency is reset on every edit, whether or not it
                ' appears in the lines.
                batch.Append("UPDATE TblCurrency SET CurrCost=1, CurrMelsavel=0 WHERE CurrID=@baseCurrency; ")
                For index = 0 To accountIds.Count - 1
                    Dim parameter = "@acct" & index.ToString(CultureInfo.InvariantCulture)
                    sql.Parameters.Add(parameter, SqlDbType.BigInt).Value = accountIds(index)
                    batch.Append(SilaInventoryAtomicOperations.RefreshAccountSql(parameter, False, False)).Append(" ")
                Next
                sql.CommandText = batch.ToString()
                ' Nothing is read back, and currency costs are not recalculated here.
                sql.ExecuteNonQuery()
            End Using
        Finally
            Thread.CurrentThread.CurrentCulture = priorCulture
            Thread.CurrentThread.CurrentUICulture = priorUi
        End Try
    End Sub

    Private Shared Function SetList(command As SqlCommand, prefix As String, schemaRows As DataTable,
                                    row As DataRow, columns As IEnumerable(Of String)) As String
        If columns Is Nothing Then Return ""
        Dim fields As New List(Of String)()
        For Each column In columns
            If row.Table.Columns.Contains(column) Then
                ' Single quotes are doubled so a column name with a quote does not break the
                ' DataTable filter.
                Dim schema = schemaRows.Select("ColumnName='" & column.Replace("'", "''") & "'")
                If schema.Length = 0 Then Continue For
                Dim parameter = prefix & fields.Count.ToString(CultureInfo.InvariantCulture)
                ' The parameter type comes from the schema's ProviderType, read as a SqlDbType
                ' value.
                command.Parameters.Add(parameter, CType(Convert.ToInt32(schema(0)("ProviderType"), CultureInfo.InvariantCulture), SqlDbType)).Value = row(column)
                fields.Add(SilaDataAccess.QuoteTableName(column) & "=" & parameter)
            End If
        Next
        Return String.Join(", ", fields)
    End Function

    Private Shared Sub SetIfColumn(row As DataRow, column As String, value As String)
        ' A column the row lacks is skipped without error.
        If row.Table.Columns.Contains(column) Then row.SetField(Of String)(column, value)
    End Sub

    ''' <summary>
    ''' On a cache hit it returns a copy; on a miss it reads the column metadata with a zero-row
    ''' query, caches a copy and returns the table it read. Two threads missing at once both query,
    ''' and the last store wins.
    ''' </summary>
    Private Shared Function Schema(connectionString As String, tableName As String,
                                   connection As SqlConnection, transaction As SqlTransaction) As DataTable
        Dim key = connectionString & vbNullChar & tableName.ToUpperInvariant()
        Dim cached As DataTable = Nothing
        If SchemaCache.TryGetValue(key, cached) Then Return cached.Copy()

        Using command As New SqlCommand("SELECT TOP(0) * FROM " & SilaDataAccess.QuoteTableName(tableName), connection, transaction)
            Using reader = command.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
                Dim table = reader.GetSchemaTable()
                ' A table with no columns or no schema makes the save fail before any row is
                ' built.
                If table Is Nothing OrElse table.Rows.Count = 0 Then _
                    Throw New InvalidOperationException("تعذر قراءة بنية الجدول " & tableName & ".")
                SchemaCache(key) = table.Copy()
                Return table
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Loads the three schemas on a background task and returns at once. It does nothing when
    ''' TblQaid is already cached, and any load error is swallowed, so the cache simply stays empty.
    ''' </summary>
    Public Shared Sub WarmSchemas(connectionString As String)
        If String.IsNullOrWhiteSpace(connectionString) OrElse
           SchemaCache.ContainsKey(connectionString & vbNullChar & "TBLQAID") Then Return
        Task.Run(Sub()
                     Try
                         Using connection As New SqlConnection(connectionString)
                             connection.Open()
                             ' TblQaid is loaded last, so in this loop a cached TblQaid entry
                             ' follows successful loads of the other two, which is why it is the
                             ' only key checked above.
                             For Each table In New String() {"TblEsal", "TblQaidNo", "TblQaid"}
                                 Schema(connectionString, table, connection, Nothing)
                             Next
                         End Using
                     Catch
                     End Try
                 End Sub)
    End Sub

    ''' <summary>
    ''' Builds rows only from cached schemas and never opens a connection, returning False when any
    ''' of the three tables is not cached. The form's values fill the rows, except the ID, number
    ''' and note columns that the save sets.
    ''' </summary>
    Public Shared Function TryNewRows(connectionString As String, form As Control, ByRef esalRow As DataRow,
                                      ByRef qaidNoRow As DataRow) As Boolean
        esalRow = Nothing
        qaidNoRow = Nothing
        Dim esalSchema As DataTable = Nothing
        Dim qaidNoSchema As DataTable = Nothing
        If Not SchemaCache.TryGetValue(connectionString & vbNullChar & "TBLESAL", esalSchema) Then Return False
        If Not SchemaCache.TryGetValue(connectionString & vbNullChar & "TBLQAIDNO", qaidNoSchema) Then Return False
        If Not SchemaCache.ContainsKey(connectionString & vbNullChar & "TBLQAID") Then Return False

        ' The cached instances are copied so NewLegacyInsertTable never receives a table stored in
        ' the cache.
        Dim newEsalRow = SilaDataAccess.NewLegacyInsertTable(esalSchema.Copy()).NewRow()
        Dim newQaidNoRow = SilaDataAccess.NewLegacyInsertTable(qaidNoSchema.Copy()).NewRow()
        TelvaBexModule.OBJ.ApplyFormValuesToRow(newEsalRow, form, {"EsalID", "DocumentNo"})
        TelvaBexModule.OBJ.ApplyFormValuesToRow(newQaidNoRow, form, {"DocumentID", "QaidNote", "DocumentNo", "EsalID"})
        ' The ByRef outputs are set only after both rows are filled, so if filling throws they
        ' stay Nothing.
        esalRow = newEsalRow
        qaidNoRow = newQaidNoRow
        Return True
    End Function

    ''' <summary>
    ''' Clears every connection's entries; the next Schema call reads them from the database again.
    ''' </summary>
    Public Shared Sub ForgetSchemas()
        SchemaCache.Clear()
    End Sub
End Class
