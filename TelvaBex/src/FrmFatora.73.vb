' Builds the order-workflow strip above the invoice: badges for fulfilment, billing and order
' state, plus buttons for the next steps the user may take on the current document.
' ApplyOrderWorkflowStrip reads the cached snapshot in _orderWfSnapshot and hides every item in
' the layout. ApplyOrderWorkflowContent then shows only the items that fit the snapshot's role.
' The strip then sets its own visibility, arranges its items and refreshes the grid's progress
' columns. Arranging first tries wide items, then compact ones, and moves the badges to a second
' row only if items still overflow. The button grouping from OrderWfGroups drives both the margins
' and the painted rounded frames, which share the scaled inflate kept in _orderWfFrameInflate.
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.API.Native
Imports CalbeRo
Imports Telegram.Bot
Partial Public Class FrmFatora

#Region "أمر الشراء — شريط دورة الأمر (إجرائي فقط) — سلامير أعلى الفاتورة"

    ''' <summary>
    ''' Rebuilds the strip from the current snapshot. A read failure is shown as a single state
    ''' badge in place of the content, and the grid columns are refreshed on every call, so they
    ''' also hide when the strip does.
    ''' </summary>
    Private Sub ApplyOrderWorkflowStrip()
        Dim ss = _orderWfSnapshot

        ' The final-save button is hidden whenever the workflow is active for an order or
        ' predecessor book type, even when no saved order exists yet.
        If ss IsNot Nothing AndAlso ss.Active AndAlso (VelratoOrderWorkflowChain.IsOrderType(ss.BookType) OrElse VelratoOrderWorkflowChain.IsPredecessorType(ss.BookType)) Then
            BtnSaveAsFinalFatora.Visible = False
        End If

        ' A Target-role document with no source documents has nothing to show. Order and
        ' Predecessor roles show the strip as soon as the snapshot is active and exists.
        Dim stripVisible = ss IsNot Nothing AndAlso ss.Active AndAlso ss.Exists AndAlso
                      (ss.Role <> VelratoOrderStripRole.Target OrElse ss.SourceDocuments.Count <> 0)

        OrderWorkflowStrip.SuspendLayout()
        Try
            ' Every item is hidden first. ApplyOrderWorkflowContent only turns items on, so
            ' without this step buttons and badges from an earlier snapshot or role would stay
            ' visible.
            For Each group As Control In OrderWorkflowLayout.Controls
                group.Visible = False
            Next

            ' Color.Empty makes ShowBadge use the neutral primary tint for the error message.
            If _orderWfReadFailed Then
                ShowBadge(OrderWfStateBadge, "تعذّر تحميل حالة دورة الأوامر. تُعاد المحاولة عند العودة إلى النافذة.", Color.Empty)
            ElseIf stripVisible Then
                ApplyOrderWorkflowContent(ss)
            End If

            ' The strip stays visible on a read failure even when no snapshot exists, so the error
            ' badge can be seen.
            OrderWorkflowStrip.Visible = stripVisible OrElse _orderWfReadFailed
        Finally
            OrderWorkflowStrip.ResumeLayout(True)
        End Try

        ' Arranging needs the strip visible, because hidden items have no meaningful bounds.
        ' ArrangeOrderWorkflowGroups also returns early on its own in that case.
        If OrderWorkflowStrip.Visible Then ArrangeOrderWorkflowGroups()
        ApplyOrderWorkflowLineProgressColumns()
    End Sub

    ''' <summary>
    ''' تغيير عناوين/إظهار أعمدة نسب الاستلام والفوترة ليعكسا حسب الكمية.</summary>
    ''' <remarks>عند عدم وجود أمر محفوظ يُعاد الوضع الافتراضي للأعمدة.</remarks>
    Private Sub ApplyOrderWorkflowLineProgressColumns()
        ' The columns may not exist yet while the form is being built, so the method does nothing
        ' then.
        If GridView1 Is Nothing OrElse colOrderWfFulfilled Is Nothing OrElse colOrderWfBilled Is Nothing Then Return

        Dim ss = _orderWfSnapshot
        ' Progress columns appear only for an order whose state is Confirmed or Closed. Drafts and
        ' the other roles keep the default hidden columns.
        Dim showColumns = ss IsNot Nothing AndAlso ss.Active AndAlso ss.Exists AndAlso
                   ss.Role = VelratoOrderStripRole.Order AndAlso
                   (ss.OrderState = SilaOrderState.Confirmed OrElse ss.OrderState = SilaOrderState.Closed)
        GridView1.BeginUpdate()
        Try
            If showColumns Then
                colOrderWfFulfilled.Caption = If(VelratoOrderWorkflowChain.IsPurchaseSide(ss.BookType), "المستلمة", "المسلّمة")
                colOrderWfBilled.Caption = "المفوترة"
                ' Columns are placed only when one of them is hidden, so a position set on an
                ' earlier call is kept. For example, with the quantity column at visible index 3,
                ' the columns go to 4 and 5. If the quantity column is hidden and 6 columns are
                ' visible, they go to 6 and 7.
                If Not colOrderWfFulfilled.Visible OrElse Not colOrderWfBilled.Visible Then
                    Dim afterIndex As Integer = If(colFatoraKmia.Visible, colFatoraKmia.VisibleIndex, GridView1.VisibleColumns.Count - 1)
                    colOrderWfFulfilled.VisibleIndex = afterIndex + 1
                    colOrderWfBilled.VisibleIndex = afterIndex + 2
                End If
            Else
                If colOrderWfFulfilled.Visible Then colOrderWfFulfilled.Visible = False
                If colOrderWfBilled.Visible Then colOrderWfBilled.Visible = False
            End If
        Finally
            GridView1.EndUpdate()
        End Try
        ' Repaints the rows and recomputes the footer summaries after the columns change.
        GridView1.InvalidateRows()
        GridView1.UpdateSummary()
    End Sub

    ' المجموعات المنطقية لحالة الأمر: الثالثة تضم الإنتاج فقط.
    Private Function OrderWfGroups() As SimpleButton()()
        ' The group table is built once and cached. Each inner array is one visual group: the
        ' margin step and the frame painter treat a group with two or more visible buttons as a
        ' single framed unit.
        If _orderWfGroups Is Nothing Then
            _orderWfGroups = New SimpleButton()() _
            {
                New SimpleButton() {BtnOrderWfConfirm},
                New SimpleButton() {BtnOrderWfWorkOrder},
                New SimpleButton() {BtnOrderWfProduce, BtnOrderWfProduceList},
                New SimpleButton() {BtnOrderWfCreateFulfil, BtnOrderWfFulfilList},
                New SimpleButton() {BtnOrderWfPrice, BtnOrderWfCreateBill, BtnOrderWfBillList},
                New SimpleButton() {BtnOrderWfCreateOrder, BtnOrderWfQuotes, BtnOrderWfOrdersList},
                New SimpleButton() {BtnOrderWfSource},
                New SimpleButton() {BtnOrderWfClose, BtnOrderWfReopen}
            }
        End If
        Return _orderWfGroups
    End Function

    ''' <summary>
    ''' Runs when the strip's visibility or the layout's client size changes. The flag stops
    ''' re-entry, because the steps below resize controls and the strip height, which can raise
    ''' these same events again.
    ''' </summary>
    Private Sub ArrangeOrderWorkflowGroups() Handles OrderWorkflowStrip.VisibleChanged, OrderWorkflowLayout.ClientSizeChanged
        If _arrangingOrderStrip OrElse IsDisposed OrElse Disposing OrElse OrderWorkflowStrip Is Nothing OrElse OrderWorkflowLayout Is Nothing Then Return
        If Not OrderWorkflowStrip.Visible Then Return

        _arrangingOrderStrip = True
        Try
            ' Each pass starts from one row with wide items and full margins, so a strip that has
            ' become wider can return to a single row.
            SetOrderBadgeRow(False)
            FitOrderWorkflowItems(False)
            ApplyOrderWorkflowGroupMargins(7, 3)

            ' Overflow is handled in two steps: first tighter margins (4 and 2) with compact
            ' widths, and only if items still overflow, a second row for the badges.
            If OrderWorkflowItemsOverflow() Then
                ApplyOrderWorkflowGroupMargins(4, 2)
                FitOrderWorkflowItems(True)
                If OrderWorkflowItemsOverflow() Then SetOrderBadgeRow(True)
            End If

            OrderWorkflowLayout.Invalidate()
        Finally
            _arrangingOrderStrip = False
        End Try
    End Sub

    Private Function OrderWorkflowItemsOverflow() As Boolean
        ' Forces a layout pass so the bounds are current. Any visible item that starts left of
        ' zero or ends past the client width counts as overflowing.
        OrderWorkflowLayout.PerformLayout()
        Return OrderWorkflowLayout.Controls.Cast(Of Control)().Any(Function(item) item.Visible AndAlso (item.Left < 0 OrElse item.Right > OrderWorkflowLayout.ClientSize.Width))
    End Function

    Private Sub SetOrderBadgeRow(wrapped As Boolean)

        Dim requiredRows = If(wrapped, 2, 1)
        ' Nothing changes when the layout already has the requested row count, so collapsing back
        ' to one row only happens from a wrapped state.
        If OrderWorkflowLayout.RowCount = requiredRows Then Return

        ' The scale is relative to 96 DPI. At 144 DPI it is 1.5, so the badge row height becomes
        ' 60 pixels.
        Dim dpiScale = DeviceDpiOf(Me) / 96.0F
        Dim badges = New LabelControl() {OrderWfFulfilBadge, OrderWfBillBadge, OrderWfStateBadge}
        ' These are the column indexes of the visible buttons in ascending order. In wrapped mode
        ' the three badges sit under the first three of these columns.
        Dim buttonColumns As Integer() = OrderWorkflowLayout.Controls.OfType(Of SimpleButton).Where(Function(btn) btn.Visible).Select(Function(btn) OrderWorkflowLayout.GetColumn(btn)).OrderBy(Function(column) column).ToArray()
        Dim badgeHeight = CInt(40 * dpiScale)
        OrderWorkflowLayout.SuspendLayout()
        Try
            OrderWorkflowLayout.MinimumSize = New Size(0, If(wrapped, 2 * badgeHeight, 0))

            If wrapped Then
                ' The strip grows to two badge rows plus its padding. For example, at 96 DPI and a
                ' vertical padding of 8, the height is 88.
                OrderWorkflowStrip.Height = 2 * badgeHeight + OrderWorkflowStrip.Padding.Vertical
                OrderWorkflowStrip.PerformLayout()
                OrderWorkflowLayout.RowCount = 2
                OrderWorkflowLayout.RowStyles(0).SizeType = SizeType.Absolute
                OrderWorkflowLayout.RowStyles(0).Height = badgeHeight
                OrderWorkflowLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, badgeHeight))
            End If

            For index As Integer = 0 To badges.Length - 1
                ' When wrapped, badge i goes under the i-th visible button column. If there are
                ' fewer buttons than badges, or the layout is not wrapped, the badge's own index
                ' is used as its column, on the last row.
                Dim column = If(wrapped AndAlso index < buttonColumns.Length, buttonColumns(index), index)
                OrderWorkflowLayout.SetCellPosition(badges(index), New TableLayoutPanelCellPosition(column, requiredRows - 1))
            Next

            If Not wrapped Then
                OrderWorkflowLayout.RowStyles.RemoveAt(1)
                OrderWorkflowLayout.RowCount = 1
                OrderWorkflowLayout.RowStyles(0).SizeType = SizeType.Percent
                OrderWorkflowLayout.RowStyles(0).Height = 100.0F
                OrderWorkflowStrip.Height = badgeHeight + OrderWorkflowStrip.Padding.Vertical
            End If

            For Each ctl As Control In OrderWorkflowLayout.Controls
                If Not ctl.Visible Then Continue For
                ' Buttons are 34 DIP tall and badges use InvoiceMinimumRowHeight, both scaled by
                ' DPI.
                ctl.Height = CInt((If(TypeOf ctl Is SimpleButton, 34, InvoiceMinimumRowHeight)) * dpiScale)
            Next
        Finally
            OrderWorkflowLayout.ResumeLayout(True)
        End Try
    End Sub

    ''' <summary>
    ''' Sets widths to the larger of a minimum and the control's best size plus padding. Buttons
    ''' have a minimum of 124 DIP (84 compact) and badges 112 (72 compact). At 1.25 scale, a compact
    ''' button is at least 105 pixels wide.
    ''' </summary>
    Private Sub FitOrderWorkflowItems(compact As Boolean)
        Dim dpiScale = DeviceDpiOf(Me) / 96.0F
        For Each ctl As Control In OrderWorkflowLayout.Controls
            If Not ctl.Visible Then Continue For

            Dim btn = TryCast(ctl, SimpleButton)
            Dim badge = TryCast(ctl, LabelControl)
            Dim desiredWidth As Integer
            If btn IsNot Nothing Then
                desiredWidth = Math.Max(CInt((If(compact, 84, 124)) * dpiScale), btn.CalcBestSize().Width + CInt(6 * dpiScale))
            ElseIf badge IsNot Nothing Then
                desiredWidth = Math.Max(CInt((If(compact, 72, 112)) * dpiScale), badge.CalcBestSize().Width + CInt((If(compact, 6, 14)) * dpiScale))
            Else
                Continue For
            End If

            ' The width is assigned only when it differs, so controls whose width is unchanged are
            ' not resized.
            If ctl.Width <> desiredWidth Then ctl.Width = desiredWidth
        Next
    End Sub

    ''' <summary>
    ''' يوزّع تجميعات الأزرار: المسافة الخارجية بين المجموعات والداخلية داخل المجموعة.
    ''' الحشوة موجبة دائمًا ليبقى كل زر داخل إطار تجميعه.
    ''' </summary>
    Private Sub ApplyOrderWorkflowGroupMargins(outerGap As Integer, frameInflate As Integer)
        Dim dpiScale = DeviceDpiOf(Me) / 96.0F
        Dim outerMargin = CInt(outerGap * dpiScale)
        ' This is stored for OrderWfGroupFrames, so the painted frames match the gap chosen in the
        ' latest pass.
        _orderWfFrameInflate = CInt(frameInflate * dpiScale)
        For Each group In OrderWfGroups()
            Dim visibleButtons = group.Where(Function(b) b.Visible).ToArray()
            ' Groups with several buttons keep the full outer margin at their ends. A single
            ' button gets no frame, so its margin shrinks by the inflate but never below 2. With
            ' the wide values at 96 DPI that is 7 for framed groups and 4 for single buttons; in
            ' compact mode it is 4 and 2.
            Dim edgeMargin = If(visibleButtons.Length > 1, outerMargin, Math.Max(2, outerMargin - _orderWfFrameInflate))
            For index As Integer = 0 To visibleButtons.Length - 1
                ' Buttons inside a group are 1 pixel apart, so the group reads as one block inside
                ' its frame.
                Dim leftMargin = If(index = 0, edgeMargin, 1)
                Dim rightMargin = If(index = visibleButtons.Length - 1, edgeMargin, 1)
                Dim newMargin = New Padding(leftMargin, 2, rightMargin, 2)
                If visibleButtons(index).Margin <> newMargin Then visibleButtons(index).Margin = newMargin
            Next
        Next
    End Sub

    ''' <summary>أماكن الإطارات المتصلة للمجموعات المرئية (ذات زرين فأكثر).</summary>
    Friend Function OrderWfGroupFrames() As List(Of Rectangle)
        Dim frames = New List(Of Rectangle)()
        For Each group In OrderWfGroups()
            Dim visibleButtons = group.Where(Function(b) b.Visible).ToArray()
            ' Single visible buttons get no frame, which matches the smaller edge margin they
            ' receive in ApplyOrderWorkflowGroupMargins.
            If visibleButtons.Length < 2 Then Continue For

            Dim total = visibleButtons(0).Bounds
            For Each btn In visibleButtons
                total = Rectangle.Union(total, btn.Bounds)
            Next
            ' The frame extends sideways into the outer margin and 2 pixels vertically, which
            ' matches the top and bottom margin of 2 set on each button.
            total.Inflate(_orderWfFrameInflate, 2)
            frames.Add(total)
        Next
        Return frames
    End Function

    ''' <summary>يرسم إطارًا متصل الزوايا حول كل مجموعة تجميع ظاهرة تضم زرين فأكثر.</summary>
    Private Sub OrderWorkflowLayout_Paint(sender As Object, e As PaintEventArgs) Handles OrderWorkflowLayout.Paint
        Dim frames = OrderWfGroupFrames()
        If frames.Count = 0 Then Return

        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
        ' The frame colour is the window colour blended 30% toward the text colour, so it follows
        ' the theme.
        Using framePen = New Pen(VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.ControlTextColor, 0.3F))
            For Each frame In frames
                ' Width and height shrink by 1 so the pen's right and bottom edges are drawn
                ' inside the frame bounds.
                Dim rect = New Rectangle(frame.X, frame.Y, frame.Width - 1, frame.Height - 1)
                ' The corner arc size is capped at 10 and at the frame's smaller side, so very
                ' small frames still produce valid arcs.
                Dim radius = Math.Min(10, Math.Min(rect.Width, rect.Height))
                Using framePath = New GraphicsPath()
                    framePath.AddArc(rect.X, rect.Y, radius, radius, 180, 90)
                    framePath.AddArc(rect.Right - radius, rect.Y, radius, radius, 270, 90)
                    framePath.AddArc(rect.Right - radius, rect.Bottom - radius, radius, radius, 0, 90)
                    framePath.AddArc(rect.X, rect.Bottom - radius, radius, radius, 90, 90)
                    framePath.CloseFigure()
                    e.Graphics.DrawPath(framePen, framePath)
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Only turns items on or fills them in. It relies on ApplyOrderWorkflowStrip having hidden
    ''' everything first.
    ''' </summary>
    Private Sub ApplyOrderWorkflowContent(snapshot As SilaOrderStripSnapshot)

        Dim isPurchase = VelratoOrderWorkflowChain.IsPurchaseSide(snapshot.BookType)
        ' Any DocumentWait value other than 1 counts as approved. Value 1 marks a document that is
        ' still pending.
        Dim isApproved = snapshot.DocumentWait <> 1

        Select Case snapshot.Role
            Case VelratoOrderStripRole.Order
                ShowBadge(OrderWfFulfilBadge, If(isPurchase, "الاستلام: ", "التسليم: ") & VelratoOrderWorkflowScreenService.StateCaption(snapshot.FulfilState, False), ProgressColor(snapshot.FulfilState))
                ShowBadge(OrderWfBillBadge, "الفوترة: " & VelratoOrderWorkflowScreenService.StateCaption(snapshot.BillState, True), ProgressColor(snapshot.BillState))
                ShowBadge(OrderWfStateBadge, "الأمر: " & VelratoOrderWorkflowScreenService.OrderStateCaption(snapshot.OrderState), OrderStateColor(snapshot.OrderState))

                Dim isDraft = snapshot.OrderState = SilaOrderState.Draft
                Dim isConfirmed = snapshot.OrderState = SilaOrderState.Confirmed

                ' Drafts show the confirm button, but it is disabled until the document is
                ' approved. When a positive approval limit is exceeded, for example a net of 12000
                ' against a limit of 10000, the tooltip says that a higher permission is needed. A
                ' limit of 0 skips that message.
                If isDraft AndAlso OrderWfCan("confirm") Then
                    BtnOrderWfConfirm.Visible = True
                    BtnOrderWfConfirm.Enabled = isApproved
                    BtnOrderWfConfirm.ToolTip = If(isApproved,
                        If(snapshot.ApprovalLimit > 0D AndAlso snapshot.NetAmount > snapshot.ApprovalLimit,
                           "صافي الأمر أكبر من حد الاعتماد؛ يؤكده من يملك «اعتماد الأوامر الكبيرة»",
                           "تأكيد الأمر؛ بعده تُنشأ منه الاستلامات والفواتير"),
                        "اعتمد الأمر أولًا ثم أكّده")
                End If

                Dim fulfilType = VelratoOrderWorkflowChain.FulfilTargetType(snapshot.BookType)
                Dim billType = VelratoOrderWorkflowChain.BillTargetType(snapshot.BookType)

                BtnOrderWfCreateFulfil.Text = If(isPurchase, "إنشاء استلام", "إنشاء تسليم")
                BtnOrderWfCreateFulfil.AccessibleName = BtnOrderWfCreateFulfil.Text
                ' Creating a fulfilment needs a confirmed order and create permission for the
                ' target type. The tooltip only changes the message when nothing remains, and the
                ' button is still shown then.
                BtnOrderWfCreateFulfil.Visible = isConfirmed AndAlso OrderWfCanCreate(fulfilType)
                BtnOrderWfCreateFulfil.ToolTip = If(snapshot.RemainingToFulfil > 0D, "ينشئ إذنًا معلّقًا بالكميات المتبقية فقط؛ تُنقص الكميات قبل الاعتماد إن لزم", If(isPurchase, "لا كمية متبقية للاستلام الآن؛ الضغط ينبّهك ثم ينشئ استلامًا إضافيًا إن أردت", "لا كمية متبقية للتسليم الآن؛ الضغط ينبّهك ثم ينشئ تسليمًا إضافيًا إن أردت"))

                ' مرحلة الإنتاج تحت أمر الشغل: تظهر فقط للوحدات المفعّل فيها أمر الشغل.
                Dim prodShown = isConfirmed AndAlso snapshot.WorkOrdersActive
                BtnOrderWfWorkOrder.Visible = prodShown
                ' The produce button also needs a remaining quantity to produce and create
                ' permission for book type 16.
                BtnOrderWfProduce.Visible = prodShown AndAlso snapshot.RemainingToProduce > 0D AndAlso OrderWfCanCreate(16)

                ' SetListButton hides the list button when the count is zero, so the produce list
                ' appears only after at least one production document exists.
                SetListButton(BtnOrderWfProduceList, "استلامات الإنتاج", snapshot.ProduceDocuments.Count)

                Dim priceKey = SilaOrderWorkflowHost.PermissionKey(snapshot.BookType, "price")
                ' Pricing does not depend on the order state. It needs NeedsPricing, a non-empty
                ' permission key and that permission.
                BtnOrderWfPrice.Visible = snapshot.NeedsPricing AndAlso priceKey <> String.Empty AndAlso SilaOrderWorkflowHost.CanExecute(priceKey)
                BtnOrderWfCreateBill.Visible = isConfirmed AndAlso snapshot.RemainingToBill > 0D AndAlso OrderWfCanCreate(billType)

                SetListButton(BtnOrderWfFulfilList, If(isPurchase, "الاستلامات", "التسليمات"), snapshot.FulfilDocuments.Count)
                SetListButton(BtnOrderWfBillList, "الفواتير", snapshot.BillDocuments.Count)

                ' Closing is offered only for confirmed orders, and reopening only for closed
                ' ones, each behind its own permission.
                BtnOrderWfClose.Visible = isConfirmed AndAlso OrderWfCan("close")
                BtnOrderWfReopen.Visible = snapshot.OrderState = SilaOrderState.Closed AndAlso OrderWfCan("reopen")

            Case VelratoOrderStripRole.Predecessor
                ShowBadge(OrderWfFulfilBadge, "الأوامر: " & VelratoOrderWorkflowScreenService.StateCaption(snapshot.FulfilState, False), ProgressColor(snapshot.FulfilState))
                ' Any state other than Closed is shown as "open" with the Confirmed colour.
                ShowBadge(OrderWfStateBadge, If(snapshot.OrderState = SilaOrderState.Closed, "الطلب: مغلق", "الطلب: مفتوح"), OrderStateColor(If(snapshot.OrderState = SilaOrderState.Closed, SilaOrderState.Closed, SilaOrderState.Confirmed)))
                Dim orderType = VelratoOrderWorkflowChain.OrderTypeFor(snapshot.BookType)
                Dim isOpenForAction = snapshot.OrderState <> SilaOrderState.Closed AndAlso snapshot.OrderState <> SilaOrderState.Cancelled
                ' طلب الشراء يُعتمد نهائيًا قبل قبول العروض؛ وإلا تُحفظ الأوامر من الأصل المؤقت فلا يظهر كمصدر قانوني.
                BtnOrderWfCreateOrder.Text = If(isPurchase, "إنشاء أمر شراء", "إنشاء أمر بيع")
                BtnOrderWfCreateOrder.AccessibleName = BtnOrderWfCreateOrder.Text
                ' Creating an order needs the request to be open (not Closed or Cancelled),
                ' approved, to have a positive remaining quantity, and create permission for the
                ' matching order type.
                BtnOrderWfCreateOrder.Visible = isOpenForAction AndAlso isApproved AndAlso snapshot.RemainingToOrder > 0D AndAlso OrderWfCanCreate(orderType)
                ' عروض الموردين (المرحلة الثانية): RFQ متعدد الموردين على طلب الشراء.
                ' Kept in a local: while the strip itself is still hidden, the button's Visible reads False.
                Dim quotesShown = isOpenForAction AndAlso snapshot.BookType = 13 AndAlso snapshot.RemainingToOrder > 0D AndAlso OrderWfCanCreate(orderType)
                BtnOrderWfQuotes.Visible = quotesShown
                ' Shown but disabled for an unapproved request, with a tooltip that says why.
                ' Otherwise the tooltip is cleared.
                BtnOrderWfQuotes.Enabled = If(quotesShown, isApproved, False)
                BtnOrderWfQuotes.ToolTip = If(quotesShown AndAlso Not isApproved, "احفظ طلب الشراء نهائيًا أولًا ثم أضف عروض الموردين.", String.Empty)
                ' The supplier count is shown only when it is positive. Otherwise the plain
                ' caption is reset, which clears a count left from an earlier snapshot.
                If quotesShown AndAlso snapshot.RfqSupplierCount > 0 Then
                    BtnOrderWfQuotes.Text = "عروض الموردين (" & snapshot.RfqSupplierCount & ")"
                Else
                    BtnOrderWfQuotes.Text = "عروض الموردين"
                End If

                SetListButton(BtnOrderWfOrdersList, "الأوامر", snapshot.OrderDocuments.Count)

            Case VelratoOrderStripRole.Target
                ShowBadge(OrderWfStateBadge, If(isApproved, "مرتبط بأمر", "مرتبط بأمر (معلّق)"), Color.Empty)
                ' Shown if at least one source is accessible. The text and tooltip still use all
                ' sources, starting with the first. Kept in a local: while the strip itself is
                ' still hidden, the button's Visible reads False.
                Dim sourceShown = snapshot.SourceDocuments.Any(Function(item) SilaPermissionEvaluator.CanExecuteDocument(item.BookType, "Access", True))
                BtnOrderWfSource.Visible = sourceShown
                If sourceShown Then
                    Dim sourceDoc = snapshot.SourceDocuments(0)
                    ' One source shows its document number, or its FatoraID in invariant digits
                    ' when the number is empty. Several sources show only the count, for example
                    ' "الأوامر (3)".
                    BtnOrderWfSource.Text = If(snapshot.SourceDocuments.Count = 1,
                        "الأمر " & If(sourceDoc.DocumentNo = String.Empty, sourceDoc.FatoraID.ToString(CultureInfo.InvariantCulture), sourceDoc.DocumentNo),
                        "الأوامر (" & snapshot.SourceDocuments.Count & ")")
                    ' The tooltip lists the caption of every source, one per line, including
                    ' sources the user cannot open.
                    BtnOrderWfSource.ToolTip = String.Join(Environment.NewLine, snapshot.SourceDocuments.Select(Function(item) item.Caption))
                End If

                ' The pending-approval badge takes precedence. The variance badge appears only
                ' when the document is not awaiting approval and at least one price or quantity
                ' variance is recorded.
                If _orderWfAwaiting AndAlso snapshot.DocumentWait = 1 Then
                    ShowBadge(OrderWfBillBadge, "بانتظار اعتماد الفرق", VelratoWorkspaceThemeHelper.WarningColor)
                    OrderWfBillBadge.ToolTip = "حُفظت معلّقة لأن سعرها أو كميتها يخالف الأمر أو المستلَم بأكثر من نسبة السماح؛ يعتمدها من يملك «قبول فروق الشراء»"
                ElseIf _orderWfPriceVariance.Count + _orderWfQtyVariance.Count > 0 Then
                    ShowBadge(OrderWfBillBadge, "فروق عن الأمر", VelratoWorkspaceThemeHelper.DangerColor)
                    OrderWfBillBadge.ToolTip = "سعر أو كمية تخالف الأمر أو المستلَم بأكثر من نسبة السماح؛ الخلايا ملونة في السطور"
                End If
        End Select
    End Sub

    Private Shared Sub SetListButton(listButton As SimpleButton, caption As String, count As Integer)
        ' The count always uses invariant digits. The width only grows to fit the text and is
        ' never reduced.
        listButton.Text = caption & " (" & count.ToString(CultureInfo.InvariantCulture) & ")"
        Dim desiredWidth = listButton.CalcBestSize().Width
        If desiredWidth > listButton.Width Then listButton.Width = desiredWidth
        listButton.Visible = count > 0
    End Sub

    Private Shared Sub ShowBadge(badge As LabelControl, badgeText As String, tone As Color)
        badge.Text = badgeText
        ' A badge with no tone gets a 12% primary tint. A tone is blended in at 22% so that status
        ' colours stand out more.
        If tone.IsEmpty Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(badge, VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.PrimaryColor, 0.12F))
        Else
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(badge, VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, tone, 0.22F))
        End If
        badge.Visible = True
    End Sub

    ''' <summary>
    ''' Partial maps to warning and Complete to success. Any other state returns Color.Empty, which
    ''' ShowBadge draws with the neutral tint.
    ''' </summary>
    Private Shared Function ProgressColor(state As SilaOrderProgressState) As Color
        Select Case state
            Case SilaOrderProgressState.Partial
                Return VelratoWorkspaceThemeHelper.WarningColor
            Case SilaOrderProgressState.Complete
                Return VelratoWorkspaceThemeHelper.SuccessColor
        End Select
        Return Color.Empty
    End Function

    ''' <summary>
    ''' Draft and any state not listed return Color.Empty and so get the neutral tint.
    ''' </summary>
    Private Shared Function OrderStateColor(state As SilaOrderState) As Color
        Select Case state
            Case SilaOrderState.Confirmed
                Return VelratoWorkspaceThemeHelper.PrimaryColor
            Case SilaOrderState.Closed
                Return VelratoWorkspaceThemeHelper.SuccessColor
            Case SilaOrderState.Cancelled
                Return VelratoWorkspaceThemeHelper.DangerColor
        End Select
        Return Color.Empty
    End Function

    Private Function OrderWfCan(action As String) As Boolean
        ' The permission key is built from the form's OrderWfBookType, not from the snapshot's
        ' book type.
        Return SilaOrderWorkflowHost.CanExecute(SilaOrderWorkflowHost.PermissionKey(OrderWfBookType, action))
    End Function

    ''' <summary>
    ''' Returns True only for book types 15 and 16 when the workflow is enabled and a show-price key
    ''' exists that the user is not allowed to execute.
    ''' </summary>
    Private Shared Function OrderWfPermitPricesHidden(bookType As Integer) As Boolean
        If bookType <> 15 AndAlso bookType <> 16 Then Return False
        If Not VelratoOrderWorkflowSettings.IsEnabled(Nothing) Then Return False
        Dim showPriceKey = SilaOrderWorkflowHost.PermissionKey(bookType, "showprice")
        Return showPriceKey <> String.Empty AndAlso Not SilaOrderWorkflowHost.CanExecute(showPriceKey)
    End Function

#End Region

End Class
