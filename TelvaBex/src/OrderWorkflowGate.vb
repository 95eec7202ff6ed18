Imports System.Data.SqlClient

' Order-workflow marks the invoice form writes after its own save.
Friend NotInheritable Class OrderWorkflowGate

    Private Sub New()
    End Sub

    ' Marks a saved, still-waiting purchase invoice as held until its variance is approved, with the
    ' reason in the document history; nothing is kept if the mark cannot be written.
    Friend Shared Sub MarkHoldForVariance(connectionString As String, sheet As Long, document As Long, actor As Long, reason As String)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                VelratoPurchaseMatchService.SetAwaiting(connection, transaction, sheet, document, True, actor, reason)
                transaction.Commit()
            End Using
        End Using
    End Sub

End Class
