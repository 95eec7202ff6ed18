Imports System.Globalization

Partial Public NotInheritable Class VelratoWorkspaceAuthorizationService

    ''' <summary>
    ''' The private constructor blocks instances, so all state below is shared by every caller in
    ''' the process.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' This lock guards the six cache fields that follow. The version counter is kept outside it
    ''' and is only touched through Interlocked.
    ''' </summary>
    Private Shared ReadOnly DataScopeSync As New Object
    ''' <summary>
    ''' Holds the last successfully read scope and the key it was read under. CaptureDataScope
    ''' reuses it only when the current key matches ordinally, and it returns a Clone() rather than
    ''' the stored instance.
    ''' </summary>
    Private Shared _cachedDataScope As SilaWorkspaceDataScope
    Private Shared _cachedDataScopeKey As String = String.Empty
    ''' <summary>
    ''' InvalidateDataScopeCache does not clear this scope. A later failed sheet read under the same
    ''' key can therefore fall back to it instead of handing out an empty sheet list.
    ''' </summary>
    Private Shared _lastGoodDataScope As SilaWorkspaceDataScope
    Private Shared _lastGoodDataScopeKey As String = String.Empty
    ''' <summary>
    ''' Together with its key and timestamp, this throttles retries. For five seconds after a failed
    ''' sheet read under a key, CaptureDataScope serves memory instead of querying again.
    ''' </summary>
    Private Shared _failedDataScope As SilaWorkspaceDataScope
    Private Shared _failedDataScopeKey As String = String.Empty
    Private Shared _failedDataScopeUtc As Date
    ''' <summary>
    ''' If a failure is recorded at time T, a call at T+4.9s is served from memory. A call at T+5s
    ''' goes back to the database.
    ''' </summary>
    Private Const FailedDataScopeRetrySeconds As Double = 5.0
    ''' <summary>
    ''' InvalidateDataScopeCache bumps this counter. CaptureDataScope compares it before and after
    ''' an uncached read so a scope read during an invalidation is not cached.
    ''' CurrentPermissionIdentity folds it into its string.
    ''' </summary>
    Private Shared _permissionPresentationVersion As Long

    ''' <summary>
    ''' The counter is incremented before the lock is taken, so a read already in flight sees a new
    ''' version and won't store its result. The cached and failed scopes are cleared, but the
    ''' last-good scope is kept.
    ''' </summary>
    Public Shared Sub InvalidateDataScopeCache()
        Threading.Interlocked.Increment(_permissionPresentationVersion)
        SyncLock DataScopeSync
            _cachedDataScopeKey = String.Empty
            _cachedDataScope = Nothing
            _failedDataScope = Nothing
        End SyncLock
    End Sub

    ''' <summary>
    ''' Interlocked.Read gives an atomic 64-bit read even in a 32-bit process.
    ''' </summary>
    Friend Shared ReadOnly Property PermissionPresentationVersion As Long
        Get
            Return Threading.Interlocked.Read(_permissionPresentationVersion)
        End Get
    End Property

    ''' <summary>
    ''' Yields the user's group numbers: the primary GroupNo from TblUser when it is positive, plus
    ''' every role GroupNo, with UNION removing duplicates. The invariant culture keeps the number
    ''' free of separators, so 1234 stays "1234".
    ''' </summary>
    Public Shared Function RoleGroupNumbersSql(userNo As Long) As String
        Dim uniqueUserSql = userNo.ToString(CultureInfo.InvariantCulture)
        Return "SELECT u.GroupNo FROM dbo.TblUser u WHERE u.UserNo=" & uniqueUserSql & " AND ISNULL(u.GroupNo,0)>0 " &
               "UNION SELECT r.GroupNo FROM dbo.TblUserSecurityRole r WHERE r.UserNo=" & uniqueUserSql
    End Function

    ''' <summary>
    ''' The evaluator is stored on the snapshot so that Refresh can re-run the same checks later.
    ''' </summary>
    Public Shared Function CreateSnapshot(moduleDefinition As VelratoWorkspaceModuleDefinition,
                                         permissionEvaluator As Func(Of String, Boolean)) As SilaWorkspaceAuthorizationSnapshot
        Dim profile = SilaWorkspaceDashboardPermissionProfile.FromModule(moduleDefinition)
        Return BuildSnapshot(moduleDefinition, profile, permissionEvaluator)
    End Function

    ''' <summary>
    ''' A null snapshot gives Nothing. Otherwise the snapshot is rebuilt from its stored module,
    ''' profile and evaluator, picking up the current data scope and command flags. The result is
    ''' also written back to the module's Authorization so later readers see it, while the old
    ''' snapshot object is left unchanged.
    ''' </summary>
    Public Shared Function Refresh(snapshot As SilaWorkspaceAuthorizationSnapshot) As SilaWorkspaceAuthorizationSnapshot
        If snapshot Is Nothing Then
            Return Nothing
        End If

        Dim refreshed = BuildSnapshot(snapshot.SourceModule,
                                      snapshot.Profile,
                                      snapshot.PermissionEvaluator)
        If snapshot.SourceModule IsNot Nothing Then
            snapshot.SourceModule.Authorization = refreshed
        End If
        Return refreshed
    End Function

    ''' <summary>
    ''' The order matters: the scope is captured first because the administrator check needs its
    ''' UserNo. Command lists come next, then ModuleAllowed, then dashboard and movement (which
    ''' depend on it), then amounts, and the denial reason last.
    ''' </summary>
    Private Shared Function BuildSnapshot(moduleDefinition As VelratoWorkspaceModuleDefinition,
                                          profile As SilaWorkspaceDashboardPermissionProfile,
                                          permissionEvaluator As Func(Of String, Boolean)) As SilaWorkspaceAuthorizationSnapshot
        Dim result = New SilaWorkspaceAuthorizationSnapshot With {
            .SourceModule = moduleDefinition,
            .PermissionEvaluator = permissionEvaluator
        }
        ' A null profile is replaced with a default one, so later reads of Profile members need no
        ' null checks.
        result.Profile = If(profile, New SilaWorkspaceDashboardPermissionProfile())
        result.ModuleKey = If(moduleDefinition?.Key, String.Empty)
        result.Scope = CaptureDataScope()
        result.IsAdministrator = SilaWorkspaceEffectiveAccessPolicy.IsAdministrator(result.Scope.UserNo)

        If moduleDefinition IsNot Nothing AndAlso moduleDefinition.Groups IsNot Nothing Then
            ' Commands from all groups are flattened, skipping null groups, groups whose Commands
            ' is null, and null commands.
            For Each candidate In moduleDefinition.Groups _
                .Where(Function(group) group IsNot Nothing AndAlso group.Commands IsNot Nothing) _
                .SelectMany(Function(group) group.Commands) _
                .Where(Function(command) command IsNot Nothing)

                ' The name comes from SourceItem when present, otherwise from Key, and blank names
                ' are ignored. An allowed but disabled command is added only to
                ' AllowedCommandNames.
                Dim commandName = If(candidate.SourceItem Is Nothing, candidate.Key, candidate.SourceItem.Name)
                If String.IsNullOrWhiteSpace(commandName) Then
                    Continue For
                End If
                If candidate.Allowed Then
                    result.AllowedCommandNames.Add(commandName)
                End If
                If candidate.Allowed AndAlso candidate.Enabled Then
                    result.EnabledCommandNames.Add(commandName)
                End If
            Next
        End If

        ' When the catalog gives a gate key, module access comes from the evaluator's display flag
        ' or the hospital page check. Otherwise access is inferred from having at least one
        ' allowed command. Both paths also require a module with commands.
        Dim permissionModuleKey = PermissionV2ModuleKey(result.ModuleKey)
        If permissionModuleKey <> String.Empty Then
            result.ModuleAllowed = moduleDefinition IsNot Nothing AndAlso
                moduleDefinition.HasCommands AndAlso
                (SilaPermissionEvaluator.Evaluate(permissionModuleKey, False).DisplayAllowed OrElse
                 HospitalMovementPageAllowed(result.ModuleKey))
        Else
            result.ModuleAllowed = moduleDefinition IsNot Nothing AndAlso
                moduleDefinition.HasCommands AndAlso
                result.AllowedCommandNames.Count > 0
        End If
        ' For module-permission-only profiles, the dashboard follows ModuleAllowed plus a verified
        ' dashboard, and movement is always False. Otherwise administrators skip the named checks,
        ' while others need one passing permission name for the dashboard and one passing movement
        ' name for movement. Movement can never be True without the dashboard.
        If result.Profile.UsesModulePermissionOnly Then
            result.CanViewDashboard = result.ModuleAllowed AndAlso result.Profile.HasVerifiedDashboard
            result.CanViewMovement = False
        Else
            result.CanViewDashboard = result.ModuleAllowed AndAlso result.Profile.HasVerifiedDashboard AndAlso
                (result.IsAdministrator OrElse AnyPermissionAllowed(result.Profile.PermissionCommandNames, permissionEvaluator))
            result.CanViewMovement = result.CanViewDashboard AndAlso
                (result.IsAdministrator OrElse AnyPermissionAllowed(result.Profile.MovementCommandNames, permissionEvaluator))
        End If
        ' Amounts need both dashboard visibility and the scope's ShowSarPay-derived flag.
        result.CanViewAmounts = result.CanViewDashboard AndAlso result.Scope.CanViewAmounts

        ' The first failing check wins, and DenialReason stays unset when all checks pass. For
        ' example, a module that is allowed and has a verified dashboard, but where no permission
        ' name passes, gets "PermissionDenied".
        If Not result.ModuleAllowed Then
            result.DenialReason = "ModuleDenied"
        ElseIf Not result.Profile.HasVerifiedDashboard Then
            result.DenialReason = "NoVerifiedProvider"
        ElseIf Not result.CanViewDashboard Then
            result.DenialReason = "PermissionDenied"
        End If

        Return result
    End Function

    ''' <summary>
    ''' Only these four keys qualify, compared after trimming and case-insensitively, so "
    ''' HospitalReception " matches. For them a legacy field decides, and any exception from that
    ''' evaluation counts as a denial.
    ''' </summary>
    Private Shared Function HospitalMovementPageAllowed(moduleKey As String) As Boolean
        Dim normalized = (If(moduleKey, String.Empty)).Trim()
        If Not New String() {
            "hospitalmovement",
            "hospitalreception",
            "hospitalclinics",
            "hospitalinpatient"
        }.Any(Function(candidate) String.Equals(normalized, candidate, StringComparison.OrdinalIgnoreCase)) Then
            Return False
        End If
        Try
            Return SilaPermissionEvaluator.EvaluateLegacyField("RibbonPageHospitalHaraka", False)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' In VB, the &lt;&gt; operator treats Nothing as equal to String.Empty, so BuildSnapshot sends
    ''' both a Nothing and an empty result down its command-based branch.
    ''' </summary>
    Friend Shared Function PermissionV2ModuleKey(moduleKey As String) As String
        Return VelratoAppCatalog.GateKeyForWorkspaceModule(moduleKey)
    End Function

    ''' <summary>
    ''' Returns True on the first name that passes and False for a null list or null evaluator.
    ''' Blank names are skipped, and an exception for one name is swallowed, so that name counts as
    ''' denied and the loop continues.
    ''' </summary>
    Private Shared Function AnyPermissionAllowed(permissionNames As IEnumerable(Of String),
                                                evaluator As Func(Of String, Boolean)) As Boolean
        If permissionNames Is Nothing OrElse evaluator Is Nothing Then
            Return False
        End If

        For Each permissionName In permissionNames
            If String.IsNullOrWhiteSpace(permissionName) Then
                Continue For
            End If
            Try
                If evaluator(permissionName) Then
                    Return True
                End If
            Catch
            End Try
        Next
        Return False
    End Function

    ''' <summary>
    ''' The lookup has three stages. A cached scope under a matching key is used first. Within five
    ''' seconds of a failed read under that key, the last-good or failed scope is returned.
    ''' Otherwise the database is read outside the lock, so a slow query does not block other
    ''' callers.
    ''' </summary>
    Private Shared Function CaptureDataScope() As SilaWorkspaceDataScope
        Dim key = BuildDataScopeCacheKey()
        SyncLock DataScopeSync
            If _cachedDataScope IsNot Nothing AndAlso String.Equals(_cachedDataScopeKey, key, StringComparison.Ordinal) Then
                Return _cachedDataScope.Clone()
            End If
            If _failedDataScope IsNot Nothing AndAlso
               String.Equals(_failedDataScopeKey, key, StringComparison.Ordinal) Then
                Dim age = DateTime.UtcNow - _failedDataScopeUtc
                If age.TotalSeconds < FailedDataScopeRetrySeconds Then
                    If _lastGoodDataScope IsNot Nothing AndAlso String.Equals(_lastGoodDataScopeKey, key, StringComparison.Ordinal) Then
                        Return _lastGoodDataScope.Clone()
                    End If
                    Return _failedDataScope.Clone()
                End If
            End If
        End SyncLock

        ' The version is taken before the read so that an invalidation during the query can be
        ' detected afterwards.
        Dim version = Threading.Interlocked.Read(_permissionPresentationVersion)
        Dim scope = CaptureDataScopeUncached()
        SyncLock DataScopeSync
            ' A failure is recorded with its time, and the last-good scope for the same key is
            ' preferred. Without one, the failed scope is returned with an empty sheet list and
            ' SheetReadFailed set.
            If scope.SheetReadFailed Then
                _failedDataScopeKey = key
                _failedDataScope = scope.Clone()
                _failedDataScopeUtc = DateTime.UtcNow
                If _lastGoodDataScope IsNot Nothing AndAlso String.Equals(_lastGoodDataScopeKey, key, StringComparison.Ordinal) Then
                    Return _lastGoodDataScope.Clone()
                End If
                Return scope
            End If

            ' A successful read clears the failure record whatever key it was stored under.
            _failedDataScope = Nothing
            ' If an invalidation happened during the read, the result is returned uncached so the
            ' next call reads again.
            If Threading.Interlocked.Read(_permissionPresentationVersion) <> version Then
                Return scope
            End If
            _cachedDataScopeKey = key
            _cachedDataScope = scope.Clone()
            _lastGoodDataScopeKey = key
            _lastGoodDataScope = scope.Clone()
        End SyncLock
        Return scope
    End Function

    ''' <summary>
    ''' An unparsable user (-1) gets a scope with only UserNo set. User 0 has full scope: its flags
    ''' default to True when a column is absent or null, and all sheets are allowed without a query.
    ''' For other users the flags default to False.
    ''' </summary>
    Private Shared Function CaptureDataScopeUncached() As SilaWorkspaceDataScope
        Dim userNo = CurrentUserNumber()
        Dim scope = New SilaWorkspaceDataScope With {.UserNo = userNo}
        If userNo < 0 Then
            Return scope
        End If

        Dim fullScope = (userNo = 0)
        scope.ShowAllDocument = ReadUserBoolean("ShowAllDocument", fullScope)
        scope.ShowAllTree = ReadUserBoolean("ShowAllTree", fullScope)
        scope.TreeCostID = ReadUserLong("TreeCostID", 0)
        scope.StoreID = ReadUserLong("StoreID", 0)
        scope.CanChangeStore = ReadUserBoolean("ChangeStore", fullScope)
        scope.CanViewAmounts = ReadUserBoolean("ShowSarPay", fullScope)
        scope.AllowAllSheets = fullScope
        ' A full-scope user returns here, so no sheet query runs.
        If scope.AllowAllSheets Then
            Return scope
        End If

        ' The first query covers both primary and role groups. If it throws, a second query uses
        ' only the TblUser join. Rows whose SheetID is not positive are skipped in both queries.
        Try
            Using sheets = VelratoReadOnlyDataLoader.ExecuteDataTable(
                "SELECT DISTINCT gs.SheetID FROM dbo.TblGroupAndSheet gs " &
                "WHERE gs.GroupNo IN (SELECT u.GroupNo FROM dbo.TblUser u WHERE u.UserNo=" & scope.UserNo.ToString(CultureInfo.InvariantCulture) & " AND ISNULL(u.GroupNo,0)>0 " &
                "UNION SELECT r.GroupNo FROM dbo.TblUserSecurityRole r WHERE r.UserNo=" & scope.UserNo.ToString(CultureInfo.InvariantCulture) & ")",
                30)
                For Each row As DataRow In sheets.Rows
                    Dim sheetID = CLng(OBJ.ToDec(row("SheetID"), Nothing))
                    If sheetID > 0 Then
                        scope.AllowedSheetIDs.Add(sheetID)
                    End If
                Next
            End Using
        Catch
            ' SecurityRole table differs across deployments; TblUser.GroupNo is the mandatory fallback.
            scope.AllowedSheetIDs.Clear()
            ' If both queries fail, mark the failure so callers
            ' can distinguish "zero sheets allowed" from "sheet read failed".
            Try
                Using sheets = VelratoReadOnlyDataLoader.ExecuteDataTable(
                    "SELECT DISTINCT gs.SheetID FROM dbo.TblGroupAndSheet gs " &
                    "INNER JOIN dbo.TblUser u ON u.GroupNo=gs.GroupNo " &
                    "WHERE u.UserNo=" & scope.UserNo.ToString(CultureInfo.InvariantCulture),
                    30)
                    For Each row As DataRow In sheets.Rows
                        Dim sheetID = CLng(OBJ.ToDec(row("SheetID"), Nothing))
                        If sheetID > 0 Then
                            scope.AllowedSheetIDs.Add(sheetID)
                        End If
                    Next
                End Using
            Catch
                ' Clearing again drops any IDs the second query added before it failed.
                ' SheetReadFailed lets callers tell a failed read apart from a genuinely empty
                ' sheet list.
                scope.AllowedSheetIDs.Clear()
                scope.SheetReadFailed = True
            End Try
        End Try

        Return scope
    End Function

    ''' <summary>
    ''' The key joins server, database, user, group, each scope column read as a number and the
    ''' branch, then uppercases the result. A change to any of these gives a new key, so no explicit
    ''' invalidation is needed. Changes to group-sheet rows don't alter the key and are only picked
    ''' up after InvalidateDataScopeCache.
    ''' </summary>
    Private Shared Function BuildDataScopeCacheKey() As String
        Return String.Join("|",
            Convert.ToString(ServerName, CultureInfo.InvariantCulture).Trim(),
            Convert.ToString(DataBaseName, CultureInfo.InvariantCulture).Trim(),
            CurrentUserNumber().ToString(CultureInfo.InvariantCulture),
            ReadUserLong("GroupNo", -1).ToString(CultureInfo.InvariantCulture),
            ReadUserLong("ShowAllDocument", 0).ToString(CultureInfo.InvariantCulture),
            ReadUserLong("ShowAllTree", 0).ToString(CultureInfo.InvariantCulture),
            ReadUserLong("TreeCostID", 0).ToString(CultureInfo.InvariantCulture),
            ReadUserLong("StoreID", 0).ToString(CultureInfo.InvariantCulture),
            ReadUserLong("ChangeStore", 0).ToString(CultureInfo.InvariantCulture),
            ReadUserLong("ShowSarPay", 0).ToString(CultureInfo.InvariantCulture),
            CurrentBranchID.ToString(CultureInfo.InvariantCulture)).ToUpperInvariant()
    End Function

    ''' <summary>
    ''' Non-positive IDs are rejected before any scope is read.
    ''' </summary>
    Public Shared Function IsCurrentSheetAllowed(sheetID As Long) As Boolean
        If sheetID <= 0 Then
            Return False
        End If
        Return CaptureDataScope().IsSheetAllowed(sheetID)
    End Function

    ''' <summary>
    ''' The sheet part is "ALL" for full scope, otherwise the sorted IDs. For example, sheets {7,3}
    ''' give "…|3,7", which keeps the identity independent of row order.
    ''' </summary>
    Public Shared Function CurrentScopeIdentity() As String
        Dim scope = CaptureDataScope()
        Dim sheetPart = If(scope.AllowAllSheets,
            "ALL",
            String.Join(",", scope.AllowedSheetIDs.OrderBy(Function(sheetID) sheetID).Select(Function(sheetID) sheetID.ToString(CultureInfo.InvariantCulture))))
        Return BuildDataScopeCacheKey() & "|" & sheetPart
    End Function

    ''' <summary>
    ''' Adding the version makes every InvalidateDataScopeCache call change this identity, even when
    ''' the user fields stay the same.
    ''' </summary>
    Public Shared Function CurrentPermissionIdentity() As String
        Return BuildDataScopeCacheKey() & "|" &
               Threading.Interlocked.Read(_permissionPresentationVersion).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' NumberStyles.Integer allows surrounding whitespace and a leading sign, so " 42" gives 42
    ''' while "abc" gives -1. Other methods treat -1 as no usable user.
    ''' </summary>
    Public Shared Function CurrentUserNumber() As Long
        Dim parsed As Long
        If Long.TryParse(Convert.ToString(User, CultureInfo.InvariantCulture), NumberStyles.Integer, CultureInfo.InvariantCulture, parsed) Then
            Return parsed
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Follows the same rules as the scope's amount flag but reads the row directly, without the
    ''' cache.
    ''' </summary>
    Public Shared Function CanCurrentUserViewAmounts() As Boolean
        Dim userNo = CurrentUserNumber()
        If userNo < 0 Then
            Return False
        End If
        Return ReadUserBoolean("ShowSarPay", userNo = 0)
    End Function

    ''' <summary>
    ''' Any nonzero value counts as True, and the fallback is passed down as 1 or 0.
    ''' </summary>
    Private Shared Function ReadUserBoolean(columnName As String, fallback As Boolean) As Boolean
        Return ReadUserLong(columnName, If(fallback, 1, 0)) <> 0
    End Function

    ''' <summary>
    ''' The fallback is returned when the row, table or column is missing, when the value is DBNull,
    ''' or when the conversion throws.
    ''' </summary>
    Private Shared Function ReadUserLong(columnName As String, fallback As Long) As Long
        Try
            If UserDr Is Nothing OrElse UserDr.Table Is Nothing OrElse
               Not UserDr.Table.Columns.Contains(columnName) OrElse IsDBNull(UserDr(columnName)) Then
                Return fallback
            End If
            Return CLng(OBJ.ToDec(UserDr(columnName), Nothing))
        Catch
            Return fallback
        End Try
    End Function

End Class

''' <summary>
''' The constructor sets empty arrays so consumers can enumerate without null checks.
''' </summary>
Public NotInheritable Class VelratoWorkspaceRibbonProjectionSnapshot

    Public Property ModuleKey As String
    Public Property CommandNames As String()
    Public Property SheetIDs As Long()
    Public Property IsComplete As Boolean

    Public Sub New()
        ModuleKey = String.Empty
        CommandNames = Array.Empty(Of String)()
        SheetIDs = Array.Empty(Of Long)()
    End Sub

End Class

Public NotInheritable Class VelratoWorkspaceDocumentSheetProjection

    Public Property SheetID As Integer
    Public Property SheetName As String

    ''' <summary>
    ''' SheetName starts empty rather than Nothing.
    ''' </summary>
    Public Sub New()
        SheetName = String.Empty
    End Sub

End Class

Public NotInheritable Class VelratoWorkspaceDocumentPageProjection

    Public Property DocumentType As Integer
    Public Property Caption As String
    Public Property Command As SilaWorkspaceRibbonCommand
    Public Property FallbackCommand As VelratoWorkspaceCommandDefinition
    Public Property Sheets As List(Of VelratoWorkspaceDocumentSheetProjection)

    ''' <summary>
    ''' True when there is at least one sheet or a fallback command. Command alone does not count as
    ''' an executable target.
    ''' </summary>
    Public ReadOnly Property HasExecutableTarget As Boolean
        Get
            Return Sheets.Count > 0 OrElse FallbackCommand IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Sheets starts as an empty list so HasExecutableTarget can read Count right away.
    ''' </summary>
    Public Sub New()
        Caption = String.Empty
        Sheets = New List(Of VelratoWorkspaceDocumentSheetProjection)()
    End Sub

End Class

Public NotInheritable Class VelratoWorkspaceDocumentRibbonProjectionSnapshot

    Public Property ModuleKey As String
    Public Property ScopeIdentity As String
    Public Property RequestVersion As Integer
    Public Property IsComplete As Boolean
    Public Property Pages As List(Of VelratoWorkspaceDocumentPageProjection)

    ''' <summary>
    ''' Pages starts as an empty list and the strings start empty, so a new snapshot can be read
    ''' before it is filled.
    ''' </summary>
    Public Sub New()
        ModuleKey = String.Empty
        ScopeIdentity = String.Empty
        Pages = New List(Of VelratoWorkspaceDocumentPageProjection)()
    End Sub

End Class
