' Queues an invoice's journal (qaid) and inventory writes onto one serialized task chain, and
' decides whether a saved invoice may be printed and what the printout may show. Every write goes
' through QueueInvoiceJournalWrite, which chains the job after JournalSaveTail so jobs run one
' after another on the thread pool, stores the newest task per document key, and records it as the
' pending save that GetPendingSaveQaidTask looks up later. Before printing,
' ValidateSavedQaidForPrint checks that the saved entry exists and balances, and
' IsSavedInvoicePrintOutputAllowed re-checks user, branch, scope and permissions, optionally
' against a fresh read of the header. ApplySavedInvoiceOutputPolicy then marks the document state,
' hides balances or prices, and binds the number outputs that RegisterSavedInvoiceNumberOutput
' stored in the print context. The pending-task fields and per-document maps are shared state
' guarded by PendingSaveQaidLock.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Net.NetworkInformation

Imports DevExpress.Drawing
Imports DevExpress.Export
Imports DevExpress.Skins
Imports DevExpress.Utils
Imports DevExpress.Utils.Extensions
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraSplashScreen
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraTreeList


Partial Public Class FrmFatora
    Inherits XtraForm

    ''' <summary>
    ''' Reads every control, sheet setting and ProgDr value into locals on the calling thread, so
    ''' the posting job is built from the values as they are at this moment rather than from
    ''' controls that may change while the job waits in the queue.
    ''' </summary>
    Public Sub SaveTblQaid_FireAndForget(OldQaidDt As DataTable, ByVal TempTreeID As String, ByVal TempTreeID_Card As Long, ByVal TempAlMadfo As Decimal, ByVal TempAlMadfoCard As Decimal, ByVal TempAlSafy As Decimal, ByVal TempTotal As Decimal, ByVal TempAlkhasm As Decimal)
        Dim tempQaidID As String = QaidID.Text
        Dim tempFatoraID As Object = OBJ.ToDec(FatoraID.Text)
        Dim tempDocType As Object = DocumentType_Sheet
        Dim Sheet_TreeID As String = TempTreeID
        Dim tempTreeID_2 As Object = OBJ.ToDec(TreeID_2.Text)
        Dim tempTreeCostID As Object = OBJ.ToDec(TreeCostID.Text)
        Dim tempProjectID As Object = OBJ.ToDec(ProjectID.Text)
        Dim tempBranchID As Object = OBJ.ToDec(BranchID.Text)
        Dim tempProjectItemID As Object = OBJ.ToDec(ProjectItemID.Text)

        Dim tempEntajStoreID As Object = OBJ.ToDec(EntajStoreID.Text)
        Dim tempFromStoreID As Object = OBJ.ToDec(FromStoreID.Text)
        Dim tempToStoreID As Object = OBJ.ToDec(ToStoreID.Text)

        Dim tempGarmetraAmalID As Object = OBJ.ToDec(GarmetraAmalID.Text)
        Dim tempGarmetraAmalHarakaType As Object = OBJ.ToDec(GarmetraAmalHarakaType.SelectedIndex)
        Dim tempCurrSarf As Object = OBJ.ToDec(CurrSarf.Text)
        Dim tempCurrID As Object = OBJ.ToDec(CurrID.Text)
        Dim tempDel As Object = OBJ.ToDec(Del.Text)
        Dim tempFatoraNote As String = FatoraNote.Text.Trim()
        Dim tempDocumentWait As Object = OBJ.ToDec(DocumentWait.Text)

        Dim TempFatoraTotalPay As Decimal = TempTotal
        Dim TempFatoraAlkhasm As Decimal = TempAlkhasm
        Dim TempFatoraAlsafy As Decimal = TempAlSafy
        Dim tempSheet_TreeID_TotalPay As String = Sheet_TreeID_TotalPay
        Dim tempSheet_TreeID_AlKhasmAlMasmoh As String = Sheet_TreeID_AlKhasmAlMasmoh
        Dim tempSheet_TreeID_CostSale As String = Sheet_TreeID_CostSale
        Dim tempSheet_StopFatoraCostSale As Integer = Sheet_StopFatoraCostSale

        Dim tempStoreID As Object = OBJ.ToDec(StoreID.Text)
        Dim tempSheet_TreeID_MandobMasrof As String = Sheet_TreeID_MandobMasrof
        Dim tempCurrFatoraAlsafy As Object = OBJ.ToDec(CurrFatoraAlsafy.Text)
        Dim tempLblTitel As String = LblTitel.Text
        Dim tempFatoraType As Integer = FatoraType.SelectedIndex
        Dim tempTreeJardType As Object = ProgDr("TreeJardType")
        Dim tempSetMandobSarNisbaPay As Object = ProgDr("SetMandobSarNisbaPay")
        Dim tempFatoraTotalCost As Object = OBJ.ToDec(FatoraTotalCost.Text)
        Dim tempFinalAlsafy As Object = OBJ.ToDec(FatoraAlsafy.Text)

        ' TempFatoraTotalPay fills both of the first two arguments. The card account is passed as
        ' text only when positive: 1205 becomes "1205", while 0 or a negative value becomes "".
        Dim LastFatoraQaidPostingJob = CaptureFatoraQaidPostingJob(TempFatoraTotalPay, TempFatoraTotalPay, CStr(If(TempTreeID_Card > 0, TempTreeID_Card.ToString, "")),
                                         tempQaidID, tempFatoraID, tempDocType, TempAlMadfo, TempAlMadfoCard, TempAlSafy, TempTotal, TempAlkhasm,
                                         Sheet_TreeID, tempTreeID_2, tempTreeCostID, tempProjectID, tempBranchID, tempProjectItemID,
                                         tempEntajStoreID, tempFromStoreID, tempToStoreID,
                                         tempGarmetraAmalID, tempGarmetraAmalHarakaType, tempCurrSarf, tempCurrID, tempDel, tempFatoraNote, tempDocumentWait,
                                         TempFatoraTotalPay, TempFatoraAlkhasm, TempFatoraAlsafy,
                                         tempSheet_TreeID_TotalPay, tempSheet_TreeID_AlKhasmAlMasmoh, tempSheet_TreeID_CostSale, tempSheet_StopFatoraCostSale,
                                         tempStoreID, tempSheet_TreeID_MandobMasrof, tempCurrFatoraAlsafy, tempLblTitel, tempFatoraType,
                                         tempTreeJardType, tempSetMandobSarNisbaPay, tempFatoraTotalCost, tempFinalAlsafy,
                                         OldQaidDt)
        ' A Nothing result means no posting job was built, so there is nothing to run or queue.
        If LastFatoraQaidPostingJob Is Nothing Then
            Exit Sub
        End If

        ' The captured job is handed to RunQaidPostingJobNowOrQueue, which decides whether it runs
        ' at once or waits in the queue.
        RunQaidPostingJobNowOrQueue(LastFatoraQaidPostingJob)
    End Sub

    ''' <summary>
    ''' Does nothing when Sheet_SkipSetItemOrHesabMelsavel is set or when the invoice has no
    ''' positive FatoraID, meaning it has not been saved yet.
    ''' </summary>
    Private Sub QueueLegacyInvoiceInventoryRefresh(Optional ByVal selectedItem As Long = 0, Optional ByVal selectedStore As Long = 0, Optional ByVal includeWaiting As Boolean = False)
        If Sheet_SkipSetItemOrHesabMelsavel <> 0 OrElse OBJ.ToDec(FatoraID.Text) <= 0 Then
            Return
        End If

        ' The journal context and settings are captured here, before queuing, so the lambda uses
        ' the values current at request time and not whatever the form holds when the job finally
        ' runs.
        Dim fatoraContext = CaptureFatoraJournalContext()
        Dim formType As Object = FormType_Number
        ' Holds a boxed Boolean: True whenever the CostAsSarShra setting is nonzero.
        Dim costProject As Object = OBJ.ToDec(ProgDr("CostAsSarShra")) <> 0
        Dim continuingCurrencyId As Long = SysCurrID
        ' Validation returns "" (no error) and cleanup does nothing. Passing
        ' preservePreviousFailure as True leaves the document's request version unchanged and lets
        ' an error from the document's earlier save carry through this refresh's result.
        QueueInvoiceJournalWrite(
            Sub()
                ' includeWaiting chooses the refresh that also covers waiting documents. Both
                ' calls pass the same arguments, with an empty string in the same position.
                If includeWaiting Then
                    SilaInvoiceDocumentPostingService.RefreshLegacyWaitingInventory(fatoraContext.ConnectionString, fatoraContext.FatoraID, fatoraContext.DocumentType,
                        formType, costProject, continuingCurrencyId, "", selectedItem, selectedStore)
                Else
                    SilaInvoiceDocumentPostingService.RefreshLegacyInventory(fatoraContext.ConnectionString, fatoraContext.FatoraID, fatoraContext.DocumentType,
                        formType, costProject, continuingCurrencyId, "", selectedItem, selectedStore)
                End If
            End Sub,
            Function() "",
            Sub()
            End Sub,
            fatoraContext.FatoraID, fatoraContext.DocumentType, fatoraContext.ConnectionString,
            fatoraContext.RequestVersion, True)
    End Sub

    ''' <summary>
    ''' Balance publication has to run on the UI thread, so it is marshalled with BeginInvoke. The
    ''' handle and disposal checks come first because BeginInvoke needs a live window handle.
    ''' </summary>
    Private Sub PublishCommittedInventoryBalance(context As FatoraJournalContext, balance As Decimal)
        If IsDisposed OrElse Disposing OrElse Not IsHandleCreated Then
            Return
        End If

        ' If the handle is destroyed between the check and the call, BeginInvoke throws. That
        ' failure is recorded instead of being passed to the caller.
        Try
            BeginInvoke(New Action(Sub() VelratoInventoryScreenInvalidation.PublishBalanceChanged(context.ToScopedInventoryContext(), balance)))
        Catch failure As Exception
            RecordInvoicePostingFailure(failure, "Invoice.InventoryDisplay")
        End Try
    End Sub

    ''' <summary>
    ''' Any exception from the diagnostics capture itself is swallowed, so reporting a failure can
    ''' never throw into the code that is reporting it.
    ''' </summary>
    Private Shared Sub RecordInvoicePostingFailure(failure As Exception, stage As String)
        Try
            VelratoFailureDiagnostics.Capture(failure, stage)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Builds a key such as connection string, NUL, then "3:125" for document type 3 and invoice
    ''' 125. The NUL separator keeps the connection string from running into the numbers, and
    ''' invariant culture keeps digit formatting the same on every machine.
    ''' </summary>
    Private Function InvoiceJournalTaskKey(fatoraId As Long, documentType As Long, connectionString As String) As String
        Return connectionString & ChrW(0) & documentType.ToString(CultureInfo.InvariantCulture) & ":" & fatoraId.ToString(CultureInfo.InvariantCulture)
    End Function

    Private Function QueueInvoiceJournalWrite(writeWork As Action,
                                              validateWork As Func(Of String),
                                              cleanup As Action,
                                              fatoraId As Long,
                                              documentType As Long,
                                              connectionString As String,
                                              requestVersion As Long,
                                              Optional preservePreviousFailure As Boolean = False) As Task(Of String)
        Dim documentKey = InvoiceJournalTaskKey(fatoraId, documentType, connectionString)
        ' A single lock covers reading the tail, chaining onto it and updating the maps. Without
        ' it, two callers could chain onto the same tail and their writes could run in parallel.
        SyncLock PendingSaveQaidLock
            Dim previousTask As Task(Of String) = Nothing
            ' On the preserve path, the document's previous task is looked up so its error message
            ' can be returned. On every other path, the request version stored for the document is
            ' overwritten instead.
            If preservePreviousFailure Then
                JournalSavesByDocument.TryGetValue(documentKey, previousTask)
            Else
                JournalRequestByDocument(documentKey) = requestVersion
            End If

            ' The continuation runs whatever the outcome of the previous job, because the options
            ' are None and the antecedent is ignored. This means one failed job does not block
            ' later ones. The work is scheduled on the default (thread pool) scheduler.
            Dim currentTask = JournalSaveTail.ContinueWith(
                Function(ignoredPrevious)
                    ' If the write throws, the failure is recorded and a fixed error message is
                    ' returned at once, so validation never runs on a failed write.
                    Try
                        writeWork()
                    Catch failure As Exception
                        RecordInvoicePostingFailure(failure, "Invoice.JournalQueue")
                        Return "تعذر حفظ قيد الفاتورة. راجع إعدادات المحاسبة ثم حاول مرة أخرى."
                    End Try

                    ' The previous task for this document was chained earlier in the same tail, so
                    ' it has finished by the time this runs. A non-empty message it returned takes
                    ' priority over this job's own validation.
                    If previousTask IsNot Nothing AndAlso previousTask.Status = TaskStatus.RanToCompletion AndAlso
                       Not String.IsNullOrEmpty(previousTask.Result) Then
                        Return previousTask.Result
                    End If
                    Return validateWork()
                End Function, Threading.CancellationToken.None, TaskContinuationOptions.None, TaskScheduler.Default)
            ' The new task becomes the tail so the next queued job waits for it. It also becomes
            ' the document's latest task and the form's pending save.
            JournalSaveTail = currentTask
            JournalSavesByDocument(documentKey) = currentTask
            SetPendingSaveQaidTask(currentTask, fatoraId, documentType, connectionString)
            ' Cleanup is attached as a separate continuation, so it runs after the job finishes in
            ' every outcome, synchronously on the thread that completed it.
            currentTask.ContinueWith(
                Sub()
                    cleanup()
                End Sub, Threading.CancellationToken.None, TaskContinuationOptions.ExecuteSynchronously, TaskScheduler.Default)
            Return currentTask
        End SyncLock
    End Function

    ''' <summary>
    ''' The four pending fields are updated together under the lock so readers never see a task
    ''' paired with another document's identifiers. Status watching starts after the lock is
    ''' released.
    ''' </summary>
    Private Sub SetPendingSaveQaidTask(task As Task(Of String), fatoraId As Long, documentType As Long, connectionString As String)
        SyncLock PendingSaveQaidLock
            PendingSaveQaidTask = task
            PendingSaveQaidFatoraID = fatoraId
            PendingSaveQaidDocumentType = documentType
            PendingSaveQaidConnectionString = connectionString
        End SyncLock

        WatchInvoicePostingStatus(task, fatoraId, documentType, connectionString)
    End Sub

    ''' <summary>
    ''' Looks first for a per-document task keyed by the current connection. Otherwise it falls back
    ''' to the single pending task, but only when the invoice, document type and connection string
    ''' all match exactly; any mismatch returns Nothing.
    ''' </summary>
    Private Function GetPendingSaveQaidTask(fatoraId As Long, documentType As Long) As Task(Of String)
        SyncLock PendingSaveQaidLock
            Dim scopedTask As Task(Of String) = Nothing
            If JournalSavesByDocument.TryGetValue(InvoiceJournalTaskKey(fatoraId, documentType, OBJ.SQLconn.ConnectionString), scopedTask) Then
                Return scopedTask
            End If

            If PendingSaveQaidFatoraID <> fatoraId OrElse
               PendingSaveQaidDocumentType <> documentType OrElse
               Not String.Equals(PendingSaveQaidConnectionString, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) Then
                Return Nothing
            End If

            Return PendingSaveQaidTask
        End SyncLock
    End Function

    ''' <summary>
    ''' Returns "" when printing may proceed. The check is skipped when DocumentWait is 1 or any
    ''' identifier is zero. For lines ma 100/da 0 and ma 0/da 100, QaidBalance is 0 and the entry
    ''' passes; if only the first line had been saved, the balance would be 100 and printing is
    ''' refused.
    ''' </summary>
    Private Function ValidateSavedQaidForPrint(qaidId As Long, fatoraId As Long, documentType As Long, documentWait As Decimal, connectionString As String) As String
        Try
            If documentWait = 1D OrElse qaidId = 0 OrElse fatoraId = 0 OrElse documentType = 0 Then
                Return ""
            End If

            Dim qaidDt = VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection(
                $"SELECT COUNT(*) AS QaidRows,ISNULL(SUM(ISNULL(ma,0)-ISNULL(da,0)),0) AS QaidBalance FROM TblQaid WHERE QaidID={qaidId} AND DocumentID={fatoraId} AND DocumentType={documentType} AND DocumentWait<>1 AND Del<>1",
                InvoiceMinimumRowHeight, connectionString)
            ' No table, no rows or a zero row count means the entry was never fully saved, so a
            ' fixed message stops printing.
            If IsNothing(qaidDt) OrElse qaidDt.Rows.Count = 0 OrElse OBJ.ToDec(qaidDt.Rows(0)("QaidRows")) = 0D Then
                Return "لم يكتمل حفظ قيد الفاتورة، تم إيقاف الطباعة حتى لا يظهر رصيد غير صحيح."
            End If

            If OBJ.ToDec(qaidDt.Rows(0)("QaidBalance")) <> 0D Then
                Return "قيد الفاتورة غير متوازن، تم إيقاف الطباعة حتى تُراجع الفاتورة ويكتمل قيدها."
            End If

            Return ""
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "Invoice.ValidateSavedQaidForPrint")
            Return "تعذر التحقق من الفاتورة قبل الطباعة. أعد فتحها ثم حاول مرة أخرى."
        End Try
    End Function

    ''' <summary>
    ''' The print context counts as current only when the journal context is still current and the
    ''' user, working branch and authorization scope all equal the values captured in the context.
    ''' Any change since capture makes it stale.
    ''' </summary>
    Private Function IsInvoicePrintReadContextCurrent(context As InvoicePrintReadContext) As Boolean
        Return context IsNot Nothing AndAlso
               context.Journal IsNot Nothing AndAlso
               IsFatoraJournalContextCurrent(context.Journal) AndAlso
               context.Actor = CLng(OBJ.ToDec(User)) AndAlso
               context.WorkBranchID = CurrentBranchID AndAlso
               String.Equals(context.ScopeIdentity, VelratoWorkspaceAuthorizationService.CurrentScopeIdentity(), StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' A record context is built from the given row for this invoice. If that fails, the request is
    ''' refused. Otherwise the answer is whether the Print permission for the context's BaseType is
    ''' allowed to execute.
    ''' </summary>
    Private Function IsInvoicePrintHeaderAuthorized(context As InvoicePrintReadContext, row As DataRow) As Boolean
        If Not IsInvoicePrintReadContextCurrent(context) Then
            Return False
        End If

        Dim recordContext As VelratoPermissionContext = Nothing
        If Not SilaInvoicePrintRecordContext.TryCreate(
            row,
            context.Journal.FatoraID,
            context.Journal.DocumentType,
            context.BaseType,
            recordContext) Then
            Return False
        End If

        Return SilaPermissionEvaluator.Evaluate(
            SilaPermissionCatalog.DocumentPermissionKey(context.BaseType, "Print"),
            recordContext,
            False).ExecuteAllowed
    End Function

    Private Function IsSavedInvoicePrintOutputAllowed(
        context As InvoicePrintReadContext,
        Optional verifyPersistedSnapshot As Boolean = False) As Boolean

        If context Is Nothing OrElse context.SavedHeaderRow Is Nothing OrElse
           Not IsInvoicePrintHeaderAuthorized(context, context.SavedHeaderRow) Then
            Return False
        End If

        ' Sale-price visibility captured in the context must still match the current ShowSarPay
        ' permission. If the permission changed after capture, output is refused rather than
        ' printing prices under the old rule.
        If context.SalePricesAllowed <> SilaPermissionEvaluator.CanExecuteLegacyField("ShowSarPay", True) Then
            Return False
        End If

        If Not verifyPersistedSnapshot Then
            Return True
        End If

        ' Reads the header again from the database. There must be exactly one row, it must pass
        ' authorization on its own, and it must match the captured header; otherwise the printout
        ' is out of date.
        Using fresh = VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection(
            SavedInvoiceHeaderSql(context),
            InvoiceMinimumRowHeight, context.Journal.ConnectionString)
            If fresh Is Nothing OrElse fresh.Rows.Count <> 1 OrElse
               Not IsInvoicePrintHeaderAuthorized(context, fresh.Rows(0)) Then
                Return False
            End If

            If Not IsSavedInvoiceHeaderSame(context.SavedHeaderRow, fresh.Rows(0)) Then
                Return False
            End If
        End Using

        ' Currency is checked again after the database read, because the user, branch or scope may
        ' have changed while the query ran.
        Return IsInvoicePrintReadContextCurrent(context)
    End Function

    ''' <summary>
    ''' Numeric columns are compared as decimals read with default 0, and EditDate and EditTime are
    ''' compared with Object.Equals. A column missing from either row is skipped rather than counted
    ''' as a difference.
    ''' </summary>
    Private Function IsSavedInvoiceHeaderSame(expected As DataRow, actual As DataRow) As Boolean
        If expected Is Nothing OrElse actual Is Nothing Then
            Return False
        End If

        For Each columnName In {"FatoraID", "DocumentType", "SaveUser", "__VelratoInvoiceType", "QaidID", "DocumentWait", "Del",
                                "TreeID", "CurrID", "CurrSarf", "StoreID", "BranchID", "CurrFatoraTotal",
                                "CurrFatoraAlkhasm", "CurrFatoraAlsafy"}
            If expected.Table.Columns.Contains(columnName) AndAlso
               actual.Table.Columns.Contains(columnName) AndAlso
               GetPrintDecimal(expected, columnName, 0D) <> GetPrintDecimal(actual, columnName, 0D) Then
                Return False
            End If
        Next

        For Each columnName In {"EditDate", "EditTime"}
            If expected.Table.Columns.Contains(columnName) AndAlso
               actual.Table.Columns.Contains(columnName) AndAlso
               Not Object.Equals(expected(columnName), actual(columnName)) Then
                Return False
            End If
        Next

        Return True
    End Function

    Private Function ApplySavedInvoiceOutputPolicy(report As XtraReport, context As InvoicePrintReadContext) As Boolean
        If report Is Nothing OrElse Not IsSavedInvoicePrintOutputAllowed(context, verifyPersistedSnapshot:=True) Then
            Return False
        End If

        ' The state word is chosen from three flags: the saved Del flag is 1, the form's current
        ' document word equals the fixed word given here, or the saved DocumentWait flag is 1.
        Dim documentStateWord = VelratoDocumentStateMark.SelectWord(
            GetPrintDecimal(context.SavedHeaderRow, "Del", 0D) = 1D,
            VelratoDocumentStateMark.CurrentDocumentWord(Me) = "مقفل",
            GetPrintDecimal(context.SavedHeaderRow, "DocumentWait", 0D) = 1D)
        VelratoDocumentStateMark.ApplyReportWord(report, documentStateWord)

        ' The balance is hidden when it was omitted, is missing, is no longer current, when the
        ' user ticked ChHideTreeMelsavel, or for base types 5 and 17.
        If context.BalanceOmitted OrElse context.BalanceResult Is Nothing OrElse
           Not SilaScopedAccountBalance.IsCurrent(context.BalanceResult) OrElse ChHideTreeMelsavel.Checked OrElse
           context.BaseType = 5 OrElse context.BaseType = 17 Then
            VelratoCustomerPrintFields.HideUnavailableBalance(report)
        ElseIf report.Parameters("LblTreeMelsavel") IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Convert.ToString(report.Parameters("LblTreeMelsavel").Value)) Then
            Dim branchName = SilaScopedAccountBalance.PrintBranchName(context.BalanceResult)
            If branchName <> "" Then
                branchName &= " — "
                If Not Convert.ToString(report.Parameters("LblTreeMelsavel").Value).StartsWith(branchName, StringComparison.Ordinal) Then
                    report.Parameters("LblTreeMelsavel").Value = branchName & Convert.ToString(report.Parameters("LblTreeMelsavel").Value)
                End If
            End If
        End If

        Dim deferredReportSalePrices As Object = Nothing
        ' Sale prices show only when the captured permission allows them, the workflow does not
        ' hide prices for this base type, and this report is not listed in PriceSuppressedOutputs.
        Dim showSarPay = context.SalePricesAllowed AndAlso
                         Not OrderWfPermitPricesHidden(CInt(context.BaseType)) AndAlso
                         Not context.PriceSuppressedOutputs.TryGetValue(report, deferredReportSalePrices)
        ' Purchase prices need sale-price visibility plus the cost-view permission. The inventory
        ' balance permission is checked separately with a default of False.
        Dim showItemPurchasePrices = showSarPay AndAlso SilaInventoryReportQueryPolicy.CanViewCosts()
        SilaInventoryReportQueryPolicy.ProtectInvoiceReport(
            report, showSarPay, showItemPurchasePrices,
            SilaPermissionEvaluator.CanExecute("inventory.balance.access", False))

        ' For base type 14 without purchase-price visibility, the manufacturing header is rebuilt
        ' from the report's first data row with False as the second argument.
        If context.BaseType = 14 AndAlso Not showItemPurchasePrices Then
            Dim table = TryCast(report.DataSource, DataTable)
            If table IsNot Nothing AndAlso table.Rows.Count > 0 Then
                ApplyManufacturingPrintHeader(report, BuildEntajPrintInfo(table.Rows(0), False))
            End If
        End If

        Dim postedNumberOutput As VelratoNumberDisplayHooks.OutputContext = Nothing
        ' The number output registered for this report is bound once and then removed, so a second
        ' pass does not bind it again. FinalAlsafy is dropped from it when sale prices are hidden.
        If context.NumberOutputs.TryGetValue(report, postedNumberOutput) Then
            If Not showSarPay Then
                postedNumberOutput = postedNumberOutput.WithoutParameter("FinalAlsafy")
            End If

            VelratoNumberDisplayHooks.BindOutput(report, postedNumberOutput)
            context.NumberOutputs.Remove(report)
        End If

        VelratoNumberDisplayHooks.PrepareBound(report)
        Return True
    End Function

    ''' <summary>
    ''' Stores the raw FinalAlsafy value, plus FatoraPCs when a quantity is given. Removing the
    ''' entry before Add replaces any earlier registration for this report instead of failing on a
    ''' duplicate key.
    ''' </summary>
    Private Sub RegisterSavedInvoiceNumberOutput(report As XtraReport, context As InvoicePrintReadContext, rawFinal As Decimal,
                                                     Optional rawQuantity As Decimal? = Nothing)
        Dim rawParameters As New Dictionary(Of String, Decimal)(StringComparer.Ordinal) From {
            {"FinalAlsafy", rawFinal}
        }
        If rawQuantity.HasValue Then
            rawParameters.Add("FatoraPCs", rawQuantity.Value)
        End If

        context.NumberOutputs.Remove(report)
        context.NumberOutputs.Add(report, New VelratoNumberDisplayHooks.OutputContext(
            context.NumberFormats, rawParameters, {"FatoraPCs"}))
    End Sub

    ''' <summary>
    ''' The quantity comes from the header's FatoraPCs. Only when that is blank and the rows have a
    ''' FatoraKmia column is it replaced by the row sum, formatted with "n3", and that raw sum is
    ''' also registered.
    ''' </summary>
    Private Sub ApplyGroupedPrintQuantity(report As XtraReport, context As InvoicePrintReadContext,
                                          rows As DataTable)
        Dim quantity = GetPrintText(context.SavedHeaderRow, "FatoraPCs", "").Trim()
        Dim rawQuantity As Decimal? = Nothing
        If quantity = "" AndAlso rows IsNot Nothing AndAlso rows.Rows.Count > 0 AndAlso
           rows.Columns.Contains("FatoraKmia") Then
            rawQuantity = GetPrintRowsSum(rows, "FatoraKmia")
            quantity = CStr(OBJ.ToDec(rawQuantity.Value, "n3"))
        End If

        report.Parameters("FatoraPCs").Value = quantity
        ' The raw final amount is the first row's CurrFatoraAlsafy, or 0 when there are no rows.
        RegisterSavedInvoiceNumberOutput(report, context,
            If(rows IsNot Nothing AndAlso rows.Rows.Count > 0, GetPrintDecimal(rows.Rows(0), "CurrFatoraAlsafy", 0D), 0D),
            rawQuantity)
    End Sub

    ''' <summary>
    ''' Returns the FatoraKmia sum when the first row's FatoraPCs is blank or equals that sum
    ''' formatted with "0.000". For example, a sum of 4 with text "4.000" returns 4, while text "5"
    ''' returns Nothing. With no rows it also returns Nothing.
    ''' </summary>
    Private Function InvoiceQuantityNumberFallback(rows As DataTable) As Decimal?
        If rows Is Nothing OrElse rows.Rows.Count = 0 Then
            Return Nothing
        End If

        Dim quantity = GetPrintRowsSum(rows, "FatoraKmia")
        Dim current = GetPrintText(rows.Rows(0), "FatoraPCs", "")
        If current.Trim() = "" OrElse
           String.Equals(current, CStr(OBJ.ToDec(quantity, "0.000")), StringComparison.Ordinal) Then
            Return quantity
        End If

        Return Nothing
    End Function

End Class
