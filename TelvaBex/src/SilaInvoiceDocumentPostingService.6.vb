' Deletes or restores a saved source document of form type 14 that already has accepted
' effective-correction links, all inside the caller's serializable transaction.
' ChangeEffectiveLifecycleNativeWithin captures the acting authority, loads the manufacturing
' batch, builds a posting request and calls ChangeEffectiveLifecycleWithin while holding a batch
' writer scope. That method checks the document's state and blockers, withdraws any pending effect
' through SaveEffectiveWithin, and flips the Del flag and stamp columns. It then re-reads the
' header and compares text fingerprints of details, journal rows and link lineage, so that
' anything changed beyond the intended columns throws before the caller commits.
Imports System.Data
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaInvoiceDocumentPostingService
    ''' <summary>
    ''' restore True takes Del from 1 to 0 and stamps the Edit columns; False takes Del from 0 to 1
    ''' and stamps the Delete columns. On restore the caller's previewToken is ignored and a fresh
    ''' source snapshot is used as the token instead.
    ''' </summary>
    Friend Shared Function ChangeEffectiveLifecycleNativeWithin(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, actor As Long, restore As Boolean, stamp As Date, expectedSnapshot As String, previewToken As String, beforeCommit As Action) As VelratoInvoicePostingResult
        Dim authority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If authority Is Nothing OrElse authority.Actor <> actor OrElse actor <= 0 Then Throw New UnauthorizedAccessException("تعذر التقاط المستخدم الفعلي لدورة التصنيع.")
        ' DISTINCT collapses the links to their native document types, and exactly one row is
        ' required. If the links point to two correction sheets, say 30 and 31, the query returns
        ' 2 rows and this throws. No links at all gives 0 rows and also throws. The single value
        ' becomes EffectiveCorrectionSheetID.
        Dim effectivePostings = Query(con, tx, "SELECT DISTINCT NativeDocumentType FROM dbo.TblInventoryEffectiveMovementLink WITH(HOLDLOCK) WHERE OriginFatoraID=@id AND OriginDocumentType=@sheet AND Accepted=1", "@id", invoice, "@sheet", sheet)
        If effectivePostings.Rows.Count <> 1 Then Throw New InvalidOperationException("روابط التصحيح تستخدم أكثر من دفتر؛ لم تتغير المسودة أو آثارها. يلزم اختيار دورة التصحيح المحفوظة صراحة.")
        ' The returned header is discarded here, because ChangeEffectiveLifecycleWithin reads it
        ' again. Only the read itself and its checks matter at this point.
        ReadHeader(con, tx, invoice, sheet, 14, True, True)
        ' The snapshot is checked before the batch is loaded, and checked again inside the inner
        ' method after the copy.
        AssertSnapshot(con, tx, invoice, sheet, 14, expectedSnapshot)
        Dim batch = SilaManufacturingBatchService.Load(con, tx, invoice, sheet, True)
        Dim request = New SilaInvoicePostingRequest() With {.FatoraID = invoice, .SheetID = sheet, .FormType = 14, .DocumentWait = 1, .ExpectedDocumentWait = 1, .ExpectedDocumentSnapshot = expectedSnapshot, .EffectiveCorrectionSheetID = CLng(effectivePostings.Rows(0)(0)), .ManufacturingOutputs = batch.Outputs, .AllocationMode = batch.AllocationMode, .WorkOrderLoading = batch.WorkOrderLoading, .ManufacturingDiscountPercent = batch.DiscountPercent, .BaseCurrencyID = CLng(OBJ.ToDec(SysCurrID, Nothing)), .RevaluationPreviewToken = If(restore, SilaInventoryValuationReplayService.CaptureSourceSnapshot(con, tx, invoice, sheet), previewToken)}
        Dim label = If(restore, "Edit", "Delete")
        Dim result As VelratoInvoicePostingResult
        ' The writer scope spans the whole inner call, including the beforeCommit hook, and it is
        ' disposed even when a check throws.
        Using SilaManufacturingBatchService.EnterBatchWriter(con, tx)
            ' The delegate ignores the expense and extras tables and forwards the inner method's
            ' stage name ("Source" or "Final") as calledOperation. The delete flag comes from the
            ' label, so it is True only when restore is False.
            result = ChangeEffectiveLifecycleWithin(con, tx, request, actor, restore, stamp, Function(innerCon, innerTx, source, target, expensesFromDatabase, extrasFromDatabase, calledOperation) SilaInvoiceDocumentPostingAuthorization.AuthorizeWithinTransaction(innerCon, innerTx, request.HeaderValues, source, target, authority, "SAVE_INVOICE", calledOperation, label.StartsWith("Delete", StringComparison.OrdinalIgnoreCase), request.ReviewRecipientUserNo, actor), beforeCommit)
        End Using
        Return result
    End Function
    ''' <summary>
    ''' Callers must pass a serializable transaction bound to con, a positive actor and an authorize
    ''' delegate; any other input throws before anything is read.
    ''' </summary>
    Friend Shared Function ChangeEffectiveLifecycleWithin(con As SqlConnection, tx As SqlTransaction, supplied As SilaInvoicePostingRequest, actor As Long, restore As Boolean, stamp As Date, authorize As Func(Of SqlConnection, SqlTransaction, DataRow, DataRow, DataTable, DataTable, String, Boolean), Optional beforeCommit As Action = Nothing) As VelratoInvoicePostingResult
        If con Is Nothing OrElse tx Is Nothing OrElse tx.Connection IsNot con OrElse tx.IsolationLevel <> IsolationLevel.Serializable OrElse actor <= 0 OrElse authorize Is Nothing Then Throw New InvalidOperationException("يلزم مالك معاملة التصنيع والمستخدم الأصليان.")
        ' Later steps use this copy rather than the caller's request. CopyEffectiveSaveRequest
        ' also rejects requests with unsaved allocation inputs or purchase fields.
        Dim request = CopyEffectiveSaveRequest(supplied)
        ' The copy accepts DocumentWait 0 or 1, but this lifecycle path requires 1 plus a positive
        ' correction sheet.
        If request.DocumentWait <> 1 OrElse request.EffectiveCorrectionSheetID <= 0 Then Throw New InvalidOperationException("دورة الحذف والاسترجاع تسحب الأثر ولا تعتمده.")
        Dim senderRow = ReadHeader(con, tx, request.FatoraID, request.SheetID, 14, True, True)
        ' A restore expects the stored Del to be 1 and a delete expects 0. For example, deleting a
        ' row whose Del is already 1 throws a concurrency exception.
        If Number(senderRow, "Del") <> If(restore, 1D, 0D) OrElse Number(senderRow, "DocumentWait") <> 1D Then Throw New DBConcurrencyException("تغيرت حالة مصدر التصحيح؛ أعد قراءته.")
        AssertInvoiceJournalWritable(con, tx, senderRow, request.FatoraID, request.SheetID, True)
        ' If the fiscal-year state table is absent, the query returns 0 and the check passes.
        If Convert.ToInt32(Scalar(con, tx, "IF OBJECT_ID(N'dbo.TblFiscalYearDatabaseState',N'U') IS NOT NULL SELECT COUNT(*) FROM dbo.TblFiscalYearDatabaseState WITH(HOLDLOCK) WHERE StateID=1 AND StateCode=2 ELSE SELECT 0")) <> 0 Then Throw New InvalidOperationException("قاعدة السنة مؤرشفة؛ لم تتغير دورة المصدر.")
        AssertSnapshot(con, tx, request.FatoraID, request.SheetID, 14, request.ExpectedDocumentSnapshot)
        SilaInventoryValuationReplayService.ValidatePreview(con, tx, request.FatoraID, request.SheetID, request.RevaluationPreviewToken)
        If Convert.ToInt64(Scalar(con, tx, "SELECT COUNT_BIG(*) FROM dbo.TblInventoryEffectiveMovementLink WITH(HOLDLOCK) WHERE OriginFatoraID=@id AND OriginDocumentType=@sheet AND Accepted=1", "@id", request.FatoraID, "@sheet", request.SheetID)) = 0 Then Throw New InvalidOperationException("لا توجد دورة تصحيح محفوظة لهذا المصدر.")
        ' Each pair is a table name and its match condition. An absent table is skipped, but any
        ' matching row blocks the change.
        For Each linkPair In {("TblManufacturingDemandLink", "FatoraID=@id AND DocumentType=@sheet"), ("TblManufacturingDemandReturnMap", "(ReturnFatoraID=@id AND ReturnDocumentType=@sheet) OR(SourceFatoraID=@id AND SourceDocumentType=@sheet)")}
            If Convert.ToInt32(Scalar(con, tx, "SELECT CASE WHEN OBJECT_ID(N'dbo.'+@table,N'U') IS NULL THEN 0 ELSE 1 END", "@table", linkPair.Item1)) = 0 Then Continue For
            If Convert.ToInt64(Scalar(con, tx, "SELECT COUNT_BIG(*) FROM dbo.[" + linkPair.Item1 + "] WITH(HOLDLOCK) WHERE " + linkPair.Item2, "@id", request.FatoraID, "@sheet", request.SheetID)) <> 0 Then Throw New InvalidOperationException("يلزم استكمال دورة حجز طلب الإنتاج قبل تغيير حالة هذا المصدر؛ لم يتغير.")
        Next
        Dim correction = Query(con, tx, "SELECT * FROM dbo.TblSheet WITH(HOLDLOCK) WHERE SheetID=@id", "@id", request.EffectiveCorrectionSheetID)
        ' The first authorization runs against the header as read before any change, with stage
        ' "Source".
        If correction.Rows.Count <> 1 OrElse Not authorize(con, tx, senderRow, correction.Rows(0), Nothing, Nothing, "Source") Then Throw New UnauthorizedAccessException("تغيرت صلاحية دورة المصدر أو دفتره.")
        Dim preview = SilaInventoryValuationReplayService.PreviewEffectiveWithin(con, tx, request.FatoraID, request.SheetID, False, False, False)
        ' The preview must be complete, with no review issues and no negative balances. Otherwise
        ' nothing has been written yet and the method throws.
        If Not preview.EffectiveCalculationComplete OrElse preview.ReviewIssues.Count <> 0 OrElse preview.NegativeBalances.Rows.Count <> 0 Then Throw New InvalidOperationException("سحب الأثر غير مكتمل؛ بقي المصدر محفوظاً.")
        ' A single row with a nonzero pending quantity or value is enough. For example,
        ' PendingQuantity 0 with PendingValue 12.5 counts as unresolved.
        Dim unresolved = preview.EffectiveChanges.Rows.Cast(Of DataRow)().Any(Function(row) Number(row, "PendingQuantity") <> 0D OrElse Number(row, "PendingValue") <> 0D)
        If restore AndAlso unresolved Then Throw New InvalidOperationException("لا تستعد المصدر قبل اكتمال عكس أثره المالي المحفوظ.")
        ' Only the delete path can reach SaveEffectiveWithin, because a restore with unresolved
        ' rows already threw. When nothing is pending, a draft result is built without writing,
        ' and its revision is a hash of the request.
        Dim result = If(unresolved, SaveEffectiveWithin(con, tx, senderRow, request, actor, authorize, Nothing), New VelratoInvoicePostingResult() With {.EffectiveCorrection = True, .EffectiveDesiredApproved = False, .BecameDraft = True, .QaidID = CLng(Number(senderRow, "QaidID")), .EffectiveRevision = EffectiveOperationRevision(request, actor), .EffectiveNativeResults = New DataTable()})
        Dim effectSnapshot = SilaInventoryValuationReplayService.CaptureSourceSnapshot(con, tx, request.FatoraID, request.SheetID)
        Dim fiscalLineage = CaptureEffectiveLifecycleLineage(con, tx, 0, 0)
        Dim sourceDetails = CaptureEffectiveLifecycleSourceDetails(con, tx, request.FatoraID, request.SheetID, False)
        Dim effectiveLineage = CaptureEffectiveLifecycleLineage(con, tx, request.FatoraID, request.SheetID)
        ' The header must still match senderRow in every column, which catches edits made by the
        ' withdrawal step.
        Dim stored = Query(con, tx, "SELECT * FROM dbo.TblFatora WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet", "@id", request.FatoraID, "@sheet", request.SheetID).Rows(0)
        For Each column As DataColumn In senderRow.Table.Columns
            If Not EffectiveCellEquals(senderRow(column), stored(column.ColumnName)) Then Throw New DBConcurrencyException("تغير المصدر الأصلي أثناء عكس الأثر.")
        Next
        Dim label = If(restore, "Edit", "Delete")
        ' Del is 1 for delete and 0 for restore. Stamp columns such as DeleteUser or EditDate are
        ' set only if TblFatora has them.
        Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"Del", If(restore, 0, 1)}}
        For Each item In {New KeyValuePair(Of String, Object)(label & "User", actor), New KeyValuePair(Of String, Object)(label & "Date", stamp.Date), New KeyValuePair(Of String, Object)(label & "Time", stamp.TimeOfDay)}
            If stored.Table.Columns.Contains(item.Key) Then values(item.Key) = item.Value
        Next
        UpdateValues(con, tx, "TblFatora", "FatoraID", request.FatoraID, "DocumentType", request.SheetID, values)
        ' The hook runs after the update and before verification, so anything it changes is caught
        ' by the checks that follow.
        beforeCommit?.Invoke()
        Dim stateSnapshot = Query(con, tx, "SELECT * FROM dbo.TblFatora WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet", "@id", request.FatoraID, "@sheet", request.SheetID)
        If stateSnapshot.Rows.Count <> 1 Then Throw New DBConcurrencyException("تغيرت هوية المصدر خلال تغيير حالته.")
        ' Columns with system type 189, computed columns and generated-always columns can change
        ' on their own, so they are left out of the comparison.
        Dim generatedColumns = Query(con, tx, "SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblFatora') AND (system_type_id=189 OR is_computed=1 OR generated_always_type<>0)")
        Dim immutableColumns = New HashSet(Of String)(generatedColumns.Rows.Cast(Of DataRow)().Select(Function(row) CStr(row("name"))), StringComparer.OrdinalIgnoreCase)
        For Each column As DataColumn In stored.Table.Columns
            If Not immutableColumns.Contains(column.ColumnName) Then
                ' Each remaining column must equal either the value just written or its earlier
                ' stored value.
                Dim expected = If(values.ContainsKey(column.ColumnName), values(column.ColumnName), stored(column))
                If Not EffectiveCellEquals(stateSnapshot.Rows(0)(column.ColumnName), expected) Then Throw New DBConcurrencyException("تغير حقل خارج حالة المصدر وختمها المقصودين.")
            End If
        Next
        ' The lineage, details, effect snapshot and all-links lineage must all match their earlier
        ' captures, or the whole transaction has to roll back.
        If effectiveLineage <> CaptureEffectiveLifecycleLineage(con, tx, request.FatoraID, request.SheetID) OrElse sourceDetails <> CaptureEffectiveLifecycleSourceDetails(con, tx, request.FatoraID, request.SheetID, False) OrElse effectSnapshot <> SilaInventoryValuationReplayService.CaptureSourceSnapshot(con, tx, request.FatoraID, request.SheetID) OrElse fiscalLineage <> CaptureEffectiveLifecycleLineage(con, tx, 0, 0) Then
            Throw New DBConcurrencyException("غيرت دورة المصدر أثراً أو قيداً أو عداً تاريخياً؛ يلزم التراجع الكامل.")
        End If
        ' The second authorization uses the updated header, with stage "Final".
        If Not authorize(con, tx, stateSnapshot.Rows(0), correction.Rows(0), Nothing, Nothing, "Final") Then Throw New UnauthorizedAccessException("تغيرت الصلاحية قبل التزام دورة المصدر.")
        AssertInvoiceJournalWritable(con, tx, stateSnapshot.Rows(0), request.FatoraID, request.SheetID, True)
        ' The result carries a fresh snapshot, which the caller can present as its next expected
        ' snapshot.
        result.DocumentSnapshot = CaptureSnapshot(con, tx, request.FatoraID, request.SheetID, 14, True)
        result.EffectivePresentationAllowed = True
        Return result
    End Function

    ''' <summary>
    ''' Builds a deterministic text fingerprint of one document. It holds optional header rows,
    ''' then, for each of four detail and journal tables, a row-count line followed by the rows in
    ''' key order, so an empty table adds just "0".
    ''' </summary>
    Private Shared Function CaptureEffectiveLifecycleSourceDetails(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, Optional includeHeader As Boolean = False) As String
        Dim builder As New System.Text.StringBuilder()
        If includeHeader Then
            Dim headers = Query(con, tx, "SELECT * FROM dbo.TblFatora WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet", "@id", invoice, "@sheet", sheet)
            For Each headerRow As DataRow In headers.Rows
                AppendEffectiveLifecycleRow(builder, headerRow)
            Next
        End If
        For Each sql As String In {"SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet ORDER BY IDNumber",
                         "SELECT * FROM dbo.TblQaidNo WITH(HOLDLOCK) WHERE DocumentID=@id AND DocumentType=@sheet ORDER BY QaidID",
                         "SELECT * FROM dbo.TblQaid WITH(HOLDLOCK) WHERE DocumentID=@id AND DocumentType=@sheet ORDER BY IDNumber",
                         "SELECT * FROM dbo.TblInvoiceJournalCostLeg WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet ORDER BY JournalLineID"}
            Dim rows = Query(con, tx, sql, "@id", invoice, "@sheet", sheet)
            builder.Append(rows.Rows.Count).AppendLine()
            For Each row As DataRow In rows.Rows : AppendEffectiveLifecycleRow(builder, row) : Next
        Next
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Before the values, each column adds its type name and a null marker. An Int32 column holding
    ''' DBNull adds "System.Int32:N;", so switching between null and a value changes the
    ''' fingerprint.
    ''' </summary>
    Private Shared Sub AppendEffectiveLifecycleRow(builder As Text.StringBuilder, row As DataRow)
        builder.Append("typed-row;")
        For Each column As DataColumn In row.Table.Columns
            builder.Append(column.DataType.FullName).Append(If(row.IsNull(column), ":N;", ":V;"))
        Next
        AppendSnapshotRow(builder, row, row.Table.Columns.Cast(Of DataColumn)().Select(Function(column) column.ColumnName))
    End Sub

    ''' <summary>
    ''' Walks every link in ID order and fingerprints each distinct document named in its Native,
    ''' Source or Origin role once. The key takes the form "123:14". A header is included for every
    ''' document except the one matching root and rootSheet.
    ''' </summary>
    Private Shared Function CaptureEffectiveLifecycleLineage(con As SqlConnection, tx As SqlTransaction, root As Long, rootSheet As Long) As String
        Dim builder As New System.Text.StringBuilder()
        Dim included As New HashSet(Of String)(StringComparer.Ordinal)
        Dim links = Query(con, tx, "SELECT * FROM dbo.TblInventoryEffectiveMovementLink WITH(HOLDLOCK) ORDER BY EffectiveMovementLinkID")
        For Each link As DataRow In links.Rows
            AppendEffectiveLifecycleRow(builder, link)
            For Each role In {"Native", "Source", "Origin"}
                Dim fatoraId = CLng(link(role & "FatoraID")), sheet = CLng(link(role & "DocumentType"))
                Dim key As String = fatoraId.ToString(Globalization.CultureInfo.InvariantCulture) & ":" & sheet.ToString(Globalization.CultureInfo.InvariantCulture)
                If included.Add(key) Then builder.Append(CaptureEffectiveLifecycleSourceDetails(con, tx, fatoraId, sheet, fatoraId <> root OrElse sheet <> rootSheet))
            Next
        Next
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Joins actor, ids, wait state, snapshot and token with colons, hashes the UTF-8 bytes with
    ''' SHA-256, and returns 64 hex characters without dashes.
    ''' </summary>
    Private Shared Function EffectiveOperationRevision(request As SilaInvoicePostingRequest, actor As Long) As String
        Dim payload = actor.ToString(Globalization.CultureInfo.InvariantCulture) & ":" & request.FatoraID.ToString(Globalization.CultureInfo.InvariantCulture) & ":" & request.SheetID.ToString(Globalization.CultureInfo.InvariantCulture) & ":" & request.EffectiveCorrectionSheetID.ToString(Globalization.CultureInfo.InvariantCulture) & ":" & request.DocumentWait.ToString(Globalization.CultureInfo.InvariantCulture) & ":" & request.ExpectedDocumentSnapshot & ":" & request.RevaluationPreviewToken
        Using digest = Security.Cryptography.SHA256.Create()
            Return BitConverter.ToString(digest.ComputeHash(System.Text.Encoding.UTF8.GetBytes(payload))).Replace("-", "")
        End Using
    End Function

    Private Shared Function CopyEffectiveSaveRequest(source As SilaInvoicePostingRequest) As SilaInvoicePostingRequest
        ' Allocation inputs or percentages must already be saved, so a non-empty list of either
        ' rejects the request.
        If (source.AllocationInputs IsNot Nothing AndAlso source.AllocationInputs.Count > 0) OrElse (source.AllocationPercentages IsNot Nothing AndAlso source.AllocationPercentages.Count > 0) Then Throw New InvalidOperationException("احفظ مدخلات توزيع المسودة قبل إنشاء الأثر.")
        If source.ManufacturingOutputs Is Nothing Then Throw New InvalidOperationException("يلزم التقاط منتجات المسودة الأصلية كاملة.")
        If source.FormType <> 14 OrElse source.ExpectedDocumentWait <> 1 OrElse (source.DocumentWait <> 0 AndAlso source.DocumentWait <> 1) OrElse source.SuppressJournal OrElse source.CostAsLastPurchase OrElse source.PurchaseItemFields IsNot Nothing OrElse Not String.IsNullOrEmpty(source.PurchaseItemValues) Then
            Throw New InvalidOperationException("سياق مالك التصحيح الحالي غير مؤهل؛ لم تتغير المسودة.")
        End If
        Dim copied As New SilaInvoicePostingRequest() With {.FatoraID = source.FatoraID, .SheetID = source.SheetID, .FormType = source.FormType, .DocumentWait = source.DocumentWait, .ExpectedDocumentWait = source.ExpectedDocumentWait, .ExpectedDocumentSnapshot = source.ExpectedDocumentSnapshot, .RevaluationPreviewToken = source.RevaluationPreviewToken, .EffectiveCorrectionSheetID = source.EffectiveCorrectionSheetID, .BaseCurrencyID = source.BaseCurrencyID, .AllocationMode = source.AllocationMode, .WorkOrderLoading = source.WorkOrderLoading, .ManufacturingDiscountPercent = source.ManufacturingDiscountPercent, .ReviewRecipientUserNo = source.ReviewRecipientUserNo}
        ' Output rows are copied with Copy, and byte-array header values are cloned. Other header
        ' values keep the same references as in the source.
        copied.ManufacturingOutputs = source.ManufacturingOutputs.Select(Function(row) row.Copy()).ToList()
        For Each item In source.HeaderValues : copied.HeaderValues(item.Key) = If(TypeOf item.Value Is Byte(), CType(item.Value, Byte()).Clone(), item.Value) : Next
        ' Expense lines are rebuilt field by field, with RowVersion cloned when present.
        If source.Expenses IsNot Nothing Then copied.Expenses = source.Expenses.Select(Function(row) New VelratoInvoiceExpenseLine() With {.ExpenseID = row.ExpenseID, .FatoraID = row.FatoraID, .DocumentType = row.DocumentType, .TreeID = row.TreeID, .CurrID = row.CurrID, .CurrSarf = row.CurrSarf, .CurrCredit = row.CurrCredit, .SortOrder = row.SortOrder, .TemplateExpenseID = row.TemplateExpenseID, .SourceProductID = row.SourceProductID, .Note = row.Note, .RowVersion = If(row.RowVersion Is Nothing, Nothing, CType(row.RowVersion.Clone(), Byte()))}).ToList()
        Return copied
    End Function

    ''' <summary>
    ''' True when the movement row's DocumentType maps to a TblSheet row whose DocumentType is 14.
    ''' </summary>
    Private Shared Function EffectSourceIsManufacturing(con As SqlConnection, tx As SqlTransaction, movement As Long) As Boolean
        Return Convert.ToInt32(Scalar(con, tx, "SELECT COUNT(*) FROM dbo.TblFatoraHaraka h WITH(HOLDLOCK) JOIN dbo.TblSheet s WITH(HOLDLOCK) ON s.SheetID=h.DocumentType WHERE h.IDNumber=@id AND s.DocumentType=14", "@id", movement), Globalization.CultureInfo.InvariantCulture) > 0
    End Function
End Class
