' Runs the company-selection window at startup. It colours the status label and grid selection to
' match the current DevExpress skin, and it enforces a single running instance through a named
' mutex. It loads the company list either from the cloud or from dbo.COMPANY in the configured SQL
' Server database, then applies any staged update. The Load handler drives the flow: culture and
' theme first, then button wiring, the mutex decision, the connection defaults and show_company,
' and finally Install_Update and the caption. Registry load failures are classified by SQL error
' number and become an empty grid, a device-profile list or a logged warning.
Imports System.Threading
Imports System.Text
Imports DevExpress.XtraEditors
Imports System.Data.SqlClient

Partial Public Class FrmChoseCombany
    Inherits DevExpress.XtraEditors.XtraForm


    ''' <summary>
    ''' Picks a dark or light foreground for the two lifecycles it recognises. For any other value,
    ''' including Nothing, no colour is assigned and UseForeColor is switched off below, so the
    ''' label goes back to the skin's own colour instead of keeping a stale trial or paid colour.
    ''' </summary>
    Private Sub ApplySelectorStatusColor(lifecycle As String)

        ' Stored before colouring so that SelectorSkinChanged can replay the last lifecycle when
        ' the skin changes.
        _selectorStatusLifecycle = lifecycle

        Dim darkTheme = VelratoWorkspaceThemeHelper.IsDarkTheme

        Select Case lifecycle

            Case “TrialActive”

                ResidentStartupStatus.Appearance.ForeColor = If(
                darkTheme,
                Color.FromArgb(255, 180, 84),
                Color.FromArgb(163, 75, 0))

            Case “Paid”

                ResidentStartupStatus.Appearance.ForeColor = If(
                darkTheme,
                Color.FromArgb(119, 221, 160),
                Color.FromArgb(22, 115, 67))

        End Select

        ' Switching UseForeColor off is what clears a colour applied earlier; setting ForeColor
        ' alone would leave it visible.
        ResidentStartupStatus.Appearance.Options.UseForeColor =
        lifecycle = “TrialActive” OrElse lifecycle = “Paid”

    End Sub


    ''' <summary>
    ''' Raised by the shared default look-and-feel on every skin change. It is skipped once the form
    ''' is disposed or closing, so no control is touched during teardown. Both the status colour and
    ''' the grid palette are reapplied because both depend on IsDarkTheme.
    ''' </summary>
    Private Sub SelectorSkinChanged(sender As Object, e As EventArgs)

        If IsDisposed OrElse _selectorClosing Then Exit Sub

        ApplySelectorStatusColor(_selectorStatusLifecycle)
        ApplyCompanySelectionPalette()

    End Sub


    ''' <summary>
    ''' Gives focused rows, selected rows and selection shown while the grid lacks focus the same
    ''' green pair, so a chosen company looks the same whether or not the grid has focus. The dark
    ''' theme uses a dark background with pale text, and the light theme uses the reverse.
    ''' </summary>
    Private Sub ApplyCompanySelectionPalette()

        Dim darkTheme = VelratoWorkspaceThemeHelper.IsDarkTheme

        Dim selectionBack = If(
        darkTheme,
        Color.FromArgb(27, 77, 53),
        Color.FromArgb(218, 241, 225))

        Dim selectionFore = If(
        darkTheme,
        Color.FromArgb(226, 246, 234),
        Color.FromArgb(21, 89, 48))

        For Each appearance As DevExpress.Utils.AppearanceObject In {
        GridView1.Appearance.FocusedRow,
        GridView1.Appearance.SelectedRow,
        GridView1.Appearance.HideSelectionRow
    }

            appearance.BackColor = selectionBack
            appearance.ForeColor = selectionFore

        Next

    End Sub


    ''' <summary>
    ''' Subscribes only once a handle exists and applies the palette for the initial skin.
    ''' OnHandleDestroyed removes the same handler, so a recreated handle is not left with two
    ''' subscriptions on the shared static event.
    ''' </summary>
    Protected Overrides Sub OnHandleCreated(e As EventArgs)

        MyBase.OnHandleCreated(e)

        AddHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged,
        AddressOf SelectorSkinChanged

        ApplyCompanySelectionPalette()

    End Sub


    Protected Overrides Sub OnHandleDestroyed(e As EventArgs)

        ' Unsubscribing before the base call stops the static StyleChanged event from keeping a
        ' reference to this form after its handle is gone.
        RemoveHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged,
        AddressOf SelectorSkinChanged

        MyBase.OnHandleDestroyed(e)

    End Sub


    Public Sub SetSystemInfo(Optional changeDefaultCompanyDatabase As Boolean = False)
        If SystemTypeName = VelratoName Then

            My.Settings.ApplicationName_ = "TelvaBex"
            ' The activation server's host is the ActivationServerHost setting of App.config where it is set.
            ServerConnectionString = "Server=" & If(System.Configuration.ConfigurationManager.AppSettings("ActivationServerHost"), "203.0.113.10") & ";Database=dbVelratoActivation;User Id=Velrato;Password=<password>;"
            SystemTypeText = "نظام سِـيلا لإدارة الحسابات والمخازن والتصنيع"
            SystemTypeText2 = "نظام سيلا لإدارة الحسابات - شركة سيلا للتكنولوجيا"
            PictureEditLogo.Image = My.Resources.VelratoSideLogo

            lbllogo.Text = "© 2026 VELRATO Technology. All Rights Reserved"

        ElseIf SystemTypeName = PelvatixName Then

            ' Same shape as the branch above, using the other product's activation database and
            ' login; the AppSettings host override applies here too.
            My.Settings.ApplicationName_ = "PelvatixSystem"

            ServerConnectionString = "Server=" & If(System.Configuration.ConfigurationManager.AppSettings("ActivationServerHost"), "activation-db.example") & ";Database=dbPelvatixActivation;User Id=Pelvatix;Password=<password>;"

            SystemTypeText = "نظام القلال لإدارة الحسابات والمخازن والتصنيع"
            SystemTypeText2 = "نظام القلال لإدارة الحسابات - شركـة القلال للحلول البرمجية"
            PictureEditLogo.Image = My.Resources.PelvatixSideLogo

            lbllogo.Text = "© 2026 Pelvatix Company. All Rights Reserved"
        End If

        If changeDefaultCompanyDatabase Then
            If SystemTypeName = VelratoName Then

                My.Settings.Company_db = "A_TelvaBex"

            ElseIf SystemTypeName = PelvatixName Then

                My.Settings.Company_db = "A_PelvatixSystem"

            End If
            ' Keeps the in-memory Company_db in step with the setting before Save writes it out.
            Company_db = My.Settings.Company_db

            My.Settings.Save()

        End If
        UpdateCompanySelectionSupportAvailability()
    End Sub

    Private Sub LogDirectUpdateEvent(eventCode As String)
        Try
            ' A null code is logged as UNSPECIFIED, and any tracing exception is swallowed, so
            ' logging can never abort the update path.
            Trace.TraceWarning("VELRATO_DIRECT_UPDATE " & If(eventCode, "UNSPECIFIED"))
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Tries each of the two metadata names in both roots, which makes four paths. Each delete has
    ''' its own try block, so one locked or inaccessible file is logged and skipped while the other
    ''' paths are still tried. Blank roots are skipped without logging.
    ''' </summary>
    Private Sub RemoveObsoleteUpdateMetadata(applicationRoot As String, updateRoot As String)
        Dim obsoleteNames() As String = {"latest-update.json", FailedUpdateMarkerName}
        For Each metadataName As String In obsoleteNames
            For Each rootDirectory As String In New String() {applicationRoot, updateRoot}
                Try
                    If String.IsNullOrWhiteSpace(rootDirectory) Then
                        Continue For
                    End If

                    Dim metadataPath = System.IO.Path.Combine(rootDirectory, metadataName)
                    If System.IO.File.Exists(metadataPath) Then
                        System.IO.File.Delete(metadataPath)
                    End If
                Catch ex As Exception
                    LogDirectUpdateEvent("METADATA_CLEANUP_SKIPPED " & metadataName & " " & ex.GetType().Name)
                End Try
            Next
        Next
    End Sub

    ''' <summary>
    ''' Applies a staged update from TelvaBex-Update under the startup folder, in this order: clear
    ''' stale metadata, require the staged executable, hand the folder to TryApply, delete the
    ''' staging folder, and restart only if the executable was replaced. Every failure ends in a
    ''' logged skip rather than an exception, so startup continues on the current version.
    ''' </summary>
    Private Sub Install_Update()
        Try
            ' GetFullPath makes both roots passed to the installer absolute.
            Dim applicationRoot = System.IO.Path.GetFullPath(Application.StartupPath)
            Dim updateRoot = System.IO.Path.Combine(applicationRoot, "TelvaBex-Update")

            RemoveObsoleteUpdateMetadata(applicationRoot, updateRoot)

            ' A staged update must contain TelvaBex.exe. Without it, nothing in the update folder
            ' is applied.
            If Not System.IO.File.Exists(System.IO.Path.Combine(updateRoot, "TelvaBex.exe")) Then
                Return
            End If

            ' The installer receives a callback, so its own messages go through the same trace tag
            ' as this method's.
            Dim updateResult = SilaDirectUpdateInstaller.TryApply(
            applicationRoot,
            updateRoot,
            Sub(message) LogDirectUpdateEvent(message))

            ' A null result, or one that installed neither the executable nor any file, counts as
            ' not applied. The staging folder is left in place, and the next load finds the
            ' executable there again.
            If updateResult Is Nothing OrElse (Not updateResult.ExecutableInstalled AndAlso updateResult.FilesApplied = 0) Then
                LogDirectUpdateEvent("DIRECT_UPDATE_NOT_APPLIED")
                Return
            End If

            ' Cleanup runs only after at least a partial apply. A failure here is logged and does
            ' not block the restart below.
            Try
                If System.IO.Directory.Exists(updateRoot) Then
                    System.IO.Directory.Delete(updateRoot, True)
                End If
            Catch ex As Exception
                LogDirectUpdateEvent("UPDATE_FOLDER_CLEANUP_SKIPPED " & ex.GetType().Name)
            End Try

            ' When only other files were applied, the current process carries on without a
            ' relaunch.
            If updateResult.ExecutableInstalled Then
                Application.Restart()
            End If
        Catch ex As Exception
            LogDirectUpdateEvent("AUTOMATIC_UPDATE_SKIPPED " & ex.GetType().Name)
        End Try
    End Sub

    ' أي زر يلغي الشركة المحفوظة في ثواني التأخير — تفاعل يدوي يمنع القفز غير المقصود
    Private Sub AnyButton_Click(sender As Object, e As EventArgs)
        ' AddHandler adds this handler alongside each button's own Click handler rather than
        ' replacing it.
        CancelResidentAutomaticSelection()
    End Sub

    ' دالة لإضافة الحدث لجميع الأزرار
    Private Sub AddClickEventToButtons(parent As Control)
        ' Recurses into child controls so that buttons nested in panels and groups are covered.
        ' Only buttons present when it runs get the handler, and a second pass would attach a
        ' second handler to each one.
        For Each ctrl As Control In parent.Controls
            If TypeOf ctrl Is SimpleButton Then
                AddHandler ctrl.Click, AddressOf AnyButton_Click
            End If
            If ctrl.HasChildren Then
                AddClickEventToButtons(ctrl)
            End If
        Next
    End Sub

    Private Sub FrmChoseCombany_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        VelratoUpdateHealthSignal.TrySignalFromEnvironment()
        ReleaseInformation.Text = SilaReleaseInformation.Caption()

        UpdateCompanySelectionSupportAvailability()
        ' Only the UI culture becomes Arabic, so resource lookups change while number and date
        ' formatting keep the current culture.
        Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo("ar")
        VelratoProductThemePolicy.ApplyForCompanySelection()
        DevExpress.LookAndFeel.UserLookAndFeel.ForceCompactUIMode(True, False)
        DevExpress.XtraEditors.WindowsFormsSettings.DefaultFont = New Font("Segoe UI", 8.25!)

        SidebarTools.Visible = False
        PictureEditLogo.Visible = True
        PictureEditLogo.BringToFront()

        AddClickEventToButtons(Me)

        ' The null check keeps a repeated Load from adding a second filter to the application-wide
        ' message filter chain.
        If residentInputFilter Is Nothing Then
            residentInputFilter = New ResidentCompanyInputFilter(Me)
            Application.AddMessageFilter(residentInputFilter)
        End If
        ' The timer runs only while a resident automatic start is pending, and the status text
        ' tells the user which mode applies.
        LogginTimer.Enabled = ResidentStartup.Pending
        ResidentStartupStatus.Text = If(ResidentStartup.Pending,
                                        "بانتظار دقيقة لفتح الشركة الافتراضية؛ أي تدخل يدوي يلغي الفتح التلقائي.",
                                        "يمكن حفظ الشركة المحددة كافتراضية لهذا الجهاز من الزر أدناه.")

        ' Named mutex shared by every instance on the machine. If it cannot be taken within five
        ' seconds, ReplaceTrayResidentInstance decides between replacing a tray-resident copy and
        ' running beside it.
        objMutex = New Mutex(False, "TelvaBex")
        Dim startupTrayDecision = TrayReplaceOutcome.NoTrayInstance
        If Not TryAcquireStartupMutex(objMutex) Then
            startupTrayDecision = ReplaceTrayResidentInstance(objMutex)
        Else
            startupTrayDecision = TrayReplaceOutcome.Acquired
        End If

        ' Both outcomes that do not own the mutex close the handle and clear objMutex, so only an
        ' instance that acquired it keeps it.
        If startupTrayDecision = TrayReplaceOutcome.ContinueAsExtraCopy Then
            objMutex.Close()
            objMutex = Nothing
        ElseIf startupTrayDecision = TrayReplaceOutcome.NoTrayInstance Then
            objMutex.Close()
            objMutex = Nothing

            Dim args As XtraMessageBoxArgs = New XtraMessageBoxArgs

            args.AutoCloseOptions.Delay = 5000 'Milliseconds
            args.AutoCloseOptions.ShowTimerOnDefaultButton = True
            args.Icon = DevExpress.Utils.Drawing.Helpers.StockIconHelper.GetWindows8AssociatedIcon(SystemIcons.Information)

            args.Caption = "تنبيه"
            args.Text = "توجد نسخة مشغلة من النظام, هل تريد الإستمرار على أية حال ؟"
            args.DefaultButtonIndex = 1
            args.Buttons = New DialogResult() {DialogResult.Yes, DialogResult.No}

            If DevExpress.XtraEditors.XtraMessageBox.Show(args) = DialogResult.No Then
                End
            End If

        End If
        Try
            ' Holds the resolved defaults so that the settings callback below can read them
            ' through settingsUpdate.State.
            Dim connectionState As New StartupConnectionState

            ' السحابة هي النظام المصدر عندما تتوفر الإتاحة.
            If SilaCloudRuntime.IsOnline Then
                ' Returning here leaves the whole Sub, so the cloud path also skips Install_Update
                ' and the caption code below.
                InitializeCloudSelector()
                Return
            End If

            ' Resolve fills blank saved values, using the machine name among its inputs.
            ' UsesDefaultValues reports whether anything was filled, and settings are rewritten
            ' only in that case.
            connectionState.Defaults = SilaStartupConnectionDefaults.Resolve(My.Settings.server_name, My.Settings.name_sa, My.Settings.pas_sa, My.Settings.Company_db, Environment.MachineName)
            ' Runs before any module field is set. An exception from it lands in the catch below,
            ' which shows the load error, and no company list is loaded.
            SilaCloudRuntime.ValidateServerAccess(connectionState.Defaults.ServerName, connectionState.Defaults.CompanyDatabase)

            If connectionState.Defaults.UsesDefaultValues Then
                Dim settingsUpdate As New StartupSettingsUpdate
                settingsUpdate.State = connectionState
                settingsUpdate.ConnectionString = SilaStartupConnectionDefaults.BuildServerConnectionString(settingsUpdate.State.Defaults)

                ' The settings change goes through SilaSettingsStore with settingsUpdate.Apply as
                ' the callback, which carries both the state and the built connection string.
                SilaSettingsStore.UpdateSettings(AddressOf settingsUpdate.Apply)
            End If

            ' The module fields are copied from the resolved defaults rather than from
            ' My.Settings, so they hold the filled-in values whether or not the update ran.
            ServerName = connectionState.Defaults.ServerName
            UserID = connectionState.Defaults.UserName
            UserPassword = connectionState.Defaults.Password
            Company_db = connectionState.Defaults.CompanyDatabase

            ApplyCompanySelectionProduct(Company_db)
            show_company()
        Catch ex As Exception
            ' Only the exception type is traced; the user sees a generic retry message.
            Trace.TraceError("VELRATO_COMPANY_STARTUP LOAD_FAILED ErrorType=" & ex.GetType().FullName)
            XtraMessageBox.Show("تعذر تحميل شاشة الشركات. الرجاء إعادة المحاولة.", "تشغيل النظام", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Install_Update()

        Try
            If SystemTypeName = VelratoName Then lbllogo.Text = "© " & Now.Year & " VELRATO Technology. All Rights Reserved"

            ' The version label is kept in Tag and appended to the title. If building it throws,
            ' the catch shows the product text alone.
            Me.Tag = "الإصدار: " & TelvaBexModule.TelvaBexVersion + " بتاريخ: (" + TelvaBexModule.TelvaBexVersionDate + ") م"

            Me.Text = "" & TelvaBexModule.SystemTypeText & " - " & Me.Tag.ToString

        Catch ex As Exception

            Me.Text = "" & TelvaBexModule.SystemTypeText

        End Try

        ApplySelectorProductCaption()

    End Sub

    ''' <summary>
    ''' Returns NoTrayInstance when no tray copy exists or the exit signal cannot be sent. Otherwise
    ''' it asks the user, with No as default and a ten-second auto-close; anything but Yes ends the
    ''' process. It then signals the tray copy to exit, polls until that copy is gone, and waits for
    ''' the mutex. If the mutex is still held, it tells the user and returns ContinueAsExtraCopy.
    ''' </summary>
    Private Shared Function ReplaceTrayResidentInstance(instanceMutex As Mutex) As TrayReplaceOutcome
        If Not FrmMain.TrayResidentInstanceExists() Then
            Return TrayReplaceOutcome.NoTrayInstance
        End If

        Dim choice As New XtraMessageBoxArgs()
        choice.AutoCloseOptions.Delay = 10000
        choice.AutoCloseOptions.ShowTimerOnDefaultButton = True
        choice.Icon = DevExpress.Utils.Drawing.Helpers.StockIconHelper.GetWindows8AssociatedIcon(SystemIcons.Information)
        choice.Caption = "تنبيه"
        choice.Text = "توجد نسخة من النظام مصغرة بجانب الساعة. هل تريد إغلاقها وفتح النظام من جديد؟"
        choice.DefaultButtonIndex = 1
        choice.Buttons = New DialogResult() {DialogResult.Yes, DialogResult.No}
        If XtraMessageBox.Show(choice) <> DialogResult.Yes Then
            End
        End If

        If Not FrmMain.SignalTrayResidentExit() Then
            Return TrayReplaceOutcome.NoTrayInstance
        End If
        Dim acquired As Boolean = False
        Dim timeoutWatch = Stopwatch.StartNew()
        ' Polls every 200 ms for at most 60 seconds. For example, a copy that exits after 3
        ' seconds ends the loop after about 15 polls; one that never exits, plus the 15-second
        ' mutex wait, gives about 75 seconds before the message.
        While FrmMain.TrayResidentInstanceExists() AndAlso timeoutWatch.Elapsed.TotalSeconds < 60.0
            Thread.Sleep(200)
        End While
        Try
            ' An abandoned mutex still passes ownership to the waiter, so it is counted as
            ' acquired.
            acquired = instanceMutex.WaitOne(15000, False)
        Catch ex As AbandonedMutexException
            acquired = True
        End Try
        If acquired Then
            Return TrayReplaceOutcome.Acquired
        End If
        XtraMessageBox.Show("لم تُغلق النسخة السابقة بعد؛ قد تنتظر تأكيدًا منك. ستُفتح نسخة جديدة الآن بجانبها.", "تنبيه",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return TrayReplaceOutcome.ContinueAsExtraCopy
    End Function

    Private Shared Function TryAcquireStartupMutex(instanceMutex As Mutex) As Boolean
        Try
            ' Waits five seconds for ownership. An AbandonedMutexException means the previous
            ' owner ended without releasing it, and this thread now owns it, so it counts as
            ' success.
            Return instanceMutex.WaitOne(5000, False)
        Catch ex As AbandonedMutexException
            Return True
        End Try
    End Function

    ' إغلاق النافذة من شريط العنوان ينهي التطبيق بالكامل
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' The low four bits of wParam are used by the system, so they are masked off before
        ' comparing with SC_CLOSE.
        If m.Msg = &H112 Then ' WM_SYSCOMMAND
            ' SC_CLOSE = 0xF060
            If (m.WParam.ToInt64() And &HFFF0) = &HF060 Then
                ' Application.Exit ends the whole message loop rather than closing only this form,
                ' and the message is not passed on to the base procedure.
                Application.Exit()
                Exit Sub
            End If
        End If
        MyBase.WndProc(m)
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' The closing flag is set first so that a skin change during teardown is ignored. Then the
        ' exit is marked final, automatic selection is cancelled and pending cloud list and create
        ' operations are cancelled before the base close.
        _selectorClosing = True
        VelratoStartupCoordinator.IsFinalExitRequested = True
        CancelResidentAutomaticSelection()
        If _cloudLoadCancellation IsNot Nothing Then
            _cloudLoadCancellation.Cancel()
        End If
        _cloudCreateCancellation.Cancel()
        MyBase.OnFormClosed(e)

    End Sub

    ''' <summary>
    ''' Refreshes resident-default availability for the current mode, then hands off to the cloud
    ''' refresh or loads dbo.COMPANY through the coordinator with a loader and a classifier. silent
    ''' only suppresses the warning box for general failures.
    ''' </summary>
    Public Sub show_company(Optional silent As Boolean = False)
        Dim loadResult As SilaCompanyRegistryLoadResult

        UpdateResidentDefaultAvailability(SilaCloudRuntime.IsOnline)

        If SilaCloudRuntime.IsOnline Then
            RefreshCloudCompanies(False)
            Return
        End If

        loadResult = SilaCompanyRegistryLoadCoordinator.Load(
            Function() LoadCompanyRegistryTable(BuildCompanyRegistryConnectionString()),
            AddressOf ClassifyCompanyRegistryFailure,
            Nothing)

        ApplyCompanyRegistryLoadResult(loadResult, silent)
    End Sub

    ''' <summary>
    ''' A successful load binds the table. A confirmed-absent registry database or a missing table
    ''' cancels automatic selection and shows an empty grid with the coordinator's message. Any
    ''' other failure tries the device-profile list, shows an empty grid if that is unavailable, and
    ''' logs. Every path reaches SetSystemInfo; the profile path calls it itself before returning.
    ''' </summary>
    Private Sub ApplyCompanyRegistryLoadResult(loadResult As SilaCompanyRegistryLoadResult, silent As Boolean)
        If loadResult.IsSuccess Then
            GridControl1.DataSource = loadResult.Companies
            GridControl1.Select()
            ' The guidance text replaces the status only when the status still begins with one of
            ' two fixed prefixes, so other messages, such as the pending-start notice, are kept.
            If loadResult.Companies IsNot Nothing AndAlso
               loadResult.Companies.Rows.Count > 0 AndAlso
               (ResidentStartupStatus.Text.StartsWith("لا يوجد سجل أنشطة", StringComparison.Ordinal) OrElse
                ResidentStartupStatus.Text.StartsWith("قاعدة سجل الأنشطة موجودة", StringComparison.Ordinal)) Then
                ResidentStartupStatus.Text = "اختر شركة افتراضية للتشغيل التلقائي على هذا الجهاز"
            End If
        ElseIf loadResult.FailureKind = SilaCompanyRegistryLoadFailureKind.RegistryAbsent Then
            CancelResidentAutomaticSelection()
            GridControl1.DataSource = CreateEmptyCompanyTable()
            GridControl1.Select()
            ResidentStartupStatus.Text = loadResult.ArabicMessage
        ElseIf loadResult.FailureKind = SilaCompanyRegistryLoadFailureKind.RegistryTableMissing Then
            CancelResidentAutomaticSelection()
            GridControl1.DataSource = CreateEmptyCompanyTable()
            GridControl1.Select()
            ResidentStartupStatus.Text = loadResult.ArabicMessage
        Else
            ' A denial skips the device-profile list and goes straight to the empty grid and the
            ' log; a null Failure still tries the list.
            If loadResult.Failure Is Nothing OrElse Not SilaBranchFallback.IsDenial(loadResult.Failure) Then
                If SilaBranchFallback.CompanyTableFromProfiles(CreateEmptyCompanyTable()) IsNot Nothing Then
                    GridControl1.DataSource = SilaBranchFallback.CompanyTableFromProfiles(CreateEmptyCompanyTable())
                    GridControl1.Select()
                    ResidentStartupStatus.Text = "تعذر تحميل قائمة الشركات؛ تظهر الشركات المجهزة على هذا الجهاز."
                    SetSystemInfo()
                    Return
                End If
            End If
            GridControl1.DataSource = CreateEmptyCompanyTable()
            ' The timer stops only when no resident start is pending, and the warning box is
            ' likewise held back while a start is pending.
            If Not ResidentStartup.Pending Then
                LogginTimer.Stop()
            End If
            ' The first SQL error number in the exception chain, or 0. Only a positive number adds
            ' the code and log file name to the message.
            Dim sqlNumber As Integer = WriteCompanyRegistryFailureLog(loadResult)
            ResidentStartupStatus.Text = loadResult.ArabicMessage
            If Not silent AndAlso Not ResidentStartup.Pending Then
                XtraMessageBox.Show(loadResult.ArabicMessage & If(sqlNumber > 0, Environment.NewLine & "رمز SQL: " & sqlNumber.ToString(Globalization.CultureInfo.InvariantCulture) & " — التفاصيل في سجل الدعم CompanyRegistry.log", ""), "تحميل الشركات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If

        SetSystemInfo()
    End Sub

    ''' <summary>
    ''' Walks the exception and its inner exceptions. It keeps the number of the first SqlException
    ''' and appends every SqlError (number, class, message) from each SqlException found. It traces
    ''' the coordinator's diagnostic and appends one UTF-8 line without BOM to the log file. File
    ''' errors are swallowed, and a null result logs NO_RESULT and Unknown and returns 0.
    ''' </summary>
    Private Function WriteCompanyRegistryFailureLog(loadResult As SilaCompanyRegistryLoadResult) As Integer
        Dim sqlNumber As Integer = 0
        Dim diagnostics As New StringBuilder()
        Dim current As Exception = If(loadResult Is Nothing, Nothing, loadResult.Failure)
        While current IsNot Nothing
            Dim sqlException = TryCast(current, SqlException)
            If sqlException IsNot Nothing Then
                If sqlNumber = 0 Then
                    sqlNumber = sqlException.Number
                End If
                For Each sqlError As SqlError In sqlException.Errors
                    diagnostics.Append(" | SQL ").Append(sqlError.Number).Append("/").Append(sqlError.[Class]).Append(": ").Append(sqlError.Message)
                Next
            End If
            current = current.InnerException
        End While

        Dim diagnosticLine As String = If(loadResult Is Nothing, "NO_RESULT", loadResult.TechnicalDiagnostic)
        Trace.WriteLine("Company registry load failed. " & diagnosticLine)
        Try
            ' Each line holds a round-trip UTC timestamp, the failure kind, the diagnostic and one
            ' " | SQL number/class: message" part per error.
            Dim logPath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TelvaBex", "Logs", "CompanyRegistry.log")
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(logPath))
            IO.File.AppendAllText(logPath,
                                  DateTime.UtcNow.ToString("O", Globalization.CultureInfo.InvariantCulture) & " " &
                                      If(loadResult Is Nothing, "Unknown", loadResult.FailureKind.ToString()) & " " &
                                      diagnosticLine & diagnostics.ToString() & Environment.NewLine,
                                  New UTF8Encoding(False))
        Catch
        End Try

        Return sqlNumber
    End Function

    Private Function BuildCompanyRegistryConnectionString() As String
        ' A non-blank name_sa selects a SQL login. Otherwise Windows authentication is used. For
        ' example, server SRV and Company_db A_TelvaBex without a login give "Data
        ' Source=SRV;Initial Catalog=A_TelvaBex;Integrated Security=True".
        If Not String.IsNullOrWhiteSpace(My.Settings.name_sa) Then
            Return "Data Source=" & My.Settings.server_name &
                                ";Initial Catalog=" & My.Settings.Company_db &
                                ";User ID=" & My.Settings.name_sa &
                                ";password=" & My.Settings.pas_sa &
                                ";Integrated Security=false"
        Else
            Return "Data Source=" & My.Settings.server_name &
                                ";Initial Catalog=" & My.Settings.Company_db &
                                ";Integrated Security=True"
        End If
    End Function

    ''' <summary>
    ''' Uses the same login choice as the builder above but targets master, so the registry database
    ''' can be checked even when it cannot be opened.
    ''' </summary>
    Private Function BuildCompanyRegistryMasterConnectionString() As String
        If Not String.IsNullOrWhiteSpace(My.Settings.name_sa) Then
            Return "Data Source=" & My.Settings.server_name &
                                ";Initial Catalog=master" &
                                ";User ID=" & My.Settings.name_sa &
                                ";password=" & My.Settings.pas_sa &
                                ";Integrated Security=false"
        Else
            Return "Data Source=" & My.Settings.server_name &
                                ";Initial Catalog=master" &
                                ";Integrated Security=True"
        End If
    End Function

    Private Function IsCompanyRegistryConfirmedAbsent() As Boolean
        ' Called only by the classifier after error 4060, so a failure to open the database
        ' becomes RegistryAbsent only when master confirms it is missing.
        Return SilaCompanyRegistryProvisioning.IsRegistryDatabaseConfirmedAbsent(
            BuildCompanyRegistryMasterConnectionString(),
            My.Settings.Company_db)
    End Function

    Private Function IsCompanyRegistryConfirmedPresent() As Boolean
        ' The counterpart check, used after error 208, so a missing table is reported only when
        ' the database itself is confirmed to exist.
        Return SilaCompanyRegistryProvisioning.IsRegistryDatabaseConfirmedPresent(
            BuildCompanyRegistryMasterConnectionString(),
            My.Settings.Company_db)
    End Function

    Private Function LoadCompanyRegistryTable(connectionString As String) As DataTable
        Dim dt As New DataTable

        ' Opens its own connection for each load; connection, open and query errors propagate out
        ' of the loader unhandled.
        Using cn As New SqlConnection(connectionString)
            cn.Open()

            ' The two selected columns match the schema of CreateEmptyCompanyTable, so the grid
            ' shows the same columns whether rows load or not.
            Dim strSQL As String = "SELECT c.COMPANY,c.databasename FROM dbo.COMPANY c"
            Using adp As New SqlDataAdapter(strSQL, cn)
                adp.Fill(dt)
            End Using
        End Using

        Return dt
    End Function

    ''' <summary>
    ''' Decides from the first SqlException in the chain only. Error 4060 (cannot open database) and
    ''' 208 (invalid object name) get the special kinds only when master confirms them. Any other
    ''' number, or an unconfirmed one, goes to ClassifySqlFailure, and a chain with no SqlException
    ''' gives General.
    ''' </summary>
    Private Function ClassifyCompanyRegistryFailure(failure As Exception) As SilaCompanyRegistryLoadFailureKind
        Dim current = failure
        While current IsNot Nothing
            Dim sqlException = TryCast(current, SqlException)
            If sqlException IsNot Nothing Then
                If sqlException.Number = 4060 AndAlso Me.IsCompanyRegistryConfirmedAbsent() Then
                    Return SilaCompanyRegistryLoadFailureKind.RegistryAbsent
                End If
                If sqlException.Number = 208 AndAlso Me.IsCompanyRegistryConfirmedPresent() Then
                    Return SilaCompanyRegistryLoadFailureKind.RegistryTableMissing
                End If
                Return SilaCompanyRegistryLoadCoordinator.ClassifySqlFailure(sqlException.Number, sqlException.Message)
            End If

            current = current.InnerException
        End While

        Return SilaCompanyRegistryLoadFailureKind.General
    End Function

    ''' <summary>
    ''' Schema-only table with the two registry columns, used for empty results and as the shape the
    ''' profile list is built into.
    ''' </summary>
    Private Function CreateEmptyCompanyTable() As DataTable
        Dim dt As New DataTable()
        dt.Columns.Add("COMPANY", GetType(String))
        dt.Columns.Add("databasename", GetType(String))
        Return dt
    End Function

End Class
