' Drives a settings panel with two views. The simple view has a one-click run button, the service
' state, the link and its QR code, and a grid of per-user checkboxes. The advanced view holds the
' shared settings, the local server and the secure link. Build reads permissions, settings and
' users on the UI thread. RefreshState and RunLocal read service state on the thread pool and hand
' it to ShowOutcome and ShowLocal. The busy, localBusy and loading flags are shared guards.
' Messages reach StatusLabel and the event log through Note.
Imports System.ComponentModel
Imports System.IO
Imports System.Threading

''' <summary>
''' واجهة سيلا ويب الموحدة على نمط سيلا: الشريط الرئيسي "سيلا ويب". لا فورمات منفصلة.
''' الواجهة البسيطة: شريط تشغيل بضغطة واحدة، وحالة التشغيل وآخر الأحداث على اليمين،
''' ثم بطاقة المستخدمين بمربعات اختيار، وأسفلها شريط الأوامر دائماً: تشغيل / إلغاء / تحديث / خيارات متقدمة.
''' "خيارات متقدمة" تفتح الإعدادات وخادم هذا الجهاز والرابط الآمن مع أوامرها.
''' </summary>
Partial Public Class SilaWebSettingsControl

    ''' <summary>
    ''' Supplies every database read and write here. It is set only by the repository constructor,
    ''' so a control built with the parameterless constructor has no repository, and Build would
    ''' fail inside Run.
    ''' </summary>
    Private ReadOnly repo As SilaWebRepository
    ''' <summary>
    ''' True while the grid is being rebound or settings are being loaded. UserToggled returns early
    ''' while it is set, so programmatic changes to checkbox cells are never treated as a user
    ''' click.
    ''' </summary>
    Private loading As Boolean
    ''' <summary>
    ''' Holds the last activation error for each user, keyed by user number. LoadUsers copies the
    ''' entry into that row's PasswordNote. A failed toggle therefore stays visible in the grid
    ''' until a later toggle for the same user succeeds and removes it.
    ''' </summary>
    Private ReadOnly userNotes As New Dictionary(Of Long, String)

    ' "آخر الأحداث" تُحدَّث في الخلفية كل بضع ثوانٍ، ولا يُعاد رسم المربع إلا إن تغيّر ختم السجل.
    Private eventsStamp As Long = -1

    ' هل يملك المستخدم إدارة سيلا ويب، وهل الرابط العام من السحابة متاح لهذه الشركة.
    Private isAdmin As Boolean
    ''' <summary>
    ''' Also decides whether SaveSettings writes the cloud relay switch. An unavailable relay is
    ''' never saved.
    ''' </summary>
    Private relayApplicable As Boolean

    ' تشغيل جارٍ: لا يُبدأ تشغيل ثانٍ ولا أوامر متقدمة حتى ينتهي.
    Private busy As Boolean

    ' رابط سيلا ويب الحالي؛ يستعمله «فتح الرابط» و«نسخ الرابط».
    Private localUrl As String = ""

    ' إلغاء «تشغيل سيلا ويب» بعد الخطوة الحالية.
    Private cancellation As CancellationTokenSource

    ' آخر حالة معروفة: تحدد ظهور زر التشغيل ونصّه؛ وقبل معرفتها يبقى الزر متاحًا.
    Private lastNeedsUser As Boolean = True
    ''' <summary>
    ''' Set from the last outcome. When true, another device runs the server, so SyncRunButton hides
    ''' the run button.
    ''' </summary>
    Private lastOtherDevice As Boolean
    ''' <summary>
    ''' Action key passed to SilaWebOneClickOutcome.ButtonCaption and ButtonHint. "run" is the value
    ''' before any outcome has been read.
    ''' </summary>
    Private lastAction As String = "run"

    ' حارس القراءة المحلية في الخيارات المتقدمة: لا تعمل قراءتان معًا.
    Private localBusy As Boolean

    ''' <summary>
    ''' Parameterless constructor for the designer. It only builds the controls and wires no
    ''' handlers.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The availability and eligibility checks run before repo is assigned or any handler is added.
    ''' An ineligible licence gets an exception and never a half-wired panel.
    ''' </summary>
    Public Sub New(ByVal repository As SilaWebRepository)
        Me.New()
        ' واجهة سيلا ويب للترخيص المؤهل فقط.
        SilaWebAvailability.RequireAvailable()
        If Not VelratoPrivateFeatures.IsEligible Then Throw New UnauthorizedAccessException("هذه الميزة غير متاحة لهذا الترخيص.")

        repo = repository

        ' كل فعل من الواجهة يُحاط بحماية موحدة: لا يوقف الخطأ البرنامج.
        AddHandler Load, Sub()
                             ' On load, Build fills the panel first, then the event box is drawn
                             ' once, and only then does the timer start refreshing it.
                             Run(AddressOf Build, "")
                             ShowEvents()
                             EventsTimer.Start()
                         End Sub
        AddHandler RunButton.Click, AddressOf RunClicked
        AddHandler CancelRunButton.Click, AddressOf CancelClicked
        ' Refresh reruns the same Build as load and only adds a confirmation text when it
        ' succeeds.
        AddHandler RefreshButton.Click, Sub() Run(AddressOf Build, "أعيدت قراءة الحالة والمستخدمين.")
        AddHandler SyncCenterButton.Click, AddressOf SyncCenterClicked
        AddHandler AdvancedButton.CheckedChanged, AddressOf AdvancedToggled
        AddHandler SaveButton.Click, Sub() Run(AddressOf SaveSettings, "حُفظت إعدادات سيلا ويب.")
        AddHandler StatusButton.Click, Sub() Run(AddressOf ShowStatus, "")

        AddHandler UsersView.CellValueChanged, AddressOf UserToggled
        ' PostEditor commits the checkbox value to the grid as soon as it changes.
        ' CellValueChanged, and so UserToggled, therefore fire on the click itself rather than
        ' when the cell loses focus.
        AddHandler WebEnabledCheck.EditValueChanged, Sub() UsersView.PostEditor()
        AddHandler AiEnabledCheck.EditValueChanged, Sub() UsersView.PostEditor()

        AddHandler LocalSetupButton.Click, AddressOf LocalSetupClicked
        AddHandler LocalStartButton.Click, Sub() RunLocal(AddressOf StartLocalServer)
        ' StopServer already matches Func(Of String), so it goes straight to RunLocal, which
        ' refreshes the local view after it returns.
        AddHandler LocalStopButton.Click, Sub() RunLocal(AddressOf SilaWebLocalServer.StopServer)
        AddHandler LocalOpenButton.Click, AddressOf LocalOpenClicked
        AddHandler LocalCopyButton.Click, AddressOf LocalCopyClicked
        AddHandler SecureLinkButton.Click, AddressOf SecureLinkClicked
        AddHandler RenewButton.Click, Sub() RunLocal(AddressOf RenewSecureLink)
        AddHandler TunnelButton.Click, Sub() RunLocal(AddressOf ProvisionTunnelLink)

        ' "آخر الأحداث" تتحدث وحدها بالمؤقت.
        AddHandler EventsTimer.Tick, Sub() ShowEvents()
        AddHandler CopyEventsItem.Click, AddressOf CopyEventsClicked
        ' Stops the timer when the control is disposed so later ticks do not call ShowEvents on a
        ' dead control. ShowEvents also checks IsDisposed.
        AddHandler Me.Disposed, Sub() EventsTimer.Stop()
    End Sub

    ''' <summary>تكتب الرسالة في الشريط وفي "آخر الأحداث".</summary>
    Private Sub Note(ByVal text As String)
        ' Blank messages are dropped, so callers can pass an empty result without clearing the
        ' status bar or adding an empty event.
        If String.IsNullOrWhiteSpace(text) Then Exit Sub
        StatusLabel.Text = text
        VelratoWebEvents.Add(text)
        ShowEvents()
    End Sub

    ''' <summary>يحيط عمل الواجهة بنفس منطق سيلا: خطأ يُكتب في الشريط الرئيسي والأحداث.</summary>
    Private Sub Run(ByVal action As System.Action, ByVal success As String)
        ' Every action wrapped by Run is skipped silently once the licence is no longer eligible.
        ' An exception from the action is shown through Note rather than propagated to the event
        ' handler.
        If Not VelratoPrivateFeatures.IsEligible Then Exit Sub
        Try
            action()
            ' An empty success text leaves StatusLabel as the action left it. ShowStatus and Build
            ' rely on this to set their own text.
            If success <> "" Then StatusLabel.Text = success
        Catch ex As Exception
            Note(ex.Message)
        End Try
    End Sub

    Private Sub Build()
        ' Raised for the whole synchronous read. The Finally clears it even if LoadSettings or
        ' LoadUsers throws. RefreshState is called only after that, so its asynchronous part runs
        ' with the flag already cleared.
        loading = True
        Try
            Dim installed As Boolean = repo.IsInstalled()
            ' الإدارة (صلاحيات المستخدمين وزر «تشغيل سيلا ويب») لا تعتمد على التثبيت:
            ' من يملك صلاحية إدارة الصلاحيات يشغّل سيلا ويب بضغطة.
            isAdmin = repo.CanAdminister()
            ' «مركز المزامنة» يظهر فقط لمن يملك رؤيته.
            SyncCenterButton.Visible = installed AndAlso CanViewSyncCenter()
            ' Provisional visibility. RefreshState later calls SyncRunButton through ShowOutcome,
            ' which also takes the last known state into account.
            RunButton.Visible = isAdmin AndAlso Not busy
            ' خيارات متقدمة فيها الإعدادات المشتركة، فهي مكشوفة بعد «تشغيل سيلا ويب».
            AdvancedButton.Visible = isAdmin AndAlso installed
            ' Unchecking fires AdvancedToggled, which switches back to the simple view. A user who
            ' loses rights or the installation does not stay on the advanced view.
            If Not AdvancedButton.Visible Then AdvancedButton.Checked = False
            UsersGroup.Enabled = isAdmin AndAlso installed

            ' Without both the installation and admin rights, the grid is unbound and the label
            ' explains why. Settings are not read, because their columns may not exist yet.
            If Not installed OrElse Not isAdmin Then
                UsersGrid.DataSource = Nothing
                SeatsLabel.Text = If(isAdmin, "تظهر هنا قائمة المستخدمين بعد «تشغيل سيلا ويب»؛ ثم اختر من يدخل من الويب.",
                                    "إدارة سيلا ويب لمن يملك صلاحية إدارة الصلاحيات.")
            Else
                LoadSettings()
                LoadUsers()
            End If
        Finally
            loading = False
        End Try
        RefreshState(True)
    End Sub

    ' أي خطأ في فحص صلاحية «مركز المزامنة» يُخفي زره.
    Private Function CanViewSyncCenter() As Boolean
        Try
            ' Any failure here, whether a connection error or a missing permission table, leads to
            ' the Catch and hides the button rather than surfacing an error.
            Return New SilaWebSyncCenterService(repo.ConnectionString, repo.Actor).CanView()
        Catch
            Return False
        End Try
    End Function

    ' يفتح مركز المزامنة، أو ينشّطه إن كان مفتوحًا.
    Private Sub SyncCenterClicked(ByVal sender As Object, ByVal e As EventArgs)
        If Not VelratoPrivateFeatures.IsEligible Then Exit Sub
        Dim owner As Form = Me.FindForm()
        ' Looks for an existing sync centre among all open forms. If one is found, it is restored
        ' from minimized and brought forward, so the app keeps at most one centre window.
        For Each open As Form In Application.OpenForms
            If TypeOf open Is FrmSilaSyncCenter Then
                open.WindowState = FormWindowState.Normal
                open.Activate()
                Exit Sub
            End If
        Next
        Dim center As New FrmSilaSyncCenter()
        ' Centres the new window on the hosting form when there is one. With no owner,
        ' Show(Nothing) opens it unowned.
        If owner IsNot Nothing Then VelratoFormPlacement.CenterOnOwner(center, owner, False)
        center.Show(owner)
    End Sub

    Private Sub LoadSettings()
        Dim row As DataRow = repo.Settings()
        EnabledEditor.Checked = CBool(row("Enabled"))
        ' The poll interval is held as Decimal in the editor and written back with CInt in
        ' SaveSettings.
        PollEditor.EditValue = CDec(row("WorkerPollSeconds"))

        ' عمود الكاشف العام يُضاف مع «تشغيل سيلا ويب»؛ يُختبر وجوده قبل قراءته.
        Dim hasPublic As Boolean = row.Table.Columns.Contains("PublicPriceEnabled")
        PublicPriceEditor.Enabled = hasPublic
        PublicPriceEditor.Checked = hasPublic AndAlso CBool(row("PublicPriceEnabled"))
        PublicPriceEditor.ToolTip = If(hasPublic, "", "اضغط «تشغيل سيلا ويب» أولًا ليظهر كاشف الأسعار.")

        ' الروابط العامة كذلك: يُختبر عموداها.
        Dim hasLinks As Boolean = row.Table.Columns.Contains("ShareLinksEnabled") AndAlso row.Table.Columns.Contains("ShareLinkDays")
        ShareLinksEditor.Enabled = hasLinks
        ShareDaysEditor.Enabled = hasLinks
        ShareLinksEditor.Checked = hasLinks AndAlso CBool(row("ShareLinksEnabled"))
        ' The stored day count is clamped to the editor's maximum so an out-of-range value cannot
        ' be rejected by the spin editor. For example, with a maximum of 30, a stored 45 shows 30.
        ' With the columns missing, 10 is shown and the editor is disabled.
        ShareDaysEditor.EditValue = If(hasLinks, Math.Min(CDec(row("ShareLinkDays")), ShareDaysEditor.Properties.MaxValue), 10D)
        ShareLinksEditor.ToolTip = If(hasLinks, "", "اضغط «تشغيل سيلا ويب» أولًا لتظهر الروابط العامة.")

        LoadShareRelay()

        ' محرك الإملاء من إعدادات الشركة: فارغ = السحابة ثم الجهاز، «cloud» لها، «local»
        ' للجهاز الرئيسي.
        Dim hasEngine As Boolean = row.Table.Columns.Contains("DictationEngine")
        DictationEditor.Enabled = hasEngine
        DictationEditor.ToolTip = If(hasEngine, "", "اضغط «تشغيل سيلا ويب» أولًا ليظهر محرك الإملاء.")
        Dim engine As String = If(hasEngine AndAlso Not IsDBNull(row("DictationEngine")),
                                      Convert.ToString(row("DictationEngine")).Trim().ToLowerInvariant(), "")
        ' The value is trimmed and lower-cased before matching, so " Cloud " selects index 1 and
        ' "LOCAL" selects index 2. DBNull, a blank value or any other text selects index 0.
        DictationEditor.SelectedIndex = If(engine = "cloud", 1, If(engine = "local", 2, 0))
    End Sub

    ''' <summary>
    ''' الرابط العام من السحابة: يقرأ إعداده إن كان متاحًا لهذه الشركة، ويعرض حالته في ملاحظته.
    ''' </summary>
    Private Sub LoadShareRelay()
        Dim settings As VelratoWebShareRelaySettings = Nothing
        Try
            ' Only InvalidOperationException and SqlException are treated as "relay not
            ' available". Any other exception propagates to the caller's Run wrapper.
            settings = SilaWebShareRelay.ReadSettings(repo.ConnectionString)
        Catch ex As InvalidOperationException
            settings = Nothing
        Catch ex As Data.SqlClient.SqlException
            settings = Nothing
        End Try
        relayApplicable = (settings IsNot Nothing AndAlso settings.Applicable)
        ' يُخفى صفّاه إن لم يكن متاحًا.
        SyncRelayRows(relayApplicable)
        If settings IsNot Nothing AndAlso relayApplicable Then
            ShareRelayEditor.Checked = settings.Enabled
            ShareRelayEditor.ToolTip = If(settings.StateText, "")
            ' Keeps only the first line of the note, the fixed caption, and appends the current
            ' state text on a new line. Repeated loads therefore replace the previous state
            ' instead of stacking it.
            ShareRelayNote.Text = ShareRelayNote.Text.Split(New String() {vbCrLf}, StringSplitOptions.None)(0) &
                If(String.IsNullOrWhiteSpace(settings.StateText), "", vbCrLf & settings.StateText)
        End If
    End Sub

    ''' <summary>يخفي صف الرابط العام من السحابة وملاحظته حين لا يكون متاحًا، ويصغّر المجموعة.</summary>
    Private Sub SyncRelayRows(applicable As Boolean)
        ' Rows 5 and 6 are the relay switch and its note. Collapsing both removes 38 + 44 = 82
        ' pixels, which is exactly the drop of the group from 484 to 402.
        ServiceLayout.RowStyles(5).Height = If(applicable, 38.0F, 0.0F)
        ServiceLayout.RowStyles(6).Height = If(applicable, 44.0F, 0.0F)
        ShareRelayEditor.Visible = applicable
        ShareRelayNote.Visible = applicable
        ServiceGroup.Height = If(applicable, 484, 402)
    End Sub

    Private Sub LoadUsers()
        Dim users As DataTable = repo.Users()
        ' The note column exists only in this in-memory table. It collects the row's warnings,
        ' joined with " — ".
        users.Columns.Add("PasswordNote", GetType(String))
        Dim overflow As Integer = 0
        For Each row As DataRow In users.Rows
            Dim tips As New List(Of String)
            Dim note As String = Nothing
            ' A stored activation error is shown first, ahead of the seat, AI group and password
            ' warnings.
            If userNotes.TryGetValue(Convert.ToInt64(row("UserNo")), note) Then tips.Add(note)
            If CBool(row("WebOverflow")) OrElse CBool(row("AiOverflow")) Then
                ' This counts users, not seat slots. A user over the limit on both web and AI adds
                ' 1.
                overflow += 1
                tips.Add("بلا مقعد: موقوف حتى يُضاف مقعد من مركز التفعيل")
            End If
            ' Flags a user who has AI switched on while the user's group lacks the AI permission.
            If CBool(row("AiEnabled")) AndAlso Not CBool(row("GroupAi")) Then tips.Add("مجموعته بلا صلاحية «سيلا AI»")
            If CBool(row("EmptyPassword")) Then
                tips.Add("بلا كلمة مرور: لن يدخل من الويب")
            ElseIf CBool(row("ShortPassword")) Then
                tips.Add("كلمة المرور قصيرة؛ يُنصح بستة رموز أو أكثر")
            End If
            row("PasswordNote") = String.Join(" — ", tips)
        Next
        ' AcceptChanges marks the filled-in notes as unchanged, so the bound grid sees a clean
        ' table.
        users.AcceptChanges()
        UsersGrid.DataSource = users
        ' The seat text and the edit permissions of the checkbox columns are set from the same
        ' freshly loaded table.
        ShowSeats(users, overflow)
    End Sub

    Private Sub SaveSettings()
        ' الكاشف العام لا يُكتب قبل ظهور عموده.
        If PublicPriceEditor.Enabled Then
            ' The three-argument overload is used only when the price column exists. Otherwise the
            ' older two-argument overload keeps the save working before the run adds that column.
            repo.SaveSettings(EnabledEditor.Checked, CInt(PollEditor.Value), PublicPriceEditor.Checked)
        Else
            repo.SaveSettings(EnabledEditor.Checked, CInt(PollEditor.Value))
        End If

        ' كذلك الروابط العامة.
        If ShareLinksEditor.Enabled Then
            repo.SaveShareLinks(ShareLinksEditor.Checked, CInt(ShareDaysEditor.Value))
        End If
        ' The relay switch is saved only when LoadShareRelay found it applicable. Otherwise its
        ' hidden editor value is never written.
        If relayApplicable Then SilaWebShareRelay.Save(repo.ConnectionString, ShareRelayEditor.Checked, 0)

        ' محرك الإملاء لا يُكتب إلا إن وُجد عموده.
        If DictationEditor.Enabled Then
            ' Inverse of the mapping in LoadSettings: index 1 saves "cloud", index 2 saves
            ' "local", and index 0 saves an empty string.
            repo.SaveDictationEngine(If(DictationEditor.SelectedIndex = 1, "cloud",
                                 If(DictationEditor.SelectedIndex = 2, "local", "")))
        End If
        ' Rebuilds from the database after saving, so the panel shows what was stored rather than
        ' what was typed.
        Build()
    End Sub

    ''' <summary>
    ''' تفعيل سيلا ويب أو سيلا AI لمستخدم من مربع الاختيار؛ القرار والمقاعد في SilaWebSeats،
    ''' والخطأ يُحفظ ملاحظة في صف المستخدم ويُكتب في الأحداث.
    ''' </summary>
    Private Sub UserToggled(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs)
        ' loading blocks changes caused by LoadUsers rebinding the grid. Without it, rebinding
        ' would replay the toggles.
        If loading OrElse Not VelratoPrivateFeatures.IsEligible Then Exit Sub
        If e.Column IsNot ColWebEnabled AndAlso e.Column IsNot ColAiEnabled Then Exit Sub

        ' The user number, name and new value are read now, while the row handle still refers to
        ' the edited row. The handle is no longer valid once the data source is replaced.
        Dim userNo As Long = CLng(UsersView.GetRowCellValue(e.RowHandle, ColUserNo))
        Dim userName As String = Convert.ToString(UsersView.GetRowCellValue(e.RowHandle, ColUserName)).Trim()
        Dim turnedOn As Boolean = CBool(e.Value)
        Dim aiColumn As Boolean = (e.Column Is ColAiEnabled)
        Dim message As String = Nothing
        Dim problem As String = Nothing

        UseWaitCursor = True
        Try
            ' The seats module decides and applies the change and returns a message. A successful
            ' change clears any stored error note for this user.
            message = If(aiColumn, VelratoWebSeats.SetUserAi(repo, userNo, turnedOn, Nothing), VelratoWebSeats.SetUserWeb(repo, userNo, turnedOn, Nothing))
            userNotes.Remove(userNo)
        Catch ex As Exception
            problem = ex.Message
            ' A failed change keeps the error for the grid note and also for the event log below.
            userNotes(userNo) = "لم يُفعَّل: " & ex.Message
        Finally
            UseWaitCursor = False
        End Try

        ' The reload is posted so it runs after the grid has finished raising CellValueChanged,
        ' instead of replacing its data source from inside its own event. The IsDisposed check
        ' covers a panel closed in between.
        BeginInvoke(New Action(Sub()
                                   If IsDisposed Then Exit Sub
                                   loading = True
                                   Try
                                       LoadUsers()
                                   Catch ex As Exception
                                       ' خطأ التفعيل السابق أولى بالعرض من خطأ إعادة القراءة.
                                       If problem Is Nothing Then problem = ex.Message
                                   Finally
                                       loading = False
                                   End Try
                                   If problem IsNot Nothing Then
                                       ' The user's name prefixes the error when it is known. For
                                       ' example, a user "Sami" whose seat ran out is logged as
                                       ' "Sami: " followed by the message.
                                       Note(If(userName = "", "", userName & ": ") & problem)
                                   ElseIf Not String.IsNullOrWhiteSpace(message) Then
                                       Note(message)
                                   End If
                               End Sub))
    End Sub

    ''' <summary>
    ''' يعرض المقاعد، ولا يسمح بتعديل مربعات الاختيار إلا في مسار النقاط.
    ''' </summary>
    Private Sub ShowSeats(users As DataTable, overflow As Integer)
        Dim route As VelratoWebSeatRoute = VelratoWebSeats.CurrentRoute()
        Dim points As Boolean = VelratoWebSeats.IsPointsRoute(route)
        Dim summary As DataRow = repo.SeatSummary()
        ' Checkboxes can be edited only on the points route. The AI column additionally needs a
        ' seat summary, so without one only web access can be toggled.
        ColWebEnabled.OptionsColumn.AllowEdit = points
        ColAiEnabled.OptionsColumn.AllowEdit = points AndAlso summary IsNot Nothing
        SeatsLabel.Text = SeatsLine(route, summary, users, overflow)
    End Sub

    ''' <summary>سطر لكل نوع مقعد: العدد ومن يشغله والمتاح.</summary>
    Friend Shared Function SeatsLine(route As VelratoWebSeatRoute, summary As DataRow, users As DataTable, overflow As Integer) As String
        ' No route gives an empty label. A non-points route gives the stop message, and a missing
        ' summary gives a prompt to run first. Only a points route with a summary lists the seats.
        If route = VelratoWebSeatRoute.None Then Return ""
        If Not VelratoWebSeats.IsPointsRoute(route) Then
            Return VelratoWebSeats.RouteStopMessage() & ". تُضاف خدمات سيلا ويب وسيلا AI لهذه الشركة من مركز التفعيل."
        End If
        If summary Is Nothing Then Return "اضغط «تشغيل سيلا ويب» لتظهر المقاعد: كل مستخدم سيلا ويب يشغل مقعد «سيلا ويب»، وسيلا AI يشغل مقعد «سيلا AI»."

        Dim lines As New List(Of String)
        ' Builds one line per seat kind: "WebUser" reads the WebSeat, SeatsWebTotal and
        ' SeatsWebFree fields, and "Bot" reads the AI equivalents. Occupants are listed only when
        ' the users table has the seat column.
        For Each kind As String In {"WebUser", "Bot"}
            Dim web As Boolean = (kind = "WebUser")
            Dim occupant As New List(Of String)
            If users IsNot Nothing AndAlso users.Columns.Contains(If(web, "WebSeat", "AiSeat")) Then
                For Each u As DataRow In users.Rows
                    If CBool(u(If(web, "WebSeat", "AiSeat"))) Then occupant.Add(Convert.ToString(u("UserName")).Trim())
                Next
            End If
            Dim total = summary(If(web, "SeatsWebTotal", "SeatsAiTotal"))
            Dim free = summary(If(web, "SeatsWebFree", "SeatsAiFree"))
            ' DBNull counts show as a dash. For example, total 5, free 2 and occupants A and B
            ' give a line with 5, "A، B" and 2. No occupants gives the "nobody" text.
            lines.Add("مقاعد " & VelratoWebSeats.KindCaption(kind) & ": " & If(IsDBNull(total), "—", Convert.ToInt32(total).ToString()) &
                      " — يشغلها: " & If(occupant.Count = 0, "لا أحد", String.Join("، ", occupant)) &
                      " — متاح: " & If(IsDBNull(free), "—", Convert.ToInt32(free).ToString()))
        Next
        ' Both totals still DBNull means no seat data has arrived yet, so a line says it is read
        ' on the next sync.
        If IsDBNull(summary("SeatsWebTotal")) AndAlso IsDBNull(summary("SeatsAiTotal")) Then
            lines.Add("يقرأ الجهاز الرئيسي المقاعد من مركز التفعيل في مزامنته التالية.")
        End If
        If overflow > 0 Then lines.Add("أُوقف " & overflow.ToString() & " مستخدم لعدم وجود مقعد؛ أضف مقاعد من مركز التفعيل ثم شغّلهم.")
        Return String.Join(vbCrLf, lines)
    End Function

    Private Sub ShowStatus()
        Dim row As DataRow = repo.Status()
        ' The UTC time is converted to local time and formatted to the second. DBNull gives a "not
        ' run yet" text.
        Dim lastScan As String = If(Not IsDBNull(row("LastWorkerUtc")),
                                    CDate(row("LastWorkerUtc")).ToLocalTime().ToString("yyyy-MM-dd HH:mm:ss"),
                                    "لم يعمل بعد")
        Dim lines As New List(Of String)

        ' إن كانت «خدمات سيلا» حيّة على الجهاز الرئيسي تُعرض أسطر حالتها،
        ' وإلا حالة العامل على هذا الجهاز.
        Dim mainDeviceLines As List(Of String) = Nothing
        Try
            Dim mainDevice As SilaMainDeviceClaimSnapshot = SilaMainDeviceClaimRepository.Read(repo.ConnectionString)
            ' The main device's service lines are used only when its claim table is ready and its
            ' service counts as alive at the database's own current time. Any other case falls
            ' back to this machine's worker state.
            If mainDevice IsNot Nothing AndAlso mainDevice.TableReady AndAlso
               SilaMainDeviceClaimPolicy.IsServiceAlive(mainDevice, mainDevice.DatabaseUtcNow) Then
                mainDeviceLines = SilaWebWorker.ExtractServiceLines(mainDevice.WorkersJson)
                lines.Add("تعمل «خدمات سيلا» على «" & mainDevice.MachineName & "»:")
            End If
        Catch ex As Data.SqlClient.SqlException
            mainDeviceLines = Nothing
        Catch ex As InvalidOperationException
            mainDeviceLines = Nothing
        End Try
        ' An alive main device with no extracted lines also falls back to the local worker lines,
        ' so the status never shows just the heading.
        If mainDeviceLines IsNot Nothing AndAlso mainDeviceLines.Count > 0 Then
            lines.AddRange(mainDeviceLines)
        Else
            lines.Add("حالة العامل على هذا الجهاز: " & SilaWebWorker.LastState)
            lines.Add(SilaWebAssistantWorker.StatusLine())
        End If

        lines.Add("طلبات بالانتظار: " & Convert.ToString(row("Pending")) &
                  " — تنتظر الاعتماد من الشاشة: " & Convert.ToString(row("AwaitingApproval")) &
                  " — رُفضت اليوم: " & Convert.ToString(row("FailedToday")))
        lines.Add("مستخدمو الويب: " & Convert.ToString(row("EnabledUsers")) &
                  " — جلسات مفتوحة: " & Convert.ToString(row("OpenSessions")))
        lines.Add("آخر دورة للعامل: " & lastScan)

        ' تُضاف الأسطر إلى "آخر الأحداث" من آخرها، ويبقى الشريط سطرًا واحدًا.
        For i As Integer = lines.Count - 1 To 0 Step -1
            VelratoWebEvents.Add(lines(i))
        Next
        ' The status bar keeps one line with the last cycle time. The full list goes to the event
        ' log and is redrawn immediately.
        StatusLabel.Text = "حالة الخدمة في «آخر الأحداث». آخر دورة للعامل: " & lastScan
        ShowEvents()
    End Sub

    ''' <summary>
    ''' يعرض آخر ثلاثين حدثًا من سجل سيلا ويب، ولا يعيد الرسم إلا إن تغيّر ختم السجل.
    ''' </summary>
    Private Sub ShowEvents()
        If Me.IsDisposed Then Exit Sub
        Try
            ' The stamp identifies the log's current content. An unchanged stamp skips the redraw,
            ' so the timer can tick every few seconds without resetting the memo's scroll
            ' position.
            Dim stamp As Long = VelratoWebEvents.Stamp()
            If stamp = eventsStamp Then Exit Sub
            eventsStamp = stamp
            ' Shows up to the 30 most recent entries. IO and access errors reading the log are
            ' ignored, and the previous text stays in place.
            EventsMemo.Text = String.Join(vbCrLf, VelratoWebEvents.Recent(30))
        Catch ex As IO.IOException
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub

    Private Sub CopyEventsClicked(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Copies up to 200 entries, more than the 30 on screen. Clipboard.SetText rejects
            ' empty text with an ArgumentException, which is why an empty log reaches the last
            ' Catch.
            Clipboard.SetText(String.Join(vbCrLf, VelratoWebEvents.Recent(200)))
            StatusLabel.Text = "نُسخ سجل سيلا ويب؛ ألصقه في رسالة الدعم."
        Catch ex As Runtime.InteropServices.ExternalException
            StatusLabel.Text = "الحافظة مشغولة الآن؛ اضغط «نسخ السجل» بعد لحظة."
        Catch ex As ArgumentException
            StatusLabel.Text = "السجل فارغ بعد."
        End Try
    End Sub

    ''' <summary>مضيف «تشغيل سيلا ويب»: مضيف الاختبار إن ضُبط، وإلا مضيف هذه الشركة.</summary>
    Private Function OneClickHost() As ISilaWebOneClickHost
        ' If returns TestHost when it is not Nothing. Otherwise it builds a host for this
        ' repository and company name.
        Return If(VelratoWebOneClick.TestHost, New VelratoWebOneClickHost(repo, Convert.ToString(SysCompanyName)))
    End Function

    ''' <summary>يضبط حالة التشغيل الجاري وزرَّي التشغيل والإلغاء.</summary>
    Private Sub SetBusy(ByVal value As Boolean)
        busy = value
        ' The cancel button appears and becomes enabled only for the length of a run.
        ' CancelClicked disables it after one press so a second press does nothing.
        CancelRunButton.Visible = value
        CancelRunButton.Enabled = value
        If value Then
            RunButton.Visible = False
        Else
            SyncRunButton()
        End If
    End Sub

    ''' <summary>يرسم زر التشغيل بالاسم والتلميح اللذين تؤديهما الحالة الراهنة.</summary>
    Private Sub SyncRunButton()
        RunButton.Text = SilaWebOneClickOutcome.ButtonCaption(lastAction)
        RunButton.ToolTip = SilaWebOneClickOutcome.ButtonHint(lastAction)
        ' يظهر للمسؤول حين لا يجري تشغيل، ولا يُشغَّل سيلا ويب من جهاز آخر، وتحتاج الشركة إلى التشغيل.
        RunButton.Visible = isAdmin AndAlso Not busy AndAlso Not lastOtherDevice AndAlso lastNeedsUser
    End Sub

    ''' <summary>زر الإلغاء: يلغي التشغيل بعد خطوته الحالية؛ خطوة إذن المسؤول لا تُلغى بعد الموافقة.</summary>
    Private Sub CancelClicked(ByVal sender As Object, ByVal e As EventArgs)
        ' Cancellation is requested through the token only. The run stops at its next step
        ' boundary, not immediately.
        If busy AndAlso cancellation IsNot Nothing Then
            cancellation.Cancel()
            CancelRunButton.Enabled = False
            StatusLabel.Text = "يتوقف التشغيل بعد الخطوة الحالية؛ خطوة إذن المسؤول إن كانت تعمل لا تُلغى بعد الموافقة."
        End If
    End Sub

    ''' <summary>«تشغيل سيلا ويب» في الخلفية، تظهر خطواته سطرًا سطرًا ثم نتيجته.</summary>
    Private Async Sub RunClicked(ByVal sender As Object, ByVal e As EventArgs)
        ' busy is set synchronously before the first Await, so a second click during the run
        ' returns here.
        If busy OrElse Not VelratoPrivateFeatures.IsEligible Then Exit Sub
        cancellation = New CancellationTokenSource()
        Dim token As CancellationToken = cancellation.Token
        SetBusy(True)
        ' The host is built on the UI thread before Task.Run, so the background run never reads
        ' control state to create it.
        Dim host As ISilaWebOneClickHost = OneClickHost()
        StateValue.Text = "جارٍ تشغيل سيلا ويب…"
        StepsLabel.Text = ""
        LinkQr.Visible = False
        StepsLabel.Visible = True
        StatusLabel.Text = "يجهّز سيلا كل شيء بنفسه؛ يطلب ويندوز إذن المسؤول مرة واحدة فقط إن لزم تثبيت الخادم أو ربطه."
        VelratoWebEvents.Add("بدأ «تشغيل سيلا ويب».")
        Dim outcome As SilaWebOneClickOutcome = Nothing
        Try
            ' ReportProgress is called from inside the background run. It marshals its own updates
            ' back to the UI thread.
            outcome = Await Task.Run(Function() VelratoWebOneClick.Run(host, "", AddressOf ReportProgress, token))
        Catch ex As Exception
            ' Exit Sub here still runs the Finally, which disposes the token source even when the
            ' panel is already gone.
            If IsDisposed Then Exit Sub
            Note(ex.Message)
        Finally
            If Not IsDisposed Then
                If outcome IsNot Nothing Then
                    lastNeedsUser = outcome.NeedsUser
                    lastOtherDevice = outcome.OtherDevice
                    lastAction = outcome.Action
                Else
                    ' Without an outcome, because the run failed, the state is unknown. NeedsUser
                    ' is reset to true so SetBusy(False) shows the run button again.
                    lastNeedsUser = True
                End If
                SetBusy(False)
            End If
            cancellation.Dispose()
            cancellation = Nothing
        End Try

        If Not IsDisposed AndAlso outcome IsNot Nothing Then
            ' بعد التشغيل تُقرأ الإعدادات والمستخدمون من جديد إن صار سيلا ويب مثبتًا.
            Run(Sub()
                    loading = True
                    Try
                        ' The run may have just installed the schema, so installation is checked
                        ' again. Settings and users load only for an admin, with loading raised as
                        ' in Build.
                        If repo.IsInstalled() AndAlso isAdmin Then
                            UsersGroup.Enabled = True
                            AdvancedButton.Visible = True
                            LoadSettings()
                            LoadUsers()
                        End If
                    Finally
                        loading = False
                    End Try
                End Sub, "")
            ShowOutcome(outcome, True)
            ShowEvents()
            ' With the advanced view open, the local server and link are re-read so they reflect
            ' what the run changed.
            If AdvancedButton.Checked Then RunLocal(Nothing)
        End If
    End Sub

    ''' <summary>يقرأ حالة سيلا ويب في الخلفية ويعرضها ما لم يجرِ تشغيل.</summary>
    Private Async Sub RefreshState(Optional ByVal withLocal As Boolean = False)
        Dim host As ISilaWebOneClickHost = OneClickHost()
        Try
            ' ReadState runs on the thread pool. Its result is applied only if no run started
            ' meanwhile, so a background read never overwrites the progress shown during a run.
            Dim outcome As SilaWebOneClickOutcome = Await Task.Run(Function() VelratoWebOneClick.ReadState(host))
            If IsDisposed Then Exit Sub
            If Not busy Then
                lastNeedsUser = outcome.NeedsUser
                lastOtherDevice = outcome.OtherDevice
                lastAction = outcome.Action
                ShowOutcome(outcome, False)
            End If
        Catch ex As Exception
            If IsDisposed Then Exit Sub
            Note(ex.Message)
        End Try
        ' withLocal is true only from Build. A plain toggle back to the simple view does not
        ' re-read the local state.
        If withLocal AndAlso AdvancedButton.Checked Then RunLocal(Nothing)
    End Sub

    ''' <summary>
    ''' ينفّذ أمرًا محليًا في الخلفية (إن وُجد) ثم يقرأ حالة الخادم والرابط الآمن ويعرضها.
    ''' </summary>
    Private Async Sub RunLocal(ByVal work As Func(Of String))
        If Not VelratoPrivateFeatures.IsEligible Then Exit Sub
        ' A refresh with no work is dropped silently when a local read is running. A command with
        ' work is refused with a message while a local read or a one-click run is running. A
        ' refresh during a run is allowed.
        If localBusy OrElse (busy AndAlso work IsNot Nothing) Then
            If work Is Nothing Then Exit Sub
            StatusLabel.Text = "انتظر حتى ينتهي التشغيل الجاري، أو اضغط «إلغاء»."
            Exit Sub
        End If
        localBusy = True
        Try
            Try
                Dim message As String = ""
                ' The command runs first and the view is read afterwards, so the screen shows the
                ' state the command produced. The command's message is logged only after the view
                ' is shown.
                If work IsNot Nothing Then message = Await Task.Run(work)
                Dim view As LocalView = Await Task.Run(Function() ReadLocalView())
                If IsDisposed Then Exit Sub
                ShowLocal(view)
                If message <> "" Then Note(message)
            Catch ex As Exception
                If IsDisposed Then Exit Sub
                Note(ex.Message)
            End Try
        Finally
            ' Cleared in the outer Finally, so an exception or an early exit on a disposed panel
            ' never leaves local commands blocked.
            localBusy = False
        End Try
    End Sub

    Private Sub ReportProgress(outcome As SilaWebOneClickOutcome)
        Dim steps As String = StepsText(outcome)
        Dim header As String = ProgressHeader(outcome)
        ' This callback is handed to VelratoWebOneClick.Run inside Task.Run, so it can arrive off the
        ' UI thread. The texts are built here, and only the control updates are marshalled.
        ' BeginInvoke needs a created handle, hence the check.
        If IsDisposed OrElse Not IsHandleCreated Then Exit Sub
        BeginInvoke(New Action(Sub()
                                   If IsDisposed Then Exit Sub
                                   StepsLabel.Text = steps
                                   ' The header is written only while busy. A progress callback
                                   ' that arrives after the run has finished cannot replace the
                                   ' final state text.
                                   If busy Then StateValue.Text = header
                               End Sub))
    End Sub

    Friend Shared Function StepsText(outcome As SilaWebOneClickOutcome) As String
        ' One line per reported step, in the order the run reported them.
        Return String.Join(vbCrLf, outcome.Steps.Select(Function(s) s.Line))
    End Function

    Friend Shared Function ProgressHeader(outcome As SilaWebOneClickOutcome) As String
        ' The step number is clamped to 1..6. Zero steps shows step 1, three steps shows step 3,
        ' and eight steps shows step 6 of 6. A positive countdown appends the seconds left.
        Dim number As Integer = Math.Min(Math.Max(outcome.Steps.Count, 1), 6)
        Dim header As String = "الخطوة " & number.ToString() & " من " & 6.ToString()
        If outcome.Countdown > 0 Then header &= " — يبقى " & outcome.Countdown.ToString() & " ثانية"
        Return header
    End Function

    ''' <summary>يضع شعار سيلا في مركز رمز الاستجابة السريعة.</summary>
    Friend Shared Sub ApplyQrMark(qr As DevExpress.XtraEditors.BarCodeControl)
        Try
            Dim generator = TryCast(qr.Symbology, DevExpress.XtraPrinting.BarCode.QRCodeGenerator)
            If generator Is Nothing Then Exit Sub
            ' ٣٠٪ من الرمز تتحمل تغطية الشعار دون أن يفشل المسح.
            generator.ErrorCorrectionLevel = DevExpress.XtraPrinting.BarCode.QRCodeErrorCorrectionLevel.H
            Dim logo As String = IO.Path.Combine(IO.Path.GetTempPath(), "SilaWeb-qr-mark.png")
            ' The logo is extracted from resources to the temp folder once and reused. A missing
            ' resource leaves the code without a logo, as does any other failure caught below.
            If Not IO.File.Exists(logo) Then
                Dim mark As Image = TryCast(New ComponentResourceManager(GetType(SilaWebSettingsControl)).GetObject("QrMark"), Image)
                If mark Is Nothing Then Exit Sub
                mark.Save(logo, Drawing.Imaging.ImageFormat.Png)
            End If
            generator.Logo = DevExpress.XtraPrinting.Drawing.ImageSource.FromFile(logo)
        Catch
            ' الرمز بلا شعار خير من لا رمز.
        End Try
    End Sub

    ''' <summary>يعرض نتيجة التشغيل في الشريط: الحالة والرابط ورمزه.</summary>
    Private Sub ShowOutcome(outcome As SilaWebOneClickOutcome, ByVal afterRun As Boolean)
        ' The state text depends on Running, then Secure, or, when not running, on OtherDevice.
        StateValue.Text = If(outcome.Running,
                             If(outcome.Secure, "سيلا ويب يعمل", "سيلا ويب يعمل على رابط الشبكة"),
                             If(outcome.OtherDevice, "يُشغَّل من الجهاز الرئيسي", "سيلا ويب غير مشغّل بعد"))
        ' The URL is kept only while the service runs. Otherwise it is empty, which hides the QR
        ' code and disables the open and copy buttons.
        localUrl = If(outcome.Running, outcome.Url, "")
        LinkValue.Text = If(localUrl = "", "—", localUrl)
        ' الرمز وأزرار الرابط لا تظهر إلا عن رابط حقيقي.
        ApplyQrMark(LinkQr)
        LinkQr.Text = localUrl
        LinkQr.Visible = (localUrl <> "")
        ' The steps label and the QR code take turns: steps show while there is no link, and the
        ' QR code shows once there is one.
        StepsLabel.Visible = (localUrl = "")
        LocalCopyButton.Enabled = (localUrl <> "")
        LocalOpenButton.Enabled = (localUrl <> "")
        SyncRunButton()

        ' بعد التشغيل تبقى خطواته في الشريط؛ وفي غيره تُكتب الإرشادات.
        If Not afterRun Then
            StepsLabel.Text = If(outcome.Running, "يدخل الموظف من الهاتف أو أي جهاز بفتح الرابط أو مسح الرمز، باسمه وكلمة مروره في سيلا. اختر من يدخل من الويب في القائمة.",
                                 If(outcome.OtherDevice, "هنا تختار من يدخل من الويب فقط؛ الخادم يعمل على الجهاز الرئيسي.",
                                    "«تشغيل سيلا ويب» يجهّز قاعدة البيانات ويفعّل سيلا ويب، وعلى الجهاز الرئيسي ينزّل خادم سيلا ويب ويثبّته ويربطه ويجهّز الرابط الآمن للهواتف. كل خطوة تظهر هنا في سطر."))
        End If
        ' غير المسؤول لا يرى رسالة الخادم ما دام سيلا ويب غير مشغّل.
        Dim message As String = If(isAdmin OrElse outcome.Running OrElse outcome.OtherDevice, outcome.Message,
                                   "سيلا ويب غير مشغّل لهذه الشركة. يشغّله من يملك صلاحية إدارة الصلاحيات.")
        ' While the advanced view is open, a background refresh does not overwrite the local
        ' status set by ShowLocal. A finished run still shows its message.
        If Not AdvancedButton.Checked OrElse afterRun Then StatusLabel.Text = message
    End Sub

    Private Sub AdvancedToggled(ByVal sender As Object, ByVal e As EventArgs)
        Dim isAdvanced As Boolean = AdvancedButton.Checked
        SimpleView.Visible = Not isAdvanced
        AdvancedView.Visible = isAdvanced
        LocalCommands.Visible = isAdvanced
        If isAdvanced Then
            ' Opening the advanced view reads the local state. Closing it re-reads the service
            ' state without the local part.
            RunLocal(Nothing)
        Else
            RefreshState(False)
        End If
    End Sub

    ''' <summary>
    ''' حالة الخادم المحلي والرابط الآمن والجهاز الرئيسي، تُقرأ في الخلفية وتُعرض معًا.
    ''' </summary>
    Private NotInheritable Class LocalView
        ''' <summary>
        ''' Filled off the UI thread by ReadLocalView and applied in one call by ShowLocal, so no
        ''' control is touched from the background.
        ''' </summary>
        Public Server As SilaWebLocalServerStatus
        Public Admin As Boolean     ' لا يطبَّق على الخادم إلا المسؤول.
        Public WebEnabled As Boolean ' سيلا ويب مفعّل لهذه الشركة.
        Public WebInstalled As Boolean ' سيلا ويب مثبت لهذه الشركة.
        Public Cloud As Boolean ' شركة على سحابة سيلا: لا خادم ولا شهادة محلية لها.
        Public Link As SilaWebSecureLinkStatus
        Public LinkError As String = ""
        Public MainDevice As New SilaWebMainDeviceView ' حالة الجهاز الرئيسي.
    End Class

    Private Function ReadLocalView() As LocalView
        ' Runs on the thread pool and only reads. A cloud company gets an empty server status and
        ' keeps the default main-device view.
        Dim v As New LocalView With {.Admin = repo.CanAdminister(), .Cloud = SilaWebSecureLink.IsCloudCompany()}
        v.Server = If(v.Cloud, New SilaWebLocalServerStatus, SilaWebLocalServer.ReadStatus())
        ' Installed and enabled are reported only for admins. For anyone else both stay false,
        ' which disables the admin-only buttons in ShowLocal.
        v.WebInstalled = (v.Admin AndAlso repo.IsInstalled())
        v.WebEnabled = (v.WebInstalled AndAlso CBool(repo.Settings()("Enabled")))
        ' Link failures of these two types become an empty status plus an error text. Other
        ' exceptions propagate to RunLocal's handler.
        Try
            v.Link = SilaWebSecureLink.Status()
        Catch ex As InvalidOperationException
            v.Link = New SilaWebSecureLinkStatus()
            v.LinkError = ex.Message
        Catch ex As UnauthorizedAccessException
            v.Link = New SilaWebSecureLinkStatus()
            v.LinkError = ex.Message
        End Try
        If Not v.Cloud Then v.MainDevice = SilaWebMainDeviceGate.Read(repo.ConnectionString)
        Return v
    End Function

    Private Sub ShowLocal(v As LocalView)
        Dim s As SilaWebLocalServerStatus = v.Server
        SyncLocalRows(v.Cloud)
        ' Reconnect needs an admin and a non-cloud company. Start, stop, renew and tunnel hide for
        ' cloud companies whatever the rights.
        LocalSetupButton.Visible = (v.Admin AndAlso Not v.Cloud)
        ' شركة السحابة لا خادم محلي لها، فتُخفى أزراره.
        LocalStartButton.Visible = Not v.Cloud
        LocalStopButton.Visible = Not v.Cloud
        RenewButton.Visible = Not v.Cloud
        TunnelButton.Visible = Not v.Cloud
        ShowSecureLink(v)

        Dim localStatus As String
        If v.Cloud Then
            ' لشركة السحابة: خطأ الرابط إن وُجد، وإلا ما يلزم لاسم الرابط.
            localStatus = If(v.LinkError <> "", v.LinkError,
                If(v.Link.IsSet, "الشركة على سحابة سيلا؛ لتغيير اسم الرابط اكتبه ثم اضغط «تغيير الاسم».",
                "الشركة على سحابة سيلا. اضغط «تشغيل سيلا ويب» فيُسجَّل رابطها باسم يختاره سيلا."))
        Else
            LocalStateValue.Text = s.StateText
            LocalMainDeviceValue.Text = v.MainDevice.Caption
            ' رفض الجهاز الرئيسي يمنع التشغيل وإعادة الربط من هذا الجهاز.
            Dim machineRefusal As String = v.MainDevice.Refusal
            Dim machineOk As Boolean = (machineRefusal = "")
            LocalVersionValue.Text = If(s.Installed AndAlso s.Install.Version <> "", s.Install.Version, "—")
            LocalUrlValue.Text = If(s.Installed, SilaWebAppUrl.ForUser(s.LanUrl), "—")
            ' Start needs the server installed, no refusal from the main device, and the server
            ' not already running. Stop needs it installed and any instance running.
            LocalStartButton.Enabled = (s.Installed AndAlso machineOk AndAlso Not s.Running)
            LocalStopButton.Enabled = (s.Installed AndAlso s.AnyRunning)
            LocalSetupButton.Enabled = (s.Installed AndAlso machineOk AndAlso v.Admin AndAlso v.WebEnabled AndAlso
                                         s.Running)
            ' The status follows the first problem in this order: main-device refusal, link error,
            ' not installed, disabled for the company, stopped. If none applies, the running text
            ' is shown.
            If machineRefusal <> "" Then
                localStatus = machineRefusal
            ElseIf v.LinkError <> "" Then
                localStatus = v.LinkError
            ElseIf Not s.Installed Then
                localStatus = "خادم سيلا ويب غير مثبت على هذا الجهاز. اضغط «تشغيل سيلا ويب» فينزّله سيلا ويثبّته."
            ElseIf Not v.WebEnabled Then
                localStatus = "سيلا ويب متوقف لهذه الشركة. اضغط «تشغيل سيلا ويب»."
            ElseIf Not s.Running Then
                localStatus = "الخادم متوقف. اضغط «تشغيل الخادم» ليصل إليه الموظفون من الشبكة."
            Else
                localStatus = "الخادم يعمل. «إعادة الربط» يربطه بهذه الشركة من جديد، و«تغيير الاسم» يسجّل الرابط الآمن باسم آخر."
            End If
        End If
        If AdvancedButton.Checked Then StatusLabel.Text = localStatus
    End Sub

    ''' <summary>شركة السحابة لا خادم محلي لها؛ تُطوى صفوف مجموعته وتُخفى.</summary>
    Private Sub SyncLocalRows(cloud As Boolean)
        ' Cloud companies collapse all five rows to zero height and the group to zero. Otherwise
        ' the rows are 34, 34, 34, 34 and 64 pixels and the group is 250 high.
        Dim rows As Single() = If(cloud, New Single(4) {}, {34.0!, 34.0!, 34.0!, 34.0!, 64.0!})
        For i As Integer = 0 To rows.Length - 1
            LocalServerLayout.RowStyles(i).Height = rows(i)
        Next
        LocalServerGroup.Height = If(cloud, 0, 250)
        LocalServerGroup.Visible = Not cloud
    End Sub

    Private Sub ShowSecureLink(v As LocalView)
        Dim l As SilaWebSecureLinkStatus = v.Link
        ' The slug field is overwritten only when a link is registered. Text typed for a new name
        ' survives a refresh while nothing is set.
        If l.IsSet Then SlugEditor.Text = l.Slug
        SecureUrlValue.Text = If(l.IsSet, l.PublicUrl, "—")
        ' مع الرابط الموحد تكون الشهادة المحلية احتياطًا؛ وإلا تُعرض حالتها.
        Dim secureStamp As String = l.StateText
        ' With a tunnel URL, the fixed explanation replaces the certificate state. A link error
        ' still takes priority over both.
        Dim tunnelLine = If(l.TunnelUrl <> "",
            "رابط سيلا ويب يعمل داخل الشركة وخارجها، والشهادة المحلية احتياط.",
            secureStamp)
        SecureStateValue.Text = If(v.LinkError <> "", v.LinkError, tunnelLine)
        ' تغيير الاسم لشركة السحابة متاح للمسؤول؛ ولغيرها من جهاز غير مرفوض والخادم يعمل.
        Dim machineOk As Boolean = v.Cloud OrElse (v.MainDevice.Refusal = "")
        ' Renaming needs an admin. A cloud company needs nothing more. Any other company also
        ' needs the service enabled, no main-device refusal, and a running server.
        SecureLinkButton.Enabled = (v.Admin AndAlso (v.Cloud OrElse (v.WebEnabled AndAlso machineOk AndAlso
                                    v.Server IsNot Nothing AndAlso v.Server.Running)))
        ' التجديد والرابط الموحد للمسؤول على شركة غير سحابية لها رابط مسجل.
        RenewButton.Enabled = If(Not v.Admin OrElse v.Cloud OrElse Not l.IsSet, False, machineOk)
        TunnelButton.Enabled = If(Not v.Admin OrElse v.Cloud OrElse Not l.IsSet, False, machineOk)
    End Sub

    Private Sub SecureLinkClicked(ByVal sender As Object, ByVal e As EventArgs)
        ' The slug and connection string are read here on the UI thread, because the lambda below
        ' runs on the thread pool through RunLocal.
        Dim slug As String = SlugEditor.Text
        Dim connectionString As String = repo.ConnectionString
        RunLocal(Function()
                     ' Rights and the installed, enabled state are checked again inside the
                     ' background work, because they may have changed since the buttons were
                     ' enabled.
                     If Not repo.CanAdminister() Then
                         Throw New UnauthorizedAccessException("لا تملك صلاحية إدارة سيلا ويب.")
                     End If
                     If Not repo.IsInstalled() OrElse Not CBool(repo.Settings()("Enabled")) Then
                         Throw New InvalidOperationException("اضغط «تشغيل سيلا ويب» أولًا، ثم غيّر اسم الرابط.")
                     End If
                     ' شركة السحابة يُسجَّل رابطها أونلاين، وغيرها من الشبكة الداخلية.
                     Dim result As SilaWebProvisionResult = If(SilaWebSecureLink.IsCloudCompany(),
                         SilaWebSecureLink.ProvisionOnline(slug),
                         SilaWebSecureLink.ProvisionLan(slug, connectionString))
                     ' A failed provision becomes an exception, so RunLocal logs its message
                     ' through Note. A success returns the message for the same log.
                     If Not result.Ok Then
                         Throw New InvalidOperationException(result.Message)
                     End If
                     Return result.Message
                 End Function)
    End Sub

    ''' <summary>تجديد الشهادة يدويًا؛ التجديد التلقائي يجري قبل انتهائها.</summary>
    Private Function RenewSecureLink() As String
        If Not repo.CanAdminister() Then Throw New UnauthorizedAccessException("لا تملك صلاحية إدارة سيلا ويب.")
        Dim result = SilaWebSecureLink.RenewNow(repo.ConnectionString)
        If Not result.Ok Then Throw New InvalidOperationException(result.Message)
        Return result.Message
    End Function

    ''' <summary>يفعّل الرابط الموحد لهذه الشركة.</summary>
    Private Function ProvisionTunnelLink() As String
        If Not repo.CanAdminister() Then Throw New UnauthorizedAccessException("لا تملك صلاحية إدارة سيلا ويب.")
        Dim result = SilaWebSecureLink.ProvisionTunnelManual(repo.ConnectionString)
        If Not result.Ok Then Throw New InvalidOperationException(result.Message)
        Return result.Message
    End Function

    ''' <summary>يشغّل الخادم المحلي ثم صيانة الرابط الموحد، ويجمع رسالتيهما.</summary>
    Private Function StartLocalServer() As String
        Dim msg As String = SilaWebLocalServer.StartServer(repo.ConnectionString)
        Dim tunnelKick = SilaWebSecureLink.KickTunnelUpkeep(repo.ConnectionString)
        ' The tunnel message is appended after a single space only when it is not empty.
        Return msg & If(tunnelKick <> "", " " & tunnelKick, "")
    End Function

    Private Sub LocalSetupClicked(ByVal sender As Object, ByVal e As EventArgs)
        If Not VelratoPrivateFeatures.IsEligible Then Exit Sub
        Dim connectionString As String = repo.ConnectionString
        ' The company name is read on the UI thread and passed into the background reconnect
        ' together with the connection string.
        Dim companyName As String = Convert.ToString(SysCompanyName)
        RunLocal(Function()
                     If Not repo.CanAdminister() Then Throw New UnauthorizedAccessException("لا تملك صلاحية إدارة سيلا ويب.")
                     If Not repo.IsInstalled() OrElse Not CBool(repo.Settings()("Enabled")) Then
                         Throw New InvalidOperationException("اضغط «تشغيل سيلا ويب» أولًا، ثم «إعادة الربط».")
                     End If
                     Dim result As SilaWebProvisionResult = SilaWebLocalServer.ProvisionCompany(connectionString, companyName)
                     If Not result.Ok Then Throw New InvalidOperationException(result.Message)
                     Return result.Message
                 End Function)
    End Sub

    Private Sub LocalOpenClicked(ByVal sender As Object, ByVal e As EventArgs)
        If localUrl <> "" Then
            Try
                ' Opens the URL with the default handler. A missing or failing browser raises
                ' Win32Exception, and the status suggests copying instead.
                Process.Start(localUrl)
                StatusLabel.Text = "فُتح الرابط في المتصفح."
            Catch ex As ComponentModel.Win32Exception
                StatusLabel.Text = "تعذر فتح المتصفح. اضغط «نسخ الرابط» وافتحه في المتصفح يدويًا."
            Catch ex As InvalidOperationException
                StatusLabel.Text = "تعذر فتح المتصفح. اضغط «نسخ الرابط» وافتحه في المتصفح يدويًا."
            End Try
        End If
    End Sub

    Private Sub LocalCopyClicked(ByVal sender As Object, ByVal e As EventArgs)
        If localUrl <> "" Then
            Try
                Clipboard.SetText(localUrl)
                StatusLabel.Text = "نُسخ الرابط: " & localUrl
            Catch ex As Runtime.InteropServices.ExternalException
                StatusLabel.Text = "الحافظة مشغولة الآن؛ اضغط «نسخ الرابط» بعد لحظة."
            End Try
        End If
    End Sub

    Private Shared Function LoadSvg(resources As ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        ' The resource holds SVG text. It is encoded as UTF-8 bytes and parsed from a memory
        ' stream.
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    Private Shared Sub ConfigureGroup(group As DevExpress.XtraEditors.GroupControl, name As String, caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New Windows.Forms.Padding(2)
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    ''' <summary>
    ''' The caption goes in column 0, right-aligned and vertically centred, and the editor fills
    ''' column 1 of the same row.
    ''' </summary>
    Private Shared Sub AddRow(layout As Windows.Forms.TableLayoutPanel, row As Integer, caption As String, editor As DevExpress.XtraEditors.BaseEdit)
        Dim label As DevExpress.XtraEditors.LabelControl = New DevExpress.XtraEditors.LabelControl()
        label.Text = caption
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        layout.Controls.Add(label, 0, row)
        layout.Controls.Add(editor, 1, row)
    End Sub

    Private Shared Sub AddValueRow(layout As Windows.Forms.TableLayoutPanel, row As Integer, caption As String, value As DevExpress.XtraEditors.LabelControl, name As String)
        Dim label As DevExpress.XtraEditors.LabelControl = New DevExpress.XtraEditors.LabelControl()
        label.Text = caption
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ' The value label starts as a dash until real data replaces it, and it is left-aligned
        ' opposite its caption.
        value.Name = name
        value.Text = "—"
        value.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        value.Dock = System.Windows.Forms.DockStyle.Fill
        value.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        value.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        value.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        layout.Controls.Add(label, 0, row)
        layout.Controls.Add(value, 1, row)
    End Sub

    Private Shared Sub AddEditorRow(layout As Windows.Forms.TableLayoutPanel, row As Integer, caption As String, editor As DevExpress.XtraEditors.TextEdit)
        Dim label As DevExpress.XtraEditors.LabelControl = New DevExpress.XtraEditors.LabelControl()
        label.Text = caption
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        ' AutoHeight is turned off so the text editor takes the row's height instead of its own
        ' natural height.
        editor.Properties.AutoHeight = False
        layout.Controls.Add(label, 0, row)
        layout.Controls.Add(editor, 1, row)
    End Sub

    Private Shared Sub ConfigureColumn(column As DevExpress.XtraGrid.Columns.GridColumn, name As String, fieldName As String, caption As String, index As Integer, width As Integer)
        column.Name = name
        column.FieldName = fieldName
        column.Caption = caption
        column.Visible = True
        column.VisibleIndex = index
        column.Width = width
        ' The minimum width is capped at 90. A 60-pixel column keeps 60 as its minimum, and a
        ' 200-pixel column can shrink to 90.
        column.MinWidth = Math.Min(width, 90)
    End Sub

    Private Shared Sub CenterGrid(view As DevExpress.XtraGrid.Views.Grid.GridView)
        ' Centres the view's header and row appearances, then every existing column's header and
        ' cell appearances. Columns added later are not covered.
        For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {view.Appearance.HeaderPanel, view.Appearance.Row}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In view.Columns
            For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {column.AppearanceHeader, column.AppearanceCell}
                appearance.Options.UseTextOptions = True
                appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            Next
        Next
    End Sub

    Private Shared Sub ConfigureCommand(button As DevExpress.XtraEditors.SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As ComponentResourceManager, width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        ' Command buttons share a fixed height of 41. Only the width varies per button, and a 20
        ' by 20 SVG icon sits on the left.
        button.Size = New System.Drawing.Size(width, 41)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
    End Sub

End Class
