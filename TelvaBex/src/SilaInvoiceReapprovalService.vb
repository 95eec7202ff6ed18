' Recognizes Arabic Telegram requests to reapprove sales invoices and turns each into a draft. It
' then walks the user through choosing a sheet and reading a preview, and ends with a dry run, a
' single run of up to MaxExecuteCount invoices, or a run in batches of that size. Every prompt
' stores the draft as JSON in a pending-plan session whose id travels in the inline button
' callback data, so each callback rebuilds its state from the store. Scope and sheet are parsed
' once per message, while the eligibility query in LoadPreviewRows runs again at preview, at dry
' run and at every execution step. Each eligible invoice goes to SilaInvoiceEntryService, and its
' outcome is written to a result table and a PDF report.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports System.Text
Imports System.Text.RegularExpressions
Imports Telegram.Bot.Types
Imports Telegram.Bot.Types.ReplyMarkups

''' <summary>
''' Holds only shared members behind a private constructor, so no instance is ever created. All
''' state between steps lives in SilaInvoiceReapprovalDraft, which is serialized into the session
''' store.
''' </summary>
Public NotInheritable Class SilaInvoiceReapprovalService
    ''' <summary>
    ''' Stored as the session RouteType and used as the Measure of the PDF query plan, which ties
    ''' sessions and reports to this flow.
    ''' </summary>
    Private Const RouteType As String = "invoice_reapproval"
    ''' <summary>
    ''' The three pending types name the step a stored session waits on. PendingSheet is also the
    ''' EntityType of each sheet option shown to the user.
    ''' </summary>
    Private Const PendingConfirm As String = "invoice_reapproval_confirm"
    Private Const PendingSheet As String = "invoice_reapproval_sheet"
    Private Const PendingBatch As String = "invoice_reapproval_batch"

    ''' <summary>
    ''' Callback data is built as "action|sessionId", and a sheet pick adds "|sheetId". The keyboard
    ''' builders spell these same prefixes literally, so renaming a constant also means changing the
    ''' matching button text there.
    ''' </summary>
    Private Const ActionExecute As String = "invreapp_exec"
    Private Const ActionDryRun As String = "invreapp_dry"
    Private Const ActionCancel As String = "invreapp_cancel"
    Private Const ActionSheet As String = "invreapp_sheet"
    Private Const ActionBatchStart As String = "invreapp_batch"
    Private Const ActionBatchNext As String = "invreapp_next"
    Private Const ActionBatchStop As String = "invreapp_stop"

    ''' <summary>
    ''' Serves as both the largest executable count a single run accepts and the size of each batch.
    ''' With 120 executable invoices the preview offers batches, which run 50, 50 and then 20.
    ''' </summary>
    Private Const MaxExecuteCount As Integer = 50
    ''' <summary>
    ''' Largest difference treated as equal. It is used for the qaid debit/credit balance and the
    ''' revenue-versus-total check in SQL, and again in BuildStats. A debit of 100.000 against a
    ''' credit of 100.0005 differs by 0.0005 and counts as balanced, while 100.002 counts as
    ''' unbalanced.
    ''' </summary>
    Private Const Tolerance As Decimal = 0.001D

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The text must contain at least one term from each of three lists: an invoice word, a sales
    ''' word and a reapproval or re-posting phrase. Arabic normalization and lowercasing happen
    ''' first, so letter variants and Latin case do not block a match. Null or empty text yields
    ''' False.
    ''' </summary>
    Public Shared Function LooksLikeInvoiceReapprovalRequest(text As String) As Boolean
        Dim normalized As String = VelratoCanonicalTerms.NormalizeArabic(If(text, "")).ToLowerInvariant()
        If normalized = "" Then Return False

        Dim hasInvoice As Boolean = VelratoCanonicalTerms.ContainsAny(normalized, New String() {"فاتورة", "فواتير"})
        Dim hasSalesSheet As Boolean = VelratoCanonicalTerms.ContainsAny(normalized, New String() {"مبيعات", "بيع", "المبيعات"})
        Dim hasReapprovalPhrase As Boolean = VelratoCanonicalTerms.ContainsAny(normalized,
                New String() {"اعد اعتماد", "أعد اعتماد", "اعادة اعتماد", "إعادة اعتماد",
                              "اعد ترحيل", "أعد ترحيل", "اعادة ترحيل", "إعادة ترحيل",
                              "اعد ترصيد", "أعد ترصيد", "اعادة ترصيد", "إعادة ترصيد",
                              "اعادة حفظ قيد", "إعادة حفظ قيد",
                              "تصحيح اعتماد", "صحح اعتماد",
                              "اعد حفظ قيد", "أعد حفظ قيد", "اعد حفظ قيود", "أعد حفظ قيود",
                              "اعادة حفظ قيود", "إعادة حفظ قيود"})

        Return hasInvoice AndAlso hasSalesSheet AndAlso hasReapprovalPhrase
    End Function

    ''' <summary>
    ''' Returns False and leaves result as Nothing only when the text is not a reapproval request,
    ''' so the caller can route the message elsewhere. Once the text is recognized it always returns
    ''' True, and any failure is carried inside result.
    ''' </summary>
    Public Shared Function TryProcessMessage(chatId As Long,
                                             userText As String,
                                             logContext As SilaAiLogContext,
                                             ByRef result As SilaProcessResult) As Boolean
        result = Nothing
        If Not LooksLikeInvoiceReapprovalRequest(userText) Then Return False

        ' The draft is built from the text alone and then handed to ContinueDraft. That call may
        ' stop at a sheet-choice prompt or go on to the preview.
        Dim draft As SilaInvoiceReapprovalDraft = BuildDraft(chatId, userText, logContext)
        result = ContinueDraft(chatId, draft, logContext)
        Return True
    End Function

    ''' <summary>
    ''' Trims and lowercases the input before comparing it with the seven action constants, so stray
    ''' whitespace or upper case in callback data still matches.
    ''' </summary>
    Public Shared Function IsCallbackAction(actionName As String) As Boolean
        Dim action As String = (If(actionName, "")).Trim().ToLowerInvariant()
        Return action = ActionExecute OrElse
               action = ActionDryRun OrElse
               action = ActionCancel OrElse
               action = ActionSheet OrElse
               action = ActionBatchStart OrElse
               action = ActionBatchNext OrElse
               action = ActionBatchStop
    End Function

    ''' <summary>
    ''' Splits callback data on "|" into action, session id and, for sheet picks, a sheet id. A
    ''' missing part becomes an empty string instead of throwing.
    ''' </summary>
    Public Shared Function ProcessCallback(chatId As Long,
                                           callbackData As String,
                                           logContext As SilaAiLogContext) As SilaProcessResult
        Dim parts() As String = (If(callbackData, "")).Split("|"c)
        Dim action As String = If(parts.Length > 0, parts(0), "")
        action = action.Trim().ToLowerInvariant()
        Dim sessionId As String = If(parts.Length > 1, parts(1), "")
        sessionId = sessionId.Trim()

        ' A sheet pick reads the session without consuming it and removes it only after the chosen
        ' sheet passes the existence and permission checks. A rejected pick therefore leaves the
        ' sheet prompt as it was.
        If action = ActionSheet Then
            If parts.Length < 3 Then Return SilaProcessResult.CreateFailure("اختيار الدفتر غير صالح.", "")

            Dim pendingSession As SilaPendingPlanSession = Nothing
            Dim sheetCallbackError As String = ""
            If Not SilaAiSessionStore.TryGetPendingPlan(sessionId, chatId, pendingSession, sheetCallbackError) OrElse
               pendingSession Is Nothing Then
                Return SilaProcessResult.CreateFailure("انتهت صلاحية اختيار الدفتر.", "")
            End If

            Dim draftFromSheetPick As SilaInvoiceReapprovalDraft = DeserializeDraft(pendingSession.PendingPlanJson)
            If draftFromSheetPick Is Nothing Then Return SilaProcessResult.CreateFailure("تعذر قراءة مسودة إعادة الاعتماد.", "")

            Dim sheetIdFromPick As Integer = 0
            ' If the id does not parse it stays 0, and LoadSalesSheetById returns Nothing for any
            ' id of 0 or less. Such a pick ends in the invalid-sheet failure.
            Integer.TryParse(parts(2), sheetIdFromPick)
            Dim salesSheet As DataRow = LoadSalesSheetById(sheetIdFromPick, logContext)
            If salesSheet Is Nothing Then Return SilaProcessResult.CreateFailure("دفتر المبيعات المختار غير صالح.", "")
            If Not SilaPermissionService.CanUseSheetForCurrentContext(sheetIdFromPick, logContext) Then
                Return SilaProcessResult.CreateFailure("لا تملك صلاحية استخدام هذا الدفتر.", "")
            End If

            ' The chosen sheet replaces any all-sheets choice. Permission for it was checked just
            ' above, and EnsureSheetResolved checks it again inside ContinueDraft.
            draftFromSheetPick.SheetId = sheetIdFromPick
            draftFromSheetPick.SheetName = Convert.ToString(salesSheet("SheetName")).Trim()
            draftFromSheetPick.AllSheets = False
            ' Removal comes before ContinueDraft because the deserialized draft still carries this
            ' SessionId, and SaveDraftSession reuses a non-blank id for the next prompt.
            SilaAiSessionStore.RemovePendingPlan(sessionId)
            Return ContinueDraft(chatId, draftFromSheetPick, logContext)
        End If

        If action <> ActionExecute AndAlso
           action <> ActionDryRun AndAlso
           action <> ActionCancel AndAlso
           action <> ActionBatchStart AndAlso
           action <> ActionBatchNext AndAlso
           action <> ActionBatchStop Then
            Return SilaProcessResult.CreateFailure("أمر إعادة الاعتماد غير معروف.", "")
        End If

        ' Every other action consumes the session, so each confirmation or batch button can lead
        ' to at most one execution. A dry run saves no new session, so running for real afterwards
        ' needs a new request.
        Dim pendingPlan As SilaPendingPlanSession = Nothing
        Dim errorMessage As String = ""
        If Not SilaAiSessionStore.TryConsumePendingPlan(sessionId, chatId, pendingPlan, errorMessage) OrElse
           pendingPlan Is Nothing Then
            Return SilaProcessResult.CreateFailure("تم استخدام هذا الاختيار بالفعل أو انتهت صلاحيته.", "")
        End If

        Dim draft As SilaInvoiceReapprovalDraft = DeserializeDraft(pendingPlan.PendingPlanJson)
        If draft Is Nothing Then Return SilaProcessResult.CreateFailure("تعذر قراءة مسودة إعادة الاعتماد.", "")

        ' Cancel and stop only report back. The session has already been consumed and nothing in
        ' the database is touched.
        If action = ActionCancel Then
            Return SilaProcessResult.CreateSuccess("تم إلغاء إعادة اعتماد فواتير المبيعات.", "", 0, "invoice_reapproval_cancelled",
                                                   "", "", "", "application/pdf")
        End If

        If action = ActionBatchStop Then
            Return SilaProcessResult.CreateSuccess("تم إيقاف تنفيذ دفعات إعادة الاعتماد. لم يتم تنفيذ أي دفعة أخرى.", "", 0, "invoice_reapproval_batch_stopped",
                                                   "", "", "", "application/pdf")
        End If

        If action = ActionDryRun Then
            ' The dry run queries the eligibility rows again instead of using counts from the
            ' preview. Its report therefore reflects the database at the moment of the click.
            Dim dryRows As DataTable = LoadPreviewRows(draft, logContext)
            Return BuildDryRunResult(draft, dryRows, logContext)
        End If

        ' Both the first batch and each later batch go through the same method. The draft's
        ' CurrentIndex, saved with the previous batch session, decides where work resumes.
        If action = ActionBatchStart OrElse action = ActionBatchNext Then
            Return ExecuteReapprovalBatch(draft, logContext)
        End If

        Return ExecuteReapproval(draft, logContext)
    End Function

    ''' <summary>
    ''' The order of steps matters. ParseScope sets ScopeType first, ResolveDateRange upgrades only
    ''' an "unknown" scope to date_range, and ResolveSheetFromText reads ScopeType = "all" to decide
    ''' on AllSheets.
    ''' </summary>
    Private Shared Function BuildDraft(chatId As Long,
                                       userText As String,
                                       logContext As SilaAiLogContext) As SilaInvoiceReapprovalDraft
        Dim draft As New SilaInvoiceReapprovalDraft With {
            .ChatId = chatId,
            .OriginalText = If(userText, ""),
            .CreatedAt = DateTime.Now
        }

        ParseScope(draft, userText, logContext)
        ResolveDateRange(draft, userText, logContext)
        ResolveSheetFromText(draft, userText, logContext)
        Return draft
    End Function

    ''' <summary>
    ''' Resolves the sheet, validates the scope, runs the preview query and saves a PendingConfirm
    ''' session for the confirmation keyboard. Each early return hands a failure or a sheet prompt
    ''' straight back to the user.
    ''' </summary>
    Private Shared Function ContinueDraft(chatId As Long,
                                          draft As SilaInvoiceReapprovalDraft,
                                          logContext As SilaAiLogContext) As SilaProcessResult
        If draft Is Nothing Then Return SilaProcessResult.CreateFailure("مسودة إعادة الاعتماد غير صالحة.", "")

        ' A non-Nothing result means the user must choose a sheet first. That result is returned
        ' as it is, and the preview waits for the sheet callback.
        Dim sheetPick As SilaProcessResult = EnsureSheetResolved(chatId, draft, logContext)
        If sheetPick IsNot Nothing Then Return sheetPick

        If String.IsNullOrWhiteSpace(draft.ScopeType) OrElse draft.ScopeType = "unknown" Then
            Return SilaProcessResult.CreateFailure("حدد نطاق فواتير المبيعات: رقم فاتورة، أو فترة، أو من رقم إلى رقم.", "")
        End If

        Dim rows As DataTable = LoadPreviewRows(draft, logContext)
        ' A more specific message is given only for multi_ids and for a single FatoraID lookup. A
        ' single lookup by document number falls through to the generic not-found text.
        If rows Is Nothing OrElse rows.Rows.Count = 0 Then
            If draft.ScopeType = "multi_ids" AndAlso draft.InvoiceIds IsNot Nothing AndAlso draft.InvoiceIds.Count > 0 Then
                Return SilaProcessResult.CreateFailure("لم أجد الفواتير: " & FormatIntegerList(draft.InvoiceIds) & " في نطاق دفاتر المبيعات المحدد.", "")
            End If
            If draft.ScopeType = "single" AndAlso draft.FatoraID > 0 AndAlso Not draft.UseDocumentNo Then
                Return SilaProcessResult.CreateFailure("لم أجد الفاتورة FatoraID " & draft.FatoraID.ToString(CultureInfo.InvariantCulture) & " في نطاق دفتر المبيعات المحدد.", "")
            End If
            Return SilaProcessResult.CreateFailure("لم أجد فواتير مبيعات مطابقة للنطاق المحدد.", "")
        End If

        Dim stats As ReapprovalPreviewStats = BuildStats(rows)
        ' MissingIds is filled only for multi_ids scopes and is shown in the preview message. The
        ' counts stored on the draft are kept in the serialized session for later steps.
        draft.MissingIds = FindMissingInvoiceIds(draft, rows)
        draft.InvoiceCount = stats.TotalCount
        draft.ExecutableCount = stats.ExecutableCount
        LogPreviewExclusions(stats, logContext)

        Dim session As SilaPendingPlanSession = SaveDraftSession(chatId, draft, PendingConfirm, Nothing)
        ' The execute button appears only when 1 to MaxExecuteCount invoices are executable, and
        ' the batch button only when there are more. With 30 executable the user gets execute, dry
        ' run and cancel; with 120, batches, dry run and cancel; with 0, only dry run and cancel.
        Dim exceedsSafeLimit As Boolean = stats.ExecutableCount > MaxExecuteCount
        Dim markup As InlineKeyboardMarkup = BuildConfirmationKeyboard(session.SessionId,
                                                                      stats.ExecutableCount > 0 AndAlso Not exceedsSafeLimit,
                                                                      exceedsSafeLimit)
        Return SilaProcessResult.CreateNeedUserPick(BuildPreviewMessage(draft, stats), markup, session)
    End Function

    ''' <summary>
    ''' Queries the rows again at execution time, so invoices that changed since the preview are
    ''' judged as they are now. Both limits are checked again here because the count may have moved.
    ''' </summary>
    Private Shared Function ExecuteReapproval(draft As SilaInvoiceReapprovalDraft,
                                              logContext As SilaAiLogContext) As SilaProcessResult
        Dim rows As DataTable = LoadPreviewRows(draft, logContext)
        Dim stats As ReapprovalPreviewStats = BuildStats(rows)
        If stats.ExecutableCount <= 0 Then
            Return SilaProcessResult.CreateFailure("لا توجد فواتير مؤهلة لإعادة الاعتماد. التنفيذ مسموح فقط للمعتمدة غير المحذوفة وغير المعلقة وبها أصناف.", "")
        End If

        If stats.ExecutableCount > MaxExecuteCount Then
            Return SilaProcessResult.CreateFailure("النطاق كبير. يمكن تنفيذه على دفعات آمنة، كل دفعة " & MaxExecuteCount.ToString(CultureInfo.InvariantCulture) & " فاتورة. استخدم زر تنفيذ على دفعات من رسالة الفحص.", "")
        End If

        Dim resultTable As DataTable = BuildResultTable()
        Dim successCount As Integer = 0
        Dim failureCount As Integer = 0
        ' Invoices run one at a time in the query's FatoraID order. A failed invoice is counted
        ' and recorded, and the loop goes on with the rest.
        For Each row As DataRow In rows.Rows
            If Not IsExecutablePreviewRow(row) Then Continue For
            Dim fatoraId As Integer = ReadInt(row, "FatoraID")
            Dim documentType As Integer = ReadInt(row, "DocumentType")
            Dim lineResult As VelratoInvoiceReapprovalLineResult = SilaInvoiceEntryService.ReapproveExistingInvoiceFromTelegram(fatoraId, documentType, logContext)
            ' Fills blank fields of the line result from the preview row, so every result row has
            ' sheet, customer and status data even when the reapproval call left them empty.
            ApplyPreviewMetadata(lineResult, row)
            AddLineResultRow(resultTable, lineResult)

            If lineResult.Succeeded Then
                successCount += 1
                Dim description As String = "إعادة اعتماد/ترحيل فاتورة مبيعات عبر الذكاء الاصطناعي سيلا من Telegram: " &
                                            "الدفتر [" & lineResult.DocumentType.ToString(CultureInfo.InvariantCulture) & " - " & lineResult.SheetName & "] " &
                                            "الفاتورة [" & lineResult.FatoraID.ToString(CultureInfo.InvariantCulture) & "] " &
                                            "القيد [" & lineResult.FinalQaidID.ToString(CultureInfo.InvariantCulture) & "]"
                ' A history entry is written only for successful invoices. It names the sheet, the
                ' invoice and the FinalQaidID returned by the reapproval call.
                SilaUserHistoryService.WriteTelegramHistory(lineResult.DocumentType, lineResult.FatoraID, "إعادة اعتماد فاتورة Telegram AI", description, logContext)
            Else
                failureCount += 1
            End If
        Next

        Dim pdfError As String = ""
        Dim pdf As SilaPdfExportResult = ExportResultPdf("نتيجة إعادة اعتماد فواتير المبيعات", draft, resultTable, logContext, pdfError)
        Dim message As String = "نتيجة إعادة اعتماد فواتير المبيعات" & Environment.NewLine &
                                "الدفتر: " & DescribeSheetScope(draft) & Environment.NewLine &
                                "تم التنفيذ بنجاح: " & successCount.ToString(CultureInfo.InvariantCulture) & Environment.NewLine &
                                "فشل: " & failureCount.ToString(CultureInfo.InvariantCulture)
        ' The PDF is attached only when an export result exists and its file is on disk. Otherwise
        ' any export error is appended to the message text. The reported count is the number of
        ' attempted invoices, not the number that succeeded.
        If pdf IsNot Nothing AndAlso File.Exists(pdf.DocumentPath) Then
            message &= Environment.NewLine & "تم إرفاق تقرير PDF بالتفاصيل."
            Return SilaProcessResult.CreateSuccess(message, "", resultTable.Rows.Count, "invoice_reapproval_completed",
                                                   pdf.DocumentPath, message, pdf.DocumentFileName, "application/pdf")
        End If
        If pdfError <> "" Then
            message &= Environment.NewLine & "تعذر توليد PDF: " & pdfError
        End If

        Return SilaProcessResult.CreateSuccess(message, "", resultTable.Rows.Count, "invoice_reapproval_completed",
                                               "", "", "", "application/pdf")
    End Function

    ''' <summary>
    ''' Runs one slice of at most MaxExecuteCount executable invoices, starting at
    ''' draft.CurrentIndex. The draft is saved again with the new index until the list is finished.
    ''' </summary>
    Private Shared Function ExecuteReapprovalBatch(draft As SilaInvoiceReapprovalDraft,
                                                   logContext As SilaAiLogContext) As SilaProcessResult
        Dim rows As DataTable = LoadPreviewRows(draft, logContext)
        ' The executable list is rebuilt on every batch and sorted by DocumentType and then
        ' FatoraID. CurrentIndex is a position in this list, not an invoice id, so an invoice
        ' whose eligibility changes between batches shifts which invoices later positions name.
        Dim executableRows As List(Of DataRow) = GetExecutableRows(rows)
        Dim totalCount As Integer = executableRows.Count

        If totalCount <= 0 Then
            Return SilaProcessResult.CreateFailure("لا توجد فواتير مؤهلة لإعادة الاعتماد. التنفيذ مسموح فقط للمعتمدة غير المحذوفة وغير المعلقة وبها أصناف.", "")
        End If

        If draft.CurrentIndex < 0 Then draft.CurrentIndex = 0
        ' Reached when the index has already passed the list, for example when the list shrank
        ' after earlier batches. The method reports that all batches are done and executes
        ' nothing.
        If draft.CurrentIndex >= totalCount Then
            Return SilaProcessResult.CreateSuccess("تم تنفيذ كل دفعات إعادة اعتماد فواتير المبيعات بالفعل.", "", 0, "invoice_reapproval_batch_completed",
                                                   "", "", "", "application/pdf")
        End If

        Dim startIndex As Integer = draft.CurrentIndex
        ' With 120 executable invoices and CurrentIndex 50, endIndex is Min(100, 120) = 100, so
        ' positions 50 to 99 run. The next batch covers 100 to 119.
        Dim endIndex As Integer = Math.Min(startIndex + MaxExecuteCount, totalCount)
        Dim resultTable As DataTable = BuildResultTable()
        Dim successCount As Integer = 0
        Dim failureCount As Integer = 0

        For i As Integer = startIndex To endIndex - 1
            Dim row As DataRow = executableRows(i)
            Dim fatoraId As Integer = ReadInt(row, "FatoraID")
            Dim documentType As Integer = ReadInt(row, "DocumentType")
            Dim lineResult As VelratoInvoiceReapprovalLineResult = SilaInvoiceEntryService.ReapproveExistingInvoiceFromTelegram(fatoraId, documentType, logContext)
            ApplyPreviewMetadata(lineResult, row)
            AddLineResultRow(resultTable, lineResult)

            If lineResult.Succeeded Then
                successCount += 1
                ' ProcessedIds and FailedIds grow across batches through the serialized draft. The
                ' Contains checks keep an id from being listed twice when it is retried.
                If Not draft.ProcessedIds.Contains(fatoraId) Then draft.ProcessedIds.Add(fatoraId)
                Dim description As String = "إعادة اعتماد/ترحيل فاتورة مبيعات عبر الذكاء الاصطناعي سيلا من Telegram: " &
                                            "الدفتر [" & lineResult.DocumentType.ToString(CultureInfo.InvariantCulture) & " - " & lineResult.SheetName & "] " &
                                            "الفاتورة [" & lineResult.FatoraID.ToString(CultureInfo.InvariantCulture) & "] " &
                                            "القيد [" & lineResult.FinalQaidID.ToString(CultureInfo.InvariantCulture) & "]"
                SilaUserHistoryService.WriteTelegramHistory(lineResult.DocumentType, lineResult.FatoraID, "إعادة اعتماد فاتورة Telegram AI", description, logContext)
            Else
                failureCount += 1
                If Not draft.FailedIds.Contains(fatoraId) Then draft.FailedIds.Add(fatoraId)
            End If
        Next

        ' The index advances by the whole slice whether its invoices succeeded or failed. Failed
        ' invoices are therefore not retried by later batches.
        draft.CurrentIndex = endIndex

        Dim pdfError As String = ""
        Dim pdf As SilaPdfExportResult = ExportResultPdf("نتيجة دفعة إعادة اعتماد فواتير المبيعات", draft, resultTable, logContext, pdfError)

        Dim message As String = "نتيجة دفعة إعادة اعتماد فواتير المبيعات" & Environment.NewLine &
                                "الدفتر: " & DescribeSheetScope(draft) & Environment.NewLine &
                                "تم تنفيذ " & draft.CurrentIndex.ToString(CultureInfo.InvariantCulture) & " من " & totalCount.ToString(CultureInfo.InvariantCulture) & Environment.NewLine &
                                "نجح في هذه الدفعة: " & successCount.ToString(CultureInfo.InvariantCulture) & Environment.NewLine &
                                "فشل في هذه الدفعة: " & failureCount.ToString(CultureInfo.InvariantCulture)

        If pdf IsNot Nothing AndAlso File.Exists(pdf.DocumentPath) Then
            message &= Environment.NewLine & "تم إرفاق تقرير PDF بتفاصيل هذه الدفعة."
        ElseIf pdfError <> "" Then
            message &= Environment.NewLine & "تعذر توليد PDF: " & pdfError
        End If

        ' While positions remain, SessionId is cleared so SaveDraftSession creates a fresh id.
        ' Each continuation prompt then has its own PendingBatch session holding the advanced
        ' CurrentIndex.
        If draft.CurrentIndex < totalCount Then
            draft.SessionId = ""
            Dim continuationSession As SilaPendingPlanSession = SaveDraftSession(draft.ChatId, draft, PendingBatch, Nothing)
            Dim markup As InlineKeyboardMarkup = BuildBatchContinuationKeyboard(continuationSession.SessionId)
            Dim nextStep As SilaProcessResult = SilaProcessResult.CreateNeedUserPick(message, markup, continuationSession)
            ' The batch PDF is attached to the continuation prompt by setting its document fields
            ' directly, because CreateNeedUserPick takes no document arguments.
            If pdf IsNot Nothing AndAlso File.Exists(pdf.DocumentPath) Then
                nextStep.DocumentPath = pdf.DocumentPath
                nextStep.DocumentCaption = message
                nextStep.DocumentFileName = pdf.DocumentFileName
                nextStep.DocumentMimeType = "application/pdf"
            End If
            Return nextStep
        End If

        If pdf IsNot Nothing AndAlso File.Exists(pdf.DocumentPath) Then
            Return SilaProcessResult.CreateSuccess(message, "", resultTable.Rows.Count, "invoice_reapproval_batch_completed",
                                                   pdf.DocumentPath, message, pdf.DocumentFileName, "application/pdf")
        End If
        Return SilaProcessResult.CreateSuccess(message, "", resultTable.Rows.Count, "invoice_reapproval_batch_completed",
                                               "", "", "", "application/pdf")
    End Function

    ''' <summary>
    ''' Exports the raw preview rows rather than a result table, so the report shows each invoice's
    ''' IssueType and flags without any change made. The returned count is the number of preview
    ''' rows, or 0 when there are none.
    ''' </summary>
    Private Shared Function BuildDryRunResult(draft As SilaInvoiceReapprovalDraft,
                                              rows As DataTable,
                                              logContext As SilaAiLogContext) As SilaProcessResult
        Dim stats As ReapprovalPreviewStats = BuildStats(rows)
        Dim pdfError As String = ""
        Dim pdf As SilaPdfExportResult = ExportResultPdf("تجربة فقط - إعادة اعتماد فواتير المبيعات", draft, rows, logContext, pdfError)
        Dim message As String = "تجربة فقط - لم يتم تعديل قاعدة البيانات." & Environment.NewLine &
                                "الدفتر: " & DescribeSheetScope(draft) & Environment.NewLine &
                                "عدد الفواتير: " & stats.TotalCount.ToString(CultureInfo.InvariantCulture) & Environment.NewLine &
                                "المؤهلة للتنفيذ: " & stats.ExecutableCount.ToString(CultureInfo.InvariantCulture)
        If pdf IsNot Nothing AndAlso File.Exists(pdf.DocumentPath) Then
            message &= Environment.NewLine & "تم إرفاق تقرير PDF بنتيجة الفحص."
            Return SilaProcessResult.CreateSuccess(message, "", If(rows Is Nothing, 0, rows.Rows.Count),
                                                   "invoice_reapproval_dry_run", pdf.DocumentPath, message,
                                                   pdf.DocumentFileName, "application/pdf")
        End If
        If pdfError <> "" Then
            message &= Environment.NewLine & "تعذر توليد PDF: " & pdfError
        End If

        Return SilaProcessResult.CreateSuccess(message, "", If(rows Is Nothing, 0, rows.Rows.Count),
                                               "invoice_reapproval_dry_run", "", "", "", "application/pdf")
    End Function

    ''' <summary>
    ''' Decides the scope in a fixed order: a number range, then the all-invoices words, then
    ''' several ids, then a single "رقم N", and otherwise "unknown". Digits are converted to Western
    ''' forms first so every pattern sees ASCII digits.
    ''' </summary>
    Private Shared Sub ParseScope(draft As SilaInvoiceReapprovalDraft,
                                  userText As String,
                                  logContext As SilaAiLogContext)
        Dim raw As String = VelratoCanonicalTerms.NormalizeDigitsToWestern(If(userText, ""))
        Dim normalized As String = VelratoCanonicalTerms.NormalizeArabic(raw).ToLowerInvariant()
        ' The document-number flag does not choose the scope. It only makes LoadPreviewRows match
        ' f.DocumentNo instead of f.FatoraID for whatever scope is chosen below.
        draft.UseDocumentNo = Regex.IsMatch(raw, "(رقم\s+المستند|رقم\s+الوثيقة|document\s*no|documentno)", RegexOptions.IgnoreCase)
        Dim rangeMatch As Match = Regex.Match(raw, "من\s+رقم\s+(\d+)\s+(?:الى|إلى|الي|حتى|لغاية)\s+(?:رقم\s*)?(\d+)", RegexOptions.IgnoreCase)
        ' The dash range is tried only when no yyyy-M-d or d-M-yyyy style date is present.
        ' Otherwise two parts of a typed date would be read as a number range.
        If Not rangeMatch.Success AndAlso Not Regex.IsMatch(raw, "\d{4}\s*[-/]\s*\d{1,2}\s*[-/]\s*\d{1,2}|\d{1,2}\s*[-/]\s*\d{1,2}\s*[-/]\s*\d{4}") Then
            rangeMatch = Regex.Match(raw, "(?<!\d)(\d+)\s*[-–]\s*(\d+)(?!\d)", RegexOptions.IgnoreCase)
        End If
        ' Both ends of a range are inclusive, and a reversed range is swapped. A typed range of 90
        ' to 40 becomes FromNumber 40 and ToNumber 90.
        If rangeMatch.Success Then
            draft.ScopeType = "number_range"
            draft.FromNumber = Integer.Parse(rangeMatch.Groups(1).Value, CultureInfo.InvariantCulture)
            draft.ToNumber = Integer.Parse(rangeMatch.Groups(2).Value, CultureInfo.InvariantCulture)
            If draft.FromNumber > draft.ToNumber Then
                Dim temp As Integer = draft.FromNumber
                draft.FromNumber = draft.ToNumber
                draft.ToNumber = temp
            End If
            Return
        End If

        ' The all-invoices words are checked only after any range, so a message with both a range
        ' and these words keeps the range. AllSheets is set here, and ResolveSheetFromText may
        ' still narrow it to one named sheet.
        If VelratoCanonicalTerms.ContainsAny(normalized, New String() {"جميع", "كل فواتير", "كل فواتير المبيعات", "فواتير المبيعات كلها", "كلها"}) Then
            draft.ScopeType = "all"
            draft.AllSheets = True
            Return
        End If

        Dim allIds As New List(Of Integer)()
        ' Every distinct positive digit run outside typed dates and a "دفتر N" sheet reference is
        ' collected in order of appearance.
        Dim idText As String = Regex.Replace(raw, "\d{4}\s*[-/]\s*\d{1,2}\s*[-/]\s*\d{1,2}|\d{1,2}\s*[-/]\s*\d{1,2}\s*[-/]\s*\d{4}|دفتر\s+\d+", " ")
        For Each m As Match In Regex.Matches(idText, "\d+")
            Dim value As Integer = 0
            ' Zero and repeated numbers are dropped and the order of first appearance is kept. A
            ' text with 15, 22 and 15 yields InvoiceIds [15, 22]. A run too long for Integer fails
            ' TryParse and is skipped.
            If Integer.TryParse(m.Value, NumberStyles.Integer, CultureInfo.InvariantCulture, value) AndAlso value > 0 AndAlso Not allIds.Contains(value) Then
                allIds.Add(value)
            End If
        Next
        ' Several ids are used only when a number or invoice word is also present. A message with
        ' a single number falls through to the "رقم" pattern below instead.
        If allIds.Count > 1 AndAlso Regex.IsMatch(raw, "(رقم|ارقام|أرقام|الفواتير|فواتير)", RegexOptions.IgnoreCase) Then
            draft.ScopeType = "multi_ids"
            draft.InvoiceIds = allIds
            Return
        End If

        Dim singleMatch As Match = Regex.Match(raw, "رقم\s+(?:(?:المستند|الوثيقة)\s+)?(\d+)", RegexOptions.IgnoreCase)
        If singleMatch.Success Then
            draft.ScopeType = "single"
            Dim singleId As Integer = 0
            ' FatoraID holds the parsed number, while DocumentNoText keeps the digits as typed. A
            ' document number written as 0042 is therefore matched as the text "0042", although
            ' FatoraID is 42.
            Integer.TryParse(singleMatch.Groups(1).Value, NumberStyles.Integer, CultureInfo.InvariantCulture, singleId)
            draft.FatoraID = singleId
            draft.DocumentNoText = singleMatch.Groups(1).Value
            Return
        End If

        draft.ScopeType = "unknown"
    End Sub

    ''' <summary>
    ''' Dates are stored only when the resolver returns both ends. LoadPreviewRows reads them with
    ''' ParseExact in yyyy-MM-dd form, and it applies them only to the date_range and all scopes.
    ''' Single, multi_ids and number_range ignore them.
    ''' </summary>
    Private Shared Sub ResolveDateRange(draft As SilaInvoiceReapprovalDraft,
                                        userText As String,
                                        logContext As SilaAiLogContext)
        Dim dateRange As VelratoPlanDateRange = SilaDateRangeResolver.Resolve(userText, New VelratoPlanDateRange(), logContext)
        If dateRange IsNot Nothing AndAlso
           Not String.IsNullOrWhiteSpace(dateRange.From) AndAlso
           Not String.IsNullOrWhiteSpace(dateRange.To) Then
            draft.FromDate = dateRange.From
            draft.ToDate = dateRange.To
            If draft.ScopeType = "unknown" Then
                draft.ScopeType = "date_range"
            End If
        End If
    End Sub

    Private Shared Sub ResolveSheetFromText(draft As SilaInvoiceReapprovalDraft,
                                            userText As String,
                                            logContext As SilaAiLogContext)
        ' An explicit "دفتر N" wins when N is a sales sheet. No permission check is made here,
        ' because EnsureSheetResolved checks any positive SheetId before the preview runs.
        Dim sheetMatch As Match = Regex.Match(VelratoCanonicalTerms.NormalizeDigitsToWestern(If(userText, "")), "دفتر\s+(\d+)", RegexOptions.IgnoreCase)
        If sheetMatch.Success Then
            Dim sheetId As Integer = Integer.Parse(sheetMatch.Groups(1).Value, CultureInfo.InvariantCulture)
            Dim directSheet As DataRow = LoadSalesSheetById(sheetId, logContext)
            If directSheet IsNot Nothing Then
                draft.SheetId = sheetId
                draft.SheetName = Convert.ToString(directSheet("SheetName")).Trim()
                draft.AllSheets = False
                Return
            End If
        End If

        Dim sheets As DataTable = LoadSalesSheets(logContext)
        If sheets Is Nothing Then Return

        ' Otherwise each sales sheet name is compared, after normalization, as a substring of the
        ' whole message. Only exactly one match selects a sheet; with zero or several, SheetId
        ' stays 0 and the user is asked later, unless the scope is "all".
        Dim normalized As String = VelratoCanonicalTerms.NormalizeArabic(userText).ToLowerInvariant()
        Dim matches As New List(Of DataRow)()
        For Each row As DataRow In sheets.Rows
            Dim sheetName As String = Convert.ToString(row("SheetName")).Trim()
            If sheetName = "" Then Continue For
            Dim normalizedSheet As String = VelratoCanonicalTerms.NormalizeArabic(sheetName).ToLowerInvariant()
            If normalized.Contains(normalizedSheet) Then matches.Add(row)
        Next

        If matches.Count = 1 Then
            draft.SheetId = ReadInt(matches(0), "SheetID")
            draft.SheetName = Convert.ToString(matches(0)("SheetName")).Trim()
            draft.AllSheets = False
        ElseIf draft.ScopeType = "all" Then
            draft.AllSheets = True
            draft.SheetName = "كل دفاتر المبيعات المسموحة"
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing once the draft has a usable sheet or the all-sheets choice. Otherwise it
    ''' returns a failure or a sheet prompt that the caller must pass back to the user.
    ''' </summary>
    Private Shared Function EnsureSheetResolved(chatId As Long,
                                                draft As SilaInvoiceReapprovalDraft,
                                                logContext As SilaAiLogContext) As SilaProcessResult
        If draft.AllSheets Then
            draft.SheetId = 0
            draft.SheetName = "كل دفاتر المبيعات المسموحة"
            Return Nothing
        End If

        ' A sheet chosen earlier is checked again on every call, so a sheet that is removed,
        ' changes type or loses permission between steps is refused here.
        If draft.SheetId > 0 Then
            Dim directSheet As DataRow = LoadSalesSheetById(draft.SheetId, logContext)
            If directSheet Is Nothing Then Return SilaProcessResult.CreateFailure("دفتر المبيعات المحدد غير موجود أو ليس دفتر مبيعات.", "")
            If Not SilaPermissionService.CanUseSheetForCurrentContext(draft.SheetId, logContext) Then
                Return SilaProcessResult.CreateFailure("لا تملك صلاحية استخدام هذا الدفتر.", "")
            End If
            draft.SheetName = Convert.ToString(directSheet("SheetName")).Trim()
            Return Nothing
        End If

        Dim sheets As DataTable = LoadSalesSheets(logContext)
        Dim options As New List(Of VelratoSuggestionOption)()
        If sheets IsNot Nothing Then
            For Each row As DataRow In sheets.Rows
                Dim sheetId As Integer = ReadInt(row, "SheetID")
                If sheetId <= 0 Then Continue For
                ' Only sheets the current context may use become options. Sheets with a
                ' non-positive id are skipped.
                If Not SilaPermissionService.CanUseSheetForCurrentContext(sheetId, logContext) Then Continue For
                options.Add(New VelratoSuggestionOption() With {
                    .EntityType = PendingSheet,
                    .EntityId = sheetId,
                    .Label = Convert.ToString(row("SheetName")).Trim(),
                    .SecondaryLabel = sheetId.ToString(CultureInfo.InvariantCulture),
                    .Score = 0.95D,
                    .MatchMode = "sales_sheet"
                })
            Next
        End If

        ' When exactly one permitted sheet exists it is taken without a prompt. With none, a
        ' prompt is still saved, and BuildSheetKeyboard returns Nothing, so no button is shown.
        If options.Count = 1 Then
            draft.SheetId = options(0).EntityId
            draft.SheetName = options(0).Label
            Return Nothing
        End If

        Dim session As SilaPendingPlanSession = SaveDraftSession(chatId, draft, PendingSheet, options)
        Dim markup As InlineKeyboardMarkup = BuildSheetKeyboard(session.SessionId, options, logContext)
        Return SilaProcessResult.CreateNeedUserPick("اختر دفتر فواتير المبيعات لإعادة الاعتماد:", markup, session)
    End Function

    ''' <summary>
    ''' Builds the eligibility query from WHERE fragments joined by AND, with every user value
    ''' passed as a SqlParameter. Rows come back in FatoraID order with the IssueType and
    ''' IsExecutable flags that the preview, dry run and execution all read.
    ''' </summary>
    Private Shared Function LoadPreviewRows(draft As SilaInvoiceReapprovalDraft,
                                            logContext As SilaAiLogContext) As DataTable
        ' The s.DocumentType = 1 filter limits rows to sheets of the same type that
        ' LoadSalesSheets and LoadSalesSheetById accept. The invoice's DocumentType column holds
        ' its sheet id, as the join on s.SheetID shows.
        Dim whereParts As New List(Of String)() From {"s.DocumentType = 1"}
        Dim parameters As New List(Of SqlParameter)()
        parameters.Add(New SqlParameter("@tolerance", SqlDbType.Decimal) With {.Value = Tolerance})

        If draft.AllSheets Then
            AddAllowedSalesSheetCondition(whereParts, parameters, logContext)
        Else
            whereParts.Add("f.DocumentType = @sheet_id")
            parameters.Add(New SqlParameter("@sheet_id", SqlDbType.Int) With {.Value = draft.SheetId})
        End If

        ' A single document number is compared as text. For a list or a range, TRY_CONVERT to INT
        ' is used, so document numbers that are not numeric become NULL and never match. Any other
        ' scope adds "1 = 0", which returns no rows.
        Select Case draft.ScopeType
            Case "single"
                If draft.UseDocumentNo Then
                    whereParts.Add("CONVERT(NVARCHAR(100), ISNULL(f.DocumentNo, N'')) = @document_no")
                    parameters.Add(New SqlParameter("@document_no", SqlDbType.NVarChar, 100) With {.Value = If(draft.DocumentNoText, draft.FatoraID.ToString(CultureInfo.InvariantCulture))})
                Else
                    whereParts.Add("f.FatoraID = @fatora_id")
                    parameters.Add(New SqlParameter("@fatora_id", SqlDbType.Int) With {.Value = draft.FatoraID})
                End If
            Case "multi_ids"
                AddIntegerListCondition(whereParts, parameters, If(draft.UseDocumentNo, "TRY_CONVERT(INT, f.DocumentNo)", "f.FatoraID"), draft.InvoiceIds, "invoice_id")
            Case "number_range"
                If draft.UseDocumentNo Then
                    whereParts.Add("TRY_CONVERT(INT, f.DocumentNo) BETWEEN @from_no AND @to_no")
                Else
                    whereParts.Add("f.FatoraID BETWEEN @from_no AND @to_no")
                End If
                parameters.Add(New SqlParameter("@from_no", SqlDbType.Int) With {.Value = draft.FromNumber})
                parameters.Add(New SqlParameter("@to_no", SqlDbType.Int) With {.Value = draft.ToNumber})
            Case "date_range"
                whereParts.Add("CAST(f.DocumentDate AS date) BETWEEN @from_date AND @to_date")
                parameters.Add(New SqlParameter("@from_date", SqlDbType.Date) With {.Value = Date.ParseExact(draft.FromDate, "yyyy-MM-dd", CultureInfo.InvariantCulture)})
                parameters.Add(New SqlParameter("@to_date", SqlDbType.Date) With {.Value = Date.ParseExact(draft.ToDate, "yyyy-MM-dd", CultureInfo.InvariantCulture)})
            Case "all"
                If Not String.IsNullOrWhiteSpace(draft.FromDate) AndAlso Not String.IsNullOrWhiteSpace(draft.ToDate) Then
                    whereParts.Add("CAST(f.DocumentDate AS date) BETWEEN @from_date AND @to_date")
                    parameters.Add(New SqlParameter("@from_date", SqlDbType.Date) With {.Value = Date.ParseExact(draft.FromDate, "yyyy-MM-dd", CultureInfo.InvariantCulture)})
                    parameters.Add(New SqlParameter("@to_date", SqlDbType.Date) With {.Value = Date.ParseExact(draft.ToDate, "yyyy-MM-dd", CultureInfo.InvariantCulture)})
                End If
            Case Else
                whereParts.Add("1 = 0")
        End Select

        ' InvoiceBase sums visible lines and counts visible rows with an ItemID. QaidTotals and
        ' QaidHeader summarize every qaid. RevenueRows nets da minus ma on the sheet's
        ' TreeID_TotalPay account. IssueType takes the first matching WHEN, while IsExecutable
        ' looks only at deletion, waiting and item count. An invoice with QaidID 0 or an
        ' unbalanced qaid is therefore still executable. A missing qaid header yields QaidWait and
        ' QaidDel of -1.
        Dim sqlText As String =
"WITH InvoiceBase AS (
    SELECT
        f.FatoraID,
        f.DocumentType,
        CONVERT(NVARCHAR(100), ISNULL(f.DocumentNo, N'')) AS DocumentNo,
        f.DocumentDate,
        ISNULL(f.QaidID, 0) AS QaidID,
        ISNULL(f.DocumentWait, 0) AS InvoiceWait,
        ISNULL(f.Del, 0) AS InvoiceDel,
        ISNULL(f.CurrFatoraAlsafy, 0) AS CurrFatoraAlsafy,
        ISNULL(f.CurrFatoraTotal, 0) AS CurrFatoraTotal,
        ISNULL(s.SheetName, N'') AS SheetName,
        ISNULL(s.TreeID_TotalPay, 0) AS RevenueTreeID,
        ISNULL(t.TreeNum, N'') + CASE WHEN ISNULL(t.TreeNum, N'') <> N'' THEN N' - ' ELSE N'' END + ISNULL(t.TreeName, N'') AS CustomerName,
        ISNULL(SUM(CASE WHEN ISNULL(h.HideRow,0)=0 THEN ISNULL(h.Sum,0) ELSE 0 END), 0) AS LinesTotal,
        SUM(CASE WHEN ISNULL(h.HideRow,0)=0 AND ISNULL(h.ItemID,0) > 0 THEN 1 ELSE 0 END) AS ItemRowsCount
    FROM TblFatora f WITH (NOLOCK)
    JOIN TblSheet s WITH (NOLOCK) ON s.SheetID = f.DocumentType
    LEFT JOIN TblFatoraHaraka h WITH (NOLOCK) ON h.FatoraID = f.FatoraID AND h.DocumentType = f.DocumentType
    LEFT JOIN TblTree t WITH (NOLOCK) ON t.TreeID = f.TreeID
    WHERE " & String.Join(" AND ", whereParts.ToArray()) & "
    GROUP BY f.FatoraID, f.DocumentType, f.DocumentNo, f.DocumentDate, f.QaidID, f.DocumentWait, f.Del,
             f.CurrFatoraAlsafy, f.CurrFatoraTotal, s.SheetName, s.TreeID_TotalPay, t.TreeNum, t.TreeName
),
QaidTotals AS (
    SELECT
        q.QaidID,
        SUM(ISNULL(q.ma,0)) AS TotalDebit,
        SUM(ISNULL(q.da,0)) AS TotalCredit
    FROM TblQaid q WITH (NOLOCK)
    GROUP BY q.QaidID
),
QaidHeader AS (
    SELECT
        qn.QaidID,
        ISNULL(qn.DocumentWait,0) AS QaidWait,
        ISNULL(qn.Del,0) AS QaidDel
    FROM TblQaidNo qn WITH (NOLOCK)
),
RevenueRows AS (
    SELECT
        b.FatoraID,
        b.DocumentType,
        SUM(CASE WHEN q.TreeID = b.RevenueTreeID THEN ISNULL(q.da,0) - ISNULL(q.ma,0) ELSE 0 END) AS RevenueAmount,
        SUM(CASE WHEN q.TreeID = b.RevenueTreeID THEN 1 ELSE 0 END) AS RevenueLineCount
    FROM InvoiceBase b
    LEFT JOIN TblQaid q WITH (NOLOCK) ON q.QaidID = b.QaidID
    GROUP BY b.FatoraID, b.DocumentType
)
SELECT
    b.FatoraID,
    b.DocumentType,
    b.DocumentNo,
    b.DocumentDate,
    b.SheetName,
    b.CustomerName,
    b.QaidID,
    b.InvoiceWait,
    b.InvoiceDel,
    b.CurrFatoraAlsafy,
    b.CurrFatoraTotal,
    b.LinesTotal,
    b.ItemRowsCount,
    b.RevenueTreeID,
    ISNULL(qh.QaidWait, -1) AS QaidWait,
    ISNULL(qh.QaidDel, -1) AS QaidDel,
    ISNULL(qt.TotalDebit, 0) AS QaidDebit,
    ISNULL(qt.TotalCredit, 0) AS QaidCredit,
    ISNULL(rr.RevenueAmount, 0) AS RevenueAmount,
    ISNULL(rr.RevenueLineCount, 0) AS RevenueLineCount,
    CASE
        WHEN b.InvoiceDel = 1 THEN N'فاتورة محذوفة - مستبعدة'
        WHEN b.InvoiceWait <> 0 THEN N'فاتورة معلقة/غير معتمدة - مستبعدة'
        WHEN b.ItemRowsCount <= 0 THEN N'فاتورة بلا أصناف - مستبعدة'
        WHEN b.QaidID = 0 THEN N'فاتورة معتمدة بلا قيد'
        WHEN qh.QaidID IS NULL THEN N'QaidID موجود لكن القيد غير موجود'
        WHEN ISNULL(qh.QaidWait,0) = 1 THEN N'قيد الفاتورة منتظر'
        WHEN ABS(ISNULL(qt.TotalDebit,0) - ISNULL(qt.TotalCredit,0)) > @tolerance THEN N'القيد غير متوازن'
        WHEN b.RevenueTreeID > 0 AND ISNULL(rr.RevenueLineCount,0) = 0 THEN N'القيد لا يحتوي حساب مبيعات الدفتر'
        WHEN b.RevenueTreeID > 0 AND ABS(ISNULL(b.CurrFatoraTotal,0) - ISNULL(rr.RevenueAmount,0)) > @tolerance THEN N'قيمة حساب المبيعات لا تطابق إجمالي الفاتورة'
        ELSE N'مؤهلة لإعادة الاعتماد'
    END AS IssueType,
    CASE
        WHEN b.InvoiceDel = 0 AND b.InvoiceWait = 0 AND b.ItemRowsCount > 0 THEN 1 ELSE 0
    END AS IsExecutable
FROM InvoiceBase b
LEFT JOIN QaidHeader qh ON qh.QaidID = b.QaidID
LEFT JOIN QaidTotals qt ON qt.QaidID = b.QaidID
LEFT JOIN RevenueRows rr ON rr.FatoraID = b.FatoraID AND rr.DocumentType = b.DocumentType
ORDER BY b.FatoraID"

        Return SilaSqlExecutor.ExecuteLookup(sqlText, parameters.ToArray(), logContext)
    End Function

    ''' <summary>
    ''' The counters overlap, so one invoice can add to several of them; an empty, unbalanced
    ''' invoice counts in both EmptyCount and UnbalancedQaidCount. WaitingCount counts only
    ''' InvoiceWait = 1, so other non-zero wait values appear in neither Waiting nor Approved.
    ''' IssueCount counts rows whose IssueType differs from the query's ELSE label.
    ''' </summary>
    Private Shared Function BuildStats(rows As DataTable) As ReapprovalPreviewStats
        Dim stats As New ReapprovalPreviewStats()
        If rows Is Nothing Then Return stats

        For Each row As DataRow In rows.Rows
            stats.TotalCount += 1
            If ReadInt(row, "InvoiceWait") = 1 Then stats.WaitingCount += 1
            If ReadInt(row, "InvoiceWait") = 0 Then stats.ApprovedCount += 1
            If ReadInt(row, "InvoiceDel") = 1 Then stats.DeletedCount += 1
            If ReadInt(row, "ItemRowsCount") <= 0 Then stats.EmptyCount += 1
            If ReadInt(row, "QaidID") <= 0 Then stats.WithoutQaidCount += 1
            If Math.Abs(ReadDecimal(row, "QaidDebit") - ReadDecimal(row, "QaidCredit")) > Tolerance Then stats.UnbalancedQaidCount += 1
            If ReadString(row, "IssueType") <> "مؤهلة لإعادة الاعتماد" Then stats.IssueCount += 1
            If IsExecutablePreviewRow(row) Then stats.ExecutableCount += 1
        Next

        Return stats
    End Function

    ''' <summary>
    ''' Repeats the query's IsExecutable conditions on the row itself. A row missing these columns
    ''' reads them as 0 through ReadInt and is therefore never executable.
    ''' </summary>
    Private Shared Function IsExecutablePreviewRow(row As DataRow) As Boolean
        If row Is Nothing Then Return False
        Return ReadInt(row, "IsExecutable") = 1 AndAlso
               ReadInt(row, "InvoiceDel") = 0 AndAlso
               ReadInt(row, "InvoiceWait") = 0 AndAlso
               ReadInt(row, "ItemRowsCount") > 0
    End Function

    Private Shared Function GetExecutableRows(rows As DataTable) As List(Of DataRow)
        Dim executableRows As New List(Of DataRow)()
        If rows Is Nothing Then Return executableRows
        For Each row As DataRow In rows.Rows
            If IsExecutablePreviewRow(row) Then executableRows.Add(row)
        Next
        ' Sorting by DocumentType and then FatoraID gives batches across several sheets a
        ' repeatable order. The batch index depends on that order staying the same between calls.
        executableRows.Sort(Function(left, right)
                                Dim leftDocumentType As Integer = ReadInt(left, "DocumentType")
                                Dim rightDocumentType As Integer = ReadInt(right, "DocumentType")
                                If leftDocumentType <> rightDocumentType Then
                                    Return leftDocumentType.CompareTo(rightDocumentType)
                                End If
                                Return ReadInt(left, "FatoraID").CompareTo(ReadInt(right, "FatoraID"))
                            End Function)
        Return executableRows
    End Function

    ''' <summary>
    ''' Compares requested ids with the ids returned, using DocumentNo when the request used
    ''' document numbers. Requesting [5, 9, 12] when rows hold 5 and 12 gives [9]. A non-numeric
    ''' DocumentNo reads as 0 and matches nothing.
    ''' </summary>
    Private Shared Function FindMissingInvoiceIds(draft As SilaInvoiceReapprovalDraft,
                                                  rows As DataTable) As List(Of Integer)
        Dim missing As New List(Of Integer)()
        If draft Is Nothing OrElse draft.ScopeType <> "multi_ids" OrElse draft.InvoiceIds Is Nothing Then Return missing

        Dim found As New List(Of Integer)()
        If rows IsNot Nothing Then
            For Each row As DataRow In rows.Rows
                Dim fatoraId As Integer = ReadInt(row, If(draft.UseDocumentNo, "DocumentNo", "FatoraID"))
                If fatoraId > 0 AndAlso Not found.Contains(fatoraId) Then found.Add(fatoraId)
            Next
        End If

        For Each fatoraId As Integer In draft.InvoiceIds
            If fatoraId > 0 AndAlso Not found.Contains(fatoraId) Then missing.Add(fatoraId)
        Next

        Return missing
    End Function

    Private Shared Function FormatIntegerList(values As List(Of Integer)) As String
        If values Is Nothing OrElse values.Count = 0 Then Return ""
        Return String.Join("، ", values.ConvertAll(Function(id) id.ToString(CultureInfo.InvariantCulture)).ToArray())
    End Function

    ''' <summary>
    ''' Fills only fields the reapproval call left blank or zero, so values it did return are kept.
    ''' A Net of exactly 0 is also replaced by CurrFatoraAlsafy from the preview row.
    ''' </summary>
    Private Shared Sub ApplyPreviewMetadata(result As VelratoInvoiceReapprovalLineResult,
                                            row As DataRow)
        If result Is Nothing OrElse row Is Nothing Then Return
        If result.DocumentType <= 0 Then result.DocumentType = ReadInt(row, "DocumentType")
        If String.IsNullOrWhiteSpace(result.DocumentNo) Then result.DocumentNo = ReadString(row, "DocumentNo")
        If String.IsNullOrWhiteSpace(result.DocumentDate) Then result.DocumentDate = ReadString(row, "DocumentDate")
        If String.IsNullOrWhiteSpace(result.SheetName) Then result.SheetName = ReadString(row, "SheetName")
        If String.IsNullOrWhiteSpace(result.CustomerName) Then result.CustomerName = ReadString(row, "CustomerName")
        If result.Net = 0D Then result.Net = ReadDecimal(row, "CurrFatoraAlsafy")
        If result.OldQaidID = 0 Then result.OldQaidID = ReadInt(row, "QaidID")
        If String.IsNullOrWhiteSpace(result.BeforeStatus) Then result.BeforeStatus = ReadString(row, "IssueType")
        If String.IsNullOrWhiteSpace(result.AfterStatus) Then result.AfterStatus = If(result.Succeeded, "تمت إعادة الاعتماد", "فشل التنفيذ")
        If Not result.Succeeded AndAlso String.IsNullOrWhiteSpace(result.ExclusionOrErrorReason) Then
            result.ExclusionOrErrorReason = result.ErrorMessage
        End If
    End Sub

    Private Shared Sub AddIntegerListCondition(whereParts As List(Of String),
                                               parameters As List(Of SqlParameter),
                                               columnExpression As String,
                                               values As List(Of Integer),
                                               parameterPrefix As String)
        If whereParts Is Nothing OrElse parameters Is Nothing Then Return
        If values Is Nothing OrElse values.Count = 0 Then
            whereParts.Add("1 = 0")
            Return
        End If

        Dim refs As New List(Of String)()
        For i As Integer = 0 To values.Count - 1
            Dim paramName As String = "@" & parameterPrefix & "_" & i.ToString(CultureInfo.InvariantCulture)
            refs.Add(paramName)
            parameters.Add(New SqlParameter(paramName, SqlDbType.Int) With {.Value = values(i)})
        Next
        whereParts.Add(columnExpression & " IN (" & String.Join(", ", refs.ToArray()) & ")")
    End Sub

    ''' <summary>
    ''' Limits an all-sheets query to sales sheets the current context may use. When none are
    ''' permitted the empty list becomes "1 = 0" and the preview finds nothing.
    ''' </summary>
    Private Shared Sub AddAllowedSalesSheetCondition(whereParts As List(Of String),
                                                     parameters As List(Of SqlParameter),
                                                     logContext As SilaAiLogContext)
        If whereParts Is Nothing OrElse parameters Is Nothing Then Return

        Dim sheets As DataTable = LoadSalesSheets(logContext)
        Dim allowedSheetIds As New List(Of Integer)()
        If sheets IsNot Nothing Then
            For Each row As DataRow In sheets.Rows
                Dim sheetId As Integer = ReadInt(row, "SheetID")
                If sheetId > 0 AndAlso SilaPermissionService.CanUseSheetForCurrentContext(sheetId, logContext) Then
                    allowedSheetIds.Add(sheetId)
                End If
            Next
        End If

        AddIntegerListCondition(whereParts, parameters, "f.DocumentType", allowedSheetIds, "allowed_sheet")
    End Sub

    Private Shared Sub LogPreviewExclusions(stats As ReapprovalPreviewStats,
                                            logContext As SilaAiLogContext)
    End Sub

    ''' <summary>
    ''' Shows the scope and each overlapping counter. The batch note appears only above
    ''' MaxExecuteCount, matching the keyboard choice in ContinueDraft. The final TrimEnd drops the
    ''' trailing line break.
    ''' </summary>
    Private Shared Function BuildPreviewMessage(draft As SilaInvoiceReapprovalDraft,
                                                stats As ReapprovalPreviewStats) As String
        Dim sb As New StringBuilder()
        sb.AppendLine("سيتم فحص إعادة اعتماد فواتير المبيعات:")
        sb.AppendLine("الدفتر: " & DescribeSheetScope(draft))
        sb.AppendLine("النطاق: " & DescribeScope(draft))
        sb.AppendLine()
        sb.AppendLine("عدد الفواتير: " & stats.TotalCount.ToString(CultureInfo.InvariantCulture))
        sb.AppendLine("فواتير معتمدة مؤهلة: " & stats.ExecutableCount.ToString(CultureInfo.InvariantCulture))
        sb.AppendLine("فواتير معلقة مستبعدة: " & stats.WaitingCount.ToString(CultureInfo.InvariantCulture))
        sb.AppendLine("فواتير محذوفة مستبعدة: " & stats.DeletedCount.ToString(CultureInfo.InvariantCulture))
        sb.AppendLine("فواتير بلا أصناف مستبعدة: " & stats.EmptyCount.ToString(CultureInfo.InvariantCulture))
        sb.AppendLine("فواتير بلا قيد: " & stats.WithoutQaidCount.ToString(CultureInfo.InvariantCulture))
        sb.AppendLine("قيود غير متوازنة: " & stats.UnbalancedQaidCount.ToString(CultureInfo.InvariantCulture))
        If draft.MissingIds IsNot Nothing AndAlso draft.MissingIds.Count > 0 Then
            sb.AppendLine("لم أجد الفواتير: " & FormatIntegerList(draft.MissingIds))
        End If
        If stats.ExecutableCount > MaxExecuteCount Then
            sb.AppendLine()
            sb.AppendLine("النطاق كبير. يمكن تنفيذه على دفعات آمنة، كل دفعة " & MaxExecuteCount.ToString(CultureInfo.InvariantCulture) & " فاتورة.")
        End If
        sb.AppendLine()
        sb.AppendLine("لن يتم التنفيذ إلا بعد الضغط على زر التنفيذ.")
        Return sb.ToString().TrimEnd()
    End Function

    ''' <summary>
    ''' Callers pass allowExecute and allowBatch so that at most one of them is True. Dry run and
    ''' cancel are always present.
    ''' </summary>
    Private Shared Function BuildConfirmationKeyboard(sessionId As String,
                                                      allowExecute As Boolean,
                                                      allowBatch As Boolean) As InlineKeyboardMarkup
        Dim rows As New List(Of InlineKeyboardButton())()
        If allowExecute Then
            rows.Add(New InlineKeyboardButton() {
                VelratoTelegramInlinePicker.BuildCallbackButton("تنفيذ إعادة الاعتماد", "invreapp_exec|" & sessionId, Nothing)
            })
        End If
        If allowBatch Then
            rows.Add(New InlineKeyboardButton() {
                VelratoTelegramInlinePicker.BuildCallbackButton("تنفيذ على دفعات", "invreapp_batch|" & sessionId, Nothing)
            })
        End If
        rows.Add(New InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton("تنفيذ كتجربة فقط / Dry Run", "invreapp_dry|" & sessionId, Nothing)
        })
        rows.Add(New InlineKeyboardButton() {
            VelratoTelegramInlinePicker.BuildCallbackButton("إلغاء", "invreapp_cancel|" & sessionId, Nothing)
        })
        Return New InlineKeyboardMarkup(rows)
    End Function

    Private Shared Function BuildBatchContinuationKeyboard(sessionId As String) As InlineKeyboardMarkup
        Dim rows As New List(Of InlineKeyboardButton())() From {
            New InlineKeyboardButton() {
                VelratoTelegramInlinePicker.BuildCallbackButton("متابعة الدفعة التالية", "invreapp_next|" & sessionId, Nothing)
            },
            New InlineKeyboardButton() {
                VelratoTelegramInlinePicker.BuildCallbackButton("إيقاف", "invreapp_stop|" & sessionId, Nothing)
            }
        }
        Return New InlineKeyboardMarkup(rows)
    End Function

    ''' <summary>
    ''' Each button carries the session id and the sheet id as the third callback part that
    ''' ProcessCallback reads. Options that are Nothing or have a non-positive id are skipped, and
    ''' Nothing is returned when no button remains.
    ''' </summary>
    Private Shared Function BuildSheetKeyboard(sessionId As String,
                                               options As List(Of VelratoSuggestionOption),
                                               logContext As SilaAiLogContext) As InlineKeyboardMarkup
        Dim rows As New List(Of InlineKeyboardButton())()
        If options IsNot Nothing Then
            For Each sheetOption As VelratoSuggestionOption In options
                If sheetOption Is Nothing OrElse sheetOption.EntityId <= 0 Then Continue For
                Dim callbackData As String = "invreapp_sheet|" & sessionId & "|" & sheetOption.EntityId.ToString(CultureInfo.InvariantCulture)
                Dim label As String = sheetOption.EntityId.ToString(CultureInfo.InvariantCulture) & " - " & sheetOption.Label
                rows.Add(New InlineKeyboardButton() {
                    VelratoTelegramInlinePicker.BuildCallbackButton(label, callbackData, logContext)
                })
            Next
        End If
        If rows.Count = 0 Then Return Nothing
        Return New InlineKeyboardMarkup(rows)
    End Function

    ''' <summary>
    ''' Keeps an existing SessionId, otherwise takes the first 12 of the 32 hex characters of a new
    ''' Guid. Because the id is set before serialization, the stored JSON carries it, and a draft
    ''' read back resumes with the same id unless it is cleared.
    ''' </summary>
    Private Shared Function SaveDraftSession(chatId As Long,
                                             draft As SilaInvoiceReapprovalDraft,
                                             pendingType As String,
                                             options As List(Of VelratoSuggestionOption)) As SilaPendingPlanSession
        If String.IsNullOrWhiteSpace(draft.SessionId) Then
            draft.SessionId = Guid.NewGuid().ToString("N").Substring(0, 12)
        End If

        Dim session As New SilaPendingPlanSession() With {
            .SessionId = draft.SessionId,
            .ChatId = chatId,
            .UserText = draft.OriginalText,
            .OriginalUserText = draft.OriginalText,
            .RouteType = RouteType,
            .ExpectedEntityType = pendingType,
            .LastPromptType = pendingType
        }
        session.SemanticSignature = "invoice_reapproval:" & draft.SheetId.ToString(CultureInfo.InvariantCulture) & ":" & draft.ScopeType
        session.PendingPlanJson = Newtonsoft.Json.JsonConvert.SerializeObject(draft)
        session.PendingEntityType = pendingType
        session.CreatedAt = DateTime.Now
        ' Sessions expire 15 minutes after each save. A user who waits longer at any prompt gets
        ' the expired or already-used failure from ProcessCallback.
        session.ExpiresAt = DateTime.Now.AddMinutes(15)
        session.Options = If(options, New List(Of VelratoSuggestionOption)())
        SilaAiSessionStore.SavePendingPlan(session)
        Return session
    End Function

    ''' <summary>
    ''' Lists every sheet of type 1 in SheetID order without permission filtering. Callers apply
    ''' CanUseSheetForCurrentContext themselves.
    ''' </summary>
    Private Shared Function LoadSalesSheets(logContext As SilaAiLogContext) As DataTable
        Return SilaSqlExecutor.ExecuteLookup(
            "SELECT SheetID, ISNULL(SheetName, N'') AS SheetName" & vbCrLf &
            "FROM TblSheet WITH (NOLOCK)" & vbCrLf &
            "WHERE ISNULL(DocumentType, 0) = 1" & vbCrLf &
            "ORDER BY SheetID",
            New SqlParameter() {},
            logContext)
    End Function

    ''' <summary>
    ''' Returns Nothing without querying for ids of 0 or less. It also returns Nothing for any sheet
    ''' that is not of type 1, so callers treat a non-sales sheet as invalid.
    ''' </summary>
    Private Shared Function LoadSalesSheetById(sheetId As Integer,
                                               logContext As SilaAiLogContext) As DataRow
        If sheetId <= 0 Then Return Nothing
        Dim tbl As DataTable = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 1 SheetID, ISNULL(SheetName, N'') AS SheetName" & vbCrLf &
            "FROM TblSheet WITH (NOLOCK)" & vbCrLf &
            "WHERE SheetID=@sheet_id" & vbCrLf &
            "  AND ISNULL(DocumentType, 0) = 1",
            New SqlParameter() {New SqlParameter("@sheet_id", SqlDbType.Int) With {.Value = sheetId}},
            logContext)
        If tbl Is Nothing OrElse tbl.Rows.Count = 0 Then Return Nothing
        Return tbl.Rows(0)
    End Function

    ''' <summary>
    ''' The column names must match the keys written in AddLineResultRow. Both the single run and
    ''' the batches use this schema for their PDF reports.
    ''' </summary>
    Private Shared Function BuildResultTable() As DataTable
        Dim table As New DataTable("InvoiceReapprovalResult")
        table.Columns.Add("FatoraID", GetType(Integer))
        table.Columns.Add("DocumentNo", GetType(String))
        table.Columns.Add("DocumentDate", GetType(String))
        table.Columns.Add("DocumentType", GetType(Integer))
        table.Columns.Add("SheetName", GetType(String))
        table.Columns.Add("CustomerName", GetType(String))
        table.Columns.Add("Net", GetType(Decimal))
        table.Columns.Add("OldQaidID", GetType(Integer))
        table.Columns.Add("FinalQaidID", GetType(Integer))
        table.Columns.Add("BeforeStatus", GetType(String))
        table.Columns.Add("AfterStatus", GetType(String))
        table.Columns.Add("QaidStatus", GetType(String))
        table.Columns.Add("AccountBalanceStatus", GetType(String))
        table.Columns.Add("ItemStatus", GetType(String))
        table.Columns.Add("ResultStatus", GetType(String))
        table.Columns.Add("ExclusionOrErrorReason", GetType(String))
        table.Columns.Add("ErrorMessage", GetType(String))
        Return table
    End Function

    ''' <summary>
    ''' Null strings on the line result are stored as empty text, so the PDF builder never receives
    ''' DBNull from this table.
    ''' </summary>
    Private Shared Sub AddLineResultRow(dt As DataTable,
                                        result As VelratoInvoiceReapprovalLineResult)
        If dt Is Nothing OrElse result Is Nothing Then Return
        Dim row As DataRow = dt.NewRow()
        row("FatoraID") = result.FatoraID
        row("DocumentNo") = If(result.DocumentNo, "")
        row("DocumentDate") = If(result.DocumentDate, "")
        row("DocumentType") = result.DocumentType
        row("SheetName") = If(result.SheetName, "")
        row("CustomerName") = If(result.CustomerName, "")
        row("Net") = result.Net
        row("OldQaidID") = result.OldQaidID
        row("FinalQaidID") = result.FinalQaidID
        row("BeforeStatus") = If(result.BeforeStatus, "")
        row("AfterStatus") = If(result.AfterStatus, "")
        row("QaidStatus") = If(result.QaidStatus, "")
        row("AccountBalanceStatus") = If(result.AccountBalanceStatus, "")
        row("ItemStatus") = If(result.ItemStatus, "")
        row("ResultStatus") = If(result.ResultStatus, "")
        row("ExclusionOrErrorReason") = If(result.ExclusionOrErrorReason, "")
        row("ErrorMessage") = If(result.ErrorMessage, "")
        dt.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Returns Nothing with no failure message when there are no rows, and Nothing with the
    ''' exception text when building or exporting throws. Callers still check File.Exists before
    ''' attaching the file. The file name carries a timestamp down to the second.
    ''' </summary>
    Private Shared Function ExportResultPdf(title As String,
                                            draft As SilaInvoiceReapprovalDraft,
                                            rows As DataTable,
                                            logContext As SilaAiLogContext,
                                            ByRef failureMessage As String) As SilaPdfExportResult
        failureMessage = ""
        If rows Is Nothing OrElse rows.Rows.Count = 0 Then Return Nothing
        Try
            Dim table As SilaGenericTableReport = SilaGenericTableReportBuilder.Build(
                New SilaQueryPlan() With {.Domain = "invoices", .Measure = RouteType, .QueryShape = "audit"},
                rows,
                logContext)
            If table Is Nothing Then Return Nothing
            table.Title = title
            table.Caption = title
            table.FileName = "invoice_reapproval_" & DateTime.Now.ToString("yyyyMMdd_HHmmss", CultureInfo.InvariantCulture) & ".pdf"
            ' The metadata lines are cleared first, so the report shows only the sheet, scope and
            ' report time added here.
            table.MetadataLines.Clear()
            table.MetadataLines.Add("الدفتر: " & DescribeSheetScope(draft))
            table.MetadataLines.Add("النطاق: " & DescribeScope(draft))
            table.MetadataLines.Add("تاريخ التقرير: " & DateTime.Now.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture))
            table.UseGrayHeader = True
            Return SilaPdfResultExporter.Export(table, logContext)
        Catch ex As Exception
            failureMessage = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Matches the scope names set by ParseScope and ResolveDateRange. Any other value, including
    ''' "unknown", is shown as the not-specified text.
    ''' </summary>
    Private Shared Function DescribeScope(draft As SilaInvoiceReapprovalDraft) As String
        If draft Is Nothing Then Return ""
        Select Case draft.ScopeType
            Case "single"
                If draft.UseDocumentNo Then Return "رقم المستند " & draft.DocumentNoText
                Return "فاتورة FatoraID " & draft.FatoraID.ToString(CultureInfo.InvariantCulture)
            Case "multi_ids"
                Return "الفواتير: " & FormatIntegerList(draft.InvoiceIds)
            Case "number_range"
                If draft.UseDocumentNo Then Return "أرقام المستندات من " & draft.FromNumber.ToString(CultureInfo.InvariantCulture) & " إلى " & draft.ToNumber.ToString(CultureInfo.InvariantCulture)
                Return "من FatoraID " & draft.FromNumber.ToString(CultureInfo.InvariantCulture) & " إلى " & draft.ToNumber.ToString(CultureInfo.InvariantCulture)
            Case "date_range"
                Return "من " & draft.FromDate & " إلى " & draft.ToDate
            Case "all"
                If Not String.IsNullOrWhiteSpace(draft.FromDate) AndAlso Not String.IsNullOrWhiteSpace(draft.ToDate) Then
                    Return "كل الفواتير المؤهلة من " & draft.FromDate & " إلى " & draft.ToDate
                End If
                Return "كل الفواتير المؤهلة"
        End Select
        Return "غير محدد"
    End Function

    Private Shared Function DescribeSheetScope(draft As SilaInvoiceReapprovalDraft) As String
        If draft Is Nothing Then Return ""
        If draft.AllSheets Then Return "كل دفاتر المبيعات المسموحة"
        Return draft.SheetId.ToString(CultureInfo.InvariantCulture) & " - " & draft.SheetName
    End Function

    ''' <summary>
    ''' Returns Nothing for blank or unreadable JSON, and callers turn that into a user-facing
    ''' failure. A draft that parses is normalized before use.
    ''' </summary>
    Private Shared Function DeserializeDraft(json As String) As SilaInvoiceReapprovalDraft
        If String.IsNullOrWhiteSpace(json) Then Return Nothing
        Try
            Dim draft As SilaInvoiceReapprovalDraft =
                Newtonsoft.Json.JsonConvert.DeserializeObject(Of SilaInvoiceReapprovalDraft)(json)
            NormalizeDraft(draft)
            Return draft
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' JSON can carry null for the list properties, so each list is replaced with an empty one,
    ''' which the batch code can then call Contains and Add on.
    ''' </summary>
    Private Shared Sub NormalizeDraft(draft As SilaInvoiceReapprovalDraft)
        If draft Is Nothing Then Return
        If draft.InvoiceIds Is Nothing Then draft.InvoiceIds = New List(Of Integer)()
        If draft.MissingIds Is Nothing Then draft.MissingIds = New List(Of Integer)()
        If draft.ProcessedIds Is Nothing Then draft.ProcessedIds = New List(Of Integer)()
        If draft.FailedIds Is Nothing Then draft.FailedIds = New List(Of Integer)()
        If String.IsNullOrWhiteSpace(draft.SheetName) AndAlso draft.AllSheets Then
            draft.SheetName = "كل دفاتر المبيعات المسموحة"
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 for a missing row, a missing column or DBNull, and for any value whose invariant
    ''' text is not a whole number, such as "12.5".
    ''' </summary>
    Private Shared Function ReadInt(row As DataRow,
                                    columnName As String) As Integer
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row(columnName) Is DBNull.Value Then Return 0
        Dim value As Integer = 0
        Integer.TryParse(Convert.ToString(row(columnName), CultureInfo.InvariantCulture), value)
        Return value
    End Function

    ''' <summary>
    ''' Parses the invariant text with NumberStyles.Any and returns 0 for missing, null or
    ''' unparsable values.
    ''' </summary>
    Private Shared Function ReadDecimal(row As DataRow,
                                        columnName As String) As Decimal
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row(columnName) Is DBNull.Value Then Return 0D
        Dim value As Decimal = 0D
        Decimal.TryParse(Convert.ToString(row(columnName), CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, value)
        Return value
    End Function

    Private Shared Function ReadString(row As DataRow,
                                       columnName As String) As String
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row(columnName) Is DBNull.Value Then Return ""
        Return Convert.ToString(row(columnName)).Trim()
    End Function

    ''' <summary>
    ''' Everything here goes through JSON between steps, so each property needs a public getter and
    ''' setter to survive the round trip. CurrentIndex is a position in the sorted executable list,
    ''' not an invoice id.
    ''' </summary>
    Private Class SilaInvoiceReapprovalDraft
        Public Property SessionId As String = ""
        Public Property ChatId As Long
        Public Property OriginalText As String = ""
        Public Property SheetId As Integer
        Public Property SheetName As String = ""
        Public Property AllSheets As Boolean = False
        Public Property ScopeType As String = "unknown"
        Public Property FatoraID As Integer
        Public Property InvoiceIds As New List(Of Integer)()
        Public Property MissingIds As New List(Of Integer)()
        Public Property DocumentNoText As String = ""
        Public Property UseDocumentNo As Boolean = False
        Public Property FromNumber As Integer
        Public Property ToNumber As Integer
        Public Property FromDate As String = ""
        Public Property ToDate As String = ""
        Public Property InvoiceCount As Integer
        Public Property ExecutableCount As Integer
        Public Property CurrentIndex As Integer = 0
        Public Property ProcessedIds As New List(Of Integer)()
        Public Property FailedIds As New List(Of Integer)()
        Public Property CreatedAt As DateTime = DateTime.Now
    End Class

    ''' <summary>
    ''' Filled by BuildStats for one set of preview rows and never stored, so each step works out
    ''' its counts again from fresh rows.
    ''' </summary>
    Private Class ReapprovalPreviewStats
        Public Property TotalCount As Integer
        Public Property ApprovedCount As Integer
        Public Property WaitingCount As Integer
        Public Property DeletedCount As Integer
        Public Property EmptyCount As Integer
        Public Property WithoutQaidCount As Integer
        Public Property UnbalancedQaidCount As Integer
        Public Property IssueCount As Integer
        Public Property ExecutableCount As Integer
    End Class
End Class
