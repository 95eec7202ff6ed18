' Keeps web-side SQL tables in step with desktop module licenses, feature licenses and user
' permissions, and resolves the user, book and shift that a web request acts under. Both sync
' routines run at most once per 60 seconds unless forced. They evaluate checks inside a company
' service scope that copies ProgDr and ProgDt from the caller's context, and they move their
' last-sync timestamp only after a pass finishes without a SqlException. Capability sync loads
' each user through LoadUser, evaluates every catalog key with WebUser.Can, and writes the rows
' and a SHA-256 hash in one serializable transaction. Demand, Sheet and OpenShift raise or record
' SilaWebRejection codes, and KeepApprovedWaiting stamps a result code on pending requests.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Security.Cryptography
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ' Record the result code on a request awaiting approval and, where ResultJson exists, add the code to its review list.
    Private Shared Sub KeepApprovedWaiting(c As SqlConnection, requestId As Guid, code As String, Optional field As String = "kind")
        ' Stays Nothing unless ResultJson exists and holds parsable JSON, so the update at the end
        ' falls back to setting ResultCode alone.
        Dim canonical As String = Nothing
        ' Probes the schema first, so databases without the ResultJson column never run a query
        ' that names it.
        If CountOf(c, Nothing, "SELECT CASE WHEN COL_LENGTH(N'sila_web.Request',N'ResultJson') IS NULL THEN 0 ELSE 1 END") = 1 Then
            Dim stored As String = Convert.ToString(VelratoStoreRepository.Scalar(c, Nothing, "SELECT CONVERT(nvarchar(max),ResultJson) FROM sila_web.Request WHERE RequestID=@id", "@id", requestId), CultureInfo.InvariantCulture)
            If Not String.IsNullOrWhiteSpace(stored) Then
                Try
                    Dim payload = JObject.Parse(stored)
                    ' A missing "review" key, or one that is not an array, is replaced by a new
                    ' empty array that is written back below.
                    Dim steps = TryCast(payload("review"), JArray)
                    If steps Is Nothing Then steps = New JArray
                    ' Codes are compared ordinally, so each code appears at most once. With review
                    ' [{"code":"A"}], code "A" leaves the array unchanged and code "B" appends
                    ' {"code":"B","field":"kind"}.
                    If Not steps.OfType(Of JObject)().Any(Function(group) String.Equals(CStr(group("code")), code, StringComparison.Ordinal)) Then
                        steps.Add(New JObject(New JProperty("code", code), New JProperty("field", If(String.IsNullOrEmpty(field), "kind", field))))
                    End If
                    payload("review") = steps
                    canonical = payload.ToString(Formatting.None)
                Catch ex As JsonException
                    ' Malformed stored JSON is left untouched; only ResultCode is updated below.
                    canonical = Nothing
                End Try
            End If
        End If
        If canonical Is Nothing Then
            ' Both updates filter on State='awaiting_approval', so a request that has already
            ' moved on is left as it is.
            VelratoStoreRepository.Exec(c, Nothing, "UPDATE sila_web.Request SET ResultCode=@r WHERE RequestID=@id AND State='awaiting_approval'", "@r", code, "@id", requestId)
        Else
            ' The update is sent as sp_executesql text with typed parameters, so the statement
            ' naming ResultJson is compiled only when it is executed.
            VelratoStoreRepository.Exec(c, Nothing, "EXEC sys.sp_executesql N'UPDATE sila_web.Request SET ResultCode=@r,ResultJson=@j WHERE RequestID=@id AND State=''awaiting_approval''',N'@r varchar(60),@j nvarchar(max),@id uniqueidentifier',@r=@r,@j=@j,@id=@id",
                "@r", code, "@j", canonical, "@id", requestId)
        End If
    End Sub

    ' Mirror the desktop module and feature licenses into the web license
    ' tables. Availability is evaluated in a company service scope.
    Friend Shared Sub SyncModuleLicenses(connectionString As String, Optional force As Boolean = False)
        ' Throttle: without force, the body runs only when at least 60 seconds have passed since
        ' the last sync that completed.
        If force OrElse (Date.UtcNow - lastModuleSyncUtc).TotalSeconds >= 60 Then
            ' scopes, forms and arabic are parallel arrays, so index i describes the same module
            ' in all three. The last two have empty form names, so only ScopeAvailable decides
            ' them.
            Dim scopes() As String = {"payroll", "fixedassets", "workorders", "rooms", "branches", "projects"}
            Dim forms() As String = {"Payroll", "FixedAssets", "WorkOrders", "Rooms", "Branches", "Projects"}
            Dim arabic() As String = {"المرتبات", "الأصول الثابتة", "أوامر العمل", "إدارة الغرف", "", ""}
            Dim available(scopes.Length - 1) As Boolean
            ' The caller's context must be captured before BeginCompanyServiceScope replaces
            ' Current, because its ProgDr and ProgDt are copied into the service scope.
            Dim ctx = SilaExecutionUserContext.Current
            Using SilaExecutionUserContext.BeginCompanyServiceScope()
                SilaExecutionUserContext.Current.ProgDr = ctx.ProgDr
                SilaExecutionUserContext.Current.ProgDt = ctx.ProgDt
                For i = 0 To scopes.Length - 1
                    Try
                        ' A module is available only when its scope is licensed and, if it has a
                        ' form name, that form is accessible. Any exception counts as unavailable.
                        available(i) = VelratoModuleAccessService.ScopeAvailable(forms(i)) AndAlso (arabic(i).Length = 0 OrElse GlobalVariables.FormAccess(arabic(i), False))
                    Catch
                        available(i) = False
                    End Try
                Next
            End Using

            ' features and featureForms are parallel arrays, and availability comes from form
            ' access alone.
            Dim features() As String = {"costcenters", "currency", "serials"}
            Dim featureForms() As String = {"مراكز التكلفة", "تعدد العملات", "الأرقام التسلسلية"}
            Dim featureAvailable(features.Length - 1) As Boolean
            Using SilaExecutionUserContext.BeginCompanyServiceScope()
                SilaExecutionUserContext.Current.ProgDr = ctx.ProgDr
                SilaExecutionUserContext.Current.ProgDt = ctx.ProgDt
                For i = 0 To features.Length - 1
                    Try
                        featureAvailable(i) = GlobalVariables.FormAccess(featureForms(i), False)
                    Catch
                        featureAvailable(i) = False
                    End Try
                Next
            End Using

            Try
                Using c As New SqlConnection(connectionString)
                    c.Open()
                    Dim moduleTable As Object = VelratoStoreRepository.Scalar(c, Nothing, "SELECT OBJECT_ID(N'sila_web.ModuleLicense',N'U')")
                    ' Returns before the timestamp is updated when the table is absent, so the
                    ' next call checks again instead of waiting 60 seconds.
                    If moduleTable Is Nothing OrElse IsDBNull(moduleTable) Then Return
                    Dim scopeConstraint As Object = VelratoStoreRepository.Scalar(c, Nothing, "SELECT COUNT(*) FROM sys.check_constraints WHERE name=N'CK_SilaWebModuleLicense_Scope' AND definition LIKE N'%projects%'")
                    ' If the scope check constraint does not mention projects, only the first four
                    ' scopes (payroll, fixedassets, workorders, rooms) are merged, and branches
                    ' and projects are skipped.
                    Dim scopeCount As Integer = If(scopeConstraint IsNot Nothing AndAlso Not IsDBNull(scopeConstraint) AndAlso Convert.ToInt32(scopeConstraint) > 0, scopes.Length, 4)
                    For i = 0 To scopeCount - 1
                        ' MERGE updates an existing scope row or inserts it, and stamps CheckedUtc
                        ' either way.
                        VelratoStoreRepository.Exec(c, Nothing,
                             "MERGE sila_web.ModuleLicense AS t USING(SELECT @s Scope,@a Available) AS x ON t.Scope=x.Scope " &
                             "WHEN MATCHED THEN UPDATE SET Available=x.Available,CheckedUtc=SYSUTCDATETIME() " &
                             "WHEN NOT MATCHED THEN INSERT(Scope,Available,CheckedUtc) VALUES(x.Scope,x.Available,SYSUTCDATETIME());",
                             "@s", scopes(i), "@a", available(i))
                    Next
                    Dim featureTable As Object = VelratoStoreRepository.Scalar(c, Nothing, "SELECT OBJECT_ID(N'sila_web.FeatureLicense',N'U')")
                    If featureTable IsNot Nothing AndAlso Not IsDBNull(featureTable) Then
                        Dim serialsConstraint As Object = VelratoStoreRepository.Scalar(c, Nothing, "SELECT COUNT(*) FROM sys.check_constraints WHERE name=N'CK_SilaWebFeatureLicense_Feature' AND definition LIKE N'%serials%'")
                        ' The serials check constraint also decides whether the "expiry" row is
                        ' written and whether "serials" is written in the loop below.
                        If serialsConstraint IsNot Nothing AndAlso Convert.ToInt32(serialsConstraint) > 0 Then
                            Dim expiryAvailable As Boolean
                            Using SilaExecutionUserContext.BeginCompanyServiceScope()
                                SilaExecutionUserContext.Current.ProgDr = ctx.ProgDr
                                SilaExecutionUserContext.Current.ProgDt = ctx.ProgDt
                                Try
                                    ' ExpiryDatesEnabled runs in its own service scope, and any
                                    ' failure records expiry as unavailable.
                                    expiryAvailable = ExpiryDatesEnabled(c, Nothing)
                                Catch
                                    expiryAvailable = False
                                End Try
                            End Using
                            VelratoStoreRepository.Exec(c, Nothing,
                                 "MERGE sila_web.FeatureLicense AS t USING(SELECT 'expiry' Feature,@a Available) AS x ON t.Feature=x.Feature " &
                                 "WHEN MATCHED THEN UPDATE SET Available=x.Available,CheckedUtc=SYSUTCDATETIME() " &
                                 "WHEN NOT MATCHED THEN INSERT(Feature,Available,CheckedUtc) VALUES(x.Feature,x.Available,SYSUTCDATETIME());",
                                 "@a", expiryAvailable)
                        End If
                        For i = 0 To features.Length - 1
                            ' Skips only "serials" when the constraint does not allow it, while
                            ' costcenters and currency are always merged.
                            If features(i) = "serials" AndAlso (serialsConstraint Is Nothing OrElse Convert.ToInt32(serialsConstraint) = 0) Then Continue For
                            VelratoStoreRepository.Exec(c, Nothing,
                                "MERGE sila_web.FeatureLicense AS t USING(SELECT @f Feature,@a Available) AS x ON t.Feature=x.Feature " &
                                "WHEN MATCHED THEN UPDATE SET Available=x.Available,CheckedUtc=SYSUTCDATETIME() " &
                                "WHEN NOT MATCHED THEN INSERT(Feature,Available,CheckedUtc) VALUES(x.Feature,x.Available,SYSUTCDATETIME());",
                                "@f", features(i), "@a", featureAvailable(i))
                        Next
                    End If
                End Using
                ' Reached only when the whole pass completes; a swallowed SqlException leaves the
                ' old timestamp, so the next call retries.
                lastModuleSyncUtc = Date.UtcNow
            Catch ex As SqlException
            End Try
        End If
    End Sub

    ' Materialize the capability set of every WebEnabled user and keep a hash
    ' of it so that unchanged sets are not rewritten.
    Friend Shared Sub SyncUserCapabilities(connectionString As String, Optional force As Boolean = False)
        ' Uses the same 60-second throttle as module sync, but with its own timestamp.
        If force OrElse (Date.UtcNow - lastCapabilitySyncUtc).TotalSeconds >= 60 Then
            Dim ctx = SilaExecutionUserContext.Current
            Try
                Using c As New SqlConnection(connectionString)
                    c.Open()
                    Dim syncTable As Object = Nothing
                    Dim classificationEnabled As Boolean = False
                    ' One round trip returns both the sync table's object id and the
                    ' classification flag. The setting column is read through sp_executesql only
                    ' after COL_LENGTH confirms it exists, and only rows with group number 0 or
                    ' null count.
                    Using probeCmd As New SqlCommand("DECLARE @e int=0; IF COL_LENGTH(N'dbo.TblProgSetting',N'DocumentClassificationEnabled') IS NOT NULL EXEC sys.sp_executesql N'SELECT @e=CASE WHEN EXISTS(SELECT 1 FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 AND DocumentClassificationEnabled=1) THEN 1 ELSE 0 END',N'@e int OUTPUT',@e=@e OUTPUT; SELECT OBJECT_ID(N'sila_web.UserCapabilitySync',N'U'),@e", c)
                        Using reader = probeCmd.ExecuteReader()
                            If reader.Read() Then
                                syncTable = reader.GetValue(0)
                                ' Classification handling requires both the label switch and the
                                ' stored setting.
                                classificationEnabled = SilaDocumentClassification.LabelEnabled() AndAlso
                                                        Convert.ToInt32(reader.GetValue(1), CultureInfo.InvariantCulture) = 1
                            End If
                        End Using
                    End Using
                    ' Without the sync table nothing is written, and the timestamp is not
                    ' advanced.
                    If syncTable Is Nothing OrElse IsDBNull(syncTable) Then Return

                    ' Only WebEnabled users that still have a TblUser row are synced, in UserNo
                    ' order.
                    Dim users As DataTable = VelratoStoreRepository.Table(c, Nothing, "SELECT a.UserNo FROM sila_web.UserAccess a JOIN dbo.TblUser u ON u.UserNo=a.UserNo WHERE a.WebEnabled=1 ORDER BY a.UserNo")
                    ' Keys are non-blank, at most 120 characters, de-duplicated case-insensitively
                    ' and sorted ordinally. This gives a stable order, so the hash below changes
                    ' only when a key or its answer changes.
                    Dim keys = SilaPermissionCatalog.All.Select(Function(d) d.PermissionKey).
                               Where(Function(k) Not String.IsNullOrWhiteSpace(k) AndAlso k.Length <= 120).
                               Distinct(StringComparer.OrdinalIgnoreCase).
                               OrderBy(Function(k) k, StringComparer.Ordinal).ToList()

                    For Each row As DataRow In users.Rows
                        Dim userNo As Long = Convert.ToInt64(row("UserNo"))
                        ' Captured before evaluation; the scope is evaluated against the loaded
                        ' subject and published with the results in the same transaction.
                        Dim nativeScope = SilaWebNativeReadScope.CaptureStart(c, userNo, connectionString)
                        ' The generation is recorded before evaluating, then compared again under
                        ' lock before writing, so results computed against an older grant
                        ' generation are not stored.
                        Dim initialGeneration As String = If(classificationEnabled,
                                                             SilaPermissionPriorPolicyStore.CurrentNativeGeneration(connectionString, userNo),
                                                             "")
                        Dim results As New List(Of KeyValuePair(Of String, Boolean))(keys.Count)
                        Using SilaExecutionUserContext.BeginCompanyServiceScope()
                            SilaExecutionUserContext.Current.ProgDr = ctx.ProgDr
                            SilaExecutionUserContext.Current.ProgDt = ctx.ProgDt
                            Dim u As WebUser
                            Try
                                u = LoadUser(c, Nothing, userNo, connectionString)
                                nativeScope?.Evaluate(u.Subject)
                            Catch ex As SilaWebRejection
                                ' A user that LoadUser rejects is skipped and keeps its existing
                                ' rows until the cleanup at the end removes it, if it is no longer
                                ' WebEnabled.
                                Continue For
                            End Try

                            Dim unavailable As Boolean = False
                            For Each key In keys
                                Dim allowed As Boolean
                                Try
                                    ' An exception from any single key marks the whole set
                                    ' unavailable, and the existing comment below explains why the
                                    ' user is then skipped.
                                    allowed = u.Can(key)
                                Catch ex As Exception
                                    allowed = False
                                    unavailable = True
                                End Try
                                results.Add(New KeyValuePair(Of String, Boolean)(key, allowed))
                            Next
                            ' If the authoritative snapshot cannot be loaded,
                            ' every Can(...) call is false, including the rows
                            ' currently present in sila_web.UserCapability.
                            ' Keep the prior capability/hash state in that
                            ' failure mode instead of erasing a valid grant
                            ' surface because of a transient snapshot outage.
                            If unavailable OrElse u.Subject Is Nothing OrElse u.Subject.Snapshot Is Nothing OrElse u.Subject.Snapshot.StoreUnavailable Then Continue For
                        End Using

                        ' Builds key=value pairs in key order; keys a.view allowed and b.edit
                        ' denied give "a.view=1;b.edit=0;".
                        Dim canonical As New Text.StringBuilder()
                        For Each result In results
                            canonical.Append(result.Key).Append(If(result.Value, "=1;", "=0;"))
                        Next
                        Dim newHash As Byte()
                        Using sha = SHA256.Create()
                            newHash = sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(canonical.ToString()))
                        End Using

                        Dim oldHashValue As Object = VelratoStoreRepository.Scalar(c, Nothing, "SELECT Hash FROM sila_web.UserCapabilitySync WHERE UserNo=@u", "@u", userNo)
                        ' The stored hash is compared byte by byte. A missing or null hash counts
                        ' as changed, so the rows are written.
                        Dim userCapabilitySetCurrent As Boolean = oldHashValue IsNot Nothing AndAlso Not IsDBNull(oldHashValue) AndAlso System.Linq.Enumerable.SequenceEqual(DirectCast(oldHashValue, Byte()), newHash)

                        ' Write the user's capability set and hash in one
                        ' serializable transaction.
                        Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                            ' The company read lock is taken inside the serializable transaction
                            ' before the generation is re-read, so the check and the writes below
                            ' see the same state.
                            If classificationEnabled Then
                                SilaPermissionPriorPolicyStore.LockCompanyForRead(c, tx)
                                If initialGeneration <> SilaPermissionPriorPolicyStore.CurrentNativeGeneration(connectionString, userNo) Then
                                    ' The grant generation changed since it was captured; skip this user.
                                    Continue For
                                End If
                            End If
                            ' Replace the user's capability rows only when the hash changed.
                            If Not userCapabilitySetCurrent Then
                                ' Delete and bulk insert share the transaction, so readers never
                                ' see a partly replaced set.
                                VelratoStoreRepository.Exec(c, tx, "DELETE FROM sila_web.UserCapability WHERE UserNo=@u", "@u", userNo)
                                Dim capabilityRows As DataTable = New DataTable()
                                capabilityRows.Columns.Add("UserNo", GetType(Long))
                                capabilityRows.Columns.Add("PermissionKey", GetType(String))
                                capabilityRows.Columns.Add("Allowed", GetType(Boolean))
                                For Each capability In results
                                    capabilityRows.Rows.Add(userNo, capability.Key, capability.Value)
                                Next
                                ' SqlBulkCopy is given the open transaction, so the inserts commit
                                ' or roll back with the delete.
                                Using bulk = New SqlBulkCopy(c, SqlBulkCopyOptions.Default, tx)
                                    bulk.DestinationTableName = "sila_web.UserCapability"
                                    bulk.ColumnMappings.Add("UserNo", "UserNo")
                                    bulk.ColumnMappings.Add("PermissionKey", "PermissionKey")
                                    bulk.ColumnMappings.Add("Allowed", "Allowed")
                                    bulk.WriteToServer(capabilityRows)
                                End Using
                            End If
                            ' The sync row is merged even when the hash is unchanged, which
                            ' refreshes CheckedUtc.
                            VelratoStoreRepository.Exec(c, tx,
                                 "MERGE sila_web.UserCapabilitySync AS t USING(SELECT @u UserNo,@h Hash) AS x ON t.UserNo=x.UserNo " &
                                 "WHEN MATCHED THEN UPDATE SET Hash=x.Hash,CheckedUtc=SYSUTCDATETIME() " &
                                 "WHEN NOT MATCHED THEN INSERT(UserNo,Hash,CheckedUtc) VALUES(x.UserNo,x.Hash,SYSUTCDATETIME());",
                                 "@u", userNo, "@h", newHash)
                            ' Refresh classification sessions in the same
                            ' transaction as the capability swap.
                            If classificationEnabled Then
                                VelratoStoreRepository.Exec(c, tx, "IF OBJECT_ID(N'sila_web.SilaRefreshClassificationSessions',N'P') IS NOT NULL EXEC sila_web.SilaRefreshClassificationSessions @user=@u", "@u", userNo)
                            End If
                            ' The native read scope is published before commit, in the same
                            ' transaction as the capability rows.
                            SilaWebNativeReadScope.Publish(c, tx, nativeScope, results)
                            tx.Commit()
                        End Using
                    Next

                    ' Runs after the loop and outside any transaction, removing capability and
                    ' sync rows for users no longer WebEnabled. Users skipped above but still
                    ' enabled keep their prior rows.
                    VelratoStoreRepository.Exec(c, Nothing,
                         "DELETE c FROM sila_web.UserCapability c WHERE NOT EXISTS(SELECT 1 FROM sila_web.UserAccess a WHERE a.UserNo=c.UserNo AND a.WebEnabled=1); " &
                         "DELETE s FROM sila_web.UserCapabilitySync s WHERE NOT EXISTS(SELECT 1 FROM sila_web.UserAccess a WHERE a.UserNo=s.UserNo AND a.WebEnabled=1);")
                End Using
                ' Only a full pass moves the timestamp, and a SqlException anywhere above leaves
                ' it for a retry.
                lastCapabilitySyncUtc = Date.UtcNow
            Catch ex As SqlException
            End Try
        End If
    End Sub

    ' Load a WebEnabled user together with its permission snapshot.
    Friend Shared Function LoadUser(c As SqlConnection, tx As SqlTransaction, userNo As Long, connectionString As String) As WebUser
        ' The default overload requires an active WebEnabled access row.
        Return LoadUser(c, tx, userNo, connectionString, True)
    End Function

    ' When WebEnabled is not required, the SILA administrator loads as user 0 without a discount limit.
    Friend Shared Function LoadUser(c As SqlConnection, tx As SqlTransaction, userNo As Long, connectionString As String, requireWebEnabled As Boolean) As WebUser
        If Not requireWebEnabled AndAlso SilaOfflineActor.IsSilaAdministrator(userNo) Then
            Dim administrator As New WebUser With {.UserNo = 0, .MaxDiscountPercent = 100D}
            ' The administrator subject has no legacy row, only the evaluator snapshot for user 0.
            administrator.Subject = SilaPermissionSubject.ForUser(administrator.UserNo, Nothing, SilaPermissionEvaluator.LoadSnapshot(administrator.UserNo))
            Return administrator
        End If

        ' Non-positive user numbers are never enabled.
        If userNo <= 0 Then Throw New SilaWebRejection("WEB_USER_NOT_ENABLED", "")
        ' The group's discount text is trimmed, stripped of '%' and converted with TRY_CONVERT, so
        ' " 12.5% " yields 12.500 and non-numeric text yields 0. The LEFT JOIN lets a user without
        ' a security group load with zeros.
        Dim d As DataTable = VelratoStoreRepository.Table(c, tx,
            "SELECT u.UserNo,ISNULL(u.GroupNo,0) GroupNo,ISNULL(u.StoreID,0) StoreID,ISNULL(u.KhazenaID,0) KhazenaID," &
            "ISNULL(u.TreeCostID,0) TreeCostID,ISNULL(u.IsShiftEmployee,0) IsShiftEmployee," &
            "ISNULL(g.UserSarType,0) UserSarType," &
            "ISNULL(TRY_CONVERT(decimal(9,3),LTRIM(RTRIM(REPLACE(CONVERT(nvarchar(50),g.CurrAlkhasmNisba),N'%',N''))))," &
            "0) MaxDiscountPercent" &
            " FROM dbo.TblUser u " & If(requireWebEnabled, "JOIN sila_web.UserAccess a ON a.UserNo=u.UserNo AND a.WebEnabled=1 ", "") &
            "LEFT JOIN dbo.TblSecurity g ON g.GroupNo=u.GroupNo" &
            " WHERE u.UserNo=@u", "@u", userNo)
        ' Any count other than one, including no row because access is not enabled, is rejected
        ' with the same code.
        If d.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_USER_NOT_ENABLED", "")
        Dim r As DataRow = d.Rows(0)
        ' All numeric fields come from ISNULL-defaulted columns, so missing values load as 0 or
        ' false.
        Dim user As New WebUser With {
            .UserNo = userNo,
            .GroupNo = Convert.ToInt64(r("GroupNo")),
            .StoreID = Convert.ToInt32(r("StoreID")),
            .KhazenaID = Convert.ToInt32(r("KhazenaID")),
            .TreeCostID = Convert.ToInt32(r("TreeCostID")),
            .IsShiftEmployee = Convert.ToInt64(r("IsShiftEmployee")) <> 0,
            .UserSarType = Convert.ToInt32(r("UserSarType")),
            .MaxDiscountPercent = Convert.ToDecimal(r("MaxDiscountPercent")),
            .Subject = SilaPermissionSubject.ForUser(userNo, SilaPermissionDiagnostics.LoadLegacyRow(userNo, connectionString), SilaPermissionEvaluator.LoadSnapshot(userNo))}
        Return user
    End Function

    Private Shared Sub Demand(user As WebUser, permissionKey As String, field As String)
        ' When denial happens while the snapshot store is unavailable, the client gets a retry
        ' code instead of a denial. Both rejections carry the caller's field name.
        If Not user.Can(permissionKey) Then
            If user.Subject IsNot Nothing AndAlso user.Subject.Snapshot IsNot Nothing AndAlso user.Subject.Snapshot.StoreUnavailable Then
                Throw New SilaWebRejection("WEB_AUTHORIZATION_RETRY", field)
            End If
            Throw New SilaWebRejection("WEB_PERMISSION_DENIED", field)
        End If
    End Sub

    Private Shared Function Sheet(c As SqlConnection, tx As SqlTransaction, user As WebUser, sheetId As Integer, kind As Integer) As DataRow
        ' A sheetId of 0 matches any non-deleted sheet of the kind. A UserNo of 0 skips the group
        ' check; otherwise the sheet must be linked to the user's positive primary group or to one
        ' of its security role groups. BookBranchFilter adds text that uses @b.
        Dim rows As DataTable = VelratoStoreRepository.Table(c, tx,
            "SELECT s.* FROM dbo.TblSheet s WHERE (@s=0 OR s.SheetID=@s) AND s.DocumentType=@k AND ISNULL(s.Del,0)=0 " &
            BookBranchFilter(user) &
            "AND (@u=0 OR EXISTS(SELECT 1 FROM dbo.TblGroupAndSheet g WHERE g.SheetID=s.SheetID AND g.GroupNo IN(SELECT u.GroupNo FROM dbo.TblUser u WHERE u.UserNo=@u AND ISNULL(u.GroupNo,0)>0 UNION SELECT r.GroupNo FROM dbo.TblUserSecurityRole r WHERE r.UserNo=@u))) ORDER BY s.SheetID",
            "@s", sheetId, "@k", kind, "@u", user.UserNo, "@b", user.Dims.CurrentBranchID)
        ' No visible sheet means the book is not allowed for this user.
        If rows.Rows.Count = 0 Then Throw New SilaWebRejection("WEB_SHEET_NOT_ALLOWED", "sheet_id")
        ' Remember the book's branch only when exactly one book matches.
        user.Dims.LastBookBranchID = If(rows.Rows.Count = 1, Convert.ToInt64(NumberOf(rows.Rows(0), "BranchID")), 0L)
        ' LastBookBranchID has already been reset to 0 when several sheets match and the caller
        ' must choose one.
        If rows.Rows.Count > 1 Then Throw New SilaWebRejection("WEB_SHEET_REQUIRED", "sheet_id")
        ' For kinds 1 to 4, a sheet flagged Fatora_Hotel=1 is usable only for kind 1. Kind 3 with
        ' the flag is rejected, while kind 5 is not checked here.
        If kind >= 1 AndAlso kind <= 4 AndAlso NumberOf(rows.Rows(0), "Fatora_Hotel") = 1 AndAlso kind <> 1 Then Throw New SilaWebRejection("WEB_SHEET_IN_DESKTOP", "sheet_id")
        Return rows.Rows(0)
    End Function

    Private Shared Function NumberOf(row As DataRow, column As String) As Decimal
        ' A missing column or a DBNull value both read as 0, and the conversion uses the invariant
        ' culture.
        Return If(row.Table.Columns.Contains(column) AndAlso Not IsDBNull(row(column)), Convert.ToDecimal(row(column), CultureInfo.InvariantCulture), 0D)
    End Function

    Private Shared Function OpenShift(c As SqlConnection, tx As SqlTransaction, user As WebUser, Optional desktop As DesktopReview = Nothing) As Long
        ' Users who are not shift employees never need a shift and get 0 without a query.
        If Not user.IsShiftEmployee Then Return 0
        ' A shift resolved from the desktop review takes priority over the table lookup.
        Dim desktopShift As Long = DesktopShiftFor(c, tx, user, desktop)
        If desktopShift > 0 Then Return desktopShift
        ' Picks the newest open shift (status 0 or null) that the user owns or belongs to as an
        ' active member.
        Dim value As Object = VelratoStoreRepository.Scalar(c, tx,
            "SELECT TOP(1) s.ShiftID FROM dbo.TblUserShift s" &
            " WHERE ISNULL(s.ShiftStatus,0)=0" &
            " AND (s.UserNo=@u OR EXISTS(SELECT 1 FROM dbo.TblUserShiftMember m WHERE m.ShiftID=s.ShiftID AND m.UserNo=@u AND ISNULL(m.MemberStatus,0)=0))" &
            " ORDER BY s.ShiftID DESC", "@u", user.UserNo)
        If value Is Nothing OrElse IsDBNull(value) Then
            ' In desktop review mode, a missing shift is recorded as a reason and returns 0;
            ' otherwise the request is rejected.
            If desktop IsNot Nothing Then
                desktop.Reasons.Add(New SilaWebRejection(DesktopNoShiftCode, ""))
                Return 0
            End If
            Throw New SilaWebRejection("WEB_OPEN_SHIFT_REQUIRED", "")
        End If
        Return Convert.ToInt64(value)
    End Function

End Class
