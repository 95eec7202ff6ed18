Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaDocumentLink

    ' Reads the target's links on the company connection and tries re-matching them to its saved
    ' lines inside a transaction that is rolled back, so nothing is written: the outcome tells
    ' whether the approval may go on.
    Public Shared Function ReadLinkInfo(ByVal targetDocType As Long, ByVal targetFatoraId As Long) As SilaDocumentLinkInfo
        Dim info As New SilaDocumentLinkInfo With {
            .ConnectionString = SilaOrderWorkflowHost.CurrentConnectionString(),
            .DocType = targetDocType, .FatoraID = targetFatoraId}
        Using connection As New SqlConnection(info.ConnectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                If Not SilaDocumentLinkService.SchemaReady(connection, transaction) OrElse
                   Not VelratoOrderWorkflowSettings.IsActiveFor(connection, transaction, targetDocType) Then
                    info.Outcome = SilaDocumentLinkOutcome.WorkflowOff
                    Return info
                End If
                info.Links = SilaDocumentLinkService.LinksOfTarget(connection, transaction, targetDocType, targetFatoraId, False)
                If info.Links.Count = 0 Then Return info
                Dim trial = VelratoOrderDocumentFactory.ResyncTargetLinks(connection, transaction, targetDocType, targetFatoraId,
                                                                          0L, AddressOf SilaOrderWorkflowHost.CanExecute)
                info.Outcome = trial.Outcome
                info.Message = trial.Message
                transaction.Rollback()
            End Using
        End Using
        Return info
    End Function

End Class
