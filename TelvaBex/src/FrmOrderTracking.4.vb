' Runs an order-tracking screen in which quick-filter chips narrow the orders grid and each order
' row expands into a detail view of its lines. The orders and lines tables are joined into one
' DataSet relation, and the columns of the lines view adapt to the Gallalor flag, the value-based
' flag and the production permissions. Layout templates are saved, restored, made default and
' deleted as pairs: one layout for the orders view and one for the lines view, both under the same
' name. The handlers share form state through _quickFilter, _currentTemplateName, _menuClones,
' _lineDefaultsApplied, _detailsExpanded and the SVG cache.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class FrmOrderTracking
    Inherits XtraForm

    ''' <summary>
    ''' Only a chip that becomes checked does anything. Its position in the array returned by
    ''' QuickChips() becomes _quickFilter, and RefreshData makes the grid run CustomRowFilter again
    ''' for every row. Uncheck events exit early, so the chip being turned off leaves the filter
    ''' unchanged.
    ''' </summary>
    Private Sub QuickChip_CheckedChanged(sender As Object, e As EventArgs) _
            Handles ChipAll.CheckedChanged, ChipFulfilWaiting.CheckedChanged,
                    ChipFulfilPartial.CheckedChanged, ChipFulfilDone.CheckedChanged,
                    ChipBillWaiting.CheckedChanged, ChipBillDone.CheckedChanged
        Dim Chip As CheckButton = TryCast(sender, CheckButton)
        If Chip Is Nothing OrElse Not Chip.Checked Then Exit Sub
        Dim idx As Integer = Array.IndexOf(QuickChips(), Chip)
        ' A chip that is not in QuickChips() is ignored. Re-checking the active chip skips a
        ' needless refresh of the whole grid.
        If idx < 0 OrElse idx = _quickFilter Then Exit Sub
        _quickFilter = idx
        OrdersView.RefreshData()
    End Sub

    ''' <summary>
    ''' Index 0 or below means no quick filter, so every row keeps the grid's normal visibility. For
    ''' higher indexes the filter reads the underlying row through the DataView at ListSourceRow,
    ''' and only when that index is within range.
    ''' </summary>
    Private Sub OrdersView_CustomRowFilter(sender As Object,
                                           e As RowFilterEventArgs) Handles OrdersView.CustomRowFilter
        If _quickFilter <= 0 Then Exit Sub
        Dim Source As DataView = TryCast(OrdersView.DataSource, DataView)
        If Source Is Nothing OrElse e.ListSourceRow < 0 OrElse e.ListSourceRow >= Source.Count Then Exit Sub
        ' Matching rows return without touching e, so the grid's own filter still decides them.
        ' Setting Handled on the rows that do not match stops the grid from overriding the hide.
        If QuickFilterMatches(Source(e.ListSourceRow).Row, _quickFilter) Then Exit Sub
        e.Visible = False
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Any exception while reading the workflow settings counts as work orders being off.
    ''' </summary>
    Private Shared Function WorkOrdersOn() As Boolean
        Try
            Return VelratoOrderWorkflowSettings.WorkOrdersActive()
        Catch
            Return False
        End Try
    End Function

    Private Shared Function ProductionTrackingAvailable() As Boolean
        ' The Gallalor check sits outside a Try, so an exception from it reaches the caller,
        ' unlike a failure in WorkOrdersOn.
        Return WorkOrdersOn() OrElse VelratoOrderProductionTrackingService.GallalorCustomizationOn()
    End Function

    ''' <summary>
    ''' Either permission is enough on its own. Any exception during the check counts as denied.
    ''' </summary>
    Private Shared Function ProductionTrackingAllowed() As Boolean
        Try
            Return SilaOrderWorkflowHost.CanExecute("workorders.reports.access") _
                OrElse SilaPermissionEvaluator.CanExecuteDocument(17L, "Access", True)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A failed legacy-field permission check counts as denied, not as an error.
    ''' </summary>
    Private Shared Function Allowed(ByVal securityField As String) As Boolean
        Try
            Return SilaPermissionEvaluator.CanExecuteLegacyField(securityField, False)
        Catch
            Return False
        End Try
    End Function

    Private Sub ApplySideCaptions()
        ' Selected index 1 and index 2 each have their own caption. Any other index, including 0
        ' or -1 for no selection, falls through to the third caption.
        Dim Caption As String = If(SideEditor.SelectedIndex = 1, "المستلمة",
                                If(SideEditor.SelectedIndex = 2, "المسلّمة", "المنفَّذة"))
        colLineFulfilled.Caption = Caption
        colFulfilledQty.Caption = Caption
    End Sub

    ''' <summary>
    ''' Builds the text lines that describe the active filters. Each filter adds a line only when it
    ''' is actually set, so with no filters the list is empty.
    ''' </summary>
    Private Function CaptureFilterLines() As List(Of String)
        Dim Lines As New List(Of String)()
        If SideEditor.SelectedIndex > 0 Then Lines.Add("الجانب: " & SideEditor.Text.Trim())
        ' The book counts as chosen only when its value is not null, not DBNull, converts to a
        ' nonzero id and has visible text. A zero id therefore adds no line.
        If BookEditor.EditValue IsNot Nothing AndAlso Not IsDBNull(BookEditor.EditValue) AndAlso
                CLng(TelvaBexModule.OBJ.ToDec(BookEditor.EditValue, Nothing)) <> 0L AndAlso
                BookEditor.Text.Trim().Length > 0 Then
            Lines.Add("الدفتر: " & BookEditor.Text.Trim())
        End If
        ' The branch filter follows the same rules as the book filter, but is also skipped while
        ' its editor is hidden.
        If BranchEditor.Visible AndAlso BranchEditor.EditValue IsNot Nothing AndAlso
                Not IsDBNull(BranchEditor.EditValue) AndAlso
                CLng(TelvaBexModule.OBJ.ToDec(BranchEditor.EditValue, Nothing)) <> 0L AndAlso
                BranchEditor.Text.Trim().Length > 0 Then
            Lines.Add("الفرع: " & BranchEditor.Text.Trim())
        End If
        Dim FromLine As String = SilaGridPrint.DateFilterLine("من تاريخ", FromDate.EditValue)
        If FromLine.Length > 0 Then Lines.Add(FromLine)
        Dim ToLine As String = SilaGridPrint.DateFilterLine("إلى تاريخ", ToDate.EditValue)
        If ToLine.Length > 0 Then Lines.Add(ToLine)
        If StateEditor.SelectedIndex > 0 Then Lines.Add("حالة الأمر: " & StateEditor.Text.Trim())
        If LateOnly.Checked Then Lines.Add("المتأخرة فقط: نعم")
        Return Lines
    End Function

    ''' <summary>
    ''' Splits one lines table into a table per order key. Clone copies only the schema, and
    ''' ImportRow then copies each row into its order's table. For example, rows keyed (5,1), (5,1)
    ''' and (7,2) give two tables holding 2 rows and 1 row. A DBNull in SheetID or FatoraID makes
    ''' CLng throw.
    ''' </summary>
    Private Shared Function GroupLinesByOrder(ByVal lines As DataTable) As Dictionary(Of String, DataTable)
        Dim Index As New Dictionary(Of String, DataTable)()
        For Each Row As DataRow In lines.Rows
            Dim Key As String = VelratoOrderWorkflowScreenService.TrackingKey(CLng(Row("SheetID")), CLng(Row("FatoraID")))
            Dim Target As DataTable = Nothing
            If Not Index.TryGetValue(Key, Target) Then
                Target = lines.Clone()
                Index(Key) = Target
            End If
            Target.ImportRow(Row)
        Next
        Return Index
    End Function

    ''' <summary>
    ''' The placeholder table is built once and reused. It has a single ItemName row carrying the
    ''' loading text.
    ''' </summary>
    Private Function LoadingLinesTable() As DataTable
        If _loadingLines Is Nothing Then
            _loadingLines = New DataTable("OrderTrackingLinesLoading") With {
                .Locale = CultureInfo.InvariantCulture}
            _loadingLines.Columns.Add("ItemName", GetType(String))
            _loadingLines.Rows.Add("جاري تحميل تفاصيل الأمر...")
        End If
        Return _loadingLines
    End Function

    ''' <summary>
    ''' Each currently expanded master row is collapsed and expanded again, so its detail view is
    ''' created afresh from the lines view and takes on a layout just restored there. Collapsed rows
    ''' are left alone.
    ''' </summary>
    Private Sub RefreshExpandedDetails()
        For Handle As Integer = 0 To OrdersView.RowCount - 1
            If OrdersView.GetMasterRowExpanded(Handle) Then
                OrdersView.CollapseMasterRow(Handle)
                OrdersView.ExpandMasterRow(Handle)
            End If
        Next
    End Sub

    Private Function FocusedKey() As String
        ' A negative handle means no data row is focused, and the empty result tells callers to
        ' skip restoring focus.
        If OrdersView.FocusedRowHandle < 0 Then Return String.Empty
        Return RowKey(OrdersView.FocusedRowHandle)
    End Function

    Private Function RowKey(ByVal handle As Integer) As String
        Dim Row As DataRow = OrdersView.GetDataRow(handle)
        If Row Is Nothing Then Return String.Empty
        ' The key is "SheetID:FatoraID" as text. It is only compared with other RowKey values, so
        ' its format does not need to match TrackingKey.
        Return Convert.ToString(Row("SheetID")) & ":" & Convert.ToString(Row("FatoraID"))
    End Function

    Private Shared Function OrderKey(ByVal row As DataRow) As String
        ' Builds the same key that GroupLinesByOrder uses, so an order row can look up its own
        ' lines table.
        Return VelratoOrderWorkflowScreenService.TrackingKey(CLng(row("SheetID")), CLng(row("FatoraID")))
    End Function

    Private Sub BtnOpen_Click(sender As Object, e As EventArgs) Handles BtnOpen.Click
        OpenFocusedOrder()
    End Sub

    Private Sub OrdersView_DoubleClick(sender As Object, e As EventArgs) Handles OrdersView.DoubleClick
        OpenFocusedOrder()
    End Sub

    Private Sub OpenFocusedOrder()
        ' Does nothing when no data row has focus, for example on a group row.
        Dim Row As DataRow = OrdersView.GetFocusedDataRow()
        If Row IsNot Nothing Then
            OpenDocument(CInt(Row("BookType")), Convert.ToString(Row("SheetName")),
                         CLng(Row("SheetID")), CLng(Row("FatoraID")))
        End If
    End Sub

    Private Sub OpenDocument(ByVal bookType As Integer, ByVal sheetName As String,
                             ByVal sheetId As Long, ByVal fatoraId As Long)
        ' The bill form is given its book type, sheet, document id and title before Show, which
        ' opens it modeless with this form as owner.
        Dim Bill As New FrmFatora()
        Bill.FormType_Number = bookType
        Bill.DocumentType_Sheet = sheetId
        Bill.SelectedFatoraID = fatoraId
        Bill.Text = sheetName
        VelratoFormPlacement.CenterOnOwner(Bill, Me, False)
        Bill.Show(Me)
    End Sub

    Private Sub BindOrdersWithLines(ByVal lines As DataTable)
        Dim Source As DataTable = TryCast(OrdersGrid.DataSource, DataTable)
        ' A DataTable can belong to only one DataSet, so both tables must still be standalone.
        ' Both must also carry the composite key columns, or the relation cannot be built and
        ' binding is skipped entirely.
        If Source Is Nothing OrElse lines Is Nothing OrElse Source.DataSet IsNot Nothing OrElse lines.DataSet IsNot Nothing OrElse
                Not Source.Columns.Contains("SheetID") OrElse Not Source.Columns.Contains("FatoraID") OrElse
                Not lines.Columns.Contains("SheetID") OrElse Not lines.Columns.Contains("FatoraID") Then
            Exit Sub
        End If

        ' Focus and scroll position are captured before rebinding, because resetting the data
        ' source moves both.
        Dim FocusKey As String = FocusedKey()
        Dim Scroll As Integer = OrdersView.TopRowIndex
        ' Turning constraints off, together with the final False argument of Relations.Add, means
        ' no unique or foreign key constraint is created. Duplicate order keys and lines with no
        ' matching order therefore do not throw.
        Dim Tracking As New DataSet("OrderTracking") With {
            .EnforceConstraints = False,
            .Locale = CultureInfo.InvariantCulture}
        Source.TableName = "Orders"
        lines.TableName = "Lines"
        Tracking.Tables.Add(Source)
        Tracking.Tables.Add(lines)
        ' The relation name "Lines" becomes the master-detail level the grid shows under each
        ' order. It matches rows on the pair SheetID plus FatoraID.
        Tracking.Relations.Add("Lines",
                               New DataColumn() {Source.Columns("SheetID"), Source.Columns("FatoraID")},
                               New DataColumn() {lines.Columns("SheetID"), lines.Columns("FatoraID")},
                               False)

        OrdersGrid.BeginUpdate()
        Try
            ' Clearing the source and then setting it again makes the grid rescan the table, which
            ' now sits in a DataSet and exposes the new relation.
            OrdersGrid.DataSource = Nothing
            OrdersGrid.DataSource = Source
        Finally
            OrdersGrid.EndUpdate()
        End Try

        ' A linear scan finds the row whose key equals the one focused before the rebind. If that
        ' order is gone, focus stays where the grid put it.
        If FocusKey <> String.Empty Then
            For Handle As Integer = 0 To OrdersView.RowCount - 1
                If RowKey(Handle) = FocusKey Then
                    OrdersView.FocusedRowHandle = Handle
                    Exit For
                End If
            Next
        End If
        ' The scroll position is restored after focusing, since setting the focus can itself
        ' scroll the view.
        OrdersView.TopRowIndex = Scroll
    End Sub

    Private Sub OrdersView_MasterRowExpanded(sender As Object,
                                             e As CustomMasterRowEventArgs) Handles OrdersView.MasterRowExpanded
        ' Runs each time a detail view opens. It adjusts the detail's captions to the side of the
        ' order, because a detail view is a separate copy of the lines view.
        Dim Detail As GridView = TryCast(OrdersView.GetDetailView(e.RowHandle, e.RelationIndex), GridView)
        If Detail Is Nothing Then Exit Sub

        Dim OrderRow As DataRow = OrdersView.GetDataRow(e.RowHandle)
        If OrderRow IsNot Nothing AndAlso OrderRow.Table.Columns.Contains("BookType") Then
            ' Book type 18 gets the receiving captions, and its production and tonnage columns are
            ' hidden. Every other book type gets the delivery captions.
            Dim IsBuyer As Boolean = CInt(OrderRow("BookType")) = 18
            Dim FulfilColumn As GridColumn = Detail.Columns.ColumnByFieldName("Fulfilled")
            If FulfilColumn IsNot Nothing Then
                FulfilColumn.Caption = If(IsBuyer, "المستلمة", "المسلّمة")
            End If
            Dim PendingColumn As GridColumn = Detail.Columns.ColumnByFieldName("DeliveredNotBilled")
            If PendingColumn IsNot Nothing Then
                PendingColumn.Caption = If(IsBuyer, "المستلمة غير المفوترة", "المسلّمة غير المفوترة")
            End If
            If IsBuyer Then
                For Each FieldName As String In New String() _
                    {"Produced", "UnderProcess", "InStoreForOrder",
                     "RemainingToProduce", "ProducedTons", "RemainingTons"}
                    Dim ProductionColumn As GridColumn = Detail.Columns.ColumnByFieldName(FieldName)
                    If ProductionColumn IsNot Nothing Then ProductionColumn.Visible = False
                Next
            End If
        End If

        ' The identity hash of the detail view instance keys the set, so the popup-menu and
        ' cell-style handlers are attached once per view even if the row is expanded again.
        Dim CloneKey As Integer = RuntimeHelpers.GetHashCode(Detail)
        If Not _menuClones.Contains(CloneKey) Then
            _menuClones.Add(CloneKey)
            AddHandler Detail.PopupMenuShowing, AddressOf LinesClone_PopupMenuShowing
            AddHandler Detail.RowCellStyle, AddressOf LinesView_RowCellStyle
        End If
    End Sub

    ''' <summary>
    ''' Reads the two flags from the lines table's ExtendedProperties, and a missing key means
    ''' false. Production columns also need production tracking to be available and a side other
    ''' than index 1.
    ''' </summary>
    Private Sub ApplyLineRules(ByVal lines As DataTable)
        Dim Gallalor As Boolean = lines.ExtendedProperties.ContainsKey("VelratoGallalor") AndAlso
                                CBool(lines.ExtendedProperties("VelratoGallalor"))
        Dim ValueBasedLine As Boolean = lines.ExtendedProperties.ContainsKey("VelratoValues") AndAlso
                                        CBool(lines.ExtendedProperties("VelratoValues"))
        Dim ProductionAllowed As Boolean = ProductionTrackingAvailable() AndAlso SideEditor.SelectedIndex <> 1

        ApplyGallalorColumns(Gallalor, ValueBasedLine)

        ' When the value-based flag is off, the value columns are hidden and removed from the
        ' customization list. When it is on, they become available, but their visibility is left
        ' to the layout.
        For Each ValueColumn As GridColumn In New GridColumn() _
            {colLinePrice, colLineOrderedValue, colLineRemainingValue}
            ValueColumn.OptionsColumn.AllowShowHide = ValueBasedLine
            If Not ValueBasedLine Then ValueColumn.Visible = False
        Next

        For Each ProductionColumn As GridColumn In New GridColumn() _
            {colLineProduced, colLineUnderProcess, colLineInStoreForOrder, colLineRemainingToProduce}
            ProductionColumn.OptionsColumn.AllowShowHide = ProductionAllowed
            If Not ProductionAllowed Then ProductionColumn.Visible = False
        Next

        ' Auto width is off for Gallalor lines, so the wider column set scrolls instead of
        ' squeezing.
        LinesView.OptionsView.ColumnAutoWidth = Not Gallalor

        ' Default columns are applied only once per form, and only if no default layout has been
        ' saved for the lines view. A user's saved layout is therefore never overwritten.
        If Not _lineDefaultsApplied AndAlso Not LinesDefaultLayoutSaved() Then
            _lineDefaultsApplied = True
            If Gallalor Then
                ApplyGallalorDefaultColumns()
                ' ApplyGallalorDefaultColumns always shows the produced and remaining-to-produce
                ' columns, so they are hidden again here when production is not allowed.
                If Not ProductionAllowed Then
                    colLineProduced.Visible = False
                    colLineRemainingToProduce.Visible = False
                End If
            ElseIf ProductionAllowed Then
                colLineProduced.Visible = True
                colLineRemainingToProduce.Visible = True
            End If
        End If
    End Sub

    Private Sub ApplyGallalorColumns(ByVal gallalor As Boolean, ByVal values As Boolean)
        ' Records which column set is active in _gallalorLinesShown. The Gallalor columns are
        ' hidden and locked out of customization when the flag is off.
        _gallalorLinesShown = gallalor
        For Each GallalorColumn As GridColumn In New GridColumn() _
            {colLineOrderedTons, colLineProducedTons, colLineRemainingTons,
             colLineTotalMasaha, colLineMetrSar, colLineItemMasaha,
             colLineItemKham1Wazn, colLineItemKham2Wazn, colLineItemKham3Wazn,
             colLineItemTadlee, colLineItemSenf, colLineItemAltol,
             colLineItemAlard, colLineItemAlertefa}
            GallalorColumn.OptionsColumn.AllowShowHide = gallalor
            If Not gallalor Then GallalorColumn.Visible = False
        Next
        ' MetrSar also needs value-based lines, even when Gallalor columns are shown.
        If Not values Then
            colLineMetrSar.OptionsColumn.AllowShowHide = False
            colLineMetrSar.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The listed preferred columns are shown in order with visible indexes 0 through 11, from
    ''' colLineItemName at 0 to colLineItemMasaha at 11. The second list is hidden, including every
    ''' value column.
    ''' </summary>
    Private Sub ApplyGallalorDefaultColumns()
        Dim Order As Integer = 0
        For Each Preferred As GridColumn In New GridColumn() _
            {colLineItemName, colLineUnitName, colLineOrdered, colLineFulfilled, colLineBilled,
             colLineRemaining, colLineProduced, colLineRemainingToProduce,
             colLineOrderedTons, colLineProducedTons, colLineRemainingTons, colLineItemMasaha}
            Preferred.Visible = True
            Preferred.VisibleIndex = Order
            Order += 1
        Next
        For Each Column As GridColumn In New GridColumn() _
            {colLineStoreName, colLineExpectedDate, colLineFulfilPending, colLineDeliveredNotBilled,
             colLineCompletionPercent, colLinePrice, colLineOrderedValue, colLineRemainingValue,
             colLineUnderProcess, colLineInStoreForOrder,
             colLineTotalMasaha, colLineMetrSar,
             colLineItemKham1Wazn, colLineItemKham2Wazn, colLineItemKham3Wazn,
             colLineItemTadlee, colLineItemSenf, colLineItemAltol, colLineItemAlard, colLineItemAlertefa}
            Column.Visible = False
        Next
    End Sub

    Private Function LinesDefaultLayoutSaved() As Boolean
        Try
            Dim Bytes As Byte() = Nothing
            ' Returns true only when the service reports a stored default with a non-empty byte
            ' array. Any exception counts as no saved layout.
            Return VelratoScreenLayoutService.TryGetDefaultLayoutForContext(LinesLayoutContext(), Bytes) AndAlso
                    Bytes IsNot Nothing AndAlso Bytes.Length > 0
        Catch
            Return False
        End Try
    End Function

    Private Sub BtnExpand_Click(sender As Object, e As EventArgs) Handles BtnExpand.Click
        ' RowCount covers only the rows currently shown, so rows hidden by a filter keep their
        ' state. The flag flips after the loop, so one click either expands every shown row or
        ' collapses every shown row.
        For Handle As Integer = 0 To OrdersView.RowCount - 1
            If _detailsExpanded Then
                OrdersView.CollapseMasterRow(Handle)
            Else
                OrdersView.ExpandMasterRow(Handle)
            End If
        Next
        _detailsExpanded = Not _detailsExpanded
        BtnExpand.Text = If(_detailsExpanded, "طي الكل", "توسيع الكل")
        BtnExpand.AccessibleName = BtnExpand.Text
        StatusLabel.Text = If(_detailsExpanded, "فُتحت تفاصيل الأوامر المعروضة.", "طُيّت تفاصيل الأوامر.")
    End Sub

    Private Function OrdersLayoutContext() As VelratoScreenLayoutService.ScreenLayoutContext
        ' Both contexts use the orders grid's name and differ only by view name, so each template
        ' name holds one layout per view.
        Return VelratoScreenLayoutService.CreateContext(Me, OrdersView, "GridView",
                                                      OrdersGrid.Name, OrdersView.Name)
    End Function

    Private Function LinesLayoutContext() As VelratoScreenLayoutService.ScreenLayoutContext
        Return VelratoScreenLayoutService.CreateContext(Me, LinesView, "GridView",
                                                      OrdersGrid.Name, LinesView.Name)
    End Function

    Private Sub BtnTemplates_Click(sender As Object, e As EventArgs) Handles BtnTemplates.Click
        ' The menu is rebuilt on every click, so the load submenu lists the templates stored at
        ' that moment.
        Dim Menu As New DXPopupMenu()

        Dim Save As New DXMenuItem("حفظ قالب جديد…", AddressOf SaveTemplate)
        Save.SvgImage = MenuSvg("SaveSvg")
        Menu.Items.Add(Save)

        Dim Load As New DXSubMenuItem("تحميل قالب")
        Load.SvgImage = MenuSvg("OpenSvg")
        Dim Names As List(Of String) = LoadTemplateNames()
        ' With no stored names, a disabled placeholder item stands in for the list.
        If Names.Count = 0 Then
            Dim Empty As New DXMenuItem("لا توجد قوالب محفوظة")
            Empty.SvgImage = MenuSvg("OpenSvg")
            Empty.Enabled = False
            Load.Items.Add(Empty)
        Else
            For Each ItemName As String In Names
                ' Each lambda gets its own copy of the name, so every menu item loads its own
                ' template.
                Dim Captured As String = ItemName
                Dim Item As New DXMenuItem(Captured, Sub() LoadTemplate(Captured))
                Item.SvgImage = MenuSvg("OpenSvg")
                Load.Items.Add(Item)
            Next
        End If
        Menu.Items.Add(Load)

        Dim SetDefault As New DXMenuItem("تعيين القالب الحالي افتراضيًا", AddressOf SetDefaultTemplate)
        SetDefault.SvgImage = MenuSvg("DefaultSvg")
        Menu.Items.Add(SetDefault)

        Dim DeleteItem As New DXMenuItem("حذف قالب…", AddressOf DeleteTemplate)
        DeleteItem.SvgImage = MenuSvg("DeleteSvg")
        Menu.Items.Add(DeleteItem)

        Dim Reset As New DXMenuItem("استعادة التصميم الأصلي", AddressOf ResetTemplates)
        Reset.SvgImage = MenuSvg("RestoreSvg")
        Menu.Items.Add(Reset)

        Menu.ShowPopup(BtnTemplates, New Point(0, BtnTemplates.Height))
    End Sub

    ''' <summary>
    ''' A failure while listing gives an empty list, so the menu shows the placeholder instead of
    ''' failing.
    ''' </summary>
    Private Function LoadTemplateNames() As List(Of String)
        Try
            Return VelratoScreenLayoutService.LoadLayoutNames(OrdersLayoutContext())
        Catch
            Return New List(Of String)()
        End Try
    End Function

    Private Sub SaveTemplate()
        Dim Name As String = AskTemplateName("اسم القالب الجديد (يشمل تصميم الأوامر وتفاصيل سطورها)", "قوالب العرض")
        ' An empty or cancelled name aborts before anything is saved.
        If Name = String.Empty Then Exit Sub
        Try
            ' Both layouts are saved under the same name and not as the default, so that loading
            ' restores orders and lines together.
            VelratoScreenLayoutService.SaveLayout(OrdersLayoutContext(), Name, False)
            VelratoScreenLayoutService.SaveLayout(LinesLayoutContext(), Name, False)
            _currentTemplateName = Name
            StatusLabel.Text = "تم حفظ القالب «" & Name & "»."
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "OrderTracking.Detail", "", Nothing)
            StatusLabel.Text = "تعذر حفظ القالب. أعد المحاولة."
        End Try
    End Sub

    Private Sub LoadTemplate(ByVal name As String)
        Try
            Dim Restored As Boolean = VelratoScreenLayoutService.RestoreLayout(OrdersLayoutContext(), name)
            ' The lines restore is placed left of OrElse so it always runs. The template counts as
            ' found if either view was restored.
            Restored = VelratoScreenLayoutService.RestoreLayout(LinesLayoutContext(), name) OrElse Restored
            If Restored Then
                _currentTemplateName = name
                ' Open details are rebuilt so they show the lines layout just restored.
                RefreshExpandedDetails()
                StatusLabel.Text = "تم تحميل القالب «" & name & "»."
            Else
                StatusLabel.Text = "لم يتم العثور على القالب «" & name & "»."
            End If
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "OrderTracking.Detail", "", Nothing)
            StatusLabel.Text = "تعذر تحميل القالب. أعد المحاولة."
        End Try
    End Sub

    Private Sub SetDefaultTemplate()
        ' Falls back to the fixed default name when no template has been saved or loaded yet.
        Dim Name As String = If(_currentTemplateName, "الإفتراضي")
        Try
            VelratoScreenLayoutService.SaveLayout(OrdersLayoutContext(), Name, True)
            VelratoScreenLayoutService.SaveLayout(LinesLayoutContext(), Name, True)
            StatusLabel.Text = "أصبح القالب «" & Name & "» هو الافتراضي لهذه الشاشة."
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "OrderTracking.Detail", "", Nothing)
            StatusLabel.Text = "تعذر تعيين القالب الافتراضي. أعد المحاولة."
        End Try
    End Sub

    Private Sub DeleteTemplate()
        Dim Name As String = AskTemplateName("اسم القالب المطلوب حذفه", "قوالب العرض")
        If Name = String.Empty Then Exit Sub
        Try
            Dim Deleted As Boolean = VelratoScreenLayoutService.DeleteLayout(OrdersLayoutContext(), Name)
            ' Deletion runs for both views and counts as successful if either layout existed.
            ' Deleting the current template resets the current name to the fallback.
            Deleted = VelratoScreenLayoutService.DeleteLayout(LinesLayoutContext(), Name) OrElse Deleted
            If Deleted Then
                If String.Equals(Name, _currentTemplateName, StringComparison.Ordinal) Then
                    _currentTemplateName = "الإفتراضي"
                End If
                StatusLabel.Text = "تم حذف القالب «" & Name & "»."
            Else
                StatusLabel.Text = "لم يتم العثور على القالب «" & Name & "»."
            End If
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "OrderTracking.Detail", "", Nothing)
            StatusLabel.Text = "تعذر حذف القالب. أعد المحاولة."
        End Try
    End Sub

    Private Sub ResetTemplates()
        Try
            ' Both views go back to their original design, and the current name returns to the
            ' fallback.
            SilaScreenLayoutMenuHelper.ResetOriginalLayoutForView(Me, OrdersView)
            SilaScreenLayoutMenuHelper.ResetOriginalLayoutForView(Me, LinesView)
            _currentTemplateName = "الإفتراضي"
            StatusLabel.Text = "استعادت الشاشة تصميمها الأصلي."
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "OrderTracking.Detail", "", Nothing)
            StatusLabel.Text = "تعذر استعادة التصميم الأصلي. أعد المحاولة."
        End Try
    End Sub

    Private Shared Function AskTemplateName(ByVal prompt As String, ByVal title As String) As String
        Dim Answer As String = XtraInputBox.Show(prompt, title, "")
        ' A Nothing answer becomes an empty string, which callers treat as cancel. Other answers
        ' are trimmed.
        If Answer Is Nothing Then Return String.Empty
        Return Convert.ToString(Answer).Trim()
    End Function

    ''' <summary>
    ''' Looks up SVG markup stored as a form resource string and parses it from UTF-8 bytes.
    ''' </summary>
    Private Function MenuSvg(ByVal key As String) As SvgImage
        Dim Cached As SvgImage = Nothing
        If _menuSvgCache.TryGetValue(key, Cached) Then Return Cached
        Try
            Dim Manager As New ComponentResourceManager(GetType(FrmOrderTracking))
            Dim Markup As String = Manager.GetString(key)
            If Not String.IsNullOrWhiteSpace(Markup) Then
                Cached = SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(Markup)))
            End If
        Catch
        End Try
        ' Failed lookups are cached too, as Nothing, so a missing or unparsable resource is not
        ' read again for every menu build.
        _menuSvgCache(key) = Cached
        Return Cached
    End Function

End Class
