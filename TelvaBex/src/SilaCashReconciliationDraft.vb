''' <summary>
''' Plain data holders with no methods: an account draft with public fields, and a reconciliation
''' draft that owns a list of per-account line drafts, so keeping their values consistent is left to
''' the code that fills them.
''' </summary>
Friend NotInheritable Class SilaWebAccountDraft
    Public ParentTreeId As Integer
    Public AccountName As String = ""
    Public MobileNo As String = ""
    Public CountryCode As String = "+218"
    Public Address As String = ""
    Public Note As String = ""
    Public CurrencyId As Long
    Public CostCenterId As Long
    Public NumberingMode As Long
End Class

Public Class SilaCashReconciliationLineDraft
    Public Property CashAccountText As String = ""
    Public Property CashAccountId As Integer
    Public Property CashAccountCode As String = ""
    Public Property CashAccountName As String = ""
    Public Property CashAccountParentName As String = ""
    Public Property ActualBalance As Decimal
    Public Property BookBalance As Decimal
    ''' <summary>
    ''' A Decimal defaults to zero, so this flag is what separates an unloaded BookBalance from a
    ''' real zero balance.
    ''' </summary>
    Public Property BookBalanceLoaded As Boolean
    ''' <summary>
    ''' Stored rather than computed, so nothing here updates it when either balance changes.
    ''' </summary>
    Public Property Difference As Decimal
    Public Property DifferenceType As String = ""
End Class

Public Class SilaCashReconciliationDraft
    Public Property SessionId As String = ""
    Public Property ChatId As Long
    Public Property OriginalText As String = ""
    Public Property AdjustmentAccountId As Integer
    Public Property AdjustmentAccountCode As String = ""
    Public Property AdjustmentAccountName As String = ""
    Public Property AdjustmentAccountParentName As String = ""
    Public Property AccountCreateParentId As Integer
    Public Property AccountCreateParentName As String = ""
    ''' <summary>
    ''' -1 is below every valid list index, so by default no line is pending.
    ''' </summary>
    Public Property PendingLineIndex As Integer = -1
    ''' <summary>
    ''' Each draft gets its own list, which starts empty rather than Nothing.
    ''' </summary>
    Public Property Lines As List(Of SilaCashReconciliationLineDraft) = New List(Of SilaCashReconciliationLineDraft)()
End Class
