' Keeps a per-user list of pinned workspace shortcuts in a company database table, which it
' creates on demand together with a unique index. Every public operation first runs
' EnsureReadyAsync. That call checks the session key, shares one schema-creation task per database
' through a static cache, and re-checks that the session is still current. Load, save, remove and
' reorder then open their own connections with the key's connection string. Before returning, they
' check the session again, so results that belong to an earlier company or user are reported as
' failures. All failures, including exceptions, come back as result objects and are never thrown.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class VelratoWorkspaceSessionShortcutService

    ''' <summary>
    ''' Caches one schema-creation task per database identity, compared case-insensitively, so
    ''' concurrent callers for the same database await a single task. EnsureReadyAsync removes
    ''' failed entries so the next call tries again; successful entries stay for the life of the
    ''' process.
    ''' </summary>
    Private Shared ReadOnly SchemaTasks As New ConcurrentDictionary(Of String, Task(Of VelratoWorkspaceShortcutOperationResult))(StringComparer.OrdinalIgnoreCase)

    Public Function EnsureReadyAsync() As Task(Of VelratoWorkspaceShortcutOperationResult)
        ' Builds a session key from the current state and runs the full readiness check on it.
        Return EnsureReadyAsync(VelratoWorkspaceShortcutSessionKey.CaptureCurrent(Long.MinValue))
    End Function

    ''' <summary>
    ''' Runs one idempotent batch. It creates the table only if it is missing, then adds the
    ''' filtered unique index on (UserNo, TargetKey) over rows with Del=0 if that index is missing,
    ''' and finally selects 1 if the table exists and 0 if not. Because of the filter, one user can
    ''' keep several deleted rows with the same target key but only one live row.
    ''' </summary>
    Private Shared Async Function EnsureSchemaCoreAsync(connectionStringValue As String) As Task(Of VelratoWorkspaceShortcutOperationResult)
        Try
            Using connection As New SqlConnection(connectionStringValue)
                Using command As New SqlCommand("SET NOCOUNT ON; " &
                                                "IF OBJECT_ID(N'dbo.TblWorkspaceShortcut',N'U') IS NULL " &
                                                "BEGIN CREATE TABLE dbo.TblWorkspaceShortcut(" &
                                                "WorkspaceShortcutID bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_TblWorkspaceShortcut PRIMARY KEY," &
                                                "UserNo bigint NOT NULL," &
                                                "TargetKind int NOT NULL," &
                                                "TargetKey nvarchar(300) NOT NULL," &
                                                "ModuleKey nvarchar(100) NOT NULL," &
                                                "SourceCommandName nvarchar(150) NULL," &
                                                "DocumentType bigint NULL," &
                                                "SheetID bigint NULL," &
                                                "DisplayOrder int NOT NULL CONSTRAINT DF_TblWorkspaceShortcut_DisplayOrder DEFAULT 0," &
                                                "SaveDate datetime NOT NULL CONSTRAINT DF_TblWorkspaceShortcut_SaveDate DEFAULT GETDATE()," &
                                                "Del bigint NOT NULL CONSTRAINT DF_TblWorkspaceShortcut_Del DEFAULT 0); END; " &
                                                "IF OBJECT_ID(N'dbo.TblWorkspaceShortcut',N'U') IS NOT NULL " &
                                                "AND NOT EXISTS(SELECT 1 FROM sys.indexes WHERE object_id=OBJECT_ID(N'dbo.TblWorkspaceShortcut') " &
                                                "AND name=N'UX_TblWorkspaceShortcut_UserTarget') " &
                                                "CREATE UNIQUE INDEX UX_TblWorkspaceShortcut_UserTarget ON dbo.TblWorkspaceShortcut(UserNo,TargetKey) WHERE Del=0; " &
                                                "SELECT CASE WHEN OBJECT_ID(N'dbo.TblWorkspaceShortcut',N'U') IS NULL THEN 0 ELSE 1 END;", connection)
                    command.CommandTimeout = 30
                    Await connection.OpenAsync().ConfigureAwait(False)
                    ' ExecuteScalar returns the single value from the final SELECT; any value
                    ' other than 1 falls through to the failure result.
                    Dim exists = Convert.ToInt32(Await command.ExecuteScalarAsync().ConfigureAwait(False), CultureInfo.InvariantCulture) = 1
                    If exists Then Return VelratoWorkspaceShortcutOperationResult.Succeeded(False)
                    Return VelratoWorkspaceShortcutOperationResult.Failed("تعذر تجهيز جدول اختصارات Workspace في الشركة الحالية.")
                End Using
            End Using
        Catch ex As Exception
            ' SQL and connection errors become a failed result here, so they never fault the
            ' cached task.
            Return VelratoWorkspaceShortcutOperationResult.Failed(FormatOperationError(ex))
        End Try
    End Function

    Public Async Function EnsureReadyAsync(sessionKey As VelratoWorkspaceShortcutSessionKey) As Task(Of VelratoWorkspaceShortcutOperationResult)
        ' An invalid key fails before it touches the cache, and no entry is added for it.
        If sessionKey Is Nothing OrElse Not sessionKey.IsValid Then Return VelratoWorkspaceShortcutOperationResult.Failed("لم يكتمل الاتصال بقاعدة بيانات الشركة الحالية.")
        If Not sessionKey.IsCurrent() Then Return VelratoWorkspaceShortcutOperationResult.Failed("تغيّرت الشركة أو جلسة المستخدم قبل اكتمال العملية.")
        ' The factory ignores its argument and captures this key's connection string, so the first
        ' caller for a database decides which connection creates the schema.
        Dim loader = SchemaTasks.GetOrAdd(sessionKey.DatabaseIdentity, Function(ignored As String) EnsureSchemaCoreAsync(sessionKey.ConnectionStringValue))
        Dim result = Await loader.ConfigureAwait(False)
        If Not result.Success Then
            Dim removed As Task(Of VelratoWorkspaceShortcutOperationResult) = Nothing
            ' Dropping the failed task lets a later call retry; without this, one transient error
            ' would be replayed to every caller for that database.
            SchemaTasks.TryRemove(sessionKey.DatabaseIdentity, removed)
        End If
        ' A successful schema check still counts as a failure if the company or user changed while
        ' the task ran.
        If result.Success AndAlso Not sessionKey.IsCurrent() Then Return VelratoWorkspaceShortcutOperationResult.Failed("تغيّرت الشركة أو جلسة المستخدم قبل اكتمال العملية.")
        Return result
    End Function

    ''' <summary>
    ''' Reads the user's live shortcuts in display order, with ties broken by ID.
    ''' </summary>
    Public Async Function LoadResultAsync(sessionKey As VelratoWorkspaceShortcutSessionKey) As Task(Of VelratoWorkspaceShortcutLoadResult)
        If sessionKey Is Nothing OrElse Not sessionKey.IsValid Then Return VelratoWorkspaceShortcutLoadResult.Failed(sessionKey, "تعذر تحديد شركة أو مستخدم صالح لتحميل الاختصارات.")
        Dim ensureResult = Await EnsureReadyAsync(sessionKey).ConfigureAwait(False)
        If Not ensureResult.Success Then Return VelratoWorkspaceShortcutLoadResult.Failed(sessionKey, ensureResult.ErrorMessage)
        Try
            Dim items As New List(Of SilaWorkspaceShortcutDefinition)()
            Using connection As New SqlConnection(sessionKey.ConnectionStringValue)
                Using command As New SqlCommand("SELECT WorkspaceShortcutID,UserNo,TargetKind,TargetKey,ModuleKey,SourceCommandName,DocumentType,SheetID,DisplayOrder " &
                                                "FROM dbo.TblWorkspaceShortcut WHERE UserNo=@UserNo AND ISNULL(Del,0)<>1 ORDER BY DisplayOrder,WorkspaceShortcutID", connection)
                    ' The user filter uses the key's UserNo, and the same value is copied into
                    ' each definition instead of being read back from the row.
                    command.Parameters.Add("@UserNo", SqlDbType.BigInt).Value = sessionKey.UserNo
                    Await connection.OpenAsync().ConfigureAwait(False)
                    Using reader = Await command.ExecuteReaderAsync().ConfigureAwait(False)
                        Do While Await reader.ReadAsync().ConfigureAwait(False)
                            ' NULL DocumentType and SheetID columns become 0 through ToInteger,
                            ' the same value that AddRouteParameters turns into NULL on save.
                            Dim route As New SilaWorkspaceRouteDescriptor With {
                                .TargetKind = CType(ToInteger(reader("TargetKind")), SilaWorkspaceShortcutTargetKind),
                                .ModuleKey = Convert.ToString(reader("ModuleKey"), CultureInfo.InvariantCulture),
                                .SourceCommandName = Convert.ToString(reader("SourceCommandName"), CultureInfo.InvariantCulture),
                                .DocumentType = ToInteger(reader("DocumentType")),
                                .SheetID = ToInteger(reader("SheetID"))
                            }
                            ' Rows that fail route validation, or that point at a module
                            ' application, are skipped silently instead of failing the whole load.
                            If route.IsValid AndAlso route.TargetKind <> SilaWorkspaceShortcutTargetKind.ModuleApplication Then
                                items.Add(New SilaWorkspaceShortcutDefinition With {
                                    .WorkspaceShortcutID = ToLong(reader("WorkspaceShortcutID")),
                                    .UserNo = sessionKey.UserNo,
                                    .DisplayOrder = ToInteger(reader("DisplayOrder")),
                                    .Route = route
                                })
                            End If
                        Loop
                    End Using
                End Using
            End Using
            ' Reads that finish after a session change are discarded, so callers never show
            ' another user's shortcuts.
            If Not sessionKey.IsCurrent() Then Return VelratoWorkspaceShortcutLoadResult.Failed(sessionKey, "تم تجاهل نتيجة اختصارات تخص جلسة سابقة.")
            Return VelratoWorkspaceShortcutLoadResult.Succeeded(sessionKey, items)
        Catch ex As Exception
            Return VelratoWorkspaceShortcutLoadResult.Failed(sessionKey, FormatOperationError(ex))
        End Try
    End Function

    ''' <summary>
    ''' Pins a route for the user. Module-application routes and invalid routes are rejected before
    ''' the database is touched.
    ''' </summary>
    Public Async Function SaveAsync(sessionKey As VelratoWorkspaceShortcutSessionKey, route As SilaWorkspaceRouteDescriptor) As Task(Of VelratoWorkspaceShortcutOperationResult)
        If sessionKey Is Nothing OrElse Not sessionKey.IsValid OrElse route Is Nothing OrElse Not route.IsValid OrElse route.TargetKind = SilaWorkspaceShortcutTargetKind.ModuleApplication Then Return VelratoWorkspaceShortcutOperationResult.Failed("لا يمكن تثبيت هذا العنصر كاختصار.")
        Dim ensureResult = Await EnsureReadyAsync(sessionKey).ConfigureAwait(False)
        If Not ensureResult.Success Then Return ensureResult
        ' Upsert in one batch. The UPDATE matches the user's row for this key even when it is
        ' soft-deleted, sets Del back to 0 and keeps its DisplayOrder. A new row goes to the end:
        ' with existing orders 0, 1 and 4 it gets 5, and with no rows ISNULL(MAX,-1)+1 gives 0.
        ' MAX counts deleted rows too. The closing SELECT 1 makes ExecuteWriteAsync report a
        ' change in both branches.
        Return Await ExecuteWriteAsync(sessionKey, "SET NOCOUNT ON; " &
                                        "UPDATE dbo.TblWorkspaceShortcut SET TargetKind=@TargetKind,ModuleKey=@ModuleKey,SourceCommandName=@SourceCommandName," &
                                        "DocumentType=@DocumentType,SheetID=@SheetID,Del=0,SaveDate=GETDATE() WHERE UserNo=@UserNo AND TargetKey=@TargetKey; " &
                                        "IF @@ROWCOUNT=0 BEGIN INSERT INTO dbo.TblWorkspaceShortcut(UserNo,TargetKind,TargetKey,ModuleKey,SourceCommandName," &
                                        "DocumentType,SheetID,DisplayOrder,SaveDate,Del) SELECT @UserNo,@TargetKind,@TargetKey,@ModuleKey,@SourceCommandName," &
                                        "@DocumentType,@SheetID,ISNULL(MAX(DisplayOrder),-1)+1,GETDATE(),0 FROM dbo.TblWorkspaceShortcut WHERE UserNo=@UserNo; END; " &
                                        "SELECT CAST(1 AS int);", Sub(command As SqlCommand) AddRouteParameters(command, sessionKey.UserNo, route)).ConfigureAwait(False)
    End Function

    ''' <summary>
    ''' Soft-deletes the shortcut by setting Del=1. The row stays, so a later SaveAsync of the same
    ''' key revives it.
    ''' </summary>
    Public Async Function RemoveAsync(sessionKey As VelratoWorkspaceShortcutSessionKey, targetKey As String) As Task(Of VelratoWorkspaceShortcutOperationResult)
        If sessionKey Is Nothing OrElse Not sessionKey.IsValid OrElse String.IsNullOrWhiteSpace(targetKey) Then Return VelratoWorkspaceShortcutOperationResult.Failed("تعذر تحديد الاختصار المطلوب حذفه.")
        Dim ensureResult = Await EnsureReadyAsync(sessionKey).ConfigureAwait(False)
        If Not ensureResult.Success Then Return ensureResult
        ' SELECT @@ROWCOUNT returns 0 when the key is missing or already deleted, so the call
        ' still succeeds but reports no change.
        Return Await ExecuteWriteAsync(sessionKey,
                                 "SET NOCOUNT ON; UPDATE dbo.TblWorkspaceShortcut SET Del=1,SaveDate=GETDATE() WHERE UserNo=@UserNo AND TargetKey=@TargetKey AND ISNULL(Del,0)<>1; SELECT @@ROWCOUNT;",
                                 Sub(command As SqlCommand)
                                     command.Parameters.Add("@UserNo", SqlDbType.BigInt).Value = sessionKey.UserNo
                                     ' The key is trimmed here, so stored keys must match the
                                     ' trimmed form to be found.
                                     command.Parameters.Add("@TargetKey", SqlDbType.NVarChar, 300).Value = targetKey.Trim()
                                 End Sub).ConfigureAwait(False)
    End Function

    ''' <summary>
    ''' Assigns DisplayOrder 0, 1, 2… in the order of the keys given, inside one transaction.
    ''' </summary>
    Public Async Function SaveOrderAsync(sessionKey As VelratoWorkspaceShortcutSessionKey, orderedTargetKeys As IEnumerable(Of String)) As Task(Of VelratoWorkspaceShortcutOperationResult)
        If sessionKey Is Nothing OrElse Not sessionKey.IsValid OrElse orderedTargetKeys Is Nothing Then Return VelratoWorkspaceShortcutOperationResult.Failed("تعذر حفظ ترتيب الاختصارات.")
        ' Drops blank keys, trims the rest and keeps only the first case-insensitive occurrence.
        ' For example, " a", "B", "", "b", "c" becomes a→0, B→1, c→2.
        Dim keys = orderedTargetKeys.Where(Function(value) Not String.IsNullOrWhiteSpace(value)).Select(Function(value) value.Trim()).Distinct(StringComparer.OrdinalIgnoreCase).ToArray()
        ' An empty list succeeds with no change and skips both the schema check and the database.
        If keys.Length = 0 Then Return VelratoWorkspaceShortcutOperationResult.Succeeded(False)
        Dim ensureResult = Await EnsureReadyAsync(sessionKey).ConfigureAwait(False)
        If Not ensureResult.Success Then Return ensureResult
        Try
            Dim changed As Boolean = False
            Using connection As New SqlConnection(sessionKey.ConnectionStringValue)
                Await connection.OpenAsync().ConfigureAwait(False)
                ' The session is re-checked after the connection opens, before any update runs.
                If Not sessionKey.IsCurrent() Then Return VelratoWorkspaceShortcutOperationResult.Failed("تغيّرت جلسة المستخدم قبل حفظ الترتيب.")
                Using transaction = connection.BeginTransaction()
                    ' Keys that match no live row still use up their index, so the stored orders
                    ' can have gaps; changed is true if at least one row matched.
                    For index = 0 To keys.Length - 1
                        Using command As New SqlCommand("UPDATE dbo.TblWorkspaceShortcut SET DisplayOrder=@DisplayOrder WHERE UserNo=@UserNo AND TargetKey=@TargetKey AND ISNULL(Del,0)<>1", connection, transaction)
                            command.Parameters.Add("@DisplayOrder", SqlDbType.Int).Value = index
                            command.Parameters.Add("@UserNo", SqlDbType.BigInt).Value = sessionKey.UserNo
                            command.Parameters.Add("@TargetKey", SqlDbType.NVarChar, 300).Value = keys(index)
                            Dim affected = Await command.ExecuteNonQueryAsync().ConfigureAwait(False)
                            If affected > 0 Then changed = True
                        End Using
                    Next
                    ' If any update throws, Commit is never reached, and disposing the uncommitted
                    ' transaction rolls back every earlier update in this batch.
                    transaction.Commit()
                End Using
            End Using
            Return VelratoWorkspaceShortcutOperationResult.Succeeded(changed)
        Catch ex As Exception
            Return VelratoWorkspaceShortcutOperationResult.Failed(FormatOperationError(ex))
        End Try
    End Function

    ''' <summary>
    ''' Shared runner for single-statement writes. It checks that the session is current, lets the
    ''' caller add parameters, opens the connection, checks the session again, then maps the scalar
    ''' result to a "changed" flag.
    ''' </summary>
    Private Shared Async Function ExecuteWriteAsync(sessionKey As VelratoWorkspaceShortcutSessionKey, sql As String, configure As Action(Of SqlCommand)) As Task(Of VelratoWorkspaceShortcutOperationResult)
        Try
            If sessionKey Is Nothing OrElse Not sessionKey.IsCurrent() Then Return VelratoWorkspaceShortcutOperationResult.Failed("تغيّرت الشركة أو جلسة المستخدم قبل حفظ الاختصار.")
            Using connection As New SqlConnection(sessionKey.ConnectionStringValue)
                Using command As New SqlCommand(sql, connection)
                    ' Parameters are added before the connection opens, so a failure in the
                    ' callback is caught below before any connection work.
                    configure(command)
                    Await connection.OpenAsync().ConfigureAwait(False)
                    ' The second check covers a session change while the connection was opening;
                    ' nothing has been written at this point.
                    If Not sessionKey.IsCurrent() Then Return VelratoWorkspaceShortcutOperationResult.Failed("تغيّرت الشركة أو جلسة المستخدم قبل حفظ الاختصار.")
                    Dim result = Await command.ExecuteScalarAsync().ConfigureAwait(False)
                    ' A result greater than 0 means changed. A NULL result converts to 0 and
                    ' counts as no change.
                    Return VelratoWorkspaceShortcutOperationResult.Succeeded(Convert.ToInt32(result, CultureInfo.InvariantCulture) > 0)
                End Using
            End Using
        Catch ex As Exception
            Return VelratoWorkspaceShortcutOperationResult.Failed(FormatOperationError(ex))
        End Try
    End Function

    ''' <summary>
    ''' Maps a route to SQL parameters. A blank SourceCommandName, and a DocumentType or SheetID of
    ''' 0 or less, are stored as NULL. Only ModuleKey and SourceCommandName are trimmed; TargetKey
    ''' is sent as given.
    ''' </summary>
    Private Shared Sub AddRouteParameters(command As SqlCommand, userNo As Long, route As SilaWorkspaceRouteDescriptor)
        command.Parameters.Add("@UserNo", SqlDbType.BigInt).Value = userNo
        command.Parameters.Add("@TargetKind", SqlDbType.Int).Value = CInt(route.TargetKind)
        command.Parameters.Add("@TargetKey", SqlDbType.NVarChar, 300).Value = route.TargetKey
        command.Parameters.Add("@ModuleKey", SqlDbType.NVarChar, 100).Value = route.ModuleKey.Trim()
        command.Parameters.Add("@SourceCommandName", SqlDbType.NVarChar, 150).Value = If(String.IsNullOrWhiteSpace(route.SourceCommandName), CType(DBNull.Value, Object), route.SourceCommandName.Trim())
        command.Parameters.Add("@DocumentType", SqlDbType.BigInt).Value = If(route.DocumentType > 0, CType(route.DocumentType, Object), CType(DBNull.Value, Object))
        command.Parameters.Add("@SheetID", SqlDbType.BigInt).Value = If(route.SheetID > 0, CType(route.SheetID, Object), CType(DBNull.Value, Object))
    End Sub

    Private Shared Function FormatOperationError(ex As Exception) As String
        ' Puts the exception text after a fixed failure prefix so callers can show one message
        ' string.
        Return If(ex Is Nothing, "تعذر تنفيذ عملية الاختصار.", "تعذر حفظ الاختصار في قاعدة بيانات الشركة الحالية: " & ex.Message)
    End Function

    ''' <summary>
    ''' Converts a NULL column to 0, so callers cannot tell a stored 0 from a missing value.
    ''' </summary>
    Private Shared Function ToInteger(value As Object) As Integer
        Return If(value Is Nothing OrElse value Is DBNull.Value, 0, Convert.ToInt32(value, CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Same NULL-to-zero rule as ToInteger, for 64-bit values such as the identity column.
    ''' </summary>
    Private Shared Function ToLong(value As Object) As Long
        Return If(value Is Nothing OrElse value Is DBNull.Value, 0L, Convert.ToInt64(value, CultureInfo.InvariantCulture))
    End Function

End Class
