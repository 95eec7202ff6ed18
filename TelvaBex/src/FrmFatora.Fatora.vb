' Sizes and manages the invoice form's top expense panel. A splitter below PanelTop lets the user
' drag the tab control to a new height, and that height is stored per connection, user and
' document type in 96-dpi units. Page changes, window and grid resizes and restored layouts all
' lead to ApplyInvoiceExpensePanelHeight, either directly or through a restartable timer. That
' method clamps the height between a readable minimum for the expense tab and a maximum that still
' leaves three movement rows and the side controls visible. The shared
' _expensePresentationUpdating flag stops the height changes from re-entering through SizeChanged
' handlers. InitializeInvoiceExpensePresentation must run first, because it creates the splitter,
' the timer and the popup the other members use.
Imports System.ComponentModel
Imports DevExpress.Data
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports ZaldaTor.Core

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' An MDI child or non-top-level invoice puts the search form at the screen's working-area
    ''' origin and maximizes it; any other form centres the search form on itself.
    ''' </summary>
    Private Sub PlaceItemSearchAtInvoice(search As Form)
        If MdiParent IsNot Nothing OrElse Not TopLevel Then
            Try
                ' Any failure to set the location is swallowed, so maximizing still happens.
                search.Location = Screen.FromControl(Me).WorkingArea.Location
            Catch
            End Try

            search.WindowState = FormWindowState.Maximized
            Return
        End If

        VelratoFormPlacement.CenterOnOwner(search, Me, True)
    End Sub

