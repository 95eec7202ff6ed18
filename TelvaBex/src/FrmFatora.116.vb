' Prints a saved invoice as a delivery or receipt voucher through the RptFatora_Gartefen report.
' The mouse-down handler awaits PrintSavedInvoiceGartefenAsync, which checks that the invoice is
' ready and prices may be shown. It then loads the saved print rows, records a print-history entry
' and fills the report parameters from the read context and the info table. Depending on the
' direct-print setting and mouse button, it either prints to the default printer or opens the
' report form. The custom-print button follows the same error handling for its own routine.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.XtraSplashScreen
Imports System.Drawing.Printing
Imports System.Net.Http
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ' الطباعة
    Private Async Sub BtnPrintTaslem_Gartefen_MouseDown(sender As Object, e As MouseEventArgs) Handles BtnPrintTaslem_Gartefen.MouseDown
        ' Exceptions are caught here because an Async Sub has no caller that could observe them;
        ' the base exception's message is shown in a warning box.
        Try
            Await PrintSavedInvoiceGartefenAsync(sender, e)
        Catch ex As Exception
            XtraMessageBox.Show(ex.GetBaseException().Message, "تعذر إعداد النسخة المحفوظة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    Private Async Function PrintSavedInvoiceGartefenAsync(sender As Object, e As MouseEventArgs) As Task
        ' Btn is Nothing when the sender is not a SimpleButton; the title and footer change
        ' further down checks for that.
        Dim Btn As DevExpress.XtraEditors.SimpleButton = TryCast(sender, DevExpress.XtraEditors.SimpleButton)
        ' This re-entrancy guard drops repeated mouse-downs while a print is in progress. Every
        ' Exit Function below still runs the Finally block, so the flag is always cleared.
        If _isFatoraPrintRunning Then Exit Function
        _isFatoraPrintRunning = True
        Try
            If Not Await EnsureInvoiceReadyForPrintAsync() Then Exit Function
            ' The context is taken from the form field only after the readiness check has returned
            ' True, and all later steps read from this local copy.
            Dim readContext As InvoicePrintReadContext = _invoicePrintReadContext
            If Not readContext.SalePricesAllowed Then
                XtraMessageBox.Show("هذا التصميم يتضمن قيمًا مالية. استخدم إذن الصرف أو الاستلام المخصص دون أسعار.", "صلاحيات الطباعة", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Function
            End If

            ' A new PrinterSettings reports the system default printer, and that is where the
            ' direct-print branch sends the report.
            Dim printerSettings As New PrinterSettings()
            Dim PrinterName As String = printerSettings.PrinterName
            Dim Rpt As New RptFatora_Gartefen()


            Dim Condition = ""


            ' For BaseType 10 the query also keeps only rows whose KmiaPay is not zero.
            If readContext.BaseType = 10 Then
                Condition &= " AND b.KmiaPay<>0"
            End If
            Dim printQuery = BuildSpecialTaslemPrintQuery(Condition)
            Dim DtPr As DataTable = Await ReadSavedInvoicePrintRowsAsync(printQuery, readContext)
            ' A missing table or zero rows ends the routine silently, with no message and no
            ' history entry.
            If IsNothing(DtPr) Then Exit Function
            If DtPr.Rows.Count = 0 Then
                Exit Function
            End If


            Dim Rsala As String = ""
            ' The title prefix depends on BaseType: 1, 4, 5, 14 and 17 get the issue-voucher
            ' prefix, 2, 3 and 6 get the receipt prefix, and any other type gets none.
            If (readContext.BaseType = 1 Or readContext.BaseType = 4 Or readContext.BaseType = 5 Or readContext.BaseType = 17 Or readContext.BaseType = 14) Then
                Rsala = "إذن صـرف - "
            ElseIf (readContext.BaseType = 2 Or readContext.BaseType = 3 Or readContext.BaseType = 6) Then
                Rsala = "إذن استلام - "
            End If
            Dim Act As Object

            ' History is recorded only when FatoraID converts to a nonzero number. If recording
            ' fails, printing stops before the report is produced.
            If OBJ.ToDec(readContext.Journal.FatoraID.ToString(Globalization.CultureInfo.InvariantCulture), Nothing) <> 0 Then
                Act = Rsala & "[ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(readContext.Journal.FatoraID.ToString(Globalization.CultureInfo.InvariantCulture), Nothing) & " ]  عند الساعة: " & Now & " "
                If Not AddSavedInvoicePrintHistory(readContext, "طباعة فاتورة", Act) Then Exit Function
            End If


            Rpt.DataSource = DtPr


            Dim FatoraTitel As String = ""
            Dim FatoraSubTitel As String = ""
            Dim Adress As String = ""
            Dim note As String = ""
            Dim ImagePath As String = ""
            Dim InfoTbl As DataTable = GetFatoraInfoTable(readContext)
            ' Only the first row of the info table is used. When it is missing, the titles,
            ' address, note and image stay empty.
            If Not IsNothing(InfoTbl) AndAlso InfoTbl.Rows.Count > 0 Then
                FatoraTitel = InfoTbl.Rows(0)("Titel").ToString()
                FatoraSubTitel = InfoTbl.Rows(0)("SubTitel").ToString()
                Adress = InfoTbl.Rows(0)("Adress").ToString()
                ' A non-empty bottom note from the sheet settings takes precedence over the note
                ' stored in the info table.
                If Sheet_FatoraBottomNote <> "" Then
                    note = Sheet_FatoraBottomNote
                Else
                    note = InfoTbl.Rows(0)("Note").ToString()
                End If

                ImagePath = InfoTbl.Rows(0)("ImagePath").ToString()
            End If

            ' The logo is looked up in the rsc folder under the startup path; with an empty
            ' ImagePath this points at the folder itself.
            Rpt.Logo.ImageUrl = System.Windows.Forms.Application.StartupPath & "\rsc\" & ImagePath

            Dim Mytitel As String = LblTitel.Text
            Rpt.Parameters("DocumentSing").Value = Sheet_DocumentSing
            Rpt.Parameters("FatoraTitel").Value = FatoraTitel
            Rpt.Parameters("FatoraSubTitel").Value = FatoraSubTitel
            Rpt.Parameters("Note").Value = note
            Rpt.Parameters("Adress").Value = Adress
            Rpt.Parameters("ReportTitel").Value = Mytitel
            Rpt.Parameters("UserName").Value = UserCaption
            ' The invoice-type text is filled only for BaseType 1, 2, 3, 4 and 13; for other types
            ' the parameter keeps its previous value.
            If readContext.BaseType = 1 Or readContext.BaseType = 2 Or readContext.BaseType = 3 Or readContext.BaseType = 4 Or readContext.BaseType = 13 Then
                Rpt.Parameters("FatoraType").Value = GetFatoraTypePrintText(Convert.ToInt64(GetPrintDecimal(readContext.SavedHeaderRow, "FatoraType", 0D)))
            End If
            Rpt.Parameters("TreeName").Value = GetPrintText(readContext.SavedHeaderRow, "__SilaPrintTreeName", "")
            Rpt.Parameters("FatoraNote").Value = GetPrintText(readContext.SavedHeaderRow, "FatoraNote", "").Trim


            ApplyGroupedPrintQuantity(Rpt, readContext, DtPr)

            ' With an amount-format override, the total is turned into words through the format
            ' hook. Otherwise the net total is first formatted to three decimals and then
            ' converted back. In both cases only the currency name before the first dash is used,
            ' so "A - B" gives "A".
            Dim numberOverride = readContext.NumberFormats.GetOverride(VelratoNumberKind.Amount)
            If numberOverride.HasValue Then
                Rpt.Parameters("CharTotal").Value = VelratoNumberDisplayHooks.AmountWords(readContext.NumberFormats, GetPrintDecimal(DtPr.Rows(0), "CurrFatoraAlsafy", 0D), GetPrintText(readContext.SavedHeaderRow, "__SilaPrintCurrencyName", "").Split("-"c)(0).Trim(), "جزء", Function(amount, curName, partName) OBJ.NumericStrings(amount, curName, partName))
            Else
                Rpt.Parameters("CharTotal").Value = OBJ.NumericStrings(OBJ.ToDec(GetPrintDecimal(DtPr.Rows(0), "CurrFatoraAlsafy", 0D).ToString("n3"), Nothing), GetPrintText(readContext.SavedHeaderRow, "__SilaPrintCurrencyName", "").Split("-"c)(0).Trim(), "جزء")
            End If
            Dim printSnapshot = BuildFatoraPrintSnapshot(readContext.SavedHeaderRow.Table)
            Rpt.Parameters("TreeInfo").Value = BuildFatoraPrintTreeInfo(printSnapshot, printSnapshot.CurrName, "")

            ' Manufacturing documents (BaseType 14) hide the account-info block and use the
            ' manufacturing header that is read asynchronously.
            If readContext.BaseType = 14 Then
                Rpt.XrHesabInfo.Visible = False
                ApplyManufacturingPrintHeader(Rpt, Await ReadManufacturingPrintInfoAsync(False, Nothing))
            End If


            ' When the sender is this voucher button, the title is replaced by the prefix plus the
            ' form title and the report footer is hidden.
            If Not IsNothing(Btn) AndAlso Btn.Name = BtnPrintTaslem_Gartefen.Name Then
                Rpt.Parameters("ReportTitel").Value = Rsala & LblTitel.Text
                Rpt.ReportFooter.Visible = False
            End If


            ' Paper type 1 switches to landscape A5, fitted to a single page width with 20-unit
            ' side margins.
            If Sheet_PaperType = 1 Then
                Rpt.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A5
                Rpt.Landscape = True
                Rpt.PrintingSystem.Document.AutoFitToPagesWidth = 1
                Rpt.Margins.Right = 20
                Rpt.Margins.Left = 20
            End If
            ' A Nothing mouse argument is treated like a left click, so callers without a mouse
            ' event always get direct printing.
            If Sheet_PrintFatoraDirect = 1 OrElse IsNothing(e) Then

                ' A left click prints straight to the default printer with no status dialog or
                ' margins warning. A right click opens a preview instead. Other buttons do
                ' nothing.
                If IsNothing(e) OrElse e.Button = MouseButtons.Left Then
                    Rpt.PrintingSystem.ShowPrintStatusDialog = False
                    Rpt.PrintingSystem.ShowMarginsWarning = False
                    If Not ApplySavedInvoiceOutputPolicy(Rpt, readContext) Then Exit Function
                    VelratoDocumentStateMark.ApplyToReport(Rpt, Me)
                    Rpt.Print(PrinterName)

                ElseIf e.Button = MouseButtons.Right Then
                    Rpt.DisplayName = LblTitel.Text & " رقـم " & readContext.Journal.FatoraID.ToString(Globalization.CultureInfo.InvariantCulture)
                    FrmReport.DocumentTitel = Rpt.Parameters("ReportTitel").Value & " رقـم "
                    FrmReport.DocumentNo = readContext.Journal.FatoraID.ToString(Globalization.CultureInfo.InvariantCulture)
                    FrmReport.HesabNum = GetPrintDecimal(readContext.SavedHeaderRow, "TreeID", 0D)
                    FrmReport.reciver_number = GetPrintText(readContext.SavedHeaderRow, "PrintMobileNo", "")
                    ' The output policy is applied before the document is built. The second
                    ' permission check, with True, runs just before the dialog opens, so a refusal
                    ' leaves the preview unshown.
                    If Not ApplySavedInvoiceOutputPolicy(Rpt, readContext) Then Exit Function
                    VelratoDocumentStateMark.ApplyToReport(Rpt, Me)
                    Rpt.CreateDocument()
                    FrmReport.docViewer.DocumentSource = Rpt
                    FrmReport.docViewer.Refresh()
                    If Not IsSavedInvoicePrintOutputAllowed(readContext, True) Then Exit Function
                    FrmReport.ShowDialog()
                End If
            Else
                ' When direct printing is off, every click opens the preview form with the same
                ' title, number, account and mobile fields as the right-click branch.
                Rpt.DisplayName = LblTitel.Text & " رقـم " & readContext.Journal.FatoraID.ToString(Globalization.CultureInfo.InvariantCulture)
                FrmReport.DocumentTitel = Rpt.Parameters("ReportTitel").Value & " رقـم "
                FrmReport.DocumentNo = readContext.Journal.FatoraID.ToString(Globalization.CultureInfo.InvariantCulture)
                FrmReport.HesabNum = GetPrintDecimal(readContext.SavedHeaderRow, "TreeID", 0D)
                FrmReport.reciver_number = GetPrintText(readContext.SavedHeaderRow, "PrintMobileNo", "")
                If Not ApplySavedInvoiceOutputPolicy(Rpt, readContext) Then Exit Function
                VelratoDocumentStateMark.ApplyToReport(Rpt, Me)
                Rpt.CreateDocument()
                FrmReport.docViewer.DocumentSource = Rpt
                FrmReport.docViewer.Refresh()

                If Not IsSavedInvoicePrintOutputAllowed(readContext, True) Then Exit Function
                FrmReport.ShowDialog()
            End If
        Finally
            ' The guard is cleared here on every exit path, including exceptions that propagate to
            ' the handler.
            _isFatoraPrintRunning = False
        End Try
    End Function
    ''' <summary>
    ''' The custom layout print is awaited with the same catch-and-warn handling as the voucher
    ''' button.
    ''' </summary>
    Private Async Sub BtnCostumPrint_Click(sender As Object, e As EventArgs) Handles BtnCostumPrint.Click
        Try
            Await PrintSavedInvoiceCustomAsync()
        Catch ex As Exception
            XtraMessageBox.Show(ex.GetBaseException().Message, "تعذر إعداد النسخة المحفوظة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
End Class
