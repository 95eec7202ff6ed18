Imports ZaldaTor.Core
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraGrid.Views.Base


Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Async print entry for the saved invoice. sender and e choose the route: a right click
    ''' generally leads to a preview or menu, while a left click or a null e prints or previews
    ''' depending on settings. IsPrintTaslem=True asks for the price-free delivery-note layout, and
    ''' the method passes True to itself to add that copy after a normal print. Returns inside the
    ''' Try still pass through Finally; the permission and marble returns above the Try do not.
    ''' </summary>
    Private Async Function PrintInvoiceSnapshotAsync(sender As Object, e As MouseEventArgs, Optional IsPrintTaslem As Boolean = False) As Task
        ' Permission is checked against FormType_Number before any state is touched, so a refused
        ' user leaves _isFatoraPrintRunning unchanged and sees only the warning.
        If Not SilaPermissionEvaluator.CanExecuteDocument(FormType_Number, "Print") Then
            XtraMessageBox.Show("عذرًا... ليست لديك صلاحية طباعة هذا المستند.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' Route to the marble layer first; legacy reports stay the fallback.
        If Not IsPrintTaslem AndAlso (sender Is Nothing OrElse sender Is BtnPrint) _
           AndAlso CanUseMarblePrint() Then
            ' The marble path applies only to a print that is not a delivery note, started with no
            ' sender or from BtnPrint, and only when CanUseMarblePrint agrees. A right click
            ' refreshes the popup's menu state so its items match the invoice, then shows the
            ' popup at the cursor instead of printing.
            If e IsNot Nothing AndAlso e.Button = MouseButtons.Right Then
                UpdateMarbleMenuState()
                PopupMarblePrint.ShowPopup(MousePosition)
            Else
                ' Any other click, or a null e, prints at once: WithPrice when the runtime allows
                ' sale prices to be viewed, NoPrice otherwise.
                Await PrintMarbleAsync(If(SilaMarbleRuntime.CanViewSalePrices(), SilaMarblePrintMode.WithPrice, SilaMarblePrintMode.NoPrice))
            End If
            ' Returning here skips the legacy reports and also the reentry guard below, so marble
            ' prints are not serialized by _isFatoraPrintRunning.
            Return
        End If

        ' Only the outermost call owns the reentry flag. The nested delivery-note call, made with
        ' IsPrintTaslem=True, must not be blocked by the flag its caller set, and must not clear
        ' that flag in Finally while the caller is still running.
        Dim shouldCleanupPrintState As Boolean = Not IsPrintTaslem

        If shouldCleanupPrintState Then
            ' A second click while a print is running returns here. Because the Try has not
            ' started yet, this Return does not reach Finally and leaves the running print's flag
            ' alone.
            If _isFatoraPrintRunning Then Return
            _isFatoraPrintRunning = True
            ' Each outermost print starts with no cashier failure context from an earlier attempt.
            _cashierReceiptFailureContext = Nothing
        End If

        ' Declared outside the Try so that the filtered Catch and the Finally can see them. They
        ' stay Nothing unless the receipt branch creates a batch, and in that case
        ' ReportCashierPrintOutcome receives Nothing.
        Dim cashierPrintBatch As CashierPrintBatch = Nothing
        Dim cashierReadContext As InvoicePrintReadContext = Nothing

        Try
            ' Stops when IsFatoraFormUnavailableForPrint reports the form cannot print, and stops
            ' when FatoraID converts to 0.
            If IsFatoraFormUnavailableForPrint() Then Return
            If OBJ.ToDec(FatoraID.Text) = 0 Then Return
            ' The number is read once here and used for every query below, so edits to
            ' FatoraID.Text during later awaits do not change which rows are fetched. The history
            ' messages in the invoice branch read FatoraID.Text again.
            Dim CurrentFatoraId As Long = OBJ.ToDec(FatoraID.Text)
            Dim CurrentReadContext As InvoicePrintReadContext = Nothing

            Dim LblName As String = ""
            ' LblName is the clicking button's name. It is empty when sender is not a
            ' SimpleButton, Nothing included. Several branches below compare it with
            ' BtnPrint_Recipt, BtnPrintTaslem and BtnPrint.
            Dim BTn As SimpleButton = TryCast(sender, SimpleButton)
            If Not IsNothing(BTn) Then LblName = BTn.Name
            ' EnsureInvoiceReadyForPrintAsync must succeed before _invoicePrintReadContext is
            ' read. The context is held in a local, so the rest of the call works on that one
            ' object even if the field is reassigned during later awaits.
            If Not Await EnsureInvoiceReadyForPrintAsync() Then Return
            CurrentReadContext = _invoicePrintReadContext
            If IsFatoraFormUnavailableForPrint() OrElse CurrentReadContext Is Nothing Then Return

            ' The default printer name comes from a fresh PrinterSettings instance. It is used for
            ' direct invoice prints and as the fallback cashier printer.
            Dim DefPrinterName As String = New System.Drawing.Printing.PrinterSettings().PrinterName

            ' Manufacturing sales uses the same invoice renderer but a manufacturing-specific print path.
            If CurrentReadContext.BaseType = 14 AndAlso IsManufacturingBatchUiActive AndAlso LblName <> BtnPrint_Recipt.Name AndAlso (IsPrintTaslem OrElse LblName = BtnPrintTaslem.Name OrElse OBJ.ToDec(ReportFatoraType.SelectedIndex) <= 1) Then
                Dim UsePrintTaslemLayout As Boolean = (IsPrintTaslem OrElse LblName = BtnPrintTaslem.Name)

                ' The third argument is True only for combo index 1, the same index that selects
                ' A5 paper in the invoice branch.
                Dim manufacturingPrinted As Boolean = Await PrintManufacturingDocumentAsync(e, UsePrintTaslemLayout, OBJ.ToDec(ReportFatoraType.SelectedIndex) = 1)
                ' Exit Try jumps to Finally, so a failed manufacturing print releases the reentry
                ' flag without trying the other layouts.
                If Not manufacturingPrinted Then
                    Exit Try
                End If

                ' When this call has just printed the delivery-note layout it stops here. The
                ' nested call below relies on this to avoid recursing again.
                If UsePrintTaslemLayout Then
                    Exit Try
                End If

                ' After a normal manufacturing print, Sheet_PrintFatoraTaslem=1 adds the
                ' delivery-note copy through a nested call, which returns through the check above,
                ' and then stamps the invoice as printed.
                If Sheet_PrintFatoraTaslem = 1 Then
                    Await PrintInvoiceSnapshotAsync(sender, e, True)
                End If

                If Sheet_PrintFatoraTaslem = 1 Then
                    Await StampSavedInvoicePrintedAsync(CurrentReadContext, True)
                End If
                Exit Try
            End If

            ' CopyCnt picks the layout family. A cashier retry forces 2. Otherwise it is the combo
            ' index, so index 0 gives 0, index 1 gives 1 and index 2 gives 2. An index above 2
            ' outside a delivery-note call matches neither branch below, and nothing prints.
            Dim CopyCnt As Object = If(_cashierReceiptRetry, 2D, OBJ.ToDec(ReportFatoraType.SelectedIndex))
            Dim TotalPrice As Decimal = 0

            ' Index 0, index 1 and every delivery-note call take the full-invoice branch; index 2
            ' or a retry takes the receipt branch. IsPrintTaslem is tested with Or, so a nested
            ' delivery-note call lands here even while a retry forces CopyCnt to 2.
            If OBJ.ToDec(CopyCnt) = 0 Or IsPrintTaslem Or OBJ.ToDec(CopyCnt) = 1 Then

                Dim AddedPrint As String = ""
                Dim CurrCurrency = SysCurrName
                Dim treetype = ""
                ' CurrTreeMelsavel starts from TotalPrice, which is 0, and keeps that value when
                ' the balance is hidden or the invoice has no account.
                Dim CurrTreeMelsavel As Decimal = TotalPrice
                Dim SarIs As Boolean = False

                ' The user is asked about the system currency only when the saved invoice's CurrID
                ' differs from SysCurrID and the print came from a right click. Yes adds the extra
                ' select columns to the print query and sets SarIs. A left click or null e prints
                ' in the invoice's own currency without asking.
                If GetPrintDecimal(CurrentReadContext.SavedHeaderRow, "CurrID", 0D) <> SysCurrID Then


                    If Not IsNothing(e) AndAlso e.Button = MouseButtons.Right Then
                        Select Case XtraMessageBox.Show("هـل تريد طباعـة الفاتورة بـ [ " & SysCurrName & " ] ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button2)
                            Case vbYes
                                AddedPrint = " b.Sar AS CurrSar, FORMAT((b.Sar*b.FatoraKmia), 'n3') AS Sum, FatoraTotal AS CurrFatoraTotal, FatoraAlkhasm AS CurrFatoraAlkhasm, FatoraAlsafy AS CurrFatoraAlsafy, "
                                SarIs = True
                        End Select
                    End If

                End If

                ' A setting of 0 uses RptFatora and 1 uses RptFatora_Cysarex. Any other value
                ' prints no invoice, but the delivery-note step below still runs.
                If Sheet_ShowCysarex = 0 Then
                    ' reportName and the journal's DocumentType select the saved designer layout.
                    ' The layout is applied before DataSource and parameters are set, so the code
                    ' below writes into the loaded layout's controls.
                    Dim reportName As String = "RptFatora"
                    Dim layoutDocumentType As Integer = CInt(CurrentReadContext.Journal.DocumentType)
                    Dim FatoraRep As New RptFatora()
                    Dim savedLayoutBytes As Byte() = Await FrmReportsDesigner.LoadLayoutXmlBytesReadOnlyCapturedAsync(reportName, layoutDocumentType, CurrentReadContext.Journal.ConnectionString)
                    If IsFatoraFormUnavailableForPrint() Then Return
                    FrmReportsDesigner.ApplyLayoutFromXmlBytes(FatoraRep, savedLayoutBytes)
                    Dim innerXfr As String = ""
                    ' BaseType 10 prints only lines with a non-zero KmiaPay. For every type the
                    ' filter keeps only rows whose HideRow is 0 or NULL.
                    If CurrentReadContext.BaseType = 10 Then
                        innerXfr &= " AND b.KmiaPay<>0"
                    End If
                    Dim printFilter As String = "AND (HideRow=0 OR HideRow IS NULL) " & innerXfr
                    Dim printQuery As String = BuildFatoraPrintQuery(AddedPrint, CurrentFatoraId, CurrentReadContext.Journal.DocumentType, printFilter, True)
                    ' Rows come from the saved invoice through the read context and the built
                    ' query, not from the on-screen grid.
                    Dim FatoraDT As DataTable = Await ReadSavedInvoicePrintRowsAsync(printQuery, CurrentReadContext)
                    If IsFatoraFormUnavailableForPrint() Then Return
                    ' With CashierPrintRecovery on, a Nothing result ends the call. In every case,
                    ' a Nothing or empty table ends it before the report is bound.
                    If VelratoStartupPerformanceSwitches.CashierPrintRecovery AndAlso FatoraDT Is Nothing Then Return

                    If IsNothing(FatoraDT) OrElse FatoraDT.Rows.Count = 0 Then Return
                    FatoraRep.DataSource = FatoraDT
                    ' The snapshot holds the header values taken from the rows (account, currency,
                    ' totals, display numbers) that feed the parameters below. AdmissionNoText is
                    ' filled separately by a second read.
                    Dim printSnapshot As FatoraPrintSnapshot = BuildFatoraPrintSnapshot(FatoraDT)
                    printSnapshot.AdmissionNoText = Await ReadPrintAdmissionNoAsync(printSnapshot.FatoraID, CurrentReadContext)
                    If IsFatoraFormUnavailableForPrint() Then Return
                    ' An invoice with TreeID 0 has no account; BalanceOmitted is recorded on the
                    ' shared read context.
                    If printSnapshot.TreeID = 0 Then
                        CurrentReadContext.BalanceOmitted = True
                    End If
                    ' With SarIs, the currency name and the balance use the system currency, and
                    ' the invoice's own currency name is appended to the tree info through
                    ' treetype. Otherwise both use the invoice's currency. The balance is fetched
                    ' only when it is not hidden and an account exists.
                    If SarIs = True Then
                        CurrCurrency = SysCurrName
                        treetype = "   |   " & printSnapshot.CurrDisplayName
                        If Not ChHideTreeMelsavel.Checked AndAlso printSnapshot.TreeID <> 0 Then
                            CurrTreeMelsavel = Await GetPrintableTreeMelsavelAsync(printSnapshot.TreeID, SysCurrID, CurrentReadContext)
                            If IsFatoraFormUnavailableForPrint() Then Return
                        End If
                    Else

                        CurrCurrency = printSnapshot.CurrName
                        If Not ChHideTreeMelsavel.Checked AndAlso printSnapshot.TreeID <> 0 Then
                            CurrTreeMelsavel = Await GetPrintableTreeMelsavelAsync(printSnapshot.TreeID, printSnapshot.CurrID, CurrentReadContext)
                            If IsFatoraFormUnavailableForPrint() Then Return
                        End If
                    End If


                    '****************************  قراءة البيانات ******************************
                    Dim ShowTreeName As String = ""
                    Dim ShowSubTitel As String = ""
                    Dim ShowTreeAdress As String = ""
                    Dim ShowTitel_2 As String = ""
                    Dim ShowSubTitel_2 As String = ""
                    Dim ShowAdress_2 As String = ""
                    Dim ShowNote As String = ""
                    Dim LogoSetting As String = ""
                    Dim ImagePath As String = ""
                    Dim UserSingPath As String

                    ' Header texts come from the first row of GetFatoraInfoTable. A Nothing or
                    ' empty table leaves every field empty, LogoSetting included.
                    Dim dt2 As DataTable = GetFatoraInfoTable(CurrentReadContext)
                    If Not IsNothing(dt2) Then

                        If dt2.Rows.Count > 0 Then
                            ShowTreeName = dt2.Rows(0).Item("Titel").ToString
                            ShowSubTitel = dt2.Rows(0).Item("SubTitel").ToString

                            ShowTreeAdress = dt2.Rows(0).Item("Adress").ToString
                            ShowTitel_2 = dt2.Rows(0).Item("Titel_2").ToString
                            ShowSubTitel_2 = dt2.Rows(0).Item("SubTitel_2").ToString
                            ShowAdress_2 = dt2.Rows(0).Item("Adress_2").ToString

                            ' A non-empty Sheet_FatoraBottomNote setting overrides the Note stored
                            ' with the header info.
                            If Not Sheet_FatoraBottomNote = "" Then
                                ShowNote = Sheet_FatoraBottomNote
                            Else
                                ShowNote = dt2.Rows(0).Item("Note").ToString
                            End If

                            LogoSetting = OBJ.ToDec(dt2.Rows(0).Item("LogoSetting"))
                            ImagePath = dt2.Rows(0).Item("ImagePath").ToString
                        End If

                    End If

                    ' Logo and signature paths are relative to the rsc folder under the
                    ' application directory. An empty ImagePath yields the folder path itself.
                    FatoraRep.Logo.ImageUrl = Application.StartupPath & "\rsc\" & ImagePath
                    FatoraRep.Parameters("FatoraTitel").Value = ShowTreeName
                    FatoraRep.Parameters("FatoraSubTitel").Value = ShowSubTitel
                    FatoraRep.Parameters("Adress").Value = ShowTreeAdress
                    FatoraRep.Parameters("FatoraTitel_2").Value = ShowTitel_2
                    FatoraRep.Parameters("FatoraSubTitel_2").Value = ShowSubTitel_2
                    FatoraRep.Parameters("Adress_2").Value = ShowAdress_2
                    FatoraRep.Parameters("Note").Value = ShowNote
                    ' LogoSetting: empty keeps the layout's alignment, 0 centers, 1 right-aligns
                    ' and 2 left-aligns. Any other value also keeps the layout's alignment.
                    If LogoSetting = "" Then
                    ElseIf LogoSetting = 0 Then
                        FatoraRep.Logo.ImageAlignment = ImageAlignment.MiddleCenter
                    ElseIf LogoSetting = 1 Then
                        FatoraRep.Logo.ImageAlignment = ImageAlignment.MiddleRight
                    ElseIf LogoSetting = 2 Then
                        FatoraRep.Logo.ImageAlignment = ImageAlignment.MiddleLeft

                    End If
                    ' A user signature path hides the signature caption label. A non-empty
                    ' Sheet_DocumentSing then clears the image and hides the label as well, so the
                    ' document signature takes precedence over the user's.
                    UserSingPath = GetUserSignPath(OBJ.ToDec(User), CurrentReadContext.Journal.ConnectionString)
                    FatoraRep.UserSingImage.ImageUrl = Application.StartupPath & "\rsc\" & UserSingPath
                    If UserSingPath <> "" Then FatoraRep.XrLabelUserSing.Visible = False

                    FatoraRep.Parameters("DocumentSing").Value = Sheet_DocumentSing
                    If Sheet_DocumentSing <> "" Then
                        FatoraRep.UserSingImage.ImageUrl = ""
                        FatoraRep.XrLabelUserSing.Visible = False
                    End If
                    FatoraRep.Parameters("ReportTitel").Value = LblTitel.Text

                    FatoraRep.Parameters("UserName").Value = UserCaption

                    ' The invoice-type text is set only for base types 1, 2, 3, 4 and 13; other
                    ' types keep the parameter's layout value.
                    If CurrentReadContext.BaseType = 1 Or CurrentReadContext.BaseType = 2 Or CurrentReadContext.BaseType = 3 Or CurrentReadContext.BaseType = 4 Or CurrentReadContext.BaseType = 13 Then

                        FatoraRep.Parameters("FatoraType").Value = printSnapshot.FatoraTypeText
                    End If

                    FatoraRep.Parameters("TreeName").Value = printSnapshot.TreeName
                    FatoraRep.Parameters("FatoraNote").Value = printSnapshot.FatoraNote
                    FatoraRep.Parameters("FatoraPCs").Value = printSnapshot.FatoraPCs

                    ' RegisterSavedInvoiceNumberOutput receives the net total and a quantity
                    ' fallback computed from the rows. CharTotal spells the same net total in
                    ' words in CurrCurrency, with OBJ.NumericStrings passed as the formatter.
                    RegisterSavedInvoiceNumberOutput(FatoraRep, CurrentReadContext, printSnapshot.CurrFatoraAlsafy, InvoiceQuantityNumberFallback(FatoraDT))
                    FatoraRep.Parameters("CharTotal").Value = VelratoNumberDisplayHooks.AmountWords(CurrentReadContext.NumberFormats, printSnapshot.CurrFatoraAlsafy, CurrCurrency, "جزء", Function(amount, currency, part) OBJ.NumericStrings(amount, currency, part))
                    FatoraRep.Parameters("TreeInfo").Value = BuildFatoraPrintTreeInfo(printSnapshot, CurrCurrency, treetype)
                    ' The sign of the balance picks the text and colour: 0 or more shows the
                    ' amount-due-from-you text in red, below 0 the amount-due-to-you text in
                    ' green. Example: -150 shows green with -150 in the text, while 0, including
                    ' the default when no balance was fetched, shows red.
                    If OBJ.ToDec(CurrTreeMelsavel) >= 0 Then
                        FatoraRep.Parameters("LblTreeMelsavel").Value = "الرصيد عليكـم عند طباعة الفاتورة : [ " & CurrTreeMelsavel & " ] " & CurrCurrency
                        FatoraRep.XrLblTreeMelsavel.ForeColor = Color.Red
                    ElseIf OBJ.ToDec(CurrTreeMelsavel) < 0 Then
                        FatoraRep.Parameters("LblTreeMelsavel").Value = "الرصيد لـكـم عند طباعة الفاتورة : [ " & CurrTreeMelsavel & " ] " & CurrCurrency
                        FatoraRep.XrLblTreeMelsavel.ForeColor = Color.Green
                    End If

                    ' Base types 5 and 17 and the hide checkbox blank the balance label
                    ' afterwards, whatever was computed above.
                    If CurrentReadContext.BaseType = 5 Or CurrentReadContext.BaseType = 17 Or ChHideTreeMelsavel.Checked = True Then
                        FatoraRep.Parameters("LblTreeMelsavel").Value = ""
                    End If
                    ' When the barcode setting is on and the grid's barcode column is visible, the
                    ' item-number header gets a barcode caption. Its cell is rebound at
                    ' BeforePrint to DefultItemBarcode, replacing the layout's own bindings for
                    ' that cell.
                    If Sheet_ChFatoraBarcode = 1 AndAlso GridView1.Columns.ColumnByName(colDefultItemBarcode.Name).Visible Then
                        FatoraRep.XrTableCellItemID.Text = "الباركود"

                        Dim tbl As XRTableCell = CType(FatoraRep.FindControl("XrItemID", True), XRTableCell)
                        tbl.ExpressionBindings.Clear()
                        tbl.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DefultItemBarcode]"))

                    End If


                    If Not IsNothing(UserDr) Then
                        If Not IsNothing(BTn) Then
                            If BTn.Name = BtnPrint.Name Then


                                ' For BtnPrint on base type 15 or 16, this document is not
                                ' printed. Instead the linked invoice's id and document type are
                                ' read from this row, and that invoice opens in a new FrmFatora
                                ' dialog as form type 1 (from 15) or 2 (from 16). The dialog form
                                ' is disposed on every path.
                                If CurrentReadContext.BaseType = 15 Or CurrentReadContext.BaseType = 16 Then
                                    Dim FatoraPayShraID As Integer = 0
                                    Dim FatoraPayDocumentType As Integer = 0
                                    ' Del<>1 excludes deleted rows. ORDER BY FatoraID DESC with
                                    ' the first row taken picks the highest matching id.
                                    Dim ShraDT = VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection("SELECT FatoraPayShraID, FatoraDocumentType FROM TblFatora WHERE FatoraID=" & CurrentFatoraId & " AND DocumentType=" & CurrentReadContext.Journal.DocumentType & " AND Del<>1 ORDER BY FatoraID DESC", InvoiceMinimumRowHeight, CurrentReadContext.Journal.ConnectionString)
                                    If Not IsNothing(ShraDT) Then
                                        If ShraDT.Rows.Count > 0 Then
                                            FatoraPayShraID = OBJ.ToDec(ShraDT.Rows(0).Item("FatoraPayShraID"))
                                            FatoraPayDocumentType = OBJ.ToDec(ShraDT.Rows(0).Item("FatoraDocumentType"))
                                        End If
                                    End If
                                    Dim frm As New FrmFatora
                                    If CurrentReadContext.BaseType = 15 Then
                                        frm.FormType_Number = "1"

                                    ElseIf CurrentReadContext.BaseType = 16 Then
                                        frm.FormType_Number = "2"

                                    End If

                                    frm.DocumentType_Sheet = FatoraPayDocumentType
                                    frm.SelectedFatoraID = FatoraPayShraID
                                    ' A link that was not found stays 0, so an id or type that is
                                    ' not positive means there is no linked saved invoice: the
                                    ' user is told, and nothing prints.
                                    If FatoraPayDocumentType <= 0 OrElse FatoraPayShraID <= 0 Then
                                        frm.Dispose()
                                        XtraMessageBox.Show("لا توجد فاتورة مرتبطة محفوظة للطباعة. أنشئها واحفظها من الإجراء المخصص أولًا.", "طباعة النسخة المحفوظة", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                                        Return
                                    End If
                                    frm.MinimizeBox = False
                                    ' Output permission is checked before the dialog opens; a
                                    ' refusal disposes the form without a message.
                                    If Not IsSavedInvoicePrintOutputAllowed(CurrentReadContext, True) Then
                                        frm.Dispose()
                                        Return
                                    End If
                                    frm.ShowDialog(Me)
                                    frm.Dispose()
                                    Return

                                End If
                            End If

                        End If
                    End If


                    ' The price-free branch is taken for a delivery-note call, for the
                    ' delivery-note button, for a user without the ShowSarPay legacy field, or
                    ' when the order workflow hides prices for this base type.
                    If IsPrintTaslem OrElse (BTn IsNot Nothing AndAlso BTn.Name = BtnPrintTaslem.Name) OrElse Not SilaPermissionEvaluator.CanExecuteLegacyField("ShowSarPay") OrElse OrderWfPermitPricesHidden(CurrentReadContext.BaseType) Then


                        ' With Sheet_StopFatoraHaraka on, base types 1 to 4 print the linked
                        ' document instead. The query looks the other way round: it finds the
                        ' latest non-deleted invoice whose FatoraPayShraID points at this one, and
                        ' opens it as form type 15 (from 1 or 4) or 16 (from 2 or 3).
                        If Sheet_StopFatoraHaraka AndAlso (CurrentReadContext.BaseType = 1 Or CurrentReadContext.BaseType = 4 Or CurrentReadContext.BaseType = 2 Or CurrentReadContext.BaseType = 3) Then

                            Dim FatoraID As Integer = 0
                            Dim FatoraDocumentType As Integer = 0
                            Dim ShraDT As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection("SELECT FatoraID, DocumentType FROM TblFatora WHERE FatoraPayShraID=" & CurrentFatoraId & " AND FatoraDocumentType=" & CurrentReadContext.Journal.DocumentType & " AND Del<>1 ORDER BY FatoraID DESC", InvoiceMinimumRowHeight, CurrentReadContext.Journal.ConnectionString)
                            If Not IsNothing(ShraDT) Then
                                If ShraDT.Rows.Count > 0 Then
                                    FatoraID = OBJ.ToDec(ShraDT.Rows(0).Item("FatoraID"))
                                    FatoraDocumentType = OBJ.ToDec(ShraDT.Rows(0).Item("DocumentType"))
                                End If
                            End If
                            Dim frm As New FrmFatora

                            If CurrentReadContext.BaseType = 1 Or CurrentReadContext.BaseType = 4 Then
                                frm.FormType_Number = "15"

                            ElseIf CurrentReadContext.BaseType = 2 Or CurrentReadContext.BaseType = 3 Then
                                frm.FormType_Number = "16"

                            End If


                            frm.DocumentType_Sheet = FatoraDocumentType
                            frm.SelectedFatoraID = FatoraID
                            If FatoraDocumentType <= 0 OrElse FatoraID <= 0 Then
                                frm.Dispose()
                                XtraMessageBox.Show("لا توجد فاتورة مرتبطة محفوظة للطباعة. أنشئها واحفظها من الإجراء المخصص أولًا.", "طباعة النسخة المحفوظة", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                                Return
                            End If
                            frm.MinimizeBox = False
                            If Not IsSavedInvoicePrintOutputAllowed(CurrentReadContext, True) Then
                                frm.Dispose()
                                Return
                            End If
                            frm.ShowDialog(Me)
                            frm.Dispose()
                            Return
                        Else

                            Dim AddedStr As String = ""

                            ' Otherwise the layout becomes a permit. The title gets the
                            ' disbursement prefix for types 1, 4, 5, 17 and 14, the receipt prefix
                            ' for 2, 3 and 6, and no prefix for other types.
                            If CurrentReadContext.BaseType = 1 Or CurrentReadContext.BaseType = 4 Or CurrentReadContext.BaseType = 5 Or CurrentReadContext.BaseType = 17 Or CurrentReadContext.BaseType = 14 Then
                                AddedStr = "إذن صـرف - "
                            ElseIf CurrentReadContext.BaseType = 2 Or CurrentReadContext.BaseType = 3 Or CurrentReadContext.BaseType = 6 Then
                                AddedStr = "إذن استلام - "
                            End If
                            Dim HistoryMSg
                            ' History is written before any output. If AddSavedInvoicePrintHistory
                            ' fails, the call returns and nothing prints.
                            If OBJ.ToDec(FatoraID.Text) <> 0 Then
                                HistoryMSg = "طباعة " & AddedStr & "[ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  عند الساعة: " & Now & " "
                                If Not AddSavedInvoicePrintHistory(CurrentReadContext, "طباعة فاتورة", HistoryMSg) Then
                                    Return
                                End If
                            End If
                            FatoraRep.Parameters("ReportTitel").Value = AddedStr & LblTitel.Text
                            ' The totals table is hidden. The price and sum columns are relabelled
                            ' as notes and inventory and given a single-space format string, so
                            ' their bound values do not show.
                            FatoraRep.XrTableTotal.Visible = False
                            FatoraRep.XrTableSar.Text = "ملاحظــات"
                            FatoraRep.XrTableSum.Text = "الجــرد"
                            FatoraRep.XrSar.TextFormatString = " "
                            FatoraRep.XrSum.TextFormatString = " "

                            ' GetValue with a creation callback makes sure this report has an
                            ' entry in the context's PriceSuppressedOutputs. The returned object
                            ' is not used here.
                            CurrentReadContext.PriceSuppressedOutputs.GetValue(FatoraRep, Function(unused) New Object())

                            ' Manufacturing invoices (type 14) hide the account block and take the
                            ' delivery header info here; the priced branch uses the production
                            ' header info instead.
                            If CurrentReadContext.BaseType = 14 Then
                                FatoraRep.XrHesabInfo.Visible = False
                                ApplyManufacturingPrintHeader(FatoraRep, printSnapshot.EntajTaslemInfo)
                            End If
                        End If
                    Else
                        If CurrentReadContext.BaseType = 14 Then
                            FatoraRep.XrHesabInfo.Visible = False
                            ApplyManufacturingPrintHeader(FatoraRep, printSnapshot.EntajInfo)
                        End If
                        ' In the priced branch the history message has no permit prefix, and its
                        ' category text carries trailing spaces.
                        If OBJ.ToDec(FatoraID.Text) <> 0 Then
                            Dim HistoryMSg = "طباعة [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  عند الساعة: " & Now & " "
                            If Not AddSavedInvoicePrintHistory(CurrentReadContext, "طباعة فاتورة  ", HistoryMSg) Then
                                Return
                            End If
                        End If
                    End If

                    ' Extra info is appended after both branches, so it follows the tree info on
                    ' priced and price-free prints alike.
                    FatoraRep.Parameters("TreeInfo").Value &= BuildFatoraPrintExtraInfo(printSnapshot)

                    ' Paper switches to A5 only when CopyCnt is 1, which means combo index 1
                    ' outside a retry.
                    If CopyCnt = 1 Then
                        FatoraRep.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A5
                    End If

                    ' Output policy and state mark are applied before CreateDocument, so a policy
                    ' refusal returns before any document is built. Both are applied again before
                    ' each output below, and the preview paths rebuild the document after that.
                    If Not ApplySavedInvoiceOutputPolicy(FatoraRep, CurrentReadContext) Then Return
                    VelratoDocumentStateMark.ApplyToReport(FatoraRep, Me)
                    FatoraRep.CreateDocument()

                    ' AutoFitToPagesWidth=1 scales the generated document to fit one page wide.
                    FatoraRep.PrintingSystem.Document.AutoFitToPagesWidth = 1


                    ' Direct output is chosen when Sheet_PrintFatoraDirect is 1, or when e is
                    ' Nothing outside a delivery-note call. Example: the nested delivery-note call
                    ' passes on the caller's e, so with e Nothing and the setting 0 it opens the
                    ' preview instead of printing.
                    If Sheet_PrintFatoraDirect = 1 OrElse (IsNothing(e) And Not IsPrintTaslem) Then
                        ' Within direct mode, a left click or null e prints and a right click
                        ' previews; any other mouse button does neither.
                        If IsNothing(e) OrElse e.Button = MouseButtons.Left Then

                            FatoraRep.PrintingSystem.ShowPrintStatusDialog = False
                            FatoraRep.PrintingSystem.ShowMarginsWarning = False
                            If Not ApplySavedInvoiceOutputPolicy(FatoraRep, CurrentReadContext) Then Return
                            VelratoDocumentStateMark.ApplyToReport(FatoraRep, Me)
                            ' Direct printing goes to the default printer through
                            ' PrintReportGuarded, with the snapshot and context and with no status
                            ' dialog or margin warning.
                            PrintReportGuarded(FatoraRep, DefPrinterName, printSnapshot, CurrentReadContext, "Invoice.DirectPrint")


                        ElseIf e.Button = MouseButtons.Right Then

                            ' The preview sets title, number, account and mobile number on the
                            ' shared FrmReport instance. The output permission is checked just
                            ' before ShowDialog, so a refusal happens after the document is built.
                            FatoraRep.DisplayName = LblTitel.Text & " رقـم " & printSnapshot.FatoraID
                            FrmReport.DocumentTitel = FatoraRep.Parameters("ReportTitel").Value & " رقـم "
                            FrmReport.DocumentNo = printSnapshot.DisplayNo
                            FrmReport.HesabNum = printSnapshot.TreeID
                            FrmReport.reciver_number = printSnapshot.MobileNo
                            If Not ApplySavedInvoiceOutputPolicy(FatoraRep, CurrentReadContext) Then Return
                            VelratoDocumentStateMark.ApplyToReport(FatoraRep, Me)
                            FatoraRep.CreateDocument()

                            FrmReport.docViewer.DocumentSource = FatoraRep
                            FrmReport.docViewer.Refresh()

                            FatoraRep.PrintingSystem.Document.AutoFitToPagesWidth = 1
                            If Not IsSavedInvoicePrintOutputAllowed(CurrentReadContext, True) Then Return
                            FrmReport.ShowDialog()

                        End If
                    Else

                        ' Without direct mode, every click opens the preview, a left click
                        ' included.
                        FatoraRep.DisplayName = LblTitel.Text & " رقـم " & printSnapshot.FatoraID
                        FrmReport.DocumentTitel = FatoraRep.Parameters("ReportTitel").Value & " رقـم "
                        FrmReport.DocumentNo = printSnapshot.DisplayNo
                        FrmReport.HesabNum = printSnapshot.TreeID
                        FrmReport.reciver_number = printSnapshot.MobileNo
                        If Not ApplySavedInvoiceOutputPolicy(FatoraRep, CurrentReadContext) Then Return
                        VelratoDocumentStateMark.ApplyToReport(FatoraRep, Me)
                        FatoraRep.CreateDocument()
                        FrmReport.docViewer.DocumentSource = FatoraRep
                        FrmReport.docViewer.Refresh()

                        If Not IsSavedInvoicePrintOutputAllowed(CurrentReadContext, True) Then Return
                        FrmReport.ShowDialog()

                    End If


                ElseIf Sheet_ShowCysarex = 1 Then
                    ' The Cysarex layout goes through the same steps as RptFatora, with its own
                    ' report class and saved layout name. The barcode-column swap is not applied
                    ' to it.
                    Dim reportName As String = "RptFatora_Cysarex"
                    Dim layoutDocumentType As Integer = CInt(CurrentReadContext.Journal.DocumentType)
                    Dim FatoraRep As New RptFatora_Cysarex()
                    Dim savedLayoutBytes As Byte() = Await FrmReportsDesigner.LoadLayoutXmlBytesReadOnlyCapturedAsync(reportName, layoutDocumentType, CurrentReadContext.Journal.ConnectionString)
                    If IsFatoraFormUnavailableForPrint() Then Return
                    FrmReportsDesigner.ApplyLayoutFromXmlBytes(FatoraRep, savedLayoutBytes)
                    Dim innerXfr As String = ""
                    If CurrentReadContext.BaseType = 10 Then
                        innerXfr &= " AND b.KmiaPay<>0"
                    End If
                    Dim printFilter As String = "AND (HideRow=0 OR HideRow IS NULL) " & innerXfr
                    Dim printQuery As String = BuildFatoraPrintQuery(AddedPrint, CurrentFatoraId, CurrentReadContext.Journal.DocumentType, printFilter, True)
                    Dim FatoraDT As DataTable = Await ReadSavedInvoicePrintRowsAsync(printQuery, CurrentReadContext)
                    If IsFatoraFormUnavailableForPrint() Then Return
                    If VelratoStartupPerformanceSwitches.CashierPrintRecovery AndAlso FatoraDT Is Nothing Then Return
                    ' Both layouts are bound to rows from the same query and filter, so the
                    ' Cysarex layout receives the same columns.
                    If IsNothing(FatoraDT) OrElse FatoraDT.Rows.Count = 0 Then Return
                    FatoraRep.DataSource = FatoraDT
                    Dim printSnapshot As FatoraPrintSnapshot = BuildFatoraPrintSnapshot(FatoraDT)
                    printSnapshot.AdmissionNoText = Await ReadPrintAdmissionNoAsync(printSnapshot.FatoraID, CurrentReadContext)
                    If IsFatoraFormUnavailableForPrint() Then Return
                    If printSnapshot.TreeID = 0 Then
                        CurrentReadContext.BalanceOmitted = True
                    End If
                    If SarIs = True Then
                        CurrCurrency = SysCurrName
                        treetype = "   |   " & printSnapshot.CurrDisplayName
                        If Not ChHideTreeMelsavel.Checked AndAlso printSnapshot.TreeID <> 0 Then
                            CurrTreeMelsavel = Await GetPrintableTreeMelsavelAsync(printSnapshot.TreeID, SysCurrID, CurrentReadContext)
                            If IsFatoraFormUnavailableForPrint() Then Return
                        End If
                    Else

                        CurrCurrency = printSnapshot.CurrName
                        If Not ChHideTreeMelsavel.Checked AndAlso printSnapshot.TreeID <> 0 Then
                            CurrTreeMelsavel = Await GetPrintableTreeMelsavelAsync(printSnapshot.TreeID, printSnapshot.CurrID, CurrentReadContext)
                            If IsFatoraFormUnavailableForPrint() Then Return
                        End If
                    End If

                    '****************************  قراءة البيانات ******************************
                    Dim ShowTreeName As String = ""
                    Dim ShowSubTitel As String = ""
                    Dim ShowTreeAdress As String = ""
                    Dim ShowTitel_2 As String = ""
                    Dim ShowSubTitel_2 As String = ""
                    Dim ShowAdress_2 As String = ""
                    Dim ShowNote As String = ""
                    Dim LogoSetting As String = ""
                    Dim ImagePath As String = ""
                    Dim UserSingPath As String
                    Dim dt2 As DataTable = GetFatoraInfoTable(CurrentReadContext)
                    If Not IsNothing(dt2) Then
                        If dt2.Rows.Count > 0 Then
                            ShowTreeName = dt2.Rows(0).Item("Titel").ToString
                            ShowSubTitel = dt2.Rows(0).Item("SubTitel").ToString
                            ShowTreeAdress = dt2.Rows(0).Item("Adress").ToString
                            ShowTitel_2 = dt2.Rows(0).Item("Titel_2").ToString
                            ShowSubTitel_2 = dt2.Rows(0).Item("SubTitel_2").ToString
                            ShowAdress_2 = dt2.Rows(0).Item("Adress_2").ToString
                            If Not Sheet_FatoraBottomNote = "" Then
                                ShowNote = Sheet_FatoraBottomNote
                            Else
                                ShowNote = dt2.Rows(0).Item("Note").ToString
                            End If
                            LogoSetting = OBJ.ToDec(dt2.Rows(0).Item("LogoSetting"))
                            ImagePath = dt2.Rows(0).Item("ImagePath").ToString
                        End If
                    End If
                    FatoraRep.Logo.ImageUrl = Application.StartupPath & "\rsc\" & ImagePath
                    FatoraRep.Parameters("FatoraTitel").Value = ShowTreeName
                    FatoraRep.Parameters("FatoraSubTitel").Value = ShowSubTitel
                    FatoraRep.Parameters("Adress").Value = ShowTreeAdress
                    FatoraRep.Parameters("FatoraTitel_2").Value = ShowTitel_2
                    FatoraRep.Parameters("FatoraSubTitel_2").Value = ShowSubTitel_2
                    FatoraRep.Parameters("Adress_2").Value = ShowAdress_2
                    FatoraRep.Parameters("Note").Value = ShowNote
                    If LogoSetting = "" Then
                    ElseIf LogoSetting = 0 Then
                        FatoraRep.Logo.ImageAlignment = ImageAlignment.MiddleCenter
                    ElseIf LogoSetting = 1 Then
                        FatoraRep.Logo.ImageAlignment = ImageAlignment.MiddleRight
                    ElseIf LogoSetting = 2 Then
                        FatoraRep.Logo.ImageAlignment = ImageAlignment.MiddleLeft

                    End If
                    UserSingPath = GetUserSignPath(OBJ.ToDec(User), CurrentReadContext.Journal.ConnectionString)
                    FatoraRep.UserSingImage.ImageUrl = Application.StartupPath & "\rsc\" & UserSingPath
                    If UserSingPath <> "" Then FatoraRep.XrLabelUserSing.Visible = False
                    FatoraRep.Parameters("DocumentSing").Value = Sheet_DocumentSing
                    If Sheet_DocumentSing <> "" Then
                        FatoraRep.UserSingImage.ImageUrl = ""
                        FatoraRep.XrLabelUserSing.Visible = False
                    End If
                    FatoraRep.Parameters("ReportTitel").Value = LblTitel.Text
                    FatoraRep.Parameters("UserName").Value = UserCaption
                    If CurrentReadContext.BaseType = 1 Or CurrentReadContext.BaseType = 2 Or CurrentReadContext.BaseType = 3 Or CurrentReadContext.BaseType = 4 Or CurrentReadContext.BaseType = 13 Then
                        FatoraRep.Parameters("FatoraType").Value = printSnapshot.FatoraTypeText
                    End If
                    FatoraRep.Parameters("TreeName").Value = printSnapshot.TreeName
                    FatoraRep.Parameters("FatoraNote").Value = printSnapshot.FatoraNote
                    FatoraRep.Parameters("FatoraPCs").Value = printSnapshot.FatoraPCs
                    RegisterSavedInvoiceNumberOutput(FatoraRep, CurrentReadContext, printSnapshot.CurrFatoraAlsafy, InvoiceQuantityNumberFallback(FatoraDT))
                    FatoraRep.Parameters("CharTotal").Value = VelratoNumberDisplayHooks.AmountWords(CurrentReadContext.NumberFormats, printSnapshot.CurrFatoraAlsafy, CurrCurrency, "جزء", Function(amount, currency, part) OBJ.NumericStrings(amount, currency, part))
                    FatoraRep.Parameters("TreeInfo").Value = BuildFatoraPrintTreeInfo(printSnapshot, CurrCurrency, treetype)
                    If OBJ.ToDec(CurrTreeMelsavel) >= 0 Then
                        FatoraRep.Parameters("LblTreeMelsavel").Value = "الرصيد عليكـم عند طباعة الفاتورة : [ " & CurrTreeMelsavel & " ] " & CurrCurrency
                        FatoraRep.XrLblTreeMelsavel.ForeColor = Color.Red
                    ElseIf OBJ.ToDec(CurrTreeMelsavel) < 0 Then
                        FatoraRep.Parameters("LblTreeMelsavel").Value = "الرصيد لـكـم عند طباعة الفاتورة : [ " & CurrTreeMelsavel & " ] " & CurrCurrency
                        FatoraRep.XrLblTreeMelsavel.ForeColor = Color.Green
                    End If
                    If CurrentReadContext.BaseType = 5 Or CurrentReadContext.BaseType = 17 Or ChHideTreeMelsavel.Checked = True Then
                        FatoraRep.Parameters("LblTreeMelsavel").Value = ""
                    End If
                    If Not IsNothing(UserDr) Then
                        If Not IsNothing(BTn) Then
                            If BTn.Name = BtnPrint.Name Then

                                If CurrentReadContext.BaseType = 15 Or CurrentReadContext.BaseType = 16 Then
                                    Dim FatoraPayShraID As Integer = 0
                                    Dim FatoraPayDocumentType As Integer = 0
                                    Dim ShraDT = VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection("SELECT FatoraPayShraID, FatoraDocumentType FROM TblFatora WHERE FatoraID=" & CurrentFatoraId & " AND DocumentType=" & CurrentReadContext.Journal.DocumentType & " AND Del<>1 ORDER BY FatoraID DESC", InvoiceMinimumRowHeight, CurrentReadContext.Journal.ConnectionString)
                                    If Not IsNothing(ShraDT) Then
                                        If ShraDT.Rows.Count > 0 Then
                                            FatoraPayShraID = OBJ.ToDec(ShraDT.Rows(0).Item("FatoraPayShraID"))
                                            FatoraPayDocumentType = OBJ.ToDec(ShraDT.Rows(0).Item("FatoraDocumentType"))
                                        End If
                                    End If
                                    Dim frm As New FrmFatora
                                    If CurrentReadContext.BaseType = 15 Then
                                        frm.FormType_Number = "1"

                                    ElseIf CurrentReadContext.BaseType = 16 Then
                                        frm.FormType_Number = "2"

                                    End If

                                    frm.DocumentType_Sheet = FatoraPayDocumentType
                                    frm.SelectedFatoraID = FatoraPayShraID
                                    If FatoraPayDocumentType <= 0 OrElse FatoraPayShraID <= 0 Then
                                        frm.Dispose()
                                        XtraMessageBox.Show("لا توجد فاتورة مرتبطة محفوظة للطباعة. أنشئها واحفظها من الإجراء المخصص أولًا.", "طباعة النسخة المحفوظة", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                                        Return
                                    End If
                                    frm.MinimizeBox = False
                                    If Not IsSavedInvoicePrintOutputAllowed(CurrentReadContext, True) Then
                                        frm.Dispose()
                                        Return
                                    End If
                                    frm.ShowDialog(Me)
                                    frm.Dispose()
                                    Return

                                End If
                            End If

                        End If
                    End If

                    If IsPrintTaslem OrElse (BTn IsNot Nothing AndAlso BTn.Name = BtnPrintTaslem.Name) OrElse Not SilaPermissionEvaluator.CanExecuteLegacyField("ShowSarPay") OrElse OrderWfPermitPricesHidden(CurrentReadContext.BaseType) Then
                        If Sheet_StopFatoraHaraka AndAlso (CurrentReadContext.BaseType = 1 Or CurrentReadContext.BaseType = 4 Or CurrentReadContext.BaseType = 2 Or CurrentReadContext.BaseType = 3) Then
                            Dim FatoraID As Integer = 0
                            Dim FatoraDocumentType As Integer = 0
                            Dim ShraDT As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection("SELECT FatoraID, DocumentType FROM TblFatora WHERE FatoraPayShraID=" & CurrentFatoraId & " AND FatoraDocumentType=" & CurrentReadContext.Journal.DocumentType & " AND Del<>1 ORDER BY FatoraID DESC", InvoiceMinimumRowHeight, CurrentReadContext.Journal.ConnectionString)
                            If Not IsNothing(ShraDT) Then
                                If ShraDT.Rows.Count > 0 Then
                                    FatoraID = OBJ.ToDec(ShraDT.Rows(0).Item("FatoraID"))
                                    FatoraDocumentType = OBJ.ToDec(ShraDT.Rows(0).Item("DocumentType"))
                                End If
                            End If
                            Dim frm As New FrmFatora

                            If CurrentReadContext.BaseType = 1 Or CurrentReadContext.BaseType = 4 Then
                                frm.FormType_Number = "15"

                            ElseIf CurrentReadContext.BaseType = 2 Or CurrentReadContext.BaseType = 3 Then
                                frm.FormType_Number = "16"

                            End If


                            frm.DocumentType_Sheet = FatoraDocumentType
                            frm.SelectedFatoraID = FatoraID
                            If FatoraDocumentType <= 0 OrElse FatoraID <= 0 Then
                                frm.Dispose()
                                XtraMessageBox.Show("لا توجد فاتورة مرتبطة محفوظة للطباعة. أنشئها واحفظها من الإجراء المخصص أولًا.", "طباعة النسخة المحفوظة", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                                Return
                            End If
                            frm.MinimizeBox = False
                            If Not IsSavedInvoicePrintOutputAllowed(CurrentReadContext, True) Then
                                frm.Dispose()
                                Return
                            End If
                            frm.ShowDialog(Me)
                            frm.Dispose()
                            Return
                        Else

                            Dim AddedStr As String = ""

                            If CurrentReadContext.BaseType = 1 Or CurrentReadContext.BaseType = 4 Or CurrentReadContext.BaseType = 5 Or CurrentReadContext.BaseType = 17 Or CurrentReadContext.BaseType = 14 Then
                                AddedStr = "إذن صـرف - "
                            ElseIf CurrentReadContext.BaseType = 2 Or CurrentReadContext.BaseType = 3 Or CurrentReadContext.BaseType = 6 Then
                                AddedStr = "إذن استلام - "
                            End If

                            Dim HistoryMSg
                            If OBJ.ToDec(FatoraID.Text) <> 0 Then
                                HistoryMSg = "طباعة " & AddedStr & "[ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  عند الساعة: " & Now & " "
                                If Not AddSavedInvoicePrintHistory(CurrentReadContext, "طباعة فاتورة", HistoryMSg) Then
                                    Return
                                End If
                            End If

                            FatoraRep.Parameters("ReportTitel").Value = AddedStr & LblTitel.Text
                            FatoraRep.XrTableTotal.Visible = False
                            FatoraRep.XrTableSar.Text = "ملاحظــات"
                            FatoraRep.XrTableSum.Text = "الجــرد"
                            FatoraRep.XrSar.TextFormatString = " "
                            FatoraRep.XrSum.TextFormatString = " "

                            CurrentReadContext.PriceSuppressedOutputs.GetValue(FatoraRep, Function(unused) New Object())

                            If CurrentReadContext.BaseType = 14 Then
                                FatoraRep.XrHesabInfo.Visible = False
                                ApplyManufacturingPrintHeader(FatoraRep, printSnapshot.EntajTaslemInfo)
                            End If
                        End If
                    Else
                        If CurrentReadContext.BaseType = 14 Then
                            FatoraRep.XrHesabInfo.Visible = False
                            ApplyManufacturingPrintHeader(FatoraRep, printSnapshot.EntajInfo)
                        End If
                        If OBJ.ToDec(FatoraID.Text) <> 0 Then
                            Dim HistoryMSg = "طباعة [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  عند الساعة: " & Now & " "
                            If Not AddSavedInvoicePrintHistory(CurrentReadContext, "طباعة فاتورة  ", HistoryMSg) Then
                                Return
                            End If
                        End If
                    End If

                    FatoraRep.Parameters("TreeInfo").Value &= BuildFatoraPrintExtraInfo(printSnapshot)
                    If CopyCnt = 1 Then
                        FatoraRep.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A5
                    End If

                    If Not ApplySavedInvoiceOutputPolicy(FatoraRep, CurrentReadContext) Then Return
                    VelratoDocumentStateMark.ApplyToReport(FatoraRep, Me)
                    FatoraRep.CreateDocument()
                    FatoraRep.PrintingSystem.Document.AutoFitToPagesWidth = 1
                    If Sheet_PrintFatoraDirect = 1 OrElse (IsNothing(e) And Not IsPrintTaslem) Then
                        If IsNothing(e) OrElse e.Button = MouseButtons.Left Then
                            FatoraRep.PrintingSystem.ShowPrintStatusDialog = False
                            FatoraRep.PrintingSystem.ShowMarginsWarning = False
                            If Not ApplySavedInvoiceOutputPolicy(FatoraRep, CurrentReadContext) Then Return
                            VelratoDocumentStateMark.ApplyToReport(FatoraRep, Me)
                            PrintReportGuarded(FatoraRep, DefPrinterName, printSnapshot, CurrentReadContext, "Invoice.DirectPrint")
                        ElseIf e.Button = MouseButtons.Right Then
                            FatoraRep.DisplayName = LblTitel.Text & " رقـم " & printSnapshot.FatoraID
                            FrmReport.DocumentTitel = FatoraRep.Parameters("ReportTitel").Value & " رقـم "
                            FrmReport.DocumentNo = printSnapshot.DisplayNo
                            FrmReport.HesabNum = printSnapshot.TreeID
                            FrmReport.reciver_number = printSnapshot.MobileNo
                            If Not ApplySavedInvoiceOutputPolicy(FatoraRep, CurrentReadContext) Then Return
                            VelratoDocumentStateMark.ApplyToReport(FatoraRep, Me)
                            FatoraRep.CreateDocument()
                            FrmReport.docViewer.DocumentSource = FatoraRep
                            FrmReport.docViewer.Refresh()

                            FatoraRep.PrintingSystem.Document.AutoFitToPagesWidth = 1
                            If Not IsSavedInvoicePrintOutputAllowed(CurrentReadContext, True) Then Return
                            FrmReport.ShowDialog()
                        End If
                    Else
                        FatoraRep.DisplayName = LblTitel.Text & " رقـم " & printSnapshot.FatoraID
                        FrmReport.DocumentTitel = FatoraRep.Parameters("ReportTitel").Value & " رقـم "
                        FrmReport.DocumentNo = printSnapshot.DisplayNo
                        FrmReport.HesabNum = printSnapshot.TreeID
                        FrmReport.reciver_number = printSnapshot.MobileNo
                        If Not ApplySavedInvoiceOutputPolicy(FatoraRep, CurrentReadContext) Then Return
                        VelratoDocumentStateMark.ApplyToReport(FatoraRep, Me)
                        FatoraRep.CreateDocument()
                        FrmReport.docViewer.DocumentSource = FatoraRep
                        FrmReport.docViewer.Refresh()
                        If Not IsSavedInvoicePrintOutputAllowed(CurrentReadContext, True) Then Return
                        FrmReport.ShowDialog()
                    End If

                End If

                '====================================طباعة تسلـــم مع الطباعة OR بالسهم الاخضر===========================
                If Not IsPrintTaslem AndAlso (IsNothing(BTn) OrElse BTn.Name <> BtnPrintTaslem.Name) AndAlso Sheet_PrintFatoraTaslem = 1 Then

                    If GetPrintDecimal(CurrentReadContext.SavedHeaderRow, "FatoraPrinted", 0D) = 0 Then

                        ' The nested call skips the reentry guard and cannot recurse again,
                        ' because its own IsPrintTaslem is True.
                        Await PrintInvoiceSnapshotAsync(sender, e, True)
                        If IsPrintTaslem Then Return
                    End If

                    ' The printed stamp is written whether or not the note was needed.
                    Await StampSavedInvoicePrintedAsync(CurrentReadContext, True)
                End If

            ElseIf OBJ.ToDec(CopyCnt) = 2 Then


                ' Only a sender that is not a button, BtnPrint or BtnPrint_Recipt continues. Any
                ' other button reaches the end of the Try with nothing printed.
                If (Not IsNothing(BTn)) AndAlso Not (BTn.Name = BtnPrint.Name Or BTn.Name = BtnPrint_Recipt.Name) Then
                Else

                    ' Batch mode needs the CashierPrintRecovery switch and a POS, restaurant or
                    ' retry print. In that mode failures are collected in the batch, and
                    ' cashierReadContext keeps the context for the outcome report in Finally.
                    If VelratoStartupPerformanceSwitches.CashierPrintRecovery AndAlso (Sheet_Fatora_POS = 1 OrElse Sheet_Fatora_Resturant = 1 OrElse _cashierReceiptRetry) Then
                        cashierPrintBatch = New CashierPrintBatch()
                        cashierReadContext = CurrentReadContext
                    End If
                    ' AddedFatoraNote holds the most recent edit or repeat notice text so that the
                    ' kitchen and bar tickets after it can show it. Both permissions default to 1
                    ' and are narrowed only in restaurant mode with a non-zero user.
                    Dim AddedFatoraNote As String = ""
                    Dim AllwPrintFatora As Integer = 1
                    Dim AllwPrintTalabya As Integer = 1
                    Dim EditNoticeSent As Boolean
                    If Sheet_Fatora_Resturant = 1 Then
                        If OBJ.ToDec(User) <> 0 Then
                            ' In batch mode without a user row, both permissions become 0: the
                            ' receipt prints only through BtnPrint_Recipt, and no kitchen or bar
                            ' tickets go out. Outside batch mode the permissions are read from the
                            ' user row.
                            If Not cashierPrintBatch Is Nothing AndAlso UserDr Is Nothing Then
                                AllwPrintFatora = 0
                                AllwPrintTalabya = 0

                            Else
                                AllwPrintFatora = CInt(UserDr("AllowPrintFatora"))
                                AllwPrintTalabya = CInt(UserDr("AllowPrintTalabya"))
                            End If

                        End If
                    End If

                    ' FatoraPrinted from the header row loaded before printing. Later sections
                    ' read it again from the table, because stamps written during this call are
                    ' not in that row.
                    Dim IsPrinted = GetPrintDecimal(CurrentReadContext.SavedHeaderRow, "FatoraPrinted", 0D)


                    ' For an automatic restaurant print (null e) by a user allowed to send orders,
                    ' and not a retry, an invoice already printed asks for confirmation; answering
                    ' No ends the call.
                    If _cashierReceiptRetry = False AndAlso IsNothing(e) AndAlso Sheet_Fatora_Resturant = 1 AndAlso AllwPrintTalabya = 1 Then

                        If IsPrinted = 1 Or (AllwPrintFatora = 0 And AllwPrintTalabya = 0) Then
                            If XtraMessageBox.Show("هـل تريد طبـاعة الفاتـورة مرة أخرى ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = vbNo Then
                                Return
                            End If

                        End If

                        If Sheet_Fatora_Resturant = 1 Then
                            If IsPrinted = 1 Then
                                ' Reprinting an already printed restaurant invoice first sends an
                                ' order-edited notice to each kitchen and bar printer its lines
                                ' use. The rows are read with an empty filter instead of the
                                ' HideRow filter and kept in the form field TempFatroaDT, which
                                ' the repeat-notice step reuses.
                                TempFatroaDT = Await ReadSavedInvoicePrintRowsAsync(BuildFatoraPrintQuery("", CurrentFatoraId, CurrentReadContext.Journal.DocumentType, "", False), CurrentReadContext)
                                If IsFatoraFormUnavailableForPrint() Then Return
                                If Not cashierPrintBatch Is Nothing AndAlso TempFatroaDT Is Nothing Then
                                    Return
                                End If

                                Dim editSnapshot As FatoraPrintSnapshot = BuildFatoraPrintSnapshot(TempFatroaDT)
                                ' The printer map resolves each ItemID to its kitchen and bar
                                ' printers once, and TalabyaPrinterOf and BarPrinterOf look each
                                ' row up in it.
                                Dim editPrinterMap As Dictionary(Of Long, SilaTalabyaPrintPlanner.EffectivePrinterPair) = ReadSavedInvoicePrinterMap(CurrentReadContext, TempFatroaDT)
                                Dim EditTalbia As String = ""
                                Dim EditTalbiaAdded As String = ""
                                Dim EditBar As String = ""
                                Dim EditBarAdded As String = ""
                                Dim i As Integer
                                ' One notice per distinct printer: printer names already sent are
                                ' joined into EditTalbiaAdded and checked with Contains. Example:
                                ' lines on K1, K1 and K2 send one notice to K1 at row 0 and one to
                                ' K2 at row 2. A printer that fails ShouldPrintTicket gets
                                ' nothing.
                                For i = 0 To TempFatroaDT.Rows.Count - 1
                                    EditTalbia = SilaTalabyaPrintPlanner.TalabyaPrinterOf(editPrinterMap, OBJ.ToDec(TempFatroaDT.Rows(i).Item("ItemID")))
                                    If i = 0 AndAlso SilaTalabyaPrintPlanner.ShouldPrintTicket(EditTalbia) Then
                                        Dim EditTalbiahRep As New RptMessage()
                                        EditTalbiahRep.DataSource = Nothing
                                        EditTalbiahRep.PrinterName = EditTalbia
                                        EditTalbiahRep.Parameters("TalabyaNo").Value = editSnapshot.TalabyaID
                                        EditTalbiahRep.Parameters("Message").Value = "تم التعديل على الطلبية"
                                        AddedFatoraNote = EditTalbiahRep.Parameters("Message").Value
                                        ' If PrintCashierTicket reports failure the call returns,
                                        ' which skips the receipt and tickets; Finally still
                                        ' reports the batch.
                                        If Not PrintCashierTicket(EditTalbiahRep, CurrentReadContext, cashierPrintBatch, "رسالة المطبخ", "Invoice.KitchenEditNotice") Then
                                            Return
                                        End If
                                        EditTalbiaAdded &= " " & EditTalbia
                                    End If
                                    If Not EditTalbiaAdded.Contains(EditTalbia) AndAlso SilaTalabyaPrintPlanner.ShouldPrintTicket(EditTalbia) Then
                                        Dim EditTalbiahRep As New RptMessage()
                                        EditTalbiahRep.DataSource = Nothing
                                        EditTalbiahRep.PrinterName = EditTalbia
                                        EditTalbiahRep.Parameters("TalabyaNo").Value = editSnapshot.TalabyaID
                                        EditTalbiahRep.Parameters("Message").Value = "تم التعديل على الطلبية"
                                        AddedFatoraNote = EditTalbiahRep.Parameters("Message").Value
                                        If Not PrintCashierTicket(EditTalbiahRep, CurrentReadContext, cashierPrintBatch, "رسالة المطبخ", "Invoice.KitchenEditNotice") Then
                                            Return
                                        End If
                                        EditTalbiaAdded &= " " & EditTalbia
                                    End If

                                Next

                                ' Outside batch mode the printed stamp is written at once with
                                ' False. In batch mode EditNoticeSent records that the edit
                                ' notices went out, which later stops the repeat notices.
                                If cashierPrintBatch Is Nothing Then
                                    Await StampSavedInvoicePrintedAsync(CurrentReadContext, False)
                                Else
                                    EditNoticeSent = True
                                End If

                                ' Bar printers get the same once-per-printer notice, on a message
                                ' layout switched to its bar label with a combined-order title.
                                For i = 0 To TempFatroaDT.Rows.Count - 1
                                    EditBar = SilaTalabyaPrintPlanner.BarPrinterOf(editPrinterMap, OBJ.ToDec(TempFatroaDT.Rows(i).Item("ItemID")))
                                    If i = 0 AndAlso SilaTalabyaPrintPlanner.ShouldPrintTicket(EditBar) Then
                                        Dim EditBarRep As New RptMessage()
                                        EditBarRep.XrLabelTalabya.Visible = False
                                        EditBarRep.XrLabelBar.Visible = True
                                        EditBarRep.Parameters("ReportTitel").Value = " طـلبيـة مجمعة "
                                        EditBarRep.DataSource = Nothing
                                        EditBarRep.PrinterName = EditBar
                                        EditBarRep.Parameters("TalabyaNo").Value = editSnapshot.TalabyaID
                                        EditBarRep.Parameters("Message").Value = "تم التعديل على الطلبية"
                                        AddedFatoraNote = EditBarRep.Parameters("Message").Value
                                        If Not PrintCashierTicket(EditBarRep, CurrentReadContext, cashierPrintBatch, "رسالة البار", "Invoice.BarEditNotice") Then
                                            Return
                                        End If
                                        EditBarAdded &= " " & EditBar
                                    End If
                                    If Not EditBarAdded.Contains(EditBar) AndAlso SilaTalabyaPrintPlanner.ShouldPrintTicket(EditBar) Then
                                        Dim EditBarRep As New RptMessage()
                                        EditBarRep.XrLabelTalabya.Visible = False
                                        EditBarRep.XrLabelBar.Visible = True
                                        EditBarRep.Parameters("ReportTitel").Value = " طـلبيـة مجمعة "
                                        EditBarRep.DataSource = Nothing
                                        EditBarRep.PrinterName = EditBar
                                        EditBarRep.Parameters("TalabyaNo").Value = editSnapshot.TalabyaID
                                        EditBarRep.Parameters("Message").Value = "تم التعديل على الطلبية"
                                        AddedFatoraNote = EditBarRep.Parameters("Message").Value
                                        If Not PrintCashierTicket(EditBarRep, CurrentReadContext, cashierPrintBatch, "رسالة البار", "Invoice.BarEditNotice") Then
                                            Return
                                        End If
                                        EditBarAdded &= " " & EditBar
                                    End If
                                Next
                            End If

                        End If
                    End If

                    ' The receipt layout RptFatoraReceipt is loaded for the journal's document
                    ' type and applied first, so the HideFatoraQR adjustments below override it.
                    Dim reportName As String = "RptFatoraReceipt"
                    Dim layoutDocumentType As Integer = CInt(CurrentReadContext.Journal.DocumentType)
                    Dim rec As New RptFatoraReceipt()
                    Dim savedLayoutBytes As Byte() = Await FrmReportsDesigner.LoadLayoutXmlBytesReadOnlyCapturedAsync(reportName, layoutDocumentType, CurrentReadContext.Journal.ConnectionString)
                    If IsFatoraFormUnavailableForPrint() Then Return
                    FrmReportsDesigner.ApplyLayoutFromXmlBytes(rec, savedLayoutBytes)
                    ' With HideFatoraQR at 1, the header and the barcode label are hidden when the
                    ' layout has them, and the footer is given a fixed height.
                    If ProgDr("HideFatoraQR") = 1 Then

                        If Not rec.ReportHeader Is Nothing Then
                            rec.ReportHeader.Visible = False
                        End If
                        If Not rec.BarCode_label Is Nothing Then
                            rec.BarCode_label.Visible = False
                        End If


                        If Not rec.ReportFooter Is Nothing Then
                            rec.ReportFooter.HeightF = 145
                        End If

                    End If

                    ' The receipt reads rows with the HideRow filter only; the BaseType 10
                    ' quantity filter of the invoice branch is not applied.
                    Dim Printfilter As String = "AND (HideRow=0 OR HideRow IS NULL)"
                    Dim PrintQuery As String = BuildFatoraPrintQuery("", CurrentFatoraId, CurrentReadContext.Journal.DocumentType, Printfilter, False)
                    Dim printDT = Await ReadSavedInvoicePrintRowsAsync(PrintQuery, CurrentReadContext)

                    If IsFatoraFormUnavailableForPrint() Then Return
                    ' In batch mode a Nothing result ends the call; the empty-table check comes
                    ' later and applies to the receipt only.
                    If Not cashierPrintBatch Is Nothing AndAlso printDT Is Nothing Then
                        Return
                    End If
                    ' The snapshot is built before the receipt permission check, because the
                    ' kitchen and bar tickets also use its TalabyaID and the note derived below.
                    Dim receiptPrintSnapshot As FatoraPrintSnapshot = BuildFatoraPrintSnapshot(printDT)
                    Dim receiptFatoraNote As String = receiptPrintSnapshot.FatoraNote
                    ' In restaurant mode an empty note falls back to the account's name alone, and
                    ' the receipt and tickets print that name.
                    If Sheet_Fatora_Resturant = 1 AndAlso receiptFatoraNote.Trim = "" AndAlso receiptPrintSnapshot.TreeOnlyName.Trim <> "" Then
                        receiptFatoraNote = receiptPrintSnapshot.TreeOnlyName
                    End If
                    Dim TotalTreeMelsavel As Decimal = 0
                    ' The receipt balance always uses the invoice's own currency; there is no
                    ' system-currency option on this path.
                    If Not ChHideTreeMelsavel.Checked AndAlso receiptPrintSnapshot.TreeID <> 0 Then
                        TotalTreeMelsavel = Await GetPrintableTreeMelsavelAsync(receiptPrintSnapshot.TreeID, receiptPrintSnapshot.CurrID, CurrentReadContext)
                        If IsFatoraFormUnavailableForPrint() Then Return
                    End If
                    '*************** اذا كانت الفاتورة صالحة للطباعة *************************

                    If AllwPrintFatora = 1 Or LblName = BtnPrint_Recipt.Name Then

                        ' The receipt layout carries prices, so a context without sale-price
                        ' permission ends the call before anything prints, kitchen tickets
                        ' included.
                        If Not CurrentReadContext.SalePricesAllowed Then
                            XtraMessageBox.Show("تصميم إيصال الفاتورة يتضمن الأسعار. استخدم مسار الطلبية أو إذن التسليم دون أسعار.", "صلاحيات الطباعة", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                            Return
                        End If

                        ' An empty row set ends the call here, so the kitchen tickets and the
                        ' delivery note are skipped as well.
                        If IsNothing(printDT) OrElse printDT.Rows.Count = 0 Then Return

                        rec.DataSource = printDT

                        '****************************  قراءة البيانات ******************************
                        If CurrentFatoraId <> 0 Then
                            ' History uses CurrentFatoraId read at the start. A failed write stops
                            ' the call before any receipt output.
                            Dim HistoryMSg As String = "طباعة [ " & LblTitel.Text & " ] رقم: [ " & CurrentFatoraId & " ]  عند الساعة: " & Now & " "
                            If Not AddSavedInvoicePrintHistory(CurrentReadContext, "طباعة فاتورة  ", HistoryMSg) Then
                                Return
                            End If
                        End If

                        Dim ShowTreeName As String = ""
                        Dim ShowTreeAdress As String = ""
                        Dim ShowNote As String = ""
                        Dim ImagePath As String = ""

                        Dim dt2 As DataTable = GetFatoraInfoTable(CurrentReadContext)

                        If Not IsNothing(dt2) Then

                            If dt2.Rows.Count > 0 Then
                                ShowTreeName = dt2.Rows(0).Item("Titel").ToString

                                dt2.Rows(0).Item("SubTitel").ToString()

                                ShowTreeAdress = dt2.Rows(0).Item("Adress").ToString


                                If Not Sheet_FatoraBottomNote = "" Then
                                    ShowNote = Sheet_FatoraBottomNote
                                Else
                                    ShowNote = dt2.Rows(0).Item("Note").ToString
                                End If


                                ImagePath = dt2.Rows(0).Item("ImagePath").ToString
                            End If

                        End If

                        ' The Is Nothing checks let a saved layout work without these controls,
                        ' and parameters are set through SetReportParameterSafe instead of
                        ' indexing Parameters directly.
                        If Not rec.Logo Is Nothing Then rec.Logo.ImageUrl = Application.StartupPath & "\rsc\" & ImagePath
                        SetReportParameterSafe(rec, "FatoraTitel", ShowTreeName)
                        SetReportParameterSafe(rec, "Note", ShowNote)
                        SetReportParameterSafe(rec, "Adress", ShowTreeAdress)
                        ' ====================  طباعة بالكاشير ==================
                        If Sheet_Fatora_Resturant = 1 Then
                            ' Restaurant receipts are titled and numbered by order number
                            ' (TalabyaID); all others by invoice number.
                            SetReportParameterSafe(rec, "ReportTitel", LblTitel.Text & " | طلبية رقــم : ")

                            SetReportParameterSafe(rec, "FatoraID", receiptPrintSnapshot.TalabyaID)

                        Else
                            SetReportParameterSafe(rec, "ReportTitel", LblTitel.Text & " رقـم : ")

                            SetReportParameterSafe(rec, "FatoraID", receiptPrintSnapshot.FatoraID)

                        End If
                        ' ========================================================

                        SetReportParameterSafe(rec, "UserName", UserCaption)

                        ' The note here is receiptFatoraNote, so the restaurant name fallback
                        ' applies to the receipt as well as to the tickets.
                        SetReportParameterSafe(rec, "FatoraNote", receiptFatoraNote)
                        SetReportParameterSafe(rec, "FatoraPCs", receiptPrintSnapshot.FatoraPCs)
                        RegisterSavedInvoiceNumberOutput(rec, CurrentReadContext, receiptPrintSnapshot.CurrFatoraAlsafy, InvoiceQuantityNumberFallback(printDT))


                        SetReportParameterSafe(rec, "TreeName", receiptPrintSnapshot.TreeName)

                        ' Restaurant receipts and a zero balance leave the balance line empty.
                        ' Otherwise it shows the balance in n3 format, followed by the text of
                        ' CurrName before its first hyphen. Example: 'ABC - Name' gives 'ABC', and
                        ' a name with no hyphen is used whole, trimmed.
                        If Sheet_Fatora_Resturant = 1 OrElse TotalTreeMelsavel = 0 Then
                            SetReportParameterSafe(rec, "LblTreeMelsavel", "")
                        Else
                            Dim TreeMelsavelText = OBJ.ToDec(TotalTreeMelsavel, "n3")
                            Dim currcode As String = (receiptPrintSnapshot.CurrName & "").Split("-"c)(0).Trim()
                            SetReportParameterSafe(rec, "LblTreeMelsavel", "الـرصــيـــــد : [ " & TreeMelsavelText & " ]" & " " & currcode & "")


                        End If

                        ' With a card account and a non-zero card amount, the info line shows the
                        ' card payment in n3 with the currency code; otherwise it shows
                        ' EstehqaqInfo from the snapshot.
                        If receiptPrintSnapshot.TreeID_Card <> 0 AndAlso receiptPrintSnapshot.CurrFatoraAlmadfoCard <> 0 Then
                            SetReportParameterSafe(rec, "FatoraInfo", "المدفــوع : " & OBJ.ToDec(receiptPrintSnapshot.CurrFatoraAlmadfoCard, "n3") & " " & (receiptPrintSnapshot.CurrName & "").Split("-"c)(0).Trim() & " " & "بـالمصرف")
                        Else
                            SetReportParameterSafe(rec, "FatoraInfo", receiptPrintSnapshot.EstehqaqInfo)
                        End If

                        ' Applied after the balance text above, so base types 5 and 17 and the
                        ' hide checkbox always end with an empty balance line.
                        If CurrentReadContext.BaseType = 5 Or CurrentReadContext.BaseType = 17 Or ChHideTreeMelsavel.Checked = True Then
                            SetReportParameterSafe(rec, "LblTreeMelsavel", "")
                        End If
                        ' With no account (TreeID 0), the account block is hidden when the layout
                        ' has one.
                        If receiptPrintSnapshot.TreeID = 0 Then
                            If Not rec.XrHesabInfo Is Nothing Then rec.XrHesabInfo.Visible = False
                        End If

                        ' Receipts print directly when the setting is 1 or e is Nothing. Unlike
                        ' the invoice branch, a null e here never leads to a preview.
                        If Sheet_PrintFatoraDirect = 1 OrElse IsNothing(e) Then
                            If IsNothing(e) OrElse e.Button = MouseButtons.Left Then
                                ' CasherPrinter comes from the program settings row. Outside batch
                                ' mode, an empty or '0' value falls back to the default printer.
                                ' In batch mode the raw value and the default printer name are
                                ' both passed to PrintCashierReceipt.
                                Dim CasherPrinter As String = Convert.ToString(ProgDr("CasherPrinter"))
                                If cashierPrintBatch Is Nothing AndAlso (CasherPrinter = "" OrElse CasherPrinter = "0") Then CasherPrinter = DefPrinterName
                                rec.PrintingSystem.ShowPrintStatusDialog = False
                                rec.PrintingSystem.ShowMarginsWarning = False
                                ' This inner Try keeps a receipt preparation error in batch mode
                                ' from ending the call: it is recorded as a receipt failure, and
                                ' the kitchen tickets below still run. Outside batch mode the
                                ' error is shown and the call returns.
                                Try
                                    If Not ApplySavedInvoiceOutputPolicy(rec, CurrentReadContext) Then Return
                                    VelratoDocumentStateMark.ApplyToReport(rec, Me)
                                    If cashierPrintBatch Is Nothing Then
                                        PrintReportGuarded(rec, CasherPrinter, receiptPrintSnapshot, CurrentReadContext, "Invoice.ReceiptPrint")
                                    Else
                                        PrintCashierReceipt(rec, cashierPrintBatch, CasherPrinter, DefPrinterName, CurrentReadContext)
                                    End If
                                Catch prepareEx As Exception
                                    If cashierPrintBatch Is Nothing Then
                                        FrmVelratoErrorDetails.ShowFailure("تعذر تجهيز الطباعة. راجع المستند وإعدادات الطابعة ثم أعد المحاولة.", prepareEx, "FrmFatora.PrintInvoiceSnapshotAsync", Me)
                                        Return
                                    Else
                                        VelratoFailureDiagnostics.Capture(prepareEx, "Invoice.CashierReceiptPrepare")
                                        ' ReceiptAttempted is set so that the outer filtered Catch
                                        ' assigns any later error to the ticket stage.
                                        cashierPrintBatch.ReceiptAttempted = True
                                        cashierPrintBatch.ReceiptFailure = "لم يُطبع إيصال الكاشير. راجع الطابعة ثم اضغط طباعة لإعادته."
                                    End If
                                End Try

                            ElseIf e.Button = MouseButtons.Right Then
                                ' A right click opens the receipt preview instead of printing, in
                                ' and outside batch mode. The batch receives no receipt result
                                ' from this path.
                                rec.DisplayName = LblTitel.Text & " رقـم " & receiptPrintSnapshot.FatoraID
                                FrmReport.DocumentTitel = LblTitel.Text & " رقـم "
                                FrmReport.DocumentNo = receiptPrintSnapshot.DisplayNo
                                FrmReport.HesabNum = receiptPrintSnapshot.TreeID
                                FrmReport.reciver_number = receiptPrintSnapshot.MobileNo

                                If Not ApplySavedInvoiceOutputPolicy(rec, CurrentReadContext) Then Return
                                VelratoDocumentStateMark.ApplyToReport(rec, Me)
                                rec.CreateDocument()
                                FrmReport.docViewer.DocumentSource = rec
                                FrmReport.docViewer.Refresh()

                                If Not IsSavedInvoicePrintOutputAllowed(CurrentReadContext, True) Then Return
                                FrmReport.ShowDialog()

                            End If
                        Else
                            ' Without direct mode, every clicked receipt is previewed.
                            rec.DisplayName = LblTitel.Text & " رقـم " & receiptPrintSnapshot.FatoraID
                            FrmReport.DocumentTitel = LblTitel.Text & " رقـم "
                            FrmReport.DocumentNo = receiptPrintSnapshot.DisplayNo
                            FrmReport.HesabNum = receiptPrintSnapshot.TreeID
                            FrmReport.reciver_number = receiptPrintSnapshot.MobileNo

                            If Not ApplySavedInvoiceOutputPolicy(rec, CurrentReadContext) Then Return
                            VelratoDocumentStateMark.ApplyToReport(rec, Me)
                            rec.CreateDocument()
                            FrmReport.docViewer.DocumentSource = rec
                            FrmReport.docViewer.Refresh()

                            If Not IsSavedInvoicePrintOutputAllowed(CurrentReadContext, True) Then Return
                            FrmReport.ShowDialog()

                        End If

                    End If



                    '*************************************  طباعة طلبيات المطبخ ******************************
                    If Not _cashierReceiptRetry AndAlso AllwPrintTalabya = 1 AndAlso LblName <> BtnPrint_Recipt.Name Then


                        ' A clicked restaurant print asks before sending kitchen orders. Answering
                        ' No ends the call, so the delivery note and the batch stamp below are
                        ' skipped too.
                        If Not IsNothing(e) AndAlso Sheet_Fatora_Resturant = 1 Then


                            If XtraMessageBox.Show("هـل تريد طبـاعة طلبيـات المطبـخ ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = vbNo Then
                                Return


                            End If

                        End If

                        If Sheet_Fatora_Resturant = 1 Then
                            Try
                                ' FatoraPrinted is read again from the table, so a stamp written
                                ' earlier in this call counts.
                                Dim sql As String = "SELECT TOP(1) FatoraPrinted FROM TblFatora WHERE Del<>1 AND FatoraID=" & CurrentFatoraId & " AND DocumentType=" & CurrentReadContext.Journal.DocumentType
                                IsPrinted = Val(ReadSavedInvoicePrintValue(sql, "FatoraPrinted", CurrentReadContext))

                                ' Repeat notices go out for an already printed invoice unless edit
                                ' notices were sent earlier in this batch. They reuse TempFatroaDT
                                ' and fall back to a copy of the receipt rows when that field is
                                ' Nothing or empty.
                                If IsPrinted = 1 AndAlso Not EditNoticeSent Then
                                    Dim RepeatTalbia As String = ""
                                    Dim RepeatTalbiaAdded As String = ""
                                    Dim RepeatBar As String = ""
                                    Dim RepeatBarAdded As String = ""
                                    If IsNothing(TempFatroaDT) OrElse TempFatroaDT.Rows.Count = 0 Then
                                        TempFatroaDT = printDT.Copy()
                                    End If
                                    Dim repeatPrinterMap As Dictionary(Of Long, SilaTalabyaPrintPlanner.EffectivePrinterPair) = ReadSavedInvoicePrinterMap(CurrentReadContext, TempFatroaDT)
                                    For i As Integer = 0 To TempFatroaDT.Rows.Count - 1
                                        RepeatTalbia = SilaTalabyaPrintPlanner.TalabyaPrinterOf(repeatPrinterMap, OBJ.ToDec(TempFatroaDT.Rows(i).Item("ItemID")))
                                        ' The same once-per-printer rule as the edit notices, with
                                        ' the order number taken from the receipt snapshot.
                                        If i = 0 AndAlso SilaTalabyaPrintPlanner.ShouldPrintTicket(RepeatTalbia) Then
                                            Dim RepeatTalbiahRep As New RptMessage()
                                            RepeatTalbiahRep.DataSource = Nothing
                                            RepeatTalbiahRep.PrinterName = RepeatTalbia
                                            RepeatTalbiahRep.Parameters("TalabyaNo").Value = receiptPrintSnapshot.TalabyaID
                                            RepeatTalbiahRep.Parameters("Message").Value = "طلبية مـكررة"
                                            AddedFatoraNote = RepeatTalbiahRep.Parameters("Message").Value
                                            If Not PrintCashierTicket(RepeatTalbiahRep, CurrentReadContext, cashierPrintBatch, "رسالة المطبخ", "Invoice.KitchenRepeatNotice") Then
                                                Return
                                            End If
                                            RepeatTalbiaAdded &= " " & RepeatTalbia
                                        End If
                                        If Not RepeatTalbiaAdded.Contains(RepeatTalbia) AndAlso SilaTalabyaPrintPlanner.ShouldPrintTicket(RepeatTalbia) Then
                                            Dim RepeatTalbiahRep As New RptMessage()
                                            RepeatTalbiahRep.DataSource = Nothing
                                            RepeatTalbiahRep.PrinterName = RepeatTalbia
                                            RepeatTalbiahRep.Parameters("TalabyaNo").Value = receiptPrintSnapshot.TalabyaID
                                            RepeatTalbiahRep.Parameters("Message").Value = "طلبية مـكررة"
                                            AddedFatoraNote = RepeatTalbiahRep.Parameters("Message").Value
                                            If Not PrintCashierTicket(RepeatTalbiahRep, CurrentReadContext, cashierPrintBatch, "رسالة المطبخ", "Invoice.KitchenRepeatNotice") Then
                                                Return
                                            End If
                                            RepeatTalbiaAdded &= " " & RepeatTalbia
                                        End If
                                    Next

                                    For i As Integer = 0 To TempFatroaDT.Rows.Count - 1
                                        RepeatBar = SilaTalabyaPrintPlanner.BarPrinterOf(repeatPrinterMap, OBJ.ToDec(TempFatroaDT.Rows(i).Item("ItemID")))
                                        If i = 0 AndAlso SilaTalabyaPrintPlanner.ShouldPrintTicket(RepeatBar) Then
                                            Dim RepeatBarRep As New RptMessage()
                                            RepeatBarRep.XrLabelTalabya.Visible = False
                                            RepeatBarRep.XrLabelBar.Visible = True
                                            RepeatBarRep.Parameters("ReportTitel").Value = " طـلبيـة مجمعة "
                                            RepeatBarRep.DataSource = Nothing
                                            RepeatBarRep.PrinterName = RepeatBar
                                            RepeatBarRep.Parameters("TalabyaNo").Value = receiptPrintSnapshot.TalabyaID
                                            RepeatBarRep.Parameters("Message").Value = "طلبية مـكررة"
                                            AddedFatoraNote = RepeatBarRep.Parameters("Message").Value
                                            If Not PrintCashierTicket(RepeatBarRep, CurrentReadContext, cashierPrintBatch, "رسالة البار", "Invoice.BarRepeatNotice") Then
                                                Return
                                            End If
                                            RepeatBarAdded &= " " & RepeatBar
                                        End If
                                        If Not RepeatBarAdded.Contains(RepeatBar) AndAlso SilaTalabyaPrintPlanner.ShouldPrintTicket(RepeatBar) Then
                                            Dim RepeatBarRep As New RptMessage()
                                            RepeatBarRep.XrLabelTalabya.Visible = False
                                            RepeatBarRep.XrLabelBar.Visible = True
                                            RepeatBarRep.Parameters("ReportTitel").Value = " طـلبيـة مجمعة "
                                            RepeatBarRep.DataSource = Nothing
                                            RepeatBarRep.PrinterName = RepeatBar
                                            RepeatBarRep.Parameters("TalabyaNo").Value = receiptPrintSnapshot.TalabyaID
                                            RepeatBarRep.Parameters("Message").Value = "طلبية مـكررة"
                                            AddedFatoraNote = RepeatBarRep.Parameters("Message").Value
                                            If Not PrintCashierTicket(RepeatBarRep, CurrentReadContext, cashierPrintBatch, "رسالة البار", "Invoice.BarRepeatNotice") Then
                                                Return
                                            End If
                                            RepeatBarAdded &= " " & RepeatBar
                                        End If
                                    Next
                                End If

                                ' Outside batch mode the invoice is stamped as printed before the
                                ' tickets themselves go out; in batch mode stamping waits for the
                                ' batch result.
                                If cashierPrintBatch Is Nothing Then
                                    Await StampSavedInvoicePrintedAsync(CurrentReadContext, True)
                                End If

                                ' GroupTalabyaPrinter 0 prints one kitchen ticket per line and 1
                                ' prints one ticket per category bucket. Any other value sends no
                                ' kitchen tickets, though the bar tickets below still go out.
                                If ProgDr("GroupTalabyaPrinter") = 0 Then
                                    Dim ItemPrinter As String = ""
                                    Dim kitchenPrinterMap As Dictionary(Of Long, SilaTalabyaPrintPlanner.EffectivePrinterPair) = ReadSavedInvoicePrinterMap(CurrentReadContext, printDT)
                                    For i As Integer = 0 To printDT.Rows.Count - 1
                                        ItemPrinter = SilaTalabyaPrintPlanner.TalabyaPrinterOf(kitchenPrinterMap, OBJ.ToDec(printDT.Rows(i).Item("ItemID")))
                                        If SilaTalabyaPrintPlanner.ShouldPrintTicket(ItemPrinter) Then
                                            Dim TalbiahRep As New RptTalabia()
                                            ' ExtractSingleLineTable gives the ticket a table
                                            ' holding only row i; the line's name and quantity are
                                            ' also set as parameters.
                                            TalbiahRep.DataSource = SilaTalabyaPrintPlanner.ExtractSingleLineTable(printDT, i)
                                            TalbiahRep.PrinterName = ItemPrinter
                                            ' A pending edit or repeat notice text is shown on
                                            ' every ticket that follows it.
                                            If AddedFatoraNote <> "" Then
                                                TalbiahRep.XrLabelMessage.Visible = True
                                                TalbiahRep.Parameters("Message").Value = AddedFatoraNote
                                            End If
                                            TalbiahRep.Parameters("FatoraNote").Value = receiptFatoraNote
                                            TalbiahRep.Parameters("ItemName").Value = printDT.Rows(i).Item("ItemName").ToString
                                            TalbiahRep.Parameters("FatoraKmia").Value = printDT.Rows(i).Item("FatoraKmia").ToString
                                            TalbiahRep.Parameters("UserName").Value = UserCaption
                                            If Not PrintCashierTicket(TalbiahRep, CurrentReadContext, cashierPrintBatch, "طلبية المطبخ", "Invoice.KitchenTicket") Then
                                                Return
                                            End If
                                        End If
                                    Next
                                ElseIf ProgDr("GroupTalabyaPrinter") = 1 Then
                                    ' Group buckets and their details are fetched through
                                    ' ReadSavedKitchenPrintData, which passes a connection and
                                    ' transaction to the planner query.
                                    Dim CategoryDT As DataTable = ReadSavedKitchenPrintData(CurrentReadContext, Function(conn, tran) SilaTalabyaPrintPlanner.FetchGroupBuckets(conn, CurrentFatoraId, CurrentReadContext.Journal.DocumentType, tran))
                                    For i As Integer = 0 To CategoryDT.Rows.Count - 1
                                        Dim GroupRep As New RptTalabia_Group()
                                        Dim CategoryID As Object = OBJ.ToDec(CategoryDT.Rows(i).Item("ItemCategoryID"))
                                        Dim CategoryPrinter As String = Convert.ToString(CategoryDT.Rows(i).Item("ItemPrinter"))
                                        If SilaTalabyaPrintPlanner.ShouldPrintTicket(CategoryPrinter) Then
                                            Dim CategoryItemsDT As DataTable = ReadSavedKitchenPrintData(CurrentReadContext, Function(conn, tran) SilaTalabyaPrintPlanner.FetchGroupDetails(conn, CurrentFatoraId, CurrentReadContext.Journal.DocumentType, CategoryID, CategoryPrinter, tran))
                                            ' A category with no matching lines prints nothing.
                                            If CategoryItemsDT.Rows.Count > 0 Then
                                                GroupRep.DataSource = CategoryItemsDT
                                                If AddedFatoraNote <> "" Then
                                                    GroupRep.XrLabelMessage.Visible = True
                                                    GroupRep.Parameters("Message").Value = AddedFatoraNote
                                                End If
                                                GroupRep.Parameters("FatoraNote").Value = receiptFatoraNote
                                                GroupRep.Parameters("UserName").Value = UserCaption
                                                GroupRep.PrinterName = CategoryPrinter.Trim()
                                                If Not PrintCashierTicket(GroupRep, CurrentReadContext, cashierPrintBatch, "طلبية المطبخ", "Invoice.KitchenTicket") Then
                                                    Return
                                                End If
                                            End If
                                        End If
                                    Next
                                End If

                                ' Bar tickets are grouped per bar printer whatever
                                ' GroupTalabyaPrinter is set to.
                                Dim BarDT As DataTable = ReadSavedKitchenPrintData(CurrentReadContext, Function(conn, tran) SilaTalabyaPrintPlanner.FetchBarPrinterBuckets(conn, CurrentFatoraId, CurrentReadContext.Journal.DocumentType, tran))
                                For i As Integer = 0 To BarDT.Rows.Count - 1
                                    Dim BarPrinter As String = Convert.ToString(BarDT.Rows(i).Item("ItemBarPrinter"))
                                    If SilaTalabyaPrintPlanner.ShouldPrintTicket(BarPrinter) Then
                                        Dim BarRep As New RptTalabia_Group()
                                        Dim BarItemsDT As DataTable = ReadSavedKitchenPrintData(CurrentReadContext, Function(conn, tran) SilaTalabyaPrintPlanner.FetchBarPrinterDetails(conn, CurrentFatoraId, CurrentReadContext.Journal.DocumentType, BarPrinter, tran))
                                        If BarItemsDT.Rows.Count > 0 Then
                                            Dim BarPrinterName As String = BarPrinter.Trim()
                                            ' The trimmed name is checked again and then used as
                                            ' the ticket's PrinterName.
                                            If SilaTalabyaPrintPlanner.ShouldPrintTicket(BarPrinterName) Then
                                                BarRep.XrLabelTalabya.Visible = False
                                                BarRep.XrLabelBar.Visible = True
                                                If AddedFatoraNote <> "" Then
                                                    BarRep.XrLabelMessage.Visible = True
                                                    BarRep.Parameters("Message").Value = AddedFatoraNote
                                                End If
                                                BarRep.Parameters("FatoraNote").Value = receiptFatoraNote
                                                BarRep.Parameters("ReportTitel").Value = " طـلبيـة مجمعة "
                                                BarRep.Parameters("FatoraNote").Value = receiptFatoraNote
                                                ' BarNote says the order has other items when there
                                                ' is more than one bar-printer bucket. Example: two
                                                ' buckets put the note on both tickets, while a
                                                ' single bucket leaves it empty.
                                                If BarDT.Rows.Count > 1 Then
                                                    BarRep.Parameters("BarNote").Value = "يوجد أصـنـاف أخرى لـهذه الـطلبيــة"
                                                Else
                                                    BarRep.Parameters("BarNote").Value = ""
                                                End If
                                                BarRep.Parameters("UserName").Value = UserCaption
                                                BarRep.DataSource = BarItemsDT
                                                BarRep.PrinterName = BarPrinterName
                                                If Not PrintCashierTicket(BarRep, CurrentReadContext, cashierPrintBatch, "طلبية البار", "Invoice.BarTicket") Then
                                                    Return
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            Catch kitchenEx As Exception
                                ' Outside batch mode a kitchen or bar error is shown and the call
                                ' returns. In batch mode it is captured and added as a ticket
                                ' failure, and the call goes on to the delivery note.
                                If cashierPrintBatch Is Nothing Then
                                    FrmVelratoErrorDetails.ShowFailure("تعذر تجهيز الطباعة. راجع المستند وإعدادات الطابعة ثم أعد المحاولة.", kitchenEx, "FrmFatora.PrintInvoiceSnapshotAsync", Me)
                                    Return
                                End If
                                VelratoFailureDiagnostics.Capture(kitchenEx, "Invoice.KitchenBarPrepare")
                                cashierPrintBatch.AddTicketFailure("طلبيات المطبخ والبار")
                            End Try
                        End If
                    End If


                    '***********************  اذا كانت ستشتمل الطباعة على مبلغ تسلم ********************
                    If Not _cashierReceiptRetry AndAlso Not IsPrintTaslem AndAlso (IsNothing(BTn) OrElse BTn.Name <> BtnPrintTaslem.Name) Then
                        ' The delivery note follows the receipt only outside a retry, a
                        ' delivery-note call and the delivery-note button, and only with the
                        ' setting on.
                        If Sheet_PrintFatoraTaslem = 1 Then

                            ' FatoraPrinted is read again from the table, so a stamp written by
                            ' the kitchen step earlier in this call already counts as printed and
                            ' suppresses the note.
                            Dim sql As String = "SELECT TOP(1) FatoraPrinted FROM TblFatora WHERE Del<>1 AND FatoraID=" & CurrentFatoraId & " AND DocumentType=" & CurrentReadContext.Journal.DocumentType
                            IsPrinted = Val(ReadSavedInvoicePrintValue(sql, "FatoraPrinted", CurrentReadContext))


                            If IsPrinted = 0 Then

                                ' A nested delivery-note call, as in the invoice branch; it
                                ' creates no batch of its own.
                                Await PrintInvoiceSnapshotAsync(sender, e, True)
                                If IsPrintTaslem Then Return

                            End If

                            ' The stamp is written here only outside batch mode.
                            If cashierPrintBatch Is Nothing Then
                                Await StampSavedInvoicePrintedAsync(CurrentReadContext, True)
                            End If

                        End If
                    End If
                    '=====================================  تحديث حالة طباعة الفاتورة   =================================================
                    If cashierPrintBatch IsNot Nothing AndAlso (cashierPrintBatch.ReceiptSucceeded OrElse (Not cashierPrintBatch.ReceiptAttempted AndAlso cashierPrintBatch.TicketSucceeded AndAlso cashierPrintBatch.OtherFailure = "")) Then
                        ' In batch mode the stamp is written only when the receipt succeeded, or
                        ' when no receipt was attempted, TicketSucceeded is set and OtherFailure
                        ' is empty. Example: a receipt that was attempted and failed leaves the
                        ' invoice unstamped even if tickets printed.
                        Await StampSavedInvoicePrintedAsync(CurrentReadContext, True)
                    End If
                End If
            End If

        Catch ex As Exception When cashierPrintBatch IsNot Nothing
            ' This filtered Catch runs only in batch mode, and ReceiptAttempted tells which stage
            ' failed. After a receipt attempt, the error becomes a ticket failure for the invoice
            ' outputs; before one, the receipt failure text is set. Nothing is shown here; the
            ' batch goes to ReportCashierPrintOutcome in Finally.
            Dim failedStage = If(cashierPrintBatch.ReceiptAttempted, "Invoice.KitchenBarPrepare", "Invoice.CashierReceiptPrepare")
            VelratoFailureDiagnostics.Capture(ex, failedStage)
            If cashierPrintBatch.ReceiptAttempted Then
                cashierPrintBatch.AddTicketFailure("مخرجات الفاتورة")
            Else
                cashierPrintBatch.ReceiptFailure = "تعذر تجهيز إيصال الكاشير. أعد قراءة الفاتورة واضغط طباعة."
            End If
        Catch ex As Exception
            ' Outside batch mode the error is captured for diagnostics, and a warning is shown
            ' only while the form can still display it.
            VelratoFailureDiagnostics.Capture(ex, "FrmFatora.PrintInvoiceSnapshotAsync")
            If Not IsFatoraFormUnavailableForPrint() Then
                XtraMessageBox.Show("تعذرت طباعة الفاتورة. الفاتورة محفوظة، واضغط طباعة لإعادة المحاولة.", "الطباعة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        Finally

            ' Only the call that set the reentry flag, marked by shouldCleanupPrintState, resets
            ' it.
            If shouldCleanupPrintState Then
                _isFatoraPrintRunning = False
            End If
            ' Runs on every path through the Try, with Nothing arguments when no batch was
            ' created.
            ReportCashierPrintOutcome(cashierPrintBatch, cashierReadContext)

        End Try
    End Function

End Class
