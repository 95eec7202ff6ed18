' Re-approves an existing sales invoice in one SQL transaction: it checks the header and detail
' rows, rebuilds or removes the invoice's journal entry (qaid), syncs the waste records, and
' commits. Account and item balances are updated afterwards in separate steps, so a failure there
' is reported in status text and does not undo the approval. Other helpers here insert an invoice
' detail row, export the invoice to PDF, rebuild an approval draft, and recompute item and
' per-store balances from movements. VelratoInvoiceEntrySaveResult carries FatoraID, DocumentType,
' QaidID and the connection string captured at save time between these steps.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaInvoiceEntryService

    ''' <summary>
    ''' Returns a per-invoice result and does not rethrow errors raised inside its main Try; they
    ''' become ResultStatus "failed" with the exception message. Balance statuses are filled only
    ''' after the transaction commits.
    ''' </summary>
    Public Shared Function ReapproveExistingInvoiceFromTelegram(fatoraId As Integer, documentType As Integer, ByVal logContext As SilaAiLogContext) As VelratoInvoiceReapprovalLineResult
        ' The result starts as "failed", so each early return below needs to set only
        ' ErrorMessage.
        Dim lineResult As New VelratoInvoiceReapprovalLineResult With {
            .FatoraID = fatoraId,
            .DocumentType = documentType,
            .ResultStatus = "failed",
            .QaidStatus = "",
            .ItemStatus = ""
        }
        ' Non-positive ids are rejected before any connection is opened.
        If fatoraId <= 0 OrElse documentType <= 0 Then
            lineResult.ErrorMessage = "بيانات الفاتورة غير مكتملة."
            Return lineResult
        End If

        Dim connectionString = SilaSqlExecutor.GetConnectionString()
        If String.IsNullOrWhiteSpace(connectionString) Then
            lineResult.ErrorMessage = "تعذر قراءة اتصال قاعدة البيانات."
            Return lineResult
        End If

        ' The user id and timestamp are read once so the qaid number and the inserted rows share
        ' the same values.
        Dim userId = SafeCurrentUserId()
        SilaUserHistoryService.LogUserContextAppliedToSave("invoice_reapproval", userId, logContext)
        Dim nowValue = DateTime.Now
        Dim saveResult As VelratoInvoiceEntrySaveResult = Nothing

        Try
            Using con As New SqlConnection(connectionString)
                con.Open()
                Using tx = con.BeginTransaction()
                    Try
                        ' Only the id, sheet and number text are set, which is enough for
                        ' LoadApprovalContextForUpdate to find the header. The rest of the context
                        ' comes from that load.
                        Dim draft As New SilaInvoiceApprovalDraft With {
                            .FatoraID = fatoraId,
                            .SheetId = documentType,
                            .InvoiceNumberText = fatoraId.ToString(CultureInfo.InvariantCulture),
                            .CreatedAt = DateTime.Now
                        }
                        Dim context = LoadApprovalContextForUpdate(con, tx, draft)
                        If context Is Nothing Then
                            Throw New Exception("لم أجد الفاتورة أو أنها محذوفة.")
                        End If
                        ' Only MainFormType 1 is accepted here; each rejection throws, which rolls
                        ' back the transaction and reaches the outer Catch.
                        If context.MainFormType <> 1 Then
                            Throw New Exception("إعادة الاعتماد من هذا المسار مخصصة لفواتير المبيعات فقط.")
                        End If
                        If context.DocumentWait <> 0 Then
                            Throw New Exception("إعادة الاعتماد تعمل فقط على الفواتير المعتمدة غير المعلقة.")
                        End If

                        ' Counts visible detail rows that have a real item. An invoice whose rows
                        ' are all hidden or have ItemID 0 gives 0 and is rejected.
                        Dim detailCount = 0
                        Using cmd As New SqlCommand("SELECT COUNT(1)
FROM TblFatoraHaraka
WHERE FatoraID=@fatora_id
  AND DocumentType=@document_type
  AND ISNULL(HideRow, 0) = 0
  AND ISNULL(ItemID, 0) > 0", con, tx)
                            cmd.Parameters.Add(New SqlParameter("@fatora_id", SqlDbType.Int) With {.Value = context.FatoraID})
                            cmd.Parameters.Add(New SqlParameter("@document_type", SqlDbType.Int) With {.Value = context.SheetId})
                            detailCount = Convert.ToInt32(cmd.ExecuteScalar(), CultureInfo.InvariantCulture)
                        End Using
                        If detailCount <= 0 Then
                            Throw New Exception("لا يمكن إعادة اعتماد فاتورة مبيعات لا تحتوي أصنافاً.")
                        End If

                        ' The result takes its values from the loaded context rather than the
                        ' inputs, so it shows what was actually found in the database.
                        lineResult.FatoraID = context.FatoraID
                        lineResult.DocumentType = context.SheetId
                        lineResult.DocumentNo = context.DocumentNo
                        lineResult.SheetName = context.SheetName
                        lineResult.Net = context.Net
                        lineResult.OldQaidID = context.QaidID

                        ' CapturedPrintSource keeps the connection string so a later PDF export
                        ' can detect a company switch. QaidID starts at 0, and account balancing
                        ' after commit runs only if a qaid is rebuilt below.
                        saveResult = New VelratoInvoiceEntrySaveResult With {
                            .CapturedPrintSource = connectionString,
                            .FatoraID = context.FatoraID,
                            .DocumentType = context.SheetId,
                            .DocumentNo = context.DocumentNo,
                            .QaidID = 0
                        }
                        ' When a qaid is wanted, the old entry lines are deleted before the new
                        ' ones are inserted, so lines from the earlier approval are not left
                        ' beside the rebuilt ones. Otherwise the entry is removed and the header's
                        ' QaidID is reset to 0.
                        If ShouldCreateInvoiceQaid(context) Then
                            saveResult.QaidID = EnsureApprovalQaidNo(con, tx, context, userId, nowValue)
                            DeleteInvoiceQaidRows(con, tx, context.FatoraID, context.SheetId, saveResult.QaidID, False)
                            Dim lines = BuildApprovalQaidLines(context)
                            ' Validation runs before any insert, so an invalid line set throws and
                            ' leaves the deleted rows to be restored by the rollback.
                            ValidateQaidLines(lines)
                            For Each line In lines
                                InsertInvoiceQaidRow(con, tx, saveResult.QaidID, context.SheetId, context.FatoraID, line.TreeID, context.TreeCostID, line.Ma, line.Da, line.CurrMa, line.CurrDa, context.CurrID, context.CurrSarf, line.Note)
                            Next
                            lineResult.FinalQaidID = saveResult.QaidID
                            lineResult.QaidStatus = "تمت إعادة بناء القيد"
                        Else
                            DeleteInvoiceQaidRows(con, tx, context.FatoraID, context.SheetId, context.QaidID, True)
                            ExecuteNonQuery(con, tx, "UPDATE TblFatora SET QaidID=0 WHERE FatoraID=@fatora_id AND DocumentType=@document_type", New SqlParameter() {
                                New SqlParameter("@fatora_id", SqlDbType.Int) With {.Value = context.FatoraID},
                                New SqlParameter("@document_type", SqlDbType.Int) With {.Value = context.SheetId}
                            })
                            lineResult.FinalQaidID = 0
                            lineResult.QaidStatus = "تم حذف القيد حسب إعدادات الدفتر"
                        End If

                        ' Runs inside the same transaction, so the waste records commit or roll
                        ' back together with the qaid changes.
                        SilaMarbleWaste.SynchronizeWithin(con, tx, context.FatoraID, context.SheetId, userId)
                        tx.Commit()
                    Catch
                        Try
                            tx.Rollback()
                        Catch
                        End Try
                        Throw
                    End Try
                End Using
            End Using

            ' Account balancing runs only after commit and only when a qaid was rebuilt; its
            ' failure text goes to AccountBalanceStatus without changing the approval.
            If saveResult IsNot Nothing AndAlso saveResult.QaidID > 0 Then
                Dim accountFailure = ""
                If UpdateApprovalAccountBalancesAfterCommit(saveResult, logContext, accountFailure) Then
                    lineResult.AccountBalanceStatus = "تم ترصيد الحسابات"
                Else
                    ' If() turns a null failure message into an empty status.
                    lineResult.AccountBalanceStatus = If(accountFailure, "")
                End If
            End If

            ' Item balances are refreshed for every committed re-approval, whichever qaid branch
            ' ran.
            If saveResult IsNot Nothing Then
                Dim itemFailure = ""
                If UpdateItemBalancesAfterApproval(saveResult, logContext, itemFailure) Then
                    lineResult.ItemStatus = "تم ترصيد الأصناف"
                Else
                    lineResult.ItemStatus = If(itemFailure, "")
                End If
            End If

            ' Success is set even when a balance update failed; those failures show only in
            ' AccountBalanceStatus and ItemStatus.
            lineResult.Succeeded = True
            lineResult.ResultStatus = "success"
        Catch ex As Exception
            lineResult.Succeeded = False
            lineResult.ResultStatus = "failed"
            lineResult.ErrorMessage = ex.Message
        End Try

        Return lineResult
    End Function

    ''' <summary>
    ''' Writes one TblFatoraHaraka row and returns the value InsertRow gives for the IDNumber key
    ''' column. The quantity goes to KmiaPay for outgoing form types and to KmiaShra otherwise. For
    ''' example, an outgoing line with Kmia 5 stores KmiaPay 5 and KmiaShra 0, which
    ''' RecalculateItemBalance counts as -5.
    ''' </summary>
    Private Shared Function InsertInvoiceLine(con As SqlConnection, tx As SqlTransaction, draft As VelratoInvoiceEntryDraft, saveResult As VelratoInvoiceEntrySaveResult, line As VelratoInvoiceEntryLineDraft, nowValue As DateTime) As Long
        Dim kmiaShra As Decimal = 0
        Dim kmiaPay As Decimal = 0
        If IsOutgoingMainFormType(draft.MainFormType) Then
            kmiaPay = line.Kmia
        Else
            kmiaShra = line.Kmia
        End If

        ' Column keys are case-insensitive. Sar uses the stored local price if there is one, or
        ' else price times CurrSarf rounded to 3 places: price 2.5 at CurrSarf 3.75 gives 9.375.
        ' CurrSar keeps 6 places for exact prices and 3 otherwise. RecNote falls back to a
        ' 12-digit timestamp.
        Dim data As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"FatoraID", saveResult.FatoraID},
            {"DocumentType", saveResult.DocumentType},
            {"TreeCostID", draft.CostCenterId},
            {"GarmetraAmalID", 0},
            {"ItemID", line.ItemId},
            {"ItemName", CleanNote(line.ItemName)},
            {"UnitID", line.UnitID},
            {"UnitKmia", line.UnitKmia},
            {"FatoraKmia", line.FatoraKmia},
            {"MaxUnitKmia", line.Kmia},
            {"Kmia", line.Kmia},
            {"KmiaShra", kmiaShra},
            {"KmiaPay", kmiaPay},
            {"Sar", If(line.StoredLocalPrice.HasValue, line.StoredLocalPrice.Value, Decimal.Round(line.Price.GetValueOrDefault() * draft.CurrSarf, 3))},
            {"CurrSar", Decimal.Round(line.Price.GetValueOrDefault(), If(line.ExactPrice, 6, 3))},
            {"Sum", Decimal.Round(line.LineTotal, 3)},
            {"ItemAlKhasm", 0},
            {"CurrID", draft.CurrID},
            {"CurrSarf", draft.CurrSarf},
            {"ItemCost", line.ItemCost},
            {"StoreID", If(line.StoreId > 0, line.StoreId, draft.StoreId)},
            {"Note", CleanNote(line.Note)},
            {"RecNote", If(Not String.IsNullOrEmpty(line.LineNote), CleanNote(line.LineNote), nowValue.ToString("yyMMddHHmmss", CultureInfo.InvariantCulture))},
            {"IsEntajRow", 0},
            {"HideRow", If(line.HideRow.HasValue, line.HideRow.Value, 0)},
            {"Aladad", 0},
            {"Alertefa", 0},
            {"Alard", 0},
            {"Altol", 0}
        }

        ' Expiry date and extras are added only when present, so otherwise those columns are left
        ' out of the INSERT.
        If line.ExpiryDate.HasValue Then
            data("SlahiaDate") = line.ExpiryDate.Value.Date
        End If
        If Not String.IsNullOrEmpty(line.ExtrasText) Then
            data("ItemAledafat") = line.ExtrasText
        End If
        ' A barcode line overwrites the zero dimension columns and adds the barcode id and cleaned
        ' text.
        If line.BarcodeId <> 0 Then
            data("Altol") = line.DimLength
            data("Alard") = line.DimWidth
            data("Alertefa") = line.DimHeight
            data("Aladad") = line.DimCount
            data("CysarexBarcodeID") = line.BarcodeId
            data("CysarexBarcode") = CleanNote(line.BarcodeText)
        End If

        Return InsertRow(con, tx, "TblFatoraHaraka", data, "IDNumber")
    End Function

    ''' <summary>
    ''' Returns Nothing with failureMessage set on every failure path, including exceptions. It
    ''' returns the export result only when the PDF file exists on disk.
    ''' </summary>
    Private Shared Function GenerateInvoicePdfAfterSave(saveResult As VelratoInvoiceEntrySaveResult, ByVal logContext As SilaAiLogContext, ByRef failureMessage As String) As SilaPdfExportResult
        failureMessage = ""
        If saveResult Is Nothing OrElse saveResult.FatoraID <= 0 OrElse saveResult.DocumentType <= 0 Then
            Return Nothing
        End If

        ' The offer is registered before the export is attempted, whatever its outcome.
        SilaAgentCommitments.OfferDocumentPdf("invoice", saveResult.DocumentType, saveResult.FatoraID, "")

        Try
            Dim sourceConnectionString = saveResult.CapturedPrintSource
            If String.IsNullOrWhiteSpace(sourceConnectionString) Then sourceConnectionString = SilaSqlExecutor.GetConnectionString()
            ' Both strings are normalized through SqlConnectionStringBuilder before comparison. A
            ' mismatch means the active database changed since the save, and the thrown
            ' "ReportCompanyChanged" becomes the failure message.
            Dim sourceBuilder As New SqlConnectionStringBuilder(sourceConnectionString)
            Dim currentBuilder As New SqlConnectionStringBuilder(SilaSqlExecutor.GetConnectionString())
            If Not String.Equals(sourceBuilder.ConnectionString, currentBuilder.ConnectionString, StringComparison.Ordinal) Then
                Throw New InvalidOperationException("ReportCompanyChanged")
            End If
            ' The detail query and the export run inside the captured-source scope, which ends
            ' when the Using block exits.
            Using SilaSqlExecutor.BeginCapturedReportRead(sourceConnectionString)
                ' The plan only labels the export as a single-invoice print lookup and is passed
                ' straight to the exporter.
                Dim plan As New SilaQueryPlan() With {
                    .Domain = "invoices",
                    .Measure = "invoice_detail",
                    .QueryShape = "single_lookup",
                    .Action = "print"
                }
                Dim table = SilaSqlExecutor.Execute(SilaSqlSelectBuilder.BuildInvoiceDetailForHeader(saveResult.FatoraID, saveResult.DocumentType, logContext), logContext)
                If table Is Nothing OrElse table.Rows.Count = 0 Then
                    failureMessage = "لم أجد بيانات الفاتورة بعد الحفظ لتوليد PDF."
                    Return Nothing
                End If
                Dim exportResult = SilaInvoiceDetailPdfExporter.Export(table, plan, logContext)
                If exportResult IsNot Nothing AndAlso IO.File.Exists(exportResult.DocumentPath) Then
                    SilaAgentCommitments.RecordLegacyDocumentPdf(exportResult.DocumentPath, "invoice", saveResult.DocumentType, saveResult.FatoraID)
                    Return exportResult
                End If
                failureMessage = "تعذر توليد ملف PDF للفاتورة."
                Return Nothing
            End Using
        Catch ex As Exception
            failureMessage = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing for an invalid save result or when LoadApprovalInvoiceDetails fails; that
    ''' failure text is discarded.
    ''' </summary>
    Private Shared Function BuildApprovalDraftFromSaveResult(chatId As Long, saveResult As VelratoInvoiceEntrySaveResult, ByVal logContext As SilaAiLogContext) As SilaInvoiceApprovalDraft
        If saveResult Is Nothing OrElse saveResult.FatoraID <= 0 OrElse saveResult.DocumentType <= 0 Then Return Nothing
        Dim draft As New SilaInvoiceApprovalDraft With {
            .ChatId = chatId,
            .OriginalText = "post-save invoice approval",
            .InvoiceNumberText = saveResult.FatoraID.ToString(CultureInfo.InvariantCulture),
            .SheetId = saveResult.DocumentType,
            .FatoraID = saveResult.FatoraID,
            .DocumentNo = If(saveResult.DocumentNo, ""),
            .CreatedAt = DateTime.Now
        }
        Dim failure = ""
        If Not LoadApprovalInvoiceDetails(draft, failure, logContext) Then Return Nothing
        Return draft
    End Function

    ''' <summary>
    ''' Returns False without any work when no qaid exists. Any exception is replaced by fixed text
    ''' saying the invoice and entry were approved but account balances were not updated.
    ''' </summary>
    Private Shared Function UpdateApprovalAccountBalancesAfterCommit(saveResult As VelratoInvoiceEntrySaveResult, ByVal logContext As SilaAiLogContext, ByRef failureMessage As String) As Boolean
        failureMessage = ""
        If saveResult Is Nothing OrElse saveResult.QaidID <= 0 Then Return False
        Try
            TelvaBexModule.SetTreeMelsavelByQaidSync(saveResult.QaidID)
            Return True
        Catch ex As Exception
            failureMessage = "تم اعتماد الفاتورة والقيد، لكن تعذر تحديث أرصدة الحسابات."
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Document types for which ShouldSkipItemBalanceUpdate returns true report success without
    ''' touching balances.
    ''' </summary>
    Private Shared Function UpdateItemBalancesAfterApproval(saveResult As VelratoInvoiceEntrySaveResult, ByVal logContext As SilaAiLogContext, ByRef failureMessage As String) As Boolean
        failureMessage = ""
        If saveResult Is Nothing OrElse saveResult.FatoraID <= 0 OrElse saveResult.DocumentType <= 0 Then Return False
        If ShouldSkipItemBalanceUpdate(saveResult.DocumentType) Then Return True
        Try
            Dim connectionString = SilaSqlExecutor.GetConnectionString()
            Using con As New SqlConnection(connectionString)
                con.Open()
                Using tx = con.BeginTransaction()
                    ' Unlike the count in ReapproveExistingInvoiceFromTelegram, this query does
                    ' not filter HideRow, so hidden rows' item/store pairs are recalculated too.
                    ' An item stocked from two stores gives two pairs, and its overall total is
                    ' recomputed once for each.
                    Dim items = ExecuteDataTable(con, tx, "SELECT DISTINCT ISNULL(ItemID, 0) AS ItemID, ISNULL(StoreID, 0) AS StoreID
FROM TblFatoraHaraka
WHERE FatoraID=@fatora_id
  AND DocumentType=@document_type
  AND ISNULL(ItemID, 0) > 0", New SqlParameter() {
    New SqlParameter("@fatora_id", SqlDbType.Int) With {.Value = saveResult.FatoraID},
    New SqlParameter("@document_type", SqlDbType.Int) With {.Value = saveResult.DocumentType}
})
                    ' All pairs share one transaction; an exception skips Commit, and disposing
                    ' the uncommitted transaction rolls back every recalculation.
                    For Each row As DataRow In items.Rows
                        RecalculateItemBalance(con, tx, ReadInt(row, "ItemID"), ReadInt(row, "StoreID"))
                    Next
                    tx.Commit()
                End Using
            End Using
            Return True
        Catch ex As Exception
            failureMessage = "تم اعتماد الفاتورة، لكن تعذر تحديث أرصدة الأصناف."
            Return False
        End Try
    End Function

    ''' <summary>
    ''' ItemMelsavel is rebuilt from the item's movements across every store. It excludes waiting or
    ''' deleted invoices, sheets with StopFatoraHaraka, and the listed sheet types. An item whose
    ''' ItemType is '1' matches no rows and gets 0.
    ''' </summary>
    Private Shared Sub RecalculateItemBalance(con As SqlConnection, tx As SqlTransaction, itemId As Integer, storeId As Integer)
        ' A SUM over no matching rows is NULL, which ISNULL turns into 0, so an item with no
        ' qualifying movements gets 0 rather than NULL.
        ExecuteNonQuery(con, tx, "UPDATE TblItem
SET ItemMelsavel = ISNULL((
    SELECT SUM(h.KmiaShra - h.KmiaPay)
    FROM TblFatoraHaraka h
    JOIN TblFatora f ON h.FatoraID = f.FatoraID AND h.DocumentType = f.DocumentType
    JOIN TblSheet s ON h.DocumentType = s.SheetID
    WHERE h.ItemID = @item_id
      AND ISNULL((SELECT TOP 1 ItemType FROM TblItem WHERE ItemID = @item_id), N'') <> N'1'
      AND s.DocumentType NOT IN (5, 17, 13, 18)
      AND ISNULL(s.StopFatoraHaraka, 0) <> 1
      AND ISNULL(f.DocumentWait, 0) <> 1
      AND ISNULL(f.Del, 0) <> 1
), 0)
WHERE ItemID = @item_id", New SqlParameter() {
            New SqlParameter("@item_id", SqlDbType.Int) With {.Value = itemId}
        })

        ' The store row is deleted and re-inserted rather than updated, so one row is written even
        ' if none existed. The store total does not check ItemType, unlike the item total above.
        ' For example, a receipt of 10 and a sale of 3 in that store give StoreMelsavel 7.
        ExecuteNonQuery(con, tx, "DELETE FROM TblStoreItem WHERE ItemID=@item_id AND StoreID=@store_id", New SqlParameter() {
            New SqlParameter("@item_id", SqlDbType.Int) With {.Value = itemId},
            New SqlParameter("@store_id", SqlDbType.Int) With {.Value = storeId}
        })
        ExecuteNonQuery(con, tx, "INSERT INTO TblStoreItem (StoreID, ItemID, StoreMelsavel)
VALUES (@store_id, @item_id, ISNULL((
    SELECT SUM(h.KmiaShra - h.KmiaPay)
    FROM TblFatoraHaraka h
    JOIN TblFatora f ON h.FatoraID = f.FatoraID AND h.DocumentType = f.DocumentType
    JOIN TblSheet s ON h.DocumentType = s.SheetID
    WHERE h.ItemID = @item_id
      AND h.StoreID = @store_id
      AND s.DocumentType NOT IN (5, 17, 13, 18)
      AND ISNULL(s.StopFatoraHaraka, 0) <> 1
      AND ISNULL(f.DocumentWait, 0) <> 1
      AND ISNULL(f.Del, 0) <> 1
), 0))", New SqlParameter() {
            New SqlParameter("@store_id", SqlDbType.Int) With {.Value = storeId},
            New SqlParameter("@item_id", SqlDbType.Int) With {.Value = itemId}
        })
    End Sub

End Class
