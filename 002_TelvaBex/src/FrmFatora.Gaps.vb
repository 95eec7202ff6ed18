' The parameterless UI step the posting closures run on the form's thread through Control.Invoke.
Partial Public Class FrmFatora

    Friend Delegate Sub z()

    ' Windows message and virtual-key codes read by the key filters.
    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_KEYUP As Integer = &H101
    Private Const WM_CHAR As Integer = &H102
    Private Const WM_SYSKEYDOWN As Integer = &H104
    Private Const WM_SYSKEYUP As Integer = &H105
    Private Const VK_RETURN As Integer = &HD
    Private Const VK_ESCAPE As Integer = &H1B

    ' State of one journal posting run by azy.vnw, as its uses there show.
    Partial Friend NotInheritable Class azy
        Public vlg As FatoraJournalContext
        Public vlh, vli, vlj, vlp As Object
        Public vlk, vll As Globalization.CultureInfo
        Public vlm As String
        Public vln As Task(Of String)
        Public vlo As VelratoSalesInvoicePosting
        Public vlq As Boolean
        Public vlr As SilaDataAccess
        Public vls, vlu, vlv, vlw, vlx, vlz, vma, vmc, vmd As Object
        Public vlt, vly, vmf, vmk, vml As Decimal
        Public vmb, vme, vmn As String
        Public vmg, vmh, vmi, vmm, vmo, vmp, vmq, vmr, vms, vmt, vmu, vmv, vmw, vmx, vmz As Object
        Public vnb, vnc, vnd, vnf, vng, vnh, vni, vnj, vnk, vnp, vnq As Object
        Public vmj, vmy, vna, vne, vnm As Boolean
        Public vnl As Action(Of SqlClient.SqlConnection, SqlClient.SqlTransaction)
        Public vnn As DataTable
        ' The Finally calls vno.Trim(), so it starts as a string.
        Public vno As String = ""
        Public vnr As String
        Public vns As FrmFatora
        Public vnt, vnu As z
    End Class

    ' Runs the committed sales posting's UI step (axm.uyf) on the form's thread.
    Friend Sub PublishAtomicSalesPosting(posting As VelratoSalesInvoicePosting, context As FatoraJournalContext)
        Dim uiStep As New axm With {.uyc = context, .uyd = posting, .uye = Me}
        RunPostingUiStep(AddressOf uiStep.uyf)
    End Sub

    ' Runs the uncommitted sales posting's UI step (axn.uyi) on the form's thread.
    Friend Sub RestoreAtomicSalesDraftPresentation(context As FatoraJournalContext)
        Dim uiStep As New axn With {.uyg = context, .uyh = Me}
        RunPostingUiStep(AddressOf uiStep.uyi)
    End Sub

    Private Sub RunPostingUiStep(uiStep As z)
        If IsDisposed OrElse Not IsHandleCreated Then Return
        If InvokeRequired Then Invoke(uiStep) Else uiStep()
    End Sub

    ' The open-lease timer renews the stamp once a minute; closing the form releases it.
    Private Sub _OpenLeaseTimer_Tick(sender As Object, e As EventArgs)
        TouchOpenLease(True)
    End Sub

    Private Sub _OpenLeaseTimer_FormClosed(sender As Object, e As FormClosedEventArgs)
        ReleaseOpenLease(_openLeaseFatoraId)
        _openLeaseTimer.Stop()
        _openLeaseTimer.Dispose()
    End Sub

    Partial Friend NotInheritable Class PostingClosure
        Public Connection As SqlClient.SqlConnection
    End Class

    Partial Friend NotInheritable Class axm
        Public uyc As FatoraJournalContext
    End Class

    Partial Friend NotInheritable Class axn
        Public uyg As FatoraJournalContext
    End Class

    ' Item-entry reads and writes go async only inside a tracked entry session, which holds the
    ' read cancellation source from its start to its Finally.
    Private Function ShouldUseAsyncItemEntryIo() As Boolean
        Return _invoiceEntryReadCancellation IsNot Nothing
    End Function

    Private ReadOnly Property InvoiceInitialLoadCompleted As Boolean
        Get
            Return Not InvoiceInitialLoadPending
        End Get
    End Property

    Private Sub LogItemEntryFailure(ex As Exception, stage As String)
        SilaWorkspacePerformanceTrace.Write("invoice.entry.failure", "FrmFatora",
            "stage=" & stage & ";operation=" & If(_invoiceEntryTraceID, "standalone") & ";error=" & ex.GetType().Name & ": " & ex.Message)
    End Sub

    ' May be called from a pool thread, so the warning is posted to the form's thread and not awaited.
    Private Sub ShowTransientWarning(source As String, title As String, text As String)
        If IsDisposed OrElse Not IsHandleCreated Then Return
        BeginInvoke(New Action(Sub() DevExpress.XtraEditors.XtraMessageBox.Show(Me, text, source & " - " & title, MessageBoxButtons.OK, MessageBoxIcon.Warning)))
    End Sub

    ' SetSar's write step: one line's price, with the values SetSar read on its own thread.
    Private Sub ApplyPriceChange(isLocked As Boolean, documentName As String, documentNumber As Object, itemName As String, itemCode As Object,
                                 newPrice As Decimal, lineId As Long, unitFactor As Decimal, oldPrice As Object, itemType As Object,
                                 hasPermission As Boolean, itemFlag As Boolean, offerSameItemLines As Boolean)
        Dim readRate As Func(Of Decimal) = Function() OBJ.ToDec(CurrSarf.Text, Nothing)
        Dim writer As New SilaDataAccess
        writer.SQLconn.ConnectionString = OBJ.SQLconn.ConnectionString
        Dim closure As New SetSarClosure With {
            .LineId = lineId, .NewPrice = newPrice, .UnitFactor = unitFactor, .ItemFlag = itemFlag,
            .IsLocked = isLocked, .DataAccess = writer, .HasPermission = hasPermission,
            .CurrencyRate = If(InvokeRequired, CDec(Invoke(readRate)), readRate()),
            .ItemType = itemType, .ItemCode = itemCode, .ItemName = itemName, .DocumentName = documentName,
            .DocumentNumber = documentNumber, .OldPrice = oldPrice, .OfferSameItemLines = offerSameItemLines, .FatoraForm = Me}
        closure.ApplyPrice()
    End Sub

    ' A chain document opened from the order strip closed: the invoice screen hidden behind it
    ' comes back and its strip is read again for what the child changed.
    Friend Sub OrderWorkflowChildFormClosed(sender As Object, e As FormClosedEventArgs)
        If IsDisposed OrElse Disposing Then Return
        If Not Visible Then Show()
        QueueOrderWorkflowRefresh()
    End Sub

    ' The grid's "pending document" watermark shows while the waiting-invoice notice does; that
    ' notice is the watermark's repaint trigger.
    Private Function HasPendingDocumentWatermark() As Boolean
        Return BtnWaithigFatoraMesg.Visible
    End Function

    ' The account quick actions on the invoice's two account boxes act on the account shown,
    ' in the invoice's currency (the text before the first "-" of its name) and work order.
    Private Function GetTreeQuickActionContext() As SilaAccountQuickActionContext
        Return TreeQuickActionContext(TreeID, TreeName)
    End Function

    Private Function GetTree2QuickActionContext() As SilaAccountQuickActionContext
        Return TreeQuickActionContext(TreeID_2, TreeName_2)
    End Function

    Private Function TreeQuickActionContext(idEditor As DevExpress.XtraEditors.TextEdit, nameEditor As DevExpress.XtraEditors.ComboBoxEdit) As SilaAccountQuickActionContext
        Return New SilaAccountQuickActionContext With {
            .TreeID = OBJ.ToDec(idEditor.Text),
            .TreeName = nameEditor.Text.Trim(),
            .CurrID = OBJ.ToDec(CurrID.Text),
            .CurrName = CurrName.Text.Split("-"c)(0).Trim(),
            .WorkOrderID = OBJ.ToDec(GarmetraAmalID.Text),
            .Owner = Me}
    End Function

    ' An allocation menu item picks its mode in the mode combo, as the menu's click closure (ayf.vbn)
    ' does: only while expenses can be edited and for form types 2 and 4.
    Private Sub SelectExpenseAllocationMethod(index As Integer)
        If InvoiceExpenseCanEdit() AndAlso (FormType_Number = 2 OrElse FormType_Number = 4) Then _expenseMode.SelectedIndex = index
    End Sub

    ' The background half of ManufacturingEditPermissionCached's fast path: a fresh decision is
    ' stored while the cache still holds the same key (a transient denial is not stored), and the
    ' refresh flag is cleared. A failed refresh keeps the cached answer.
    Private Sub RefreshManufacturingEditPermission(key As String, action As String)
        Try
            Dim decision = SilaPermissionEvaluator.EvaluateDocumentDecision(14, action, True)
            If decision.ExecuteAllowed OrElse Not decision.Transient Then
                BeginInvoke(New Action(Sub()
                                           If Not String.Equals(_manufacturingEditPermissionKey, key, StringComparison.Ordinal) Then Return
                                           _manufacturingEditPermission = decision.ExecuteAllowed
                                           _manufacturingEditPermissionTick = Environment.TickCount
                                       End Sub))
            End If
        Catch ex As Exception
        Finally
            _manufacturingEditPermissionRefreshing = False
        End Try
    End Sub

    ' The grid's max-unit quantity edit outside fast mode: as the fast path does, the amount typed
    ' in the max unit becomes the line's unit (entered x max-unit factor / line factor, e.g.
    ' 2 x 12 / 1 = 24) and the difference goes through the ordinary quantity update.
    Private Async Function UpdateGridMaxUnitQuantityFromUserAsync(itemId As Long, idNumber As Long, enteredMaxUnitQuantity As Decimal, currentInvoiceQuantity As Decimal) As Task
        If Not Await LoadMaxUnitCacheAsync(True, itemId) Then Return
        Dim newQuantity As Decimal = enteredMaxUnitQuantity * MaxUnitCacheUnitKmia / Math.Max(CDec(OBJ.ToDec(GridView1.GetFocusedRowCellValue("UnitKmia"))), 0.000001D)
        If newQuantity <= 0D Then Return
        Await UpdateGridQuantityFromUserAsync(itemId, idNumber, newQuantity - currentInvoiceQuantity, newQuantity)
    End Function

End Class
