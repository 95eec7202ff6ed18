' Routes chat input for an accounting assistant through authorization, session checks and a fixed
' sequence of domain services. Input is free text, inline-button callbacks or invoice and
' inventory item inputs. Text that no service claims can become a query plan, which is normalized,
' enriched, permission-checked, resolved and then turned into validated SQL whose rows are
' projected into the reply. When resolution finds several matches, a pending plan session is saved
' in SilaAiSessionStore and later resumed by a "pick" callback or a short clarifying reply. The
' store also keeps the rolling conversation memory. Every reply goes through FinalizeResult, which
' stamps the request id and writes the runtime log and user history.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json

''' <summary>
''' Holds only shared members, and the private constructor stops instances being created. State that
''' outlives one call is kept in SilaAiSessionStore and the other services, not in fields here.
''' </summary>
Public NotInheritable Class SilaAiOrchestrator
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Takes a snapshot of the caller's authorization context: chat, Telegram user, licence work
    ''' and the authenticated session object at this moment. The Try result is ignored, so whatever
    ''' the lookup leaves in session, possibly Nothing, is captured. AuthorizeResourceUse later
    ''' compares this exact session object by reference, so the snapshot has to be taken before the
    ''' work it guards begins.
    ''' </summary>
    Friend Shared Function CaptureResourceUse(chatId As Long, telegramUserId As Long, work As SilaLicenseWork) As SilaAiResourceUse
        Dim session As SilaTelegramAuthSession = Nothing
        SilaTelegramAuthService.TryGetAuthenticatedSession(chatId, session, Nothing)
        Return New SilaAiResourceUse(chatId, telegramUserId, session, work)
    End Function

    ''' <summary>
    ''' Decides whether a captured use may still draw on the AI resource, by one of three routes.
    ''' Web uses are judged only on web-channel, licence and seat state. On the Legacy licence
    ''' route, a missing use passes and a given one only needs current work. Any other route demands
    ''' a Grouped-route use whose Telegram session is still the same object, then evaluates, or with
    ''' acquire True acquires, the "AI" resource licence for that user. All callers in this file
    ''' leave acquire False, so they only evaluate.
    ''' </summary>
    Friend Shared Function AuthorizeResourceUse(chatId As Long, use As SilaAiResourceUse, Optional acquire As Boolean = False) As Boolean
        ' Web uses return here without looking up the current route or any Telegram session. The
        ' use must still carry licence work, and that work must be current.
        If use IsNot Nothing AndAlso use.IsWeb Then
            Return use.ChatId = chatId AndAlso VelratoAiChannelPolicy.IsWebChat(chatId) AndAlso use.Work IsNot Nothing _
                AndAlso SilaActivationRuntime.IsLicenseWorkCurrent(use.Work) _
                AndAlso VelratoModuleAccessService.HasVelratoAiLicence() AndAlso VelratoWebSeats.RouteAllowsWeb()
        End If

        ' Captured on every call, so a licence route change made after the use was captured is
        ' seen here.
        Dim currentWork = SilaActivationRuntime.CaptureLicenseWork()
        If currentWork.Route = SilaLicenseRoute.Legacy Then
            ' Callers that pass no resourceUse (its default is Nothing) are let through on the
            ' Legacy route.
            Return use Is Nothing OrElse SilaActivationRuntime.IsLicenseWorkCurrent(use.Work)
        End If

        ' Outside the Legacy route a missing use is refused, and so is one whose chat differs from
        ' the caller's, whose user id is not positive, or whose work is not a current
        ' Grouped-route work.
        If use Is Nothing OrElse use.Work Is Nothing OrElse use.ChatId <> chatId OrElse use.TelegramUserId <= 0 _
            OrElse use.Work.Route <> SilaLicenseRoute.Grouped OrElse Not SilaActivationRuntime.IsLicenseWorkCurrent(use.Work) Then
            Return False
        End If

        Dim session As SilaTelegramAuthSession = Nothing
        ' The IsNot test compares object references. Logging in again after the capture produces a
        ' different session object and denies the use, even for the same user. The live session
        ' must also have a positive user number and a licence selection that is still current.
        If Not SilaTelegramAuthService.TryGetAuthenticatedSession(chatId, session, Nothing) _
            OrElse session IsNot use.Session OrElse session.TelegramUserId <> use.TelegramUserId _
            OrElse session.UserNo <= 0 OrElse session.LicenseWork Is Nothing _
            OrElse Not SilaActivationRuntime.IsLicenseSelectionCurrent(session.LicenseWork) Then
            Return False
        End If

        ' Formatted with the invariant culture so the licence subject string does not depend on
        ' the server locale. For example, user 123456789 always becomes "123456789".
        Dim subject = use.TelegramUserId.ToString(CultureInfo.InvariantCulture)
        ' Acquire and evaluate take the same work, resource name and subject. Only the chosen
        ' call's Allowed flag is returned.
        Return If(acquire, SilaActivationRuntime.AcquireResourceLicense(use.Work, "AI", subject).Allowed, _
            SilaActivationRuntime.EvaluateResourceLicense(use.Work, "AI", subject).Allowed)
    End Function

    ''' <summary>
    ''' Each call returns a new response holding the fixed denial text. The text-based entry points
    ''' reuse only its Text inside a SilaProcessResult failure.
    ''' </summary>
    Friend Shared Function ResourceDeniedResponse() As TelegramResponse
        Return New TelegramResponse() With {
            .Text = "تعذر السماح باستخدام الذكاء الاصطناعي. سجّل الدخول بحسابك الفردي وتحقق من مقعد AI للنشاط، ثم أعد المحاولة."
        }
    End Function

    ''' <summary>
    ''' Resumes a conversation from inline-button callback data shaped "action|sessionId|type|id".
    ''' Authorization and login checks come first. Dedicated services claim actions by name and part
    ''' count, and whatever remains must be "pick" or "endpick" against a stored pending session.
    ''' The work is synchronous and each exit wraps its result with Task.FromResult. Branches are
    ''' tested in source order and the first match wins, so moving a branch can change which service
    ''' receives an action.
    ''' </summary>
    Public Shared Function ProcessCallbackSelection(chatId As Long, callbackData As String, Optional resourceUse As SilaAiResourceUse = Nothing) As Task(Of SilaProcessResult)
        ' Checked before a log context exists, so a denial here is not written through
        ' FinalizeResult.
        If Not AuthorizeResourceUse(chatId, resourceUse) Then
            Return Task.FromResult(SilaProcessResult.CreateFailure(ResourceDeniedResponse().Text, ""))
        End If

        ' The raw callback data, or "" when Nothing, is recorded in the context in place of user
        ' text. The original text is filled in later from the pending session.
        Dim logContext As SilaAiLogContext = SilaAiRuntimeLogger.CreateContext(chatId, "", "callback", If(callbackData, ""))

        Try
            ' Expired sessions are purged before any lookup, so a button from an expired session
            ' fails the lookups below instead of resuming it.
            SilaAiSessionStore.CleanupExpired(logContext)
            ' From here an unexpected exception maps to "validation_fail" in
            ' DetermineFailureResponseType, unless a later MarkStage (normalize, resolution,
            ' sql_execute and so on) has moved the stage on.
            SilaAiRuntimeLogger.MarkStage(logContext, "callback_resume")

            If Not SilaTelegramAuthService.HasAuthenticatedSession(chatId, logContext) Then
                Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("يجب تسجيل الدخول أولاً لاستخدام البوت.", ""), "validation_fail"))
            End If

            ' Example: "pick|a1b2c3d4e5f6|Account|42" gives action "pick", session "a1b2c3d4e5f6",
            ' type "account" and id "42". Action and type are trimmed and lower-cased, while
            ' session id and entity id are only trimmed. Data without a pipe yields one part, so
            ' every later field defaults to "".
            Dim parts = (If(callbackData, "")).Split("|"c)
            Dim actionName = If(parts.Length > 0, If(parts(0), ""), "")
            actionName = If(actionName Is Nothing, "", actionName.Trim().ToLowerInvariant())
            Dim sessionId = If(parts.Length > 1, If(parts(1), ""), "")
            sessionId = If(sessionId Is Nothing, "", sessionId.Trim())
            Dim selectedType = If(parts.Length > 2, If(parts(2), ""), "")
            selectedType = If(selectedType Is Nothing, "", selectedType.Trim().ToLowerInvariant())
            Dim selectedId = If(parts.Length > 3, If(parts(3), ""), "")
            selectedId = If(selectedId Is Nothing, "", selectedId.Trim())

            ' Four-part session-backed actions must name a live pending session owned by this chat
            ' before any service sees them. For example, "rw|oldsid|x|y" with an expired session
            ' fails here with the "operation ended" message and never reaches the report wizard.
            ' The looked-up session is discarded, and the pick path below fetches it again.
            If IsSessionBackedCallback(actionName, parts.Length) AndAlso sessionId <> "" Then
                Dim pendingSession As SilaPendingPlanSession = Nothing
                Dim pendingState As String = ""
                If Not SilaAiSessionStore.TryGetPendingPlan(sessionId, chatId, pendingSession, pendingState) OrElse pendingSession Is Nothing Then
                    Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("انتهت هذه العملية. أرسل الطلب من جديد.", ""), "validation_fail"))
                End If
            End If

            ' Reapproval is the only branch taking two- or three-part data, and
            ' IsSessionBackedCallback requires four parts, so reapproval callbacks skip the
            ' session precheck above.
            If (parts.Length = 2 OrElse parts.Length = 3) AndAlso SilaInvoiceReapprovalService.IsCallbackAction(actionName) Then
                Dim reapprovalCallbackResult = SilaInvoiceReapprovalService.ProcessCallback(chatId, callbackData, logContext)
                If reapprovalCallbackResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(reapprovalCallbackResult.MessageText) Then
                    ' Every branch stores the plain-text form of a non-blank reply in conversation
                    ' memory, passing the same 10 used at every call site in this file, so later
                    ' intent building sees it.
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(reapprovalCallbackResult.MessageText), 10)
                End If

                ' No response type is forced here, so FinalizeResult derives it from the result
                ' itself. A Nothing result from the service becomes a generic failure.
                Return Task.FromResult(FinalizeResult(logContext, reapprovalCallbackResult))
            End If

            ' Only two-part data reaches this invoice branch. Four-part "invoice_" actions are
            ' handled further down by the same ProcessInvoiceCallback.
            If parts.Length = 2 AndAlso SilaInvoiceEntryService.IsShortInvoiceItemCreateCallbackAction(actionName) Then
                Dim invoiceCallbackResult = SilaInvoiceEntryService.ProcessInvoiceCallback(chatId, callbackData, logContext)
                If invoiceCallbackResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(invoiceCallbackResult.MessageText) Then
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(invoiceCallbackResult.MessageText), 10)
                End If

                Return Task.FromResult(FinalizeResult(logContext, invoiceCallbackResult))
            End If

            ' The report wizard claims exactly "rw" with four parts. It is listed before the
            ' prefix branches, so no later branch sees "rw".
            If parts.Length = 4 AndAlso String.Equals(actionName, "rw", StringComparison.OrdinalIgnoreCase) Then
                Dim reportCallbackResult = SilaReportWizardService.ProcessWizardCallback(chatId, callbackData, logContext)
                If reportCallbackResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(reportCallbackResult.MessageText) Then
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(reportCallbackResult.MessageText), 10)
                End If

                Return Task.FromResult(FinalizeResult(logContext, reportCallbackResult))
            End If

            ' The named-service checks run before the prefix checks below. An action that both a
            ' service's IsCallbackAction and a prefix would accept goes to the service.
            If parts.Length = 4 AndAlso SilaInvoiceBatchPrintWizardService.IsCallbackAction(actionName) Then
                Dim batchPrintResult = SilaInvoiceBatchPrintWizardService.ProcessCallback(chatId, callbackData, logContext)
                If batchPrintResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(batchPrintResult.MessageText) Then
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(batchPrintResult.MessageText), 10)
                End If

                Return Task.FromResult(FinalizeResult(logContext, batchPrintResult))
            End If

            ' Receipt batch printing is tested before the "receipt_" prefix branch, so any action
            ' it claims never reaches SilaReceiptEntryService.
            If parts.Length = 4 AndAlso VelratoReceiptBatchPrintWizardService.IsCallbackAction(actionName) Then
                Dim receiptBatchPrintResult = VelratoReceiptBatchPrintWizardService.ProcessCallback(chatId, callbackData, logContext)
                If receiptBatchPrintResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(receiptBatchPrintResult.MessageText) Then
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(receiptBatchPrintResult.MessageText), 10)
                End If

                Return Task.FromResult(FinalizeResult(logContext, receiptBatchPrintResult))
            End If

            ' Four-part actions claimed by the debt SMS service are handled here.
            If parts.Length = 4 AndAlso SilaDebtSmsService.IsCallbackAction(actionName) Then
                Dim debtSmsCallbackResult = SilaDebtSmsService.ProcessCallback(chatId, callbackData, logContext)
                If debtSmsCallbackResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(debtSmsCallbackResult.MessageText) Then
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(debtSmsCallbackResult.MessageText), 10)
                End If

                Return Task.FromResult(FinalizeResult(logContext, debtSmsCallbackResult))
            End If

            ' Cost accounting callbacks handled here are button actions. Cost-center picks made
            ' through a "pick" callback are routed later by pending type.
            If parts.Length = 4 AndAlso SilaCostAccountingAnalyticsService.IsCallbackAction(actionName) Then
                Dim costCallbackResult = SilaCostAccountingAnalyticsService.ProcessCallback(chatId, callbackData, logContext)
                If costCallbackResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(costCallbackResult.MessageText) Then
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(costCallbackResult.MessageText), 10)
                End If

                Return Task.FromResult(FinalizeResult(logContext, costCallbackResult))
            End If

            ' Any four-part action starting with "receipt_" that no earlier service claimed goes
            ' to receipt entry.
            If parts.Length = 4 AndAlso actionName.StartsWith("receipt_", StringComparison.OrdinalIgnoreCase) Then
                Dim receiptCallbackResult = SilaReceiptEntryService.ProcessReceiptCallback(chatId, callbackData, logContext)
                If receiptCallbackResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(receiptCallbackResult.MessageText) Then
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(receiptCallbackResult.MessageText), 10)
                End If

                Return Task.FromResult(FinalizeResult(logContext, receiptCallbackResult))
            End If

            ' Four-part invoice actions share ProcessInvoiceCallback with the two-part branch
            ' above. The service receives the full callback data and reads its own parts.
            If parts.Length = 4 AndAlso actionName.StartsWith("invoice_", StringComparison.OrdinalIgnoreCase) Then
                Dim invoiceCallbackResult = SilaInvoiceEntryService.ProcessInvoiceCallback(chatId, callbackData, logContext)
                If invoiceCallbackResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(invoiceCallbackResult.MessageText) Then
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(invoiceCallbackResult.MessageText), 10)
                End If

                Return Task.FromResult(FinalizeResult(logContext, invoiceCallbackResult))
            End If

            ' The scenario service is tested before the "journal_" prefix branch, so a
            ' journal-prefixed action that it claims is handled here.
            If parts.Length = 4 AndAlso SilaSmartJournalScenarioService.IsCallbackAction(actionName) Then
                Dim scenarioCallbackResult = SilaSmartJournalScenarioService.ProcessCallback(chatId, callbackData, logContext)
                If scenarioCallbackResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(scenarioCallbackResult.MessageText) Then
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(scenarioCallbackResult.MessageText), 10)
                End If

                Return Task.FromResult(FinalizeResult(logContext, scenarioCallbackResult))
            End If

            ' Journal callbacks are matched either by the "journal_" prefix or by the short action
            ' names the journal service recognizes. The same test appears in
            ' IsSessionBackedCallback.
            If parts.Length = 4 AndAlso (actionName.StartsWith("journal_", StringComparison.OrdinalIgnoreCase) OrElse VelratoJournalEntryService.IsShortJournalCallbackAction(actionName)) Then
                Dim journalCallbackResult = VelratoJournalEntryService.ProcessJournalCallback(chatId, callbackData, logContext)
                If journalCallbackResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(journalCallbackResult.MessageText) Then
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(journalCallbackResult.MessageText), 10)
                End If

                Return Task.FromResult(FinalizeResult(logContext, journalCallbackResult))
            End If

            ' Four-part actions starting with "cash_" go to cash reconciliation.
            If parts.Length = 4 AndAlso actionName.StartsWith("cash_", StringComparison.OrdinalIgnoreCase) Then
                Dim cashCallbackResult = SilaCashReconciliationService.ProcessCashCallback(chatId, callbackData, logContext)
                If cashCallbackResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(cashCallbackResult.MessageText) Then
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(cashCallbackResult.MessageText), 10)
                End If

                Return Task.FromResult(FinalizeResult(logContext, cashCallbackResult))
            End If

            ' Four-part actions starting with "inventory_" go to inventory counting.
            If parts.Length = 4 AndAlso actionName.StartsWith("inventory_", StringComparison.OrdinalIgnoreCase) Then
                Dim inventoryCallbackResult = SilaInventoryCountService.ProcessInventoryCallback(chatId, callbackData, logContext)
                If inventoryCallbackResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(inventoryCallbackResult.MessageText) Then
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(inventoryCallbackResult.MessageText), 10)
                End If

                Return Task.FromResult(FinalizeResult(logContext, inventoryCallbackResult))
            End If

            ' Past this point only four-part "pick" and "endpick" remain. Anything else is logged
            ' as CALLBACK_UNKNOWN together with the raw data and refused as validation_fail.
            If parts.Length <> 4 OrElse (Not String.Equals(actionName, "pick", StringComparison.OrdinalIgnoreCase) AndAlso Not String.Equals(actionName, "endpick", StringComparison.OrdinalIgnoreCase)) Then
                SilaAiRuntimeLogger.WriteRuntimeEvent("CALLBACK_UNKNOWN", "لم يتم التعرف على callback.", New Dictionary(Of String, Object) From {
                    {"chat_id", chatId},
                    {"action", actionName},
                    {"callback_data", If(callbackData, "")}
                })
                Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("بيانات الاختيار غير صالحة.", ""), "validation_fail"))
            End If

            ' The id must parse as an Integer in both cases. "pick" also needs it to be positive,
            ' while "endpick" accepts 0 or a negative id, so "endpick|sid|account|0" passes and
            ' "endpick|sid|account|x" fails.
            Dim entityId As Integer = 0
            If Not Integer.TryParse(selectedId, entityId) OrElse (String.Equals(actionName, "pick", StringComparison.OrdinalIgnoreCase) AndAlso entityId <= 0) Then
                Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("المعرّف المختار غير صالح.", ""), "validation_fail"))
            End If

            Dim pendingPlanSession As SilaPendingPlanSession = Nothing
            Dim pendingSessionState As String = ""
            ' This lookup supplies the session actually used. It also covers four-part data whose
            ' session id was blank, which skipped the precheck and fails here.
            If Not SilaAiSessionStore.TryGetPendingPlan(sessionId, chatId, pendingPlanSession, pendingSessionState) OrElse pendingPlanSession Is Nothing Then
                Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("انتهت جلسة الاختيار. أرسل السؤال مرة أخرى.", ""), "validation_fail"))
            End If

            ' The log context gets the request text that started the pending flow instead of the
            ' callback string.
            logContext.UserText = pendingPlanSession.UserText
            ' A pick normally has to repeat the pending session's entity type. These flags list
            ' the domain combinations where a different selected type is still accepted. For
            ' example, a pending inventory-analysis type accepts only the selected type "item".
            Dim invoiceDraftCallbackCompatible As Boolean = SilaInvoiceEntryService.IsInvoiceDraftCallbackCompatible(pendingPlanSession.PendingEntityType, selectedType, actionName)
            Dim inventoryAnalysisCallbackCompatible As Boolean = VelratoInventoryMovementAnalyzer.IsInventoryAnalysisPendingType(pendingPlanSession.PendingEntityType) AndAlso String.Equals(selectedType, "item", StringComparison.OrdinalIgnoreCase)
            Dim salesReconciliationCallbackCompatible As Boolean = SilaSalesReconciliationAnalyzer.IsPendingType(pendingPlanSession.PendingEntityType) AndAlso String.Equals(selectedType, "account", StringComparison.OrdinalIgnoreCase)
            Dim receiptDraftCallbackCompatible As Boolean = False
            Dim costCallbackCompatible As Boolean = SilaCostAccountingAnalyticsService.IsCostAccountingPendingType(pendingPlanSession.PendingEntityType) AndAlso SilaCostAccountingAnalyticsService.IsCostAccountingPendingType(selectedType)
            ' On a type mismatch that no flag excuses, the session is deleted, so the same stale
            ' button fails at the lookup next time instead of reporting a mismatch again.
            If Not String.Equals(pendingPlanSession.PendingEntityType, selectedType, StringComparison.OrdinalIgnoreCase) AndAlso Not invoiceDraftCallbackCompatible AndAlso Not inventoryAnalysisCallbackCompatible AndAlso Not salesReconciliationCallbackCompatible AndAlso Not receiptDraftCallbackCompatible AndAlso Not costCallbackCompatible Then
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("بيانات الاختيار لم تعد متطابقة.", ""), "validation_fail"))
            End If

            ' "endpick" gets here only after the type check, so an endpick with a mismatched type
            ' also deletes the session, but reports the mismatch instead of ending the session.
            If String.Equals(actionName, "endpick", StringComparison.OrdinalIgnoreCase) Then
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateSuccess("تم إنهاء جلسة الاختيار.", "", 0, "", "", "", "", "application/pdf"), "success"))
            End If

            ' The domain branches from here to the trial-balance branch are tried in order and the
            ' first pending type that matches wins. Every branch accepts only an (id, type) pair
            ' that appears in the session's Options before calling its service. None of them
            ' removes the session itself.
            If SilaSalesReconciliationAnalyzer.IsPendingType(pendingPlanSession.PendingEntityType) Then
                If Not String.Equals(selectedType, "account", StringComparison.OrdinalIgnoreCase) Then
                    Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("الخيار المحدد لمطابقة الفواتير مع الحساب لم يعد صالحاً.", ""), "validation_fail"))
                End If

                ' The option search is case-insensitive on type and exact on id. A button whose id
                ' is not among the offered options fails here, even if the id exists elsewhere in
                ' the data.
                Dim validReconciliationCallback As Boolean = False
                If pendingPlanSession.Options IsNot Nothing Then
                    For Each candidate As VelratoSuggestionOption In pendingPlanSession.Options
                        If candidate IsNot Nothing AndAlso candidate.EntityId = entityId AndAlso String.Equals(candidate.EntityType, selectedType, StringComparison.OrdinalIgnoreCase) Then
                            validReconciliationCallback = True
                            Exit For
                        End If
                    Next
                End If

                If Not validReconciliationCallback Then
                    Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("الخيار المحدد لحساب المبيعات لم يعد صالحاً.", ""), "validation_fail"))
                End If

                ' The full pending session is handed over along with the picked account id. The
                ' revenue account pick is applied by the analyzer, not by the plan-resume logic at
                ' the end of this method.
                Dim reconciliationCallbackResult = SilaSalesReconciliationAnalyzer.ProcessPendingRevenueAccountPick(chatId, pendingPlanSession, entityId, logContext)
                If reconciliationCallbackResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(reconciliationCallbackResult.MessageText) Then
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(reconciliationCallbackResult.MessageText), 10)
                End If

                Return Task.FromResult(FinalizeResult(logContext, reconciliationCallbackResult))
            End If

            ' Both the pending and the selected type must be cost-accounting types, but they need
            ' not be equal, so one cost session can take picks of more than one cost entity type.
            If SilaCostAccountingAnalyticsService.IsCostAccountingPendingType(pendingPlanSession.PendingEntityType) Then
                If Not SilaCostAccountingAnalyticsService.IsCostAccountingPendingType(selectedType) Then
                    Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("الخيار المحدد للمحاسبة التحليلية لم يعد صالحاً.", ""), "validation_fail"))
                End If

                Dim validCostCallback As Boolean = False
                If pendingPlanSession.Options IsNot Nothing Then
                    For Each candidate As VelratoSuggestionOption In pendingPlanSession.Options
                        If candidate IsNot Nothing AndAlso candidate.EntityId = entityId AndAlso String.Equals(candidate.EntityType, selectedType, StringComparison.OrdinalIgnoreCase) Then
                            validCostCallback = True
                            Exit For
                        End If
                    Next
                End If

                If Not validCostCallback Then
                    Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("الخيار المحدد لمركز التكلفة لم يعد صالحاً.", ""), "validation_fail"))
                End If

                Dim costCallbackResult = SilaCostAccountingAnalyticsService.ProcessDraftPick(chatId, pendingPlanSession, selectedType, entityId, logContext)
                If costCallbackResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(costCallbackResult.MessageText) Then
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(costCallbackResult.MessageText), 10)
                End If

                Return Task.FromResult(FinalizeResult(logContext, costCallbackResult))
            End If

            ' Inventory movement analysis accepts only item picks that were offered as options.
            If VelratoInventoryMovementAnalyzer.IsInventoryAnalysisPendingType(pendingPlanSession.PendingEntityType) Then
                If Not String.Equals(selectedType, "item", StringComparison.OrdinalIgnoreCase) Then
                    Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("الخيار المحدد لتحليل الصنف لم يعد صالحاً.", ""), "validation_fail"))
                End If

                Dim validInventoryAnalysis As Boolean = False
                If pendingPlanSession.Options IsNot Nothing Then
                    For Each candidate As VelratoSuggestionOption In pendingPlanSession.Options
                        If candidate IsNot Nothing AndAlso candidate.EntityId = entityId AndAlso String.Equals(candidate.EntityType, selectedType, StringComparison.OrdinalIgnoreCase) Then
                            validInventoryAnalysis = True
                            Exit For
                        End If
                    Next
                End If

                If Not validInventoryAnalysis Then
                    Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("الخيار المحدد لتحليل الصنف لم يعد صالحاً.", ""), "validation_fail"))
                End If

                Dim analysisCallbackResult = VelratoInventoryMovementAnalyzer.ProcessPendingItemPick(chatId, pendingPlanSession, entityId, logContext)
                If analysisCallbackResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(analysisCallbackResult.MessageText) Then
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(analysisCallbackResult.MessageText), 10)
                End If

                Return Task.FromResult(FinalizeResult(logContext, analysisCallbackResult))
            End If

            ' Receipt drafts do no extra type check here. The id and type must still appear
            ' together in Options, so a mismatched type fails the search.
            If SilaReceiptEntryService.IsReceiptDraftPendingType(pendingPlanSession.PendingEntityType) Then
                Dim validReceiptDraftCallback As Boolean = False
                If pendingPlanSession.Options IsNot Nothing Then
                    For Each candidate As VelratoSuggestionOption In pendingPlanSession.Options
                        If candidate IsNot Nothing AndAlso candidate.EntityId = entityId AndAlso String.Equals(candidate.EntityType, selectedType, StringComparison.OrdinalIgnoreCase) Then
                            validReceiptDraftCallback = True
                            Exit For
                        End If
                    Next
                End If

                If Not validReceiptDraftCallback Then
                    Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("الخيار المحدد لمسودة الإيصال لم يعد صالحاً.", ""), "validation_fail"))
                End If

                Dim receiptDraftResult = SilaReceiptEntryService.ProcessDraftPick(chatId, pendingPlanSession, selectedType, entityId, logContext)
                If receiptDraftResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(receiptDraftResult.MessageText) Then
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(receiptDraftResult.MessageText), 10)
                End If

                Return Task.FromResult(FinalizeResult(logContext, receiptDraftResult))
            End If

            ' Invoice drafts are the one domain that can accept an id outside Options: when the
            ' membership search fails, CanInvoiceDraftPickByEntityId may still allow the pick for
            ' this pending and selected type pair.
            If SilaInvoiceEntryService.IsInvoiceDraftPendingType(pendingPlanSession.PendingEntityType) Then
                Dim validInvoiceDraftCallback As Boolean = False
                If pendingPlanSession.Options IsNot Nothing Then
                    For Each candidate As VelratoSuggestionOption In pendingPlanSession.Options
                        If candidate IsNot Nothing AndAlso candidate.EntityId = entityId AndAlso String.Equals(candidate.EntityType, selectedType, StringComparison.OrdinalIgnoreCase) Then
                            validInvoiceDraftCallback = True
                            Exit For
                        End If
                    Next
                End If

                If Not validInvoiceDraftCallback Then
                    If SilaInvoiceEntryService.CanInvoiceDraftPickByEntityId(pendingPlanSession.PendingEntityType, selectedType) Then
                        validInvoiceDraftCallback = True
                    Else
                        Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("الخيار المحدد لمسودة الفاتورة لم يعد صالحاً.", ""), "validation_fail"))
                    End If
                End If

                Dim invoiceDraftResult = SilaInvoiceEntryService.ProcessDraftPick(chatId, pendingPlanSession, selectedType, entityId, logContext)
                If invoiceDraftResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(invoiceDraftResult.MessageText) Then
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(invoiceDraftResult.MessageText), 10)
                End If

                Return Task.FromResult(FinalizeResult(logContext, invoiceDraftResult))
            End If

            ' Inventory count drafts require the picked option to be among those offered.
            If SilaInventoryCountService.IsInventoryCountPendingType(pendingPlanSession.PendingEntityType) Then
                Dim validInventoryCountCallback As Boolean = False
                If pendingPlanSession.Options IsNot Nothing Then
                    For Each candidate As VelratoSuggestionOption In pendingPlanSession.Options
                        If candidate IsNot Nothing AndAlso candidate.EntityId = entityId AndAlso String.Equals(candidate.EntityType, selectedType, StringComparison.OrdinalIgnoreCase) Then
                            validInventoryCountCallback = True
                            Exit For
                        End If
                    Next
                End If

                If Not validInventoryCountCallback Then
                    Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("الخيار المحدد لمسودة الجرد لم يعد صالحاً.", ""), "validation_fail"))
                End If

                Dim inventoryCountResult = SilaInventoryCountService.ProcessDraftPick(chatId, pendingPlanSession, selectedType, entityId, logContext)
                If inventoryCountResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(inventoryCountResult.MessageText) Then
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(inventoryCountResult.MessageText), 10)
                End If

                Return Task.FromResult(FinalizeResult(logContext, inventoryCountResult))
            End If

            ' Cash reconciliation drafts follow the same option-membership rule.
            If SilaCashReconciliationService.IsCashReconciliationPendingType(pendingPlanSession.PendingEntityType) Then
                Dim validCashDraftCallback As Boolean = False
                If pendingPlanSession.Options IsNot Nothing Then
                    For Each candidate As VelratoSuggestionOption In pendingPlanSession.Options
                        If candidate IsNot Nothing AndAlso candidate.EntityId = entityId AndAlso String.Equals(candidate.EntityType, selectedType, StringComparison.OrdinalIgnoreCase) Then
                            validCashDraftCallback = True
                            Exit For
                        End If
                    Next
                End If

                If Not validCashDraftCallback Then
                    Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("الخيار المحدد لمسودة تسوية الخزينة لم يعد صالحاً.", ""), "validation_fail"))
                End If

                Dim cashDraftResult = SilaCashReconciliationService.ProcessDraftPick(chatId, pendingPlanSession, selectedType, entityId, logContext)
                If cashDraftResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(cashDraftResult.MessageText) Then
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(cashDraftResult.MessageText), 10)
                End If

                Return Task.FromResult(FinalizeResult(logContext, cashDraftResult))
            End If

            ' Journal drafts follow the same option-membership rule.
            If VelratoJournalEntryService.IsJournalDraftPendingType(pendingPlanSession.PendingEntityType) Then
                Dim validJournalDraftCallback As Boolean = False
                If pendingPlanSession.Options IsNot Nothing Then
                    For Each candidate As VelratoSuggestionOption In pendingPlanSession.Options
                        If candidate IsNot Nothing AndAlso candidate.EntityId = entityId AndAlso String.Equals(candidate.EntityType, selectedType, StringComparison.OrdinalIgnoreCase) Then
                            validJournalDraftCallback = True
                            Exit For
                        End If
                    Next
                End If

                If Not validJournalDraftCallback Then
                    Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("الخيار المحدد لمسودة القيد لم يعد صالحاً.", ""), "validation_fail"))
                End If

                Dim journalDraftResult = VelratoJournalEntryService.ProcessDraftPick(chatId, pendingPlanSession, selectedType, entityId, logContext)
                If journalDraftResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(journalDraftResult.MessageText) Then
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(journalDraftResult.MessageText), 10)
                End If

                Return Task.FromResult(FinalizeResult(logContext, journalDraftResult))
            End If

            ' Final report selections follow the same option-membership rule.
            If SilaFinalReportService.IsFinalReportPendingType(pendingPlanSession.PendingEntityType) Then
                Dim validFinalReportCallback As Boolean = False
                If pendingPlanSession.Options IsNot Nothing Then
                    For Each candidate As VelratoSuggestionOption In pendingPlanSession.Options
                        If candidate IsNot Nothing AndAlso candidate.EntityId = entityId AndAlso String.Equals(candidate.EntityType, selectedType, StringComparison.OrdinalIgnoreCase) Then
                            validFinalReportCallback = True
                            Exit For
                        End If
                    Next
                End If

                If Not validFinalReportCallback Then
                    Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("الخيار المحدد للتقرير الختامي لم يعد صالحاً.", ""), "validation_fail"))
                End If

                Dim finalReportResult = SilaFinalReportService.ProcessDraftPick(chatId, pendingPlanSession, selectedType, entityId, logContext)
                If finalReportResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(finalReportResult.MessageText) Then
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(finalReportResult.MessageText), 10)
                End If

                Return Task.FromResult(FinalizeResult(logContext, finalReportResult))
            End If

            ' Trial balance selections follow the same option-membership rule. This is the last
            ' domain branch; any other pending type resumes a stored query plan below.
            If SilaTrialBalanceReportService.IsTrialBalancePendingType(pendingPlanSession.PendingEntityType) Then
                Dim validTrialBalanceCallback As Boolean = False
                If pendingPlanSession.Options IsNot Nothing Then
                    For Each candidate As VelratoSuggestionOption In pendingPlanSession.Options
                        If candidate IsNot Nothing AndAlso candidate.EntityId = entityId AndAlso String.Equals(candidate.EntityType, selectedType, StringComparison.OrdinalIgnoreCase) Then
                            validTrialBalanceCallback = True
                            Exit For
                        End If
                    Next
                End If

                If Not validTrialBalanceCallback Then
                    Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("الخيار المحدد لميزان المراجعة لم يعد صالحاً.", ""), "validation_fail"))
                End If

                Dim trialBalanceResult = SilaTrialBalanceReportService.ProcessDraftPick(chatId, pendingPlanSession, selectedType, entityId, logContext)
                If trialBalanceResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(trialBalanceResult.MessageText) Then
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(trialBalanceResult.MessageText), 10)
                End If

                Return Task.FromResult(FinalizeResult(logContext, trialBalanceResult))
            End If

            ' Generic resume path: the session holds a serialized SilaQueryPlan. Any
            ' deserialization exception is swallowed and treated the same as a null result.
            Dim pendingPlan As SilaQueryPlan = Nothing
            Try
                pendingPlan = JsonConvert.DeserializeObject(Of SilaQueryPlan)(pendingPlanSession.PendingPlanJson)
            Catch ex As Exception
                pendingPlan = Nothing
            End Try

            ' A plan that cannot be restored cannot be resumed, so the session is removed and the
            ' failure is reported as execution_fail rather than validation_fail.
            If pendingPlan Is Nothing Then
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("تعذر استرجاع الطلب المعلّق. أرسل السؤال مرة أخرى.", ""), "execution_fail"))
            End If

            ' The restored plan is logged both as the parsed plan and as the last plan, so logs of
            ' a resumed request show what was resumed.
            logContext.ParsedPlanJson = SilaAiRuntimeLogger.SerializeObject(pendingPlan)
            logContext.LastPlanJson = logContext.ParsedPlanJson
            Dim selectedLabel As String = ""
            Dim selectedOptionFound As Boolean = False
            ' The chosen option's label is kept because it is used later as the entity name
            ' whenever resolution leaves the name blank.
            If pendingPlanSession.Options IsNot Nothing Then
                For Each candidate As VelratoSuggestionOption In pendingPlanSession.Options
                    If candidate IsNot Nothing AndAlso candidate.EntityId = entityId AndAlso String.Equals(candidate.EntityType, selectedType, StringComparison.OrdinalIgnoreCase) Then
                        selectedLabel = candidate.Label
                        selectedOptionFound = True
                        Exit For
                    End If
                Next
            End If

            ' A pick whose id and type are not among the offered options ends the session, so the
            ' same stale button fails at the session lookup afterwards.
            If Not selectedOptionFound Then
                SilaAiSessionStore.RemovePendingPlan(sessionId)
                Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("الخيار المحدد لم يعد صالحًا.", ""), "validation_fail"))
            End If

            ' Works on a copy, so the selection, normalization and enrichment below do not change
            ' the plan object deserialized from the session.
            Dim callbackPlan = CloneCallbackPlan(pendingPlan)
            If callbackPlan Is Nothing Then
                Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("تعذر تجهيز الطلب المعلّق بعد الاختيار.", ""), "execution_fail"))
            End If

            ' Applying the selection, clearing follow-up state and locking run in this order.
            ' ClearCallbackFollowupState and LockPlanForExecution then repeat the clearing of
            ' ambiguities and resolution needs for this type, and mark the picked reference final.
            callbackPlan = ApplyCallbackEntitySelection(callbackPlan, selectedType, entityId, selectedLabel, logContext, True)
            ClearCallbackFollowupState(callbackPlan, selectedType, logContext)
            LockPlanForExecution(callbackPlan, logContext, selectedType, entityId)
            ' For example, a pick of account 42 passes only if the plan's account reference has Id
            ' 42 and Resolved True, or, for document-type and cost-center picks, if the matching
            ' filter holds 42.
            If Not IsSelectedEntityResolved(callbackPlan, selectedType, entityId) Then
                Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("تعذر تطبيق الاختيار المحدد.", ""), "validation_fail"))
            End If

            ' Normalization and enrichment can rewrite the plan, so the executability check comes
            ' after both, not right after the selection.
            SilaAiRuntimeLogger.MarkStage(logContext, "normalize")
            callbackPlan = SilaQueryPlanNormalizer.Normalize(callbackPlan, logContext)
            SilaAiRuntimeLogger.MarkStage(logContext, "enrich")
            callbackPlan = SilaBusinessRuleEnricher.Enrich(callbackPlan, logContext)
            Dim callbackExecutionFailure As String = ""
            ' The failure code in callbackExecutionFailure is only filled in, and the user
            ' receives one generic message whatever the cause.
            If Not IsCallbackPlanExecutable(callbackPlan, selectedType, entityId, callbackExecutionFailure) Then
                Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("الخطة المستأنفة غير مكتملة بعد الاختيار.", ""), "validation_fail"))
            End If

            ' The pick is recorded in chat history, and the session is touched with 15, not
            ' removed, so the pending session remains stored after a successful pick.
            SilaAiSessionStore.RegisterUserPick(chatId, selectedType, entityId, selectedLabel)
            SilaAiSessionStore.TouchPendingPlan(sessionId, 15)

            Dim resumedResult As SilaProcessResult = Nothing
            ' Permission is checked on the fully prepared plan. ExecutePlan may itself return
            ' another NeedUserPick result when the resumed plan still has an ambiguity, which then
            ' saves a new pending session.
            Try
                Dim permissionFailure As String = ""
                If Not SilaPermissionService.AuthorizePlan(chatId, callbackPlan, logContext, permissionFailure) Then
                    resumedResult = SilaProcessResult.CreateFailure(If(String.IsNullOrWhiteSpace(permissionFailure), "لا تملك صلاحية تنفيذ هذا الطلب.", permissionFailure), "")
                    Return Task.FromResult(FinalizeResult(logContext, resumedResult, "validation_fail"))
                End If
                resumedResult = ExecutePlan(chatId, callbackPlan, logContext)
            Catch ex As Exception
                ' The response type follows the stage reached when the exception was thrown. For
                ' example, a failure after MarkStage "sql_execute" is reported as execution_fail.
                Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("تعذر تنفيذ الطلب بعد الاختيار.", ex.Message), DetermineFailureResponseType(logContext.CurrentStage)))
            End Try

            If resumedResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(resumedResult.MessageText) Then
                SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(resumedResult.MessageText), 10)
            End If

            Return Task.FromResult(FinalizeResult(logContext, resumedResult))
        Catch ex As Exception
            ' Catches anything thrown outside the inner execution block, including in the domain
            ' services above, and maps it by stage in the same way.
            Return Task.FromResult(FinalizeResult(logContext, SilaProcessResult.CreateFailure("حدث خطأ أثناء متابعة الاختيار.", ex.Message), DetermineFailureResponseType(logContext.CurrentStage)))
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the whole message, after lower-casing, Arabic normalization and
    ''' collapsing whitespace, equals one of the listed words or phrases. For example, "  /STOP "
    ''' becomes "/stop" and returns True, while "stop the report" returns False because the match is
    ''' exact and not a substring search.
    ''' </summary>
    Public Shared Function IsGlobalCancelCommand(text As String) As Boolean
        Dim normalized As String = If(text, "").Trim().ToLowerInvariant()
        If normalized = "" Then Return False

        normalized = VelratoCanonicalTerms.NormalizeArabic(normalized).ToLowerInvariant()
        ' Runs after NormalizeArabic so that runs of spaces or tabs inside multi-word phrases
        ' become one space and can equal the listed phrases.
        normalized = Regex.Replace(normalized, "\s+", " ").Trim()

        Select Case normalized
            Case "الغاء", "الغاء العملية", "الغي", "الغي العملية", "الغى",
                "إلغاء", "إلغاء العملية", "cancel", "/cancel", "stop", "/stop",
                "وقف", "خلاص", "اوقف", "أوقف", "انهاء", "إنهاء",
                "انهاء العملية", "انهي", "انهي العملية"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Lists the four-part actions whose second part must name a live pending session, checked
    ''' before routing in ProcessCallbackSelection. The codes "rw", "invpb", "ca" and "debtsms" are
    ''' compared as literal strings. Any other part count returns False, so two- and three-part
    ''' callbacks are never checked against the session store.
    ''' </summary>
    Private Shared Function IsSessionBackedCallback(actionName As String, partsCount As Integer) As Boolean
        Dim normalizedAction As String = If(actionName, "").Trim().ToLowerInvariant()
        If partsCount <> 4 Then
            Return False
        End If

        If normalizedAction = "pick" OrElse normalizedAction = "endpick" Then
            Return True
        End If

        If normalizedAction.StartsWith("receipt_", StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If

        If normalizedAction.StartsWith("invoice_", StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If

        If normalizedAction.StartsWith("journal_", StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If

        If VelratoJournalEntryService.IsShortJournalCallbackAction(normalizedAction) Then
            Return True
        End If

        If normalizedAction.StartsWith("cash_", StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If

        If normalizedAction.StartsWith("inventory_", StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If

        If normalizedAction = "rw" Then
            Return True
        End If

        If normalizedAction = "invpb" Then
            Return True
        End If

        If normalizedAction = "ca" Then
            Return True
        End If

        If normalizedAction = "debtsms" Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' True when the chat has any latest pending plan at all, whatever its type.
    ''' TryProcessIntentFrameRoute uses this so that it does not ask a clarifying question while a
    ''' reply to an earlier prompt may be pending.
    ''' </summary>
    Private Shared Function HasActivePendingSession(chatId As Long, logContext As SilaAiLogContext) As Boolean
        Dim pending As SilaPendingPlanSession = Nothing
        Dim pendingState As String = ""
        Return SilaAiSessionStore.TryGetLatestPendingPlanByChat(chatId, pending, pendingState) AndAlso pending IsNot Nothing
    End Function

    ''' <summary>
    ''' Sends receipt movement report requests straight to a fixed list-report plan with pdf output
    ''' and confidence 0.95, skipping intent-frame building. It returns True as soon as the text is
    ''' recognized, even when execution then fails, so ProcessMessage stops its search and sends
    ''' whatever result came back.
    ''' </summary>
    Private Shared Function TryProcessDirectReceiptReportRequest(chatId As Long, cleanText As String, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing
        If Not LooksLikeDirectReceiptReportRequest(cleanText) Then Return False

        Dim plan As New SilaQueryPlan() With {
            .UserText = cleanText,
            .IntentType = "query",
            .Domain = "receipts",
            .Action = "list",
            .Measure = "receipt_movement_report",
            .DetailLevel = "detail",
            .QueryShape = "list_report",
            .OutputPreference = "pdf",
            .RequiresSingleEntity = False,
            .Confidence = 0.95D
        }

        Dim accountCandidate As String = ExtractDirectReceiptReportAccountCandidate(cleanText)
        If accountCandidate <> "" Then
            ' EnsureDefaults is called before Account is touched, so the account reference exists
            ' before its type and text are set. The text is left unresolved for the resolver to
            ' match.
            plan.Entities.EnsureDefaults()
            plan.Entities.Account.EntityType = "account"
            plan.Entities.Account.Text = accountCandidate
        End If

        result = ExecuteIntentFramePlan(chatId, plan, logContext)
        Return True
    End Function

    ''' <summary>
    ''' Recognizes receipt report requests by term groups. Single or batch receipt detail requests
    ''' are excluded first. A term from the first group with no term from the second group rules the
    ''' request out. After that, the business-rule text check decides, and failing it, a third-group
    ''' term with no first-group term is enough. Example: first group absent and third group present
    ''' gives True. First and second groups present with the business rule failing gives False.
    ''' </summary>
    Private Shared Function LooksLikeDirectReceiptReportRequest(text As String) As Boolean
        Dim normalized As String = VelratoCanonicalTerms.NormalizeArabic(If(text, "")).ToLowerInvariant()
        If normalized = "" Then Return False

        If SilaBusinessRules.IsReceiptDetailSingleRequestText(normalized) OrElse SilaBusinessRules.IsReceiptDetailBatchRequestText(normalized) Then
            Return False
        End If

        ' The terms are built from hexadecimal code points by U, so they are compared against the
        ' text in its normalized form.
        Dim hasAccount As Boolean = VelratoCanonicalTerms.ContainsAny(normalized,
            U("0627 0646 0634 0626"), U("0623 0646 0634 0626"), U("0625 0646 0634 0627 0621"), U("0627 0646 0634 0627 0621"),
            U("0627 0646 0634 0627"), U("0623 0646 0634 0623"), U("0639 0645 0644 0627 0621"),
            U("0627 0639 0645 0644"), U("0645 0646 0634 0623"), U("0645 0646 0634 0627 0621"))
        Dim hasAggregate As Boolean = VelratoCanonicalTerms.ContainsAny(normalized, U("0645 062C 0645 0639"), U("0625 062C 0645 0627 0644 064A"), U("0627 062C 0645 0627 0644 064A"), U("0643 0634 0641"))
        Dim hasJournalFlexibility As Boolean = VelratoCanonicalTerms.ContainsAny(normalized, U("062A 0631 062D 064A 0644"), U("062A 0631 062D 064A 0644 0627 062A"), U("0642 064A 062F"), U("0642 064A 0648 062F"), U("0642 064A 062F 0020 0645 0627 0644 064A"))
        ' A first-group term is allowed only when a second-group term accompanies it. Without one,
        ' the request is left for other routes.
        If hasAccount AndAlso Not hasAggregate Then Return False

        If SilaBusinessRules.IsReceiptMovementReportRequestText(normalized) Then Return True
        Return hasJournalFlexibility AndAlso Not hasAccount
    End Function

    ''' <summary>
    ''' Strips everything that is not an account name from a receipt report request and returns the
    ''' remainder, or "" when nothing usable is left. Date ranges, number ranges, book and month
    ''' phrases and lone dates are removed first, then the listed report words. Whitespace is then
    ''' collapsed and punctuation trimmed. An all-digit or one-character leftover is rejected.
    ''' </summary>
    Private Shared Function ExtractDirectReceiptReportAccountCandidate(text As String) As String
        Dim normalized As String = VelratoCanonicalTerms.NormalizeArabic(If(text, ""))
        If normalized = "" Then Return ""

        ' Removes a range of two dates in year-month-day form, with "-" or "/" separators, joined
        ' by one of the listed range words and optionally preceded by the listed "from" word.
        normalized = Regex.Replace(normalized, "(?:من\s+)?\d{4}[-/]\d{1,2}[-/]\d{1,2}\s*(?:الى|الي|لغاية|حتى|حتي)\s*\d{4}[-/]\d{1,2}[-/]\d{1,2}", " ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        ' Removes a range of document numbers introduced by the listed number words, such as a
        ' from-number-to-number phrase, so the digits are not taken as an account.
        normalized = Regex.Replace(normalized, "(?:من\s+رقم|رقم)\s*\d+\s*(?:الى|الي|لغاية|حتى|حتي)\s*\d+", " ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        ' Removes a book number phrase together with its digits.
        normalized = Regex.Replace(normalized, "(?:دفتر|نوع\s+الدفتر)\s+رقم\s*\d+", " ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        ' Removes a month number with an optional four-digit year phrase.
        normalized = Regex.Replace(normalized, "(?:شهر|الشهر)\s*\d{1,2}(?:\s*(?:سنه|عام)\s*\d{4})?", " ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
        ' Catches single dates that were not part of a range. The \b anchors stop it from cutting
        ' digits out of a longer number.
        normalized = Regex.Replace(normalized, "\b\d{4}[-/]\d{1,2}[-/]\d{1,2}\b", " ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

        Dim removableTokens As String() = {
            U("0627 0646 0634 0626"), U("0623 0646 0634 0626"), U("0625 0646 0634 0627 0621"), U("0643 0634 0641"),
            U("0627 0646 0634 0627 0621"), U("0627 0646 0634 0627"), U("0623 0646 0634 0623"), U("062D 0631 0643 0629"),
            U("062D 0631 0643 0647"), U("062D 0631 0643 0627 062A"), U("062D 0631 0643 064A 0627 062A"),
            U("0627 0644 062D 0631 0643 0627 062A"), U("0627 0644 0642 0628 0636"), U("0642 0628 0636"),
            U("0627 0644 062D 0631 0643 064A 0627 062A"), U("0631 0635 064A 062F"), U("0635 0631 0641"),
            U("0627 0644 064A 0648 0645 064A"), U("064A 0648 0645 064A"), U("0634 0647 0631"),
            U("0647 0630 0627 0020 0627 0644 0634 0647 0631"), U("0627 0644 0634 0647 0631"),
            U("0627 0644 0645 0639 0644 0642 0629"), U("0645 0639 0644 0642 0629"),
            U("0645 0639 0627 0645 0644 0627 062A"), U("0627 0644 0645 0639 0627 0645 0644 0627 062A"),
            U("0645 0646"), U("0627 0644 0649")
        }
        For Each tokenText In removableTokens
            Dim token As String = VelratoCanonicalTerms.NormalizeArabic(tokenText)
            If Not String.IsNullOrWhiteSpace(token) Then
                ' A token is removed only where it stands alone between the start or end of the
                ' text and a space. Each match consumes its bounding space and puts one space
                ' back, so within a single token's pass an immediate repeat of the same token is
                ' left in place.
                normalized = Regex.Replace(normalized, "(^|\s)" & Regex.Escape(token) & "(\s|$)", " ", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
            End If
        Next

        normalized = Regex.Replace(normalized, "\s+", " ").Trim()
        ' Trims spaces, hyphens, colons, Arabic and Latin commas and full stops that the removals
        ' left at either end.
        normalized = normalized.Trim(" "c, "-"c, ":"c, "،"c, ","c, "."c)
        If normalized = "" Then Return ""
        ' An all-digit leftover such as "15" is more likely a stray number than an account, so it
        ' yields no candidate.
        If Regex.IsMatch(normalized, "^\d+$", RegexOptions.CultureInvariant) Then Return ""
        If normalized.Length < 2 Then Return ""

        Return normalized
    End Function

    ''' <summary>
    ''' Uses the intent frame to answer or to route the message. It returns True when it has
    ''' produced a reply, including a clarifying question or a generic failure, and False so that
    ''' ProcessMessage keeps searching. Example: confidence 0.70 with no pending session produces
    ''' the clarification. The same frame while a pending session exists skips the question and
    ''' continues to routing.
    ''' </summary>
    Private Shared Function TryProcessIntentFrameRoute(chatId As Long, cleanText As String, logContext As SilaAiLogContext, ByVal intentBuild As SilaIntentFrameBuildResult, hasActivePending As Boolean, ByRef result As SilaProcessResult) As Boolean
        result = Nothing
        If intentBuild Is Nothing OrElse intentBuild.Frame Is Nothing Then Return False

        Dim frame As SilaIntentFrame = intentBuild.Frame
        Dim intentKey As String = If(frame.IntentKey, "").Trim()
        If String.IsNullOrWhiteSpace(intentKey) Then Return False

        ' Any of the three signals (the build asks, the frame asks, or confidence below 0.75)
        ' triggers the question. While a session is pending, the message may be an answer to that
        ' session's prompt, so no question is asked.
        If intentBuild.ShouldAskUser OrElse frame.ShouldAskUser OrElse frame.Confidence < 0.75D Then
            If Not hasActivePending Then
                Dim question As String
                If String.IsNullOrWhiteSpace(frame.ClarificationQuestion) Then
                    question = "لم أفهم نوع الطلب بدقة. اكتب مثلاً: تقرير الأصناف، حركة صنف، كشف حساب، إنشاء قيد، إنشاء فاتورة، أو إنشاء إيصال."
                Else
                    question = frame.ClarificationQuestion
                End If

                result = SilaProcessResult.CreateFailure(question, "intent_frame_clarification_required")
                Return True
            End If
        End If

        ' The frame is used only when the build asks for its route or the registry knows the
        ' intent key. Otherwise the cascade in ProcessMessage continues.
        If Not intentBuild.ShouldUseRoute AndAlso Not VelratoRouteRegistry.IsKnownRoute(intentKey) Then
            Return False
        End If

        Select Case intentKey
            ' These four report intents run the plan the intent build prepared. A missing plan
            ' returns False so that the later routes still get a chance.
            Case "item_list_report", "item_movement_report", "account_statement", "invoice_report"
                If intentBuild.Plan Is Nothing Then Return False
                result = ExecuteIntentFramePlan(chatId, intentBuild.Plan, logContext)
                Return True
            Case "inactive_accounts_report"
                Dim inactiveResult As SilaProcessResult = Nothing
                ' In each service case below, a service that declines leaves the Select and falls
                ' to the generic check after it, not to another case.
                If VelratoInactiveAccountsReportService.TryProcessMessage(chatId, cleanText, logContext, inactiveResult) Then
                    result = inactiveResult
                    Return True
                End If
            Case "invoice_account_reconciliation"
                Dim reconResult As SilaProcessResult = Nothing
                If SilaSalesReconciliationAnalyzer.TryProcessMessage(chatId, cleanText, logContext, reconResult) Then
                    result = reconResult
                    Return True
                End If
            Case "trial_balance"
                Dim trialBalanceResult As SilaProcessResult = Nothing
                If SilaTrialBalanceReportService.TryProcessMessage(chatId, cleanText, logContext, trialBalanceResult) Then
                    result = trialBalanceResult
                    Return True
                End If
            Case "final_report"
                Dim finalResult As SilaProcessResult = Nothing
                If SilaFinalReportService.TryProcessMessage(chatId, cleanText, logContext, finalResult) Then
                    result = finalResult
                    Return True
                End If
            Case "accounting_insight"
                Dim insightResult As SilaProcessResult = Nothing
                If SilaAccountingInsightService.TryProcessMessage(chatId, cleanText, logContext, insightResult) Then
                    result = insightResult
                    Return True
                End If
            Case "inventory_count"
                Dim inventoryCountResult As SilaProcessResult = Nothing
                If SilaInventoryCountService.TryProcessMessage(chatId, cleanText, logContext, inventoryCountResult) Then
                    result = inventoryCountResult
                    Return True
                End If
            Case "journal_entry"
                ' Any pending receipt draft is dropped before the advisor and the journal service
                ' run, and it stays dropped even if both decline.
                BypassPendingReceiptForJournalKeyword(chatId, intentKey, logContext)

                Dim advisorResult As SilaProcessResult = Nothing
                If SilaAccountingAdvisorService.TryProcessMessage(chatId, cleanText, logContext, advisorResult) Then
                    result = advisorResult
                    Return True
                End If

                Dim journalResult As SilaProcessResult = Nothing
                If VelratoJournalEntryService.TryProcessMessage(chatId, cleanText, logContext, journalResult) Then
                    result = journalResult
                    Return True
                End If
            Case "invoice_entry"
                Dim invoiceResult As SilaProcessResult = Nothing
                If SilaInvoiceEntryService.TryProcessMessage(chatId, cleanText, logContext, invoiceResult) Then
                    result = invoiceResult
                    Return True
                End If
            Case "receipt_entry"
                Dim receiptResult As SilaProcessResult = Nothing
                If SilaReceiptEntryService.TryProcessMessage(chatId, cleanText, logContext, receiptResult) Then
                    result = receiptResult
                    Return True
                End If
        End Select

        ' Both flags must hold for the generic "understood but couldn't complete" failure. A key
        ' known only to the registry, with ShouldUseRoute False, returns False, so a later route
        ' may still handle the message.
        If intentBuild.ShouldUseRoute AndAlso VelratoRouteRegistry.IsKnownRoute(intentKey) Then
            result = SilaProcessResult.CreateFailure("فهمت نوع الطلب، لكن لم أستطع إكماله من هذا المسار. اكتب التفاصيل الناقصة بوضوح أو أعد صياغة الطلب.", "")
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Sends single-invoice print requests, as recognized by the business rule, to a fixed
    ''' single_lookup plan with pdf output, skipping the intent frame. It returns True once the text
    ''' matches, so the result is final even when it is a failure.
    ''' </summary>
    Private Shared Function TryProcessDirectInvoiceDetailRequest(chatId As Long, cleanText As String, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing
        If Not SilaBusinessRules.IsInvoiceDetailSingleRequestText(cleanText) Then Return False

        Dim plan As New SilaQueryPlan() With {
            .UserText = cleanText,
            .IntentType = "query",
            .Domain = "invoices",
            .Action = "print",
            .Measure = "invoice_detail",
            .DetailLevel = "detail",
            .QueryShape = "single_lookup",
            .OutputPreference = "pdf",
            .RequiresSingleEntity = False
        }

        result = ExecuteIntentFramePlan(chatId, plan, logContext)
        Return True
    End Function

    ''' <summary>
    ''' Shared pipeline for plans built outside the callback path. Normalization runs first, then an
    ''' optional stop to ask about unknown item columns, then enrichment, permission and
    ''' ExecutePlan. Enrichment and permission run on the normalized plan, and ExecutePlan does its
    ''' own resolution.
    ''' </summary>
    Private Shared Function ExecuteIntentFramePlan(chatId As Long, plan As SilaQueryPlan, logContext As SilaAiLogContext) As SilaProcessResult
        If plan Is Nothing Then
            Return SilaProcessResult.CreateFailure("تعذر تجهيز خطة الطلب بعد فهم النية.", "")
        End If

        SilaAiRuntimeLogger.MarkStage(logContext, "normalize")
        Dim normalizedPlan = SilaQueryPlanNormalizer.Normalize(plan, logContext)
        Dim itemColumnsClarificationResult As SilaProcessResult = Nothing
        ' Runs after normalization but before enrichment. An item list report naming unknown
        ' columns stops here with a question and a saved "item_report_columns" session, which
        ' TryResumePendingItemReportColumns can take up on the next message.
        If TryBuildPendingItemReportColumnsClarification(chatId, normalizedPlan, logContext, itemColumnsClarificationResult) Then
            Return itemColumnsClarificationResult
        End If
        SilaAiRuntimeLogger.MarkStage(logContext, "enrich")
        normalizedPlan = SilaBusinessRuleEnricher.Enrich(normalizedPlan, logContext)

        Dim permissionFailure As String = ""
        If Not SilaPermissionService.AuthorizePlan(chatId, normalizedPlan, logContext, permissionFailure) Then
            Return SilaProcessResult.CreateFailure(If(String.IsNullOrWhiteSpace(permissionFailure), "لا تملك صلاحية تنفيذ هذا الطلب.", permissionFailure), "")
        End If

        Return ExecutePlan(chatId, normalizedPlan, logContext)
    End Function

    ''' <summary>
    ''' Handles invoice item input that arrives as a payload. The text used for logging and memory
    ''' is the first non-empty value among Text, Caption, FileName and SourceType, while
    ''' SilaInvoiceEntryService reads the payload itself. When no invoice draft is waiting, the
    ''' service declines and a fixed failure is returned. Unlike the text path, every exception here
    ''' is reported as validation_fail whatever the stage.
    ''' </summary>
    Public Shared Function ProcessInvoiceItemsInputResponse(chatId As Long, payload As VelratoInvoiceItemInputPayload, Optional resourceUse As SilaAiResourceUse = Nothing) As Task(Of TelegramResponse)
        If Not AuthorizeResourceUse(chatId, resourceUse) Then
            Return Task.FromResult(ResourceDeniedResponse())
        End If

        Dim inputText As String = ""
        If payload IsNot Nothing Then
            inputText = If(payload.Text, "")
            If inputText = "" Then inputText = If(payload.Caption, "")
            If inputText = "" Then inputText = If(payload.FileName, "")
            If inputText = "" Then inputText = If(payload.SourceType, "")
        End If

        ' The context channel "invoice_items_input" separates these runs from text messages in the
        ' runtime log.
        Dim logContext As SilaAiLogContext = SilaAiRuntimeLogger.CreateContext(chatId, inputText, "invoice_items_input", "")
        Try
            SilaAiSessionStore.CleanupExpired(logContext)
            If Not SilaTelegramAuthService.HasAuthenticatedSession(chatId, logContext) Then
                Return Task.FromResult(VelratoTelegramResponseBuilder.Build(FinalizeResult(logContext, SilaProcessResult.CreateFailure("يجب تسجيل الدخول أولاً لاستخدام البوت.", ""), "validation_fail")))
            End If

            ' The chosen text is remembered only when it is non-blank, so a payload with none of
            ' the four values adds nothing to conversation memory.
            If payload IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(inputText) Then
                SilaAiSessionStore.RememberUserMessage(chatId, inputText, 10)
            End If

            Dim result As SilaProcessResult = Nothing
            If Not SilaInvoiceEntryService.TryProcessItemsInput(chatId, payload, logContext, result) Then
                result = SilaProcessResult.CreateFailure("لا توجد مسودة فاتورة تنتظر الأصناف الآن.", "")
            End If

            If result IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(result.MessageText) Then
                SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(result.MessageText), 10)
            End If

            Return Task.FromResult(VelratoTelegramResponseBuilder.Build(FinalizeResult(logContext, result)))
        Catch ex As Exception
            Return Task.FromResult(VelratoTelegramResponseBuilder.Build(FinalizeResult(logContext, SilaProcessResult.CreateFailure("حدث خطأ أثناء قراءة أصناف الفاتورة من الرسالة.", ex.Message), "validation_fail")))
        End Try
    End Function

    ''' <summary>
    ''' Mirrors ProcessInvoiceItemsInputResponse for inventory count drafts: the same choice of
    ''' text, login check and memory handling, with SilaInventoryCountService in place of invoice
    ''' entry and its own fixed failure messages.
    ''' </summary>
    Public Shared Function ProcessInventoryCountInputResponse(chatId As Long, payload As VelratoInvoiceItemInputPayload, Optional resourceUse As SilaAiResourceUse = Nothing) As Task(Of TelegramResponse)
        If Not AuthorizeResourceUse(chatId, resourceUse) Then
            Return Task.FromResult(ResourceDeniedResponse())
        End If

        Dim inputText As String = ""
        If payload IsNot Nothing Then
            inputText = If(payload.Text, "")
            If inputText = "" Then inputText = If(payload.Caption, "")
            If inputText = "" Then inputText = If(payload.FileName, "")
            If inputText = "" Then inputText = If(payload.SourceType, "")
        End If

        ' The context channel "inventory_count_input" separates these runs in the runtime log.
        Dim logContext As SilaAiLogContext = SilaAiRuntimeLogger.CreateContext(chatId, inputText, "inventory_count_input", "")
        Try
            SilaAiSessionStore.CleanupExpired(logContext)
            If Not SilaTelegramAuthService.HasAuthenticatedSession(chatId, logContext) Then
                Return Task.FromResult(VelratoTelegramResponseBuilder.Build(FinalizeResult(logContext, SilaProcessResult.CreateFailure("يجب تسجيل الدخول أولاً لاستخدام البوت.", ""), "validation_fail")))
            End If

            If payload IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(inputText) Then
                SilaAiSessionStore.RememberUserMessage(chatId, inputText, 10)
            End If

            Dim result As SilaProcessResult = Nothing
            If Not SilaInventoryCountService.TryProcessItemsInput(chatId, payload, logContext, result) Then
                result = SilaProcessResult.CreateFailure("لا توجد مسودة جرد تنتظر الأصناف الآن.", "")
            End If

            If result IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(result.MessageText) Then
                SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(result.MessageText), 10)
            End If

            Return Task.FromResult(VelratoTelegramResponseBuilder.Build(FinalizeResult(logContext, result)))
        Catch ex As Exception
            Return Task.FromResult(VelratoTelegramResponseBuilder.Build(FinalizeResult(logContext, SilaProcessResult.CreateFailure("حدث خطأ أثناء قراءة أصناف الجرد من الرسالة.", ex.Message), "validation_fail")))
        End Try
    End Function

    ''' <summary>
    ''' Resolves the plan's entities and either asks the user to choose, reports a missing entity,
    ''' blocks a statement on a parent account, or runs the plan. The checks happen in that order,
    ''' so an ambiguity outranks a missing-entity message. When the resolver returns no plan, the
    ''' caller's plan is executed as it stands.
    ''' </summary>
    Friend Shared Function ExecutePlan(chatId As Long, plan As SilaQueryPlan, logContext As SilaAiLogContext) As SilaProcessResult
        SilaAiRuntimeLogger.MarkStage(logContext, "resolution")
        Dim resolution = SilaResolverEngine.Resolve(plan, chatId, logContext)
        Dim resolvedPlan = If(resolution Is Nothing, Nothing, resolution.Plan)
        If resolvedPlan Is Nothing Then
            resolvedPlan = plan
        End If

        ' On ambiguity, the suggestion build creates a pending session and buttons. Without a
        ' session, the user gets a failure instead of an unusable picker.
        If resolution IsNot Nothing AndAlso resolution.HasAmbiguity Then
            Dim suggestionBuild = SilaSuggestionEngine.Build(resolvedPlan, resolution, chatId, logContext)
            If suggestionBuild Is Nothing OrElse suggestionBuild.PendingSession Is Nothing Then
                Return SilaProcessResult.CreateFailure("وجدت أكثر من تطابق لكن تعذر تجهيز أزرار الاختيار.", "")
            End If

            ' Saving the session here is what lets the later "pick" callback find it in
            ' ProcessCallbackSelection.
            SilaAiSessionStore.SavePendingPlan(suggestionBuild.PendingSession)
            Return SilaProcessResult.CreateNeedUserPick(suggestionBuild.MessageText, suggestionBuild.ReplyMarkup, suggestionBuild.PendingSession)
        End If

        If resolution IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(resolution.MissingRequiredEntityMessage) Then
            Return SilaProcessResult.CreateFailure(resolution.MissingRequiredEntityMessage, "")
        End If

        Dim parentStatementResult As SilaProcessResult = Nothing
        ' Statement plans on an account with children are stopped here, either with a refusal or
        ' with a picker of leaf accounts.
        If TryBlockParentAccountStatement(chatId, resolvedPlan, logContext, parentStatementResult) Then
            Return parentStatementResult
        End If

        ' Called without an entity type or id, so locking only sets FollowupMode to "none" and
        ' ensures the two lists exist, without marking any reference final.
        LockPlanForExecution(resolvedPlan, logContext, "", 0)
        Return ExecuteExecutablePlan(resolvedPlan, logContext)
    End Function

    ''' <summary>
    ''' Stops account statement plans whose resolved account has child accounts. Wording that asks
    ''' for an aggregate gets a refusal. An account without accessible leaf children gets a
    ''' different refusal. Otherwise the leaf children are offered in a picker whose pending session
    ''' has type "account", and the resulting "pick" goes through the generic resume path, which
    ''' swaps in the chosen child.
    ''' </summary>
    Private Shared Function TryBlockParentAccountStatement(chatId As Long, resolvedPlan As SilaQueryPlan, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing
        If Not IsAccountStatementPlan(resolvedPlan) Then Return False
        If resolvedPlan.Entities Is Nothing OrElse resolvedPlan.Entities.Account Is Nothing Then Return False

        Dim accountRef As VelratoEntityRef = resolvedPlan.Entities.Account
        If Not accountRef.Id.HasValue OrElse accountRef.Id.Value <= 0 Then Return False
        If Not SilaTreeResolver.HasChildAccounts(accountRef.Id.Value, logContext) Then Return False

        ' The label falls back from the account name to its text, so the messages can show
        ' whichever the plan carries.
        Dim accountLabel As String = (If(accountRef.Name, "")).Trim()
        If accountLabel = "" Then accountLabel = (If(accountRef.Text, "")).Trim()

        If LooksLikeExplicitParentAggregateRequest(resolvedPlan.UserText) Then
            Dim msg As String = "الحساب «" & accountLabel & "» حساب رئيسي. تقرير كشف الحساب المجمع للحسابات الرئيسية غير مدعوم بثبات من هذا المسار حالياً. اختر حساباً تحليلياً تحته أو اطلب تقرير أرصدة/حسابات للمجموعة."
            result = SilaProcessResult.CreateFailure(msg, "")
            Return True
        End If

        Dim childSuggestions = SilaTreeResolver.BuildLeafChildAccountSuggestions(accountRef.Id.Value, logContext)
        If childSuggestions Is Nothing OrElse childSuggestions.Count = 0 Then
            result = SilaProcessResult.CreateFailure("الحساب «" & accountLabel & "» حساب رئيسي. كشف الحساب العادي يحتاج حساباً تحليلياً، ولا توجد حسابات تحليلية متاحة لك تحته.", "")
            Return True
        End If

        ' If cloning fails, the resolved plan itself is serialized. The stored JSON is the same
        ' either way; only sharing with the caller's object differs.
        Dim callbackPlan = CloneCallbackPlan(resolvedPlan)
        If callbackPlan Is Nothing Then
            callbackPlan = resolvedPlan
        End If

        ' The session id is the first 12 of the 32 hex digits of a new GUID, which keeps it short
        ' inside callback data. The semantic signature carries the parent account id, for example
        ' "account_statement_parent:17".
        Dim pending As New SilaPendingPlanSession() With {
            .SessionId = Guid.NewGuid().ToString("N").Substring(0, 12),
            .ChatId = chatId,
            .UserText = If(resolvedPlan.UserText, ""),
            .OriginalUserText = If(resolvedPlan.UserText, ""),
            .RouteType = "accounts:account_statement",
            .ExpectedEntityType = "account",
            .LastPromptType = "account_child_pick",
            .SemanticSignature = "account_statement_parent:" & accountRef.Id.Value.ToString(CultureInfo.InvariantCulture),
            .PendingPlanJson = JsonConvert.SerializeObject(callbackPlan),
            .PendingEntityType = "account",
            .CreatedAt = Date.Now,
            .ExpiresAt = Date.Now.AddMinutes(15),
            .Options = childSuggestions
        }
        SilaAiSessionStore.SavePendingPlan(pending)

        ' Buttons are built from the same session id and options that were saved, so a pick's id
        ' passes the option-membership check on resume.
        Dim replyMarkup = VelratoTelegramInlinePicker.BuildPicker(pending.SessionId, "account", childSuggestions, logContext)
        Dim messageText As String = "الحساب «" & accountLabel & "» حساب رئيسي." & Environment.NewLine &
                                    "كشف الحساب العادي يحتاج حساباً تحليلياً." & Environment.NewLine &
                                    "اختر حساباً تحليلياً تحته، أو اكتب حساباً آخر."
        result = SilaProcessResult.CreateNeedUserPick(messageText, replyMarkup, pending)
        Return True
    End Function

    ''' <summary>
    ''' Turns a resolved plan into data and a result. It refuses a plan that still has ambiguities,
    ''' applies the execution limit policy, picks a connection string by secrecy mode, then
    ''' generates, validates and executes SQL inside a captured-read scope. Hidden statement rows
    ''' are collapsed before the table reaches agent capture, the web PDF offer or the projector.
    ''' </summary>
    Private Shared Function ExecuteExecutablePlan(plan As SilaQueryPlan, logContext As SilaAiLogContext) As SilaProcessResult
        If plan Is Nothing Then
            Return SilaProcessResult.CreateFailure("تعذر تجهيز خطة قابلة للتنفيذ.", "")
        End If

        Dim executionFailure As String = ""
        If Not ValidatePlanReadyForExecution(plan, logContext, executionFailure) Then
            Return SilaProcessResult.CreateFailure("تعذر تنفيذ الخطة بسبب حالة غموض غير مصفاة.", executionFailure)
        End If

        SilaReportOutputPolicy.ApplyExecutionLimitPolicy(plan, logContext)

        SilaAiRuntimeLogger.MarkStage(logContext, "sql_generate")
        SilaUserHistoryService.LogUserContextAppliedToReport(plan, logContext)
        Dim connectionString As String = SilaSqlExecutor.GetConnectionString()
        ' Marked mode replaces the connection string with a marked source, and Refuse ends with a
        ' failure before any SQL is generated. Any other mode keeps the default connection string.
        Select Case SilaTelegramSecrecy.ReadMode(plan, connectionString)
            Case SilaTelegramSecrecy.Mode.Marked
                connectionString = SilaTelegramSecrecy.MarkedSource(connectionString)
            Case SilaTelegramSecrecy.Mode.Refuse
                Return SilaProcessResult.CreateFailure("هذا التقرير غير متاح لك لأن فيه مستندات سرية.", "")
        End Select
        ' The captured-read scope covers generation, validation, execution and projection. Using
        ' ends it when the method returns or throws.
        Using SilaSqlExecutor.BeginCapturedReportRead(connectionString)
            Dim sqlText As String = SilaSqlGenerator.Generate(plan, logContext)
            SilaAiRuntimeLogger.MarkStage(logContext, "validation")
            Dim validatedSql As String = SilaSqlValidator.PrepareAndValidate(sqlText, plan, logContext)
            SilaAiRuntimeLogger.MarkStage(logContext, "sql_execute")
            ' Item movement plans, matched case-insensitively on Measure, use a dedicated executor
            ' that also receives the plan. All other plans run as plain validated SQL.
            Dim dataTable As DataTable = If(String.Equals(plan.Measure, "item_movement", StringComparison.OrdinalIgnoreCase),
                SilaSqlExecutor.ExecuteInventoryMovement(validatedSql, plan, logContext),
                SilaSqlExecutor.Execute(validatedSql, logContext))
            ' Collapsing happens before the table leaves this method, so every consumer below sees
            ' the reduced rows.
            SilaTelegramSecrecy.CollapseHiddenStatementRows(dataTable)
            SilaAgentDataCapture.Offer(dataTable)
            OfferStatementPdfForWeb(plan, dataTable)

            Return SilaOutputProjector.BuildResult(plan, validatedSql, dataTable, logContext)
        End Using
    End Function

    ''' <summary>
    ''' Offers an account statement PDF during web turns when a commitment context exists, the
    ''' statement returned rows and the account id is known. Period bounds come from the plan's date
    ''' range. Any exception is swallowed, so a failed offer cannot change the report result.
    ''' </summary>
    Private Shared Sub OfferStatementPdfForWeb(plan As SilaQueryPlan, dt As DataTable)
        Try
            If Not SilaAssistantGateway.IsWebTurn OrElse SilaAgentCommitments.Current Is Nothing Then Return
            If plan Is Nothing OrElse dt Is Nothing OrElse dt.Rows.Count = 0 Then Return
            If Not String.Equals(If(plan.Measure, ""), "account_statement", StringComparison.OrdinalIgnoreCase) Then Return
            If plan.Entities Is Nothing OrElse plan.Entities.Account Is Nothing OrElse Not plan.Entities.Account.Id.HasValue Then Return
            Dim p1 As Date, p2 As Date
            SilaAgentText.PeriodDates(plan.DateRange, p1, p2, True)
            SilaAgentCommitments.OfferStatementPdf(plan.Entities.Account.Id.Value, p1, p2)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Final step for replies produced by services in ProcessMessage. A non-blank reply goes into
    ''' conversation memory, a PDF_GENERATED event is logged when the result carries a document
    ''' path, and then the result is finalized with the optional forced response type.
    ''' </summary>
    Private Shared Function CompleteServiceResult(chatId As Long, result As SilaProcessResult, logContext As SilaAiLogContext,
                                                  Optional forcedResponseType As String = "") As SilaProcessResult
        If result IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(result.MessageText) Then
            SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(result.MessageText), 10)
        End If

        If result IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(result.DocumentPath) Then
            SilaAiRuntimeLogger.WriteRuntimeEvent("PDF_GENERATED", "تم توليد ملف PDF.", New Dictionary(Of String, Object) From {
                {"chat_id", chatId},
                {"document_path", result.DocumentPath},
                {"document_file_name", result.DocumentFileName},
                {"result_classification", result.ResultClassification}
            })
        End If

        Return FinalizeResult(logContext, result, forcedResponseType)
    End Function

    ''' <summary>
    ''' Picks a financial intent from fixed keyword signals and returns the first match in a set
    ''' order, or "". Example: text with a cash keyword and the inventory-count word returns
    ''' "cash_reconciliation", since cash is tested before inventory count. An invoice create
    ''' command that also contains receipt words with a treasury move returns "invoice_entry",
    ''' because invoice entry is tested before receipt entry.
    ''' </summary>
    Private Shared Function ClassifyHighPriorityFinancialIntent(text As String, chatId As Long, logContext As SilaAiLogContext) As String
        Dim normalized As String = VelratoCanonicalTerms.NormalizeArabic((If(text, "")).Trim()).ToLowerInvariant()
        Dim isTrialBalance As Boolean = SilaTrialBalanceReportService.LooksLikeTrialBalanceRequest(normalized)
        Dim isFinalReport As Boolean = SilaFinalReportService.LooksLikeFinalReportRequest(normalized)
        Dim isAccountingInsight As Boolean = SilaAccountingInsightService.LooksLikeAccountingInsightRequest(normalized)
        Dim isInvoiceReapproval As Boolean = SilaInvoiceReapprovalService.LooksLikeInvoiceReapprovalRequest(normalized)
        Dim hasJournalKeyword As Boolean = ContainsJournalRouteKeyword(normalized)
        ' Cash reconciliation needs a cash keyword and an adjustment word together. The
        ' inventory-count word appears in the adjustment list, so a cash keyword plus that word is
        ' read as cash reconciliation.
        Dim hasCashKeyword As Boolean = VelratoCanonicalTerms.ContainsAny(normalized, "خزينة", "خزينه", "الخزينة", "الخزينه", "الخزائن", "الخزاين", "الصندوق")
        Dim hasCashAdjustmentReason As Boolean = VelratoCanonicalTerms.ContainsAny(normalized, "عجز", "فائض", "فايض", "تسوية", "تسويه", "جرد", "فروقات نقدية", "فروقات نقديه", "فروقات الصندوق")
        Dim hasCashReconciliation As Boolean = hasCashKeyword AndAlso hasCashAdjustmentReason
        Dim hasInventoryCountKeyword As Boolean = normalized.Contains("جرد")
        Dim hasInventoryGoodsKeyword As Boolean = VelratoCanonicalTerms.ContainsAny(normalized, "صنف", "اصناف", "أصناف", "المخزون", "مخزون", "مخزن", "المخزن", "كمية", "الكميه", "الكمية")
        ' An invoice create command needs an invoice word and a create verb together.
        Dim hasInvoiceCreateCommand As Boolean = VelratoCanonicalTerms.ContainsAny(normalized, "فاتورة", "فواتير") AndAlso VelratoCanonicalTerms.ContainsAny(normalized, "انشئ", "انشاء", "انشا", "أنشئ", "إنشاء", "أنشأ", "سجل", "اعمل", "ادخال", "إدخال")
        Dim hasInvoiceReportCommand As Boolean = VelratoCanonicalTerms.ContainsAny(normalized, "حركة", "تقرير", "كشف", "اطبع", "طباعة", "طباعه")
        Dim hasReceiptKeyword As Boolean = VelratoCanonicalTerms.ContainsAny(normalized, "ايصال", "إيصال", "اصال", "إصال", "سند قبض", "سند دفع")
        Dim hasReceiptTreasuryMove As Boolean = VelratoCanonicalTerms.ContainsAny(normalized, "قبض", "دفع", "صرف")
        Dim hasReceiptCreateCommand As Boolean = VelratoCanonicalTerms.ContainsAny(normalized, "انشئ", "أنشئ", "إنشاء", "انشاء", "انشا", "أنشأ", "انشي", "اعمل", "سجل", "ادخل", "إدخال")
        ' A receipt signal needs a treasury-move word together with either a receipt word or a
        ' create verb. A journal keyword or an invoice report word cancels it, but an invoice
        ' create command does not.
        Dim hasExplicitReceiptSignal As Boolean = ((hasReceiptKeyword AndAlso hasReceiptTreasuryMove) OrElse (hasReceiptCreateCommand AndAlso hasReceiptTreasuryMove)) AndAlso Not hasJournalKeyword AndAlso Not hasInvoiceReportCommand
        ' The flexible journal check is tried only when no journal keyword, invoice report or
        ' create command, or receipt signal is present.
        Dim hasFlexibleJournalSignal As Boolean = Not hasJournalKeyword AndAlso Not hasInvoiceReportCommand AndAlso Not hasInvoiceCreateCommand AndAlso Not hasExplicitReceiptSignal AndAlso LooksLikeFlexibleJournalPosting(normalized)
        ' The inventory-count word and a goods word must appear together. Journal, invoice and
        ' receipt signals all cancel the count.
        Dim hasInventoryCountSignal As Boolean = hasInventoryCountKeyword AndAlso hasInventoryGoodsKeyword AndAlso Not hasJournalKeyword AndAlso Not hasInvoiceCreateCommand AndAlso Not hasExplicitReceiptSignal AndAlso Not hasInvoiceReportCommand AndAlso (Not hasCashKeyword OrElse hasInventoryGoodsKeyword)

        ' This order of tests settles texts that raise several signals at once.
        If isInvoiceReapproval Then Return "invoice_reapproval"
        If isTrialBalance Then Return "trial_balance_report"
        If isFinalReport Then Return "final_report"
        If isAccountingInsight Then Return "accounting_insight"
        If hasCashReconciliation Then Return "cash_reconciliation"
        If hasJournalKeyword OrElse hasFlexibleJournalSignal Then Return "journal_entry"
        If hasInventoryCountSignal Then Return "inventory_count"
        If hasInvoiceCreateCommand Then Return "invoice_entry"
        If hasExplicitReceiptSignal Then Return "receipt_entry"

        Return ""
    End Function

    ''' <summary>
    ''' Recognizes journal postings phrased without the journal word. Report, document, invoice and
    ''' receipt words rule the text out first. It then needs a posting verb together with an
    ''' accounting subject word or any digit. Example: a posting verb followed by "500" returns True
    ''' through the digit alone, while the same verb with no subject word and no digit returns
    ''' False.
    ''' </summary>
    Private Shared Function LooksLikeFlexibleJournalPosting(normalizedText As String) As Boolean
        Dim normalized As String = If(normalizedText, "")
        If normalized = "" Then Return False

        If VelratoCanonicalTerms.ContainsAny(normalized, "تقرير", "كشف", "حركة", "اطبع", "طباعة", "فاتورة", "فواتير", "ايصال", "إيصال") Then
            Return False
        End If

        Dim hasPostVerb As Boolean = VelratoCanonicalTerms.ContainsAny(normalized,
            "اثبت", "إثبت", "ثبت", "سجل", "سجلها", "سجل العملية", "سجل العمليه", "قيدها", "قيّدها", "رحلها", "رحّلها",
            "حولها", "حوّلها", "اعمل معالجة", "معالجة محاسبية", "معالجه محاسبيه")
        Dim hasAccountingSubject As Boolean = VelratoCanonicalTerms.ContainsAny(normalized,
            "اصل", "أصل", "اهلاك", "إهلاك", "مصروف", "مصاريف", "ايراد", "إيراد", "مورد", "عميل", "خزينة", "الخزينة",
            "مصرف", "بنك", "سداد", "تحصيل", "عهدة", "مرتبات", "رواتب", "تسوية", "تسويه", "شراء", "اشترينا", "اشتريت")
        Dim hasAmount As Boolean = Regex.IsMatch(normalized, "\d")

        Return hasPostVerb AndAlso (hasAccountingSubject OrElse hasAmount)
    End Function

    ''' <summary>
    ''' True for any listed journal phrase, or for a listed posting verb appearing together with one
    ''' of the listed accounting subjects.
    ''' </summary>
    Private Shared Function ContainsJournalRouteKeyword(normalizedText As String) As Boolean
        Dim normalized As String = If(normalizedText, "")
        Return VelratoCanonicalTerms.ContainsAny(normalized,
            "قيد", "قيود", "قيد مالي", "قيد محاسبي",
            "ترحيل قيد", "رحل قيد", "رحّل قيد",
            "انشئ قيد", "إنشاء قيد", "أنشئ قيد", "اعمل قيد", "سجل قيد",
            "اقترح قيد", "القيد المناسب",
            "شراء اصل", "شراء أصل", "اشتريت اصل", "اشتريت أصل", "اشترينا اصل", "اشترينا أصل",
            "اصل جديد", "أصل جديد") OrElse
            (VelratoCanonicalTerms.ContainsAny(normalized, "اثبت", "إثبت", "ثبت", "سجل العملية", "سجل العمليه") AndAlso
             VelratoCanonicalTerms.ContainsAny(normalized, "اصل", "أصل", "اهلاك", "إهلاك", "مصروف", "سداد", "تحصيل", "تسوية", "تسويه"))
    End Function

    ''' <summary>
    ''' Removes the chat's latest pending session when its type is a receipt draft, so text routed
    ''' to journal or cash handling is not treated as a reply to that draft. Other pending types,
    ''' and older sessions, are left alone.
    ''' </summary>
    Private Shared Sub BypassPendingReceiptForJournalKeyword(chatId As Long, selectedIntent As String, logContext As SilaAiLogContext)
        Dim pending As SilaPendingPlanSession = Nothing
        Dim pendingState As String = ""
        If Not SilaAiSessionStore.TryGetLatestPendingPlanByChat(chatId, pending, pendingState) OrElse pending Is Nothing Then
            Return
        End If

        If Not SilaReceiptEntryService.IsReceiptDraftPendingType(pending.PendingEntityType) Then
            Return
        End If

        SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
    End Sub

    ''' <summary>
    ''' Every exit of the public entry points passes through here. A Nothing result becomes a
    ''' generic failure. A forced response type wins; otherwise success gives "success", a pending
    ''' pick gives "suggestion", and anything else is mapped from the current stage. SQL text and a
    ''' positive row count are copied into the log context. A failure's error message is copied only
    ''' when the context has no exception message yet, so the first recorded error is kept.
    ''' </summary>
    Private Shared Function FinalizeResult(logContext As SilaAiLogContext, result As SilaProcessResult, Optional forcedResponseType As String = "") As SilaProcessResult
        Dim finalized As SilaProcessResult = If(result, SilaProcessResult.CreateFailure("حدث خطأ غير متوقع أثناء تجهيز النتيجة.", ""))
        Dim responseType As String = forcedResponseType

        If String.IsNullOrWhiteSpace(responseType) Then
            If finalized.Succeeded Then
                responseType = "success"
            ElseIf finalized.NeedsUserPick Then
                responseType = "suggestion"
            Else
                responseType = DetermineFailureResponseType(logContext.CurrentStage)
            End If
        End If

        ' The request id of the log context is copied onto the result, so a reply can be matched
        ' to its log entries.
        finalized.RequestId = If(logContext Is Nothing, "", logContext.RequestId)

        If logContext IsNot Nothing Then
            If Not String.IsNullOrWhiteSpace(finalized.SqlText) Then
                logContext.FinalSql = finalized.SqlText
            End If
            If finalized.RowsCount > 0 Then
                logContext.RowCount = finalized.RowsCount
            End If
            If Not finalized.Succeeded AndAlso Not finalized.NeedsUserPick AndAlso Not String.IsNullOrWhiteSpace(finalized.ErrorMessage) AndAlso String.IsNullOrWhiteSpace(logContext.ExceptionMessage) Then
                logContext.ExceptionMessage = finalized.ErrorMessage
            End If
            ' The runtime log and the user history both receive the same finalized result and
            ' response type.
            SilaAiRuntimeLogger.WriteResult(logContext, finalized, responseType)
            SilaUserHistoryService.WriteRequestResult(logContext, finalized, responseType)
        End If

        Return finalized
    End Function

    ''' <summary>
    ''' Maps the stage reached to a failure category. Example: "SQL_Execute" is trimmed and
    ''' lower-cased to "sql_execute" and gives execution_fail. Nothing or an unknown stage also
    ''' gives execution_fail.
    ''' </summary>
    Private Shared Function DetermineFailureResponseType(currentStage As String) As String
        Select Case (If(currentStage, "")).Trim().ToLowerInvariant()
            Case "parse"
                Return "parse_fail"
            Case "validation", "resolution", "callback_resume"
                Return "validation_fail"
            Case Else
                Return "execution_fail"
        End Select
    End Function

    ''' <summary>
    ''' Only whole-message matches count: "pdf", "/pdf", "refresh" or the single report word, after
    ''' Arabic normalization and lower-casing. Longer requests containing these words pass.
    ''' </summary>
    Private Shared Function IsDisabledLegacyCommand(text As String) As Boolean
        Dim normalized As String = VelratoCanonicalTerms.NormalizeArabic(If(text, "")).ToLowerInvariant()
        Return normalized = "pdf" OrElse normalized = "/pdf" OrElse normalized = "refresh" OrElse normalized = "تقرير"
    End Function

    ''' <summary>
    ''' For an item list report whose explicit column clause names columns the business rules cannot
    ''' map, this saves the plan in an "item_report_columns" pending session and returns a failure
    ''' listing those columns. Only the list of unknown columns is used here, so recognized columns
    ''' are not checked. Without an explicit clause, or with every column known, it returns False
    ''' and the plan goes on.
    ''' </summary>
    Private Shared Function TryBuildPendingItemReportColumnsClarification(chatId As Long, plan As SilaQueryPlan, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing
        If Not IsItemListReportPlan(plan) Then Return False

        Dim explicitColumnClause As String = ""
        If Not SilaBusinessRules.TryExtractExplicitItemColumnClause(plan.UserText, explicitColumnClause) Then
            Return False
        End If

        Dim unknownColumns As List(Of String) = Nothing
        SilaBusinessRules.ParseItemProjectionFieldsFromText(explicitColumnClause, unknownColumns)

        If unknownColumns Is Nothing OrElse unknownColumns.Count = 0 Then
            Return False
        End If

        ' This session gets no options, expiry or route type here. It is found later through
        ' TryGetLatestPendingPlanByChat by its pending type alone.
        SilaAiSessionStore.SavePendingPlan(New SilaPendingPlanSession() With {
            .SessionId = Guid.NewGuid().ToString("N").Substring(0, 12),
            .ChatId = chatId,
            .UserText = If(plan.UserText, ""),
            .PendingPlanJson = JsonConvert.SerializeObject(plan),
            .PendingEntityType = "item_report_columns"
        })

        result = SilaProcessResult.CreateFailure(BuildUnknownItemColumnsMessage(unknownColumns), "")
        Return True
    End Function

    ''' <summary>
    ''' Handles the reply to an unknown-columns question. A reply with no recognized column, or with
    ''' any unknown one, keeps the session and asks again. For example, a reply naming one known and
    ''' one unknown column lists only the unknown one. A fully recognized reply replaces the plan's
    ''' requested fields, rewrites its user text, removes the session and runs the plan.
    ''' </summary>
    Private Shared Function TryResumePendingItemReportColumns(chatId As Long, cleanText As String, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing
        If String.IsNullOrWhiteSpace(cleanText) Then Return False

        Dim pending As SilaPendingPlanSession = Nothing
        Dim pendingState As String = ""
        If Not SilaAiSessionStore.TryGetLatestPendingPlanByChat(chatId, pending, pendingState) OrElse pending Is Nothing Then
            Return False
        End If

        If Not String.Equals(If(pending.PendingEntityType, ""), "item_report_columns", StringComparison.OrdinalIgnoreCase) Then
            Return False
        End If

        Dim newRequestedFields As List(Of String) = Nothing
        Dim parsedFields = SilaBusinessRules.ParseItemProjectionFieldsFromText(cleanText, newRequestedFields)
        If parsedFields.Count = 0 OrElse (newRequestedFields IsNot Nothing AndAlso newRequestedFields.Count > 0) Then
            ' The session is touched with 0 rather than removed, so the next reply can still
            ' resume it.
            SilaAiSessionStore.TouchPendingPlan(pending.SessionId, 0)
            If newRequestedFields Is Nothing OrElse newRequestedFields.Count = 0 Then
                ' When nothing was recognized and nothing was reported as unknown, the whole reply
                ' is shown back as the column that was not understood.
                newRequestedFields = New List(Of String) From {cleanText}
            End If
            result = SilaProcessResult.CreateFailure(BuildUnknownItemColumnsMessage(newRequestedFields), "")
            Return True
        End If

        Dim pendingPlan As SilaQueryPlan = Nothing
        Try
            pendingPlan = JsonConvert.DeserializeObject(Of SilaQueryPlan)(pending.PendingPlanJson)
        Catch ex As Exception
            ' A stored plan that cannot be deserialized is dropped together with its session, and
            ' the exception text goes into the failure's error field.
            SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
            result = SilaProcessResult.CreateFailure("تعذر استرجاع تقرير الأصناف المعلّق. أرسل الطلب من جديد.", ex.Message)
            Return True
        End Try

        Dim resumedPlan = CloneCallbackPlan(pendingPlan)
        If resumedPlan Is Nothing Then
            SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
            result = SilaProcessResult.CreateFailure("تعذر تجهيز تقرير الأصناف المعلّق. أرسل الطلب من جديد.", "")
            Return True
        End If

        ' Requested fields are replaced, not merged, with the columns parsed from this reply.
        resumedPlan.RequestedFields = parsedFields
        resumedPlan.UserText = BuildItemColumnResumeUserText(If(resumedPlan.UserText, ""), cleanText)
        ' The session is removed before normalization and execution, so a later failure does not
        ' leave it to catch the next message.
        SilaAiSessionStore.RemovePendingPlan(pending.SessionId)

        SilaAiRuntimeLogger.MarkStage(logContext, "normalize")
        resumedPlan = SilaQueryPlanNormalizer.Normalize(resumedPlan, logContext)
        SilaAiRuntimeLogger.MarkStage(logContext, "enrich")
        resumedPlan = SilaBusinessRuleEnricher.Enrich(resumedPlan, logContext)

        Dim permissionFailure As String = ""
        If Not SilaPermissionService.AuthorizePlan(chatId, resumedPlan, logContext, permissionFailure) Then
            result = SilaProcessResult.CreateFailure(If(String.IsNullOrWhiteSpace(permissionFailure), "لا تملك صلاحية تنفيذ هذا الطلب.", permissionFailure), "")
            Return True
        End If

        ' ExecutePlan is called directly, so the rewritten user text is not put through the
        ' unknown-columns check again.
        result = ExecutePlan(chatId, resumedPlan, logContext)
        Return True
    End Function

    ''' <summary>
    ''' True for "items" or "inventory" domain plans (case-insensitive) whose query shape is
    ''' "list_report".
    ''' </summary>
    Private Shared Function IsItemListReportPlan(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        Dim domain As String = If(plan.Domain, "").Trim().ToLowerInvariant()
        If domain <> "items" AndAlso domain <> "inventory" Then Return False
        Return String.Equals(If(plan.QueryShape, ""), "list_report", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Trims each name, drops blanks and drops exact repeats (List.Contains is case-sensitive),
    ''' then joins with an Arabic comma. Example: {" Size", "Size", "", "size"} gives "Size، size".
    ''' With nothing left, a fixed "unspecified" phrase is shown. The message ends with the
    ''' supported column names as a hint.
    ''' </summary>
    Private Shared Function BuildUnknownItemColumnsMessage(unknownColumns As IEnumerable(Of String)) As String
        Dim cleanColumns As New List(Of String)()
        If unknownColumns IsNot Nothing Then
            For Each col As String In unknownColumns
                Dim value As String = (If(col, "")).Trim()
                If value <> "" AndAlso Not cleanColumns.Contains(value) Then
                    cleanColumns.Add(value)
                End If
            Next
        End If

        Dim columnsText As String = If(cleanColumns.Count = 0, "غير محددة", String.Join("، ", cleanColumns))

        Return "لم أفهم هذه الأعمدة: " & columnsText & vbCrLf &
               "اكتب الأعمدة المطلوبة مثل:" & vbCrLf &
               "رقم الصنف، اسم الصنف، الرصيد، التصنيف، المجموعة، السعر، السعر الثاني، السعر الثالث، التكلفة."
    End Function

    ''' <summary>
    ''' Replaces any existing column clause in the original request with the new column text.
    ''' Example: a request ending in a column-clause keyword followed by old names, with new text
    ''' "A، B", keeps the part before the keyword and appends " الأعمدة: A، B". An empty original
    ''' becomes a fixed item report phrase followed by the columns.
    ''' </summary>
    Private Shared Function BuildItemColumnResumeUserText(originalText As String, columnText As String) As String
        Dim baseText As String = (If(originalText, "")).Trim()
        Dim cleanColumnText As String = (If(columnText, "")).Trim()

        If baseText = "" Then
            Return "تقرير الأصناف الأعمدة: " & cleanColumnText
        End If

        ' Besides the readable keyword spellings, the alternation lists further spellings that are
        ' matched exactly as written. The match runs from the first keyword preceded by start or
        ' whitespace to the end of the text.
        Dim clausePattern As String = "(?:^|\s)(?:الأعمدة\s+المطلوبة|الاعمدة\s+المطلوبة|الأعمدة|الاعمدة|columns|ط§ظ„ط£ط¹ظ…ط¯ط©\s+ط§ظ„ظ…ط·ظ„ظˆط¨ط©|ط§ظ„ط§ط¹ظ…ط¯ط©\s+ط§ظ„ظ…ط·ظ„ظˆط¨ط©|ط§ظ„ط£ط¹ظ…ط¯ط©|ط§ظ„ط§ط¹ظ…ط¯ط©)\s*:?.*$"
        Dim withoutClause As String = System.Text.RegularExpressions.Regex.Replace(
            baseText,
            clausePattern,
            "",
            System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.CultureInvariant).Trim()

        ' When the clause was the whole text, removal leaves nothing, so the full original is kept
        ' and the new clause is appended after it.
        If withoutClause = "" Then
            withoutClause = baseText
        End If

        Return withoutClause & " الأعمدة: " & cleanColumnText
    End Function

    ''' <summary>
    ''' Treats a short reply as the missing account name of the chat's latest pending accounts plan.
    ''' The session is removed before the plan is rewritten, normalized, enriched,
    ''' permission-checked and executed. It returns False, keeping the session, when the heuristics
    ''' reject the reply or the restored plan is not in the accounts domain.
    ''' </summary>
    Private Shared Function TryResumePendingAccountClarification(chatId As Long, cleanText As String, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing

        Dim pending As SilaPendingPlanSession = Nothing
        Dim pendingState As String = ""
        If Not SilaAiSessionStore.TryGetLatestPendingPlanByChat(chatId, pending, pendingState) OrElse pending Is Nothing Then
            Return False
        End If

        If Not ShouldTryPendingAccountClarification(cleanText, pending, logContext) Then
            Return False
        End If

        Dim pendingPlan As SilaQueryPlan = Nothing
        Try
            pendingPlan = JsonConvert.DeserializeObject(Of SilaQueryPlan)(pending.PendingPlanJson)
        Catch ex As Exception
            SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
            result = SilaProcessResult.CreateFailure("تعذر استرجاع الطلب المعلّق. أرسل السؤال مرة أخرى.", ex.Message)
            Return True
        End Try

        ' A deserialized plan that is Nothing or outside the accounts domain returns False. The
        ' session stays stored.
        If Not IsAccountsPlan(pendingPlan) Then
            Return False
        End If

        SilaAiRuntimeLogger.MarkStage(logContext, "callback_resume")
        logContext.ParsedPlanJson = SilaAiRuntimeLogger.SerializeObject(pendingPlan)
        logContext.LastPlanJson = logContext.ParsedPlanJson

        Dim resumedPlan = CloneCallbackPlan(pendingPlan)
        If resumedPlan Is Nothing Then
            SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
            result = SilaProcessResult.CreateFailure("تعذر تجهيز الطلب المعلّق بعد التوضيح.", "")
            Return True
        End If

        ' Removed before execution, so another ambiguity found by ExecutePlan saves a new session
        ' instead of reusing this one.
        SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
        ApplyPendingAccountClarification(resumedPlan, pending.PendingEntityType, cleanText, logContext)

        SilaAiRuntimeLogger.MarkStage(logContext, "normalize")
        resumedPlan = SilaQueryPlanNormalizer.Normalize(resumedPlan, logContext)
        SilaAiRuntimeLogger.MarkStage(logContext, "enrich")
        resumedPlan = SilaBusinessRuleEnricher.Enrich(resumedPlan, logContext)

        Dim permissionFailure As String = ""
        If Not SilaPermissionService.AuthorizePlan(chatId, resumedPlan, logContext, permissionFailure) Then
            result = SilaProcessResult.CreateFailure(If(String.IsNullOrWhiteSpace(permissionFailure), "لا تملك صلاحية تنفيذ هذا الطلب.", permissionFailure), "")
            Return True
        End If

        result = ExecutePlan(chatId, resumedPlan, logContext)
        Return True
    End Function

    ''' <summary>
    ''' A reply is read as an account clarification only when the latest pending type is account,
    ''' customer or tree and the stored plan JSON names the accounts domain. It must not look like a
    ''' fresh query, must have one to six tokens and be at most 80 characters. Example: a two-word
    ''' name passes, and a seven-word sentence fails but leaves the session. A fresh query also
    ''' deletes the session as a side effect.
    ''' </summary>
    Private Shared Function ShouldTryPendingAccountClarification(cleanText As String, pending As SilaPendingPlanSession, logContext As SilaAiLogContext) As Boolean
        If pending Is Nothing OrElse String.IsNullOrWhiteSpace(cleanText) Then Return False

        Dim pendingType As String = If(pending.PendingEntityType, "").Trim().ToLowerInvariant()
        If pendingType <> "account" AndAlso pendingType <> "customer" AndAlso pendingType <> "tree" Then
            Return False
        End If

        If Not PendingPlanJsonLooksLikeAccounts(pending.PendingPlanJson) Then
            Return False
        End If

        If LooksLikeFreshUserQuery(cleanText) Then
            SilaAiSessionStore.RemovePendingPlan(pending.SessionId)
            Return False
        End If

        Dim tokenCount As Integer = CountTokens(cleanText)
        If tokenCount <= 0 OrElse tokenCount > 6 Then
            Return False
        End If

        Dim clean As String = cleanText.Trim()
        If clean.Length > 80 Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Replaces the account entity with the reply as unresolved text in "text_resume" mode and
    ''' clears the customer. Statement plans get their user text rewritten to an account movement
    ''' phrase followed by the reply. Ambiguities, follow-up mode and the account and customer
    ''' resolution needs are then cleared. Only name filters are synchronized, because the id passed
    ''' is 0.
    ''' </summary>
    Private Shared Sub ApplyPendingAccountClarification(plan As SilaQueryPlan, pendingEntityType As String, clarificationText As String, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return

        If plan.Entities Is Nothing Then
            plan.Entities = New SilaPlanEntities()
        End If
        plan.Entities.EnsureDefaults()

        If plan.NeedsResolution Is Nothing Then
            plan.NeedsResolution = New List(Of String)()
        End If
        If plan.Ambiguities Is Nothing Then
            plan.Ambiguities = New List(Of VelratoPlanAmbiguity)()
        End If

        Dim accountText As String = (If(clarificationText, "")).Trim()
        SetEntityCandidate(plan.Entities.Account, accountText, "text_resume")
        ' Clearing the customer leaves the account as the only entity for the resolver to match.
        ClearEntity(plan.Entities.Customer)

        If IsAccountStatementPlan(plan) Then
            plan.UserText = "حركة حساب " & accountText
        End If

        plan.Ambiguities.Clear()
        plan.FollowupMode = "none"
        ' RemoveNeedResolution also drops "tree" needs for "account", and in the accounts domain
        ' "customer" needs too, through IsEquivalentResolutionNeed.
        RemoveNeedResolution(plan, "account")
        RemoveNeedResolution(plan, "customer")
        SynchronizeEntityFilters(plan, "account", accountText, 0)
    End Sub

    ''' <summary>
    ''' Sets the reference to plain unresolved text: text and name both get the trimmed value, while
    ''' code and id are cleared, so the resolver has to search again by name.
    ''' </summary>
    Private Shared Sub SetEntityCandidate(entityRef As VelratoEntityRef, value As String, matchMode As String)
        If entityRef Is Nothing Then Return

        Dim cleanValue As String = (If(value, "")).Trim()
        entityRef.Text = cleanValue
        entityRef.Name = cleanValue
        entityRef.Code = ""
        entityRef.Id = Nothing
        entityRef.MatchMode = (If(matchMode, "")).Trim()
        entityRef.Resolved = False
    End Sub

    ''' <summary>
    ''' Rewrites only filters that already exist and never adds one. Account-like types apply only
    ''' in the accounts domain, while item and cost-center types apply in any domain. Text updates
    ''' name fields when non-blank, and the id updates id fields when positive. Example: type "tree"
    ''' in the accounts domain, text "Cash" and id 0 sets account_name to "Cash" and leaves
    ''' account_id alone.
    ''' </summary>
    Private Shared Sub SynchronizeEntityFilters(plan As SilaQueryPlan, entityType As String, entityText As String, Optional entityId As Integer = 0)
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return

        Dim cleanText As String = (If(entityText, "")).Trim()
        Dim cleanType As String = (If(entityType, "")).Trim().ToLowerInvariant()
        Dim cleanDomain As String = (If(plan.Domain, "")).Trim().ToLowerInvariant()

        For Each filter As VelratoPlanFilter In plan.Filters
            If filter Is Nothing Then Continue For

            Select Case cleanType
                Case "account", "customer", "tree"
                    ' Outside the accounts domain an account, customer or tree selection changes
                    ' no filter.
                    If cleanDomain <> "accounts" Then Continue For

                    Select Case (If(filter.Field, "")).Trim().ToLowerInvariant()
                        Case "account_name", "customer_name"
                            If cleanText = "" Then Continue For
                            filter.Value = cleanText
                            Continue For
                        Case "account_id"
                            If entityId <= 0 Then Continue For
                            filter.Value = entityId.ToString()
                            Continue For
                    End Select

                Case "item"
                    Select Case (If(filter.Field, "")).Trim().ToLowerInvariant()
                        Case "item_name"
                            If cleanText = "" Then Continue For
                            filter.Value = cleanText
                            Continue For
                        Case "item_id"
                            If entityId <= 0 Then Continue For
                            filter.Value = entityId.ToString()
                            Continue For
                    End Select

                Case "cost_center", "tree_cost"
                    Select Case (If(filter.Field, "")).Trim().ToLowerInvariant()
                        Case "tree_cost_name", "cost_center_name"
                            If cleanText = "" Then Continue For
                            filter.Value = cleanText
                            Continue For
                        Case "tree_cost_id", "cost_center_id"
                            If entityId <= 0 Then Continue For
                            filter.Value = entityId.ToString()
                            Continue For
                    End Select
            End Select
        Next
    End Sub

    ''' <summary>
    ''' True when the text, after Arabic normalization, contains any listed report, query, analysis
    ''' or document word. Such a reply is treated as a new request, not as an answer to the pending
    ''' account question.
    ''' </summary>
    Private Shared Function LooksLikeFreshUserQuery(text As String) As Boolean
        Dim normalized As String = VelratoCanonicalTerms.NormalizeArabic(If(text, "")).Trim().ToLowerInvariant()
        If normalized = "" Then Return False

        Return VelratoCanonicalTerms.ContainsAny(normalized, "رصيد", "حركة حساب", "كشف حساب", "بيان حساب",
                               "حركة صنف", "حركه صنف", "حركة الصنف", "حركه الصنف", "تقرير", "قائمة",
                               "تحليل", "حلل", "راجع", "كم", "عدد", "فاتورة", "فواتير",
                               "ايصال", "إيصال", "قيد", "قيود", "جرد",
                               "ميزان المراجعة", "حساب المتاجرة", "الأرباح والخسائر", "الارباح والخسائر",
                               "الميزانية", "اجمالي", "إجمالي", "اعطني", "أعطني", "اعرض", "هات",
                               "أعلى", "اعلى", "أكبر", "اكبر",
                               "العملاء", "الحسابات", "المدينون", "المدينين", "الدائنون", "الدائنين")
    End Function

    ''' <summary>
    ''' Counts words split on spaces, tabs and line breaks, ignoring empty pieces. Example: "  a
    ''' b\tc " gives 3.
    ''' </summary>
    Private Shared Function CountTokens(text As String) As Integer
        Dim normalized As String = (If(text, "")).Trim()
        If normalized = "" Then Return 0

        Return normalized.Split({" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).Length
    End Function

    ''' <summary>
    ''' Domain comparison ignores case, so "Accounts" counts. A Nothing plan is False.
    ''' </summary>
    Private Shared Function IsAccountsPlan(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        Return String.Equals(If(plan.Domain, ""), "accounts", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Within the accounts domain, any of four markers makes a statement plan: either statement
    ''' measure, the "statement" query shape or the "statement" action.
    ''' </summary>
    Private Shared Function IsAccountStatementPlan(plan As SilaQueryPlan) As Boolean
        If Not IsAccountsPlan(plan) Then Return False

        If String.Equals(If(plan.Measure, ""), "account_statement", StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If

        If String.Equals(If(plan.Measure, ""), "account_statement_with_items", StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If

        If String.Equals(If(plan.QueryShape, ""), "statement", StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If

        Return String.Equals(If(plan.Action, ""), "statement", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' True for wording that asks for the combined movement of a parent account and its children,
    ''' which TryBlockParentAccountStatement refuses instead of offering a child picker.
    ''' </summary>
    Private Shared Function LooksLikeExplicitParentAggregateRequest(userText As String) As Boolean
        Dim normalized As String = VelratoCanonicalTerms.NormalizeArabic(If(userText, "")).Trim().ToLowerInvariant()
        If normalized = "" Then Return False

        Return VelratoCanonicalTerms.ContainsAny(normalized, "مجمع", "تجميعي", "اجمالي", "إجمالي", "حساب رئيسي", "الحساب الرئيسي", "كل الحسابات التابعة", "الحسابات التابعة", "حركة الحساب الرئيسي")
    End Function

    ''' <summary>
    ''' Checks the raw JSON text instead of deserializing it, accepting either no space or one space
    ''' after the colon. The comparison ignores case, so {"Domain":"Accounts"} also matches. Other
    ''' spacing does not.
    ''' </summary>
    Private Shared Function PendingPlanJsonLooksLikeAccounts(pendingPlanJson As String) As Boolean
        Dim text As String = If(pendingPlanJson, "")
        Return text.IndexOf("""domain"":""accounts""", StringComparison.OrdinalIgnoreCase) >= 0 OrElse text.IndexOf("""domain"": ""accounts""", StringComparison.OrdinalIgnoreCase) >= 0
    End Function

    ''' <summary>
    ''' Applies a picked entity to the plan and returns the plan to use, which may be a new object.
    ''' If the entity is already resolved to this id, it is only finalized and synchronized. Item
    ''' picks load the item by id, or fall back to a resolved reference built from the label, and
    ''' clear any barcode. Other types go through the resolver, and document types also become
    ''' filters. Resolution needs, ambiguities and follow-up mode are cleared at the end.
    ''' </summary>
    Private Shared Function ApplyCallbackEntitySelection(plan As SilaQueryPlan, entityType As String, entityId As Integer, optionLabel As String, logContext As SilaAiLogContext, Optional logApplied As Boolean = True) As SilaQueryPlan
        If plan Is Nothing Then plan = New SilaQueryPlan()
        If plan.Entities Is Nothing Then plan.Entities = New SilaPlanEntities()
        plan.Entities.EnsureDefaults()
        If plan.NeedsResolution Is Nothing Then plan.NeedsResolution = New List(Of String)()
        If plan.Ambiguities Is Nothing Then plan.Ambiguities = New List(Of VelratoPlanAmbiguity)()

        Dim cleanType As String = (If(entityType, "")).Trim().ToLowerInvariant()
        ' When resolution already matches the pick, the resolver is not called again. The name
        ' falls back to text for filter synchronization.
        If IsSelectedEntityResolved(plan, cleanType, entityId) Then
            Dim resolvedRef As VelratoEntityRef = plan.Entities.GetRef(cleanType)
            Dim resolvedText As String = ""
            If resolvedRef IsNot Nothing Then
                resolvedText = (If(resolvedRef.Name, "")).Trim()
                If resolvedText = "" Then
                    resolvedText = (If(resolvedRef.Text, "")).Trim()
                End If
            End If

            MarkResolvedEntityFinal(resolvedRef, optionLabel)
            SynchronizeEntityFilters(plan, cleanType, resolvedText, entityId)
            RemoveNeedResolution(plan, cleanType)
            plan.Ambiguities.Clear()
            plan.FollowupMode = "none"

            Return plan
        End If

        Dim entityRef As VelratoEntityRef = Nothing
        If cleanType = "item" Then
            ' When the lookup finds no item, a reference marked Resolved with mode "picked" is
            ' built from the option label, so the pick still counts as resolved for
            ' IsSelectedEntityResolved.
            entityRef = SilaItemResolver.LookupById(entityId)
            If entityRef Is Nothing Then
                entityRef = New VelratoEntityRef("item") With {
                    .Id = entityId,
                    .Name = (If(optionLabel, "")).Trim(),
                    .Text = (If(optionLabel, "")).Trim(),
                    .MatchMode = "picked",
                    .Resolved = True
                }
            End If
            plan.Entities.Item = entityRef
            ' The barcode entity and its resolution need are dropped because the item now
            ' identifies the product directly.
            ClearEntity(plan.Entities.Barcode)
            RemoveNeedResolution(plan, "barcode")
        Else
            ' The plan is replaced by whatever ApplySelection returns, and the reference is read
            ' back from that plan.
            plan = SilaResolverEngine.ApplySelection(plan, cleanType, entityId, logContext)
            If plan IsNot Nothing AndAlso plan.Entities IsNot Nothing Then
                entityRef = plan.Entities.GetRef(cleanType)
            End If

            ' Document-type and sheet picks are held as filters, not entity references. The id
            ' goes into a "document_type" filter and the label into "document_type_name" when the
            ' filter does not already hold this id.
            If IsDocumentTypeSelection(cleanType) AndAlso Not IsFilterSelectionResolved(plan, cleanType, entityId) Then
                EnsureCallbackFilter(plan, "document_type", "=", entityId.ToString(CultureInfo.InvariantCulture))
                If Not String.IsNullOrWhiteSpace(optionLabel) Then
                    EnsureCallbackFilter(plan, "document_type_name", "=", optionLabel)
                End If
            End If
        End If

        ' A blank name is filled from the option label and a blank text from the name, so the
        ' synchronized filters and the log carry a readable value.
        If entityRef IsNot Nothing Then
            Dim resolvedEntityText As String = ""
            If String.IsNullOrWhiteSpace(entityRef.Name) Then
                entityRef.Name = (If(optionLabel, "")).Trim()
            End If
            If String.IsNullOrWhiteSpace(entityRef.Text) Then
                entityRef.Text = (If(entityRef.Name, "")).Trim()
            End If
            resolvedEntityText = (If(entityRef.Name, "")).Trim()
            If resolvedEntityText = "" Then
                resolvedEntityText = (If(entityRef.Text, "")).Trim()
            End If
            MarkResolvedEntityFinal(entityRef, optionLabel)
            SynchronizeEntityFilters(plan, cleanType, resolvedEntityText, entityId)
        End If
        RemoveNeedResolution(plan, cleanType)
        plan.Ambiguities.Clear()
        plan.FollowupMode = "none"

        Return plan
    End Function

    ''' <summary>
    ''' Deep-copies a plan, trying ClonePlan first and ignoring any exception from it. The fallback
    ''' is a JSON round trip, which copies only what serializes. Nothing is returned when both fail
    ''' or when the input is Nothing.
    ''' </summary>
    Private Shared Function CloneCallbackPlan(plan As SilaQueryPlan) As SilaQueryPlan
        If plan Is Nothing Then Return Nothing

        Try
            Dim cloned = plan.ClonePlan()
            If cloned IsNot Nothing Then
                Return cloned
            End If
        Catch
        End Try

        Try
            Return JsonConvert.DeserializeObject(Of SilaQueryPlan)(JsonConvert.SerializeObject(plan))
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A pick counts as applied when its filter holds the id (cost-center and document-type picks),
    ''' or when the entity reference is resolved with exactly that id. AndAlso means Id.Value is
    ''' read only after IsResolvedEntityLocked has confirmed a positive value.
    ''' </summary>
    Private Shared Function IsSelectedEntityResolved(plan As SilaQueryPlan, entityType As String, entityId As Integer) As Boolean
        If IsFilterSelectionResolved(plan, entityType, entityId) Then Return True

        If plan Is Nothing OrElse plan.Entities Is Nothing Then Return False

        Dim entityRef As VelratoEntityRef = plan.Entities.GetRef(entityType)
        Return IsResolvedEntityLocked(entityRef) AndAlso entityRef.Id.Value = entityId
    End Function

    ''' <summary>
    ''' Reads the filter value as an invariant-culture decimal and truncates it before comparing.
    ''' Example: "42.0" matches 42, while "" or "abc" returns False. Cost centers look only at the
    ''' "tree_cost_id" filter, and other types other than document types return False.
    ''' </summary>
    Private Shared Function IsFilterSelectionResolved(plan As SilaQueryPlan, entityType As String, entityId As Integer) As Boolean
        If plan Is Nothing Then Return False

        Dim cleanType As String = (If(entityType, "")).Trim().ToLowerInvariant()
        If IsCostCenterSelection(cleanType) Then
            Dim costCenterId As String = SilaSqlFilterBuilder.GetFilterValue(plan, "tree_cost_id")
            Dim numericCostCenterId As Decimal = 0D
            If costCenterId = "" OrElse Not Decimal.TryParse(costCenterId, NumberStyles.Any, CultureInfo.InvariantCulture, numericCostCenterId) Then Return False
            Return CInt(Decimal.Truncate(numericCostCenterId)) = entityId
        End If

        If Not IsDocumentTypeSelection(cleanType) Then Return False

        Dim documentTypeId As String = SilaSqlFilterBuilder.GetFilterValue(plan, "document_type")
        Dim numericDocumentTypeId As Decimal = 0D
        If documentTypeId = "" OrElse Not Decimal.TryParse(documentTypeId, NumberStyles.Any, CultureInfo.InvariantCulture, numericDocumentTypeId) Then Return False
        Return CInt(Decimal.Truncate(numericDocumentTypeId)) = entityId
    End Function

    Private Shared Function IsDocumentTypeSelection(entityType As String) As Boolean
        Dim cleanType As String = (If(entityType, "")).Trim().ToLowerInvariant()
        Return cleanType = "document_type" OrElse cleanType = "sheet"
    End Function

    Private Shared Function IsCostCenterSelection(entityType As String) As Boolean
        Dim cleanType As String = (If(entityType, "")).Trim().ToLowerInvariant()
        Return cleanType = "cost_center" OrElse cleanType = "tree_cost"
    End Function

    ''' <summary>
    ''' Updates the first filter whose field matches case-insensitively: it sets the operator and
    ''' value and clears ValueTo, so a former range becomes a single value. Without a match a new
    ''' filter is appended. A Nothing operator becomes "=".
    ''' </summary>
    Private Shared Sub EnsureCallbackFilter(plan As SilaQueryPlan, fieldName As String, operatorValue As String, value As String)
        If plan Is Nothing OrElse String.IsNullOrWhiteSpace(fieldName) Then Return
        If plan.Filters Is Nothing Then plan.Filters = New List(Of VelratoPlanFilter)()

        For Each filter As VelratoPlanFilter In plan.Filters
            If filter Is Nothing Then Continue For
            If String.Equals(If(filter.Field, ""), fieldName, StringComparison.OrdinalIgnoreCase) Then
                filter.Operator = If(operatorValue, "=")
                filter.Value = If(value, "")
                filter.ValueTo = ""
                Return
            End If
        Next

        plan.Filters.Add(New VelratoPlanFilter() With {
            .Field = fieldName,
            .Operator = If(operatorValue, "="),
            .Value = If(value, ""),
            .ValueTo = ""
        })
    End Sub

    ''' <summary>
    ''' Checks a resumed plan in a fixed order (plan present, known domain, measure, query shape,
    ''' the pick applied, no ambiguities), and the first failure sets the reason. A domain of
    ''' "unknown" counts as missing.
    ''' </summary>
    Private Shared Function IsCallbackPlanExecutable(plan As SilaQueryPlan, entityType As String, entityId As Integer, ByRef failureReason As String) As Boolean
        failureReason = ""

        If plan Is Nothing Then
            failureReason = "callback_plan_missing"
            Return False
        End If

        If String.IsNullOrWhiteSpace(plan.Domain) OrElse String.Equals(plan.Domain, "unknown", StringComparison.OrdinalIgnoreCase) Then
            failureReason = "missing_domain"
            Return False
        End If

        If String.IsNullOrWhiteSpace(plan.Measure) Then
            failureReason = "missing_measure"
            Return False
        End If

        If String.IsNullOrWhiteSpace(plan.QueryShape) Then
            failureReason = "missing_query_shape"
            Return False
        End If

        If Not IsSelectedEntityResolved(plan, entityType, entityId) Then
            failureReason = "selected_entity_not_resolved"
            Return False
        End If

        If plan.Ambiguities IsNot Nothing AndAlso plan.Ambiguities.Count > 0 Then
            failureReason = "ambiguity_state_not_cleared"
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Ensures both lists exist and ends follow-up mode. With a type and a positive id it also
    ''' finalizes that entity reference.
    ''' </summary>
    Private Shared Sub LockPlanForExecution(plan As SilaQueryPlan, logContext As SilaAiLogContext, Optional entityType As String = "", Optional entityId As Integer = 0)
        If plan Is Nothing Then Return

        If plan.NeedsResolution Is Nothing Then plan.NeedsResolution = New List(Of String)()
        If plan.Ambiguities Is Nothing Then plan.Ambiguities = New List(Of VelratoPlanAmbiguity)()

        plan.FollowupMode = "none"

        If entityType <> "" AndAlso entityId > 0 AndAlso plan.Entities IsNot Nothing Then
            Dim entityRef As VelratoEntityRef = plan.Entities.GetRef(entityType)
            If entityRef IsNot Nothing Then
                MarkResolvedEntityFinal(entityRef, "")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only leftover ambiguities block execution here. Remaining resolution needs do not stop SQL
    ''' generation.
    ''' </summary>
    Private Shared Function ValidatePlanReadyForExecution(plan As SilaQueryPlan, logContext As SilaAiLogContext, ByRef failureReason As String) As Boolean
        failureReason = ""

        If plan Is Nothing Then
            failureReason = "plan_missing"
            Return False
        End If

        Dim ambiguityCount As Integer = If(plan.Ambiguities Is Nothing, 0, plan.Ambiguities.Count)
        If ambiguityCount > 0 Then
            failureReason = "ambiguity_present_before_sql_generation"
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Ensures both lists exist, drops the resolution needs equivalent to the picked type, clears
    ''' all ambiguities and ends follow-up mode.
    ''' </summary>
    Private Shared Sub ClearCallbackFollowupState(plan As SilaQueryPlan, entityType As String, logContext As SilaAiLogContext)
        If plan Is Nothing Then Return

        If plan.NeedsResolution Is Nothing Then plan.NeedsResolution = New List(Of String)()
        If plan.Ambiguities Is Nothing Then plan.Ambiguities = New List(Of VelratoPlanAmbiguity)()

        RemoveNeedResolution(plan, entityType)
        plan.Ambiguities.Clear()
        plan.FollowupMode = "none"
    End Sub

    ''' <summary>
    ''' A reference counts as locked only when it has a positive id and its Resolved flag is True.
    ''' </summary>
    Private Shared Function IsResolvedEntityLocked(entityRef As VelratoEntityRef) As Boolean
        If entityRef Is Nothing Then Return False
        If Not entityRef.Id.HasValue OrElse entityRef.Id.Value <= 0 Then Return False

        Return entityRef.Resolved
    End Function

    ''' <summary>
    ''' Fills a blank name from the label and a blank text from the name, then recomputes Resolved
    ''' from the id alone, so a reference without a positive id is set to unresolved. A resolved
    ''' reference gets "final" in its match mode: "" becomes "resolved_final", "picked" becomes
    ''' "picked|final", and "Picked|Final" is only lower-cased. Repeated calls therefore do not add
    ''' the suffix twice.
    ''' </summary>
    Private Shared Sub MarkResolvedEntityFinal(entityRef As VelratoEntityRef, optionLabel As String)
        If entityRef Is Nothing Then Return

        If String.IsNullOrWhiteSpace(entityRef.Name) Then
            entityRef.Name = (If(optionLabel, "")).Trim()
        End If
        If String.IsNullOrWhiteSpace(entityRef.Text) Then
            entityRef.Text = (If(entityRef.Name, "")).Trim()
        End If
        entityRef.Resolved = entityRef.Id.HasValue AndAlso entityRef.Id.Value > 0
        If entityRef.Resolved Then
            Dim matchMode As String = (If(entityRef.MatchMode, "")).Trim().ToLowerInvariant()
            If matchMode = "" Then
                entityRef.MatchMode = "resolved_final"
            ElseIf matchMode.Contains("final") Then
                entityRef.MatchMode = matchMode
            Else
                entityRef.MatchMode = matchMode & "|final"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks backwards so that RemoveAt does not shift entries that have not been checked yet.
    ''' </summary>
    Private Shared Sub RemoveNeedResolution(plan As SilaQueryPlan, entityType As String)
        If plan Is Nothing OrElse plan.NeedsResolution Is Nothing Then Return
        Dim cleanType As String = (If(entityType, "")).Trim().ToLowerInvariant()

        For index As Integer = plan.NeedsResolution.Count - 1 To 0 Step -1
            If IsEquivalentResolutionNeed(plan.NeedsResolution(index), cleanType, plan) Then
                plan.NeedsResolution.RemoveAt(index)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Treats entity types as interchangeable when resolving one satisfies the other. Item and
    ''' barcode are interchangeable, as are account and tree, document_type and sheet, and
    ''' cost_center and tree_cost. Customer pairs with account or tree only in the accounts domain.
    ''' Example: selected "tree" with required "customer" is True only when the plan's domain is
    ''' accounts.
    ''' </summary>
    Private Shared Function IsEquivalentResolutionNeed(requiredType As String, selectedType As String, plan As SilaQueryPlan) As Boolean
        Dim normalizedRequired As String = (If(requiredType, "")).Trim().ToLowerInvariant()
        Dim normalizedSelected As String = (If(selectedType, "")).Trim().ToLowerInvariant()
        If normalizedRequired = "" OrElse normalizedSelected = "" Then Return False
        If String.Equals(normalizedRequired, normalizedSelected, StringComparison.OrdinalIgnoreCase) Then Return True
        If normalizedSelected = "item" AndAlso normalizedRequired = "barcode" Then Return True
        If normalizedSelected = "barcode" AndAlso normalizedRequired = "item" Then Return True
        If (normalizedSelected = "account" OrElse normalizedSelected = "tree") AndAlso (normalizedRequired = "account" OrElse normalizedRequired = "tree") Then Return True
        If IsAccountsDomain(plan) AndAlso (normalizedSelected = "account" OrElse normalizedSelected = "tree") AndAlso normalizedRequired = "customer" Then Return True
        If IsAccountsDomain(plan) AndAlso normalizedSelected = "customer" AndAlso (normalizedRequired = "account" OrElse normalizedRequired = "tree") Then Return True
        If (normalizedSelected = "document_type" OrElse normalizedSelected = "sheet") AndAlso (normalizedRequired = "document_type" OrElse normalizedRequired = "sheet") Then Return True
        If (normalizedSelected = "cost_center" OrElse normalizedSelected = "tree_cost") AndAlso (normalizedRequired = "cost_center" OrElse normalizedRequired = "tree_cost") Then Return True
        Return False
    End Function

    Private Shared Function IsAccountsDomain(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False
        Return String.Equals(If(plan.Domain, ""), "accounts", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Resets every identifying field and the resolved flag, so the resolver no longer treats the
    ''' reference as matched.
    ''' </summary>
    Private Shared Sub ClearEntity(entityRef As VelratoEntityRef)
        If entityRef Is Nothing Then Return
        entityRef.Text = ""
        entityRef.Name = ""
        entityRef.Code = ""
        entityRef.Id = Nothing
        entityRef.MatchMode = ""
        entityRef.Resolved = False
    End Sub

    ''' <summary>
    ''' Builds a string from space- or tab-separated hexadecimal code points. Example: "0041 0042"
    ''' gives "AB". Parts that do not parse as hex are skipped silently. A value that
    ''' Char.ConvertFromUtf32 rejects, such as a surrogate, throws.
    ''' </summary>
    Private Shared Function U(hexText As String) As String
        Dim value As String = (If(hexText, "")).Trim()
        If value = "" Then Return ""
        Dim parts As String() = value.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        Dim builder As New System.Text.StringBuilder()
        For Each part As String In parts
            Dim codePoint As Integer = 0
            If Integer.TryParse(part, NumberStyles.HexNumber, CultureInfo.InvariantCulture, codePoint) Then
                builder.Append(Char.ConvertFromUtf32(codePoint))
            End If
        Next
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Runs the callback and converts the result into a Telegram response.
    ''' </summary>
    Public Shared Async Function ProcessCallbackResponse(chatId As Long, callbackData As String, Optional resourceUse As SilaAiResourceUse = Nothing) As Task(Of TelegramResponse)
        Dim result = Await ProcessCallbackSelection(chatId, callbackData, resourceUse).ConfigureAwait(False)
        Return VelratoTelegramResponseBuilder.Build(result)
    End Function

    ''' <summary>
    ''' Main entry for free text. After normalization, authorization, the blank check, the login
    ''' check, cancel and the legacy-command block come the pending debt SMS reply, conversation
    ''' memory, the raw-message permission check and agent commands. Direct services follow, then
    ''' the intent frame, the high-priority classifier, a general service sweep and the two
    ''' pending-reply resumers, in that fixed order. The first route that returns True answers.
    ''' Reordering them changes which service claims overlapping requests.
    ''' </summary>
    Public Shared Async Function ProcessMessage(chatId As Long, userText As String, Optional resourceUse As SilaAiResourceUse = Nothing) As Task(Of SilaProcessResult)
        ' Checked before a log context exists, so a denial here is not written through
        ' FinalizeResult.
        If Not AuthorizeResourceUse(chatId, resourceUse) Then
            Return SilaProcessResult.CreateFailure(ResourceDeniedResponse().Text, "")
        End If

        ' Incoming text is normalized before the log context is created, so the log records the
        ' normalized form.
        Dim cleanText As String = SilaResultFormatter.NormalizeIncomingText(If(userText, ""), Nothing)
        Dim logContext As SilaAiLogContext = SilaAiRuntimeLogger.CreateContext(chatId, cleanText, "message", "")

        Try
            SilaAiSessionStore.CleanupExpired(logContext)
            Dim inputText As String = cleanText.Trim()
            logContext.UserText = inputText

            ' The blank check comes before the login check, so empty input from a chat that is not
            ' logged in gets the "write your question" message.
            If String.IsNullOrWhiteSpace(inputText) Then
                Return FinalizeResult(logContext, SilaProcessResult.CreateFailure("اكتب سؤالك بصيغة طلب بيانات من النظام.", ""), "validation_fail")
            End If

            If Not SilaTelegramAuthService.HasAuthenticatedSession(chatId, logContext) Then
                Return FinalizeResult(logContext, SilaProcessResult.CreateFailure("يجب تسجيل الدخول أولاً لاستخدام البوت.", ""), "validation_fail")
            End If

            ' Cancel clears every pending plan for the chat before any service can read the text
            ' as a reply.
            If IsGlobalCancelCommand(inputText) Then
                SilaAiSessionStore.RemovePendingPlansByChat(chatId, logContext)
                Return FinalizeResult(logContext, SilaProcessResult.CreateSuccess("تم إلغاء العملية الحالية. يمكنك إرسال طلب جديد الآن.", "", 0, "global_cancelled", "", "", "", "application/pdf"), "success")
            End If

            ' Legacy commands stay blocked except in web turns that the agent runtime will handle.
            If IsDisabledLegacyCommand(inputText) AndAlso Not (SilaAssistantGateway.IsWebTurn AndAlso VelratoAgentRuntime.ShouldHandle()) Then
                Return FinalizeResult(logContext, SilaProcessResult.CreateFailure("أوامر PDF القديمة معطلة. أرسل سؤالك مباشرة وسيتم إرسال النتائج الجدولية كملف PDF تلقائيًا عند الحاجة.", ""), "validation_fail")
            End If

            Dim pendingDebtSmsResult As SilaProcessResult = Nothing
            ' A pending debt SMS session takes the reply before the text is remembered and before
            ' the raw-message permission check.
            If SilaDebtSmsService.TryProcessPendingMessage(chatId, inputText, logContext, pendingDebtSmsResult) Then
                SilaAiRuntimeLogger.WriteRuntimeEvent("PENDING_SESSION_CONSUMED", "تم استهلاك جلسة معلقة.", New Dictionary(Of String, Object) From {
                    {"chat_id", chatId},
                    {"route", "debt_sms_pending_text"}
                })
                SilaAiRuntimeLogger.WriteRuntimeEvent("DEBT_SMS_PENDING_TEXT_ROUTED", "تم توجيه الرد إلى جلسة SMS المعلقة.", New Dictionary(Of String, Object) From {
                    {"chat_id", chatId},
                    {"route", "debt_sms_pending_text"}
                })
                Return CompleteServiceResult(chatId, pendingDebtSmsResult, logContext)
            End If

            ' Only messages that get past the checks above are added to conversation memory, the
            ' same memory the intent frame reads as prior context.
            SilaAiSessionStore.RememberUserMessage(chatId, inputText, 10)

            Dim permissionFailure As String = ""
            ' This permission check looks at the raw text, before any plan exists. Each plan is
            ' checked again later by AuthorizePlan.
            If Not SilaPermissionService.AuthorizeRawMessage(chatId, inputText, logContext, permissionFailure) Then
                Return FinalizeResult(logContext, SilaProcessResult.CreateFailure(If(String.IsNullOrWhiteSpace(permissionFailure), "لا تملك صلاحية تنفيذ هذا الطلب.", permissionFailure), ""), "validation_fail")
            End If

            Dim agentCommandResult As SilaProcessResult = Nothing
            ' Agent commands come before all business routes.
            If VelratoAgentRuntime.TryHandleCommand(chatId, inputText, logContext, agentCommandResult) Then
                Return CompleteServiceResult(chatId, agentCommandResult, logContext)
            End If

            Dim directDebtSmsResult As SilaProcessResult = Nothing
            ' From here each service gets the text in turn and the first that returns True
            ' answers. The runtime events record which route was chosen.
            If SilaDebtSmsService.TryProcessMessage(chatId, inputText, logContext, directDebtSmsResult) Then
                SilaAiRuntimeLogger.WriteRuntimeEvent("ROUTING_SELECTED", "تم اختيار مسار المعالجة.", New Dictionary(Of String, Object) From {
                    {"chat_id", chatId},
                    {"route", "sms"},
                    {"user_text", inputText}
                })
                SilaAiRuntimeLogger.WriteRuntimeEvent("DEBT_SMS_ROUTED", "تم توجيه الطلب إلى مسار إرسال مطالبات الديون SMS.", New Dictionary(Of String, Object) From {
                    {"chat_id", chatId},
                    {"route", "debt_sms"},
                    {"user_text", inputText}
                })
                Return CompleteServiceResult(chatId, directDebtSmsResult, logContext)
            End If

            Dim directInvoiceDetailResult As SilaProcessResult = Nothing
            ' Single-invoice detail requests are matched before sales reconciliation and the
            ' report wizard.
            If TryProcessDirectInvoiceDetailRequest(chatId, inputText, logContext, directInvoiceDetailResult) Then
                Return CompleteServiceResult(chatId, directInvoiceDetailResult, logContext)
            End If

            Dim salesReconciliationResult As SilaProcessResult = Nothing
            ' Sales reconciliation is tried here, ahead of the invoice report and batch-print
            ' routes, and tried again in the general sweep further down.
            If SilaSalesReconciliationAnalyzer.TryProcessMessage(chatId, inputText, logContext, salesReconciliationResult) Then
                SilaAiRuntimeLogger.WriteRuntimeEvent("SALES_RECON_ROUTED", "تم توجيه الطلب إلى مطابقة الفواتير مع الحساب قبل تقارير حركة الفواتير.", New Dictionary(Of String, Object) From {
                    {"chat_id", chatId},
                    {"route", "invoice_account_reconciliation"},
                    {"user_text", inputText}
                })
                Return CompleteServiceResult(chatId, salesReconciliationResult, logContext)
            End If

            Dim costAnalyticsResult As SilaProcessResult = Nothing
            If SilaCostAccountingAnalyticsService.TryProcessMessage(chatId, inputText, logContext, costAnalyticsResult) Then
                SilaAiRuntimeLogger.WriteRuntimeEvent("ROUTING_SELECTED", "تم اختيار مسار المعالجة.", New Dictionary(Of String, Object) From {
                    {"chat_id", chatId},
                    {"route", "cost_accounting_analytics"},
                    {"user_text", inputText}
                })
                Return CompleteServiceResult(chatId, costAnalyticsResult, logContext)
            End If

            Dim accountingAdvisorResult As SilaProcessResult = Nothing
            ' The accounting advisor runs before the report wizard, so posting-style requests
            ' reach it before any report route.
            If SilaAccountingAdvisorService.TryProcessMessage(chatId, inputText, logContext, accountingAdvisorResult) Then
                SilaAiRuntimeLogger.WriteRuntimeEvent("JOURNAL_ROUTE_SELECTED", "تم اختيار مسار مساعد القيود.", New Dictionary(Of String, Object) From {
                    {"chat_id", chatId},
                    {"route", "smart_journal"},
                    {"user_text", inputText}
                })
                SilaAiRuntimeLogger.WriteRuntimeEvent("ROUTING_SELECTED", "تم اختيار مسار المعالجة.", New Dictionary(Of String, Object) From {
                    {"chat_id", chatId},
                    {"route", "smart_journal"}
                })
                SilaAiRuntimeLogger.WriteRuntimeEvent("SMART_JOURNAL_ROUTED", "تم توجيه الطلب إلى مساعد القيود قبل التقارير والتصنيف العام.", New Dictionary(Of String, Object) From {
                    {"chat_id", chatId},
                    {"route", "smart_journal"},
                    {"user_text", inputText}
                })
                Return CompleteServiceResult(chatId, accountingAdvisorResult, logContext)
            End If

            Dim reportWizardResult As SilaProcessResult = Nothing
            If SilaReportWizardService.TryProcessMessage(chatId, inputText, logContext, reportWizardResult) Then
                SilaAiRuntimeLogger.WriteRuntimeEvent("REPORT_ROUTE_SELECTED", "تم اختيار مسار التقارير.", New Dictionary(Of String, Object) From {
                    {"chat_id", chatId},
                    {"route", "report_wizard"},
                    {"user_text", inputText}
                })
                Return CompleteServiceResult(chatId, reportWizardResult, logContext)
            End If

            Dim invoiceBatchPrintResult As SilaProcessResult = Nothing
            If SilaInvoiceBatchPrintWizardService.TryProcessMessage(chatId, inputText, logContext, invoiceBatchPrintResult) Then
                SilaAiRuntimeLogger.WriteRuntimeEvent("ROUTING_SELECTED", "تم اختيار مسار المعالجة.", New Dictionary(Of String, Object) From {
                    {"chat_id", chatId},
                    {"route", "invoice_batch_print"}
                })
                Return CompleteServiceResult(chatId, invoiceBatchPrintResult, logContext)
            End If

            Dim receiptBatchPrintResult As SilaProcessResult = Nothing
            If VelratoReceiptBatchPrintWizardService.TryProcessMessage(chatId, inputText, logContext, receiptBatchPrintResult) Then
                SilaAiRuntimeLogger.WriteRuntimeEvent("ROUTING_SELECTED", "تم اختيار مسار المعالجة.", New Dictionary(Of String, Object) From {
                    {"chat_id", chatId},
                    {"route", "receipt_batch_print"}
                })
                Return CompleteServiceResult(chatId, receiptBatchPrintResult, logContext)
            End If

            Dim inventoryAccountReconciliationResult As SilaProcessResult = Nothing
            If VelratoInventoryAccountValueReconciliationAnalyzer.TryProcessMessage(chatId, inputText, logContext, inventoryAccountReconciliationResult) Then
                Return CompleteServiceResult(chatId, inventoryAccountReconciliationResult, logContext)
            End If

            Dim directReceiptReportResult As SilaProcessResult = Nothing
            ' Receipt movement report requests are taken here, before the intent frame is built.
            If TryProcessDirectReceiptReportRequest(chatId, inputText, logContext, directReceiptReportResult) Then
                Return CompleteServiceResult(chatId, directReceiptReportResult, logContext)
            End If

            ' Read before the intent build so that the clarification decision reflects pending
            ' state as it stood when the message arrived.
            Dim hasActivePending As Boolean = HasActivePendingSession(chatId, logContext)

            ' The intent build gets the raw and the intent-normalized text, plus the conversation
            ' context taken from the session store.
            Dim intentBuild As SilaIntentFrameBuildResult = Await SilaIntentFrameService.BuildAsync(
                New SilaAiRequestContext() With {
                    .ChatId = chatId,
                    .UserText = inputText,
                    .NormalizedText = SilaIntentFrameService.NormalizeIntentText(inputText),
                    .PriorContextText = SilaAiSessionStore.GetConversationContext(chatId),
                    .RequestedAt = Date.Now
                },
                logContext,
                False
            ).ConfigureAwait(False)

            ' Authorization is checked again after the await, so a use that stopped being
            ' authorized while the intent frame was built is refused. This return also skips
            ' FinalizeResult.
            If Not AuthorizeResourceUse(chatId, resourceUse) Then
                Return SilaProcessResult.CreateFailure(ResourceDeniedResponse().Text, "")
            End If

            Dim intentFrameResult As SilaProcessResult = Nothing
            If TryProcessIntentFrameRoute(chatId, inputText, logContext, intentBuild, hasActivePending, intentFrameResult) Then
                Return CompleteServiceResult(chatId, intentFrameResult, logContext)
            End If

            ' Keyword classification runs only when the intent frame did not produce a reply.
            Dim highPriorityIntent As String = ClassifyHighPriorityFinancialIntent(inputText, chatId, logContext)
            If highPriorityIntent <> "" Then
                ' Cash reconciliation and journal intents first drop a pending receipt draft, so
                ' the text is not taken as a reply to it.
                If highPriorityIntent = "cash_reconciliation" OrElse highPriorityIntent = "journal_entry" Then
                    BypassPendingReceiptForJournalKeyword(chatId, highPriorityIntent, logContext)
                End If

                Select Case highPriorityIntent
                    Case "invoice_reapproval"
                        Dim reapprovalResult As SilaProcessResult = Nothing
                        If SilaInvoiceReapprovalService.TryProcessMessage(chatId, inputText, logContext, reapprovalResult) Then
                            Return CompleteServiceResult(chatId, reapprovalResult, logContext)
                        End If
                        ' For the first six intents, a service that declines ends the request with
                        ' an intent-specific failure. Invoice entry and receipt entry instead fall
                        ' through to the general sweep below.
                        Return FinalizeResult(logContext, SilaProcessResult.CreateFailure("فهمت أن الطلب إعادة اعتماد فواتير مبيعات، لكن أحتاج رقم فاتورة أو فترة أو نطاق أرقام واضحاً.", ""), "validation_fail")

                    Case "trial_balance_report"
                        Dim trialBalanceResult As SilaProcessResult = Nothing
                        If SilaTrialBalanceReportService.TryProcessMessage(chatId, inputText, logContext, trialBalanceResult) Then
                            Return CompleteServiceResult(chatId, trialBalanceResult, logContext)
                        End If
                        Return FinalizeResult(logContext, SilaProcessResult.CreateFailure("فهمت أن الطلب ميزان مراجعة، لكن تعذر تجهيز التقرير. اكتب مثلاً: ميزان المراجعة تفصيلي شهر 4.", ""), "validation_fail")

                    Case "final_report"
                        Dim finalReportResult As SilaProcessResult = Nothing
                        If SilaFinalReportService.TryProcessMessage(chatId, inputText, logContext, finalReportResult) Then
                            Return CompleteServiceResult(chatId, finalReportResult, logContext)
                        End If
                        Dim finalReportFailure As String = "فهمت أن الطلب تقرير ختامي، لكن لم أستطع تحديد نوع التقرير. اكتب مثلاً: حساب المتاجرة، الأرباح والخسائر، الميزانية، أو ملخص الدخل."
                        Return FinalizeResult(logContext, SilaProcessResult.CreateFailure(finalReportFailure, ""), "validation_fail")

                    Case "accounting_insight"
                        Dim insightResult As SilaProcessResult = Nothing
                        If SilaAccountingInsightService.TryProcessMessage(chatId, inputText, logContext, insightResult) Then
                            Return CompleteServiceResult(chatId, insightResult, logContext)
                        End If
                        Return FinalizeResult(logContext, SilaProcessResult.CreateFailure("فهمت أن الطلب تحليل قراءة فقط، لكن أحتاج تحديد الفترة أو الحساب أو المخزن أو الصنف.", ""), "validation_fail")

                    Case "cash_reconciliation"
                        Dim cashResult As SilaProcessResult = Nothing
                        If SilaCashReconciliationService.TryProcessMessage(chatId, inputText, logContext, cashResult) Then
                            Return CompleteServiceResult(chatId, cashResult, logContext)
                        End If
                        Return FinalizeResult(logContext, SilaProcessResult.CreateFailure("تعذر تجهيز تسوية الخزينة. اكتب الخزينة والرصيد الفعلي مثل: الخزينة الرئيسية رصيدها 1000.", ""), "validation_fail")

                    Case "inventory_count"
                        Dim inventoryCountResult As SilaProcessResult = Nothing
                        If SilaInventoryCountService.TryProcessMessage(chatId, inputText, logContext, inventoryCountResult) Then
                            Return CompleteServiceResult(chatId, inventoryCountResult, logContext)
                        End If
                        Return FinalizeResult(logContext, SilaProcessResult.CreateFailure("فهمت أن الطلب جرد مخزون، لكن أحتاج الصنف أو المخزن أو الكمية الفعلية بشكل أوضح.", ""), "validation_fail")

                    Case "journal_entry"
                        Dim advisorResult As SilaProcessResult = Nothing
                        If SilaAccountingAdvisorService.TryProcessMessage(chatId, inputText, logContext, advisorResult) Then
                            Return CompleteServiceResult(chatId, advisorResult, logContext)
                        End If
                        Dim journalResult As SilaProcessResult = Nothing
                        If VelratoJournalEntryService.TryProcessMessage(chatId, inputText, logContext, journalResult) Then
                            Return CompleteServiceResult(chatId, journalResult, logContext)
                        End If
                        Return FinalizeResult(logContext, SilaProcessResult.CreateFailure("فهمت أن الطلب قيد مالي، لكن لم أستطع بناء مسودة القيد. اكتب المدين والدائن والقيمة بوضوح.", ""), "validation_fail")

                    Case "invoice_entry"
                        Dim invoiceResult As SilaProcessResult = Nothing
                        If SilaInvoiceEntryService.TryProcessMessage(chatId, inputText, logContext, invoiceResult) Then
                            Return CompleteServiceResult(chatId, invoiceResult, logContext)
                        End If

                    Case "receipt_entry"
                        Dim receiptResult As SilaProcessResult = Nothing
                        If SilaReceiptEntryService.TryProcessMessage(chatId, inputText, logContext, receiptResult) Then
                            Return CompleteServiceResult(chatId, receiptResult, logContext)
                        End If
                End Select
            End If

            ' General sweep: the text goes to each service in turn, including services already
            ' tried above, in case none of the earlier routes claimed it.
            Dim directInactiveAccountsResult As SilaProcessResult = Nothing
            If VelratoInactiveAccountsReportService.TryProcessMessage(chatId, inputText, logContext, directInactiveAccountsResult) Then
                Return CompleteServiceResult(chatId, directInactiveAccountsResult, logContext)
            End If

            Dim directReapprovalResult As SilaProcessResult = Nothing
            If SilaInvoiceReapprovalService.TryProcessMessage(chatId, inputText, logContext, directReapprovalResult) Then
                Return CompleteServiceResult(chatId, directReapprovalResult, logContext)
            End If

            Dim generalSalesReconciliationResult As SilaProcessResult = Nothing
            If SilaSalesReconciliationAnalyzer.TryProcessMessage(chatId, inputText, logContext, generalSalesReconciliationResult) Then
                Return CompleteServiceResult(chatId, generalSalesReconciliationResult, logContext)
            End If

            Dim directTrialBalanceResult As SilaProcessResult = Nothing
            If SilaTrialBalanceReportService.TryProcessMessage(chatId, inputText, logContext, directTrialBalanceResult) Then
                Return CompleteServiceResult(chatId, directTrialBalanceResult, logContext)
            End If

            Dim directFinalReportResult As SilaProcessResult = Nothing
            If SilaFinalReportService.TryProcessMessage(chatId, inputText, logContext, directFinalReportResult) Then
                Return CompleteServiceResult(chatId, directFinalReportResult, logContext)
            End If

            Dim directAccountingInsightResult As SilaProcessResult = Nothing
            If SilaAccountingInsightService.TryProcessMessage(chatId, inputText, logContext, directAccountingInsightResult) Then
                Return CompleteServiceResult(chatId, directAccountingInsightResult, logContext)
            End If

            Dim directCostAnalyticsResult As SilaProcessResult = Nothing
            If SilaCostAccountingAnalyticsService.TryProcessMessage(chatId, inputText, logContext, directCostAnalyticsResult) Then
                Return CompleteServiceResult(chatId, directCostAnalyticsResult, logContext)
            End If

            Dim directInventoryCountResult As SilaProcessResult = Nothing
            If SilaInventoryCountService.TryProcessMessage(chatId, inputText, logContext, directInventoryCountResult) Then
                Return CompleteServiceResult(chatId, directInventoryCountResult, logContext)
            End If

            Dim directCashReconciliationResult As SilaProcessResult = Nothing
            If SilaCashReconciliationService.TryProcessMessage(chatId, inputText, logContext, directCashReconciliationResult) Then
                Return CompleteServiceResult(chatId, directCashReconciliationResult, logContext)
            End If

            Dim directInvoiceEntryResult As SilaProcessResult = Nothing
            If SilaInvoiceEntryService.TryProcessMessage(chatId, inputText, logContext, directInvoiceEntryResult) Then
                Return CompleteServiceResult(chatId, directInvoiceEntryResult, logContext)
            End If

            Dim directGeneralAdvisorResult As SilaProcessResult = Nothing
            If SilaAccountingAdvisorService.TryProcessMessage(chatId, inputText, logContext, directGeneralAdvisorResult) Then
                Return CompleteServiceResult(chatId, directGeneralAdvisorResult, logContext)
            End If

            Dim directJournalResult As SilaProcessResult = Nothing
            If VelratoJournalEntryService.TryProcessMessage(chatId, inputText, logContext, directJournalResult) Then
                Return CompleteServiceResult(chatId, directJournalResult, logContext)
            End If

            Dim directReceiptResult As SilaProcessResult = Nothing
            If SilaReceiptEntryService.TryProcessMessage(chatId, inputText, logContext, directReceiptResult) Then
                Return CompleteServiceResult(chatId, directReceiptResult, logContext)
            End If

            ' The two pending-reply resumers run only after every service has declined.
            Dim pendingItemReportColumnsResult As SilaProcessResult = Nothing
            If TryResumePendingItemReportColumns(chatId, inputText, logContext, pendingItemReportColumnsResult) Then
                If pendingItemReportColumnsResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(pendingItemReportColumnsResult.MessageText) Then
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(pendingItemReportColumnsResult.MessageText), 10)
                End If
                Return FinalizeResult(logContext, pendingItemReportColumnsResult)
            End If

            Dim resumedResult As SilaProcessResult = Nothing
            If TryResumePendingAccountClarification(chatId, inputText, logContext, resumedResult) Then
                If resumedResult IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(resumedResult.MessageText) Then
                    SilaAiSessionStore.RememberAssistantMessage(chatId, SilaResultFormatter.ToPlainText(resumedResult.MessageText), 10)
                End If
                Return FinalizeResult(logContext, resumedResult)
            End If

            ' Marks the stage as "parse" so that logs show the failure as a parse failure. The
            ' response type is forced to parse_fail in any case.
            SilaAiRuntimeLogger.MarkStage(logContext, "parse")
            Return FinalizeResult(logContext, SilaProcessResult.CreateFailure("تعذر فهم الطلب بصيغة صالحة.", ""), "parse_fail")
        Catch ex As VelratoAiQuotaException
            SilaAiRuntimeLogger.WriteFailure(logContext, logContext.CurrentStage, ex)
            Return FinalizeResult(logContext, SilaProcessResult.CreateFailure(If(ex.UserMessage, SilaAiQuotaService.BuildQuotaExceededMessage()), ex.ReasonCode), "validation_fail")
        Catch ex As Exception
            ' Any other exception is logged with its stage and mapped to a failure category from
            ' that stage.
            SilaAiRuntimeLogger.WriteFailure(logContext, logContext.CurrentStage, ex)
            Return FinalizeResult(logContext, SilaProcessResult.CreateFailure("حدث خطأ داخلي أثناء معالجة الطلب.", ex.Message), DetermineFailureResponseType(logContext.CurrentStage))
        End Try
    End Function

    ''' <summary>
    ''' Runs the text pipeline and converts its result into a Telegram response.
    ''' </summary>
    Public Shared Async Function ProcessMessageResponse(chatId As Long, userText As String, Optional resourceUse As SilaAiResourceUse = Nothing) As Task(Of TelegramResponse)
        Dim result = Await ProcessMessage(chatId, userText, resourceUse).ConfigureAwait(False)
        Return VelratoTelegramResponseBuilder.Build(result)
    End Function

End Class
