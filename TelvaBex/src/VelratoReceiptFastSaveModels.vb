''' <summary>
''' Carries the inputs and outputs of a fast receipt save as two plain property bags. The request
''' gathers connection and culture settings, the EsalRow and QaidNoRow data rows, debit and credit
''' trees, cost centers, amounts, currency data and pending party IDs. The result returns the saved
''' EsalID and QaidID, the document number, balances and elapsed time. Apart from two derived flags,
''' neither class validates or computes anything, and every property keeps its type default
''' (Nothing, zero or False) until a caller sets it.
''' </summary>
Public NotInheritable Class VelratoReceiptFastSaveRequest
    Public Property ConnectionString As String
    Public Property Culture As Global.System.Globalization.CultureInfo
    Public Property UiCulture As Global.System.Globalization.CultureInfo

    Public Property SheetID As Long
    Public Property FormType As Integer
    Public Property NumberTable As String
    Public Property UserNo As Long
    Public Property TypedDocumentNo As String

    Public Property EsalRow As Global.System.Data.DataRow
    Public Property QaidNoRow As Global.System.Data.DataRow

    Public Property QaidNotePrefix As String
    Public Property DiscountNotePrefix As String
    Public Property DebitTreeID As Long
    Public Property CreditTreeID As Long
    Public Property DebitTreeText As String
    Public Property CreditTreeText As String
    Public Property DebitCostCenterID As Decimal
    Public Property CreditCostCenterID As Decimal
    Public Property ProjectTag As String
    Public Property GarmetraAmalID As Decimal
    Public Property EnterNo As Decimal

    Public Property CurrencyAmount As Decimal
    Public Property CurrencyDiscount As Decimal
    Public Property LocalAmount As Decimal
    Public Property LocalDiscount As Decimal
    Public Property Note As String

    Public Property CurrencyID As Decimal
    Public Property CurrencyRate As Decimal
    Public Property DelValue As Decimal

    ''' <summary>
    ''' Typed as Object, so these accept any value, including Nothing, with no conversion done here.
    ''' </summary>
    Public Property AllowedDiscountDebitTree As Object
    Public Property EarnedDiscountCreditTree As Object
    Public Property ProjectID As Object
    Public Property ProjectItemID As Object
    Public Property BranchID As Object

    Public Property ProjectsEnabled As Boolean
    Public Property BranchSessionActive As Boolean
    Public Property BaseCurrencyID As Long
    Public Property BalanceGridTreeID As Long

    ''' <summary>
    ''' This is a caller-supplied delegate that takes two strings and returns a list of strings;
    ''' this class only stores it and never invokes it.
    ''' </summary>
    Public Property JournalLines As Global.System.Func(Of String, String, Global.System.Collections.Generic.List(Of String))
    Public Property CurrencyIds As Global.System.Collections.Generic.List(Of Long)

    Public Property PendingDebitPartyID As Long
    Public Property PendingDebitControlTreeID As Long
    Public Property PendingCreditPartyID As Long
    Public Property PendingCreditControlTreeID As Long
    ''' <summary>
    ''' A party counts as pending only when its ID is positive, so the default 0 or any negative
    ''' value gives False, while 15 gives True.
    ''' </summary>
    Public ReadOnly Property HasPendingDebit As Boolean
        Get
            Return PendingDebitPartyID > 0
        End Get
    End Property
    ''' <summary>
    ''' The credit side follows the same rule, independent of the debit flag.
    ''' </summary>
    Public ReadOnly Property HasPendingCredit As Boolean
        Get
            Return PendingCreditPartyID > 0
        End Get
    End Property
End Class

Public NotInheritable Class VelratoReceiptFastSaveResult
    Public Property EsalID As Long
    Public Property QaidID As Long
    Public Property DocumentNo As String
    Public Property DebitBalance As Decimal
    Public Property CreditBalance As Decimal
    ''' <summary>
    ''' The column layout of this table is not defined in this class.
    ''' </summary>
    Public Property CurrencyBalances As Global.System.Data.DataTable
    Public Property ElapsedMilliseconds As Long
    Public Property DebitTreeID As Long
    Public Property CreditTreeID As Long
End Class
