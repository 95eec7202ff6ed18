' Gathers a saved invoice's data for printing and prints the marble technicians' wages sheet from
' it. ReadSavedInvoicePrintBatchAsync puts the caller's queries between a header query and a
' journal query and runs them as one read batch. It rejects the result if the read context is
' stale, the header is unauthorized, the journal reports an error or the header changed since the
' last read, and it refreshes context.SavedHeaderRow on success. ReadSavedInvoicePrintRowsAsync
' builds on that batch, and PrintMarbleWagesAsync runs a similar chain through the marble loader.
' _isFatoraPrintRunning keeps print runs from overlapping.
Imports System.Threading.Tasks
Imports DevExpress.XtraEditors
Imports DevExpress.XtraReports.UI
Imports DevExpress.Data.Filtering

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The batch layout is: table 0 is the header, then one table per caller query, and the last
    ''' table is the journal. For example, one query gives three tables, and the count must match
    ''' sql.Count exactly.
    ''' </summary>
    Private Async Function ReadSavedInvoicePrintBatchAsync(context As InvoicePrintReadContext, ByVal ParamArray queries As String()) As Task(Of DataSet)
        If Not IsInvoicePrintReadContextCurrent(context) Then Return Nothing

        Dim sql As New List(Of String)
        sql.Add(SavedInvoiceHeaderSql(context))
        sql.AddRange(queries)
        sql.Add(SavedInvoiceJournalSql(context))

        Dim ds As DataSet = Await VelratoReadOnlyDataLoader.ExecuteCapturedReadBatchAsync(sql, context.Journal.ConnectionString, Nothing, InvoiceMinimumRowHeight, Threading.CancellationToken.None, True)
        ' The context can go stale while the batch is awaited, so it is checked again here. The
        ' batch is rejected unless every statement returned a table and the header is a single
        ' authorized row. Because the caller only gets Nothing on failure, the DataSet is disposed
        ' here.
        If Not IsInvoicePrintReadContextCurrent(context) OrElse
           ds.Tables.Count <> sql.Count OrElse
           ds.Tables(0).Rows.Count <> 1 OrElse Not IsInvoicePrintHeaderAuthorized(context, ds.Tables(0).Rows(0)) Then
            ds.Dispose()
            Return Nothing
        End If

        ' The journal check compares the header row against the last table, whatever number of
        ' caller queries sit between them.
        Dim journalError As String = SavedPrintJournalError(ds.Tables(0).Rows(0), ds.Tables(ds.Tables.Count - 1))
        If journalError <> "" Then
            ds.Dispose()
            XtraMessageBox.Show(journalError, "تعذر طباعة الفاتورة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return Nothing
        End If

        ' The header is only compared when an earlier snapshot exists, so the first read skips
        ' this check. A changed header throws instead of returning Nothing, so the caller's error
        ' handling reports the concurrency conflict.
        If context.SavedHeaderRow IsNot Nothing AndAlso Not IsSavedInvoiceHeaderSame(context.SavedHeaderRow, ds.Tables(0).Rows(0)) Then
            ds.Dispose()
            Throw New DBConcurrencyException("تغيرت النسخة المحفوظة أثناء إعداد الطباعة. أعد المحاولة.")
        End If
        ' The row is taken from a copied table, so it stays usable after the caller disposes ds.
        context.SavedHeaderRow = ds.Tables(0).Copy.Rows(0)

        Return ds
    End Function

#Region "Marble wages sheet print"

    ' هذا المسار يطبع قائمة الفنيين الخاصة بالرخام فقط.
    Private Async Function PrintMarbleWagesAsync(mode As VelratoMarbleWagesSheetMode) As Task
        ' The flag set below is cleared in Finally, so a second request while one is running
        ' simply returns.
        If _isFatoraPrintRunning OrElse Not CanUseMarblePrint() Then
            Return
        End If
        ' These checks happen before any work starts. They are repeated after the awaits, where a
        ' changed permission throws instead of returning quietly.
        If Not SilaPermissionEvaluator.CanExecuteDocument(CLng(FormType_Number), "Print", False) OrElse
           Not SilaMarbleRuntime.CanViewWages() Then
            Return
        End If

        _isFatoraPrintRunning = True
        ' These tables are declared outside Try so that Finally can dispose whatever was actually
        ' created.
        Dim pNames As DataTable = Nothing
        Dim pCompany As DataTable = Nothing
        Dim header As DataTable = Nothing

        Try
            If Not Await EnsureInvoiceReadyForPrintAsync() Then
                Return
            End If
            If IsFatoraFormUnavailableForPrint() Then
                Return
            End If

            Dim readContext As InvoicePrintReadContext = _invoicePrintReadContext
            If Not IsSavedInvoicePrintOutputAllowed(readContext, True) Then
                Return
            End If

            ' The invoice identity and version are captured before any await. The check after
            ' loading can then tell whether the form has moved to another invoice or version in
            ' the meantime.
            Dim dbName As String = readContext.Journal.ConnectionString
            Dim savedActor As Long = readContext.Actor
            Dim savedScopeIdentity As String = readContext.ScopeIdentity
            Dim savedFatoraId As Long = readContext.Journal.FatoraID
            Dim savedDocumentType As Long = readContext.Journal.DocumentType
            Dim savedVersion As Long = _shortcutDocumentVersion
            Dim reportUserCaption As String = Convert.ToString(UserCaption)
            Dim sysDate As Object = SysDateFormat
            ' companyGuard is invoked after each background step. Anything it raises ends up in
            ' the Catch below, like the other failures.
            Dim companyGuard = MarbleCompanyGuard(dbName, savedActor, savedScopeIdentity)
            Dim marbleLoaderContext As New SilaMarbleFactoryService(dbName, savedActor, companyGuard)

            companyGuard.Invoke()
            ' The wages sheet is read on a thread-pool thread so the form stays responsive.
            Dim pn As VelratoMarbleInvoicePrintSnapshot = Await Task.Run(Function()
                                                                           Return marbleLoaderContext.ReadInvoiceWagesSheet(savedFatoraId, savedDocumentType, Nothing)
                                                                       End Function)
            Using pn
                companyGuard.Invoke()
                ' Unless the snapshot holds exactly one authorized record row, the method returns
                ' without printing or showing an error.
                If pn.RecordData.Rows.Count <> 1 OrElse
                   Not IsInvoicePrintHeaderAuthorized(readContext, pn.RecordData.Rows(0)) Then
                    Return
                End If
                Dim journalError As String = SavedPrintJournalError(pn.RecordData.Rows(0), pn.JournalWitness)
                If journalError <> "" Then
                    Throw New InvalidOperationException(journalError)
                End If
                ' This check throws where ReadSavedInvoicePrintBatchAsync skips when no snapshot
                ' exists; the snapshot is refreshed only when the headers match.
                If Not IsSavedInvoiceHeaderSame(readContext.SavedHeaderRow, pn.RecordData.Rows(0)) Then
                    Throw New DBConcurrencyException("تغيرت النسخة المحفوظة أثناء إعداد الطباعة.")
                End If
                readContext.SavedHeaderRow = pn.RecordData.Copy.Rows(0)
                Dim freezedPrice As Long = Convert.ToInt64(GetPrintDecimal(readContext.SavedHeaderRow, "TreeID", 0D))
                ' The lines and header are copied because the snapshot is disposed at End Using.
                pNames = pn.Lines.Copy()
                header = pn.Header.Copy()
            End Using

            companyGuard.Invoke()

            If pNames.Rows.Count = 0 Then
                XtraMessageBox.Show(Me, "لا توجد مصنعيات في هذه الفاتورة.", RptMarbleWagesSheet.ModeCaption(mode), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            Dim workers As DataTable = VelratoMarbleWagesSheet.Technicians(pNames)
            ' Nothing means the user cancelled. A positive id narrows the sheet to one technician,
            ' and any other value keeps all the lines.
            Dim selectedTechnicianId As Long? = AskWagesTechnician(workers)
            If Not selectedTechnicianId.HasValue Then Return

            Dim technicianCaption As String = "كل الفنيين"

            ' The filtered table replaces pNames, and the old one is disposed first so Finally
            ' disposes only the current table.
            If selectedTechnicianId.Value > 0 Then
                Dim filteredLines As DataTable = VelratoMarbleWagesSheet.ForTechnician(pNames, selectedTechnicianId.Value)
                pNames.Dispose()
                pNames = filteredLines
            End If

            ' The caption names a technician whenever only one can appear on the sheet. For
            ' example, one worker with selection 0 means wanted is that worker's WorkerTreeID, so
            ' the caption becomes their name. Three workers with selection 0 keep the
            ' all-technicians caption.
            If workers.Rows.Count = 1 OrElse selectedTechnicianId.Value > 0 Then
                Dim wanted As Long = If(selectedTechnicianId.Value > 0, selectedTechnicianId.Value, CLng(workers.Rows(0)("WorkerTreeID")))
                For Each workerRow As DataRow In workers.Rows
                    If CLng(workerRow("WorkerTreeID")) = wanted Then
                        technicianCaption = Convert.ToString(workerRow("WorkerName"))
                    End If
                Next
            End If

            Dim branchId As Decimal = GetPrintDecimal(readContext.SavedHeaderRow, "BranchID", 0D)

            pCompany = Await Task.Run(Function()
                                          Return VelratoBranchInfoProvider.ReadInfoCaptured(branchId, dbName)
                                      End Function)

            companyGuard.Invoke()
            Dim reportLayoutBytes As Byte() = Await FrmReportsDesigner.LoadLayoutXmlBytesReadOnlyCapturedAsync(RptMarbleWagesSheet.LayoutKey(mode), savedDocumentType, dbName)
            companyGuard.Invoke()
            ' If the form changed invoice, version or sheet type during the awaits, the print is
            ' dropped silently rather than showing stale data.
            If IsFatoraFormUnavailableForPrint() _
               OrElse savedVersion <> _shortcutDocumentVersion _
               OrElse savedFatoraId <> CLng(OBJ.ToDec(FatoraID.Text, Nothing)) _
               OrElse savedDocumentType <> CLng(DocumentType_Sheet) Then
                Return
            End If
            If Not SilaPermissionEvaluator.CanExecuteDocument(CLng(FormType_Number), "Print", False) Then
                Throw New UnauthorizedAccessException("تغيرت صلاحية طباعة الفاتورة.")
            End If
            Dim canShowWages As Boolean = SilaMarbleRuntime.CanViewWages()
            If Not canShowWages Then
                Throw New UnauthorizedAccessException("تغيرت صلاحية عرض أجور الفنيين.")
            End If
            ' The header is validated only now, after the permission rechecks, because it came
            ' from the snapshot.
            If header Is Nothing OrElse header.Rows.Count <> 1 Then
                Throw New InvalidOperationException("تعذر قراءة رأس فاتورة الرخام.")
            End If

            Dim headerRow As DataRow = header.Rows(0)
            Dim wages As New VelratoMarbleWagesSheetHeader With {
                .InvoiceNumber = GetPrintText(headerRow, "InvoiceNumber", ""),
                .InvoiceDate = GetPrintDateText(headerRow, "InvoiceDate", CStr(sysDate)),
                .CustomerName = GetPrintText(headerRow, "CustomerName", ""),
                .CurrencyName = GetPrintText(headerRow, "CurrencyName", ""),
                .TechnicianCaption = technicianCaption,
                .UserName = reportUserCaption
            }
            If pCompany IsNot Nothing AndAlso pCompany.Rows.Count > 0 Then
                VelratoMarbleReportBrand.ApplyCompanyInfo(wages, pCompany.Rows(0))
            End If

            ' A single number-format snapshot feeds both the amount in words and the report's
            ' bound output, so the two stay consistent.
            Dim wagesNumberSnapshot As VelratoNumberFormat.Snapshot = VelratoNumberFormat.Capture(dbName)
            ' The words are computed from the same sanitized lines the report will display, summed
            ' on the Amount column.
            Dim wagesReportLines As DataTable = RptMarbleWagesSheet.CreateSafeTable(pNames)
            wages.AmountInWords = VelratoNumberDisplayHooks.AmountWords(
                wagesNumberSnapshot,
                SilaMarbleReportProjection.Total(wagesReportLines, "Amount"),
                wages.CurrencyName,
                "جزء",
                Function(amount As Decimal, currency As String, part As String) OBJ.NumericStrings(amount, currency, part))
            Using Rpt As New RptMarbleWagesSheet()
                Using frm3 As New FrmReport()
                    FrmReportsDesigner.ApplyLayoutFromXmlBytes(Rpt, reportLayoutBytes)
                    Rpt.Name = RptMarbleWagesSheet.LayoutKey(mode)
                    Rpt.Bind(pNames, wages, mode, canShowWages)
                    VelratoNumberDisplayHooks.BindOutput(Rpt, New VelratoNumberDisplayHooks.OutputContext(wagesNumberSnapshot, Nothing, Nothing))
                    ' The output policy can veto the print. Returning here still disposes the
                    ' report and form and runs Finally.
                    If Not ApplySavedInvoiceOutputPolicy(Rpt, readContext) Then Return
                    ' CharTotal is set only when the loaded layout defines that parameter.
                    If Rpt.Parameters("CharTotal") IsNot Nothing Then
                        Rpt.Parameters("CharTotal").Value = wages.AmountInWords
                    End If

                    VelratoReportBranding.ApplyFooter(Rpt)
                    VelratoNumberDisplayHooks.PrepareBound(Rpt)
                    Rpt.CreateDocument()
                    frm3.DocumentTitel = RptMarbleWagesSheet.ModeCaption(mode) & " رقم "
                    frm3.DocumentNo = wages.InvoiceNumber
                    frm3.docViewer.DocumentSource = Rpt
                    frm3.docViewer.Refresh()
                    ' This is the last authorization check before the modal viewer opens, after
                    ' the document has already been built.
                    If Not IsSavedInvoicePrintOutputAllowed(readContext, True) Then Return
                    frm3.ShowDialog(Me)
                End Using
            End Using
        Catch ex As Exception
            ' Errors are not shown when the form itself can no longer display them.
            If Not IsFatoraFormUnavailableForPrint() Then
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmFatora.PrintMarbleWagesAsync", Me, ex.Message, MessageBoxIcon.Warning, "")
            End If
        Finally
            If pNames IsNot Nothing Then pNames.Dispose()
            If header IsNot Nothing Then header.Dispose()
            If pCompany IsNot Nothing Then pCompany.Dispose()
            _isFatoraPrintRunning = False
        End Try
    End Function
#End Region

    ''' <summary>
    ''' The single query becomes table 1 of the batch, between the header and journal tables.
    ''' </summary>
    Private Async Function ReadSavedInvoicePrintRowsAsync(ByVal query As String, context As InvoicePrintReadContext) As Task(Of DataTable)
        Using dsResult As DataSet = Await ReadSavedInvoicePrintBatchAsync(context, New String() {query})
            If dsResult Is Nothing Then
                Return Nothing
            End If

            ' The table is copied because dsResult is disposed when the Using block ends.
            Dim result As DataTable = dsResult.Tables(1).Copy()
            ' These columns are added when absent so the loop can fill missing values from the
            ' saved header snapshot.
            If Not result.Columns.Contains("__SilaInvoiceType") Then
                result.Columns.Add("__SilaInvoiceType", GetType(Long))
            End If
            If Not result.Columns.Contains("SaveUser") Then
                result.Columns.Add("SaveUser", GetType(Long))
            End If
            For Each headerRow As DataRow In result.Rows
                ' If the identity columns are missing, or any row belongs to another invoice or
                ' document type, the whole result is rejected. OrElse skips GetPrintDecimal when a
                ' column is absent.
                If Not result.Columns.Contains("FatoraID") OrElse
                   Not result.Columns.Contains("DocumentType") OrElse
                   GetPrintDecimal(headerRow, "FatoraID", 0D) <> context.Journal.FatoraID OrElse
                   GetPrintDecimal(headerRow, "DocumentType", 0D) <> context.Journal.DocumentType Then
                    result.Dispose()
                    Return Nothing
                End If
                ' Null values are taken from context.SavedHeaderRow, which the batch call
                ' refreshed just before.
                If headerRow.IsNull("__SilaInvoiceType") Then
                    headerRow("__SilaInvoiceType") = context.SavedHeaderRow("__SilaInvoiceType")
                End If
                If headerRow.IsNull("SaveUser") Then
                    headerRow("SaveUser") = context.SavedHeaderRow("SaveUser")
                End If
                If Not IsInvoicePrintHeaderAuthorized(context, headerRow) Then
                    result.Dispose()
                    Return Nothing
                End If
            Next

            ' Totals are filled only after every row has passed validation.
            FillMissingPrintTotals(result, context)
            Return result
        End Using
    End Function

End Class
