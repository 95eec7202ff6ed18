Imports System.Data.SqlClient

' The order-workflow step the invoice form runs before approving a workflow target.
Public NotInheritable Class SilaOrderWorkflowApprovalGate
    Private Sub New()
    End Sub

    ' Re-matches the target's order links to its saved lines before the variance check, so the
    ' check measures current links (as the web approve does). A refused re-match keeps nothing;
    ' ReadLinkInfo then reports the refusal.
    Public Shared Sub Enforce(ByVal connectionString As String, ByVal targetDocType As Long, ByVal targetFatoraId As Long, ByVal actor As Long)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                If Not SilaDocumentLinkService.SchemaReady(connection, transaction) OrElse
                   SilaDocumentLinkService.LinksOfTarget(connection, transaction, targetDocType, targetFatoraId, False).Count = 0 Then Return
                Dim resync = VelratoOrderDocumentFactory.ResyncTargetLinks(connection, transaction, targetDocType, targetFatoraId,
                                                                           actor, AddressOf SilaOrderWorkflowHost.CanExecute)
                If resync.Outcome = SilaDocumentLinkOutcome.Refused Then
                    transaction.Rollback()
                Else
                    transaction.Commit()
                End If
            End Using
        End Using
    End Sub

End Class
