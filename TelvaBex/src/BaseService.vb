''' <summary>
''' Plain data holders for an SMS send: VelratoSmsDebtRow carries one recipient's input values, and
''' VelratoSmsSendResult gathers counts plus VelratoSmsSendLogRow entries for logged recipients.
''' </summary>
Public Class VelratoSmsDebtRow
    Public Property SMS_TreeName As String
    Public Property SMS_TreeMelsavel As Decimal
    Public Property SMS_MobileNo As String
    Public Property SMS_CurrName As String
    Public Property SMS_CustomMessage As String
End Class

Public Class VelratoSmsSendResult
    Public Property SentCount As Integer
    Public Property SkipCount As Integer
    Public Property ErrorCount As Integer
    Public Property TotalCount As Integer
    ''' <summary>
    ''' Starts as an empty list for each new instance, so callers can add log rows without assigning
    ''' it first.
    ''' </summary>
    Public Property LogRows As New List(Of VelratoSmsSendLogRow)
End Class

Public Class VelratoSmsSendLogRow
    Public Property StatusText As String
    Public Property TreeName As String
    Public Property MobileNo As String
    Public Property Note As String
    Public Property IsSuccess As Boolean
End Class
