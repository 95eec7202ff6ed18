''' <summary>
''' Field-only records describing documents captured offline on a device: invoices, receipts, stock
''' moves, journals, currency and financial vouchers, counts, settlements, shift opens and closes,
''' and new account, item and category cards. They have no methods or checks. Every class whose name
''' ends in Capture carries Ref, Device, CapturedUtc and LocalDate, and the line-bearing captures
''' nest lists of line records. Amounts, rates, dates and times are kept as text that defaults to an
''' empty string, so any parsing happens in the code that reads these records. Nullable fields, and
''' lists declared without New, start as Nothing, so a reader can tell an absent value from zero,
''' False or an empty list.
''' </summary>
Public NotInheritable Class SilaOfflineCaptureLine
    Public LineId As String = String.Empty
    Public ItemId As Integer
    Public UnitId As Integer
    Public Quantity As String = String.Empty
    Public Price As String = String.Empty
    Public Note As String = String.Empty
    Public ItemRef As String = String.Empty
    Public UnitLineId As String = String.Empty
    ''' <summary>
    ''' Serials has no initializer, so it stays Nothing until a caller assigns a list; readers must
    ''' handle Nothing as well as an empty list.
    ''' </summary>
    Public Serials As List(Of String)
    Public Expiry As String = String.Empty
    ''' <summary>
    ''' The brackets let the keyword Auto serve as a field name, and callers still write line.Auto.
    ''' </summary>
    Public [Auto] As Boolean
    Public StoreId As Integer
    ''' <summary>
    ''' As a nullable Boolean, Hidden starts as Nothing, which keeps "not set" apart from an
    ''' explicit False.
    ''' </summary>
    Public Hidden? As Boolean
    Public RecNote As String = String.Empty
    Public PriceExact As String = String.Empty
    Public LocalPrice As String = String.Empty
    Public LineAmount As String = String.Empty
    Public ExtrasText As String = String.Empty
    Public ExpensePercent As String = String.Empty
    Public CountMoment As String = String.Empty
    Public BranchBook As String = String.Empty
End Class

''' <summary>
''' An invoice holds this through its Hotel field, which starts as Nothing, so an invoice with no
''' stay carries no record at all. CheckIn and CheckOut are text, not Date.
''' </summary>
Public NotInheritable Class SilaOfflineHotelStay
    Public RoomId As Long
    Public CheckIn As String = String.Empty
    Public CheckOut As String = String.Empty
    ''' <summary>
    ''' RoomStatus is nullable, so an unset status stays distinct from status 0.
    ''' </summary>
    Public RoomStatus? As Integer
    ''' <summary>
    ''' BookingSheetId, BookingId and BookingRef default to 0, 0 and an empty string, and nothing
    ''' here checks that they agree.
    ''' </summary>
    Public BookingSheetId As Long
    Public BookingId As Long
    Public BookingRef As String = String.Empty
End Class

''' <summary>
''' Invoice and stock captures both hold this through Links, which starts as Nothing. It pairs an
''' order reference and a source reference, each given as a sheet id, a document id and a text ref,
''' all zero or empty by default.
''' </summary>
Public NotInheritable Class SilaOfflineLinks
    Public OrderKind As Integer
    Public OrderSheetId As Long
    Public OrderDocumentId As Long
    Public OrderDocumentRef As String = String.Empty
    Public SourceSheetId As Long
    Public SourceDocumentId As Long
    Public SourceDocumentRef As String = String.Empty
End Class

''' <summary>
''' These are the rows of an invoice's Expenses list, which itself starts as Nothing; Rate and
''' Amount are unparsed text.
''' </summary>
Public NotInheritable Class SilaOfflineExpenseRow
    Public AccountId As Long
    Public CurrencyId As Long
    Public Rate As String = String.Empty
    Public Amount As String = String.Empty
    Public Note As String = String.Empty
End Class

''' <summary>
''' These are the rows of an invoice's RepRows list. ItemId is Long here, while
''' SilaOfflineCaptureLine.ItemId is Integer.
''' </summary>
Public NotInheritable Class SilaOfflineCommissionRow
    Public AccountId As Long
    Public Rule As String = String.Empty
    Public Note As String = String.Empty
    Public ItemId As Long
    Public ItemRuleId As Long
    Public LineId As String = String.Empty
End Class

''' <summary>
''' Holds one account's net figure, as text, inside SilaOfflineAssertedTotals.JournalNet.
''' </summary>
Public NotInheritable Class SilaOfflineAssertedLeg
    Public AccountId As Long
    Public Net As String = String.Empty
