' Prints the saved copy of an invoice through a custom right-to-left table report, and maps the
' form's keyboard shortcuts to invoice actions. For printing, the saved rows are read by query and
' bound to an off-screen grid that copies the visible columns of GridView1. Price fields are
' dropped when permission is missing. The grid is then turned into a print link with a header and
' footer, and permission is checked again before the report dialog opens. The key handler stops
' WaitFatoraTimer, handles the special Escape cases first, suppresses F1–F12 except Shift+F10, and
' then sends each key to its button or helper.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports Newtonsoft.Json


Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm


    Private Async Function PrintSavedInvoiceCustomAsync() As Task
        ' Reentrancy guard: the flag is set before the first Await, so a second request during the
        ' awaits returns at once; the Finally block clears it on every exit, including exceptions.
        If _isFatoraPrintRunning Then Return
        _isFatoraPrintRunning = True

        Try
            If Not Await EnsureInvoiceReadyForPrintAsync() Then Return

            ' The context is captured once so the query, the header and the history entry all use
            ' the same journal.
            Dim readContext = _invoicePrintReadContext
            Dim printQuery As String = BuildFillGridQuery("", "", readContext.Journal.FatoraID, readContext.Journal.DocumentType, colItemImage.Visible)
            Using dtPrint As DataTable = Await ReadSavedInvoicePrintRowsAsync(printQuery, readContext)
                ' No saved rows means nothing is printed and no history is recorded.
                If dtPrint Is Nothing OrElse dtPrint.Rows.Count = 0 Then Return

                ' Prices may print only if ShowSarPay is granted and prices are not hidden for the
                ' base type; otherwise only fields in safePrintFields below are kept.
                Dim allowSar = SilaPermissionEvaluator.CanExecuteLegacyField("ShowSarPay", True) _
                               AndAlso Not OrderWfPermitPricesHidden(readContext.BaseType)
                ' Non-price fields, matched case-insensitively, that may print even when allowSar
                ' is False.
                Dim safePrintFields As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
                    "GridIndex", "IDNumber", "ItemID", "ItemImage", "ItemName", "ItemCode",
                    "DefultItemBarcode", "UnitName", "FatoraKmia", "Kmia", "Aladad", "Altol",
                    "Alard", "Alertefa", "ItemGroup", "ItemAltasnef", "ItemCategory",
                    "ItemAlwasf", "StoreName", "SlahiaDate", "SerialNumber", "ItemNote",
                    "FatoraHarakaNote"}

                ' Off-screen grid used only to lay out the printed columns; it is disposed with
                ' everything else at the end of this Using.
                Using dataSource As New GridControl()
                    Dim details As New GridView()
                    dataSource.MainView = details
                    dataSource.ViewCollection.AddRange(New GridView() {details})
                    dataSource.RightToLeft = RightToLeft.Yes
                    dataSource.Font = GridControl1.Font
                    dataSource.Size = GridControl1.Size
                    details.OptionsBehavior.Editable = False
                    details.OptionsView.ShowGroupPanel = False
                    details.OptionsPrint.AutoWidth = True

                ' Mirrors the on-screen grid in its visible order; columns with no FieldName are
                ' skipped.
                For Each detailColumn As DevExpress.XtraGrid.Columns.GridColumn In DirectCast(GridView1, DevExpress.XtraGrid.Views.Base.ColumnView).VisibleColumns
                    If String.IsNullOrWhiteSpace(detailColumn.FieldName) Then Continue For
                    ' The image column always maps to the ItemImage field of the saved data,
                    ' whatever its on-screen field name.
                    Dim fieldName = If(detailColumn Is colItemImage, "ItemImage", detailColumn.FieldName)
                    If Not allowSar AndAlso Not safePrintFields.Contains(fieldName) Then Continue For
                    ' A visible column missing from the saved rows aborts the whole print with an
                    ' exception, so draft-only values are never printed as saved data.
                    If Not dtPrint.Columns.Contains(fieldName) Then
                        Throw New InvalidOperationException("العمود «" & detailColumn.Caption & "» ليس من بيانات النسخة المحفوظة؛ لا يمكن طباعته من المسودة.")
                    End If
                    ' Caption, width, position, display format and sort settings are copied so the
                    ' printout matches the screen.
                    Dim exportColumn = details.Columns.AddVisible(fieldName, detailColumn.Caption)
                    SilaGridAlignment.CenterColumn(exportColumn)
                    exportColumn.Width = detailColumn.Width
                    exportColumn.VisibleIndex = detailColumn.VisibleIndex
                    exportColumn.DisplayFormat.FormatType = detailColumn.DisplayFormat.FormatType
                    exportColumn.DisplayFormat.FormatString = detailColumn.DisplayFormat.FormatString
                    exportColumn.SortOrder = detailColumn.SortOrder
                    exportColumn.SortIndex = detailColumn.SortIndex
                Next

                    ' If every column was filtered out, the method returns silently with no
                    ' history entry.
                    If DirectCast(details, DevExpress.XtraGrid.Views.Base.ColumnView).VisibleColumns.Count = 0 Then Return

                    ' The grid has no parent form, so it needs its own BindingContext, and
                    ' CreateControl/ForceInitialize make RowCount reflect the bound rows.
                    dataSource.BindingContext = New System.Windows.Forms.BindingContext()
                    dataSource.DataSource = dtPrint
                    dataSource.CreateControl()
                    dataSource.ForceInitialize()
                    ' dtPrint had rows (checked above), so zero rows here means binding failed.
                    If details.RowCount = 0 Then
                        Throw New InvalidOperationException("تعذر تجهيز أسطر الفاتورة للطباعة المخصصة. أعد المحاولة، وإن تكرر فأرسل تفاصيل المشكلة للدعم.")
                    End If

                    Dim printDetailsTable = SilaRtlTablePrint.FromGridView(details)
                    If printDetailsTable.Rows.Count = 0 Then
                        Throw New InvalidOperationException("تعذر تجهيز أسطر الفاتورة للطباعة المخصصة. أعد المحاولة، وإن تكرر فأرسل تفاصيل المشكلة للدعم.")
                    End If
                    ' The total is shown in the header only when prices are allowed and colSum is
                    ' visible on screen.
                    Dim showTotalInDetailsPrint = allowSar AndAlso
                                                  colSum.Visible

                    Using printingSystem1 As New DevExpress.XtraPrinting.PrintingSystem()
                        Using printableComponentLink1 As DevExpress.XtraPrinting.Link = SilaRtlTablePrint.CreateLink(printingSystem1, printDetailsTable, Function(area) DrawSavedInvoicePrintHeader(area, readContext, showTotalInDetailsPrint))
                            AddHandler printableComponentLink1.CreateMarginalFooterArea, AddressOf Link_CreateMarginalFooterArea
                            ' The large bottom margin leaves room for the footer drawn by
                            ' Link_CreateMarginalFooterArea.
                            printableComponentLink1.Margins.Bottom = 90.0F
                            printableComponentLink1.Margins.Top = 5.0F
                            printableComponentLink1.Margins.Left = 5.0F
                            printableComponentLink1.Margins.Right = 5.0F
                            ' Output permission is checked again before building the document. The
                            ' ShowSarPay part only matters when prices were allowed at the start,
                            ' so losing that permission in the meantime cancels the print.
                            If Not IsSavedInvoicePrintOutputAllowed(readContext, True) OrElse
                               (allowSar AndAlso Not SilaPermissionEvaluator.CanExecuteLegacyField("ShowSarPay", True)) Then
                                Return
                            End If
                            printableComponentLink1.CreateDocument()

                            Using FrmReport1 As New FrmReport()
                                FrmReport1.DocumentTitel = LblTitel.Text & " — النسخة المحفوظة"
                                FrmReport1.DocumentNo = readContext.Journal.FatoraID.ToString(Globalization.CultureInfo.InvariantCulture)
                                FrmReport1.HesabNum = GetPrintDecimal(readContext.SavedHeaderRow, "TreeID", 0D).ToString(Globalization.CultureInfo.InvariantCulture)
                                FrmReport1.reciver_number = ""
                                FrmReport1.docViewer.DocumentSource = printableComponentLink1
                                FrmReport1.docViewer.Refresh()
                                ' Same check repeated just before the dialog opens; returning here
                                ' skips the history entry.
                                If Not IsSavedInvoicePrintOutputAllowed(readContext, True) OrElse
                                   (allowSar AndAlso Not SilaPermissionEvaluator.CanExecuteLegacyField("ShowSarPay", True)) Then
                                    Return
                                End If
                                FrmReport1.ShowDialog(Me)
                                ' The viewer is detached from the link before the link is
                                ' disposed.
                                FrmReport1.docViewer.DocumentSource = Nothing
                            End Using
                        End Using
                    End Using
                End Using

                ' Reached only after the dialog was shown, so history records only prints that
                ' were actually displayed.
                AddSavedInvoicePrintHistory(readContext, "طباعة مخصصة لـ فاتورة", "طباعة النسخة المحفوظة رقم " & readContext.Journal.FatoraID.ToString(Globalization.CultureInfo.InvariantCulture))
            End Using
        Finally
            _isFatoraPrintRunning = False
        End Try
    End Function

    Private Async Sub FrmFatora_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Every key press disables WaitFatoraTimer.
        WaitFatoraTimer.Enabled = False
        ' While item entry is busy, Escape cancels the cashier type-ahead and is consumed.
        If e.KeyCode = Keys.Escape AndAlso VelratoStartupPerformanceSwitches.ShortcutQueueNoSilentDrop AndAlso IsItemEntryBusy Then
            e.Handled = True
            e.SuppressKeyPress = True
            CancelCashierTypeAhead()
            Exit Sub
        End If
        ' Escape is consumed here only if the manufacturing grid actually cancelled a quantity
        ' input; otherwise it falls through to the general Escape branch.
        If e.KeyCode = Keys.Escape AndAlso ManufacturingBatchProductsTabSelected AndAlso _manufacturingProductsUi.ProductsGridContainsFocus AndAlso _manufacturingProductsUi.CancelQuantityInput() Then
            e.Handled = True
            e.SuppressKeyPress = True
            Exit Sub

        End If

        ' Shift+F10 leaves the handler without being suppressed or handled; every other F1–F12 key
        ' is kept from reaching other controls.
        If e.KeyCode = Keys.F10 AndAlso e.Shift = True Then
            Exit Sub
        Else
            If e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F12 Then
                e.Handled = True
                e.SuppressKeyPress = True
            End If
        End If

        If e.KeyCode = Keys.F1 Then
            ' Shift+F1 on a waiting invoice (DocumentWait = 1) ticks ChShowSadadForm before
            ' completing the invoice.
            If e.Shift = True Then
                If OBJ.ToDec(DocumentWait.Text, Nothing) = 1 Then
                    ChShowSadadForm.Checked = True
                End If
            End If
            If BtnFatoraDon.Enabled = False Then
                Exit Sub
            End If
            BtnFatoraDon.PerformClick()



        Else If e.KeyCode = Keys.F2 Then
            ' F2 suspends only an existing (id > 0), not-deleted invoice with no pending item
            ' entry.
            If OBJ.ToDec(FatoraID.Text, Nothing) <= 0 OrElse OBJ.ToDec(Del.Text, Nothing) = 1 OrElse HasPendingItemEntry() Then Exit Sub
            ' An invoice not yet marked as waiting is marked through the wait button first, unless
            ' that button is disabled.
            If OBJ.ToDec(DocumentWait.Text, Nothing) = 0 Then
                If BtnDocumentWait.Enabled = False Then
                    Exit Sub
                End If
                BtnDocumentWait_Click(BtnDocumentWait, EventArgs.Empty)
            End If
            ' After posting finishes, DocumentWait must be 1 and the draft must save; only then is
            ' the busy mark cleared and a new invoice opened.
            Dim isPostingCompleted = Await WaitPendingInvoicePostingAsync("تعذر تعليق الفاتورة")
            If Not isPostingCompleted Then Exit Sub
            If OBJ.ToDec(DocumentWait.Text, Nothing) <> 1 Then Exit Sub
            If Not SaveInvoiceDraftWithoutPosting() Then Exit Sub
            SetFatoraBusy(OBJ.ToDec(FatoraID.Text, Nothing), 0, False)
            BtnNewFatore_Click(Nothing, Nothing)

        Else If e.KeyCode = Keys.F3 Then
            BtnShorCut_Click(Nothing, Nothing)

        Else If e.KeyCode = Keys.F4 Then
            BtnNext_Click(Nothing, Nothing)

        Else If e.KeyCode = Keys.F5 Then
            BtnPrev_Click(Nothing, Nothing)

        Else If e.KeyCode = Keys.F6 Then
            If OpenInvoiceDraftTool() Is Nothing Then Exit Sub
            Dim txtKhsm = CurrFatoraAlkhasm.Text
            Dim alkhsm As String = XtraInputBox.Show("الـرجـاء إدخـال قيمة الخصـم...", "الخصـم", txtKhsm)
            If IsNothing(alkhsm) OrElse alkhsm.ToString.Trim = "" Then Exit Sub

            ' The typed text goes through CalcQema, and the result is formatted with three
            ' decimals (n3).
            alkhsm = CalcQema(alkhsm)
            CurrFatoraAlkhasm.Text = OBJ.ToDec(alkhsm, "n3")

        Else If e.KeyCode = Keys.F7 Then
            If OpenInvoiceDraftTool() Is Nothing Then Exit Sub
            ' F7 and F8 simulate a double-click on the item-name and quantity columns of the
            ' focused row.
            GridView1_DoubleClick(Nothing, Nothing, colItemName.Name, False, Nothing)

        Else If e.KeyCode = Keys.F8 Then
            If OpenInvoiceDraftTool() Is Nothing Then Exit Sub
            GridView1_DoubleClick(Nothing, Nothing, colFatoraKmia.Name, False, Nothing)

        Else If e.KeyCode = Keys.F9 Then
            ' F9 is ignored when FormType_Number is 10, or when the focused row has no IDNumber.
            If OpenInvoiceDraftTool() Is Nothing OrElse FormType_Number = 10 Then Exit Sub
            Dim BarcodeNumber As String = GridView1.GetFocusedRowCellDisplayText(colIDNumber)
            If BarcodeNumber = "" Then Exit Sub
            Dim grhd = GridView1.GetFocusedRowCellValue(colCurrSar)
            Dim grash As String = XtraInputBox.Show("الـرجـاء إدخـال السعر...", "تغيير السعر الأول", grhd)
            If IsNothing(grash) OrElse grash.ToString.Trim = "" Then Exit Sub

            grash = CalcQema(grash)
            SetSar(BarcodeNumber, grash, 0D, False, False, False, True, Nothing)


        Else If e.KeyCode = Keys.F10 Then
            BtnSearchFatora_Click(Nothing, Nothing)

        Else If e.KeyCode = Keys.F11 Then
            BtnDelete_Click(Nothing, Nothing)

        Else If e.KeyCode = Keys.F12 Then
            ' When commands are queued and item entry is busy, F12 is deferred as ApproveAndPrint;
            ' with Ctrl or Alt held it is ignored.
            If VelratoStartupPerformanceSwitches.EntryQueueCommands AndAlso IsItemEntryBusy Then
                If e.Control OrElse e.Alt Then Exit Sub
                DeferCashierCommand(CashierQueueCommand.ApproveAndPrint)
                Exit Sub
            End If
            Await ApproveThenPrintAsync()

        Else If e.KeyCode = Keys.Escape Then


            ' Follows the ActiveControl chain through nested containers to reach the innermost
            ' focused control.
            Dim focusedControl = CType(Me, ContainerControl).ActiveControl
            Dim container = TryCast(focusedControl, ContainerControl)
            While container IsNot Nothing AndAlso container.ActiveControl IsNot Nothing
                focusedControl = container.ActiveControl
                container = TryCast(focusedControl, ContainerControl)
            End While
            If HandleEscapeWhileEditing(focusedControl, e) Then Exit Sub

            ' With no item loaded (ItemID 0), Escape closes the form; otherwise it only clears the
            ' current item.
            If OBJ.ToDec(ItemID.Text, Nothing) = 0 Then
                Me.Close()
            Else
                ClearItemDetails(False)
            End If

        Else If e.KeyCode = Keys.Insert Then
            ' In the manufacturing products grid, Insert adds a product; elsewhere it opens the
            ' item search.
            If ManufacturingBatchProductsTabSelected AndAlso _manufacturingProductsUi.ProductsGridContainsFocus Then
                e.Handled = True
                e.SuppressKeyPress = True
                _manufacturingProductsUi.RequestAddProduct()
                Exit Sub
            End If
            Await BtnSearchItemCoreAsync(True)
            Exit Sub
        End If

    End Sub

End Class
