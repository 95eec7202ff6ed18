' Runs a modal three-page setup wizard for the online-store integration, and every action goes
' through Act, which turns any exception into a status-line message and a message box. Load
' prepares the schema and permissions, then fills all three pages from the saved settings and a
' proposal; if that fails, the form closes. NextButton saves the current page: page 0 through
' SaveBooks, page 1 through SaveConnection. It moves forward only when the save reports True, and
' FinishButton enables the integration from page 2. The parsing flag stops the change handlers
' from reacting while code writes the connection fields. Any user edit clears testedOk, and only a
' connection test can set it.
Imports System.Threading
Imports System.Text.RegularExpressions
Imports DevExpress.XtraEditors

''' <summary>
''' معالج تهيئة المتجر الإلكتروني في ثلاث خطوات:
''' 1) الدفاتر والمخزن والحساب: ما يحتاجه طلب المتجر في سيلا، وما ينقص
'''    يُنشأ تلقائيًا بعد تأكيد المستخدم.
''' 2) الربط بالمتجر: لصقة واحدة لصفحة الموصل تتوزع قيمها وحدها، ثم
'''    اختبار حقيقي، وزر «التالي» يحفظ.
''' 3) الأصناف المنشورة: متجر جديد أو متجر قائم تُطابَق أصنافه المنشورة
'''    مع سيلا، ثم «إنهاء وتفعيل».
''' </summary>
Public Partial Class FrmStoreSetupWizard

    ''' <summary>
    ''' Set only by Run's object initializer before the dialog is shown; if the form is built any
    ''' other way, Load does nothing.
    ''' </summary>
    Private repo As VelratoStoreRepository
    ''' <summary>
    ''' Filled in Prepare and rebuilt after SaveBooks. SaveBooks reads CanCreateGuest and
    ''' SubLedgerOn to decide whether an empty guest choice is allowed.
    ''' </summary>
    Private proposal As SilaStoreSetupService.Proposal
    ''' <summary>
    ''' True only after the last test succeeded and no connection field has been edited since; when
    ''' False, SaveConnection asks before saving.
    ''' </summary>
    Private testedOk As Boolean
    ''' <summary>
    ''' Guard held while code writes the connection fields, so PasteBox_EditValueChanged does not
    ''' re-parse and ConnectionField_Changed does not clear testedOk.
    ''' </summary>
    Private parsing As Boolean
    ''' <summary>
    ''' UTC time before which a new test is refused; each test that passes validation sets it ten
    ''' seconds ahead.
    ''' </summary>
    Private nextTestAllowed As DateTime = DateTime.MinValue
    ''' <summary>
    ''' Read from settings and passed back unchanged to SaveBooks, so saving the books keeps the
    ''' stored value.
    ''' </summary>
    Private shippingItem As Long
    ''' <summary>
    ''' Limits the clipboard inspection to one attempt per wizard instance.
    ''' </summary>
    Private clipboardOffered As Boolean

    Public Shared Sub Run(ByVal owner As Form, ByVal repository As VelratoStoreRepository)
        VelratoStoreAvailability.RequireAvailable()
        Using wizard As New FrmStoreSetupWizard With {.repo = repository}
            wizard.ShowDialog(owner)
        End Using
    End Sub

    Private Sub FrmStoreSetupWizard_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If repo Is Nothing Then Return
        ' Close is posted with BeginInvoke so that it runs after this Load handler has returned,
        ' not from inside it.
        If Not Act(AddressOf Prepare) Then
            BeginInvoke(New Action(AddressOf Close))
            Return
        End If
        ShowStep(0)
    End Sub

    ''' <summary>
    ''' Callers continue only on True. An SqlException is reduced to its error number; any other
    ''' exception shows its own message.
    ''' </summary>
    Private Function Act(ByVal action As Action) As Boolean
        Try
            action.Invoke()
            Return True
        Catch ex As Exception
            Dim message As String = If(TypeOf ex Is SqlClient.SqlException,
                "تعذر تنفيذ العملية في قاعدة البيانات. رمز SQL: " & DirectCast(ex, SqlClient.SqlException).Number.ToString(),
                ex.Message)
            StatusLabel.Text = message
            XtraMessageBox.Show(Me, message, "سيلا — المتجر الإلكتروني", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try
    End Function

    Private Sub Prepare()
        Dim ready As Boolean
        Dim current As Boolean
        Using connection = repo.Open()
            ready = VelratoStoreRepository.Ready(connection)
            ' Short-circuits: when the tables are not ready, HasV2 and ContractCurrent are never
            ' queried.
            current = ready AndAlso
                      VelratoStoreRepository.HasV2(connection, Nothing) AndAlso
                      VelratoStoreRepository.ContractCurrent(connection, Nothing)
        End Using
        ' تُجهز جداول المتجر عند غيابها أو اختلاف نسختها عن نسخة سيلا.
        If Not ready OrElse Not current Then
            ' An UnauthorizedAccessException from Install is tolerated only when the tables
            ' already exist, and any other exception type reaches Act.
            Try
                repo.Install()
                repo.Log("info", "setup", "schema", "جُهزت جداول وواجهات المتجر لهذه الشركة", Nothing)
            Catch ex As UnauthorizedAccessException
                ' دون صلاحية إدارة الصلاحيات: إن كانت الجداول موجودة يكمل المعالج بنسختها الحالية.
                If Not ready Then
                    Throw New UnauthorizedAccessException("تجهيز جداول المتجر أول مرة يحتاج صلاحية إدارة الصلاحيات؛ اطلبه من مسؤول النظام.")
                End If
            End Try
        End If
        ' Checked after the install attempt, so a user without store-settings permission still
        ' stops here even once the schema has been prepared.
        If Not repo.Can("ChStoreSettings") Then
            Throw New UnauthorizedAccessException("لا تملك صلاحية إعدادات المتجر.")
        End If

        proposal = SilaStoreSetupService.Propose(repo)
        Dim settings = repo.Settings()
        ' 0 is the fallback passed to Column for this setting.
        shippingItem = VelratoStoreRepository.Column(Of Long)(settings, "ShippingItemID", 0L)

        Fill(StoreChoice, proposal.Stores, 4, proposal.StoreID)
        Fill(SalesChoice, proposal.SalesBooks, 5, proposal.SalesSheetID)
        ' -1 selects the "create automatically" entry, which FillPreliminary adds only when no
        ' book carries that exact name.
        FillPreliminary(If(proposal.PreliminarySheetID > 0, proposal.PreliminarySheetID, -1))

        GuestLookup.Bind(repo, proposal.GuestAccountID)
        GuestLookup.nameEditor.Properties.NullValuePrompt = If(proposal.CanCreateGuest, "سيُنشأ «عملاء المتجر الإلكتروني» تلقائيًا", "اختر حساب الضيف (حساب تحليلي)")
        GuestLookup.nameEditor.Properties.NullValuePromptShowForEmptyValue = True
        ' The stored price choice is used directly as the combo index.
        GuestPriceChoice.SelectedIndex = CInt(settings("GuestPrice"))
        MemberPriceChoice.SelectedIndex = CInt(settings("MemberPrice"))

        parsing = True
        EndpointEdit.Text = CStr(settings("Endpoint"))
        ' The connector ID is shown only when an endpoint is saved; with an empty endpoint the key
        ' box stays empty.
        KeyEdit.Text = If(CStr(settings("Endpoint")) = "", "", DirectCast(settings("ConnectorID"), Guid).ToString())
        AllowLocalToggle.IsOn = VelratoStoreRepository.AllowLocalHttp(settings)
        parsing = False
        ' An empty stored result leaves the label blank instead of showing an empty "last test"
        ' line.
        Dim lastTest = VelratoStoreRepository.Column(Of String)(settings, "LastHttpTestResult", "")
        TestResultLabel.Text = If(lastTest = "", "", "آخر اختبار: " & lastTest)
        If Not My.Settings.IsMainServer Then
            ConnectionNote.Text &= vbCrLf & "تنبيه: هذا ليس الجهاز الرئيسي. الإرسال يعمل من الجهاز الرئيسي فقط، فالصق الكتلة هناك أيضًا ليُحفظ المفتاح عليه."
        End If

        ' A stored mode of 2 selects matching an existing store (index 1); any other value,
        ' including 0 and 1, selects index 0. FinishButton stores 2 or 1 to match.
        Dim mode As Byte = VelratoStoreRepository.Column(Of Byte)(settings, "SetupMode", CByte(0))
        ModeChoice.SelectedIndex = If(mode = 2, 1, 0)
        MatchedCheck.Checked = CBool(settings("BootstrapConfirmed"))
        ' Called directly because ModeChoice_SelectedIndexChanged skips its work until the form
        ' handle exists.
        SyncItemsStep()
    End Sub

    ''' <summary>
    ''' Each item's value is the row ID as a Long. Zero or a negative selection leaves nothing
    ''' selected.
    ''' </summary>
    Private Sub Fill(ByVal choice As SilaStoreChoice, ByVal rows As DataTable, ByVal icon As Integer, ByVal selected As Long)
        choice.Properties.Items.Clear()
        For Each row As DataRow In rows.Rows
            choice.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem(
                CStr(row("Name")), CLng(row("ID")), icon))
        Next
        ' The Object cast makes both branches Object; without it Nothing would become 0L and be
        ' assigned as a value.
        choice.EditValue = If(selected > 0, CType(selected, Object), Nothing)
    End Sub

    ''' <summary>
    ''' Lists every non-deleted book of DocumentType 5 by ID. The -1 "create" entry goes first, and
    ''' only when no book has the exact preliminary-book name.
    ''' </summary>
    Private Sub FillPreliminary(ByVal selected As Long)
        PreliminaryChoice.Properties.Items.Clear()
        Dim books = repo.Read("SELECT SheetID ID,SheetName Name FROM dbo.TblSheet " &
            "WHERE DocumentType=5 AND ISNULL(Del,0)=0 ORDER BY SheetID")
        If Not books.AsEnumerable().Any(Function(r) CStr(r("Name")) = "مبدئيات المتجر") Then
            PreliminaryChoice.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem(
                "إنشاء «مبدئيات المتجر» تلقائيًا من دفتر المبيعات", CLng(-1), 0))
        End If
        For Each row As DataRow In books.Rows
            PreliminaryChoice.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem(
                CStr(row("Name")), CLng(row("ID")), 5))
        Next
        ' If the requested value matches no item, the first item is selected. For example, -1
        ' requested while a book with that name exists falls back to the first book listed.
        PreliminaryChoice.EditValue = selected
        If PreliminaryChoice.SelectedIndex < 0 AndAlso PreliminaryChoice.Properties.Items.Count > 0 Then
            PreliminaryChoice.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' SyncButtons is called here as well as from the page-change event, so the buttons refresh
    ''' even when the index does not change, as in ShowStep(0) at load.
    ''' </summary>
    Private Sub ShowStep(ByVal index As Integer)
        Steps.SelectedTabPageIndex = index
        SyncButtons()
    End Sub

    Private Sub Steps_SelectedPageChanged(ByVal sender As Object, ByVal e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles Steps.SelectedPageChanged
        SyncButtons()
    End Sub

    Private Sub SyncButtons()
        Dim index = Steps.SelectedTabPageIndex
        ' ImportButton and BulkButton are only shown here; SyncItemsStep separately controls
        ' whether ImportButton is enabled.
        NextButton.Visible = index < 2
        BackButton.Visible = index > 0
        TestButton.Visible = index = 1
        FinishButton.Visible = index = 2
        ImportButton.Visible = index = 2
        BulkButton.Visible = index = 2
        Select Case index
            Case 0 : StatusLabel.Text = "اختر المخزن والدفترين وحساب الضيف، ثم «التالي». ما ينقص يُقترح إنشاؤه بتأكيد واحد."
            Case 1
                StatusLabel.Text = "اكتب نطاق متجرك أو الصق صفحة الموصل، ثم «اختبار الاتصال»، ثم «التالي»."
                ' Runs on every visit to page 1, but OfferClipboard acts at most once.
                OfferClipboard()
            Case 2 : StatusLabel.Text = "اختر حالة المتجر، ثم «إنهاء وتفعيل»."
        End Select
    End Sub

    ''' <summary>
    ''' يُعرض ما في الحافظة مرة واحدة، ويوضع هنا فقط إن كان بيانات ربط فعلًا
    ''' (لا نصًا اعتباطيًا)؛ والاختبار يسبق الحفظ.
    ''' </summary>
    Private Sub OfferClipboard()
        ' Also skipped when the user has already typed into the paste box or the secret field.
        If clipboardOffered OrElse PasteBox.Text <> "" OrElse SecretEdit.Text <> "" Then Return
        ' The flag is set before the read, so a failed read or rejected content still uses up the
        ' single offer.
        clipboardOffered = True
        Dim text = ""
        Try
            If Clipboard.ContainsText() Then text = Clipboard.GetText()
        Catch ex As Exception
            Return
        End Try
        If text.Length > 4096 Then Return
        ' At least two kinds of connection data must be recognised before the text is accepted.
        If VelratoStoreConnectionBlock.Parse(text).Kinds < 2 Then Return
        ' Assigning the text runs PasteBox_EditValueChanged, which fills the fields and sets the
        ' status line; the next line then prefixes the clipboard notice to that status.
        PasteBox.Text = text
        StatusLabel.Text = "وجدت بيانات الربط في الحافظة فوضعتها هنا. " & StatusLabel.Text
    End Sub

    Private Sub ConnectionField_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles EndpointEdit.Leave, KeyEdit.Leave, SecretEdit.Leave
        ' Maps the control to the field index that Tidy expects: 0 for the endpoint, 1 for the
        ' key, 2 for the secret.
        TidyConnection(If(sender Is EndpointEdit, 0, If(sender Is KeyEdit, 1, 2)))
    End Sub

    Private Sub TidyConnection(ByVal field As Integer)
        Dim endpoint = EndpointEdit.Text
        Dim key = KeyEdit.Text
        Dim secret = SecretEdit.Text
        ' Tidy may rewrite the locals; comparing them afterwards means only changed fields are
        ' written back.
        VelratoStoreConnectionBlock.Tidy(field, endpoint, key, secret)
        parsing = True
        Try
            If endpoint <> EndpointEdit.Text Then EndpointEdit.Text = endpoint
            If key <> KeyEdit.Text Then KeyEdit.Text = key
            If secret <> SecretEdit.Text Then SecretEdit.Text = secret
            ' The local-HTTP toggle is switched on when the endpoint needs it, and never switched
            ' off here.
            If VelratoStoreConnectionBlock.NeedsLocalHttp(endpoint) AndAlso Not AllowLocalToggle.IsOn Then AllowLocalToggle.IsOn = True
        Finally
            parsing = False
        End Try
    End Sub

    Private Sub BackButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BackButton.Click
        ShowStep(Math.Max(0, Steps.SelectedTabPageIndex - 1))
    End Sub

    Private Sub FrmStoreSetupWizard_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        ' Plain Escape closes the form only when ShouldClose allows it.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Close()
        End If
    End Sub

    Private Sub NextButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles NextButton.Click
        Dim index = Steps.SelectedTabPageIndex
        Dim done = False
        ' The lambda hands the save result out through done. Act is True even when the user
        ' declines a prompt, so both values must be True to advance.
        If Act(Sub() done = If(index = 0, SaveBooks(), SaveConnection())) AndAlso done Then
            ShowStep(index + 1)
        End If
    End Sub

    ''' <summary>
    ''' Validates first, then gathers everything that needs creating into one Yes/No prompt.
    ''' Answering No returns False, which keeps the wizard on page 0.
    ''' </summary>
    Private Function SaveBooks() As Boolean
        Dim storeID = SilaStoreDesktop.Selected(StoreChoice)
        Dim salesID = SilaStoreDesktop.Selected(SalesChoice)
        Dim preliminaryID = SilaStoreDesktop.Selected(PreliminaryChoice)
        Dim guestID = GuestLookup.SelectedID
        If storeID <= 0 Then Throw New InvalidOperationException("اختر مخزن المتجر.")
        If salesID <= 0 Then Throw New InvalidOperationException("اختر دفتر المبيعات النهائية.")
        Dim creations As New List(Of String)
        If preliminaryID <= 0 Then creations.Add("دفتر «مبدئيات المتجر» نسخةً من دفتر «" & SalesChoice.Text & "» بحساباته")
        If guestID <= 0 Then
            ' An empty guest choice is allowed only when the proposal can create a guest account;
            ' the error text depends on SubLedgerOn.
            If Not proposal.CanCreateGuest Then
                Throw New InvalidOperationException(If(proposal.SubLedgerOn,
                    "الأستاذ المساعد مفعّل: اختر حساب الضيف أو أنشئه من بطاقة الحساب التحليلي.",
                    "اختر حساب ضيف المتجر."))
            End If
            creations.Add("حساب «عملاء المتجر الإلكتروني» تحت حساب العملاء")
        End If
        If creations.Count > 0 Then
            If XtraMessageBox.Show(Me, "سيتم إنشاء:" & vbCrLf &
                    String.Join(vbCrLf, creations.Select(Function(x) "- " & x)) & vbCrLf & "المتابعة؟",
                    "تهيئة المتجر", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return False
        End If
        ' Creations happen only after confirmation, and each returns the new ID that is then
        ' saved.
        If preliminaryID <= 0 Then preliminaryID = SilaStoreSetupService.EnsurePreliminaryBook(repo, salesID, storeID)
        If guestID <= 0 Then guestID = SilaStoreSetupService.EnsureGuestAccount(repo)
        ' A price combo with nothing selected gives -1, which is clamped to 0.
        repo.SaveBooks(storeID, preliminaryID, salesID, guestID,
                       Math.Max(0, GuestPriceChoice.SelectedIndex), Math.Max(0, MemberPriceChoice.SelectedIndex),
                       shippingItem)
        ' Reloads the books and the guest lookup so newly created records appear selected, then
        ' rebuilds the proposal.
        FillPreliminary(preliminaryID)
        GuestLookup.Bind(repo, guestID)
        proposal = SilaStoreSetupService.Propose(repo)
        Return True
    End Function

    Private Sub PasteBox_EditValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PasteBox.EditValueChanged
        If parsing Then Return
        Dim parsed = VelratoStoreConnectionBlock.Parse(PasteBox.Text)
        Dim singleLine = PasteBox.Text.Trim()
        ' Fallback for one bare token such as "mystore.shop.example": when nothing parses and it
        ' looks like a store host, it becomes a normalized endpoint.
        If parsed.Kinds = 0 AndAlso singleLine <> "" AndAlso Not singleLine.Contains(" ") AndAlso
           VelratoStoreProtocol.LooksLikeStoreHost(singleLine) Then
            parsed = New VelratoStoreConnectionBlock With {.Endpoint = VelratoStoreProtocol.NormalizeEndpoint(singleLine)}
        End If
        parsing = True
        Try
            Dim found As New List(Of String)
            ' Only the parts that were found overwrite their fields; the rest keep what the user
            ' typed.
            If parsed.Endpoint <> "" Then
                EndpointEdit.Text = parsed.Endpoint
                found.Add("رابط الاستقبال " & parsed.Endpoint)
                If VelratoStoreConnectionBlock.NeedsLocalHttp(parsed.Endpoint) Then AllowLocalToggle.IsOn = True
            End If
            If parsed.KeyId <> Guid.Empty Then
                KeyEdit.Text = parsed.KeyId.ToString()
                found.Add("معرف الموصل")
            End If
            If parsed.Secret <> "" Then
                SecretEdit.Text = parsed.Secret
                found.Add("مفتاح التوقيع (" & parsed.Secret.Length & " رمزًا)")
            End If
            ' Any paste invalidates an earlier successful test.
            testedOk = False
            StatusLabel.Text = If(found.Count > 0, "تعرفت على: " & String.Join("، ", found) & ". اضغط «اختبار الاتصال».", parsed.Problem)
            ' When parts were found, the parser's problem text is appended after the summary
            ' instead of replacing it.
            If parsed.Problem <> "" AndAlso found.Count > 0 Then StatusLabel.Text &= " " & parsed.Problem
        Finally
            parsing = False
        End Try
    End Sub

    Private Sub ConnectionField_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles EndpointEdit.EditValueChanged, KeyEdit.EditValueChanged, SecretEdit.EditValueChanged, AllowLocalToggle.Toggled
        ' User edits, including the local-HTTP toggle, invalidate the test; writes made under
        ' parsing do not.
        If Not parsing Then testedOk = False
    End Sub

    Private Function ReadKey() As Guid
        Dim id As Guid
        If Not Guid.TryParse(KeyEdit.Text.Trim(), id) Then Throw New InvalidOperationException("معرف الموصل غير صالح.")
        Return id
    End Function

    Private Async Sub TestButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TestButton.Click
        ' Validation failures return before the time stamp is set, so only tests that actually
        ' start count toward the wait.
        If DateTime.UtcNow < nextTestAllowed Then
            StatusLabel.Text = "انتظر ثواني قبل إعادة الاختبار."
            Return
        End If
        ' Tidies all three fields so the test uses the same values a save would.
        TidyConnection(0)
        TidyConnection(1)
        TidyConnection(2)
        Dim endpoint = VelratoStoreProtocol.NormalizeEndpoint(EndpointEdit.Text)
        Dim key As Guid
        Dim secret = SecretEdit.Text.Trim()
        Dim allowLocal = AllowLocalToggle.IsOn
        If Not Act(Sub()
                       If Not VelratoStoreProtocol.LooksLikeStoreHost(endpoint) Then
                           Throw New InvalidOperationException("اكتب نطاق المتجر كاملًا، مثل mystore.shop.example؛ يكمل سيلا الباقي وحده.")
                       End If
                       key = ReadKey()
                       ' With no secret typed, the secret stored on this machine for the key is
                       ' used; a missing one becomes the paste-the-secret error.
                       If secret = "" Then
                           Try
                               secret = SilaStoreSecrets.Read(repo.ConnectionString, key)
                           Catch ex As InvalidOperationException
                               Throw New InvalidOperationException("الصق مفتاح التوقيع (Signing secret) للاختبار؛ لا يوجد مفتاح محفوظ لهذا الموصل على هذا الجهاز.")
                           End Try
                       End If
                   End Sub) Then Return
        TestButton.Enabled = False
        NextButton.Enabled = False
        StatusLabel.Text = "جارٍ الاتصال بالمتجر…"
        TestResultLabel.Text = ""
        ' Stamped before the call, so even a failed test blocks another for ten seconds.
        nextTestAllowed = DateTime.UtcNow.AddSeconds(10)
        Try
            ' Runs on the thread pool with no cancellation; after Await the code continues on the
            ' UI thread and may update the controls.
            Dim outcome = Await Task.Run(Function() VelratoStoreConnectionTest.Run(endpoint, key, secret, allowLocal, CancellationToken.None, Nothing))
            testedOk = outcome.Success
            TestResultLabel.Text = outcome.Message
            StatusLabel.Text = If(outcome.Success, "الاتصال يعمل. اضغط «التالي» لحفظ بيانات الربط.", "لم ينجح الاتصال؛ صحح السبب الظاهر ثم أعد الاختبار.")
            ' Recording goes through Act, so a storage error only shows a message and leaves the
            ' test result in place.
            Act(Sub() SilaStoreDiagnostics.RecordTest(repo, outcome))
        Catch ex As Exception
            TestResultLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmStoreSetupWizard.TestButton_Click", "تعذر إجراء الاختبار: " & ex.Message)
        Finally
            ' Both buttons are re-enabled whether the test succeeded, failed or threw.
            TestButton.Enabled = True
            NextButton.Enabled = True
        End Try
    End Sub

    Private Function SaveConnection() As Boolean
        TidyConnection(0)
        TidyConnection(1)
        TidyConnection(2)
        Dim endpoint = VelratoStoreProtocol.NormalizeEndpoint(EndpointEdit.Text)
        If endpoint = "" Then Throw New InvalidOperationException("اكتب نطاق متجرك (مثل mystore.shop.example)، أو الصق صفحة الموصل.")
        If Not VelratoStoreProtocol.LooksLikeStoreHost(endpoint) Then
            Throw New InvalidOperationException("اكتب نطاق المتجر كاملًا، مثل mystore.shop.example؛ يكمل سيلا الباقي وحده.")
        End If
        Dim key = ReadKey()
        Dim secret = SecretEdit.Text.Trim()
        ' Called for its effect alone; an exception from it stops the save through Act.
        VelratoStoreProtocol.Endpoint(endpoint, AllowLocalToggle.IsOn)
        ' A typed secret must be at least 32 characters; an empty one means "keep the stored
        ' secret".
        If secret <> "" AndAlso secret.Length < 32 Then Throw New InvalidOperationException("مفتاح التوقيع غير صالح")
        ' An empty secret is refused only on the main server and only when no secret is stored for
        ' this key.
        If secret = "" AndAlso Not SilaStoreSecrets.Exists(repo.ConnectionString, key) AndAlso My.Settings.IsMainServer Then
            Throw New InvalidOperationException("الصق مفتاح التوقيع (Signing secret)؛ يظهر مرة واحدة في صفحة المتجر بعد «Generate / rotate secret».")
        End If
        If Not testedOk AndAlso XtraMessageBox.Show(Me, "لم يُجرَّب الاتصال بنجاح بعد. حفظ بيانات الربط دون اختبار؟",
            "تهيئة المتجر", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return False
        ' The connection is saved before the secret. The secret is stored per key through the
        ' connection string, then cleared; clearing it raises ConnectionField_Changed and so
        ' resets testedOk.
        repo.SaveConnection(endpoint, key, AllowLocalToggle.IsOn)
        If secret <> "" Then
            SilaStoreSecrets.Save(repo.ConnectionString, key, secret)
            repo.Log("info", "setup", "secret_saved", "حُفظ مفتاح التوقيع على هذا الجهاز", Nothing)
            SecretEdit.Text = ""
        End If
        Return True
    End Function

    Private Sub ModeChoice_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ModeChoice.SelectedIndexChanged
        ' Skipped until the handle exists; Prepare calls SyncItemsStep itself.
        If IsHandleCreated Then SyncItemsStep()
    End Sub

    Private Sub SyncItemsStep()
        ' Index 1 is the existing-store matching mode. It enables import, shows the matched check
        ' and opens grid row 2.
        Dim matching = ModeChoice.SelectedIndex = 1
        ImportButton.Enabled = matching
        MatchedCheck.Visible = matching
        ItemsGrid.RowStyles(2).Height = If(matching, CSng(34), CSng(0))
        ' The group height is recomputed from the row heights, with row 2 counted as 0 in
        ' new-store mode.
        ItemsGroup.Height = SilaStoreChrome.GroupHeight({64, 34, If(matching, 34, 0), 52})
        ' Queries the published-product count on every call, so it runs after each mode change,
        ' import and bulk action.
        Dim count = repo.Read("SELECT COUNT(*) FROM velrato_store.Product WHERE Published=1").Rows(0)(0)
        PublishedLabel.Text = Convert.ToString(count) & " صنف منشور في سيلا الآن" &
            If(matching, "", "، ويظهر في المتجر الجديد بعد المزامنة الأولى.")
    End Sub

    Private Sub ImportButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ImportButton.Click
        Act(Sub()
                Using files As New OpenFileDialog With {.Filter = "CSV|*.csv"}
                    ' Cancelling the file dialog leaves the lambda without importing, and Act
                    ' still reports success.
                    If files.ShowDialog(Me) <> DialogResult.OK Then Return
                    repo.ImportPublication(files.FileName)
                    MatchedCheck.Checked = True
                    StatusLabel.Text = "استُورد ملف المطابقة. راجع الأصناف ثم «إنهاء وتفعيل»."
                End Using
            End Sub)
        ' Runs even after a cancel or a failure, so the published count always refreshes.
        SyncItemsStep()
    End Sub

    Private Sub BulkButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BulkButton.Click
        Act(Sub() SilaStoreDesktop.Bulk(Me, repo))
        SyncItemsStep()
    End Sub

    Private Sub FinishButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FinishButton.Click
        If Not Act(Sub()
                       Dim gradual = ModeChoice.SelectedIndex = 1
                       If gradual AndAlso Not MatchedCheck.Checked Then
                           Throw New InvalidOperationException("أكد مطابقة الأصناف المنشورة في المتجر القائم، أو اختر «متجر جديد».")
                       End If
                       ' Matching mode requires the confirmation check. Mode 2 is stored for
                       ' matching and 1 for a new store, before enabling and syncing.
                       repo.SetBootstrap(True, If(gradual, CByte(2), CByte(1)))
                       repo.SetEnabled(True)
                       repo.RetryAndSync(True)
                       repo.Log("info", "setup", "enabled", "اكتملت تهيئة المتجر وفُعّل التكامل", Nothing)
                   End Sub) Then
            ' On failure, Act has put the error text in the status line. A "step N" pattern there
            ' sends the wizard to page N-1; for example, a message naming step 2 shows page 1.
            Dim match = Regex.Match(StatusLabel.Text, "الخطوة (\d)")
            If match.Success Then ShowStep(Integer.Parse(match.Groups(1).Value) - 1)
            Return
        End If
        XtraMessageBox.Show(Me, "اكتملت التهيئة وفُعّل التكامل." & vbCrLf &
            "تبدأ المزامنة خلال 15 ثانية من خدمات سيلا على الجهاز الرئيسي." & vbCrLf & vbCrLf &
            SilaStoreDiagnostics.Summary(repo), "تهيئة المتجر",
            MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' The OK result is set only on success, after the summary box has been closed.
        DialogResult = DialogResult.OK
        Close()
    End Sub

End Class
