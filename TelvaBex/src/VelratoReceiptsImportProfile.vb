' Imports one receipt or payment voucher per spreadsheet row: FormType 9 is handled as a payment
' (party debit, cash credit) and any other value as a receipt (cash debit, party credit). Columns
' and sniffer roles map the sheet, ValidateRow checks each row's own values, and ResolveLookups
' resolves the party, cash, currency, cost center and project against the database. ResolveLookups
' also proposes new party accounts and applies the account-nature, project and ceiling rules. The
' IDs and values it stores in each row's ResolvedIds and Parsed are what Save later reads. Save
' repeats the account checks inside one serializable transaction, creates the approved accounts,
' writes every receipt, and commits all of them or none.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' استيراد إيصالات القبض والدفع (النوع 9 = دفع): سطر لكل إيصال.
''' </summary>
Friend NotInheritable Class VelratoReceiptsImportProfile
    Inherits SilaImportProfile

    ''' <summary>
    ''' Holds the form type, default accounts, permissions and flags that pick the voucher direction
    ''' and the fallbacks used throughout; the constructor rejects Nothing so every member can use
    ''' it without checks.
    ''' </summary>
    Private ReadOnly _settings As VelratoReceiptImportSettings

    Public Sub New(settings As VelratoReceiptImportSettings)
        If settings Is Nothing Then Throw New ArgumentNullException(NameOf(settings))
        _settings = settings
    End Sub

    ''' <summary>
    ''' Filled only after a successful commit with (EsalID, DocumentNo, account text, amount) per
    ''' saved receipt; a failed save leaves the previous contents untouched.
    ''' </summary>
    Public ReadOnly Property SavedReceipts As New List(Of Tuple(Of Integer, String, String, Decimal))

    Public Overrides ReadOnly Property Key As String
        Get
            ' The form type number is appended, so FormType 9 gives "Receipts9" and receipt and
            ' payment profiles get distinct keys.
            Return "Receipts" & _settings.FormType.ToString(CultureInfo.InvariantCulture)
        End Get
    End Property

    Public Overrides ReadOnly Property Title As String
        Get
            Return If(_settings.FormType = 9, "إيصالات الدفع", "إيصالات القبض")
        End Get
    End Property

    ''' <summary>
    ''' Built once per type and shared by all instances whatever their FormType, so the column set
    ''' must not depend on settings.
    ''' </summary>
    Private Shared ReadOnly ColumnList As IList(Of VelratoImportColumnDefinition) = BuildColumnList()

    Private Shared Function BuildColumnList() As IList(Of VelratoImportColumnDefinition)
        Dim list As New List(Of VelratoImportColumnDefinition)
        ' Each definition pairs a field key, used by HasValue/GetText/GetDecimal below, with a
        ' display header and type; of these definitions only Amount passes True as the fourth
        ' argument.
        list.Add(New VelratoImportColumnDefinition("DocumentDate", "التاريخ", SilaImportColumnType.Date, False, "تاريخ الإيصال", "Date") With {.Width = 100})
        list.Add(New VelratoImportColumnDefinition("DocumentNo", "رقم الإيصال", SilaImportColumnType.Text, False, "رقم المستند", "Receipt No") With {.Width = 100})
        ' الحساب يُحدد برقمه أو باسمه: عمود «الحساب» وعمود «اسم الحساب»؛
        ' والحساب الرئيسي (عمود اختياري) يضبط مكان الحساب الجديد في الدليل.
        list.Add(New VelratoImportColumnDefinition("Account", "الحساب", SilaImportColumnType.Text, False,
                                                "العميل", "المورد", "اسم العميل", "اسم المورد", "رقم الحساب", "Customer", "Supplier", "Account") With {.Width = 220, .Lookup = "Account"})
        ' Shares the "Account" lookup with the Account column; ResolveParty reads both, and a name
        ' in this column is what allows a missing account to be proposed for creation.
        list.Add(New VelratoImportColumnDefinition("AccountName", "اسم الحساب", SilaImportColumnType.Text, False,
                                                "Account Name") With {.Width = 180, .Lookup = "Account"})
        ' Only Amount and Discount are flagged SummarySum, the two numeric totals of the sheet.
        list.Add(New VelratoImportColumnDefinition("Amount", "المبلغ", SilaImportColumnType.Decimal, True, "القيمة", "Amount") With {.SummarySum = True})
        list.Add(New VelratoImportColumnDefinition("Discount", "الخصم", SilaImportColumnType.Decimal, False, "Discount") With {.SummarySum = True})
        list.Add(New VelratoImportColumnDefinition("Note", "البيان", SilaImportColumnType.Text, False, "الشرح", "ملاحظات", "Description") With {.Width = 220})
        ' Optional; when it is empty, ResolveCash falls back to the default cash account from
        ' settings.
        list.Add(New VelratoImportColumnDefinition("CashAccount", "الخزينة", SilaImportColumnType.Text, False,
                                                "الصندوق", "المصرف", "البنك", "الخزينة/المصرف", "Cash", "Bank") With {.Width = 160, .Lookup = "CashAccount"})
        list.Add(New VelratoImportColumnDefinition("CostCenter", "مركز التكلفة", SilaImportColumnType.Text, False, "Cost Center", "TreeCost") With {.Lookup = "CostCenter"})
        list.Add(New VelratoImportColumnDefinition("Project", "المشروع", SilaImportColumnType.Text, False, "Project") With {.Lookup = "Project"})
        list.Add(New VelratoImportColumnDefinition("ProjectItem", "بند المشروع", SilaImportColumnType.Text, False, "البند", "Project Item") With {.Lookup = "ProjectItem"})
        list.Add(New VelratoImportColumnDefinition("CurrName", "العملة", SilaImportColumnType.Text, False, "Currency") With {.Width = 90, .Lookup = "Currency"})
        ' Optional explicit rate; when absent or zero, ResolveReferences uses 1 for the default
        ' currency or the currency card's rate.
        list.Add(New VelratoImportColumnDefinition("CurrSarf", "سعر الصرف", SilaImportColumnType.Decimal, False, "Rate", "Exchange Rate") With {.Width = 90})
        ' الحساب الرئيسي: مكان تتفرع منه الحسابات الجديدة.
        list.Add(New VelratoImportColumnDefinition("ParentAccount", "الحساب الرئيسي", SilaImportColumnType.Text, False, "الحساب الأب", "Parent Account") With {.Width = 180, .Lookup = "ParentAccount"})
        ' Registers serial-number headers as an ignored column.
        list.Add(VelratoImportColumnDefinition.IgnoredColumn("RowSerial", "ت.م", "م", "#", "Seq"))
        Return list
    End Function

    Public Overrides ReadOnly Property Columns As IList(Of VelratoImportColumnDefinition)
        Get
            Return ColumnList
        End Get
    End Property

    ''' <summary>
    ''' Column detection for headerless data is delegated to the shared sniffer, mapping its
    ''' account, amount, date and text roles to this profile's field keys.
    ''' </summary>
    Public Overrides Function SniffColumns(cells As IList(Of String())) As IDictionary(Of Integer, String)
        Return SilaImportColumnSniffer.Sniff(cells, New SilaImportColumnSniffer.Roles() With {
            .AccountField = "Account",
            .AmountField = "Amount",
            .DateField = "DocumentDate",
            .TextField = "Note"})
    End Function

    ''' <summary>
    ''' إيصالات القبض: الطرف دائن والخزينة مدينة.
    ''' إيصالات الدفع: الطرف مدين والخزينة دائنة.
    ''' </summary>
    Private ReadOnly Property PartyIsCredit As Boolean
        Get
            ' Any form type other than 9 puts the party on the credit side; DebitCredit, the
            ' nature-error columns and the balance direction all branch on this.
            Return _settings.FormType <> 9
        End Get
    End Property

    ' ================================================================
    ' التحقق السطري
    ' ================================================================

    Public Overrides Sub ValidateRow(row As SilaImportRow, context As VelratoImportHostContext)
        ' Base validation runs first; the checks below only add errors, so a row can collect
        ' several at once.
        MyBase.ValidateRow(row, context)

        ' Either column is enough here; which one is used for errors is decided later in
        ' ResolveParty.
        If Not row.HasValue("Account") AndAlso Not row.HasValue("AccountName") Then
            row.AddError("Account", "حدد الحساب برقمه أو اسمه.")
        End If

        ' Only a present Amount is range-checked; an empty Amount raises no error from this
        ' method.
        If row.HasValue("Amount") AndAlso row.GetDecimal("Amount", 0D) <= 0 Then
            row.AddError("Amount", "المبلغ أكبر من صفر.")
        End If
        ' A missing Discount reads as 0 and passes both discount checks.
        If row.GetDecimal("Discount", 0D) < 0 Then
            row.AddError("Discount", "الخصم لا يكون سالبًا.")
        End If
        ' A positive discount needs DiscountAccountID configured above zero.
        If row.GetDecimal("Discount", 0D) > 0 AndAlso _settings.DiscountAccountID <= 0 Then
            row.AddError("Discount", "حساب الخصم غير مضبوط في إعدادات النظام.")
        End If

        ' Only an explicit rate is checked; a missing one is filled in by ResolveReferences.
        If row.HasValue("CurrSarf") AndAlso row.GetDecimal("CurrSarf", 0D) <= 0 Then
            row.AddError("CurrSarf", "سعر الصرف أكبر من صفر.")
        End If

        ' Required because ResolveReferences looks the item up within the resolved project ID.
        If row.HasValue("ProjectItem") AndAlso Not row.HasValue("Project") Then
            row.AddError("ProjectItem", "حدد المشروع قبل البند.")
        End If
    End Sub

    ' ================================================================
    ' حل المراجع
    ' ================================================================

    Public Overrides Function ResolveLookups(rows As IList(Of SilaImportRow), context As VelratoImportHostContext) As SilaImportLookupPreview
        ' Collects one entry per distinct proposed new account, with the rows that need it, for
        ' the user to approve before saving.
        Dim preview As New SilaImportLookupPreview()

        ' One connection serves every row, and Nothing is passed as transaction because the
        ' preview only reads; Save repeats the critical checks in its own transaction.
        Using connection As New SqlConnection(context.ConnectionString)
            connection.Open()
            Dim accounts = VelratoImportAccountLookup.Load(connection, Nothing)
            Dim refs As New VelratoImportDocumentReferences(connection, Nothing)

            ' نتيجة فحص كل حساب رئيسي، تُحسب مرة واحدة.
            Dim createdParentPaths As New Dictionary(Of Long, String)
            ' Deduplicates proposals by key (ordinal comparison), so several rows naming the same
            ' new account under the same parent produce one preview entry listing all their rows.
            Dim newValueByKey As New Dictionary(Of String, SilaImportNewValue)(StringComparer.Ordinal)
            ' رصيد عملي لكل طرف عبر الأسطر: يكشف التراكم المتجاوز للسقف.
            Dim runningBalance As New Dictionary(Of Long, Decimal)

            ' Rows that failed ValidateRow are skipped entirely and get no resolved IDs; the
            ' filter is evaluated lazily as the loop advances.
            For Each row In rows.Where(Function(r) Not r.HasErrors)
                ' Returns a proposal only when the party must be created; for an existing leaf it
                ' stores PartyID and returns Nothing, and on failure it adds an error and returns
                ' Nothing.
                Dim proposal = ResolveParty(row, accounts, connection, Nothing, context, createdParentPaths)
                If proposal IsNot Nothing Then
                    Dim existing As SilaImportNewValue = Nothing
                    If Not newValueByKey.TryGetValue(proposal.Key, existing) Then
                        existing = New SilaImportNewValue With {
                        .Kind = SilaImportNewValueKind.Account,
                        .Key = proposal.Key,
                        .DisplayText = $"{If(proposal.TypedNumber <> "", proposal.TypedNumber & " - ", "")}{proposal.Name}  (تحت: {accounts.ById(proposal.ParentID).Display})",
                        .SimilarHint = If(row.Suggestions.ContainsKey("Account"), "مشابه: " & row.Suggestions("Account"), "")}
                        newValueByKey.Add(proposal.Key, existing)
                        preview.NewValues.Add(existing)
                    End If
                    ' Guards against listing the same row twice under one proposal.
                    If Not existing.RowNumbers.Contains(row.RowNo) Then existing.RowNumbers.Add(row.RowNo)
                End If

                ' الخزينة / المصرف: إجباري وحساب تحليلي.
                ResolveCash(row, accounts)

                ' Runs even when party or cash resolution already failed, so a row reports all its
                ' reference problems together.
                ResolveReferences(row, refs)

                ' قواعد العمل بعد حل المراجع: الطبيعة والمشروع والسقف.
                If Not row.HasErrors Then ApplyReceiptRules(row, accounts, connection, runningBalance)
            Next
        End Using

        ' Per-row errors, warnings and resolved IDs live on the rows themselves; the preview
        ' carries only the new-account proposals.
        Return preview
    End Function

    ''' <summary>تحديد حساب الطرف (العميل/المورد) أو اقتراح إنشائه.</summary>
    Private Function ResolveParty(row As SilaImportRow, lookup As VelratoImportAccountLookup,
                                  connection As SqlConnection, transaction As SqlTransaction,
                                  context As VelratoImportHostContext,
                                  parentProblems As Dictionary(Of Long, String)) As VelratoImportAccountProposal
        ' تعريف الحساب من عمودين: «الحساب» و«اسم الحساب»
        ' (يُبحث به أولًا، فإن لم يوجد اقتُرح إنشاؤه تحت الحساب الرئيسي).
        Dim partyColumn As String = If(row.HasValue("Account"), "Account", "AccountName")
        ' Errors and suggestions go to the Account column when it has a value, otherwise to
        ' AccountName; the lookup receives both texts together.
        Dim resolution = lookup.Resolve(row.GetText("Account"), row.GetText("AccountName"), 0L)
        ' A suggestion is attached even when resolution then fails, to help the user correct the
        ' text.
        If resolution.Suggestion <> "" Then row.AddSuggestion(partyColumn, resolution.Suggestion)

        If resolution.Account IsNot Nothing Then
            ' Vouchers must post to a leaf account; for a parent account the first leaf child, if
            ' any, is offered as a suggestion.
            If Not resolution.Account.IsLeaf Then
                row.AddError(partyColumn, $"«{resolution.Account.Display}» حساب رئيسي؛ اختر حسابًا تحليليًا.")
                Dim firstChild = lookup.ChildrenOf(resolution.Account.TreeID).Where(Function(a) a.IsLeaf).Select(Function(a) a.Display).FirstOrDefault()
                If firstChild IsNot Nothing Then row.AddSuggestion(partyColumn, firstChild)
                Return Nothing
            End If
            If resolution.Tolerant Then row.AddWarning(partyColumn, "طُبّق تطابق متسامح: " & resolution.Account.Display)
            ' An existing leaf ends here with PartyID set and no proposal.
            row.ResolvedIds("PartyID") = resolution.Account.TreeID
            Return Nothing
        End If

        ' Without a typed name nothing can be created, so a number that matches no account is an
        ' error.
        If resolution.ErrorMessage <> "" OrElse resolution.TypedName = "" Then
            row.AddError(partyColumn, If(resolution.ErrorMessage <> "", resolution.ErrorMessage,
                         "رقم الحساب غير موجود؛ اكتب اسمه في «اسم الحساب» ليُقترح إنشاؤه."))
            Return Nothing
        End If

        ' لا يوجد في الدليل: اقتراح حساب جديد تحت «الحساب الرئيسي» المذكور أو تحت جذر العملاء/الموردين.
        If Not _settings.CanCreateAccounts Then
            ' With CanCreateAccounts off, a missing account is always an error.
            row.AddError(partyColumn, "الحساب «" & resolution.TypedName & "» غير موجود في الدليل.")
            Return Nothing
        End If

        ' Parent choice order: the ParentAccount column, then a parent inferred from the typed
        ' number, then the supplier root for payments (FormType 9) or the customer root otherwise.
        Dim parent As VelratoImportAccountInfo = Nothing
        If row.HasValue("ParentAccount") Then
            ' A given but unresolvable ParentAccount is an error; it does not fall back to
            ' inference or the root.
            Dim parentResolution = lookup.Resolve(row.GetText("ParentAccount"), "", 0L)
            If parentResolution.Account Is Nothing Then
                row.AddError("ParentAccount", If(parentResolution.ErrorMessage <> "", parentResolution.ErrorMessage,
                                                 "الحساب الرئيسي غير موجود."))
                If parentResolution.Suggestion <> "" Then row.AddSuggestion("ParentAccount", parentResolution.Suggestion)
                Return Nothing
            End If
            parent = parentResolution.Account
        ElseIf resolution.TypedNumber <> "" Then
            ' InferParent may return Nothing, in which case the root from settings is tried next.
            parent = lookup.InferParent(resolution.TypedNumber)
        End If
        If parent Is Nothing Then parent = lookup.ById(If(_settings.FormType = 9, _settings.SupplierRootID, _settings.CustomerRootID))
        ' Reached when no parent was found and the configured root ID is not in the loaded chart.
        If parent Is Nothing Then
            row.AddError(partyColumn, "الحساب «" & resolution.TypedName & "» غير موجود. اكتب «الحساب الرئيسي» لإنشائه.")
            Return Nothing
        End If

        ' The cache maps parent TreeID to its problem text (empty when fine), so each parent is
        ' checked in the database once per ResolveLookups or Save call.
        Dim parentProblem As String = Nothing
        If Not parentProblems.TryGetValue(parent.TreeID, parentProblem) Then
            parentProblem = VelratoImportAccountLookup.ParentProblem(connection, transaction, parent.TreeID)
            parentProblems.Add(parent.TreeID, parentProblem)
        End If
        If parentProblem <> "" Then
            ' The error lands on ParentAccount when the user chose the parent, otherwise on the
            ' party column.
            row.AddError(If(row.HasValue("ParentAccount"), "ParentAccount", partyColumn), parentProblem & " (" & parent.Display & ")")
            Return Nothing
        End If
        ' Permission is checked per parent account for the current context user.
        If Not VelratoImportAccountLookup.CanCreate(lookup.PermissionFor(parent.TreeID, context), context) Then
            row.AddError(partyColumn, "لا تملك صلاحية إضافة حساب تحت «" & parent.Display & "».")
            Return Nothing
        End If

        ' The typed number is kept only when CanKeepNumber accepts it under this parent; otherwise
        ' the proposal carries an empty number.
        Dim typedNumber As String =
            If(resolution.TypedNumber <> "" AndAlso lookup.CanKeepNumber(resolution.TypedNumber, parent),
               resolution.TypedNumber, "")
        ' Marks the row as needing a new account; PartyID stays unset, and ApplyReceiptRules and
        ' Save both branch on this flag.
        row.ResolvedIds("NewAccount") = 1
        row.AddWarning(partyColumn, "حساب جديد سيُنشأ: " & $"{If(typedNumber <> "", typedNumber & " - ", "")}{resolution.TypedName}" & " تحت «" & parent.Display & "»")
        ' The key is built from the parent ID and typed name only, and Save matches it against the
        ' keys approved in the preview.
        Return New VelratoImportAccountProposal With {
            .Key = VelratoImportAccountLookup.ProposalKey(parent.TreeID, resolution.TypedName),
            .Name = resolution.TypedName,
            .TypedNumber = typedNumber,
            .ParentID = parent.TreeID}
    End Function

    ''' <summary>
    ''' Stores CashID only on success; an invalid cash column yields an error without falling back
    ''' to the default cash account.
    ''' </summary>
    Private Sub ResolveCash(row As SilaImportRow, lookup As VelratoImportAccountLookup)
        ' عمود اختياري «الخزينة/المصرف»؛ وإلا الخزينة الافتراضية.
        Dim cashID As Long = _settings.DefaultCashAccountID
        If row.HasValue("CashAccount") Then
            Dim resolution = lookup.Resolve(row.GetText("CashAccount"), "", 0L)
            If resolution.Account Is Nothing OrElse Not resolution.Account.IsLeaf Then
                row.AddError("CashAccount", If(resolution.Account IsNot Nothing, $"«{resolution.Account.Display}» حساب رئيسي.",
                             If(resolution.ErrorMessage <> "", resolution.ErrorMessage, "حساب الخزينة غير موجود.")))
                If resolution.Suggestion <> "" Then row.AddSuggestion("CashAccount", resolution.Suggestion)
                Return
            End If
            cashID = resolution.Account.TreeID
        End If
        ' A non-positive ID means the column was empty and no default cash account is configured.
        If cashID <= 0 Then
            row.AddError("CashAccount", "حدد الخزينة أو المصرف (عمود «الخزينة» أو خزينة المستخدم).")
            Return
        End If
        row.ResolvedIds("CashID") = cashID
    End Sub

    ''' <summary>
    ''' Currency, rate, cost center, project and item are resolved in order, and an early Return on
    ''' a currency or project failure skips the later steps for that row.
    ''' </summary>
    Private Sub ResolveReferences(row As SilaImportRow, refs As VelratoImportDocumentReferences)
        ' العملة وسعر الصرف.
        Dim currencyID As Long = _settings.DefaultCurrencyID
        If row.HasValue("CurrName") Then
            currencyID = SilaImportNewItemSupport.ResolveCurrency(refs.Currencies, row.GetText("CurrName"))
            If currencyID <= 0 Then
                row.AddError("CurrName", "العملة غير معرفة في النظام.")
                Return
            End If
        End If
        ' The settings default is stored when no currency column is given.
        row.ResolvedIds("CurrID") = currencyID

        ' Rate order: an explicit positive CurrSarf, else 1 for the default currency, else the
        ' currency card rate. For example, a foreign currency with no CurrSarf and a card rate of
        ' 3.75 gives a warning and EffectiveRate 3.75. With no card entry the rate stays
        ' non-positive and an error follows.
        Dim rate As Decimal = row.GetDecimal("CurrSarf", 0D)
        If rate <= 0 Then
            If currencyID = _settings.DefaultCurrencyID Then
                rate = 1D
            Else
                refs.CurrencyRates.TryGetValue(currencyID, rate)
                If rate > 0 Then row.AddWarning("CurrSarf", "سعر الصرف من بطاقة العملة: " & rate.ToString("0.####", CultureInfo.InvariantCulture))
            End If
        End If
        If rate <= 0 Then
            row.AddError("CurrSarf", "اكتب سعر الصرف لهذه العملة.")
        Else
            ' Read back by ApplyReceiptRules for the ceiling and by Save as the receipt's
            ' CurrSarf.
            row.Parsed("EffectiveRate") = rate
        End If

        ' مركز التكلفة: عمود الاستيراد وإلا مركز التكلفة الافتراضي.
        Dim costCenterID As Long = _settings.DefaultCostCenterID
        ' An unknown cost center falls through to the RequireCostCenter check, so it can produce
        ' two errors on this column.
        If row.HasValue("CostCenter") Then
            costCenterID = refs.CostCenter(row.GetText("CostCenter"))
            If costCenterID <= 0 Then row.AddError("CostCenter", "مركز التكلفة غير موجود.")
        End If
        ' TreeCostID is stored only for a positive ID.
        If costCenterID > 0 Then row.ResolvedIds("TreeCostID") = costCenterID
        If _settings.RequireCostCenter AndAlso costCenterID <= 0 Then
            row.AddError("CostCenter", "مركز التكلفة مطلوب في هذه الشركة.")
        End If

        ' المشروع وبند المشروع (اختياريان؛ البند يتبع المشروع).
        If row.HasValue("Project") Then
            ' The project is optional; when present it must exist, and the item can only be
            ' resolved after it.
            Dim projectID = refs.Project(row.GetText("Project"))
            If projectID <= 0 Then
                row.AddError("Project", "المشروع غير موجود.")
                Return
            End If
            row.ResolvedIds("ProjectID") = projectID
            If row.HasValue("ProjectItem") Then
                Dim itemID = refs.ProjectItem(projectID, row.GetText("ProjectItem"))
                If itemID <= 0 Then
                    row.AddError("ProjectItem", "البند غير موجود في هذا المشروع.")
                    Return
                End If
                row.ResolvedIds("ProjectItemID") = itemID
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns (debit, credit). A receipt gives (cash, party) and a payment (FormType 9) gives
    ''' (party, cash).
    ''' </summary>
    Private Function DebitCredit(row As SilaImportRow, partyID As Long) As Tuple(Of Long, Long)
        Dim cashID = row.GetResolvedId("CashID")
        If Not PartyIsCredit Then Return Tuple.Create(partyID, cashID)
        Return Tuple.Create(cashID, partyID)
    End Function

    ''' <summary>
    ''' قواعد الإيصال بعد حل المراجع: الطرف لا يكون هو الخزينة، وطبيعة الحسابين،
    ''' ومشروع لحسابات الإيرادات والمصروفات، وسقف التعامل بالرصيد المتراكم عبر الأسطر.
    ''' </summary>
    Private Sub ApplyReceiptRules(row As SilaImportRow, lookup As VelratoImportAccountLookup,
                                  connection As SqlConnection, running As Dictionary(Of Long, Decimal))
        ' New-account rows have no PartyID yet, so the same-account check and the ceiling checks
        ' below are skipped for them.
        Dim isNew = row.GetResolvedId("NewAccount") = 1
        Dim partyID = row.GetResolvedId("PartyID")
        Dim parties = DebitCredit(row, partyID)

        ' لا يمكن اختيار نفس الحساب طرفًا وخزينة.
        If Not isNew AndAlso parties.Item1 = parties.Item2 Then
            ' Existing accounts only: the party and the cash account must differ.
            row.AddError("Account", "لا يمكن إختـيار نفس الحساب في الإيصـال")
            Return
        End If

        ' Unless the user may skip it, the debit account must have IsMa and the credit account
        ' IsDa; an account not found by ById is not checked, and the error is placed on whichever
        ' column supplies that side.
        If Not _settings.UserCanSkipNature Then
            Dim debitInfo = lookup.ById(parties.Item1)
            Dim creditInfo = lookup.ById(parties.Item2)
            If debitInfo IsNot Nothing AndAlso Not debitInfo.IsMa Then
                row.AddError(If(PartyIsCredit, "CashAccount", "Account"), "طبيعة هذا الحساب دائنة لايمكن إنشاء هذا القيد, الرجاء التأكد")
            End If
            If creditInfo IsNot Nothing AndAlso Not creditInfo.IsDa Then
                row.AddError(If(PartyIsCredit, "Account", "CashAccount"), "طبيعة هذا الحساب مدينة لايمكن إنشاء هذا القيد, الرجاء التأكد")
            End If
        End If

        ' حساب إيرادات أو مصروفات يلزمه مشروع عند تفعيل الإعداد.
        If _settings.ProjectRequired AndAlso row.GetResolvedId("ProjectID") <= 0 Then
            ' The project requirement applies when either side is a profit-and-loss account; a
            ' non-positive ID, such as an unset party, is skipped.
            For Each accountID In {parties.Item1, parties.Item2}
                If accountID > 0 AndAlso SilaAccountClassService.IsProfitAndLossAccount(accountID) Then
                    row.AddError("Project", "هذا الإيصال على حساب إيرادات أو مصروفات ويلزمه مشروع.")
                    Exit For
                End If
            Next
        End If

        ' السقف: يُحكم على الرصيد المتراكم عبر الأسطر؛ الحساب الجديد لا يُحكم عليه.
        If Not isNew AndAlso Not row.HasErrors Then
            ' Falls back to 1 when ResolveReferences stored no EffectiveRate.
            Dim rate As Decimal = 1D
            Dim value As Object = Nothing
            If row.Parsed.TryGetValue("EffectiveRate", value) AndAlso TypeOf value Is Decimal Then
                rate = CDec(value)
            End If
            Dim amount As Decimal = row.GetDecimal("Amount", 0D)

            ' The party's database balance is read on its first row only, and later rows build on
            ' the running value. For example, a balance of 1000 and two receipts of 300 give 700,
            ' then 400; a payment of 300 would give 1300.
            Dim balance As Decimal
            If Not running.TryGetValue(partyID, balance) Then
                balance = AccountBalance(connection, partyID)
                running(partyID) = balance
            End If
            ' الطرف دائن في القبض ومدين في الدفع.
            Dim newBalance As Decimal = If(PartyIsCredit, balance - amount, balance + amount)
            ' The running value is updated before the ceiling test, so a row that is later flagged
            ' still counts toward the following rows for that party.
            running(partyID) = newBalance

            ' Ceiling and restaurant checks run only for rows in the default currency.
            If row.GetResolvedId("CurrID") = _settings.DefaultCurrencyID Then
                Dim ceiling As Decimal = CustomerCeiling(connection, partyID)
                ' A zero ceiling means the group sets no limit. For example, a receipt with
                ' ceiling -500, rate 1 and new balance -600 is flagged because -600 < -500; a
                ' payment with ceiling 5000 and new balance 5200 is flagged because 5200 > 5000.
                If ceiling <> 0D Then
                    Dim ceilingInCurrency As Decimal = ceiling / rate
                    ' A receipt is held only to a negative ceiling, which is a floor.
                    If (PartyIsCredit AndAlso ceilingInCurrency < 0D AndAlso newBalance < ceilingInCurrency) OrElse
                       (Not PartyIsCredit AndAlso newBalance > ceilingInCurrency) Then
                        ' المستخدم المخوَّل يمر بتحذير.
                        If _settings.UserCanSkipMaxMelsavel Then
                            ' UserCanSkipMaxMelsavel turns the breach into a warning, so the row
                            ' can still be saved.
                            row.AddWarning("Amount", "لقد تجاوز هذا الحساب سقـف التعامل.")
                        Else
                            row.AddError("Amount", "لقد تجاوز هذا الحساب سقـف التعامل, الرجاء التأكد")
                        End If
                    End If
                End If

                ' في وضع المطاعم: حسابات العملاء المباشرة لا تتجاوز الصفر.
                If _settings.RestaurantMode AndAlso _settings.CustomerRootID > 0 AndAlso
                   lookup.ById(partyID) IsNot Nothing AndAlso lookup.ById(partyID).TreeParentID = _settings.CustomerRootID Then
                    ' In restaurant mode, for accounts directly under the customer root, a receipt
                    ' may not take the running balance below zero and a payment may not take it
                    ' above zero.
                    If (PartyIsCredit AndAlso newBalance < 0) OrElse (Not PartyIsCredit AndAlso newBalance > 0) Then
                        If _settings.UserCanSkipMaxMelsavel Then
                            row.AddWarning("Amount", "لقد تجاوز هذا الإيـصال سقـف قـيمة.")
                        Else
                            row.AddError("Amount", "لقد تجاوز هذا الإيـصال سقـف قـيمة, الرجاء التأكد")
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the account's TreeMelsavel; a missing row or a NULL value reads as 0.
    ''' </summary>
    Private Shared Function AccountBalance(connection As SqlConnection, treeID As Long) As Decimal
        Using command As New SqlCommand("SELECT ISNULL(TreeMelsavel,0) FROM dbo.TblTree WHERE TreeID=@id", connection)
            command.Parameters.Add("@id", SqlDbType.BigInt).Value = treeID
            Dim value = command.ExecuteScalar()
            If value Is Nothing OrElse value Is DBNull.Value Then Return 0D
            Return Convert.ToDecimal(value, CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' The query runs through sp_executesql only when both customer-group tables exist, so
    ''' databases without them compile nothing and return no row, which reads as 0. With several
    ''' links it takes the ceiling of the highest CustomerGroupID among links whose Del is not 1.
    ''' </summary>
    Private Shared Function CustomerCeiling(connection As SqlConnection, treeID As Long) As Decimal
        Using command As New SqlCommand("IF OBJECT_ID(N'dbo.TblCustomerGroup',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblCustomerGroupTree',N'U') IS NOT NULL " &
                                        "EXEC sys.sp_executesql N'SELECT ISNULL((SELECT CustomerMaxMelsavel FROM dbo.TblCustomerGroup WHERE CustomerGroupID=(SELECT TOP(1) CustomerGroupID FROM dbo.TblCustomerGroupTree WHERE TreeID=@t AND Del<>1 ORDER BY CustomerGroupID DESC)),0)',N'@t bigint',@t=@id", connection)
            command.Parameters.Add("@id", SqlDbType.BigInt).Value = treeID
            Dim value = command.ExecuteScalar()
            If value Is Nothing OrElse value Is DBNull.Value Then Return 0D
            Return Convert.ToDecimal(value, CultureInfo.InvariantCulture)
        End Using
    End Function

    ' ================================================================
    ' الحفظ
    ' ================================================================

    Public Overrides Function SaveAsync(request As SilaImportSaveRequest) As Task(Of SilaImportSaveResult)
        ' The synchronous Save runs on the thread pool so the caller is not blocked.
        Return Task.Run(Function() Save(request))
    End Function

    Private Function Save(request As SilaImportSaveRequest) As SilaImportSaveResult
        ' A non-Nothing result from the base class ends the save with that result before any
        ' database work.
        Dim gate = RequirePreviewConfirmation(request)
        If gate IsNot Nothing Then Return gate

        Dim context = request.Context
        ' Only Valid and Warning rows are saved; rows in any other status are left out without a
        ' message.
        Dim toSave = request.Rows.Where(Function(r) r.Status = SilaImportRowStatus.Valid OrElse r.Status = SilaImportRowStatus.Warning).ToList()
        If toSave.Count = 0 Then Return SilaImportSaveResult.Fail("لا توجد أسطر صالحة للحفظ.")

        ' مفاتيح الحسابات الجديدة كما وافق عليها المستخدم في المعاينة.
        Dim expectedNewKeys = New HashSet(Of String)(request.Preview.NewValues.Select(Function(v) v.Key), StringComparer.Ordinal)

        Dim result As New SilaImportSaveResult()
        ' Tracks the row being processed so the outer Catch can name it in the failure message.
        Dim currentRow As SilaImportRow = Nothing
        Dim newReceipts As New List(Of Tuple(Of Integer, String, String, Decimal))
        Dim createdCount As Integer = 0
        Try
            Using connection As New SqlConnection(context.ConnectionString)
                connection.Open()

                ' عزل تسلسلي حتى تكتمل إضافة الحسابات وحفظ الإيصالات.
                Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    Try
                        ' The chart is reloaded inside the serializable transaction so the checks
                        ' below see its current state rather than the preview's.
                        Dim accounts = VelratoImportAccountLookup.Load(connection, transaction)

                        ' الحسابات المحلولة ما زالت موجودة وتحليلية.
                        For Each estimatedRow In toSave
                            currentRow = estimatedRow
                            ' Each resolved party and cash account must still exist and be a leaf.
                            ' A new-account row has no PartyID yet, so only its cash account is
                            ' checked here.
                            For Each accountID In {estimatedRow.GetResolvedId("PartyID"), estimatedRow.GetResolvedId("CashID")}
                                If accountID > 0 Then
                                    Dim accountInfo = accounts.ById(accountID)
                                    If accountInfo Is Nothing OrElse Not accountInfo.IsLeaf Then
                                        ' An explicit rollback before returning the failure; Using
                                        ' then disposes the transaction and connection.
                                        transaction.Rollback()
                                        Return SilaImportSaveResult.Fail("صف " & estimatedRow.RowNo.ToString(CultureInfo.InvariantCulture) &
                                            ": تغير الدليل منذ التحقق. أعد التحقق (F5) ثم احفظ.")
                                    End If
                                End If
                            Next
                        Next

                        Dim proposals As New List(Of VelratoImportAccountProposal)()
                        Dim parentProblems As New Dictionary(Of Long, String)()
                        ' Each new-account row is re-proposed on a cleared clone inside the
                        ' transaction, so the original row keeps its preview messages. The
                        ' resulting key must be one of those approved in
                        ' request.Preview.NewValues, otherwise the whole save is refused.
                        For Each estimatedRow In toSave.Where(Function(r) r.GetResolvedId("NewAccount") = 1)
                            currentRow = estimatedRow
                            ' إعادة اقتراح الحساب داخل المعاملة ومطابقته لما في المعاينة.
                            Dim workRow = estimatedRow.CloneForWork()
                            workRow.ClearValidation()
                            Dim proposal = ResolveParty(workRow, accounts, connection, transaction, context, parentProblems)
                            If proposal Is Nothing OrElse Not expectedNewKeys.Contains(proposal.Key) Then
                                transaction.Rollback()
                                Return SilaImportSaveResult.Fail("صف " & estimatedRow.RowNo.ToString(CultureInfo.InvariantCulture) &
                                    ": تغير الدليل منذ التحقق. أعد التحقق (F5) ثم احفظ.")
                            End If
                            proposals.Add(proposal)
                            ' Lets the save loop find the ID created for this row's proposal.
                            estimatedRow.Parsed("ProposalKey") = proposal.Key
                        Next

                        ' Returns the created IDs keyed by proposal key; createdCount is the
                        ' number of entries and is reported in the final message.
                        Dim createdIds = VelratoImportAccountLookup.CreateAccounts(connection, transaction, proposals, context)
                        createdCount = createdIds.Count

                        For Each estimatedRow In toSave
                            currentRow = estimatedRow
                            ' A cancellation throws into the Catch below, which rolls back
                            ' everything saved so far, new accounts included.
                            request.Cancellation.ThrowIfCancellationRequested()
                            request.Progress?.Report("حفظ الإيصال " & estimatedRow.RowNo.ToString(CultureInfo.InvariantCulture))

                            ' أُنشئ الحساب ضمن هذا الاستيراد: نأخذ معرّفه النهائي.
                            Dim partyID = If(estimatedRow.GetResolvedId("NewAccount") = 1,
                                             createdIds(CStr(estimatedRow.Parsed("ProposalKey"))),
                                             estimatedRow.GetResolvedId("PartyID"))
                            ' Uses the final party ID, which for new accounts exists only after
                            ' CreateAccounts.
                            Dim parties = DebitCredit(estimatedRow, partyID)
                            ' Same EffectiveRate fallback as in ApplyReceiptRules.
                            Dim chosenRate As Decimal = 1D
                            Dim parsedValue As Object = Nothing
                            If estimatedRow.Parsed.TryGetValue("EffectiveRate", parsedValue) AndAlso TypeOf parsedValue Is Decimal Then
                                chosenRate = CDec(parsedValue)
                            End If

                            ' Account, currency and cost center IDs are narrowed with CInt, so an
                            ' ID beyond the Integer range throws OverflowException and rolls back
                            ' the whole import.
                            Dim payload As New SilaReceiptImportDraft With {
                                .SheetId = _settings.SheetID,
                                .SheetName = _settings.SheetName,
                                .SheetTblNoName = _settings.TblNoName,
                                .FormTypeNumber = _settings.FormType,
                                .DebitAccountId = CInt(parties.Item1),
                                .CreditAccountId = CInt(parties.Item2),
                                .Amount = estimatedRow.GetDecimal("Amount", 0D),
                                .Discount = estimatedRow.GetDecimal("Discount", 0D),
                                .CurrID = CInt(estimatedRow.GetResolvedId("CurrID")),
                                .CurrSarf = chosenRate,
                                .CostCenterId = CInt(estimatedRow.GetResolvedId("TreeCostID")),
                                .Note = estimatedRow.GetText("Note"),
                                .DocumentDate = estimatedRow.GetDate("DocumentDate"),
                                .DocumentNo = estimatedRow.GetText("DocumentNo"),
                                .ProjectID = estimatedRow.GetResolvedId("ProjectID"),
                                .ProjectItemID = estimatedRow.GetResolvedId("ProjectItemID"),
                                .BranchID = _settings.BranchID}
                            ' Rows without a parsed date take the DefaultDate from settings.
                            If Not payload.DocumentDate.HasValue Then payload.DocumentDate = _settings.DefaultDate

                            ' Each receipt is written on the same connection and transaction, so
                            ' it commits or rolls back together with the new accounts.
                            Dim saveReceiptResult = SilaReceiptEntryService.SaveWebReceipt(connection, transaction, payload,
                                                                                          CInt(context.SaveUser), _settings.ShiftID, Nothing, False, Nothing)
                            ' The account text joins both party columns for display, for example
                            ' "1205 Name".
                            newReceipts.Add(Tuple.Create(saveReceiptResult.EsalID, saveReceiptResult.DocumentNo, estimatedRow.GetText("Account") & If(estimatedRow.HasValue("AccountName"), " " & estimatedRow.GetText("AccountName"), ""), estimatedRow.GetDecimal("Amount", 0D)))
                            result.RowResults.Add(New SilaImportRowResult With {.ClientKey = estimatedRow.ClientKey, .Status = SilaImportRowStatus.Saved, .EntityID = saveReceiptResult.EsalID, .Message = "إيصال رقم " & saveReceiptResult.DocumentNo})
                        Next

                        ' Checked once more so a cancellation after the last row still prevents
                        ' the commit.
                        request.Cancellation.ThrowIfCancellationRequested()
                        transaction.Commit()
                    Catch
                        ' Rolls back only while the transaction is still attached to its
                        ' connection, ignores any rollback error, and rethrows the original
                        ' exception.
                        Try
                            If transaction.Connection IsNot Nothing Then transaction.Rollback()
                        Catch
                        End Try
                        Throw
                    End Try
                End Using
            End Using
        Catch ex As Exception
            ' ذرية كاملة: فشل إيصال واحد يلغي ما قبله ولا يُحفظ شيء.
            Dim prefix = If(currentRow IsNot Nothing, "صف " & currentRow.RowNo.ToString(CultureInfo.InvariantCulture) & ": ", "")
            ' Any exception means nothing was committed, and the message says so; the row being
            ' processed, if any, is marked Failed.
            Dim failed = SilaImportSaveResult.Fail(prefix & ex.Message & " — لم يُحفظ أي إيصال ولا حساب.")
            If currentRow IsNot Nothing Then
                failed.RowResults.Add(New SilaImportRowResult With {.ClientKey = currentRow.ClientKey, .Status = SilaImportRowStatus.Failed, .Message = ex.Message})
            End If
            Return failed
        End Try

        ' Replaced only after a successful commit.
        SavedReceipts.Clear()
        SavedReceipts.AddRange(newReceipts)
        ' Clears the account-class cache only when accounts were created in this import.
        If createdCount > 0 Then SilaAccountClassService.ClearCache()

        result.Succeeded = True
        ' Every row in toSave was written, so the saved count equals their number.
        result.SavedCount = toSave.Count
        result.CreatedValueCount = createdCount
        result.Message = "حُفظ " & toSave.Count.ToString(CultureInfo.InvariantCulture) & " إيصال." &
                         If(createdCount > 0, Environment.NewLine & "وأُنشئ " & createdCount.ToString(CultureInfo.InvariantCulture) & " حساب جديد في الدليل.", "")
        Return result
    End Function

End Class
