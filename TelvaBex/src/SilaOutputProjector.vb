' Turns an executed query's DataTable and its plan into the final process result: a short text
' answer, one PDF document, a batch of PDF attachments, or a failure carrying a reason code.
' BuildResult first picks an output mode through ResolveOutputMode. Scalar and short single-row
' results are returned as text, and everything else goes to BuildPdfProjection, which dispatches
' on the plan's trimmed, lowercased Measure to a specialised report builder and exporter. The
' batch builders run a fresh detail query for each header row and export one PDF per document. The
' stages are marked on the shared log context in the order classification, projection, render.
Imports System.Globalization
Imports System.Text

Public NotInheritable Class SilaOutputProjector
    ''' <summary>
    ''' The private constructor keeps the class from being instantiated, so every member is reached
    ''' through the type name.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Entry point. The branch order decides the result shape: text modes first, then the
    ''' agent-data short cut, then batch PDFs, then a single PDF. The row count reported in each
    ''' success is 0 when dt is Nothing.
    ''' </summary>
    Public Shared Function BuildResult(plan As SilaQueryPlan, safeSql As String, dt As DataTable, Optional logContext As SilaAiLogContext = Nothing) As SilaProcessResult
        Dim outputMode = ResolveOutputMode(plan, dt)
        SilaAiRuntimeLogger.MarkStage(logContext, "result_classification")

        ' Text modes never build a document. The formatter produces the whole payload, and the
        ' path, caption and file name arguments stay empty.
        If outputMode = "scalar_text" OrElse outputMode = "single_row_text" Then
            SilaAiRuntimeLogger.MarkStage(logContext, "result_projection")
            Dim payloadText = SilaResultFormatter.Format(plan, dt, logContext)
            If outputMode <> "scalar_text" Then
            End If
            SilaAiRuntimeLogger.MarkStage(logContext, "output_render")
            Return SilaProcessResult.CreateSuccess(payloadText, safeSql, If(dt Is Nothing, 0, dt.Rows.Count), outputMode, "", "", "", "application/pdf")
        End If

        SilaAiRuntimeLogger.MarkStage(logContext, "result_projection")
        ' When agent data capture is on and rows exist, the result carries only the SQL and row
        ' count under the "agent_data" mode, and no PDF is built or exported.
        If SilaAgentDataCapture.SkipDocuments AndAlso dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            Return SilaProcessResult.CreateSuccess("", safeSql, dt.Rows.Count, "agent_data", "", "", "", "application/pdf")
        End If

        ' Reached for "tabular_pdf" mode, including the case where dt has no rows;
        ' BuildPdfProjection then reports the empty table as a failure.
        Dim projection = BuildPdfProjection(plan, dt, logContext)
        If projection Is Nothing Then
            Return BuildProjectionFailure(U(""), "projection_result_missing", safeSql, dt, logContext)
        End If

        ' A non-empty PdfResults list takes priority over PdfResult, so batch builders answer
        ' through this branch even if a single result were also set.
        If projection.PdfResults IsNot Nothing AndAlso projection.PdfResults.Count > 0 Then
            Dim telegramDocuments As New List(Of SilaTelegramDocumentAttachment)()
            For Each item In projection.PdfResults
                ' Entries without a path are dropped. The caption falls back to the projection's
                ' TextPayload and the file name falls back to the file-name part of the path.
                If item Is Nothing OrElse String.IsNullOrWhiteSpace(item.DocumentPath) Then Continue For
                telegramDocuments.Add(New SilaTelegramDocumentAttachment() With {
                    .DocumentPath = item.DocumentPath,
                    .DocumentCaption = SilaResultFormatter.CleanTelegramReportCaption(If(item.DocumentCaption, projection.TextPayload)),
                    .DocumentFileName = If(item.DocumentFileName, System.IO.Path.GetFileName(item.DocumentPath)),
                    .DocumentMimeType = "application/pdf"
                })
            Next

            ' The batch kind label only switches to receipts when the plan's Measure equals
            ' "receipt_detail_batch" ignoring case; any other measure, or a missing plan, is
            ' labelled as an invoice batch.
            Dim batchPayloadKind = "invoice_detail_batch"
            If plan IsNot Nothing AndAlso String.Equals(If(plan.Measure, ""), "receipt_detail_batch", StringComparison.OrdinalIgnoreCase) Then
                batchPayloadKind = "receipt_detail_batch"
            End If

            ' The batch caption comes from TextPayload, which the batch builders set to a text
            ' that includes the header row count.
            Dim telegramBatchCaption = SilaResultFormatter.CleanTelegramReportCaption(projection.TextPayload)
            Return SilaProcessResult.CreateDocumentBatch(telegramBatchCaption, telegramDocuments, safeSql, If(dt Is Nothing, 0, dt.Rows.Count), batchPayloadKind)
        End If

        ' No batch and no single document means the projection failed. Its own message and reason
        ' are used when present, and "projection_failed" is the default reason.
        If projection.PdfResult Is Nothing Then
            Return BuildProjectionFailure(If(projection.FailureMessage, U("")), If(projection.FailureReason, "projection_failed"), safeSql, dt, logContext)
        End If

        SilaAiRuntimeLogger.MarkStage(logContext, "output_render")
        ' The document's own caption wins over TextPayload. The same cleaned string is used both
        ' as the message text and as the document caption.
        Dim telegramCaptionBeforeSend = SilaResultFormatter.CleanTelegramReportCaption(If(projection.PdfResult.DocumentCaption, projection.TextPayload))
        Return SilaProcessResult.CreateSuccess(telegramCaptionBeforeSend, safeSql, If(dt Is Nothing, 0, dt.Rows.Count), "tabular_pdf", projection.PdfResult.DocumentPath, telegramCaptionBeforeSend, projection.PdfResult.DocumentFileName, "application/pdf")
    End Function

    ''' <summary>
    ''' A "pdf" decision from the output policy forces "tabular_pdf" only when the table has at
    ''' least one row and one column. For example, a pdf decision over a table with zero rows falls
    ''' through to the classifier.
    ''' </summary>
    Public Shared Function ResolveOutputMode(plan As SilaQueryPlan, dt As DataTable) As String
        Dim outputDecision = SilaReportOutputPolicy.ResolveOutputModeDecision(plan, Nothing)
        If outputDecision IsNot Nothing AndAlso String.Equals(outputDecision.EffectiveOutputMode, "pdf", StringComparison.OrdinalIgnoreCase) AndAlso dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso dt.Columns.Count > 0 Then
            Return "tabular_pdf"
        End If
        ' Any classification other than "scalar" or "single_row_short" maps to "tabular_pdf", so
        ' unknown or empty classifications still take the PDF path.
        Select Case SilaResultFormatter.Classify(dt)
            Case "scalar"
                Return "scalar_text"
            Case "single_row_short"
                Return "single_row_text"
            Case Else
                Return "tabular_pdf"
        End Select
    End Function

    ''' <summary>
    ''' Builds the PDF side of a result. Every return carries either a PdfResult or PdfResults, or a
    ''' FailureReason. Checks are ordered: the empty table first, then the detail measures, then the
    ''' named reports, and finally the generic table report for any other measure.
    ''' </summary>
    Private Shared Function BuildPdfProjection(plan As SilaQueryPlan, dt As DataTable, logContext As SilaAiLogContext) As SilaOutputProjectionResult
        Dim result As New SilaOutputProjectionResult() With {
            .OutputMode = "tabular_pdf"
        }

        ' A missing plan or a Nothing Measure both become an empty measure, which matches no named
        ' branch and so ends in the generic table report.
        Dim measure = If(plan Is Nothing, "", plan.Measure)
        If measure Is Nothing Then measure = ""
        Dim normalizedMeasure = measure.Trim().ToLowerInvariant()
        ' This empty-table check runs before dispatch, so the detail and batch builders' own empty
        ' checks are never reached from here. Only "invoice_movement_report" gets formatter text
        ' as its message, and every empty case shares the reason "no_rows".
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            If String.Equals(normalizedMeasure, "invoice_movement_report", StringComparison.OrdinalIgnoreCase) Then
                result.FailureMessage = SilaResultFormatter.Format(plan, dt, logContext)
            Else
                Dim noRowsText = "0644 0627 0020 062A 0648 062C 062F 0020 0646 062A 0627 0626 062C 0020 0644 062A 0635 062F 064A 0631 0647 0627 0020 0625 0644 0649 0020 0050 0044 0046 002E"
                result.FailureMessage = U(noRowsText)
            End If
            result.FailureReason = "no_rows"
            Return result
        End If

        ' The four detail measures hand the whole projection to their own builders, which set
        ' their own ProjectionModel and failure reasons.
        If normalizedMeasure = "invoice_detail" Then
            Return BuildInvoiceDetailProjection(plan, dt, logContext)
        End If
        If normalizedMeasure = "invoice_detail_batch" Then
            Return BuildInvoiceDetailBatchProjection(plan, dt, logContext)
        End If
        If normalizedMeasure = "receipt_detail" Then
            Return BuildReceiptDetailProjection(plan, dt, logContext)
        End If
        If normalizedMeasure = "receipt_detail_batch" Then
            Return BuildReceiptDetailBatchProjection(plan, dt, logContext)
        End If

        ' The grouped item-movement check must come before the plain "item_movement" branch below,
        ' which would otherwise catch every item_movement request.
        If normalizedMeasure = "item_movement" AndAlso
           String.Equals(SilaSqlFilterBuilder.GetFilterValue(plan, "inventory_movement_mode"), "grouped", StringComparison.OrdinalIgnoreCase) Then
            result.ProjectionModel = "GenericTableReport"
            Dim groupedReport = SilaGenericTableReportBuilder.Build(plan, dt, logContext)
            If groupedReport Is Nothing OrElse groupedReport.Rows Is Nothing OrElse groupedReport.Rows.Count = 0 Then
                result.FailureMessage = U("")
                result.FailureReason = "inventory_movement_group_projection_empty"
                Return result
            End If

            result.TextPayload = groupedReport.Caption
            result.PdfResult = SilaPdfResultExporter.Export(groupedReport, logContext)
            ' Success needs both a result from the exporter and a file that actually exists at
            ' DocumentPath. The same test is used for every exporter in this class.
            If result.PdfResult Is Nothing OrElse Not System.IO.File.Exists(result.PdfResult.DocumentPath) Then
                result.FailureMessage = U("")
                result.FailureReason = "inventory_movement_group_pdf_failed"
            End If
            Return result
        End If

        If normalizedMeasure = "item_movement" Then
            result.ProjectionModel = "InventoryMovementReport"
            Dim report = SilaInventoryMovementReportBuilder.Build(plan, dt, logContext)
            If report Is Nothing OrElse report.Lines Is Nothing OrElse report.Lines.Count = 0 Then
                result.FailureMessage = U("")
                result.FailureReason = "inventory_movement_projection_empty"
                Return result
            End If

            result.TextPayload = report.Title
            result.PdfResult = SilaInventoryMovementPdfExporter.Export(report, plan, logContext)
            If result.PdfResult Is Nothing OrElse Not System.IO.File.Exists(result.PdfResult.DocumentPath) Then
                result.FailureMessage = U("")
                result.FailureReason = "inventory_movement_pdf_failed"
            End If
            Return result
        End If

        ' The account statement with items exports straight from the raw table, with no
        ' intermediate report model, and the caption comes from the plan alone.
        If normalizedMeasure = "account_statement_with_items" Then
            result.ProjectionModel = "AccountStatementWithItems"
            result.TextPayload = SilaResultFormatter.BuildTelegramReportCaption(plan, "")
            result.PdfResult = VelratoAccountStatementWithItemsPdfExporter.Export(dt, plan, logContext)
            If result.PdfResult IsNot Nothing AndAlso System.IO.File.Exists(result.PdfResult.DocumentPath) Then
                Return result
            End If
            result.FailureMessage = U("")
            result.FailureReason = "account_statement_with_items_pdf_failed"
            Return result
        End If

        ' If this exporter yields no existing file, no failure is set and control falls through.
        ' The measure does not match item_balance, so the generic table report is tried next, and
        ' it overwrites ProjectionModel and TextPayload.
        If normalizedMeasure = "account_statement" Then
            result.ProjectionModel = "RptTreeHaraka"
            result.TextPayload = SilaResultFormatter.BuildTelegramReportCaption(plan, "")
            result.PdfResult = SilaAccountStatementPdfExporter.Export(dt, plan, logContext)
            If result.PdfResult IsNot Nothing AndAlso System.IO.File.Exists(result.PdfResult.DocumentPath) Then
                Return result
            End If
        End If

        ' Item balance rows are first shaped into their own report and then converted to a generic
        ' table model, so the generic PDF exporter renders them.
        If normalizedMeasure = "item_balance" Then
            result.ProjectionModel = "ItemBalanceReport"
            Dim itemBalanceReport = SilaItemBalanceReportBuilder.Build(plan, dt, logContext)
            If itemBalanceReport Is Nothing OrElse itemBalanceReport.Rows Is Nothing OrElse itemBalanceReport.Rows.Count = 0 Then
                result.FailureMessage = U("")
                result.FailureReason = "item_balance_projection_empty"
                Return result
            End If

            ' The raw source row count is passed alongside the built report, which may hold a
            ' different number of rows than dt.
            Dim reportModel = SilaItemBalanceReportBuilder.ToGenericTableReport(plan, itemBalanceReport, dt.Rows.Count, logContext)
            result.TextPayload = reportModel.Caption
            result.PdfResult = SilaPdfResultExporter.Export(reportModel, logContext)
            If result.PdfResult Is Nothing OrElse Not System.IO.File.Exists(result.PdfResult.DocumentPath) Then
                result.FailureMessage = U("")
                result.FailureReason = "item_balance_pdf_failed"
            End If
            Return result
        End If

        ' Fallback for every measure not returned above, including account_statement when its
        ' dedicated export failed.
        result.ProjectionModel = "GenericTableReport"
        Dim tableReport = SilaGenericTableReportBuilder.Build(plan, dt, logContext)
        If tableReport Is Nothing OrElse tableReport.Rows Is Nothing OrElse tableReport.Rows.Count = 0 Then
            ' An empty generic report gets a message and reason chosen by measure family: journal
            ' movement, receipt movement, or generic.
            If IsJournalMovementReportMeasure(normalizedMeasure) Then
                result.FailureMessage = U("")
                result.FailureReason = "journal_movement_projection_empty"
            ElseIf String.Equals(normalizedMeasure, "receipt_movement_report", StringComparison.OrdinalIgnoreCase) Then
                result.FailureMessage = "لم أجد إيصالات مطابقة للطلب."
                result.FailureReason = "receipt_movement_projection_empty"
            Else
                result.FailureMessage = U("")
                result.FailureReason = "generic_projection_empty"
            End If
            Return result
        End If

        result.TextPayload = tableReport.Caption
        ' The export failure reasons follow the same three measure families as the empty-report
        ' reasons above.
        result.PdfResult = SilaPdfResultExporter.Export(tableReport, logContext)
        If result.PdfResult Is Nothing OrElse Not System.IO.File.Exists(result.PdfResult.DocumentPath) Then
            If IsJournalMovementReportMeasure(normalizedMeasure) Then
                result.FailureMessage = U("")
                result.FailureReason = "journal_movement_pdf_failed"
            ElseIf String.Equals(normalizedMeasure, "receipt_movement_report", StringComparison.OrdinalIgnoreCase) Then
                result.FailureMessage = "تعذر توليد ملف PDF لتقرير حركة الإيصالات."
                result.FailureReason = "receipt_movement_pdf_failed"
            Else
                result.FailureMessage = U("")
                result.FailureReason = "generic_pdf_failed"
            End If
            Return result
        End If
        If Not String.Equals(normalizedMeasure, "account_statement", StringComparison.OrdinalIgnoreCase) AndAlso
           Not String.Equals(normalizedMeasure, "receipt_movement_report", StringComparison.OrdinalIgnoreCase) AndAlso
           Not IsJournalMovementReportMeasure(normalizedMeasure) AndAlso
           Not String.Equals(normalizedMeasure, "invoice_movement_report", StringComparison.OrdinalIgnoreCase) AndAlso
           Not String.Equals(normalizedMeasure, "sales_invoice_profit_report", StringComparison.OrdinalIgnoreCase) Then
        End If

        ' Success here has TextPayload set to the table caption and PdfResult pointing to an
        ' existing file.
        Return result
    End Function

    ''' <summary>
    ''' A single-invoice print. Rows are the lines of one invoice, and the header check guards
    ''' against an invoice number that exists under several document types.
    ''' </summary>
    Private Shared Function BuildInvoiceDetailProjection(plan As SilaQueryPlan, dt As DataTable, logContext As SilaAiLogContext) As SilaOutputProjectionResult
        Dim result As New SilaOutputProjectionResult() With {
            .OutputMode = "tabular_pdf",
            .ProjectionModel = "InvoiceDetail"
        }

        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            result.FailureMessage = U("")
            result.FailureReason = "invoice_detail_not_found"
            Return result
        End If

        Dim invoiceHeaders = GetInvoiceHeaderKeys(dt)
        ' For example, rows keyed "15|2" and "15|3" give two distinct keys, so the request is
        ' refused as ambiguous instead of printing both documents' lines together.
        If invoiceHeaders.Count > 1 Then
            result.FailureMessage = "وجدت أكثر من فاتورة بنفس الرقم. يرجى تحديد نوع الدفتر."
            result.FailureReason = "invoice_detail_ambiguous_document_type"
            Return result
        End If

        ' The caption is taken from the first row, which is valid because the check above leaves
        ' at most one distinct header key.
        result.TextPayload = BuildInvoiceDetailCaption(dt.Rows(0))
        result.PdfResult = SilaInvoiceDetailPdfExporter.Export(dt, plan, logContext)
        If result.PdfResult Is Nothing OrElse Not System.IO.File.Exists(result.PdfResult.DocumentPath) Then
            result.FailureMessage = U("")
            result.FailureReason = "invoice_detail_pdf_failed"
        End If
        Return result
    End Function

    ''' <summary>
    ''' One row per matching invoice header. Each header is re-queried for its lines and exported as
    ''' its own PDF into PdfResults.
    ''' </summary>
    Private Shared Function BuildInvoiceDetailBatchProjection(plan As SilaQueryPlan, dt As DataTable, logContext As SilaAiLogContext) As SilaOutputProjectionResult
        Dim result As New SilaOutputProjectionResult() With {
            .OutputMode = "tabular_pdf",
            .ProjectionModel = "InvoiceDetailBatch"
        }

        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            result.FailureMessage = "لم أجد فواتير مطابقة للطلب."
            result.FailureMessage = U("")
            result.FailureReason = "invoice_detail_batch_not_found"
            Return result
        End If

        ' The limit comes from the policy's InvoiceDetailBatchLimit, and the receipt batch uses
        ' the same setting.
        Dim configuredLimit = SilaReportOutputPolicy.InvoiceDetailBatchLimit
        Dim matchedCount = ResolveInvoiceBatchMatchedCount(dt)
        Dim sendAllConfirmed = IsInvoiceBatchSendAllConfirmed(plan)
        ' For example, with a limit of 20 and a MatchedCount of 35, the request is refused with
        ' "invoice_detail_batch_limit" unless the plan carries the "_invoice_batch_send_all" flag
        ' set to "true".
        If Not sendAllConfirmed AndAlso matchedCount > configuredLimit Then
            result.FailureMessage = "عدد الفواتير أكبر من الحد الآمن للطباعة دفعة واحدة. يرجى تضييق الفترة أو تحديد الدفتر أكثر."
            result.FailureMessage = U("") & matchedCount.ToString(CultureInfo.InvariantCulture) & U("") & configuredLimit.ToString(CultureInfo.InvariantCulture) & U("")
            result.FailureReason = "invoice_detail_batch_limit"
            Return result
        End If

        result.TextPayload = "تم تجهيز " & dt.Rows.Count.ToString(CultureInfo.InvariantCulture) & " فاتورة."
        result.TextPayload = U("") & dt.Rows.Count.ToString(CultureInfo.InvariantCulture) & U("")
        For Each row As DataRow In dt.Rows
            Dim invoiceId = ReadInteger(row, "InvoiceId")
            Dim documentTypeId = ReadInteger(row, "DocumentTypeId")
            ' A header whose ids are missing, unparsable or not positive reads as 0 and is skipped
            ' without affecting the other rows.
            If invoiceId <= 0 OrElse documentTypeId <= 0 Then Continue For

            ' Each header gets its own plan, from ClonePlan or a new plan when none was given. It
            ' is reset to a single-lookup invoice_detail print with no limit before the detail SQL
            ' is validated against it.
            Dim detailPlan = If(plan Is Nothing, New SilaQueryPlan(), plan.ClonePlan())
            detailPlan.Measure = "invoice_detail"
            detailPlan.QueryShape = "single_lookup"
            detailPlan.Action = "print"
            detailPlan.Limit = Nothing

            ' The detail SQL is built from the header ids and passes the validator before it is
            ' executed, so there is one query round trip per header row.
            Dim detailSql = SilaSqlValidator.PrepareAndValidate(SilaSqlSelectBuilder.BuildInvoiceDetailForHeader(invoiceId, documentTypeId, logContext), detailPlan, logContext)
            Dim detailTable = SilaSqlExecutor.Execute(detailSql, logContext)
            ' Headers whose detail query returns no rows are skipped silently, so the batch can
            ' contain fewer documents than dt has rows.
            If detailTable Is Nothing OrElse detailTable.Rows.Count = 0 Then Continue For

            Dim detailPdf = SilaInvoiceDetailPdfExporter.Export(detailTable, detailPlan, logContext)
            If detailPdf IsNot Nothing AndAlso System.IO.File.Exists(detailPdf.DocumentPath) Then
                result.PdfResults.Add(detailPdf)
            End If
        Next

        ' The batch fails only when no document was produced at all. A partial batch is still
        ' returned, and its TextPayload counts dt rows, not PDFs.
        If result.PdfResults.Count = 0 Then
            result.FailureMessage = "تعذر توليد ملف PDF للفواتير المطابقة."
            result.FailureMessage = U("")
            result.FailureReason = "invoice_detail_batch_pdf_failed"
        End If
        Return result
    End Function

    ''' <summary>
    ''' Receipt version of the single-document print, with the same ambiguity check on the ReceiptId
    ''' and DocumentTypeId pair and the same first-row caption.
    ''' </summary>
    Private Shared Function BuildReceiptDetailProjection(plan As SilaQueryPlan, dt As DataTable, logContext As SilaAiLogContext) As SilaOutputProjectionResult
        Dim result As New SilaOutputProjectionResult() With {
            .OutputMode = "tabular_pdf",
            .ProjectionModel = "ReceiptDetail"
        }

        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            result.FailureMessage = U("")
            result.FailureReason = "receipt_detail_not_found"
            Return result
        End If

        Dim receiptHeaders = GetReceiptHeaderKeys(dt)
        If receiptHeaders.Count > 1 Then
            result.FailureMessage = "وجدت أكثر من إيصال بنفس الرقم. يرجى تحديد نوع الدفتر."
            result.FailureReason = "receipt_detail_ambiguous_document_type"
            Return result
        End If

        result.TextPayload = BuildReceiptDetailCaption(dt.Rows(0))
        result.PdfResult = SilaReceiptDetailPdfExporter.Export(dt, plan, logContext)
        If result.PdfResult Is Nothing OrElse Not System.IO.File.Exists(result.PdfResult.DocumentPath) Then
            result.FailureMessage = U("")
            result.FailureReason = "receipt_detail_pdf_failed"
        End If
        Return result
    End Function

    ''' <summary>
    ''' Receipt version of the batch print. Besides the send-all flag, a separate send-limit flag
    ''' also lifts the limit check.
    ''' </summary>
    Private Shared Function BuildReceiptDetailBatchProjection(plan As SilaQueryPlan, dt As DataTable, logContext As SilaAiLogContext) As SilaOutputProjectionResult
        Dim result As New SilaOutputProjectionResult() With {
            .OutputMode = "tabular_pdf",
            .ProjectionModel = "ReceiptDetailBatch"
        }

        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            result.FailureMessage = U("")
            result.FailureReason = "receipt_detail_batch_not_found"
            Return result
        End If

        Dim configuredLimit = SilaReportOutputPolicy.InvoiceDetailBatchLimit
        Dim matchedCount = ResolveBatchMatchedCount(dt)
        Dim sendAllConfirmed = IsReceiptBatchSendAllConfirmed(plan)
        Dim sendLimitConfirmed = IsReceiptBatchSendLimitConfirmed(plan)
        ' Either flag set to "true" skips the refusal, and every header row is then processed
        ' regardless of MatchedCount.
        If Not sendAllConfirmed AndAlso Not sendLimitConfirmed AndAlso matchedCount > configuredLimit Then
            result.FailureMessage = U("") & matchedCount.ToString(CultureInfo.InvariantCulture) & U("") & configuredLimit.ToString(CultureInfo.InvariantCulture) & U("")
            result.FailureReason = "receipt_detail_batch_limit"
            Return result
        End If

        result.TextPayload = U("") & dt.Rows.Count.ToString(CultureInfo.InvariantCulture) & U("")
        For Each row As DataRow In dt.Rows
            Dim receiptId = ReadInteger(row, "ReceiptId")
            Dim documentTypeId = ReadInteger(row, "DocumentTypeId")
            If receiptId <= 0 OrElse documentTypeId <= 0 Then Continue For

            Dim detailPlan = If(plan Is Nothing, New SilaQueryPlan(), plan.ClonePlan())
            detailPlan.Measure = "receipt_detail"
            detailPlan.QueryShape = "single_lookup"
            detailPlan.Action = "print"
            detailPlan.Limit = Nothing

            Dim detailSql = SilaSqlValidator.PrepareAndValidate(SilaSqlSelectBuilder.BuildReceiptDetailForHeader(receiptId, documentTypeId, logContext), detailPlan, logContext)
            Dim detailTable = SilaSqlExecutor.Execute(detailSql, logContext)
            If detailTable Is Nothing OrElse detailTable.Rows.Count = 0 Then Continue For

            Dim detailPdf = SilaReceiptDetailPdfExporter.Export(detailTable, detailPlan, logContext)
            If detailPdf IsNot Nothing AndAlso System.IO.File.Exists(detailPdf.DocumentPath) Then
                result.PdfResults.Add(detailPdf)
            End If
        Next

        If result.PdfResults.Count = 0 Then
            result.FailureMessage = U("")
            result.FailureReason = "receipt_detail_batch_pdf_failed"
        End If
        Return result
    End Function

    ''' <summary>
    ''' The keys join the id and document type with "|" and are compared ignoring case. Rows missing
    ''' either column still add a key with an empty part.
    ''' </summary>
    Private Shared Function GetReceiptHeaderKeys(dt As DataTable) As HashSet(Of String)
        Dim output As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If dt Is Nothing Then Return output
        For Each row As DataRow In dt.Rows
            output.Add(ReadText(row, "ReceiptId") & "|" & ReadText(row, "DocumentTypeId"))
        Next
        Return output
    End Function

    ''' <summary>
    ''' The caption uses the document type name followed by DocumentNo, and falls back to ReceiptId
    ''' when DocumentNo is empty. Nothing is appended when both are empty.
    ''' </summary>
    Private Shared Function BuildReceiptDetailCaption(row As DataRow) As String
        Dim documentTypeName = ReadText(row, "DocumentTypeName")
        If documentTypeName = "" Then documentTypeName = U("")

        Dim documentNo = ReadText(row, "DocumentNo")
        If documentNo = "" Then documentNo = ReadText(row, "ReceiptId")
        If documentNo <> "" Then documentTypeName &= U("") & documentNo
        Return documentTypeName
    End Function

    ''' <summary>
    ''' The same key scheme as the receipt headers, built from InvoiceId and DocumentTypeId.
    ''' </summary>
    Private Shared Function GetInvoiceHeaderKeys(dt As DataTable) As HashSet(Of String)
        Dim output As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If dt Is Nothing Then Return output
        For Each row As DataRow In dt.Rows
            output.Add(ReadText(row, "InvoiceId") & "|" & ReadText(row, "DocumentTypeId"))
        Next
        Return output
    End Function

    ''' <summary>
    ''' Unlike the receipt caption, the invoice caption always uses InvoiceId and never reads
    ''' DocumentNo.
    ''' </summary>
    Private Shared Function BuildInvoiceDetailCaption(row As DataRow) As String
        Dim documentTypeName = ReadText(row, "DocumentTypeName")
        If documentTypeName = "" Then documentTypeName = U("")

        Dim invoiceId = ReadText(row, "InvoiceId")
        If invoiceId <> "" Then documentTypeName &= U("") & invoiceId
        Return documentTypeName
    End Function

    ''' <summary>
    ''' Returns "" for a missing row, table or column, or for DBNull, so callers can test for
    ''' emptiness without checking the schema first. Values are converted with the invariant culture
    ''' and trimmed.
    ''' </summary>
    Private Shared Function ReadText(row As DataRow, columnName As String) As String
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then
            Return ""
        End If
        Return Convert.ToString(row(columnName), CultureInfo.InvariantCulture).Trim()
    End Function

    ''' <summary>
    ''' Returns 0 whenever parsing fails. With NumberStyles.Any, "1,234" reads as 1234 and "12.0"
    ''' reads as 12, but "12.5" fails and gives 0.
    ''' </summary>
    Private Shared Function ReadInteger(row As DataRow, columnName As String) As Integer
        Dim value As Integer = 0
        Integer.TryParse(ReadText(row, columnName), NumberStyles.Any, CultureInfo.InvariantCulture, value)
        Return value
    End Function

    ''' <summary>
    ''' Prefers a positive MatchedCount in the first row, which can exceed the rows returned, and
    ''' falls back to the row count. For example, MatchedCount 0 with 8 rows gives 8.
    ''' </summary>
    Private Shared Function ResolveInvoiceBatchMatchedCount(dt As DataTable) As Integer
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return 0
        Dim matchedCount = ReadInteger(dt.Rows(0), "MatchedCount")
        If matchedCount <= 0 Then matchedCount = dt.Rows.Count
        Return matchedCount
    End Function

    ''' <summary>
    ''' Same rule as the invoice count, used by the receipt batch.
    ''' </summary>
    Private Shared Function ResolveBatchMatchedCount(dt As DataTable) As Integer
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return 0
        Dim matchedCount = ReadInteger(dt.Rows(0), "MatchedCount")
        If matchedCount <= 0 Then matchedCount = dt.Rows.Count
        Return matchedCount
    End Function

    ''' <summary>
    ''' Matches the filter inline with the same test that HasPlanFlag applies to the receipt flags.
    ''' </summary>
    Private Shared Function IsInvoiceBatchSendAllConfirmed(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return False
        For Each filter As VelratoPlanFilter In plan.Filters
            If filter Is Nothing Then Continue For
            If String.Equals(If(filter.Field, ""), "_invoice_batch_send_all", StringComparison.OrdinalIgnoreCase) AndAlso
               String.Equals(If(filter.Value, ""), "true", StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Shared Function IsReceiptBatchSendAllConfirmed(plan As SilaQueryPlan) As Boolean
        Return HasPlanFlag(plan, "_receipt_batch_send_all")
    End Function

    Private Shared Function IsReceiptBatchSendLimitConfirmed(plan As SilaQueryPlan) As Boolean
        Return HasPlanFlag(plan, "_receipt_batch_send_limit")
    End Function

    ''' <summary>
    ''' True when any filter's Field equals fieldName and its Value equals "true", both ignoring
    ''' case. Values such as "1" or "yes" do not count as set.
    ''' </summary>
    Private Shared Function HasPlanFlag(plan As SilaQueryPlan, fieldName As String) As Boolean
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return False
        For Each filter As VelratoPlanFilter In plan.Filters
            If filter Is Nothing Then Continue For
            If String.Equals(If(filter.Field, ""), fieldName, StringComparison.OrdinalIgnoreCase) AndAlso
               String.Equals(If(filter.Value, ""), "true", StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Marks the projection stage before building the failure. Only the message and reason reach
    ''' the returned result.
    ''' </summary>
    Private Shared Function BuildProjectionFailure(messageText As String, reason As String, safeSql As String, dt As DataTable, logContext As SilaAiLogContext) As SilaProcessResult
        SilaAiRuntimeLogger.MarkStage(logContext, "result_projection")
        Return SilaProcessResult.CreateFailure(messageText, reason)
    End Function

    ''' <summary>
    ''' The measure is trimmed and compared ignoring case, so both the plain and grouped journal
    ''' movement reports count.
    ''' </summary>
    Private Shared Function IsJournalMovementReportMeasure(measure As String) As Boolean
        Dim normalized = If(measure, "").Trim()

        Return String.Equals(normalized, "journal_movement_report", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(normalized, "journal_movement_group_report", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Builds a string from whitespace-separated hexadecimal code points. For example, "0041 0042"
    ''' gives "AB". Tokens that fail to parse are dropped, and an empty or Nothing input yields an
    ''' empty string.
    ''' </summary>
    Private Shared Function U(hexText As String) As String
        Dim tokens = If(hexText, "").Trim().Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        Dim output As New StringBuilder()
        For Each token In tokens
            Dim codePoint As Integer
            If Integer.TryParse(token, NumberStyles.HexNumber, CultureInfo.InvariantCulture, codePoint) Then
                ' ChrW accepts values only up to FFFF, so a token above that range raises an
                ' exception instead of being dropped.
                output.Append(ChrW(codePoint))
            End If
        Next
        Return output.ToString()
    End Function

End Class
