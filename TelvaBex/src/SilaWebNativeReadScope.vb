' Snapshots one user's per-resource branch scopes from the permission system and writes them into
' the sila_web native-read tables. CaptureStart records the read epoch and native generation
' before evaluation, and Capture.Evaluate takes the user's instance, binding and restricted
' predicates from a permission snapshot. Publish re-reads every recorded marker inside the
' caller's transaction and replaces the user's rows only when all of them still match.
Option Strict On

Imports System.Data.SqlClient

Friend NotInheritable Class SilaWebNativeReadScope

    ''' <summary>
    ''' Holds the markers read at capture time plus the evaluated predicates; Publish compares each
    ''' marker again, so a change in between drops the whole publish.
    ''' </summary>
    Friend NotInheritable Class Capture
        Friend UserNo As Long
        Friend Source As String
        Friend Epoch As Guid
        Friend Generation As String
        Friend UserInstance As Guid
        Friend SourceBinding As String
        Friend Ready As Boolean
        Friend ReadOnly Predicates As New Dictionary(Of String, SilaResourceScopePredicate)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' Sets Ready only when every guard passes. A subject for another user, a missing or failed
        ''' snapshot, or an empty instance or binding leaves Ready False, and Publish then writes
        ''' nothing.
        ''' </summary>
        Friend Sub Evaluate(subject As SilaPermissionSubject)
            If subject Is Nothing OrElse subject.UserNo <> UserNo OrElse subject.Snapshot Is Nothing Then Exit Sub
            Dim snapshot As SilaPermissionSnapshot = subject.Snapshot
            If snapshot.LoadFailed OrElse snapshot.StoreUnavailable OrElse snapshot.NativeUserInstance = Guid.Empty OrElse String.IsNullOrEmpty(snapshot.NativeSourceBinding) Then Exit Sub
            UserInstance = snapshot.NativeUserInstance
            SourceBinding = snapshot.NativeSourceBinding
            Dim resources() As String = {"accounting.balances", "accounting.accountmovement", "accounting.cashboxstatement", "accounting.trialbalance", "accounting.subledger", "accounting.customerdebts", "accounting.supplierdebts", "accounting.finalreport", "projects.movement", "projects.variance", "branches.reports"}
            For Each resource As String In resources
                Dim predicate As SilaResourceScopePredicate = SilaPermissionEvaluator.ResourceScopePredicateFor(subject, resource, "Access")
                ' Only restricted predicates bound to this user are kept; a failed or unrestricted
                ' predicate adds no entry, so Publish writes neither a resource row nor scope rows
                ' for it.
                If predicate IsNot Nothing AndAlso Not predicate.Failed AndAlso predicate.BoundUserNo = UserNo AndAlso Not predicate.Unrestricted Then Predicates.Add(resource, predicate)
            Next
            Ready = True
        End Sub

    End Class

    ''' <summary>
    ''' Returns Nothing when the epoch is absent or null or the read throws; the exception is
    ''' logged, not rethrown, and Publish treats a Nothing capture as a no-op.
    ''' </summary>
    Friend Shared Function CaptureStart(connection As SqlConnection, userNo As Long, source As String) As Capture
        Try
            ' The OBJECT_ID guard keeps the query from failing where the epoch table does not
            ' exist; then no value comes back.
            Dim rawEpoch As Object = VelratoStoreRepository.Scalar(connection, Nothing, "IF OBJECT_ID(N'sila_web.NativeReadEpoch',N'U') IS NOT NULL SELECT Epoch FROM sila_web.NativeReadEpoch WHERE ID=1")
            If rawEpoch Is Nothing OrElse rawEpoch Is DBNull.Value Then Return Nothing
            Return New Capture() With {.UserNo = userNo, .Source = source, .Epoch = CType(rawEpoch, Guid), .Generation = SilaPermissionPriorPolicyStore.CurrentNativeGeneration(source, userNo)}
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "WebNativeReadScope.Capture", "", Nothing)
            Return Nothing
        End Try
    End Function

    Friend Shared Sub Publish(connection As SqlConnection, transaction As SqlTransaction, captured As Capture, capabilities As IEnumerable(Of KeyValuePair(Of String, Boolean)))
        If captured Is Nothing OrElse Not captured.Ready Then Exit Sub
        ' The company read lock is taken first, and the user and epoch reads use HOLDLOCK, so the
        ' checked values cannot change before the transaction ends.
        SilaPermissionPriorPolicyStore.LockCompanyForRead(connection, transaction)
        ' Each check below exits silently on mismatch; nothing is deleted, so previously published
        ' rows stay in place.
        If SilaPermissionPriorPolicyStore.ReadSourceBinding(connection, transaction) <> captured.SourceBinding Then Exit Sub
        If SilaPermissionPriorPolicyStore.CurrentNativeGeneration(captured.Source, captured.UserNo) <> captured.Generation Then Exit Sub
        Dim rawInstance As Object = VelratoStoreRepository.Scalar(connection, transaction, "SELECT PermissionInstanceID FROM dbo.TblUser WITH(HOLDLOCK) WHERE UserNo=@u", "@u", captured.UserNo)
        If rawInstance Is Nothing OrElse rawInstance Is DBNull.Value OrElse CType(rawInstance, Guid) <> captured.UserInstance Then Exit Sub
        Dim rawEpoch As Object = VelratoStoreRepository.Scalar(connection, transaction, "SELECT Epoch FROM sila_web.NativeReadEpoch WITH(HOLDLOCK) WHERE ID=1")
        If rawEpoch Is Nothing OrElse rawEpoch Is DBNull.Value OrElse CType(rawEpoch, Guid) <> captured.Epoch Then Exit Sub
        ' Clears all four tables for the user before reinserting, so resources absent from this
        ' capture lose their old rows.
        VelratoStoreRepository.Exec(connection, transaction, "DELETE FROM sila_web.NativeReadScopeRow WHERE UserNo=@u; DELETE FROM sila_web.NativeReadResource WHERE UserNo=@u; DELETE FROM sila_web.NativeReadCapability WHERE UserNo=@u; DELETE FROM sila_web.NativeReadSync WHERE UserNo=@u;", "@u", captured.UserNo)
        Using capabilityTable As New DataTable(), resourceTable As New DataTable(), scopeTable As New DataTable()
            capabilityTable.Columns.Add("UserNo", GetType(Long)) : capabilityTable.Columns.Add("PermissionKey", GetType(String)) : capabilityTable.Columns.Add("Allowed", GetType(Boolean))
            For Each item As KeyValuePair(Of String, Boolean) In capabilities
                capabilityTable.Rows.Add(captured.UserNo, item.Key, item.Value)
            Next
            resourceTable.Columns.Add("UserNo", GetType(Long)) : resourceTable.Columns.Add("ResourceKey", GetType(String)) : resourceTable.Columns.Add("Allowed", GetType(Boolean))
            scopeTable.Columns.Add("UserNo", GetType(Long)) : scopeTable.Columns.Add("ResourceKey", GetType(String)) : scopeTable.Columns.Add("BranchOrdinal", GetType(Integer)) : scopeTable.Columns.Add("GroupNo", GetType(Long)) : scopeTable.Columns.Add("IsPrimary", GetType(Boolean)) : scopeTable.Columns.Add("OwnRowsOnly", GetType(Boolean)) : scopeTable.Columns.Add("SheetID", GetType(Long))
            ' BranchOrdinal is the branch's 1-based position and advances even for branches that
            ' add no rows. Example: branches (GroupNo 0, books {5}) and (GroupNo 7, books {0, 9})
            ' yield one row with ordinal 2, group 7, sheet 9, and bookCount 1.
            For Each item As KeyValuePair(Of String, SilaResourceScopePredicate) In captured.Predicates
                Dim branchOrdinal As Integer = 0
                Dim bookCount As Integer = 0
                For Each branch As SilaResourceScopeBranch In item.Value.Branches
                    branchOrdinal += 1
                    For Each sheetId As Long In branch.AssignedBooks
                        If sheetId > 0 AndAlso branch.GroupNo > 0 Then
                            scopeTable.Rows.Add(captured.UserNo, item.Key, branchOrdinal, branch.GroupNo, branch.IsPrimary, branch.OwnRowsOnly, sheetId)
                            bookCount += 1
                        End If
                    Next
                Next
                ' A resource counts as allowed only when at least one valid book row was written
                ' for it.
                resourceTable.Rows.Add(captured.UserNo, item.Key, bookCount > 0)
            Next
            BulkInsert(connection, transaction, "sila_web.NativeReadCapability", capabilityTable)
            BulkInsert(connection, transaction, "sila_web.NativeReadResource", resourceTable)
            BulkInsert(connection, transaction, "sila_web.NativeReadScopeRow", scopeTable)
        End Using
        ' Written last, this row stamps the captured markers together with the server name,
        ' database name, database id and database creation time.
        VelratoStoreRepository.Exec(connection, transaction, "INSERT sila_web.NativeReadSync(UserNo,Epoch,UserInstance,NativeGeneration,SourceBinding,ServerName,DatabaseName,DatabaseID,DatabaseCreatedUtc,CheckedUtc) SELECT @u,@e,@i,@g,@s,CONVERT(nvarchar(128),SERVERPROPERTY('ServerName')),DB_NAME(),DB_ID(),create_date,SYSUTCDATETIME() FROM sys.databases WHERE database_id=DB_ID()", "@u", captured.UserNo, "@e", captured.Epoch, "@i", captured.UserInstance, "@g", captured.Generation, "@s", captured.SourceBinding)
    End Sub

    Private Shared Sub BulkInsert(connection As SqlConnection, transaction As SqlTransaction, table As String, data As DataTable)
        ' An empty table sends nothing; columns are mapped by name, so the DataTable's column
        ' order need not match the destination table.
        If data.Rows.Count = 0 Then Exit Sub
        Using bulk As New SqlBulkCopy(connection, SqlBulkCopyOptions.Default, transaction)
            bulk.DestinationTableName = table
            For Each column As DataColumn In data.Columns
                bulk.ColumnMappings.Add(column.ColumnName, column.ColumnName)
            Next
            bulk.WriteToServer(data)
        End Using
    End Sub

End Class
