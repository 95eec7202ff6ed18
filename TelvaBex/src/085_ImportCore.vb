' Finds which row of a grid of text cells (a list of string arrays) holds the column headers, and
' maps each source column index to an internal field name. It matches normalized header text and
' aliases, or falls back to the visible order of the column definitions when no header row is
' found. Detect scores the first rows and DetectAt takes a given row; both end in BuildDetection,
' which fills the map, the unmapped columns, the header signature and the missing required fields.
' ApplyMapping can later replace that map with a manual one. SilaImportMappingStore keys manual
' mappings by profile and header signature in a local text file. SilaImportBatchRules flags
' repeated keys across rows, and the two remaining classes carry load state and validation counts.
Option Strict On
Option Explicit On

Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' محرك الاستيراد الموحّد (النواة).
'''
''' هذا الملف يحتوي الأنماط المشتركة بين مسارات الاستيراد، ليُضمن سلوك واحد:
''' مطابقة الرؤوس بالاسم لا بالموضع، ربط المرادفات، وبصمة الرؤوس.
''' </summary>

#Region "SilaImportHeaderDetector"

''' <summary>
''' اكتشاف صف الرؤوس: البحث في الصفوف الأولى عن أكثر صف تطابق خلاياه الرؤوس
''' المسجَّلة (بعد التطبيع والمرادفات)، ثم المطابقة بالاسم لا بالموضع؛ وإن لم
''' يوجد صف رؤوس فالمطابقة بالموضع.
''' </summary>
Public NotInheritable Class SilaImportHeaderDetector

    ''' <summary>
    ''' Only this many leading rows are scored as header candidates, so a header row below row 40 is
    ''' never picked by scoring.
    ''' </summary>
    Private Const ScanRows As Integer = 40
    ''' <summary>
    ''' Hyphen, en dash and em dash. A header such as "Price – USD" is retried using only the text
    ''' before the first of these.
    ''' </summary>
    Private Shared ReadOnly DashSeparators() As Char = {"-"c, "–"c, "—"c}

    Private Sub New()
    End Sub

#Region "بناء خريطة المرادفات"

    ''' <summary>يبني خريطة "رأس/مرادف مُطَبَّع" إلى اسم الحقل الداخلي.</summary>
    Public Shared Function BuildAliasMap(columns As IList(Of VelratoImportColumnDefinition)) As Dictionary(Of String, String)
        ' Keys are normalized header texts compared ordinally. Because AddAlias skips existing
        ' keys, the first column (and within it FieldName, then Caption, then Aliases) to claim a
        ' key keeps it. FindAliasCollisions reports those clashes.
        Dim aliases As New Dictionary(Of String, String)(StringComparer.Ordinal)
        For Each column As VelratoImportColumnDefinition In columns
            AddAlias(aliases, column.FieldName, column.FieldName)
            AddAlias(aliases, column.Caption, column.FieldName)
            For Each aliasName As String In column.Aliases
                AddAlias(aliases, aliasName, column.FieldName)
            Next
        Next
        Return aliases
    End Function

    ''' <summary>
    ''' Resolves one header cell to a field name. It tries the whole normalized text first, then the
    ''' normalized part before the first dash, and returns Nothing if neither is a known key.
    ''' </summary>
    Private Shared Function AliasField(aliases As Dictionary(Of String, String), header As String) As String
        Dim key As String = SilaImportTextNormalizer.HeaderKey(header)
        Dim field As String = Nothing
        If aliases.TryGetValue(key, field) Then Return field
        Dim cleaned As String = If(header, "")
        Dim index As Integer = cleaned.IndexOfAny(DashSeparators)
        ' Index must be above zero, so a header that starts with a dash never falls back to an
        ' empty prefix. For "Qty-2024" the head "Qty" is looked up.
        If index > 0 Then
            Dim head As String = SilaImportTextNormalizer.HeaderKey(cleaned.Substring(0, index))
            If head <> "" AndAlso aliases.TryGetValue(head, field) Then Return field
        End If
        Return Nothing
    End Function

#End Region

