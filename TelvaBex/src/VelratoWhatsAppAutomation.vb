' Builds a fresh list of six rule definitions, each pairing a rule code with a trigger code and
' all created disabled through one helper. The enqueue service runs a caller-supplied enqueue
' action only when the caller reports a committed transaction, and turns both a skipped run and
' any exception into a False result instead of letting it propagate.
Option Strict On
Option Explicit On

Public NotInheritable Class VelratoWhatsAppAutomationDefinition
    Public Property RuleCode As String
    Public Property TriggerCode As String
    Public Property IsEnabled As Boolean
End Class

Public NotInheritable Class VelratoWhatsAppAutomationCatalog
    Private Sub New()
    End Sub

    Public Shared Function Definitions() As List(Of VelratoWhatsAppAutomationDefinition)
        ' A new list and new definition objects are built on every call, so a caller that changes
        ' IsEnabled on a returned item does not affect later calls.
        Return New List(Of VelratoWhatsAppAutomationDefinition) From {
            Disabled("INVOICE_RECEIPT_PDF", "POST_COMMIT_INVOICE_RECEIPT"),
            Disabled("STATEMENT_DEBT", "POST_COMMIT_STATEMENT_DEBT"),
            Disabled("CHEQUE_DUE", "POST_COMMIT_CHEQUE_DUE"),
            Disabled("WORK_ORDER_ORDER", "POST_COMMIT_WORK_ORDER_ORDER"),
            Disabled("OWNER_SHIFT", "POST_COMMIT_OWNER_SHIFT"),
            Disabled("STOCK_ALERT", "POST_COMMIT_STOCK_ALERT")
        }
    End Function

    Private Shared Function Disabled(code As String, trigger As String) As VelratoWhatsAppAutomationDefinition
        Return New VelratoWhatsAppAutomationDefinition With {.RuleCode = code, .TriggerCode = trigger, .IsEnabled = False}
    End Function
End Class

Public NotInheritable Class VelratoWhatsAppPostCommitEnqueueService
    Private Sub New()
    End Sub

    Public Shared Function TryEnqueue(transactionCommitted As Boolean, enqueue As Action) As Boolean
        If Not transactionCommitted OrElse enqueue Is Nothing Then Return False
        Try
            enqueue()
            Return True
        Catch
            Return False
        End Try
    End Function
End Class
