Imports System.Threading

''' <summary>
''' The single editing engine shared between the clipboard import dialog and an import sheet.
''' It owns the row book for an editing session and runs the safe, accumulated
''' validate → resolve → confirm-missing → save pipeline.
''' </summary>
Public NotInheritable Class SilaImportEngine

    Private ReadOnly _profile As SilaImportProfile
    Private ReadOnly _context As VelratoImportHostContext
    Private ReadOnly _book As New SilaImportRowBook()

    Private _preview As New SilaImportLookupPreview()
    Private _validated As Boolean

    ''' <summary>
    ''' The "keep one blank editing row at the bottom of the grid" behaviour used by the
    ''' inventory document import sheet.  The clipboard dialog keeps it off: its grid
    ''' should only hold real pasted rows, and pasting onto its blank grid must not
    ''' swallow the paste.  Off by default so <see cref="AddEmptyRow"/> appends a blank
    ''' row and two editors starting from the same rows stay identical.
    ''' </summary>
    Public Property KeepDraftRow As Boolean

    Public Sub New(profile As SilaImportProfile, context As VelratoImportHostContext)
        If profile Is Nothing Then Throw New ArgumentNullException(NameOf(profile))
        _profile = profile
        _context = If(context, New VelratoImportHostContext())
    End Sub

    Public ReadOnly Property Profile As SilaImportProfile
        Get
            Return _profile
        End Get
    End Property

    Public ReadOnly Property Context As VelratoImportHostContext
        Get
            Return _context
        End Get
    End Property

    Public ReadOnly Property Book As SilaImportRowBook
        Get
            Return _book
        End Get
    End Property

    Public ReadOnly Property Preview As SilaImportLookupPreview
        Get
            Return _preview
        End Get
    End Property

    ''' <summary>The keys of the rows the last <see cref="AppendRows"/> added.</summary>
    Public ReadOnly Property LastAppendedKeys As New List(Of Guid)()

    Public ReadOnly Property IsValidated As Boolean
        Get
            Return _validated
        End Get
    End Property

    ''' <summary>Call when the rows change outside a validate pass — forces a fresh Validate.</summary>
    Public Sub MarkDirty()
        _validated = False
    End Sub

    ' -------------------------------------------------------------------------------
    '  Parse source data into a load plan
    ' -------------------------------------------------------------------------------

    ''' <summary>
    ''' Detects the canonical header and merged/title rows for a block of cells so the
    ''' caller can show them and let the user toggle header handling before loading.
    ''' </summary>
    Public Function PlanLoad(cells As IList(Of String()), sourceName As String) As SilaImportLoadPlan
        Return PlanLoad(cells, sourceName, Nothing)
    End Function

    ''' <summary>
    ''' <see cref="PlanLoad(IList(Of String()), String)"/> plus, when the host can
    ''' sniff columns (a plain <see cref="SilaImportProfile"/>), auto-assigns any column
    ''' still unmapped by its content — for sources whose header is missing or only a
    ''' title row (a PDF capture, a headerless paste).  <paramref name="skipRows"/> are
    ''' rows already classified as merged/title bands; sniffing ignores them so a
    ''' merged cell in the first data column never seeds a column with a title.
    ''' </summary>
    Public Function PlanLoad(cells As IList(Of String()), sourceName As String,
                             skipRows As IEnumerable(Of Integer)) As SilaImportLoadPlan
        Dim skip As New HashSet(Of Integer)(If(skipRows, Enumerable.Empty(Of Integer)()))
        ' Skipped rows become empty arrays rather than being removed, so row positions stay the
        ' same. The header index and the column keys in the map still index the original
        ' plan.Cells.
        Dim rows = WithoutRows(cells, skip)
        Dim detection = SilaImportHeaderDetector.Detect(rows, _profile.Columns)
        ' Sniff before consulting the mapping memory.
        If detection.IsPositional Then
            Dim sniffed = _profile.SniffColumns(rows)
            ' A single sniffed column is not applied; at least two are needed before the guess
            ' replaces positional mapping.
            If sniffed IsNot Nothing AndAlso sniffed.Count >= 2 Then
                SilaImportHeaderDetector.ApplyMapping(detection, sniffed, _profile.Columns)
                detection.IsSniffed = True
            End If
        End If
        ' Remembered mappings apply after sniffing and only to detections that found a header.
        If detection.HasHeader AndAlso detection.NeedsMapping Then
            Dim remembered = SilaImportMappingStore.TryGet(_profile.Key, detection.Signature)
            If remembered IsNot Nothing AndAlso remembered.Count > 0 Then
                SilaImportHeaderDetector.ApplyMapping(detection, remembered, _profile.Columns)
                detection.UsedRememberedMapping = True
            End If
        End If
        Dim plan As New SilaImportLoadPlan() With {
            .Cells = cells,
            .SourceName = If(sourceName, ""),
            .Detection = detection
        }
        ' Cells keeps the unblanked source; the skip set travels separately so DataRowIndexes can
        ' count those rows as merged bands.
        plan.SkipRows.UnionWith(skip)
        Return plan
    End Function

    ''' <summary>
    ''' <see cref="PlanLoad(IList(Of String()), String, IEnumerable(Of Integer))"/> for
    ''' Excel/CSV imports.  When a discovered <paramref name="fingerprint"/> resolves to
    ''' a header row, the detection is locked onto that row rather than re-guessed over
    ''' the sheet's first rows, and the fingerprint's line range becomes the forced data
    ''' rows — which suppresses the title/footer/repeated-header heuristics during
    ''' <see cref="DataRowIndexes"/>, since the user connected this file before.
    ''' </summary>
    Public Function PlanLoad(cells As IList(Of String()), sourceName As String,
                             skipRows As IEnumerable(Of Integer),
                             fingerprint As SilaDocumentFingerprint) As SilaImportLoadPlan
        Dim plan = PlanLoad(cells, sourceName, skipRows)
        If fingerprint Is Nothing OrElse Not fingerprint.IsResolved OrElse cells Is Nothing Then Return plan

        ' Detection runs over the raw cells, not the skip-blanked rows, and replaces whatever
        ' sniffed or remembered mapping the base plan found.
        Dim detection = SilaImportHeaderDetector.DetectAt(cells, _profile.Columns, fingerprint.HeaderRowIndex)
        plan.Detection = detection
        plan.Fingerprint = fingerprint

        Dim forced As New List(Of Integer)(Math.Max(fingerprint.LineCount, 0))
        ' Worked example: first row 5, 3 lines, 7 cells gives last = Min(5 + 3 - 1, 6) = 6, so
        ' rows 5 and 6. A negative LineCount gives last = first - 1 and an empty range. Indexes
        ' outside the cells are dropped later in DataRowIndexes.
        Dim last = Math.Min(fingerprint.FirstLineRowIndex + Math.Max(fingerprint.LineCount, 0) - 1, cells.Count - 1)
        For index = fingerprint.FirstLineRowIndex To last
            forced.Add(index)
        Next
        plan.ForcedRows = forced
        Return plan
    End Function

    ''' <summary>
    ''' Re-runs the header detection after the user toggles the header switch without
    ''' re-reading the source — most importantly for Excel/CSV, a merged/title band or
    ''' a repeated header row can sit between the file's first rows and the real header,
    ''' so flipping the switch has to re-find it (or clear it) there.
    ''' </summary>
    Public Function Replan(plan As SilaImportLoadPlan, firstRowIsHeader As Boolean) As SilaImportLoadPlan
        If plan Is Nothing Then Return Nothing

        Dim rows = WithoutRows(plan.Cells, plan.SkipRows)
        Dim headerIndex As Integer = -1
        If firstRowIsHeader Then
            ' When the detection already found the header, reuse its row; otherwise
            ' search the sheet's first rows.
            headerIndex = If(plan.Detection IsNot Nothing AndAlso plan.Detection.HasHeader,
                             plan.Detection.HeaderRowIndex,
                             SilaImportHeaderDetector.FirstDataRow(rows))
        End If

        Dim detection = SilaImportHeaderDetector.DetectAt(rows, _profile.Columns, headerIndex)
        ' Unlike PlanLoad, this path never consults the mapping memory; only content sniffing
        ' fills positional columns.
        If detection.IsPositional Then
            Dim sniffed = _profile.SniffColumns(rows)
            If sniffed IsNot Nothing AndAlso sniffed.Count >= 2 Then
                SilaImportHeaderDetector.ApplyMapping(detection, sniffed, _profile.Columns)
                detection.IsSniffed = True
            End If
        End If

        Dim replanned As New SilaImportLoadPlan() With {
            .Cells = plan.Cells,
            .SourceName = plan.SourceName,
            .Detection = detection,
            .Fingerprint = plan.Fingerprint,
            .ForcedRows = If(plan.ForcedRows IsNot Nothing, New List(Of Integer)(plan.ForcedRows), Nothing)
        }
        replanned.SkipRows.UnionWith(plan.SkipRows)
        Return replanned
    End Function

    ''' <summary>The row indexes that become data, skipping the header and obvious title/footer/repeated-header rows.</summary>
    Public Function DataRowIndexes(plan As SilaImportLoadPlan) As List(Of Integer)
        Dim result As New List(Of Integer)()
        If plan Is Nothing OrElse plan.Cells Is Nothing Then Return result

        Dim detection = plan.Detection

        ' An Excel/CSV fingerprint forced the data range: take those rows exactly as the
        ' saved layout says, without re-applying the guessing heuristics below — the user
        ' connected this file before and a data row there can look exactly like a footer.
        If plan.ForcedRows IsNot Nothing Then
            ' The counters are reset on every call, so they describe only the latest pass over
            ' this plan.
            plan.SkippedMergedRows = 0
            plan.SkippedHeaderRows = 0
            plan.SkippedFooterRows = 0
            For Each index In plan.ForcedRows
                If index < 0 OrElse index >= plan.Cells.Count Then Continue For
                ' Only blank rows and out-of-range indexes are dropped here. Skip rows inside the
                ' forced range still load.
                If VelratoImportClipboardParser.IsBlankRow(plan.Cells(index)) Then Continue For
                result.Add(index)
            Next
            Return result
        End If

        Dim aliases = SilaImportHeaderDetector.BuildAliasMap(_profile.Columns)
        Dim headerCells As String() = Nothing
        ' A header index past the end leaves headerCells empty, which disables the repeated-header
        ' check.
        If detection.HasHeader AndAlso detection.HeaderRowIndex < plan.Cells.Count Then
            headerCells = plan.Cells(detection.HeaderRowIndex)
        End If

        plan.SkippedMergedRows = 0
        plan.SkippedHeaderRows = 0
        plan.SkippedFooterRows = 0

        For index = 0 To plan.Cells.Count - 1
            ' Rows at or above the header are never data and are not counted in any skipped
            ' counter.
            If index <= detection.HeaderRowIndex Then Continue For
            Dim cells = plan.Cells(index)
            If VelratoImportClipboardParser.IsBlankRow(cells) Then Continue For
            ' Each non-blank row lands in exactly one bucket: skip set first, then repeated
            ' header, then footer, then data.
            If plan.SkipRows.Contains(index) Then
                plan.SkippedMergedRows += 1
            ElseIf headerCells IsNot Nothing AndAlso SilaImportHeaderDetector.IsHeaderLikeRow(cells, aliases, headerCells) Then
                plan.SkippedHeaderRows += 1
            ElseIf IsFooterRow(cells, detection, _profile.Columns) Then
                plan.SkippedFooterRows += 1
            Else
                result.Add(index)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' A "total / net / discount / balance / signature" band a sheet prints under the
    ''' data.  A row carrying such a label is never a footer while it holds a value under
    ''' a required column.  A row with both debit and credit figures but no account is a
    ''' totals band; otherwise the labelled row counts as a footer only when it leaves
    ''' every amount/quantity column empty, instead of letting VALUE validation reject it.
    ''' </summary>
    Private Shared Function IsFooterRow(cells As String(), detection As VelratoImportHeaderDetection,
                                        columns As IList(Of VelratoImportColumnDefinition)) As Boolean
        If cells Is Nothing OrElse detection Is Nothing OrElse Not HasFooterLabel(cells) Then Return False
        ' The checks run in order: label first, then required value, then the totals-band test. A
        ' required value always wins, whatever the label says.
        If HasMappedValue(cells, detection, columns, Function(c) c.Required) Then Return False
        If HasMappedValue(cells, detection, columns, Function(c) String.Equals(c.FieldName, "Debit", StringComparison.OrdinalIgnoreCase)) AndAlso
           HasMappedValue(cells, detection, columns, Function(c) String.Equals(c.FieldName, "Credit", StringComparison.OrdinalIgnoreCase)) AndAlso
           Not HasMappedValue(cells, detection, columns, AddressOf IsAccountColumn, True) Then
            Return True
        End If
        ' With no debit/credit pair, a labelled row is a footer only if every amount/quantity
        ' column is blank. A labelled row with a quantity stays data.
        Return Not HasMappedValue(cells, detection, columns, AddressOf IsAmountColumn)
    End Function

    ''' <summary>
    ''' Every label a data row never starts with ("الإجمالي" / "اجمالي" / "المجموع" / …):
    ''' currency or note symbols sheets append to a total are cut, so "الإجمالي ر.يً" is
    ''' caught as well.
    ''' </summary>
    Private Shared ReadOnly FooterLabelKeys As String() =
        Array.ConvertAll({"الإجمالي", "اجمالي", "المجموع", "الخصم", "الصافي",
                          "القيمة بالحروف", "القيمه بالحروف", "الرصيد", "التوقيع", "الختم",
                          "Total", "Net", "Discount", "Balance"},
                         Function(label) SilaImportTextNormalizer.HeaderKey(label))

    Private Shared Function IsFooterLabel(cell As String) As Boolean
        Return HasFooterLabel({cell})
    End Function

    Private Shared Function HasFooterLabel(cells As String()) As Boolean
        For Each raw In cells
            Dim key = SilaImportTextNormalizer.HeaderKey(raw)
            If key = "" Then Continue For
            For Each label In FooterLabelKeys
                ' Matching is a prefix test on normalised keys in any cell of the row, so text
                ' after a label is tolerated but a label in the middle of a cell is not. The
                ' empty-label guard matters because every key starts with an empty string, which
                ' would turn every non-blank row into a footer.
                If label <> "" AndAlso key.StartsWith(label, StringComparison.Ordinal) Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Whether <paramref name="cells"/> carries a real value under a mapped column —
    ''' a value decisive for the row being data rather than a totals-band label row.
    ''' </summary>
    Private Shared Function HasMappedValue(cells As String(), detection As VelratoImportHeaderDetection,
                                           columns As IList(Of VelratoImportColumnDefinition),
                                           matches As Func(Of VelratoImportColumnDefinition, Boolean),
                                           Optional ignoreFooterLabels As Boolean = False) As Boolean
        For Each pair In detection.Map
            Dim column = ColumnOf(columns, pair.Value)
            ' Map keys are column positions in the source row; rows shorter than a mapped position
            ' just lack that value.
            If column Is Nothing OrElse Not matches(column) OrElse pair.Key >= cells.Length Then Continue For
            If SilaImportTextNormalizer.Clean(cells(pair.Key)) = "" Then Continue For
            ' Only used for the account test, so a "Total" written in the account column does not
            ' make the row look like data.
            If ignoreFooterLabels AndAlso IsFooterLabel(cells(pair.Key)) Then Continue For
            Return True
        Next
        Return False
    End Function

    Private Shared Function ColumnOf(columns As IList(Of VelratoImportColumnDefinition),
                                     fieldName As String) As VelratoImportColumnDefinition
        For Each column In columns
            ' Field names match case-insensitively, and the first matching column wins.
            If String.Equals(column.FieldName, fieldName, StringComparison.OrdinalIgnoreCase) Then Return column
        Next
        Return Nothing
    End Function

    ''' <summary>The columns identifying the account/item a row applies to.</summary>
    Private Shared Function IsAccountColumn(column As VelratoImportColumnDefinition) As Boolean
        Select Case column.FieldName.ToLowerInvariant()
            Case "account", "accountname", "itemname", "itemcode", "itembarcode"
                Return True
        End Select
        Return False
    End Function

    ''' <summary>The columns carrying a row's money/quantity values.</summary>
    Private Shared Function IsAmountColumn(column As VelratoImportColumnDefinition) As Boolean
        Select Case column.FieldName.ToLowerInvariant()
            Case "kmia", "physicalqty", "debit", "credit", "amount"
                Return True
        End Select
        Return False
    End Function

    ''' <summary>The cell block with the given rows blanked out (merged bands dropped from parsing).</summary>
    Private Shared Function WithoutRows(cells As IList(Of String()),
                                        skip As ICollection(Of Integer)) As IList(Of String())
        If cells Is Nothing OrElse skip Is Nothing OrElse skip.Count = 0 Then Return cells
        Dim result As New List(Of String())(cells.Count)
        For index = 0 To cells.Count - 1
            result.Add(If(skip.Contains(index), New String() {}, cells(index)))
        Next
        Return result
    End Function

    ''' <summary>Remembers the column mapping the user confirmed for a header shape.</summary>
    Public Sub RememberMapping(plan As SilaImportLoadPlan)
        ' Only header-based detections are stored, keyed by profile key and header signature.
        If plan Is Nothing OrElse plan.Detection Is Nothing OrElse Not plan.Detection.HasHeader Then Return
        SilaImportMappingStore.Save(_profile.Key, plan.Detection.Signature, plan.Detection.Map)
    End Sub

    Private _editor As VelratoImportGridEditor

    ''' <summary>The spreadsheet-like grid editor over the row book (lazily created, with undo/redo).</summary>
    Public ReadOnly Property Editor As VelratoImportGridEditor
        Get
            If _editor Is Nothing Then
                Dim fields As New List(Of String)()
                ' The field list is captured once, when the editor is first created; later changes
                ' to visible columns do not reach an existing editor.
                For Each column In _profile.VisibleColumns()
                    fields.Add(column.FieldName)
                Next
                _editor = New VelratoImportGridEditor(_book, fields)
            End If
            Return _editor
        End Get
    End Property

    ''' <summary>Whether <paramref name="row"/> is the blank draft row kept at the bottom.</summary>
    Public Function IsDraftRow(row As SilaImportRow) As Boolean
        Return KeepDraftRow AndAlso row IsNot Nothing AndAlso _book.Count > 0 AndAlso
               _book(_book.Count - 1) Is row AndAlso row.IsBlank()
    End Function

    ''' <summary>Maintains exactly one blank draft row at the bottom (only when <see cref="KeepDraftRow"/> is on).</summary>
    Public Function NormalizeDraft() As Boolean
        If Not KeepDraftRow Then Return False
        Dim changed = False
        Dim trailingBlanks As Integer = 0
        For index = _book.Count - 1 To 0 Step -1
            If Not _book(index).IsBlank() Then Exit For
            trailingBlanks += 1
        Next
        ' The first trailing blank is kept and the rest are removed. Example: 10 rows with blanks
        ' at 7, 8 and 9 removes 8 and 9 and keeps 7.
        If trailingBlanks > 1 Then
            Dim keys As New List(Of Guid)()
            For index = _book.Count - trailingBlanks + 1 To _book.Count - 1
                keys.Add(_book(index).ClientKey)
            Next
            _book.RemoveByKeys(keys)
            changed = True
        ElseIf trailingBlanks = 0 Then
            _book.InsertAt(_book.Count, New SilaImportRow())
            changed = True
        End If
        ' These changes go straight to the book, not through the editor.
        Return changed
    End Function

    ''' <summary>Removes the book's trailing blank rows so a paste lands on real content instead of after an empty tail.</summary>
    Private Sub RemoveTrailingBlankRows()
        ' This removes every trailing blank, the draft row included; AppendRows calls
        ' NormalizeDraft afterwards to restore it.
        Dim keys As New List(Of Guid)()
        For index = _book.Count - 1 To 0 Step -1
            If Not _book(index).IsBlank() Then Exit For
            keys.Add(_book(index).ClientKey)
        Next
        If keys.Count > 0 Then _book.RemoveByKeys(keys)
    End Sub

    ''' <summary>Parses the load plan's data rows into the book and returns how many rows were appended.</summary>
    Public Function AppendRows(plan As SilaImportLoadPlan) As Integer
        If plan Is Nothing OrElse plan.Cells Is Nothing Then Return 0

        Dim detection = plan.Detection
        Dim firstLineFields = FirstLineOnlyFields()
        Dim entities As New List(Of SilaImportRow)()
        For Each rowIndex In DataRowIndexes(plan)
            Dim cells = plan.Cells(rowIndex)
            ' SourceRowNumber is 1-based over the raw cell block, counting header and skipped
            ' rows, so it points at the original sheet or paste line.
            Dim entity As New SilaImportRow() With {.SourceRowNumber = rowIndex + 1}
            For Each pair In detection.Map
                If pair.Key >= cells.Length Then Continue For
                Dim value = cells(pair.Key)
                If firstLineFields.Contains(pair.Value) Then value = SilaImportTextNormalizer.FirstLine(value)
                entity.SetText(pair.Value, value)
            Next
            ' A row whose mapped cells are all blank is dropped, even if unmapped columns hold
            ' text.
            If Not entity.IsBlank() Then entities.Add(entity)
        Next
        LastAppendedKeys.Clear()
        LastAppendedKeys.AddRange(entities.Select(Function(row) row.ClientKey))

        If entities.Count > 0 Then
            ' The book's trailing blank rows would otherwise sit above the pasted rows.
            ' Paste replaces the blank space, it doesn't sit on it.
            RemoveTrailingBlankRows()
            Editor.AddRows(entities)
            ' The draft is restored after the append so it sits below the pasted rows.
            NormalizeDraft()
            _validated = False
        End If
        Return entities.Count
    End Function

    ''' <summary>The mapped fields that accept only the first line of a multi-line cell.</summary>
    Private Function FirstLineOnlyFields() As HashSet(Of String)
        Dim fields As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each column In _profile.Columns
            If column.FirstLineOnly Then fields.Add(column.FieldName)
        Next
        Return fields
    End Function

    ''' <summary>
    ''' A blank editing row. With the draft on (<see cref="KeepDraftRow"/>) the single
    ''' trailing draft row is reused, keeping accidental extra blanks from accumulating;
    ''' otherwise every call appends a real blank row.
    ''' </summary>
    Public Function AddEmptyRow() As SilaImportRow
        If KeepDraftRow Then
            ' With the draft on, the existing trailing blank is returned and _validated is left
            ' unchanged.
            NormalizeDraft()
            Return _book(_book.Count - 1)
        End If
        Dim row As New SilaImportRow()
        ' This path adds the row directly to the book, not through the editor, then renumbers.
        _book.Add(row)
        _book.Renumber()
        _validated = False
        Return row
    End Function

    ''' <summary>Removes the given rows by key (undoable).</summary>
    Public Sub RemoveRows(keys As IEnumerable(Of Guid))
        ApplyEdit(Editor.RemoveRows(keys))
    End Sub

    ''' <summary>
    ''' Completes a grid edit the view has already made: re-checks the affected rows,
    ''' keeps the draft normalised, and invalidates a now-stale Validate.
    ''' </summary>
    Public Function ApplyEdit(operation As VelratoImportEditOperation) As VelratoImportEditOperation
        If operation Is Nothing OrElse operation.IsEmpty Then Return operation
        For Each key In operation.AffectedKeys()
            ' FindByKey can return Nothing for a removed row; ValidateRowQuick ignores it.
            ValidateRowQuick(_book.FindByKey(key))
        Next
        NormalizeDraft()
        _validated = False
        Return operation
    End Function

    Public Function UndoEdit() As VelratoImportEditOperation
        Return ApplyEdit(Editor.Undo())
    End Function

    Public Function RedoEdit() As VelratoImportEditOperation
        Return ApplyEdit(Editor.Redo())
    End Function

    Public Sub ClearAll()
        _book.ClearAll()
        Editor.ClearHistory()
        ' A fresh preview prevents lookups resolved for cleared rows from reaching the next save.
        _preview = New SilaImportLookupPreview()
        _validated = False
        ' With the draft on, the emptied book gets its single blank draft row back.
        NormalizeDraft()
    End Sub

    ''' <summary>Single-row re-validation for immediate feedback after a cell edit (no preview/lookup refresh yet).</summary>
    Public Sub ValidateRowQuick(row As SilaImportRow)
        If row Is Nothing Then Return
        row.ClearValidation()
        ' Blank rows keep cleared validation and are never checked.
        If row.IsBlank() Then Return
        _profile.ValidateRow(row, _context)
        row.AcceptIssues()
        row.CompleteValidation()
        _validated = False
    End Sub

    ''' <summary>Sets the user-approval flag on the given rows (errors included). Returns how many changed.</summary>
    Public Function SetAccepted(rows As IEnumerable(Of SilaImportRow), accepted As Boolean) As Integer
        ' Returns 0 when the profile disallows accepting errors. Blank rows are never flagged.
        If rows Is Nothing OrElse Not _profile.AllowsAcceptingErrors Then Return 0
        Dim changed As Integer = 0
        For Each row In rows
            If row Is Nothing OrElse row.IsBlank() Then Continue For
            If row.Accepted <> accepted Then
                row.Accepted = accepted
                changed += 1
            End If
        Next
        If changed > 0 Then _validated = False
        Return changed
    End Function

    ''' <summary>Toggles the user-approval flag of one row (no-op unless the profile allows accepting errors).</summary>
    Public Sub ToggleAccepted(row As SilaImportRow)
        If row Is Nothing OrElse row.IsBlank() OrElse Not _profile.AllowsAcceptingErrors Then Return
        row.Accepted = Not row.Accepted
        _validated = False
    End Sub

    ''' <summary>How many rows each status covers right now.</summary>
    Public Function Summarize() As SilaImportValidationSummary
        Dim summary As New SilaImportValidationSummary() With {.Preview = _preview}
        For Each row In _book
            ' Blank rows are not counted, and Failed save results count as errors.
            If row.IsBlank() Then Continue For
            summary.Total += 1
            Select Case row.Status
                Case SilaImportRowStatus.Valid
                    summary.ValidCount += 1
                Case SilaImportRowStatus.Warning
                    summary.WarningCount += 1
                Case SilaImportRowStatus.Error, SilaImportRowStatus.Failed
                    summary.ErrorCount += 1
                Case SilaImportRowStatus.Skipped
                    summary.SkippedCount += 1
                Case SilaImportRowStatus.Saved
                    summary.SavedCount += 1
            End Select
        Next
        Return summary
    End Function

    ''' <summary>
    ''' How many rows a second save pass (update mode) would update instead of importing:
    ''' the same "حالي / متطابق" rows the first pass skipped.  Requires a prior Validate
    ''' so the match detection has run; always 0 for profiles that never update.
    ''' </summary>
    Public Function ExistingMatchCount() As Integer
        If Not _profile.SupportsUpdatingExisting Then Return 0
        Dim count As Integer = 0
        For Each row In _book
            If IsUpdatableExisting(row) Then count += 1
        Next
        Return count
    End Function

    Private Shared Function IsUpdatableExisting(row As SilaImportRow) As Boolean
        ' A row counts as an updatable existing record only when it was skipped, has no errors and
        ' resolved a positive ExistingItemID.
        Return Not row.IsBlank() AndAlso row.Status = SilaImportRowStatus.Skipped AndAlso
               Not row.HasErrors AndAlso row.GetResolvedId("ExistingItemID") > 0
    End Function

    ''' <summary>Full validation pass: row checks, whole-batch checks, lookup resolution, summary.</summary>
    Public Async Function ValidateAsync() As Task(Of SilaImportValidationSummary)
        Dim workRows As New List(Of SilaImportRow)()
        For Each row In _book
            ' Validation is cleared on every row, blanks included, so no earlier status survives
            ' on a row that is now blank.
            row.ClearValidation()
            If row.IsBlank() Then Continue For
            workRows.Add(row)
        Next

        For Each row In workRows
            _profile.ValidateRow(row, _context)
        Next
        ' Batch checks see every row after its own checks, and before AcceptIssues finalises
        ' status.
        _profile.ValidateBatch(workRows, _context)

        For Each row In workRows
            row.AcceptIssues()
            row.CompleteValidation()
        Next

        ' The lookups are resolved on a background thread over detached copies;
        ' the results are merged back by key below.
        Dim snapshot = New List(Of SilaImportRow)()
        For Each row In workRows
            snapshot.Add(row.CloneForWork())
        Next
        Dim preview = Await Task.Run(Function() _profile.ResolveLookups(snapshot, _context))

        ' Clones keep their ClientKey, which is what lets results map back to book rows.
        Dim resolvedByKey As New Dictionary(Of Guid, SilaImportRow)()
        For Each row In snapshot
            row.AcceptIssues()
            row.CompleteValidation()
            resolvedByKey(row.ClientKey) = row
        Next
        For Each row In workRows
            Dim resolved As SilaImportRow = Nothing
            If resolvedByKey.TryGetValue(row.ClientKey, resolved) Then row.CopyValidationFrom(resolved)
        Next

        ' A missing preview from the profile becomes an empty one.
        _preview = If(preview, New SilaImportLookupPreview())
        _validated = True
        Return Summarize()
    End Function

    ''' <summary>
    ''' Saves the validated rows through the profile and writes each row's outcome back
    ''' to the book.
    ''' </summary>
    Public Async Function SaveAsync(saveValidOnly As Boolean,
                                    createMissingLookupsConfirmed As Boolean,
                                    continueOnWarnings As Boolean,
                                    progress As IProgress(Of String),
                                    Optional cancellation As CancellationToken = Nothing,
                                    Optional updateExisting As Boolean = False) As Task(Of SilaImportSaveResult)
        ' Save requires a completed ValidateAsync since the last edit; every edit path clears this
        ' flag.
        If Not _validated Then
            Return SilaImportSaveResult.Fail("يجب التحقق من البيانات قبل الحفظ.")
        End If

        ' saveValidOnly lets a batch with errors through, but error rows are still never sent
        ' because only Valid and Warning rows are collected.
        If Summarize().ErrorCount > 0 AndAlso Not saveValidOnly Then
            Return SilaImportSaveResult.Fail("لا يمكن حفظ هذه البيانات لوجود أخطاء فيها... يرجي التحقق")
        End If

        Dim rowsToSave As New List(Of SilaImportRow)()
        Dim blockedCount As Integer = 0
        For Each row In _book
            ' Saved, Error and Failed rows are left out, so a second pass does not re-import saved
            ' rows.
            If row.Status = SilaImportRowStatus.Valid OrElse row.Status = SilaImportRowStatus.Warning Then
                rowsToSave.Add(row.CloneForWork())
            ElseIf updateExisting AndAlso IsUpdatableExisting(row) Then
                ' A second pass over already-imported rows: rows the first pass skipped as
                ' existing are routed into the update strategy instead of being imported
                ' again.  Marked on the working copy only; the source row stays "حالي".
                Dim update = row.CloneForWork()
                ' The marker is set on the clone only; the book row keeps its skipped status.
                update.ResolvedIds("UpdateExisting") = 1L
                rowsToSave.Add(update)
            ElseIf row.Status = SilaImportRowStatus.Skipped AndAlso Not row.IsBlank() Then
                ' Skipped, non-blank rows that are not being updated are reported to the profile
                ' as SkippedCount.
                blockedCount += 1
            End If
        Next

        If rowsToSave.Count = 0 Then
            Return SilaImportSaveResult.Fail("لا توجد أسطر صالحة للحفظ.")
        End If

        Dim request As New SilaImportSaveRequest() With {
            .Rows = rowsToSave,
            .Preview = _preview,
            .CreateMissingLookupsConfirmed = createMissingLookupsConfirmed,
            .ContinueOnWarnings = continueOnWarnings,
            .Context = _context,
            .Progress = progress,
            .Cancellation = cancellation,
            .SkippedCount = blockedCount
        }

        Dim result = Await _profile.SaveAsync(request)
        ' A profile returning Nothing is reported as a failed save.
        If result Is Nothing Then result = SilaImportSaveResult.Fail("لم يرجع الحفظ نتيجة.")

        For Each outcome In result.RowResults
            Dim row = _book.FindByKey(outcome.ClientKey)
            ' Rows removed from the book since validation are ignored.
            If row Is Nothing Then Continue For
            row.Status = outcome.Status
            row.SaveMessage = If(outcome.Message, "")
            row.SavedEntityID = outcome.EntityID
        Next

        ' On failure the preview is kept, so a retry still sees the same missing lookups.
        If result.Succeeded Then
            ' Missing lookups may have just been created; drop the preview so it
            ' cannot drive a second pass.
            _preview = New SilaImportLookupPreview()
        End If

        Return result
    End Function
End Class
