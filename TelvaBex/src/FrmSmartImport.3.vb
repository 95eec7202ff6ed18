' Lets the user pick lookup values for the focused cell, arranges and shows or hides the grid's
' import columns, binds grid cells to each SilaImportRow's text, colours cells and adds tooltips,
' and starts imports from the clipboard or a file. ApplyColumnOrder is the central step: it reads
' the shared sets _shownGroups and _emptyFields and the _showEmptyColumns flag, places the visible
' columns, and passes their field order to the engine's editor. Cell edits and lookup picks take
' the same path: RecordEdit, then ValidateRowQuick on that row, then a screen refresh and
' ScheduleRevalidation. The _applyingGroups and _applyingEmptyColumns flags keep CheckedChanged
' handlers from reacting when code sets a button's state.
Imports System.Globalization
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Partial Public Class FrmSmartImport
    Inherits DevExpress.XtraEditors.XtraForm

    ' كل حقول الاستيراد تُسحب بلاحقة تميّزها حتى لا تصطدم بمعرّفات الشبكة المدمجة

    ' الأعمدة الاختيارية المعروضة حالياً (مثلاً القيود المحاسبية)

    ' أعمدة فارغة تماماً في الملف الحالي (يمكن تجاهلها)

    ''' <summary>
    ''' يفتح شاشة البحث المناسبة لعمود الخلية المحددة، ثم يسجّل الاختيار في الصف ويعيد التحقق منه.
    ''' </summary>
    Private Sub OpenFocusedLookup()
        ' Leaves early while other work is running or after the form is disposed, so no picker
        ' dialog opens on top of it.
        If _busy OrElse IsDisposed Then Exit Sub
        Dim definition As VelratoImportColumnDefinition = FocusedLookupDefinition()
        Dim row As SilaImportRow = TryCast(GridView1.GetFocusedRow(), SilaImportRow)
        If definition Is Nothing OrElse row Is Nothing Then Exit Sub

        ' Closes any open in-place editor before the modal picker opens and before the row is
        ' changed directly.
        GridView1.HideEditor()
        ' A single pick can fill one or two fields. The pairs are collected first and applied
        ' together after the Select, so the row is validated and refreshed once.
        Dim assignments As New List(Of KeyValuePair(Of String, String))()

        Select Case definition.Lookup
            Case "Account", "CashAccount", "ParentAccount"
                ' لغير الحساب الرئيسي تُستبعد الحسابات التي لها فروع
                Using src As New FrmSearchTree()
                    If definition.Lookup <> "ParentAccount" Then src.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
                    If definition.Lookup = "Account" Then src.SubLedgerRole = VelratoSubLedgerPickRole.General
                    src.ChildOnly = False
                    src.InitialSearchText = row.GetText(definition.FieldName)
                    src.ShowDialog(Me)
                    ' A TreeID of zero or less means nothing was chosen, and the row is left
                    ' unchanged.
                    If src.TreeID <= 0 Then Exit Sub
                    Dim treeNum As String = Convert.ToString(src.TreeNum, CultureInfo.InvariantCulture)
                    Dim treeName As String = If(src.TreeName, "").Trim()
                    ' شجرة الحسابات تجلب رقماً واسماً معاً: نملأ الحقلين دفعة واحدة
                    If definition.Lookup = "Account" AndAlso HasField("Account") AndAlso HasField("AccountName") Then
                        assignments.Add(New KeyValuePair(Of String, String)("Account", treeNum))
                        assignments.Add(New KeyValuePair(Of String, String)("AccountName", treeName))
                    Else
                        ' Without separate number and name fields, both go into one cell. For
                        ' example, number 1101 and name Cash become "1101 - Cash".
                        assignments.Add(New KeyValuePair(Of String, String)(definition.FieldName, treeNum & " - " & treeName))
                    End If
                End Using

            Case "CostCenter"
                Using src As New FrmTreeCost()
                    src.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
                    src.ShowDialog(Me)
                    ' A ReturnedNo of zero or less means the dialog was cancelled, so nothing is
                    ' assigned.
                    If src.ReturnedNo <= 0 Then Exit Sub
                    assignments.Add(New KeyValuePair(Of String, String)(definition.FieldName, src.ReturnedNo.ToString(CultureInfo.InvariantCulture) & " - " & src.ReturnedName))
                End Using

            Case "Project", "ProjectItem"
                Using src As New FrmProject()
                    src.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
                    ' The picker offers project items only when the profile has a ProjectItem
                    ' field to receive one.
                    src.PickerShowItems = HasField("ProjectItem")
                    src.ShowDialog(Me)
                    If src.ReturnedNo <= 0 Then Exit Sub
                    ' Project and ProjectItem are each written only if the profile has that field,
                    ' whichever of the two columns was focused.
                    If HasField("Project") Then assignments.Add(New KeyValuePair(Of String, String)("Project", src.ReturnedNo.ToString(CultureInfo.InvariantCulture) & " - " & src.ReturnedName))
                    ' When no item was picked, ProjectItem is set to empty text, so an item left
                    ' over from an earlier project is cleared.
                    If HasField("ProjectItem") Then assignments.Add(New KeyValuePair(Of String, String)("ProjectItem", If(src.ReturnedItemNo > 0, src.ReturnedItemName, "")))
                End Using

            Case "Currency"
                Using src As New FrmSearch()
                    ' The query returns CurrID as both i and no. Only the returned name is written
                    ' to the cell.
                    src.Query = "SELECT CurrID AS i, CurrID AS no, CurrName AS name FROM TblCurrency WHERE Del<>1"
                    src.GridView1.Columns.ColumnByName("colName").Caption = "العـمـلــة"
                    src.ShowDialog(Me)
                    If src.ReturnedNo <= 0 Then Exit Sub
                    assignments.Add(New KeyValuePair(Of String, String)(definition.FieldName, src.ReturnedName))
                End Using

            ' Lookup kinds not listed here leave the row untouched.
            Case Else
                Exit Sub
        End Select

        ' Each pair is recorded through the editor, so lookup picks follow the same edit path as
        ' typed values.
        For Each pair As KeyValuePair(Of String, String) In assignments
            _engine.Editor.RecordEdit(row, pair.Key, pair.Value)
        Next
        ' The quick check on this row runs at once. The fuller revalidation is scheduled after the
        ' screen refresh.
        _engine.ValidateRowQuick(row)
        RefreshAll()
        ScheduleRevalidation()
        ' Empty values, such as a cleared ProjectItem, are left out of the status text. For
        ' example, a project "7 - Site" with no item shows only "7 - Site".
        LblProgress.Text = "اختير: " & String.Join(" ، ", assignments.Where(Function(item) item.Value <> "").Select(Function(item) item.Value))
    End Sub

    ''' <summary>
    ''' أعمدة الملف بالترتيب: الأعمدة العامة أولاً ثم أعمدة كل مجموعة اختيارية بحسب الملف.
    ''' </summary>
    Private Function OrderedDefinitions() As List(Of VelratoImportColumnDefinition)
        Dim all As IList(Of VelratoImportColumnDefinition) = _engine.Profile.VisibleColumns()
        ' Two stable passes keep the profile's order within each part. For example, A (no group),
        ' B (group X), C (no group) becomes A, C, B.
        Dim ordered As List(Of VelratoImportColumnDefinition) = all.Where(Function(d) GroupOf(d) = "").ToList()
        ordered.AddRange(all.Where(Function(d) GroupOf(d) <> ""))
        Return ordered
    End Function

    Private Shared Function GroupOf(definition As VelratoImportColumnDefinition) As String
        ' A missing definition, a missing group or a whitespace-only group all give "", which
        ' counts as a general column.
        Return If(definition?.OptionalGroup, "").Trim()
    End Function

    ''' <summary>
    ''' يرتّب أعمدة الشبكة: الأرقام أقصى اليمين (مع قبول الأخطاء) ثم الحقول بترتيب الملف
    ''' (الأعمدة الاختيارية والفارغة المخفية خارج الشاشة) ثم الحالة ثم الخطأ. يُدوِّن ترتيب الاستيراد في المحرّر.
    ''' </summary>
    Private Sub ApplyColumnOrder()
        Dim allowAccept As Boolean = _engine.Profile.AllowsAcceptingErrors
        ' Index 0 is always the row number. The first field goes at 2 when the accept column takes
        ' index 1, and at 1 otherwise.
        Dim index As Integer = If(allowAccept, 2, 1)
        Dim importFields As New List(Of String)()
        For Each definition As VelratoImportColumnDefinition In OrderedDefinitions()
            ' Grid columns are looked up by ColumnPrefix plus the field name. Definitions that
            ' have no grid column are skipped.
            Dim column As GridColumn = GridView1.Columns.ColumnByFieldName(ColumnPrefix & definition.FieldName)
            If column Is Nothing Then Continue For
            Dim group As String = GroupOf(definition)
            ' Hidden columns get no index and are not added to importFields, so the editor's field
            ' order lists only the columns on screen.
            If group <> "" AndAlso Not _shownGroups.Contains(group) Then
                column.Visible = False
            ElseIf Not _showEmptyColumns AndAlso _emptyFields.Contains(definition.FieldName) Then
                column.Visible = False
            Else
                column.Visible = True
                column.VisibleIndex = index
                importFields.Add(definition.FieldName)
                index += 1
            End If
        Next
        colRowNo.VisibleIndex = 0
        ' A VisibleIndex of -1 hides the accept column when the profile does not allow accepting
        ' errors.
        colAccept.VisibleIndex = If(allowAccept, 1, -1)
        ' Example: accepting allowed and three visible fields gives the fields indices 2, 3 and 4,
        ' status 5 and error 6.
        colStatus.VisibleIndex = index
        colError.VisibleIndex = index + 1
        _engine.Editor.SetFieldOrder(importFields)
    End Sub

