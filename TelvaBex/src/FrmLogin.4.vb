' Handles sign-in for the application. Frm_login_Load opens the database connection from stored
' settings or from a ConnectionSetting.txt file, fills the user list, and applies the program's
' maintenance and local-update flags. Sys_Logging then runs the steps after a login is accepted:
' branch-server checks, migration handling, data repairs, table prefetch, settings loading and
' currency globals. After that it does branch session selection, the single-user claim and
' background tasks. A re-entry after LogOut skips most of these steps. Every failure after the
' form hides goes through RestoreAtomicLoginAfterFailure, which shows the form again with the
' password selected.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSplashScreen
Imports System.Diagnostics
Imports ZaldaTor.Core
Imports System.Data.SqlClient

Partial Public Class FrmLogin
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Clears EndSession for the current user and returns True on success. On an error it shows the
    ''' failure, restores the login form and returns False, and both callers then stop before
    ''' User_Setting.
    ''' </summary>
    Private Function PrepareAcceptedUserSessionFlag() As Boolean

        ' User is converted with ToDec, then CLng, and formatted with the invariant culture, so
        ' the SQL gets a plain integer with no group separators. For example, user 12 produces
        ' "...WHERE UserNo=12".
        ERR = OBJ.SqlCommand(
            "UPDATE TblUser SET EndSession=0 WHERE UserNo=" &
            CLng(OBJ.ToDec(User)).ToString(System.Globalization.CultureInfo.InvariantCulture),
            True)

        ' An empty ERR string means the command succeeded.
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure(
                "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                ERR,
                "FrmLogin.Sys_Logging",
                Me,
                MessageBoxIcon.Exclamation)
            ' The form is hidden by this point in Sys_Logging, so it must be shown again before
            ' returning False.
            RestoreAtomicLoginAfterFailure()
            Return False
        End If

        Return True

    End Function


    ''' <summary>
    ''' Runs after the credentials are accepted. Any exception not handled inside falls to the final
    ''' Catch, which restores the form and shows a generic message.
    ''' </summary>
    Public Sub Sys_Logging()

        Try

            ' This check runs before the form is hidden, so a refusal only needs to return focus
            ' to the password box, not a full restore.
            If Not SilaBranchMode.RecheckAtSignIn(OBJ.SQLconn.ConnectionString) Then
                VelratoOfflineDialogs.NoticeOne(Me, "خادم الفرع", "خادم الفرع يُحدَّث الآن من الشركة؛ انتظر بضع دقائق ثم ادخل من جديد.", VelratoOfflineDialogs.DialogIcon.Information)
                UserPass.Select()
                Exit Sub
            End If
            ' On True the login stops here, and the form is still visible.
            If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseOlderProgram(Me, TelvaBexVersion) Then
                UserPass.Select()
                Exit Sub
            End If

            ' Cleared before PrefetchCachedTables further down refills the cache for this session.
            VelratoReadOnlyDataLoader.ClearSessionCache()

            OBJ.BeginAmbientConnection()

            ' Atomic startup reports progress through the coordinator. Otherwise a DevExpress wait
            ' form is shown, and failures to show it are ignored so login continues.
            If UseAtomicStartup Then
                VelratoStartupCoordinator.UpdateStatus(
                    "جاري تجهيز جلسة المستخدم...")
            Else
                Try
                    SplashScreenManager.ShowForm(Me, GetType(WaitForm1), True, True, False)
                    SplashScreenManager.Default.SetWaitFormCaption("تشغيل النظام")
                    SplashScreenManager.Default.SetWaitFormDescription("جاري تحميل ملفات النظام ...")
                Catch ex As Exception
                End Try
            End If
            ' From here on, every path that stops the login calls RestoreAtomicLoginAfterFailure,
            ' or the form would stay hidden.
            Me.Hide()

            ' The full startup sequence runs only when not coming back from LogOut. The LogOut
            ' branch below only writes history, resets FormType, clears the session flag and
            ' reloads user settings.
            If FormType <> "LogOut" Then
                ZaldaTorAgent.StopLoginDiagnostics() ' اللوقن ناجح
                Dim MigrationResult = Check_Update()

                ' ShouldContinue decides from the migration result whether startup may proceed. On
                ' False the form is restored before the failure is shown.
                If Not SilaItemMasterStartupDecision.ShouldContinue(MigrationResult) Then
                    RestoreAtomicLoginAfterFailure()
                    ShowStartupMigrationFailure(MigrationResult)
                    Exit Sub
                End If

                ' When the database is newer than the application, this flag later skips the
                ' metadata repair, the currency insert and the laboratory catalog setup.
                Dim newerDatabase = MigrationResult.DatabaseNewerThanApplication

                ' The backup warning applies only to a successful migration that had no backup.
                ' Online cloud runs only write a trace, and other runs show a message box.
                If MigrationResult.Status = SilaItemMasterMigrationStartupStatus.Succeeded _
                   AndAlso MigrationResult.BackupUnavailable Then
                    If SilaCloudRuntime.IsOnline Then
                        Trace.TraceWarning("VELRATO_MIGRATION_BACKUP_UNAVAILABLE_CLOUD")
                    Else
                        XtraMessageBox.Show(
                            Me,
                            "اكتمل تحديث قاعدة الشركة، لكن تعذر إنشاء نسخة احتياطية والتحقق منها قبل التحديث. " &
                            "يرجى حفظ نسخة احتياطية الآن.",
                            "النسخ الاحتياطي",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning)
                    End If
                End If

                ' The program upgrade is recorded only for a branch database whose migration
                ' succeeded.
                If MigrationResult.Status = SilaItemMasterMigrationStartupStatus.Succeeded AndAlso
                   SilaBranchMode.IsBranchDatabase Then
                    SilaBranchMode.RecordProgramUpgrade(
                        OBJ.SQLconn.ConnectionString,
                        TelvaBexVersion)
                End If

                ' إصلاحات البيانات الأصلية التي قد تعتمد على مشاريع أحدث من الشيفرة بعد الترقية
                If Not newerDatabase Then
                    SilaLegacyArabicMetadataRepair.TryRepair(
                        LoginPooledConnectionString(
                            BuildItemMasterMigrationConnectionString()))

                    DocumentType_Currency_Insert()

                End If
                ' Refills the session cache cleared at the start of Sys_Logging before the
                ' branch-server query below.
                VelratoReadOnlyDataLoader.PrefetchCachedTables(LoginPrefetchEntries(), 30)
                ' Runs after the prefetch, using a query that looks for the TblVelratoBranchServer
                ' table, to confirm this branch database can be used now.
                If Not SilaBranchMode.ReadAtSignIn(LoadLoginDataTable("SELECT OBJECT_ID(N'dbo.TblVelratoBranchServer', N'U') AS VelratoBranchServerTable",
                                                                      "Login.BranchServer", False),
                                                   OBJ.SQLconn.ConnectionString) Then
                    ' The form is hidden here, so it is restored before the notice is shown.
                    RestoreAtomicLoginAfterFailure()
                    VelratoOfflineDialogs.NoticeOne(Me, "خادم الفرع", "خادم الفرع يُحدَّث الآن من الشركة؛ انتظر بضع دقائق ثم ادخل من جديد.", VelratoOfflineDialogs.DialogIcon.Information)
                    Exit Sub
                End If
                ' The update offer is skipped while a database-version notice is pending.
                If SilaBranchMode.IsBranchDatabase AndAlso
                   Not VelratoStartupDatabaseVersionPolicy.HasPendingNotice Then
                    SilaBranchMode.OfferUpdateAtSignIn(Me, TelvaBexVersion)
                End If
                ' Tree settings load before the session flag. User_Setting runs only once
                ' PrepareAcceptedUserSessionFlag has succeeded.
                Tree_Setting()

                If Not PrepareAcceptedUserSessionFlag() Then
                    Exit Sub
                End If

                User_Setting()

                Prog_Setting()

                If Not newerDatabase Then

                    ' A failure here does not stop the login. It is traced, appended to the
                    ' startup log, and shown as a warning, and sign-in continues.
                    Try
                        LabDefaultCatalogService.EnsureExisting(
                            OBJ.SQLconn.ConnectionString,
                            OBJ.ToDec(User))
                    Catch ex As Exception
                        Trace.TraceError(
                            "Laboratory default catalog setup failed: " & ex.ToString())
                        Dim DiagnosticPath = VelratoStartupCoordinator.AppendStartupLog({
                            Date.UtcNow.ToString("O"),
                            "Stage=LaboratoryDefaultCatalog",
                            ex.ToString()})
                        Dim SetupMessage =
                            "تعذر استكمال قوالب المختبر لهذه الشركة. " &
                            "بياناتها الحالية محفوظة؛ راجع إعداد المختبر أو تواصل مع الدعم."
                        ' A schema-not-ready exception supplies its own user message, which
                        ' replaces the generic one.
                        If TypeOf ex Is MedicalSchemaNotReadyException Then _
                            SetupMessage = CType(ex, MedicalSchemaNotReadyException).Result.UserMessage
                        ' The log path is appended only when AppendStartupLog returned a non-empty
                        ' path.
                        If DiagnosticPath <> "" Then _
                            SetupMessage &= vbCrLf & "سجل التشخيص: " & DiagnosticPath

                        XtraMessageBox.Show(Me, SetupMessage, "تجهيز المختبر",
                                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try

                End If
                ' History is written only when the user number is nonzero.
                If OBJ.ToDec(User) <> 0 Then

                    SetUserHistory(0, 0, "تسجيل الدخول", "تسجيل دخول للنظام باسم مستخدم: [ " & userCaption & " ]  عند الساعة: " & Now & " ")

                    If UserPass.Text.Trim() = "20098" Then
                        AllowSkipAgreament = True
                    End If
                End If

                SysCurrID = OBJ.ToDec(ProgDr("CurrID"))

                ' One query returns both the currency name and a flag that is 1 when any
                ' non-deleted TblQaid row uses a different currency. For example, SysCurrID 1 and
                ' a row with CurrID 2 and Del 0 give MultiCurr 1.
                Dim currencyDt As DataTable = OBJ.GetDataTable(
                    "SELECT " &
                    "(SELECT TOP(1) CurrName FROM TblCurrency WHERE CurrID=" & ProgDr("CurrID") & ") AS CurrName, " &
                    "CASE WHEN EXISTS(SELECT TOP(1) CurrID FROM TblQaid WHERE CurrID<>" & SysCurrID & " AND Del<>1) THEN 1 ELSE 0 END AS MultiCurr")

                If currencyDt IsNot Nothing AndAlso currencyDt.Rows.Count > 0 Then
                    SysCurrName = If(IsDBNull(currencyDt.Rows(0)("CurrName")),
                                     "", currencyDt.Rows(0)("CurrName").ToString())
                    IsSysMultiCurr = (OBJ.ToDec(currencyDt.Rows(0)("MultiCurr")) = 1)
                Else
                    ' Fallback when the combined query returns no table or no rows. Two separate
                    ' queries produce the same two values.
                    SysCurrName = OBJ.GetValue("SELECT CurrName FROM TblCurrency WHERE CurrID=" & ProgDr("CurrID"), "CurrName")
                    IsSysMultiCurr = OBJ.CheckRecordExsist("SELECT TOP(1) CurrID FROM TblQaid WHERE CurrID<>" & SysCurrID & " AND Del<>1")
                End If

                ' An empty value or "0" both fall back to the default unit text. Both comparisons
                ' are evaluated because the operator is And.
                If ProgDr("DefultUnity").ToString() <> "" And ProgDr("DefultUnity").ToString() <> "0" Then
                    SysDefultUnity = ProgDr("DefultUnity")
                Else
                    SysDefultUnity = "قطعة"
                End If

                Try
                    SplashScreenManager.CloseForm()

                Catch ex As Exception

                End Try
                ' The migration trace and the IsUpdated reset happen only in non-atomic startup.
                If IsUpdated AndAlso Not UseAtomicStartup Then
                    Trace.TraceInformation(
                        "VELRATO_STARTUP_MAINTENANCE " &
                        "DATABASE_MIGRATION_APPLIED")
                    IsUpdated = False
                End If
                ' Non-atomic startup shows the splash form modally here. Atomic startup instead
                ' ends the dialog with OK at the end of this method.
                If Not UseAtomicStartup Then
                    Dim SplashForm As New frmSplashScreen()
                    SplashForm.ShowDialog()
                End If

            ElseIf FormType = "LogOut" Then

                If OBJ.ToDec(User) <> 0 Then

                    SetUserHistory(0, 0, "تسجيل الدخول", "تسجيل دخول للنظام باسم مستخدم: [ " & userCaption & " ]  عند الساعة: " & Now & " ")

                End If

                ' Setting FormType back to LogIn makes the next Sys_Logging run the full startup
                ' path.
                FormType = "LogIn"

                If Not PrepareAcceptedUserSessionFlag() Then
                    Exit Sub
                End If

                User_Setting()
            End If

            ' Closes any wait form on both paths. Errors are ignored because none may be open.
            Try
                SplashScreenManager.CloseForm()

            Catch

            End Try

            ' If no branch session is chosen, the form is restored and the login stops.
            If Not SilaBranchSession.ChooseAfterLogin(Nothing) Then
                RestoreAtomicLoginAfterFailure()
                Exit Sub
            End If

            ClaimSingleUserSession()
            Try
                VelratoDocumentClassificationRuntime.StartAuthenticated()
            Catch ex As SilaClassificationAccessException
                RestoreAtomicLoginAfterFailure()
                XtraMessageBox.Show(ex.Message, "سرية المستندات",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Warning)
                Exit Sub
            End Try


            ' Non-branch databases adopt the PC link in the background. Branch databases without
            ' an active local copy start the PC return in the background instead.
            If Not SilaBranchMode.IsBranchDatabase Then _
               VelratoBranchPcLink.AdoptInBackground(
                  OBJ.SQLconn.ConnectionString,
                  Convert.ToString(DataBaseName,
                                   System.Globalization.CultureInfo.InvariantCulture),
                  OBJ.ToDec(User),
                  CurrentBranchID)
            If SilaBranchMode.IsBranchDatabase AndAlso
               Not VelratoConnectionSettings.LocalCopyActive Then _
               VelratoBranchMigration.PcReturnInBackground(OBJ.SQLconn.ConnectionString)

            ' The offline desk refresh happens only for non-branch logins and receives the typed
            ' password text.
            If Not SilaBranchMode.IsBranchDatabase Then _
               SilaOfflineDesk.RefreshAfterOnlineLogin(
                  OBJ.ToDec(User),
                  UserCaption,
                  UserPass.Text,
                  IsSupportLogin)

            ' In atomic startup the caller's dialog ends with OK, and FormType is left as LogIn.
            If UseAtomicStartup Then
                FormType = "LogIn"
                Me.DialogResult = DialogResult.OK
                Me.Close()
            End If

        Catch ex As Exception
            ' The generic handler also restores the form, because the failure may have happened
            ' after Hide.
            RestoreAtomicLoginAfterFailure()
            XtraMessageBox.Show("توجد مشكلة في تسجيل الدخول, الرجاء الإتصال بمسـؤول النظـام", "Error On Logging", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Does nothing if the form is disposed. Otherwise it cancels the owner's workspace
    ''' presentation when the owner is a FrmMain and closes any wait form. It then resets
    ''' DialogResult to None so a modal display does not end, and shows and activates the form with
    ''' the password text selected for retyping.
    ''' </summary>
    Private Sub RestoreAtomicLoginAfterFailure()

        If IsDisposed Then Exit Sub

        TryCast(Owner, FrmMain)?.CancelWorkspaceLoginPresentation()

        Try
            SplashScreenManager.CloseForm()
        Catch
        End Try

        DialogResult = DialogResult.None
        Show()
        BringToFront()
        Activate()
        UserPass.Select()
        UserPass.SelectAll()

    End Sub

    ''' <summary>
    ''' Shared click handler that opens the product's WhatsApp contact through shell execution, only
    ''' when the system type matches the Velrato name.
    ''' </summary>
    Friend Shared Sub OpenVelratoWhatsApp(sender As Object, e As EventArgs)

        If SystemTypeName = VelratoName Then
            Process.Start(New ProcessStartInfo("https://wa.me/218900000000") With {
                .UseShellExecute = True})
        End If

    End Sub

    Private Sub ApplyLoginContactFooter()

        ' The handler is removed first so repeated calls never attach it twice. Removing a handler
        ' that is not attached has no effect.
        RemoveHandler LabelControl1.Click, AddressOf OpenVelratoWhatsApp

        If SystemTypeName = VelratoName Then
            LabelControl1.Text =
                "شركة المثال للبرمجيات — المدينة، الشارع الرئيسي — واتساب 0900000000"
            LabelControl1.Cursor = Cursors.Hand
            AddHandler LabelControl1.Click, AddressOf OpenVelratoWhatsApp
        ElseIf SystemTypeName = PelvatixName Then
            LabelControl1.Text = "   " & SystemTypeText2 & "  |  المدينة الشارع الرئيسي"
        End If

    End Sub

    ''' <summary>
    ''' Also called again with Nothing arguments after the connection file is imported. Nothing for
    ''' e blocks a second import.
    ''' </summary>
    Public Sub Frm_login_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.BtnHelp.Visible = ZaldaTorProductPolicy.IsEnabled(SystemTypeName, VelratoName)
        ApplyLoginContactFooter()
        VelratoBranchMigration.ReleaseMainMarkOfBranchPc()   ' لا نتشبث بقاعدة مكتب الفرع بعد الخروج
        ' Connection settings are copied into globals only while the connection is closed.
        If OBJ.SQLconn.State = ConnectionState.Closed Then

            ServerName = VelratoConnectionSettings.server_name
            UserID = VelratoConnectionSettings.name_sa
            UserPassword = VelratoConnectionSettings.pas_sa
            DataBaseName = VelratoConnectionSettings.Database
            DefultDataBaseName = VelratoConnectionSettings.CnDataBase

            ' All four values must be non-empty. With no AccessPort a local connection is opened,
            ' and with a port a network connection is used.
            If ServerName <> "" And DataBaseName <> "" And UserID <> "" And UserPassword <> "" Then

                If AccessPort = "" Then
                    If VelratoConnectionSettings.name_sa <> "" Then
                        ERR = OBJ.LocalConnection(ServerName, DataBaseName, UserID, UserPassword, False)
                    Else
                        ERR = OBJ.LocalConnection(ServerName, DataBaseName, False)
                    End If
                Else
                    ERR = OBJ.NetWorkConnection(ServerName, AccessPort, DataBaseName, UserID, UserPassword, False)
                End If

            Else
                ' The file import is skipped on the recursive call, where e is Nothing, so an
                ' incomplete file cannot cause endless reloading.
                If Not IsNothing(e) Then


                    ' Lines are read by position: server, user, password, sharing path, company
                    ' database, SkipUpdate, IsMainServer. The first four split at the first colon
                    ' only, so "ServerName:a:b" yields "a:b". Later lines take only the segment
                    ' after the first colon. A line without a colon throws and falls to the
                    ' caller.
                    Dim Path As String = Application.StartupPath & "\ConnectionSetting.txt"

                    If System.IO.File.Exists(Path) = True Then
                        Using Reader As New System.IO.StreamReader(Path)
                        Dim Counter As Integer = 0

                        Do While Reader.Peek <> -1
                            If Counter = 0 Then
                                My.Settings.ServerName = Reader.ReadLine.Split(New Char() {":"c}, 2)(1)
                                My.Settings.Save()
                            ElseIf Counter = 1 Then
                                My.Settings.UserID = Reader.ReadLine.Split(New Char() {":"c}, 2)(1)
                                My.Settings.Save()
                            ElseIf Counter = 2 Then
                                My.Settings.UserPassword = Reader.ReadLine.Split(New Char() {":"c}, 2)(1)
                                My.Settings.Save()

                            ElseIf Counter = 3 Then
                                My.Settings.SharingPath = Reader.ReadLine.Split(New Char() {":"c}, 2)(1)
                                My.Settings.Save()
                            ElseIf Counter = 4 Then
                                VelratoConnectionSettings.Company_db = Reader.ReadLine.Split(":")(1)
                                My.Settings.Save()
                            ElseIf Counter = 5 Then
                                My.Settings.SkipUpdate = CBool(Reader.ReadLine.Split(":")(1))
                                My.Settings.Save()
                            ElseIf Counter = 6 Then
                                My.Settings.IsMainServer = CBool(Reader.ReadLine.Split(":")(1))
                                My.Settings.Save()
                                ' Reading ends after the seventh line.
                                Reader.Close()
                                Exit Do
                            End If
                            Counter += 1
                        Loop
                        End Using

                        ' Reloads with Nothing arguments so the settings path is tried again.
                        Frm_login_Load(Nothing, Nothing)
                        Exit Sub
                    End If

                End If
            End If

        End If

        ' If the connection is still closed, the user list is not filled and loading stops.
        If OBJ.SQLconn.State = ConnectionState.Closed Then
            XtraMessageBox.Show("توجد مشكلة في الاتصال بقاعدة البيانات, الرجاء الإتصال بمسـؤول النظـام", "Error in Connection", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        OBJ.FillDxList(UserName, "SELECT * FROM TblUser", "UserName", "UserNo")

        ' Both flags stay 0 when the settings table returns no row.
        Dim ProgDt As DataTable = LoadLoginDataTable(
            "SELECT TOP(1) ProgLogOut, AllowLocalUpdate FROM TblProgSetting",
            "Login.StartupProgFlags", False)
        Dim ProgLog As Decimal = 0
        Dim AllowLocalUpdate As Decimal = 0
        If ProgDt IsNot Nothing AndAlso ProgDt.Rows.Count > 0 Then
            ProgLog = OBJ.ToDec(ProgDt.Rows(0)("ProgLogOut"))
            AllowLocalUpdate = OBJ.ToDec(ProgDt.Rows(0)("AllowLocalUpdate"))
        End If

        ' Value 1 means maintenance: the auto-closing message (5000 ms) is shown and the form
        ' stays open. Value 2 exits the application after the message.
        If ProgLog = 1 Or ProgLog = 2 Then

            Dim args As New XtraMessageBoxArgs()
            args.AutoCloseOptions.Delay = 5000
            args.AutoCloseOptions.ShowTimerOnDefaultButton = True
            args.Icon = Icon
            args.Caption = "الأمان"

            If ProgLog = 1 Then
                args.Text = "تم إيقاف المنظومة لغرض الصيانة من قبل مشرف النظام"
            ElseIf ProgLog = 2 Then
                args.Text = "يوجد خطأ في الإتصال بقاعدة البيانات, الرجاء الإتصال بمسـؤول النظـام" & vbNewLine &
                            "Error Code: 19-98"
            End If

            XtraMessageBox.Show(args)

            If ProgLog = 1 Then
                _maintenanceStop = True
            Else
                Application.Exit()
                Exit Sub
            End If

        End If

        If AllowLocalUpdate = 1 Then
            Install_Local_Update()

        End If

        ' During maintenance any preset user is cleared, so the user name must be chosen by hand.
        If _maintenanceStop Then
            _presetUser = False
            UserNo.Text = ""
            UserName.Text = ""
        End If

        If _presetUser Then
            UserPass.Select()
        Else
            UserName.Select()
        End If

        ' Apply any preset password only if preset user login requested
        If _presetUser AndAlso Not String.IsNullOrEmpty(SilentPassword) AndAlso Not _maintenanceStop Then
            ' The preset password is used once and then set to Nothing. The form is made
            ' transparent, and SilentSignInNow is queued with BeginInvoke so it runs after Load
            ' completes.
            UserPass.Text = SilentPassword
            SilentPassword = Nothing
            Me.Opacity = 0   'hide form while processing system login
            Me.BeginInvoke(New MethodInvoker(AddressOf SilentSignInNow))
        End If

    End Sub

End Class
