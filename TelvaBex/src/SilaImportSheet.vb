''' <summary>
''' ورقة واحدة من مصدر استيراد خارجي مقروء في الذاكرة (ملف أو لوحة قص).
''' كل صفّ داخلي يقابل صف المصدر في الترتيب نفسه بعد إسقاط الصفوف الفارغة.
''' </summary>
Public NotInheritable Class SilaImportSheet
    ''' <summary>
    ''' For workbooks this is the worksheet name; for text files it is the file name without
    ''' extension. AttachFingerprints matches it after trimming, with case-sensitive ordinal
    ''' comparison.
    ''' </summary>
    Public Property Name As String = ""
    ''' <summary>
    ''' Rows left after blank rows are dropped, each cut after its last non-empty cell, so rows can
    ''' differ in length.
    ''' </summary>
    Public Property Cells As New List(Of String())
    ''' <summary>رقم الصف الفعلي (1-based) لكل صف داخلي — يُستخدم في تقارير الأخطاء.</summary>
    Public ReadOnly Property SourceRows As New List(Of Integer)
    ''' <summary>
    ''' Set by AttachFingerprints only on the data sheet a fingerprint names, after its row numbers
    ''' have been turned into indexes into Cells.
    ''' </summary>
    Public Property Fingerprint As SilaDocumentFingerprint
    ''' <summary>
    ''' Marks a sheet whose cells parse as a fingerprint; such a sheet is never chosen as a data
    ''' sheet.
    ''' </summary>
    Public Property IsFingerprintSheet As Boolean
    ''' <summary>فهارس الصفوف الداخلية التي كانت مدموجة كصفوف تكرار في الملف ويجب تخطيها.</summary>
    Public ReadOnly Property SkipRows As New HashSet(Of Integer)
    ''' <summary>
    ''' Counts the empty cells that BuildSheet filled by copying a vertical merge's value downward.
    ''' </summary>
    Public Property FilledMergedCells As Integer
End Class

