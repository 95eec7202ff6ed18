' Assigns each chart-of-accounts node one class code from the fixed set of string constants below,
' trying a ranked chain of sources: a stored manual class, caller-supplied anchors, a
' numeric-chart floor (chart mode 2 only), the parent's result, keywords in the account name, and
' finally the tree type. Classify drops duplicate accounts and anchors, records the side of each
' one-digit root from its name, then visits accounts in depth order so a parent's suggestion is
' already in the shared results dictionary when its children are classified. Keyword matching runs
' through NormalizeText and StartsAnyWord, which cache normalized keywords in a shared dictionary
' guarded by a lock. The other helpers map financial-statement mappings, sub-ledger party types
' and root-setting keys onto codes from the same set, or return "" when no class applies.
Option Strict On
Option Explicit On

Imports System.Text

''' <summary>
''' محرك تصنيف الحسابات — يشتق لكل حساب "تصنيف قياسي" ثابت
''' (اليدوي → المرساة → الأرضية الهيكلية → الحساب الأب
''' → الكلمات → نوع الشجرة)، ليبني عليه تبويب القوائم المالية.
'''
''' This module performs NO database I/O: callers load the tree nodes,
''' hand them to <see cref="Classify"/>, and display or write back the
''' result themselves.
''' </summary>
Public NotInheritable Class VelratoAccountClassifier

    ' ---------- The canonical class codes ----------
    Public Const Receivable As String = "receivable"
    Public Const Payable As String = "payable"
    Public Const Cash As String = "cash"
    Public Const Bank As String = "bank"
    Public Const CurrentAsset As String = "current_asset"
    Public Const Inventory As String = "inventory"
    Public Const FixedAsset As String = "fixed_asset"
    Public Const NonCurrentAsset As String = "noncurrent_asset"
    Public Const CurrentLiability As String = "current_liability"
    Public Const NonCurrentLiability As String = "noncurrent_liability"
    Public Const Equity As String = "equity"
    Public Const CurrentYearEarnings As String = "current_year_earnings"
    Public Const Income As String = "income"
    Public Const OtherIncome As String = "other_income"
    Public Const CostOfRevenue As String = "cost_of_revenue"
    Public Const Expense As String = "expense"
    Public Const Depreciation As String = "depreciation"
    Public Const Manufacturing As String = "manufacturing"

    ' Stable order used for enumeration / the classification editor.
    Private Shared ReadOnly OrderedCodes As String() =
        {Receivable, Payable, Cash, Bank, CurrentAsset, Inventory, FixedAsset,
         NonCurrentAsset, CurrentLiability, NonCurrentLiability, Equity,
         CurrentYearEarnings, Income, OtherIncome, CostOfRevenue, Expense,
         Depreciation, Manufacturing}

    ''' <summary>
    ''' Keys compare case-insensitively, so IsKnown and Caption accept any casing. Every constant in
    ''' OrderedCodes has an entry here, and Normalize relies on that when it calls First after
    ''' IsKnown succeeds.
    ''' </summary>
    Private Shared ReadOnly Captions As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {Receivable, "ذمم مدينة (عملاء)"},
        {Payable, "ذمم دائنة (موردون)"},
        {Cash, "نقدية وخزائن"},
        {Bank, "مصارف"},
        {CurrentAsset, "أصول متداولة أخرى"},
        {Inventory, "مخزون"},
        {FixedAsset, "أصول ثابتة"},
        {NonCurrentAsset, "أصول غير متداولة أخرى"},
        {CurrentLiability, "التزامات متداولة"},
        {NonCurrentLiability, "التزامات طويلة الأجل"},
        {Equity, "حقوق الملكية"},
        {CurrentYearEarnings, "نتيجة العام وحسابات ختامية"},
        {Income, "إيرادات النشاط"},
        {OtherIncome, "إيرادات أخرى"},
        {CostOfRevenue, "تكلفة الإيراد"},
        {Expense, "مصروفات"},
        {Depreciation, "إهلاك"},
        {Manufacturing, "حسابات التصنيع"}}

    ' Profit-and-loss (performance side) class codes.
    Private Shared ReadOnly ProfitAndLossCodes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        Income, OtherIncome, CostOfRevenue, Expense, Depreciation}

    ' Balance-sheet (position side) class codes.
    Private Shared ReadOnly BalanceSheetCodes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        Receivable, Payable, Cash, Bank, CurrentAsset, Inventory, FixedAsset,
        NonCurrentAsset, CurrentLiability, NonCurrentLiability, Equity}

    ' Classes that carry party/relation identity or a dedicated relation type.
    ' A keyword inside a child's name must never override them.
    Private Shared ReadOnly StrictCodes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        Receivable, Payable, Cash, Bank, Inventory, FixedAsset, Depreciation,
        CostOfRevenue, Manufacturing, CurrentYearEarnings}

    ' ---------- Structural chart-of-accounts floor ----------
    ' Applied only for chart mode 2 (a pure multi-level numeric chart with
    ' numbers up to three digits). Rules are checked in order with
    ' first-match semantics on the number's prefix; the rule's side must
    ' agree with the side of the containing root.
    Private Shared ReadOnly NumberRules As String(,) = {
        {"111", "asset", Cash}, {"112", "asset", Bank},
        {"113", "asset", Receivable}, {"114", "asset", Inventory},
        {"115", "asset", CurrentAsset}, {"116", "asset", Receivable},
        {"117", "asset", Receivable}, {"11", "asset", CurrentAsset},
        {"12", "asset", FixedAsset}, {"1", "asset", NonCurrentAsset},
        {"221", "liability", Payable}, {"222", "liability", Payable},
        {"21", "liability", Equity}, {"22", "liability", CurrentLiability},
        {"2", "liability", CurrentLiability},
        {"313", "expense", CostOfRevenue},
        {"32", "expense", CostOfRevenue}, {"3", "expense", Expense},
        {"41", "income", Income}, {"4", "income", OtherIncome},
        {"5", "manufacturing", Manufacturing},
        {"6", "closing", CurrentYearEarnings}}

    ' ---------- Keyword floor (inference from the account name) ----------
    ' Rows are evaluated top to bottom and the first match wins. Keywords are
    ' normalized (see NormalizeText) and matched at word starts. Compound
    ' keywords come before the broad words they contain, so depreciation
    ' reserves, prepaid expenses, accrued revenues and the like are caught first.
    Private Shared ReadOnly KeywordTable As Tuple(Of String, String())() = {
        Tuple.Create(FixedAsset,
            {"مجمع اهلاك", "مخصص اهلاك"}),
        Tuple.Create(Depreciation,
            {"اهلاك"}),
        Tuple.Create(FixedAsset,
            {"اصول ثابته", "سيارات", "مركبات", "معدات", "اثاث", "مباني",
             "اراضي", "عقارات", "اجهزه"}),
        Tuple.Create(CurrentAsset,
            {"مصروفات مقدمه", "مدفوعات مقدمه", "ايرادات مستحقه",
             "تامينات لدي غير", "سلف", "عهد"}),
        Tuple.Create(CurrentLiability,
            {"مصروفات مستحقه", "ايرادات مقدمه", "امانات", "تامينات للغير"}),
        Tuple.Create(Equity,
            {"راس مال", "جاري شركاء", "شركاء", "احتياطي", "مرحله", "حقوق ملكيه"}),
        Tuple.Create(CurrentYearEarnings,
            {"ملخص دخل", "ارباح وخسائر", "حسابات ختاميه", "مخزون اخر", "بضاعه اخر"}),
        Tuple.Create(Inventory,
            {"مخزون", "بضاعه", "مخازن", "مواد اوليه", "انتاج تام", "تحت تشغيل"}),
        Tuple.Create(CostOfRevenue,
            {"تكلفه مبيعات", "تكلفه بضاعه", "مشتريات", "خصم مكتسب"}),
        Tuple.Create(Income,
            {"مبيعات", "ايرادات نشاط", "ايراد خدمات", "خصم مسموح"}),
        Tuple.Create(Expense,
            {"عمولات", "مصروف", "مصاريف", "رواتب", "اجور",
             "ايجار", "كهرباء", "صيانه", "خسائر", "نفقات"}),
        Tuple.Create(Bank,
            {"مصرف", "مصارف", "بنك", "بنوك", "بطاقه"}),
        Tuple.Create(Cash,
            {"خزينه", "خزائن", "صندوق", "نقديه"}),
        Tuple.Create(Receivable,
            {"عملاء", "عميل", "زبائن", "مدينون", "مدينين",
             "ذمم مدينه", "مناديب", "مندوب"}),
        Tuple.Create(Payable,
            {"موردون", "موردين", "مورد", "دائنون", "دائنين", "ذمم دائنه"}),
        Tuple.Create(NonCurrentLiability,
            {"قروض طويله", "التزامات طويله"}),
        Tuple.Create(CurrentLiability,
            {"قروض", "التزامات", "خصوم", "مستحقات"}),
        Tuple.Create(OtherIncome,
            {"ايراد", "ارباح", "فوائد دائنه"}),
        Tuple.Create(Manufacturing,
            {"تصنيع", "تشغيل", "تكاليف صناعيه", "تكلفه مواد",
             "تكلفه عمل", "محمله", "مقدره"}),
        Tuple.Create(NonCurrentAsset,
            {"استثمارات", "اصول غير متداوله"}),
        Tuple.Create(CurrentAsset,
            {"اصول", "متداوله", "موظف", "موجودات"})}

    ''' <summary>
    ''' Maps a raw keyword to its normalized form with a leading space. StartsAnyWord fills it
    ''' lazily the first time each keyword is used. Keys compare ordinally because raw keywords are
    ''' exact literal strings.
    ''' </summary>
    Private Shared ReadOnly NormalizedKeywords _
        As New Dictionary(Of String, String)(StringComparer.Ordinal)
    ''' <summary>
    ''' Lock object for NormalizedKeywords. Dictionary does not support concurrent writes, so every
    ''' read and fill of the cache happens under this lock.
    ''' </summary>
    Private Shared ReadOnly KeywordSync As New Object()

    ''' <summary>
    ''' The private constructor prevents instances; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Codes As String()
        Get
            ' Returns a copy, so callers cannot reorder or overwrite the shared array that
            ' Normalize searches.
            Return CType(OrderedCodes.Clone(), String())
        End Get
    End Property

    Public Shared Function IsKnown(ByVal code As String) As Boolean
        ' Trims before the lookup, so " Cash " counts as known. Null and whitespace are rejected
        ' before Trim is reached.
        Return Not String.IsNullOrWhiteSpace(code) AndAlso
               Captions.ContainsKey(code.Trim())
    End Function

    ''' <summary>
    ''' Resolves a class code to its canonical constant. Returns ""
    ''' when unknown.
    ''' </summary>
    Public Shared Function Normalize(ByVal code As String) As String
        If IsKnown(code) Then
            ' Returns the constant's own spelling, so "CASH" becomes "cash". ClassifyOne compares
            ' codes with plain string equality, so it depends on this canonical casing.
            Return OrderedCodes.First(
                Function(item) String.Equals(item, code.Trim(),
                                             StringComparison.OrdinalIgnoreCase))
        End If
        Return ""
    End Function

    ''' <summary>تصنيفات الأرباح والخسائر (جانب الأداء).</summary>
    Public Shared Function IsProfitAndLoss(ByVal code As String) As Boolean
        ' manufacturing and current_year_earnings are in neither the P&L set nor the balance-sheet
        ' set, so this returns False for them.
        Return Not String.IsNullOrWhiteSpace(code) AndAlso
               ProfitAndLossCodes.Contains(code.Trim())
    End Function

    Public Shared Function Caption(ByVal code As String) As String
        Dim captionText As String = Nothing
        ' Unknown, null or blank codes give "" rather than throwing.
        If String.IsNullOrWhiteSpace(code) OrElse
           Not Captions.TryGetValue(code.Trim(), captionText) Then
            Return ""
        End If
        Return captionText
    End Function

    ''' <summary>Arabic caption for the source of a suggestion.</summary>
    Public Shared Function SourceCaption(ByVal source As SilaAccountClassSource) As String
        ' Case Else covers None and any enum value not listed above.
        Select Case source
            Case SilaAccountClassSource.Manual : Return "يدوي"
            Case SilaAccountClassSource.StaticRoot : Return "الحسابات الرئيسية"
            Case SilaAccountClassSource.SheetRoot : Return "حسابات الدفاتر"
            Case SilaAccountClassSource.FinancialMap : Return "تصنيف القوائم المالية"
            Case SilaAccountClassSource.SubLedger : Return "الأستاذ المساعد"
            Case SilaAccountClassSource.ChartNumber : Return "موقع الحساب في الدليل"
            Case SilaAccountClassSource.Ancestor : Return "من الحساب الأب"
            Case SilaAccountClassSource.Keyword : Return "اسم الحساب"
            Case SilaAccountClassSource.TreeType : Return "نوع الحساب"
            Case Else : Return "بلا تصنيف"
        End Select
    End Function

    ''' <summary>Class of each main (static root) account setting.</summary>
    Public Shared ReadOnly Property StaticRootCodes As IDictionary(Of String, String)
        Get
            ' A new dictionary is built on each read, so a caller that edits the result does not
            ' affect later reads.
            Return New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
                {"TreeID_Customer", Receivable},
                {"TreeID_Supplier", Payable},
                {"TreeID_Employee", CurrentAsset},
                {"TreeID_Masrof", Expense},
                {"TreeID_Khazena", Cash},
                {"TreeID_Bank", Bank},
                {"TreeID_TotalPay", Income},
                {"TreeID_MardodPay", Income},
                {"TreeID_AlKhasmAlMasmoh", Income},
                {"TreeID_TotalShra", CostOfRevenue},
                {"TreeID_MardodShra", CostOfRevenue},
                {"TreeID_AlKhasmAlMoktasab", CostOfRevenue},
                {"TreeID_AlKhasmAlMoktasab1", OtherIncome},
                {"TreeID_CostSale", CostOfRevenue},
                {"TreeID_Makhzon", Inventory},
                {"TreeID_MakhzonFirst", Inventory},
                {"TreeID_MakhzonLast", Inventory},
                {"TreeID_Alrebah", CurrentYearEarnings},
                {"TreeID_AjezFaied", Expense},
                {"TreeID_AjezFaiedStore", Expense},
                {"TreeID_EradKhazena", Cash},
                {"TreeID_EradCard", Bank},
                {"TreeID_CardKhazena", Bank},
                {"TreeID_CardMasrof", Expense},
                {"TreeID_Mandob", Receivable},
                {"TreeID_MandobMasrof", Expense},
                {"TreeID_OtherMaden", Receivable},
                {"TreeID_OtherDaen", Payable},
                {"TreeID_CurrencyRebah", OtherIncome},
                {"TreeID_CurrencyKhasara", Expense},
                {"TreeID_Moratabat", Expense},
                {"TreeID_HospitalCompany", Receivable},
                {"TreeID_HospitalDoctor", Payable},
                {"TreeID_HospitalEiada", Income},
                {"TreeID_HospitalOutsideEiada", Income},
                {"TreeID_HospitalDoctorNisba", Expense}}
        End Get
    End Property

    ''' <summary>Class of each sheet (ledger) root account setting.</summary>
    Public Shared ReadOnly Property SheetRootCodes As IDictionary(Of String, String)
        Get
            ' This map is independent of StaticRootCodes. Some keys appear in both, and the two
            ' are never merged here.
            Return New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
                {"TreeID_Customer", Receivable},
                {"TreeID_Supplier", Payable},
                {"TreeID_Mandob", Receivable},
                {"TreeID_Khazena", Cash},
                {"TreeID_Card", Bank},
                {"TreeID_TotalPay", Income},
                {"TreeID_MardodPay", Income},
                {"TreeID_AlKhasmAlMasmoh", Income},
                {"TreeID_TotalShra", CostOfRevenue},
                {"TreeID_MardodShra", CostOfRevenue},
                {"TreeID_AlKhasmAlMoktasab", CostOfRevenue},
                {"TreeID_AlKhasmAlMoktasab1", OtherIncome},
                {"TreeID_CostSale", CostOfRevenue},
                {"TreeID_AjezFaiedStore", Expense},
                {"TreeID_MandobMasrof", Expense},
                {"TreeID_FatoraTreeMasrof", Expense},
                {"TreeID_DriverNisba", Expense},
                {"TreeID_BaladyNisba", Expense},
                {"TreeID_NaqabaNisba", Expense}}
        End Get
    End Property

    ''' <summary>
    ''' Resolves a financial-statement mapping to its classification code:
    ''' the position code is tried first, then the performance code.
    ''' Returns "" when it cannot be resolved.
    ''' </summary>
    Public Shared Function FinancialMapCode(ByVal positionCode As String,
                                            ByVal performanceCode As String,
                                            ByVal accountName As String) As String
        ' Null codes become "". Both codes are trimmed and upper-cased, so the matching below
        ' ignores case and surrounding whitespace.
        Dim position As String = (If(positionCode, "")).Trim().ToUpperInvariant()
        Dim performance As String = (If(performanceCode, "")).Trim().ToUpperInvariant()
        Select Case position
            Case "CASH_EQUIVALENTS"
                ' Cash equivalents split on the account name. If any bank or card keyword starts a
                ' word, the result is Bank; otherwise it is Cash. A null name normalizes to "" and
                ' therefore yields Cash.
                Return If(
                    StartsAnyWord(NormalizeText(accountName),
                                  {"مصرف", "مصارف", "بنك", "بنوك", "بطاقه"}),
                    Bank, Cash)
            Case "TRADE_RECEIVABLES" : Return Receivable
            Case "INVENTORY" : Return Inventory
            Case "OTHER_CURRENT_ASSET" : Return CurrentAsset
            Case "PPE" : Return FixedAsset
            Case "INTANGIBLE_ASSET",
                 "LONG_TERM_INVESTMENT",
                 "OTHER_NONCURRENT_ASSET" : Return NonCurrentAsset
            Case "TRADE_PAYABLES" : Return Payable
            Case "SHORT_TERM_BORROWING",
                 "OTHER_CURRENT_LIABILITY" : Return CurrentLiability
            Case "LONG_TERM_BORROWING",
                 "OTHER_NONCURRENT_LIABILITY" : Return NonCurrentLiability
        End Select
        ' Any position code with the EQUITY_ prefix is equity. This runs after the exact position
        ' cases above.
        If position.StartsWith("EQUITY_", StringComparison.Ordinal) Then
            Return Equity
        End If
        ' The performance code is consulted only when the position matched nothing above. An
        ' unknown or empty position with a P&L performance code still resolves.
        Select Case performance
            Case "REVENUE" : Return Income
            Case "OTHER_OPERATING_INCOME",
                 "INVESTING_INCOME",
                 "FINANCE_INCOME" : Return OtherIncome
            Case "COST_OF_SALES" : Return CostOfRevenue
            Case "DISTRIBUTION_EXPENSE",
                 "ADMIN_EXPENSE",
                 "OTHER_OPERATING_EXPENSE",
                 "INVESTING_EXPENSE",
                 "FINANCE_COST",
                 "INCOME_TAX" : Return Expense
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Direct class from a sub-ledger's party type
    ''' (فهرس تصنيف الأستاذ المساعد). Returns "" when the party type
    ''' does not determine a class.
    ''' </summary>
    Public Shared Function SubLedgerCode(ByVal partyType As String) As String
        ' Trimmed and upper-cased, so "customer " matches CUSTOMER. A null party type falls to
        ' Case Else.
        Select Case (If(partyType, "").Trim()).ToUpperInvariant()
            Case "CUSTOMER", "MANDOB", "OTHERMADEN", "HOSPITALCOMPANY"
                ' The hospital company is a customer-side party (receivable),
                ' the hospital doctor a supplier-side party (payable).
                Return Receivable
            Case "SUPPLIER", "OTHERDAEN", "HOSPITALDOCTOR"
                Return Payable
            Case "EMPLOYEE", "CUSTODY"
                Return CurrentAsset
            Case "PARTNER"
                Return Equity
            Case "EXPENSE"
                Return Expense
            Case "REVENUE"
                Return Income
            Case "CONTRACTOR"
                Return Payable
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Derives a classification suggestion for every supplied account.
    ''' Parent accounts are resolved before their children so ancestor
    ''' context is always available.
    ''' </summary>
    Public Shared Function Classify(ByVal request As SilaAccountClassRequest) _
                                    As Dictionary(Of Long, SilaAccountClassSuggestion)
        Dim suggestions As New Dictionary(Of Long, SilaAccountClassSuggestion)()
        ' A null request or account list gives an empty dictionary, never Nothing.
        If request Is Nothing OrElse request.Accounts Is Nothing Then
            Return suggestions
        End If

        Dim accounts As New Dictionary(Of Long, SilaAccountClassInput)()
        For Each account In request.Accounts
            ' Accounts with TreeID <= 0 are dropped. For a repeated TreeID, the first occurrence
            ' in request.Accounts wins.
            If account IsNot Nothing AndAlso account.TreeID > 0 AndAlso
               Not accounts.ContainsKey(account.TreeID) Then
                accounts.Add(account.TreeID, account)
            End If
        Next
        Dim anchors As New Dictionary(Of Long, SilaAccountClassAnchor)()
        If request.Anchors IsNot Nothing Then
            For Each anchor In request.Anchors
                ' Anchors with an unknown code are dropped here, so Normalize(anchor.Code) in
                ' ClassifyOne always yields a non-empty constant. The first anchor per TreeID
                ' wins.
                If anchor IsNot Nothing AndAlso anchor.TreeID > 0 AndAlso
                   IsKnown(anchor.Code) AndAlso Not anchors.ContainsKey(anchor.TreeID) Then
                    anchors.Add(anchor.TreeID, anchor)
                End If
            Next
        End If

        ' Roots with a single-digit number record their side, taken from
        ' the root's name; it seeds the fixed-position rules.
        Dim rootSides As New Dictionary(Of String, String)(StringComparer.Ordinal)
        For Each account In accounts.Values
            ' A root here is any account with no positive parent ID, or whose parent is not in the
            ' supplied set. A partial load therefore treats its topmost loaded nodes as roots.
            If account.TreeParentID <= 0 OrElse
               Not accounts.ContainsKey(account.TreeParentID) Then
                Dim rootNumber As String = (If(account.TreeNum, "")).Trim()
                ' Only one-digit numbers register. If two such roots share a digit, the one
                ' enumerated first sets the side.
                If rootNumber.Length = 1 AndAlso Char.IsDigit(rootNumber(0)) AndAlso
                   Not rootSides.ContainsKey(rootNumber) Then
                    ' An unrecognized root name records "" as the side. That empty side still
                    ' occupies the digit and later blocks every number rule under it.
                    rootSides.Add(rootNumber, RootSide(account.TreeName))
                End If
            End If
        Next

        ' In acyclic data every parent has a lower depth than its children, so it is classified
        ' first. Passing suggestions as done lets ClassifyOne read the parent's result.
        For Each account In OrderByDepth(accounts)
            suggestions(account.TreeID) = ClassifyOne(account, accounts, anchors,
                                                      rootSides, suggestions,
                                                      request.ChartMode)
        Next
        Return suggestions
    End Function

    ''' <summary>
    ''' Each block returns as soon as it yields a non-empty code, so the order of the blocks is the
    ''' priority order. A stored class with StoredManual False is ignored entirely.
    ''' </summary>
    Private Shared Function ClassifyOne(ByVal account As SilaAccountClassInput,
                                        ByVal accounts As Dictionary(Of Long, SilaAccountClassInput),
                                        ByVal anchors As Dictionary(Of Long, SilaAccountClassAnchor),
                                        ByVal rootSides As Dictionary(Of String, String),
                                        ByVal done As Dictionary(Of Long, SilaAccountClassSuggestion),
                                        ByVal chartMode As Integer) As SilaAccountClassSuggestion
        If account.StoredManual AndAlso IsKnown(account.StoredClass) Then
            Return Suggest(account, Normalize(account.StoredClass),
                           SilaAccountClassSource.Manual)
        End If

        Dim anchor As SilaAccountClassAnchor = Nothing
        If anchors.TryGetValue(account.TreeID, anchor) Then
            ' The suggestion reports whatever source the anchor carries, not one fixed source.
            Return Suggest(account, Normalize(anchor.Code), anchor.Source)
        End If

        Dim parent As SilaAccountClassInput = Nothing
        ' hasParent is False when the parent ID points outside the supplied accounts. That also
        ' disables inheritance below, and the node is then treated as a root by the structural
        ' floor.
        Dim hasParent As Boolean = account.TreeParentID > 0 AndAlso
                                   accounts.TryGetValue(account.TreeParentID, parent)

        ' STRUCTURAL CHART-OF-ACCOUNTS FLOOR (chart mode 2 only): in a
        ' pure numeric chart the account's position NUMBER decides its
        ' class. It yields to the manual class and the anchors, which
        ' were consulted first.
        If chartMode = 2 Then
            ' A parentless node passes Nothing, so StructuralNumberCode applies its one-digit root
            ' rule instead of the prefix-extension check.
            Dim numberCode As String = StructuralNumberCode(account,
                If(hasParent, parent, Nothing), rootSides)
            If numberCode.Length > 0 Then
                Return Suggest(account, numberCode,
                               SilaAccountClassSource.ChartNumber)
            End If
        End If

        ' INHERITANCE: the parent's class applies to the branch, except
        ' when the parent's class is not strict and the child's name
        ' carries a keyword of a different class on the same
        ' balance-sheet/P&L side — a child is more specific than its
        ' container.
        Dim parentDone As SilaAccountClassSuggestion = Nothing
        ' The parent's suggestion is normally present because of depth order. If the parent's code
        ' is empty, the child skips inheritance and falls through to its own name and tree type.
        If hasParent AndAlso done.TryGetValue(parent.TreeID, parentDone) AndAlso
           parentDone.Code.Length > 0 Then
            Dim parentCode As String = parentDone.Code
            If Not StrictCodes.Contains(parentCode) Then
                ' Example: the parent is expense, which is not strict, and the child's name hits
                ' the depreciation row. Both codes are P&L, so the child gets depreciation from
                ' Keyword. A child keyword of manufacturing under an expense parent fails SameSide
                ' and inherits expense.
                Dim childKeyword As String = KeywordCode(account.TreeName)
                If childKeyword.Length > 0 AndAlso
                   childKeyword <> parentCode AndAlso
                   SameSide(childKeyword, parentCode) Then
                    Return Suggest(account, childKeyword,
                                   SilaAccountClassSource.Keyword)
                End If
            End If
            ' Reached when the parent is strict, the child has no keyword, or the keyword equals
            ' the parent's code or lies on the other side. Every descendant of a strict node
            ' therefore keeps that node's class, unless something earlier in the chain overrides
            ' it.
            Return Suggest(account, parentCode,
                           SilaAccountClassSource.Ancestor)
        End If

        ' Runs only for accounts without a classified parent, meaning roots or children of
        ' unclassified parents.
        Dim nameCode As String = KeywordCode(account.TreeName)
        If nameCode.Length > 0 Then
            Return Suggest(account, nameCode, SilaAccountClassSource.Keyword)
        End If

        Dim typeCode As String = TreeTypeCode(account.TreeType, account.IsMa, account.IsDa)
        If typeCode.Length > 0 Then
            Return Suggest(account, typeCode, SilaAccountClassSource.TreeType)
        End If

        ' When every source is empty, the account gets code "" with source None.
        Return Suggest(account, "", SilaAccountClassSource.None)
    End Function

    Private Shared Function Suggest(ByVal account As SilaAccountClassInput,
                                    ByVal code As String,
                                    ByVal source As SilaAccountClassSource) _
                                    As SilaAccountClassSuggestion
        Return New SilaAccountClassSuggestion With {
            .TreeID = account.TreeID,
            .Code = If(code, ""),
            .Source = If(String.IsNullOrEmpty(code), SilaAccountClassSource.None, source)}
    End Function

    ''' <summary>
    ''' Depth counts hops up to the topmost ancestor present in the dictionary. The walk stops at a
    ''' missing parent, at a node already visited (a cycle), or after 32 hops.
    ''' </summary>
    Private Shared Function OrderByDepth(ByVal accounts As Dictionary(Of Long, SilaAccountClassInput)) _
                                         As IEnumerable(Of SilaAccountClassInput)
        Dim depths As New Dictionary(Of Long, Integer)()
        For Each account In accounts.Values
            Dim depth As Integer = 0
            Dim current As SilaAccountClassInput = account
            Dim walked As New HashSet(Of Long)()
            ' walked = depth guard against cyclic data only
            While current.TreeParentID > 0 AndAlso accounts.ContainsKey(current.TreeParentID) AndAlso
                  walked.Add(current.TreeID) AndAlso depth < 32
                current = accounts(current.TreeParentID)
                depth += 1
            End While
            depths(account.TreeID) = depth
        Next
        ' Equal depths sort by TreeID, so the visiting order is deterministic. ToList fixes the
        ' order before Classify begins filling suggestions.
        Return accounts.Values.OrderBy(Function(account) depths(account.TreeID)).
                                   ThenBy(Function(account) account.TreeID).ToList()
    End Function

    ''' <summary>
    ''' Structural floor for a pure multi-level numeric chart. A number
    ''' must extend its parent's number (or be a one-digit root); the
    ''' first rule whose prefix matches decides, and the rule is
    ''' abandoned when the containing root's side differs from the
    ''' side the rule pins.
    ''' </summary>
    Private Shared Function StructuralNumberCode(ByVal account As SilaAccountClassInput,
                                                 ByVal parent As SilaAccountClassInput,
                                                 ByVal rootSides As Dictionary(Of String, String)) _
                                                 As String
        Dim number As String = (If(account.TreeNum, "")).Trim()
        ' Only numbers of one to three characters, each a decimal digit, take part. Longer or
        ' mixed numbers get no structural class.
        If number.Length = 0 OrElse number.Length > 3 OrElse
           Not number.All(Function(ch) Char.IsDigit(ch)) Then
            Return ""
        End If

        If parent IsNot Nothing Then
            Dim parentNumber As String = (If(parent.TreeNum, "")).Trim()
            ' A child must extend its parent's number. Under parent "11", child "113" passes,
            ' while "121" or another "11" fails and the floor is skipped.
            If Not (parentNumber.Length <> 0 AndAlso
                    number.StartsWith(parentNumber, StringComparison.Ordinal) AndAlso
                    number.Length > parentNumber.Length) Then
                Return ""
            End If
        ElseIf number.Length <> 1 Then
            ' A node with no parent in the set counts only when its number is a single digit.
            Return ""
        End If

        Dim containingSide As String = Nothing
        ' The first digit selects the root side recorded in Classify. If no root recorded that
        ' digit, there is no structural class.
        If Not rootSides.TryGetValue(number.Substring(0, 1), containingSide) Then
            Return ""
        End If
        ' Worked example: number "114" whose root "1" has side asset. Rules "111" to "113" fail,
        ' "114" matches with side asset, so the result is inventory. Number "118" has no
        ' three-digit rule, so "11" matches and gives current_asset.
        For ruleIndex As Integer = 0 To NumberRules.GetLength(0) - 1
            Dim rulePrefix As String = NumberRules(ruleIndex, 0)
            If number.StartsWith(rulePrefix, StringComparison.Ordinal) AndAlso
               number.Length >= rulePrefix.Length Then
                If Not String.Equals(containingSide, NumberRules(ruleIndex, 1),
                                     StringComparison.Ordinal) Then
                    ' A side mismatch on the first matching prefix abandons the floor; later,
                    ' shorter rules are not tried. Example: if root "1" has side liability, "118"
                    ' matches "11" (asset) and returns "".
                    Return ""
                End If
                Return NumberRules(ruleIndex, 2)
            End If
        Next
        ' Reached when no prefix matches, for example when the first digit is 7, 8, 9 or 0.
        Return ""
    End Function

    ' Side names of a financial-statement root, for the structural floor.
    Private Const Asset As String = "asset"
    ''' <summary>
    ''' These side names match the second column of NumberRules. RootSide can also return equity,
    ''' which no rule pins, so every number under an equity-named root gets no structural class.
    ''' </summary>
    Private Const Liability As String = "liability"

    ''' <summary>
    ''' Resolves a financial-statement root's side from its name.
    ''' The root's side is known independently of the root's own
    ''' class, so it seeds the structural floor without a circular
    ''' dependency.
    ''' </summary>
    Public Shared Function RootSide(ByVal name As String) As String
        ' The checks run in order, so the equity phrase is tested before the broader groups. A
        ' name matching none of them returns "".
        Dim text As String = NormalizeText(name)
        If StartsAnyWord(text, {"حقوق ملكيه"}) Then
            Return Equity
        ElseIf StartsAnyWord(text, {"اصول", "موجودات"}) Then
            Return Asset
        ElseIf StartsAnyWord(text, {"خصوم", "التزامات", "مطلوبات"}) Then
            Return Liability
        ElseIf StartsAnyWord(text, {"مصروف", "مصاريف", "نفقات"}) Then
            Return Expense
        ElseIf StartsAnyWord(text, {"ايراد"}) Then
            Return Income
        ElseIf StartsAnyWord(text, {"تصنيع", "تشغيل"}) Then
            Return Manufacturing
        ElseIf StartsAnyWord(text, {"حسابات ختاميه", "ختامي"}) Then
            Return "closing"
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Keyword floor: the first matching row of KeywordTable wins.
    ''' </summary>
    Public Shared Function KeywordCode(ByVal name As String) As String
        ' Keywords match at the start of any word and also match longer words that begin with
        ' them. An empty or null name returns "" without scanning the table.
        Dim text As String = NormalizeText(name)
        If text.Length = 0 Then
            Return ""
        End If
        For Each row In KeywordTable
            If StartsAnyWord(text, row.Item2) Then
                Return row.Item1
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Final floor based on the account's tree type. For trading /
    ''' profit-and-loss and balance-sheet types a credit-only account
    ''' (credit flag set, debit flag not set) picks the credit class.
    ''' </summary>
    Public Shared Function TreeTypeCode(ByVal treeType As String,
                                        ByVal isMa As Boolean,
                                        ByVal isDa As Boolean) As String
        ' An empty tree type gives "" before the credit flags are considered.
        Dim text As String = NormalizeText(treeType)
        If text.Length = 0 Then
            Return ""
        End If

        ' isCredit needs isDa set and isMa clear. Both set or both clear count as debit. For a
        ' balance-sheet type, isDa alone gives current_liability and both flags give
        ' current_asset.
        Dim isCredit As Boolean = isDa AndAlso
            Not isMa

        If StartsAnyWord(text, {"حسابات ختاميه"}) Then
            Return CurrentYearEarnings
        ElseIf StartsAnyWord(text, {"تشغيل"}) Then
            Return Manufacturing
        ElseIf StartsAnyWord(text, {"متاجره", "ارباح وخسائر"}) Then
            Return If(isCredit, Income, Expense)
        ElseIf StartsAnyWord(text, {"ميزانيه"}) Then
            Return If(isCredit, CurrentLiability, CurrentAsset)
        End If
        ' Types matching none of the four groups fall back to the keyword table, applied to the
        ' tree type's own text.
        Return KeywordCode(treeType)
    End Function

    Private Shared Function SameSide(ByVal first As String, ByVal second As String) As Boolean
        ' AndAlso binds tighter than OrElse, so this reads as (both balance-sheet) or (both P&L).
        ' manufacturing and current_year_earnings belong to neither set and never count as the
        ' same side.
        Return BalanceSheetCodes.Contains(first) AndAlso BalanceSheetCodes.Contains(second) OrElse
               ProfitAndLossCodes.Contains(first) AndAlso ProfitAndLossCodes.Contains(second)
    End Function

    ''' <summary>
    ''' Account names and keywords both pass through here, the keywords via the cache, so they are
    ''' always compared in the same form.
    ''' </summary>
    Public Shared Function NormalizeText(ByVal value As String) As String
        Dim source As String = If(value, "").Trim()
        If source.Length = 0 Then
            Return ""
        End If

        Dim builder As New StringBuilder(source.Length)
        For Each ch As Char In source
            Select Case ch
                Case ChrW(&H64B) To ChrW(&H65F), ChrW(&H670), ChrW(&H640)
                    ' harakat, superscript alef, and tatweel are orthographic noise
                Case ChrW(&H622), ChrW(&H623), ChrW(&H625), ChrW(&H671)
                    builder.Append("ا"c) ' آ أ إ ٱ
                Case ChrW(&H649), ChrW(&H6CC)
                    builder.Append("ي"c) ' ى ی
                Case ChrW(&H629)
                    builder.Append("ه"c) ' ة
                Case ChrW(&H624)
                    builder.Append("و"c) ' ؤ
                Case ChrW(&H626)
                    builder.Append("ي"c) ' ئ
                ' Punctuation becomes a space, so hyphenated or bracketed parts turn into separate
                ' words, each of which can start a keyword match.
                Case "("c, ")"c, ","c, "-"c, "."c, "/"c, ":"c, "\"c, "_"c, "«"c, "»"c, "،"c
                    builder.Append(" "c)
                Case Else
                    ' All other characters are lower-cased invariantly, which makes Latin text
                    ' case-insensitive.
                    builder.Append(Char.ToLowerInvariant(ch))
            End Select
        Next
        ' Words longer than three letters lose a leading definite article
        ' ("التصنيع" ~ "تصنيع"); the length guard keeps short roots intact.
        Dim words As String() = builder.ToString().Split(
            {" "c, ControlChars.Tab, ChrW(160)}, StringSplitOptions.RemoveEmptyEntries)
        ' This runs after the letter folding, so a word starting with a hamza-carrying alef plus
        ' lam is already plain "ال" and loses the article too.
        For wordIndex As Integer = 0 To words.Length - 1
            If words(wordIndex).Length > 3 AndAlso
               words(wordIndex).StartsWith("ال", StringComparison.Ordinal) Then
                words(wordIndex) = words(wordIndex).Substring(2)
            End If
        Next
        ' Rejoining with single spaces collapses runs of spaces, tabs and non-breaking spaces.
        ' StartsAnyWord's space-prefix matching relies on that.
        Return String.Join(" ", words)
    End Function

    Private Shared Function StartsAnyWord(ByVal normalizedText As String,
                                          ByVal keywords As IEnumerable(Of String)) _
                                          As Boolean
        If String.IsNullOrEmpty(normalizedText) Then
            Return False
        End If

        ' The leading space lets a match at the very start of the text count as a word start. Each
        ' cached keyword also carries a leading space, so it can only be found right after a
        ' space.
        Dim casedText As String = " " & normalizedText
        For Each keyword In keywords
            Dim normalizedKeyword As String = Nothing
            ' The lock covers only the cache read and fill. The substring search below runs
            ' outside it.
            SyncLock KeywordSync
                If Not NormalizedKeywords.TryGetValue(keyword, normalizedKeyword) Then
                    normalizedKeyword = " " & NormalizeText(keyword)
                    NormalizedKeywords(keyword) = normalizedKeyword
                End If
            End SyncLock
            ' The length check skips keywords that normalize to nothing (just the added space),
            ' which would otherwise match any text.
            If normalizedKeyword.Length > 1 AndAlso
               casedText.IndexOf(normalizedKeyword, StringComparison.Ordinal) >= 0 Then
                Return True
            End If
        Next
        Return False
    End Function
End Class
