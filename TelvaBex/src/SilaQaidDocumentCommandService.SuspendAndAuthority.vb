Imports System.Data.SqlClient
Imports System.Threading

Partial Friend NotInheritable Class SilaQaidDocumentCommandService

    ' Returns a saved, approved invoice to draft in one transaction; with unlockLockedJournal its
    ' journal's lock (QaidDon) is cleared first, as the unlock-then-suspend action asks.
    Friend Shared Sub SuspendSavedInvoice(connectionString As String, invoice As Long, sheet As Long, formType As Integer,
                                          unlockLockedJournal As Boolean, token As CancellationToken)
        token.ThrowIfCancellationRequested()
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                If unlockLockedJournal Then
                    Using command As New SqlCommand("UPDATE q SET QaidDon=0 FROM dbo.TblQaidNo q JOIN dbo.TblFatora f ON f.QaidID=q.QaidID WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet AND ISNULL(q.QaidDon,0)<>0", connection, transaction)
                        command.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
                        command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
                        command.ExecuteNonQuery()
                    End Using
                End If
                VelratoInvoiceDocumentLifecycleService.SuspendWithin(connection, transaction, invoice, sheet, VelratoWorkspaceAuthorizationService.CurrentUserNumber())
                token.ThrowIfCancellationRequested()
                transaction.Commit()
            End Using
        End Using
    End Sub

    Partial Friend NotInheritable Class CurrentAuthority

        ' Refuses the operation unless the captured user, company, permissions and branch are still
        ' the current ones. The check is made here, so the token handed back is never cancelled.
        Friend Function Require(operation As String, source As String) As CancellationToken
            If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse
               Actor <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() OrElse
               Not String.Equals(Me.Source, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) OrElse
               Not String.Equals(PermissionIdentity, VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity(), StringComparison.Ordinal) OrElse
               BranchAtCapture <> CLng(OBJ.ToDec(CurrentBranchID, Nothing)) Then
                Throw New UnauthorizedAccessException("تغيرت الصلاحية أو الشركة قبل: " & operation) With {.Source = source}
            End If
            Return CancellationToken.None
        End Function

    End Class

End Class
