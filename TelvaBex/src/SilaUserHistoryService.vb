' Records operations done through the Telegram assistant in the application's user history. Each
' public Write method builds an Arabic description and passes it to WriteTelegramHistory. That
' method finds the Telegram session and sets the module-level User and UserCaption to the
' session's user. It cleans and truncates the texts, calls TelvaBexModule.SetUserHistory, and then
' restores the previous user values. WriteRequestResult handles generic requests. It skips the
' receipt, invoice and invoice-approval classifications, which have their own Write methods here.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' خدمة حفظ سجل المستخدمين للعمليات التي تنفذ من تيليجرام.
''' </summary>
Public NotInheritable Class SilaUserHistoryService
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Writes no history row; it only runs the session lookup for the given context.
    ''' </summary>
    Public Shared Sub LogUserContextAppliedToSave(operationName As String, userId As Integer, logContext As SilaAiLogContext)
        ResolveSession(logContext)
    End Sub

    Public Shared Sub LogUserContextAppliedToReport(plan As SilaQueryPlan, logContext As SilaAiLogContext)
        ResolveSession(logContext)
    End Sub

    Public Shared Sub WriteRequestResult(logContext As SilaAiLogContext, result As SilaProcessResult, responseType As String)
        ' A null result writes nothing, and so does a result still waiting for the user to pick an
        ' option.
        If result Is Nothing OrElse result.NeedsUserPick Then
            Exit Sub
        End If

        Dim classification As String = If(result.ResultClassification, "").Trim()
        ' Prefix match after lowercasing, so for example "invoice_entry_saved_x" is also skipped
        ' here.
        If IsDetailedOperationClassification(classification) Then
            Exit Sub
        End If

        ' The logged text falls back in order: the user's typed text, then the first callback
        ' segment, then the classification, then a generic request label.
        Dim userText As String = ""
        If logContext IsNot Nothing Then
            userText = If(logContext.UserText, "").Trim()
            If userText = "" Then userText = BuildCallbackHistoryText(logContext.CallbackData)
        End If
        If userText = "" Then userText = If(classification <> "", classification, "طلب Telegram")

        ' Picks one of three history types. Success gives the plain request type. A failure whose
        ' message mentions permission gives the refused-attempt type. Any other failure gives the
        ' failed-request type.
        Dim harakaType As String = "طلب Telegram AI"
        If Not result.Succeeded Then
            If LooksLikePermissionDenied(result.MessageText, result.ErrorMessage) Then
                harakaType = "محاولة مرفوضة Telegram AI"
            Else
                harakaType = "فشل طلب Telegram AI"
            End If
        End If

        ' Optional parts are appended only when present. For example, classification "report" with
        ' 5 rows and success gives "...: text | التصنيف: report | عدد النتائج: 5".
        Dim wasf As String = "طلب عبر الذكاء الاصطناعي سيلا من Telegram: " & userText
        If classification <> "" Then wasf &= " | التصنيف: " & classification
        If Not String.IsNullOrWhiteSpace(responseType) Then wasf &= " | النتيجة: " & responseType
        If result.RowsCount > 0 Then wasf &= " | عدد النتائج: " & result.RowsCount.ToString(CultureInfo.InvariantCulture)
        If Not result.Succeeded AndAlso Not String.IsNullOrWhiteSpace(result.MessageText) Then wasf &= " | الرسالة: " & result.MessageText

        ' A generic request has no document, so type and id are both 0.
        WriteTelegramHistory(0, 0, harakaType, wasf, logContext)
    End Sub

    Public Shared Sub WriteReceiptSaved(draft As VelratoReceiptEntryDraft, saveResult As VelratoReceiptEntrySaveResult, logContext As SilaAiLogContext)
        If draft Is Nothing OrElse saveResult Is Nothing Then
            Exit Sub
        End If

        ' A missing Amount prints as 0. The "0.###" format keeps up to three decimals, so 12.5
        ' prints "12.5" and 3 prints "3".
        Dim wasf As String =
            "إنشاء إيصال عبر الذكاء الاصطناعي سيلا من Telegram: " &
            "الدفتر [" & draft.SheetId.ToString(CultureInfo.InvariantCulture) & " - " & draft.SheetName & "] " &
            "الحساب المدين [" & SafeParty(draft.DebitAccountCode, draft.DebitAccountName) & "] " &
            "الحساب الدائن [" & SafeParty(draft.CreditAccountCode, draft.CreditAccountName) & "] " &
            "القيمة [" & draft.Amount.GetValueOrDefault().ToString("0.###", CultureInfo.InvariantCulture) & "] " &
            "رقم المستند [" & saveResult.DocumentNo & "] " &
            "رقم القيد [" & saveResult.QaidID.ToString(CultureInfo.InvariantCulture) & "]"
        WriteTelegramHistory(saveResult.DocumentType, saveResult.EsalID, "إنشاء إيصال Telegram AI", wasf, logContext)
    End Sub

    Public Shared Sub WriteInvoiceSaved(draft As VelratoInvoiceEntryDraft, saveResult As VelratoInvoiceEntrySaveResult, logContext As SilaAiLogContext)
        If draft Is Nothing OrElse saveResult Is Nothing Then
            Exit Sub
        End If

        ' Gross is the sum of LineTotal over the non-null lines; a null Items list gives 0.
        Dim gross As Decimal = 0D
        If draft.Items IsNot Nothing Then
            For Each item As VelratoInvoiceEntryLineDraft In draft.Items
                If item IsNot Nothing Then gross += item.LineTotal
            Next
        End If

        ' Net is clamped at zero; for example gross 100 with discount 120 logs 0 rather than -20.
        Dim net As Decimal = Math.Max(0D, gross - draft.Discount)
        Dim wasf As String =
            "إنشاء فاتورة منتظرة عبر الذكاء الاصطناعي سيلا من Telegram: " &
            "الدفتر [" & draft.SheetId.ToString(CultureInfo.InvariantCulture) & " - " & draft.SheetName & "] " &
            "الحساب [" & SafeParty(draft.AccountCode, draft.AccountName) & "] " &
            "المخزن [" & draft.StoreId.ToString(CultureInfo.InvariantCulture) & " - " & draft.StoreName & "] " &
            "عدد الأصناف [" & (If(draft.Items Is Nothing, 0, draft.Items.Count)).ToString(CultureInfo.InvariantCulture) & "] " &
            "الصافي [" & net.ToString("0.###", CultureInfo.InvariantCulture) & "] " &
            "رقم المستند [" & saveResult.DocumentNo & "]"
        WriteTelegramHistory(saveResult.DocumentType, saveResult.FatoraID, "إنشاء فاتورة Telegram AI", wasf, logContext)
    End Sub

    Public Shared Sub WriteInvoiceApproved(draft As SilaInvoiceApprovalDraft, saveResult As VelratoInvoiceEntrySaveResult, logContext As SilaAiLogContext)
        If draft Is Nothing OrElse saveResult Is Nothing Then
            Exit Sub
        End If

        ' The logged net is taken directly from the draft's Net and is not recomputed from lines.
        Dim wasf As String =
            "اعتماد فاتورة عبر الذكاء الاصطناعي سيلا من Telegram: " &
            "الدفتر [" & draft.SheetId.ToString(CultureInfo.InvariantCulture) & " - " & draft.SheetName & "] " &
            "رقم الفاتورة [" & draft.FatoraID.ToString(CultureInfo.InvariantCulture) & "] " &
            "رقم المستند [" & saveResult.DocumentNo & "] " &
            "رقم القيد [" & saveResult.QaidID.ToString(CultureInfo.InvariantCulture) & "] " &
            "الصافي [" & draft.Net.ToString("0.###", CultureInfo.InvariantCulture) & "]"
        WriteTelegramHistory(saveResult.DocumentType, saveResult.FatoraID, "اعتماد فاتورة Telegram AI", wasf, logContext)
    End Sub

    Public Shared Sub WriteItemCreated(draft As SilaItemEntryDraft, saveResult As SilaItemEntrySaveResult, logContext As SilaAiLogContext)
        If draft Is Nothing OrElse saveResult Is Nothing Then
            Exit Sub
        End If

        Dim wasf As String =
            "إنشاء صنف عبر الذكاء الاصطناعي سيلا من Telegram: " &
            "رقم الصنف [" & saveResult.ItemID.ToString(CultureInfo.InvariantCulture) & "] " &
            "الاسم [" & draft.ItemName & "] " &
            "الوحدة [" & draft.UnitName & "] " &
            "السعر [" & draft.ItemSar.ToString("0.###", CultureInfo.InvariantCulture) & "]"
        ' Items have no document type, so 0 is passed and the new ItemID serves as the document
        ' id.
        WriteTelegramHistory(0, saveResult.ItemID, "إضافة صنف Telegram AI", wasf, logContext)
    End Sub

    Public Shared Sub WriteJournalEntrySaved(draft As SilaJournalEntryDraft, saveResult As SilaJournalEntrySaveResult, logContext As SilaAiLogContext)
        If draft Is Nothing OrElse saveResult Is Nothing Then
            Exit Sub
        End If

        ' Side is matched case-insensitively. Null lines, and lines whose side is neither debit
        ' nor credit, add to neither total.
        Dim totalDebit As Decimal = 0D
        Dim totalCredit As Decimal = 0D
        If draft.Lines IsNot Nothing Then
            For Each line As SilaJournalEntryLineDraft In draft.Lines
                If line Is Nothing Then Continue For
                If String.Equals(If(line.Side, ""), "debit", StringComparison.OrdinalIgnoreCase) Then
                    totalDebit += line.Amount
                ElseIf String.Equals(If(line.Side, ""), "credit", StringComparison.OrdinalIgnoreCase) Then
                    totalCredit += line.Amount
                End If
            Next
        End If

        Dim wasf As String =
            "إنشاء قيد مالي عبر الذكاء الاصطناعي سيلا من Telegram: " &
            "الدفتر [" & draft.SheetId.ToString(CultureInfo.InvariantCulture) & " - " & draft.SheetName & "] " &
            "رقم القيد [" & saveResult.QaidID.ToString(CultureInfo.InvariantCulture) & "] " &
            "رقم المستند [" & saveResult.DocumentNo & "] " &
            "إجمالي المدين [" & totalDebit.ToString("0.###", CultureInfo.InvariantCulture) & "] " &
            "إجمالي الدائن [" & totalCredit.ToString("0.###", CultureInfo.InvariantCulture) & "] " &
            "الحالة [" & If(saveResult.Posted, "مرحل", "غير مرحل") & "]"
        ' The history type differs depending on whether the entry was also posted.
        WriteTelegramHistory(saveResult.DocumentType, saveResult.QaidMalyID, If(saveResult.Posted, "إنشاء وترحيل قيد Telegram AI", "إنشاء قيد Telegram AI"), wasf, logContext)
    End Sub

    ''' <summary>
    ''' Nothing is written when no session is found or when its UserNo is not positive.
    ''' </summary>
    Public Shared Sub WriteTelegramHistory(documentType As Long, documentId As Long, harakaType As String, harakaWasf As String, logContext As SilaAiLogContext)
        Dim session As SilaTelegramAuthSession = ResolveSession(logContext)
        If session Is Nothing OrElse session.UserNo <= 0 Then
            Exit Sub
        End If

        ' The module-level user fields are saved so the Finally block can put them back, even if
        ' writing fails.
        Dim previousUser As String = TelvaBexModule.User
        Dim previousUserCaption As String = TelvaBexModule.UserCaption
        ' Any exception while writing history is caught and discarded, so a logging failure does
        ' not reach the caller.
        Try
            ' User and UserCaption point at the Telegram session's user only around the
            ' SetUserHistory call.
            TelvaBexModule.User = session.UserNo.ToString(CultureInfo.InvariantCulture)
            TelvaBexModule.UserCaption = session.UserName
            ' After channel adaptation, the type is cut to 120 characters and the description to
            ' 900.
            Dim cleanHarakaType As String = CleanHistoryText(VelratoAiChannelText.ForChannel(session.ChatId, harakaType), 120)
            Dim cleanHarakaWasf As String = CleanHistoryText(VelratoAiChannelText.ForChannel(session.ChatId, harakaWasf), 900)
            TelvaBexModule.SetUserHistory(documentType, documentId, cleanHarakaType, cleanHarakaWasf)
        Catch ex As Exception
        Finally
            TelvaBexModule.User = previousUser
            TelvaBexModule.UserCaption = previousUserCaption
        End Try
    End Sub

    ''' <summary>
    ''' Tries the current session from the permission service first. It falls back to an
    ''' authenticated session looked up by the context's chat id, but only when that id is non-zero.
    ''' </summary>
    Private Shared Function ResolveSession(logContext As SilaAiLogContext) As SilaTelegramAuthSession
        Dim session As SilaTelegramAuthSession = Nothing
        If SilaPermissionService.TryGetCurrentSession(session, logContext) AndAlso session IsNot Nothing Then
            Return session
        End If
        If logContext IsNot Nothing AndAlso logContext.ChatId <> 0 AndAlso
           SilaTelegramAuthService.TryGetAuthenticatedSession(logContext.ChatId, session, logContext) _
           AndAlso session IsNot Nothing Then
            Return session
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Joins code and name with " - " only when both are present. ("101","Cash") gives "101 -
    ''' Cash", ("","Cash") gives "Cash", and ("101",Nothing) gives "101".
    ''' </summary>
    Private Shared Function SafeParty(code As String, name As String) As String
        Dim text As String = If(code, "").Trim()
        If text <> "" AndAlso Not String.IsNullOrWhiteSpace(name) Then text &= " - "
        text &= If(name, "").Trim()
        Return text
    End Function

    ''' <summary>
    ''' Replaces CR, LF, commas and apostrophes with spaces, trims, and collapses repeated spaces.
    ''' For example "a,\r\nb" becomes "a   b" and then "a b". The result is truncated only when
    ''' maxLength is positive.
    ''' </summary>
    Private Shared Function CleanHistoryText(value As String, maxLength As Integer) As String
        Dim result As String = If(value, "").Replace(vbCr, " ").Replace(vbLf, " ").Replace(",", " ").Replace("'", " ").Trim()
        Do While result.Contains("  ")
            result = result.Replace("  ", " ")
        Loop
        If maxLength > 0 AndAlso result.Length > maxLength Then result = result.Substring(0, maxLength)
        Return result
    End Function

    ''' <summary>
    ''' Uses only the part before the first pipe, so "pick|item|42" logs the choice label followed
    ''' by "pick".
    ''' </summary>
    Private Shared Function BuildCallbackHistoryText(callbackData As String) As String
        Dim text As String = If(callbackData, "").Trim()
        If text = "" Then Return ""
        Dim parts As String() = text.Split("|"c)
        If parts.Length = 0 Then Return "اختيار Telegram"
        Return "اختيار Telegram: " & parts(0)
    End Function

    ''' <summary>
    ''' Message and error text are joined and Arabic-normalized. The result counts as denied if it
    ''' contains the Arabic word for permission or the phrase for "you do not have".
    ''' </summary>
    Private Shared Function LooksLikePermissionDenied(messageText As String, errorMessage As String) As Boolean
        Dim text As String = (If(messageText, "") & " " & If(errorMessage, "")).Trim()
        If text = "" Then Return False
        Dim normalized As String = VelratoCanonicalTerms.NormalizeArabic(text)
        Return normalized.Contains("صلاحية") OrElse
               normalized.Contains("لا تملك")
    End Function

    Private Shared Function IsDetailedOperationClassification(classification As String) As Boolean
        Dim text As String = If(classification, "").Trim().ToLowerInvariant()
        Return text.StartsWith("receipt_entry_saved", StringComparison.OrdinalIgnoreCase) OrElse
               text.StartsWith("invoice_entry_saved", StringComparison.OrdinalIgnoreCase) OrElse
               text.StartsWith("invoice_approval_saved", StringComparison.OrdinalIgnoreCase)
    End Function
End Class
