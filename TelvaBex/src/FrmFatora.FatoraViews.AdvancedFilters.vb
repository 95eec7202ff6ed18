' Handles the manufacturing-batch side of the invoice form. It prompts for estimated output prices
' and other numeric inputs, and rebuilds the cost preview from the movement table, the batch
' contributions and an expense total. It also rewrites a raw-material line's price with one UPDATE
' statement, sizes the products tab against a per-context saved height, and edits per-product raw
' quantities in a modal grid. The methods share _manufacturingProductsUi,
' _manufacturingBatchDocument and the height fields. The readiness flags must be set before a
' preview refresh does anything. Panel sizing and splitter moves are kept from re-entering each
' other by _expensePresentationUpdating.
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.XtraEditors

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

#Region ""

    ''' <summary>
    ''' Returns True only when the stored estimate actually changed. It returns False on cancel or
    ''' when the new value equals the old one, and throws InvalidOperationException for unparsable
    ''' or negative input, so callers must catch it. Blank input clears the estimate to Nothing.
    ''' </summary>
    Private Function EditManufacturingEstimatedPrice(
   output As SilaManufacturingBatchOutput
   ) As Boolean

        Const Caption As String = "السعر التقديري للوحدة"
        ' An output whose UnitID has no entry gets an empty name, and the prompt then uses a
        ' generic unit word.
        Dim UnitName As String =
       If(_manufacturingUnitNames.ContainsKey(output.UnitID),
          _manufacturingUnitNames(output.UnitID), "")
        Dim Response As Object
        ' The Using block disposes the editor once the box closes. Attach is the same call made on
        ' every manufacturing editor in this file.
        Using Editor As New DevExpress.XtraEditors.TextEdit()
            SilaManufacturingInputSelection.Attach(Editor)
            Dim Args As New DevExpress.XtraEditors.XtraInputBoxArgs()
            Args.Owner = Me
            Args.Caption = Caption
            Args.Prompt =
          "السعر التقديري لكل " &
          If(UnitName = "", "وحدة", UnitName) & " من [" &
          output.ItemName &
          "]؛ يُستعمل لتوزيع التكلفة فقط وتقبل المعادلات. اتركه فارغًا إن لم يُعرف بعد."
            Args.Editor = Editor
            ' The default is shown with up to six decimals and no trailing zeros (2.5 shows as
            ' "2.5"), matching the six-place rounding applied on save.
            Args.DefaultResponse =
          If(output.EstimatedUnitPrice.HasValue,
             output.EstimatedUnitPrice.Value.ToString("0.######"), "")
            Response = DevExpress.XtraEditors.XtraInputBox.Show(Args)
        End Using
        ' A Nothing response is treated as cancellation, so the estimate is left untouched.
        If Response Is Nothing Then Return False

        Dim Raw As String = Convert.ToString(Response).Trim()
        Dim NewPrice As Nullable(Of Decimal)
        If Raw = "" Then
            NewPrice = Nothing
        Else
            Dim ParsedPrice As Decimal
            Dim ParseError As String = Nothing
            ' TryCalculate evaluates the text as an expression. Its error text is not shown; a
            ' failed parse and a negative result both end in the same exception.
            If Not SilaDecimalExpression.TryCalculate(
            Raw,
            ParsedPrice,
            ParseError
            ) OrElse ParsedPrice < 0D Then
                Throw New InvalidOperationException(
                "أدخل سعرًا أو معادلة صحيحة غير سالبة.")
            End If
            ' Rounds to six places away from zero, e.g. 1.0000005 becomes 1.000001.
            NewPrice = Decimal.Round(
            ParsedPrice,
            6,
            MidpointRounding.AwayFromZero
            )
        End If

        ' Nullable.Equals compares both null-ness and value. Clearing an already empty estimate,
        ' or re-entering the same number, therefore reports no change.
        If Nullable.Equals(NewPrice, output.EstimatedUnitPrice) Then Return False
        output.EstimatedUnitPrice = NewPrice
        Return True
    End Function

    ''' <summary>
    ''' Returns the raw response object and leaves parsing to the caller. When FormType_Number is
    ''' not 14, it uses the plain overload with defaultResponse converted by CStr. When it is 14, it
    ''' builds a TextEdit with Attach and passes defaultResponse through unconverted.
    ''' </summary>
    Private Function ShowManufacturingNumericInput(
        prompt As String,
        caption As String,
        defaultResponse As Object) As Object

        If FormType_Number <> 14 Then
            Return XtraInputBox.Show(prompt, caption, CStr(defaultResponse))
        End If

        Using editor As New TextEdit()
            SilaManufacturingInputSelection.Attach(editor)
            Dim options As New XtraInputBoxArgs()
            options.Owner = Me
            options.Prompt = prompt
            options.Caption = caption
            options.DefaultResponse = defaultResponse
            options.Editor = editor
            Return XtraInputBox.Show(options)
        End Using
    End Function

    ''' <summary>
    ''' Leaves silently until the batch snapshot, the products UI and, when the expense UI applies,
    ''' the expense snapshot are all ready. It then totals expenses, asks the batch service for a
    ''' preview and pushes per-output costs into the UI. Any failure becomes a status message
    ''' instead of propagating.
    ''' </summary>
    Friend Sub RefreshManufacturingBatchCostPreview()
        If Not ManufacturingBatchSnapshotReady OrElse
           _manufacturingProductsUi Is Nothing OrElse
           (InvoiceExpenseUiApplies() AndAlso
            Not InvoiceExpenseSnapshotReady) Then Return

        Dim movements As DataTable = InvoiceMovementTable()
        If movements Is Nothing Then Return

        Dim expenseTotal As Decimal
        Try
            expenseTotal = ManufacturingBatchExpenseTotal()

            ' With no products, this returns before ApplyManufacturingBatchUiState, which every
            ' later path runs.
            If Not HasManufacturingBatchProducts Then Return
            ' Relative-value allocation needs every relative price. While any is missing, the
            ' preview is skipped but the UI state is still refreshed.
            If _manufacturingProductsUi.RelativeValue AndAlso
               Not _manufacturingProductsUi.RelativePricesComplete Then
                ApplyManufacturingBatchUiState(False)
                Return
            End If

            ' With a zero expense total on a document whose DocumentWait is 1, the shared
            ' allocation inputs are cleared. hasExpense is true if the expense editor has rows,
            ' legacy sources exist or AltahmelQema is positive, and its negation is passed on.
            If expenseTotal = 0D AndAlso
                OBJ.ToDec(DocumentWait.Text) = 1 Then
                Dim hasExpense As Object = (_expenseEntry IsNot Nothing AndAlso _expenseEntry.HasExpenseRows) OrElse
                    _expenseLegacySourceCount > 0 OrElse
                    OBJ.ToDec(AltahmelQema.Text) > 0D
                _manufacturingProductsUi.ClearSharedAllocationInputs(Not hasExpense)
            End If
            ' The final False flag is passed on every preview call from here. Only the result's
            ' Outputs and UndistributedExpenses are read.
            Dim preview As VelratoManufacturingBatchCostResult =
                SilaManufacturingBatchService.PreviewCosts(
                    GetManufacturingBatchOutputs(),
                    movements,
                    _manufacturingBatchDocument.Contributions,
                    expenseTotal,
                    ManufacturingBatchAllocationMode,
                    False)
            _manufacturingProductsUi.RefreshCostValues(preview.Outputs)
            ' A remainder is reported only when it is nonzero and the user may see costs.
            If preview.UndistributedExpenses <> 0D AndAlso
                ManufacturingBatchCanSeeCosts() Then
                _manufacturingProductsUi.SetStatus(
                "المصاريف غير الموزعة: " & preview.UndistributedExpenses.ToString("n3"),
                False, False)
            End If
        Catch ex As Exception
            ' Uses the innermost exception's message, because wrapped exceptions would otherwise
            ' hide the real cause.
            _manufacturingProductsUi.SetStatus(
            "مراجعة التكلفة: " & ex.GetBaseException().Message,
            True, False)
        End Try
        ApplyManufacturingBatchUiState(False)
    End Sub

    ''' <summary>
    ''' Uses the document's own figures when the expense UI does not apply: allocated expenses minus
    ''' the stored WorkOrderLoading plus the field's current value, floored at zero. Example: 150 -
    ''' 30 + 40 = 160, while 20 - 50 + 10 = -20 becomes 0.
    ''' </summary>
    Private Function ManufacturingBatchExpenseTotal() As Decimal
        If Not InvoiceExpenseUiApplies() AndAlso
           _manufacturingBatchDocument IsNot Nothing Then
            Return Decimal.Round(
           Math.Max(
               0D,
               _manufacturingBatchDocument.Outputs.Sum(
                   Function(line) line.ExpenseAllocated) -
               _manufacturingBatchDocument.WorkOrderLoading +
               OBJ.ToDec(AltahmelQema.Text)),
           3, MidpointRounding.AwayFromZero)
        End If

        ' Otherwise it adds draft expense lines, the legacy total and the field, rounded to three
        ' places. This branch has no zero floor.
        Return Decimal.Round(
           VelratoInvoiceExpenseService.SumExpenseLines(InvoiceExpenseDraftLines) +
           _expenseLegacyTotal +
           OBJ.ToDec(AltahmelQema.Text),
           3, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Ignores edits while the batch UI is inactive, not yet loaded, or being changed by code
    ''' (_manufacturingBatchUiMutating), so programmatic updates do not trigger recalculation.
    ''' </summary>
    Private Sub ManufacturingWorkLoadingChanged(sender As Object, e As EventArgs) _
   Handles AltahmelQema.EditValueChanged
        If Not IsManufacturingBatchUiActive OrElse
       Not ManufacturingBatchSnapshotReady OrElse
       _manufacturingBatchUiMutating Then Return
        RefreshManufacturingBatchCostPreview()
    End Sub

    ''' <summary>
    ''' Picks the execution path by context: the batch raw-SQL path while the batch UI is active, an
    ''' invoice mutation batch of one statement for a saved invoice (FatoraID &gt; 0), else
    ''' OBJ.SqlCommand. Each path blocks until it returns its result string.
    ''' </summary>
    Private Function RunInvoiceMovementCellSql(sql As String) As String
        If IsManufacturingBatchUiActive Then
            Return RunManufacturingBatchRawSqlAsync(False,
            sql).GetAwaiter().GetResult()
        End If
        If OBJ.ToDec(FatoraID.Text) > 0 Then
            Return OBJ.InvoiceMutationBatchAsync(
            OBJ.ToDec(FatoraID.Text), DocumentType_Sheet,
            New String() {sql}).GetAwaiter().GetResult()
        End If
        Return OBJ.SqlCommand(sql, False)
    End Function

    ''' <summary>
    ''' Does nothing for non-positive line ids. It refuses with a message when the approval label is
    ''' visible, DocumentWait is not 1 or Del is 1, and also when the current user row has
    ''' ChangeSarPay = 0. A missing user row passes that check.
    ''' </summary>
    Private Sub SetManufacturingBatchRawPrice(
ByVal rawLineID As Long,
ByVal price As Decimal,
ByVal unitFactor As Decimal,
ByVal skipRefresh As Boolean,
ByVal fastEdit As Boolean)
        If rawLineID <= 0 Then Return
        If DonDocumentLable.Visible OrElse
   OBJ.ToDec(DocumentWait.Text) <> 1 OrElse
   OBJ.ToDec(Del.Text) = 1 Then
            XtraMessageBox.Show(
           Me,
           "ألغِ اعتماد المذكرة وافتح مسودتها قبل تعديل تكلفة الخامات.",
           "خامات التصنيع",
           MessageBoxButtons.OK,
           MessageBoxIcon.Information)
            Return
        End If
        If UserDr IsNot Nothing AndAlso OBJ.ToDec(UserDr("ChangeSarPay")) = 0 Then
            XtraMessageBox.Show(
           Me,
           "ليس لديك صلاحية تعديل سعر الخامة.",
           "خامات التصنيع",
           MessageBoxButtons.OK,
           MessageBoxIcon.Information)
            Return
        End If
        ' A non-positive unit factor becomes 1, so the ItemCost division never divides by zero.
        If unitFactor <= 0 Then unitFactor = 1D
        Dim currencyRate As Decimal = OBJ.ToDec(CurrSarf.Text)
        ' Example: price 10, CurrSarf 3.75 and factor 12 give CurrSar=10, Sar=37.5,
        ' Sum=FatoraKmia*10 and ItemCost=3.125, with ItemAledafat cleared. Invariant culture keeps
        ' "." as the decimal separator. The WHERE clause limits the update to this document and
        ' type and skips rows flagged IsEntajRow.
        Dim SqlText As String =
        "UPDATE dbo.TblFatoraHaraka SET CurrSar=" &
        price.ToString(Globalization.CultureInfo.InvariantCulture) &
        ",Sar=" & (price * currencyRate).ToString(Globalization.CultureInfo.InvariantCulture) &
        ",[Sum]=FatoraKmia*" & price.ToString(Globalization.CultureInfo.InvariantCulture) &
        ",ItemCost=" & ((price * currencyRate) / unitFactor).ToString(Globalization.CultureInfo.InvariantCulture) &
        ",ItemAledafat=NULL WHERE IDNumber=" & rawLineID.ToString(
        Globalization.CultureInfo.InvariantCulture) &
        " AND FatoraID=" & CLng(OBJ.ToDec(FatoraID.Text)).ToString(
        Globalization.CultureInfo.InvariantCulture) &
        " AND DocumentType=" & CLng(DocumentType_Sheet).ToString(
        Globalization.CultureInfo.InvariantCulture) &
        " AND ISNULL(IsEntajRow,0)=0"

        Dim Result As String = RunManufacturingBatchRawSqlAsync(False, SqlText).GetAwaiter().GetResult()

        ' A non-empty result is error text. Nothing is marked dirty or logged when it fails.
        If Result <> "" Then
            XtraMessageBox.Show(Me, Result, "تعذر تعديل تكلفة الخامة",
           MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        ' With skipRefresh, the caller must clear item details, reload the raw grid and call
        ' EditTblFatora itself.
        is_Dirty = True
        SetUserHistory(
        DocumentType_Sheet,
        OBJ.ToDec(FatoraID.Text),
        "تعديل تكلفة خامة التصنيع",
        "حركة الخامة: " & rawLineID &
        " السعر: " & price)
        If Not skipRefresh Then
            ClearItemDetails(fastEdit)
            RefreshManufacturingBatchRawGrid()
            EditTblFatora(1, True)
        End If
    End Sub

    ''' <summary>
    ''' Returns True after showing the guidance message when the batch UI is active or the target
    ''' form type is 14. It switches to the products tab only in the first case. Otherwise it
    ''' returns False with no message.
    ''' </summary>
    Private Function BlockManufacturingBatchLegacyReplacement(
    Optional targetFormType As Long = 0) As Boolean
        If Not IsManufacturingBatchUiActive AndAlso
       targetFormType <> 14 Then Return False
        XtraMessageBox.Show(
        Me,
        "أضف المنتجات من تبويب «منتجات التصنيع» بزر «إضافة منتج».",
        "منتجات التصنيع",
        MessageBoxButtons.OK,
        MessageBoxIcon.Information)
        If IsManufacturingBatchUiActive Then
            XtraTabControl1.SelectedTabPage = _manufacturingProductsPage
        End If
        Return True
    End Function

    ''' <summary>
    ''' The flag is recomputed right before every full reload, so it reflects pending expense edits
    ''' at the moment of this reload.
    ''' </summary>
    Friend Sub RefreshManufacturingBatchRawGrid()
        _preserveBatchExpenseRead = HasPendingInvoiceExpenseEdits
        FillGrid("", -1, False, FatoraGridRefreshMode.Full)
    End Sub

    ''' <summary>
    ''' Gives the tab height in pixels needed to show `rows` product rows. Chrome is one scaled row
    ''' height plus the sources panel when visible. Once the products tab is shown and measured,
    ''' chrome becomes the real gap between the tab control and the products UI, at least 28 scaled
    ''' pixels.
    ''' </summary>
    Private Function ManufacturingReadableTabHeight(rows As Integer) As Integer
        If _manufacturingProductsUi Is Nothing Then Return ExpenseScale(_expenseBaseTabHeight96)
        Dim chrome As Integer =
        ExpenseScale(InvoiceMinimumRowHeight) +
        If(_manufacturingSourcesPanel IsNot Nothing AndAlso _manufacturingSourcesPanel.Visible,
           _manufacturingSourcesPanel.Height, 0)
        If ManufacturingBatchProductsTabSelected AndAlso
            _manufacturingProductsUi.Height > 0 Then
            chrome = Math.Max(
                ExpenseScale(28),
                XtraTabControl1.Height - _manufacturingProductsUi.Height)
        End If
        Return chrome + _manufacturingProductsUi.ReadableHeightForRows(rows)
    End Function

    ''' <summary>
    ''' Runs only with the products tab selected and a splitter present. The
    ''' _expensePresentationUpdating flag also stops ManufacturingBatchSplitterMoved from saving
    ''' heights caused by the resizing done here.
    ''' </summary>
    Friend Sub ApplyManufacturingBatchPanelHeight()
        If Not ManufacturingBatchProductsTabSelected OrElse
       _expenseSplitter Is Nothing OrElse _expensePresentationUpdating Then Return
        _expensePresentationUpdating = True
        Dim firstScreenHeight, firstScreenMaximum, firstScreenTabHeight As Integer
        Try
            Dim resolvedHeightContext As String =
            ManufacturingPanelHeightContextKey
            ' The saved height is read only when the context key changes. A positive value counts
            ' as saved; zero or less means no preference. A custom reader delegate replaces the
            ' preference store when set.
            If Not String.Equals(
            resolvedHeightContext,
            _manufacturingHeightContext,
            StringComparison.Ordinal
            ) Then
                Dim savedHeight As Integer =
                If(ManufacturingPanelHeightReader Is Nothing,
                    SilaInvoiceExpensePanelPreferences.Read(
                    resolvedHeightContext),
                    ManufacturingPanelHeightReader(resolvedHeightContext))
                _manufacturingHeightContext = resolvedHeightContext
                _manufacturingHeightWasSaved = savedHeight > 0
                _manufacturingPreferredHeight96 = savedHeight
            End If
            If _manufacturingSourcesPanel IsNot Nothing Then
                ' The sources panel is set to 28 scaled pixels before measuring, so the chrome
                ' includes it at that size.
                _manufacturingSourcesPanel.Height = ExpenseScale(28)
            End If
            firstScreenHeight = ManufacturingReadableTabHeight(1)
            ' Without a saved preference, the default is three rows expressed at 96 DPI. For
            ' example, 300 px at 144 DPI gives Ceiling(300*96/144) = 200.
            If Not _manufacturingHeightWasSaved Then
                _manufacturingPreferredHeight96 = CInt(Math.Ceiling(
                ManufacturingReadableTabHeight(3) * 96.0 / ExpenseUiDpi()))
            End If
            firstScreenMaximum = InvoiceExpenseMaximumPanelHeight(
            SidePaneHeader.Height + firstScreenHeight)
            firstScreenTabHeight = Math.Max(
            firstScreenHeight, firstScreenMaximum - SidePaneHeader.Height)
            ' Clamps the preferred height between the one-row minimum and the maximum. With a 120
            ' minimum and a 400 maximum, a scaled preference of 600 gives 400 and one of 80 gives
            ' 120.
            XtraTabControl1.Height = Math.Min(
            firstScreenTabHeight,
            Math.Max(firstScreenHeight, ExpenseScale(_manufacturingPreferredHeight96)))
            PanelTop.Height = SidePaneHeader.Height + XtraTabControl1.Height
            _expenseSplitter.Visible = True
            ' MinSize keeps the header plus one row visible. MinExtra reserves whatever space lies
            ' beyond the maximum, never below zero.
            _expenseSplitter.MinSize = SidePaneHeader.Height + firstScreenHeight
            _expenseSplitter.MinExtra =
            Math.Max(0, InvoiceExpenseSplitterAvailableHeight() - firstScreenMaximum)
        Finally
            _expensePresentationUpdating = False
        End Try
        ' Presentation is applied after the guard is cleared, even when sizing threw.
        _manufacturingProductsUi.ApplyPresentation()
    End Sub

    ''' <summary>
    ''' Stores the tab height at 96 DPI (300 px at 120 DPI gives 240) and marks it saved. A failed
    ''' write is reported but still followed by re-application.
    ''' </summary>
    Friend Sub ManufacturingBatchSplitterMoved()
        If Not ManufacturingBatchProductsTabSelected OrElse
       _expensePresentationUpdating Then Return
        _manufacturingPreferredHeight96 = CInt(
            XtraTabControl1.Height * 96.0 / ExpenseUiDpi())
        _manufacturingHeightWasSaved = True
        Try
            If ManufacturingPanelHeightWriter Is Nothing Then
                SilaInvoiceExpensePanelPreferences.Write(
                ManufacturingPanelHeightContextKey,
                _manufacturingPreferredHeight96)
            Else
                ManufacturingPanelHeightWriter.Invoke(
                ManufacturingPanelHeightContextKey,
                _manufacturingPreferredHeight96)
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
            "تعذر حفظ ارتفاع منتجات التصنيع.",
            ex,
            "FrmFatora.ManufacturingBatchSplitterMoved",
            Me,
            "تعذر حفظ ارتفاع منتجات التصنيع: " & ex.Message,
            MessageBoxIcon.Exclamation,
            "")
        End Try
        ' Re-measures the available area; preferences only seed fresh contexts.
        ApplyManufacturingBatchPanelHeight()
    End Sub

    ''' <summary>
    ''' Returns Nothing when there is no batch document or the dialog is not confirmed with Save.
    ''' Otherwise it returns new contribution objects carrying the edited actual quantities.
    ''' </summary>
    Private Function EditManufacturingContributions() _
        As List(Of VelratoManufacturingBatchContribution)
        If _manufacturingBatchDocument Is Nothing Then Return Nothing

        Dim movements As DataTable = InvoiceMovementTable()
        Dim outputs As List(Of SilaManufacturingBatchOutput) =
            GetManufacturingBatchOutputs()
        ' Maps raw line IDNumber to ItemName, skipping deleted rows. It is filled only when both
        ' columns exist; otherwise names fall back to ids.
        Dim rawItems As New Dictionary(Of Long, String)
        If movements IsNot Nothing AndAlso
           movements.Columns.Contains("IDNumber") AndAlso
           movements.Columns.Contains("ItemName") Then
            For Each rawRow As DataRow In movements.Rows
                If rawRow.RowState <> DataRowState.Deleted Then
                    rawItems(CLng(rawRow("IDNumber"))) =
                        Convert.ToString(rawRow("ItemName"))
                End If
            Next
        End If

        Dim uiRows As New System.ComponentModel.BindingList(Of SilaManufacturingContributionUiRow)()
        For Each item As VelratoManufacturingBatchContribution In
            _manufacturingBatchDocument.Contributions
            Dim output As SilaManufacturingBatchOutput =
                outputs.FirstOrDefault(Function(row) row.OutputLineID = item.OutputLineID)
            ' A product missing from the outputs shows its output line id, and an unknown raw line
            ' shows its raw item id.
            uiRows.Add(New SilaManufacturingContributionUiRow With {
                .Contribution = item,
                .Product = If(output Is Nothing,
                              item.OutputLineID.ToString(),
                              output.ItemName),
                .RawMaterial = If(rawItems.ContainsKey(item.RawLineID),
                                  rawItems(item.RawLineID),
                                  item.RawItemID.ToString()),
                .ActualQuantity = item.ActualBaseQuantity
            })
        Next

        Using dialog As New DevExpress.XtraEditors.XtraForm() With {
            .Name = "ManufacturingContributionsDialog",
            .Text = "تفصيل خامات التصنيع حسب المنتج — الكميات بالوحدة الأساسية",
            .Icon = Me.Icon,
            .Size = New Size(900, 470),
            .StartPosition = FormStartPosition.CenterParent,
            .RightToLeft = RightToLeft.Yes,
            .RightToLeftLayout = True,
            .MinimizeBox = False
        }
            Dim grid As New DevExpress.XtraGrid.GridControl() With {
                .Dock = DockStyle.Fill,
                .DataSource = uiRows,
                .RightToLeft = RightToLeft.Yes
            }
            Dim gridView As New DevExpress.XtraGrid.Views.Grid.GridView() With {
                .GridControl = grid
            }
            grid.MainView = gridView
            grid.ViewCollection.Add(gridView)
            ' Columns are added by name, so the UI row type must expose PlannedQuantity as well.
            ' Only ActualQuantity is editable.
            gridView.OptionsBehavior.AutoPopulateColumns = False
            gridView.OptionsView.ShowGroupPanel = False
            gridView.OptionsView.ShowFooter = True
            gridView.OptionsView.ColumnAutoWidth = True
            gridView.Appearance.HeaderPanel.Options.UseTextOptions = True
            gridView.Appearance.HeaderPanel.TextOptions.HAlignment =
            DevExpress.Utils.HorzAlignment.Center
            gridView.Appearance.HeaderPanel.TextOptions.VAlignment =
                DevExpress.Utils.VertAlignment.Center
            gridView.Appearance.HeaderPanel.TextOptions.WordWrap =
                DevExpress.Utils.WordWrap.Wrap
            gridView.ColumnPanelRowHeight = 40
            ' Editors open on mouse down, and the MouseUp handler reopens one if editing stopped.
            ' Each shown editor receives the same Attach call.
            gridView.OptionsBehavior.EditorShowMode =
                    DevExpress.Utils.EditorShowMode.MouseDown
            AddHandler gridView.ShownEditor,
                Sub(s, args)
                    Dim editor As DevExpress.XtraEditors.BaseEdit =
                        CType(gridView.ActiveEditor, DevExpress.XtraEditors.BaseEdit)
                    If editor Is Nothing Then Return
                    SilaManufacturingInputSelection.Attach(editor)
                End Sub
            AddHandler grid.MouseUp,
                Sub(s, args)
                    If gridView.State <>
                       DevExpress.XtraGrid.Views.Grid.GridState.Editing Then
                        gridView.ShowEditor()
                    End If
                End Sub

            For Each columnName As String In {
                "Product", "RawMaterial", "PlannedQuantity", "ActualQuantity"}
                Dim column As DevExpress.XtraGrid.Columns.GridColumn =
                    gridView.Columns.AddVisible(columnName)
                column.Caption = If(columnName = "Product", "المنتج",
                                    If(columnName = "RawMaterial", "الخامة",
                                       If(columnName = "PlannedQuantity",
                                          "المخطط", "الفعلي")))
                column.OptionsColumn.AllowEdit =
                    columnName = "ActualQuantity"
                column.OptionsColumn.ReadOnly =
                    columnName <> "ActualQuantity"
                column.AppearanceCell.Options.UseTextOptions = True
                column.AppearanceCell.TextOptions.VAlignment =
                    DevExpress.Utils.VertAlignment.Center
                SilaGridAlignment.CenterColumn(column)
                If columnName.EndsWith("Quantity") Then
                    column.DisplayFormat.FormatType =
                        DevExpress.Utils.FormatType.Numeric
                    column.DisplayFormat.FormatString = "n3"
                End If
            Next

            Dim buttons As New FlowLayoutPanel() With {
                .Dock = DockStyle.Bottom,
                .Height = 46,
                .FlowDirection = FlowDirection.LeftToRight,
                .RightToLeft = RightToLeft.Yes,
                .Padding = New Padding(8)
            }
            Dim save As New VelratoManufacturingDialogCommand("Save")
            Dim cancel As New VelratoManufacturingDialogCommand("Cancel")
            ' Save has no automatic result, so its handler can commit the cell being edited before
            ' returning OK. Otherwise a value still in the editor could be lost.
            save.DialogResult = DialogResult.None
            AddHandler save.Click,
                Sub(s, args)
                    gridView.CloseEditor()
                    gridView.UpdateCurrentRow()
                    dialog.DialogResult = DialogResult.OK
                End Sub
            buttons.Controls.Add(save)
            buttons.Controls.Add(cancel)

            dialog.Controls.Add(grid)
            dialog.Controls.Add(buttons)
            ' Cancel, and Escape through CancelButton, return a result other than OK, which yields
            ' Nothing.
            dialog.CancelButton = cancel
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return Nothing
        End Using
        ' Copies every field of the original contribution except ActualBaseQuantity, which takes
        ' the edited value rounded to three places (2.3456 becomes 2.346).
        Return uiRows.Select(
            Function(line) New VelratoManufacturingBatchContribution With {
                .ContributionID = line.Contribution.ContributionID,
                .OutputLineID = line.Contribution.OutputLineID,
                .RawLineID = line.Contribution.RawLineID,
                .RecipeLineID = line.Contribution.RecipeLineID,
                .RawItemID = line.Contribution.RawItemID,
                .RawUnitID = line.Contribution.RawUnitID,
                .RawUnitFactor = line.Contribution.RawUnitFactor,
                .RawStoreID = line.Contribution.RawStoreID,
                .SlahiaDate = line.Contribution.SlahiaDate,
                .RecipeOutputBaseQuantity =
                    line.Contribution.RecipeOutputBaseQuantity,
                .RecipeRawQuantity = line.Contribution.RecipeRawQuantity,
                .PlannedBaseQuantity = line.Contribution.PlannedBaseQuantity,
                .ActualBaseQuantity = Decimal.Round(
                    line.ActualQuantity, 3, MidpointRounding.AwayFromZero),
                .ActualCost = line.Contribution.ActualCost,
                .IsManual = line.Contribution.IsManual,
                .RowVersion = line.Contribution.RowVersion
            }).ToList()
    End Function

    ''' <summary>
    ''' Increments _manufacturingBatchReadVersion whenever the handled object is disposed.
    ''' </summary>
    Private Sub ManufacturingBatchDisposed(sender As Object,
   e As EventArgs)
        _manufacturingBatchReadVersion += 1
    End Sub

#End Region

End Class