End Class

''' <summary>
''' Invoice and stock captures hold this through Asserted, which starts as Nothing, so a capture
''' without it differs from one whose totals are all empty strings.
''' </summary>
Public NotInheritable Class SilaOfflineAssertedTotals
    Public Total As String = String.Empty
    Public Discount As String = String.Empty
    Public Net As String = String.Empty
    Public Paid As String = String.Empty
    Public Remaining As String = String.Empty
    ''' <summary>
    ''' Unlike Asserted itself, JournalNet is created with New, so a new totals record starts with
    ''' an empty list rather than Nothing.
    ''' </summary>
    Public JournalNet As New List(Of SilaOfflineAssertedLeg)
    ''' <summary>
    ''' JournalStated is a separate flag defaulting to False; the record does not tie it to whether
    ''' JournalNet has entries.
    ''' </summary>
    Public JournalStated As Boolean
End Class

''' <summary>
''' This is the widest capture: header, payment, representative and shipping fields plus Lines, with
''' the optional nested records Asserted, Hotel, Links, Expenses and RepRows left as Nothing unless
''' set.
''' </summary>
Public NotInheritable Class SilaOfflineInvoiceCapture
    Public AccountRef As String = String.Empty
    Public PartyRef As String = String.Empty
    ''' <summary>
    ''' Kind defaults to the text sale.invoice when the capturing code leaves it unchanged.
    ''' </summary>
    Public Kind As String = "sale.invoice"
    ''' <summary>
    ''' InTransit is nullable, so an unset value differs from False.
    ''' </summary>
    Public InTransit? As Boolean
    Public SheetId As Long
    Public AccountId As Long
    ''' <summary>
    ''' PaymentMode defaults to the text cash; CardAmount and CardAccountId are separate fields that
    ''' stay empty and 0 unless set.
    ''' </summary>
    Public PaymentMode As String = "cash"
    Public CardAmount As String = String.Empty
    Public CardAccountId As Long
    Public ReturnPayment As Boolean
    Public CurrencyId As Integer
    Public StoreId As Integer
    Public Discount As String = String.Empty
    Public Note As String = String.Empty
    Public Rate As String = String.Empty
    Public DeliveryAt As String = String.Empty
    Public PriceHidden As Boolean
    ''' <summary>
    ''' Lines starts as an empty list, whereas RepRows and Expenses below start as Nothing.
    ''' </summary>
    Public Lines As New List(Of SilaOfflineCaptureLine)
    Public Ref As String = String.Empty
    Public Device As String = String.Empty
    ''' <summary>
    ''' CapturedUtc has no initializer, so it holds the Date default of 1 January 0001 until set;
    ''' LocalDate is kept separately as text.
    ''' </summary>
    Public CapturedUtc As Date
    Public LocalDate As String = String.Empty
    Public Approve As Boolean
    ''' <summary>
    ''' PriceType, CashBoxId and ExpenseAccountId are nullable, so 0 stays available as a stated
    ''' value distinct from unset.
    ''' </summary>
    Public PriceType? As Integer
    Public MarkupText As String = String.Empty
    Public CashBoxId? As Long
    Public HeaderCardAccountId As Long
    Public ExpenseAccountId? As Long
    Public RepAccountId As Long
    Public RepCommission As String = String.Empty
    Public RepRows As List(Of SilaOfflineCommissionRow)
    Public DueDate As String = String.Empty
    Public GridNote As String = String.Empty
    Public ReminderTime As String = String.Empty
    Public ShippingCompany As Long
    Public ShippingCustomerName As String = String.Empty
    Public ShippingCustomerMobile As String = String.Empty
    Public ShippingAddress As String = String.Empty
    Public ShippingDetails As String = String.Empty
    Public ShippingQuantity As String = String.Empty
    Public ShippingReturn As String = String.Empty
    Public ShippingNote As String = String.Empty
    Public OrderPathId As Long
    Public Asserted As SilaOfflineAssertedTotals
    Public Hotel As SilaOfflineHotelStay
    Public Links As SilaOfflineLinks
    Public Expenses As List(Of SilaOfflineExpenseRow)
    Public ExpenseMode As Integer
    Public Classification As Integer
End Class

