' Supplies the invoice-entry service with its database and UI helpers: price, currency and store
' lookups through SilaSqlExecutor, document numbering, and a schema-filtered insert that runs on
' the caller's connection and transaction. Settings are read in layers. Runtime rows on
' TelvaBexModule are tried first, then setting tables, and lookup failures usually become Nothing,
' zero or a default instead of an exception. The methods that take a connection and transaction
' must get an open connection with that transaction, so their reads see rows the same save has
' already written. Schema checks go through INFORMATION_SCHEMA, and table or column names are
' bracket-quoted or checked against a strict pattern before they are put into SQL text.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Telegram.Bot.Types.ReplyMarkups

Partial Public NotInheritable Class SilaInvoiceEntryService

    ''' <summary>
    ''' Gets the newest per-unit sale price for an item in one currency. CurrSar is divided by the
    ''' row's UnitKmia, with zero or null treated as 1, and is then scaled back up by the requested
    ''' unitKmia. Rows are limited to the account unless accountId is zero or negative, to sheets
    ''' whose DocumentType is 1, and to headers whose DocumentWait and Del are not 1. Example:
    ''' CurrSar 30 with UnitKmia 12 gives 2.5, and a request with unitKmia 6 returns 15.000.
    ''' </summary>
    Private Shared Function LoadLastSalePrice(itemId As Integer, accountId As Integer, currId As Integer, unitKmia As Decimal, logContext As SilaAiLogContext) As Decimal?
        Dim dt = SilaSqlExecutor.ExecuteLookup("SELECT TOP 1 ISNULL(h.CurrSar / ISNULL(NULLIF(h.UnitKmia, 0), 1), 0) AS LastUnitPrice
FROM TblFatoraHaraka h
JOIN TblFatora f ON h.FatoraID = f.FatoraID AND h.DocumentType = f.DocumentType
JOIN TblSheet s ON h.DocumentType = s.SheetID
WHERE h.ItemID = @item_id
  AND h.CurrID = @curr_id
  AND (@account_id <= 0 OR f.TreeID = @account_id)
  AND s.DocumentType = 1
  AND ISNULL(f.DocumentWait, 0) <> 1
  AND ISNULL(f.Del, 0) <> 1
ORDER BY f.FatoraID DESC",
            New SqlParameter() {
                New SqlParameter("@item_id", SqlDbType.Int) With {.Value = itemId},
                New SqlParameter("@account_id", SqlDbType.Int) With {.Value = accountId},
                New SqlParameter("@curr_id", SqlDbType.Int) With {.Value = currId}
            }, logContext)
        ' No matching history returns Nothing, so callers can tell a missing price apart from a
        ' zero price.
        If dt.Rows.Count = 0 Then Return Nothing
        Dim price = ToDecimal(dt.Rows(0).Item("LastUnitPrice"))
        ' A zero or negative stored price is treated the same as having no history.
        If price <= 0D Then Return Nothing
        ' Math.Max keeps the factor at least 1, so a unitKmia of 0 or 0.5 still returns the plain
        ' unit price rounded to three decimals.
        Return Decimal.Round(price * Math.Max(1D, unitKmia), 3)
    End Function

    ''' <summary>
    ''' Gets the newest purchase-side price as the raw CurrSar, without dividing by units. It
    ''' searches all accounts, across sheets whose DocumentType is 2, 6 or 14. The sort key is the
    ''' header's DocumentType (the sheet ID), descending, so a row from a higher sheet ID wins over
    ''' a more recent FatoraID from a lower one.
    ''' </summary>
    Private Shared Function LoadLastPurchasePrice(itemId As Integer, currId As Integer, logContext As SilaAiLogContext) As Decimal?
        Dim dt = SilaSqlExecutor.ExecuteLookup("SELECT TOP 1 ISNULL(h.CurrSar, 0) AS LastPrice
FROM TblFatoraHaraka h
JOIN TblFatora f ON h.FatoraID = f.FatoraID AND h.DocumentType = f.DocumentType
JOIN TblSheet s ON h.DocumentType = s.SheetID
WHERE h.ItemID = @item_id
  AND h.CurrID = @curr_id
  AND s.DocumentType IN (2, 6, 14)
  AND ISNULL(f.DocumentWait, 0) <> 1
  AND ISNULL(f.Del, 0) <> 1
ORDER BY f.DocumentType DESC, f.FatoraID DESC",
            New SqlParameter() {
                New SqlParameter("@item_id", SqlDbType.Int) With {.Value = itemId},
                New SqlParameter("@curr_id", SqlDbType.Int) With {.Value = currId}
            }, logContext)
        If dt.Rows.Count = 0 Then Return Nothing
        Dim price = ToDecimal(dt.Rows(0).Item("LastPrice"))
        If price <= 0D Then Return Nothing
        Return price
    End Function

    ''' <summary>
    ''' Returns Nothing unless exactly one currency row matches the ID. A null CurrSarf comes back
    ''' as 1.
    ''' </summary>
    Private Shared Function LoadCurrencyById(currId As Integer, logContext As SilaAiLogContext) As SilaInvoiceCurrencyInfo
        Dim dt = SilaSqlExecutor.ExecuteLookup("SELECT TOP 1 CurrID, CurrName, ISNULL(CurrSarf, 1) AS CurrSarf FROM TblCurrency WHERE CurrID=@id",
            New SqlParameter() {New SqlParameter("@id", SqlDbType.Int) With {.Value = currId}}, logContext)
        If dt.Rows.Count <> 1 Then Return Nothing
        Return New SilaInvoiceCurrencyInfo With {
            .CurrID = ToInt(dt.Rows(0).Item("CurrID")),
            .CurrName = Convert.ToString(dt.Rows(0).Item("CurrName")).Trim(),
            .CurrSarf = ToDecimal(dt.Rows(0).Item("CurrSarf"))
        }
    End Function

    ''' <summary>
    ''' Finds a currency from free text. Matches are exact or substring, up to 20 rows, with an
    ''' exact name sorted first. The currency is auto-resolved only when a single row matches. An
    ''' exact name that also appears inside other names still produces a suggestion list. Zero
    ''' matches leave both the resolved currency and the suggestions empty.
    ''' </summary>
    Private Shared Function ResolveCurrency(text As String, logContext As SilaAiLogContext) As SilaInvoiceCurrencyResolution
        Dim res As New SilaInvoiceCurrencyResolution()
        Dim term = If(text, "").Trim()
        If term = "" Then Return res

        Dim dt = SilaSqlExecutor.ExecuteLookup("SELECT TOP 20 CurrID, CurrName, ISNULL(CurrSarf, 1) AS CurrSarf
FROM TblCurrency
WHERE CurrName = @term OR CurrName LIKE N'%' + @term + N'%'
ORDER BY CASE WHEN CurrName=@term THEN 0 ELSE 1 END, CurrName",
            New SqlParameter() {New SqlParameter("@term", SqlDbType.NVarChar, 200) With {.Value = term}}, logContext)

        If dt.Rows.Count = 1 Then
            res.ResolvedCurrency = New SilaInvoiceCurrencyInfo With {
                .CurrID = ToInt(dt.Rows(0).Item("CurrID")),
                .CurrName = Convert.ToString(dt.Rows(0).Item("CurrName")).Trim(),
                .CurrSarf = ToDecimal(dt.Rows(0).Item("CurrSarf"))
            }
            Return res
        End If

        For Each row As DataRow In dt.Rows
            ' Each candidate becomes a currency suggestion with a fixed score of 0.8, with the ID
            ' as the secondary label so same-named entries can be told apart.
            res.Suggestions.Add(New VelratoSuggestionOption With {
                .EntityType = PendingCurrency,
                .EntityId = ToInt(row.Item("CurrID")),
                .Label = Convert.ToString(row.Item("CurrName")).Trim(),
                .SecondaryLabel = Convert.ToString(row.Item("CurrID")).Trim(),
                .Score = 0.8D,
                .MatchMode = "currency"
            })
        Next
        Return res
    End Function

    ''' <summary>
    ''' Reads the logged-in user's StoreID from TelvaBexModule.UserDr. It returns the store only
    ''' when the ID is positive and SilaStoreResolver finds it. A missing column, a DBNull value or
    ''' a conversion error is swallowed and gives Nothing.
    ''' </summary>
    Private Shared Function LoadDefaultStore(logContext As SilaAiLogContext) As VelratoEntityRef
        Try
            If TelvaBexModule.UserDr IsNot Nothing AndAlso TelvaBexModule.UserDr.Table IsNot Nothing AndAlso TelvaBexModule.UserDr.Table.Columns.Contains("StoreID") Then
                Dim storeId = Convert.ToInt32(TelvaBexModule.UserDr("StoreID"), CultureInfo.InvariantCulture)
                If storeId > 0 Then
                    Dim store = SilaStoreResolver.LookupById(storeId, Nothing)
                    If store IsNot Nothing Then Return store
                End If
            End If
        Catch
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Builds an unfiltered pick list of the first 20 stores by StoreID, each scored 0.7, for when
    ''' no default store can be used.
    ''' </summary>
    Private Shared Function LoadStoreOptions(logContext As SilaAiLogContext) As List(Of VelratoSuggestionOption)
        Dim options As New List(Of VelratoSuggestionOption)()
        Dim dt = SilaSqlExecutor.ExecuteLookup("SELECT TOP 20 StoreID, StoreName FROM TblStore ORDER BY StoreID", New SqlParameter() {}, logContext)
        For Each row As DataRow In dt.Rows
            options.Add(New VelratoSuggestionOption With {
                .EntityType = PendingStore,
                .EntityId = ToInt(row.Item("StoreID")),
                .Label = Convert.ToString(row.Item("StoreName")).Trim(),
                .SecondaryLabel = Convert.ToString(row.Item("StoreID")).Trim(),
                .Score = 0.7D,
                .MatchMode = "store"
            })
        Next
        Return options
    End Function
    ''' <summary>
    ''' Reads the DocumentNo of the latest other document of the same type. Excluding fatoraId stops
    ''' a document that is being re-saved from counting its own number. It then hands the local next
    ''' serial to VelratoDocumentNumbering inside the same transaction. When there is no prior row,
    ''' ExecuteScalar yields Nothing, which Convert.ToString turns into an empty string before
    ''' GetNextSerialLocal runs.
    ''' </summary>
    Friend Shared Function GetNextDocumentNo(con As SqlConnection, tx As SqlTransaction, documentType As Long, fatoraId As Long) As String
        Using cmd As New SqlCommand("SELECT TOP(1) DocumentNo FROM TblFatora WHERE FatoraID<>@fatora_id AND DocumentType=@document_type ORDER BY FatoraID DESC", con, tx)
            cmd.Parameters.Add(New SqlParameter("@fatora_id", SqlDbType.BigInt) With {.Value = fatoraId})
            cmd.Parameters.Add(New SqlParameter("@document_type", SqlDbType.BigInt) With {.Value = documentType})
            Dim lastDocNo = Convert.ToString(cmd.ExecuteScalar(), CultureInfo.InvariantCulture).Trim()
            Return VelratoDocumentNumbering.NextOrClassic(con, tx, documentType, GetNextSerialLocal(lastDocNo), Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Inserts only those keys that exist as real columns of the table, and throws if none remain.
    ''' When identityColumn is given, it returns the new identity read back from the same batch.
    ''' Otherwise it returns 0.
    ''' </summary>
    Private Shared Function InsertRow(con As SqlConnection, tx As SqlTransaction, tableName As String, values As Dictionary(Of String, Object), identityColumn As String) As Long
        Dim filtered = FilterValuesForTable(con, tx, tableName, values)
        If filtered.Count = 0 Then Throw New Exception("لا توجد حقول صالحة للحفظ في " & tableName)

        Dim columns As New List(Of String)
        Dim params As New List(Of String)
        Dim sqlParameters As New List(Of SqlParameter)
        Dim idx = 0
        For Each kv In filtered
            Dim paramName = "@p" & idx.ToString(CultureInfo.InvariantCulture)
            ' Column names are bracket-quoted with any closing bracket doubled, and values go in
            ' as positional parameters @p0, @p1 and so on, so no value text is ever put into the
            ' SQL.
            columns.Add("[" & kv.Key.Replace("]", "]]") & "]")
            params.Add(paramName)
            sqlParameters.Add(New SqlParameter(paramName, If(kv.Value, DBNull.Value)))
            idx += 1
        Next

        Dim returnsIdentity = Not String.IsNullOrWhiteSpace(identityColumn)
        ' Example: table TblX, values A=1 and B=Nothing, identity ID. This builds an INSERT into
        ' [TblX] ([A], [B]) with OUTPUT INSERTED.[ID] INTO the table variable, VALUES (@p0, @p1),
        ' and then a SELECT of that variable. OUTPUT INTO is used because SQL Server rejects a
        ' plain OUTPUT clause on tables that have enabled triggers.
        Dim sql = If(returnsIdentity, "DECLARE @silaInsertedIds TABLE([ID] bigint); ", "") & "INSERT INTO [" & tableName.Replace("]", "]]") & "] (" & String.Join(", ", columns.ToArray()) & ") "
        If returnsIdentity Then sql &= "OUTPUT INSERTED.[" & identityColumn.Replace("]", "]]") & "] INTO @silaInsertedIds([ID]) "
        sql &= "VALUES (" & String.Join(", ", params.ToArray()) & ");"
        If returnsIdentity Then sql &= " SELECT [ID] AS [__SilaInvoiceEntryInsertedID] FROM @silaInsertedIds;"

        Using cmd As New SqlCommand(sql, con, tx)
            For Each p In sqlParameters
                cmd.Parameters.Add(p)
            Next
            If returnsIdentity Then
                Dim id As Long = 0
                Dim rows = 0
                Using reader = cmd.ExecuteReader()
                    ' The batch may return more than one result set, for example from triggers.
                    ' Every set is drained, and only the one whose single column carries the
                    ' special alias supplies the ID.
                    Do
                        If reader.FieldCount = 1 AndAlso reader.GetName(0) = "__SilaInvoiceEntryInsertedID" Then
                            Do While reader.Read()
                                id = reader.GetInt64(0)
                                rows += 1
                            Loop
                        Else
                            Do While reader.Read()
                            Loop
                        End If
                    Loop While reader.NextResult()
                End Using
                ' Exactly one positive ID must come back. Anything else throws, so the caller's
                ' transaction is rolled back instead of saving children against an unknown parent.
                If rows <> 1 OrElse id <= 0 Then Throw New InvalidOperationException("لم تثبت هوية المستند الأصلي المحفوظ؛ يلزم التراجع عن المعاملة.")
                Return id
            End If
            cmd.ExecuteNonQuery()
        End Using
        Return 0
    End Function

    ''' <summary>
    ''' Drops keys that have no column in the table, matching names without regard to case. Null
    ''' values are stored as DBNull, and a Nothing dictionary gives an empty result, which InsertRow
    ''' then rejects.
    ''' </summary>
    Private Shared Function FilterValuesForTable(con As SqlConnection, tx As SqlTransaction, tableName As String, values As Dictionary(Of String, Object)) As Dictionary(Of String, Object)
        Dim columns = LoadTableColumns(con, tx, tableName)
        Dim filtered As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        If values Is Nothing Then Return filtered
        For Each kv In values
            If Not columns.Contains(kv.Key) Then Continue For
            filtered(kv.Key) = If(kv.Value, DBNull.Value)
        Next
        Return filtered
    End Function

    ''' <summary>
    ''' Collects column names by TABLE_NAME alone, so tables with the same name in different schemas
    ''' add their columns together. The set ignores case so lookups match column names in any
    ''' casing.
    ''' </summary>
    Private Shared Function LoadTableColumns(con As SqlConnection, tx As SqlTransaction, tableName As String) As HashSet(Of String)
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using cmd As New SqlCommand("SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@table_name", con, tx)
            cmd.Parameters.Add(New SqlParameter("@table_name", SqlDbType.NVarChar, 128) With {.Value = tableName})
            Using reader = cmd.ExecuteReader()
                Do While reader.Read()
                    result.Add(Convert.ToString(reader("COLUMN_NAME")).Trim())
                Loop
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Runs a statement inside the given transaction. Nothing entries in the parameter array are
    ''' skipped, so callers can pass optional parameters inline.
    ''' </summary>
    Private Shared Sub ExecuteNonQuery(con As SqlConnection, tx As SqlTransaction, sql As String, ParamArray parameters() As SqlParameter)
        Using cmd As New SqlCommand(sql, con, tx)
            If parameters IsNot Nothing Then
                For Each p In parameters
                    If p Is Nothing Then Continue For
                    cmd.Parameters.Add(p)
                Next
            End If
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Fills a DataTable with the same parameter handling as ExecuteNonQuery, inside the caller's
    ''' transaction.
    ''' </summary>
    Private Shared Function ExecuteDataTable(con As SqlConnection, tx As SqlTransaction, sql As String, ParamArray parameters() As SqlParameter) As DataTable
        Dim dt As New DataTable()
        Using cmd As New SqlCommand(sql, con, tx)
            If parameters IsNot Nothing Then
                For Each p In parameters
                    If p Is Nothing Then Continue For
                    cmd.Parameters.Add(p)
                Next
            End If
            Using da As New SqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Returns the TblTreeStatic row with the highest IDNumber. A missing table or any query error
    ''' gives Nothing.
    ''' </summary>
    Private Shared Function LoadTreeStaticRow(con As SqlConnection, tx As SqlTransaction) As DataRow
        Try
            Dim dt = ExecuteDataTable(con, tx, "SELECT TOP 1 * FROM TblTreeStatic ORDER BY IDNumber DESC")
            If dt.Rows.Count > 0 Then Return dt.Rows(0)
        Catch
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Resolves a tree setting by precedence: the sheet row, then the runtime TreeDr, then the
    ''' static row. The first positive value wins. Example: sheet 0 and TreeDr 5 gives 5. If none of
    ''' them is positive, the static row's value is returned as it is.
    ''' </summary>
    Private Shared Function ReadTreeSetting(sheetRow As DataRow, staticRow As DataRow, columnName As String) As Integer
        Dim value = ReadInt(sheetRow, columnName)
        If value > 0 Then Return value
        value = GetRuntimeTreeDrValue(columnName)
        If value > 0 Then Return value
        Return ReadInt(staticRow, columnName)
    End Function

    ''' <summary>
    ''' Gets an integer program setting from the runtime ProgDr first, and returns that value even
    ''' if it is zero. A conversion error falls through to the table read, and any later failure
    ''' returns defaultValue.
    ''' </summary>
    Private Shared Function LoadProgramSettingInt(con As SqlConnection, tx As SqlTransaction, columnName As String, defaultValue As Integer) As Integer
        Try
            If TelvaBexModule.ProgDr IsNot Nothing AndAlso TelvaBexModule.ProgDr.Table IsNot Nothing AndAlso TelvaBexModule.ProgDr.Table.Columns.Contains(columnName) Then
                Return Convert.ToInt32(TelvaBexModule.ProgDr(columnName), CultureInfo.InvariantCulture)
            End If
        Catch
        End Try

        ' The column name is concatenated into the SQL below, so anything other than letters,
        ' digits and underscores skips the query and returns the default.
        If Not Regex.IsMatch(If(columnName, ""), "^[A-Za-z0-9_]+$") Then
            Return defaultValue
        End If

        Try
            Dim dt = ExecuteDataTable(con, tx, "SELECT TOP 1 [" & columnName.Replace("]", "]]") & "] AS SettingValue FROM TblProgSetting ORDER BY IDNumber")
            If dt.Rows.Count > 0 Then Return ToInt(dt.Rows(0).Item("SettingValue"))
        Catch
        End Try

        Return defaultValue
    End Function

    ''' <summary>
    ''' A program-wide skip flag overrides everything. Otherwise the sheet's own flag must equal
    ''' exactly 1. Lookup errors or an unknown sheet give False, so balances are updated.
    ''' </summary>
    Private Shared Function ShouldSkipItemBalanceUpdate(documentType As Integer) As Boolean
        If IsProgramSkipSetItemOrHesabMelsavel() Then
            Return True
        End If

        Try
            Dim dt = SilaSqlExecutor.ExecuteLookup(
                "SELECT TOP 1 ISNULL(SkipSetItemOrHesabMelsavel, 0) AS SkipSetItemOrHesabMelsavel FROM TblSheet WHERE SheetID=@sheet_id",
                New SqlParameter() {New SqlParameter("@sheet_id", SqlDbType.Int) With {.Value = documentType}},
                Nothing)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Return ReadInt(dt.Rows(0), "SkipSetItemOrHesabMelsavel") = 1
            End If
        Catch
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Gives 0 when TreeDr, its table or the column is missing, or when the value cannot be
    ''' converted, as with DBNull. Callers treat 0 as not set.
    ''' </summary>
    Private Shared Function GetRuntimeTreeDrValue(columnName As String) As Integer
        Try
            If TelvaBexModule.TreeDr IsNot Nothing AndAlso TelvaBexModule.TreeDr.Table IsNot Nothing AndAlso TelvaBexModule.TreeDr.Table.Columns.Contains(columnName) Then
                Return Convert.ToInt32(TelvaBexModule.TreeDr(columnName), CultureInfo.InvariantCulture)
            End If
        Catch
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' A name qualifies only if it passes SafeSqlTableName, starts with TblFatora and contains "No"
    ''' in any case. Example: TblFatoraNo passes and TblFatora fails. With no connection only the
    ''' name is checked. With a connection the table must also exist. Any exception, including an
    ''' unsafe name, returns False.
    ''' </summary>
    Private Shared Function IsSafeInvoiceNoTable(tableName As String, Optional con As SqlConnection = Nothing, Optional tx As SqlTransaction = Nothing) As Boolean
        Try
            Dim managedTable = SafeSqlTableName(tableName)
            If Not managedTable.StartsWith("TblFatora", StringComparison.OrdinalIgnoreCase) Then Return False
            If managedTable.IndexOf("No", StringComparison.OrdinalIgnoreCase) < 0 Then Return False
            If con Is Nothing Then Return True

            Using cmd As New SqlCommand("SELECT TOP 1 1 FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME=@table_name", con, tx)
                cmd.Parameters.Add(New SqlParameter("@table_name", SqlDbType.NVarChar, 128) With {.Value = managedTable})
                Dim value = cmd.ExecuteScalar()
                Return value IsNot Nothing AndAlso Not value Is DBNull.Value
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens its own connection outside any caller transaction to test whether a column exists. A
    ''' blank connection string or any error returns False.
    ''' </summary>
    Private Shared Function HasRuntimeColumn(tableName As String, columnName As String) As Boolean
        Try
            Dim connectionString = SilaSqlExecutor.GetConnectionString()
            If String.IsNullOrWhiteSpace(connectionString) Then Return False
            Using con As New SqlConnection(connectionString)
                con.Open()
                Using cmd As New SqlCommand("SELECT TOP 1 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@table_name AND COLUMN_NAME=@column_name", con)
                    cmd.Parameters.Add(New SqlParameter("@table_name", SqlDbType.NVarChar, 128) With {.Value = If(tableName, "").Trim()})
                    cmd.Parameters.Add(New SqlParameter("@column_name", SqlDbType.NVarChar, 128) With {.Value = If(columnName, "").Trim()})
                    Dim value = cmd.ExecuteScalar()
                    Return value IsNot Nothing AndAlso Not value Is DBNull.Value
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns a WHERE fragment that can always be ANDed. Example: alias f with a Del column gives
    ''' "ISNULL(f.Del, 0) &lt;&gt; 1", and a table without Del gives "1=1". Each call opens a fresh
    ''' connection through HasRuntimeColumn.
    ''' </summary>
    Private Shared Function ActiveRowPredicate(tableName As String, aliasName As String) As String
        Dim prefix = If(aliasName, "").Trim()
        If prefix <> "" Then prefix &= "."
        If HasRuntimeColumn(tableName, "Del") Then
            Return "ISNULL(" & prefix & "Del, 0) <> 1"
        End If
        Return "1=1"
    End Function

    ''' <summary>
    ''' Prefixes the permission condition with AND so it can be appended after an existing WHERE. An
    ''' empty condition gives an empty string, which adds no filter.
    ''' </summary>
    Private Shared Function TreePermissionClause(aliasName As String, logContext As SilaAiLogContext) As String
        Dim condition = SilaPermissionService.BuildCurrentTreeVisibilityCondition(aliasName, logContext)
        If String.IsNullOrWhiteSpace(condition) Then Return ""
        Return "AND " & condition
    End Function

    ''' <summary>
    ''' Trims the name and throws on anything other than letters, digits and underscores. Because
    ''' the pattern needs at least one character, an empty or Nothing name is rejected as well.
    ''' </summary>
    Private Shared Function SafeSqlTableName(tableName As String) As String
        Dim managedTable = If(tableName, "").Trim()
        If Not Regex.IsMatch(managedTable, "^[A-Za-z0-9_]+$") Then
            Throw New Exception("اسم الجدول غير آمن.")
        End If
        Return managedTable
    End Function

    ''' <summary>
    ''' Four single-button rows. The callback data is action|sessionId|invoice_draft|0, so the
    ''' callback handler can split on the pipe to recover the action and session.
    ''' </summary>
    Private Shared Function BuildConfirmationKeyboard(sessionId As String) As InlineKeyboardMarkup
        Return New InlineKeyboardMarkup(New InlineKeyboardButton()() {
            New InlineKeyboardButton() {InlineKeyboardButton.WithCallbackData("تأكيد الحفظ", "invoice_confirm|" & sessionId & "|invoice_draft|0")},
            New InlineKeyboardButton() {InlineKeyboardButton.WithCallbackData("حفظ واعتماد", "invoice_save_approve|" & sessionId & "|invoice_draft|0")},
            New InlineKeyboardButton() {InlineKeyboardButton.WithCallbackData("تعديل البيانات", "invoice_edit|" & sessionId & "|invoice_draft|0")},
            New InlineKeyboardButton() {InlineKeyboardButton.WithCallbackData("إلغاء", "invoice_cancel|" & sessionId & "|invoice_draft|0")}
        })
    End Function

End Class
