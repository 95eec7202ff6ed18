' Stores per-user workspace shortcuts in the SQL Server table dbo.TblWorkspaceShortcut, and
' creates that table and its filtered unique index the first time each database is used. Each
' public operation first checks its input and then awaits EnsureReadyAsync. That method shares one
' schema task per server-and-database identity through a static dictionary. Only after that does
' the operation touch the table. Reads skip soft-deleted rows, saves upsert by user and target
' key, removals set Del=1 instead of deleting, and reordering rewrites DisplayOrder inside one
' transaction. The connection string is read again from OBJ.SQLconn on every call, so the database
' used follows that connection.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class VelratoWorkspaceShortcutService
    Implements ISilaWorkspaceShortcutService

    ''' <summary>
    ''' Static cache of schema-preparation tasks, keyed case-insensitively by ConnectionIdentity.
    ''' Concurrent callers against the same database await one task instead of each running the DDL.
    ''' Failed entries are removed so a later call can retry.
    ''' </summary>
    Private Shared ReadOnly SchemaTasks As New ConcurrentDictionary(Of String, Task(Of VelratoWorkspaceShortcutOperationResult))(StringComparer.OrdinalIgnoreCase)

    Public Async Function EnsureReadyAsync() As Task(Of VelratoWorkspaceShortcutOperationResult) Implements ISilaWorkspaceShortcutService.EnsureReadyAsync
        Dim currentConnectionString = ConnectionString()
        If String.IsNullOrWhiteSpace(currentConnectionString) Then
            Return VelratoWorkspaceShortcutOperationResult.Failed("لم يكتمل الاتصال بقاعدة بيانات الشركة الحالية.")
        End If

        Dim identity = ConnectionIdentity(currentConnectionString)
        ' GetOrAdd may run the factory more than once under contention, but only one task is
        ' stored and awaited by every caller. The lambda uses the captured connection string, not
        ' the identity key, because the key is lowercased and stripped to server and database.
        Dim result = Await SchemaTasks.GetOrAdd(identity,
            Function(ignored) EnsureSchemaCoreAsync(currentConnectionString)).ConfigureAwait(False)
        ' Dropping a failed task lets the next call retry the schema work. Successful tasks stay
        ' in the static cache, so the DDL runs once per database for as long as the cache lives.
        If Not result.Success Then
            Dim ignoredTask As Task(Of VelratoWorkspaceShortcutOperationResult) = Nothing
            SchemaTasks.TryRemove(identity, ignoredTask)
        End If
        Return result
    End Function

    Public Async Function LoadAsync(userNo As Long) As Task(Of List(Of SilaWorkspaceShortcutDefinition)) Implements ISilaWorkspaceShortcutService.LoadAsync
        Dim definitions As New List(Of SilaWorkspaceShortcutDefinition)()
        ' A negative user number or a missing connection yields an empty list rather than an error
        ' result.
        If userNo < 0 OrElse String.IsNullOrWhiteSpace(ConnectionString()) Then Return definitions

        Dim readyResult = Await EnsureReadyAsync().ConfigureAwait(False)
        If Not readyResult.Success Then Return definitions

        ' The empty Catch means a connection or read error returns whatever definitions were
        ' already collected, possibly none.
        Try
            Using connection As New SqlConnection(ConnectionString())
                ' ISNULL treats a NULL Del as live. Ordering by DisplayOrder and then by ID keeps
                ' ties stable: two rows that both have order 0 come back in identity order.
                Using command As New SqlCommand("SELECT WorkspaceShortcutID,UserNo,TargetKind,TargetKey,ModuleKey,SourceCommandName,DocumentType,SheetID,DisplayOrder FROM dbo.TblWorkspaceShortcut WHERE UserNo=@UserNo AND ISNULL(Del,0)<>1 ORDER BY DisplayOrder,WorkspaceShortcutID", connection)
                    command.Parameters.Add("@UserNo", SqlDbType.BigInt).Value = userNo
                    Await connection.OpenAsync().ConfigureAwait(False)
                    Using reader = Await command.ExecuteReaderAsync().ConfigureAwait(False)
                        While Await reader.ReadAsync().ConfigureAwait(False)
                            ' NULL DocumentType or SheetID columns become 0 through ToInteger.
                            ' This matches AddRouteParameters, which writes values of 0 or less as
                            ' NULL.
                            Dim route As New SilaWorkspaceRouteDescriptor With {
                                .TargetKind = CType(ToInteger(reader("TargetKind")), SilaWorkspaceShortcutTargetKind),
                                .ModuleKey = Convert.ToString(reader("ModuleKey"), CultureInfo.InvariantCulture),
                                .SourceCommandName = Convert.ToString(reader("SourceCommandName"), CultureInfo.InvariantCulture),
                                .DocumentType = ToInteger(reader("DocumentType")),
                                .SheetID = ToInteger(reader("SheetID"))
                            }

                            ' Rows whose route fails IsValid, or that target ModuleApplication,
                            ' are dropped without error. This is the same rule SaveAsync applies
                            ' before writing.
                            If route.IsValid AndAlso route.TargetKind <> SilaWorkspaceShortcutTargetKind.ModuleApplication Then
                                definitions.Add(New SilaWorkspaceShortcutDefinition With {
                                    .WorkspaceShortcutID = ToLong(reader("WorkspaceShortcutID")),
                                    .UserNo = userNo,
                                    .DisplayOrder = ToInteger(reader("DisplayOrder")),
                                    .Route = route
                                })
                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch
        End Try

        Return definitions
    End Function

    Public Async Function SaveAsync(userNo As Long, route As SilaWorkspaceRouteDescriptor) As Task(Of VelratoWorkspaceShortcutOperationResult) Implements ISilaWorkspaceShortcutService.SaveAsync
        ' Any one of these conditions rejects the save before the schema check runs.
        ' ModuleApplication routes are refused here and filtered in LoadAsync, so they never
        ' become shortcuts.
        If userNo < 0 OrElse route Is Nothing OrElse
           Not route.IsValid OrElse
           route.TargetKind = SilaWorkspaceShortcutTargetKind.ModuleApplication OrElse
           String.IsNullOrWhiteSpace(ConnectionString()) Then
            Return VelratoWorkspaceShortcutOperationResult.Failed("لا يمكن تثبيت هذا العنصر كاختصار.")
        End If

        Dim readyResult = Await EnsureReadyAsync().ConfigureAwait(False)
        If Not readyResult.Success Then Return readyResult

        ' Upsert in one batch. The UPDATE matches any existing row for this user and target key,
        ' including a soft-deleted one, and revives it with Del=0 while keeping its DisplayOrder.
        ' Only when nothing matched does the INSERT append at the end. With existing orders 0, 1
        ' and 2 the new row gets MAX+1 = 3. For a user with no rows, MAX is NULL, so ISNULL gives
        ' -1+1 = 0. The final SELECT 1 makes ExecuteWriteAsync report changed as True.
        Return Await ExecuteWriteAsync(
            "SET NOCOUNT ON; " &
            "UPDATE dbo.TblWorkspaceShortcut SET TargetKind=@TargetKind,ModuleKey=@ModuleKey,SourceCommandName=@SourceCommandName,DocumentType=@DocumentType,SheetID=@SheetID,Del=0,SaveDate=GETDATE() WHERE UserNo=@UserNo AND TargetKey=@TargetKey; " &
            "IF @@ROWCOUNT=0 BEGIN INSERT INTO dbo.TblWorkspaceShortcut(UserNo,TargetKind,TargetKey,ModuleKey,SourceCommandName,DocumentType,SheetID,DisplayOrder,SaveDate,Del) SELECT @UserNo,@TargetKind,@TargetKey,@ModuleKey,@SourceCommandName,@DocumentType,@SheetID,ISNULL(MAX(DisplayOrder),-1)+1,GETDATE(),0 FROM dbo.TblWorkspaceShortcut WHERE UserNo=@UserNo; END; " &
            "SELECT CAST(1 AS int);",
            Sub(command) AddRouteParameters(command, userNo, route)).ConfigureAwait(False)
    End Function

    Public Async Function RemoveAsync(userNo As Long, targetKey As String) As Task(Of VelratoWorkspaceShortcutOperationResult) Implements ISilaWorkspaceShortcutService.RemoveAsync
        If userNo < 0 OrElse String.IsNullOrWhiteSpace(targetKey) OrElse String.IsNullOrWhiteSpace(ConnectionString()) Then
            Return VelratoWorkspaceShortcutOperationResult.Failed("تعذر تحديد الاختصار المطلوب حذفه.")
        End If

        Dim readyResult = Await EnsureReadyAsync().ConfigureAwait(False)
        If Not readyResult.Success Then Return readyResult

        ' Soft delete that flags only live rows. Removing an unknown or already removed key
        ' returns @@ROWCOUNT 0, which gives a success result whose changed flag is False.
        Return Await ExecuteWriteAsync(
            "SET NOCOUNT ON; " &
            "UPDATE dbo.TblWorkspaceShortcut SET Del=1,SaveDate=GETDATE() WHERE UserNo=@UserNo AND TargetKey=@TargetKey AND ISNULL(Del,0)<>1; " &
            "SELECT @@ROWCOUNT;",
            Sub(command)
                command.Parameters.Add("@UserNo", SqlDbType.BigInt).Value = userNo
                ' The key is trimmed before matching.
                command.Parameters.Add("@TargetKey", SqlDbType.NVarChar, 300).Value = targetKey.Trim()
            End Sub).ConfigureAwait(False)
    End Function

    Public Async Function SaveOrderAsync(userNo As Long, orderedTargetKeys As IEnumerable(Of String)) As Task(Of VelratoWorkspaceShortcutOperationResult) Implements ISilaWorkspaceShortcutService.SaveOrderAsync
        If userNo < 0 OrElse orderedTargetKeys Is Nothing OrElse String.IsNullOrWhiteSpace(ConnectionString()) Then
            Return VelratoWorkspaceShortcutOperationResult.Failed("تعذر حفظ ترتيب الاختصارات.")
        End If

        ' Blank keys are dropped, and the rest are trimmed and de-duplicated case-insensitively,
        ' keeping the first occurrence. Each key's array index becomes its new DisplayOrder: [" a
        ' ", "b", "A"] becomes ["a", "b"] with orders 0 and 1.
        Dim keys = orderedTargetKeys.
            Where(Function(value) Not String.IsNullOrWhiteSpace(value)).
            Select(Function(value) value.Trim()).
            Distinct(StringComparer.OrdinalIgnoreCase).
            ToArray()
        ' An empty key list counts as success with no change, and the database is not touched, not
        ' even for the schema check.
        If keys.Length = 0 Then Return VelratoWorkspaceShortcutOperationResult.Succeeded(False)

        Dim readyResult = Await EnsureReadyAsync().ConfigureAwait(False)
        If Not readyResult.Success Then Return readyResult

        Try
            Using connection As New SqlConnection(ConnectionString())
                Await connection.OpenAsync().ConfigureAwait(False)
                ' One transaction makes the reorder all-or-nothing. If any UPDATE throws, the
                ' Using disposes the uncommitted transaction, which rolls it back, and the catch
                ' returns the error message.
                Using transaction = connection.BeginTransaction()
                    Dim changed As Boolean

                    ' A key that matches no live row for this user is skipped without error.
                    ' changed becomes True as soon as any single UPDATE affects a row.
                    For index = 0 To keys.Length - 1
                        Using command As New SqlCommand("UPDATE dbo.TblWorkspaceShortcut SET DisplayOrder=@DisplayOrder WHERE UserNo=@UserNo AND TargetKey=@TargetKey AND ISNULL(Del,0)<>1", connection, transaction)
                            command.Parameters.Add("@DisplayOrder", SqlDbType.Int).Value = index
                            command.Parameters.Add("@UserNo", SqlDbType.BigInt).Value = userNo
                            command.Parameters.Add("@TargetKey", SqlDbType.NVarChar, 300).Value = keys(index)
                            If Await command.ExecuteNonQueryAsync().ConfigureAwait(False) > 0 Then changed = True
                        End Using
                    Next

                    transaction.Commit()
                    Return VelratoWorkspaceShortcutOperationResult.Succeeded(changed)
                End Using
            End Using
        Catch ex As Exception
            Return VelratoWorkspaceShortcutOperationResult.Failed(FormatOperationError(ex))
        End Try
    End Function

    ''' <summary>
    ''' Shared by SaveAsync and RemoveAsync. The configure callback adds parameters before the
    ''' connection opens. The batch must end with a SELECT whose integer scalar is reported as
    ''' changed when it is above 0.
    ''' </summary>
    Private Shared Async Function ExecuteWriteAsync(sql As String, configure As Action(Of SqlCommand)) As Task(Of VelratoWorkspaceShortcutOperationResult)
        Try
            Using connection As New SqlConnection(ConnectionString()),
                  command As New SqlCommand(sql, connection)
                configure(command)
                Await connection.OpenAsync().ConfigureAwait(False)
                Dim value = Await command.ExecuteScalarAsync().ConfigureAwait(False)
                Return VelratoWorkspaceShortcutOperationResult.Succeeded(Convert.ToInt32(value, CultureInfo.InvariantCulture) > 0)
            End Using
        Catch ex As Exception
            Return VelratoWorkspaceShortcutOperationResult.Failed(FormatOperationError(ex))
        End Try
    End Function

    ''' <summary>
    ''' Idempotent DDL batch. It creates the table only if it is absent. It then creates the unique
    ''' index on (UserNo, TargetKey), filtered to Del=0, only if no index with that name exists. As
    ''' a result, live rows cannot share a target key for one user, while soft-deleted rows may. The
    ''' last SELECT returns 1 when the table exists afterwards.
    ''' </summary>
    Private Shared Async Function EnsureSchemaCoreAsync(connectionStringValue As String) As Task(Of VelratoWorkspaceShortcutOperationResult)
        Try
            Using connection As New SqlConnection(connectionStringValue),
                  command As New SqlCommand(
                      "SET NOCOUNT ON; " &
                      "IF OBJECT_ID(N'dbo.TblWorkspaceShortcut',N'U') IS NULL BEGIN " &
                      "CREATE TABLE dbo.TblWorkspaceShortcut(" &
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
                      "AND NOT EXISTS(SELECT 1 FROM sys.indexes WHERE object_id=OBJECT_ID(N'dbo.TblWorkspaceShortcut') AND name=N'UX_TblWorkspaceShortcut_UserTarget') " &
                      "CREATE UNIQUE INDEX UX_TblWorkspaceShortcut_UserTarget ON dbo.TblWorkspaceShortcut(UserNo,TargetKey) WHERE Del=0; " &
                      "SELECT CASE WHEN OBJECT_ID(N'dbo.TblWorkspaceShortcut',N'U') IS NULL THEN 0 ELSE 1 END;",
                      connection)
                ' Thirty seconds bounds the wait on the DDL. A blocked batch then surfaces as a
                ' failure result, and EnsureReadyAsync removes it from the cache so a later call
                ' can retry.
                command.CommandTimeout = 30
                Await connection.OpenAsync().ConfigureAwait(False)
                Dim value = Await command.ExecuteScalarAsync().ConfigureAwait(False)
                ' Any value other than 1 becomes a failure result. Success carries False because
                ' preparing the schema is not reported as a data change.
                If Convert.ToInt32(value, CultureInfo.InvariantCulture) = 1 Then Return VelratoWorkspaceShortcutOperationResult.Succeeded(False)
                Return VelratoWorkspaceShortcutOperationResult.Failed("تعذر تجهيز جدول اختصارات Workspace في الشركة الحالية.")
            End Using
        Catch ex As Exception
            Return VelratoWorkspaceShortcutOperationResult.Failed(FormatOperationError(ex))
        End Try
    End Function

    ''' <summary>
    ''' Connection strings that differ only in credentials or other options map to the same key when
    ''' server and database match. For example, "Data Source=SRV;Initial Catalog=Co1;User ID=a"
    ''' becomes "srv|co1". If the builder cannot parse the string, the whole trimmed, lowercased
    ''' string becomes the key.
    ''' </summary>
    Private Shared Function ConnectionIdentity(connectionStringValue As String) As String
        Try
            Dim builder As New SqlConnectionStringBuilder(connectionStringValue)
            Return (builder.DataSource & "|" & builder.InitialCatalog).Trim().ToLowerInvariant()
        Catch
            Return connectionStringValue.Trim().ToLowerInvariant()
        End Try
    End Function

    ''' <summary>
    ''' Puts a fixed explanatory prefix before the exception message. The Nothing branch returns a
    ''' generic message instead.
    ''' </summary>
    Private Shared Function FormatOperationError(ex As Exception) As String
        If ex Is Nothing Then Return "تعذر تنفيذ عملية الاختصار."
        Return "تعذر حفظ الاختصار في قاعدة بيانات الشركة الحالية: " & ex.Message
    End Function

    ''' <summary>
    ''' Optional values are stored as NULL: a blank SourceCommandName, and a DocumentType or SheetID
    ''' of 0 or below. For example, SheetID -1 is written as NULL and later read back by ToInteger
    ''' as 0.
    ''' </summary>
    Private Shared Sub AddRouteParameters(command As SqlCommand, userNo As Long, route As SilaWorkspaceRouteDescriptor)
        command.Parameters.Add("@UserNo", SqlDbType.BigInt).Value = userNo
        command.Parameters.Add("@TargetKind", SqlDbType.Int).Value = CInt(route.TargetKind)
        command.Parameters.Add("@TargetKey", SqlDbType.NVarChar, 300).Value = route.TargetKey
        command.Parameters.Add("@ModuleKey", SqlDbType.NVarChar, 100).Value = route.ModuleKey.Trim()
        command.Parameters.Add("@SourceCommandName", SqlDbType.NVarChar, 150).Value =
            If(String.IsNullOrWhiteSpace(route.SourceCommandName), DBNull.Value, CType(route.SourceCommandName.Trim(), Object))
        command.Parameters.Add("@DocumentType", SqlDbType.BigInt).Value = If(route.DocumentType > 0, CType(route.DocumentType, Object), DBNull.Value)
        command.Parameters.Add("@SheetID", SqlDbType.BigInt).Value = If(route.SheetID > 0, CType(route.SheetID, Object), DBNull.Value)
    End Sub

    ''' <summary>
    ''' Read fresh on every call rather than cached. A missing OBJ or SQLconn, or any exception,
    ''' yields an empty string. Every public method treats that as a failure or as an empty result.
    ''' </summary>
    Private Shared Function ConnectionString() As String
        Try
            If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then Return String.Empty
            Return If(OBJ.SQLconn.ConnectionString, String.Empty).Trim()
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Nothing and DBNull map to 0, so nullable columns read as 0 instead of throwing inside the
    ''' reader loop.
    ''' </summary>
    Private Shared Function ToInteger(value As Object) As Integer
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0
        Return Convert.ToInt32(value, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Same null handling as ToInteger, widened to Int64 for the bigint identity column.
    ''' </summary>
    Private Shared Function ToLong(value As Object) As Long
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0
        Return Convert.ToInt64(value, CultureInfo.InvariantCulture)
    End Function

End Class
