' Loads one item's count details for a store and saves counted lines into a draft inventory-count
' session. Single-line and batch saves each open a serializable transaction. Inside it,
' LoadHeaderWithSheetChecks reads and validates the session header, and the requests then go to
' SaveLinesChunk. Batch saves validate every line and reject repeated item and expiry-date pairs
' before any write. They then send the requests in chunks of SaveLineChunkSize and flag only the
' final chunk. BuildItemDetailsSetStatement produces one parameterized VALUES query that resolves
' item, unit, cost and sheet permission for a whole chunk. Any exception rolls back the whole
' transaction, so a failed batch leaves no lines behind.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

Partial Public NotInheritable Class SilaItemJardMemoService

    ''' <summary>
    ''' Batch requests are handed to SaveLinesChunk this many at a time. For example, 45 lines
    ''' become chunks of 20, 20 and 5 at offsets 0, 20 and 40.
    ''' </summary>
    Private Const SaveLineChunkSize As Integer = 20

    ''' <summary>
    ''' Returns an empty table without touching the database when itemId is not positive, and throws
    ''' when no store is chosen. The query yields at most one row. Deleted items, ItemType 1 and
    ''' items with no TblStoreItem row for the store are excluded. BookKmia is the store balance
    ''' when no expiry date is given, otherwise the sum of that date's balances. Cost prefers the
    ''' newest non-deleted line for the item in this session and falls back to the item card cost.
    ''' </summary>
    Public Shared Function LoadItemDetails(itemId As Long, storeId As Long, sheetId As Long, Optional unitId As Long = 0, Optional slahiaDateText As String = "", Optional sessionId As Long = 0) As DataTable
        If itemId <= 0 Then Return New DataTable()
        If storeId <= 0 Then Throw New Exception("اختر مخزن الجرد أولاً.")
        EnsureSchema()

        Using con As New SqlConnection(GetConnectionString())
            con.Open()
            ' Runs on the opened connection with no transaction, before the details query
            ' executes.
            EnsureItemAllowedForSheet(con, Nothing, sheetId, itemId)
            ' The WHERE clause is extended with the fragment returned by
            ' SilaItemMasterQueryHelper.StandardItemFilter for alias "i". The ORDER BY puts the
            ' default unit first, so TOP(1) picks it when several unit rows match.
            Using cmd As New SqlCommand("
SELECT TOP(1)
        i.ItemID,
        ISNULL(i.ItemName,N'') AS ItemName,
        ISNULL(i.DefultItemBarcode,N'') AS DefultItemBarcode,
        i.ItemCategoryID,
        REPLACE(ISNULL(categoryPath.FullPath,N''),N' / ',N' \ ') AS ItemCategory,
       i.ItemFilterGroupID,
       i.ItemFilterClassificationID,
       CASE ISNULL(i.ItemType,0)
            WHEN 0 THEN N'صنف'
            WHEN 1 THEN N'خدمة'
            WHEN 2 THEN N'مواد خام'
            WHEN 3 THEN N'منتج'
            WHEN 4 THEN N'إضافات'
            ELSE CONVERT(nvarchar(50),ISNULL(i.ItemType,0)) END AS ItemTypeName,
       ISNULL(filterGroup.GroupName,N'') AS ItemFilterGroup,
       ISNULL(filterClassification.ClassificationName,N'') AS ItemFilterClassification,
       ISNULL(legacy.LegacyGroupName,N'') AS ItemGroup,ISNULL(legacy.LegacyClassificationName,N'') AS ItemAltasnef,
       ISNULL(i.ItemAlwasf,N'') AS ItemAlwasf,
       ISNULL(i.ItemHasSlahia,0) AS ItemHasSlahia,
       ISNULL(lcost.ItemCost,ISNULL(i.ItemCost,0)) AS ItemCost,
       ISNULL(u.UnitID,0) AS UnitID,
       ISNULL(u.UnitName,N'') AS UnitName,
       ISNULL(u.UnitKmia,1) AS UnitKmia,
       CAST(CASE WHEN @slahia_date IS NULL
                 THEN ISNULL((SELECT TOP(1) StoreMelsavel FROM dbo.TblStoreItem WHERE ItemID=i.ItemID AND StoreID=@store_id),0)
                 ELSE ISNULL((SELECT SUM(ISNULL(SlahiaMelsavel,0)) FROM dbo.TblSlahiaDate WHERE ItemID=i.ItemID AND StoreID=@store_id AND SlahiaDate=@slahia_date),0)
            END AS decimal(18,3)) AS BookKmia
 FROM dbo.TblItem i WITH (NOLOCK)
 LEFT JOIN dbo.ViewItemCategoryPath categoryPath WITH (NOLOCK) ON categoryPath.CategoryID=i.ItemCategoryID
 LEFT JOIN dbo.TblItemFilterGroup filterGroup WITH (NOLOCK) ON filterGroup.FilterGroupID=i.ItemFilterGroupID AND filterGroup.Del=0
 LEFT JOIN dbo.TblItemLegacyTaxonomy legacy ON legacy.ItemID=i.ItemID
 LEFT JOIN dbo.TblItemFilterClassification filterClassification WITH (NOLOCK) ON filterClassification.FilterClassificationID=i.ItemFilterClassificationID AND (filterClassification.FilterGroupID=i.ItemFilterGroupID OR (filterClassification.FilterGroupID IS NULL AND i.ItemFilterGroupID IS NULL)) AND filterClassification.Del=0
LEFT JOIN dbo.TblUnity u WITH (NOLOCK) ON u.ItemID=i.ItemID AND ((@unit_id=0 AND ISNULL(u.UnitDefult,0)=1) OR u.UnitID=@unit_id)
OUTER APPLY (
    SELECT TOP(1) l.ItemCost
    FROM dbo.TblItemJardMemoLine l WITH (NOLOCK)
    WHERE @session_id>0 AND l.SessionID=@session_id AND l.ItemID=i.ItemID AND ISNULL(l.Del,0)<>1
    ORDER BY l.JardSessionLineID DESC
) lcost
WHERE i.ItemID=@item_id
  AND ISNULL(i.Del,0)<>1
  AND ISNULL(i.ItemType,0)<>1" & SilaItemMasterQueryHelper.StandardItemFilter(GetConnectionString(), "i") & "
  AND EXISTS (SELECT 1 FROM dbo.TblStoreItem si WITH (NOLOCK) WHERE si.ItemID=i.ItemID AND si.StoreID=@store_id)
ORDER BY CASE WHEN ISNULL(u.UnitDefult,0)=1 THEN 0 ELSE 1 END", con)
                cmd.Parameters.Add(New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId})
                cmd.Parameters.Add(New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId})
                ' A unitId of 0 makes the unit join match only the item's default unit; any other
                ' value matches that exact UnitID.
                cmd.Parameters.Add(New SqlParameter("@unit_id", SqlDbType.BigInt) With {.Value = unitId})
                ' A sessionId of 0 makes the @session_id>0 guard false, so the session cost lookup
                ' finds nothing and ItemCost falls back to the item card.
                cmd.Parameters.Add(New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId})
                Dim slahiaValue As Object = DBNull.Value
                Dim slahiaDate As Date
                ' Appending "" turns Nothing into an empty string so Trim cannot throw. Text that
                ' does not parse under the current culture leaves DBNull, which switches BookKmia
                ' to the whole store balance; a parsed value keeps only its date part.
                If Date.TryParse((slahiaDateText & "").Trim(), slahiaDate) Then slahiaValue = slahiaDate.Date
                cmd.Parameters.Add(New SqlParameter("@slahia_date", SqlDbType.Date) With {.Value = slahiaValue})
                Dim dt As New DataTable()
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
                Return dt
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Same save as SaveLineWithWarnings, with the warnings list discarded.
    ''' </summary>
    Public Shared Sub SaveLine(sessionId As Long, itemId As Long, unitId As Long, physicalQty As Decimal, slahiaDateText As String, sourceKind As String, note As String, itemName As String, itemGroup As String, itemAltasnef As String, itemAlwasf As String, itemCost As Decimal)
        SaveLineWithWarnings(sessionId, itemId, unitId, physicalQty, slahiaDateText, sourceKind, note, itemName, itemGroup, itemAltasnef, itemAlwasf, itemCost)
    End Sub

    ''' <summary>
    ''' All argument checks run before any connection is opened. Names are trimmed first, so a name
    ''' of only spaces is rejected as empty. This single-line path sets UpdateItemCard to True,
    ''' which the batch path does not. Warnings are whatever SaveLinesChunk adds to the list.
    ''' </summary>
    Public Shared Function SaveLineWithWarnings(sessionId As Long, itemId As Long, unitId As Long, physicalQty As Decimal, slahiaDateText As String, sourceKind As String, note As String, itemName As String, itemGroup As String, itemAltasnef As String, itemAlwasf As String, itemCost As Decimal) As List(Of SilaItemJardMemoSaveWarning)
        Dim warnings As New List(Of SilaItemJardMemoSaveWarning)
        If sessionId <= 0 Then Throw New Exception("افتح أو أنشئ مسودة جرد أولاً.")
        If itemId <= 0 Then Throw New Exception("اختر الصنف أولاً.")
        If physicalQty < 0D Then Throw New Exception("كمية الجرد الفعلية لا يمكن أن تكون سالبة.")
        itemName = (itemName & "").Trim()
        itemGroup = (itemGroup & "").Trim()
        itemAltasnef = (itemAltasnef & "").Trim()
        itemAlwasf = (itemAlwasf & "").Trim()
        If itemName = "" Then Throw New Exception("اسم الصنف لا يمكن أن يكون فارغاً.")
        If itemCost < 0D Then Throw New Exception("تكلفة الصنف لا يمكن أن تكون سالبة.")
        ' The cost is rounded by RoundUnitCost before the transaction, so the stored and compared
        ' value is the rounded one.
        itemCost = VelratoInventoryCountCalculator.RoundUnitCost(itemCost)
        EnsureSchema()
        Using con As New SqlConnection(GetConnectionString())
            con.Open()
            ' Serializable isolation keeps the header read and the line writes inside one
            ' transaction.
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                Try
                    Dim header As JardSessionHeader = Nothing
                    ' Passing True asks HeaderSelectSql for its locking form of the header query.
                    LoadHeaderWithSheetChecks(con, tx, sessionId, True, header)
                    Dim request As New JardSaveLineRequest With {
                        .ItemId = itemId,
                        .UnitId = unitId,
                        .PhysicalQty = physicalQty,
                        .SlahiaDateText = slahiaDateText,
                        .SourceKind = sourceKind,
                        .Note = note,
                        .ItemName = itemName,
                        .ItemGroup = itemGroup,
                        .ItemAltasnef = itemAltasnef,
                        .ItemAlwasf = itemAlwasf,
                        .RequestedItemCost = itemCost,
                        .UpdateItemCard = True,
                        .AutoFillMode = Nothing,
                        .RowNumber = 0
                    }
                    ' A one-element chunk flagged as the final chunk.
                    SaveLinesChunk(con, tx, header, New List(Of JardSaveLineRequest) From {request}, True, warnings)
                    tx.Commit()
                Catch
                    ' Rollback sits in its own Try so a rollback failure cannot replace the
                    ' original exception, which Throw then rethrows unchanged.
                    Try : tx.Rollback() : Catch : End Try
                    Throw
                End Try
            End Using
        End Using
        Return warnings
    End Function

    ''' <summary>
    ''' Batches two or three statements into one round trip: the header at index 0, an optional
    ''' group-permission check, then the sheet existence count. When CurrentUserNo returns 7 the
    ''' indexes are 0, 1 and 2. When it returns 0 the group check is skipped and the sheet count
    ''' moves to index 1.
    ''' </summary>
    Private Shared Sub LoadHeaderWithSheetChecks(con As SqlConnection, tx As SqlTransaction, sessionId As Long, lockForUpdate As Boolean, ByRef header As JardSessionHeader)
        Dim sql As New StringBuilder()
        Dim parameters As New List(Of SqlParameter)
        AppendBatchedStatement(sql, parameters, 0, HeaderSelectSql(lockForUpdate, False), New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId})

        Dim currentUser = CurrentUserNo()
        Dim groupIndex = -1
        If currentUser <> 0 Then
            groupIndex = 1
            ' The sheet is taken from the session row as SheetID, or DocumentType when SheetID is
            ' 0 or null. The result is 1 only if the user's GroupNo is linked to that sheet in
            ' TblGroupAndSheet.
            AppendBatchedStatement(sql, parameters, groupIndex, "
SELECT CASE WHEN EXISTS (
    SELECT 1
    FROM dbo.TblGroupAndSheet gs WITH (NOLOCK)
    WHERE gs.SheetID=(SELECT TOP(1) COALESCE(NULLIF(SheetID,0),DocumentType) FROM dbo.TblItemJardMemo WHERE JardSessionID=@session_id)
      AND gs.GroupNo=(SELECT TOP(1) GroupNo FROM dbo.TblUser WITH (NOLOCK) WHERE UserNo=@user_no)
) THEN 1 ELSE 0 END",
                New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId},
                New SqlParameter("@user_no", SqlDbType.BigInt) With {.Value = currentUser})
        End If

        ' Follows the group check when it was added, otherwise takes index 1.
        Dim sheetIndex = If(groupIndex >= 0, groupIndex + 1, 1)
        AppendBatchedStatement(sql, parameters, sheetIndex, "SELECT COUNT(1) FROM dbo.TblSheet WHERE SheetID=(SELECT TOP(1) COALESCE(NULLIF(SheetID,0),DocumentType) FROM dbo.TblItemJardMemo WHERE JardSessionID=@session_id) AND ISNULL(Del,0)<>1",
            New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId})

        Dim tables = ExecuteBatchedTables(con, tx, sql.ToString(), parameters)
        ' Fewer result sets than expected, or an empty header set, means the session row was not
        ' found.
        If tables.Count <= sheetIndex OrElse tables(0).Rows.Count = 0 Then Throw New Exception("مسودة الجرد غير موجودة.")
        header = ReadHeaderFromReaderUntyped(tables(0).Rows(0))
        ' Checks run in a fixed order, and each throws on failure: draft state, group permission,
        ' store and cost-centre scope, then sheet existence.
        EnsureDraft(header)
        If groupIndex >= 0 AndAlso SafeInt(BatchedScalar(tables, groupIndex)) <> 1 Then Throw New Exception("ليست لديك صلاحية استخدام دفتر مذكرة الجرد المحدد.")
        EnsureUserStoreAndCostScope(header.StoreID, header.TreeCostID)
        If SafeInt(BatchedScalar(tables, sheetIndex)) = 0 Then Throw New Exception("دفتر مذكرة الجرد المحدد غير موجود.")
    End Sub

    ''' <summary>
    ''' Copies the batched header row into a JardSessionHeader. Numeric columns go through SafeDec
    ''' and are then narrowed to Long. SheetID falls back to DocumentType when it is 0, the same
    ''' rule the SQL uses.
    ''' </summary>
    Private Shared Function ReadHeaderFromReaderUntyped(row As DataRow) As JardSessionHeader
        Dim header As New JardSessionHeader()
        header.SessionID = CType(SafeDec(row("JardSessionID")), Long)
        header.SheetID = CType(SafeDec(row("SheetID")), Long)
        If header.SheetID = 0 Then header.SheetID = CType(SafeDec(row("DocumentType")), Long)
        header.SheetName = SafeString(row("SheetName"))
        header.TblNoName = SafeString(row("TblNoName"))
        header.StoreID = CType(SafeDec(row("StoreID")), Long)
        header.StoreName = SafeString(row("StoreName"))
        header.TreeCostID = CType(SafeDec(row("TreeCostID")), Long)
        header.TreeCostName = SafeString(row("TreeCostName"))
        header.ShiftID = CType(SafeDec(row("ShiftID")), Long)
        header.SessionStatus = SafeString(row("SessionStatus"))
        header.FatoraID = CType(SafeDec(row("FatoraID")), Long)
        header.DocumentNo = SafeString(row("DocumentNo"))
        header.QaidID = CType(SafeDec(row("QaidID")), Long)
        header.ApprovalMovementID = CType(SafeDec(row("ApprovalMovementID")), Long)
        ' When ApprovalDate is null, EditDate is used instead; if both are null, the field keeps
        ' its default value.
        If row("ApprovalDate") IsNot DBNull.Value Then
            header.ApprovalDate = CDate(row("ApprovalDate")).Date
        ElseIf row("EditDate") IsNot DBNull.Value Then
            header.ApprovalDate = CDate(row("EditDate")).Date
        End If
        ' The time follows the same ApprovalTime-then-EditTime fallback as the date.
        If row("ApprovalTime") IsNot DBNull.Value Then
            header.ApprovalTime = HeaderTimeOf(row("ApprovalTime"))
        ElseIf row("EditTime") IsNot DBNull.Value Then
            header.ApprovalTime = HeaderTimeOf(row("EditTime"))
        End If
        header.StopFatoraQaid = CType(SafeDec(row("StopFatoraQaid")), Long)
        ' This header field is filled from the column SheetTreeID_AjezFaiedStore.
        header.SheetAdjustmentAccountID = CType(SafeDec(row("SheetTreeID_AjezFaiedStore")), Long)
        header.SkipSetItemOrHesabMelsavel = CType(SafeDec(row("SkipSetItemOrHesabMelsavel")), Long)
        Return header
    End Function

    ''' <summary>
    ''' Accepts a TimeSpan as is, takes TimeOfDay from a DateTime, and otherwise parses the
    ''' invariant-culture text, so "13:45:00" gives 13h45m. Anything unparseable yields
    ''' TimeSpan.Zero rather than an error.
    ''' </summary>
    Private Shared Function HeaderTimeOf(value As Object) As TimeSpan
        If TypeOf value Is TimeSpan Then Return CType(value, TimeSpan)
        If TypeOf value Is DateTime Then Return CType(value, DateTime).TimeOfDay
        Dim parsed As TimeSpan
        If TimeSpan.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), CultureInfo.InvariantCulture, parsed) Then Return parsed
        Return TimeSpan.Zero
    End Function

    ''' <summary>
    ''' Returns only the saved count; warnings are dropped.
    ''' </summary>
    Public Shared Function SaveLinesBatch(sessionId As Long, lines As IList(Of SilaItemJardMemoImportLine), sourceKind As String, Optional progress As IProgress(Of String) = Nothing) As Integer
        Return SaveLinesBatchWithWarnings(sessionId, lines, sourceKind, progress).SavedCount
    End Function

    ''' <summary>
    ''' Every line is validated and turned into a request before any chunk is written. The first
    ''' failing line therefore aborts the batch with nothing saved, and the SavedCount and warnings
    ''' come only from a committed run.
    ''' </summary>
    Public Shared Function SaveLinesBatchWithWarnings(sessionId As Long, lines As IList(Of SilaItemJardMemoImportLine), sourceKind As String, Optional progress As IProgress(Of String) = Nothing) As SilaItemJardMemoBatchSaveResult
        Dim result As New SilaItemJardMemoBatchSaveResult()
        If sessionId <= 0 Then Throw New Exception("افتح أو أنشئ مسودة جرد أولاً.")
        If lines Is Nothing OrElse lines.Count = 0 Then Throw New Exception("لا توجد أسطر جرد للحفظ.")
        EnsureSchema()

        Using con As New SqlConnection(GetConnectionString())
            con.Open()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                ' Declared outside the Try so the Catch can prefix the row number. After the
                ' validation loop it still refers to the final line, so errors raised while saving
                ' chunks carry that line's row number.
                Dim currentLine As SilaItemJardMemoImportLine = Nothing
                Try
                    Dim header As JardSessionHeader = Nothing
                    LoadHeaderWithSheetChecks(con, tx, sessionId, True, header)
                    ' Ordinal comparison matters here because the keys are built from
                    ' invariant-culture text.
                    Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
                    Dim requests As New List(Of JardSaveLineRequest)()

                    For i = 0 To lines.Count - 1
                        currentLine = lines(i)
                        If currentLine.ItemID <= 0 Then Throw New Exception("اختر الصنف أولاً.")
                        If currentLine.PhysicalQty < 0D Then Throw New Exception("كمية الجرد الفعلية لا يمكن أن تكون سالبة.")
                        If currentLine.ItemCost.HasValue AndAlso currentLine.ItemCost.Value < 0D Then Throw New Exception("تكلفة الصنف لا يمكن أن تكون سالبة.")

                        ' The key joins the item id with the invariant text of the parsed expiry
                        ' value. Lines are therefore compared after parsing, and two spellings of
                        ' the same date for one item collide.
                        Dim key = currentLine.ItemID.ToString(CultureInfo.InvariantCulture) & "|" & Convert.ToString(ParseSqlDateOrDbNull(currentLine.SlahiaDateText), CultureInfo.InvariantCulture)
                        ' A repeated pair fails the whole batch before anything is written.
                        If Not seen.Add(key) Then Throw New Exception("الصنف مكرر بنفس تاريخ الصلاحية داخل البيانات الملصقة.")
                        ' Batch requests carry no names and set UpdateItemCard to False.
                        ' RequestedItemCost stays nullable, so a line without a cost passes
                        ' Nothing instead of zero.
                        requests.Add(New JardSaveLineRequest With {
                            .ItemId = currentLine.ItemID,
                            .UnitId = currentLine.UnitID,
                            .PhysicalQty = currentLine.PhysicalQty,
                            .SlahiaDateText = currentLine.SlahiaDateText,
                            .SourceKind = sourceKind,
                            .Note = currentLine.Note,
                            .ItemName = Nothing,
                            .ItemGroup = Nothing,
                            .ItemAltasnef = Nothing,
                            .ItemAlwasf = Nothing,
                            .RequestedItemCost = currentLine.ItemCost,
                            .UpdateItemCard = False,
                            .AutoFillMode = Nothing,
                            .RowNumber = currentLine.RowNumber
                        })
                    Next

                    ' Offsets step by SaveLineChunkSize, and GetRange takes the smaller of the
                    ' chunk size and the remainder.
                    For offset = 0 To requests.Count - 1 Step SaveLineChunkSize
                        Dim amount = Math.Min(SaveLineChunkSize, requests.Count - offset)
                        Dim chunk = requests.GetRange(offset, amount)
                        ' The final-chunk flag is True only when this chunk reaches the end of the
                        ' list.
                        SaveLinesChunk(con, tx, header, chunk, offset + amount >= requests.Count, result.Warnings)
                        ' Reports a running total; with 45 lines the messages show 20, 40 and then
                        ' 45 of 45.
                        If progress IsNot Nothing Then progress.Report("حفظ سطر الجرد " & (offset + amount).ToString(CultureInfo.InvariantCulture) & " من " & lines.Count.ToString(CultureInfo.InvariantCulture))
                    Next

                    tx.Commit()
                    ' Set only after Commit succeeds; it equals the input count because any
                    ' failure throws instead.
                    result.SavedCount = lines.Count
                    Return result
                Catch ex As Exception
                    Try : tx.Rollback() : Catch : End Try
                    ' If no line was reached, for example when the header check failed, the
                    ' exception is rethrown unchanged.
                    If currentLine Is Nothing Then Throw
                    ' Wraps the error with the row number prefix and keeps the original as
                    ' InnerException.
                    Throw New Exception("صف " & currentLine.RowNumber.ToString(CultureInfo.InvariantCulture) & ": " & ex.Message, ex)
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Builds one request from separate arguments and sends it as a non-final chunk with no
    ''' warnings list.
    ''' </summary>
    Private Shared Sub SaveLineCore(con As SqlConnection, tx As SqlTransaction, header As JardSessionHeader, sessionId As Long, itemId As Long, unitId As Long, physicalQty As Decimal, slahiaDateText As String, sourceKind As String, note As String, itemName As String, itemGroup As String, itemAltasnef As String, itemAlwasf As String, requestedItemCost As Decimal?, updateItemCard As Boolean)
        Dim request As New JardSaveLineRequest With {
            .ItemId = itemId,
            .UnitId = unitId,
            .PhysicalQty = physicalQty,
            .SlahiaDateText = slahiaDateText,
            .SourceKind = sourceKind,
            .Note = note,
            .ItemName = itemName,
            .ItemGroup = itemGroup,
            .ItemAltasnef = itemAltasnef,
            .ItemAlwasf = itemAlwasf,
            .RequestedItemCost = requestedItemCost,
            .UpdateItemCard = updateItemCard,
            .AutoFillMode = Nothing,
            .RowNumber = 0
        }
        SaveLinesChunk(con, tx, header, New List(Of JardSaveLineRequest) From {request}, False, Nothing)
    End Sub

    Private Shared Sub BuildItemDetailsSetStatement(ByRef sql As String, parameters As List(Of SqlParameter), requests As IList(Of JardSaveLineRequest), header As JardSessionHeader)
        Dim values As New StringBuilder()
        For i = 0 To requests.Count - 1
            If values.Length > 0 Then values.Append(",")
            Dim posName = "@pos" & i.ToString(CultureInfo.InvariantCulture)
            Dim itemName = "@item" & i.ToString(CultureInfo.InvariantCulture)
            Dim unitName = "@unit" & i.ToString(CultureInfo.InvariantCulture)
            ' The CASTs fix the column types of the VALUES rows, whatever types the parameters
            ' carry.
            values.Append("(CAST(" & posName & " AS int),CAST(" & itemName & " AS bigint),CAST(" & unitName & " AS bigint))")
            parameters.Add(New SqlParameter(posName, SqlDbType.Int) With {.Value = i + 1})
            parameters.Add(New SqlParameter(itemName, SqlDbType.BigInt) With {.Value = requests(i).ItemId})
            parameters.Add(New SqlParameter(unitName, SqlDbType.BigInt) With {.Value = requests(i).UnitId})
        Next

        Dim setSql As New StringBuilder()
        ' Allowed is 1 when the sheet does not have AllowFatoraItemGroupSheet set, or when the
        ' item appears in ViewItemEffectiveSheetScope for it. An explicit unit must belong to the
        ' item. Unit 0 picks the default unit or UnitID 0, default first and then the lowest id,
        ' and an unmatched unit reads as UnitID 0 with UnitKmia 1. Items that are deleted, of type
        ' 1 or not stocked in the store produce no row, so their Pos is missing from the result.
        setSql.Append("
SELECT v.Pos,
       i.ItemID,
       ISNULL(i.ItemName,N'') AS ItemName,
       i.ItemCategoryID,
       ISNULL(i.ItemAlwasf,N'') AS ItemAlwasf,
       ISNULL(i.ItemHasSlahia,0) AS ItemHasSlahia,
       ISNULL(lcost.ItemCost,ISNULL(i.ItemCost,0)) AS ItemCost,
       ISNULL(u.UnitID,0) AS UnitID,
       ISNULL(u.UnitName,N'') AS UnitName,
       ISNULL(u.UnitKmia,1) AS UnitKmia,
       CASE WHEN NOT EXISTS(SELECT 1 FROM dbo.TblSheet s WHERE s.SheetID=@sheet_id AND ISNULL(s.AllowFatoraItemGroupSheet,0)=1)
            THEN 1
            WHEN EXISTS(SELECT 1 FROM dbo.ViewItemEffectiveSheetScope cs WHERE cs.SheetID=@sheet_id AND cs.ItemID=i.ItemID)
            THEN 1 ELSE 0 END AS Allowed
FROM (VALUES " & values.ToString() & ") AS v(Pos,ItemID,UnitID)
INNER JOIN dbo.TblItem i WITH (NOLOCK) ON i.ItemID=v.ItemID
OUTER APPLY (
    SELECT TOP(1) uc.UnitID, uc.UnitName, uc.UnitKmia
    FROM (
        SELECT uu.UnitID, uu.UnitName, uu.UnitKmia, uu.UnitDefult
        FROM dbo.TblUnity uu WITH (NOLOCK)
        WHERE v.UnitID<>0 AND uu.UnitID=v.UnitID AND uu.ItemID=i.ItemID
        UNION ALL
        SELECT uu.UnitID, uu.UnitName, uu.UnitKmia, uu.UnitDefult
        FROM dbo.TblUnity uu WITH (NOLOCK)
        WHERE v.UnitID=0 AND uu.ItemID=i.ItemID AND (ISNULL(uu.UnitDefult,0)=1 OR uu.UnitID=0)
    ) uc
    ORDER BY CASE WHEN ISNULL(uc.UnitDefult,0)=1 THEN 0 ELSE 1 END, uc.UnitID
) u
OUTER APPLY (
    SELECT TOP(1) l.ItemCost
    FROM dbo.TblItemJardMemoLine l WITH (NOLOCK)
    WHERE @session_id>0 AND l.SessionID=@session_id AND l.ItemID=i.ItemID AND ISNULL(l.Del,0)<>1
    ORDER BY l.JardSessionLineID DESC
) lcost
WHERE ISNULL(i.Del,0)<>1
  AND ISNULL(i.ItemType,0)<>1
  AND EXISTS (SELECT 1 FROM dbo.TblStoreItem si WITH (NOLOCK) WHERE si.ItemID=i.ItemID AND si.StoreID=@store_id)")

        ' The query text is returned through the ByRef argument; the VALUES list is already
        ' embedded in it.
        sql = setSql.ToString()

        ' The shared parameters come from the loaded header, so sheet scope, store and session
        ' cost always match the session being saved.
        parameters.Add(New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = header.SheetID})
        parameters.Add(New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID})
        parameters.Add(New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = header.SessionID})
    End Sub

End Class
