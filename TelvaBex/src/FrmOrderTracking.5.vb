' Builds the order-tracking grid's right-click menus, its row and cell colouring, and its Excel
' export and print actions. Order-row menus read SheetID, FatoraID, TreeID and BookType from the
' clicked DataRow, plus the caches _linkedByOrder, _workOrderByOrder and _linesByOrder keyed by
' OrderKey(row). Each menu entry captures those values in a lambda that opens another form or acts
' on the grid. Export and printing switch to detail-aware output only while at least one master
' row is expanded, as reported by AnyDetailExpanded. ReadWorkOrderId is a shared helper that turns
' any failure into 0.
Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports ZaldaTor.Core.Filters

Partial Public Class FrmOrderTracking
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>يقرأ معرف آخر أمر عمل في TblGarmetraAmal مرتبط بالحركة المحددة. يحمي من جداول ناقصة بإرجاع 0.</summary>
    Private Shared Function ReadWorkOrderId(connection As SqlConnection, sheetId As Long, fatoraId As Long) As Long
        Try
            ' The table is looked up first so that a database without TblGarmetraAmal returns 0 without
            ' running the lookup query.
            If SilaOrderWorkflowSql.ToInt(SilaOrderWorkflowSql.Scalar(connection, Nothing, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblGarmetraAmal',N'U') IS NULL THEN 0 ELSE 1 END")) <> 1 Then Return 0L
            ' Either pair of link columns can match, OrderSheetID/OrderFatoraID or
            ' FatoraType/FatoraID. Only the pairs the table has go into the query, since a missing
            ' column fails the whole query. Rows with Del = 1 are skipped and a NULL Del counts as
            ' live. The highest GarmetraAmalID wins.
            Dim links As New List(Of String)()
            ' Each HasColumn check tests only the first column of its pair and assumes the partner
            ' column is present. If neither column exists, the OR group is empty, the query fails,
            ' and the Catch returns 0.
            If AdmissionRoomChargeService.HasColumn(connection, "TblGarmetraAmal", "OrderSheetID") Then links.Add("(a.OrderSheetID=@d AND a.OrderFatoraID=@f)")
            If AdmissionRoomChargeService.HasColumn(connection, "TblGarmetraAmal", "FatoraType") Then links.Add("(a.FatoraType=@d AND a.FatoraID=@f)")
            ' Both pairs reuse @d and @f, so the sheet id is compared against OrderSheetID in one
            ' pair and against FatoraType in the other.
            Return SilaOrderWorkflowSql.ToLong(SilaOrderWorkflowSql.Scalar(connection, Nothing, "SELECT TOP(1) a.GarmetraAmalID FROM dbo.TblGarmetraAmal a WHERE ISNULL(a.Del,0)<>1 AND (" & String.Join(" OR ", links) & ") ORDER BY a.GarmetraAmalID DESC", "@d", sheetId, "@f", fatoraId))
        Catch
            ' Any failure, including a bad query or a lost connection, returns 0 just as a missing
            ' table does.
            Return 0L
        End Try
    End Function

    ''' <summary>
    ''' The order popup handler sets FocusedRowHandle, so right-clicking a different row also
    ''' reaches PrefetchRowInfo through this event.
    ''' </summary>
    Private Sub OrdersView_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles OrdersView.FocusedRowChanged
        PrefetchRowInfo(e.FocusedRowHandle)
    End Sub

    Private Sub OrdersView_PopupMenuShowing(sender As Object, e As PopupMenuShowingEventArgs) Handles OrdersView.PopupMenuShowing
        ' Only row menus over a real row are rebuilt. Headers, footers and empty space keep the
        ' grid's default menu.
        If e.MenuType <> GridMenuType.Row OrElse e.HitInfo Is Nothing OrElse Not e.HitInfo.InRow Then
            Return
        End If
        ' Focus moves to the clicked row so that OpenFocusedOrder opens that row and not the row
        ' focused before the right-click.
        OrdersView.FocusedRowHandle = e.HitInfo.RowHandle

        Dim row = OrdersView.GetDataRow(e.HitInfo.RowHandle)
        If row Is Nothing Then
            Return
        End If

        ' The grid's built-in row items are dropped; everything in this menu is added below.
        e.Menu.Items.Clear()

        ' These values are read once and captured by the lambdas, so each entry acts on the row
        ' that was right-clicked.
        Dim sheetId As Long = CLng(row("SheetID"))
        Dim fatoraId As Long = CLng(row("FatoraID"))
        Dim key = OrderKey(row)
        ' A BookType of 18 sets isPurchase. That switches the statement caption to the supplier
        ' wording and suppresses the work-order and production-tracking entries.
        Dim isPurchase = CInt(row("BookType")) = 18

        Dim openItem As New DXMenuItem("فتح الأمر", Sub(sender2, e2) OpenFocusedOrder())
        openItem.SvgImage = MenuSvg("OpenSvg")
        e.Menu.Items.Add(openItem)

        Dim linkedList As List(Of SilaLinkedDocument) = Nothing
        ' One open entry is added per linked document cached for this order. When the key is
        ' absent, none are added.
        If _linkedByOrder.TryGetValue(key, linkedList) Then
            For Each link In linkedList
                ' The loop variable is copied into a local so each lambda keeps its own document.
                Dim linkedLocal = link
                Dim openLinkedItem As New DXMenuItem("فتح " & linkedLocal.Caption,
                    Sub(sender2, e2) FrmFatora.OpenOrderWorkflowDocument(Me, linkedLocal.BookType, linkedLocal.SheetName, linkedLocal.SheetID, linkedLocal.FatoraID))
                openLinkedItem.SvgImage = MenuSvg("OpenSvg")
                e.Menu.Items.Add(openLinkedItem)
            Next
        End If

        ' Whichever of the stock-movement and history entries comes first starts a new group. If
        ' stock movement is added, history joins its group with no separator.
        Dim firstSeparator = True

        ' حركة المخزون لهذا الأمر
        If Allowed("BarMakhzonHaraka") Then
            Dim movementItem As New DXMenuItem("حركة المخزون لهذا الأمر", Sub(sender2, e2) OpenOrderStockMovement(row))
            movementItem.SvgImage = MenuSvg("StockMovementSvg")
            movementItem.BeginGroup = firstSeparator
            firstSeparator = False
            e.Menu.Items.Add(movementItem)
        End If

        ' سجل حركة المستند
        If VelratoDocumentHistory.CanView() Then
            Dim historyItem As New DXMenuItem("سجل حركة المستند", Sub(sender2, e2) VelratoDocumentHistory.Open(Me, sheetId, fatoraId, "", SilaDocumentHistoryStamps.Invoice))
            historyItem.SvgImage = MenuSvg("DocumentHistorySvg")
            historyItem.BeginGroup = firstSeparator
            e.Menu.Items.Add(historyItem)
        End If

        ' أوامر حساب العميل/المورد لهذا الأمر.
        Dim treeId As Long = CLng(row("TreeID"))
        ' Account entries are added only for a positive TreeID.
        If treeId > 0L Then
            Dim accountContext As New SilaAccountQuickActionContext With {
                .TreeID = treeId,
                .TreeName = Convert.ToString(row("PartyName")),
                .Owner = Me
            }
            Dim accountFirst = True
            ' Of the quick actions returned, only the account statement and the account card are
            ' kept; all others are dropped. Whichever of the two comes first gets the group
            ' separator. For example, if only the card is returned, the card starts the group.
            For Each accountItem In SilaAccountQuickActions.BuildItems(accountContext, AddressOf SilaAccountQuickActions.DefaultCan, Nothing)
                If accountItem.Caption = "كشف حساب" Then
                    accountItem.Caption = If(isPurchase, "كشف حساب المورد", "كشف حساب العميل")
                    If accountFirst Then
                        accountItem.BeginGroup = True
                        accountFirst = False
                    End If
                    e.Menu.Items.Add(accountItem)
                ElseIf accountItem.Caption = "بطاقة الحساب" Then
                    If accountFirst Then
                        accountItem.BeginGroup = True
                        accountFirst = False
                    End If
                    e.Menu.Items.Add(accountItem)
                End If
            Next
        End If

        ' أمر العمل ومتابعة الإنتاج لأوامر العملاء.
        If Not isPurchase AndAlso ProductionTrackingAvailable() Then
            Dim workOrderId As Long = 0L
            ' TryGetValue leaves workOrderId at 0 when the order has no cached work order, and 0
            ' means no work-order entry.
            _workOrderByOrder.TryGetValue(key, workOrderId)
            Dim workAdded = False
            If workOrderId > 0L Then
                Dim workItem As New DXMenuItem("أمر العمل", Sub(sender2, e2) OpenWorkOrder(workOrderId))
                workItem.SvgImage = MenuSvg("WorkOrderSvg")
                ' workAdded starts false, so the work-order entry always begins a group.
                workItem.BeginGroup = Not workAdded
                workAdded = True
                e.Menu.Items.Add(workItem)
            End If

            If ProductionTrackingAllowed() Then
                Dim trackingItem As New DXMenuItem("متابعة الإنتاج لهذا الأمر", Sub(sender2, e2) OpenProductionTracking(treeId, Convert.ToString(row("PartyName"))))
                trackingItem.SvgImage = MenuSvg("ProductionTrackingSvg")
                ' Production tracking starts its own group only when no work-order entry was added
                ' before it.
                trackingItem.BeginGroup = Not workAdded
                e.Menu.Items.Add(trackingItem)
            End If
        End If

        ' تفصيل الأمر
        Dim rowHandle = e.HitInfo.RowHandle
        ' The caption reflects the expand state at the moment the menu opens. ToggleOrderDetail
        ' re-reads the state when clicked, so it always flips the current state.
        Dim expanded = OrdersView.GetMasterRowExpanded(rowHandle)
        Dim detailItem As New DXMenuItem(If(expanded, "طي تفصيل الأمر", "توسيع تفصيل الأمر"),
            Sub(sender2, e2) ToggleOrderDetail(rowHandle))
        detailItem.SvgImage = MenuSvg("DetailedSvg")
        ' Detail, copy and export share one group.
        detailItem.BeginGroup = True
        e.Menu.Items.Add(detailItem)

        ' نسخ رقم الأمر.
        Dim copyItem As New DXMenuItem("نسخ رقم الأمر", Sub(sender2, e2) CopyOrderNumber(row))
        copyItem.SvgImage = MenuSvg("CopySvg")
        e.Menu.Items.Add(copyItem)

        ' تصدير تفاصيل الأمر.
        Dim exportLinesItem As New DXMenuItem("تصدير تفصيل هذا الأمر إلى Excel", Sub(sender2, e2) ExportOrderLines(key))
        exportLinesItem.SvgImage = MenuSvg("ExcelSvg")
        e.Menu.Items.Add(exportLinesItem)
    End Sub

    ''' <summary>
    ''' There is no Handles clause here; the lines view is taken from sender, so any detail view
    ''' this handler is attached to works.
    ''' </summary>
    Private Sub LinesClone_PopupMenuShowing(sender As Object, e As PopupMenuShowingEventArgs)
        ' A negative row handle marks a group or service row, not a data line, so such rows get no
        ' custom menu.
        If e.MenuType <> GridMenuType.Row OrElse e.HitInfo Is Nothing OrElse Not e.HitInfo.InRow OrElse e.HitInfo.RowHandle < 0 Then
            Return
        End If
        Dim lines = TryCast(sender, GridView)
        If lines Is Nothing Then
            Return
        End If

        Dim lineRow = lines.GetDataRow(e.HitInfo.RowHandle)
        If lineRow Is Nothing Then
            Return
        End If

        ' The default items are cleared before the ItemID check, so a line with ItemID of 0 or
        ' less ends up with an empty item list.
        e.Menu.Items.Clear()

        ' قائمة الصنف
        Dim itemId As Long = CLng(lineRow("ItemID"))
        If itemId <= 0 Then
            Return
        End If
        Dim itemName As String = Convert.ToString(lineRow("ItemName"))

        ' حركة الصنف
        If Allowed("BarMakhzonHaraka") Then
            Dim movementItem As New DXMenuItem("حركة الصنف", Sub(sender2, e2) OpenItemMovement(itemId, itemName))
            movementItem.SvgImage = MenuSvg("StockMovementSvg")
            e.Menu.Items.Add(movementItem)
        End If

        ' بطاقة الصنف
        If Allowed("BarItem") Then
            Dim itemCardItem As New DXMenuItem("بطاقة الصنف", Sub(sender2, e2) OpenItemCard(itemId))
            itemCardItem.SvgImage = MenuSvg("ItemCardSvg")
            e.Menu.Items.Add(itemCardItem)
        End If
    End Sub

    ''' <summary>توسيع/طي تفصيل الأمر للصف المحدد.</summary>
    Private Sub ToggleOrderDetail(rowHandle As Integer)
        ' The status label reports which direction the toggle went.
        If OrdersView.GetMasterRowExpanded(rowHandle) Then
            OrdersView.CollapseMasterRow(rowHandle)
            StatusLabel.Text = "طُوي تفصيل الأمر."
        Else
            OrdersView.ExpandMasterRow(rowHandle)
            StatusLabel.Text = "فُتح تفصيل الأمر."
        End If
    End Sub

    ''' <summary>فتح حركة المخزون للأمر مباشرة.</summary>
    Private Sub OpenOrderStockMovement(row As System.Data.DataRow)
        Dim documentNo As String = Convert.ToString(row("DocumentNo")).Trim()
        ' A blank DocumentNo falls back to FatoraID in invariant form. For example, FatoraID 1534
        ' with SheetName "S" gives "1534 — S".
        Dim caption As String = If(documentNo = String.Empty, CType(row("FatoraID"), Long).ToString(CultureInfo.InvariantCulture), documentNo) & " — " & Convert.ToString(row("SheetName"))
        Try
            ' The form is modal and disposed by Using once it closes. Errors are logged under
            ' "OrderTracking.Detail" and shown in the status label instead of propagating.
            Using frm As New FrmMakhzonHaraka With {
                .SelectedOrderSheetID = CLng(row("SheetID")),
                .SelectedOrderFatoraID = CLng(row("FatoraID")),
                .SelectedOrderCaption = caption,
                .MinimizeBox = False
            }
                frm.ShowDialog(Me)
            End Using
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "OrderTracking.Detail", "", Nothing)
            StatusLabel.Text = "تعذر فتح حركة المخزون للأمر. أعد المحاولة."
        End Try
    End Sub

    Private Sub OpenWorkOrder(workOrderId As Long)
        Try
            ' Same modal open and error-reporting pattern as the stock-movement form, keyed only
            ' by the work order id.
            Using frm As New FrmGarmetraAmal With {
                .SelectedGarmetraAmal = workOrderId,
                .MinimizeBox = False
            }
                frm.ShowDialog(Me)
            End Using
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "OrderTracking.Detail", "", Nothing)
            StatusLabel.Text = "تعذر فتح أمر العمل. أعد المحاولة."
        End Try
    End Sub

    ''' <summary>فتح شاشة متابعة الإنتاج مربوطة بحساب عميل الأمر.</summary>
    Private Sub OpenProductionTracking(treeId As Long, treeName As String)
        ' This form is shown modelessly with this form as owner, so it is not disposed here. A
        ' TreeID of 0 or less opens it with no initial customer.
        Dim frm As New FrmOrderProductionTracking
        If treeId > 0 Then
            frm.InitialCustomerTreeID = treeId
            frm.InitialCustomerName = treeName
        End If
        VelratoFormPlacement.CenterOnOwner(frm, Me, False)
        frm.Show(Me)
    End Sub

    ''' <summary>فتح حركة الصنف في شاشة حركة المخزون.</summary>
    Private Sub OpenItemMovement(itemId As Long, itemName As String)
        Try
            ' The same stock-movement form is opened here, filtered by item instead of by order.
            Using frm As New FrmMakhzonHaraka With {
                .SelectedItemID = itemId,
                .SelectedItemName = itemName,
                .MinimizeBox = False
            }
                frm.ShowDialog(Me)
            End Using
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "OrderTracking.Detail", "", Nothing)
            StatusLabel.Text = "تعذر فتح حركة الصنف. أعد المحاولة."
        End Try
    End Sub

    ''' <summary>فتح بطاقة الصنف.</summary>
    Private Sub OpenItemCard(itemId As Long)
        Try
            ' Same modal pattern as the other openers; only the item id is passed in.
            Using frm As New FrmItem With {
                .SelectedItemID = itemId,
                .MinimizeBox = False
            }
                frm.ShowDialog(Me)
            End Using
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "OrderTracking.Detail", "", Nothing)
            StatusLabel.Text = "تعذر فتح بطاقة الصنف. أعد المحاولة."
        End Try
    End Sub

    ''' <summary>نسخ رقم الأمر إلى الحافظة، وبدونه يُنسخ رقم الفاتورة.</summary>
    Private Sub CopyOrderNumber(row As System.Data.DataRow)
        Dim documentNo As String = Convert.ToString(row("DocumentNo")).Trim()
        ' The same FatoraID fallback as the stock-movement caption is used when DocumentNo is
        ' blank.
        If documentNo = String.Empty Then
            documentNo = CType(row("FatoraID"), Long).ToString(CultureInfo.InvariantCulture)
        End If
        Try
            ' With copy set to True, the text stays on the clipboard after the application exits.
            ' The call retries up to 5 times, 100 ms apart, while another process holds the
            ' clipboard.
            Clipboard.SetDataObject(documentNo, True, 5, 100)
            StatusLabel.Text = "نُسخ رقم الأمر " & documentNo
        Catch
            StatusLabel.Text = "تعذر النسخ إلى الحافظة."
        End Try
    End Sub

    ''' <summary>تصدير أسطر مستند واحد (تفصيل الأمر) إلى Excel.</summary>
    Private Sub ExportOrderLines(key As String)
        Dim lines As DataTable = Nothing
        ' A missing cache, a missing key, or a table with no rows all stop here with a retry
        ' message, before any file dialog appears.
        If _linesByOrder Is Nothing OrElse Not _linesByOrder.TryGetValue(key, lines) OrElse lines Is Nothing OrElse lines.Rows.Count = 0 Then
            StatusLabel.Text = "تفاصيل هذا الأمر لم تكتمل بعد؛ أعد المحاولة بعد لحظات."
            Return
        End If
        Using dialog As New SaveFileDialog()
            dialog.Filter = "Excel (*.xlsx)|*.xlsx"
            dialog.FileName = "تفاصيل الأمر.xlsx"
            If dialog.ShowDialog(Me) <> DialogResult.OK Then
                Return
            End If

            Try
                ' A throwaway GridControl is used so the on-screen grids keep their layout.
                ' ForceInitialize creates the columns from the DataTable so they exist before some
                ' are hidden.
                Using exportGrid As New GridControl()
                    Dim exportView As New GridView()
                    exportGrid.MainView = exportView
                    exportGrid.ViewCollection.Add(exportView)
                    exportView.OptionsView.ShowGroupPanel = False
                    exportView.OptionsBehavior.Editable = False
                    exportGrid.DataSource = lines
                    exportGrid.ForceInitialize()

                    ' إخفاء المفاتيح التقنية؛ تبقى البيانات كاملة في الملف.
                    For Each technicalField In {"SheetID", "FatoraID", "LineID", "LineOrder", "ItemID", "UnitFactor"}
                        Dim technicalColumn = exportView.Columns.ColumnByFieldName(technicalField)
                        If technicalColumn IsNot Nothing Then
                            technicalColumn.Visible = False
                        End If
                    Next
                    ' Alignment is applied to the export view only and affects the written file.
                    SilaGridAlignment.CenterAllColumns(exportView)

                    exportGrid.ExportToXlsx(dialog.FileName)
                End Using
                StatusLabel.Text = "تم تصدير تفاصيل الأمر إلى " & dialog.FileName
            Catch ex As Exception
                VelratoFailureDiagnostics.Capture(ex, "OrderTracking.Detail", "", Nothing)
                StatusLabel.Text = "تعذر التصدير. أعد المحاولة."
            End Try
        End Using
    End Sub

    ''' <summary>تمييز صفوف الأوامر المتأخرة بلون مميز.</summary>
    Private Sub OrdersView_RowStyle(sender As Object, e As RowStyleEventArgs) Handles OrdersView.RowStyle
        ' Negative handles such as group rows are never tinted.
        If e.RowHandle < 0 Then
            Return
        End If
        Dim row = OrdersView.GetDataRow(e.RowHandle)
        If row Is Nothing OrElse Not CBool(row("IsLate")) Then
            Return
        End If
        ' Late rows get a 22% blend of the warning colour over the window colour, and a text
        ' colour chosen for readability on that background.
        e.Appearance.BackColor = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.WarningColor, 0.22F)
        e.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(e.Appearance.BackColor)
    End Sub

    ''' <summary>يلوّن خلايا أعمدة الفرق ونسبة الإنجاز: الفرق الموجب والسالب، والنسبة إن تجاوزت 100%.</summary>
    Private Shared Sub ColorProgressCells(column As GridColumn, value As Object, appearance As AppearanceObject)
        If column Is Nothing Then
            Return
        End If
        Dim differenceColumn = String.Equals(column.FieldName, "DifferenceQty", StringComparison.Ordinal) _
            OrElse String.Equals(column.FieldName, "Difference", StringComparison.Ordinal)
        Dim percentColumn = String.Equals(column.FieldName, "CompletionPercent", StringComparison.Ordinal)
        If Not differenceColumn AndAlso Not percentColumn Then
            Return
        End If
        ' Null and DBNull values keep the default appearance, as do values that do not convert to
        ' Decimal below.
        If value Is Nothing OrElse IsDBNull(value) Then
            Return
        End If

        Dim numeric As Decimal
        Try
            numeric = Convert.ToDecimal(value, CultureInfo.InvariantCulture)
        Catch
            Return
        End Try

        ' For example, a difference of 3 gets the warning colour and -2 gets the critical colour,
        ' while 0 is left unchanged. A completion of 120 turns warning and bold; exactly 100 stays
        ' plain.
        If differenceColumn Then
            If numeric > 0D Then
                appearance.ForeColor = DXSkinColors.ForeColors.Warning
            ElseIf numeric < 0D Then
                appearance.ForeColor = DXSkinColors.ForeColors.Critical
            End If
        ElseIf numeric > 100D Then
            ' تجاوز 100%.
            appearance.ForeColor = DXSkinColors.ForeColors.Warning
            ' A new bold Font is created on every call, based on the current font or, if none is
            ' set, the control default.
            appearance.Font = New System.Drawing.Font(If(appearance.Font, Control.DefaultFont), System.Drawing.FontStyle.Bold)
        End If
    End Sub

    Private Sub OrdersView_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles OrdersView.RowCellStyle
        If e.RowHandle < 0 Then
            Return
        End If
        ' Both grids share one colouring rule, so the same field names are styled alike in orders
        ' and lines.
        ColorProgressCells(e.Column, e.CellValue, e.Appearance)
    End Sub

    Private Sub LinesView_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles LinesView.RowCellStyle
        If e.RowHandle < 0 Then
            Return
        End If
        ColorProgressCells(e.Column, e.CellValue, e.Appearance)
    End Sub

    ''' <summary>هل يوجد تفصيل موسّع؟ يحدد تصدير/طباعة التفصيل.</summary>
    Private Function AnyDetailExpanded() As Boolean
        ' Scans visible row handles from 0 to RowCount-1 and stops at the first expanded master
        ' row. Returns False when the grid is empty.
        For rowHandle As Integer = 0 To OrdersView.RowCount - 1
            If OrdersView.GetMasterRowExpanded(rowHandle) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>التفصيل يُطبع فقط عند توسيع تفصيل الأمر.</summary>
    Private Sub ApplyPrintDetailOptions()
        Dim expanded = AnyDetailExpanded()
        ' Printing includes details only when some row is expanded. ExpandAllDetails then prints
        ' every order's detail, not just the expanded ones.
        OrdersView.OptionsPrint.PrintDetails = expanded
        OrdersView.OptionsPrint.ExpandAllDetails = expanded
    End Sub

    Private Sub BtnExcel_Click(sender As Object, e As EventArgs) Handles BtnExcel.Click
        Using dialog As New SaveFileDialog()
            dialog.Filter = "Excel (*.xlsx)|*.xlsx"
            dialog.FileName = "متابعة الأوامر.xlsx"
            If dialog.ShowDialog(Me) <> DialogResult.OK Then
                Return
            End If

            Try
                ' WYSIWYG export carries expanded details into the file. Otherwise the default
                ' export writes the master rows.
                If AnyDetailExpanded() Then
                    Dim exportOptions As New XlsxExportOptionsEx() With {.ExportType = DevExpress.Export.ExportType.WYSIWYG}
                    OrdersGrid.ExportToXlsx(dialog.FileName, exportOptions)
                Else
                    OrdersGrid.ExportToXlsx(dialog.FileName)
                End If
                StatusLabel.Text = "تم التصدير إلى " & dialog.FileName
            Catch ex As Exception
                VelratoFailureDiagnostics.Capture(ex, "OrderTracking.Detail", "", Nothing)
                StatusLabel.Text = "تعذر التصدير. أعد المحاولة."
            End Try
        End Using
    End Sub

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        ApplyPrintDetailOptions()
        Dim frameInfo As New VelratoReportFrameInfo() With {
            .Title = SilaGridPrint.TitleFromCaption(Text),
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now
        }
        ' Filter descriptions collected for printing go into the report frame first.
        For Each filterText In _printFilterLines
            frameInfo.FilterLines.Add(filterText)
        Next
        ' A _quickFilter of 0 adds no line, and an index outside the chip array is ignored. For
        ' example, _quickFilter 2 with four chips adds chip 2's AccessibleName.
        If _quickFilter > 0 Then
            Dim chips = QuickChips()
            If _quickFilter < chips.Length Then
                frameInfo.FilterLines.Add("عرض سريع: " & chips(_quickFilter).AccessibleName)
            End If
        End If
        SilaGridPrint.ShowPreview(OrdersGrid, frameInfo)
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Me.Close()
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' F11 runs BtnShow as if it were clicked, and Escape closes the form. Returning True stops
        ' the key from being processed any further.
        If keyData = Keys.F11 Then
            BtnShow.PerformClick()
            Return True
        ElseIf keyData = Keys.Escape Then
            Me.Close()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

End Class
