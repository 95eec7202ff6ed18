' Creates a draft revision of a saved, undeleted form-14 manufacturing document inside the
' caller's serializable transaction. The document's recorded inventory effect is first withdrawn
' through SaveEffectiveWithin. Its header, movements, batches, expenses and batch detail rows are
' then copied under a new FatoraID taken from the sheet's numbering table, and the parent and
' child are linked in TblManufacturingSourceRevision and its row table. Witness captures taken
' after the withdrawal are compared again at the end, and both authorization delegates are re-run
' before the method returns. Any mismatch throws, and the transaction stays uncommitted for the
' caller to roll back.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public NotInheritable Class SilaInvoiceDocumentPostingService

    ''' <summary>
    ''' Returns an existing revision when ReadManufacturingRevisionWithin finds one, so a repeated
    ''' call does not copy twice. Otherwise it returns the new child's IDs and snapshot. It never
    ''' commits: the transaction stays open for the caller, and every failed check throws rather
    ''' than leaving a partial draft.
    ''' </summary>
    Friend Shared Function BeginManufacturingRevisionWithin(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long,
                                                            actor As Long, expectedSnapshot As String, previewToken As String,
                                                            authorize As Func(Of SqlConnection, SqlTransaction, DataRow, DataTable, Boolean, Boolean),
                                                            withdrawAuthorize As Func(Of SqlConnection, SqlTransaction, DataRow, DataRow, DataTable, DataTable, String, Boolean),
                                                            Optional beforeCommit As Action = Nothing) As SilaManufacturingRevisionResult
        ' The caller must own a Serializable transaction on this same connection. The HOLDLOCK
        ' reads below rely on that isolation to keep every count and row read here stable until
        ' commit.
        If actor <= 0 OrElse authorize Is Nothing OrElse withdrawAuthorize Is Nothing OrElse tx Is Nothing OrElse
           tx.Connection IsNot con OrElse tx.IsolationLevel <> IsolationLevel.Serializable Then
            Throw New InvalidOperationException("يلزم مالك معاملة التصنيع الأصلي.")
        End If
        ' The posting lock is taken before the schema probe and any document read, so all later
        ' checks run under it.
        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
        ' Both revision tables must exist before anything is read or withdrawn. Otherwise the copy
        ' could not be linked back to its parent.
        If Convert.ToInt32(Scalar(con, tx, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblManufacturingSourceRevision',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblManufacturingSourceRevisionRow',N'U') IS NOT NULL THEN 1 ELSE 0 END")) <> 1 Then
            Throw New InvalidOperationException("يلزم تحديث مخطط مراجعات التصنيع قبل التعديل؛ بقي المصدر محفوظاً.")
        End If
        ' The authorize delegate is passed along, so a revision that already exists is still
        ' returned through it.
        Dim existing = ReadManufacturingRevisionWithin(con, tx, invoice, sheet, authorize)
        If existing IsNot Nothing Then Return existing
        AssertEffectiveNativeProtection(con, tx)
        ' The header is read as form type 14, so only manufacturing documents reach the rest of
        ' the method.
        Dim source = ReadHeader(con, tx, invoice, sheet, 14, True, True)
        ' Only a saved draft state is accepted: Del must be 0 and DocumentWait exactly 1.
        If Number(source, "Del") <> 0D OrElse Number(source, "DocumentWait") <> 1D Then Throw New InvalidOperationException("يلزم مصدر تصنيع محفوظ وغير محذوف؛ لم تُنشأ مراجعة.")
        AssertInvoiceJournalWritable(con, tx, source, invoice, sheet, True)
        ' AssertSnapshot runs first. The check on the next line still rejects a blank snapshot, or
        ' one longer than 128 characters, with a concurrency error. That is the value later stored
        ' as ParentSnapshot and hashed into CreateKey.
        AssertSnapshot(con, tx, invoice, sheet, 14, expectedSnapshot)
        If String.IsNullOrWhiteSpace(expectedSnapshot) OrElse expectedSnapshot.Length > 128 Then Throw New DBConcurrencyException("تعذر إثبات النسخة المحفوظة للمصدر.")
        ' Documents with marble details or a non-zero ShiftID are refused before any withdrawal
        ' happens.
        If Number(source, "HasMarbleDetails") <> 0D OrElse Number(source, "ShiftID") <> 0D Then
            Throw New InvalidOperationException("يلزم مسار المراجعة الأصلي للرخام أو الوردية قبل نسخ مراجعته؛ بقيت المسودة كاملة.")
        End If
        ' Each table is checked only if it exists. The name spliced into the SQL comes only from
        ' this fixed list.
        For Each natural In {"TblManufacturingDemandLink", "TblManufacturingDemandReturnMap", "TblFatoraCostSource", "TblFatoraNisba"}
            If Convert.ToInt32(Scalar(con, tx, "SELECT CASE WHEN OBJECT_ID(N'dbo.'+@table,N'U') IS NULL THEN 0 ELSE 1 END",
                                      "@table", natural)) = 0 Then Continue For
            ' The return map can reference the document from either side, so both the return
            ' columns and the source columns are tested. Every other table uses FatoraID and
            ' DocumentType.
            Dim predicate = If(natural = "TblManufacturingDemandReturnMap",
                "(ReturnFatoraID=@id AND ReturnDocumentType=@sheet) OR (SourceFatoraID=@id AND SourceDocumentType=@sheet)",
                "FatoraID=@id AND DocumentType=@sheet")
            ' Any row linking this document in one of these tables stops the revision before
            ' anything is written.
            If Convert.ToInt64(Scalar(con, tx, $"SELECT COUNT_BIG(*) FROM dbo.[{natural}] WITH(HOLDLOCK) WHERE {predicate}",
                                      "@id", invoice, "@sheet", sheet)) <> 0 Then
                Throw New InvalidOperationException("توجد روابط طلب إنتاج أو تكلفة أو نسبة تحتاج دورة ملكيتها الأصلية قبل المراجعة؛ لم تتغير.")
            End If
        Next
        ' The movements are read in IDNumber order. They serve as the authorization input, as the
        ' set to copy, and as the expected count for both the child's lines and the revision rows.
        Dim movements = Query(con, tx, "SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet ORDER BY IDNumber",
                              "@id", invoice, "@sheet", sheet)
        ' A document with no lines is refused. The final True argument marks this as the
        ' source-side check, and it is repeated with the same rows just before returning.
        If movements.Rows.Count = 0 OrElse Not authorize(con, tx, source, movements, True) Then
            Throw New UnauthorizedAccessException("لا تتوفر صلاحية عرض المصدر وتعديله وإنشاء مراجعته في الدفتر والمخازن نفسها.")
        End If
        ' AndAlso skips the count when TblSerialNumber does not exist. A serial counts if it
        ' belongs to one of this document's lines, or if it has no owning document (FatoraID or
        ' DocumentType null or at most 0).
        If Convert.ToInt32(Scalar(con, tx, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblSerialNumber',N'U') IS NULL THEN 0 ELSE 1 END")) <> 0 AndAlso
           Convert.ToInt64(Scalar(con, tx, "SELECT COUNT_BIG(*) FROM dbo.TblSerialNumber sn WITH(HOLDLOCK) JOIN dbo.TblFatoraHaraka h WITH(HOLDLOCK) ON h.IDNumber=sn.ItemIDNumber WHERE h.FatoraID=@id AND h.DocumentType=@sheet AND ((sn.FatoraID=h.FatoraID AND sn.DocumentType=h.DocumentType) OR ISNULL(sn.FatoraID,0)<=0 OR ISNULL(sn.DocumentType,0)<=0)",
                                            "@id", invoice, "@sheet", sheet)) <> 0 Then
            Throw New InvalidOperationException("مراجعة الأرقام المتتبعة تحتاج دورة المخزون الأصلية؛ لم تُنسخ هوية تتبع.")
        End If
        ' Only accepted effective links originating from this document are considered here.
        Dim events = Query(con, tx, "SELECT DISTINCT NativeDocumentType FROM dbo.TblInventoryEffectiveMovementLink WITH(HOLDLOCK) WHERE OriginFatoraID=@id AND OriginDocumentType=@sheet AND Accepted=1",
                           "@id", invoice, "@sheet", sheet)
        ' Zero document types and two or more are both rejected. The single value becomes
        ' EffectiveCorrectionSheetID in the request.
        If events.Rows.Count <> 1 Then Throw New InvalidOperationException("يلزم مصدر ذو تصحيح محفوظ في دفتر واحد قبل إنشاء مراجعة مرتبطة.")
        ' Each entry is "table:column". These are the keys of rows that the copy loops map from
        ' parent values to the keys returned on insert. Each must be a dbo identity column, or the
        ' whole method stops.
        For Each identity In {"TblFatoraHaraka:IDNumber", "TblFatoraExpense:ExpenseID", "TblManufacturingBatchContribution:ContributionID", "TblManufacturingBatchExpenseOrigin:ExpenseOriginID"}
            Dim names = identity.Split(":"c)
            If Convert.ToInt32(Scalar(con, tx, "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.'+@table) AND name=@key AND is_identity=1",
                                      "@table", names(0), "@key", names(1))) <> 1 Then
                Throw New InvalidOperationException("مخطط هوية مراجعة التصنيع يحتاج تحديثه قبل أي سحب مالي.")
            End If
        Next
        ' The stored outputs, allocation mode, discount and work-order loading are loaded so the
        ' request re-saves the source exactly as it stands.
        Dim sourceBatch = SilaManufacturingBatchService.Load(con, tx, invoice, sheet, True)
        ' DocumentWait and ExpectedDocumentWait are both 1, so the save keeps the source as a
        ' saved draft while its effect is processed.
        Dim request As New SilaInvoicePostingRequest With {
            .FatoraID = invoice, .SheetID = sheet, .FormType = 14, .DocumentWait = 1, .ExpectedDocumentWait = 1,
            .ExpectedDocumentSnapshot = expectedSnapshot, .RevaluationPreviewToken = previewToken,
            .EffectiveCorrectionSheetID = CLng(events.Rows(0)(0)), .ManufacturingOutputs = sourceBatch.Outputs,
            .AllocationMode = sourceBatch.AllocationMode, .ManufacturingDiscountPercent = sourceBatch.DiscountPercent,
            .WorkOrderLoading = sourceBatch.WorkOrderLoading}
        ' The batch-writer scope covers the withdrawal and every copy. It is disposed at End
        ' Using, even when a check throws.
        Using SilaManufacturingBatchService.EnterBatchWriter(con, tx)
            ' A result that still needs review stops here. The grouped deltas below then confirm
            ' that the withdrawal really netted to zero.
            Dim result = SaveEffectiveWithin(con, tx, source, request, actor, withdrawAuthorize, Nothing)
            If result.NeedsReview Then Throw New InvalidOperationException("لا يُنشأ تعديل جديد قبل اكتمال سحب الأثر؛ بقيت المسودة محفوظة.")
            ' These four captures are taken right after the withdrawal. They act as baselines and
            ' are compared again near the end, where any difference throws.
            Dim sourceRevision = CaptureRevisionGraph(con, tx, invoice, sheet)
            Dim sourceRelationTarget = CaptureEffectiveLifecycleLineage(con, tx, 0, 0)
            Dim sourceBoundary = CaptureEffectiveCountBoundaryWitness(con, tx)
            Dim sourceEnvironment = CaptureRevisionEnvironment(con, tx, source)
            ' SourceJardSessionLineID is added to both the SELECT and the GROUP BY only when the
            ' column exists. The empty string keeps the query valid on older schemas.
            Dim workLine As String =
                If(Convert.ToInt32(Scalar(con, tx, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblInventoryEffectiveMovementLink',N'SourceJardSessionLineID') IS NULL THEN 0 ELSE 1 END")) = 1,
                   "l.SourceJardSessionLineID,", "")
            ' For each accepted link group, quantity is summed as KmiaShra minus KmiaPay. Cost is
            ' signed by ValueDirection: 1 adds, -1 subtracts, anything else adds 0. For example,
            ' lines of +5 and -5 with costs 40 (direction 1) and 40 (direction -1) net to 0 and 0.
            Dim preservedOrigins = Query(con, tx, "SELECT l.SourceFatoraID,l.SourceDocumentType,l.SourceMovementID," & workLine &
                "l.EventKind,SUM(h.KmiaShra-h.KmiaPay) AS QuantityDelta," &
                "SUM(CASE l.ValueDirection WHEN -1 THEN -h.InventoryCostTotal WHEN 1 THEN h.InventoryCostTotal ELSE 0 END) AS ValueDelta " &
                "FROM dbo.TblInventoryEffectiveMovementLink l WITH(HOLDLOCK) " &
                "JOIN dbo.TblFatoraHaraka h WITH(HOLDLOCK) ON h.IDNumber=l.NativeMovementID " &
                "WHERE l.OriginFatoraID=@id AND l.OriginDocumentType=@sheet AND l.Accepted=1 " &
                "GROUP BY l.SourceFatoraID,l.SourceDocumentType,l.SourceMovementID," & workLine & "l.EventKind",
                "@id", invoice, "@sheet", sheet)
            ' At least one group is required, and every group must net to exactly zero quantity
            ' and zero value. A null sum also fails, so a partially withdrawn source never gets a
            ' revision.
            If preservedOrigins.Rows.Count = 0 OrElse preservedOrigins.Rows.Cast(Of DataRow)().Any(
                Function(row) row.IsNull("QuantityDelta") OrElse row.IsNull("ValueDelta") OrElse
                    Number(row, "QuantityDelta") <> 0D OrElse Number(row, "ValueDelta") <> 0D) Then
                Throw New InvalidOperationException("لم يُسحب كامل أثر كل حدث ومخزن؛ لم تُنشأ مراجعة جزئية.")
            End If
            SilaInventoryEffectiveMovementProjection.ReadSourceFresh(con, tx)
            ' This row exists only when the invoice is itself a child of an earlier revision.
            Dim parentRevision = Query(con, tx, "SELECT * FROM dbo.TblManufacturingSourceRevision WITH(HOLDLOCK) WHERE ChildFatoraID=@id AND ChildDocumentType=@sheet", "@id", invoice, "@sheet", sheet)
            If parentRevision.Rows.Count > 1 Then Throw New DBConcurrencyException("تعدد أصل مراجعة التصنيع.")
            ' A chain of revisions therefore shares one root. A first revision uses the invoice
            ' and sheet themselves as its root.
            Dim rootId = If(parentRevision.Rows.Count = 1, CLng(parentRevision.Rows(0)("RootFatoraID")), invoice)
            Dim rootSheet = If(parentRevision.Rows.Count = 1, CLng(parentRevision.Rows(0)("RootDocumentType")), sheet)
            ' The key of the first movement in valuation order marks where the revision sits in
            ' the logical order. It is stored on the revision header and on every revision row.
            Dim logicalOrder = VelratoInventoryValuationOrder.BuildMovementKeySql(con, tx, "f", "h")
            Dim orderStartId = Convert.ToInt64(Scalar(con, tx, "SELECT TOP(1) " & logicalOrder &
                " FROM dbo.TblFatora f WITH(HOLDLOCK) JOIN dbo.TblFatoraHaraka h WITH(HOLDLOCK) ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType" &
                " WHERE f.FatoraID=@id AND f.DocumentType=@sheet ORDER BY " & VelratoInventoryValuationOrder.BuildSql(con, tx, "f", "h"), "@id", invoice, "@sheet", sheet))
            ' A missing or non-positive key is rejected. Convert.ToInt64 turns Nothing into 0, so
            ' an empty result also fails here.
            If orderStartId <= 0 Then Throw New InvalidOperationException("ترتيب المصدر الأصلي غير مثبت.")
            Dim sourceSheet = Query(con, tx, "SELECT * FROM dbo.TblSheet WITH(HOLDLOCK) WHERE SheetID=@sheet AND DocumentType=14", "@sheet", sheet)
            ' The sheet must be form type 14, not deleted, and not stopped for movements.
            If sourceSheet.Rows.Count <> 1 OrElse Number(sourceSheet.Rows(0), "Del") = 1D OrElse Number(sourceSheet.Rows(0), "StopFatoraHaraka") = 1D Then Throw New InvalidOperationException("دفتر مراجعة التصنيع غير متاح.")
            Dim tblNo = Text(sourceSheet.Rows(0), "TblNoName")
            ' TblNoName is spliced into bracketed SQL below. It must therefore be a plain
            ' identifier (a letter or underscore, then letters, digits or underscores) naming a
            ' dbo table with an identity FatoraID.
            If Not Regex.IsMatch(tblNo, "\A[A-Za-z_][A-Za-z0-9_]*\z") OrElse Convert.ToInt32(Scalar(con, tx, "SELECT COUNT(*) FROM sys.tables t JOIN sys.schemas s ON s.schema_id=t.schema_id JOIN sys.columns c ON c.object_id=t.object_id WHERE s.name=N'dbo' AND t.name=@table AND c.name=N'FatoraID' AND c.is_identity=1", "@table", tblNo)) <> 1 Then Throw New InvalidOperationException("جدول ترقيم مراجعة التصنيع غير مثبت.")
            ' The catalog and the sheet-row projection are captured before any insert. They are
            ' compared after all writes to detect concurrent changes.
            Dim sheetCatalog = CaptureRevisionCatalog(con, tx, 0)
            Dim sourceSheetProjection As New StringBuilder()
            AppendEffectiveLifecycleRow(sourceSheetProjection, sourceSheet.Rows(0))
            ' The child's FatoraID is the identity generated by inserting a row into the sheet's
            ' numbering table.
            Dim newFatora = InsertValuesExact(con, tx, tblNo, New Dictionary(Of String, Object) From {{"SaveUser", actor}}, "FatoraID")
            Dim newSheetRows = Query(con, tx, $"SELECT * FROM dbo.[{tblNo}] WITH(HOLDLOCK) WHERE FatoraID=@id", "@id", newFatora)
            ' Re-reading the numbering row confirms there is exactly one row and that its SaveUser
            ' is the actor. If not, the new ID is treated as taken by someone else.
            If newSheetRows.Rows.Count <> 1 OrElse Number(newSheetRows.Rows(0), "SaveUser") <> actor Then Throw New DBConcurrencyException("تغير ترقيم مراجعة التصنيع بعد إنشائه.")
            Dim newSheetProjection As New StringBuilder()
            AppendEffectiveLifecycleRow(newSheetProjection, newSheetRows.Rows(0))
            ' The next document number is requested for the same sheet, tied to the new FatoraID.
            Dim newNumber = SilaInvoiceEntryService.GetNextDocumentNo(con, tx, sheet, newFatora)
            Dim nativeWitnesses As New List(Of EffectiveNativeWitness)
            ' The child header starts as a copy of the source row. The following assignments
            ' replace identity, numbering, journal link, state and ownership.
            Dim fatoraRow = EffectiveRowPayload(con, tx, "TblFatora", source)
            fatoraRow("FatoraID") = newFatora
            fatoraRow("DocumentType") = sheet
            ' The number keeps the column's own type. For example, 57 becomes "57" when DocumentNo
            ' is a string column, and stays a number otherwise.
            fatoraRow("DocumentNo") = If(source.Table.Columns("DocumentNo").DataType Is GetType(String), newNumber.ToString(CultureInfo.InvariantCulture), CObj(newNumber))
            ' QaidID 0 leaves the draft without a journal entry, which the TblQaid and TblQaidNo
            ' counts check before returning.
            fatoraRow("QaidID") = 0L
            fatoraRow("DocumentWait") = 1
            fatoraRow("Del") = 0
            fatoraRow("SaveUser") = actor
            ' Busy, printed and edit or delete markers are reset only where the column exists in
            ' the copied payload.
            For Each stale In {"FatoraBusy", "FatoraPrinted", "EditUser", "DeleteUser"}
                If fatoraRow.ContainsKey(stale) Then fatoraRow(stale) = 0
            Next
            For Each staleTime In {"EditDate", "EditTime", "DeleteDate", "DeleteTime"}
                If fatoraRow.ContainsKey(staleTime) Then fatoraRow(staleTime) = DBNull.Value
            Next
            ' SaveDate and SaveTime use local time, while the revision's CreatedAt below uses UTC.
            If fatoraRow.ContainsKey("SaveDate") Then fatoraRow("SaveDate") = DateTime.Now.Date
            ' The time is truncated to whole seconds, for example 10:15:30.72 becomes 10:15:30.
            If fatoraRow.ContainsKey("SaveTime") Then fatoraRow("SaveTime") = TimeSpan.FromSeconds(Math.Floor(DateTime.Now.TimeOfDay.TotalSeconds))
            InsertRevisionNativeRow(con, tx, "TblFatora", "FatoraID", fatoraRow, nativeWitnesses)
            ' lineMap and expenseMap map parent keys to the child keys returned on insert. They
            ' are used to remap the batch detail rows and the revision rows.
            Dim lineMap As New Dictionary(Of Long, Long)()
            Dim expenseMap As New Dictionary(Of Long, Long)()
            ' Each copied line goes into nativeWitnesses, which later drives the re-read
            ' comparison and the per-table counts.
            For Each movement As DataRow In movements.Rows
                Dim row = EffectiveRowPayload(con, tx, "TblFatoraHaraka", movement)
                row("FatoraID") = newFatora
                row("DocumentType") = sheet
                lineMap.Add(CLng(movement("IDNumber")), InsertRevisionNativeRow(con, tx, "TblFatoraHaraka", "IDNumber", row, nativeWitnesses))
            Next
            ' Batch rows are copied with only FatoraID and DocumentType changed. No key map is
            ' kept for them.
            Dim batches = Query(con, tx, "SELECT * FROM dbo.TblManufacturingBatch WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet", "@id", invoice, "@sheet", sheet)
            For Each batch As DataRow In batches.Rows
                Dim row = EffectiveRowPayload(con, tx, "TblManufacturingBatch", batch)
                row("FatoraID") = newFatora
                row("DocumentType") = sheet
                InsertRevisionNativeRow(con, tx, "TblManufacturingBatch", "FatoraID", row, nativeWitnesses)
            Next
            ' Expenses are copied in ExpenseID order, and each new ExpenseID is recorded for
            ' remapping expense-origin rows.
            Dim expenses = Query(con, tx, "SELECT * FROM dbo.TblFatoraExpense WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet ORDER BY ExpenseID", "@id", invoice, "@sheet", sheet)
            For Each expense As DataRow In expenses.Rows
                Dim row = EffectiveRowPayload(con, tx, "TblFatoraExpense", expense)
                row("FatoraID") = newFatora
                row("DocumentType") = sheet
                expenseMap.Add(CLng(expense("ExpenseID")), InsertRevisionNativeRow(con, tx, "TblFatoraExpense", "ExpenseID", row, nativeWitnesses))
            Next
            ' All three tables carry OutputLineID. Each is read in order of its own key column,
            ' and that same key column is passed as the insert key.
            For Each table In {"TblManufacturingBatchOutput", "TblManufacturingBatchContribution", "TblManufacturingBatchExpenseOrigin"}
                Dim sourceKey = If(table = "TblManufacturingBatchOutput", "OutputLineID", If(table = "TblManufacturingBatchContribution", "ContributionID", "ExpenseOriginID"))
                Dim rows = Query(con, tx, $"SELECT * FROM dbo.[{table}] WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet ORDER BY [{sourceKey}]", "@id", invoice, "@sheet", sheet)
                For Each manufacturingRow As DataRow In rows.Rows
                    ' OutputLineID is remapped to the child line that lineMap holds for it.
                    Dim sourceLine = CLng(manufacturingRow("OutputLineID"))
                    If Not lineMap.ContainsKey(sourceLine) Then
                        ' A missing output line is tolerated only for a deleted output or
                        ' expense-origin row, which is then not copied. For contributions, any
                        ' missing line throws, whether or not the row is deleted.
                        If table <> "TblManufacturingBatchContribution" AndAlso Number(manufacturingRow, "Del") = 1D Then Continue For
                        Throw New DBConcurrencyException("هوية المنتج المحفوظة لا تطابق سطره الأصلي.")
                    End If
                    Dim row = EffectiveRowPayload(con, tx, table, manufacturingRow)
                    row("FatoraID") = newFatora
                    row("DocumentType") = sheet
                    row("OutputLineID") = lineMap(sourceLine)
                    ' Contributions also reference a raw-material line, and it must map to a
                    ' copied movement.
                    If table = "TblManufacturingBatchContribution" Then
                        Dim rawLine = CLng(manufacturingRow("RawLineID"))
                        If Not lineMap.ContainsKey(rawLine) Then Throw New DBConcurrencyException("تخصيص الخام لا يطابق الحركة الأصلية.")
                        row("RawLineID") = lineMap(rawLine)
                    End If
                    ' An expense origin whose expense was not copied is allowed only when the
                    ' origin row is deleted. An active origin with no copied expense throws.
                    If table = "TblManufacturingBatchExpenseOrigin" Then
                        Dim sourceExpense = CLng(manufacturingRow("ExpenseID"))
                        If expenseMap.ContainsKey(sourceExpense) Then
                            row("ExpenseID") = expenseMap(sourceExpense)
                        ElseIf Number(manufacturingRow, "Del") <> 1D Then
                            Throw New DBConcurrencyException("مصروف القالب النشط غير محفوظ في مصدره.")
                        End If
                    End If
                    InsertRevisionNativeRow(con, tx, table, sourceKey, row, nativeWitnesses)
                Next
            Next
            Dim draftKey As String
            Using sha = SHA256.Create()
                ' CreateKey is the SHA-256 of "actor:invoice:sheet:snapshot" as 64 uppercase hex
                ' characters. For example, actor 7, invoice 120, sheet 3 and snapshot "abc" hash
                ' the text "7:120:3:abc". The same inputs always give the same key.
                draftKey = BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(actor.ToString(CultureInfo.InvariantCulture) & ":" & invoice.ToString(CultureInfo.InvariantCulture) & ":" & sheet.ToString(CultureInfo.InvariantCulture) & ":" & expectedSnapshot))).Replace("-", "")
            End Using
            ' The header links root, parent and child, and records the parent snapshot the draft
            ' was taken from.
            Dim parent As New Dictionary(Of String, Object) From {{"RootFatoraID", rootId}, {"RootDocumentType", rootSheet}, {"ParentFatoraID", invoice}, {"ParentDocumentType", sheet}, {"ChildFatoraID", newFatora}, {"ChildDocumentType", sheet}, {"LogicalOrderMovementID", orderStartId}, {"CreateKey", draftKey}, {"ParentSnapshot", expectedSnapshot}, {"CreatedBy", actor}, {"CreatedAt", DateTime.UtcNow}}
            Dim revisionId = InsertRevisionNativeRow(con, tx, "TblManufacturingSourceRevision", "RevisionID", parent, nativeWitnesses)
            ' One revision row is written per copied movement, pairing the parent IDNumber with
            ' the child IDNumber. Their total is later checked against the movement count.
            For Each pair In lineMap
                InsertRevisionNativeRow(con, tx, "TblManufacturingSourceRevisionRow", "RevisionRowID",
                                        New Dictionary(Of String, Object) From {{"RevisionID", revisionId}, {"ParentMovementID", pair.Key}, {"ChildMovementID", pair.Value}, {"LogicalOrderMovementID", orderStartId}}, nativeWitnesses)
            Next
            ' The draft graph is captured after every insert, so a later change to the child is
            ' caught before returning.
            Dim draftRevision = CaptureRevisionGraph(con, tx, newFatora, sheet)
            ' The optional hook runs after all writes but before every verification. Anything it
            ' changes is therefore caught by the checks that follow.
            beforeCommit?.Invoke()
            ' Every row written through InsertRevisionNativeRow must still exist exactly once, and
            ' each written value must compare equal under EffectiveCellEquals.
            For Each witness In nativeWitnesses
                Dim after = ReadWrittenNativeRow(con, tx, witness)
                If after.Rows.Count <> 1 Then Throw New DBConcurrencyException("تغيرت هوية مراجعة التصنيع بعد حفظها.")
                For Each value In witness.Values
                    If Not EffectiveCellEquals(after.Rows(0)(value.Key), value.Value) Then Throw New DBConcurrencyException("تغيرت قيمة محفوظة أو دقتها في مراجعة التصنيع.")
                Next
            Next
            ' For each table, the child's row count must equal the number of witnesses written to
            ' it. Any extra row for the new FatoraID throws.
            For Each table In {"TblFatora", "TblFatoraHaraka", "TblManufacturingBatch", "TblManufacturingBatchOutput", "TblManufacturingBatchContribution", "TblManufacturingBatchExpenseOrigin", "TblFatoraExpense"}
                Dim expected = nativeWitnesses.Where(Function(w) w.Table = table).Count()
                If Convert.ToInt64(Scalar(con, tx, $"SELECT COUNT_BIG(*) FROM dbo.[{table}] WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet", "@id", newFatora, "@sheet", sheet)) <> expected Then
                    Throw New DBConcurrencyException("أضيفت سطور غير مقصودة إلى مراجعة التصنيع.")
                End If
            Next
            ' The revision must hold one row per parent movement, and the catalog captured before
            ' the inserts must equal the one captured for this revision.
            If Convert.ToInt64(Scalar(con, tx, "SELECT COUNT_BIG(*) FROM dbo.TblManufacturingSourceRevisionRow WITH(HOLDLOCK) WHERE RevisionID=@revision", "@revision", revisionId)) <> movements.Rows.Count OrElse sheetCatalog <> CaptureRevisionCatalog(con, tx, revisionId) Then
                Throw New DBConcurrencyException("تغيرت خرائط مراجعات التصنيع قبل الالتزام.")
            End If

            ' The sheet row and the new numbering row are re-read and projected the same way as
            ' before the inserts, and must match those earlier projections as text.
            Dim finalSheetProjection As New StringBuilder()
            Dim finalSourceSheet = Query(con, tx, "SELECT * FROM dbo.TblSheet WITH(HOLDLOCK) WHERE SheetID=@sheet", "@sheet", sheet)
            Dim finalSheetRowProjection As New StringBuilder()
            Dim finalNewSheetRows = Query(con, tx, $"SELECT * FROM dbo.[{tblNo}] WITH(HOLDLOCK) WHERE FatoraID=@id", "@id", newFatora)
            If finalSourceSheet.Rows.Count <> 1 OrElse finalNewSheetRows.Rows.Count <> 1 Then Throw New DBConcurrencyException("تغير الدفتر أو صف الترقيم الأصلي.")
            AppendEffectiveLifecycleRow(finalSheetProjection, finalSourceSheet.Rows(0))
            AppendEffectiveLifecycleRow(finalSheetRowProjection, finalNewSheetRows.Rows(0))
            If sourceSheetProjection.ToString() <> finalSheetProjection.ToString() OrElse newSheetProjection.ToString() <> finalSheetRowProjection.ToString() Then Throw New DBConcurrencyException("تغير إعداد الدفتر أو ترقيم المراجعة أثناء الحفظ.")
            ' The child must have no TblQaid or TblQaidNo rows, which matches the QaidID 0 set on
            ' its header.
            If Convert.ToInt64(Scalar(con, tx, "SELECT COUNT_BIG(*) FROM dbo.TblQaid WITH(HOLDLOCK) WHERE DocumentID=@id AND DocumentType=@sheet", "@id", newFatora, "@sheet", sheet)) <> 0 OrElse
               Convert.ToInt64(Scalar(con, tx, "SELECT COUNT_BIG(*) FROM dbo.TblQaidNo WITH(HOLDLOCK) WHERE DocumentID=@id AND DocumentType=@sheet", "@id", newFatora, "@sheet", sheet)) <> 0 Then Throw New DBConcurrencyException("لا يجوز لمراجعة المسودة إنشاء قيد أو ترحيل غير مقصود.")
            ' The source graph, the effective lineage and the draft graph must all match the
            ' values captured after the withdrawal and after the copy.
            If sourceRevision <> CaptureRevisionGraph(con, tx, invoice, sheet) OrElse sourceRelationTarget <> CaptureEffectiveLifecycleLineage(con, tx, 0, 0) OrElse draftRevision <> CaptureRevisionGraph(con, tx, newFatora, sheet) Then Throw New DBConcurrencyException("تغير المصدر أو خطه المالي أو النسخة الجديدة قبل الحفظ؛ تراجعت العملية كاملة.")
            ' Count boundaries and the source's environment must also be unchanged since the
            ' withdrawal.
            If sourceBoundary <> CaptureEffectiveCountBoundaryWitness(con, tx) OrElse sourceEnvironment <> CaptureRevisionEnvironment(con, tx, source) Then Throw New DBConcurrencyException("تغير عد أو فترة أو إعداد أو رصيد بعد سحب الأثر؛ تراجعت المراجعة كاملة.")
            ' Final withdrawal authorization runs only when the effect was recorded in this call.
            ' It covers the movements and journal rows linked to this revision and recorded by
            ' this actor.
            If Not result.EffectiveKnownPreviously Then
                Dim correctionSheet = Query(con, tx, "SELECT * FROM dbo.TblSheet WITH(HOLDLOCK) WHERE SheetID=@sheet", "@sheet", request.EffectiveCorrectionSheetID)
                Dim effectiveMovements = Query(con, tx,
                    "SELECT h.* FROM dbo.TblFatoraHaraka h WITH(HOLDLOCK) WHERE EXISTS(SELECT 1 FROM dbo.TblInventoryEffectiveMovementLink l WITH(HOLDLOCK) WHERE h.IDNumber=l.SourceMovementID AND h.FatoraID=l.SourceFatoraID AND h.DocumentType=l.SourceDocumentType AND l.OriginFatoraID=@id AND l.OriginDocumentType=@sheet AND l.SourceRevision=@revision AND l.RecordedBy=@actor AND l.Accepted=1)",
                    "@id", invoice, "@sheet", sheet, "@revision", result.EffectiveRevision, "@actor", actor)
                Dim effectiveQuarters = Query(con, tx,
                    "SELECT q.* FROM dbo.TblQaid q WITH(HOLDLOCK) WHERE EXISTS(SELECT 1 FROM dbo.TblInventoryEffectiveMovementLink l WITH(HOLDLOCK) WHERE q.QaidID=l.NativeQaidID AND q.DocumentID=l.NativeFatoraID AND q.DocumentType=l.NativeDocumentType AND l.OriginFatoraID=@id AND l.OriginDocumentType=@sheet AND l.SourceRevision=@revision AND l.RecordedBy=@actor AND l.Accepted=1)",
                    "@id", invoice, "@sheet", sheet, "@revision", result.EffectiveRevision, "@actor", actor)
                ' Extra authorization rows are appended before the emptiness check, so they count
                ' toward the requirement of at least one row.
                AppendZeroCountAuthorizationRows(con, tx, effectiveMovements, invoice, sheet, result.EffectiveRevision, actor)
                ' The "Final" stage needs exactly one correction sheet, at least one movement, and
                ' approval from withdrawAuthorize.
                If correctionSheet.Rows.Count <> 1 OrElse effectiveMovements.Rows.Count = 0 OrElse
                   Not withdrawAuthorize(con, tx, source, correctionSheet.Rows(0), effectiveMovements, effectiveQuarters, "Final") Then
                    Throw New UnauthorizedAccessException("تغيرت صلاحية سحب الأثر أو سقوف حساباته قبل التزام المراجعة.")
                End If
            End If
            ' The child header and lines are re-read from the database rather than taken from the
            ' inserted payloads.
            Dim newSource = ReadHeader(con, tx, newFatora, sheet, 14, True, True)
            Dim revisedMovements = Query(con, tx, "SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet", "@id", newFatora, "@sheet", sheet)
            ' The child must have as many lines as the source. The source is re-authorized with
            ' its original rows, and the child with the False flag.
            If revisedMovements.Rows.Count <> movements.Rows.Count OrElse Not authorize(con, tx, source, movements, True) OrElse Not authorize(con, tx, newSource, revisedMovements, False) Then
                Throw New UnauthorizedAccessException("تغير المصدر أو صلاحية مراجعته قبل الالتزام.")
            End If
            ' The snapshot is captured for the child as it stands inside the open transaction,
            ' ready for a later save by the caller.
            Return New SilaManufacturingRevisionResult With {.ParentFatoraID = invoice, .SheetID = sheet, .ChildFatoraID = newFatora, .RevisionID = revisionId, .DocumentSnapshot = CaptureSnapshot(con, tx, newFatora, sheet, 14, True)}
        End Using
    End Function

End Class