''' <summary>
''' Receipts carry no lines. Invoice links come through the InvoiceSheetId, InvoiceRef and InvoiceId
''' fields and through InvoiceLinks, which starts as Nothing.
''' </summary>
Public NotInheritable Class SilaOfflineReceiptCapture
    Public AccountRef As String = String.Empty
    Public PartyRef As String = String.Empty
    Public SheetId As Long
    Public AccountId As Long
    Public CashBoxId As Long
    Public CurrencyId As Integer
    Public Amount As String = String.Empty
    Public Discount As String = String.Empty
    Public Note As String = String.Empty
    Public Rate As String = String.Empty
    Public Ref As String = String.Empty
    Public Device As String = String.Empty
    Public CapturedUtc As Date
    Public LocalDate As String = String.Empty
    ''' <summary>
    ''' CreditAccountName has no initializer, so it starts as Nothing rather than an empty string;
    ''' ReminderNote below behaves the same.
    ''' </summary>
    Public CreditAccountName As String
    Public ReminderDate As String = String.Empty
    Public ReminderTime As String = String.Empty
    Public ReminderNote As String
    Public LocalAmount As String = String.Empty
    Public InvoiceSheetId As Long
    Public InvoiceRef As String = String.Empty
    Public InvoiceId As Long
    Public ExpenseInvoiceRef As String = String.Empty
    Public ExpenseInvoiceId As Long
    Public InvoiceLinks As List(Of SilaOfflineInvoiceLink)
    ''' <summary>
    ''' The cost center ids are nullable, unlike BranchId, ProjectId and DriverId, which default to
    ''' 0.
    ''' </summary>
    Public DebitCostCenterId? As Long
    Public CreditCostCenterId? As Long
    Public BranchId As Long
    Public ProjectId As Long
    Public ProjectItemId As Long
    Public DriverId As Long
    ''' <summary>
    ''' DriverReservation reuses SilaOfflineInvoiceLink for its sheet id, ref and id, and starts as
    ''' Nothing.
    ''' </summary>
    Public DriverReservation As SilaOfflineInvoiceLink
    Public Classification As Integer
End Class

''' <summary>
''' Holds a sheet id, text ref and numeric id, used by a receipt's InvoiceLinks list and its
''' DriverReservation.
''' </summary>
Public NotInheritable Class SilaOfflineInvoiceLink
    Public SheetId As Long
    Public Ref As String = String.Empty
    Public Id As Long
End Class

