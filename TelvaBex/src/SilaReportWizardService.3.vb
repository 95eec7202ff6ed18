' Builds the report wizard's catalog of selectable report options for each category, classifies
' option keys into the invoice-movement and sales-invoice-profit families, and produces the input
' slots the wizard asks for once an option is picked. GetOptions builds every option through
' OptionItem, so each record's fields come from the same positional argument order.
' BuildSlotsForOption first defers to BuildCleanSlotsForOption and only falls back to its own key
' switch when that returns Nothing. Category keys are matched exactly as given, while the
' option-key checks trim and lowercase their input first.
Partial Public NotInheritable Class SilaReportWizardService

    ''' <summary>
    ''' Returns a new list on each call, in the order the Add calls appear, which is the order the
    ''' options are listed in. An unknown or Nothing category key matches no Case and yields an
    ''' empty list. Matching is case-sensitive with no trimming, so "Sales_Reports" also yields an
    ''' empty list.
    ''' </summary>
    Private Shared Function GetOptions(categoryKey As String) As List(Of SilaReportWizardOption)
        Dim options As New List(Of SilaReportWizardOption)

        Select Case categoryKey
            Case "sales_reports"
                ' OptionItem's arguments are, in order: key, label, domain, action, query shape,
                ' measure, detail level, then optional group-by and single-entity flag.
                options.Add(OptionItem("smove", "", "invoices", "list", "list_report", "invoice_movement_report", "detail"))
                options.Add(OptionItem("stotal", "", "sales", "aggregate", "aggregate", "total_sales_value", "summary"))
                ' The only option here with a group-by. It shares domain, action, shape and
                ' measure with stotal and differs only by grouping on customer.
                options.Add(OptionItem("sbycust", "", "sales", "aggregate", "aggregate", "total_sales_value", "summary", "customer"))
                options.Add(OptionItem("sbyitem", "", "sales", "detail", "list_report", "sales_lines", "detail"))
                options.Add(OptionItem("sprofit", "", "sales", "list", "list_report", "sales_invoice_profit_report", "detail"))
                options.Add(OptionItem("smost", "", "inventory", "ranking", "list_report", "most_sold_items", "list"))
                options.Add(OptionItem("sleast", "", "inventory", "ranking", "list_report", "least_sold_items", "list"))
                ' Several keys carry identical descriptors (smove, swait, sdel here). They are
                ' told apart only by their key, which is why IsInvoiceMovementWizardOption and
                ' BuildSlotsForOption switch on the key rather than the measure.
                options.Add(OptionItem("swait", "", "invoices", "list", "list_report", "invoice_movement_report", "detail"))
                options.Add(OptionItem("sdel", "", "invoices", "list", "list_report", "invoice_movement_report", "detail"))
                options.Add(OptionItem("srecon", "", "analysis", "analyze", "report", "sales_invoice_vs_revenue_account_reconciliation", "detail"))
            Case "inventory_reports"
                options.Add(OptionItem("invmove", "", "inventory", "movement", "movement_report", "item_movement", "detail"))
                options.Add(OptionItem("invmovegrp", U(""), "inventory", "movement", "movement_report", "item_movement", "summary"))
                ' Passes True as the ninth argument, so RequiresSingleEntity is set. The same
                ' itemmove entry is also listed under item_reports, so one key can appear in more
                ' than one category.
                options.Add(OptionItem("itemmove", "", "items", "movement", "movement_report", "item_movement", "detail", "", True))
                options.Add(OptionItem("invvalue", "", "inventory", "list", "list_report", "inventory_value_report", "list"))
                options.Add(OptionItem("invbal", "", "inventory", "aggregate", "aggregate", "inventory_value", "summary"))
                options.Add(OptionItem("negstock", "", "items", "list", "list_report", "item_balance", "list"))
                options.Add(OptionItem("stagnant", "", "inventory", "list", "list_report", "stagnant_items", "list"))
                options.Add(OptionItem("leastsold", "", "inventory", "ranking", "list_report", "least_sold_items", "list"))
                options.Add(OptionItem("invaccrecon", "", "analysis", "analyze", "report", "inventory_account_reconciliation", "detail"))
            Case "item_reports"
                ' An empty measure, as for itemgroup below, is stored as given. Nothing in
                ' GetOptions fills it in.
                options.Add(OptionItem("itemlist", "", "items", "list", "list_report", "", "list"))
                options.Add(OptionItem("itemdetail", "", "items", "lookup", "single_lookup", "item_details", "detail", "", True))
                options.Add(OptionItem("itemmove", "", "items", "movement", "movement_report", "item_movement", "detail", "", True))
                options.Add(OptionItem("itembal", "", "items", "list", "list_report", "item_balance", "list"))
                options.Add(OptionItem("itemgroup", "", "items", "list", "list_report", "", "list"))
                options.Add(OptionItem("itemsoldleast", "", "inventory", "ranking", "list_report", "least_sold_items", "list"))
                options.Add(OptionItem("itemsoldmost", "", "inventory", "ranking", "list_report", "most_sold_items", "list"))
                options.Add(OptionItem("unsold", "", "inventory", "list", "list_report", "unsold_items", "list"))
            Case "receipt_reports"
                options.Add(OptionItem("rmove", "", "receipts", "list", "list_report", "receipt_movement_report", "detail"))
                options.Add(OptionItem("rqabd", "", "receipts", "list", "list_report", "receipt_movement_report", "detail"))
                options.Add(OptionItem("rpay", "", "receipts", "list", "list_report", "receipt_movement_report", "detail"))
                options.Add(OptionItem("racc", "", "receipts", "list", "list_report", "receipt_movement_report", "detail", "", True))
            Case "journal_reports"
                options.Add(OptionItem("jmove", "", "journals", "list", "list_report", "journal_movement_report", "detail"))
                options.Add(OptionItem("jmovegrp", "", "journals", "list", "list_report", "journal_movement_group_report", "summary"))
                options.Add(OptionItem("trial", "", "special", "report", "report", "trial_balance", "detail"))
            ' Both category keys return the same seven options. The trial option is also listed
            ' under journal_reports.
            Case "account_reports", "final_reports"
                options.Add(OptionItem("accstmt", "", "accounts", "statement", "statement", "account_statement", "detail", "", True))
                options.Add(OptionItem("accstmtitems", "", "accounts", "statement", "statement", "account_statement_with_items", "detail", "", True))
                options.Add(OptionItem("accbal", "", "accounts", "list", "list_report", "account_balance_report", "list"))
                options.Add(OptionItem("inactive", "", "accounts", "list", "list_report", "inactive_accounts", "list", "", True))
                options.Add(OptionItem("trial", "", "special", "report", "report", "trial_balance", "detail"))
                options.Add(OptionItem("final", "", "special", "report", "report", "final_report", "detail"))
                options.Add(OptionItem("accinsight", "", "analysis", "analyze", "report", "accounting_insight", "detail", "", True))
            Case "purchases_reports"
                options.Add(OptionItem("pmove", "", "invoices", "list", "list_report", "invoice_movement_report", "detail"))
                options.Add(OptionItem("ptotal", "", "purchases", "aggregate", "aggregate", "total_purchases_value", "summary"))
            Case "invoice_reports"
                options.Add(OptionItem("iprofit", "", "sales", "list", "list_report", "sales_invoice_profit_report", "detail"))
                options.Add(OptionItem("imove", "", "invoices", "list", "list_report", "invoice_movement_report", "detail"))
            Case "invoice_movement_types"
                options.Add(OptionItem("imove", "", "invoices", "list", "list_report", "invoice_movement_report", "detail"))
                options.Add(OptionItem("imsales", "", "invoices", "list", "list_report", "invoice_movement_report", "detail"))
                options.Add(OptionItem("impurchases", "", "invoices", "list", "list_report", "invoice_movement_report", "detail"))
                options.Add(OptionItem("imsalesreturn", "", "invoices", "list", "list_report", "invoice_movement_report", "detail"))
                options.Add(OptionItem("impurchasereturn", "", "invoices", "list", "list_report", "invoice_movement_report", "detail"))
                options.Add(OptionItem("imtempsales", "", "invoices", "list", "list_report", "invoice_movement_report", "detail"))
                options.Add(OptionItem("imtemppurchases", "", "invoices", "list", "list_report", "invoice_movement_report", "detail"))
                options.Add(OptionItem("imopening", "", "invoices", "list", "list_report", "invoice_movement_report", "detail"))
                options.Add(OptionItem("imtransfer", "", "invoices", "list", "list_report", "invoice_movement_report", "detail"))
                options.Add(OptionItem("immanufacturing", "", "invoices", "list", "list_report", "invoice_movement_report", "detail"))
                options.Add(OptionItem("immaterialissue", "", "invoices", "list", "list_report", "invoice_movement_report", "detail"))
                options.Add(OptionItem("immaterialreceipt", "", "invoices", "list", "list_report", "invoice_movement_report", "detail"))
                options.Add(OptionItem("imsupplyorder", "", "invoices", "list", "list_report", "invoice_movement_report", "detail"))
                options.Add(OptionItem("impurchaseorder", "", "invoices", "list", "list_report", "invoice_movement_report", "detail"))
                ' iprofit belongs to this movement-types list, but its measure is the profit
                ' report. That is why IsSalesInvoiceProfitWizardOption, not
                ' IsInvoiceMovementWizardOption, accepts it.
                options.Add(OptionItem("iprofit", "", "sales", "list", "list_report", "sales_invoice_profit_report", "detail"))
                options.Add(OptionItem("iwait", "", "invoices", "list", "list_report", "invoice_movement_report", "detail"))
                options.Add(OptionItem("idel", "", "invoices", "list", "list_report", "invoice_movement_report", "detail"))
        End Select

        Return options
    End Function

    ''' <summary>
    ''' groupBy defaults to an empty string and requiresEntity to False, so callers that omit them
    ''' get an ungrouped option that needs no single entity.
    ''' </summary>
    Private Shared Function OptionItem(key As String,
                                       label As String,
                                       domain As String,
                                       action As String,
                                       queryShape As String,
                                       measure As String,
                                       detailLevel As String,
                                       Optional groupBy As String = "",
                                       Optional requiresEntity As Boolean = False) As SilaReportWizardOption
        Return New SilaReportWizardOption With {
            .OptionKey = key,
            .Label = GetWizardOptionDisplayLabel(key, label),
            .Domain = domain,
            .Action = action,
            .QueryShape = queryShape,
            .Measure = measure,
            .DetailLevel = detailLevel,
            .GroupBy = groupBy,
            .RequiresSingleEntity = requiresEntity
        }
    End Function

    ''' <summary>
    ''' Accepts Nothing, surrounding spaces and any casing. For example, " SMove " becomes "smove"
    ''' and returns True. The accepted set is the twenty distinct keys that GetOptions builds with
    ''' measure invoice_movement_report, across sales, purchases, invoice and movement-type
    ''' categories.
    ''' </summary>
    Private Shared Function IsInvoiceMovementWizardOption(optionKey As String) As Boolean
        Select Case If(optionKey, "").Trim.ToLowerInvariant
            Case "imove",
                 "iwait",
                 "idel",
                 "imsales",
                 "impurchases",
                 "imsalesreturn",
                 "impurchasereturn",
                 "imtempsales",
                 "imtemppurchases",
                 "imopening",
                 "imtransfer",
                 "immanufacturing",
                 "immaterialissue",
                 "immaterialreceipt",
                 "imsupplyorder",
                 "impurchaseorder",
                 "smove",
                 "swait",
                 "sdel",
                 "pmove"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Uses the same normalization as IsInvoiceMovementWizardOption. Exactly the two keys that
    ''' GetOptions gives the sales_invoice_profit_report measure return True.
    ''' </summary>
    Private Shared Function IsSalesInvoiceProfitWizardOption(optionKey As String) As Boolean
        Select Case If(optionKey, "").Trim.ToLowerInvariant
            Case "sprofit",
                 "iprofit"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' The draft and log context are used only by BuildCleanSlotsForOption. The fallback below
    ''' looks at nothing but the option key.
    ''' </summary>
    Private Shared Function BuildSlotsForOption(optionItem As SilaReportWizardOption, draft As SilaReportWizardDraft, logContext As SilaAiLogContext) As List(Of SilaReportWizardSlot)
        Dim cleanSlots = BuildCleanSlotsForOption(optionItem, draft, logContext)
        ' Any non-Nothing result wins, including an empty list. The key switch below only runs
        ' when BuildCleanSlotsForOption returns Nothing.
        If cleanSlots IsNot Nothing Then Return cleanSlots

        Dim slots As New List(Of SilaReportWizardSlot)
        ' A Nothing option normalizes to an empty key, matches no Case, and returns an empty list,
        ' never Nothing. Keys outside both groups, such as srecon or imsales, also fall through
        ' with no slots.
        Select Case (If(optionItem Is Nothing, "", optionItem.OptionKey)).Trim.ToLowerInvariant
            ' Sales, purchase and general invoice keys get a single cost_center slot. The other
            ' im* movement-type keys are not in this group.
            Case "smove",
                 "stotal",
                 "sbycust",
                 "sbyitem",
                 "smost",
                 "sleast",
                 "swait",
                 "sdel",
                 "pmove",
                 "ptotal",
                 "imove",
                 "iwait",
                 "idel"
                slots.Add(CreateSlot("cost_center", U(""), U(""), False))
            ' Inventory and item listing keys get a single store slot instead. The inventory list
            ' uses leastsold, whereas sleast from the sales list gets cost_center above.
            Case "invvalue",
                 "invbal",
                 "negstock",
                 "stagnant",
                 "leastsold",
                 "itemlist",
                 "itemsoldleast",
                 "itemsoldmost",
                 "unsold"
                slots.Add(CreateSlot("store", U(""), U(""), False))
        End Select
        Return slots
    End Function

End Class
