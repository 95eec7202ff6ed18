''' <summary>
''' Single GetAccountToken call returning the account token as a string.
''' </summary>
Public Interface ISilaWhatsAppAccountTokenSource
    Function GetAccountToken() As String
End Interface
