''' <summary>
''' Document book settings. Pricing requires Kind to equal the requested document kind. It reads
''' PriceTypeLocked as one-based, so zero means not locked and 2 selects price type 1. It parses
''' AddSarNisbaText as the percentage before its first '%', and blank text lets a customer's price
''' group override the type. Text fields start empty.
''' </summary>
Public NotInheritable Class SilaSnapBook
    Public SheetId As Long
    Public Name As String = String.Empty
    Public Kind As Integer
    Public StoreId As Integer
    Public CurrencyId As Integer
    Public PriceTypeLocked As Integer
    Public AddSarNisbaText As String = String.Empty
    Public NaqdyAjel As Integer
    Public TreeCostId As Integer
    Public FatoraTree1 As Long
    Public FatoraTree2 As Long
    Public CustomerRoot As Long
    Public SupplierRoot As Long
    Public ScopedItems As Boolean
    Public SkipStockCheck As Boolean
    Public StopsMovement As Boolean
    Public Hajez As Boolean
    Public Hotel As Boolean
    Public DeviceFix As Boolean
    Public DriverOnly As Boolean
    Public EsalCurrencyId As Integer
    Public EsalParentMa As Long
    Public EsalParentMa2 As Long
    Public EsalParentDa As Long
    Public EsalParentDa2 As Long
    Public EsalCostMa As Integer
    Public EsalCostDa As Integer
    Public BranchId As Long
    Public PaperType As Integer
    Public BottomNote As String = String.Empty
    Public Signature As String = String.Empty
    Public ShowAlbaad As Boolean
    Public BarcodeEntry As Boolean
    Public Restaurant As Boolean
    Public JournalCurrencyId As Integer
    Public JournalTreeCostId As Integer
End Class
