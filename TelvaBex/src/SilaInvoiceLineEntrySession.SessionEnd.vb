Imports System.Data.SqlClient

' Ends an invoice-line entry session that the invoice form does not hold for a header commit:
' the line written in trip A is either confirmed as it stands or rolled back.
Partial Friend NotInheritable Class SilaInvoiceLineEntrySession

    ' Commits trip A's line without header changes. A session the timer already closed has
    ' rolled back, so there is nothing to confirm. The session serves this one call only.
    Friend Sub ConfirmEntry()
        Try
            If Not StopTimeout() Then Throw New InvalidOperationException("ENTRY_SESSION_CLOSED")
            SilaCompanyLinkState.GuardOperation(LossToken)
            CommitSent = True
            Transaction.Commit()
            MarkCommitted()
        Finally
            Dispose()
        End Try
    End Sub

    ' An uncommitted session rolls back when disposed; a committed one only closes.
    Friend Sub RevertUnsaved()
        Dispose()
    End Sub

    Friend Function TeardownCartAsync() As Task
        Dispose()
        Return Task.CompletedTask
    End Function
End Class
