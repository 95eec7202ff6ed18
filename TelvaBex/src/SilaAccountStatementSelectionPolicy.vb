' Decides whether a user may choose the general account statement. The pure rule and the
' current-user version check in the same order: full access passes, a denied command fails, module
' access passes, and otherwise a personal or group workspace shortcut decides. The shortcut lookup
' opens its own SqlConnection with OBJ.SQLconn's connection string and probes each optional table
' before querying it. Tables found to exist are cached per connection string in a shared
' dictionary guarded by a lock. Any exception during the lookup yields False.
Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class SilaAccountStatementSelectionPolicy

    ''' <summary>
    ''' Keyed by the full connection string. Only positive results are stored, so a missing table is
    ''' probed again on every call and is picked up once it is created. Entries are never removed.
    ''' </summary>
    Private Shared ReadOnly ExistingTablesByConnection As New Dictionary(Of String, HashSet(Of String))
    Private Shared ReadOnly ExistingTablesLock As New Object()

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The shortcut flag matters only when the command is allowed and module access is not. For
    ''' example, (False, True, False, True) gives True, while (False, False, True, True) gives
    ''' False.
    ''' </summary>
    Public Shared Function CanChooseGeneral(isAdministrator As Boolean, commandAllowed As Boolean,
                                            accountingModuleAllowed As Boolean, hasAssignedShortcut As Boolean) As Boolean
        If isAdministrator Then Return True
        If commandAllowed = False Then Return False
        Return If(accountingModuleAllowed, True, hasAssignedShortcut)
    End Function

    ''' <summary>
    ''' A negative user number denies and zero passes. The legacy command check runs before the
    ''' module check, so a denied BarTreeHaraka field overrides module access.
    ''' </summary>
    Public Shared Function CanChooseGeneralForCurrentUser() As Boolean
        Dim userNo = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        If userNo < 0 Then Return False
        If userNo = 0 Then Return True
        If SilaPermissionEvaluator.CanExecuteLegacyField("BarTreeHaraka", False) = False Then Return False
        If SilaPermissionEvaluator.CanExecute("module.accounting.access", False) Then Return True
        Return HasAssignedShortcutForCurrentUser(userNo)
    End Function

    Private Shared Function HasAssignedShortcutForCurrentUser(userNo As Long) As Boolean
        Try
            ' Without a usable connection string there is nothing to query, so the method denies
            ' instead of throwing.
            If OBJ.SQLconn Is Nothing OrElse String.IsNullOrWhiteSpace(OBJ.SQLconn.ConnectionString) Then Return False

            Dim connectionString = OBJ.SQLconn.ConnectionString
            Using connection = New SqlConnection(connectionString)
                connection.Open()

                ' A personal shortcut counts only if it is not deleted, has TargetKind 2 or 4,
                ' names the bartreeharaka command in the accounting or accountcards module, and
                ' has no document type or sheet. Names are trimmed and lowercased on the server
                ' before comparison.
                If TableExists(connection, "TblWorkspaceShortcut") AndAlso
                   ExistsForUser(connection, "SELECT TOP(1) 1 FROM dbo.TblWorkspaceShortcut " +
                                             "WHERE UserNo=@user AND ISNULL(Del,0)<>1 AND TargetKind IN (2,4) " +
                                             "AND LOWER(LTRIM(RTRIM(SourceCommandName)))=N'bartreeharaka' " +
                                             "AND LOWER(LTRIM(RTRIM(ModuleKey))) IN (N'accounting',N'accountcards') " +
                                             "AND ISNULL(DocumentType,0)=0 AND ISNULL(SheetID,0)=0", userNo) Then
                    ' Re-checks the signed-in user and connection string after the query, so a
                    ' grant found for a user who has since signed out or switched database is not
                    ' returned.
                    Return SessionStillCurrent(userNo, connectionString)
                End If

                If TableExists(connection, "TblWorkspaceGroupShortcut") = False Then Return False
                ' Groups come from TblUser.GroupNo and, when the role table exists, from extra
                ' role rows. The UNION is left out otherwise, so the query never references a
                ' missing table.
                Dim roleUnion = If(TableExists(connection, "TblUserSecurityRole"),
                                   " UNION SELECT GroupNo FROM dbo.TblUserSecurityRole WHERE UserNo=@user",
                                   String.Empty)
                Dim groupSql = "SELECT TOP(1) 1 FROM dbo.TblWorkspaceGroupShortcut p " +
                               "JOIN dbo.TblSecurity g ON g.GroupNo=p.GroupNo " +
                               "WHERE p.GroupNo IN (SELECT GroupNo FROM dbo.TblUser WHERE UserNo=@user" + roleUnion + ") " +
                               "AND LOWER(LTRIM(RTRIM(p.SourceCommandName)))=N'bartreeharaka' " +
                               "AND LOWER(LTRIM(RTRIM(p.ModuleKey))) IN (N'accounting',N'accountcards') " +
                               "AND ISNULL(p.DocumentType,0)=0"
                Return ExistsForUser(connection, groupSql, userNo) AndAlso SessionStillCurrent(userNo, connectionString)
            End Using
        Catch
            Return False
        End Try
    End Function

    Private Shared Function SessionStillCurrent(userNo As Long, connectionString As String) As Boolean
        Return userNo = VelratoWorkspaceAuthorizationService.CurrentUserNumber() AndAlso
               OBJ.SQLconn IsNot Nothing AndAlso String.Equals(connectionString, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' The cache is read under the lock, but the OBJECT_ID query runs outside it. Two threads may
    ''' therefore probe the same table at once; adding to the HashSet twice is harmless.
    ''' </summary>
    Private Shared Function TableExists(connection As SqlConnection, tableName As String) As Boolean
        Dim connectionKey = If(connection Is Nothing, String.Empty, connection.ConnectionString)
        If connectionKey <> String.Empty Then
            SyncLock ExistingTablesLock
                Dim existing As HashSet(Of String) = Nothing
                If ExistingTablesByConnection.TryGetValue(connectionKey, existing) AndAlso existing.Contains(tableName) Then Return True
            End SyncLock
        End If

        Using command = New SqlCommand("SELECT CASE WHEN OBJECT_ID(@name,N'U') IS NULL THEN 0 ELSE 1 END", connection)
            command.Parameters.Add("@name", SqlDbType.NVarChar, 128).Value = "dbo." + tableName
            Dim exists = Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
            If exists AndAlso connectionKey <> String.Empty Then
                SyncLock ExistingTablesLock
                    Dim existing As HashSet(Of String) = Nothing
                    If ExistingTablesByConnection.TryGetValue(connectionKey, existing) = False Then
                        existing = New HashSet(Of String)()
                        ExistingTablesByConnection(connectionKey) = existing
                    End If
                    existing.Add(tableName)
                End SyncLock
            End If
            Return exists
        End Using
    End Function

    ''' <summary>
    ''' The queries select a constant with TOP(1), so ExecuteScalar returns Nothing exactly when no
    ''' row matches.
    ''' </summary>
    Private Shared Function ExistsForUser(connection As SqlConnection, sql As String, userNo As Long) As Boolean
        Using command = New SqlCommand(sql, connection)
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
            Return command.ExecuteScalar() IsNot Nothing
        End Using
    End Function

End Class
