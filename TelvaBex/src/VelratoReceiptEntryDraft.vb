' Holds the state of a receipt entry while it is being assembled. The class has only
' auto-properties and no logic, so any checks on these values happen in the code that reads them.
' Text properties start as empty strings, and integer identifiers start at 0 until they are set.
Imports Newtonsoft.Json

Public Class VelratoReceiptEntryDraft

    Public Property SessionId As String = ""
    Public Property ChatId As Long
    Public Property OriginalText As String = ""

    Public Property ReceiptKind As String = ""
    Public Property SheetId As Integer
    Public Property SheetName As String = ""
    Public Property SheetTblNoName As String = ""
    Public Property FormTypeNumber As Integer
    Public Property CreditAccountText As String = ""
    Public Property DebitAccountText As String = ""
    Public Property CreditAccountId As Integer
    Public Property CreditAccountCode As String = ""
    Public Property CreditAccountName As String = ""
    Public Property DebitAccountId As Integer
    Public Property DebitAccountCode As String = ""
    Public Property DebitAccountName As String = ""
    ''' <summary>
    ''' Nullable so that an amount not yet given can be told apart from an amount of zero, unlike
    ''' Discount, which starts at 0.
    ''' </summary>
    Public Property Amount As System.Nullable(Of Decimal)
    Public Property Discount As Decimal = 0D
    Public Property CurrencyText As String = ""
    Public Property CurrID As Integer = 0
    Public Property CurrName As String = ""
    Public Property CurrSarf As Decimal = 1D
    Public Property CostCenterText As String = ""
    Public Property CostCenterId As Integer
    ''' <summary>
    ''' Nullable, unlike CostCenterId, so an unset debit or credit side has no value instead of 0.
    ''' </summary>
    Public Property DebitCostCenterId As System.Nullable(Of Integer)
    Public Property CreditCostCenterId As System.Nullable(Of Integer)
    Public Property CostCenterCode As String = ""
    Public Property CostCenterName As String = ""

    Public Property Note As String = ""
    Public Property MissingField As String = ""

    ''' <summary>
    ''' The initializer runs once for each new instance, so this holds the local time at which the
    ''' draft object was constructed, unless it is reassigned later.
    ''' </summary>
    Public Property CreatedAt As DateTime = DateTime.Now

    Public Property PresetCreditAccountId As Integer
    Public Property PresetDebitAccountId As Integer

End Class
