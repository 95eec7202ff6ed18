' Prints the saved manufacturing invoice, or a receipt and issue note, for the document shown on
' the form, and opens item shortcut dialogs from the manufacturing screen. Printing captures the
' form's print read context once and loads the header, product, expense and raw-material tables
' asynchronously. It stops unless the loaded header is one authorized row, and it throws if that
' row no longer matches the saved header held by the context. Report parameters are first filled
' with "n3" text and then passed through the number-format layer. A print history entry and the
' output policy must succeed before the report is printed directly or shown in the viewer.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.Script.Serialization
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraScheduler
Imports DevExpress.XtraScheduler.Drawing
Imports DevExpress.XtraScheduler.Services
Imports Newtonsoft.Json
Imports BotMessenger = CalbeRo.Messenger
Imports Telegram.Bot
Imports Telegram.Bot.Args
Imports Telegram.Bot.Advanced
Imports Telegram.Bot.Types
Partial Public Class FrmFatora


    ''' <summary>
    ''' Returns True only once the report has been sent to the printer or its viewer dialog has been
    ''' shown; every guard failure returns False. A null e means a call without a mouse click, and
    ''' a5 switches the paper to A5.
    ''' </summary>
    Private Async Function PrintManufacturingDocumentAsync(e As MouseEventArgs, receiptNote As Boolean, a5 As Boolean) As Task(Of Boolean)
        Dim receiptId As Long = OBJ.ToDec(FatoraID.Text)
        Dim documentType As Long = DocumentType_Sheet
        If receiptId <= 0 Then
            Return False
        End If
        ' The context is read into a local once, so every check after the await uses the same
        ' snapshot the data was loaded for.
        Dim readContext = Me._invoicePrintReadContext
        If Not Me.IsInvoicePrintReadContextCurrent(readContext) Then
            Return False
        End If

        Dim printData As VelratoManufacturingPrintData
        Try
            ' The tables are loaded through the context's journal connection string, so they come
            ' from the same database the context was built against.
            printData = Await VelratoManufacturingPrintData.LoadAsync(receiptId, documentType, readContext.Journal.ConnectionString)

        Catch ex As Exception
            XtraMessageBox.Show(Me, ex.GetBaseException.Message, "طباعة فاتورة التصنيع", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
        ' The form is checked again after the await because it may have become unusable while the
        ' load was running.
        If (IsFatoraFormUnavailableForPrint()) Then Return False
        If printData.Header Is Nothing OrElse printData.Header.Rows.Count = 0 Then Return False

        Dim dr As DataRow = printData.Header.Rows(0)
        ' More than one header row is treated as ambiguous, and printing is abandoned.
        If printData.Header.Rows.Count <> 1 OrElse Not IsInvoicePrintHeaderAuthorized(readContext, dr) Then Return False

        ' An empty string means the saved journal check passed.
        Dim printJournalError As String = SavedPrintJournalError(dr, printData.JournalWitness)
        If printJournalError <> "" Then
            XtraMessageBox.Show(printJournalError, "تعذر طباعة فاتورة التصنيع", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        ' A changed saved header throws instead of returning False, so the concurrency exception
        ' leaves this async function to its caller.
        If Not IsSavedInvoiceHeaderSame(readContext.SavedHeaderRow, printData.Header.Rows(0)) Then
            Throw New DBConcurrencyException("تغيرت النسخة المحفوظة أثناء إعداد الطباعة.")
        End If
        ' The stored row is taken from a copy of the table, so it is not tied to the table the
        ' report is bound to.
        readContext.SavedHeaderRow = printData.Header.Copy().Rows(0)

        Dim Report As New RptManufacturingInvoice

        Report.DataSource = printData.Header
        Report.DetailReportProducts.DataSource = printData.Products
        Report.DetailReportExpenses.DataSource = printData.Expenses
        Report.DetailReportRaw.DataSource = printData.Raw

        ' The expenses band is hidden when there are no expense rows.
        Report.DetailReportExpenses.Visible = printData.Expenses.Rows.Count > 0

        Dim fatoraInfoTable = GetFatoraInfoTable(readContext)
        If fatoraInfoTable IsNot Nothing AndAlso fatoraInfoTable.Rows.Count > 0 Then
            Dim fatoraInfoRow As DataRow = fatoraInfoTable.Rows(0)
            Report.Parameters.Item("FatoraTitel").Value = fatoraInfoRow.Item("Titel").ToString()
            Report.Parameters.Item("FatoraSubTitel").Value = fatoraInfoRow.Item("SubTitel").ToString()
            Report.Parameters.Item("Adress").Value = fatoraInfoRow.Item("Adress").ToString()
            Report.Parameters.Item("FatoraTitel_2").Value = fatoraInfoRow.Item("Titel_2").ToString()
            Report.Parameters.Item("FatoraSubTitel_2").Value = fatoraInfoRow.Item("SubTitel_2").ToString()
            Report.Parameters.Item("Adress_2").Value = fatoraInfoRow.Item("Adress_2").ToString()
            ' A non-empty sheet bottom note takes priority over the Note column.
            Report.Parameters.Item("Note").Value = If(Sheet_FatoraBottomNote <> "", Sheet_FatoraBottomNote, fatoraInfoRow.Item("Note").ToString())
            Report.Logo.ImageUrl = Application.StartupPath & "\rsc\" & fatoraInfoRow.Item("ImagePath").ToString()

            ' A LogoSetting of 1 aligns the logo right and 2 aligns it left; any other value
            ' centres it.
            Select Case CInt(OBJ.ToDec(fatoraInfoRow.Item("LogoSetting")))
                Case 1 : Report.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleRight
                Case 2 : Report.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleLeft
                Case Else : Report.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleCenter
            End Select
        End If

        ' These product totals are used three times: for the first "n3" text, again for the
        ' formatted overrides, and for the amount in words.
        Dim productsMaterialsTotal = VelratoManufacturingPrintData.SumColumn(printData.Products, "MaterialCost")
        Dim productsExpensesTotal = VelratoManufacturingPrintData.SumColumn(printData.Products, "ExpenseAllocated")
        Dim productsGrandTotal = VelratoManufacturingPrintData.SumColumn(printData.Products, "TotalCost")
        Dim currencyLabel = Convert.ToString(dr("CurrName"))
        Dim grossTotal = Convert.ToDecimal(dr("CurrFatoraTotal"))
        Dim discountTotal = Convert.ToDecimal(dr("CurrFatoraAlkhasm"))
        Dim netPayable = Convert.ToDecimal(dr("CurrFatoraAlsafy"))

        ' A receipt note keeps the form title but adds a prefix to it.
        Report.Parameters.Item("ReportTitel").Value = If(receiptNote, "إذن صرف واستلام - " & LblTitel.Text, LblTitel.Text)
        Report.Parameters.Item("UserName").Value = UserCaption
        Report.Parameters.Item("ProductsCaptionNote").Value = If(String.IsNullOrWhiteSpace(SysCurrName), "", " (بالعملة الأساسية: " & SysCurrName & ")")
        ' The first values are current-culture "n3" text, for example 1234.5 becomes "1,234.500"
        ' in an English culture.
        Report.Parameters.Item("ProductsMaterialsTotal").Value = productsMaterialsTotal.ToString("n3")
        Report.Parameters.Item("ProductsExpensesTotal").Value = productsExpensesTotal.ToString("n3")
        Report.Parameters.Item("ProductsGrandTotal").Value = productsGrandTotal.ToString("n3")
        Report.Parameters.Item("ExpensesTotal").Value = VelratoManufacturingPrintData.SumColumn(printData.Expenses, "Amount").ToString("n3")

        Report.Parameters.Item("RawNet").Value = netPayable.ToString("n3") & " " & currencyLabel
        ' The note appears only when there is a discount. For example, a total of 100 and a
        ' discount of 10 give " (الإجمالي 100.000 - الخصم 10.000)".
        Report.Parameters.Item("RawDiscountNote").Value = If(discountTotal <> 0,
            " (الإجمالي " & grossTotal.ToString("n3") & " - الخصم " & discountTotal.ToString("n3") & ")",
            "")
        ' The amount in words is built from the products' grand total in the system currency, not
        ' from the net payable.
        Report.Parameters.Item("CharTotal").Value = OBJ.NumericStrings(productsGrandTotal, SysCurrName, "جزء")
        ' Receipt notes, and users who may not see batch costs, get a report without prices, and
        ' the unit-cost number alias is suppressed in the products table.
        If receiptNote OrElse Not ManufacturingBatchCanSeeCosts() Then
            Report.HidePrices()
            VelratoNumberOutputOnly.SuppressAliases(printData.Products, {"__Number_UnitCost"})
        End If
        If a5 Then Report.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A5

        ' The number format is captured from the journal's database. Each Text call receives the
        ' raw amount together with the "n3" text already stored in the parameter.
        Dim printNumberFormat = VelratoNumberFormat.Capture(readContext.Journal.ConnectionString)
        Report.Parameters.Item("ProductsMaterialsTotal").Value = VelratoNumberOutputOnly.Text(
            printNumberFormat, VelratoNumberKind.Amount, productsMaterialsTotal, Report.Parameters.Item("ProductsMaterialsTotal").Value)
        Report.Parameters.Item("ProductsExpensesTotal").Value = VelratoNumberOutputOnly.Text(
            printNumberFormat, VelratoNumberKind.Amount, productsExpensesTotal, Report.Parameters.Item("ProductsExpensesTotal").Value)
        Report.Parameters.Item("ProductsGrandTotal").Value = VelratoNumberOutputOnly.Text(
            printNumberFormat, VelratoNumberKind.Amount, productsGrandTotal, Report.Parameters.Item("ProductsGrandTotal").Value)
        Dim expensesTotal = VelratoManufacturingPrintData.SumColumn(printData.Expenses, "Amount")
        Report.Parameters.Item("ExpensesTotal").Value = VelratoNumberOutputOnly.Text(
            printNumberFormat, VelratoNumberKind.Amount, expensesTotal, Report.Parameters.Item("ExpensesTotal").Value)
        ' The net, discount note and words are rebuilt only when an Amount override exists;
        ' otherwise the "n3" versions set above stay in place.
        If printNumberFormat.GetOverride(VelratoNumberKind.Amount).HasValue Then
            Report.Parameters.Item("RawNet").Value = VelratoNumberOutputOnly.Text(printNumberFormat, VelratoNumberKind.Amount, netPayable, "") & " " & currencyLabel
            If discountTotal <> 0 Then
                Report.Parameters.Item("RawDiscountNote").Value = " (الإجمالي " & VelratoNumberOutputOnly.Text(printNumberFormat, VelratoNumberKind.Amount, grossTotal, "") & " - الخصم " & VelratoNumberOutputOnly.Text(printNumberFormat, VelratoNumberKind.Amount, discountTotal, "") & ")"
            End If
            Report.Parameters.Item("CharTotal").Value =
                VelratoNumberDisplayHooks.AmountWords(printNumberFormat, productsGrandTotal,
                    SysCurrName, "جزء", Function(v, c, p) OBJ.NumericStrings(v, c, p))
        End If
        ' The output hooks are bound here, and PrepareBound runs just before the document is
        ' created.
        VelratoNumberDisplayHooks.BindOutput(Report, New VelratoNumberDisplayHooks.OutputContext(printNumberFormat, Nothing, Nothing))

        ' The history entry is written before any output, and a failure to write it cancels
        ' printing.
        If Not AddSavedInvoicePrintHistory(readContext, "طباعة فاتورة", "طباعة " & If(receiptNote, "إذن صرف واستلام ", "") & "[ " & LblTitel.Text & " ] رقم: [ " & receiptId & " ]  عند الساعة: " & Now & " ") Then
            Return False
        End If
        ' The output policy is applied before the document is built and again just before a direct
        ' print.
        If Not ApplySavedInvoiceOutputPolicy(Report, readContext) Then Return False
        VelratoNumberDisplayHooks.PrepareBound(Report)
        Report.CreateDocument()
        Report.PrintingSystem.Document.AutoFitToPagesWidth = 1
        ' Printing goes direct when the sheet setting is 1, or when there is no click and the
        ' document is not a receipt note, and a click must also be with the left button. For
        ' example, a setting of 1 with a right click gives False, so the viewer opens.
        Dim useDirectPrint = (Sheet_PrintFatoraDirect = 1 OrElse (e Is Nothing AndAlso Not receiptNote)) AndAlso (e Is Nothing OrElse e.Button = MouseButtons.Left)
        If useDirectPrint Then
            Report.PrintingSystem.ShowPrintStatusDialog = False
            Report.PrintingSystem.ShowMarginsWarning = False
            If Not ApplySavedInvoiceOutputPolicy(Report, readContext) Then Return False
            ' A new PrinterSettings supplies the default printer's name.
            Report.Print(New Printing.PrinterSettings().PrinterName)
        Else
            ' The display name uses DocumentNo, while the viewer's DocumentNo is set from
            ' FatoraID.
            Report.DisplayName = Report.Parameters.Item("ReportTitel").Value.ToString() + " رقـم " + Convert.ToString(dr("DocumentNo"))
            FrmReport.DocumentTitel = Report.Parameters.Item("ReportTitel").Value.ToString() + " رقـم "
            FrmReport.DocumentNo = Convert.ToString(dr("FatoraID"))
            FrmReport.HesabNum = ""
            FrmReport.reciver_number = ""
            FrmReport.docViewer.DocumentSource = Report
            FrmReport.docViewer.Refresh()
            ' Output permission is checked last, after the viewer has been loaded but before it is
            ' shown.
            If Not IsSavedInvoicePrintOutputAllowed(readContext, True) Then Return False
            FrmReport.ShowDialog()
        End If
        Return True
    End Function


    ''' <summary>
    ''' An id of zero or less does nothing, an unknown action matches no case, and any exception is
    ''' caught here because an Async Sub cannot pass it to a caller.
    ''' </summary>
    Private Async Sub OpenManufacturingItemShortcut(ByVal action As String, ByVal itemId As Long, ByVal itemName As String)
        If itemId <= 0 Then
            Return
        End If
        Try
            Select Case action
                Case "Card"
                    If SilaPermissionEvaluator.CanExecuteResource("inventory.item", "Access") Then
                        Using form As New FrmItem With {.SelectedItemID = itemId}
                            form.ShowDialog(Me)
                        End Using
                    End If

                Case "StockMovement"
                    ' When no user row is loaded, access is allowed; otherwise the
                    ' BarMakhzonHaraka flag must be non-zero.
                    If UserDr Is Nothing OrElse OBJ.ToDec(UserDr("BarMakhzonHaraka")) <> 0 Then
                        Using form As New FrmMakhzonHaraka With {.SelectedItemID = itemId, .SelectedItemName = itemName, .SelectedTreeID = OBJ.ToDec(TreeID.Text), .SelectedTreeName = TreeName.Text}
                            form.ShowDialog(Me)
                        End Using
                    End If

                Case "Movement"
                    If UserDr Is Nothing OrElse OBJ.ToDec(UserDr("BarItemHaraka")) <> 0 Then
                        Using form As New FrmItemHaraka With {.SelectedItemID = itemId, .SelectedItemName = itemName}
                            form.ShowDialog(Me)
                        End Using
                    End If

                Case "Balances"
                    ' Balances is gated through the evaluator on the same legacy field that
                    ' Movement reads directly from the user row.
                    If SilaPermissionEvaluator.CanExecuteLegacyField("BarItemHaraka") Then
                        Await ShowItemBalancesAsync(itemId)
                    End If

                Case "Folder", "Archive"
                    If SilaPermissionEvaluator.CanExecuteResource("inventory.item", "Access") Then
                        If action = "Folder" Then
                            OpenItemFolderShortcut(itemId)
                        Else
                            OpenItemArchiveShortcut(itemId, itemName)
                        End If
                    End If

                Case "Barcode"
                    If SilaPermissionEvaluator.CanExecuteLegacyField("BarBarcodeCreator") Then
                        Using form As New FrmBarcodeCreator
                            ' The item id is formatted with the invariant culture before it is
                            ' joined into the query text.
                            form.TempBarcode = Convert.ToString(OBJ.GetValue("SELECT ItemBarcode FROM dbo.TblItem WHERE ItemID=" & itemId.ToString(System.Globalization.CultureInfo.InvariantCulture), "ItemBarcode"))
                            form.TempText1 = itemName

                            ' The branch title is set only when branch info returns at least one
                            ' row.
                            Dim BranchInfo As DataTable = VelratoBranchInfoProvider.ReadInfo(BranchID.Text)

                            If BranchInfo IsNot Nothing AndAlso BranchInfo.Rows.Count > 0 Then
                                form.TempTitel = Convert.ToString(BranchInfo.Rows(0)("Titel"))
                            End If

                            form.ShowDialog(Me)
                        End Using
                    End If

                Case "Prices", "Units"
                    ' Units has no gate here; Prices needs ShowSarPay to be non-zero, or no user
                    ' row at all.
                    If action <> "Prices" OrElse UserDr Is Nothing OrElse OBJ.ToDec(UserDr("ShowSarPay")) <> 0 Then
                        Using search As New FrmSearch
                            search.Text = If(action = "Prices", "أسعار الصنف — ", "وحدات الصنف — ") & itemName
                            If action = "Units" Then
                                ' Lists every unit row of the item, ordered by unit id.
                                search.Query = "SELECT UnitID AS i,UnitID AS no,UnitName AS Col5,UnitKmia AS name FROM dbo.TblUnity WHERE ItemID=" & itemId.ToString(System.Globalization.CultureInfo.InvariantCulture) & " ORDER BY UnitID"
                            Else
                                ' Three UNION ALL branches turn the item's three price columns
                                ' into rows numbered 1 to 3.
                                search.Query = "SELECT ItemID AS i,1 AS no,N'السعر الأول' AS Col5,ItemSar AS name FROM dbo.TblItem WHERE ItemID=" & itemId & " UNION ALL SELECT ItemID,2,N'السعر الثاني',ItemSarJ FROM dbo.TblItem WHERE ItemID=" & itemId & " UNION ALL SELECT ItemID,3,N'السعر الثالث',ItemSarJJ FROM dbo.TblItem WHERE ItemID=" & itemId
                            End If
                            search.ShowDialog(Me)
                        End Using
                    End If
            End Select
        Catch ex As Exception
            ' Every failure in any shortcut is shown in the error-details dialog under the
            ' Manufacturing.ItemShortcut tag.
            FrmVelratoErrorDetails.ShowFailure("تعذر فتح اختصار الصنف.", ex, "Manufacturing.ItemShortcut", Me)
        End Try
    End Sub

End Class
