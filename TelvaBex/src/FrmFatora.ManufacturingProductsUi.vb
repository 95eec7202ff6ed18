' Builds and drives the manufacturing products tab of the invoice form and the right-click
' allocation popup on the expense grid. InitializeManufacturingBatchUi creates the tab page and
' products grid once and moves the expense cost controls into a sources panel. It then resets the
' batch state and calls ApplyManufacturingBatchUiState, which recomputes editability, revision and
' effect buttons, cost columns, captions and status from the form's current fields.
' ResetManufacturingBatchUi and ReloadManufacturingApprovalDraftState both increment
' _manufacturingBatchReadVersion, so ManufacturingBatchContextCurrent rejects a read that a later
' reset or reload has overtaken. Expiry and permission lookups are memoized in fields keyed by
' connection string and timed with Environment.TickCount.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports System.ComponentModel
Imports System.Globalization
Imports System.Threading
Imports System.Threading.Tasks

Partial Public Class FrmFatora
    Inherits XtraForm

    ''' <summary>
    ''' For form types 2 and 4, user-area and column menus are replaced by the allocation popup at
    ''' the click point. Setting e.Allow to False suppresses the grid's own menu.
    ''' ApplyInvoiceExpenseUiState runs first so the popup opens against current state.
    ''' </summary>
    Private Sub InvoiceExpenseGridPopupMenuShowing(ByVal sender As Object, ByVal e As PopupMenuShowingEventArgs)
        If Not InvoiceExpenseUiApplies() Then Return

        If (FormType_Number = 2 OrElse FormType_Number = 4) AndAlso (e.MenuType = GridMenuType.User OrElse e.MenuType = GridMenuType.Column) Then
            ApplyInvoiceExpenseUiState()
            _expenseGridAllocationPopup.ShowPopup(_expenseEntry.ExpenseView.GridControl.PointToScreen(e.Point))
            e.Allow = False
        End If
    End Sub

    ''' <summary>
    ''' Handles right-clicks that land on the grid's empty row area. If the popup is already visible
    ''' it is left alone, so a second ShowPopup is never issued.
    ''' </summary>
    Private Sub InvoiceExpenseBlankMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button <> MouseButtons.Right OrElse Not InvoiceExpenseUiApplies() Then Return

        If (FormType_Number = 2 OrElse FormType_Number = 4) AndAlso _expenseEntry.ExpenseView.CalcHitInfo(e.Location).HitTest = GridHitTest.EmptyRow Then
            ApplyInvoiceExpenseUiState()
            If _expenseGridAllocationPopup.Visible Then Return
            _expenseGridAllocationPopup.ShowPopup(_expenseEntry.ExpenseView.GridControl.PointToScreen(e.Location))
        End If
    End Sub

    ''' <summary>
    ''' Runs when the presentation is disposed. Detaching from the static
    ''' VelratoScreenLayoutService.LayoutRestored event matters, because a static event keeps a
    ''' reference to this form after it closes.
    ''' </summary>
    Private Sub InvoiceExpensePresentationDisposed(ByVal sender As Object, ByVal e As EventArgs)
        If _expenseHeightLayoutTimer IsNot Nothing Then _expenseHeightLayoutTimer.Dispose()
        RemoveHandler VelratoScreenLayoutService.LayoutRestored, AddressOf InvoiceExpenseLayoutRestored
        If _expenseEntry IsNot Nothing Then RemoveHandler _expenseEntry.ReadableHeightChanged, AddressOf InvoiceExpenseReadableHeightChanged
        If _expenseGridAllocationPopup IsNot Nothing Then _expenseGridAllocationPopup.Dispose()
    End Sub

    Friend Property ManufacturingPanelHeightReader As Func(Of String, Integer)

    Friend Property ManufacturingPanelHeightWriter As Action(Of String, Integer)

    ''' <summary>
    ''' The key joins the connection string, the user number and the document sheet. A stored panel
    ''' height therefore applies only to the same database, user and sheet.
    ''' </summary>
    Friend ReadOnly Property ManufacturingPanelHeightContextKey As String
        Get
            Return "manufacturing-products|" & SilaInvoiceExpensePanelPreferences.CreateKey(
                OBJ.SQLconn.ConnectionString,
                CLng(OBJ.ToDec(User, Nothing)),
                CLng(DocumentType_Sheet))
        End Get
    End Property

    ''' <summary>
    ''' True only for form type 14, and only after InitializeManufacturingBatchUi has created the
    ''' grid. Most of the batch members below return neutral values when this is False.
    ''' </summary>
    Friend ReadOnly Property IsManufacturingBatchUiActive As Boolean
        Get
            Return CBool(FormType_Number = 14) AndAlso _manufacturingProductsUi IsNot Nothing
        End Get
    End Property

    Friend ReadOnly Property ManufacturingBatchUiMutationInProgress As Boolean
        Get
            Return _manufacturingBatchUiMutating
        End Get
    End Property

    Friend ReadOnly Property ManufacturingBatchProductsTabSelected As Boolean
        Get
            Return IsManufacturingBatchUiActive AndAlso XtraTabControl1.SelectedTabPage Is _manufacturingProductsPage
        End Get
    End Property

    Friend ReadOnly Property HasManufacturingBatchProducts As Boolean
        Get
            Return IsManufacturingBatchUiActive AndAlso _manufacturingProductsUi.HasProducts
        End Get
    End Property

    Friend ReadOnly Property ManufacturingBatchAssignedOutputLineID As Long
        Get
            ' Worked example: with no current output and a single output whose OutputLineID is 7,
            ' the result is 7. With two outputs it is 0, and an inactive UI also gives 0.
            If Not IsManufacturingBatchUiActive Then Return 0
            Dim currentOutput = _manufacturingProductsUi.CurrentOutputLineID
            If currentOutput > 0 Then Return currentOutput
            ' With no current output, a single output is taken; several leave it unassigned.
            Dim outputs = _manufacturingProductsUi.GetOutputs()
            Return If(outputs.Count = 1, outputs(0).OutputLineID, 0)
        End Get
    End Property

    Friend ReadOnly Property ManufacturingBatchSnapshotReady As Boolean
        Get
            ' Ready only after a finished, non-failed read whose invoice, sheet and connection
            ' still match the form. Once FatoraID.Text or the connection changes, this stays False
            ' until the batch is read again.
            Return IsManufacturingBatchUiActive AndAlso
                   Not _manufacturingBatchReadPending AndAlso
                   Not _manufacturingBatchReadFailed AndAlso
                   _manufacturingBatchDocument IsNot Nothing AndAlso
                   _manufacturingBatchInvoice = CLng(OBJ.ToDec(FatoraID.Text, Nothing)) AndAlso
                   _manufacturingBatchSheet = CLng(DocumentType_Sheet) AndAlso
                   String.Equals(_manufacturingBatchConnection, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal)
        End Get
    End Property

    Friend ReadOnly Property ManufacturingBatchSnapshot As String
        Get
            ' Returns Nothing when no batch document has been read or the last reset cleared it.
            Return If(_manufacturingBatchDocument IsNot Nothing, _manufacturingBatchDocument.Snapshot, Nothing)
        End Get
    End Property

    Friend ReadOnly Property ManufacturingBatchAnchorMovementID As Long?
        Get
            ' Also returns Nothing when no document is loaded, which callers cannot tell apart
            ' from a document without an anchor movement.
            Return If(_manufacturingBatchDocument IsNot Nothing, _manufacturingBatchDocument.AnchorMovementID, Nothing)
        End Get
    End Property

    Friend ReadOnly Property ManufacturingBatchAllocationMode As SilaInvoiceExpenseAllocationMode
        Get
            ' Falls back to ByValue before InitializeManufacturingBatchUi has created the grid.
            Return If(_manufacturingProductsUi IsNot Nothing, _manufacturingProductsUi.AllocationMode, SilaInvoiceExpenseAllocationMode.ByValue)
        End Get
    End Property

    Friend Function GetManufacturingBatchOutputs() As List(Of SilaManufacturingBatchOutput)
        ' Returns an empty list rather than Nothing, so callers can iterate without a null check.
        If _manufacturingProductsUi Is Nothing Then Return New List(Of SilaManufacturingBatchOutput)()
        Return _manufacturingProductsUi.GetOutputs()
    End Function

    Friend Function GetManufacturingBatchContributions() As List(Of VelratoManufacturingBatchContribution)
        If _manufacturingBatchDocument Is Nothing Then Return New List(Of VelratoManufacturingBatchContribution)()
        ' ToList returns a new list, so callers can change it without touching the document's own
        ' collection.
        Return _manufacturingBatchDocument.Contributions.ToList()
    End Function

    ''' <summary>
    ''' Returns True at once when the UI is inactive or nothing is pending. It returns False without
    ''' saving while another batch action, a UI mutation or an auto-apply is running, so two saves
    ''' never overlap.
    ''' </summary>
    Friend Function ManufacturingBatchQuantityReady() As Boolean
        If Not IsManufacturingBatchUiActive OrElse Not _manufacturingProductsUi.HasPendingQuantity Then Return True
        If _manufacturingBatchActionBusy OrElse _manufacturingBatchUiMutating OrElse _manufacturingQuantityAutoApplying Then Return False
        Dim save = ApplyPendingManufacturingQuantitiesAsync(False)
        ' The UI thread keeps pumping messages and sleeps 15 ms between checks instead of blocking
        ' on the task, because a save that resumes on this thread would otherwise stall. If the
        ' form is disposed mid-wait, the method returns False.
        Do While Not save.IsCompleted
            If IsDisposed OrElse Disposing Then Return False
            Application.DoEvents()
            Thread.Sleep(15)
        Loop
        Dim saved As Boolean
        Try
            ' GetResult rethrows the task's own exception rather than an AggregateException. The
            ' base message is shown and the save counts as failed.
            saved = save.GetAwaiter().GetResult()
        Catch ex As Exception
            XtraMessageBox.Show(Me, ex.GetBaseException().Message, "منتجات التصنيع", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
        ' A rejected save brings the products tab forward and focuses its grid.
        If Not saved AndAlso Not IsDisposed AndAlso Not Disposing Then
            XtraTabControl1.SelectedTabPage = _manufacturingProductsPage
            _manufacturingProductsUi.ProductsView.GridControl.Focus()
        End If
        Return saved
    End Function

    Friend Sub InitializeManufacturingBatchUi()
        ' Builds the UI only once and needs a live connection. A second call, or a call without
        ' OBJ.SQLconn, changes nothing.
        If _manufacturingProductsUi IsNot Nothing OrElse OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then Return
        _manufacturingProductsPage = New VelratoManufacturingProductsPage() With {.PageVisible = CBool(FormType_Number = 14)}
        _manufacturingProductsUi = New VelratoManufacturingProductsGridUi() With {.Dock = DockStyle.Fill, .MutationAllowed = AddressOf ManufacturingBatchCanInteract, .MutationDeniedReason = AddressOf ManufacturingBatchEditBlockedReason}
        _manufacturingProductsUi.ConfigureItemMenu = AddressOf ConfigureManufacturingItemMenu
        AddHandler _manufacturingProductsUi.ProductActionRequested, AddressOf ManufacturingProductActionRequested
        AddHandler _manufacturingProductsUi.AllocationModeChanged, AddressOf ManufacturingAllocationModeChanged
        AddHandler _manufacturingProductsUi.ReadableHeightChanged, AddressOf InvoiceExpenseReadableHeightChanged
        _manufacturingProductsPage.Controls.Add(_manufacturingProductsUi)
        ' Must come after the grid is created, since the sources panel brings the grid to the
        ' front.
        EnsureManufacturingSourcesPanel()
        XtraTabControl1.TabPages.Add(_manufacturingProductsPage)
        AddHandler Me.Disposed, AddressOf ManufacturingBatchDisposed
        ' The input-selection tree is attached only for manufacturing forms. Other types still get
        ' the hidden page so ApplyManufacturingBatchUiState can show it later.
        If FormType_Number = 14 Then SilaManufacturingInputSelection.AttachTree(Me)
        ' The preferred height starts from the expense tab's base height in 96-DPI units.
        _manufacturingPreferredHeight96 = _expenseBaseTabHeight96
        ' Reset before the first state pass leaves the snapshot unready and the cost boxes at
        ' zero. ApplyManufacturingBatchUiState then starts from a known state.
        ResetManufacturingBatchUi()
        ApplyManufacturingBatchUiState(False)
        SilaScreenLayoutMenuHelper.AttachLateInvoiceLayoutPage(Me, _manufacturingProductsPage)
    End Sub

    Private Sub EnsureManufacturingSourcesPanel()
        ' Runs only for form type 14, once, and only after the products page exists.
        If FormType_Number <> 14 OrElse _manufacturingSourcesPanel IsNot Nothing OrElse _manufacturingProductsPage Is Nothing Then Return

        _manufacturingSourcesPanel = New FlowLayoutPanel() With {.Name = "ManufacturingCommonCostSources", .Dock = DockStyle.Top, .Height = 28, .FlowDirection = FlowDirection.LeftToRight, .RightToLeft = RightToLeft.Yes, .WrapContents = False, .Padding = New Padding(4, 2, 4, 0)}
        Dim industrialLabel As New LabelControl() With {.Name = "ManufacturingIndustrialExpenseLabel", .Text = "المصاريف الصناعية:", .AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal, .Size = New Size(112, 23)}
        Dim workOrderLabel As New LabelControl() With {.Name = "ManufacturingWorkOrderLoadingLabel", .Text = "تحميل أمر العمل:", .AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal, .Size = New Size(105, 23)}
        For Each label In {industrialLabel, workOrderLabel}
            label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
        ' These existing invoice controls are moved out of their original containers into the
        ' panel. On this form they then appear only on the products tab.
        Dim movableSources As Control() = {FatoraTotalMasrof, BtnFatoraMasrof2, AltahmelQema}
        For Each source In movableSources
            source.Parent.Controls.Remove(source)
            ' Dock is cleared so the FlowLayoutPanel places them in sequence, right to left,
            ' without wrapping.
            source.Dock = DockStyle.None
            source.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            source.Margin = New Padding(3, 0, 3, 0)
        Next
        FatoraTotalMasrof.Width = 118
        AltahmelQema.Width = 118
        _manufacturingSourcesPanel.Controls.Add(industrialLabel)
        _manufacturingSourcesPanel.Controls.Add(FatoraTotalMasrof)
        _manufacturingSourcesPanel.Controls.Add(BtnFatoraMasrof2)
        _manufacturingSourcesPanel.Controls.Add(workOrderLabel)
        _manufacturingSourcesPanel.Controls.Add(AltahmelQema)
        _manufacturingProductsPage.Controls.Add(_manufacturingSourcesPanel)
        ' In WinForms docking, the control at the front is laid out last. The Fill-docked grid
        ' therefore takes only the space left below the Top-docked sources panel.
        _manufacturingProductsUi.BringToFront()
    End Sub

    ''' <summary>
    ''' Memoizes SilaExpiryDateSettings.IsEnabled per connection for
    ''' ManufacturingSettingMemoMilliseconds. A negative tick difference counts as expired, so the
    ''' setting is read again.
    ''' </summary>
    Private Function ManufacturingExpiryEnabledCached() As Boolean
        Dim connection = If(OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString)
        If _manufacturingExpiryEnabledKey IsNot Nothing AndAlso String.Equals(_manufacturingExpiryEnabledKey, connection, StringComparison.Ordinal) AndAlso
           Environment.TickCount - _manufacturingExpiryEnabledTick < ManufacturingSettingMemoMilliseconds AndAlso Environment.TickCount - _manufacturingExpiryEnabledTick >= 0 Then
            Return _manufacturingExpiryEnabled
        End If
        Dim enabled = SilaExpiryDateSettings.IsEnabled()
        _manufacturingExpiryEnabled = enabled
        _manufacturingExpiryEnabledKey = connection
        _manufacturingExpiryEnabledTick = Environment.TickCount
        Return enabled
    End Function

    ''' <summary>
    ''' Caches the permission decision per connection, user number and action. A fresh entry is
    ''' returned directly. During a grid-move fast path, an allowed entry up to
    ''' ManufacturingEditPermissionStaleMilliseconds old is returned while one background refresh
    ''' runs. Otherwise the decision is evaluated synchronously.
    ''' </summary>
    Private Function ManufacturingEditPermissionCached(action As String) As Boolean
        Dim key = (If(OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString)) & "|" & VelratoWorkspaceAuthorizationService.CurrentUserNumber().ToString(CultureInfo.InvariantCulture) & "|" & action
        If _manufacturingEditPermissionKey IsNot Nothing AndAlso String.Equals(_manufacturingEditPermissionKey, key, StringComparison.Ordinal) AndAlso
           Environment.TickCount - _manufacturingEditPermissionTick < ManufacturingSettingMemoMilliseconds AndAlso Environment.TickCount - _manufacturingEditPermissionTick >= 0 Then
            Return _manufacturingEditPermission
        End If
        If _gridMoveFastPath AndAlso _manufacturingEditPermissionKey IsNot Nothing AndAlso _manufacturingEditPermission AndAlso
           String.Equals(_manufacturingEditPermissionKey, key, StringComparison.Ordinal) AndAlso
           Environment.TickCount - _manufacturingEditPermissionTick >= 0 AndAlso Environment.TickCount - _manufacturingEditPermissionTick < ManufacturingEditPermissionStaleMilliseconds Then
            ' _manufacturingEditPermissionRefreshing keeps a single refresh in flight. Only an
            ' allowed result is reused while stale, so a stale denial never blocks editing.
            If Not _manufacturingEditPermissionRefreshing AndAlso IsHandleCreated AndAlso Not IsDisposed Then
                _manufacturingEditPermissionRefreshing = True
                Task.Run(Sub() RefreshManufacturingEditPermission(key, action))
            End If
            Return _manufacturingEditPermission
        End If
        Dim decision = SilaPermissionEvaluator.EvaluateDocumentDecision(14, action, True)
        ' A transient denial returns False without updating the cache, so the next call evaluates
        ' again instead of remembering the denial.
        If Not decision.ExecuteAllowed AndAlso decision.Transient Then Return False
        Dim allowed = decision.ExecuteAllowed
        _manufacturingEditPermission = allowed
        _manufacturingEditPermissionKey = key
        _manufacturingEditPermissionTick = Environment.TickCount
        Return allowed
    End Function

    ''' <summary>
    ''' Called repeatedly to rebuild the whole manufacturing presentation from form fields. For any
    ''' form type other than 14 it hides the page and moves the selection back to the details tab.
    ''' </summary>
    Friend Sub ApplyManufacturingBatchUiState(Optional selectProducts As Boolean = False)
        If _manufacturingProductsPage Is Nothing Then Return
        _manufacturingProductsPage.PageVisible = CBool(FormType_Number = 14)
        If FormType_Number <> 14 Then
            If XtraTabControl1.SelectedTabPage Is _manufacturingProductsPage Then XtraTabControl1.SelectedTabPage = XtraTabPageFatoraDetails
            Return
        End If
        EnsureManufacturingSourcesPanel()
        GroupEntaj.Visible = False
        colMontajItemNisba.Visible = False
        colMontajItemNisba.OptionsColumn.ShowInCustomizationForm = False
        If selectProducts Then XtraTabControl1.SelectedTabPage = _manufacturingProductsPage
        _manufacturingProductsUi.SetEditable(ManufacturingBatchCanInteract())
        ' Revision controls show only for a ready snapshot that has effective history, a newer
        ' revision, or a pending or unknown revision. The action is enabled only when nothing is
        ' busy or mutating and Del is 0.
        Dim canEdit As Boolean = ManufacturingBatchSnapshotReady AndAlso (_manufacturingBatchDocument.HasEffectiveHistory OrElse _manufacturingBatchDocument.HasNewerRevision OrElse _manufacturingRevisionPending IsNot Nothing OrElse _manufacturingRevisionUnknown)
        _manufacturingProductsUi.SetRevisionState(canEdit, canEdit AndAlso Not _manufacturingBatchActionBusy AndAlso Not _manufacturingBatchUiMutating AndAlso CBool(OBJ.ToDec(Del.Text, Nothing) = 0), _manufacturingRevisionPending IsNot Nothing OrElse _manufacturingRevisionUnknown OrElse (_manufacturingBatchDocument IsNot Nothing AndAlso _manufacturingBatchDocument.HasNewerRevision))
        ' A pending effect change whose recorded context is still current takes precedence. The
        ' effect button stays available, and its applied state is the inverse of the pending
        ' approval flag.
        Dim pendingEffectCancel As Boolean = Not String.IsNullOrEmpty(_manufacturingEffectPendingRevision) AndAlso ManufacturingRevisionContextCurrent(_manufacturingEffectPendingConnection, _manufacturingEffectPendingSource, _manufacturingEffectPendingSheet, _manufacturingEffectPendingActor)
        ' Without such a pending change, applying is possible only for a ready draft (DocumentWait
        ' 1) that has no newer revision.
        Dim canApply As Boolean = pendingEffectCancel OrElse (ManufacturingBatchSnapshotReady AndAlso CBool(OBJ.ToDec(DocumentWait.Text, Nothing) = 1) AndAlso Not _manufacturingBatchDocument.HasNewerRevision)
        Dim applied As Boolean = If(pendingEffectCancel, Not _manufacturingEffectPendingApproved, ManufacturingBatchSnapshotReady AndAlso _manufacturingBatchDocument.HasEffectiveNetEffect)
        _manufacturingProductsUi.SetEffectState(canApply, canApply AndAlso Not _manufacturingBatchActionBusy AndAlso Not _manufacturingBatchUiMutating AndAlso CBool(OBJ.ToDec(Del.Text, Nothing) = 0), applied)
        Dim costsVisible As Boolean = ManufacturingBatchCanSeeCosts()
        _manufacturingProductsUi.SetCostVisibility(costsVisible)
        ' The sources panel follows the same cost-visibility rule as the grid's cost columns.
        If _manufacturingSourcesPanel IsNot Nothing Then _manufacturingSourcesPanel.Visible = costsVisible
        BtnFatoraMasrof2.Visible = InvoiceExpenseUiApplies()
        ' Extra-cost columns appear when expense rows exist, legacy sources were counted, or the
        ' work-order loading amount is above zero. For example, AltahmelQema of 0.000 with no
        ' expense rows hides them.
        Dim hasExtraCosts As Boolean = (_expenseEntry IsNot Nothing AndAlso _expenseEntry.HasExpenseRows) OrElse _expenseLegacySourceCount > 0 OrElse CBool(OBJ.ToDec(AltahmelQema.Text, Nothing) > 0)
        Dim expiryEnabled As Boolean = ManufacturingExpiryEnabledCached()
        _manufacturingProductsUi.SetOptionalColumns(hasExtraCosts, expiryEnabled)
        colCurrSar.Caption = "تكلفة وحدة الخامة"
        LabelSar.Text = "التكلفة :"
        BtnSaveItem.ToolTip = "إضافة خامة إلى مسودة التصنيع"
        BtnClearItemDetails_2.ToolTip = "مسح مدخل الخامة؛ وعند فراغه حذف الخامة المحددة من المسودة"
        BtnDeleteItem.ToolTip = "حذف الخامة المحددة من مسودة التصنيع"
        ' The view caption shows the document state: deleted, draft, approved by a linked correction, or approved.
        GridView1.ViewCaption = "خامات التصنيع — " & If(OBJ.ToDec(Del.Text, Nothing) = 1, "مذكرة محذوفة", If(OBJ.ToDec(DocumentWait.Text, Nothing) = 1, If(ManufacturingApprovedByCorrection(), "مذكرة معتمدة بتصحيح مرتبط", "مسودة التصنيع"), "مذكرة معتمدة"))
        DirectCast(GridView1.OptionsView, ColumnViewOptionsView).ShowViewCaption = True
        ' While a read is pending or has failed, the status line is left as is. The failure
        ' message set by ReloadManufacturingApprovalDraftState therefore stays visible.
        If Not _manufacturingBatchReadPending AndAlso Not _manufacturingBatchReadFailed Then
            ' For an approved document, the text depends on both edit eligibility and the Cancel
            ' permission on document type 14.
            _manufacturingProductsUi.SetStatus(If(OBJ.ToDec(Del.Text, Nothing) = 1, "مذكرة تصنيع محذوفة", If(OBJ.ToDec(DocumentWait.Text, Nothing) = 1, If(ManufacturingApprovedByCorrection(), "مذكرة تصنيع معتمدة بتصحيح مرتبط — الأصل محفوظ دون تعديل", "مسودة التصنيع — خامات قابلة للتعديل"), If(ManufacturingApprovedEditEligible() AndAlso SilaPermissionEvaluator.CanExecuteDocument(14, "Cancel", False), "مذكرة تصنيع معتمدة — التعديل يعيد اعتمادها في معاملة واحدة", "مذكرة تصنيع معتمدة"))), False, False)
            ' A relative-value draft with incomplete product prices asks for the estimated prices.
            If costsVisible AndAlso OBJ.ToDec(Del.Text, Nothing) = 0 AndAlso OBJ.ToDec(DocumentWait.Text, Nothing) = 1 AndAlso
               _manufacturingProductsUi.RelativeValue AndAlso _manufacturingProductsUi.HasProducts AndAlso
               Not _manufacturingProductsUi.RelativePricesComplete Then
                _manufacturingProductsUi.SetStatus("أدخل السعر التقديري لكل منتج (انقر مرتين على خانته) ليتم توزيع التكلفة؛ المسودة محفوظة بدون تكلفة حتى يكتمل.", False, True)
            End If
        End If
        ' Presentation is applied once, after every state, visibility and column setter above has
        ' run.
        _manufacturingProductsUi.ApplyPresentation()
    End Sub

    Friend Sub ResetManufacturingBatchUi()
        ' Incrementing the version makes any read still in flight fail
        ' ManufacturingBatchContextCurrent, so its result is dropped.
        _manufacturingBatchReadVersion += 1
        _manufacturingBatchReadPending = False
        _manufacturingBatchReadFailed = False
        _manufacturingBatchReadFailure = Nothing
        _manufacturingFinancialContextBound = False
        _preserveBatchExpenseRead = False
        _manufacturingBatchDocument = Nothing
        _manufacturingBatchConnection = ""
        ' The -1 markers, together with the cleared document, keep ManufacturingBatchSnapshotReady
        ' False until a new document is applied.
        _manufacturingBatchInvoice = -1
        _manufacturingBatchSheet = -1
        _manufacturingUnitNames.Clear()
        _manufacturingStoreNames.Clear()
        ' Both cost boxes go back to zero inside BeginProgrammaticUpdate(False).
        Using BeginProgrammaticUpdate(False)
            AltahmelQema.Text = "0.000"
            FatoraTotalMasrof.Text = "0.000"
        End Using
        If _manufacturingProductsUi IsNot Nothing Then _manufacturingProductsUi.ClearDisplay()
    End Sub

    ''' <summary>
    ''' True only if no later reset or reload has incremented the version, the form is alive and
    ''' still type 14, and it shows the same invoice, sheet and connection that the read started
    ''' with.
    ''' </summary>
    Private Function ManufacturingBatchContextCurrent(version As Integer, connection As String, invoice As Long, sheet As Long) As Boolean
        Return Not IsDisposed AndAlso
               Not Disposing AndAlso
               CBool(FormType_Number = 14) AndAlso
               OBJ.SQLconn IsNot Nothing AndAlso
               version = _manufacturingBatchReadVersion AndAlso
               invoice = CLng(OBJ.ToDec(FatoraID.Text, Nothing)) AndAlso
               sheet = CLng(DocumentType_Sheet) AndAlso
               String.Equals(connection, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Reads the draft again synchronously before approval. The context is captured first, and the
    ''' version is incremented so older reads are dropped. The read is marked pending, which leaves
    ''' the snapshot unready until ApplyManufacturingBatchDocument finishes.
    ''' </summary>
    Private Sub ReloadManufacturingApprovalDraftState()
        Dim connection = OBJ.SQLconn.ConnectionString
        Dim invoice = CLng(OBJ.ToDec(FatoraID.Text, Nothing))
        Dim sheet = CLng(DocumentType_Sheet)
        _manufacturingBatchReadVersion += 1
        Dim readVersion = _manufacturingBatchReadVersion
        _manufacturingBatchReadPending = True
        _manufacturingBatchReadFailed = False
        Try
            ReloadManufacturingApprovalExpenseBaseline(connection, invoice, sheet)
            ' Copies of the name caches go to the off-thread read, so the form's dictionaries are
            ' not touched from another thread.
            Dim unitNames = New Dictionary(Of Long, String)(_manufacturingUnitNames)
            Dim storeNames = New Dictionary(Of Long, String)(_manufacturingStoreNames)
            Dim draft As VelratoManufacturingBatchDocument = Nothing
            Dim names As Tuple(Of Dictionary(Of Long, String), Dictionary(Of Long, String)) = Nothing
            ' RunPostingOffUiThread runs ReadDraftState away from the UI thread with a loading
            ' text. Its results come back through the ByRef draft and names.
            Me.RunPostingOffUiThread(Of Boolean)(Function() SilaManufacturingBatchService.ReadDraftState(connection, invoice, sheet, unitNames, storeNames, draft, names), "جارٍ التحميل…")
            ' If the invoice, sheet, connection or version changed during the read, applying the
            ' result would mix documents. The exception aborts the caller's approval instead.
            If Not ManufacturingBatchContextCurrent(readVersion, connection, invoice, sheet) Then Throw New InvalidOperationException("تغير سياق مذكرة التصنيع أثناء قراءة المسودة. أعد تحميلها قبل الاعتماد.")
            ' If the read leaves names as Nothing, the dereference throws and ends up in the
            ' failure path below.
            ApplyManufacturingBatchDocument(draft, connection, invoice, sheet, names.Item1, names.Item2)
        Catch ex As Exception
            ' Failure state is recorded only while the context is still current. A read that a
            ' reset or another reload has overtaken leaves the newer state untouched.
            If ManufacturingBatchContextCurrent(readVersion, connection, invoice, sheet) Then
                _manufacturingBatchReadPending = False
                _manufacturingBatchReadFailed = True
                _manufacturingBatchReadFailure = ex.GetBaseException().Message
                _manufacturingProductsUi.SetStatus("تعذر قراءة المسودة قبل الاعتماد: " & _manufacturingBatchReadFailure, True, False)
                ApplyManufacturingBatchUiState(False)
            End If
            ' The exception is always rethrown, so the approval that called this stops whether or
            ' not the failure was shown.
            Throw
        End Try
    End Sub

End Class
