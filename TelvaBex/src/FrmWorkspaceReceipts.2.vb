' Builds the receipts workspace form, which fills a ribbon with one group of sheet buttons per
' document type, a report button, settlement and voucher commands, and a dashboard page that is
' created only when first needed. On load it settles the receipt profile and module definition,
' builds the ordered list of document types, gives the non-voucher types to the dashboard
' provider, then applies authorization and ribbon layout and starts the reference load. When sheet
' data arrives, BuildDocumentRibbon maps each document type to a group slot by index and reuses
' sheet buttons by a key made from the sheet ID. It also removes buttons whose sheets are gone.
' The dashboard and workspace colours are reapplied whenever the global skin changes.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Globalization
Imports System.Linq
Imports System.Threading
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports System.Windows.Forms
Imports DevExpress.LookAndFeel
Imports ZaldaTor

Partial Public Class FrmWorkspaceReceipts
    Inherits DevExpress.XtraEditors.XtraForm
    Implements ISilaWorkspaceModuleRoot, ISilaWorkspaceRefreshableModule, ISilaWorkspaceActivatableModule, ISilaWorkspaceModuleLifecycle, ISilaWorkspacePersistentViewModule

#Region "Navigation and command events"

    Public Event EsalRequested As EsalRequestedEventHandler
    Public Event TaswyaRequested As TaswyaRequestedEventHandler
    Public Event ReportRequested As ReportRequestedEventHandler
    Public Event CommandRequested As CommandRequestedEventHandler

#End Region

#Region "Private fields"

    ''' <summary>
    ''' Attached to the view tabs and pages in the constructor; declared WithEvents so its events
    ''' can be handled in this class.
    ''' </summary>
    Private WithEvents _shell As New VelratoWorkspaceModuleShell
    ''' <summary>
    ''' Sheet buttons created by BuildDocumentRibbon; a button is found again by its Name on later
    ''' rebuilds and dropped by RemoveStaleItems once its sheet is no longer listed.
    ''' </summary>
    Private ReadOnly _generatedSheetButtons As New List(Of BarButtonItem)
    Private ReadOnly _generatedModuleButtons As New List(Of BarButtonItem)
    Private ReadOnly _generatedModuleGroups As New List(Of RibbonPageGroup)
    Private ReadOnly _generatedDocumentGroups As New List(Of RibbonPageGroup)
    ''' <summary>
    ''' Ordered, duplicate-free positive document types; position i is the document group slot that
    ''' shows type i in BuildDocumentRibbon.
    ''' </summary>
    Private ReadOnly _documentTypes As New List(Of Integer)
    ''' <summary>
    ''' Display caption per document type, filled from the names table and refreshed from sheet rows
    ''' during ribbon builds.
    ''' </summary>
    Private ReadOnly _documentCaptions As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Which document type each group currently shows; cleared at the start of every ribbon build.
    ''' </summary>
    Private ReadOnly _groupDocumentTypes As New Dictionary(Of RibbonPageGroup, Integer)
    ''' <summary>
    ''' RetryStaleReferenceLoad does nothing once this is Nothing or cancelled.
    ''' </summary>
    Private _lifetimeCancellation As New CancellationTokenSource
    Private ReadOnly _referenceLoadGate As New VelratoWorkspaceReferenceLoadGate
    Private ReadOnly _dynamicRibbonManager As New SilaWorkspaceDynamicRibbonManager
    Private ReadOnly _autoLoadEligibility As New SilaWorkspaceAutoLoadEligibility
    ''' <summary>
    ''' The reveal sequence gets four delegates from this form: two prepare steps, a commit check
    ''' and the commit itself.
    ''' </summary>
    Private ReadOnly _autoReveal As New SilaWorkspaceAutoRevealSequence(Of
                AutoAnalyticsPayload, VelratoWorkspaceMovementPage) With {
                    .PrepareAnalyticsAsync = AddressOf PrepareAutoAnalyticsAsync,
                    .PrepareMovementAsync = AddressOf PrepareAutoMovementAsync,
                    .CanCommit = AddressOf CanCommitAutoReveal,
                    .CommitReveal = AddressOf CommitAutoReveal
                }
    Private ReadOnly _deferredLoadCoordinator As New VelratoWorkspaceDeferredLoadCoordinator

