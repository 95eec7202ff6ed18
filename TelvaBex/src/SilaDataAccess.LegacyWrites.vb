Imports System.Data.SqlClient

' The legacy row writes of the data access, and the awaited forms of its reads and writes: these run
' the same call on a pool thread, so the form stays responsive while the database answers.
Partial Public Class SilaDataAccess

    ' The cultures of the thread that made this data access; its writes build and parse their SQL
    ' values under them, also on pool threads.
    Private ReadOnly CulterInfo As Globalization.CultureInfo = Globalization.CultureInfo.CurrentCulture
    Private ReadOnly CulterUIInfo As Globalization.CultureInfo = Globalization.CultureInfo.CurrentUICulture

    ' One control's value into the row's column of the same name, by the legacy save rules: Tag
    ' "SKIP_Save" keeps the control out; images go in as JPEG bytes, a combo box tagged "index" as
    ' its selected index, editors as their EditValue,
    ' check boxes as their state, pickers and number boxes as their value, bound combo boxes as
    ' their SelectedValue, other controls as their text. An empty value goes in as DBNull (a blank
    ' text too, unless the column is text).
    Private Sub ApplyLegacyControlValue(row As DataRow, column As DataColumn, control As Windows.Forms.Control)
        If String.Equals(Convert.ToString(control.Tag, Globalization.CultureInfo.InvariantCulture), "SKIP_Save", StringComparison.Ordinal) Then Return
        Dim value As Object
        If TypeOf control Is Windows.Forms.PictureBox OrElse TypeOf control Is DevExpress.XtraEditors.PictureEdit Then
            value = EncyrptImge(control)
        ElseIf String.Equals(Convert.ToString(control.Tag, Globalization.CultureInfo.InvariantCulture), "index", StringComparison.Ordinal) AndAlso TypeOf control Is DevExpress.XtraEditors.ComboBoxEdit Then
            value = CType(control, DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex
        ElseIf TypeOf control Is DevExpress.XtraEditors.BaseEdit Then
            value = CType(control, DevExpress.XtraEditors.BaseEdit).EditValue
        ElseIf TypeOf control Is Windows.Forms.CheckBox Then
            value = CType(control, Windows.Forms.CheckBox).Checked
        ElseIf TypeOf control Is Windows.Forms.DateTimePicker Then
            value = CType(control, Windows.Forms.DateTimePicker).Value
        ElseIf TypeOf control Is Windows.Forms.NumericUpDown Then
            value = CType(control, Windows.Forms.NumericUpDown).Value
        ElseIf TypeOf control Is Windows.Forms.ComboBox AndAlso CType(control, Windows.Forms.ComboBox).ValueMember <> "" Then
            value = CType(control, Windows.Forms.ComboBox).SelectedValue
        Else
            value = control.Text
        End If
        If value IsNot Nothing AndAlso Not TypeOf value Is IConvertible AndAlso Not TypeOf value Is Byte() Then value = value.ToString()
        If value Is Nothing OrElse (TypeOf value Is String AndAlso column.DataType IsNot GetType(String) AndAlso CStr(value).Trim() = "") Then value = DBNull.Value
        ' A flag box holds "0"/"1"; a bit column takes it as a number (not 0 is true).
        If column.DataType Is GetType(Boolean) AndAlso TypeOf value Is String AndAlso IsNumeric(value) Then value = CDec(value) <> 0
        row(column) = value
    End Sub

    ' One new row of the table, filled by fill on the calling thread (AddFieldRowAsync and
    ' AddNewRowAsync call it on a pool thread), in one transaction: an invoice line goes through the
    ' guarded line insert, any other row through the plain insert. "" means saved; otherwise the
    ' failure text, and the cached schema is dropped so the next insert reads it again.
    Friend Overloads Function AddNewRow(tableName As String, fill As Action(Of DataRow)) As String
        Dim safeTable = NormalizeSqlIdentifierPath(tableName)
        Dim quotedTable = QuoteSqlIdentifierPath(safeTable)
        Dim cacheKey = SQLconn.ConnectionString & vbNullChar & safeTable.ToUpperInvariant()
        Try
            Dim schema = GetCachedLegacyInsertSchema(safeTable, Threading.CancellationToken.None)
            If schema Is Nothing OrElse schema.Rows.Count = 0 Then Throw New InvalidOperationException("تعذر قراءة بنية جدول الحفظ.")
            Using conn As New SqlConnection(SQLconn.ConnectionString)
                conn.Open()
                Using table = CreateLegacyInsertTable(schema), transaction = conn.BeginTransaction()
                    Dim row = table.NewRow()
                    fill(row)
                    table.Rows.Add(row)
                    If Not String.Equals(safeTable.Split("."c).Last(), "TblFatoraHaraka", StringComparison.OrdinalIgnoreCase) OrElse
                       Not TryInsertInvoiceLineWithGuard(quotedTable, schema, row, conn, transaction) Then
                        Using command = CreateLegacyInsertCommand(quotedTable, schema, row, conn, transaction)
                            command.ExecuteNonQuery()
                        End Using
                    End If
                    transaction.Commit()
                End Using
            End Using
            Return ""
        Catch ex As Exception
            RemoveCachedLegacyInsertSchema(cacheKey)
            Return ex.Message
        End Try
    End Function

    ' The invoice-line batch: every row, a legacy "Field=value, ..." list, goes into TblFatoraHaraka
    ' in one transaction through the guarded line insert, so one refused or failed line leaves none
    ' saved. A row naming another invoice or sheet is refused. "" means saved; otherwise the failure
    ' text, and the cached schema is dropped so the next batch reads it again.
    Friend Function InsertInvoiceLineRows(rows As IEnumerable(Of String), invoice As Long, sheet As Long) As String
        Dim tableName = NormalizeSqlIdentifierPath("TblFatoraHaraka")
        Dim quotedTable = QuoteSqlIdentifierPath(tableName)
        Dim cacheKey = SQLconn.ConnectionString & vbNullChar & tableName.ToUpperInvariant()
        Try
            Dim schema = GetCachedLegacyInsertSchema(tableName, Threading.CancellationToken.None)
            If schema Is Nothing OrElse schema.Rows.Count = 0 Then Throw New InvalidOperationException("تعذر قراءة بنية جدول الحفظ.")
            Using conn As New SqlConnection(SQLconn.ConnectionString)
                conn.Open()
                Using table = CreateLegacyInsertTable(schema), transaction = conn.BeginTransaction()
                    For Each text As String In rows
                        Dim row = table.NewRow()
                        ApplyFieldValues(row, ParseLegacyFieldValues(text))
                        table.Rows.Add(row)
                        If row.IsNull("FatoraID") OrElse row.IsNull("DocumentType") OrElse
                           Convert.ToInt64(row("FatoraID"), Globalization.CultureInfo.InvariantCulture) <> invoice OrElse
                           Convert.ToInt64(row("DocumentType"), Globalization.CultureInfo.InvariantCulture) <> sheet Then Return "FATORA_ID_MISMATCH"
                        If Not TryInsertInvoiceLineWithGuard(quotedTable, schema, row, conn, transaction) Then
                            Using command = CreateLegacyInsertCommand(quotedTable, schema, row, conn, transaction)
                                command.ExecuteNonQuery()
                            End Using
                        End If
                    Next
                    transaction.Commit()
                End Using
            End Using
            Return ""
        Catch ex As Exception
            RemoveCachedLegacyInsertSchema(cacheKey)
            Return ex.Message
        End Try
    End Function

    Public Function GetDataTableAsync(ByVal query As String) As Task(Of DataTable)
        Return Task.Run(Function() GetDataTable(query))
    End Function

    Public Function SqlCommandAsync(ByVal query As String) As Task(Of String)
        Return Task.Run(Function() SqlCommand(query))
    End Function

    Public Function CheckRecordExsistAsync(ByVal query As String) As Task(Of Boolean)
        Return Task.Run(Function() CheckRecordExsist(query))
    End Function

    ' The awaited form of GetItemRatiosRefreshForInvoice on this connection; the flag leaves out the
    ' marble service lines, as that read does.
    Public Function RefreshInvoiceItemRatiosAsync(ByVal invoiceID As Long, ByVal sheetID As Long, ByVal excludeMarbleServices As Boolean) As Task(Of VelratoInvoiceItemRatioRefreshResult)
        Dim connectionString As String = SQLconn.ConnectionString
        Return Task.Run(Function() GetItemRatiosRefreshForInvoice(connectionString, invoiceID, sheetID, excludeMarbleServices))
    End Function

    ' The fields are copied before the work leaves the caller's thread.
    Public Function UpdateFieldRowAsync(ByVal tableName As String, ByVal criteriaName As String, ByVal criteriaValue As String, ByVal values As IEnumerable(Of KeyValuePair(Of String, Object))) As Task(Of String)
        Dim captured = PrivaFen.MainLibalary.EvnolorLibalary.SnapshotFieldValues(values)
        Return Task.Run(Function() UpdateFieldRow(tableName, criteriaName, criteriaValue, captured))
    End Function

    ' The awaited form of UpdateRowByQueryCached: the row is read and written on a pool thread, and
    ' the form's values are copied into it on the caller's thread, where its controls live. A blank
    ' cache key builds the update command afresh.
    Public Async Function UpdateRowByQueryAsync(ByVal queryString As String, ByVal container As Control, ByVal metadataCacheKey As String) As Task(Of String)
        If String.IsNullOrWhiteSpace(queryString) Then Throw New ArgumentException("Query is required.", "queryString")
        If container Is Nothing Then Throw New ArgumentNullException("container")
        Dim connectionString As String = SQLconn.ConnectionString
        Dim cacheKey As String = If(String.IsNullOrWhiteSpace(metadataCacheKey), Nothing, connectionString & vbNullChar & metadataCacheKey.Trim().ToUpperInvariant())
        Try
            Dim table As DataTable = Await Task.Run(Function()
                                                        Dim read As New DataTable()
                                                        Using adapter As New SqlDataAdapter(queryString, connectionString)
                                                            adapter.Fill(read)
                                                        End Using
                                                        Return read
                                                    End Function)
            Using table
                If table.Rows.Count = 0 Then Return "عذراً... هذا السجل غير موجود"
                ApplyLegacyControlValues(table.Rows(0), container, Nothing)
                Using changes As DataTable = table.GetChanges(DataRowState.Modified)
                    If changes Is Nothing Then Return ""
                End Using
                Await Task.Run(Sub()
                                   Using connection As New SqlConnection(connectionString)
                                       connection.Open()
                                       Using adapter As New SqlDataAdapter(queryString, connection)
                                           Dim updateCommand As System.Data.SqlClient.SqlCommand = If(cacheKey Is Nothing, Nothing, GetCachedLegacyUpdateCommand(cacheKey))
                                           If updateCommand Is Nothing Then
                                               Using builder As New SqlCommandBuilder(adapter)
                                                   updateCommand = builder.GetUpdateCommand()
                                                   If cacheKey IsNot Nothing Then CacheLegacyUpdateCommand(cacheKey, updateCommand)
                                               End Using
                                           End If
                                           Using updateCommand
                                               updateCommand.Connection = connection
                                               adapter.UpdateCommand = updateCommand
                                               adapter.Update(table)
                                           End Using
                                       End Using
                                   End Using
                               End Sub)
            End Using
            Return ""
        Catch ex As Exception
            ' A failure evicts the cached command, so the next call rebuilds it.
            If cacheKey IsNot Nothing Then RemoveCachedLegacyUpdateCommand(cacheKey)
            Return ex.Message
        End Try
    End Function

    ' One table per query, in the order given, read over one connection of its own.
    Public Function GetDataSet(ByVal connectionString As String, ByVal queries As IEnumerable(Of String)) As DataSet
        Dim result As New DataSet()
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            For Each query As String In queries
                Using adapter As New SqlDataAdapter(query, connection)
                    adapter.SelectCommand.CommandTimeout = 0
                    Dim table As New DataTable()
                    adapter.Fill(table)
                    result.Tables.Add(table)
                End Using
            Next
        End Using
        Return result
    End Function

    ' Inserts a row holding only its SaveUser and reads back the identity that insert made, in one
    ' statement, so no other user's row can be taken for it. A failure comes back as the message.
    Public Function AddIdentityRowAsync(ByVal tableName As String, ByVal identityColumn As String, ByVal saveUser As Long) As Task(Of VelratoIdentityInsertResult)
        If SilaCompanyLinkState.Blocks(SQLconn) Then
            Return Task.FromResult(New VelratoIdentityInsertResult() With {.Identity = 0L, .ErrorMessage = "انقطع الاتصال بالشركة. اضغط على سطر الحالة للعمل على الفرع.", .UsedAtomicIdentity = False})
        End If
        Dim connectionString As String = SQLconn.ConnectionString
        Return Task.Run(Function()
                            Try
                                Using connection As New SqlConnection(connectionString),
                                      command As New System.Data.SqlClient.SqlCommand("INSERT INTO " & tableName & " (SaveUser) VALUES (@SaveUser); SELECT CAST(SCOPE_IDENTITY() AS bigint) AS [" & identityColumn & "]", connection)
                                    command.Parameters.AddWithValue("@SaveUser", saveUser)
                                    connection.Open()
                                    Dim identity As Object = command.ExecuteScalar()
                                    Return New VelratoIdentityInsertResult() With {.Identity = If(identity Is Nothing OrElse IsDBNull(identity), 0L, CLng(identity)), .ErrorMessage = "", .UsedAtomicIdentity = True}
                                End Using
                            Catch ex As Exception
                                Return New VelratoIdentityInsertResult() With {.Identity = 0L, .ErrorMessage = ex.Message, .UsedAtomicIdentity = False}
                            End Try
                        End Function)
    End Function

    Public Sub Msg(ByVal message As String, ByVal title As String)
        DevExpress.XtraEditors.XtraMessageBox.Show(message, title)
    End Sub

    ' The warming form of GetCachedLegacyInsertSchema: a table's insert schema not yet cached is read
    ' and cached under the same key the inserts use; a failed read reaches the caller.
    Private Function GetCachedLegacyInsertSchema(ByVal tableName As String, ByVal cancellationToken As Threading.CancellationToken) As DataTable
        cancellationToken.ThrowIfCancellationRequested()
        Dim connectionString As String = SQLconn.ConnectionString
        Dim cacheKey As String = connectionString & vbNullChar & tableName.ToUpperInvariant()
        Dim schema As DataTable = GetCachedLegacyInsertSchema(cacheKey)
        If schema IsNot Nothing Then Return schema
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            Using command As New SqlClient.SqlCommand("SELECT TOP(0) * FROM " & QuoteSqlIdentifierPath(tableName), conn)
                Using reader = command.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
                    schema = reader.GetSchemaTable()
                End Using
            End Using
        End Using
        If schema IsNot Nothing AndAlso schema.Rows.Count > 0 Then CacheLegacyInsertSchema(cacheKey, schema)
        Return schema
    End Function

    ' Runs one operation and puts the calling thread's culture and UI culture back afterwards,
    ' whatever the operation set them to or however it ended.
    Protected Function CaptureCurrentCultureOperation(Of T)(operation As Func(Of T)) As T
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Dim uiCulture = Threading.Thread.CurrentThread.CurrentUICulture
        Try
            Return operation()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
            Threading.Thread.CurrentThread.CurrentUICulture = uiCulture
        End Try
    End Function

    ' Gives every still-empty column of a new insert row the empty value of its type (0, False, an
    ' empty text, the current time for dates), so the insert that lists every column sends no
    ' NULL where the table has none. Other types (bytes, ids) stay DBNull.
    Private Shared Sub InsertNewDefaultValue(row As DataRow)
        For Each column As DataColumn In row.Table.Columns
            If Not row.IsNull(column) Then Continue For
            Select Case Type.GetTypeCode(column.DataType)
                Case TypeCode.Boolean : row(column) = False
                Case TypeCode.String : row(column) = String.Empty
                Case TypeCode.DateTime : row(column) = DateTime.Now
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32,
                     TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                    row(column) = Convert.ChangeType(0, column.DataType, Globalization.CultureInfo.InvariantCulture)
            End Select
        Next
    End Sub
    ' Builds a parameterised UPDATE of table from values, keyed by keyColumns (the first takes
    ' fatoraId, the second companyId) and by the column that extraParameter names after "@row"
    ' (@rowDocumentType keys DocumentType). Only values of the table's writable columns are set, and
    ' a key column never is. A value that is a SqlParameter (see AddFixedIntegerValues) keeps its
    ' type; the others take their column's. The command holds its own closed connection to
    ' connectionString. Nothing when the table is not in the database or no value is a writable
    ' column of it.
    Friend Shared Function CreateLegacyUpdateCommand(table As String, values As IDictionary(Of String, Object),
                                                     fatoraId As Object, companyId As Object, connectionString As String,
                                                     keyColumns As String(), extraParameter As SqlParameter) As SilaLegacyUpdateCommand
        If keyColumns Is Nothing OrElse keyColumns.Length <> 2 Then Throw New ArgumentException("Two key columns are required.", "keyColumns")
        If extraParameter Is Nothing OrElse Not extraParameter.ParameterName.StartsWith("@row", StringComparison.Ordinal) Then _
            Throw New ArgumentException("The extra key parameter is named @row and its column.", "extraParameter")
        Dim quotedTable = QuoteTableName(table)
        Dim schema As DataTable
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using exists As New SqlCommand("SELECT OBJECT_ID(@table,N'U')", connection)
                exists.Parameters.Add("@table", SqlDbType.NVarChar, 776).Value = quotedTable
                If Convert.IsDBNull(exists.ExecuteScalar()) Then Return Nothing
            End Using
            Using schemaCommand As New SqlCommand("SELECT TOP(0) * FROM " & quotedTable, connection)
                Using reader = schemaCommand.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
                    schema = reader.GetSchemaTable()
                End Using
            End Using
        End Using
        Dim keys As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {keyColumns(0), fatoraId}, {keyColumns(1), companyId}, {extraParameter.ParameterName.Substring(4), extraParameter}}
        Dim assignments As New List(Of String)
        Dim conditions As New List(Of String)
        Dim command As New SqlCommand()
        For Each columnRow As DataRow In schema.Rows
            Dim columnName = CStr(columnRow("ColumnName"))
            Dim quotedColumn = "[" & columnName.Replace("]", "]]") & "]"
            Dim value As Object = Nothing
            If keys.TryGetValue(columnName, value) Then
                Dim keyParameter = TryCast(value, SqlParameter)
                If keyParameter Is Nothing Then
                    keyParameter = command.Parameters.Add("@key" & conditions.Count.ToString(Globalization.CultureInfo.InvariantCulture),
                        CType(Convert.ToInt32(columnRow("ProviderType"), Globalization.CultureInfo.InvariantCulture), SqlDbType))
                    ApplyLegacyParameterShape(keyParameter, columnRow)
                    keyParameter.Value = If(value, DBNull.Value)
                Else
                    command.Parameters.Add(keyParameter)
                End If
                ' A key may be NULL (a header saved without a CompanyID): it matches NULL.
                conditions.Add("(" & quotedColumn & "=" & keyParameter.ParameterName & " OR " & quotedColumn & " IS NULL AND " & keyParameter.ParameterName & " IS NULL)")
                keys.Remove(columnName)
            ElseIf values.TryGetValue(columnName, value) AndAlso
                   Not (SchemaBoolean(columnRow, "IsIdentity") OrElse SchemaBoolean(columnRow, "IsAutoIncrement") OrElse
                        SchemaBoolean(columnRow, "IsReadOnly") OrElse SchemaBoolean(columnRow, "IsRowVersion")) Then
                Dim name = "@p" & assignments.Count.ToString(Globalization.CultureInfo.InvariantCulture)
                Dim typed = TryCast(value, SqlParameter)
                Dim parameter As SqlParameter
                If typed Is Nothing Then
                    parameter = command.Parameters.Add(name,
                        CType(Convert.ToInt32(columnRow("ProviderType"), Globalization.CultureInfo.InvariantCulture), SqlDbType))
                    ApplyLegacyParameterShape(parameter, columnRow)
                Else
                    parameter = command.Parameters.Add(name, typed.SqlDbType)
                    value = typed.Value
                End If
                parameter.Value = If(value, DBNull.Value)
                assignments.Add(quotedColumn & "=" & name)
            End If
        Next
        ' A table without one of the key columns cannot be keyed, and is refused rather than updated whole.
        If keys.Count > 0 Then
            command.Dispose()
            Throw New InvalidOperationException("لا يحتوي جدول الحفظ على حقول المفتاح.")
        End If
        If assignments.Count = 0 Then
            command.Dispose()
            Return Nothing
        End If
        command.CommandText = "UPDATE " & quotedTable & " SET " & String.Join(",", assignments) &
                              " WHERE " & String.Join(" AND ", conditions)
        command.Connection = New SqlConnection(connectionString)
        Return New SilaLegacyUpdateCommand(command)
    End Function

    ' Runs commands in order in one serializable transaction of its own, once the header row of
    ' rollbackRow (FatoraID, CompanyID, DocumentType), read with update locks, still equals
    ' rollbackRow (SilaInvoiceDraftTools.RequireOriginalHeader). On a form that IsLegacyTable names,
    ' a header with a ManufacturingBatchVersion above 0 is written inside the batch writer scope, as
    ' the other writes to such a header are. beforeCommit, when given, runs last in the
    ' transaction. After the commit rollbackRow holds the committed header, so a following call
    ' compares against it, and committedHeader gets a copy of that row. Any failure rolls back and
    ' returns False.
    Friend Shared Function RunTransaction(rollbackRow As DataTable, fatoraId As Object, companyId As Object,
                                          commands As List(Of SqlCommand), beforeCommit As Action(Of SqlConnection, SqlTransaction),
                                          connectionString As String, baseType As Integer,
                                          committedHeader As Action(Of DataRow)) As Boolean
        If rollbackRow Is Nothing OrElse rollbackRow.Rows.Count <> 1 Then Return False
        Dim saved As DataRow
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    Try
                        Dim current As New DataTable()
                        Using read As New SqlCommand(
                            "SELECT * FROM dbo.TblFatora WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@invoice AND (CompanyID=@company OR CompanyID IS NULL AND @company IS NULL) AND DocumentType=@sheet",
                            connection, transaction)
                            read.Parameters.AddWithValue("@invoice", If(fatoraId, DBNull.Value))
                            read.Parameters.AddWithValue("@company", If(companyId, DBNull.Value))
                            read.Parameters.AddWithValue("@sheet", rollbackRow.Rows(0)("DocumentType"))
                            Using adapter As New SqlDataAdapter(read)
                                adapter.Fill(current)
                            End Using
                        End Using
                        If current.Rows.Count <> 1 Then Throw New DBConcurrencyException("أعد تحميل المستند قبل الحفظ.")
                        SilaInvoiceDraftTools.RequireOriginalHeader(rollbackRow.Rows(0), current.Rows(0))
                        Dim batchWriter As IDisposable = Nothing
                        Try
                            If SilaManufacturingBatchService.IsLegacyTable(baseType) AndAlso
                               current.Columns.Contains("ManufacturingBatchVersion") AndAlso
                               Not current.Rows(0).IsNull("ManufacturingBatchVersion") AndAlso
                               Convert.ToInt64(current.Rows(0)("ManufacturingBatchVersion"), Globalization.CultureInfo.InvariantCulture) > 0 AndAlso
                               SilaManufacturingBatchService.SchemaAvailable(connection, transaction) Then
                                batchWriter = SilaManufacturingBatchService.EnterBatchWriter(connection, transaction)
                            End If
                            For Each command As SqlCommand In commands
                                command.Connection = connection
                                command.Transaction = transaction
                                command.ExecuteNonQuery()
                            Next
                            If beforeCommit IsNot Nothing Then beforeCommit(connection, transaction)
                        Finally
                            If batchWriter IsNot Nothing Then batchWriter.Dispose()
                        End Try
                        saved = ReadInvoiceHeaderWitness(connection, transaction, current.Rows(0))
                        transaction.Commit()
                    Catch
                        Try : transaction.Rollback() : Catch : End Try
                        Throw
                    End Try
                End Using
            End Using
        Catch ex As Exception
            Return False
        End Try
        rollbackRow.Clear()
        rollbackRow.ImportRow(saved)
        If committedHeader IsNot Nothing Then committedHeader(saved)
        Return True
    End Function

    ' Reads the batch columns that the manufacturing batch commands set on the header
    ' (ManufacturingBatchVersion, ExpenseAllocationMode) back into original, for those it has writable.
    Friend Shared Sub ReloadCommandDeclaredBatchVersionColumns(original As DataRow, connectionString As String)
        Dim columns = {"ManufacturingBatchVersion", "ExpenseAllocationMode"}.
            Where(Function(name) original.Table.Columns.Contains(name) AndAlso Not original.Table.Columns(name).ReadOnly).ToArray()
        If columns.Length = 0 Then Return
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlCommand("SELECT " & String.Join(",", columns) &
                                            " FROM dbo.TblFatora WHERE FatoraID=@invoice AND DocumentType=@sheet", connection)
                command.Parameters.AddWithValue("@invoice", original("FatoraID"))
                command.Parameters.AddWithValue("@sheet", original("DocumentType"))
                Using reader = command.ExecuteReader()
                    If Not reader.Read() Then Return
                    For i = 0 To columns.Length - 1
                        original(columns(i)) = reader.GetValue(i)
                    Next
                End Using
            End Using
        End Using
    End Sub
End Class
