' Holds the shared tables the request code reads: key allow-lists per command, kind-to-family and
' kind-to-id maps, error-code translations, card field definitions and the next-request SQL.
' Derived lists Concat keys onto a base list declared earlier in this file, because shared
' initializers run top to bottom. The next-request query locks its row with UPDLOCK, skips rows
' others hold with READPAST, and serves cashier kinds first, then oldest ReceivedUtc. When
' OfflineDevice exists, sp_executesql keeps that column out of the compiled batch, and a capture
' waits while an earlier pending one from its device remains. Only the four last…SyncUtc dates are
' writable.
Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Six keys: version, client_time, sheet_id and document_id, plus family and level. Unlike
    ''' ActionFields, it has no edit_stamp or budget_ack.
    ''' </summary>
    Private Shared ReadOnly ClassifyFields() As String = {"version", "client_time", "family", "sheet_id", "document_id", "level"}

    ' Cashier work (sales, collections, previews and shift movement) is taken first.
    Private Shared ReadOnly CashierPrioritySql As String =
        "CASE WHEN r.Kind IN('sale.invoice','sale.return','receipt.collection','pos.preview') OR r.Kind LIKE 'shift.%' THEN 0 ELSE 1 END"

    ' Next pending request. When the OfflineDevice column exists, a device's
    ' offline captures are released in captured order.
    Private Shared ReadOnly NextRequestSql As String =
        "IF COL_LENGTH(N'sila_web.Request',N'OfflineDevice') IS NULL " &
        "SELECT TOP(1) r.* FROM sila_web.Request r WITH(UPDLOCK,READPAST) WHERE r.State='pending' AND r.NextAttemptUtc<=SYSUTCDATETIME() ORDER BY " & CashierPrioritySql & ",r.ReceivedUtc " &
        "ELSE EXEC sys.sp_executesql N'SELECT TOP(1) r.* FROM sila_web.Request r WITH(UPDLOCK,READPAST) WHERE r.State=''pending'' AND r.NextAttemptUtc<=SYSUTCDATETIME() AND " &
        "NOT EXISTS(SELECT 1 FROM sila_web.Request p WHERE r.OfflineDevice IS NOT NULL AND p.OfflineDevice=r.OfflineDevice AND p.State=''pending'' AND p.RequestID<>r.RequestID AND " &
        "(p.CapturedUtc<r.CapturedUtc OR (p.CapturedUtc=r.CapturedUtc AND p.ReceivedUtc<r.ReceivedUtc))) " &
        "ORDER BY " & CashierPrioritySql.Replace("'", "''") & ",r.ReceivedUtc'"

    ''' <summary>
    ''' Shared and not ReadOnly, so one value is seen process-wide and persists between requests. It
    ''' starts at Date.MinValue, the earliest Date, so it compares earlier than any real UTC time
    ''' until it is first assigned.
    ''' </summary>
    Private Shared lastApprovalSyncUtc As Date = Date.MinValue

    ' Kinds the desktop approves on arrival.
    Private Shared ReadOnly DesktopApproveOnArrivalKinds() As String = {
        "sale.invoice", "sale.return", "purchase.invoice", "purchase.return",
        "sale.quotation", "sale.supplyorder", "purchase.quotation", "purchase.order", "stock.transfer", "stock.issue", "stock.receipt", "stock.opening", "journal.entry",
        "currency.purchase", "currency.sale", "financialtxn.entry", "settlement.cash", "settlement.card",
        "manufacturing.create"}

    ''' <summary>
    ''' Five dotted kinds. It includes stock.transfer along with the four arrival kinds, while
    ''' purchase.return and stock.issue are absent. A membership test with Contains or Array.IndexOf
    ''' on a String array compares ordinally, so a kind must match in case as well as spelling.
    ''' </summary>
    Private Shared ReadOnly StockInKinds() As String = {"purchase.invoice", "sale.return", "stock.receipt", "stock.opening", "stock.transfer"}

    ' Arrival holds.
    Private Shared ReadOnly ArrivalHeldCodes() As String = {"WEB_DESKTOP_TOTALS_DIFFER", "WEB_DESKTOP_POSTING_REFUSED", "WEB_DESKTOP_KIND_RIGHT", "WEB_DESKTOP_SLAB_SOLD"}

    ''' <summary>
    ''' Follows the same pattern as lastApprovalSyncUtc: it is process-wide and writable, and it
    ''' stays earlier than any real time until first set.
    ''' </summary>
    Private Shared lastModuleSyncUtc As Date = Date.MinValue

    ''' <summary>
    ''' A separate field from the other sync timestamps, so setting it leaves lastApprovalSyncUtc,
    ''' lastModuleSyncUtc and lastMessagingSyncUtc unchanged.
    ''' </summary>
    Private Shared lastCapabilitySyncUtc As Date = Date.MinValue

    ''' <summary>
    ''' Five numeric kind ids held as Integer. They are matched against numeric ids, not against the
    ''' dotted kind strings used by the string allow-lists.
    ''' </summary>
    Private Shared ReadOnly AutoPurchaseKinds() As Integer = {1, 4, 10, 14, 15}

    ' Invoice family kinds with their numeric desktop ids.
    Private Shared ReadOnly InvoiceContextFamilies As New Dictionary(Of String, Integer)(StringComparer.Ordinal) From {
        {"sale.invoice", 1}, {"purchase.invoice", 2}, {"sale.return", 3}, {"purchase.return", 4},
        {"sale.quotation", 5}, {"stock.opening", 6}, {"stock.transfer", 10}, {"purchase.quotation", 13},
        {"stock.issue", 15}, {"stock.receipt", 16}, {"sale.supplyorder", 17}, {"purchase.order", 18}}

    ' Web header fields mapped onto the invoice header columns.
    Private Shared ReadOnly InvoiceHeaderV2Columns As New Dictionary(Of String, String)(StringComparer.Ordinal) From {
        {"document_date", "DocumentDate"},
        {"due_date", "EstehqaqDate"},
        {"delivery_date", "DocumentDateTaslem"},
        {"detail_note", "FatoraDetailsNote"},
        {"reminder_date", "ReminderDate"},
        {"reminder_time", "ReminderTime"},
        {"reminder_note", "ReminderNote"},
        {"invoice_type", "TypeFatora"},
        {"invoice_group", "GroupFatora"},
        {"invoice_category", "AltasnefFatora"},
        {"shipping_company_id", "ShippingComID"},
        {"shipping_customer_name", "ShippingCustomerName"},
        {"shipping_customer_mobile", "ShippingCustomerMobile"},
        {"shipping_address", "ShippingAdress"},
        {"shipping_details", "ShippingItemDetails"},
        {"shipping_quantity", "ShippingKmia"},
        {"shipping_return", "ShippingRajaa"},
        {"shipping_note", "ShippingNote"},
        {"cost_center_id", "TreeCostID"},
        {"source_sheet_id", "FatoraDocumentType"},
        {"source_document_id", "FatoraPayShraID"},
        {"order_kind", "FatoraGarmetraPayShraType"},
        {"order_document_id", "FatoraGarmetraPayShraID"},
        {"expense_account_id", "TreeID_2"}}

    ''' <summary>
    ''' Every key here is also a key of InvoiceHeaderV2Columns. Of its 24 keys, seven are left out:
    ''' document_date, due_date, delivery_date, cost_center_id, order_kind, order_document_id and
    ''' expense_account_id. That leaves these 17.
    ''' </summary>
    Private Shared ReadOnly InvoiceHeaderV2DetailFields() As String = {
        "detail_note", "reminder_date", "reminder_time", "reminder_note",
        "invoice_type", "invoice_group", "invoice_category",
        "shipping_company_id", "shipping_customer_name", "shipping_customer_mobile",
        "shipping_address", "shipping_details", "shipping_quantity", "shipping_return",
        "shipping_note", "source_sheet_id", "source_document_id"}

    ' Allow-lists per save command.
    Private Shared ReadOnly InvoiceFields() As String = {
        "version", "client_time", "sheet_id", "account_id", "subledger_control_id", "subledger_party_id", "currency_id",
        "payment", "discount", "store_id", "note", "lines", "branch_id",
            "project_id", "project_item_id", "budget_ack", "rate", "delivery_at", "entry_contract", "intent", "header",
            "expenses", "expense_mode", "maintenance", "auto_purchase_book_id", "hotel"}
    ''' <summary>
    ''' A receipt carries one amount and a cashbox_id instead of lines. Compared with InvoiceFields,
    ''' it adds debit_cost_center_id and credit_cost_center_id and drops store_id, payment and the
    ''' header object.
    ''' </summary>
    Private Shared ReadOnly ReceiptFields() As String = {
        "version", "client_time", "sheet_id", "account_id", "subledger_control_id", "subledger_party_id", "cashbox_id",
        "currency_id", "amount", "discount", "note",
        "branch_id",
            "project_id", "project_item_id", "budget_ack", "rate", "debit_cost_center_id", "credit_cost_center_id"}
    ''' <summary>
    ''' Fourteen keys, with no account_id, store_id or discount at the top level. document_date and
    ''' reminder are top-level keys here, whereas invoice date fields arrive under the header key.
    ''' </summary>
    Private Shared ReadOnly JournalFields() As String = {
        "version", "client_time", "sheet_id", "currency_id",
        "note", "lines", "branch_id", "project_id", "project_item_id", "budget_ack", "rate", "document_date", "reminder", "intent"}
    ''' <summary>
    ''' Six keys, and the only list here that combines document_id and edit_stamp with budget_ack.
    ''' FinancialTxnActionFields is the same list without budget_ack.
    ''' </summary>
    Private Shared ReadOnly ActionFields() As String = {"version", "client_time", "sheet_id", "document_id", "edit_stamp", "budget_ack"}

    ''' <summary>
    ''' Concat appends at the end and keeps order, so this is InvoiceFields followed by offline and
    ''' account_ref. account_ref is the RefKinds key tied to account.create and its account_id.
    ''' ToArray makes a new array, so later element changes in InvoiceFields do not reach it.
    ''' </summary>
    Private Shared ReadOnly OfflineInvoiceFields() As String = InvoiceFields.Concat(New String() {"offline", "account_ref"}).ToArray()

    ''' <summary>
    ''' Built on OfflineInvoiceFields, which gives the chain InvoiceFields, then offline and
    ''' account_ref, then approve and marble. A key added to InvoiceFields therefore reaches this
    ''' list, OfflineInvoiceFields and PreviewFields once, at type initialization.
    ''' </summary>
    Private Shared ReadOnly DesktopInvoiceFields() As String = OfflineInvoiceFields.Concat(New String() {"approve", "marble"}).ToArray()
    ''' <summary>
    ''' Fourteen per-line keys. length, width, height and count sit next to quantity, while the
    ''' reference keys are kept apart in LineRefFields.
    ''' </summary>
    Private Shared ReadOnly InvoiceLineFields() As String = {"line_id", "item_id", "unit_id", "quantity", "price", "note",
        "serials", "expiry", "expense_percent", "barcode_id", "length", "width", "height", "count"}
    ''' <summary>
    ''' Two line keys kept out of InvoiceLineFields. item_ref is not a RefKinds key, so that table's
    ''' account, category, parent category and party resolutions do not cover it.
    ''' </summary>
    Private Shared ReadOnly LineRefFields() As String = {"item_ref", "unit_line_id"}
    ''' <summary>
    ''' ReceiptFields plus offline and account_ref, mirroring OfflineInvoiceFields. For both lists,
    ''' account_ref resolves through the single RefKinds entry to account.create and account_id.
    ''' </summary>
    Private Shared ReadOnly OfflineReceiptFields() As String = ReceiptFields.Concat(New String() {"offline", "account_ref"}).ToArray()
    ''' <summary>
    ''' JournalFields plus offline only. JournalFields has no top-level account_id, so no
    ''' account_ref is appended.
    ''' </summary>
    Private Shared ReadOnly OfflineJournalFields() As String = JournalFields.Concat(New String() {"offline"}).ToArray()
    ''' <summary>
    ''' Adds approve to OfflineJournalFields. Unlike DesktopInvoiceFields, it does not take a marble
    ''' key.
    ''' </summary>
    Private Shared ReadOnly DesktopJournalFields() As String = OfflineJournalFields.Concat(New String() {"approve"}).ToArray()
    ''' <summary>
    ''' Shares most of InvoiceFields but adds to_store_id and in_transit. It leaves out
    ''' subledger_control_id, subledger_party_id, payment, rate, delivery_at and hotel.
    ''' </summary>
    Private Shared ReadOnly StockFields() As String = {
        "version", "client_time", "sheet_id", "account_id", "currency_id", "discount", "store_id", "to_store_id",
        "note", "lines", "branch_id", "project_id", "project_item_id", "budget_ack", "entry_contract", "intent",
        "header", "expenses", "expense_mode", "maintenance", "in_transit", "auto_purchase_book_id"}
    ''' <summary>
    ''' StockFields plus post, appended last. Because ToArray produces a separate array, StockFields
    ''' itself never gains post.
    ''' </summary>
    Private Shared ReadOnly StockCreateFields() As String = StockFields.Concat(New String() {"post"}).ToArray()

    ' Offline references resolved to the ids created by another request.
    Private Shared ReadOnly RefKinds As New Dictionary(Of String, Tuple(Of String, String))(StringComparer.Ordinal) From {
        {"account_ref", Tuple.Create("account.create", "account_id")},
        {"category_ref", Tuple.Create("category.create", "category_id")},
        {"parent_category_ref", Tuple.Create("category.create", "parent_category_id")},
        {"party_ref", Tuple.Create("party.create", "account_id")}}

    ' Invoice preview shares the invoice contract.
    Private Shared ReadOnly PreviewFields() As String = InvoiceFields.Concat(New String() {"kind"}).ToArray()

    ''' <summary>
    ''' Sixteen keys for a single account movement: account_id with counter_id and category_id, one
    ''' amount, and a plain date key. There is no lines, header or document_date key as in the
    ''' document lists.
    ''' </summary>
    Private Shared ReadOnly AccountTxnFields() As String = {
        "version", "client_time", "account_id", "counter_id", "category_id", "date",
        "amount", "note", "currency_id", "rate", "cost_center_id", "sheet_id",
        "branch_id", "project_id", "project_item_id", "budget_ack"}

    ''' <summary>
    ''' Eight numeric ids. 4, 6, 10, 15 and 16 also appear in StockDocumentKinds, while 1, 2 and 3
    ''' appear only here.
    ''' </summary>
    Private Shared ReadOnly WebPostableKinds() As Integer = {
        1, 2, 3, 4, 6, 10, 15, 16}
    ''' <summary>
    ''' Nine numeric ids. 5, 13, 17 and 18 appear here but not in WebPostableKinds.
    ''' </summary>
    Private Shared ReadOnly StockDocumentKinds() As Integer = {
        4, 5, 6, 10, 13, 15, 16, 17, 18}

    ' Document family of each create kind.
    Private Shared ReadOnly OriginFamily As New Dictionary(Of String, String)(StringComparer.Ordinal) From {
        {"sale.invoice", "invoice"},
        {"sale.return", "invoice"},
        {"purchase.invoice", "invoice"},
        {"receipt.collection", "receipt"},
        {"receipt.payment", "receipt"},
        {"journal.entry", "journal"},
        {"currency.purchase", "receipt"},
        {"currency.sale", "receipt"},
        {"sale.quotation", "invoice"},
        {"sale.supplyorder", "invoice"},
        {"purchase.return", "invoice"},
        {"purchase.quotation", "invoice"},
        {"purchase.order", "invoice"},
        {"stock.transfer", "invoice"},
        {"stock.issue", "invoice"},
        {"stock.receipt", "invoice"},
        {"stock.opening", "invoice"}}

    ''' <summary>
    ''' Four update kinds, one per family. invoice, receipt and journal are also values in
    ''' OriginFamily, while financialtxn is not. None of these kinds is listed in
    ''' DesktopDocumentKinds.
    ''' </summary>
    Private Shared ReadOnly UpdateKinds() As String = {
        "invoice.update", "receipt.update",
        "journal.update", "financialtxn.update"
    }

    ''' <summary>
    ''' Delete counterparts of UpdateKinds in the same family order, so equal positions name the
    ''' same family. For example, index 3 is financialtxn in both arrays.
    ''' </summary>
    Private Shared ReadOnly DeleteKinds() As String = {
        "invoice.delete", "receipt.delete",
        "journal.delete", "financialtxn.delete"
    }

    ' Financial transaction contract.
    Private Shared ReadOnly FinancialTxnFields() As String = {
        "version", "client_time", "sheet_id", "header_account_id", "header_cost_center_id",
        "currency_id", "rate", "note", "approve",
        "lines", "branch_id", "project_id", "project_item_id",
        "reminder_date", "reminder_time", "reminder_note"}
    ''' <summary>
    ''' Identifies an existing transaction by document_id and edit_stamp, neither of which
    ''' FinancialTxnFields has.
    ''' </summary>
    Private Shared ReadOnly FinancialTxnActionFields() As String = {
        "version", "client_time", "sheet_id", "document_id", "edit_stamp"}
    ''' <summary>
    ''' Ten keys per line, each with its own account, subledger pair, debit, credit and cost center.
    ''' Every non-empty third entry in a FinancialTxnCodes value (account_id, debit, cost_center_id,
    ''' project_id, note) is a key here. Every non-empty second entry other than kind and
    ''' document_id is a FinancialTxnFields key. For example, NATURE yields WEB_ACCOUNT_NATURE,
    ''' pointing at header_account_id for the header and account_id for a line.
    ''' </summary>
    Private Shared ReadOnly FinancialTxnLineFields() As String = {
        "line_id", "account_id", "subledger_control_id", "subledger_party_id",
        "debit", "credit", "cost_center_id", "project_id", "project_item_id", "note"}
    ' Desktop validation code to web error code + field + line field.
    Private Shared ReadOnly FinancialTxnCodes As New Dictionary(Of String, String())(StringComparer.Ordinal) From {
        {"RIGHTS", {"WEB_PERMISSION_DENIED", "kind", ""}},
        {"BOOK", {"WEB_SHEET_NOT_ALLOWED", "sheet_id", ""}},
        {"HEADER", {"WEB_ACCOUNT_UNAVAILABLE", "header_account_id", "account_id"}},
        {"HIDDEN", {"WEB_ACCOUNT_UNAVAILABLE", "header_account_id", "account_id"}},
        {"ACCOUNT", {"WEB_ACCOUNT_UNAVAILABLE", "header_account_id", "account_id"}},
        {"NATURE", {"WEB_ACCOUNT_NATURE", "header_account_id", "account_id"}},
        {"AMOUNT", {"WEB_AMOUNT_INVALID", "lines", "debit"}},
        {"COST_CENTER", {"WEB_COST_CENTER_REQUIRED", "header_cost_center_id", "cost_center_id"}},
        {"PROJECT", {"WEB_PROJECT_REQUIRED", "project_id", "project_id"}},
        {"CURRENCY", {"WEB_CURRENCY_MISMATCH", "currency_id", ""}},
        {"DATE", {"WEB_INVALID_ENVELOPE", "", ""}},
        {"DRAFT", {"WEB_INVALID_ENVELOPE", "", ""}},
        {"NOTE", {"WEB_TEXT_INVALID", "note", "note"}},
        {"LINES", {"WEB_LINES_REQUIRED", "lines", ""}},
        {"NOT_BALANCED", {"WEB_JOURNAL_NOT_BALANCED", "lines", ""}},
        {"SHIFT", {"WEB_OPEN_SHIFT_REQUIRED", "", ""}},
        {"LOCKED", {"WEB_DOCUMENT_LOCKED", "document_id", ""}},
        {"APPROVED", {"WEB_ALREADY_POSTED", "document_id", ""}},
        {"PENDING", {"WEB_FINANCIALTXN_NOT_POSTED", "document_id", ""}},
        {"STATE", {"WEB_FINANCIALTXN_LOCK_STATE", "document_id", ""}},
        {"NOT_FOUND", {"WEB_DOCUMENT_NOT_FOUND", "document_id", ""}},
        {"CHANGED", {"WEB_DOCUMENT_CHANGED", "document_id", ""}},
        {"COMMIT_UNKNOWN", {"WEB_DOCUMENT_CHANGED", "document_id", ""}},
        {"SCHEMA", {"WEB_KIND_NOT_AVAILABLE", "kind", ""}},
        {"STORE_FISCAL_DATABASE_LOCKED", {"WEB_FISCAL_DATABASE_LOCKED", "", ""}},
        {"SQL_1205", {"WEB_FINANCIALTXN_BUSY", "", ""}},
        {"SQL_1222", {"WEB_FINANCIALTXN_BUSY", "", ""}},
        {"SQL_-2", {"WEB_FINANCIALTXN_BUSY", "", ""}},
        {"WEB_DOCUMENT_NUMBER_BUSY", {"WEB_FINANCIALTXN_BUSY", "", ""}}}

    ' Account-card kinds: each is the account subtree under its root column,
    ' guarded by its own permission.
    Private Shared ReadOnly CardKinds() As CardKind = {
        New CardKind With {.Key = "customer", .RootColumn = "TreeID_Customer",
            .Permission = "sales.customer.access"},
        New CardKind With {.Key = "supplier", .RootColumn = "TreeID_Supplier",
            .Permission = "purchases.supplier.access"},
        New CardKind With {.Key = "employee", .RootColumn = "TreeID_Employee",
            .Permission = "accountcards.employee.access"},
        New CardKind With {.Key = "expense", .RootColumn = "TreeID_Masrof",
            .Permission = "accountcards.expense.access"},
        New CardKind With {.Key = "cashbox", .RootColumn = "TreeID_Khazena",
            .Permission = "accountcards.cashbox.access"},
        New CardKind With {.Key = "bank", .RootColumn = "TreeID_Bank",
            .Permission = "accountcards.bank.access"},
        New CardKind With {.Key = "salesrep", .RootColumn = "TreeID_Mandob",
            .Permission = "accountcards.salesrep.access"},
        New CardKind With {.Key = "otherdebtors", .RootColumn = "TreeID_OtherMaden",
            .Permission = "accountcards.otherdebtors.access"},
        New CardKind With {.Key = "othercreditors", .RootColumn = "TreeID_OtherDaen",
            .Permission = "accountcards.othercreditors.access"}}

    ' Project card contract.
    Private Shared ReadOnly ProjectCardFields() As String = {
        "version", "client_time", "name", "number", "project_type", "project_state", "customer_id", "cost_center_id", "date_start", "date_finish",
        "contract_value", "estimated_cost", "details", "hidden", "branch_id", "budget_alert_mode"}

    ' Branch card contract.
    Private Shared ReadOnly BranchCardFields() As String = {
        "version", "client_time", "name", "number", "address", "phone", "details", "hidden",
        "default_store_id", "default_cost_center_id", "default_cashbox_id", "inter_branch_id"}

    ' Settlement contract.
    Private Shared ReadOnly SettlementFields() As String = {
        "version", "client_time", "sheet_id", "delivered", "remaining", "note",
        "branch_id", "project_id", "project_item_id"}
    ''' <summary>
    ''' SettlementFields plus offline and approve. No account_ref is appended, since
    ''' SettlementFields carries no account_id.
    ''' </summary>
    Private Shared ReadOnly SettlementDesktopFields() As String = SettlementFields.Concat(New String() {"offline", "approve"}).ToArray()

    ' Outbound message contracts.
    Private Shared ReadOnly ClaimMessageFields() As String = {
        "version", "client_time", "account_id", "channel", "as_of", "attach_statement", "statement_from", "message"}
    ''' <summary>
    ''' Uses a from and to pair where ClaimMessageFields has as_of, attach_statement and
    ''' statement_from. Both lists keep account_id, channel and message.
    ''' </summary>
    Private Shared ReadOnly StatementMessageFields() As String = {
        "version", "client_time", "account_id", "channel", "from", "to", "message"}
    ''' <summary>
    ''' Addresses a document by sheet_id and document_id rather than by account_id, and adds
    ''' share_url.
    ''' </summary>
    Private Shared ReadOnly DocumentMessageFields() As String = {
        "version", "client_time", "sheet_id", "document_id", "channel", "message", "share_url"}
    ''' <summary>
    ''' A writable shared timestamp like lastApprovalSyncUtc that starts earlier than any real time.
    ''' It is independent of the other three.
    ''' </summary>
    Private Shared lastMessagingSyncUtc As Date = Date.MinValue

    ' Currency exchange contracts.
    Private Shared ReadOnly CurrencyFields() As String = {
        "version", "client_time", "sheet_id", "currency_account_id", "cashbox_id", "amount",
        "rate", "note", "branch_id", "project_id", "project_item_id", "budget_ack"}
    ''' <summary>
    ''' Has no currency_account_id, cashbox_id, amount, currency_id or rate at the top level. In
    ''' their place it carries debit, credit and cost, plus direct and customer_id.
    ''' </summary>
    Private Shared ReadOnly CurrencyV2Fields() As String = {
        "version", "client_time", "sheet_id", "debit", "credit", "cost", "direct",
        "customer_id", "note", "branch_id", "project_id", "project_item_id", "budget_ack"}
    ''' <summary>
    ''' Six keys. Each carries its own currency_id and rate next to amount and local, and
    ''' CurrencyV2Fields has neither of those two at its top level.
    ''' </summary>
    Private Shared ReadOnly CurrencySideFields() As String = {
        "account_id", "currency_id", "rate", "amount", "local", "cost_center_id"}

    ' Attachment families and the upload token format.
    Private Shared ReadOnly AttachmentFamilies() As String = {
        "invoice", "receipt", "journal", "financialtxn", "account", "item", "crmactivity", "party"}
    ''' <summary>
    ''' Anchored pattern of exactly 43 characters drawn from A–Z, a–z, 0–9, underscore and hyphen. A
    ''' token containing '+', '/' or '=' fails, as does a run of 42 or 44 such characters. One
    ''' instance is built at type initialization and shared, and a Regex instance may be used for
    ''' matching from several threads.
    ''' </summary>
    Private Shared ReadOnly AttachmentTokenPattern As New System.Text.RegularExpressions.Regex(
        "^[A-Za-z0-9_-]{43}$",
        System.Text.RegularExpressions.RegexOptions.CultureInvariant)

    ' Spreadsheet import profiles and the kinds an import may commit.
    Private Shared ReadOnly ImportProfileKeys() As String = {
        "items", "accounts", "invoice_lines", "journal_lines", "receipts", "count_lines"}

    ''' <summary>
    ''' Three of the six ImportProfileKeys. invoice_lines, journal_lines and count_lines are
    ''' profiles but do not appear in this list.
    ''' </summary>
    Private Shared ReadOnly ImportCommitKeys() As String = {"items", "accounts", "receipts"}
    ''' <summary>
    ''' Holds the same twelve kind-to-id pairs as InvoiceContextFamilies, but as a separate
    ''' dictionary. A change to one map is not seen by the other.
    ''' </summary>
    Private Shared ReadOnly ImportInvoiceKinds As New Dictionary(Of String, Integer)(StringComparer.Ordinal) From {
        {"sale.invoice", 1}, {"purchase.invoice", 2}, {"sale.return", 3},
        {"purchase.return", 4}, {"sale.quotation", 5}, {"stock.opening", 6},
        {"stock.transfer", 10}, {"purchase.quotation", 13},
        {"stock.issue", 15}, {"stock.receipt", 16}, {"sale.supplyorder", 17},
        {"purchase.order", 18}}

    ''' <summary>
    ''' receipt.collection is 8 and receipt.payment is 9, the same numbers AccountTxnRowKinds gives
    ''' them. Neither number is used by ImportInvoiceKinds.
    ''' </summary>
    Private Shared ReadOnly ImportReceiptKinds As New Dictionary(Of String, Integer)(StringComparer.Ordinal) From {
        {"receipt.collection", 8}, {"receipt.payment", 9}}

    ''' <summary>
    ''' The only map here built with OrdinalIgnoreCase, so "BarMasrof" and "barmasrof" both give
    ''' accountcards.expense.access. Nine values equal the nine CardKinds permissions, and each key
    ''' suffix matches that card's RootColumn suffix (Masrof and TreeID_Masrof). BarTree adds
    ''' accounting.accounts.access.
    ''' </summary>
    Private Shared ReadOnly ImportLegacyAccountPermission As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"BarCustomer", "sales.customer.access"},
        {"BarSupplier", "purchases.supplier.access"},
        {"BarEmployee", "accountcards.employee.access"},
        {"BarMasrof", "accountcards.expense.access"},
        {"BarKhazena", "accountcards.cashbox.access"},
        {"BarBank", "accountcards.bank.access"},
        {"BarMandob", "accountcards.salesrep.access"},
        {"BarOtherMaden", "accountcards.otherdebtors.access"},
        {"BarOtherDaen", "accountcards.othercreditors.access"},
        {"BarTree", "accounting.accounts.access"}}
    ' Production-order command contracts.
    Private Shared ReadOnly OrderCommandFields() As String = {
        "version", "client_time", "sheet_id", "document_id"}
    ''' <summary>
    ''' Written out in full rather than built with Concat: the four OrderCommandFields keys plus
    ''' target, basis and target_sheet_id. A key added to OrderCommandFields must also be added here
    ''' by hand.
    ''' </summary>
    Private Shared ReadOnly OrderCreateFields() As String = {
        "version", "client_time", "sheet_id", "document_id", "target", "basis", "target_sheet_id"}
    ''' <summary>
    ''' OrderCommandFields plus lines. DesktopOrderPriceFields names the order by order_ref instead
    ''' of sheet_id and document_id.
    ''' </summary>
    Private Shared ReadOnly OrderPriceFields() As String = {
        "version", "client_time", "sheet_id", "document_id", "lines"}
    ''' <summary>
    ''' OrderCommandFields plus target_sheet_id, estelam_type and lines. It shares target_sheet_id
    ''' with OrderCreateFields but has neither target nor basis.
    ''' </summary>
    Private Shared ReadOnly OrderProduceFields() As String = {
        "version", "client_time", "sheet_id", "document_id", "target_sheet_id", "estelam_type", "lines"}
    ' Kinds the desktop queue may submit.
    Private Shared ReadOnly DesktopDocumentKinds() As String = {"sale.invoice", "sale.return",
        "receipt.collection", "receipt.payment", "purchase.invoice", "purchase.return", "stock.transfer", "stock.issue",
        "stock.receipt", "stock.opening", "sale.quotation", "sale.supplyorder", "purchase.quotation",
        "purchase.order", "journal.entry", "account.create", "item.create", "category.create",
        "currency.purchase", "currency.sale", "financialtxn.entry", "stock.count.submit", "settlement.cash",
        "settlement.card", "shift.open", "shift.close", "receipt.transfer", "account.update",
        "item.update", "desktop.note", "stock.jard", "receipt.reservation", "marble.dailywage",
        "shift.join", "manufacturing.create", "party.create",
        "workorder.create", "workorder.update",
        "order.confirm", "order.close", "order.reopen", "payroll.run",
        "asset.movement", "asset.sale", "order.price",
        "branch.doc.edit", "branch.doc.delete", "workorder.delete"}

    ' Metadata keys an offline capture may carry beside its kind fields.
    Private Shared ReadOnly WebOfflineKeys() As String = {"ref", "device", "captured_utc"}

    ''' <summary>
    ''' Begins with the three WebOfflineKeys in the same order, then adds local_date, document_no,
    ''' shift_ref and shift_id.
    ''' </summary>
    Private Shared ReadOnly DesktopOfflineKeys() As String = {"ref", "device", "captured_utc", "local_date",
        "document_no", "shift_ref", "shift_id"}

    ' Kinds whose document number is allocated by the desktop.
    Private Shared ReadOnly DesktopNumberKinds() As String = {
        "sale.invoice", "sale.return", "purchase.invoice", "purchase.return",
        "sale.quotation", "sale.supplyorder", "purchase.quotation", "purchase.order",
        "stock.transfer", "stock.issue", "stock.receipt", "stock.opening",
        "receipt.collection", "receipt.payment",
        "journal.entry", "currency.purchase", "currency.sale", "financialtxn.entry",
        "settlement.cash", "settlement.card", "stock.count.submit",
        "receipt.reservation", "marble.dailywage", "manufacturing.create", "stock.jard", "receipt.transfer",
        "payroll.run", "asset.sale"}

    ' Shift open contract.
    Private Shared ReadOnly ShiftOpenDesktopFields() As String = {
        "version", "client_time", "opening_cash", "opening_bank", "note", "offline"}

    ' Shift close contract.
    Private Shared ReadOnly ShiftCloseDesktopFields() As String = {
        "version", "client_time", "shift_id", "open_ref", "accounts", "note", "offline"}

    ' Shift close wait codes.
    Private Shared ReadOnly ShiftCloseWaitCodes() As String = {
        "WEB_SHIFT_SETTLEMENT_PENDING",
        "WEB_SHIFT_PENDING_DOCUMENTS",
        "WEB_SHIFT_SETUP_INCOMPLETE",
        "WEB_SHIFT_ACCOUNTS_CHANGED",
        "WEB_SHIFT_NOTE_REQUIRED",
        "WEB_SHIFT_DIFFERENCE",
        "WEB_SHIFT_COUNT_REQUIRED",
        "WEB_SHIFT_NONE_OPEN",
        "WEB_SHIFT_NOT_OPEN",
        "WEB_SHIFT_ALREADY_CLOSED",
        "WEB_SHIFT_FAILED"}

    ' Desktop close cautions.
    Private Shared ReadOnly ShiftCloseSoftCodes() As String = {
        "WEB_DESKTOP_SHIFT_DOCS_MISSING",
        "WEB_DESKTOP_SHIFT_LATE_DOCS",
        "WEB_DESKTOP_DATE_FUTURE",
        "WEB_DESKTOP_CLOCK_DRIFT"}

    ' Extra receipt fields the desktop queue sends.
    Private Shared ReadOnly DesktopReceiptExtraFields() As String = {
        "credit_account_name", "reminder", "local_amount", "invoice_sheet_id", "invoice_ref",
        "invoice_id", "expense_invoice_ref", "expense_invoice_id", "invoice_links",
        "driver_id", "driver_reservation"}

    ' Transfer contract of the desktop queue.
    Private Shared ReadOnly DesktopTransferFields() As String = {
        "version", "client_time", "sheet_id", "from_account_id", "to_account_id",
        "currency_id", "amount", "discount", "note", "branch_id", "project_id",
        "project_item_id", "budget_ack",
        "rate", "debit_cost_center_id", "credit_cost_center_id", "offline",
        "credit_account_name", "reminder", "local_amount"}

    ' Account-card fields for account.create and account.update.
    Friend Shared ReadOnly AccountCardFields() As CardField = {
        New CardField("name", "TreeName", "اسم الحساب", "t"c, 200),
        New CardField("note", "TreeNote", "الملاحظات", "t"c, 4000),
        New CardField("country_code", "ContCode", "مفتاح الدولة", "t"c, 10),
        New CardField("mobile", "MobileNo", "رقم الهاتف", "t"c, 50),
        New CardField("address", "TreeAddress", "العنوان", "t"c, 500),
        New CardField("details", "TreeDetails", "التفاصيل", "t"c, 4000),
        New CardField("nationality", "TreeNat", "الجنسية", "t"c, 200),
        New CardField("city", "TreeCity", "المدينة", "t"c, 200),
        New CardField("location", "TreeLocation", "المنطقة", "t"c, 200),
        New CardField("id_type", "TreeIdType", "نوع إثبات الهوية", "t"c, 200),
        New CardField("id_number", "TreeIdNumber", "رقم إثبات الهوية", "t"c, 200),
        New CardField("group", "TreeGroup", "المجموعة", "t"c, 200),
        New CardField("hidden", "HideTree", "إخفاء الحساب", "f"c, 0),
        New CardField("is_debit", "IsMa", "طبيعة الحساب مدين", "f"c, 0),
        New CardField("is_credit", "IsDa", "طبيعة الحساب دائن", "f"c, 0),
        New CardField("all_cost_centers", "ChShowInAllTreeCost", "الظهور في كل مراكز التكلفة", "f"c, 0),
        New CardField("car_name", "CarName", "نوع السيارة", "t"c, 400),
        New CardField("car_id", "CarIDNo", "رقم اللوحة", "t"c, 400),
        New CardField("car_color", "CarColor", "لون السيارة", "t"c, 400),
        New CardField("car_country", "CarCountry", "بلد الصنع", "t"c, 400),
        New CardField("car_meter", "CarMeter", "عداد السيارة", "t"c, 400),
        New CardField("car_year", "CarYearMade", "سنة الصنع", "d"c, 0),
        New CardField("car_info", "CarMoreInfo", "معلومات السيارة", "t"c, 400),
        New CardField("car_engine", "CarEngine", "رقم المحرك", "t"c, 400),
        New CardField("emp_department", "EmpDepart", "القسم", "t"c, 400),
        New CardField("emp_nickname", "EmpNickName", "الصفة", "t"c, 400),
        New CardField("emp_start", "EmpDateStart", "تاريخ المباشرة", "d"c, 0),
        New CardField("emp_bio_id", "EmpBioID", "رقم البصمة", "t"c, 400),
        New CardField("emp_bank", "EmpBank", "المصرف", "t"c, 400),
        New CardField("emp_bank_no", "EmpBankNo", "رقم الحساب المصرفي", "t"c, 400),
        New CardField("emp_id_no", "EmpIdNo", "الرقم الوطني", "t"c, 400),
        New CardField("emp_note", "EmpNote", "ملاحظات الموظف", "t"c, 4000),
        New CardField("emp_salary", "EmpMoratab", "المرتب", "n"c, 0),
        New CardField("emp_hours", "EmpHoures", "ساعات العمل", "n"c, 0),
        New CardField("emp_hour_rate", "EmpHouresMoratab", "قيمة الساعة", "n"c, 0),
        New CardField("emp_overtime_rate", "EmpHouresPlusMoratab", "قيمة الساعة الإضافية", "n"c, 0),
        New CardField("emp_payroll_group", "EmpPayrollGroup", "مجموعة المرتبات", "t"c, 100),
        New CardField("emp_payroll_active", "EmpPayrollActive", "تفعيل المرتب", "f"c, 0)}

    ''' <summary>
    ''' Seventeen item-card entries. In every CardField table here, the key comes first, then the
    ''' column, then an Arabic caption, then a type char. The fifth argument is non-zero only for
    ''' 't' entries; every 'n', 'f', 'd' and 'i' entry carries 0.
    ''' </summary>
    Friend Shared ReadOnly ItemCardFields() As CardField = {
        New CardField("name", "ItemName", "اسم الصنف", "t"c, 300),
        New CardField("full_name", "ItemFullName", "الاسم الكامل للصنف", "t"c, 4000),
        New CardField("description", "ItemAlwasf", "وصف الصنف", "t"c, 4000),
        New CardField("price1", "ItemSar", "سعر البيع", "n"c, 0),
        New CardField("price2", "ItemSarJ", "سعر الجملة", "n"c, 0),
        New CardField("price3", "ItemSarJJ", "سعر جملة الجملة", "n"c, 0),
        New CardField("reorder_level", "ItemMelsavelLow", "حد الطلب", "n"c, 0),
        New CardField("sale_stopped", "ItemStopPay", "إيقاف البيع", "f"c, 0),
        New CardField("movement_stopped", "ItemStopHaraka", "إيقاف حركة الصنف", "f"c, 0),
        New CardField("warning", "ItemWarning", "تنبيه الصنف", "t"c, 4000),
        New CardField("part_number", "ItemPartNumber", "رقم القطعة", "t"c, 400),
        New CardField("model", "ItemModel", "الموديل", "t"c, 400),
        New CardField("second_name", "ItemSecondName", "الاسم الثاني", "t"c, 400),
        New CardField("shelf", "ItemStoreName", "مكان الصنف", "t"c, 400),
        New CardField("note", "ItemNote", "ملاحظات الصنف", "t"c, 4000),
        New CardField("trade_number", "ItemAlraqmAltejary", "الرقم التجاري", "t"c, 400),
        New CardField("made_year", "ItemMadeYear", "سنة الصنع", "d"c, 0)}

    ''' <summary>
    ''' Kept outside ItemCardFields. Its column UnitName is also the column of the name entry in
    ''' UnitRowFields, which uses a different key and caption but the same 't' type and 50.
    ''' </summary>
    Private Shared ReadOnly ItemUnitNameField As New CardField("unit_name", "UnitName", "وحدة الصنف", "t"c, 50)

    ''' <summary>
    ''' The only CardField here with type char 'i'. It is declared Friend, so other types in the
    ''' assembly can read it.
    ''' </summary>
    Friend Shared ReadOnly ItemCategoryField As New CardField("category", "ItemCategoryID", "فئة الصنف", "i"c, 0)

    ''' <summary>
    ''' Three entries per unit row: a 't' name with 50, like ItemUnitNameField, and two 'n' entries,
    ''' factor and price, with 0.
    ''' </summary>
    Private Shared ReadOnly UnitRowFields() As CardField = {
        New CardField("name", "UnitName", "اسم الوحدة", "t"c, 50),
        New CardField("factor", "UnitKmia", "كمية الوحدة", "n"c, 0),
        New CardField("price", "UnitSar", "سعر الوحدة", "n"c, 0)}

    ' Invoice kinds a branch offline device may open.
    Private Shared ReadOnly BranchDocOpenedKinds() As Integer = SilaBranchMode.OpenedInvoiceKinds

    ' Body contract of a branch document.
    Private Shared ReadOnly BranchDocFields() As String = {"version", "client_time",
        "family", "company_key", "origin_ref", "doc_type", "book", "number",
        "before_print", "create_kind", "approve", "body", "offline"}

    ' Arabic captions of the compared fields.
    Private Shared ReadOnly ComparisonCaptions As New Dictionary(Of String, String)(StringComparer.Ordinal) From {
        {"date", "التاريخ"},
        {"number", "الرقم"},
        {"account_id", "الحساب"},
        {"store_id", "المخزن"},
        {"currency_id", "العملة"},
        {"rate", "سعر الصرف"},
        {"discount", "الخصم"},
        {"note", "ملاحظة"},
        {"total", "الإجمالي"},
        {"deleted", "محذوف"},
        {"item_id", "الصنف"},
        {"unit_id", "الوحدة"},
        {"quantity", "الكمية"},
        {"price", "السعر"},
        {"name", "اسم أمر العمل"},
        {"cost", "تكلفة أمر العمل"},
        {"amount", "المبلغ"},
        {"debit_account", "الحساب المدين"},
        {"credit_account", "الحساب الدائن"},
        {"header_account", "الحساب الرئيسي"},
        {"debit", "مدين"},
        {"credit", "دائن"}}

    ' Name lookups for the id fields of a comparison.
    Private Shared ReadOnly ComparisonNameSql As New Dictionary(Of String, String)(StringComparer.Ordinal) From {
        {"account_id", "SELECT TreeName FROM dbo.TblTree WHERE TreeID=@v"},
        {"store_id", "SELECT StoreName FROM dbo.TblStore WHERE StoreID=@v"},
        {"currency_id", "SELECT CurrName FROM dbo.TblCurrency WHERE CurrID=@v"},
        {"item_id", "SELECT ItemName FROM dbo.TblItem WHERE ItemID=@v"},
        {"unit_id", "SELECT UnitName FROM dbo.TblUnity WHERE UnitID=@v"},
        {"debit_account", "SELECT TreeName FROM dbo.TblTree WHERE TreeID=@v"},
        {"credit_account", "SELECT TreeName FROM dbo.TblTree WHERE TreeID=@v"},
        {"header_account", "SELECT TreeName FROM dbo.TblTree WHERE TreeID=@v"}}

    ' Branch transfer contract.
    Private Shared ReadOnly BranchTransferFields() As String = {
        "version", "client_time", "sheet_id", "from_account_id", "to_account_id",
        "currency_id", "amount", "discount", "note", "branch_id", "project_id",
        "project_item_id", "budget_ack",
        "rate", "debit_cost_center_id", "credit_cost_center_id", "offline",
        "credit_account_name", "reminder", "local_amount"}

    ' Reservation receipt columns.
    Private Shared ReadOnly ReservationOwnColumns() As String = {
        "TreeID_ma", "TreeID_da", "TreeCostID_ma", "EsalAlQema", "EsalAlkhasm", "EsalNote",
        "NaqabaQema", "BaladyQema", "DriverQema", "ChDriverCost", "TreeName_da", "Del",
        "DocumentWait", "ProjectID", "ProjectItemID", "BranchID"}
    ''' <summary>
    ''' Six keys. The work order is named by work_order_id together with number and before_print,
    ''' and there is no sheet_id.
    ''' </summary>
    Private Shared ReadOnly WorkOrderDeleteFields() As String = {"version", "client_time",
        "offline", "work_order_id", "before_print", "number"}
    ''' <summary>
    ''' Twenty-five keys. It has version but no client_time, and it spells cash_box_id where receipt
    ''' lists use cashbox_id. It includes account_ref, which RefKinds ties to account.create.
    ''' </summary>
    Private Shared ReadOnly DesktopReservationFields() As String = {"version", "sheet_id",
        "cash_box_id", "account_id", "account_ref", "cost_center_id", "amount", "discount",
        "note", "naqaba_amount", "balady_amount", "driver_amount", "driver_cost", "welvezo",
        "credit_account_name", "invoice_sheet_id", "invoice_ref", "invoice_id", "expense_invoice_ref",
        "expense_invoice_id", "branch_id", "project_id", "project_item_id", "budget_ack", "offline"}
    ''' <summary>
    ''' Thirteen column names, none shared with ReservationOwnColumns, so the two lists together
    ''' name 29 distinct columns. It is declared Friend and readable across the assembly.
    ''' </summary>
    Friend Shared ReadOnly ReservationColumns() As String = {
    "WelvezoHajezType", "WelvezoAlsefa", "WelvezoHajezKmia", "WelvezoNaqlCityID", "WelvezoNaqlListID",
        "WelvezoNaqlListPrice", "WelvezoNaqlQema", "WelvezoFactory", "WelvezoFatoraNo", "TreeMobile1",
        "TreeMobile2", "TreeNote", "TreeID_DriverNisba"}

    ' Marble daily-wage contract.
    Private Shared ReadOnly DesktopMarbleWageFields() As String = {
        "version", "sheet_id",
        "source_id", "technician_account_id", "work_date", "day_count", "day_rate", "note", "offline"}

    ' Shift join contract.
    Private Shared ReadOnly ShiftJoinDesktopFields() As String = {
        "version", "client_time", "shift_id", "shift_ref", "opening_cash",
        "opening_bank", "offline"}

    ''' <summary>
    ''' Differs from ShiftCloseDesktopFields by using shift_ref in place of open_ref and by adding
    ''' journal_sheet_id. Both lists keep accounts, note and offline.
    ''' </summary>
    Private Shared ReadOnly ShiftCloseBranchFields() As String = {
        "version", "client_time", "shift_id", "shift_ref", "accounts",
        "note", "journal_sheet_id", "offline"}
    ''' <summary>
    ''' Eight row keys paired with ShiftCloseBranchFields. Each row has its own book,
    ''' settlement_account_id and journal_no next to counted and delivered.
    ''' </summary>
    Private Shared ReadOnly ShiftCloseBranchLineFields() As String = {
        "type", "account_id", "counted", "delivered", "book",
        "settlement_account_id", "note", "journal_no"}

    ' Manufacturing create contract.
    Private Shared ReadOnly ManufacturingFields() As String = {
        "version", "client_time", "sheet_id",
        "currency_id", "rate", "store_id", "cost_center_id", "note", "allocation_mode",
        "discount", "relative", "approve",
        "outputs", "raws", "contributions", "expenses", "demand_links",
        "expense_receipts", "offline"}
    ''' <summary>
    ''' Eleven output-line keys. overhead_percent, overhead_amount, estimated_price and sort appear
    ''' only on outputs. A row may carry its own store_id next to the header store_id in
    ''' ManufacturingFields.
    ''' </summary>
    Private Shared ReadOnly ManufacturingOutputFields() As String = {
        "line_id", "item_id", "unit_id", "quantity", "store_id", "expiry",
        "overhead_percent", "overhead_amount", "estimated_price", "sort", "serials"}
    ''' <summary>
    ''' Raw rows share line_id, item_id, unit_id, quantity, store_id, expiry and serials with
    ''' outputs, and add output_line_id and note.
    ''' </summary>
    Private Shared ReadOnly ManufacturingRawFields() As String = {
        "line_id", "item_id", "unit_id", "quantity", "store_id", "expiry",
        "output_line_id", "serials", "note"}
    ''' <summary>
    ''' Three keys, and the only manufacturing list that carries raw_line_id. It pairs raw_line_id
    ''' with output_line_id and a quantity.
    ''' </summary>
    Private Shared ReadOnly ManufacturingContributionFields() As String = {
        "output_line_id", "raw_line_id", "quantity"}
    ''' <summary>
    ''' Each expense row has its own currency_id and rate next to the header currency_id and rate in
    ''' ManufacturingFields.
    ''' </summary>
    Private Shared ReadOnly ManufacturingExpenseFields() As String = {
        "account_id", "currency_id", "rate", "amount", "note"}
    ''' <summary>
    ''' Seven keys. A demand row carries output_line_id plus source_ref, source_sheet_id, source_id,
    ''' source_line_id and source_item_id, along with a quantity.
    ''' </summary>
    Private Shared ReadOnly ManufacturingDemandFields() As String = {
        "output_line_id", "source_ref", "source_sheet_id", "source_id",
        "source_line_id", "source_item_id", "quantity"}

    ' Desktop work-order and order-price field allow-lists.
    Private Shared ReadOnly DesktopWorkOrderFieldsAllowed() As String = {
    "version", "client_time", "offline", "work_order", "lines",
    "order_ref", "order_sheet_id", "order_id", "work_order_id",
    "work_order_ref", "old", "old_lines"}

    ''' <summary>
    ''' Identifies the order by order_ref alone, whereas OrderPriceFields uses sheet_id and
    ''' document_id. It adds offline, and both lists carry lines.
    ''' </summary>
    Private Shared ReadOnly DesktopOrderPriceFields() As String = {
    "version", "client_time", "offline",
    "order_ref", "lines"}

    ' Payroll run contract.
    Private Shared ReadOnly PayrollRunFields() As String = {
        "version", "client_time", "sheet_id",
        "period_start", "period_end", "payroll_group", "source_mode",
        "note", "run_no", "expense_account_id",
        "lines", "components", "journal", "approve", "offline"}

    ' Asset sale and movement contracts.
    Private Shared ReadOnly AssetSaleFields() As String = {
        "version", "client_time",
        "asset_id", "date", "note", "asset", "sheet_id",
        "proceeds", "proceeds_account_id", "journal", "offline"}
    ''' <summary>
    ''' Shares version, client_time, asset_id, date, note, asset, proceeds and offline with
    ''' AssetSaleFields. It adds movement and stock keys, and it drops sheet_id, proceeds_account_id
    ''' and journal.
    ''' </summary>
    Private Shared ReadOnly AssetMovementFields() As String = {
        "version", "client_time",
        "asset_id", "date", "note", "asset", "movement_type",
        "cost_amount", "accum_dep_release", "book_value", "proceeds",
        "quantity", "store_id", "item_id", "unit_id", "cost_center_id",
        "is_posted", "offline"}

    ' Desktop branch-form header fields.
    Friend Shared ReadOnly DesktopBranchFields() As String = {
        "price_type", "markup_text", "cash_box_id", "card_account_id",
        "expense_account_id", "rep_account_id", "rep_commission",
    "rep_commission_rows",
        "due_date", "grid_note", "reminder_time", "shipping_company_id", "shipping_customer_name",
        "shipping_customer_mobile", "shipping_address", "shipping_details",
        "shipping_quantity", "shipping_return", "shipping_note", "order_path_id",
            "asserted_totals", "order_kind", "order_sheet_id", "order_document_id", "order_document_ref",
            "source_sheet_id", "source_document_id", "source_document_ref", "header_store_id"}

    ' Desktop branch-form line fields.
    Private Shared ReadOnly DesktopBranchLineFields() As String = {"store_id", "hidden", "rec_note",
        "price_exact", "local_price", "line_amount", "extras_text"}

    ' Allowed difference between preview totals and desktop totals.
    Private Const DesktopTotalsTolerance As Decimal = 0.005D
    ' Hotel stay fields.
    Friend Shared ReadOnly DesktopHotelFields() As String = {
        "room_id", "check_in", "check_out", "room_status",
        "booking_sheet_id", "booking_document_id", "booking_ref"}

    ' Account-txn row kinds.
    Private Shared ReadOnly AccountTxnRowKinds As New Dictionary(Of String, Integer)(StringComparer.Ordinal) From {
        {"receipt.collection", 8},
        {"receipt.payment", 9},
        {"receipt.transfer", 12},
        {"journal.entry", 11}}

    ''' <summary>
    ''' Seven keys, including row_uuid and payload_hash. The currency key is curr_id and the date
    ''' key is txn_date, unlike currency_id and date in AccountTxnFields.
    ''' </summary>
    Private Shared ReadOnly AccountTxnKeys() As String = {"row_uuid", "account_id",
        "side", "amount", "curr_id", "txn_date", "payload_hash"}

    ' Marble block field allow-lists.
    Private Shared ReadOnly MarbleBlockFields() As String = {
        "groups", "operations", "accrual_document_no", "cuts"}
    ''' <summary>
    ''' Ten keys. group_id and material_line_id also open MarbleGroupFields, and the
    ''' technician_tree_id, technician_ref and technician_name trio recurs in MarbleOperationFields.
    ''' </summary>
    Private Shared ReadOnly MarbleCutFields() As String = {
        "group_id", "material_line_id", "technician_tree_id", "technician_ref",
        "technician_name", "wage_kind", "wage_rate", "cut_unit", "cut_edges", "cut_manual_quantity"}
    ''' <summary>
    ''' Eleven keys with _cm dimensions. It carries its own version key, separate from the top-level
    ''' version of the request lists, and shares sketch with MarbleOperationFields.
    ''' </summary>
    Private Shared ReadOnly MarbleGroupFields() As String = {
        "group_id", "material_line_id", "length_cm", "width_cm", "thickness_cm",
        "piece_count", "parcel_reference", "source_barcode_id", "version", "free_base", "sketch"}
    ''' <summary>
    ''' Nineteen keys. Sales and wage each have a manual quantity next to a plain quantity
    ''' (manual_sales_quantity and sales_quantity, manual_wage_quantity and wage_quantity). group_id
    ''' links an operation to a MarbleGroupFields row.
    ''' </summary>
    Private Shared ReadOnly MarbleOperationFields() As String = {
        "operation_id", "group_id", "line_id", "service_item_id", "service_name",
        "sales_unit", "edges", "manual_sales_quantity", "sales_quantity", "selling_price",
        "technician_tree_id", "technician_ref", "technician_name", "wage_unit",
        "wage_kind", "wage_rate", "manual_wage_quantity", "wage_quantity", "sketch"}

    ''' <summary>
    ''' Five entries: three 'n' dimensions with 0 and two 't' pack codes with non-zero fifth
    ''' arguments. The keys here are length, width and thickness without the _cm suffix that
    ''' MarbleGroupFields uses.
    ''' </summary>
    Private Shared ReadOnly SlabRowFields() As CardField = {
        New CardField("length", "Altol", "طول اللوح", "n"c, 0),
        New CardField("width", "Alard", "عرض اللوح", "n"c, 0),
        New CardField("thickness", "Alertefa", "ارتفاع اللوح", "n"c, 0),
        New CardField("pack", "Alhozma", "رقم الحزمة", "t"c, 300),
        New CardField("subpack", "SubPackCode", "الحزمة الفرعية", "t"c, 400)}

End Class
