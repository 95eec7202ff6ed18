''' <summary>
''' A single line in a Financial Transaction draft/result.
''' One "سطر" of the account board is one line: Debit/Credit on a TreeID
''' plus cost-center, project, note, and party fields.
''' </summary>
Public NotInheritable Class SilaFinancialTxnLine
    Public Property TreeID As Long
    Public Property PendingPartyID As Long
    Public Property PendingControlTreeID As Long
    Public Property Debit As Decimal
    Public Property Credit As Decimal
    Public Property TreeCostID As Long
    Public Property ProjectID As Long
    Public Property ProjectItemID As Long
    ''' <summary>
    ''' Note and TreeName start as empty strings rather than Nothing, so a new line can be read
    ''' without null checks.
    ''' </summary>
    Public Property Note As String = ""
    Public Property TreeName As String = ""
End Class