#End Region

#Region "Controls"

#End Region

#Region "Construction and lifetime"

    Sub New()
        InitializeComponent()
        ' The third page slot is left as Nothing; the indicators page is where EnsureDashboard
        ' later adds the dashboard.
        _shell.Attach(viewTabs, pageMyWork, Nothing, pageIndicators)

        ' The handler is on the shared default look-and-feel, so any skin change in the
        ' application recolours this form.
        AddHandler UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
        ApplyWorkspaceTheme()
    End Sub

    ''' <summary>
    ''' Colours and ribbon layout are both redone so the ribbon follows the new skin as well as the
    ''' panels.
    ''' </summary>
    Private Sub WorkspaceThemeChanged(sender As Object, e As EventArgs)
        ApplyWorkspaceTheme()
        ApplyRibbonLayout()
    End Sub

    Private Sub ApplyWorkspaceTheme()
        Dim controlColor = VelratoWorkspaceThemeHelper.ControlColor
        Appearance.BackColor = controlColor
        Appearance.Options.UseBackColor = True
        BackColor = controlColor
        pnlRibbonHost.Appearance.BackColor = controlColor
        pnlRibbonHost.Appearance.Options.UseBackColor = True
        pnlRibbonHost.BackColor = controlColor

        ' The dashboard may not exist yet because EnsureDashboard creates it on demand and colours
        ' it itself.
        If dashboard IsNot Nothing Then
            dashboard.Appearance.BackColor = controlColor
            dashboard.Appearance.Options.UseBackColor = True
        End If

        pnlRibbonSeparator.BackColor = VelratoWorkspaceThemeHelper.BorderColor
    End Sub

    ''' <summary>
    ''' Returns the existing dashboard, or Nothing while closing or disposed or without dashboard
    ''' permission; otherwise creates it, docks it into the indicators page, and sets the field
    ''' before InitializeDashboard so an EnsureDashboard call reached during initialization finds
    ''' this instance.
    ''' </summary>
    Private Function EnsureDashboard() As UcWorkspaceReceiptsDashboard
        If dashboard IsNot Nothing Then Return dashboard
        If _closing OrElse IsDisposed OrElse Disposing OrElse Not _canViewDashboard Then Return Nothing

        Dim newDashboard As New UcWorkspaceReceiptsDashboard With {
            .Dock = DockStyle.Fill,
            .Name = "dashboard",
            .RightToLeft = RightToLeft.Yes,
            .TabIndex = 0
        }
        newDashboard.Appearance.BackColor = VelratoWorkspaceThemeHelper.ControlColor
        newDashboard.Appearance.Options.UseBackColor = True
        pageIndicators.Controls.Add(newDashboard)
        dashboard = newDashboard
        newDashboard.InitializeDashboard(VelratoWorkspaceDashboardMode.Receipts, CanViewAmounts)
        newDashboard.SetAccessState(SilaWorkspaceDashboardAccessState.Allowed, Nothing)
        Return newDashboard
    End Function

    ''' <summary>
    ''' Unlike EnsureDashboard, this never creates the dashboard; it is false until one exists and
    ''' stays false after it is disposed.
    ''' </summary>
    Private Function IndicatorsViewReady() As Boolean
        Return _canViewDashboard AndAlso dashboard IsNot Nothing AndAlso Not dashboard.IsDisposed
    End Function

#End Region

