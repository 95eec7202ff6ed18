' Edits a section's lab normal values. Picking a section type and then a section loads that
' section's non-deleted TblLabNormalValue rows into MyDt, which backs GridControl1; the rows carry
' type and section names from joins and item and LabMahlol names from lookups. Rows are added from
' a checked item picker, a LabMahlol is chosen by double-clicking its cell, Delete removes a row,
' and IDNumber is renumbered whenever the row count changes. Saving checks every row and then
' passes the grid to OBJ.AddNewRowByDelete keyed on the section number; deleting flags all of the
' section's rows with Del=1. Fill_Grid is the shared reload, run after saving, after clearing and
' on every change of EiadaNo's text.
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraReports.UI
Imports System.Runtime.InteropServices

Public Class FrmLabNormalValue
    Public Property Frm_load As Long = 0
    ''' <summary>
    ''' Grid data source. Fill_Grid and btn_add_item_Click replace it with a new table rather than
    ''' changing it in place, so each replacement must be assigned to GridControl1.DataSource again.
    ''' </summary>
    Dim MyDt As New DataTable()
    Public Sub Fill_Grid()

        ' Soft-deleted rows are filtered out in all three joined tables. The inner joins drop
        ' normal values whose type or section row is missing, and each TOP(1) subquery yields one
        ' name, or NULL when no match exists.
        Dim sql_text As String = "SELECT a.*, b.EiadaTypeName, c.EiadaName, " _
                                 & "(SELECT TOP(1) LabMahlolName FROM TblLabMahlol WHERE LabMahlolNo=a.LabMahlolNo) AS LabMahlolName, " _
                                 & "(SELECT TOP(1) ItemName FROM TblItem WHERE ItemID=a.ItemID) AS ItemName " _
                                 & "FROM TblLabNormalValue a JOIN TblEiadaType b ON a.EiadaTypeNo=b.EiadaTypeNo JOIN TblEiada c ON a.EiadaNo =c.EiadaNo WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 AND ISNULL(c.Del,0)<>1 AND a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text) & " ORDER BY IDNumber"
        MyDt = OBJ.GetDataTable(sql_text)

        ' The SQL orders by IDNumber, but the view is re-sorted by ItemID and copied with ToTable,
        ' so the grid shows rows in item order. ToTable returns a new table, which is why MyDt is
        ' reassigned; RowCountChanged then renumbers IDNumber to match.
        MyDt.DefaultView.Sort = "ItemID ASC"
        MyDt = MyDt.DefaultView.ToTable
        GridControl1.DataSource = MyDt
    End Sub
    Private Sub FrmLabNormalValue_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Reuses BtnNew so the form opens cleared with the grid loaded.
        BtnNew_Click(Nothing, Nothing)

    End Sub
    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        If GridView1.RowCount = 0 Then Exit Sub
        If OBJ.ToDec(EiadaNo.Text) = 0 OrElse EiadaName.Text.Trim = "" Then
            XtraMessageBox.Show("الـرجـاء التـأكـد مـن إخـتيـار الـقـسـم أولاً", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim i As Integer = 0
        Dim itemIsEmpty As Boolean = False
        ' Stops at the first row missing a type, section, item, LabMahlol or normal value, so one
        ' incomplete row blocks the whole save. The numeric checks count on OBJ.ToDec giving 0 for
        ' an empty cell.
        For i = 0 To MyDt.Rows.Count - 1
            If OBJ.ToDec(MyDt.Rows(i)("EiadaTypeNo")) = 0 Then
                itemIsEmpty = True
                Exit For
            End If
            If OBJ.ToDec(MyDt.Rows(i)("EiadaNo")) = 0 Then
                itemIsEmpty = True
                Exit For
            End If
            If OBJ.ToDec(MyDt.Rows(i)("ItemID")) = 0 Then
                itemIsEmpty = True
                Exit For
            End If
            If OBJ.ToDec(MyDt.Rows(i)("LabMahlolNo")) = 0 Then
                itemIsEmpty = True
                Exit For
            End If
            If MyDt.Rows(i)("LabNormalValue") = "" Then
                itemIsEmpty = True
                Exit For
            End If
        Next

        If itemIsEmpty Then
            XtraMessageBox.Show("الـرجـاء التـأكـد مـن صـحـة الـبـيـانـات الـمـدخـلة أولاً", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' Hands the whole grid to OBJ.AddNewRowByDelete for the table, keyed on column EiadaNo
        ' with the current section number. ERR is treated as empty on success and as error text
        ' otherwise.
        ERR = OBJ.AddNewRowByDelete("TblLabNormalValue", "EiadaNo", OBJ.ToDec(EiadaNo.Text), "", Me, False, True, GridView1)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmLabNormalValue.BtnSave_Click", Me, MessageBoxIcon.Exclamation)
        Else
            SetUserHistory(0, OBJ.ToDec(EiadaNo.Text), "حفظ القيم الطبيعية للمعمل", "حفظ القيم الطبيعية للمعمل للقسم [ " & EiadaName.Text.Trim & " ]  عند الساعة: " & Now & " ")
        End If
        ' Reloads whether or not the save worked, so the grid shows what the database holds and
        ' unsaved edits are dropped after a failure.
        Fill_Grid()
    End Sub
    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click

        If GridView1.RowCount = 0 Then Exit Sub
        If OBJ.ToDec(EiadaNo.Text) = 0 OrElse EiadaName.Text.Trim = "" Then
            XtraMessageBox.Show("الـرجـاء التـأكـد مـن إخـتيـار الـقـسـم أولاً", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim ANS As DialogResult
        ANS = XtraMessageBox.Show("هل تريد تأكـيـد حـذف كـل الأطـباء مـن هذا القـسـم ؟", "تأكيد الـحـذف", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
        If ANS = DialogResult.No Then Exit Sub
        ' Soft delete. Every row of the section gets Del=1 plus the user, date and time, and
        ' Fill_Grid's ISNULL(a.Del,0)<>1 filter then hides them; no row is removed.
        Dim SqlTxtDel As String = "UPDATE TblLabNormalValue SET Del=1, " _
                                   & "DeleteUser=" & User & ", " _
                                   & "DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', " _
                                   & "DeleteTime='" & Format(Now, "HH:mm:ss") & "' " _
                                   & "WHERE EiadaNo=" & OBJ.ToDec(EiadaNo.Text)
        ERR = OBJ.SqlCommand(SqlTxtDel, False)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmLabNormalValue.BtnDelete_Click", Me, MessageBoxIcon.Exclamation)
        Else
            SetUserHistory(0, OBJ.ToDec(EiadaNo.Text), "حذف القيم الطبيعية للمعمل", "حذف القيم الطبيعية للمعمل للقسم [ " & EiadaName.Text.Trim & " ]  عند الساعة: " & Now & " ")
        End If
        ' Clears the form after the delete, which also reloads the grid.
        BtnNew_Click(Nothing, Nothing)

    End Sub
    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        ' If clearing changes EiadaTypeNo or EiadaNo, their TextChanged handlers also empty the
        ' section and reload, before the explicit Fill_Grid below.
        OBJ.ClearControls(Me, "CLEAR")
        EiadaTypeName.Select()
        Fill_Grid()
    End Sub
    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Dim ReportFrameInfo1 As New VelratoReportFrameInfo With {
            .Title = SilaGridPrint.TitleFromCaption(Me.Text),
            .PrintedBy = System.Convert.ToString(UserCaption),
            .PrintedAt = Now}
        ' A filter line is printed only when both the number and the trimmed name are set.
        If OBJ.ToDec(EiadaTypeNo.Text) <> 0 AndAlso EiadaTypeName.Text.Trim.Length > 0 Then ReportFrameInfo1.FilterLines.Add("نوع القسم: " & EiadaTypeName.Text.Trim)
        If OBJ.ToDec(EiadaNo.Text) <> 0 AndAlso EiadaName.Text.Trim.Length > 0 Then ReportFrameInfo1.FilterLines.Add("القسم: " & EiadaName.Text.Trim)
        SilaGridPrint.ShowPreview(Me.GridView1.GridControl, ReportFrameInfo1)
        SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ]  عند الساعة: " & Now & " ")
    End Sub
    Private Sub btn_add_item_Click(sender As Object, e As EventArgs) Handles btn_add_item.Click

        Dim Items_selected As New ArrayList()
        ' The picker lists only non-deleted items of the current section. Rows starts as the empty
        ' list and is read back after the dialog; its entries are converted with ToDec and used as
        ' item IDs.
        Dim FNew As New FrmSearchChecked With {.Query = "SELECT ItemID AS no, ItemName AS name FROM TblItem WHERE ISNULL(Del,0)<>1 AND EiadaNo=" & OBJ.ToDec(EiadaNo.Text), .Rows = Items_selected}
        FNew.ShowDialog()
        Items_selected = FNew.Rows
        If IsNothing(Items_selected) Then Exit Sub
        If Items_selected.Count = 0 Then Exit Sub
        If IsNothing(MyDt) Then Exit Sub

        ' Nothing compares against ItemIDs already in MyDt, so choosing an item already in the
        ' grid adds a second row for it. Each new row takes the form's current type and section.
        For i = 0 To Items_selected.Count - 1
            Dim r As DataRow = MyDt.NewRow()
            r("IDNumber") = 0
            ' Provisional number only; the RowCountChanged handler renumbers every row.
            r("IDNumber") = GridView1.RowCount + 1
            r("EiadaTypeNo") = 0
            r("EiadaTypeNo") = OBJ.ToDec(EiadaTypeNo.Text)
            r("EiadaTypeName") = ""
            r("EiadaTypeName") = EiadaTypeName.Text.Trim
            r("EiadaNo") = 0
            r("EiadaNo") = OBJ.ToDec(EiadaNo.Text)
            r("EiadaName") = ""
            r("EiadaName") = EiadaName.Text.Trim
            r("ItemID") = 0
            r("ItemID") = OBJ.ToDec(Items_selected(i))
            r("ItemName") = ""
            ' Runs one lookup query per selected item.
            Dim item_name As String = OBJ.GetValue("SELECT ItemName FROM TblItem WHERE ItemID=" & OBJ.ToDec(Items_selected(i)), "ItemName")
            r("ItemName") = item_name
            ' LabMahlol and value stay empty, so save validation rejects these rows until both are
            ' filled in.
            r("LabMahlolNo") = 0
            r("LabMahlolName") = ""
            r("LabNormalValue") = ""
            MyDt.Rows.Add(r)
        Next
        ' Same re-sort and copy as Fill_Grid, so the added rows move into item order.
        MyDt.DefaultView.Sort = "ItemID ASC"
        MyDt = MyDt.DefaultView.ToTable
        GridControl1.RefreshDataSource()
        GridControl1.DataSource = MyDt
        BtnSave.Select()

    End Sub

    Private Sub EiadaTypeName_ButtonClick(sender As System.Object, e As ButtonPressedEventArgs) Handles EiadaTypeName.ButtonClick
        ' The editor's delete button is routed to KeyDown as a Delete key, which clears both name
        ' and number. Marking the click lets the Click handler that follows skip opening the
        ' picker.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaTypeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        Dim FNew As New FrmSearch
        FNew.Query = "SELECT EiadaTypeNo AS i, EiadaTypeNo AS no, EiadaTypeName AS name FROM TblEiadaType WHERE ISNULL(Del,0)<>1"
        FNew.GridView1.Columns.ColumnByName("colName").Caption = "نـوع الـقـسـم"
        FNew.ShowDialog()
        ' A ReturnedNo of 0 means nothing was chosen, so the current selection is kept.
        If FNew.ReturnedNo = 0 Then Exit Sub
        ' Setting the type number fires its TextChanged, which empties the section, so a section
        ' must be picked after its type.
        EiadaTypeNo.Text = FNew.ReturnedNo
        EiadaTypeName.Text = FNew.ReturnedName
    End Sub
    Private Sub EiadaTypeName_KeyDown(sender As Object, e As KeyEventArgs) Handles EiadaTypeName.KeyDown
        ' Enter on an empty box, Up or Down opens the picker. Back or Delete clears both fields
        ' only when the editor is not in Standard style, where typed text would be edited instead.
        If (e.KeyCode = Keys.Enter And EiadaTypeName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EiadaTypeName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso EiadaTypeName.Properties.TextEditStyle <> TextEditStyles.Standard Then
            EiadaTypeName.Text = ""
            EiadaTypeNo.Text = ""
        End If
    End Sub
    Private Sub EiadaTypeName_Click(sender As Object, e As EventArgs) Handles EiadaTypeName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        ' A click that was already handled as a delete-button press is consumed here, so the
        ' picker does not open.
        If EiadaTypeName.Properties.TextEditStyle <> TextEditStyles.Standard Then EiadaTypeName_ButtonClick(Nothing, Nothing)
    End Sub
    Private Sub EiadaName_ButtonClick(sender As System.Object, e As ButtonPressedEventArgs) Handles EiadaName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        ' No section lookup until a type is chosen; the picker lists only sections of that type.
        If OBJ.ToDec(EiadaTypeNo.Text) = 0 Then Exit Sub
        Dim FNew As New FrmSearch
        FNew.Query = "SELECT EiadaNo AS i, EiadaNo AS no, EiadaName AS name FROM TblEiada WHERE ISNULL(Del,0)<>1 AND EiadaTypeNo=" & OBJ.ToDec(EiadaTypeNo.Text)
        FNew.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـقـسـم"
        FNew.ShowDialog()
        If FNew.ReturnedNo = 0 Then Exit Sub
        ' Setting EiadaNo fires its TextChanged, which reloads the grid for the new section.
        EiadaNo.Text = FNew.ReturnedNo
        EiadaName.Text = FNew.ReturnedName
    End Sub
    Private Sub EiadaName_KeyDown(sender As Object, e As KeyEventArgs) Handles EiadaName.KeyDown
        If (e.KeyCode = Keys.Enter And EiadaName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EiadaName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso EiadaName.Properties.TextEditStyle <> TextEditStyles.Standard Then
            EiadaName.Text = ""
            EiadaNo.Text = ""
        End If
    End Sub
    Private Sub EiadaName_Click(sender As Object, e As EventArgs) Handles EiadaName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If EiadaName.Properties.TextEditStyle <> TextEditStyles.Standard Then EiadaName_ButtonClick(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' A section belongs to one type, so any type change drops the chosen section.
    ''' </summary>
    Private Sub EiadaTypeNo_TextChanged(sender As Object, e As EventArgs) Handles EiadaTypeNo.TextChanged
        EiadaNo.Text = ""
        EiadaName.Text = ""
    End Sub
    ''' <summary>
    ''' Runs on every change, including clearing, so an empty section also reloads the grid.
    ''' </summary>
    Private Sub EiadaNo_TextChanged(sender As Object, e As EventArgs) Handles EiadaNo.TextChanged
        Fill_Grid()
    End Sub
    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Dim ee As DXMouseEventArgs = TryCast(e, DXMouseEventArgs)
        ' The hit test ignores double-clicks outside data rows; among row cells, only the
        ' LabMahlolName column opens a picker.
        Dim info As GridHitInfo = TryCast(sender, GridView).CalcHitInfo(ee.Location)
        If Not info.InRow Then Exit Sub

        If (If(info.Column Is Nothing, "N/A", info.Column.Name) = colLabMahlolName.Name) Then
            Dim FNew As New FrmSearch
            FNew.Query = "SELECT LabMahlolNo AS i, LabMahlolNo AS no, LabMahlolName AS name FROM TblLabMahlol a WHERE ISNULL(a.Del,0)<>1"
            FNew.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـمـحـلول"
            FNew.ShowDialog()
            If FNew.ReturnedNo = 0 Then Exit Sub
            ' Writes both the number and the name into the focused row; the nonzero LabMahlolNo is
            ' what save validation checks.
            GridView1.SetFocusedRowCellValue(colLabMahlolNo, FNew.ReturnedNo)
            GridView1.SetFocusedRowCellValue(colLabMahlolName, FNew.ReturnedName)
            Exit Sub
        End If

    End Sub
    Private Sub GridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridView1.KeyDown
        If e.KeyCode = Keys.Delete Then
            ' The row is deleted through the grid, and AcceptChanges then drops it from MyDt for
            ' good. A row left in Deleted state would throw when the save loop reads its values.
            GridView1.DeleteRow(GridView1.FocusedRowHandle)
            MyDt.AcceptChanges()
        End If
    End Sub
    Private Sub GridView1_RowCountChanged(sender As Object, e As EventArgs) Handles GridView1.RowCountChanged
        ' Renumbers IDNumber as 1 to n in display order after every add or delete; deleting the
        ' second of three rows leaves the numbers 1 and 2.
        For r = 0 To GridView1.RowCount - 1
            GridView1.SetRowCellValue(r, G_IDNumber, r + 1)
        Next
    End Sub
    Private Sub FrmCompany_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' F10 and F11 both save, F12 deletes, F1 clears and F2 prints.
        If e.KeyCode = Keys.F10 Then
            BtnSave_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F11 Then
            BtnSave_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F12 Then
            BtnDelete_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F1 Then
            BtnNew_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F2 Then
            BtnPrint_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Escape AndAlso e.Modifiers = 0 AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Me.Close()
        End If
    End Sub
End Class