''' <summary>
''' Shares most header, representative and shipping fields with the invoice capture but has no
''' payment, hotel or expense parts; ToStoreId and HeaderStoreId sit beside StoreId.
''' </summary>
Public NotInheritable Class SilaOfflineStockCapture
    Public AccountRef As String = String.Empty
    Public PartyRef As String = String.Empty
    ''' <summary>
    ''' Kind defaults to the text stock.issue.
    ''' </summary>
    Public Kind As String = "stock.issue"
    Public SheetId As Long
    Public StoreId As Integer
    Public ToStoreId As Integer
    Public AccountId As Long
    Public CurrencyId As Integer
    Public Note As String = String.Empty
    Public PriceHidden As Boolean
    Public Lines As New List(Of SilaOfflineCaptureLine)
    Public Ref As String = String.Empty
    Public Device As String = String.Empty
    Public CapturedUtc As Date
    Public LocalDate As String = String.Empty
    Public Approve As Boolean
    Public Discount As String = String.Empty
    Public PriceType? As Integer
    Public MarkupText As String = String.Empty
    Public CashBoxId? As Long
    Public RepAccountId As Long
    Public RepCommission As String = String.Empty
    Public DueDate As String = String.Empty
    Public GridNote As String = String.Empty
    Public ReminderTime As String = String.Empty
    Public ShippingCompany As Long
    Public ShippingCustomerName As String = String.Empty
    Public ShippingCustomerMobile As String = String.Empty
    Public ShippingAddress As String = String.Empty
    Public ShippingDetails As String = String.Empty
    Public ShippingQuantity As String = String.Empty
    Public ShippingReturn As String = String.Empty
    Public ShippingNote As String = String.Empty
    Public OrderPathId As Long
    Public Asserted As SilaOfflineAssertedTotals
    Public Links As SilaOfflineLinks
    Public Rate As String = String.Empty
    Public HeaderStoreId As Integer
    Public Classification As Integer
End Class

''' <summary>
''' Debit and Credit are separate text amounts, and the record does not stop both from being filled.
''' </summary>
Public NotInheritable Class SilaOfflineJournalLine
    Public LineId As String = String.Empty
    Public AccountId As Long
    Public Debit As String = String.Empty
    Public Credit As String = String.Empty
    Public Note As String = String.Empty
    Public ProjectId As Long
    Public ProjectItemId As Long
    ''' <summary>
    ''' WorkOrderType is nullable, so an unset type differs from type 0.
    ''' </summary>
    Public WorkOrderType? As Integer
    Public CurrencyId As Integer
    Public CurrencyRate As String = String.Empty
    Public LocalAmount As String = String.Empty
End Class

''' <summary>
''' Lines starts empty. DocumentDate is text kept apart from LocalDate, and ReminderNote, like the
''' receipt's, starts as Nothing.
''' </summary>
Public NotInheritable Class SilaOfflineJournalCapture
    Public SheetId As Long
    Public CurrencyId As Integer
    Public Note As String = String.Empty
    Public Rate As String = String.Empty
    Public Lines As New List(Of SilaOfflineJournalLine)
    Public Ref As String = String.Empty
    Public Device As String = String.Empty
    Public CapturedUtc As Date
    Public LocalDate As String = String.Empty
    Public Approve As Boolean
    Public DocumentDate As String = String.Empty
    Public Classification As Integer
    Public ReminderDate As String = String.Empty
    Public ReminderTime As String = String.Empty
    Public ReminderNote As String
    Public BranchId As Long
End Class

''' <summary>
''' A single-amount capture with no lines, pairing CurrencyAccountId with CashAccountId, both 0 by
''' default.
''' </summary>
Public NotInheritable Class SilaOfflineCurrencyCapture
    Public SheetId As Long
    Public CurrencyAccountId As Long
    Public Amount As String = String.Empty
    Public Rate As String = String.Empty
    Public CashAccountId As Long
    Public Classification As Integer
    Public Note As String = String.Empty
    Public Ref As String = String.Empty
    Public Device As String = String.Empty
    Public CapturedUtc As Date
    Public LocalDate As String = String.Empty
    Public Approve As Boolean
End Class

''' <summary>
''' Same shape as SilaOfflineJournalLine without the project, work order, currency and local amount
''' fields.
''' </summary>
Public NotInheritable Class SilaOfflineFinancialLine
    Public LineId As String = String.Empty
    Public AccountId As Long
    Public Debit As String = String.Empty
    Public Credit As String = String.Empty
    Public Note As String = String.Empty
End Class

''' <summary>
''' Pairs one HeaderAccountId with a list of financial lines that starts empty.
''' </summary>
Public NotInheritable Class SilaOfflineFinancialCapture
    Public SheetId As Long
    Public HeaderAccountId As Long
    Public Classification As Integer
    Public CurrencyId As Integer
    Public Rate As String = String.Empty
    Public Note As String = String.Empty
    Public Lines As New List(Of SilaOfflineFinancialLine)
    Public Ref As String = String.Empty
    Public Device As String = String.Empty
    Public CapturedUtc As Date
    Public LocalDate As String = String.Empty
    Public Approve As Boolean
End Class

''' <summary>
''' Lines reuse SilaOfflineCaptureLine and start empty, while BranchBooks starts as Nothing.
''' </summary>
Public NotInheritable Class SilaOfflineCountCapture
    Public SheetId As Long
    Public StoreId As Integer
    Public Note As String = String.Empty
    Public Approve As Boolean
    Public Lines As New List(Of SilaOfflineCaptureLine)
    Public BranchApprovedDate As String = String.Empty
    Public BranchApprovedTime As String = String.Empty
    Public BranchBooks As List(Of SilaOfflineCountBook)
    Public Classification As Integer
    Public Ref As String = String.Empty
    Public Device As String = String.Empty
    Public CapturedUtc As Date
    Public LocalDate As String = String.Empty
End Class

''' <summary>
''' ItemId is Long here but Integer on SilaOfflineCaptureLine; Book is text.
''' </summary>
Public NotInheritable Class SilaOfflineCountBook
    Public ItemId As Long
    Public ItemRef As String = String.Empty
    Public Expiry As String = String.Empty
    Public Book As String = String.Empty
End Class

''' <summary>
''' Its lines are SilaOfflineJardLine rather than SilaOfflineCaptureLine; CountDate is text.
''' </summary>
Public NotInheritable Class SilaOfflineJardCapture
    Public SheetId As Long
    Public StoreId As Integer
    Public CountDate As String = String.Empty
    Public Lines As New List(Of SilaOfflineJardLine)
    Public Ref As String = String.Empty
    Public Device As String = String.Empty
    Public CapturedUtc As Date
    Public LocalDate As String = String.Empty
End Class

''' <summary>
''' Counted is text; ItemId and UnitId are Integer, as on SilaOfflineCaptureLine.
''' </summary>
Public NotInheritable Class SilaOfflineJardLine
    Public LineId As String = String.Empty
    Public ItemId As Integer
    Public UnitId As Integer
    Public Counted As String = String.Empty
    Public Expiry As String = String.Empty
    Public BranchBook As String = String.Empty