#Region "الأعمدة الاختيارية"

    ''' <summary>
    ''' تفضيل العرض للمجموعات الاختيارية للمستخدم في هذه الشاشة فقط، مقسّم بنوع الاستيراد.
    ''' </summary>
    Private Function GroupPreferenceKey() As String
        ' The profile key is added so each import type keeps its own show or hide preference under
        ' one screen key.
        Return "OptionalGroup." & _engine.Profile.Key
    End Function

    ''' <summary>
    ''' يحمّل تفضيل العرض المحفوظ للمجموعة الاختيارية. العرض افتراضياً مخفي.
    ''' </summary>
    Private Sub LoadOptionalGroupPreference()
        Dim groups As IList(Of String) = _engine.Profile.OptionalGroups()
        ' With no optional groups the button is hidden and nothing is loaded. _shownGroups stays
        ' as it was.
        BtnOptionalGroup.Visible = groups.Count > 0
        If groups.Count = 0 Then Exit Sub

        ' With one group, the button shows that group's own name. With several, it shows a general
        ' caption.
        BtnOptionalGroup.Text = If(groups.Count = 1, groups(0), "أعمدة إضافية")
        BtnOptionalGroup.ToolTip = "إظهار أعمدة «" & String.Join("، ", groups.ToArray()) & "» في آخر الشبكة أو إخفاؤها؛ يُحفظ اختيارك لك وحدك"

        Dim shouldShow As Boolean = False
        Try
            ' A load failure, a missing dictionary or key, or any stored value other than "1"
            ' leaves the groups hidden.
            Dim options As Dictionary(Of String, String) = VelratoUserScreenOptionService.Load(_engine.Context.ConnectionString, _engine.Context.SaveUser, OptionScreenKey)
            Dim stored As String = Nothing
            shouldShow = options IsNot Nothing AndAlso options.TryGetValue(GroupPreferenceKey(), stored) AndAlso stored = "1"
        Catch
            shouldShow = False
        End Try
        ' The grid is not rearranged here. This call only sets _shownGroups and the button state.
        SetGroupsShown(shouldShow, False)
    End Sub

    ''' <summary>
    ''' يعرض/يخفي كل الأعمدة الاختيارية. يُستدعى مع تحميل الملف (دون تطبيق على الشبكة)
    ''' أو من زر التفضيل (applyToGrid يعيد ترتيب أعمدة الشبكة).
    ''' </summary>
    Private Sub SetGroupsShown(shown As Boolean, applyToGrid As Boolean)
        ' All groups are shown or all are hidden; no single group is switched on its own.
        _shownGroups.Clear()
        If shown Then
            For Each group As String In _engine.Profile.OptionalGroups()
                _shownGroups.Add(group)
            Next
        End If
        ' Setting Checked raises CheckedChanged. The flag makes that handler return, so the
        ' preference is not saved again and this method does not re-enter itself.
        _applyingGroups = True
        Try
            BtnOptionalGroup.Checked = shown
        Finally
            _applyingGroups = False
        End Try

        If applyToGrid Then
            ' BeginUpdate and EndUpdate bracket the column changes, and the Finally block ends the
            ' update even if ApplyColumnOrder throws.
            GridView1.BeginUpdate()
            Try
                ApplyColumnOrder()
            Finally
                GridView1.EndUpdate()
            End Try
            ' Column widths are fitted again because the set of visible columns has changed.
            VelratoGridFillWidthHelper.Apply(GridView1, colError, False)
        End If
    End Sub

    Private Sub BtnOptionalGroup_CheckedChanged(sender As Object, e As EventArgs) Handles BtnOptionalGroup.CheckedChanged
        If _applyingGroups Then Exit Sub
        SetGroupsShown(BtnOptionalGroup.Checked, True)
        If BtnOptionalGroup.Checked Then
            ' بعد إظهار المجموعة نمرّر الشبكة إلى أول عمود اختياري ظاهر
            Dim firstOptional As GridColumn = GridView1.VisibleColumns.Cast(Of GridColumn).FirstOrDefault(Function(c) GroupOf(TryCast(c.Tag, VelratoImportColumnDefinition)) <> "")
            If firstOptional IsNot Nothing Then GridView1.MakeColumnVisible(firstOptional)
        End If
        Try
            ' Saves "1" or "0" under the same key that LoadOptionalGroupPreference reads. A failed
            ' save is ignored.
            VelratoUserScreenOptionService.Save(_engine.Context.ConnectionString, _engine.Context.SaveUser, OptionScreenKey, GroupPreferenceKey(), If(BtnOptionalGroup.Checked, "1", "0"))
        Catch
            ' تفضيل شكلي؛ أي خطأ في الحفظ لا يُفسد إظهار العمود
        End Try
    End Sub

    ''' <summary>
    ''' يُظهر الأعمدة الاختيارية تلقائياً إذا احتوى الملف على أي من حقولها، ما لم تكن معروضة أصلاً.
    ''' </summary>
    Private Sub AutoShowGroupsFor(fields As IEnumerable(Of String))
        ' Runs only when no group is shown yet. It can therefore show the groups even when the
        ' saved preference hides them, but it never overrides a current shown state.
        If _shownGroups.Count > 0 Then Exit Sub
        Dim groups As IList(Of String) = _engine.Profile.OptionalGroups()
        If groups.Count = 0 Then Exit Sub
        ' Incoming field names are matched to definition field names without regard to letter
        ' case.
        Dim available As New HashSet(Of String)(fields, StringComparer.OrdinalIgnoreCase)
        ' One optional-group field present in the incoming fields is enough to show every group.
        If _engine.Profile.VisibleColumns().Any(Function(d) GroupOf(d) <> "" AndAlso available.Contains(d.FieldName)) Then
            SetGroupsShown(True, True)
        End If
    End Sub

    Private Sub AutoShowGroupsForNewItems()
        If _shownGroups.Count > 0 OrElse _engine.Profile.OptionalGroups().Count = 0 Then Exit Sub
        ' The groups are shown as soon as the preview counts at least one new Item value.
        If _engine.Preview.CountOf(SilaImportNewValueKind.Item) > 0 Then SetGroupsShown(True, True)
    End Sub

#End Region

#Region "الأعمدة الفارغة"

    ''' <summary>
    ''' يحدّد الأعمدة العامة غير الإلزامية التي لا تحوي أي قيمة في الصفوف غير الفارغة، ويحدّث زر إظهارها.
    ''' </summary>
    Private Sub RecomputeEmptyColumns()
        ' The set is rebuilt from scratch on every call.
        _emptyFields.Clear()
        ' Blank rows do not count. When every row is blank, no column is marked empty.
        Dim rows As List(Of SilaImportRow) = _engine.Book.Where(Function(r) Not r.IsBlank()).ToList()
        If rows.Count > 0 Then
            For Each definition As VelratoImportColumnDefinition In _engine.Profile.VisibleColumns()
                Dim fieldName As String
                ' Only general, non-required columns qualify. Required columns and optional-group
                ' columns are never hidden as empty.
                If GroupOf(definition) = "" AndAlso Not definition.Required Then
                    fieldName = definition.FieldName
                    ' Text that is only whitespace counts as empty.
                    If Not rows.Any(Function(r) Trim(r.GetText(fieldName)) <> "") Then
                        _emptyFields.Add(fieldName)
                    End If
                End If
            Next
        End If
        BtnEmptyColumns.Visible = _emptyFields.Count > 0
        BtnEmptyColumns.Text = "الأعمدة الفارغة (" & _emptyFields.Count.ToString(CultureInfo.InvariantCulture) & ")"
        GridView1.BeginUpdate()
        Try
            ' Column order is reapplied so the new empty set takes effect right away, unless empty
            ' columns are being shown.
            ApplyColumnOrder()
        Finally
            GridView1.EndUpdate()
        End Try
        VelratoGridFillWidthHelper.Apply(GridView1, colError, False)
    End Sub

    Private Sub BtnEmptyColumns_CheckedChanged(sender As Object, e As EventArgs) Handles BtnEmptyColumns.CheckedChanged
        ' The guard stops this handler when code, not the user, changes the button.
        If _applyingEmptyColumns Then Exit Sub
        ' ApplyColumnOrder reads this flag to decide whether empty columns stay hidden.
        _showEmptyColumns = BtnEmptyColumns.Checked
        GridView1.BeginUpdate()
        Try
            ApplyColumnOrder()
        Finally
            GridView1.EndUpdate()
        End Try
        VelratoGridFillWidthHelper.Apply(GridView1, colError, False)
    End Sub

