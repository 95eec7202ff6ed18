' Prints the saved invoice as a grouped report, one line per grouped row, and either sends it
' straight to the default printer or opens it in the shared preview form. A guard flag blocks
' overlapping runs. The method loads a saved print context and checks sale-price permission. It
' then builds a SQL filter and a totals column list, choosing the system currency when the user
' right-clicks and confirms, and reads the rows. Before building the report it writes a
' print-history entry, then fills the report parameters from the info table and the saved header
' row.
Imports System.Globalization
Imports DevExpress.XtraReports.UI

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm
#Region "طباعة"
    ''' <summary>
    ''' Every await resumes on the Windows Forms context, so the later code can keep touching form
    ''' controls, the report and FrmReport directly.
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Reliability", "CA2007:Consider calling ConfigureAwait on the awaited task", Justification:="UI print flow resumes on the current Windows Forms context.")>
    Private Async Function PrintSavedInvoiceGroupedAsync(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs, Optional ByVal IsPrintTaslem As Boolean = False) As Task
        ' Re-entry guard: a second click while a print is running returns at once. The Finally
        ' block resets the flag, so every exit path, including the early Exit Function lines,
        ' clears it.
        If _isFatoraPrintRunning Then Exit Function

        _isFatoraPrintRunning = True
        Try
            ' The invoice must be ready before _invoicePrintReadContext is read. The value is
            ' copied into a local so every later step, across awaits, uses the same context even
            ' if the field is reassigned.
            If Not Await EnsureInvoiceReadyForPrintAsync() Then Exit Function

            Dim savedPrintReadContext = _invoicePrintReadContext
            ' The grouped design shows money values, so without sale-price permission the method
            ' stops after an information message and nothing is read or printed.
            If Not savedPrintReadContext.SalePricesAllowed Then
                DevExpress.XtraEditors.XtraMessageBox.Show("هذا التصميم يتضمن قيمًا مالية. استخدم إذن الصرف أو الاستلام المخصص دون أسعار.",
                                                           "صلاحيات الطباعة",
                                                           MessageBoxButtons.OK,
                                                           MessageBoxIcon.Information)
                Exit Function
            End If

            ' A new PrinterSettings carries the default printer's name, which is the target of the
            ' direct print further down.
            Dim printerSettings As New System.Drawing.Printing.PrinterSettings()
            Dim PrinterName As String = printerSettings.PrinterName
            ' Holds the selected index of ReportFatoraType. An index of 1 later switches the page
            ' to A5 portrait.
            Dim count As Object = TelvaBexModule.OBJ.ToDec(ReportFatoraType.SelectedIndex, Nothing)
            Dim TreeMelsavel As Decimal = 0

            ' The balance is fetched only when it is not hidden and the header has a non-zero
            ' TreeID. Otherwise it stays 0, which the sign check further down still treats as the
            ' red "on you" case.
            If Not ChHideTreeMelsavel.Checked AndAlso TelvaBexModule.OBJ.ToDec(GetPrintDecimal(savedPrintReadContext.SavedHeaderRow, "TreeID", 0D), Nothing) <> 0 Then
                TreeMelsavel = Await GetPrintableTreeMelsavelAsync(TelvaBexModule.OBJ.ToDec(GetPrintDecimal(savedPrintReadContext.SavedHeaderRow, "TreeID", 0D), Nothing),
                                                             TelvaBexModule.OBJ.ToDec(GetPrintDecimal(savedPrintReadContext.SavedHeaderRow, "CurrID", 0D), Nothing),
                                                             savedPrintReadContext)
            End If

            ' The Using block disposes the report only after direct printing finishes or the modal
            ' preview closes.
            Using rptFatora As RptFatora_Cysarex = New RptFatora_Cysarex()
            Dim queryValueSum As String = ""
            Dim queryRange As String = ""
            queryValueSum += " AND Z.FatoraID=" & TelvaBexModule.OBJ.ToDec(savedPrintReadContext.Journal.FatoraID.ToString(CultureInfo.InvariantCulture), Nothing) & "  AND  z.DocumentType=" & savedPrintReadContext.Journal.DocumentType
            ' Filter on alias a by invoice number and document type. It is the only filter passed
            ' to BuildGroupedFatoraPrintQuery.
            queryRange += " AND a.FatoraID=" & TelvaBexModule.OBJ.ToDec(savedPrintReadContext.Journal.FatoraID.ToString(CultureInfo.InvariantCulture), Nothing) & "  AND  a.DocumentType=" & savedPrintReadContext.Journal.DocumentType
            Dim currencyNameLabel As String = ""
            If TelvaBexModule.OBJ.ToDec(GetPrintDecimal(savedPrintReadContext.SavedHeaderRow, "CurrID", 0D), Nothing) <> 0 Then
                currencyNameLabel = "  -  " & GetPrintText(savedPrintReadContext.SavedHeaderRow, "__SilaPrintCurrencyName", "")
            End If
            ' Default totals in the invoice currency. The average price is SUM(Sum)/SUM(quantity),
            ' and NULLIF turns a zero quantity into NULL instead of a division error. For example,
            ' sums of 100 and 200 over quantities 1 and 3 give 300/4 = 75.00.
            Dim QuiryTotals As String = " FORMAT(SUM(b.FatoraKmia), '0.000') AS FatoraKmia, FORMAT(SUM(b.[Sum])/NULLIF(SUM(b.FatoraKmia),0), 'n2') AS CurrSar, FORMAT(SUM(b.[Sum]), 'n3') AS Sum, CurrFatoraTotal, CurrFatoraAlkhasm, CurrFatoraAlsafy, "
            ' Keeps only the text before the first "-" of the stored currency name, so "X - Y"
            ' becomes "X". This short name appears in the amount-in-words text and in the balance
            ' label.
            Dim Curr_PercentageName As String = GetPrintText(savedPrintReadContext.SavedHeaderRow, "__SilaPrintCurrencyName", "").Split("-")(0).Trim()
            Dim targetCurrencyLabel As String = ""
            Dim CurrTreeMelsavel As Decimal = TreeMelsavel

            ' Entered only on a right-click for an invoice whose currency differs from the system
            ' currency. When e is Nothing, the Not(...) is False and AndAlso skips reading
            ' e.Button.
            If Not (TelvaBexModule.OBJ.ToDec(GetPrintDecimal(savedPrintReadContext.SavedHeaderRow, "CurrID", 0D), Nothing) = TelvaBexModule.SysCurrID OrElse IsNothing(e)) AndAlso
               e.Button = MouseButtons.Right Then
                If DevExpress.XtraEditors.XtraMessageBox.Show("هـل تريد طباعـة الفاتورة بـ [ " & SysCurrName & " ] ؟",
                                                              "رسـالة",
                                                              MessageBoxButtons.YesNo,
                                                              MessageBoxIcon.Information,
                                                              MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                    ' System-currency totals are rebuilt from b.Sar times quantity, and the header
                    ' totals come from the base FatoraTotal, FatoraAlkhasm and FatoraAlsafy
                    ' columns. For example, Sar 2 × 5 plus Sar 3 × 5 gives Sum 25 and CurrSar
                    ' 25/10 = 2.500.
                    QuiryTotals = " FORMAT(SUM(b.FatoraKmia), '0.000') AS FatoraKmia, FORMAT(SUM(b.Sar*b.FatoraKmia)/NULLIF(SUM(b.FatoraKmia),0), 'n3') AS CurrSar, FORMAT(SUM((b.Sar*b.FatoraKmia)), 'n3') AS Sum, MAX(a.FatoraTotal) AS CurrFatoraTotal, MAX(a.FatoraAlkhasm) AS CurrFatoraAlkhasm, MAX(a.FatoraAlsafy) AS CurrFatoraAlsafy, "

                    ' After the user confirms, the currency label and the balance both switch to
                    ' the system currency, so the printed balance matches the totals.
                    Curr_PercentageName = SysCurrName
                    targetCurrencyLabel = "   |   " & GetPrintText(savedPrintReadContext.SavedHeaderRow, "__SilaPrintCurrencyName", "")

                    CurrTreeMelsavel = Await GetPrintableTreeMelsavelAsync(TelvaBexModule.OBJ.ToDec(GetPrintDecimal(savedPrintReadContext.SavedHeaderRow, "TreeID", 0D), Nothing),
                                                                     SysCurrID,
                                                                     savedPrintReadContext)
                End If
            Else
                ' Used for a left click, for an invoice already in the system currency, or when
                ' there is no mouse event. A "No" answer in the right-click branch keeps the
                ' default list set above.
                QuiryTotals = " FORMAT(SUM(b.FatoraKmia), '0.000') AS FatoraKmia, FORMAT(SUM(b.[Sum])/NULLIF(SUM(b.FatoraKmia),0), 'n2') AS CurrSar, FORMAT(SUM(Sum), 'n3') AS Sum, CurrFatoraTotal, CurrFatoraAlkhasm, CurrFatoraAlsafy, "
            End If

            Dim GroupedQuery As String = BuildGroupedFatoraPrintQuery(QuiryTotals, queryRange)

            ' When the query returns nothing, the whole report block is skipped: no history entry,
            ' no print and no preview.
            Dim Dt = Await ReadSavedInvoicePrintRowsAsync(GroupedQuery, savedPrintReadContext)

            If Not IsNothing(Dt) AndAlso Dt.Rows.Count > 0 Then
                If TelvaBexModule.OBJ.ToDec(savedPrintReadContext.Journal.FatoraID.ToString(CultureInfo.InvariantCulture), Nothing) <> 0 Then
                    ' The history entry is written before the report is filled. If the write
                    ' fails, printing is abandoned.
                    If Not AddSavedInvoicePrintHistory(savedPrintReadContext,
                                                       "طباعة فاتورة  ",
                                                       "طباعة [ " & LblTitel.Text & " ] رقم: [ " & TelvaBexModule.OBJ.ToDec(savedPrintReadContext.Journal.FatoraID.ToString(CultureInfo.InvariantCulture), Nothing) & " ]  عند الساعة: " & Now & " ") Then
                        Exit Function
                    End If
                End If
                rptFatora.DataSource = Dt

                Dim FatoraTitel As String = ""
                Dim Fatoratitel_1 As String = ""
                Dim Fatoratitel_addriss As String = ""
                Dim FatoraTitel_2 As String = ""
                Dim Fatoratitel_1_2 As String = ""
                Dim Fatoratitel_addriss_2 As String = ""
                Dim Fatoranote As String = ""
                Dim LogoSetting As String = ""
                Dim LogoImage As String = ""

                ' Header and footer texts come from the first info row. If there is no row, all of
                ' them stay empty, and the logo URL points at the rsc folder itself.
                Dim dtInfo As DataTable = GetFatoraInfoTable(savedPrintReadContext)
                If Not IsNothing(dtInfo) AndAlso dtInfo.Rows.Count > 0 Then
                    FatoraTitel = dtInfo.Rows(0)("Titel").ToString()
                    Fatoratitel_1 = dtInfo.Rows(0)("SubTitel").ToString()
                    Fatoratitel_addriss = dtInfo.Rows(0)("Adress").ToString()
                    FatoraTitel_2 = dtInfo.Rows(0)("Titel_2").ToString()
                    Fatoratitel_1_2 = dtInfo.Rows(0)("SubTitel_2").ToString()
                    Fatoratitel_addriss_2 = dtInfo.Rows(0)("Adress_2").ToString()
                    ' A non-empty sheet-level bottom note takes priority over the note stored in
                    ' the info table.
                    If Sheet_FatoraBottomNote <> "" Then
                        Fatoranote = Sheet_FatoraBottomNote
                    Else
                        Fatoranote = dtInfo.Rows(0)("Note").ToString()
                    End If
                    LogoSetting = TelvaBexModule.OBJ.ToDec(dtInfo.Rows(0)("LogoSetting"), Nothing)
                    LogoImage = dtInfo.Rows(0)("ImagePath").ToString()
                End If

                ' Image names are resolved under the rsc folder next to the executable.
                rptFatora.Logo.ImageUrl = Application.StartupPath & "\rsc\" & LogoImage
                rptFatora.Parameters("DocumentSing").Value = Sheet_DocumentSing
                ' A document signature replaces the user signature. The user image and its label
                ' are hidden here, and the user image is set further down only when
                ' Sheet_DocumentSing is empty.
                If Sheet_DocumentSing <> "" Then
                    rptFatora.UserSingImage.ImageUrl = ""
                    rptFatora.XrLabelUserSing.Visible = False
                End If

                rptFatora.Parameters("FatoraTitel").Value = FatoraTitel
                rptFatora.Parameters("FatoraSubTitel").Value = Fatoratitel_1
                rptFatora.Parameters("Adress").Value = Fatoratitel_addriss

                rptFatora.Parameters("FatoraTitel_2").Value = FatoraTitel_2
                rptFatora.Parameters("FatoraSubTitel_2").Value = Fatoratitel_1_2
                rptFatora.Parameters("Adress_2").Value = Fatoratitel_addriss_2
                rptFatora.Parameters("Note").Value = Fatoranote

                ' An empty LogoSetting keeps the designer alignment. The values 0, 1 and 2 choose
                ' center, right and left, and any other value also leaves it unchanged.
                If LogoSetting = "" Then
                ElseIf LogoSetting = 0 Then
                    rptFatora.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleCenter
                ElseIf LogoSetting = 1 Then
                    rptFatora.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleRight
                ElseIf LogoSetting = 2 Then
                    rptFatora.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleLeft
                End If

                Dim UserSingPath As String = GetUserSignPath(TelvaBexModule.OBJ.ToDec(User, Nothing), savedPrintReadContext.Journal.ConnectionString)
                If Sheet_DocumentSing = "" Then rptFatora.UserSingImage.ImageUrl = Application.StartupPath & "\rsc\" & UserSingPath
                ' The placeholder label is hidden whenever the user has a signature image path.
                If UserSingPath <> "" Then
                    rptFatora.XrLabelUserSing.Visible = False
                End If

                rptFatora.Parameters("ReportTitel").Value = LblTitel.Text & " مجمعـة"
                rptFatora.Parameters("UserName").Value = TelvaBexModule.UserCaption

                ' The invoice-type text is filled only for base types 1, 2, 3, 4 and 13, and stays
                ' at its report default for the rest.
                If savedPrintReadContext.BaseType = 1 Or savedPrintReadContext.BaseType = 2 Or savedPrintReadContext.BaseType = 3 Or savedPrintReadContext.BaseType = 4 Or savedPrintReadContext.BaseType = 13 Then
                    rptFatora.Parameters("FatoraType").Value = GetFatoraTypePrintText(GetPrintDecimal(savedPrintReadContext.SavedHeaderRow, "FatoraType", 0D))
                End If
                rptFatora.Parameters("TreeName").Value = GetPrintText(savedPrintReadContext.SavedHeaderRow, "__SilaPrintTreeName", "")
                rptFatora.Parameters("FatoraNote").Value = GetPrintText(savedPrintReadContext.SavedHeaderRow, "FatoraNote", "").Trim()
                ApplyGroupedPrintQuantity(rptFatora, savedPrintReadContext, Dt)

                ' The amount in words is built from CurrFatoraAlsafy of the first row, so it
                ' follows whichever currency branch was chosen above. A configured amount number
                ' format routes the text through AmountWords. Otherwise the value is formatted to
                ' three decimals before being passed to NumericStrings.
                Dim amountFormatOverride = savedPrintReadContext.NumberFormats.GetOverride(VelratoNumberKind.Amount)
                If amountFormatOverride.HasValue Then
                    rptFatora.Parameters("CharTotal").Value = VelratoNumberDisplayHooks.AmountWords(savedPrintReadContext.NumberFormats,
                                                                                                  GetPrintDecimal(Dt.Rows(0), "CurrFatoraAlsafy", 0D),
                                                                                                  Curr_PercentageName,
                                                                                                  "جزء",
                                                                                                  Function(amount As Decimal, name As String, part As String) TelvaBexModule.OBJ.NumericStrings(amount, name, part))
                Else
                    rptFatora.Parameters("CharTotal").Value = TelvaBexModule.OBJ.NumericStrings(TelvaBexModule.OBJ.ToDec(GetPrintDecimal(Dt.Rows(0), "CurrFatoraAlsafy", 0D).ToString("n3"), Nothing),
                                                                                                   Curr_PercentageName,
                                                                                                   "جزء")
                End If

                ' The snapshot is built from the whole table that holds the saved header row. It
                ' supplies the account information block and its currency name.
                Dim printSnapshot As FatoraPrintSnapshot = BuildFatoraPrintSnapshot(savedPrintReadContext.SavedHeaderRow.Table)
                rptFatora.Parameters("TreeInfo").Value = BuildFatoraPrintTreeInfo(printSnapshot, printSnapshot.CurrName, "")

                ' The sign picks the wording and colour: zero or positive reads "on you" in red,
                ' and negative reads "for you" in green. For example, -150 gives the green label.
                If TelvaBexModule.OBJ.ToDec(CurrTreeMelsavel, Nothing) >= 0 Then
                    rptFatora.Parameters("LblTreeMelsavel").Value = "الرصيد عليكـم عند طباعة الفاتورة : [ " & CurrTreeMelsavel & " ] " & Curr_PercentageName
                    rptFatora.XrLblTreeMelsavel.ForeColor = Color.Red
                ElseIf TelvaBexModule.OBJ.ToDec(CurrTreeMelsavel, Nothing) < 0 Then
                    rptFatora.Parameters("LblTreeMelsavel").Value = "الرصيد لـكـم عند طباعة الفاتورة : [ " & CurrTreeMelsavel & " ] " & Curr_PercentageName
                    rptFatora.XrLblTreeMelsavel.ForeColor = Color.Green
                End If
                ' Runs after the label is set, so base types 5 and 17, or the hide checkbox,
                ' always blank the balance text.
                If savedPrintReadContext.BaseType = 5 Or savedPrintReadContext.BaseType = 17 OrElse ChHideTreeMelsavel.Checked Then
                    rptFatora.Parameters("LblTreeMelsavel").Value = ""
                End If
                ' Base type 14 hides the account block and prints a manufacturing header instead.
                ' The flag passed is the inverse of IsPrintTaslem.
                If savedPrintReadContext.BaseType = 14 Then
                    rptFatora.XrHesabInfo.Visible = False
                    ApplyManufacturingPrintHeader(rptFatora, Await ReadManufacturingPrintInfoAsync(Not IsPrintTaslem, Nothing))
                End If

                ' Index 1 of the report type forces A5 portrait, fits to one page width and uses
                ' 20-unit side margins.
                If TelvaBexModule.OBJ.ToDec(count, Nothing) = 1 Then
                    rptFatora.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A5
                    rptFatora.Landscape = False
                    rptFatora.PrintingSystem.Document.AutoFitToPagesWidth = 1
                    rptFatora.Margins.Right = 20
                    rptFatora.Margins.Left = 20
                End If

                ' Direct mode applies when the sheet setting is 1 or the method is called without
                ' a mouse event. In that mode a middle click does nothing. With the setting off,
                ' any click opens the preview.
                If Sheet_PrintFatoraDirect = 1 OrElse IsNothing(e) Then
                    If IsNothing(e) OrElse e.Button = MouseButtons.Left Then
                        rptFatora.PrintingSystem.ShowPrintStatusDialog = False
                        rptFatora.PrintingSystem.ShowMarginsWarning = False
                        ' The output policy must accept the report before the state mark is
                        ' applied and the report is sent to the printer. A refusal aborts
                        ' silently.
                        If Not ApplySavedInvoiceOutputPolicy(rptFatora, savedPrintReadContext) Then Exit Function
                        VelratoDocumentStateMark.ApplyToReport(rptFatora, Me)
                        rptFatora.Print(PrinterName)

                    ElseIf e.Button = MouseButtons.Right Then
                        ' The right-click preview names the document as grouped and passes the
                        ' title, number, account and mobile number to FrmReport before it is
                        ' shown.
                        rptFatora.DisplayName = LblTitel.Text & " مجمعـة رقـم " & savedPrintReadContext.Journal.FatoraID.ToString(CultureInfo.InvariantCulture)

                        FrmReport.DocumentTitel = LblTitel.Text & " مجمعـة رقـم "
                        FrmReport.DocumentNo = savedPrintReadContext.Journal.FatoraID.ToString(CultureInfo.InvariantCulture)
                        FrmReport.HesabNum = GetPrintDecimal(savedPrintReadContext.SavedHeaderRow, "TreeID", 0D)
                        FrmReport.reciver_number = GetPrintText(savedPrintReadContext.SavedHeaderRow, "PrintMobileNo", "")
                        If Not ApplySavedInvoiceOutputPolicy(rptFatora, savedPrintReadContext) Then Exit Function
                        VelratoDocumentStateMark.ApplyToReport(rptFatora, Me)
                        rptFatora.CreateDocument()
                        FrmReport.docViewer.DocumentSource = rptFatora
                        FrmReport.docViewer.Refresh()
                        ' The document is created and loaded into the viewer first. The modal
                        ' preview opens only if output is still allowed.
                        If Not IsSavedInvoicePrintOutputAllowed(savedPrintReadContext, True) Then Exit Function
                        FrmReport.ShowDialog()

                    End If

                Else
                    ' This preview title has no grouped suffix, though the report parameter
                    ' ReportTitel still carries it.
                    rptFatora.DisplayName = LblTitel.Text & " رقـم " & savedPrintReadContext.Journal.FatoraID.ToString(CultureInfo.InvariantCulture)

                    FrmReport.DocumentTitel = LblTitel.Text & " رقـم "
                    FrmReport.DocumentNo = savedPrintReadContext.Journal.FatoraID.ToString(CultureInfo.InvariantCulture)
                    FrmReport.HesabNum = GetPrintDecimal(savedPrintReadContext.SavedHeaderRow, "TreeID", 0D)
                    FrmReport.reciver_number = GetPrintText(savedPrintReadContext.SavedHeaderRow, "PrintMobileNo", "")
                    If Not ApplySavedInvoiceOutputPolicy(rptFatora, savedPrintReadContext) Then Exit Function
                    VelratoDocumentStateMark.ApplyToReport(rptFatora, Me)
                    rptFatora.CreateDocument()
                    FrmReport.docViewer.DocumentSource = rptFatora
                    FrmReport.docViewer.Refresh()
                    If Not IsSavedInvoicePrintOutputAllowed(savedPrintReadContext, True) Then Exit Function
                    FrmReport.ShowDialog()

                End If

            End If
            End Using
        Finally
            ' Cleared in Finally so that exceptions and early exits never leave printing blocked.
            _isFatoraPrintRunning = False
        End Try

    End Function
#End Region
    '___________________________________________________________________________________________________________________
End Class
