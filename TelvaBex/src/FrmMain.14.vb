' Runs workspace shortcuts and home-screen requests on the main ribbon form by turning each
' request into a route, then into a ribbon command, a report form or a document book form. A
' shortcut goes through ResolveWorkspaceShortcut, is checked for Enabled, and becomes the current
' route through SetWorkspaceCurrentRoute before it is dispatched by TargetKind. The current route
' is then read back by ResolveCurrentWorkspaceShortcut and UpdateWorkspaceShortcutAction to drive
' the pin/unpin ribbon toggle. State is shared through several fields: the
' _workspaceShortcutSheets row cache, the _workspaceShortcutBinders map keyed by owner form,
' _workspaceResolvedShortcuts and the home form. Report and document-book paths call
' EnsureWorkspaceHomeTab first, because the home form is the owner passed to every form they open.
Imports DevExpress.Utils
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraScheduler
Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports TwainDotNet
Imports EloamDllDemo.CameraInfo
Imports System.Drawing
Imports EloamDllDemo
Imports System.Net.WebRequestMethods
Imports System.Threading.Channels
Imports System.ServiceProcess
Imports DevExpress.XtraReports.UI
Imports System.Web
Imports System.Windows
Imports TalabatNodeLibrary
Imports System.Drawing.Text
Imports DevExpress.XtraBars
Imports TelvaBex.TelvaBexModule
Imports System.Windows.Media.Media3D
Imports System.Net
Imports System.Web.UI.WebControls
Imports Telegram.Bot.Types
Imports ZaldaTor.Models
Imports System.Web.UI
Imports ServiceCenterSystem
Imports Telegram.Bot.Types.ReplyMarkups
Imports ServiceCenterSystem.Server
Imports DevExpress.XtraReports.Parameters
Imports System.Reflection
Imports DevExpress.DirectX.Common.Direct2D
Imports DevExpress.Office.Utils
Imports DevExpress.Office.Drawing
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports System.Web.Http.Controllers
Imports ExcelDataReader.Log
Imports Renci.SshNet.Messages
Imports System.Web.Http.Results
Imports System.Windows.Forms

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Workspace Shortcuts"
    ''' <summary>
    ''' Flattens the module's command groups, skipping null groups and commands, and keeps commands
    ''' whose route or base document type equals documentType. The descending sort on the
    ''' IsBookCommand flag puts book commands first, so a book command wins over an ordinary match
    ''' for the same type. Because LINQ ordering is stable, ties keep catalog order. A null module
    ''' or null Groups makes the whole chain return Nothing.
    ''' </summary>
    Private Function FindWorkspaceDocumentCommand(ByVal moduleDefinition As VelratoWorkspaceModuleDefinition, ByVal documentType As Integer) As VelratoWorkspaceCommandDefinition
        Return moduleDefinition?.Groups?.
            Where(Function(group) group IsNot Nothing AndAlso group.Commands IsNot Nothing).
            SelectMany(Function(group) group.Commands).
            Where(Function(command) command IsNot Nothing AndAlso
                                   (command.Route?.DocumentType = documentType OrElse
                                    command.BaseDocumentType = documentType)).
            OrderByDescending(Function(command) SilaWorkspaceDocumentCommandResolver.IsBookCommand(WorkspaceCommandName(command))).
            FirstOrDefault()
    End Function

    ''' <summary>
    ''' Gives the name used to identify a command: the ribbon item's name if it is non-blank,
    ''' otherwise Key. The result is never Nothing, so callers can pass it straight to string
    ''' comparisons.
    ''' </summary>
    Private Shared Function WorkspaceCommandName(ByVal commandDefinition As VelratoWorkspaceCommandDefinition) As String
        If commandDefinition Is Nothing Then
            Return String.Empty
        End If

        If commandDefinition.SourceItem IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(commandDefinition.SourceItem.Name) Then
            Return commandDefinition.SourceItem.Name
        End If

        Return If(commandDefinition.Key, String.Empty)
    End Function

    ''' <summary>
    ''' Looks a sheet row up in three tiers: this form's own cache, then the shared reference table
    ''' for documentType, then a single-row database query. Each hit is stored in
    ''' _workspaceShortcutSheets. Misses and failures are not cached, so asking again for a missing
    ''' sheet repeats the query.
    ''' </summary>
    Private Function LoadWorkspaceSheet(ByVal sheetID As Integer, Optional ByVal documentType As Integer = 0) As DataRow
        ' Non-positive IDs short-circuit before any cache or database access.
        If sheetID <= 0 Then
            Return Nothing
        End If

        Dim cachedSheet As DataRow = Nothing
        If _workspaceShortcutSheets.TryGetValue(sheetID, cachedSheet) Then
            Return cachedSheet
        End If

        Dim loadedSheets = VelratoWorkspaceReferenceCache.TryGetLoadedSheets(documentType)
        ' The reference table is used only when it has all three columns that callers read;
        ' otherwise the lookup falls through to the database.
        If loadedSheets IsNot Nothing AndAlso
           loadedSheets.Columns.Contains("SheetID") AndAlso
           loadedSheets.Columns.Contains("SheetName") AndAlso
           loadedSheets.Columns.Contains("DocumentTypeName") Then
            For Each sheet As DataRow In loadedSheets.Rows
                ' The cell is converted through ToDec and then CInt, so the comparison is numeric
                ' and does not depend on the column's storage type.
                If CInt(TelvaBexModule.OBJ.ToDec(sheet("SheetID"), Nothing)) = sheetID Then
                    _workspaceShortcutSheets(sheetID) = sheet
                    Return sheet
                End If
            Next
        End If

        Try
            ' sheetID is an Integer formatted with the invariant culture, so the literal is always
            ' plain digits. BookCondition appends the branch filter, and soft-deleted rows (Del =
            ' 1) are excluded.
            Dim result = VelratoReadOnlyDataLoader.ExecuteDataTable(
                "SELECT TOP(1) s.SheetID,s.SheetName,s.DocumentType,dt.DocumentTypeName " &
                "FROM dbo.TblSheet s LEFT JOIN dbo.TblDocumentType dt ON dt.DocumentType=s.DocumentType " &
                "WHERE ISNULL(s.Del,0)<>1 AND s.SheetID=" & sheetID.ToString(CultureInfo.InvariantCulture) & VelratoBranchScope.BookCondition("s.BranchID"), 30)

            If result.Rows.Count > 0 Then
                _workspaceShortcutSheets(sheetID) = result.Rows(0)
                Return result.Rows(0)
            End If
        Catch ex As Exception
            Trace.WriteLine("Workspace shortcut sheet lookup failed: " & ex.ToString())
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' A disabled shortcut shows a denial only for ribbon-command routes; report and document-book
    ''' routes are dropped silently. The route is made current before dispatch, so the pin toggle
    ''' reflects it even if the target then declines to open.
    ''' </summary>
    Private Sub ExecuteWorkspaceShortcut(ByVal shortcut As SilaWorkspaceShortcutDefinition)
        Dim resolved = ResolveWorkspaceShortcut(shortcut, Nothing)
        If resolved Is Nothing Then
            Return
        End If

        If Not resolved.Enabled Then
            If resolved.Route IsNot Nothing AndAlso
               resolved.Route.TargetKind = SilaWorkspaceShortcutTargetKind.RibbonCommand Then
                ShowWorkspaceRibbonDenial(FindWorkspaceRibbonItem(resolved.Route.SourceCommandName))
            End If
            Return
        End If

        Dim route = resolved.Route
        SetWorkspaceCurrentRoute(route)
        Select Case route.TargetKind
            Case SilaWorkspaceShortcutTargetKind.RibbonCommand
                ' A null command definition means the ribbon item could not be found or permission
                ' refused execution, and both cases show the same denial.
                Dim moduleDefinition = ResolveWorkspaceShortcutModule(route)
                Dim commandDefinition = CreateWorkspaceShortcutCommandDefinition(moduleDefinition, route)
                If commandDefinition IsNot Nothing Then
                    ExecuteWorkspaceHomeCommandDirect(commandDefinition)
                Else
                    ShowWorkspaceRibbonDenial(FindWorkspaceRibbonItem(route.SourceCommandName))
                End If
            Case SilaWorkspaceShortcutTargetKind.Report
                ExecuteWorkspaceShortcutReport(route)
            Case SilaWorkspaceShortcutTargetKind.DocumentBook
                ExecuteWorkspaceDocumentBook(route, resolved.Caption)
        End Select
    End Sub

    ''' <summary>
    ''' Builds a fresh command from the module's catalog command when there is one, otherwise from
    ''' the ribbon item with the route's source command name. Permission is evaluated on the item
    ''' name, and Nothing is returned unless execution is allowed. The result's Enabled combines
    ''' that permission with the catalog command's Enabled or, without one, the item's baseline
    ''' state. BaseDocumentType is resolved from the item name, the item's Tag info and the route's
    ''' document type.
    ''' </summary>
    Private Function CreateWorkspaceShortcutCommandDefinition(ByVal moduleDefinition As VelratoWorkspaceModuleDefinition, ByVal route As SilaWorkspaceRouteDescriptor) As VelratoWorkspaceCommandDefinition
        If route Is Nothing Then
            Return Nothing
        End If

        Dim commandDefinition = FindWorkspaceCommand(moduleDefinition, route.SourceCommandName)
        Dim sourceItem = If(commandDefinition Is Nothing, FindWorkspaceRibbonItem(route.SourceCommandName), commandDefinition.SourceItem)
        If sourceItem Is Nothing Then
            Return Nothing
        End If

        Dim permission As VelratoPermissionDecision = SilaPermissionEvaluator.EvaluateLegacyPermission(sourceItem.Name, True)
        If Not permission.ExecuteAllowed Then
            Return Nothing
        End If

        Return New VelratoWorkspaceCommandDefinition With {
            .Key = sourceItem.Name,
            .Caption = If(commandDefinition Is Nothing, sourceItem.Caption, commandDefinition.Caption),
            .DisplayCaption = If(commandDefinition Is Nothing, sourceItem.Caption, commandDefinition.DisplayCaption),
            .SvgImage = If(commandDefinition Is Nothing, sourceItem.ImageOptions.SvgImage, commandDefinition.SvgImage),
            .RasterImage = If(commandDefinition Is Nothing, WorkspaceCatalogRasterImage(sourceItem), commandDefinition.RasterImage),
            .SourceItem = sourceItem,
            .RibbonStyle = If(commandDefinition Is Nothing, sourceItem.RibbonStyle, commandDefinition.RibbonStyle),
            .Allowed = permission.DisplayAllowed,
            .Enabled = permission.ExecuteAllowed AndAlso If(commandDefinition Is Nothing, GetItemBaseline(sourceItem), commandDefinition.Enabled),
            .BaseDocumentType = SilaWorkspaceDocumentCommandResolver.ResolveDocumentType(
                sourceItem.Name,
                TryCast(sourceItem.Tag, VelratoWorkspaceDocumentCommandInfo),
                route.DocumentType),
            .Route = route.Copy()
        }
    End Function

    ''' <summary>
    ''' A non-positive sheet is refused. User number 0 allows every sheet, a negative number refuses
    ''' every sheet, and a positive number asks the authorization service. Any exception from that
    ''' check counts as refused.
    ''' </summary>
    Private Function WorkspaceShortcutSheetAllowed(ByVal sheetID As Integer) As Boolean
        If sheetID <= 0 Then
            Return False
        End If

        Dim userId = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        If userId = 0 Then
            Return True
        End If
        If userId < 0 Then
            Return False
        End If

        Try
            Return VelratoWorkspaceAuthorizationService.IsCurrentSheetAllowed(sheetID)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens the report behind a route. The two named invoice commands go to the module report when
    ''' the module key maps to an invoice report type; an unmapped key falls through to the generic
    ''' command path below. The receipt command opens FrmEsalHaraka directly. Every other command,
    ''' and unmapped invoice commands, run through CreateWorkspaceShortcutCommandDefinition; if that
    ''' returns Nothing the method does nothing and shows no denial.
    ''' </summary>
    Private Sub ExecuteWorkspaceShortcutReport(ByVal route As SilaWorkspaceRouteDescriptor)
        If route Is Nothing Then
            Return
        End If

        ' Must run before the check below, because the home form is the owner for every form
        ' opened here and a missing or disposed one aborts the call.
        EnsureWorkspaceHomeTab()
        If _workspaceHomeForm Is Nothing OrElse _workspaceHomeForm.IsDisposed Then
            Return
        End If
        SetWorkspaceCurrentRoute(route)

        If String.Equals(route.SourceCommandName, "BarFatoraHaraka", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(route.SourceCommandName, "BarGarmetraAmalHaraka", StringComparison.OrdinalIgnoreCase) Then
            Dim invoiceModuleType = WorkspaceInvoiceReportModuleType(route.ModuleKey)
            If invoiceModuleType.Length > 0 Then
                FrmSearchFatora_ModuleReportRequested(_workspaceHomeForm, invoiceModuleType, route.DocumentType)
                Return
            End If
        End If
        If String.Equals(route.SourceCommandName, "BarEsalHaraka", StringComparison.OrdinalIgnoreCase) Then
            Dim profile = GetReceiptProfile(route.ModuleKey)
            ' A positive route document type narrows the report to that single type; otherwise the
            ' profile's whole type list is used.
            Dim receiptDocumentTypes = If(route.DocumentType > 0, New Integer() {route.DocumentType}, profile.DocumentTypes)
            Dim receiptTitle = profile.ReportCaption
            Dim receiptTypeName As String = Nothing
            ' The type name comes only from the name cache. For example, profile caption "R" with
            ' cached name " T " gives the title "R - T"; an uncached type keeps "R" alone.
            If route.DocumentType > 0 AndAlso _workspaceShortcutDocumentTypeNames.TryGetValue(route.DocumentType, receiptTypeName) AndAlso Not String.IsNullOrWhiteSpace(receiptTypeName) Then
                receiptTitle = receiptTitle & " - " & receiptTypeName.Trim()
            End If
            Dim receiptReport As New FrmEsalHaraka With {
                .WorkspaceDocumentTypes = receiptDocumentTypes,
                .WorkspaceLoadAllSheets = True,
                .WorkspaceAllowSheetSelection = True,
                .WorkspaceReportTitle = receiptTitle
            }
            OpenFormInMainTab(receiptReport, receiptTitle, _workspaceHomeForm, Nothing)
            Return
        End If

        Dim moduleDefinition = ResolveWorkspaceShortcutModule(route)
        Dim reportCommand = CreateWorkspaceShortcutCommandDefinition(moduleDefinition, route)
        If reportCommand IsNot Nothing Then
            ExecuteWorkspaceHomeCommandDirect(reportCommand)
        End If
    End Sub

    ''' <summary>
    ''' Maps a module key, ignoring case, to the module type that the invoice report handler
    ''' expects. "StockDocuments" maps to the inventory type. Any key not listed returns an empty
    ''' string, which the caller takes as the signal to use the generic report path.
    ''' </summary>
    Private Shared Function WorkspaceInvoiceReportModuleType(ByVal moduleKey As String) As String
        If String.Equals(moduleKey, SalesModuleType, StringComparison.OrdinalIgnoreCase) Then
            Return SalesModuleType
        End If
        If String.Equals(moduleKey, PurchasesModuleType, StringComparison.OrdinalIgnoreCase) Then
            Return PurchasesModuleType
        End If
        If String.Equals(moduleKey, "StockDocuments", StringComparison.OrdinalIgnoreCase) Then
            Return InventoryModuleType
        End If
        If String.Equals(moduleKey, InventoryModuleType, StringComparison.OrdinalIgnoreCase) Then
            Return SalesModuleType
        End If
        If String.Equals(moduleKey, ManufacturingModuleType, StringComparison.OrdinalIgnoreCase) Then
            Return ManufacturingModuleType
        End If

        Return String.Empty
    End Function

    ''' <summary>
    ''' Opens the document list for one sheet and document type, and needs both values to be
    ''' positive. Type 11 opens the journal only in the Accounting module. Types 8, 9, 12, 19, 20
    ''' and 25 open the receipt form in any module. Everything else, including 11 outside
    ''' Accounting, opens the invoice search form. For example, DocumentType 9 with SheetID 4
    ''' reaches the receipt handler with sheet 4.
    ''' </summary>
    Private Sub ExecuteWorkspaceDocumentBook(ByVal route As SilaWorkspaceRouteDescriptor, ByVal caption As String)
        If route Is Nothing OrElse route.DocumentType <= 0 OrElse route.SheetID <= 0 Then
            Return
        End If

        EnsureWorkspaceHomeTab()
        If _workspaceHomeForm Is Nothing OrElse _workspaceHomeForm.IsDisposed Then
            Return
        End If
        SetWorkspaceCurrentRoute(route)

        If route.DocumentType = 11 AndAlso
           String.Equals(route.ModuleKey, "Accounting", StringComparison.OrdinalIgnoreCase) Then
            FrmWorkspaceAccounting_JournalRequested(_workspaceHomeForm, route.SheetID, caption, 0, 0)
            Return
        End If

        If route.DocumentType = 8 OrElse route.DocumentType = 9 OrElse route.DocumentType = 12 OrElse
           route.DocumentType = 19 OrElse route.DocumentType = 20 OrElse route.DocumentType = 25 Then
            FrmWorkspaceReceipt_EsalRequested(_workspaceHomeForm, route.DocumentType, caption, 0, route.SheetID)
            Return
        End If

        FrmSearchFatora_ModuleFatoraRequested(_workspaceHomeForm, route.DocumentType, caption, 0, route.SheetID)
    End Sub

    ''' <summary>
    ''' Keeps the pin/unpin ribbon item in step with the current route. The item is hidden, disabled
    ''' and unchecked when the Sila workspace is off or no valid route is current. Checked means the
    ''' current route matches one of the resolved pinned shortcuts. That flag picks both the
    ''' caption, which is also reused as the hint, and the star icon.
    ''' </summary>
    Private Sub UpdateWorkspaceShortcutAction()
        If BarWorkspaceShortcut Is Nothing Then
            Return
        End If

        Dim currentShortcut = ResolveCurrentWorkspaceShortcut()
        If Not UseSilaWorkspace OrElse currentShortcut Is Nothing Then
            BarWorkspaceShortcut.Visibility = BarItemVisibility.Never
            BarWorkspaceShortcut.Enabled = False
            BarWorkspaceShortcut.Checked = False
            Return
        End If

        BarWorkspaceShortcut.Visibility = BarItemVisibility.Always
        BarWorkspaceShortcut.Enabled = currentShortcut IsNot Nothing AndAlso currentShortcut.Enabled
        BarWorkspaceShortcut.Checked = currentShortcut IsNot Nothing AndAlso
            _workspaceResolvedShortcuts.Any(Function(shortcut) IsCurrentWorkspaceShortcut(currentShortcut, shortcut))
        BarWorkspaceShortcut.Caption = If(BarWorkspaceShortcut.Checked, "إزالة من اختصاراتي", "إضافة إلى اختصاراتي")
        BarWorkspaceShortcut.Hint = BarWorkspaceShortcut.Caption
        ' The raster images are cleared so that only the SVG star set below is shown.
        BarWorkspaceShortcut.ImageOptions.Image = Nothing
        BarWorkspaceShortcut.ImageOptions.LargeImage = Nothing
        BarWorkspaceShortcut.ImageOptions.SvgImage =
            If(BarWorkspaceShortcut.Checked, SilaWorkspaceShortcutIcons.StarPinned, SilaWorkspaceShortcutIcons.Star)
    End Sub

    ''' <summary>
    ''' Keeps exactly one shortcut binder per owner form. A repeat call only refreshes the existing
    ''' binder's candidates, so a different module or document-type list passed later is ignored for
    ''' that form. The document types are reduced to distinct positive values, for example {3, 0, 3,
    ''' -1, 5} becomes {3, 5}. They are captured, together with the module, in locals that the
    ''' candidate lambda closes over.
    ''' </summary>
    Friend Sub ConfigureWorkspaceShortcutMenu(ByVal ownerForm As Form, ByVal ribbon As RibbonControl, ByVal moduleDefinition As VelratoWorkspaceModuleDefinition, ByVal documentTypes As IEnumerable(Of Integer))
        If ownerForm Is Nothing OrElse ribbon Is Nothing OrElse moduleDefinition Is Nothing Then
            Return
        End If

        Dim existing As VelratoWorkspaceShortcutRibbonBinder = Nothing
        If _workspaceShortcutBinders.TryGetValue(ownerForm, existing) Then
            existing.RefreshCandidatesAsync()
            Return
        End If

        Dim candidateModule = moduleDefinition
        Dim candidateDocumentTypes = If(documentTypes, Enumerable.Empty(Of Integer)()).Where(Function(value) value > 0).Distinct().ToArray()
        Dim binder As New VelratoWorkspaceShortcutRibbonBinder(
            ribbon,
            Function() BuildWorkspaceShortcutCandidatesAsync(candidateModule, candidateDocumentTypes),
            AddressOf SetWorkspaceShortcutCandidatePinned)

        ' The binder is registered before Attach, so RefreshWorkspaceShortcutBinders and later
        ' calls can find it by form.
        _workspaceShortcutBinders(ownerForm) = binder
        binder.Attach(ownerForm)
    End Sub

    ''' <summary>
    ''' Does nothing for a null, disposed or unregistered form.
    ''' </summary>
    Friend Sub RefreshWorkspaceShortcutMenuCandidates(ByVal ownerForm As Form)
        If ownerForm Is Nothing OrElse ownerForm.IsDisposed Then
            Return
        End If

        Dim binder As VelratoWorkspaceShortcutRibbonBinder = Nothing
        If _workspaceShortcutBinders.TryGetValue(ownerForm, binder) AndAlso binder IsNot Nothing Then
            binder.RefreshCandidatesAsync()
        End If
    End Sub

    ''' <summary>
    ''' Treats a group as a report group when its trimmed caption contains either of the two Arabic
    ''' terms or "report", all without regard to case. A null or blank caption is never a report
    ''' group.
    ''' </summary>
    Private Shared Function IsWorkspaceShortcutReportGroup(ByVal groupCaption As String) As Boolean
        Dim caption = If(groupCaption, String.Empty).Trim()
        If caption.Length = 0 Then
            Return False
        End If

        Return caption.IndexOf("تقرير", StringComparison.CurrentCultureIgnoreCase) >= 0 OrElse
               caption.IndexOf("تقارير", StringComparison.CurrentCultureIgnoreCase) >= 0 OrElse
               caption.IndexOf("report", StringComparison.OrdinalIgnoreCase) >= 0
    End Function

    ''' <summary>
    ''' Pushes the set of pinned shortcut keys to every live binder. Group shortcuts are left out,
    ''' and keys compare without regard to case. The loop walks a ToList snapshot of the keys, which
    ''' lets disposed forms be removed from the dictionary mid-loop without invalidating the
    ''' enumeration.
    ''' </summary>
    Private Sub RefreshWorkspaceShortcutBinders()
        Dim pinnedKeys = New HashSet(Of String)(
            _workspaceResolvedShortcuts.Where(Function(shortcut) shortcut IsNot Nothing AndAlso Not shortcut.IsGroupShortcut).
                Select(Function(shortcut) shortcut.Key),
            StringComparer.OrdinalIgnoreCase)

        For Each binderForm In _workspaceShortcutBinders.Keys.ToList()
            If binderForm Is Nothing OrElse binderForm.IsDisposed Then
                _workspaceShortcutBinders.Remove(binderForm)
            Else
                _workspaceShortcutBinders(binderForm).RefreshPinnedState(pinnedKeys)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Wraps the current route and the current user number in a temporary shortcut, so that it
    ''' resolves exactly as a saved one would. A missing or invalid route yields Nothing, which
    ''' hides the pin toggle.
    ''' </summary>
    Private Function ResolveCurrentWorkspaceShortcut() As SilaWorkspaceShortcutDefinition
        If _workspaceCurrentRoute Is Nothing OrElse Not _workspaceCurrentRoute.IsValid Then
            Return Nothing
        End If

        Return ResolveWorkspaceShortcut(New SilaWorkspaceShortcutDefinition With {
            .UserNo = VelratoWorkspaceAuthorizationService.CurrentUserNumber(),
            .Route = _workspaceCurrentRoute.Copy()
        }, Nothing)
    End Function

    Private Sub workspaceHome_ShortcutRequested(shortcut As SilaWorkspaceShortcutDefinition) Handles workspaceHome.ShortcutRequested
        ExecuteWorkspaceShortcut(shortcut)
    End Sub

    ''' <summary>
    ''' Opens a module chosen on the home screen. Modules without commands are ignored. The route is
    ''' made current before any branch runs.
    ''' </summary>
    Private Sub workspaceHome_ModuleDefinitionRequested(moduleDefinition As VelratoWorkspaceModuleDefinition) Handles workspaceHome.ModuleDefinitionRequested
        If moduleDefinition Is Nothing OrElse Not moduleDefinition.HasCommands Then
            Return
        End If

        SetWorkspaceCurrentRoute(moduleDefinition.Route)
        ' The archive module runs its archive-center command directly; if no such command exists,
        ' nothing further happens, because the remaining branches are ElseIf alternatives.
        If String.Equals(moduleDefinition.Key, "RibbonPageArchive", StringComparison.OrdinalIgnoreCase) Then
            Dim archiveCommand = moduleDefinition.Groups.
                SelectMany(Function(group) group.Commands).
                FirstOrDefault(Function(command) command.SourceItem Is BarArchiveCenter)
            If archiveCommand IsNot Nothing Then
                ExecuteWorkspaceHomeCommandDirect(archiveCommand)
                Return
            End If
        ElseIf moduleDefinition.Key = "RibbonPageCRM" Then
            Dim crmAuthorization = RefreshWorkspaceAuthorization(moduleDefinition)
            If crmAuthorization IsNot Nothing AndAlso crmAuthorization.ModuleAllowed Then
                SilaCrmDesktop.Open(Me)
            End If
            Return
        ElseIf TryActivateWorkspaceModule(moduleDefinition.Key) Then
            Return
        Else
            Dim authorization = RefreshWorkspaceAuthorization(moduleDefinition)
            If authorization Is Nothing OrElse Not authorization.ModuleAllowed Then
                Return
            End If
            Select Case moduleDefinition.Key
                Case SalesModuleType
                    OpenWorkspaceSalesDashboard()
                Case PurchasesModuleType
                    OpenWorkspacePurchasesDashboard()
                Case "StockDocuments"
                    OpenWorkspaceStockDocumentsDashboard()
                Case InventoryModuleType
                    OpenWorkspaceInventoryDashboard()
                Case ManufacturingModuleType
                    OpenWorkspaceManufacturingDashboard()
                Case "Collections"
                    OpenWorkspaceReceiptDashboard(VelratoWorkspaceReceiptProfile.CreateCollections())
                Case PaymentsModuleType
                    OpenWorkspaceReceiptDashboard(VelratoWorkspaceReceiptProfile.CreatePayments())
                Case SettlementsModuleType
                    OpenWorkspaceReceiptDashboard(VelratoWorkspaceReceiptProfile.CreateSettlements())
                Case "ForeignCurrency"
                    OpenWorkspaceForeignCurrencyDashboard()
                Case "Accounting"
                    OpenWorkspaceAccountingDashboard()
                Case "FixedAssets"
                    OpenWorkspaceFixedAssetsDashboard()
                Case "Projects"
                    OpenWorkspaceProjectsDashboard()
                Case "Branches"
                    OpenWorkspaceBranchesDashboard()
                ' Keys without a dedicated dashboard get the generic module hub.
                Case Else
                    OpenWorkspaceModuleHub(moduleDefinition)
            End Select
        End If
    End Sub

    Private Sub workspaceHome_PurchasesRequested() Handles workspaceHome.PurchasesRequested
        OpenWorkspacePurchasesDashboard()
    End Sub

    ''' <summary>
    ''' The "alerts" kind opens the alert center. Any other kind opens only the module named by
    ''' moduleKey, through the same handler used for module requests, and an unknown key does
    ''' nothing.
    ''' </summary>
    Private Sub workspaceHome_MyDayItemRequested(ByVal kind As String, ByVal moduleKey As String, ByVal documentType As Integer, ByVal documentId As Long, ByVal sheetId As Long) Handles workspaceHome.MyDayItemRequested
        If String.Equals(kind, "alerts", StringComparison.OrdinalIgnoreCase) Then
            ShowSystemAlertsCenter("Notification")
            Return
        End If

        Dim moduleDefinition = GetWorkspaceCatalogModule(moduleKey)
        If moduleDefinition IsNot Nothing Then
            workspaceHome_ModuleDefinitionRequested(moduleDefinition)
        End If
    End Sub

    Private Sub workspaceHome_ReceiptsRequested() Handles workspaceHome.ReceiptsRequested
        OpenWorkspaceReceiptDashboard(VelratoWorkspaceReceiptProfile.CreateCollections())
    End Sub

    ''' <summary>
    ''' Runs a home-screen command. Disallowed or disabled commands are ignored. Administration
    ''' commands and the Security and archive modules run directly. Dashboard modules open their
    ''' module rather than the command.
    ''' </summary>
    Private Sub workspaceHome_CommandRequested(command As VelratoWorkspaceCommandDefinition) Handles workspaceHome.CommandRequested
        If command Is Nothing OrElse Not command.Allowed OrElse Not command.Enabled Then
            Return
        End If

        Dim modulePage = FindWorkspaceModuleForCommand(command)
        If IsWorkspaceDirectAdministrationCommand(command) OrElse IsWorkspaceDirectHomeCommandModule(modulePage) Then
            ExecuteWorkspaceHomeCommandDirect(command)
            Return
        End If
        If IsWorkspaceDashboardCommandModule(modulePage) Then
            workspaceHome_ModuleDefinitionRequested(modulePage)
            Return
        End If

        ' The module page is opened first. _workspaceActiveModuleForm is read only after that
        ' call, so it sees whichever form that call left active. A null form is still passed to
        ' the hub handler.
        If modulePage IsNot Nothing Then
            workspaceHome_ModuleDefinitionRequested(modulePage)
        End If

        Dim moduleForm = If(_workspaceActiveModuleForm Is Nothing OrElse _workspaceActiveModuleForm.IsDisposed, Nothing, _workspaceActiveModuleForm)
        If moduleForm IsNot Nothing Then
            ' Adoption starts before the route is set and the command is dispatched to the module
            ' form.
            BeginWorkspaceCommandAdoption(moduleForm)
        End If
        SetWorkspaceCurrentRoute(command.Route)
        WorkspaceModuleHub_CommandRequested(moduleForm, command)
    End Sub

    ''' <summary>
    ''' Only the Security and archive module keys, compared ignoring case, make their commands run
    ''' directly from the home screen; a null module returns False.
    ''' </summary>
    Private Shared Function IsWorkspaceDirectHomeCommandModule(ByVal moduleDefinition As VelratoWorkspaceModuleDefinition) As Boolean
        Return moduleDefinition IsNot Nothing AndAlso
            (String.Equals(moduleDefinition.Key, "Security", StringComparison.OrdinalIgnoreCase) OrElse
             String.Equals(moduleDefinition.Key, "RibbonPageArchive", StringComparison.OrdinalIgnoreCase))
    End Function
#End Region

End Class
