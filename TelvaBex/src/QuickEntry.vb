' Adds keyboard and popup behaviour to DevExpress grids and item lookup editors, and supplies
' Arabic text matching that ignores digit form, diacritics and letter variants. The grid helpers
' hook ShownEditor, the popup Closed event and ProcessGridKey. UI work is posted with BeginInvoke
' so it runs after the grid finishes its own handling. The lookup helpers expect a DataTable
' source with DisplayName, ItemID and SearchText columns. Search terms are folded by
' MedicalServiceSearchText, so SearchText must already be stored in folded form, for example
' through Build. Handlers are added and never removed, so attaching twice to the same control runs
' both copies.
Imports System.Globalization
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>الفتح التلقائي لنوافذ الاختيار والانتقال بـ Enter (معيار موحّد لكل شاشات الإدخال).</summary>
Public NotInheritable Class VelratoQuickEntry
    Private Sub New()
    End Sub

    ''' <summary>
    ''' فتح منتقي أعمدة Lookup تلقائيًا عند ظهور المحرر في الأعمدة المحددة،
    ''' وبعد الاختيار ينتقل التركيز إلى العمود التالي.
    ''' </summary>
    Public Shared Sub AttachAutoPopup(view As GridView, ParamArray columns As GridColumn())
        ' With no columns given nothing is hooked; the same columns array is captured by both the
        ' ShownEditor and Closed handlers.
        If view Is Nothing OrElse columns Is Nothing OrElse columns.Length = 0 Then Return
        AddHandler view.ShownEditor, Sub()
                                         If view.FocusedColumn Is Nothing OrElse Not columns.Contains(view.FocusedColumn) Then Return
                                         Dim editor = TryCast(view.ActiveEditor, PopupBaseEdit)
                                         If editor Is Nothing OrElse editor.IsPopupOpen Then Return

                                         Dim grid = CType(view.GridControl, Control)
                                         If grid Is Nothing OrElse Not grid.IsHandleCreated Then Return

                                         ' The popup is opened through the grid's message queue so
                                         ' the editor finishes showing first, and the checks are
                                         ' repeated because the editor may have closed or been
                                         ' disposed in between.
                                         grid.BeginInvoke(New Action(Sub()
                                                                        If editor.IsDisposed OrElse editor.IsPopupOpen Then Return
                                                                        editor.ShowPopup()
                                                                    End Sub))
                                     End Sub

        For Each column In columns
            Dim repository = TryCast(column?.ColumnEdit, RepositoryItemPopupBase)
            If repository Is Nothing Then Continue For
            AddHandler repository.Closed, Sub(sender As Object, e As ClosedEventArgs)
                                              ' Only a normal close, meaning a value was chosen,
                                              ' moves focus on; a cancelled popup leaves focus in
                                              ' the same cell.
                                              If e.CloseMode <> PopupCloseMode.Normal OrElse
                                                 view.FocusedColumn Is Nothing OrElse Not columns.Contains(view.FocusedColumn) Then Return

                                              Dim grid = CType(view.GridControl, Control)
                                              If grid Is Nothing OrElse Not grid.IsHandleCreated Then Return

                                              grid.BeginInvoke(New Action(Sub()
                                                                             Dim current = view.FocusedColumn
                                                                             If current Is Nothing Then Return
                                                                             ' Posting writes the chosen value to the row before
                                                                             ' focus leaves the cell.
                                                                             view.PostEditor()
                                                                             ' The next column is taken in visible order, e.g.
                                                                             ' from visible index 2 to 3; on the last visible
                                                                             ' column nothing comes back and focus stays put.
                                                                             Dim nextColumn = view.GetVisibleColumn(current.VisibleIndex + 1)
                                                                             If nextColumn Is Nothing Then Return
                                                                             view.FocusedColumn = nextColumn
                                                                             ' Showing the editor raises ShownEditor again, so if
                                                                             ' the next column is also listed its popup opens at
                                                                             ' once, chaining picks across columns.
                                                                             view.ShowEditor()
                                                                         End Sub))
                                          End Sub
        Next
    End Sub

    ''' <summary>
    ''' المعيار الموحّد: لمّا يضغط المستخدم Enter على خلية (عمود) فارغة، تُفتح نافذة اختيار (بحث عن صنف).
    ''' أمّا لو الخلية فيها قيمة فيبقى السلوك الافتراضي للشبكة.
    ''' </summary>
    Public Shared Sub AttachEmptyEnterOpensSearch(grid As GridControl, view As GridView, column As GridColumn, opener As Action)
        If grid Is Nothing OrElse view Is Nothing OrElse column Is Nothing OrElse opener Is Nothing Then Return
        AddHandler grid.ProcessGridKey, Sub(sender As Object, e As KeyEventArgs)
                                            ' Keys already handled by an earlier ProcessGridKey
                                            ' handler are left alone, and negative row handles,
                                            ' such as group rows or the new-item row, are skipped.
                                            If e Is Nothing OrElse e.KeyCode <> Keys.Enter OrElse e.Handled OrElse e.SuppressKeyPress Then Return
                                            If view.FocusedColumn IsNot column OrElse view.FocusedRowHandle < 0 Then Return

                                            ' While the cell is being edited, its live text is
                                            ' checked; otherwise the stored DataRow value is used,
                                            ' which is empty when the view has no DataRow behind
                                            ' it.
                                            Dim textEdit = TryCast(view.ActiveEditor, TextEdit)
                                            Dim typed As String
                                            If textEdit IsNot Nothing Then
                                                typed = If(textEdit.Text, String.Empty)
                                            Else
                                                Dim row = view.GetFocusedDataRow()
                                                typed = If(row IsNot Nothing AndAlso row.Table.Columns.Contains(column.FieldName),
                                                           Convert.ToString(row(column.FieldName), CultureInfo.CurrentCulture), String.Empty)
                                            End If

                                            ' Whitespace counts as empty, so "  " opens the search
                                            ' while "12" leaves Enter to the grid.
                                            If typed.Trim.Length > 0 Then Return

                                            ' Marking the key handled stops the grid from moving
                                            ' focus as well as opening the search.
                                            e.Handled = True
                                            e.SuppressKeyPress = True
                                            opener()
                                        End Sub
    End Sub

    ''' <summary>Enter على آخر عمود قابل للتعديل يعود إلى بداية سطر الإدخال بدلاً من إضافة سطر جديد.</summary>
    Public Shared Sub AttachLastColumnEnterReturnsToEntry(grid As GridControl, view As GridView, returnToEntry As Action)
        If grid Is Nothing OrElse view Is Nothing OrElse returnToEntry Is Nothing Then Return
        AddHandler grid.ProcessGridKey, Sub(sender As Object, e As KeyEventArgs)
                                            If e Is Nothing OrElse e.KeyCode <> Keys.Enter OrElse e.Handled OrElse e.SuppressKeyPress Then Return
                                            If view.FocusedRowHandle < 0 OrElse view.FocusedColumn Is Nothing Then Return
                                            ' The loop keeps overwriting, so it ends on the
                                            ' rightmost editable column; e.g. with visible A and B
                                            ' editable and C read-only, B is chosen.
                                            Dim lastEditing As GridColumn = Nothing
                                            For Each column As GridColumn In view.VisibleColumns
                                                If column.OptionsColumn.AllowEdit AndAlso Not column.OptionsColumn.ReadOnly Then lastEditing = column
                                            Next
                                            If lastEditing Is Nothing OrElse Not Object.ReferenceEquals(view.FocusedColumn, lastEditing) Then Return
                                            ' The cell is closed and the row saved before control
                                            ' returns to the entry line, so the entered line is
                                            ' kept.
                                            view.CloseEditor()
                                            view.UpdateCurrentRow()
                                            e.Handled = True
                                            e.SuppressKeyPress = True
                                            returnToEntry()
                                        End Sub
    End Sub

    ''' <summary>يطبّق مظهر البحث الذكي القياسي على حقل صنف: زر فتح القائمة، وتصفية بكل كلمات نص البحث.</summary>
    Public Shared Sub ConfigureSuggestLookup(lookup As LookUpEdit, prompt As String, ParamArray columns As LookUpColumnInfo())
        If lookup Is Nothing Then Return

        ' The buttons are replaced by a single drop-down button.
        lookup.Properties.Buttons.Clear()
        lookup.Properties.Buttons.AddRange(New EditorButton() {
            New EditorButton(ButtonPredefines.Combo)
        })
        lookup.Properties.NullText = ""
        lookup.Properties.NullValuePrompt = If(prompt, String.Empty)
        lookup.Properties.NullValuePromptShowForEmptyValue = True
        ' Source rows must expose DisplayName and ItemID, and FirstSuggestValue reads the value
        ' column by this name.
        lookup.Properties.DisplayMember = "DisplayName"
        lookup.Properties.ValueMember = "ItemID"
        lookup.Properties.TextEditStyle = TextEditStyles.Standard
        lookup.Properties.SearchMode = SearchMode.AutoFilter
        lookup.Properties.DropDownRows = 12
        lookup.Properties.ShowFooter = False
        lookup.Properties.PopupWidth = 620
        lookup.Properties.Columns.Clear()
        If columns IsNot Nothing AndAlso columns.Length > 0 Then lookup.Properties.Columns.AddRange(columns)

        ' A non-blank search replaces the editor's own filter with the all-terms criteria; a blank
        ' search keeps the default behaviour.
        AddHandler lookup.PopupFilter, Sub(sender As Object, e As PopupFilterEventArgs)
                                            If e IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(e.SearchText) Then
                                                e.SuppressSearchCriteria = True
                                                e.Criteria = PopupCriteria(e.SearchText)
                                            End If
                                        End Sub
    End Sub

    Public Shared Function PopupCriteria(search As String) As CriteriaOperator
        ' Example: "Blood  TEST" folds to the terms "blood" and "test", giving
        ' Contains(SearchText,'blood') And Contains(SearchText,'test'); a search with no terms
        ' gives Nothing, meaning no filter.
        Dim terms = MedicalServiceSearchText.Terms(search)
        If terms.Count = 0 Then Return Nothing
        Return CriteriaOperator.And(terms.Select(Function(term) CType(New FunctionOperator(FunctionOperatorType.Contains, New OperandProperty("SearchText"), New OperandValue(term)), CriteriaOperator)).ToArray)
    End Function

    ''' <summary>يوحّد سلوك Enter على حقل بحث صنف ضمن شاشات الفاتورة.</summary>
    Public Shared Sub AttachEnter(lookup As LookUpEdit, onPick As Action, onEmpty As Action, onWindow As Action)
        If lookup Is Nothing Then Return
        AddHandler lookup.KeyDown, Sub(sender As Object, e As KeyEventArgs) HandleSuggestEnter(lookup, e, onPick, onEmpty, onWindow)
    End Sub

    Public Shared Sub HandleSuggestEnter(lookup As LookUpEdit, e As KeyEventArgs, onPick As Action, onEmpty As Action, onWindow As Action)
        ' While the popup is open, Enter is left to the popup so it can select its row.
        If lookup Is Nothing OrElse e Is Nothing OrElse e.KeyCode <> Keys.Enter OrElse lookup.IsPopupOpen Then Return
        e.Handled = True
        e.SuppressKeyPress = True

        ' Ctrl+Enter always goes to onWindow, even when a value is already chosen.
        If e.Control Then
            onWindow?.Invoke()
            Return
        End If

        ' A value already chosen wins over whatever text is shown.
        Dim current = lookup.EditValue
        If current IsNot Nothing AndAlso Not Convert.IsDBNull(current) Then
            onPick?.Invoke()
            Return
        End If

        Dim text = If(lookup.Text, String.Empty).Trim
        If text.Length = 0 Then
            onEmpty?.Invoke()
            Return
        End If

        ' Otherwise the first source row, in table order, whose SearchText contains every typed
        ' term becomes the value; with no match, onEmpty runs.
        Dim value = FirstSuggestValue(lookup, text)
        If value IsNot Nothing AndAlso Not Convert.IsDBNull(value) Then
            lookup.EditValue = value
            onPick?.Invoke()
        Else
            onEmpty?.Invoke()
        End If
    End Sub

    Private Shared Function FirstSuggestValue(lookup As LookUpEdit, text As String) As Object
        Dim source = TryCast(lookup.Properties.DataSource, DataTable)
        ' Without a DataTable source or its value column, Nothing comes back and
        ' HandleSuggestEnter falls to onEmpty.
        If source Is Nothing OrElse String.IsNullOrWhiteSpace(lookup.Properties.ValueMember) OrElse Not source.Columns.Contains(lookup.Properties.ValueMember) Then Return Nothing

        ' Without a SearchText column, every row is compared against an empty string, so nothing
        ' matches unless the text folds to no terms.
        Dim hasSearchText = source.Columns.Contains("SearchText")
        For Each row As DataRow In source.Rows
            Dim searchText = If(hasSearchText, Convert.ToString(row("SearchText"), CultureInfo.CurrentCulture), String.Empty)
            If MedicalServiceSearchText.Matches(searchText, text) Then Return row(lookup.Properties.ValueMember)
        Next
        Return Nothing
    End Function
End Class

''' <summary>نص بحث موحّد للبيانات العربية بغض النظر عن صيغة الأرقام أو التشكيل أو همزات الحروف.</summary>
Public NotInheritable Class MedicalServiceSearchText
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Each character is handled on its own: any Unicode decimal digit becomes its ASCII digit
    ''' (e.g. an Arabic-Indic five gives "5"), and one range plus two single characters are dropped.
    ''' Several letter variants are replaced by a single base letter, and everything else is
    ''' lower-cased invariantly.
    ''' </summary>
    Public Shared Function Fold(value As String) As String
        Dim source = If(value, String.Empty)
        Dim result As New System.Text.StringBuilder(source.Length)
        For Each character In source
            If Char.IsDigit(character) Then
                result.Append(ChrW(Asc("0"c) + CInt(Char.GetNumericValue(character))))
            ElseIf character >= ChrW(1611) AndAlso character <= ChrW(1631) OrElse character = ChrW(1648) OrElse character = ChrW(1600) Then
                Continue For
            ElseIf character = ChrW(1570) OrElse character = ChrW(1571) OrElse character = ChrW(1573) OrElse character = ChrW(1649) Then
                result.Append(ChrW(1575))
            ElseIf character = ChrW(1577) Then
                result.Append(ChrW(1607))
            ElseIf character = ChrW(1609) OrElse character = ChrW(1574) Then
                result.Append(ChrW(1610))
            ElseIf character = ChrW(1572) Then
                result.Append(ChrW(1608))
            Else
                result.Append(Char.ToLowerInvariant(character))
            End If
        Next
        ' Runs of spaces, tabs and line breaks collapse to one space and the ends are trimmed,
        ' e.g. "  Blood" & Tab & "TEST " gives "blood test".
        Return String.Join(" ", result.ToString.Split({" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries))
    End Function

    Public Shared Function Build(ParamArray parts() As Object) As String
        Dim values As New List(Of String)
        ' A Nothing array falls back to an empty one, and Nothing, DBNull and blank parts are
        ' skipped, e.g. Build("Blood Test", DBNull.Value, 101) gives "blood test 101".
        For Each item In If(parts, New Object() {})
            If item Is Nothing OrElse Convert.IsDBNull(item) Then Continue For
            ' Invariant culture keeps numbers formatted the same on every locale, e.g. 2.5 always
            ' becomes "2.5".
            Dim text = Convert.ToString(item, CultureInfo.InvariantCulture)
            If Not String.IsNullOrWhiteSpace(text) Then values.Add(text)
        Next
        Return Fold(String.Join(" ", values))
    End Function

    Public Shared Function Terms(search As String) As List(Of String)
        ' Repeated terms are dropped, so "x x" produces a single Contains condition.
        Return Fold(search).Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Distinct(StringComparer.Ordinal).ToList
    End Function

    Public Shared Function Matches(searchText As String, search As String) As Boolean
        Dim folded = If(searchText, String.Empty)
        ' Only the search is folded here; searchText is compared as given and must already be
        ' folded. A search with no terms matches every row because All over an empty list is True.
        Return Terms(search).All(Function(term) folded.IndexOf(term, StringComparison.Ordinal) >= 0)
    End Function
End Class
