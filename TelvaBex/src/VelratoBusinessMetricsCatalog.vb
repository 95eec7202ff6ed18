' Maps free-text measure requests, mostly Arabic with some English, to one of a fixed set of
' canonical measure names, and keeps a catalog of those measures' definitions. BuildDefinitions
' fills the shared _definitions dictionary once, during type initialization. GetDefinition looks
' names up in that dictionary. NormalizeMeasure matches a caller's value against the dictionary's
' keys and synonyms, then falls back to InferMetric, which picks a measure from domain, action,
' detail level and keyword tests on the user text. BuildPromptBlock renders the canonical names
' and a rule about sales totals as plain text, and the private constructor keeps the all-shared
' class from being instantiated.
Imports System.Globalization
Imports System.Text

Public NotInheritable Class VelratoBusinessMetricsCatalog
    ''' <summary>
    ''' Shared initializers run in declaration order, so this dictionary is built before
    ''' ItemCountTerms is assigned; BuildDefinitions must not read ItemCountTerms or any other field
    ''' declared below it, or it would see Nothing.
    ''' </summary>
    Private Shared ReadOnly _definitions As Dictionary(Of String, SilaMetricDefinition) = BuildDefinitions()

    Private Sub New()
    End Sub

    Public Shared Function GetDefinition(name As String) As SilaMetricDefinition
        ' Trimming matters because keys carry no surrounding spaces; case would be ignored anyway
        ' by the dictionary's OrdinalIgnoreCase comparer.
        Dim cleanName = (If(name, "")).Trim().ToLowerInvariant()
        ' Null, blank or unknown names give Nothing instead of the KeyNotFoundException a direct
        ' indexer read would throw.
        If cleanName = "" OrElse Not _definitions.ContainsKey(cleanName) Then Return Nothing
        Return _definitions(cleanName)
    End Function

    Public Shared Function NormalizeMeasure(value As String, domain As String, action As String, userText As String, detailLevel As String) As String
        Dim safeDomain = (If(domain, "")).Trim().ToLowerInvariant()
        Dim safeAction = (If(action, "")).Trim().ToLowerInvariant()
        ' This domain and action pair wins before value is examined, so a count request on items
        ' or inventory yields item_count whatever measure text was supplied.
        If (safeDomain = "items" OrElse safeDomain = "inventory") AndAlso safeAction = "count" Then
            Return "item_count"
        End If

        ' Keys and English synonyms are lowercase, so the value is lowercased after
        ' NormalizeArabic to compare against them.
        Dim clean = VelratoCanonicalTerms.NormalizeArabic(If(value, "")).ToLowerInvariant()
        If clean <> "" Then
            ' The report check runs before the synonym search so report phrasing is settled here
            ' rather than by synonym length.
            If SilaBusinessRules.IsInventoryValueReportRequestText(clean) Then
                Return "inventory_value_report"
            End If

            ' The longest synonym found names the most specific measure.
            Dim bestKey = ""
            ' Example: for "statement with items", the synonym "statement" (9 characters) of
            ' account_statement and "statement with items" (20) of account_statement_with_items
            ' can both match; the 20-character one ends as bestKey.
            Dim bestLength = 0
            For Each pair In _definitions
                ' An exact key match returns at once, even if another entry already produced a
                ' longer synonym match earlier in the loop.
                If clean = pair.Key Then Return pair.Key
                If pair.Value.Synonyms Is Nothing Then Continue For
                For Each synonym In pair.Value.Synonyms
                    ' The strict greater-than keeps the first entry enumerated when two synonyms
                    ' of equal length both match.
                    If synonym.Length > bestLength AndAlso VelratoCanonicalTerms.ContainsAny(clean, synonym) Then
                        bestKey = pair.Key
                        bestLength = synonym.Length
                    End If
                Next
            Next
            ' Without any key or synonym match, control falls through to inference from domain,
            ' action and user text.
            If bestKey <> "" Then Return bestKey
        End If

        ' The raw domain and action are passed on; InferMetric trims and lowercases them again
        ' itself, and its result may be an empty string.
        Return InferMetric(domain, action, userText, detailLevel)
    End Function

    ''' <summary>
    ''' The domain picks the branch, then keyword lists are tested against the user text in a fixed
    ''' order where the first hit wins; action and detail level only serve as alternatives to
    ''' keywords. The user text is not normalized in this method, so matching depends on ContainsAny
    ''' with the text as given.
    ''' </summary>
    Public Shared Function InferMetric(domain As String, action As String, userText As String, detailLevel As String) As String
        Dim d = (If(domain, "")).Trim().ToLowerInvariant()
        Dim a = (If(action, "")).Trim().ToLowerInvariant()
        Dim text = If(userText, "")
        Dim detail = (If(detailLevel, "")).Trim().ToLowerInvariant()

        Select Case d
            Case "sales"
                ' Analytics phrasing is checked first even for sales, so requests such as best or
                ' least sold items map to the inventory analytics measures.
                Dim inventoryAnalyticsMeasure = SilaBusinessRules.DetectInventoryAnalyticsMeasure(text)
                If inventoryAnalyticsMeasure <> "" Then Return inventoryAnalyticsMeasure
                Dim salesProfitTerms = New String() {"ارباح فواتير المبيعات", "أرباح فواتير المبيعات", "ربح فواتير المبيعات", "هامش ربح المبيعات", "تقرير ربح المبيعات", "profit"}
                ' Profit comes before count because the profit phrases contain the invoice word
                ' فواتير, which would otherwise select sales_invoice_count on the next line.
                If VelratoCanonicalTerms.ContainsAny(text, salesProfitTerms) Then Return "sales_invoice_profit_report"
                ' Any invoice word selects count, so a text holding both an invoice word and a
                ' detail word yields sales_invoice_count, not sales_lines.
                If VelratoCanonicalTerms.ContainsAny(text, New String() {"عدد", "كم فاتورة", "فاتوره", "فواتير"}) OrElse a = "count" Then Return "sales_invoice_count"
                If VelratoCanonicalTerms.ContainsAny(text, New String() {"تفصيل", "تفصيلي", "حركة", "بنود", "اصناف", "أصناف"}) OrElse a = "detail" OrElse detail = "detail" Then Return "sales_lines"
                Return "total_sales_value"

            Case "purchases"
                ' Purchases always map to one measure, whatever the action or text.
                Return "purchase_total"

            Case "items", "inventory"
                Dim inventoryAnalyticsMeasure = SilaBusinessRules.DetectInventoryAnalyticsMeasure(text)
                If inventoryAnalyticsMeasure <> "" Then Return inventoryAnalyticsMeasure
                ' ItemCountTerms holds more question forms than the item_count synonyms.
                If VelratoCanonicalTerms.ContainsAny(text, ItemCountTerms) OrElse a = "count" Then Return "item_count"
                ' Movement is tested before balance, so a text such as حركة المخزون, which also
                ' contains the balance term مخزون, yields item_movement.
                If VelratoCanonicalTerms.ContainsAny(text, New String() {"حركة", "تحرك", "دخل", "خرج", "وارد", "صادر", "وارد وصادر"}) OrElse a = "movement" Then Return "item_movement"
                If VelratoCanonicalTerms.ContainsAny(text, New String() {"سعر", "اسعار", "سعر البيع"}) Then Return "item_price"
                ' This test has to stay ahead of the balance test, whose term مخزون also occurs
                ' inside قيمة المخزون when ContainsAny matches substrings.
                If VelratoCanonicalTerms.ContainsAny(text, New String() {"قيمه المخزون", "قيمة المخزون", "inventory value"}) Then Return "inventory_value"
                If VelratoCanonicalTerms.ContainsAny(text, New String() {"رصيد", "كمية", "متوفر", "نفد", "مخزون"}) OrElse a = "balance" Then Return "item_balance"
                ' Items text that matches none of the lists falls back to master details.
                Return "item_details"

            Case "receipts"
                ' Batch wording is checked before single-receipt wording, so a request that fits
                ' both yields the batch measure.
                If SilaBusinessRules.IsReceiptDetailBatchRequestText(text) Then Return "receipt_detail_batch"
                If SilaBusinessRules.IsReceiptDetailSingleRequestText(text) Then Return "receipt_detail"
                Return "receipt_movement_report"

            Case "journals"
                ' Grouped wording is checked first; every other journal request becomes the plain
                ' movement report.
                If SilaBusinessRules.IsJournalMovementGroupReportRequestText(text) Then Return "journal_movement_group_report"
                Return "journal_movement_report"

            Case "invoices"
                ' As with receipts, batch detection takes precedence over single-invoice
                ' detection.
                If SilaBusinessRules.IsInvoiceDetailBatchRequestText(text) Then Return "invoice_detail_batch"
                If SilaBusinessRules.IsInvoiceDetailSingleRequestText(text) Then Return "invoice_detail"
                Return "invoice_movement_report"

            Case "accounts"
                Dim customerContactTerms = New String() {"هاتف", "هواتف", "جوال", "جوالات", "موبايل", "تلفون", "تليفون", "أرقام هواتف", "ارقام هواتف", "أرقام العملاء", "ارقام العملاء"}
                ' Contact terms are tested first, so a request for customers' phone numbers never
                ' reaches the group, statement or debtor branches.
                If VelratoCanonicalTerms.ContainsAny(text, customerContactTerms) Then Return "customer_contacts"

                Dim accountGroupTerms = New String() {"النقدية بالخزائن", "الخزائن", "النقدية بالمصارف", "البنوك", "الموظفين", "موظفين", "الموظفون", "موظفون", "الموظف"}
                ' These terms are all among the account_group_balance_report synonyms, so both
                ' routes reach the same measure.
                If VelratoCanonicalTerms.ContainsAny(text, accountGroupTerms) Then Return "account_group_balance_report"

                ' The statement or movement action enters this branch without any keyword; the
                ' items check then splits plain statements from statements with item rows.
                If VelratoCanonicalTerms.ContainsAny(text, New String() {"كشف حساب", "بيان حساب", "حركة حساب", "statement"}) OrElse a = "statement" OrElse a = "movement" Then
                    If IsAccountStatementWithItemsText(text) Then Return "account_statement_with_items"
                    Return "account_statement"
                End If

                If VelratoCanonicalTerms.ContainsAny(text, New String() {"المدينين", "المدينون", "العملاء المدينين", "ديون العملاء", "مديونية", "debtor", "debtors"}) Then
                    ' Ranking words win over count and total words inside the debtor branch.
                    If VelratoCanonicalTerms.ContainsAny(text, New String() {"اكبر", "أكبر", "اعلى", "أعلى", "اكثر", "أكثر", "top", "highest", "most"}) Then Return "top_debtors"
                    ' Count is chosen only when no total word is present. Example: text with both
                    ' عدد and اجمالي skips count and yields debtor_customers_total_balance, and so
                    ' does action "count" combined with a total word.
                    If Not VelratoCanonicalTerms.ContainsAny(text, New String() {"اجمالي", "إجمالي", "مجموع", "total", "sum"}) Then
                        If a = "count" OrElse VelratoCanonicalTerms.ContainsAny(text, New String() {"كم عدد", "عدد"}) Then Return "debtor_customers_count"
                    End If
                    If a = "aggregate" OrElse VelratoCanonicalTerms.ContainsAny(text, New String() {"اجمالي", "إجمالي", "مجموع", "total", "sum"}) Then Return "debtor_customers_total_balance"
                    Return "debtor_customers"
                End If

                ' The ranking action alone reaches top_debtors even without any debtor keyword.
                If a = "ranking" Then Return "top_debtors"
                Return "account_balance"
        End Select

        ' Only domains outside the listed cases reach this line, because every case branch
        ' returns; an empty or null domain also gets the empty string.
        Return ""
    End Function

    ''' <summary>
    ''' Both a statement word and an items phrase are needed; the bare word كشف counts as a
    ''' statement word here, and empty or null text returns False.
    ''' </summary>
    Private Shared Function IsAccountStatementWithItemsText(text As String) As Boolean
        Dim clean = VelratoCanonicalTerms.NormalizeArabic(If(text, ""))
        If clean = "" Then Return False
        Dim hasStatement = VelratoCanonicalTerms.ContainsAny(clean, New String() {"كشف حساب", "بيان حساب", "كشف", "statement"})
        If Not hasStatement Then Return False
        Return VelratoCanonicalTerms.ContainsAny(clean, New String() {"ومعه اصنافه", "ومعه أصنافه", "مع الاصناف", "مع الأصناف", "بكل الاصناف", "بكل الأصناف", "with items"})
    End Function

    ''' <summary>
    ''' The list is written out by hand rather than generated from _definitions; it names the same
    ''' 36 measures that BuildDefinitions registers, so a measure added there must also be added
    ''' here.
    ''' </summary>
    Public Shared Function BuildPromptBlock() As String
        Dim builder As New StringBuilder()
        builder.AppendLine("Canonical measures:")
        builder.AppendLine("- total_sales_value")
        builder.AppendLine("- sales_invoice_count")
        builder.AppendLine("- sales_lines")
        builder.AppendLine("- sales_invoice_profit_report")
        builder.AppendLine("- item_count")
        builder.AppendLine("- item_balance")
        builder.AppendLine("- item_price")
        builder.AppendLine("- item_details")
        builder.AppendLine("- item_movement")
        builder.AppendLine("- least_sold_items")
        builder.AppendLine("- most_sold_items")
        builder.AppendLine("- unsold_items")
        builder.AppendLine("- slow_moving_items")
        builder.AppendLine("- stagnant_items")
        builder.AppendLine("- overstock_slow_moving")
        builder.AppendLine("- low_stock_items")
        builder.AppendLine("- out_of_stock_items")
        builder.AppendLine("- item_profitability")
        builder.AppendLine("- account_balance")
        builder.AppendLine("- account_statement")
        builder.AppendLine("- account_statement_with_items")
        builder.AppendLine("- customer_contacts")
        builder.AppendLine("- account_group_balance_report")
        builder.AppendLine("- debtor_customers")
        builder.AppendLine("- debtor_customers_count")
        builder.AppendLine("- debtor_customers_total_balance")
        builder.AppendLine("- top_debtors")
        builder.AppendLine("- purchase_total")
        builder.AppendLine("- inventory_value")
        builder.AppendLine("- inventory_value_report")
        builder.AppendLine("- journal_movement_report")
        builder.AppendLine("- journal_movement_group_report")
        builder.AppendLine("- receipt_movement_report")
        builder.AppendLine("- receipt_detail")
        builder.AppendLine("- receipt_detail_batch")
        builder.AppendLine("- invoice_movement_report")
        ' The closing rule keeps total_sales_value and business_pulse apart and warns that Kmia
        ' times Sar is not a sales total.
        builder.AppendLine("total_sales_value is base-currency gross sales before header discount, from the native invoice allocation provider. business_pulse reports net header sales after discount and returns. Never substitute one measure for the other; Kmia is base quantity and Sar is base price per selected unit, so Kmia*Sar is not a sales total.")
        ' TrimEnd drops the line break left by the last AppendLine.
        Return builder.ToString().TrimEnd()
    End Function

    Private Shared Function BuildDefinitions() As Dictionary(Of String, SilaMetricDefinition)
        ' Lookups by GetDefinition ignore case through this comparer.
        Dim d As New Dictionary(Of String, SilaMetricDefinition)(StringComparer.OrdinalIgnoreCase)
        AddDefinition(d, "total_sales_value", "sales", "aggregate", "summary", "Official VELRATO sales total based on line totals from TblFatoraHaraka with TblFatora header filters.", New String() {"اجمالي المبيعات", "إجمالي المبيعات", "قيمة المبيعات", "مجموع المبيعات", "total sales", "sales total"})
        AddDefinition(d, "sales_invoice_count", "sales", "count", "summary", "Count distinct sales invoices by TblFatora.FatoraID.", New String() {"عدد فواتير المبيعات", "عدد المبيعات", "sales count", "invoice count"})
        AddDefinition(d, "sales_lines", "sales", "detail", "detail", "Detailed sales lines from ViewFatora.", New String() {"تفاصيل المبيعات", "حركة المبيعات", "بنود المبيعات", "sales lines"})
        ' These phrases overlap salesProfitTerms in InferMetric; the two lists are separate
        ' arrays, so an edit to one is not reflected in the other.
        Dim salesInvoiceProfitSynonyms = New String() {"ارباح فواتير المبيعات", "أرباح فواتير المبيعات", "ربح فواتير المبيعات", "تقرير ربح المبيعات", "هامش ربح المبيعات", "sales invoice profit", "sales profit"}
        AddDefinition(d, "sales_invoice_profit_report", "sales", "list", "detail", "Sales invoice profit report from TblFatora + TblFatoraHaraka using VELRATO invoice profit formulas.", salesInvoiceProfitSynonyms)

        AddDefinition(d, "item_count", "items", "count", "summary", "Count all non-deleted items from TblItem.", New String() {"عدد الاصناف", "عدد الأصناف", "كم صنف", "count items", "item count"})
        AddDefinition(d, "item_balance", "items", "balance", "summary", "Current stock quantity from TblItem.ItemMelsavel.", New String() {"رصيد الصنف", "كمية الصنف", "المتوفر", "stock quantity"})
        AddDefinition(d, "item_price", "items", "lookup", "summary", "Current sales price from TblItem.ItemSar.", New String() {"سعر الصنف", "price", "item price"})
        AddDefinition(d, "item_details", "items", "detail", "detail", "Item master details from TblItem.", New String() {"بيانات الصنف", "تفاصيل الصنف", "item details"})
        AddDefinition(d, "item_movement", "items", "movement", "detail", "Item movement using TblFatoraHaraka + TblFatora with strict join rule.", New String() {"حركة الصنف", "حركة صنف", "حركة المخزون", "حركة المخزن", "وارد وصادر الصنف", "وارد وصادر المخزون", "item movement", "inventory movement"})

        AddDefinition(d, "account_balance", "accounts", "balance", "summary", "Net balance using ViewQaidHaraka and Currma/Currda.", New String() {"رصيد الحساب", "account balance", "صافي الرصيد"})
        AddDefinition(d, "account_statement", "accounts", "statement", "detail", "Account statement using ViewQaidHaraka only.", New String() {"كشف حساب", "بيان حساب", "statement"})
        AddDefinition(d, "account_statement_with_items", "accounts", "statement", "detail", "Account statement with invoice item rows under matching invoice lines.", New String() {"كشف حساب ومعه اصنافه", "كشف حساب ومعه أصنافه", "بيان حساب بكل الاصناف", "بيان حساب بكل الأصناف", "statement with items"})
        AddDefinition(d, "customer_contacts", "accounts", "list", "summary", "Customer contact report using TblTree customer identity and contact fields.", New String() {"أرقام هواتف العملاء", "ارقام هواتف العملاء", "هواتف العملاء", "جوالات العملاء", "تليفونات العملاء", "العملاء مع الهاتف", "customer contacts"})
        ' This list contains every term in accountGroupTerms plus balance phrasings, so
        ' NormalizeMeasure and InferMetric reach the same measure for those words.
        AddDefinition(d, "account_group_balance_report", "accounts", "list", "summary", "Account balance list scoped by ViewTree hierarchy group.", New String() {"النقدية بالخزائن", "الخزائن", "النقدية بالمصارف", "البنوك", "أرصدة الخزائن", "ارصدة الخزائن", "الموظفين", "موظفين", "الموظفون", "موظفون", "الموظف", "أرصدة الموظفين", "ارصدة الموظفين", "حسابات الموظفين"})
        AddDefinition(d, "debtor_customers", "accounts", "list", "summary", "List positive balance debtors using ViewQaidHaraka.", New String() {"المدينين", "العملاء المدينين", "debtor customers"})
        AddDefinition(d, "debtor_customers_count", "accounts", "count", "summary", "Count positive balance debtors using ViewQaidHaraka.", New String() {"عدد العملاء المدينين", "كم عدد العملاء المدينين", "debtor count"})
        AddDefinition(d, "debtor_customers_total_balance", "accounts", "aggregate", "summary", "Sum positive debtor balances using ViewQaidHaraka.", New String() {"إجمالي ديون العملاء", "اجمالي ديون العملاء", "total debtor balance"})
        AddDefinition(d, "top_debtors", "accounts", "ranking", "summary", "Top positive balance debtors using ViewQaidHaraka.", New String() {"اكبر المدينين", "أكبر المدينين", "top debtors"})

        AddDefinition(d, "purchase_total", "purchases", "aggregate", "summary", "Total purchases by distinct invoice header totals.", New String() {"اجمالي المشتريات", "إجمالي المشتريات", "purchase total"})

        ' The domain stored here is "inventory", while the items-side measures above use "items";
        ' both domains share one branch in InferMetric.
        AddDefinition(d, "inventory_value", "inventory", "aggregate", "summary", "Inventory value using ItemMelsavel * ItemCost, allowed only when cost intent is explicit.", New String() {"قيمة المخزون", "قيمه المخزون", "inventory value"})
        Dim inventoryValueReportSynonyms = New String() {"تقرير قيمة المخزون", "تقرير قيمه المخزون", "إجمالي قيمة المخزون حسب", "اجمالي قيمة المخزون حسب", "قيمة المخزون حسب", "قيمه المخزون حسب", "inventory value report"}
        ' Its synonyms are longer than the inventory_value ones, for example "inventory value
        ' report" at 22 characters against "inventory value" at 15, so longest-match picks the
        ' report as well.
        AddDefinition(d, "inventory_value_report", "inventory", "list", "list", "Detailed inventory value report using store or expiry stock balances and a selected valuation basis.", inventoryValueReportSynonyms)
        ' The analytics entries that follow are the measures listed as inventory analytics in
        ' their descriptions.
        AddDefinition(d, "least_sold_items", "inventory", "ranking", "list", "Inventory analytics: items ordered by lowest sold quantity in the requested period.", New String() {"الأقل مبيعا", "الاقل مبيعا", "أقل مبيعا", "اقل مبيعا", "least sold items"})
        AddDefinition(d, "most_sold_items", "inventory", "ranking", "list", "Inventory analytics: items ordered by highest sold quantity in the requested period.", New String() {"الأكثر مبيعا", "الاكثر مبيعا", "أكثر مبيعا", "اكثر مبيعا", "best selling items"})
        AddDefinition(d, "unsold_items", "inventory", "list", "list", "Inventory analytics: items with zero sold quantity in the requested period.", New String() {"لم تبع", "بدون مبيعات", "unsold items"})
        AddDefinition(d, "slow_moving_items", "inventory", "list", "list", "Inventory analytics: items with stock and no or low sales movement.", New String() {"الأصناف الراكدة", "بطيئة الحركة", "slow moving items"})
        AddDefinition(d, "stagnant_items", "inventory", "list", "list", "Inventory analytics: stagnant items with stock and no recent sales.", New String() {"راكدة", "stagnant items"})
        AddDefinition(d, "overstock_slow_moving", "inventory", "list", "list", "Inventory analytics: high stock items with low sales.", New String() {"رصيدها كبير ومبيعاتها قليلة", "overstock slow moving"})
        AddDefinition(d, "low_stock_items", "inventory", "list", "list", "Inventory analytics: items below a requested or reorder stock threshold.", New String() {"رصيدها أقل", "low stock items"})
        AddDefinition(d, "out_of_stock_items", "inventory", "list", "list", "Inventory analytics: items with zero current stock.", New String() {"نفدت", "رصيدها صفر", "out of stock"})
        AddDefinition(d, "item_profitability", "inventory", "ranking", "list", "Inventory analytics: items ordered by estimated sales profit using line selling price and item cost.", New String() {"الأكثر ربحا", "الأقل ربحا", "ربحية الأصناف", "item profitability"})

        AddDefinition(d, "receipt_movement_report", "receipts", "list", "detail", "Receipt movement report from TblEsal with schema-backed party/book/user fields.", New String() {"تقرير حركة الإيصالات", "تقرير الايصالات", "تقرير الإيصالات", "إيصالات الدفع", "ايصالات الدفع", "إيصالات القبض", "ايصالات القبض", "receipt movement", "receipts report"})
        AddDefinition(d, "journal_movement_report", "journals", "list", "detail", "Daily journal movement report from TblQaidNo + TblQaid.", New String() {"كشف اليومية", "كشف يومية", "الحركة اليومية", "قيود اليومية", "journal movement", "daily journals"})
        AddDefinition(d, "journal_movement_group_report", "journals", "list", "summary", "Grouped daily journal movement report by account from TblQaidNo + TblQaid.", New String() {"تقرير حركة اليومية مجمعة", "حركة اليومية مجمعة", "تقرير اليومية حسب الحساب", "grouped journal movement"})
        ' Receipt detail and batch use the "print" default action, unlike the list-style report
        ' above.
        AddDefinition(d, "receipt_detail", "receipts", "print", "detail", "Official detailed receipt PDF from TblEsal using the configured RptEsal DevExpress layout.", New String() {"اطبع إيصال", "اطبع ايصال", "اريد إيصال", "اريد ايصال", "إيصال رقم", "ايصال رقم", "receipt detail"})
        AddDefinition(d, "receipt_detail_batch", "receipts", "print", "detail", "Batch official detailed receipt PDFs from TblEsal with a safety output limit.", New String() {"جميع إيصالات", "جميع ايصالات", "كل إيصالات", "كل ايصالات", "receipt batch"})
        AddDefinition(d, "invoice_movement_report", "invoices", "list", "detail", "Invoice movement report from TblFatora with schema-backed document/account/store/user fields.", New String() {"تقرير حركة الفواتير", "تقرير الفواتير", "حركة الفواتير", "فواتير المبيعات", "فواتير المشتريات", "invoice movement", "invoices report"})
        Return d
    End Function

    Private Shared Sub AddDefinition(target As Dictionary(Of String, SilaMetricDefinition), name As String, domain As String, defaultAction As String, defaultDetailLevel As String, description As String, synonyms As String())
        ' Assigning through the indexer means a repeated name silently replaces the earlier
        ' definition instead of throwing as Dictionary.Add would.
        target(name) = New SilaMetricDefinition With {
            .Name = name,
            .Domain = domain,
            .DefaultAction = defaultAction,
            .DefaultDetailLevel = defaultDetailLevel,
            .Description = description,
            .Synonyms = synonyms
        }
    End Sub

    ''' <summary>
    ''' Read only by the items branch of InferMetric at call time, after type initialization has
    ''' finished, so its declaration below _definitions is harmless there.
    ''' </summary>
    Private Shared ReadOnly ItemCountTerms As String() = New String() {
        "عدد الاصناف",
        "عدد الأصناف",
        "كم صنف",
        "كم الاصناف",
        "كم الأصناف",
        "count items",
        "item count"
    }

    Private Shared Function U(hexText As String) As String
        Dim clean = If(hexText, "").Trim()
        If clean = "" Then Return ""
        Dim parts = clean.Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        Dim sb As New StringBuilder()
        For Each part In parts
            Dim code As Integer
            If Integer.TryParse(part, NumberStyles.HexNumber, CultureInfo.InvariantCulture, code) Then
                sb.Append(ChrW(code))
            End If
        Next
        Return sb.ToString()
    End Function

End Class
