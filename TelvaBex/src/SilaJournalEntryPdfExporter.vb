' Exports one journal entry, identified by its qaid id and document type, as a landscape A4 PDF.
' Export runs ExportCore on its own STA thread and waits for it to finish. ExportCore reads a
' header row and the entry lines with SQL whose optional columns adapt to the live schema, and
' computes the title and totals. It binds the lines to an off-screen DevExpress grid and prints
' that grid through a PrintableComponentLink whose header and footer callbacks draw the title,
' totals and signature text. If ExportCore throws, TryExportFallback reloads the same data and
' renders it as a generic table report through SilaPdfResultExporter. Bad ids, a missing header or
' an entry with no lines yield Nothing.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrintingLinks

''' <summary>
''' Holds only Shared members; the private constructor keeps it from being instantiated.
''' </summary>
Public NotInheritable Class SilaJournalEntryPdfExporter
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Gives callers a synchronous result: non-positive ids return Nothing before any database
    ''' work, and otherwise the caller blocks until the worker thread ends.
    ''' </summary>
    Public Shared Function Export(ByVal qaidId As Integer, ByVal documentType As Integer,
                                  Optional ByVal logContext As SilaAiLogContext = Nothing) As SilaPdfExportResult
        If qaidId <= 0 OrElse documentType <= 0 Then
            Return Nothing
        End If

        Dim result As SilaPdfExportResult = Nothing
        Dim failure As Exception = Nothing

        ' The lambda only writes the captured result and failure locals, and the caller reads them
        ' only after Join, once the thread has finished.
        Dim worker As New Thread(Sub()
                                     Try
                                         result = ExportCore(qaidId, documentType, logContext)
                                     Catch ex As Exception
                                         failure = ex
                                     End Try
                                 End Sub)
        ' Marking the thread as background keeps it from holding the process open, although Join
        ' still waits for it here.
        worker.IsBackground = True
        ' The grid and printing code create Windows Forms controls, which need a single-threaded
        ' apartment; a fresh STA thread gives them one whatever apartment the caller's thread
        ' uses.
        worker.SetApartmentState(ApartmentState.STA)
        worker.Start()
        worker.Join()

        ' Only a thrown exception triggers the fallback. When ExportCore returns Nothing for a
        ' missing header or an entry without lines, that Nothing reaches the caller directly.
        If failure IsNot Nothing Then
            Dim fallback = TryExportFallback(qaidId, documentType, logContext, failure)
            If fallback IsNot Nothing Then
                Return fallback
            End If

            Return Nothing
        End If

        Return result
    End Function

    Private Shared Function ExportCore(ByVal qaidId As Integer, ByVal documentType As Integer,
                                       ByVal logContext As SilaAiLogContext) As SilaPdfExportResult
        ' CreateDirectory does nothing if the folder already exists, so it can run on every export
        ' before the file is written.
        Directory.CreateDirectory(SilaPdfResultExporter.PdfFolderPath)

        ' A missing header stops the export before the lines are queried, and an entry with zero
        ' lines also returns Nothing, so no PDF is produced for an empty entry.
        Dim header = LoadHeader(qaidId, documentType, logContext)
        If header Is Nothing Then
            Return Nothing
        End If

        Dim rows = LoadRows(qaidId, documentType, logContext)
        If rows Is Nothing OrElse rows.Rows.Count = 0 Then
            Return Nothing
        End If

        ' This one flag controls both the visibility of the four currency columns and the extra
        ' multi-currency line in the page header.
        Dim multiCurrency = HasMultiCurrency(rows)
        ' The invariant culture keeps the digits plain ASCII; for document type 3 and qaid 1250
        ' the name is journal_entry_3_1250.pdf. Exporting the same entry again overwrites that
        ' path.
        Dim fileName = "journal_entry_" & documentType.ToString(Globalization.CultureInfo.InvariantCulture) & "_" & qaidId.ToString(Globalization.CultureInfo.InvariantCulture) & ".pdf"
        Dim filePath = Path.Combine(SilaPdfResultExporter.PdfFolderPath, fileName)

        ' The title and totals are computed up front because the print-area callbacks below
        ' capture them and only run later, inside CreateDocument.
        Dim title = BuildStandardTitle(header, qaidId, rows)
        Dim totalDebit = SumColumn(rows, "Debit")
        Dim totalCredit = SumColumn(rows, "Credit")

        ' The grid is never placed on a form. It exists only to be printed, and both controls are
        ' disposed once the PDF has been written.
        Using grid = New GridControl(),
              view = New GridView(grid)
            ' An unparented control has no BindingContext from a parent form, so it gets its own
            ' here before the DataView is bound.
            grid.BindingContext = New BindingContext()
            grid.MainView = view
            grid.DataSource = rows.DefaultView
            view.GridControl = grid
            grid.Width = 1000
            ' This must come after DataSource is set, because PopulateColumns builds the grid
            ' columns from the bound table's fields.
            ConfigureJournalGrid(view, multiCurrency)

            ' Forcing handle creation, initialization and a data refresh makes the columns and
            ' rows exist before the printing link renders the grid.
            grid.CreateControl()
            grid.ForceInitialize()
            grid.RefreshDataSource()
            view.RefreshData()

            ' RightToLeftLayout mirrors the grid so the first column prints at the right edge. The
            ' tall bottom margin leaves room for the marginal footer that carries the signature
            ' text.
            Using printingSystem = New PrintingSystem(),
                  link = New PrintableComponentLink(printingSystem)
                printingSystem.Links.Add(link)
                link.Component = grid
                link.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
                link.Landscape = True
                link.RightToLeftLayout = True
                link.Margins.Bottom = 100
                link.Margins.Top = 5
                link.Margins.Left = 5
                link.Margins.Right = 5

                ' The handlers must be attached before CreateDocument, which raises these area
                ' events while it lays out the pages.
                AddHandler link.CreateReportHeaderArea, Sub(sender, e)
                                                            DrawStandardHeader(e, title, ReadText(header, "QaidNote"), multiCurrency)
                                                        End Sub
                AddHandler link.CreateReportFooterArea, Sub(sender, e)
                                                            DrawStandardTotalsFooter(e, totalDebit, totalCredit)
                                                        End Sub
                ' The marginal footer area is drawn in the bottom page margin, separately from the
                ' report footer that holds the totals.
                AddHandler link.CreateMarginalFooterArea, Sub(sender, e)
                                                              DrawSignatureFooter(e, ReadText(header, "QaidDocumentSing"))
                                                          End Sub

                link.CreateDocument()

                Dim options = New PdfExportOptions()
                options.DocumentOptions.Author = "SILA Bot"
                options.DocumentOptions.Title = title
                options.DocumentOptions.Subject = "Journal Entry"
                ' The export writes straight to filePath, replacing any earlier file with the same
                ' name.
                link.ExportToPdf(filePath, options)
            End Using
        End Using

        ' The check runs after the printing objects are disposed. A missing or zero-length file
        ' raises IOException, which Export's catch turns into the fallback path.
        Dim info = New FileInfo(filePath)
        If Not info.Exists OrElse info.Length <= 0 Then
            Throw New IOException("Journal entry PDF was not created or is empty: " & filePath)
        End If

        ' The caption carries only the qaid id; the longer descriptive text goes into Title.
        Return New SilaPdfExportResult() With {
            .DocumentPath = filePath,
            .DocumentFileName = fileName,
            .DocumentCaption = "القيد المالي رقم " & qaidId.ToString(Globalization.CultureInfo.InvariantCulture),
            .Title = title
        }
    End Function

    ''' <summary>
    ''' Returns the first matching TblQaidNo row with its sheet data, or Nothing. The optional
    ''' select and soft-delete fragments come from schema checks, so the same query text works
    ''' whether or not those columns exist in the connected database.
    ''' </summary>
    Private Shared Function LoadHeader(ByVal qaidId As Integer, ByVal documentType As Integer,
                                       ByVal logContext As SilaAiLogContext) As DataRow
        Dim qaidMasterSoftDeleteCondition = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaidNo", "n", "Del")
        Dim sheetSoftDeleteCondition = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblSheet", "s", "Del")
        ' When TblQaidNo has no QaidDate column, the expression falls back to n.DocumentDate, so
        ' the QaidDate result column always exists for BuildStandardTitle's date fallback.
        Dim qaidDateExpression = BuildOptionalSelectExpression("TblQaidNo", "n", "QaidDate", "n.DocumentDate", "QaidDate")
        Dim qaidNoteExpression = BuildOptionalTextSelectExpression("TblQaidNo", "n", "QaidNote", "QaidNote")
        Dim documentWaitExpression = BuildOptionalNumberSelectExpression("TblQaidNo", "n", "DocumentWait", "DocumentWait")
        Dim documentSignExpression = BuildOptionalTextSelectExpression("TblSheet", "s", "QaidDocumentSing", "QaidDocumentSing")

        ' Only schema-derived fragments are concatenated into the SQL; the two ids go in as typed
        ' parameters. The sheet soft-delete test sits in the LEFT JOIN's ON clause, so a deleted
        ' or missing sheet empties SheetName instead of dropping the header row.
        Dim tbl = SilaSqlExecutor.ExecuteLookup("SELECT TOP 1
  n.QaidID,
  n.DocumentID AS QaidMalyID,
  n.DocumentNo,
  n.DocumentDate,
  " & qaidDateExpression & ",
  " & qaidNoteExpression & ",
  n.DocumentType,
  " & documentWaitExpression & ",
  ISNULL(s.SheetName, N'') AS SheetName,
  " & documentSignExpression & "
FROM TblQaidNo n WITH (NOLOCK)
LEFT JOIN TblSheet s WITH (NOLOCK) ON s.SheetID = n.DocumentType AND " & sheetSoftDeleteCondition & "
WHERE " & qaidMasterSoftDeleteCondition & "
  AND n.QaidID = @qaid_id
  AND n.DocumentType = @document_type",
            New SqlParameter() {
                New SqlParameter("@qaid_id", SqlDbType.Int) With {.Value = qaidId},
                New SqlParameter("@document_type", SqlDbType.Int) With {.Value = documentType}
            },
            logContext)

        ' A null table from the executor and an empty result are both reported as Nothing, which
        ' ExportCore treats as "nothing to export".
        If tbl Is Nothing OrElse tbl.Rows.Count = 0 Then
            Return Nothing
        End If

        Return tbl.Rows(0)
    End Function

    ''' <summary>
    ''' Returns one row per TblQaid line of the entry, numbered in IDNumber order. Debit and Credit
    ''' come from ma and da as DECIMAL(38,3) with nulls as 0. ExchangeRate defaults to 1, while the
    ''' raw CurrID and CurrSarf are also returned for HasMultiCurrency.
    ''' </summary>
    Private Shared Function LoadRows(ByVal qaidId As Integer, ByVal documentType As Integer,
                                     ByVal logContext As SilaAiLogContext) As DataTable
        Dim tblQaidSoftDeleteCondition = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaid", "q", "Del")

        ' AccountName takes the first non-empty parent name from ViewTree TreeName_3, TreeName_2
        ' or the parent TblTree row. It adds that name plus " / " only when it is non-empty and
        ' differs from the account's own name, then appends "TreeNum - TreeName", or TreeName
        ' alone when that concatenation is NULL or empty. For parent "Expenses" and account 5101
        ' "Rent" the result is "Expenses / 5101 - Rent"; if the parent were also named "Rent", it
        ' is "5101 - Rent".
        Return SilaSqlExecutor.ExecuteLookup("SELECT
  ROW_NUMBER() OVER (ORDER BY q.IDNumber) AS RowNo,
  CAST(ISNULL(q.ma, 0) AS DECIMAL(38,3)) AS Debit,
  CAST(ISNULL(q.da, 0) AS DECIMAL(38,3)) AS Credit,
  COALESCE(NULLIF(v.TreeName_3, N''), NULLIF(v.TreeName_2, N''), NULLIF(parent.TreeName, N''), N'') AS ParentAccountName,
  COALESCE(NULLIF(CASE WHEN COALESCE(NULLIF(v.TreeName_3, N''), NULLIF(v.TreeName_2, N''), NULLIF(parent.TreeName, N''), N'') NOT IN (N'', ISNULL(t.TreeName, N'')) THEN COALESCE(NULLIF(v.TreeName_3, N''), NULLIF(v.TreeName_2, N''), NULLIF(parent.TreeName, N''), N'') + N' / ' ELSE N'' END + COALESCE(NULLIF(t.TreeNum + N' - ' + t.TreeName, N''), NULLIF(t.TreeName, N''), N''), N''), N'') AS AccountName,
  COALESCE(NULLIF(CONVERT(NVARCHAR(50), tc.TreeCostID) + N' - ' + tc.TreeCostName, N''), N'') AS TreeCostName,
  COALESCE(NULLIF(CONVERT(NVARCHAR(50), am.GarmetraAmalID) + N' - ' + am.GarmetraAmalName, N''), N'') AS WorkOrderName,
  ISNULL(q.Note, N'') AS Bayan,
  CAST(ISNULL(q.Currma, 0) AS DECIMAL(38,3)) AS CurrencyDebit,
  CAST(ISNULL(q.Currda, 0) AS DECIMAL(38,3)) AS CurrencyCredit,
  ISNULL(c.CurrName, N'') AS CurrencyName,
  CAST(ISNULL(q.CurrSarf, 1) AS DECIMAL(38,4)) AS ExchangeRate,
  q.IDNumber,
  q.QaidID,
  q.DocumentType,
  q.DocumentID,
  q.TreeID,
  q.TreeCostID,
  q.CurrID,
  q.CurrSarf,
  ISNULL(q.DocumentWait, 0) AS DocumentWait
FROM TblQaid q WITH (NOLOCK)
LEFT JOIN TblTree t WITH (NOLOCK) ON t.TreeID = q.TreeID
LEFT JOIN ViewTree v WITH (NOLOCK) ON v.TreeID = q.TreeID
LEFT JOIN TblTree parent WITH (NOLOCK) ON parent.TreeID = t.TreeParentID
LEFT JOIN TblTreeCost tc WITH (NOLOCK) ON tc.TreeCostID = q.TreeCostID
LEFT JOIN TblGarmetraAmal am WITH (NOLOCK) ON am.GarmetraAmalID = q.GarmetraAmalID
LEFT JOIN TblCurrency c WITH (NOLOCK) ON c.CurrID = q.CurrID
WHERE " & tblQaidSoftDeleteCondition & "
  AND q.QaidID = @qaid_id
  AND q.DocumentType = @document_type
ORDER BY q.IDNumber",
            New SqlParameter() {
                New SqlParameter("@qaid_id", SqlDbType.Int) With {.Value = qaidId},
                New SqlParameter("@document_type", SqlDbType.Int) With {.Value = documentType}
            },
            logContext)
    End Function

    ''' <summary>
    ''' Rereads header and lines on the calling thread, because the failed worker's data is not
    ''' kept. Any exception here, including a database failure, ends in Nothing. A result counts
    ''' only if its file exists and is non-empty.
    ''' </summary>
    Private Shared Function TryExportFallback(ByVal qaidId As Integer, ByVal documentType As Integer,
                                              ByVal logContext As SilaAiLogContext,
                                              ByVal originalFailure As Exception) As SilaPdfExportResult
        Try
            Dim header = LoadHeader(qaidId, documentType, logContext)
            Dim rows = LoadRows(qaidId, documentType, logContext)
            If header Is Nothing OrElse rows Is Nothing OrElse rows.Rows.Count = 0 Then
                Return Nothing
            End If

            ' The fallback file name carries the "fallback" prefix, so it never reuses the path
            ' the failed primary export may have left behind.
            Dim result = SilaPdfResultExporter.Export(BuildJournalFallbackReport(header, rows, qaidId, documentType), logContext)
            If result IsNot Nothing AndAlso
               File.Exists(result.DocumentPath) AndAlso
               New FileInfo(result.DocumentPath).Length > 0 Then
                Return result
            End If
        Catch ex As Exception

        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Rebuilds the grid layout as a plain text table. Captions, widths and column order match
    ''' ConfigureJournalGrid, so a layout change made in one place also has to be made in the other
    ''' to keep both outputs alike.
    ''' </summary>
    Private Shared Function BuildJournalFallbackReport(ByVal header As DataRow, ByVal rows As DataTable,
                                                       ByVal qaidId As Integer, ByVal documentType As Integer) As SilaGenericTableReport
        Dim multiCurrency = HasMultiCurrency(rows)
        Dim report = New SilaGenericTableReport() With {
            .Title = BuildStandardTitle(header, qaidId, rows),
            .Subtitle = ReadText(header, "QaidNote"),
            .Caption = "القيد المالي رقم " & qaidId.ToString(Globalization.CultureInfo.InvariantCulture),
            .FileName = "journal_entry_fallback_" & documentType.ToString(Globalization.CultureInfo.InvariantCulture) & "_" & qaidId.ToString(Globalization.CultureInfo.InvariantCulture) & ".pdf",
            .SourceRowCount = rows.Rows.Count,
            .FooterTitle = "الإجماليات"
        }

        AddFallbackColumn(report, "RowNo", "ت.م", 45)
        AddFallbackColumn(report, "Debit", "مدين", 95)
        AddFallbackColumn(report, "Credit", "دائن", 95)
        AddFallbackColumn(report, "AccountName", "اسم الحساب", 340)
        AddFallbackColumn(report, "TreeCostName", "مركز التكلفة", 125)
        AddFallbackColumn(report, "WorkOrderName", "أمر العمل", 110)
        AddFallbackColumn(report, "Bayan", "البيان", 260)

        ' The four currency columns are added only for multi-currency entries, the same condition
        ' that makes them visible in the grid.
        If multiCurrency Then
            AddFallbackColumn(report, "CurrencyDebit", "مدين العملة", 95)
            AddFallbackColumn(report, "CurrencyCredit", "دائن العملة", 95)
            AddFallbackColumn(report, "CurrencyName", "العملة", 80)
            AddFallbackColumn(report, "ExchangeRate", "سعر الصرف", 80)
        End If

        ' Cells are added in report.Columns order, so each cell's index lines up with its column
        ' in the report.
        For Each dr As DataRow In rows.Rows
            Dim reportRow = New SilaGenericTableRow()
            For Each col In report.Columns
                reportRow.Cells.Add(FormatFallbackCell(dr, col.FieldName))
            Next
            report.Rows.Add(reportRow)
        Next

        ' Totals use n3 with the invariant culture; a debit sum of 1234.5 becomes "1,234.500".
        report.FooterItems.Add(New SilaReportFooterItem() With {
            .Caption = "إجمالي المدين",
            .ValueText = SumColumn(rows, "Debit").ToString("n3", Globalization.CultureInfo.InvariantCulture),
            .ValueKind = "number",
            .Highlight = True
        })
        report.FooterItems.Add(New SilaReportFooterItem() With {
            .Caption = "إجمالي الدائن",
            .ValueText = SumColumn(rows, "Credit").ToString("n3", Globalization.CultureInfo.InvariantCulture),
            .ValueKind = "number",
            .Highlight = True
        })

        Return report
    End Function

    ''' <summary>
    ''' Every fallback column is centered; only the field name, caption and width differ between
    ''' calls.
    ''' </summary>
    Private Shared Sub AddFallbackColumn(ByVal report As SilaGenericTableReport, ByVal fieldName As String,
                                         ByVal caption As String, ByVal width As Integer)
        report.Columns.Add(New SilaGenericTableColumn() With {
            .FieldName = fieldName,
            .Caption = caption,
            .Alignment = "center",
            .Width = width
        })
    End Sub

    ''' <summary>
    ''' Missing columns and DBNull cells become "". Amount fields get three decimals and rate fields
    ''' four, so ExchangeRate 3.75 prints as "3.7500". Both the raw TblQaid names and the aliased
    ''' query names are listed, so either row shape is formatted; any other value is its trimmed
    ''' invariant-culture text.
    ''' </summary>
    Private Shared Function FormatFallbackCell(ByVal row As DataRow, ByVal columnName As String) As String
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then
            Return ""
        End If

        If columnName = "ma" OrElse columnName = "da" OrElse
           columnName = "Currma" OrElse columnName = "Currda" OrElse
           columnName = "Debit" OrElse columnName = "Credit" OrElse
           columnName = "CurrencyDebit" OrElse columnName = "CurrencyCredit" Then
            Return ReadDecimal(row, columnName).ToString("n3", Globalization.CultureInfo.InvariantCulture)
        End If

        If columnName = "CurrSarf" OrElse columnName = "ExchangeRate" Then
            Return ReadDecimal(row, columnName).ToString("n4", Globalization.CultureInfo.InvariantCulture)
        End If

        Return Convert.ToString(row(columnName), Globalization.CultureInfo.InvariantCulture).Trim()
    End Function

    ''' <summary>
    ''' Returns the table's column names in column order, or an empty list for a null table, and
    ''' skips null column entries.
    ''' </summary>
    Private Shared Function GetColumnNames(ByVal table As DataTable) As List(Of String)
        Dim columns As New List(Of String)()
        If table Is Nothing OrElse table.Columns Is Nothing Then
            Return columns
        End If

        For Each col As DataColumn In table.Columns
            If col IsNot Nothing Then
                columns.Add(col.ColumnName)
            End If
        Next

        Return columns
    End Function

    ''' <summary>
    ''' If the column exists, the expression reads alias.[column] AS [output], with any "]" doubled
    ''' for bracket quoting. Otherwise fallbackSql is inserted verbatim under the same output name,
    ''' so the result set keeps a stable column either way. Example: "n.[QaidDate] AS [QaidDate]" or
    ''' "n.DocumentDate AS [QaidDate]".
    ''' </summary>
    Private Shared Function BuildOptionalSelectExpression(ByVal tableName As String, ByVal aliasName As String,
                                                          ByVal columnName As String, ByVal fallbackSql As String,
                                                          ByVal outputName As String) As String
        If SilaRuntimeSchemaInspector.HasDatabaseColumn(tableName, columnName) Then
            Return aliasName & ".[" & columnName.Replace("]", "]]") & "] AS [" & outputName.Replace("]", "]]") & "]"
        End If

        Return fallbackSql & " AS [" & outputName.Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' A missing column becomes an empty NVARCHAR(4000) literal, and a null value becomes N''.
    ''' ReadText therefore gets "" in both cases, never an absent column.
    ''' </summary>
    Private Shared Function BuildOptionalTextSelectExpression(ByVal tableName As String, ByVal aliasName As String,
                                                              ByVal columnName As String,
                                                              ByVal outputName As String) As String
        If SilaRuntimeSchemaInspector.HasDatabaseColumn(tableName, columnName) Then
            Return "ISNULL(" & aliasName & ".[" & columnName.Replace("]", "]]") & "], N'') AS [" & outputName.Replace("]", "]]") & "]"
        End If

        Return "CAST(N'' AS NVARCHAR(4000)) AS [" & outputName.Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' A missing column becomes an INT 0, and a null value becomes 0 through ISNULL.
    ''' </summary>
    Private Shared Function BuildOptionalNumberSelectExpression(ByVal tableName As String, ByVal aliasName As String,
                                                                ByVal columnName As String,
                                                                ByVal outputName As String) As String
        If SilaRuntimeSchemaInspector.HasDatabaseColumn(tableName, columnName) Then
            Return "ISNULL(" & aliasName & ".[" & columnName.Replace("]", "]]") & "], 0) AS [" & outputName.Replace("]", "]]") & "]"
        End If

        Return "CAST(0 AS INT) AS [" & outputName.Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Styles the off-screen journal grid for printing. PopulateColumns creates a column for every
    ''' query field, including the internal ids; all are hidden, and ApplyColumn then shows only the
    ''' chosen fields, in call order.
    ''' </summary>
    Private Shared Sub ConfigureJournalGrid(ByVal view As GridView, ByVal multiCurrency As Boolean)
        view.PopulateColumns()
        view.OptionsBehavior.Editable = False
        view.OptionsSelection.EnableAppearanceFocusedCell = False
        view.OptionsView.ShowGroupPanel = False
        view.OptionsView.ShowIndicator = False
        view.OptionsView.ColumnHeaderAutoHeight = DevExpress.Utils.DefaultBoolean.True
        view.OptionsView.RowAutoHeight = True
        view.OptionsView.ColumnAutoWidth = False
        ' ColumnAutoWidth is off, so the widths set by ApplyColumn are kept on screen, while
        ' OptionsPrint.AutoWidth fits the printed columns to the page width.
        view.OptionsPrint.AutoWidth = True
        view.OptionsPrint.PrintHeader = True
        view.OptionsPrint.PrintHorzLines = True
        view.OptionsPrint.PrintVertLines = True
        ' UsePrintStyles makes printing use AppearancePrint, which is why the screen fonts and
        ' header colour are copied into it below.
        view.OptionsPrint.UsePrintStyles = True
        view.Appearance.Row.Font = New Font("Segoe UI", 10, FontStyle.Regular)
        view.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.Appearance.Row.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        view.Appearance.HeaderPanel.Font = New Font("Segoe UI", 10, FontStyle.Bold)
        view.Appearance.HeaderPanel.BackColor = Color.Gainsboro
        view.Appearance.HeaderPanel.Options.UseBackColor = True
        view.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        view.AppearancePrint.Row.Font = view.Appearance.Row.Font
        view.AppearancePrint.HeaderPanel.Font = view.Appearance.HeaderPanel.Font
        view.AppearancePrint.HeaderPanel.BackColor = Color.Gainsboro
        view.AppearancePrint.HeaderPanel.Options.UseBackColor = True

        ' Hiding everything first means a field left out of the ApplyColumn calls, such as QaidID
        ' or TreeID, never prints.
        For Each col As DevExpress.XtraGrid.Columns.GridColumn In view.Columns
            col.Visible = False
        Next

        ' visibleIndex is passed ByRef, so each visible column takes the next slot. When
        ' multiCurrency is False the four currency columns take no slots.
        Dim visibleIndex = 0
        ApplyColumn(view, "RowNo", "ت.م", 45, True, visibleIndex)
        ApplyColumn(view, "Debit", "مدين", 95, True, visibleIndex)
        ApplyColumn(view, "Credit", "دائن", 95, True, visibleIndex)
        ApplyColumn(view, "AccountName", "اسم الحساب", 340, True, visibleIndex)
        ApplyColumn(view, "TreeCostName", "مركز التكلفة", 125, True, visibleIndex)
        ApplyColumn(view, "WorkOrderName", "أمر العمل", 110, True, visibleIndex)
        ApplyColumn(view, "Bayan", "البيان", 260, True, visibleIndex)
        ApplyColumn(view, "CurrencyDebit", "مدين العملة", 95, multiCurrency, visibleIndex)
        ApplyColumn(view, "CurrencyCredit", "دائن العملة", 95, multiCurrency, visibleIndex)
        ApplyColumn(view, "CurrencyName", "العملة", 80, multiCurrency, visibleIndex)
        ApplyColumn(view, "ExchangeRate", "سعر الصرف", 80, multiCurrency, visibleIndex)

        ' Number formats are set whether or not the column is visible, so they are already in
        ' place if visibility changes.
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In view.Columns
            If column Is Nothing Then
                Continue For
            End If

            If column.FieldName = "Debit" OrElse column.FieldName = "Credit" OrElse
               column.FieldName = "CurrencyDebit" OrElse column.FieldName = "CurrencyCredit" Then
                column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                column.DisplayFormat.FormatString = "n3"
            ElseIf column.FieldName = "ExchangeRate" Then
                column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                column.DisplayFormat.FormatString = "n4"
            End If

            If column.Visible Then
                column.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
                column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                column.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                If column.FieldName = "Bayan" Then
                    column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                End If
            End If
        Next
    End Sub

    Private Shared Sub ConfigureGrid(ByVal view As GridView, ByVal multiCurrency As Boolean)
        view.PopulateColumns()
        view.OptionsBehavior.Editable = False
        view.OptionsSelection.EnableAppearanceFocusedCell = False
        view.OptionsView.ShowGroupPanel = False
        view.OptionsView.ShowIndicator = False
        view.OptionsView.ColumnHeaderAutoHeight = DevExpress.Utils.DefaultBoolean.True
        view.OptionsView.RowAutoHeight = True
        view.OptionsView.ColumnAutoWidth = False
        view.OptionsPrint.AutoWidth = True
        view.OptionsPrint.PrintHeader = True
        view.OptionsPrint.UsePrintStyles = True
        view.Appearance.Row.Font = New Font("Segoe UI", 10, FontStyle.Regular)
        view.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.Appearance.Row.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        view.Appearance.HeaderPanel.Font = New Font("Segoe UI", 10, FontStyle.Bold)
        view.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        view.AppearancePrint.Row.Font = view.Appearance.Row.Font
        view.AppearancePrint.HeaderPanel.Font = view.Appearance.HeaderPanel.Font

        For Each col As DevExpress.XtraGrid.Columns.GridColumn In view.Columns
            col.Visible = False
        Next

        Dim visibleIndex = 0
        ApplyColumn(view, "GridIndex", "م", 40, True, visibleIndex)
        ApplyColumn(view, "TreeParentName", "الحساب الأب", 170, True, visibleIndex)
        ApplyColumn(view, "TreeName", "الحساب", 230, True, visibleIndex)
        ApplyColumn(view, "TreeCostName", "مركز التكلفة", 130, True, visibleIndex)
        ApplyColumn(view, "Note", "البيان", 220, True, visibleIndex)
        ApplyColumn(view, "Currma", "مدين العملة", 95, multiCurrency, visibleIndex)
        ApplyColumn(view, "Currda", "دائن العملة", 95, multiCurrency, visibleIndex)
        ApplyColumn(view, "CurrName", "العملة", 80, multiCurrency, visibleIndex)
        ApplyColumn(view, "CurrSarf", "سعر الصرف", 80, multiCurrency, visibleIndex)
        ApplyColumn(view, "ma", "المدين", 105, True, visibleIndex)
        ApplyColumn(view, "da", "الدائن", 105, True, visibleIndex)

        For Each column As DevExpress.XtraGrid.Columns.GridColumn In view.Columns
            If column Is Nothing Then
                Continue For
            End If

            If column.FieldName = "ma" OrElse column.FieldName = "da" OrElse
               column.FieldName = "Currma" OrElse column.FieldName = "Currda" Then
                column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                column.DisplayFormat.FormatString = "n3"
            ElseIf column.FieldName = "CurrSarf" Then
                column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                column.DisplayFormat.FormatString = "n4"
            End If

            If column.Visible Then
                column.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
                column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                column.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            End If
        Next
    End Sub

    ''' <summary>
    ''' A field missing from the grid is skipped without using up a slot, so the later columns move
    ''' up. If TreeCostName were absent, WorkOrderName would get index 4 instead of 5. Hidden
    ''' columns still receive their caption and width.
    ''' </summary>
    Private Shared Sub ApplyColumn(ByVal view As GridView, ByVal fieldName As String, ByVal caption As String,
                                   ByVal width As Integer, ByVal visible As Boolean, ByRef visibleIndex As Integer)
        Dim column = view.Columns.ColumnByFieldName(fieldName)
        If column Is Nothing Then
            Return
        End If

        column.Caption = caption
        column.Visible = visible
        If visible Then
            column.VisibleIndex = visibleIndex
            visibleIndex += 1
        End If
        column.Width = width
    End Sub

    ''' <summary>
    ''' Builds up to three lines: the title, the trimmed note if it is not blank, and a fixed
    ''' multi-currency line. They are drawn in a borderless 1040 by 85 box in 13pt bold with far
    ''' alignment.
    ''' </summary>
    Private Shared Sub DrawStandardHeader(ByVal e As CreateAreaEventArgs, ByVal title As String,
                                          ByVal note As String, ByVal multiCurrency As Boolean)
        Dim text = title
        If Not String.IsNullOrWhiteSpace(note) Then
            text &= vbCrLf & note.Trim()
        End If
        If multiCurrency Then
            text &= vbCrLf & "قيد مالي بأكثر من عملة"
        End If

        Dim hotel = e.Graph.DrawString(text, Color.Black, New RectangleF(10, 10, 1040, 85), BorderSide.None)
        hotel.Font = New Font("Segoe UI", 13, FontStyle.Bold)
        hotel.StringFormat = New BrickStringFormat(StringAlignment.Far)
    End Sub

    ''' <summary>
    ''' Both totals are shown on one line with three decimals, inside a bordered grey box with
    ''' centered text. It is drawn in the report footer area, after the grid rows.
    ''' </summary>
    Private Shared Sub DrawStandardTotalsFooter(ByVal e As CreateAreaEventArgs, ByVal totalDebit As Decimal,
                                                ByVal totalCredit As Decimal)
        Dim text = "إجمالي المدين : " & totalDebit.ToString("n3", Globalization.CultureInfo.InvariantCulture) &
                   "        إجمالي الدائن : " & totalCredit.ToString("n3", Globalization.CultureInfo.InvariantCulture)
        Dim brick = e.Graph.DrawString(text, Color.Black, New RectangleF(10, 8, 1040, 34),
                                       BorderSide.Right Or BorderSide.Left Or BorderSide.Top Or BorderSide.Bottom)
        brick.BackColor = Color.Gainsboro
        brick.Font = New Font("Segoe UI", 12, FontStyle.Bold)
        brick.StringFormat = New BrickStringFormat(StringAlignment.Center)
    End Sub

    Private Shared Sub DrawHeader(ByVal e As CreateAreaEventArgs, ByVal title As String, ByVal note As String,
                                  ByVal multiCurrency As Boolean)
        Dim multiCurrencyText = If(multiCurrency, vbCrLf & vbCrLf & " قيد مالـي بأكثر من عمــلــة ", "")
        Dim hotel = e.Graph.DrawString(title & " | " & (If(note, "")).Trim() & multiCurrencyText, Color.Black,
                                        New RectangleF(10, 10, 1000, 80), BorderSide.None)
        hotel.Font = New Font("Segoe UI", 13, FontStyle.Bold)
        hotel.StringFormat = New BrickStringFormat(StringAlignment.Far)
    End Sub

    Private Shared Sub DrawTotalsFooter(ByVal e As CreateAreaEventArgs, ByVal totalDebit As Decimal,
                                        ByVal totalCredit As Decimal)
        Dim text = "إجمـالي المدين : " & totalDebit.ToString("n3", Globalization.CultureInfo.InvariantCulture) &
                   "      إجمـالي الدائـن : " & totalCredit.ToString("n3", Globalization.CultureInfo.InvariantCulture)
        Dim ano = e.Graph.DrawString(text, Color.Black, New RectangleF(10, 10, 1000, 30),
                                      BorderSide.Right Or BorderSide.Left Or BorderSide.Top Or BorderSide.Bottom)
        ano.Font = New Font("Segoe UI", 12, FontStyle.Bold)
        ano.StringFormat = New BrickStringFormat(StringAlignment.Center)
    End Sub

    ''' <summary>
    ''' A null signature is drawn as an empty string, so the footer area is still created.
    ''' </summary>
    Private Shared Sub DrawSignatureFooter(ByVal e As CreateAreaEventArgs, ByVal signatureText As String)
        Dim footer = e.Graph.DrawString(If(signatureText, ""), Color.Black, New RectangleF(10, 10, 1000, 30), BorderSide.None)
        footer.Font = New Font("Segoe UI", 12, FontStyle.Bold)
        footer.StringFormat = New BrickStringFormat(StringAlignment.Center)
    End Sub

    ''' <summary>
    ''' Document number falls back from DocumentNo to QaidMalyID, and the date from DocumentDate to
    ''' QaidDate. Both dates go through ReadDateText, so a parsable value shows as yyyy/MM/dd.
    ''' </summary>
    Private Shared Function BuildStandardTitle(ByVal header As DataRow, ByVal qaidId As Integer,
                                               ByVal rows As DataTable) As String
        ' FirstNonEmpty returns a non-blank default label when SheetName is empty, so the title
        ' and InferJournalKind's fallback never get an empty sheet name.
        Dim sheetName = FirstNonEmpty(ReadText(header, "SheetName"), "قيد مالي")
        Dim documentNo = FirstNonEmpty(ReadText(header, "DocumentNo"), ReadText(header, "QaidMalyID"))
        Dim documentDate = ReadDateText(header, "DocumentDate")
        If documentDate = "" Then
            documentDate = ReadDateText(header, "QaidDate")
        End If
        Dim journalKind = InferJournalKind(rows, sheetName)

        Return "تسلسل " & sheetName.Trim() & " رقم : [ " & documentNo & " ] - [ قيد رقم : " & qaidId.ToString(Globalization.CultureInfo.InvariantCulture) & " ] - [ تاريخ القيد : " & documentDate & " ] [ " & journalKind & " ]"
    End Function

    ''' <summary>
    ''' Returns the fixed expense label as soon as a line with a positive Debit has a
    ''' ParentAccountName containing the fixed Arabic keyword. Otherwise it returns the trimmed
    ''' fallback, or the default label when the fallback is blank. Credit-only lines are never
    ''' checked.
    ''' </summary>
    Private Shared Function InferJournalKind(ByVal rows As DataTable, ByVal fallback As String) As String
        If rows IsNot Nothing AndAlso rows.Columns.Contains("ParentAccountName") AndAlso rows.Columns.Contains("Debit") Then
            For Each dr As DataRow In rows.Rows
                If ReadDecimal(dr, "Debit") > 0 Then
                    If If(dr("ParentAccountName"), "").ToString().Trim().Contains("مصروف") Then
                        Return "قيد مصروف"
                    End If
                End If
            Next
        End If

        Dim fallbackValue = If(fallback, "").Trim()
        Return If(fallbackValue <> "", fallbackValue, "قيد مالي")
    End Function

    Private Shared Function BuildTitle(ByVal header As DataRow, ByVal qaidId As Integer,
                                       ByVal multiCurrency As Boolean) As String
        Dim sheetName = FirstNonEmpty(ReadText(header, "SheetName"), "قيد مالي")
        Dim documentNo = FirstNonEmpty(ReadText(header, "DocumentNo"), ReadText(header, "QaidMalyID"))
        Dim documentDate = ReadDateText(header, "DocumentDate")
        If documentDate = "" Then
            documentDate = ReadDateText(header, "QaidDate")
        End If
        Return "تسلسل " & sheetName & " [ رقم : " & documentNo & " ] - [ قيـد رقم : " & qaidId.ToString(Globalization.CultureInfo.InvariantCulture) & " ]  - [ تاريخ القيد : " & documentDate & " ] "
    End Function

    ''' <summary>
    ''' True if any line uses a currency id other than the system one, or has a rate that differs
    ''' from 1. Both ids must be positive for the id test to apply. The raw CurrSarf is read, so a
    ''' null rate reads as 0 and is ignored. A rate of 3.75 returns True; 1.00005 is within the
    ''' 0.0001 tolerance and does not.
    ''' </summary>
    Private Shared Function HasMultiCurrency(ByVal rows As DataTable) As Boolean
        If rows Is Nothing OrElse rows.Rows.Count = 0 Then
            Return False
        End If

        Dim systemCurrencyId = SafeSystemCurrencyId()
        For Each dr As DataRow In rows.Rows
            Dim currencyId = ReadInt(dr, "CurrID")
            Dim exchangeRate = ReadDecimal(dr, "CurrSarf")
            If currencyId > 0 AndAlso systemCurrencyId > 0 AndAlso currencyId <> systemCurrencyId Then
                Return True
            End If
            If exchangeRate <> 0 AndAlso Math.Abs(exchangeRate - 1D) > 0.0001D Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' A missing column gives 0, and null or unconvertible cells add 0 through ReadDecimal, so the
    ''' totals never throw on bad cells.
    ''' </summary>
    Private Shared Function SumColumn(ByVal rows As DataTable, ByVal columnName As String) As Decimal
        If rows Is Nothing OrElse Not rows.Columns.Contains(columnName) Then
            Return 0D
        End If

        Dim total As Decimal = 0D
        For Each dr As DataRow In rows.Rows
            total += ReadDecimal(dr, columnName)
        Next
        Return total
    End Function

    ''' <summary>
    ''' Shares its guard with the other readers: a null row, a row without a table, a missing column
    ''' or DBNull all give the type's empty value.
    ''' </summary>
    Private Shared Function ReadText(ByVal row As DataRow, ByVal columnName As String) As String
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then
            Return ""
        End If
        Return Convert.ToString(row(columnName), Globalization.CultureInfo.InvariantCulture).Trim()
    End Function

    ''' <summary>
    ''' The value is turned into invariant text and parsed back. If parsing succeeds the result is
    ''' yyyy/MM/dd; otherwise the trimmed raw text is returned, so an odd value still appears as it
    ''' is stored.
    ''' </summary>
    Private Shared Function ReadDateText(ByVal row As DataRow, ByVal columnName As String) As String
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then
            Return ""
        End If

        Dim parsedDate As DateTime
        If DateTime.TryParse(Convert.ToString(row(columnName), Globalization.CultureInfo.InvariantCulture), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, parsedDate) Then
            Return parsedDate.ToString("yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture)
        End If

        Return Convert.ToString(row(columnName), Globalization.CultureInfo.InvariantCulture).Trim()
    End Function

    ''' <summary>
    ''' Any conversion failure, such as non-numeric text or overflow, gives 0, which callers treat
    ''' as "no id".
    ''' </summary>
    Private Shared Function ReadInt(ByVal row As DataRow, ByVal columnName As String) As Integer
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then
            Return 0
        End If
        Try
            Return Convert.ToInt32(row(columnName), Globalization.CultureInfo.InvariantCulture)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Any conversion failure gives 0, so one bad cell shifts a sum by nothing instead of stopping
    ''' the export.
    ''' </summary>
    Private Shared Function ReadDecimal(ByVal row As DataRow, ByVal columnName As String) As Decimal
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then
            Return 0D
        End If
        Try
            Return Convert.ToDecimal(row(columnName), Globalization.CultureInfo.InvariantCulture)
        Catch
            Return 0D
        End Try
    End Function

    ''' <summary>
    ''' If the conversion throws, 1 is used as the system currency id. A value that converts to 0
    ''' turns off the currency-id test in HasMultiCurrency, leaving only the rate test.
    ''' </summary>
    Private Shared Function SafeSystemCurrencyId() As Integer
        Try
            Return Convert.ToInt32(SysCurrID, Globalization.CultureInfo.InvariantCulture)
        Catch
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Returns the first value that is not null or whitespace, trimmed, or "" if there is none.
    ''' ("", "  45 ") gives "45".
    ''' </summary>
    Private Shared Function FirstNonEmpty(ByVal ParamArray values() As String) As String
        If values Is Nothing Then
            Return ""
        End If

        For Each value In values
            If Not String.IsNullOrWhiteSpace(value) Then
                Return value.Trim()
            End If
        Next

        Return ""
    End Function
End Class
