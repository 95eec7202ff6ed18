Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Public Class FrmOrderQueue
    Inherits DevExpress.XtraEditors.XtraForm

    Private _loading As Boolean
    Private _reloadPending As Boolean
    Private _version As Integer
    ' صلاحيات أذونات الإصدار/الاستلام تُفحص عند التحميل لاستبعاد ما لا يحقّ للمستخدم فتحه...
    Private _allowedIssue As Boolean
    Private _allowedReceipt As Boolean
    ' صلاحية تسجيل الإنتاج تُحسب عند التحميل...
    Private _allowedProduce As Boolean

    ' الطابور المعروض: المخازن = أذونات التسليم (اعتماد) أو الاستلام (إدخال)، التصنيع = أوامر البيع بأصناف إنتاج لم تصنع بعد، الفواتير = أوامر استُلمت/سُلّمت ولم تُفوتر بعد...
    Public Property Mode As SilaOrderQueueMode = SilaOrderQueueMode.Fulfil

    Private Sub FrmOrderQueue_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        _allowedIssue = SilaPermissionEvaluator.CanExecuteDocument(15L, "Access", True)
        _allowedReceipt = SilaPermissionEvaluator.CanExecuteDocument(16L, "Access", True)
        _allowedProduce = OrderQueueProduceAllowed()
        ' ApplyMode fills the scope items, so it must run before SelectedIndex is set.
        ApplyMode()
        SideEditor.SelectedIndex = 0
        ' The handler is attached only after the first selection, so setting index 0 does not
        ' start a load before the one below.
        AddHandler SideEditor.SelectedIndexChanged, AddressOf SideEditor_SelectedIndexChanged
        ShowQueue()
    End Sub

    ' تجهيز واجهة الطابور حسب الوضع: عناصر التصفية وأعمدة كل وضع...
    Private Sub ApplyMode()
        Dim isFulfil = Mode = SilaOrderQueueMode.Fulfil
        Dim isProduce = Mode = SilaOrderQueueMode.Produce

        '
        ' نصوص الوضع الحالي وترويسته وعنوان النافذة...
        '
        HeaderLabel.Text = If(isFulfil, "بانتظار التسليم والاستلام", If(isProduce, "بانتظار التصنيع", "بانتظار الفاتورة"))
        DescriptionLabel.Text = If(isFulfil, "الأذونات المعلّقة التي أنشأتها الأوامر المؤكدة؛ افتح الإذن وراجع الكميات ثم اعتمده.",
                                If(isProduce, "أوامر البيع المؤكدة التي فيها أصناف إنتاج لم يصنع بعد؛ سجّل الإنتاج فيفتح أمر عملها نفسه.",
                                "أوامر استُلمت أو سُلّمت كمياتها ولم تُفوتر بعد."))
        Text = If(isFulfil, "المخازن | بانتظار التسليم والاستلام", If(isProduce, "التصنيع | بانتظار التصنيع", "المشتريات والمبيعات | بانتظار الفاتورة"))

        '
        ' عناصر التصفية: أذون معلّقة في المخازن (الكل/التسليم/الاستلام)،
        ' أوامر البيع في التصنيع، والمشتريات/المبيعات في الفواتير...
        '
        SideEditor.Properties.Items.Clear()
        If isFulfil Then
            SideEditor.Properties.Items.AddRange({"الكل", "التسليم", "الاستلام"})
            SideEditor.ToolTip = "كل الأذون المعلّقة أو أذون التسليم فقط أو أذون الاستلام فقط"
        ElseIf isProduce Then
            SideEditor.Properties.Items.AddRange({"أوامر البيع"})
            SideEditor.ToolTip = "أوامر البيع (التوريد) التي فيها أصناف إنتاج متبقية"
        Else
            SideEditor.Properties.Items.AddRange({"الكل", "المشتريات", "المبيعات"})
            SideEditor.ToolTip = "أوامر الشراء أو أوامر البيع (التوريد) أو كلاهما"
        End If

        '
        ' الأعمدة الخاصة بكل وضع...
        '
        colOrderNumbers.Visible = isFulfil
        colStoreName.Visible = isFulfil
        colLineCount.Visible = isFulfil
        colTotalQty.Visible = isFulfil
        ' أعمدة القيم المالية (المطلوب/المستلم/المفوتر/المتبقي) تظهر في وضع الفواتير فقط لمن يحقّ له رؤية المبالغ...
        Dim canQueueValues = Not isFulfil AndAlso Not isProduce AndAlso QueueValuesAllowed()
        For Each valueColumn In {colOrderedValue, colFulfilledValue, colBilledValue, colRemainingValue}
            valueColumn.Visible = canQueueValues
            valueColumn.OptionsColumn.AllowShowHide = canQueueValues
            valueColumn.OptionsColumn.ShowInCustomizationForm = canQueueValues
        Next
        colRemainingReceivedQty.Visible = Not isFulfil AndAlso Not isProduce
        colLastPermitDate.Visible = Not isFulfil AndAlso Not isProduce
        colTypeCaption.Visible = Not isProduce
        colSheetName.Visible = Not isProduce
        colWorkOrder.Visible = isProduce
        colItemName.Visible = isProduce
        colOrderedQty.Visible = isProduce
        colProducedQty.Visible = isProduce
        colRemainingQty.Visible = isProduce
        colExpectedDate.Visible = isProduce
        ' These indexes put the order column before the party column in fulfil mode. The produce
        ' block below sets its own order.
        If isFulfil Then colOrderNumbers.VisibleIndex = 4
        colPartyName.VisibleIndex = 5
        If isProduce Then
            colDocumentNo.VisibleIndex = 0
            colDocumentDate.VisibleIndex = 1
            colPartyName.VisibleIndex = 2
            colWorkOrder.VisibleIndex = 3
            colItemName.VisibleIndex = 4
            colOrderedQty.VisibleIndex = 5
            colProducedQty.VisibleIndex = 6
            colRemainingQty.VisibleIndex = 7
            colExpectedDate.VisibleIndex = 8
        End If

        '
        ' نص زر الفتح يوافق المجال...
        '
        BtnOpen.Text = If(isFulfil, "فتح الإذن", If(isProduce, "فتح الأمر", "فتح الأمر"))
        BtnOpen.AccessibleName = BtnOpen.Text
        BtnOpen.ToolTip = If(isFulfil, "فتح الإذن المحدد (أو النقر المزدوج) وراجع الكميات ثم اعتمده", "فتح الأمر المحدد (أو النقر المزدوج)")

        ' زر الفاتورة في وضع الفواتير فقط لمن يملك صلاحية إنشاء فاتورة من أمر...
        BtnInvoice.Visible = Not isFulfil AndAlso Not isProduce AndAlso CanCreateAnyInvoice()
        ' Both buttons start disabled. The Update routines enable them once a row is focused and,
        ' for invoices, the row's rights pass.
        BtnInvoice.Enabled = False
        BtnProduce.Visible = isProduce AndAlso _allowedProduce  ' إخفاء زر الإنتاج إذا لم يكن للمستخدم صلاحية...
        BtnProduce.Enabled = False
    End Sub

    ' إظهار أعمدة قيم الشراء/المبيعات المالية في طابور الفواتير (المطلوب/المستلم/المفوتر/المتبقي) لمن يحقّ له سعر التكلفة...
    Private Shared Function QueueValuesAllowed() As Boolean
        Try
            Return VelratoSalesWorkspaceDataService.CanCurrentUserViewAmounts()
        Catch
            Return False
        End Try
    End Function

    '
    ' صلاحية التسجيل: إنشاء مستند الإنتاج الناتج عن الأمر (17) مع صلاحية إنشائه من الأمر،
    ' أو صلاحية الوصول لوضع الإنتاج...
    '
    Private Shared Function OrderQueueProduceAllowed() As Boolean
        Try
            ' A result of 0 or less means order type 17 has no produce target. The check then
            ' falls back to the production-access right.
            Dim produceBook = VelratoOrderDocumentFactory.TargetBookType(17, SilaDocumentLinkKind.Produce)
            If produceBook > 0 AndAlso SilaPermissionEvaluator.CanExecuteDocument(produceBook, "Create", True) Then
                Dim fromOrder = SilaOrderWorkflowHost.PermissionKey(produceBook, "fromorder")
                ' An empty key means no extra "from order" right is required beyond the Create
                ' right.
                If fromOrder = String.Empty OrElse SilaOrderWorkflowHost.CanExecute(fromOrder) Then Return True
            End If
            Return SilaOrderWorkflowHost.CanExecute("workorders.production.access")
        Catch
            Return False
        End Try
    End Function

    ' هل يملك المستخدم صلاحية إنشاء فاتورة المشتريات أو المبيعات من أمر؟؟؟
    Private Shared Function CanCreateAnyInvoice() As Boolean
        Return CanCreateInvoice(18) OrElse
               CanCreateInvoice(17)
    End Function

    Private Shared Function CanCreateInvoice(orderBookType As Integer) As Boolean
        Dim targetBook = VelratoOrderDocumentFactory.TargetBookType(orderBookType, SilaDocumentLinkKind.Bill)
        If targetBook <= 0 OrElse Not SilaPermissionEvaluator.CanExecuteDocument(targetBook, "Create", True) Then Return False
        Dim fromOrder = SilaOrderWorkflowHost.PermissionKey(targetBook, "fromorder")
        ' Both the Create right on the target book and the "from order" key, when one exists, must
        ' pass.
        Return fromOrder = String.Empty OrElse SilaOrderWorkflowHost.CanExecute(fromOrder)
    End Function

    Private Sub SideEditor_SelectedIndexChanged(sender As Object, e As EventArgs)
        ShowQueue()
    End Sub

    ' تمكين زر الفاتورة بحسب صلاحية إنشاء الفاتورة من بند الطابور المحدد (كل بند يعود لأمر بيع أو شراء) ...
    Private Sub UpdateInvoiceButton()
        If Mode <> SilaOrderQueueMode.Bill Then Return
        Dim row = QueueView.GetFocusedDataRow()
        ' BookType is the row's order type (17 or 18). It selects which invoice book's rights
        ' apply.
        BtnInvoice.Enabled = row IsNot Nothing AndAlso CanCreateInvoice(CInt(OBJ.ToDec(row("BookType"), Nothing)))
    End Sub

    ' زر تسجيل الإنتاج متاح بوضع الإنتاج عندما يُحدّد صف...
    Private Sub UpdateProduceButton()
        If Mode <> SilaOrderQueueMode.Produce Then Return
        BtnProduce.Enabled = (QueueView.GetFocusedDataRow() IsNot Nothing)
    End Sub

    Private Sub QueueView_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles QueueView.FocusedRowChanged
        UpdateInvoiceButton()
        UpdateProduceButton()
    End Sub

    Private Sub QueueView_DoubleClick(sender As Object, e As EventArgs) Handles QueueView.DoubleClick
        OpenFocusedRow()
    End Sub

    Private Sub BtnOpen_Click(sender As Object, e As EventArgs) Handles BtnOpen.Click
        OpenFocusedRow()
    End Sub

    Private Sub OpenFocusedRow()
        Dim row = QueueView.GetFocusedDataRow()
        If row Is Nothing Then Return

        ' فحص صلاحية فتح نوع المستند قبل التحميل...
        Dim bookType = CInt(OBJ.ToDec(row("BookType"), Nothing))
        If Not SilaPermissionEvaluator.CanExecuteDocument(bookType, "Access", True) Then
            XtraMessageBox.Show(Me, "عذرًا... ليست لديك صلاحية فتح هذا المستند.", "دورة الأوامر", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' Opened modeless and owned by this form. The queue is not refreshed when the document
        ' closes.
        Dim frm As New FrmFatora With {
            .FormType_Number = bookType,
            .DocumentType_Sheet = CLng(OBJ.ToDec(row("SheetID"), Nothing)),
            .SelectedFatoraID = CLng(OBJ.ToDec(row("FatoraID"), Nothing)),
            .Text = Convert.ToString(row("SheetName"))
            }
        VelratoFormPlacement.CenterOnOwner(frm, Me, False)
        frm.Show(Me)
    End Sub

    '
    ' تسجيل إنتاج للأمر المحدد: يُنشأ إذن استلام إنتاج معلّق يعتمده أمين المخزن...
    '
    Private Sub BtnProduce_Click(sender As Object, e As EventArgs) Handles BtnProduce.Click
        Dim row = QueueView.GetFocusedDataRow()
        If row Is Nothing Then Return
        ' Modal: the user records production here and closes; then the queue is refreshed.
        Using frm As New FrmOrderProduce(CLng(OBJ.ToDec(row("SheetID"), Nothing)), CLng(OBJ.ToDec(row("FatoraID"), Nothing)))
            VelratoFormPlacement.CenterOnOwner(frm, Me, False)
            ' The queue is refreshed after the dialog closes, whether or not production was
            ' recorded.
            frm.ShowDialog(Me)
        End Using
        ShowQueue()
    End Sub

    Private Sub QueueView_CustomDrawEmptyForeground(sender As Object, e As CustomDrawEventArgs) Handles QueueView.CustomDrawEmptyForeground
        ' Nothing is drawn before the first load binds a source, so the empty message never shows
        ' while loading.
        If QueueView.RowCount > 0 OrElse QueueGrid.DataSource Is Nothing Then Return

        Dim area = e.Bounds
        ' Falls back to the grid's client area when the event supplies no usable bounds.
        If area.Width <= 0 OrElse area.Height <= 0 Then area = QueueGrid.ClientRectangle

        Dim message = If(Mode = SilaOrderQueueMode.Fulfil, "لا توجد أذونات معلّقة بانتظار التسليم أو الاستلام.",
                   If(Mode = SilaOrderQueueMode.Produce, "لا توجد أصناف إنتاج بانتظار التصنيع.",
                           "لا توجد أوامر بانتظار الفاتورة."))
        Using emptyFont As New Font("Segoe UI", 12.0F, FontStyle.Regular), brush As New SolidBrush(VelratoWorkspaceThemeHelper.GetMutedTextColor(VelratoWorkspaceThemeHelper.WindowColor)), format As New StringFormat(StringFormatFlags.DirectionRightToLeft)
            format.Alignment = StringAlignment.Center
            format.LineAlignment = StringAlignment.Center
            e.Graphics.DrawString(message, emptyFont, brush, New RectangleF(area.Left, area.Top, area.Width, area.Height), format)
        End Using
        e.Handled = True
    End Sub

    Private Sub BtnRefresh_Click(sender As Object, e As EventArgs) Handles BtnRefresh.Click
        ShowQueue()
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Close()
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' This is handled at form level, so F11 and Escape act even while the find box has focus.
        If keyData = Keys.F11 Then
            BtnRefresh.PerformClick()
            Return True
        ElseIf keyData = Keys.Escape Then
            Close()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ' تحميل الطابور بخلفية غير متزامنة ... يشير "_loading" إلى وجود تحميل سابق قيد التنفيذ لتجنب التكرارات ...
    ' يُمسك "_version" بأحدث نسخة من التحميل فقط ، لتفادي عرض نتائج قديمة إذا انتهت مهمة سابقة بعد الجديدة ...
    Private Async Sub ShowQueue()
        ' A call made while a load is running is not started at once but queued; one more load
        ' runs when the current one ends. For example, a scope change during a load reloads after it.
        If _loading Then
            _reloadPending = True
            Return
        End If
        _loading = True
        ' Each load takes a new number. Only the load that still holds the latest number may bind
        ' its result.
        _version += 1
        Dim version = _version
        ' لقطة هوية المستخدم/الشركة على الخيط الحالي قبل الانتقال للخيط الخلفي ...
        Dim company = VelratoReadOnlyDataLoader.CaptureCompanySource()
        Dim userID As Long = CLng(OBJ.ToDec(User, Nothing))
        Dim branchScope = VelratoBranchScope.SheetCondition("BranchID")
        Dim fulfilMode = Mode = SilaOrderQueueMode.Fulfil
        StatusLabel.Text = "جاري التحميل..."
        BtnRefresh.Enabled = False

        Try
            Dim table As DataTable
            If Mode = SilaOrderQueueMode.Produce Then
                table = Await Task.Run(Function() VelratoOrderWorkflowScreenService.LoadProduceQueue(company, userID, branchScope))
            ElseIf fulfilMode Then
                ' المخازن: نوع الإذن (التسليم/الاستلام/كلاهما) بحسب صلاحية المستخدم...
                Dim fulfilType = If(SideEditor.SelectedIndex = 1, 15, If(SideEditor.SelectedIndex = 2, 16, 0))
                ' Without the matching right the load is skipped and an empty table is shown. With
                ' "all" and only one right, both kinds are loaded and the disallowed rows are
                ' removed below.
                If fulfilType = 15 AndAlso Not _allowedIssue Then
                    table = New DataTable()
                ElseIf fulfilType = 16 AndAlso Not _allowedReceipt Then
                    table = New DataTable()
                ElseIf Not _allowedIssue AndAlso Not _allowedReceipt Then
                    table = New DataTable()
                Else
                    table = Await Task.Run(Function() VelratoOrderWorkflowScreenService.LoadFulfilQueue(company, userID, fulfilType, branchScope))
                    ' Walks backwards so RemoveAt does not shift the rows still to be checked.
                    For i As Integer = table.Rows.Count - 1 To 0 Step -1
                        Dim bt = CInt(OBJ.ToDec(table.Rows(i)("BookType"), Nothing))
                        ' And binds tighter than OrElse, so this reads (issue permit without issue
                        ' right) OrElse (receipt permit without receipt right).
                        If bt = 15 AndAlso Not _allowedIssue OrElse bt = 16 AndAlso Not _allowedReceipt Then
                            table.Rows.RemoveAt(i)
                        End If
                    Next
                    table.AcceptChanges()
                End If
            Else
                ' This maps to the bill scope items: index 1 (purchases) passes 18, index 2
                ' (sales) passes 17, and 0 covers both.
                Dim side = If(SideEditor.SelectedIndex = 1, 18, If(SideEditor.SelectedIndex = 2, 17, 0))
                table = Await Task.Run(Function() VelratoOrderWorkflowScreenService.LoadBillQueue(company, userID, side, branchScope))
                ' The amounts are cleared in the bound table itself, not only hidden in the grid,
                ' so users without the amount right never receive the values.
                If Not QueueValuesAllowed() Then
                    For Each columnName In {"OrderedValue", "FulfilledValue", "BilledValue", "RemainingValue"}
                        If Not table.Columns.Contains(columnName) Then Continue For
                        ' Columns loaded as non-nullable would reject DBNull, so nulls are allowed
                        ' first.
                        table.Columns(columnName).AllowDBNull = True
                        For Each row As DataRow In table.Rows
                            row(columnName) = DBNull.Value
                        Next
                    Next
                    table.AcceptChanges()
                End If
            End If
            ' After the await the form may be closed or a newer load may have started. In either
            ' case this result is discarded.
            If IsDisposed OrElse version <> _version Then Return
            QueueGrid.DataSource = table
            Dim label = If(fulfilMode, "الأذونات المعلّقة: ", If(Mode = SilaOrderQueueMode.Produce, "أوامر الإنتاج: ", "الأوامر: "))
            ' A notice is appended when the order workflow is turned off for this company.
            StatusLabel.Text = label & table.Rows.Count.ToString("n0") & If(VelratoOrderWorkflowSettings.IsEnabled(company), "", "    |    دورة الأوامر غير مفعّلة في «إعدادات النظام»")
            If Mode = SilaOrderQueueMode.Bill Then UpdateInvoiceButton()
            If Mode = SilaOrderQueueMode.Produce Then UpdateProduceButton()
        Catch ex As Exception
            StatusLabel.Text = "تعذر تحميل الطابور: " & ex.Message
        Finally
            _loading = False
            BtnRefresh.Enabled = True
            If _reloadPending AndAlso Not IsDisposed Then
                _reloadPending = False
                ShowQueue()
            End If
        End Try
    End Sub

    ' إنشاء فاتورة المشتريات أو المبيعات من الأمر المحدد في الطابور ... بحسب نوع المستند في الأمر ...
    Private Async Sub BtnInvoice_Click(sender As Object, e As EventArgs) Handles BtnInvoice.Click
        Dim row = QueueView.GetFocusedDataRow()
        If row Is Nothing Then Return

        ' صلاحية فاتورة المشتريات/المبيعات من الأمر قبل بدء العملية...
        If Not CanCreateInvoice(CInt(OBJ.ToDec(row("BookType"), Nothing))) Then
            XtraMessageBox.Show(Me, "عذرًا... ليست لديك صلاحية إنشاء فاتورة من هذا الأمر.", "دورة الأوامر", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' تحديث الطابور عند نجاح إنشاء الفاتورة...
        If Await FrmFatora.OrderWfCreateInvoiceAsync(Me, CLng(OBJ.ToDec(row("SheetID"), Nothing)), CLng(OBJ.ToDec(row("FatoraID"), Nothing)), True) Then ShowQueue()
    End Sub

End Class
