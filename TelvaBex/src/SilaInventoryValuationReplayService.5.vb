' Builds a dry-run plan of the inventory valuation corrections an effective-dated replay would
' post, working inside the caller's serializable transaction. PreviewEffectiveWithin prepares a
' replay context, builds the base preview, then compares each affected movement's current quantity
' and value with the replayed expectation, net of adjustments already accepted. Later passes check
' that each pending value change can be bound to a saved inventory or journal account, recording
' failures as review issues and blockers instead of aborting. SourceEventOrder supplies an
' ordering key for movements.
Option Strict On

Partial Public NotInheritable Class SilaInventoryValuationReplayService
    Friend Shared Function PreviewEffectiveWithin(con As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, invoice As Long, sheet As Long, approved As Boolean, lastPurchase As Boolean, Optional legacyOnly As Boolean = False) As VelratoInventoryValuationPreview
        ' The transaction must belong to this exact connection and be Serializable, so the rows
        ' read below stay fixed until the caller acts on the plan; anything else throws.
        If tx Is Nothing OrElse Not ReferenceEquals(tx.Connection, con) OrElse tx.IsolationLevel <> IsolationLevel.Serializable Then
            Throw New InvalidOperationException("يلزم مالك معاملة التصنيع المتسلسلة.")
        End If
        Dim ctx = PrepareEffectiveReplay(con, tx, invoice, sheet, approved, legacyOnly)
        Dim preview = Build(con, tx, invoice, sheet, approved, lastPurchase, ctx)
        preview.EffectivePlanOnly = True
        preview.EffectiveDate = ctx.EffectiveDate
        preview.NominalDate = ctx.NominalDate
        For Each issue In ctx.Issues
            AddCalculationBlocker(preview, issue)
        Next
        preview.ReviewIssues.AddRange(ctx.ReviewIssues)
        For Each row As DataRow In ctx.OriginalRows.Rows
            Dim id = L(row, "IDNumber")
            Dim isSource = L(row, "FatoraID") = invoice AndAlso L(row, "SheetID") = sheet
            ' Rows the context has already flagged as effective are skipped before classification.
            If Convert.ToBoolean(row("__SilaEffective")) Then Continue For
            ' A dependent movement is neither the source nor counted, but its value is fixed or
            ' was accepted as a value-only change.
            Dim isDependent = Not isSource AndAlso Not ctx.CountQuantities.ContainsKey(id) AndAlso (preview.ImmutableValueIds.Contains(id) OrElse ctx.AcceptedValueOnlyIds.Contains(id))
            If Not (isSource OrElse ctx.CountQuantities.ContainsKey(id) OrElse isDependent) Then Continue For
            Dim currentQty = N(row, "KmiaShra") - N(row, "KmiaPay")
            Dim currentValue = SignedReplayValue(row, ExactCostTotal(row))
            Dim currentC, currentV As Decimal
            ' A source movement whose header wait flag is 1 is treated as having posted nothing,
            ' so its whole expected amount stays pending.
            If isSource AndAlso L(row, "HeaderDocumentWait") = 1 Then
                currentC = 0D : currentV = 0D
            Else
                currentC = currentQty : currentV = currentValue
            End If
            ' An unapproved source is expected to reach zero quantity; counted movements take the
            ' counted quantity; all others keep their current quantity.
            Dim expected = If(isSource AndAlso Not approved, 0D, If(ctx.CountQuantities.ContainsKey(id), ctx.CountQuantities(id), currentQty))
            Dim expectedV As Decimal = 0D
            If Not isSource OrElse approved Then
                If Not ctx.ReplayValues.TryGetValue(id, expectedV) Then Throw New InvalidOperationException("لم تكتمل قيمة إحدى حركات خطة التصحيح؛ بقيت المسودة محفوظة.")
                ' The replayed value takes the sign of the expected quantity: a value of 50 with
                ' expected quantity -4 becomes -50, and expected 0 forces 0.
                expectedV = If(expected > 0, expectedV, If(expected < 0, -expectedV, 0D))
            End If
            Dim acceptedQty As Decimal = 0D
            Dim acceptedValue As Decimal = 0D
            For Each accepted As DataRow In ctx.AcceptedRows.Rows
                If L(accepted, "SourceMovementID") = id Then
                    ' An accepted adjustment whose stored source invoice or document type no
                    ' longer matches the movement throws rather than being netted.
                    If L(accepted, "SourceFatoraID") <> L(row, "FatoraID") OrElse L(accepted, "SourceDocumentType") <> L(row, "SheetID") Then
                        Throw New InvalidOperationException("تغير مرجع حركة الأثر المعتمد.")
                    End If
                    acceptedQty += N(accepted, "KmiaShra") - N(accepted, "KmiaPay")
                    acceptedValue += N(accepted, "SignedValue")
                End If
            Next
            ' Already-accepted amounts are subtracted: expected 10, current 6 and accepted 3 leave
            ' a delta of 1.
            Dim qtyDelta = (expected - currentC) - acceptedQty
            Dim valueDelta = (expectedV - currentV) - acceptedValue
            preview.EffectiveChanges.Rows.Add(id, L(row, "FatoraID"), L(row, "SheetID"), L(row, "ItemID"), L(row, "StoreID"),
                If(row.Table.Columns.Contains("SlahiaDate"), row("SlahiaDate"), DBNull.Value),
                If(isSource, 1, If(isDependent, 3, 2)), expected - currentC, expectedV - currentV,
                acceptedQty, acceptedValue, qtyDelta, valueDelta,
                row("DocumentDate"), ctx.EffectiveDate, If(ctx.CountAnchors.ContainsKey(id), ctx.CountAnchors(id), ""))
        Next
        AppendZeroCountChanges(con, tx, invoice, sheet, ctx, preview)
        For Each change As DataRow In preview.EffectiveChanges.Rows
            ' Only count events with a nonzero pending value and a non-negative movement id get a
            ' saved journal binding lookup; binding failures become blockers.
            If CInt(change("EventKind")) = 2 AndAlso N(change, "PendingValue") <> 0D AndAlso L(change, "MovementID") >= 0 Then
                Try
                    Dim bindings = ReadCountJournalBindingWithin(con, tx, L(change, "SourceFatoraID"), L(change, "SourceDocumentType"), L(change, "MovementID"))
                    preview.EffectiveJournalBindings.Merge(bindings, False, MissingSchemaAction.Add)
                Catch ex As VelratoCountJournalBindingException
                    preview.ReviewIssues.Add(New SilaManufacturingReviewIssue With {.Reason = ex.Reason, .MovementID = L(change, "MovementID"), .ItemID = L(change, "ItemID")})
                    preview.Blockers.Add("تعذر إثبات حسابات تصحيح الجرد المحفوظ: " & ex.Message)
                End Try
            End If
        Next
        If preview.AutoCorrect Then
            ResolveValueOnlyBindings(con, tx, invoice, sheet, ctx, preview)
        End If
        For Each change As DataRow In preview.EffectiveChanges.Rows
            If CInt(change("EventKind")) <> 1 OrElse N(change, "PendingValue") = 0D Then Continue For
            ' HOLDLOCK keeps the source row fixed for the rest of the transaction; exactly one
            ' match is required, or a concurrency error is raised.
            Dim sourceRows = Query(con, tx, "SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) WHERE IDNumber=@id AND FatoraID=@invoice AND DocumentType=@sheet",
                "@id", L(change, "MovementID"), "@invoice", L(change, "SourceFatoraID"), "@sheet", L(change, "SourceDocumentType"))
            If sourceRows.Rows.Count <> 1 Then Throw New DBConcurrencyException("تغير مصدر حساب مراجعة التصنيع.")
            Try
                SilaInvoiceDocumentPostingService.EffectiveSourceInventoryAccount(con, tx, invoice, sheet, sourceRows.Rows(0), Nothing, False)
            Catch ex As VelratoCountJournalBindingException
                preview.ReviewIssues.Add(New SilaManufacturingReviewIssue With {.Reason = ex.Reason, .MovementID = L(change, "MovementID"), .ItemID = L(change, "ItemID")})
                preview.Blockers.Add("تعذر إثبات حساب المصدر المحفوظ: " & ex.Message)
            End Try
        Next
        ' Several movements can report the same message, so duplicates are removed.
        preview.Blockers = preview.Blockers.Distinct().ToList()
        Return preview
    End Function
    Private Shared Function SourceEventOrder(row As DataRow) As Long
        ' An explicit source order movement id, when the column exists and is not null, overrides
        ' the row's own IDNumber as the ordering key.
        Return If(row.Table.Columns.Contains("__SilaSourceOrderMovementID") AndAlso Not row.IsNull("__SilaSourceOrderMovementID"), L(row, "__SilaSourceOrderMovementID"), L(row, "IDNumber"))
    End Function
End Class