#Region "الاكتشاف"

    ''' <summary>يكتشف صف الرؤوس داخل صفوف الخلايا مع مطابقة المرادفات.</summary>
    Public Shared Function Detect(cells As IList(Of String()), columns As IList(Of VelratoImportColumnDefinition)) As VelratoImportHeaderDetection
        ' An empty or Nothing grid returns a detection with default values and no map, before any
        ' alias work is done.
        Dim detection As New VelratoImportHeaderDetection
        If cells Is Nothing OrElse cells.Count = 0 Then Return detection

        Dim aliases As Dictionary(Of String, String) = BuildAliasMap(columns)
        ' The widest row sets SourceColumnCount, so every column index up to that width ends up
        ' either mapped or listed as unmapped, even when the header row is shorter.
        Dim maxColumns As Integer = 0
        For Each source As String() In cells
            maxColumns = Math.Max(maxColumns, If(source Is Nothing, 0, source.Length))
        Next
        detection.SourceColumnCount = maxColumns

        Dim bestRow As Integer = -1
        Dim bestScore As Integer = 0
        ' Each candidate row's score is the number of distinct fields its cells resolve to. Two
        ' cells naming the same field count once, because matched is a set.
        For rowIndex As Integer = 0 To Math.Min(cells.Count, ScanRows) - 1
            Dim row As String() = cells(rowIndex)
            If row Is Nothing Then Continue For
            Dim matched As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim nonBlank As Integer = 0
            For Each cell As String In row
                If SilaImportTextNormalizer.HeaderKey(cell) = "" Then Continue For
                nonBlank += 1
                Dim field As String = AliasField(aliases, cell)
                If field IsNot Nothing Then matched.Add(field)
            Next

            If matched.Count = 0 Then Continue For
            ' Rejects rows where under 40% of non-blank cells resolve. With 5 non-blank cells, 2
            ' matches give 20 < 20 (false), so the row stays; 1 match gives 10 < 20, so it is
            ' skipped.
            If matched.Count * 10 < nonBlank * 4 Then Continue For
            ' A single match is accepted only when it is the row's only non-blank cell, so a title
            ' line that mentions one field name does not win.
            If matched.Count < 2 AndAlso matched.Count <> nonBlank Then Continue For
            ' The comparison is strict, so on equal scores the earliest row is kept.
            If matched.Count > bestScore Then
                bestScore = matched.Count
                bestRow = rowIndex
            End If
        Next

        ' With no scored row, the first non-blank row is still taken as the header row if it has
        ' no numeric cells and numbers appear under its text columns below it.
        If bestRow < 0 Then
            Dim firstRow As Integer = FirstNonBlankRow(cells)
            If firstRow >= 0 AndAlso LooksLikeHeaderRow(cells, firstRow) Then bestRow = firstRow
        End If

        Return BuildDetection(detection, cells, columns, aliases, bestRow)
    End Function

    ''' <summary>يبني الاكتشاف على سطر رؤوس محدد صراحةً، بلا فحص.</summary>
    Public Shared Function DetectAt(cells As IList(Of String()), columns As IList(Of VelratoImportColumnDefinition), headerRowIndex As Integer) As VelratoImportHeaderDetection
        ' Skips scoring and the header-likeness checks. The caller's row index is used as is,
        ' after the same column-width pass as Detect.
        Dim detection As New VelratoImportHeaderDetection
        If cells Is Nothing OrElse cells.Count = 0 Then Return detection
        Dim maxColumns As Integer = 0
        For Each source As String() In cells
            maxColumns = Math.Max(maxColumns, If(source Is Nothing, 0, source.Length))
        Next
        detection.SourceColumnCount = maxColumns
        ' An index past the last row becomes -1. BuildDetection treats any negative index as "no
        ' header row" and maps positionally.
        If headerRowIndex >= cells.Count Then headerRowIndex = -1
        Return BuildDetection(detection, cells, columns, BuildAliasMap(columns), headerRowIndex)
    End Function

    ''' <summary>أول صف غير فارغ.</summary>
    Public Shared Function FirstDataRow(cells As IList(Of String())) As Integer
        If cells Is Nothing Then Return -1
        Return FirstNonBlankRow(cells)
    End Function

    ''' <summary>هل يشبه هذا السطر صف رؤوس؟<br/>
    ''' يستخدم المرادفات (aliases) وصف الرؤوس (headerRow) إن وُجدا.</summary>
    Public Shared Function IsHeaderLikeRow(row As String(), aliases As Dictionary(Of String, String), headerRow As String()) As Boolean
        ' Decides whether a row repeats the headers. It counts non-blank cells that equal the
        ' header row's cell in the same column, and also the distinct fields the row's cells
        ' resolve to through aliases. Either test can return True.
        If row Is Nothing Then Return False
        Dim nonBlank As Integer = 0
        Dim identical As Integer = 0
        Dim matched As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For columnIndex As Integer = 0 To row.Length - 1
            Dim key As String = SilaImportTextNormalizer.HeaderKey(row(columnIndex))
            If key = "" Then Continue For
            nonBlank += 1
            If headerRow IsNot Nothing AndAlso columnIndex < headerRow.Length AndAlso
               key = SilaImportTextNormalizer.HeaderKey(headerRow(columnIndex)) Then identical += 1
            Dim field As String = If(aliases Is Nothing, Nothing, AliasField(aliases, row(columnIndex)))
            If field IsNot Nothing Then matched.Add(field)
        Next
        ' Rows with fewer than two non-blank cells are never treated as header-like.
        If nonBlank < 2 Then Return False

        If headerRow IsNot Nothing Then
            Dim base As Integer = 0
            For Each cell As String In headerRow
                If SilaImportTextNormalizer.HeaderKey(cell) <> "" Then base += 1
            Next
            ' Needs at least 2 identical cells, covering at least 60% of the larger of the header
            ' row's non-blank count and this row's. With 5 header cells and 3 identical, 30 >= 30
            ' passes.
            If identical >= 2 AndAlso identical * 10 >= Math.Max(base, nonBlank) * 6 Then Return True
        End If

        ' The alias path also needs at least 2 distinct fields, covering at least 60% of non-blank
        ' cells. With 4 non-blank cells, 2 fields give 20 < 24 and fail; 3 give 30 and pass.
        If matched.Count < 2 OrElse matched.Count * 10 < nonBlank * 6 Then Return False
        Return True
    End Function

    ''' <summary>يبني المطابقة من الصف الرأسي، أو بالموضع إن لم يوجد صف رؤوس.</summary>
    Private Shared Function BuildDetection(detection As VelratoImportHeaderDetection,
                                           cells As IList(Of String()),
                                           columns As IList(Of VelratoImportColumnDefinition),
                                           aliases As Dictionary(Of String, String),
                                           bestRow As Integer) As VelratoImportHeaderDetection
        ' Fills the detection from the chosen row, or positionally when bestRow is negative. Both
        ' paths finish by recomputing the missing required fields.
        Dim maxColumns As Integer = detection.SourceColumnCount
        If bestRow >= 0 Then
            detection.HeaderRowIndex = bestRow
            Dim headers As String() = cells(bestRow)
            detection.SourceHeaders = headers
            Dim usedFields As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For columnIndex As Integer = 0 To maxColumns - 1
                ' Columns past the end of a short header row are treated as blank headers, so they
                ' land in UnmappedSourceColumns.
                Dim header As String = If(columnIndex < headers.Length, headers(columnIndex), "")
                Dim field As String = AliasField(aliases, header)
                ' A field is claimed by the leftmost column whose header resolves to it. Later
                ' columns with the same field stay unmapped, so Map never holds a field twice.
                If field IsNot Nothing AndAlso Not usedFields.Contains(field) Then
                    detection.Map(columnIndex) = field
                    usedFields.Add(field)
                Else
                    detection.UnmappedSourceColumns.Add(columnIndex)
                End If
            Next
            ' The signature covers the header row's own cells only, not the padded width, and is
            ' the key used by SilaImportMappingStore.
            detection.Signature = ComputeSignature(headers)
        Else
            ' Positional mode maps column i to the i-th non-ignored definition. Source columns
            ' beyond the count of visible definitions stay unmapped.
            detection.IsPositional = True
            Dim ordered As List(Of VelratoImportColumnDefinition) = VisibleOrder(columns)
            For columnIndex As Integer = 0 To maxColumns - 1
                If columnIndex < ordered.Count Then
                    detection.Map(columnIndex) = ordered(columnIndex).FieldName
                Else
                    detection.UnmappedSourceColumns.Add(columnIndex)
                End If
            Next
        End If

        FillMissingRequired(detection, columns)
        Return detection
    End Function

