' Turns a free-text Arabic chat message into a proposed double-entry journal draft, or into a
' reply asking for more detail. TryProcessMessage is the entry point: it first lets the smart
' scenario service resume or build a proposal, then tests for explicit journal wording and the
' journal permission before calling BuildProposal. BuildProposal picks a keyword template and runs
' one Build*Proposal routine, which extracts the amount and account phrases with regexes and binds
' them to leaf chart accounts through FindAdvisorAccounts and ScoreCandidate; text that matches no
' template goes to the JSON-driven path. A proposal with lines is handed to
' VelratoJournalEntryService.StartAdvisorDraft, and one without lines produces advice text only.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' All members are Shared and the constructor is private, so the class holds no instance state and
''' is reached through TryProcessMessage; the only shared data it reads outside its own calls are
''' the TreeDr row and the database.
''' </summary>
Public NotInheritable Class SilaAccountingAdvisorService

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns True when this service handled the message, with result set to a draft start, a
    ''' success message or a permission failure. Returns False with result left Nothing for empty
    ''' input, and for text that has neither journal wording nor ambiguous payment wording.
    ''' </summary>
    Public Shared Function TryProcessMessage(chatId As Long,
                                             userText As String,
                                             logContext As SilaAiLogContext,
                                             ByRef result As SilaProcessResult) As Boolean
        result = Nothing

        ' Null text counts as empty. rawInput keeps the user's own spelling and digits for amount
        ' and account extraction, while normalizedInput is used only for keyword tests.
        Dim rawInput As String = If(userText, "").Trim()
        If rawInput = "" Then Return False

        Dim normalizedInput As String = VelratoCanonicalTerms.NormalizeArabic(rawInput).ToLowerInvariant()
        Dim pendingResult As SilaProcessResult = Nothing
        ' A pending scenario conversation takes priority: if the scenario service is waiting for
        ' more text from this chat, the raw reply is handed to it and nothing else runs.
        If SilaSmartJournalScenarioService.TryResumePendingText(chatId, rawInput, logContext, pendingResult) Then
            result = pendingResult
            Return True
        End If

        Dim scenarioProposal As VelratoAccountingAdvisorProposal = Nothing
        ' The scenario service gets the next chance. The permission check comes only after it has
        ' recognised the text, so a user without the right gets an explicit refusal instead of a
        ' silent fall-through.
        If SilaSmartJournalScenarioService.TryBuildProposal(chatId, rawInput, normalizedInput, logContext, scenarioProposal) Then
            If Not CanUseJournal(logContext) Then
                result = SilaProcessResult.CreateFailure("لا تملك صلاحية إنشاء القيود المالية.", "")
                Return True
            End If
            ' A scenario may already carry a finished result, which is returned unchanged without
            ' starting a draft.
            If scenarioProposal IsNot Nothing AndAlso scenarioProposal.DirectResult IsNot Nothing Then
                result = scenarioProposal.DirectResult
                Return True
            End If
            ' Without draft lines only advice can be given. The scenario's own advice text is
            ' preferred, and a generic request for more detail is used when that text is blank or
            ' the proposal is Nothing.
            If scenarioProposal Is Nothing OrElse scenarioProposal.Draft Is Nothing OrElse scenarioProposal.Draft.Lines Is Nothing OrElse scenarioProposal.Draft.Lines.Count = 0 Then
                Dim scenarioText As String = If(scenarioProposal Is Nothing, "", If(scenarioProposal.AdviceText, "").Trim())
                If scenarioText = "" Then
                    scenarioText = "فهمت أنك تريد إنشاء قيد مالي، لكن أحتاج تفاصيل أكثر قبل تجهيز المسودة."
                End If
                result = SilaProcessResult.CreateSuccess(scenarioText, "", 0)
                Return True
            End If

            result = VelratoJournalEntryService.StartAdvisorDraft(chatId, scenarioProposal.Draft, scenarioProposal.AdviceText, scenarioProposal.AdviceOnly, logContext)
            Return True
        End If

        ' Text without explicit journal wording is handled only when it looks like a pay or
        ' collect action on payroll, supplier, customer or cash. In that case the user is asked
        ' whether they want a journal entry or a receipt; any other text is left to other handlers
        ' by returning False.
        If Not HasExplicitJournalIntent(normalizedInput) Then
            If IsAmbiguousFinancialAction(normalizedInput) Then
                result = SilaProcessResult.CreateSuccess("هل تريد إنشاء قيد مالي لهذه العملية، أم إنشاء إيصال؟" & vbCrLf &
                                                         "اكتب مثلاً: أنشئ قيد صرف مرتبات الموظفين" & vbCrLf &
                                                         "أو: أنشئ إيصال دفع ...", "", 0)
                Return True
            End If

            Return False
        End If
        ' IsAdvisorIntent repeats the explicit-intent test and also rejects report-like wording,
        ' so report requests that mention entries fall through.
        If Not IsAdvisorIntent(normalizedInput) Then Return False

        If Not CanUseJournal(logContext) Then
            result = SilaProcessResult.CreateFailure("لا تملك صلاحية إنشاء القيود المالية.", "")
            Return True
        End If

        ' A proposal may come back as Nothing, for example for report-like text on the JSON path.
        ' Nothing or a draft without lines produces the proposal's advice when present, otherwise
        ' a prompt with example phrasings.
        Dim proposal As VelratoAccountingAdvisorProposal = BuildProposal(chatId, rawInput, normalizedInput, logContext)
        If proposal Is Nothing OrElse proposal.Draft Is Nothing OrElse proposal.Draft.Lines Is Nothing OrElse proposal.Draft.Lines.Count = 0 Then
            Dim advicePrompt As String = "أستطيع اقتراح القيد، لكن أحتاج تفاصيل العملية أولاً." & vbLf & vbLf &
                                        "اكتب مثلاً:" & vbLf &
                                        "قيد مصروف كهرباء 300 من الخزينة الرئيسية" & vbLf &
                                        "أو:" & vbLf &
                                        "قيد مدين مصروف صيانة 300 دائن الخزينة الرئيسية"
            Dim adviceText As String = If(proposal Is Nothing, "", If(proposal.AdviceText, "").Trim())
            result = SilaProcessResult.CreateSuccess(If(adviceText <> "", adviceText, advicePrompt), "", 0)
            Return True
        End If

        ' Only a draft with at least one line reaches StartAdvisorDraft, passed together with the
        ' advice text and the advice-only flag.
        result = VelratoJournalEntryService.StartAdvisorDraft(chatId, proposal.Draft, proposal.AdviceText, proposal.AdviceOnly, logContext)
        Return True
    End Function

    ''' <summary>
    ''' Chooses a keyword template from the normalised text. With no template,
    ''' BuildAiJournalProposal decides. Each template routine fills the shared draft and explanation
    ''' builder, and the advice text is rendered from both after the routine returns.
    ''' </summary>
    Private Shared Function BuildProposal(chatId As Long,
                                          originalText As String,
                                          normalizedText As String,
                                          logContext As SilaAiLogContext) As VelratoAccountingAdvisorProposal
        Dim template As String = DetectTemplate(normalizedText)
        If template = "" Then
            Return BuildAiJournalProposal(chatId, originalText, normalizedText, logContext)
        End If

        Dim amount As Decimal = 0D
        Dim adviceOnly As Boolean = IsAdviceOnly(normalizedText)
        ' The chart context is queried on every template request. employee_count is the number of
        ' visible leaf accounts whose name or hierarchy mentions employee or salary words, and it
        ' is 0 when the count query fails.
        Dim chartContext As Dictionary(Of String, Object) = LoadChartContext(logContext)
        Dim employeeCount As Integer = 0
        If chartContext IsNot Nothing AndAlso chartContext.ContainsKey("employee_count") Then
            employeeCount = Convert.ToInt32(chartContext("employee_count"), CultureInfo.InvariantCulture)
        End If

        ' The note defaults to the cleaned original text. The salary, depreciation and
        ' asset-purchase routines overwrite it with their own wording.
        Dim draft As New SilaJournalEntryDraft() With {
            .ChatId = chatId,
            .OriginalText = originalText,
            .Note = CleanNote(originalText)
        }
        Dim title As String = ""
        Dim explanation As New StringBuilder()
        explanation.AppendLine("اقتراح محاسبي:")

        ' Salary amounts come from payroll data, so for that template no amount is read from the
        ' text and amount stays 0.
        If Not String.Equals(template, "salary", StringComparison.OrdinalIgnoreCase) Then
            amount = ExtractAmount(originalText)
        End If

        Select Case template
            Case "salary"
                title = "قيد مرتبات"
                BuildSalaryProposal(draft, originalText, amount, explanation, employeeCount, logContext)

            Case "utility_expense"
                title = "قيد مصروف كهرباء"
                BuildExpenseProposal(draft, originalText, amount, "مصروف كهرباء", explanation, logContext)

            Case "cash_expense"
                title = "قيد مصروف"
                BuildExpenseProposal(draft, originalText, amount, ExtractExpenseAccountText(originalText), explanation, logContext)

            Case "commission"
                title = "قيد عمولة مندوب"
                BuildCommissionProposal(draft, originalText, amount, explanation, logContext)

            Case "supplier_payment"
                title = "قيد سداد مورد"
                BuildSupplierPaymentProposal(draft, originalText, amount, explanation, logContext)

            Case "customer_collection"
                title = "قيد تحصيل من عميل"
                BuildCustomerCollectionProposal(draft, originalText, amount, explanation, logContext)

            Case "employee_advance"
                title = "قيد عهدة موظف"
                BuildEmployeeAdvanceProposal(draft, originalText, amount, explanation, logContext)

            Case "cash_revenue"
                title = "قيد إيراد نقدي"
                BuildCashRevenueProposal(draft, originalText, amount, explanation, logContext)

            Case "settlement"
                title = "قيد تسوية"
                BuildSettlementProposal(draft, originalText, amount, explanation, logContext)

            Case "depreciation"
                title = "قيد إهلاك أصل"
                BuildDepreciationProposal(draft, originalText, amount, explanation, logContext)

            Case "asset_purchase"
                title = "قيد شراء أصل"
                BuildAssetPurchaseProposal(draft, originalText, amount, explanation, logContext)

            ' A key without a builder returns Nothing, which TryProcessMessage turns into the
            ' request for details.
            Case Else
                Return Nothing
        End Select

        ' amount is the amount taken from the text. BuildAdviceText uses it only to decide whether
        ' to add the missing-amount notice, and that notice is also suppressed when any line
        ' already has a positive amount.
        Return New VelratoAccountingAdvisorProposal() With {
            .TemplateKey = template,
            .TemplateTitle = title,
            .AdviceText = BuildAdviceText(title, explanation.ToString(), amount, employeeCount, draft),
            .AdviceOnly = adviceOnly,
            .Draft = draft
        }
    End Function

    ''' <summary>
    ''' Builds a draft from a JSON object with questions, lines, note, title and advice fields.
    ''' Report-like text returns Nothing. A missing JSON object, a parse failure, or fewer than two
    ''' usable lines falls back to BuildGenericFallbackProposal. An unbalanced draft becomes an
    ''' advice-only proposal that carries the imbalance message.
    ''' </summary>
    Private Shared Function BuildAiJournalProposal(chatId As Long,
                                                   originalText As String,
                                                   normalizedText As String,
                                                   logContext As SilaAiLogContext) As VelratoAccountingAdvisorProposal
        If IsReportLikeRequest(normalizedText) Then
            Return Nothing
        End If

        ' The locally extracted amount fills any JSON line whose own amount is zero or missing,
        ' and it appears in the prompt with three decimals; for example, 300 becomes 300.000.
        Dim fallbackAmount As Decimal = ExtractAmount(originalText)
        Dim userPrompt As String = "طلب المستخدم:" & vbCrLf & originalText & vbCrLf & vbCrLf &
                                   "المبلغ المستخرج محلياً إن وجد: " & fallbackAmount.ToString("0.000", CultureInfo.InvariantCulture)
        Try
            ' When no JSON object is obtained, the generic fallback is returned before any
            ' parsing.
            Dim json As String = ExtractJsonObject("")
            If json = "" Then
                Return BuildGenericFallbackProposal(chatId, originalText, fallbackAmount, logContext)
            End If

            Dim root As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(json)
            Dim questions As List(Of String) = ReadStringArray(root("questions"))
            Dim aiLines As List(Of VelratoAiJournalLineProposal) = ReadAiJournalLines(root("lines"))
            ' Questions win only when no usable line came back. The proposal then carries an empty
            ' draft, is marked advice-only, and lists each question on its own line.
            If aiLines.Count = 0 AndAlso questions.Count > 0 Then
                Return New VelratoAccountingAdvisorProposal() With {
                    .TemplateKey = "ai_journal_questions",
                    .TemplateTitle = "قيد مالي ذكي",
                    .AdviceText = "أحتاج هذه البيانات قبل اقتراح القيد:" & vbCrLf & String.Join(vbCrLf, questions.ToArray()),
                    .AdviceOnly = True,
                    .Draft = New SilaJournalEntryDraft() With {
                        .ChatId = chatId,
                        .OriginalText = originalText,
                        .Note = CleanNote(originalText)
                    }
                }
            End If

            ' The note comes from the JSON note field with spaces collapsed, and falls back to the
            ' cleaned user text when that field is absent or blank.
            Dim draft As New SilaJournalEntryDraft() With {
                .ChatId = chatId,
                .OriginalText = originalText,
                .Note = NormalizeSpaces(ReadJsonString(root("note")))
            }
            If draft.Note = "" Then
                draft.Note = CleanNote(originalText)
            End If

            For Each aiLine As VelratoAiJournalLineProposal In aiLines
                ' Lines whose side is neither debit nor credit, in English or Arabic, are dropped.
                ' Each kept line is matched against the chart using its own account text and group
                ' hint, and is bound only when the match is clear.
                Dim side As String = NormalizeAiSide(aiLine.Side)
                If side = "" Then Continue For

                Dim lineAmount As Decimal = If(aiLine.Amount > 0D, aiLine.Amount, fallbackAmount)
                Dim line As SilaJournalEntryLineDraft = CreateLine(side, aiLine.AccountText, lineAmount, If(aiLine.Note <> "", aiLine.Note, draft.Note), aiLine.AccountGroupHint)
                ApplyBestAdvisorAccount(line, New String() {line.AccountText}, New String() {line.AccountGroupHint}, logContext)
                draft.Lines.Add(line)
            Next

            ' A journal needs at least one debit and one credit, so fewer than two kept lines
            ' counts as unusable.
            If draft.Lines.Count < 2 Then
                Return BuildGenericFallbackProposal(chatId, originalText, fallbackAmount, logContext)
            End If
            Dim validationMessage As String = ""
            ' A draft with every amount at zero passes as waiting for an amount; otherwise the
            ' debit and credit totals must agree within 0.001.
            If Not DraftLooksBalancedOrAwaitingAmount(draft, validationMessage) Then
                Return New VelratoAccountingAdvisorProposal() With {
                    .TemplateKey = "ai_journal_invalid",
                    .TemplateTitle = "قيد مالي ذكي",
                    .AdviceText = validationMessage & vbCrLf & "اكتب العملية مع الحساب المدين والدائن أو المبلغ بشكل أوضح.",
                    .AdviceOnly = True,
                    .Draft = New SilaJournalEntryDraft() With {
                        .ChatId = chatId,
                        .OriginalText = originalText,
                        .Note = CleanNote(originalText)
                    }
                }
            End If

            ' Title and advice from the JSON are optional; blank values are replaced by a generic
            ' title and by a note that accounts and permissions are still to be checked.
            Dim title As String = NormalizeSpaces(ReadJsonString(root("title")))
            If title = "" Then title = "قيد مالي مقترح"

            Dim explanation As String = NormalizeSpaces(ReadJsonString(root("advice")))
            If explanation = "" Then
                explanation = "تم اقتراح قيد متوازن مبدئياً. سأتحقق من الحسابات والصلاحيات قبل أي حفظ."
            End If

            ' The log entry records only the chat, the line count and the title of a parsed draft.
            SilaAiRuntimeLogger.WriteRuntimeEvent("AI_JOURNAL_JSON_PARSED", "تم بناء مسودة قيد من الذكاء الصناعي.", New Dictionary(Of String, Object) From {
                {"chat_id", chatId},
                {"line_count", draft.Lines.Count},
                {"title", title}
            })

            Return New VelratoAccountingAdvisorProposal() With {
                .TemplateKey = "ai_journal",
                .TemplateTitle = title,
                .AdviceText = BuildAdviceText(title, explanation, fallbackAmount, 0, draft),
                .AdviceOnly = IsAdviceOnly(normalizedText),
                .Draft = draft
            }

        Catch ex As Exception
            ' Any exception from parsing, account lookup or logging inside the Try is recorded
            ' together with the user's text and answered by the generic fallback, so the amount
            ' already extracted is kept.
            SilaAiRuntimeLogger.WriteRuntimeEvent("AI_JOURNAL_JSON_FAILED", ex.Message, New Dictionary(Of String, Object) From {
                {"chat_id", chatId},
                {"user_text", originalText}
            })
            Return BuildGenericFallbackProposal(chatId, originalText, fallbackAmount, logContext)
        End Try
    End Function

    ''' <summary>
    ''' Returns an advice-only proposal whose empty draft keeps the original text and note. Its
    ''' advice asks the user to name the debit and credit sides or the kind of operation, and gives
    ''' example phrasings.
    ''' </summary>
    Private Shared Function BuildGenericFallbackProposal(chatId As Long,
                                                         originalText As String,
                                                         amount As Decimal,
                                                         logContext As SilaAiLogContext) As VelratoAccountingAdvisorProposal
        Dim draft As New SilaJournalEntryDraft() With {
            .ChatId = chatId,
            .OriginalText = originalText,
            .Note = CleanNote(originalText)
        }

        Return New VelratoAccountingAdvisorProposal() With {
            .TemplateKey = "ai_journal_fallback",
            .TemplateTitle = "قيد مالي",
            .AdviceText = "فهمت أنك تريد تحويل العملية إلى قيد مالي، لكن أحتاج تحديد المدين والدائن أو نوع العملية بشكل أوضح." & vbCrLf &
                          "مثال: قيد مصروف كهرباء 300 من الخزينة الرئيسية" & vbCrLf &
                          "أو: قيد إهلاك سيارة بقيمة 500",
            .AdviceOnly = True,
            .Draft = draft
        }
    End Function

    ''' <summary>
    ''' Builds one debit line for the total payroll expense and one credit line per employee account
    ''' with a positive salary. It stops early with only an explanation and no lines when the salary
    ''' column is absent, when no employee has a salary, or when the total is not positive.
    ''' </summary>
    Private Shared Sub BuildSalaryProposal(draft As SilaJournalEntryDraft,
                                           text As String,
                                           amount As Decimal,
                                           explanation As StringBuilder,
                                           employeeCount As Integer,
                                           logContext As SilaAiLogContext)
        draft.Note = "قيد مرتبات الموظفين"
        If Not PayrollSalaryFieldExists(logContext) Then
            explanation.AppendLine("لم أجد حقل المرتب في قاعدة البيانات. أرسل ملف المرتبات أو حدد مصدر المرتبات.")
            Return
        End If

        Dim employees As List(Of VelratoPayrollEmployeeAccount) = LoadPayrollEmployeeAccounts(logContext)
        If employees.Count = 0 Then
            explanation.AppendLine("لا توجد مرتبات مسجلة للموظفين في TblTree.EmpMoratab.")
            Return
        End If

        ' Each salary was already rounded to 3 decimals when it was loaded, so the debit total
        ' equals the sum of the credit lines; for example, 1000.000 and 1500.500 give a debit of
        ' 2500.500 against those two credits.
        Dim totalSalary As Decimal = 0D
        For Each employee As VelratoPayrollEmployeeAccount In employees
            totalSalary += Math.Round(employee.Salary, 3)
        Next
        totalSalary = Math.Round(totalSalary, 3)

        If totalSalary <= 0D Then
            explanation.AppendLine("لا توجد مرتبات أكبر من صفر.")
            Return
        End If

        ' The expense line is added even when no expense account was resolved; the explanation
        ' then asks the user to choose the salary expense account.
        Dim expenseLine As SilaJournalEntryLineDraft = CreateLine("debit", "مصروف رواتب وأجور", totalSalary, "قيد مرتبات الموظفين", "مصروفات")
        Dim expenseResolved As Boolean = ApplyPayrollExpenseAccount(expenseLine, explanation, logContext)
        draft.Lines.Add(expenseLine)

        For Each employee As VelratoPayrollEmployeeAccount In employees
            ' Credit lines are bound directly to each employee's own leaf account from the payroll
            ' query, without a chart search.
            Dim creditLine As SilaJournalEntryLineDraft = CreateLine("credit", employee.TreeName, employee.Salary, "قيد مرتبات الموظفين", "الموظفين")
            creditLine.AccountId = employee.TreeId
            creditLine.AccountCode = employee.TreeNum
            creditLine.AccountName = employee.TreeName
            creditLine.AccountParentName = employee.ParentName
            creditLine.AccountText = employee.TreeName
            draft.Lines.Add(creditLine)
        Next

        explanation.AppendLine("تم بناء القيد من حقل المرتب الحقيقي: TblTree.EmpMoratab.")
        explanation.AppendLine("عدد الموظفين أصحاب المرتب: " & employees.Count.ToString(CultureInfo.InvariantCulture))
        explanation.AppendLine("إجمالي المرتبات: " & FormatMoney(totalSalary))
        If Not expenseResolved Then
            explanation.AppendLine("اختر حساب مصروف الرواتب حتى يكتمل القيد.")
        End If
    End Sub

    ''' <summary>
    ''' Reports whether TblTree has the EmpMoratab column, which the payroll query reads. logContext
    ''' plays no part in the check.
    ''' </summary>
    Private Shared Function PayrollSalaryFieldExists(logContext As SilaAiLogContext) As Boolean
        Return SilaRuntimeSchemaInspector.HasDatabaseColumn("TblTree", "EmpMoratab")
    End Function

    ''' <summary>
    ''' Reads every visible, non-deleted leaf account with a positive EmpMoratab salary. A query
    ''' error is swallowed, leaving the list empty or holding only the rows read before the failure.
    ''' </summary>
    Private Shared Function LoadPayrollEmployeeAccounts(logContext As SilaAiLogContext) As List(Of VelratoPayrollEmployeeAccount)
        Dim employees As New List(Of VelratoPayrollEmployeeAccount)
        Dim baseDeleteExpr As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "t", "Del")
        Dim childDeleteExpr As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "child", "Del")
        ' The child soft-delete predicate is appended to the leaf test only when it differs from
        ' the literal 1 = 1; this lets a deleted child not count against its parent.
        Dim leafJoinCondition As String = "child.TreeParentID=t.TreeID"
        If childDeleteExpr <> "1 = 1" Then
            leafJoinCondition &= " AND " & childDeleteExpr
        End If

        Dim sql As New StringBuilder()
        sql.AppendLine("SELECT t.TreeID, t.TreeNum, t.TreeName,")
        ' ParentName is the deepest non-empty name among ViewTree hierarchy levels 3, 2 and 1, or
        ' an empty string.
        sql.AppendLine("       COALESCE(NULLIF(v.TreeName_3,N''), NULLIF(v.TreeName_2,N''), NULLIF(v.TreeName_1,N''), N'') AS ParentName,")
        sql.AppendLine("       CAST(ISNULL(t.EmpMoratab,0) AS DECIMAL(18,3)) AS Salary")
        sql.AppendLine("FROM TblTree t WITH (NOLOCK)")
        sql.AppendLine("LEFT JOIN ViewTree v WITH (NOLOCK) ON v.TreeID=t.TreeID")
        sql.AppendLine("WHERE " & baseDeleteExpr)
        sql.AppendLine("  AND ISNULL(t.EmpMoratab,0) > 0")
        ' Only leaf accounts, meaning those with no non-deleted child, are returned, so every
        ' credit line targets a postable account.
        sql.AppendLine("  AND NOT EXISTS (SELECT 1 FROM TblTree child WITH (NOLOCK) WHERE " & leafJoinCondition & ")")
        ' The permission service's visibility condition limits rows to accounts the current
        ' session may see. An empty condition adds no restriction.
        Dim visibilityCondition As String = SilaPermissionService.BuildCurrentTreeVisibilityCondition("t", logContext)
        If visibilityCondition <> "" Then
            sql.AppendLine("  AND " & visibilityCondition)
        End If
        ' Accounts with the employees word in any of their first five hierarchy levels sort first,
        ' then accounts sort by number and name; the credit lines keep this order.
        sql.AppendLine("ORDER BY CASE WHEN (ISNULL(v.TreeName_1,N'') LIKE N'%الموظفين%' OR ISNULL(v.TreeName_2,N'') LIKE N'%الموظفين%' OR ISNULL(v.TreeName_3,N'') LIKE N'%الموظفين%' OR ISNULL(v.TreeName_4,N'') LIKE N'%الموظفين%' OR ISNULL(v.TreeName_5,N'') LIKE N'%الموظفين%') THEN 0 ELSE 1 END, t.TreeNum, t.TreeName")

        Try
            Dim table As DataTable = SilaSqlExecutor.ExecuteLookup(sql.ToString(), New List(Of SqlParameter)(), logContext)
            For Each row As DataRow In table.Rows
                Dim employee As New VelratoPayrollEmployeeAccount() With {
                    .TreeId = SafeRowInt(row, "TreeID"),
                    .TreeNum = SafeRowString(row, "TreeNum"),
                    .TreeName = SafeRowString(row, "TreeName"),
                    .ParentName = SafeRowString(row, "ParentName"),
                    .Salary = Math.Round(SafeRowDecimal(row, "Salary"), 3)
                }
                ' A salary below 0.0005 passes the SQL filter but becomes 0 after the
                ' three-decimal cast, so it is skipped here, as are rows without an id.
                If employee.TreeId > 0 AndAlso employee.Salary > 0D Then
                    employees.Add(employee)
                End If
            Next
        Catch ex As Exception
        End Try

        Return employees
    End Function

    ''' <summary>
    ''' Returns True when the line was bound to an account. A configured TreeID_Moratabat account
    ''' wins if it loads as a visible leaf. Otherwise a chart search over salary wording within
    ''' expense groups is accepted under the same rule as ApplyBestAdvisorAccount.
    ''' </summary>
    Private Shared Function ApplyPayrollExpenseAccount(line As SilaJournalEntryLineDraft,
                                                       explanation As StringBuilder,
                                                       logContext As SilaAiLogContext) As Boolean
        Dim configuredSalaryAccount As Integer = GetRuntimeTreeDrValue("TreeID_Moratabat")
        If configuredSalaryAccount > 0 Then
            Dim configuredCandidate As VelratoAdvisorAccountCandidate = LoadAdvisorAccountById(configuredSalaryAccount, logContext)
            If configuredCandidate IsNot Nothing AndAlso configuredCandidate.TreeId > 0 Then
                ApplyAdvisorCandidate(line, configuredCandidate)
                explanation.AppendLine("تم استخدام حساب المرتبات المحدد في إعدادات دليل الحسابات.")
                Return True
            End If
        End If

        Dim candidates As List(Of VelratoAdvisorAccountCandidate) = FindAdvisorAccounts(
            New String() {"مصروف رواتب وأجور", "مصروف رواتب", "مصروف مرتبات", "رواتب وأجور", "أجور ومرتبات", "رواتب", "مرتبات", "اجور", "أجور", "Salaries", "Wages"},
            New String() {"مصروف", "مصروفات"},
            logContext)
        If candidates.Count = 0 Then Return False

        Dim selected As VelratoAdvisorAccountCandidate = candidates(0)
        Dim secondScore As Decimal = If(candidates.Count > 1, candidates(1).Score, 0D)
        ' A sole candidate is always taken. Among several, the best needs a score of at least 92
        ' and a lead of at least 20; for example, 104 against 82 passes, but 100 against 82 does
        ' not.
        If candidates.Count = 1 OrElse (selected.Score >= 92D AndAlso (selected.Score - secondScore) >= 20D) Then
            ApplyAdvisorCandidate(line, selected)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Loads one visible, non-deleted leaf account by id as a candidate with score 100, putting the
    ''' nearest parent name into TreeName3. A non-positive id, a missing row or a query error
    ''' returns Nothing.
    ''' </summary>
    Private Shared Function LoadAdvisorAccountById(treeId As Integer,
                                                   logContext As SilaAiLogContext) As VelratoAdvisorAccountCandidate
        If treeId <= 0 Then Return Nothing

        Dim baseDeleteExpr As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "t", "Del")
        Dim childDeleteExpr As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "child", "Del")
        Dim leafJoinCondition As String = "child.TreeParentID=t.TreeID"
        If childDeleteExpr <> "1 = 1" Then
            leafJoinCondition &= " AND " & childDeleteExpr
        End If

        Dim sql As New StringBuilder()
        sql.AppendLine("SELECT TOP 1 t.TreeID, t.TreeNum, t.TreeName,")
        sql.AppendLine("       COALESCE(NULLIF(v.TreeName_3,N''), NULLIF(v.TreeName_2,N''), NULLIF(v.TreeName_1,N''), N'') AS ParentName")
        sql.AppendLine("FROM TblTree t WITH (NOLOCK)")
        sql.AppendLine("LEFT JOIN ViewTree v WITH (NOLOCK) ON v.TreeID=t.TreeID")
        sql.AppendLine("WHERE " & baseDeleteExpr)
        sql.AppendLine("  AND t.TreeID=@tree_id")
        sql.AppendLine("  AND NOT EXISTS (SELECT 1 FROM TblTree child WITH (NOLOCK) WHERE " & leafJoinCondition & ")")
        Dim visibilityCondition As String = SilaPermissionService.BuildCurrentTreeVisibilityCondition("t", logContext)
        If visibilityCondition <> "" Then
            sql.AppendLine("  AND " & visibilityCondition)
        End If

        Dim parameters As New List(Of SqlParameter) From {
            New SqlParameter("@tree_id", SqlDbType.Int) With {.Value = treeId}
        }

        Try
            Dim table As DataTable = SilaSqlExecutor.ExecuteLookup(sql.ToString(), parameters, logContext)
            If table.Rows.Count = 0 Then Return Nothing

            Dim row As DataRow = table.Rows(0)
            Return New VelratoAdvisorAccountCandidate() With {
                .TreeId = SafeRowInt(row, "TreeID"),
                .TreeNum = SafeRowString(row, "TreeNum"),
                .TreeName = SafeRowString(row, "TreeName"),
                .TreeName3 = SafeRowString(row, "ParentName"),
                .Score = 100D
            }
        Catch ex As Exception
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Copies the candidate's id, number and names onto the line and replaces the free account text
    ''' with the account name, so the advice listing shows the resolved account.
    ''' </summary>
    Private Shared Sub ApplyAdvisorCandidate(line As SilaJournalEntryLineDraft,
                                             candidate As VelratoAdvisorAccountCandidate)
        If line Is Nothing OrElse candidate Is Nothing Then Return
        line.AccountId = candidate.TreeId
        line.AccountCode = candidate.TreeNum
        line.AccountName = candidate.TreeName
        line.AccountParentName = candidate.TreeName3
        line.AccountText = candidate.TreeName
    End Sub

    ''' <summary>
    ''' Reads an integer setting named by columnName, first from the shared TreeDr row and then from
    ''' the newest TblTreeStatic row by IDNumber. A return of 0 means the setting was not found or
    ''' could not be read.
    ''' </summary>
    Private Shared Function GetRuntimeTreeDrValue(columnName As String) As Integer
        Try
            ' A conversion failure on TreeDr, such as a DBNull value, is swallowed, and the
            ' database is tried next.
            If TreeDr IsNot Nothing AndAlso TreeDr.Table IsNot Nothing AndAlso TreeDr.Table.Columns.Contains(columnName) Then
                Return Convert.ToInt32(TreeDr(columnName), CultureInfo.InvariantCulture)
            End If
        Catch
        End Try

        Try
            ' The column is confirmed to exist before its name is placed into the query text. The
            ' query runs without a log context.
            If Not SilaRuntimeSchemaInspector.HasDatabaseColumn("TblTreeStatic", columnName) Then
                Return 0
            End If
            Dim runtimeTable As DataTable = SilaSqlExecutor.ExecuteLookup("SELECT TOP 1 " & columnName & " AS Value FROM TblTreeStatic WITH (NOLOCK) ORDER BY IDNumber DESC", New List(Of SqlParameter)(), Nothing)
            If runtimeTable.Rows.Count > 0 Then
                Return SafeRowInt(runtimeTable.Rows(0), "Value")
            End If
        Catch
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Debits the named expense and credits the paying account with the same amount. The paying
    ''' account comes from the phrase after من, على or the credit words, and defaults to the
    ''' treasury word.
    ''' </summary>
    Private Shared Sub BuildExpenseProposal(draft As SilaJournalEntryDraft,
                                            text As String,
                                            amount As Decimal,
                                            expenseText As String,
                                            explanation As StringBuilder,
                                            logContext As SilaAiLogContext)
        Dim expenseName As String = If(String.IsNullOrWhiteSpace(expenseText), "مصروف", expenseText.Trim())
        Dim sourceText As String = ExtractSourceAccountText(text)
        If sourceText = "" Then sourceText = "الخزينة"

        Dim debitLine As SilaJournalEntryLineDraft = CreateLine("debit", expenseName, amount, text, "مصروفات")
        ' The expense is searched as given and with the singular and plural expense prefixes,
        ' scored within expense-group hierarchy.
        ApplyBestAdvisorAccount(debitLine, New String() {expenseName, "مصروف " & expenseName, "مصروفات " & expenseName}, New String() {"مصروف", "مصروفات"}, logContext)

        Dim creditLine As SilaJournalEntryLineDraft = CreateLine("credit", sourceText, amount, text, "نقدية")
        ApplyBestAdvisorAccount(creditLine, New String() {sourceText, "الخزينة", "مصرف", "بنك"}, New String() {"خزينة", "مصرف", "بنك", "نقدية"}, logContext)

        explanation.AppendLine("القالب المقترح: مدين حساب المصروف، دائن حساب الصرف.")
        ' When the chosen account's normalised name does not contain the requested expense name,
        ' the explanation names the substitute so the user can change it. The plain default
        ' expense word never triggers this note.
        If expenseName <> "مصروف" AndAlso Not String.IsNullOrWhiteSpace(debitLine.AccountName) AndAlso
           Not VelratoCanonicalTerms.NormalizeArabic(debitLine.AccountName).Contains(VelratoCanonicalTerms.NormalizeArabic(expenseName)) Then
            explanation.AppendLine("لا يوجد في دليل حساباتك حساب باسم «" & expenseName & "»، فاقترحت أقرب حساب مصروف: «" & debitLine.AccountName & "». غيّره بزر «تعديل القيد» إن لم يكن مناسبًا.")
        End If
        ' A missing amount is not an error here: both lines keep amount 0, and the explanation
        ' says the amount will be asked for before saving.
        If amount <= 0D Then
            explanation.AppendLine("لم تذكر القيمة، لذلك سأطلبها قبل الحفظ.")
        End If

        draft.Lines.Add(debitLine)
        draft.Lines.Add(creditLine)
    End Sub

    ''' <summary>
    ''' Uses the same two-line shape as an expense: a sales commission expense as the debit and the
    ''' paying account as the credit, with the treasury as the default paying account.
    ''' </summary>
    Private Shared Sub BuildCommissionProposal(draft As SilaJournalEntryDraft,
                                               text As String,
                                               amount As Decimal,
                                               explanation As StringBuilder,
                                               logContext As SilaAiLogContext)
        Dim sourceText As String = ExtractSourceAccountText(text)
        If sourceText = "" Then sourceText = "الخزينة"

        Dim debitLine As SilaJournalEntryLineDraft = CreateLine("debit", "مصروف عمولة مندوب", amount, text, "مصروفات")
        ApplyBestAdvisorAccount(debitLine, New String() {"مصروف عمولة مندوب", "عمولة مندوب", "عمولات", "عمولة"}, New String() {"مصروف", "مصروفات"}, logContext)

        Dim creditLine As SilaJournalEntryLineDraft = CreateLine("credit", sourceText, amount, text, "نقدية")
        ApplyBestAdvisorAccount(creditLine, New String() {sourceText, "الخزينة", "مصرف"}, New String() {"خزينة", "مصرف", "بنك"}, logContext)

        explanation.AppendLine("القالب المقترح: مدين مصروف العمولة، دائن حساب الصرف أو المستحق.")
        draft.Lines.Add(debitLine)
        draft.Lines.Add(creditLine)
    End Sub

    ''' <summary>
    ''' Debits the supplier and credits the paying account, which defaults to the bank word here
    ''' instead of the treasury. For example, سداد مورد الأمل 500 من المصرف gives supplier الأمل,
    ''' source المصرف and amount 500.
    ''' </summary>
    Private Shared Sub BuildSupplierPaymentProposal(draft As SilaJournalEntryDraft,
                                                    text As String,
                                                    amount As Decimal,
                                                    explanation As StringBuilder,
                                                    logContext As SilaAiLogContext)
        Dim sourceText As String = ExtractSourceAccountText(text)
        If sourceText = "" Then sourceText = "مصرف"
        Dim supplierText As String = ExtractNamedParty(text, "مورد")
        If supplierText = "" Then supplierText = "مورد"

        Dim debitLine As SilaJournalEntryLineDraft = CreateLine("debit", supplierText, amount, text, "موردين")
        ApplyBestAdvisorAccount(debitLine, New String() {supplierText, "الموردين", "موردين", "مورد"}, New String() {"موردين", "الموردين"}, logContext)

        Dim creditLine As SilaJournalEntryLineDraft = CreateLine("credit", sourceText, amount, text, "نقدية")
        ApplyBestAdvisorAccount(creditLine, New String() {sourceText, "مصرف", "بنك", "الخزينة"}, New String() {"مصرف", "بنك", "خزينة"}, logContext)

        explanation.AppendLine("القالب المقترح لسداد مورد: مدين المورد، دائن المصرف أو الخزينة.")
        ' The bare supplier word means no name was given, so the explanation warns that the debit
        ' account must be chosen.
        If supplierText = "مورد" Then
            explanation.AppendLine("لم تحدد اسم المورد، سأطلب اختيار الحساب المدين.")
        End If

        draft.Lines.Add(debitLine)
        draft.Lines.Add(creditLine)
    End Sub

    ''' <summary>
    ''' Debits the receiving account, taken from the phrase after إلى, الى or في and defaulting to
    ''' the treasury, and credits the customer named after the customer word.
    ''' </summary>
    Private Shared Sub BuildCustomerCollectionProposal(draft As SilaJournalEntryDraft,
                                                      text As String,
                                                      amount As Decimal,
                                                      explanation As StringBuilder,
                                                      logContext As SilaAiLogContext)
        Dim destinationText As String = ExtractDestinationAccountText(text)
        If destinationText = "" Then destinationText = "الخزينة"
        Dim customerText As String = ExtractNamedParty(text, "عميل")
        If customerText = "" Then customerText = "عميل"

        Dim debitLine As SilaJournalEntryLineDraft = CreateLine("debit", destinationText, amount, text, "نقدية")
        ApplyBestAdvisorAccount(debitLine, New String() {destinationText, "الخزينة", "مصرف", "بنك"}, New String() {"خزينة", "مصرف", "بنك"}, logContext)

        Dim creditLine As SilaJournalEntryLineDraft = CreateLine("credit", customerText, amount, text, "عملاء")
        ApplyBestAdvisorAccount(creditLine, New String() {customerText, "العملاء", "عميل"}, New String() {"عملاء", "العملاء"}, logContext)

        explanation.AppendLine("القالب المقترح لتحصيل من عميل: مدين الخزينة/المصرف، دائن العميل.")
        If customerText = "عميل" Then
            explanation.AppendLine("لم تحدد اسم العميل، سأطلب اختيار الحساب الدائن.")
        End If

        draft.Lines.Add(debitLine)
        draft.Lines.Add(creditLine)
    End Sub

    ''' <summary>
    ''' Debits the employee custody account and credits the paying account, which defaults to the
    ''' treasury; custody wording and the employees group guide the debit search.
    ''' </summary>
    Private Shared Sub BuildEmployeeAdvanceProposal(draft As SilaJournalEntryDraft,
                                                   text As String,
                                                   amount As Decimal,
                                                   explanation As StringBuilder,
                                                   logContext As SilaAiLogContext)
        Dim sourceText As String = ExtractSourceAccountText(text)
        If sourceText = "" Then sourceText = "الخزينة"

        Dim debitLine As SilaJournalEntryLineDraft = CreateLine("debit", "عهدة موظف", amount, text, "موظفين")
        ApplyBestAdvisorAccount(debitLine, New String() {"عهدة موظف", "عهد موظفين", "عهدة", "الموظفين"}, New String() {"موظفين", "عهد"}, logContext)

        Dim creditLine As SilaJournalEntryLineDraft = CreateLine("credit", sourceText, amount, text, "نقدية")
        ApplyBestAdvisorAccount(creditLine, New String() {sourceText, "الخزينة", "مصرف"}, New String() {"خزينة", "مصرف", "بنك"}, logContext)

        explanation.AppendLine("القالب المقترح للعهدة: مدين عهدة الموظف، دائن حساب الصرف.")
        draft.Lines.Add(debitLine)
        draft.Lines.Add(creditLine)
    End Sub

    ''' <summary>
    ''' Debits the receiving account and credits a revenue account named from the text. For example,
    ''' إيراد إيجار 200 في المصرف gives credit إيراد إيجار, debit المصرف and amount 200.
    ''' </summary>
    Private Shared Sub BuildCashRevenueProposal(draft As SilaJournalEntryDraft,
                                                text As String,
                                                amount As Decimal,
                                                explanation As StringBuilder,
                                                logContext As SilaAiLogContext)
        Dim destinationText As String = ExtractDestinationAccountText(text)
        If destinationText = "" Then destinationText = "الخزينة"
        Dim revenueText As String = ExtractRevenueAccountText(text)
        If revenueText = "" Then revenueText = "إيراد"

        Dim debitLine As SilaJournalEntryLineDraft = CreateLine("debit", destinationText, amount, text, "نقدية")
        ApplyBestAdvisorAccount(debitLine, New String() {destinationText, "الخزينة", "مصرف", "بنك"}, New String() {"خزينة", "مصرف", "بنك"}, logContext)

        Dim creditLine As SilaJournalEntryLineDraft = CreateLine("credit", revenueText, amount, text, "إيرادات")
        ApplyBestAdvisorAccount(creditLine, New String() {revenueText, "إيراد", "ايراد", "الإيرادات"}, New String() {"ايراد", "إيراد", "إيرادات"}, logContext)

        explanation.AppendLine("القالب المقترح للإيراد النقدي: مدين الخزينة/المصرف، دائن الإيراد.")
        draft.Lines.Add(debitLine)
        draft.Lines.Add(creditLine)
    End Sub

    ''' <summary>
    ''' Reads a from X to Y phrase, crediting X and debiting Y. Placeholder names are used when the
    ''' phrase is absent. No group terms are passed, so only the names decide the match.
    ''' </summary>
    Private Shared Sub BuildSettlementProposal(draft As SilaJournalEntryDraft,
                                               text As String,
                                               amount As Decimal,
                                               explanation As StringBuilder,
                                               logContext As SilaAiLogContext)
        Dim debitText As String = ""
        Dim creditText As String = ""
        ExtractTransferParties(text, debitText, creditText)
        If debitText = "" Then debitText = "الحساب المدين"
        If creditText = "" Then creditText = "الحساب الدائن"

        Dim debitLine As SilaJournalEntryLineDraft = CreateLine("debit", debitText, amount, text, "")
        ApplyBestAdvisorAccount(debitLine, New String() {debitText}, Array.Empty(Of String)(), logContext)

        Dim creditLine As SilaJournalEntryLineDraft = CreateLine("credit", creditText, amount, text, "")
        ApplyBestAdvisorAccount(creditLine, New String() {creditText}, Array.Empty(Of String)(), logContext)

        explanation.AppendLine("القالب المقترح للتسوية: مدين الحساب المستفيد، دائن الحساب المحوّل منه.")
        draft.Lines.Add(debitLine)
        draft.Lines.Add(creditLine)
    End Sub

    ''' <summary>
    ''' Debits a depreciation expense account and credits an accumulated depreciation account, both
    ''' named after the asset, with the same amount. The note is rewritten to name the asset, and
    ''' the search falls back to generic depreciation names with and without the hamza.
    ''' </summary>
    Private Shared Sub BuildDepreciationProposal(draft As SilaJournalEntryDraft,
                                                 text As String,
                                                 amount As Decimal,
                                                 explanation As StringBuilder,
                                                 logContext As SilaAiLogContext)
        Dim assetText As String = ExtractAssetAccountText(text)
        If assetText = "" Then assetText = "الأصل"
        draft.Note = "قيد إهلاك " & assetText

        Dim depreciationExpenseText As String = "مصروف إهلاك " & assetText
        Dim accumulatedDepreciationText As String = "مجمع إهلاك " & assetText

        Dim expenseLine As SilaJournalEntryLineDraft = CreateLine("debit", depreciationExpenseText, amount, draft.Note, "مصروفات")
        ApplyBestAdvisorAccount(expenseLine, New String() {
            depreciationExpenseText,
            "مصروف اهلاك " & assetText,
            "مصروف إهلاك",
            "مصروف اهلاك",
            "إهلاك",
            "اهلاك"
        }, New String() {"مصروفات", "مصروف"}, logContext)

        Dim accumulatedLine As SilaJournalEntryLineDraft = CreateLine("credit", accumulatedDepreciationText, amount, draft.Note, "أصول")
        ApplyBestAdvisorAccount(accumulatedLine, New String() {
            accumulatedDepreciationText,
            "مجمع اهلاك " & assetText,
            "مجمع إهلاك",
            "مجمع اهلاك",
            "مخصص إهلاك",
            "مخصص اهلاك"
        }, New String() {"أصول", "اصول", "مجمع", "إهلاك", "اهلاك"}, logContext)

        explanation.AppendLine("القالب المقترح للإهلاك: مدين مصروف الإهلاك، دائن مجمع الإهلاك.")
        If amount <= 0D Then
            explanation.AppendLine("لم تذكر قيمة الإهلاك، سأطلبها قبل الحفظ.")
        End If
        explanation.AppendLine("إذا لم توجد حسابات الإهلاك، سأقترح إنشاء الحساب المناسب بعد اختيار الحساب الأب وبموافقتك.")

        draft.Lines.Add(expenseLine)
        draft.Lines.Add(accumulatedLine)
    End Sub

    ''' <summary>
    ''' Debits the asset and credits the payment account. The asset line is flagged
    ''' PreferCreateAccount and is not searched in the chart. The payment account comes from a from
    ''' phrase, then a to phrase, then bank or cash words, and otherwise becomes a placeholder
    ''' flagged as missing.
    ''' </summary>
    Private Shared Sub BuildAssetPurchaseProposal(draft As SilaJournalEntryDraft,
                                                  text As String,
                                                  amount As Decimal,
                                                  explanation As StringBuilder,
                                                  logContext As SilaAiLogContext)
        Dim assetText As String = ExtractAssetAccountText(text)
        If assetText = "" Then assetText = "أصل جديد"
        Dim paymentText As String = ExtractSourceAccountText(text)
        If paymentText = "" Then
            paymentText = ExtractDestinationAccountText(text)
        End If
        Dim paymentAccountMissing As Boolean = False
        If paymentText = "" Then
            Dim normalizedText As String = VelratoCanonicalTerms.NormalizeArabic(text)
            If ContainsAny(normalizedText, New String() {"مصرف", "بنك"}) Then
                paymentText = "مصرف"
            ElseIf ContainsAny(normalizedText, New String() {"نقد", "الخزينة", "خزينة"}) Then
                paymentText = "الخزينة"
            Else
                paymentText = "حساب السداد أو المورد"
                paymentAccountMissing = True
            End If
        End If

        draft.Note = "شراء " & assetText
        Dim assetLine As SilaJournalEntryLineDraft = CreateLine("debit", assetText, amount, draft.Note, "أصول")
        assetLine.PreferCreateAccount = True

        Dim paymentLine As SilaJournalEntryLineDraft = CreateLine("credit", paymentText, amount, draft.Note, "نقدية")
        ApplyBestAdvisorAccount(paymentLine, New String() {paymentText, "الخزينة", "مصرف", "بنك"}, New String() {"خزينة", "مصرف", "بنك", "نقدية"}, logContext)

        explanation.AppendLine("القالب المقترح لشراء أصل: مدين حساب الأصل، ودائن حساب السداد أو المورد.")
        If amount <= 0D Then
            explanation.AppendLine("لم تذكر قيمة الأصل، سأطلبها قبل الحفظ.")
        End If
        If paymentAccountMissing Then
            explanation.AppendLine("لم تذكر طريقة السداد أو حساب المورد، لذلك سأطلب الحساب الدائن قبل الحفظ.")
        End If
        draft.Lines.Add(assetLine)
        draft.Lines.Add(paymentLine)
    End Sub

    ''' <summary>
    ''' Renders a heading with the title, the explanation, a numbered list of the draft lines, and a
    ''' missing-amount notice when needed. The result is trimmed, so an empty explanation leaves no
    ''' trailing blank lines.
    ''' </summary>
    Private Shared Function BuildAdviceText(title As String,
                                            explanation As String,
                                            amount As Decimal,
                                            employeeCount As Integer,
                                            draft As SilaJournalEntryDraft) As String
        Dim result As New StringBuilder()
        result.AppendLine("طلبك يبدو: " & title)
        result.AppendLine()
        result.Append(If(explanation, "").Trim())

        If draft IsNot Nothing AndAlso draft.Lines IsNot Nothing AndAlso draft.Lines.Count > 0 Then
            result.AppendLine()
            result.AppendLine()
            result.AppendLine("الاقتراح:")

            ' At most 20 lines are listed; for example, a 25-line payroll draft shows 20 lines and
            ' then a note that 5 more exist.
            Dim maxLines As Integer = Math.Min(draft.Lines.Count, 20)
            For index As Integer = 0 To maxLines - 1
                Dim line As SilaJournalEntryLineDraft = draft.Lines(index)
                Dim sideText As String = If(String.Equals(line.Side, "debit", StringComparison.OrdinalIgnoreCase), "مدين", "دائن")
                ' A resolved line shows its account number and name, while an unresolved line
                ' shows the free text from the request.
                Dim accountText As String = If(line.AccountId > 0, line.AccountCode & " - " & line.AccountName, line.AccountText)
                Dim amountText As String = If(line.Amount > 0D, " | " & line.Amount.ToString("0.000", CultureInfo.InvariantCulture), "")
                result.AppendLine((index + 1).ToString(CultureInfo.InvariantCulture) & ". " & sideText & ": " & accountText & amountText)
            Next
            If draft.Lines.Count > maxLines Then
                result.AppendLine("... و " & (draft.Lines.Count - maxLines).ToString(CultureInfo.InvariantCulture) & " سطور أخرى.")
            End If
        End If

        ' The notice appears only when the text gave no amount and every line amount is also zero,
        ' so payroll drafts with amount 0 but positive lines do not show it.
        If amount <= 0D AndAlso Not DraftHasPositiveAmounts(draft) Then
            result.AppendLine()
            result.AppendLine("لا يوجد مبلغ واضح في الطلب؛ سأطلبه قبل الحفظ.")
        End If
        Return result.ToString().Trim()
    End Function

    ''' <summary>
    ''' True as soon as any non-null line has a positive amount. A null draft or line list counts as
    ''' having none.
    ''' </summary>
    Private Shared Function DraftHasPositiveAmounts(draft As SilaJournalEntryDraft) As Boolean
        If draft Is Nothing OrElse draft.Lines Is Nothing Then Return False
        For Each line As SilaJournalEntryLineDraft In draft.Lines
            If line IsNot Nothing AndAlso line.Amount > 0D Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Builds a case-insensitive dictionary that currently holds only employee_count, taken from
    ''' the accounts that match employee or salary hierarchy words.
    ''' </summary>
    Private Shared Function LoadChartContext(logContext As SilaAiLogContext) As Dictionary(Of String, Object)
        Dim result As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Dim employeeCount As Integer = CountAccountsByHierarchy(New String() {"موظف", "موظفين", "الموظفين", "رواتب", "مرتبات"}, logContext)
        result("employee_count") = employeeCount
        Return result
    End Function

    ''' <summary>
    ''' Counts visible, non-deleted leaf accounts whose name, number or any of five hierarchy levels
    ''' contains any of the terms. It returns 0 when no terms remain after cleaning, when no row
    ''' comes back, or when the query fails.
    ''' </summary>
    Private Shared Function CountAccountsByHierarchy(keywords As IEnumerable(Of String),
                                                     logContext As SilaAiLogContext) As Integer
        Dim terms As List(Of String) = CleanTerms(keywords)
        If terms.Count = 0 Then Return 0

        Dim sql As New StringBuilder()
        Dim baseDeleteExpr As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "t", "Del")
        Dim childDeleteExpr As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "child", "Del")
        Dim leafJoinCondition As String = "child.TreeParentID=t.TreeID"
        If childDeleteExpr <> "1 = 1" Then
            leafJoinCondition &= " AND " & childDeleteExpr
        End If
        sql.AppendLine("SELECT COUNT(*) AS Cnt")
        sql.AppendLine("FROM TblTree t WITH (NOLOCK)")
        sql.AppendLine("LEFT JOIN ViewTree v WITH (NOLOCK) ON v.TreeID = t.TreeID")
        sql.AppendLine("WHERE " & baseDeleteExpr)
        sql.AppendLine("  AND NOT EXISTS (SELECT 1 FROM TblTree child WITH (NOLOCK) WHERE " & leafJoinCondition & ")")
        Dim visibilityCondition As String = SilaPermissionService.BuildCurrentTreeVisibilityCondition("t", logContext)
        If visibilityCondition <> "" Then
            sql.AppendLine("  AND " & visibilityCondition)
        End If
        sql.AppendLine("  AND (" & BuildHierarchyPredicate(terms, "k") & ")")

        Dim parameters As New List(Of SqlParameter)
        ' Each term becomes an @k parameter wrapped in % wildcards for LIKE, and its index must
        ' match the names BuildHierarchyPredicate generated with prefix k.
        For index As Integer = 0 To terms.Count - 1
            parameters.Add(New SqlParameter("@k" & index.ToString(CultureInfo.InvariantCulture), SqlDbType.NVarChar, 100) With {
                .Value = "%" & terms(index) & "%"
            })
        Next
        Try
            Dim table As DataTable = SilaSqlExecutor.ExecuteLookup(sql.ToString(), parameters, logContext)
            If table.Rows.Count = 0 Then Return 0
            Return Convert.ToInt32(table.Rows(0)("Cnt"), CultureInfo.InvariantCulture)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Binds the line to the top candidate only when the choice is clear: either there is a single
    ''' candidate, or the best scores at least 92 and leads the second by 20. Otherwise the line
    ''' keeps its free text for the user to resolve.
    ''' </summary>
    Private Shared Sub ApplyBestAdvisorAccount(line As SilaJournalEntryLineDraft,
                                               terms As IEnumerable(Of String),
                                               groupTerms As IEnumerable(Of String),
                                               logContext As SilaAiLogContext)
        If line Is Nothing Then Return

        Dim candidates As List(Of VelratoAdvisorAccountCandidate) = FindAdvisorAccounts(terms, groupTerms, logContext)
        If candidates.Count = 0 Then Return

        Dim selected As VelratoAdvisorAccountCandidate = candidates(0)
        Dim secondScore As Decimal = If(candidates.Count > 1, candidates(1).Score, 0D)
        If candidates.Count = 1 OrElse (selected.Score >= 92D AndAlso (selected.Score - secondScore) >= 20D) Then
            line.AccountId = selected.TreeId
            line.AccountCode = selected.TreeNum
            line.AccountName = selected.TreeName
            line.AccountParentName = selected.TreeName3
            line.AccountText = selected.TreeName
        End If
    End Sub

    ''' <summary>
    ''' SQL narrows the search to at most 300 visible, non-deleted, named leaf accounts, ordered by
    ''' number, that contain any search or group term. These are scored in memory, sorted by score
    ''' descending and then by name, and cut to 20. A query failure returns the candidates scored
    ''' before it.
    ''' </summary>
    Private Shared Function FindAdvisorAccounts(terms As IEnumerable(Of String),
                                                groupTerms As IEnumerable(Of String),
                                                logContext As SilaAiLogContext) As List(Of VelratoAdvisorAccountCandidate)
        Dim searchTerms As List(Of String) = CleanTerms(terms)
        Dim hierarchyTerms As List(Of String) = CleanTerms(groupTerms)
        Dim allTerms As New List(Of String)(searchTerms)
        allTerms.AddRange(hierarchyTerms)
        If allTerms.Count = 0 Then Return New List(Of VelratoAdvisorAccountCandidate)

        Dim sql As New StringBuilder()
        Dim baseDeleteExpr As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "t", "Del")
        Dim childDeleteExpr As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "child", "Del")
        Dim leafJoinCondition As String = "child.TreeParentID=t.TreeID"
        If childDeleteExpr <> "1 = 1" Then
            leafJoinCondition &= " AND " & childDeleteExpr
        End If
        sql.AppendLine("SELECT TOP 300 t.TreeID, t.TreeNum, t.TreeName,")
        sql.AppendLine("       ISNULL(v.TreeName_1,N'') AS TreeName_1, ISNULL(v.TreeName_2,N'') AS TreeName_2, ISNULL(v.TreeName_3,N'') AS TreeName_3,")
        sql.AppendLine("       ISNULL(v.TreeName_4,N'') AS TreeName_4, ISNULL(v.TreeName_5,N'') AS TreeName_5")
        sql.AppendLine("FROM TblTree t WITH (NOLOCK)")
        sql.AppendLine("LEFT JOIN ViewTree v WITH (NOLOCK) ON v.TreeID = t.TreeID")
        sql.AppendLine("WHERE " & baseDeleteExpr)
        sql.AppendLine("  AND ISNULL(t.TreeName,N'')<>N''")
        sql.AppendLine("  AND NOT EXISTS (SELECT 1 FROM TblTree child WITH (NOLOCK) WHERE " & leafJoinCondition & ")")
        Dim visibilityCondition As String = SilaPermissionService.BuildCurrentTreeVisibilityCondition("t", logContext)
        If visibilityCondition <> "" Then
            sql.AppendLine("  AND " & visibilityCondition)
        End If
        ' Both search and group terms widen the SQL filter, but only search terms shape the name
        ' score; group terms add the hierarchy bonus in ScoreCandidate.
        sql.AppendLine("  AND (" & BuildHierarchyPredicate(allTerms, "p") & ")")
        sql.AppendLine("ORDER BY t.TreeNum, t.TreeName")

        Dim parameters As New List(Of SqlParameter)
        For index As Integer = 0 To allTerms.Count - 1
            parameters.Add(New SqlParameter("@p" & index.ToString(CultureInfo.InvariantCulture), SqlDbType.NVarChar, 120) With {
                .Value = "%" & allTerms(index) & "%"
            })
        Next
        Dim candidates As New List(Of VelratoAdvisorAccountCandidate)
        Try
            Dim table As DataTable = SilaSqlExecutor.ExecuteLookup(sql.ToString(), parameters, logContext)
            For Each row As DataRow In table.Rows
                Dim candidate As New VelratoAdvisorAccountCandidate() With {
                    .TreeId = SafeRowInt(row, "TreeID"),
                    .TreeNum = SafeRowString(row, "TreeNum"),
                    .TreeName = SafeRowString(row, "TreeName"),
                    .TreeName3 = SafeRowString(row, "TreeName_3")
                }
                candidate.Score = ScoreCandidate(candidate, row, searchTerms, hierarchyTerms)
                ' Rows without a positive TreeID are dropped after scoring, so every returned
                ' candidate can be bound to a line.
                If candidate.TreeId > 0 Then candidates.Add(candidate)
            Next
        Catch
        End Try

        ' Ties in score are broken by name, case-insensitively, so the first candidate is
        ' deterministic for the same chart.
        candidates.Sort(Function(left, right)
                            Dim compare As Integer = right.Score.CompareTo(left.Score)
                            If compare <> 0 Then Return compare
                            Return String.Compare(left.TreeName, right.TreeName, StringComparison.OrdinalIgnoreCase)
                        End Function)
        If candidates.Count > 20 Then candidates.RemoveRange(20, candidates.Count - 20)
        Return candidates
    End Function

    ''' <summary>
    ''' The name score is the best of these: 100 for an exact name or number match, 90 for a name
    ''' prefix, 82 for containment, and the similarity score times 90. Each group term found in the
    ''' joined hierarchy levels then adds 12, so an exact name under a level containing two
    ''' overlapping group terms scores 124.
    ''' </summary>
    Private Shared Function ScoreCandidate(candidate As VelratoAdvisorAccountCandidate,
                                           row As DataRow,
                                           searchTerms As List(Of String),
                                           hierarchyTerms As List(Of String)) As Decimal
        Dim score As Decimal = 0D
        Dim normalizedName As String = NormalizeForMatch(candidate.TreeName)
        Dim normalizedCode As String = NormalizeForMatch(candidate.TreeNum)

        For Each term As String In searchTerms
            Dim normalizedTerm As String = NormalizeForMatch(term)
            If normalizedTerm = "" Then Continue For
            If normalizedName = normalizedTerm OrElse normalizedCode = normalizedTerm Then score = Math.Max(score, 100D)
            If normalizedName.StartsWith(normalizedTerm) Then score = Math.Max(score, 90D)
            If normalizedName.Contains(normalizedTerm) Then score = Math.Max(score, 82D)
            score = Math.Max(score, VelratoCanonicalTerms.SimilarityScore(normalizedTerm, normalizedName) * 90D)
        Next

        ' The five hierarchy levels are joined with spaces, so a group term can match within one
        ' level but also across a level boundary.
        Dim allLevels As String = NormalizeForMatch(
            SafeRowString(row, "TreeName_1") & " " &
            SafeRowString(row, "TreeName_2") & " " &
            SafeRowString(row, "TreeName_3") & " " &
            SafeRowString(row, "TreeName_4") & " " &
            SafeRowString(row, "TreeName_5"))
        For Each term As String In hierarchyTerms
            Dim normalizedTerm As String = NormalizeForMatch(term)
            If normalizedTerm <> "" AndAlso allLevels.Contains(normalizedTerm) Then score += 12D
        Next

        Return score
    End Function

    ''' <summary>
    ''' ORs one clause per term, each testing the parameter against the account name, the number as
    ''' text, and hierarchy levels 1 to 5. Both callers stop before calling it with no terms,
    ''' because an empty list would produce empty parentheses in the SQL.
    ''' </summary>
    Private Shared Function BuildHierarchyPredicate(terms As List(Of String),
                                                    parameterPrefix As String) As String
        Dim parts As New List(Of String)
        For index As Integer = 0 To terms.Count - 1
            Dim parameterName As String = "@" & parameterPrefix & index.ToString(CultureInfo.InvariantCulture)
            parts.Add(
                "(t.TreeName LIKE " & parameterName & " " &
                "OR CONVERT(NVARCHAR(100), t.TreeNum) LIKE " & parameterName & " " &
                "OR ISNULL(v.TreeName_1,N'') LIKE " & parameterName & " " &
                "OR ISNULL(v.TreeName_2,N'') LIKE " & parameterName & " " &
                "OR ISNULL(v.TreeName_3,N'') LIKE " & parameterName & " " &
                "OR ISNULL(v.TreeName_4,N'') LIKE " & parameterName & " " &
                "OR ISNULL(v.TreeName_5,N'') LIKE " & parameterName & ")")
        Next
        Return String.Join(" OR ", parts.ToArray())
    End Function

    ''' <summary>
    ''' Creates an unresolved line. Non-positive amounts become 0 and positive ones are rounded to 3
    ''' decimals, for example 12.34567 becomes 12.346; account text and group hint have their spaces
    ''' collapsed, and the note is cleaned.
    ''' </summary>
    Private Shared Function CreateLine(side As String,
                                       accountText As String,
                                       amount As Decimal,
                                       note As String,
                                       Optional groupHint As String = "") As SilaJournalEntryLineDraft
        Return New SilaJournalEntryLineDraft() With {
            .Side = side,
            .AccountText = NormalizeSpaces(accountText),
            .AccountGroupHint = NormalizeSpaces(groupHint),
            .Amount = If(amount > 0D, Math.Round(amount, 3), 0D),
            .Note = CleanNote(note)
        }
    End Function

    ''' <summary>
    ''' Checks run in a fixed order, and the first hit wins: depreciation before asset purchase,
    ''' salary before the other expenses, and the plain expense word last. For example, text with
    ''' both depreciation and car-purchase words yields depreciation.
    ''' </summary>
    Private Shared Function DetectTemplate(normalizedText As String) As String
        Dim text As String = If(normalizedText, "")

        If ContainsAny(text, New String() {"اهلاك", "إهلاك", "استهلاك"}) Then Return "depreciation"
        ' Debt write-off wording returns no template, so such text goes to the JSON path instead
        ' of a fixed template.
        If ContainsAny(text, New String() {"اعدم", "إعدام", "اعدام", "شطب", "اشطب"}) AndAlso
           ContainsAny(text, New String() {"دين", "ديون", "ديّن", "مديونية", "ذمم"}) Then
            Return ""
        End If

        If LooksLikeAssetPurchaseText(text) Then Return "asset_purchase"
        If ContainsAny(text, New String() {"مرتب", "مرتبات", "راتب", "رواتب"}) Then Return "salary"
        If ContainsAny(text, New String() {"كهرباء", "كهربا"}) Then Return "utility_expense"
        If ContainsAny(text, New String() {"عمولة", "مندوب"}) Then Return "commission"
        ' A supplier needs both a supplier word and a pay word, and a customer collection needs a
        ' collect or receive word, so naming the party alone does not pick these templates.
        If ContainsAny(text, New String() {"سداد مورد", "دفع مورد", "مورد"}) AndAlso ContainsAny(text, New String() {"سداد", "دفع", "صرف"}) Then Return "supplier_payment"
        If ContainsAny(text, New String() {"تحصيل", "قبض من عميل", "عميل"}) AndAlso ContainsAny(text, New String() {"تحصيل", "استلم", "استلام", "قبض"}) Then Return "customer_collection"
        If ContainsAny(text, New String() {"عهدة", "عهد"}) Then Return "employee_advance"
        If ContainsAny(text, New String() {"ايراد", "إيراد", "دخل"}) Then Return "cash_revenue"
        If ContainsAny(text, New String() {"تسوية", "تسويه"}) Then Return "settlement"
        If ContainsAny(text, New String() {"مصروف", "مصروفات"}) Then Return "cash_expense"
        Return ""
    End Function

    ''' <summary>
    ''' True only for explicit journal wording that is not report-like.
    ''' </summary>
    Private Shared Function IsAdvisorIntent(normalizedText As String) As Boolean
        Dim text As String = If(normalizedText, "")

        If Not HasExplicitJournalIntent(text) Then
            Return False
        End If

        If IsReportLikeRequest(text) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Report-like wording vetoes first, and any mention of the entry word then suffices. Record or
    ''' confirm verbs without that word count only when they come with an asset, expense, payment,
    ''' collection, settlement or debt word, or with asset-purchase wording.
    ''' </summary>
    Private Shared Function HasExplicitJournalIntent(normalizedText As String) As Boolean
        Dim text As String = If(normalizedText, "")

        If IsReportLikeRequest(text) Then Return False
        If text.Contains("قيد") OrElse text.Contains("قيود") Then Return True
        If text.Contains("القيد المناسب") OrElse text.Contains("قيد مناسب") Then Return True
        If text.Contains("اقترح") AndAlso text.Contains("قيد") Then Return True
        If ContainsAny(text, New String() {"حول", "حوّل", "تحويل"}) AndAlso text.Contains("قيد") Then Return True
        If ContainsAny(text, New String() {"اعمل", "أنشئ", "انشئ", "اكتب"}) AndAlso text.Contains("قيد") Then Return True
        If ContainsAny(text, New String() {"اثبت", "إثبت", "ثبت", "سجل العملية", "سجل العمليه"}) Then
            If ContainsAny(text, New String() {"اصل", "أصل", "اهلاك", "إهلاك", "مصروف", "سداد", "تحصيل", "تسوية", "تسويه", "دين", "ديون", "ديّن", "ذمم"}) OrElse
               LooksLikeAssetPurchaseText(text) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' True for a direct asset-purchase phrase, or for a buy or acquire verb together with a
    ''' vehicle, equipment, furniture, device, computer or building word.
    ''' </summary>
    Private Shared Function LooksLikeAssetPurchaseText(normalizedText As String) As Boolean
        Dim text As String = If(normalizedText, "")
        If ContainsAny(text, New String() {"شراء اصل", "شراء أصل", "اشتريت اصل", "اشتريت أصل", "اشترينا اصل", "اشترينا أصل", "اصل جديد", "أصل جديد"}) Then
            Return True
        End If
        If Not ContainsAny(text, New String() {"شراء", "اشتريت", "اشترينا", "اقتناء", "اقتنيت"}) Then
            Return False
        End If

        Return ContainsAny(text, New String() {"سيارة", "سياره", "مركبة", "مركبه", "مركبات", "سيارات", "معدات", "آلة", "اله", "آله", "اثاث", "أثاث", "جهاز", "اجهزة", "أجهزة", "كمبيوتر", "لابتوب", "مبنى", "مبني"})
    End Function

    ''' <summary>
    ''' True when a record or post verb appears together with an accounting word or any digit,
    ''' unless the text is empty or report-like.
    ''' </summary>
    Private Shared Function LooksLikeFlexibleJournalPosting(normalizedText As String) As Boolean
        Dim text As String = If(normalizedText, "")
        If text = "" OrElse IsReportLikeRequest(text) Then Return False

        Dim hasAction As Boolean = ContainsAny(text, New String() {
            "اثبت", "إثبت", "ثبت", "سجل", "سجلها", "سجل العملية", "سجل العمليه",
            "قيدها", "قيّدها", "رحلها", "رحّلها", "حولها", "حوّلها",
            "اعمل معالجة", "معالجة محاسبية", "معالجه محاسبيه"})
        Dim hasAccountingWord As Boolean = ContainsAny(text, New String() {
            "اصل", "أصل", "اهلاك", "إهلاك", "مصروف", "مصاريف", "ايراد", "إيراد",
            "مورد", "عميل", "خزينة", "الخزينة", "مصرف", "بنك", "سداد", "تحصيل",
            "عهدة", "مرتبات", "رواتب", "تسوية", "تسويه", "شراء", "اشترينا", "اشتريت",
            "دين", "ديون", "ديّن", "ذمم", "مديونية"})
        Dim hasAmount As Boolean = Regex.IsMatch(text, "\d")

        Return hasAction AndAlso (hasAccountingWord OrElse hasAmount)
    End Function

    ''' <summary>
    ''' Reports, statements, movements, balances, invoices, receipts, printing, reconciliation and
    ''' comparison words mark text as a report request, which every intent test rejects.
    ''' </summary>
    Private Shared Function IsReportLikeRequest(normalizedText As String) As Boolean
        Return ContainsAny(If(normalizedText, ""), New String() {
                           "تقرير", "كشف", "حركة", "ميزان", "فاتورة", "فواتير",
                           "ايصال", "إيصال", "اطبع", "طباعة", "مذكرة مطابقة", "قارن"})
    End Function

    ''' <summary>
    ''' True for text without explicit journal wording and without report, invoice or receipt words
    ''' that pairs a pay or collect verb with payroll, supplier, customer, treasury or bank wording.
    ''' It triggers TryProcessMessage's entry-or-receipt question.
    ''' </summary>
    Private Shared Function IsAmbiguousFinancialAction(normalizedText As String) As Boolean
        Dim text As String = If(normalizedText, "")

        If HasExplicitJournalIntent(text) Then Return False
        If ContainsAny(text, New String() {"تقرير", "كشف", "حركة", "فاتورة", "فواتير", "ايصال", "إيصال", "اطبع"}) Then Return False

        Return ContainsAny(text, New String() {"اصرف", "صرف", "سداد", "تحصيل"}) AndAlso
               ContainsAny(text, New String() {"مرتبات", "رواتب", "موظفين", "مورد", "عميل", "الخزينة", "مصرف", "بنك"})
    End Function

    ''' <summary>
    ''' Suggest or which-entry-fits wording marks the proposal as advice-only; that flag is passed
    ''' through to StartAdvisorDraft.
    ''' </summary>
    Private Shared Function IsAdviceOnly(normalizedText As String) As Boolean
        Dim text As String = If(normalizedText, "")
        Return text.Contains("اقترح") OrElse text.Contains("ما القيد المناسب") OrElse text.Contains("القيد المناسب")
    End Function

    ''' <summary>
    ''' Requires a current authenticated session that holds the BarQaidMaly permission; no session
    ''' means no permission.
    ''' </summary>
    Private Shared Function CanUseJournal(logContext As SilaAiLogContext) As Boolean
        Dim session As SilaTelegramAuthSession = Nothing
        If Not SilaPermissionService.TryGetCurrentSession(session, logContext) Then Return False
        Return SilaPermissionService.HasPermission(session, "BarQaidMaly")
    End Function

    ''' <summary>
    ''' Uses ordinal, case-sensitive substring search, so callers pass normalised text. Null text
    ''' counts as empty, and null entries in values are skipped.
    ''' </summary>
    Private Shared Function ContainsAny(text As String, values As IEnumerable(Of String)) As Boolean
        Dim source As String = If(text, "")
        If values Is Nothing Then Return False

        For Each value As String In values
            If value IsNot Nothing AndAlso source.Contains(value) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Takes the last number in the text after converting Arabic and Persian digits. For example,
    ''' قيد 2 ... 300 gives 300, and 1,500 gives 1500 after the comma is removed. Digits inside
    ''' Latin tokens such as A12 are ignored. With no digits, the number words are parsed instead.
    ''' </summary>
    Private Shared Function ExtractAmount(text As String) As Decimal
        Dim normalized As String = NormalizeDigits(If(text, ""))
        Dim matches As MatchCollection = Regex.Matches(normalized, "(?<![A-Za-z0-9])\d+(?:[,.]\d+)?")
        If matches.Count > 0 Then
            Dim rawAmount As String = matches(matches.Count - 1).Value.Replace(",", "")
            Dim numericAmount As Decimal = 0D
            If Decimal.TryParse(rawAmount, NumberStyles.Any, CultureInfo.InvariantCulture, numericAmount) Then
                Return numericAmount
            End If
        End If

        Return ParseArabicNumberWords(normalized)
    End Function

    ''' <summary>
    ''' Adds unit and tens words into the current value, multiplies it by 100 on a hundred word, and
    ''' moves it into the total times 1000 on a thousand word. For example, خمسة مئة gives 500,
    ''' ثلاثة آلاف gives 3000, a bare thousand word gives 1000, and عشرين و خمسة gives 25. Returns 0
    ''' when no number word is found.
    ''' </summary>
    Private Shared Function ParseArabicNumberWords(text As String) As Decimal
        Dim normalized As String = VelratoCanonicalTerms.NormalizeArabic(If(text, "")).ToLowerInvariant()
        ' Compound five-hundred spellings are split into two tokens so that the loop can multiply
        ' them.
        normalized = normalized.Replace("خمسمائة", "خمسة مئة").Replace("خمسماية", "خمسة مئة").Replace("الف", "ألف")

        Dim parts() As String = Regex.Split(normalized, "\s+")
        Dim total As Decimal = 0D
        Dim current As Decimal = 0D
        Dim hasNumber As Boolean = False

        For Each part As String In parts
            Dim value As Decimal = WordNumberValue(part)
            If value > 0D Then
                current += value
                hasNumber = True
            ElseIf part = "مئة" OrElse part = "ميه" OrElse part = "مائة" Then
                If current = 0D Then current = 1D
                current *= 100D
                hasNumber = True
            ElseIf part = "ألف" OrElse part = "الاف" OrElse part = "آلاف" OrElse part = "الف" Then
                If current = 0D Then current = 1D
                total += current * 1000D
                current = 0D
                hasNumber = True
            End If
        Next

        If Not hasNumber Then Return 0D
        Return total + current
    End Function

    ''' <summary>
    ''' Maps the units 1 to 10 and the tens 20 to 90 in common spellings; any other token, including
    ''' a connective, yields 0 and is ignored by the caller.
    ''' </summary>
    Private Shared Function WordNumberValue(token As String) As Decimal
        Select Case If(token, "").Trim()
            Case "واحد", "واحدة" : Return 1D
            Case "اثنين", "اثنان", "اتنين" : Return 2D
            Case "ثلاثة", "ثلاث" : Return 3D
            Case "أربعة", "اربعة", "اربع" : Return 4D
            Case "خمسة", "خمس" : Return 5D
            Case "ستة", "ست" : Return 6D
            Case "سبعة", "سبع" : Return 7D
            Case "ثمانية", "ثمان" : Return 8D
            Case "تسعة", "تسع" : Return 9D
            Case "عشرة", "عشر" : Return 10D
            Case "عشرين" : Return 20D
            Case "ثلاثين" : Return 30D
            Case "اربعين", "أربعين" : Return 40D
            Case "خمسين" : Return 50D
            Case "ستين" : Return 60D
            Case "سبعين" : Return 70D
            Case "ثمانين" : Return 80D
            Case "تسعين" : Return 90D
            Case Else : Return 0D
        End Select
    End Function

    ''' <summary>
    ''' Captures the lazy phrase after من, على or the credit words, up to a value word, a spaced
    ''' number or the end. For example, قيد مصروف كهرباء 300 من الخزينة الرئيسية gives الخزينة
    ''' الرئيسية. Returns an empty string when no such word is found.
    ''' </summary>
    Private Shared Function ExtractSourceAccountText(text As String) As String
        Dim match As Match = Regex.Match(NormalizeDigits(If(text, "")),
                                         "(?:من|على|دائن|الدائن)\s+(.+?)(?:\s+بقيمة|\s+قيمه|\s+قيمة|\s+\d|$)",
                                         RegexOptions.IgnoreCase)
        If Not match.Success Then Return ""
        Return CleanAccountPhrase(match.Groups(1).Value)
    End Function

    ''' <summary>
    ''' Works like ExtractSourceAccountText but keys on إلى, الى or في, giving the receiving
    ''' account.
    ''' </summary>
    Private Shared Function ExtractDestinationAccountText(text As String) As String
        Dim match As Match = Regex.Match(NormalizeDigits(If(text, "")),
                                         "(?:إلى|الى|في)\s+(.+?)(?:\s+بقيمة|\s+قيمه|\s+قيمة|\s+\d|$)",
                                         RegexOptions.IgnoreCase)
        If Not match.Success Then Return ""
        Return CleanAccountPhrase(match.Groups(1).Value)
    End Function

    ''' <summary>
    ''' Captures the words after the given party word, stopping at a from, to or in word, a value
    ''' word, a spaced number, or the end.
    ''' </summary>
    Private Shared Function ExtractNamedParty(text As String, partyWord As String) As String
        Dim match As Match = Regex.Match(NormalizeDigits(If(text, "")),
                                         partyWord & "\s+(.+?)(?:\s+من|\s+إلى|\s+الى|\s+في|\s+بقيمة|\s+\d|$)",
                                         RegexOptions.IgnoreCase)
        If Not match.Success Then Return ""
        Return CleanAccountPhrase(match.Groups(1).Value)
    End Function

    ''' <summary>
    ''' Keeps the expense word together with what follows. For example, قيد مصروف صيانة 300 gives
    ''' مصروف صيانة. Without a match it returns the bare expense word, which BuildExpenseProposal
    ''' treats as unnamed.
    ''' </summary>
    Private Shared Function ExtractExpenseAccountText(text As String) As String
        Dim match As Match = Regex.Match(NormalizeDigits(If(text, "")),
                                         "(مصروف(?:ات)?\s+.+?)(?:\s+من|\s+بقيمة|\s+قيمه|\s+\d|$)",
                                         RegexOptions.IgnoreCase)
        If match.Success Then Return CleanAccountPhrase(match.Groups(1).Value)
        Return "مصروف"
    End Function

    ''' <summary>
    ''' Returns the revenue word followed by the captured name, or the bare revenue word when
    ''' nothing follows it.
    ''' </summary>
    Private Shared Function ExtractRevenueAccountText(text As String) As String
        Dim match As Match = Regex.Match(NormalizeDigits(If(text, "")),
                                         "(?:إيراد|ايراد)\s+(.+?)(?:\s+في|\s+إلى|\s+الى|\s+بقيمة|\s+\d|$)",
                                         RegexOptions.IgnoreCase)
        If match.Success Then Return CleanAccountPhrase("إيراد " & match.Groups(1).Value)
        Return "إيراد"
    End Function

    ''' <summary>
    ''' Tries, in order: the words after an asset, depreciation or purchase word, unless the result
    ''' is generic; then the words after a car word; then a fixed car, building or equipment name.
    ''' For example, شراء سيارة نقل بقيمة 5000 gives سيارة نقل. Returns an empty string when nothing
    ''' matches.
    ''' </summary>
    Private Shared Function ExtractAssetAccountText(text As String) As String
        Dim normalizedText As String = NormalizeDigits(If(text, ""))
        Dim match As Match = Regex.Match(normalizedText,
                                         "(?:أصل|اصل|إهلاك|اهلاك|شراء)\s+(.+?)(?:\s+بقيمة|\s+قيمه|\s+قيمة|\s+نقد|\s+من|\s+\d|$)",
                                         RegexOptions.IgnoreCase)
        If match.Success Then
            Dim extracted As String = CleanAssetPhrase(match.Groups(1).Value)
            If Not IsGenericAssetName(extracted, normalizedText) Then Return extracted
        End If

        Dim vehicleTypeMatch As Match = Regex.Match(normalizedText,
                                                    "(?:سيارة|سياره)\s*(.+?)(?:\s+بقيمة|\s+قيمه|\s+قيمة|\s+\d|$)",
                                                    RegexOptions.IgnoreCase)
        If vehicleTypeMatch.Success Then
            Dim vehicleType As String = CleanAssetPhrase("سيارة " & vehicleTypeMatch.Groups(1).Value)
            If vehicleType <> "" Then Return vehicleType
        End If

        If ContainsAny(VelratoCanonicalTerms.NormalizeArabic(normalizedText), New String() {"سيارة", "سياره"}) Then Return "سيارة"
        If ContainsAny(VelratoCanonicalTerms.NormalizeArabic(normalizedText), New String() {"مبنى", "مبني"}) Then Return "مبنى"
        If ContainsAny(VelratoCanonicalTerms.NormalizeArabic(normalizedText), New String() {"معدات", "جهاز", "اجهزة", "أجهزة"}) Then Return "معدات"
        Return ""
    End Function

    ''' <summary>
    ''' Removes the new-asset adjectives, filler words such as type, model and demonstratives, and
    ''' the record verbs, and turns dots and commas into spaces before collapsing spaces.
    ''' </summary>
    Private Shared Function CleanAssetPhrase(value As String) As String
        Dim result As String = CleanAccountPhrase(value)
        result = result.Replace("جديدسيارة", "سيارة").Replace("جديد سيارة", "سيارة").Replace("جديده", " ").Replace("جديدة", " ").Replace("جديد", " ")
        result = Regex.Replace(result, "(?i)(^|\s)(نوع|موديل|هذا|هدا|هذه|هده|اثبت|ثبت|إثبت)(\s|$)", " ")
        result = result.Replace(".", " ").Replace("،", " ").Replace(",", " ")
        Return NormalizeSpaces(result)
    End Function

    ''' <summary>
    ''' A name is generic when it is empty, or when it is exactly car, equipment or new-asset and
    ''' the text also mentions transport, type, model or a car make, suggesting that a more specific
    ''' vehicle phrase is available.
    ''' </summary>
    Private Shared Function IsGenericAssetName(accountName As String, originalText As String) As Boolean
        Dim name As String = NormalizeSpaces(accountName)
        If name = "" Then Return True
        If Not String.Equals(name, "سيارة", StringComparison.OrdinalIgnoreCase) AndAlso
           Not String.Equals(name, "سياره", StringComparison.OrdinalIgnoreCase) AndAlso
           Not String.Equals(name, "معدات", StringComparison.OrdinalIgnoreCase) AndAlso
           Not String.Equals(name, "أصل جديد", StringComparison.OrdinalIgnoreCase) Then
            Return False
        End If
        Dim normalizedText As String = VelratoCanonicalTerms.NormalizeArabic(If(originalText, ""))
        Return normalizedText.Contains("نقل") OrElse
               normalizedText.Contains("نوع") OrElse
               normalizedText.Contains("تيوتا") OrElse
               normalizedText.Contains("موديل")
    End Function

    ''' <summary>
    ''' Returns the text from the first opening brace to the last closing brace. Empty text, text
    ''' starting with ERR:, or text without a brace pair gives an empty string; for example, note
    ''' {"a":1} end gives {"a":1}.
    ''' </summary>
    Private Shared Function ExtractJsonObject(rawText As String) As String
        Dim text As String = If(rawText, "").Trim()
        If text = "" OrElse text.StartsWith("ERR:", StringComparison.OrdinalIgnoreCase) Then Return ""

        Dim start As Integer = text.IndexOf("{"c)
        Dim ending As Integer = text.LastIndexOf("}"c)
        If start < 0 OrElse ending < start Then Return ""
        Return text.Substring(start, ending - start + 1)
    End Function

    ''' <summary>
    ''' Missing or JSON null tokens give an empty string; other tokens are converted to text with
    ''' spaces collapsed.
    ''' </summary>
    Private Shared Function ReadJsonString(token As Newtonsoft.Json.Linq.JToken) As String
        If token Is Nothing OrElse token.Type = Newtonsoft.Json.Linq.JTokenType.Null Then Return ""
        Return NormalizeSpaces(Convert.ToString(token, CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Returns an empty list unless the token is an array, and skips elements that read as blank.
    ''' </summary>
    Private Shared Function ReadStringArray(token As Newtonsoft.Json.Linq.JToken) As List(Of String)
        Dim result As New List(Of String)
        If token Is Nothing OrElse token.Type <> Newtonsoft.Json.Linq.JTokenType.Array Then Return result

        For Each child As Newtonsoft.Json.Linq.JToken In token.Children()
            Dim value As String = ReadJsonString(child)
            If value <> "" Then result.Add(value)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Reads only object elements of an array and keeps a line only when its cleaned account text
    ''' is non-empty; side, amount and note are checked later by the caller.
    ''' </summary>
    Private Shared Function ReadAiJournalLines(token As Newtonsoft.Json.Linq.JToken) As List(Of VelratoAiJournalLineProposal)
        Dim result As New List(Of VelratoAiJournalLineProposal)
        If token Is Nothing OrElse token.Type <> Newtonsoft.Json.Linq.JTokenType.Array Then Return result

        For Each child As Newtonsoft.Json.Linq.JToken In token.Children()
            If child Is Nothing OrElse child.Type <> Newtonsoft.Json.Linq.JTokenType.Object Then Continue For
            Dim item As Newtonsoft.Json.Linq.JObject = DirectCast(child, Newtonsoft.Json.Linq.JObject)
            Dim line As New VelratoAiJournalLineProposal() With {
                .Side = ReadJsonString(item("side")),
                .AccountText = CleanAccountPhrase(ReadJsonString(item("account_text"))),
                .AccountGroupHint = NormalizeSpaces(ReadJsonString(item("group_hint"))),
                .Amount = ReadJsonDecimal(item("amount")),
                .Note = CleanNote(ReadJsonString(item("note")))
            }
            If line.AccountText <> "" Then result.Add(line)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Accepts numbers or numeric strings with Arabic or Persian digits and thousands commas,
    ''' rounding to 3 decimals. For example, "1,250.5" gives 1250.5. Anything unparsable gives 0,
    ''' which the caller replaces with the text amount.
    ''' </summary>
    Private Shared Function ReadJsonDecimal(token As Newtonsoft.Json.Linq.JToken) As Decimal
        If token Is Nothing OrElse token.Type = Newtonsoft.Json.Linq.JTokenType.Null Then Return 0D

        Dim raw As String = NormalizeDigits(Convert.ToString(token, CultureInfo.InvariantCulture)).Trim()
        If raw = "" Then Return 0D

        raw = raw.Replace(",", "")
        Dim value As Decimal = 0D
        If Decimal.TryParse(raw, NumberStyles.Any, CultureInfo.InvariantCulture, value) Then
            Return Math.Round(value, 3)
        End If
        Return 0D
    End Function

    ''' <summary>
    ''' Maps English debit or credit, or any value containing the Arabic debit or credit words in
    ''' either spelling, to debit or credit; anything else returns an empty string, and that line is
    ''' dropped.
    ''' </summary>
    Private Shared Function NormalizeAiSide(value As String) As String
        Dim text As String = VelratoCanonicalTerms.NormalizeArabic(If(value, "")).ToLowerInvariant().Trim()
        If text = "debit" OrElse text.Contains("مدين") Then Return "debit"
        If text = "credit" OrElse text.Contains("دائن") OrElse text.Contains("داين") Then Return "credit"
        Return ""
    End Function

    ''' <summary>
    ''' Fewer than two lines fails with a message. A draft where no line has an amount passes as
    ''' waiting for one. Otherwise the totals must agree within 0.001; for example, debit 300
    ''' against credit 0 fails and reports both totals.
    ''' </summary>
    Private Shared Function DraftLooksBalancedOrAwaitingAmount(draft As SilaJournalEntryDraft,
                                                              ByRef message As String) As Boolean
        message = ""
        If draft Is Nothing OrElse draft.Lines Is Nothing OrElse draft.Lines.Count < 2 Then
            message = "لم أستطع بناء سطور قيد كافية."
            Return False
        End If

        Dim debitTotal As Decimal = 0D
        Dim creditTotal As Decimal = 0D
        Dim missingAny As Boolean = False
        For Each line As SilaJournalEntryLineDraft In draft.Lines
            If line Is Nothing Then Continue For
            If line.Amount <= 0D Then missingAny = True
            If String.Equals(line.Side, "debit", StringComparison.OrdinalIgnoreCase) Then debitTotal += line.Amount
            If String.Equals(line.Side, "credit", StringComparison.OrdinalIgnoreCase) Then creditTotal += line.Amount
        Next

        If missingAny AndAlso debitTotal = 0D AndAlso creditTotal = 0D Then Return True

        If Math.Abs(debitTotal - creditTotal) <= 0.001D Then Return True

        message = "اقتراح الذكاء الصناعي غير متوازن: إجمالي المدين " & debitTotal.ToString("0.000", CultureInfo.InvariantCulture) &
                  " وإجمالي الدائن " & creditTotal.ToString("0.000", CultureInfo.InvariantCulture) & "."
        Return False
    End Function

    ''' <summary>
    ''' Both outputs start empty and stay empty unless a from X to Y phrase is found.
    ''' </summary>
    Private Shared Sub ExtractTransferParties(text As String,
                                               ByRef debitText As String,
                                               ByRef creditText As String)
        debitText = ""
        creditText = ""

        Dim match As Match = Regex.Match(NormalizeDigits(If(text, "")),
                                         "من\s+(.+?)\s+(?:إلى|الى)\s+(.+?)(?:\s+بقيمة|\s+\d|$)",
                                         RegexOptions.IgnoreCase)
        If Not match.Success Then Return

        ' The from account is the side giving value, so it becomes the credit, and the to account
        ' becomes the debit.
        creditText = CleanAccountPhrase(match.Groups(1).Value)
        debitText = CleanAccountPhrase(match.Groups(2).Value)
    End Sub

    ''' <summary>
    ''' Removes account, entry, value and action filler words as whole words, because .NET word
    ''' boundaries treat Arabic letters as word characters, and drops standalone numbers. For
    ''' example, حساب الخزينة 300 gives الخزينة.
    ''' </summary>
    Private Shared Function CleanAccountPhrase(value As String) As String
        Dim result As String = NormalizeDigits(If(value, ""))
        result = Regex.Replace(result, "\b(حساب|الحساب|قيد|مالي|مالية|بقيمة|قيمة|قيمه|اصرف|صرف|سداد|تحصيل|اقترح)\b", " ", RegexOptions.IgnoreCase)
        result = Regex.Replace(result, "\b\d+(?:[,.]\d+)?\b", " ")
        Return NormalizeSpaces(result)
    End Function

    ''' <summary>
    ''' Collapses spaces, drops blank values, and removes case-insensitive duplicates while keeping
    ''' first-seen order, so SQL parameter indexes stay stable.
    ''' </summary>
    Private Shared Function CleanTerms(values As IEnumerable(Of String)) As List(Of String)
        Dim result As New List(Of String)
        If values Is Nothing Then Return result

        For Each value As String In values
            Dim cleaned As String = NormalizeSpaces(value)
            If cleaned = "" Then Continue For
            If Not result.Exists(Function(item) String.Equals(item, cleaned, StringComparison.OrdinalIgnoreCase)) Then
                result.Add(cleaned)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Matching compares NormalizeArabic output in invariant lower case with outer spaces trimmed,
    ''' so candidate names and search terms are normalised the same way.
    ''' </summary>
    Private Shared Function NormalizeForMatch(value As String) As String
        Return VelratoCanonicalTerms.NormalizeArabic(If(value, "")).ToLowerInvariant().Trim()
    End Function

    ''' <summary>
    ''' Replaces each Arabic-Indic and Persian digit with the ASCII digit of the same index, so that
    ''' ٣٠٠ becomes 300 before any regex runs.
    ''' </summary>
    Private Shared Function NormalizeDigits(value As String) As String
        Dim result As String = If(value, "")
        Dim arabicDigits As String = "٠١٢٣٤٥٦٧٨٩"
        Dim persianDigits As String = "۰۱۲۳۴۵۶۷۸۹"
        For index As Integer = 0 To 9
            result = result.Replace(arabicDigits(index), ChrW(48 + index))
            result = result.Replace(persianDigits(index), ChrW(48 + index))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Commas and apostrophes become spaces before spaces are collapsed, so notes carry neither
    ''' character.
    ''' </summary>
    Private Shared Function CleanNote(text As String) As String
        Return NormalizeSpaces(If(text, "").Replace(",", " ").Replace("'", " ").Trim())
    End Function

    ''' <summary>
    ''' Null becomes an empty string, and every run of whitespace becomes one space.
    ''' </summary>
    Private Shared Function NormalizeSpaces(value As String) As String
        Return Regex.Replace(If(value, "").Trim(), "\s+", " ").Trim()
    End Function

    ''' <summary>
    ''' Always formats with three decimals and a dot, whatever the current culture.
    ''' </summary>
    Private Shared Function FormatMoney(value As Decimal) As String
        Return value.ToString("0.000", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' A missing column, DBNull or unconvertible value gives 0, which callers treat as no account.
    ''' </summary>
    Private Shared Function SafeRowInt(row As DataRow, columnName As String) As Integer
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then Return 0
        Try
            Return Convert.ToInt32(row(columnName), CultureInfo.InvariantCulture)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' A missing column or DBNull gives an empty string; other values are converted with the
    ''' invariant culture and trimmed.
    ''' </summary>
    Private Shared Function SafeRowString(row As DataRow, columnName As String) As String
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then Return ""
        Return Convert.ToString(row(columnName), CultureInfo.InvariantCulture).Trim()
    End Function

    ''' <summary>
    ''' A missing column, DBNull or unconvertible value gives 0, which the payroll loader treats as
    ''' no salary.
    ''' </summary>
    Private Shared Function SafeRowDecimal(row As DataRow, columnName As String) As Decimal
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then Return 0D
        Try
            Return Convert.ToDecimal(row(columnName), CultureInfo.InvariantCulture)
        Catch
            Return 0D
        End Try
    End Function

End Class
