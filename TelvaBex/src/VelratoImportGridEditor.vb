Imports System.Globalization

''' <summary>مرجع خلية في شبكة الاستيراد: فهرس السطر واسم الحقل</summary>
Public Structure VelratoImportCellRef
    Public RowIndex As Integer
    Public FieldName As String
    Public Sub New(rowIndex As Integer, fieldName As String)
        Me.RowIndex = rowIndex
        Me.FieldName = fieldName
    End Sub
End Structure

''' <summary>تغيير خلية واحدة: قيمة الحقل قبل التعديل وبعده (تُستعمل للتراجع/الإعادة)</summary>
Public NotInheritable Class VelratoImportCellChange
    Public Property ClientKey As Guid
    Public Property FieldName As String = ""
    Public Property OldText As String = ""
    Public Property NewText As String = ""
End Class

''' <summary>لقطة سطر: موضع الفهرس + مرجع السطر (لاستعادة الحذف/الإضافة)</summary>
Public NotInheritable Class VelratoImportRowSnapshot
    Public Property Index As Integer
    Public Property Row As SilaImportRow
End Class

''' <summary>عملية تحرير واحدة (تُسجَّل دفعةً في التراجع/الإعادة)</summary>
Public NotInheritable Class VelratoImportEditOperation
    Public Property Kind As SilaImportEditKind
    Public ReadOnly Property CellChanges As New List(Of VelratoImportCellChange)
    Public ReadOnly Property AddedRows As New List(Of VelratoImportRowSnapshot)
    Public ReadOnly Property RemovedRows As New List(Of VelratoImportRowSnapshot)
    ''' <summary>أعمدة اللصق التي تجاوزت آخر أعمدة الشبكة وأُهمِلت</summary>
    Public Property IgnoredColumns As Integer
    ''' <summary>رسالة الحالة القابلة للعرض</summary>
    Public Property Message As String = ""
    ''' <summary>أدنى فهرس سطر منطقة التأثر عبر خلايا العملية</summary>
    Public Property FirstRowIndex As Integer = -1
    ''' <summary>أعلى فهرس سطر منطقة التأثر عبر خلايا العملية</summary>
    Public Property LastRowIndex As Integer = -1
    ''' <summary>أدنى فهرس عمود منطقة التأثر داخل ترتيب الأعمدة</summary>
    Public Property FirstFieldIndex As Integer = -1
    ''' <summary>أعلى فهرس عمود منطقة التأثر داخل ترتيب الأعمدة</summary>
    Public Property LastFieldIndex As Integer = -1
    ''' <summary>صحيحة إن لم تغيّر العملية شيئاً أصلاً</summary>
    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return CellChanges.Count = 0 AndAlso AddedRows.Count = 0 AndAlso RemovedRows.Count = 0
        End Get
    End Property
    ''' <summary>مفاتيح الأسطر التي تأثرت خلاياها أو أُضيفت بهذه العملية</summary>
    Public Function AffectedKeys() As IEnumerable(Of Guid)
        ' Removed rows are not included. The set yields each key once, even when several cells
        ' of one row changed.
        Dim seen As New HashSet(Of Guid)
        For Each c In CellChanges
            seen.Add(c.ClientKey)
        Next
        For Each a In AddedRows
            seen.Add(a.Row.ClientKey)
        Next
        Return seen
    End Function
End Class

