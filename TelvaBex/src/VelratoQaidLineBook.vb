''' <summary>
''' Keeps the ordered lines of one header in a BindingList for grid binding: saved lines (IDNumber
''' above 0) followed by an unsaved entry draft. EnsureEntryDraft, PromoteSaved and DiscardDraft
''' keep an entry row available. Reindex numbers only the saved lines, starting at 1. The
''' custom-order flags decide whether a newly saved line is placed by position or by IDNumber. Bulk
''' changes suspend list events and call ResetBindings once, so bound views refresh a single time.
''' </summary>
Friend NotInheritable Class VelratoQaidLineBook
    Private ReadOnly _lines As New System.ComponentModel.BindingList(Of VelratoQaidLineDraft)
    ''' <summary>
    ''' True when any loaded or saved line carries a positive VelratoLineOrder.
    ''' </summary>
    Private _hasCustomOrder As Boolean

    Public ReadOnly Property Lines As System.ComponentModel.BindingList(Of VelratoQaidLineDraft)
        Get
            Return _lines
        End Get
    End Property

    ''' <summary>
    ''' Set by MoveLine when the user reorders lines. Cleared by LoadPersisted and AcceptSavedOrder.
    ''' </summary>
    Friend Property OrderDirty As Boolean

    Public ReadOnly Property PersistedLines As List(Of VelratoQaidLineDraft)
        Get
            Return _lines.Where(Function(line) line IsNot Nothing AndAlso line.IDNumber > 0).ToList()
        End Get
    End Property

    Public ReadOnly Property StartedDrafts As List(Of VelratoQaidLineDraft)
        Get
            Return _lines.Where(Function(line) line IsNot Nothing AndAlso line.IDNumber <= 0 AndAlso line.HasStarted).ToList()
        End Get
    End Property

    Public Function EnsureEntryDraft(defaultCurrencyID As Long, defaultCurrencyName As String) As VelratoQaidLineDraft
        ' Reuses the first unsaved line, so repeated calls don't stack extra entry rows.
        Dim existing = _lines.FirstOrDefault(Function(line) line IsNot Nothing AndAlso line.IDNumber <= 0)
        If existing IsNot Nothing Then Return existing

        Dim created As New VelratoQaidLineDraft With {
            .CurrID = defaultCurrencyID,
            .CurrName = If(defaultCurrencyName, ""),
            .CurrSarf = If(defaultCurrencyID > 0, 1D, 0D),
            .DocumentWait = 1,
            .Del = 0
        }
        created.AcceptPersisted()
        _lines.Add(created)
        Return created
    End Function

    Public Sub PromoteSaved(draft As VelratoQaidLineDraft)
        If draft Is Nothing Then Throw New ArgumentNullException(NameOf(draft))
        If draft.IDNumber <= 0 Then Throw New InvalidOperationException("A line cannot be promoted without a database serial.")
        Dim previousIndex = _lines.IndexOf(draft)
        If previousIndex >= 0 Then _lines.RemoveAt(previousIndex)
        Dim insertIndex = 0
        ' With a custom or user-changed order, the line keeps its previous slot (clamped to the
        ' list end). If it wasn't in the list, it goes after the leading run of saved lines.
        ' Otherwise it goes before the first saved line with a larger IDNumber, or before the
        ' first unsaved line. Example: saved IDs 3 and 8 plus an entry draft, promoting 5 with no
        ' custom order, gives 3, 5, 8, draft.
        If _hasCustomOrder OrElse OrderDirty Then
            insertIndex = If(previousIndex < 0, _lines.TakeWhile(Function(line) line.IDNumber > 0).Count(), Math.Min(previousIndex, _lines.Count))
        Else
            While insertIndex < _lines.Count AndAlso _lines(insertIndex).IDNumber > 0 AndAlso _lines(insertIndex).IDNumber < draft.IDNumber
                insertIndex += 1
            End While
        End If
        _lines.Insert(insertIndex, draft)
        draft.AcceptPersisted()
        ' If no unsaved line remains, a new entry row is added in the saved line's currency.
        EnsureEntryDraft(draft.CurrID, draft.CurrName)
        Reindex()
    End Sub

    Public Sub LoadPersisted(lines As IEnumerable(Of VelratoQaidLineDraft), defaultCurrencyID As Long, defaultCurrencyName As String, Optional includeEntryDraft As Boolean = True)
        ' Events are off so clearing and refilling doesn't raise a change per item. The Finally
        ' turns them back on and resets bindings even if an item throws.
        _lines.RaiseListChangedEvents = False
        Try
            _lines.Clear()
            _hasCustomOrder = False
            OrderDirty = False
            If lines IsNot Nothing Then
                ' Lines with a positive VelratoLineOrder come first, in that order, then the
                ' unordered lines, with ties broken by IDNumber. Null and unsaved items are
                ' dropped. Example: IDs 10, 11, 12 with orders 2, 0, 1 load as 12, 10, 11.
                For Each draft In lines.
                    Where(Function(item) item IsNot Nothing AndAlso item.IDNumber > 0).
                    OrderBy(Function(item) If(item.VelratoLineOrder <= 0, 1, 0)).
                    ThenBy(Function(item) item.VelratoLineOrder).
                    ThenBy(Function(item) item.IDNumber)
                    draft.AcceptPersisted()
                    _lines.Add(draft)
                    If draft.VelratoLineOrder > 0 Then _hasCustomOrder = True
                Next
            End If
            If includeEntryDraft Then EnsureEntryDraft(defaultCurrencyID, defaultCurrencyName)
            Reindex()
        Finally
            _lines.RaiseListChangedEvents = True
            _lines.ResetBindings()
        End Try
    End Sub

    Friend Sub AcceptSavedOrder()
        ' Called after the order is saved. It recomputes the custom-order flag from the saved
        ' lines.
        _hasCustomOrder = PersistedLines.Any(Function(line) line.VelratoLineOrder > 0)
        OrderDirty = False
    End Sub

    Friend Function MoveLine(line As VelratoQaidLineDraft, direction As Integer) As Boolean
        If line Is Nothing OrElse line.IDNumber <= 0 OrElse (direction <> -1 AndAlso direction <> 1) Then Return False
        Dim index = _lines.IndexOf(line)
        Dim targetIndex = index + direction
        ' A line can only swap with an adjacent saved line, so it never passes the entry draft or
        ' leaves the list bounds.
        If index < 0 OrElse targetIndex < 0 OrElse targetIndex >= _lines.Count OrElse _lines(targetIndex).IDNumber <= 0 Then Return False
        _lines.RaiseListChangedEvents = False
        Try
            _lines.RemoveAt(index)
            _lines.Insert(targetIndex, line)
            OrderDirty = True
            Reindex()
        Finally
            _lines.RaiseListChangedEvents = True
            _lines.ResetBindings()
        End Try
        Return True
    End Function

    Public Function FindByClientKey(clientKey As Guid) As VelratoQaidLineDraft
        Return _lines.FirstOrDefault(Function(line) line IsNot Nothing AndAlso line.ClientKey = clientKey)
    End Function

    ''' <summary>The unsaved entry line, or Nothing when there is none.</summary>
    Public ReadOnly Property NewEntryDraft As VelratoQaidLineDraft
        Get
            Return _lines.FirstOrDefault(Function(line) line IsNot Nothing AndAlso line.IDNumber <= 0)
        End Get
    End Property

    Public Function FindByIDNumber(idNumber As Long) As VelratoQaidLineDraft
        If idNumber <= 0 Then Return Nothing
        Return _lines.FirstOrDefault(Function(line) line IsNot Nothing AndAlso line.IDNumber = idNumber)
    End Function

    Public Sub RemoveEmptyDraft(draft As VelratoQaidLineDraft)
        ' Only an unsaved line that has not been started is removed. A started draft stays.
        If draft IsNot Nothing AndAlso draft.IDNumber <= 0 AndAlso Not draft.HasStarted Then _lines.Remove(draft)
    End Sub

    Public Function DiscardDraft(draft As VelratoQaidLineDraft, defaultCurrencyID As Long, defaultCurrencyName As String) As VelratoQaidLineDraft
        ' Removes any unsaved draft, started or not, then returns the existing or a new entry row.
        If draft IsNot Nothing AndAlso draft.IDNumber <= 0 Then _lines.Remove(draft)
        Return EnsureEntryDraft(defaultCurrencyID, defaultCurrencyName)
    End Function

    Public Sub Reindex()
        Dim gridIndex = 1
        ' Unsaved lines keep whatever GridIndex they already had.
        For Each draft In PersistedLines
            draft.GridIndex = gridIndex
            gridIndex += 1
        Next
    End Sub
End Class
