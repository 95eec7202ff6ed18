' Checks, creates and migrates the SQL Server tables behind group and user permissions. Readers
' call EnsureSchema or EnsureSchemaForSession, which only probe: HasRequiredSchema binds the
' required columns of six tables, then SilaPermissionPriorPolicyStore verifies its own part, and
' any failure yields a reason text and fires SchemaStaleNotifier while success yields an empty
' string. The session path remembers passing connections as hashed keys in a shared set guarded by
' SyncRoot. PrepareNativeSchema runs the create scripts inside a serializable transaction owned by
' the caller. The backfill routines copy legacy TblSecurity column flags into
' TblSecurityPermission and record a MigrationVersion row in TblSecurityMigrationState, so each
' version is applied once.
Option Strict Off

Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Linq
Partial Public NotInheritable Class SilaPermissionV2SchemaService
    ''' <summary>
    ''' Also folded into the session cache key, so raising it makes every remembered connection be
    ''' checked again; UseV2SecurityScreen reads the notes of the migration row with this number.
    ''' </summary>
    Public Const CurrentSchemaVersion As Integer = 2
    ''' <summary>
    ''' Migration row that marks the one-time mirror of legacy TblSecurity data in
    ''' MigrateLegacyData.
    ''' </summary>
    Public Const PriorSchemaVersion As Integer = 1

    ''' <summary>
    ''' Called when an existing database fails the readiness checks. Hosts may
    ''' render their own localized alert; the caller still receives the reason
    ''' text from <see cref="EnsureSchemaForSession"/>.
    ''' </summary>
    Public Shared Property SchemaStaleNotifier As Action(Of String)

    ''' <summary>
    ''' Held only around Contains, Add and Clear on ReadyConnections, never across database work.
    ''' </summary>
    Private Shared ReadOnly SyncRoot As New Object
    ''' <summary>
    ''' Holds the 64-character hex keys of connections whose readiness check returned an empty
    ''' string; failed checks are never added, so they are repeated on the next call.
    ''' </summary>
    Private Shared ReadOnly ReadyConnections As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Each row is migration version (parsed as an integer), permission key and legacy TblSecurity
    ''' column. Several rows may share one key, e.g. 1011, 1012 and 1013 all grant
    ''' module.projects.access, so a group gets that key when any of those columns is set; the NOT
    ''' EXISTS in the insert keeps it to one row.
    ''' </summary>
    Private Shared ReadOnly AddedCatalogKeys As String(,) = {
        {"1001", "module.accountcards.access", "RibbonPageCards"},
        {"1011", "module.projects.access", "BarProject"},
        {"1012", "module.projects.access", "BarProjectAllocation"},
        {"1013", "module.projects.access", "BarProjectHaraka"},
        {"1014", "module.branches.access", "BarBranch"},
        {"1015", "module.branches.access", "BarBranchReports"}
    }

    ''' <summary>
    ''' All members are Shared; the private constructor prevents instances.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns an empty string when ready and a reason message otherwise; database errors are
    ''' caught and turned into messages, so callers test the result instead of catching.
    ''' scopeGroupNo is passed to VerifyReadOnly unchanged.
    ''' </summary>
    Public Shared Function EnsureSchema(Optional ByVal connectionString As String = Nothing, Optional ByVal scopeGroupNo As Long = 0) As String
        ' Read-only readiness probe: this path never creates, alters, seeds,
        ' backfills or inserts rows.
        Dim connection As String = ResolveConnectionString(connectionString)
        ' A blank connection returns at once, without opening anything and without calling the
        ' notifier.
        If String.IsNullOrWhiteSpace(connection) Then Return "تعذر تحديد اتصال قاعدة بيانات الصلاحيات."

        Try
            Using cn As New SqlConnection(connection)
                cn.Open()
                ' Nothing as the transaction runs the probe directly on the open connection.
                If Not HasRequiredSchema(cn, Nothing) Then
                    ' The notifier fires only for a stale schema; connection or SQL failures go to
                    ' the Catch blocks below and do not notify.
                    NotifyStaleSchema(connection)
                    Return "بنية الصلاحيات تحتاج تحديثًا من مسار ترقية سيلا. لم يُحفظ شيء."
                End If
                ' Runs only after the core tables pass; a non-empty reason from the store is
                ' embedded in the returned message.
                Dim priorReason As String = SilaPermissionPriorPolicyStore.VerifyReadOnly(
                    cn, DirectCast(Nothing, SqlTransaction), scopeGroupNo)
                If priorReason <> String.Empty Then
                    NotifyStaleSchema(connection)
                    Return "بنية التوافق التاريخي للصلاحيات غير جاهزة: " & priorReason & ". لم يُحفظ شيء."
                End If
            End Using
            ' Empty is the only success value; every caller compares against String.Empty.
            Return String.Empty
        Catch ex As SqlException
            ' The SqlException number is written with invariant digits inside parentheses in the
            ' message.
            Return "تعذرت قراءة بنية الصلاحيات (" & ex.Number.ToString(CultureInfo.InvariantCulture) & "). لم يُحفظ شيء."
        Catch
            ' Any other exception, such as a malformed connection string, yields the same message
            ' without a number.
            Return "تعذرت قراءة بنية الصلاحيات. لم يُحفظ شيء."
        End Try
    End Function

    ''' <summary>
    ''' Creates the permission schema inside the caller's open serializable transaction
    ''' and verifies it afterwards.
    ''' </summary>
    Friend Shared Sub PrepareNativeSchema(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction)
        ' This guard runs before the argument checks and before any SQL is sent.
        SilaPermissionPriorPolicy.RequireIntegratedNativeCallers()
        ' The transaction must be bound to this same connection instance and be Serializable;
        ' otherwise nothing is executed and the caller gets the exception.
        If connection Is Nothing OrElse transaction Is Nothing OrElse
           Not ReferenceEquals(transaction.Connection, connection) OrElse
           transaction.IsolationLevel <> IsolationLevel.Serializable Then
            Throw New InvalidOperationException("PERMISSION_PRIOR_SERIALIZABLE_OWNER_REQUIRED")
        End If
        ' Core tables, indexes and added columns come first, then the store's own schema, all in
        ' the caller's transaction, so commit or rollback stays with the caller.
        Execute(connection, transaction, BuildSchemaSql())
        Execute(connection, transaction, SilaPermissionPriorPolicyStore.NativeSchemaSql())
        ' Verification runs in the same transaction and therefore sees the uncommitted DDL; on
        ' failure it throws and leaves the rollback to the caller.
        If Not HasRequiredSchema(connection, transaction) OrElse
           Not SilaPermissionPriorPolicyStore.NativeSchemaReady(connection, transaction) Then
            Throw New InvalidOperationException("PERMISSION_PRIOR_SCHEMA_PENDING")
        End If
    End Sub

    ''' <summary>
    ''' Returns False only for SQL errors 207 (invalid column name) and 208 (invalid object name);
    ''' any other SqlException propagates to the caller.
    ''' </summary>
    Friend Shared Function HasRequiredSchema(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction) As Boolean
        ' Each entry is table name, a pipe, then the columns that must exist; extra columns in the
        ' database do not matter, but adding a name here makes older databases report stale.
        Dim checks As String() = {
            "TblSecurityPermission|GroupNo,PermissionKey,IsAllowed,UpdatedAt,UpdatedBy",
            "TblUserSecurityRole|UserNo,GroupNo,IsPrimary,AssignedAt,AssignedBy",
            "TblUserPermissionOverride|UserNo,PermissionKey,Effect,UpdatedAt,UpdatedBy",
            "TblSecurityDataScope|PrincipalType,PrincipalID,ResourceKey,ScopeMode,ProfileReady,ProfileVersion,LegacyCompat,UpdatedAt,UpdatedBy",
            "TblSecurityMigrationState|MigrationVersion,AppliedAt,AppliedBy,Notes",
            "TblSecurityAudit|AuditID,ActorUserNo,TargetType,TargetID,PermissionKey,OldValue,NewValue,ActionName,CreatedAt"
        }
        ' The first entry becomes "SELECT TOP(0)
        ' GroupNo,PermissionKey,IsAllowed,UpdatedAt,UpdatedBy FROM dbo.TblSecurityPermission";
        ' TOP(0) binds the names without returning rows.
        Dim statements As New List(Of String)
        For Each item As String In checks
            Dim parts As String() = item.Split("|"c)
            statements.Add("SELECT TOP(0) " & parts(1) & " FROM dbo." & parts(0))
        Next

        ' All six statements go in one batch, separated by semicolons, in one round trip.
        Using command As New SqlCommand(String.Join(";" & Environment.NewLine, statements), connection, transaction)
            Try
                ' Walking every result set makes a missing table or column in any later statement
                ' raise its SqlException here, inside this Try.
                Using reader As SqlDataReader = command.ExecuteReader()
                    Do
                    Loop While reader.NextResult()
                End Using
            Catch ex As SqlException When ex.Number = 207 OrElse ex.Number = 208
                ' Missing tables or columns mean stale schema, not failure, so the callers can
                ' show their update message.
                Return False
            End Try
        End Using
        ' Reached only when all six statements bound.
        Return True
    End Function

    ''' <summary>
    ''' After clearing, the next EnsureSchemaForSession for each connection runs the full check
    ''' again.
    ''' </summary>
    Public Shared Sub ResetConnectionCache()
        SyncLock SyncRoot
            ReadyConnections.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Per-session readiness check for permission readers. A connection that
    ''' passes is remembered, so later sessions skip the check.
    ''' </summary>
    Public Shared Function EnsureSchemaForSession(Optional ByVal connectionString As String = Nothing) As String
        ' A blank argument falls back to the module's shared connection string.
        Dim connection As String = ResolveConnectionString(connectionString)
        If String.IsNullOrWhiteSpace(connection) Then Return "تعذر تحديد اتصال قاعدة بيانات الصلاحيات."
        ' With the switch off, each call runs EnsureSchema with no caching, no transaction and
        ' scopeGroupNo 0.
        If Not VelratoStartupPerformanceSwitches.SchemaOnce Then Return EnsureSchema(connection)

        ' The key is SHA-256 over the trimmed, upper-cased connection string plus "|v2", as hex
        ' without dashes, so " server=a " and "SERVER=A" share one entry.
        Dim cacheKey As String
        Using sha As Security.Cryptography.SHA256 = Security.Cryptography.SHA256.Create()
            cacheKey = BitConverter.ToString(sha.ComputeHash(
                Text.Encoding.UTF8.GetBytes(connection.Trim().ToUpperInvariant() & "|v" &
                                            CurrentSchemaVersion.ToString(CultureInfo.InvariantCulture)))).Replace("-", String.Empty)
        End Using

        ' The lock is released before the database check, so two callers on a new connection may
        ' both run it; adding the same key twice leaves one entry.
        SyncLock SyncRoot
            If ReadyConnections.Contains(cacheKey) Then Return String.Empty
        End SyncLock

        ' Only an empty result is remembered.
        Dim result As String = EnsureSchemaReaderSeeded(connection)
        If result = String.Empty Then
            SyncLock SyncRoot
                ReadyConnections.Add(cacheKey)
            End SyncLock
        End If
        Return result
    End Function

    ''' <summary>
    ''' Same checks as EnsureSchema, but run inside one serializable transaction bracketed by the
    ''' store's read-only table cache.
    ''' </summary>
    Private Shared Function EnsureSchemaReaderSeeded(ByVal actualConnection As String) As String
        Try
            Using cn As New SqlConnection(actualConnection)
                cn.Open()
                ' The readiness checks and the read-only table cache run on one
                ' serializable transaction.
                Using tx As SqlTransaction = cn.BeginTransaction(IsolationLevel.Serializable)
                    ' The seed key is read inside the transaction before the cache opens and is
                    ' handed to BeginReadOnlyTableCache.
                    Dim seedKey As String = SilaPermissionEvaluator.ScopeSeedKey(cn, tx)
                    SilaPermissionPriorPolicyStore.BeginReadOnlyTableCache(tx, seedKey)
                    ' Stays Nothing on any early return or exception, so EndReadOnlyTableCache
                    ' receives the seed key only when both checks pass.
                    Dim publishKey As String = Nothing
                    Try
                        If Not HasRequiredSchema(cn, tx) Then
                            NotifyStaleSchema(actualConnection)
                            Return "بنية الصلاحيات تحتاج تحديثًا من مسار ترقية سيلا. لم يُحفظ شيء."
                        End If
                        ' This call omits the group number that EnsureSchema passes.
                        Dim priorReason As String = SilaPermissionPriorPolicyStore.VerifyReadOnly(cn, tx)
                        If priorReason <> String.Empty Then
                            NotifyStaleSchema(actualConnection)
                            Return "بنية التوافق التاريخي للصلاحيات غير جاهزة: " & priorReason & ". لم يُحفظ شيء."
                        End If
                        publishKey = seedKey
                    Finally
                        ' Finally also runs on the Returns inside the Try, so the cache is always
                        ' closed.
                        SilaPermissionPriorPolicyStore.EndReadOnlyTableCache(tx, publishKey)
                    End Try
                    ' Reached only when both checks pass; the early Returns leave the Using block,
                    ' whose disposal of the uncommitted transaction rolls it back.
                    tx.Commit()
                End Using
            End Using
            Return String.Empty
        Catch ex As SqlException
            Return "تعذرت قراءة بنية الصلاحيات (" & ex.Number.ToString(CultureInfo.InvariantCulture) & "). لم يُحفظ شيء."
        Catch
            Return "تعذرت قراءة بنية الصلاحيات. لم يُحفظ شيء."
        End Try
    End Function

    ''' <summary>
    ''' Exceptions from the host's notifier are swallowed so alert code cannot change the reason
    ''' returned to the caller.
    ''' </summary>
    Private Shared Sub NotifyStaleSchema(ByVal connectionString As String)
        Try
            ' Reading the property into a local once means a concurrent reset to Nothing between
            ' the test and the call cannot cause a null call.
            Dim notifier As Action(Of String) = SchemaStaleNotifier
            If notifier IsNot Nothing Then notifier(connectionString)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when the schema is not ready or on any error; otherwise True unless the
    ''' version-2 migration notes contain "[LegacyUI]".
    ''' </summary>
    Public Shared Function UseV2SecurityScreen(Optional ByVal connectionString As String = Nothing) As Boolean
        Dim connection As String = ResolveConnectionString(connectionString)
        ' Goes through the session cache, so the query below can rely on TblSecurityMigrationState
        ' existing.
        If EnsureSchemaForSession(connection) <> String.Empty Then Return False
        Try
            Using cn As New SqlConnection(connection)
                cn.Open()
                ' ISNULL turns a null Notes value into an empty string.
                Using command As New SqlCommand("SELECT TOP(1) ISNULL(Notes,N'') FROM dbo.TblSecurityMigrationState WHERE MigrationVersion=@version", cn)
                    command.Parameters.AddWithValue("@version", CurrentSchemaVersion)
                    ' A missing row gives Nothing, which Convert.ToString turns into an empty
                    ' string, so the result is True. Notes "x [legacyui]" give False because the
                    ' search ignores case.
                    Return Convert.ToString(command.ExecuteScalar()).IndexOf("[LegacyUI]", StringComparison.OrdinalIgnoreCase) < 0
                End Using
            End Using
        Catch
            ' Any failure to read the notes falls back to False.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Every statement is guarded by an existence test, so the script can run again on a database
    ''' that already has some or all of these objects. The last three add ProfileReady,
    ''' ProfileVersion and LegacyCompat when missing, giving older TblSecurityDataScope tables the
    ''' same columns; NOT NULL with DEFAULT(0) fills existing rows with 0.
    ''' </summary>
    Private Shared Function BuildSchemaSql() As String
        Return String.Join(Environment.NewLine, {
            "IF OBJECT_ID(N'dbo.TblWorkspaceGroupShortcut',N'U') IS NULL CREATE TABLE dbo.TblWorkspaceGroupShortcut(GroupNo bigint NOT NULL,SourceCommandName nvarchar(128) NOT NULL,ModuleKey nvarchar(128) NOT NULL,DocumentType int NOT NULL,DisplayOrder int NOT NULL,CONSTRAINT PK_TblWorkspaceGroupShortcut PRIMARY KEY(GroupNo,SourceCommandName));",
            "IF OBJECT_ID(N'dbo.TblSecurityPermission',N'U') IS NULL CREATE TABLE dbo.TblSecurityPermission(GroupNo bigint NOT NULL,PermissionKey nvarchar(180) NOT NULL,IsAllowed bit NOT NULL CONSTRAINT DF_TblSecurityPermission_IsAllowed DEFAULT(1),UpdatedAt datetime2(7) NOT NULL CONSTRAINT DF_TblSecurityPermission_UpdatedAt DEFAULT(SYSUTCDATETIME()),UpdatedBy bigint NOT NULL CONSTRAINT DF_TblSecurityPermission_UpdatedBy DEFAULT(0),CONSTRAINT PK_TblSecurityPermission PRIMARY KEY(GroupNo,PermissionKey));",
            "IF OBJECT_ID(N'dbo.TblUserSecurityRole',N'U') IS NULL CREATE TABLE dbo.TblUserSecurityRole(UserNo bigint NOT NULL,GroupNo bigint NOT NULL,IsPrimary bit NOT NULL CONSTRAINT DF_TblUserSecurityRole_IsPrimary DEFAULT(0),AssignedAt datetime2(7) NOT NULL CONSTRAINT DF_TblUserSecurityRole_AssignedAt DEFAULT(SYSUTCDATETIME()),AssignedBy bigint NOT NULL CONSTRAINT DF_TblUserSecurityRole_AssignedBy DEFAULT(0),CONSTRAINT PK_TblUserSecurityRole PRIMARY KEY(UserNo,GroupNo));",
            "IF OBJECT_ID(N'dbo.TblUserPermissionOverride',N'U') IS NULL CREATE TABLE dbo.TblUserPermissionOverride(UserNo bigint NOT NULL,PermissionKey nvarchar(180) NOT NULL,Effect smallint NOT NULL,UpdatedAt datetime2(7) NOT NULL CONSTRAINT DF_TblUserPermissionOverride_UpdatedAt DEFAULT(SYSUTCDATETIME()),UpdatedBy bigint NOT NULL CONSTRAINT DF_TblUserPermissionOverride_UpdatedBy DEFAULT(0),CONSTRAINT PK_TblUserPermissionOverride PRIMARY KEY(UserNo,PermissionKey),CONSTRAINT CK_TblUserPermissionOverride_Effect CHECK(Effect IN(-1,1)));",
            "IF OBJECT_ID(N'dbo.TblSecurityDataScope',N'U') IS NULL CREATE TABLE dbo.TblSecurityDataScope(PrincipalType tinyint NOT NULL,PrincipalID bigint NOT NULL,ResourceKey nvarchar(180) NOT NULL,ScopeMode tinyint NOT NULL,UpdatedAt datetime2(7) NOT NULL CONSTRAINT DF_TblSecurityDataScope_UpdatedAt DEFAULT(SYSUTCDATETIME()),UpdatedBy bigint NOT NULL CONSTRAINT DF_TblSecurityDataScope_UpdatedBy DEFAULT(0),CONSTRAINT PK_TblSecurityDataScope PRIMARY KEY(PrincipalType,PrincipalID,ResourceKey),CONSTRAINT CK_TblSecurityDataScope_PrincipalType CHECK(PrincipalType IN(1,2)),CONSTRAINT CK_TblSecurityDataScope_Mode CHECK(ScopeMode IN(1,2,3)));",
            "IF OBJECT_ID(N'dbo.TblSecurityMigrationState',N'U') IS NULL CREATE TABLE dbo.TblSecurityMigrationState(MigrationVersion int NOT NULL CONSTRAINT PK_TblSecurityMigrationState PRIMARY KEY,AppliedAt datetime2(7) NOT NULL,AppliedBy bigint NOT NULL,Notes nvarchar(1000) NULL);",
            "IF OBJECT_ID(N'dbo.TblSecurityAudit',N'U') IS NULL CREATE TABLE dbo.TblSecurityAudit(AuditID bigint IDENTITY(1,1) NOT NULL CONSTRAINT PK_TblSecurityAudit PRIMARY KEY,ActorUserNo bigint NOT NULL,TargetType nvarchar(30) NOT NULL,TargetID bigint NOT NULL,PermissionKey nvarchar(180) NULL,OldValue nvarchar(100) NULL,NewValue nvarchar(100) NULL,ActionName nvarchar(50) NOT NULL,CreatedAt datetime2(7) NOT NULL CONSTRAINT DF_TblSecurityAudit_CreatedAt DEFAULT(SYSUTCDATETIME()));",
            "IF NOT EXISTS(SELECT 1 FROM sys.indexes WHERE object_id=OBJECT_ID(N'dbo.TblSecurityPermission') AND name=N'IX_TblSecurityPermission_Key') CREATE INDEX IX_TblSecurityPermission_Key ON dbo.TblSecurityPermission(PermissionKey,GroupNo) INCLUDE(IsAllowed);",
            "IF NOT EXISTS(SELECT 1 FROM sys.indexes WHERE object_id=OBJECT_ID(N'dbo.TblUserSecurityRole') AND name=N'IX_TblUserSecurityRole_Group') CREATE INDEX IX_TblUserSecurityRole_Group ON dbo.TblUserSecurityRole(GroupNo,UserNo);",
            "IF NOT EXISTS(SELECT 1 FROM sys.indexes WHERE object_id=OBJECT_ID(N'dbo.TblUserPermissionOverride') AND name=N'IX_TblUserPermissionOverride_Key') CREATE INDEX IX_TblUserPermissionOverride_Key ON dbo.TblUserPermissionOverride(PermissionKey,UserNo) INCLUDE(Effect);",
            "IF OBJECT_ID(N'dbo.TblSecurityDataScope',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblSecurityDataScope',N'ProfileReady') IS NULL ALTER TABLE dbo.TblSecurityDataScope ADD ProfileReady bit NOT NULL CONSTRAINT DF_TblSecurityDataScope_ProfileReady DEFAULT(0);",
            "IF OBJECT_ID(N'dbo.TblSecurityDataScope',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblSecurityDataScope',N'ProfileVersion') IS NULL ALTER TABLE dbo.TblSecurityDataScope ADD ProfileVersion int NOT NULL CONSTRAINT DF_TblSecurityDataScope_ProfileVersion DEFAULT(0);",
            "IF OBJECT_ID(N'dbo.TblSecurityDataScope',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblSecurityDataScope',N'LegacyCompat') IS NULL ALTER TABLE dbo.TblSecurityDataScope ADD LegacyCompat nvarchar(256) NULL;"
        })
    End Function

    ''' <summary>
    ''' Two stages, each gated by a migration row: if version 2 is recorded nothing runs; if version
    ''' 1 is missing, users, grants and data scopes are mirrored from legacy tables and version 1 is
    ''' recorded; version 2 is then written with the version 1 notes carried over.
    ''' </summary>
    Private Shared Sub MigrateLegacyData(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction)
        If ScalarInt(connection,
                     transaction,
                     "SELECT COUNT(*) FROM dbo.TblSecurityMigrationState WHERE MigrationVersion=@version",
                     "@version",
                     CurrentSchemaVersion) > 0 Then Return

        ' The legacy mirror is skipped when version 1 already exists, so only the version 2 row is
        ' added in that case.
        If ScalarInt(connection,
                     transaction,
                     "SELECT COUNT(*) FROM dbo.TblSecurityMigrationState WHERE MigrationVersion=@version",
                     "@version",
                     PriorSchemaVersion) = 0 Then
            ' Each user with GroupNo above 0 becomes a primary member of that group; NOT EXISTS
            ' keeps a repeat run from hitting the primary key.
            Execute(connection, transaction,
                    "IF OBJECT_ID(N'dbo.TblUser',N'U') IS NOT NULL INSERT dbo.TblUserSecurityRole(UserNo,GroupNo,IsPrimary,AssignedBy) " &
                    "SELECT u.UserNo,u.GroupNo,1,0 FROM dbo.TblUser u WHERE ISNULL(u.GroupNo,0)>0 AND NOT EXISTS(SELECT 1 FROM dbo.TblUserSecurityRole r WHERE r.UserNo=u.UserNo AND r.GroupNo=u.GroupNo);")

            ' The whole legacy table is loaded with SELECT * so LegacyAllowed can test any column
            ' by name.
            Dim legacy As New DataTable
            Using command As New SqlCommand("SELECT * FROM dbo.TblSecurity", connection, transaction)
                Using adapter As New SqlDataAdapter(command)
                    adapter.Fill(legacy)
                End Using
            End Using

            For Each row As DataRow In legacy.Rows
                ' Rows with a null or non-positive GroupNo are skipped.
                Dim groupNo As Long = Convert.ToInt64(If(IsDBNull(row("GroupNo")), 0, row("GroupNo")), CultureInfo.InvariantCulture)
                If groupNo <= 0 Then Continue For

                ' Containers are included only when they name legacy fields; defaultAllowed False
                ' means a definition none of whose fields exist is not granted.
                For Each definition As VelratoPermissionDefinition In SilaPermissionCatalog.All.Where(Function(item) Not item.IsContainer OrElse item.LegacyFields.Length > 0)
                    If LegacyAllowed(row, definition, defaultAllowed:=False) Then InsertGrant(connection, transaction, groupNo, definition.PermissionKey, 0)
                Next

                ' A missing ShowAllDocument column defaults to All; a value of 0 or NULL gives
                ' Own, since ReadLegacyBoolean returns False for NULL.
                Dim scope As SilaPermissionDataScope = If(ReadLegacyBoolean(row, "ShowAllDocument", defaultAllowed:=True),
                                                          SilaPermissionDataScope.All,
                                                          SilaPermissionDataScope.Own)
                ' One scope row per distinct resource key among View actions, with principal type
                ' 1 and the group number as principal.
                For Each resourceKey As String In SilaPermissionCatalog.All.
                    Where(Function(item) String.Equals(item.ActionName, "View", StringComparison.OrdinalIgnoreCase)).
                    Select(Function(item) item.ResourceKey).
                    Distinct(StringComparer.OrdinalIgnoreCase)
                    InsertScope(connection, transaction, 1, groupNo, resourceKey, scope, 0)
                Next
            Next

            Using command As New SqlCommand("INSERT dbo.TblSecurityMigrationState(MigrationVersion,AppliedAt,AppliedBy,Notes) VALUES(@version,SYSUTCDATETIME(),0,N'[ShadowOnly] Legacy TblSecurity mirrored without destructive changes')", connection, transaction)
                command.Parameters.AddWithValue("@version", PriorSchemaVersion)
                command.ExecuteNonQuery()
            End Using
        End If

        ' Reads the version 1 notes, either just inserted or from an earlier run; a missing row
        ' reads as an empty string.
        Dim existingNotes As String
        Using command As New SqlCommand("SELECT TOP(1) ISNULL(Notes,N'') FROM dbo.TblSecurityMigrationState WHERE MigrationVersion=@version", connection, transaction)
            command.Parameters.AddWithValue("@version", PriorSchemaVersion)
            existingNotes = Convert.ToString(command.ExecuteScalar())
        End Using
        Using command As New SqlCommand("INSERT dbo.TblSecurityMigrationState(MigrationVersion,AppliedAt,AppliedBy,Notes) VALUES(@version,SYSUTCDATETIME(),0,@notes)", connection, transaction)
            command.Parameters.AddWithValue("@version", CurrentSchemaVersion)
            ' The text is appended with no separator, e.g. "...destructive
            ' changes[ProfileMetadata] role/resource readiness v2; company mode preserved".
            command.Parameters.AddWithValue("@notes", existingNotes & "[ProfileMetadata] role/resource readiness v2; company mode preserved")
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Applies the AddedCatalogKeys rows, then a fixed list of bridge versions; each step is
    ''' skipped when its migration row already exists.
    ''' </summary>
    Private Shared Sub BackfillAddedCatalogKeys(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction)
        For index As Integer = 0 To AddedCatalogKeys.GetUpperBound(0)
            Dim version As Integer = Integer.Parse(AddedCatalogKeys(index, 0), CultureInfo.InvariantCulture)
            Dim permissionKey As String = AddedCatalogKeys(index, 1)
            Dim legacyField As String = AddedCatalogKeys(index, 2)

            If ScalarInt(connection, transaction,
                         "SELECT COUNT(*) FROM dbo.TblSecurityMigrationState WHERE MigrationVersion=@version",
                         "@version",
                         version) > 0 Then Continue For

            ' COL_LENGTH is NULL when the column or TblSecurity itself is missing; the version is
            ' still recorded below, so a column added later is not picked up by that version.
            If ScalarInt(connection, transaction,
                         "SELECT CASE WHEN COL_LENGTH(N'dbo.TblSecurity',@column) IS NULL THEN 0 ELSE 1 END",
                         "@column",
                         legacyField) = 1 Then
                ' Column names cannot be parameters, so the name is bracket-quoted with closing
                ' brackets doubled, e.g. A]B becomes [A]]B].
                Dim safeField As String = "[" & legacyField.Replace("]", "]]") & "]"
                ' Unlike the bridge and late backfills, this compares the column directly, without
                ' converting to decimal.
                Using command As New SqlCommand("INSERT dbo.TblSecurityPermission(GroupNo,PermissionKey,IsAllowed,UpdatedBy) " &
                                                "SELECT s.GroupNo,@key,1,0 FROM dbo.TblSecurity s " &
                                                "WHERE ISNULL(s.GroupNo,0)>0 AND ISNULL(s." & safeField & ",0)<>0 " &
                                                "AND NOT EXISTS(SELECT 1 FROM dbo.TblSecurityPermission p WHERE p.GroupNo=s.GroupNo AND p.PermissionKey=@key)",
                                                connection, transaction)
                    command.Parameters.AddWithValue("@key", permissionKey)
                    command.ExecuteNonQuery()
                End Using
            End If
            Using command As New SqlCommand("INSERT dbo.TblSecurityMigrationState(MigrationVersion,AppliedAt,AppliedBy,Notes) VALUES(@version,SYSUTCDATETIME(),0,@notes)", connection, transaction)
                command.Parameters.AddWithValue("@version", version)
                command.Parameters.AddWithValue("@notes", "[CatalogBackfill] " & permissionKey & " <- " & legacyField)
                command.ExecuteNonQuery()
            End Using
        Next

        ' Versions 1002 and 1021 run unconditionally; each other version runs only when its marker
        ' column exists. A skipped version writes no migration row, so it is tried again on a
        ' later run once the column appears. 1005 and 1009 share the BarProjectHaraka marker, and
        ' 1007 and 1010 share BarBranchReports.
        BackfillLegacyBridgeKeys(connection, transaction, 1002)
        If ScalarInt(connection, transaction, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblSecurity',N'BarProject') IS NULL THEN 0 ELSE 1 END") = 1 Then
            BackfillLegacyBridgeKeys(connection, transaction, 1003)
        End If
        If ScalarInt(connection, transaction, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblSecurity',N'BarProjectHaraka') IS NULL THEN 0 ELSE 1 END") = 1 Then
            BackfillLegacyBridgeKeys(connection, transaction, 1005)
        End If
        If ScalarInt(connection, transaction, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblSecurity',N'BarBranchReports') IS NULL THEN 0 ELSE 1 END") = 1 Then
            BackfillLegacyBridgeKeys(connection, transaction, 1007)
        End If
        If ScalarInt(connection, transaction, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblSecurity',N'BarSubLedger') IS NULL THEN 0 ELSE 1 END") = 1 Then
            BackfillLegacyBridgeKeys(connection, transaction, 1004)
        End If
        If ScalarInt(connection, transaction, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblSecurity',N'BarParty') IS NULL THEN 0 ELSE 1 END") = 1 Then
            BackfillLegacyBridgeKeys(connection, transaction, 1006)
        End If
        If ScalarInt(connection, transaction, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblSecurity',N'BarProjectHaraka') IS NULL THEN 0 ELSE 1 END") = 1 Then
            BackfillLegacyBridgeKeys(connection, transaction, 1009)
        End If
        If ScalarInt(connection, transaction, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblSecurity',N'BarBranchReports') IS NULL THEN 0 ELSE 1 END") = 1 Then
            BackfillLegacyBridgeKeys(connection, transaction, 1010)
        End If
        If ScalarInt(connection, transaction, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblSecurity',N'BarHospitalAmalya') IS NULL THEN 0 ELSE 1 END") = 1 Then
            BackfillLegacyBridgeKeys(connection, transaction, 1016)
        End If
        If ScalarInt(connection, transaction, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblSecurity',N'RibbonPageGroup_HospitalInpatientReport') IS NULL THEN 0 ELSE 1 END") = 1 Then
            BackfillLegacyBridgeKeys(connection, transaction, 1019)
        End If
        If ScalarInt(connection, transaction, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblSecurity',N'AllowLockDocument') IS NULL THEN 0 ELSE 1 END") = 1 Then
            BackfillLegacyBridgeKeys(connection, transaction, 1020)
        End If
        BackfillLegacyBridgeKeys(connection, transaction, 1021)
        If ScalarInt(connection, transaction, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblSecurity',N'BarProjectVariance') IS NULL THEN 0 ELSE 1 END") = 1 Then
            BackfillLegacyBridgeKeys(connection, transaction, 1022)
        End If
        If ScalarInt(connection, transaction, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblSecurity',N'BarSilaAi') IS NULL THEN 0 ELSE 1 END") = 1 Then
            BackfillLegacyBridgeKeys(connection, transaction, 1023)
        End If
        If ScalarInt(connection, transaction, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblSecurity',N'AllowWebSyncManage') IS NULL THEN 0 ELSE 1 END") = 1 Then
            BackfillLegacyBridgeKeys(connection, transaction, 1024)
        End If
        If ScalarInt(connection, transaction, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblSecurity',N'BarAccountTransactions') IS NULL THEN 0 ELSE 1 END") = 1 Then
            BackfillLegacyBridgeKeys(connection, transaction, 1025)
        End If
        If ScalarInt(connection, transaction, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblSecurity',N'BarCRM') IS NULL THEN 0 ELSE 1 END") = 1 Then
            BackfillLegacyBridgeKeys(connection, transaction, 1045)
        End If
    End Sub

    ''' <summary>
    ''' Grants each catalog key of the given backfill version whose single legacy column is set,
    ''' then records the version with the number of rows inserted.
    ''' </summary>
    Private Shared Sub BackfillLegacyBridgeKeys(ByVal connection As SqlConnection,
                                                ByVal transaction As SqlTransaction,
                                                ByVal version As Integer)
        If ScalarInt(connection,
                     transaction,
                     "SELECT COUNT(*) FROM dbo.TblSecurityMigrationState WHERE MigrationVersion=@version",
                     "@version",
                     version) > 0 Then Return

        ' Column names are read once and matched ignoring case; if TblSecurity is missing no names
        ' come back, every definition is skipped and the version is recorded with granted=0.
        Dim columns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using command As New SqlCommand("SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblSecurity')", connection, transaction)
            Using reader As SqlDataReader = command.ExecuteReader()
                Do While reader.Read()
                    columns.Add(Convert.ToString(reader(0)))
                Loop
            End Using
        End Using

        Dim granted As Integer = 0
        ' Definitions with several legacy fields are left out here.
        For Each definition As VelratoPermissionDefinition In SilaPermissionCatalog.All.
            Where(Function(item) item.BackfillVersion = version AndAlso item.LegacyFields.Length = 1)
            Dim legacyField As String = definition.LegacyFields(0)
            If Not columns.Contains(legacyField) Then Continue For
            Dim safeField As String = "[" & legacyField.Replace("]", "]]") & "]"
            Using command As New SqlCommand("INSERT dbo.TblSecurityPermission(GroupNo,PermissionKey,IsAllowed,UpdatedBy) " &
                                            "SELECT s.GroupNo,@key,1,0 FROM dbo.TblSecurity s " &
                                            "WHERE ISNULL(s.GroupNo,0)>0 AND ISNULL(CONVERT(decimal(19,4),s." & safeField & "),0)<>0 " &
                                            "AND NOT EXISTS(SELECT 1 FROM dbo.TblSecurityPermission p WHERE p.GroupNo=s.GroupNo AND p.PermissionKey=@key)",
                                            connection, transaction)
                command.Parameters.AddWithValue("@key", definition.PermissionKey)
                ' ExecuteNonQuery returns the rows inserted; two definitions inserting 3 and 0
                ' rows produce the note "granted=3".
                granted += command.ExecuteNonQuery()
            End Using
        Next

        Using command As New SqlCommand("INSERT dbo.TblSecurityMigrationState(MigrationVersion,AppliedAt,AppliedBy,Notes) " &
                                        "VALUES(@version,SYSUTCDATETIME(),0,@notes)", connection, transaction)
            command.Parameters.AddWithValue("@version", version)
            command.Parameters.AddWithValue("@notes", "[CatalogBackfill] legacy bridge keys granted=" & granted.ToString(CultureInfo.InvariantCulture))
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Grants each catalog key that names a seed source key to every group already allowed
    ''' that source key, once per migration version. Returns the number of rows granted,
    ''' 0 when the version was already applied and -1 when the permission table is missing.
    ''' </summary>
    Friend Shared Function BackfillSeededActionKeys(ByVal connection As SqlConnection,
                                                    ByVal transaction As SqlTransaction,
                                                    ByVal version As Integer) As Integer
        ' A return of 0 can mean either that the version was already applied or that nothing
        ' matched.
        If ScalarInt(connection,
                     transaction,
                     "SELECT COUNT(*) FROM dbo.TblSecurityMigrationState WHERE MigrationVersion=@version",
                     "@version",
                     version) > 0 Then Return 0

        ' Returns -1 without recording the version, so a later call tries again.
        If ScalarInt(connection, transaction,
                     "SELECT CASE WHEN OBJECT_ID(N'dbo.TblSecurityPermission',N'U') IS NULL THEN 0 ELSE 1 END") = 0 Then Return -1

        Dim granted As Integer = 0
        ' Definitions are processed in catalog order within one transaction, so a key granted
        ' earlier in this loop is already visible as a source to later definitions.
        For Each definition As VelratoPermissionDefinition In SilaPermissionCatalog.All.
            Where(Function(item) Not String.IsNullOrEmpty(item.SeedFromKey) AndAlso item.BackfillVersion = 0)
            Using command As New SqlCommand("INSERT dbo.TblSecurityPermission(GroupNo,PermissionKey,IsAllowed,UpdatedBy) " &
                                            "SELECT p.GroupNo,@key,1,0 FROM dbo.TblSecurityPermission p " &
                                            "WHERE p.PermissionKey=@source AND p.IsAllowed=1 AND ISNULL(p.GroupNo,0)>0 " &
                                            "AND NOT EXISTS(SELECT 1 FROM dbo.TblSecurityPermission q WHERE q.GroupNo=p.GroupNo AND q.PermissionKey=@key)",
                                            connection, transaction)
                command.Parameters.AddWithValue("@key", definition.PermissionKey)
                command.Parameters.AddWithValue("@source", definition.SeedFromKey)
                granted += command.ExecuteNonQuery()
            End Using
        Next

        ' The version is recorded even when no rows were inserted, so it is not retried.
        Using command As New SqlCommand("INSERT dbo.TblSecurityMigrationState(MigrationVersion,AppliedAt,AppliedBy,Notes) " &
                                        "VALUES(@version,SYSUTCDATETIME(),0,@notes)", connection, transaction)
            command.Parameters.AddWithValue("@version", version)
            command.Parameters.AddWithValue("@notes",
                                            "[CatalogBackfill] state-aware action keys seeded from edit/lock rows=" &
                                            granted.ToString(CultureInfo.InvariantCulture))
            command.ExecuteNonQuery()
        End Using
        Return granted
    End Function

    ''' <summary>
    ''' Grants late catalog keys (backfill version 1024 and above, one legacy field each) to groups
    ''' whose legacy TblSecurity column is set and that already hold permission rows. Each version
    ''' runs once, and only when all legacy columns of that version exist.
    ''' </summary>
    Friend Shared Function BackfillLateBridgeKeys(ByVal connection As SqlConnection,
                                                  ByVal transaction As SqlTransaction) As Integer
        ' Returns -1 and records nothing when either table is missing.
        If ScalarInt(connection, transaction,
                     "SELECT CASE WHEN OBJECT_ID(N'dbo.TblSecurityPermission',N'U') IS NULL OR OBJECT_ID(N'dbo.TblSecurity',N'U') IS NULL THEN 0 ELSE 1 END") = 0 Then Return -1

        Dim columns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using command As New SqlCommand("SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblSecurity')", connection, transaction)
            Using reader As SqlDataReader = command.ExecuteReader()
                Do While reader.Read()
                    columns.Add(Convert.ToString(reader(0), CultureInfo.InvariantCulture))
                Loop
            End Using
        End Using

        ' Versions 1024, 1025 and 1045 are also reachable through BackfillAddedCatalogKeys;
        ' whichever routine runs first writes the migration row and the other then skips that
        ' version.
        Dim lateDefinitions As List(Of VelratoPermissionDefinition) = SilaPermissionCatalog.All.
            Where(Function(item) item.BackfillVersion >= 1024 AndAlso
                                  String.IsNullOrEmpty(item.SeedFromKey) AndAlso
                                  item.LegacyFields.Length = 1).
            ToList()
        Dim granted As Integer = 0
        ' Versions are applied in ascending order; the ToList snapshot fixes the set before any
        ' inserts.
        For Each version As Integer In lateDefinitions.Select(Function(item) item.BackfillVersion).Distinct().OrderBy(Function(item) item).ToList()
            ' The lambdas below capture this per-version local.
            Dim migrationVersion As Integer = version
            If ScalarInt(connection, transaction,
                         "SELECT COUNT(*) FROM dbo.TblSecurityMigrationState WHERE MigrationVersion=@version",
                         "@version",
                         migrationVersion) > 0 Then Continue For

            Dim definitions As List(Of VelratoPermissionDefinition) = lateDefinitions.
                Where(Function(item) item.BackfillVersion = migrationVersion).
                ToList()
            ' A version with any missing column writes no migration row, so it is retried on a
            ' later call once the columns exist.
            If definitions.Any(Function(item) Not columns.Contains(item.LegacyFields(0))) Then Continue For

            Dim phaseGranted As Integer = 0
            For Each definition As VelratoPermissionDefinition In definitions
                Dim legacyField As String = definition.LegacyFields(0)
                Dim safeField As String = "[" & legacyField.Replace("]", "]]") & "]"
                ' The EXISTS clause limits grants to groups that already hold at least one
                ' permission row; groups with none get nothing.
                Using command As New SqlCommand("INSERT dbo.TblSecurityPermission(GroupNo,PermissionKey,IsAllowed,UpdatedBy) " &
                                                "SELECT s.GroupNo,@key,1,0 FROM dbo.TblSecurity s " &
                                                "WHERE ISNULL(s.GroupNo,0)>0 " &
                                                "AND ISNULL(CONVERT(decimal(19,4),s." & safeField & "),0)<>0 " &
                                                "AND EXISTS(SELECT 1 FROM dbo.TblSecurityPermission g " &
                                                "WHERE g.GroupNo=s.GroupNo) " &
                                                "AND NOT EXISTS(SELECT 1 FROM dbo.TblSecurityPermission p " &
                                                "WHERE p.GroupNo=s.GroupNo AND p.PermissionKey=@key)",
                                                connection, transaction)
                    command.Parameters.AddWithValue("@key", definition.PermissionKey)
                    phaseGranted += command.ExecuteNonQuery()
                End Using
            Next

            Using command As New SqlCommand("INSERT dbo.TblSecurityMigrationState(MigrationVersion,AppliedAt,AppliedBy,Notes) " &
                                            "VALUES(@version,SYSUTCDATETIME(),0,@notes)", connection, transaction)
                command.Parameters.AddWithValue("@version", migrationVersion)
                command.Parameters.AddWithValue("@notes",
                                                "[CatalogBackfill] late bridge keys granted=" &
                                                phaseGranted.ToString(CultureInfo.InvariantCulture))
                command.ExecuteNonQuery()
            End Using
            granted += phaseGranted
        Next

        ' Total inserted across the versions applied in this call; 0 when every version was
        ' already recorded or skipped.
        Return granted
    End Function

    ''' <summary>
    ''' Fields not present in the row's table are dropped first. With fields {A,B} where only A
    ''' exists and holds 0, the Any rule gives False; when none exist the default is returned.
    ''' </summary>
    Friend Shared Function LegacyAllowed(ByVal row As DataRow,
                                         ByVal definition As VelratoPermissionDefinition,
                                         ByVal defaultAllowed As Boolean) As Boolean
        If definition Is Nothing OrElse definition.LegacyFields Is Nothing OrElse definition.LegacyFields.Length = 0 Then Return defaultAllowed
        Dim fields As String() = definition.LegacyFields.
            Where(Function(field) row.Table.Columns.Contains(field)).
            ToArray()
        If fields.Length = 0 Then Return defaultAllowed
        ' Since the fields are already filtered to existing columns, defaultAllowed no longer
        ' applies inside the All or Any; NULL counts as not allowed.
        If definition.LegacyAllRequired Then Return fields.All(Function(field) ReadLegacyBoolean(row, field, defaultAllowed))
        Return fields.Any(Function(field) ReadLegacyBoolean(row, field, defaultAllowed))
    End Function

    ''' <summary>
    ''' A missing column returns the default, NULL always returns False, and any other value is
    ''' converted to decimal with invariant culture and tested against zero, so True, 1 and "0.5"
    ''' all count as allowed.
    ''' </summary>
    Friend Shared Function ReadLegacyBoolean(ByVal row As DataRow, ByVal fieldName As String, ByVal defaultAllowed As Boolean) As Boolean
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(fieldName) Then Return defaultAllowed
        If IsDBNull(row(fieldName)) Then Return False
        Return Convert.ToDecimal(row(fieldName), CultureInfo.InvariantCulture) <> 0D
    End Function

    Private Shared Sub InsertGrant(ByVal connection As SqlConnection,
                                   ByVal transaction As SqlTransaction,
                                   ByVal groupNo As Long,
                                   ByVal permissionKey As String,
                                   ByVal actor As Long)
        ' An existing row is left untouched, including one with IsAllowed=0, so a rerun never
        ' duplicates or re-enables a grant.
        Using command As New SqlCommand("IF NOT EXISTS(SELECT 1 FROM dbo.TblSecurityPermission WHERE GroupNo=@group AND PermissionKey=@key) INSERT dbo.TblSecurityPermission(GroupNo,PermissionKey,IsAllowed,UpdatedBy) VALUES(@group,@key,1,@actor)", connection, transaction)
            command.Parameters.AddWithValue("@group", groupNo)
            command.Parameters.AddWithValue("@key", permissionKey)
            command.Parameters.AddWithValue("@actor", actor)
            command.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Sub InsertScope(ByVal connection As SqlConnection,
                                   ByVal transaction As SqlTransaction,
                                   ByVal principalType As Integer,
                                   ByVal principalID As Long,
                                   ByVal resourceKey As String,
                                   ByVal scope As SilaPermissionDataScope,
                                   ByVal actor As Long)
        ' Throws before any SQL when the policy rejects the resource key.
        SilaPermissionPriorPolicy.RequireOrdinaryResource(resourceKey)
        ' As with grants, an existing scope row for the same principal and resource is kept as it
        ' is.
        Using command As New SqlCommand("IF NOT EXISTS(SELECT 1 FROM dbo.TblSecurityDataScope WHERE PrincipalType=@type AND PrincipalID=@id AND ResourceKey=@key) INSERT dbo.TblSecurityDataScope(PrincipalType,PrincipalID,ResourceKey,ScopeMode,UpdatedBy) VALUES(@type,@id,@key,@scope,@actor)", connection, transaction)
            command.Parameters.AddWithValue("@type", principalType)
            command.Parameters.AddWithValue("@id", principalID)
            command.Parameters.AddWithValue("@key", resourceKey)
            ' The enum is stored as its integer value; the table's CHECK constraint accepts only
            ' 1, 2 and 3.
            command.Parameters.AddWithValue("@scope", CInt(scope))
            command.Parameters.AddWithValue("@actor", actor)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Used for the DDL scripts; the 120-second timeout applies only here, other commands keep the
    ''' default.
    ''' </summary>
    Private Shared Sub Execute(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal sql As String)
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 120
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Returns 0 when the query yields no row, since Convert.ToInt32 maps Nothing to 0.
    ''' </summary>
    Private Shared Function ScalarInt(ByVal connection As SqlConnection,
                                      ByVal transaction As SqlTransaction,
                                      ByVal sql As String,
                                      Optional ByVal parameterName As String = Nothing,
                                      Optional ByVal value As Object = Nothing) As Integer
        Using command As New SqlCommand(sql, connection, transaction)
            ' At most one parameter; queries without placeholders pass none.
            If parameterName IsNot Nothing Then command.Parameters.AddWithValue(parameterName, value)
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' An explicit value is trimmed and returned as is; otherwise the module's shared connection
    ''' string is used, and any exception while reading it yields an empty string, which callers
    ''' treat as an unresolved connection.
    ''' </summary>
    Friend Shared Function ResolveConnectionString(ByVal connectionString As String) As String
        If Not String.IsNullOrWhiteSpace(connectionString) Then Return connectionString.Trim()
        Try
            If TelvaBexModule.OBJ IsNot Nothing AndAlso TelvaBexModule.OBJ.SQLconn IsNot Nothing Then
                ' A null ConnectionString becomes an empty string before trimming.
                Return If(TelvaBexModule.OBJ.SQLconn.ConnectionString, String.Empty).Trim()
            End If
        Catch
        End Try
        Return String.Empty
    End Function

End Class
