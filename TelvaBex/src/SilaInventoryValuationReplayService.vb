' Writes a previously computed inventory revaluation preview into the database, with every
' statement running on the caller's connection and transaction. The order is fixed: movement costs
' and their audit rows first, then manufacturing memos (outputs, contributions, header totals),
' then journals, and finally a cost refresh for each affected item. When inPlaceOnly is set,
' movements and memos must be listed in the preview's in-place sets, and memos and journals
' belonging to the triggering invoice and sheet are skipped.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaInventoryValuationReplayService
    Friend Shared Sub ApplyPlannedValuesWithin(con As SqlConnection, tx As SqlTransaction, preview As VelratoInventoryValuationPreview, costAsLastPurchase As Boolean, userID As Long, invoice As Long, sheet As Long, inPlaceOnly As Boolean, Optional allowLockedJournalRewrite As Boolean = False)
        Dim progress = VelratoValuationProgress.StartStage("جارٍ ترصيد الحركات اللاحقة", preview.Values.Count)
        ' Movements are written in ascending IDNumber order, so the update sequence is
        ' deterministic across runs.
        For Each v In preview.Values.Values.OrderBy(Function(x) L(x.Row, "IDNumber"))
            progress.Advance()
            Dim id = L(v.Row, "IDNumber")
            If Not inPlaceOnly OrElse preview.InPlaceValueIds.Contains(id) Then
                ' Rows with FormType 14 that are not flagged IsEntajRow=1 also have their gross,
                ' currency and expense fields rewritten, not just the unit cost.
                Dim entajCost = L(v.Row, "FormType") = 14 AndAlso L(v.Row, "IsEntajRow") <> 1
                Dim costSql = "ItemCost=@cost,InventoryCostTotal=@total"
                ' NULLIF makes CurrSar NULL when CurrSarf is zero, instead of raising a
                ' divide-by-zero error.
                If entajCost Then costSql &= ",CostBeforeExpenses=@cost,ExpenseAllocated=0,CurrSar=ROUND(@gross*ISNULL(UnitKmia,1)/NULLIF(CurrSarf,0),6),Sar=ROUND(@gross*ISNULL(UnitKmia,1),6),[Sum]=@currencyTotal"
                ' If CurrencyTotal is absent, it is derived as Total divided by the rate, with the
                ' rate floored at 0.0001; for example, Total 380 at rate 3.8 gives 100. If
                ' GrossCost is absent, Cost is used instead. The row is located by its own invoice
                ' and sheet, not the triggering ones.
                Execute(con, tx, "UPDATE dbo.TblFatoraHaraka SET " & costSql & " WHERE IDNumber=@id AND FatoraID=@invoice AND DocumentType=@sheet", "@id", id, "@invoice", L(v.Row, "FatoraID"), "@sheet", L(v.Row, "SheetID"), "@cost", v.Cost, "@total", v.Total, "@gross", If(v.GrossCost, v.Cost), "@currencyTotal", If(v.CurrencyTotal, Money(v.Total / Math.Max(N(v.Row, "CurrSarf"), 0.0001D))))
                ' The audit row is written only if that table exists, and it ties each changed
                ' movement to the triggering invoice and sheet.
                If Exists(con, tx, "TblInventoryRevaluationAudit") Then
                    Execute(con, tx, "INSERT dbo.TblInventoryRevaluationAudit(TriggerFatoraID,TriggerDocumentType,MovementID,OldUnitCost,NewUnitCost,OldCostTotal,NewCostTotal,UserID,OccurredAt) VALUES(@trigger,@triggersheet,@id,@old,@cost,@oldtotal,@total,@user,SYSUTCDATETIME())", "@trigger", invoice, "@triggersheet", sheet, "@id", id, "@old", v.OldCost, "@cost", v.Cost, "@oldtotal", v.OldTotal, "@total", v.Total, "@user", userID)
                End If
            End If
        Next
        For Each m In preview.Manufacturing
            ' Keys have the form "sheet:invoice"; for example, "7:1203" gives sheet 7 and invoice
            ' 1203. A non-numeric part makes Long.Parse throw.
            Dim parts = m.Key.Split(":"c)
            Dim line = m.Value
            Dim memoSheet = Long.Parse(parts(0), Globalization.CultureInfo.InvariantCulture)
            Dim memoInvoice = Long.Parse(parts(1), Globalization.CultureInfo.InvariantCulture)
            If Not inPlaceOnly OrElse ((memoInvoice <> invoice OrElse memoSheet <> sheet) AndAlso preview.InPlaceMemoKeys.Contains(m.Key)) Then
                For Each o In line.Outputs
                    ' Only output lines flagged IsEntajRow=1 are touched. The cost before expenses
                    ' is the material cost divided by the base quantity.
                    Execute(con, tx, "UPDATE dbo.TblFatoraHaraka SET CostBeforeExpenses=@before,ExpenseAllocated=@expense,InventoryCostTotal=@total,ItemCost=@cost,CurrSar=ROUND(@cost*UnitKmia/NULLIF(CurrSarf,0),6),Sar=ROUND(@cost*UnitKmia,6),[Sum]=ROUND(@total/NULLIF(CurrSarf,0),3) WHERE IDNumber=@id AND FatoraID=@invoice AND DocumentType=@sheet AND IsEntajRow=1", "@before", UnitCost(o.MaterialCost / o.BaseQuantity), "@expense", o.ExpenseAllocated, "@total", o.InventoryCostTotal, "@cost", o.UnitCost, "@id", o.OutputLineID, "@invoice", memoInvoice, "@sheet", memoSheet)
                    If Exists(con, tx, "TblManufacturingBatchOutput") Then
                        Execute(con, tx, "UPDATE dbo.TblManufacturingBatchOutput SET DirectMaterialCost=@material WHERE OutputLineID=@id AND FatoraID=@invoice AND DocumentType=@sheet", "@material", o.DirectMaterialCost, "@id", o.OutputLineID, "@invoice", memoInvoice, "@sheet", memoSheet)
                        If o.UseRelativeValueAllocation Then
                            ' The THROW aborts the batch unless exactly one output row matched, so
                            ' a changed manufacturing output cannot keep a stale shared cost.
                            Execute(con, tx, "UPDATE dbo.TblManufacturingBatchOutput SET SharedMaterialCost=@shared WHERE OutputLineID=@id AND FatoraID=@invoice AND DocumentType=@sheet; IF @@ROWCOUNT<>1 THROW 51071,N'تغير منتج التصنيع أثناء احتساب التكلفة.',1;", "@shared", o.SharedMaterialCost, "@id", o.OutputLineID, "@invoice", memoInvoice, "@sheet", memoSheet)
                        End If
                    End If
                Next
                For Each c In line.Contributions
                    ' Contributions with an ID of zero or less are skipped and get no stored cost.
                    If c.ContributionID > 0 Then Execute(con, tx, "UPDATE dbo.TblManufacturingBatchContribution SET ActualCost=@cost WHERE ContributionID=@id AND FatoraID=@invoice AND DocumentType=@sheet", "@cost", c.ActualCost, "@id", c.ContributionID, "@invoice", memoInvoice, "@sheet", memoSheet)
                Next
                Dim h = preview.MaterialHeaders(m.Key)
                ' The six header values are, in order, the currency and base amounts for gross,
                ' discount and net.
                Execute(con, tx, "UPDATE dbo.TblFatora SET CurrFatoraTotal=@gross,FatoraTotal=@basegross,CurrFatoraAlkhasm=@discount,FatoraAlkhasm=@basediscount,CurrFatoraAlsafy=@net,FatoraAlsafy=@basenet WHERE FatoraID=@invoice AND DocumentType=@sheet", "@gross", h(0), "@basegross", h(1), "@discount", h(2), "@basediscount", h(3), "@net", h(4), "@basenet", h(5), "@invoice", memoInvoice, "@sheet", memoSheet)
            End If
        Next
        Dim journalProgress = VelratoValuationProgress.StartStage("تحديث القيود", preview.Journals.Count)
        For Each j In preview.Journals
            journalProgress.Advance()
            If Not inPlaceOnly OrElse j.Invoice <> invoice OrElse j.Sheet <> sheet Then
                ' In full mode, a locked journal is unlocked, rewritten, and then restored to its
                ' previous lock state. It is rewritten only if the caller confirmed this;
                ' otherwise the method throws. In in-place mode, a locked journal goes straight to
                ' ApplyJournal.
                If j.LockedQaidDon <> 0 AndAlso Not inPlaceOnly Then
                    If Not allowLockedJournalRewrite Then Throw New InvalidOperationException("قيود تكلفة لاحقة مقفلة تحتاج تأكيد المستخدم بتحديثها؛ أعد المعاينة وأكد المتابعة.")
                    Execute(con, tx, "UPDATE dbo.TblQaidNo SET QaidDon=0 WHERE QaidID=@qaid", "@qaid", j.Qaid)
                    ApplyJournal(con, tx, j)
                    Execute(con, tx, "UPDATE dbo.TblQaidNo SET QaidDon=@state WHERE QaidID=@qaid", "@state", j.LockedQaidDon, "@qaid", j.Qaid)
                Else
                    ApplyJournal(con, tx, j)
                End If
            End If
        Next
        ' The affected items are the distinct items of the movements written above, sorted
        ' ascending.
        Dim changedItems = preview.Values.Values.Where(Function(v) Not inPlaceOnly OrElse preview.InPlaceValueIds.Contains(L(v.Row, "IDNumber"))).Select(Function(v) L(v.Row, "ItemID")).Distinct().OrderBy(Function(id) id).ToList()
        Dim itemProgress = VelratoValuationProgress.StartStage("تحديث تكلفة الأصناف", changedItems.Count)
        For Each itemId In changedItems
            itemProgress.Advance()
            Dim refresh = SilaItemCostService.RefreshItem(con, tx, itemId, costAsLastPurchase)
            ' The first failed refresh throws with its message, so the remaining items are not
            ' refreshed.
            If Not refresh.Success Then Throw New InvalidOperationException(refresh.ErrorMessage)
        Next
    End Sub
End Class
