' Handles the invoice form's printing and its peripheral input. Saved-invoice print contexts gate
' the print paths: cashier tickets and receipts record failures in a shared CashierPrintBatch
' instead of throwing, and ReportCashierPrintOutcome then reports them to FrmApprovalAlert and may
' keep the context for a later receipt retry. A ticket is checked against the saved output policy
' both before and after rendering. A preview checks it after rendering and once more before the
' dialog opens. Other members draw header and footer areas for link printing, open the cash drawer
' through a one-page print job, route keypad and keypress input into the active editor or the
' barcode box, and fill a zero price from the newest matching grid line.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraBars.Helpers
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraPrinting
Imports Newtonsoft.Json
Imports ZaldaTor
Imports System.ComponentModel
Imports DevExpress.XtraCharts.Printing
Imports DevExpress.XtraRichEdit.Commands
Imports DevExpress.Office.History
Imports System.Drawing.Printing
Imports DevExpress.XtraCharts


Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Runs on Shown, so PanelControl1 and LblTitel are already in place when the history panel
    ''' attaches. FatoraID is also passed in the control array given to Attach.
    ''' </summary>
    Private Sub AttachDocumentHistory(sender As Object, e As EventArgs) Handles Me.Shown
        ' Value readers (not fixed snapshots): "show previous"
        ' must follow a save to a NEW document.
        VelratoDocumentHistory.Attach(Me, PanelControl1,
            Function() CLng(DocumentType_Sheet),
            Function() CLng(OBJ.ToDec(FatoraID.Text, Nothing)),
            Function() LblTitel.Text,
            SilaDocumentHistoryStamps.Invoice,
            New Control() {FatoraID})
    End Sub

    ''' <summary>
    ''' One-shot read: the stored failure context is cleared before any test, so a second call
    ''' returns False until ReportCashierPrintOutcome stores a new one. True needs all of these: the
    ''' context is still current, base type 1, a POS or restaurant sheet, and a header that is not a
    ''' waiting draft (DocumentWait 0, which is also the fallback when the value is absent).
    ''' </summary>
    Private Function TakeCashierReceiptFailure() As Boolean
        Dim capture As InvoicePrintReadContext = _cashierReceiptFailureContext
        _cashierReceiptFailureContext = Nothing
        Return capture IsNot Nothing _
            AndAlso IsInvoicePrintReadContextCurrent(capture) _
            AndAlso capture.BaseType = 1 _
            AndAlso (Sheet_Fatora_POS = 1 OrElse Sheet_Fatora_Resturant = 1) _
            AndAlso GetPrintDecimal(capture.SavedHeaderRow, "DocumentWait", 0D) = 0D
    End Function

    ''' <summary>
    ''' Returns False only when ApplySavedInvoiceOutputPolicy refuses the report. When a batch is
    ''' given, an unresolved printer or a print exception is recorded with AddTicketFailure and the
    ''' result is still True, so the caller can go on with the batch. Without a batch, exceptions
    ''' reach the caller.
    ''' </summary>
    Private Function PrintCashierTicket(report As XtraReport,
                                        context As InvoicePrintReadContext,
                                        batch As CashierPrintBatch,
                                        paper As String,
                                        stage As String) As Boolean
        ' Kept before the report's PrinterName may be replaced, so failures are recorded under the
        ' configured name rather than the resolved one.
        Dim printerName As String = report.PrinterName

        Try
            If context IsNot Nothing Then
                If Not ApplySavedInvoiceOutputPolicy(report, context) Then Return False
            End If

            If batch IsNot Nothing Then
                ' A Nothing result means no usable printer. Nothing has printed at this point, so
                ' only a ticket failure is recorded.
                Dim resolvedPrinterName As String = batch.Resolve(printerName, Nothing)
                If resolvedPrinterName Is Nothing Then
                    VelratoFailureDiagnostics.Capture(
                        New InvalidOperationException("الطابعة المحددة غير متاحة."),
                        stage, "", Nothing)
                    batch.AddTicketFailure(paper, printerName)
                    Return True
                End If

                report.PrinterName = resolvedPrinterName
            End If

            VelratoDocumentStateMark.ApplyToReport(report, Me)

            ' The policy is applied again after CreateDocument because the rendered document, not
            ' just the report definition, must still satisfy it before printing.
            report.CreateDocument()
            report.PrintingSystem.ShowMarginsWarning = True
            If context IsNot Nothing AndAlso Not ApplySavedInvoiceOutputPolicy(report, context) Then
                Return False
            End If

            ' The state mark is reapplied after the second policy pass, so the report that
            ' actually prints carries it.
            VelratoDocumentStateMark.ApplyToReport(report, Me)
            report.Print("")
            If batch IsNot Nothing Then
                batch.TicketSucceeded = True
            End If
        Catch ex As Exception When batch IsNot Nothing
            VelratoFailureDiagnostics.Capture(ex, stage, "", Nothing)
            batch.AddTicketFailure(paper, printerName)
        End Try

        Return True
    End Function

    ''' <summary>
    ''' ReceiptAttempted is set first, so the batch shows an attempt even when the printer cannot be
    ''' resolved. The context must not be Nothing, because SavedHeaderRow is read at once. The retry
    ''' offer in the failure message depends on the saved header not being a draft (DocumentWait 0).
    ''' </summary>
    Private Sub PrintCashierReceipt(report As XtraReport, batch As CashierPrintBatch, configured As String, defaultPrinter As String, context As InvoicePrintReadContext)
        batch.ReceiptAttempted = True
        Dim shouldOfferRetry As Boolean =
            GetPrintDecimal(context.SavedHeaderRow, "DocumentWait", 0D) = 0D
        Try
            ' Resolve receives both the configured and the default printer names, and Nothing
            ' means neither can be used.
            Dim target As String = batch.Resolve(configured, defaultPrinter)
            If target Is Nothing Then
                VelratoFailureDiagnostics.Capture(
                    New InvalidOperationException("الطابعة المحددة غير متاحة."),
                    "Invoice.CashierReceipt", "", Nothing)
                batch.ReceiptFailure = VelratoPrinterResolver.CashierUnavailableMessage(configured, shouldOfferRetry)
                Return
            End If

            report.Print(target)
            batch.ReceiptSucceeded = True
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "Invoice.CashierReceipt", "", Nothing)
            ' GetBaseException looks through wrapping exceptions, so an invalid-printer or Win32
            ' cause still gets the printer-unavailable message. Any other error gets the generic
            ' message asking the user to check the printer and press print again.
            If TypeOf ex.GetBaseException() Is System.Drawing.Printing.InvalidPrinterException _
                    OrElse TypeOf ex.GetBaseException() Is System.ComponentModel.Win32Exception Then
                batch.ReceiptFailure = VelratoPrinterResolver.CashierUnavailableMessage(configured, shouldOfferRetry)
            Else
                batch.ReceiptFailure = "لم يُطبع إيصال الكاشير. راجع الطابعة ثم اضغط طباعة لإعادته."
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Only invalid-printer and Win32 errors are caught, and other exceptions propagate. An
    ''' unusable printer is detected before any print attempt, and both paths end in the same
    ''' diagnostics capture and preview offer.
    ''' </summary>
    Private Sub PrintReportGuarded(report As XtraReport, printerName As String, snapshot As FatoraPrintSnapshot, context As InvoicePrintReadContext, stage As String)
        Dim failure As Exception = Nothing
        If Not VelratoPrinterResolver.IsUsable(printerName) Then
            failure = New InvalidOperationException("الطابعة المحددة غير متاحة.")
        Else
            Try
                report.Print(printerName)
            Catch ex As Exception When (TypeOf ex Is System.Drawing.Printing.InvalidPrinterException OrElse TypeOf ex Is System.ComponentModel.Win32Exception)
                failure = ex
            End Try
        End If
        If failure IsNot Nothing Then
            VelratoFailureDiagnostics.Capture(failure, stage, "", Nothing)
            OfferPrintPreviewAfterFailure(report, printerName, snapshot, context)
        End If
    End Sub

    ''' <summary>
    ''' Returns silently if the form can no longer print or the user declines. The document number,
    ''' account and mobile shown in the preview come from the snapshot, while the title comes from
    ''' the live LblTitel.
    ''' </summary>
    Private Sub OfferPrintPreviewAfterFailure(report As XtraReport, printerName As String, snapshot As FatoraPrintSnapshot, context As InvoicePrintReadContext)
        If IsFatoraFormUnavailableForPrint() Then
            Return
        End If
        If XtraMessageBox.Show(VelratoPrinterResolver.PrintFailureMessage(printerName) + vbCrLf + "هل تريد فتح المعاينة لتطبع منها؟", "الطباعة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> Windows.Forms.DialogResult.Yes Then
            Return
        End If
        Try
            report.DisplayName = LblTitel.Text + " رقـم " & snapshot.FatoraID
            FrmReport.DocumentTitel = LblTitel.Text + " رقـم "
            FrmReport.DocumentNo = snapshot.DisplayNo
            FrmReport.HesabNum = snapshot.TreeID
            FrmReport.reciver_number = snapshot.MobileNo
            ' A refusal from the policy ends the preview quietly before anything is rendered.
            If Not ApplySavedInvoiceOutputPolicy(report, context) Then
                Return
            End If
            VelratoDocumentStateMark.ApplyToReport(report, Me)
            report.CreateDocument()
            FrmReport.docViewer.DocumentSource = report
            FrmReport.docViewer.Refresh()
            ' Last read: a preview cannot outlive the policy it displays.
            If Not IsSavedInvoicePrintOutputAllowed(context, True) Then
                Return
            End If
            FrmReport.ShowDialog()
        Catch ex As Exception
            ' Any failure while preparing or showing the preview is only captured, because the
            ' user has already seen the print-failure message.
            VelratoFailureDiagnostics.Capture(ex, "Invoice.PrintPreviewAfterFailure", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' A parameter the report doesn't define is skipped, so the same call can be used on report
    ''' layouts with different parameter sets.
    ''' </summary>
    Private Shared Sub SetReportParameterSafe(report As XtraReport, name As String, value As Object)
        Dim parameter As DevExpress.XtraReports.Parameters.Parameter = report.Parameters(name)
        If parameter IsNot Nothing Then
            parameter.Value = value
        End If
    End Sub

    Private Sub ReportCashierPrintOutcome(batch As CashierPrintBatch, context As InvoicePrintReadContext)
        ' A context that is no longer current is ignored, so results from an old print don't
        ' change the state of the form's present document.
        If batch Is Nothing OrElse context Is Nothing OrElse Not IsInvoicePrintReadContextCurrent(context) Then
            Return
        End If
        Dim savedContext As FatoraJournalContext = context.Journal
        ' The display number is built from the saved DocumentNo, and FatoraID is used when that
        ' text is empty.
        Dim savedDisplayNo As String = VelratoDocumentNumbering.DisplayNumber(GetPrintText(context.SavedHeaderRow, "DocumentNo", ""), savedContext.FatoraID)
        If batch.ReceiptSucceeded Then
            ' The success flag copies _cashierReceiptRetry, so it becomes True only when this
            ' print was itself a retry.
            _cashierReceiptRetrySucceeded = _cashierReceiptRetry
            FrmApprovalAlert.CompleteCashierReceiptRetry(savedContext.FatoraID, savedContext.DocumentType, savedContext.ConnectionString)
        End If
        Dim otherFailure As String = batch.OtherFailure
        If batch.ReceiptFailure <> "" OrElse otherFailure <> "" Then
            ' Only a failure on a first attempt stores the context for TakeCashierReceiptFailure.
            ' A receipt that fails during a retry is reported but is not stored again.
            If batch.ReceiptFailure <> "" AndAlso Not _cashierReceiptRetry Then
                _cashierReceiptFailureContext = context
            End If
            FrmApprovalAlert.ReportCashierPrintFailure(savedContext.FatoraID, savedContext.DocumentType, context.BaseType, savedDisplayNo, LblTitel.Text, savedContext.ConnectionString, batch.ReceiptFailure, otherFailure)
        End If
    End Sub

    ''' <summary>
    ''' Builds the header from the live form controls, not from a saved snapshot. The store line is
    ''' left out for SystemType 1 and 4. Form type 10 shows both the source and destination stores,
    ''' adds cost centres only when FromTreeCostID is non-zero, and adds keepers only when the
    ''' source keeper is not blank.
    ''' </summary>
    Public Sub Link_CreateReportHeaderArea(ByVal sender As Object, ByVal e As CreateAreaEventArgs)
        Dim txt1 As String = ""
        Dim txtStore As String = ""

        If TreeName.Text.TrimEnd <> "" Then
            txt1 = txt1 + vbCrLf + "  اسم الحساب: " + TreeName.Text
        End If

        If ProgDr("SystemType") <> 1 And ProgDr("SystemType") <> 4 Then

            If FormType_Number <> 10 Then
                txtStore = "المخزن: " & StoreName.Text
            Else
                txtStore = "مخزن الإخراج: " & FromStoreName.Text & "   |   مخزن الإدخال: " & ToStoreName.Text

                If OBJ.ToDec(FromTreeCostID.Text, Nothing) <> 0 Then
                    txtStore += vbCrLf & vbCrLf & "مركز تكلفة الإخراج: " & FromTreeCostName.Text & "   |   مركز تكلفة الإدخال: " & ToTreeCostName.Text
                End If

                If FromStoreAmen.Text.Trim <> "" Then
                    txtStore += vbCrLf & vbCrLf & "أمين مخزن الإخراج: " & FromStoreAmen.Text & "   |   أمين مخزن الإدخال: " & ToStoreAmen.Text
                End If

            End If
            txtStore = vbCrLf + txtStore
        End If

        Dim ChDr_Massage_ As String = ""
        If TypeFatora.Text.Trim <> "" Then
            ChDr_Massage_ = "نوع الفاتورة: " + TypeFatora.Text.Trim + " | مجموعة الفاتورة: " + GroupFatora.Text.Trim + " | تصنيف الفاتورة: " + AltasnefFatora.Text.Trim
        End If

        Dim txt2 As String = ""
        If FatoraDetailsNote.Text.Trim <> "" Then
            txt2 = "البيـان: " + FatoraDetailsNote.Text.Trim + " | "
        End If

        ' Resulting layout: the title and FatoraID, then the account line, the store block, a
        ' blank line, and the note followed by the type, group and classification fields.
        txt1 = txt1 + vbCrLf + txtStore + vbCrLf + vbCrLf + txt2 + ChDr_Massage_

        Dim txt As String = LblTitel.Text + " :  " + FatoraID.Text + vbCrLf + txt1

        ' The fourth parameter of the Creating a new rectangle: X(Left) - Y(Top) - WI - HI 
        Dim _NewRect As New System.Drawing.RectangleF(10, 10, 750, 160)

        ' borders on the text:       
        Dim mySides As BorderSide = BorderSide.None
        ' The text is drawn in a fixed 750 by 160 box at (10,10) and right-aligned by
        ' StringAlignment.Far below.
        Dim tx As TextBrick = e.Graph.DrawString(txt, System.Drawing.Color.Black, _NewRect, mySides)
        Dim _Font As New Font("Segoe UI", 11.0F, FontStyle.Bold)
        tx.Font = _Font

        ' Specify the text alignment:
        tx.StringFormat = New BrickStringFormat(StringAlignment.Far)
    End Sub

    Public Sub Link_CreateMarginalFooterArea(ByVal sender As Object, ByVal e As CreateAreaEventArgs)
        ' Get the current date and time

        Dim date1 = Format(Now, "dddd")

        ' Now is read twice, once for the day name and once for the date and time.
        Dim txt As String = " اسم المستخدم: " & UserCaption & "        " & date1 & " - " & Format(Now, "yyyy/MM/dd  HH:mm")

        ' The fourth parameter of the Creating a new rectangle: X(Left) - Y(Top) - WI - HI 
        Dim _NewRect As New System.Drawing.RectangleF(10, 0, e.Graph.ClientPageSize.Width - 20, 20)

        ' BorderSide.None on the text:       
        Dim mySides As BorderSide = BorderSide.None
        Dim tx As TextBrick = e.Graph.DrawString(txt, System.Drawing.Color.Black, _NewRect, mySides)
        Dim _Font As New Font("Segoe UI", 9.0F, FontStyle.Regular)
        tx.Font = _Font

        ' Specify the text alignment:
        tx.StringFormat = New BrickStringFormat(StringAlignment.Near)

        ' Page number (page X of Y):
        Dim pageBrick As New PageInfoBrick()
        ' NumberOfTotal fills both placeholders of the format, for example "صفحة 2 من 5" on page 2
        ' of 5.
        pageBrick.PageInfo = PageInfo.NumberOfTotal
        pageBrick.Format = "صفحة {0} من {1}"
        pageBrick.Font = New Font("Segoe UI", 9)
        pageBrick.ForeColor = Color.Black
        pageBrick.Rect = New RectangleF(10, 0, 125, 20)
        pageBrick.Alignment = BrickAlignment.Near
        e.Graph.DrawBrick(pageBrick)

    End Sub

    ''' <summary>
    ''' Returns the Y position just below the header: a 10-unit top offset, the box, and a 10-unit
    ''' gap. The box is 22 units per line plus 6. For example, title, date, draft mark and totals
    ''' make 4 lines, so the box is 94 and the return value is 114.
    ''' </summary>
    Private Function DrawSavedInvoicePrintHeader(e As CreateAreaEventArgs, context As InvoicePrintReadContext, showHeaderTotals As Boolean) As Single
        Dim headerRow As DataRow = context.SavedHeaderRow
        Dim headerText As String = LblTitel.Text + " — النسخة المحفوظة رقم " + GetPrintText(headerRow, "DocumentNo", context.Journal.FatoraID.ToString())
        headerText = headerText + vbCrLf + GetPrintDateText(headerRow, "DocumentDate", SysDateFormat) + "   |   " + GetPrintText(headerRow, "__VelratoPrintTreeName", "")
        ' The draft mark appears only when DocumentWait is exactly 1.
        If GetPrintDecimal(headerRow, "DocumentWait", 0D) = 1D Then
            headerText += vbCrLf + "مسودة / غير معتمدة"
        End If

        Dim pageWidth, boxHeight As Single
        If showHeaderTotals Then
            Dim currencyName As String = GetPrintText(headerRow, "__VelratoPrintCurrencyName", "")
            ' The system currency name is used only when the saved row has no currency name and
            ' CurrID is 0. A non-zero CurrID with no name prints the totals with no currency text.
            If currencyName = "" AndAlso GetPrintDecimal(headerRow, "CurrID", 0D) = 0D Then
                currencyName = SysCurrName
            End If
            headerText = headerText + vbCrLf + "إجمالي المستند المحفوظ: " + GetPrintDecimal(headerRow, "CurrFatoraTotal", 0D).ToString("n3") + "   |   الخصم: " + GetPrintDecimal(headerRow, "CurrFatoraAlkhasm", 0D).ToString("n3") + "   |   الصافي: " + GetPrintDecimal(headerRow, "CurrFatoraAlsafy", 0D).ToString("n3") + " " + currencyName
        End If

        ' The width has a floor of 200 so the header box never collapses on a very narrow client
        ' page.
        pageWidth = Math.Max(200.0F, e.Graph.ClientPageSize.Width)
        boxHeight = headerText.Split(New String() {vbCrLf}, StringSplitOptions.None).Length * 22 + 6

        Dim headerBrick As TextBrick = e.Graph.DrawString(headerText, Color.Black, New RectangleF(0, 10, pageWidth, boxHeight), BorderSide.None)
        headerBrick.Font = New Font("Segoe UI", 11.0F, FontStyle.Bold)
        ' Right-to-left text flow with Near alignment lets Arabic lines start from the right edge.
        headerBrick.StringFormat = New BrickStringFormat(StringFormatFlags.DirectionRightToLeft, StringAlignment.Near, StringAlignment.Near)
        Return 10.0F + boxHeight + 10.0F
    End Function

    ''' <summary>
    ''' Shared, so it can be called without a form instance. It sends a one-page job to the default
    ''' printer of a new PrintDocument, and any failure is shown in an error dialog rather than
    ''' thrown.
    ''' </summary>
    Public Shared Sub OpenCashDrawer()
        Try
            Dim pd As New Printing.PrintDocument
            AddHandler pd.PrintPage, AddressOf PrintPageHandler
            pd.Print()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر فتح درج النقود. راجع توصيل الجهاز وإعداداته.", ex, "FrmFatora.OpenCashDrawer", Nothing, "", "")
        End Try

    End Sub

    Private Shared Sub PrintPageHandler(ByVal sender As Object, ByVal e As Printing.PrintPageEventArgs)
        ' Draws one fixed line of text at the page origin. HasMorePages is never set, so the job
        ' stays a single page.
        e.Graphics.DrawString("مؤسسة الأفق للبرمجيات", New System.Drawing.Font("Segoe UI", 9), Brushes.Black, 0, 0)
    End Sub

    Private Sub BtnOpenChashDrawer_Click(sender As Object, e As EventArgs) Handles BtnOpenChashDrawer.Click
        OpenCashDrawer()
    End Sub

    Private Sub FrmFatora_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        ' Manufacturing products tab: dedicated grids own barcode / barkod_legacy entry.
        ' Do NOT gate on DataRowCount>0 — first scan must work when grid is empty.
        If ManufacturingBatchProductsTabSelected AndAlso _manufacturingProductsUi.ProductsGridContainsFocus Then
            Return
        End If

        If ItemShortcutPanel IsNot Nothing AndAlso ItemShortcutPanel.Visible AndAlso ItemShortcutPanel.SearchHasFocus Then Return
        ' Live entry works only when the sheet enables it and the skip box is unchecked. The
        ' checks below use non-short-circuit And, so every editor's IsEditorActive is read.
        If ChSkipAddKmia.Checked = False AndAlso Sheet_ChFatoraLiveEnter = 1 Then

            Dim chec1 As Boolean = GridView1.ActiveEditor Is Nothing And ItemBarcode.IsEditorActive = False And DocumentDate.IsEditorActive = False And FatoraNote.IsEditorActive = False And FatoraDetailsNote.IsEditorActive = False And CurrFatoraAlkhasm.IsEditorActive = False And DocumentDateTaslem.IsEditorActive = False
            Dim chec2 As Boolean = ShippingRajaa.IsEditorActive = False And ShippingNote.IsEditorActive = False And ShippingKmia.IsEditorActive = False And ShippingItemDetails.IsEditorActive = False And ShippingCustomerName.IsEditorActive = False And ShippingCustomerMobile.IsEditorActive = False And ShippingAdress.IsEditorActive = False

            If chec1 = True And chec2 = True Then

                Dim ch1 As Char = e.KeyChar
                ' The key is swallowed and the barcode box is reset to just that character with
                ' the caret at the end. A scan or typing started anywhere on the form therefore
                ' begins a fresh barcode.
                e.KeyChar = Nothing
                ItemBarcode.Select()
                ItemBarcode.SelectAll()
                ItemBarcode.Text = ch1
                ItemBarcode.SelectionStart = ItemBarcode.Text.Length
            End If

        End If
    End Sub

    Private Sub Btn_Click(sender As Object, e As EventArgs) Handles BtnComma.Click, Btn0.Click, BtnDel.Click, Btn1.Click, Btn2.Click, Btn3.Click, Btn4.Click, Btn5.Click, Btn6.Click, Btn7.Click, Btn8.Click, Btn9.Click
        Dim Btn_Name As SimpleButton = TryCast(sender, SimpleButton)

        ' Defaults to the barcode box when no editor has been entered yet.
        If IsNothing(FormActiveControl) Then FormActiveControl = ItemBarcode

        If Btn_Name.Name = BtnDel.Name Then
            ' Delete removes the last character. A text of length 1 or 0 becomes empty, so
            ' Substring is never called on an empty string.
            If FormActiveControl.Text.Length > 1 Then
                FormActiveControl.Text = FormActiveControl.Text.Substring(0, FormActiveControl.Text.Length - 1)
            Else
                FormActiveControl.Text = ""
            End If
        ElseIf Btn_Name.Name = BtnComma.Name Then
            ' The comma key adds its caption only when the text doesn't already contain '.'. Digit
            ' keys always append.
            If Not FormActiveControl.Text.Contains(".") Then
                FormActiveControl.Text = FormActiveControl.Text & Btn_Name.Text
            End If
        Else
            FormActiveControl.Text = FormActiveControl.Text & Btn_Name.Text
        End If

    End Sub

    Private Sub BtnClearItemDetails_Click(sender As Object, e As EventArgs) Handles BtnClearItemDetails.Click, BtnClearItemDetails_2.Click

        ' Clears the entry fields when the grid is empty or an item or name has been entered. With
        ' rows present and the entry blank, the button deletes the current line.
        If GridView1.RowCount = 0 Or OBJ.ToDec(ItemID.Text, Nothing) <> 0 Or ItemName.Text.Trim <> "" Then
            ClearItemDetails(False)
        Else
            BtnDeleteItem_Click(Nothing, Nothing)
        End If

    End Sub

    Private Sub ItemBarcode_Enter(sender As Object, e As EventArgs) Handles ItemBarcode.Enter, CurrSar.Enter, CurrFatoraAlkhasm.Enter, Kmia.Enter, FatoraNote.Enter
        FormActiveControl = TryCast(sender, TextEdit)
        If Not IsNothing(FormActiveControl) Then

            ' In restaurant mode, entering one of these editors clears it, so keypad input
            ' replaces the old value instead of being appended to it.
            If Not IsNothing(FormActiveControl) AndAlso Sheet_Fatora_Resturant = 1 Then
                FormActiveControl.Text = ""
            End If

            ' Remembers the active input language when the barcode box is entered under live
            ' entry.
            If FormActiveControl.Name = ItemBarcode.Name And Sheet_ChFatoraLiveEnter = 1 Then UserDefultLanguage = InputLanguage.CurrentInputLanguage.Culture.TwoLetterISOLanguageName

        End If
    End Sub

    ' Last invoice-line price for a product+unit (newest non-zero match; Nothing = none).
    Private Function LastInvoiceLinePriceFor(ByVal itemId As Long, ByVal unitId As Long, Optional ByVal excludeIDNumber As Long = 0) As Decimal?
        ' Scans from the last row to the first, so the newest matching line wins. Zero prices are
        ' skipped, and excludeIDNumber 0 excludes nothing. For example, if the same item and unit
        ' have prices 5 and then 0, the 0 row is passed over and 5 is returned. Any error is
        ' captured and treated as no match.
        If itemId = 0 Then Return Nothing
        Try
            For i As Integer = GridView1.DataRowCount - 1 To 0 Step -1
                If CLng(OBJ.ToDec(GridView1.GetRowCellValue(i, colItemID), Nothing)) = itemId AndAlso
                   CLng(OBJ.ToDec(GridView1.GetRowCellValue(i, colUnitID), Nothing)) = unitId Then
                    If excludeIDNumber = 0 OrElse CLng(OBJ.ToDec(GridView1.GetRowCellValue(i, colIDNumber), Nothing)) <> excludeIDNumber Then
                        Dim pr = CDec(OBJ.ToDec(GridView1.GetRowCellValue(i, colCurrSar), Nothing))
                        If pr <> 0D Then Return pr
                    End If
                End If
            Next
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "FrmFatora.LastInvoiceLinePriceFor", "", Nothing)
        End Try
        Return Nothing
    End Function

    ' If price is 0, fill with last recorded price.
    Private Sub ApplyLastInvoiceLinePriceWhenZero(Optional ByVal lineUnitId As Long = 0)
        ' Works only while the entered price converts to 0. A unit argument of 0 falls back to the
        ' current UnitID, and a match is written back through OBJ.ToDec with the "n6" format.
        If OBJ.ToDec(CurrSar.Text, Nothing) <> 0 Then Return
        If lineUnitId = 0 Then lineUnitId = CLng(OBJ.ToDec(UnitID.Text, Nothing))
        Dim lp = LastInvoiceLinePriceFor(CLng(OBJ.ToDec(ItemID.Text, Nothing)), lineUnitId, 0)
        If lp.HasValue Then CurrSar.Text = OBJ.ToDec(lp.Value, "n6")
    End Sub

End Class
