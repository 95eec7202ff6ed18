' Generates and runs SQL for saving documents. It builds parameterized INSERT text from a
' SqlClient schema table, and it copies form control values into DataRows by matching control
' names to column names. It then turns invoice and journal headers into detached rows or
' name-to-value dictionaries. InsertPurchaseMovementCheckpoint inserts one movement row inside the
' caller's transaction and then recomputes the header totals into the request. The header update
' path reads the controls first, then runs the update and any line-fix statements in one
' transaction against a snapshot of the original row. The connection overloads and SqlCommand
' switch to a cloud connection whenever SilaCloudRuntime.IsOnline is true.
Imports System.Data.SqlClient

Partial Public Class SilaDataAccess
    Inherits PrivaFen.MainLibalary.EvnolorLibalary

    Friend Shared Function AppendLegacyInsert(command As SqlCommand,
                                              quotedTable As String,
                                              schemaRows As DataTable,
                                              row As DataRow,
                                              parameterPrefix As String,
                                              columnExpressions As IDictionary(Of String, String)) As String
        Dim fields As New List(Of String)
        Dim values As New List(Of String)

        ' The empty filter selects every schema row, and sorting by ColumnOrdinal keeps the field
        ' list in table order.
        For Each columnRow As DataRow In schemaRows.Select("", "ColumnOrdinal ASC")
            ' The server generates identity, auto-increment, read-only and rowversion columns, so
            ' they get no field. SchemaBoolean counts a missing or null flag as False.
            If SchemaBoolean(columnRow, "IsIdentity") OrElse
               SchemaBoolean(columnRow, "IsAutoIncrement") OrElse
               SchemaBoolean(columnRow, "IsReadOnly") OrElse
               SchemaBoolean(columnRow, "IsRowVersion") Then
                Continue For
            End If

            Dim columnName = CStr(columnRow("ColumnName"))
            ' Only the field list gets the quoted name; the raw name is the key for
            ' columnExpressions and row.
            fields.Add(QuoteSqlIdentifierPath(columnName))

            Dim expression As String = Nothing
            If columnExpressions IsNot Nothing AndAlso
               columnExpressions.TryGetValue(columnName, expression) Then
                values.Add(expression)
            Else
                Dim parameterName = parameterPrefix & values.Count.ToString(System.Globalization.CultureInfo.InvariantCulture)
                values.Add(parameterName)

                ' In a SqlClient schema table, ProviderType holds the integer value of the
                ' column's SqlDbType.
                Dim sqlType = CType(Convert.ToInt32(columnRow("ProviderType"),
                                                    System.Globalization.CultureInfo.InvariantCulture),
                                    SqlDbType)
                Dim parameter = command.Parameters.Add(parameterName, sqlType)
                ApplyLegacyParameterShape(parameter, columnRow)
                ' The row must have a column with this exact name or the indexer throws; DBNull
                ' values are passed through unchanged.
                parameter.Value = row(columnName)
            End If
        Next

        ' If every column was skipped, this throws rather than return an INSERT with empty field
        ' and value lists.
        If fields.Count = 0 Then
            Throw New InvalidOperationException(
                "لا يحتوي جدول الحفظ على حقول قابلة للإدراج.")
        End If

        Return "INSERT INTO " & quotedTable & " (" &
               String.Join(",", fields) & ") VALUES (" &
               String.Join(",", values) & ")"
    End Function


    Friend Shared Function NewLegacyInsertTable(schemaRows As DataTable) As DataTable
        Return CreateLegacyInsertTable(schemaRows)
    End Function

    Friend Shared Sub ApplyLegacyFieldValues(
        row As DataRow,
        fieldAndValue As String
    )
        ApplyLegacyFieldAndValuePairs(row, fieldAndValue)
    End Sub

    Friend Shared Function QuoteTableName(
        tableName As String
    ) As String
        Return QuoteSqlIdentifierPath(
            NormalizeSqlIdentifierPath(tableName))
    End Function

    ''' <summary>
    ''' Instance entry to ApplyLegacyControlValues; columns named in setLater are left for the
    ''' caller to fill afterwards.
    ''' </summary>
    Friend Sub ApplyFormValuesToRow(
        row As DataRow,
        container As Control,
        setLater As ICollection(Of String)
    )
        ApplyLegacyControlValues(row, container, setLater)
    End Sub

    ''' <summary>
    ''' Sets null allocation and flag columns to zero, but only for the two named tables. Brackets
    ''' are stripped and the last dot segment is kept, so "[dbo].[TblFatora]" matches "TblFatora" in
    ''' any case; other tables return unchanged.
    ''' </summary>
    Friend Shared Sub ApplyInvoiceInsertDefaults(
            tableName As String,
            row As DataRow)
        If row Is Nothing Then Throw New ArgumentNullException("row")

        Dim baseName = System.Linq.Enumerable.Last(Of String)(
            tableName.Replace("[", "").Replace("]", "").Split("."c))
        Dim columns As String()
        If String.Equals(baseName, "TblFatora",
                         StringComparison.OrdinalIgnoreCase) Then
            columns = {"ExpenseAllocationMode",
                       "ManufacturingBatchVersion",
                       "HasMarbleDetails"}
        ElseIf String.Equals(baseName, "TblFatoraHaraka",
                             StringComparison.OrdinalIgnoreCase) Then
            columns = {"CostAllocationPercent", "ExpenseAllocated"}
        Else
            Return
        End If
        For Each columnName In columns
            ' Only a column that exists and is null is set, so values already in the row are kept
            ' and a missing column is skipped without error.
            If row.Table.Columns.Contains(columnName) AndAlso
               row.IsNull(columnName) Then
                row(columnName) = 0
            End If
        Next
    End Sub

    ''' <summary>
    ''' Inserts one purchase movement row with the caller's open connection and transaction, then
    ''' rewrites the total, discount, net and payment fields in request.HeaderValues. It does not
    ''' commit, so the new row and the totals read back stay inside that transaction.
    ''' </summary>
    Friend Shared Sub InsertPurchaseMovementCheckpoint(
        connection As SqlConnection, transaction As SqlTransaction,
        request As SilaInvoicePostingRequest)
        Dim schema As DataTable
        ' TOP(0) with SchemaOnly and KeyInfo returns only column metadata, including the identity
        ' and read-only flags that the insert builder skips on.
        Using selectCommand As New SqlCommand(
            "SELECT TOP(0) * FROM dbo.TblFatoraHaraka", connection, transaction)
            Using schemaReader = selectCommand.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
                schema = schemaReader.GetSchemaTable()
            End Using
        End Using
        Using schema
            Using movement = CreateLegacyInsertTable(schema)
                Dim row = movement.NewRow()
                ' Structured PurchaseItemFields take precedence; the text form in
                ' PurchaseItemValues is parsed only when they are absent.
                If request.PurchaseItemFields IsNot Nothing Then
                    PrivaFen.MainLibalary.EvnolorLibalary.ApplyFieldValues(
                        row, request.PurchaseItemFields)
                Else
                    ApplyLegacyFieldAndValuePairs(row, request.PurchaseItemValues)
                End If
                ' Both keys must be non-null and equal the request's FatoraID and SheetID.
                ' Otherwise the method throws before anything is written, so a movement cannot
                ' attach to another invoice.
                If row.IsNull("FatoraID") OrElse row.IsNull("DocumentType") OrElse
                   Convert.ToInt64(row("FatoraID")) <> request.FatoraID OrElse
                   Convert.ToInt64(row("DocumentType")) <> request.SheetID Then _
                    Throw New InvalidOperationException(
                        "حركة الصنف لا تخص الفاتورة الجاري حفظها.")
                ' A non-blank HospitalInfo rejects the row. The Contains check lets tables without
                ' that column pass.
                If row.Table.Columns.Contains("HospitalInfo") AndAlso
                   Not row.IsNull("HospitalInfo") AndAlso
                   Convert.ToString(row("HospitalInfo")).Trim() <> "" Then _
                    Throw New InvalidOperationException(
                        "حركة الخدمة لا تخص فاتورة المشتريات.")
                Using insertCommand = CreateLegacyInsertCommand(
                    "dbo.TblFatoraHaraka", schema, row, connection, transaction)
                    insertCommand.ExecuteNonQuery()
                End Using
            End Using
        End Using

        ' The sum is read after the insert in the same transaction, so the new row counts. Rows
        ' with HideRow set are excluded, and ISNULL gives 0 when no rows match.
        Using totalCommand As New SqlCommand(
            "SELECT ISNULL(SUM([Sum]),0),ISNULL(SUM(COALESCE(InventoryCostTotal,ItemCost*Kmia)),0) FROM dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet AND ISNULL(HideRow,0)=0",
            connection, transaction)
            totalCommand.Parameters.Add("@invoice", SqlDbType.BigInt).Value = request.FatoraID
            totalCommand.Parameters.Add("@sheet", SqlDbType.BigInt).Value = request.SheetID
            Using totals = totalCommand.ExecuteReader()
                ' An aggregate query without GROUP BY returns exactly one row, so Read always
                ' finds one.
                totals.Read()
                Dim purchaseTotal = Decimal.Round(
                    Convert.ToDecimal(totals(0)), 3, MidpointRounding.AwayFromZero)
                Dim purchaseDiscount As Decimal = 0
                ' The starting discount is the header value, parsed with the current culture, when
                ' it is present and not null or DBNull.
                If request.HeaderValues.ContainsKey("CurrFatoraAlkhasm") AndAlso
                   request.HeaderValues("CurrFatoraAlkhasm") IsNot Nothing AndAlso
                   request.HeaderValues("CurrFatoraAlkhasm") IsNot DBNull.Value Then _
                    purchaseDiscount = Convert.ToDecimal(
                        request.HeaderValues("CurrFatoraAlkhasm"),
                        System.Globalization.CultureInfo.CurrentCulture)
                ' A non-zero percentage replaces the header discount and is rounded to whole units
                ' with banker's rounding. For example, 5% of 250 is 12.5, which becomes 12, while
                ' 7.5% of 250 is 18.75, which becomes 19.
                If request.PurchaseItemDiscountPercent <> 0D Then _
                    purchaseDiscount = Decimal.Round(
                        request.PurchaseItemDiscountPercent * purchaseTotal /
                        100D, 0, MidpointRounding.ToEven)
                purchaseDiscount = Decimal.Round(purchaseDiscount, 3,
                                                 MidpointRounding.AwayFromZero)
                ' CurrSarf must be present in HeaderValues or the indexer throws. Each Fatora*
                ' value is the matching Curr value times this rate, rounded to three places: total
                ' 250, discount 12 and rate 1.5 give 375, 18 and 357.
                Dim currencyRate = Convert.ToDecimal(
                    request.HeaderValues("CurrSarf"),
                    System.Globalization.CultureInfo.CurrentCulture)
                request.HeaderValues("CurrFatoraTotal") = purchaseTotal
                request.HeaderValues("CurrFatoraAlkhasm") = purchaseDiscount
                request.HeaderValues("CurrFatoraAlsafy") = purchaseTotal - purchaseDiscount
                request.HeaderValues("FatoraTotal") =
                    Decimal.Round(purchaseTotal * currencyRate, 3,
                                  MidpointRounding.AwayFromZero)
                request.HeaderValues("FatoraAlkhasm") =
                    Decimal.Round(purchaseDiscount * currencyRate, 3,
                                  MidpointRounding.AwayFromZero)
                request.HeaderValues("FatoraAlsafy") =
                    Decimal.Round((purchaseTotal - purchaseDiscount) *
                                  currencyRate, 3,
                                  MidpointRounding.AwayFromZero)
            End Using
        End Using

        ' The paid and remaining fields of both value sets are reset to zero whatever they held
        ' before.
        For Each zeroField In {"CurrFatoraAlmadfo", "CurrFatoraAlmadfoCard",
                               "CurrFatoraAlbaqy", "FatoraAlmadfo",
                               "FatoraAlmadfoCard", "FatoraAlbaqy"}
            request.HeaderValues(zeroField) = 0D
        Next
    End Sub

    ''' <summary>
    ''' Copies size, precision and scale from the schema row onto the parameter. A null schema value
    ''' leaves that property at its default.
    ''' </summary>
    Private Shared Sub ApplyLegacyParameterShape(
        parameter As SqlParameter,
        schemaRow As DataRow)

        If Not schemaRow.IsNull("ColumnSize") Then
            Dim size = Convert.ToInt64(
                schemaRow("ColumnSize"),
                System.Globalization.CultureInfo.InvariantCulture)

            ' Lengths above 8000 become -1, which SqlClient treats as a max-length type. For
            ' example, 50 stays 50 and 2147483647 becomes -1; zero or negative sizes are not
            ' applied.
            If size > 0 Then
                parameter.Size = If(size > Integer.MaxValue OrElse size > 8000,
                    -1, CInt(size))
            End If
        End If

        If Not schemaRow.IsNull("NumericPrecision") Then
            Dim numericPrecision = Convert.ToInt32(
                schemaRow("NumericPrecision"),
                System.Globalization.CultureInfo.InvariantCulture)

            ' Only precisions from 0 to 254 are applied; anything else leaves the parameter's
            ' precision unchanged.
            If numericPrecision >= 0 AndAlso
               numericPrecision <= Byte.MaxValue AndAlso
               numericPrecision <> Byte.MaxValue Then
                parameter.Precision = CByte(numericPrecision)
            End If
        End If

        If Not schemaRow.IsNull("NumericScale") Then
            Dim numericScale = Convert.ToInt32(
                schemaRow("NumericScale"),
                System.Globalization.CultureInfo.InvariantCulture)

            ' Same range rule as precision: only a scale from 0 to 254 is applied.
            If numericScale >= 0 AndAlso
               numericScale <= Byte.MaxValue AndAlso
               numericScale <> Byte.MaxValue Then
                parameter.Scale = CByte(numericScale)
            End If
        End If
    End Sub

    Private Shared Function SchemaBoolean(
        schemaRow As DataRow,
        columnName As String
    ) As Boolean

        Return schemaRow.Table.Columns.Contains(columnName) AndAlso
            Not schemaRow.IsNull(columnName) AndAlso
            Convert.ToBoolean(
                schemaRow(columnName),
                System.Globalization.CultureInfo.InvariantCulture
            )
    End Function

    ''' <summary>
    ''' Uses its own connection and returns every matching journal header row; the table is empty
    ''' when qaid matches nothing.
    ''' </summary>
    Friend Function ReadJournalHeaderSnapshot(qaid As Long) As DataTable
        Dim table As New DataTable
        Using connection As New SqlConnection(SQLconn.ConnectionString)
            connection.Open()
            Using command As New SqlCommand("SELECT * FROM dbo.TblQaidNo WHERE QaidID=@qaid", connection)
                command.Parameters.Add("@qaid", SqlDbType.BigInt).Value = qaid
                Using reader = command.ExecuteReader()
                    table.Load(reader)
                End Using
            End Using
        End Using
        Return table
    End Function
    ''' <summary>
    ''' Requires exactly one stored row. It copies that row into a new table with the same column
    ''' names and types but no keys or constraints, applies the control values to the copy, and then
    ''' recomputes ReminderTime from the pickers.
    ''' </summary>
    Friend Function CaptureJournalHeaderControls(stored As DataTable, container As Control) As DataTable
        If stored Is Nothing OrElse stored.Rows.Count <> 1 Then _
            Throw New InvalidOperationException("One saved journal header is required.")
        Dim candidate As New DataTable
        For Each column As DataColumn In stored.Columns
            candidate.Columns.Add(column.ColumnName, column.DataType)
        Next
        ' The values are copied through ItemArray, so control edits change only the candidate and
        ' never stored.
        candidate.Rows.Add(stored.Rows(0).ItemArray)
        ApplyLegacyControlValues(candidate.Rows(0), container)
        If candidate.Columns.Contains("ReminderTime") Then
            ' Find searches the whole control tree, and a picker is used only when exactly one
            ' control has the name; otherwise ReminderTime ends up DBNull.
            Dim dateControls = container.Controls.Find("ReminderDate", True)
            Dim timeControls = container.Controls.Find("ReminderTime", True)
            Dim datePicker = If(dateControls.Length = 1, TryCast(dateControls(0), DevExpress.XtraEditors.DateEdit), Nothing)
            Dim timePicker = If(timeControls.Length = 1, TryCast(timeControls(0), DevExpress.XtraEditors.TimeEdit), Nothing)
            Dim reminderTime As Object = DBNull.Value
            ' A reminder is kept only if both pickers exist, the date value is non-null and IsDate
            ' accepts it, and the time value is non-null.
            If datePicker IsNot Nothing AndAlso timePicker IsNot Nothing AndAlso datePicker.EditValue IsNot Nothing AndAlso Not IsDBNull(datePicker.EditValue) AndAlso IsDate(datePicker.EditValue) AndAlso timePicker.EditValue IsNot Nothing AndAlso Not IsDBNull(timePicker.EditValue) Then
                Dim selectedTime = timePicker.Time.TimeOfDay
                ' A midnight time counts as no reminder; otherwise seconds are dropped, so
                ' 14:35:48 is stored as 14:35:00.
                If selectedTime <> TimeSpan.Zero Then reminderTime = New TimeSpan(selectedTime.Hours, selectedTime.Minutes, 0)
            End If
            candidate.Rows(0)("ReminderTime") = reminderTime
        End If
        Return candidate
    End Function
    ''' <summary>
    ''' Clone copies only the table's structure, so candidate is a detached copy of original and
    ''' control edits never reach original. A null original raises DBConcurrencyException.
    ''' </summary>
    Friend Function CaptureInvoiceHeaderValues(container As Control, original As DataRow) As Dictionary(Of String, Object)
        If original Is Nothing Then Throw New DBConcurrencyException("أعد تحميل المستند قبل الحفظ.")
        Dim candidate = original.Table.Clone().NewRow()
        candidate.ItemArray = CType(original.ItemArray.Clone(), Object())
        ApplyLegacyControlValues(candidate, container)
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For Each column As DataColumn In candidate.Table.Columns
            ' Read-only, auto-increment and byte-array columns are left out, so those values never
            ' reach the update.
            If column.ReadOnly OrElse column.AutoIncrement OrElse column.DataType Is GetType(Byte()) Then Continue For
            values(column.ColumnName) = candidate(column)
        Next
        ' DocumentClassification is always removed, so header updates built from this dictionary
        ' never write it.
        values.Remove("DocumentClassification")
        Return values
    End Function
    ''' <summary>
    ''' Header update without extra line statements; it gives Nothing to the line-fix overload.
    ''' </summary>
    Friend Function UpdateInvoiceHeaderCapturedAsync(container As Control, original As DataRow, committedHeader As System.Action(Of DataRow), runAsync As Boolean, baseType As Integer) As Task(Of String)
        Return UpdateInvoiceHeaderWithLineFixAsync(container, original, committedHeader, runAsync, baseType, Nothing)
    End Function
    ''' <summary>
    ''' Returns a task whose result is "" on success or a message on failure. A null original
    ''' returns the reload message at once, without touching the database.
    ''' </summary>
    Friend Function UpdateInvoiceHeaderWithLineFixAsync(container As Control, original As DataRow, committedHeader As System.Action(Of DataRow), runAsync As Boolean, baseType As Integer, lineFixStatements As IList(Of String)) As Task(Of String)
        If original Is Nothing Then Return Task.FromResult("أعد تحميل المستند قبل الحفظ.")
        ' rollbackRow holds an independent copy of original in a table of the same structure, and
        ' it is handed to RunTransaction.
        Dim rollbackRow = original.Table.Clone()
        rollbackRow.ImportRow(original)
        ' The control values are read here on the calling thread, before any Task.Run. The
        ' background work uses only these values and the connection string taken just below.
        Dim values = CaptureInvoiceHeaderValues(container, original)
        Dim connectionString = SQLconn.ConnectionString
        ' work calls the writer returned here, passing the per-table callback below and the
        ' captured values.
        Dim capture = SilaInvoiceDraftTools.CaptureHeaderWriter(
            connectionString, original, baseType)
        Dim work As Func(Of String) = Function() capture(
            Function(targetTable, targetValues)
                If targetTable = "TblFatora" Then SilaInvoiceDraftTools.AddFixedIntegerValues(
                    targetValues, PrivaFen.MainLibalary.SqlType.Int,
                    "FatoraType", "DocumentType")
                ' The update is keyed on FatoraID and CompanyID. @rowDocumentType is the header's
                ' DocumentType for TblFatora and baseType for any other table.
                Dim update = CreateLegacyUpdateCommand(
                    targetTable, targetValues, values("FatoraID"),
                    values("CompanyID"), connectionString, {"FatoraID", "CompanyID"}, New SqlParameter("@rowDocumentType", SqlDbType.BigInt) With {.Value = If(targetTable = "TblFatora", values("DocumentType"), baseType)})

                Dim commands = New List(Of SqlCommand)()
                Dim success As Boolean
                Try
                    ' Line-fix statements are added before the update command, so they come ahead
                    ' of it in the list passed to RunTransaction.
                    If lineFixStatements IsNot Nothing AndAlso lineFixStatements.Count >
                        0 Then
                        PrivaFen.MainLibalary.OsamaLibalary.AddCommand(commands,
                            CType(lineFixStatements, IEnumerable(Of String)), connectionString)
                    End If
                    ' When no update is built, only the line-fix commands, if any, are passed on.
                    If update IsNot Nothing Then commands.Add(update.Command)
                    success = RunTransaction(rollbackRow, values("FatoraID"),
                                             values("CompanyID"), commands,
                                             Nothing, connectionString,
                                             baseType, committedHeader)
                Finally
                    ' The commands are disposed even if RunTransaction throws.
                    PrivaFen.MainLibalary.OsamaLibalary.Dispose(commands)
                End Try
                ' Only a successful TblFatora update refreshes the batch version columns on
                ' original and, for legacy base types, reports the committed header.
                If update IsNot Nothing AndAlso targetTable = "TblFatora" AndAlso
                   success Then
                    ReloadCommandDeclaredBatchVersionColumns(
                        original, connectionString)
                End If
                If update IsNot Nothing AndAlso targetTable = "TblFatora" AndAlso
                   success AndAlso
                   SilaManufacturingBatchService.IsLegacyTable(
                       baseType) Then
                    SilaManufacturingBatchService.ObserveCommittedInvoiceHeader(
                        original)
                End If
                Return If(success, "", PrivaFen.MainLibalary.OsamaLibalary.DBConcurrencyMessage)
            End Function, values)
        ' When runAsync is False, work runs inline and its result is wrapped, so exceptions reach
        ' the caller directly instead of faulting a task.
        Return If(runAsync, Task.Run(work), Task.FromResult(work()))
    End Function
    ''' <summary>
    ''' Loads the stored header with its own connection and throws if none matches. The values go
    ''' into a new row of the table from CreateLegacyInsertTable, the controls are applied, and
    ''' non-identity, non-read-only, non-rowversion columns are returned. The row is detached, so
    ''' DocumentClassification is not skipped here, and it is not removed.
    ''' </summary>
    Friend Function CaptureInvoiceHeaderValues(container As Control, invoice As Long, sheet As Long) As Dictionary(Of String, Object)
        Using connection As New SqlConnection(SQLconn.ConnectionString)
            connection.Open()
            Using command As New SqlCommand("SELECT * FROM dbo.TblFatora WHERE FatoraID=@invoice AND DocumentType=@sheet", connection)
                command.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
                command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
                Using reader = command.ExecuteReader()
                    Dim schema = reader.GetSchemaTable()
                    If Not reader.Read() Then Throw New InvalidOperationException("المستند غير موجود.")
                    Dim candidateTable = CreateLegacyInsertTable(schema), candidate = candidateTable.NewRow()
                    For Each column As DataColumn In candidateTable.Columns
                        ' Each column of candidateTable must also be in the reader's result, or
                        ' the name lookup throws.
                        candidate(column.ColumnName) = reader(column.ColumnName)
                    Next
                    ApplyLegacyControlValues(candidate, container)
                    Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                    For Each schemaColumn As DataRow In schema.Rows
                        If SchemaBoolean(schemaColumn, "IsIdentity") OrElse SchemaBoolean(schemaColumn, "IsReadOnly") OrElse SchemaBoolean(schemaColumn, "IsRowVersion") Then Continue For
                        Dim columnName = CStr(schemaColumn("ColumnName"))
                        values(columnName) = candidate(columnName)
                    Next
                    Return values

                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Collects every descendant control, groups them by name, and applies each control whose name
    ''' equals a column name to that column. Every control sharing a name is applied in turn, in
    ''' tree order.
    ''' </summary>
    Private Sub ApplyLegacyControlValues(
        row As DataRow,
        container As Control,
        Optional setLater As ICollection(Of String) = Nothing)

        Dim controls As New List(Of Control)
        CollectLegacyControls(container, controls)

        ' The ordinal comparer means control names match column names case-sensitively.
        Dim controlsByName As New Dictionary(Of String, List(Of Control))(
            StringComparer.Ordinal)

        For Each candidate In controls
            Dim matches As List(Of Control) = Nothing

            If Not controlsByName.TryGetValue(candidate.Name, matches) Then
                matches = New List(Of Control)
                controlsByName.Add(candidate.Name, matches)
            End If

            matches.Add(candidate)
        Next

        ' DocumentClassification is protected only when the row is Unchanged; detached, added and
        ' modified rows still take it from the controls.
        Dim unchangedRow = row.RowState = DataRowState.Unchanged
        For Each column As DataColumn In row.Table.Columns
            Dim candidates As List(Of Control) = Nothing
            If setLater IsNot Nothing AndAlso setLater.Contains(column.ColumnName) Then Continue For
            If unchangedRow AndAlso
                   String.Equals(column.ColumnName, "DocumentClassification",
                                 StringComparison.OrdinalIgnoreCase) Then Continue For
            If Not controlsByName.TryGetValue(column.ColumnName, candidates) Then Continue For

            For Each candidate In candidates
                ApplyLegacyControlValue(row, column, candidate)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Depth-first, with each parent added before its children, so nested controls come after their
    ''' container.
    ''' </summary>
    Private Shared Sub CollectLegacyControls(container As Control, controls As List(Of Control))
        For Each child As Control In container.Controls

            controls.Add(child)

            If child.HasChildren Then
                CollectLegacyControls(child, controls)
            End If
        Next
    End Sub
    ''' <summary>
    ''' When offline, the base connection logic runs; when online, the server and credentials are
    ''' ignored and the named database is opened through the cloud runtime.
    ''' </summary>
    Public Overloads Function LocalConnection(server As String, database As String, Optional skipActive As Boolean = False) As String
        If Not SilaCloudRuntime.IsOnline Then Return MyBase.LocalConnection(server, database, skipActive)
        Return OpenManaged(database)
    End Function

    Public Overloads Function LocalConnection(server As String, database As String, user As String, password As String, Optional skipActive As Boolean = False) As String
        If Not SilaCloudRuntime.IsOnline Then Return MyBase.LocalConnection(server, database, user, password, skipActive)
        Return OpenManaged(database)
    End Function

    Public Overloads Function NetWorkConnection(server As String, port As Integer, database As String, user As String, password As String, Optional skipActive As Boolean = False) As String
        If Not SilaCloudRuntime.IsOnline Then Return MyBase.NetWorkConnection(server, port, database, user, password, skipActive)
        Return OpenManaged(database)
    End Function

    ''' <summary>
    ''' Closes the shared SQLconn, replaces its connection string and reopens it, returning Nothing
    ''' on success. On failure it closes the connection and throws rather than fall back to a local
    ''' database.
    ''' </summary>
    Private Function OpenManaged(database As String) As String
        SQLconn.Close()
        SQLconn.ConnectionString = SilaCloudRuntime.ConnectionString(database)
        Try
            SQLconn.Open()
            Return Nothing
        Catch
            SQLconn.Close()
            Throw New InvalidOperationException("تعذر الاتصال بقاعدة الشركة السحابية. لم يتم التحويل إلى قاعدة محلية.")
        End Try
    End Function

    ''' <summary>
    ''' Returns "" on success or an error message. With tracing on, the caller name is resolved
    ''' before the command runs, and any copy of the query text in the error is replaced with
    ''' "&lt;sql&gt;" before the trace is written.
    ''' </summary>
    Public Function SqlCommand(queryString As String, Optional protectLogFullRetry As Boolean = False) As String
        If Not VelratoWorkspacePerformanceOptions.EnablePerformanceTrace Then Return SqlCommandCore(queryString, protectLogFullRetry)
        Dim callerName = ResolveDataAccessCallerName()
        Dim result = SqlCommandCore(queryString, protectLogFullRetry)
        If Not String.IsNullOrEmpty(result) Then
            Dim safeMessage = result
            If Not String.IsNullOrEmpty(queryString) AndAlso
                    safeMessage.IndexOf(queryString, StringComparison.Ordinal) >= 0 Then _
                safeMessage = safeMessage.Replace(queryString, "<sql>")
            SilaWorkspacePerformanceTrace.WriteSqlError(
                callerName, safeMessage)
        End If
        Return result
    End Function

    ''' <summary>
    ''' A blocked company link returns a message before any SQL runs. When offline, the local
    ''' recovery path is used; when online, each call opens a fresh connection from SQLconn's
    ''' connection string and gives the command a 300-second timeout.
    ''' </summary>
    Private Function SqlCommandCore(queryString As String, Optional protectLogFullRetry As Boolean = False) As String
        If SilaCompanyLinkState.Blocks(SQLconn) Then _
            Return "انقطع الاتصال بالشركة. اضغط على سطر الحالة للعمل على الفرع."
        If Not SilaCloudRuntime.IsOnline Then
            Return LocalSqlCommandWithRecovery(queryString, protectLogFullRetry)
        End If
        Using connection As New SqlConnection(SQLconn.ConnectionString)
            Try
                connection.Open()
            Catch
                Return "تعذر الاتصال بالسيرفر؛ لم يتم إرسال العملية."
            End Try
            Try
                Using command As New SqlCommand(queryString, connection)
                    command.CommandTimeout = 300
                    command.ExecuteNonQuery()
                End Using
                Return ""
            Catch ex As SqlException
                ' Timeouts (-2), severity 20 or higher, or a listed error number return a message
                ' saying the command may have been applied and is not resent. Any other
                ' SqlException returns the server's own message.
                If ex.Number = -2 OrElse ex.Class >= 20 OrElse
                   {0, 20, 53, 64, 233, 10053, 10054, 10060}.Contains(
                       ex.Number) Then _
                    Return "انقطع الرد بعد إرسال العملية، وقد تكون حُفظت. تحقق من المستند أو الحركة قبل تكرار الحفظ؛ لم يُعد النظام إرسالها تلقائيًا."
                Return ex.Message
            Catch
                Return "تعذر تأكيد نتيجة العملية. تحقق من المستند أو الحركة قبل إعادة الحفظ."
            End Try
        End Using
    End Function
End Class
