Partial Public NotInheritable Class VelratoWorkspaceAuthorizationService

    ' A header journal captured on the invoice form may still be written only while the same
    ' user, permissions, data scope and company are current and the book is still allowed.
    Friend Shared Function CanWriteHeaderJournal(context As FrmFatora.FatoraJournalContext, userNumber As Long,
                                                 permissionIdentity As String, scopeIdentity As String) As Boolean
        If context Is Nothing OrElse context.FatoraID <= 0 OrElse OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then Return False
        Return String.Equals(context.ConnectionString, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) AndAlso
               CurrentUserNumber() = userNumber AndAlso
               String.Equals(CurrentPermissionIdentity(), permissionIdentity, StringComparison.Ordinal) AndAlso
               String.Equals(CurrentScopeIdentity(), scopeIdentity, StringComparison.Ordinal) AndAlso
               IsCurrentSheetAllowed(context.DocumentType)
    End Function

End Class
