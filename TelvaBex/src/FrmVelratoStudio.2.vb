' Turns a catalog JObject into the studio's list of report sources and shows or hides the AI,
' share, templates and WhatsApp commands from its capability flags. SetBusy and
' RefreshCommandState enable commands from the busy flag and from whether a definition, a run and
' a context exist. FriendlyError turns any exception into a short Arabic message for the user. The
' New Report button clears the conversation and builds a fresh brain from the stored factory.
' Closing the form cancels the lifetime token and saves the splitter position in the registry
' unless the studio is hostless.
Imports System.Threading
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraSpreadsheet
Imports Microsoft.Win32
Imports Npgsql
Imports NpgsqlTypes
Imports Newtonsoft.Json.Linq

Partial Public Class FrmSilaStudio
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Cancelled when the form starts closing.
    ''' </summary>
    Private ReadOnly lifetime As CancellationTokenSource = New CancellationTokenSource
    ''' <summary>
    ''' Rebuilt by ApplyCatalog; each entry's source_kind is "catalog" for ready reports or
    ''' "semantic" for datasets.
    ''' </summary>
    Private ReadOnly sources As New List(Of JObject)
    Private ReadOnly history As New List(Of JObject)
    Private pendingQuestion As String = ""
    Private ReadOnly reports As New List(Of JObject)
    Private ReadOnly librarySources As New List(Of String)
    Private favoritePayload As String = ""
    Private periodFromKey As String = ""
    Private periodToKey As String = ""
    Private ReadOnly parameterLabels As New Dictionary(Of String, String)(StringComparer.Ordinal)

    ''' <summary>
    ''' loading stays true while the designer controls are built, and the Finally block resets it
    ''' even if InitializeComponent throws. The factory is kept so that NewReportClicked can replace
    ''' the brain later.
    ''' </summary>
    Private Sub New(ByVal factory As Func(Of ISilaStudioBrain), ByVal withoutHost As Boolean)
        loading = True
        Try
            InitializeComponent()
        Finally
            loading = False
        End Try
        brainFactory = factory
        brain = factory()
        hostless = withoutHost
        InitializeConversation()
        InitializeParameters()
    End Sub

    ''' <summary>The main form's studio: the analyst brain, hosted by the program.</summary>
    Public Sub New()
        ' Passes withoutHost False, so RememberSplitter persists the splitter position for this
        ' studio.
        Me.New(Function() New SilaStudioAnalystBrain(), False)
    End Sub

    Private Sub ApplyCatalog(ByVal catalog As JObject)
        ' A missing or non-object capabilities value becomes an empty object, so every
        ' CapabilityFlag lookup then returns False.
        capabilities = If(TryCast(catalog("capabilities"), JObject), New JObject)
        Dim free As JObject = TryCast(catalog("free_query"), JObject)
        ' True only when free_query is an object whose "available" is true; a missing or null
        ' value counts as False.
        freeQueryAvailable = free IsNot Nothing AndAlso free.Value(Of Boolean?)("available").GetValueOrDefault
        If context IsNot Nothing Then
            Try
                ' WhatsApp needs both the form access and the report permission, and any exception
                ' from these checks turns it off. When context is Nothing, the previous value is
                ' kept.
                whatsAppAllowed = GlobalVariables.FormAccess("الواتساب", False) AndAlso context.ReportAllowed("BarWhatsApp")
            Catch
                whatsAppAllowed = False
            End Try
        End If
        ' Cleared first, so applying a catalog again replaces the entries instead of adding
        ' duplicates.
        sources.Clear()
        For Each one In If(TryCast(catalog("reports"), JArray), New JArray).OfType(Of JObject)()
            Dim info = VelratoReportStudioCatalog.Metadata(one)
            Dim note = TryCast(one("notes"), JArray)
            ' The first note becomes the entry's note, with a fixed Arabic sentence used when
            ' there are no notes. raw_params is a deep clone, so later edits to it leave the
            ' catalog untouched.
            sources.Add(New JObject({
                New JProperty("dataset_id", info.DatasetId),
                New JProperty("source_kind", "catalog"),
                New JProperty("title", info.Title),
                New JProperty("dimensions", FieldsJson(info.Dimensions)),
                New JProperty("measures", FieldsJson(info.Measures)),
                New JProperty("params", FieldsJson(info.Params)),
                New JProperty("raw_params", If(TryCast(one("params"), JArray), New JArray).DeepClone),
                New JProperty("group", GroupCaption(If(CStr(one("group")), ""))),
                New JProperty("note", If(note Is Nothing OrElse note.Count = 0, "تقرير سيلا كما يظهر في شاشته الأصلية.", CStr(note(0))))}))
        Next
        For Each one In If(TryCast(catalog("datasets"), JArray), New JArray).OfType(Of JObject)()
            ' Datasets whose "implemented" flag is missing or false are skipped.
            If Not one.Value(Of Boolean?)("implemented").GetValueOrDefault Then Continue For
            ' Cloned before source_kind, group and note are overwritten, so the catalog's dataset
            ' object is not modified.
            Dim semantic = CType(one.DeepClone, JObject)
            semantic("source_kind") = "semantic"
            semantic("group") = "مصادر البيانات"
            semantic("note") = If(CStr(one("description")), "")
            sources.Add(semantic)
        Next
        ' Runs after sources is rebuilt, so the capability state and the ready-report list are
        ' applied to the new catalog.
        ApplyCapabilities()
        BindReadyReports()
    End Sub

    Private Shared Function FieldsJson(ByVal values As IEnumerable(Of SilaReportFieldMetadata)) As JArray
        Return New JArray(values.Select(Function([field]) New JObject({
            New JProperty("key", [field].Key),
            New JProperty("caption", [field].Caption),
            New JProperty("type", [field].Type)})))
    End Function

    Private Shared Function GroupCaption(ByVal key As String) As String
        ' Trims and lower-cases the key, so " Stock " maps to the inventory caption. Unknown keys,
        ' including the empty string ApplyCatalog passes for a missing group, get the generic
        ' caption.
        Select Case key.Trim.ToLowerInvariant
            Case "accounting", "accounts", "finance" : Return "تقارير الحسابات"
            Case "sales" : Return "تقارير المبيعات"
            Case "purchases", "purchase" : Return "تقارير المشتريات"
            Case "inventory", "stock" : Return "تقارير المخزون"
            Case "cash", "treasury", "receipts" : Return "تقارير الخزينة"
            Case Else : Return "تقارير سيلا"
        End Select
    End Function

    Private Sub ApplyCapabilities()
        Dim generate As Boolean = GenerateAllowed()
        PromptPanel.Visible = generate
        SuggestionsPanel.Visible = generate
        ' With generation off, the reason is shown and the prompt and suggestion panels are
        ' hidden.
        AiReasonLabel.Text = If(generate, "", AiReasonText() & " التقارير الجاهزة والمحفوظة تعمل كما هي.")
        AiReasonLabel.Visible = Not generate
        ShareButton.Visible = CapabilityFlag("share")
        TemplatesButton.Visible = CapabilityFlag("templates")
        WhatsAppButton.Visible = whatsAppAllowed
        RefreshCommandState()
    End Sub

    Private Function CapabilityFlag(ByVal name As String) As Boolean
        ' True only for a real JSON boolean true; a string "true" or the number 1 gives False.
        Return capabilities IsNot Nothing AndAlso capabilities(name) IsNot Nothing AndAlso
               capabilities(name).Type = JTokenType.Boolean AndAlso CBool(capabilities(name))
    End Function

    Private Function GenerateAllowed() As Boolean
        Return CapabilityFlag("generate")
    End Function

    Private Function LoadFailureText() As String
        Return "لم يكتمل تجهيز الاستوديو الآن. " & If(loadFailure Is Nothing, "", FriendlyError(loadFailure) & " ") & "اكتب طلبك وسأعيد التجهيز تلقائيًا."
    End Function

    Private Function AiReasonText() As String
        ' When capabilities is Nothing, the null-conditional call yields Nothing and the default
        ' message is used.
        Dim reason As String = capabilities?.Value(Of String)("ai_reason")
        If Not String.IsNullOrWhiteSpace(reason) Then Return reason.Trim
        Return "الإنشاء بالذكاء غير متاح الآن."
    End Function

    Private Sub SetBusy(ByVal value As Boolean)
        busy = value
        ' Stop is shown only while busy and when a cancellation source exists for the current
        ' request.
        StopButton.Visible = value AndAlso requestCancel IsNot Nothing
        SendButton.Enabled = Not value
        SuggestionsPanel.Enabled = Not value
        ChoicesPanel.Enabled = Not value
        ParametersGroup.Enabled = Not value
        DeliveryGroup.Enabled = Not value
        LibraryCommands.Enabled = Not value
        LibraryOptions.Enabled = Not value
        Cursor = If(value, Cursors.AppStarting, Cursors.Default)
        RefreshCommandState()
    End Sub

    Private Sub RefreshCommandState()
        ' PDF, Excel and WhatsApp need both a run and a definition, but Save needs only the
        ' definition; every command that touches output also needs a context.
        Dim ready As Boolean = currentRun IsNot Nothing AndAlso currentDefinition IsNot Nothing
        NewReportButton.Enabled = Not busy
        RunButton.Enabled = Not busy
        TemplatesButton.Enabled = Not busy
        SaveButton.Enabled = Not busy AndAlso currentDefinition IsNot Nothing AndAlso context IsNot Nothing
        PdfButton.Enabled = Not busy AndAlso ready AndAlso context IsNot Nothing
        ExcelButton.Enabled = Not busy AndAlso ready AndAlso context IsNot Nothing
        WhatsAppButton.Enabled = Not busy AndAlso ready AndAlso context IsNot Nothing
        RefreshLibraryButtons()
    End Sub

    Friend Sub Status(text As String)
        ' Ignores calls that arrive after the form is disposed.
        If IsDisposed Then Return
        StatusLabel.Text = If(String.IsNullOrWhiteSpace(text), "", text.Trim)
    End Sub

    Friend Shared Function FriendlyError(ex As Exception) As String
        ' Unwraps a single level of AggregateException before the type checks.
        If TypeOf ex Is AggregateException AndAlso ex.InnerException IsNot Nothing Then ex = ex.InnerException
        If TypeOf ex Is OperationCanceledException Then Return "أُوقف الطلب."
        Dim text As String = If(ex.Message, "").Trim
        ' Listed product terms are removed only for the Latin-word test. For example, a message
        ' that is Arabic apart from "PDF" is shown as is, but "Timeout expired" falls through to
        ' the type-based messages.
        Dim withoutTechnicalTerms As String = Regex.Replace(text, "\b(AI|PDF|Excel|SQL|WhatsApp)\b", "")
        ' A message is shown directly only if it is non-empty, at most 300 characters, and
        ' contains none of the permission, scope or verification phrases.
        If text <> "" AndAlso text.Length <= 300 AndAlso Not Regex.IsMatch(withoutTechnicalTerms, "[A-Za-z_]{2,}") AndAlso
           Not text.Contains("صلاحيتك") AndAlso Not text.Contains("صلاحياتك") AndAlso Not text.Contains("النطاق") AndAlso Not text.Contains("تعذر التحقق") Then
            Return text.Replace(" | ", " ")
        End If
        If TypeOf ex Is UnauthorizedAccessException Then Return "هذا الطلب غير متاح لهذا المستخدم الآن."
        If TypeOf ex Is ArgumentException Then Return "لم يكتمل تجهيز التقرير بهذه الصيغة. جرّب صياغة أخرى أو اختر تقريرًا جاهزًا."
        If TypeOf ex Is InvalidOperationException Then Return "لم يكتمل تجهيز التقرير. أعد المحاولة أو اختر تقريرًا جاهزًا."
        ' Only exceptions that match none of the cases above are sent to diagnostics.
        VelratoFailureDiagnostics.Capture(ex, "VelratoStudio.Work", "", Nothing)
        Return "لم يكتمل الطلب الآن. أعد المحاولة بعد قليل."
    End Function

    Private Sub NewReportClicked(sender As Object, e As EventArgs) Handles NewReportButton.Click
        If busy Then Return
        ' Clears conversation and history and replaces the brain, so no earlier exchange carries
        ' into the new report.
        conversationRows.Rows.Clear()
        history.Clear()
        brain = brainFactory()
        ClearSteps()
        HideChoices()
        ' loading is raised while the prompt text is cleared and is always reset by the Finally
        ' block.
        loading = True
        Try
            PromptBox.Text = ""
        Finally
            loading = False
        End Try
        currentDefinition = Nothing
        currentRun = Nothing
        rendered = Nothing
        reportId = 0
        revision = 0
        RevisionsBox.Properties.Items.Clear()
        ShowEmptyResult()
        ApplySuggestions(Nothing)
        Tabs.SelectedTabPage = ResultPage
        RefreshCommandState()
        Status("بدأنا من جديد. اكتب ما تريد أن تعرفه ثم اضغط Enter.")
        If PromptPanel.Visible AndAlso PromptBox.CanFocus Then PromptBox.Focus()
    End Sub

    Private Sub CloseClicked(sender As Object, e As EventArgs) Handles CloseButton.Click
        Close()
    End Sub

    Private Sub RestoreSplitter()
        Try
            Using key = Registry.CurrentUser.OpenSubKey(SettingKey)
                ' A missing key or value leaves the designer's splitter position.
                If key Is Nothing OrElse key.GetValue(SplitterSetting) Is Nothing Then Return
                Dim value As Integer = CType(key.GetValue(SplitterSetting), Integer)
                ' Example: width 1000 and Panel2 MinSize 200 give a maximum of 788, so a stored
                ' value outside Panel1.MinSize to 788 is ignored; registry errors are swallowed.
                Dim maximum As Integer = MainSplit.Width - MainSplit.Panel2.MinSize - 12
                If value >= MainSplit.Panel1.MinSize AndAlso value <= maximum Then MainSplit.SplitterPosition = value
            End Using
        Catch
        End Try
    End Sub

    Private Sub RememberSplitter()
        ' Hostless studios never write the setting.
        If hostless Then Return
        Try
            Using key = Registry.CurrentUser.CreateSubKey(SettingKey)
                key.SetValue(SplitterSetting, MainSplit.SplitterPosition, RegistryValueKind.DWord)
            End Using
        Catch
        End Try
    End Sub

    Private Sub ClosingStudio(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Cancels the lifetime token first, then saves the splitter position.
        lifetime.Cancel()
        RememberSplitter()
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then components.Dispose()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
