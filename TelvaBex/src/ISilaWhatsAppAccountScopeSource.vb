''' <summary>
''' Single GetAccountScope call returning the scope as a string.
''' </summary>
Friend Interface ISilaWhatsAppAccountScopeSource
    Function GetAccountScope() As String
End Interface
