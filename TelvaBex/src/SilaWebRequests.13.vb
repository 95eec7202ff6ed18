' Routes one stored command to its handler by the command's kind text. ExecuteDocumentCommand
' reads the Kind column of the command row and picks a Save, Update, state-change, lock,
' messaging, import or Desktop handler for it. Every handler gets the caller's open connection and
' transaction, so its database work belongs to that transaction and commits or rolls back with it.
' Many kinds go to a shared handler with a different numeric code or flag. A kind that matches no
' case, and some kinds in non-desktop rows, end in a SilaWebRejection.
Imports Newtonsoft.Json.Linq
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Returns the Outcome of whichever handler the kind selects and never commits or rolls back tx
    ''' itself. The settings row reaches only the invoice, receipt, journal and import-commit
    ''' handlers. The connection string reaches only the handlers that take it as a parameter.
    ''' </summary>
    Private Shared Function ExecuteDocumentCommand(c As SqlConnection, tx As SqlTransaction, row As DataRow, settings As DataRow, connectionString As String, webUser As WebUser, body As JObject) As Outcome
        ' CStr on a DBNull Kind value throws InvalidCastException, so a command row must carry a
        ' non-null Kind before it reaches this method.
        Dim kind As String = CStr(row("Kind"))

        ' Select Case takes the first matching Case. If a named constant such as
        ' ManufacturingCreateKind or CardAccountKind held the same text as an earlier literal, the
        ' earlier branch would win and the later handler would never run.
        Select Case kind
            ' The three invoice kinds share SaveInvoice and differ only in the numeric code passed
            ' (1, 3 or 2). The command row is passed on as well.
            Case "sale.invoice"
                Return SaveInvoice(c, tx, webUser, settings, body, 1, row)
            Case "sale.return"
                Return SaveInvoice(c, tx, webUser, settings, body, 3, row)
            Case "purchase.invoice"
                Return SaveInvoice(c, tx, webUser, settings, body, 2, row)
            ' Collection and payment receipts both use SaveReceipt, with codes 8 and 9. The
            ' payment case is listed further down, but because the kinds are distinct literals the
            ' order does not change the result.
            Case "receipt.collection"
                Return SaveReceipt(c, tx, webUser, settings, body, 8, row)
            ' These three context and preview kinds take no settings or command row, only the user
            ' and request body.
            Case "pos.preview"
                Return PreviewInvoice(c, tx, webUser, body)
            Case "invoice.context"
                Return InvoiceCommandContext(c, tx, webUser, body)
            Case "invoice.fields"
                Return InvoiceFieldsContext(c, tx, webUser, body)
            Case "receipt.payment"
                Return SaveReceipt(c, tx, webUser, settings, body, 9, row)
            Case "journal.entry"
                Return SaveJournal(c, tx, webUser, settings, body, row)
            ' Every SaveStockDocument call here passes Nothing and False for its last two
            ' arguments. Only the numeric code differs, for example 5 for "sale.quotation" and 10
            ' for "stock.transfer".
            Case "sale.quotation"
                Return SaveStockDocument(c, tx, webUser, body, 5, row, Nothing, False)
            Case "sale.supplyorder"
                Return SaveStockDocument(c, tx, webUser, body, 17, row, Nothing, False)
            Case "purchase.return"
                Return SaveStockDocument(c, tx, webUser, body, 4, row, Nothing, False)
            Case "purchase.quotation"
                Return SaveStockDocument(c, tx, webUser, body, 13, row, Nothing, False)
            Case "purchase.order"
                Return SaveStockDocument(c, tx, webUser, body, 18, row, Nothing, False)
            Case "stock.transfer"
                Return SaveStockDocument(c, tx, webUser, body, 10, row, Nothing, False)
            Case "stock.issue"
                Return SaveStockDocument(c, tx, webUser, body, 15, row, Nothing, False)
            Case "stock.receipt"
                Return SaveStockDocument(c, tx, webUser, body, 16, row, Nothing, False)
            Case "stock.opening"
                Return SaveStockDocument(c, tx, webUser, body, 6, row, Nothing, False)
            ' Several kinds are named constants rather than literals. Their text is defined
            ' elsewhere in the class, and they are matched exactly like the literal cases.
            Case ManufacturingCreateKind
                Return DesktopManufacturing(c, tx, row, webUser, body, connectionString)
            ' Opening a count and reading its lines always use the same handler regardless of the
            ' row. Only submission is split by IsDesktopRow.
            Case "stock.count.open"
                Return CountOpen(c, tx, webUser, body, connectionString)
            Case "stock.count.lines"
                Return CountLines(c, tx, webUser, body, connectionString, Nothing)
            ' IsDesktopRow decides between a Desktop handler, which also receives the command row,
            ' and the other handler, which does not. The same pattern repeats for edit, shift,
            ' transfer, party and order kinds below.
            Case "stock.count.submit"
                Return If(IsDesktopRow(row), DesktopCount(c, tx, row, webUser, body, connectionString), CountSubmit(c, tx, webUser, body))
            ' "stock.jard" has no non-desktop handler. For other rows it rejects with the same
            ' code and field as an unknown kind, so callers cannot tell the two cases apart.
            Case "stock.jard"
                If IsDesktopRow(row) Then Return DesktopJard(c, tx, row, webUser, body, connectionString)
                Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
            ' Creating an account card always uses SaveAccountCard. The CardAccountKind case is
            ' split by IsDesktopRow.
            Case "account.create"
                Return SaveAccountCard(c, tx, webUser, body, row)
            Case CardAccountKind
                Return If(IsDesktopRow(row), DesktopAccountEdit(c, tx, row, webUser, body), UpdateAccountCard(c, tx, webUser, body))
            Case "item.create"
                Return SaveItemCard(c, tx, webUser, body, row)
            Case CardItemKind
                Return If(IsDesktopRow(row), DesktopItemEdit(c, tx, row, webUser, body, connectionString), UpdateItemCard(c, tx, webUser, body, connectionString))
            Case "category.create"
                Return SaveCategoryCard(c, tx, webUser, body, row)
            Case "costcenter.create"
                Return SaveCostCenterCard(c, tx, webUser, body)
            Case "shift.open"
                Return If(IsDesktopRow(row), DesktopShiftOpen(c, tx, row, webUser, body, connectionString), ShiftOpen(c, tx, row, webUser, body, connectionString))
            Case "shift.join"
                Return If(IsDesktopRow(row), DesktopShiftJoin(c, tx, row, webUser, body, connectionString), ShiftJoin(c, tx, webUser, body, connectionString))
            ' The Desktop close path always passes False as its last argument from this
            ' dispatcher. The other path receives the command row, as shift opening does.
            Case BatchShiftService
                Return If(IsDesktopRow(row), DesktopShiftClose(c, tx, row, webUser, body, connectionString, False), ShiftClose(c, tx, row, webUser, body, connectionString))
            Case "receipt.transfer"
                Return If(IsDesktopRow(row), DesktopTransfer(c, tx, row, webUser, body), SaveTransfer(c, tx, webUser, body))
            Case ReservationKind
                Return DesktopReservation(c, tx, row, webUser, body, connectionString)
            Case MarbleWageKind
                Return DesktopMarbleWage(c, tx, row, webUser, body, connectionString)
            ' Cash and card settlements share SaveSettlement. The Boolean is True only for
            ' "settlement.card".
            Case "settlement.cash"
                Return SaveSettlement(c, tx, webUser, body, False, row)
            Case "settlement.card"
                Return SaveSettlement(c, tx, webUser, body, True, row)
            ' Invoice edits, deletes, approvals and cancellations receive only the user and body.
            ' Note that "invoice.cancel" is routed to SuspendInvoice.
            Case "invoice.update"
                Return UpdateInvoice(c, tx, webUser, body)
            Case "invoice.delete"
                Return DeleteInvoice(c, tx, webUser, body)
            Case "invoice.approve"
                Return ApproveInvoice(c, tx, webUser, body)
            Case "invoice.cancel"
                Return SuspendInvoice(c, tx, webUser, body)
            ' One handler covers both receipt approval and cancellation. True means approve and
            ' False means cancel.
            Case "receipt.approve"
                Return ChangeReceiptState(c, tx, webUser, body, True)
            Case "receipt.cancel"
                Return ChangeReceiptState(c, tx, webUser, body, False)
            Case "journal.cancel"
                Return SuspendJournal(c, tx, webUser, body)
            ' IsCurrencyTarget is checked before any update runs, so a receipt update that targets
            ' a currency document goes to UpdateCurrencyDocument instead of UpdateReceipt.
            Case "receipt.update"
                Return If(IsCurrencyTarget(c, tx, body), UpdateCurrencyDocument(c, tx, webUser, body), UpdateReceipt(c, tx, webUser, body))
            Case "receipt.delete"
                Return DeleteReceipt(c, tx, webUser, body)
            Case "journal.update"
                Return UpdateJournal(c, tx, webUser, body)
            Case "journal.delete"
                Return DeleteJournal(c, tx, webUser, body)
            Case "journal.post"
                Return PostJournal(c, tx, webUser, body)
            ' Currency purchases and sales share one handler, with codes 19 and 20.
            Case "currency.purchase"
                Return SaveCurrencyDocument(c, tx, webUser, body, 19, row)
            Case "currency.sale"
                Return SaveCurrencyDocument(c, tx, webUser, body, 20, row)
            ' Account messages pass True for claims and False for statements. Document messages
            ' pass the invoice or receipt lock-family constant.
            Case "message.claim"
                Return SendAccountMessage(c, tx, row, webUser, body, connectionString, True)
            Case "message.statement"
                Return SendAccountMessage(c, tx, row, webUser, body, connectionString, False)
            Case "message.invoice"
                Return SendDocumentMessage(c, tx, row, webUser, body, connectionString, LockFamilyInvoice)
            Case "message.receipt"
                Return SendDocumentMessage(c, tx, row, webUser, body, connectionString, LockFamilyReceipt)
            Case "financialtxn.entry"
                Return SaveFinancialTxn(c, tx, webUser, body, row)
            Case "payroll.run"
                Return DesktopPayrollRun(c, tx, row, webUser, body, connectionString)
            Case "asset.sale"
                Return DesktopAssetMovement(c, tx, row, webUser, body, connectionString, True)
            Case "asset.movement"
                Return DesktopAssetMovement(c, tx, row, webUser, body, connectionString, False)
            Case "financialtxn.update"
                Return UpdateFinancialTxn(c, tx, webUser, body)
            ' The five financial-transaction actions share one handler, selected by a lowercase
            ' action string. Only creation and update have their own methods.
            Case "financialtxn.approve"
                Return ApplyFinancialTxnAction(c, tx, webUser, body, "approve")
            Case "financialtxn.cancel"
                Return ApplyFinancialTxnAction(c, tx, webUser, body, "cancel")
            Case "financialtxn.delete"
                Return ApplyFinancialTxnAction(c, tx, webUser, body, "delete")
            Case "financialtxn.lock"
                Return ApplyFinancialTxnAction(c, tx, webUser, body, "lock")
            Case "financialtxn.unlock"
                Return ApplyFinancialTxnAction(c, tx, webUser, body, "unlock")
            ' Lock and unlock share ChangeDocumentLock, with True meaning lock. Invoices and
            ' receipts use lock-family constants, while journals pass the literal "journal".
            Case "invoice.lock"
                Return ChangeDocumentLock(c, tx, webUser, body, LockFamilyInvoice, True)
            Case "invoice.unlock"
                Return ChangeDocumentLock(c, tx, webUser, body, LockFamilyInvoice, False)
            Case "receipt.lock"
                Return ChangeDocumentLock(c, tx, webUser, body, LockFamilyReceipt, True)
            Case "receipt.unlock"
                Return ChangeDocumentLock(c, tx, webUser, body, LockFamilyReceipt, False)
            Case "journal.lock"
                Return ChangeDocumentLock(c, tx, webUser, body, "journal", True)
            Case "journal.unlock"
                Return ChangeDocumentLock(c, tx, webUser, body, "journal", False)
            Case "document.classify"
                Return ClassifyDocument(c, tx, webUser, row, body, connectionString)
            Case "account.transaction"
                Return AccountTransaction(c, tx, webUser, body, row, connectionString)
            Case "party.create"
                Return If(IsDesktopRow(row), DesktopPartyCreate(c, tx, row, webUser, body), CreateGeneralCard(c, tx, webUser, body))
            ' Project and branch cards use one save method each. The Boolean is True for an update
            ' and False for a create.
            Case "project.create"
                Return SaveProjectCard(c, tx, webUser, body, False)
            Case "project.update"
                Return SaveProjectCard(c, tx, webUser, body, True)
            Case "branch.create"
                Return SaveBranchCard(c, tx, webUser, body, False)
            Case "branch.users.set"
                Return SetUserBranches(c, tx, webUser, body)
            Case "branch.setup.propose"
                Return ProposeBranchSetup(c, tx, webUser, body)
            Case "branch.setup"
                Return ExecuteBranchSetup(c, tx, webUser, body)
            Case "branch.update"
                Return SaveBranchCard(c, tx, webUser, body, True)
            ' The attachment kinds are separate commands, each running in its own call and
            ' transaction, and this dispatcher does not enforce that begin precedes commit.
            Case "attachment.begin"
                Return AttachmentBegin(c, tx, webUser, body)
            Case "attachment.commit"
                Return AttachmentCommit(c, tx, webUser, body)
            Case "attachment.delete"
                Return AttachmentDelete(c, tx, webUser, body)
            ' Of the import kinds, only "import.commit" receives the settings and command row. The
            ' parse, profile and validate kinds see just the user and body.
            Case "import.parse"
                Return ImportParse(c, tx, webUser, body)
            Case "import.profile"
                Return ImportProfile(c, tx, webUser, body)
            Case "import.validate"
                Return ImportValidate(c, tx, webUser, body)
            Case "import.commit"
                Return ImportCommit(c, tx, webUser, settings, body, row)
            ' Reminder and CRM kinds pass the action as a lowercase string together with the
            ' connection string.
            Case "reminder.read"
                Return ReminderAction(c, tx, webUser, body, "read", connectionString)
            Case "reminder.snooze"
                Return ReminderAction(c, tx, webUser, body, "snooze", connectionString)
            Case "reminder.done"
                Return ReminderAction(c, tx, webUser, body, "done", connectionString)
            Case "crm.activity.done"
                Return CrmActivityAction(c, tx, webUser, body, "done", connectionString)
            Case "crm.activity.postpone"
                Return CrmActivityAction(c, tx, webUser, body, "postpone", connectionString)
            Case "crm.activity.create"
                Return CrmActivityCreate(c, tx, webUser, body, connectionString)
            Case "crm.visit.checkin"
                Return CrmVisitAction(c, tx, webUser, body, "checkin", connectionString)
            Case "crm.visit.checkout"
                Return CrmVisitAction(c, tx, webUser, body, "checkout", connectionString)
            ' Each order state change passes the same action word to both the Desktop handler and
            ' OrderStateCommand, so both paths see "confirm", "close" or "reopen".
            Case "order.confirm"
                Return If(IsDesktopRow(row), DesktopOrderState(c, tx, row, webUser, body, "confirm"), OrderStateCommand(c, tx, webUser, body, "confirm"))
            Case "order.close"
                Return If(IsDesktopRow(row), DesktopOrderState(c, tx, row, webUser, body, "close"), OrderStateCommand(c, tx, webUser, body, "close"))
            Case "order.reopen"
                Return If(IsDesktopRow(row), DesktopOrderState(c, tx, row, webUser, body, "reopen"), OrderStateCommand(c, tx, webUser, body, "reopen"))
            ' Work-order create and update share DesktopWorkOrder, with True for create. There is
            ' no non-desktop branch for any work-order kind.
            Case DesktopWorkOrderCreateKind
                Return DesktopWorkOrder(c, tx, row, webUser, body, True)
            Case DesktopWorkOrderUpdateKind
                Return DesktopWorkOrder(c, tx, row, webUser, body, False)
            Case "workorder.delete"
                Return DesktopWorkOrderDelete(c, tx, row, webUser, body)
            Case "order.create.target"
                Return OrderCreateTarget(c, tx, webUser, body, row)
            Case "order.price"
                Return If(IsDesktopRow(row), DesktopOrderPrice(c, tx, row, webUser, body), OrderPriceCommand(c, tx, webUser, body))
            Case "order.produce"
                Return OrderProduceCommand(c, tx, webUser, body, row)
            ' Both branch-document kinds go to one handler, which receives the command row and
            ' presumably reads the kind back from it.
            Case BranchDocEditKind, BranchDocDeleteKind
                Return DesktopBranchDoc(c, tx, row, webUser, body, connectionString)
            ' Any unmatched kind, including an empty string, is rejected here rather than
            ' returning a default Outcome.
            Case Else
                Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
        End Select
    End Function


End Class
