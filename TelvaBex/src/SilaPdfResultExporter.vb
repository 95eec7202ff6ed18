' Turns a tabular report model into a PDF file and returns the file's path, display name and
' caption. Export checks the model, then runs ExportCore on a dedicated STA thread and waits for
' it. ExportCore copies the report into a string-typed DataTable and fills in default footer
' totals when none are supplied. It then binds a DevExpress GridView, styles it, and prints it
' through a PrintableComponentLink whose header and footer areas are drawn by the Draw* methods.
' Column widths start from SilaReportOutputPolicy, are widened for long-text columns, and are
' scaled back to the layout's target table width.
Imports System.Data
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports DevExpress.Drawing.Printing
Imports DevExpress.Printing.Core
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrintingLinks

''' <summary>
''' Holds only shared members, and the private constructor prevents instances. No per-instance state
''' exists; the only state handed between steps is the report object, the built DataTable and the
''' width dictionary passed along the call chain.
''' </summary>
Public NotInheritable Class SilaPdfResultExporter
    ''' <summary>
    ''' Name of the hidden DataTable column that carries each row's kind to the RowStyle handler. It
    ''' must not collide with a report FieldName, or BuildExportTable's second Add of the same name
    ''' fails.
    ''' </summary>
    Private Const InternalRowKindColumn As String = "__SilaRowKind"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Computed on every read from RuntimeBasePath, so the folder follows wherever the assembly or
    ''' application is running from.
    ''' </summary>
    Public Shared ReadOnly Property PdfFolderPath As String
        Get
            Return Path.Combine(RuntimeBasePath(), "PdfResults")
        End Get
    End Property

    ''' <summary>
    ''' Convenience overload that first projects the query plan and raw rows into a generic table
    ''' report. It then applies the same validation, threading and error handling as the report
    ''' overload.
    ''' </summary>
    Public Shared Function Export(plan As SilaQueryPlan, dt As DataTable, Optional logContext As SilaAiLogContext = Nothing) As SilaPdfExportResult
        Return Export(SilaGenericTableReportBuilder.Build(plan, dt, logContext), logContext)
    End Function

    ''' <summary>
    ''' Returns Nothing without logging when the report, its column list or its row list is missing.
    ''' Rendering failures are different: they are caught, logged and also returned as Nothing, so
    ''' callers only ever see a result or Nothing and never an exception from rendering.
    ''' </summary>
    Public Shared Function Export(report As SilaGenericTableReport, Optional logContext As SilaAiLogContext = Nothing) As SilaPdfExportResult
        If report Is Nothing OrElse report.Columns Is Nothing OrElse report.Rows Is Nothing Then
            Return Nothing
        End If

        ' An empty column or row list yields no file at all rather than a blank PDF.
        If report.Columns.Count = 0 OrElse report.Rows.Count = 0 Then
            Return Nothing
        End If

        ' These locals are captured by the worker lambda and read only after Join, so the caller
        ' sees either the result or the exception thrown inside the thread.
        Dim workerResult As SilaPdfExportResult = Nothing
        Dim workerException As Exception = Nothing
        ' The grid and printing objects are WinForms controls, so they are created on a new thread
        ' whose apartment state is set to STA before Start. This keeps the export independent of
        ' the caller's thread model.
        Dim worker As New Thread(
            Sub()
                Try
                    workerResult = ExportCore(report, logContext)
                Catch ex As Exception
                    workerException = ex
                End Try
            End Sub)
        worker.IsBackground = True
        ' SetApartmentState must be called before Start; calling it after the thread has started
        ' throws.
        worker.SetApartmentState(ApartmentState.STA)
        worker.Start()
        ' Join blocks the caller until the PDF is fully written, so Export is synchronous despite
        ' using a thread.
        worker.Join()

        ' Any exception from ExportCore lands here, including the explicit zero-rendered-rows
        ' check and file I/O errors. It is written to the runtime log with its full stack trace
        ' instead of being rethrown.
        If workerException IsNot Nothing Then
            SilaAiRuntimeLogger.WriteRuntimeEvent(
                "PDF_GENERATION_FAILED",
                "تعذر توليد ملف PDF.",
                New Dictionary(Of String, Object) From {
                    {"report_title", report.Title},
                    {"file_name", report.FileName},
                    {"exception_message", workerException.Message},
                    {"stacktrace", workerException.ToString()}
                })
            Return Nothing
        End If

        Return workerResult
    End Function

    ''' <summary>
    ''' Tries several sources for the application directory in order: the assembly file location,
    ''' then Application.StartupPath, then the AppDomain base directory, then the current directory.
    ''' The first non-blank value wins.
    ''' </summary>
    Private Shared Function RuntimeBasePath() As String
        Dim basePath = ""

        Try
            ' Assembly.Location can be empty, for example when the assembly is loaded from bytes,
            ' which is why the blank check and the later fallbacks exist.
            Dim assemblyLocation = GetType(SilaPdfResultExporter).Assembly.Location
            If Not String.IsNullOrWhiteSpace(assemblyLocation) Then
                basePath = Path.GetDirectoryName(assemblyLocation)
            End If
        Catch
        End Try

        If String.IsNullOrWhiteSpace(basePath) Then
            Try
                basePath = Application.StartupPath
            Catch
            End Try
        End If

        If String.IsNullOrWhiteSpace(basePath) Then
            basePath = AppDomain.CurrentDomain.BaseDirectory
        End If

        If String.IsNullOrWhiteSpace(basePath) Then
            basePath = Environment.CurrentDirectory
        End If

        ' GetFullPath turns a relative fallback such as the current directory into an absolute
        ' path before it is combined with the folder name.
        Return Path.GetFullPath(basePath)
    End Function

    ''' <summary>
    ''' Must run on an STA thread, which is why it is only reached through Export. The steps are
    ''' ordered: footer items are resolved before the link subscribes to the footer area, and the
    ''' grid is fully configured before CreateDocument renders it.
    ''' </summary>
    Private Shared Function ExportCore(report As SilaGenericTableReport, logContext As SilaAiLogContext) As SilaPdfExportResult
        ' CreateDirectory does nothing if the folder already exists, so it is safe to call on
        ' every export.
        Directory.CreateDirectory(PdfFolderPath)

        Dim title = If(String.IsNullOrWhiteSpace(report.Title), "نتيجة الاستعلام", report.Title)
        Dim originalFileName = If(String.IsNullOrWhiteSpace(report.FileName), "sila_result.pdf", report.FileName)
        ' A short random suffix keeps concurrent or repeated exports from overwriting each other.
        ' For example, "sales.pdf" becomes "sales_" plus the first 8 hex characters of a new GUID
        ' plus ".pdf". The unsuffixed name is still returned as DocumentFileName.
        Dim filePath = Path.Combine(PdfFolderPath, Path.GetFileNameWithoutExtension(originalFileName) & "_" & Guid.NewGuid().ToString("N").Substring(0, 8) & Path.GetExtension(originalFileName))
        Dim dt = BuildExportTable(report)
        ' The layout decision supplies orientation, fonts and the target table width that later
        ' drive the column widths, header, footer and memo editor.
        Dim layout = SilaReportOutputPolicy.ResolvePdfLayout(report.Columns, False, logContext)
        ' EnsureFooterItems may add computed totals to report.FooterItems. It has to run before
        ' the check at the footer subscription below, or those totals would never be drawn.
        If Not report.SuppressFooter Then
            EnsureFooterItems(report, logContext)
        End If

        Using printSystem As New PrintingSystem()
            Using grid As New GridControl()
                Using view As New GridView(grid)
                    ' Widths, styling, editors and row heights are all applied here, before the
                    ' grid is attached to the link and rendered.
                    ConfigureGrid(grid, view, dt, report.Columns, layout, logContext, report.EmphasizeLastRow, report.UseGrayHeader)

                    Using link As New PrintableComponentLink(printSystem)
                        link.Component = grid
                        link.PaperKind = DXPaperKind.A4
                        link.Landscape = layout.Landscape
                        link.RightToLeftLayout = True
                        ' The top margin is large enough to hold the header rectangle that
                        ' DrawHeader places at y 8 with height 84. The bottom margin stays small
                        ' because totals are drawn in the report footer area, not the page margin.
                        link.Margins.Top = 105
                        link.Margins.Bottom = 25
                        link.Margins.Left = 20
                        link.Margins.Right = 20
                        ' The header handler runs for each page's marginal header area, so the
                        ' title and subtitle repeat on every page.
                        AddHandler link.CreateMarginalHeaderArea, Sub(sender, e) DrawHeader(e, report, layout)
                        ' The footer area is only subscribed when there is something to draw. This
                        ' includes items added a moment earlier by EnsureFooterItems.
                        If report.FooterItems IsNot Nothing AndAlso report.FooterItems.Count > 0 Then
                            AddHandler link.CreateReportFooterArea, Sub(sender, e) DrawTotalsFooter(e, report, layout, logContext)
                        End If

                        ' Rendering happens here, so RowStyle handlers, widths and heights set in
                        ' ConfigureGrid take effect at this point.
                        link.CreateDocument()

                        ' A non-empty table that produced zero rendered rows throws. Export then
                        ' logs the failure and returns Nothing instead of sending a PDF that shows
                        ' only headers.
                        Dim renderedRows = view.DataRowCount
                        If dt.Rows.Count > 0 AndAlso renderedRows <= 0 Then
                            Throw New InvalidOperationException("PDF renderer did not render any rows from the projected report model.")
                        End If

                        Dim options As New PdfExportOptions()
                        options.DocumentOptions.Author = "SILA Bot"
                        options.DocumentOptions.Title = title
                        options.DocumentOptions.Subject = "SILA Telegram Bot Result"

                        link.ExportToPdf(filePath, options)
                    End Using
                End Using
            End Using
        End Using

        ' Caption falls back to the resolved title when report.Caption is Nothing, and is then
        ' passed through the formatter before being returned.
        Return New SilaPdfExportResult() With {
            .DocumentPath = filePath,
            .DocumentFileName = originalFileName,
            .DocumentCaption = SilaResultFormatter.CleanTelegramReportCaption(If(report.Caption, title)),
            .Title = title
        }
    End Function

    ''' <summary>
    ''' Builds a table with one String column per report column that has a usable FieldName, plus
    ''' the hidden row-kind column. All values are text, so the grid prints exactly what the
    ''' formatter produced.
    ''' </summary>
    Private Shared Function BuildExportTable(report As SilaGenericTableReport) As DataTable
        Dim table As New DataTable("SilaGenericTableReport")
        ' Maps each table column position back to its index in report.Columns. Skipped definitions
        ' would otherwise shift cells. For example, columns [A, Nothing, C] give table columns A
        ' and C with cellIndexes [0, 2], so C reads Cells(2).
        Dim cellIndexes As New List(Of Integer)()
        Dim columnIndex = -1
        For Each column In report.Columns
            columnIndex += 1
            ' Null definitions and blank field names are dropped. A repeated field name makes
            ' DataTable.Columns.Add throw, which surfaces as a logged export failure.
            If column Is Nothing OrElse String.IsNullOrWhiteSpace(column.FieldName) Then Continue For
            table.Columns.Add(column.FieldName, GetType(String))
            cellIndexes.Add(columnIndex)
        Next

        ' Captured before the internal column is added, so the loop below fills only the visible
        ' columns and the row kind goes in the last slot.
        Dim visibleColumnCount = table.Columns.Count
        table.Columns.Add(InternalRowKindColumn, GetType(String))

        For Each rowDefinition In report.Rows
            If rowDefinition Is Nothing Then Continue For
            ' The array size is the total column count, which includes the internal row-kind
            ' column.
            Dim values(table.Columns.Count - 1) As Object
            For i = 0 To visibleColumnCount - 1
                Dim cellIndex = cellIndexes(i)
                If rowDefinition.Cells IsNot Nothing AndAlso cellIndex < rowDefinition.Cells.Count Then
                    values(i) = SilaResultFormatter.NormalizeOutgoingText(rowDefinition.Cells(cellIndex))
                Else
                    ' Rows with fewer cells than the column list, or with no cell list, show "-"
                    ' instead of an empty cell.
                    values(i) = "-"
                End If
            Next
            ' Blank row kinds are stored as "normal", which ApplyGenericRowKindStyles leaves
            ' unstyled. Other kinds are trimmed here and lower-cased when read.
            values(visibleColumnCount) = If(String.IsNullOrWhiteSpace(rowDefinition.RowKind), "normal", rowDefinition.RowKind.Trim())
            table.Rows.Add(values)
        Next

        Return table
    End Function

    ''' <summary>
    ''' Widths are finalized before binding, then the view is bound, styled and given per-column
    ''' settings. Finally the control is forced to initialize so the view has its data rows and
    ''' layout before the print link renders it.
    ''' </summary>
    Private Shared Sub ConfigureGrid(grid As GridControl, view As GridView, dt As DataTable, columns As IList(Of SilaGenericTableColumn), layout As SilaPdfLayoutDecision, Optional logContext As SilaAiLogContext = Nothing, Optional emphasizeLastRow As Boolean = False, Optional useGrayHeader As Boolean = False)
        Dim dataSource = If(dt Is Nothing, Nothing, dt.DefaultView)
        ' This dictionary is changed in place by AdjustLongTextColumnWidths and
        ' NormalizeWidthBudget, and then read by ResolveWidth for each column.
        Dim scaledWidths = SilaReportOutputPolicy.ScaleColumnWidths(columns, layout)
        AdjustLongTextColumnWidths(dt, columns, scaledWidths, layout, logContext)
        LogOnePageWidthStrategy(columns, scaledWidths, layout, logContext, "GenericTableReport")

        ' A fresh BindingContext lets the grid bind to the DataView even though it is never placed
        ' on a form.
        grid.BindingContext = New BindingContext()
        grid.DataSource = dataSource
        grid.MainView = view
        grid.Width = layout.TargetTableWidth
        view.GridControl = grid
        ' PopulateColumns creates a column for every DataTable column, including the internal
        ' row-kind column that is hidden right after styling.
        view.PopulateColumns()

        view.OptionsBehavior.Editable = False
        view.OptionsSelection.EnableAppearanceFocusedCell = False
        view.OptionsView.ShowGroupPanel = False
        view.OptionsView.ShowIndicator = False
        view.OptionsView.ColumnHeaderAutoHeight = DevExpress.Utils.DefaultBoolean.True
        ' Automatic column fitting is turned off on screen so the explicit widths set below are
        ' kept. Print AutoWidth then fits the printed table to the page.
        view.OptionsView.ColumnAutoWidth = False
        view.OptionsView.RowAutoHeight = True
        view.OptionsPrint.AutoWidth = True
        view.OptionsPrint.PrintHeader = True
        ' With print styles enabled, printing uses AppearancePrint. That is why
        ' ApplyBlackAndWhiteAppearance sets both the screen and print appearances.
        view.OptionsPrint.UsePrintStyles = True
        view.OptionsPrint.EnableAppearanceEvenRow = False
        view.OptionsPrint.EnableAppearanceOddRow = False
        ' Keeps header rows at least 42 units tall, never lowering a larger default.
        view.ColumnPanelRowHeight = Math.Max(view.ColumnPanelRowHeight, 42)
        view.RowHeight = 32

        ApplyBlackAndWhiteAppearance(view, layout, useGrayHeader)
        ' Must follow PopulateColumns, because the internal column exists only after it. Hiding it
        ' keeps the row kind available to GetRowCellValue without printing it.
        HideInternalColumns(view)
        ApplyGenericRowKindStyles(view, layout, logContext)
        ' This handler is subscribed after the row-kind handler. For the last data row its gray
        ' fill is applied after any row-kind styling, so a "total" row placed last looks the same
        ' either way.
        If emphasizeLastRow Then
            AddHandler view.RowStyle, Sub(sender, e)
                                          ' DataRowCount - 1 is the handle of the last data row.
                                          ' Negative handles belong to non-data rows and are
                                          ' skipped.
                                          If e IsNot Nothing AndAlso e.RowHandle >= 0 AndAlso view IsNot Nothing AndAlso e.RowHandle = view.DataRowCount - 1 Then
                                              e.Appearance.BackColor = Color.FromArgb(176, 176, 176)
                                              e.Appearance.ForeColor = Color.Black
                                              e.Appearance.Font = New Font(layout.FontName, layout.CellFontSize, FontStyle.Regular)
                                              e.Appearance.Options.UseBackColor = True
                                              e.Appearance.Options.UseForeColor = True
                                              e.Appearance.Options.UseFont = True
                                              e.HighPriority = True
                                          End If
                                      End Sub
        End If

        ' A single memo editor instance is shared by all columns. CreateMultilineCellEditor always
        ' returns an object, so every column in the list below gets it, giving wrapped cell text.
        Dim cellEditor As RepositoryItemMemoEdit = CreateMultilineCellEditor(grid, layout)
        Dim longTextColumns As New List(Of String)()

        If columns IsNot Nothing Then
            For Each column In columns
                If column Is Nothing Then Continue For
                ' Columns created by PopulateColumns are reused. AddField covers a definition
                ' whose field name did not reach the DataTable, such as a second definition with
                ' the same name.
                Dim targetColumn = view.Columns.ColumnByFieldName(column.FieldName)
                If targetColumn Is Nothing Then
                    targetColumn = view.Columns.AddField(column.FieldName)
                End If

                targetColumn.FieldName = column.FieldName
                targetColumn.Visible = True
                ' A column that was hidden or newly added gets the next free visible position,
                ' appending it after the columns already shown.
                If targetColumn.VisibleIndex < 0 Then
                    targetColumn.VisibleIndex = view.VisibleColumns.Count
                End If

                ' Header captions come from the definitions, not from the DataTable column names
                ' that PopulateColumns used.
                targetColumn.Caption = SilaResultFormatter.NormalizeOutgoingText(column.Caption)
                targetColumn.Width = ResolveWidth(scaledWidths, column)
                targetColumn.OptionsColumn.AllowEdit = False
                targetColumn.OptionsColumn.ReadOnly = True
                Dim horizontalAlignment = ResolveHorizontalAlignment(column.Alignment)
                targetColumn.AppearanceCell.TextOptions.HAlignment = horizontalAlignment
                targetColumn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
                targetColumn.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
                targetColumn.AppearanceCell.TextOptions.Trimming = DevExpress.Utils.Trimming.None
                targetColumn.AppearanceHeader.TextOptions.HAlignment = horizontalAlignment
                targetColumn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
                targetColumn.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
                targetColumn.AppearanceHeader.TextOptions.Trimming = DevExpress.Utils.Trimming.None
                targetColumn.AppearanceCell.Options.UseTextOptions = True
                targetColumn.AppearanceHeader.Options.UseTextOptions = True
                targetColumn.OptionsColumn.FixedWidth = False
                If cellEditor IsNot Nothing Then
                    targetColumn.ColumnEdit = cellEditor
                    longTextColumns.Add(column.FieldName)
                End If
            Next
        End If

        ' CreateControl and ForceInitialize build the control's handle and view internals without
        ' a parent form. The data and layout refreshes then make DataRowCount reflect the bound
        ' rows, which ExportCore checks after rendering.
        grid.CreateControl()
        grid.ForceInitialize()
        grid.RefreshDataSource()
        view.RefreshData()
        view.LayoutChanged()
        ' Called last so row heights are recomputed against the final widths, fonts and editors.
        RecalculateRowHeights(view, logContext, "GenericTableReport")
    End Sub

    ''' <summary>
    ''' Only the row-kind column is treated as internal. It is also kept out of the customization
    ''' form.
    ''' </summary>
    Private Shared Sub HideInternalColumns(view As GridView)
        If view Is Nothing Then Return

        Dim internalColumn = view.Columns.ColumnByFieldName(InternalRowKindColumn)
        If internalColumn IsNot Nothing Then
            internalColumn.Visible = False
            internalColumn.OptionsColumn.ShowInCustomizationForm = False
        End If
    End Sub

    ''' <summary>
    ''' Adds a RowStyle handler that colours rows by the value in the hidden row-kind column. Each
    ''' known kind gets a gray shade and a bold or regular font; "normal", blank and unknown kinds
    ''' keep the default white rows.
    ''' </summary>
    Private Shared Sub ApplyGenericRowKindStyles(view As GridView, layout As SilaPdfLayoutDecision, logContext As SilaAiLogContext)
        If view Is Nothing OrElse layout Is Nothing Then Return

        AddHandler view.RowStyle, Sub(sender, e)
                                      ' Negative row handles are group or other non-data rows,
                                      ' which have no row-kind value.
                                      If e Is Nothing OrElse e.RowHandle < 0 Then Return

                                      Dim rawKind As Object = Nothing
                                      Try
                                          ' Reading the cell is wrapped so that a missing column
                                          ' or handle leaves the row unstyled instead of breaking
                                          ' rendering.
                                          rawKind = view.GetRowCellValue(e.RowHandle, InternalRowKindColumn)
                                      Catch
                                          rawKind = Nothing
                                      End Try

                                      ' Comparison is case-insensitive and ignores surrounding
                                      ' spaces. For example, " Item_Header " becomes
                                      ' "item_header".
                                      Dim rowKind = If(rawKind Is Nothing OrElse rawKind Is DBNull.Value, "", Convert.ToString(rawKind, CultureInfo.InvariantCulture)).Trim().ToLowerInvariant()
                                      If rowKind = "" OrElse rowKind = "normal" Then Return

                                      ' Header and group kinds use bold and a font floor of 7 or
                                      ' 7.5 points, while detail and matching kinds stay regular.
                                      ' The Math.Max floors keep small layout fonts readable in
                                      ' these rows.
                                      Select Case rowKind
                                          Case "item_header"
                                              e.Appearance.BackColor = Color.FromArgb(218, 218, 218)
                                              e.Appearance.ForeColor = Color.Black
                                              e.Appearance.Font = New Font(layout.FontName, Math.Max(7.0F, layout.CellFontSize), FontStyle.Bold)
                                          Case "item_detail"
                                              e.Appearance.BackColor = Color.FromArgb(244, 244, 244)
                                              e.Appearance.ForeColor = Color.Black
                                              e.Appearance.Font = New Font(layout.FontName, Math.Max(7.0F, layout.CellFontSize), FontStyle.Regular)
                                          Case "journal_group_header"
                                              e.Appearance.BackColor = Color.FromArgb(204, 204, 204)
                                              e.Appearance.ForeColor = Color.Black
                                              e.Appearance.Font = New Font(layout.FontName, Math.Max(7.5F, layout.CellFontSize), FontStyle.Bold)
                                          Case "journal_group_total"
                                              e.Appearance.BackColor = Color.FromArgb(226, 226, 226)
                                              e.Appearance.ForeColor = Color.Black
                                              e.Appearance.Font = New Font(layout.FontName, Math.Max(7.5F, layout.CellFontSize), FontStyle.Bold)
                                          Case "summary_header"
                                              e.Appearance.BackColor = Color.FromArgb(210, 210, 210)
                                              e.Appearance.ForeColor = Color.Black
                                              e.Appearance.Font = New Font(layout.FontName, Math.Max(7.5F, layout.CellFontSize), FontStyle.Bold)
                                          Case "bank_only"
                                              e.Appearance.BackColor = Color.FromArgb(238, 238, 238)
                                              e.Appearance.ForeColor = Color.Black
                                              e.Appearance.Font = New Font(layout.FontName, Math.Max(7.0F, layout.CellFontSize), FontStyle.Regular)
                                          Case "sila_only"
                                              e.Appearance.BackColor = Color.FromArgb(234, 234, 234)
                                              e.Appearance.ForeColor = Color.Black
                                              e.Appearance.Font = New Font(layout.FontName, Math.Max(7.0F, layout.CellFontSize), FontStyle.Regular)
                                          Case "matched"
                                              e.Appearance.BackColor = Color.FromArgb(246, 246, 246)
                                              e.Appearance.ForeColor = Color.Black
                                              e.Appearance.Font = New Font(layout.FontName, Math.Max(7.0F, layout.CellFontSize), FontStyle.Regular)
                                          Case "balance_difference"
                                              e.Appearance.BackColor = Color.FromArgb(240, 240, 240)
                                              e.Appearance.ForeColor = Color.Black
                                              e.Appearance.Font = New Font(layout.FontName, Math.Max(7.0F, layout.CellFontSize), FontStyle.Regular)
                                          Case "amount_difference"
                                              e.Appearance.BackColor = Color.FromArgb(230, 230, 230)
                                              e.Appearance.ForeColor = Color.Black
                                              e.Appearance.Font = New Font(layout.FontName, Math.Max(7.0F, layout.CellFontSize), FontStyle.Regular)
                                          Case "possible"
                                              e.Appearance.BackColor = Color.FromArgb(248, 248, 248)
                                              e.Appearance.ForeColor = Color.Black
                                              e.Appearance.Font = New Font(layout.FontName, Math.Max(7.0F, layout.CellFontSize), FontStyle.Regular)
                                          ' Uses the layout's cell size with no floor, and the
                                          ' same fill as the emphasized last row.
                                          Case "total"
                                              e.Appearance.BackColor = Color.FromArgb(176, 176, 176)
                                              e.Appearance.ForeColor = Color.Black
                                              e.Appearance.Font = New Font(layout.FontName, layout.CellFontSize, FontStyle.Regular)
                                          Case Else
                                              Return
                                      End Select

                                      ' Reached only for recognized kinds, because unknown kinds
                                      ' return early from Case Else. HighPriority lets these
                                      ' colours override the view's row appearance.
                                      e.Appearance.Options.UseBackColor = True
                                      e.Appearance.Options.UseForeColor = True
                                      e.Appearance.Options.UseFont = True
                                      e.HighPriority = True
                                  End Sub
    End Sub

    ''' <summary>
    ''' Sets white rows, black text and borders, centered wrapped text with no trimming, and a bold
    ''' header. Both the on-screen and print appearance sets get the same values, so rendering
    ''' matches regardless of which set is used.
    ''' </summary>
    Private Shared Sub ApplyBlackAndWhiteAppearance(view As GridView, layout As SilaPdfLayoutDecision, Optional useGrayHeader As Boolean = False)
        Dim rowFont As New Font(layout.FontName, layout.CellFontSize, FontStyle.Regular)
        Dim headerFont As New Font(layout.FontName, layout.HeaderFontSize, FontStyle.Bold)
        ' The header fill is light gray only when requested; otherwise it is white to match the
        ' rows.
        Dim headerBackColor = If(useGrayHeader, Color.FromArgb(216, 216, 216), Color.White)

        view.Appearance.Row.BackColor = Color.White
        view.Appearance.Row.ForeColor = Color.Black
        view.Appearance.Row.BorderColor = Color.Black
        view.Appearance.Row.Font = rowFont
        view.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.Appearance.Row.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        view.Appearance.Row.TextOptions.Trimming = DevExpress.Utils.Trimming.None
        view.Appearance.Row.Options.UseBackColor = True
        view.Appearance.Row.Options.UseForeColor = True
        view.Appearance.Row.Options.UseBorderColor = True
        view.Appearance.Row.Options.UseFont = True
        view.Appearance.Row.Options.UseTextOptions = True

        view.Appearance.HeaderPanel.BackColor = headerBackColor
        view.Appearance.HeaderPanel.ForeColor = Color.Black
        view.Appearance.HeaderPanel.BorderColor = Color.Black
        view.Appearance.HeaderPanel.Font = headerFont
        view.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        view.Appearance.HeaderPanel.TextOptions.Trimming = DevExpress.Utils.Trimming.None
        view.Appearance.HeaderPanel.Options.UseBackColor = True
        view.Appearance.HeaderPanel.Options.UseForeColor = True
        view.Appearance.HeaderPanel.Options.UseBorderColor = True
        view.Appearance.HeaderPanel.Options.UseFont = True
        view.Appearance.HeaderPanel.Options.UseTextOptions = True

        ' These print settings are the ones that count here, because ConfigureGrid sets
        ' UsePrintStyles to True.
        view.AppearancePrint.Row.BackColor = Color.White
        view.AppearancePrint.Row.ForeColor = Color.Black
        view.AppearancePrint.Row.BorderColor = Color.Black
        view.AppearancePrint.Row.Font = rowFont
        view.AppearancePrint.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.AppearancePrint.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.AppearancePrint.Row.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        view.AppearancePrint.Row.TextOptions.Trimming = DevExpress.Utils.Trimming.None
        view.AppearancePrint.Row.Options.UseBackColor = True
        view.AppearancePrint.Row.Options.UseForeColor = True
        view.AppearancePrint.Row.Options.UseBorderColor = True
        view.AppearancePrint.Row.Options.UseFont = True
        view.AppearancePrint.Row.Options.UseTextOptions = True

        view.AppearancePrint.HeaderPanel.BackColor = headerBackColor
        view.AppearancePrint.HeaderPanel.ForeColor = Color.Black
        view.AppearancePrint.HeaderPanel.BorderColor = Color.Black
        view.AppearancePrint.HeaderPanel.Font = headerFont
        view.AppearancePrint.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.AppearancePrint.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.AppearancePrint.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        view.AppearancePrint.HeaderPanel.TextOptions.Trimming = DevExpress.Utils.Trimming.None
        view.AppearancePrint.HeaderPanel.Options.UseBackColor = True
        view.AppearancePrint.HeaderPanel.Options.UseForeColor = True
        view.AppearancePrint.HeaderPanel.Options.UseBorderColor = True
        view.AppearancePrint.HeaderPanel.Options.UseFont = True
        view.AppearancePrint.HeaderPanel.Options.UseTextOptions = True
    End Sub

    ''' <summary>
    ''' Prefers the scaled and adjusted width computed for this field. Otherwise it uses the
    ''' definition's own width, or 120 when there is no definition, never going below
    ''' MinColumnWidth.
    ''' </summary>
    Private Shared Function ResolveWidth(scaledWidths As IDictionary(Of String, Integer), definition As SilaGenericTableColumn) As Integer
        If scaledWidths IsNot Nothing AndAlso definition IsNot Nothing AndAlso
           Not String.IsNullOrWhiteSpace(definition.FieldName) AndAlso scaledWidths.ContainsKey(definition.FieldName) Then
            Return scaledWidths(definition.FieldName)
        End If
        ' For example, with no scaled entry, a definition width of 40 and a MinColumnWidth of 60,
        ' the result is 60.
        Return Math.Max(SilaReportOutputPolicy.MinColumnWidth, If(definition Is Nothing, 120, definition.Width))
    End Function

    ''' <summary>
    ''' Accepts English and Arabic words in any case with surrounding spaces. "right"-type values
    ''' map to Far and "left"-type values to Near; anything else, including Nothing, centers the
    ''' text.
    ''' </summary>
    Private Shared Function ResolveHorizontalAlignment(alignment As String) As DevExpress.Utils.HorzAlignment
        Select Case (If(alignment, "").Trim().ToLowerInvariant())
            Case "right", "rtl", "arabic", "يمين"
                Return DevExpress.Utils.HorzAlignment.Far
            Case "left", "ltr", "يسار"
                Return DevExpress.Utils.HorzAlignment.Near
            Case Else
                Return DevExpress.Utils.HorzAlignment.Center
        End Select
    End Function

    ''' <summary>
    ''' Creates a memo editor so cells wrap onto several lines, using the layout's font or Tahoma 10
    ''' when no layout is given. Adding it to the grid's repository ties it to that grid's lifetime.
    ''' </summary>
    Private Shared Function CreateMultilineCellEditor(grid As GridControl, layout As SilaPdfLayoutDecision) As RepositoryItemMemoEdit
        Dim repoItem As New RepositoryItemMemoEdit()
        repoItem.Name = "SilaPdfMemoEdit"
        repoItem.Appearance.Options.UseFont = True
        repoItem.Appearance.Options.UseTextOptions = True
        repoItem.Appearance.Font = New Font(If(layout Is Nothing, "Tahoma", layout.FontName), If(layout Is Nothing, 10.0F, layout.CellFontSize), FontStyle.Regular)
        ' Text in this editor is right-aligned (Far), which differs from the per-column alignment
        ' set on AppearanceCell.
        repoItem.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        repoItem.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        repoItem.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        repoItem.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.None
        ' Scroll bars are turned off so printed cells show the full wrapped text with no scroll
        ' chrome.
        repoItem.ScrollBars = ScrollBars.None
        If grid IsNot Nothing Then
            grid.RepositoryItems.Add(repoItem)
        End If
        Return repoItem
    End Function

    Private Shared Function ShouldEnableMultilineRenderer(definition As SilaGenericTableColumn, dt As DataTable) As Boolean
        If definition Is Nothing OrElse dt Is Nothing OrElse String.IsNullOrWhiteSpace(definition.FieldName) Then
            Return False
        End If

        Dim maxLength As Integer = If(dt.Columns.Contains(definition.FieldName), GetMaxCellLength(dt, definition.FieldName), 0)
        Return IsLongTextCandidate(definition, maxLength)
    End Function

    ''' <summary>
    ''' Turning RowAutoHeight off and back on makes the view recompute every row's height from its
    ''' current widths and wrapped content, rather than reusing cached heights.
    ''' </summary>
    Private Shared Sub RecalculateRowHeights(view As GridView, logContext As SilaAiLogContext, reportModel As String)
        If view Is Nothing Then Return

        view.OptionsView.RowAutoHeight = False
        view.OptionsView.RowAutoHeight = True
        view.LayoutChanged()
        view.RefreshData()
    End Sub

    ''' <summary>
    ''' Widens columns that hold long text so names and descriptions wrap less. The width dictionary
    ''' is updated in place, and the total is rescaled only if at least one column was widened.
    ''' </summary>
    Private Shared Sub AdjustLongTextColumnWidths(dt As DataTable, columns As IList(Of SilaGenericTableColumn), scaledWidths As IDictionary(Of String, Integer), layout As SilaPdfLayoutDecision, logContext As SilaAiLogContext)
        If dt Is Nothing OrElse columns Is Nothing OrElse scaledWidths Is Nothing Then Return

        Dim adjustments As New List(Of Object)()
        For index = 0 To columns.Count - 1
            Dim definition = columns(index)
            ' The data column is looked up by the definition's field name.
            If definition Is Nothing OrElse String.IsNullOrWhiteSpace(definition.FieldName) OrElse Not dt.Columns.Contains(definition.FieldName) Then
                Continue For
            End If

            Dim dataColumn = dt.Columns(definition.FieldName)
            If dataColumn Is Nothing Then
                Continue For
            End If

            Dim maxLength = GetMaxCellLength(dt, dataColumn.ColumnName)
            ' A column qualifies either by content length, when its longest value reaches 28
            ' characters, or by name or caption keywords, even if its values are short.
            If Not IsLongTextCandidate(definition, maxLength) Then
                Continue For
            End If

            ' Only ever widens. For example, a "customer_name" column scaled to 150 with a longest
            ' value of 50 becomes max(150, 360) = 360, while a column already at 400 stays at 400.
            Dim newWidth = Math.Max(If(scaledWidths.ContainsKey(definition.FieldName), scaledWidths(definition.FieldName), definition.Width), ResolveLongTextWidth(definition, maxLength))
            scaledWidths(definition.FieldName) = newWidth
            adjustments.Add(New Dictionary(Of String, Object) From {
                {"field_name", definition.FieldName},
                {"caption", definition.Caption},
                {"max_length", maxLength},
                {"applied_width", newWidth}
            })
        Next

        ' Without any widening the policy's scaled widths are left as they were; otherwise the
        ' enlarged total is fitted back to the target width.
        If adjustments.Count > 0 Then
            NormalizeWidthBudget(scaledWidths, layout)
        End If
    End Sub

    ''' <summary>
    ''' Shrinks all widths proportionally when their sum exceeds the target table width, keeping
    ''' each at or above the effective minimum. The last key takes the rounding remainder.
    ''' </summary>
    Private Shared Sub NormalizeWidthBudget(scaledWidths As IDictionary(Of String, Integer), layout As SilaPdfLayoutDecision)
        If scaledWidths Is Nothing OrElse layout Is Nothing OrElse scaledWidths.Count = 0 Then Return

        ' The minimum depends on the layout and the column count, so many columns can get a
        ' smaller floor than few columns.
        Dim effectiveMinWidth = SilaReportOutputPolicy.ResolveEffectiveMinColumnWidth(layout, scaledWidths.Count)
        Dim totalWidth As Integer = 0
        For Each pair In scaledWidths
            totalWidth += pair.Value
        Next

        ' Widths that already fit are left alone; this method never grows columns to fill space.
        If totalWidth <= layout.TargetTableWidth Then
            Return
        End If

        Dim remainingKeys As New List(Of String)(scaledWidths.Keys)
        ' Decimal arithmetic avoids floating-point drift. For example, a target of 1000 and a
        ' total of 1200 give a scale of about 0.8333.
        Dim scale As Decimal = CDec(layout.TargetTableWidth) / CDec(totalWidth)
        Dim assignedWidth As Integer = 0
        For index = 0 To remainingKeys.Count - 1
            Dim key = remainingKeys(index)
            Dim finalWidth As Integer
            ' Continuing that example with three widths of 400: the first two become floor(333.33)
            ' = 333 each, assigned is 666, and the last becomes 1000 - 666 = 334. This relies on
            ' the effective minimum being below those values.
            If index = remainingKeys.Count - 1 Then
                finalWidth = Math.Max(effectiveMinWidth, layout.TargetTableWidth - assignedWidth)
            Else
                finalWidth = Convert.ToInt32(Math.Floor(CDec(scaledWidths(key)) * scale))
                finalWidth = Math.Max(effectiveMinWidth, finalWidth)
                assignedWidth += finalWidth
            End If

            scaledWidths(key) = finalWidth
        Next
    End Sub

    Private Shared Sub LogOnePageWidthStrategy(columns As IList(Of SilaGenericTableColumn), scaledWidths As IDictionary(Of String, Integer), layout As SilaPdfLayoutDecision, logContext As SilaAiLogContext, reportModel As String)
        Dim rawWidth = 0
        Dim finalWidth = 0
        Dim combinedCaptions As New List(Of String)()

        If columns IsNot Nothing Then
            For Each column In columns
                If column Is Nothing Then Continue For
                rawWidth += Math.Max(SilaReportOutputPolicy.MinColumnWidth, column.Width)
                combinedCaptions.Add(SilaResultFormatter.NormalizeOutgoingText(column.Caption))
            Next
        End If

        If scaledWidths IsNot Nothing Then
            For Each pair In scaledWidths
                finalWidth += pair.Value
            Next
        End If

        If layout IsNot Nothing Then
            Dim tableWidth = layout.TargetTableWidth
        End If
    End Sub

    ''' <summary>
    ''' Decides whether a column is long text from its content or its identity. Names are matched as
    ''' lower-case field names, and captions are matched after Arabic normalization against Arabic
    ''' keywords; a null definition is treated as empty strings.
    ''' </summary>
    Private Shared Function IsLongTextCandidate(definition As SilaGenericTableColumn, maxLength As Integer) As Boolean
        Dim fieldName = (If(definition Is Nothing, "", definition.FieldName) & "").Trim().ToLowerInvariant()
        Dim caption = VelratoCanonicalTerms.NormalizeArabic(If(definition Is Nothing, "", definition.Caption) & "").ToLowerInvariant()

        ' The 28-character threshold alone is enough. For example, a column of short codes whose
        ' longest value is 30 characters still qualifies.
        If maxLength >= 28 Then Return True
        If fieldName.Contains("name") OrElse fieldName.Contains("description") OrElse fieldName.Contains("reference") Then Return True
        If caption.Contains("اسم") OrElse caption.Contains("بيان") OrElse caption.Contains("وصف") OrElse
           caption.Contains("مرجع") OrElse caption.Contains("مجموعة") OrElse caption.Contains("تصنيف") Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Picks a minimum width by column type: name columns get 360 when the longest value is 45 or
    ''' more characters and 320 otherwise. Other keyword groups get 280 or 220, and everything else
    ''' gets 240.
    ''' </summary>
    Private Shared Function ResolveLongTextWidth(definition As SilaGenericTableColumn, maxLength As Integer) As Integer
        Dim fieldName = (If(definition Is Nothing, "", definition.FieldName) & "").Trim().ToLowerInvariant()
        Dim caption = VelratoCanonicalTerms.NormalizeArabic(If(definition Is Nothing, "", definition.Caption) & "").ToLowerInvariant()

        ' Checks run in order, so a caption matching both a name keyword and a description keyword
        ' gets the name width.
        If fieldName.Contains("item_name") OrElse fieldName.Contains("name") OrElse caption.Contains("اسم") Then
            Return If(maxLength >= 45, 360, 320)
        End If
        If caption.Contains("مجموعة") OrElse caption.Contains("تصنيف") OrElse caption.Contains("بيان") OrElse caption.Contains("وصف") Then
            Return 280
        End If
        If caption.Contains("مرجع") OrElse fieldName.Contains("reference") Then
            Return 220
        End If
        Return 240
    End Function

    ''' <summary>
    ''' Returns the longest normalized text length in the column, or 0 when the table or column is
    ''' missing. Null and DBNull cells count as nothing.
    ''' </summary>
    Private Shared Function GetMaxCellLength(dt As DataTable, columnName As String) As Integer
        If dt Is Nothing OrElse String.IsNullOrWhiteSpace(columnName) OrElse Not dt.Columns.Contains(columnName) Then Return 0

        Dim maxLength As Integer = 0
        For Each row As DataRow In dt.Rows
            ' Rows with a null or DBNull value in this column are skipped rather than counted as
            ' length 0.
            If row Is Nothing OrElse row(columnName) Is Nothing OrElse row(columnName) Is DBNull.Value Then Continue For
            Dim value = SilaResultFormatter.NormalizeOutgoingText(Convert.ToString(row(columnName), CultureInfo.InvariantCulture))
            maxLength = Math.Max(maxLength, value.Length)
        Next

        Return maxLength
    End Function

    Private Shared Function GetColumnNames(table As DataTable) As List(Of String)
        Dim names As New List(Of String)()
        If table Is Nothing OrElse table.Columns Is Nothing Then Return names

        For Each column As DataColumn In table.Columns
            If column Is Nothing Then Continue For
            names.Add(column.ColumnName)
        Next

        Return names
    End Function

    ''' <summary>
    ''' Changes the report itself: creates an empty FooterItems list when it is Nothing, and fills
    ''' it with computed totals only if the list is empty. Supplied footer items are never replaced.
    ''' </summary>
    Private Shared Sub EnsureFooterItems(report As SilaGenericTableReport, logContext As SilaAiLogContext)
        If report Is Nothing Then Return

        If report.FooterItems Is Nothing Then
            report.FooterItems = New List(Of SilaReportFooterItem)()
        End If

        ' Footer items supplied by the caller take precedence, so no totals are computed at all.
        If report.FooterItems.Count > 0 Then Return

        Dim fallbackItems = BuildFallbackFooterItems(report)
        If fallbackItems.Count = 0 Then Return

        report.FooterItems.AddRange(fallbackItems)
        ' A default title is set only when fallback totals were added and no title was given. The
        ' supplied title is kept otherwise.
        If String.IsNullOrWhiteSpace(report.FooterTitle) Then
            report.FooterTitle = "إجمالي القيم المعروضة"
        End If
    End Sub

    ''' <summary>
    ''' Sums every column whose caption looks like a quantity or amount, using the report's original
    ''' cells rather than the string table. A column produces an item only if at least one of its
    ''' cells parses as a number.
    ''' </summary>
    Private Shared Function BuildFallbackFooterItems(report As SilaGenericTableReport) As List(Of SilaReportFooterItem)
        Dim items As New List(Of SilaReportFooterItem)()
        If report Is Nothing OrElse report.Columns Is Nothing OrElse report.Rows Is Nothing Then Return items

        For index = 0 To report.Columns.Count - 1
            Dim definition = report.Columns(index)
            If definition Is Nothing OrElse Not ShouldSumReportColumn(definition) Then Continue For

            Dim total As Decimal = 0D
            Dim hasNumericValue As Boolean = False
            For Each rowDefinition In report.Rows
                ' Uses the report column index directly, which matches the cell order in
                ' report.Rows. Short rows simply contribute nothing to this column.
                If rowDefinition Is Nothing OrElse rowDefinition.Cells Is Nothing OrElse index >= rowDefinition.Cells.Count Then Continue For
                Dim amount As Decimal = 0D
                If TryReadDecimal(rowDefinition.Cells(index), amount) Then
                    total += amount
                    hasNumericValue = True
                End If
            Next

            ' Columns with no parseable values are omitted rather than shown as a zero total. The
            ' total is formatted with 2 decimal places.
            If Not hasNumericValue Then Continue For
            items.Add(New SilaReportFooterItem() With {
                .Caption = SilaResultFormatter.NormalizeOutgoingText(definition.Caption),
                .ValueText = SilaResultFormatter.FormatMoneyValue(total, 2),
                .ValueKind = "visible_numeric_total"
            })
        Next

        Return items
    End Function

    ''' <summary>
    ''' Captions are normalized (lower-case, no spaces, tatweel or underscores), then checked
    ''' against exclusion lists before inclusion keywords. For example, "Total Amount" becomes
    ''' "totalamount" and matches "total", while "Unit Price" becomes "unitprice" and is excluded by
    ''' "price" even though it is numeric.
    ''' </summary>
    Private Shared Function ShouldSumReportColumn(column As SilaGenericTableColumn) As Boolean
        If column Is Nothing Then Return False

        Dim caption = NormalizeCaption(column.Caption)
        If caption = "" Then Return False

        ' Exclusions come first so that a caption containing both an identifier word and an amount
        ' word, such as "Document Value", is not summed.
        If ContainsAny(caption, {"تاريخ", "date"}) Then Return False
        If ContainsAny(caption, {"رقم", "كود", "مستند", "قيد", "سطر", "id", "code", "number", "document", "qaid", "line", "row"}) Then Return False
        If ContainsAny(caption, {"سعر", "price", "rate"}) Then Return False
        If ContainsAny(caption, {"الرصيدالجاري", "runningbalance", "running_balance"}) Then Return False

        ' Only captions that contain an amount, quantity or balance keyword reach true. Any other
        ' caption is not summed.
        Return ContainsAny(caption, {"كمية", "اجمالي", "إجمالي", "مجموع", "قيمة", "مدين", "دائن", "رصيد", "quantity", "qty", "amount", "total", "value", "debit", "credit", "balance"})
    End Function

    ''' <summary>
    ''' Draws the totals area after the table. Account statements get the boxed layout; every other
    ''' report gets one bordered block with the footer title on the first line and "caption: value"
    ''' pairs on the second.
    ''' </summary>
    Private Shared Sub DrawTotalsFooter(e As CreateAreaEventArgs, report As SilaGenericTableReport, layout As SilaPdfLayoutDecision, logContext As SilaAiLogContext)
        If e Is Nothing OrElse report Is Nothing OrElse report.FooterItems Is Nothing OrElse report.FooterItems.Count = 0 Then Return
        ' The statement layout is chosen by the report's file name, not by its footer contents.
        If IsAccountStatementReport(report) Then
            DrawStatementTotalsFooter(e, report, layout, logContext)
            Return
        End If

        Dim footerTitle = If(String.IsNullOrWhiteSpace(report.FooterTitle), "الإجماليات", report.FooterTitle)
        Dim parts As New List(Of String)()
        For Each itemDefinition In report.FooterItems
            If itemDefinition Is Nothing Then Continue For
            Dim caption = SilaResultFormatter.NormalizeOutgoingText(itemDefinition.Caption)
            Dim value = SilaResultFormatter.NormalizeOutgoingText(itemDefinition.ValueText)
            ' An item missing either its caption or its value is skipped. If every item is
            ' skipped, nothing is drawn.
            If caption = "" OrElse value = "" Then Continue For
            parts.Add($"{caption}: {value}")
        Next

        If parts.Count = 0 Then Return

        Dim pageWidth = e.Graph.ClientPageSize.Width
        ' The block is as wide as the target table, but at most the page width minus 20, and
        ' centered on the page. For example, on a page 800 wide with a target of 1000, the width
        ' is 780 and the x position is 10.
        Dim tableWidth = If(layout Is Nothing, pageWidth - 20.0F, Math.Min(pageWidth - 20.0F, CType(layout.TargetTableWidth, Single)))
        Dim footerX = Math.Max(10.0F, (pageWidth - tableWidth) / 2.0F)
        ' For example, a title T with items "Qty: 5" and "Amount: 10.00" produces T, a line break,
        ' then "Qty: 5     |     Amount: 10.00".
        Dim footerText = $"{footerTitle}{vbCrLf}{String.Join("     |     ", parts.ToArray())}"

        Dim brick = e.Graph.DrawString(
            footerText,
            Color.Black,
            New RectangleF(footerX, 12.0F, tableWidth, 76.0F),
            BorderSide.All)
        brick.Font = New Font(If(layout Is Nothing, "Tahoma", layout.FontName), If(layout Is Nothing, 10.0F, Math.Max(10.0F, layout.HeaderFontSize)), FontStyle.Bold)
        brick.StringFormat = New BrickStringFormat(StringAlignment.Center)
    End Sub

    Private Shared Sub DrawStatementTotalsFooter(e As CreateAreaEventArgs, report As SilaGenericTableReport, layout As SilaPdfLayoutDecision, logContext As SilaAiLogContext)
        DrawStatementTotalsFooterBox(e, report, layout, logContext)
    End Sub

    ''' <summary>
    ''' Draws two side-by-side boxes for period debit and credit totals, with a narrower centered
    ''' final-balance box beneath them. Values are read from footer items by ValueKind, and missing
    ''' values show as "0.000".
    ''' </summary>
    Private Shared Sub DrawStatementTotalsFooterBox(e As CreateAreaEventArgs, report As SilaGenericTableReport, layout As SilaPdfLayoutDecision, logContext As SilaAiLogContext)
        ' Ledger wording and the period_total_* keys are used when any ledger-style item is
        ' present. Otherwise the plain total_debit and total_credit keys and labels are used.
        Dim useLedgerLabels As Boolean = HasFooterItemValue(report, "opening_balance") OrElse HasFooterItemValue(report, "period_total_debit") OrElse HasFooterItemValue(report, "period_total_credit")
        Dim periodDebit = NormalizeFooterAmount(If(useLedgerLabels, GetFirstFooterItemValue(report, "period_total_debit", "total_debit"), GetFooterItemValue(report, "total_debit")))
        Dim periodCredit = NormalizeFooterAmount(If(useLedgerLabels, GetFirstFooterItemValue(report, "period_total_credit", "total_credit"), GetFooterItemValue(report, "total_credit")))
        Dim openingBalance = NormalizeFooterAmount(GetFooterItemValue(report, "opening_balance"))
        Dim finalBalance = NormalizeFooterAmount(GetFooterItemValue(report, "final_balance"))

        Dim pageWidth = e.Graph.ClientPageSize.Width
        ' The width is 62 percent of the target table width, clamped to between 520 and 660, and
        ' then to the page width minus 20. For example, a target of 1000 gives 620, and on an
        ' 800-wide page the x position is (800 - 620) / 2 = 90.
        Dim tableWidth = If(layout Is Nothing, Math.Min(620.0F, pageWidth - 20.0F), Math.Min(660.0F, Math.Max(520.0F, layout.TargetTableWidth * 0.62F)))
        tableWidth = Math.Min(tableWidth, pageWidth - 20.0F)
        Dim footerX = Math.Max(10.0F, (pageWidth - tableWidth) / 2.0F)
        Dim topMargin = 12.0F
        Dim columnHeaderHeight = 48.0F
        Dim finalHeaderHeight = 42.0F
        Dim gap = 6.0F

        Dim generalHeaderFont = New Font(If(layout Is Nothing, "Tahoma", layout.FontName), If(layout Is Nothing, 10.0F, Math.Max(10.0F, layout.HeaderFontSize)), FontStyle.Bold)
        Dim generalValueFont = New Font(If(layout Is Nothing, "Tahoma", layout.FontName), If(layout Is Nothing, 9.5F, Math.Max(9.5F, layout.CellFontSize)), FontStyle.Bold)
        Dim finalHeaderFont = New Font(If(layout Is Nothing, "Tahoma", layout.FontName), If(layout Is Nothing, 10.5F, Math.Max(10.5F, layout.HeaderFontSize)), FontStyle.Bold)

        ' The debit box takes the right half and the credit box the left half, so in right-to-left
        ' reading debit comes first.
        Dim firstColumnWidth = tableWidth / 2.0F
        DrawFooterCell(e, If(useLedgerLabels, "إجمالي المدين خلال الفترة", "إجمالي المدين") & vbCrLf & periodDebit, footerX + firstColumnWidth, topMargin, firstColumnWidth, columnHeaderHeight, generalValueFont, False)
        DrawFooterCell(e, If(useLedgerLabels, "إجمالي الدائن خلال الفترة", "إجمالي الدائن") & vbCrLf & periodCredit, footerX, topMargin, firstColumnWidth, columnHeaderHeight, generalValueFont, False)

        ' With the 620 example, the final box is 359.6 wide, starts at 90 + 130.2 = 220.2, and
        ' sits 6 below the first row of boxes.
        Dim finalWidth = tableWidth * 0.58F
        Dim finalX = footerX + ((tableWidth - finalWidth) / 2.0F)
        DrawFooterCell(e, "الرصيد النهائي" & vbCrLf & finalBalance, finalX, topMargin + columnHeaderHeight + gap, finalWidth, finalHeaderHeight, finalHeaderFont, True)
    End Sub

    ''' <summary>
    ''' Draws one centered, fully bordered text cell. Header cells get a WhiteSmoke fill and the
    ''' others white; the text is normalized before drawing.
    ''' </summary>
    Private Shared Sub DrawFooterCell(e As CreateAreaEventArgs, text As String, x As Single, y As Single, width As Single, height As Single, font As Font, headerCell As Boolean)
        Dim brick = e.Graph.DrawString(
            SilaResultFormatter.NormalizeOutgoingText(text),
            Color.Black,
            New RectangleF(x, y, width, height),
            BorderSide.All)
        brick.Font = font
        brick.BackColor = If(headerCell, Color.WhiteSmoke, Color.White)
        brick.StringFormat = New BrickStringFormat(StringAlignment.Center)
    End Sub

    ''' <summary>
    ''' Returns the normalized text of the first item whose ValueKind matches, ignoring case. A
    ''' missing report, missing items or no match all return an empty string.
    ''' </summary>
    Private Shared Function GetFooterItemValue(report As SilaGenericTableReport, valueKind As String) As String
        If report Is Nothing OrElse report.FooterItems Is Nothing Then Return ""
        For Each item In report.FooterItems
            If item Is Nothing Then Continue For
            ' A Nothing ValueKind is compared as empty, so it never matches a real key.
            If String.Equals(If(item.ValueKind, ""), valueKind, StringComparison.OrdinalIgnoreCase) Then
                Return SilaResultFormatter.NormalizeOutgoingText(item.ValueText)
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Tries each key in order and returns the first non-empty value. For example,
    ''' ("period_total_debit", "total_debit") falls back to the plain key when the period item is
    ''' missing or blank.
    ''' </summary>
    Private Shared Function GetFirstFooterItemValue(report As SilaGenericTableReport, ParamArray valueKinds() As String) As String
        If valueKinds Is Nothing Then Return ""
        For Each valueKind In valueKinds
            Dim value = GetFooterItemValue(report, valueKind)
            If value <> "" Then Return value
        Next
        Return ""
    End Function

    ''' <summary>
    ''' An item that exists but has blank text counts as absent.
    ''' </summary>
    Private Shared Function HasFooterItemValue(report As SilaGenericTableReport, valueKind As String) As Boolean
        Return GetFooterItemValue(report, valueKind) <> ""
    End Function

    ''' <summary>
    ''' Empty or Nothing input becomes "0.000"; any other text is returned normalized but not
    ''' reformatted.
    ''' </summary>
    Private Shared Function NormalizeFooterAmount(value As String) As String
        value = SilaResultFormatter.NormalizeOutgoingText(If(value, ""))
        Return If(value = "", "0.000", value)
    End Function

    ''' <summary>
    ''' Matches only the exact file name "account_statement.pdf", ignoring case. A statement
    ''' exported under another file name gets the generic footer.
    ''' </summary>
    Private Shared Function IsAccountStatementReport(report As SilaGenericTableReport) As Boolean
        If report Is Nothing Then Return False
        Return String.Equals(If(report.FileName, ""), "account_statement.pdf", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Sets result to 0 first, so a failed read always leaves it at zero. Booleans are rejected
    ''' outright, even though they convert to 1 or 0.
    ''' </summary>
    Private Shared Function TryReadDecimal(value As Object, ByRef result As Decimal) As Boolean
        result = 0D
        If value Is Nothing OrElse value Is DBNull.Value OrElse TypeOf value Is Boolean Then Return False

        Try
            ' Numeric CLR types are converted directly. Anything else, or a conversion that
            ' throws, falls through to text parsing below.
            If TypeOf value Is Byte OrElse TypeOf value Is Int16 OrElse TypeOf value Is Int32 OrElse
               TypeOf value Is Int64 OrElse TypeOf value Is Decimal OrElse TypeOf value Is Double OrElse
               TypeOf value Is Single Then
                result = Convert.ToDecimal(value, CultureInfo.InvariantCulture)
                Return True
            End If
        Catch
        End Try

        Dim text = SilaResultFormatter.NormalizeOutgoingText(Convert.ToString(value, CultureInfo.InvariantCulture))
        ' "-" is the placeholder for missing cells, so it is rejected before parsing.
        If text = "" OrElse text = "-" Then Return False

        ' NumberStyles.Any with the invariant culture accepts signs, thousands separators,
        ' currency symbols and exponents. For example, "1,234.50" reads as 1234.50.
        Return Decimal.TryParse(
            text,
            NumberStyles.Any,
            CultureInfo.InvariantCulture,
            result)
    End Function

    ''' <summary>
    ''' Each candidate is normalized the same way as captions before a substring test. As a result,
    ''' "running_balance" and "runningbalance" both match a caption normalized to "runningbalance".
    ''' </summary>
    Private Shared Function ContainsAny(value As String, candidates As IEnumerable(Of String)) As Boolean
        If value = "" OrElse candidates Is Nothing Then Return False
        For Each candidate In candidates
            ' Candidates that normalize to an empty string are ignored, so they cannot match every
            ' value.
            Dim normalizedCandidate = NormalizeCaption(candidate)
            If normalizedCandidate <> "" AndAlso value.Contains(normalizedCandidate) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Arabic normalization is applied, then the text is lower-cased and spaces, the Arabic tatweel
    ''' and underscores are removed. Captions and keywords therefore match regardless of spacing or
    ''' word separators.
    ''' </summary>
    Private Shared Function NormalizeCaption(value As String) As String
        Return VelratoCanonicalTerms.NormalizeArabic(
                SilaResultFormatter.NormalizeOutgoingText(value)
            ).ToLowerInvariant() _
             .Replace(" ", "") _
             .Replace("ـ", "") _
             .Replace("_", "")
    End Function

    ''' <summary>
    ''' Draws the page header: the title, or a default Arabic title when it is blank, plus an
    ''' optional subtitle on a second line. Both lines are centered in one borderless box.
    ''' </summary>
    Private Shared Sub DrawHeader(e As CreateAreaEventArgs, report As SilaGenericTableReport, layout As SilaPdfLayoutDecision)
        Dim lines As New List(Of String)()
        lines.Add(If(String.IsNullOrWhiteSpace(report.Title), "نتيجة الاستعلام", report.Title))
        If Not String.IsNullOrWhiteSpace(report.Subtitle) Then
            lines.Add(report.Subtitle)
        End If

        ' The box is placed at x 10 with the target table width, or 1080 without a layout, and is
        ' 84 high so it fits inside the 105 top margin set in ExportCore.
        Dim headerBrick = e.Graph.DrawString(
            String.Join(vbCrLf, lines.ToArray()),
            Color.Black,
            New RectangleF(10.0F, 8.0F, CType(If(layout Is Nothing, 1080, layout.TargetTableWidth), Single), 84.0F),
            BorderSide.None)
        headerBrick.Font = New Font(If(layout Is Nothing, "Tahoma", layout.FontName), If(layout Is Nothing, 13.0F, layout.TitleFontSize), FontStyle.Bold)
        headerBrick.StringFormat = New BrickStringFormat(StringAlignment.Center)
    End Sub

End Class
