' Hosts a right-to-left DevExpress grid of manufacturing output rows, with a command strip docked
' on top and a status label docked at the bottom. Only the quantity column can be edited in place.
' Buttons, cell double-clicks, the Insert key, Enter on a quantity and the context menu all become
' ProductActionRequested events carrying an action name and row, and most of them pass the
' MutationAllowed callback first. The host answers a quantity request by calling
' CompleteQuantityConfirmation, which moves focus to the next row's quantity. ApplyPresentation
' rebuilds the DPI-scaled layout and the column visibility; it runs directly or through a one-tick
' timer, and it is skipped while a cached presentation key is unchanged.
Option Strict On
Option Explicit On
Option Infer On

Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Utils.Menu
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Container
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Public NotInheritable Class VelratoManufacturingProductsGridUi
    Inherits PanelControl

    Private ReadOnly _grid As New GridControl() With {.Name = "ManufacturingProductsGridControl", .Dock = DockStyle.Fill}
    Private ReadOnly _view As New GridView() With {.Name = "ManufacturingProductsGridView"}
    Private ReadOnly _rows As New BindingList(Of VelratoManufacturingProductUiRow)()
    Private ReadOnly _commands As New FlowLayoutPanel() With {.Name = "ManufacturingProductCommands", .Dock = DockStyle.Top, .Height = 38, .Padding = New Padding(3), .FlowDirection = FlowDirection.LeftToRight, .WrapContents = False, .AutoScroll = True}
    Private ReadOnly _mode As New VelratoManufacturingAllocationChoice()
    Private ReadOnly _status As New LabelControl() With {.Name = "ManufacturingProductsStatus", .AutoSizeMode = LabelAutoSizeMode.None, .Dock = DockStyle.Bottom, .Height = 22}
    ''' <summary>
    ''' A one-millisecond timer that merges bursts of resize, visibility and layout events into a
    ''' single ApplyPresentation on the next message-loop tick.
    ''' </summary>
    Private ReadOnly _fitTimer As New Timer() With {.Interval = 1}
    ''' <summary>
    ''' Column minimum widths at 96 DPI, keyed by field name; ApplyPresentation rescales them to the
    ''' current DPI on every pass.
    ''' </summary>
    Private ReadOnly _minimumWidths96 As New Dictionary(Of String, Integer)(StringComparer.Ordinal)
    ''' <summary>
    ''' Set while the code changes rows or the mode choice itself, so the mode handler does not
    ''' notify or re-check permission and ProductKeyDown ignores keys.
    ''' </summary>
    Private _binding As Boolean
    ''' <summary>
    ''' True while ApplyPresentation is running; QueueFit and ApplyPresentation ignore calls during
    ''' that time, so layout changes made by the pass do not schedule another pass.
    ''' </summary>
    Private _fitting As Boolean
    Private _keyBusy As Boolean
    Private _hasExpenses As Boolean
    Private _expiryEnabled As Boolean
    Private _canViewCosts As Boolean = True
    ''' <summary>
    ''' The active in-place editor, held from ShownEditor until HiddenEditor so its KeyDown handler
    ''' can be detached and its unsaved text read.
    ''' </summary>
    Private _editor As BaseEdit
    ''' <summary>
    ''' The height last reported through ReadableHeightChanged; the event fires only when a new
    ''' value differs from this one.
    ''' </summary>
    Private _readableHeight As Integer
    Private _notifyingHeight As Boolean
    ''' <summary>
    ''' Output line ID whose quantity was confirmed with Enter and is waiting for
    ''' CompleteQuantityConfirmation; 0 means nothing is waiting.
    ''' </summary>
    Private _quantityAdvancePendingLineID As Long
    ''' <summary>
    ''' True only while the Enter handler calls RequestAction, so only a quantity request made from
    ''' the keyboard records a pending advance.
    ''' </summary>
    Private _quantityAdvanceFromKey As Boolean
    ''' <summary>
    ''' Key of the last applied presentation; Nothing forces the next ApplyPresentation to run in
    ''' full.
    ''' </summary>
    Private _presentationKey As String
    ''' <summary>
    ''' Last accepted mode index, restored when a user change is not permitted.
    ''' </summary>
    Private _modeIndex As Integer

    ''' <summary>
    ''' When Nothing, every change is allowed; otherwise the callback is asked before each user
    ''' change.
    ''' </summary>
    Public Property MutationAllowed As Func(Of Boolean)
    Public Property MutationDeniedReason As Func(Of String)
    Public Event ProductActionRequested As EventHandler(Of VelratoManufacturingProductActionEventArgs)
    Public Property ConfigureItemMenu As Action(Of DXPopupMenu, VelratoManufacturingProductUiRow)
    Public Event AllocationModeChanged As EventHandler
    Public Event ReadableHeightChanged As EventHandler

    Public Sub New()
        BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        ' The whole panel is right-to-left, so the columns added below appear from right to left.
        RightToLeft = RightToLeft.Yes
        Font = New Font("Segoe UI", 9.0!)
        _grid.MainView = _view
        _grid.ViewCollection.Add(_view)
        _grid.DataSource = _rows
        _view.OptionsView.ShowGroupPanel = False
        _view.OptionsView.ShowFooter = True
        _view.FooterPanelHeight = 24
        _view.OptionsView.ShowAutoFilterRow = False
        ' Automatic column width is off; VelratoGridFillWidthHelper, called from
        ' ApplyPresentation, stretches the item name column instead.
        _view.OptionsView.ColumnAutoWidth = False
        _view.OptionsBehavior.AllowAddRows = DefaultBoolean.False
        _view.OptionsBehavior.AllowDeleteRows = DefaultBoolean.False
        _view.OptionsSelection.MultiSelect = False
        _view.OptionsBehavior.EditorShowMode = EditorShowMode.MouseDown
        _view.IndicatorWidth = 27
        _view.RowHeight = 26
        _view.ColumnPanelRowHeight = 24
        _view.Appearance.HeaderPanel.TextOptions.HAlignment = HorzAlignment.Center
        _view.Appearance.HeaderPanel.TextOptions.VAlignment = VertAlignment.Center
        _view.Appearance.Row.TextOptions.HAlignment = HorzAlignment.Center
        _view.Appearance.Row.TextOptions.VAlignment = VertAlignment.Center
        _view.Appearance.FooterPanel.TextOptions.HAlignment = HorzAlignment.Center
        _view.Appearance.FooterPanel.TextOptions.VAlignment = VertAlignment.Center
        _view.Appearance.HeaderPanel.Options.UseTextOptions = True
        _view.Appearance.Row.Options.UseTextOptions = True
        _view.Appearance.FooterPanel.Options.UseTextOptions = True
        AddColumn("ItemName", "المنتج", 200)
        ' Quantity is the only column created editable, and it is bound to the text form of the
        ' quantity so unparsed input can be kept.
        AddColumn("QuantityText", "الكمية", 87, "n3", True)
        AddColumn("UnitName", "الوحدة", 95)
        AddColumn("StoreName", "مخزن الناتج", 125)
        AddColumn("ExpiryText", "تاريخ الصلاحية", 110)
        AddColumn("EstimatedPriceText", "السعر التقديري للوحدة", 140)
        AddColumn("MaterialCost", "تكلفة الخامات", 115, "n3")
        ' The quoted percent sign is a literal, so the value is not multiplied by 100: 12.5 shows
        ' as "12.5%", with up to six decimals.
        AddColumn("OverheadPercent", "نسبة المصاريف %", 115, "0.######'%'")
        AddColumn("ExpenseAllocated", "المصاريف المحملة", 115, "n3")
        AddColumn("UnitCost", "تكلفة الوحدة الأساسية", 145, "n6")
        AddColumn("InventoryCostTotal", "إجمالي التكلفة", 120, "n3")
        AddColumn("RecipeState", "مصدر الخامات", 96)
        ' Footer sums are shown for the three money columns, formatted to three decimals.
        Dim summaryFields = New String() {"MaterialCost", "ExpenseAllocated", "InventoryCostTotal"}
        For Each fieldName In summaryFields
            _view.Columns(fieldName).SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Sum
            _view.Columns(fieldName).SummaryItem.DisplayFormat = "{0:n3}"
        Next

        _view.Columns("OverheadPercent").SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Sum
        _view.Columns("OverheadPercent").SummaryItem.DisplayFormat = "{0:n6}%"
        _view.Columns("ItemName").AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        AddCommand("Add")
        AddCommand("Delete")
        AddCommand("Reload")
        AddCommand("Contributions")
        AddCommand("Revision")
        AddCommand("ApproveEffect")
        AddCommand("CancelEffect")
        AddCostEffectCommand()
        ' The choice's starting width is stored as its base width, so ApplyPresentation scales it
        ' by DPI together with the buttons.
        _mode.Tag = _mode.Width
        _mode.SelectedIndex = 0
        _commands.Controls.Add(_mode)
        AddHandler _mode.SelectedIndexChanged,
            Sub()
                ' Only user-made changes on a visible, enabled choice notify the screen, and only
                ' after mutation is permitted.
                ' A change that is not permitted returns the choice to the last accepted index.
                If _binding OrElse Not _mode.Enabled OrElse Not _mode.Visible OrElse _mode.SelectedIndex < 0 Then
                    ' Changes made by the code still update the last accepted index, so a later
                    ' refused user change reverts to the value the code set.
                    _modeIndex = _mode.SelectedIndex
                ElseIf PermitMutation() Then
                    _modeIndex = _mode.SelectedIndex
                    ApplyPresentation()
                    RaiseEvent AllocationModeChanged(Me, EventArgs.Empty)
                Else
                    ' The revert runs under _binding, so the SelectedIndexChanged it raises takes
                    ' the first branch and does not prompt again.
                    _binding = True

                    Try
                        _mode.SelectedIndex = _modeIndex
                    Finally
                        _binding = False
                    End Try
                End If
            End Sub
        AddHandler _view.PopupMenuShowing,
            Sub(sender, e)
                ' The default menu items are cleared and the host fills the menu, but only when
                ' the click hit a data row and a ConfigureItemMenu callback is set.
                If e.HitInfo.InRow AndAlso ConfigureItemMenu IsNot Nothing Then
                    ' The clicked row becomes the focused row first, so the command buttons act on
                    ' the same row as the menu.
                    _view.FocusedRowHandle = e.HitInfo.RowHandle
                    Dim row = TryCast(_view.GetRow(e.HitInfo.RowHandle), VelratoManufacturingProductUiRow)
                    If row IsNot Nothing AndAlso e.Menu IsNot Nothing Then
                        e.Menu.Items.Clear()
                        ConfigureItemMenu.Invoke(e.Menu, row)
                    End If
                End If
            End Sub
        ' The three editor handlers together keep in-place editing limited to the quantity column
        ' and route its keys through ProductKeyDown.
        AddHandler _view.ShowingEditor, AddressOf ShowingProductEditor
        AddHandler _view.ShownEditor, AddressOf ProductEditorShown
        AddHandler _view.HiddenEditor, AddressOf ProductEditorHidden
        AddHandler _grid.MouseDoubleClick, AddressOf ProductDoubleClick
        AddHandler _grid.MouseUp,
            Sub(sender, e)
                If e.Button = MouseButtons.Left Then
                    SilaManufacturingInputSelection.CompleteFirstClick(TryCast(_view.ActiveEditor, TextEdit))
                End If
            End Sub
        ' The same key handler is also attached to each quantity editor when it opens, so Enter
        ' and Escape work whether the grid or the editor has focus.
        AddHandler _view.KeyDown, AddressOf ProductKeyDown
        ' Each of these events only starts the fit timer; the layout work happens later in
        ' FitTimerTick.
        AddHandler _grid.Resize, AddressOf QueueFit
        AddHandler _grid.VisibleChanged, AddressOf QueueFit
        AddHandler _grid.HandleCreated, AddressOf QueueFit
        AddHandler _view.Layout, AddressOf QueueFit
        AddHandler _fitTimer.Tick, AddressOf FitTimerTick
        ' A shared event of the layout service; Dispose removes this handler so the service does
        ' not keep a reference to a disposed panel.
        AddHandler VelratoScreenLayoutService.LayoutRestored, AddressOf LayoutRestored
        ' WinForms docks children in reverse order of addition, so the status label and command
        ' strip take their edges first and the grid fills the space left between them.
        Controls.Add(_grid)
        Controls.Add(_commands)
        Controls.Add(_status)
        ApplyPresentation()
    End Sub

    Public ReadOnly Property ProductsView As GridView
        Get
            Return _view
        End Get
    End Property

    ''' <summary>
    ''' Returns the panel height needed to show the given number of rows, at least one. At 96 DPI,
    ''' before the grid is measured, a row counts as 29 px and the grid frame as 76 px, so 3 rows
    ''' with a 28 px command strip and a hidden status give 28 + 0 + 76 + 3 × 29 = 191. At 144 DPI
    ''' the row estimate is ceil(43.5) = 44 px.
    ''' </summary>
    Public Function ReadableHeightForRows(rows As Integer) As Integer
        Dim dpi = If(DeviceDpiOf(Me) > 0, DeviceDpiOf(Me), 96)
        Dim rowHeight = Math.Max(_view.RowHeight, CInt(Math.Ceiling(29 * dpi / 96.0)))
        Dim gridChrome = CInt(Math.Ceiling(76 * dpi / 96.0))
        Dim viewInfo = TryCast(_view.GetViewInfo(), GridViewInfo)

        If viewInfo IsNot Nothing AndAlso viewInfo.ViewRects IsNot Nothing Then
            ' The measured row heights and frame are used only when the view info was computed for
            ' the current client size and the header row has been laid out; otherwise the
            ' estimates stay.
            If viewInfo.Bounds.Size = _grid.ClientSize AndAlso viewInfo.ViewRects.ColumnPanel.Height > 0 Then
                For Each rowInfo As GridRowInfo In viewInfo.RowsInfo
                    rowHeight = Math.Max(rowHeight, rowInfo.Bounds.Height)
                Next

                ' The frame is the client height minus the row area, which covers the header,
                ' footer and borders; it is kept at zero or above.
                gridChrome = Math.Max(0, _grid.ClientSize.Height - Math.Max(0, viewInfo.ViewRects.Rows.Height))
            End If
        End If

        Return _commands.Height + If(_status.Visible, _status.Height, 0) + gridChrome + rowHeight * Math.Max(1, rows)
    End Function

    Public ReadOnly Property ProductsGridContainsFocus As Boolean
        Get
            Return _grid.ContainsFocus
        End Get
    End Property

    Public Sub RequestAddProduct()
        RequestAction("Add", Nothing)
    End Sub

    ''' <summary>
    ''' Returns True only when a quantity editor is open on a data row; in that case the typed text
    ''' is dropped and the stored quantity is shown again.
    ''' </summary>
    Public Function CancelQuantityInput() As Boolean
        If _view.ActiveEditor Is Nothing OrElse
           _view.FocusedColumn Is Nothing OrElse
           _view.FocusedColumn.FieldName <> "QuantityText" Then
            Return False
        End If

        Dim row = TryCast(_view.GetFocusedRow(), VelratoManufacturingProductUiRow)

        If row Is Nothing Then
            Return False
        End If

        CancelPendingQuantity(row)
        Return True
    End Function

    ''' <summary>
    ''' 0 when no data row is focused.
    ''' </summary>
    Public ReadOnly Property CurrentOutputLineID As Long
        Get
            Dim row = TryCast(_view.GetFocusedRow(), VelratoManufacturingProductUiRow)

            If row IsNot Nothing Then
                Return row.OutputLineID
            End If

            Return 0
        End Get
    End Property

    Public ReadOnly Property HasProducts As Boolean
        Get
            ' Rows whose item ID is zero or less do not count as products.
            Return _rows.Any(Function(row) row.Output.ItemID > 0)
        End Get
    End Property

    ''' <summary>
    ''' True when the open quantity editor holds text that does not parse, or a value that differs
    ''' from the stored quantity after both are rounded to three decimals. For example, a stored
    ''' 2.0004 and a typed "2" both round to 2.000, so the editor alone does not count as pending.
    ''' Otherwise the result depends on the rows' own pending flags.
    ''' </summary>
    Public ReadOnly Property HasPendingQuantity As Boolean
        Get
            If _editor IsNot Nothing AndAlso
               _view.FocusedColumn IsNot Nothing AndAlso
               _view.FocusedColumn.FieldName = "QuantityText" Then
                Dim row = TryCast(_view.GetFocusedRow(), VelratoManufacturingProductUiRow)
                Dim value As Decimal
                Dim errorMessage As String = Nothing

                If row IsNot Nothing AndAlso
                   (Not SilaDecimalExpression.TryCalculate(_editor.Text, value, errorMessage) OrElse
                    (Decimal.Round(value, 3, MidpointRounding.AwayFromZero) <>
                     Decimal.Round(row.Output.Quantity, 3, MidpointRounding.AwayFromZero))) Then
                    Return True
                End If
            End If

            Return _rows.Any(Function(row) row.QuantityPending)
        End Get
    End Property

    ''' <summary>
    ''' The editor text is copied into the focused row and the editor is closed before the search,
    ''' so the row being edited is included in it.
    ''' </summary>
    Public Function TakePendingQuantityRow() As VelratoManufacturingProductUiRow
        If _editor IsNot Nothing AndAlso
           _view.FocusedColumn IsNot Nothing AndAlso
           _view.FocusedColumn.FieldName = "QuantityText" Then
            Dim row = TryCast(_view.GetFocusedRow(), VelratoManufacturingProductUiRow)

            If row IsNot Nothing Then
                row.QuantityText = _editor.Text
            End If

            _view.CloseEditor()
        End If

        Return _rows.FirstOrDefault(Function(row) row.QuantityPending)
    End Function

    ''' <summary>
    ''' Only the stored value is rounded, so the caller must pass a quantity that already has three
    ''' decimals: a stored 1.2345 rounds away from zero to 1.235 and matches 1.235, but not 1.2345.
    ''' </summary>
    Public Function HasOutputQuantity(outputLineID As Long, quantity As Decimal) As Boolean
        Return _rows.Any(Function(row) row.OutputLineID = outputLineID AndAlso Decimal.Round(row.Output.Quantity, 3, MidpointRounding.AwayFromZero) = quantity)
    End Function

    Public Property AllocationMode As SilaInvoiceExpenseAllocationMode
        Get
            ' Index 3 is the relative mode and reads back as ByValue; any other index is cast
            ' straight to the enum, with -1 treated as 0.
            Return If(RelativeValue, SilaInvoiceExpenseAllocationMode.ByValue, CType(Math.Max(0, _mode.SelectedIndex), SilaInvoiceExpenseAllocationMode))
        End Get
        Set(value As SilaInvoiceExpenseAllocationMode)
            ' The setter neither raises AllocationModeChanged nor calls ApplyPresentation;
            ' SetAllocation does the latter.
            _binding = True

            Try
                _mode.SelectedIndex = CInt(value)
            Finally
                _binding = False
            End Try
        End Set
    End Property

    Public ReadOnly Property RelativeValue As Boolean
        Get
            ' The relative option is the choice item at index 3.
            Return _mode.SelectedIndex = 3
        End Get
    End Property

    ''' <summary>
    ''' When relative is True, the mode argument is ignored and the enum's Relative value is used as
    ''' the choice index; RelativeValue reads index 3 as relative.
    ''' </summary>
    Public Sub SetAllocation(mode As SilaInvoiceExpenseAllocationMode, relative As Boolean)
        _binding = True

        Try
            _mode.SelectedIndex = CInt(If(relative, SilaInvoiceExpenseAllocationMode.Relative, mode))
        Finally
            _binding = False
        End Try

        ApplyPresentation()
    End Sub

    ''' <summary>
    ''' The text is always set and copied to the grid's accessible description, but the label is
    ''' shown only for a failure or a notice. Passing failure as False also turns off the custom
    ''' fore color, so an earlier red message does not tint later text.
    ''' </summary>
    Public Sub SetStatus(text As String, Optional failure As Boolean = False, Optional notice As Boolean = False)
        _status.Text = text
        _grid.AccessibleDescription = text
        _status.Visible = If(failure, True, notice)
        _status.Appearance.Options.UseForeColor = failure

        If failure Then
            _status.Appearance.ForeColor = Color.Firebrick
        End If
    End Sub

    Public Function GetOutputs() As List(Of SilaManufacturingBatchOutput)
        ' Returns Copy() of every row's output, in the order shown.
        Return _rows.Select(Function(row) row.Output.Copy()).ToList()
    End Function

    Public ReadOnly Property RelativePricesComplete As Boolean
        Get
            Return SilaManufacturingBatchService.JointPricesComplete(_rows.Select(Function(row) row.Output))
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds every row from the outputs, sorted by SortOrder and then by OutputLineID. A unit or
    ''' store with no entry in its dictionary shows its numeric ID, and the quantity text uses three
    ''' decimals in the current culture. Focus returns to the same output line when that line is
    ''' still present. The data update brackets repaint the grid only once.
    ''' </summary>
    Public Sub BindOutputs(outputs As IEnumerable(Of SilaManufacturingBatchOutput), units As IDictionary(Of Long, String), stores As IDictionary(Of Long, String))
        Dim focusedLineID = CurrentOutputLineID
        _binding = True
        _view.CloseEditor()
        _view.BeginDataUpdate()

        Dim selectedRow As Integer

        Try
            _rows.Clear()

            If outputs IsNot Nothing Then
                For Each firstOutput In outputs.OrderBy(Function(line) line.SortOrder).ThenBy(Function(line) line.OutputLineID)
                    _rows.Add(
                        New VelratoManufacturingProductUiRow() With {
                            .Output = firstOutput.Copy(),
                            .UnitName = If(units IsNot Nothing AndAlso units.ContainsKey(firstOutput.UnitID), units(firstOutput.UnitID), firstOutput.UnitID.ToString(Globalization.CultureInfo.InvariantCulture)),
                            .StoreName = If(stores IsNot Nothing AndAlso stores.ContainsKey(firstOutput.StoreID), stores(firstOutput.StoreID), firstOutput.StoreID.ToString(Globalization.CultureInfo.InvariantCulture)),
                            .QuantityText = firstOutput.Quantity.ToString("0.000", Globalization.CultureInfo.CurrentCulture)
                        })
                Next
            End If

            ' FindIndex gives -1 when the previously focused line is gone, and focus is then left
            ' where the rebuild put it.
            selectedRow = _rows.ToList().FindIndex(Function(row) row.OutputLineID = focusedLineID)

            If selectedRow >= 0 Then
                _view.FocusedRowHandle = _view.GetRowHandle(selectedRow)
            End If
        Finally
            _view.EndDataUpdate()
            _binding = False
        End Try

        ApplyPresentation()
    End Sub

    ''' <summary>
    ''' Resets the mode to index 0 without raising AllocationModeChanged and clears any pending
    ''' quantity advance; it does not call ApplyPresentation.
    ''' </summary>
    Public Sub ClearDisplay()
        _binding = True

        Try
            _view.CloseEditor()
            _rows.Clear()
            _mode.SelectedIndex = 0
            _status.Text = ""
            _quantityAdvancePendingLineID = 0
        Finally
            _binding = False
        End Try
    End Sub

    Public Sub RefreshCostValues(outputs As IEnumerable(Of SilaManufacturingBatchOutput))
        ' ToDictionary throws when two outputs share an OutputLineID. Rows that have no matching
        ' output keep their current cost values.
        Dim byID = outputs.ToDictionary(Function(line) line.OutputLineID)

        For Each row In _rows
            Dim source As SilaManufacturingBatchOutput = Nothing

            If byID.TryGetValue(row.OutputLineID, source) Then
                row.Output.DirectMaterialCost = source.DirectMaterialCost
                row.Output.SharedMaterialCost = source.SharedMaterialCost
                row.Output.OverheadPercent = source.OverheadPercent
                row.Output.ExpenseAllocated = source.ExpenseAllocated
                row.Output.UnitCost = source.UnitCost
                row.Output.InventoryCostTotal = source.InventoryCostTotal
            End If
        Next

        ' The values were written onto the rows' Output objects, so ResetBindings makes the grid
        ' read every row again.
        _rows.ResetBindings()
    End Sub

    ''' <summary>
    ''' Clears manual overhead amounts and allocated expenses on all rows, and also the overhead
    ''' percent unless clearPercent is False. AndAlso binds tighter than OrElse, so a nonzero
    ''' percent counts as a change only when it is being cleared. The grid is refreshed only if some
    ''' value actually changed.
    ''' </summary>
    Public Sub ClearSharedAllocationInputs(Optional clearPercent As Boolean = True)
        Dim changed As Boolean

        For Each row In _rows
            If row.Output.ManualOverheadAmount IsNot Nothing OrElse
               row.Output.ExpenseAllocated <> 0D OrElse
               clearPercent AndAlso row.Output.OverheadPercent <> 0D Then
                changed = True
            End If

            row.Output.ManualOverheadAmount = Nothing
            row.Output.ExpenseAllocated = 0D

            If clearPercent Then
                row.Output.OverheadPercent = 0D
            End If
        Next

        If changed Then
            _rows.ResetBindings()
        End If
    End Sub

    ''' <summary>
    ''' Clears any pending advance, closes the editor and replaces the typed text with the stored
    ''' quantity, so the row no longer shows the unsaved input.
    ''' </summary>
    Public Sub CancelPendingQuantity(row As VelratoManufacturingProductUiRow)
        If row Is Nothing Then
            Return
        End If

        _quantityAdvancePendingLineID = 0
        _view.CloseEditor()
        row.QuantityText = row.Output.Quantity.ToString("0.000", Globalization.CultureInfo.CurrentCulture)
        _rows.ResetBindings()
    End Sub

    ''' <summary>
    ''' Acts only for the line recorded by the Enter path. The pending ID is cleared before anything
    ''' else, so a second call for the same line does nothing.
    ''' </summary>
    Public Sub CompleteQuantityConfirmation(outputLineID As Long, Optional confirmedUnchanged As Boolean = False)
        If outputLineID <= 0 OrElse _quantityAdvancePendingLineID <> outputLineID Then
            Return
        End If

        _quantityAdvancePendingLineID = 0

        If IsDisposed OrElse Disposing OrElse Not IsHandleCreated Then
            Return
        End If

        Dim sourceHandle = ResolveQuantityRowHandle(outputLineID)

        If sourceHandle < 0 Then
            Return
        End If

        ' When the host reports the quantity as unchanged, text that differs from the stored
        ' value, such as "2" against "2.000", is reset to the stored form.
        If confirmedUnchanged Then
            Dim confirmedRow = TryCast(_view.GetRow(sourceHandle), VelratoManufacturingProductUiRow)

            If confirmedRow IsNot Nothing Then
                Dim original = confirmedRow.Output.Quantity.ToString("0.000", Globalization.CultureInfo.CurrentCulture)

                If Not String.Equals(confirmedRow.QuantityText, original, StringComparison.Ordinal) Then
                    _view.CloseEditor()
                    confirmedRow.QuantityText = original
                    _rows.ResetBindings()
                End If
            End If
        End If

        ' Focus moves to the next visible data row, skipping group rows. With three rows,
        ' confirming visible index 1 moves focus to index 2, while confirming index 2 leaves it on
        ' the same row because no later row exists.
        Dim nextHandle = sourceHandle
        Dim sourceVisibleIndex = _view.GetVisibleIndex(sourceHandle)

        If sourceVisibleIndex >= 0 Then
            For visibleIndex = sourceVisibleIndex + 1 To _view.RowCount - 1
                Dim candidateHandle = _view.GetVisibleRowHandle(visibleIndex)

                If Not _view.IsGroupRow(candidateHandle) AndAlso
                   _view.IsValidRowHandle(candidateHandle) AndAlso
                   TypeOf _view.GetRow(candidateHandle) Is VelratoManufacturingProductUiRow Then
                    nextHandle = candidateHandle
                    Exit For
                End If
            Next
        End If

        _view.FocusedColumn = _view.Columns("QuantityText")
        _view.FocusedRowHandle = nextHandle
        FocusQuantityInput()
    End Sub

    ''' <summary>
    ''' Puts the quantity editor back on the given line without moving to another row; it does
    ''' nothing for an ID of 0 or less, an unknown line or a disposed control.
    ''' </summary>
    Public Sub RestoreQuantityInputFocus(outputLineID As Long)
        If outputLineID <= 0 OrElse IsDisposed OrElse Disposing OrElse Not IsHandleCreated Then
            Return
        End If

        Dim rowHandle = ResolveQuantityRowHandle(outputLineID)

        If rowHandle < 0 Then
            Return
        End If

        _view.FocusedColumn = _view.Columns("QuantityText")
        _view.FocusedRowHandle = rowHandle
        FocusQuantityInput()
    End Sub

    ''' <summary>
    ''' Maps the list index of the line to its grid row handle; -1 means that no row has this ID.
    ''' </summary>
    Private Function ResolveQuantityRowHandle(outputLineID As Long) As Integer
        For index = 0 To _rows.Count - 1
            If _rows(index).OutputLineID = outputLineID Then
                Return _view.GetRowHandle(index)
            End If
        Next

        Return -1
    End Function

    Private Sub FocusQuantityInput()
        Dim column = _view.Columns("QuantityText")

        ' Opens nothing when the quantity column or the whole view is not editable, for example
        ' after SetEditable(False).
        If column Is Nothing OrElse Not column.OptionsColumn.AllowEdit OrElse Not _view.OptionsBehavior.Editable Then
            Return
        End If

        _view.ShowEditor()

        Dim editor = TryCast(_view.ActiveEditor, TextEdit)

        If editor Is Nothing Then
            Return
        End If

        ' The initial text is selected so that typing replaces the shown quantity.
        SilaManufacturingInputSelection.SelectInitialText(editor)
    End Sub

    ''' <summary>
    ''' The revision, effect and cost-effect buttons are left out because SetRevisionState and
    ''' SetEffectState control them. Every other control in the strip, the allocation choice
    ''' included, follows the editable flag, as does in-place editing.
    ''' </summary>
    Public Sub SetEditable(editable As Boolean)
        For Each commandControl In _commands.Controls.Cast(Of Control)()

            If commandControl.Name <> "ManufacturingProductRevision" AndAlso
               commandControl.Name <> "ManufacturingProductApproveEffect" AndAlso
               commandControl.Name <> "ManufacturingProductCancelEffect" AndAlso
               commandControl.Name <> "ManufacturingProductCostEffect" Then
                commandControl.Enabled = editable
            End If
        Next

        _view.OptionsBehavior.Editable = editable
    End Sub

    Public Sub SetRevisionState(visible As Boolean, enabled As Boolean, reopen As Boolean)
        Dim button = TryCast(_commands.Controls("ManufacturingProductRevision"), VelratoManufacturingProductCommand)

        If button IsNot Nothing Then
            button.Visible = visible
            button.Enabled = enabled
            ' The caption switches between reopening and starting a revision, and the accessible
            ' name follows it.
            button.Text = If(reopen, "فتح المراجعة", "مراجعة جديدة")
            button.AccessibleName = button.Text
        End If
    End Sub

    ''' <summary>
    ''' Approve is shown while the effect is not active and Cancel while it is, both only when
    ''' visible is True; enabled applies to both buttons.
    ''' </summary>
    Public Sub SetEffectState(visible As Boolean, enabled As Boolean, active As Boolean)
        For Each actionName In New String() {"ApproveEffect", "CancelEffect"}
            Dim commandControl = _commands.Controls("ManufacturingProduct" & actionName)
            If commandControl Is Nothing Then
                Continue For
            End If
            commandControl.Visible = visible AndAlso If(actionName = "CancelEffect", active, Not active)
            commandControl.Enabled = enabled
        Next
    End Sub

    Public Sub SetOptionalColumns(hasExpenses As Boolean, expiryEnabled As Boolean)
        _hasExpenses = hasExpenses
        _expiryEnabled = expiryEnabled
        ' The overhead percent column appears only in ByPercentage mode, and only when costs may
        ' be viewed and there are expenses.
        _view.Columns("OverheadPercent").Visible = _canViewCosts AndAlso hasExpenses AndAlso AllocationMode = SilaInvoiceExpenseAllocationMode.ByPercentage
        _view.Columns("ExpenseAllocated").Visible = _canViewCosts AndAlso hasExpenses
        _view.Columns("ExpiryText").Visible = expiryEnabled
        ' The flags are part of the presentation key, so the queued pass notices the change and
        ' reapplies the layout.
        QueueFit(Me, EventArgs.Empty)
    End Sub

    Public Sub SetCostVisibility(allowed As Boolean)
        _canViewCosts = allowed
        ApplyPresentation()
    End Sub

    ''' <summary>
    ''' Scales the fixed sizes by DPI, for example 144 DPI gives 39 px rows, 36 px header and
    ''' footer, 42 px buttons and an inset of Round(4.5) = 4 because Math.Round rounds halves to
    ''' even. It then sets column editability and visibility from the cost, expense, expiry and mode
    ''' state. The pass is skipped during a running pass and whenever nothing in the presentation
    ''' key has changed.
    ''' </summary>
    Public Sub ApplyPresentation()
        If _fitting OrElse IsDisposed Then
            Return
        End If

        If _presentationKey IsNot Nothing AndAlso String.Equals(_presentationKey, PresentationKey(), StringComparison.Ordinal) Then
            Return
        End If

        _fitting = True

        Try
            Dim dpi = If(DeviceDpiOf(Me) > 0, DeviceDpiOf(Me), 96)
            _view.RowHeight = CInt(Math.Round(26 * dpi / 96.0))
            _view.ColumnPanelRowHeight = CInt(Math.Round(24 * dpi / 96.0))
            _view.FooterPanelHeight = CInt(Math.Round(24 * dpi / 96.0))
            Dim commandHeight = CInt(Math.Round(28 * dpi / 96.0))
            Dim commandInset = Math.Max(2, CInt(Math.Round(3 * dpi / 96.0)))
            _commands.Padding = New Padding(commandInset, 0, commandInset, 0)
            Dim commandWidth = commandInset * 2

            For Each button In _commands.Controls.Cast(Of Control)()
                button.Height = commandHeight
                button.Margin = New Padding(commandInset, 0, commandInset, 0)

                ' Controls whose Tag holds an integer base width, which covers the buttons and the
                ' mode choice, are resized from that 96-DPI width.
                If TypeOf button.Tag Is Integer Then
                    button.Width = CInt(CInt(button.Tag) * dpi / 96.0)
                End If

                commandWidth += button.Width + button.Margin.Horizontal
            Next

            ' When the buttons are wider than the strip, AutoScroll shows a horizontal scroll bar,
            ' and its height is added so the bar does not cover the buttons.
            _commands.Height = commandHeight + If(commandWidth > _commands.ClientSize.Width,
                                                  SystemInformation.HorizontalScrollBarHeight,
                                                  0)
            _status.Height = CInt(Math.Round(22 * dpi / 96.0))

            For Each column As GridColumn In _view.Columns

                If _minimumWidths96.ContainsKey(column.FieldName) Then
                    column.MinWidth = CInt(Math.Round(_minimumWidths96(column.FieldName) * dpi / 96.0))
                End If

                ' Only the quantity column is made editable and focusable again on each pass,
                ' which overrides any other settings a restored layout may have brought back.
                column.OptionsColumn.AllowEdit = column.FieldName = "QuantityText"
                column.OptionsColumn.ReadOnly = column.FieldName <> "QuantityText"
                column.OptionsColumn.AllowFocus = column.FieldName = "QuantityText"
            Next

            ' When costs may not be viewed, the cost columns are hidden and the user also cannot
            ' show them again from the column chooser.
            For Each fieldName In {"MaterialCost", "OverheadPercent", "ExpenseAllocated", "UnitCost", "InventoryCostTotal"}
                Dim column = _view.Columns(fieldName)
                column.OptionsColumn.ShowInCustomizationForm = _canViewCosts
                column.OptionsColumn.AllowShowHide = _canViewCosts
                column.Visible = _canViewCosts AndAlso
                                 (If(fieldName = "OverheadPercent",
                                     _hasExpenses AndAlso AllocationMode = SilaInvoiceExpenseAllocationMode.ByPercentage,
                                     If(fieldName = "ExpenseAllocated", _hasExpenses, True)))
            Next

            _mode.Visible = _canViewCosts
            Dim priceColumn = _view.Columns("EstimatedPriceText")
            ' The estimated price column appears only in relative mode, where the Contributions
            ' button is hidden instead.
            priceColumn.Visible = _canViewCosts AndAlso RelativeValue
            priceColumn.OptionsColumn.ShowInCustomizationForm = _canViewCosts AndAlso RelativeValue
            priceColumn.OptionsColumn.AllowShowHide = _canViewCosts AndAlso RelativeValue

            Dim contributions = _commands.Controls("ManufacturingProductContributions")

            If contributions IsNot Nothing Then
                contributions.Visible = Not RelativeValue
            End If

            ' The display formats are set again because a restored layout may have replaced them.
            _view.Columns("QuantityText").DisplayFormat.FormatString = "n3"
            _view.Columns("UnitCost").DisplayFormat.FormatString = "n6"
            _view.Columns("OverheadPercent").DisplayFormat.FormatString = "0.######'%'"

            VelratoGridFillWidthHelper.Apply(_view, _view.Columns("ItemName"), True)
        Finally
            _fitting = False
        End Try

        ' The key is stored after the pass, so it also covers column widths and sizes that the
        ' pass itself changed.
        _presentationKey = PresentationKey()

        Dim readableHeight = ReadableHeightForRows(1)

        ' ReadableHeightChanged is raised only when the height changes, and not again while a
        ' handler of this event runs.
        If Not _notifyingHeight AndAlso readableHeight <> _readableHeight Then
            _readableHeight = readableHeight
            _notifyingHeight = True

            Try
                RaiseEvent ReadableHeightChanged(Me, EventArgs.Empty)
            Finally
                _notifyingHeight = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Builds a string from every input that affects the layout: DPI, the cost, expense and expiry
    ''' flags, mode index, row count, client sizes, status visibility, whether the view has been
    ''' measured, and each column's width, with -1 for a hidden column.
    ''' </summary>
    Private Function PresentationKey() As String
        Dim result = New System.Text.StringBuilder(160)

        result.Append(If(DeviceDpiOf(Me) > 0, DeviceDpiOf(Me), 96)).Append("|").Append(_canViewCosts).Append("|").Append(_hasExpenses).Append("|").Append(_expiryEnabled)

        result.Append("|").Append(_mode.SelectedIndex).Append("|").Append(_rows.Count).Append("|").Append(_grid.ClientSize.Width).Append("x").Append(_grid.ClientSize.Height)

        result.Append("|").Append(_commands.ClientSize.Width).Append("|").Append(_status.Visible)

        Dim viewInfo = TryCast(_view.GetViewInfo(), GridViewInfo)

        result.Append("|").Append(viewInfo IsNot Nothing AndAlso viewInfo.ViewRects IsNot Nothing AndAlso
                                   viewInfo.Bounds.Size = _grid.ClientSize AndAlso viewInfo.ViewRects.ColumnPanel.Height > 0)

        For Each visibleColumn As GridColumn In _view.Columns

            result.Append("|").Append(If(visibleColumn.Visible, visibleColumn.Width, -1))
        Next

        Return result.ToString()
    End Function

    ''' <summary>
    ''' The given width serves as both the starting width and the minimum, and is recorded at 96 DPI
    ''' so ApplyPresentation can rescale the minimum.
    ''' </summary>
    Private Sub AddColumn(field As String, caption As String, width As Integer, Optional format As String = Nothing, Optional editable As Boolean = False)
        Dim column = _view.Columns.AddVisible(field, caption)
        SilaGridAlignment.CenterColumn(column)
        column.Width = width
        column.MinWidth = width
        _minimumWidths96(field) = width
        column.OptionsColumn.AllowEdit = editable
        column.OptionsColumn.ReadOnly = Not editable
        column.OptionsColumn.AllowFocus = editable

        If format IsNot Nothing Then
            column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            column.DisplayFormat.FormatString = format
        End If

        ' The quantity column gets its own text editor, so the active editor can be used as a
        ' TextEdit for text selection.
        If field = "QuantityText" Then
            Dim editor As New RepositoryItemTextEdit() With {.Name = "ManufacturingQuantityEditor"}
            _grid.RepositoryItems.Add(editor)
            column.ColumnEdit = editor
        End If
    End Sub

    ''' <summary>
    ''' The button's starting width is stored in Tag for DPI scaling, and a click passes the focused
    ''' row, or Nothing when none is focused. The revision and effect buttons start hidden and
    ''' disabled until SetRevisionState or SetEffectState shows them.
    ''' </summary>
    Private Sub AddCommand(actionName As String)
        Dim button As New VelratoManufacturingProductCommand(actionName)
        button.Tag = button.Width
        AddHandler button.Click, Sub(sender, e) RequestAction(actionName, TryCast(_view.GetFocusedRow(), VelratoManufacturingProductUiRow))

        If actionName = "Revision" OrElse actionName = "ApproveEffect" OrElse actionName = "CancelEffect" Then
            button.Visible = False
            button.Enabled = False
        End If

        _commands.Controls.Add(button)
    End Sub

    ''' <summary>
    ''' The button is created with the Contributions action and then renamed, so SetEditable and the
    ''' lookups by name treat it as the cost-effect button. Its click raises CostEffect with no row.
    ''' </summary>
    Private Sub AddCostEffectCommand()
        Dim icons As New System.ComponentModel.ComponentResourceManager(GetType(VelratoManufacturingVisuals))
        Dim button As New VelratoManufacturingProductCommand("Contributions")
        button.Name = "ManufacturingProductCostEffect"
        button.Text = "أثر التكلفة"
        button.AccessibleName = button.Text
        button.ToolTip = "معاينة أثر التصنيع على تكلفة الحركات اللاحقة"
        button.Width = 112
        button.ImageOptions.SvgImage = CType(icons.GetObject("allocationValue"), DevExpress.Utils.Svg.SvgImage)
        button.Tag = button.Width
        AddHandler button.Click, Sub() RequestAction("CostEffect", Nothing)
        _commands.Controls.Add(button)
    End Sub

    ''' <summary>
    ''' With no MutationAllowed callback every change is allowed. A refusal shows the host's reason,
    ''' or the built-in text when no reason callback is set.
    ''' </summary>
    Private Function PermitMutation() As Boolean
        If MutationAllowed Is Nothing OrElse MutationAllowed.Invoke() Then
            Return True
        End If

        Dim message = If(MutationDeniedReason Is Nothing, "لا يمكن تعديل هذه المذكرة حاليًا.", MutationDeniedReason.Invoke())
        XtraMessageBox.Show(FindForm(), message, "منتجات التصنيع", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return False
    End Function

    Private Sub RequestAction(actionName As String, row As VelratoManufacturingProductUiRow)
        ' The keyboard flag is read and cleared first, so only the request made directly from
        ' Enter can record a pending advance.
        Dim advanceQuantity = _quantityAdvanceFromKey
        _quantityAdvanceFromKey = False

        ' Cost effect needs neither a row nor mutation permission.
        If actionName = "CostEffect" Then
            RaiseEvent ProductActionRequested(Me, New VelratoManufacturingProductActionEventArgs(actionName, Nothing))
            Return
        End If

        ' Revision and effect requests are raised only while their button is visible and enabled,
        ' and they skip the mutation check.
        If actionName = "Revision" OrElse actionName = "ApproveEffect" OrElse actionName = "CancelEffect" Then
            Dim lifecycleCommand = _commands.Controls("ManufacturingProduct" & actionName)

            If lifecycleCommand IsNot Nothing AndAlso lifecycleCommand.Visible AndAlso lifecycleCommand.Enabled Then
                RaiseEvent ProductActionRequested(Me, New VelratoManufacturingProductActionEventArgs(actionName, Nothing))
            End If

            Return
        End If

        If Not PermitMutation() Then
            Return
        End If

        ' Every action except Add needs a row.
        If actionName <> "Add" AndAlso row Is Nothing Then
            Return
        End If

        If advanceQuantity AndAlso actionName = "Quantity" AndAlso row IsNot Nothing Then
            _quantityAdvancePendingLineID = row.OutputLineID
        End If

        RaiseEvent ProductActionRequested(Me, New VelratoManufacturingProductActionEventArgs(actionName, row))
    End Sub

    ''' <summary>
    ''' A double-click on a cell asks the host to edit that cell's value through a named action.
    ''' Quantity, raw cost and recipe-state cells have no action here.
    ''' </summary>
    Private Sub ProductDoubleClick(sender As Object, e As MouseEventArgs)
        If e.Button <> MouseButtons.Left Then
            Return
        End If

        Dim hit = _view.CalcHitInfo(e.Location)

        If Not hit.InRowCell OrElse hit.Column Is Nothing Then
            Return
        End If

        Dim row = TryCast(_view.GetRow(hit.RowHandle), VelratoManufacturingProductUiRow)

        If row Is Nothing Then
            Return
        End If

        Select Case hit.Column.FieldName
            Case "ItemName"
                RequestAction("Replace", row)
            Case "UnitName"
                RequestAction("Unit", row)
            Case "StoreName"
                RequestAction("Store", row)
            Case "ExpiryText"
                RequestAction("Expiry", row)
            Case "EstimatedPriceText"
                RequestAction("Price", row)
            Case "OverheadPercent"
                RequestAction("Percent", row)
            Case "ExpenseAllocated"
                RequestAction("Amount", row)
        End Select
    End Sub

    Private Sub ShowingProductEditor(sender As Object, e As CancelEventArgs)
        ' The editor opens only on the quantity column and only when mutation is allowed. This
        ' check shows no message, unlike PermitMutation.
        e.Cancel = _view.FocusedColumn Is Nothing OrElse _view.FocusedColumn.FieldName <> "QuantityText" OrElse (MutationAllowed IsNot Nothing AndAlso Not MutationAllowed.Invoke())
    End Sub

    Private Sub ProductEditorShown(sender As Object, e As EventArgs)
        _editor = _view.ActiveEditor

        If _editor IsNot Nothing Then
            ' The editor's key events are sent to the same handler as the view's, so Enter and
            ' Escape typed in the editor are handled.
            AddHandler _editor.KeyDown, AddressOf ProductKeyDown
            _editor.Focus()
            SilaManufacturingInputSelection.SelectInitialText(TryCast(_editor, TextEdit))
        End If
    End Sub

    Private Sub ProductEditorHidden(sender As Object, e As EventArgs)
        If _editor IsNot Nothing Then
            ' The handler is detached so a reused editor instance does not call ProductKeyDown
            ' twice.
            RemoveHandler _editor.KeyDown, AddressOf ProductKeyDown
        End If

        _editor = Nothing
    End Sub

    Private Sub ProductKeyDown(sender As Object, e As KeyEventArgs)
        ' Keys are ignored during a programmatic update and while an Enter is being processed,
        ' which keeps a key seen by both the editor and the view from being handled twice.
        If _keyBusy OrElse _binding Then
            Return
        End If

        ' Insert requests a new product from any column.
        If e.KeyCode = Keys.Insert Then
            e.Handled = True
            e.SuppressKeyPress = True
            RequestAction("Add", Nothing)
            Return
        End If

        If _view.FocusedColumn Is Nothing OrElse _view.FocusedColumn.FieldName <> "QuantityText" Then
            Return
        End If

        Dim row = TryCast(_view.GetFocusedRow(), VelratoManufacturingProductUiRow)

        If row Is Nothing Then
            Return
        End If

        If e.KeyCode = Keys.Escape Then
            e.Handled = True
            e.SuppressKeyPress = True
            _quantityAdvancePendingLineID = 0
            CancelPendingQuantity(row)
        ElseIf e.KeyCode = Keys.Enter Then
            e.Handled = True
            e.SuppressKeyPress = True
            _keyBusy = True

            Try

                If _editor IsNot Nothing Then
                    row.QuantityText = _editor.Text
                End If

                _view.CloseEditor()
                _quantityAdvanceFromKey = True
                RequestAction("Quantity", row)
            Finally
                _quantityAdvanceFromKey = False
                _keyBusy = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The timer is started only outside a running pass and before disposal; the resulting tick
    ''' runs ApplyPresentation once.
    ''' </summary>
    Private Sub QueueFit(sender As Object, e As EventArgs)
        If Not _fitting AndAlso Not IsDisposed Then
            _fitTimer.Start()
        End If
    End Sub

    Private Sub FitTimerTick(sender As Object, e As EventArgs)
        ' The timer is stopped first, so each queued fit runs only once.
        _fitTimer.Stop()
        ApplyPresentation()
    End Sub

    Private Sub LayoutRestored(view As Object)
        ' The cached key is cleared so the restored layout is reworked even when every keyed value
        ' matches the last pass.
        If Object.ReferenceEquals(view, _view) Then
            _presentationKey = Nothing
            ApplyPresentation()
        End If
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            ' Removes the shared event handler and disposes the timer, so neither keeps this panel
            ' alive or fires after disposal.
            RemoveHandler VelratoScreenLayoutService.LayoutRestored, AddressOf LayoutRestored
            _fitTimer.Dispose()
        End If

        MyBase.Dispose(disposing)
    End Sub
End Class
