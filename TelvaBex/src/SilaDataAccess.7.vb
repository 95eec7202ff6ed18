' Runs invoice and general row saves against SQL Server, each under the class's save cultures
' (CulterInfo/CulterUIInfo) or cultures the caller passes, and puts the thread's previous cultures
' back in a Finally block. Invoice header edits go to SilaInvoiceDocumentPostingService with an
' audit key and audit table name, both blanked when logging is off. Legacy inserts read a table's
' column schema once, cache it per connection string and upper-cased table name, fill a
' default-valued row from it and insert that row. Identity inserts add a row carrying only
' SaveUser and read its new key back in the same batch. The simpler wrappers build a fresh
' EvnolorLibalary per call, copy a connection string into it, delegate, and dispose its connection
' afterwards.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Globalization
Imports PrivaFen.MainLibalary

Partial Public Class SilaDataAccess
    Inherits EvnolorLibalary

    ''' <summary>
    ''' Passes recordAuditLog False, so the posting service gets empty strings in place of the audit
    ''' key and audit table name.
    ''' </summary>
    Public Function SaveInvoiceEditsWithoutAuditLog(sql As String, data As String, TableName As String) As String
        Return Me.StoredSaveInvoiceEdits(sql, data, TableName, False)
    End Function

    ''' <summary>
    ''' Passes recordAuditLog True, so the sql text and TableName are sent a second time as the
    ''' audit key and audit table name.
    ''' </summary>
    Public Function SaveInvoiceEditsWithGeneratedAuditLog(sql As String, data As String, TableName As String) As String
        Return Me.StoredSaveInvoiceEdits(sql, data, TableName, True)
    End Function

    ''' <summary>
    ''' Shared path for every header-save wrapper. For ("UPDATE ...", data, "TblX", True) the
    ''' posting service receives "UPDATE ..." and "TblX" twice, once as the change and once as the
    ''' audit key and table. With False the last two arguments become empty strings. The class's
    ''' save cultures are passed alongside in both cases.
    ''' </summary>
    Private Function StoredSaveInvoiceEdits(sql As String, data As String, TableName As String, recordAuditLog As Boolean) As String
        Dim auditSqlKey As String = If(recordAuditLog, sql, "")
        Dim auditTableName As String = If(recordAuditLog, TableName, "")
        Return SilaInvoiceDocumentPostingService.RouteHeaderChangeToStoredProcedure(sql, data, TableName, CulterInfo, CulterUIInfo, auditSqlKey, auditTableName)
    End Function

    Public Function InsertSalesInvoiceFromImage(sql As DataTable, TableName As String) As String
        Return ""
    End Function

    ''' <summary>
    ''' Same call as SaveInvoiceEditsWithGeneratedAuditLog, with audit logging on.
    ''' </summary>
    Public Function SaveIT(sql As String, data As String, TableName As String) As String
        Return StoredSaveInvoiceEdits(sql, data, TableName, True)
    End Function

    ''' <summary>
    ''' Same call as SaveInvoiceEditsWithoutAuditLog, with audit logging off.
    ''' </summary>
    Public Function SaveIT_withoutLog(sql As String, data As String, TableName As String) As String
        Return StoredSaveInvoiceEdits(sql, data, TableName, False)
    End Function

    ''' <summary>
    ''' Hands ExecuteInsertIT to CaptureCurrentCultureOperation. The string that comes back is empty
    ''' on success or holds an exception message.
    ''' </summary>
    Public Function InsertIT(sql As String, TableName As String) As String
        Return Me.CaptureCurrentCultureOperation(Function() ExecuteInsertIT(sql, TableName))
    End Function

    ''' <summary>
    ''' Inserts one default-filled row into TableName. Errors inside the inner Try come back as the
    ''' exception message instead of being thrown. Because conn.Open sits outside that Try, a
    ''' failure to connect is thrown to the caller, after the outer Finally has restored the
    ''' cultures.
    ''' </summary>
    Private Function ExecuteInsertIT(sql As String, TableName As String) As String
        Dim result As String = ""

        ' The thread's cultures are captured before they are replaced, so the outer Finally can
        ' restore them on every exit path.
        Dim currentCulture = System.Threading.Thread.CurrentThread.CurrentCulture
        Dim currentUiCulture = System.Threading.Thread.CurrentThread.CurrentUICulture

        Try
            System.Threading.Thread.CurrentThread.CurrentCulture = CulterInfo
            System.Threading.Thread.CurrentThread.CurrentUICulture = CulterUIInfo

            ' Opens a new connection from the base class connection string rather than using
            ' SQLconn itself.
            Using conn As New System.Data.SqlClient.SqlConnection(MyBase.SQLconn.ConnectionString)
                conn.Open()
                Dim consoleTable As DataTable = Nothing
                Dim insertTable As DataTable = Nothing
                Dim schemaCacheKey As String = Nothing

                Try
                    ' The normalized name feeds the cache key and the last-segment table check.
                    ' The quoted form is the only one spliced into SQL text.
                    Dim normalizedTableName As String = NormalizeSqlIdentifierPath(TableName)
                    Dim quotedTableName As String = QuoteSqlIdentifierPath(normalizedTableName)

                    ' Builds the key as connection string, null char, upper-cased table. For
                    ' connection "X" and table "dbo.tblA" the key is "X" + NUL + "DBO.TBLA". Case
                    ' variants of a name share one entry, while the same table on another database
                    ' gets its own. The null char keeps the two parts from running together.
                    schemaCacheKey = MyBase.SQLconn.ConnectionString & vbNullChar & normalizedTableName.ToUpperInvariant()
                    consoleTable = GetCachedLegacyInsertSchema(schemaCacheKey)
                    If consoleTable Is Nothing Then
                        ' TOP(0) with SchemaOnly and KeyInfo returns column metadata, including
                        ' key columns, without reading any rows.
                        Using cmdschema As New System.Data.SqlClient.SqlCommand("SELECT TOP(0) * FROM " & quotedTableName, conn)
                            Using schemaReader = cmdschema.ExecuteReader(System.Data.CommandBehavior.SchemaOnly Or System.Data.CommandBehavior.KeyInfo)
                                consoleTable = schemaReader.GetSchemaTable()
                            End Using
                        End Using

                        ' Only a non-empty schema is cached, so an empty result is looked up again
                        ' on the next call.
                        If consoleTable IsNot Nothing AndAlso consoleTable.Rows.Count > 0 Then
                            CacheLegacyInsertSchema(schemaCacheKey, consoleTable)
                        End If
                    End If

                    ' This exception is caught below: the message is returned and the cache entry
                    ' is dropped.
                    If consoleTable Is Nothing OrElse consoleTable.Rows.Count = 0 Then
                        Throw New InvalidOperationException("تعذر قراءة بنية جدول الحفظ.")
                    End If

                    ' The row gets its default values and joins insertTable before the insert
                    ' command is built from it.
                    insertTable = CreateLegacyInsertTable(consoleTable)
                    Dim newrw As DataRow = insertTable.NewRow()
                    InsertNewDefaultValue(newrw)
                    insertTable.Rows.Add(newrw)

                    ' Only the last dot-separated segment is compared, ignoring case, so
                    ' "dbo.TblFatoraHaraka" and "tblfatoraharaka" both take the transactional
                    ' path.
                    If String.Equals(normalizedTableName.Split("."c).Last(), "TblFatoraHaraka", StringComparison.OrdinalIgnoreCase) Then
                        Using transaction = conn.BeginTransaction()
                            ' TryInsertInvoiceLineWithGuard gets the first attempt inside the
                            ' transaction. When it returns False, the generic insert runs on the
                            ' same transaction, and one Commit covers both routes. If either route
                            ' throws, the transaction is disposed without Commit and SQL Server
                            ' rolls it back.
                            If Not TryInsertInvoiceLineWithGuard(quotedTableName, consoleTable, newrw, conn, transaction) Then
                                Using cmd As SqlCommand = CreateLegacyInsertCommand(quotedTableName, consoleTable, newrw, conn, transaction)
                                    cmd.ExecuteNonQuery()
                                End Using
                            End If
                            transaction.Commit()
                        End Using

                    Else
                        ' Every other table is inserted with a single command and no transaction.
                        Using cmd As SqlCommand = CreateLegacyInsertCommand(quotedTableName, consoleTable, newrw, conn, Nothing)
                            cmd.ExecuteNonQuery()
                        End Using
                    End If

                    result = ""
                Catch ex As Exception
                    ' Any failure, including one raised by the insert itself, evicts the cached
                    ' schema, so the next call reads it fresh from the database.
                    If Not String.IsNullOrEmpty(schemaCacheKey) Then
                        RemoveCachedLegacyInsertSchema(schemaCacheKey)
                    End If

                    If conn.State = ConnectionState.Open Then
                        conn.Close()
                    End If
                    ' Callers treat an empty result as success and any other text as the error to
                    ' show.
                    result = ex.Message
                Finally
                    If insertTable IsNot Nothing Then insertTable.Dispose()
                    If consoleTable IsNot Nothing Then consoleTable.Dispose()
                End Try
            End Using
        Finally
            ' Restores the captured cultures whether the insert succeeded, returned an error, or
            ' threw on Open.
            System.Threading.Thread.CurrentThread.CurrentCulture = currentCulture
            System.Threading.Thread.CurrentThread.CurrentUICulture = currentUiCulture
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Fire-and-forget load of a table's schema into the same cache ExecuteInsertIT reads. The Task
    ''' is never awaited, and every error is swallowed. The key is built from tableName exactly as
    ''' passed, without normalization, so it matches ExecuteInsertIT's entries only when the caller
    ''' passes the already-normalized name.
    ''' </summary>
    Private Sub PrewarmLegacyInsertSchemaInBackground(connectionString As String, tableName As String)
        Task.Run(Sub()
                     ' Thread-pool threads are reused, so their own cultures are saved here and
                     ' restored in Finally.
                     Dim warmCurrentCulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
                     Dim warmCurrentUiCulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
                     Dim schemaTable As DataTable = Nothing
                     Dim schemaCacheKey As String = connectionString & vbNullChar & tableName.ToUpperInvariant()
                     Try
                         System.Threading.Thread.CurrentThread.CurrentCulture = CulterInfo
                         System.Threading.Thread.CurrentThread.CurrentUICulture = CulterUIInfo

                         schemaTable = GetCachedLegacyInsertSchema(schemaCacheKey)
                         ' Leaving through Return here still runs the Finally block below.
                         If schemaTable IsNot Nothing Then
                             Return
                         End If

                         Using conn As New SqlClient.SqlConnection(connectionString)
                             conn.Open()
                             Using cmdschema As New SqlClient.SqlCommand("SELECT TOP(0) * FROM " & QuoteSqlIdentifierPath(tableName), conn)
                                 Using schemaReader = cmdschema.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
                                     schemaTable = schemaReader.GetSchemaTable()
                                 End Using
                             End Using
                         End Using

                         If schemaTable IsNot Nothing AndAlso schemaTable.Rows.Count > 0 Then
                             CacheLegacyInsertSchema(schemaCacheKey, schemaTable)
                         End If
                     Catch
                         ' A failed warm-up removes any entry for the key, so a later insert reads
                         ' the schema itself.
                         RemoveCachedLegacyInsertSchema(schemaCacheKey)
                     Finally
                         If schemaTable IsNot Nothing Then schemaTable.Dispose()
                         System.Threading.Thread.CurrentThread.CurrentCulture = warmCurrentCulture
                         System.Threading.Thread.CurrentThread.CurrentUICulture = warmCurrentUiCulture
                     End Try
                 End Sub)
    End Sub

    ''' <summary>
    ''' Defaults loadExistingRows to True.
    ''' </summary>
    Public Function GetItemRatiosRefreshForInvoice(connectionString As String, InvoiceID As Long, sheetID As Long) As VelratoInvoiceItemRatioRefreshResult
        Return GetItemRatiosRefreshForInvoice(connectionString, InvoiceID, sheetID, True)
    End Function

    ''' <summary>
    ''' Always returns a result and never throws. Any exception, including one from Open, ends up in
    ''' ErrorMessage. Fields already set before the failure are kept, so SchemaReady can be True
    ''' while ExpectedSnapshot was never captured. Both paths run the mutation check, the reads and
    ''' the snapshot inside one Serializable transaction, so they all see the same invoice state.
    ''' </summary>
    Public Function GetItemRatiosRefreshForInvoice(connectionString As String, InvoiceID As Long, sheetID As Long, loadExistingRows As Boolean) As VelratoInvoiceItemRatioRefreshResult
        Dim result As New VelratoInvoiceItemRatioRefreshResult() With {.SchemaReady = False, .Rows = New DataTable(), .ErrorMessage = ""}

        Try
            Using conn As New SqlConnection(connectionString)
                Dim commandText As String = ItemRatiosCommandText(loadExistingRows)
                ' With the batch switch on, the mutation check, commandText and
                ' ItemRatiosExistingSql go to the server as one round trip through
                ' AssertInvoiceMutationAllowedWithTail.
                If VelratoStartupPerformanceSwitches.InvoiceEntryBatch Then
                    conn.Open()
                    Using tx = conn.BeginTransaction(IsolationLevel.Serializable)
                        ' The DECLARE copies @invoice and @sheet into @FatoraID and @DocumentType,
                        ' the names the non-batch path binds for commandText.
                        Dim batchSql =
                        "DECLARE @FatoraID bigint=@invoice, @DocumentType bigint=@sheet; " &
                        commandText &
                        ItemRatiosExistingSql
                        Dim batchData = SilaInvoiceDocumentPostingService.AssertInvoiceMutationAllowedWithTail(
                            conn, tx, InvoiceID, sheetID, batchSql, Nothing, True, False)
                        ' Positions are fixed. Table 5 must hold exactly one SchemaReady row,
                        ' table 6 holds the ratio rows and table 7 holds the count of automatic
                        ' rows. Tables 0 to 4 are not read here.
                        If batchData.Tables.Count < 8 OrElse batchData.Tables(5).Rows.Count <> 1 Then
                            Throw New InvalidOperationException("تعذر قراءة نتيجة تجهيز نسب الأصناف.")
                        End If
                        result.SchemaReady = Convert.ToInt32(batchData.Tables(5).Rows(0)("SchemaReady"), CultureInfo.InvariantCulture) = 1
                        ' The empty placeholder table is disposed before being replaced by a copy
                        ' that outlives batchData.
                        result.Rows.Dispose()
                        result.Rows = batchData.Tables(6).Copy()
                        result.Rows.TableName = "ItemRatios"
                        If result.SchemaReady Then
                            ' Counts above zero set HasAutomaticRows. This batch value matches the
                            ' COUNT_BIG query used on the non-batch path.
                            result.HasAutomaticRows = Convert.ToInt64(batchData.Tables(7).Rows(0)(0), CultureInfo.InvariantCulture) > 0
                            If result.Rows.Rows.Count > 0 OrElse result.HasAutomaticRows Then
                                ' The snapshot is taken only when there is something to refresh,
                                ' and inside the same transaction as the reads. Otherwise
                                ' ExpectedSnapshot keeps its default.
                                result.ExpectedSnapshot = SilaInvoiceDocumentPostingService.CaptureSnapshot(conn, tx, InvoiceID, sheetID, 1, True)
                            End If
                        End If
                        tx.Commit()
                    End Using
                    Return result
                End If

                ' Non-batch path: the mutation check, the ratio reader and the count query run as
                ' separate commands on one transaction.
                Using cmd As New SqlCommand(commandText, conn)
                    cmd.Parameters.Add("@FatoraID", SqlDbType.BigInt).Value = InvoiceID
                    cmd.Parameters.Add("@DocumentType", SqlDbType.BigInt).Value = sheetID
                    conn.Open()

                    Using tx = conn.BeginTransaction(IsolationLevel.Serializable)
                        ' The check runs before the command joins the transaction. If it throws,
                        ' the transaction is disposed uncommitted and the Catch returns the
                        ' message.
                        SilaInvoiceDocumentPostingService.AssertInvoiceMutationAllowed(conn, tx, InvoiceID, sheetID, True)
                        cmd.Transaction = tx

                        Using rd = cmd.ExecuteReader()
                            Using ds As New DataSet()
                                ' Names the first two result sets. The check below needs both
                                ' present and exactly one SchemaReady row.
                                ds.Load(rd, LoadOption.OverwriteChanges, "SchemaReady", "ItemRatios")

                                If ds.Tables.Count < 2 OrElse ds.Tables(0).Rows.Count <> 1 Then
                                    Throw New InvalidOperationException("تعذر قراءة نتيجة تجهيز نسب الأصناف.")
                                End If

                                result.SchemaReady = Convert.ToInt32(ds.Tables(0).Rows(0)("SchemaReady"), CultureInfo.InvariantCulture) = 1
                                result.Rows.Dispose()
                                result.Rows = ds.Tables(1).Copy()
                            End Using
                        End Using


                        If result.SchemaReady Then
                            ' Counts the invoice's rows that carry an ItemNisbaID, which is what
                            ' HasAutomaticRows reports.
                            Using existingCmd As New SqlCommand("SELECT COUNT_BIG(*) FROM dbo.TblFatoraNisba WHERE FatoraID=@invoice AND DocumentType=@sheet AND ItemNisbaID IS NOT NULL", conn, tx)
                                existingCmd.Parameters.Add("@invoice", SqlDbType.BigInt).Value = InvoiceID
                                existingCmd.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheetID
                                result.HasAutomaticRows = Convert.ToInt64(existingCmd.ExecuteScalar()) > 0
                            End Using

                            If result.Rows.Rows.Count > 0 OrElse result.HasAutomaticRows Then
                                result.ExpectedSnapshot = SilaInvoiceDocumentPostingService.CaptureSnapshot(conn, tx, InvoiceID, sheetID, 1, True)
                            End If
                        End If

                        tx.Commit()
                    End Using
                End Using
            End Using

            Return result
        Catch ex As Exception
            ' The transaction, if one was opened, has already been rolled back by its Using block.
            result.ErrorMessage = ex.Message
            Return result
        End Try
    End Function
    ''' <summary>
    ''' Fixes the table to TblFatora and the key column to DocumentID, and returns only Identity.
    ''' That value is 0 on any failure because the error message is dropped here.
    ''' </summary>
    Public Function InsertNewWithIdentity(ByVal SaveCulter As CultureInfo, ByVal SaveUiCulture As CultureInfo, ByVal ConnectionString As String, ByVal InsertSql As String, ByVal identityQuery As String, ByVal saveUserId As Long) As Long
        Return InsertNewWithIdentityResult(SaveCulter, SaveUiCulture, ConnectionString, InsertSql, "TblFatora", "DocumentID", saveUserId).Identity
    End Function

    ''' <summary>
    ''' Inserts a row that sets only SaveUser and returns its key in the same batch. The call never
    ''' throws for database errors; those come back as Identity 0 with ErrorMessage set.
    ''' </summary>
    Friend Function InsertNewWithIdentityResult(ByVal SaveCulter As CultureInfo, ByVal SaveUiCulture As CultureInfo, ByVal ConnectionString As String, ByVal InsertSql As String, ByVal TableName As String, ByVal IdentityColumn As String, ByVal saveUserId As Long) As VelratoIdentityInsertResult
        ' A null table or a blank key column fails at once, before any connection is opened.
        If TableName Is Nothing OrElse String.IsNullOrWhiteSpace(IdentityColumn) Then
            Return New VelratoIdentityInsertResult() With {
                .Identity = 0,
                .ErrorMessage = "تعذر تحديد جدول الترقيم أو عمود المفتاح الأساسي.",
                .UsedAtomicIdentity = False
            }
        End If

        Dim currentCulture = System.Threading.Thread.CurrentThread.CurrentCulture
        Dim currentUiCulture = System.Threading.Thread.CurrentThread.CurrentUICulture

        Try
            System.Threading.Thread.CurrentThread.CurrentCulture = SaveCulter
            System.Threading.Thread.CurrentThread.CurrentUICulture = SaveUiCulture

            Using conn As New SqlConnection(ConnectionString)
                ' COLUMNPROPERTY yields 1 only when IdentityColumn is an identity column of the
                ' user table. An unknown table or column gives NULL, which the CASE turns into 0.
                ' For an identity column, SCOPE_IDENTITY returns the key from this batch's insert.
                ' Otherwise the largest key among this user's rows is used: with keys 10 and 15
                ' for SaveUser 7, the result is 15.
                Dim qIdentity As String =
                    "SET NOCOUNT ON; " &
                    "DECLARE @silaIsIdentity bit=CASE WHEN COLUMNPROPERTY(OBJECT_ID(@ObjectName, N'U'), @IdentityColumn, 'IsIdentity')=1 THEN 1 ELSE 0 END; " &
                    "INSERT INTO " & TableName & " ([SaveUser]) VALUES (@SaveUser); " &
                    "IF @silaIsIdentity=1 SELECT CONVERT(bigint, SCOPE_IDENTITY()) AS IdentityValue, @silaIsIdentity AS UsedAtomicIdentity; " &
                    "ELSE SELECT CONVERT(bigint, MAX(" & IdentityColumn & ")) AS IdentityValue, @silaIsIdentity AS UsedAtomicIdentity FROM " & TableName & " WHERE [SaveUser]=@SaveUser;"

                Using cmd As New SqlClient.SqlCommand(qIdentity, conn)
                    cmd.Parameters.Add("@SaveUser", SqlDbType.BigInt).Value = saveUserId
                    cmd.Parameters.Add("@ObjectName", SqlDbType.NVarChar, 776).Value = TableName
                    cmd.Parameters.Add("@IdentityColumn", SqlDbType.NVarChar, 128).Value = IdentityColumn
                    Try
                        conn.Open()
                        ' The DECLARE and INSERT produce no result set, so the first set read is
                        ' the final SELECT's single row.
                        Using rd = cmd.ExecuteReader(CommandBehavior.SingleRow)
                            ' NULL arrives when SCOPE_IDENTITY has no value, or when MAX finds no
                            ' row for the user.
                            If Not rd.Read() OrElse rd.IsDBNull(0) Then
                                Return New VelratoIdentityInsertResult() With {
                                    .Identity = 0,
                                    .ErrorMessage = "لم يرجع جدول الترقيم رقم المستند الجديد.",
                                    .UsedAtomicIdentity = False
                                }
                            End If

                            Return New VelratoIdentityInsertResult() With {
                                .Identity = Convert.ToInt64(rd.GetValue(0), CultureInfo.InvariantCulture),
                                .ErrorMessage = "",
                                .UsedAtomicIdentity = rd.GetBoolean(1)
                            }
                        End Using
                    Catch ex As Exception
                        ' Connection and SQL errors become an error result instead of propagating.
                        Return New VelratoIdentityInsertResult() With {
                            .Identity = 0,
                            .ErrorMessage = ex.Message,
                            .UsedAtomicIdentity = False
                        }

                    End Try
                End Using
            End Using
        Finally
            System.Threading.Thread.CurrentThread.CurrentCulture = currentCulture
            System.Threading.Thread.CurrentThread.CurrentUICulture = currentUiCulture
        End Try
    End Function
    ''' <summary>
    ''' Same insert as the overload above. It also returns, as PreviousDocumentNo, the DocumentNo of
    ''' the TblFatora row with the highest FatoraID for nextDocumentType, skipping
    ''' nextDocumentInvoiceId.
    ''' </summary>
    Friend Function InsertNewWithIdentityResult(ByVal SaveCulter As CultureInfo, ByVal SaveUiCulture As CultureInfo, ByVal ConnectionString As String, ByVal InsertSql As String, ByVal TableName As String, ByVal IdentityColumn As String, ByVal saveUserId As Long, ByVal nextDocumentInvoiceId As Long, ByVal nextDocumentType As Long, ByVal sourceIdentityTableName As String, ByVal sourceIdentityColumn As String) As VelratoIdentityInsertResult
        If TableName Is Nothing OrElse String.IsNullOrWhiteSpace(IdentityColumn) Then
            Return New VelratoIdentityInsertResult() With {
                .Identity = 0,
                .ErrorMessage = "تعذر تحديد جدول الترقيم أو عمود المفتاح الأساسي.",
                .UsedAtomicIdentity = False,
                .PreviousDocumentNo = ""
            }
        End If

        Dim currentCulture = System.Threading.Thread.CurrentThread.CurrentCulture
        Dim currentUiCulture = System.Threading.Thread.CurrentThread.CurrentUICulture
        Dim previousDocumentNo As String = ""

        Try
            System.Threading.Thread.CurrentThread.CurrentCulture = SaveCulter
            System.Threading.Thread.CurrentThread.CurrentUICulture = SaveUiCulture

            Using conn As New SqlConnection(ConnectionString)
                ' The first result set holds the previous document number, and a later one holds
                ' the identity, so the reader below walks the sets in order.
                Dim qIdentity As String =
                    "SET NOCOUNT ON; " &
                    "SELECT TOP(1) [DocumentNo] FROM [TblFatora] WHERE [FatoraID]<>@ExcludedFatoraID AND [DocumentType]=@DocumentType ORDER BY [FatoraID] DESC; " &
                    "DECLARE @silaIsIdentity bit=CASE WHEN COLUMNPROPERTY(OBJECT_ID(@ObjectName, N'U'), @IdentityColumn, 'IsIdentity')=1 THEN 1 ELSE 0 END; " &
                    "INSERT INTO " & TableName & " ([SaveUser]) VALUES (@SaveUser); " &
                    "IF @silaIsIdentity=1 SELECT CONVERT(bigint, SCOPE_IDENTITY()) AS IdentityValue, @silaIsIdentity AS UsedAtomicIdentity; " &
                    "ELSE SELECT CONVERT(bigint, MAX(" & IdentityColumn & ")) AS IdentityValue, @silaIsIdentity AS UsedAtomicIdentity FROM " & TableName & " WHERE [SaveUser]=@SaveUser;"

                Using cmd As New SqlClient.SqlCommand(qIdentity, conn)
                    cmd.Parameters.Add("@ExcludedFatoraID", SqlDbType.BigInt).Value = nextDocumentInvoiceId
                    cmd.Parameters.Add("@DocumentType", SqlDbType.BigInt).Value = nextDocumentType
                    cmd.Parameters.Add("@SaveUser", SqlDbType.BigInt).Value = saveUserId
                    cmd.Parameters.Add("@ObjectName", SqlDbType.NVarChar, 776).Value = TableName
                    cmd.Parameters.Add("@IdentityColumn", SqlDbType.NVarChar, 128).Value = IdentityColumn
                    Try
                        conn.Open()
                        Using rd = cmd.ExecuteReader()
                            ' An empty first set leaves previousDocumentNo as the empty string it
                            ' was initialised with.
                            If rd.Read() AndAlso Not rd.IsDBNull(0) Then
                                ' Formatted with the current culture, which at this point is
                                ' SaveCulter.
                                previousDocumentNo = Convert.ToString(rd.GetValue(0), CultureInfo.CurrentCulture)
                            End If

                            ' Returns from the first later result set whose first two columns are
                            ' named IdentityValue and UsedAtomicIdentity, ignoring case.
                            While rd.NextResult()
                                If rd.FieldCount >= 2 AndAlso
                                    String.Equals(rd.GetName(0), "IdentityValue", StringComparison.OrdinalIgnoreCase) AndAlso
                                    String.Equals(rd.GetName(1), "UsedAtomicIdentity", StringComparison.OrdinalIgnoreCase) Then
                                    If Not rd.Read() OrElse rd.IsDBNull(0) Then
                                        Return New VelratoIdentityInsertResult() With {
                                            .Identity = 0,
                                            .ErrorMessage = "لم يرجع جدول الترقيم رقم المستند الجديد.",
                                            .UsedAtomicIdentity = False,
                                            .PreviousDocumentNo = previousDocumentNo
                                        }
                                    End If

                                    Return New VelratoIdentityInsertResult() With {
                                        .Identity = Convert.ToInt64(rd.GetValue(0), CultureInfo.InvariantCulture),
                                        .ErrorMessage = "",
                                        .UsedAtomicIdentity = rd.GetBoolean(1),
                                        .PreviousDocumentNo = previousDocumentNo
                                    }
                                End If
                            End While

                            ' Reached only when no result set has the expected identity columns.
                            Return New VelratoIdentityInsertResult() With {
                                .Identity = 0,
                                .ErrorMessage = "لم يرجع جدول الترقيم رقم المستند الجديد.",
                                .UsedAtomicIdentity = False,
                                .PreviousDocumentNo = previousDocumentNo
                            }
                        End Using
                    Catch ex As Exception
                        ' Even on error, any previous document number already read is kept in the
                        ' result.
                        Return New VelratoIdentityInsertResult() With {
                            .Identity = 0,
                            .ErrorMessage = ex.Message,
                            .UsedAtomicIdentity = False,
                            .PreviousDocumentNo = previousDocumentNo
                        }

                    End Try
                End Using
            End Using
        Finally
            System.Threading.Thread.CurrentThread.CurrentCulture = currentCulture
            System.Threading.Thread.CurrentThread.CurrentUICulture = currentUiCulture
        End Try
    End Function


    ''' <summary>
    ''' Runs the library's GetMaxID under the caller's cultures and connection string. There is no
    ''' Catch, so errors propagate after the helper's connection is disposed and the cultures are
    ''' restored.
    ''' </summary>
    Public Function GetMaxID(SaveCulter As CultureInfo, SaveUiCulture As CultureInfo, ConnectionString As String, TableName As String, IDColumnString As String, ColumnString As String) As Double
        Dim result As Double = 0
        Dim sg1 As New EvnolorLibalary
        Dim currentCulture = System.Threading.Thread.CurrentThread.CurrentCulture
        Dim currentUiCulture = System.Threading.Thread.CurrentThread.CurrentUICulture

        Try
            System.Threading.Thread.CurrentThread.CurrentCulture = SaveCulter
            System.Threading.Thread.CurrentThread.CurrentUICulture = SaveUiCulture
            sg1.SQLconn.ConnectionString = ConnectionString
            result = sg1.GetMaxID(TableName, IDColumnString, ColumnString)
        Finally
            sg1.SQLconn.Dispose()
            System.Threading.Thread.CurrentThread.CurrentCulture = currentCulture
            System.Threading.Thread.CurrentThread.CurrentUICulture = currentUiCulture
        End Try

        Return result
    End Function
    ''' <summary>
    ''' Uses this instance's connection string and the class save cultures. It times the existence
    ''' check and passes the elapsed milliseconds, a 1 or 0 hit flag and the sql to the slow-SQL
    ''' trace. If the check throws, no timing is written.
    ''' </summary>
    Public Function CheckRecordExist(sql As String) As Boolean
        Dim result As Boolean = False
        Dim sg1 As New EvnolorLibalary
        Dim currentCulture = System.Threading.Thread.CurrentThread.CurrentCulture
        Dim currentUiCulture = System.Threading.Thread.CurrentThread.CurrentUICulture
        Dim sw = Stopwatch.StartNew()

        Try
            System.Threading.Thread.CurrentThread.CurrentCulture = CulterInfo
            System.Threading.Thread.CurrentThread.CurrentUICulture = CulterUIInfo
            sg1.SQLconn.ConnectionString = SQLconn.ConnectionString
            result = sg1.CheckRecordExsist(sql)
            If sw IsNot Nothing Then
                sw.Stop()
                SilaWorkspacePerformanceTrace.WriteSlowSqlIfSlow("SilaDataAccess", sw.ElapsedMilliseconds, If(result, 1, 0), sql)
            End If
        Finally
            sg1.SQLconn.Dispose()
            System.Threading.Thread.CurrentThread.CurrentCulture = currentCulture
            System.Threading.Thread.CurrentThread.CurrentUICulture = currentUiCulture
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Same wrapper pattern as CheckRecordExist, except that 0 is always passed to the trace as the
    ''' count.
    ''' </summary>
    Public Function SqlCommand(sql As String) As String
        Dim result As String = ""
        Dim sg1 As New EvnolorLibalary
        Dim currentCulture = System.Threading.Thread.CurrentThread.CurrentCulture
        Dim currentUiCulture = System.Threading.Thread.CurrentThread.CurrentUICulture
        Dim sw = Stopwatch.StartNew()

        Try
            System.Threading.Thread.CurrentThread.CurrentCulture = CulterInfo
            System.Threading.Thread.CurrentThread.CurrentUICulture = CulterUIInfo
            sg1.SQLconn.ConnectionString = SQLconn.ConnectionString
            result = sg1.SqlCommand(sql)
            If sw IsNot Nothing Then
                sw.Stop()
                SilaWorkspacePerformanceTrace.WriteSlowSqlIfSlow("SilaDataAccess", sw.ElapsedMilliseconds, 0, sql)
            End If

        Finally
            sg1.SQLconn.Dispose()
            System.Threading.Thread.CurrentThread.CurrentCulture = currentCulture
            System.Threading.Thread.CurrentThread.CurrentUICulture = currentUiCulture
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Forwards to the library's UpdateRow with IDColumn (empty when omitted), False and 0, under
    ''' the class save cultures.
    ''' </summary>
    Public Function UpdateRow(sql As String, data As String, TableName As String, Optional IDColumn As String = "") As String
        Dim result As String = ""
        Dim sg1 As New EvnolorLibalary
        Dim currentCulture = System.Threading.Thread.CurrentThread.CurrentCulture
        Dim currentUiCulture = System.Threading.Thread.CurrentThread.CurrentUICulture

        Try
            System.Threading.Thread.CurrentThread.CurrentCulture = CulterInfo
            System.Threading.Thread.CurrentThread.CurrentUICulture = CulterUIInfo
            sg1.SQLconn.ConnectionString = SQLconn.ConnectionString
            result = sg1.UpdateRow(sql, data, TableName, IDColumn, False, 0)
        Finally
            sg1.SQLconn.Dispose()
            System.Threading.Thread.CurrentThread.CurrentCulture = currentCulture
            System.Threading.Thread.CurrentThread.CurrentUICulture = currentUiCulture
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Sends name/value pairs in place of a data string. The argument order it passes to the
    ''' library differs from UpdateRow's, with data after IDColumn.
    ''' </summary>
    Public Function UpdateRowParameterized(sql As String, TableName As String, IDColumn As String, data As IEnumerable(Of KeyValuePair(Of String, Object))) As String
        Dim result As String = ""
        Dim sg1 As New EvnolorLibalary
        Dim currentCulture = System.Threading.Thread.CurrentThread.CurrentCulture
        Dim currentUiCulture = System.Threading.Thread.CurrentThread.CurrentUICulture

        Try
            System.Threading.Thread.CurrentThread.CurrentCulture = CulterInfo
            System.Threading.Thread.CurrentThread.CurrentUICulture = CulterUIInfo
            sg1.SQLconn.ConnectionString = SQLconn.ConnectionString
            result = sg1.UpdateRow(sql, TableName, IDColumn, data, False, 0)
        Finally
            sg1.SQLconn.Dispose()
            System.Threading.Thread.CurrentThread.CurrentCulture = currentCulture
            System.Threading.Thread.CurrentThread.CurrentUICulture = currentUiCulture
        End Try

        Return result
    End Function

End Class
