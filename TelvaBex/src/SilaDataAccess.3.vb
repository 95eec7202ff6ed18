' Inserts new rows into SQL Server tables from values taken off a form control. Each method opens
' its own connection, reads the target table's column schema, fills a row and runs a generated
' INSERT. The generic paths cache that schema by connection string and table name. Work-order
' creation runs in a serializable transaction under an application lock: it reserves a number,
' fills the audit columns and a document number, then inserts the header. The generic paths either
' commit a single insert (optionally re-reading an invoice header for a callback) or return the
' generated key. Once work starts, errors are returned as a message or in a result object rather
' than thrown, and any open transaction is rolled back.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Threading

Partial Public Class SilaDataAccess
    Inherits PrivaFen.MainLibalary.EvnolorLibalary

    ''' <summary>
    ''' Creates one work-order header. On success it returns the reserved number in Identity; on
    ''' failure it returns Identity 0 and the exception message. beforeCommit runs inside the
    ''' transaction after the header insert, so anything it throws rolls back the number reservation
    ''' and the header together.
    ''' </summary>
    Friend Function SaveNewWorkOrderAtomic(container As Control, saveUser As Long, generateName As Boolean, itemName As String, unitName As String, quantity As Decimal, Optional beforeCommit As Action = Nothing) As VelratoIdentityInsertResult
        If container Is Nothing Then
            Throw New ArgumentNullException("container")
        End If

        ' UsedAtomicIdentity stays True on every outcome here, unlike the identity core below,
        ' which resets it to False on failure.
        Dim result As New VelratoIdentityInsertResult() With {.Identity = 0, .ErrorMessage = "", .UsedAtomicIdentity = True}
        Dim connectionString As String = SQLconn.ConnectionString
        ' One timestamp feeds both SaveDate and SaveTime, so they come from the same instant:
        ' 14:05:30 on a given day gives that date at midnight plus a 14:05:30 time span.
        Dim operationTime As DateTime = DateTime.Now

        Using con As New SqlConnection(connectionString)
            con.Open()
            ' Serializable isolation together with the application lock below makes concurrent
            ' creators wait their turn, so two saves cannot read the same latest DocumentNo.
            Using tran As SqlTransaction = con.BeginTransaction(IsolationLevel.Serializable)
                Try
                    ' The permission check is inside the Try, so a refusal comes back as
                    ' ErrorMessage and the still-empty transaction is rolled back.
                    If Not SilaPermissionEvaluator.EvaluateLegacyPermission("BarGarmetraAmal", False).ExecuteAllowed Then
                        Throw New UnauthorizedAccessException("ليس لديك صلاحية حفظ أمر العمل.")
                    End If

                    Dim workOrderNo As Long
                    Dim schema As DataTable
                    ' sp_getapplock with LockOwner Transaction holds an exclusive named lock until
                    ' commit or rollback. It waits up to 15000 ms; a negative return code raises
                    ' error 51000, which lands in the Catch below.
                    Using lockCmd As New SqlCommand("DECLARE @result int; EXEC @result=sys.sp_getapplock @Resource=N'Sila.WorkOrder.Create',@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=15000; IF @result<0 THROW 51000,N'تعذر حجز رقم أمر العمل. أعد المحاولة بعد انتهاء الحفظ الآخر.',1;", con, tran)
                        lockCmd.ExecuteNonQuery()
                    End Using

                    ' Reserves the number by inserting into TblGarmetraAmalNo. OUTPUT goes INTO a
                    ' table variable, which stays valid even if the table has enabled
                    ' triggers. The number is consumed only if the transaction commits.
                    Using numberCmd As New SqlCommand("DECLARE @ids TABLE(ID bigint); INSERT dbo.TblGarmetraAmalNo(SaveUser) OUTPUT INSERTED.GarmetraAmalID INTO @ids VALUES(@user); SELECT ID FROM @ids;", con, tran)
                        numberCmd.Parameters.Add("@user", SqlDbType.BigInt).Value = saveUser
                        ' If no row comes back, ExecuteScalar gives Nothing, which converts to 0
                        ' and is rejected by the next check.
                        workOrderNo = Convert.ToInt64(numberCmd.ExecuteScalar(), CultureInfo.InvariantCulture)
                    End Using
                    If workOrderNo <= 0 Then
                        Throw New InvalidOperationException("لم يتم الحصول على رقم أمر العمل.")
                    End If

                    ' TOP(0) with SchemaOnly and KeyInfo returns no data, only column metadata
                    ' including key and identity flags. This path reads it fresh each time rather
                    ' than from the cache.
                    Using schemaCmd As New SqlCommand("SELECT TOP(0) * FROM dbo.TblGarmetraAmal", con, tran)
                        Using reader As SqlDataReader = schemaCmd.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
                            schema = reader.GetSchemaTable()
                        End Using
                    End Using
                    If schema Is Nothing OrElse schema.Rows.Count = 0 Then
                        Throw New InvalidOperationException("تعذر قراءة بنية أمر العمل.")
                    End If

                    Using schema
                        ' defaults is shaped from the full schema, so wide has every column of the
                        ' table, including the five audit columns set later.
                        Using defaults As DataTable = CreateLegacyInsertTable(schema)
                            Dim wide As DataRow = defaults.NewRow()
                            ' Copies the schema metadata minus DocumentType, SaveUser, SaveDate,
                            ' SaveTime and Del. Screen values are gathered into a table without
                            ' those columns, so whatever the screen holds for them never reaches
                            ' wide; they are set explicitly below.
                            Using columns As DataTable = schema.Clone()
                                For Each column As DataRow In schema.Rows
                                    Dim name As String = CStr(column("ColumnName"))
                                    If name <> "DocumentType" AndAlso name <> "SaveUser" AndAlso name <> "SaveDate" AndAlso name <> "SaveTime" AndAlso name <> "Del" Then
                                        columns.ImportRow(column)
                                    End If
                                Next
                                Using row As DataTable = CreateLegacyInsertTable(columns)
                                    Dim current As DataRow = row.NewRow()
                                    ApplyLegacyControlValues(current, container, Nothing)
                                    ' Copies each narrowed column's value into wide by name; the
                                    ' five excluded columns keep whatever NewRow gave them until
                                    ' they are assigned.
                                    For Each column As DataColumn In row.Columns
                                        wide(column.ColumnName) = current(column.ColumnName)
                                    Next
                                End Using
                            End Using
                            ' This path only creates. A screen that already carries a non-zero
                            ' GarmetraAmalID is refused.
                            If Not wide.IsNull("GarmetraAmalID") AndAlso Convert.ToInt64(wide("GarmetraAmalID"), CultureInfo.InvariantCulture) <> 0 Then
                                Throw New InvalidOperationException("عملية الإنشاء لا تقبل أمر عمل محفوظاً.")
                            End If

                            ' The number reserved above becomes the row's GarmetraAmalID,
                            ' replacing the zero or null the screen carried.
                            wide("GarmetraAmalID") = workOrderNo
                            ' The DocumentNo lookups below filter on this same DocumentType value,
                            ' so each saved row is seen by the next numbering.
                            wide("DocumentType") = 7777L
                            wide("SaveUser") = saveUser
                            wide("SaveDate") = operationTime.Date
                            wide("SaveTime") = operationTime.TimeOfDay
                            wide("Del") = 0
                            ' A DocumentNo is generated only when the screen's value is null or
                            ' blank after trimming; a typed value is kept as entered.
                            If wide.IsNull("DocumentNo") OrElse Convert.ToString(wide("DocumentNo"), CultureInfo.CurrentCulture).Trim() = "" Then
                                ' FamilyNumber gets this connection and transaction, so its reads
                                ' run under the lock held above. It also gets the prefix "WO", the
                                ' same TOP(300) query text and 0.
                                wide("DocumentNo") = SilaBranchNumbering.FamilyNumber(
                                    con, tran, "WO",
                                    Function()
                                        ' The lambda trims the text of the query's scalar result,
                                        ' where rows are ordered newest GarmetraAmalID first, and
                                        ' passes it to GetNextSerial.
                                        Return SilaTreeNumbering.GetNextSerial(Convert.ToString(SilaOrderWorkflowSql.Scalar(con, tran, "SELECT TOP(300) DocumentNo FROM dbo.TblGarmetraAmal WHERE DocumentType=7777 ORDER BY GarmetraAmalID DESC"), CultureInfo.InvariantCulture).Trim())
                                    End Function,
                                    "SELECT TOP(300) DocumentNo FROM dbo.TblGarmetraAmal WHERE DocumentType=7777 ORDER BY GarmetraAmalID DESC", 0L)
                                ' If numbering yields a blank DocumentNo, the work-order number is
                                ' used as text, e.g. 1523 gives "1523".
                                If Convert.ToString(wide("DocumentNo"), CultureInfo.CurrentCulture).Trim() = "" Then
                                    wide("DocumentNo") = workOrderNo.ToString(CultureInfo.InvariantCulture)
                                End If
                            End If
                            If generateName Then
                                ' The quantity uses format "0.###" in the current culture: 12.5
                                ' shows as 12.5, 3 as 3, and 1.23456 as 1.235.
                                wide("GarmetraAmalName") = "أمر العمل: " & workOrderNo.ToString(CultureInfo.InvariantCulture) & "-" &
                                    itemName & "  الكمية: " & quantity.ToString("0.###", CultureInfo.CurrentCulture) & " " & unitName
                            End If
                            ' A name is required whether generated or typed. A blank one throws,
                            ' which rolls back the reserved number as well.
                            If wide.IsNull("GarmetraAmalName") OrElse Convert.ToString(wide("GarmetraAmalName"), CultureInfo.CurrentCulture).Trim() = "" Then
                                Throw New InvalidOperationException("الرجاء إدخال اسم أمر العمل.")
                            End If

                            ' Attaches wide to the table it was created from before the insert
                            ' command is built from it.
                            defaults.Rows.Add(wide)

                            Using insert As SqlCommand = CreateLegacyInsertCommand("[dbo].[TblGarmetraAmal]", schema, wide, con, tran)
                                ' The generated INSERT is edited as text, and " VALUES (" is the
                                ' anchor. If the text lacks it, the save is refused rather than
                                ' run without returning the new IDNumber.
                                Dim valuesIndex As Integer = insert.CommandText.IndexOf(" VALUES (", StringComparison.Ordinal)
                                If valuesIndex < 0 Then
                                    Throw New InvalidOperationException("تعذر بناء أمر حفظ أمر العمل.")
                                End If
                                ' For a command text such as "INSERT INTO t (a) VALUES (@a)", the
                                ' result is "DECLARE @saved TABLE(ID bigint); INSERT INTO t (a)
                                ' OUTPUT INSERTED.IDNumber INTO @saved VALUES (@a); SELECT ID FROM
                                ' @saved;".
                                insert.CommandText = "DECLARE @saved TABLE(ID bigint); " &
                                    insert.CommandText.Insert(valuesIndex, " OUTPUT INSERTED.IDNumber INTO @saved") &
                                    "; SELECT ID FROM @saved;"
                                ' The header counts as saved only when a positive IDNumber comes
                                ' back; zero or no row aborts and rolls everything back.
                                If Convert.ToInt64(insert.ExecuteScalar(), CultureInfo.InvariantCulture) <= 0 Then
                                    Throw New InvalidOperationException("لم يتم حفظ بيانات أمر العمل.")
                                End If
                            End Using
                        End Using
                    End Using

                    ' The hook runs after every write but before commit; it gets no connection,
                    ' and an exception from it rolls back the whole creation.
                    If beforeCommit IsNot Nothing Then
                        beforeCommit()
                    End If
                    SilaStockMutationSql.Commit(tran)
                    ' Identity is set only after Commit returns, so a failing commit leaves the
                    ' caller with Identity 0 and the commit's message.
                    result.Identity = workOrderNo
                Catch ex As Exception
                    ' Rollback errors are swallowed so that the original exception's message is
                    ' the one reported.
                    Try
                        tran.Rollback()
                    Catch
                    End Try
                    result.Identity = 0
                    result.ErrorMessage = ex.Message
                End Try
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Re-reads the just-inserted invoice header inside the caller's transaction with HOLDLOCK, so
    ''' the row stays locked until commit. Exactly one row must match FatoraID and DocumentType, or
    ''' a DBConcurrencyException aborts the save. The returned row belongs to a copy of the table,
    ''' so it outlives the disposal of the filled table.
    ''' </summary>
    Private Shared Function ReadInvoiceHeaderWitness(connection As SqlConnection, transaction As SqlTransaction, input As DataRow) As DataRow
        Using command As New SqlCommand(
            "SELECT * FROM dbo.TblFatora WITH(HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet",
            connection, transaction)
            Using table As New DataTable()
                Using adapter As New SqlDataAdapter(command)
                    ' Both keys come from the row that was just inserted, so the witness is that
                    ' same header as the database now holds it.
                    command.Parameters.Add("@invoice", SqlDbType.BigInt).Value = input("FatoraID")
                    command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = input("DocumentType")
                    adapter.Fill(table)
                    If table.Rows.Count <> 1 Then
                        Throw New DBConcurrencyException("تعذر التقاط رأس المستند المحفوظ.")
                    End If
                    Return table.Copy().Rows(0)
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Without a callback, no invoice lease is taken and no witness row is read.
    ''' </summary>
    Friend Function AddNewRowByTableNameCached(tableName As String, container As Control) As String
        Return AddNewRowByTableNameCached(tableName, container, Nothing)
    End Function

    ''' <summary>
    ''' Returns "" on success or the exception message on failure. A lease is taken only when a
    ''' callback is given, the container is an FrmFatora, and the table name is TblFatora in any
    ''' letter case.
    ''' </summary>
    Friend Function AddNewRowByTableNameCached(tableName As String, container As Control, committedHeader As Action(Of DataRow)) As String
        If String.IsNullOrWhiteSpace(tableName) Then
            Throw New ArgumentException("Table name is required.", "tableName")
        End If

        If container Is Nothing Then
            Throw New ArgumentNullException("container")
        End If

        Dim invoiceLease As SilaBranchInvoiceLease = Nothing
        If committedHeader IsNot Nothing AndAlso
            TypeOf container Is FrmFatora AndAlso
            String.Equals(tableName, "TblFatora", StringComparison.OrdinalIgnoreCase) Then
            invoiceLease = DirectCast(container, FrmFatora).LeaseForFirstHeader()
        End If
        ' Without a lease, the token is CancellationToken.None, which can never be cancelled.
        Dim companyToken As CancellationToken = If(invoiceLease Is Nothing,
            CancellationToken.None,
            SilaCompanyLinkState.TokenFor(SQLconn))

        Dim connectionString As String = SQLconn.ConnectionString
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tran As SqlTransaction = con.BeginTransaction()
                Dim cacheKey As String = Nothing
                Dim schema As DataTable = Nothing
                Dim data As DataTable = Nothing

                Try
                    Dim safeTable As String = NormalizeSqlIdentifierPath(tableName)
                    Dim quotedTable As String = QuoteSqlIdentifierPath(safeTable)
                    ' The NUL separator keeps connection string and table apart in the key. Table
                    ' names that differ only in letter case share one entry; different connection
                    ' strings never do.
                    cacheKey = connectionString & vbNullChar & safeTable.ToUpperInvariant()
                    schema = GetCachedLegacyInsertSchema(cacheKey)

                    If schema Is Nothing Then
                        ' The command must carry tran because the connection has an open
                        ' transaction.
                        Using schemaCmd As New SqlCommand("SELECT TOP(0) * FROM " & quotedTable, con, tran)
                            Using reader As SqlDataReader = schemaCmd.ExecuteReader(
                                CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
                                schema = reader.GetSchemaTable()
                            End Using
                        End Using

                        ' Only a non-empty schema is cached, so a failed read is retried on the
                        ' next call.
                        If schema IsNot Nothing AndAlso schema.Rows.Count > 0 Then
                            CacheLegacyInsertSchema(cacheKey, schema)
                        End If
                    End If

                    If schema Is Nothing OrElse schema.Rows.Count = 0 Then
                        Throw New InvalidOperationException("تعذر قراءة بنية جدول الحفظ.")
                    End If

                    data = CreateLegacyInsertTable(schema)
                    Dim row As DataRow = data.NewRow()

                    ' The container is read synchronously on the calling thread before any header
                    ' staging.
                    ApplyLegacyControlValues(row, container, Nothing)
                    If invoiceLease IsNot Nothing Then
                        ' The company token is checked before staging the header and again just
                        ' before commit.
                        SilaCompanyLinkState.GuardOperation(companyToken)
                        invoiceLease.StageFirstHeader(con, tran, row)
                    End If
                    data.Rows.Add(row)

                    Using command As SqlCommand = CreateLegacyInsertCommand(quotedTable, schema, row, con, tran)
                        command.ExecuteNonQuery()
                    End Using

                    ' The witness is read before commit inside the same transaction, so it matches
                    ' exactly what is about to be committed.
                    Dim committedWitness As DataRow = If(committedHeader Is Nothing,
                        Nothing,
                        ReadInvoiceHeaderWitness(con, tran, row))
                    SilaCompanyLinkState.GuardOperation(companyToken)
                    tran.Commit()
                    If invoiceLease IsNot Nothing Then
                        ' The lease is confirmed only after commit succeeds; the Catch path never
                        ' confirms it.
                        invoiceLease.Confirm()
                    End If
                    If committedHeader IsNot Nothing Then
                        ' The header is already committed, so a callback error does not make the
                        ' save report failure.
                        Try
                            committedHeader(committedWitness)
                        Catch
                        End Try
                    End If
                    Return ""
                Catch ex As Exception
                    ' Any failure drops the cached schema, so the next save re-reads the table's
                    ' metadata.
                    If Not String.IsNullOrEmpty(cacheKey) Then
                        RemoveCachedLegacyInsertSchema(cacheKey)
                    End If

                    Try
                        tran.Rollback()
                    Catch
                    End Try

                    Return ex.Message
                Finally
                    ' The working tables are disposed on every path, whether the save succeeded or
                    ' not.
                    If data IsNot Nothing Then
                        data.Dispose()
                    End If

                    If schema IsNot Nothing Then
                        schema.Dispose()
                    End If
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' When linkedFatoraId is non-zero, the same batch also writes the new key into QaidID of the
    ''' TblFatora row with that FatoraID and linkedDocumentType.
    ''' </summary>
    Friend Function AddNewRowByTableNameWithIdentityCached(
        tableName As String,
        identityColumn As String,
        saveUser As Long,
        container As Control,
        Optional linkedFatoraId As Long = 0,
        Optional linkedDocumentType As Long = 0) As VelratoIdentityInsertResult
        If container Is Nothing Then
            Throw New ArgumentNullException("container")
        End If

        Return AddNewRowWithIdentityCachedCore(
            tableName,
            identityColumn,
            saveUser,
            Sub(row) ApplyLegacyControlValues(row, container, Nothing),
            linkedFatoraId,
            linkedDocumentType)
    End Function

    ''' <summary>
    ''' The text format of fieldAndValue is whatever ApplyLegacyFieldAndValuePairs accepts.
    ''' </summary>
    Friend Function AddNewRowWithIdentityCached(tableName As String, identityColumn As String, saveUser As Long, fieldAndValue As String) As VelratoIdentityInsertResult
        If fieldAndValue Is Nothing Then
            Throw New ArgumentNullException("fieldAndValue")
        End If

        Return AddNewRowWithIdentityCachedCore(
            tableName,
            identityColumn,
            saveUser,
            Sub(row) ApplyLegacyFieldAndValuePairs(row, fieldAndValue),
            0,
            0)
    End Function

    Friend Function AddFieldRowWithIdentityCached(
        tableName As String,
        identityColumn As String,
        saveUser As Long,
        values As IEnumerable(Of KeyValuePair(Of String, Object))) As VelratoIdentityInsertResult
        ' The values are snapshotted before the core runs, and the fill lambda uses that snapshot
        ' rather than the caller's enumerable.
        Dim snapshot = SnapshotFieldValues(values)
        Return AddNewRowWithIdentityCachedCore(
            tableName,
            identityColumn,
            saveUser,
            Sub(row) ApplyFieldValues(row, snapshot),
            0,
            0)
    End Function

    ''' <summary>
    ''' Runs without an explicit transaction: the insert, the key read-back and the optional invoice
    ''' link go to the server as one batch. fillRow is the only thing that differs between the three
    ''' public entry points.
    ''' </summary>
    Private Function AddNewRowWithIdentityCachedCore(
        tableName As String,
        identityColumn As String,
        saveUser As Long,
        fillRow As Action(Of DataRow),
        linkedFatoraId As Long,
        linkedDocumentType As Long) As VelratoIdentityInsertResult
        If String.IsNullOrWhiteSpace(tableName) Then
            Throw New ArgumentException("Table name is required.", "tableName")
        End If

        If String.IsNullOrWhiteSpace(identityColumn) Then
            Throw New ArgumentException("Identity column is required.", "identityColumn")
        End If

        Dim result As New VelratoIdentityInsertResult() With {.Identity = 0, .ErrorMessage = "", .UsedAtomicIdentity = False}
        Dim connectionString As String = SQLconn.ConnectionString

        Using con As New SqlConnection(connectionString)
            con.Open()
            Dim cacheKey As String = Nothing
            Dim schema As DataTable = Nothing
            Dim data As DataTable = Nothing

            Try
                Dim safeTable As String = NormalizeSqlIdentifierPath(tableName)
                Dim safeIdentityColumn As String = NormalizeSqlIdentifierPath(identityColumn)
                Dim quotedTable As String = QuoteSqlIdentifierPath(safeTable)
                Dim quotedIdentityColumn As String = QuoteSqlIdentifierPath(safeIdentityColumn)

                cacheKey = connectionString & vbNullChar & safeTable.ToUpperInvariant()
                schema = GetCachedLegacyInsertSchema(cacheKey)

                If schema Is Nothing Then
                    ' No transaction is open on this connection, so the command needs none.
                    Using schemaCmd As New SqlCommand("SELECT TOP(0) * FROM " & quotedTable, con)
                        Using reader As SqlDataReader = schemaCmd.ExecuteReader(
                            CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
                            schema = reader.GetSchemaTable()
                        End Using
                    End Using

                    If schema IsNot Nothing AndAlso schema.Rows.Count > 0 Then
                        CacheLegacyInsertSchema(cacheKey, schema)
                    End If
                End If

                If schema Is Nothing OrElse schema.Rows.Count = 0 Then
                    Throw New InvalidOperationException("تعذر قراءة بنية جدول الحفظ.")
                End If

                ' Quotes are doubled for the DataTable filter, e.g. O'Key becomes 'O''Key'. The
                ' column must match exactly one schema row.
                Dim identityRows As DataRow() = schema.Select(
                    "ColumnName='" & safeIdentityColumn.Replace("'", "''") & "'")
                If identityRows.Length <> 1 Then
                    Throw New InvalidOperationException("تعذر تحديد حقل رقم السجل في جدول الحفظ.")
                End If

                ' An identity or auto-increment column is read back with SCOPE_IDENTITY and
                ' flagged atomic; any other column is read as the MAX for rows whose SaveUser
                ' equals saveUser and flagged 0.
                Dim useSqlIdentity As Boolean = SchemaBoolean(identityRows(0), "IsIdentity") OrElse
                                                SchemaBoolean(identityRows(0), "IsAutoIncrement")
                data = CreateLegacyInsertTable(schema)

                Dim row As DataRow = data.NewRow()
                fillRow(row)
                data.Rows.Add(row)

                Using command As SqlCommand = CreateLegacyInsertCommand(quotedTable, schema, row, con, Nothing)
                    ' The link UPDATE sits in its own TRY/CATCH, so its failure does not fail the
                    ' insert. Its text comes back as LinkError, which ends up in ErrorMessage
                    ' while Identity is still set; on a clean run LinkError is an empty string.
                    command.CommandText &=
                        "; DECLARE @silaIdentityValue bigint; " &
                        "DECLARE @silaUsedAtomicIdentity bit; " &
                        "DECLARE @silaLinkError nvarchar(max)=N''; " &
                        If(useSqlIdentity,
                            "SET @silaIdentityValue=CONVERT(bigint,SCOPE_IDENTITY()); SET @silaUsedAtomicIdentity=1; ",
                            "SELECT @silaIdentityValue=CONVERT(bigint,MAX(" & quotedIdentityColumn & ")) FROM " & quotedTable & " WHERE [SaveUser]=@silaIdentitySaveUser; SET @silaUsedAtomicIdentity=0; ") &
                        "IF @silaLinkedFatoraId<>0 BEGIN " &
                        "BEGIN TRY UPDATE TblFatora SET QaidID=@silaIdentityValue WHERE FatoraID=@silaLinkedFatoraId AND DocumentType=@silaLinkedDocumentType; END TRY " &
                        "BEGIN CATCH SET @silaLinkError=ERROR_MESSAGE(); END CATCH END; " &
                        "SELECT @silaIdentityValue AS IdentityValue,@silaUsedAtomicIdentity AS UsedAtomicIdentity,@silaLinkError AS LinkError;"

                    If Not useSqlIdentity Then
                        ' The SaveUser parameter exists only in the MAX branch because only that
                        ' text refers to it.
                        command.Parameters.Add("@silaIdentitySaveUser", SqlDbType.BigInt).Value = saveUser
                    End If

                    command.Parameters.Add("@silaLinkedFatoraId", SqlDbType.BigInt).Value = linkedFatoraId
                    command.Parameters.Add("@silaLinkedDocumentType", SqlDbType.BigInt).Value = linkedDocumentType

                    Using reader As SqlDataReader = command.ExecuteReader()
                        Dim foundIdentity As Boolean = False

                        ' Result sets that are not the three expected columns, such as output from
                        ' the generated insert, are skipped.
                        Do
                            If reader.FieldCount < 3 OrElse
                                Not String.Equals(reader.GetName(0), "IdentityValue", StringComparison.OrdinalIgnoreCase) OrElse
                                Not String.Equals(reader.GetName(1), "UsedAtomicIdentity", StringComparison.OrdinalIgnoreCase) OrElse
                                Not String.Equals(reader.GetName(2), "LinkError", StringComparison.OrdinalIgnoreCase) Then
                                ' In a Do...Loop While, Continue Do jumps to the loop condition,
                                ' so this moves on to the next result set.
                                Continue Do
                            End If

                            ' A matching result set with no row or a NULL key ends the search and
                            ' is reported as a failure below.
                            If Not reader.Read() OrElse reader.IsDBNull(0) Then
                                Exit Do
                            End If

                            result.Identity = Convert.ToInt64(reader.GetValue(0), CultureInfo.InvariantCulture)
                            result.UsedAtomicIdentity = reader.GetBoolean(1)
                            If Not reader.IsDBNull(2) Then
                                result.ErrorMessage = Convert.ToString(reader.GetValue(2), CultureInfo.CurrentCulture)
                            End If
                            foundIdentity = True
                            Exit Do
                        Loop While reader.NextResult()

                        ' An Identity of 0 also counts as failure. The insert has already run on
                        ' this connection, so this exception changes only what the caller is told.
                        If Not foundIdentity OrElse result.Identity = 0 Then
                            Throw New InvalidOperationException("لم يرجع جدول الترقيم رقم المستند الجديد.")
                        End If
                    End Using
                End Using

                Return result
            Catch ex As Exception
                ' The Catch drops the cached schema and returns a result with Identity 0, the
                ' message, and UsedAtomicIdentity False.
                If Not String.IsNullOrEmpty(cacheKey) Then
                    RemoveCachedLegacyInsertSchema(cacheKey)
                End If

                result.Identity = 0
                result.ErrorMessage = ex.Message
                result.UsedAtomicIdentity = False
                Return result
            Finally
                If data IsNot Nothing Then
                    data.Dispose()
                End If

                If schema IsNot Nothing Then
                    schema.Dispose()
                End If
            End Try
        End Using
    End Function

    ''' <summary>
    ''' One batch does all the work. It can capture the TreeID values of TblQaid rows whose QaidID
    ''' is 0, then deletes from TblQaid and TblQaidNo the rows tied to this document or having
    ''' QaidID 0 or DocumentID 0. Each delete has its own TRY/CATCH, so one can succeed while the
    ''' other fails, and with no transaction the successful one stays. Error texts are joined with
    ''' CR LF.
    ''' </summary>
    Friend Function ReadOldJournalTreesAndCleanupNewQaid(fatoraId As Long, documentType As Long, captureOldTrees As Boolean) As VelratoJournalCleanupResult
        Dim result As New VelratoJournalCleanupResult()
        ' The column is typed Object so it can hold whatever value sql_variant yields.
        result.OldTrees.Columns.Add("TreeID", GetType(Object))

        Try
            Using con As New SqlConnection(SQLconn.ConnectionString)
                ' The capture runs before the deletes, so the tree ids returned are those of the
                ' QaidID 0 rows the first delete removes.
                Using cmd As New SqlCommand(
                    "SET NOCOUNT ON; " &
                    "DECLARE @silaOldTrees TABLE(TreeID sql_variant NULL); " &
                    "IF @CaptureOldTrees=1 " &
                    "INSERT INTO @silaOldTrees(TreeID) " &
                    "SELECT CONVERT(sql_variant,TreeID) FROM TblQaid WHERE QaidID=0; " &
                    "DECLARE @silaCleanupErrors nvarchar(max)=N''; " &
                    "BEGIN TRY " &
                    "DELETE FROM TblQaid WHERE (DocumentID=@FatoraID AND DocumentType=@DocumentType) OR QaidID=0 OR DocumentID=0; " &
                    "END TRY BEGIN CATCH SET @silaCleanupErrors=@silaCleanupErrors+CASE WHEN LEN(@silaCleanupErrors)=0 THEN N'' ELSE NCHAR(13)+NCHAR(10) END+ERROR_MESSAGE(); END CATCH; " &
                    "BEGIN TRY " &
                    "DELETE FROM TblQaidNo WHERE (DocumentID=@FatoraID AND DocumentType=@DocumentType) OR QaidID=0 OR DocumentID=0; " &
                    "END TRY BEGIN CATCH SET @silaCleanupErrors=@silaCleanupErrors+CASE WHEN LEN(@silaCleanupErrors)=0 THEN N'' ELSE NCHAR(13)+NCHAR(10) END+ERROR_MESSAGE(); END CATCH; " &
                    "SELECT TreeID FROM @silaOldTrees; " &
                    "SELECT @silaCleanupErrors AS CleanupError;", con)
                    cmd.Parameters.Add("@FatoraID", SqlDbType.BigInt).Value = fatoraId
                    cmd.Parameters.Add("@DocumentType", SqlDbType.BigInt).Value = documentType
                    ' With captureOldTrees False the table variable stays empty, but its result
                    ' set is still returned.
                    cmd.Parameters.Add("@CaptureOldTrees", SqlDbType.Bit).Value = captureOldTrees
                    con.Open()

                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        ' Result sets are told apart by their single column name: TreeID may have
                        ' any number of rows, and CleanupError always has exactly one.
                        Do
                            If reader.FieldCount = 1 AndAlso
                                String.Equals(reader.GetName(0), "TreeID", StringComparison.OrdinalIgnoreCase) Then
                                While reader.Read()
                                    result.OldTrees.Rows.Add(New Object() {If(reader.IsDBNull(0), DBNull.Value, reader.GetValue(0))})
                                End While
                            ElseIf reader.FieldCount = 1 AndAlso
                                String.Equals(reader.GetName(0), "CleanupError", StringComparison.OrdinalIgnoreCase) Then
                                If reader.Read() AndAlso Not reader.IsDBNull(0) Then
                                    result.ErrorMessage = Convert.ToString(reader.GetValue(0), CultureInfo.CurrentCulture)
                                End If
                            End If
                        Loop While reader.NextResult()
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Connection or batch failures land here; OldTrees keeps any rows already read.
            result.ErrorMessage = ex.Message
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Same as the three-argument overload with no callback.
    ''' </summary>
    Public Function AddNewRowByTableNameAsync(tableName As String, container As Control) As Task(Of String)
        Return AddNewRowByTableNameAsync(tableName, container, Nothing)
    End Function

    ''' <summary>
    ''' Argument errors throw synchronously; everything else ends in the task's string, "" on
    ''' success or the message. The database work runs on a thread-pool thread.
    ''' </summary>
    Public Function AddNewRowByTableNameAsync(tableName As String, container As Control, committedHeader As Action(Of DataRow)) As Task(Of String)
        If String.IsNullOrWhiteSpace(tableName) Then
            Throw New ArgumentException("Table name is required.", "tableName")
        End If

        If container Is Nothing Then
            Throw New ArgumentNullException("container")
        End If

        Dim invoiceLease As SilaBranchInvoiceLease = Nothing
        If committedHeader IsNot Nothing AndAlso
            TypeOf container Is FrmFatora AndAlso
            String.Equals(tableName, "TblFatora", StringComparison.OrdinalIgnoreCase) Then
            invoiceLease = DirectCast(container, FrmFatora).LeaseForFirstHeader()
        End If
        Dim companyToken As CancellationToken = If(invoiceLease Is Nothing,
            CancellationToken.None,
            SilaCompanyLinkState.TokenFor(SQLconn))

        ' The control values must be read on the UI thread. Without a SynchronizationContext, an
        ' already-completed task carrying a message is returned and no connection is opened.
        Dim syncContext As SynchronizationContext = SynchronizationContext.Current
        If syncContext Is Nothing Then
            Return Task.FromResult("تعذر التقاط قيم الشاشة من خيط الواجهة.")
        End If

        Dim uiThreadId As Integer = Thread.CurrentThread.ManagedThreadId
        Dim connectionString As String = SQLconn.ConnectionString
        ' Cloned cultures are applied to the worker thread before the row is filled, so the worker
        ' uses the same culture as the UI thread.
        Dim currentCulture As CultureInfo = DirectCast(CultureInfo.CurrentCulture.Clone(), CultureInfo)
        Dim currentUICulture As CultureInfo = DirectCast(CultureInfo.CurrentUICulture.Clone(), CultureInfo)

        Return Task.Run(
            Function() As String
                Using con As New SqlConnection(connectionString)
                    con.Open()
                    Using tran As SqlTransaction = con.BeginTransaction()
                        Dim schema As DataTable = Nothing
                        Dim data As DataTable = Nothing
                        Dim committedWitness As DataRow = Nothing

                        Try
                            Dim safeTable As String = NormalizeSqlIdentifierPath(tableName)
                            Dim quotedTable As String = QuoteSqlIdentifierPath(safeTable)
                            ' Unlike the synchronous path, a failure here does not drop the cached
                            ' schema.
                            Dim cacheKey As String = connectionString & vbNullChar & safeTable.ToUpperInvariant()
                            schema = GetCachedLegacyInsertSchema(cacheKey)

                            If schema Is Nothing Then
                                Using schemaCmd As New SqlCommand("SELECT TOP(0) * FROM " & quotedTable, con, tran)
                                    Using reader As SqlDataReader = schemaCmd.ExecuteReader(
                                        CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
                                        schema = reader.GetSchemaTable()
                                    End Using
                                End Using

                                If schema IsNot Nothing AndAlso schema.Rows.Count > 0 Then
                                    CacheLegacyInsertSchema(cacheKey, schema)
                                End If
                            End If

                            If schema Is Nothing OrElse schema.Rows.Count = 0 Then
                                Throw New InvalidOperationException("تعذر قراءة بنية جدول الحفظ.")
                            End If

                            data = CreateLegacyInsertTable(schema)
                            Dim row As DataRow = data.NewRow()

                            Thread.CurrentThread.CurrentCulture = currentCulture
                            Thread.CurrentThread.CurrentUICulture = currentUICulture
                            ' Send blocks the worker until the UI thread has filled the row. A
                            ' caller that blocks the UI thread waiting on this task therefore
                            ' never lets the fill run.
                            syncContext.Send(Sub(state) ApplyLegacyControlValues(row, container, Nothing), Nothing)

                            If invoiceLease IsNot Nothing Then
                                SilaCompanyLinkState.GuardOperation(companyToken)
                                invoiceLease.StageFirstHeader(con, tran, row)
                            End If

                            data.Rows.Add(row)

                            Using command As SqlCommand = CreateLegacyInsertCommand(quotedTable, schema, row, con, tran)
                                command.ExecuteNonQuery()
                            End Using

                            If committedHeader IsNot Nothing Then
                                ' The witness is read inside the transaction, before commit, just
                                ' as in the synchronous path.
                                committedWitness = ReadInvoiceHeaderWitness(con, tran, row)
                            End If

                            SilaCompanyLinkState.GuardOperation(companyToken)
                            tran.Commit()
                            If invoiceLease IsNot Nothing Then
                                invoiceLease.Confirm()
                            End If
                            If committedHeader IsNot Nothing Then
                                ' Post queues the callback on the UI thread without waiting, after
                                ' commit and lease confirmation. Its exceptions arise there, not
                                ' in this task's result.
                                syncContext.Post(Sub(state) committedHeader(DirectCast(state, DataRow)), committedWitness)
                            End If

                            Return ""
                        Catch ex As Exception
                            Try
                                tran.Rollback()
                            Catch
                            End Try

                            Return ex.Message
                        Finally
                            If data IsNot Nothing Then
                                data.Dispose()
                            End If

                            If schema IsNot Nothing Then
                                schema.Dispose()
                            End If
                        End Try
                    End Using
                End Using
            End Function)
    End Function

    Friend Function SavePermissionUserNative(container As Control, company As SilaPermissionCompanyEditStamp, expected As SilaPermissionUserEditStamp, primaryRole As SilaPermissionRoleEditStamp, actorUserNo As Long) As SilaPermissionUserWriteResult
        ' Saving passes the container and primary role with the delete flag False.
        Return ExecutePermissionUserWrite(container, company, expected, primaryRole, actorUserNo, False)
    End Function

    Friend Function DeletePermissionUserNative(company As SilaPermissionCompanyEditStamp, expected As SilaPermissionUserEditStamp, actorUserNo As Long) As SilaPermissionUserWriteResult
        ' Deleting passes Nothing for the container and role, and True for the delete flag.
        Return ExecutePermissionUserWrite(Nothing, company, expected, Nothing, actorUserNo, True)
    End Function
End Class
