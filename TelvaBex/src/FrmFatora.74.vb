Imports System.IO
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmFatora
    Inherits XtraForm

    ''' <summary>
    ''' Can the user create a new document of bookType "the way from-order opens it", per their
    ''' role permissions (document permission + the row's specific "fromorder" key).
    ''' </summary>
    Private Shared Function OrderWfCanCreate(ByVal targetType As Integer) As Boolean
        If targetType <= 0 Then Return False
        If Not SilaPermissionEvaluator.CanExecuteDocument(targetType, "Create", True) Then Return False
        Dim key = SilaOrderWorkflowHost.PermissionKey(targetType, "fromorder")
        ' An empty key means the book defines no "fromorder" permission, so the Create right on
        ' the document alone decides.
        If key = String.Empty Then Return True
        Return SilaOrderWorkflowHost.CanExecute(key)
    End Function

    ''' <summary>
    ''' Keep the "save as final invoice" button hidden on order-workflow documents of an order
    ''' type or a predecessor type.
    ''' </summary>
    Private Sub BtnSaveAsFinalFatora_OrderWorkflowVisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles BtnSaveAsFinalFatora.VisibleChanged
        ' Setting Visible to False below raises VisibleChanged again, and this early return is
        ' what stops that second pass from recursing.
        If Not BtnSaveAsFinalFatora.Visible Then Return
        If Not OrderWfActive() Then Return
        If VelratoOrderWorkflowChain.IsOrderType(_orderWfSnapshot.BookType) OrElse VelratoOrderWorkflowChain.IsPredecessorType(_orderWfSnapshot.BookType) Then BtnSaveAsFinalFatora.Visible = False
    End Sub

    ''' <summary>The "why didn't this order get signed?" explanation shown before an extra receipt/delivery.</summary>
    Friend Shared Function OrderWfExtraFulfilText(ByVal purchase As Boolean, ByVal complete As Boolean) As String
        Dim act As String = If(purchase, "استلام", "تسليم")
        Dim why As String = If(complete,
            (If(purchase, "استُلمت كل كميات هذا الأمر.", "سُلّمت كل كميات هذا الأمر.")),
            (If(purchase,
                "لا توجد الآن كمية متبقية للاستلام في هذا الأمر (قد يكون لها إذن معلّق لم يُعتمد بعد).",
                "لا توجد الآن كمية جاهزة للتسليم في هذا الأمر (قد يكون لها إذن معلّق لم يُعتمد، أو لم تُصنع بعد).")))
        Return why & Environment.NewLine & Environment.NewLine &
               "هل تريد إنشاء " & act & " إضافي؟" & Environment.NewLine &
               "يُنشأ إذن معلّق بأصناف الأمر وكمياته؛ عدّل الكميات إلى ما ست" & (If(purchase, "ستلمه", "سلّمه")) & " فعلًا ثم اعتمده."
    End Function

    ''' <summary>
    ''' The symmetric over-receipt/over-delivery guard. Extra fulfillment beyond the order
    ''' requires the over-delivery permission of the order's book or the target book.
    ''' Returns True when the user confirms and proceeds.
    ''' </summary>
    Private Function ConfirmOrderWfExtraFulfil(ByVal snapshot As SilaOrderStripSnapshot, ByVal targetType As Integer) As Boolean
        Dim purchase = VelratoOrderWorkflowChain.IsPurchaseSide(snapshot.BookType)
        Dim orderPerm = SilaOrderWorkflowHost.PermissionKey(snapshot.BookType, "overdeliver")
        Dim targetPerm = SilaOrderWorkflowHost.PermissionKey(targetType, "overdeliver")
        ' Either book's over-delivery right is enough. An empty key here counts as not granted,
        ' unlike the "fromorder" check in OrderWfCanCreate.
        If (orderPerm <> String.Empty AndAlso SilaOrderWorkflowHost.CanExecute(orderPerm)) OrElse
           (targetPerm <> String.Empty AndAlso SilaOrderWorkflowHost.CanExecute(targetPerm)) Then
            ' Button2 (No) is the default, so pressing Enter does not create an extra receipt or
            ' delivery.
            Return XtraMessageBox.Show(Me, OrderWfExtraFulfilText(purchase, snapshot.FulfilState = SilaOrderProgressState.Complete),
                                       "دورة الأوامر", MessageBoxButtons.YesNo, MessageBoxIcon.Warning,
                                       MessageBoxDefaultButton.Button2) = DialogResult.Yes
        End If
        XtraMessageBox.Show(Me, If(purchase,
            "استُلمت كميات هذا الأمر، والاستلام الإضافي فوق المطلوب يحتاج صلاحية «تجاوز الكمية المطلوبة».",
            "سُلّمت كميات هذا الأمر، والتسليم الإضافي فوق المطلوب يحتاج صلاحية «تجاوز الكمية المطلوبة».") & Environment.NewLine &
            "اطلبها من مدير النظام، أو أضف الكمية إلى الأمر نفسه.",
            "دورة الأوامر", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
    End Function

    ''' <summary>Pick one book from a many-to-one candidate list (FrmSearch). Nothing = the user dismissed it.</summary>
    Private Shared Function PickOrderWfBook(ByVal owner As IWin32Window, ByVal books As List(Of VelratoOrderTargetBook)) As VelratoOrderTargetBook
        Dim t As New DataTable()
        t.Columns.Add("i", GetType(Long)) : t.Columns.Add("no", GetType(Long)) : t.Columns.Add("name", GetType(String))
        For Each b In books
            ' SheetID fills both id columns, so ReturnedNo is matched back against SheetID.
            t.Rows.Add(b.SheetID, b.SheetID, b.SheetName)
        Next
        Using ffs As New FrmSearch()
            ffs.DT = t
            ffs.Text = "الـرجـاء إخـتـيـار دفـتـر"
            ffs.Height = 400
            ffs.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
            ffs.ShowDialog(owner)
            Dim pickedNo As Long = ffs.ReturnedNo
            ' Returns Nothing when no candidate's SheetID equals ReturnedNo. With duplicate
            ' SheetIDs the first one wins.
            Return books.FirstOrDefault(Function(b) b.SheetID = pickedNo)
        End Using
    End Function

    Private Shared Function OrderWfTypeName(ByVal bookType As Integer) As String
        Select Case bookType
            Case 1 : Return "فاتورة مبيعات"
            Case 2 : Return "فاتورة مشتريات"
            Case 15 : Return SilaDocumentTypeNames.ChainCaption(15)
            Case 16 : Return SilaDocumentTypeNames.ChainCaption(16)
            Case 17 : Return SilaDocumentTypeNames.Name(17)
            Case 18 : Return SilaDocumentTypeNames.Name(18)
            ' Any other book type gets the generic "document" caption.
            Case Else : Return "المستند"
        End Select
    End Function

    ''' <summary>Opens the production dialog of the current order-workflow document.</summary>
    Private Sub BtnOrderWfProduce_Click(sender As Object, e As EventArgs) Handles BtnOrderWfProduce.Click
        If _orderWfSnapshot Is Nothing OrElse Not _orderWfSnapshot.Active OrElse OrderWfDocument <= 0 Then Return
        Using dlg As New FrmOrderProduce(OrderWfSheet, OrderWfDocument)
            VelratoFormPlacement.CenterOnOwner(dlg, Me, False)
            dlg.ShowDialog(Me)
        End Using
        ' Queued whatever the dialog's outcome, since it may have changed the document.
        QueueOrderWorkflowRefresh()
    End Sub

    ''' <summary>Opens the pricing dialog of the current order-workflow document.</summary>
    Private Sub BtnOrderWfPrice_Click(sender As Object, e As EventArgs) Handles BtnOrderWfPrice.Click
        If _orderWfSnapshot Is Nothing OrElse Not _orderWfSnapshot.Active OrElse OrderWfDocument <= 0 Then Return
        Using dlg As New FrmOrderPricing(OrderWfSheet, OrderWfDocument)
            VelratoFormPlacement.CenterOnOwner(dlg, Me, False)
            dlg.ShowDialog(Me)
        End Using
        QueueOrderWorkflowRefresh()
    End Sub

    ''' <summary>
    ''' Drill down from the chain strip: pick a linked document of the clicked list (FrmSearch
    ''' when there are several) and open it. Each link is permission-checked — the strip is
    ''' role-blind, but a segregated role may not hold Access on a sibling document.
    ''' </summary>
    Private Sub BtnOrderWfList_Click(sender As Object, e As EventArgs) Handles BtnOrderWfProduceList.Click, BtnOrderWfFulfilList.Click, BtnOrderWfBillList.Click, BtnOrderWfOrdersList.Click, BtnOrderWfSource.Click
        If _orderWfSnapshot Is Nothing Then Return
        ' Any sender not matched above, i.e. BtnOrderWfSource, lists the source documents.
        Dim docs As List(Of SilaLinkedDocument) = If(sender Is BtnOrderWfFulfilList, _orderWfSnapshot.FulfilDocuments, If(sender Is BtnOrderWfBillList, _orderWfSnapshot.BillDocuments, If(sender Is BtnOrderWfOrdersList, _orderWfSnapshot.OrderDocuments, If(sender Is BtnOrderWfProduceList, _orderWfSnapshot.ProduceDocuments, _orderWfSnapshot.SourceDocuments))))
        If docs.Count = 0 Then Return
        Dim target = docs(0)
        If docs.Count > 1 Then
            Dim t As New DataTable()
            t.Columns.Add("i", GetType(Long)) : t.Columns.Add("no", GetType(Long)) : t.Columns.Add("name", GetType(String))
            For i = 0 To docs.Count - 1
                ' The 1-based position is used as the number, so the pick maps back to docs by
                ' index.
                t.Rows.Add(i + 1, i + 1, docs(i).Caption)
            Next
            Using ffs As New FrmSearch()
                ffs.DT = t
                ffs.Text = "المستندات المرتبطة"
                ffs.Height = 400
                ffs.GridView1.Columns.ColumnByName("colName").Caption = "المستند"
                ffs.ShowDialog(Me)
                Dim picked = CInt(ffs.ReturnedNo)
                ' Any number outside 1..docs.Count opens nothing.
                target = If(picked >= 1 AndAlso picked <= docs.Count, docs(picked - 1), Nothing)
            End Using
            If target Is Nothing Then Return
        End If
        ' Checked for the single-document case too, because the strip lists documents without
        ' regard to role.
        If Not SilaPermissionEvaluator.CanExecuteDocument(target.BookType, "Access", True) Then
            XtraMessageBox.Show(Me, "عذرًا... ليست لديك صلاحية فتح هذا المستند.", "دورة الأوامر",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        OpenOrderWorkflowDocument(Me, target.BookType, target.SheetName, target.SheetID, target.FatoraID)
    End Sub

    ''' <summary>
    ''' Open one chain document (by book/sheet/doc id ALONE — never the invoice screen's live
    ''' context), modeless. A visible, non-modal owner invoice screen is hidden behind it.
    ''' </summary>
    Friend Shared Sub OpenOrderWorkflowDocument(ByVal owner As IWin32Window, ByVal bookType As Integer, ByVal sheetName As String, ByVal sheetId As Long, ByVal fatoraId As Long)
        ' A non-positive book, sheet or document id opens nothing, silently.
        If bookType <= 0 OrElse sheetId <= 0 OrElse fatoraId <= 0 Then Return
        Dim f As New FrmFatora()
        f.FormType_Number = bookType
        f.DocumentType_Sheet = sheetId
        f.SelectedFatoraID = fatoraId
        f.Text = sheetName
        Dim ownerFatora = TryCast(owner, FrmFatora)
        ' Only a visible, modeless, top-level, non-minimized invoice screen is replaced. Hiding a
        ' modal owner would end its dialog.
        Dim replaceOwner = ownerFatora IsNot Nothing AndAlso ownerFatora.Visible AndAlso
            Not ownerFatora.Modal AndAlso ownerFatora.TopLevel AndAlso
            ownerFatora.WindowState <> FormWindowState.Minimized
        VelratoFormPlacement.CenterOnOwner(f, TryCast(owner, Form), replaceOwner)
        If ownerFatora IsNot Nothing Then
            ' Attached before Show so the owner's handler still runs if the child closes during
            ' its own load.
            AddHandler f.FormClosed, AddressOf ownerFatora.OrderWorkflowChildFormClosed
        End If
        f.Show(owner)
        ' Show can end with the child already closed or disposed (for example, a failed load). The
        ' owner is hidden only when the child really appeared, so the user is never left without a
        ' window.
        If replaceOwner AndAlso f.Visible AndAlso Not f.IsDisposed Then
            ownerFatora.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Opens the document's request-for-quote comparison; when it created exactly one order,
    ''' that order is opened.
    ''' </summary>
    Private Sub BtnOrderWfQuotes_Click(sender As Object, e As EventArgs) Handles BtnOrderWfQuotes.Click
        If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseAction(Me) Then Return
        If OrderWfDocument <= 0 Then Return
        Using dlg As New FrmRfqCompare(OrderWfSheet, OrderWfDocument)
            VelratoFormPlacement.CenterOnOwner(dlg, Me, False)
            dlg.ShowDialog(Me)
            Dim made = dlg.CreatedOrders
            ' Only exactly one created order is opened automatically. With zero or several orders,
            ' nothing opens.
            If made.Count = 1 Then OpenOrderWorkflowDocument(Me, 18, dlg.OrderBookName, made(0).TargetSheetID, made(0).TargetFatoraID)
        End Using
        ' Refreshed whatever the dialog's outcome.
        QueueOrderWorkflowRefresh()
    End Sub

    ''' <summary>
    ''' The target preview from the CURRENT screen state. Rebuilds the per-line overrides from
    ''' the still-bound (item, unit, kmia) of every grid row.
    ''' </summary>
    Private Function OrderWfScreenLines() As Dictionary(Of Long, VelratoPurchaseLineOverride)
        Dim lines As New Dictionary(Of Long, VelratoPurchaseLineOverride)()
        Try
            ' Commits the cell being edited so its value is included in the lines read below.
            GridView1.CloseEditor()
            GridView1.UpdateCurrentRow()
            Dim dCurr As Decimal = CDec(OBJ.ToDec(CurrSarf.Text, Nothing))
            ' A missing, zero or negative rate is treated as 1.
            If dCurr <= 0 Then dCurr = 1
            For i = 0 To GridView1.DataRowCount - 1
                Dim itemId As Long = CLng(OBJ.ToDec(GridView1.GetRowCellValue(i, colIDNumber), Nothing))
                ' Items with a non-positive id are skipped. Only the first grid row of each item
                ' is used, and later rows of the same item are ignored.
                If itemId <= 0 OrElse lines.ContainsKey(itemId) Then Continue For
                Dim dKmia As Decimal = CDec(OBJ.ToDec(GridView1.GetRowCellValue(i, colUnitKmia), Nothing))
                ' A zero or negative kmia becomes 1, which also keeps the price division from
                ' dividing by zero.
                If dKmia <= 0 Then dKmia = 1
                ' Example: price 30 at currency rate 2 with unit kmia 6 gives a base price of
                ' 30*2/6 = 10. A quantity of 5 gives 5*6 = 30 base units. Abs makes negative line
                ' quantities count as positive.
                lines(itemId) = New VelratoPurchaseLineOverride() With {
                    .BasePrice = CDec(OBJ.ToDec(GridView1.GetRowCellValue(i, colCurrSar), Nothing)) * dCurr / dKmia,
                    .BaseQty = Math.Abs(CDec(OBJ.ToDec(GridView1.GetRowCellValue(i, colFatoraKmia), Nothing))) * dKmia
                }
            Next
        Catch
            ' Any failure returns an empty map, never a partly filled one.
            lines.Clear()
        End Try
        Return lines
    End Function

    ''' <summary>After approving a target-side document, queue the workflow sync with the pending variance reason.</summary>
    Private Sub OrderWorkflowAfterApprove()
        ' The pending reason is cleared even when no sync is queued, so it cannot carry over to a
        ' later approval.
        Dim reason As String = _orderWfVarianceReason
        _orderWfVarianceReason = String.Empty
        If OrderWfActive() AndAlso OrderWfDocument > 0 AndAlso _orderWfSnapshot.Role = VelratoOrderStripRole.Target Then
            QueueOrderWorkflowSync(reason)
        End If
    End Sub

    ''' <summary>
    ''' Linked documents block workflow suspension: a document with fulfil, bill or order
    ''' documents in the chain is not suspendable — "close order" is the escape hatch.
    ''' Target-side documents are always allowed.
    ''' </summary>
    Private Function OrderWorkflowAllowsSuspend() As Boolean
        ' With no active workflow, or on a target-side document, suspension is always allowed.
        If Not OrderWfActive() OrElse _orderWfSnapshot.Role = VelratoOrderStripRole.Target Then Return True
        ' Only fulfil, bill and order documents block suspension. Produce and source documents do
        ' not count.
        If _orderWfSnapshot.FulfilDocuments.Count + _orderWfSnapshot.BillDocuments.Count + _orderWfSnapshot.OrderDocuments.Count = 0 Then Return True
        XtraMessageBox.Show(Me, "لهذا المستند مستندات مرتبطة به في دورة الأوامر، فلا يُعلَّق ولا تُعدَّل سطوره." & Environment.NewLine &
                            "لإيقافه استعمل «إغلاق الأمر».", "دورة الأوامر", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return False
    End Function

    ''' <summary>Subscribe to the shared layout service so the progress columns return after a layout restore.</summary>
    Private Sub OrderWorkflowLineColumnsAttach(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Remove-then-add keeps a single subscription even if Load runs more than once.
        RemoveHandler VelratoScreenLayoutService.LayoutRestored, AddressOf OrderWorkflowLineColumnsLayoutRestored
        AddHandler VelratoScreenLayoutService.LayoutRestored, AddressOf OrderWorkflowLineColumnsLayoutRestored
    End Sub

    ''' <summary>Unsubscribe from the app-wide shared layout service when the form closes.</summary>
    Private Sub OrderWorkflowLineColumnsDetach(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' The service's event holds a reference to this form, so it must be detached on close or
        ' the closed form stays reachable.
        RemoveHandler VelratoScreenLayoutService.LayoutRestored, AddressOf OrderWorkflowLineColumnsLayoutRestored
    End Sub

    ''' <summary>After this grid's layout is restored, re-apply the progress columns (deferred).</summary>
    Private Sub OrderWorkflowLineColumnsLayoutRestored(ByVal restoredView As Object)
        ' The event fires for every restored view in the application, so only this grid is
        ' handled. BeginInvoke needs a live handle.
        If restoredView IsNot GridView1 OrElse IsDisposed OrElse Disposing OrElse Not IsHandleCreated Then Return
        ' Deferred so the columns are re-applied after the restore has finished changing the
        ' layout.
        BeginInvoke(New MethodInvoker(AddressOf ApplyOrderWorkflowLineProgressColumns))
    End Sub

    ''' <summary>Per-cell values for the two progress columns, from the strip's line-progress map.</summary>
    Private Sub GridView1_OrderWorkflowUnboundColumnData(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs) Handles GridView1.CustomUnboundColumnData
        ' These columns only supply values; values set by the grid are ignored.
        If Not e.IsGetData Then Return
        If e.Column IsNot colOrderWfFulfilled AndAlso e.Column IsNot colOrderWfBilled Then Return
        Dim lp = OrderWorkflowLineProgressOf(e.Row)
        ' Without progress data the cell stays empty.
        If lp IsNot Nothing Then e.Value = If(e.Column Is colOrderWfFulfilled, lp.Fulfilled, lp.Billed)
    End Sub

    ''' <summary>The strip's per-line progress for a grid row, or Nothing (no workflow / closed / new row).</summary>
    Private Function OrderWorkflowLineProgressOf(ByVal rowObject As Object) As SilaOrderStripLineProgress
        ' The snapshot field is read once, so a refresh that swaps it mid-call cannot mix two
        ' snapshots.
        Dim snapshot = _orderWfSnapshot
        If snapshot Is Nothing OrElse snapshot.LineProgress.Count = 0 Then Return Nothing
        Dim drv = TryCast(rowObject, DataRowView)
        ' Rows without an IDNumber column have no progress.
        If drv Is Nothing OrElse Not drv.Row.Table.Columns.Contains("IDNumber") Then Return Nothing
        Dim itemId As Long = CLng(OBJ.ToDec(drv("IDNumber"), Nothing))
        If itemId <= 0 Then Return Nothing
        Dim lp As SilaOrderStripLineProgress = Nothing
        Return If(snapshot.LineProgress.TryGetValue(itemId, lp), lp, Nothing)
    End Function

    ''' <summary>Tint a progress cell (gold → green when everything ordered/received) and flag variances.</summary>
    Private Sub GridView1_OrderWorkflowRowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles GridView1.RowCellStyle
        ' Negative handles are not data rows (group or new-item rows), so they are not styled.
        If e.RowHandle < 0 Then Return
        If e.Column Is colOrderWfFulfilled OrElse e.Column Is colOrderWfBilled Then
            Dim lp = OrderWorkflowLineProgressOf(GridView1.GetRow(e.RowHandle))
            If lp Is Nothing Then Return
            Dim v As Decimal = If(e.Column Is colOrderWfFulfilled, lp.Fulfilled, lp.Billed)
            ' A zero quantity keeps the default look.
            If v > 0 Then
                ' Gold while accumulating toward the ordered qty, green once the ordered qty is reached.
                Dim baseC As Color = If((lp.Ordered > 0 AndAlso v >= lp.Ordered),
                    VelratoWorkspaceThemeHelper.SuccessColor, VelratoWorkspaceThemeHelper.WarningColor)
                e.Appearance.BackColor = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, baseC, 0.22F)
                e.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(e.Appearance.BackColor)
                ' Replaces the contrast colour from the line above only when the ordered quantity
                ' is exceeded.
                If lp.Ordered > 0 AndAlso v > lp.Ordered Then e.Appearance.ForeColor = DevExpress.LookAndFeel.DXSkinColors.ForeColors.Warning
            End If
            ' Progress cells never get the variance tint below.
            Return
        End If
        If _orderWfPriceVariance.Count = 0 AndAlso _orderWfQtyVariance.Count = 0 Then Return
        If e.Column IsNot colCurrSar AndAlso e.Column IsNot colFatoraKmia Then Return
        Dim itemId As Long = CLng(OBJ.ToDec(GridView1.GetRowCellValue(e.RowHandle, colIDNumber), Nothing))
        ' A price variance tints only the price cell, and a quantity variance only the quantity
        ' cell.
        If (e.Column Is colCurrSar AndAlso _orderWfPriceVariance.Contains(itemId)) OrElse
           (e.Column Is colFatoraKmia AndAlso _orderWfQtyVariance.Contains(itemId)) Then
            e.Appearance.BackColor = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor,
                                                                    VelratoWorkspaceThemeHelper.DangerColor, 0.28F)
            e.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(e.Appearance.BackColor)
        End If
    End Sub

    ' ===================================================================================
    ' Smart-import integration.
    ' ===================================================================================

    ''' <summary>Record the first line the screen refused.</summary>
    Private Function SmartImportRejectLine(ByVal message As String) As Boolean
        ' False means no import is running and the caller should handle the message itself.
        If _smartImportBatch Is Nothing Then Return False
        ' Only the first rejection is kept; later messages are ignored. A Nothing message is
        ' stored as empty.
        If _smartImportBatch.RejectMessage = "" Then _smartImportBatch.RejectMessage = If(message, "").Trim()
        Return True
    End Function

    ''' <summary>
    ''' Save the workflow's non-blocking warning so it reaches the final import summary.
    ''' </summary>
    Private Function SmartImportNoteWarning(ByVal message As String) As Boolean
        If _smartImportBatch Is Nothing Then Return False
        Dim m = If(message, "").Trim()
        ' Messages are trimmed, empty ones dropped, and duplicates added only once.
        If m <> "" AndAlso Not _smartImportBatch.Warnings.Contains(m) Then _smartImportBatch.Warnings.Add(m)
        Return True
    End Function

    ''' <summary>A smart import is running.</summary>
    Private ReadOnly Property SmartImportActive() As Boolean
        Get
            Return _smartImportBatch IsNot Nothing
        End Get
    End Property

    ''' <summary>Proceed when allowed; otherwise record the message as the rejection.</summary>
    Private Function SmartImportContinueOnWarning(ByVal allowed As Boolean, ByVal message As String) As Boolean
        If allowed Then Return True
        ' Recorded through the same first-rejection rule, so an earlier rejection is not
        ' overwritten.
        SmartImportRejectLine(message)
        Return False
    End Function

    Private Function SmartImportUnsupportedReason() As String
        ' Checks run in this order and the first match is reported. An empty result means pasting
        ' is allowed.
        If OBJ.ToDec(User, Nothing) <> 0 AndAlso DonDocumentLable.Visible Then
            Return "الفاتورة معتمدة؛ لا يمكن إضافة أسطر إليها."
        ElseIf IsManufacturingBatchUiActive Then
            Return "اللصق من إكسل غير متاح في دفعة التصنيع حالياً."
        ElseIf Sheet_Fatora_Resturant = 1 Then
            Return "اللصق من إكسل غير متاح في دفاتر المطاعم."
        ElseIf Sheet_Fatora_Hotel = 1 Then
            Return "اللصق من إكسل غير متاح في دفاتر الفنادق."
        ElseIf Sheet_ShowCysarex = 1 Then
            Return "اللصق من إكسل غير متاح في الدفاتر التي تستخدم الأبعاد والحزم."
        ElseIf HasSavedMarbleDetails() Then
            Return "اللصق من إكسل غير متاح في فواتير الرخام."
        End If
        Return ""
    End Function

    Private Function BuildSmartImportSettings() As SilaInvoiceImportSettings
        ' Purchase-style books never check stock when importing.
        Dim purchaseStyle = (FormType_Number = 2 OrElse FormType_Number = 3 OrElse FormType_Number = 5 OrElse
                             FormType_Number = 17 OrElse FormType_Number = 6 OrElse FormType_Number = 13 OrElse
                             FormType_Number = 18 OrElse FormType_Number = 16)
        Return New SilaInvoiceImportSettings() With {
            .FormType = CLng(FormType_Number),
            .SheetID = CLng(DocumentType_Sheet),
            .FatoraID = CLng(OBJ.ToDec(FatoraID.Text, Nothing)),
            .StoreID = CLng(OBJ.ToDec(StoreID.Text, Nothing)),
            .AllowRepeatItem = (OBJ.ToDec(ProgDr("AlowRepeateItem"), Nothing) <> 0),
            .UserCanSkipStock = (IsNothing(UserDr) OrElse OBJ.ToDec(UserDr("UserSkipItemMelsavel"), Nothing) <> 0),
            .CheckStock = Not purchaseStyle AndAlso Sheet_SkipCheackItemMelsavel <> 1,
            .PriceRequired = (IsNothing(UserDr) OrElse OBJ.ToDec(UserDr("ShowSarPay"), Nothing) = 1),
            .CanChangePrice = (IsNothing(UserDr) OrElse OBJ.ToDec(UserDr("ChangeSarPay"), Nothing) <> 0),
            .ExpiryEnabled = SilaExpiryDateSettings.IsEnabled(),
            .SheetScopeFiltered = (Sheet_AllowFatoraItemGroupSheet <> 0),
            .IncludePackageBarcode = (Sheet_ChFatoraBarcode = 1 AndAlso Sheet_ShowCysarex = 1),
            .CanCreateItems = (IsNothing(UserDr) OrElse OBJ.ToDec(UserDr("BarItem"), Nothing) <> 0),
            .NewItemPriceIsCost = (FormType_Number = 2 OrElse FormType_Number = 16),
            .UserCanSkipSerial = (IsNothing(UserDr) OrElse OBJ.ToDec(UserDr("SkipSerialNo"), Nothing) = 1),
            .ImportLines = AddressOf ImportPastedLinesAsync
        }
    End Function

    ''' <summary>
    ''' Ask for a path for the export file. Returns the chosen path, or Nothing when the
    ''' dialog was cancelled.
    ''' </summary>
    Private Function ChooseSilaExportPath(ByVal defaultName As String, ByVal owner As IWin32Window) As String
        Using dlg As New SaveFileDialog()
            dlg.Filter = "Excel (*.xlsx)|*.xlsx"
            ' Invalid file-name characters become underscores, e.g. "a/b" becomes "a_b.xlsx".
            ' defaultName must not be Nothing.
            dlg.FileName = String.Join("_", defaultName.Split(Path.GetInvalidFileNameChars())).Trim() & ".xlsx"
            dlg.Title = "تصدير إلى سيلا"
            ' A Nothing owner falls back to this form.
            If dlg.ShowDialog(If(owner, Me)) <> DialogResult.OK Then Return Nothing
            Return dlg.FileName
        End Using
    End Function

End Class
