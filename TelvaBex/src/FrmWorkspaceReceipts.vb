' Drives the receipts workspace's "my work" panel. It creates a load coordinator on first use and
' builds quick-new rows from the enabled generated sheet ribbon buttons. It shows notices when no
' books are permitted or when reference data fails to load, and it sends the panel's reload, open
' and quick-new events back to the ribbon commands and document opening. The shared flags
' _workspaceReady and _closing decide whether a request runs. A reload before the workspace is
' ready restarts the reference load; after that it starts a my-work load.
Imports System.Threading
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraTab
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmWorkspaceReceipts
    Inherits DevExpress.XtraEditors.XtraForm
    Implements ISilaWorkspaceModuleRoot,
               ISilaWorkspaceRefreshableModule,
               ISilaWorkspaceActivatableModule,
               ISilaWorkspaceModuleLifecycle,
               ISilaWorkspacePersistentViewModule
    '=============================
    ' Shell
    '=============================
    '=============================
    ' Dashboard
    '=============================
    Private _dashboardProvider As ISilaWorkspaceDashboardProvider
    Private _canViewDashboard As Boolean
    Private _authorizationInitialized As Boolean
    '=============================
    ' Ribbon Commands metaData
    '=============================

    '=============================
    ' Ribbon members
    '=============================
    Private _analyticsCancellation As CancellationTokenSource
    Private _movementCancellation As CancellationTokenSource
    Private _analyticsVersion As Integer
    Private _movementVersion As Integer
    Private _refreshVersion As Long
    Private _pendingLoads As Integer
    Private _activeDocumentType As Integer
    ''' <summary>
    ''' False sends ReloadRequested to a reference-load restart instead of a my-work load, and
    ''' blocks stale refreshes.
    ''' </summary>
    Private _workspaceReady As Boolean
    ''' <summary>
    ''' Checked by the event handlers and refresh methods so that panel events arriving during
    ''' shutdown are ignored.
    ''' </summary>
    Private _closing As Boolean

    Private _configuredCanViewAmounts As Boolean
    Private _configuredCanOpenReport As Boolean

    Private _myWorkLoads As SilaWorkspaceMyWorkLoadCoordinator

    ''' <summary>
    ''' Created on first access and bound to the myWork control; CancelMyWorkLoad reads the field
    ''' directly so that cancelling never creates a coordinator.
    ''' </summary>
    Private ReadOnly Property MyWorkLoads As SilaWorkspaceMyWorkLoadCoordinator
        Get
            If _myWorkLoads Is Nothing Then _myWorkLoads = New SilaWorkspaceMyWorkLoadCoordinator(myWork)
            Return _myWorkLoads
        End Get
    End Property

    ''' <summary>
    ''' Drops zero, negative and voucher types and keeps the first occurrence of each, e.g. {3, 0,
    ''' 3, 5} where 5 is a voucher type gives {3}.
    ''' </summary>
    Private Function MyWorkDocumentTypes() As Integer()
        Return _documentTypes.Where(Function(value) value > 0 AndAlso Not IsVoucherDocumentType(value)).Distinct().ToArray()
    End Function

    Private Sub CancelMyWorkLoad()
        If _myWorkLoads IsNot Nothing Then _myWorkLoads.Cancel()
    End Sub

    Private Sub RefreshMyWorkIfStale()
        ' Every condition must hold: IsLoading prevents overlapping loads, IsStale skips fresh
        ' data, and the scheduler check limits loading to the active module.
        If _workspaceReady AndAlso Not _closing AndAlso Not IsDisposed AndAlso Not Disposing AndAlso
           _shell.IsMyWorkVisibleView AndAlso Not MyWorkLoads.IsLoading AndAlso MyWorkLoads.IsStale AndAlso
           SilaWorkspaceActiveLoadScheduler.IsActiveModule(SchedulerModuleKey) Then
            BeginMyWorkLoad()
        End If
    End Sub

    Private Function CreateMyWorkKpiContext(documentType As Integer) As SilaWorkspaceDashboardContext
        ' The KPIs cover the current week and the first page only.
        Dim period = VelratoWorkspaceDateRangeHelper.CurrentWeek(Nothing)
        Dim context As New SilaWorkspaceDashboardContext() With {
            .Mode = VelratoWorkspaceDashboardMode.Receipts,
            .DocumentType = documentType,
            .FromDate = period.FromDate,
            .ToDate = period.ToDate,
            .PeriodKey = period.PeriodKey,
            .PageIndex = 1,
            .CanViewAmounts = CanViewAmounts
        }
        ' DataScope is set only when the module has an authorization definition; otherwise the
        ' context keeps its default.
        If ModuleDefinition IsNot Nothing AndAlso ModuleDefinition.Authorization IsNot Nothing Then context.DataScope = ModuleDefinition.Authorization.Scope
        If ReceiptProfile IsNot Nothing Then context.ReceiptAccountPerspective = ReceiptProfile.GetAccountPerspective(documentType)
        Return context
    End Function

    Private Sub RefreshMyWorkQuickNew()
        If myWork Is Nothing OrElse myWork.IsDisposed OrElse _closing Then Return

        Dim table As New DataTable()
        table.Columns.Add("SheetID", GetType(Long))
        table.Columns.Add("DocumentType", GetType(Integer))
        table.Columns.Add("Caption", GetType(String))

        ' Disabled buttons, buttons set to Never, and buttons whose Tag is not a
        ' ReceiptSheetCommand are skipped. Rows are ordered by the type's position in
        ' _documentTypes, where an absent type gets -1 and sorts first, and then by SheetID.
        For Each command As ReceiptSheetCommand In _generatedSheetButtons.
                Where(Function(item) item IsNot Nothing AndAlso item.Enabled AndAlso item.Visibility <> BarItemVisibility.Never).
                Select(Function(item) TryCast(item.Tag, ReceiptSheetCommand)).
                Where(Function(candidate) candidate IsNot Nothing).
                OrderBy(Function(candidate) _documentTypes.IndexOf(candidate.DocumentType)).
                ThenBy(Function(candidate) candidate.SheetID)
            ' A null sheet name becomes empty before trimming, so the caption is never built from
            ' Nothing.
            table.Rows.Add(CLng(command.SheetID), command.DocumentType, $"جديد في دفتر {If(command.SheetName, String.Empty).Trim()}")
        Next

        myWork.BindQuickNew(table)
    End Sub

    Private Sub ShowMyWorkWithoutBooks()
        If myWork Is Nothing OrElse myWork.IsDisposed Then Return
        ' KPIs, documents and quick-new rows are all cleared before the notice, which passes
        ' False, unlike the error notice below, which passes True.
        myWork.HideKpis()
        myWork.BindDocuments(Nothing)
        myWork.BindQuickNew(Nothing)
        myWork.ShowNotice($"لا توجد دفاتر أو عمليات {GetModuleCaption()} مسموحة لهذا المستخدم.", False)
    End Sub

    Private Sub ShowMyWorkReferenceError(ex As Exception)
        ' Cancelled loads end silently without a notice.
        If myWork Is Nothing OrElse myWork.IsDisposed OrElse TypeOf ex Is OperationCanceledException Then Return
        myWork.ShowNotice($"تعذر تحميل دفاتر {GetModuleCaption()}. {VelratoFailureDiagnostics.CustomerMessage(ex.Message, "أعد المحاولة.")}", True)
    End Sub

    Private Sub myWork_ReloadRequested() Handles myWork.ReloadRequested
        If _closing OrElse IsDisposed OrElse Disposing Then Return
        If Not _workspaceReady Then
            ' When the gate reports no restart is needed, the request is ignored and the current
            ' reference load continues.
            If _referenceLoadGate.NeedsRestart Then
                myWork.ClearNotice()
                BeginReferenceLoad()
            End If
        Else
            BeginMyWorkLoad()
        End If
    End Sub

    Private Sub myWork_DocumentOpenRequested(documentType As Integer, documentId As Long, sheetId As Long) Handles myWork.DocumentOpenRequested
        ' The sheet id must fit an Integer because command SheetIDs are compared as Integer, and
        ' types outside MyWorkDocumentTypes, such as vouchers, are rejected.
        If _closing OrElse IsDisposed OrElse Disposing OrElse sheetId <= 0 OrElse sheetId > Integer.MaxValue OrElse
           Not MyWorkDocumentTypes().Contains(documentType) Then Return
        Dim targetSheetId = CInt(sheetId)
        Dim command = _generatedSheetButtons.Select(Function(item) TryCast(item.Tag, ReceiptSheetCommand)).
            FirstOrDefault(Function(candidate) candidate IsNot Nothing AndAlso candidate.DocumentType = documentType AndAlso candidate.SheetID = targetSheetId)
        ' If no generated button matches, the document still opens, with an empty sheet name.
        OpenExistingDocument(documentType, targetSheetId, documentId, If(command Is Nothing, String.Empty, command.SheetName))
    End Sub

    Private Sub myWork_QuickNewRequested(sheetId As Long, documentType As Integer) Handles myWork.QuickNewRequested
        If _closing OrElse IsDisposed OrElse Disposing Then Return
        ' The sheet id is formatted in invariant culture, so sheet 12 gives
        ' barWorkspaceReceiptSheet12.
        Dim itemKey = "barWorkspaceReceiptSheet" & sheetId.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim item = SilaWorkspaceDynamicRibbonManager.FindGeneratedItemByKey(_generatedSheetButtons, itemKey)
        ' The enabled and visibility checks are repeated here so that a row from an older
        ' quick-new table cannot run a disabled or hidden command.
        If item Is Nothing OrElse Not item.Enabled OrElse item.Visibility = BarItemVisibility.Never Then Return
        ExecuteSheetCommand(TryCast(item.Tag, ReceiptSheetCommand))
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

End Class
