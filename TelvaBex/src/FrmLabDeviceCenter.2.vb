' Implements a form that manages one lab instrument at a time: its connection settings, a grid
' that maps device codes to fields, and an inbox of received messages. BindInstruments fills the
' selector while the loading flag blocks its change handler. A user selection runs
' InstrumentSelected, which resets the per-instrument state, marks the codes and inbox data stale
' and then loads only the visible tab; TabChanged loads the other tabs when they are opened.
' Result notifications for the selected instrument are moved onto the UI thread and restart
' RefreshTimer. While saves or reprocessing are running, a user close is refused, and closing
' cancels the lifetime token.
Imports System.ComponentModel
Imports DevExpress.Data
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraSplashScreen
Imports DevExpress.XtraTab
Imports TelvaBex.MedicalClinicalSql
Imports Newtonsoft.Json.Linq
Imports System.Data.SqlClient
Imports System.Threading
Imports DevExpress.XtraBars.Ribbon

Partial Public Class FrmLabDeviceCenter
    Inherits XtraForm

    ''' <summary>
    ''' Family values offered as choices: an empty first entry for "not set", the three family
    ''' constants, and a literal "GEN" entry.
    ''' </summary>
    Private Shared ReadOnly FamilyChoices As String() = {"", FamilyBc, FamilyBs, FamilyCl, "GEN"}

    ''' <summary>
    ''' Only the BS and CL families count as named; BC is handled separately.
    ''' ApplyFamilyPresentation uses this split to choose between showing the device template
    ''' selector and showing the chemistry note.
    ''' </summary>
    Private Shared Function IsNamedFamily(value As String) As Boolean
        Return value = FamilyBs OrElse value = FamilyCl
    End Function

    Public Property ConnectionString As String
        Get
            Return _ConnectionString
        End Get
        Set(value As String)
            _ConnectionString = value
        End Set
    End Property

    Public Property ClinicID As Long
        Get
            Return _ClinicID
        End Get
        Set(value As Long)
            _ClinicID = value
        End Set
    End Property

    Public Property InstrumentID As Long
        Get
            Return _InstrumentID
        End Get
        Set(value As Long)
            _InstrumentID = value
        End Set
    End Property

    Public Property OpenCodes As Boolean
        Get
            Return _OpenCodes
        End Get
        Set(value As Boolean)
            _OpenCodes = value
        End Set
    End Property

    Public Property InitialItemID As Long
        Get
            Return _InitialItemID
        End Get
        Set(value As Long)
            _InitialItemID = value
        End Set
    End Property

    ''' <summary>
    ''' Family of the selected instrument, recomputed in InstrumentSelected; it is empty when no
    ''' instrument row is found.
    ''' </summary>
    Private family As String = ""
    ''' <summary>
    ''' Compared with each incoming notification's company key; a notification triggers a refresh
    ''' only when both this key and the instrument ID match.
    ''' </summary>
    Private companyKey As String = ""
    Private liveText As String = ""
    ''' <summary>
    ''' Lines searched by ServiceLineFor, matched by a bullet, instrument-name and dash prefix.
    ''' </summary>
    Private serviceLines As New List(Of String)
    Private serviceMachine As String = ""
    Private serviceLinesUtc As Date = Date.MinValue
    ''' <summary>
    ''' Cancelled in CenterClosed, so IsLive turns false and refresh requests that arrive late do
    ''' nothing.
    ''' </summary>
    Private ReadOnly lifetime As New CancellationTokenSource()
    ''' <summary>
    ''' Both flags start True so that the first visit to the codes tab or the inbox tab triggers a
    ''' load.
    ''' </summary>
    Private codesStale As Boolean = True
    Private inboxStale As Boolean = True

    Public Sub New()
        ' Set before InitializeComponent so the property is never Nothing; TabChanged and
        ' LoadActiveArea return early while it is empty.
        ConnectionString = String.Empty
        InitializeComponent()
    End Sub

    Private ReadOnly Property CurrentUser As Long
        Get
            Return MedicalClinicalSql.UserNo()
        End Get
    End Property

    Private Function IsLive() As Boolean
        ' A form counts as live only while it is not disposed, not disposing and not yet closed,
        ' because closing cancels the lifetime token.
        Return Not IsDisposed AndAlso Not Disposing AndAlso Not lifetime.IsCancellationRequested
    End Function

    '  ■ طبقة الصلاحية الأولى عند المصدر.
    Private Sub ApplyPermissions()
        ' Every listed editing control follows the single canConfigure flag, and the code grid's
        ' editability follows the same flag. Without that permission the tabs can still be viewed,
        ' but nothing can be changed.
        For Each c As Control In New Control() {BtnSaveConnection, BtnFirewall, BtnAddCode, BtnSaveCodes, BtnDeleteCode,
                                  BtnAddField, BtnCreateField, BtnAutoMap, BtnAddInstrument, BtnNewInstrument,
                                  NewDeviceName, NewDeviceModel, NewDeviceSerial}
            c.Enabled = canConfigure
        Next
        CodeView.OptionsBehavior.Editable = canConfigure
    End Sub

    Private Sub CenterClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only closes started by the user are checked; other close reasons, such as application
        ' shutdown, pass through without a prompt.
        If e.CloseReason <> CloseReason.UserClosing Then Return
        ' A save still in flight (writes > 0) or a running reprocess cancels the close and shows a
        ' status message instead of a dialog.
        If writes > 0 OrElse reprocessing Then
            e.Cancel = True
            SetStatus("انتظر حتى ينتهي الحفظ أو إعادة المعالجة الجارية ثم أغلق الشاشة.", True)
            Return
        End If
        If HasPendingCodeEdits() Then
            ' The second button (No) is the default, so pressing Enter keeps the form open with
            ' the unsaved code edits.
            If XtraMessageBox.Show(Me, "تعديلات الأكواد لم تُحفظ. إغلاق الشاشة بدون حفظها؟",
                "أكواد الجهاز", MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then e.Cancel = True
        End If
    End Sub

    Private Sub CenterClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' The notification event is shared, so it would keep calling this closed form unless the
        ' handler is removed here.
        RemoveHandler LabDeviceNotifications.ResultReceived, AddressOf DeviceResultReceived
        RefreshTimer.Stop()
        DetailTimer.Stop()
        StatusTimer.Stop()
        SaveLayout()
        ' The token is cancelled last, after the timers stop and the layout is saved, so any
        ' callback still queued sees IsLive as False.
        lifetime.Cancel()
    End Sub

    Private Sub CenterKeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F5 Then
            e.Handled = True
            BtnRefresh.PerformClick()
        ElseIf e.Control AndAlso e.KeyCode = Keys.S Then
            e.Handled = True
            e.SuppressKeyPress = True
            ' Ctrl+S saves only on the connection or codes tab, and only when that save button is
            ' enabled, so it follows the same permission gate as the mouse.
            If Tabs.SelectedTabPage Is ConnectionPage AndAlso BtnSaveConnection.Enabled Then
                BtnSaveConnection.PerformClick()
            ElseIf Tabs.SelectedTabPage Is CodePage AndAlso BtnSaveCodes.Enabled Then
                ' Commits the cell being edited and the focused row first, so a value still being
                ' typed is included in the save.
                CodeView.CloseEditor()
                CodeView.UpdateCurrentRow()
                BtnSaveCodes.PerformClick()
            End If
        ElseIf e.KeyCode = Keys.Escape AndAlso Not EscapeBelongsToEditor() Then
            e.Handled = True
            If FieldPanel.Visible Then
                FieldPanel.Visible = False
            ElseIf NewDeviceGroup.Visible Then
                NewDeviceGroup.Visible = False
            Else
                Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks down the chain of active controls to the innermost one, then up its parents. Escape
    ''' belongs to the editor if the code grid is editing or if any of those controls is a popup
    ''' editor with its popup open.
    ''' </summary>
    Private Function EscapeBelongsToEditor() As Boolean
        If CodeView.IsEditing Then Return True
        Dim c As Control = ActiveControl
        While TypeOf c Is ContainerControl AndAlso DirectCast(c, ContainerControl).ActiveControl IsNot Nothing
            c = DirectCast(c, ContainerControl).ActiveControl
        End While
        While c IsNot Nothing
            Dim popup = TryCast(c, PopupBaseEdit)
            If popup IsNot Nothing AndAlso popup.IsPopupOpen Then Return True
            c = c.Parent
        End While
        Return False
    End Function

    ''' <summary>
    ''' This event may be raised off the UI thread, so the refresh is posted with BeginInvoke. The
    ''' InvalidOperationException is ignored for the case where the handle is destroyed between the
    ''' check above and the call.
    ''' </summary>
    Private Sub DeviceResultReceived(sender As Object, e As LabDeviceReceivedEventArgs)
        If IsDisposed OrElse Not IsHandleCreated Then Return
        If e.InstrumentID <> InstrumentID OrElse e.CompanyKey <> companyKey Then Return
        Try
            BeginInvoke(New Action(AddressOf RequestRefresh))
        Catch ex As InvalidOperationException
        End Try
    End Sub

    Private Sub RequestRefresh()
        If Not IsLive() Then Return
        ' Stopping and then restarting the timer debounces: a burst of results causes a single
        ' refresh one interval after the last result.
        RefreshTimer.Stop()
        RefreshTimer.Start()
    End Sub

    Private ReadOnly Property ServiceReceives As Boolean
        Get
            ' True whenever the listener reports a non-empty yield reason.
            Return LabDeviceListener.YieldReason.Length > 0
        End Get
    End Property

    Private Function ServiceLineFor(row As DataRow) As String
        If row Is Nothing Then Return ""
        ' For example, an instrument named "A1" matches the first line starting with "  • A1 — ";
        ' a null row or a name with no matching line gives "".
        Dim tag = "  • " & Convert.ToString(row("InstrumentName"), Globalization.CultureInfo.CurrentCulture) & " — "
        Return If(serviceLines.FirstOrDefault(Function(s) s.StartsWith(tag)), "")
    End Function

    Private Function ServiceMachineText() As String
        ' Falls back to a fixed label when no machine name is stored.
        Return If(serviceMachine.Length > 0, serviceMachine, "الجهاز الرئيسي")
    End Function

    ''' <summary>
    ''' Commits any open cell and the focused row, then checks the table for changes. The commit
    ''' itself modifies the data, so this fits save paths rather than the read-only checks.
    ''' </summary>
    Private Function HasUnsavedCodes() As Boolean
        If codes Is Nothing Then Return False
        CodeView.CloseEditor()
        CodeView.UpdateCurrentRow()
        Return codes.GetChanges() IsNot Nothing
    End Function

    ''' <summary>
    ''' Checks without committing, counting an active editor, a modified focused row, or any row
    ''' that is not Unchanged. Closing the form and deciding whether to reload both rely on it, so
    ''' pending edits are never overwritten.
    ''' </summary>
    Private Function HasPendingCodeEdits() As Boolean
        If codes Is Nothing Then Return False
        If CodeView.IsEditing OrElse CodeView.FocusedRowModified Then Return True
        Return codes.Rows.Cast(Of DataRow)().Any(Function(row) row.RowState <> DataRowState.Unchanged)
    End Function

    Private Shared Function EditorId(editor As LookUpEdit) As Long
        Dim value As Long
        If editor.EditValue Is Nothing OrElse Convert.IsDBNull(editor.EditValue) OrElse
            Not Long.TryParse(Convert.ToString(editor.EditValue, Globalization.CultureInfo.InvariantCulture), value) Then Return 0
        Return value
    End Function

    Private Shared Function FocusedId(view As GridView) As Long
        Dim row As DataRow = view.GetFocusedDataRow()
        ' Returns 0 when nothing is focused, when the view's table has no IDNumber column, or when
        ' the ID is null.
        If row Is Nothing OrElse Not row.Table.Columns.Contains("IDNumber") OrElse row.IsNull("IDNumber") Then Return 0
        Return Convert.ToInt64(row("IDNumber"), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Refocuses the row whose IDNumber equals id by scanning the view's data rows in order; if no
    ''' row matches, focus stays where it is. A top of 0 or less leaves the scroll position
    ''' untouched.
    ''' </summary>
    Private Shared Sub RestoreFocus(view As GridView, id As Long, top As Integer)
        If id > 0 Then
            For i As Integer = 0 To view.DataRowCount - 1
                Dim row As DataRow = view.GetDataRow(i)
                If row IsNot Nothing AndAlso Not row.IsNull("IDNumber") AndAlso
                    Convert.ToInt64(row("IDNumber"), Globalization.CultureInfo.InvariantCulture) = id Then
                    view.FocusedRowHandle = i
                    Exit For
                End If
            Next
        End If
        If top > 0 Then view.TopRowIndex = top
    End Sub

    Private Shared Sub ShowLoading(view As GridView, grid As GridControl)
        ' The loading panel is shown only for a grid that has a handle and is visible, so grids on
        ' hidden tabs are not touched.
        If grid.IsHandleCreated AndAlso grid.Visible Then view.ShowLoadingPanel()
    End Sub

    Private Sub InstrumentChanged(sender As Object, e As EventArgs) Handles InstrumentSelector.EditValueChanged
        ' BindInstruments sets loading, so setting EditValue there does not run a second
        ' selection.
        If loading Then Return
        InstrumentID = EditorId(InstrumentSelector)
        InstrumentSelected()
    End Sub

    Private Sub BindInstruments(data As DataTable)
        loading = True
        Try
            instruments = data
            InstrumentSelector.Properties.DataSource = data
            Dim selected As Long = InstrumentID
            ' Keeps the current InstrumentID when it is still in the data and otherwise falls back
            ' to the first row. For example, with ID 7 absent and the first row's ID 3, the
            ' selection becomes 3; empty data gives 0 and a cleared editor.
            If data Is Nothing OrElse data.Rows.Count = 0 Then
                selected = 0
            ElseIf selected <= 0 OrElse data.Select("IDNumber=" & selected.ToString(Globalization.CultureInfo.InvariantCulture)).Length = 0 Then
                selected = Convert.ToInt64(data.Rows(0)("IDNumber"), Globalization.CultureInfo.InvariantCulture)
            End If
            InstrumentID = selected
            InstrumentSelector.EditValue = If(selected > 0, CObj(selected), Nothing)
        Finally
            loading = False
        End Try
    End Sub

    Private Sub InstrumentSelected()
        ' The version counters are incremented first, before the grids are cleared, the stale
        ' flags are set and new loads start.
        Threading.Interlocked.Increment(codesVersion)
        Threading.Interlocked.Increment(inboxVersion)
        ' The family must be set before ApplyFamilyPresentation below, which reads it.
        family = FamilyOf(InstrumentRow())
        FieldPanel.Visible = False
        ' The previous instrument's codes and inbox are cleared right away, so its data is never
        ' shown under the new selection while the reload runs.
        BindCodes(Nothing, 0, 0)
        ClearInbox()
        codesStale = True
        inboxStale = True
        LoadConnection()
        ApplyFamilyPresentation()
        UpdateListenerInfo()
        LoadActiveArea()
    End Sub

    ' تحميل تبويب الظاهر فقط، والتالي عند فتحه عبر TabChanged.
    Private Sub LoadActiveArea()
        ' Nothing loads without an instrument or a connection string. A stale codes tab is not
        ' reloaded while edits are pending, so a reload cannot overwrite unsaved mappings; the
        ' inbox reloads only when stale.
        If InstrumentID <= 0 OrElse String.IsNullOrEmpty(ConnectionString) Then Return
        If Tabs.SelectedTabPage Is CodePage Then
            If codesStale AndAlso Not HasPendingCodeEdits() Then LoadCodesAsync(codes IsNot Nothing, True)
        ElseIf Tabs.SelectedTabPage Is InboxPage AndAlso inboxStale Then
            LoadInboxAsync(MessageGrid.DataSource IsNot Nothing)
        End If
    End Sub

    Private Sub TabChanged(sender As Object, e As TabPageChangedEventArgs) Handles Tabs.SelectedPageChanged
        ' Commands and the splitter are applied even while loading, so the toolbar always matches
        ' the tab; only the data loads are skipped.
        ApplyTabCommands(e.Page)
        If e.Page Is InboxPage Then ApplySplitter()
        If loading OrElse String.IsNullOrEmpty(ConnectionString) Then Return
        If e.Page Is ConnectionPage Then UpdateListenerInfo()
        LoadActiveArea()
    End Sub

    ' إظهار أزرار الشريط السفلي بحسب التبويب.
    Private Sub ApplyTabCommands(page As XtraTabPage)
        Dim onConnection = page Is ConnectionPage
        Dim onCodes = page Is CodePage
        Dim onInbox = page Is InboxPage
        ' Layout is suspended while a dozen buttons change visibility so the bar lays out once,
        ' and Finally resumes layout even if an assignment throws.
        Commands.SuspendLayout()
        Try
            For Each b In {BtnSaveConnection, BtnTestPort, BtnFirewall, BtnGuide}
                b.Visible = onConnection
            Next
            For Each b In {BtnSaveCodes, BtnAutoMap, BtnAddCode, BtnAddField, BtnDeleteCode}
                b.Visible = onCodes
            Next
            For Each b In {BtnLinkSpecimen, BtnIgnoreMessage, BtnReprocess}
                b.Visible = onInbox
            Next
        Finally
            Commands.ResumeLayout(True)
        End Try
    End Sub

    Private Sub GuideClicked(sender As Object, e As EventArgs) Handles BtnGuide.Click
        ' Builds the dialog title by swapping the steps-heading wording that
        ' ApplyFamilyPresentation put into GuideGroup for a guide heading, and passes it with the
        ' current guide text.
        Dim title = GuideGroup.Text.Replace("خطوات الضبط على", "دليل ضبط")
        Using guide As New FrmLabDeviceGuide(title, InfoMemo.Text)
            guide.ShowDialog(Me)
        End Using
    End Sub

    Private Function InstrumentRow() As DataRow
        If instruments Is Nothing OrElse InstrumentID <= 0 Then Return Nothing
        Dim rows = instruments.Select("IDNumber=" & InstrumentID.ToString(Globalization.CultureInfo.InvariantCulture))
        ' Returns a row only when exactly one row matches; a missing ID, or duplicate IDs, give
        ' Nothing.
        Return If(rows.Length = 1, rows(0), Nothing)
    End Function

    Private Shared Function FamilyOf(row As DataRow) As String
        If row Is Nothing Then Return ""
        Return LabAnalyzerFamily.OfRow(row)
    End Function

    ''' <summary>
    ''' Driven by the family field. Named families (BS and CL) hide the template selector and show
    ''' the chemistry note, while BC and unknown families keep the template selector. The checks are
    ''' ordered so that CL is tested before the general named case, which leaves BS for that branch.
    ''' </summary>
    Private Sub ApplyFamilyPresentation()
        Dim selected = InstrumentRow() IsNot Nothing
        Dim named = IsNamedFamily(family)
        Dim isCl = family = FamilyCl
        Dim isBc = family = FamilyBc
        FamilyLabel.Text = If(Not selected, "",
            LabAnalyzerFamily.Title(family))
        FamilyLabel.ToolTip = If(isBc,
            "Mindray BC-20/BC-30: سيلا يتصل بالجهاز، وربط تلقائي بقالب CBC.",
            If(isCl,
            "Mindray CL (مناعة، مثل CL-900i): الجهاز يتصل بسيلا، رقم العينة من باركود الملصق فقط، وربط تلقائي بكتالوج المناعة على كل خدمات القسم.",
            If(named,
            "Mindray BS (كيمياء): الجهاز يتصل بسيلا، رقم العينة من باركود الملصق فقط، وربط تلقائي بكل خدمات القسم.",
            "لم تُعرف عائلة الجهاز من الموديل؛ الربط يدوي. اكتب الموديل الصحيح (مثل BC-20 أو BS-240Pro أو CL-900i) أو اختر العائلة.")))
        ' Tinting and the back colour option are both tied to selected; with no instrument the
        ' label is transparent and empty.
        FamilyLabel.Appearance.BackColor = If(selected, FrmLabWorklist.RowTint(VelratoWorkspaceThemeHelper.PrimaryColor),
            Color.Transparent)
        FamilyLabel.Appearance.Options.UseBackColor = selected
        DeviceTemplateSelector.Visible = Not named
        ChemistryNote.Visible = named
        DeviceTemplateLabel.Text = If(named, "طريقة الربط :", "قالب الجهاز :")
        CodeHint.Text = If(named,
            "كل تحليل يصل برقم قناته واسمه. «وحدة مختلفة» تعني أن وحدة الجهاز ليست من وحدات الحقل: القيمة تصل بوحدة الجهاز وتُضاف الوحدة للحقل تلقائيًا. المؤشرات مثل SI تُعطَّل وتظهر مع «إظهار أكواد الإعدادات».",
            If(isBc,
            "أجهزة BC-20/BC-30: اختر «قالب الجهاز» (CBC) ثم «ربط تلقائي»، ويُعرض ملخص قبل الحفظ؛ أو اختر حقل سيلا يدويًا والمعامل 1 عندما لا يوجد تحويل.",
            "كل كود يرسله الجهاز يظهر هنا تلقائيًا. اختر حقل سيلا لكل كود والمعامل 1 عندما لا يوجد تحويل، ثم «حفظ الأكواد»."))
        SampleRuleText.Text = If(named,
            "من باركود ملصق سيلا فقط (خانة Bar Code)؛ رقم ID الذي يرقّمه الجهاز لا يُطابق.",
            If(isBc, "الرقم المطبوع على ملصق سيلا أو باركوده؛ لا تعتمد على ترقيم الجهاز.",
            "الرقم المطبوع على ملصق سيلا أو باركوده؛ لا تعتمد على ترقيم الجهاز."))
        GuideGroup.Text = If(isCl, "خطوات الضبط على CL-900i",
            If(named, "خطوات الضبط على BS-240Pro",
            If(isBc, "خطوات الضبط على BC-20 / BC-30", "خطوات الضبط على الجهاز")))
        InfoMemo.Text = GuideText(family)
    End Sub

    ''' <summary>
    ''' Shared and friend, so the guide text can be built without an open form. The family-specific
    ''' steps come first, then two closing notes that every family gets, including the unknown case.
    ''' </summary>
    Friend Shared Function GuideText(deviceFamily As String) As String
        Dim text As New Text.StringBuilder()
        Select Case deviceFamily
            Case FamilyCl
                text.AppendLine("الجهاز يتصل بسيلا (مناعة Mindray CL-900i):")
                text.AppendLine("1) هنا في «طريقة الاتصال»:")
                text.AppendLine("   • «الجهاز يتصل بسيلا»، ومنفذ استقبال مختلف عن بقية الأجهزة (مثل 5102).")
                text.AppendLine("   • كمبيوتر الاستقبال: الكمبيوتر الذي يبقى سيلا مفتوحًا عليه.")
                text.AppendLine("   • الاستقبال مفعّل، ثم «حفظ الاتصال» و«جدار الحماية».")
                text.AppendLine("2) كمبيوتر الجهاز على شبكة المختبر بعنوان ثابت؛ جرّب منه ping لعنوان كمبيوتر الاستقبال.")
                text.AppendLine("3) على الجهاز افتح Setup ثم LIS واضبط:")
                text.AppendLine("   • البروتوكول: HL7 (لا ASTM).")
                text.AppendLine("   • IP: عنوان كمبيوتر الاستقبال، وPort: المنفذ نفسه.")
                text.AppendLine("   • Auto Connect to LIS مفعّل، وإرسال النتائج تلقائيًا بعد اعتمادها على الجهاز.")
                text.AppendLine("4) لكل تحليل رقم قناة (Channel ID) ثابت؛ افصل الاتصال بـLIS قبل تعديله، ولا تُعِد رقمًا لتحليل آخر.")
                text.AppendLine("5) العمل اليومي: امسح ملصق سيلا في خانة Barcode. رقم العينة الذي يرقّمه الجهاز لا يُطابق.")
                text.AppendLine("6) بعد أول عينة: افتح «الرسائل الواردة» وراجع النص الخام (رقم الباركود في OBR-2 والوحدات)، ثم «أكواد الجهاز» و«ربط تلقائي»، ثم «إعادة معالجة».")
                text.AppendLine("7) أضف المدى المرجعي بوحدة الجهاز للحقول الجديدة؛ التحاليل النوعية (HBsAg، HCV، HIV) تأخذ قيمة الجهاز (COI) في حقل رقمي، والنتيجة النوعية يكتبها الفني.")
                text.AppendLine("إن ظهر على الجهاز C06004 فلم يتصل بسيلا (العنوان أو المنفذ أو الجدار)، وC06005 لم يصله رد صالح؛ راجع «الحالة الآن» والنص الخام.")
            Case FamilyBs
                text.AppendLine("الجهاز يتصل بسيلا (كيمياء Mindray BS-240Pro):")
                text.AppendLine("1) هنا في «طريقة الاتصال»:")
                text.AppendLine("   • «الجهاز يتصل بسيلا»، ومنفذ الاستقبال مثل 5101.")
                text.AppendLine("   • كمبيوتر الاستقبال: الكمبيوتر الذي يبقى سيلا مفتوحًا عليه.")
                text.AppendLine("   • الاستقبال مفعّل، ثم «حفظ الاتصال» و«جدار الحماية».")
                text.AppendLine("2) كمبيوتر الجهاز على شبكة المختبر بعنوان ثابت؛ جرّب منه ping لعنوان كمبيوتر الاستقبال.")
                text.AppendLine("3) على الجهاز افتح Utility ثم System Setup ثم LIS واضبط:")
                text.AppendLine("   • البروتوكول: HL7 (لا ASTM).")
                text.AppendLine("   • Host: عنوان كمبيوتر الاستقبال (في «الحالة الآن»).")
                text.AppendLine("   • Port: المنفذ نفسه.")
                text.AppendLine("   • الاتجاه: Unidirectional، والإرسال فوري بعد النتيجة.")
                text.AppendLine("   • Auto Connect مفعّل.")
                text.AppendLine("4) لكل تحليل يُرسل رقم قناة (Channel ID) ثابت؛ لا تُعِد استعمال رقم لتحليل آخر.")
                text.AppendLine("5) العمل اليومي: امسح ملصق سيلا في خانة Bar Code. خانة ID يرقّمها الجهاز ولا تُستعمل للمطابقة.")
                text.AppendLine("6) بعد أول عينة: «أكواد الجهاز» ثم «ربط تلقائي» وراجع الملخص، ثم «إعادة معالجة» في الوارد، ثم افتح الطلب واحفظ.")
                text.AppendLine("7) أضف المدى المرجعي بوحدة الجهاز للحقول التي يذكرها الملخص قبل التشغيل الفعلي.")
                text.AppendLine("إن ظهر على الجهاز الخطأ C06005 فلم يصله رد سيلا؛ راجع «الحالة الآن» والنص الخام للرسالة.")
            Case FamilyBc
                text.AppendLine("سيلا يتصل بالجهاز (صورة الدم Mindray BC-20 / BC-30):")
                text.AppendLine("1) هنا: «سيلا يتصل بالجهاز»، عنوان الجهاز كما في شاشته، والمنفذ 5100، ثم «حفظ الاتصال» و«فحص الاتصال بالجهاز».")
                text.AppendLine("2) على الجهاز في إعداد الاتصال:")
                text.AppendLine("   • Communication: Network port comm.")
                text.AppendLine("   • IP ثابت في شبكة هذا الكمبيوتر، وGateway هو الراوتر.")
                text.AppendLine("   • Comm Protocol: HL7.")
                text.AppendLine("   • ACK مفعّل، وAuto Communication مفعّل، وAuto Fetch ملغى (سيلا لا ينزّل قوائم عمل).")
                text.AppendLine("3) رقم العينة: اكتب على الجهاز رقم الأنبوب الكبير على ملصق سيلا (مثل 326.1: رقم الطلب ونقطة وترتيب الأنبوب) أو امسح باركوده، ولا تعتمد على ترقيم الجهاز.")
                text.AppendLine("4) بعد أول عينة: «أكواد الجهاز» ثم اختر «قالب الجهاز» (CBC) ثم «ربط تلقائي»، ثم «إعادة معالجة» في الوارد.")
            Case Else
                text.AppendLine("كيف تختار طريقة الاتصال؟ افتح إعداد LIS / Communication على الجهاز:")
                text.AppendLine("  - فيه خانة لعنوان كمبيوتر المختبر (Host / LIS / Server IP) ⇒ «الجهاز يتصل بسيلا»: اكتب فيها عنوان كمبيوتر الاستقبال ومنفذ الاستقبال.")
                text.AppendLine("  - فيه عنوان الجهاز فقط (مثل Mindray BC-20/BC-30) ⇒ «سيلا يتصل بالجهاز»: اكتب هنا عنوان الجهاز ومنفذه 5100.")
                text.AppendLine("اكتب الموديل الصحيح للجهاز (مثل BC-20 أو BS-240Pro أو CL-900i) أو اختر «عائلة الجهاز» لتظهر خطواته هنا ويعمل الربط التلقائي.")
        End Select
        text.AppendLine()
        text.AppendLine("رقم الأنبوب بالنقطة (326.1) يطابق أنبوبه حرفيًا؛ والأنابيب القديمة: الرقم اليومي وحده (12) يطابق عينة اليوم فقط (وعينة الأمس قبل السادسة صباحًا)، والرقم الكامل أو الباركود يطابق يومه؛ غير ذلك يذهب إلى «الرسائل الواردة» للربط اليدوي.")
        ' The final line uses Append, so the returned text ends without a trailing newline.
        text.Append("القيم التي يرسلها الجهاز لا تُحفظ تلقائيًا؛ تظهر لمدخل النتائج في شاشة الطلب ليراجعها ويحفظها.")
        Return text.ToString()
    End Function

End Class