''' <summary>
''' محرّر شبكة الاستيراد: يضبط تحرير الخلايا المتعددة (لصق، تعبئة، مسح، إضافة/حذف الأسطر)
''' ويديره تراجع/إعادة صريحان عبر كلاسات <see cref="VelratoImportEditOperation"/>.
''' لا يلمس واجهة الشبكة أو النافذة ولا يتصل بقاعدة البيانات.
''' </summary>
Public NotInheritable Class VelratoImportGridEditor
    Public Const HistoryLimit As Integer = 50
    Private ReadOnly _book As SilaImportRowBook
    Private ReadOnly _fields As List(Of String)
    Private ReadOnly _undo As New List(Of VelratoImportEditOperation)
    Private ReadOnly _redo As New List(Of VelratoImportEditOperation)

    ''' <param name="book">كتاب أسطر الاستيراد</param>
    ''' <param name="fieldOrder">ترتيب الأعمدة المعروضة</param>
    Public Sub New(book As SilaImportRowBook, fieldOrder As IEnumerable(Of String))
        If book Is Nothing Then Throw New ArgumentNullException(NameOf(book))
        _book = book
        ' The sequence is copied, so later changes to the caller's sequence do not affect the
        ' grid. Nothing gives an empty grid, on which Paste does nothing.
        _fields = New List(Of String)(If(fieldOrder, Enumerable.Empty(Of String)()))
    End Sub

    ''' <summary>ترتيب الأعمدة المستعمل في اللصق (للعرض ووصل الفهارس)</summary>
    Public ReadOnly Property Fields As IList(Of String)
        Get
            ' A read-only wrapper; SetFieldOrder is the only way to change the order.
            Return _fields.AsReadOnly()
        End Get
    End Property

    Public ReadOnly Property CanUndo As Boolean
        Get
            Return _undo.Count > 0
        End Get
    End Property

    Public ReadOnly Property CanRedo As Boolean
        Get
            Return _redo.Count > 0
        End Get
    End Property

    ''' <summary>يمسح سجل التراجع/الإعادة</summary>
    Public Sub ClearHistory()
        _undo.Clear()
        _redo.Clear()
    End Sub

    ''' <summary>يستبدل ترتيب الأعمدة</summary>
    Public Sub SetFieldOrder(fieldOrder As IEnumerable(Of String))
        _fields.Clear()
        If fieldOrder IsNot Nothing Then _fields.AddRange(fieldOrder)
    End Sub

    ''' <summary>فهرس عمود الحقل داخل ترتيب الشبكة (-1 إن لم يوجد)</summary>
    Public Function FieldIndex(fieldName As String) As Integer
        For i As Integer = 0 To _fields.Count - 1
            ' The match is case-insensitive, like Distinct and FillDown.
            If String.Equals(_fields(i), fieldName, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' يلصق كتلة خلايا بدءاً من السطر والعمود المرجعيين. تُهمل الأعمدة التي تتجاوز آخر أعمدة الشبكة
    ''' ويُضاف سطر جديد عند تجاوز آخر الأسطر.
    ''' </summary>
    Public Function PasteAt(cells As IList(Of String()), anchorRowIndex As Integer, anchorField As String) As VelratoImportEditOperation
        Dim op As New VelratoImportEditOperation() With {.Kind = SilaImportEditKind.Paste}
        If cells Is Nothing OrElse cells.Count = 0 OrElse _fields.Count = 0 Then Return op
        Dim anchorCol = FieldIndex(anchorField)
        ' An anchor field that is not in the grid order falls back to the first column.
        If anchorCol < 0 Then anchorCol = 0
        ' Clamps the anchor to 0..Count, so an anchor past the end pastes right after the last
        ' row.
        Dim firstRow = Math.Max(0, Math.Min(anchorRowIndex, _book.Count))
        Dim requestedCols As Integer = 0
        For Each cellsRow In cells
            requestedCols = Math.Max(requestedCols, If(cellsRow Is Nothing, 0, cellsRow.Length))
        Next
        ' Only the columns from the anchor to the last grid column are filled. For example,
        ' with 5 fields, anchor column 3 and a block 4 wide, 2 columns are pasted and 2 are
        ' ignored.
        Dim allowedCols = Math.Min(requestedCols, _fields.Count - anchorCol)
        op.IgnoredColumns = Math.Max(0, requestedCols - allowedCols)
        ' Max(allowedCols, 1) keeps LastFieldIndex at or after FirstFieldIndex even when every
        ' pasted row is Nothing or empty.
        op.FirstRowIndex = firstRow : op.FirstFieldIndex = anchorCol : op.LastFieldIndex = anchorCol + Math.Max(allowedCols, 1) - 1
        For r As Integer = 0 To cells.Count - 1
            Dim targetRowIndex = firstRow + r
            Dim targetRow As SilaImportRow
            If targetRowIndex < _book.Count Then
                targetRow = _book(targetRowIndex)
            Else
                targetRow = New SilaImportRow()
                ' targetRowIndex always equals Count here, because the first row is at most
                ' Count and rows are added one by one. The new row is therefore appended.
                _book.InsertAt(targetRowIndex, targetRow)
                op.AddedRows.Add(New VelratoImportRowSnapshot() With {.Index = targetRowIndex, .Row = targetRow})
            End If
            Dim cellsRow = cells(r)
            For c As Integer = 0 To allowedCols - 1
                ' A short or Nothing row in the block writes an empty string into the
                ' remaining columns, which clears them.
                Dim newText As String = If(cellsRow IsNot Nothing AndAlso c < cellsRow.Length, cellsRow(c), "")
                ApplyChange(op, targetRow, _fields(anchorCol + c), newText)
            Next
            op.LastRowIndex = targetRowIndex
        Next
        op.Message = "تم لصق " & cells.Count.ToString(CultureInfo.InvariantCulture) & " سطر × " & allowedCols.ToString(CultureInfo.InvariantCulture) & " عمود فوق الخلايا" & If(op.AddedRows.Count > 0, " وأُضيف " & op.AddedRows.Count.ToString(CultureInfo.InvariantCulture) & " سطر", "") & If(op.IgnoredColumns > 0, "؛ تم تجاهل " & op.IgnoredColumns.ToString(CultureInfo.InvariantCulture) & " عمود خارج الشبكة", "")
        Return Commit(op)
    End Function

    ''' <summary>يملأ كل الخلايا المحددة بالنص نفسه</summary>
    Public Function FillSelection(selection As IList(Of VelratoImportCellRef), value As String) As VelratoImportEditOperation
        Dim op As New VelratoImportEditOperation() With {.Kind = SilaImportEditKind.Fill}
        For Each ref In Distinct(selection)
            ApplyChange(op, _book(ref.RowIndex), ref.FieldName, value)
        Next
        op.Message = "تمت تعبئة " & op.CellChanges.Count.ToString(CultureInfo.InvariantCulture) & " خلية"
        Return Commit(op)
    End Function

    ''' <summary>
    ''' يملأ الخلايا المحددة للأسفل: بخلية واحدة تُعبّأ من الخلية التي فوقها، وبعدة خلايا يُملأ
    ''' كل عمود (الخلايا المحددة في ذلك العمود) بقيمة أول خلية محددة فيه.
    ''' </summary>
    Public Function FillDown(selection As IList(Of VelratoImportCellRef)) As VelratoImportEditOperation
        Dim op As New VelratoImportEditOperation() With {.Kind = SilaImportEditKind.Fill}
        Dim refs = Distinct(selection)
        ' A single cell is filled from the row above it. In row 0 nothing is changed.
        If refs.Count = 1 Then
            Dim r = refs(0)
            If r.RowIndex > 0 Then ApplyChange(op, _book(r.RowIndex), r.FieldName, _book(r.RowIndex - 1).GetText(r.FieldName))
        Else
            ' Columns are grouped case-insensitively. The topmost selected cell is the source
            ' and is not changed. A column with only one selected cell gets no change.
            For Each grp In refs.GroupBy(Function(x) x.FieldName, StringComparer.OrdinalIgnoreCase)
                Dim orderedRows = grp.OrderBy(Function(x) x.RowIndex).ToList()
                Dim value = _book(orderedRows(0).RowIndex).GetText(grp.Key)
                For k As Integer = 1 To orderedRows.Count - 1
                    ApplyChange(op, _book(orderedRows(k).RowIndex), grp.Key, value)
                Next
            Next
        End If
        op.Message = "تمت التعبئة للأسفل في " & op.CellChanges.Count.ToString(CultureInfo.InvariantCulture) & " خلية"
        Return Commit(op)
    End Function

    ''' <summary>يمسح الخلايا المحددة</summary>
    Public Function ClearCells(selection As IList(Of VelratoImportCellRef)) As VelratoImportEditOperation
        Dim op As New VelratoImportEditOperation() With {.Kind = SilaImportEditKind.Clear}
        For Each ref In Distinct(selection)
            ApplyChange(op, _book(ref.RowIndex), ref.FieldName, "")
        Next
        op.Message = "تم مسح " & op.CellChanges.Count.ToString(CultureInfo.InvariantCulture) & " خلية"
        Return Commit(op)
    End Function

    ''' <summary>يُسجِّل تعديل خلية واحدة داخل الشبكة كعملية تراجع/إعادة</summary>
    Public Function RecordEdit(row As SilaImportRow, fieldName As String, newText As String) As VelratoImportEditOperation
        Dim op As New VelratoImportEditOperation() With {.Kind = SilaImportEditKind.Edit}
        ' A Nothing row yields an empty operation, which Commit does not record.
        If row IsNot Nothing Then ApplyChange(op, row, fieldName, newText)
        Return Commit(op)
    End Function

    ''' <summary>
    ''' يضيف أسطراً في آخر الكتاب.
    ''' </summary>
    Public Function AddRows(rows As IList(Of SilaImportRow)) As VelratoImportEditOperation
        Dim op As New VelratoImportEditOperation() With {.Kind = SilaImportEditKind.AddRows}
        If rows Is Nothing OrElse rows.Count = 0 Then Return op
        Dim at = _book.Count
        _book.AddRange(rows)
        ' The recorded indexes at + i assume AddRange appends the rows in the given order.
        For i As Integer = 0 To rows.Count - 1
            op.AddedRows.Add(New VelratoImportRowSnapshot() With {.Index = at + i, .Row = rows(i)})
        Next
        op.FirstRowIndex = at : op.LastRowIndex = at + rows.Count - 1
        op.Message = "أُضيف " & rows.Count.ToString(CultureInfo.InvariantCulture) & " سطر"
        Return Commit(op)
    End Function

    ''' <summary>
    ''' يحذف الأسطر التي مفاتيحها ضمن <paramref name="keys"/> مع حفظ مواضعها للتراجع.
    ''' </summary>
    Public Function RemoveRows(keys As IEnumerable(Of Guid)) As VelratoImportEditOperation
        Dim op As New VelratoImportEditOperation() With {.Kind = SilaImportEditKind.RemoveRows}
        Dim wanted = New HashSet(Of Guid)(If(keys, Enumerable.Empty(Of Guid)()))
        ' Snapshots are taken before removing, in ascending index order, which is the order
        ' Revert relies on. Keys that are not in the book are ignored.
        For i As Integer = 0 To _book.Count - 1
            If wanted.Contains(_book(i).ClientKey) Then op.RemovedRows.Add(New VelratoImportRowSnapshot() With {.Index = i, .Row = _book(i)})
        Next
        ' No matching row means no removal and nothing is recorded.
        If op.RemovedRows.Count = 0 Then Return op
        _book.RemoveByKeys(wanted)
        op.Message = "تم حذف " & op.RemovedRows.Count.ToString(CultureInfo.InvariantCulture) & " سطر"
        Return Commit(op)
    End Function

    ''' <summary>يتراجع عن آخر عملية ويُرجعها (أو <c>Nothing</c> إن لم توجد)</summary>
    Public Function Undo() As VelratoImportEditOperation
        If _undo.Count = 0 Then Return Nothing
        ' The operation moves between the two lists, so Undo followed by Redo reapplies the
        ' same object.
        Dim op = _undo(_undo.Count - 1) : _undo.RemoveAt(_undo.Count - 1)
        Revert(op) : _redo.Add(op) : Return op
    End Function

    ''' <summary>يُعيد آخر عملية تم التراجع عنها (أو <c>Nothing</c>)</summary>
    Public Function Redo() As VelratoImportEditOperation
        If _redo.Count = 0 Then Return Nothing
        Dim op = _redo(_redo.Count - 1) : _redo.RemoveAt(_redo.Count - 1)
        Reapply(op) : _undo.Add(op) : Return op
    End Function

    ''' <summary>يُسجَّل تغيير خلية فقط إن تغيّر النص فعلاً</summary>
    Private Sub ApplyChange(op As VelratoImportEditOperation, row As SilaImportRow, fieldName As String, newText As String)
        ' Fields missing from the grid order are silently skipped and leave no change.
        If row Is Nothing OrElse FieldIndex(fieldName) < 0 Then Return
        Dim oldText = row.GetText(fieldName)
        row.SetText(fieldName, newText)
        ' Records the text read back after SetText, so NewText holds whatever the row stores.
        ' Input that the row turns back into the old text records no change.
        Dim cleaned = row.GetText(fieldName)
        If cleaned <> oldText Then op.CellChanges.Add(New VelratoImportCellChange() With {.ClientKey = row.ClientKey, .FieldName = fieldName, .OldText = oldText, .NewText = cleaned})
    End Sub

    ''' <summary>يسجِّل العملية في التراجع ويمسح الإعادة (ويقطع السجل عند الحد)</summary>
    Private Function Commit(op As VelratoImportEditOperation) As VelratoImportEditOperation
        ' An operation with no effect is not recorded, and the redo list is left as it is.
        If op.IsEmpty Then Return op
        ' Any new edit discards the redo list.
        _undo.Add(op) : _redo.Clear()
        ' The oldest operation is dropped once there are more than HistoryLimit operations.
        ' The 51st commit removes the first one.
        If _undo.Count > HistoryLimit Then _undo.RemoveAt(0)
        Return op
    End Function

    ''' <summary>يعكس تطبيق العملية (للتراجع)</summary>
    Private Sub Revert(op As VelratoImportEditOperation)
        ' Walks the cell changes backwards, so the earliest OldText is written last if one
        ' cell was recorded more than once.
        For i As Integer = op.CellChanges.Count - 1 To 0 Step -1
            Dim ch = op.CellChanges(i) : Dim r = _book.FindByKey(ch.ClientKey)
            If r IsNot Nothing Then r.SetText(ch.FieldName, ch.OldText)
        Next
        If op.AddedRows.Count > 0 Then _book.RemoveByKeys(op.AddedRows.Select(Function(s) s.Row.ClientKey))
        ' Restores removed rows in ascending order of their original indexes, so each insert
        ' puts a row back exactly where it was. For example, rows removed from indexes 2 and 5
        ' go back at 2 first, which shifts the later rows so that index 5 is correct again.
        For Each s In op.RemovedRows.OrderBy(Function(x) x.Index)
            _book.InsertAt(s.Index, s.Row)
        Next
    End Sub

    ''' <summary>يعيد تطبيق العملية (للإعادة)</summary>
    Private Sub Reapply(op As VelratoImportEditOperation)
        ' Order is the reverse of Revert. Rows are removed, then added rows are reinserted at
        ' their recorded indexes, and only then are cell texts written, because FindByKey must
        ' be able to find the added rows.
        If op.RemovedRows.Count > 0 Then _book.RemoveByKeys(op.RemovedRows.Select(Function(s) s.Row.ClientKey))
        For Each s In op.AddedRows.OrderBy(Function(x) x.Index)
            _book.InsertAt(s.Index, s.Row)
        Next
        For Each ch In op.CellChanges
            Dim r = _book.FindByKey(ch.ClientKey)
            If r IsNot Nothing Then r.SetText(ch.FieldName, ch.NewText)
        Next
    End Sub

    ''' <summary>يُزيل الخلايا المكررة والخلايا خارج الشبكة من القائمة</summary>
    Private Function Distinct(selection As IList(Of VelratoImportCellRef)) As List(Of VelratoImportCellRef)
        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim result As New List(Of VelratoImportCellRef)
        If selection Is Nothing Then Return result
        For Each r In selection
            ' Rows outside 0..Count-1 and fields not in the grid order are dropped. Callers
            ' can therefore index _book directly.
            If r.RowIndex < 0 OrElse r.RowIndex >= _book.Count OrElse FieldIndex(r.FieldName) < 0 Then Continue For
            ' The key is row index plus field name, compared case-insensitively. The first
            ' occurrence is kept and the selection order is preserved.
            If seen.Add(r.RowIndex.ToString(CultureInfo.InvariantCulture) & "|" & r.FieldName) Then result.Add(r)
        Next
        Return result
    End Function
End Class
