''' <summary>
''' The save state behind SilaSaveStatusBar, kept per record of the selected company: whether
''' inputs were typed since the record was loaded or saved, and the last save's confirmation.
''' Record key "" is a new, unsaved record.
''' </summary>
Public NotInheritable Class SilaSaveStatusSession
    Private NotInheritable Class RecordState
        Public Dirty As Boolean
        Public SaveUnknown As Boolean
        Public Report As String = ""
    End Class

    Private ReadOnly _records As New Dictionary(Of String, RecordState)(StringComparer.Ordinal)
    Private _company As String = ""
    Private _key As String = ""
    Private _serial As Long

    Private Function StateOf(key As String) As RecordState
        Dim state As RecordState = Nothing
        If Not _records.TryGetValue(key, state) Then
            state = New RecordState()
            _records(key) = state
        End If
        Return state
    End Function

    Public ReadOnly Property IsDirty As Boolean
        Get
            Return StateOf(_key).Dirty
        End Get
    End Property

    ''' <summary>Another company starts from a clean slate; a Nothing key or company reads as "".</summary>
    Public Sub SelectRecord(key As String, company As String)
        company = If(company, "")
        If Not String.Equals(company, _company, StringComparison.Ordinal) Then
            _records.Clear()
            _company = company
        End If
        _key = If(key, "")
    End Sub

    ''' <summary>Typing drops the last confirmation: the record now differs from what was saved.</summary>
    Public Sub MarkDirty()
        Dim state = StateOf(_key)
        state.Dirty = True
        state.Report = ""
    End Sub

    Public Sub StartNewRecord()
        _key = ""
        _records(_key) = New RecordState()
    End Sub

    Public Sub AcceptLoadedRecord()
        _records(_key) = New RecordState()
    End Sub

    Public Function BeginOperation() As SilaSaveStatusOperation
        _serial += 1
        Return New SilaSaveStatusOperation(_serial, _company, _key)
    End Function

    ''' <summary>
    ''' Accepted only for the latest save begun on this company. The record saved (a new record has
    ''' its key by now) becomes clean and shows the confirmation.
    ''' </summary>
    Public Function CompleteSaved(operation As SilaSaveStatusOperation, savedKey As String, report As String) As Boolean
        If Not IsLatest(operation) Then Return False
        If operation.RecordKey = "" Then _records.Remove("")
        _key = If(savedKey, "")
        _records(_key) = New RecordState() With {.Report = If(report, "")}
        Return True
    End Function

    ''' <summary>The save may or may not have reached the database; the record's changes stay marked.</summary>
    Public Function CompleteSaveUnknown(operation As SilaSaveStatusOperation) As Boolean
        If Not IsLatest(operation) Then Return False
        Dim state = StateOf(operation.RecordKey)
        state.SaveUnknown = True
        state.Report = ""
        Return True
    End Function

    Private Function IsLatest(operation As SilaSaveStatusOperation) As Boolean
        Return operation IsNot Nothing AndAlso operation.Serial = _serial AndAlso
               String.Equals(operation.Company, _company, StringComparison.Ordinal)
    End Function

    ''' <summary>The status line: the record, then its save state.</summary>
    Public Function Describe(title As String, number As String, stateWord As String, isSettings As Boolean) As String
        Dim state = StateOf(_key)
        If state.Report <> "" Then Return state.Report
        Dim head = If(title, "") & If(String.IsNullOrEmpty(number), "", " رقم " & number) &
                   If(String.IsNullOrEmpty(stateWord), "", " — " & stateWord)
        Dim word As String
        If state.SaveUnknown Then
            word = "لم يتأكد الحفظ؛ راجع السجل قبل الحفظ مرة أخرى"
        ElseIf state.Dirty Then
            word = "تعديلات غير محفوظة"
        ElseIf isSettings Then
            word = "الإعدادات محفوظة"
        ElseIf _key = "" Then
            word = "سجل جديد"
        Else
            word = "محفوظ"
        End If
        Return head & "   |   " & word
    End Function
End Class