#End Region

#Region "تطبيق المطابقة اليدوية / تعارض المرادفات"

    ''' <summary>يطبّق مطابقة يدوية (رقم عمود المصدر إلى اسم الحقل) على الاكتشاف؛
    ''' الحقل غير المعروف أو المكرر يُترك عموده بلا مطابقة.</summary>
    Public Shared Sub ApplyMapping(detection As VelratoImportHeaderDetection,
                                   mapping As IDictionary(Of Integer, String),
                                   columns As IList(Of VelratoImportColumnDefinition))
        ' Discards the detected map completely. Any source column not named in mapping, or naming
        ' an unknown or already used field, becomes unmapped. The lowest column index wins a
        ' repeated field.
        detection.Map.Clear()
        detection.UnmappedSourceColumns.Clear()
        Dim knownFields As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each column As VelratoImportColumnDefinition In columns
            knownFields.Add(column.FieldName)
        Next
        Dim usedFields As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For columnIndex As Integer = 0 To detection.SourceColumnCount - 1
            Dim field As String = Nothing
            ' Field names are compared case-insensitively against the definitions. Keys at or
            ' beyond SourceColumnCount are never read.
            If mapping IsNot Nothing AndAlso mapping.TryGetValue(columnIndex, field) AndAlso
               Not String.IsNullOrEmpty(field) AndAlso knownFields.Contains(field) AndAlso Not usedFields.Contains(field) Then
                detection.Map(columnIndex) = field
                usedFields.Add(field)
            Else
                detection.UnmappedSourceColumns.Add(columnIndex)
            End If
        Next
        FillMissingRequired(detection, columns)
    End Sub

    ''' <summary>يجمع المرادفات المتعارضة بين الحقول في رسائل.<br/>
    ''' كل احتكاك بين حقلين يُذكر برسالة؛ في خريطة المرادفات يبقى أول مُسجَّل.</summary>
    Public Shared Function FindAliasCollisions(columns As IList(Of VelratoImportColumnDefinition)) As List(Of String)
        ' Walks texts in the same order as BuildAliasMap, so the owner recorded here is the field
        ' that actually keeps the key in the alias map.
        Dim seen As New Dictionary(Of String, String)(StringComparer.Ordinal)
        Dim collisions As New List(Of String)
        For Each column As VelratoImportColumnDefinition In columns
            Dim texts As New List(Of String) From {column.FieldName, column.Caption}
            texts.AddRange(column.Aliases)
            For Each text As String In texts
                Dim key As String = SilaImportTextNormalizer.HeaderKey(text)
                If key = "" Then Continue For
                Dim owner As String = Nothing
                If seen.TryGetValue(key, owner) Then
                    ' A text repeated within one field, such as a caption equal to the field name,
                    ' is not a collision. Each later text that hits another field's key adds one
                    ' message.
                    If Not String.Equals(owner, column.FieldName, StringComparison.OrdinalIgnoreCase) Then
                        collisions.Add("«" & text & "»: " & owner & " / " & column.FieldName)
                    End If
                Else
                    seen.Add(key, column.FieldName)
                End If
            Next
        Next
        Return collisions
    End Function
