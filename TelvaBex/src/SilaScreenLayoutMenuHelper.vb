' Adds a layout submenu to the column header menus of DevExpress grid views and tree lists on open
' forms, and saves and restores their layouts through VelratoScreenLayoutService. Start runs a
' timer that polls Application.OpenForms. Each new form is walked at once, again 2 and 8 seconds
' later, and on activation at most once every 5 seconds, and handlers are attached to each grid,
' tree list, lookup editor and DataGridView found. Each attached view gets a registered context, a
' captured original layout and a deferred attempt to restore its stored default. Every piece of
' per-view state is keyed by identity hash and listed per form, so ForgetForm can clear it on
' close.
Imports System.ComponentModel
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Menu
Imports System.Reflection
Imports System.Runtime.CompilerServices

''' <summary>
''' The collections are changed from the timer tick, control events and BeginInvoke callbacks, all
''' of which run on the UI thread; only the icon cache is guarded by a lock.
''' </summary>
Public Module SilaScreenLayoutMenuHelper
    ''' <summary>
    ''' Command identifiers are stored in LayoutCommandTag.Command and matched by ExecuteCommand,
    ''' CommandIconKey, LoadCommandIcons and PrepareCloneInvoke.
    ''' </summary>
    Private Const CommandLoad As String = "Load"
    Private Const CommandSaveDefault As String = "SaveDefault"
    Private Const CommandResetOriginal As String = "ResetOriginal"
    Private Const CommandSaveNew As String = "SaveNew"
    Private Const CommandUpdateCurrent As String = "UpdateCurrent"
    Private Const CommandRename As String = "Rename"
    Private Const CommandDelete As String = "Delete"
    ''' <summary>
    ''' MenuTitle is also the caption of every message box and input box this module shows.
    ''' </summary>
    Private Const MenuTitle As String = "تصميم العرض"
    Private Const TextLoad As String = "تحميل تصميم"
    Private Const TextSaveDefault As String = "تعيين كتخطيط افتراضي"
    Private Const TextResetOriginal As String = "استعادة التصميم الأصلي"
    Private Const TextSaveNew As String = "حفظ تصميم جديد..."
    Private Const TextUpdateCurrent As String = "تحديث التصميم الحالي"
    Private Const TextRename As String = "إعادة تسمية التصميم"
    Private Const TextDelete As String = "حذف التصميم"
    Private Const TextNoLayouts As String = "لا توجد تصميمات محفوظة"
    ''' <summary>
    ''' A Windows Forms timer, so Tick runs on the UI thread, where touching controls is allowed; it
    ''' is created once, by Start.
    ''' </summary>
    Private WithEvents ScanTimer As Timer
    ''' <summary>
    ''' Identity hashes of the grid views and tree lists that already have a context and menu
    ''' handlers; the same keys index ContextsByView and OriginalLayouts.
    ''' </summary>
    Private ReadOnly AttachedViews As New HashSet(Of Integer)
    Private ReadOnly AttachedGridControls As New HashSet(Of Integer)
    ''' <summary>
    ''' Both sets hold runtime keys of the form "viewHash|contextKey": the first marks views whose
    ''' default restore has finished, the second those where it actually restored a layout.
    ''' ForgetForm relies on the "viewHash|" prefix to clear them.
    ''' </summary>
    Private ReadOnly DefaultRestoreAttemptedContextKeys As New HashSet(Of String)
    Private ReadOnly RestoredDefaultContextKeys As New HashSet(Of String)
    ''' <summary>
    ''' Layout bytes captured the first time a view is attached, before any stored layout is
    ''' applied; reset and delete restore from these.
    ''' </summary>
    Private ReadOnly OriginalLayouts As New Dictionary(Of Integer, Byte())
    Private ReadOnly ContextsByView As New Dictionary(Of Integer, VelratoScreenLayoutService.ScreenLayoutContext)
    ''' <summary>
    ''' Lets every walk of a form retry the default restore for all of that form's contexts.
    ''' </summary>
    Private ReadOnly ContextsByForm As New Dictionary(Of Form, List(Of VelratoScreenLayoutService.ScreenLayoutContext))
    Private Started As Boolean = False
    Private ReadOnly AttachedForms As New HashSet(Of Form)
    ''' <summary>
    ''' Every identity hash registered for a form in any of the sets above, so that ForgetForm can
    ''' remove each one when the form closes.
    ''' </summary>
    Private ReadOnly KeysByForm As New Dictionary(Of Form, HashSet(Of Integer))
    ''' <summary>
    ''' Pairs of form and UTC due time. The list is unsorted and is scanned in full on each tick.
    ''' </summary>
    Private ReadOnly FollowUpWalks As New List(Of KeyValuePair(Of Form, Date))
    Private ReadOnly LastActivationWalk As New Dictionary(Of Form, Date)
    Private ReadOnly AttachedPopupEditors As New HashSet(Of Integer)
    ''' <summary>
    ''' A positive view hash marks a queued rebind reapply, and the negated hash marks a queued
    ''' minimum-width pass, so both kinds of work can be pending for one view at the same time.
    ''' </summary>
    Private ReadOnly PendingRebindViews As New HashSet(Of Integer)
    Private ReadOnly MasterRowExpandedViews As New HashSet(Of Integer)
    Private ReadOnly CloneMenuViews As New HashSet(Of Integer)
    ''' <summary>
    ''' Offsets from the first attach. A form attached at time T is walked again on the first tick
    ''' at or after T+2s and again at or after T+8s.
    ''' </summary>
    Private ReadOnly FollowUpWalkDelaysMs() As Integer = {2000, 8000}
    ''' <summary>
    ''' An Activated event re-walks a form only if its last walk was at least this many seconds ago.
    ''' </summary>
    Private Const ActivationWalkMinimumSeconds As Integer = 5

    ''' <summary>
    ''' Filled lazily on the first CommandSvg call and kept for the rest of the process.
    ''' </summary>
    Private _commandIcons As Dictionary(Of String, DevExpress.Utils.Svg.SvgImage)
    Private ReadOnly CommandIconLock As New Object()
    ''' <summary>
    ''' A Nothing value means the form is registered but its window handle does not exist yet, so
    ''' timing has not started.
    ''' </summary>
    Private ReadOnly FormOpenWatches As New Dictionary(Of Form, Stopwatch)

    ''' <summary>
    ''' Safe to call more than once, because Started turns later calls into no-ops. It scans right
    ''' away so forms that are already open get menus before the first tick. The interval is 500 ms
    ''' when the performance trace is on and 1500 ms otherwise.
    ''' </summary>
    Public Sub Start()
        If Started Then Return
        Started = True
        ' A failure to prepare storage is ignored so that menus still attach; errors from later
        ' storage calls are handled by each command.
        Try : VelratoScreenLayoutService.EnsureTable() : Catch : End Try
        ScanOpenForms()
        ScanTimer = New Timer()
        ScanTimer.Interval = If(VelratoWorkspacePerformanceOptions.EnablePerformanceTrace, 500, 1500)
        AddHandler ScanTimer.Tick, AddressOf ScanTimer_Tick
        ScanTimer.Start()
    End Sub

    ''' <summary>
    ''' The trace option is read again on every tick, so switching it at runtime moves the interval
    ''' between 500 and 1500 ms without a restart.
    ''' </summary>
    Private Sub ScanTimer_Tick(sender As Object, e As EventArgs)
        Dim preferredInterval = If(VelratoWorkspacePerformanceOptions.EnablePerformanceTrace, 500, 1500)
        If ScanTimer IsNot Nothing AndAlso ScanTimer.Interval <> preferredInterval Then ScanTimer.Interval = preferredInterval
        ScanOpenForms()
        RunDueFollowUpWalks()
    End Sub

    ''' <summary>
    ''' The open forms are first copied into a list, so the attach work never enumerates
    ''' Application.OpenForms directly.
    ''' </summary>
    Private Sub ScanOpenForms()
        Try
            Dim forms As New List(Of Form)
            For Each frm As Form In Application.OpenForms
                forms.Add(frm)
            Next
            For Each frm As Form In forms
                If frm Is Nothing OrElse frm.IsDisposed Then Continue For
                If AttachedForms.Contains(frm) Then Continue For
                ' Under the single-scan switch, an invoice form whose initial load is still
                ' pending is skipped. Because it is not added to AttachedForms, a later tick picks
                ' it up once the load has finished.
                If Not (VelratoStartupPerformanceSwitches.InvoiceLayoutSingleScan AndAlso
                    TypeOf frm Is FrmFatora AndAlso
                    DirectCast(frm, FrmFatora).HasPendingInvoiceInitialLoad()) Then
                    AttachNewForm(frm)
                End If
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Invoice forms under the single-scan switch get only the close handler and one walk: no
    ''' activation handler, no open timing and no follow-up walks. Other forms get all of these.
    ''' LastActivationWalk is set to now so that the Activated event raised when the form first
    ''' shows does not trigger a second walk within 5 seconds.
    ''' </summary>
    Private Sub AttachNewForm(ownerForm As Form)
        AttachedForms.Add(ownerForm)
        AddHandler ownerForm.FormClosed, AddressOf OwnerForm_FormClosed
        If UseSingleInvoiceLayoutScan(ownerForm) Then
            AttachForm(ownerForm)
            Return
        End If
        AddHandler ownerForm.Activated, AddressOf OwnerForm_Activated
        AttachFormOpenWatch(ownerForm)
        AttachForm(ownerForm)
        Dim nowUtc = Date.UtcNow
        For Each delayMs In FollowUpWalkDelaysMs
            FollowUpWalks.Add(New KeyValuePair(Of Form, Date)(ownerForm, nowUtc.AddMilliseconds(delayMs)))
        Next
        LastActivationWalk(ownerForm) = nowUtc
    End Sub

    ''' <summary>
    ''' The list is walked backwards so that RemoveAt does not shift entries still to be visited.
    ''' Due forms are collected first and walked afterwards.
    ''' </summary>
    Private Sub RunDueFollowUpWalks()
        If FollowUpWalks.Count = 0 Then Return
        Dim nowUtc = Date.UtcNow
        Dim due As New List(Of Form)
        For index As Integer = FollowUpWalks.Count - 1 To 0 Step -1
            If FollowUpWalks(index).Value <= nowUtc Then
                due.Add(FollowUpWalks(index).Key)
                FollowUpWalks.RemoveAt(index)
            End If
        Next
        For Each ownerForm In due
            ' Entries for forms that closed or were forgotten between scheduling and now are
            ' dropped without a walk.
            If ownerForm Is Nothing OrElse ownerForm.IsDisposed OrElse Not AttachedForms.Contains(ownerForm) Then Continue For
            AttachForm(ownerForm)
        Next
    End Sub

    ''' <summary>
    ''' Runs only with the trace on, and once per form. If the handle already exists, timing starts
    ''' now; otherwise it starts on HandleCreated. Shown ends the timing.
    ''' </summary>
    Private Sub AttachFormOpenWatch(ownerForm As Form)
        If Not VelratoWorkspacePerformanceOptions.EnablePerformanceTrace OrElse FormOpenWatches.ContainsKey(ownerForm) Then Return
        Try
            If ownerForm.IsHandleCreated Then
                FormOpenWatches(ownerForm) = Stopwatch.StartNew()
            Else
                FormOpenWatches(ownerForm) = Nothing
                AddHandler ownerForm.HandleCreated, AddressOf FormOpen_HandleCreated
            End If
            AddHandler ownerForm.Shown, AddressOf FormOpen_Shown
        Catch
        End Try
    End Sub

    Private Sub FormOpen_HandleCreated(sender As Object, e As EventArgs)
        Dim frm = TryCast(sender, Form)
        If frm Is Nothing Then Return
        Try
            ' The watch starts only if the form is registered and no watch exists yet, so a later
            ' recreation of the handle does not restart it.
            If FormOpenWatches.ContainsKey(frm) AndAlso FormOpenWatches(frm) Is Nothing Then
                FormOpenWatches(frm) = Stopwatch.StartNew()
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The entry and both handlers are removed so that at most one timing line is written per form.
    ''' If the handle was never created, the watch is Nothing and nothing is written.
    ''' </summary>
    Private Sub FormOpen_Shown(sender As Object, e As EventArgs)
        Dim frm = TryCast(sender, Form)
        If frm Is Nothing Then Return
        Dim watch As Stopwatch = Nothing
        Try
            If Not FormOpenWatches.TryGetValue(frm, watch) Then Return
            FormOpenWatches.Remove(frm)
            RemoveHandler frm.Shown, AddressOf FormOpen_Shown
            RemoveHandler frm.HandleCreated, AddressOf FormOpen_HandleCreated
            If watch IsNot Nothing Then
                watch.Stop()
                SilaWorkspacePerformanceTrace.Write("form.open", frm.GetType().Name, "durationMs=" & watch.ElapsedMilliseconds.ToString())
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The main form is never re-walked. Example: if the last walk was 3 seconds ago, 3 &lt; 5 and
    ''' the event is ignored; at 6 seconds the form is walked and the time is recorded.
    ''' </summary>
    Private Sub OwnerForm_Activated(sender As Object, e As EventArgs)
        Dim ownerForm = TryCast(sender, Form)
        If ownerForm Is Nothing OrElse ownerForm.IsDisposed OrElse TypeOf ownerForm Is FrmMain Then Return
        Dim lastWalk As Date
        If LastActivationWalk.TryGetValue(ownerForm, lastWalk) AndAlso (Date.UtcNow - lastWalk).TotalSeconds < ActivationWalkMinimumSeconds Then Return
        LastActivationWalk(ownerForm) = Date.UtcNow
        AttachForm(ownerForm)
    End Sub

    Private Sub OwnerForm_FormClosed(sender As Object, e As FormClosedEventArgs)
        Dim frm = TryCast(sender, Form)
        If frm Is Nothing Then Return
        ForgetForm(frm)
    End Sub

    ''' <summary>
    ''' Clears every piece of state tied to the closed form. RemoveHandler on a handler that was
    ''' never added does nothing, so the invoice single-scan path, which added no Activated handler,
    ''' needs no special case.
    ''' </summary>
    Private Sub ForgetForm(ownerForm As Form)
        Try
            RemoveHandler ownerForm.FormClosed, AddressOf OwnerForm_FormClosed
            RemoveHandler ownerForm.Activated, AddressOf OwnerForm_Activated
        Catch
        End Try
        If FormOpenWatches.ContainsKey(ownerForm) Then
            FormOpenWatches.Remove(ownerForm)
            Try
                RemoveHandler ownerForm.Shown, AddressOf FormOpen_Shown
                RemoveHandler ownerForm.HandleCreated, AddressOf FormOpen_HandleCreated
            Catch
            End Try
        End If
        AttachedForms.Remove(ownerForm)
        LastActivationWalk.Remove(ownerForm)
        FollowUpWalks.RemoveAll(Function(entry) entry.Key Is ownerForm)
        Dim keys As HashSet(Of Integer) = Nothing
        If KeysByForm.TryGetValue(ownerForm, keys) Then
            For Each key In keys
                AttachedViews.Remove(key)
                AttachedGridControls.Remove(key)
                AttachedPopupEditors.Remove(key)
                PendingRebindViews.Remove(key)
                MasterRowExpandedViews.Remove(key)
                CloneMenuViews.Remove(key)
                OriginalLayouts.Remove(key)
                ContextsByView.Remove(key)
                ' Example: key 1234 removes runtime keys such as "1234|abc" from both restore
                ' sets. The trailing bar keeps "12345|..." from matching.
                Dim contextPrefix = key.ToString() & "|"
                DefaultRestoreAttemptedContextKeys.RemoveWhere(Function(value) value.StartsWith(contextPrefix, StringComparison.Ordinal))
                RestoredDefaultContextKeys.RemoveWhere(Function(value) value.StartsWith(contextPrefix, StringComparison.Ordinal))
            Next
            KeysByForm.Remove(ownerForm)
        End If
        ContextsByForm.Remove(ownerForm)
    End Sub

    ''' <summary>
    ''' A Nothing form is ignored, so keys for a detail clone whose grid has no form are not tracked
    ''' per form.
    ''' </summary>
    Private Sub RememberKey(ownerForm As Form, key As Integer)
        If ownerForm Is Nothing Then Return
        Dim keys As HashSet(Of Integer) = Nothing
        If Not KeysByForm.TryGetValue(ownerForm, keys) Then
            keys = New HashSet(Of Integer)
            KeysByForm(ownerForm) = keys
        End If
        keys.Add(key)
    End Sub

    Private Function UseSingleInvoiceLayoutScan(ownerForm As Form) As Boolean
        Return TypeOf ownerForm Is FrmFatora AndAlso VelratoStartupPerformanceSwitches.InvoiceLayoutSingleScan
    End Function

    ''' <summary>
    ''' Walks every descendant control, then the form's GridView fields (which also reach views that
    ''' are not in the control tree), then retries the default restore for the known contexts.
    ''' Repeat walks are cheap, because each attach step checks its own set before adding handlers.
    ''' A single-scan invoice passes its control list on, so name resolution does not walk the tree
    ''' a second time.
    ''' </summary>
    Private Sub AttachForm(ownerForm As Form)
        If ownerForm Is Nothing OrElse ownerForm.IsDisposed Then Return
        Try
            Dim allControls As List(Of Control) = GetAllControls(ownerForm)
            For Each ctrl As Control In allControls
                AttachControl(ownerForm, ctrl)
            Next
            AttachGridViewFields(ownerForm, If(UseSingleInvoiceLayoutScan(ownerForm), allControls, Nothing))
            TryRestoreKnownFormContexts(ownerForm)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' For single-scan invoices, which get only one walk, this attaches a page that was added
    ''' afterwards. It requires the invoice to be attached already and does not repeat the field
    ''' reflection.
    ''' </summary>
    Friend Sub AttachLateInvoiceLayoutPage(invoice As FrmFatora, page As Control)
        If invoice Is Nothing OrElse page Is Nothing OrElse
           Not UseSingleInvoiceLayoutScan(invoice) OrElse
           Not AttachedForms.Contains(invoice) OrElse
           invoice.IsDisposed OrElse page.IsDisposed Then Return
        Try
            For Each ctrl As Control In GetAllControls(page)
                AttachControl(invoice, ctrl)
            Next
            TryRestoreKnownFormContexts(invoice)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' A control can match more than one branch. A DataGridView reaches AttachPopupOrBindingEvent
    ''' twice, and the hash set in that method keeps the handler from being added twice.
    ''' </summary>
    Private Sub AttachControl(ownerForm As Form, control As Control)
        Dim grid = TryCast(control, GridControl)
        If grid IsNot Nothing Then AttachGridControl(ownerForm, grid)
        Dim treeList = TryCast(control, TreeList)
        If treeList IsNot Nothing Then
            AttachTreeList(ownerForm, treeList)
            SilaGridColumnMinWidthHelper.ApplyToView(treeList)
        End If
        Dim dataGrid = TryCast(control, DataGridView)
        If dataGrid IsNot Nothing Then
            SilaGridColumnMinWidthHelper.ApplyToGrid(dataGrid)
            AttachPopupOrBindingEvent(ownerForm, dataGrid)
        End If
        ApplyToLookupPopupView(control)
        AttachPopupOrBindingEvent(ownerForm, control)
    End Sub

    ''' <summary>
    ''' Public reset used outside the menu. If the view was never registered, a loose context is
    ''' built but not stored; in that case no original layout was captured, so only the stored
    ''' default is deleted. Unlike the menu command, this does not copy the layout to open detail
    ''' clones and shows no message.
    ''' </summary>
    Public Sub ResetOriginalLayoutForView(ownerForm As Form, view As Object)
        Dim context = FindContext(view)
        If context Is Nothing Then context = CreateLooseContext(ownerForm, view)
        If context Is Nothing Then Return
        RestoreOriginalOnly(context)
        VelratoScreenLayoutService.DeleteDefaultLayout(context)
        ForgetRestoreAttempt(context)
        context.CurrentLayoutName = "الإفتراضي"
    End Sub

    ''' <summary>
    ''' Lookup editors get a Popup handler and DataGridViews a binding-complete handler. Both are
    ''' keyed by identity hash, so each control is hooked at most once.
    ''' </summary>
    Private Sub AttachPopupOrBindingEvent(ownerForm As Form, control As Control)
        If control Is Nothing Then Return
        Dim searchLookupEdit = TryCast(control, SearchLookUpEdit)
        Dim gridLookupEdit = TryCast(control, GridLookUpEdit)
        Dim dataGrid = TryCast(control, DataGridView)
        If searchLookupEdit Is Nothing AndAlso gridLookupEdit Is Nothing AndAlso dataGrid Is Nothing Then Return
        ' RuntimeHelpers.GetHashCode ignores any GetHashCode override, so the key follows object
        ' identity rather than value equality.
        Dim id = RuntimeHelpers.GetHashCode(control)
        If AttachedPopupEditors.Contains(id) Then Return
        AttachedPopupEditors.Add(id)
        RememberKey(ownerForm, id)
        If searchLookupEdit IsNot Nothing Then
            AddHandler searchLookupEdit.Popup, AddressOf LookupEditor_Popup
        ElseIf gridLookupEdit IsNot Nothing Then
            AddHandler gridLookupEdit.Popup, AddressOf LookupEditor_Popup
        Else
            AddHandler dataGrid.DataBindingComplete, AddressOf DataGrid_DataBindingComplete
        End If
    End Sub

    ''' <summary>
    ''' The popup view is passed to the minimum-width helper again each time the dropdown opens.
    ''' </summary>
    Private Sub LookupEditor_Popup(sender As Object, e As EventArgs)
        ApplyToLookupPopupView(TryCast(sender, Control))
    End Sub

    Private Sub DataGrid_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs)
        Dim grid = TryCast(sender, DataGridView)
        If grid Is Nothing OrElse grid.IsDisposed Then Return
        Try
            SilaGridColumnMinWidthHelper.ApplyToGrid(grid)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The DataSourceChanged handler is added once per control. The view loop runs on every call,
    ''' so views added later are picked up; AttachGridView skips views it already knows, but the
    ''' width helper is called again each time.
    ''' </summary>
    Private Sub AttachGridControl(ownerForm As Form, grid As GridControl)
        Dim controlId = RuntimeHelpers.GetHashCode(grid)
        If Not AttachedGridControls.Contains(controlId) Then
            AttachedGridControls.Add(controlId)
            RememberKey(ownerForm, controlId)
            AddHandler grid.DataSourceChanged, AddressOf GridControl_DataSourceChanged
        End If
        Dim masterView = TryCast(grid.MainView, GridView)
        If masterView IsNot Nothing Then AttachMasterRowExpanded(ownerForm, masterView)
        ' The main view is reached both here and below; the AttachedViews check in AttachGridView
        ' prevents a second registration.
        For Each view As BaseView In TryCast(grid.ViewCollection, CollectionBase)
            Dim detailView = TryCast(view, GridView)
            If detailView IsNot Nothing Then
                AttachGridView(ownerForm, grid, detailView)
                SilaGridColumnMinWidthHelper.ApplyToView(detailView)
            End If
        Next
        Dim gridView = TryCast(grid.MainView, GridView)
        If gridView IsNot Nothing Then
            AttachGridView(ownerForm, grid, gridView)
            SilaGridColumnMinWidthHelper.ApplyToView(gridView)
        End If
    End Sub

    ''' <summary>
    ''' Detail clones are created only when a master row is expanded, so the master view's expand
    ''' event is how clones get their menu.
    ''' </summary>
    Private Sub AttachMasterRowExpanded(ownerForm As Form, view As GridView)
        If view Is Nothing Then Return
        Dim viewId = RuntimeHelpers.GetHashCode(view)
        If MasterRowExpandedViews.Contains(viewId) Then Return
        MasterRowExpandedViews.Add(viewId)
        RememberKey(ownerForm, viewId)
        AddHandler view.MasterRowExpanded, AddressOf MasterView_MasterRowExpanded
    End Sub

    ''' <summary>
    ''' Only clones (views with a SourceView) are handled. A clone gets the menu handler but no
    ''' context of its own; GridView_PopupMenuShowing falls back to the context of the clone's
    ''' SourceView.
    ''' </summary>
    Private Sub MasterView_MasterRowExpanded(sender As Object, e As CustomMasterRowEventArgs)
        Try
            Dim masterView = TryCast(sender, GridView)
            If masterView Is Nothing Then Return
            Dim detailView = TryCast(masterView.GetDetailView(e.RowHandle, e.RelationIndex), GridView)
            If detailView Is Nothing OrElse detailView.SourceView Is Nothing Then Return
            Dim viewId = RuntimeHelpers.GetHashCode(detailView)
            If CloneMenuViews.Contains(viewId) Then Return
            CloneMenuViews.Add(viewId)
            ' The form comes from the clone's GridControl. If none is found, the key is not
            ' tracked per form.
            RememberKey(If(detailView.GridControl IsNot Nothing, detailView.GridControl.FindForm(), Nothing), viewId)
            AddHandler detailView.PopupMenuShowing, AddressOf GridView_PopupMenuShowing
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The control name is chosen in this order: the explicit name, the grid's name, the name of
    ''' the view's GridControl, then the view's own name. The original layout is captured
    ''' synchronously before the restore is queued, so OriginalLayouts holds the layout as it was
    ''' before any stored layout was applied.
    ''' </summary>
    Private Sub AttachGridView(ownerForm As Form, grid As GridControl, gridView As GridView, Optional explicitControlName As String = Nothing)
        If gridView Is Nothing Then Return
        Dim viewId = RuntimeHelpers.GetHashCode(gridView)
        If Not AttachedViews.Contains(viewId) Then
            AttachedViews.Add(viewId)
            RememberKey(ownerForm, viewId)
            AddHandler gridView.PopupMenuShowing, AddressOf GridView_PopupMenuShowing
            ' Views passed without a grid get only a minimum-width pass on data source change.
            ' Grid-hosted views are handled through GridControl_DataSourceChanged, which also
            ' reapplies the default.
            If grid Is Nothing Then AddHandler gridView.DataSourceChanged, AddressOf LooseGridView_DataSourceChanged

            Dim controlName = explicitControlName
            If String.IsNullOrWhiteSpace(controlName) Then
                controlName = If(grid IsNot Nothing, grid.Name,
                    If(gridView.GridControl IsNot Nothing, gridView.GridControl.Name, gridView.Name))
            End If
            Dim context = VelratoScreenLayoutService.CreateContext(ownerForm, gridView, "GridView", controlName, gridView.Name)
            RegisterContext(viewId, context)
            CaptureOriginalLayout(viewId, gridView)
            SilaGridColumnMinWidthHelper.ApplyToView(gridView)
            RestoreDefaultLayoutLater(ownerForm, context)
        End If
    End Sub

    ''' <summary>
    ''' Reflects over the instance fields of the form's runtime type. Under .NET reflection rules,
    ''' private fields declared only on base classes are not returned. IsAssignableFrom also matches
    ''' fields typed as GridView subclasses.
    ''' </summary>
    Private Sub AttachGridViewFields(ownerForm As Form, controls As List(Of Control))
        If ownerForm Is Nothing OrElse ownerForm.IsDisposed Then Return
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        For Each field In ownerForm.GetType().GetFields(flags)
            If Not GetType(GridView).IsAssignableFrom(field.FieldType) Then Continue For
            Try
                Dim gridView = TryCast(field.GetValue(ownerForm), GridView)
                If gridView Is Nothing Then Continue For
                SilaGridColumnMinWidthHelper.ApplyToView(gridView)
                Dim controlName = ResolveLooseGridViewControlName(ownerForm, gridView, field.Name, controls)
                AttachGridView(ownerForm, gridView.GridControl, gridView, controlName)
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Uses the view's GridControl name if it is not blank. Otherwise it uses the name of a lookup
    ''' editor whose PopupView is this exact instance (compared by reference). If neither is found,
    ''' it falls back to the reflected field name.
    ''' </summary>
    Private Function ResolveLooseGridViewControlName(ownerForm As Form, gridView As GridView, fieldName As String, Optional controls As List(Of Control) = Nothing) As String
        If gridView Is Nothing Then Return fieldName
        If gridView.GridControl IsNot Nothing AndAlso
           Not String.IsNullOrWhiteSpace(gridView.GridControl.Name) Then
            Return gridView.GridControl.Name
        End If
        Try
            ' Uses the control list from a single-scan walk when given, and otherwise walks the
            ' form's tree.
            For Each control In If(controls, GetAllControls(ownerForm))
                Dim searchLookupEdit = TryCast(control, SearchLookUpEdit)
                If searchLookupEdit IsNot Nothing AndAlso
                   ReferenceEquals(searchLookupEdit.Properties.PopupView, gridView) Then
                    Return searchLookupEdit.Name
                End If
                Dim gridLookupEdit = TryCast(control, GridLookUpEdit)
                If gridLookupEdit IsNot Nothing AndAlso
                   ReferenceEquals(gridLookupEdit.Properties.PopupView, gridView) Then
                    Return gridLookupEdit.Name
                End If
            Next
        Catch
        End Try
        Return fieldName
    End Function

    ''' <summary>
    ''' The column menu is enabled so that header right-clicks raise PopupMenuShowing with the
    ''' Column menu type. A change to the column collection queues a minimum-width pass; the lambda
    ''' captures this tree list.
    ''' </summary>
    Private Sub AttachTreeList(ownerForm As Form, treeList As TreeList)
        If treeList Is Nothing Then Return
        Dim viewId = RuntimeHelpers.GetHashCode(treeList)
        If AttachedViews.Contains(viewId) Then Return
        AttachedViews.Add(viewId)
        RememberKey(ownerForm, viewId)
        treeList.OptionsMenu.EnableColumnMenu = True
        AddHandler treeList.PopupMenuShowing, AddressOf TreeList_PopupMenuShowing
        AddHandler treeList.DataSourceChanged, AddressOf TreeList_DataSourceChanged
        AddHandler treeList.Columns.CollectionChanged, Sub(columnsSender, columnsArgs) ScheduleMinWidth(treeList)
        Dim context = VelratoScreenLayoutService.CreateContext(ownerForm, treeList, "TreeList", treeList.Name, treeList.Name)
        RegisterContext(viewId, context)
        CaptureOriginalLayout(viewId, treeList)
        SilaGridColumnMinWidthHelper.ApplyToView(treeList)
        RestoreDefaultLayoutLater(ownerForm, context)
    End Sub

    ''' <summary>
    ''' A later context for the same key replaces the earlier one in ContextsByView. The per-form
    ''' list does not take duplicates of the same context.
    ''' </summary>
    Private Sub RegisterContext(key As Integer, context As VelratoScreenLayoutService.ScreenLayoutContext)
        If context Is Nothing Then Return
        ContextsByView(key) = context
        If Not ContextsByForm.ContainsKey(context.OwnerForm) Then ContextsByForm(context.OwnerForm) = New List(Of VelratoScreenLayoutService.ScreenLayoutContext)
        If Not ContextsByForm(context.OwnerForm).Contains(context) Then ContextsByForm(context.OwnerForm).Add(context)
    End Sub

    ''' <summary>
    ''' The first capture is kept for a key. Null or empty bytes are not stored, so reset and delete
    ''' leave such a view unchanged.
    ''' </summary>
    Private Sub CaptureOriginalLayout(key As Integer, view As Object)
        If OriginalLayouts.ContainsKey(key) Then Return
        Try
            Dim bytes = VelratoScreenLayoutService.CaptureCurrentLayout(view)
            If bytes IsNot Nothing AndAlso bytes.Length > 0 Then OriginalLayouts(key) = bytes
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Skips contexts whose restore already completed, unless resetAttempt is set, in which case
    ''' the marks are cleared first. BeginInvoke defers the restore until the current message has
    ''' been processed. If BeginInvoke throws, for example when the form has no handle yet, the
    ''' restore runs immediately instead.
    ''' </summary>
    Private Sub RestoreDefaultLayoutLater(ownerForm As Form, context As VelratoScreenLayoutService.ScreenLayoutContext, Optional resetAttempt As Boolean = False)
        If ownerForm Is Nothing OrElse context Is Nothing Then Return
        If Not resetAttempt Then
            Dim runtimeKey = CreateRuntimeRestoreKey(context)
            If Not String.IsNullOrWhiteSpace(runtimeKey) AndAlso DefaultRestoreAttemptedContextKeys.Contains(runtimeKey) Then Return
        End If
        If resetAttempt Then ForgetRestoreAttempt(context)
        Try
            ownerForm.BeginInvoke(New MethodInvoker(Sub() TryRestoreDefaultOnce(context)))
        Catch
            TryRestoreDefaultOnce(context)
        End Try
    End Sub

    ''' <summary>
    ''' Re-attaches after a rebind, because new views may exist, then queues a reapply for each view
    ''' that has a context. If FindForm returns Nothing, ReapplyAfterRebindLater returns early.
    ''' </summary>
    Private Sub GridControl_DataSourceChanged(sender As Object, e As EventArgs)
        Dim targetGrid = TryCast(sender, GridControl)
        If targetGrid Is Nothing OrElse targetGrid.IsDisposed Then Return
        Try
            Dim ownerForm = targetGrid.FindForm()
            If ownerForm IsNot Nothing Then AttachGridControl(ownerForm, targetGrid)
            For Each view As BaseView In TryCast(targetGrid.ViewCollection, CollectionBase)
                Dim detailContext = FindContext(view)
                If detailContext IsNot Nothing Then ReapplyAfterRebindLater(ownerForm, detailContext)
            Next
        Catch
        End Try
    End Sub

    Private Sub LooseGridView_DataSourceChanged(sender As Object, e As EventArgs)
        Dim gridView = TryCast(sender, GridView)
        If gridView IsNot Nothing Then ScheduleMinWidth(gridView)
    End Sub

    ''' <summary>
    ''' Tree lists are attached again, widths are reapplied, and the default is queued for reapply,
    ''' all only when the tree is on a form.
    ''' </summary>
    Private Sub TreeList_DataSourceChanged(sender As Object, e As EventArgs)
        Dim targetTree = TryCast(sender, TreeList)
        If targetTree Is Nothing OrElse targetTree.IsDisposed Then Return
        Try
            Dim ownerForm = targetTree.FindForm()
            If ownerForm Is Nothing Then Return
            AttachTreeList(ownerForm, targetTree)
            SilaGridColumnMinWidthHelper.ApplyToView(targetTree)
            Dim context = FindContext(targetTree)
            If context IsNot Nothing Then ReapplyAfterRebindLater(ownerForm, context)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Uses the negated identity hash. Example: hash 5150 is queued as -5150, which leaves a rebind
    ''' reapply queued under 5150 free to run too. Repeated events before the callback runs collapse
    ''' into one pass. The pass runs later on the hosting control when its handle exists; otherwise
    ''' it runs now.
    ''' </summary>
    Private Sub ScheduleMinWidth(view As Object)
        If view Is Nothing Then Return
        Dim viewKey = RuntimeHelpers.GetHashCode(view)
        Dim pendingKey = -viewKey
        If PendingRebindViews.Contains(pendingKey) Then Return
        PendingRebindViews.Add(pendingKey)
        Dim apply As New MethodInvoker(Sub()
                                           PendingRebindViews.Remove(pendingKey)
                                           Try
                                               SilaGridColumnMinWidthHelper.ApplyToView(view)
                                           Catch
                                           End Try
                                       End Sub)
        Dim invokeTarget = ResolveInvokeTarget(view)
        If invokeTarget IsNot Nothing AndAlso invokeTarget.IsHandleCreated AndAlso Not invokeTarget.IsDisposed Then
            Try
                invokeTarget.BeginInvoke(apply)
                Return
            Catch
            End Try
        End If
        apply.Invoke()
    End Sub

    ''' <summary>
    ''' A GridView is not a Control, so its GridControl serves as the target for BeginInvoke; a tree
    ''' list is its own target.
    ''' </summary>
    Private Function ResolveInvokeTarget(view As Object) As Control
        Dim gridView = TryCast(view, GridView)
        If gridView IsNot Nothing Then Return gridView.GridControl
        Return TryCast(view, Control)
    End Function

    ''' <summary>
    ''' One reapply is queued per view at a time. The mark is removed before ReapplyAfterRebind
    ''' starts, so a rebind during the reapply can queue another one.
    ''' </summary>
    Private Sub ReapplyAfterRebindLater(ownerForm As Form, context As VelratoScreenLayoutService.ScreenLayoutContext)
        If ownerForm Is Nothing OrElse context Is Nothing OrElse context.View Is Nothing Then Return
        Dim pendingKey = RuntimeHelpers.GetHashCode(context.View)
        If PendingRebindViews.Contains(pendingKey) Then Return
        PendingRebindViews.Add(pendingKey)
        Dim reapplyAction As New MethodInvoker(Sub()
                                                  PendingRebindViews.Remove(pendingKey)
                                                  ReapplyAfterRebind(context)
                                              End Sub)
        Try
            ownerForm.BeginInvoke(reapplyAction)
        Catch
            reapplyAction.Invoke()
        End Try
    End Sub

    ''' <summary>
    ''' Layout items are removed for every menu type before the column check, so they appear only in
    ''' column header menus.
    ''' </summary>
    Private Sub GridView_PopupMenuShowing(sender As Object, e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs)
        If e Is Nothing OrElse e.Menu Is Nothing Then Return
        RemoveLayoutDxItems(e.Menu)
        If e.MenuType <> GridMenuType.Column Then Return
        Dim context = FindContext(sender)
        ' Detail clones have no context of their own; the menu uses the context of the clone's
        ' SourceView, and the clone is passed on as the invoking view.
        If context Is Nothing Then
            Dim sourceGridView = TryCast(sender, GridView)
            If sourceGridView IsNot Nothing AndAlso sourceGridView.SourceView IsNot Nothing Then
                context = FindContext(sourceGridView.SourceView)
            End If
        End If
        If context IsNot Nothing Then AddLayoutItemsToDxMenu(e.Menu, context, sender)
    End Sub

    Private Sub TreeList_PopupMenuShowing(sender As Object, e As DevExpress.XtraTreeList.PopupMenuShowingEventArgs)
        If e Is Nothing OrElse e.Menu Is Nothing Then Return
        RemoveLayoutDxItems(e.Menu)
        If e.MenuType <> TreeListMenuType.Column Then Return
        Dim context = FindContext(sender)
        If context IsNot Nothing Then AddLayoutItemsToDxMenu(e.Menu, context)
    End Sub

    Private Function FindContext(view As Object) As VelratoScreenLayoutService.ScreenLayoutContext
        If view Is Nothing Then Return Nothing
        Dim key = RuntimeHelpers.GetHashCode(view)
        If ContextsByView.ContainsKey(key) Then Return ContextsByView(key)
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds an unregistered context for a grid view or tree list and returns Nothing for any
    ''' other type. A grid view takes its GridControl's name when it has one.
    ''' </summary>
    Private Function CreateLooseContext(ownerForm As Form, view As Object) As VelratoScreenLayoutService.ScreenLayoutContext
        If ownerForm Is Nothing OrElse view Is Nothing Then Return Nothing
        Dim gridView = TryCast(view, GridView)
        If gridView IsNot Nothing Then
            Dim controlName = gridView.Name
            If gridView.GridControl IsNot Nothing Then controlName = gridView.GridControl.Name
            Return VelratoScreenLayoutService.CreateContext(ownerForm, gridView, "GridView", controlName, gridView.Name)
        End If
        Dim treeList = TryCast(view, TreeList)
        If treeList IsNot Nothing Then Return VelratoScreenLayoutService.CreateContext(ownerForm, treeList, "TreeList", treeList.Name, treeList.Name)
        Return Nothing
    End Function

    ''' <summary>
    ''' Iterates over a copy of the form's context list, so changes to that list while restores are
    ''' queued do not break the loop.
    ''' </summary>
    Private Sub TryRestoreKnownFormContexts(ownerForm As Form)
        If ownerForm Is Nothing OrElse Not ContextsByForm.ContainsKey(ownerForm) Then Return
        For Each context In New List(Of VelratoScreenLayoutService.ScreenLayoutContext)(ContextsByForm(ownerForm))
            RestoreDefaultLayoutLater(ownerForm, context)
        Next
    End Sub

    ''' <summary>
    ''' A view with no columns is skipped by restore and reapply and is left unmarked, so a later
    ''' walk or data source change tries again once columns exist.
    ''' </summary>
    Private Function HasLayoutColumns(view As Object) As Boolean
        Dim gridView = TryCast(view, GridView)
        If gridView IsNot Nothing Then Return gridView.Columns.Count > 0
        Dim treeList = TryCast(view, TreeList)
        If treeList IsNot Nothing Then Return treeList.Columns.Count > 0
        Return False
    End Function

    ''' <summary>
    ''' Clears the pending branch restore and both runtime marks, so the next walk or rebind
    ''' attempts the default restore again. Called after every command that changes stored layouts.
    ''' </summary>
    Private Sub ForgetRestoreAttempt(context As VelratoScreenLayoutService.ScreenLayoutContext)
        If context IsNot Nothing Then context.PendingBranchRestore = Nothing
        Dim runtimeKey = CreateRuntimeRestoreKey(context)
        If String.IsNullOrWhiteSpace(runtimeKey) Then Return
        DefaultRestoreAttemptedContextKeys.Remove(runtimeKey)
        RestoredDefaultContextKeys.Remove(runtimeKey)
    End Sub

    ''' <summary>
    ''' Returns an empty string when there is no view or the context key is blank.
    ''' RestoreDefaultLayoutLater then goes ahead, while TryRestoreDefaultOnce stops. Example: view
    ''' hash 1234 and context key K give "1234|K".
    ''' </summary>
    Private Function CreateRuntimeRestoreKey(context As VelratoScreenLayoutService.ScreenLayoutContext) As String
        If context Is Nothing OrElse context.View Is Nothing Then Return ""
        Dim contextKey = VelratoScreenLayoutService.CreateContextKey(context)
        If String.IsNullOrWhiteSpace(contextKey) Then Return ""
        Return RuntimeHelpers.GetHashCode(context.View).ToString() & "|" & contextKey
    End Function

    ''' <summary>
    ''' The saved layouts are read from storage each time the menu opens; if the read fails, a
    ''' disabled placeholder is shown. The default layout gets the default icon. The Load group
    ''' carries a tag too, so RemoveLayoutDxItems removes the group along with its items.
    ''' </summary>
    Private Sub AddLayoutItemsToDxMenu(menu As DXPopupMenu, context As VelratoScreenLayoutService.ScreenLayoutContext, Optional invokingView As Object = Nothing)
        RemoveLayoutDxItems(menu)

        Dim loadGroup As New DXSubMenuItem(TextLoad)
        loadGroup.SvgImage = CommandSvg(CommandLoad)
        loadGroup.BeginGroup = True
        loadGroup.Tag = New LayoutCommandTag With {.Command = CommandLoad, .Context = context, .InvokingView = invokingView}
        Dim layouts = SafeLoadLayouts(context)
        If layouts.Count = 0 Then
            Dim emptyItem As New DXMenuItem(TextNoLayouts)
            emptyItem.SvgImage = CommandSvg(CommandLoad)
            emptyItem.Enabled = False
            loadGroup.Items.Add(emptyItem)
        Else
            For Each layout As VelratoScreenLayoutService.ScreenLayoutInfo In layouts
                Dim layoutItem As New DXMenuItem(layout.LayoutName, AddressOf LayoutDxMenuItem_Click)
                layoutItem.SvgImage = If(layout.IsDefault, CommandSvg(CommandSaveDefault), CommandSvg(CommandLoad))
                layoutItem.Tag = New LayoutCommandTag With {
                    .Command = CommandLoad,
                    .Context = context,
                    .LayoutName = layout.LayoutName,
                    .InvokingView = invokingView
                }
                loadGroup.Items.Add(layoutItem)
            Next
        End If
        menu.Items.Add(loadGroup)
        menu.Items.Add(CreateDxCommand(TextSaveNew, CommandSaveNew, context, invokingView, True))
        menu.Items.Add(CreateDxCommand(TextUpdateCurrent, CommandUpdateCurrent, context, invokingView))
        menu.Items.Add(CreateDxCommand(TextSaveDefault, CommandSaveDefault, context, invokingView))
        menu.Items.Add(CreateDxCommand(TextRename, CommandRename, context, invokingView, True))
        menu.Items.Add(CreateDxCommand(TextDelete, CommandDelete, context, invokingView))
        menu.Items.Add(CreateDxCommand(TextResetOriginal, CommandResetOriginal, context, invokingView, True))
    End Sub

    ''' <summary>
    ''' Every command item shares one click handler; the tag carries the command, the context and
    ''' the view whose menu was opened.
    ''' </summary>
    Private Function CreateDxCommand(caption As String,
                                     command As String,
                                     context As VelratoScreenLayoutService.ScreenLayoutContext,
                                     invokingView As Object,
                                     Optional beginGroup As Boolean = False) As DXMenuItem
        Dim item As New DXMenuItem(caption, AddressOf LayoutDxMenuItem_Click)
        item.SvgImage = CommandSvg(command)
        item.BeginGroup = beginGroup
        item.Tag = New LayoutCommandTag With {
            .Command = command,
            .Context = context,
            .InvokingView = invokingView
        }
        Return item
    End Function

    ''' <summary>
    ''' Only top-level items are checked, walking backwards so RemoveAt does not skip entries. Items
    ''' inside the Load group go with the group.
    ''' </summary>
    Private Sub RemoveLayoutDxItems(menu As DXPopupMenu)
        For index = menu.Items.Count - 1 To 0 Step -1
            If TypeOf menu.Items(index).Tag Is LayoutCommandTag Then menu.Items.RemoveAt(index)
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing for an unknown command or an icon that failed to load, and the item then
    ''' shows no icon. The lock guards the lazy first load.
    ''' </summary>
    Private Function CommandSvg(command As String) As DevExpress.Utils.Svg.SvgImage
        Dim assetKey = CommandIconKey(command)
        If assetKey Is Nothing Then Return Nothing
        SyncLock CommandIconLock
            If _commandIcons Is Nothing Then _commandIcons = LoadCommandIcons()
            Dim icon As DevExpress.Utils.Svg.SvgImage = Nothing
            _commandIcons.TryGetValue(assetKey, icon)
            Return icon
        End SyncLock
    End Function

    Private Function CommandIconKey(command As String) As String
        Select Case command
            Case CommandLoad : Return "OpenSvg"
            Case CommandSaveNew : Return "SaveSvg"
            Case CommandUpdateCurrent : Return "RefreshSvg"
            Case CommandSaveDefault : Return "DefaultSvg"
            Case CommandRename : Return "EditSvg"
            Case CommandDelete : Return "DeleteSvg"
            Case CommandResetOriginal : Return "RestoreSvg"
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Reads SVG text from this module's resource manager under each asset key and parses it. A
    ''' failed icon is skipped. An overall failure yields an empty dictionary, which is cached and
    ''' not retried.
    ''' </summary>
    Private Function LoadCommandIcons() As Dictionary(Of String, DevExpress.Utils.Svg.SvgImage)
        Dim icons As New Dictionary(Of String, DevExpress.Utils.Svg.SvgImage)(StringComparer.Ordinal)
        Try
            Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(SilaScreenLayoutMenuHelper))
            For Each commandName In {CommandLoad, CommandSaveNew, CommandUpdateCurrent, CommandSaveDefault, CommandRename, CommandDelete, CommandResetOriginal}
                Dim assetKey = CommandIconKey(commandName)
                If assetKey Is Nothing OrElse icons.ContainsKey(assetKey) Then Continue For
                Try
                    Dim svgText = resources.GetString(assetKey)
                    If String.IsNullOrWhiteSpace(svgText) Then Continue For
                    Using stream As New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(svgText))
                        icons(assetKey) = DevExpress.Utils.Svg.SvgImage.FromStream(stream)
                    End Using
                Catch
                End Try
            Next
        Catch
        End Try
        Return icons
    End Function

    Private Function SafeLoadLayouts(context As VelratoScreenLayoutService.ScreenLayoutContext) As List(Of VelratoScreenLayoutService.ScreenLayoutInfo)
        Try
            Return VelratoScreenLayoutService.LoadLayouts(context)
        Catch
            Return New List(Of VelratoScreenLayoutService.ScreenLayoutInfo)()
        End Try
    End Function

    Private Sub LayoutDxMenuItem_Click(sender As Object, e As EventArgs)
        ExecuteCommand(TryCast((TryCast(sender, DXMenuItem)).Tag, LayoutCommandTag))
    End Sub

    ''' <summary>
    ''' PrepareCloneInvoke runs before the command, so a save started from a clone captures the
    ''' clone's layout. Any exception from a command is shown in an error box together with its
    ''' message.
    ''' </summary>
    Private Sub ExecuteCommand(tag As LayoutCommandTag)
        If tag Is Nothing OrElse tag.Context Is Nothing Then Return
        Dim context = tag.Context
        PrepareCloneInvoke(tag)
        Try
            Select Case tag.Command
                Case CommandLoad : LoadLayout(context, tag.LayoutName)
                Case CommandSaveNew : SaveNewLayout(context)
                Case CommandSaveDefault : SaveDefaultLayout(context)
                Case CommandResetOriginal : ResetOriginalLayout(context)
                Case CommandUpdateCurrent : UpdateCurrentLayout(context)
                Case CommandRename : RenameCurrentLayout(context)
                Case CommandDelete : DeleteCurrentLayout(context)
            End Select
        Catch ex As Exception
            ShowError("تعذر تنفيذ أمر تصميم العرض." & Environment.NewLine & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Applies only when the context's view is a pattern view (it has no SourceView) that is not
    ''' the grid's main view. The pattern's current layout is captured once and restored onto the
    ''' detail view of each expanded master row at relation 0. Example: with 3 rows where rows 0 and
    ''' 2 are expanded, two clones are updated.
    ''' </summary>
    Private Sub ApplyPatternLayoutToOpenClones(context As VelratoScreenLayoutService.ScreenLayoutContext)
        Dim mainView = TryCast(context.View, GridView)
        If mainView Is Nothing OrElse mainView.SourceView IsNot Nothing Then Return
        Dim grid = mainView.GridControl
        Dim masterView = If(grid Is Nothing, Nothing, TryCast(grid.MainView, GridView))
        If masterView Is Nothing OrElse mainView Is masterView Then Return
        Try
            Dim layoutBytes = VelratoScreenLayoutService.CaptureCurrentLayout(mainView)
            For rowIndex = 0 To masterView.RowCount - 1
                If Not masterView.GetMasterRowExpanded(rowIndex) Then Continue For
                Dim detailView = TryCast(masterView.GetDetailView(rowIndex, 0), GridView)
                If detailView IsNot Nothing AndAlso detailView IsNot mainView Then VelratoScreenLayoutService.RestoreCapturedLayout(detailView, layoutBytes)
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' When a save-type command comes from a clone's menu, the clone's current layout is first
    ''' copied onto the view held in masterView, which is the clone's SourceView. The context, which
    ''' belongs to that view, then saves what the user sees in the clone.
    ''' </summary>
    Private Sub PrepareCloneInvoke(tag As LayoutCommandTag)
        Dim invokingView = TryCast(tag.InvokingView, GridView)
        If invokingView Is Nothing OrElse invokingView.SourceView Is Nothing Then Return
        If tag.Command <> CommandSaveNew AndAlso tag.Command <> CommandUpdateCurrent AndAlso tag.Command <> CommandSaveDefault Then Return
        Dim masterView = TryCast(invokingView.SourceView, GridView)
        If masterView Is Nothing OrElse masterView Is invokingView Then Return
        VelratoScreenLayoutService.RestoreCapturedLayout(masterView, VelratoScreenLayoutService.CaptureCurrentLayout(invokingView))
    End Sub

    ''' <summary>
    ''' A blank name leads to a prompt. The name is trimmed. A layout that is not found shows a
    ''' notice and leaves clones untouched; on success the loaded layout is copied to the open
    ''' clones.
    ''' </summary>
    Private Sub LoadLayout(context As VelratoScreenLayoutService.ScreenLayoutContext, layoutName As String)
        Dim selectedName = layoutName
        If String.IsNullOrWhiteSpace(selectedName) Then selectedName = AskLayoutName(context, "اسم التصميم المطلوب تحميله", CurrentLayoutName(context))
        If String.IsNullOrWhiteSpace(selectedName) Then Return
        If Not VelratoScreenLayoutService.RestoreLayout(context, selectedName.Trim()) Then
            ShowInfo("لم يتم العثور على التصميم المحدد.")
            Return
        End If
        ApplyPatternLayoutToOpenClones(context)
    End Sub

    ''' <summary>
    ''' Saves under the current name, or the fixed fallback name, with the default flag set.
    ''' Clearing the marks lets the next walk or rebind apply it.
    ''' </summary>
    Private Sub SaveDefaultLayout(context As VelratoScreenLayoutService.ScreenLayoutContext)
        Dim layoutName = CurrentLayoutName(context)
        If String.IsNullOrWhiteSpace(layoutName) Then layoutName = "الإفتراضي"
        VelratoScreenLayoutService.SaveLayout(context, layoutName, True)
        ForgetRestoreAttempt(context)
        ShowInfo("تم حفظ التصميم كافتراضي.")
    End Sub

    ''' <summary>
    ''' The view is restored first, so the copy to clones carries the original layout. The stored
    ''' default is then deleted, so later opens keep the original layout.
    ''' </summary>
    Private Sub ResetOriginalLayout(context As VelratoScreenLayoutService.ScreenLayoutContext)
        RestoreOriginalOnly(context)
        ApplyPatternLayoutToOpenClones(context)
        VelratoScreenLayoutService.DeleteDefaultLayout(context)
        ForgetRestoreAttempt(context)
        context.CurrentLayoutName = "الإفتراضي"
        ShowInfo("تمت استعادة التصميم الأصلي.")
    End Sub

    ''' <summary>
    ''' Does nothing when no original layout was captured for the view.
    ''' </summary>
    Private Sub RestoreOriginalOnly(context As VelratoScreenLayoutService.ScreenLayoutContext)
        Dim key = RuntimeHelpers.GetHashCode(context.View)
        If OriginalLayouts.ContainsKey(key) Then VelratoScreenLayoutService.RestoreCapturedLayout(context.View, OriginalLayouts(key))
    End Sub

    ''' <summary>
    ''' Asks whether to make the layout the default only when the context has no active layouts yet;
    ''' otherwise it is saved as non-default. A blank answer cancels the save.
    ''' </summary>
    Private Sub SaveNewLayout(context As VelratoScreenLayoutService.ScreenLayoutContext)
        Dim layoutName = AskLayoutName(context, "اسم التصميم الجديد", "الإفتراضي")
        If String.IsNullOrWhiteSpace(layoutName) Then Return
        Dim setAsDefault = False
        If Not VelratoScreenLayoutService.HasActiveLayouts(context) Then
            setAsDefault = DevExpress.XtraEditors.XtraMessageBox.Show("هل تريد جعل هذا التصميم افتراضيًا؟", MenuTitle, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes
        End If
        VelratoScreenLayoutService.SaveLayout(context, layoutName.Trim(), setAsDefault)
        ForgetRestoreAttempt(context)
        ShowInfo("تم حفظ التصميم.")
    End Sub

    ''' <summary>
    ''' Overwrites the layout stored under the current name without setting the default flag.
    ''' </summary>
    Private Sub UpdateCurrentLayout(context As VelratoScreenLayoutService.ScreenLayoutContext)
        Dim layoutName = CurrentLayoutName(context)
        If String.IsNullOrWhiteSpace(layoutName) Then layoutName = "الإفتراضي"
        VelratoScreenLayoutService.SaveLayout(context, layoutName, False)
        ForgetRestoreAttempt(context)
        ShowInfo("تم تحديث التصميم الحالي.")
    End Sub

    ''' <summary>
    ''' Asks for the current name and then the new one. A blank answer, or a name that equals the
    ''' current one after trimming and ignoring case (for example "A" and "a "), cancels. On success
    ''' the context's current name follows the rename.
    ''' </summary>
    Private Sub RenameCurrentLayout(context As VelratoScreenLayoutService.ScreenLayoutContext)
        Dim currentName = AskLayoutName(context, "اسم التصميم الحالي", CurrentLayoutName(context))
        If String.IsNullOrWhiteSpace(currentName) Then Return
        Dim newName = AskLayoutName(context, "الاسم الجديد", currentName)
        If String.IsNullOrWhiteSpace(newName) OrElse String.Equals(currentName.Trim(), newName.Trim(), StringComparison.OrdinalIgnoreCase) Then Return
        If Not VelratoScreenLayoutService.RenameLayout(context, currentName.Trim(), newName.Trim()) Then
            ShowInfo("لم يتم العثور على التصميم المطلوب.")
            Return
        End If
        context.CurrentLayoutName = newName.Trim()
        ShowInfo("تم تعديل اسم التصميم.")
    End Sub

    ''' <summary>
    ''' Asks for the name, then for confirmation. After a successful delete, the view and any open
    ''' clones return to the original layout, whichever layout was shown.
    ''' </summary>
    Private Sub DeleteCurrentLayout(context As VelratoScreenLayoutService.ScreenLayoutContext)
        Dim layoutName = AskLayoutName(context, "اسم التصميم المطلوب حذفه", CurrentLayoutName(context))
        If String.IsNullOrWhiteSpace(layoutName) OrElse DevExpress.XtraEditors.XtraMessageBox.Show("هل تريد حذف هذا التصميم؟", MenuTitle, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) <> System.Windows.Forms.DialogResult.Yes Then Return
        If Not VelratoScreenLayoutService.DeleteLayout(context, layoutName.Trim()) Then
            ShowInfo("لم يتم العثور على التصميم المطلوب.")
            Return
        End If
        RestoreOriginalOnly(context)
        ApplyPatternLayoutToOpenClones(context)
        ForgetRestoreAttempt(context)
        context.CurrentLayoutName = "الإفتراضي"
        ShowInfo("تم حذف التصميم.")
    End Sub

    ''' <summary>
    ''' Nothing becomes an empty string, and callers treat blank as a cancel. The result is trimmed.
    ''' </summary>
    Private Function AskLayoutName(context As VelratoScreenLayoutService.ScreenLayoutContext,
                                   prompt As String,
                                   defaultValue As String) As String
        Dim result = XtraInputBox.Show(prompt, MenuTitle, defaultValue)
        If result Is Nothing Then Return ""
        Return Convert.ToString(result).Trim()
    End Function

    ''' <summary>
    ''' A missing context or a blank name yields the fixed fallback name, so callers always get a
    ''' usable name.
    ''' </summary>
    Private Function CurrentLayoutName(context As VelratoScreenLayoutService.ScreenLayoutContext) As String
        If context Is Nothing OrElse String.IsNullOrWhiteSpace(context.CurrentLayoutName) Then Return "الإفتراضي"
        Return context.CurrentLayoutName
    End Function

    Private Sub ShowInfo(message As String)
        XtraMessageBox.Show(message, MenuTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
    End Sub

    Private Sub ShowError(message As String)
        XtraMessageBox.Show(message, MenuTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Called for every control at attach time and again on each lookup popup. A SearchLookUpEdit
    ''' is checked first and returns early.
    ''' </summary>
    Private Sub ApplyToLookupPopupView(control As Control)
        Try
            Dim searchLookupEdit = TryCast(control, SearchLookUpEdit)
            If searchLookupEdit IsNot Nothing AndAlso Not searchLookupEdit.IsDisposed Then
                SilaGridColumnMinWidthHelper.ApplyToView(searchLookupEdit.Properties.PopupView)
                Return
            End If
            Dim gridLookupEdit = TryCast(control, GridLookUpEdit)
            If gridLookupEdit IsNot Nothing AndAlso Not gridLookupEdit.IsDisposed Then
                SilaGridColumnMinWidthHelper.ApplyToView(gridLookupEdit.Properties.PopupView)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' An iterative pre-order walk with an explicit stack, so deep nesting cannot overflow the call
    ''' stack. Children are pushed in reverse so they are visited in their original order, and the
    ''' parent itself is excluded. Example: children A and B, where A contains A1, give A, A1, B.
    ''' </summary>
    Private Function GetAllControls(parent As Control) As List(Of Control)
        Dim results As New List(Of Control)
        If parent Is Nothing Then Return results

        Dim pending As New Stack(Of Control)
        For index = parent.Controls.Count - 1 To 0 Step -1
            pending.Push(parent.Controls(index))
        Next
        Do While pending.Count > 0
            Dim current = pending.Pop()
            results.Add(current)
            For index = current.Controls.Count - 1 To 0 Step -1
                pending.Push(current.Controls(index))
            Next
        Loop
        Return results
    End Function

    ''' <summary>
    ''' The tag's type marks a menu item as a layout item for RemoveLayoutDxItems. InvokingView is
    ''' the view whose menu was opened, which may be a detail clone.
    ''' </summary>
    Private Class LayoutCommandTag
        Public Property Command As String
        Public Property Context As VelratoScreenLayoutService.ScreenLayoutContext
        Public Property LayoutName As String
        Public Property InvokingView As Object
    End Class

    ''' <summary>
    ''' Runs as an Async Sub on the UI thread. The view is marked as attempted only after the await
    ''' completes without an exception, so a failure leaves it unmarked and a later walk retries it.
    ''' </summary>
    Private Async Sub TryRestoreDefaultOnce(context As VelratoScreenLayoutService.ScreenLayoutContext)
        If context Is Nothing OrElse Not HasLayoutColumns(context.View) Then Return
        Dim runtimeKey = CreateRuntimeRestoreKey(context)
        If String.IsNullOrWhiteSpace(runtimeKey) OrElse DefaultRestoreAttemptedContextKeys.Contains(runtimeKey) Then Return
        Try
            Dim didRestore = Await VelratoScreenLayoutService.RestoreAutomaticDefaultAsync(context)
            DefaultRestoreAttemptedContextKeys.Add(runtimeKey)
            If didRestore Then RestoredDefaultContextKeys.Add(runtimeKey)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' After refreshing the document type, the reapply is skipped when the default was already
    ''' checked for this document type and the column fingerprint matches the one last applied.
    ''' Example: a rebind that adds a column changes the fingerprint, so the default is restored
    ''' again.
    ''' </summary>
    Private Async Sub ReapplyAfterRebind(context As VelratoScreenLayoutService.ScreenLayoutContext)
        If context Is Nothing OrElse context.View Is Nothing OrElse Not HasLayoutColumns(context.View) Then Return
        Try
            VelratoScreenLayoutService.RefreshContextDocumentType(context)
            Dim fingerprint = VelratoScreenLayoutService.ColumnsFingerprint(context.View)
            If context.DefaultChecked AndAlso
               context.DefaultCheckedDocumentType = context.DocumentType AndAlso
               String.Equals(context.AppliedColumnsFingerprint, fingerprint, StringComparison.Ordinal) Then Return
            Dim runtimeKey = CreateRuntimeRestoreKey(context)
            Dim didRestore = Await VelratoScreenLayoutService.RestoreAutomaticDefaultAsync(context)
            ' The fingerprint is taken after the restore, so the next rebind compares against the
            ' state that the restore left behind.
            context.AppliedColumnsFingerprint = VelratoScreenLayoutService.ColumnsFingerprint(context.View)
            If Not String.IsNullOrWhiteSpace(runtimeKey) Then
                DefaultRestoreAttemptedContextKeys.Add(runtimeKey)
                If didRestore Then RestoredDefaultContextKeys.Add(runtimeKey)
            End If
        Catch
        End Try
    End Sub

End Module
