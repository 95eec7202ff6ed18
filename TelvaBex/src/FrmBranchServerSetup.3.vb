' Runs a DevExpress wizard that prepares this PC's local SQL Server engine so the branch can work
' offline. On load it lists the local SQL instances into the server picker, proposes one and
' starts an asynchronous check. ApplyState is the shared refresh point: control events, SetBusy
' and SetStep all call it, and it sets what is enabled or shown from the selected tab page, the
' _busy flag, the last check report, the online flag and the branch profile. Busy state is counted
' through _hold, so nested operations keep the form locked, and FormClosing refuses to close while
' busy. Helpers build the master connection string, resolve database and login names (each with a
' test override), and run short SQL commands that create the login, map the user and test whether
' a database exists.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public Class FrmBranchServerSetup
    Inherits DevExpress.XtraEditors.XtraForm

    Friend Property LastResult As SilaBranchSeedResult
    Friend Property LastRemote As VelratoBranchRemoteCopyResult
    Friend Property LastServiceIdentityGranted As Boolean
    Friend Property LastLinkResult As SilaBranchCompanyLinkResult
    Friend Property LastEntry As VelratoBranchLocalCopyEntry

    Friend ReadOnly Property Finished As Boolean
        Get
            Return _finished
        End Get
    End Property

    ''' <summary>
    ''' The Using block disposes the wizard after the modal ShowDialog returns, and the dialog
    ''' result is discarded.
    ''' </summary>
    Friend Shared Sub OpenForTechnician(ByVal owner As IWin32Window)
        Using wizard As New FrmBranchServerSetup()
            wizard.ShowDialog(owner)
        End Using
    End Sub

    Private Sub FrmBranchServerSetup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SilaBranchServerHooks.EnsureComposed(True)
        ' TryCast gives Nothing when ElevatedRunner is not a RunAsRunner, and then no owner handle
        ' is passed; otherwise the runner gets this form's window handle.
        Dim runner As VelratoBranchServerMachine.RunAsRunner = TryCast(ElevatedRunner, VelratoBranchServerMachine.RunAsRunner)
        If runner IsNot Nothing Then
            runner.OwnerHandle = Handle
        End If
        ServerName.Properties.Items.Clear()
        ' Both lists are cleared together so the combo items and _localEngines stay in step, since
        ' ProposeEngine reads only _localEngines.
        _localEngines.Clear()
        ' A failed probe is swallowed, which leaves both lists empty, so ProposeEngine then
        ' proposes an empty server name.
        Try
            For Each instance As VelratoBranchSqlInstance In VelratoBranchServerMachine.Probe.ListInstances()
                _localEngines.Add(instance.LocalDataSource)
                ServerName.Properties.Items.Add(instance.LocalDataSource)
            Next
        Catch ex As Exception
        End Try
        ' Windows authentication is the default, so ApplyState starts with the SQL user and
        ' password boxes disabled.
        UseWindows.Checked = True
        CheckMemo.Text = String.Empty
        ResultMemo.Text = String.Empty
        DoneInfo.Text = String.Empty
        ProposeEngine()
        ' ShowSteps reads exactly four entries, one per step line, and here all four start in the
        ' same waiting state.
        ShowSteps(New String() {"ينتظر", "ينتظر", "ينتظر", "ينتظر"})
        ApplyState()
        ' The asynchronous check starts only after every control has been reset and the engine
        ' name proposed.
        StartAsync()
    End Sub

    Private Sub UseWindows_CheckedChanged(sender As Object, e As EventArgs) Handles UseWindows.CheckedChanged
        ApplyState()
    End Sub

    Private Sub LinkAdvanced_Click(sender As Object, e As EventArgs) Handles LinkAdvanced.Click
        If Not _busy Then
            PageAdvanced.PageVisible = True
            Steps.SelectedTabPage = PageAdvanced
        End If
    End Sub

    Private Sub ServerName_EditValueChanged(sender As Object, e As EventArgs) Handles ServerName.EditValueChanged
        ' _settingEngine marks text set by SetEngine. Only a real user edit sets _engineTyped, and
        ' once it is set ProposeEngine never overwrites the user's server name again.
        If Not _settingEngine Then
            _engineTyped = True
        End If
        ApplyState()
    End Sub

    Private Sub BackupFile_EditValueChanged(sender As Object, e As EventArgs) Handles BackupFile.EditValueChanged
        ApplyState()
    End Sub

    Private Sub BranchChoice_SelectedIndexChanged(sender As Object, e As EventArgs) Handles BranchChoice.SelectedIndexChanged
        ApplyState()
    End Sub

    Private Sub Steps_SelectedPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles Steps.SelectedPageChanged
        ApplyState()
    End Sub

    Private Sub FrmBranchServerSetup_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape AndAlso Not _busy Then
            e.Handled = True
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Derives every control's enabled and visible state from scratch on each call, so it can be
    ''' called after any change without tracking which state came before.
    ''' </summary>
    Private Sub ApplyState()
        Dim page As DevExpress.XtraTab.XtraTabPage = Steps.SelectedTabPage
        Dim onMain As Boolean = page Is PageMain
        Dim onAdvanced As Boolean = page Is PageAdvanced
        Dim onDone As Boolean = page Is PageDone
        ServerName.Enabled = Not _busy
        UseWindows.Enabled = Not _busy
        SqlUser.Enabled = Not UseWindows.Checked AndAlso Not _busy
        SqlPassword.Enabled = SqlUser.Enabled
        BackupFile.Enabled = Not _busy
        SecondPath.Enabled = Not _busy
        InstallerFile.Enabled = Not _busy
        BranchChoice.Enabled = Not _busy AndAlso BranchChoice.Properties.Items.Count > 0
        ' The installer picker appears only once a report exists and the engine was not reached.
        ' Before the first check finishes, _report is Nothing and the picker stays hidden.
        Dim needsEngine As Boolean = _report IsNot Nothing AndAlso (_report.Facts Is Nothing OrElse Not _report.Facts.Connected)
        LabelInstaller.Visible = needsEngine
        InstallerFile.Visible = needsEngine
        ' Prepare is offered only for a report that is not Ready, and only when the report says it
        ' can prepare or the user has typed an installer path.
        BtnPrepare.Visible = _report IsNot Nothing AndAlso Not _report.Ready AndAlso (_report.CanPrepare OrElse InstallerFile.Text.Trim() <> String.Empty)
        BtnPrepare.Enabled = Not _busy
        Dim connected As Boolean = _report IsNot Nothing AndAlso _report.Facts IsNot Nothing AndAlso _report.Facts.Connected
        ' Offline setup needs all four conditions: not busy, the program online, the engine
        ' connected and a branch selected in the list.
        BtnOffline.Enabled = Not _busy AndAlso _online AndAlso connected AndAlso BranchChoice.SelectedItem IsNot Nothing
        BtnOffline.Text = If(_profile IsNot Nothing AndAlso _profile.IsServerPc, "حدّث تجهيز هذا الجهاز للعمل دون اتصال", "جهّز هذا الجهاز للعمل دون اتصال")
        SeedProgress.Visible = _busy AndAlso onMain AndAlso _running
        LinkAdvanced.Enabled = Not _busy
        LinkStop.Visible = _profile IsNot Nothing AndAlso _profile.IsServerPc
        Dim hasProfile As Boolean = _profile IsNot Nothing
        LabelMode.Visible = hasProfile
        AlwaysLocalToggle.Visible = hasProfile
        ModeNote.Visible = hasProfile
        ' Rows 8 and 9 collapse to zero height without a profile, so the hidden mode controls
        ' leave no blank gap in the layout.
        MainLayout.RowStyles(8).Height = If(hasProfile, 34.0F, 0.0F)
        MainLayout.RowStyles(9).Height = If(hasProfile, 44.0F, 0.0F)
        AlwaysLocalToggle.Enabled = Not _busy
        ' Syncs the toggle with the profile but skips this while a save is running, so the value
        ' being saved is not reverted. _modeLoading stops the Toggled handler from treating the
        ' sync as a user change.
        If hasProfile AndAlso AlwaysLocalToggle.IsOn <> _profile.AlwaysLocal AndAlso Not _modeSaving Then
            _modeLoading = True
            Try
                AlwaysLocalToggle.IsOn = _profile.AlwaysLocal
            Finally
                _modeLoading = False
            End Try
        End If
        LinkStop.Enabled = Not _busy
        LinkClean.Enabled = Not _busy
        ' Status has three cases: online; otherwise, on the branch database, the migration or
        ' branch line; otherwise a prompt to log in online and reopen the page.
        LblOnline.Text = If(_online, "البرنامج متصل بالشركة.", If(_onBranchDatabase, BranchDatabaseLine(), "يلزم أن يكون البرنامج متصلًا بالشركة لتجهيز هذا الجهاز؛ سجّل الدخول متصلًا ثم أعد فتح هذه الصفحة."))
        BtnBack.Visible = onAdvanced
        BtnBack.Enabled = Not _busy
        BtnNext.Text = If(onDone, "إنهاء", "إغلاق")
        BtnNext.ToolTip = If(onDone, "يغلق المعالج؛ العمل دون اتصال جاهز على هذا الجهاز", "يغلق المعالج")
        BtnNext.Visible = Not onAdvanced
        BtnNext.Enabled = Not _busy
        LblStep.Text = If(onAdvanced, "إعدادات متقدمة", If(onDone, "الخطوة 2 من 2 : تم", "الخطوة 1 من 2 : تجهيز هذا الجهاز"))
    End Sub

    ''' <summary>
    ''' Persists the user's choice of mode through ModeWriter. It ignores changes made by the code
    ''' itself (while _modeLoading is set) and does nothing without a profile.
    ''' </summary>
    Private Sub AlwaysLocalToggle_Toggled(sender As Object, e As EventArgs) Handles AlwaysLocalToggle.Toggled
        If Not _modeLoading AndAlso _profile IsNot Nothing Then
            Dim alwaysLocal As Boolean = AlwaysLocalToggle.IsOn
            _modeSaving = True
            Try
                ' On success the in-memory profile is updated and the method returns, and Finally
                ' still clears _modeSaving.
                If ModeWriter.Invoke(_profile.CompanyDatabase, alwaysLocal) Then
                    _profile.AlwaysLocal = alwaysLocal
                    StatusLine.Text = If(alwaysLocal, "حُفظ الاختيار: يُفتح البرنامج على نسخة الفرع مباشرة في المرة القادمة. اضغط «مزامنة» حين تريد.", "حُفظ الاختيار: يعود البرنامج إلى العمل المتصل بالشركة في المرة القادمة.")
                    Return
                End If
                ' On failure the toggle is flipped back under _modeLoading, so the revert does not
                ' trigger a second save attempt.
                _modeLoading = True
                AlwaysLocalToggle.IsOn = Not alwaysLocal
                _modeLoading = False
                StatusLine.Text = "تعذر حفظ الاختيار الآن. أعد المحاولة بعد لحظات."
            Finally
                _modeSaving = False
            End Try
        End If
    End Sub

    Private Sub BtnBack_Click(sender As Object, e As EventArgs) Handles BtnBack.Click
        If Not _busy Then
            Steps.SelectedTabPage = PageMain
            PageAdvanced.PageVisible = False
            ' A re-check runs only when the connection string differs from the one last checked,
            ' for example after the server name or credentials were changed on the advanced page.
            If _checkedServer <> ServerConnectionString() Then
                RecheckAsync()
            End If
        End If
    End Sub

    Private Sub BtnNext_Click(sender As Object, e As EventArgs) Handles BtnNext.Click
        FinishWizard()
    End Sub

    Friend Sub FinishWizard()
        If Not _busy Then
            ' OK is returned only when setup completed (_done), so callers can tell a finished
            ' setup from a plain close.
            DialogResult = If(_done, DialogResult.OK, DialogResult.Cancel)
            Close()
        End If
    End Sub

    Private Sub FrmBranchServerSetup_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' This also blocks the title-bar close button during work, which KeyDown and FinishWizard
        ' cannot block because they only check _busy themselves.
        If _busy Then
            e.Cancel = True
            StatusLine.Text = "انتظر حتى ينتهي العمل الجاري."
        End If
    End Sub

    Private Sub SetEngine(text As String)
        _settingEngine = True
        Try
            ServerName.Text = text
        Finally
            _settingEngine = False
        End Try
    End Sub

    Private Sub ProposeEngine()
        If Not _engineTyped Then
            Dim engine As String = String.Empty
            If _localEngines.Count > 0 Then
                ' Prefers an instance whose name ends with \SILABRANCH, ignoring case. For
                ' {"PC\SQLEXPRESS","PC\SilaBranch"} the second is picked; with no match the first
                ' is used. If() turns the Nothing from FirstOrDefault into an empty string.
                engine = If(_localEngines.FirstOrDefault(Function(s) s.EndsWith("\SILABRANCH", StringComparison.OrdinalIgnoreCase)), String.Empty)
                If engine = String.Empty Then
                    engine = _localEngines(0)
                End If
            End If
            SetEngine(engine)
        End If
    End Sub

    Private Function ServerConnectionString() As String
        ' Always targets master with a 15-second connect timeout, since the database being checked
        ' may not exist yet.
        Dim builder As New SqlConnectionStringBuilder() With {.DataSource = ServerName.Text.Trim(), .InitialCatalog = "master", .ConnectTimeout = 15}
        ' A blank user name falls back to integrated security even when Windows authentication is
        ' unchecked. The user name is trimmed and the password is not.
        If UseWindows.Checked OrElse SqlUser.Text.Trim() = String.Empty Then
            builder.IntegratedSecurity = True
        Else
            builder.IntegratedSecurity = False
            builder.UserID = SqlUser.Text.Trim()
            builder.Password = SqlPassword.Text
        End If
        Return builder.ConnectionString
    End Function

    Friend Shared Function ProgramVersion() As String
        Try
            Dim info As FileVersionInfo = FileVersionInfo.GetVersionInfo(GetType(FrmBranchServerSetup).Assembly.Location)
            ' FileVersion is preferred and ProductVersion is used when it is blank. Any exception
            ' falls back to the module's version constant.
            Return If(String.IsNullOrWhiteSpace(info.FileVersion), info.ProductVersion, info.FileVersion)
        Catch ex As Exception
            Return TelvaBexModule.TelvaBexVersion
        End Try
    End Function

    Private Function BranchLoginName() As String
        ' An empty TestLoginName means the default login name is used. Any other value overrides
        ' it.
        If TestLoginName = String.Empty Then
            Return "VelratoBranch"
        End If
        Return TestLoginName
    End Function

    Private Function RegistryDatabase() As String
        ' Resolution order: the test override first, then the configured company database
        ' (trimmed), then a fixed name chosen by comparing the system type with PelvatixName.
        If TestRegistryDatabase <> String.Empty Then
            Return TestRegistryDatabase
        End If
        Try
            Dim configured As String = Convert.ToString(VelratoConnectionSettings.Company_db, CultureInfo.InvariantCulture)
            If Not String.IsNullOrWhiteSpace(configured) Then
                Return configured.Trim()
            End If
        Catch ex As Exception
        End Try
        Return If(Convert.ToString(TelvaBexModule.SystemTypeName) = Convert.ToString(TelvaBexModule.PelvatixName), "A_PelvatixSystem", "A_TelvaBex")
    End Function

    ''' <summary>
    ''' This wrapper and the two below turn any exception while reading session state into an empty
    ''' string or 0, so callers must treat those values as unknown.
    ''' </summary>
    Private Shared Function ReadOpenCompany() As String
        Try
            Return Convert.ToString(TelvaBexModule.DataBaseName, CultureInfo.InvariantCulture)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Private Shared Function ReadCompanyConnection() As String
        Try
            Return TelvaBexModule.OBJ.SQLconn.ConnectionString
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Private Shared Function ReadSessionBranch() As Long
        Try
            Return TelvaBexModule.CurrentBranchID
        Catch ex As Exception
            Return 0L
        End Try
    End Function

    Private Function CompanyDatabaseName() As String
        Dim name As String = String.Empty
        Try
            name = OpenCompanyReader.Invoke()
        Catch ex As Exception
        End Try
        ' If() guards against the delegate returning Nothing, and a throwing delegate also yields
        ' an empty string.
        Return If(name, String.Empty).Trim()
    End Function

    Private Function LocalDatabaseName() As String
        If TestTargetDatabase = String.Empty Then
            Return CompanyDatabaseName()
        End If
        Return TestTargetDatabase
    End Function

    Private Sub SetBusy(busy As Boolean, status As String)
        ' _busy stays True while holds are outstanding. After two HoldBusy calls, the first
        ' ReleaseBusy leaves _hold at 1 and the form busy, and only the second unlocks it. A
        ' Nothing status leaves StatusLine unchanged.
        _busy = busy OrElse _hold > 0
        If status IsNot Nothing Then
            StatusLine.Text = status
        End If
        ApplyState()
    End Sub

    Private Sub HoldBusy()
        _hold += 1
        SetBusy(True, Nothing)
    End Sub

    Private Sub ReleaseBusy()
        ' Math.Max stops an extra release from driving _hold below zero, which would make the next
        ' HoldBusy ineffective.
        _hold = Math.Max(0, _hold - 1)
        SetBusy(False, Nothing)
    End Sub

    Private Sub Notice(text As String, Optional warning As Boolean = False)
        StatusLine.Text = text
        ' Besides updating the status line, this shows a modal dialog using the form's Caption,
        ' with a warning icon only when asked for.
        VelratoOfflineDialogs.NoticeOne(Me, Caption, text, If(warning, VelratoOfflineDialogs.DialogIcon.Warning, VelratoOfflineDialogs.DialogIcon.Information))
    End Sub

    Private Sub Say(text As String)
        StatusLine.Text = text
    End Sub

    ''' <summary>
    ''' Returns an empty string on cancel. Callers treat empty as keep the current text.
    ''' </summary>
    Private Function PickFile(title As String, filter As String) As String
        Using dialog As New DevExpress.XtraEditors.XtraOpenFileDialog() With {.Title = title, .Filter = filter, .CheckFileExists = True, .Multiselect = False}
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                Return dialog.FileName
            End If
        End Using
        Return String.Empty
    End Function

    Private Function PickFolder(title As String) As String
        Using dialog As New DevExpress.XtraEditors.XtraFolderBrowserDialog() With {.Description = title}
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                Return dialog.SelectedPath
            End If
        End Using
        Return String.Empty
    End Function

    Private Sub InstallerFile_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles InstallerFile.ButtonClick
        Dim path As String = PickFile("ملف تثبيت SQL Server Express", "ملف التثبيت (*.exe)|*.exe")
        If path <> String.Empty Then
            InstallerFile.Text = path
        End If
        ApplyState()
    End Sub

    Private Sub InstallerFile_EditValueChanged(sender As Object, e As EventArgs) Handles InstallerFile.EditValueChanged
        ApplyState()
    End Sub

    Private Sub BackupFile_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles BackupFile.ButtonClick
        Dim path As String = PickFile("ملف «نسخة للفرع»", "نسخة للفرع (*.bak)|*.bak")
        If path <> String.Empty Then
            BackupFile.Text = path
        End If
    End Sub

    Private Sub SecondPath_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles SecondPath.ButtonClick
        Dim path As String = PickFolder("مكان ثانٍ للنسخ التلقائي")
        If path <> String.Empty Then
            SecondPath.Text = path
        End If
    End Sub

    ''' <summary>
    ''' The migration's current line wins when it is not empty. Otherwise, if the open company has a
    ''' branch profile, the branch-copy-ready text is shown, and any other case, including an
    ''' exception other than OutOfMemoryException, gives the generic text.
    ''' </summary>
    Private Function BranchDatabaseLine() As String
        Try
            Dim current As String = VelratoBranchMigration.CurrentLine
            If current.Length > 0 Then
                Return current
            End If
            Dim company As String = CompanyDatabaseName()
            If company.Length > 0 AndAlso ProfileLoader.Invoke(company) IsNot Nothing Then
                Return "نسخة الفرع جاهزة في الشركة. يربط الفني هذا الجهاز بخادم الشركة من «إعدادات الاتصال» مرة واحدة، فيعمل متصلًا بها وتبقى نسخة الفرع احتياطًا."
            End If
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
        End Try
        Return "نسخة الفرع تُجهَّز في الشركة بعد أن يصل إليها كل ما أُنجز في الفرع. بعدها يربط الفني كل جهاز بخادم الشركة من «إعدادات الاتصال» مرة واحدة."
    End Function

    Private Shared Function CompanyName(cs As String) As String
        Try
            Using conn As New SqlConnection(cs)
                conn.Open()
                ' Reads the first row's Titel, with NULL turned into an empty string. A table with
                ' no rows makes ExecuteScalar return Nothing, which Convert.ToString also turns
                ' into an empty string, and connection failures return empty as well.
                Using cmd As New SqlCommand("SELECT TOP(1) ISNULL(Titel,N'') FROM dbo.TblInfo", conn) With {.CommandTimeout = 30}
                    Return Convert.ToString(cmd.ExecuteScalar(), CultureInfo.InvariantCulture).Trim()
                End Using
            End Using
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Indexes 0 to 3 are fixed, so callers must pass at least four lines or an
    ''' IndexOutOfRangeException is thrown.
    ''' </summary>
    Private Sub ShowSteps(ParamArray lines As String())
        For index As Integer = 0 To 3
            _stepLines(index) = Line(index, lines(index))
        Next
        ResultMemo.Text = String.Join(vbCrLf, _stepLines)
    End Sub

    Private Shared Function Line(index As Integer, state As String) As String
        ' Numbers are one-based: index 0 with state s gives "1 - " & StepNames(0) & ": " & s.
        Return (index + 1).ToString(CultureInfo.InvariantCulture) & " - " & StepNames(index) & ": " & state
    End Function

    Private Sub SetStep(index As Integer, state As String)
        ' Replaces one step line, rebuilds the whole memo from all four lines, then refreshes the
        ' controls.
        _stepLines(index) = Line(index, state)
        ResultMemo.Text = String.Join(vbCrLf, _stepLines)
        ApplyState()
    End Sub

    ''' <summary>
    ''' Runs the generated login SQL against master with a 60-second timeout. It returns True once
    ''' the command completes, and connection or SQL errors reach the caller as exceptions.
    ''' </summary>
    Private Shared Function ExecLogin(serverCs As String, loginName As String, password As String) As Boolean
        Using conn As New SqlConnection(SilaBranchSeedService.MasterConnection(serverCs))
            conn.Open()
            Using cmd As New SqlCommand(SilaBranchSeedService.BuildLoginSql(loginName, password), conn) With {.CommandTimeout = 60}
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Runs inside the target database, so that database must already exist before the login can be
    ''' mapped to a user.
    ''' </summary>
    Private Shared Sub MapBranchLogin(serverCs As String, database As String, loginName As String)
        Using conn As New SqlConnection(SilaBranchSeedService.DatabaseConnection(serverCs, database))
            conn.Open()
            Using cmd As New SqlCommand(SilaBranchSeedService.BuildLoginUserSql(loginName), conn) With {.CommandTimeout = 60}
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Shared Function DatabaseExists(serverCs As String, database As String) As Boolean
        Using conn As New SqlConnection(SilaBranchSeedService.MasterConnection(serverCs))
            conn.Open()
            ' DB_ID returns NULL for a missing database, which arrives as DBNull. The
            ' 128-character parameter matches the length of a SQL Server object name.
            Using cmd As New SqlCommand("SELECT DB_ID(@d)", conn) With {.CommandTimeout = 30}
                cmd.Parameters.Add("@d", SqlDbType.NVarChar, 128).Value = database
                Dim id As Object = cmd.ExecuteScalar()
                Return id IsNot Nothing AndAlso Not IsDBNull(id)
            End Using
        End Using
    End Function

End Class
