''' <summary>
''' A reusable picker dialog over one lookup table, configured by its caller through Tbl_Name,
''' Col_Id, Col_Name and Query before it is shown. Typing in the search box rebuilds a LIKE filter
''' on Col_Name, reloads the grid through OBJ.FillDataGrid and renumbers the "i" column. Picking a
''' row by Enter, double-click, the pick button or a lone match fills ReturnedNo, ReturnedName and
''' ReturnedDel and closes the form for the caller to read. Add, rename and delete write straight to
''' the table, log through SetUserHistory and refresh the grid through the same search routine.
''' </summary>
Public Class FrmSearchListEditor

    ''' <summary>
    ''' Zero lets a search that yields exactly one row pick it and close at once; any other value
    ''' turns that auto-pick off.
    ''' </summary>
    Public Property Frm_load As Long = 0
    Public Property Tbl_Name As String
    Public Property Col_Id As String
    Public Property Col_Name As String
    ''' <summary>
    ''' The grid's SELECT, whose rows must expose the columns "no" and "name" and may expose "Del";
    ''' the search filter is appended to its end.
    ''' </summary>
    Public Property Query As String
    Public Property ItemCaption As String = "العنصر"   'Arabic noun used in the cues ("الوحدة", "المورد", ...)
    Public Property InUseQuery As String = ""   'SELECT returning values above zero when the row is already used ("{0}" = row id). Empty means deletion is always allowed.
    Public Property LicenseFeature As String = ""   'Feature checked before adding rows (license control). Empty means no check.
    Public Property AllowAdd As Boolean = True
    Public Property AllowRename As Boolean = True
    Public Property AllowDelete As Boolean = True

    ''' <summary>
    ''' Read by the caller after Close: 0 and "" mean nothing was picked.
    ''' </summary>
    Public Property ReturnedNo As Long = 0
    Public Property ReturnedName As String
    Public Property ReturnedDel As String

    Dim SQL As String
    ''' <summary>
    ''' True while FillDataGrid is loading, so View_RowCountChanged does not renumber halfway
    ''' through a load.
    ''' </summary>
    Private isBindingGrid As Boolean = False
    ''' <summary>
    ''' Renumbering sets one cell per row, so above 300 rows the "i" column is left as loaded.
    ''' </summary>
    Private Const SearchIndexUpdateRowLimit As Integer = 300

    'A command button keeps its own name, accessibility text, larger target and SVG icon.
    Private Shared Sub ConfigureCommand(ByVal button As DevExpress.XtraEditors.SimpleButton, ByVal name As String, ByVal caption As String, ByVal hint As String, ByVal iconKey As String, ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        ' Height is fixed at 41 and only the width comes from the caller, so all command buttons
        ' stay the same height.
        button.Size = New System.Drawing.Size(width, 41)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        ' The resource entry holds SVG markup as text; it is encoded to UTF-8 bytes and read back
        ' as a stream because SvgImage loads from a stream.
        button.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(iconKey))))
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
    End Sub

    Private Sub FrmSearchListEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The caption is applied before the configuration check, so even a misconfigured list
        ' shows the right header.
        If ItemCaption.Trim <> "" Then
            View.Columns.ColumnByName("colName").Caption = ItemCaption.Trim
            HeaderLabel.Text = "اختيار " & ItemCaption.Trim
        End If
        ' Without a table or a query no SQL can be built, so the form stays open with picking
        ' disabled; Col_Name and Col_Id are not checked here.
        If Tbl_Name Is Nothing OrElse Tbl_Name.Trim() = "" OrElse Query Is Nothing OrElse Query.Trim() = "" Then
            BtnPick.Enabled = False
            StatusLabel.Text = "لم تُجهَّز هذه القائمة من الشاشة المستدعية؛ أغلق النافذة وأعد المحاولة."
            Return
        End If
        BtnAdd.Visible = AllowAdd
        BtnRename.Visible = AllowRename
        BtnDelete.Visible = AllowDelete
        ' The first fill uses an empty filter and so loads the whole query; a single-row result
        ' with Frm_load = 0 closes the form right here.
        SearchText_EditValueChanged(Nothing, Nothing)
        SearchText.Select()
        ' Buffering is switched on only after the first fill, so later typing reloads the grid 400
        ' ms after the last change instead of on every key.
        SearchText.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Buffered
        SearchText.Properties.EditValueChangedDelay = 400
    End Sub

    Private Sub SearchText_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchText.EditValueChanged
        ' For text such as "12-Kilo", the box is cut to "12" and the method exits; the change to
        ' Text raises this event again, and that run does the search.
        If SearchText.Text.Trim.Split("-").Length > 1 Then
            SearchText.Text = SearchText.Text.Trim.Split("-")(0)
            Exit Sub
        End If
        Dim value As String = SearchText.Text.Trim()
        ' Spaces become wildcards, so "red box" becomes LIKE N'%red%box%' and matches "red big
        ' box".
        value = VelratoSqlText.EscapeLikeText(value).Replace(" ", "%")
        SQL = ""
        If value.Trim <> "" Then
            ' A WHERE already in Query means the filter has to be joined with AND instead of
            ' starting its own clause.
            If Not Query.Contains("WHERE") Then
                SQL = " WHERE " & Col_Name & " LIKE N'%" & value & "%'"
            Else
                SQL = " AND " & Col_Name & " LIKE N'%" & value & "%'"
            End If
        End If
        isBindingGrid = True
        Grid.BeginUpdate()
        View.BeginDataUpdate()
        Try
            OBJ.FillDataGrid(Grid, Query & SQL, False)
        Finally
            View.EndDataUpdate()
            Grid.EndUpdate()
            isBindingGrid = False
        End Try
        ' Numbering is done once here after the load, because the flag kept View_RowCountChanged
        ' from doing it during the load.
        UpdateGridIndexSequence()
        If View.RowCount = 1 And Frm_load = 0 Then
            Grid.Select()
            View_KeyDown(Nothing, Nothing)
        Else
            ' Any refresh that does not auto-pick clears the Returned* values, so an earlier pick
            ' cannot leak back to the caller.
            ReturnedNo = 0
            ReturnedName = ""
            ReturnedDel = 0
        End If
    End Sub

    Private Sub View_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles View.KeyDown
        ' A Nothing argument marks a pick made from code (double-click or a lone match), so only
        ' the Enter and Delete keys need checking.
        If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then
            PickFocusedRow()
        ElseIf Not IsNothing(e) AndAlso e.KeyCode = Keys.Delete Then
            DeleteFocusedRow()
        End If
    End Sub

    'Resolve the focused row into Returned* and close the form ("اختيار" / Enter).
    Private Sub PickFocusedRow()
        If View.RowCount = 0 OrElse IsNothing(View.GetFocusedRowCellValue("name")) Then Exit Sub
        ReturnedNo = OBJ.ToDec(View.GetFocusedRowCellValue("no"), Nothing)
        ReturnedName = View.GetFocusedRowCellValue("name").ToString.Trim
        ' Del is read only when both the grid column and the bound DataTable have it; otherwise
        ' the caller gets 0.
        If Not View.Columns.ColumnByName("colDel") Is Nothing AndAlso GridHasDel() Then
            ReturnedDel = OBJ.ToDec(View.GetFocusedRowCellValue("Del"), Nothing)
        Else
            ReturnedDel = 0
        End If
        Me.Close()
    End Sub

    Private Sub View_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles View.KeyPress
        ' Key presses made on the grid are passed to SilaSearchTyping.Redirect together with the
        ' search box.
        SilaSearchTyping.Redirect(View, SearchText, e)
    End Sub

    Private Sub View_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles View.DoubleClick
        View_KeyDown(Nothing, Nothing)
    End Sub

    Private Sub FrmSearchListEditor_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Up and Down from anywhere on the form move focus into the grid.
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then Grid.Select()
    End Sub

    Private Sub View_RowCountChanged(ByVal sender As Object, ByVal e As EventArgs) Handles View.RowCountChanged
        ' Row count changes outside a load, such as grid-side filtering, still renumber the rows.
        If Not isBindingGrid Then UpdateGridIndexSequence()
    End Sub

    Private Sub UpdateGridIndexSequence()
        If View.RowCount > SearchIndexUpdateRowLimit Then Exit Sub
        View.BeginDataUpdate()
        Try
            For i As Integer = 0 To View.RowCount - 1
                ' Numbers are 1-based and written into the bound data, so row 0 gets 1.
                View.SetRowCellValue(i, "i", i + 1)
            Next
        Finally
            View.EndDataUpdate()
        End Try
    End Sub

    'Leave the form with no selection (Escape).
    Private Sub CancelSelection()
        ReturnedNo = 0
        ReturnedName = ""
        ReturnedDel = 0
        Me.Close()
    End Sub

    'Enter in the search box: focus is in the search field, not the grid, so View.KeyDown never fires.
    'Empty text closes with no selection; otherwise what is typed is added as a new row.
    Private Sub SearchText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SearchText.KeyDown
        ' ProcessCmdKey takes Enter whenever the grid has rows, so this runs only when the grid
        ' has no rows.
        If e.KeyCode = Keys.Enter Then
            If SearchText.Text.Trim = "" Then
                CancelSelection()
            Else
                AddFromSearchText()
            End If
        End If
    End Sub

    'Whether the grid carries the "Del" discontinue flag.
    Private Function GridHasDel() As Boolean
        ' Checks the bound DataTable, not the grid columns, because the insert and delete SQL act
        ' on the table's own "Del" field.
        Dim dt As DataTable = TryCast(Grid.DataSource, DataTable)
        Return Not dt Is Nothing AndAlso dt.Columns.Contains("Del")
    End Function

    ' ===== CRUD: the action buttons resolve the focused row in one place =====

    'Add the text in the search box as a new row ("إضافة" / Insert); license-gated, duplicate-checked.
    Private Sub AddFromSearchText()
        If Not AllowAdd Then Return
        If SearchText.Text.Trim() = "" Then
            StatusLabel.Text = "اكتب اسم " & ItemCaption.Trim() & " الجديد في خانة البحث ثم «إضافة»."
            Return
        End If
        If LicenseFeature.Trim() <> "" AndAlso Not GlobalVariables.FormAccess(LicenseFeature.Trim(), False) Then
            StatusLabel.Text = "ترخيصك لا يدعم إضافة هذه القائمة؛ اطلبها من مسؤول النظام."
            Return
        End If
        ' An exact-name match with quotes doubled; O'Neil becomes N'O''Neil'.
        If OBJ.CheckRecordExsist("SELECT " & Col_Name & " FROM " & Tbl_Name & " WHERE " & Col_Name & "=N'" & SearchText.Text.Trim.Replace("'", "''") & "'") Then
            StatusLabel.Text = "يوجد " & ItemCaption.Trim() & " بهذا الاسم مسبقًا؛ اختره من القائمة."
            Return
        End If
        ' Only the name is given, plus Del = 0 when the list tracks it; no other column of the
        ' table is set here.
        Dim newRow As New Dictionary(Of String, Object) From {
            {Col_Name, SearchText.Text.Trim()}
        }
        If GridHasDel() Then newRow.Add("Del", 0)
        ' ERR holds the error text from OBJ.AddFieldRow; a non-empty value means the insert
        ' failed, and the form skips logging and keeps the typed text.
        ERR = OBJ.AddFieldRow(Tbl_Name, newRow)
        If ERR.Trim() <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                ERR, "FrmSearchListEditor.AddFromSearchText", Me, MessageBoxIcon.Warning)
            Return
        End If
        ' The new row's id is not known here, so the history entry is logged with 0.
        SetUserHistory(0, 0, "إضافة " & ItemCaption.Trim(), "إضافة " & ItemCaption.Trim() & " [ " & SearchText.Text.Trim() & " ]  عند الساعة: " & Now & " ")
        StatusLabel.Text = "أُضيف " & ItemCaption.Trim() & " «" & SearchText.Text.Trim() & "»."
        SearchText.Text = ""
        ' Called directly so the grid reloads without waiting for the buffered event; an empty
        ' filter loads the whole table, and a single row there with Frm_load = 0 is picked and the
        ' form closes.
        SearchText_EditValueChanged(Nothing, Nothing)
    End Sub

    'Rename the focused row ("تعديل الاسم" / F2).
    Private Sub RenameFocusedRow()
        If Not AllowRename OrElse View.RowCount = 0 Then Return
        Dim focusedNo As Long = OBJ.ToDec(View.GetFocusedRowCellValue("no"), Nothing)
        Dim focusedName As String = Convert.ToString(View.GetFocusedRowCellValue("name")).Trim()
        ' An id of 0 or an empty name means no real row is focused.
        If focusedNo = 0 OrElse focusedName = "" Then
            StatusLabel.Text = "اختر " & ItemCaption.Trim() & " من القائمة أولًا ثم «تعديل الاسم»."
            Return
        End If
        ' The box opens filled with the old name; cancelling returns Nothing, and an empty answer
        ' leaves the name as it is.
        Dim value = DevExpress.XtraEditors.XtraInputBox.Show("الـرجـاء إدخـال الاســم الجديد...", "تغيير الاسـم", focusedName)
        If IsNothing(value) OrElse value.ToString.Trim = "" Then Return
        ApplyRename(focusedNo, focusedName, value.ToString.Trim())
    End Sub

    ''' <summary>
    ''' Friend, so other code in the project can rename a row directly without showing the input
    ''' box.
    ''' </summary>
    Friend Sub ApplyRename(ByVal focusedId As Long, ByVal focusedName As String, ByVal newName As String)
        If newName = "" OrElse newName = focusedName Then Return
        ' The duplicate check leaves out the row's own id, so a name used only by this row is not
        ' treated as a duplicate.
        If OBJ.CheckRecordExsist("SELECT " & Col_Name & " FROM " & Tbl_Name & " WHERE " & Col_Name & "=N'" & newName.Replace("'", "''") & "' AND " & Col_Id & "<>" & focusedId) Then
            StatusLabel.Text = "يوجد " & ItemCaption.Trim() & " آخر بهذا الاسم؛ اختر اسمًا مختلفًا."
            Return
        End If
        ERR = OBJ.SqlCommand("UPDATE " & Tbl_Name & " SET " & Col_Name & "=N'" & newName.Replace("'", "''") & "' WHERE " & Col_Id & "=" & focusedId, False)
        If ERR.Trim() <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                ERR, "FrmSearchListEditor.ApplyRename", Me, MessageBoxIcon.Warning)
            Return
        End If
        SetUserHistory(0, focusedId, "تعديل " & ItemCaption.Trim(), "تعديل " & ItemCaption.Trim() & " [ " & focusedName & " ] إلى [ " & newName & " ]  عند الساعة: " & Now & " ")
        StatusLabel.Text = "عُدّل الاسم من «" & focusedName & "» إلى «" & newName & "»."
        SearchText.Text = ""
        SearchText_EditValueChanged(Nothing, Nothing)
    End Sub

    'Delete the focused row ("حذف" / Del). A used row is not deleted; InUseQuery decides.
    'When the grid carries "Del" only a row with Del=0 is deleted.
    Private Sub DeleteFocusedRow()
        If Not AllowDelete OrElse View.RowCount = 0 Then Return
        Dim focusedNo As Long = OBJ.ToDec(View.GetFocusedRowCellValue("no"), Nothing)
        Dim focusedName As String = Convert.ToString(View.GetFocusedRowCellValue("name")).Trim()
        If focusedNo = 0 Then Return
        ' The second button (No) is the default, so pressing Enter on the prompt does not delete.
        If DevExpress.XtraEditors.XtraMessageBox.Show("هـل تريد حذف " & ItemCaption.Trim() & " «" & focusedName & "» ؟", "الحـذف", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then Return
        If InUseQuery.Trim() <> "" Then
            ' With InUseQuery "SELECT COUNT(*) FROM T WHERE UnitId={0}" and id 15, the query run
            ' is "...UnitId=15"; the invariant culture keeps the digits free of culture-specific
            ' formatting.
            Dim usedQuery As String = InUseQuery.Trim().Replace("{0}", focusedNo.ToString(Globalization.CultureInfo.InvariantCulture))
            If OBJ.CheckRecordExsist(usedQuery) Then
                StatusLabel.Text = "لا يمكن الحذف: العنصر مستعمل."
                DevExpress.XtraEditors.XtraMessageBox.Show("لا يمـكن حـذف " & ItemCaption.Trim() & " «" & focusedName & "» لأنه مسـتعمل في حركات مسجلة.", "الحـذف", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
        End If
        Dim deleteQuery As String = "DELETE FROM " & Tbl_Name & " WHERE " & Col_Id & "=" & focusedNo
        ' The SQL itself also requires Del=0, so a row whose stored Del is no longer 0 is not
        ' removed even if the grid shows 0.
        If GridHasDel() Then deleteQuery += " AND Del=0"
        ' This check runs after the confirmation and the in-use test; a null or nonzero Del stops
        ' the delete with only a status message.
        If GridHasDel() AndAlso (IsDBNull(View.GetFocusedRowCellValue("Del")) OrElse OBJ.ToDec(View.GetFocusedRowCellValue("Del"), Nothing) <> 0) Then StatusLabel.Text = "لا يمكن حذف " & ItemCaption.Trim() & " «" & focusedName & "» لأنه موقوف." : Return
        ERR = OBJ.DeleteRowByQuery(deleteQuery)
        If ERR.Trim() <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                ERR, "FrmSearchListEditor.DeleteFocusedRow", Me, MessageBoxIcon.Warning)
            Return
        End If
        SetUserHistory(0, focusedNo, "حذف " & ItemCaption.Trim(), "حذف " & ItemCaption.Trim() & " [ " & focusedName & " ]  عند الساعة: " & Now & " ")
        StatusLabel.Text = "حُذف " & ItemCaption.Trim() & " «" & focusedName & "»."
        ' The search text is kept, so the grid reloads with the same filter minus the deleted row.
        SearchText_EditValueChanged(Nothing, Nothing)
    End Sub

    ' ===== Command buttons ("أزرار الأوامر") call the same actions =====

    Private Sub BtnPick_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnPick.Click
        PickFocusedRow()
    End Sub

    Private Sub BtnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnAdd.Click
        AddFromSearchText()
    End Sub

    Private Sub BtnRename_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnRename.Click
        RenameFocusedRow()
    End Sub

    Private Sub BtnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnDelete.Click
        DeleteFocusedRow()
    End Sub

    'Keyboard reference ("مرجع لوحة المفاتيح"). Enter, Insert, F2, Delete and Esc are handled here
    'so they work from the search box and row list alike.
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Runs before the focused control sees the key; each case returns True only when it acted,
        ' and otherwise falls through to the base so the control still gets the key.
        Select Case keyData
            Case Keys.Enter
                If View.RowCount > 0 Then PickFocusedRow() : Return True
            Case Keys.Insert
                ' Button visibility comes from the Allow* flags set at load, so the shortcuts obey
                ' the same permissions as the buttons.
                If BtnAdd.Visible Then AddFromSearchText() : Return True
            Case Keys.F2
                If BtnRename.Visible Then RenameFocusedRow() : Return True
            Case Keys.Delete
                ' Requires grid focus, so Delete typed in the search box still deletes text.
                If BtnDelete.Visible AndAlso Grid.ContainsFocus Then DeleteFocusedRow() : Return True
            Case Keys.Escape
                ' Escape always clears the Returned* values and closes, whatever control has
                ' focus.
                CancelSelection() : Return True
        End Select
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

End Class
