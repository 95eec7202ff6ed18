' Renders an inventory movement report as an A4 right-to-left PDF by binding preformatted string
' rows to an off-screen DevExpress grid and printing it through a PrintableComponentLink. Export
' runs the work on its own STA thread and turns any failure into a traced Nothing result.
' ExportCore builds the data table and column definitions, drops cost or value columns the report
' lacks, asks SilaReportOutputPolicy for a page layout, then configures the grid. Column widths
' flow from the policy's scaling through AdjustLongTextColumnWidths and NormalizeWidthBudget into
' AddBoundColumn. During CreateDocument, link events draw the header and totals footer as bricks,
' and the PDF is written only after that.
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Windows.Forms
Imports DevExpress.Drawing
Imports DevExpress.Drawing.Printing
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.Drawing
Imports DevExpress.XtraPrintingLinks

Public NotInheritable Class SilaInventoryMovementPdfExporter

    ''' <summary>
    ''' Field names shared by the DataTable columns, the layout column definitions and the grid
    ''' columns. The grid finds each column by this exact name, so a value must stay identical in
    ''' all three places.
    ''' </summary>
    Private Const ColDate As String = "date"
    Private Const ColDocumentId As String = "document_id"
    Private Const ColItemId As String = "item_id"
    Private Const ColItemName As String = "item_name"
    Private Const ColDocumentType As String = "document_type"
    Private Const ColDocumentReference As String = "document_reference"
    Private Const ColAccountName As String = "account_name"
    Private Const ColStoreName As String = "store_name"
    Private Const ColIncomingQty As String = "incoming_qty"
    Private Const ColOutgoingQty As String = "outgoing_qty"
    Private Const ColRunningBalance As String = "running_balance"
    Private Const ColLineValue As String = "line_value"
    Private Const ColUnitPrice As String = "unit_price"
    Private Const ColCostPrice As String = "cost_price"
    Private Const ColCostValue As String = "cost_value"
    Private Const ColNote As String = "note"

    ''' <summary>
    ''' The private constructor prevents instances; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns Nothing when there are no report lines or when the export throws. Otherwise it
    ''' returns the written file's path, name, caption and title. The call blocks until the worker
    ''' thread finishes.
    ''' </summary>
    Public Shared Function Export(report As SilaInventoryMovementReport, plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As SilaPdfExportResult
        If report Is Nothing OrElse report.Lines Is Nothing OrElse report.Lines.Count = 0 Then Return Nothing

        Dim result As SilaPdfExportResult = Nothing
        Dim captured As Exception = Nothing
        ' The export runs on a separate thread whose result and exception are handed back through
        ' captured locals. This keeps the grid and printing objects off the caller's thread.
        Dim thread As New Thread(Sub()
                                     Try
                                         result = ExportCore(report, plan, logContext)
                                     Catch ex As Exception
                                         captured = ex
                                     End Try
                                 End Sub) With {.IsBackground = True}
        ' The WinForms grid control is created on this thread, and WinForms controls expect a
        ' single-threaded apartment, so the apartment state must be set before Start.
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        ' Join waits for the worker to finish, so result and captured are fully written before
        ' they are read below.
        thread.Join()

        ' A failure is logged to Trace with the full exception and reported as Nothing instead of
        ' being rethrown to the caller.
        If captured IsNot Nothing Then
            System.Diagnostics.Trace.TraceError("Inventory movement PDF export failed: {0}", captured)
            Return Nothing
        End If
        Return result
    End Function

    Private Shared Function ExportCore(report As SilaInventoryMovementReport, plan As SilaQueryPlan, logContext As SilaAiLogContext) As SilaPdfExportResult
        ' Creates the output folder if it is missing; the call does nothing when the folder
        ' already exists.
        Directory.CreateDirectory(SilaPdfResultExporter.PdfFolderPath)

        Dim exportTitle As String = If(String.IsNullOrWhiteSpace(report.Title), "كشف حركة الصنف", report.Title)
        ' The file name depends only on the selected item, so two exports for the same item
        ' produce the same fullPath.
        Dim fileName As String = BuildFileName(report, plan)
        Dim fullPath As String = Path.Combine(SilaPdfResultExporter.PdfFolderPath, fileName)
        Dim data As DataTable = BuildExportTable(report, logContext)
        Dim layoutColumns As List(Of SilaGenericTableColumn) = BuildLayoutColumns()
        ' Removes unavailable columns from both the layout list and the DataTable together. The
        ' layout drives width scaling, and the table drives which grid columns PopulateColumns
        ' creates. Removing from only one would leave a column with no width or no data.
        If Not report.CostsAvailable Then
            layoutColumns.RemoveAll(Function(column) column.FieldName = ColCostPrice OrElse column.FieldName = ColCostValue)
            data.Columns.Remove(ColCostPrice)
            data.Columns.Remove(ColCostValue)
        End If
        If Not report.ValuesAvailable Then
            layoutColumns.RemoveAll(Function(column) column.FieldName = ColUnitPrice OrElse column.FieldName = ColLineValue)
            data.Columns.Remove(ColUnitPrice)
            data.Columns.Remove(ColLineValue)
        End If
        ' The layout is resolved after the removals, so page orientation and scaling are based on
        ' the columns that will actually print.
        Dim layout As SilaPdfLayoutDecision = SilaReportOutputPolicy.ResolvePdfLayout(layoutColumns, True, logContext)

        Using printingSystem As New PrintingSystem()
            Using grid As New GridControl()
                Using view As New GridView(grid)
                    ConfigureGrid(grid, view, data, layoutColumns, layout, logContext)

                    ' These settings apply to every page: A4, right-to-left column order, and
                    ' orientation taken from the layout. The 110-unit top margin holds the header
                    ' brick, which DrawHeader places at y 8 with height 90, ending at 98.
                    Using compLink As New PrintableComponentLink(printingSystem)
                        compLink.Component = grid
                        compLink.PaperKind = DXPaperKind.A4
                        compLink.Landscape = layout.Landscape
                        compLink.RightToLeftLayout = True
                        compLink.Margins.Top = 110
                        compLink.Margins.Bottom = 25
                        compLink.Margins.Left = 20
                        compLink.Margins.Right = 20

                        ' Both handlers run inside CreateDocument, so they must be attached before
                        ' it. The lambdas capture report, layout and logContext for the drawing
                        ' helpers.
                        AddHandler compLink.CreateMarginalHeaderArea,
                            Sub(sender, e) DrawHeader(e, report, layout)
                        AddHandler compLink.CreateReportFooterArea,
                            Sub(sender, e) DrawMovementTotalsFooter(e, report, layout, logContext)

                        ' CreateDocument renders the grid into pages, and only after this is the
                        ' view's DataRowCount checked. If the table has rows but the view rendered
                        ' none, an exception is thrown. Export catches it and returns Nothing, and
                        ' no PDF is written.
                        compLink.CreateDocument()
                        Dim renderedRows As Integer = view.DataRowCount
                        If data.Rows.Count > 0 AndAlso renderedRows <= 0 Then
                            Throw New InvalidOperationException("Inventory movement PDF has source rows but no rendered rows.")
                        End If

                        Dim pdfOptions As PdfExportOptions = New PdfExportOptions()
                        pdfOptions.DocumentOptions.Author = "SILA Bot"
                        pdfOptions.DocumentOptions.Title = exportTitle
                        pdfOptions.DocumentOptions.Subject = "Inventory Movement Report"
                        ' The PDF metadata title matches the header title, including the same
                        ' fixed Arabic fallback when report.Title is blank.
                        compLink.ExportToPdf(fullPath, pdfOptions)
                    End Using
                End Using
            End Using
        End Using

        Return New SilaPdfExportResult() With {
            .DocumentPath = fullPath,
            .DocumentFileName = fileName,
            .DocumentCaption = BuildCaption(report),
            .Title = exportTitle
        }
    End Function

    ''' <summary>
    ''' Builds a table in which every column is a String. Dates and numbers are therefore already
    ''' formatted text, and the grid prints them as is without applying its own formats. The column
    ''' order here matches BuildLayoutColumns.
    ''' </summary>
    Private Shared Function BuildExportTable(report As SilaInventoryMovementReport, logContext As SilaAiLogContext) As DataTable
        Dim table As New DataTable("InventoryMovementReport")

        table.Columns.Add(ColDate, GetType(String))
        table.Columns.Add(ColDocumentId, GetType(String))
        table.Columns.Add(ColDocumentReference, GetType(String))
        table.Columns.Add(ColDocumentType, GetType(String))
        table.Columns.Add(ColItemId, GetType(String))
        table.Columns.Add(ColItemName, GetType(String))
        table.Columns.Add(ColStoreName, GetType(String))
        table.Columns.Add(ColAccountName, GetType(String))
        table.Columns.Add(ColIncomingQty, GetType(String))
        table.Columns.Add(ColOutgoingQty, GetType(String))
        table.Columns.Add(ColRunningBalance, GetType(String))
        table.Columns.Add(ColLineValue, GetType(String))
        table.Columns.Add(ColUnitPrice, GetType(String))
        table.Columns.Add(ColCostPrice, GetType(String))
        table.Columns.Add(ColCostValue, GetType(String))
        table.Columns.Add(ColNote, GetType(String))

        For Each line As InventoryMovementReportRow In report.Lines
            ' Null entries in report.Lines are skipped. If every line is null, the table is empty,
            ' and the rendered-row check in ExportCore is bypassed.
            If line Is Nothing Then Continue For

            ' Values are passed by position, so their order must follow the Columns.Add order
            ' above. On an opening-balance row the document id is blank, and the item id is blank
            ' only when the item number is also zero or negative. All quantities and amounts are
            ' formatted with 3 decimals.
            table.Rows.Add(
                line.MovementDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture),
                If(line.IsOpeningBalanceRow, "", SilaResultFormatter.FormatIdentifierValue(line.DocumentId)),
                SilaResultFormatter.NormalizeOutgoingText(line.DocumentReference),
                SilaResultFormatter.NormalizeOutgoingText(line.DocumentType),
                If(line.IsOpeningBalanceRow AndAlso line.ItemNumber <= 0, "", SilaResultFormatter.FormatIdentifierValue(line.ItemNumber)),
                SilaResultFormatter.NormalizeOutgoingText(line.ItemName),
                SilaResultFormatter.NormalizeOutgoingText(line.StoreName),
                SilaResultFormatter.NormalizeOutgoingText(line.AccountName),
                SilaResultFormatter.FormatQuantityValue(line.IncomingQuantity, 3),
                SilaResultFormatter.FormatQuantityValue(line.OutgoingQuantity, 3),
                SilaResultFormatter.FormatQuantityValue(line.RunningBalance, 3),
                SilaResultFormatter.FormatQuantityValue(line.LineValue, 3),
                SilaResultFormatter.FormatQuantityValue(line.UnitPrice, 3),
                SilaResultFormatter.FormatQuantityValue(line.CostPrice, 3),
                SilaResultFormatter.FormatQuantityValue(line.CostValue, 3),
                SilaResultFormatter.NormalizeOutgoingText(line.Note))
        Next

        Return table
    End Function

    ''' <summary>
    ''' Returns a new list on each call, so the RemoveAll calls in ExportCore cannot affect later
    ''' exports. The widths are base values that the layout policy later scales.
    ''' </summary>
    Private Shared Function BuildLayoutColumns() As List(Of SilaGenericTableColumn)
        Return New List(Of SilaGenericTableColumn) From {
            New SilaGenericTableColumn With {.FieldName = ColDate, .Caption = "التاريخ", .Alignment = "center", .Width = 110},
            New SilaGenericTableColumn With {.FieldName = ColDocumentId, .Caption = "الرقم الآلي", .Alignment = "center", .Width = 85},
            New SilaGenericTableColumn With {.FieldName = ColDocumentReference, .Caption = "رقم الفاتورة", .Alignment = "center", .Width = 100},
            New SilaGenericTableColumn With {.FieldName = ColDocumentType, .Caption = "نوع الفاتورة", .Alignment = "center", .Width = 135},
            New SilaGenericTableColumn With {.FieldName = ColItemId, .Caption = "رقم الصنف", .Alignment = "center", .Width = 95},
            New SilaGenericTableColumn With {.FieldName = ColItemName, .Caption = "اسم الصنف", .Alignment = "center", .Width = 210},
            New SilaGenericTableColumn With {.FieldName = ColStoreName, .Caption = "اسم المخزن", .Alignment = "center", .Width = 125},
            New SilaGenericTableColumn With {.FieldName = ColAccountName, .Caption = "اسم الحساب", .Alignment = "center", .Width = 150},
            New SilaGenericTableColumn With {.FieldName = ColIncomingQty, .Caption = "الوارد", .Alignment = "center", .Width = 90},
            New SilaGenericTableColumn With {.FieldName = ColOutgoingQty, .Caption = "الصادر", .Alignment = "center", .Width = 90},
            New SilaGenericTableColumn With {.FieldName = ColRunningBalance, .Caption = "الرصيد", .Alignment = "center", .Width = 95},
            New SilaGenericTableColumn With {.FieldName = ColLineValue, .Caption = "القيمة", .Alignment = "center", .Width = 95},
            New SilaGenericTableColumn With {.FieldName = ColUnitPrice, .Caption = "السعر", .Alignment = "center", .Width = 90},
            New SilaGenericTableColumn With {.FieldName = ColCostPrice, .Caption = "سعر التكلفة", .Alignment = "center", .Width = 95},
            New SilaGenericTableColumn With {.FieldName = ColCostValue, .Caption = "قيمة التكلفة", .Alignment = "center", .Width = 100},
            New SilaGenericTableColumn With {.FieldName = ColNote, .Caption = "ملاحظات", .Alignment = "center", .Width = 170}
        }
    End Function

    ''' <summary>
    ''' The order of steps matters here. Widths are scaled and widened before binding,
    ''' PopulateColumns creates a grid column for each remaining table column, and AddBoundColumn
    ''' then overrides caption, width and appearance per definition. Finally the control is created
    ''' and initialized so its rows exist before the link prints it.
    ''' </summary>
    Private Shared Sub ConfigureGrid(grid As GridControl, view As GridView, dt As DataTable, columns As IList(Of SilaGenericTableColumn), layout As SilaPdfLayoutDecision, Optional logContext As SilaAiLogContext = Nothing)
        Dim dataView As DataView = If(dt Is Nothing, Nothing, dt.DefaultView)
        Dim scaledWidths As Dictionary(Of String, Integer) = SilaReportOutputPolicy.ScaleColumnWidths(columns, layout)
        AdjustLongTextColumnWidths(dt, columns, scaledWidths, layout, logContext)
        ' The grid is never added to a form, so it receives its own BindingContext; otherwise data
        ' binding to the DataView has no binding manager.
        grid.BindingContext = New BindingContext()
        grid.DataSource = dataView
        grid.MainView = view
        grid.Width = layout.TargetTableWidth
        view.GridControl = grid
        view.PopulateColumns()
        view.OptionsBehavior.Editable = False
        view.OptionsSelection.EnableAppearanceFocusedCell = False
        view.OptionsView.ShowGroupPanel = False
        view.OptionsView.ShowIndicator = False
        view.OptionsView.ColumnHeaderAutoHeight = DefaultBoolean.True
        ' ColumnAutoWidth is off, so the widths set per column are kept on screen. In print,
        ' OptionsPrint.AutoWidth then fits the columns to the page.
        view.OptionsView.ColumnAutoWidth = False
        view.OptionsView.RowAutoHeight = True
        view.OptionsPrint.AutoWidth = True
        view.OptionsPrint.PrintHeader = True
        ' UsePrintStyles makes the print output use AppearancePrint, which is why
        ' ApplyBlackAndWhiteAppearance sets both appearance sets. Even and odd row styles are
        ' disabled so no alternating shading appears.
        view.OptionsPrint.UsePrintStyles = True
        view.OptionsPrint.EnableAppearanceEvenRow = False
        view.OptionsPrint.EnableAppearanceOddRow = False
        ' The header row is at least 42 units tall, and any larger height already on the view is
        ' kept. Rows start at 32 and grow through RowAutoHeight when the text wraps.
        view.ColumnPanelRowHeight = Math.Max(view.ColumnPanelRowHeight, 42)
        view.RowHeight = 32
        ApplyBlackAndWhiteAppearance(view, layout)
        ' Only one memo editor is created, and every bound column receives it, so wrapped
        ' multiline text is used in all cells.
        Dim multilineEditor As RepositoryItemMemoEdit = CreateMultilineCellEditor(grid, layout)
        Dim multilineColumns As New List(Of String)()

        For Each definition As SilaGenericTableColumn In columns
            AddBoundColumn(view, definition, scaledWidths, multilineEditor, dt, multilineColumns)
        Next

        ' Forces the control and its data to initialize, even though it is never shown, so
        ' DataRowCount and row heights are valid when CreateDocument runs.
        grid.CreateControl()
        grid.ForceInitialize()
        grid.RefreshDataSource()
        view.RefreshData()
        view.LayoutChanged()
        RecalculateRowHeights(view, logContext, "InventoryMovementReport")

    End Sub

    ''' <summary>
    ''' Sets a white background, black text and borders, and centered wrapping text on the rows and
    ''' headers of both the screen and print appearance sets. Both sets share one row font and one
    ''' header font built from the layout's font name and sizes.
    ''' </summary>
    Private Shared Sub ApplyBlackAndWhiteAppearance(view As GridView, layout As SilaPdfLayoutDecision)
        Dim rowFont As New Font(layout.FontName, layout.CellFontSize, FontStyle.Regular)
        Dim headerFont As New Font(layout.FontName, layout.HeaderFontSize, FontStyle.Bold)

        view.Appearance.Row.BackColor = Color.White
        view.Appearance.Row.ForeColor = Color.Black
        view.Appearance.Row.BorderColor = Color.Black
        view.Appearance.Row.Font = rowFont
        view.Appearance.Row.TextOptions.HAlignment = HorzAlignment.Center
        view.Appearance.Row.TextOptions.VAlignment = VertAlignment.Center
        view.Appearance.Row.TextOptions.WordWrap = WordWrap.Wrap
        ' Trimming is None together with Wrap, so long values wrap onto more lines instead of
        ' being cut with an ellipsis.
        view.Appearance.Row.TextOptions.Trimming = Trimming.None
        view.Appearance.Row.Options.UseBackColor = True
        view.Appearance.Row.Options.UseForeColor = True
        view.Appearance.Row.Options.UseBorderColor = True
        view.Appearance.Row.Options.UseFont = True
        view.Appearance.Row.Options.UseTextOptions = True

        view.Appearance.HeaderPanel.BackColor = Color.White
        view.Appearance.HeaderPanel.ForeColor = Color.Black
        view.Appearance.HeaderPanel.BorderColor = Color.Black
        view.Appearance.HeaderPanel.Font = headerFont
        view.Appearance.HeaderPanel.TextOptions.HAlignment = HorzAlignment.Center
        view.Appearance.HeaderPanel.TextOptions.VAlignment = VertAlignment.Center
        view.Appearance.HeaderPanel.TextOptions.WordWrap = WordWrap.Wrap
        view.Appearance.HeaderPanel.TextOptions.Trimming = Trimming.None
        view.Appearance.HeaderPanel.Options.UseBackColor = True
        view.Appearance.HeaderPanel.Options.UseForeColor = True
        view.Appearance.HeaderPanel.Options.UseBorderColor = True
        view.Appearance.HeaderPanel.Options.UseFont = True
        view.Appearance.HeaderPanel.Options.UseTextOptions = True

        view.AppearancePrint.Row.BackColor = Color.White
        view.AppearancePrint.Row.ForeColor = Color.Black
        view.AppearancePrint.Row.BorderColor = Color.Black
        view.AppearancePrint.Row.Font = rowFont
        view.AppearancePrint.Row.TextOptions.HAlignment = HorzAlignment.Center
        view.AppearancePrint.Row.TextOptions.VAlignment = VertAlignment.Center
        view.AppearancePrint.Row.TextOptions.WordWrap = WordWrap.Wrap
        view.AppearancePrint.Row.TextOptions.Trimming = Trimming.None
        view.AppearancePrint.Row.Options.UseBackColor = True
        view.AppearancePrint.Row.Options.UseForeColor = True
        view.AppearancePrint.Row.Options.UseBorderColor = True
        view.AppearancePrint.Row.Options.UseFont = True
        view.AppearancePrint.Row.Options.UseTextOptions = True

        view.AppearancePrint.HeaderPanel.BackColor = Color.White
        view.AppearancePrint.HeaderPanel.ForeColor = Color.Black
        view.AppearancePrint.HeaderPanel.BorderColor = Color.Black
        view.AppearancePrint.HeaderPanel.Font = headerFont
        view.AppearancePrint.HeaderPanel.TextOptions.HAlignment = HorzAlignment.Center
        view.AppearancePrint.HeaderPanel.TextOptions.VAlignment = VertAlignment.Center
        view.AppearancePrint.HeaderPanel.TextOptions.WordWrap = WordWrap.Wrap
        view.AppearancePrint.HeaderPanel.TextOptions.Trimming = Trimming.None
        view.AppearancePrint.HeaderPanel.Options.UseBackColor = True
        view.AppearancePrint.HeaderPanel.Options.UseForeColor = True
        view.AppearancePrint.HeaderPanel.Options.UseBorderColor = True
        view.AppearancePrint.HeaderPanel.Options.UseFont = True
        view.AppearancePrint.HeaderPanel.Options.UseTextOptions = True
    End Sub

    ''' <summary>
    ''' Reuses the column that PopulateColumns created for the field and adds one only if none
    ''' exists. Because of this, the display order follows the DataTable's column order.
    ''' </summary>
    Private Shared Sub AddBoundColumn(view As GridView, definition As SilaGenericTableColumn, scaledWidths As IDictionary(Of String, Integer), multilineEditor As RepositoryItemMemoEdit, dt As DataTable, multilineFields As IList(Of String))
        If view Is Nothing OrElse definition Is Nothing Then Return

        Dim column = view.Columns.ColumnByFieldName(definition.FieldName)
        If column Is Nothing Then
            column = view.Columns.AddField(definition.FieldName)
        End If

        column.FieldName = definition.FieldName
        column.Visible = True
        ' A column that is still hidden is placed after the currently visible columns. A column
        ' that is already visible keeps the position it has.
        If column.VisibleIndex < 0 Then
            column.VisibleIndex = view.VisibleColumns.Count
        End If
        column.Caption = SilaResultFormatter.NormalizeOutgoingText(definition.Caption)
        ' The width comes from the scaled map when it has the field. Otherwise the definition's
        ' width is used, raised to at least SilaReportOutputPolicy.MinColumnWidth.
        column.Width = If(scaledWidths IsNot Nothing AndAlso scaledWidths.ContainsKey(definition.FieldName), scaledWidths(definition.FieldName), Math.Max(SilaReportOutputPolicy.MinColumnWidth, definition.Width))
        column.OptionsColumn.AllowEdit = False
        column.OptionsColumn.ReadOnly = True
        column.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        column.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        column.AppearanceCell.TextOptions.WordWrap = WordWrap.Wrap
        column.AppearanceCell.TextOptions.Trimming = Trimming.None
        column.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        column.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        column.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap
        column.AppearanceHeader.TextOptions.Trimming = Trimming.None
        column.AppearanceCell.Options.UseTextOptions = True
        column.AppearanceHeader.Options.UseTextOptions = True
        column.OptionsColumn.FixedWidth = False
        ' The field is recorded in multilineFields only when an editor is attached.
        If multilineEditor IsNot Nothing Then
            column.ColumnEdit = multilineEditor
            If multilineFields IsNot Nothing Then
                multilineFields.Add(definition.FieldName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a read-only memo editor whose font follows the layout, or Tahoma 10 when there is no
    ''' layout. It is added to the grid's repository items so columns can use it through ColumnEdit.
    ''' Scroll bars are turned off so none are drawn inside a printed cell.
    ''' </summary>
    Private Shared Function CreateMultilineCellEditor(grid As GridControl, layout As SilaPdfLayoutDecision) As RepositoryItemMemoEdit
        Dim memoEdit As New RepositoryItemMemoEdit()
        memoEdit.Name = "SilaInventoryMovementMemoEdit"
        memoEdit.Appearance.Options.UseFont = True
        memoEdit.Appearance.Options.UseTextOptions = True
        memoEdit.Appearance.Font = New Font(If(layout Is Nothing, "Tahoma", layout.FontName), If(layout Is Nothing, 10.0F, layout.CellFontSize), FontStyle.Regular)
        memoEdit.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        memoEdit.Appearance.TextOptions.VAlignment = VertAlignment.Center
        memoEdit.Appearance.TextOptions.WordWrap = WordWrap.Wrap
        memoEdit.Appearance.TextOptions.Trimming = Trimming.None
        memoEdit.ScrollBars = ScrollBars.None
        If grid IsNot Nothing Then
            grid.RepositoryItems.Add(memoEdit)
        End If
        Return memoEdit
    End Function

    ''' <summary>
    ''' Returns True for the six free-text fields whatever their length. For any other field it
    ''' returns True only when the field maps to an existing table column whose longest normalized
    ''' value has at least 24 characters.
    ''' </summary>
    Private Shared Function ShouldEnableMultilineRenderer(definition As SilaGenericTableColumn, dt As DataTable) As Boolean
        If definition Is Nothing Then Return False

        ' The comparison ignores case and surrounding spaces, so " Note " matches ColNote.
        Dim fieldName As String = If(definition.FieldName, "").Trim().ToLowerInvariant()
        Select Case fieldName
            Case ColItemName, ColDocumentType, ColDocumentReference, ColAccountName, ColStoreName, ColNote
                Return True
        End Select

        Dim sourceColumnName As String = ResolveSourceColumnName(definition.FieldName)
        If dt Is Nothing OrElse sourceColumnName = "" OrElse Not dt.Columns.Contains(sourceColumnName) Then Return False

        Return GetMaxCellLength(dt, sourceColumnName) >= 24
    End Function

    Private Shared Sub RecalculateRowHeights(view As GridView, logContext As SilaAiLogContext, reportModel As String)
        If view Is Nothing Then Return

        ' Setting RowAutoHeight off and back on, then calling LayoutChanged, makes the view
        ' measure row heights again with the final column widths and editor.
        view.OptionsView.RowAutoHeight = False
        view.OptionsView.RowAutoHeight = True
        view.LayoutChanged()
        view.RefreshData()
    End Sub

    ''' <summary>
    ''' Widens columns whose text is long, and always the item-name and document-type columns, by
    ''' raising their entries in scaledWidths. If any column qualified, it then shrinks all widths
    ''' back into the layout's table width.
    ''' </summary>
    Private Shared Sub AdjustLongTextColumnWidths(dt As DataTable, columns As IList(Of SilaGenericTableColumn), scaledWidths As IDictionary(Of String, Integer), layout As SilaPdfLayoutDecision, logContext As SilaAiLogContext)
        If dt Is Nothing OrElse columns Is Nothing OrElse scaledWidths Is Nothing Then Return

        Dim resizedColumns As New List(Of Object)
        For Each definition As SilaGenericTableColumn In columns
            If definition Is Nothing OrElse String.IsNullOrWhiteSpace(definition.FieldName) Then Continue For

            Dim sourceColumnName As String = ResolveSourceColumnName(definition.FieldName)
            If sourceColumnName = "" OrElse Not dt.Columns.Contains(sourceColumnName) Then Continue For

            Dim maxLength As Integer = GetMaxCellLength(dt, sourceColumnName)
            ' Numeric columns also enter this branch when a value has 24 or more characters. No
            ' case below matches them, so their width stays the same, but they still count as
            ' resized and trigger normalization.
            If maxLength >= 24 OrElse definition.FieldName = ColItemName OrElse definition.FieldName = ColDocumentType Then
                Dim currentWidth As Integer = If(scaledWidths.ContainsKey(definition.FieldName), scaledWidths(definition.FieldName), definition.Width)
                Dim targetWidth As Integer = currentWidth

                Select Case definition.FieldName
                    Case ColItemName
                        ' Example: the item name has a scaled width of 180 and its longest value
                        ' is 50 characters. Since 50 is at least 45, the target is Max(180, 360),
                        ' which is 360. A longest value of 30 characters would give 320.
                        targetWidth = Math.Max(currentWidth, If(maxLength >= 45, 360, 320))
                    Case ColDocumentType
                        targetWidth = Math.Max(currentWidth, 180)
                    Case ColDocumentReference
                        targetWidth = Math.Max(currentWidth, 180)
                    Case ColAccountName
                        targetWidth = Math.Max(currentWidth, 180)
                    Case ColStoreName
                        targetWidth = Math.Max(currentWidth, 150)
                    Case ColNote
                        targetWidth = Math.Max(currentWidth, If(maxLength >= 45, 280, 220))
                End Select

                ' Widths are only ever increased here; a column already wider than its target
                ' keeps its current width.
                If targetWidth > currentWidth Then
                    scaledWidths(definition.FieldName) = targetWidth
                End If

                ' The list is used only through its count, which decides whether
                ' NormalizeWidthBudget runs.
                resizedColumns.Add(New Dictionary(Of String, Object) From {
                    {"field_name", definition.FieldName},
                    {"caption", definition.Caption},
                    {"max_length", maxLength},
                    {"applied_width", If(scaledWidths.ContainsKey(definition.FieldName), scaledWidths(definition.FieldName), targetWidth)}
                })
            End If
        Next

        If resizedColumns.Count > 0 Then
            NormalizeWidthBudget(scaledWidths, layout)
        End If
    End Sub

    ''' <summary>
    ''' Scales every width down in proportion when the sum exceeds layout.TargetTableWidth, and
    ''' leaves the widths unchanged when the sum fits. All widths except the last are floored, and
    ''' the last one takes the remaining space, so rounding loss does not shrink the table.
    ''' </summary>
    Private Shared Sub NormalizeWidthBudget(scaledWidths As IDictionary(Of String, Integer), layout As SilaPdfLayoutDecision)
        If scaledWidths Is Nothing OrElse layout Is Nothing Then Return
        If scaledWidths.Count = 0 Then Return

        ' The per-column minimum comes from the policy and depends on how many columns share the
        ' width. Each width is raised to at least this value.
        Dim effectiveMinWidth As Integer = SilaReportOutputPolicy.ResolveEffectiveMinColumnWidth(layout, scaledWidths.Count)
        Dim totalWidth As Integer = 0
        For Each entry As KeyValuePair(Of String, Integer) In scaledWidths
            totalWidth += entry.Value
        Next
        If totalWidth <= layout.TargetTableWidth Then Return

        Dim orderedKeys As List(Of String) = New List(Of String)(scaledWidths.Keys)
        ' Example: widths 300, 200 and 500 sum to 1000, and the target is 800, so the factor is
        ' 0.8. The first two become 240 and 160, and the last becomes 800 - 400 = 400, provided no
        ' width falls below the minimum.
        Dim factor As Decimal = CDec(layout.TargetTableWidth) / CDec(totalWidth)
        Dim running As Integer = 0

        For index As Integer = 0 To orderedKeys.Count - 1
            Dim key As String = orderedKeys(index)
            Dim normalizedWidth As Integer
            ' The last key in enumeration order gets TargetTableWidth minus the sum of the earlier
            ' widths, and it is still raised to the minimum. When minimums raise earlier columns,
            ' the total can therefore still exceed the target.
            If index = orderedKeys.Count - 1 Then
                normalizedWidth = Math.Max(effectiveMinWidth, layout.TargetTableWidth - running)
            Else
                normalizedWidth = Convert.ToInt32(Math.Floor(CDec(scaledWidths(key)) * factor))
                normalizedWidth = Math.Max(effectiveMinWidth, normalizedWidth)
                running += normalizedWidth
            End If
            scaledWidths(key) = normalizedWidth
        Next

    End Sub

    ''' <summary>
    ''' Maps a field name, ignoring case and surrounding spaces, to its canonical column constant.
    ''' An unknown name, an empty string or Nothing returns "", which the callers treat as having no
    ''' source column.
    ''' </summary>
    Private Shared Function ResolveSourceColumnName(fieldName As String) As String
        Select Case If(fieldName, "").Trim().ToLowerInvariant()
            Case ColDate : Return ColDate
            Case ColDocumentId : Return ColDocumentId
            Case ColItemId : Return ColItemId
            Case ColItemName : Return ColItemName
            Case ColDocumentType : Return ColDocumentType
            Case ColDocumentReference : Return ColDocumentReference
            Case ColAccountName : Return ColAccountName
            Case ColStoreName : Return ColStoreName
            Case ColIncomingQty : Return ColIncomingQty
            Case ColOutgoingQty : Return ColOutgoingQty
            Case ColRunningBalance : Return ColRunningBalance
            Case ColLineValue : Return ColLineValue
            Case ColUnitPrice : Return ColUnitPrice
            Case ColCostPrice : Return ColCostPrice
            Case ColCostValue : Return ColCostValue
            Case ColNote : Return ColNote
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Returns the length in characters of the longest normalized value in the column, skipping
    ''' DBNull cells. It returns 0 when the table or column is missing or the table has no rows.
    ''' </summary>
    Private Shared Function GetMaxCellLength(dt As DataTable, columnName As String) As Integer
        If dt Is Nothing OrElse String.IsNullOrWhiteSpace(columnName) OrElse Not dt.Columns.Contains(columnName) Then Return 0

        Dim maxLength As Integer = 0
        For Each row As DataRow In dt.Rows
            If row Is Nothing OrElse row(columnName) Is Nothing OrElse row(columnName) Is DBNull.Value Then Continue For
            Dim value As String = SilaResultFormatter.NormalizeOutgoingText(Convert.ToString(row(columnName), CultureInfo.InvariantCulture))
            maxLength = Math.Max(maxLength, value.Length)
        Next

        Return maxLength
    End Function

    ''' <summary>
    ''' Returns the table's column names in column order, or an empty list when the table or its
    ''' column collection is Nothing.
    ''' </summary>
    Private Shared Function GetColumnNames(table As DataTable) As List(Of String)
        Dim names As New List(Of String)()
        If table Is Nothing OrElse table.Columns Is Nothing Then Return names

        For Each column As DataColumn In table.Columns
            If column IsNot Nothing Then
                names.Add(column.ColumnName)
            End If
        Next

        Return names
    End Function

    ''' <summary>
    ''' Draws up to three rows of three bordered cells centered under the grid. Each row shows the
    ''' quantity totals and balance, then the value totals or a note that values are unavailable,
    ''' then the cost totals when costs are available.
    ''' </summary>
    Private Shared Sub DrawMovementTotalsFooter(e As CreateAreaEventArgs, report As SilaInventoryMovementReport, layout As SilaPdfLayoutDecision, logContext As SilaAiLogContext)
        If e Is Nothing OrElse report Is Nothing Then Return

        Dim pageWidth As Single = e.Graph.ClientPageSize.Width
        ' Example: TargetTableWidth 1000 times 0.78 is 780, which lies within the 650 to 860
        ' range, so the table is 780 wide. It is then limited to the page width minus 20, and each
        ' cell is 780 / 3 = 260.
        Dim tableWidth As Single = If(layout Is Nothing, Math.Min(820.0F, pageWidth - 20.0F), Math.Min(860.0F, Math.Max(650.0F, layout.TargetTableWidth * 0.78F)))
        tableWidth = Math.Min(tableWidth, pageWidth - 20.0F)
        Dim tableLeft As Single = Math.Max(10.0F, (pageWidth - tableWidth) / 2.0F)
        Dim currentY As Single = 8.0F
        Dim footerHeight As Single = 32.0F
        Dim rowGap As Single = 6.0F
        Dim footerFontName As String = If(layout Is Nothing, "Tahoma", layout.FontName)
        Dim footerFont As New Font(footerFontName, 10.0F, FontStyle.Bold)
        Dim regularFont As New Font(footerFontName, 10.0F, FontStyle.Regular)
        Dim balanceFont As New Font(footerFontName, 11.0F, FontStyle.Bold)
        Dim cellWidth As Single = tableWidth / 3.0F

        ' Cells are placed from right to left to match the RTL grid. The incoming total is at
        ' tableLeft plus two cell widths, the outgoing total is in the middle, and the balance is
        ' in the leftmost cell.
        DrawFooterCell(e, "إجمالي الوارد" & vbCrLf & SilaResultFormatter.FormatQuantityValue(report.TotalIncomingQuantity, 3), tableLeft + (cellWidth * 2), currentY, cellWidth, footerHeight * 1.35F, regularFont, False)
        DrawFooterCell(e, String.Concat("إجمالي الصادر", vbCrLf, SilaResultFormatter.FormatQuantityValue(report.TotalOutgoingQuantity, 3)), tableLeft + cellWidth, currentY, cellWidth, footerHeight * 1.35F, regularFont, False)
        ' When the report was truncated, the balance label changes to show that it is the balance
        ' at the last listed movement rather than a final balance.
        DrawFooterCell(e, String.Concat(If(report.WasTruncated, "الرصيد عند آخر حركة معروضة", "الرصيد النهائي"), vbCrLf, SilaResultFormatter.FormatQuantityValue(report.FinalBalance, 3)), tableLeft, currentY, cellWidth, footerHeight * 1.35F, balanceFont, False)
        ' The first row is 32 * 1.35 = 43.2 units tall, so with the 6-unit gap the second row
        ' starts at 8 + 43.2 + 6 = 57.2.
        currentY += (footerHeight * 1.35F) + rowGap

        If report.ValuesAvailable Then
            DrawFooterCell(e, "إجمالي قيمة الوارد" & vbCrLf & SilaResultFormatter.FormatQuantityValue(report.TotalIncomingValue, 3), tableLeft + (cellWidth * 2), currentY, cellWidth, footerHeight * 1.25F, regularFont, False)
            DrawFooterCell(e, "إجمالي قيمة الصادر" & vbCrLf & SilaResultFormatter.FormatQuantityValue(report.TotalOutgoingValue, 3), tableLeft + cellWidth, currentY, cellWidth, footerHeight * 1.25F, regularFont, False)
            DrawFooterCell(e, "فرق القيمة" & vbCrLf & SilaResultFormatter.FormatQuantityValue(report.NetValue, 3), tableLeft, currentY, cellWidth, footerHeight * 1.25F, footerFont, False)
        Else
            ' When values are missing, one full-width cell replaces the three value cells, so this
            ' row always takes vertical space.
            DrawFooterCell(e, "القيمة غير مكتملة في المصدر؛ لم تُحسب قيمة بديلة", tableLeft, currentY, tableWidth, footerHeight * 1.25F, footerFont, False)
        End If
        currentY += (footerHeight * 1.25F) + rowGap

        If report.CostsAvailable Then
            DrawFooterCell(e, "إجمالي تكلفة الوارد" & vbCrLf & SilaResultFormatter.FormatQuantityValue(report.TotalIncomingCost, 3), tableLeft + (cellWidth * 2), currentY, cellWidth, footerHeight * 1.25F, regularFont, False)
            DrawFooterCell(e, "إجمالي تكلفة الصادر" & vbCrLf & SilaResultFormatter.FormatQuantityValue(report.TotalOutgoingCost, 3), tableLeft + cellWidth, currentY, cellWidth, footerHeight * 1.25F, regularFont, False)
            DrawFooterCell(e, "فرق التكلفة" & vbCrLf & SilaResultFormatter.FormatQuantityValue(report.NetCost, 3), tableLeft, currentY, cellWidth, footerHeight * 1.25F, footerFont, False)
        End If
    End Sub

    ''' <summary>
    ''' Draws one bordered string brick with centered text. headerCell chooses a WhiteSmoke
    ''' background instead of White; every call in this class passes False.
    ''' </summary>
    Private Shared Sub DrawFooterCell(e As CreateAreaEventArgs, text As String, x As Single, y As Single, width As Single, height As Single, font As Font, headerCell As Boolean)
        Dim brick = e.Graph.DrawString(SilaResultFormatter.NormalizeOutgoingText(text), Color.Black, New RectangleF(x, y, width, height), BorderSide.All)
        brick.Font = font
        brick.BackColor = If(headerCell, Color.WhiteSmoke, Color.White)
        brick.StringFormat = New BrickStringFormat(StringAlignment.Center)
    End Sub

    ''' <summary>
    ''' Stacks the header text in a single brick drawn inside the top margin. The lines are the
    ''' title (or a fixed Arabic fallback), the optional subtitle, an item line, the opening
    ''' balance, and a note when results were truncated.
    ''' </summary>
    Private Shared Sub DrawHeader(e As CreateAreaEventArgs, report As SilaInventoryMovementReport, layout As SilaPdfLayoutDecision)
        Dim lines As New List(Of String)()
        lines.Add(If(String.IsNullOrWhiteSpace(report.Title), "كشف حركة الصنف", report.Title))
        If Not String.IsNullOrWhiteSpace(report.Subtitle) Then
            lines.Add(report.Subtitle)
        End If
        ' Example: SelectedItemId 57 with the name "Bolt" gives the formatted id, then " - Bolt".
        ' An id alone gives just the id, and a name with no positive id gives just the name.
        If report.SelectedItemId > 0 OrElse Not String.IsNullOrWhiteSpace(report.SelectedItemName) Then
            Dim itemLine = report.SelectedItemName
            If report.SelectedItemId > 0 Then
                itemLine = SilaResultFormatter.FormatIdentifierValue(report.SelectedItemId) & If(itemLine = "", "", " - " & itemLine)
            End If
            lines.Add("الصنف: " & SilaResultFormatter.NormalizeOutgoingText(itemLine))
        End If
        lines.Add(String.Concat("الرصيد الافتتاحي: ", SilaResultFormatter.FormatQuantityValue(report.OpeningBalance, 3)))
        If report.WasTruncated Then
            lines.Add("تم تطبيق حد الأمان على النتائج")
        End If

        ' The brick starts at (10, 8), is 90 units tall, and is as wide as the layout's table
        ' width, or 1080 without a layout, so it fits inside the 110-unit top margin. Text beyond
        ' that height is not given more space.
        Dim brick = e.Graph.DrawString(String.Join(vbCrLf, lines.ToArray()), Color.Black, New RectangleF(10, 8, CSng(If(layout Is Nothing, 1080, layout.TargetTableWidth)), 90), BorderSide.None)
        brick.Font = New Font(If(layout Is Nothing, "Tahoma", layout.FontName), If(layout Is Nothing, 13, layout.TitleFontSize), FontStyle.Bold)
        brick.StringFormat = New BrickStringFormat(StringAlignment.Center)
    End Sub

    ''' <summary>
    ''' A null report gives a caption built from an empty title.
    ''' </summary>
    Private Shared Function BuildCaption(report As SilaInventoryMovementReport) As String
        Return SilaResultFormatter.CleanTelegramReportCaption(If(report Is Nothing, "", report.Title))
    End Function

    ''' <summary>
    ''' Builds "item_movement_&lt;slug&gt;.pdf", where the slug is tried from the item name, then
    ''' the report's item id, then the query plan's item id, and finally "report". Example: a name
    ''' with no Latin letters or digits slugifies to "", so SelectedItemId 57 gives
    ''' "item_movement_id57.pdf".
    ''' </summary>
    Private Shared Function BuildFileName(report As SilaInventoryMovementReport, plan As SilaQueryPlan) As String
        Dim itemSlug As String = Slugify(If(report.SelectedItemName, ""))
        If itemSlug = "" AndAlso report.SelectedItemId > 0 Then
            itemSlug = "id" & report.SelectedItemId.ToString(CultureInfo.InvariantCulture)
        End If
        If itemSlug = "" AndAlso plan IsNot Nothing AndAlso plan.Entities IsNot Nothing AndAlso plan.Entities.Item IsNot Nothing Then
            If plan.Entities.Item.Id.HasValue Then
                itemSlug = "id" & plan.Entities.Item.Id.Value.ToString(CultureInfo.InvariantCulture)
            End If
        End If
        If itemSlug = "" Then itemSlug = "report"
        Return "item_movement_" & itemSlug & ".pdf"
    End Function

    ''' <summary>
    ''' Lowercases the text, turns each run of characters other than a-z and 0-9 into a single
    ''' underscore, trims underscores at both ends, and cuts the result to 32 characters. Example: "
    ''' Steel Pipe 2in " becomes "steel_pipe_2in". Text made only of other scripts becomes "".
    ''' </summary>
    Private Shared Function Slugify(value As String) As String
        Dim normalized As String = If(value, "").Trim().ToLowerInvariant()
        If normalized = "" Then Return ""

        normalized = Regex.Replace(normalized, "[^a-z0-9]+", "_")
        normalized = Regex.Replace(normalized, "_{2,}", "_").Trim("_"c)
        ' After the cut, underscores are trimmed again, because the 32-character cut can end on an
        ' underscore.
        If normalized.Length > 32 Then
            normalized = normalized.Substring(0, 32).Trim("_"c)
        End If
        Return normalized
    End Function

End Class
