' Hosts the sales workspace as a themed form whose view tabs are driven by a module shell attached
' in the constructor. On load it settles the invoice profile, module definition and caption, and
' normalizes the owned document types. It then builds the dashboard provider, applies
' authorization and the report command, and commits a fallback ribbon projection. Finally it
' initializes the dashboard, selects the first visible ribbon page and starts the reference load.
' RetryStaleReferenceLoad queues that load again through the message loop while the form is still
' alive.
Imports System.Threading

Partial Public Class FrmWorkspaceSales
    Inherits DevExpress.XtraEditors.XtraForm
    Implements ISilaWorkspaceModuleRoot, ISilaWorkspaceRefreshableModule, ISilaWorkspaceActivatableModule, ISilaWorkspaceModuleLifecycle, ISilaWorkspacePersistentViewModule

    Private WithEvents _shell As New VelratoWorkspaceModuleShell()

    Public Sub New()
        InitializeComponent()
        ' This must follow InitializeComponent, because the tab control and its three pages are
        ' created there.
        _shell.Attach(viewTabs, pageMyWork, pageOrders, pageIndicators)
        ' This subscribes to the process-wide default look-and-feel, so any skin change reaches
        ' this form; the colors are also applied once right away to match the current skin.
        AddHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
        ApplyWorkspaceTheme()
    End Sub

    ''' <summary>
    ''' Colors are reapplied before the ribbon layout on every style change.
    ''' </summary>
    Private Sub WorkspaceThemeChanged(sender As Object, e As EventArgs)
        ApplyWorkspaceTheme()
        ApplyRibbonLayout()
    End Sub

    ''' <summary>
    ''' Each hosted control gets both its Appearance color with UseBackColor enabled and its plain
    ''' BackColor. The separator alone takes the border color instead of the control color.
    ''' </summary>
    Private Sub ApplyWorkspaceTheme()
        Dim oControlColor As Color = VelratoWorkspaceThemeHelper.ControlColor
        MyBase.Appearance.BackColor = oControlColor
        MyBase.Appearance.Options.UseBackColor = True
        BackColor = oControlColor
        pnlRibbonHost.Appearance.BackColor = oControlColor
        pnlRibbonHost.Appearance.Options.UseBackColor = True
        pnlRibbonHost.BackColor = oControlColor
        dashboard.Appearance.BackColor = oControlColor
        dashboard.Appearance.Options.UseBackColor = True
        pnlRibbonSeparator.BackColor = VelratoWorkspaceThemeHelper.BorderColor
    End Sub

    Public Property WorkspaceRibbonCommands As List(Of SilaWorkspaceRibbonCommand)
        Get
            Return _WorkspaceRibbonCommands
        End Get
        Set(value As List(Of SilaWorkspaceRibbonCommand))
            _WorkspaceRibbonCommands = value
        End Set
    End Property
    Public Property ModuleDefinition As VelratoWorkspaceModuleDefinition Implements ISilaWorkspaceModuleRoot.ModuleDefinition
    Public Property InvoiceProfile As VelratoWorkspaceInvoiceProfile = VelratoWorkspaceInvoiceProfile.CreateSales()
    Public Property CanViewAmounts As Boolean = True
    Public Property CanOpenReport As Boolean = True
    Public Property ReportSvgImage As DevExpress.Utils.Svg.SvgImage
    ''' <summary>
    ''' This falls back to the runtime type's full name when there is no definition or its Key is
    ''' blank. For example, a Key of "   " yields the form class's full name.
    ''' </summary>
    Private ReadOnly Property SchedulerModuleKey As String
        Get
            If ModuleDefinition IsNot Nothing AndAlso
               Not String.IsNullOrWhiteSpace(ModuleDefinition.Key) Then
                Return ModuleDefinition.Key
            End If

            Return Me.GetType().FullName
        End Get
    End Property
    Public Property ReportCaption As String = String.Empty

    Private ReadOnly _generatedSheetButtons As New List(Of DevExpress.XtraBars.BarButtonItem)()
    Private ReadOnly _generatedDocumentFallbackButtons As New List(Of DevExpress.XtraBars.BarButtonItem)()
    Private ReadOnly _generatedModuleButtons As New List(Of DevExpress.XtraBars.BarButtonItem)()
    Private ReadOnly _generatedModuleGroups As New List(Of DevExpress.XtraBars.Ribbon.RibbonPageGroup)()
    Private ReadOnly _documentCaptions As New Dictionary(Of Integer, String)()
    Private ReadOnly _pageDocumentTypes As New Dictionary(Of DevExpress.XtraBars.Ribbon.RibbonPage, Integer)()
    Private ReadOnly _availableDocumentPages As New HashSet(Of DevExpress.XtraBars.Ribbon.RibbonPage)()
    Private _lifetimeCancellation As New CancellationTokenSource()
    Private ReadOnly _referenceLoadGate As New VelratoWorkspaceReferenceLoadGate()
    Private ReadOnly _dynamicRibbonManager As New SilaWorkspaceDynamicRibbonManager()
    Private ReadOnly _autoLoadEligibility As New SilaWorkspaceAutoLoadEligibility()
    Private ReadOnly _autoReveal As New SilaWorkspaceAutoRevealSequence(Of AutoAnalyticsPayload, VelratoWorkspaceMovementPage)() With {
        .PrepareAnalyticsAsync = AddressOf PrepareAutoAnalyticsAsync,
        .PrepareMovementAsync = AddressOf PrepareAutoMovementAsync,
        .CanCommit = AddressOf CanCommitAutoReveal,
        .CommitReveal = AddressOf CommitAutoReveal}
    Private ReadOnly _deferredLoadCoordinator As New VelratoWorkspaceDeferredLoadCoordinator()
    ''' <summary>
    ''' DateTime.MinValue is earlier than any real UTC timestamp.
    ''' </summary>
    Private _myWorkLoadedAtUtc As DateTime = DateTime.MinValue

    Private Sub FrmWorkspaceSales_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' A caller may have set the profile to Nothing, so a fresh sales profile is created before
        ' anything reads it.
        If InvoiceProfile Is Nothing Then
            InvoiceProfile = VelratoWorkspaceInvoiceProfile.CreateSales()
        End If

        Dim oMainForm = TryCast(Me.Owner, FrmMain)
        ' The catalog lookup runs only when no definition was preset and the owner is a FrmMain.
        ' It uses the profile's ModuleKey.
        If ModuleDefinition Is Nothing AndAlso
           oMainForm IsNot Nothing Then
            ModuleDefinition = oMainForm.GetWorkspaceCatalogModule(InvoiceProfile.ModuleKey)
        End If

        ' Caption precedence is a trimmed definition caption, then the trimmed form text. If both
        ' are blank, the profile's caption is left as it was.
        If ModuleDefinition IsNot Nothing AndAlso
           Not String.IsNullOrWhiteSpace(ModuleDefinition.Caption) Then
            InvoiceProfile.ModuleCaption = ModuleDefinition.Caption.Trim()
        ElseIf Not String.IsNullOrWhiteSpace(Me.Text) Then
            InvoiceProfile.ModuleCaption = Me.Text.Trim()
        End If

        ' Document types are normalized before the dashboard provider is built from the profile,
        ' so the provider sees the normalized set.
        InvoiceProfile.DocumentTypes = VelratoWorkspaceDocumentModuleOwnershipPolicy.
            NormalizeOwnedDocumentTypes(InvoiceProfile)
        _dashboardProvider = New SilaInvoiceWorkspaceDashboardProvider(InvoiceProfile)
        ApplyWorkspaceAuthorization()
        ConfigureReportCommand()
        CommitInitialDocumentFallbackProjection()
        ReconcileRibbonVisibility()

        ' The dashboard receives CanViewAmounts as it stands after the authorization and report
        ' steps above.
        dashboard.InitializeDashboard(InvoiceProfile.DashboardMode, CanViewAmounts)
        ApplyDashboardAccessState()
        ApplyRibbonLayout()
        ' The flag is raised only while the initial page is selected and is cleared right after.
        _changingPage = True
        VelratoWorkspaceRibbonPageSelectionPolicy.SelectInitialPage(ribbonSalesCommands, GetFirstVisiblePage())
        _changingPage = False
        ' The reference load starts last, after the ribbon and dashboard are set up.
        BeginReferenceLoad()
    End Sub

    Private Sub CommitInitialDocumentFallbackProjection()
        ' The initial projection passes Nothing, zero and the current scope identity. It is
        ' committed before the ribbon visibility is reconciled.
        Dim oProjection = CreateDocumentRibbonProjection(
            Nothing,
            0,
            VelratoWorkspaceAuthorizationService.CurrentScopeIdentity())
        CommitDocumentRibbonProjection(oProjection)
    End Sub

    Private Sub RetryStaleReferenceLoad()
        ' OrElse short-circuits, so MarkStale is reached only when the form is not closing or
        ' disposed and its cancellation is live. IsHandleCreated is checked after MarkStale, so
        ' the gate can be marked stale even when no load is queued.
        If _closing OrElse
           IsDisposed OrElse
           Disposing OrElse
           _lifetimeCancellation Is Nothing OrElse _lifetimeCancellation.IsCancellationRequested OrElse
           Not _referenceLoadGate.MarkStale() OrElse Not IsHandleCreated Then
            Return
        End If

        Try
            ' BeginInvoke posts the reload to the UI thread and returns without waiting. An
            ' InvalidOperationException from the posting call is swallowed, and the retry is
            ' dropped.
            BeginInvoke(New MethodInvoker(AddressOf BeginReferenceLoad))
        Catch lInvalidOperation As InvalidOperationException
            Return
        End Try
    End Sub

    Private Sub ConfigureReportCommand()
        ' The image and caption override the designer values only when supplied, and the caption
        ' is trimmed.
        If ReportSvgImage IsNot Nothing Then
            barSalesReport.ImageOptions.SvgImage = ReportSvgImage
        End If

        If Not String.IsNullOrWhiteSpace(ReportCaption) Then
            barSalesReport.Caption = ReportCaption.Trim()
        End If

        ' CanOpenReport alone drives the button's enabled state, its visibility and all four
        ' report groups.
        barSalesReport.Enabled = CanOpenReport
        barSalesReport.Visibility = If(CanOpenReport, DevExpress.XtraBars.BarItemVisibility.Always, DevExpress.XtraBars.BarItemVisibility.Never)
        groupSalesInvoicesReport.Visible = CanOpenReport
        groupSalesReturnsReport.Visible = CanOpenReport
        groupSalesTemporaryReport.Visible = CanOpenReport
        groupSalesOrdersReport.Visible = CanOpenReport
    End Sub

End Class