#Region "Module ribbon setup"

    Public Property WorkspaceRibbonCommands As List(Of SilaWorkspaceRibbonCommand)
    Public Property ModuleDefinition As VelratoWorkspaceModuleDefinition Implements ISilaWorkspaceModuleRoot.ModuleDefinition
    Public Property ReceiptProfile As VelratoWorkspaceReceiptProfile
    Public Property ModuleType As String = "Receipts"
    Public Property CanViewAmounts As Boolean = True
    Public Property CanOpenReport As Boolean = True

    Private ReadOnly Property SchedulerModuleKey As String
        Get
            ' Uses the module definition key when it is non-blank, otherwise the full name of the
            ' form's runtime type.
            If ModuleDefinition IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(ModuleDefinition.Key) Then Return ModuleDefinition.Key
            Return MyBase.GetType().FullName
        End Get
    End Property

    Public Property ReportSvgImage As SvgImage
    Public Property ReportCaption As String = String.Empty

#End Region

#Region "Load workspace"

    ''' <summary>
    ''' Order matters: BuildDocumentTypes reads ModuleDefinition, so the owner's catalog lookup must
    ''' run first, and the dashboard provider needs the finished type list.
    ''' </summary>
    Private Sub FrmWorkspaceReceipts_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Without a profile the combined profile is used, and its ModuleType replaces the default
        ' only when non-blank.
        If ReceiptProfile Is Nothing Then
            ReceiptProfile = VelratoWorkspaceReceiptProfile.CreateCombined()
        End If
        If Not String.IsNullOrWhiteSpace(ReceiptProfile.ModuleType) Then ModuleType = ReceiptProfile.ModuleType
        Dim workspace = TryCast(Owner, FrmMain)
        If ModuleDefinition Is Nothing AndAlso workspace IsNot Nothing Then
            ModuleDefinition = workspace.GetWorkspaceCatalogModule(ReceiptProfile.ModuleKey)
        End If
        BuildDocumentTypes()
        _dashboardProvider = New SilaReceiptsWorkspaceDashboardProvider(_documentTypes.Where(Function(value) Not IsVoucherDocumentType(value)).ToList())
        ApplyWorkspaceAuthorization()
        ApplyRibbonLayout()
        BeginReferenceLoad()
    End Sub

    Private Sub RetryStaleReferenceLoad()
        ' Returns quietly once the form is closing, disposed or its lifetime token is cancelled.
        If _closing OrElse IsDisposed OrElse Disposing OrElse _lifetimeCancellation Is Nothing OrElse _lifetimeCancellation.IsCancellationRequested Then Return
        ' A retry is posted only when the gate reports the load as newly stale and a window handle
        ' exists for BeginInvoke.
        If _referenceLoadGate.MarkStale() AndAlso IsHandleCreated Then
            Try
                ' BeginReferenceLoad is queued on the UI thread; the exception is swallowed when
                ' the handle goes away between the check and the post.
                BeginInvoke(New MethodInvoker(AddressOf BeginReferenceLoad))
            Catch ex As InvalidOperationException
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Builds the list in three passes: profile document types, then voucher types not yet present,
    ''' then allowed command types from the module groups by ItemOrder. Example: profile {3,3,0,5},
    ''' vouchers {25,5}, commands type 7 (order 2) and 3 (order 1) give [3,5,25,7].
    ''' </summary>
    Private Sub BuildDocumentTypes()
        _documentTypes.Clear()
        If ReceiptProfile IsNot Nothing AndAlso ReceiptProfile.DocumentTypes IsNot Nothing Then
            _documentTypes.AddRange(ReceiptProfile.DocumentTypes.Where(Function(value) value > 0).Distinct())
        End If
        If ReceiptProfile IsNot Nothing AndAlso ReceiptProfile.VoucherDocumentTypes IsNot Nothing Then
            ' The filter is evaluated per item while items are added, so a type repeated in the
            ' voucher list is added only once.
            For Each documentType In ReceiptProfile.VoucherDocumentTypes.Where(Function(value) value > 0 AndAlso Not _documentTypes.Contains(value))
                _documentTypes.Add(documentType)
            Next
        End If
        ' Without module groups, only the profile-derived types remain.
        If ModuleDefinition Is Nothing OrElse ModuleDefinition.Groups Is Nothing Then Return

        ' Types 11 and 1011 are left out because ConfigureSharedCommands shows them through the
        ' two settlement buttons rather than as sheet groups.
        Dim candidates = ModuleDefinition.Groups _
            .Where(Function(group) group IsNot Nothing AndAlso group.Commands IsNot Nothing) _
            .SelectMany(Function(group) group.Commands) _
            .Where(Function(candidate) candidate IsNot Nothing AndAlso
                                      candidate.Allowed AndAlso
                                      candidate.DocumentInfo IsNot Nothing AndAlso
                                      candidate.DocumentInfo.DocumentType > 0 AndAlso
                                      candidate.DocumentInfo.DocumentType <> 11 AndAlso
                                      candidate.DocumentInfo.DocumentType <> 1011) _
            .OrderBy(Function(candidate) candidate.ItemOrder)
        For Each candidate In candidates
            If Not _documentTypes.Contains(candidate.DocumentInfo.DocumentType) Then _documentTypes.Add(candidate.DocumentInfo.DocumentType)
        Next
    End Sub

    ''' <summary>
    ''' False when the profile or its voucher list is missing.
    ''' </summary>
    Private Function IsVoucherDocumentType(documentType As Integer) As Boolean
        Return ReceiptProfile IsNot Nothing AndAlso ReceiptProfile.VoucherDocumentTypes IsNot Nothing AndAlso
               ReceiptProfile.VoucherDocumentTypes.Contains(documentType)
    End Function

    ''' <summary>
    ''' Caption precedence: module definition caption, then form Text, then profile caption, then a
    ''' fixed fallback; each is trimmed.
    ''' </summary>
    Private Function GetModuleCaption() As String
        If ModuleDefinition IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(ModuleDefinition.Caption) Then
            Return ModuleDefinition.Caption.Trim()
        End If
        If Not String.IsNullOrWhiteSpace(Text) Then Return Text.Trim()
        If ReceiptProfile IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(ReceiptProfile.ModuleCaption) Then
            Return ReceiptProfile.ModuleCaption.Trim()
        End If
        Return "المقبوضات والمدفوعات"
    End Function

    ''' <summary>
    ''' Rows whose name is blank after trimming add no entry; a later row with the same type
    ''' overwrites an earlier caption.
    ''' </summary>
    Private Sub CacheDocumentTypeNames(names As DataTable)
        _documentCaptions.Clear()
        If names Is Nothing Then Return
        For Each row As DataRow In names.Rows
            Dim documentType = Convert.ToInt32(row("DocumentType"), CultureInfo.InvariantCulture)
            Dim caption = Convert.ToString(row("DocumentTypeName")).Trim()
            If caption.Length > 0 Then _documentCaptions(documentType) = caption
        Next
    End Sub

