''' <summary>
''' Plain data holders for an invoice entry flow: a header draft, which carries account, store, cost
''' centre and currency as entered text alongside resolved ids and names, its line drafts, and the
''' result of a save. No behaviour lives here, so each default below is what a caller sees before it
''' assigns anything.
''' </summary>
Public Class VelratoInvoiceEntryDraft
    Public Property SessionId As String = ""
    Public Property ChatId As Long
    Public Property OriginalText As String = ""
    Public Property MainFormType As Integer
    Public Property DocumentKind As String = ""
    Public Property SheetId As Integer
    Public Property SheetName As String = ""
    Public Property SheetTblNoName As String = ""
    Public Property FatoraSarType As Integer
    Public Property SkipSetItemOrHesabMelsavel As Boolean
    Public Property AccountText As String = ""
    Public Property AccountId As Integer
    Public Property AccountCode As String = ""
    Public Property AccountName As String = ""
    Public Property StoreText As String = ""
    Public Property StoreId As Integer
    Public Property StoreName As String = ""
    Public Property CostCenterText As String = ""
    Public Property CostCenterId As Integer
    Public Property CostCenterCode As String = ""
    Public Property CostCenterName As String = ""
    Public Property CurrencyText As String = ""
    Public Property CurrID As Integer
    Public Property CurrName As String = ""
    ''' <summary>
    ''' Starts at 1 rather than 0, so a draft whose currency was never resolved still carries a
    ''' non-zero value here.
    ''' </summary>
    Public Property CurrSarf As Decimal = 1D
    Public Property Discount As Decimal
    Public Property Note As String = ""
    ''' <summary>
    ''' Created empty with every draft, so callers can add lines without a null check.
    ''' </summary>
    Public Property Items As List(Of VelratoInvoiceEntryLineDraft) = New List(Of VelratoInvoiceEntryLineDraft)()
    Public Property RequestedAction As String = ""
    Public Property MissingField As String = ""
    ''' <summary>
    ''' Defaults to -1, a value no zero-based list index takes, so it can mean that no item is
    ''' flagged.
    ''' </summary>
    Public Property MissingItemIndex As Integer = -1
    ''' <summary>
    ''' Taken from the local clock when the draft object is constructed, not when it is saved.
    ''' </summary>
    Public Property CreatedAt As DateTime = DateTime.Now
End Class

Public Class VelratoInvoiceEntryLineDraft
    Public Property RawText As String = ""
    Public Property OriginalLineText As String = ""
    Public Property LineIndex As Integer = 0
    Public Property ItemText As String = ""
    Public Property ItemId As Integer
    Public Property ItemNo As String = ""
    Public Property ItemName As String = ""
    Public Property UnitID As Integer
    Public Property UnitName As String = ""
    ''' <summary>
    ''' These three values start at 1 rather than 0, so a line whose values are never set keeps
    ''' non-zero factors.
    ''' </summary>
    Public Property UnitKmia As Decimal = 1D
    Public Property FatoraKmia As Decimal = 1D
    Public Property Kmia As Decimal = 1D
    ''' <summary>
    ''' Nullable, so an absent price stays distinct from a price of zero, unlike LocalPrice, which
    ''' defaults to 0.
    ''' </summary>
    Public Property Price As Decimal?
    Public Property LocalPrice As Decimal = 0D
    Public Property LineTotal As Decimal = 0D
    Public Property ItemCost As Decimal = 0D
    Public Property Note As String = ""
    Public Property PendingNewItemUnitName As String = ""
    Public Property PendingNewItemBarcode As String = ""
    Public Property PendingNewItemCategory As String = ""
    Public Property ExpiryDate As DateTime?
    ''' <summary>
    ''' Has no initializer, so it is Nothing until assigned, unlike the header's Items list.
    ''' </summary>
    Public Property Serials As List(Of String)
    Public Property BarcodeId As Long = 0
    Public Property BarcodeText As String = ""
    Public Property DimLength As Decimal = 0D
    Public Property DimWidth As Decimal = 0D
    Public Property DimHeight As Decimal = 0D
    Public Property DimCount As Decimal = 0D
    Public Property StoreId As Integer
    Public Property LineNote As String
    Public Property HideRow As Integer?
    Public Property ExactPrice As Boolean
    Public Property StoredLocalPrice As Decimal?
    Public Property ExtrasText As String
End Class

Public Class VelratoInvoiceEntrySaveResult
    ''' <summary>
    ''' Newtonsoft JSON serialization skips these fields, so serialized output holds only the four
    ''' public properties.
    ''' </summary>
    <Newtonsoft.Json.JsonIgnore> Friend CapturedPrintSource As String
    ''' <summary>
    ''' Created empty, while the other list field is Nothing until assigned.
    ''' </summary>
    <Newtonsoft.Json.JsonIgnore> Friend LineIds As New List(Of Long)
    <Newtonsoft.Json.JsonIgnore> Friend TotalsDiffer As List(Of String)
    <Newtonsoft.Json.JsonIgnore> Friend CostStockLegs As List(Of String)
    <Newtonsoft.Json.JsonIgnore> Friend PostingRefused As String
    Public Property FatoraID As Integer
    Public Property DocumentNo As String
    Public Property DocumentType As Integer
    Public Property QaidID As Integer
End Class