''' <summary>
''' قراءة ملفات الإكسل والملفات النصية في الذاكرة فقط.
''' XLS/XLSX/XLSM/XLSB تُقرأ عبر ExcelDataReader، والنصوص عبر محلّل لوحة القص،
''' ثم تُربط بصمات المستندات بأوراق البيانات الخاصة بها.
''' </summary>
Public NotInheritable Class SilaImportFileReader
    ''' <summary>
    ''' Lower-case entries; both IsSupported and ReadWorkbook lower the extension before comparing.
    ''' </summary>
    Public Shared ReadOnly SupportedExtensions As String() = {".xlsx", ".xls", ".xlsm", ".xlsb", ".csv", ".txt", ".tsv"}

    Private Sub New()
    End Sub

    Public Shared Function IsSupported(path As String) As Boolean
        ' A null path becomes "", which has no extension and so is not supported.
        Dim ext = System.IO.Path.GetExtension(If(path, "")).ToLowerInvariant()
        Return Array.IndexOf(SupportedExtensions, ext) >= 0
    End Function

    Public Shared Function ReadWorkbook(path As String) As List(Of SilaImportSheet)
        If Not System.IO.File.Exists(path) Then
            Throw New System.IO.FileNotFoundException("الملف غير موجود.", path)
        End If

        Dim ext = System.IO.Path.GetExtension(path).ToLowerInvariant()
        ' Text files produce exactly one sheet and skip the fingerprint step.
        If ext = ".csv" OrElse ext = ".txt" OrElse ext = ".tsv" Then
            Return New List(Of SilaImportSheet) From {ReadText(path)}
        End If

        Dim sheets As New List(Of SilaImportSheet)()
        ' FileShare.ReadWrite lets the file be read while another process still has it open for
        ' writing.
        Using stream = System.IO.File.Open(path, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
            Using reader = ExcelDataReader.ExcelReaderFactory.CreateReader(stream, Nothing)
                ' Do…Loop While visits each worksheet in turn, with the first one read before
                ' NextResult is called.
                Do
                    Dim raw As New List(Of String())
                    While reader.Read()
                        ' Sized to at least one element, so a row reporting zero fields still
                        ' yields a one-cell array.
                        Dim cells(Math.Max(reader.FieldCount, 1) - 1) As String
                        For i = 0 To reader.FieldCount - 1
                            cells(i) = CellText(reader.GetValue(i))
                        Next
                        raw.Add(cells)
                    End While
                    sheets.Add(BuildSheet(reader.Name, raw, reader.MergeCells))
                Loop While reader.NextResult()
            End Using
        End Using
        ' Runs only after every sheet is built, since a fingerprint sheet may come before or after
        ' the data sheet it names.
        AttachFingerprints(sheets)
        Return sheets
    End Function

    ''' <summary>
    ''' Each fingerprint gives 1-based source row numbers, which are looked up in SourceRows to get
    ''' indexes into Cells. Example: SourceRows {1,2,4,5} with HeaderRow 2 and FirstLineRow 5 gives
    ''' indexes 1 and 3. The fingerprint is dropped if the header row was removed as blank or the
    ''' first line is not after the header.
    ''' </summary>
    Friend Shared Sub AttachFingerprints(sheets As List(Of SilaImportSheet))
        If sheets Is Nothing OrElse sheets.Count = 0 Then Return
        For Each sheet In sheets
            Dim fp = SilaDocumentFingerprint.TryParse(sheet.Cells)
            If fp Is Nothing Then Continue For
            sheet.IsFingerprintSheet = True
            Dim dataSheet = sheets.FirstOrDefault(Function(s) Not s.IsFingerprintSheet _
                                                    AndAlso String.Equals(If(s.Name, "").Trim(), fp.LineSheet.Trim(), StringComparison.Ordinal))
            If dataSheet Is Nothing Then Continue For
            Dim headerIndex = dataSheet.SourceRows.IndexOf(fp.HeaderRow)
            Dim firstLineIndex = dataSheet.SourceRows.IndexOf(fp.FirstLineRow)
            If headerIndex < 0 OrElse firstLineIndex <= headerIndex Then Continue For
            fp.HeaderRowIndex = headerIndex
            fp.FirstLineRowIndex = firstLineIndex
            dataSheet.Fingerprint = fp
        Next
    End Sub

    ''' <summary>
    ''' Works in three passes over raw and changes it in place: it copies vertical merge values
    ''' down, marks rows whose only content sits inside horizontal merges, then drops blank rows and
    ''' builds the index lists.
    ''' </summary>
    Friend Shared Function BuildSheet(name As String,
                                      raw As List(Of String()),
                                      merges As IEnumerable(Of ExcelDataReader.CellRange)) As SilaImportSheet
        Dim result As New SilaImportSheet With {.Name = If(name, "")}
        Dim duplicateRows As New HashSet(Of Integer)()
        If merges IsNot Nothing Then
            Dim fingerprintLikeMerges As New List(Of ExcelDataReader.CellRange)()
            For Each merge In merges
                If merge Is Nothing Then Continue For
                ' Only merges spanning more than one row and starting inside raw are filled; merge
                ' rows are 0-based, the same as raw.
                If merge.ToRow > merge.FromRow AndAlso merge.FromRow < raw.Count Then
                    Dim merged = CellAt(raw, merge.FromRow, merge.FromColumn)
                    If SilaImportTextNormalizer.Clean(merged) <> "" Then
                        ' The end row is clamped to the last raw row, and only cells that are
                        ' empty and within the row's length receive the value.
                        For i = merge.FromRow + 1 To Math.Min(merge.ToRow, raw.Count - 1)
                            If merge.FromColumn < raw(i).Length AndAlso SilaImportTextNormalizer.Clean(raw(i)(merge.FromColumn)) = "" Then
                                raw(i)(merge.FromColumn) = merged
                                result.FilledMergedCells += 1
                            End If
                        Next
                    End If
                End If
                ' Horizontal merges are collected even when the vertical fill did nothing,
                ' including merges spanning both directions.
                If merge.ToColumn > merge.FromColumn Then fingerprintLikeMerges.Add(merge)
            Next
            For rowIndex = 0 To raw.Count - 1
                Dim cells = raw(rowIndex)
                Dim meaningfulMergeCells = 0
                Dim meaningfulPlainCells = 0
                For column = 0 To cells.Length - 1
                    If SilaImportTextNormalizer.Clean(cells(column)) = "" Then Continue For
                    If fingerprintLikeMerges.Any(Function(m) rowIndex >= m.FromRow AndAlso rowIndex <= m.ToRow _
                                                        AndAlso column >= m.FromColumn AndAlso column <= m.ToColumn) Then
                        meaningfulMergeCells += 1
                    Else
                        meaningfulPlainCells += 1
                    End If
                Next
                ' A row whose text lies only in cells covered by a horizontal merge is marked,
                ' such as a title merged across columns 0–3 with nothing else; a value outside any
                ' such merge keeps the row.
                If meaningfulMergeCells > 0 AndAlso meaningfulPlainCells = 0 Then duplicateRows.Add(rowIndex)
            Next
        End If
        For rowIndex = 0 To raw.Count - 1
            If VelratoImportClipboardParser.IsBlankRow(raw(rowIndex)) Then Continue For
            ' Stores the row's future index in Cells, the count before adding it, not its raw
            ' index.
            If duplicateRows.Contains(rowIndex) Then result.SkipRows.Add(result.Cells.Count)
            ' The 1-based raw position is recorded, so dropped blank rows leave gaps: non-blank
            ' raw rows 0 and 2 give SourceRows {1,3}.
            result.SourceRows.Add(rowIndex + 1)
            result.Cells.Add(TrimTrailing(raw(rowIndex)))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns "" instead of failing for any row or column outside raw, or for a null cell.
    ''' </summary>
    Private Shared Function CellAt(raw As List(Of String()), rowIndex As Integer, column As Integer) As String
        If rowIndex < 0 OrElse rowIndex >= raw.Count OrElse column < 0 OrElse column >= raw(rowIndex).Length Then Return ""
        Return If(raw(rowIndex)(column), "")
    End Function

    Private Shared Function ReadText(path As String) As SilaImportSheet
        Dim bytes = System.IO.File.ReadAllBytes(path)
        Dim text As String
        Try
            ' Strict UTF-8 throws on invalid bytes, which triggers the code page 1256 fallback. A
            ' leading byte order mark survives GetString, so it is removed here.
            text = New System.Text.UTF8Encoding(False, True).GetString(bytes)
            If text.Length > 0 AndAlso text(0) = ChrW(&HFEFF) Then text = text.Substring(1)
        Catch ex As System.Text.DecoderFallbackException
            text = System.Text.Encoding.GetEncoding(1256).GetString(bytes)
        End Try
        Dim result As New SilaImportSheet With {.Name = System.IO.Path.GetFileNameWithoutExtension(path)}
        For Each cells In VelratoImportClipboardParser.Parse(text)
            ' Rows are numbered 1..n in the order the parser returns them, not by physical line.
            result.SourceRows.Add(result.Cells.Count + 1)
            result.Cells.Add(TrimTrailing(cells))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Dates become invariant ISO text, with the date only when the time is midnight; doubles use
    ''' round-trip "R" format, so 1234.5 gives "1234.5" and not a culture-specific form.
    ''' </summary>
    Private Shared Function CellText(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""
        If TypeOf value Is Date Then
            Dim dt = CDate(value)
            Return If(dt.TimeOfDay = TimeSpan.Zero,
                      dt.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture),
                      dt.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture))
        End If
        If TypeOf value Is Double Then Return CDbl(value).ToString("R", Globalization.CultureInfo.InvariantCulture)
        Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Only trailing empty cells are removed; empty cells between values stay. {"a","",""} gives
    ''' {"a"}, and a fully empty row gives an empty array.
    ''' </summary>
    Private Shared Function TrimTrailing(cells As String()) As String()
        Dim last = cells.Length - 1
        While last >= 0 AndAlso SilaImportTextNormalizer.Clean(cells(last)) = ""
            last -= 1
        End While
        Dim result(Math.Max(last, -1)) As String
        If last >= 0 Then Array.Copy(cells, result, last + 1)
        Return If(last >= 0, result, New String() {})
    End Function