#End Region

#Region "بيانات الشبكة"

    Private Function FieldOf(column As GridColumn) As String
        ' Only columns whose Tag holds a definition map to a field. Row number, status, error and
        ' accept return "", which the handlers below treat as not being a field column.
        Dim definition As VelratoImportColumnDefinition = TryCast(column?.Tag, VelratoImportColumnDefinition)
        If definition IsNot Nothing Then Return definition.FieldName
        Return ""
    End Function

    Private Sub GridView1_CustomUnboundColumnData(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs) Handles GridView1.CustomUnboundColumnData
        Dim row As SilaImportRow = TryCast(e.Row, SilaImportRow)
        Dim fieldName As String = FieldOf(e.Column)
        If row Is Nothing OrElse fieldName = "" Then Exit Sub
        If e.IsGetData Then
            e.Value = row.GetText(fieldName)
        ElseIf e.IsSetData Then
            ' تعديل الصف الأخير (المسودة) يستدعي إضافة صف مسودة جديد بعد انتهاء التحرير
            Dim wasLast As Boolean = _engine.Book.Count > 0 AndAlso _engine.Book(_engine.Book.Count - 1) Is row
            ' The edited value is turned into text using the current culture before it is
            ' recorded.
            _engine.Editor.RecordEdit(row, fieldName, Convert.ToString(e.Value, CultureInfo.CurrentCulture))
            _engine.ValidateRowQuick(row)
            UpdateSummary()
            ScheduleRevalidation()
            If wasLast AndAlso Not row.IsBlank() Then
                ' BeginInvoke delays adding the draft until this set-data callback has finished,
                ' so the data source does not change while the grid is still writing to it.
                BeginInvoke(New MethodInvoker(AddressOf EnsureDraftAfterEdit))
            End If
        End If
    End Sub

    Private Sub EnsureDraftAfterEdit()
        ' If NormalizeDraft reports no change, nothing needs refreshing.
        If IsDisposed OrElse Not _engine.NormalizeDraft() Then Exit Sub
        ' Focus and editor state are saved here and restored after RefreshData, so the user keeps
        ' typing in the same cell.
        Dim wasEditing As Boolean = GridView1.IsEditing
        Dim rowHandle As Integer = GridView1.FocusedRowHandle
        Dim column As GridColumn = GridView1.FocusedColumn
        GridView1.RefreshData()
        If rowHandle >= 0 Then GridView1.FocusedRowHandle = rowHandle
        If column IsNot Nothing Then GridView1.FocusedColumn = column
        If wasEditing Then GridView1.ShowEditor()
        UpdateSummary()
    End Sub

