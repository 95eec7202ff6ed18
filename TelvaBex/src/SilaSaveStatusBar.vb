' Shows a one-line save status for the record on its owning form or user control, and tracks
' whether the user has typed unsaved changes. Once the form is shown, the bar subscribes to change
' events of the editors, text boxes and grids below its owner. Each event updates the session in
' _state and posts a coalesced refresh of the status text. Callers wrap programmatic loads in
' BeginLoading so those changes are ignored, and report saves through BeginOperation followed by
' ReportSaved or ReportSaveUnknown. Attachment is undone and redone whenever the parent changes.
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base

Public Partial Class SilaSaveStatusBar
    Inherits XtraUserControl

    ''' <summary>
    ''' Session holding the dirty state and save results. RefreshRecord is called before each
    ''' session call that changes it or builds the status text.
    ''' </summary>
    Private ReadOnly _state As New SilaSaveStatusSession
    Private ReadOnly _inputs As New List(Of BaseEdit)
    Private ReadOnly _legacyInputs As New List(Of TextBoxBase)
    Private ReadOnly _views As New List(Of ColumnView)
    ''' <summary>
    ''' Last known text of each MemoEdit. It tells an edit-value event that leaves the text
    ''' unchanged apart from a real edit.
    ''' </summary>
    Private ReadOnly _memoTexts As New Dictionary(Of BaseEdit, String)
    Private _owner As Control
    Private _form As Form
    Private _ready As Boolean
    ''' <summary>
    ''' True while a refresh is posted but not yet run, so a burst of change events produces a
    ''' single refresh.
    ''' </summary>
    Private _queued As Boolean
    ''' <summary>
    ''' Nesting count of BeginLoading scopes. While it is above zero, change events, ReportEdited
    ''' and RefreshStatus do nothing.
    ''' </summary>
    Private _loadingDepth As Integer

    Public Sub New()
        InitializeComponent()
    End Sub

    <DefaultValue("")>
    Public Property RecordIdControlName As String = ""

    <DefaultValue("")>
    Public Property RecordNumberControlName As String = ""

    <DefaultValue("")>
    Public Property RecordTitleControlName As String = ""

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property RecordIdentity As Func(Of String)

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property RecordState As Func(Of String)

    ''' <summary>
    ''' Reports unsaved changes held outside the tracked inputs, such as edits
    ''' hosted in the form's field bars. While the bar itself has no unsaved
    ''' input, a True result adds the unsaved-changes notice to the status line.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property ExternalUnsavedChanges As Func(Of Boolean)

    ''' <summary>True when fields were typed since the record was last loaded or saved.</summary>
    Public ReadOnly Property HasUnsavedInputChanges As Boolean
        Get
            Return _state.IsDirty
        End Get
    End Property

    <DefaultValue("")>
    Public Property TrackedInputControlNames As String = ""

    <DefaultValue(False)>
    Public Property IsSettings As Boolean

    Private _calmNote As String = ""
    Private _calmNoteKey As String = ""

    ''' <summary>A calm note tied to the record selected when it was set.
    ''' It is shown beside the status line while that record stays selected.</summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property CalmNote As String
        Get
            Return _calmNote
        End Get
        Set(value As String)
            _calmNote = If(value, "")
            ' The note is bound to the record key at the moment it is set. An empty note, a
            ' missing owner or a new record gives an empty key, and RefreshStatus never shows a
            ' note whose key is empty.
            _calmNoteKey = If(_calmNote.Length = 0 OrElse _owner Is Nothing, "", RecordKey())
            If _ready Then QueueRefresh()
        End Set
    End Property

    Protected Overrides Sub OnParentChanged(e As EventArgs)
        ' Unsubscribing before the base call and re-attaching after it keeps handlers from piling
        ' up on the old form when the bar is moved.
        DetachOwner()
        MyBase.OnParentChanged(e)
        AttachOwner()
    End Sub

    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        MyBase.OnHandleCreated(e)
        ' Retries attachment when no form could be found at the time the parent was set.
        If _form Is Nothing Then AttachOwner()
    End Sub

    Private Sub AttachOwner()
        If Parent Is Nothing OrElse DesignMode Then Return
        _form = Me.FindForm()
        If _form Is Nothing Then Return
        _owner = Parent
        ' Climbs to the nearest Form or UserControl, or to the topmost parent. That control
        ' becomes the scope for input discovery and for the name lookups in ReadText.
        While _owner.Parent IsNot Nothing AndAlso Not TypeOf _owner Is Form AndAlso Not TypeOf _owner Is UserControl
            _owner = _owner.Parent
        End While
        AddHandler _form.Shown, AddressOf OwnerShown
        ' A form that is already visible will not raise Shown again, so discovery runs at once.
        If _form.Visible Then OwnerShown(_form, EventArgs.Empty)
    End Sub

    Private Sub OwnerShown(sender As Object, e As EventArgs)
        If _ready OrElse _owner Is Nothing Then Return
        ' Set before scanning so that a second Shown or a direct call cannot subscribe the same
        ' controls twice.
        _ready = True
        ' TrackedInputControlNames is a semicolon list of exact, case-sensitive control names. For
        ' "txtName;grdLines" only those two controls are watched, and an empty list watches every
        ' input.
        Dim tracked = New HashSet(Of String)((If(TrackedInputControlNames, "").Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)), StringComparer.Ordinal)
        For Each child In Descendants(_owner)
            ' Also skips every control that lives inside the bar itself.
            If child Is Me OrElse Me.Contains(child) OrElse (tracked.Count > 0 AndAlso Not tracked.Contains(child.Name)) Then Continue For
            Dim edit = TryCast(child, BaseEdit)
            If edit IsNot Nothing Then
                _inputs.Add(edit)
                If TypeOf edit Is MemoEdit Then _memoTexts(edit) = edit.Text
                ' Both events go to ValueChanged, so a change seen through either one is handled.
                AddHandler edit.EditValueChanged, AddressOf ValueChanged
                AddHandler edit.TextChanged, AddressOf ValueChanged
            End If
            Dim legacy = TryCast(child, TextBoxBase)
            ' Text boxes nested anywhere inside a BaseEdit are skipped, and only the enclosing
            ' editor is tracked.
            If legacy IsNot Nothing AndAlso Not IsHostedNativeEditor(legacy) Then
                _legacyInputs.Add(legacy)
                AddHandler legacy.TextChanged, AddressOf LegacyValueChanged
            End If
            Dim grid = TryCast(child, DevExpress.XtraGrid.GridControl)
            ' Only the grid's MainView is watched, and only when it is a ColumnView.
            Dim gridView = If(grid Is Nothing, Nothing, TryCast(grid.MainView, ColumnView))
            If gridView IsNot Nothing Then
                _views.Add(gridView)
                AddHandler gridView.CellValueChanged, AddressOf GridValueChanged
            End If
        Next
        RefreshStatus()
    End Sub

    Private Sub DetachOwner()
        If _form IsNot Nothing Then RemoveHandler _form.Shown, AddressOf OwnerShown
        For Each edit In _inputs
            RemoveHandler edit.EditValueChanged, AddressOf ValueChanged
            RemoveHandler edit.TextChanged, AddressOf ValueChanged
        Next
        For Each edit In _legacyInputs
            RemoveHandler edit.TextChanged, AddressOf LegacyValueChanged
        Next
        For Each gridView In _views
            RemoveHandler gridView.CellValueChanged, AddressOf GridValueChanged
        Next
        _memoTexts.Clear()
        _inputs.Clear()
        _legacyInputs.Clear()
        _views.Clear()
        _owner = Nothing
        _form = Nothing
        _ready = False
    End Sub

    Private Function ReadText(name As String) As String
        If _owner Is Nothing OrElse String.IsNullOrWhiteSpace(name) Then Return ""
        ' Searches the whole owner subtree. Zero matches and duplicate names both give an empty
        ' string.
        Dim found = _owner.Controls.Find(name, True)
        Return If(found.Length = 1, found(0).Text, "")
    End Function

    ''' <summary>Identifies the parent form's loaded record. Blank and zero identities both mean a new record.</summary>
    Private Function RecordKey() As String
        Dim id = (If(RecordIdentity Is Nothing, ReadText(RecordIdControlName), RecordIdentity.Invoke())).Trim()
        Dim parsed As Decimal
        ' Parsing uses the current culture, so "0", "0.00" and "" all become the new-record key
        ' "". An id such as "15", or a non-numeric code, is returned trimmed.
        If id = "" OrElse (Decimal.TryParse(id, Globalization.NumberStyles.Number, Globalization.CultureInfo.CurrentCulture, parsed) AndAlso Decimal.Compare(parsed, 0D) = 0) Then Return ""
        Return id
    End Function

    Private Sub RefreshRecord()
        ' The company database value is passed as invariant-culture text together with the record
        ' key.
        _state.SelectRecord(RecordKey(), Convert.ToString(VelratoConnectionSettings.Company_db, Globalization.CultureInfo.InvariantCulture))
    End Sub

    Private Sub ValueChanged(sender As Object, e As EventArgs)
        If Not _ready OrElse _loadingDepth > 0 Then Return
        RefreshRecord()
        Dim edit = TryCast(sender, BaseEdit)
        If TypeOf edit Is MemoEdit Then
            Dim previous As String = Nothing
            ' When the memo's text equals its stored snapshot, the event changed nothing visible.
            ' The snapshot is updated and only a refresh is queued, without marking the record
            ' dirty.
            Dim internalFormat = _memoTexts.TryGetValue(edit, previous) AndAlso String.Equals(previous, edit.Text, StringComparison.Ordinal)
            _memoTexts(edit) = edit.Text
            If internalFormat Then
                QueueRefresh()
                Return
            End If
        End If
        ' Only a focused, enabled, writable editor marks the record dirty. Values set from code
        ' while focus is elsewhere just refresh the text.
        If edit IsNot Nothing AndAlso edit.ContainsFocus AndAlso Not edit.Properties.ReadOnly AndAlso edit.Enabled Then _state.MarkDirty()
        QueueRefresh()
    End Sub

    ''' <summary>
    ''' Checks every ancestor, not just the direct parent.
    ''' </summary>
    Private Shared Function IsHostedNativeEditor(control As Control) As Boolean
        Dim current = control.Parent
        While current IsNot Nothing
            If TypeOf current Is BaseEdit Then Return True
            current = current.Parent
        End While
        Return False
    End Function

    Private Sub LegacyValueChanged(sender As Object, e As EventArgs)
        If Not _ready OrElse _loadingDepth > 0 Then Return
        RefreshRecord()
        Dim box = TryCast(sender, TextBoxBase)
        If box IsNot Nothing AndAlso box.ContainsFocus AndAlso box.Enabled AndAlso Not box.ReadOnly Then _state.MarkDirty()
        QueueRefresh()
    End Sub

    Private Sub GridValueChanged(sender As Object, e As CellValueChangedEventArgs)
        ' Unlike the other handlers, this one does not test _ready first. QueueRefresh still
        ' returns early until the form has been shown.
        If _loadingDepth > 0 Then Return
        If _ready Then RefreshRecord()
        Dim gridView = TryCast(sender, ColumnView)
        ' A change counts as an edit only while the grid holds focus, is editable and has an open
        ' cell editor, which excludes values written by code.
        If _ready AndAlso gridView IsNot Nothing AndAlso gridView.GridControl IsNot Nothing AndAlso gridView.GridControl.ContainsFocus AndAlso gridView.OptionsBehavior.Editable AndAlso gridView.ActiveEditor IsNot Nothing Then _state.MarkDirty()
        QueueRefresh()
    End Sub

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property IsLoading As Boolean
        Get
            Return _loadingDepth > 0
        End Get
    End Property

    ''' <summary>
    ''' Use in a Using block around programmatic loads. Scopes may nest, and only the outermost
    ''' Dispose resumes tracking and redraws.
    ''' </summary>
    Public Function BeginLoading() As IDisposable
        _loadingDepth += 1
        Return New LoadingScope(Me)
    End Function

    Private Sub EndLoading()
        ' Clamped at zero so that an extra EndLoading cannot drive the depth negative.
        _loadingDepth = Math.Max(0, _loadingDepth - 1)
        If _loadingDepth <= 0 AndAlso Not Me.IsDisposed Then
            For Each edit In _inputs
                ' Memo snapshots are retaken so the loaded text becomes the baseline for the
                ' unchanged-text check in ValueChanged.
                If TypeOf edit Is MemoEdit Then _memoTexts(edit) = edit.Text
            Next
            RefreshStatus()
        End If
    End Sub

    Private NotInheritable Class LoadingScope
        Implements IDisposable
        Private _bar As SilaSaveStatusBar
        Public Sub New(bar As SilaSaveStatusBar)
            _bar = bar
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Dim bar = _bar
            ' Clearing the field first makes a second Dispose do nothing, so the depth drops once
            ' per scope.
            _bar = Nothing
            If bar IsNot Nothing Then bar.EndLoading()
        End Sub
    End Class

    Public Sub QueueRefresh()
        ' Returns without posting before the form is shown, while a refresh is already pending, or
        ' when there is no window handle to post to.
        If Not _ready OrElse _queued OrElse Me.IsDisposed OrElse Not Me.IsHandleCreated Then Return
        _queued = True
        Try
            ' BeginInvoke runs the refresh later through the UI thread's message loop, after the
            ' current event handler has returned.
            Me.BeginInvoke(CType(Sub()
                                     _queued = False
                                     If Not Me.IsDisposed Then RefreshStatus()
                                 End Sub, MethodInvoker))
        Catch ex As InvalidOperationException
            ' When posting fails, the flag is reset so a later call can try again.
            _queued = False
        End Try
    End Sub

    Public Sub RefreshStatus()
        If _owner Is Nothing OrElse Me.IsDisposed OrElse _loadingDepth > 0 Then Return
        RefreshRecord()
        Dim boundTitle = ReadText(RecordTitleControlName)
        ' The title falls back from the bound title control to the form caption, then to the
        ' owner's text.
        Dim title = If(String.IsNullOrWhiteSpace(boundTitle), If(_form Is Nothing, _owner.Text, _form.Text), boundTitle)
        ' A RecordState delegate takes precedence. Otherwise the state word is read from the form,
        ' or left empty when there is no form.
        Dim stateWord = If(RecordState Is Nothing, If(_form Is Nothing, "", VelratoDocumentStateMark.CurrentDocumentWord(_form)), RecordState.Invoke())
        StatusText.Text = _state.Describe(title, ReadText(RecordNumberControlName), stateWord, IsSettings)
        If _calmNote.Length > 0 AndAlso _calmNoteKey.Length > 0 AndAlso String.Equals(RecordKey(), _calmNoteKey, StringComparison.Ordinal) Then StatusText.Text &= "   |   " & _calmNote
        ' The external unsaved-changes notice is added only while the session itself reports no
        ' dirty input.
        If Not _state.IsDirty AndAlso ExternalUnsavedChanges IsNot Nothing AndAlso ExternalUnsavedChanges.Invoke() Then StatusText.Text &= "   |   تعديلات غير محفوظة"
        If _hint <> "" Then
            ' A hint whose record is no longer selected is discarded here instead of being shown.
            If RecordKey() = _hintKey Then
                StatusText.Text &= "   |   " & _hint
            Else
                _hint = ""
            End If
        End If
        StatusText.ToolTip = StatusText.Text
        StatusText.AccessibleName = StatusText.Text
    End Sub

    Private _hint As String = ""
    Private _hintKey As String = ""

    ''' <summary>A transient note for the current record, shown until it is cleared or another record is selected.</summary>
    Public Sub ShowHint(text As String)
        _hint = If(text, "")
        ' The hint remembers the selected record's key. For a new record that key is "", so the
        ' hint stays while any new record remains selected.
        _hintKey = RecordKey()
        RefreshStatus()
    End Sub

    ''' <summary>Removes the transient note; the bar returns to its ordinary facts.</summary>
    Public Sub ClearHint()
        If _hint <> "" Then
            _hint = ""
            RefreshStatus()
        End If
    End Sub

    ''' <summary>The current transient note.</summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property HintText As String
        Get
            Return _hint
        End Get
    End Property

    Public Function BeginOperation() As SilaSaveStatusOperation
        RefreshRecord()
        Return _state.BeginOperation()
    End Function

    Public Function ReportSaved(operation As SilaSaveStatusOperation, action As String) As Boolean
        RefreshRecord()
        Dim boundTitle = ReadText(RecordTitleControlName)
        Dim title = If(String.IsNullOrWhiteSpace(boundTitle), If(_form Is Nothing, _owner.Text, _form.Text), boundTitle)
        REM The confirmation reads "<action> — <title> رقم <number>";
        REM the number part is left out when the record has no number.
        Dim number = ReadText(RecordNumberControlName)
        Dim report = action & " — " & title & If(number = "", "", " رقم " & number)
        ' The session decides whether this operation's result is accepted. The status is redrawn
        ' only when it is, and the caller receives the same answer.
        Dim accepted = _state.CompleteSaved(operation, RecordKey(), report)
        If accepted Then RefreshStatus()
        Return accepted
    End Function

    Public Function ReportSaveUnknown(operation As SilaSaveStatusOperation) As Boolean
        RefreshRecord()
        Dim accepted = _state.CompleteSaveUnknown(operation)
        If accepted Then RefreshStatus()
        Return accepted
    End Function

    Public Sub ReportEdited()
        ' Edits reported inside a loading scope are dropped.
        If _loadingDepth > 0 Then Return
        RefreshRecord()
        _state.MarkDirty()
        RefreshStatus()
    End Sub

    Public Sub ReportNew()
        RefreshRecord()
        _state.StartNewRecord()
        RefreshStatus()
    End Sub

    ''' <summary>Queues a refresh of every status bar under the owner, so each
    ''' one re-reads its record after a selection change.</summary>
    Public Shared Sub RefreshForOwner(owner As Control)
        ' Visits every descendant, so bars nested inside child user controls are refreshed too.
        If owner Is Nothing OrElse owner.IsDisposed Then Return
        For Each found In Descendants(owner)
            Dim bar = TryCast(found, SilaSaveStatusBar)
            If bar IsNot Nothing Then bar.QueueRefresh()
        Next
    End Sub

    ''' <summary>
    ''' Depth-first with each parent before its children, evaluated lazily while the caller
    ''' iterates.
    ''' </summary>
    Private Shared Iterator Function Descendants(root As Control) As IEnumerable(Of Control)
        For Each child As Control In root.Controls
            Yield child
            For Each nested In Descendants(child)
                Yield nested
            Next
        Next
    End Function

    Public Sub ReportLoaded()
        RefreshRecord()
        _state.AcceptLoadedRecord()
        RefreshStatus()
    End Sub
End Class
