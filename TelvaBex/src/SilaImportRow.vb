' Holds one import row: its cleaned raw cell text, typed parse results, resolved ids, and
' per-field and row-level errors, warnings and suggestions, all keyed case-insensitively by field
' name. A validation pass clears the row with ClearValidation, fills it through AddError,
' AddWarning, MarkSkipped and the exposed dictionaries, then calls CompleteValidation to derive
' Status from what was recorded. CloneForWork and CopyValidationFrom let validation run on a
' detached copy whose results are later written back onto the row with the same ClientKey.
' SilaImportRowBook is the BindingList that holds rows; it makes bulk changes with list-change
' events off, then renumbers RowNo and raises a single reset.
Option Strict On
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.ComponentModel

''' <summary>
''' يمثل صفاً واحداً في جلسة الاستيراد، ويحوي القيم الخام والمحولة إضافة إلى نتائج التحقق.
''' </summary>
Public NotInheritable Class SilaImportRow

    ''' <summary>
    ''' Identity of the row, fixed at construction and carried over by CloneForWork;
    ''' CopyValidationFrom, FindByKey and RemoveByKeys all match rows by this value.
    ''' </summary>
    Private ReadOnly _clientKey As Guid
    ''' <summary>
    ''' Raw cell text by field name; it is written only through SetText, so every stored value has
    ''' already been cleaned.
    ''' </summary>
    Private ReadOnly _values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Typed results by field name; the Get helpers below return a default when an entry is missing
    ''' or holds a different boxed type.
    ''' </summary>
    Private ReadOnly _parsed As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' At most one error per field; AddError keeps the first message and ignores later ones for the
    ''' same field.
    ''' </summary>
    Private ReadOnly _cellErrors As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _cellWarnings As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _resolvedIds As New Dictionary(Of String, Long)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Row-level messages that belong to no single field; AddError and AddWarning skip exact
    ''' duplicates.
    ''' </summary>
    Private ReadOnly _rowErrors As New List(Of String)()
    Private ReadOnly _rowWarnings As New List(Of String)()
    Private ReadOnly _suggestions As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub New()
        Me.New(Guid.NewGuid())
    End Sub

    ''' <summary>
    ''' Kept private so that only CloneForWork can create a second row sharing an existing key.
    ''' </summary>
    Private Sub New(ByVal clientKey As Guid)
        _clientKey = clientKey
    End Sub

    Public ReadOnly Property ClientKey() As Guid
        Get
            Return _clientKey
        End Get
    End Property

    ''' <summary>
    ''' RowNo is the 1-based position in the book and is rewritten by Renumber; SourceRowNumber is
    ''' never touched here.
    ''' </summary>
    Public Property RowNo() As Integer
    Public Property SourceRowNumber() As Integer
    Public Property Status() As SilaImportRowStatus
    Public Property SaveMessage() As String = ""
    Public Property SavedEntityID() As Long
    Public Property Accepted() As Boolean
    Public Property SkipOverridable() As Boolean

    ''' <summary>
    ''' True for an already accepted row, a row with errors, a failed save, or a skipped row flagged
    ''' SkipOverridable; for example, a Skipped row with no errors and SkipOverridable False gives
    ''' False.
    ''' </summary>
    Public ReadOnly Property CanAccept() As Boolean
        Get
            Return Accepted OrElse HasErrors OrElse Status = SilaImportRowStatus.Failed _
                OrElse (Status = SilaImportRowStatus.Skipped AndAlso SkipOverridable)
        End Get
    End Property

    Public ReadOnly Property AcceptCaption() As String
        Get
            Return If(Accepted, "تجاوزته", "")
        End Get
    End Property

    ''' <summary>
    ''' Only acts when Accepted is set. It moves row errors into row warnings and cell errors into
    ''' cell warnings, each prefixed with the caption text, and overwrites any warning already on
    ''' that field. Status is left alone, so CompleteValidation must run afterwards for the row to
    ''' move from Error to Warning.
    ''' </summary>
    Public Sub AcceptIssues()
        If Not Accepted Then Return

        For Each e As String In _rowErrors
            ' The Contains check stops repeated calls from adding the same prefixed warning twice.
            If Not _rowWarnings.Contains("تجاوزته: " & e) Then _rowWarnings.Add("تجاوزته: " & e)
        Next
        _rowErrors.Clear()

        For Each kvp As KeyValuePair(Of String, String) In _cellErrors
            _cellWarnings(kvp.Key) = "تجاوزته: " & kvp.Value
        Next
        _cellErrors.Clear()
    End Sub

    Public ReadOnly Property Parsed() As Dictionary(Of String, Object)
        Get
            Return _parsed
        End Get
    End Property

    Public ReadOnly Property ResolvedIds() As Dictionary(Of String, Long)
        Get
            Return _resolvedIds
        End Get
    End Property

    Public ReadOnly Property CellErrors() As IDictionary(Of String, String)
        Get
            Return _cellErrors
        End Get
    End Property

    Public ReadOnly Property CellWarnings() As IDictionary(Of String, String)
        Get
            Return _cellWarnings
        End Get
    End Property

    Public ReadOnly Property Suggestions() As IDictionary(Of String, String)
        Get
            Return _suggestions
        End Get
    End Property

    ''' <summary>
    ''' Empty field names or values are ignored, and the first suggestion for a field wins.
    ''' </summary>
    Public Sub AddSuggestion(ByVal fieldName As String, ByVal value As String)
        If String.IsNullOrEmpty(fieldName) OrElse String.IsNullOrEmpty(value) Then Return
        If Not _suggestions.ContainsKey(fieldName) Then _suggestions(fieldName) = value
    End Sub

    Public ReadOnly Property StatusCode() As Integer
        Get
            Return CInt(Status)
        End Get
    End Property

    Public ReadOnly Property StatusText() As String
        Get
            Select Case Status
                Case SilaImportRowStatus.Valid
                    Return "صحيح"
                Case SilaImportRowStatus.Warning
                    Return "تحذير"
                Case SilaImportRowStatus.Error
                    Return "خطأ"
                Case SilaImportRowStatus.Skipped
                    Return "سيتم تخطيه"
                Case SilaImportRowStatus.Saved
                    Return "محفوظ"
                Case SilaImportRowStatus.Failed
                    Return "لم يحفظ"
                ' Covers every status not listed above, such as the Pending set by
                ' ClearValidation; an all-blank row shows no text.
                Case Else
                    Return If(IsBlank(), "", "لم يتحقق")
            End Select
        End Get
    End Property

    Public ReadOnly Property ErrorText() As String
        Get
            ' Order is row errors, cell errors, row warnings, cell warnings, then the save
            ' message, joined by " | "; one row error "A" plus save message "B" gives "A | B".
            Dim messages As New List(Of String)()
            messages.AddRange(_rowErrors)
            messages.AddRange(_cellErrors.Values)
            messages.AddRange(_rowWarnings)
            messages.AddRange(_cellWarnings.Values)
            If SaveMessage <> "" Then messages.Add(SaveMessage)
            Return String.Join(" | ", messages.ToArray())
        End Get
    End Property

    Public ReadOnly Property HasErrors() As Boolean
        Get
            Return _rowErrors.Count > 0 OrElse _cellErrors.Count > 0
        End Get
    End Property

    Public ReadOnly Property HasWarnings() As Boolean
        Get
            Return _rowWarnings.Count > 0 OrElse _cellWarnings.Count > 0
        End Get
    End Property

    Public Function FieldNames() As IEnumerable(Of String)
        Return _values.Keys
    End Function

    Public Function GetText(ByVal fieldName As String) As String
        Dim value As String = Nothing
        ' A null name is looked up as "", a key SetText never stores, so it returns "" just like a
        ' missing field.
        If _values.TryGetValue(If(fieldName, ""), value) Then Return If(value, "")
        Return ""
    End Function

    Public Sub SetText(ByVal fieldName As String, ByVal value As String)
        ' An empty field name is silently dropped.
        If Not String.IsNullOrEmpty(fieldName) Then _values(fieldName) = SilaImportTextNormalizer.Clean(value)
    End Sub

    Public Function GetDecimal(ByVal fieldName As String, Optional ByVal defaultValue As Decimal = 0D) As Decimal
        Dim value As Object = Nothing
        ' Reads the parsed dictionary, not the raw text; only a boxed Decimal counts, so a Long
        ' stored for the field still returns defaultValue.
        If _parsed.TryGetValue(fieldName, value) AndAlso TypeOf value Is Decimal Then Return CDec(value)
        Return defaultValue
    End Function

    Public Function HasValue(ByVal fieldName As String) As Boolean
        ' Checks the cleaned raw text, so a whitespace-only cell counts as empty even when a
        ' parsed value exists.
        Return GetText(fieldName) <> ""
    End Function

    Public Function GetLong(ByVal fieldName As String) As Long
        Dim value As Object = Nothing
        If _parsed.TryGetValue(fieldName, value) AndAlso TypeOf value Is Long Then Return CLng(value)
        Return 0
    End Function

    ''' <summary>
    ''' Returns Nothing, not a default date, when the field was not parsed as a Date.
    ''' </summary>
    Public Function GetDate(ByVal fieldName As String) As Date?
        Dim value As Object = Nothing
        If _parsed.TryGetValue(fieldName, value) AndAlso TypeOf value Is Date Then Return CDate(value)
        Return Nothing
    End Function

    Public Function GetBoolean(ByVal fieldName As String) As Boolean?
        Dim value As Object = Nothing
        If _parsed.TryGetValue(fieldName, value) AndAlso TypeOf value Is Boolean Then Return CBool(value)
        Return Nothing
    End Function

    Public Function GetResolvedId(ByVal key As String) As Long
        Dim value As Long
        If _resolvedIds.TryGetValue(key, value) Then Return value
        Return 0
    End Function

    ''' <summary>
    ''' An empty field name routes the message to the row-level list, deduplicated by text;
    ''' otherwise only the first error per field is kept.
    ''' </summary>
    Public Sub AddError(ByVal fieldName As String, ByVal message As String)
        If String.IsNullOrEmpty(fieldName) Then
            If Not _rowErrors.Contains(message) Then _rowErrors.Add(message)
        ElseIf Not _cellErrors.ContainsKey(fieldName) Then
            _cellErrors(fieldName) = message
        End If
    End Sub

    Public Sub AddWarning(ByVal fieldName As String, ByVal message As String)
        If String.IsNullOrEmpty(fieldName) Then
            If Not _rowWarnings.Contains(message) Then _rowWarnings.Add(message)
        ElseIf Not _cellWarnings.ContainsKey(fieldName) Then
            _cellWarnings(fieldName) = message
        End If
    End Sub

    ''' <summary>
    ''' Sets Skipped and records the reason as a row warning; CompleteValidation keeps Skipped
    ''' unless errors are present.
    ''' </summary>
    Public Sub MarkSkipped(ByVal message As String)
        Status = SilaImportRowStatus.Skipped
        If Not _rowWarnings.Contains(message) Then _rowWarnings.Add(message)
    End Sub

    ''' <summary>
    ''' Resets all validation and save state back to Pending but keeps raw values, Accepted, RowNo,
    ''' SourceRowNumber and ClientKey, so a row can be validated again from its original text.
    ''' </summary>
    Public Sub ClearValidation()
        _parsed.Clear()
        _cellErrors.Clear()
        _cellWarnings.Clear()
        _resolvedIds.Clear()
        _rowErrors.Clear()
        _rowWarnings.Clear()
        _suggestions.Clear()
        SaveMessage = ""
        SavedEntityID = 0
        SkipOverridable = False
        Status = SilaImportRowStatus.Pending
    End Sub

    ''' <summary>
    ''' Errors take priority over everything, including Skipped; a skipped row otherwise stays
    ''' Skipped, and only then do warnings give Warning. For example, a skipped row that also has a
    ''' cell error becomes Error.
    ''' </summary>
    Public Sub CompleteValidation()
        If HasErrors Then
            Status = SilaImportRowStatus.Error
        ElseIf Status = SilaImportRowStatus.Skipped Then
            Return
        ElseIf HasWarnings Then
            Status = SilaImportRowStatus.Warning
        Else
            Status = SilaImportRowStatus.Valid
        End If
    End Sub

    ''' <summary>
    ''' True also for a row with no fields at all.
    ''' </summary>
    Public Function IsBlank() As Boolean
        For Each value As String In _values.Values
            If Not String.IsNullOrEmpty(value) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Copies every entry into the clone's own collections, so validating the clone leaves this
    ''' row's dictionaries and lists untouched. SaveMessage and SavedEntityID are not copied and
    ''' stay "" and 0 on the clone.
    ''' </summary>
    Public Function CloneForWork() As SilaImportRow
        Dim clone As New SilaImportRow(_clientKey) With {
            .RowNo = RowNo,
            .SourceRowNumber = SourceRowNumber,
            .Status = Status,
            .Accepted = Accepted,
            .SkipOverridable = SkipOverridable
        }

        For Each kvp As KeyValuePair(Of String, String) In _values
            clone._values(kvp.Key) = kvp.Value
        Next
        For Each kvp As KeyValuePair(Of String, Object) In _parsed
            clone._parsed(kvp.Key) = kvp.Value
        Next
        For Each kvp As KeyValuePair(Of String, String) In _cellErrors
            clone._cellErrors(kvp.Key) = kvp.Value
        Next
        For Each kvp As KeyValuePair(Of String, String) In _cellWarnings
            clone._cellWarnings(kvp.Key) = kvp.Value
        Next
        For Each kvp As KeyValuePair(Of String, Long) In _resolvedIds
            clone._resolvedIds(kvp.Key) = kvp.Value
        Next
        For Each kvp As KeyValuePair(Of String, String) In _suggestions
            clone._suggestions(kvp.Key) = kvp.Value
        Next

        clone._rowErrors.AddRange(_rowErrors)
        clone._rowWarnings.AddRange(_rowWarnings)
        Return clone
    End Function

    Public Sub CopyValidationFrom(ByVal source As SilaImportRow)
        ' Ignores rows with a different key. It replaces the validation collections,
        ' SkipOverridable and Status, but leaves raw values, Accepted and the save fields as they
        ' are.
        If source Is Nothing OrElse source.ClientKey <> _clientKey Then Return

        _parsed.Clear()
        For Each kvp As KeyValuePair(Of String, Object) In source._parsed
            _parsed(kvp.Key) = kvp.Value
        Next

        _cellErrors.Clear()
        For Each kvp As KeyValuePair(Of String, String) In source._cellErrors
            _cellErrors(kvp.Key) = kvp.Value
        Next

        _cellWarnings.Clear()
        For Each kvp As KeyValuePair(Of String, String) In source._cellWarnings
            _cellWarnings(kvp.Key) = kvp.Value
        Next

        _resolvedIds.Clear()
        For Each kvp As KeyValuePair(Of String, Long) In source._resolvedIds
            _resolvedIds(kvp.Key) = kvp.Value
        Next

        _suggestions.Clear()
        For Each kvp As KeyValuePair(Of String, String) In source._suggestions
            _suggestions(kvp.Key) = kvp.Value
        Next

        _rowErrors.Clear()
        _rowErrors.AddRange(source._rowErrors)
        _rowWarnings.Clear()
        _rowWarnings.AddRange(source._rowWarnings)
        SkipOverridable = source.SkipOverridable

        Status = source.Status
    End Sub

