' Reads and maintains two item-filter dimension tables, groups and classifications, where a
' classification belongs to one group or to none. Read paths open their own connection. The async
' loaders pass a core query to RunReadOffUi, which runs it on the thread pool and relays the
' caller's cancellation through a separate token. ResolveOrCreate works inside a caller's open
' transaction, turning IDs or names into row IDs and inserting rows that are named but missing.
' The rename and activation methods open their own serializable transaction. Every writer first
' takes the same transaction-scoped application lock, so definition changes from any session are
' applied one at a time.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.Globalization
Imports System.Threading
Imports System.Threading.Tasks

''' <summary>
''' Has only shared members; the private constructor below keeps it from being instantiated, and all
''' state lives in the database.
''' </summary>
Public NotInheritable Class SilaItemFilterDimensionService
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Name of the SQL Server application lock taken by AcquireDefinitionLock. One name covers both
    ''' tables, so a group rename in one session also waits for a classification insert in another.
    ''' </summary>
    Private Const DefinitionLockResource As String = "TelvaBex:ItemFilterDimensionDefinitions"

    ''' <summary>
    ''' Synchronous group list. Deleted rows (Del&lt;&gt;0) are always left out, and inactive ones
    ''' are left out unless includeInactive is True. Sorting by GroupName, then FilterGroupID, keeps
    ''' the order stable even if two names collate equal.
    ''' </summary>
    Public Shared Function LoadGroups(connectionString As String,
                                      Optional includeInactive As Boolean = False) As List(Of VelratoItemFilterGroupLookup)
        Dim rows As New List(Of VelratoItemFilterGroupLookup)()
        ' RequireConnectionString throws before any connection is built when the string is null or
        ' blank.
        Using connection As New SqlConnection(RequireConnectionString(connectionString))
            connection.Open()
            Dim sql As String = "SELECT FilterGroupID,GroupName,IsActive " &
                                "FROM dbo.TblItemFilterGroup WHERE Del=0" & If(includeInactive, "", " AND IsActive=1") &
                                " ORDER BY GroupName,FilterGroupID"
            Using cmd As New SqlCommand(sql, connection)
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        ' Fields are read by ordinal, so the SELECT must keep the column order
                        ' FilterGroupID, GroupName, IsActive.
                        rows.Add(New VelratoItemFilterGroupLookup() With {
                            .FilterGroupID = reader.GetInt64(0),
                            .GroupName = reader.GetString(1),
                            .IsActive = reader.GetBoolean(2)})
                    End While
                End Using
            End Using
        End Using
        Return rows
    End Function

    ' ـ Async loaders (Task-based; cancellable) so the UI stays responsive. ـ

    Public Shared Function LoadGroupsAsync(connectionString As String,
                                           includeInactive As Boolean,
                                           cancellationToken As CancellationToken) As Task(Of List(Of VelratoItemFilterGroupLookup))
        ' The string is validated here, outside the task, so a blank connection string throws
        ' straight to the caller instead of surfacing as a faulted task.
        Dim str As String = RequireConnectionString(connectionString)
        Return RunReadOffUi(Function(driverToken) LoadGroupsCoreAsync(str, includeInactive, driverToken), cancellationToken)
    End Function

    ''' <summary>
    ''' Loads groups and classifications in one round trip so a UI can fill both lists from one
    ''' read; the same includeInactive flag filters both tables.
    ''' </summary>
    Public Shared Function LoadLookupSnapshotAsync(connectionString As String,
                                                   includeInactive As Boolean,
                                                   cancellationToken As CancellationToken) As Task(Of VelratoItemFilterLookupSnapshot)
        Dim str As String = RequireConnectionString(connectionString)
        Return RunReadOffUi(
            Function(driverToken) LoadLookupSnapshotCoreAsync(str, includeInactive, driverToken),
            cancellationToken)
    End Function

    Private Shared Async Function LoadLookupSnapshotCoreAsync(connectionString As String,
                                                              includeInactive As Boolean,
                                                              cancellationToken As CancellationToken) As Task(Of VelratoItemFilterLookupSnapshot)
        Dim groups As New List(Of VelratoItemFilterGroupLookup)()
        Dim classifications As New List(Of VelratoItemFilterClassificationLookup)()
        Using connection As New SqlConnection(connectionString)
            Await connection.OpenAsync(cancellationToken).ConfigureAwait(False)
            ' Two statements in one batch give two result sets. Each table is filtered only by its
            ' own Del and IsActive columns, with no join between them.
            Dim sql As String =
                "SELECT FilterGroupID,GroupName,IsActive FROM dbo.TblItemFilterGroup " &
                "WHERE Del=0" & If(includeInactive, "", " AND IsActive=1") &
                " ORDER BY GroupName,FilterGroupID;" &
                "SELECT FilterClassificationID,FilterGroupID,ClassificationName,IsActive " &
                "FROM dbo.TblItemFilterClassification WHERE Del=0" &
                If(includeInactive, "", " AND IsActive=1") &
                " ORDER BY FilterGroupID,ClassificationName,FilterClassificationID"
            Using command As New SqlCommand(sql, connection)
                Using reader As SqlDataReader = Await command.ExecuteReaderAsync(cancellationToken).ConfigureAwait(False)
                    While Await reader.ReadAsync(cancellationToken).ConfigureAwait(False)
                        groups.Add(New VelratoItemFilterGroupLookup() With {
                            .FilterGroupID = reader.GetInt64(0),
                            .GroupName = reader.GetString(1),
                            .IsActive = reader.GetBoolean(2)})
                    End While
                    ' NextResultAsync moves to the classification result set; if the batch yields
                    ' no second set, Classifications stays an empty list. Classifications are
                    ' ordered by FilterGroupID first, so rows of one group are adjacent, and
                    ' NULL-group rows come first under SQL Server's ascending sort.
                    If Await reader.NextResultAsync(cancellationToken).ConfigureAwait(False) Then
                        While Await reader.ReadAsync(cancellationToken).ConfigureAwait(False)
                            classifications.Add(New VelratoItemFilterClassificationLookup() With {
                                .FilterClassificationID = reader.GetInt64(0),
                                .FilterGroupID = If(reader.IsDBNull(1), New Long?(), New Long?(reader.GetInt64(1))),
                                .ClassificationName = reader.GetString(2),
                                .IsActive = reader.GetBoolean(3)})
                        End While
                    End If
                End Using
            End Using
        End Using
        Return New VelratoItemFilterLookupSnapshot() With {
            .Groups = groups,
            .Classifications = classifications
        }
    End Function

    ''' <summary>
    ''' Async form of LoadGroups with the same filter and ordering. It expects the connection string
    ''' to have been checked already by LoadGroupsAsync.
    ''' </summary>
    Private Shared Async Function LoadGroupsCoreAsync(connectionString As String,
                                                      includeInactive As Boolean,
                                                      cancellationToken As CancellationToken) As Task(Of List(Of VelratoItemFilterGroupLookup))
        Dim rows As New List(Of VelratoItemFilterGroupLookup)()
        Using connection As New SqlConnection(connectionString)
            Await connection.OpenAsync(cancellationToken).ConfigureAwait(False)
            Dim sql As String = "SELECT FilterGroupID,GroupName,IsActive " &
                                "FROM dbo.TblItemFilterGroup WHERE Del=0" & If(includeInactive, "", " AND IsActive=1") &
                                " ORDER BY GroupName,FilterGroupID"
            Using cmd As New SqlCommand(sql, connection)
                Using reader As SqlDataReader = Await cmd.ExecuteReaderAsync(cancellationToken).ConfigureAwait(False)
                    While Await reader.ReadAsync(cancellationToken).ConfigureAwait(False)
                        rows.Add(New VelratoItemFilterGroupLookup() With {
                            .FilterGroupID = reader.GetInt64(0),
                            .GroupName = reader.GetString(1),
                            .IsActive = reader.GetBoolean(2)})
                    End While
                End Using
            End Using
        End Using
        Return rows
    End Function

    ''' <summary>
    ''' Returns the classifications of one group or, when filterGroupID is Nothing, the
    ''' classifications that have no group.
    ''' </summary>
    Public Shared Function LoadClassifications(connectionString As String,
                                                filterGroupID As Long?,
                                                Optional includeInactive As Boolean = False) As List(Of VelratoItemFilterClassificationLookup)
        Dim rows As New List(Of VelratoItemFilterClassificationLookup)()
        ' A non-positive ID returns an empty list without opening a connection. Nothing passes
        ' through this check and selects the ungrouped case.
        If filterGroupID.HasValue AndAlso filterGroupID.Value <= 0 Then Return rows
        Using connection As New SqlConnection(RequireConnectionString(connectionString))
            connection.Open()
            ' The OR clause is needed because FilterGroupID=@GroupID is never true when both sides
            ' are NULL. When @GroupID is NULL, only the second branch can match, which picks the
            ' ungrouped rows.
            Dim sql As String = "SELECT FilterClassificationID,FilterGroupID,ClassificationName,IsActive " &
                                "FROM dbo.TblItemFilterClassification " &
                                "WHERE (FilterGroupID=@GroupID OR (FilterGroupID IS NULL AND @GroupID IS NULL)) AND Del=0" &
                                If(includeInactive, "", " AND IsActive=1") & " ORDER BY ClassificationName,FilterClassificationID"
            Using cmd As New SqlCommand(sql, connection)
                ' DbGroupID sends Nothing as DBNull, so the BigInt parameter carries SQL NULL.
                cmd.Parameters.Add("@GroupID", SqlDbType.BigInt).Value = DbGroupID(filterGroupID)
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        rows.Add(New VelratoItemFilterClassificationLookup() With {
                            .FilterClassificationID = reader.GetInt64(0),
                            .FilterGroupID = If(reader.IsDBNull(1), New Long?(), CType(reader.GetInt64(1), Long?)),
                            .ClassificationName = reader.GetString(2),
                            .IsActive = reader.GetBoolean(3)})
                    End While
                End Using
            End Using
        End Using
        Return rows
    End Function

    ''' <summary>
    ''' Unlike LoadClassifications, this takes a plain Long, so it always asks for one group's
    ''' classifications and cannot list ungrouped ones.
    ''' </summary>
    Public Shared Function LoadClassificationsAsync(connectionString As String,
                                                    filterGroupID As Long,
                                                    includeInactive As Boolean,
                                                    cancellationToken As CancellationToken) As Task(Of List(Of VelratoItemFilterClassificationLookup))
        ' Returns an already completed task with an empty list for non-positive IDs, skipping both
        ' the thread-pool hop and the connection-string check.
        If filterGroupID <= 0 Then Return Task.FromResult(New List(Of VelratoItemFilterClassificationLookup)())
        Dim str As String = RequireConnectionString(connectionString)
        Return RunReadOffUi(
            Function(driverToken) LoadClassificationsCoreAsync(str, filterGroupID, includeInactive, driverToken),
            cancellationToken)
    End Function

    Private Shared Async Function LoadClassificationsCoreAsync(connectionString As String,
                                                               filterGroupID As Long,
                                                               includeInactive As Boolean,
                                                               cancellationToken As CancellationToken) As Task(Of List(Of VelratoItemFilterClassificationLookup))
        Dim rows As New List(Of VelratoItemFilterClassificationLookup)()
        ' Repeats the guard so the core method holds on its own. The WHERE clause has no NULL
        ' branch, which is why GetInt64(1) below reads FilterGroupID without an IsDBNull check.
        If filterGroupID <= 0 Then Return rows
        Using connection As New SqlConnection(connectionString)
            Await connection.OpenAsync(cancellationToken).ConfigureAwait(False)
            Dim sql As String = "SELECT FilterClassificationID,FilterGroupID,ClassificationName,IsActive " &
                                "FROM dbo.TblItemFilterClassification WHERE FilterGroupID=@GroupID AND Del=0" &
                                If(includeInactive, "", " AND IsActive=1") & " ORDER BY ClassificationName,FilterClassificationID"
            Using cmd As New SqlCommand(sql, connection)
                cmd.Parameters.Add("@GroupID", SqlDbType.BigInt).Value = filterGroupID
                Using reader As SqlDataReader = Await cmd.ExecuteReaderAsync(cancellationToken).ConfigureAwait(False)
                    While Await reader.ReadAsync(cancellationToken).ConfigureAwait(False)
                        rows.Add(New VelratoItemFilterClassificationLookup() With {
                            .FilterClassificationID = reader.GetInt64(0),
                            .FilterGroupID = reader.GetInt64(1),
                            .ClassificationName = reader.GetString(2),
                            .IsActive = reader.GetBoolean(3)})
                    End While
                End Using
            End Using
        End Using
        Return rows
    End Function

    ''' <summary>
    ''' Runs a read on the thread pool with a token of its own (driver) that is linked to the
    ''' caller's token only indirectly. Cancelling the caller's token queues driver.Cancel onto a
    ''' pool thread, so callbacks registered on the driver token run there rather than on the thread
    ''' that cancelled.
    ''' </summary>
    Private Shared Function RunReadOffUi(Of T)(read As Func(Of CancellationToken, Task(Of T)),
                                               cancellationToken As CancellationToken) As Task(Of T)
        Return Task.Run(Of T)(
            Async Function()
                ' The driver source and the registration are disposed when the read finishes,
                ' which also removes the callback from the caller's token.
                Using driver As New CancellationTokenSource()
                    Using registration As CancellationTokenRegistration = cancellationToken.Register(
                        Sub()
                            ThreadPool.QueueUserWorkItem(
                                Sub(state)
                                    Try
                                        ' The queued work may run after the Using blocks have
                                        ' disposed the driver, so ObjectDisposedException is
                                        ' expected and ignored. Any other failure is only traced,
                                        ' by type name.
                                        driver.Cancel()
                                    Catch ex As ObjectDisposedException
                                    Catch ex As Exception
                                        Trace.WriteLine("Item filter cancellation failed: " & ex.GetType().Name)
                                    End Try
                                End Sub)
                        End Sub)
                        ' Checks once before starting so an already cancelled request does no
                        ' database work. Task.Run also receives the token and will not start the
                        ' delegate if it is cancelled before scheduling.
                        cancellationToken.ThrowIfCancellationRequested()
                        Dim result As T = Await read(driver.Token).ConfigureAwait(False)
                        ' Checked again after the read, so a cancellation that arrived while the
                        ' read was finishing still ends as cancelled rather than returning a
                        ' result the caller abandoned.
                        cancellationToken.ThrowIfCancellationRequested()
                        Return result
                    End Using
                End Using
            End Function, cancellationToken)
    End Function
    ' ـ end async helpers ـ

    Public Shared Function ResolveOrCreate(filterGroupID As Long?, groupName As String,
                                           filterClassificationID As Long?, classificationName As String,
                                           saveUser As Long,
                                           connection As SqlConnection, transaction As SqlTransaction,
                                           Optional allowInactiveSelection As Boolean = False,
                                           Optional preservedGroupID As Long? = Nothing,
                                           Optional preservedClassificationID As Long? = Nothing) As VelratoItemFilterDimensionResolution
        ' Turns the caller's group and classification choice into stored IDs within the caller's
        ' transaction. The caller owns commit and rollback, so created rows and the application
        ' lock last until it ends the transaction. ValidateContext runs first, so a closed
        ' connection or a foreign transaction fails before any lock or query.
        ValidateContext(connection, transaction)
        ' NormalizeName trims each name and throws if it exceeds 200 characters; both names are
        ' checked before any database work.
        Dim normalizedGroup As String = NormalizeName(groupName)
        Dim normalizedClassification As String = NormalizeName(classificationName)
        ' A side takes part when it has a positive ID or a non-blank name. For example, ID 0 with
        ' name "  " does not take part, while ID Nothing with name " Tools " does, as "Tools".
        Dim groupParticipates As Boolean = (filterGroupID.HasValue AndAlso filterGroupID.Value > 0) OrElse normalizedGroup <> ""
        Dim classificationParticipates As Boolean = (filterClassificationID.HasValue AndAlso filterClassificationID.Value > 0) OrElse normalizedClassification <> ""

        ' When neither side is chosen, returns an empty resolution without taking the lock or
        ' touching the database.
        If Not groupParticipates AndAlso Not classificationParticipates Then
            Return New VelratoItemFilterDimensionResolution() With {
                .FilterGroupID = Nothing,
                .FilterClassificationID = Nothing,
                .GroupName = "",
                .ClassificationName = ""}
        End If

        ' From here on, every lookup and insert runs under the exclusive definition lock, which is
        ' held until the caller's transaction ends.
        AcquireDefinitionLock(connection, transaction)

        Dim groupCreated As Boolean = False
        Dim groupID As Long? = Nothing
        If groupParticipates Then
            ' An inactive group is accepted only when the caller allows inactive selection in
            ' general or keeps the group it already had. With preservedGroupID 5, requesting 5 may
            ' resolve an inactive group, but requesting 6 must find an active one.
            Dim explicitGroupSelection As Boolean =
                allowInactiveSelection OrElse
                (preservedGroupID.HasValue AndAlso filterGroupID.HasValue AndAlso preservedGroupID.Value = filterGroupID.Value)
            ' groupCreated is passed ByRef and is set only when ResolveGroup inserts a row.
            groupID = ResolveGroup(filterGroupID, normalizedGroup, saveUser,
                                   connection, transaction, explicitGroupSelection, groupCreated)
        End If

        ' Group-only request. The returned GroupName is the normalized input, which is blank when
        ' the group was chosen by ID alone.
        If Not classificationParticipates Then
            Return New VelratoItemFilterDimensionResolution() With {
                .FilterGroupID = groupID,
                .FilterClassificationID = Nothing,
                .GroupName = normalizedGroup,
                .ClassificationName = "",
                .WasGroupCreated = groupCreated,
                .WasClassificationCreated = False}
        End If

        Dim classificationCreated As Boolean = False
        ' When the classification is chosen by name rather than by a positive ID, and a group was
        ' resolved, that group must be active. This check runs whether the name later matches an
        ' existing classification or leads to an insert. An ungrouped request (groupID Nothing)
        ' skips it.
        If Not (filterClassificationID.HasValue AndAlso filterClassificationID.Value > 0) AndAlso groupID.HasValue Then
            Using command As New SqlCommand(
                "SELECT IsActive FROM dbo.TblItemFilterGroup WHERE FilterGroupID=@ID",
                connection, transaction)
                command.Parameters.Add("@ID", SqlDbType.BigInt).Value = groupID.Value
                ' ExecuteScalar returns the IsActive value of the group just resolved. False
                ' throws, leaving the rollback to the caller.
                If Not Convert.ToBoolean(command.ExecuteScalar()) Then
                    Throw New InvalidOperationException("يجب تنشيط المجموعة قبل إضافة تصنيف جديد.")
                End If
            End Using
        End If

        ' A classification may be inactive when allowInactiveSelection is set, or when the
        ' resolved group equals preservedGroupID (Nullable.Equals treats two Nothing values as
        ' equal) and the requested classification ID equals preservedClassificationID. When
        ' groupID is Nothing, the classification is looked up or created as ungrouped.
        Dim classificationID As Long = ResolveClassification(
            filterClassificationID, groupID, normalizedClassification, saveUser,
            connection, transaction,
            allowInactiveSelection OrElse
                (Nullable.Equals(preservedGroupID, groupID) AndAlso
                 preservedClassificationID.HasValue AndAlso
                 filterClassificationID.HasValue AndAlso
                 preservedClassificationID.Value = filterClassificationID.Value),
            classificationCreated)

        ' WasGroupCreated and WasClassificationCreated tell the caller which rows this call
        ' inserted into the caller's transaction.
        Return New VelratoItemFilterDimensionResolution() With {
            .FilterGroupID = groupID,
            .FilterClassificationID = classificationID,
            .GroupName = normalizedGroup,
            .ClassificationName = normalizedClassification,
            .WasGroupCreated = groupCreated,
            .WasClassificationCreated = classificationCreated}
    End Function

    Public Shared Function RenameGroup(connectionString As String,
                                       filterGroupID As Long,
                                       newName As String,
                                       userNo As Long) As VelratoItemMasterSaveResult
        ' Passes fixed table and column names to RenameDefinition, which builds its UPDATE text
        ' from them; only these literal identifiers reach that SQL.
        Return RenameDefinition(connectionString, "TblItemFilterGroup", "FilterGroupID",
                                filterGroupID, "GroupName", newName, userNo)
    End Function

    Public Shared Function RenameClassification(connectionString As String,
                                                filterClassificationID As Long,
                                                newName As String,
                                                userNo As Long) As VelratoItemMasterSaveResult
        ' Same path as RenameGroup, for a classification. A clash surfaces as DuplicateName only
        ' where the database enforces the name with a unique index or constraint.
        Return RenameDefinition(connectionString, "TblItemFilterClassification", "FilterClassificationID",
                                filterClassificationID, "ClassificationName", newName, userNo)
    End Function

    Public Shared Function SetGroupActive(connectionString As String,
                                          filterGroupID As Long,
                                          isActive As Boolean,
                                          userNo As Long) As VelratoItemMasterSaveResult
        ' Non-positive IDs fail as NotFound with ID 0 in the result, before any connection is
        ' opened.
        If filterGroupID <= 0 Then
            Return VelratoItemMasterSaveResult.Failure(
                SilaItemMasterSaveStatus.NotFound, "المجموعة غير موجودة.", 0)
        End If

        Try
            Using connection As New SqlConnection(RequireConnectionString(connectionString))
                connection.Open()
                ' Serializable isolation plus the application lock keeps the classification count
                ' and the update below consistent with concurrent writers.
                Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    AcquireDefinitionLock(connection, transaction)
                    ' Deactivating requires that no active, non-deleted classification still
                    ' belongs to the group. For example, a group with two active classifications
                    ' returns Protected and nothing changes. Activation has no such check.
                    If Not isActive Then
                        Using command As New SqlCommand(
                            "SELECT COUNT(*) FROM dbo.TblItemFilterClassification " &
                            "WHERE FilterGroupID=@ID AND IsActive=1 AND Del=0",
                            connection, transaction)
                            command.Parameters.Add("@ID", SqlDbType.BigInt).Value = filterGroupID
                            If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) > 0 Then
                                ' Rolls back explicitly before returning, so the lock is released
                                ' and no change is kept.
                                transaction.Rollback()
                                Return VelratoItemMasterSaveResult.Failure(
                                    SilaItemMasterSaveStatus.Protected,
                                    "لا يمكن إيقاف المجموعة قبل إيقاف تصنيفاتها النشطة.",
                                    filterGroupID)
                            End If
                        End Using
                    End If

                    ' Zero affected rows means the ID is missing or deleted, since UpdateActive
                    ' filters on Del=0.
                    If UpdateActive(connection, transaction, "TblItemFilterGroup", "FilterGroupID",
                                    filterGroupID, isActive, userNo) = 0 Then
                        transaction.Rollback()
                        Return VelratoItemMasterSaveResult.Failure(
                            SilaItemMasterSaveStatus.NotFound, "المجموعة غير موجودة.", 0)
                    End If
                    transaction.Commit()
                End Using
            End Using
            Return VelratoItemMasterSaveResult.Saved(filterGroupID)
        Catch ex As Exception
            ' Any exception, including a lock failure or a connection error, becomes
            ' ValidationFailed carrying the exception message. Disposing the uncommitted
            ' transaction rolls it back.
            Return VelratoItemMasterSaveResult.Failure(
                SilaItemMasterSaveStatus.ValidationFailed, ex.Message, filterGroupID)
        End Try
    End Function

    Public Shared Function SetClassificationActive(connectionString As String,
                                                   filterClassificationID As Long,
                                                   isActive As Boolean,
                                                   userNo As Long) As VelratoItemMasterSaveResult
        ' Mirrors SetGroupActive with the rule reversed: activating a classification needs an
        ' active parent, while deactivating has no precondition.
        If filterClassificationID <= 0 Then
            Return VelratoItemMasterSaveResult.Failure(
                SilaItemMasterSaveStatus.NotFound, "التصنيف غير موجود.", 0)
        End If

        Try
            Using connection As New SqlConnection(RequireConnectionString(connectionString))
                connection.Open()
                Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    AcquireDefinitionLock(connection, transaction)
                    If isActive Then
                        ' Activation requires the parent group to be active and not deleted. The
                        ' inner join drops rows with a NULL FilterGroupID, so an ungrouped
                        ' classification gives a count of 0 and cannot be activated here.
                        Using command As New SqlCommand(
                            "SELECT COUNT(*) FROM dbo.TblItemFilterClassification c " &
                            "JOIN dbo.TblItemFilterGroup g ON g.FilterGroupID=c.FilterGroupID " &
                            "WHERE c.FilterClassificationID=@ID AND g.Del=0 AND g.IsActive=1",
                            connection, transaction)
                            command.Parameters.Add("@ID", SqlDbType.BigInt).Value = filterClassificationID
                            ' A missing classification ID also gives a count of 0, so it reports
                            ' this message rather than NotFound. The exception is caught below and
                            ' returned as ValidationFailed, and the transaction rolls back on
                            ' disposal.
                            If Convert.ToInt32(command.ExecuteScalar()) <> 1 Then
                                Throw New InvalidOperationException("يجب تنشيط المجموعة أولاً.")
                            End If
                        End Using
                    End If

                    If UpdateActive(connection, transaction, "TblItemFilterClassification", "FilterClassificationID",
                                    filterClassificationID, isActive, userNo) = 0 Then
                        transaction.Rollback()
                        Return VelratoItemMasterSaveResult.Failure(
                            SilaItemMasterSaveStatus.NotFound, "التصنيف غير موجود.", 0)
                    End If
                    transaction.Commit()
                End Using
            End Using
            Return VelratoItemMasterSaveResult.Saved(filterClassificationID)
        Catch ex As Exception
            Return VelratoItemMasterSaveResult.Failure(
                SilaItemMasterSaveStatus.ValidationFailed, ex.Message, filterClassificationID)
        End Try
    End Function

    Private Shared Function ResolveGroup(requestedID As Long?, name As String,
                                         saveUser As Long,
                                         connection As SqlConnection,
                                         transaction As SqlTransaction,
                                         allowInactive As Boolean,
                                         ByRef wasCreated As Boolean) As Long
        ' Finds the group by ID when a positive ID is given, otherwise by exact name, and inserts
        ' a new active group only in the by-name case when nothing matches. UPDLOCK,HOLDLOCK keep
        ' the row read, or the empty key range, locked until the transaction ends, so no other
        ' writer can insert the same name between this read and the insert.
        Using command As New SqlCommand()
            command.Connection = connection
            command.Transaction = transaction

            Dim rowSql As String
            If requestedID.HasValue AndAlso requestedID.Value > 0 Then
                rowSql =
                    "SELECT FilterGroupID,GroupName,IsActive,Del " &
                    "FROM dbo.TblItemFilterGroup WITH (UPDLOCK,HOLDLOCK) WHERE FilterGroupID=@ID"
                command.Parameters.Add("@ID", SqlDbType.BigInt).Value = requestedID.Value
            Else
                rowSql =
                    "SELECT FilterGroupID,GroupName,IsActive,Del " &
                    "FROM dbo.TblItemFilterGroup WITH (UPDLOCK,HOLDLOCK) WHERE GroupName=@Name"
                ' Size 200 matches the limit NormalizeName enforces.
                command.Parameters.Add("@Name", SqlDbType.NVarChar, 200).Value = name
            End If
            command.CommandText = rowSql

            Using reader As SqlDataReader = command.ExecuteReader()
                ' Only the first returned row is examined.
                If reader.Read() Then
                    Dim existingID As Long = reader.GetInt64(0)
                    Dim existingName As String = reader.GetString(1)
                    Dim isActive As Boolean = reader.GetBoolean(2)
                    ' Del is read through GetValue and Convert.ToInt64, so any non-zero value
                    ' counts as deleted whatever its SQL integer or bit type. A deleted group is
                    ' never reused or revived here.
                    If Convert.ToInt64(reader.GetValue(3), CultureInfo.InvariantCulture) <> 0 Then
                        Throw New InvalidOperationException("ITEM_FILTER_GROUP_DELETED")
                    End If
                    ' The by-name SELECT compares under the column's collation, which may match a
                    ' name that differs in case or accents; requiring an ordinal match refuses to
                    ' reuse such a row. For example, if "Tools" is stored and "tools" is
                    ' requested, this throws rather than resolving.
                    If Not (requestedID.HasValue AndAlso requestedID.Value > 0) AndAlso Not String.Equals(existingName, name, StringComparison.Ordinal) Then
                        Throw New InvalidOperationException(
                            "ITEM_FILTER_NAME_COLLATION_CONFLICT: TblItemFilterGroup.GroupName")
                    End If
                    ' When both an ID and a name are given, the stored name must equal the name,
                    ' ignoring case in the current culture. For ID 7 stored as "Tools", the name
                    ' "TOOLS" passes but "Paint" throws.
                    If requestedID.HasValue AndAlso name <> "" AndAlso
                       Not String.Equals(existingName, name, StringComparison.CurrentCultureIgnoreCase) Then
                        Throw New InvalidOperationException("ITEM_FILTER_GROUP_NAME_MISMATCH")
                    End If
                    ' An inactive group is returned only under the allowance that ResolveOrCreate
                    ' computed.
                    If Not isActive AndAlso Not allowInactive Then
                        Throw New InvalidOperationException("ITEM_FILTER_GROUP_INACTIVE")
                    End If
                    Return existingID
                End If
            End Using
        End Using

        ' A positive ID that matched no row is an error; rows are never created for a requested
        ' ID.
        If requestedID.HasValue AndAlso requestedID.Value > 0 Then
            Throw New InvalidOperationException("ITEM_FILTER_GROUP_NOT_FOUND")
        End If
        If name = "" Then
            Throw New InvalidOperationException("ITEM_FILTER_GROUP_REQUIRED_FOR_CLASSIFICATION")
        End If

        ' Creating a dimension definition stamps the mandatory audit pair.
        Using insert As New SqlCommand(
            "INSERT dbo.TblItemFilterGroup(GroupName,IsActive,SaveUser,SaveDate,SaveTime,Del) " &
            "OUTPUT INSERTED.FilterGroupID VALUES(@Name,1,@User,CONVERT(date,SYSDATETIME()),CONVERT(time(7),SYSDATETIME()),0)",
            connection, transaction)
            insert.Parameters.Add("@Name", SqlDbType.NVarChar, 200).Value = name
            insert.Parameters.Add("@User", SqlDbType.BigInt).Value = saveUser
            ' wasCreated is set just before the insert runs. A new row starts active and not
            ' deleted, stamped with the saving user and the server's current date and time, and
            ' OUTPUT returns the generated FilterGroupID.
            wasCreated = True
            Return Convert.ToInt64(insert.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
    End Function

    Private Shared Function ResolveClassification(requestedID As Long?, groupID As Long?,
                                                  name As String, saveUser As Long,
                                                  connection As SqlConnection,
                                                  transaction As SqlTransaction,
                                                  allowInactive As Boolean,
                                                  ByRef wasCreated As Boolean) As Long
        ' Same flow as ResolveGroup, for classifications. The by-name search is limited to the
        ' resolved group, or to ungrouped rows through the NULL-aware clause.
        Using command As New SqlCommand()
            command.Connection = connection
            command.Transaction = transaction
            If requestedID.HasValue AndAlso requestedID.Value > 0 Then
                command.CommandText =
                    "SELECT FilterClassificationID,FilterGroupID,ClassificationName,IsActive,Del " &
                    "FROM dbo.TblItemFilterClassification WITH (UPDLOCK,HOLDLOCK) WHERE FilterClassificationID=@ID"
                command.Parameters.Add("@ID", SqlDbType.BigInt).Value = requestedID.Value
            Else
                command.CommandText =
                    "SELECT FilterClassificationID,FilterGroupID,ClassificationName,IsActive,Del " &
                    "FROM dbo.TblItemFilterClassification WITH (UPDLOCK,HOLDLOCK) " &
                    "WHERE (FilterGroupID=@GroupID OR (FilterGroupID IS NULL AND @GroupID IS NULL)) AND ClassificationName=@Name"
                ' DbGroupID turns Nothing into SQL NULL, so the IS NULL branch selects ungrouped
                ' classifications.
                command.Parameters.Add("@GroupID", SqlDbType.BigInt).Value = DbGroupID(groupID)
                command.Parameters.Add("@Name", SqlDbType.NVarChar, 200).Value = name
            End If

            Using reader As SqlDataReader = command.ExecuteReader()
                If reader.Read() Then
                    Dim existingID As Long = reader.GetInt64(0)
                    Dim existingGroup As Long? = If(reader.IsDBNull(1), New Long?(), CType(reader.GetInt64(1), Long?))
                    Dim existingName As String = reader.GetString(2)
                    Dim isActive As Boolean = reader.GetBoolean(3)
                    If Convert.ToInt64(reader.GetValue(4), CultureInfo.InvariantCulture) <> 0 Then
                        Throw New InvalidOperationException("ITEM_FILTER_CLASSIFICATION_DELETED")
                    End If
                    If Not (requestedID.HasValue AndAlso requestedID.Value > 0) AndAlso Not String.Equals(existingName, name, StringComparison.Ordinal) Then
                        Throw New InvalidOperationException(
                            "ITEM_FILTER_NAME_COLLATION_CONFLICT: TblItemFilterClassification.ClassificationName")
                    End If
                    ' This matters mainly for ID lookups, since a by-name match already shares the
                    ' group. For example, classification 12 stored under group 3 but requested
                    ' with group 4 throws.
                    If Not Nullable.Equals(existingGroup, groupID) Then
                        Throw New InvalidOperationException("ITEM_FILTER_CLASSIFICATION_GROUP_MISMATCH")
                    End If
                    If requestedID.HasValue AndAlso name <> "" AndAlso
                       Not String.Equals(existingName, name, StringComparison.CurrentCultureIgnoreCase) Then
                        Throw New InvalidOperationException("ITEM_FILTER_CLASSIFICATION_NAME_MISMATCH")
                    End If
                    If Not isActive AndAlso Not allowInactive Then
                        Throw New InvalidOperationException("ITEM_FILTER_CLASSIFICATION_INACTIVE")
                    End If
                    Return existingID
                End If
            End Using
        End Using

        ' A positive ID that matched no row throws. Only by-name requests reach the insert, and
        ' ResolveOrCreate sends those only when the name is non-blank.
        If requestedID.HasValue AndAlso requestedID.Value > 0 Then
            Throw New InvalidOperationException("ITEM_FILTER_CLASSIFICATION_NOT_FOUND")
        End If
        Using insert As New SqlCommand(
            "INSERT dbo.TblItemFilterClassification(FilterGroupID,ClassificationName,IsActive,SaveUser,SaveDate,SaveTime,Del) " &
            "OUTPUT INSERTED.FilterClassificationID VALUES(@GroupID,@Name,1,@User,CONVERT(date,SYSDATETIME()),CONVERT(time(7),SYSDATETIME()),0)",
            connection, transaction)
            ' The new classification takes the resolved group, or NULL when none was chosen;
            ' OUTPUT returns the generated FilterClassificationID.
            insert.Parameters.Add("@GroupID", SqlDbType.BigInt).Value = DbGroupID(groupID)
            insert.Parameters.Add("@Name", SqlDbType.NVarChar, 200).Value = name
            insert.Parameters.Add("@User", SqlDbType.BigInt).Value = saveUser
            wasCreated = True
            Return Convert.ToInt64(insert.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' Maps Nothing to DBNull.Value and a value to a boxed Long, so a BigInt parameter gets a real
    ''' SQL NULL when no group is chosen.
    ''' </summary>
    Private Shared Function DbGroupID(value As Long?) As Object
        Return If(value.HasValue, CType(value.Value, Object), DBNull.Value)
    End Function

    Private Shared Function RenameDefinition(connectionString As String,
                                             tableName As String,
                                             idColumn As String,
                                             entityID As Long,
                                             nameColumn As String,
                                             newName As String,
                                             userNo As Long) As VelratoItemMasterSaveResult
        ' The name is normalized before the Try, so a name over 200 characters throws to the
        ' caller instead of becoming a failure result. A blank name or a non-positive ID returns
        ' ValidationFailed without opening a connection.
        Dim name As String = NormalizeName(newName)
        If entityID <= 0 OrElse name = "" Then
            Return VelratoItemMasterSaveResult.Failure(
                SilaItemMasterSaveStatus.ValidationFailed, "الاسم مطلوب.", entityID)
        End If

        Try
            Using connection As New SqlConnection(RequireConnectionString(connectionString))
                connection.Open()
                Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    AcquireDefinitionLock(connection, transaction)
                    ' Item filter definition renames stamp the mandatory edit pair.
                    Dim sql As String = "UPDATE dbo.[" & tableName & "] SET [" & nameColumn & "]=@Name,EditUser=@User," &
                                        "EditDate=CONVERT(date,SYSDATETIME()),EditTime=CONVERT(time(7),SYSDATETIME()) " &
                                        "WHERE [" & idColumn & "]=@ID AND Del=0"
                    ' Table and column names are bracketed into the text because parameters cannot
                    ' stand for identifiers. Only rows with Del=0 are renamed, and the user number
                    ' and server clock fill EditUser, EditDate and EditTime.
                    Using command As New SqlCommand(sql, connection, transaction)
                        command.Parameters.Add("@Name", SqlDbType.NVarChar, 200).Value = name
                        command.Parameters.Add("@User", SqlDbType.BigInt).Value = userNo
                        command.Parameters.Add("@ID", SqlDbType.BigInt).Value = entityID
                        ' Any count other than exactly one affected row is treated as not found
                        ' and rolled back; this covers both missing and deleted IDs.
                        If command.ExecuteNonQuery() <> 1 Then
                            transaction.Rollback()
                            Return VelratoItemMasterSaveResult.Failure(
                                SilaItemMasterSaveStatus.NotFound, "التعريف غير موجود.", entityID)
                        End If
                    End Using
                    transaction.Commit()
                End Using
            End Using
            Return VelratoItemMasterSaveResult.Saved(entityID)
        Catch ex As SqlException When ex.Number = 2601 OrElse ex.Number = 2627
            ' SQL Server errors 2601 and 2627 are unique-index and unique-constraint violations,
            ' so a rename that collides with an existing name returns DuplicateName.
            Return VelratoItemMasterSaveResult.Failure(
                SilaItemMasterSaveStatus.DuplicateName, "الاسم مستخدم مسبقاً.", entityID)
        Catch ex As Exception
            ' Other failures, including a lock timeout, return ValidationFailed with the exception
            ' message.
            Return VelratoItemMasterSaveResult.Failure(
                SilaItemMasterSaveStatus.ValidationFailed, ex.Message, entityID)
        End Try
    End Function

    Private Shared Function UpdateActive(connection As SqlConnection,
                                          transaction As SqlTransaction,
                                          tableName As String,
                                          idColumn As String,
                                          entityID As Long,
                                          isActive As Boolean,
                                          userNo As Long) As Integer
        ' Activation changes also maintain the mandatory edit pair.
        Dim sql As String = "UPDATE dbo.[" & tableName & "] SET IsActive=@Active,EditUser=@User,EditDate=CONVERT(date,SYSDATETIME()),EditTime=CONVERT(time(7),SYSDATETIME()) " &
                            "WHERE [" & idColumn & "]=@ID AND Del=0"
        ' Returns the affected row count so callers can tell a missing or deleted ID (0) from
        ' success. Deleted rows are never activated or deactivated because of the Del=0 filter.
        Using command As New SqlCommand(sql, connection, transaction)
            command.Parameters.Add("@Active", SqlDbType.Bit).Value = isActive
            command.Parameters.Add("@User", SqlDbType.BigInt).Value = userNo
            command.Parameters.Add("@ID", SqlDbType.BigInt).Value = entityID
            Return command.ExecuteNonQuery()
        End Using
    End Function

    Private Shared Sub AcquireDefinitionLock(connection As SqlConnection, transaction As SqlTransaction)
        ' Transaction-owned lock: commit/rollback releases it, and a connection loss cannot leak it.
        Using command As New SqlCommand(
            "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@Resource,@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=30000; SELECT @r;",
            connection, transaction)
            command.Parameters.Add("@Resource", SqlDbType.NVarChar, 255).Value = DefinitionLockResource
            ' sp_getapplock returns 0 or 1 when the lock is granted and a negative code on
            ' timeout, deadlock or other failure. The wait is capped at 30000 ms, after which this
            ' throws and leaves the rollback to the caller.
            If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) < 0 Then
                Throw New InvalidOperationException("ITEM_FILTER_DEFINITION_LOCK_FAILED")
            End If
        End Using
    End Sub

    Private Shared Function NormalizeName(value As String) As String
        ' Null becomes an empty string and surrounding whitespace is trimmed, so "  Pumps "
        ' becomes "Pumps". The 200-character limit applies after trimming and matches the
        ' NVarChar(200) parameters used for names.
        Dim normalized As String = If(value, "").Trim()
        If normalized.Length > 200 Then
            Throw New InvalidOperationException("اسم المجموعة أو التصنيف لا يتجاوز 200 حرف.")
        End If
        Return normalized
    End Function

    Private Shared Function RequireConnectionString(value As String) As String
        ' Trims the value and throws for a null, empty or whitespace-only string; the connection
        ' receives the trimmed string.
        Dim connectionString As String = If(value, "").Trim()
        If connectionString = "" Then
            Throw New InvalidOperationException("DATABASE_CONNECTION_REQUIRED")
        End If
        Return connectionString
    End Function

    Private Shared Sub ValidateContext(connection As SqlConnection, transaction As SqlTransaction)
        If connection Is Nothing Then Throw New ArgumentNullException("connection")
        If transaction Is Nothing Then Throw New ArgumentNullException("transaction")
        ' ResolveOrCreate issues commands on the caller's connection and transaction. The
        ' connection must therefore be open, and the transaction must belong to that same
        ' connection object.
        If connection.State <> ConnectionState.Open OrElse
           Not Object.ReferenceEquals(connection, transaction.Connection) Then
            Throw New InvalidOperationException(
                "The supplied SQL transaction must belong to the open connection.")
        End If
    End Sub
End Class
