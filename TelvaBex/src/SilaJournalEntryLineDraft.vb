''' <summary>
''' Carries one journal entry line as plain settable data: its side, several ways to identify the
''' account, amount, cost center, note, and optional currency and local amounts. The constructor
''' starts seven text fields as empty strings, while CostCenterName stays Nothing and the nullable
''' numbers stay unset.
''' </summary>
Public Class SilaJournalEntryLineDraft
    Public Sub New()
        Side = ""
        AccountText = ""
        AccountCode = ""
        AccountName = ""
        AccountParentName = ""
        AccountGroupHint = ""
        Note = ""
        PreferCreateAccount = False
    End Sub

    Public Property Side As String
    Public Property AccountText As String
    Public Property AccountId As Integer
    Public Property AccountCode As String
    Public Property AccountName As String
    Public Property AccountParentName As String
    Public Property AccountGroupHint As String
    Public Property Amount As Decimal
    Public Property CostCenterId As Integer
    Public Property CostCenterName As String
    Public Property Note As String
    Public Property PreferCreateAccount As Boolean
    Public Property WorkOrderMovementType As Integer?
    Public Property CurrencyId As Integer?
    Public Property CurrencyRate As Decimal?
    Public Property LocalAmount As Decimal?
End Class