#End Region

#Region "تلوين الخلايا والملخص"

    Private Sub GridView1_CustomSummaryCalculate(sender As Object, e As DevExpress.Data.CustomSummaryEventArgs) Handles GridView1.CustomSummaryCalculate
        ' Only the Finalize stage does any work. The total is summed straight from Book, so the
        ' per-row stages are ignored.
        If e.SummaryProcess <> DevExpress.Data.CustomSummaryProcess.Finalize Then Exit Sub
        Dim item As DevExpress.XtraGrid.GridColumnSummaryItem = TryCast(e.Item, DevExpress.XtraGrid.GridColumnSummaryItem)
        ' Only summaries on prefixed field columns are handled. The prefix is removed to get the
        ' row field name.
        If item Is Nothing OrElse Not item.FieldName.StartsWith(ColumnPrefix, StringComparison.Ordinal) Then Exit Sub
        ' المجموع يُحسب من كل صفوف الملف
        Dim fieldName As String = item.FieldName.Substring(ColumnPrefix.Length)
        Dim total As Decimal = 0D
        Dim number As Decimal
        For Each row As SilaImportRow In _engine.Book
            ' Values that fail to parse add nothing. For example, cells "10", "2.5" and an empty
            ' cell give a total of 12.5.
            If VelratoImportValueParser.TryParseDecimal(row.GetText(fieldName), number) Then total += number
        Next
        e.TotalValue = total
    End Sub

    Private Sub GridView1_CustomRowCellEdit(sender As Object, e As DevExpress.XtraGrid.Views.Grid.CustomRowCellEditEventArgs) Handles GridView1.CustomRowCellEdit
        ' The editor in each accept cell depends on the row: rows that cannot be accepted get a
        ' plain text editor, and accepted rows get a different editor from rows not yet accepted.
        If e.Column Is colAccept AndAlso e.RowHandle >= 0 Then
            Dim row As SilaImportRow = TryCast(GridView1.GetRow(e.RowHandle), SilaImportRow)
            If row Is Nothing OrElse Not row.CanAccept Then
                e.RepositoryItem = RepTextEdit
            ElseIf row.Accepted Then
                e.RepositoryItem = RepAccepted
            Else
                e.RepositoryItem = RepAccept
            End If
        End If
    End Sub

    Private Sub GridView1_RowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles GridView1.RowCellStyle
        ' Negative handles are not data rows and keep their default look.
        If e.RowHandle < 0 Then Exit Sub
        Dim row As SilaImportRow = TryCast(GridView1.GetRow(e.RowHandle), SilaImportRow)
        If row Is Nothing Then Exit Sub

        Dim fieldName As String = FieldOf(e.Column)
        Dim tint As Color = Color.Empty
        ' The colour is chosen in priority order: a cell error, then a cell warning, then the row
        ' status. A cell with an error in a warning row therefore gets the error colour.
        If fieldName <> "" AndAlso row.CellErrors.ContainsKey(fieldName) Then
            tint = Color.FromArgb(255, 205, 210)                 ' خلية بها خطأ: تلوين قوي
        ElseIf fieldName <> "" AndAlso row.CellWarnings.ContainsKey(fieldName) Then
            tint = Color.FromArgb(255, 236, 179)                ' خلية بها تنبيه: تلوين ضعيف
        Else
            Select Case row.Status
                Case SilaImportRowStatus.Error, SilaImportRowStatus.Failed : tint = Color.FromArgb(255, 235, 238)
                Case SilaImportRowStatus.Warning : tint = Color.FromArgb(255, 248, 225)
                Case SilaImportRowStatus.Skipped : tint = Color.FromArgb(236, 239, 241)
                Case SilaImportRowStatus.Saved : tint = Color.FromArgb(232, 245, 233)
            End Select
        End If
        ' Color.Empty means no tint, so statuses not listed above keep the default appearance.
        If tint <> Color.Empty Then
            e.Appearance.BackColor = tint
            VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
        End If
    End Sub

    ''' <summary>
    ''' يعرض تلميح الخطأ، والاقتراح المقترح للأسماء غير المعروفة، عند المرور على الخلية.
    ''' </summary>
    Private Sub ToolTipController1_GetActiveObjectInfo(sender As Object, e As DevExpress.Utils.ToolTipControllerGetActiveObjectInfoEventArgs) Handles ToolTipController1.GetActiveObjectInfo
        If e.SelectedControl IsNot GridControl1 Then Exit Sub
        Dim hit As GridHitInfo = GridView1.CalcHitInfo(e.ControlMousePosition)
        ' Tooltips are shown only over data cells.
        If Not hit.InRowCell OrElse hit.Column Is Nothing Then Exit Sub
        Dim row As SilaImportRow = TryCast(GridView1.GetRow(hit.RowHandle), SilaImportRow)
        If row Is Nothing Then Exit Sub

        Dim fieldName As String = FieldOf(hit.Column)
        Dim tip As String = ""
        ' The tip follows the same priority as the cell colours, and the error column shows the
        ' row's full error text.
        If fieldName <> "" AndAlso row.CellErrors.ContainsKey(fieldName) Then
            tip = row.CellErrors(fieldName)
        ElseIf fieldName <> "" AndAlso row.CellWarnings.ContainsKey(fieldName) Then
            tip = row.CellWarnings(fieldName)
        ElseIf hit.Column Is colError Then
            tip = row.ErrorText
        End If
        Dim suggestion As String = Nothing
        If fieldName <> "" AndAlso row.Suggestions.TryGetValue(fieldName, suggestion) Then
            ' A suggestion is added on its own line after any error or warning text, or stands
            ' alone if there is none.
            tip = (If(tip = "", "", tip & vbCrLf)) & "هل تقصد: " & suggestion & "  (الزر الأيمن ← استبدل بالمقترح)"
        End If
        If tip <> "" Then
            ' The object key combines the row handle and the column field name, so each cell
            ' counts as a separate tooltip target.
            e.Info = New DevExpress.Utils.ToolTipControlInfo(hit.RowHandle.ToString(CultureInfo.InvariantCulture) & hit.Column.FieldName, tip)
        End If
    End Sub

#End Region

#Region "المصادر: الحافظة والملف"

    ''' <summary>
    ''' يلصق البيانات من الحافظة ويحمّلها في الشبكة.
    ''' </summary>
    Private Sub BtnPaste_Click(sender As Object, e As EventArgs) Handles BtnPaste.Click
        PasteFromClipboard()
    End Sub

    Private Sub PasteFromClipboard()
        ' Nothing is pasted while busy or when EnsureDocumentImportReady returns False.
        If _busy OrElse Not EnsureDocumentImportReady() Then Exit Sub
        Dim rows As List(Of String()) = ReadClipboardCells()
        ' A Nothing result from reading the clipboard means there is nothing to load.
        If rows Is Nothing Then Exit Sub
        LoadCells(rows, "الحافظة", Nothing, Nothing)
    End Sub

    Private Sub BtnOpenFile_Click(sender As Object, e As EventArgs) Handles BtnOpenFile.Click
        If _busy OrElse Not EnsureDocumentImportReady() Then Exit Sub
        ' The previous file name is cleared before the dialog opens.
        XtraOpenFileDialog1.FileName = ""
        If XtraOpenFileDialog1.ShowDialog(Me) = DialogResult.OK Then OpenFile(XtraOpenFileDialog1.FileName)
    End Sub

#End Region

End Class
