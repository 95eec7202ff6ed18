' Drives an invoice form's asynchronous opening, its new-invoice command and a restaurant drawer
' balance label. Startup attaches overlays and quick actions, waits for cached open data and a
' message turn, runs the form's load handler inside an ambient connection, then builds layout and
' optional batch state, rechecking disposal after each await. The new-invoice path checks
' permission, pending item entry, unfinished save postings and shortcut entries before calling the
' synchronous click handler, passing it any ledgered save task through a field cleared afterwards.
' The drawer refresh uses a read counter and snapshots so only the latest still-relevant read
' updates the label.
Imports ZaldaTor.Core
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Columns

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns True only when the form survived the whole startup; False means it was disposed
    ''' during an await and later steps were skipped.
    ''' </summary>
    Private Async Function LoadInvoiceInitialStateAsync(ByVal sender As Object, ByVal e As EventArgs) As Task(Of Boolean)
        SilaPendingDocumentWatermark.Attach(GridControl1, AddressOf HasPendingDocumentWatermark, BtnWaithigFatoraMesg)
        VelratoDocumentStateMark.Attach(Me, GridControl1, LblTitel, DeletedDocumentLable, DonDocumentLable, BtnWaithigFatoraMesg)

        EnsureItemPickerEditors()
        ' Expense and batch UI are set up here only when lazy book pages are off.
        If Not VelratoStartupPerformanceSwitches.InvoiceLazyBookPages Then
            InitializeInvoiceExpenseUi()
            InitializeManufacturingBatchUi()
        End If

        SilaAccountQuickActions.Attach(TreeName, TreeID, AddressOf GetTreeQuickActionContext, Nothing)
        SilaAccountQuickActions.Attach(TreeName_2, TreeID_2, AddressOf GetTree2QuickActionContext, Nothing)

        colMaxUnitKmia.FieldName = "DisplayMaxUnitKmia"
        colItemCost.DisplayFormat.FormatString = "n6"
        EntajCurrSar.Properties.DisplayFormat.FormatString = "n6"

        ' The pending flag and input block cover the whole load and are reset in the Finally, so
        ' an early Return on disposal still releases input.
        InvoiceInitialLoadPending = True
        Dim inputBlock As New InvoiceInputBlock(Me)
        Try
            ' The message-turn wait starts before the cache warm-up so both run together; it is
            ' awaited only after the warm-up finishes.
            Dim approvalLedgerSetup = WaitForInvoiceWindowMessageTurnAsync()
            Await VelratoInvoiceStartupCache.WarmUpInvoiceOpenDataAsync(Nothing)
            If IsDisposed OrElse Disposing Then Return False

            Await approvalLedgerSetup
            If IsDisposed OrElse Disposing Then Return False

            ' The Finally ends the ambient connection even if the load handler throws.
            TelvaBexModule.OBJ.BeginAmbientConnection()
            Try
                FrmFatora_Load(sender, e)
            Finally
                TelvaBexModule.OBJ.EndAmbientConnection()
            End Try
            If IsDisposed OrElse Disposing Then Return False

            FastGrid_EnableAlways()
            StartElasticLayout()
            ' Batch UI is activated only for FormType_Number 14, and the batch read below runs
            ' only when that state reports active.
            ApplyManufacturingBatchUiState(FormType_Number = 14)
            RefreshInvoiceExpenseUi()
            If IsManufacturingBatchUiActive Then
                Await RefreshManufacturingBatchReadAsync(
                     TelvaBexModule.OBJ.SQLconn.ConnectionString,
                     CLng(TelvaBexModule.OBJ.ToDec(FatoraID.Text, Nothing)),
                     CLng(DocumentType_Sheet),
                     False)
                If IsDisposed OrElse Disposing Then Return False
            End If
            ' Only form types 2 and 14 copy the title label into the window caption.
            If FormType_Number = 2 OrElse FormType_Number = 14 Then
                Text = LblTitel.Text
            End If
        Finally
            InvoiceInitialLoadPending = False
            inputBlock.Dispose()
        End Try

        ' Reached only when no disposal check returned early; the customer screen tick runs on a
        ' thread-pool thread and is not awaited.
        QueueOrderWorkflowRefresh()
        Task.Run(New Action(Sub() VelratoCustomerScreen.Instance.TriggerTick()))
        QueueApprovalLeftoverScan()
        ' The open timing is traced once, then the watch is cleared so later calls write nothing.
        If _invoiceOpeningWatch IsNot Nothing AndAlso Not IsDisposed AndAlso Not Disposing Then
            SilaWorkspacePerformanceTrace.Write(
                "invoice.open.ready",
                Name,
                "elapsedMs=" & _invoiceOpeningWatch.ElapsedMilliseconds.ToString(System.Globalization.CultureInfo.InvariantCulture) &
                ";spare=" & If(_invoiceOpenedFromSpare, "1", "0"))
            _invoiceOpeningWatch = Nothing
        End If
        Return Not IsDisposed AndAlso Not Disposing
    End Function

    Private Async Sub BtnNewFatore_UserClick(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles BtnNewFatore.Click


        ' While item entry is busy and command queueing is on, the request is queued instead of
        ' run.
        If VelratoStartupPerformanceSwitches.EntryQueueCommands AndAlso IsItemEntryBusy Then
            DeferCashierCommand(CashierQueueCommand.NewInvoice)
            Return
        End If
        Await StartNewInvoiceForUserAsync(sender, e)
    End Sub

    Private Async Function StartNewInvoiceForUserAsync(ByVal sender As System.Object, ByVal e As System.EventArgs) As Task

        ' Permission is checked only when e is supplied, so a call passing Nothing skips it.
        If Not IsNothing(e) AndAlso Not SilaPermissionEvaluator.CanExecuteDocument(FormType_Number, "Create", True) Then
            DevExpress.XtraEditors.XtraMessageBox.Show("عذرًا... ليست لديك صلاحية إنشاء هذا المستند.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Function
        End If



        If HasPendingItemEntry() Then
            Exit Function
        End If

        ' A running save for the current invoice blocks the switch unless it is a ledgered
        ' posting, which is tracked instead of awaited.
        Dim pendingSaveTask = GetPendingSaveQaidTask(OBJ.ToDec(FatoraID.Text, Nothing), DocumentType_Sheet)
        Dim trackPendingApproval = pendingSaveTask IsNot Nothing AndAlso
            Not pendingSaveTask.IsCompleted AndAlso
            VelratoInvoiceApprovalLedger.IsLedgeredPosting(
                pendingSaveTask,
                OBJ.SQLconn.ConnectionString)
        ' If the wait reports failure, the new invoice is abandoned.
        If pendingSaveTask IsNot Nothing AndAlso
           Not pendingSaveTask.IsCompleted AndAlso
           Not trackPendingApproval AndAlso
           Not Await WaitPendingInvoicePostingAsync("تعذر الانتقال إلى فاتورة جديدة") Then
            Exit Function
        End If

        If Not Await CompletePendingShortcutEntriesAsync() Then
            Exit Function
        End If

        ' A pending approval save is paired with the BtnNewFatore_Click
        ' that follows.
        If trackPendingApproval Then
            _ledgeredPostingNewInvoiceTask = pendingSaveTask
        End If
        ' The tracked task is visible only during the synchronous click handler call.
        Try
            Me.BtnNewFatore_Click(sender, e)
        Finally
            _ledgeredPostingNewInvoiceTask = Nothing
        End Try

    End Function

    ' Refreshes the restaurant drawer balance shown for the selected KhazenaID.
    Private Async Function RefreshOpeningRestaurantDrawerAsync(ByVal drawerId As Long) As Task
        If drawerId <= 0 Then Return
        ' Each call bumps the counter, so an earlier read finishing after a newer one sees a
        ' mismatched version and drops its result.
        Me._openingRestaurantDrawerRead += 1
        Dim readVersion As Integer = Me._openingRestaurantDrawerRead
        Dim cacheKey As String = VelratoSessionContext.Current.CacheKey
        Dim selectedDrawerText As String = TxtUserKhazenaQema.Text
        Try
            Using treeRow As DataTable = Await VelratoInvoiceStartupCache.GetTreeNameAndMelsavelAsync(drawerId)
                ' The label is written only if the form is alive, a row returned, no newer read
                ' started, and session, restaurant mode, the user's drawer and the label text are
                ' all unchanged since the read began.
                If IsDisposed OrElse Disposing OrElse treeRow Is Nothing OrElse treeRow.Rows.Count = 0 OrElse
                   readVersion <> Me._openingRestaurantDrawerRead OrElse
                   cacheKey <> VelratoSessionContext.Current.CacheKey OrElse
                   Sheet_Fatora_Resturant <> 1 OrElse UserDr Is Nothing OrElse
                   CLng(OBJ.ToDec(UserDr("KhazenaID"), Nothing)) <> drawerId OrElse
                   TxtUserKhazenaQema.Text <> selectedDrawerText Then Exit Function
                Dim treeRowItem As DataRow = treeRow.Rows(0)
                TxtUserKhazenaQema.Text = "قيـمة " & treeRowItem("TreeName").ToString & " : " & OBJ.ToDec(treeRowItem("TreeMelsavel"), "n3") & " " & SysCurrName & "."
            End Using
        Catch ex As Exception
            ' Failures log only the exception type name, and the label keeps its previous text.
            System.Diagnostics.Trace.WriteLine("Restaurant drawer read failed: " & ex.GetType().Name)
        End Try
    End Function

End Class
