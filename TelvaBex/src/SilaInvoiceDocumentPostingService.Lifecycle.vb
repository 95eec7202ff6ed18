' Posts an inventory-valuation correction for a saved invoice draft, all inside the caller's
' connection and transaction. It first checks whether a result is already recorded for the
' computed revision and returns that instead of writing again. Otherwise it re-reads and checks
' the draft, builds a valuation preview, and turns each non-zero pending change into a movement
' row plus balanced journal legs. These are then handed to WriteEffectiveNativeWithin. The
' caller-supplied authorize delegate is consulted at fixed points with the mode strings "Source",
' "Known" and "Final", and beforeCommit is passed through to the writer or review recorder.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaInvoiceDocumentPostingService
    Private Shared Function SaveEffectiveWithin(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal header As DataRow, ByVal request As SilaInvoicePostingRequest, ByVal actor As Long _
                                              , ByVal authorize As Func(Of SqlConnection, SqlTransaction, DataRow, DataRow, DataTable, DataTable, String, Boolean) _
                                              , ByVal beforeCommit As Action) As VelratoInvoicePostingResult
        ' A positive actor id and an authorize delegate are preconditions; without either the
        ' method refuses before touching the database.
        If actor <= 0 OrElse authorize Is Nothing Then Throw New UnauthorizedAccessException("سياق المستخدم الفعلي غير متاح للتصحيح.")
        Dim effectiveRevision As String = EffectiveOperationRevision(request, actor)
        ' HOLDLOCK keeps the chosen correction sheet row locked for the rest of the transaction,
        ' so it cannot change or vanish between this check and the final write.
        Dim correctionSheet As DataTable = Query(con, tx, "SELECT * FROM dbo.TblSheet WITH(HOLDLOCK) WHERE SheetID=@sheet", "@sheet", request.EffectiveCorrectionSheetID)
        If correctionSheet.Rows.Count <> 1 Then Throw New UnauthorizedAccessException("دفتر التصحيح المختار غير موجود.")
        ' A non-Nothing table means this revision was already recorded, which makes repeated calls
        ' with the same request and actor idempotent.
        Dim savedEffectiveResults As DataTable = ReadEffectiveKnown(con, tx, request, actor, effectiveRevision)
        ' The result starts as a draft-state correction carrying the header's base totals, and the
        ' branches below fill in the native results and whether they may be shown.
        Dim effectiveResult As New VelratoInvoicePostingResult With {
            .EffectiveCorrection = True,
            .EffectiveRevision = effectiveRevision,
            .EffectiveDesiredApproved = request.DocumentWait = 0,
            .QaidID = Convert.ToInt64(Number(header, "QaidID")),
            .BecameDraft = True,
            .DocumentSnapshot = request.ExpectedDocumentSnapshot,
            .BaseTotal = Number(header, "FatoraTotal"),
            .BaseDiscount = Number(header, "FatoraAlkhasm"),
            .BaseNet = Number(header, "FatoraAlsafy")
        }
        If savedEffectiveResults IsNot Nothing Then
            effectiveResult.EffectiveNativeResults = savedEffectiveResults
            effectiveResult.EffectiveKnownPreviously = True
            Try
                ' Only the first saved row's native id and type are used to fetch the movements
                ' handed to the "Known" authorization.
                Dim noMovements As DataTable = Query(con, tx, "SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet ORDER BY IDNumber", "@id", savedEffectiveResults.Rows(0)("NativeFatoraID"), "@sheet", savedEffectiveResults.Rows(0)("NativeDocumentType"))
                effectiveResult.EffectivePresentationAllowed = authorize(con, tx, header, correctionSheet.Rows(0), noMovements, Nothing, "Known")
            Catch
                effectiveResult.EffectivePresentationAllowed = False
            End Try
            Return effectiveResult
        End If
        AssertQualifiedEffectiveProfileWithin(con, tx, header, request.FatoraID, request.SheetID)
        ' The "Source" check runs before the header is re-read, so a changed user, source or sheet
        ' permission stops the correction early.
        If Not authorize(con, tx, header, correctionSheet.Rows(0), Nothing, Nothing, "Source") Then Throw New UnauthorizedAccessException("تغير المستخدم أو المصدر أو صلاحية المستند والدفتر.")
        ' The header is reloaded inside the transaction, so the comparisons below run against
        ' current stored values rather than the caller's copy.
        header = ReadHeader(con, tx, request.FatoraID, request.SheetID, 14, False, True)
        If Number(header, "DocumentWait") <> request.ExpectedDocumentWait Then Throw New DBConcurrencyException("تغيرت حالة المسودة قبل التصحيح.")
        AssertSnapshot(con, tx, request.FatoraID, request.SheetID, 14, request.ExpectedDocumentSnapshot)
        AssertReviewDraftSaved(con, tx, header, request)

        For Each savedField As KeyValuePair(Of String, Object) In request.HeaderValues
            ' DocumentWait is the requested target state, not a saved field, so it is excluded
            ' from the equality check.
            If savedField.Key.Equals("DocumentWait", StringComparison.OrdinalIgnoreCase) Then Continue For
            If Not header.Table.Columns.Contains(savedField.Key) Then
                Throw New DBConcurrencyException("حقل المسودة غير محفوظ في المصدر.")
            End If

            Dim currentValue As Object = header(savedField.Key)
            ' A Nothing draft value is mapped to DBNull.Value, because DataRow cells hold DBNull
            ' for SQL NULL.
            Dim draftValue As Object = If(savedField.Value, DBNull.Value)
            If Not EffectiveCellEquals(currentValue, draftValue) Then
                Throw New DBConcurrencyException("احفظ جميع حقول المسودة قبل إنشاء الأثر؛ تبقى التعديلات محفوظة في المحرر.")
            End If
        Next

        SilaInventoryValuationReplayService.ValidatePreview(con, tx, request.FatoraID, request.SheetID, request.RevaluationPreviewToken)
        ' The OBJECT_ID guard yields 0 when the state table does not exist, so databases without
        ' it pass this check.
        If Convert.ToInt32(Scalar(con, tx, "IF OBJECT_ID(N'dbo.TblFiscalYearDatabaseState',N'U') IS NOT NULL SELECT COUNT(*) FROM dbo.TblFiscalYearDatabaseState WHERE StateID=1 AND StateCode=2 ELSE SELECT 0")) <> 0 Then Throw New InvalidOperationException("قاعدة السنة مؤرشفة؛ لم يُنشأ تصحيح.")
        Dim preview As VelratoInventoryValuationPreview = SilaInventoryValuationReplayService.PreviewEffectiveWithin(con, tx, request.FatoraID, request.SheetID, request.DocumentWait = 0, False, False)
        ' When the preview needs source review, only a review record is written, and the "Final"
        ' authorization runs after it. A denial then throws from inside the transaction.
        If preview.NeedsSourceReview Then
            Dim reviewResult As VelratoInvoicePostingResult = RecordSavedManufacturingReviewWithin(con, tx, header, request, preview, beforeCommit)
            If Not authorize(con, tx, header, correctionSheet.Rows(0), Nothing, Nothing, "Final") Then Throw New UnauthorizedAccessException("تغيرت صلاحية المصدر قبل تسجيل المراجعة.")
            Return reviewResult
        End If
        If Not preview.EffectiveCalculationComplete OrElse preview.ReviewIssues.Count <> 0 OrElse preview.NegativeBalances.Rows.Count <> 0 Then Throw New InvalidOperationException("مقترح الأثر المالي غير مكتمل؛ المسودة محفوظة ولم تُعتمد.")
        ' TOP(0) returns an empty table that carries only the target schema, so new rows can be
        ' shaped exactly like stored rows.
        Dim movementTemplate As DataTable = Query(con, tx, "SELECT TOP(0) * FROM dbo.TblFatoraHaraka")
        Dim accountingTemplate As DataTable = Query(con, tx, "SELECT TOP(0) * FROM dbo.TblQaid")
        Dim effectiveChanges As New DataTable()
        ' Columns coming from the database can be read-only, for example identity columns.
        ' Clearing the flag lets ItemArray copying and the assignments below succeed.
        For Each movementColumn As DataColumn In movementTemplate.Columns
            movementColumn.ReadOnly = False
        Next
        For Each accountingColumn As DataColumn In accountingTemplate.Columns
            accountingColumn.ReadOnly = False
        Next
        ' These two marker columns are not in TblQaid. They tie each journal leg back to its
        ' source movement and leg role for the writer.
        accountingTemplate.Columns.Add("__SourceMovementID", GetType(Long))
        accountingTemplate.Columns.Add("__EffectiveRole", GetType(Integer))
        For Each changeColumnName As String In {"SourceMovementID", "SourceFatoraID", "SourceDocumentType", "EventKind", "ValueDirection"}
            effectiveChanges.Columns.Add(changeColumnName, GetType(Long))
        Next
        Dim orderedChanges As List(Of DataRow) = preview.EffectiveChanges.Rows.Cast(Of DataRow)().ToList()
        ' When DocumentWait is 1, the preview's changes are processed in reverse order.
        If request.DocumentWait = 1 Then orderedChanges.Reverse()
        For Each changeRow As DataRow In orderedChanges
            Dim quantityDelta As Decimal = Number(changeRow, "PendingQuantity")
            Dim valueDelta As Decimal = Number(changeRow, "PendingValue")
            ' A change with no quantity and no value produces neither a movement nor a journal
            ' leg.
            If quantityDelta = 0 AndAlso valueDelta = 0 Then Continue For
            Dim sourceMovementID As Long = Convert.ToInt64(Number(changeRow, "MovementID"))
            Dim sourceFatoraID As Long = Convert.ToInt64(Number(changeRow, "SourceFatoraID"))
            Dim sourceSheetID As Long = Convert.ToInt64(Number(changeRow, "SourceDocumentType"))
            Dim eventKind As Integer = Convert.ToInt32(Number(changeRow, "EventKind"))
            ' A negative MovementID marks a zero-count entry: its template is built from the
            ' negated id instead of being read from TblFatoraHaraka.
            Dim movementTable As DataTable = If(sourceMovementID < 0, SilaItemJardMemoService.BuildZeroCountMovementTemplate(con, tx, -sourceMovementID), Query(con, tx, "SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) WHERE IDNumber=@id AND FatoraID=@invoice AND DocumentType=@sheet", "@id", sourceMovementID, "@invoice", sourceFatoraID, "@sheet", sourceSheetID))
            If movementTable.Rows.Count <> 1 Then Throw New DBConcurrencyException("حركة المصدر الأصلية تغيرت.")
            Dim sourceMovement As DataRow = movementTable.Rows(0)
            Dim effectiveMovement As DataRow = movementTemplate.NewRow()
            effectiveMovement.ItemArray = sourceMovement.ItemArray
            ' UnitKmia is the divisor for FatoraKmia below, so a zero or negative unit stops the
            ' posting.
            If Number(sourceMovement, "UnitKmia") <= 0D Then Throw New InvalidOperationException("وحدة حركة المصدر غير محفوظة.")
            ' The signed quantity is split into the two direction columns. For example,
            ' quantityDelta -6 with UnitKmia 3 and valueDelta -30 gives KmiaShra 0, KmiaPay 6,
            ' Kmia 6, FatoraKmia 2 and Sum 30.
            effectiveMovement("KmiaShra") = Math.Max(quantityDelta, 0D)
            effectiveMovement("KmiaPay") = Math.Max(-quantityDelta, 0D)
            effectiveMovement("Kmia") = Math.Abs(quantityDelta)
            effectiveMovement("FatoraKmia") = Math.Abs(quantityDelta) / Number(sourceMovement, "UnitKmia")
            effectiveMovement("InventoryCostTotal") = Math.Abs(valueDelta)
            effectiveMovement("Sum") = Math.Abs(valueDelta)
            ' The unit cost comes from absolute value over absolute quantity, 30/6 = 5 in the
            ' example above, passed through EffectiveDerivedUnitCost. It is skipped when the
            ' quantity is zero to avoid dividing by zero.
            If quantityDelta <> 0D Then effectiveMovement("ItemCost") = EffectiveDerivedUnitCost(con, tx, Math.Abs(valueDelta / quantityDelta))
            movementTemplate.Rows.Add(effectiveMovement)
            ' ValueDirection stores only the sign of the value change: -1, 0 or 1.
            effectiveChanges.Rows.Add(sourceMovementID, sourceFatoraID, sourceSheetID, eventKind, CLng(Math.Sign(valueDelta)))
            If valueDelta <> 0D Then
                Dim postingRoleCount As Integer = 2
                Dim postingPayload As DataRow
                Dim sourceInventoryTree As Long
                ' Event kind 1 posts a single inventory leg from the source journal binding. Kind
                ' 3 takes its leg count from EffectLegs. Every other kind posts two legs, using a
                ' zero-count or count binding depending on the movement id's sign.
                If eventKind = 1 Then
                    postingPayload = EffectiveSourceJournalBindingWithin(con, tx, sourceFatoraID, sourceSheetID, sourceMovement).Rows(0)
                    sourceInventoryTree = EffectiveSourceInventoryAccount(con, tx, request.FatoraID, request.SheetID, postingPayload, Nothing, False)
                    postingRoleCount = 1
                ElseIf eventKind = 3 Then
                    postingPayload = SilaInventoryValuationReplayService.ReadCostLegBindingWithin(con, tx, sourceFatoraID, sourceSheetID, sourceMovementID).Rows(0)
                    sourceInventoryTree = Convert.ToInt64(Number(postingPayload, "InventoryTreeID"))
                    postingRoleCount = Convert.ToInt32(Number(postingPayload, "EffectLegs"))
                Else
                    postingPayload = If(sourceMovementID < 0, SilaInventoryValuationReplayService.ReadZeroCountBindingWithin(con, tx, -sourceMovementID), SilaInventoryValuationReplayService.ReadCountJournalBindingWithin(con, tx, sourceFatoraID, sourceSheetID, sourceMovementID)).Rows(0)
                    sourceInventoryTree = Convert.ToInt64(Number(postingPayload, "InventoryTreeID"))
                End If
                For postingRole As Integer = 1 To postingRoleCount
                    Dim accountingRow As DataRow = accountingTemplate.NewRow()
                    ' Role 1 carries the signed delta on the inventory tree and role 2 carries its
                    ' opposite on VarianceTreeID. With valueDelta -30, role 1 gets da 30 and role
                    ' 2 gets ma 30, so the pair balances.
                    Dim leg As Decimal = If(postingRole = 1, valueDelta, -valueDelta)
                    accountingRow("TreeID") = If(postingRole = 1, sourceInventoryTree, Convert.ToInt64(Number(postingPayload, "VarianceTreeID")))
                    For Each costAttribute As String In {"TreeCostID", "CurrID", "CurrSarf", "ProjectID", "ProjectItemID", "BranchID", "GarmetraAmalID", "GarmetraAmalHarakaType"}
                        If accountingTemplate.Columns.Contains(costAttribute) Then
                            ' A dimension present in TblQaid but absent from the binding row is an
                            ' error rather than being left empty.
                            If Not postingPayload.Table.Columns.Contains(costAttribute) Then Throw New InvalidOperationException("بعد طرف التصحيح غير محفوظ في مصدره.")
                            accountingRow(costAttribute) = postingPayload(costAttribute)
                        End If
                    Next
                    accountingRow("ma") = Math.Max(leg, 0D)
                    accountingRow("da") = Math.Max(-leg, 0D)
                    ' Currency amounts mirror the local amounts one-to-one.
                    accountingRow("Currma") = accountingRow("ma")
                    accountingRow("Currda") = accountingRow("da")
                    accountingRow("DocumentWait") = 0
                    accountingRow("Del") = 0
                    accountingRow("__SourceMovementID") = sourceMovementID
                    accountingRow("__EffectiveRole") = postingRole
                    accountingTemplate.Rows.Add(accountingRow)
                Next
            End If
        Next
        ' The preview's ownership coverage is checked only after every change row has been
        ' translated.
        AssertEffectivePlanOwnerCoverage(preview, request.FatoraID, request.SheetID)
        ' With no non-zero changes, nothing new is written. Instead, the accepted results already
        ' linked to this origin are collected and returned.
        If effectiveChanges.Rows.Count = 0 Then
            Dim savedResults As DataTable = Query(con, tx, "SELECT DISTINCT SourceRevision,RecordedBy,NativeDocumentType FROM dbo.TblInventoryEffectiveMovementLink WITH(HOLDLOCK) WHERE OriginFatoraID=@id AND OriginDocumentType=@sheet AND Accepted=1", "@id", request.FatoraID, "@sheet", request.SheetID)
            ' Approval (DocumentWait 0) needs at least one accepted saved result. A draft request
            ' with none returns an empty table.
            If request.DocumentWait = 0 AndAlso savedResults.Rows.Count = 0 Then Throw New InvalidOperationException("لا يوجد أثر مالي محفوظ يطابق الاعتماد المطلوب.")
            Dim andonTable As DataTable = Nothing
            For Each savedResult As DataRow In savedResults.Rows
                Dim replayRequest As SilaInvoicePostingRequest = CopyEffectiveSaveRequest(request)
                replayRequest.EffectiveCorrectionSheetID = CLng(savedResult("NativeDocumentType"))
                ' Each distinct saved revision, recorder and native sheet is replayed through
                ' ReadEffectiveKnown with a copied request whose sheet is swapped. Any missing
                ' result throws, and nothing is recreated.
                Dim rowsResult As DataTable = ReadEffectiveKnown(con, tx, replayRequest, CLng(savedResult("RecordedBy")), CType(savedResult("SourceRevision"), String).Trim())
                If rowsResult Is Nothing Then Throw New DBConcurrencyException("تغيرت النتيجة الاقتصادية المحفوظة؛ لا تعِد إنشاءها.")
                If andonTable Is Nothing Then andonTable = rowsResult.Clone()
                ' MissingSchemaAction.Error makes the merge throw if the replayed tables' schemas
                ' differ.
                andonTable.Merge(rowsResult, False, MissingSchemaAction.Error)
            Next
            effectiveResult.EffectiveNativeResults = If(andonTable, New DataTable())
            effectiveResult.EffectiveKnownPreviously = True
            Try
                effectiveResult.EffectivePresentationAllowed = True
                For Each savedResult As DataRow In savedResults.Rows
                    ' Presentation stays allowed only if every saved result was recorded by this
                    ' actor into the chosen correction sheet.
                    If CLng(savedResult("RecordedBy")) <> actor OrElse CLng(savedResult("NativeDocumentType")) <> request.EffectiveCorrectionSheetID Then effectiveResult.EffectivePresentationAllowed = False : Exit For
                Next
                If effectiveResult.EffectivePresentationAllowed AndAlso andonTable IsNot Nothing Then
                    ' Rows are grouped by a culture-invariant "id:type" key, so each native
                    ' document is checked once.
                    For Each savedNative In andonTable.Rows.Cast(Of DataRow)().GroupBy(Function(saved) CLng(saved("NativeFatoraID")).ToString(Globalization.CultureInfo.InvariantCulture) & ":" & CLng(saved("NativeDocumentType")).ToString(Globalization.CultureInfo.InvariantCulture))
                        Dim nativeRow As DataRow = savedNative.First()
                        Dim nativeTable As DataTable = Query(con, tx, "SELECT * FROM dbo.TblFatora WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet", "@id", nativeRow("NativeFatoraID"), "@sheet", nativeRow("NativeDocumentType"))
                        ' The native document must exist and have been saved by this actor.
                        ' StoreID and BranchID must also match the header wherever the header has
                        ' those columns.
                        If nativeTable.Rows.Count <> 1 OrElse nativeTable.Rows(0).IsNull("SaveUser") OrElse CLng(nativeTable.Rows(0)("SaveUser")) <> actor Then effectiveResult.EffectivePresentationAllowed = False : Exit For
                        For Each sharedScopeColumn As String In {"StoreID", "BranchID"}
                            If header.Table.Columns.Contains(sharedScopeColumn) AndAlso (Not nativeTable.Columns.Contains(sharedScopeColumn) OrElse Not EffectiveCellEquals(nativeTable.Rows(0)(sharedScopeColumn), header(sharedScopeColumn))) Then effectiveResult.EffectivePresentationAllowed = False
                        Next
                        Dim rejectionMovements As DataTable = Query(con, tx, "SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet ORDER BY IDNumber", "@id", nativeRow("NativeFatoraID"), "@sheet", nativeRow("NativeDocumentType"))
                        ' The loop stops at the first failure. A prior scope mismatch also ends it
                        ' without calling the delegate.
                        If Not effectiveResult.EffectivePresentationAllowed OrElse Not authorize(con, tx, header, correctionSheet.Rows(0), rejectionMovements, Nothing, "Known") Then effectiveResult.EffectivePresentationAllowed = False : Exit For
                    Next
                End If
            Catch
                effectiveResult.EffectivePresentationAllowed = False
            End Try
            Return effectiveResult
        End If
        If preview.AutoCorrect AndAlso (preview.InPlaceValueIds.Count > 0 OrElse preview.InPlaceMemoKeys.Count > 0) Then
            ' In-place value corrections are applied inside the batch writer scope before the
            ' native correction is written.
            Using SilaManufacturingBatchService.EnterBatchWriter(con, tx)
                SilaInventoryValuationReplayService.ApplyPlannedValuesWithin(con, tx, preview, False, actor, request.FatoraID, request.SheetID, True, False)
            End Using
        End If
        Dim writeBeforeCommit As Action = beforeCommit
        ' beforeCommit is forwarded to the writer, and the last argument tells it whether approval
        ' was requested.
        effectiveResult.EffectiveNativeResults = WriteEffectiveNativeWithin(con, tx, request.FatoraID, request.SheetID, request.EffectiveCorrectionSheetID, preview.EffectiveDate, effectiveRevision, request.ExpectedDocumentSnapshot, movementTemplate, accountingTemplate, effectiveChanges, actor, writeBeforeCommit, request.DocumentWait = 0)
        effectiveResult.EffectivePresentationAllowed = True
        Return effectiveResult
    End Function

End Class
