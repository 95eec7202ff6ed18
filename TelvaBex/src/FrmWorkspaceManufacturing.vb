' Runs a manufacturing workspace form made of a DevExpress ribbon, a My Work view and an analytics
' dashboard. Catalog command buttons come from the module definition, and sheet buttons come from
' a sheet table loaded asynchronously. On Load the form applies authorization and builds the
' catalog buttons, then BeginReferenceLoad fetches the allowed sheets and commits them to the
' ribbon through the dynamic ribbon manager. Only after that commit does it mark the workspace
' ready and start the My Work load, the idle auto-load and any deferred dashboard request.
' Dashboard loads all pass through PrepareAnalyticsAsync and PrepareMovementAsync, which share
' cancellation sources, version counters and a pending-load count, so only the newest request
' binds its results. Button clicks go to the owning FrmMain when there is one and are raised as
' events otherwise, and closing the form cancels every load and removes every generated ribbon
' item.
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports System.Threading

Partial Public Class FrmWorkspaceManufacturing
    Implements ISilaWorkspaceModuleRoot, ISilaWorkspaceRefreshableModule, ISilaWorkspaceActivatableModule, ISilaWorkspaceModuleLifecycle, ISilaWorkspacePersistentViewModule

    ''' <summary>
    ''' Document types this workspace owns. The array filters sheet loads, My Work loads,
    ''' fallback-button visibility and which documents OpenExistingDocument will open. It holds the
    ''' single entry 14, so every loop over it runs once.
    ''' </summary>
    Public Shared ReadOnly OwnedDocumentTypes As Integer() = New Integer() {14}

    ''' <summary>
    ''' Notice text that ApplyPageVisibility shows on both My Work and the dashboard when none of
    ''' the three ribbon pages is visible.
    ''' </summary>
    Private Const MyWorkNothingAllowedText As String = "لا توجد عمليات تصنيع أو حركة مواد مسموحة لهذا المستخدم."
    ''' <summary>
    ''' Declared WithEvents so the IndicatorsActivated and MyWorkActivated handlers below are wired
    ''' to it. It also answers which view is visible and which access state applies.
    ''' </summary>
    Private WithEvents _shell As New VelratoWorkspaceModuleShell()
    ''' <summary>
    ''' Created lazily by the MyWorkLoads property. Because of that, CancelMyWorkLoad can run safely
    ''' when no My Work load has ever started.
    ''' </summary>
    Private _myWorkLoads As SilaWorkspaceMyWorkLoadCoordinator
    ''' <summary>
    ''' True while the nothing-allowed notice is on My Work. BeginMyWorkLoad refuses to run while it
    ''' is set, so a load cannot overwrite the notice.
    ''' </summary>
    Private _myWorkNothingAllowedShown As Boolean

    ''' <summary>
    ''' First place GetWorkspaceCommand looks for a document type's command. When this is Nothing or
    ''' has no match, a command is built from ModuleDefinition instead.
    ''' </summary>
    Public Property WorkspaceRibbonCommands As List(Of SilaWorkspaceRibbonCommand)
    Public Property ModuleDefinition As VelratoWorkspaceModuleDefinition Implements ISilaWorkspaceModuleRoot.ModuleDefinition
    ''' <summary>
    ''' Starts True, but ApplyWorkspaceAuthorization ANDs it with the provider's flag and the
    ''' authorization flag. That step can therefore only turn amounts off, never on.
    ''' </summary>
    Public Property CanViewAmounts As Boolean = True

    ''' <summary>
    ''' Sheet buttons created by BuildSheetButtons. They are found again by name on each reload and
    ''' pruned when their sheet disappears.
    ''' </summary>
    Private ReadOnly _generatedSheetButtons As New List(Of BarButtonItem)
    ''' <summary>
    ''' Catalog buttons whose Tag holds their VelratoWorkspaceCommandDefinition.
    ''' FindGeneratedCommandButton and RemoveStaleCommandButtons match them through that Tag's
    ''' source item name.
    ''' </summary>
    Private ReadOnly _generatedCommandButtons As New List(Of BarButtonItem)
    ''' <summary>
    ''' Groups that ResolveCommandGroup creates for source groups it does not know.
    ''' ClearGeneratedCommandButtons removes and disposes them.
    ''' </summary>
    Private ReadOnly _generatedCommandGroups As New List(Of RibbonPageGroup)
    ''' <summary>
    ''' Maps a source group name to the dynamic group made for it, ignoring case, so every command
    ''' of the same source group lands in one group.
    ''' </summary>
    Private ReadOnly _generatedCommandGroupKeys As New Dictionary(Of String, RibbonPageGroup)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Caption per document type, taken from the last sheet projection. GetDocumentCaption falls
    ''' back to the profile's name when an entry is missing or blank.
    ''' </summary>
    Private ReadOnly _documentCaptions As New Dictionary(Of Integer, String)
    Private _dashboardProvider As ISilaWorkspaceDashboardProvider
    Private _profile As VelratoWorkspaceInvoiceProfile
    ''' <summary>
    ''' Lives as long as the form, and every load token is linked to it. FormClosing cancels it and
    ''' sets the field to Nothing, which is why callers check it for Nothing or for a requested
    ''' cancellation.
    ''' </summary>
    Private _lifetimeCancellation As New CancellationTokenSource()
    ''' <summary>
    ''' Replaced by each PrepareAnalyticsAsync call, which first cancels the previous source so the
    ''' older analytics request aborts.
    ''' </summary>
    Private _analyticsCancellation As CancellationTokenSource
    ''' <summary>
    ''' Replaced by each PrepareMovementAsync call, in the same way as the analytics source.
    ''' </summary>
    Private _movementCancellation As CancellationTokenSource
    ''' <summary>
    ''' Incremented when each analytics prepare starts. A prepare whose captured value no longer
    ''' matches drops its result, even if the result arrived.
    ''' </summary>
    Private _analyticsVersion As Integer
    Private _movementVersion As Integer
    ''' <summary>
    ''' Incremented by RefreshDashboardAsync and by LifecycleCancelPendingLoads. A refresh that sees
    ''' a newer value skips its movement stage.
    ''' </summary>
    Private _refreshVersion As Long
    ''' <summary>
    ''' Count of prepares in flight. The dashboard keeps its loading state on while this count is
    ''' above zero.
    ''' </summary>
    Private _pendingLoads As Integer
    ''' <summary>
    ''' Document type the dashboard loads for. Pages other than the material page use 14.
    ''' </summary>
    Private _activeDocumentType As Integer = 14
    ''' <summary>
    ''' Remembered for the material-movements page. Only ExecuteSheetCommand updates it, and only
    ''' with type 15 or 16.
    ''' </summary>
    Private _lastMaterialDocumentType As Integer = 15
    ''' <summary>
    ''' Set True only after a reference load commits, and set False again on closing. My Work loads,
    ''' idle loads and page-change handling all wait for it.
    ''' </summary>
    Private _workspaceReady As Boolean
    ''' <summary>
    ''' Holds the newest dashboard request made before the workspace was ready. BeginReferenceLoad
    ''' consumes it once the sheets are committed.
    ''' </summary>
    Private ReadOnly _deferredLoadCoordinator As New VelratoWorkspaceDeferredLoadCoordinator()
    ''' <summary>
    ''' Keeps the reference load to one run at a time and records whether a load started, completed,
    ''' failed or went stale.
    ''' </summary>
    Private ReadOnly _referenceLoadGate As New VelratoWorkspaceReferenceLoadGate()
    Private ReadOnly _dynamicRibbonManager As New SilaWorkspaceDynamicRibbonManager()
    Private _closing As Boolean
    Private ReadOnly _autoLoadEligibility As New SilaWorkspaceAutoLoadEligibility()
    ''' <summary>
    ''' Two-stage auto-load. It prepares the analytics, then the movement page, and commits both
    ''' together only if CanCommitAutoReveal still approves the analytics payload.
    ''' </summary>
    Private ReadOnly _autoReveal As New SilaWorkspaceAutoRevealSequence(Of AutoAnalyticsPayload, VelratoWorkspaceMovementPage) With {
            .PrepareAnalyticsAsync = AddressOf PrepareAutoAnalyticsAsync,
            .PrepareMovementAsync = AddressOf PrepareAutoMovementAsync,
            .CanCommit = AddressOf CanCommitAutoReveal,
            .CommitReveal = AddressOf CommitAutoReveal}
    ''' <summary>
    ''' Set while code changes the selected ribbon page, so SelectedPageChanged does not treat the
    ''' change as a user action.
    ''' </summary>
    Private _changingPage As Boolean
    ''' <summary>
    ''' Taken from the authorization snapshot. Every dashboard load and the dashboard's access state
    ''' depend on it.
    ''' </summary>
    Private _canViewDashboard As Boolean

    ''' <summary>
    ''' Keeps an analytics snapshot together with the context it was loaded for. CanCommitAutoReveal
    ''' can then check that the context still matches the dashboard.
    ''' </summary>
    Private NotInheritable Class AutoAnalyticsPayload
        Public Property Snapshot As VelratoWorkspaceDashboardSnapshot
        Public Property Context As SilaWorkspaceDashboardContext
    End Class

    ''' <summary>
    ''' Stored as the Tag of each sheet button, carrying everything ExecuteSheetCommand needs to
    ''' open a new document.
    ''' </summary>
    Private NotInheritable Class ManufacturingSheetCommand
        Public Property DocumentType As Integer
        Public Property SheetID As Integer
        Public Property SheetName As String
        Public Property AllowMultiple As Boolean
    End Class

    ''' <summary>
    ''' Commands with these source names sort ahead of the other commands in their group when
    ''' BuildCatalogCommands orders a group.
    ''' </summary>
    Private Shared ReadOnly ManufacturingFixedCommandNames As String() = {
        "BarGarmetraAmal",
        "BarGarmetraAmalHaraka",
        "BarTarkeba",
        "BarFatoraEntaj",
        "BarOrderQueueProduce",
        "BarOrderProductionTracking"}

    ''' <summary>
    ''' The StyleChanged subscription made here is removed again in the Disposed handler.
    ''' ApplyWorkspaceTheme sets the first colours before the form loads.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        _shell.Attach(viewTabs, pageMyWork, Nothing, pageIndicators)
        AddHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
        ApplyWorkspaceTheme()
    End Sub

    ''' <summary>
    ''' Key for the active-load scheduler, the idle coordinator, the execution gate and the cache
    ''' keys. Without a module key it uses the form's runtime type name.
    ''' </summary>
    Private ReadOnly Property SchedulerModuleKey As String
        Get
            If ModuleDefinition IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(ModuleDefinition.Key) Then Return ModuleDefinition.Key
            Return MyBase.GetType().FullName
        End Get
    End Property

