' Builds the Arabic chat texts and Telegram inline keyboards for creating and approving invoices,
' stores pending drafts as JSON sessions, and sorts free-text requests into template, approval or
' creation requests. Keyword checks on NormalizeForMatch output decide the request kind, and
' DetectMainFormType turns text into a numeric form type that DocumentKindFromMainFormType and
' MainFormTypeName turn into an English kind and an Arabic title. ParseInvoiceTemplateFields reads
' a filled template line by line: TemplateLineKey sends each line to a draft field, and a running
' current item line lets quantity, price and note lines attach to the latest item. The save
' methods keep drafts for 15 minutes, and the deserialize methods read them back.
Imports System.Text
Imports System.Text.RegularExpressions
Imports Telegram.Bot.Types.ReplyMarkups

Partial Public NotInheritable Class SilaInvoiceEntryService

#Region "Tables And Constants"

#End Region

#Region "Codec Helper"
    ''' <summary>
    ''' Sections come in a fixed order: type title, sheet, account, store, currency, optional cost
    ''' center, items, summary, optional note, then the save question. The summary totals are
    ''' computed again by ComputeTotal and ComputeNet instead of being read from the draft.
    ''' </summary>
    Private Shared Function BuildConfirmationMessage(draft As VelratoInvoiceEntryDraft,
                                                     logContext As SilaAiLogContext) As String
        Dim builder As New StringBuilder()
        builder.AppendLine("سيتم إنشاء " & MainFormTypeName(draft.MainFormType))
        builder.AppendLine()

        builder.AppendLine("الدفتر:")
        builder.AppendLine($"{draft.SheetId.ToString(Globalization.CultureInfo.InvariantCulture)} - {draft.SheetName}")
        builder.AppendLine()

        builder.AppendLine("الحساب:")
        builder.AppendLine(FormatCodeName(draft.AccountCode, draft.AccountName))
        builder.AppendLine()

        builder.AppendLine("المخزن:")
        builder.AppendLine($"{draft.StoreId.ToString(Globalization.CultureInfo.InvariantCulture)} - {draft.StoreName}")
        builder.AppendLine()

        builder.AppendLine("العملة:")
        builder.AppendLine(If(draft.CurrName, ""))
        ' The cost center block is left out when CostCenterId is 0 or less.
        If draft.CostCenterId > 0 Then
            builder.AppendLine()
            builder.AppendLine("مركز التكلفة:")
            builder.AppendLine(FormatCodeName(draft.CostCenterCode, draft.CostCenterName))
        End If
        builder.AppendLine()

        builder.AppendLine("الأصناف:")
        ' lineIndex counts only lines that are not Nothing, so numbering stays consecutive: items
        ' [A, Nothing, B] print as 1) and 2).
        Dim lineIndex As Integer = 0
        For i As Integer = 0 To draft.Items.Count - 1
            Dim line As VelratoInvoiceEntryLineDraft = draft.Items(i)
            If line Is Nothing Then Continue For

            lineIndex += 1
            ' When ItemNo is empty, the ItemId becomes the code given to FormatCodeName. For
            ' example, ItemNo "" with ItemId 42 passes "42" alongside the item name.
            builder.AppendLine($"{lineIndex.ToString(Globalization.CultureInfo.InvariantCulture)}) {FormatCodeName(If(line.ItemNo <> "", line.ItemNo, line.ItemId.ToString(Globalization.CultureInfo.InvariantCulture)), line.ItemName)}")
            builder.AppendLine($"   الكمية: {FormatAmount(line.FatoraKmia)}")
            ' A missing price is shown as zero through GetValueOrDefault.
            builder.AppendLine($"   السعر: {FormatAmount(line.Price.GetValueOrDefault())}")
            builder.AppendLine($"   الإجمالي: {FormatAmount(line.LineTotal)}")
            If Not String.IsNullOrWhiteSpace(line.Note) Then builder.AppendLine($"   الملاحظة: {CleanNote(line.Note)}")
            builder.AppendLine()
        Next

        builder.AppendLine("الملخص:")
        builder.AppendLine($"الإجمالي: {FormatAmount(ComputeTotal(draft))}")
        builder.AppendLine($"الخصم: {FormatAmount(draft.Discount)}")
        builder.AppendLine($"الصافي: {FormatAmount(ComputeNet(draft))}")

        If Not String.IsNullOrWhiteSpace(draft.Note) Then
            builder.AppendLine()
            builder.AppendLine("الملاحظات:")
            builder.AppendLine(CleanNote(draft.Note))
        End If

        builder.AppendLine()
        builder.Append("هل تريد الحفظ؟")
        Return builder.ToString().Trim()
    End Function

    ''' <summary>
    ''' Both buttons carry four pipe-separated fields: the action, the session id, the fixed tag
    ''' invoice_approval and 0. Any code that splits this callback data depends on that layout and
    ''' on the session id containing no pipe.
    ''' </summary>
    Private Shared Function BuildApprovalConfirmationKeyboard(sessionId As String) As InlineKeyboardMarkup
        Return New InlineKeyboardMarkup(New InlineKeyboardButton()() {
            New InlineKeyboardButton() {
                InlineKeyboardButton.WithCallbackData("تأكيد الاعتماد", "invoice_approval_confirm|" & sessionId & "|invoice_approval|0")
            },
            New InlineKeyboardButton() {
                InlineKeyboardButton.WithCallbackData("إلغاء", "invoice_approval_cancel|" & sessionId & "|invoice_approval|0")
            }
        })
    End Function

    ''' <summary>
    ''' A single button with the same four-field callback layout, using the invoice_approval_review
    ''' action.
    ''' </summary>
    Private Shared Function BuildPostSaveApprovalKeyboard(sessionId As String) As InlineKeyboardMarkup
        Return New InlineKeyboardMarkup(New InlineKeyboardButton()() {
            New InlineKeyboardButton() {
                InlineKeyboardButton.WithCallbackData("اعتماد الفاتورة الآن", "invoice_approval_review|" & sessionId & "|invoice_approval|0")
            }
        })
    End Function

    ''' <summary>
    ''' Unlike BuildConfirmationMessage, the result is not trimmed. Document number, store and date
    ''' lines appear only when they have a value.
    ''' </summary>
    Private Shared Function BuildApprovalConfirmationMessage(draft As SilaInvoiceApprovalDraft) As String
        Dim builder As New StringBuilder()
        builder.AppendLine("سيتم اعتماد الفاتورة:")
        builder.AppendLine("الدفتر: " & draft.SheetId.ToString(Globalization.CultureInfo.InvariantCulture) & " - " & draft.SheetName)
        builder.AppendLine("رقم الفاتورة: " & draft.FatoraID.ToString(Globalization.CultureInfo.InvariantCulture))
        If Not String.IsNullOrWhiteSpace(draft.DocumentNo) Then builder.AppendLine("رقم المستند: " & draft.DocumentNo)
        builder.AppendLine("الحساب: " & FormatCodeName(draft.AccountCode, draft.AccountName))
        If draft.StoreId > 0 Then builder.AppendLine("المخزن: " & draft.StoreId.ToString(Globalization.CultureInfo.InvariantCulture) & " - " & draft.StoreName)
        ' Comparing to Nothing tests against the default DateTime, so an unset date is skipped. A
        ' set date always prints as yyyy-MM-dd with the invariant culture.
        If draft.DocumentDate <> Nothing Then builder.AppendLine("التاريخ: " & draft.DocumentDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture))
        builder.AppendLine("عدد الأصناف: " & draft.ItemCount.ToString(Globalization.CultureInfo.InvariantCulture))
        builder.AppendLine("الإجمالي: " & FormatAmount(draft.Total))
        builder.AppendLine("الخصم: " & FormatAmount(draft.Discount))
        builder.AppendLine("الصافي: " & FormatAmount(draft.Net))
        builder.AppendLine()
        builder.Append("هل تريد تأكيد الاعتماد؟")
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Gives the draft a session id when it has none. The id is written back onto the draft, so the
    ''' serialized JSON carries it and later saves of the same draft reuse it. The session expires
    ''' 15 minutes after creation, using local time.
    ''' </summary>
    Private Shared Function SaveDraftSession(chatId As Long,
                                             draft As VelratoInvoiceEntryDraft,
                                             pendingEntityType As String,
                                             options As List(Of VelratoSuggestionOption)) As SilaPendingPlanSession
        ' With VB string equality, a Nothing SessionId equals "", so a null id is replaced too.
        If draft.SessionId = "" Then
            ' The "N" format yields 32 hex digits without hyphens, and the first 12 are kept.
            draft.SessionId = Guid.NewGuid().ToString("N").Substring(0, 12)
        End If

        Dim session As New SilaPendingPlanSession() With {
            .SessionId = draft.SessionId,
            .ChatId = chatId,
            .UserText = draft.OriginalText,
            .PendingPlanJson = Newtonsoft.Json.JsonConvert.SerializeObject(draft),
            .PendingEntityType = pendingEntityType,
            .CreatedAt = DateTime.Now,
            .ExpiresAt = DateTime.Now.AddMinutes(15)
        }
        ' A null options argument is stored as an empty list.
        session.Options = If(options, New List(Of VelratoSuggestionOption)())
        SilaAiSessionStore.SavePendingPlan(session)
        Return session
    End Function

    ''' <summary>
    ''' Mirrors SaveDraftSession for approval drafts, so a change to the id length or the expiry
    ''' must be made in both methods.
    ''' </summary>
    Private Shared Function SaveApprovalSession(chatId As Long,
                                                draft As SilaInvoiceApprovalDraft,
                                                pendingEntityType As String,
                                                options As List(Of VelratoSuggestionOption)) As SilaPendingPlanSession
        If draft.SessionId = "" Then
            draft.SessionId = Guid.NewGuid().ToString("N").Substring(0, 12)
        End If

        Dim session As New SilaPendingPlanSession() With {
            .SessionId = draft.SessionId,
            .ChatId = chatId,
            .UserText = draft.OriginalText,
            .PendingPlanJson = Newtonsoft.Json.JsonConvert.SerializeObject(draft),
            .PendingEntityType = pendingEntityType,
            .CreatedAt = DateTime.Now,
            .ExpiresAt = DateTime.Now.AddMinutes(15)
        }
        session.Options = If(options, New List(Of VelratoSuggestionOption)())
        SilaAiSessionStore.SavePendingPlan(session)
        Return session
    End Function

    ''' <summary>
    ''' Any exception from parsing yields Nothing, so callers must check for Nothing rather than
    ''' catch errors. A null json is passed on as "".
    ''' </summary>
    Private Shared Function DeserializeDraft(json As String) As VelratoInvoiceEntryDraft
        Try
            Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of VelratoInvoiceEntryDraft)(If(json, ""))
        Catch
            Return Nothing
        End Try
    End Function

    Private Shared Function DeserializeApprovalDraft(json As String) As SilaInvoiceApprovalDraft
        Try
            Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of SilaInvoiceApprovalDraft)(If(json, ""))
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies at most 20 options, stamping each one with entityType and skipping Nothing entries.
    ''' For the PendingSheet type, the secondary label becomes the id text, so EntityId 7 shows "7".
    ''' </summary>
    Private Shared Function ConvertOptions(options As IEnumerable(Of VelratoSuggestionOption),
                                           entityType As String) As List(Of VelratoSuggestionOption)
        Dim result As New List(Of VelratoSuggestionOption)()
        If options Is Nothing Then Return result

        For Each item As VelratoSuggestionOption In options
            If item Is Nothing Then Continue For

            result.Add(New VelratoSuggestionOption() With {
                .EntityType = entityType,
                .EntityId = item.EntityId,
                .Label = item.Label,
                .SecondaryLabel = If(entityType = PendingSheet, item.EntityId.ToString(Globalization.CultureInfo.InvariantCulture), item.SecondaryLabel),
                .Score = item.Score,
                .MatchMode = item.MatchMode
            })
            ' The check runs after Add, which caps the result at exactly 20 entries.
            If result.Count >= 20 Then Exit For
        Next
        Return result
    End Function

    ''' <summary>
    ''' Checks run in order. Movement, report, print and approval words reject the text first, and
    ''' an invoice word is required. An explicit template word accepts. Otherwise the text needs a
    ''' new-invoice or enter-invoice phrase and must not already name an account, supplier or items,
    ''' so a bare new-invoice request gets the template while a detailed one does not.
    ''' </summary>
    Private Shared Function IsInvoiceTemplateRequest(text As String) As Boolean
        Dim normalized As String = NormalizeForMatch(text)
        If normalized = "" Then Return False
        ' Each keyword is tested in both of its final-letter spellings.
        If normalized.Contains("حركه") OrElse normalized.Contains("حركة") OrElse normalized.Contains("تقرير") Then Return False
        If normalized.Contains("اطبع") OrElse normalized.Contains("طباعه") OrElse normalized.Contains("طباعة") Then Return False
        If normalized.Contains("اعتمد") OrElse normalized.Contains("اعتماد") Then Return False
        If Not (normalized.Contains("فاتوره") OrElse normalized.Contains("فاتورة")) Then Return False

        If normalized.Contains("نموذج") OrElse normalized.Contains("قالب") Then Return True
        If Not (normalized.Contains("فاتوره جديده") OrElse
                normalized.Contains("فاتورة جديدة") OrElse
                normalized.Contains("ادخال فاتوره") OrElse
                normalized.Contains("ادخال فاتورة") OrElse
                normalized.Contains("اريد ادخال فاتوره") OrElse
                normalized.Contains("اريد ادخال فاتورة")) Then
            Return False
        End If

        If normalized.Contains("فيها") OrElse
           normalized.Contains("بها") OrElse
           normalized.Contains("باسم") OrElse
           normalized.Contains("للعميل") OrElse
           normalized.Contains("من المورد") OrElse
           normalized.Contains("الصنف") OrElse
           normalized.Contains("الاصناف") Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Every label in the template matches a prefix that TemplateLineKey tests, so a filled-in copy
    ''' can be read back by ParseInvoiceTemplateFields.
    ''' </summary>
    Private Shared Function BuildInvoiceTemplate(text As String) As String
        Dim detectedType As Integer = DetectMainFormType(text)
        ' When DetectMainFormType returns 0, the type line defaults to the sales word.
        Dim typeName As String = If(detectedType > 0, MainFormTypeName(detectedType), "مبيعات")

        Return "نموذج إدخال فاتورة:" & Environment.NewLine &
               "نوع الفاتورة: " & typeName & Environment.NewLine &
               "الدفتر:" & Environment.NewLine &
               "الحساب:" & Environment.NewLine &
               "المخزن:" & Environment.NewLine &
               "مركز التكلفة:" & Environment.NewLine &
               "العملة: دينار" & Environment.NewLine &
               "الخصم: 0" & Environment.NewLine &
               "ملاحظات:" & Environment.NewLine &
               Environment.NewLine &
               "الأصناف:" & Environment.NewLine &
               "1. الصنف:" & Environment.NewLine &
               "   الكمية:" & Environment.NewLine &
               "   السعر:" & Environment.NewLine &
               "   ملاحظة:" & Environment.NewLine &
               "2. الصنف:" & Environment.NewLine &
               "   الكمية:" & Environment.NewLine &
               "   السعر:" & Environment.NewLine &
               "   ملاحظة:" & Environment.NewLine &
               Environment.NewLine &
               "الإجراء: حفظ فقط / حفظ واعتماد" & Environment.NewLine &
               Environment.NewLine &
               "ملاحظات:" & Environment.NewLine &
               "- إذا تركت العملة فارغة يتم استخدام العملة الافتراضية." & Environment.NewLine &
               "- إذا تركت السعر فارغاً يحاول النظام جلب السعر من سيلا، وإذا لم يجده سيطلبه منك." & Environment.NewLine &
               "- يمكن إضافة أكثر من صنف بنفس التنسيق."
    End Function

    ''' <summary>
    ''' Creation verbs reject the text here while IsInvoiceCreateRequest ignores approval words. So
    ''' a message that asks to both create and approve an invoice goes to creation, not to approval.
    ''' </summary>
    Private Shared Function IsInvoiceApprovalRequest(text As String) As Boolean
        Dim normalized As String = NormalizeForMatch(text)
        If normalized = "" Then Return False
        If normalized.Contains("حركه") OrElse normalized.Contains("حركة") OrElse normalized.Contains("تقرير") Then Return False
        If normalized.Contains("اطبع") OrElse normalized.Contains("طباعه") OrElse normalized.Contains("طباعة") Then
            Return False
        End If
        If normalized.Contains("انشئ") OrElse normalized.Contains("انشي") OrElse normalized.Contains("انشاء") OrElse
           normalized.Contains("سجل") OrElse normalized.Contains("اعمل") OrElse normalized.Contains("ادخال") OrElse normalized.Contains("اضف") Then
            Return False
        End If
        If Not (normalized.Contains("فاتوره") OrElse normalized.Contains("فاتورة")) Then Return False

        Return normalized.Contains("اعتمد") OrElse
               normalized.Contains("اعتماد") OrElse
               normalized.Contains("اكد") OrElse
               normalized.Contains("أكد") OrElse
               normalized.Contains("رحل") OrElse
               normalized.Contains("رحّل") OrElse
               normalized.Contains("ترحيل")
    End Function

    ''' <summary>
    ''' Returns the token after the number word if there is one, else the first run of digits, else
    ''' "". Example: "رقم 12/A" gives "12/A", and text holding only "... 55" gives "55". Digits pass
    ''' through NormalizeDigits before matching [0-9].
    ''' </summary>
    Private Shared Function ExtractInvoiceNumberText(text As String) As String
        Dim clean As String = NormalizeDigits(If(text, ""))
        ' \s* allows no gap, so "رقم12" still gives "12". IgnoreCase affects only the Latin
        ' letters in the token class.
        Dim marked As Match = Regex.Match(clean, "(?:رقم)\s*([0-9A-Za-z_\-\/]+)", RegexOptions.IgnoreCase)
        If marked.Success Then Return marked.Groups(1).Value.Trim()

        Dim numberOnly As Match = Regex.Match(clean, "([0-9]+)")
        If numberOnly.Success Then Return numberOnly.Groups(1).Value.Trim()

        Return ""
    End Function

    ''' <summary>
    ''' Unlike the approval check, the bare sales or purchases words can stand in for the invoice
    ''' word here.
    ''' </summary>
    Private Shared Function IsInvoiceCreateRequest(text As String) As Boolean
        Dim normalized As String = NormalizeForMatch(text)
        If normalized = "" Then Return False
        If normalized.Contains("حركه") OrElse normalized.Contains("حركة") OrElse
           normalized.Contains("تقرير") OrElse normalized.Contains("اطبع") OrElse
           normalized.Contains("طباعة") OrElse normalized.Contains("طباعه") Then
            Return False
        End If
        If Not (normalized.Contains("فاتوره") OrElse normalized.Contains("فاتورة") OrElse
                normalized.Contains("مبيعات") OrElse normalized.Contains("مشتريات")) Then Return False

        Return normalized.Contains("انشئ") OrElse
               normalized.Contains("انشي") OrElse
               normalized.Contains("انشاء") OrElse
               normalized.Contains("سجل") OrElse
               normalized.Contains("اعمل") OrElse
               normalized.Contains("ادخال") OrElse
               normalized.Contains("اضف")
    End Function

    ''' <summary>
    ''' SilaBusinessRules decides first, and its documentKind output is ignored here. In the
    ''' fallback, order matters: return and preliminary phrases are tested before plain sales or
    ''' purchases because they contain those words too. For example, text with both the return word
    ''' and the sales word yields 3, not 1. If nothing matches, the result is 0.
    ''' </summary>
    Private Shared Function DetectMainFormType(text As String) As Integer
        Dim documentKind As String = ""
        Dim businessType As Integer? = SilaBusinessRules.DetectInvoiceDocumentType(text, documentKind)
        If businessType.HasValue Then Return businessType.Value

        Dim normalized As String = NormalizeForMatch(text)
        If normalized.Contains("مردود") AndAlso normalized.Contains("مبيعات") Then Return 3
        If normalized.Contains("مرتجع") AndAlso normalized.Contains("مبيعات") Then Return 3
        If normalized.Contains("مردود") AndAlso normalized.Contains("مشتريات") Then Return 4
        If normalized.Contains("مرتجع") AndAlso normalized.Contains("مشتريات") Then Return 4
        If normalized.Contains("مبيعات") AndAlso normalized.Contains("مبدئي") Then Return 5
        If normalized.Contains("مشتريات") AndAlso normalized.Contains("مبدئي") Then Return 13
        If normalized.Contains("مخزون") AndAlso normalized.Contains("اول") Then Return 6
        If normalized.Contains("مذكره مخزون") OrElse normalized.Contains("مذكرة مخزون") Then Return 10
        If normalized.Contains("تصنيع") Then Return 14
        If normalized.Contains("صرف مواد") Then Return 15
        If normalized.Contains("استلام مواد") OrElse normalized.Contains("إستلام مواد") Then Return 16
        If normalized.Contains("امر توريد") OrElse normalized.Contains("أمر توريد") OrElse
           normalized.Contains("امر بيع") OrElse normalized.Contains("أمر بيع") Then Return 17
        If normalized.Contains("امر شراء") OrElse normalized.Contains("أمر شراء") Then Return 18
        ' Purchases is tested before sales, so text containing both words yields 2.
        If normalized.Contains("مشتريات") OrElse normalized.Contains("فاتوره شراء") OrElse normalized.Contains("فاتورة شراء") Then
            Return 2
        End If
        If normalized.Contains("مبيعات") OrElse normalized.Contains("فاتوره بيع") OrElse normalized.Contains("فاتورة بيع") Then
            Return 1
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Maps the numeric form codes to English kind strings. Any code not listed, including 0, gives
    ''' "".
    ''' </summary>
    Private Shared Function DocumentKindFromMainFormType(mainFormType As Integer) As String
        Select Case mainFormType
            Case 1
                Return "sales"
            Case 2
                Return "purchases"
            Case 3
                Return "sales_return"
            Case 4
                Return "purchase_return"
            Case 5
                Return "sales_preliminary"
            Case 6
                Return "opening_inventory"
            Case 10
                Return "inventory_transfer"
            Case 13
                Return "purchase_preliminary"
            Case 14
                Return "manufacturing"
            Case 15
                Return "material_issue"
            Case 16
                Return "material_receipt"
            Case 17
                Return "supply_order"
            Case 18
                Return "purchase_order"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Some codes get fixed Arabic titles and others delegate to SilaDocumentTypeNames.Name. Any
    ''' other code falls back to the generic invoice word.
    ''' </summary>
    Private Shared Function MainFormTypeName(mainFormType As Integer) As String
        Select Case mainFormType
            Case 1 : Return "فاتورة مبيعات"
            Case 2 : Return "فاتورة مشتريات"
            Case 3 : Return "فاتورة مردودات مبيعات"
            Case 4 : Return "فاتورة مردودات مشتريات"
            Case 5 : Return SilaDocumentTypeNames.Name(5)
            Case 6 : Return "مخزون أول المدة"
            Case 10 : Return "مذكرة مخزون"
            Case 13 : Return SilaDocumentTypeNames.Name(13)
            Case 14 : Return "فاتورة تصنيع"
            Case 15 : Return SilaDocumentTypeNames.Name(15)
            Case 16 : Return SilaDocumentTypeNames.Name(16)
            Case 17 : Return SilaDocumentTypeNames.Name(17)
            Case 18 : Return "أمر شراء"
            Case Else : Return "فاتورة"
        End Select
    End Function

    ''' <summary>
    ''' Only codes 1, 4, 5, 10, 14, 15 and 17 return True. Every other value, 0 included, returns
    ''' False.
    ''' </summary>
    Private Shared Function IsOutgoingMainFormType(mainFormType As Integer) As Boolean
        Return mainFormType = 1 OrElse
               mainFormType = 4 OrElse
               mainFormType = 5 OrElse
               mainFormType = 10 OrElse
               mainFormType = 14 OrElse
               mainFormType = 15 OrElse
               mainFormType = 17
    End Function

    ''' <summary>
    ''' Mutates the draft in place and does nothing for a null draft or blank text. currentLine
    ''' starts at the draft's last existing item, so quantity or price lines can continue items from
    ''' an earlier parse. inItemsSection turns on at the first items or item line and never turns
    ''' off, which changes how later note and unlabeled lines are read.
    ''' </summary>
    Private Shared Sub ParseInvoiceTemplateFields(draft As VelratoInvoiceEntryDraft, text As String, logContext As SilaAiLogContext)
        If draft Is Nothing OrElse String.IsNullOrWhiteSpace(text) Then Return
        If draft.Items Is Nothing Then draft.Items = New List(Of VelratoInvoiceEntryLineDraft)()
        ' CRLF and lone CR become LF, and splitting on runs of LF drops blank lines.
        Dim lines() As String = Regex.Split(NormalizeDigits(text).Replace(vbCrLf, vbLf).Replace(vbCr, vbLf), "\n+")
        Dim inItemsSection As Boolean = False
        Dim currentLine As VelratoInvoiceEntryLineDraft = If(draft.Items.Count > 0, draft.Items(draft.Items.Count - 1), Nothing)

        For Each rawLine As String In lines
            Dim line As String = If(rawLine, "").Trim()
            If line = "" Then Continue For

            Dim key As String = TemplateLineKey(line, inItemsSection)
            Dim value As String = TemplateLineValue(line)
            Select Case key
                Case "invoice_type"
                    ' Detection sees both the value and the whole line. A found form type sets
                    ' both the type and its kind; otherwise only the kind is set, and only when
                    ' SilaBusinessRules recognizes one.
                    Dim detected As Integer = DetectMainFormType(value & " " & line)
                    If detected > 0 Then
                        draft.MainFormType = detected
                        draft.DocumentKind = DocumentKindFromMainFormType(detected)
                    Else
                        Dim detectedKind As String = SilaBusinessRules.DetectInvoiceDocumentKind(value & " " & line)
                        If detectedKind <> "" Then draft.DocumentKind = detectedKind
                    End If
                Case "sheet"
                    If value = "" Then Continue For
                    Dim sheetId As Integer = 0
                    ' A positive numeric value loads the sheet by id, and an id that loads Nothing
                    ' is ignored. Non-numeric text is appended to OriginalText.
                    If Integer.TryParse(NormalizeDigits(value), sheetId) AndAlso sheetId > 0 Then
                        Dim sheet As SilaInvoiceEntryService.SilaInvoiceSheetInfo = LoadInvoiceSheetById(sheetId, logContext)
                        If sheet IsNot Nothing Then ApplySheet(draft, sheet, logContext)
                    Else
                        draft.OriginalText &= " " & value
                    End If
                Case "account"
                    If value <> "" Then draft.AccountText = CleanAccountPhrase(value)
                Case "store"
                    If value <> "" Then draft.StoreText = value
                Case "cost_center"
                    If value <> "" Then draft.CostCenterText = value
                Case "currency"
                    If value <> "" Then draft.CurrencyText = value
                Case "discount"
                    Dim discount As Decimal = 0
                    ' The discount is rounded to 3 decimals, so "12.34567" becomes 12.346.
                    ' Unparseable text leaves the existing discount unchanged.
                    If value <> "" AndAlso TryParseFirstDecimal(value, discount) Then draft.Discount = Decimal.Round(discount, 3)
                Case "note"
                    If value <> "" Then draft.Note = CleanNote(value)
                Case "action"
                    ' ApplyRequestedAction is called even when the value is empty.
                    ApplyRequestedAction(draft, value)
                Case "items"
                    inItemsSection = True
                    If value <> "" Then AddItemTextParts(draft, value, currentLine, logContext)
                Case "item"
                    inItemsSection = True
                    If value = "" Then Continue For
                    ' Each item line replaces currentLine before the ItemText check. LineIndex is
                    ' one-based after the existing items: with 2 items already present, the new
                    ' line gets 3.
                    currentLine = ParseItemSegment(value, logContext)
                    If currentLine.ItemText = "" Then Continue For
                    currentLine.LineIndex = draft.Items.Count + 1
                    draft.Items.Add(currentLine)
                Case "quantity"
                    ' Quantity, price and item-note lines are ignored until some item line exists.
                    If currentLine Is Nothing Then Continue For
                    ApplyLineQuantity(currentLine, value)
                Case "price"
                    If currentLine Is Nothing Then Continue For
                    ApplyLinePrice(currentLine, value)
                Case "item_note"
                    If currentLine Is Nothing OrElse value = "" Then Continue For
                    currentLine.Note = CleanNote(value)
                Case Else
                    ' Inside the items section, an unlabeled line is treated as free item text;
                    ' outside it, such a line is dropped.
                    If inItemsSection Then AddItemTextParts(draft, line, currentLine, logContext)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' The list prefix is stripped before normalizing, and prefixes are tested in order, with the
    ''' first match winning. Quantity, price and item-note keys exist only inside the items section,
    ''' so a notes line there becomes item_note, while the same line before the items becomes note.
    ''' An unrecognized line returns "".
    ''' </summary>
    Private Shared Function TemplateLineKey(lineText As String, inItemsSection As Boolean) As String
        Dim original As String = NormalizeForMatch(StripListPrefix((If(lineText, "")).Trim()))
        If original = "" Then Return ""
        If original.StartsWith("نوع الفاتوره") OrElse original.StartsWith("نوع الفاتورة") Then Return "invoice_type"
        If original.StartsWith("الدفتر") OrElse original.StartsWith("دفتر") Then Return "sheet"
        If original.StartsWith("الحساب") OrElse original.StartsWith("العميل") OrElse original.StartsWith("المورد") Then Return "account"
        If original.StartsWith("المخزن") OrElse original.StartsWith("مخزن") Then Return "store"
        If original.StartsWith("مركز التكلفه") OrElse original.StartsWith("مركز التكلفة") OrElse original.StartsWith("التكلفه") OrElse original.StartsWith("التكلفة") Then Return "cost_center"
        If original.StartsWith("العمله") OrElse original.StartsWith("العملة") OrElse original.StartsWith("عمله") OrElse original.StartsWith("عملة") Then Return "currency"
        If original.StartsWith("الخصم") OrElse original.StartsWith("خصم") Then Return "discount"
        If original.StartsWith("الاجراء") OrElse original.StartsWith("الإجراء") OrElse original.StartsWith("اجراء") Then Return "action"
        If original.StartsWith("الاصناف") OrElse original.StartsWith("الأصناف") OrElse original.StartsWith("اصناف") OrElse original.StartsWith("أصناف") Then Return "items"
        If original.StartsWith("الصنف") OrElse original.StartsWith("صنف") Then Return "item"
        If inItemsSection Then
            If original.StartsWith("الكميه") OrElse original.StartsWith("الكمية") OrElse original.StartsWith("كميه") OrElse original.StartsWith("كمية") OrElse original.StartsWith("عدد") Then Return "quantity"
            If original.StartsWith("السعر") OrElse original.StartsWith("سعر") OrElse original.StartsWith("بسعر") Then Return "price"
            If original.StartsWith("ملاحظه") OrElse original.StartsWith("ملاحظة") OrElse original.StartsWith("ملاحظات") Then Return "item_note"
        End If
        ' Outside the items section, a general note also accepts the statement word as its label.
        If original.StartsWith("ملاحظات") OrElse original.StartsWith("ملاحظه") OrElse original.StartsWith("ملاحظة") OrElse original.StartsWith("بيان") Then Return "note"
        Return ""
    End Function
#End Region

End Class