#End Region

#Region "بصمة الرؤوس"


    ''' <summary>بصمة الرؤوس بعد تطبيعها — لذاكرة المطابقة لكل مصدر.</summary>
    Public Shared Function ComputeSignature(headers As IEnumerable(Of String)) As String
        ' Uses LegacyHeaderKey rather than the HeaderKey used for matching. Changing that
        ' normalization changes every signature, and mappings already stored under the old
        ' signatures would no longer be found.
        Dim normalized As New List(Of String)
        For Each header As String In headers
            normalized.Add(SilaImportTextNormalizer.LegacyHeaderKey(header))
        Next
        Using sha As SHA1 = SHA1.Create()
            ' The normalized headers are joined with ChrW(31) before hashing, so ["ab","c"] and
            ' ["a","bc"] hash differently. The SHA-1 digest becomes uppercase hex with the dashes
            ' removed.
            Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(String.Join(ChrW(31), normalized.ToArray())))).Replace("-", "")
        End Using
    End Function

#End Region

#Region "مساعدات"

    ''' <summary>الأعمدة غير المتجاهلة بترتيبها.</summary>
    Public Shared Function VisibleOrder(columns As IList(Of VelratoImportColumnDefinition)) As List(Of VelratoImportColumnDefinition)
        ' Keeps the definitions' original order and drops ignored ones. Positional mapping depends
        ' on that order.
        Dim ordered As New List(Of VelratoImportColumnDefinition)
        For Each column As VelratoImportColumnDefinition In columns
            If Not column.Ignored Then ordered.Add(column)
        Next
        Return ordered
    End Function

    Private Shared Function FirstNonBlankRow(cells As IList(Of String())) As Integer
        For index As Integer = 0 To cells.Count - 1
            ' Blank-row rules come from VelratoImportClipboardParser.IsBlankRow. The result is -1
            ' when every row is blank.
            If Not VelratoImportClipboardParser.IsBlankRow(cells(index)) Then Return index
        Next
        Return -1
    End Function

    Private Shared Function IsNumber(text As String) As Boolean
        Dim value As Decimal
        Return VelratoImportValueParser.TryParseDecimal(text, value)
    End Function

    ''' <summary>
    ''' Heuristic fallback for Detect. The row must have at least one non-blank cell and none that
    ''' parses as a number. Within the next 20 rows, any numeric cell under one of its text columns
    ''' confirms it.
    ''' </summary>
    Private Shared Function LooksLikeHeaderRow(cells As IList(Of String()), rowIndex As Integer) As Boolean
        Dim row As String() = cells(rowIndex)
        Dim textColumns As New List(Of Integer)
        For columnIndex As Integer = 0 To row.Length - 1
            Dim text As String = SilaImportTextNormalizer.Clean(row(columnIndex))
            If text = "" Then Continue For
            ' One numeric cell anywhere in the candidate rejects it at once, since a header row is
            ' expected to be all labels.
            If IsNumber(text) Then Return False
            textColumns.Add(columnIndex)
        Next
        If textColumns.Count = 0 Then Return False
        ' The lookahead is clamped to the last row. A candidate that is the last row, or is
        ' followed only by text, returns False.
        For lookahead As Integer = rowIndex + 1 To Math.Min(cells.Count - 1, rowIndex + 20)
            Dim following As String() = cells(lookahead)
            For Each columnIndex As Integer In textColumns
                If following IsNot Nothing AndAlso columnIndex < following.Length AndAlso IsNumber(following(columnIndex)) Then Return True
            Next
        Next
        Return False
    End Function

    Private Shared Sub FillMissingRequired(detection As VelratoImportHeaderDetection,
                                           columns As IList(Of VelratoImportColumnDefinition))
        ' Recomputed from scratch on each call, so it always reflects the current Map, including
        ' after ApplyMapping.
        detection.MissingRequired.Clear()
        Dim mapped As New HashSet(Of String)(detection.Map.Values, StringComparer.OrdinalIgnoreCase)
        For Each column As VelratoImportColumnDefinition In columns
            If column.Required AndAlso Not mapped.Contains(column.FieldName) Then detection.MissingRequired.Add(column.FieldName)
        Next
    End Sub

    Private Shared Sub AddAlias(target As Dictionary(Of String, String), aliasText As String, fieldName As String)
        Dim key As String = SilaImportTextNormalizer.HeaderKey(aliasText)
        ' Blank keys are dropped, and an existing key is never overwritten. This first-wins rule
        ' is what FindAliasCollisions mirrors.
        If key = "" OrElse target.ContainsKey(key) Then Return
        target.Add(key, fieldName)
    End Sub

#End Region

End Class

#End Region

#Region "SilaImportMappingStore - ذاكرة المطابقة اليدوية"

''' <summary>
''' ذاكرة المطابقة اليدوية: حين يصلح المستخدم المطابقة يُتذكَّر الحل لكل ملف
''' تعريف وبصمة رؤوس، فلا يُسأل عنه مجددًا.<br/>
''' المخزن ملف نصي محلي، سطر لكل مطابقة، ويُحتفظ بآخر 200 سطر فقط.
''' </summary>
Public NotInheritable Class SilaImportMappingStore

    ''' <summary>
    ''' Serializes reads and rewrites of the store file between threads of this process only.
    ''' </summary>
    Private Shared ReadOnly SyncRoot As New Object

    Private Sub New()
    End Sub

    ''' <summary>يعيد المطابقة المحفوظة لهذه الرؤوس أو Nothing إن لم تُعرف.</summary>
    Public Shared Function TryGet(profileKey As String, signature As String) As Dictionary(Of Integer, String)
        ' Returns the first stored line whose prefix matches. Any exception while reading is
        ' swallowed, and the result is Nothing, the same as "not known".
        If String.IsNullOrEmpty(signature) Then Return Nothing
        Try
            SyncLock SyncRoot
                Dim path As String = StorePath()
                If Not System.IO.File.Exists(path) Then Return Nothing
                Dim prefix As String = LinePrefix(profileKey, signature)
                For Each fileLine As String In System.IO.File.ReadAllLines(path, System.Text.Encoding.UTF8)
                    ' The prefix ends with "|", so a signature can only match in full and never as
                    ' the start of a longer one.
                    If fileLine.StartsWith(prefix, StringComparison.Ordinal) Then
                        Return ParseMap(fileLine.Substring(prefix.Length))
                    End If
                Next
            End SyncLock
        Catch
        End Try
        Return Nothing
    End Function

    ''' <summary>يحفظ مطابقة يدوية لهذه البصمة — إن كان هناك سجل سابق لها فهذا يحل محله.</summary>
    Public Shared Sub Save(profileKey As String, signature As String, mapping As IDictionary(Of Integer, String))
        ' Rewrites the whole file. Old lines for this profile and signature and blank lines are
        ' dropped, and the new line is appended last. Entries with empty field names are not
        ' written.
        If String.IsNullOrEmpty(signature) OrElse mapping Is Nothing Then Return
        Try
            SyncLock SyncRoot
                Dim path As String = StorePath()
                System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(path))
                Dim prefix As String = LinePrefix(profileKey, signature)
                Dim kept As New List(Of String)
                If System.IO.File.Exists(path) Then
                    For Each fileLine As String In System.IO.File.ReadAllLines(path, System.Text.Encoding.UTF8)
                        If Not fileLine.StartsWith(prefix, StringComparison.Ordinal) AndAlso fileLine.Trim() <> "" Then
                            kept.Add(fileLine)
                        End If
                    Next
                End If

                Dim parts As New List(Of String)
                For Each pair As KeyValuePair(Of Integer, String) In mapping
                    If Not String.IsNullOrEmpty(pair.Value) Then
                        parts.Add(pair.Key.ToString(System.Globalization.CultureInfo.InvariantCulture) & "=" & pair.Value)
                    End If
                Next
                ' Line format is profileKey|signature|0=FieldA;3=FieldB, with column indexes
                ' written in invariant culture.
                kept.Add(prefix & String.Join(";", parts.ToArray()))

                ' Removes from the front, so the oldest lines go first. Re-saving a mapping moves
                ' it to the end and keeps it longer.
                If kept.Count > 200 Then kept.RemoveRange(0, kept.Count - 200)
                ' Written as UTF-8 without a byte-order mark, and read back with UTF-8 in TryGet
                ' and here.
                System.IO.File.WriteAllLines(path, kept.ToArray(), New System.Text.UTF8Encoding(False))
            End SyncLock
        Catch
        End Try
    End Sub

    Private Shared Function ParseMap(text As String) As Dictionary(Of Integer, String)
        Dim mapping As New Dictionary(Of Integer, String)
        ' Parts that do not split into exactly one index and one non-blank name are ignored. If an
        ' index repeats, the last value wins.
        For Each part As String In If(text, "").Split(";"c)
            Dim pair As String() = part.Split("="c)
            Dim columnIndex As Integer
            If pair.Length = 2 AndAlso Integer.TryParse(pair(0), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, columnIndex) AndAlso pair(1).Trim() <> "" Then
                mapping(columnIndex) = pair(1).Trim()
            End If
        Next
        Return mapping
    End Function

    Private Shared Function LinePrefix(profileKey As String, signature As String) As String
        ' profileKey is used as is. Lines from different profiles with the same signature never
        ' match each other.
        Return profileKey & "|" & signature & "|"
    End Function

    Private Shared Function StorePath() As String
        ' The file sits under the per-user local application data folder in a TelvaBex subfolder,
        ' which Save creates if needed.
        Return System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TelvaBex", "import-column-mappings.txt")
    End Function

End Class

#End Region

#Region "SilaImportBatchRules - قواعد على مستوى الملف"

''' <summary>
''' قواعد لا تُرى إلا من داخل الملف لا من سطر مفرد — وتمثلت هنا في إبراز التكرار
''' ضمن الملف (نفس المفتاح مرتين).
''' </summary>
Public NotInheritable Class SilaImportBatchRules

    Private Sub New()
    End Sub

    ''' <summary>يعلّم تكرار المفتاح داخل الملف برسالة تذكر السطر الأول. مع
    ''' warningOnly يكون التكرار تحذيرًا لا خطأً — فالتحذير لا يمنع الحفظ.</summary>
    Public Shared Sub MarkDuplicates(rows As IList(Of SilaImportRow),
                                     fieldName As String,
                                     keySelector As Func(Of SilaImportRow, String),
                                     caption As String,
                                     Optional warningOnly As Boolean = False)
        ' Maps each key to the RowNo of its first occurrence. Every later duplicate cites that
        ' first row, not the previous duplicate.
        Dim seen As New Dictionary(Of String, Integer)(StringComparer.Ordinal)
        For Each row As SilaImportRow In rows
            Dim key As String = keySelector(row)
            ' Rows whose key is Nothing or empty are never counted, so blank values never count as
            ' duplicates of each other.
            If String.IsNullOrEmpty(key) Then Continue For
            Dim firstRow As Integer
            If seen.TryGetValue(key, firstRow) Then
                If warningOnly Then
                    row.AddWarning(fieldName, caption & " مكرر مع السطر " & firstRow.ToString(System.Globalization.CultureInfo.InvariantCulture) & "؛ سيُنشأ صنف آخر بالاسم نفسه.")
                Else
                    row.AddError(fieldName, caption & " مكرر داخل البيانات مع السطر " & firstRow.ToString(System.Globalization.CultureInfo.InvariantCulture) & ".")
                End If
            Else
                ' The first occurrence itself gets no message; only the second and later rows are
                ' marked.
                seen.Add(key, row.RowNo)
            End If
        Next
    End Sub

    ''' <summary>يبني دالة مفتاح التكرار لقيمة نصية على حقل.</summary>
    Public Shared Function TextKey(fieldName As String) As Func(Of SilaImportRow, String)
        ' The returned selector reads the field's text per row and normalizes it with KeyOf.
        ' MarkDuplicates then compares those keys ordinally.
        Return Function(row As SilaImportRow) As String
                   Return SilaImportTextNormalizer.KeyOf(row.GetText(fieldName))
               End Function
    End Function

