' Runs the login-time startup work for the company database: it checks the schema version and
' migrates it if needed, then loads the signed-in user's security row, the effective program
' settings row and the account-tree anchor row into shared fields. Check_Update builds a migration
' request from the form's connection fields. It skips migration when the database reports a newer
' version, then consults a remembered-schema gate before calling the migration runtime, and the
' result sets both IsUpdated and the gate. User_Setting must run before Prog_Setting, because
' Prog_Setting picks the group row from UserDr. Prog_Setting and Tree_Setting seed their tables
' when empty and then clear the session read cache so the cached reads that follow load the new
' rows.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports System.Data.SqlClient
Imports System.IO
Imports Newtonsoft.Json.Linq
Imports System.Security.Permissions
Imports DevExpress.XtraSplashScreen
Imports System.Management
Imports System.Net.Http
Imports System.Data

Imports System.Text.Json

Partial Public Class FrmLogin
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Never throws to the caller: any exception becomes a Failed result carrying the exception,
    ''' and ShowStartupMigrationFailure can report such a result. IsUpdated is reset first so it
    ''' ends up True only when this call ran a migration whose status is Succeeded.
    ''' </summary>
    Public Function Check_Update() As SilaItemMasterMigrationStartupResult
        Try
            IsUpdated = False
            VelratoStartupDatabaseVersionPolicy.BeginLogin()
            Dim migrationRequest As New SilaItemMasterMigrationStartupRequest With {
                .ConnectionString = BuildItemMasterMigrationConnectionString(),
                .ApplicationVersion = TelvaBexVersion,
                .AppliedUser = OBJ.ToDec(User),
                .UpdateScriptPath = IO.Path.Combine(Application.StartupPath, "AlterSQLTelvaBexTables.sql"),
                .EnableDestructiveItemMasterMigration = VelratoItemMasterStartupCompatibilityGate.IsEnabledForDatabase(DataBaseName),
                .LockTimeoutMilliseconds = 15000
            }
            Dim dbVer As String = ""
            ' A database newer than TelvaBexVersion is not migrated. A notice is queued, the
            ' remembered state for this connection is dropped, and AlreadyApplied is returned with
            ' DatabaseNewerThanApplication set, so login continues. For example, a database
            ' version of "5.2" yields the diagnostic STARTUP_NEWER_DATABASE_SKIPPED_5.2.
            If VelratoStartupDatabaseVersionPolicy.TryReadNewerDatabaseVersion(migrationRequest.ConnectionString, migrationRequest.ApplicationVersion, dbVer) Then
                VelratoStartupDatabaseVersionPolicy.QueueNotice(dbVer)
                VelratoStartupSchemaGate.Forget(migrationRequest.ConnectionString)
                Dim diagnosticCode = "STARTUP_NEWER_DATABASE_SKIPPED_" & dbVer
                TelvaBex.VelratoStartupCoordinator.AppendStartupLog({diagnosticCode})
                Return New SilaItemMasterMigrationStartupResult With {
                    .Status = SilaItemMasterMigrationStartupStatus.AlreadyApplied,
                    .UserMessage = VelratoStartupDatabaseVersionPolicy.NoticeText(dbVer),
                    .Diagnostic = diagnosticCode,
                    .DatabaseVersion = dbVer,
                    .DatabaseNewerThanApplication = True
                }
            End If
            ' For local databases writability is checked before the remembered-state shortcut
            ' below, so it runs even when the schema was remembered as current. Anything it throws
            ' becomes a Failed result through the outer Catch.
            If Not SilaCloudRuntime.IsOnline Then
                SilaDatabaseSchemaUpdateService.EnsureDatabaseWritable(migrationRequest.ConnectionString)
            End If
            ' The gate gets the migration string and, when it targets the same database and
            ' credentials, the login's pooled string. A hit returns AlreadyApplied without calling
            ' the migration runtime.
            If VelratoStartupSchemaGate.TryGetRemembered(migrationRequest.ConnectionString, LoginPooledConnectionString(migrationRequest.ConnectionString)) Then
                Return New SilaItemMasterMigrationStartupResult With {
                    .Status = SilaItemMasterMigrationStartupStatus.AlreadyApplied,
                    .UserMessage = "قاعدة البيانات محدثة."
                }
            End If
            ' Local only: a recovery registry connection string is built from the saved settings
            ' for the company database. Any failure is swallowed and leaves the property unset, so
            ' migration still proceeds.
            If Not SilaCloudRuntime.IsOnline Then
                Try
                    Dim loginProfile As New SilaStartupConnectionProfile(My.Settings.server_name, My.Settings.name_sa, My.Settings.pas_sa, My.Settings.Company_db, False)
                    migrationRequest.RecoveryRegistryConnectionString = SilaStartupConnectionDefaults.BuildCompanyConnectionString(loginProfile, loginProfile.CompanyDatabase, Convert.ToString(AccessPort))
                Catch
                End Try
            End If
            Dim result = TelvaBex.SilaItemMasterMigrationRuntime.EnsureMigrated(migrationRequest, BuildItemMasterMigrationRuntimeOptions())
            ' Only AlreadyApplied is remembered. Succeeded, Failed or any other status clears the
            ' gate, so the next call goes through the runtime again.
            If result.Status = SilaItemMasterMigrationStartupStatus.AlreadyApplied Then
                VelratoStartupSchemaGate.Remember(migrationRequest.ConnectionString)
            Else
                VelratoStartupSchemaGate.Forget(migrationRequest.ConnectionString)
            End If
            IsUpdated = result.Status = SilaItemMasterMigrationStartupStatus.Succeeded
            Return result
        Catch ex As Exception
            Return New SilaItemMasterMigrationStartupResult With {
                .Status = SilaItemMasterMigrationStartupStatus.Failed,
                .UserMessage = "تعذر فحص تحديث قاعدة البيانات. الرجاء الاتصال بمسؤول النظام.",
                .Diagnostic = ex.GetType().FullName & ": " & ex.Message,
                .FailureException = ex
            }
        End Try
    End Function

    ''' <summary>
    ''' Cloud mode uses the runtime's connection for the selected database. Locally a nonblank port
    ''' is appended as "server,port": ServerName "SRV01" with AccessPort "1433" gives Data Source
    ''' "SRV01,1433". A blank UserID switches to integrated security, and UserPassword is then not
    ''' used.
    ''' </summary>
    Private Function BuildItemMasterMigrationConnectionString() As String
        If SilaCloudRuntime.IsOnline Then
            Return SilaCloudRuntime.ConnectionString(SilaCloudRuntime.SelectedDatabase)
        End If

        Dim builder As New SqlConnectionStringBuilder With {
            .DataSource = If(String.IsNullOrWhiteSpace(AccessPort), ServerName, ServerName & "," & AccessPort),
            .InitialCatalog = DataBaseName,
            .ConnectTimeout = 30
        }
        If String.IsNullOrWhiteSpace(UserID) Then
            builder.IntegratedSecurity = True
        Else
            builder.UserID = UserID
            builder.Password = UserPassword
            builder.IntegratedSecurity = False
        End If
        Return builder.ConnectionString
    End Function

    ''' <summary>
    ''' Returns the live OBJ connection's string only when it matches the migration string on data
    ''' source and catalog (trimmed, case-insensitive), security mode, and user and password
    ''' (case-sensitive). In cloud mode, with no OBJ connection, with a blank string or with one
    ''' that fails to parse, the migration string is returned unchanged.
    ''' </summary>
    Private Function LoginPooledConnectionString(migrationConnectionString As String) As String
        Try
            If SilaCloudRuntime.IsOnline OrElse OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then Return migrationConnectionString
            Dim pooledConnectionString As String = Convert.ToString(OBJ.SQLconn.ConnectionString)
            If String.IsNullOrWhiteSpace(pooledConnectionString) OrElse String.IsNullOrWhiteSpace(migrationConnectionString) Then
                Return migrationConnectionString
            End If

            Dim pooledBuilder As New SqlConnectionStringBuilder(pooledConnectionString)
            Dim targetBuilder As New SqlConnectionStringBuilder(migrationConnectionString)
            If String.Equals(pooledBuilder.DataSource.Trim(), targetBuilder.DataSource.Trim(), StringComparison.OrdinalIgnoreCase) AndAlso
               String.Equals(pooledBuilder.InitialCatalog.Trim(), targetBuilder.InitialCatalog.Trim(), StringComparison.OrdinalIgnoreCase) AndAlso
               pooledBuilder.IntegratedSecurity = targetBuilder.IntegratedSecurity AndAlso
               String.Equals(pooledBuilder.UserID, targetBuilder.UserID, StringComparison.Ordinal) AndAlso
               String.Equals(pooledBuilder.Password, targetBuilder.Password, StringComparison.Ordinal) Then
                Return pooledConnectionString
            End If
        Catch
        End Try

        Return migrationConnectionString
    End Function

    ''' <summary>
    ''' Required assembly paths are resolved in the startup folder from the file names of three
    ''' loaded assemblies. Backup-path preparation and session-cache clearing are passed as
    ''' delegates, so the runtime calls back into this form and the data loader when it needs them.
    ''' The diagnostic log goes to LocalApplicationData\TelvaBex\Logs\DatabaseUpdate.log.
    ''' </summary>
    Private Function BuildItemMasterMigrationRuntimeOptions() As VelratoItemMasterMigrationRuntimeOptions
        Return New VelratoItemMasterMigrationRuntimeOptions() With {
            .StartupPath = Application.StartupPath,
            .ExecutablePath = Application.ExecutablePath,
            .RequiredAssemblyPaths = New String() {
                Path.Combine(Application.StartupPath, Path.GetFileName(GetType(PrivaFen.MainLibalary.OsamaLibalary).Assembly.Location)),
                Path.Combine(Application.StartupPath, Path.GetFileName(GetType(DevExpress.Data.Mask.NumericMaskManager).Assembly.Location)),
                Path.Combine(Application.StartupPath, Path.GetFileName(GetType(DevExpress.XtraEditors.XtraForm).Assembly.Location))
            },
            .ReleaseManifestPath = "",
            .BackupPathProvider = AddressOf PrepareItemMasterMigrationBackupPath,
            .ClearReadCaches = AddressOf TelvaBex.VelratoReadOnlyDataLoader.ClearSessionCache,
            .DiagnosticLogPathProvider = Function()
                                             Return IO.Path.Combine(
                                                 Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                                                 "TelvaBex",
                                                 "Logs",
                                                 "DatabaseUpdate.log")
                                         End Function
        }
    End Function

    ''' <summary>
    ''' The request argument is not read here. On success the folder service's path, tagged
    ''' "_BeforeDatabaseUpdate_", is returned; on failure only its diagnostic is passed back, with
    ''' Succeeded False.
    ''' </summary>
    Private Function PrepareItemMasterMigrationBackupPath(request As SilaItemMasterMigrationStartupRequest) As VelratoItemMasterBackupPathResult
        Dim backupPath As String = ""
        Dim diagnostic As String = ""
        If VelratoBackupFolderService.BuildBestEffortMigrationBackupPath("_BeforeDatabaseUpdate_", backupPath, diagnostic) Then
            Return New VelratoItemMasterBackupPathResult() With {.Succeeded = True, .BackupPath = backupPath}
        End If
        Return New VelratoItemMasterBackupPathResult() With {
            .Succeeded = False,
            .UserMessage = "",
            .Diagnostic = diagnostic
        }
    End Function

    ''' <summary>
    ''' Accepts Nothing: the diagnostic then becomes STARTUP_MIGRATION_RESULT_MISSING, and the
    ''' null-conditional accesses pass Nothing for the message and exception. The diagnostic is
    ''' sanitized before it is written as a trace warning, and the details dialog is owned by this
    ''' form.
    ''' </summary>
    Public Sub ShowStartupMigrationFailure(result As TelvaBex.SilaItemMasterMigrationStartupResult)
        ZaldaTorAgent.StartLoginDiagnostics()
        Dim diagnostic As String = If(result Is Nothing, "STARTUP_MIGRATION_RESULT_MISSING", result.Diagnostic)
        Trace.TraceWarning("SILA_STARTUP_MIGRATION_DEFERRED " & TelvaBex.VelratoItemMasterDiagnosticSanitizer.ForLocalLog(diagnostic))
        Dim userMessage = TelvaBex.VelratoFailureDiagnostics.CustomerMessage(result?.UserMessage, "لم يكتمل تحديث قاعدة بيانات الشركة. الرجاء إكمال التحديث قبل تشغيل النظام.")
        ' The fallback message is applied again if CustomerMessage returns blank, so the dialog
        ' always receives a nonblank message.
        If String.IsNullOrWhiteSpace(userMessage) Then userMessage = "لم يكتمل تحديث قاعدة بيانات الشركة. الرجاء إكمال التحديث قبل تشغيل النظام."
        TelvaBex.FrmVelratoErrorDetails.ShowFailure(userMessage, result?.FailureException, "Startup.DatabaseUpdate", Me, diagnostic)
    End Sub

    ''' <summary>
    ''' A nonzero User loads the joined security and user rows for the typed UserNo, with single
    ''' quotes doubled, under a per-user cache key. The first row becomes UserDr and its permissions
    ''' are applied for this user. No rows shows a warning and leaves UserDr unchanged, while User 0
    ''' sets UserDr to Nothing, which makes Prog_Setting use the global row.
    ''' </summary>
    Public Sub User_Setting()

        If OBJ.ToDec(User) <> 0 Then
            UserDt = LoadLoginDataTable("SELECT * FROM TblSecurity a JOIN TblUser b ON a.GroupNo=b.GroupNo WHERE b.UserNo=N'" & UserNo.Text.Trim.Replace("'", "''") & "'", "Login.UserSecurity|" & UserNo.Text.Trim, True)
            If UserDt.Rows.Count > 0 Then
                UserDr = UserDt.Rows(0)
                SilaLegacyPermissionProjection.Apply(UserDr, OBJ.ToDec(User))
            Else
                XtraMessageBox.Show("توجد مشكلة في ملف تحميل ملف المستخدمين, الرجاء الإتصال بمسـؤول النظـام", "Error On Logging", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            End If
        Else
            UserDr = Nothing
        End If

    End Sub

    Public Sub Prog_Setting()
        ' An empty table gets one default row, and the cache is cleared after the insert so the
        ' cached reads below reload from the database.
        If LoadLoginDataTable("SELECT TOP(1) * FROM TblProgSetting", "Login.TblProgSetting.Exists", False).Rows.Count = 0 Then
            Dim sql As String = "INSERT [dbo].[TblProgSetting] ( [VerNumber], [ProgLogOut], [AllowLocalUpdate], [EndSession], [AdminNote], [StopAutoClose], [CodePrinter], [ChFatoraBarcode], [PrintAfterSave]) VALUES ( N'0', 0, 0, 0, NULL, 0, NULL, 0, " & 0.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"
            OBJ.SqlCommand(sql)
            VelratoReadOnlyDataLoader.ClearSessionCache()
        End If
        ' With a nonzero group, GroupNo 3 gives "WHERE ProgGroupNo=3" and the cache key
        ' "Login.TblProgSetting.Group|3". Without a group, or when the group has no row, the
        ' global row is used: ProgGroupNo null or 0, lowest IDNumber.
        Dim progSettingWhere As String = " WHERE ISNULL(ProgGroupNo,0)=0"
        Dim progSettingCacheKey As String = "Login.TblProgSetting.Global"
        If Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("GroupNo")) <> 0 Then
            progSettingWhere = " WHERE ProgGroupNo=" & OBJ.ToDec(OBJ.ToDec(UserDr("GroupNo")))
            progSettingCacheKey = "Login.TblProgSetting.Group|" & OBJ.ToDec(UserDr("GroupNo"))
        End If

        ProgDt = LoadLoginDataTable("SELECT TOP(1) * FROM TblProgSetting" & progSettingWhere & " ORDER BY IDNumber", progSettingCacheKey, True)
        If IsNothing(ProgDt) OrElse ProgDt.Rows.Count = 0 Then
            ProgDt = LoadLoginDataTable("SELECT TOP(1) * FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber", "Login.TblProgSetting.Global", True)
        End If
        ' If even the global row is missing, ProgDr keeps its previous value and the user is told
        ' to restart.
        If ProgDt.Rows.Count > 0 Then
            ProgDr = ProgDt.Rows(0)
            ' Only for a group row in a table that has the classification column: the global row
            ' is loaded too, so ApplyCompanySetting receives both rows, or Nothing when no global
            ' row exists.
            If ProgDr.Table.Columns.Contains("DocumentClassificationEnabled") AndAlso
               OBJ.ToDec(ProgDr("ProgGroupNo")) <> 0 Then
                Using globalProgDt = LoadLoginDataTable("SELECT TOP(1) * FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber", "Login.TblProgSetting.Global", True)
                    SilaDocumentClassification.ApplyCompanySetting(ProgDr, If(globalProgDt.Rows.Count > 0, globalProgDt.Rows(0), Nothing))
                End Using
            End If
        Else
            XtraMessageBox.Show("توجد مشكلة في ملف تحميل ملف الإعدادات, يجب إعادة تشغيل النظام", "Error On Logging", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub
    ''' <summary>
    ''' An empty TblTree triggers one batch that truncates both tree tables and inserts six
    ''' top-level nodes. One TblTreeStatic row then refers to them by IDs 1 to 6 in insert order,
    ''' for customers, suppliers, employees, expenses, treasuries and banks.
    ''' </summary>
    Public Sub Tree_Setting()
        Dim sql As String
        Try

            If LoadLoginDataTable("SELECT TOP(1) TreeID FROM TblTree", "Login.TblTree.Exists", False).Rows.Count = 0 Then
                Dim Col As String = "[TreeParentID], [TreeNum], [TreeNumDoted], [TreeName], [TreeType], [TreeLevel], [TreeMelsavel], [TreeNote], [SaveUser], [SaveDate], [SaveTime], [EditUser], [EditDate], [EditTime]"
                sql = String.Join(vbNewLine, {
                   "TRUNCATE table TblTree",
                   "INSERT [dbo].[TblTree] ( " & Col & ") VALUES ( 0, 1, N'1', N'العملاء', N'العملاء', 0, NULL, NULL, 0, CAST(N'2024-03-29' AS Date), CAST(N'05:15:33' AS Time), NULL, NULL, NULL)",
                   "INSERT [dbo].[TblTree] ( " & Col & ") VALUES ( 0, 2, N'2', N'الموردون', N'الموردون', 0, NULL, NULL, 0, CAST(N'2024-03-29' AS Date), CAST(N'05:16:06' AS Time), NULL, NULL, NULL)",
                   "INSERT [dbo].[TblTree] ( " & Col & ") VALUES ( 0, 3, N'3', N'الموظفين', N'الموظفين', 0, NULL, NULL, 0, CAST(N'2024-03-29' AS Date), CAST(N'05:16:13' AS Time), NULL, NULL, NULL)",
                   "INSERT [dbo].[TblTree] ( " & Col & ") VALUES ( 0, 4, N'4', N'المصروفات', N'المصروفات', 0, NULL, NULL, 0, CAST(N'2024-03-29' AS Date), CAST(N'05:16:24' AS Time), NULL, NULL, NULL)",
                   "INSERT [dbo].[TblTree] ( " & Col & ") VALUES ( 0, 5, N'5', N'الخزائن', N'الخزائن', 0, NULL, NULL, 0, CAST(N'2024-03-29' AS Date), CAST(N'05:16:42' AS Time), NULL, NULL, NULL)",
                   "INSERT [dbo].[TblTree] ( " & Col & ") VALUES ( 0, 6, N'6', N'المصارف', N'المصارف', 0, NULL, NULL, 0, CAST(N'2024-03-29' AS Date), CAST(N'05:16:48' AS Time), NULL, NULL, NULL)",
                   "TRUNCATE table TblTreeStatic",
                   "INSERT [dbo].[TblTreeStatic] ( [TreeID_Customer], [TreeID_Supplier], [TreeID_Employee], [TreeID_Masrof], [TreeID_Khazena], [TreeID_Bank]) VALUES ( 1, 2, 3, 4, 5, 6)"
               })

                ' A nonblank ERR means the batch failed. A warning is shown, but the cache is
                ' still cleared and loading continues.
                ERR = OBJ.SqlCommand(sql)
                If ERR <> "" Then XtraMessageBox.Show("توجد مشكلة في إضافة دليل الحسابات", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                VelratoReadOnlyDataLoader.ClearSessionCache()
            End If

            ' TreeDr takes the first row and stays unchanged when there is none. Any exception in
            ' this method only shows a warning and is not rethrown.
            TreeDt = LoadLoginDataTable("SELECT * FROM TblTreeStatic", "Login.TblTreeStatic.All", True)
            If TreeDt.Rows.Count > 0 Then TreeDr = TreeDt.Rows(0)

        Catch ex As Exception
            XtraMessageBox.Show("توجد مشكلة في ملف تحميل ملف دليل الحسابات, الرجاء الإتصال بمسـؤول النظـام", "Error On Logging", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
    ''' <summary>
    ''' A linear scan that returns True at the first row whose field text equals SearchedValue, and
    ''' False for an empty table. An unknown SearchFeild makes the row indexer throw.
    ''' </summary>
    Public Function CheckRecordExsist_DT(TempDT As DataTable, SearchFeild As String, SearchedValue As String) As Boolean
        For I = 0 To TempDT.Rows.Count - 1
            If TempDT.Rows(I)(SearchFeild).ToString = SearchedValue Then Return True
        Next
        Return False
    End Function

End Class
