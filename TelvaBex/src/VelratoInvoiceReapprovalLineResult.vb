''' <summary>
''' Carries one line's outcome as plain settable properties: a Succeeded flag, document identity
''' fields and Net amount, OldQaidID and FinalQaidID, before, after and result status texts, and
''' reason or error text; each String property starts as an empty string, not Nothing, unless a
''' caller assigns Nothing.
''' </summary>
Public Class VelratoInvoiceReapprovalLineResult
    Public Property Succeeded As Boolean
    Public Property FatoraID As Integer
    Public Property DocumentType As Integer
    Public Property DocumentNo As String = ""
    Public Property DocumentDate As String = ""
    Public Property SheetName As String = ""
    Public Property CustomerName As String = ""
    Public Property Net As Decimal

    Public Property OldQaidID As Integer
    Public Property FinalQaidID As Integer
    Public Property QaidStatus As String = ""
    Public Property AccountBalanceStatus As String = ""
    Public Property ItemStatus As String = ""

    Public Property BeforeStatus As String = ""
    Public Property AfterStatus As String = ""
    Public Property ResultStatus As String = ""

    Public Property ExclusionOrErrorReason As String = ""
    Public Property ErrorMessage As String = ""
End Class
