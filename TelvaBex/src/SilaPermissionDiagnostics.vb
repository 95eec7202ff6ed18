''' <summary>
''' تشخيص معمّق ومسبباته:
''' تفسير صلاحيات كل مستخدم (مسموح/ممنوع ومن أين)، حالة التفعيل
''' (ظل/مُفعّل/غير مرحّل)، التفعيل اليدوي بعد فحص ناجح، ومقارنة جدول
''' الصلاحيات العددي بالنظام الجديد لكل مجموعة صلاحيات.
''' </summary>
Public NotInheritable Class SilaPermissionDiagnostics
    Public Const StateShadow As String = "Shadow"
    Public Const StateEnforced As String = "Enforced"
    Public Const StateNotMigrated As String = "NotMigrated"

    ''' <summary>
    ''' The private constructor means the class is never instantiated, so every member is called
    ''' through the class name.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>يفسر لكل صلاحية في الكتالوج لماذا هي مسموحة أو ممنوعة للمستخدم.</summary>
    Public Shared Function ExplainUser(userNo As Long, Optional connectionString As String = Nothing) As List(Of VelratoPermissionExplanation)
        ' The subject is built from two sources: the legacy group row and the evaluator snapshot
        ' for the same user. LoadLegacyRow returns Nothing when the user number is zero, when
        ' there is no connection, or when no group row matches.
        Dim subject = SilaPermissionSubject.ForUser(userNo, LoadLegacyRow(userNo, connectionString), SilaPermissionEvaluator.LoadSnapshot(userNo))
        Dim result As New List(Of VelratoPermissionExplanation)()
        For Each definition In SilaPermissionCatalog.All
            ' Each catalog definition is evaluated once, so the result has exactly one explanation
            ' row per catalog entry. That includes entries the evaluator does not recognise, which
            ' BuildExplanation labels UnknownPermission.
            Dim decision = SilaPermissionEvaluator.EvaluateFor(subject, definition.PermissionKey, True)
            result.Add(BuildExplanation(definition, decision))
        Next
        ' The rows are sorted by module order and then by the order within the module. This keeps
        ' the permissions of one module together in the order the catalog gives them.
        Return result.OrderBy(Function(item) item.AppOrder).ThenBy(Function(item) item.SortOrder).ToList()
    End Function

    ''' <summary>يبني صف التفسير من قرار المحرك ومن غياب الترخيص عن الوحدة.</summary>
    Friend Shared Function BuildExplanation(definition As VelratoPermissionDefinition,
                                            decision As VelratoPermissionDecision) As VelratoPermissionExplanation
        ' A Nothing decision is treated as an unknown permission, and the allowed flag further
        ' down becomes False.
        Dim reason = If(decision Is Nothing, "UnknownPermission", decision.Reason)
        ' The engine's ScopeUnavailable is split in two by checking the module scope. For example,
        ' if the definition's ScopeTag is available, the cause must be the company activity type
        ' and the code becomes ActivityHidden. If the scope is not available, the code becomes
        ' LicenseUnavailable.
        If String.Equals(reason, "ScopeUnavailable", StringComparison.Ordinal) Then
            reason = If(VelratoModuleAccessService.ScopeAvailable(definition.ScopeTag), "ActivityHidden", "LicenseUnavailable")
        End If
        Dim allowed = decision IsNot Nothing AndAlso decision.ExecuteAllowed
        ' These three codes mean the permission cannot be used here at all. Status only says
        ' unavailable when the permission is also not allowed, because the allowed check comes
        ' first.
        Dim unavailable = reason = "ActivityHidden" OrElse reason = "LicenseUnavailable" OrElse reason = "LicenseDenied"
        ' When FullCaption is blank, the short Caption is used instead. The same fallback appears
        ' in the equivalence report.
        Dim fullCaption = If(String.IsNullOrWhiteSpace(definition.FullCaption), definition.Caption, definition.FullCaption)
        Dim legacyFields = String.Join("، ", definition.LegacyFields)
        Return New VelratoPermissionExplanation With {
            .PermissionKey = definition.PermissionKey,
            .AppCaption = definition.ModuleCaption,
            .FullCaption = fullCaption,
            .LegacyFields = legacyFields,
            .Allowed = allowed,
            .Status = If(allowed, "مسموحة", If(unavailable, "غير متاحة", "ممنوعة")),
            .ReasonCode = reason,
            .ReasonText = ReasonText(reason, allowed),
            .AppOrder = definition.ModuleOrder,
            .SortOrder = definition.SortOrder,
            .SearchText = FrmSecurity.NormalizePermissionSearch(definition.ModuleCaption & " " & fullCaption & " " & definition.PermissionKey & " " & String.Join(" ", definition.LegacyFields))
        }
    End Function

    ''' <summary>النص العربي لمسبب القرار.</summary>
    Public Shared Function ReasonText(reasonCode As String, allowed As Boolean) As String
        ' Only ShadowMismatch and the fallback branch depend on the allowed flag. Any code not
        ' listed, including an empty string, falls to Case Else and gets the generic group
        ' wording.
        Select Case reasonCode
            Case "Administrator" : Return "مدير النظام: كل الصلاحيات مفتوحة له."
            Case "LicenseUnavailable" : Return "غير مشمولة في ترخيص هذه النسخة."
            Case "ActivityHidden" : Return "مخفية لأن نوع نشاط الشركة لا يستعملها."
            Case "LicenseDenied" : Return "مسموحة للمستخدم، لكن الترخيص لا يسمح بتنفيذها."
            Case "UserDeny" : Return "ممنوعة باستثناء خاص لهذا المستخدم."
            Case "UserAllow" : Return "مسموحة باستثناء خاص لهذا المستخدم."
            Case "RoleAllow" : Return "مسموحة من مجموعة الصلاحيات أو أحد أدواره."
            Case "RoleDeny" : Return "غير ممنوحة في مجموعة الصلاحيات ولا في أدواره."
            Case "ShadowMismatch" : Return If(allowed, "مسموحة الآن، ويمنعها النظام الجديد عند تفعيله.", "ممنوعة الآن، ويسمح بها النظام الجديد عند تفعيله.")
            Case "ShadowRoleAllow" : Return "مسموحة لهذا النوع من المستندات في مجموعة الصلاحيات."
            Case "ShadowRoleDeny" : Return "ممنوعة لهذا النوع من المستندات في مجموعة الصلاحيات."
            Case "ResourceAccessDenied" : Return "ممنوعة لأن الدخول إلى الشاشة نفسها ممنوع."
            Case "UnknownPermission" : Return "غير معرّفة في قائمة الصلاحيات."
            Case Else : Return If(allowed, "مسموحة في مجموعة الصلاحيات.", "غير ممنوحة في مجموعة الصلاحيات.")
        End Select
    End Function

    ''' <summary>يحمّل صف مجموعة الصلاحيات للمستخدم.</summary>
    Friend Shared Function LoadLegacyRow(userNo As Long, Optional connectionString As String = Nothing) As DataRow
        ' User number zero returns Nothing without opening a connection.
        If userNo = 0 Then Return Nothing
        Dim database = SilaPermissionV2SchemaService.ResolveConnectionString(connectionString)
        If String.IsNullOrWhiteSpace(database) Then Return Nothing
        Dim table As New DataTable()
        Using connection As New SqlClient.SqlConnection(database)
            ' The user's group row is reached through TblUser.GroupNo, and the user number is
            ' passed as a parameter.
            Using command As New SqlClient.SqlCommand("SELECT * FROM TblSecurity a JOIN TblUser b ON a.GroupNo=b.GroupNo WHERE b.UserNo=@user", connection)
                Using adapter As New SqlClient.SqlDataAdapter(command)
                    ' The parameter is added before Fill runs. The data adapter opens and closes
                    ' the connection itself, so there is no explicit Open here.
                    command.Parameters.AddWithValue("@user", userNo)
                    adapter.Fill(table)
                End Using
            End Using
        End Using
        ' Only the first matching row is used, and an empty result gives Nothing.
        Return If(table.Rows.Count > 0, table.Rows(0), Nothing)
    End Function

    ''' <summary>حالة التفعيل الحالية في هذه القاعدة.</summary>
    Public Shared Function EnforcementState(Optional connectionString As String = Nothing) As String
        Dim database = SilaPermissionV2SchemaService.ResolveConnectionString(connectionString)
        ' EnsureSchema reports success with an empty string. Any returned text, or a missing
        ' connection string, is reported as NotMigrated rather than raised as an error.
        If String.IsNullOrWhiteSpace(database) OrElse SilaPermissionV2SchemaService.EnsureSchema(database, 0L) <> String.Empty Then
            Return StateNotMigrated
        End If
        Using connection As New SqlClient.SqlConnection(database)
            ' The state is kept in the Notes text of the migration row for version 2.
            ' SetEnforcement edits the same row.
            Using command As New SqlClient.SqlCommand("SELECT TOP(1) ISNULL(Notes,N'') FROM dbo.TblSecurityMigrationState WHERE MigrationVersion=@version", connection)
                command.Parameters.AddWithValue("@version", 2)
                connection.Open()
                Dim value = command.ExecuteScalar()
                ' A missing row counts as not migrated.
                If value Is Nothing OrElse IsDBNull(value) Then Return StateNotMigrated
                ' The marker is found anywhere in Notes, ignoring case. Without the marker,
                ' including when Notes is empty, the state is Enforced.
                Return If(Convert.ToString(value).IndexOf("[ShadowOnly]", StringComparison.OrdinalIgnoreCase) >= 0, StateShadow, StateEnforced)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' يقارن كل صلاحية بكل مجموعة صلاحيات. القراءتان اختباريتان فقط فلا
    ''' يتغير سلوك النظام خلال الفحص. المقارنة لا تفرض تساوي التدبير بل
    ''' تحسب النتيجة النهائية: مستند لا يتحقق شرطه لا يعتبر تناقضاً.
    ''' </summary>
    Public Shared Function BuildEquivalenceReport(Optional connectionString As String = Nothing) As VelratoPermissionEquivalenceReport
        ' The report object is always returned. Failures are signalled through ErrorMessage
        ' instead of an exception.
        Dim report As New VelratoPermissionEquivalenceReport()
        Dim database = SilaPermissionV2SchemaService.ResolveConnectionString(connectionString)
        If String.IsNullOrWhiteSpace(database) Then
            report.ErrorMessage = "لا يوجد اتصال بقاعدة البيانات."
            Return report
        End If
        Dim problem = SilaPermissionV2SchemaService.EnsureSchema(database, 0L)
        If problem <> String.Empty Then
            report.ErrorMessage = problem
            Return report
        End If
        Try
            ' Legacy groups with GroupNo null or not above zero are left out of the comparison.
            Dim legacyTable = FillTable(database, "SELECT * FROM dbo.TblSecurity WHERE ISNULL(GroupNo,0)>0", Nothing)
            Dim lookupAllowedTable = FillTable(database, "SELECT GroupNo,PermissionKey FROM dbo.TblSecurityPermission WHERE IsAllowed=1", Nothing)
            ' A group counts as configured in the new system if it has any permission rows, or a
            ' data scope row with PrincipalType 1. UNION removes duplicate group numbers.
            Dim groupTable = FillTable(database, "SELECT GroupNo FROM dbo.TblSecurityPermission UNION SELECT PrincipalID FROM dbo.TblSecurityDataScope WHERE PrincipalType=1", Nothing)
            ' The allowed keys are indexed per group so that each group's lookup below is a single
            ' dictionary read. Key matching ignores case.
            Dim lookupAllowedByGroup As New Dictionary(Of Long, HashSet(Of String))()
            For Each allowed As DataRow In lookupAllowedTable.Rows
                Dim groupNo = Convert.ToInt64(allowed("GroupNo"), Globalization.CultureInfo.InvariantCulture)
                If Not lookupAllowedByGroup.ContainsKey(groupNo) Then
                    lookupAllowedByGroup(groupNo) = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                End If
                lookupAllowedByGroup(groupNo).Add(Convert.ToString(allowed("PermissionKey")))
            Next
            Dim configured = New HashSet(Of Long)(groupTable.Rows.Cast(Of DataRow)().Select(Function(row) Convert.ToInt64(row(0), Globalization.CultureInfo.InvariantCulture)))
            Dim governedTable = FillTable(database, "SELECT DISTINCT TargetID FROM dbo.TblSecurityAudit WHERE TargetType=N'Role' AND ActionName=N'SaveRoleActions'", Nothing)
            ' المجموعات التي لها مصدر تدبير ثانٍ بعد تبويبات المجموعة: تُعرف
            ' من سجل الحفظ الصادر عن شاشة إدارة التدبير (SaveRoleActions).
            Dim governedAtSecondSource = New HashSet(Of Long)(governedTable.Rows.Cast(Of DataRow)().Select(Function(row) Convert.ToInt64(row(0), Globalization.CultureInfo.InvariantCulture)))
            ' Only definitions backed by at least one legacy column are compared. Hidden entries
            ' are kept only if they derive from another key. PermissionsChecked counts this list
            ' once, not once per group.
            Dim definitions = SilaPermissionCatalog.All.Where(Function(item) item.LegacyFields.Length > 0 AndAlso (Not item.Hidden OrElse item.DerivedFromKey <> String.Empty)).ToList()
            report.PermissionsChecked = definitions.Count
            For Each legacy As DataRow In legacyTable.Rows
                Dim groupNo = Convert.ToInt64(legacy("GroupNo"), Globalization.CultureInfo.InvariantCulture)
                ' A legacy group with no configuration in the new system is counted and skipped.
                ' Comparing it would report every legacy allow as a difference.
                If Not configured.Contains(groupNo) Then
                    report.GroupsNotConfigured += 1
                    Continue For
                End If
                report.GroupsChecked += 1
                Dim lookupAllowedKeys As HashSet(Of String) = Nothing
                ' A group configured only through a data scope has no allowed keys. It gets an
                ' empty set, so each permission its legacy row allows shows up as a difference.
                If Not lookupAllowedByGroup.TryGetValue(groupNo, lookupAllowedKeys) Then lookupAllowedKeys = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                For Each definition In definitions
                    ' A definition is skipped for this group when none of its legacy columns exist
                    ' in the TblSecurity row.
                    If Not definition.LegacyFields.Any(Function(value) legacy.Table.Columns.Contains(value)) Then Continue For
                    Dim newAllowed = lookupAllowedKeys.Contains(definition.PermissionKey)
                    Dim legacyAllowed = SilaPermissionV2SchemaService.LegacyAllowed(legacy, definition, False)
                    ' For refinable permissions of a group saved through SaveRoleActions, the
                    ' legacy value is ANDed with the new one. For example, legacy 1 with new False
                    ' becomes False, equal, and no difference is reported. Legacy 0 with new True
                    ' still differs.
                    If definition.ShadowRefinable AndAlso governedAtSecondSource.Contains(groupNo) Then legacyAllowed = legacyAllowed AndAlso newAllowed
                    If legacyAllowed <> newAllowed Then
                        report.Differences.Add(New VelratoPermissionEquivalenceDifference With {
                            .TargetType = "مجموعة",
                            .TargetID = groupNo,
                            .TargetName = Convert.ToString(If(legacy.Table.Columns.Contains("GroupName"), legacy("GroupName"), groupNo)),
                            .PermissionKey = definition.PermissionKey,
                            .FullCaption = If(String.IsNullOrWhiteSpace(definition.FullCaption), definition.Caption, definition.FullCaption),
                            .LegacyFields = String.Join("، ", definition.LegacyFields),
                            .LegacyAllowed = legacyAllowed,
                            .NewAllowed = newAllowed,
                            .Description = If(legacyAllowed, "مسموحة اليوم وستُمنع بعد التفعيل", "ممنوعة اليوم وستُسمح بعد التفعيل")})
                    End If
                Next
            Next
            ' The LEFT JOIN keeps overrides whose user row is missing, with an empty name. Every
            ' Effect=1 override is added as a difference whether or not the group already allows
            ' the key.
            Dim userOverrideTable = FillTable(database, "SELECT o.UserNo,o.PermissionKey,ISNULL(u.UserName,N'') UserName FROM dbo.TblUserPermissionOverride o LEFT JOIN dbo.TblUser u ON u.UserNo=o.UserNo WHERE o.Effect=1", Nothing)
            For Each grant As DataRow In userOverrideTable.Rows
                ' سماح خاص للمستخدم في النظام الجديد لا يقابله مفتاح في القديم:
                ' هو إضافة وليس فرقاً، لكنه يجب أن يظهر لأنه يتغيّر حين ينسف التفعيل.
                Dim definition = SilaPermissionCatalog.Find(Convert.ToString(grant("PermissionKey")))
                ' A key that is not in the catalog is shown using the raw key as its caption, with
                ' no legacy columns.
                Dim fullCaption = If(definition Is Nothing, Convert.ToString(grant("PermissionKey")), If(String.IsNullOrWhiteSpace(definition.FullCaption), definition.Caption, definition.FullCaption))
                report.Differences.Add(New VelratoPermissionEquivalenceDifference With {
                    .TargetType = "مستخدم",
                    .TargetID = Convert.ToInt64(grant("UserNo"), Globalization.CultureInfo.InvariantCulture),
                    .TargetName = Convert.ToString(grant("UserName")),
                    .PermissionKey = Convert.ToString(grant("PermissionKey")),
                    .FullCaption = fullCaption,
                    .LegacyFields = If(definition Is Nothing, String.Empty, String.Join("، ", definition.LegacyFields)),
                    .LegacyAllowed = False,
                    .NewAllowed = True,
                    .Description = "سماح خاص لا يُطبق اليوم ويُطبق بعد التفعيل"})
            Next
            Using connection As New SqlClient.SqlConnection(database)
                ' This counts ShadowDifference audit entries from the last 14 days, using UTC
                ' time. It is informational and does not add to Differences.
                Using command As New SqlClient.SqlCommand("SELECT COUNT(*) FROM dbo.TblSecurityAudit WHERE ActionName=N'ShadowDifference' AND CreatedAt>=DATEADD(day,-14,SYSUTCDATETIME())", connection)
                    connection.Open()
                    report.RecentShadowDifferences = Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
                End Using
            End Using
        Catch ex As Exception
            ' Any failure becomes the report's error text. Counts and differences gathered before
            ' the failure stay in the report.
            report.ErrorMessage = "تعذر إكمال فحص التطابق: " & ex.Message
        End Try
        Return report
    End Function

    ''' <summary>
    ''' التفعيل اليدوي. لا يتم إلا لمدير النظام مع قاعدة مرحّلة، ويُرفض
    ''' ما لم يكن الفحص ناتجاً نظيفاً. النتيجة نص السبب أو فارغ عند النجاح.
    ''' </summary>
    Public Shared Function SetEnforcement(enable As Boolean, actorUserNo As Long, Optional connectionString As String = Nothing) As String
        ' Only the administrator may switch modes, and this check runs before any database access.
        If Not SilaWorkspaceEffectiveAccessPolicy.IsAdministrator(actorUserNo) Then
            Return "تفعيل نظام الصلاحيات الجديد أو إيقافه متاح لمدير النظام فقط."
        End If
        Dim database = SilaPermissionV2SchemaService.ResolveConnectionString(connectionString)
        ' The state is read first. A database that is not migrated cannot change mode, because no
        ' version 2 row was found.
        Dim current = EnforcementState(database)
        If current = StateNotMigrated Then Return "لم تُرحّل صلاحيات هذه القاعدة بعد، فلا يمكن تغيير وضعها."
        ' Asking for the mode that is already active returns an empty string, which is success,
        ' and writes nothing, not even an audit row.
        If enable AndAlso current = StateEnforced Then Return String.Empty
        If Not enable AndAlso current = StateShadow Then Return String.Empty
        If enable Then
            ' Only enabling requires a successful, clean equivalence report. Disabling back to
            ' shadow is allowed regardless of differences.
            Dim report = BuildEquivalenceReport(database)
            If report.ErrorMessage <> String.Empty Then Return report.ErrorMessage
            If Not report.IsClean Then Return "لا يمكن التفعيل: يوجد " & report.Differences.Count.ToString(Globalization.CultureInfo.InvariantCulture) & " فرق بين النظامين. عالجها من شاشة الصلاحيات ثم أعد الفحص."
        End If
        Using connection As New SqlClient.SqlConnection(database)
            connection.Open()
            Using transaction = connection.BeginTransaction()
                ' Enabling removes the marker and trims the leading space left behind. Disabling
                ' prefixes the marker only when it is absent, because the LIKE pattern escapes the
                ' bracket to match the literal text. The result is cut to 1000 characters.
                Dim sql = If(enable,
                    "UPDATE dbo.TblSecurityMigrationState SET Notes=LTRIM(REPLACE(ISNULL(Notes,N''),N'[ShadowOnly]',N'')) WHERE MigrationVersion=@version",
                    "UPDATE dbo.TblSecurityMigrationState SET Notes=LEFT(N'[ShadowOnly] '+ISNULL(Notes,N''),1000) WHERE MigrationVersion=@version AND ISNULL(Notes,N'') NOT LIKE N'%[[]ShadowOnly]%'")
                Using command As New SqlClient.SqlCommand(sql, connection, transaction)
                    command.Parameters.AddWithValue("@version", 2)
                    command.ExecuteNonQuery()
                End Using
                ' The audit row is written in the same transaction, so the mode change and its
                ' record commit or fail together.
                Using audit As New SqlClient.SqlCommand("INSERT dbo.TblSecurityAudit(ActorUserNo,TargetType,TargetID,PermissionKey,OldValue,NewValue,ActionName) VALUES(@actor,N'System',0,NULL,@old,@new,@action)", connection, transaction)
                    audit.Parameters.AddWithValue("@actor", actorUserNo)
                    audit.Parameters.AddWithValue("@old", If(enable, StateShadow, StateEnforced))
                    audit.Parameters.AddWithValue("@new", If(enable, StateEnforced, StateShadow))
                    audit.Parameters.AddWithValue("@action", If(enable, "EnforcementOn", "EnforcementOff"))
                    audit.ExecuteNonQuery()
                End Using
                transaction.Commit()
            End Using
        End Using
        ' The evaluator is invalidated only after the commit. There is no Try in this method, so
        ' database exceptions reach the caller and skip this line.
        SilaPermissionEvaluator.Invalidate()
        Return String.Empty
    End Function

    ''' <summary>
    ''' يوحّد العمود القديم مع صفّ الصلاحية الجديدة لمجموعة واحدة، ويكتب
    ''' التغيير في السجل كي يبقى أثرياً. مخرج من الفرق لا حقن فرق.
    ''' </summary>
    Public Shared Function ReconcileLegacyFromNew(groupNo As Long, permissionKey As String, actorUserNo As Long, Optional connectionString As String = Nothing) As String
        ' As with SetEnforcement, the administrator check runs before the catalog or the database
        ' is touched.
        If Not SilaWorkspaceEffectiveAccessPolicy.IsAdministrator(actorUserNo) Then Return "مطابقة الصلاحيات متاحة لمدير النظام فقط."
        Dim definition = SilaPermissionCatalog.Find(permissionKey)
        If definition Is Nothing OrElse definition.LegacyFields.Length = 0 Then Return "الصلاحية غير معرّفة أو ليس لها عمود في مجموعة الصلاحيات."
        ' A legacy column also listed by another catalog entry is refused. Writing it would
        ' silently change that other permission's legacy value. The count is above one because the
        ' definition itself is always among the matches.
        Dim sharedColumns = definition.LegacyFields.Where(Function(field) SilaPermissionCatalog.All.Where(Function(item) item.LegacyFields.Contains(field, StringComparer.OrdinalIgnoreCase)).Count() > 1).ToList()
        If sharedColumns.Count > 0 Then Return "العمود " & String.Join("، ", sharedColumns) & " يخدم أكثر من صلاحية؛ عدّلها من شاشة الصلاحيات."
        Dim database = SilaPermissionV2SchemaService.ResolveConnectionString(connectionString)
        If String.IsNullOrWhiteSpace(database) Then Return "لا يوجد اتصال بقاعدة البيانات."
        Try
            Using connection As New SqlClient.SqlConnection(database)
                connection.Open()
                Using transaction = connection.BeginTransaction()
                    Dim valueObject As Object
                    ' The new system's value for this group and key is read inside the
                    ' transaction. A missing row or NULL makes allowed False, so the legacy column
                    ' is written as 0.
                    Using command As New SqlClient.SqlCommand("SELECT IsAllowed FROM dbo.TblSecurityPermission WHERE GroupNo=@group AND PermissionKey=@key", connection, transaction)
                        command.Parameters.AddWithValue("@group", groupNo)
                        command.Parameters.AddWithValue("@key", definition.PermissionKey)
                        valueObject = command.ExecuteScalar()
                    End Using
                    Dim allowed = valueObject IsNot Nothing AndAlso Not IsDBNull(valueObject) AndAlso Convert.ToBoolean(valueObject, Globalization.CultureInfo.InvariantCulture)
                    Dim columns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                    ' The real column list of TblSecurity is loaded so that fields and aliases
                    ' absent from this database are skipped instead of failing.
                    Using command As New SqlClient.SqlCommand("SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_SCHEMA='dbo' AND TABLE_NAME='TblSecurity'", connection, transaction)
                        Using reader = command.ExecuteReader()
                            While reader.Read()
                                columns.Add(reader.GetString(0))
                            End While
                        End Using
                    End Using
                    Dim changedRows = 0
                    ' Each legacy field is written together with its alias from LegacyColumnAlias.
                    ' Blank names are dropped and duplicates are removed, ignoring case. For
                    ' example, field A with alias B, where both exist, gives two updates and two
                    ' audit rows.
                    For Each field In definition.LegacyFields.Concat(definition.LegacyFields.Select(Function(item) SilaPermissionCatalog.LegacyColumnAlias(item))).Where(Function(item) Not String.IsNullOrWhiteSpace(item)).Distinct(StringComparer.OrdinalIgnoreCase)
                        If Not columns.Contains(field) Then Continue For
                        ' Column names cannot be parameters, so the name is bracket-quoted with
                        ' any closing bracket doubled. It has already been matched against
                        ' INFORMATION_SCHEMA.
                        Dim quoted = "[" & field.Replace("]", "]]") & "]"
                        Dim oldObject As Object
                        ' The previous value is read as text of at most 20 characters only for the
                        ' audit OldValue.
                        Using command As New SqlClient.SqlCommand("SELECT CONVERT(nvarchar(20)," & quoted & ") FROM dbo.TblSecurity WHERE GroupNo=@group", connection, transaction)
                            command.Parameters.AddWithValue("@group", groupNo)
                            oldObject = command.ExecuteScalar()
                        End Using
                        Using update As New SqlClient.SqlCommand("UPDATE dbo.TblSecurity SET " & quoted & "=@value WHERE GroupNo=@group", connection, transaction)
                            update.Parameters.AddWithValue("@value", If(allowed, 1, 0))
                            update.Parameters.AddWithValue("@group", groupNo)
                            ' changedRows adds up the affected rows from every column update. It
                            ' stays zero when the group row does not exist.
                            changedRows += update.ExecuteNonQuery()
                        End Using
                        Using audit As New SqlClient.SqlCommand("INSERT dbo.TblSecurityAudit(ActorUserNo,TargetType,TargetID,PermissionKey,OldValue,NewValue,ActionName) VALUES(@actor,N'Role',@group,@key,@old,@new,N'ReconcileLegacy')", connection, transaction)
                            audit.Parameters.AddWithValue("@actor", actorUserNo)
                            audit.Parameters.AddWithValue("@group", groupNo)
                            audit.Parameters.AddWithValue("@key", definition.PermissionKey)
                            ' A NULL previous value is stored as NULL in the audit instead of an
                            ' empty string.
                            audit.Parameters.AddWithValue("@old", If(oldObject IsNot Nothing AndAlso Not IsDBNull(oldObject), Convert.ToString(oldObject, Globalization.CultureInfo.InvariantCulture), DBNull.Value))
                            audit.Parameters.AddWithValue("@new", If(allowed, "1", "0"))
                            audit.ExecuteNonQuery()
                        End Using
                    Next
                    ' If nothing changed, the rollback also discards any audit rows already
                    ' inserted for a missing group.
                    If changedRows = 0 Then
                        transaction.Rollback()
                        Return "لم توجد مجموعة الصلاحيات أو عمودها في هذه القاعدة."
                    End If
                    transaction.Commit()
                End Using
            End Using
            ' The evaluator is invalidated only on the committed path. Both rejection and
            ' exception return before this point.
            SilaPermissionEvaluator.Invalidate()
            Return String.Empty
        Catch ex As Exception
            ' An exception leaves the transaction uncommitted, and disposing it rolls the work
            ' back. The message is returned as text instead of being raised.
            Return "تعذرت المطابقة: " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' FillTable is a shared query helper: it adds optional parameters and fills a new table. The
    ''' adapter opens the connection itself. Every call in this class passes Nothing for the
    ''' parameters.
    ''' </summary>
    Private Shared Function FillTable(connectionString As String, sql As String, parameters As IDictionary(Of String, Object)) As DataTable
        Dim table As New DataTable()
        Using connection As New SqlClient.SqlConnection(connectionString)
            Using command As New SqlClient.SqlCommand(sql, connection)
                Using adapter As New SqlClient.SqlDataAdapter(command)
                    If parameters IsNot Nothing Then
                        For Each parameter In parameters
                            command.Parameters.AddWithValue(parameter.Key, parameter.Value)
                        Next
                    End If
                    adapter.Fill(table)
                End Using
            End Using
        End Using
        Return table
    End Function
End Class
