Imports System.Data.SqlClient

Partial Friend NotInheritable Class OrderWorkflowGate

    ' After the invoice form saved a workflow target, whichever orders it came from: its links are
    ' re-matched to the saved lines and its sources' states recalculated (as the web commands do
    ' after their own save). A posted purchase invoice (purchaseInvoice) is no longer awaiting
    ' variance approval. A refused re-match keeps nothing and is reported.
    Friend Shared Sub MarkInvoiceSavedFromAnySource(connectionString As String, sheet As Long, document As Long, actor As Long,
                                                   purchaseInvoice As Boolean)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                If Not SilaDocumentLinkService.SchemaReady(connection, transaction) OrElse
                   Not VelratoOrderWorkflowSettings.IsActiveFor(connection, transaction, sheet) OrElse
                   SilaDocumentLinkService.LinksOfTarget(connection, transaction, sheet, document, False).Count = 0 Then Return
                Dim resync = VelratoOrderDocumentFactory.ResyncTargetLinks(connection, transaction, sheet, document, actor,
                                                                           AddressOf SilaOrderWorkflowHost.CanExecute)
                If resync.Outcome = SilaDocumentLinkOutcome.Refused Then Throw New InvalidOperationException(resync.Message)
                VelratoOrderDocumentFactory.AfterTargetStateChanged(connection, transaction, sheet, document, actor)
                If purchaseInvoice AndAlso SilaOrderWorkflowSql.ToInt(SilaOrderWorkflowSql.Scalar(connection, transaction,
                    "SELECT COUNT(*) FROM dbo.TblFatora WHERE DocumentType=@d AND FatoraID=@f AND ISNULL(Del,0)<>1 AND ISNULL(DocumentWait,0)<>1",
                    "@d", sheet, "@f", document)) > 0 Then
                    VelratoPurchaseMatchService.SetAwaiting(connection, transaction, sheet, document, False, actor, Nothing)
                End If
                transaction.Commit()
            End Using
        End Using
    End Sub

End Class
