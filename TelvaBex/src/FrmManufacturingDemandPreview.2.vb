' Previews manufacturing demand for a selection and cutoff date, then lets the user adjust each
' product's inclusion, unit, quantity and overhead and create a draft from it. The user also
' settles sales returns against their original sale lines here. ReloadPreview asks the service for
' a fresh preview, carries earlier product edits over by item, and rebuilds the returns DataTable.
' CollectReturnMaps turns the quantities typed into that table back into maps for the next reload.
' UpdateStatus rechecks the whole state after each change and gates the create button, and
' CreateDraft checks again before calling the service. The shared _busy and _filling flags keep
' reloads, grid events and creation from running into each other.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class FrmManufacturingDemandPreview
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Ignored while another reload or a create is running. The create button stays disabled until
    ''' UpdateStatus runs in the Finally block.
    ''' </summary>
    Private Sub ReloadPreview(maps As IEnumerable(Of SilaManufacturingDemandReturnMap))
        If _busy Then Return
        _busy = True
        UseWaitCursor = True
        _create.Enabled = False
        Try
            If _cutoffDate.EditValue Is Nothing Then Throw New ArgumentException("حدد تاريخ نهاية النطاق.")
            ' A SelectedIndex of -1 (nothing chosen) is clamped to 0, so the first enum value is
            ' used.
            Dim mode = CType(Math.Max(0, _mode.SelectedIndex), SilaManufacturingDemandMode)
            ' Earlier user edits are carried over only when the mode is unchanged; after a mode
            ' switch every row starts from the service's defaults.
            Dim previous = If(_preview IsNot Nothing AndAlso _preview.Mode = mode, _preview.Rows.ToList(), New List(Of SilaManufacturingDemandRow)())
            Dim result = VelratoManufacturingDemandService.Preview(_connectionString, _selection, mode, Convert.ToDateTime(_cutoffDate.EditValue).Date, maps)
            result.AllocationMode = CType(Math.Max(0, _allocationMode.SelectedIndex), SilaInvoiceExpenseAllocationMode)
            For Each row In result.Rows
                ' Rows are matched by ItemID. If the earlier list held two rows for one item,
                ' SingleOrDefault throws and the reload lands in the Catch.
                Dim old = previous.SingleOrDefault(Function(item) item.ItemID = row.ItemID)
                If old Is Nothing Then Continue For
                ' An earlier inclusion is kept only while some base quantity is still available.
                row.Include = old.Include AndAlso row.AvailableBaseQuantity > 0D
                row.StoreID = old.StoreID
                row.UnitID = old.UnitID
                row.UnitName = old.UnitName
                row.UnitFactor = old.UnitFactor
                ' The earlier quantity is kept if it still fits. Otherwise the available quantity
                ' is converted into the kept unit and truncated to three decimals. Example:
                ' available 10, factor 3 gives 3.3333…, truncated to 3.333.
                row.Quantity = If(old.RequestedBaseQuantity <= row.AvailableBaseQuantity, old.Quantity,
                    Math.Truncate(row.AvailableBaseQuantity / row.UnitFactor * 1000D) / 1000D)
                row.OverheadPercent = old.OverheadPercent
            Next
            ' While _filling is set, ProductChanged ignores the cell events raised by rebinding
            ' the grid.
            _filling = True
            _preview = result
            _previewError = Nothing
            _products.DataSource = _preview.Rows
            ApplyBookStorePolicy()
            ' Per-row overhead percentages only take part under percentage allocation, so the
            ' column is hidden in the other modes.
            _productsView.Columns("OverheadPercent").Visible = _preview.AllocationMode = SilaInvoiceExpenseAllocationMode.ByPercentage
            ' The production date follows the preview until the user has edited it.
            If Not _dateTouched Then _productionDate.EditValue = _preview.ProductionDate
            BuildReturnTable()
            ' The table was just rebuilt from the service's result, so no typed return quantities
            ' are left unapplied.
            _returnEditsPending = False
            ' Jumps to the returns tab when any return still has an undistributed quantity.
            If _preview.Returns.Any(Function(item) item.Unresolved <> 0D) Then _tabs.SelectedTabPageIndex = 1
        Catch ex As Exception
            ' The old _preview stays bound. Storing the message makes UpdateStatus report it first
            ' and keeps creation blocked.
            _previewError = ex.Message
            _status.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmManufacturingDemandPreview.ReloadPreview", ex.Message)
        Finally
            ' Flags are reset before UpdateStatus so the button state reflects the finished
            ' reload.
            _filling = False
            _busy = False
            UseWaitCursor = False
            UpdateStatus()
        End Try
    End Sub

    ''' <summary>
    ''' The UnitID column shows the row's stored UnitName. The index is bounds-checked because the
    ''' event also fires for rows outside the list source.
    ''' </summary>
    Private Sub ProductDisplayText(sender As Object, args As CustomColumnDisplayTextEventArgs)
        If args.Column.FieldName = "UnitID" AndAlso _preview IsNot Nothing AndAlso args.ListSourceRowIndex >= 0 AndAlso
           args.ListSourceRowIndex < _preview.Rows.Count Then args.DisplayText = _preview.Rows(args.ListSourceRowIndex).UnitName
    End Sub

    ''' <summary>
    ''' Marks the Status cell of products that have no recipe.
    ''' </summary>
    Private Sub ProductCellStyle(sender As Object, args As RowCellStyleEventArgs)
        If args.Column.FieldName <> "Status" OrElse _preview Is Nothing Then Return
        Dim row = TryCast(_productsView.GetRow(args.RowHandle), SilaManufacturingDemandRow)
        If row IsNot Nothing AndAlso Not row.HasRecipe Then _
            args.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetAccentTextColor(VelratoWorkspaceThemeHelper.WindowColor,
                                                                                    VelratoWorkspaceThemeHelper.WarningColor)
    End Sub

    ''' <summary>
    ''' Builds a fresh table on every reload with one row per return and candidate source line. A
    ''' return with no candidates gets one placeholder row whose source ids are 0.
    ''' </summary>
    Private Sub BuildReturnTable()
        _returnTable = New DataTable()
        For Each name As String In {"ReturnDocumentType", "ReturnFatoraID", "ReturnMovementID", "SourceDocumentType",
                          "SourceFatoraID", "SourceMovementID"}
            _returnTable.Columns.Add(name, GetType(Long))
        Next
        For Each name As String In {"ReturnQuantity", "SourceQuantity", "Quantity"}
            _returnTable.Columns.Add(name, GetType(Decimal))
        Next
        For Each name As String In {"ReturnDescription", "SourceDescription", "Status"}
            _returnTable.Columns.Add(name, GetType(String))
        Next
        _returnTable.Columns.Add("IsSaved", GetType(Boolean))
        For Each ret In _preview.Returns
            If ret.Candidates.Count = 0 Then
                AddReturnCandidate(ret, Nothing)
            Else
                For Each source In ret.Candidates
                    AddReturnCandidate(ret, source)
                Next
            End If
        Next
        _returns.DataSource = _returnTable
        ' The tab caption counts returns, not table rows, formatted with the invariant culture.
        _tabs.TabPages(1).Text = "تسوية المردودات (" & _preview.Returns.Count.ToString(
            Globalization.CultureInfo.InvariantCulture) & ")"
    End Sub

    ''' <summary>
    ''' Fills one table row for a return paired with a source line, or with Nothing for the
    ''' placeholder row.
    ''' </summary>
    Private Sub AddReturnCandidate(ret As SilaManufacturingDemandReturn, source As SilaManufacturingDemandSource)
        Dim row = _returnTable.NewRow()
        row("ReturnDocumentType") = ret.DocumentType
        row("ReturnFatoraID") = ret.FatoraID
        row("ReturnMovementID") = ret.MovementID
        row("SourceDocumentType") = If(source Is Nothing, 0L, source.DocumentType)
        row("SourceFatoraID") = If(source Is Nothing, 0L, source.FatoraID)
        row("SourceMovementID") = If(source Is Nothing, 0L, source.MovementID)
        row("ReturnQuantity") = ret.BaseQuantity
        row("SourceQuantity") = If(source Is Nothing, 0D, source.BaseQuantity)
        ' A quantity already mapped to this source line is prefilled by matching SourceMovementID.
        ' Two maps for the same line would make SingleOrDefault throw.
        Dim map = If(source Is Nothing, Nothing, ret.Maps.SingleOrDefault(Function(item) item.SourceMovementID = source.MovementID))
        row("Quantity") = If(map Is Nothing, 0D, map.Quantity)
        row("ReturnDescription") = ret.ReadableDescription
        row("SourceDescription") = If(source Is Nothing, "أضف رقم دفتر وفاتورة البيع الأصلية لاختيار مصدر صريح", source.ReadableDescription)
        ' Status text shows whether the link is already saved, the return is fully distributed, or
        ' quantities are still needed.
        row("Status") = If(ret.AlreadyResolved, "ربط محفوظ؛ لا يعدل من هذه النافذة",
            If(ret.Unresolved = 0D, "موزع", "أدخل الكمية لكل سطر مصدر حتى يكتمل المردود"))
        row("IsSaved") = ret.AlreadyResolved
        _returnTable.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Committing the active editor first makes sure a value still being typed in the returns grid
    ''' is included.
    ''' </summary>
    Private Function CollectReturnMaps() As List(Of SilaManufacturingDemandReturnMap)
        _returnsView.PostEditor()
        _returnsView.UpdateCurrentRow()
        Dim map As New List(Of SilaManufacturingDemandReturnMap)
        ' No table exists before the first successful reload, so an empty list is returned.
        If _returnTable Is Nothing Then Return map
        For Each row As DataRow In _returnTable.Rows
            Dim quantity = If(row.IsNull("Quantity"), 0D, Convert.ToDecimal(row("Quantity"), Globalization.CultureInfo.InvariantCulture))
            ' Blank or zero quantities produce no map. This includes placeholder rows, whose
            ' quantity starts at 0 and cannot be edited.
            If quantity = 0D Then Continue For
            map.Add(New SilaManufacturingDemandReturnMap With {
                .ReturnDocumentType = Convert.ToInt64(row("ReturnDocumentType")),
                .ReturnFatoraID = Convert.ToInt64(row("ReturnFatoraID")),
                .ReturnMovementID = Convert.ToInt64(row("ReturnMovementID")),
                .SourceDocumentType = Convert.ToInt64(row("SourceDocumentType")),
                .SourceFatoraID = Convert.ToInt64(row("SourceFatoraID")),
                .SourceMovementID = Convert.ToInt64(row("SourceMovementID")),
                .Quantity = quantity
            })
        Next
        Return map
    End Function

    ''' <summary>
    ''' Reloads with the typed return quantities so the service can check and apply them.
    ''' </summary>
    Private Sub ApplyReturnMaps(sender As Object, args As EventArgs)
        ReloadPreview(CollectReturnMaps())
    End Sub

    ''' <summary>
    ''' Expects input as book/invoice. For example, "12/345" gives book 12 and invoice 345, while
    ''' "12/x", "0/5" or "1/2/3" are rejected with a message.
    ''' </summary>
    Private Sub AddReturnSourceInvoice(sender As Object, args As EventArgs)
        Dim value = DevExpress.XtraEditors.XtraInputBox.Show("أدخل رقم دفتر البيع ورقم الفاتورة بهذا الشكل: دفتر/فاتورة",
            "مصدر المردود", "")
        ' A Nothing result ends the handler without changing anything.
        If value Is Nothing Then Return
        Dim parts = Convert.ToString(value).Split("/"c)
        Dim book As Long
        Dim invoice As Long
        If parts.Length <> 2 OrElse Not Long.TryParse(parts(0), book) OrElse Not Long.TryParse(parts(1), invoice) OrElse
           book <= 0 OrElse invoice <= 0 Then
            XtraMessageBox.Show(Me, "أدخل رقمين صحيحين يفصل بينهما /.", "مصدر المردود", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' The invoice is added to the selection so the next preview offers its lines as return
        ' sources. The typed maps are passed along so existing entries survive the reload.
        _selection.ReturnCandidateInvoices.Add(New VelratoManufacturingDemandInvoiceKey With {
            .DocumentType = book, .FatoraID = invoice})
        ReloadPreview(CollectReturnMaps())
    End Sub

    ''' <summary>
    ''' Editing is blocked during a reload and before any preview exists. For the unit column, the
    ''' lookup is reloaded with the focused row's item units.
    ''' </summary>
    Private Sub ProductShowingEditor(sender As Object, args As System.ComponentModel.CancelEventArgs)
        If _busy OrElse _preview Is Nothing Then
            args.Cancel = True
            Return
        End If
        If _productsView.FocusedColumn.FieldName <> "UnitID" Then Return
        Dim row = TryCast(_productsView.GetFocusedRow(), SilaManufacturingDemandRow)
        If row Is Nothing Then
            args.Cancel = True
            Return
        End If
        Try
            _unitEditor.DataSource = VelratoManufacturingDemandService.LoadUnits(_connectionString, row.ItemID)
        Catch ex As Exception
            ' If loading the units fails, the editor is not opened and the failure is shown in the
            ' status line.
            args.Cancel = True
            _status.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmManufacturingDemandPreview.ProductShowingEditor", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Skipped while ReloadPreview is rebinding.
    ''' </summary>
    Private Sub ProductChanged(sender As Object, args As CellValueChangedEventArgs)
        If _filling OrElse _preview Is Nothing Then Return
        Dim row = TryCast(_productsView.GetRow(args.RowHandle), SilaManufacturingDemandRow)
        If row Is Nothing Then Return
        If args.Column.FieldName = "UnitID" Then
            Dim table = TryCast(_unitEditor.DataSource, DataTable)
            ' Finds the chosen unit in the lookup table by its ID column. The factor comes from
            ' UnitKmia.
            Dim unit = If(table Is Nothing, Nothing, table.Rows.Cast(Of DataRow)().SingleOrDefault(Function(value) Convert.ToInt32(value("ID")) = row.UnitID))
            If unit IsNot Nothing Then
                ' Read before UnitFactor is replaced, so the base quantity under the old unit is
                ' what gets converted. Example: base 10, new factor 4 gives quantity 2.5.
                Dim base = row.RequestedBaseQuantity
                row.UnitFactor = Convert.ToDecimal(unit("UnitKmia"))
                row.UnitName = Convert.ToString(unit("UnitName"))
                row.Quantity = Math.Truncate(base / row.UnitFactor * 1000D) / 1000D
            End If
        End If
        ' Redraws the row and rechecks, since any product edit can change whether creation is
        ' allowed.
        _productsView.RefreshRow(args.RowHandle)
        UpdateStatus()
    End Sub

    ''' <summary>
    ''' Only unsaved rows with a real source line (SourceMovementID above 0) can be edited.
    ''' Placeholder rows carry 0.
    ''' </summary>
    Private Sub ReturnShowingEditor(sender As Object, args As System.ComponentModel.CancelEventArgs)
        Dim row = _returnsView.GetFocusedDataRow()
        args.Cancel = _busy OrElse row Is Nothing OrElse Convert.ToBoolean(row("IsSaved")) OrElse
                      Convert.ToInt64(row("SourceMovementID")) <= 0
    End Sub

    ''' <summary>
    ''' Only the first failing check sets the message, so the order of the checks decides which
    ''' problem is reported.
    ''' </summary>
    Private Sub UpdateStatus()
        If _preview Is Nothing Then
            _create.Enabled = False
            Return
        End If
        Dim selectedRows = _preview.Rows.Where(Function(row) row.Include).ToList()
        Dim message = If(_previewError, "")
        If message = "" AndAlso selectedRows.Count = 0 Then message = "لا توجد منتجات مختارة للإنتاج."
        If message = "" AndAlso selectedRows.Any(Function(row) Not row.HasRecipe) Then
            message = "أكمل قوالب المنتجات المختارة أو استبعد المنتجات بلا قالب."
        End If
        ' Each included product needs a positive base quantity no larger than what is available.
        If message = "" AndAlso selectedRows.Any(Function(row) row.RequestedBaseQuantity <= 0D OrElse
                                                             row.RequestedBaseQuantity > row.AvailableBaseQuantity) Then
            message = "كمية الإنتاج يجب أن تكون موجبة ولا تتجاوز الكمية الأساسية المتاحة."
        End If
        If message = "" AndAlso selectedRows.Any(Function(row) row.OverheadPercent < 0D OrElse row.OverheadPercent > 100D) Then
            message = "نسب تحميل المصروف المشترك يجب أن تكون بين 0 و100."
        End If
        If message = "" AndAlso _returnEditsPending Then
            message = "اضغط تطبيق تسوية المردودات للتحقق من القيم المكتوبة."
        End If
        If message = "" AndAlso _preview.Returns.Any(Function(row) row.Unresolved <> 0D) Then
            message = "وزع كميات المردودات على سطور بيعها الأصلية أولاً."
        End If
        If message = "" AndAlso (_book.EditValue Is Nothing OrElse _book.EditValue Is DBNull.Value) Then
            message = "اختر دفتر التصنيع."
        End If
        If message = "" AndAlso (_rawStore.EditValue Is Nothing OrElse _rawStore.EditValue Is DBNull.Value OrElse
                                 Convert.ToInt64(_rawStore.EditValue) <= 0) Then
            message = "اختر مخزن صرف المواد الخام."
        End If
        ' The allowed output store is the book's OutputStoreID when it is positive, otherwise its
        ' RawStoreID. Each included row's StoreID is checked against it.
        If message = "" AndAlso SelectedBookRow() IsNot Nothing AndAlso selectedRows.Any(
            Function(row) Not SilaManufacturingBatchService.CanUseOutputStore(
                If(Convert.ToInt64(SelectedBookRow()("OutputStoreID")) > 0, Convert.ToInt64(SelectedBookRow()("OutputStoreID")),
                   Convert.ToInt64(SelectedBookRow()("RawStoreID"))), row.StoreID)) Then
            message = "مخزن الناتج لا يطابق المخزن المسموح للدفتر؛ تغيير المخزن يحتاج الصلاحية."
        End If
        If message = "" AndAlso _productionDate.EditValue Is Nothing Then
            message = "اختر تاريخ الإنتاج."
        ElseIf message = "" AndAlso _preview.Mode = SilaManufacturingDemandMode.TillDate AndAlso
               Convert.ToDateTime(_productionDate.EditValue).Date > _preview.ProductionDate.Date Then
            message = "تاريخ الإنتاج يجب ألا يلي أول بيع محدد."
        End If
        ' Joins the validation message, the store policy note and the service warnings, dropping
        ' blank parts.
        _status.Text = String.Join(Environment.NewLine,
            {message, _storePolicyNote, String.Join(" ", _preview.Warnings)}.Where(Function(text) Not String.IsNullOrWhiteSpace(text)))
        ' Creation also needs the service's CanCreate, on top of passing every check here.
        _create.Enabled = Not _busy AndAlso message = "" AndAlso _preview.CanCreate
        _skipNote.Text = _preview.SkippedSummary
        _skipNote.Visible = Not String.IsNullOrWhiteSpace(_skipNote.Text)
    End Sub

    ''' <summary>
    ''' Commits any pending grid edit and revalidates first, so the checks see the same values that
    ''' will be sent to the service.
    ''' </summary>
    Private Sub CreateDraft(sender As Object, args As EventArgs)
        If _busy Then Return
        _productsView.PostEditor()
        _productsView.UpdateCurrentRow()
        UpdateStatus()
        If Not _create.Enabled Then Return
        _busy = True
        _create.Enabled = False
        UseWaitCursor = True
        Try
            If _productionDate.EditValue Is Nothing Then Throw New ArgumentException("حدد تاريخ الإنتاج.")
            ' The chosen raw store is copied into the preview before it is passed to the service.
            _preview.RawStoreID = Convert.ToInt64(_rawStore.EditValue)
            Dim created = VelratoManufacturingDemandService.CreateDraft(_connectionString, _preview,
                Convert.ToInt64(_book.EditValue), Convert.ToDateTime(_productionDate.EditValue).Date)
            _createdInvoiceID = created.FatoraID
            ' The created draft's ids stay in the form's fields after it closes with OK. On
            ' failure the form stays open with the error shown.
            _createdSheetID = created.DocumentType
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmManufacturingDemandPreview.CreateDraft", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        Finally
            _busy = False
            UseWaitCursor = False
            UpdateStatus()
        End Try
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Releases the designer's components before the base form disposes.
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class
