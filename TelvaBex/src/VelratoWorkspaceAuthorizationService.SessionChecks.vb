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

    ''' <summary>
    ''' The company now open: the server and database of the open connection (the module's names where
    ''' the connection string does not name them), trimmed and upper-cased like the data scope key, so
    ''' "SERVER|DATABASE". Empty when no company is open.
    ''' </summary>
    Public Shared Function CurrentCompanyIndex() As String
        Dim server = "", database = ""
        If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then Return String.Empty
        Try
            Dim connection As New SqlClient.SqlConnectionStringBuilder(OBJ.SQLconn.ConnectionString)
            server = connection.DataSource : database = connection.InitialCatalog
        Catch
        End Try
        If String.IsNullOrWhiteSpace(server) Then server = Convert.ToString(ServerName, Globalization.CultureInfo.InvariantCulture)
        If String.IsNullOrWhiteSpace(database) Then database = Convert.ToString(DataBaseName, Globalization.CultureInfo.InvariantCulture)
        server = If(server, "").Trim() : database = If(database, "").Trim()
        If database.Length = 0 Then Return String.Empty
        Return (server & "|" & database).ToUpperInvariant()
    End Function

End Class
