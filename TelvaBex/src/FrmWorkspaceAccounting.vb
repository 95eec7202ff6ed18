' Hosts the accounting workspace module: a ribbon of journal sheet buttons and catalog commands, a
' "my work" view, and an indicators dashboard that is only created when the user may see it. Load
' reads authorization, builds the static commands, then starts BeginReferenceLoad. That load
' fetches the allowed sheets, rebuilds the sheet buttons and sets _workspaceReady. Only after that
' can my-work loads, idle auto-loads and queued dashboard requests run. Dashboard loads share
' version counters and cancellation sources linked to _lifetimeCancellation, so superseded or
' closing-time results are dropped. Requests to open a journal re-check sheet authorization, then
' go out through events or the owner FrmMain.
Imports System.Globalization
Imports System.Threading
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTab

Public Class FrmWorkspaceAccounting
    Inherits XtraForm
    Implements ISilaWorkspaceModuleRoot, ISilaWorkspaceRefreshableModule, ISilaWorkspaceActivatableModule,
               ISilaWorkspaceModuleLifecycle, ISilaWorkspacePersistentViewModule

    ''' <summary>
    ''' Attached to the view tabs in the constructor; it reports which view is visible and raises
    ''' the activation events handled by Shell_IndicatorsActivated and Shell_MyWorkActivated.
    ''' </summary>
    Private WithEvents _shell As New VelratoWorkspaceModuleShell()
    ''' <summary>
    ''' Stays Nothing until EnsureDashboard creates it, which only happens when _canViewDashboard is
    ''' set, so every dashboard use is null-checked.
    ''' </summary>
    Private WithEvents dashboard As UcWorkspaceJournalsDashboard
    ''' <summary>
    ''' Backing field for MyWorkLoads. CancelMyWorkLoad and the document lookup read it directly so
    ''' that cancelling or looking up never creates a coordinator.
    ''' </summary>
    Private _myWorkLoads As SilaWorkspaceMyWorkLoadCoordinator

    Private ReadOnly Property MyWorkLoads As SilaWorkspaceMyWorkLoadCoordinator
        Get
            ' Created on first use, bound to the myWork view.
            If _myWorkLoads Is Nothing Then _myWorkLoads = New SilaWorkspaceMyWorkLoadCoordinator(myWork)
            Return _myWorkLoads
        End Get
    End Property

    Private Sub CancelMyWorkLoad()
        If _myWorkLoads IsNot Nothing Then _myWorkLoads.Cancel()
    End Sub

    Private Sub RefreshMyWorkIfStale()
        ' A my-work load starts only when the workspace is ready, the form is live, the my-work
        ' view is showing, no load is running, the data is stale and this module is the
        ' scheduler's active one.
        If _workspaceReady AndAlso Not _closing AndAlso Not IsDisposed AndAlso Not Disposing AndAlso _shell.IsMyWorkVisibleView AndAlso Not MyWorkLoads.IsLoading AndAlso MyWorkLoads.IsStale AndAlso SilaWorkspaceActiveLoadScheduler.IsActiveModule(SchedulerModuleKey) Then
            BeginMyWorkLoad()
        End If
    End Sub

    Private Function CreateMyWorkKpiContext() As SilaWorkspaceDashboardContext
        ' The KPI period is whatever CurrentWeek returns; its range and PeriodKey are copied as
        ' they are into the context.
        Dim range = VelratoWorkspaceDateRangeHelper.CurrentWeek(Nothing)
        Dim context As New SilaWorkspaceDashboardContext() With {
            .Mode = VelratoWorkspaceDashboardMode.Journals,
            .DocumentType = 11,
            .FromDate = range.FromDate,
            .ToDate = range.ToDate,
            .PeriodKey = range.PeriodKey,
            .PageIndex = 1,
            .CanViewAmounts = CanViewAmounts
        }
        ' Without authorization, DataScope keeps the context's default value.
        If ModuleDefinition IsNot Nothing AndAlso ModuleDefinition.Authorization IsNot Nothing Then
            context.DataScope = ModuleDefinition.Authorization.Scope
        End If
        Return context
    End Function

    Private Sub RefreshMyWorkQuickNew()
        If myWork Is Nothing OrElse myWork.IsDisposed OrElse _closing Then Return
        ' BindQuickNew takes a table with the columns SheetID, DocumentType and Caption.
        Dim dt As New DataTable()
        dt.Columns.Add("SheetID", GetType(Long))
        dt.Columns.Add("DocumentType", GetType(Integer))
        dt.Columns.Add("Caption", GetType(String))
        ' Only enabled, non-hidden sheet buttons that carry a JournalSheetCommand are listed,
        ' sorted by SheetID; buttons for sheets 7 then 3 give rows 3, 7.
        For Each cmd In _generatedSheetButtons.Where(Function(item) item IsNot Nothing AndAlso item.Enabled AndAlso item.Visibility <> BarItemVisibility.Never).Select(Function(item) TryCast(item.Tag, JournalSheetCommand)).Where(Function(candidate) candidate IsNot Nothing).OrderBy(Function(candidate) candidate.SheetID)
            ' A null sheet name leaves the caption as the fixed prefix with nothing after it.
            dt.Rows.Add(CLng(cmd.SheetID), 11, "جديد في دفتر " & (If(cmd.SheetName, String.Empty)).Trim())
        Next
        myWork.BindQuickNew(dt)
    End Sub

    Private Sub ShowMyWorkWithoutBooks()
        If myWork Is Nothing OrElse myWork.IsDisposed Then Return
        ' With no permitted books, the view is emptied of KPIs, documents and quick-new entries,
        ' and an informational notice (error flag False) is shown.
        myWork.HideKpis()
        myWork.BindDocuments(Nothing)
        myWork.BindQuickNew(Nothing)
        myWork.ShowNotice("لا توجد دفاتر قيود أو عمليات حسابات مسموحة لهذا المستخدم.", False)
    End Sub

    Private Sub ShowMyWorkReferenceError(ex As Exception)
        ' Cancellation is not an error here, so it shows nothing; other failures go through
        ' CustomerMessage with a retry hint as fallback text.
        If myWork Is Nothing OrElse myWork.IsDisposed OrElse TypeOf ex Is OperationCanceledException Then Return
        myWork.ShowNotice("تعذر تحميل دفاتر القيود المالية. " + VelratoFailureDiagnostics.CustomerMessage(ex.Message, "أعد المحاولة."), True)
    End Sub

    Private Sub myWork_ReloadRequested() Handles myWork.ReloadRequested
        If _closing OrElse IsDisposed OrElse Disposing Then Return
        ' Before the workspace is ready, a reload restarts the reference load only when the gate
        ' reports NeedsRestart; otherwise the request is dropped. Once ready, it reloads my work.
        If Not _workspaceReady Then
            If _referenceLoadGate.NeedsRestart Then
                myWork.ClearNotice()
                BeginReferenceLoad()
            End If
        Else
            BeginMyWorkLoad()
        End If
    End Sub

    Private Sub myWork_DocumentOpenRequested(documentType As Integer, documentId As Long, sheetId As Long) Handles myWork.DocumentOpenRequested
        ' sheetId must fit in Integer because OpenExistingJournal and the authorization check take
        ' Integer IDs; only document type 11 is handled here.
        If _closing OrElse IsDisposed OrElse Disposing OrElse sheetId <= 0 OrElse sheetId > Integer.MaxValue OrElse documentId <= 0 OrElse documentType <> 11 Then Return
        Dim actualSheetId As Integer = CInt(sheetId)
        Dim sheetName As String = String.Empty
        Dim qaidMaly As Long = 0
        ' The last my-work document table supplies the QaidMalyID and sheet name; if no row
        ' matches, the journal opens with an empty name and QaidMalyID 0.
        Dim table = If(_myWorkLoads Is Nothing, Nothing, _myWorkLoads.LastDocuments)
        If table IsNot Nothing AndAlso table.Columns.Contains("DocumentID") AndAlso table.Columns.Contains("SheetID") Then
            For Each row As DataRow In table.Rows
                ' A row must match both DocumentID and SheetID; the first matching row is used.
                If Not IsDBNull(row("DocumentID")) AndAlso Not IsDBNull(row("SheetID")) AndAlso Convert.ToInt64(row("DocumentID"), CultureInfo.InvariantCulture) = documentId AndAlso Convert.ToInt64(row("SheetID"), CultureInfo.InvariantCulture) = sheetId Then
                    If table.Columns.Contains("QaidMalyID") AndAlso Not IsDBNull(row("QaidMalyID")) Then qaidMaly = Convert.ToInt64(row("QaidMalyID"), CultureInfo.InvariantCulture)
                    If table.Columns.Contains("SheetName") AndAlso Not IsDBNull(row("SheetName")) Then sheetName = Convert.ToString(row("SheetName"), CultureInfo.InvariantCulture).Trim()
                    Exit For
                End If
            Next
        End If
        OpenExistingJournal(actualSheetId, sheetName, documentId, qaidMaly)
    End Sub

    Private Sub myWork_QuickNewRequested(sheetId As Long, documentType As Integer) Handles myWork.QuickNewRequested
        If _closing OrElse IsDisposed OrElse Disposing Then Return
        ' The key is built the same way as in BuildJournalRibbon, e.g. sheet 42 gives
        ' "barWorkspaceJournalSheet42". Quick-new only runs when that ribbon button exists and is
        ' enabled and visible.
        Dim itemKey = "barWorkspaceJournalSheet" & sheetId.ToString(CultureInfo.InvariantCulture)
        Dim item = SilaWorkspaceDynamicRibbonManager.FindGeneratedItemByKey(_generatedSheetButtons, itemKey)
        If item IsNot Nothing AndAlso item.Enabled AndAlso item.Visibility <> BarItemVisibility.Never Then
            ExecuteSheetCommand(TryCast(item.Tag, JournalSheetCommand))
        End If
    End Sub
    ''' <summary>
    ''' One button per allowed sheet. Buttons are reused across reference loads by their key, and
    ''' RemoveStaleItems drops the ones no longer allowed.
    ''' </summary>
    Private ReadOnly _generatedSheetButtons As New List(Of BarButtonItem)()
    ''' <summary>
    ''' Command buttons and groups are rebuilt from nothing on each BuildAdditionalCommands call.
    ''' </summary>
    Private ReadOnly _generatedCommandButtons As New List(Of BarButtonItem)()
    Private ReadOnly _generatedCommandGroups As New List(Of RibbonPageGroup)()
    ''' <summary>
    ''' Refilled by each BuildJournalRibbon, including sheets whose buttons are not built because
    ''' CanOpenJournals is False. The report, the dashboard refresh and my-work journals all require
    ''' it to be non-empty.
    ''' </summary>
    Private ReadOnly _allowedSheetIDs As New List(Of Integer)()
    Private _dashboardProvider As ISilaWorkspaceDashboardProvider
    ''' <summary>
    ''' Root token for all loads. It is cancelled and disposed only in FormClosing; per-load sources
    ''' are linked to it.
    ''' </summary>
    Private _lifetimeCancellation As New CancellationTokenSource()
    Private _analyticsCancellation As CancellationTokenSource
    Private _movementCancellation As CancellationTokenSource
    ''' <summary>
    ''' Each analytics or movement load increments its counter on start; a result whose captured
    ''' version no longer equals the counter is discarded.
    ''' </summary>
    Private _analyticsVersion As Integer
    Private _movementVersion As Integer
    ''' <summary>
    ''' Bumped by each RefreshDashboardAsync and by LifecycleCancelPendingLoads, so an in-flight
    ''' refresh sees it is stale before its movement stage.
    ''' </summary>
    Private _refreshVersion As Long
    ''' <summary>
    ''' Counts running analytics and movement loads; the dashboard loading indicator stays on until
    ''' it returns to zero.
    ''' </summary>
    Private _pendingLoads As Integer
    ''' <summary>
    ''' Set only after a reference load ends with at least one visible ribbon page; cleared again
    ''' when the form closes.
    ''' </summary>
    Private _workspaceReady As Boolean
    Private ReadOnly _deferredLoadCoordinator As New VelratoWorkspaceDeferredLoadCoordinator()
    Private ReadOnly _referenceLoadGate As New VelratoWorkspaceReferenceLoadGate()
    Private ReadOnly _dynamicRibbonManager As New SilaWorkspaceDynamicRibbonManager()
    Private _closing As Boolean
    Private ReadOnly _autoLoadEligibility As New SilaWorkspaceAutoLoadEligibility()
    ''' <summary>
    ''' The idle auto-load prepares analytics, then the movement page, and shows both together
    ''' through CommitAutoReveal, but only if CanCommitAutoReveal still holds at that point.
    ''' </summary>
    Private ReadOnly _autoReveal As New SilaWorkspaceAutoRevealSequence(Of AutoAnalyticsPayload, VelratoWorkspaceMovementPage)() With {
        .PrepareAnalyticsAsync = AddressOf PrepareAutoAnalyticsAsync,
        .PrepareMovementAsync = AddressOf PrepareAutoMovementAsync,
        .CanCommit = AddressOf CanCommitAutoReveal,
        .CommitReveal = AddressOf CommitAutoReveal
    }
    ''' <summary>
    ''' Replaced in BuildJournalRibbon by the sheets' DocumentTypeName, or by JournalCaption when no
    ''' sheets are returned; used in dashboard bindings and the my-work label.
    ''' </summary>
    Private _journalDocumentCaption As String = "القيود المالية"
    Private _canViewDashboard As Boolean
    Private _authorizationInitialized As Boolean
    ''' <summary>
    ''' The values set by the host before the first authorization pass, so later passes can restore
    ''' permissions that were taken away and then granted again.
    ''' </summary>
    Private _configuredCanViewAmounts As Boolean
    Private _configuredCanOpenReport As Boolean
    Private ReadOnly Property SchedulerModuleKey As String
        Get
            ' Falls back to the type's full name, so the scheduler, cache and gate keys are never
            ' empty.
            If ModuleDefinition IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(ModuleDefinition.Key) Then Return ModuleDefinition.Key
            Return [GetType]().FullName
        End Get
    End Property

    Private NotInheritable Class JournalSheetCommand
        Public Property SheetID As Integer
        Public Property SheetName As String
    End Class

    Private NotInheritable Class AutoAnalyticsPayload
        Public Property Snapshot As VelratoWorkspaceDashboardSnapshot
        Public Property Context As SilaWorkspaceDashboardContext
    End Class
    Public Sub New()
        InitializeComponent()
        ' Registers the my-work and indicators tab pages with the shell; the third slot is left
        ' empty.
        _shell.Attach(viewTabs, pageMyWork, Nothing, pageIndicators)
        ' The default look-and-feel is shared by the whole application, so this handler is removed
        ' in the Disposed handler to release the form.
        AddHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
        ApplyWorkspaceTheme()
    End Sub

    Private Sub WorkspaceThemeChanged(sender As Object, e As EventArgs)
        ApplyWorkspaceTheme()
        ' A theme change can alter ribbon metrics, so the layout is applied again after the
        ' colors.
        ApplyRibbonLayout()
    End Sub

    Private Sub ApplyWorkspaceTheme()
        Dim backgroundColor = VelratoWorkspaceThemeHelper.ControlColor
        Appearance.BackColor = backgroundColor
        Appearance.Options.UseBackColor = True
        BackColor = backgroundColor
        pnlRibbonHost.Appearance.BackColor = backgroundColor
        pnlRibbonHost.Appearance.Options.UseBackColor = True
        pnlRibbonHost.BackColor = backgroundColor
        If dashboard IsNot Nothing Then
            dashboard.Appearance.BackColor = backgroundColor
            dashboard.Appearance.Options.UseBackColor = True
        End If
        pnlRibbonSeparator.BackColor = VelratoWorkspaceThemeHelper.BorderColor
    End Sub

    Private Function EnsureDashboard() As UcWorkspaceJournalsDashboard
        If dashboard IsNot Nothing Then Return dashboard
        ' Once created, the view is returned even while closing; it is only created when dashboard
        ' viewing is authorized and the form is live.
        If _closing OrElse IsDisposed OrElse Disposing OrElse Not _canViewDashboard Then Return Nothing
        Dim view As New UcWorkspaceJournalsDashboard() With {
            .Dock = DockStyle.Fill,
            .Name = "dashboard",
            .RightToLeft = RightToLeft.Yes,
            .TabIndex = 0
        }
        view.Appearance.BackColor = VelratoWorkspaceThemeHelper.ControlColor
        view.Appearance.Options.UseBackColor = True
        ' The view is placed on the indicators page before it is initialized with the journals
        ' mode and the current amount permission.
        pageIndicators.Controls.Add(view)
        dashboard = view
        view.InitializeDashboard(VelratoWorkspaceDashboardMode.Journals, CanViewAmounts)
        view.SetAccessState(SilaWorkspaceDashboardAccessState.Allowed, Nothing)
        Return view
    End Function

    Private Function IndicatorsViewReady() As Boolean
        Return _canViewDashboard AndAlso dashboard IsNot Nothing AndAlso Not dashboard.IsDisposed
    End Function

    Public Property ModuleDefinition As VelratoWorkspaceModuleDefinition Implements ISilaWorkspaceModuleRoot.ModuleDefinition
    Public Property JournalCaption As String = "القيود المالية"
    Public Property JournalSvgImage As SvgImage
    Public Property ReportCaption As String = "تقرير الحركة اليومية"
    Public Property ReportSvgImage As SvgImage
    Public Property CanOpenJournals As Boolean = True
    Public Property CanOpenReport As Boolean = True
    Public Property CanViewAmounts As Boolean = True

    Public Event JournalRequested(ownerForm As Form, sheetID As Integer, sheetName As String, selectedQaidID As Long, selectedQaidMalyID As Long)
    Public Event ReportRequested(ownerForm As Form, allowedSheetIDs As Integer())
    Public Event CommandRequested(ownerForm As Form, command As VelratoWorkspaceCommandDefinition)

    Private Sub FrmWorkspaceAccounting_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim mainForm = TryCast(Me.Owner, FrmMain)
        ' A ModuleDefinition set by the host takes precedence; otherwise the owner FrmMain
        ' supplies the "Accounting" catalog module.
        If ModuleDefinition Is Nothing AndAlso mainForm IsNot Nothing Then
            ModuleDefinition = mainForm.GetWorkspaceCatalogModule("Accounting")
        End If
        ' The provider must exist before ApplyWorkspaceAuthorization, because CanViewAmounts also
        ' requires the provider's CanViewAmounts.
        _dashboardProvider = New SilaJournalsWorkspaceDashboardProvider()
        ' The order matters: authorization sets CanOpenReport before ConfigureSourceCommands shows
        ' or hides the report, and the reference load starts last with the ribbon in place.
        ApplyWorkspaceAuthorization()
        ConfigureSourceCommands()
        BuildAdditionalCommands()
        UpdateSingleSurfaceVisibility()
        ApplyRibbonLayout()
        VelratoWorkspaceRibbonPageSelectionPolicy.SelectInitialPage(ribbonAccountingCommands, pageJournalEntries)
        BeginReferenceLoad()
    End Sub

    Private Sub RetryStaleReferenceLoad()
        ' A retry is scheduled only while the form is live, the lifetime token is uncancelled,
        ' MarkStale accepts and a window handle exists for BeginInvoke.
        If _closing OrElse IsDisposed OrElse Disposing OrElse _lifetimeCancellation Is Nothing OrElse _lifetimeCancellation.IsCancellationRequested OrElse Not _referenceLoadGate.MarkStale() OrElse Not IsHandleCreated Then Return
        Try
            ' Posting to the message queue runs the new reference load after the current one has
            ' unwound. An InvalidOperationException, raised when BeginInvoke cannot post, is
            ' swallowed.
            BeginInvoke(New MethodInvoker(AddressOf BeginReferenceLoad))
        Catch ex As InvalidOperationException
        End Try
    End Sub

    Private Sub ConfigureSourceCommands()
        pageJournalEntries.Text = "الحسابات"
        pageFinancialReports.Text = "التقارير المالية"
        ' Navigation image fallback: the module's SVG first, then JournalSvgImage; if both are
        ' missing, the page keeps its designer image.
        Dim navigationImage = If(ModuleDefinition Is Nothing, Nothing, ModuleDefinition.SvgImage)
        If navigationImage Is Nothing Then navigationImage = JournalSvgImage
        If navigationImage IsNot Nothing Then
            pageJournalEntries.ImageOptions.SvgImage = navigationImage
            pageJournalEntries.ImageOptions.SvgImageSize = New Size(18, 18)
        End If
        Dim reportsImage = If(ReportSvgImage, JournalSvgImage)
        If reportsImage IsNot Nothing Then
            pageFinancialReports.ImageOptions.SvgImage = reportsImage
            pageFinancialReports.ImageOptions.SvgImageSize = New Size(18, 18)
        End If
        ' A blank ReportCaption falls back to the default report caption.
        barJournalReport.Caption = If(String.IsNullOrWhiteSpace(ReportCaption), "تقرير الحركة اليومية", ReportCaption.Trim())
        barJournalReport.Enabled = CanOpenReport
        ' Without report permission, the button is hidden, not just disabled, and its group is
        ' hidden too.
        barJournalReport.Visibility = If(CanOpenReport, BarItemVisibility.Always, BarItemVisibility.Never)
        If ReportSvgImage IsNot Nothing Then barJournalReport.ImageOptions.SvgImage = ReportSvgImage
        groupJournalReports.Visible = CanOpenReport
    End Sub

    Private Sub BuildJournalRibbon(sheets As DataTable)
        _allowedSheetIDs.Clear()
        ' A one-element array holding groupJournalBooks, which is the only group list the ribbon
        ' manager moves or removes sheet links in.
        Dim pageGroups(0) As RibbonPageGroup
        pageGroups(0) = groupJournalBooks
        Dim allowedItemKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' Only rows with DocumentType 11 are used, sorted by SheetID; a Nothing table gives no
        ' rows, so every generated sheet button is later removed.
        Dim journalRows = If(sheets Is Nothing, Array.Empty(Of DataRow)(), sheets.Select("DocumentType=" & (11).ToString(CultureInfo.InvariantCulture), "SheetID"))
        ' The caption comes from the first row's DocumentTypeName when that is non-blank. With
        ' rows but a blank name, the previous caption stays.
        If journalRows.Length > 0 Then
            Dim docTypeName = Convert.ToString(journalRows(0)("DocumentTypeName")).Trim()
            If docTypeName.Length > 0 Then _journalDocumentCaption = docTypeName
        ElseIf Not String.IsNullOrWhiteSpace(JournalCaption) Then
            _journalDocumentCaption = JournalCaption.Trim()
        End If
        groupJournalBooks.Text = "دفاتر " & _journalDocumentCaption
        ' The books group shows only when journals may be opened and at least one sheet came back.
        groupJournalBooks.Visible = CanOpenJournals AndAlso journalRows.Length > 0
        For Each row In journalRows
            Dim sheetID As Integer = Convert.ToInt32(row("SheetID"), CultureInfo.InvariantCulture)
            Dim sheetName = Convert.ToString(row("SheetName")).Trim()
            _allowedSheetIDs.Add(sheetID)
            If CanOpenJournals Then
                Dim itemKey = "barWorkspaceJournalSheet" & sheetID.ToString(CultureInfo.InvariantCulture)
                allowedItemKeys.Add(itemKey)
                Dim button = SilaWorkspaceDynamicRibbonManager.FindGeneratedItemByKey(_generatedSheetButtons, itemKey)
                If button Is Nothing Then
                    ' IDs advance by two: with MaxItemId 50, the button gets Id 51 and MaxItemId
                    ' becomes 52, so no two generated items share an Id.
                    button = New BarButtonItem() With {
                        .Id = ribbonAccountingCommands.MaxItemId + 1,
                        .Name = itemKey,
                        .LargeWidth = 100,
                        .RibbonStyle = RibbonItemStyles.Large Or RibbonItemStyles.SmallWithText Or RibbonItemStyles.SmallWithoutText
                    }
                    ribbonAccountingCommands.MaxItemId = button.Id + 1
                    AddHandler button.ItemClick, AddressOf JournalSheet_ItemClick
                    ribbonAccountingCommands.Items.Add(button)
                    _generatedSheetButtons.Add(button)
                End If
                button.Caption = sheetName
                button.Enabled = CanOpenJournals
                ' Caption and Tag are refreshed on every build, so a reused button picks up a
                ' renamed sheet.
                button.Tag = New JournalSheetCommand() With {
                    .SheetID = sheetID,
                    .SheetName = sheetName
                }
                VelratoWorkspaceRibbonReducePolicy.ApplyItemIcon(button, JournalSvgImage, Nothing, If(ModuleDefinition Is Nothing, Nothing, ModuleDefinition.SvgImage), If(ModuleDefinition Is Nothing, Nothing, ModuleDefinition.RasterImage))
                button.ImageOptions.SvgImageSize = Size.Empty
                SilaWorkspaceDynamicRibbonManager.MoveItemLink(pageGroups, groupJournalBooks, button)
            End If
        Next
        ' Buttons whose key is not in allowedItemKeys are removed through
        ' DetachGeneratedSheetButton. When CanOpenJournals is False the set is empty, so all sheet
        ' buttons go.
        SilaWorkspaceDynamicRibbonManager.RemoveStaleItems(ribbonAccountingCommands, _generatedSheetButtons, allowedItemKeys, pageGroups, AddressOf DetachGeneratedSheetButton)
    End Sub

    Private Sub DetachGeneratedSheetButton(item As BarButtonItem)
        If item IsNot Nothing Then RemoveHandler item.ItemClick, AddressOf JournalSheet_ItemClick
    End Sub

    Private Sub BuildAdditionalCommands()
        ' Clearing first means repeated calls never duplicate groups or buttons.
        ClearGeneratedCommandButtons()
        If ModuleDefinition Is Nothing OrElse ModuleDefinition.Groups Is Nothing Then
            UpdateSingleSurfaceVisibility()
            Return
        End If
        ' These two catalog items get no generated button; BarQaidHaraka is instead the command
        ' checked for barJournalReport in ApplyWorkspaceAuthorization.
        Dim journalNavigationItemNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {"BarQaidMaly", "BarQaidHaraka"}
        Dim addedItemKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' Groups follow DisplayOrder and their commands follow ItemOrder; only allowed commands
        ' with a source item are kept.
        For Each sourceGroup In ModuleDefinition.Groups.Where(Function(item) item IsNot Nothing AndAlso item.Commands IsNot Nothing).OrderBy(Function(item) item.DisplayOrder)
            Dim sourceCommands = sourceGroup.Commands.Where(Function(commandDefinition) commandDefinition IsNot Nothing AndAlso commandDefinition.Allowed AndAlso commandDefinition.SourceItem IsNot Nothing AndAlso Not journalNavigationItemNames.Contains(commandDefinition.SourceItem.Name)).OrderBy(Function(commandDefinition) commandDefinition.ItemOrder).ToList()
            ' A group with no remaining commands is skipped, so no empty ribbon group is added.
            If sourceCommands.Count = 0 Then Continue For
            Dim targetPage = If(IsFinancialReportSourceGroup(sourceGroup), pageFinancialReports, pageJournalEntries)
            ' Group names are numbered by how many generated groups already exist:
            ' groupWorkspaceAccounting0, 1, and so on.
            Dim group As New RibbonPageGroup() With {
                .Name = "groupWorkspaceAccounting" & _generatedCommandGroups.Count.ToString(CultureInfo.InvariantCulture),
                .Text = If(String.IsNullOrWhiteSpace(sourceGroup.Caption), "الحسابات", sourceGroup.Caption.Trim())
            }
            targetPage.Groups.Add(group)
            _generatedCommandGroups.Add(group)
            For Each commandDefinition In sourceCommands
                ' HashSet.Add returns False for a source item already added, so a command listed
                ' in two groups gets a button only in the first group reached.
                If addedItemKeys.Add(commandDefinition.SourceItem.Name) Then
                    Dim button As New BarButtonItem() With {
                        .Caption = commandDefinition.Caption,
                        .Id = ribbonAccountingCommands.MaxItemId + 1,
                        .Name = "barWorkspaceAccountingCommand" & addedItemKeys.Count.ToString(CultureInfo.InvariantCulture),
                        .LargeWidth = 100,
                        .RibbonStyle = VelratoWorkspaceRibbonReducePolicy.AllowAllSizes(commandDefinition.RibbonStyle),
                        .Enabled = commandDefinition.Enabled,
                        .Tag = commandDefinition
                    }
                    ribbonAccountingCommands.MaxItemId = button.Id + 1
                    button.ImageOptions.SvgImage = commandDefinition.SvgImage
                    ' The raster image is used only when the command has no SVG image.
                    If commandDefinition.SvgImage Is Nothing Then button.ImageOptions.Image = commandDefinition.RasterImage
                    AddHandler button.ItemClick, AddressOf AdditionalCommand_ItemClick
                    ribbonAccountingCommands.Items.Add(button)
                    Dim link = group.ItemLinks.Add(button)
                    link.BeginGroup = commandDefinition.BeginGroup
                    VelratoWorkspaceRibbonReducePolicy.ApplyLinkStyle(link, commandDefinition.RibbonStyle)
                    _generatedCommandButtons.Add(button)
                End If
            Next
        Next
        UpdateSingleSurfaceVisibility()
    End Sub

    Private Shared Function IsFinancialReportSourceGroup(sourceGroup As VelratoWorkspaceCommandGroupDefinition) As Boolean
        If sourceGroup Is Nothing Then Return False
        ' Two source group names are matched exactly; otherwise either of two caption words,
        ' compared case-insensitively in the current culture, sends the group to the reports page.
        Select Case If(sourceGroup.SourceGroupName, String.Empty)
            Case "RibbonPageGroup_HesabatReport", "RibbonPageGroup_ShiftAccounting"
                Return True
        End Select
        Dim caption = If(sourceGroup.Caption, String.Empty)
        Return caption.IndexOf("تقرير", StringComparison.CurrentCultureIgnoreCase) >= 0 OrElse caption.IndexOf("وردية", StringComparison.CurrentCultureIgnoreCase) >= 0
    End Function

    Private Sub JournalSheet_ItemClick(sender As Object, e As ItemClickEventArgs)
        ExecuteSheetCommand(TryCast(e.Item.Tag, JournalSheetCommand))
    End Sub

    Private Sub ExecuteSheetCommand(command As JournalSheetCommand)
        ' Authorization is refreshed at click time, so a sheet revoked after the ribbon was built
        ' is refused. Without any authorization object, nothing is raised.
        If command Is Nothing OrElse Not CanOpenJournals Then Return
        Dim authorization = If(ModuleDefinition Is Nothing, Nothing, ModuleDefinition.Authorization)
        If authorization IsNot Nothing Then authorization = authorization.Refresh()
        ' Passing zero for both record IDs tells handlers this is a new entry, not an existing
        ' record.
        If authorization IsNot Nothing AndAlso authorization.IsSheetAllowed(command.SheetID) Then RaiseEvent JournalRequested(Me, command.SheetID, command.SheetName, 0, 0)
    End Sub

    Private Sub AdditionalCommand_ItemClick(sender As Object, e As ItemClickEventArgs)
        Dim commandDefinition = TryCast(e.Item.Tag, VelratoWorkspaceCommandDefinition)
        If commandDefinition Is Nothing OrElse Not commandDefinition.Enabled Then Return
        Dim mainForm = TryCast(Me.Owner, FrmMain)
        ' When owned by FrmMain, the main form runs the command directly; otherwise the host is
        ' told through CommandRequested.
        If mainForm IsNot Nothing Then
            mainForm.ExecuteWorkspaceCatalogCommand(Me, commandDefinition)
        Else
            RaiseEvent CommandRequested(Me, commandDefinition)
        End If
    End Sub

    Public Sub ActivateWorkspaceView() Implements ISilaWorkspaceActivatableModule.ActivateWorkspaceView
        If IsDisposed OrElse Disposing Then Return
        pnlRibbonHost.Visible = True
        ribbonAccountingCommands.Visible = True
        UpdateSingleSurfaceVisibility()
        ' Reopening the view restarts a reference load that failed or went stale, as long as the
        ' gate reports NeedsRestart.
        If Not _workspaceReady AndAlso Not _closing AndAlso _referenceLoadGate.NeedsRestart Then BeginReferenceLoad()
        RefreshMyWorkIfStale()
    End Sub

    Private Sub ActivateLifecycle() Implements ISilaWorkspaceModuleLifecycle.Activate
        ' The module is marked active first, because RefreshMyWorkIfStale and IsRefreshCurrent
        ' check that this module is the active one.
        SilaWorkspaceActiveLoadScheduler.ActivateModule(SchedulerModuleKey)
        ActivateWorkspaceView()
        If _shell.IsIndicatorsVisibleView Then ScheduleIdleAutoLoad()
    End Sub

    Private Sub DeactivateLifecycle() Implements ISilaWorkspaceModuleLifecycle.Deactivate
        ' Deactivation stops idle auto-loads, dashboard loads and my-work loads before leaving the
        ' scheduler, so none of them completes after another module takes over.
        CancelIdleAutoLoad()
        LifecycleCancelPendingLoads()
        CancelMyWorkLoad()
        SilaWorkspaceActiveLoadScheduler.CancelModule(SchedulerModuleKey)
    End Sub

    Private Sub BeginExplicitLoad()
        ' A user-driven load cancels any idle auto-load for this module and records that a manual
        ' load took place.
        VelratoWorkspaceIdleAutoLoadCoordinator.CancelForExplicitRequest(SchedulerModuleKey)
        _autoLoadEligibility.RecordManualLoad()
    End Sub

    Private Sub ScheduleIdleAutoLoad()
        ' When auto-loading is turned off or its health is not Healthy, the dashboard shows the
        ' load-on-demand message and no automatic load is scheduled.
        If Not VelratoWorkspacePerformanceOptions.AutoLoadAnalytics OrElse VelratoWorkspaceIdleAutoLoadCoordinator.HealthState <> VelratoWorkspaceAutoLoadHealthState.Healthy Then
            If dashboard IsNot Nothing Then dashboard.ShowFirstLoadOnDemand("التحميل التلقائي متوقف على هذا الجهاز. اضغط تحديث لعرض بيانات آخر 7 أيام.")
            Return
        End If
        If Not IndicatorsViewReady() Then Return
        VelratoWorkspaceIdleAutoLoadCoordinator.Schedule(New VelratoWorkspaceIdleAutoLoadRequest() With {
            .ModuleKey = SchedulerModuleKey,
            .CanExecute = Function() _autoLoadEligibility.CanStartAutomaticLoad() AndAlso CanContinueIdleAutoLoad(),
            .CanContinue = AddressOf CanContinueIdleAutoLoad,
            .ContextKeyFactory = Function()
                                    ' The cache key is built from a page-1 context, the same page
                                    ' the auto stages load.
                                    Dim context = CreateAuthorizedDashboardContext(1)
                                    Return SilaWorkspaceAnalyticsSnapshotCache.BuildKey(SchedulerModuleKey, "idle-auto", context)
                                End Function,
            .OnStarting = Sub() _autoLoadEligibility.RecordAutomaticLoadStarting(),
            .LoadSummaryAndVisibleChartAsync = AddressOf RunAutoAnalyticsStageAsync,
            .LoadMovementFirstPageAsync = AddressOf RunAutoMovementStageAsync,
            .CancelActiveLoads = AddressOf LifecycleCancelPendingLoads
        })
    End Sub

    Private Function CanContinueIdleAutoLoad() As Boolean
        Return _workspaceReady AndAlso _canViewDashboard AndAlso dashboard IsNot Nothing AndAlso Not IsDisposed AndAlso Not Disposing AndAlso _shell.IsIndicatorsVisibleView
    End Function

    ''' <summary>
    ''' A prepared result is shown only if it is complete, the indicators view is still showing, the
    ''' date selection is unchanged and the dashboard is still on the loaded page. If the user moved
    ''' to page 3 meanwhile, the page-1 result is discarded.
    ''' </summary>
    Private Function CanCommitAutoReveal(payload As AutoAnalyticsPayload) As Boolean
        If payload Is Nothing OrElse payload.Snapshot Is Nothing OrElse payload.Context Is Nothing Then Return False
        If Not CanContinueIdleAutoLoad() Then Return False
        If Not MatchesCurrentDateSelection(payload.Context) Then Return False
        If dashboard.CurrentPage <> payload.Context.PageIndex Then Return False
        Return True
    End Function

    Private Sub CommitAutoReveal(payload As AutoAnalyticsPayload, page As VelratoWorkspaceMovementPage)
        If dashboard Is Nothing Then Return
        ' Layout is suspended so both bindings land in one layout pass; Finally resumes it even
        ' when a bind throws.
        dashboard.SuspendLayout()
        Try
            dashboard.BindAnalytics(payload.Snapshot, _journalDocumentCaption)
            dashboard.BindMovement(page, _journalDocumentCaption)
        Finally
            dashboard.ResumeLayout(True)
        End Try
    End Sub

    Private Sub CancelIdleAutoLoad()
        VelratoWorkspaceIdleAutoLoadCoordinator.CancelModule(SchedulerModuleKey)
    End Sub

    Private Sub LifecycleCancelPendingLoads() Implements ISilaWorkspaceModuleLifecycle.CancelPendingLoads
        ' Invalidates any refresh in progress before aborting the auto-reveal and cancelling the
        ' per-load token sources.
        Interlocked.Increment(_refreshVersion)
        _autoReveal.Abandon()
        If dashboard IsNot Nothing AndAlso VelratoWorkspaceIdleAutoLoadCoordinator.HealthState <> VelratoWorkspaceAutoLoadHealthState.Healthy Then dashboard.ShowFirstLoadOnDemand("التحميل التلقائي متوقف على هذا الجهاز. اضغط تحديث لعرض بيانات آخر 7 أيام.")
        CancelAndDispose(_analyticsCancellation)
        CancelAndDispose(_movementCancellation)
    End Sub

    Private ReadOnly Property CanEvictModule As Boolean Implements ISilaWorkspaceModuleLifecycle.CanEvict
        Get
            Return Not IsDisposed AndAlso Not Disposing
        End Get
    End Property

    Private ReadOnly Property HasPersistentView As Boolean Implements ISilaWorkspacePersistentViewModule.HasPersistentView
        Get
            Return myWork IsNot Nothing AndAlso Not myWork.IsDisposed
        End Get
    End Property

    Private Sub ApplyRibbonLayout()
        VelratoWorkspaceRibbonLayoutPolicy.Apply(ribbonAccountingCommands, pnlRibbonHost, VelratoWorkspaceRibbonPresentationMode.CommandPages)
    End Sub

    Private Sub FrmWorkspaceAccounting_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If MdiParent IsNot Nothing Then Return
        ActivateWorkspaceView()
    End Sub

    Private Function IsRefreshCurrent(refreshVersion As Long) As Boolean
        Return Interlocked.Read(_refreshVersion) = refreshVersion AndAlso Not IsDisposed AndAlso Not Disposing AndAlso SilaWorkspaceActiveLoadScheduler.IsActiveModule(SchedulerModuleKey)
    End Function

    Private Function MatchesCurrentDateSelection(context As SilaWorkspaceDashboardContext) As Boolean
        If context Is Nothing OrElse dashboard Is Nothing Then Return False
        Dim selection = dashboard.CurrentDateRangeSelection
        ' With no selection on the dashboard, there is nothing to compare, so the context is
        ' accepted.
        If selection Is Nothing Then Return True
        ' All four fields must match; RequestVersion tells apart two requests for the same date
        ' range.
        Return selection.FromDate = context.FromDate AndAlso
               selection.ToDate = context.ToDate AndAlso
               String.Equals(selection.PeriodKey, context.PeriodKey, StringComparison.OrdinalIgnoreCase) AndAlso
               selection.RequestVersion = context.DateRangeRequestVersion
    End Function

    Private Function CreateLinkedLoadTokenSource(externalToken As CancellationToken) As CancellationTokenSource
        ' CancellationToken.None cannot be cancelled, so in that case only the lifetime token is
        ' linked.
        If externalToken.CanBeCanceled Then Return CancellationTokenSource.CreateLinkedTokenSource(_lifetimeCancellation.Token, externalToken)
        Return CancellationTokenSource.CreateLinkedTokenSource(_lifetimeCancellation.Token)
    End Function

    Private Function QueueDashboardRequestUntilReady(resetPage As Boolean) As Boolean
        ' Returns False once the coordinator is ready, so the caller loads now. Otherwise the
        ' request is handed to the coordinator, the reference load is started if it has not begun,
        ' and True tells the caller to stop.
        If _deferredLoadCoordinator.IsReady Then Return False
        If dashboard IsNot Nothing Then
            _deferredLoadCoordinator.QueueLatest(dashboard.CurrentDateRangeSelection, resetPage)
        Else
            _deferredLoadCoordinator.QueueLatest(resetPage)
        End If
        If Not _referenceLoadGate.Started Then BeginReferenceLoad()
        Return True
    End Function

    Private Sub dashboard_MovementRequested(row As DataRow) Handles dashboard.MovementRequested
        If row Is Nothing OrElse Not _canViewDashboard Then Return
        Dim sheetID = ToInteger(row, "SheetID")
        Dim qaidID = ToLong(row, "RecordID")
        Dim qaidMalyID = ToLong(row, "QaidMalyID")
        ' ToInteger and ToLong return 0 for a missing or DBNull column, so a row without a sheet
        ' or record ID is ignored.
        If sheetID = 0 OrElse qaidID = 0 Then Return
        OpenExistingJournal(sheetID, Convert.ToString(row("SheetName")).Trim(), qaidID, qaidMalyID)
    End Sub

    Private Sub OpenExistingJournal(sheetID As Integer, sheetName As String, qaidID As Long, qaidMalyID As Long)
        If sheetID = 0 OrElse qaidID = 0 Then Return
        Dim authorization = If(ModuleDefinition Is Nothing, Nothing, ModuleDefinition.Authorization)
        If authorization IsNot Nothing Then authorization = authorization.Refresh()
        If authorization IsNot Nothing AndAlso authorization.IsSheetAllowed(sheetID) Then
            RaiseEvent JournalRequested(Me, sheetID, sheetName, qaidID, qaidMalyID)
        End If
    End Sub

    Private Sub barJournalReport_ItemClick(sender As Object, e As ItemClickEventArgs) Handles barJournalReport.ItemClick
        ' Permissions are refreshed on each click, so the report opens only if BarQaidHaraka is
        ' still allowed.
        ApplyWorkspaceAuthorization()
        If Not CanOpenReport OrElse _allowedSheetIDs.Count = 0 Then Return
        RaiseEvent ReportRequested(Me, _allowedSheetIDs.Distinct().ToArray())
    End Sub

    Private Sub ApplyWorkspaceAuthorization()
        ' Only the first call stores the host-configured flags. Later passes combine them with
        ' current permissions, so a report denied earlier comes back once it is allowed again.
        If Not _authorizationInitialized Then
            _authorizationInitialized = True
            _configuredCanViewAmounts = CanViewAmounts
            _configuredCanOpenReport = CanOpenReport
        End If
        Dim authorization = If(ModuleDefinition Is Nothing, Nothing, ModuleDefinition.Authorization)
        If authorization IsNot Nothing Then authorization = authorization.Refresh()
        _canViewDashboard = authorization IsNot Nothing AndAlso authorization.CanViewDashboard
        CanOpenReport = _configuredCanOpenReport AndAlso authorization IsNot Nothing AndAlso authorization.IsCommandAllowed("BarQaidHaraka", True)
        ' Amounts show only when the host allows it, the dashboard provider allows it and the
        ' authorization allows it.
        CanViewAmounts = _configuredCanViewAmounts AndAlso _dashboardProvider IsNot Nothing AndAlso _dashboardProvider.CanViewAmounts AndAlso authorization IsNot Nothing AndAlso authorization.CanViewAmounts
        If dashboard IsNot Nothing Then dashboard.Visible = True
        ApplyDashboardAccessState()
    End Sub

    Private Sub ApplyDashboardAccessState()
        ' The shell applies dashboard access whether or not the dashboard exists yet; the second
        ' argument is always False here.
        _shell.ApplyAccess(_canViewDashboard, False)
        If dashboard Is Nothing OrElse Not _canViewDashboard Then Return
        dashboard.SetAccessState(SilaWorkspaceDashboardAccessState.Allowed, Nothing)
    End Sub

    Private Sub Shell_IndicatorsActivated(firstTime As Boolean) Handles _shell.IndicatorsActivated
        If _closing OrElse IsDisposed OrElse Disposing OrElse Not _canViewDashboard Then Return
        ' The first activation creates the dashboard; if that cannot happen, no auto-load is
        ' scheduled.
        If EnsureDashboard() Is Nothing Then Return
        ScheduleIdleAutoLoad()
    End Sub

    Private Sub Shell_MyWorkActivated(firstTime As Boolean) Handles _shell.MyWorkActivated
        If _closing OrElse IsDisposed OrElse Disposing Then Return
        ' Leaving the indicators view stops its idle auto-load so it does not compete with the
        ' my-work load.
        CancelIdleAutoLoad()
        RefreshMyWorkIfStale()
    End Sub

    Private Function CreateAuthorizedDashboardContext(pageIndex As Integer) As SilaWorkspaceDashboardContext
        ' Callers must check that the dashboard exists first.
        If dashboard Is Nothing Then Throw New InvalidOperationException("لم تجهز لوحة المؤشرات بعد.")
        ' The dashboard builds the context from its own date selection and drilldown; this method
        ' then applies the amount permission and data scope.
        Dim context = dashboard.CreateContext(11, pageIndex, Nothing)
        context.CanViewAmounts = CanViewAmounts
        If ModuleDefinition IsNot Nothing AndAlso ModuleDefinition.Authorization IsNot Nothing Then context.DataScope = ModuleDefinition.Authorization.Scope
        Return context
    End Function

    Private Sub UpdateSingleSurfaceVisibility()
        SilaWorkspaceRibbonVisibilityPolicy.ReconcileRibbon(ribbonAccountingCommands, True)
        VelratoWorkspaceRibbonReducePolicy.Apply(ribbonAccountingCommands)
    End Sub

    Private Sub BeginLoading()
        _pendingLoads += 1
        If dashboard IsNot Nothing Then dashboard.SetLoading(True)
    End Sub

    Private Sub EndLoading()
        ' Clamped at zero so an extra EndLoading cannot make the counter negative and leave the
        ' spinner stuck.
        _pendingLoads = Math.Max(0, _pendingLoads - 1)
        If IsDisposed OrElse Disposing Then Return
        If dashboard IsNot Nothing Then dashboard.SetLoading(_pendingLoads > 0)
    End Sub

    Private Sub ShowLoadError(ex As Exception)
        ' Cancellations and a missing dashboard are not reported.
        If IsDisposed OrElse Disposing OrElse TypeOf ex Is OperationCanceledException OrElse dashboard Is Nothing Then Return
        dashboard.ShowError("تعذر تحميل بيانات القيود المالية: " & ex.Message)
    End Sub

    Private Sub ClearGeneratedSheetButtons()
        ' Each generated sheet button is unsubscribed, unlinked, removed from the ribbon and
        ' disposed, so none keeps a handler pointing at this form.
        For Each button In _generatedSheetButtons
            RemoveHandler button.ItemClick, AddressOf JournalSheet_ItemClick
            SilaWorkspaceDynamicRibbonManager.RemoveItemLink(groupJournalBooks, button)
            ribbonAccountingCommands.Items.Remove(button)
            button.Dispose()
        Next
        _generatedSheetButtons.Clear()
    End Sub

    Private Sub ClearGeneratedCommandButtons()
        ' Buttons are unlinked from every generated group because a button was only added to the
        ' group it was built for, and which one is not stored.
        VelratoWorkspaceRibbonReducePolicy.Clear(ribbonAccountingCommands)
        For Each button In _generatedCommandButtons
            RemoveHandler button.ItemClick, AddressOf AdditionalCommand_ItemClick
            For Each groupItem In _generatedCommandGroups
                SilaWorkspaceDynamicRibbonManager.RemoveItemLink(groupItem, button)
            Next
            ribbonAccountingCommands.Items.Remove(button)
            button.Dispose()
        Next
        _generatedCommandButtons.Clear()
        For Each groupItem In _generatedCommandGroups
            ' A group sits on exactly one page, so the search stops at the first page that
            ' contains it.
            For Each page As RibbonPage In ribbonAccountingCommands.Pages
                If SilaWorkspaceDynamicRibbonManager.ContainsGroup(page, groupItem) Then
                    page.Groups.Remove(groupItem)
                    Exit For
                End If
            Next
            groupItem.Dispose()
        Next
        _generatedCommandGroups.Clear()
        groupAccountingCommands.Visible = False
        UpdateSingleSurfaceVisibility()
    End Sub

    Private Shared Function ToInteger(row As DataRow, columnName As String) As Integer
        ' A missing column, a Nothing row or DBNull gives 0, which the callers treat as "no
        ' value".
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then Return 0
        Return Convert.ToInt32(row(columnName), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ToLong(row As DataRow, columnName As String) As Long
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then Return 0
        Return Convert.ToInt64(row(columnName), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The field is set to Nothing before cancelling, so a re-entrant call finds nothing to cancel.
    ''' Cancel can throw AggregateException from registered callbacks, or ObjectDisposedException if
    ''' the source is already disposed; both are swallowed.
    ''' </summary>
    Private Shared Sub CancelAndDispose(ByRef source As CancellationTokenSource)
        Dim current = source
        source = Nothing
        If current Is Nothing Then Return
        Try
            current.Cancel()
        Catch ex As ObjectDisposedException
        Catch ex As AggregateException
        End Try
        Try
            current.Dispose()
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Private Sub FrmWorkspaceAccounting_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' FormClosing can fire more than once; only the first pass tears down.
        If _closing Then Return
        ' Flags are set first so that async continuations resuming after this point see _closing
        ' or the lost readiness and stop.
        _closing = True
        CancelIdleAutoLoad()
        _autoReveal.Abandon()
        _workspaceReady = False
        _autoLoadEligibility.Reset()
        _deferredLoadCoordinator.Reset()
        _dynamicRibbonManager.Dispose()
        CancelAndDispose(_analyticsCancellation)
        CancelAndDispose(_movementCancellation)
        CancelMyWorkLoad()
        ' The lifetime source is cancelled after the per-load sources, which cancels whatever is
        ' still linked to it.
        CancelAndDispose(_lifetimeCancellation)
        ClearGeneratedSheetButtons()
        ClearGeneratedCommandButtons()
    End Sub

    Private Sub FrmWorkspaceAccounting_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Close()
    End Sub

    Private Sub FrmWorkspaceAccounting_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
    End Sub

    ''' <summary>
    ''' Async Sub so it can be posted by BeginInvoke; every exception is handled inside, because an
    ''' escaping one would reach the UI thread.
    ''' </summary>
    Private Async Sub BeginReferenceLoad()
        ' TryBegin keeps two reference loads from running at once.
        If _closing OrElse IsDisposed OrElse Disposing OrElse Not _referenceLoadGate.TryBegin() Then Return
        ' The handle lets the ribbon manager reject the result if a newer load superseded this one
        ' while it was awaited.
        Dim dynamicLoad = _dynamicRibbonManager.BeginLoad(Nothing)
        Try
            Dim loadedSheets As DataTable = Nothing
            loadedSheets = Await VelratoWorkspaceReferenceCache.LoadAllowedSheetsAsync({11}, _lifetimeCancellation.Token)
            ' The form may have closed or a newer load started during the await; in that case, a
            ' retry is posted rather than applying stale sheets.
            If _closing OrElse IsDisposed OrElse Disposing OrElse _lifetimeCancellation.IsCancellationRequested OrElse Not _dynamicRibbonManager.IsCurrent(dynamicLoad) Then
                RetryStaleReferenceLoad()
                Return
            End If
            Dim mainForm As FrmMain = TryCast(Me.Owner, FrmMain)
            ' CommitUpdate runs the rebuild only while this load is current and returns False
            ' otherwise, which also leads to a retry.
            If Not _dynamicRibbonManager.CommitUpdate(dynamicLoad, ribbonAccountingCommands, Sub()
                                                                                               BuildJournalRibbon(loadedSheets)
                                                                                               If mainForm IsNot Nothing Then mainForm.RefreshWorkspaceShortcutMenuCandidates(Me)
                                                                                               UpdateSingleSurfaceVisibility()
                                                                                               ApplyRibbonLayout()
                                                                                           End Sub) Then
                RetryStaleReferenceLoad()
                Return
            End If
            _dynamicRibbonManager.CompleteLoad(dynamicLoad)
            ' With neither page visible there is nothing to work with. The gate is completed but
            ' _workspaceReady stays False, so my-work and dashboard loads never start.
            If Not pageJournalEntries.Visible AndAlso Not pageFinancialReports.Visible Then
                If dashboard IsNot Nothing Then dashboard.ShowError("لا توجد دفاتر قيود أو عمليات حسابات مسموحة لهذا المستخدم.")
                ShowMyWorkWithoutBooks()
                _referenceLoadGate.MarkCompleted()
                Return
            End If
            VelratoWorkspaceRibbonPageSelectionPolicy.EnsureValidSelection(ribbonAccountingCommands)
            ' Readiness must be set before BeginMyWorkLoad and ScheduleIdleAutoLoad, since both
            ' return early without it.
            _workspaceReady = True
            _referenceLoadGate.MarkCompleted()
            RefreshMyWorkQuickNew()
            BeginMyWorkLoad()
            If _shell.IsIndicatorsVisibleView Then ScheduleIdleAutoLoad()
            Dim deferredDateRange As VelratoWorkspaceDateRangeSelection = Nothing
            Dim deferredResetPage As Boolean
            ' Marks the coordinator ready and takes the last queued request; its date range and
            ' page reset are applied to the dashboard before the refresh.
            Dim hasDeferredRequest = _deferredLoadCoordinator.MarkReadyAndConsume(deferredDateRange, deferredResetPage)
            If dashboard IsNot Nothing Then
                If deferredDateRange IsNot Nothing Then dashboard.ApplyCommittedDateRangeSelection(deferredDateRange)
                If deferredResetPage Then dashboard.ResetPage()
            End If
            ' A queued request is only carried out when there are allowed sheets; refresh errors
            ' other than cancellation are shown on the dashboard.
            If hasDeferredRequest AndAlso _allowedSheetIDs.Count > 0 Then
                Try
                    Await RefreshDashboardAsync()
                Catch refreshEx As Exception When Not TypeOf refreshEx Is OperationCanceledException
                    dashboard?.ShowError(refreshEx.Message)
                End Try
            End If
        Catch ex As OperationCanceledException
            ' A cancelled load is retried; RetryStaleReferenceLoad itself does nothing once the
            ' form is closing or the lifetime token is cancelled.
            RetryStaleReferenceLoad()
        Catch ex As Exception
            ' A failure from a load that is no longer current is not reported; a fresh load is
            ' tried instead.
            If Not _dynamicRibbonManager.IsCurrent(dynamicLoad) Then
                RetryStaleReferenceLoad()
                Return
            End If
            _dynamicRibbonManager.FailLoad(dynamicLoad, ex.Message)
            _referenceLoadGate.MarkFailed()
            ' The error is shown only while the form is live and not shutting down.
            If _lifetimeCancellation IsNot Nothing AndAlso Not _lifetimeCancellation.IsCancellationRequested AndAlso Not IsDisposed AndAlso Not Disposing Then
                ShowLoadError(ex)
                ShowMyWorkReferenceError(ex)
            End If
        End Try
    End Sub

    Public Async Sub RefreshWorkspaceData() Implements ISilaWorkspaceRefreshableModule.RefreshWorkspaceData
        ' My work always reloads; the dashboard reloads only when the indicators view is showing
        ' and ready, and counts as a manual load.
        BeginMyWorkLoad()
        If Not _shell.IsIndicatorsVisibleView OrElse Not IndicatorsViewReady() Then Return
        BeginExplicitLoad()
        Await RefreshDashboardAsync()
    End Sub

    Private Async Function RunAutoAnalyticsStageAsync(token As CancellationToken) As Task(Of SilaWorkspaceIdleAutoLoadStageResult)
        token.ThrowIfCancellationRequested()
        ' Suppressed tells the idle coordinator the stage was skipped because the view is no
        ' longer eligible, not that it failed.
        If Not CanContinueIdleAutoLoad() Then Return SilaWorkspaceIdleAutoLoadStageResult.Suppressed
        Return Await _autoReveal.PrepareStageAsync(token)
    End Function

    Private Async Function RunAutoMovementStageAsync(token As CancellationToken) As Task(Of SilaWorkspaceIdleAutoLoadStageResult)
        token.ThrowIfCancellationRequested()
        If Not CanContinueIdleAutoLoad() Then Return SilaWorkspaceIdleAutoLoadStageResult.Suppressed
        Return Await _autoReveal.RevealStageAsync(token)
    End Function

    Private Async Function PrepareAutoAnalyticsAsync(token As CancellationToken) As Task(Of AutoAnalyticsPayload)
        Dim context = CreateAuthorizedDashboardContext(1)
        Dim snapshot = Await PrepareAnalyticsAsync(context, token)
        ' A Nothing snapshot means the load was cancelled, superseded or failed, so no payload is
        ' produced and nothing is revealed.
        If snapshot Is Nothing Then Return Nothing
        Return New AutoAnalyticsPayload() With {.Snapshot = snapshot, .Context = context}
    End Function

    Private Async Function PrepareAutoMovementAsync(token As CancellationToken) As Task(Of VelratoWorkspaceMovementPage)
        Return Await PrepareMovementAsync(CreateAuthorizedDashboardContext(1), token)
    End Function

    Private Async Function RefreshDashboardAsync() As Task
        Dim refreshVersion As Long
        Dim context As SilaWorkspaceDashboardContext
        If Not _canViewDashboard OrElse IsDisposed OrElse Disposing OrElse _allowedSheetIDs.Count = 0 OrElse Not IndicatorsViewReady() Then Return
        ' The version is taken before loading so later refreshes or a lifecycle cancel can
        ' invalidate this one.
        refreshVersion = Interlocked.Increment(_refreshVersion)
        context = CreateAuthorizedDashboardContext(1)
        Await RefreshAnalyticsAsync(context)
        ' Stops before the movement stage if another refresh started or the module lost active
        ' status meanwhile.
        If Not IsRefreshCurrent(refreshVersion) Then Return
        Await RefreshMovementAsync(context)
    End Function

    Private Async Function RefreshAnalyticsAsync(context As SilaWorkspaceDashboardContext) As Task
        Dim snapshot As VelratoWorkspaceDashboardSnapshot
        ' Only the lifetime token and newer loads can cancel this manual load.
        snapshot = Await PrepareAnalyticsAsync(context, CancellationToken.None)
        If snapshot IsNot Nothing AndAlso Not IsDisposed AndAlso Not Disposing AndAlso dashboard IsNot Nothing AndAlso MatchesCurrentDateSelection(context) Then dashboard.BindAnalytics(snapshot, _journalDocumentCaption)
    End Function

    Private Async Function PrepareAnalyticsAsync(context As SilaWorkspaceDashboardContext, externalToken As CancellationToken) As Task(Of VelratoWorkspaceDashboardSnapshot)
        If Not _canViewDashboard OrElse dashboard Is Nothing Then Return Nothing
        ' Cancelling the previous source first means a new analytics load supersedes any one still
        ' running.
        CancelAndDispose(_analyticsCancellation)
        _analyticsCancellation = CreateLinkedLoadTokenSource(externalToken)
        Dim token = _analyticsCancellation.Token
        Dim version = Interlocked.Increment(_analyticsVersion)
        BeginLoading()
        Try
            dashboard.ClearError()
            Dim snapshot As VelratoWorkspaceDashboardSnapshot
            ' The execution gate runs the provider call under this module's key, with a cache key
            ' built from the context.
            snapshot = Await SilaWorkspaceAnalyticsExecutionGate.RunAsync(SchedulerModuleKey, Function(gateToken) _dashboardProvider.LoadAnalyticsAsync(context, gateToken), token, SilaWorkspaceAnalyticsSnapshotCache.BuildKey(SchedulerModuleKey, "analytics", context), False, "analytics")
            ' The result is dropped if this load was cancelled or superseded, the form is going
            ' away, or the user changed the date range meanwhile.
            If token.IsCancellationRequested OrElse version <> _analyticsVersion OrElse IsDisposed OrElse Disposing OrElse Not MatchesCurrentDateSelection(context) Then Return Nothing
            Return snapshot
        Catch ex As OperationCanceledException
            Return Nothing
        Catch ex As Exception
            ' Errors are shown only for the load still current, so a replaced load cannot
            ' overwrite the dashboard with an old failure.
            If Not token.IsCancellationRequested AndAlso version = _analyticsVersion AndAlso Not IsDisposed AndAlso Not Disposing Then ShowLoadError(ex)
            Return Nothing
        Finally
            ' Runs on every path so the pending-load count stays balanced with BeginLoading.
            EndLoading()
        End Try
    End Function

    Private Async Function RefreshMovementAsync(context As SilaWorkspaceDashboardContext) As Task
        Dim page As VelratoWorkspaceMovementPage
        page = Await PrepareMovementAsync(context, CancellationToken.None)
        If page Is Nothing OrElse IsDisposed OrElse Disposing OrElse dashboard Is Nothing OrElse Not MatchesCurrentDateSelection(context) Then Return
        ' A request past the end, for example page 5 when only 3 pages exist, reloads the last
        ' page instead.
        If page.PageIndex > page.TotalPages Then
            Await RefreshMovementAsync(context.CopyForPage(page.TotalPages))
            Return
        End If
        dashboard.BindMovement(page, _journalDocumentCaption)
    End Function

    Private Async Function PrepareMovementAsync(context As SilaWorkspaceDashboardContext, externalToken As CancellationToken) As Task(Of VelratoWorkspaceMovementPage)
        If Not _canViewDashboard OrElse dashboard Is Nothing Then Return Nothing
        CancelAndDispose(_movementCancellation)
        _movementCancellation = CreateLinkedLoadTokenSource(externalToken)
        Dim token = _movementCancellation.Token
        Dim version = Interlocked.Increment(_movementVersion)
        BeginLoading()
        Try
            dashboard.ClearError()
            Dim page As VelratoWorkspaceMovementPage
            page = Await SilaWorkspaceAnalyticsExecutionGate.RunAsync(SchedulerModuleKey, Function(gateToken) _dashboardProvider.LoadMovementPageAsync(context, gateToken), token, SilaWorkspaceAnalyticsSnapshotCache.BuildKey(SchedulerModuleKey, "movement", context), False, "movement")
            If token.IsCancellationRequested OrElse version <> _movementVersion OrElse IsDisposed OrElse Disposing OrElse Not MatchesCurrentDateSelection(context) Then Return Nothing
            Return page
        Catch ex As OperationCanceledException
            Return Nothing
        Catch ex As Exception
            If Not token.IsCancellationRequested AndAlso version = _movementVersion AndAlso Not IsDisposed AndAlso Not Disposing Then ShowLoadError(ex)
            Return Nothing
        Finally
            EndLoading()
        End Try
    End Function

    Private Async Sub dashboard_ReloadRequested(resetPage As Boolean) Handles dashboard.ReloadRequested
        BeginExplicitLoad()
        ' Before readiness the request is queued for after the reference load instead of loading
        ' now.
        If QueueDashboardRequestUntilReady(resetPage) OrElse Not _canViewDashboard Then Return
        ' A reset reloads from page 1; otherwise the dashboard's current page is kept.
        Dim context = CreateAuthorizedDashboardContext(If(resetPage, 1, dashboard.CurrentPage))
        Await RefreshAnalyticsAsync(context)
        If IsDisposed OrElse Disposing Then Return
        Await RefreshMovementAsync(context)
    End Sub

    Private Async Sub dashboard_PageRequested(pageIndex As Integer) Handles dashboard.PageRequested
        ' Paging and drilldown are ignored until some load has started, so they cannot trigger the
        ' first load.
        If Not _autoLoadEligibility.LoadStarted Then Return
        BeginExplicitLoad()
        If QueueDashboardRequestUntilReady(False) OrElse Not _canViewDashboard Then Return
        Await RefreshMovementAsync(CreateAuthorizedDashboardContext(pageIndex))
    End Sub

    Private Async Sub dashboard_MovementReloadRequested() Handles dashboard.MovementReloadRequested
        If Not _autoLoadEligibility.LoadStarted Then Return
        BeginExplicitLoad()
        If QueueDashboardRequestUntilReady(True) OrElse Not _canViewDashboard Then Return
        Await RefreshMovementAsync(CreateAuthorizedDashboardContext(1))
    End Sub

    Private Async Sub dashboard_DrilldownChanged() Handles dashboard.DrilldownChanged
        If Not _autoLoadEligibility.LoadStarted Then Return
        BeginExplicitLoad()
        If QueueDashboardRequestUntilReady(True) OrElse Not _canViewDashboard Then Return
        Await RefreshMovementAsync(CreateAuthorizedDashboardContext(1))
    End Sub

    Private Async Sub BeginMyWorkLoad()
        If _closing OrElse IsDisposed OrElse Disposing OrElse Not _workspaceReady OrElse myWork Is Nothing OrElse _lifetimeCancellation Is Nothing OrElse _lifetimeCancellation.IsCancellationRequested Then Return
        ' Journal KPIs load only when dashboard viewing is allowed and sheets exist; otherwise no
        ' KPI context is built.
        Dim loadJournals = _canViewDashboard AndAlso _allowedSheetIDs.Count > 0
        Dim kpiContext = If(loadJournals, CreateMyWorkKpiContext(), Nothing)
        Dim loadAmounts = CanViewAmounts
        Dim periodLabel = _journalDocumentCaption & " — هذا الأسبوع"
        ' The load is tied to the lifetime token, so closing cancels it; the period label is fixed
        ' before the await.
        Await MyWorkLoads.LoadAsync(_lifetimeCancellation.Token, Function(token) SilaWorkspaceMyWorkDataService.LoadJournalMyWorkAsync(loadJournals, loadAmounts, token, kpiContext), Function(result) periodLabel)
    End Sub

End Class