End Class

''' <summary>
''' حاوية جلسة الاستيراد. القائمة المشتركة مع واجهة المستخدم، ويتطلب التعديل فيها الإبلاغ عبر RaiseListChangedEvents.
''' </summary>
Public NotInheritable Class SilaImportRowBook
    Inherits BindingList(Of SilaImportRow)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Events are off while adding and the earlier setting is restored in Finally even if
    ''' enumeration throws; then one Renumber and one ResetBindings give bound views a single
    ''' refresh instead of one per row.
    ''' </summary>
    Public Sub AddRange(ByVal rows As IEnumerable(Of SilaImportRow))
        Dim raise As Boolean = RaiseListChangedEvents
        RaiseListChangedEvents = False
        Try
            For Each row As SilaImportRow In rows
                Me.Add(row)
            Next
        Finally
            RaiseListChangedEvents = raise
        End Try
        Renumber()
        ResetBindings()
    End Sub

    Public Sub InsertAt(ByVal index As Integer, ByVal row As SilaImportRow)
        If row Is Nothing Then Return
        Dim raise As Boolean = RaiseListChangedEvents
        RaiseListChangedEvents = False
        Try
            ' The index is clamped into range: -3 inserts at 0, and 99 on a five-row book appends
            ' at position 5.
            Me.Insert(Math.Max(0, Math.Min(index, Me.Count)), row)
        Finally
            RaiseListChangedEvents = raise
        End Try
        Renumber()
        ResetBindings()
    End Sub

    Public Sub RemoveByKeys(ByVal keys As IEnumerable(Of Guid))
        ' Duplicate keys in the input are harmless because they collapse in the set.
        Dim keySet As New HashSet(Of Guid)(keys)
        Dim raise As Boolean = RaiseListChangedEvents
        RaiseListChangedEvents = False
        Try
            ' Walks backwards so that RemoveAt never shifts an index not yet visited.
            For index As Integer = Me.Count - 1 To 0 Step -1
                If keySet.Contains(Me(index).ClientKey) Then Me.RemoveAt(index)
            Next
        Finally
            RaiseListChangedEvents = raise
        End Try
        Renumber()
        ResetBindings()
    End Sub

    Public Sub ClearAll()
        Dim raise As Boolean = RaiseListChangedEvents
        RaiseListChangedEvents = False
        Try
            Me.Clear()
        Finally
            RaiseListChangedEvents = raise
        End Try
        ' No Renumber is needed because the list is empty.
        ResetBindings()
    End Sub

    Public Sub Renumber()
        For index As Integer = 0 To Me.Count - 1
            Me(index).RowNo = index + 1
        Next
    End Sub

    ''' <summary>
    ''' Linear scan; returns Nothing when no row has the key.
    ''' </summary>
    Public Function FindByKey(ByVal key As Guid) As SilaImportRow
        For Each row As SilaImportRow In Me
            If row.ClientKey = key Then Return row
        Next
        Return Nothing
    End Function

End Class
