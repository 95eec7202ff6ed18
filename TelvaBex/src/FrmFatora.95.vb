' Prints a saved marble invoice in one of several modes, and commits or ends a two-trip item
' entry. PrintMarbleAsync checks permissions and a re-entrance flag, then reads a print snapshot
' on a background thread. It confirms the snapshot matches the saved header held by the invoice
' print context, loads branch info and a report layout, and re-checks form state and permissions
' before binding the report and showing it in a modal preview. CommitTwoTripHeaderAsync and
' FinishTwoTripItemEntryAsync share the _twoTripEntry, _twoTripAuthority and
' _twoTripNeedsGridReload fields. Each takes the pending entry into a local and clears the fields,
' reverts an entry that did not commit, and leaves grid reloading to FinishTwoTripItemEntryAsync.
Imports DevExpress.XtraEditors
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraReports.UI
Imports System.Data.SqlClient
Imports Telegram.Bot
Imports Telegram.Bot.Types
Imports Telegram.Bot.Types.Enums
Imports System.Media
Imports Newtonsoft.Json
Imports DevExpress.Spreadsheet.Implementation
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraSpreadsheet.Controls
Imports DevExpress.XtraSpreadsheet.Commands
Imports System.Net.Http
Imports PrivaFen.TelegramBot
Imports Bunifu
Imports DevExpress.XtraEditors.Controls
Imports System.Drawing.Printing
Imports System.Text.RegularExpressions

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Function PrintMarbleAsync(mode As SilaMarblePrintMode) As Task
        ' The flag stops a second print from starting while one runs, and the wages check applies
        ' only to worker-pay mode; every failed gate exits silently with no message.
        If _isFatoraPrintRunning OrElse
           Not CanUseMarblePrint() OrElse
           Not SilaPermissionEvaluator.CanExecuteDocument(FormType_Number, "Print", False) OrElse
           (mode = SilaMarblePrintMode.InternalWorkerPay AndAlso Not SilaMarbleRuntime.CanViewWages()) Then
            Exit Function
        End If

        Dim useCommercial = SilaMarbleRuntime.IsCommercialPrint(mode)
        ' Commercial modes also need permission to see sale prices before anything is read.
        If useCommercial AndAlso Not SilaMarbleRuntime.CanViewSalePrices() Then Exit Function

        ' The flag is set only after the silent exits, and inside the Try every exit, including
        ' Exit Function, passes through Finally, which clears it again.
        _isFatoraPrintRunning = True
        ' These tables are declared outside the Try so that Finally can dispose whichever of them
        ' were filled.
        Dim header As DataTable = Nothing
        Dim lines As DataTable = Nothing
        Dim report As DataTable = Nothing
        Dim profit As VelratoMarbleProfit = Nothing
        Try
            If Not Await EnsureInvoiceReadyForPrintAsync() Then Exit Function

            Dim printJournalStatus As Boolean
            Dim invoicePrintContext As InvoicePrintReadContext
            If IsFatoraFormUnavailableForPrint() Then Exit Function

            invoicePrintContext = _invoicePrintReadContext
            If Not IsSavedInvoicePrintOutputAllowed(invoicePrintContext, True) Then Exit Function

            Dim printConn As String = invoicePrintContext.Journal.ConnectionString
            Dim printActor As Long = invoicePrintContext.Actor
            Dim validatedScopeIdentity As String = invoicePrintContext.ScopeIdentity
            Dim printInvoiceID As Long = invoicePrintContext.Journal.FatoraID
            Dim printDocumentType As Long = invoicePrintContext.Journal.DocumentType
            Dim printFormVersion As Long = _shortcutDocumentVersion
            Dim printBranchID As Decimal
            Dim printCustomerTreeID As Long
            Dim printCustomerMobile As String = ""
            Dim printInvoiceDateFormat As Object = SysDateFormat
            Dim printUser As String = Convert.ToString(UserCaption)
            ' The returned callable goes to the factory service and is also invoked after each
            ' awaited step below, as a checkpoint before the next stage runs.
            Dim completeMarblePrintContext = MarbleCompanyGuard(printConn, printActor, validatedScopeIdentity)
            Dim factoryService = New SilaMarbleFactoryService(printConn, printActor, completeMarblePrintContext)
            completeMarblePrintContext()

            Dim isMarbleDocument As Boolean = mode = SilaMarblePrintMode.OperationTicket OrElse
                                              mode = SilaMarblePrintMode.InternalWorkerPay OrElse
                                              mode = SilaMarblePrintMode.ServicesInvoice
            ' Financial data is requested only in worker-pay mode with both wage and sale-price
            ' rights, and costs also need the cost right; for example, ServicesInvoice gives False
            ' here, so the snapshot is read without profit.
            Dim canPrintFinance As Boolean = mode = SilaMarblePrintMode.InternalWorkerPay AndAlso
                                             SilaMarbleRuntime.CanViewWages() AndAlso
                                             SilaMarbleRuntime.CanViewSalePrices()
            Dim canSeePrintCost As Boolean = canPrintFinance AndAlso SilaInventoryReportQueryPolicy.CanViewCosts()
            ' The snapshot is read on the thread pool and disposed at End Using, so every table
            ' needed later is copied before that point.
            Using snapshot As VelratoMarbleInvoicePrintSnapshot = Await Task.Run(Function()
                                                                                  Return factoryService.ReadInvoicePrintSnapshot(
                                                                                      printInvoiceID,
                                                                                      printDocumentType,
                                                                                      canPrintFinance,
                                                                                      includeCosts:=canSeePrintCost)
                                                                              End Function)

                completeMarblePrintContext()
                ' Profit is kept only when finance was requested and the snapshot actually
                ' returned one; otherwise it stays Nothing.
                printJournalStatus = canPrintFinance AndAlso snapshot.Profit IsNot Nothing
                profit = If(printJournalStatus, snapshot.Profit, Nothing)

                ' Exactly one header row is required, and OrElse short-circuits, so Rows(0) is
                ' never read when the count differs from one.
                If snapshot.RecordData.Rows.Count <> 1 OrElse Not IsInvoicePrintHeaderAuthorized(invoicePrintContext, snapshot.RecordData.Rows(0)) Then Exit Function
                '' الطباعة تُعرض من نسخة مطابقة لنفس صف ترويسة قفل الحفظ.
                Dim printHeaderStatus = SavedPrintJournalError(snapshot.RecordData.Rows(0), snapshot.JournalWitness)
                ' A non-empty status string is treated as an error and thrown, so the Catch block
                ' reports it.
                If printHeaderStatus <> "" Then Throw New InvalidOperationException(printHeaderStatus)
                ' The header captured when the invoice was saved must still equal the freshly read
                ' row; a concurrent change aborts the print as a concurrency failure.
                If Not IsSavedInvoiceHeaderSame(invoicePrintContext.SavedHeaderRow, snapshot.RecordData.Rows(0)) Then
                    Throw New DBConcurrencyException("تغيرت النسخة المحفوظة أثناء إعداد الطباعة.")
                End If

                ' Copy() runs before Rows(0), so the stored row belongs to a table that outlives
                ' the snapshot disposed below.
                invoicePrintContext.SavedHeaderRow = snapshot.RecordData.Copy().Rows(0)
                printCustomerTreeID = Convert.ToInt64(GetPrintDecimal(invoicePrintContext.SavedHeaderRow, "TreeID", 0D))
                lines = snapshot.Lines.Copy()
                header = snapshot.Header.Copy()
            End Using

            completeMarblePrintContext()
            printBranchID = GetPrintDecimal(invoicePrintContext.SavedHeaderRow, "BranchID", 0D)
            report = Await Task.Run(Function() VelratoBranchInfoProvider.ReadInfoCaptured(printBranchID, printConn))

            completeMarblePrintContext()
            ' The layout is chosen by print mode and document type and read with the captured
            ' connection.
            Dim layoutBytes() As Byte = Await FrmReportsDesigner.LoadLayoutXmlBytesReadOnlyCapturedAsync(RptMarbleInvoice.LayoutKey(mode), printDocumentType, printConn)
            completeMarblePrintContext()
            ' After the awaits the form may now show something else; for example, if the user
            ' moved from invoice 41 to 42, the FatoraID text no longer matches and the print ends
            ' without a preview.
            If IsFatoraFormUnavailableForPrint() OrElse printFormVersion <> _shortcutDocumentVersion OrElse printInvoiceID <> CLng(OBJ.ToDec(FatoraID.Text, Nothing)) OrElse printDocumentType <> CLng(DocumentType_Sheet) Then
                Exit Function
            End If

            '' رخصة الطباعة تُسحب من المشهد الرسمي الحي حتى لا يبقى مخوّلًا رغم تغيير الوصول.
            If Not SilaPermissionEvaluator.CanExecuteDocument(FormType_Number, "Print", False) Then
                Throw New UnauthorizedAccessException("تغيرت صلاحية طباعة الفاتورة.")
            End If
            ' Wage rights are read live again, so a right removed during the reads stops
            ' worker-pay printing with an error.
            Dim canSeeWages = SilaMarbleRuntime.CanViewWages()
            If mode = SilaMarblePrintMode.InternalWorkerPay AndAlso Not canSeeWages Then Throw New UnauthorizedAccessException("تغيرت صلاحية عرض أجور الفنيين.")

            ' The copied header must still hold exactly one row; otherwise the failure is thrown
            ' and reported through Catch.
            If header Is Nothing OrElse header.Rows.Count <> 1 Then
                Throw New InvalidOperationException("تعذر قراءة رأس فاتورة الرخام.")
            End If
            Dim headerRow = header.Rows(0)

            Dim reportHeader As New VelratoMarbleReportHeader With {
                .InvoiceNumber = GetPrintText(headerRow, "InvoiceNumber", ""),
                .InvoiceDate = GetPrintDateText(headerRow, "InvoiceDate", CStr(printInvoiceDateFormat)),
                .CustomerName = GetPrintText(headerRow, "CustomerName", ""),
                .CurrencyName = GetPrintText(headerRow, "CurrencyName", ""),
                .InvoiceNote = GetPrintText(headerRow, "InvoiceNote", ""),
                .UserName = printUser
            }
            If report IsNot Nothing AndAlso report.Rows.Count > 0 Then VelratoMarbleReportBrand.ApplyCompanyInfo(reportHeader, report.Rows(0))
            If Sheet_FatoraBottomNote <> "" Then reportHeader.BottomNote = Sheet_FatoraBottomNote
            ' The QR text is the document type and invoice ID joined by a dash in invariant
            ' culture; for example, type 3 and invoice 1250 give "3-1250".
            reportHeader.QrText = printDocumentType.ToString(System.Globalization.CultureInfo.InvariantCulture) & "-" &
                                  printInvoiceID.ToString(System.Globalization.CultureInfo.InvariantCulture)
            ' The number format is captured once, so the amount in words and the bound report
            ' output use the same settings.
            Dim numberFormatSnapshot = VelratoNumberFormat.Capture(printConn)
            Dim printData As DataTable
            ' Only commercial modes get an amount in words; the projected table serves only to
            ' total NetAmount, and the report itself binds the copied lines.
            If useCommercial Then
                printData = SilaMarbleReportProjection.CreateSafeTable(lines, mode, canSeeWages)
                reportHeader.AmountInWords = VelratoNumberDisplayHooks.AmountWords(
                    numberFormatSnapshot,
                    SilaMarbleReportProjection.Total(printData, "NetAmount"),
                    reportHeader.CurrencyName,
                    "جزء",
                    Function(amount As Decimal, currency As String, part As String) TelvaBexModule.OBJ.NumericStrings(amount, currency, part))
            End If
            ' Values from the header table are preferred when its columns exist; otherwise the
            ' saved TreeID is used and the mobile falls back to an empty string.
            Dim customerTreeSource = If(header.Columns.Contains("CustomerTreeID"), Convert.ToInt64(GetPrintDecimal(headerRow, "CustomerTreeID", 0D)), printCustomerTreeID)
            Dim customerMobileSource = If(header.Columns.Contains("CustomerMobileNo"), GetPrintText(headerRow, "CustomerMobileNo", ""), printCustomerMobile)
            ' Sale-price rights are checked once more just before the report is built.
            If useCommercial AndAlso Not SilaMarbleRuntime.CanViewSalePrices() Then
                Throw New UnauthorizedAccessException("تغيرت صلاحية عرض أسعار الفاتورة.")
            End If

            ' Both the report and the preview form are disposed when the dialog closes or on any
            ' early exit.
            Using rpt As New RptMarbleInvoice(), Frm As New FrmReport()
                FrmReportsDesigner.ApplyLayoutFromXmlBytes(rpt, layoutBytes)
                rpt.Name = RptMarbleInvoice.LayoutKey(mode)
                ' Profit is dropped if either wage or sale-price rights have since been lost, and
                ' it is passed to Bind only in worker-pay mode.
                If profit IsNot Nothing AndAlso (Not canSeeWages OrElse Not SilaMarbleRuntime.CanViewSalePrices()) Then profit = Nothing
                rpt.Bind(lines, reportHeader, mode, canSeeWages, If(mode = SilaMarblePrintMode.InternalWorkerPay, profit, Nothing))
                '' ملاحظة المنطق: يثبت الأرقام التي ظهر تقرير الرخام بها قبل التعاقب.
                VelratoNumberDisplayHooks.BindOutput(rpt,
                    New VelratoNumberDisplayHooks.OutputContext(numberFormatSnapshot, Nothing, Nothing))
                ' The saved-output policy can veto the report; exiting here still disposes the
                ' report and form and runs Finally.
                If Not ApplySavedInvoiceOutputPolicy(rpt, invoicePrintContext) Then Exit Function
                VelratoNumberDisplayHooks.PrepareBound(rpt)
                rpt.CreateDocument()
                Frm.DocumentTitel = RptMarbleInvoice.ModeCaption(mode) & " رقم "
                Frm.DocumentNo = reportHeader.InvoiceNumber
                ' The customer account and mobile go to the preview form only for modes other than
                ' internal worker pay.
                If mode <> SilaMarblePrintMode.InternalWorkerPay Then
                    Frm.HesabNum = customerTreeSource.ToString(System.Globalization.CultureInfo.InvariantCulture)
                    Frm.reciver_number = customerMobileSource
                End If
                Frm.docViewer.DocumentSource = rpt
                Frm.docViewer.Refresh()
                ' Output permission is checked one last time just before the modal preview opens.
                If Not IsSavedInvoicePrintOutputAllowed(invoicePrintContext, True) Then Exit Function
                Frm.ShowDialog(Me)
            End Using
        Catch ex As Exception
            ' A failure is shown only while the form can still display it.
            If Not IsFatoraFormUnavailableForPrint() Then
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmFatora.PrintMarbleAsync", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            End If
        Finally
            ' The copied tables are disposed and the re-entrance flag cleared on every path,
            ' whether the print succeeded, exited early or failed.
            If lines IsNot Nothing Then lines.Dispose()
            If header IsNot Nothing Then header.Dispose()
            If report IsNot Nothing Then report.Dispose()
            _isFatoraPrintRunning = False
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty string on success or the exception message on failure. The entry and
    ''' authority move into locals and the fields are cleared first, so a later
    ''' FinishTwoTripItemEntryAsync finds no pending entry.
    ''' </summary>
    Private Async Function CommitTwoTripHeaderAsync(container As Control) As Task(Of String)
        Dim activeEntry = _twoTripEntry
        Dim entryAuthority = _twoTripAuthority
        Dim entryUserNo = _twoTripUserNo
        _twoTripEntry = Nothing
        _twoTripAuthority = Nothing
        MarkInvoiceEntryGap("before-journal-context")
        Dim journalContext As FatoraJournalContext = CaptureFatoraJournalContext()
        MarkInvoiceEntryGap("journal-context")
        Dim failureMessage As String = Nothing
        ' The zero-price flag is read and reset at once, so its warning is traced at most once per
        ' entry.
        Dim zeroPriceMismatch As Boolean = _twoTripZeroPriceMismatch
        _twoTripZeroPriceMismatch = False
        Try
            Dim headerValues = OBJ.CaptureInvoiceHeaderValues(container, GetInvoiceOriginalHeader())
            MarkInvoiceEntryGap("header-values")
            ' Header validation runs on the thread pool inside the entry's own connection and
            ' transaction, before anything is committed.
            Await Task.Run(Sub() entryAuthority.ValidateHeaderWriteFromBatch(activeEntry.CurrentHeader, headerValues, entryUserNo, activeEntry.ValidationTables, activeEntry.Connection, activeEntry.Transaction))
            EnsureInvoiceEntryCompanyCurrent()
            MarkInvoiceEntryGap("header-validation")
            ' The write count grows before the commit is tried, so a failed commit is counted too.
            _invoiceEntryWriteCount += 1
            Dim tripTimer As Stopwatch = Stopwatch.StartNew()
            Dim savedHeader As DataRow = Await OBJ.CommitInvoiceLineEntryAsync(activeEntry, headerValues)
            ' The shortcut entry is marked committed only when the entry itself reports Committed.
            If _cashierShortcutEntryActive AndAlso activeEntry.Committed Then
                _cashierShortcutEntryCommitted = True
            End If
            tripTimer.Stop()
            TraceInvoiceEntryPhase("tripB", tripTimer, "completed")
            MarkInvoiceEntryGap("tripB-complete")
            EnsureInvoiceEntryCompanyCurrent()
            RememberInvoiceOriginalHeader(savedHeader, journalContext)
            If zeroPriceMismatch Then
                SilaWorkspacePerformanceTrace.Write("SILA_ENTRY_ZERO_PRICE", "FrmFatora", "operation=" & If(_invoiceEntryTraceID, "standalone") & ";stage=committed;severity=warning")
            End If
        Catch ex As Exception
            MarkInvoiceEntryGap("header-failed")
            ' A commit that was sent but not confirmed leaves the saved state unknown, so the
            ' entry is flagged to be reopened.
            If activeEntry.CommitSent AndAlso Not activeEntry.Committed Then
                _invoiceEntryRequiresReopen = True
            End If
            ' Any failure requests a grid reload, which FinishTwoTripItemEntryAsync later
            ' performs.
            _twoTripNeedsGridReload = True
            failureMessage = ex.Message
        Finally
            _entryGapOperation = Nothing
        End Try
        ' This runs after the Try, so an entry is reverted in the background both on failure and
        ' when the commit returned without committing.
        If Not activeEntry.Committed Then
            Await Task.Run(Sub() activeEntry.RevertUnsaved())
        End If
        Return If(failureMessage, "")
    End Function

    ''' <summary>
    ''' Ends the active two-trip item entry: an uncommitted entry is reverted in the
    ''' background, then the grid is reloaded from the database.
    ''' </summary>
    Private Async Function FinishTwoTripItemEntryAsync() As Task
        ' The pending entry is taken and the fields cleared, the same hand-off that
        ' CommitTwoTripHeaderAsync uses.
        Dim activeEntry = _twoTripEntry
        _twoTripEntry = Nothing
        _twoTripAuthority = Nothing
        If activeEntry IsNot Nothing Then
            If Not activeEntry.Committed Then
                Await Task.Run(Sub() activeEntry.RevertUnsaved())
            End If
            ' Once an entry existed, committed or reverted, the grid shown no longer reflects the
            ' database, so a reload is requested.
            _twoTripNeedsGridReload = True
        End If
        ' The flag may also have been set by a failed commit; it is cleared before the reload, and
        ' the reload is skipped when the entry was abandoned.
        If _twoTripNeedsGridReload Then
            _twoTripNeedsGridReload = False
            If Not EntryAbandoned() Then FillGrid("", -1, False, FatoraGridRefreshMode.Full)
        End If
    End Function
End Class
