' Prints a marble work-order sketch for the saved invoice on the form, and decides whether a
' marble line's geometry may be changed. The print path first checks a re-entry flag and print
' permission. It reads a saved snapshot on a background task, checks it against the header held in
' `_invoicePrintReadContext`, then loads branch info and the report layout. After every awaited
' step it calls a guard, and before showing anything it rechecks `_shortcutDocumentVersion`, the
' invoice id, the document type and permission. The geometry check queries a marble unit name only
' for base-grid lines before using the synchronous check.
Option Strict On
Imports System.Globalization
Imports ZaldaTor.Core

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Function PrintMarbleSketchAsync() As Task
        Dim mode As SilaMarblePrintMode = SilaMarblePrintMode.SketchWorkOrder
        ' Returning here happens before the flag is set, so a second click while printing does
        ' nothing and leaves the running print's flag alone.
        If Me._isFatoraPrintRunning OrElse Not CanUseMarblePrint() OrElse Not SilaPermissionEvaluator.CanExecuteDocument(CLng(Me.FormType_Number), "Print", False) Then Return
        ' The flag is set just before `Try`, so `Finally` clears it on every later exit, including
        ' early returns and exceptions.
        Me._isFatoraPrintRunning = True
        ' These tables are declared outside `Try` so that `Finally` can dispose whichever ones
        ' were filled.
        Dim lineTable As DataTable = Nothing
        Dim headerTable As DataTable = Nothing
        Dim companyTable As DataTable = Nothing
        Try
            If Not Await EnsureInvoiceReadyForPrintAsync() OrElse IsFatoraFormUnavailableForPrint() Then
                Return
            End If
            Dim context As InvoicePrintReadContext = Me._invoicePrintReadContext
            If Not IsSavedInvoicePrintOutputAllowed(context, True) Then
                Return
            End If
            ' Context values are copied into locals before any await, so the background lambdas
            ' never read form state; `expectedVersion` is compared again after the awaits.
            Dim connectionString As String = context.Journal.ConnectionString
            Dim actor As Long = context.Actor
            Dim scopeIdentity As String = context.ScopeIdentity
            Dim invoiceId As Long = context.Journal.FatoraID
            Dim documentType As Long = context.Journal.DocumentType
            Dim expectedVersion As Long = Me._shortcutDocumentVersion
            Dim userCaption As String = Convert.ToString(TelvaBexModule.UserCaption)
            Dim dateFormat As Object = TelvaBexModule.SysDateFormat
            ' The guard is called before the snapshot read and again after each await, so each
            ' background step is bracketed by the same company check.
            Dim guard As System.Action = MarbleCompanyGuard(connectionString, actor, scopeIdentity)
            Dim factoryService As New SilaMarbleFactoryService(connectionString, actor, guard)
            guard.Invoke()
            Using snapshot As VelratoMarbleInvoicePrintSnapshot =
                Await Task.Run(Function() factoryService.ReadInvoicePrintSnapshot(invoiceId, documentType, False, False, True))
                guard.Invoke()
                ' Exactly one header row is needed; no rows or duplicate rows end the print with
                ' no message.
                If snapshot.RecordData.Rows.Count <> 1 OrElse
                        Not IsInvoicePrintHeaderAuthorized(context, snapshot.RecordData.Rows(0)) Then
                    Return
                End If
                Dim journalError As String = SavedPrintJournalError(snapshot.RecordData.Rows(0), snapshot.JournalWitness)
                ' A journal mismatch is thrown, so the `Catch` block shows it as a warning instead
                ' of a silent return.
                If journalError <> "" Then Throw New InvalidOperationException(journalError)
                If Not IsSavedInvoiceHeaderSame(context.SavedHeaderRow, snapshot.RecordData.Rows(0)) Then Throw New DBConcurrencyException("تغيرت النسخة المحفوظة أثناء إعداد الطباعة.")
                ' Copies are taken because the snapshot is disposed at `End Using`. The refreshed
                ' saved header becomes the baseline for later comparisons.
                context.SavedHeaderRow = snapshot.RecordData.Copy().Rows(0)
                lineTable = snapshot.Lines.Copy()
                headerTable = snapshot.Header.Copy()
            End Using
            guard.Invoke()
            ' If `BranchID` is missing, 0 is used as the branch id.
            Dim companyId As Decimal = GetPrintDecimal(context.SavedHeaderRow, "BranchID", 0D)
            companyTable = Await Task.Run(Function() VelratoBranchInfoProvider.ReadInfoCaptured(companyId, connectionString))
            guard.Invoke()
            Dim layoutBytes() As Byte = Await FrmReportsDesigner.LoadLayoutXmlBytesReadOnlyCapturedAsync(RptMarbleWorkOrderSketch.LayoutKey(), documentType, connectionString)
            guard.Invoke()

            ' لا تكمل الطباعة إذا تغيرت الفاتورة أثناء الانتظار غير المتزامن.
            If IsFatoraFormUnavailableForPrint() OrElse expectedVersion <> Me._shortcutDocumentVersion OrElse
                invoiceId <> CLng(TelvaBexModule.OBJ.ToDec(Me.FatoraID.Text, Nothing)) OrElse documentType <> CLng(Me.DocumentType_Sheet) Then Return
            ' Permission is checked again after the waits. A loss of permission now throws and is
            ' reported, unlike the silent return at entry.
            If Not SilaPermissionEvaluator.CanExecuteDocument(CLng(Me.FormType_Number), "Print", False) Then Throw New UnauthorizedAccessException("تغيرت صلاحية طباعة الفاتورة.")
            If headerTable Is Nothing OrElse headerTable.Rows.Count <> 1 Then Throw New InvalidOperationException("تعذر قراءة رأس فاتورة الرخام.")
            Dim headerRow As DataRow = headerTable.Rows(0)
            ' The date is formatted with the `SysDateFormat` value captured before the awaits.
            Dim reportHeader As New VelratoMarbleReportHeader() With {
                .InvoiceNumber = GetPrintText(headerRow, "InvoiceNumber", ""),
                .InvoiceDate = GetPrintDateText(headerRow, "InvoiceDate", CStr(dateFormat)),
                .CustomerName = GetPrintText(headerRow, "CustomerName", ""),
                .CurrencyName = GetPrintText(headerRow, "CurrencyName", ""),
                .InvoiceNote = GetPrintText(headerRow, "InvoiceNote", ""),
                .UserName = userCaption
            }
            ' Company branding is optional; with no branch row, the header keeps only the invoice
            ' fields.
            If Not companyTable Is Nothing AndAlso companyTable.Rows.Count > 0 Then
                VelratoMarbleReportBrand.ApplyCompanyInfo(reportHeader, companyTable.Rows(0))
            End If
            Dim numberSnapshot As VelratoNumberFormat.Snapshot = VelratoNumberFormat.Capture(connectionString)
            Using report As New RptMarbleWorkOrderSketch()
                Using frm As New FrmReport()
                    FrmReportsDesigner.ApplyLayoutFromXmlBytes(report, layoutBytes)
                    report.Name = RptMarbleWorkOrderSketch.LayoutKey()
                    report.Bind(lineTable, reportHeader)
                    VelratoNumberDisplayHooks.BindOutput(report, New VelratoNumberDisplayHooks.OutputContext(numberSnapshot, Nothing, Nothing))
                    ' The saved-invoice output policy can veto the report. Returning here still
                    ' runs `Finally` and disposes the report and the viewer form.
                    If Not ApplySavedInvoiceOutputPolicy(report, context) Then Return
                    VelratoNumberDisplayHooks.PrepareBound(report)
                    report.CreateDocument()
                    frm.DocumentTitel = RptMarbleInvoice.ModeCaption(mode) & " رقم "
                    frm.DocumentNo = reportHeader.InvoiceNumber
                    frm.docViewer.DocumentSource = report
                    frm.docViewer.Refresh()
                    ' Output permission is checked once more right before the modal dialog, since
                    ' building the document takes time.
                    If Not IsSavedInvoicePrintOutputAllowed(context, True) Then Return
                    frm.ShowDialog(Me)
                End Using
            End Using
        Catch ex As Exception
            ' No error dialog is shown when the form can no longer display it; the tables are
            ' still disposed.
            If Not IsFatoraFormUnavailableForPrint() Then
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmFatora.PrintMarbleSketchAsync", Me, ex.Message, MessageBoxIcon.Warning, "")
            End If
        Finally
            If Not lineTable Is Nothing Then lineTable.Dispose()
            If Not headerTable Is Nothing Then headerTable.Dispose()
            If Not companyTable Is Nothing Then companyTable.Dispose()
            Me._isFatoraPrintRunning = False
        End Try
    End Function

    ''' <summary>
    ''' Returns False for non-marble lines. A base-grid line whose stored `MarbleUnitName` is empty
    ''' or NULL is also not blocked. Every other marble line gets the answer of
    ''' `BlockMarbleGeometryMutation`. The id is formatted with the invariant culture before it goes
    ''' into the SQL text.
    ''' </summary>
    Private Async Function BlockMarbleGeometryMutationAsync(lineID As Long, useAsyncReader As Boolean) As Task(Of Boolean)
        If Not IsMarbleLine(lineID) Then Return False
        If IsMarbleBaseGridLine(lineID) Then
            Dim unitName As String = Await GetItemEntryValueAsync(useAsyncReader, "SELECT ISNULL(MarbleUnitName,N'') AS U FROM dbo.TblFatoraHaraka WHERE IDNumber=" & lineID.ToString(CultureInfo.InvariantCulture), "U")
            If String.IsNullOrEmpty(unitName) Then Return False
        End If
        Return BlockMarbleGeometryMutation(lineID)
    End Function

End Class
