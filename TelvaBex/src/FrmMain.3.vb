' Runs three areas of the ribbon form: a closed-document notice panel, the response to losing and
' regaining the company link, and the gating and opening of order-workflow screens.
' BindCompanyLink subscribes once to SilaCompanyLinkState.Changed and publishes the current
' connection string as the session. CompanyLinkChanged then records which timers were running,
' pauses periodic work while the link is lost, and restarts that work on recovery only if the same
' session is still current. The order-workflow part checks the workflow settings and permissions
' in ApplyOrderWorkflowGate to gate the ribbon items. OpenOrderWorkflowScreen repeats those checks
' when an item is clicked, and it reuses an open screen of the same kind rather than opening a
' second one.
#Region " Imports "

Imports System.Web.Script.Serialization


Imports DevExpress.XtraBars

Imports DevExpress.XtraEditors

Imports TelvaBex.MyVelratoReports

Imports DevExpress.XtraCharts

Imports DevExpress.XtraRichEdit
Imports ZaldaTor.Core

#End Region

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region " Closed-document notice "

    ''' <summary>
    ''' Rebuilds the notice each time, so at most one panel from this method is on the form. The
    ''' stored text is shown only while a local copy is active and belongs to the company recorded
    ''' with the text.
    ''' </summary>
    Private Sub DisplayClosedDocumentNotice()
        ' Removes any earlier panel first, so a second call replaces the notice and does not stack
        ' a new one.
        HideClosedDocumentNotice()
        ' If the local copy is off, missing, or for another company database (compared ignoring
        ' case), the notice is dropped for good. Later calls then show nothing until new text and
        ' a new company are stored.
        If Not VelratoConnectionSettings.LocalCopyActive OrElse
            VelratoConnectionSettings.LocalCopy Is Nothing OrElse
            Not String.Equals(_closedDocumentCompany, VelratoConnectionSettings.LocalCopy.CompanyDatabase, StringComparison.OrdinalIgnoreCase) Then

            _closedDocumentText = Nothing
            _closedDocumentCompany = Nothing
            Exit Sub
        End If
        ' Whitespace-only text ends the call but keeps the stored state, unlike the company
        ' mismatch above.
        If String.IsNullOrWhiteSpace(_closedDocumentText) Then Exit Sub

        Dim host As New PanelControl With {
            .Dock = DockStyle.Bottom,
            .Padding = New Padding(6),
            .BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder,
            .Name = "BranchClosedDocumentNotice"
        }
        ' The memo is read-only and right-to-left, and it takes the form's font, so the
        ' measurement further down matches what it renders.
        Dim text As New MemoEdit With {
            .TabStop = False,
            .Dock = DockStyle.Fill,
            .RightToLeft = System.Windows.Forms.RightToLeft.Yes,
            .Text = _closedDocumentText,
            .Font = Font,
            .Name = "BranchClosedDocumentText"
        }
        With text.Properties
            .ReadOnly = True
            .WordWrap = True
            .ScrollBars = ScrollBars.Vertical
            .BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
            .Appearance.BackColor = SystemColors.Info
            .Appearance.ForeColor = SystemColors.InfoText
            .Appearance.Options.UseBackColor = True
            .Appearance.Options.UseForeColor = True
        End With
        ' The memo is added to the host before the button. Dock layout handles later-added
        ' children first, so the Left-docked button takes its 75-pixel strip and the Fill memo
        ' gets the rest.
        Dim ok As New SimpleButton With {.Dock = DockStyle.Left, .Width = 75, .Text = "حسنًا"}
        host.Appearance.BackColor = SystemColors.Info
        host.Appearance.Options.UseBackColor = True
        ' The wrap width is the client width less the button and a 60-pixel allowance, with a
        ' floor of 160. For example, at a client width of 900 this gives 900 - 75 - 60 = 765.
        Dim textWidth = Math.Max(160, ClientSize.Width - ok.Width - 60)
        ' Measures with the same right-to-left and word-break rules the memo uses, with unlimited
        ' height, so the result is the full wrapped height of the text.
        Dim textHeight = TextRenderer.MeasureText(_closedDocumentText, text.Font, New Size(textWidth, Integer.MaxValue), TextFormatFlags.NoPrefix Or TextFormatFlags.RightToLeft Or TextFormatFlags.WordBreak).Height
        ' The height is the text height plus 24, at least 54, and capped at a third of the client
        ' height (the cap is never below 80). With a client height of 600, text of 40 gives
        ' min(200, 64) = 64, and text of 400 gives min(200, 424) = 200, so the memo scrolls.
        host.Height = Math.Min(Math.Max(80, ClientSize.Height \ 3), Math.Max(54, textHeight + 24))
        ' Clicking the button only hides the panel; the stored text and company stay as they are.
        AddHandler ok.Click, Sub() HideClosedDocumentNotice()
        host.Controls.Add(text)
        host.Controls.Add(ok)
        Controls.Add(host)
        ' Kept so HideClosedDocumentNotice can find and remove this panel later.
        _closedDocumentPanel = host
        host.BringToFront()
    End Sub

#End Region

#Region " Branch health state machine "

    ''' <summary>
    ''' The handler is added only once per form, however many times this runs; DetachCompanyLink
    ''' removes it when the form is disposed.
    ''' </summary>
    Private Sub BindCompanyLink()
        If Not _companyLinkSubscribed Then
            AddHandler SilaCompanyLinkState.Changed, AddressOf CompanyLinkChanged
            _companyLinkSubscribed = True
        End If
        ' While a branch switch is under way, the session is left as it is rather than cleared.
        If _branchSwitchBusy Then Exit Sub
        Dim session As String = Nothing
        ' A session is published only for an authenticated, non-local, non-branch database with a
        ' live connection and a saved branch profile for this company. In every other case Nothing
        ' is passed, which clears the session.
        If AuthenticatedSessionInitialized AndAlso Not VelratoConnectionSettings.LocalCopyActive AndAlso
            Not SilaBranchMode.IsBranchDatabase AndAlso OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing AndAlso
            VelratoBranchProfileStore.HasAny() AndAlso VelratoBranchProfileStore.TryLoad(BranchCompanyKey()) IsNot Nothing Then

            session = OBJ.SQLconn.ConnectionString
        End If
        SilaCompanyLinkState.SetSession(session)
    End Sub

    ''' <summary>
    ''' Form teardown: detaches from the link pulse and clears the session.
    ''' </summary>
    Private Sub DetachCompanyLink(sender As Object, e As EventArgs) Handles Me.Disposed
        If _companyLinkSubscribed Then
            RemoveHandler SilaCompanyLinkState.Changed, AddressOf CompanyLinkChanged
            _companyLinkSubscribed = False
            SilaCompanyLinkState.SetSession(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The event is raised through SilaCompanyLinkState rather than by this form, so it can arrive
    ''' while the form is being torn down; those calls are ignored.
    ''' </summary>
    Private Sub CompanyLinkChanged(sender As Object, e As EventArgs)
        If IsDisposed OrElse Disposing Then Exit Sub
        ' The lost notice is shown on every lost signal, but the pause steps below run only on the
        ' first signal of each outage, guarded by _branchLost.
        If SilaCompanyLinkState.IsLost Then
            ShowConnectionHealthLost()
            If Not _branchLost Then
                _branchLost = True
                ' Periodic work pauses until the link is healthy again.
                _pausedSession = VelratoSessionContext.Current.CacheKey
                _periodicPaused = True
                ' Resets the documents generation so that, once the link is healthy, the
                ' generation check in OnHealthyBranchSession calls for a fresh load of the
                ' returned documents.
                _lastDocumentsGeneration = -1L
                ' Each timer's running state is captured before it is stopped, so recovery
                ' restarts only what was running. For reminders, a run in progress counts as
                ' running even if the timer itself is off.
                _logoutWasRunning = LogoutTimer.Enabled
                _alertsWereRunning = SystemAlertsRefreshTimer IsNot Nothing AndAlso SystemAlertsRefreshTimer.Enabled
                _remindersWereRunning = _reminderTimer IsNot Nothing AndAlso (_reminderTimer.Enabled OrElse _reminderRunning)
                LogoutTimer.Stop()
                _sessionPollVersion += 1L
                If SystemAlertsRefreshTimer IsNot Nothing Then SystemAlertsRefreshTimer.Stop()
                If _reminderTimer IsNot Nothing Then _reminderTimer.Stop()
                _whatsAppWasRunning = VelratoWhatsAppApplicationWorkerHost.IsWorkerRunning
                VelratoWhatsAppApplicationWorkerHost.StopForLostLinkAsync()
                ' Copies the open FrmFatora forms to an array first, so forms that close during
                ' the call do not change the collection being iterated.
                For Each childForm In Application.OpenForms.OfType(Of FrmFatora).ToArray()
                    childForm.InterruptForCompanyLoss()
                Next
                EnsureBranchItems()
                ApplyBranchStatus(False)
                BranchFallbackProbe(False, Nothing)
                BranchFallbackProbe(False, Nothing)
            End If
        ElseIf _periodicPaused AndAlso Not SilaCompanyLinkState.IsLost Then
            _branchLost = False
            If _branchSwitchBusy Then Exit Sub
            ' From here the pause is over whatever happens next. If the session changed or a local
            ' copy is now active, the timers stay stopped and this handler will not try to resume
            ' them again.
            _periodicPaused = False
            If _pausedSession = VelratoSessionContext.Current.CacheKey AndAlso
                Not VelratoConnectionSettings.LocalCopyActive Then

                If _logoutWasRunning Then LogoutTimer.Start()
                If _alertsWereRunning AndAlso SystemAlertsRefreshTimer IsNot Nothing Then SystemAlertsRefreshTimer.Start()
                If _remindersWereRunning AndAlso _reminderTimer IsNot Nothing Then _reminderTimer.Start()
                For Each childForm In Application.OpenForms.OfType(Of FrmFatora).ToArray()
                    childForm.RestoreLeaseAfterLinkLoss()
                Next
                ' The WhatsApp worker comes back only if it was running before, the form access
                ' check passes, and the current user still has the bar permission.
                If _whatsAppWasRunning AndAlso GlobalVariables.FormAccess("الواتساب", False) AndAlso
                    VelratoWhatsAppAccessPolicy.HasCurrentBarPermission(VelratoWorkspaceAuthorizationService.CurrentUserNumber()) Then

                    VelratoWhatsAppApplicationWorkerHost.EnsureStarted()
                End If
                BranchFallbackProbe(True, Nothing)
                ApplyBranchStatus(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the lost-link notice on the branch status item.
    ''' </summary>
    Friend Sub ShowCompanyLinkLostNotice()
        ' Creates the branch items if needed; if they still do not exist, the call does nothing.
        EnsureBranchItems()
        If _branchItems IsNot Nothing Then
            _branchItems.ShowLost()
            _branchItems.Status.Hint = "انقطع الاتصال بالشركة. اضغط على سطر الحالة للعمل على الفرع."
        End If
    End Sub

    ''' <summary>
    ''' Healthy signal: refreshes the returned documents when the session,
    ''' the link generation or the retry deadline calls for it.
    ''' </summary>
    Private Sub OnHealthyBranchSession(source As String)
        ' Skips while the gate's count is zero, and in every state where BindCompanyLink would not
        ' have published a session.
        If IsDisposed OrElse _branchSwitchBusy OrElse Not AuthenticatedSessionInitialized OrElse
            VelratoConnectionSettings.LocalCopyActive OrElse Not VelratoBranchProfileStore.HasAny() OrElse
            VelratoBranchProfileStore.TryLoad(BranchCompanyKey()) Is Nothing OrElse
            _returnedDocumentsGate.CurrentCount = 0 Then

            Exit Sub
        End If
        ' Loads again when the session generation or link generation differs from the last load,
        ' or once a retry deadline has been set and has passed. DateTime.MinValue means no retry
        ' is pending.
        If _lastDocumentsSession <> VelratoSessionContext.Current.Generation OrElse
            _lastDocumentsGeneration <> SilaCompanyLinkState.SessionGeneration OrElse
            (_documentsRetryUtc <> DateTime.MinValue AndAlso
             DateTime.UtcNow >= _documentsRetryUtc) Then

            ShowReturnedDocumentsAsync(BranchCompanyKey(), source)
        End If
    End Sub

    ''' <summary>
    ''' True while this host's session and company are still current and
    ''' the link is up.
    ''' </summary>
    Private Function IsCurrentReturnNotice(session As VelratoSessionContext, company As String) As Boolean
        ' Reference equality on the session means a replaced session object counts as not current,
        ' even if it holds the same data. The company key is compared ignoring case.
        Return Not IsDisposed AndAlso Not Disposing AndAlso
            AuthenticatedSessionInitialized AndAlso
            Not VelratoConnectionSettings.LocalCopyActive AndAlso
            Not SilaCompanyLinkState.IsLost AndAlso
            Object.ReferenceEquals(session, VelratoSessionContext.Current) AndAlso
            String.Equals(company, BranchCompanyKey(), StringComparison.OrdinalIgnoreCase)
    End Function

#End Region

#Region " Order workflow gates "

    ''' <summary>
    ''' Locals start as False, so if reading the settings fails, the workflow and both sides end up
    ''' off.
    ''' </summary>
    Private Sub ApplyOrderWorkflowGate()
        Dim enabled As Boolean
        Dim purchaseSide As Boolean
        Dim salesSide As Boolean
        Try
            Dim snapshot = VelratoOrderWorkflowSettings.Current(Nothing)
            enabled = snapshot.Enabled
            purchaseSide = snapshot.SideEnabled(True)
            salesSide = snapshot.SideEnabled(False)
        Catch
            enabled = False
        End Try
        ' A tracking item is allowed only if its side is on and the matching BarFatoraGarmetra
        ' item is both visible and enabled, so the tracking item follows that item's own gating.
        GateOrderTrackingItem(BarOrderTrackingShra,
            purchaseSide AndAlso BarFatoraGarmetraShraNo.Visibility <> DevExpress.XtraBars.BarItemVisibility.Never AndAlso BarFatoraGarmetraShraNo.Enabled)
        GateOrderTrackingItem(BarOrderTrackingPay,
            salesSide AndAlso BarFatoraGarmetraPayNo.Visibility <> DevExpress.XtraBars.BarItemVisibility.Never AndAlso BarFatoraGarmetraPayNo.Enabled)
        Dim fulfilAllowed As Boolean
        Dim shraConsume As Boolean
        Dim payStore As Boolean
        Try
            ' Fulfilment needs the overall switch plus access to document type 15 or 16. Purchase
            ' billing checks 18 and sales billing checks 17; the click path uses the same numbers.
            fulfilAllowed = SilaPermissionEvaluator.CanExecuteDocument(15L, "Access", True) _
                OrElse SilaPermissionEvaluator.CanExecuteDocument(16L, "Access", True)
            shraConsume = OrderQueueBillAllowed(18)
            payStore = OrderQueueBillAllowed(17)
        Catch
            fulfilAllowed = False
            shraConsume = False
            payStore = False
        End Try
        GateOrderTrackingItem(BarOrderQueueFulfil, enabled AndAlso fulfilAllowed)
        GateOrderTrackingItem(BarOrderQueueBillShra, purchaseSide AndAlso shraConsume)
        GateOrderTrackingItem(BarOrderQueueBillPay, salesSide AndAlso payStore)
        Dim produceAllowed As Boolean
        Try
            ' Produce needs the overall switch and OrderQueueProduceAllowed, but not
            ' WorkOrdersSwitchActive, which the click path also requires.
            produceAllowed = enabled AndAlso OrderQueueProduceAllowed()
        Catch
            produceAllowed = False
        End Try
        GateOrderTrackingItem(BarOrderQueueProduce, produceAllowed)
        Dim produceTracking As Boolean
        Try
            produceTracking = OrderProductionTrackingAvailable() AndAlso OrderProductionTrackingAllowed()
        Catch
            produceTracking = False
        End Try
        GateOrderTrackingItem(BarOrderProductionTracking, produceTracking)
        ' The analysis buttons are only ever turned off here, when the purchase side is off.
        ' Otherwise they are left in whatever state the rest of the ribbon set.
        For Each analysisButton In {BarPurchaseAnalysis, BarSupplierPerformance, BarSupplierPriceList}
            If Not purchaseSide Then GateOrderTrackingItem(analysisButton, False)
        Next
    End Sub

    ''' <summary>
    ''' The checks run in order. A disabled purchase side or a failed license check exits without a
    ''' message; only a failed legacy-field permission shows one. An open form of the same type is
    ''' restored and activated instead of opening a second one.
    ''' </summary>
    Private Sub OpenOrderAnalytics(Of TForm As {Form, New})(permissionName As String)
        If Not VelratoOrderWorkflowSettings.IsSideEnabled(True, Nothing) Then Exit Sub
        If Not PermissionLicenseAllowed(permissionName, True) Then Exit Sub
        If Not SilaPermissionEvaluator.CanExecuteLegacyField(permissionName, False) Then
            XtraMessageBox.Show("عذراً... ليس لديك الصلاحيات اللازمة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        For Each current As Form In My.Application.OpenForms
            If TypeOf current Is TForm Then
                current.WindowState = FormWindowState.Normal
                current.Activate()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(New TForm(), Me)
    End Sub

    ''' <summary>
    ''' Opens one of the order-workflow ribbon screens. Returns False
    ''' when the item is not an order-workflow item.
    ''' </summary>
    Friend Function OpenOrderWorkflowScreen(itemName As String) As Boolean
        ' Names outside this list return False at once, so a caller can try other handlers; every
        ' name in the list returns True, even when it only shows a message.
        Select Case itemName
            Case "BarOrderTrackingShra", "BarOrderTrackingPay", "BarOrderQueueFulfil",
                 "BarOrderQueueBillShra", "BarOrderQueueBillPay", "BarOrderQueueProduce",
                 "BarOrderProductionTracking", "BarPurchaseAnalysis", "BarSupplierPerformance", "BarSupplierPriceList"
            Case Else
                Return False
        End Select
        ' Production tracking has its own availability rule, so it skips the side and workflow
        ' checks below.
        If itemName = "BarOrderProductionTracking" Then
            OpenOrderProductionTracking()
            Return True
        End If
        ' True marks purchase items and False marks sales items. Fulfil and produce stay Nothing
        ' and are checked against the overall workflow switch instead of a side.
        Dim itemSide As Boolean? = Nothing
        Select Case itemName
            Case "BarOrderTrackingShra", "BarOrderQueueBillShra", "BarPurchaseAnalysis",
                 "BarSupplierPerformance", "BarSupplierPriceList" : itemSide = True
            Case "BarOrderTrackingPay", "BarOrderQueueBillPay" : itemSide = False
        End Select
        Dim enabled As Boolean
        Try
            enabled = If(itemSide.HasValue, VelratoOrderWorkflowSettings.IsSideEnabled(itemSide.Value, Nothing), VelratoOrderWorkflowSettings.IsEnabled(Nothing))
        Catch
            enabled = False
        End Try
        ' The message names the missing side, or the overall switch when there is no side. It
        ' returns True because the item was still handled.
        If Not enabled Then
            XtraMessageBox.Show(If(itemSide.HasValue,
                                   If(itemSide.Value, "دورة الأوامر غير مفعّلة للمشتريات؛ أدخل دفتر «أمر شراء» في الدورة من «الدفـاتر المالية» أو معالج الإعداد.",
                                                     "دورة الأوامر غير مفعّلة للمبيعات؛ أدخل دفتر «أمر بيع» في الدورة من «الدفـاتر المالية» أو معالج الإعداد."),
                                   "فعّل «دورة الأوامر» من إعدادات النظام أولًا."),
                                "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return True
        End If
        Select Case itemName
            Case "BarOrderTrackingShra", "BarOrderTrackingPay"
                Dim purchaseSide = String.Equals(itemName, "BarOrderTrackingShra", StringComparison.Ordinal)
                ' OrderWorkflowQueueDenied returns True when access is allowed. Access here reuses
                ' the ribbon permission of the matching BarFatoraGarmetra item.
                If OrderWorkflowQueueDenied(CanUseRibbonButton(If(purchaseSide, BarFatoraGarmetraShraNo, BarFatoraGarmetraPayNo))) Then
                    ' The form is built before the search. If a tracking form is already open,
                    ' that form is switched to the requested side and the new instance is disposed
                    ' unused.
                    Dim tracking As New FrmOrderTracking() With {.InitialPurchaseSide = purchaseSide}
                    For Each current As Form In My.Application.OpenForms
                        If TypeOf current Is FrmOrderTracking Then
                            current.WindowState = FormWindowState.Normal
                            current.Activate()
                            DirectCast(current, FrmOrderTracking).ShowSide(purchaseSide)
                            tracking.Dispose()
                            Return True
                        End If
                    Next
                    ShowWorkspaceAwareForm(tracking, Me)
                End If
            Case "BarOrderQueueFulfil"
                Dim fulfilAllowed As Boolean
                Try
                    fulfilAllowed = SilaPermissionEvaluator.CanExecuteDocument(15L, "Access", True) _
                        OrElse SilaPermissionEvaluator.CanExecuteDocument(16L, "Access", True)
                Catch
                    fulfilAllowed = False
                End Try
                If OrderWorkflowQueueDenied(fulfilAllowed) Then
                    OpenOrderQueueScreen(SilaOrderQueueMode.Fulfil)
                End If
            Case "BarOrderQueueBillShra", "BarOrderQueueBillPay"
                ' Purchase billing checks 18 and sales billing checks 17, the same numbers
                ' ApplyOrderWorkflowGate uses.
                If OrderWorkflowQueueDenied(OrderQueueBillAllowed(If(String.Equals(itemName, "BarOrderQueueBillShra", StringComparison.Ordinal), 18, 17))) Then
                    OpenOrderQueueScreen(SilaOrderQueueMode.Bill)
                End If
            Case "BarOrderQueueProduce"
                ' Unlike the ribbon gate, opening the produce queue also requires
                ' WorkOrdersSwitchActive.
                If OrderWorkflowQueueDenied(WorkOrdersSwitchActive() AndAlso OrderQueueProduceAllowed()) Then
                    OpenOrderQueueScreen(SilaOrderQueueMode.Produce)
                End If
            Case "BarPurchaseAnalysis"
                OpenOrderAnalytics(Of FrmPurchaseAnalysis)("BarPurchaseAnalysis")
            Case "BarSupplierPerformance"
                OpenOrderAnalytics(Of FrmSupplierPerformance)("BarSupplierPerformance")
            Case "BarSupplierPriceList"
                OpenOrderAnalytics(Of FrmSupplierPriceList)("BarSupplierPriceList")
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Returns True when access is allowed. Otherwise it shows the no-permission message and
    ''' returns False, so callers write If OrderWorkflowQueueDenied(...) Then open.
    ''' </summary>
    Private Shared Function OrderWorkflowQueueDenied(allowed As Boolean) As Boolean
        If allowed Then Return True
        XtraMessageBox.Show("عذراً... ليس لديك الصلاحيات اللازمة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Return False
    End Function

    ''' <summary>
    ''' Requires the workflow to be enabled, UseWorkOrder to be set, and SystemType to be 2 or 3.
    ''' Any exception while reading the settings counts as off.
    ''' </summary>
    Private Shared Function WorkOrdersSwitchActive() As Boolean
        Try
            Dim snapshot = VelratoOrderWorkflowSettings.Current(Nothing)
            Return snapshot.Enabled AndAlso snapshot.UseWorkOrder AndAlso
                (snapshot.SystemType = 2L OrElse snapshot.SystemType = 3L)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The workflow menu's "production tracking" item is available with
    ''' the work-order switch, or with the customization that enables it.
    ''' Elsewhere production tracking stays invisible.
    ''' </summary>
    Private Shared Function OrderProductionTrackingAvailable() As Boolean
        Return WorkOrdersSwitchActive() OrElse VelratoOrderProductionTrackingService.GallalorCustomizationOn()
    End Function

    ''' <summary>
    ''' Either the reports permission key or access to document type 17 is enough; an exception
    ''' denies.
    ''' </summary>
    Private Shared Function OrderProductionTrackingAllowed() As Boolean
        Try
            Return SilaOrderWorkflowHost.CanExecute("workorders.reports.access") OrElse
                SilaPermissionEvaluator.CanExecuteDocument(17L, "Access", True)
        Catch
            Return False
        End Try
    End Function

    Private Sub OpenOrderProductionTracking()
        ' The unavailable case gets its own message before the permission check, so a user is not
        ' told they lack rights to a feature that is switched off.
        If Not OrderProductionTrackingAvailable() Then
            XtraMessageBox.Show("فعّل «أمر عمل لكل أمر بيع» من إعدادات النظام أولًا.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If Not OrderWorkflowQueueDenied(OrderProductionTrackingAllowed()) Then Exit Sub
        For Each current As Form In My.Application.OpenForms
            If TypeOf current Is FrmOrderProductionTracking Then
                current.WindowState = FormWindowState.Normal
                current.Activate()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(New FrmOrderProductionTracking(), Me)
    End Sub

    ''' <summary>
    ''' Tries the specific route first: a positive work-order book type for 17 with Produce, Create
    ''' permission on it, and an admission key that is empty or granted. For example, if
    ''' TargetBookType returns 0, or the admission check fails, the result falls back to the general
    ''' production access key.
    ''' </summary>
    Private Shared Function OrderQueueProduceAllowed() As Boolean
        Try
            Dim workOrderType = VelratoOrderDocumentFactory.TargetBookType(17,
                                                                        SilaDocumentLinkKind.Produce)
            If workOrderType > 0 AndAlso
                SilaPermissionEvaluator.CanExecuteDocument(workOrderType, "Create", True) Then
                Dim workorderAdmission = SilaOrderWorkflowHost.PermissionKey(workOrderType, "fromorder")
                If workorderAdmission = String.Empty OrElse SilaOrderWorkflowHost.CanExecute(workorderAdmission) Then
                    Return True
                End If
            End If
            Return SilaOrderWorkflowHost.CanExecute("workorders.production.access")
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' One screen per queue mode: an open screen of the same mode is
    ''' brought to the front instead of opening another.
    ''' </summary>
    Private Sub OpenOrderQueueScreen(mode As SilaOrderQueueMode)
        For Each current As Form In My.Application.OpenForms
            ' TryCast skips forms of other types, and a queue in a different mode does not stop a
            ' new one from opening.
            Dim queue = TryCast(current, FrmOrderQueue)
            If queue IsNot Nothing AndAlso queue.Mode = mode Then
                queue.WindowState = FormWindowState.Normal
                queue.Activate()
                Exit Sub
            End If
        Next
        ShowWorkspaceAwareForm(New FrmOrderQueue() With {.Mode = mode}, Me)
    End Sub

    ''' <summary>
    ''' Clicks are routed by item name through OpenOrderWorkflowScreen, so the same side, license
    ''' and permission checks apply; the Boolean result is not needed here.
    ''' </summary>
    Private Sub BarPurchaseAnalysis_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarPurchaseAnalysis.ItemClick
        OpenOrderWorkflowScreen(e.Item.Name)
    End Sub

    Private Sub BarSupplierPerformance_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarSupplierPerformance.ItemClick
        OpenOrderWorkflowScreen(e.Item.Name)
    End Sub

    Private Sub BarSupplierPriceList_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarSupplierPriceList.ItemClick
        OpenOrderWorkflowScreen(e.Item.Name)
    End Sub

#End Region

End Class