End Class

#End Region

#Region "SilaImportLoadPlan - خطة التحميل"

''' <summary>
''' خطة التحميل: الخلايا بعد التنظيف، واكتشاف الرؤوس، والصفوف المتجاوزة، وبصمة المستند.
''' </summary>
Public NotInheritable Class SilaImportLoadPlan

    ''' <summary>الخلايا بعد التنظيف.</summary>
    Public Property Cells As IList(Of String())

    ''' <summary>اسم المصدر.</summary>
    Public Property SourceName As String = ""

    ''' <summary>اكتشاف الرؤوس.</summary>
    Public Property Detection As VelratoImportHeaderDetection

    ''' <summary>صفوف غير جدولية يجب أن تُتجاهل دون أن تُعامل كبيانات.</summary>
    Public ReadOnly Property SkipRows As New HashSet(Of Integer)

    ''' <summary>عدد الصفوف المدمجة المتجاوزة.</summary>
    Public Property SkippedMergedRows As Integer

    ''' <summary>عدد صفوف العنوان أو تكرار الرؤوس المتجاوزة.</summary>
    Public Property SkippedHeaderRows As Integer

    ''' <summary>عدد صفوف الملخص/الإجماليات المتجاوزة.</summary>
    Public Property SkippedFooterRows As Integer

    ''' <summary>بصمة المستند.</summary>
    Public Property Fingerprint As SilaDocumentFingerprint

    ''' <summary>الصفوف التي ثبَّتها المستخدم يدويًا.</summary>
    Public Property ForcedRows As List(Of Integer)

End Class

#End Region

#Region "SilaImportValidationSummary - نتيجة التحقق"

''' <summary>
''' نتيجة تحقق مجموعة السطور.
''' </summary>
Public NotInheritable Class SilaImportValidationSummary

    Public Property Total As Integer
    Public Property ValidCount As Integer
    Public Property WarningCount As Integer
    Public Property ErrorCount As Integer
    Public Property SkippedCount As Integer
    Public Property SavedCount As Integer
    Public Property Preview As SilaImportLookupPreview

    ''' <summary>المسموح حفظه (الصحيح + ما فيه تحذير) — الخطأ يُمنع.</summary>
    Public ReadOnly Property SaveableCount As Integer
        Get
            ' SkippedCount and ErrorCount are excluded. With 10 valid and 3 warning rows, 13 rows
            ' can be saved.
            Return ValidCount + WarningCount
        End Get
    End Property

End Class

#End Region