#End Region

#Region "Module ribbon construction"

    ''' <summary>
    ''' Report button and group follow CanOpenReport; the caption comes from ReportCaption, else the
    ''' profile, and stays unchanged when both are blank.
    ''' </summary>
    Private Sub ConfigureSharedCommands()
        If ReportSvgImage IsNot Nothing Then
            barReceiptReport.ImageOptions.SvgImage = ReportSvgImage
        End If
        Dim captionText As String = ReportCaption
        If String.IsNullOrWhiteSpace(captionText) AndAlso ReceiptProfile IsNot Nothing Then captionText = ReceiptProfile.ReportCaption
        If Not String.IsNullOrWhiteSpace(captionText) Then barReceiptReport.Caption = captionText.Trim()
        barReceiptReport.Enabled = CanOpenReport
        barReceiptReport.Visibility = If(CanOpenReport, BarItemVisibility.Always, BarItemVisibility.Never)
        Dim reportPageCaption As String = If(ReceiptProfile Is Nothing, String.Empty, ReceiptProfile.ReportPageCaption)
        If String.IsNullOrWhiteSpace(reportPageCaption) Then reportPageCaption = "التقارير"
        groupReceiptReports.Text = reportPageCaption.Trim()
        groupReceiptReports.Visible = CanOpenReport

        ' Settlement commands are looked up only when the profile includes that settlement;
        ' otherwise ApplyCommandSource hides the button.
        Dim cashCommand As SilaWorkspaceRibbonCommand = If(ReceiptProfile IsNot Nothing AndAlso ReceiptProfile.IncludeCashSettlement,
                                                           GetWorkspaceCommand(11), Nothing)
        Dim cardCommand As SilaWorkspaceRibbonCommand = If(ReceiptProfile IsNot Nothing AndAlso ReceiptProfile.IncludeCardSettlement,
                                                           GetWorkspaceCommand(1011), Nothing)
        ApplyCommandSource(barSettlementCash, cashCommand, GetDocumentCaption(11))
        ApplyCommandSource(barSettlementCard, cardCommand, GetDocumentCaption(1011))
        ' Only offered when 25 is one of the profile's voucher types; BuildDocumentRibbon later
        ' decides the final visibility of this button.
        Dim voucherCommand As SilaWorkspaceRibbonCommand = If(IsVoucherDocumentType(25),
                                                              GetWorkspaceCommand(25), Nothing)
        ApplyCommandSource(barFinancialVoucher, voucherCommand, "سند مالي")
        groupTransfersActions.Text = "التسويات"
        ' The settlements group is shown when at least one settlement button is visible.
        groupTransfersActions.Visible = barSettlementCash.Visibility = BarItemVisibility.Always OrElse
                                        barSettlementCard.Visibility = BarItemVisibility.Always
    End Sub

    ''' <summary>
    ''' Always sets the caption; a missing command disables and hides the item and keeps its current
    ''' image.
    ''' </summary>
    Private Shared Sub ApplyCommandSource(item As BarButtonItem, command As SilaWorkspaceRibbonCommand, caption As String)
        item.Caption = caption
        item.Enabled = command IsNot Nothing AndAlso command.Enabled
        item.Visibility = If(command IsNot Nothing AndAlso command.Visible, BarItemVisibility.Always, BarItemVisibility.Never)
        If command IsNot Nothing Then item.ImageOptions.SvgImage = command.SvgImage
    End Sub

    ''' <summary>
    ''' Expects columns DocumentType, DocumentTypeName, SheetID and SheetName; a Nothing table hides
    ''' every document group.
    ''' </summary>
    Private Sub BuildDocumentRibbon(sheets As DataTable)
        _groupDocumentTypes.Clear()
        ' Ensures at least one group per type; any slots past the type count are hidden below.
        EnsureDocumentGroupSlots(_documentTypes.Count)
        Dim documentGroups = GetDocumentGroups()
        Dim liveItemKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        For groupIndex = 0 To documentGroups.Length - 1
            Dim documentGroup = documentGroups(groupIndex)
            If groupIndex >= _documentTypes.Count Then
                documentGroup.Visible = False
                Continue For
            End If

            Dim documentType = _documentTypes(groupIndex)
            _groupDocumentTypes(documentGroup) = documentType
            Dim header = GetWorkspaceCommand(documentType)
            ' Rows for this type are sorted by SheetID so buttons appear in sheet order.
            Dim groupRows = If(sheets Is Nothing,
                               New DataRow() {},
                               sheets.Select("DocumentType=" & documentType.ToString(CultureInfo.InvariantCulture), "SheetID"))
            ' A group is shown only when its command exists, is visible and the type has at least
            ' one sheet, so header is non-null in the rest of the loop.
            Dim headerVisible = header IsNot Nothing AndAlso header.Visible AndAlso groupRows.Length > 0
            documentGroup.Visible = headerVisible
            If Not headerVisible Then Continue For

            ' The first row's name refreshes the caption cache before the group title is built.
            Dim databaseCaption = Convert.ToString(groupRows(0)("DocumentTypeName")).Trim()
            If databaseCaption.Length > 0 Then _documentCaptions(documentType) = databaseCaption
            documentGroup.Text = "دفاتر " & GetDocumentCaption(documentType)
            For Each row In groupRows
                Dim sheetID = Convert.ToInt32(row("SheetID"), CultureInfo.InvariantCulture)
                Dim sheetName = Convert.ToString(row("SheetName"))
                ' The key depends only on SheetID, so the same sheet keeps the same button across
                ' rebuilds; it is recorded as live for the stale-item pass.
                Dim sheetKey = "barWorkspaceReceiptSheet" & sheetID.ToString(CultureInfo.InvariantCulture)
                liveItemKeys.Add(sheetKey)
                Dim button = SilaWorkspaceDynamicRibbonManager.FindGeneratedItemByKey(_generatedSheetButtons, sheetKey)
                If button Is Nothing Then
                    ' Ids come from the ribbon counter: with MaxItemId 40 the button gets Id 41
                    ' and the counter becomes 42.
                    button = New BarButtonItem With {
                        .Id = ribbonReceiptCommands.MaxItemId + 1,
                        .Name = sheetKey,
                        .LargeWidth = 100,
                        .RibbonStyle = RibbonItemStyles.All
                    }
                    ribbonReceiptCommands.MaxItemId = button.Id + 1
                    AddHandler button.ItemClick, AddressOf SheetButton_ItemClick
                    ribbonReceiptCommands.Items.Add(button)
                    _generatedSheetButtons.Add(button)
                End If
                button.Caption = sheetName
                ' Tag is replaced every pass so the click handler sees the current type, ID and
                ' name.
                button.Tag = New ReceiptSheetCommand With {.DocumentType = documentType, .SheetID = sheetID, .SheetName = sheetName}
                ' Sheet buttons share the enabled and visible state of their document type's
                ' command.
                button.Enabled = header.Enabled
                button.Visibility = If(header.Visible, BarItemVisibility.Always, BarItemVisibility.Never)
                VelratoWorkspaceRibbonReducePolicy.ApplyItemIcon(button, header.SvgImage, header.RasterImage, ModuleDefinition?.SvgImage, ModuleDefinition?.RasterImage)
                button.ImageOptions.SvgImageSize = Size.Empty
                ' Places the button's link in this group, whether the button is new or was shown
                ' elsewhere before.
                SilaWorkspaceDynamicRibbonManager.MoveItemLink(documentGroups, documentGroup, button)
            Next
        Next

        Dim voucherHeader = GetWorkspaceCommand(25)
        Dim voucherSheetCount = If(sheets Is Nothing,
                                   0,
                                   sheets.Select("DocumentType=" & (25).ToString(CultureInfo.InvariantCulture)).Length)
        ' The standalone voucher button appears only when type 25 has no sheets; when sheets exist
        ' they appear in their own document group instead.
        Dim voucherVisible = IsVoucherDocumentType(25) AndAlso voucherSheetCount = 0 AndAlso
                             voucherHeader IsNot Nothing AndAlso voucherHeader.Visible
        barFinancialVoucher.Visibility = If(voucherVisible, BarItemVisibility.Always, BarItemVisibility.Never)
        groupFinancialVouchers.Visible = voucherVisible

        ' Buttons whose keys were not seen in this pass are removed, with
        ' DetachGeneratedSheetButton unhooking each first.
        SilaWorkspaceDynamicRibbonManager.RemoveStaleItems(ribbonReceiptCommands, _generatedSheetButtons, liveItemKeys, documentGroups, AddressOf DetachGeneratedSheetButton)
        ' Runs last so it sees the final group and button visibility from this build.
        UpdateSingleSurfaceVisibility()
    End Sub

    Private Sub DetachGeneratedSheetButton(item As BarButtonItem)
        ' Removes the click handler so a removed button no longer reaches SheetButton_ItemClick.
        If item IsNot Nothing Then RemoveHandler item.ItemClick, AddressOf SheetButton_ItemClick
    End Sub

#End Region

End Class
