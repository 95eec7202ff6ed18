' Gives a live, filterable view of sync requests, devices, branches, audit and worker state. Load
' creates the sync service from the module connection string and the current user number, fills
' the filter choices, hides management commands and starts RefreshTimer. Filter edits do not
' reload directly: they restart FilterTimer, and CurrentFilter turns the selected indexes into a
' SilaWebSyncFilter through parallel key lists. Bind takes a snapshot, stores it and sets
' management visibility. It then shows either a schema or permission message, or fills every grid
' and builds a status line.
Option Strict On
Option Explicit On

Imports DevExpress.XtraEditors
Imports ZaldaTor.Core

''' <summary>مركز المزامنة عند الطلب (v3.7): عرض حي لكل ما يدور في الطبقة — تصفية وبحث وتحديث ذكي وتفاصيل واضحة.</summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmSilaSyncCenter
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>ترتيب خيارات الحالة: السطر 0 = «الكل».</summary>
    Private Shared ReadOnly StateKeys() As String = {"", "failed", "pending", "awaiting_approval", "done", "cancelled"}

    ''' <summary>نافذة الفترة بالساعات (0 = بلا تحديد).</summary>
    Private Shared ReadOnly PeriodHours() As Integer = {24, 24 * 7, 24 * 30, 0}

    ''' <summary>
    ''' Kind codes from the service; KindFilter item i+1 maps to _kindKeys(i+1), because item 0 is
    ''' the "all kinds" entry.
    ''' </summary>
    Private Shared ReadOnly FilterKinds() As String = SilaWebSyncCenterService.AllKinds

    Private _service As SilaWebSyncCenterService
    Private _busy As Boolean
    Private _snapshot As SilaWebSyncSnapshot
    Private _canManage As Boolean
    ''' <summary>
    ''' True while PrepareFilters fills the lists, so Filter_Changed ignores the selection changes
    ''' made by code and FilterTimer is not started.
    ''' </summary>
    Private _bindingFilters As Boolean

    ''' <summary>
    ''' Parallel to UserFilter items; index 0 holds -1, which CurrentFilter treats as all users.
    ''' </summary>
    Private ReadOnly _userKeys As New List(Of Long)

    ''' <summary>
    ''' Parallel to KindFilter items; index 0 holds "" for all kinds.
    ''' </summary>
    Private ReadOnly _kindKeys As New List(Of String)

    Private _preselectDone As Boolean

    Private _branchStatus As DataTable

    ''' <summary>مقبس اختباري لجدول الحالة الفعلية للأفرع (v3.7).</summary>
    Friend Shared TestBranchStatus As Func(Of DataTable)

    Private _batchRunning As Boolean

    Private ReadOnly _batchReasons As New Dictionary(Of Guid, String)()

    Friend Shared TestApproveRequest As Func(Of String, Long, Guid, SilaWebRequests.SilaWebBatchApproveResult)

    Friend Shared TestAskBatch As Func(Of String, Boolean)

    Friend Shared TestAskDevice As Func(Of String, Boolean)

    Friend Shared TestOpenCompare As Action(Of Guid)

    Friend Shared TestPickFile As Func(Of String)

    Private _importing As Boolean

    Private Const BatchQuestionGroups As Integer = 4

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' طلب يُظلَّل ويُختار تلقائياً عند فتح المركز من نتيجة إرسال تعني أن الوثيقة
    ''' موجودة في قائمة الانتظار (مرفوضة تنتظر إصلاحاً أو معلّقة باعتمادها).
    ''' </summary>
    Public Property PreselectRequestID As Guid = Guid.Empty

    Friend ReadOnly Property LastBindMilliseconds As Long
        Get
            Return _lastBindMs
        End Get
    End Property

    Private Sub FrmSilaSyncCenter_Load(sender As Object, e As EventArgs) _
        Handles MyBase.Load
        ' If construction fails, the error text goes to the status label and _service stays unset,
        ' but loading still goes on to prepare the filters and start the timer.
        Try
            _service = New SilaWebSyncCenterService(
                TelvaBexModule.OBJ.SQLconn.ConnectionString, VelratoWorkspaceAuthorizationService.CurrentUserNumber())
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex,
                "FrmSilaSyncCenter.FrmSilaSyncCenter_Load", "تعذر تجهيز مركز المزامنة: " & ex.Message)
        End Try
        PrepareFilters()
        ' Management commands stay hidden until a snapshot reports CanManage.
        ApplyManageVisibility(False)
        UpdateCommands()
        RefreshTimer.Start()
    End Sub

    ''' <summary>تهيئة خيارات التصفية والإعدادات الافتراضية (v3.7).</summary>
    Private Sub PrepareFilters()
        ' Finally resets the flag even if filling the lists throws, so later user changes still
        ' reach the timer.
        _bindingFilters = True
        Try
            StateFilter.SelectedIndex = 0
            ' Index 1 of PeriodHours is 168 hours, so the default window is the last week.
            PeriodFilter.SelectedIndex = 1

            KindFilter.Properties.Items.Clear()
            KindFilter.Properties.Items.Add("كل الأنواع")
            _kindKeys.Clear()
            _kindKeys.Add("")
            For Each kind As String In FilterKinds
                KindFilter.Properties.Items.Add(SilaWebRequests.KindLabel(kind))
                _kindKeys.Add(kind)
            Next
            KindFilter.SelectedIndex = 0

            UserFilter.Properties.Items.Clear()
            UserFilter.Properties.Items.Add("كل المستخدمين")
            _userKeys.Clear()
            ' Only the "all" entry exists here; the users list is rebuilt from snapshot data in
            ' Bind.
            _userKeys.Add(-1)
            UserFilter.SelectedIndex = 0
        Finally
            _bindingFilters = False
        End Try
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' F5 acts as a click on the refresh button, and returning True stops further key
        ' processing.
        If keyData = Keys.F5 Then
            RefreshButton.PerformClick()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Function CurrentFilter() As SilaWebSyncFilter
        Dim filter As New SilaWebSyncFilter()
        ' Clamps the index: -1 (nothing selected) becomes 0, which is "" (all states), and an
        ' index past the array reads "cancelled".
        Dim stateIndex As Integer = Math.Max(0, StateFilter.SelectedIndex)
        filter.State = StateKeys(Math.Min(stateIndex, StateKeys.Length - 1))
        Dim userIndex As Integer = UserFilter.SelectedIndex
        ' Index 0, -1 or an index beyond the key list gives -1; for example, index 3 with five
        ' keys gives _userKeys(3).
        filter.UserNo = If(userIndex > 0 AndAlso userIndex < _userKeys.Count, _userKeys(userIndex), -1L)
        Dim kindIndex As Integer = KindFilter.SelectedIndex
        filter.Kind = If(kindIndex > 0 AndAlso kindIndex < _kindKeys.Count, _kindKeys(kindIndex), "")
        ' Convert.ToString returns an empty string for Nothing, so Trim does not fail on an empty
        ' editor.
        filter.Device = Convert.ToString(DeviceFilter.EditValue).Trim()
        ' Example: index 2 gives 720 hours, so FromUtc is 30 days before now; index 3 gives 0, and
        ' FromUtc is left unset.
        Dim hours As Integer = PeriodHours(Math.Max(0, Math.Min(PeriodHours.Length - 1,
                                                                PeriodFilter.SelectedIndex)))
        If hours > 0 Then
            filter.FromUtc = DateTime.UtcNow.AddHours(-hours)
        End If
        filter.Search = Convert.ToString(SearchFilter.EditValue).Trim()
        Return filter
    End Function

    Private Sub Filter_Changed(sender As Object, e As EventArgs) _
        Handles StateFilter.SelectedIndexChanged, UserFilter.SelectedIndexChanged,
                KindFilter.SelectedIndexChanged, DeviceFilter.EditValueChanged,
                PeriodFilter.SelectedIndexChanged, SearchFilter.EditValueChanged
        If _bindingFilters Then Return
        FilterTimer.Stop()
        FilterTimer.Start()
    End Sub

    Private _lastBindMs As Long

    Friend Sub Bind(data As SilaWebSyncSnapshot)
        Dim bindTimer = Stopwatch.StartNew()
        _snapshot = data
        ' A Nothing snapshot clears _snapshot but leaves the screen, the status and the commands
        ' unchanged.
        If data Is Nothing Then Return
        _canManage = data.CanManage
        ApplyManageVisibility(data.CanManage)
        ' The schema message is checked before the permission check; in both cases the grids keep
        ' their previous rows.
        If data.SchemaMessage <> "" Then
            StatusLabel.Text = data.SchemaMessage
            UpdateCommands()
            Return
        End If
        If Not data.CanView Then
            StatusLabel.Text = "لا تملك صلاحية «مركز المزامنة»."
            UpdateCommands()
            Return
        End If
        BindUsers(data.Users)
        BindGrid(RequestsGrid, RequestsView, data.Requests)
        BindAwaiting(data.Awaiting)
        BindGrid(DevicesGrid, DevicesView, data.Devices)
        ' The branches grid is fed from the _branchStatus field rather than from the snapshot.
        BindBranches(_branchStatus)
        BindGrid(AuditGrid, AuditView, data.Audit)
        BindWorker(data.Worker)
        ' Runs after the request grids are bound, so the preselected request's row can be found.
        ApplyPreselect()
        Dim listed As Integer = If(data.Requests Is Nothing, 0, data.Requests.Rows.Count)
        Dim failedToday As Integer = WorkerNumber(data.Worker, "FailedToday")
        Dim awaiting As Integer = WorkerNumber(data.Worker, "AwaitingCount")
        Dim pending As Integer = WorkerNumber(data.Worker, "PendingCount")
        ' The read time is the snapshot's own ElapsedMs plus the local binding time; it is also
        ' exposed through LastBindMilliseconds.
        _lastBindMs = data.ElapsedMs + bindTimer.ElapsedMilliseconds
        ' When 2000 or more requests are listed, a hint says that only the newest are shown.
        StatusLabel.Text = "آخر تحديث " & data.CapturedLocal.ToString("HH:mm:ss") &
            " · الطلبات المعروضة: " & listed.ToString() &
            If(listed >= 2000, " (الأحدث فقط؛ ضيّق التصفية)", "") &
            " · بانتظار المعالجة: " & pending.ToString() &
            " · فشل خلال يوم: " & failedToday.ToString() &
            " · بانتظار الاعتماد: " & awaiting.ToString() &
            " · القراءة: " & _lastBindMs.ToString() & " ms"
        UpdateCommands()
    End Sub
End Class