End Class

''' <summary>نسخة احتياطية قبل أي كتابة ناتجة عن استيراد خارجي.</summary>
Public NotInheritable Class SilaImportBackupService
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds the backup path first; failure at any step returns False, with message explaining
    ''' why.
    ''' </summary>
    Public Shared Function TryBackupBeforeImport(ByRef message As String) As Boolean
        message = ""
        Dim path = ""
        If Not VelratoBackupFolderService.BuildDatabaseBackupPath("BeforeImportExcel_", path, True, Nothing) Then
            message = "تعذر تحديد مجلد النسخ الاحتياطي."
            Return False
        End If
        Dim result As String
        ' One of three BackupDataBase overloads is chosen: no port with an SQL login, no port
        ' without one, or port with credentials.
        If AccessPort = "" Then
            If VelratoConnectionSettings.name_sa <> "" Then
                result = OBJ.BackupDataBase(ServerName, DataBaseName, UserID, UserPassword, path)
            Else
                result = OBJ.BackupDataBase(ServerName, DataBaseName, path)
            End If
        Else
            result = OBJ.BackupDataBase(ServerName, AccessPort, DataBaseName, UserID, UserPassword, path)
        End If
        ' Success is recognised only by this exact returned text; any other value, including
        ' Nothing, is a failure, and it is passed back trimmed in message.
        If result <> "تمت عملية النسخ الإحتياطي بنجاح" Then
            message = If(result, "").Trim()
            Return False
        End If
        Return True
    End Function
End Class