#Region " Invoice expenses UI "

    ''' <summary>
    ''' When set, these delegates replace SilaInvoiceExpensePanelPreferences.Read and Write; when
    ''' Nothing, the preference store is used directly.
    ''' </summary>
    Friend Property ExpensePanelHeightReader As Func(Of String, Integer)
    Friend Property ExpensePanelHeightWriter As Action(Of String, Integer)

    Friend ReadOnly Property ExpensePanelHeightContextKey As String
        Get
            ' The key combines connection string, numeric user and document type, so each
            ' database, user and sheet keeps its own height; a changed key makes
            ' ApplyInvoiceExpensePanelHeight re-read the stored value.
            Return SilaInvoiceExpensePanelPreferences.CreateKey(OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(User, Nothing)), CLng(DocumentType_Sheet))
        End Get
    End Property

    Private Function ExpenseUiDpi() As Integer
        ' A non-positive device DPI falls back to 96, which keeps the scale factor at 1.
        Return If(DeviceDpiOf(Me) <= 0, 96, DeviceDpiOf(Me))
    End Function

    Private Function ExpenseScale(value96 As Integer) As Integer
        ' Converts a 96-dpi length to device pixels; at 144 dpi, ExpenseScale(100) = 150 and
        ' ExpenseScale(5) rounds 7.5 to 8.
        Return CInt(value96 * ExpenseUiDpi() / 96.0R)
    End Function

    Private Sub InitializeInvoiceExpensePresentation()
        ApplyInvoiceNumericDisplayFormats()
        If _invoiceNumberDisplay IsNot Nothing Then _invoiceNumberDisplay.Dispose()
        _invoiceNumberDisplay = VelratoNumberDisplayHooks.AttachGrid(Me, GridView1, OBJ.SQLconn.ConnectionString, Function() OBJ.SQLconn.ConnectionString, VelratoNumberDisplayHooks.InvoiceFields(), Nothing, Nothing)

        ' Design-time heights are turned back into 96-dpi units; a 300 px tab at 144 dpi stores
        ' 200. These values later act as floors and as the sizes restored when the expense page is
        ' hidden.
        _expenseBaseTabHeight96 = CInt(XtraTabControl1.Height * 96.0R / ExpenseUiDpi())
        _expenseBasePanelHeight96 = CInt(PanelTop.Height * 96.0R / ExpenseUiDpi())
        ' The preferred height starts at the base height until a stored preference is read.
        _expensePreferredHeight96 = _expenseBaseTabHeight96

        ' The splitter stays hidden until the expense page is selected.
        _expenseSplitter = New Splitter With {
            .Name = "InvoiceExpenseHeightSplitter",
            .Dock = DockStyle.Top,
            .Height = ExpenseScale(5),
            .Visible = False,
            .TabStop = False,
            .Cursor = Cursors.HSplit,
            .Tag = "SkipDirtyEvent"
        }
        ' The splitter goes into PanelTop's container, not into PanelTop, so it docks as a sibling
        ' that resizes PanelTop.
        PanelTop.Parent.Controls.Add(_expenseSplitter)
        ' Giving the splitter PanelTop's child index (in PanelTop's container, where it splits it)
        ' puts it just ahead of PanelTop in docking order. PanelTop then docks first at the top
        ' and the splitter docks directly below it. Left at the end of the collection, it would
        ' dock above PanelTop.
        PanelTop.Parent.Controls.SetChildIndex(_expenseSplitter, PanelTop.Parent.Controls.GetChildIndex(PanelTop))
        AddHandler _expenseSplitter.SplitterMoved, AddressOf InvoiceExpenseSplitterMoved
        AddHandler PanelTop.SizeChanged, AddressOf InvoiceExpensePanelSizeChanged
        AddHandler XtraTabControl1.SelectedPageChanged, AddressOf InvoiceExpenseSelectedPageChanged
        AddHandler SizeChanged, AddressOf InvoiceExpenseWindowSizeChanged
        AddHandler GridControl1.SizeChanged, AddressOf InvoiceExpenseGridSizeChanged
        ' The grid width is recorded so later grid resizes can tell width changes from height-only
        ' ones.
        _expenseMovementWidth = GridControl1.ClientSize.Width
        ' Each queued layout restarts this timer, so a burst of resize events leads to one layout
        ' pass after the interval.
        _expenseHeightLayoutTimer = New Timer With {.Interval = TypeAheadBarcodeLimit}
        AddHandler _expenseHeightLayoutTimer.Tick, AddressOf InvoiceExpenseHeightLayoutSettled
        AddHandler GridControl1.MouseUp, AddressOf InvoiceMovementBlankMouseUp
        AddHandler VelratoScreenLayoutService.LayoutRestored, AddressOf InvoiceExpenseLayoutRestored
        AddHandler Disposed, AddressOf InvoiceExpensePresentationDisposed

        ' This popup holds the allocation menu. It is shown for clicks on blank grid areas, and
        ' row clicks get PopupMenu1 instead.
        _expenseGridAllocationPopup = New DevExpress.XtraBars.PopupMenu(BarManager1)
        _expenseGridAllocationPopup.ItemLinks.Add(_expenseAllocationMenu)
        AddHandler _expenseEntry.ExpenseView.PopupMenuShowing, AddressOf InvoiceExpenseGridPopupMenuShowing
        AddHandler _expenseEntry.ExpenseView.GridControl.MouseUp, AddressOf InvoiceExpenseBlankMouseUp
        AddHandler _expenseEntry.ReadableHeightChanged, AddressOf InvoiceExpenseReadableHeightChanged
    End Sub

    Private Sub FitInvoiceMovementColumns()
        ' Fitting columns can resize the grid and fire SizeChanged again, so the flag blocks
        ' nested runs.
        If _expensePresentationUpdating OrElse IsDisposed OrElse Disposing OrElse Not InvoiceExpenseUiApplies() Then Return
        _expensePresentationUpdating = True
        Try
            VelratoGridFillWidthHelper.Apply(GridView1, colItemName, False)
        Finally
            _expensePresentationUpdating = False
        End Try
    End Sub

    Private Sub InvoiceExpenseGridSizeChanged(sender As Object, e As EventArgs)
        FitInvoiceMovementColumns()
        ' Height-only changes do not affect how many rows fit by width, so only a width change
        ' queues a new height layout.
        If _expenseMovementWidth = GridControl1.ClientSize.Width Then Return
        _expenseMovementWidth = GridControl1.ClientSize.Width
        QueueInvoiceExpenseHeightLayout()
    End Sub

    Private Sub QueueInvoiceExpenseHeightLayout()
        If _expenseHeightLayoutTimer Is Nothing OrElse IsDisposed OrElse Disposing Then Return
        ' Stopping before starting resets the interval even if the timer is already running.
        _expenseHeightLayoutTimer.Stop()
        _expenseHeightLayoutTimer.Start()
    End Sub

    Private Sub InvoiceExpenseHeightLayoutSettled(sender As Object, e As EventArgs)
        ' The timer is one-shot: it stops itself before doing the layout.
        _expenseHeightLayoutTimer.Stop()
        If IsDisposed OrElse Disposing OrElse _expensePresentationUpdating Then Return

        FitInvoiceMovementColumns()
        GridView1.LayoutChanged()
        ApplyInvoiceExpensePanelHeight()
    End Sub

    Private Sub InvoiceExpenseLayoutRestored(view As Object)
        ' LayoutRestored is raised for any view, so only this form's GridView1 is handled. A
        ' restored layout can replace the column display formats, so they are applied again.
        If Not ReferenceEquals(view, GridView1) OrElse IsDisposed OrElse Disposing Then Return
        ApplyInvoiceNumericDisplayFormats()
        ApplyInvoiceExpenseUiState()
        QueueInvoiceExpenseHeightLayout()
    End Sub

    Private Sub ApplyInvoiceNumericDisplayFormats()
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In GridView1.Columns
            Dim formatString As String = Nothing
            Select Case column.FieldName
                ' Quantities and amounts show three decimals, cost columns six, and CurrSarf four;
                ' columns not listed keep their existing format.
                Case "CurrSar", "ItemSar", "ItemSarPay", "ItemSarPayJ", "UnitKmia", "FatoraKmia", "Kmia",
                     "MaxUnitKmia", "DisplayMaxUnitKmia", "Sum", "ExpenseAllocated3"
                    formatString = "n3"
                Case "ItemCost", "CostBeforeExpenses6", "CostAfterExpenses6"
                    formatString = "n6"
                Case "CurrSarf"
                    formatString = "n4"
            End Select

            If formatString IsNot Nothing Then
                column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                column.DisplayFormat.FormatString = formatString
            End If
        Next
    End Sub

    ''' <summary>
    ''' Without an expense entry, the minimum is the scaled base tab height. When the expense grid
    ''' is visible and reports a readable minimum, the tab's own chrome (tab height minus grid
    ''' client height) is added to that minimum. Example: tab 250, grid client 180 and readable 220
    ''' give 290.
    ''' </summary>
    Private Function InvoiceExpenseMinimumTabHeight() As Integer
        Dim result = ExpenseScale(_expenseBaseTabHeight96)
        If _expenseEntry Is Nothing Then Return result

        Dim gridControl = _expenseEntry.ExpenseView.GridControl
        Dim minimumReadableHeight = _expenseEntry.MinimumReadableGridHeight
        If minimumReadableHeight > 0 AndAlso gridControl.Visible AndAlso gridControl.ClientSize.Height > 0 Then
            result = Math.Max(result, XtraTabControl1.Height - gridControl.ClientSize.Height + minimumReadableHeight)
        End If
        Return result
    End Function

    Private Function InvoiceExpenseMinimumPanelHeight() As Integer
        ' The panel minimum is the larger of the scaled design panel height and header plus
        ' minimum tab height.
        Return Math.Max(ExpenseScale(_expenseBasePanelHeight96), SidePaneHeader.Height + InvoiceExpenseMinimumTabHeight())
    End Function

    ''' <summary>
    ''' Computes the largest top expense-panel height that still preserves the
    ''' bottom side control stack and a minimum number of Movement rows.
    ''' </summary>
    Private Function InvoiceExpenseMaximumPanelHeight(Optional minimumPanel As Integer = 0) As Integer
        ' Row height falls back to 26 px scaled, then rises to the tallest visible data row; rows
        ' with negative handles are ignored.
        Dim rowHeight = If(GridView1.RowHeight > 0, GridView1.RowHeight, ExpenseScale(26))
        Dim viewInfo = TryCast(GridView1.GetViewInfo(), GridViewInfo)

        If viewInfo IsNot Nothing Then
            For Each row In viewInfo.RowsInfo
                If row.RowHandle >= 0 Then rowHeight = Math.Max(rowHeight, row.Bounds.Height)
            Next
        End If

        ' By default, 100 px (scaled) is reserved under the rows for headings and footer.
        Dim bottomInset = ExpenseScale(100)

        ' For form type 14, and only when the view info matches the current client size, the
        ' reserve becomes the real non-row space. That is client height minus the rows area, plus
        ' any gap before the first data row. Example: client 400, rows area 300 and a 20 px gap
        ' give 120.
        If FormType_Number = 14 AndAlso viewInfo IsNot Nothing AndAlso viewInfo.ViewRects IsNot Nothing Then
            If viewInfo.Bounds.Size = GridControl1.ClientSize Then
                If viewInfo.ViewRects.Rows.Height > 0 Then
                    Dim firstDataRowTop = viewInfo.ViewRects.Rows.Top
                    For Each row In viewInfo.RowsInfo
                        If row.RowHandle >= 0 Then
                            firstDataRowTop = row.Bounds.Top
                            Exit For
                        End If
                    Next

                    bottomInset = Math.Max(bottomInset,
                                           GridControl1.ClientSize.Height - viewInfo.ViewRects.Rows.Height +
                                           Math.Max(0, firstDataRowTop - viewInfo.ViewRects.Rows.Top))
                End If
            End If
        End If

        ' Grid height needed to keep three data rows plus the reserved space visible.
        Dim rowAndHeadingExtent = rowHeight * 3 + bottomInset

        ' The side stack must also fit. Its bottom is the details group's bottom, or the deepest
        ' visible non-fill control in the shortcut group if that is lower.
        Dim sideBottom = If(GroupFatoraDetails.Visible, GroupFatoraDetails.Bottom, 0)
        If GroupShortCutButon.Visible Then
            Dim controlsBottom = 0
            For Each control As Control In GroupShortCutButon.Controls
                If control.Visible AndAlso control.Dock <> DockStyle.Fill Then controlsBottom = Math.Max(controlsBottom, control.Bottom)
            Next

            sideBottom = Math.Max(sideBottom, GroupShortCutButon.Top + controlsBottom)
        End If

        ' Any height by which GroupControlSide exceeds the grid is taken out, since that part does
        ' not need grid height.
        Dim sideUnrelatedChrome = Math.Max(0, GroupControlSide.Height - GridControl1.Height)
        Dim sideExtent = sideBottom + ExpenseScale(12) - sideUnrelatedChrome
        Dim maximumGrid = Math.Max(rowAndHeadingExtent, sideExtent)
        If minimumPanel <= 0 Then minimumPanel = InvoiceExpenseMinimumPanelHeight()

        ' The panel may grow by the grid height beyond what is required. Example: panel 200, grid
        ' 500 and required 300 give 400; the result never falls below the minimum panel height.
        Return Math.Max(minimumPanel, PanelTop.Height + GridControl1.Height - maximumGrid)
    End Function

    Private Function InvoiceExpenseSplitterAvailableHeight() As Integer
        ' Starts from the parent's client height and subtracts every top- or bottom-docked sibling
        ' except PanelTop, including the splitter itself; the remainder is the range PanelTop can
        ' be dragged through.
        Dim available As Integer = _expenseSplitter.Parent.ClientSize.Height
        For Each control As Control In _expenseSplitter.Parent.Controls
            If control Is PanelTop Then Continue For
            If control.Dock = DockStyle.Top OrElse control.Dock = DockStyle.Bottom Then
                available -= control.Height
            End If
        Next

        Return Math.Max(0, available)
    End Function

    ''' <summary>
    ''' Applies one consistent tab/panel height.  The stored preference is
    ''' limited by the grid-inclusive maximum.
    ''' </summary>
    Private Sub ApplyInvoiceExpensePanelHeight()
        If _expenseSplitter Is Nothing OrElse _expensePresentationUpdating OrElse
           IsDisposed OrElse Disposing Then
            Return
        End If

        ' The manufacturing batch tab uses its own sizing routine instead of the expense rules.
        If ManufacturingBatchProductsTabSelected Then
            ApplyManufacturingBatchPanelHeight()
            Return
        End If

        _expensePresentationUpdating = True
        Try
            Dim showExpenseSeparator = InvoiceExpenseUiApplies() AndAlso XtraTabControl1.SelectedTabPage Is _expensePage
            _expenseSplitter.Visible = showExpenseSeparator
            ' Off the expense page (or when expenses do not apply), the tab and panel go back to
            ' their design heights.
            If Not showExpenseSeparator Then
                XtraTabControl1.Height = ExpenseScale(_expenseBaseTabHeight96)
                PanelTop.Height = ExpenseScale(_expenseBasePanelHeight96)
                Return
            End If

            Dim heightContext = ExpensePanelHeightContextKey
            ' The stored preference is read only when the context key changes; the value is
            ' floored at the base tab height.
            If Not String.Equals(_expenseHeightContext, heightContext, StringComparison.Ordinal) Then
                Dim storedHeight = If(ExpensePanelHeightReader Is Nothing,
                                      SilaInvoiceExpensePanelPreferences.Read(heightContext),
                                      ExpensePanelHeightReader.Invoke(heightContext))

                _expenseHeightContext = heightContext
                _expensePreferredHeight96 = Math.Max(_expenseBaseTabHeight96, storedHeight)
            End If

            Dim minTab = InvoiceExpenseMinimumTabHeight()
            Dim maxPanel = InvoiceExpenseMaximumPanelHeight(0)
            Dim maxTab = Math.Max(minTab, maxPanel - SidePaneHeader.Height)
            ' The preferred height is clamped into [minTab, maxTab]; with min 200, max 350 and
            ' preferred 400 scaled, the tab gets 350.
            XtraTabControl1.Height = Math.Min(maxTab, Math.Max(minTab, ExpenseScale(_expensePreferredHeight96)))
            PanelTop.Height = SidePaneHeader.Height + XtraTabControl1.Height
            ' MinSize keeps a drag from shrinking the panel below its minimum. MinExtra reserves
            ' the space beyond maxPanel: with 800 available and maxPanel 500, a drag leaves at
            ' least 300 below.
            _expenseSplitter.MinSize = InvoiceExpenseMinimumPanelHeight()
            _expenseSplitter.MinExtra = Math.Max(0, InvoiceExpenseSplitterAvailableHeight() - maxPanel)
        Finally
            _expensePresentationUpdating = False
        End Try
        ' Runs after the flag is cleared; otherwise FitInvoiceMovementColumns would return at
        ' once.
        FitInvoiceMovementColumns()
    End Sub

    Private Sub InvoiceExpensePanelSizeChanged(sender As Object, e As EventArgs)
        ' Reacts only to external size changes while the splitter is visible. The tab follows the
        ' panel and is floored at the readable minimum, then the panel is set back to exactly
        ' header plus tab.
        If _expensePresentationUpdating OrElse _expenseSplitter Is Nothing OrElse Not _expenseSplitter.Visible Then Return
        _expensePresentationUpdating = True
        Try
            Dim minTab = If(ManufacturingBatchProductsTabSelected, ManufacturingReadableTabHeight(1), InvoiceExpenseMinimumTabHeight())
            XtraTabControl1.Height = Math.Max(minTab, PanelTop.Height - SidePaneHeader.Height)
            PanelTop.Height = SidePaneHeader.Height + XtraTabControl1.Height
        Finally
            _expensePresentationUpdating = False
        End Try
    End Sub

    Private Sub InvoiceExpenseReadableHeightChanged(sender As Object, e As EventArgs)
        If _expenseSplitter IsNot Nothing AndAlso _expenseSplitter.Visible Then ApplyInvoiceExpensePanelHeight()
    End Sub

    Private Sub InvoiceExpenseSplitterMoved(sender As Object, e As SplitterEventArgs)
        If _expensePresentationUpdating OrElse Not _expenseSplitter.Visible Then Return
        If ManufacturingBatchProductsTabSelected Then
            ManufacturingBatchSplitterMoved()
            Return
        End If

        ' The dragged tab height is saved in 96-dpi units. A save failure is reported, but the
        ' panel is still re-applied below.
        _expensePreferredHeight96 = CInt(XtraTabControl1.Height * 96.0R / ExpenseUiDpi())
        Try
            Dim heightContext = ExpensePanelHeightContextKey
            If ExpensePanelHeightWriter Is Nothing Then
                SilaInvoiceExpensePanelPreferences.Write(heightContext, _expensePreferredHeight96)
            Else
                ExpensePanelHeightWriter.Invoke(heightContext, _expensePreferredHeight96)
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر حفظ ارتفاع تاب المصاريف.", ex, "FrmFatora.InvoiceExpenseSplitterMoved", Me,
                                                        "تعذر حفظ ارتفاع تاب المصاريف: " & ex.Message,
                                                        MessageBoxIcon.Exclamation, "")
        End Try
        ' Re-applying clamps the dragged height to the current minimum and maximum.
        ApplyInvoiceExpensePanelHeight()
    End Sub

    Private Sub InvoiceExpenseSelectedPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs)
        ApplyInvoiceExpensePanelHeight()
        QueueInvoiceExpenseHeightLayout()
    End Sub

    Private Sub InvoiceExpenseWindowSizeChanged(sender As Object, e As EventArgs)
        ApplyInvoiceExpensePanelHeight()
        FitInvoiceMovementColumns()
        QueueInvoiceExpenseHeightLayout()
    End Sub

    ''' <summary>
    ''' Checks run in order and return the first blocking message. An empty string means expense
    ''' editing is allowed. A failed read returns the status text already shown.
    ''' </summary>
    Private Function InvoiceExpenseEditBlockedReason() As String
        If Not InvoiceExpenseUiApplies() Then
            Return "مصاريف الفاتورة متاحة للمشتريات ومردوداتها والتصنيع في الجرد المستمر."
        ElseIf OBJ.ToDec(FatoraID.Text, Nothing) <= 0 Then
            Return "احفظ بيانات الفاتورة كمسودة معلقة أولًا لإدخال المصاريف."
        ElseIf OBJ.ToDec(Del.Text, Nothing) = 1 Then
            Return "المستند محذوف؛ استرجعه كمسودة قبل تعديل المصاريف."
        ElseIf OBJ.ToDec(DocumentWait.Text, Nothing) <> 1 Then
            Return "المستند معتمد؛ ألغِ اعتماده قبل تعديل المصاريف."
        ElseIf _expenseQaidLocked Then
            Return "المستند أو قيده مقفل؛ لا يمكن تعديل المصاريف."
        ElseIf Not SilaPermissionEvaluator.CanExecuteDocument(CLng(FormType_Number), "Edit", True) Then
            Return "ليس لديك صلاحية تعديل مصاريف هذا المستند."
        ElseIf DonDocumentLable.Visible Then
            Return "المستند أو قيده مقفل؛ لا يمكن تعديل المصاريف."
        ElseIf _expenseReadFailed Then
            Return _expenseStatus.Text
        ElseIf _expenseReadPending OrElse Not InvoiceExpenseSnapshotReady Then
            Return "انتظر اكتمال قراءة مصاريف المستند."
        ElseIf HasPendingItemEntry() Then
            Return "انتظر اكتمال عملية إدخال الصنف."
        End If
        Return ""
    End Function

    Private Function InvoiceExpenseDisplayContextMatches() As Boolean
        ' True only when the loaded expense data succeeded and belongs to the current invoice ID,
        ' sheet and connection string.
        Return Not _expenseReadFailed AndAlso _expenseInvoice = OBJ.ToDec(FatoraID.Text, Nothing) AndAlso
               _expenseDocumentType = DocumentType_Sheet AndAlso String.Equals(_expenseConnection, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal)
    End Function

    Private Shared Function ReadInvoiceExpenseQaidLock(connectionString As String, invoice As Long, sheet As Long) As Boolean
        ' An unsaved invoice (ID 0 or less) is treated as unlocked without querying.
        If invoice <= 0 Then Return False
        Using conn As New SqlClient.SqlConnection(connectionString)
            conn.Open()
            Using cmd As New SqlClient.SqlCommand("SELECT ISNULL(n.QaidDon,0) FROM dbo.TblFatora f LEFT JOIN dbo.TblQaidNo n ON n.QaidID=f.QaidID WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet", conn)
                cmd.Parameters.AddWithValue("@invoice", invoice)
                cmd.Parameters.AddWithValue("@sheet", sheet)
                Dim value = cmd.ExecuteScalar()

                ' The LEFT JOIN with ISNULL yields 0 for an invoice with no journal entry; a
                ' missing invoice gives no row. Both cases return False.
                Return value IsNot Nothing AndAlso value IsNot DBNull.Value AndAlso Convert.ToDecimal(value) <> 0D
            End Using
        End Using
    End Function

    Private Function InvoiceExpensePopupMenuShowing(e As PopupMenuShowingEventArgs) As Boolean
        ' Only form types 2 and 4, and only row or user menus, are taken over; returning False
        ' leaves the grid's default menu.
        If Not InvoiceExpenseUiApplies() OrElse (FormType_Number <> 2 AndAlso FormType_Number <> 4) OrElse
           (e.MenuType <> GridMenuType.Row AndAlso e.MenuType <> GridMenuType.User) Then
            Return False
        End If
        If e.HitInfo IsNot Nothing AndAlso e.HitInfo.RowHandle = -2147483647 Then Return False

        ApplyInvoiceExpenseUiState()
        ' Row hits show the row menu and other hits show the allocation popup. Setting e.Allow to
        ' False suppresses the grid's own menu, and True tells the caller the menu was handled.
        If e.HitInfo.InRow Then
            PopupMenu1.ShowPopup(GridControl1.PointToScreen(e.Point))
        Else
            _expenseGridAllocationPopup.ShowPopup(GridControl1.PointToScreen(e.Point))
        End If
        e.Allow = False
        Return True
    End Function

    Private Sub InvoiceMovementBlankMouseUp(sender As Object, e As MouseEventArgs)
        If e.Button = MouseButtons.Right AndAlso InvoiceExpenseUiApplies() Then
            ' Applies only to form types 2 and 4, and only for right-clicks on the empty area
            ' below the rows; an already visible popup is not reopened.
            If Not (FormType_Number <> 2 AndAlso FormType_Number <> 4) Then
                If GridView1.CalcHitInfo(e.Location).HitTest = GridHitTest.EmptyRow Then
                    ApplyInvoiceExpenseUiState()
                    If Not _expenseGridAllocationPopup.Visible Then _expenseGridAllocationPopup.ShowPopup(GridControl1.PointToScreen(e.Location))
                End If
            End If
        End If
    End Sub

#End Region

End Class
