' Gathers the store link's diagnostics into one modal dialog with three tab pages: a readiness
' check grid, the store's SQL account details, and the link log. Run checks availability and calls
' the repository's Demand before any form exists, then gives the instance the repository and a
' clamped start page. On Load, all three pages are filled inside a single Act call. Buttons, F5
' and the refresh button route their work through Act, so any failure becomes a status line plus a
' message box. SyncCommands shows only the buttons that belong to the selected page.
Imports DevExpress.XtraEditors

''' <summary>
''' صفحة واحدة لكل ما يحتاج معرفته صاحب المتجر عن الربط: الجاهزية، ما ينقص،
''' حساب المتجر المباشر في SQL، ودفتر الربط.
''' </summary>
Public Class FrmStoreHealth

    ''' <summary>
    ''' These indexes must match the tab order in Pages, because SyncCommands, Run's clamp and
    ''' CopyButton_Click all compare SelectedTabPageIndex against them.
    ''' </summary>
    Public Const ReadinessPage As Integer = 0
    Public Const SqlAccountPage As Integer = 1
    Public Const LogPage As Integer = 2

    Private repo As VelratoStoreRepository
    Private startPage As Integer
    ''' <summary>
    ''' This is a UTC time before which TestButton refuses to run again; Date.MinValue lets the
    ''' first test run at once.
    ''' </summary>
    Private nextTestAllowed As Date = Date.MinValue

    ''' <summary>
    ''' The connection is opened only to run the Demand check and is disposed right after. Nothing
    ''' here catches exceptions, so a failed check leaves Run before the form is created.
    ''' </summary>
    Public Shared Sub Run(owner As Form, repository As VelratoStoreRepository, page As Integer)
        VelratoStoreAvailability.RequireAvailable()
        Using connection = repository.Open()
            repository.Demand(connection, Nothing, "ChStoreSettings")
        End Using

        Using frm As New FrmStoreHealth
            frm.repo = repository
            ' Out-of-range pages are clamped rather than rejected: 5 becomes 2 (LogPage) and -1
            ' becomes 0.
            frm.startPage = Math.Max(0, Math.Min(LogPage, page))
            frm.ShowDialog(owner)
        End Using
    End Sub

    Private Sub FrmStoreHealth_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Without Run, repo is never set, so loading is skipped entirely.
        If repo Is Nothing Then Return
        Pages.SelectedTabPageIndex = startPage
        ' The three loads share one Act, so an exception in LoadReadiness stops LoadSql and
        ' LoadLog, and their pages stay empty.
        Act(Sub()
                LoadReadiness()
                LoadSql()
                LoadLog()
            End Sub)
        ' This call is explicit so the buttons match the start page even when setting the index
        ' raises no page-change event, for example when startPage is already selected.
        SyncCommands()
    End Sub

    ''' <summary>يشغّل العملية؛ والخطأ (ومنه رمز SQL) يظهر في سطر الحالة وفي رسالة.</summary>
    Private Function Act(action As Action) As Boolean
        ' The Boolean is True only when the action finishes without throwing. Callers use it to
        ' skip follow-up steps such as the retry reload or the connection test.
        Try
            action()
            Return True
        Catch ex As Exception
            Dim message = If(TypeOf ex Is SqlClient.SqlException,
                             "تعذر تنفيذ العملية في قاعدة البيانات. رمز SQL: " &
                             CType(ex, SqlClient.SqlException).Number.ToString,
                             ex.Message)
            StatusLabel.Text = message
            XtraMessageBox.Show(Me, message, "سيلا — المتجر الإلكتروني", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try
    End Function

#Region "Commands"
    Private Sub Pages_SelectedPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles Pages.SelectedPageChanged
        SyncCommands()
    End Sub

    Private Sub SyncCommands()
        Dim index = Pages.SelectedTabPageIndex
        ' Copy appears on both the SQL and log pages, the only two sources CopyButton_Click knows
        ' how to copy from.
        TestButton.Visible = index = ReadinessPage
        RetryButton.Visible = index = ReadinessPage
        CreateLoginButton.Visible = index = SqlAccountPage
        CopyButton.Visible = index <> ReadinessPage
    End Sub
#End Region

#Region "Readiness"
    Private Sub LoadReadiness()
        Dim checks = SilaStoreDiagnostics.Collect(repo)
        Dim table As New DataTable
        ' The columns are untyped and bound by name. RowCellStyle reads "State" back by that same
        ' name.
        For Each column In {"State", "StateText", "Area", "Title", "Result", "Action"}
            table.Columns.Add(column)
        Next
        For Each check In checks
            table.Rows.Add(check.State, check.StateText, check.Area, check.Title, check.Result, check.Action)
        Next
        ChecksGrid.DataSource = table

        ' Only the raw codes "error" and "warn" are counted, so "ok" or any other code counts
        ' toward neither. For example, two errors and one warning give a summary showing 2 and 1.
        Dim errors = checks.Where(Function(x) x.State = "error").Count()
        Dim warnings = checks.Where(Function(x) x.State = "warn").Count()
        StatusLabel.Text = If(errors = 0 AndAlso warnings = 0,
                              "كل الفحوص جاهزة.",
                              $"ينقص: {errors} | تنبيهات: {warnings} — ابدأ بأول سطر «ينقص».")
    End Sub

    Private Sub ChecksView_RowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles ChecksView.RowCellStyle
        ' Only the state column is coloured; state codes outside the three cases keep the default
        ' appearance.
        If e.Column Is ColState Then
            Select Case Convert.ToString(ChecksView.GetRowCellValue(e.RowHandle, "State"))
                Case "error"
                    e.Appearance.ForeColor = DevExpress.LookAndFeel.DXSkinColors.ForeColors.Critical
                Case "warn"
                    e.Appearance.ForeColor = DevExpress.LookAndFeel.DXSkinColors.ForeColors.Warning
                Case "ok"
                    e.Appearance.ForeColor = DevExpress.LookAndFeel.DXSkinColors.ForeColors.Information
            End Select
        End If
    End Sub

    Private Sub RefreshButton_Click(sender As Object, e As EventArgs) Handles RefreshButton.Click
        Act(Sub()
                LoadReadiness()
                LoadSql()
                LoadLog()
            End Sub)
    End Sub

    Private Sub FrmStoreHealth_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Escape closes the form only with no modifier keys and only when
        ' VelratoEscClose.ShouldClose agrees. F5 clicks the refresh button, so key and mouse share
        ' one path.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Close()
            Return
        End If
        If e.KeyCode = Keys.F5 Then
            e.Handled = True
            RefreshButton.PerformClick()
        End If
    End Sub

    Private Sub RetryButton_Click(sender As Object, e As EventArgs) Handles RetryButton.Click
        ' The readiness grid is reloaded only if the retry succeeded. The message set afterwards
        ' replaces the summary that LoadReadiness writes.
        If Act(Sub() repo.RetryAndSync(False)) Then
            Act(AddressOf LoadReadiness)
            StatusLabel.Text = "أعيدت الطلبات والإشعارات المتعثرة إلى قائمة الانتظار."
        End If
    End Sub
#End Region

#Region "SQL account"
    Private Sub LoadSql()
        Dim info = SilaStoreSqlAccess.Inspect(repo)
        ' Server and instance are joined with a backslash, so "db1" plus "SQLEXPRESS" gives
        ' "db1\SQLEXPRESS"; an empty instance leaves the server name alone.
        ServerEdit.Text = info.Server & If(info.Instance <> "", "\" & info.Instance, "")
        ' A port of zero or less is shown as unknown. A dynamic port gets a suffix recommending
        ' that it be fixed.
        PortEdit.Text = If(info.Port > 0,
            info.Port.ToString(Globalization.CultureInfo.InvariantCulture) & If(info.DynamicPort, " (ديناميكي؛ يُفضَّل تثبيته)", ""),
            "غير معروف من هذا الاتصال")
        DatabaseEdit.Text = info.Database
        ' The login box is filled only while it is empty, so a typed name survives refreshes. An
        ' existing login name is preferred; otherwise SuggestedLogin builds one from the database
        ' name.
        If LoginEdit.Text = "" Then
            LoginEdit.Text = If(info.LoginName <> "", info.LoginName, SilaStoreSqlAccess.SuggestedLogin(info.Database))
        End If

        ' The caption switches between password change and account creation depending on whether a
        ' login name is already reported.
        CreateLoginButton.Text = If(info.LoginName <> "", "تغيير كلمة المرور", "إنشاء حساب SQL")
        ' The script is written only into an empty box, so it never overwrites the connection
        ' details that CreateLoginButton_Click writes just before it calls LoadSql.
        If Not info.CanCreateLogin AndAlso ConnectionText.Text = "" Then
            ConnectionText.Text = "حسابك في SQL Server لا يملك صلاحية إنشاء حسابات الدخول. أرسل هذه الأوامر لمدير القاعدة بعد وضع كلمة مرور قوية:" & vbCrLf & vbCrLf &
                SilaStoreSqlAccess.Script(LoginEdit.Text.Trim, info.Database)
        End If
        ' LoadSql runs after LoadReadiness, so this message replaces the readiness summary in the
        ' status line.
        If info.IntegratedOnly Then
            StatusLabel.Text = "الخادم يقبل دخول ويندوز فقط؛ فعّل وضع المصادقة المختلط (SQL Server and Windows) ليدخل المتجر بحسابه."
        End If
    End Sub

    Private Sub CreateLoginButton_Click(sender As Object, e As EventArgs) Handles CreateLoginButton.Click
        Dim login = LoginEdit.Text.Trim
        ' Any answer other than Yes returns without touching the server.
        If XtraMessageBox.Show(Me,
            $"سيُنشأ حساب الدخول «{login}» (أو تُغيَّر كلمة مروره) في دور المتجر فقط.{vbCrLf}كلمة المرور تظهر مرة واحدة لتنسخها. المتابعة؟",
            "حساب SQL للمتجر", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

        Act(Sub()
                Dim account = SilaStoreSqlAccess.CreateOrReset(repo, login)
                ' Inspect runs again after CreateOrReset so the connection text reflects the
                ' current server details. The LoadSql call at the end updates the caption but
                ' leaves ConnectionText, which is no longer empty.
                Dim info = SilaStoreSqlAccess.Inspect(repo)
                ConnectionText.Text = SilaStoreSqlAccess.ConnectionText(info, account) & vbCrLf & vbCrLf &
                    If(account.Verified, "تحقق سيلا: الحساب يقرأ كتالوج المتجر ولا يستطيع الكتابة في الفواتير.", "تنبيه: تعذر التحقق التلقائي من صلاحيات الحساب.")
                StatusLabel.Text = "انسخ البيانات الآن وأرسلها لمهندس المتجر؛ كلمة المرور لا تظهر مرة أخرى."
                LoadSql()
            End Sub)
    End Sub
#End Region

    Private Async Sub TestButton_Click(sender As Object, e As EventArgs) Handles TestButton.Click
        ' nextTestAllowed is set just before the network call, so a new test is refused for 10
        ' seconds after the previous one started.
        If Date.UtcNow < nextTestAllowed Then
            StatusLabel.Text = "انتظر ثواني قبل إعادة الاختبار."
            Return
        End If

        Dim url = ""
        Dim connectorId = Guid.Empty
        Dim allowLocalHttp = False
        Dim secret = ""
        ' Settings and the secret are read on the UI thread. A missing endpoint, or a secret read
        ' that throws InvalidOperationException, becomes a guidance message. The method then
        ' returns before the throttle is set or the button is disabled.
        If Not Act(Sub()
                       Dim settings = repo.Settings()
                       url = CStr(settings("Endpoint"))
                       connectorId = CType(settings("ConnectorID"), Guid)
                       allowLocalHttp = VelratoStoreRepository.AllowLocalHttp(settings)
                       If url = "" Then Throw New InvalidOperationException("لم تُدخل بيانات الربط بعد؛ استعمل «تهيئة المتجر» ← الخطوة 2.")
                       Try
                           secret = SilaStoreSecrets.Read(repo.ConnectionString, connectorId)
                       Catch ex As InvalidOperationException
                           Throw New InvalidOperationException("مفتاح التوقيع غير محفوظ على هذا الجهاز؛ الصقه من «تهيئة المتجر» ← الخطوة 2.")
                       End Try
                   End Sub) Then Return

        TestButton.Enabled = False
        StatusLabel.Text = "جارٍ الاتصال بالمتجر…"
        nextTestAllowed = Date.UtcNow.AddSeconds(10)
        Try
            ' The test runs on a thread-pool thread with no cancellation, keeping the dialog
            ' responsive. Finally re-enables the button even if the awaited test throws.
            Dim result = Await Task.Run(Function() VelratoStoreConnectionTest.Run(url, connectorId, secret, allowLocalHttp, Threading.CancellationToken.None, Nothing))
            ' Recording and reloading use separate Act calls, so a failed record still lets the
            ' grid reload. result.Message then replaces the readiness summary.
            Act(Sub() SilaStoreDiagnostics.RecordTest(repo, result))
            Act(AddressOf LoadReadiness)
            StatusLabel.Text = result.Message
        Finally
            TestButton.Enabled = True
        End Try
    End Sub

    Private Sub CopyButton_Click(sender As Object, e As EventArgs) Handles CopyButton.Click
        Dim content As String
        ' The SQL page copies the connection text. Otherwise log rows are copied as tab-separated
        ' lines of five columns, leaving out Machine.
        If Pages.SelectedTabPageIndex = SqlAccountPage Then
            content = ConnectionText.Text
        Else
            Dim table = TryCast(LogGrid.DataSource, DataTable)
            content = If(table Is Nothing, "", String.Join(vbCrLf,
                table.Rows.Cast(Of DataRow).Select(Function(r) Convert.ToString(r("AtLocal")) & vbTab & Convert.ToString(r("LevelText")) & vbTab & Convert.ToString(r("SourceText")) & vbTab & Convert.ToString(r("Code")) & vbTab & Convert.ToString(r("Message")))))
        End If

        ' Whitespace-only content counts as nothing, so Clipboard.SetText is never given an empty
        ' string.
        If content.Trim = "" Then
            StatusLabel.Text = "لا يوجد ما يُنسخ."
            Return
        End If
        Clipboard.SetText(content)
        StatusLabel.Text = "نُسخ إلى الحافظة."
    End Sub

    Private Sub LoadLog()
        Dim log = SilaStoreDiagnostics.ReadLog(repo, 500)
        Dim table As New DataTable
        For Each column In {"AtLocal", "LevelText", "SourceText", "Code", "Message", "Machine"}
            table.Columns.Add(column)
        Next
        ' Level and source codes are mapped to Arabic labels; unknown codes are shown as stored,
        ' so a source "import" stays "import".
        Dim levels As New Dictionary(Of String, String) From {{"info", "معلومة"}, {"warn", "تنبيه"}, {"error", "خطأ"}}
        Dim sources As New Dictionary(Of String, String) From {{"worker", "عامل الربط"}, {"setup", "التهيئة"}, {"test", "اختبار الاتصال"}, {"settings", "الإعدادات"}, {"sql", "حساب SQL"}}
        For Each row As DataRow In log.Rows
            Dim at = row("AtUtc")
            Dim level = Convert.ToString(row("Level"))
            Dim source = Convert.ToString(row("Source"))
            ' AtUtc passes through LocalTime only when it holds a Date. DBNull and other values go
            ' through Convert.ToString, which turns DBNull into an empty string.
            table.Rows.Add(If(TypeOf at Is Date, SilaStoreDiagnostics.LocalTime(CDate(at)), Convert.ToString(at)),
                           If(levels.ContainsKey(level), levels(level), level),
                           If(sources.ContainsKey(source), sources(source), source),
                           row("Code"), row("Message"), row("Machine"))
        Next
        ' CopyButton_Click reads this table back through LogGrid.DataSource using these column
        ' names.
        LogGrid.DataSource = table
    End Sub
End Class
