''' <summary>
''' Carries a currency draft's values as mirrored debit and credit sides, each with account, cost
''' center, currency, rate, cost, currency amount and local amount. It also holds sheet and
''' numbering identifiers, a base currency, profit and loss accounts, a customer account and a note.
''' String members start empty rather than null, and DirectValue starts True.
''' </summary>
Public Class SilaCurrencyEsalDraft

    Public Property Kind As Integer
    Public Property SheetId As Integer
    Public Property SheetName As String = ""
    Public Property NumberTable As String = ""
    Public Property BaseCurrencyId As Integer
    Public Property DebitAccountId As Integer
    Public Property DebitCostCenterId As Integer
    Public Property DebitCurrID As Integer
    Public Property DebitRate As Decimal
    Public Property DebitCost As Decimal
    Public Property DebitCurrAmount As Decimal
    Public Property DebitLocal As Decimal
    Public Property CreditAccountId As Integer
    Public Property CreditCostCenterId As Integer
    Public Property CreditCurrID As Integer
    Public Property CreditRate As Decimal
    Public Property CreditCost As Decimal
    Public Property CreditCurrAmount As Decimal
    Public Property CreditLocal As Decimal
    Public Property CreditAccountName As String = ""
    Public Property ProfitAccountId As Integer
    Public Property LossAccountId As Integer
    Public Property Note As String = ""
    Public Property CustomerAccountId As Integer
    Public Property DirectValue As Boolean = True

End Class
