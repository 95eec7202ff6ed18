' Builds the context for re-planning the inventory effect of a saved manufacturing document. It
' reads the ledger and gathers the effect links already accepted for the document and its revision
' family. It then rebuilds a working copy of the ledger without the movements those links created.
' Quantity differences from the document's own rows are collected first, then used to recompute
' later count rows from their saved physical-count evidence. Recoverable problems go into Issues,
' structural faults throw, and the effective date only ever moves later.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaInventoryValuationReplayService

    ''' <summary>
    ''' approved picks the target effect of the document's own rows: their full net quantity when
    ''' true, zero when false. legacyOnly only suppresses AutoCorrect.
    ''' </summary>
    Private Shared Function PrepareEffectiveReplay(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, approved As Boolean, legacyOnly As Boolean) As EffectiveReplayContext
        Dim c = New EffectiveReplayContext With {.OriginalRows = ReadLedger(con, tx, invoice, sheet)}
        ' Rows with HeaderDocumentWait = 1 are held back and carry no stock effect yet, so they do
        ' not count as saved manufacturing movements.
        Dim changed = c.OriginalRows.Rows.Cast(Of DataRow)().Where(Function(r) L(r, "FatoraID") = invoice AndAlso L(r, "SheetID") = sheet AndAlso L(r, "HeaderDocumentWait") <> 1).ToList()
        ' A document made only of FormType 14 rows has nothing to plan, so it is rejected the same
        ' way as an empty one.
        If changed.Count = 0 OrElse Not changed.Any(Function(r) L(r, "FormType") <> 14) Then Throw New InvalidOperationException("لا توجد حركات تصنيع محفوظة لتخطيط الأثر.")
        ' The first non-waiting row gives the nominal date. Every later step can only push
        ' EffectiveDate past it.
        c.NominalDate = CDate(changed(0)("DocumentDate")).Date : c.EffectiveDate = c.NominalDate
        Dim scope = "l.OriginFatoraID=@invoice AND l.OriginDocumentType=@sheet"
        If Exists(con, tx, "TblManufacturingSourceRevision") Then
            Dim roots = Query(con, tx, "SELECT RootFatoraID,RootDocumentType FROM dbo.TblManufacturingSourceRevision WITH(HOLDLOCK) WHERE ChildFatoraID=@invoice AND ChildDocumentType=@sheet", "@invoice", invoice, "@sheet", sheet)
            If roots.Rows.Count > 1 Then Throw New DBConcurrencyException("تعدد أصل مراجعة التصنيع.")
            ' With exactly one revision root, the scope widens to links whose origin is this
            ' document, the root itself, or any other child of that same root. Two or more roots
            ' make the family ambiguous, so the code throws before this point.
            If roots.Rows.Count = 1 Then scope = "((l.OriginFatoraID=@invoice AND l.OriginDocumentType=@sheet) OR EXISTS(SELECT 1 FROM dbo.TblManufacturingSourceRevision mr WITH(HOLDLOCK) WHERE mr.ChildFatoraID=@invoice AND mr.ChildDocumentType=@sheet AND ((l.OriginFatoraID=mr.RootFatoraID AND l.OriginDocumentType=mr.RootDocumentType) OR EXISTS(SELECT 1 FROM dbo.TblManufacturingSourceRevision other WITH(HOLDLOCK) WHERE other.RootFatoraID=mr.RootFatoraID AND other.RootDocumentType=mr.RootDocumentType AND other.ChildFatoraID=l.OriginFatoraID AND other.ChildDocumentType=l.OriginDocumentType))))"
        End If
        ' SignedValue turns the movement's cost total into a signed amount through ValueDirection.
        ' Any direction other than -1 or 1 counts as zero.
        c.AcceptedRows = Query(con, tx, "SELECT l.*,h.KmiaShra,h.KmiaPay,CASE l.ValueDirection WHEN -1 THEN -h.InventoryCostTotal WHEN 1 THEN h.InventoryCostTotal ELSE 0 END AS SignedValue FROM dbo.TblInventoryEffectiveMovementLink l WITH(HOLDLOCK) JOIN dbo.TblFatoraHaraka h ON h.IDNumber=l.NativeMovementID WHERE l.Accepted=1 AND (" & scope & ") ORDER BY l.EffectiveMovementLinkID", "@invoice", invoice, "@sheet", sheet)
        For Each r As DataRow In c.AcceptedRows.Rows
            ' EventKind 3 links are collected by source movement. Any such link forces AutoCorrect
            ' on unless legacyOnly is set.
            If L(r, "EventKind") = 3 Then c.AcceptedValueOnlyIds.Add(L(r, "SourceMovementID"))
        Next
        c.AutoCorrect = Not legacyOnly AndAlso (c.AcceptedValueOnlyIds.Count > 0 OrElse SilaManufacturingAutoCorrection.EnabledWithin(con, tx))
        ' A child revision that names this document as its parent means a newer revision exists,
        ' so planning on this one is flagged.
        If Exists(con, tx, "TblManufacturingSourceRevision") AndAlso Query(con, tx, "SELECT TOP(1) RevisionID FROM dbo.TblManufacturingSourceRevision WITH(HOLDLOCK) WHERE ParentFatoraID=@id AND ParentDocumentType=@sheet", "@id", invoice, "@sheet", sheet).Rows.Count > 0 Then c.Issues.Add("توجد مراجعة أحدث محفوظة؛ افتحها بدلاً من تعديل أصلها التاريخي.")
        ' Links are grouped by origin, source document, source movement, count line and event
        ' kind. Each group is one earlier event, and an event is fully withdrawn only when its net
        ' quantity and signed value both sum to zero.
        For Each g In c.AcceptedRows.Rows.Cast(Of DataRow)().Where(Function(r) L(r, "FormType") <> 14 AndAlso L(r, "IsEntajRow") <> 1).GroupBy(Function(r) String.Join(":", New Long() {L(r, "OriginFatoraID"), L(r, "OriginDocumentType"), L(r, "SourceFatoraID"), L(r, "SourceDocumentType"), L(r, "SourceMovementID"), L(r, "SourceJardSessionLineID"), L(r, "EventKind")}))
            ' Example: a group holding +5 and -5 in quantity and +40 and -40 in value is skipped.
            ' Any other group adds one issue.
            If g.Sum(Function(r) N(r, "KmiaShra") - N(r, "KmiaPay")) = 0D AndAlso g.Sum(Function(r) N(r, "SignedValue")) = 0D Then Continue For
            c.Issues.Add("مراجعة سابقة لم تسحب كامل أثر أحد أحداثها؛ لم يُخطط أثر جديد جزئي.")
        Next
        For Each r As DataRow In c.AcceptedRows.Rows
            ' Every accepted link must carry a date, because the new effect cannot land before the
            ' latest effect already accepted.
            If r.IsNull("EffectiveDate") Then Throw New InvalidOperationException("تاريخ الأثر المعتمد غير محفوظ.")
            If CDate(r("EffectiveDate")).Date > c.EffectiveDate Then c.EffectiveDate = CDate(r("EffectiveDate")).Date
        Next

        ' Movements created by accepted links are left out of the working copy, so the replay
        ' starts from the ledger as it stood before any earlier effect.
        Dim changedIds As New HashSet(Of Long)(c.AcceptedRows.Rows.Cast(Of DataRow)().Select(Function(r) L(r, "NativeMovementID")))
        c.Rows = c.OriginalRows.Clone()
        For Each r As DataRow In c.OriginalRows.Rows
            If Not changedIds.Contains(L(r, "IDNumber")) Then c.Rows.ImportRow(r)
        Next
        Dim qtyChanges As New List(Of EffectiveQuantityChange)()
        ' First throws if no non-waiting row of this document survives the filter. Rows at or
        ' before this index are never recomputed.
        Dim firstChanged = c.Rows.Rows.IndexOf(c.Rows.Rows.Cast(Of DataRow)().First(Function(r) L(r, "FatoraID") = invoice AndAlso L(r, "SheetID") = sheet AndAlso L(r, "HeaderDocumentWait") <> 1))
        Dim parentItems As New HashSet(Of Long)(changed.Select(Function(r) L(r, "ItemID")))
        For i = 0 To c.Rows.Rows.Count - 1
            Dim row = c.Rows.Rows(i), rowId = L(row, "IDNumber")
            If L(row, "FatoraID") = invoice AndAlso L(row, "SheetID") = sheet Then
                ' Example: a non-waiting row with KmiaShra 5 and KmiaPay 0 gives -5 when approved
                ' is false. The same row held as waiting and then approved gives +5.
                Dim original = N(row, "KmiaShra") - N(row, "KmiaPay"), oldEffect = If(L(row, "HeaderDocumentWait") = 1, 0D, original), target = If(approved, original, 0D)
                qtyChanges.Add(New EffectiveQuantityChange() With {.Row = row, .Difference = target - oldEffect}) : Continue For
            End If

            ' A production row whose item feeds a component row as EntajItemId adds that item to
            ' parentItems. Later rows of that item are then treated as affected too.
            If L(row, "FormType") = 14 AndAlso L(row, "IsEntajRow") = 1 AndAlso c.Rows.Rows.Cast(Of DataRow)().Any(Function(child) L(child, "FormType") <> 14 AndAlso L(child, "IsEntajRow") <> 1 AndAlso L(child, "EntajItemId") = L(row, "ItemID")) Then parentItems.Add(L(row, "ItemID"))
            ' Only rows after the document's first row, not already marked by __SilaEffective, and
            ' for an affected item are replayed.
            If i <= firstChanged OrElse Convert.ToBoolean(row("__SilaEffective")) OrElse Not parentItems.Contains(L(row, "ItemID")) Then Continue For
            If L(row, "QaidDon") <> 0 AndAlso CDate(row("DocumentDate")).Date > c.EffectiveDate Then c.EffectiveDate = CDate(row("DocumentDate")).Date
            If L(row, "FormType") = 7 OrElse L(row, "FormType") = 24 Then
                Try
                    ' Changes from other documents all count. Changes from this document count
                    ' only when their row comes before the count row by IDNumber.
                    Dim downstream = qtyChanges.Where(Function(change) L(change.Row, "FatoraID") <> invoice OrElse L(change.Row, "SheetID") <> sheet OrElse L(change.Row, "IDNumber") < rowId).ToList()
                    Dim physical As Decimal, loose As Decimal = 1D, book As Decimal, stockChanged As Decimal, anchor As String
                    If L(row, "JardCalcVersion") = 2 AndAlso L(row, "JardSourceLineID") = 0 Then
                        If row.IsNull("KmiaJard") Then Throw New InvalidOperationException("كمية العد الفردي غير محفوظة.")
                        ' A single count with no memo line keeps the counted quantity in KmiaJard.
                        ' Its book quantity is rebuilt by removing the row's own net movement, and
                        ' every collected downstream difference applies.
                        physical = N(row, "KmiaJard") : book = physical - (N(row, "KmiaShra") - N(row, "KmiaPay")) : stockChanged = downstream.Sum(Function(change) change.Difference) : anchor = "single:" & rowId.ToString(CultureInfo.InvariantCulture)
                    ElseIf L(row, "JardCalcVersion") = 3 AndAlso L(row, "JardSourceLineID") > 0 Then
                        ' A version 3 count must point to exactly one memo line. That line must be
                        ' live, counted and of the same version, and it must belong to the same
                        ' invoice, sheet and stock scope.
                        Dim beforeDate As Date, beforeId As Long, countRow = Query(con, tx, "SELECT j.*,m.FatoraID AS CountInvoice,m.SheetID AS CountSheet FROM dbo.TblItemJardMemoLine j WITH(HOLDLOCK) JOIN dbo.TblItemJardMemo m WITH(HOLDLOCK) ON m.JardSessionID=j.SessionID WHERE j.JardSessionLineID=@line", "@line", L(row, "JardSourceLineID"))
                        If countRow.Rows.Count <> 1 Then Throw New InvalidOperationException("مرجع العد المادي غير فريد.")
                        RequireCountBindingColumns(countRow, "Del", "JardDone", "CalcVersion")
                        Dim s As DataRow = countRow.Rows(0)
                        If L(s, "Del") = 1 OrElse L(s, "JardDone") <> 1 OrElse L(s, "CalcVersion") <> 3 Then Throw New InvalidOperationException("شاهد العد المادي غير مؤهل: محذوف أو غير مجرود أو إصداره غير مدعوم.")
                        For Each cr In {"PhysicalKmia", "UnitKmia", "BookKmia", "CountDate", "CountTime", "CountMovementID", "CountRevision"}
                            If s.IsNull(cr) Then Throw New InvalidOperationException("شاهد العد المادي غير مكتمل: " & cr)
                        Next
                        If L(s, "CountInvoice") <> L(row, "FatoraID") OrElse L(s, "CountSheet") <> L(row, "SheetID") OrElse Not SameReplayStockScope(s, row) OrElse L(s, "CountRevision") <= 0 OrElse L(s, "CountMovementID") < 0 Then Throw New InvalidOperationException("تغيرت هوية العد المادي أو مراجعته.")
                        physical = N(s, "PhysicalKmia") : loose = N(s, "UnitKmia") : book = N(s, "BookKmia") : beforeDate = CDate(s("CountDate")).Date : beforeId = L(s, "CountMovementID")
                        Dim time = CType(s("CountTime"), TimeSpan) : If time < TimeSpan.Zero OrElse time >= TimeSpan.FromDays(1) OrElse beforeDate > CDate(row("DocumentDate")).Date Then Throw New InvalidOperationException("توقيت العد المادي غير صالح.")
                        ' Only changes dated before the count date, or on that date with IDNumber
                        ' at or below CountMovementID, could have been in stock when the count was
                        ' taken.
                        stockChanged = downstream.Where(Function(change) DateAndTime.DateValue(change.Row("DocumentDate")) < beforeDate OrElse (DateAndTime.DateValue(change.Row("DocumentDate")) = beforeDate AndAlso L(change.Row, "IDNumber") <= beforeId)).Sum(Function(change) change.Difference)
                        ' The anchor records line, revision, date, time ticks and movement id, so
                        ' that later changes to the count evidence can be detected.
                        anchor = "memo:" & L(s, "JardSessionLineID").ToString(CultureInfo.InvariantCulture) & ":" & L(s, "CountRevision").ToString(CultureInfo.InvariantCulture) & ":" & beforeDate.ToString("yyyyMMdd", CultureInfo.InvariantCulture) & ":" & time.Ticks.ToString(CultureInfo.InvariantCulture) & ":" & beforeId.ToString(CultureInfo.InvariantCulture)
                        Dim saved = VelratoInventoryCountCalculator.Calculate(book, physical, loose, N(row, "ItemCost"))
                        ' The saved raw count must equal the calculator's base quantity for the
                        ' memo's book, physical and unit figures. This shows the memo still
                        ' produces this row.
                        If Not row.Table.Columns.Contains("JardRawCountKmia") OrElse row.IsNull("JardRawCountKmia") OrElse N(row, "JardRawCountKmia") <> saved.PhysicalBaseQuantity Then Throw New InvalidOperationException("العد الخام المحفوظ لا يطابق مصدره.")
                    Else
                        Throw New InvalidOperationException("لا يوجد شاهد عد مادي محفوظ مؤهل لهذا الجرد.")
                    End If
                    Dim saved2 = VelratoInventoryCountCalculator.Calculate(book, physical, loose, N(row, "ItemCost")), oldActual = N(row, "KmiaShra") - N(row, "KmiaPay")
                    ' The row's current net quantity must be the negated calculator difference
                    ' from the unchanged book. Otherwise the saved count and the movement no
                    ' longer agree.
                    If -saved2.DifferenceBaseQuantity <> oldActual Then Throw New InvalidOperationException("كمية حركة الجرد لا تطابق العد المادي المحفوظ.")
                    ' The count is recalculated against book plus stockChanged. For example, a
                    ' book of 10 with changes summing to -4 is recounted against 6, and the
                    ' physical quantity stays fixed.
                    Dim actual = -VelratoInventoryCountCalculator.Calculate(book + stockChanged, physical, loose, N(row, "ItemCost")).DifferenceBaseQuantity
                    c.CountQuantities(rowId) = actual : c.CountAnchors(rowId) = anchor
                    If CDate(row("DocumentDate")).Date > c.EffectiveDate Then c.EffectiveDate = CDate(row("DocumentDate")).Date
                    qtyChanges.Add(New EffectiveQuantityChange() With {.Row = row, .Difference = actual - oldActual})
                    ' The signed result is split back into the ledger columns. For example, -3
                    ' gives KmiaShra 0, KmiaPay 3 and Kmia 3.
                    row("KmiaShra") = If(actual > 0, actual, 0D) : row("KmiaPay") = If(actual < 0, -actual, 0D) : row("Kmia") = Math.Abs(actual)
                Catch ex As Exception
                    c.Issues.Add("تعذر تخطيط أثر الجرد " & rowId.ToString(CultureInfo.InvariantCulture) & ": " & ex.Message)
                End Try
            End If
        Next
        ' Runs after the loop so it sees every quantity change and every affected item gathered
        ' above.
        AssertSavedCountCoverage(con, tx, c, qtyChanges, parentItems)

        If Exists(con, tx, "TblFinancialStatementPeriod") Then
            For Each r As DataRow In Query(con, tx, "SELECT ToDate FROM dbo.TblFinancialStatementPeriod WITH(HOLDLOCK) WHERE Del=0 AND TarheelCompleted=1 AND ToDate>=@nominal", "@nominal", c.NominalDate).Rows
                If r.IsNull("ToDate") Then Throw New InvalidOperationException("نهاية الفترة المقفلة غير محفوظة.")
                ' The effect cannot fall inside a completed period. For example, a closed period
                ' ending on the 31st moves EffectiveDate to at least the 1st of the next month.
                Dim nextDay = CDate(r("ToDate")).Date.AddDays(1)
                If nextDay > c.EffectiveDate Then c.EffectiveDate = nextDay
            Next
        End If
        If Exists(con, tx, "TblProgSetting") Then
            ' Each non-null year start later than EffectiveDate replaces it, which keeps the
            ' effect inside the current year.
            For Each r As DataRow In Query(con, tx, "SELECT YearStartDate FROM dbo.TblProgSetting WITH(HOLDLOCK)").Rows
                If Not r.IsNull("YearStartDate") AndAlso CDate(r("YearStartDate")).Date > c.EffectiveDate Then c.EffectiveDate = CDate(r("YearStartDate")).Date
            Next
        End If
        Return c
    End Function

End Class
