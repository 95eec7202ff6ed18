' Builds the SQL text, cache state and helper values that the item-search form uses to query and
' show items. A grid fill is keyed by a signature string built from the current user scope,
' connection, store, filters and query text, and `CancelFillGridRequest` drops the pending token
' source together with that signature. Search text is normalized, escaped and turned into AND-ed
' groups of OR-ed LIKE tests, either with correlated barcode EXISTS tests or with numbered barcode
' LEFT JOINs. The item-table column names must be loaded through `EnsureTblItemColumnNamesAsync`
' before any condition or select list is built, because `HasTblItemColumn` throws until they are
' present.
Imports System.Text
Imports System.Threading
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns

Partial Public Class FrmSearchItem
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Cancels and disposes the current fill token source, then clears the stored signature. The
    ''' signature is cleared even when no source exists, so a later request with the same inputs is
    ''' not treated as one already in flight.
    ''' </summary>
    Private Sub CancelFillGridRequest()
        If _fillGridCTS Is Nothing Then
            _fillGridRequestSignature = String.Empty
            Return
        End If

        ' `Cancel` can throw, for example an AggregateException from registered callbacks. The
        ' empty Catch makes sure that `Dispose` and the field reset still run.
        Try
            _fillGridCTS.Cancel()
        Catch
        End Try

        _fillGridCTS.Dispose()
        _fillGridCTS = Nothing
        _fillGridRequestSignature = String.Empty
    End Sub

    ''' <summary>
    ''' Joins every input that affects the result with "|", so equal strings mean the same user,
    ''' scope, connection, store, flags, filters and query. A null query or extra signature counts
    ''' as empty, and both are trimmed, so "abc " and "abc" give the same signature. Unset filter
    ''' IDs become empty segments: store 5, unchecked and no category gives "...|5|0|...||...".
    ''' </summary>
    Private Function BuildFillGridSignature(Optional ByVal query As String = "",
                                           Optional ByVal extraSignature As String = "") As String
        Dim safeQuery = If(query, String.Empty).Trim()
        Dim safeExtraSignature = If(extraSignature, String.Empty).Trim()

        Return String.Join("|",
            VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity(),
            VelratoWorkspaceAuthorizationService.CurrentScopeIdentity(),
            TelvaBexModule.OBJ.SQLconn.ConnectionString,
            BalanceStoreID.ToString(),
            If(ChSelectAllItem.Checked, "1", "0"),
            If(AllowFatoraItemGroupSheet, "1", "0"),
            DocumentType_Sheet.ToString(),
            If(_selectedItemCategoryID.HasValue, _selectedItemCategoryID.Value.ToString(), ""),
            If(SelectedItemFilterGroupID.HasValue, SelectedItemFilterGroupID.Value.ToString(), ""),
            If(SelectedItemFilterClassificationID.HasValue, SelectedItemFilterClassificationID.Value.ToString(), ""),
            safeQuery,
            AllowedItemFilter(),
            safeExtraSignature)
    End Function

    ''' <summary>
    ''' Splits the normalized text on spaces and ANDs one condition per term, so every word must
    ''' match somewhere. For example, "ab cd" gives " And (…ab…) And (…cd…)". The leading " And "
    ''' lets the caller append the result to an existing WHERE clause. Null, empty or all-space text
    ''' returns an empty string.
    ''' </summary>
    Private Function BuildSearchWherePart(ByVal searchText As String) As String
        Dim safeSearchText As String = If(searchText, String.Empty).Trim()
        If safeSearchText = String.Empty Then Return String.Empty

        safeSearchText = TelvaBexModule.NormalizeArabicText(safeSearchText)
        Dim terms As String() = safeSearchText.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim sb As New StringBuilder()
        Dim hasCondition As Boolean = False
        For Each term In terms
            Dim trimmedTerm As String = term.Trim()
            ' A term can still hold other whitespace such as tabs, which `Trim` removes. A term
            ' made only of such characters becomes empty here and adds no condition.
            If trimmedTerm = String.Empty Then Continue For
            If hasCondition Then sb.Append(" And ")
            sb.Append(BuildSearchCondition(trimmedTerm))
            hasCondition = True
        Next

        If Not hasCondition Then Return String.Empty
        Return " And " & sb.ToString()
    End Function

    ''' <summary>
    ''' Null becomes empty before escaping, so callers get a string back for any input.
    ''' </summary>
    Private Function EscapeSqlText(ByVal value As String) As String
        Return VelratoSqlText.EscapeLikeText(If(value, String.Empty))
    End Function

    Private Function BuildSearchCondition(ByVal searchText As String) As String
        Return BuildSearchConditionCore(EscapeSqlText(searchText), "")
    End Function

    ''' <summary>
    ''' Returns one parenthesized OR group of `LIKE '%text%'` tests over the item ID, barcodes,
    ''' optional item columns, unit names, category code and path, filter group and classification,
    ''' and legacy names. The outer query must alias the item table as `a` and provide joins named
    ''' `cat`, `categoryPath`, `filterGroup`, `filterClassification` and `legacy`. `safeText` is
    ''' inserted verbatim, so callers must pass it already escaped.
    ''' </summary>
    Private Function BuildSearchConditionCore(ByVal safeText As String, ByVal barcodeAlias As String) As String
        Dim sb As New StringBuilder()
        sb.Append("(CONVERT(nvarchar(50), a.ItemID) Like N'%")
        sb.Append(safeText)
        ' With no alias, barcodes are checked by a correlated EXISTS. With an alias, the caller's
        ' LEFT JOIN has already filtered barcodes by this same text, so a non-null alias ItemID
        ' means a barcode matched.
        If barcodeAlias.Length = 0 Then
            sb.Append("%' OR EXISTS (SELECT 1 FROM TblBarcode sb WHERE sb.ItemID=a.ItemID AND sb.ItemBarcode Like N'%")
            sb.Append(safeText)
            sb.Append("%')")
        Else
            sb.Append("%' OR " & barcodeAlias & ".ItemID IS NOT NULL")
        End If
        ' Only columns that exist in the loaded item-table schema are tested, so the condition
        ' fits databases that lack some of them.
        Dim searchableColumns As String() = {"ItemCode", "ItemNo", "ItemName", "ItemAlwasf", "ItemFullName"}
        For Each columnName In searchableColumns
            If HasTblItemColumn(columnName) Then
                sb.Append(" OR a.[")
                ' Doubling "]" keeps the name valid inside square brackets.
                sb.Append(columnName.Replace("]", "]]"))
                sb.Append("] Like N'%")
                sb.Append(safeText)
                sb.Append("%'")
            End If
        Next
        sb.Append(" OR EXISTS (SELECT 1 FROM TblUnity su WHERE su.ItemID=a.ItemID AND su.UnitName Like N'%")
        sb.Append(safeText)
        sb.Append("%')")
        sb.Append(" OR cat.CategoryCode Like N'%")
        sb.Append(safeText)
        sb.Append("%' OR categoryPath.FullPath Like N'%")
        sb.Append(safeText)
        sb.Append("%' OR filterGroup.GroupName Like N'%")
        sb.Append(safeText)
        sb.Append("%' OR filterClassification.ClassificationName Like N'%")
        sb.Append(safeText)
        sb.Append("%' OR legacy.LegacyGroupName Like N'%")
        sb.Append(safeText)
        sb.Append("%' OR legacy.LegacyClassificationName Like N'%")
        sb.Append(safeText)
        sb.Append("%'")
        sb.Append(")")
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Builds a single condition for the whole text. Spaces become "%" after escaping, so they act
    ''' as wildcards: "ab cd" matches "ab…cd" with the words in that order. The escaping itself does
    ''' not touch these inserted "%" characters.
    ''' </summary>
    Private Function BuildLegacySearchWherePart(ByVal searchText As String) As String
        Dim safeSearchText As String = If(searchText, String.Empty).Trim()
        If safeSearchText = String.Empty Then Return String.Empty

        safeSearchText = VelratoSqlText.EscapeLikeText(TelvaBexModule.NormalizeArabicText(safeSearchText)).Replace(" ", "%")
        Return " And " & BuildSearchConditionCore(safeSearchText, "")
    End Function

    ''' <summary>
    ''' Returns the WHERE fragment plus matching barcode JOIN text. Each term gets its own LEFT JOIN
    ''' to distinct barcode ItemIDs, and its condition tests that join's alias instead of running a
    ''' correlated EXISTS. Legacy mode uses one term with spaces turned into "%", and normal mode
    ''' uses one term per word. For empty text, or when no term survives, the result is returned
    ''' without `WherePart` or `BarcodeJoins` being set.
    ''' </summary>
    Private Function BuildBatchedSearchQuery(ByVal searchText As String, ByVal legacySearch As Boolean) As ItemSearchQuery
        Dim result As New ItemSearchQuery()
        Dim safeSearchText = If(searchText, "").Trim()
        If safeSearchText.Length = 0 Then Return result

        safeSearchText = TelvaBexModule.NormalizeArabicText(safeSearchText)
        Dim terms = If(legacySearch,
            New String() {EscapeSqlText(safeSearchText).Replace(" ", "%")},
            safeSearchText.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries))
        Dim conditions As New List(Of String)()
        Dim joins As New StringBuilder()

        For Each term In terms
            ' Legacy terms were escaped whole above, so only normal-mode terms are escaped here,
            ' one by one.
            Dim safeText = If(legacySearch, term, EscapeSqlText(term.Trim()))
            If safeText.Length = 0 Then Continue For

            ' The suffix counts only the terms kept so far, so aliases stay unique and contiguous.
            ' For example, "ab cd" yields `searchBarcode0` and `searchBarcode1`.
            Dim barcodeAlias = "searchBarcode" & conditions.Count.ToString(Globalization.CultureInfo.InvariantCulture)
            joins.Append(" LEFT JOIN (SELECT DISTINCT ItemID FROM dbo.TblBarcode WHERE ItemBarcode Like N'%")
            joins.Append(safeText)
            joins.Append("%') ")
            joins.Append(barcodeAlias)
            joins.Append(" ON ")
            joins.Append(barcodeAlias)
            joins.Append(".ItemID=a.ItemID ")
            conditions.Add(BuildSearchConditionCore(safeText, barcodeAlias))
        Next

        If conditions.Count = 0 Then Return result

        result.WherePart = " And " & String.Join(" And ", conditions)
        result.BarcodeJoins = joins.ToString()
        Return result
    End Function

    ''' <summary>
    ''' Resets the shared lookup cache and the column-name state under the shared lock, so the next
    ''' `EnsureTblItemColumnNamesAsync` starts a fresh load. Filter lookups are marked unloaded, and
    ''' the read-only loader's session cache is dropped as well.
    ''' </summary>
    Private Sub ClearSearchLookupCache()
        SyncLock SearchLookupCacheLock
            SearchLookupCache.Clear()
            _itemColumnWarmupTask = Nothing
            _tblItemColumnNames = Nothing
        End SyncLock
        _itemFilterController = Nothing
        _itemFilterLookupConnectionString = String.Empty
        _itemFilterLookupsLoaded = False
        VelratoReadOnlyDataLoader.ClearSessionCache()
    End Sub

    ''' <summary>
    ''' Returns a completed task once the column names exist. Otherwise it returns the warmup task
    ''' already in progress, so concurrent callers share a single load, and it starts a new load
    ''' only when there is none or the previous one was cancelled or faulted. An in-progress task is
    ''' reused even though it was started with another caller's token.
    ''' </summary>
    Private Function EnsureTblItemColumnNamesAsync(ByVal cancellationToken As CancellationToken) As Task
        SyncLock SearchLookupCacheLock
            If _tblItemColumnNames IsNot Nothing Then Return Task.CompletedTask

            If _itemColumnWarmupTask Is Nothing OrElse _itemColumnWarmupTask.IsCanceled OrElse _itemColumnWarmupTask.IsFaulted Then
                _itemColumnWarmupTask = LoadTblItemColumnNamesAsync(cancellationToken)
            End If
            Return _itemColumnWarmupTask
        End SyncLock
    End Function

    ''' <summary>
    ''' Throws InvalidOperationException until the column names have been loaded, so every SQL
    ''' builder here must run after `EnsureTblItemColumnNamesAsync` completes.
    ''' </summary>
    Private Function HasTblItemColumn(ByVal columnName As String) As Boolean
        If _tblItemColumnNames Is Nothing Then Throw New InvalidOperationException("لم يكتمل تحميل وصف أعمدة الأصناف.")
        Return _tblItemColumnNames.Contains(columnName)
    End Function

    ''' <summary>
    ''' Always yields a column aliased to its own name, so the result set keeps the same shape
    ''' whatever the schema. For example, an existing `ItemCode` gives "a.[ItemCode] AS [ItemCode]",
    ''' and a missing one with fallback "0" gives "0 AS [ItemCode]".
    ''' </summary>
    Private Function ItemColumnSql(ByVal columnName As String, Optional ByVal fallbackSql As String = "NULL") As String
        If HasTblItemColumn(columnName) Then Return "a.[" & columnName.Replace("]", "]]") & "] AS [" & columnName.Replace("]", "]]") & "]"
        Return fallbackSql & " AS [" & columnName.Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Converts a stored price by the currency rate on join `d` and rounds it to three decimals.
    ''' For example, 10 × 3.75 gives 37.500. When the column is missing, it returns 0 as
    ''' decimal(18,3).
    ''' </summary>
    Private Function ItemMoneyColumnSql(ByVal columnName As String) As String
        If HasTblItemColumn(columnName) Then Return "CONVERT(decimal(18,3), ROUND(a.[" & columnName.Replace("]", "]]") & "] * d.CurrSarf, 3)) AS [" & columnName.Replace("]", "]]") & "]"
        Return "CAST(0 AS decimal(18,3)) AS [" & columnName.Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Produces the full select list in a fixed order with fixed aliases, using typed placeholders
    ''' for absent columns. The outer query must provide joins `a`, `d`, `cat`, `categoryPath`,
    ''' `filterGroup`, `filterClassification` and `legacy`.
    ''' </summary>
    Private Function BuildSearchSelectList(ByVal currentStoreId As Decimal, ByVal includeItemImage As Boolean) As String
        Dim columns As New List(Of String)
        columns.Add(ItemColumnSql("ItemID", "0"))
        columns.Add(ItemColumnSql("ItemCode", "NULL"))
        columns.Add(ItemColumnSql("ItemCategoryID", "0"))
        columns.Add(ItemColumnSql("ItemFilterGroupID", "0"))
        columns.Add(ItemColumnSql("ItemFilterClassificationID", "0"))
        columns.Add(ItemColumnSql("DefultItemBarcode", "NULL"))
        columns.Add(ItemColumnSql("ItemName", "NULL"))
        columns.Add("REPLACE(ISNULL(categoryPath.FullPath,N''),N' / ',N' \ ') AS [ItemCategory]")
        columns.Add("ISNULL(cat.CategoryCode,N'') AS [ItemCategoryCode]")
        columns.Add("ISNULL(filterGroup.GroupName,N'') AS [ItemFilterGroup]")
        columns.Add("ISNULL(filterClassification.ClassificationName,N'') AS [ItemFilterClassification]")
        columns.Add("ISNULL(legacy.LegacyGroupName,N'') AS [ItemGroup]")
        columns.Add("ISNULL(legacy.LegacyClassificationName,N'') AS [ItemAltasnef]")
        columns.Add(ItemColumnSql("ItemType", "0"))
        columns.Add(ItemColumnSql("ItemAlwasf", "NULL"))
        ' The store balance reads `st` only when a store ID is given. With store 0 it becomes a
        ' constant 0, so no `st` join is referenced.
        If currentStoreId <> 0 Then
            columns.Add("ISNULL(st.StoreMelsavel,0) AS [StoreMelsavel]")
        Else
            columns.Add("CAST(0 AS decimal(18,3)) AS [StoreMelsavel]")
        End If
        columns.Add(ItemColumnSql("ItemCost", "CAST(0 AS decimal(18,3))"))
        columns.Add(ItemMoneyColumnSql("ItemSar"))
        columns.Add(ItemMoneyColumnSql("ItemSarJ"))
        columns.Add(ItemMoneyColumnSql("ItemSarJJ"))
        columns.Add(ItemColumnSql("ItemLastSarShra", "CAST(NULL AS nvarchar(100))"))
        columns.Add(ItemColumnSql("ItemAlraqmAltejary", "NULL"))
        columns.Add(ItemColumnSql("ItemCarName", "NULL"))
        columns.Add(ItemColumnSql("ItemCarModel", "NULL"))
        columns.Add(ItemColumnSql("ItemGlassType", "NULL"))
        columns.Add(ItemColumnSql("ItemGlassColor", "NULL"))
        columns.Add(ItemColumnSql("ItemAlmaqas", "NULL"))
        columns.Add(ItemColumnSql("ItemStoreName", "NULL"))
        ' When images are not requested, a typed NULL keeps the `ItemImage` column present without
        ' reading the image data.
        If includeItemImage Then
            columns.Add(ItemColumnSql("ItemImage", "CAST(NULL AS varbinary(max))"))
        Else
            columns.Add("CAST(NULL AS varbinary(max)) AS [ItemImage]")
        End If
        columns.Add(ItemColumnSql("CarIDNo", "NULL"))
        columns.Add(ItemColumnSql("CarColor", "NULL"))
        columns.Add(ItemColumnSql("CarCountry", "NULL"))
        columns.Add(ItemColumnSql("CarMeter", "NULL"))
        columns.Add(ItemColumnSql("CarYearMade", "CAST(NULL AS date)"))
        columns.Add(ItemColumnSql("CarMoreInfo", "NULL"))
        columns.Add(ItemColumnSql("CarEngine", "NULL"))
        columns.Add(ItemColumnSql("CarStore", "0"))
        columns.Add(ItemColumnSql("CarHajez", "0"))
        columns.Add(ItemColumnSql("CarSale", "0"))
        ' The combined info text is built only when the `SystemEdit_Car` setting equals 1 and both
        ' source columns exist. Otherwise a typed NULL keeps the column present.
        If OBJ.ToDec(ProgDr("SystemEdit_Car"), Nothing) = 1 AndAlso HasTblItemColumn("CarStoreName") AndAlso HasTblItemColumn("CarStoreDate") Then
            ' `ISNULL` on each part keeps a NULL name or date from turning the whole "name | date"
            ' value into NULL.
            columns.Add("(ISNULL(a.[CarStoreName], N'') + N' | ' + ISNULL(CONVERT(nvarchar, a.[CarStoreDate]), N'')) AS [CarStoreInfo]")
        Else
            columns.Add("CAST(NULL AS nvarchar(200)) AS [CarStoreInfo]")
        End If
        If OBJ.ToDec(ProgDr("SystemEdit_Car"), Nothing) = 1 AndAlso HasTblItemColumn("CarHajezName") AndAlso HasTblItemColumn("CarHajezDate") Then
            columns.Add("(ISNULL(a.[CarHajezName], N'') + N' | ' + ISNULL(CONVERT(nvarchar, a.[CarHajezDate]), N'')) AS [CarHajezInfo]")
        Else
            columns.Add("CAST(NULL AS nvarchar(200)) AS [CarHajezInfo]")
        End If
        If OBJ.ToDec(ProgDr("SystemEdit_Car"), Nothing) = 1 AndAlso HasTblItemColumn("CarSaleName") AndAlso HasTblItemColumn("CarSaleDate") Then
            columns.Add("(ISNULL(a.[CarSaleName], N'') + N' | ' + ISNULL(CONVERT(nvarchar, a.[CarSaleDate]), N'')) AS [CarSaleInfo]")
        Else
            columns.Add("CAST(NULL AS nvarchar(200)) AS [CarSaleInfo]")
        End If
        columns.Add(ItemColumnSql("ItemPartNumber", "NULL"))
        columns.Add(ItemColumnSql("ItemModel", "NULL"))
        columns.Add(ItemColumnSql("ItemSecondName", "NULL"))
        columns.Add(ItemColumnSql("ItemMadeYear", "CAST(NULL AS date)"))
        columns.Add(ItemColumnSql("ItemNote", "NULL"))
        columns.Add(ItemColumnSql("ItemTreeName", "NULL"))
        columns.Add(ItemColumnSql("ItemKham1", "NULL"))
        columns.Add(ItemColumnSql("ItemKham2", "NULL"))
        columns.Add(ItemColumnSql("ItemKham3", "NULL"))
        columns.Add(ItemColumnSql("ItemKham1Wazn", "CAST(0 AS decimal(18,3))"))
        columns.Add(ItemColumnSql("ItemKham2Wazn", "CAST(0 AS decimal(18,3))"))
        columns.Add(ItemColumnSql("ItemKham3Wazn", "CAST(0 AS decimal(18,3))"))
        columns.Add(ItemColumnSql("ItemTadlee", "NULL"))
        columns.Add(ItemColumnSql("ItemSenf", "NULL"))
        columns.Add(ItemColumnSql("ItemAltol", "CAST(0 AS decimal(18,3))"))
        columns.Add(ItemColumnSql("ItemAlard", "CAST(0 AS decimal(18,3))"))
        columns.Add(ItemColumnSql("ItemAlertefa", "CAST(0 AS decimal(18,3))"))
        columns.Add(ItemColumnSql("ItemSharehaAltol", "CAST(0 AS decimal(18,3))"))
        columns.Add(ItemColumnSql("ItemSharehaAlard", "CAST(0 AS decimal(18,3))"))
        columns.Add(ItemColumnSql("ItemMasaha", "CAST(0 AS decimal(18,4))"))
        columns.Add(ItemColumnSql("ItemForma", "NULL"))
        columns.Add(ItemColumnSql("ItemAdadInForma", "CAST(0 AS decimal(18,3))"))
        columns.Add(ItemColumnSql("ItemClolorCount", "0"))
        columns.Add(ItemColumnSql("ItemKlasheh", "NULL"))
        columns.Add(ItemColumnSql("MontajColor1", "NULL"))
        columns.Add(ItemColumnSql("MontajColor2", "NULL"))
        columns.Add(ItemColumnSql("MontajColor3", "NULL"))
        columns.Add(ItemColumnSql("MontajColor4", "NULL"))
        columns.Add(ItemColumnSql("MontajColor5", "NULL"))
        columns.Add(ItemColumnSql("ItemTaglef", "NULL"))
        columns.Add(ItemColumnSql("ItemTransfer", "NULL"))
        columns.Add(ItemColumnSql("MontajNote", "NULL"))
        columns.Add("d.CurrName AS [ItemCurrName]")
        Return String.Join(", ", columns)
    End Function

    ''' <summary>
    ''' Returns True only for the field names listed. A null column or a null FieldName gives False.
    ''' </summary>
    Private Function ShouldWrapSearchColumn(ByVal gridColumn As GridColumn) As Boolean
        If gridColumn Is Nothing Then Return False

        Select Case If(gridColumn.FieldName, String.Empty)
            Case "ItemName", "ItemFilterGroup", "ItemFilterClassification", "ItemAlwasf", "ItemAlraqmAltejary",
                 "ItemCarName", "ItemCarModel", "ItemGlassType", "ItemGlassColor", "ItemAlmaqas",
                 "ItemStoreName", "CarIDNo", "CarColor", "CarCountry", "CarMoreInfo", "CarStoreInfo",
                 "CarHajezInfo", "CarSaleInfo", "CarEngine", "ItemPartNumber", "ItemModel", "ItemSecondName",
                 "ItemNote", "ItemTreeName", "ItemKham1", "ItemKham2", "ItemKham3", "ItemTadlee", "ItemSenf",
                 "ItemForma", "ItemKlasheh", "MontajColor1", "MontajColor2", "MontajColor3", "MontajColor4",
                 "MontajColor5", "ItemTaglef", "ItemTransfer", "MontajNote", "ItemCurrName"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Shows the two-letter code of the active input language, such as "ar" or "en". Nothing
    ''' happens when the form is unavailable, and the text is assigned only when it differs from
    ''' what is shown.
    ''' </summary>
    Private Sub UpdateLanguageButtonText()
        If IsFormUnavailable() Then Return

        Dim currentLanguage = InputLanguage.CurrentInputLanguage.Culture.TwoLetterISOLanguageName
        If Not String.Equals(BtnLanguage.Text, currentLanguage, StringComparison.Ordinal) Then BtnLanguage.Text = currentLanguage
    End Sub

    ''' <summary>
    ''' Treats DBNull and Nothing as the same value. Two byte arrays are compared element by
    ''' element, because `Object.Equals` on arrays compares references. All other values go through
    ''' `Object.Equals`, which checks type, so a boxed Integer 1 and a Decimal 1 are not equal.
    ''' </summary>
    Private Function AreCellValuesEqual(ByVal leftValue As Object, ByVal rightValue As Object) As Boolean
        If leftValue Is DBNull.Value Then leftValue = Nothing
        If rightValue Is DBNull.Value Then rightValue = Nothing
        If leftValue Is Nothing OrElse rightValue Is Nothing Then Return leftValue Is Nothing AndAlso rightValue Is Nothing

        Dim leftBytes = TryCast(leftValue, Byte())
        Dim rightBytes = TryCast(rightValue, Byte())
        If leftBytes IsNot Nothing AndAlso rightBytes IsNot Nothing Then
            If leftBytes.Length <> rightBytes.Length Then Return False
            For index = 0 To leftBytes.Length - 1
                If leftBytes(index) <> rightBytes(index) Then Return False
            Next
            Return True
        End If

        Return Object.Equals(leftValue, rightValue)
    End Function
End Class
