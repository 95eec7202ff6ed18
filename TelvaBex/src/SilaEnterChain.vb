Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.XtraEditors

'================================================================
'  SilaEnterChain — reusable Enter-key field chain
'  ----------------------------------------------------------------
' Enter on a registered field moves the cursor to the next stop
' in visual (reading) order; after the last stop `atEnd` runs
' (typically Save).
'
'   - The stop fields are passed to the constructor, which wires
'     their KeyDown.
'   - AddMover registers extra fields whose Enter also advances
'     the chain without being stops themselves.
'   - A stop must be visible, enabled, focusable, not read-only
'     and accepted by the optional `extraStop` callback.
'   - An Enter that only closes a PopupBaseEdit's drop-down is
'     noticed by an application message filter (PopupEnterFilter)
'     while the popup is still open, and does not move on.
'   - The chain disposes itself when the owner is disposed.
'================================================================
Public NotInheritable Class SilaEnterChain
    Implements IDisposable

    ' A field whose Top lies within this many pixels of the first
    ' field of a row belongs to the same display row.
    Private Const RowTolerance As Integer = 6

    ' The form (or container) that owns the chain.
    Private ReadOnly _owner As Control

    ' The registered stop fields.
    Private ReadOnly _members As New List(Of Control)

    ''' <summary>
    ''' Extra fields whose Enter advances the chain. They are never
    ''' stops themselves; they only act as Enter-origin points.
    ''' </summary>
    Private ReadOnly _movers As New List(Of Control)

    ' Optional additional stop condition.
    Private ReadOnly _extraStop As Func(Of Control, Boolean)

    ' Runs when there is no further stop.
    Private ReadOnly _atEnd As Action

    Private _popupFilter As PopupEnterFilter

    Private _disposed As Boolean

    ' The popup field whose open drop-down was closed by the current Enter.
    Private _enterPopupFrom As Control

    ' A field together with its screen bounds.
    Private NotInheritable Class Placed
        Public ReadOnly Field As Control
        Public ReadOnly Box As Rectangle
        Public Sub New(target As Control, area As Rectangle)
            Field = target : Box = area
        End Sub
    End Class

    '==================
    '   CONSTRUCTOR
    '==================
    Public Sub New(owner As Control,
                   stopFields As IEnumerable(Of Control),
                   atEnd As Action,
                   Optional extraStop As Func(Of Control, Boolean) = Nothing)
        _owner = owner
        _atEnd = atEnd
        _extraStop = extraStop

        ' Registers each stop once and wires its KeyDown.
        For Each f In stopFields
            ' Skipping duplicates keeps one KeyDown handler per field. A second handler would make
            ' one Enter advance two stops.
            If f IsNot Nothing AndAlso Not _members.Contains(f) Then
                _members.Add(f) : AddHandler f.KeyDown, AddressOf FieldKeyDown
            End If
        Next

        ' Installs an application message filter that sees the Enter
        ' before the control does, so an Enter that only closes a
        ' drop-down can be recognised.
        _popupFilter = New PopupEnterFilter(Me)
        ' The filter is application-wide and keeps this chain referenced until Dispose removes it.
        Application.AddMessageFilter(_popupFilter)

        ' Automatic disposal when owning form is disposed
        AddHandler owner.Disposed, AddressOf OwnerDisposed
    End Sub

    ''' <summary>
    ''' Registers a field whose Enter advances the chain without the field
    ''' being a stop itself. Fields already registered as stops or movers
    ''' are ignored.
    ''' </summary>
    ''' <param name="field">The control to add to the mover list.</param>
    Public Sub AddMover([field] As Control)
        ' A field that is both stop and mover would get two handlers and skip a stop.
        If [field] IsNot Nothing AndAlso
           Not _movers.Contains([field]) AndAlso
           Not _members.Contains([field]) Then
            _movers.Add([field])
            AddHandler [field].KeyDown, AddressOf FieldKeyDown
        End If
    End Sub

    ''' <summary>
    ''' Determines whether a field qualifies as an Enter-chain stop.
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item>The field must not be disposed and must be <c>Visible</c>, <c>Enabled</c> and <c>CanFocus</c>.</item>
    ''' <item>BaseEdit controls additionally require <c>Properties.ReadOnly = False</c>.</item>
    ''' <item>If an <c>_extraStop</c> callback is set, it must accept the field.</item>
    ''' </list>
    ''' </remarks>
    ''' </summary>
    ''' <param name="field">The control being tested as a potential stop.</param>
    ''' <returns><c>True</c> if the field conforms to all stop-criteria; otherwise <c>False</c>.</returns>
    Public Function IsStop([field] As Control) As Boolean
        If [field] Is Nothing OrElse [field].IsDisposed OrElse Not [field].Visible OrElse
           Not [field].Enabled OrElse Not [field].CanFocus Then
            Return False
        End If

        ' Read-only editors are not stops.
        Dim be = TryCast([field], BaseEdit)
        ' A read-only editor can still be focusable, so CanFocus alone does not exclude it.
        If be IsNot Nothing AndAlso be.Properties.ReadOnly Then
            Return False
        End If

        ' The caller's extra condition sees only otherwise eligible fields.
        If _extraStop IsNot Nothing AndAlso Not _extraStop([field]) Then
            Return False
        End If

        Return True
    End Function

    '================================================================
    '  Stops  —  the current stops in visual order
    '================================================================
    Public Function Stops() As List(Of Control)
        ' Recomputed on every call, so changes in visibility, enabled state or read-only state
        ' take effect immediately.
        Return Ordered(_members.Where(AddressOf IsStop))
    End Function

    '================================================================
    '  Ordered  —  visual stop order = reading order of the layout
    '================================================================
    Private Function Ordered(fields As IEnumerable(Of Control)) As List(Of Control)
        Dim rtl = (_owner.RightToLeft = RightToLeft.Yes)
        ' Screen coordinates let fields in different containers be compared in one space.
        Dim placedFields = fields.Select(Function(c) New Placed(c, c.RectangleToScreen(c.ClientRectangle))) _
                           .OrderBy(Function(p) p.Box.Top).ToList()
        Dim result = New List(Of Control)

        Dim i = 0
        ' A row starts at placedFields(i).Box.Top; the following fields belong
        ' to the same row while (Top - start) <= RowTolerance.
        While i < placedFields.Count
            Dim rowStart = placedFields(i).Box.Top
            Dim row = New List(Of Placed)
            ' The row is measured from its first field, not the previous one. With tops 0, 5 and
            ' 10, the first two share a row, and 10 starts a new row because 10 - 0 > 6.
            While i < placedFields.Count AndAlso placedFields(i).Box.Top - rowStart <= RowTolerance
                row.Add(placedFields(i)) : i += 1
            End While
            ' Honours right-to-left form layouts when ordering row fields.
            If rtl Then row = row.OrderByDescending(Function(p) p.Box.Right).ToList() _
            Else row = row.OrderBy(Function(p) p.Box.Left).ToList()
            For Each p In row : result.Add(p.Field) : Next
        End While
        Return result
    End Function

    '================================================================
    '  NextStop  —  the next stop AFTER `from`, by visual order
    '================================================================
    Public Function NextStop(from As Control) As Control
        If from Is Nothing Then Return Nothing
        ' Forces layout first, so the bounds reflect fields just shown, hidden or moved.
        _owner.PerformLayout()
        Dim order = Stops()
        ' -1 when `from` is a mover, or a member that currently fails IsStop.
        Dim idx = order.IndexOf(from)
        If idx >= 0 Then
            ' After the last stop this returns Nothing, and MoveNext then runs atEnd.
            Return If(idx + 1 < order.Count, order(idx + 1), Nothing)
        End If
        ' `from` is not a stop itself (e.g. a mover): take the first stop
        ' that comes after it by the same visual-row test Ordered uses.
        Dim fromBox = from.RectangleToScreen(from.ClientRectangle)
        Dim rtl = (_owner.RightToLeft = RightToLeft.Yes)
        For Each f In order
            Dim r = f.RectangleToScreen(f.ClientRectangle)
            ' A stop on a lower row.
            If r.Top - fromBox.Top > RowTolerance Then Return f
            ' A stop on the same row, further along in reading direction.
            If Math.Abs(r.Top - fromBox.Top) <= RowTolerance Then
                ' In right-to-left layouts reading runs leftward, so a smaller Right comes later.
                ' Equal Left or Right values do not count as further along.
                If If(rtl, r.Right < fromBox.Right, r.Left > fromBox.Left) Then Return f
            End If
        Next
        ' A mover placed after every stop ends the chain as well.
        Return Nothing
    End Function

    '================================================================
    '  FirstStop  —  the first stop in visual order
    '================================================================
    Public Function FirstStop() As Control
        _owner.PerformLayout()
        Dim order = Stops()
        Return If(order.Count > 0, order(0), Nothing)
    End Function

    '================================================================
    '  FocusStop  —  focuses a stop and selects its text
    '================================================================
    Public Sub FocusStop(target As Control)
        ' Hidden, disabled or disposed targets are ignored rather than selected.
        If target IsNot Nothing AndAlso Not target.IsDisposed AndAlso target.CanFocus Then
            target.Select()
            ' Selects the text so the user can type over it at once.
            Dim te = TryCast(target, TextEdit)
            If te IsNot Nothing Then te.SelectAll()
        End If
    End Sub

    '================================================================
    '  MoveNext  —  the one move a caller makes (Enter keystroke,
    '               swiped scan, any).  Focuses the next visual-order
    '               stop; when there is none, the chain is finished
    '               and `atEnd` runs (Save typically).
    '================================================================
    Public Sub MoveNext([from] As Control)
        ' After disposal the still-attached handlers end here.
        If _disposed Then Return
        Dim nxt = NextStop([from])
        ' Returns after focusing, so atEnd runs only when there is no further stop.
        If nxt IsNot Nothing Then FocusStop(nxt) : Return
        ' With no atEnd, Enter on the last stop is still consumed but does nothing.
        If _atEnd IsNot Nothing Then _atEnd.Invoke()
    End Sub

    ' Called by PopupEnterFilter for every Enter key-down, before the
    ' control sees the key.  A PopupBaseEdit whose drop-down is still
    ' open at this point is closed by this Enter; it is remembered so
    ' `FieldKeyDown` does not also move on (by then the popup is
    ' already closed).  The mark is cleared on every Enter first, so
    ' it never outlives one keystroke.
    Friend Sub NoteEnterKey(handle As IntPtr)
        _enterPopupFrom = Nothing
        If _disposed Then Return
        Dim field = Control.FromChildHandle(handle) : If field Is Nothing Then Return
        ' Only fields on this chain's own form count.
        If Not ReferenceEquals(field.FindForm(), _owner.FindForm()) Then Return

        Dim popupField = TryCast(field, PopupBaseEdit)
        ' The handle may belong to an inner editor whose parent is the PopupBaseEdit.
        If popupField Is Nothing Then popupField = TryCast(field.Parent, PopupBaseEdit)

        If popupField IsNot Nothing AndAlso popupField.IsPopupOpen Then
            _enterPopupFrom = popupField
        End If
    End Sub

    '==================
    '   CORE
    '==================

    ' Plain Enter on a registered field advances to the next stop,
    ' unless the Enter only closed (or went to) an open drop-down.
    Private Sub FieldKeyDown(sender As Object, e As KeyEventArgs)
        If _disposed Then Return
        ' Modified Enter keys keep their own meaning, and Handled means an earlier handler has
        ' already consumed the key.
        If e.KeyCode <> Keys.Enter OrElse e.Handled OrElse
           e.Alt OrElse e.Control OrElse e.Shift Then Return

        Dim box = TryCast(sender, Control)
        If box Is Nothing Then Return

        ' A PopupBaseEdit whose drop-down was open when Enter fired —
        ' noted by NoteEnterKey or still open — keeps the Enter.
        Dim popupField = TryCast(box, PopupBaseEdit)
        ' Either test is enough. The mark covers popups already closed by this Enter, and
        ' IsPopupOpen covers a popup the filter did not see.
        Dim wasPopupEnter = ReferenceEquals(_enterPopupFrom, box) OrElse (popupField IsNot Nothing AndAlso popupField.IsPopupOpen)
        ' Cleared before returning, so a stale mark cannot swallow a later Enter on another field.
        _enterPopupFrom = Nothing
        ' Left unhandled so the editor still processes the Enter for its drop-down.
        If wasPopupEnter Then Return
        ' SuppressKeyPress also keeps the Enter from reaching the editor as a character.
        e.Handled = True : e.SuppressKeyPress = True
        MoveNext(box)
    End Sub

    ' The owner is gone: dispose the chain.
    Private Sub OwnerDisposed(sender As Object, e As EventArgs)
        Dispose()
    End Sub

    ' Removes the application message filter; the chain no longer reacts.
    Public Sub Dispose() Implements IDisposable.Dispose
        If _disposed Then Return
        ' KeyDown handlers are not removed. This flag makes FieldKeyDown, MoveNext and
        ' NoteEnterKey return at once.
        _disposed = True
        If _popupFilter IsNot Nothing Then Application.RemoveMessageFilter(_popupFilter)
        _popupFilter = Nothing
    End Sub

    ' Watches Enter key-downs at the message-pump level and passes
    ' them to NoteEnterKey.
    Private NotInheritable Class PopupEnterFilter
        Implements IMessageFilter

        Private _chain As SilaEnterChain

        Public Sub New(chain As SilaEnterChain)
            _chain = chain
        End Sub

        ' Always returns False — the filter watches messages but never consumes one.
        Public Function PreFilterMessage(ByRef m As Message) As Boolean _
            Implements IMessageFilter.PreFilterMessage

            ' A local copy is tested and used, so one value is seen throughout the call.
            Dim chain = _chain : If chain Is Nothing Then Return False
            ' Checks for a key-down message carrying Enter. Only the low 16 bits of WParam hold
            ' the key code, and ToInt64 avoids an overflow when reading a 64-bit WParam.
            If m.Msg = &H100 AndAlso CInt(m.WParam.ToInt64() And &HFFFF&) = CInt(Keys.Enter) Then
                ' An error here must not escape into the message pump.
                Try
                    chain.NoteEnterKey(m.HWnd)
                Catch
                End Try
            End If
            ' The Enter must still reach the control, so that FieldKeyDown runs after NoteEnterKey
            ' has marked the popup.
            Return False
        End Function

    End Class

End Class
