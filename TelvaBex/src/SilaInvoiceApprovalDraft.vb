''' <summary>
''' Holds one invoice awaiting approval as plain settable properties, with no logic of its own: the
''' session and chat it came from, the original text, the resolved sheet, document, account, store
''' and currency, and the money totals. String properties start as empty strings rather than
''' Nothing, CurrSarf starts at 1D, and CreatedAt takes Date.Now when the instance is built. Net is
''' stored, never calculated from Total and Discount.
''' </summary>
Public Class SilaInvoiceApprovalDraft
    Public Property SessionId As String = ""
    Public Property ChatId As Long
    Public Property OriginalText As String = ""
    Public Property InvoiceNumberText As String = ""
    Public Property MainFormType As Integer
    Public Property DocumentKind As String = ""
    Public Property SheetId As Integer
    Public Property SheetName As String = ""
    Public Property FatoraID As Integer
    Public Property DocumentNo As String = ""
    Public Property QaidID As Integer
    Public Property AccountId As Integer
    Public Property AccountCode As String = ""
    Public Property AccountName As String = ""
    Public Property StoreId As Integer
    Public Property StoreName As String = ""
    Public Property DocumentDate As Date
    Public Property ItemCount As Integer
    Public Property CurrID As Integer
    Public Property CurrName As String = ""
    Public Property CurrSarf As Decimal = 1D
    Public Property Total As Decimal
    Public Property Discount As Decimal
    Public Property Net As Decimal
    Public Property CreatedAt As Date = Date.Now
End Class
