' Turns loosely typed item data into a new item record. BuildDraft cleans the text and places a
' line price as either cost or sale price. CheckDuplicate looks for an existing item, first by
' exact trimmed name in TblItem and then through SilaItemResolver. SaveItem cleans every draft
' field again, so it does not depend on BuildDraft having run. It then rejects a blank name or
' unit, hands the request to VelratoItemCreationService and records the result in user history.
' ResolveDefaultUnitName supplies a unit a caller can put into the draft. The private insert
' helpers build a column-filtered, parameterised INSERT on a caller's open connection and
' transaction.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient

Public NotInheritable Class SilaItemEntryService
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns "" when neither the cached value nor the database yields a non-blank name. Both Try
    ''' blocks swallow every exception, so callers must read "" as "no default" rather than as an
    ''' error.
    ''' </summary>
    Public Shared Function ResolveDefaultUnitName(Optional logContext As SilaAiLogContext = Nothing) As String
        Try
            ' If() guards a null cached value. A non-blank cached name wins without touching the
            ' database, and any failure here falls through to the query.
            Dim cachedUnit = CStr(If(SysDefultUnity, "").Trim)
            If cachedUnit <> "" Then Return cachedUnit
        Catch
        End Try

        Try
            ' Picks the name flagged as default on the most TblUnity rows, and ties go to
            ' alphabetical order. For example, if "Piece" is flagged on 5 rows and "Box" on 2, the
            ' result is "Piece". Blank names are excluded before grouping.
            Dim dt = SilaSqlExecutor.ExecuteLookup(
                "SELECT TOP 1 CONVERT(NVARCHAR(100), UnitName) AS UnitName
FROM TblUnity
WHERE ISNULL(UnitDefult, 0) = 1
  AND ISNULL(CONVERT(NVARCHAR(100), UnitName), N'') <> N''
GROUP BY CONVERT(NVARCHAR(100), UnitName)
ORDER BY COUNT(*) DESC, CONVERT(NVARCHAR(100), UnitName) ASC",
                Nothing,
                logContext)
            If dt.Rows.Count > 0 Then
                Dim unitName = Convert.ToString(dt.Rows(0)("UnitName"), CultureInfo.InvariantCulture).Trim
                If unitName <> "" Then Return unitName
            End If
        Catch
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' The item name keeps commas as spaces, while the unit and note lose them (see CleanText).
    ''' Only the price field chosen below is set, and the other stays at its default.
    ''' </summary>
    Public Shared Function BuildDraft(itemName As String, unitName As String, linePrice As Decimal?, mainFormType As Integer, note As String) As SilaItemEntryDraft
        Dim cleanItemName = CleanText(itemName, True)
        Dim draft As New SilaItemEntryDraft With {
            .ItemName = cleanItemName,
            .UnitName = CleanText(unitName, False),
            .ItemNote = CleanText(note, False)
        }

        If linePrice.HasValue AndAlso linePrice.Value > 0D Then
            ' mainFormType 2 is the only value that routes the price to cost. For example,
            ' 12.34567 becomes ItemCost 12.346 for type 2 and ItemSar 12.346 for any other type. A
            ' null, zero or negative price sets neither.
            If mainFormType = 2 Then
                draft.ItemCost = Decimal.Round(linePrice.Value, 3)
            Else
                draft.ItemSar = Decimal.Round(linePrice.Value, 3)
            End If
        End If

        Return draft
    End Function

    ''' <summary>
    ''' The result has ExistingItemId set, Suggestions filled, or neither. A name that cleans to ""
    ''' returns the empty result without any query.
    ''' </summary>
    Public Shared Function CheckDuplicate(itemName As String, Optional logContext As SilaAiLogContext = Nothing) As SilaItemDuplicateCheckResult
        Dim result As New SilaItemDuplicateCheckResult()
        Dim cleanName = CleanText(itemName, True)
        If cleanName = "" Then Return result

        ' Deleted rows (Del = 1) are skipped, and spaces around the stored names are ignored when
        ' comparing with the cleaned name. TOP 20 caps how many duplicates can be offered.
        Dim exact = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 20" & vbCrLf &
            "  ItemID," & vbCrLf &
            "  ItemName," & vbCrLf &
            "  ItemCode" & vbLf &
            "FROM TblItem" & vbLf &
            "WHERE ISNULL(Del, 0) <> 1" & vbCrLf &
            "  AND LTRIM(RTRIM(CONVERT(NVARCHAR(300), ItemName))) = @item_name" & vbCrLf &
            "ORDER BY ItemName, ItemID",
            New SqlParameter() {
                New SqlParameter("@item_name", SqlDbType.NVarChar, 300) With {.Value = cleanName}
            },
            logContext)

        ' Exactly one exact row counts as the existing item. Two or more rows are returned as
        ' suggestions with score 1 and mode "exact_duplicate", and no id is chosen.
        If exact.Rows.Count = 1 Then
            result.ExistingItemId = Convert.ToInt32(exact.Rows(0)("ItemID"), CultureInfo.InvariantCulture)
            Return result
        End If

        If exact.Rows.Count > 1 Then
            result.Suggestions = BuildOptions(exact, "exact_duplicate")
            Return result
        End If

        ' Reached only when no exact row exists. The resolver's mode is trimmed and lowercased, so
        ' "Exact " still counts. Only exact, barcode_exact and picked are taken as the same item.
        ' Any other mode that carries an id becomes a single suggestion scored 0.9.
        Dim resolve = SilaItemResolver.Resolve(New VelratoEntityRef("item") With {.Text = cleanName}, logContext)
        If resolve IsNot Nothing Then
            If resolve.ResolvedEntity IsNot Nothing AndAlso resolve.ResolvedEntity.Id.HasValue Then
                Dim mode As String = If(resolve.ResolvedEntity.MatchMode, "").Trim.ToLowerInvariant
                If mode = "exact" OrElse mode = "barcode_exact" OrElse mode = "picked" Then
                    result.ExistingItemId = resolve.ResolvedEntity.Id.Value
                    Return result
                End If
                result.Suggestions.Add(ToSuggestion(resolve.ResolvedEntity, mode, 0.9D))
                Return result
            End If

            ' Used only when the resolver found no entity with an id. The resolver's own list
            ' replaces the result's list.
            If resolve.Suggestions IsNot Nothing AndAlso resolve.Suggestions.Count > 0 Then
                result.Suggestions = resolve.Suggestions
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Throws instead of returning a failure in these cases: a null draft, a blank name or unit, a
    ''' missing connection string, or a failed creation. The caller's draft is modified in place
    ''' with the cleaned values.
    ''' </summary>
    Public Shared Function SaveItem(draft As SilaItemEntryDraft, Optional logContext As SilaAiLogContext = Nothing) As SilaItemEntrySaveResult
        If draft Is Nothing Then Throw New Exception("مسودة الصنف غير صالحة.")

        ' Cleaning runs before the emptiness checks below. A name such as " , " becomes "" and is
        ' rejected.
        draft.ItemName = CleanText(draft.ItemName, True)
        draft.ItemCode = SilaItemMasterCore.NormalizeItemCode(draft.ItemCode)
        draft.UnitName = CleanText(draft.UnitName, False)
        ' Barcodes are only trimmed and stripped of commas and apostrophes. Inner spaces are kept,
        ' unlike in CleanText.
        draft.Barcode = CleanBarcode(draft.Barcode)
        draft.CategoryCode = CleanText(draft.CategoryCode, False)
        draft.CategoryName = CleanText(draft.CategoryName, False)
        draft.ItemFilterGroupName = CleanText(draft.ItemFilterGroupName, False)
        draft.ItemFilterClassificationName = CleanText(draft.ItemFilterClassificationName, False)
        draft.ItemAlwasf = CleanText(draft.ItemAlwasf, False)
        draft.ItemPartNumber = CleanText(draft.ItemPartNumber, False)
        draft.ItemModel = CleanText(draft.ItemModel, False)
        draft.ItemSecondName = CleanText(draft.ItemSecondName, False)
        draft.ItemStoreName = CleanText(draft.ItemStoreName, False)
        draft.ItemNote = CleanText(draft.ItemNote, False)

        If draft.ItemName = "" Then Throw New Exception("اسم الصنف مطلوب.")
        If draft.UnitName = "" Then Throw New Exception("الوحدة الافتراضية للصنف مطلوبة.")

        Dim conStr = SilaSqlExecutor.GetConnectionString()
        If String.IsNullOrWhiteSpace(conStr) Then Throw New Exception("تعذر قراءة اتصال قاعدة البيانات.")

        ' A user value that cannot be converted gives 0, and the save still proceeds under user 0.
        Dim userId = SafeCurrentUserId()
        SilaUserHistoryService.LogUserContextAppliedToSave("item_entry", userId, logContext)

        ' Prices and the low-stock level are clamped to zero or above and rounded to 3 places, so
        ' an ItemCost of -5 is saved as 0. ItemMelsavel, ItemType and ItemStopHaraka are always
        ' written as 0.
        Dim creation = VelratoItemCreationService.CreateItem(New VelratoItemCreationRequest() With {
            .ItemName = draft.ItemName,
            .ItemCode = draft.ItemCode,
            .ItemCategoryID = draft.ItemCategoryID,
            .CategoryCode = draft.CategoryCode,
            .CategoryName = draft.CategoryName,
            .ItemFilterGroupID = draft.ItemFilterGroupID,
            .ItemFilterGroupName = draft.ItemFilterGroupName,
            .ItemFilterClassificationID = draft.ItemFilterClassificationID,
            .ItemFilterClassificationName = draft.ItemFilterClassificationName,
            .UnitName = draft.UnitName,
            .Barcode = draft.Barcode,
            .UnitSalePrice = draft.ItemSar,
            .SaveUser = userId,
            .AdditionalItemValues = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                {"DefultItemBarcode", draft.Barcode},
                {"ItemType", 0},
                {"ItemMelsavel", 0D},
                {"ItemCost", Decimal.Round(Math.Max(0D, draft.ItemCost), 3)},
                {"ItemSar", Decimal.Round(Math.Max(0D, draft.ItemSar), 3)},
                {"ItemSarJ", Decimal.Round(Math.Max(0D, draft.ItemSarJ), 3)},
                {"ItemAlwasf", draft.ItemAlwasf},
                {"ItemPartNumber", draft.ItemPartNumber},
                {"ItemModel", draft.ItemModel},
                {"ItemSecondName", draft.ItemSecondName},
                {"ItemStoreName", draft.ItemStoreName},
                {"ItemMelsavelLow", Decimal.Round(Math.Max(0D, draft.ItemMelsavelLow), 3)},
                {"ItemNote", draft.ItemNote},
                {"ItemStopHaraka", 0}
            }
        }, conStr)
        ' The creation service's user-facing message is passed through unchanged as the exception
        ' text.
        If Not creation.IsSuccess Then Throw New InvalidOperationException(creation.UserMessage)

        ' CInt throws OverflowException if a returned id is outside the Int32 range.
        Dim result As New SilaItemEntrySaveResult With {
            .ItemID = CInt(creation.ItemID),
            .UnitID = CInt(creation.UnitID),
            .ItemCode = creation.ItemCode,
            .ItemCategoryID = creation.ItemCategoryID
        }

        ' History is written only after a successful creation, using the cleaned draft.
        SilaUserHistoryService.WriteItemCreated(draft, result, logContext)

        Return result
    End Function

    ''' <summary>
    ''' Reports problems as a result instead of throwing. A null draft gives ValidationFailed with
    ''' code ITEM_REQUEST_REQUIRED. Otherwise only the name, category and filter fields are checked.
    ''' The draft is not cleaned first, so raw values are validated.
    ''' </summary>
    Public Shared Function ValidateCreationMasters(draft As SilaItemEntryDraft) As VelratoItemCreationResult
        If draft Is Nothing Then
            Return VelratoItemCreationResult.Failure(
                SilaItemCreationStatus.ValidationFailed,
                "ITEM_REQUEST_REQUIRED",
                "بيانات الصنف غير صالحة.",
                "")
        End If

        Dim conStr = SilaSqlExecutor.GetConnectionString()
        Return VelratoItemCreationService.ValidateMasterSelection(New VelratoItemCreationRequest() With {
            .ItemName = draft.ItemName,
            .ItemCategoryID = draft.ItemCategoryID,
            .CategoryCode = draft.CategoryCode,
            .CategoryName = draft.CategoryName,
            .ItemFilterGroupID = draft.ItemFilterGroupID,
            .ItemFilterGroupName = draft.ItemFilterGroupName,
            .ItemFilterClassificationID = draft.ItemFilterClassificationID,
            .ItemFilterClassificationName = draft.ItemFilterClassificationName
        }, conStr)
    End Function

    Private Shared Function InsertRow(con As SqlConnection, tx As SqlTransaction, tableName As String, values As Dictionary(Of String, Object), identityColumn As String) As Long
        Dim filtered = FilterValuesForTable(con, tx, tableName, values)
        If filtered.Count = 0 Then
            Throw New Exception("لا توجد حقول صالحة للحفظ في " & tableName)
        End If

        Dim columns As New List(Of String)()
        Dim parameters As New List(Of String)()
        Dim sqlParams As New List(Of SqlParameter)()
        Dim index As Integer = 0

        For Each pair In filtered
            Dim paramName = "@p" & index.ToString(CultureInfo.InvariantCulture)
            ' Doubling "]" keeps a name containing a bracket from ending the quoted identifier
            ' early.
            columns.Add("[" & pair.Key.Replace("]", "]]") & "]")
            parameters.Add(paramName)
            ' A Nothing value is sent as SQL NULL.
            sqlParams.Add(New SqlParameter(paramName, If(pair.Value, DBNull.Value)))
            index += 1
        Next

        Dim sql = "INSERT INTO [" & tableName.Replace("]", "]]") & "] (" & String.Join(", ", columns.ToArray()) & ") "
        ' OUTPUT INSERTED returns the generated value from the same statement, and ExecuteScalar
        ' reads it below. This check and the one at the Using block must agree, or the command's
        ' shape and how it is read would diverge.
        If Not String.IsNullOrWhiteSpace(identityColumn) AndAlso TableHasColumn(con, tx, tableName, identityColumn) Then
            sql &= "OUTPUT INSERTED.[" & identityColumn.Replace("]", "]]") & "] "
        End If
        sql &= "VALUES (" & String.Join(", ", parameters.ToArray()) & ")"

        Using cmd As New SqlCommand(sql, con, tx)
            For Each item In sqlParams
                cmd.Parameters.Add(item)
            Next

            If Not String.IsNullOrWhiteSpace(identityColumn) AndAlso TableHasColumn(con, tx, tableName, identityColumn) Then
                Dim generated = cmd.ExecuteScalar()
                ' An insert that yields no identity value is treated as a failure.
                If generated Is Nothing OrElse generated Is DBNull.Value Then
                    Throw New Exception("تعذر توليد " & identityColumn & " من " & tableName)
                End If
                Return Convert.ToInt64(generated, CultureInfo.InvariantCulture)
            End If

            cmd.ExecuteNonQuery()
        End Using

        Return 0
    End Function

    ''' <summary>
    ''' Matching against the real columns ignores case. The caller's key spelling is kept in the
    ''' result.
    ''' </summary>
    Private Shared Function FilterValuesForTable(con As SqlConnection, tx As SqlTransaction, tableName As String, values As Dictionary(Of String, Object)) As Dictionary(Of String, Object)
        Dim allowedColumns = LoadTableColumns(con, tx, tableName)
        Dim result As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        For Each pair In values
            If allowedColumns.Contains(pair.Key) Then
                result(pair.Key) = If(pair.Value, DBNull.Value)
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' The name must pass SafeSqlTableName before the query runs. An empty column set throws, which
    ''' also covers a table that does not exist.
    ''' </summary>
    Private Shared Function LoadTableColumns(con As SqlConnection, tx As SqlTransaction, tableName As String) As HashSet(Of String)
        Dim safeName = SafeSqlTableName(tableName)
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using cmd As New SqlCommand("SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@table_name", con, tx)
            cmd.Parameters.Add(New SqlParameter("@table_name", SqlDbType.NVarChar, 128) With {.Value = safeName})
            Using reader = cmd.ExecuteReader()
                While reader.Read()
                    result.Add(Convert.ToString(reader("COLUMN_NAME"), CultureInfo.InvariantCulture).Trim())
                End While
            End Using
        End Using

        If result.Count = 0 Then
            Throw New Exception("الجدول غير موجود أو لا يمكن قراءة حقوله: " & safeName)
        End If

        Return result
    End Function

    ''' <summary>
    ''' True when at least one matching row exists. A null column name is compared as "" and so
    ''' gives False.
    ''' </summary>
    Private Shared Function TableHasColumn(con As SqlConnection, tx As SqlTransaction, tableName As String, columnName As String) As Boolean
        Using cmd As New SqlCommand("SELECT TOP 1 1 FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@table_name AND COLUMN_NAME=@column_name", con, tx)
            cmd.Parameters.Add(New SqlParameter("@table_name", SqlDbType.NVarChar, 128) With {.Value = SafeSqlTableName(tableName)})
            cmd.Parameters.Add(New SqlParameter("@column_name", SqlDbType.NVarChar, 128) With {.Value = If(columnName, "").Trim})
            Dim result = cmd.ExecuteScalar()
            Return result IsNot Nothing AndAlso result IsNot DBNull.Value
        End Using
    End Function

    ''' <summary>
    ''' The secondary label is ItemCode when that column exists and is non-blank, and otherwise the
    ''' id as text. For example, a blank code with id 42 gives "42". Every option gets score 1.
    ''' </summary>
    Private Shared Function BuildOptions(dt As DataTable, matchMode As String) As List(Of VelratoSuggestionOption)
        Dim options As New List(Of VelratoSuggestionOption)()
        For Each row As DataRow In dt.Rows
            Dim itemCode = If(row.Table.Columns.Contains("ItemCode"), Convert.ToString(row("ItemCode"), CultureInfo.InvariantCulture).Trim(), "")
            Dim itemId = Convert.ToString(row("ItemID"), CultureInfo.InvariantCulture).Trim()
            Dim secondaryLabel = If(itemCode <> "", itemCode, itemId)

            options.Add(New VelratoSuggestionOption() With {
                .EntityType = "item",
                .EntityId = Convert.ToInt32(row("ItemID"), CultureInfo.InvariantCulture),
                .Label = Convert.ToString(row("ItemName"), CultureInfo.InvariantCulture).Trim(),
                .SecondaryLabel = secondaryLabel,
                .Score = 1D,
                .MatchMode = matchMode
            })
        Next
        Return options
    End Function

    ''' <summary>
    ''' A null entity, or one with missing fields, gives id 0 and empty labels.
    ''' </summary>
    Private Shared Function ToSuggestion(entity As VelratoEntityRef, matchMode As String, score As Decimal) As VelratoSuggestionOption
        Return New VelratoSuggestionOption() With {
            .EntityType = "item",
            .EntityId = If(entity?.Id, 0),
            .Label = If(entity?.Name, ""),
            .SecondaryLabel = If(entity?.Code, ""),
            .Score = score,
            .MatchMode = matchMode
        }
    End Function

    ''' <summary>
    ''' Null or empty parts leave no double spaces, because whitespace runs are collapsed after
    ''' joining. For example, "Bolt", "" and "M8" give "Bolt M8".
    ''' </summary>
    Private Shared Function BuildFullName(draft As SilaItemEntryDraft) As String
        Dim parts As String() = {
            draft.ItemName,
            draft.CategoryName,
            draft.ItemAlwasf,
            draft.ItemPartNumber,
            draft.ItemModel,
            draft.ItemSecondName,
            draft.ItemStoreName,
            draft.ItemNote
        }
        Return Regex.Replace(String.Join(" ", parts), "\s+", " ").Trim()
    End Function

    ''' <summary>
    ''' Commas are handled before apostrophes turn into spaces, and then whitespace runs collapse.
    ''' For example, "A,B'C" gives "A B C" when allowCommaSpace is True and "AB C" when it is False.
    ''' Null input gives "".
    ''' </summary>
    Private Shared Function CleanText(value As String, allowCommaSpace As Boolean) As String
        Dim result As String = If(value, "").Trim
        If allowCommaSpace Then
            result = result.Replace(",", " ")
        Else
            result = result.Replace(",", "")
        End If
        result = result.Replace("'", " ")
        Return Regex.Replace(result, "\s+", " ").Trim
    End Function

    Private Shared Function CleanBarcode(value As String) As String
        Return If(value, "").Trim.Replace(",", "").Replace("'", "")
    End Function

    ''' <summary>
    ''' Only letters, digits and underscores are allowed, and at least one is required. An empty
    ''' name or "dbo.TblItem" (because of the dot) throws.
    ''' </summary>
    Private Shared Function SafeSqlTableName(value As String) As String
        Dim name As String = If(value, "").Trim
        If Not Regex.IsMatch(name, "^[A-Za-z0-9_]+$") Then
            Throw New Exception("اسم جدول غير صالح.")
        End If
        Return name
    End Function

    ''' <summary>
    ''' Any conversion failure gives 0 instead of an exception.
    ''' </summary>
    Private Shared Function SafeCurrentUserId() As Integer
        Try
            Return Convert.ToInt32(User, CultureInfo.InvariantCulture)
        Catch
            Return 0
        End Try
    End Function
End Class
