' Enters the read-only reference copy of a company database in a fixed order. It checks the ticket
' and the company card, then the licence, then the copy's location. VerifyCopy then proves inside
' the database that the copy is a guarded reference copy on this machine, and the catalog supplies
' its as-of time. After that it activates reference mode, points the TelvaBexModule globals at the
' copy, reloads the session through LoadSession and runs the branch chooser. Every refusal comes
' back through Refuse with a status, a short English reason token and an Arabic message constant.
Imports System.Diagnostics
Imports System.Globalization
Imports System.Windows.Forms

''' <summary>
''' بوابة دخول نسخة القراءة المقروءة: تتحقق من النسخة بإثباتها لا بالظنّ، وتُحمّل جلسة
''' للقراءة، ثم يمُر المستخدم بآلية فرع العمل نفسها فيعمل فوق قاعدة الفرع المختار؛ ولا تعمل
''' هذه الجلسة بدون تأشير قاعدة بيانات الفرع. كل رفض هنا عربي خالص: رسالة واحدة واضحة.
''' </summary>
Public NotInheritable Class VelratoReferenceSession
    'رسائل الواجهة: عربي خالص بلا أسماء تقنية وبلا حالة مرجعية.
    Public Const CompanyUnknownLine As String = "هذا الجهاز غير مجهّز لهذه الشركة."
    Public Const CopyMissingLine As String = "لا توجد نسخة للقراءة على هذا الجهاز. يجهّزها المدير والجهاز متصل."
    Public Const CopyNotReadyLine As String = "نسخة القراءة على هذا الجهاز غير جاهزة. تتجدد في الاتصال القادم."
    Public Const UserMissingLine As String = "هذا المستخدم أُضيف بعد آخر مزامنة، فلا يظهر في نسخة القراءة بعد. تتجدد في الاتصال القادم."
    Public Const BranchCancelledLine As String = "لم يُختر فرع العمل."
    Public Const FailedLine As String = "لم تُفتح التقارير الآن. أعد المحاولة."

    ''' <summary>
    ''' These are Friend Shared, so code in the same assembly can replace the branch dialog owner,
    ''' the offline root lookup or the licence decision. EnterCore reads them again on every call.
    ''' </summary>
    Friend Shared BranchOwner As IWin32Window
    Friend Shared OfflineRoot As Func(Of String) = Function() VelratoOfflineStore.DefaultRoot()
    Friend Shared LicenceGate As Func(Of SilaOfflineCompanyCard, SilaOfflineLicenceDecision) =
        Function(company) SilaOfflineDesk.CheckLicence(company)

    ''' <summary>
    ''' The private constructor means the class is never instantiated; all entry points are Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' يدخل نسخة القراءة: يتحقّق من النسخة بإثباتها، يحمّل الجلسة، ثم يُكمل دخول القراءة
    ''' في آخر خطوة عبر آلية الفرع الحالية. كل رفض يعود برسالة عربية موحّدة؛ ولا استثناء.
    ''' </summary>
    Public Shared Function Enter(ByVal ticket As SilaReferenceTicket) As VelratoReferenceEnterResult
        ' Times the whole entry, including the exception path. The time is stored in Milliseconds
        ' on every result.
        Dim timer As Stopwatch = Stopwatch.StartNew()
        Dim result As VelratoReferenceEnterResult
        ' Captured before EnterCore runs. If the mode was already on, the refusal below leaves the
        ' existing reference session active.
        Dim wasActive As Boolean = SilaReferenceMode.Active
        Try
            result = EnterCore(ticket)
        Catch ex As Exception
            ' Only the exception type name is traced. The caller then sees the generic FailedLine
            ' instead of the exception.
            Trace.TraceWarning("VELRATO_REFERENCE_ENTER_FAILED " & ex.GetType().Name)
            result = Refuse(VelratoReferenceEnterStatus.Failed, "exception", FailedLine)
        End Try
        ' A refusal after this entry's Activate turns the mode off again, so the user can retry.
        If Not wasActive AndAlso Not result.Success Then SilaReferenceMode.Deactivate()
        result.Milliseconds = timer.ElapsedMilliseconds
        Return result
    End Function

    ''' <summary>
    ''' The reason argument is a short machine token, such as "ticket" or "guard-ddl", for
    ''' diagnostics. The line argument is the message shown to the user.
    ''' </summary>
    Private Shared Function Refuse(ByVal status As VelratoReferenceEnterStatus, ByVal reason As String, ByVal line As String) As VelratoReferenceEnterResult
        Return New VelratoReferenceEnterResult() With {.Status = status, .Reason = reason, .Message = line}
    End Function

    Private Shared Function EnterCore(ByVal ticket As SilaReferenceTicket) As VelratoReferenceEnterResult
        ' Refuses before any state is touched, so a second entry cannot replace an active
        ' reference session.
        If SilaReferenceMode.Active Then Return Refuse(VelratoReferenceEnterStatus.AlreadyActive, "active", FailedLine)
        ' A null ticket, a malformed company key and an unknown user all map to CompanyUnknown
        ' with the same reason, "ticket".
        If ticket Is Nothing OrElse Not SilaReferenceTicket.IsCompanyKey(ticket.CompanyKey) OrElse Not SilaOfflineActor.IsKnownActor(ticket.UserNo) Then Return Refuse(VelratoReferenceEnterStatus.CompanyUnknown, "ticket", CompanyUnknownLine)
        Dim rootFolder As String = OfflineRoot()
        Dim copyFolder As String = SilaReferenceTicket.FolderOf(rootFolder, ticket.CompanyKey)
        ' Looks the company up among the cards provisioned under the offline root, matching the
        ' key ordinally and case-sensitively.
        Dim company As SilaOfflineCompanyCard = SilaOfflineLogin.ListProvisionedCompanies(rootFolder).Companies.FirstOrDefault(Function(c) String.Equals(c.CompanyKey, ticket.CompanyKey, StringComparison.Ordinal))
        If company Is Nothing Then Return Refuse(VelratoReferenceEnterStatus.CompanyUnknown, "card", CompanyUnknownLine)
        Dim licence As SilaOfflineLicenceDecision = LicenceGate(company)
        ' If the gate returns Nothing, or its decision has no message, a fixed Arabic licence
        ' message is used. Otherwise the decision's own reason and message are passed through.
        If licence Is Nothing OrElse Not licence.Allowed Then Return Refuse(VelratoReferenceEnterStatus.LicenceRefused, If(licence Is Nothing, "licence", "licence-" & licence.Reason), If(licence Is Nothing OrElse String.IsNullOrEmpty(licence.Message), "تعذر التحقق من ترخيص هذا الجهاز دون اتصال. اتصل بالإنترنت وافتح البرنامج مرة.", licence.Message))
        ' A missing location file means the copy was never prepared on this machine, so the result
        ' is CopyMissing rather than CopyNotReady.
        Dim location As SilaReferenceLocation = SilaReferenceLocation.Read(copyFolder)
        If location Is Nothing Then Return Refuse(VelratoReferenceEnterStatus.CopyMissing, "location", CopyMissingLine)
        Dim copyCs As String = location.ConnectionString()
        Dim verifyTimer As Stopwatch = Stopwatch.StartNew()
        Dim verified As VelratoReferenceEnterResult = VerifyCopy(copyCs, location.Database)
        ' The guard-check time is stored even when verification fails, because a failed verified
        ' result is returned as is.
        verified.GuardCheckMilliseconds = verifyTimer.ElapsedMilliseconds
        If Not verified.Success Then Return verified
        Dim facts As VelratoReferenceInfo = VelratoReferenceCatalog.Read(copyCs)
        ' The copy must exist, be usable and carry an as-of time. That time is passed to Activate
        ' and reported in the final result.
        If Not facts.Exists OrElse Not facts.IsUsable OrElse Not facts.AsOfUtc.HasValue Then Return Refuse(VelratoReferenceEnterStatus.CopyNotReady, "catalog", CopyNotReadyLine)
        Dim offlineFacts As SilaOfflineLicenceFacts = company.Licence
        ' When the licence facts are absent, both identifiers are passed as Guid.Empty. A False
        ' return from Activate is reported as AlreadyActive.
        If Not SilaReferenceMode.Activate(facts.AsOfUtc.Value, company.CompanyKey, company.DisplayName, If(offlineFacts Is Nothing, Guid.Empty, offlineFacts.BusinessId), If(offlineFacts Is Nothing, Guid.Empty, offlineFacts.AssociationId)) Then Return Refuse(VelratoReferenceEnterStatus.AlreadyActive, "active", FailedLine)
        SilaReferenceMode.UseLicenceAnswers(SilaOfflineLogin.TryReadLicenceAnswers(copyFolder, ticket.CompanyKey))
        ' From here on the module globals point at the copy. EnterCore does not restore them if a
        ' later step refuses; Enter only turns the mode off.
        TelvaBexModule.ServerName = location.Server
        TelvaBexModule.DataBaseName = location.Database
        TelvaBexModule.SystemTypeName = TelvaBexModule.VelratoName
        TelvaBexModule.SystemTypeText = "نظام سِـيلا لإدارة الحسابات والمخازن والتصنيع"
        TelvaBexModule.SystemTypeText2 = "نظام سيلا لإدارة الحسابات - شركة سيلا للتكنولوجيا"
        TelvaBexModule.SysCompanyName = company.DisplayName
        ' A non-empty string from LocalConnection is treated as a failure to connect to the copy.
        If Not String.IsNullOrEmpty(TelvaBexModule.OBJ.LocalConnection(location.Server, location.Database, False)) Then Return Refuse(VelratoReferenceEnterStatus.CopyNotReady, "connection", CopyNotReadyLine)
        Dim sessionResult As VelratoReferenceEnterResult = LoadSession(ticket.UserNo)
        If Not sessionResult.Success Then Return sessionResult
        ' The context is refreshed once with the user loaded and again after the branch choice. A
        ' cancelled branch dialog refuses the entry, and Enter then deactivates the mode.
        VelratoSessionContext.Refresh(0L)
        If Not SilaBranchSession.ChooseAfterLogin(BranchOwner) Then Return Refuse(VelratoReferenceEnterStatus.BranchCancelled, "branch", BranchCancelledLine)
        VelratoSessionContext.Refresh(0L)
        ' The success result carries the catalog's as-of time and the guard statistics from
        ' VerifyCopy.
        Return New VelratoReferenceEnterResult() With {.Status = VelratoReferenceEnterStatus.Ok, .Reason = "ok", .AsOfUtc = facts.AsOfUtc, .GuardCheckMilliseconds = verified.GuardCheckMilliseconds, .GuardTablesChecked = verified.GuardTablesChecked}
    End Function

    ''' <summary>يثبت في النسخة نفسها أنها نسخة قراءة للشركة لا أصل أعمال: العلامة، ثم الاسم.</summary>
    Friend Shared Function VerifyCopy(ByVal copyCs As String, ByVal expectedName As String) As VelratoReferenceEnterResult
        ' With the invariant culture on the DataSet, the text and number conversions below do not
        ' depend on the machine's locale.
        Dim proof As New DataSet() With {.Locale = CultureInfo.InvariantCulture}
        Try
            ' Pooling is turned off, so the proof runs on a fresh physical connection rather than
            ' a pooled one.
            Dim builder As New SqlClient.SqlConnectionStringBuilder(copyCs) With {.Pooling = False}
            Using connection As New SqlClient.SqlConnection(builder.ConnectionString)
                connection.Open()
                Using command As SqlClient.SqlCommand = connection.CreateCommand()
                    ' The catalog queries scan every user table and trigger, so they get a
                    ' 60-second timeout.
                    command.CommandTimeout = 60
                    ' Returns four result sets. First, one row with the engine's database name,
                    ' machine name and the two Meta values; both values are NULL when
                    ' velrato_ref.Meta is absent, so the marker check fails. Second, unguarded
                    ' user tables. Third, the count of DDL guard triggers. Fourth, the count of
                    ' user tables.
                    command.CommandText = "SET NOCOUNT ON; " &
                                          "IF OBJECT_ID(N'velrato_ref.Meta') IS NULL " &
                                          "SELECT DB_NAME() AS db, CAST(SERVERPROPERTY('MachineName') AS nvarchar(128)) AS machine, CAST(NULL AS nvarchar(max)) AS marker, CAST(NULL AS nvarchar(max)) AS marked " &
                                          "ELSE SELECT DB_NAME() AS db, CAST(SERVERPROPERTY('MachineName') AS nvarchar(128)) AS machine, (SELECT V FROM velrato_ref.Meta WHERE K = N'Marker') AS marker, (SELECT V FROM velrato_ref.Meta WHERE K = N'DbName') AS marked; " &
                                          "SELECT s.name AS sch, t.name AS tbl FROM sys.tables t JOIN sys.schemas s ON s.schema_id = t.schema_id " &
                                          "WHERE t.is_ms_shipped = 0 AND s.name NOT IN (N'velrato_ref', N'velrato_ref_stg') AND NOT EXISTS " &
                                          "(SELECT 1 FROM sys.triggers tr WHERE tr.parent_id = t.object_id AND tr.is_disabled = 0 AND tr.is_instead_of_trigger = 0 " &
                                          "AND LEFT(tr.name, " & "VELRATO_REF_GUARD_".Length.ToString(CultureInfo.InvariantCulture) & ") = N'VELRATO_REF_GUARD_' " &
                                          "AND OBJECT_DEFINITION(tr.object_id) LIKE N'%THROW " & (50731).ToString(CultureInfo.InvariantCulture) & "%' " &
                                          "AND (SELECT COUNT(*) FROM sys.trigger_events te WHERE te.object_id = tr.object_id AND te.type_desc IN ('INSERT','UPDATE','DELETE')) = 3); " &
                                          "SELECT COUNT(*) AS n FROM sys.triggers WHERE parent_class = 0 AND name = N'VELRATO_REF_DDL_GUARD' AND is_disabled = 0 " &
                                          "AND OBJECT_DEFINITION(object_id) LIKE N'%THROW " & (50731).ToString(CultureInfo.InvariantCulture) & "%'; " &
                                          "SELECT COUNT(*) AS n FROM sys.tables t JOIN sys.schemas s ON s.schema_id = t.schema_id " &
                                          "WHERE t.is_ms_shipped = 0 AND s.name NOT IN (N'velrato_ref', N'velrato_ref_stg');"
                    Using adapter As New SqlClient.SqlDataAdapter(command)
                        adapter.Fill(proof)
                    End Using
                End Using
            End Using
        Catch
            ' Any failure to connect or run the proof is reported as CopyMissing with the reason
            ' "unreachable".
            Return Refuse(VelratoReferenceEnterStatus.CopyMissing, "unreachable", CopyMissingLine)
        End Try
        ' Four result sets with exactly one row in the first are required. Anything else is
        ' NotAReference with the reason "shape".
        If proof.Tables.Count < 4 OrElse proof.Tables(0).Rows.Count <> 1 Then Return Refuse(VelratoReferenceEnterStatus.NotAReference, "shape", CopyNotReadyLine)
        Dim row As DataRow = proof.Tables(0).Rows(0)
        Dim marker As String = If(row.IsNull("marker"), String.Empty, Convert.ToString(row("marker"), CultureInfo.InvariantCulture))
        Dim marked As String = If(row.IsNull("marked"), String.Empty, Convert.ToString(row("marked"), CultureInfo.InvariantCulture))
        Dim engineDb As String = Convert.ToString(row("db"), CultureInfo.InvariantCulture)
        Dim machine As String = Convert.ToString(row("machine"), CultureInfo.InvariantCulture)
        ' The marker must match exactly. Both the recorded name and the engine's DB_NAME must
        ' equal the location's database name, ignoring case, so a copy restored under another name
        ' is refused.
        If Not String.Equals(marker, "VELRATO-REFERENCE-COPY-V1", StringComparison.Ordinal) OrElse
           Not String.Equals(marked, expectedName, StringComparison.OrdinalIgnoreCase) OrElse
           Not String.Equals(engineDb, expectedName, StringComparison.OrdinalIgnoreCase) Then Return Refuse(VelratoReferenceEnterStatus.NotAReference, "marker", CopyNotReadyLine)
        ' The server's machine name must equal this computer's name, so a copy served from another
        ' machine is refused.
        If Not String.Equals(machine, Environment.MachineName, StringComparison.OrdinalIgnoreCase) Then Return Refuse(VelratoReferenceEnterStatus.NotAReference, "machine", CopyNotReadyLine)
        Dim policy As VelratoReferencePolicy = VelratoReferencePolicy.Load()
        ' Each table returned here lacks a complete row guard. The table passes only if the policy
        ' gives a reason to allow it; otherwise the result is GuardIncomplete.
        For Each tableRow As DataRow In proof.Tables(1).Rows
            Dim schema As String = Convert.ToString(tableRow("sch"), CultureInfo.InvariantCulture)
            Dim table As String = Convert.ToString(tableRow("tbl"), CultureInfo.InvariantCulture)
            If policy.GuardAllowReason(schema, table) Is Nothing Then Return Refuse(VelratoReferenceEnterStatus.GuardIncomplete, "guard-table", CopyNotReadyLine)
        Next
        ' Exactly one enabled database-level DDL guard trigger must exist. A count of zero, or
        ' more than one, is refused.
        If Convert.ToInt32(proof.Tables(2).Rows(0)("n"), CultureInfo.InvariantCulture) <> 1 Then Return Refuse(VelratoReferenceEnterStatus.GuardIncomplete, "guard-ddl", CopyNotReadyLine)
        ' GuardTablesChecked is the count of all user tables outside the two reference schemas,
        ' not only the unguarded ones.
        Return New VelratoReferenceEnterResult() With {.Status = VelratoReferenceEnterStatus.Ok, .Reason = "ok",
               .GuardTablesChecked = Convert.ToInt32(proof.Tables(3).Rows(0)("n"), CultureInfo.InvariantCulture)}
    End Function

    ''' <summary>يُعيد تحميل المستخدم والبند والسياق من نسخة القراءة فقط. النتيجة = الاستنتاج.</summary>
    Friend Shared Function LoadSession(ByVal userNo As Long) As VelratoReferenceEnterResult
        ' Cached data and permission decisions from any earlier session are discarded before the
        ' new user is loaded from the copy.
        VelratoReadOnlyDataLoader.ClearSessionCache()
        SilaPermissionEvaluator.Invalidate()
        Dim userText As String = userNo.ToString(CultureInfo.InvariantCulture)
        ' The module user is set before the queries below run.
        TelvaBexModule.User = userText

        Dim treeDt As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTable("SELECT * FROM TblTreeStatic", 30)
        FrmLogin.ReplaceDbNullValues(treeDt)
        ' Without a row in TblTreeStatic the session cannot load, so the result is SettingsMissing
        ' with the reason "tree".
        If treeDt Is Nothing OrElse treeDt.Rows.Count = 0 Then Return Refuse(VelratoReferenceEnterStatus.SettingsMissing, "tree", CopyNotReadyLine)
        TelvaBexModule.TreeDt = treeDt
        TelvaBexModule.TreeDr = treeDt.Rows(0)

        ' By default only company-level settings rows are used, meaning rows whose ProgGroupNo is
        ' null or 0.
        Dim groupFilter As String = " WHERE ISNULL(ProgGroupNo,0)=0"
        If SilaOfflineActor.IsSilaAdministrator(userNo) Then
            ' The administrator has no user or security rows. UserDt and UserDr are cleared, and
            ' the group filter stays at company level.
            TelvaBexModule.UserDt = Nothing
            TelvaBexModule.UserDr = Nothing
            TelvaBexModule.UserCaption = "Administrator"
        Else
            ' userText comes from a Long, so the quoted literal holds only digits and an optional
            ' minus sign.
            Dim userDt As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTable("SELECT * FROM TblSecurity a JOIN TblUser b ON a.GroupNo=b.GroupNo WHERE b.UserNo=N'" & userText & "'", 30)
            FrmLogin.ReplaceDbNullValues(userDt)
            ' A user missing from the copy gets its own message, which explains that the copy
            ' predates the user.
            If userDt Is Nothing OrElse userDt.Rows.Count = 0 Then Return Refuse(VelratoReferenceEnterStatus.UserMissing, "user", UserMissingLine)
            TelvaBexModule.UserDt = userDt
            TelvaBexModule.UserDr = userDt.Rows(0)
            TelvaBexModule.UserCaption = Convert.ToString(TelvaBexModule.UserDr("UserName"), CultureInfo.InvariantCulture).Trim()
            SilaLegacyPermissionProjection.Apply(TelvaBexModule.UserDr, userNo)
            ' For example, a GroupNo of 3 makes the filter " WHERE ProgGroupNo=3". A GroupNo of 0
            ' keeps the company-level filter.
            If Dec(TelvaBexModule.UserDr("GroupNo")) <> 0D Then
                groupFilter = " WHERE ProgGroupNo=" & Dec(TelvaBexModule.UserDr("GroupNo")).ToString(CultureInfo.InvariantCulture)
            End If
        End If

        Dim progDt As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTable("SELECT TOP(1) * FROM TblProgSetting" & groupFilter & " ORDER BY IDNumber", 30)
        FrmLogin.ReplaceDbNullValues(progDt)
        ' If the group has no settings row of its own, the first company-level row by IDNumber is
        ' used instead.
        If progDt Is Nothing OrElse progDt.Rows.Count = 0 Then
            progDt = VelratoReadOnlyDataLoader.ExecuteDataTable("SELECT TOP(1) * FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber", 30)
            FrmLogin.ReplaceDbNullValues(progDt)
        End If
        If progDt Is Nothing OrElse progDt.Rows.Count = 0 Then Return Refuse(VelratoReferenceEnterStatus.SettingsMissing, "settings", CopyNotReadyLine)
        TelvaBexModule.ProgDt = progDt
        TelvaBexModule.ProgDr = progDt.Rows(0)
        ' This runs only when the column exists and the chosen row is group-specific. The company
        ' row is looked up and passed, or Nothing is passed if that row is absent.
        If TelvaBexModule.ProgDr.Table.Columns.Contains("DocumentClassificationEnabled") AndAlso Dec(TelvaBexModule.ProgDr("ProgGroupNo")) <> 0D Then
            Using companyDt As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTable("SELECT TOP(1) * FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber", 30)
                FrmLogin.ReplaceDbNullValues(companyDt)
                SilaDocumentClassification.ApplyCompanySetting(TelvaBexModule.ProgDr, If(companyDt.Rows.Count > 0, companyDt.Rows(0), Nothing))
            End Using
        End If

        TelvaBexModule.SysCurrID = TelvaBexModule.OBJ.ToDec(TelvaBexModule.ProgDr("CurrID"), Nothing)
        Dim currText As String = Dec(TelvaBexModule.ProgDr("CurrID")).ToString(CultureInfo.InvariantCulture)
        ' MultiCurr is 1 when any TblQaid row with Del not equal to 1 uses a currency other than
        ' the settings currency. If no row comes back, the currency name and flag keep their
        ' previous values.
        Dim currDt As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTable("SELECT (SELECT TOP(1) CurrName FROM TblCurrency WHERE CurrID=" & currText & ") AS CurrName, CASE WHEN EXISTS(SELECT TOP(1) CurrID FROM TblQaid WHERE CurrID<>" & currText & " AND Del<>1) THEN 1 ELSE 0 END AS MultiCurr", 30)
        If currDt IsNot Nothing AndAlso currDt.Rows.Count > 0 Then
            TelvaBexModule.SysCurrName = If(IsDBNull(currDt.Rows(0)("CurrName")), "", currDt.Rows(0)("CurrName").ToString())
            TelvaBexModule.IsSysMultiCurr = Dec(currDt.Rows(0)("MultiCurr")) = 1D
        End If
        ' An empty or "0" default unit falls back to the fixed Arabic default unit text.
        Dim defUnity As String = Convert.ToString(TelvaBexModule.ProgDr("DefultUnity"), CultureInfo.InvariantCulture)
        If defUnity <> "" AndAlso defUnity <> "0" Then TelvaBexModule.SysDefultUnity = TelvaBexModule.ProgDr("DefultUnity") Else TelvaBexModule.SysDefultUnity = "قطعة"
        Return New VelratoReferenceEnterResult() With {.Status = VelratoReferenceEnterStatus.Ok, .Reason = "ok"}
    End Function

    ''' <summary>
    ''' Converts through OBJ.ToDec first, then to Decimal with the invariant culture, so the
    ''' comparisons above can use a plain 0D.
    ''' </summary>
    Private Shared Function Dec(ByVal value As Object) As Decimal
        Return Convert.ToDecimal(TelvaBexModule.OBJ.ToDec(value, Nothing), CultureInfo.InvariantCulture)
    End Function
End Class
