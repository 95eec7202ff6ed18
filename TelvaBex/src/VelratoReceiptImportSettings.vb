''' <summary>
''' Holds import options as settable properties with no logic of their own; any numeric or Boolean
''' property left unset keeps its type default of 0 or False.
''' </summary>
Friend NotInheritable Class VelratoReceiptImportSettings
    Public Property FormType As Integer
    Public Property SheetID As Integer
    ''' <summary>
    ''' This and TblNoName start as empty strings, so a new instance never holds Nothing here until
    ''' assigned.
    ''' </summary>
    Public Property SheetName As String = ""
    Public Property TblNoName As String = ""

    Public Property DefaultCashAccountID As Long
    Public Property DefaultCostCenterID As Long
    Public Property DefaultCurrencyID As Long

    Public Property RequireCostCenter As Boolean
    Public Property ProjectRequired As Boolean


    Public Property ShiftID As Long
    Public Property BranchID As Long

    Public Property CanCreateAccounts As Boolean
    Public Property UserCanSkipNature As Boolean
    Public Property UserCanSkipMaxMelsavel As Boolean
    Public Property RestaurantMode As Boolean

    Public Property CustomerRootID As Long
    Public Property SupplierRootID As Long

    ''' <summary>
    ''' Date.Today is read once for each instance as it is built, giving that day at midnight; an
    ''' instance kept past midnight keeps the earlier date.
    ''' </summary>
    Public Property DefaultDate As DateTime = Date.Today

    Public Property DiscountAccountID As Long
End Class