#Region "MyWork"
    Private ReadOnly Property MyWorkLoads As SilaWorkspaceMyWorkLoadCoordinator
        Get
            If _myWorkLoads Is Nothing Then _myWorkLoads = New SilaWorkspaceMyWorkLoadCoordinator(myWork)
            Return _myWorkLoads
        End Get
    End Property

    Private Sub CancelMyWorkLoad()
        If _myWorkLoads IsNot Nothing Then _myWorkLoads.Cancel()
    End Sub

    ''' <summary>
    ''' Starts a load only when every condition holds. The workspace must be ready and not closing,
    ''' the My Work view visible, no load running, the data stale and this module active in the
    ''' scheduler.
    ''' </summary>
    Private Sub RefreshMyWorkIfStale()
        If Not _workspaceReady OrElse _closing OrElse IsDisposed OrElse Disposing OrElse
           Not _shell.IsMyWorkVisibleView OrElse MyWorkLoads.IsLoading OrElse Not MyWorkLoads.IsStale OrElse
           Not SilaWorkspaceActiveLoadScheduler.IsActiveModule(SchedulerModuleKey) Then Return
        BeginMyWorkLoad()
    End Sub

    ''' <summary>
    ''' Uses the lifetime token, so closing the form cancels the load. It returns early while the
    ''' nothing-allowed notice is shown, so the notice stays on screen.
    ''' </summary>
    Private Async Sub BeginMyWorkLoad()
        If _closing OrElse IsDisposed OrElse Disposing OrElse Not _workspaceReady OrElse myWork Is Nothing OrElse
           _lifetimeCancellation Is Nothing OrElse _lifetimeCancellation.IsCancellationRequested OrElse
           _myWorkNothingAllowedShown Then Return
        Await MyWorkLoads.LoadAsync(_lifetimeCancellation.Token,
                                    Function(token) SilaWorkspaceMyWorkDataService.LoadInvoiceMyWorkAsync(OwnedDocumentTypes, False, False, token, Nothing),
                                    Nothing)
    End Sub

    ''' <summary>
    ''' Rebuilds the quick-new list from sheet buttons that are enabled and not hidden, ordered by
    ''' document type and then sheet id. For example, type-14 sheets 7 and 3 produce rows for 3 and
    ''' then 7.
    ''' </summary>
    Private Sub RefreshMyWorkQuickNew()
        If myWork Is Nothing OrElse myWork.IsDisposed OrElse _closing Then Return
        Dim dt As New DataTable()
        dt.Columns.Add("SheetID", GetType(Long))
        dt.Columns.Add("DocumentType", GetType(Integer))
        dt.Columns.Add("Caption", GetType(String))
        For Each candidate In _generatedSheetButtons.Where(Function(item) item IsNot Nothing AndAlso
                                                 item.Enabled AndAlso
                                                 item.Visibility <> BarItemVisibility.Never).
                                         Select(Function(item) TryCast(item.Tag, ManufacturingSheetCommand)).
                                         Where(Function(item) item IsNot Nothing).
                                         OrderBy(Function(item) item.DocumentType).ThenBy(Function(item) item.SheetID)
            ' Appending an empty string turns a Nothing sheet name into an empty string before
            ' Trim, so Trim cannot throw.
            dt.Rows.Add(CLng(candidate.SheetID), candidate.DocumentType, "جديد في دفتر " & (candidate.SheetName & "").Trim())
        Next
        myWork.BindQuickNew(dt)
    End Sub

    ''' <summary>
    ''' With nothingAllowed set, it clears the KPIs, documents and quick-new list and shows the
    ''' notice. Otherwise it clears a notice only if this method put it there, leaving error notices
    ''' alone.
    ''' </summary>
    Private Sub ShowMyWorkWithoutCommands(ByVal nothingAllowed As Boolean)
        If myWork Is Nothing OrElse myWork.IsDisposed Then Return
        If nothingAllowed Then
            _myWorkNothingAllowedShown = True
            myWork.HideKpis()
            myWork.BindDocuments(Nothing)
            myWork.BindQuickNew(Nothing)
            myWork.ShowNotice(MyWorkNothingAllowedText, False)
        ElseIf _myWorkNothingAllowedShown Then
            _myWorkNothingAllowedShown = False
            myWork.ClearNotice()
        End If
    End Sub

    ''' <summary>
    ''' Cancellation shows nothing. Clearing the flag lets a later ReloadRequested start My Work
    ''' again once the workspace is ready.
    ''' </summary>
    Private Sub ShowMyWorkReferenceError(ByVal ex As Exception)
        If myWork Is Nothing OrElse myWork.IsDisposed OrElse TypeOf ex Is OperationCanceledException Then Return
        _myWorkNothingAllowedShown = False
        myWork.ShowNotice("تعذر تحميل دفاتر التصنيع. " &
                          VelratoFailureDiagnostics.CustomerMessage(ex.Message, "أعد المحاولة."), True)
    End Sub

    ''' <summary>
    ''' Before the workspace is ready, a reload request restarts the reference load only when the
    ''' gate reports a restart is needed; otherwise it is ignored. After that point it reloads My
    ''' Work.
    ''' </summary>
    Private Sub myWork_ReloadRequested() Handles myWork.ReloadRequested
        If _closing OrElse IsDisposed OrElse Disposing Then Return
        If Not _workspaceReady Then
            If _referenceLoadGate.NeedsRestart Then
                myWork.ClearNotice()
                BeginReferenceLoad()
            End If
            Return
        End If
        BeginMyWorkLoad()
    End Sub

    ''' <summary>
    ''' The sheet id comes in as Long. Values outside 1 to Integer.MaxValue are dropped before CInt,
    ''' which would overflow on them. A sheet without a button leaves the title empty, so
    ''' OpenExistingDocument uses the document caption.
    ''' </summary>
    Private Sub myWork_DocumentOpenRequested(documentType As Integer, documentId As Long, sheetId As Long) Handles myWork.DocumentOpenRequested
        If _closing OrElse IsDisposed OrElse Disposing OrElse sheetId <= 0 OrElse
           sheetId > Integer.MaxValue Then Return
        Dim resolvedSheetId As Integer = CInt(sheetId)
        Dim sheet = _generatedSheetButtons.Select(Function(item) TryCast(item.Tag, ManufacturingSheetCommand)).
            FirstOrDefault(Function(candidate) candidate IsNot Nothing AndAlso candidate.SheetID = resolvedSheetId)
        OpenExistingDocument(documentType, resolvedSheetId, documentId, If(sheet Is Nothing, String.Empty, sheet.SheetName))
    End Sub

    Private Sub myWork_QuickNewRequested(sheetId As Long, documentType As Integer) Handles myWork.QuickNewRequested
        If _closing OrElse IsDisposed OrElse Disposing Then Return
        ' Builds the same name BuildSheetButtons gives the button, so the request reaches the
        ' current ribbon item. For example, sheet 42 becomes "barWorkspaceManufacturingSheet42".
        Dim itemName As String = "barWorkspaceManufacturingSheet" & sheetId.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim barItem = SilaWorkspaceDynamicRibbonManager.FindGeneratedItemByKey(_generatedSheetButtons, itemName)
        ' Quick-new obeys the same enabled and visible state as the ribbon button itself.
        If barItem Is Nothing OrElse Not barItem.Enabled OrElse
           barItem.Visibility = BarItemVisibility.Never Then Return
        ExecuteSheetCommand(TryCast(barItem.Tag, ManufacturingSheetCommand))
    End Sub
#End Region

#Region "Events"
    Public Event DocumentRequested(ownerForm As Form, documentType As Integer, title As String, selectedID As Long, sheetID As Integer)
    Public Event CommandRequested(ownerForm As Form, command As VelratoWorkspaceCommandDefinition)
#End Region

#Region "Workspace Detailed Layout"
    ''' <summary>
    ''' Order matters here. The profile comes before the provider, the provider before authorization
    ''' (which reads the provider's amount flag), and page visibility before the first page is
    ''' chosen. The sheet load starts last.
    ''' </summary>
    Private Sub FrmWorkspaceManufacturing_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        _profile = VelratoWorkspaceInvoiceProfile.CreateManufacturing()

        Dim owner As FrmMain = TryCast(Me.Owner, FrmMain)
        ' Fills ModuleDefinition from the owner only when the caller has not already set it.
        If ModuleDefinition Is Nothing AndAlso owner IsNot Nothing Then _
            ModuleDefinition = owner.GetWorkspaceCatalogModule("Manufacturing")

        If ModuleDefinition IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(ModuleDefinition.Caption) Then _
            _profile.ModuleCaption = ModuleDefinition.Caption.Trim()

        _dashboardProvider = New SilaInvoiceWorkspaceDashboardProvider(_profile)
        ' Must follow the provider's creation, because narrowing CanViewAmounts reads
        ' _dashboardProvider.
        ApplyWorkspaceAuthorization()

        ' The dashboard is initialized with the amount flag authorization has already narrowed.
        dashboard.InitializeDashboard(VelratoWorkspaceDashboardMode.Manufacturing, CanViewAmounts)
        ApplyDashboardAccessState()
        BuildCatalogCommands()
        ApplyPageVisibility()
        ApplyRibbonLayout()
        ' Takes the first visible page in the order work orders, manufacturing, material
        ' movements. The flag keeps this programmatic selection out of SelectedPageChanged.
        Dim firstPage = {pageWorkOrders, pageManufacturing, pageMaterialMovements}.FirstOrDefault(Function(page) page.Visible)
        _changingPage = True
        VelratoWorkspaceRibbonPageSelectionPolicy.SelectInitialPage(ribbonManufacturing, firstPage)
        _changingPage = False
        BeginReferenceLoad()
    End Sub

    ''' <summary>
    ''' Schedules one more reference load through BeginInvoke, so it runs after the current load has
    ''' unwound. It does nothing when closing, when the form has no handle, or when the gate refuses
    ''' to mark the load stale.
    ''' </summary>
    Private Sub RetryStaleReferenceLoad()
        If _closing OrElse IsDisposed OrElse Disposing OrElse _lifetimeCancellation Is Nothing OrElse
           _lifetimeCancellation.IsCancellationRequested OrElse
           Not _referenceLoadGate.MarkStale() OrElse Not IsHandleCreated Then Return
        Try
            ' An InvalidOperationException here is swallowed, so a handle destroyed after the
            ' check does not break the caller.
            BeginInvoke(New MethodInvoker(AddressOf BeginReferenceLoad))
        Catch ex As InvalidOperationException
        End Try
    End Sub

    ''' <summary>
    ''' Validation runs before layout is suspended, so a bad table throws before any button changes.
    ''' The Finally block resumes layout even if building the buttons fails.
    ''' </summary>
    Private Sub CommitSheetProjection(ByVal sheets As DataTable)
        ValidateSheetProjection(sheets)
        ribbonManufacturing.SuspendLayout()
        Try
            BuildSheetButtons(sheets)
            HideDocumentFallbacksWithSheets(sheets)
        Finally
            ribbonManufacturing.ResumeLayout(False)
        End Try
    End Sub

    ''' <summary>
    ''' A Nothing table is allowed and means there are no sheets. A missing column throws, and
    ''' BeginReferenceLoad's catch turns that into a failed load.
    ''' </summary>
    Private Shared Sub ValidateSheetProjection(ByVal sheets As DataTable)
        If sheets Is Nothing Then Return
        For Each required In {"DocumentType", "DocumentTypeName", "SheetID", "SheetName"}
            If Not sheets.Columns.Contains(required) Then _
                Throw New InvalidOperationException("Manufacturing sheet projection is missing column " & required & ".")
        Next
    End Sub

    ''' <summary>
    ''' Hides a document type's catalog fallback buttons once it has at least one sheet, so the
    ''' sheet buttons take their place. For example, a row with DocumentType=14 hides every catalog
    ''' button that maps to 14.
    ''' </summary>
    Private Sub HideDocumentFallbacksWithSheets(ByVal sheets As DataTable)
        For Each documentType In OwnedDocumentTypes
            Dim hasSheets As Boolean = sheets IsNot Nothing AndAlso sheets.Columns.Contains("DocumentType") AndAlso
                                       sheets.Select("DocumentType=" & documentType.ToString(Globalization.CultureInfo.InvariantCulture)).Length > 0
            SetDocumentFallbackVisibility(documentType, Not hasSheets)
        Next
    End Sub

    ''' <summary>
    ''' Makes every fallback visible again. It runs after a catalog build and on a failed sheet
    ''' load, so the documents stay reachable without sheet buttons.
    ''' </summary>
    Private Sub RestoreDocumentFallbacks()
        For Each documentType In OwnedDocumentTypes
            SetDocumentFallbackVisibility(documentType, True)
        Next
    End Sub

    ''' <summary>
    ''' Matches buttons through GetManufacturingDocumentType. Buttons that map to 0 are never
    ''' touched.
    ''' </summary>
    Private Sub SetDocumentFallbackVisibility(ByVal documentType As Integer, ByVal visible As Boolean)
        For Each barItem In _generatedCommandButtons
            Dim command = TryCast(barItem.Tag, VelratoWorkspaceCommandDefinition)
            If command IsNot Nothing AndAlso GetManufacturingDocumentType(command) = documentType Then _
                barItem.Visibility = If(visible, BarItemVisibility.Always, BarItemVisibility.Never)
        Next
    End Sub

    ''' <summary>
    ''' For each owned type with a visible command, it takes that type's rows sorted by SheetID and
    ''' uses the first row's DocumentTypeName as the caption, or the profile name. It then retitles
    ''' the group and creates or reuses one button per sheet. Generated buttons whose names were not
    ''' seen are removed at the end.
    ''' </summary>
    Private Sub BuildSheetButtons(ByVal sheets As DataTable)
        _documentCaptions.Clear()
        Dim sheetGroups As RibbonPageGroup() = {groupManufacturingBooks, groupMaterialIssueBooks, groupMaterialReceiptBooks}
        Dim activeItemNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        For Each documentType In OwnedDocumentTypes
            Dim command = GetWorkspaceCommand(documentType)
            ' A type without a visible command gets no caption entry and no buttons, and its
            ' earlier sheet buttons are removed as stale.
            If command Is Nothing OrElse Not command.Visible Then Continue For
            ' The filter number is formatted with the invariant culture so the DataTable
            ' expression stays parseable.
            Dim rows = If(sheets Is Nothing, Array.Empty(Of DataRow)(), sheets.Select("DocumentType=" & documentType.ToString(Globalization.CultureInfo.InvariantCulture), "SheetID"))
            Dim caption = If(rows.Length = 0, String.Empty, Convert.ToString(rows(0)("DocumentTypeName")).Trim())
            If caption.Length = 0 Then caption = _profile.GetFallbackDocumentName(documentType)
            _documentCaptions(documentType) = caption

            Dim targetGroup = GetSheetGroup(documentType)
            ' A type with no group keeps its caption entry but gets no buttons.
            If targetGroup Is Nothing Then Continue For
            targetGroup.Text = "دفاتر " & caption

            For Each row In rows
                Dim sheetId As Integer = Convert.ToInt32(row("SheetID"), Globalization.CultureInfo.InvariantCulture)
                Dim sheetName As String = Convert.ToString(row("SheetName")).Trim()
                ' The name depends only on the sheet id, so a sheet keeps the same button across
                ' reloads.
                Dim itemName As String = "barWorkspaceManufacturingSheet" & sheetId.ToString(Globalization.CultureInfo.InvariantCulture)
                activeItemNames.Add(itemName)
                Dim item = SilaWorkspaceDynamicRibbonManager.FindGeneratedItemByKey(_generatedSheetButtons, itemName)
                If item Is Nothing Then
                    ' New ids start past the ribbon's MaxItemId, and MaxItemId is then moved
                    ' forward, so later items do not reuse the id.
                    item = New BarButtonItem() With {
                        .Id = ribbonManufacturing.MaxItemId + 1,
                        .Name = itemName,
                        .LargeWidth = 104,
                        .RibbonStyle = RibbonItemStyles.All}
                    ribbonManufacturing.MaxItemId = item.Id + 1
                    AddHandler item.ItemClick, AddressOf SheetButton_ItemClick
                    ribbonManufacturing.Items.Add(item)
                    _generatedSheetButtons.Add(item)
                End If

                ' Caption, enabled state and Tag are rewritten on every build, so click handlers
                ' read current values even for buttons that were reused.
                item.Caption = sheetName
                item.Enabled = command.Enabled
                item.Tag = New ManufacturingSheetCommand() With {
                    .DocumentType = documentType,
                    .SheetID = sheetId,
                    .SheetName = sheetName,
                    .AllowMultiple = command.AllowMultiple}
                ' Uses the command's images first and the module's images when the command has
                ' none.
                VelratoWorkspaceRibbonReducePolicy.ApplyItemIcon(item, command.SvgImage, command.RasterImage,
                                                              If(ModuleDefinition Is Nothing, Nothing, ModuleDefinition.SvgImage),
                                                              If(ModuleDefinition Is Nothing, Nothing, ModuleDefinition.RasterImage))
                item.ImageOptions.SvgImageSize = Size.Empty
                ' Moves the link into the target group and out of the other sheet groups.
                SilaWorkspaceDynamicRibbonManager.MoveItemLink(sheetGroups, targetGroup, item)
            Next
        Next
        ' Removes sheet buttons that are no longer active from the ribbon and the three sheet
        ' groups, with DetachGeneratedSheetButton unhooking each click handler.
        SilaWorkspaceDynamicRibbonManager.RemoveStaleItems(ribbonManufacturing, _generatedSheetButtons, activeItemNames, sheetGroups, AddressOf DetachGeneratedSheetButton)
    End Sub

    Private Sub DetachGeneratedSheetButton(ByVal item As BarButtonItem)
        If item IsNot Nothing Then RemoveHandler item.ItemClick, AddressOf SheetButton_ItemClick
    End Sub

    ''' <summary>
    ''' Walks the groups by DisplayOrder. It keeps commands that are allowed, have a source item and
    ''' are not foreign orders, putting the fixed names first and then sorting by ItemOrder. Each
    ''' source name is placed once, and at the end it prunes unused buttons and shows all fallbacks,
    ''' which a later sheet projection may hide.
    ''' </summary>
    Private Sub BuildCatalogCommands()
        If ModuleDefinition Is Nothing OrElse ModuleDefinition.Groups Is Nothing Then Return
        Dim activeSourceNames As HashSet(Of String) = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        For Each groupDefinition In ModuleDefinition.Groups.
            Where(Function(group) group IsNot Nothing AndAlso group.Commands IsNot Nothing).
            OrderBy(Function(group) group.DisplayOrder)

            Dim commands As List(Of VelratoWorkspaceCommandDefinition) = groupDefinition.Commands.
                Where(Function(command) command IsNot Nothing AndAlso command.Allowed AndAlso
                                        command.SourceItem IsNot Nothing AndAlso
                                        Not IsForeignOrderCommand(command.SourceItem.Name)).
                OrderBy(Function(command) If(IsFixedManufacturingCommand(command.SourceItem.Name), 0, 1)).
                ThenBy(Function(command) command.ItemOrder).ToList()
            ' A group with no command left after filtering creates no ribbon group.
            If commands.Count = 0 Then Continue For

            Dim group = ResolveCommandGroup(groupDefinition, commands)
            If group Is Nothing Then Continue For

            For Each command As VelratoWorkspaceCommandDefinition In commands
                ' A source name already placed by an earlier group is skipped, so the earliest
                ' group by DisplayOrder wins.
                If Not activeSourceNames.Add(command.SourceItem.Name) Then Continue For
                ' The group-level choice can be overridden for each command, for example sending a
                ' report command to the reports group.
                Dim targetGroup = ResolveCommandGroupForCommand(groupDefinition, command, group)
                Dim item = FindGeneratedCommandButton(command.SourceItem.Name)
                If item Is Nothing Then
                    item = New BarButtonItem() With {
                        .Id = ribbonManufacturing.MaxItemId + 1,
                        .Name = "barWorkspaceManufacturingCommand" & command.SourceItem.Name,
                        .LargeWidth = 104}
                    ribbonManufacturing.MaxItemId = item.Id + 1
                    AddHandler item.ItemClick, AddressOf CatalogCommand_ItemClick
                    ribbonManufacturing.Items.Add(item)
                    _generatedCommandButtons.Add(item)
                End If

                item.Caption = command.Caption
                item.RibbonStyle = VelratoWorkspaceRibbonReducePolicy.AllowAllSizes(command.RibbonStyle)
                item.Enabled = command.Enabled
                ' Resets visibility because a previous sheet projection may have hidden this
                ' button as a fallback.
                item.Visibility = BarItemVisibility.Always
                item.Tag = command
                item.ImageOptions.SvgImage = command.SvgImage
                ' The raster image is set only when there is no SVG image.
                If command.SvgImage Is Nothing Then item.ImageOptions.Image = command.RasterImage

                ' Passes all nine groups so a command whose target group changed loses its link in
                ' the old group.
                SilaWorkspaceDynamicRibbonManager.MoveItemLink(
                    {
                        groupWorkOrderOperations, groupWorkOrderReports, groupWorkOrderAdditional,
                        groupManufacturingTemplates, groupManufacturingBooks, groupManufacturingAdditional,
                        groupMaterialIssueBooks, groupMaterialReceiptBooks, groupMaterialAdditional},
                    targetGroup, item)
                ' Makes sure a link exists before the per-command BeginGroup flag and link style
                ' are applied to it.
                Dim link = FindItemLink(targetGroup, item)
                If link Is Nothing Then link = targetGroup.ItemLinks.Add(item)
                link.BeginGroup = command.BeginGroup
                VelratoWorkspaceRibbonReducePolicy.ApplyLinkStyle(link, command.RibbonStyle)
            Next
        Next

        ' Buttons whose source name was not placed in this build are disposed.
        RemoveStaleCommandButtons(activeSourceNames)
        RestoreDocumentFallbacks()
    End Sub

    ''' <summary>
    ''' Compares case-insensitively. A blank or Nothing name returns False.
    ''' </summary>
    Private Shared Function IsFixedManufacturingCommand(ByVal commandName As String) As Boolean
        If String.IsNullOrWhiteSpace(commandName) Then Return False
        For Each name As String In ManufacturingFixedCommandNames
            If String.Equals(name, commandName, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Private Function FindGeneratedCommandButton(ByVal sourceName As String) As BarButtonItem
        For Each item In _generatedCommandButtons
            Dim command = TryCast(item.Tag, VelratoWorkspaceCommandDefinition)
            If command IsNot Nothing AndAlso command.SourceItem IsNot Nothing AndAlso
               String.Equals(command.SourceItem.Name, sourceName, StringComparison.OrdinalIgnoreCase) Then Return item
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Matches by reference, so a link is found only for this exact item instance.
    ''' </summary>
    Private Shared Function FindItemLink(ByVal group As RibbonPageGroup, ByVal item As BarItem) As BarItemLink
        If group Is Nothing OrElse item Is Nothing Then Return Nothing
        For index As Integer = 0 To group.ItemLinks.Count - 1
            Dim link = group.ItemLinks(index)
            If link IsNot Nothing AndAlso Object.ReferenceEquals(link.Item, item) Then Return link
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Walks backwards so that RemoveAt does not shift items the loop has not reached. A button
    ''' whose Tag has no command or source item counts as having an empty name. Each removed button
    ''' is unlinked from every group on the three pages before being disposed.
    ''' </summary>
    Private Sub RemoveStaleCommandButtons(ByVal activeSourceNames As HashSet(Of String))
        For index As Integer = _generatedCommandButtons.Count - 1 To 0 Step -1
            Dim item = _generatedCommandButtons(index)
            Dim command = TryCast(item.Tag, VelratoWorkspaceCommandDefinition)
            Dim sourceName = If(command Is Nothing OrElse command.SourceItem Is Nothing, String.Empty, command.SourceItem.Name)
            If activeSourceNames.Contains(sourceName) Then Continue For
            RemoveHandler item.ItemClick, AddressOf CatalogCommand_ItemClick
            For Each page In {pageWorkOrders, pageManufacturing, pageMaterialMovements}
                For groupIndex As Integer = 0 To page.Groups.Count - 1
                    SilaWorkspaceDynamicRibbonManager.RemoveItemLink(page.Groups(groupIndex), item)
                Next
            Next
            ribbonManufacturing.Items.Remove(item)
            item.Dispose()
            _generatedCommandButtons.RemoveAt(index)
        Next
    End Sub

    ''' <summary>
    ''' Uses DocumentInfo's type when it is an owned type, otherwise maps the source name
    ''' "BarFatoraEntaj" to 14, and otherwise returns 0. For example, a command with DocumentInfo
    ''' type 15 falls through to the name check.
    ''' </summary>
    Private Shared Function GetManufacturingDocumentType(ByVal command As VelratoWorkspaceCommandDefinition) As Integer
        Dim documents = OwnedDocumentTypes
        If command Is Nothing Then Return 0
        If command.DocumentInfo IsNot Nothing AndAlso
           documents.Contains(command.DocumentInfo.DocumentType) Then Return command.DocumentInfo.DocumentType
        If command.SourceItem Is Nothing Then Return 0

        Select Case command.SourceItem.Name
            Case "BarFatoraEntaj"
                Return 14
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Three known source group names map to fixed groups. For example, a GarmetraAmal group whose
    ''' command names all contain Haraka or Report goes to reports, and otherwise to operations. For
    ''' other names it reuses the keyed dynamic group or creates one on the page InferCommandPage
    ''' picks.
    ''' </summary>
    Private Function ResolveCommandGroup(ByVal sourceGroup As VelratoWorkspaceCommandGroupDefinition,
                                         ByVal commands As IList(Of VelratoWorkspaceCommandDefinition)) As RibbonPageGroup
        Dim sourceGroupName As String = If(sourceGroup.SourceGroupName, String.Empty)
        Select Case True
            Case String.Equals(sourceGroupName, "RibbonPageGroup_GarmetraAmal", StringComparison.OrdinalIgnoreCase)
                Dim reportCommands = commands.All(Function(command) IsReportCommand(command.SourceItem.Name))
                Return If(reportCommands, groupWorkOrderReports, groupWorkOrderOperations)
            Case String.Equals(sourceGroupName, "RibbonPageGroup_Factory", StringComparison.OrdinalIgnoreCase)
                Return If(commands.Any(Function(command) String.Equals(command.SourceItem.Name,
                                                                        "BarTarkeba",
                                                                        StringComparison.OrdinalIgnoreCase)),
                          groupManufacturingTemplates,
                          groupManufacturingAdditional)
            Case String.Equals(sourceGroupName, "RibbonPageGroup_MakhzonFatora", StringComparison.OrdinalIgnoreCase)
                Return groupMaterialAdditional
        End Select

        Dim key = (If(sourceGroupName, String.Empty)).Trim()
        If key.Length > 0 AndAlso _generatedCommandGroupKeys.ContainsKey(key) Then Return _generatedCommandGroupKeys(key)
        Dim targetPage = InferCommandPage(commands)
        ' Names follow the number of dynamic groups so far, so the first is
        ' groupWorkspaceManufacturingDynamic0. A blank caption gets the default text.
        Dim group = New RibbonPageGroup() With {
            .Name = "groupWorkspaceManufacturingDynamic" & _generatedCommandGroups.Count.ToString(Globalization.CultureInfo.InvariantCulture),
            .Text = If(String.IsNullOrWhiteSpace(sourceGroup.Caption), "عمليات إضافية", sourceGroup.Caption.Trim())}
        targetPage.Groups.Add(group)
        _generatedCommandGroups.Add(group)
        ' Groups with a blank source name are not keyed, so each such group definition creates a
        ' new group.
        If key.Length > 0 Then _generatedCommandGroupKeys(key) = group
        Return group
    End Function

    ''' <summary>
    ''' Refines the choice per command only for the GarmetraAmal and Factory groups. Every other
    ''' group keeps the group-level result.
    ''' </summary>
    Private Function ResolveCommandGroupForCommand(ByVal sourceGroup As VelratoWorkspaceCommandGroupDefinition,
                                                    ByVal command As VelratoWorkspaceCommandDefinition,
                                                    ByVal defaultGroup As RibbonPageGroup) As RibbonPageGroup
        If sourceGroup Is Nothing OrElse command Is Nothing OrElse command.SourceItem Is Nothing Then Return defaultGroup

        Dim sourceGroupName As String = If(sourceGroup.SourceGroupName, String.Empty)
        Dim sourceName As String = If(command.SourceItem.Name, String.Empty)
        Select Case True
            Case String.Equals(sourceGroupName, "RibbonPageGroup_GarmetraAmal", StringComparison.OrdinalIgnoreCase)
                Return If(IsReportCommand(sourceName), groupWorkOrderReports, groupWorkOrderOperations)
            Case String.Equals(sourceGroupName, "RibbonPageGroup_Factory", StringComparison.OrdinalIgnoreCase)
                Return If(String.Equals(sourceName, "BarTarkeba", StringComparison.OrdinalIgnoreCase),
                          groupManufacturingTemplates, groupManufacturingAdditional)
            Case Else
                Return defaultGroup
        End Select
    End Function

    ''' <summary>
    ''' The first command with a recognised name decides the page: GarmetraAmal leads to work
    ''' orders, and Sarf or Estelam lead to material movements. Because GarmetraAmal is tested
    ''' first, a name containing both goes to work orders, and with no match the page is
    ''' manufacturing.
    ''' </summary>
    Private Function InferCommandPage(ByVal commands As IEnumerable(Of VelratoWorkspaceCommandDefinition)) As RibbonPage
        For Each command As VelratoWorkspaceCommandDefinition In commands
            If command Is Nothing OrElse command.SourceItem Is Nothing Then Continue For
            Dim sourceName = command.SourceItem.Name
            If sourceName.IndexOf("GarmetraAmal", StringComparison.OrdinalIgnoreCase) >= 0 Then Return pageWorkOrders
            If sourceName.IndexOf("Sarf", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
               sourceName.IndexOf("Estelam", StringComparison.OrdinalIgnoreCase) >= 0 Then Return pageMaterialMovements
        Next
        Return pageManufacturing
    End Function

    ''' <summary>
    ''' Returns True under the same conditions in which GetManufacturingDocumentType returns a
    ''' non-zero type.
    ''' </summary>
    Private Shared Function IsOwnedBookCommand(ByVal command As VelratoWorkspaceCommandDefinition) As Boolean
        Dim documents = OwnedDocumentTypes
        If command Is Nothing Then Return False
        If command.DocumentInfo IsNot Nothing AndAlso
           documents.Contains(command.DocumentInfo.DocumentType) Then Return True
        If command.SourceItem Is Nothing Then Return False
        Select Case command.SourceItem.Name
            Case "BarFatoraEntaj"
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Commands with these two source names are left out of the catalog build entirely.
    ''' </summary>
    Private Shared Function IsForeignOrderCommand(ByVal sourceName As String) As Boolean
        Return String.Equals(sourceName, "BarFatoraGarmetraPayNo", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(sourceName, "BarFatoraGarmetraShraNo", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Matches substrings case-insensitively, so any name containing Haraka or Report counts.
    ''' </summary>
    Private Shared Function IsReportCommand(ByVal sourceName As String) As Boolean
        Return sourceName.IndexOf("Haraka", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
               sourceName.IndexOf("Report", StringComparison.OrdinalIgnoreCase) >= 0
    End Function

    ''' <summary>
    ''' Reconciles which ribbon items and pages are visible. If all three pages end up hidden, it
    ''' shows the notice on the dashboard and My Work; if not, it clears a notice this code showed
    ''' earlier. The layout is reapplied because the set of visible pages may have changed.
    ''' </summary>
    Private Sub ApplyPageVisibility()
        SilaWorkspaceRibbonVisibilityPolicy.ReconcileRibbon(ribbonManufacturing, True)
        VelratoWorkspaceRibbonReducePolicy.Apply(ribbonManufacturing)
        Dim nothingAllowed As Boolean = Not pageWorkOrders.Visible AndAlso
                                        Not pageManufacturing.Visible AndAlso
                                        Not pageMaterialMovements.Visible
        If nothingAllowed AndAlso dashboard IsNot Nothing Then
            dashboard.ShowError(MyWorkNothingAllowedText)
        End If
        ShowMyWorkWithoutCommands(nothingAllowed)
        ApplyRibbonLayout()
    End Sub

    Private Sub SheetButton_ItemClick(sender As Object, e As ItemClickEventArgs)
        ExecuteSheetCommand(TryCast(e.Item.Tag, ManufacturingSheetCommand))
    End Sub

    ''' <summary>
    ''' With initialSelection it selects the first visible page; otherwise it only makes sure some
    ''' valid page is selected. ActivateSelectedPage is called directly because the flag makes
    ''' SelectedPageChanged ignore the change. With no visible page nothing changes.
    ''' </summary>
    Private Sub SelectFirstVisiblePage(Optional ByVal initialSelection As Boolean = False)
        Dim firstPage = {pageWorkOrders, pageManufacturing, pageMaterialMovements}.FirstOrDefault(Function(page) page.Visible)
        If firstPage Is Nothing Then Return
        _changingPage = True
        If initialSelection Then
            VelratoWorkspaceRibbonPageSelectionPolicy.SelectInitialPage(ribbonManufacturing, firstPage)
        Else
            VelratoWorkspaceRibbonPageSelectionPolicy.EnsureValidSelection(ribbonManufacturing)
        End If
        _changingPage = False
        ActivateSelectedPage()
    End Sub

    ''' <summary>
    ''' Checks the sheet permission again against a refreshed snapshot at click time, and no
    ''' snapshot means no access. It records the document type for the dashboard, then opens a new
    ''' document with record id 0 through FrmMain or the event.
    ''' </summary>
    Private Sub ExecuteSheetCommand(command As ManufacturingSheetCommand)
        If command Is Nothing Then Return
        Dim snapshot = If(ModuleDefinition Is Nothing, Nothing, ModuleDefinition.Authorization)
        If snapshot IsNot Nothing Then snapshot = snapshot.Refresh()
        If snapshot Is Nothing OrElse Not snapshot.IsSheetAllowed(command.SheetID) Then Return

        _activeDocumentType = command.DocumentType
        If command.DocumentType = 15 OrElse command.DocumentType = 16 Then _lastMaterialDocumentType = command.DocumentType
        Dim owner As FrmMain = TryCast(Me.Owner, FrmMain)
        If owner IsNot Nothing Then
            owner.OpenWorkspaceFatoraDocument(Me, command.DocumentType, command.SheetName, 0, command.SheetID, command.AllowMultiple)
        Else
            RaiseEvent DocumentRequested(Me, command.DocumentType, command.SheetName, 0, command.SheetID)
        End If
    End Sub

    Private Sub CatalogCommand_ItemClick(sender As Object, e As ItemClickEventArgs)
        Dim command = TryCast(e.Item.Tag, VelratoWorkspaceCommandDefinition)
        ' Allowed and Enabled are checked again at click time, because the Tag holds the
        ' definition captured at build time.
        If command Is Nothing OrElse Not command.Allowed OrElse Not command.Enabled Then Return
        Dim owner As FrmMain = TryCast(Me.Owner, FrmMain)
        If owner IsNot Nothing Then
            owner.ExecuteWorkspaceCatalogCommand(Me, command)
        Else
            RaiseEvent CommandRequested(Me, command)
        End If
    End Sub

    ''' <summary>
    ''' Ignored during programmatic changes and before the workspace is ready. After a user switches
    ''' pages the document type may differ, so drilldown and paging are reset.
    ''' </summary>
    Private Sub ribbonManufacturing_SelectedPageChanged(sender As Object, e As EventArgs) Handles ribbonManufacturing.SelectedPageChanged
        If _changingPage OrElse Not _workspaceReady Then Return
        ActivateSelectedPage()
        If dashboard IsNot Nothing Then
            dashboard.ClearDrilldown(False)
            dashboard.ResetPage()
        End If
    End Sub

    Private Sub ActivateSelectedPage()
        ' The material page uses the last material type (15 by default), and any other page uses
        ' 14.
        _activeDocumentType = If(ribbonManufacturing.SelectedPage Is pageMaterialMovements, _lastMaterialDocumentType, 14)
    End Sub

    ''' <summary>
    ''' Shows the ribbon host again, restarts the sheet load if it has not succeeded and the gate
    ''' asks for it, and refreshes My Work when stale.
    ''' </summary>
    Public Sub ActivateWorkspaceView() Implements ISilaWorkspaceActivatableModule.ActivateWorkspaceView
        If IsDisposed OrElse Disposing Then Return
        pnlRibbonHost.Visible = True
        ribbonManufacturing.Visible = True
        SilaWorkspaceRibbonVisibilityPolicy.ReconcileRibbon(ribbonManufacturing, True)
        VelratoWorkspaceRibbonReducePolicy.Apply(ribbonManufacturing)
        If Not _workspaceReady AndAlso Not _closing AndAlso _referenceLoadGate.NeedsRestart Then BeginReferenceLoad()
        RefreshMyWorkIfStale()
    End Sub

    Private Sub ISilaWorkspaceModuleLifecycle_Activate() Implements ISilaWorkspaceModuleLifecycle.Activate
        ' Registers the module as active first, so the IsActiveModule check in
        ' RefreshMyWorkIfStale passes during ActivateWorkspaceView.
        SilaWorkspaceActiveLoadScheduler.ActivateModule(SchedulerModuleKey)
        ActivateWorkspaceView()
        If _shell.IsIndicatorsVisibleView Then ScheduleIdleAutoLoad()
    End Sub

    Private Sub ISilaWorkspaceModuleLifecycle_Deactivate() Implements ISilaWorkspaceModuleLifecycle.Deactivate
        ' Cancels the idle load, the dashboard loads and My Work before telling the scheduler the
        ' module is no longer active.
        CancelIdleAutoLoad() : LifecycleCancelPendingLoads() : CancelMyWorkLoad()
        SilaWorkspaceActiveLoadScheduler.CancelModule(SchedulerModuleKey)
    End Sub

    ''' <summary>
    ''' A manual request cancels any pending idle auto-load and records the manual load in the
    ''' eligibility object that decides whether automatic loads may start.
    ''' </summary>
    Private Sub BeginExplicitLoad()
        VelratoWorkspaceIdleAutoLoadCoordinator.CancelForExplicitRequest(SchedulerModuleKey)
        _autoLoadEligibility.RecordManualLoad()
    End Sub

    ''' <summary>
    ''' When auto-load is switched off or its health is not Healthy, it shows an on-demand prompt
    ''' instead. Otherwise it schedules a request: CanExecute adds eligibility to
    ''' CanContinueIdleAutoLoad, the context key uses the active type on page 1, and the two stages
    ''' run the auto-reveal sequence.
    ''' </summary>
    Private Sub ScheduleIdleAutoLoad()
        If Not VelratoWorkspacePerformanceOptions.AutoLoadAnalytics OrElse
           VelratoWorkspaceIdleAutoLoadCoordinator.HealthState <> VelratoWorkspaceAutoLoadHealthState.Healthy Then
            dashboard.ShowFirstLoadOnDemand("التحميل التلقائي متوقف على هذا الجهاز. اضغط تحديث لعرض بيانات آخر 7 أيام.")
            Return
        End If
        VelratoWorkspaceIdleAutoLoadCoordinator.Schedule(New VelratoWorkspaceIdleAutoLoadRequest() With {
            .ModuleKey = SchedulerModuleKey,
            .CanExecute = Function() _autoLoadEligibility.CanStartAutomaticLoad() AndAlso CanContinueIdleAutoLoad(),
            .CanContinue = AddressOf CanContinueIdleAutoLoad,
            .ContextKeyFactory = Function()
                                     Dim context = CreateAuthorizedDashboardContext(_activeDocumentType, 1)
                                     Return SilaWorkspaceAnalyticsSnapshotCache.BuildKey(SchedulerModuleKey, "idle-auto", context)
                                 End Function,
            .OnStarting = Sub() _autoLoadEligibility.RecordAutomaticLoadStarting(),
            .LoadSummaryAndVisibleChartAsync = AddressOf RunAutoAnalyticsStageAsync,
            .LoadMovementFirstPageAsync = AddressOf RunAutoMovementStageAsync,
            .CancelActiveLoads = AddressOf LifecycleCancelPendingLoads})
    End Sub

    ''' <summary>
    ''' The conditions that must hold for an idle load to start, go on and commit: ready, dashboard
    ''' allowed, a document type set, the form alive and the indicators view showing.
    ''' </summary>
    Private Function CanContinueIdleAutoLoad() As Boolean
        Return _workspaceReady AndAlso _canViewDashboard AndAlso
               _activeDocumentType > 0 AndAlso dashboard IsNot Nothing AndAlso
               Not IsDisposed AndAlso Not Disposing AndAlso
               _shell.IsIndicatorsVisibleView
    End Function

    ''' <summary>
    ''' The prepare methods return Nothing until the dashboard view has been created.
    ''' </summary>
    Private Function IndicatorsViewReady() As Boolean
        Return _canViewDashboard AndAlso dashboard IsNot Nothing AndAlso dashboard.IsViewCreated
    End Function

    ''' <summary>
    ''' Creates the dashboard view before scheduling, so IndicatorsViewReady can pass when the idle
    ''' load runs.
    ''' </summary>
    Private Sub Shell_IndicatorsActivated(ByVal firstTime As Boolean) Handles _shell.IndicatorsActivated
        If _closing OrElse IsDisposed OrElse Disposing OrElse Not _canViewDashboard OrElse dashboard Is Nothing Then Return
        dashboard.EnsureView()
        ScheduleIdleAutoLoad()
    End Sub

    ''' <summary>
    ''' Switching to My Work stops the idle dashboard load and refreshes My Work if its data is
    ''' stale.
    ''' </summary>
    Private Sub Shell_MyWorkActivated(ByVal firstTime As Boolean) Handles _shell.MyWorkActivated
        If _closing OrElse IsDisposed OrElse Disposing Then Return
        CancelIdleAutoLoad()
        RefreshMyWorkIfStale()
    End Sub

    ''' <summary>
    ''' Commits only if loading may still continue, the date selection still equals the one loaded,
    ''' and the dashboard is still on the loaded page, which is page 1 for auto-loads.
    ''' </summary>
    Private Function CanCommitAutoReveal(ByVal payload As AutoAnalyticsPayload) As Boolean
        If payload Is Nothing OrElse payload.Snapshot Is Nothing OrElse payload.Context Is Nothing Then Return False
        If Not CanContinueIdleAutoLoad() Then Return False
        If Not MatchesCurrentDateSelection(payload.Context) Then Return False
        If dashboard.CurrentPage <> payload.Context.PageIndex Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Binds analytics and movement in one suspended layout pass, so both appear together.
    ''' </summary>
    Private Sub CommitAutoReveal(ByVal payload As AutoAnalyticsPayload, ByVal page As VelratoWorkspaceMovementPage)
        dashboard.SuspendLayout()
        Try
            dashboard.BindAnalytics(payload.Snapshot, GetDocumentCaption(payload.Context.DocumentType))
            dashboard.BindMovement(page, GetDocumentCaption(payload.Context.DocumentType))
        Finally
            dashboard.ResumeLayout(True)
        End Try
    End Sub

    Private Sub CancelIdleAutoLoad()
        VelratoWorkspaceIdleAutoLoadCoordinator.CancelModule(SchedulerModuleKey)
    End Sub

    ''' <summary>
    ''' Incrementing the version makes a running RefreshDashboardAsync skip its movement stage. Both
    ''' load sources are cancelled and their fields cleared through CancelAndDispose.
    ''' </summary>
    Private Sub LifecycleCancelPendingLoads() Implements ISilaWorkspaceModuleLifecycle.CancelPendingLoads
        Interlocked.Increment(_refreshVersion)
        _autoReveal.Abandon()
        If VelratoWorkspaceIdleAutoLoadCoordinator.HealthState <> VelratoWorkspaceAutoLoadHealthState.Healthy Then
            dashboard.ShowFirstLoadOnDemand("التحميل التلقائي متوقف على هذا الجهاز. اضغط تحديث لعرض بيانات آخر 7 أيام.")
        End If
        CancelAndDispose(_analyticsCancellation)
        CancelAndDispose(_movementCancellation)
    End Sub

    Private ReadOnly Property ISilaWorkspaceModuleLifecycle_CanEvict() As Boolean Implements ISilaWorkspaceModuleLifecycle.CanEvict
        Get
            Return Not IsDisposed AndAlso Not Disposing
        End Get
    End Property

    Private ReadOnly Property ISilaWorkspacePersistentViewModule_HasPersistentView() As Boolean Implements ISilaWorkspacePersistentViewModule.HasPersistentView
        Get
            Return dashboard IsNot Nothing AndAlso Not dashboard.IsDisposed
        End Get
    End Property

    ''' <summary>
    ''' A refresh is current when no newer refresh or cancel has incremented the version, the form
    ''' is alive and the module is still active in the scheduler.
    ''' </summary>
    Private Function IsRefreshCurrent(ByVal refreshVersion As Long) As Boolean
        Return Interlocked.Read(_refreshVersion) = refreshVersion AndAlso
               Not IsDisposed AndAlso Not Disposing AndAlso
               SilaWorkspaceActiveLoadScheduler.IsActiveModule(SchedulerModuleKey)
    End Function

    ''' <summary>
    ''' A dashboard with no selection counts as a match. Otherwise the from date, to date, period
    ''' key (ignoring case) and request version must all equal the values in the context.
    ''' </summary>
    Private Function MatchesCurrentDateSelection(ByVal context As SilaWorkspaceDashboardContext) As Boolean
        If context Is Nothing OrElse dashboard Is Nothing Then Return False
        Dim selection = dashboard.CurrentDateRangeSelection
        If selection Is Nothing Then Return True
        Return selection.FromDate = context.FromDate AndAlso
               selection.ToDate = context.ToDate AndAlso
               String.Equals(selection.PeriodKey, context.PeriodKey, StringComparison.OrdinalIgnoreCase) AndAlso
               selection.RequestVersion = context.DateRangeRequestVersion
    End Function

    ''' <summary>
    ''' Every source is linked to the lifetime token, and also to the external token when that token
    ''' can be cancelled. With CancellationToken.None the result is cancelled only by closing or by
    ''' its own Cancel.
    ''' </summary>
    Private Function CreateLinkedLoadTokenSource(ByVal externalToken As CancellationToken) As CancellationTokenSource
        If externalToken.CanBeCanceled Then
            Return CancellationTokenSource.CreateLinkedTokenSource(_lifetimeCancellation.Token, externalToken)
        End If
        Return CancellationTokenSource.CreateLinkedTokenSource(_lifetimeCancellation.Token)
    End Function

    ''' <summary>
    ''' Returns False once the workspace is ready, so the caller goes on. Before that it stores the
    ''' newest selection and reset flag, starts the sheet load if it never started, and returns True
    ''' so the caller stops.
    ''' </summary>
    Private Function QueueDashboardRequestUntilReady(ByVal resetPage As Boolean) As Boolean
        If _deferredLoadCoordinator.IsReady Then Return False
        If dashboard IsNot Nothing Then
            _deferredLoadCoordinator.QueueLatest(dashboard.CurrentDateRangeSelection, resetPage)
        Else
            _deferredLoadCoordinator.QueueLatest(resetPage)
        End If
        If Not _referenceLoadGate.Started Then BeginReferenceLoad()
        Return True
    End Function

    ''' <summary>
    ''' Missing or DBNull columns become 0, and OpenExistingDocument ignores zero sheet or record
    ''' ids.
    ''' </summary>
    Private Sub dashboard_MovementRequested(row As DataRow) Handles dashboard.MovementRequested
        If row Is Nothing OrElse Not _canViewDashboard Then Return
        Dim documentType As Integer = ToInteger(row, "BaseDocumentType")
        Dim sheetID As Integer = ToInteger(row, "SheetID")
        Dim recordID As Long = ToLong(row, "RecordID")
        OpenExistingDocument(documentType, sheetID, recordID, If(row.Table.Columns.Contains("SheetName"), Convert.ToString(row("SheetName")), String.Empty))
    End Sub

    ''' <summary>
    ''' Opens only owned types with non-zero sheet and record ids, and checks the sheet permission
    ''' again against a refreshed snapshot. A blank title falls back to the document caption, and
    ''' AllowMultiple is False when no command is found.
    ''' </summary>
    Private Sub OpenExistingDocument(ByVal documentType As Integer, ByVal sheetID As Integer, ByVal recordID As Long, ByVal sheetTitle As String)
        If Not OwnedDocumentTypes.Contains(documentType) OrElse sheetID = 0 OrElse recordID = 0 Then Return
        Dim snapshot = If(ModuleDefinition Is Nothing, Nothing, ModuleDefinition.Authorization)
        If snapshot IsNot Nothing Then snapshot = snapshot.Refresh()
        If snapshot Is Nothing OrElse Not snapshot.IsSheetAllowed(sheetID) Then Return
        Dim title As String = sheetTitle
        If String.IsNullOrWhiteSpace(title) Then title = GetDocumentCaption(documentType)
        Dim command = GetWorkspaceCommand(documentType)
        Dim owner As FrmMain = TryCast(Me.Owner, FrmMain)
        If owner IsNot Nothing Then
            owner.OpenWorkspaceFatoraDocument(Me, documentType, title, recordID, sheetID, command IsNot Nothing AndAlso command.AllowMultiple)
        Else
            RaiseEvent DocumentRequested(Me, documentType, title, recordID, sheetID)
        End If
    End Sub

    Private Sub ApplyWorkspaceAuthorization()
        Dim snapshot = If(ModuleDefinition Is Nothing, Nothing, ModuleDefinition.Authorization)
        If snapshot IsNot Nothing Then snapshot = snapshot.Refresh()
        _canViewDashboard = snapshot IsNot Nothing AndAlso snapshot.CanViewDashboard
        ' The result is True only when all four flags are true.
        CanViewAmounts = CanViewAmounts AndAlso _dashboardProvider IsNot Nothing AndAlso _dashboardProvider.CanViewAmounts AndAlso
                         snapshot IsNot Nothing AndAlso snapshot.CanViewAmounts
        ApplyDashboardAccessState()
    End Sub

    Private Sub ApplyDashboardAccessState()
        _shell.ApplyAccess(_canViewDashboard, False)
        ' The dashboard's access state is set only when it is allowed; otherwise this method does
        ' not touch it.
        If dashboard IsNot Nothing AndAlso _canViewDashboard Then dashboard.SetAccessState(SilaWorkspaceDashboardAccessState.Allowed, Nothing)
    End Sub

    ''' <summary>
    ''' Throws when the dashboard does not exist. It copies the amount permission and the
    ''' authorization scope onto the context so the provider can filter its data.
    ''' </summary>
    Private Function CreateAuthorizedDashboardContext(ByVal documentType As Integer, ByVal pageIndex As Integer) As SilaWorkspaceDashboardContext
        If dashboard Is Nothing Then Throw New InvalidOperationException("لم تجهز لوحة التحليلات بعد.")
        Dim context = dashboard.CreateContext(documentType, pageIndex)
        context.CanViewAmounts = CanViewAmounts
        If ModuleDefinition IsNot Nothing AndAlso ModuleDefinition.Authorization IsNot Nothing Then
            context.DataScope = ModuleDefinition.Authorization.Scope
        End If
        Return context
    End Function

    ''' <summary>
    ''' Checks WorkspaceRibbonCommands first. Otherwise it takes the first catalog command whose
    ''' DocumentInfo type matches or whose source name equals GetSourceItemName's result, and wraps
    ''' it in a new SilaWorkspaceRibbonCommand. Visible copies Allowed, and AllowMultiple is False
    ''' without DocumentInfo.
    ''' </summary>
    Private Function GetWorkspaceCommand(ByVal documentType As Integer) As SilaWorkspaceRibbonCommand
        If WorkspaceRibbonCommands IsNot Nothing Then
            Dim matchingCommand = WorkspaceRibbonCommands.FirstOrDefault(Function(command) command IsNot Nothing AndAlso command.DocumentType = documentType)
            If matchingCommand IsNot Nothing Then Return matchingCommand
        End If
        If ModuleDefinition Is Nothing OrElse ModuleDefinition.Groups Is Nothing Then Return Nothing
        Dim sourceItemName As String = GetSourceItemName(documentType)
        Dim command2 = ModuleDefinition.Groups.
            Where(Function(group) group IsNot Nothing AndAlso group.Commands IsNot Nothing).
            SelectMany(Function(group) group.Commands).
            FirstOrDefault(Function(command)
                               Return command IsNot Nothing AndAlso
                                      ((command.DocumentInfo IsNot Nothing AndAlso command.DocumentInfo.DocumentType = documentType) OrElse
                                       (command.SourceItem IsNot Nothing AndAlso String.Equals(command.SourceItem.Name, sourceItemName, StringComparison.OrdinalIgnoreCase)))
                           End Function)
        If command2 Is Nothing Then Return Nothing
        Return New SilaWorkspaceRibbonCommand() With {
            .SourceBarItemName = command2.SourceItem.Name,
            .DocumentType = documentType,
            .Caption = command2.Caption,
            .SvgImage = command2.SvgImage,
            .RasterImage = command2.RasterImage,
            .Enabled = command2.Enabled,
            .Visible = command2.Allowed,
            .AllowMultiple = command2.DocumentInfo IsNot Nothing AndAlso command2.DocumentInfo.AllowMultiple}
    End Function

    ''' <summary>
    ''' Only type 14 has a source item name; other types get an empty string.
    ''' </summary>
    Private Shared Function GetSourceItemName(ByVal documentType As Integer) As String
        Select Case documentType
            Case 14
                Return "BarFatoraEntaj"
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Maps types 14, 15 and 16 to their sheet groups; any other type has no group.
    ''' </summary>
    Private Function GetSheetGroup(ByVal documentType As Integer) As RibbonPageGroup
        Select Case documentType
            Case 14
                Return groupManufacturingBooks
            Case 15
                Return groupMaterialIssueBooks
            Case 16
                Return groupMaterialReceiptBooks
            Case Else
                Return Nothing
        End Select
    End Function

    Private Function GetDocumentCaption(ByVal documentType As Integer) As String
        Dim caption As String = Nothing
        If _documentCaptions.TryGetValue(documentType, caption) AndAlso Not String.IsNullOrWhiteSpace(caption) Then Return caption
        Return _profile.GetFallbackDocumentName(documentType)
    End Function
#End Region

#Region "UI and State"
    Private Sub ApplyRibbonLayout()
        VelratoWorkspaceRibbonLayoutPolicy.Apply(ribbonManufacturing, pnlRibbonHost, VelratoWorkspaceRibbonPresentationMode.CommandPages)
    End Sub

    ''' <summary>
    ''' A change of skin recolours the form and reapplies the ribbon layout.
    ''' </summary>
    Private Sub WorkspaceThemeChanged(sender As Object, e As EventArgs)
        ApplyWorkspaceTheme()
        ApplyRibbonLayout()
    End Sub

    ''' <summary>
    ''' Sets both the Appearance colour with UseBackColor and the plain BackColor on the form and
    ''' the ribbon host, so the colour applies through either path.
    ''' </summary>
    Private Sub ApplyWorkspaceTheme()
        Dim themeColor As Color = VelratoWorkspaceThemeHelper.ControlColor
        MyBase.Appearance.BackColor = themeColor
        MyBase.Appearance.Options.UseBackColor = True
        MyBase.BackColor = themeColor
        pnlRibbonHost.Appearance.BackColor = themeColor
        pnlRibbonHost.Appearance.Options.UseBackColor = True
        pnlRibbonHost.BackColor = themeColor
        dashboard.Appearance.BackColor = themeColor
        dashboard.Appearance.Options.UseBackColor = True
        pnlRibbonSeparator.BackColor = VelratoWorkspaceThemeHelper.BorderColor
    End Sub

    Private Sub BeginLoading()
        _pendingLoads += 1
        If dashboard IsNot Nothing Then dashboard.SetLoading(True)
    End Sub

    ''' <summary>
    ''' Never drops below zero, so an extra EndLoading cannot leave the loading state stuck.
    ''' </summary>
    Private Sub EndLoading()
        _pendingLoads = Math.Max(0, _pendingLoads - 1)
        If Not IsDisposed AndAlso Not Disposing AndAlso dashboard IsNot Nothing Then dashboard.SetLoading(_pendingLoads > 0)
    End Sub

    ''' <summary>
    ''' Cancellations and a disposed form show nothing. Other errors show their message on the
    ''' dashboard.
    ''' </summary>
    Private Sub ShowLoadError(ex As Exception)
        If IsDisposed OrElse Disposing OrElse TypeOf ex Is OperationCanceledException OrElse dashboard Is Nothing Then Return
        dashboard.ShowError("تعذر تحميل بيانات أوامر العمل والتصنيع: " & ex.Message)
    End Sub

    ''' <summary>
    ''' Removes every sheet button on close, not just stale ones, unhooking the handler and the
    ''' links before disposing each.
    ''' </summary>
    Private Sub ClearGeneratedSheetButtons()
        For Each item In _generatedSheetButtons
            RemoveHandler item.ItemClick, AddressOf SheetButton_ItemClick
            For Each group In {groupManufacturingBooks, groupMaterialIssueBooks, groupMaterialReceiptBooks}
                SilaWorkspaceDynamicRibbonManager.RemoveItemLink(group, item)
            Next
            ribbonManufacturing.Items.Remove(item)
            item.Dispose()
        Next
        _generatedSheetButtons.Clear()
    End Sub

    ''' <summary>
    ''' Unlinks and disposes every catalog button from all groups on the three pages. It then
    ''' removes each dynamic group from whichever page holds it and clears the keys, so a later
    ''' build creates fresh groups.
    ''' </summary>
    Private Sub ClearGeneratedCommandButtons()
        VelratoWorkspaceRibbonReducePolicy.Clear(ribbonManufacturing)
        For Each item In _generatedCommandButtons
            RemoveHandler item.ItemClick, AddressOf CatalogCommand_ItemClick
            For Each page In {pageWorkOrders, pageManufacturing, pageMaterialMovements}
                For groupIndex As Integer = 0 To page.Groups.Count - 1
                    SilaWorkspaceDynamicRibbonManager.RemoveItemLink(page.Groups(groupIndex), item)
                Next
            Next
            ribbonManufacturing.Items.Remove(item)
            item.Dispose()
        Next
        _generatedCommandButtons.Clear()

        For Each group In _generatedCommandGroups
            For Each page In {pageWorkOrders, pageManufacturing, pageMaterialMovements}
                page.Groups.Remove(group)
            Next
            group.Dispose()
        Next
        _generatedCommandGroups.Clear()
        _generatedCommandGroupKeys.Clear()
    End Sub

    ''' <summary>
    ''' Returns 0 for a null row, a missing column or DBNull. Other values are converted with the
    ''' invariant culture and can throw.
    ''' </summary>
    Private Shared Function ToInteger(row As DataRow, columnName As String) As Integer
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then Return 0
        Return Convert.ToInt32(row(columnName), Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ToLong(row As DataRow, columnName As String) As Long
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then Return 0
        Return Convert.ToInt64(row(columnName), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Clears the caller's field through ByRef before cancelling, so nothing else reads a source
    ''' that is about to be disposed. Exceptions from an already disposed source, or from callbacks
    ''' during Cancel, are swallowed.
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

    ''' <summary>
    ''' Runs once. It stops scheduling and reveal first, then clears the ready flag so late
    ''' continuations bail out. It resets the coordinators, cancels the per-load sources and My
    ''' Work, cancels the lifetime source last, and then tears down the generated ribbon items.
    ''' </summary>
    Private Sub FrmWorkspaceManufacturing_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If _closing Then Return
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
        CancelAndDispose(_lifetimeCancellation)
        ClearGeneratedSheetButtons()
        ClearGeneratedCommandButtons()
    End Sub

    Private Sub FrmWorkspaceManufacturing_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Escape closes the form, which runs the FormClosing teardown.
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub FrmWorkspaceManufacturing_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Unsubscribing from the shared look-and-feel object releases its reference to this
        ' disposed form.
        RemoveHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
    End Sub

#End Region

#Region "Load and Refresh"
    ''' <summary>
    ''' The gate lets only one reference load run, and the layout token identifies this run to the
    ''' ribbon manager. After the await, a closed form or superseded token leads to a retry instead
    ''' of a commit. A successful commit is followed by page selection, the ready flag, My Work, the
    ''' idle load and any deferred dashboard request.
    ''' </summary>
    Private Async Sub BeginReferenceLoad()
        If _closing OrElse IsDisposed OrElse Disposing Then Return
        If Not _referenceLoadGate.TryBegin() Then Return
        Dim layoutToken = _dynamicRibbonManager.BeginLoad(Nothing)
        Try
            Dim sheets As DataTable = Nothing
            sheets = Await VelratoWorkspaceReferenceCache.LoadAllowedSheetsAsync(OwnedDocumentTypes, _lifetimeCancellation.Token)

            If _closing OrElse IsDisposed OrElse Disposing OrElse
               _lifetimeCancellation.IsCancellationRequested OrElse
               Not _dynamicRibbonManager.IsCurrent(layoutToken) Then
                ' The retry itself does nothing while the form is closing or when the gate refuses
                ' to mark the load stale.
                RetryStaleReferenceLoad()
                Return
            End If
            ' Applies the projection and page visibility inside the manager's update. A False
            ' result means the update could not be committed for this token, so the load retries.
            If Not _dynamicRibbonManager.CommitUpdate(layoutToken, ribbonManufacturing,
                                                      Sub()
                                                          CommitSheetProjection(sheets)
                                                          ApplyPageVisibility()
                                                      End Sub) Then
                RetryStaleReferenceLoad()
                Return
            End If
            ' Keeps the user's page when it is still valid instead of jumping to the first page.
            SelectFirstVisiblePage(False)
            _dynamicRibbonManager.CompleteLoad(layoutToken)
            ' Set before BeginMyWorkLoad and ScheduleIdleAutoLoad, which both require a ready
            ' workspace.
            _workspaceReady = True
            _referenceLoadGate.MarkCompleted()
            RefreshMyWorkQuickNew()
            BeginMyWorkLoad()
            If _shell.IsIndicatorsVisibleView Then ScheduleIdleAutoLoad()

            Dim pendingSelection As VelratoWorkspaceDateRangeSelection = Nothing
            Dim resetPage As Boolean = False
            ' Hands back the deferred selection and reset flag through ByRef parameters, and
            ' reports whether a dashboard refresh was waiting.
            Dim shouldRefreshDashboard As Boolean = _deferredLoadCoordinator.MarkReadyAndConsume(pendingSelection, resetPage)
            If pendingSelection IsNot Nothing Then dashboard.ApplyCommittedDateRangeSelection(pendingSelection)
            If resetPage Then dashboard.ResetPage()
            Dim owner As FrmMain = TryCast(Me.Owner, FrmMain)
            If owner IsNot Nothing Then owner.RefreshWorkspaceShortcutMenuCandidates(Me)
            If shouldRefreshDashboard AndAlso _canViewDashboard Then
                Try
                    ' A failed deferred refresh shows its message on the dashboard without failing
                    ' the reference load, which has already succeeded.
                    Await RefreshDashboardAsync()
                Catch refreshEx As Exception When Not TypeOf refreshEx Is OperationCanceledException
                    dashboard?.ShowError(refreshEx.Message)
                End Try
            End If
        Catch ex As OperationCanceledException
            ' Cancellation is treated as staleness; once the lifetime source is cancelled, the
            ' retry itself returns.
            RetryStaleReferenceLoad()
        Catch ex As Exception
            ' A failure of a superseded load retries instead of being reported.
            If Not _dynamicRibbonManager.IsCurrent(layoutToken) Then
                RetryStaleReferenceLoad()
                Return
            End If
            ' Shows the fallback buttons and page visibility again so documents stay reachable,
            ' records the failure in the manager and the gate, and shows the error only while the
            ' form is still alive.
            RestoreDocumentFallbacks()
            ApplyPageVisibility()
            _dynamicRibbonManager.FailLoad(layoutToken, ex.Message)
            _referenceLoadGate.MarkFailed()
            If Not IsDisposed AndAlso Not Disposing AndAlso _lifetimeCancellation IsNot Nothing AndAlso
               Not _lifetimeCancellation.IsCancellationRequested Then
                ShowLoadError(ex)
                ShowMyWorkReferenceError(ex)
            End If
        End Try
    End Sub

    Private Async Sub RefreshDashboardFromEvent()
        ' Async Sub wrapper that lets RefreshDashboardAsync start from a caller that does not
        ' await it.
        Await RefreshDashboardAsync()
    End Sub

    ''' <summary>
    ''' Always reloads My Work. The dashboard reloads only when the indicators view is showing, and
    ''' counts as an explicit load.
    ''' </summary>
    Public Async Sub RefreshWorkspaceData() Implements ISilaWorkspaceRefreshableModule.RefreshWorkspaceData
        BeginMyWorkLoad()
        If Not _shell.IsIndicatorsVisibleView Then Return
        BeginExplicitLoad()
        Await RefreshDashboardAsync()
    End Sub

    ''' <summary>
    ''' Returns Suppressed instead of loading when the idle-load conditions no longer hold.
    ''' </summary>
    Private Async Function RunAutoAnalyticsStageAsync(ByVal token As CancellationToken) As Task(Of SilaWorkspaceIdleAutoLoadStageResult)
        token.ThrowIfCancellationRequested()
        If Not CanContinueIdleAutoLoad() Then Return SilaWorkspaceIdleAutoLoadStageResult.Suppressed
        Return Await _autoReveal.PrepareStageAsync(token)
    End Function

    ''' <summary>
    ''' Same checks as the analytics stage before the reveal stage runs.
    ''' </summary>
    Private Async Function RunAutoMovementStageAsync(ByVal token As CancellationToken) As Task(Of SilaWorkspaceIdleAutoLoadStageResult)
        token.ThrowIfCancellationRequested()
        If Not CanContinueIdleAutoLoad() Then Return SilaWorkspaceIdleAutoLoadStageResult.Suppressed
        Return Await _autoReveal.RevealStageAsync(token)
    End Function

    ''' <summary>
    ''' Auto-loads always use page 1 of the active type. The payload is Nothing when the prepare was
    ''' cancelled, superseded or failed.
    ''' </summary>
    Private Async Function PrepareAutoAnalyticsAsync(ByVal token As CancellationToken) As Task(Of AutoAnalyticsPayload)
        Dim context = CreateAuthorizedDashboardContext(_activeDocumentType, 1)
        Dim snapshot = Await PrepareAnalyticsAsync(context, token)
        If snapshot Is Nothing Then Return Nothing
        Return New AutoAnalyticsPayload() With {.Snapshot = snapshot, .Context = context}
    End Function

    Private Async Function PrepareAutoMovementAsync(ByVal token As CancellationToken) As Task(Of VelratoWorkspaceMovementPage)
        Return Await PrepareMovementAsync(CreateAuthorizedDashboardContext(_activeDocumentType, 1), token)
    End Function

    ''' <summary>
    ''' Takes the version before the analytics stage, and the movement stage runs only if no newer
    ''' refresh or cancel happened meanwhile. Both stages use the same page-1 context.
    ''' </summary>
    Private Async Function RefreshDashboardAsync() As Task
        If Not _canViewDashboard OrElse _activeDocumentType = 0 OrElse IsDisposed OrElse Disposing OrElse Not IndicatorsViewReady() Then Return
        Dim refreshVersion As Long = Interlocked.Increment(_refreshVersion)
        Dim context1 = CreateAuthorizedDashboardContext(_activeDocumentType, 1)
        Await RefreshAnalyticsAsync(context1)
        If Not IsRefreshCurrent(refreshVersion) Then Return
        Await RefreshMovementAsync(context1)
    End Function

    Private Async Function RefreshAnalyticsAsync(ByVal context As SilaWorkspaceDashboardContext) As Task
        ' Passes CancellationToken.None, so only closing the form or a newer analytics request
        ' cancels this one. The result is bound only if the date selection still matches.
        Dim snapshot = Await PrepareAnalyticsAsync(context, CancellationToken.None)
        If snapshot IsNot Nothing AndAlso Not IsDisposed AndAlso Not Disposing AndAlso MatchesCurrentDateSelection(context) Then
            dashboard.BindAnalytics(snapshot, GetDocumentCaption(context.DocumentType))
        End If
    End Function

    ''' <summary>
    ''' Cancels the previous analytics request before starting. For example, if a second call moves
    ''' the version from 1 to 2, the first call returns Nothing even when its data arrives. The
    ''' Finally block always pairs BeginLoading with EndLoading. Errors are shown only for the
    ''' newest request that was not cancelled.
    ''' </summary>
    Private Async Function PrepareAnalyticsAsync(ByVal context As SilaWorkspaceDashboardContext, ByVal externalToken As CancellationToken) As Task(Of VelratoWorkspaceDashboardSnapshot)
        If Not _canViewDashboard OrElse dashboard Is Nothing OrElse Not IndicatorsViewReady() Then Return Nothing
        CancelAndDispose(_analyticsCancellation)
        _analyticsCancellation = CreateLinkedLoadTokenSource(externalToken)
        Dim token As CancellationToken = _analyticsCancellation.Token
        Dim version As Integer = Interlocked.Increment(_analyticsVersion)
        BeginLoading()
        Try
            ' Runs through the execution gate for this module with a cache key built from the
            ' context. The False and "analytics" arguments are passed as they stand.
            Dim snapshot = Await SilaWorkspaceAnalyticsExecutionGate.RunAsync(
                SchedulerModuleKey,
                Function(gateToken) _dashboardProvider.LoadAnalyticsAsync(context, gateToken),
                token,
                SilaWorkspaceAnalyticsSnapshotCache.BuildKey(SchedulerModuleKey, "analytics", context),
                False,
                "analytics")
            If token.IsCancellationRequested OrElse version <> _analyticsVersion OrElse IsDisposed OrElse
               Disposing OrElse Not MatchesCurrentDateSelection(context) Then Return Nothing
            Return snapshot
        Catch ex As OperationCanceledException
            Return Nothing
        Catch ex As Exception
            If Not token.IsCancellationRequested AndAlso version = _analyticsVersion Then ShowLoadError(ex)
            Return Nothing
        Finally
            EndLoading()
        End Try
    End Function

    ''' <summary>
    ''' If the returned page is past the last page, for example page 5 of 3 after the data shrank,
    ''' it loads page 3 instead of binding.
    ''' </summary>
    Private Async Function RefreshMovementAsync(ByVal context As SilaWorkspaceDashboardContext) As Task
        Dim page = Await PrepareMovementAsync(context, CancellationToken.None)
        If page IsNot Nothing AndAlso Not IsDisposed AndAlso Not Disposing AndAlso MatchesCurrentDateSelection(context) Then
            If page.PageIndex > page.TotalPages Then
                Await RefreshMovementAsync(context.CopyForPage(page.TotalPages))
            Else
                dashboard.BindMovement(page, GetDocumentCaption(context.DocumentType))
            End If
        End If
    End Function

    ''' <summary>
    ''' Mirrors PrepareAnalyticsAsync, with its own cancellation source, version counter and cache
    ''' key.
    ''' </summary>
    Private Async Function PrepareMovementAsync(ByVal context As SilaWorkspaceDashboardContext, ByVal externalToken As CancellationToken) As Task(Of VelratoWorkspaceMovementPage)
        If Not _canViewDashboard OrElse dashboard Is Nothing OrElse Not IndicatorsViewReady() Then Return Nothing
        CancelAndDispose(_movementCancellation)
        _movementCancellation = CreateLinkedLoadTokenSource(externalToken)
        Dim token As CancellationToken = _movementCancellation.Token
        Dim version As Integer = Interlocked.Increment(_movementVersion)
        BeginLoading()
        Try
            Dim page = Await SilaWorkspaceAnalyticsExecutionGate.RunAsync(
                SchedulerModuleKey,
                Function(gateToken) _dashboardProvider.LoadMovementPageAsync(context, gateToken),
                token,
                SilaWorkspaceAnalyticsSnapshotCache.BuildKey(SchedulerModuleKey, "movement", context),
                False,
                "movement")
            If token.IsCancellationRequested OrElse version <> _movementVersion OrElse IsDisposed OrElse
               Disposing OrElse Not MatchesCurrentDateSelection(context) Then Return Nothing
            Return page
        Catch ex As OperationCanceledException
            Return Nothing
        Catch ex As Exception
            If Not token.IsCancellationRequested AndAlso version = _movementVersion Then ShowLoadError(ex)
            Return Nothing
        Finally
            EndLoading()
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Always counts as an explicit load, and is deferred while the workspace is not ready. It
    ''' reloads page 1 when resetPage is set, otherwise the current page, running analytics before
    ''' movement.
    ''' </summary>
    Private Async Sub dashboard_ReloadRequested(resetPage As Boolean) Handles dashboard.ReloadRequested
        BeginExplicitLoad()
        If QueueDashboardRequestUntilReady(resetPage) OrElse Not _canViewDashboard Then Return
        Dim page As Integer = If(resetPage, 1, dashboard.CurrentPage)
        Dim context = CreateAuthorizedDashboardContext(_activeDocumentType, page)
        Await RefreshAnalyticsAsync(context)
        Await RefreshMovementAsync(context)
    End Sub

    Private Async Sub dashboard_PageRequested(pageIndex As Integer) Handles dashboard.PageRequested
        ' Ignored until some load, automatic or manual, has started, so paging cannot trigger the
        ' first load.
        If Not _autoLoadEligibility.LoadStarted Then Return
        BeginExplicitLoad()
        If QueueDashboardRequestUntilReady(False) OrElse Not _canViewDashboard Then Return
        Await RefreshMovementAsync(CreateAuthorizedDashboardContext(_activeDocumentType, pageIndex))
    End Sub

    Private Async Sub dashboard_MovementReloadRequested() Handles dashboard.MovementReloadRequested
        ' Movement alone is reloaded from page 1, because the movement list has changed.
        If Not _autoLoadEligibility.LoadStarted Then Return
        BeginExplicitLoad()
        If QueueDashboardRequestUntilReady(True) OrElse Not _canViewDashboard Then Return
        Await RefreshMovementAsync(CreateAuthorizedDashboardContext(_activeDocumentType, 1))
    End Sub

    Private Async Sub dashboard_DrilldownChanged() Handles dashboard.DrilldownChanged
        ' A drilldown change also reloads only the movement list, from page 1.
        If Not _autoLoadEligibility.LoadStarted Then Return
        BeginExplicitLoad()
        If QueueDashboardRequestUntilReady(True) OrElse Not _canViewDashboard Then Return
        Await RefreshMovementAsync(CreateAuthorizedDashboardContext(_activeDocumentType, 1))
    End Sub

    Private Async Sub dashboard_AnalysisDimensionChanged() Handles dashboard.AnalysisDimensionChanged
        ' A new analysis dimension changes both analytics and movement, so both reload from page
        ' 1.
        If Not _autoLoadEligibility.LoadStarted Then Return
        BeginExplicitLoad()
        If QueueDashboardRequestUntilReady(True) OrElse Not _canViewDashboard Then Return
        Dim context = CreateAuthorizedDashboardContext(_activeDocumentType, 1)
        Await RefreshAnalyticsAsync(context)
        Await RefreshMovementAsync(context)
    End Sub
End Class
