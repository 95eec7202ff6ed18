' Declares the nested data types that the invoice entry service passes between its steps. Lookups
' return either a resolved account or currency, or a list of suggestion options. Item and unit
' figures travel together in one record. The approval context gathers document, account, store,
' tree and currency settings in one place, alongside journal lines, structured input lines,
' expense allocations and paired document-currency and local amounts.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaInvoiceEntryService

    Partial Private Class SilaInvoiceAccountInfo
        Public Property IsMa As Boolean
        Public Property IsDa As Boolean
        Public Property IsLeaf As Boolean
    End Class

    ''' <summary>
    ''' ResolvedAccount stays Nothing until a match is set. Suggestions starts as an empty list, so
    ''' callers can add options or read Count without a null check.
    ''' </summary>
    Private Class SilaInvoiceAccountResolution
        Public Property ResolvedAccount As SilaInvoiceAccountInfo
        Public Property Suggestions As List(Of VelratoSuggestionOption) = New List(Of VelratoSuggestionOption)()
    End Class

    ''' <summary>
    ''' One record carries an item's figures together with those of a single unit, so a lookup can
    ''' return both at once.
    ''' </summary>
    Private Class SilaInvoiceItemInfo
        Public Property ItemId As Integer
        Public Property ItemNo As String
        Public Property ItemName As String
        Public Property ItemCost As Decimal
        Public Property ItemSar As Decimal
        Public Property ItemSarJ As Decimal
        Public Property ItemSarJJ As Decimal
        Public Property ItemCurrID As Integer
        Public Property ItemType As String
        Public Property UnitID As Integer
        Public Property UnitName As String
        Public Property UnitKmia As Decimal
        Public Property UnitSar As Decimal
    End Class

    Private Class SilaInvoiceCurrencyInfo
        Public Property CurrID As Integer
        Public Property CurrName As String
        Public Property CurrSarf As Decimal
    End Class

    ''' <summary>
    ''' Follows the same pattern as the account resolution: ResolvedCurrency is Nothing by default
    ''' and Suggestions is never Nothing on construction.
    ''' </summary>
    Private Class SilaInvoiceCurrencyResolution
        Public Property ResolvedCurrency As SilaInvoiceCurrencyInfo
        Public Property Suggestions As List(Of VelratoSuggestionOption) = New List(Of VelratoSuggestionOption)()
    End Class

    ''' <summary>
    ''' String members default to "" rather than Nothing, so they can be concatenated or compared
    ''' without a null guard.
    ''' </summary>
    Private Class SilaInvoiceApprovalContext
        Public Property FatoraID As Integer
        Public Property DocumentNo As String = ""
        Public Property SheetId As Integer
        Public Property SheetName As String = ""
        Public Property MainFormType As Integer
        Public Property DocumentWait As Integer
        Public Property QaidID As Integer
        Public Property AccountId As Integer
        Public Property TreeCostID As Integer
        Public Property StoreId As Integer
        Public Property StoreTreeID As Integer
        Public Property CurrID As Integer
        ''' <summary>
        ''' Defaults to 1D rather than 0, so a context whose rate is never set yields unchanged
        ''' amounts wherever this value is used as a multiplier.
        ''' </summary>
        Public Property CurrSarf As Decimal = 1D
        Public Property Total As Decimal
        Public Property Discount As Decimal
        Public Property Net As Decimal
        Public Property Note As String = ""
        Public Property DocumentDate As DateTime
        Public Property CostTotalLocal As Decimal
        Public Property StopFatoraQaid As Boolean
        Public Property StopFatoraCostSale As Boolean
        Public Property FatoraMasrof As Boolean
        Public Property SkipSetItemOrHesabMelsavel As Boolean
        Public Property OrderLinkedPermit As Boolean
        Public Property AwaitingPricingReceipt As Boolean
        Public Property TreeJardType As Integer
        Public Property TreeID_TotalPay As Integer
        Public Property TreeID_AlKhasmAlMasmoh As Integer
        Public Property TreeID_CostSale As Integer
        Public Property TreeID_TotalShra As Integer
        Public Property TreeID_AlKhasmAlMoktasab As Integer
        Public Property TreeID_AlKhasmAlMoktasab1 As Integer
        Public Property TreeID_MardodPay As Integer
        Public Property TreeID_MardodShra As Integer
        Public Property FromStoreTreeID As Integer
        Public Property ToStoreTreeID As Integer
        Public Property CardTreeID As Integer
        Public Property CardAmount As Decimal
        ''' <summary>
        ''' These are public fields, not properties. StockShares has no initializer and remains
        ''' Nothing until it is assigned.
        ''' </summary>
        Public StockAccountCount As Integer
        Public StockAccountMin As Integer
        Public StockShares As List(Of VelratoStockAccountShare)
    End Class

    ''' <summary>
    ''' Note defaults to "", so a line built without a note still carries a non-null string.
    ''' </summary>
    Private Class SilaInvoiceQaidLine
        Public Property TreeID As Integer
        Public Property Ma As Decimal
        Public Property Da As Decimal
        Public Property CurrMa As Decimal
        Public Property CurrDa As Decimal
        Public Property Note As String = ""
    End Class

    Public NotInheritable Class StructuredLine
        Public Property ItemId As Integer
        Public Property Quantity As Decimal
        ''' <summary>
        ''' Nullable, so a missing price (Nothing) stays distinct from an explicit price of zero.
        ''' </summary>
        Public Property Price As Decimal?
    End Class

    ''' <summary>
    ''' Both lists are ReadOnly fields: the list references cannot be replaced, but their contents
    ''' can. Each starts empty. Percent entries are nullable, so an absent percent stays distinct
    ''' from 0.
    ''' </summary>
    Friend NotInheritable Class WebInvoiceExpenses
        Public Mode As SilaInvoiceExpenseAllocationMode
        Public ReadOnly Lines As New List(Of VelratoInvoiceExpenseLine)()
        Public ReadOnly LinePercents As New List(Of Decimal?)()
    End Class

    ''' <summary>
    ''' Each amount appears twice, as a plain field and a Local-prefixed field. Rate is kept beside
    ''' them.
    ''' </summary>
    Friend NotInheritable Class WebInvoiceAmounts
        Public Total As Decimal
        Public Discount As Decimal
        Public Net As Decimal
        Public Paid As Decimal
        Public Card As Decimal
        Public Remaining As Decimal
        Public Rate As Decimal
        Public LocalTotal As Decimal
        Public LocalDiscount As Decimal
        Public LocalNet As Decimal
        Public LocalPaid As Decimal
        Public LocalCard As Decimal
        Public LocalRemaining As Decimal
    End Class
End Class
