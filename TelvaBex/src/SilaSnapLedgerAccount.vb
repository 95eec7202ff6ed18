''' <summary>
''' Holds a ledger account's id, number, name and currency; both flags default to True.
''' </summary>
Public NotInheritable Class SilaSnapLedgerAccount
    Public Id As Long
    Public Number As String = String.Empty
    Public Name As String = String.Empty
    Public CurrencyId As Integer
    Public IsMa As Boolean = True
    Public IsDa As Boolean = True
End Class
