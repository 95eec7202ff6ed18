' Finishes setting up a newly created company database in a fixed order. First it seeds the books
' and currency, which must succeed or everything stops. Then it seeds extra books and letter
' prefixes, fills NULL settings with defaults, and grants the GroupNo=1 security row every
' permission column. Last it runs schema creators one by one, each guarded so a failure is only
' recorded. A Report object passed through every step collects narrative steps, creator outcomes
' and creators that were deliberately not run. The permission filters work only on lists of column
' names, so they can be checked without a database.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' S-C1162: إكمال تجهيز الشركة الجديدة بعد إنشاء بنيتها: الدفاتر والعملة، بوادئ الدفاتر،
''' الإعدادات الافتراضية على القيم الفارغة فقط، صلاحيات حساب المدير، ثم صانعو المخطط العَرَضيّون.
''' </summary>
Public NotInheritable Class VelratoNewCompanyProvisioning

    Public Const NewCompanyPrintAfterSave As Integer = 0

    ''' <summary>
    ''' The private constructor prevents instances, because every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' إعداد افتراضي صريح: الفارغ (فارغ صريحًا أو غير موجود) يُعامَل كقيمة افتراضية آمنة.
    ''' ملاحظة: هذه القيم تُكتب على قيم "فارغة صريحة" فقط، فلا تمس قيمة فعلية وضعتها
    ''' شاشات الشركة، وقيمة "لا" صريحة تُصان تلقائيًا (WHERE col IS NULL).
    ''' </summary>
    Public NotInheritable Class SettingDefault
        Public Property Column As String = ""
        ''' <summary>
        ''' This text is pasted into the UPDATE as raw SQL, not passed as a parameter, so it must be
        ''' a valid SQL expression such as 1 or 0.
        ''' </summary>
        Public Property ValueSql As String = ""
        Public Property Source As String = ""
    End Class

    ''' <summary>
    ''' الإعدادات التي تُكتب بقيمتها الافتراضية في الشركة الجديدة إن كانت فارغة،
    ''' مع مصدر كل قيمة افتراضية في الشاشات والخدمات التي تقرؤها.
    ''' </summary>
    Public Shared ReadOnly Property SettingsDefaults As SettingDefault()
        Get
            ' A new array is built on each read, so a caller that edits the result does not change
            ' what later reads return.
            Return New SettingDefault() {
                New SettingDefault() With {.Column = "SendDiagnosticsToVelrato", .ValueSql = "1", .Source = "FrmSetting.ApplyLoadedDiagnosticsToggle وSilaClientDiagnosticsReporter: الفارغ يعني مفعّلًا"},
                New SettingDefault() With {.Column = "AutoUpdateCheck", .ValueSql = "1", .Source = "FrmSetting.ApplyLoadedAutoUpdateToggle وSilaClientUpdateChecker.ResolveEnabled: الفارغ يعني مفعّلًا"},
                New SettingDefault() With {.Column = "OrderAutoPermit", .ValueSql = "1", .Source = "VelratoOrderWorkflowSettings.AutoPermitSql وFrmSetting: الفارغ يعني إنشاء الإذن تلقائيًا"},
                New SettingDefault() With {.Column = "UseCostCenters", .ValueSql = "1", .Source = "VelratoCostCenterSettings وSilaScopedAccountBalanceBatch: الفارغ يعني مفعّلًا"},
                New SettingDefault() With {.Column = "ManufacturingEffectiveCorrection", .ValueSql = "1", .Source = "VelratoManufacturingReviewService: الفارغ يعني التصحيح الفعّال مفعّلًا"},
                New SettingDefault() With {.Column = "ProjectBudgetAlertMode", .ValueSql = "1", .Source = "FrmSetting وSilaProjectItemService: الفارغ يعني وضع التنبيه الافتراضي"},
                New SettingDefault() With {.Column = "UseItemExpiryDates", .ValueSql = "0", .Source = "VelratoExpiryDateSettings: الفارغ يعني مطفأً"},
                New SettingDefault() With {.Column = "DocumentClassificationEnabled", .ValueSql = "0", .Source = "VelratoDocumentClassification.ApplyCompanySetting: الفارغ يعني مطفأً"},
                New SettingDefault() With {.Column = "GroupTalabyaPrinter", .ValueSql = "0", .Source = "FrmSetting.ApplyLoadedGroupTalabyaPrinter: الفارغ يعني مطفأً"},
                New SettingDefault() With {.Column = "SystemType", .ValueSql = "0", .Source = "FrmSetting.ReadGlobalSystemType: الفارغ يعني نشاطًا تجاريًا؛ خطوة حفظ النشاط تكتب النوع المختار بعده"}
            }
        End Get
    End Property

    ''' <summary>نتيجة إكمال تجهيز الشركة الجديدة، سردية للسجل وفرعية للمراجعين.</summary>
    Public NotInheritable Class Report
        ''' <summary>
        ''' These are plain narrative lines, in the order the steps completed.
        ''' </summary>
        Public Property Steps As New List(Of String)
        ''' <summary>
        ''' One entry for each creator actually run. An empty Error means it succeeded.
        ''' </summary>
        Public Property CreatorResults As New List(Of CreatorOutcome)
        Public Property SkippedCreators As New List(Of String)
    End Class

    Public NotInheritable Class CreatorOutcome
        Public Property Name As String = ""
        Public Property [Error] As String = ""
    End Class

    ''' <summary>
    ''' يكمل تجهيز الشركة الجديدة، أو يرمي استثناءً يبيّن سبب الفشل.
    ''' </summary>
    Public Shared Sub Complete(connectionString As String)
        ' The report here is thrown away, so callers of this overload see only exceptions, not
        ' step results.
        Complete(connectionString, New Report())
    End Sub

    Public Shared Sub Complete(connectionString As String, report As Report)
        ' A Nothing report is replaced only locally, so the caller receives no results in that
        ' case.
        If report Is Nothing Then report = New Report()
        If String.IsNullOrWhiteSpace(connectionString) Then
            Throw New InvalidOperationException("تعذر تجهيز الشركة الجديدة: نص اتصال قاعدة البيانات غير متوفر.")
        End If
        ' SeedBooks reports failure as text, not as an exception. Any non-blank text aborts
        ' provisioning before any later step runs.
        Dim bookError = SilaCompanySeedService.SeedBooks(connectionString, False)
        If bookError.Trim() <> "" Then
            Throw New InvalidOperationException(("تعذر إكمال بذر دفاتر الشركة الجديدة." & vbCrLf) + bookError)
        End If
        report.Steps.Add("بذر الدفاتر والعملة: تم")
        Dim extraSteps As New List(Of String)()
        ' SeedExtraBooks writes its lines into a local list, which is then copied into the report
        ' after the earlier book step.
        SilaCompanySeedService.SeedExtraBooks(connectionString, extraSteps)
        report.Steps.AddRange(extraSteps)
        Dim prefixed = SilaCompanySeedService.ApplyLetterPrefixes(connectionString)
        report.Steps.Add("بوادئ الدفاتر: أعطيت " + prefixed.ToString(CultureInfo.InvariantCulture) + " دفترًا بادئته")
        ' Both this step and the grant below throw InvalidOperationException on failure, so the
        ' schema creators never run after a settings or permission error.
        ApplySettingsDefaults(connectionString)
        report.Steps.Add("الإعدادات الصريحة: تمت")
        Dim granted = GrantAdministratorAllPermissions(connectionString)
        ' GrantAdministratorAllPermissions also returns zero when no column qualifies, and that
        ' case records the same no-admin-row text.
        report.Steps.Add(If(granted = 0, "صلاحيات حساب المدير: لا صف للمدير (المجموعة 1) فلم يُمنح شيء", "صلاحيات حساب المدير: " + granted.ToString(CultureInfo.InvariantCulture) + " عمودًا ممنوحًا"))
        ' This runs last and never throws: each creator's failure is caught and recorded in
        ' report.CreatorResults.
        RunLazySchemaCreators(connectionString, report)
    End Sub

    ''' <summary>
    ''' كل عمود عُرِّف صلاحيةً في الكتالوج، بأسمائه القديمة وأسمائه البديلة.
    ''' </summary>
    Private Shared Function KnownPermissionColumns() As HashSet(Of String)
        ' The set ignores case, so a TblSecurity column matches a catalog name whatever its
        ' casing, and repeated names collapse into one entry.
        Dim known As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each def In SilaPermissionCatalog.All
            ' A definition with no legacy fields adds nothing, so it can never make a column
            ' grantable.
            If def.LegacyFields Is Nothing Then Continue For
            For Each column In def.LegacyFields
                If Not String.IsNullOrWhiteSpace(column) Then
                    known.Add(column.Trim())
                    ' The alias is added next to the trimmed legacy name, so a table that uses
                    ' either spelling is recognized. An empty alias means there is none.
                    Dim aliasColumn As String = SilaPermissionCatalog.LegacyColumnAlias(column.Trim())
                    If aliasColumn <> String.Empty Then known.Add(aliasColumn)
                End If
            Next
        Next
        Return known
    End Function

    ''' <summary>
    ''' نبذ لا يُمنح للمدير: ما يبدأ سببه ببادئة صريحة
    ''' (Policy:/SystemColumn:/EncodingArtifact:/Obsolete:).
    ''' </summary>
    Private Shared Function IsNonGrantExclusion(reason As String) As Boolean
        ' The prefix match is ordinal and case-sensitive. A reason such as "policy:x" does not
        ' match, so that column would still be granted. A Nothing or empty reason returns False.
        Return Not String.IsNullOrEmpty(reason) AndAlso
               (reason.StartsWith("Policy:", StringComparison.Ordinal) OrElse
                reason.StartsWith("SystemColumn:", StringComparison.Ordinal) OrElse
                reason.StartsWith("EncodingArtifact:", StringComparison.Ordinal) OrElse
                reason.StartsWith("Obsolete:", StringComparison.Ordinal))
    End Function

    ''' <summary>
    ''' تصفية نقية لصلاحيات الإدارة: من الأعمدة المعطاة كل عمود معروف صلاحيةً في الكتالوج،
    ''' ما عدا النبذ الذي لا يُمنح. محمولة بلا اتصال.
    ''' </summary>
    Public Shared Function AdministratorPermissionColumns(columnNames As IEnumerable(Of String)) As List(Of String)
        ' Input order is kept and duplicates in the input stay. For example, with A known and not
        ' excluded, B known with reason "Obsolete: ...", and C not in the catalog, the input {A,
        ' B, C} gives {A}.
        Dim selected As New List(Of String)
        If columnNames Is Nothing Then Return selected
        Dim known As HashSet(Of String) = KnownPermissionColumns()
        For Each column In columnNames
            If String.IsNullOrWhiteSpace(column) OrElse Not known.Contains(column) Then Continue For
            Dim reason As String = Nothing
            ' A column listed in Exclusions whose reason lacks one of the four prefixes is still
            ' granted.
            If SilaPermissionCatalog.Exclusions.TryGetValue(column, reason) AndAlso IsNonGrantExclusion(reason) Then Continue For
            selected.Add(column)
        Next
        Return selected
    End Function

    ''' <summary>
    ''' الأعمدة التي ليست صلاحيةً معروفة في الكتالوج ولا مذكورة في قائمة النبذ. محمولة بلا اتصال.
    ''' </summary>
    Public Shared Function UnclassifiedSecurityColumns(columnNames As IEnumerable(Of String)) As List(Of String)
        ' Unlike the grant filter, any entry in Exclusions hides a column here, whatever its
        ' reason. A column in neither the catalog nor Exclusions is reported.
        Dim unclassified As New List(Of String)
        If columnNames Is Nothing Then Return unclassified
        Dim known As HashSet(Of String) = KnownPermissionColumns()
        For Each column In columnNames
            If Not String.IsNullOrWhiteSpace(column) AndAlso Not known.Contains(column) AndAlso Not SilaPermissionCatalog.Exclusions.ContainsKey(column) Then unclassified.Add(column)
        Next
        Return unclassified
    End Function

    ''' <summary>
    ''' يمنح حساب المدير (المجموعة 1) كل أعمدة الصلاحيات الرقمية الموجودة في TblSecurity.
    ''' يعيد عدد الأعمدة الممنوحة، أو صفرًا إن لم يوجد صفّ للمدير (مع تسجيل تحذير).
    ''' </summary>
    Public Shared Function GrantAdministratorAllPermissions(connectionString As String) As Integer
        ' A blank connection string returns 0 quietly, unlike Complete, which throws.
        If String.IsNullOrWhiteSpace(connectionString) Then Return 0
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Dim allColumns As New List(Of String)
                ' Only columns that are not identity, not computed and have bit or integer types
                ' are read, in column_id order, so text columns are never candidates. If
                ' dbo.TblSecurity does not exist, OBJECT_ID is NULL, no rows come back and the
                ' function returns 0.
                Using command As New SqlCommand("SELECT c.name FROM sys.columns c JOIN sys.types t ON t.user_type_id=c.user_type_id WHERE c.object_id=OBJECT_ID(N'dbo.TblSecurity') AND c.is_identity=0 AND c.is_computed=0 AND t.name IN (N'bit',N'tinyint',N'smallint',N'int',N'bigint') ORDER BY c.column_id", connection)
                    Using reader = command.ExecuteReader()
                        While reader.Read()
                            allColumns.Add(Convert.ToString(reader.GetValue(0), CultureInfo.InvariantCulture))
                        End While
                    End Using
                End Using
                Dim permissionColumns As List(Of String) = AdministratorPermissionColumns(allColumns)
                If permissionColumns.Count = 0 Then Return 0
                ' Doubling "]" escapes a closing bracket inside a bracketed name. For example,
                ' Sales and Buy]X become "[Sales]=1,[Buy]]X]=1".
                Dim assignments = String.Join(",", permissionColumns.Select(Function(name) "[" + name.Replace("]", "]]") + "]=1").ToArray())
                Dim affected As Integer
                ' One statement sets every selected column to 1 on every row whose GroupNo is 1.
                Using command As New SqlCommand("UPDATE dbo.TblSecurity SET " + assignments + " WHERE GroupNo=1", connection)
                    command.CommandTimeout = 120
                    affected = command.ExecuteNonQuery()
                End Using
                ' ExecuteNonQuery counts updated rows. Zero means no GroupNo=1 row exists, which
                ' is logged as a warning instead of thrown.
                If affected <= 0 Then
                    Trace.TraceWarning("S-C1162: no administrator role row (GroupNo=1) to grant permissions to.")
                    Return 0
                End If
                ' The result is the number of columns granted, not the number of rows updated.
                Return permissionColumns.Count
            End Using
        Catch ex As Exception
            ' Any failure, including reading the column list, is wrapped with the original
            ' exception kept as the inner exception.
            Throw New InvalidOperationException("تعذر منح حساب المدير كل الصلاحيات في الشركة الجديدة.", ex)
        End Try
    End Function

    ''' <summary>
    ''' ينشئ صفّ الإدارة (TblSecurity GroupNo=1) إن كان جدول الصلاحيات خاليًا تمامًا ويوجد
    ''' مستخدم من المجموعة 1 في TblUser. يعيد صحيحًا إن أُنشئ الصفّ في هذا الاستدعاء.
    ''' </summary>
    Public Shared Function EnsureAdministratorRoleAtBirth(connectionString As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) Then Return False
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' The row is inserted only when TblSecurity is completely empty and TblUser has a
            ' GroupNo=1 user. IDENTITY_INSERT is turned on so the explicit GroupNo can be
            ' inserted. A second call finds the table non-empty and returns False.
            Using command As New SqlCommand("IF NOT EXISTS(SELECT 1 FROM dbo.TblSecurity) AND EXISTS(SELECT 1 FROM dbo.TblUser WHERE GroupNo=1) BEGIN SET IDENTITY_INSERT dbo.TblSecurity ON; INSERT dbo.TblSecurity(GroupNo,GroupName,CurrAlkhasmNisba) VALUES(1,N'الإدارة',N'100 %'); SET IDENTITY_INSERT dbo.TblSecurity OFF; SELECT 1; END ELSE SELECT 0", connection)
                command.CommandTimeout = 60
                Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
            End Using
        End Using
    End Function

    Private Shared Sub ApplySettingsDefaults(connectionString As String)
        Dim statements As New List(Of String)()
        For Each item In SettingsDefaults
            ' The COL_LENGTH guard skips settings whose column is not in this schema. EXEC
            ' compiles the UPDATE only when the column exists. For example, UseCostCenters becomes
            ' EXEC(N'UPDATE dbo.TblProgSetting SET [UseCostCenters]=1 WHERE
            ' ISNULL(ProgGroupNo,0)=0 AND [UseCostCenters] IS NULL'). Only rows whose ProgGroupNo
            ' is NULL or 0, and whose value is NULL, are touched.
            statements.Add("IF COL_LENGTH(N'dbo.TblProgSetting', N'" + item.Column + "') IS NOT NULL EXEC(N'UPDATE dbo.TblProgSetting SET [" + item.Column.Replace("'", "''") + "]=" + item.ValueSql.Replace("'", "''") + " WHERE ISNULL(ProgGroupNo,0)=0 AND [" + item.Column.Replace("'", "''") + "] IS NULL')")
        Next
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                ' All statements run as one batch on one connection, so a failure in one setting
                ' turns into the single wrapped exception below.
                Using command As New SqlCommand(String.Join(vbCrLf, statements.ToArray()), connection)
                    command.CommandTimeout = 300
                    command.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            Throw New InvalidOperationException("تعذر ضبط الإعدادات الافتراضية للشركة الجديدة.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' صانعو المخطط العَرَضيّون: كل صانع ينشئ بنيته إن لم تكن موجودة. عطل صانعٍ واحدٍ لا يوقف
    ''' الباقين ولا الإنشاء بل يُعدّ في التقرير ليراه الدعم. الصانعون الذين يحتاجون جلسة أو
    ''' واجهة يُذكرون في قائمة المتروكين.
    ''' </summary>
    Private Shared Sub RunLazySchemaCreators(connectionString As String, report As Report)
        ' RecordTextError turns a creator's returned error text into an exception, so RunCreator
        ' handles text-returning and throwing creators the same way.
        RunCreator(report, "القوائم المالية", Sub() VelratoNewCompanyProvisioning.RecordTextError(VelratoFinancialStatementsSchemaService.EnsureSchema(connectionString)))
        RunCreator(report, "إقفال السنة المالية", Sub() VelratoNewCompanyProvisioning.RecordTextError(SilaFiscalYearClosingService.EnsureSchema(connectionString)))
        RunCreator(report, "واتساب", Sub() SilaWhatsAppMigrationService.EnsureSchema(connectionString))
        RunCreator(report, "صلاحيات سيلا (تحقق البنية)", Sub() VelratoNewCompanyProvisioning.RecordTextError(SilaPermissionV2SchemaService.EnsureSchema(connectionString, 0L)))
        RunCreator(report, "مركز الأرشيف", Sub() SilaArchiveCenterSchema.Ensure(connectionString))
        RunCreator(report, "مراجعات الأرشيف", Sub()
                                                    ' The store is built with zero numbers, Guid.Empty
                                                    ' and a callback that does nothing, only so that
                                                    ' EnsureSchema can be called.
                                                    Dim store = New SilaArchiveReviewStore(connectionString, 0L, 0L, 0L, Guid.Empty, Sub(connection As SqlConnection, transaction As SqlTransaction, actionName As String)
                                                                                                                                       End Sub)
                                                    store.EnsureSchema()
                                                End Sub)
        RunCreator(report, "مجموعات الأرشيف", Sub()
                                                  Using connection As New SqlConnection(connectionString)
                                                      connection.Open()
                                                      VelratoArchiveGroups.EnsureSchema(connection)
                                                  End Using
                                              End Sub)
        RunCreator(report, "إعدادات الأشهر والأذكار", Sub()
                                                          Dim store = New SilaReligiousSettingsRepository(connectionString)
                                                          store.EnsureSchema()
                                                      End Sub)
        RunCreator(report, "تسليم تقارير الاستوديو", Sub() SilaReportStudioDelivery.EnsureSchema(connectionString))
        RunCreator(report, "بحث الأصناف (تحقق الاكتمال)", Sub()
                                                              Using connection As New SqlConnection(connectionString)
                                                                  connection.Open()
                                                                  ' The async check runs on the thread pool and this
                                                                  ' thread blocks until it finishes. The connection is
                                                                  ' therefore still open for the whole check and is
                                                                  ' disposed only afterwards.
                                                                  Task.Run(Function() SilaItemMasterQueryHelper.EnsureSearchSchemaAsync(connection, Threading.CancellationToken.None)).GetAwaiter().GetResult()
                                                              End Using
                                                          End Sub)
        ' صانعون يُبنى اتصالهم بقاعدة الجلسة (OBJ) أو يحتاجون واجهة أو جلسة، فلا يعملون قبل
        ' الدخول وتبقى تهيئتهم عند فتح شاشاتهم.
        report.SkippedCreators.Add("الورديات: يقرأ اتصال الجلسة (OBJ) فلا يعمل قبل الدخول؛ بنيتها في القالب والترقية")
        report.SkippedCreators.Add("التدفقات النقدية: يقرأ اتصال الجلسة (OBJ)")
        report.SkippedCreators.Add("مذكرات الجرد: يقرأ اتصال الجلسة (OBJ)")
        report.SkippedCreators.Add("الأصول الثابتة: عضو واجهة يعرض رسائل للمستخدم")
        report.SkippedCreators.Add("الرواتب: عضو واجهة يعرض رسائل للمستخدم")
        report.SkippedCreators.Add("تخطيطات الشاشات: عضو مرتبط بجلسة المستخدم")
        report.SkippedCreators.Add("مخزن مركز الأرشيف: يحتاج مفوضي ترخيص وجلسة؛ البنية تجهز أعلاه عبر مركز الأرشيف ومراجعاته")
        report.SkippedCreators.Add("اختصارات مساحة العمل: خدمة جلسة غير متزامنة")
        report.SkippedCreators.Add("حصة الذكاء الاصطناعي: منشئ خاص (Private) داخل خدمته")
        report.SkippedCreators.Add("أعمدة رموز تيليجرام: منشئ خاص (Private) داخل خدمته")
        report.SkippedCreators.Add("ملفات المرضى: منشئ خاص (Private)؛ إعداد النشاط الطبي يتكفل بالمستشفى")
    End Sub

    ''' <summary>
    ''' Every creator that is run gets exactly one outcome. Any exception is caught, and only its
    ''' Message is kept.
    ''' </summary>
    Private Shared Sub RunCreator(report As Report, name As String, action As Action)
        Try
            action()
            report.CreatorResults.Add(New CreatorOutcome() With {.Name = name, .Error = ""})
        Catch ex As Exception
            report.CreatorResults.Add(New CreatorOutcome() With {.Name = name, .Error = ex.Message})
        End Try
    End Sub

    ''' <summary>يمرّر خطأً نصيًا أعاده صانع قديم كما هي عادته (إعادة النص لا الرمية).</summary>
    Private Shared Sub RecordTextError([error] As String)
        ' Blank or whitespace-only text means success. Any other text becomes the exception
        ' message that RunCreator records.
        If [error].Trim() <> "" Then Throw New InvalidOperationException([error])
    End Sub
End Class