End Class

''' <summary>
''' Card is a plain Boolean defaulting to False; Delivered and Remaining are text.
''' </summary>
Public NotInheritable Class SilaOfflineSettlementCapture
    Public Card As Boolean
    Public SheetId As Long
    Public Delivered As String = String.Empty
    Public Remaining As String = String.Empty
    Public Note As String = String.Empty
    Public Ref As String = String.Empty
    Public Device As String = String.Empty
    Public CapturedUtc As Date
    Public LocalDate As String = String.Empty
    Public Approve As Boolean
End Class

''' <summary>
''' Has no shift id of its own; the close capture carries ShiftId and OpenRef.
''' </summary>
Public NotInheritable Class SilaOfflineShiftOpenCapture
    Public OpeningCash As String = String.Empty
    Public OpeningBank As String = String.Empty
    Public Note As String = String.Empty
    Public Ref As String = String.Empty
    Public Device As String = String.Empty
    Public CapturedUtc As Date
    Public LocalDate As String = String.Empty
End Class

Public NotInheritable Class SilaOfflineShiftCount
    ''' <summary>
    ''' The brackets escape the keyword Type; it defaults to the text cash.
    ''' </summary>
    Public [Type] As String = "cash"
    Public AccountId As Long
    Public Counted As String = String.Empty
    Public Note As String = String.Empty
End Class

Public NotInheritable Class SilaOfflineShiftCloseCapture
    Public ShiftId As Long
    Public OpenRef As String = String.Empty
    ''' <summary>
    ''' Accounts starts as an empty list of per-account counted amounts.
    ''' </summary>
    Public Accounts As New List(Of SilaOfflineShiftCount)
    Public Note As String = String.Empty
    Public Ref As String = String.Empty
    Public Device As String = String.Empty
    Public CapturedUtc As Date
    Public LocalDate As String = String.Empty
End Class

Public NotInheritable Class SilaOfflineAccountCardCapture
    ''' <summary>
    ''' AccountKind defaults to the text customer; the id fields default to 0.
    ''' </summary>
    Public AccountKind As String = "customer"
    Public Name As String = String.Empty
    Public Mobile As String = String.Empty
    Public CountryCode As String = String.Empty
    Public Address As String = String.Empty
    Public Note As String = String.Empty
    Public CurrencyId As Integer
    Public CostCenterId As Integer
    Public CustomerGroupId As Integer
    Public Ref As String = String.Empty
    Public Device As String = String.Empty
    Public CapturedUtc As Date
    Public LocalDate As String = String.Empty
End Class

''' <summary>
''' Factor and Price are unparsed text.
''' </summary>
Public NotInheritable Class SilaOfflineItemUnit
    Public LineId As String = String.Empty
    Public Name As String = String.Empty
    Public Factor As String = String.Empty
    Public Price As String = String.Empty
    Public Barcode As String = String.Empty
End Class

''' <summary>
''' Barcodes and Units start as empty lists, and CategoryId and CategoryRef default to 0 and an
''' empty string.
''' </summary>
Public NotInheritable Class SilaOfflineItemCardCapture
    Public Name As String = String.Empty
    Public Code As String = String.Empty
    Public CategoryId As Integer
    Public CategoryRef As String = String.Empty
    Public ItemType As String = String.Empty
    Public UnitName As String = String.Empty
    Public Price1 As String = String.Empty
    Public Price2 As String = String.Empty
    Public Price3 As String = String.Empty
    Public ReorderLevel As String = String.Empty
    Public Barcodes As New List(Of String)
    Public Units As New List(Of SilaOfflineItemUnit)
    Public CanSeePrice As Boolean
    Public Ref As String = String.Empty
    Public Device As String = String.Empty
    Public CapturedUtc As Date
    Public LocalDate As String = String.Empty
End Class

''' <summary>
''' ParentId and ParentRef default to 0 and an empty string; the record sets no rule on which of
''' them names the parent.
''' </summary>
Public NotInheritable Class SilaOfflineCategoryCapture
    Public Name As String = String.Empty
    Public ParentId As Integer
    Public ParentRef As String = String.Empty
    Public Ref As String = String.Empty
    Public Device As String = String.Empty
    Public CapturedUtc As Date
    Public LocalDate As String = String.Empty
End Class
