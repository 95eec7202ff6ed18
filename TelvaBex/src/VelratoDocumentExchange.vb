' Exports one invoice, journal entry or receipt from a SQL Server database into an .xlsx workbook.
' Each public export first checks the target path through Prepare, then opens a single connection
' and reads the document header. It resolves the document type and display name through
' LoadBookInfo and reads the company title, then fills an ExportInfo with parallel column
' captions, number formats and per-row value arrays. Related names (items, units, barcodes,
' accounts, cost centers, currencies) are fetched in batches of distinct positive IDs and joined
' in memory through dictionary lookups, and any miss becomes a blank cell. WriteWorkbook lays the
' result out on a right-to-left sheet, adds a hidden sheet of key/value pairs describing the
' export, saves, and returns the path.
Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet

''' <summary>
''' Every member is Shared, and the private constructor keeps the class from being instantiated. The
''' three Export functions are the only entry points, and each returns the path it was given once
''' the file has been saved.
''' </summary>
Public NotInheritable Class VelratoDocumentExchange

    ''' <summary>
    ''' Name of the visible sheet. It is also written under the LineSheet key on the hidden sheet,
    ''' so a reader of the file can find the line rows by sheet name.
    ''' </summary>
    Private Const LineSheetName As String = "المستند"
    Private Const FingerprintSheetName As String = "VelratoDocument"
    ''' <summary>
    ''' These are 1-based row numbers written into the hidden sheet. They must agree with the
    ''' 0-based indexes WriteWorkbook uses: captions at index 5 become row 6, and the first line at
    ''' index 6 becomes row 7. Moving the layout means changing these constants as well.
    ''' </summary>
    Private Const HeaderSheetRow As Integer = 6
    Private Const FirstLineSheetRow As Integer = 7
    ''' <summary>
    ''' HeaderFill is used for the caption row's fill and its thin borders, HeaderAccent for that
    ''' row's thick bottom border, and GridLine for the thin borders around the data cells.
    ''' </summary>
    Private Shared ReadOnly HeaderFill As Color = Color.FromArgb(23, 55, 94)
    Private Shared ReadOnly HeaderAccent As Color = Color.FromArgb(0, 158, 206)
    Private Shared ReadOnly GridLine As Color = Color.FromArgb(208, 215, 224)
    ''' <summary>
    ''' Read once when the type is initialized, from the file version resource of the assembly's
    ''' file. It can be Nothing, which FingerprintPairs turns into an empty string.
    ''' </summary>
    Private Shared ReadOnly ExporterVersionText As String =
        FileVersionInfo.GetVersionInfo(GetType(VelratoDocumentExchange).Assembly.Location).FileVersion

    ''' <summary>
    ''' Captions and ColumnFormats are parallel lists: entry n of each describes column n.
    ''' WriteWorkbook reads ColumnFormats by caption index, so both lists need the same length. Each
    ''' Rows array holds one value per column as a String, Decimal or Date, and an empty string
    ''' stands for a blank cell.
    ''' </summary>
    Private NotInheritable Class ExportInfo
        Public Kind As String = ""
        ''' <summary>
        ''' Stays 0 unless LoadBookInfo finds the sheet row. ExportReceipt relies on this value to
        ''' choose which account is the main one.
        ''' </summary>
        Public DocumentType As Long
        Public DocumentNo As String = ""
        Public DocumentDate As Date?
        Public PartyName As String = ""
        Public CurrencyName As String = ""
        Public Company As String = ""
        ''' <summary>
        ''' Starts as the fallback name passed to Prepare. LoadBookInfo replaces it only when the
        ''' database supplies a non-empty name.
        ''' </summary>
        Public KindName As String = ""
        Public ReadOnly Captions As New List(Of String)()
        Public ReadOnly ColumnFormats As New List(Of String)()
        Public ReadOnly Rows As New List(Of Object())()
    End Class

    ''' <summary>
    ''' LineId holds the line's IDNumber, the same key LoadSerials groups serial numbers under. IDs
    ''' read as NULL become 0, Chunks drops 0, and so the lookups for such lines come back blank.
    ''' </summary>
    Private NotInheritable Class InvoiceLine
        Public LineId As Long
        Public ItemId As Long
        Public UnitId As Long
        Public Quantity As Decimal?
        Public Price As Decimal?
        Public Expiry As Date?
        Public FallbackName As String = ""
    End Class

    ''' <summary>
    ''' A single row of the journal entry as read from TblQaid. Nullable amounts stay Nothing so
    ''' they end up as blank cells rather than zeros.
    ''' </summary>
    Private NotInheritable Class JournalLine
        Public TreeId As Long
        Public Debit As Decimal?
        Public Credit As Decimal?
        Public Note As String = ""
        Public CostCenterId As Long
        Public CurrId As Long
        Public Rate As Decimal?
    End Class

    Private NotInheritable Class ItemRow
        Public Code As String = ""
        Public Name As String = ""
    End Class

    ''' <summary>
    ''' Used for both accounts and cost centers. Number is converted to nvarchar in SQL and then
    ''' trimmed, so it is written as text under the "@" format.
    ''' </summary>
    Private NotInheritable Class TreeRow
        Public Number As String = ""
        Public Name As String = ""
    End Class

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The header query must match the FatoraID and the sheet and must not be marked deleted,
    ''' otherwise it throws before any workbook is created. The same sheetId is used as the
    ''' DocumentType filter on the invoice, line and serial tables, and as the SheetID passed to
    ''' LoadBookInfo.
    ''' </summary>
    Public Shared Function ExportInvoice(connectionString As String, fatoraId As Long, sheetId As Long, path As String) As String
        Dim info = Prepare("Invoice", "فاتورة", path)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Dim lines As List(Of InvoiceLine)
            Dim items As Dictionary(Of Long, ItemRow)
            Dim units As Dictionary(Of Long, String)
            Dim barcodes As Dictionary(Of Long, List(Of Tuple(Of Long, String)))
            Dim serials As Dictionary(Of Long, List(Of String))
            Using command As New SqlCommand("SELECT f.DocumentNo,f.DocumentDate,ISNULL(t.TreeName,N''),ISNULL(c.CurrName,N'') " &
                                            "FROM dbo.TblFatora f " &
                                            "LEFT JOIN dbo.TblTree t ON t.TreeID=f.TreeID " &
                                            "LEFT JOIN dbo.TblCurrency c ON c.CurrID=f.CurrID " &
                                            "WHERE f.FatoraID=@FatoraID AND f.DocumentType=@Sheet AND ISNULL(f.Del,0)<>1", connection)
                command.Parameters.Add("@FatoraID", SqlDbType.BigInt).Value = fatoraId
                command.Parameters.Add("@Sheet", SqlDbType.BigInt).Value = sheetId
                Using reader = command.ExecuteReader()
                    If Not reader.Read() Then
                        Throw New InvalidOperationException("الفاتورة غير موجودة أو محذوفة.")
                    End If
                    info.DocumentNo = Text(reader, 0)
                    info.DocumentDate = DateOf(reader, 1)
                    info.PartyName = Text(reader, 2)
                    info.CurrencyName = Text(reader, 3)
                End Using
            End Using

            ' Runs after the header reader has been disposed, because the connection serves one
            ' open reader at a time and every helper issues its own command on it.
            LoadBookInfo(connection, sheetId, info)
            info.Company = CompanyName(connection)
            ' Eight captions and eight formats, one per column: text columns use "@", quantity
            ' shows three decimals, price shows up to seven, and expiry is a date.
            info.Captions.AddRange(New String() {"كود الصنف", "الباركود", "اسم الصنف", "الوحدة", "الكمية", "السعر", "تاريخ الصلاحية", "الأرقام التسلسلية"})
            info.ColumnFormats.AddRange(New String() {"@", "@", "@", "@", "#,##0.000", "#,##0.0######", "yyyy/mm/dd", "@"})

            ' Lines arrive in IDNumber order with hidden rows left out. Each lookup then runs once
            ' per batch of distinct IDs rather than once per line.
            lines = LoadInvoiceLines(connection, fatoraId, sheetId)
            items = LoadItems(connection, lines.Select(Function(l) l.ItemId).ToList())
            units = LoadUnitNames(connection, lines.Select(Function(l) l.UnitId).ToList())
            barcodes = LoadBarcodes(connection, lines.Select(Function(l) l.ItemId).ToList())
            serials = LoadSerials(connection, fatoraId, sheetId)
            ' Each line becomes one row in caption order. A missing item leaves the code blank,
            ' and the name falls back to the line's stored ItemName when the item is missing or
            ' its name is empty.
            For Each line In lines
                Dim item As ItemRow = Nothing
                items.TryGetValue(line.ItemId, item)
                Dim unitName As String = ""
                units.TryGetValue(line.UnitId, unitName)
                info.Rows.Add(New Object() {
                    If(item Is Nothing, "", item.Code),
                    BarcodeFor(barcodes, line.ItemId, line.UnitId),
                    If(item IsNot Nothing AndAlso item.Name <> "", item.Name, line.FallbackName),
                    unitName,
                    NullableValue(line.Quantity),
                    NullableValue(line.Price),
                    NullableValue(line.Expiry),
                    JoinSerials(serials, line.LineId)})
            Next
        End Using

        Return WriteWorkbook(info, path)
    End Function

    ''' <summary>
    ''' The sheet is not supplied by the caller. It comes from the first TblQaidNo row ordered by
    ''' DocumentType, and if that value is NULL or 0, LoadBookInfo does nothing, so DocumentType
    ''' stays 0 and KindName keeps its fallback.
    ''' </summary>
    Public Shared Function ExportJournal(connectionString As String, qaidId As Long, path As String) As String
        Dim info = Prepare("Journal", "قيد مالي", path)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Dim sheetId As Long = 0
            ' Throws when no live number row exists for the entry, before any lines are read.
            Using command As New SqlCommand("SELECT TOP(1) n.DocumentNo,n.DocumentDate,n.DocumentType " &
                                            "FROM dbo.TblQaidNo n WHERE n.QaidID=@QaidID AND ISNULL(n.Del,0)<>1 ORDER BY n.DocumentType", connection)
                command.Parameters.Add("@QaidID", SqlDbType.BigInt).Value = qaidId
                Using reader = command.ExecuteReader()
                    If Not reader.Read() Then
                        Throw New InvalidOperationException("القيد غير موجود أو محذوف.")
                    End If
                    info.DocumentNo = Text(reader, 0)
                    info.DocumentDate = DateOf(reader, 1)
                    sheetId = LongOf(reader, 2)
                End Using
            End Using
            LoadBookInfo(connection, sheetId, info)
            info.Company = CompanyName(connection)
            info.Captions.AddRange(New String() {"رقم الحساب", "اسم الحساب", "مدين", "دائن", "البيان", "مركز التكلفة", "العملة", "سعر الصرف"})
            info.ColumnFormats.AddRange(New String() {"@", "@", "#,##0.000", "#,##0.000", "@", "@", "@", "#,##0.0######"})

            Dim lines As New List(Of JournalLine)()
            ' ISNULL on CurrSarf makes Rate 0 instead of blank, while Debit and Credit keep NULLs,
            ' which are written as empty cells.
            Using command As New SqlCommand("SELECT q.TreeID,q.Currma,q.Currda,ISNULL(q.Note,N''),q.TreeCostID,q.CurrID,ISNULL(q.CurrSarf,0) " &
                                            "FROM dbo.TblQaid q WHERE q.QaidID=@QaidID AND ISNULL(q.Del,0)<>1 ORDER BY q.IDNumber", connection)
                command.Parameters.Add("@QaidID", SqlDbType.BigInt).Value = qaidId
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        lines.Add(New JournalLine() With {
                            .TreeId = LongOf(reader, 0),
                            .Debit = DecOf(reader, 1),
                            .Credit = DecOf(reader, 2),
                            .Note = Text(reader, 3),
                            .CostCenterId = LongOf(reader, 4),
                            .CurrId = LongOf(reader, 5),
                            .Rate = DecOf(reader, 6)})
                    End While
                End Using
            End Using

            ' Each lookup receives every line's ID; Chunks removes duplicates and zeros, so an
            ' entry whose lines all share one account issues a single account query.
            Dim trees = LoadTrees(connection, lines.Select(Function(l) l.TreeId).ToList())
            Dim costCenters = LoadCostCenters(connection, lines.Select(Function(l) l.CostCenterId).ToList())
            Dim currencies = LoadCurrencyNames(connection, lines.Select(Function(l) l.CurrId).ToList())

            For Each line In lines
                Dim tree As TreeRow = Nothing
                trees.TryGetValue(line.TreeId, tree)
                Dim costCenter As TreeRow = Nothing
                costCenters.TryGetValue(line.CostCenterId, costCenter)
                Dim currencyName As String = ""
                currencies.TryGetValue(line.CurrId, currencyName)
                info.Rows.Add(New Object() {
                    If(tree Is Nothing, "", tree.Number),
                    If(tree Is Nothing, "", tree.Name),
                    NullableValue(line.Debit),
                    NullableValue(line.Credit),
                    line.Note,
                    If(costCenter Is Nothing, "", costCenter.Name),
                    currencyName,
                    NullableValue(line.Rate)})
                ' The header currency is the first non-empty resolved currency in line order. For
                ' example, lines with currencies blank, X, Y give X in the header.
                If info.CurrencyName = "" AndAlso currencyName <> "" Then info.CurrencyName = currencyName
            Next
        End Using

        Return WriteWorkbook(info, path)
    End Function

    ''' <summary>
    ''' Produces a single row. The receipt's own DocumentType column, read into fromType, is the
    ''' value passed to LoadBookInfo as the sheet id, while the caller's sheetId is used only to
    ''' filter the receipt row.
    ''' </summary>
    Public Shared Function ExportReceipt(connectionString As String, esalId As Long, sheetId As Long, path As String) As String
        Dim info = Prepare("Receipt", "إيصال", path)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Dim treeMa As Long = 0
            Dim treeDa As Long = 0
            Dim costCenterId As Long = 0
            Dim fromType As Long = 0
            Dim amount As Decimal? = Nothing
            Dim discount As Decimal? = Nothing
            Dim rate As Decimal? = Nothing
            Dim currId As Long = 0
            Dim note As String = ""
            Using command As New SqlCommand("SELECT e.DocumentNo,e.DocumentDate,e.DocumentType,e.TreeID_ma,e.TreeID_da,e.CurrEsalAlQema,e.CurrEsalAlkhasm,ISNULL(e.EsalNote,N''),e.CurrID,ISNULL(e.CurrSarf,0),e.TreeCostID " &
                                            "FROM dbo.TblEsal e WHERE e.EsalID=@EsalID AND e.DocumentType=@Sheet AND ISNULL(e.Del,0)<>1", connection)
                command.Parameters.Add("@EsalID", SqlDbType.BigInt).Value = esalId
                command.Parameters.Add("@Sheet", SqlDbType.BigInt).Value = sheetId
                Using reader = command.ExecuteReader()
                    If Not reader.Read() Then
                        Throw New InvalidOperationException("الإيصال غير موجود أو محذوف.")
                    End If
                    info.DocumentNo = Text(reader, 0)
                    info.DocumentDate = DateOf(reader, 1)
                    fromType = LongOf(reader, 2)
                    treeMa = LongOf(reader, 3)
                    treeDa = LongOf(reader, 4)
                    amount = DecOf(reader, 5)
                    discount = DecOf(reader, 6)
                    note = Text(reader, 7)
                    currId = LongOf(reader, 8)
                    rate = DecOf(reader, 9)
                    costCenterId = LongOf(reader, 10)
                End Using
            End Using
            LoadBookInfo(connection, fromType, info)
            info.Company = CompanyName(connection)
            info.Captions.AddRange(New String() {"التاريخ", "رقم الإيصال", "الحساب", "اسم الحساب", "المبلغ", "الخصم", "البيان", "الخزينة", "مركز التكلفة", "العملة", "سعر الصرف"})
            info.ColumnFormats.AddRange(New String() {"yyyy/mm/dd", "@", "@", "@", "#,##0.000", "#,##0.000", "@", "@", "@", "@", "#,##0.0######"})

            ' The choice depends on the DocumentType that LoadBookInfo resolved. With type 9 the
            ' TreeID_ma side is the main account and TreeID_da is the cash side; with any other
            ' type, including 0 when no sheet row was found, the sides are swapped.
            Dim isReceipt = info.DocumentType = 9
            Dim mainTree = If(isReceipt, treeMa, treeDa)
            Dim cashTree = If(isReceipt, treeDa, treeMa)
            ' Both accounts go in one batch. If they are equal, or either is 0, Chunks removes the
            ' duplicate or the zero.
            Dim trees = LoadTrees(connection, New Long() {mainTree, cashTree}.ToList())
            Dim costCenters = LoadCostCenters(connection, New Long() {costCenterId}.ToList())
            Dim currencyNames = LoadCurrencyNames(connection, New Long() {currId}.ToList())
            Dim mainRow As TreeRow = Nothing
            trees.TryGetValue(mainTree, mainRow)
            Dim cashRow As TreeRow = Nothing
            trees.TryGetValue(cashTree, cashRow)
            Dim costCenter As TreeRow = Nothing
            costCenters.TryGetValue(costCenterId, costCenter)
            Dim currencyName As String = ""
            currencyNames.TryGetValue(currId, currencyName)
            ' The header's account line shows the main account's name, and the header currency is
            ' the receipt's currency even when that is blank.
            info.PartyName = If(mainRow Is Nothing, "", mainRow.Name)
            info.CurrencyName = currencyName
            ' Eleven values matching the eleven captions. The cash account column is filled only
            ' for types 8 and 9 and left blank for everything else.
            info.Rows.Add(New Object() {
                NullableValue(info.DocumentDate),
                info.DocumentNo,
                If(mainRow Is Nothing, "", mainRow.Number),
                If(mainRow Is Nothing, "", mainRow.Name),
                NullableValue(amount),
                NullableValue(discount),
                note,
                If((info.DocumentType = 8 OrElse info.DocumentType = 9), If(cashRow Is Nothing, "", cashRow.Name), ""),
                If(costCenter Is Nothing, "", costCenter.Name),
                currencyName,
                NullableValue(rate)})
        End Using

        Return WriteWorkbook(info, path)
    End Function

    ''' <summary>
    ''' Checks the path before any connection is opened, so a blank path fails without touching the
    ''' database.
    ''' </summary>
    Private Shared Function Prepare(kind As String, fallbackKindName As String, path As String) As ExportInfo
        If String.IsNullOrWhiteSpace(path) Then Throw New ArgumentException("حدد مسار ملف Excel.", NameOf(path))
        Return New ExportInfo() With {
            .Kind = kind,
            .KindName = fallbackKindName}
    End Function

    ''' <summary>
    ''' A SpreadsheetControl hosts the workbook document and is disposed once the save completes.
    ''' Layout: rows 0–3 hold the title block, row 4 is left empty, row 5 holds the captions and
    ''' data starts at row 6.
    ''' </summary>
    Private Shared Function WriteWorkbook(info As ExportInfo, path As String) As String
        Using spreadsheet As New SpreadsheetControl()
            Dim workbook = spreadsheet.Document
            ' Sets the document unit to points, so the row heights of 26 and 30 set later are in
            ' points.
            workbook.Unit = DevExpress.Office.DocumentUnit.Point
            workbook.Styles.DefaultStyle.Font.Name = "Segoe UI"
            workbook.Styles.DefaultStyle.Font.Size = 11

            ' Strips any extra default sheets, so the saved file holds exactly the line sheet plus
            ' the hidden sheet added at the end.
            While workbook.Worksheets.Count > 1
                workbook.Worksheets.RemoveAt(workbook.Worksheets.Count - 1)
            End While
            Dim sheet = workbook.Worksheets(0)
            sheet.Name = LineSheetName
            sheet.ActiveView.ShowRightToLeft = True
            sheet(0, 0).Value = info.Company
            sheet(1, 0).Value = info.KindName
            sheet(2, 0).Value = "رقم المستند: " & info.DocumentNo
            If info.DocumentDate.HasValue Then
                sheet(2, 1).Value = "التاريخ: " & info.DocumentDate.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            End If
            sheet(3, 0).Value = If(info.PartyName <> "", "الحساب: " & info.PartyName, "")
            If info.CurrencyName <> "" Then sheet(3, 1).Value = "العملة: " & info.CurrencyName

            Dim lastColumn = info.Captions.Count - 1
            ' A minimum of one data row keeps the range valid when there are no lines. For
            ' example, 3 rows give lastRow 8 (data at indexes 6–8), and 0 rows give 6, a single
            ' empty bordered row.
            Dim lastRow = 5 + Math.Max(info.Rows.Count, 1)
            With sheet.Range.FromLTRB(0, 0, lastColumn, lastRow)
                .Font.Name = "Segoe UI"
                .Font.Size = 11
                .Alignment.Vertical = SpreadsheetVerticalAlignment.Center
            End With

            For column = 0 To lastColumn
                Dim caption = info.Captions(column)
                sheet(5, column).Value = caption
                ' Width follows caption length, clamped to between 12 and 60 characters. For
                ' example, 10 characters gives 17.5, 4 gives 9.4 which rises to 12, and 50 gives
                ' 71.5 which is cut to 60.
                Dim width = caption.Length * 1.35 + 4.0
                sheet.Columns(column).WidthInCharacters = Math.Min(60.0, Math.Max(12.0, width))
                With sheet.Range.FromLTRB(column, 6, column, lastRow)
                    .NumberFormat = info.ColumnFormats(column)
                    ' Formats apply to the whole data range of the column before values are
                    ' written. Numeric and date columns are centered, and text columns keep the
                    ' default alignment.
                    If info.ColumnFormats(column) <> "@" Then .Alignment.Horizontal = SpreadsheetHorizontalAlignment.Center
                End With
            Next

            For rowIndex = 0 To info.Rows.Count - 1
                Dim values = info.Rows(rowIndex)
                ' Math.Min stops a row with more values than captions from spilling past the last
                ' column. A shorter row simply leaves its trailing cells empty.
                For column = 0 To Math.Min(values.Length - 1, lastColumn)
                    WriteValue(sheet, 6 + rowIndex, column, values(column))
                Next
            Next

            ' Styles the caption row at index 5, the sheet's sixth row, which is the HeaderRow
            ' value recorded in the fingerprint.
            With sheet.Range.FromLTRB(0, 5, lastColumn, 5)
                .FillColor = HeaderFill
                .Font.Color = Color.White
                .Font.Bold = True
                .Alignment.Horizontal = SpreadsheetHorizontalAlignment.Center
                .Borders.SetAllBorders(HeaderFill, BorderLineStyle.Thin)
                .Borders.BottomBorder.LineStyle = BorderLineStyle.Thick
                .Borders.BottomBorder.Color = HeaderAccent
            End With
            sheet.Rows(0).Height = 26
            sheet.Rows(5).Height = 30
            sheet.Range.FromLTRB(0, 6, lastColumn, lastRow).Borders.SetAllBorders(GridLine, BorderLineStyle.Thin)

            ' The hidden sheet has the marker text in A1, then one pair per row from row 2 onward,
            ' with the key in column A and the value in column B, in the order FingerprintPairs
            ' returns them.
            Dim fingerprintSheet = workbook.Worksheets.Add()
            fingerprintSheet.Name = FingerprintSheetName
            fingerprintSheet.VisibilityType = WorksheetVisibilityType.Hidden
            fingerprintSheet(0, 0).Value = "VELRATO_DOCUMENT_V1"
            Dim pairs = FingerprintPairs(info)
            For pairIndex = 0 To pairs.Count - 1
                fingerprintSheet(pairIndex + 1, 0).Value = pairs(pairIndex)(0)
                fingerprintSheet(pairIndex + 1, 1).Value = pairs(pairIndex)(1)
            Next

            workbook.SaveDocument(path, DocumentFormat.Xlsx)
        End Using
        Return path
    End Function

    ''' <summary>
    ''' Only String, Decimal and Date values are written, and any other type is skipped. An empty
    ''' string leaves the cell untouched, so it stays truly empty instead of holding empty text.
    ''' Decimals and dates stay typed, so the column number formats apply to them.
    ''' </summary>
    Private Shared Sub WriteValue(sheet As DevExpress.Spreadsheet.Worksheet, row As Integer, column As Integer, value As Object)
        Dim cell = sheet(row, column)
        Dim textValue = TryCast(value, String)
        If textValue IsNot Nothing Then
            If textValue <> "" Then cell.Value = textValue
        ElseIf TypeOf value Is Decimal Then
            cell.Value = CDec(value)
        ElseIf TypeOf value Is Date Then
            cell.Value = CDate(value)
        End If
    End Sub

    ''' <summary>
    ''' Twelve pairs in a fixed order. LineCount is the number of rows, which can be 0 while the
    ''' sheet still shows one blank bordered row. ExportedAt is the UTC time of the call in ISO
    ''' form, for example 2000-01-01T00:00:00Z.
    ''' </summary>
    Private Shared Function FingerprintPairs(info As ExportInfo) As List(Of String())
        Return New List(Of String()) From {
            New String() {"Kind", info.Kind},
            New String() {"DocumentType", info.DocumentType.ToString(CultureInfo.InvariantCulture)},
            New String() {"SourceDocumentNo", info.DocumentNo},
            New String() {"Date", If(info.DocumentDate.HasValue, info.DocumentDate.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), "")},
            New String() {"PartyName", info.PartyName},
            New String() {"Currency", info.CurrencyName},
            New String() {"LineSheet", LineSheetName},
            New String() {"HeaderRow", HeaderSheetRow.ToString(CultureInfo.InvariantCulture)},
            New String() {"FirstLineRow", FirstLineSheetRow.ToString(CultureInfo.InvariantCulture)},
            New String() {"LineCount", info.Rows.Count.ToString(CultureInfo.InvariantCulture)},
            New String() {"ExporterVersion", If(ExporterVersionText, "")},
            New String() {"ExportedAt", Date.UtcNow.ToString("yyyy-MM-dd'T'HH:mm:ss'Z'", CultureInfo.InvariantCulture)}
        }
    End Function

    ''' <summary>
    ''' Does nothing when the id is 0 or negative, leaving DocumentType at 0 and KindName at its
    ''' fallback. The NULLIF calls turn empty names into NULL, so DocumentTypeName wins over
    ''' SheetName, and when both are empty the fallback from Prepare stays.
    ''' </summary>
    Private Shared Sub LoadBookInfo(connection As SqlConnection, sheetId As Long, info As ExportInfo)
        If sheetId <= 0 Then Return
        Using command As New SqlCommand("SELECT TOP(1) s.DocumentType,ISNULL(NULLIF(dt.DocumentTypeName,N''),NULLIF(s.SheetName,N'')) " &
                                        "FROM dbo.TblSheet s LEFT JOIN dbo.TblDocumentType dt ON dt.DocumentType=s.DocumentType WHERE s.SheetID=@Sheet", connection)
            command.Parameters.Add("@Sheet", SqlDbType.BigInt).Value = sheetId
            Using reader = command.ExecuteReader()
                If reader.Read() Then
                    info.DocumentType = LongOf(reader, 0)
                    Dim kindName = Text(reader, 1)
                    If kindName <> "" Then info.KindName = kindName
                End If
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns an empty string when the table has no rows (the result is Nothing) or the value is
    ''' NULL, and a trimmed title otherwise.
    ''' </summary>
    Private Shared Function CompanyName(connection As SqlConnection) As String
        Using command As New SqlCommand("SELECT TOP(1) ISNULL(Titel,N'') FROM dbo.TblInfo", connection)
            Dim value = command.ExecuteScalar()
            Return If(value Is Nothing OrElse value Is DBNull.Value, "", Convert.ToString(value, CultureInfo.InvariantCulture).Trim())
        End Using
    End Function

    ''' <summary>
    ''' Rows come back in IDNumber order, and rows flagged with HideRow are excluded. NULL quantity,
    ''' price or expiry stay Nothing and are written as blank cells.
    ''' </summary>
    Private Shared Function LoadInvoiceLines(connection As SqlConnection, fatoraId As Long, sheetId As Long) As List(Of InvoiceLine)
        Dim result As New List(Of InvoiceLine)()
        Using command As New SqlCommand("SELECT h.IDNumber,h.ItemID,h.UnitID,h.FatoraKmia,h.CurrSar,h.SlahiaDate,ISNULL(h.ItemName,N'') " &
                                        "FROM dbo.TblFatoraHaraka h WHERE h.FatoraID=@FatoraID AND h.DocumentType=@Sheet AND ISNULL(h.HideRow,0)=0 ORDER BY h.IDNumber", connection)
            command.Parameters.Add("@FatoraID", SqlDbType.BigInt).Value = fatoraId
            command.Parameters.Add("@Sheet", SqlDbType.BigInt).Value = sheetId
            Using reader = command.ExecuteReader()
                While reader.Read()
                    result.Add(New InvoiceLine() With {
                        .LineId = LongOf(reader, 0),
                        .ItemId = LongOf(reader, 1),
                        .UnitId = LongOf(reader, 2),
                        .Quantity = DecOf(reader, 3),
                        .Price = DecOf(reader, 4),
                        .Expiry = DateOf(reader, 5),
                        .FallbackName = Text(reader, 6)})
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Runs one query per batch of up to 400 IDs. An ID that appears twice in the results keeps the
    ''' last row read, and IDs with no match are simply missing from the dictionary.
    ''' </summary>
    Private Shared Function LoadItems(connection As SqlConnection, itemIds As IList(Of Long)) As Dictionary(Of Long, ItemRow)
        Dim result As New Dictionary(Of Long, ItemRow)()
        For Each chunk In Chunks(itemIds)
            Using command As New SqlCommand("SELECT i.ItemID,ISNULL(i.ItemCode,N''),ISNULL(i.ItemName,N'') FROM dbo.TblItem i WHERE i.ItemID IN (" & IdList(chunk) & ")", connection)
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        result(LongOf(reader, 0)) = New ItemRow() With {.Code = Text(reader, 1), .Name = Text(reader, 2)}
                    End While
                End Using
            End Using
        Next
        Return result
    End Function

    Private Shared Function LoadUnitNames(connection As SqlConnection, unitIds As IList(Of Long)) As Dictionary(Of Long, String)
        Dim result As New Dictionary(Of Long, String)()
        For Each chunk In Chunks(unitIds)
            Using command As New SqlCommand("SELECT u.UnitID,ISNULL(u.UnitName,N'') FROM dbo.TblUnity u WHERE u.UnitID IN (" & IdList(chunk) & ")", connection)
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        result(LongOf(reader, 0)) = Text(reader, 1)
                    End While
                End Using
            End Using
        Next
        Return result
    End Function

    ''' <summary>
    ''' Barcodes are grouped per item in BarcodeID order, which is the order BarcodeFor searches. A
    ''' NULL unit becomes 0, so that barcode never matches a real unit in the first pass but can
    ''' still be picked in the second.
    ''' </summary>
    Private Shared Function LoadBarcodes(connection As SqlConnection, itemIds As IList(Of Long)) As Dictionary(Of Long, List(Of Tuple(Of Long, String)))
        Dim result As New Dictionary(Of Long, List(Of Tuple(Of Long, String)))()
        For Each chunk In Chunks(itemIds)
            Using command As New SqlCommand("SELECT b.ItemID,ISNULL(b.BarcodeUnitID,0),ISNULL(b.ItemBarcode,N'') " &
                                            "FROM dbo.TblBarcode b WHERE b.ItemID IN (" & IdList(chunk) & ") ORDER BY b.BarcodeID", connection)
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        Dim itemId = LongOf(reader, 0)
                        Dim list As List(Of Tuple(Of Long, String)) = Nothing
                        If Not result.TryGetValue(itemId, list) Then
                            list = New List(Of Tuple(Of Long, String))()
                            result.Add(itemId, list)
                        End If
                        list.Add(Tuple.Create(LongOf(reader, 1), Text(reader, 2)))
                    End While
                End Using
            End Using
        Next
        Return result
    End Function

    ''' <summary>
    ''' Makes two passes: first the first non-empty barcode for the line's unit, then the first
    ''' non-empty barcode of any unit. For example, with entries (unit 2, ""), (unit 3, "B"), (unit
    ''' 2, "C") and unit 2, the result is "C"; with unit 5 the result is "B".
    ''' </summary>
    Private Shared Function BarcodeFor(barcodes As Dictionary(Of Long, List(Of Tuple(Of Long, String))), itemId As Long, unitId As Long) As String
        Dim list As List(Of Tuple(Of Long, String)) = Nothing
        If Not barcodes.TryGetValue(itemId, list) Then Return ""
        For Each item In list
            If item.Item1 = unitId AndAlso item.Item2 <> "" Then Return item.Item2
        Next
        For Each item In list
            If item.Item2 <> "" Then Return item.Item2
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Serial numbers are keyed by ItemIDNumber, which is matched against each line's IDNumber.
    ''' Empty serials are never stored, so a line whose serials are all empty gets no list at all.
    ''' </summary>
    Private Shared Function LoadSerials(connection As SqlConnection, fatoraId As Long, sheetId As Long) As Dictionary(Of Long, List(Of String))
        Dim result As New Dictionary(Of Long, List(Of String))()
        Using command As New SqlCommand("SELECT sn.ItemIDNumber,ISNULL(sn.SerialNumber,N'') " &
                                        "FROM dbo.TblSerialNumber sn WHERE sn.FatoraID=@FatoraID AND sn.DocumentType=@Sheet ORDER BY sn.SerialID", connection)
            command.Parameters.Add("@FatoraID", SqlDbType.BigInt).Value = fatoraId
            command.Parameters.Add("@Sheet", SqlDbType.BigInt).Value = sheetId
            Using reader = command.ExecuteReader()
                While reader.Read()
                    Dim lineId = LongOf(reader, 0)
                    Dim serial = Text(reader, 1)
                    If serial <> "" Then
                        Dim list As List(Of String) = Nothing
                        If Not result.TryGetValue(lineId, list) Then
                            list = New List(Of String)()
                            result.Add(lineId, list)
                        End If
                        list.Add(serial)
                    End If
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Serials are joined in SerialID order with a comma and a space, for example "A1, A2". A line
    ''' with no list gives an empty string.
    ''' </summary>
    Private Shared Function JoinSerials(serials As Dictionary(Of Long, List(Of String)), lineId As Long) As String
        Dim list As List(Of String) = Nothing
        If Not serials.TryGetValue(lineId, list) Then Return ""
        Return String.Join(", ", list.ToArray())
    End Function

    ''' <summary>
    ''' TreeNum is converted to nvarchar in SQL, so the account number arrives as text no matter
    ''' what its column type is.
    ''' </summary>
    Private Shared Function LoadTrees(connection As SqlConnection, treeIds As IList(Of Long)) As Dictionary(Of Long, TreeRow)
        Dim result As New Dictionary(Of Long, TreeRow)()
        For Each chunk In Chunks(treeIds)
            Using command As New SqlCommand("SELECT t.TreeID,ISNULL(CONVERT(nvarchar(100),t.TreeNum),N''),ISNULL(t.TreeName,N'') FROM dbo.TblTree t WHERE t.TreeID IN (" & IdList(chunk) & ")", connection)
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        result(LongOf(reader, 0)) = New TreeRow() With {.Number = Text(reader, 1), .Name = Text(reader, 2)}
                    End While
                End Using
            End Using
        Next
        Return result
    End Function

    ''' <summary>
    ''' Builds the same number/name shape as LoadTrees, read from the cost center table.
    ''' </summary>
    Private Shared Function LoadCostCenters(connection As SqlConnection, ids As IList(Of Long)) As Dictionary(Of Long, TreeRow)
        Dim result As New Dictionary(Of Long, TreeRow)()
        For Each chunk In Chunks(ids)
            Using command As New SqlCommand("SELECT c.TreeCostID,ISNULL(CONVERT(nvarchar(100),c.TreeCostNo),N''),ISNULL(c.TreeCostName,N'') FROM dbo.TblTreeCost c WHERE c.TreeCostID IN (" & IdList(chunk) & ")", connection)
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        result(LongOf(reader, 0)) = New TreeRow() With {.Number = Text(reader, 1), .Name = Text(reader, 2)}
                    End While
                End Using
            End Using
        Next
        Return result
    End Function

    Private Shared Function LoadCurrencyNames(connection As SqlConnection, currIds As IList(Of Long)) As Dictionary(Of Long, String)
        Dim result As New Dictionary(Of Long, String)()
        For Each chunk In Chunks(currIds)
            Using command As New SqlCommand("SELECT c.CurrID,ISNULL(c.CurrName,N'') FROM dbo.TblCurrency c WHERE c.CurrID IN (" & IdList(chunk) & ")", connection)
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        result(LongOf(reader, 0)) = Text(reader, 1)
                    End While
                End Using
            End Using
        Next
        Return result
    End Function

    ''' <summary>
    ''' Drops IDs that are 0 or negative, removes duplicates keeping first-seen order, and yields
    ''' batches of 400. For example, 950 distinct IDs give batches of 400, 400 and 150. An input
    ''' with no positive IDs yields nothing, so callers run no query and return an empty dictionary.
    ''' </summary>
    Private Shared Iterator Function Chunks(ids As IList(Of Long)) As IEnumerable(Of List(Of Long))
        Dim unique = ids.Where(Function(id) id > 0).Distinct().ToList()
        For chunk = 0 To unique.Count - 1 Step 400
            Yield unique.Skip(chunk).Take(400).ToList()
        Next
    End Function

    ''' <summary>
    ''' IDs are formatted with the invariant culture, giving plain digits with no grouping
    ''' separators. Callers pass only batches from Chunks, which are never empty.
    ''' </summary>
    Private Shared Function IdList(ids As IList(Of Long)) As String
        Return String.Join(",", ids.Select(Function(id) id.ToString(CultureInfo.InvariantCulture)).ToArray())
    End Function

    Private Shared Function IdParameters(command As SqlCommand, ids As IList(Of Long)) As String
        Dim parameters As New List(Of String)()
        For index = 0 To ids.Count - 1
            Dim parameter = "@i" & index.ToString(CultureInfo.InvariantCulture)
            command.Parameters.Add(parameter, SqlDbType.BigInt).Value = ids(index)
            parameters.Add(parameter)
        Next
        Return String.Join(",", parameters.ToArray())
    End Function

    ''' <summary>
    ''' Null becomes an empty string, which WriteValue leaves as a blank cell. A value is returned
    ''' boxed as Decimal, so it stays numeric in the sheet.
    ''' </summary>
    Private Shared Function NullableValue(value As Decimal?) As Object
        Return If(value.HasValue, CObj(value.Value), "")
    End Function

    Private Shared Function NullableValue(value As Date?) As Object
        Return If(value.HasValue, CObj(value.Value), "")
    End Function

    ''' <summary>
    ''' NULL becomes an empty string, and every other value is converted with the invariant culture
    ''' and trimmed. The callers' "&lt;&gt; """ checks rely on this.
    ''' </summary>
    Private Shared Function Text(reader As SqlDataReader, index As Integer) As String
        If reader.IsDBNull(index) Then Return ""
        Return Convert.ToString(reader.GetValue(index), CultureInfo.InvariantCulture).Trim()
    End Function

    ''' <summary>
    ''' NULL becomes 0, which every caller treats as "no reference": Chunks drops it and
    ''' LoadBookInfo skips it.
    ''' </summary>
    Private Shared Function LongOf(reader As SqlDataReader, index As Integer) As Long
        If reader.IsDBNull(index) Then Return 0
        Return Convert.ToInt64(reader.GetValue(index), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' NULL stays Nothing rather than 0, so an absent amount is written as a blank cell.
    ''' </summary>
    Private Shared Function DecOf(reader As SqlDataReader, index As Integer) As Decimal?
        If reader.IsDBNull(index) Then Return Nothing
        Return Convert.ToDecimal(reader.GetValue(index), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function DateOf(reader As SqlDataReader, index As Integer) As Date?
        If reader.IsDBNull(index) Then Return Nothing
        Return Convert.ToDateTime(reader.GetValue(index), CultureInfo.InvariantCulture)
    End Function
End Class
