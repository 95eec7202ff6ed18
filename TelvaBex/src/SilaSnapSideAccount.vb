''' <summary>
''' Holds an account tied to a sheet id and a side number, with its currency.
''' </summary>
Public NotInheritable Class SilaSnapSideAccount
    Public SheetId As Long
    Public Side As Integer
    Public AccountId As Long
    Public Number As String = String.Empty
    Public Name As String = String.Empty
    Public CurrencyId As Integer
End Class
