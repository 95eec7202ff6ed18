''' <summary>Document type numbers, the keys of SilaDocumentTypeNames.</summary>
Public NotInheritable Class SilaDocumentTypes
    Public Const Manufacturing As Integer = 14
    Public Const StockIssue As Integer = 15
    Public Const StockReceipt As Integer = 16
    Public Const SupplyOrder As Integer = 17
End Class
