' Links doctors to a department and keeps the list in TblDocEiada, with MyDt as the one table that
' the grid shows and edits. The user picks a department type, then a department, each through a
' FrmSearch dialog. Setting EiadaNo fires its TextChanged, which reloads MyDt from the database
' through Fill_Grid. btn_add_doc appends unsaved rows for doctors chosen in FrmSearchChecked.
' BtnSave checks the rows and passes the whole grid to OBJ.AddNewRowByDelete, keyed by EiadaNo.
' BtnDelete marks every row of the department as deleted. Both then reload the grid.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Public Class FrmDocEiada

#Region "Class Scope Declarations"
    Private _Frm_load As Long = 0
    ''' <summary>
    ''' The grid's data source. Fill_Grid swaps in a new table, so rows added or removed but not yet
    ''' saved are lost whenever Fill_Grid runs: after a department change, a save, a delete or New.
    ''' </summary>
    Private MyDt As DataTable = New DataTable
#End Region

#Region "Class Properties"
    Public Property Frm_load() As Long
        Get
            Return Me._Frm_load
        End Get
        Set(ByVal value As Long)
            Me._Frm_load = value
        End Set
    End Property
    Public Sub Fill_Grid()
        ' A row is listed only if neither it nor its joined type, department or doctor has Del =
        ' 1; a NULL Del counts as 0. ItemName comes from the first matching TblItem row by ItemID
        ' and is NULL when none matches.
        Dim sql As String = "SELECT a.*, b.EiadaTypeName, c.EiadaName, d.DocName, (SELECT TOP(1) ItemName FROM TblItem WHERE ItemID=a.ItemID) AS ItemName FROM TblDocEiada a JOIN TblEiadaType b ON a.EiadaTypeNo=b.EiadaTypeNo JOIN TblEiada c ON a.EiadaNo =c.EiadaNo JOIN TblDoctor d ON a.DocNo =d.DocNo WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 AND ISNULL(c.Del,0)<>1 AND ISNULL(d.Del,0)<>1 AND a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text) & " ORDER BY IDNumber"
        MyDt = OBJ.GetDataTable(sql)
        GridControl1.DataSource = MyDt
    End Sub
#End Region

#Region "Ribbon Bar Controls Events"
    ''' <summary>
    ''' Opens the form in the same cleared state as the New button, with the grid loaded for
    ''' whatever EiadaNo holds after clearing.
    ''' </summary>
    Private Sub FrmDocEiada_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        BtnNew_Click(Nothing, Nothing)
    End Sub
    Private Sub BtnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        ' An empty grid is never saved, so removing every row with the Delete key and saving
        ' changes nothing; clearing a department needs BtnDelete.
        If GridView1.RowCount = 0 Then Exit Sub
        If OBJ.ToDec(EiadaNo.Text) = 0 OrElse EiadaName.Text.Trim = "" Then
            XtraMessageBox.Show("الـرجـاء التـأكـد مـن إخـتيـار الـقـسـم أولاً", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' IsOK is set True when a row has a zero type, department or doctor number, so True here
        ' blocks the save.
        Dim IsOK As Boolean = False
        For i As Integer = 0 To MyDt.Rows.Count - 1
            If OBJ.ToDec(MyDt.Rows(i)("EiadaTypeNo")) = 0 Then
                IsOK = True
                Exit For
            ElseIf OBJ.ToDec(MyDt.Rows(i)("EiadaNo")) = 0 Then
                IsOK = True
                Exit For
            ElseIf OBJ.ToDec(MyDt.Rows(i)("DocNo")) = 0 Then
                IsOK = True
                Exit For
            End If
        Next
        If IsOK = True Then
            XtraMessageBox.Show("الـرجـاء التـأكـد مـن صـحـة الـبـيـانـات الـمـدخـلة أولاً", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' Hands over the table name, the key column EiadaNo, the current department number, the
        ' form and GridView1; an empty returned string counts as success.
        ERR = OBJ.AddNewRowByDelete("TblDocEiada", "EiadaNo", OBJ.ToDec(EiadaNo.Text), "", Me, False, True, GridView1)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmDocEiada.BtnSave_Click", Me, MessageBoxIcon.Warning)
        Else
            Call SetUserHistory(0, OBJ.ToDec(EiadaNo.Text), "حفظ أطباء القسم", "حفظ أطباء القسم [ " & Me.EiadaName.Text.Trim & " ]  عند الساعة: " & Now & " ")
        End If
        ' Reloads from the database whether or not the save succeeded, so after a failure the grid
        ' shows what is stored, not what was typed.
        Fill_Grid()
    End Sub
    Private Sub BtnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDelete.Click
        If GridView1.RowCount = 0 Then Exit Sub
        If OBJ.ToDec(EiadaNo.Text) = 0 OrElse EiadaName.Text.Trim = "" Then
            XtraMessageBox.Show("الـرجـاء التـأكـد مـن إخـتيـار الـقـسـم أولاً", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' Button2 (No) is the default, so pressing Enter at this prompt cancels the delete.
        If XtraMessageBox.Show("هل تريد تأكـيـد حـذف كـل الأطـباء مـن هذا القـسـم ؟", "تأكيد الـحـذف", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No Then Exit Sub
        ' A soft delete of every doctor row in the department; the user number and the date and
        ' time, as separate strings, are written with Del = 1, and Fill_Grid's Del filter then
        ' hides the rows.
        Dim sql As String = "UPDATE TblDocEiada SET Del=1, DeleteUser=" & User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE EiadaNo=" & OBJ.ToDec(EiadaNo.Text)
        ERR = OBJ.SqlCommand(sql, False)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmDocEiada.BtnDelete_Click", Me, MessageBoxIcon.Warning)
        Else
            Call SetUserHistory(0, OBJ.ToDec(EiadaNo.Text), "حذف أطباء القسم", "حذف أطباء القسم [ " & Me.EiadaName.Text.Trim & " ]  عند الساعة: " & Now & " ")
        End If
        ' Clears the selection and reloads, so the form returns to its opening state.
        BtnNew_Click(Nothing, Nothing)
    End Sub
    Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnNew.Click
        OBJ.ClearControls(Me, "CLEAR")
        EiadaTypeName.Select()
        Fill_Grid()
    End Sub
    Private Sub BtnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPrint.Click
        Dim printInfo As New VelratoReportFrameInfo With {.Title = SilaGridPrint.TitleFromCaption(Me.Text), .PrintedBy = Convert.ToString(UserCaption), .PrintedAt = Now}
        ' A filter line is printed only when both the number and the name are filled, so a
        ' half-cleared picker adds nothing.
        If OBJ.ToDec(EiadaTypeNo.Text) <> 0 AndAlso EiadaTypeName.Text.Trim.Length > 0 Then
            printInfo.FilterLines.Add("نوع القسم: " & EiadaTypeName.Text.Trim)
        End If
        If OBJ.ToDec(EiadaNo.Text) <> 0 AndAlso EiadaName.Text.Trim.Length > 0 Then
            printInfo.FilterLines.Add("القسم: " & EiadaName.Text.Trim)
        End If
        SilaGridPrint.ShowPreview(GridView1.GridControl, printInfo)
        Call SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ]  عند الساعة: " & Now & " ")
    End Sub
    Private Sub btn_add_doc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_add_doc.Click
        Dim ListSent As New ArrayList
        ' The dialog receives and returns the chosen doctor numbers through its Rows property;
        ' ListSent holds the returned list after the dialog closes.
        Dim F As New FrmSearchChecked : F.Rows = ListSent : F.ShowDialog() : ListSent = F.Rows
        If IsNothing(ListSent) OrElse ListSent.Count = 0 OrElse IsNothing(MyDt) Then Exit Sub
        For i As Integer = 0 To ListSent.Count - 1
            Dim isexist As Boolean = False
            ' A new row is built before the duplicate check and is simply dropped if the doctor is
            ' already listed.
            Dim drow As DataRow = MyDt.NewRow
            ' Each chosen row is added to MyDt before the next one is checked. A doctor already in
            ' the grid, saved or just added, is skipped, and so is a second copy in the same
            ' selection.
            For Each r As DataRow In MyDt.Rows
                If r("DocNo") = OBJ.ToDec(ListSent(i)) Then
                    isexist = True
                    Exit For
                End If
            Next
            If isexist = False Then
                drow("IDNumber") = 0
                ' This number is only provisional: with three rows shown it is 4, and
                ' RowCountChanged renumbers every row again anyway.
                drow("IDNumber") = CInt(GridView1.RowCount + 1)
                drow("EiadaTypeNo") = 0
                drow("EiadaTypeNo") = OBJ.ToDec(EiadaTypeNo.Text)
                drow("EiadaTypeName") = ""
                drow("EiadaTypeName") = EiadaTypeName.Text.Trim
                drow("EiadaNo") = 0
                drow("EiadaNo") = OBJ.ToDec(EiadaNo.Text)
                drow("EiadaName") = ""
                drow("EiadaName") = EiadaName.Text.Trim
                drow("DocNo") = 0
                drow("DocNo") = OBJ.ToDec(ListSent(i))
                drow("DocName") = ""
                ' The doctor's name is looked up only among doctors whose Del is not 1.
                drow("DocName") = OBJ.GetValue("SELECT DocName FROM TblDoctor WHERE DocNo=" & OBJ.ToDec(ListSent(i)) & " AND ISNULL(Del,0)<>1", "DocName")
                ' The department's first item with IsKashf = 1 becomes the row's default service.
                ' Double-clicking the ItemName cell can change it later.
                Dim Dt As DataTable = OBJ.GetDataTable("SELECT TOP(1) ItemID, ItemName FROM TblItem WHERE EiadaNo=" & OBJ.ToDec(EiadaNo.Text) & " AND IsKashf=1")
                If Not IsNothing(Dt) AndAlso Dt.Rows.Count > 0 Then
                    drow("ItemID") = 0
                    drow("ItemID") = OBJ.ToDec(Dt.Rows(0)("ItemID"))
                    drow("ItemName") = 0
                    drow("ItemName") = Dt.Rows(0)("ItemName")
                Else
                    drow("ItemID") = 0
                    drow("ItemName") = ""
                End If
                MyDt.Rows.Add(drow)
            End If
        Next
        ' Rebinding makes the grid show the appended rows; they exist only in MyDt until BtnSave
        ' runs.
        GridControl1.RefreshDataSource()
        GridControl1.DataSource = MyDt
        BtnSave.Select()
    End Sub
#End Region

#Region "Class Controls Events"
    Private Sub EiadaTypeName_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EiadaTypeName.ButtonClick
        ' The editor's delete button acts as a Delete key press. The click is marked so that the
        ' Click handler that follows does not reopen the search.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaTypeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If
        Dim F As New FrmSearch
        F.Query = "SELECT EiadaTypeNo AS i, EiadaTypeNo AS no, EiadaTypeName AS name FROM TblEiadaType WHERE ISNULL(Del,0)<>1"
        F.GridView1.Columns.ColumnByName("colName").Caption = "نـوع الـقـسـم"
        F.ShowDialog()
        ' A ReturnedNo of 0 means nothing was chosen, and both fields keep their values.
        If F.ReturnedNo <> 0 Then
            ' Setting the type number fires EiadaTypeNo_TextChanged, which clears the department
            ' and so reloads the grid.
            EiadaTypeNo.Text = F.ReturnedNo
            EiadaTypeName.Text = F.ReturnedName
        End If
    End Sub
    Private Sub EiadaTypeName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EiadaTypeName.KeyDown
        ' Enter on an empty editor, or either arrow key, opens the search dialog.
        If (e.KeyCode = Keys.Enter And EiadaTypeName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EiadaTypeName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) Then
            ' TextEditStyle is an enum used as a Boolean here, so the fields are cleared only when
            ' its value is nonzero.
            If EiadaTypeName.Properties.TextEditStyle Then
                EiadaTypeName.Text = ""
                EiadaTypeNo.Text = ""
            End If
        End If
    End Sub
    Private Sub EiadaTypeName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EiadaTypeName.Click
        ' Returns early for the click that follows a delete-button press, so clearing the field
        ' does not also open the search.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        If EiadaTypeName.Properties.TextEditStyle Then EiadaTypeName_ButtonClick(Nothing, Nothing)
    End Sub
    Private Sub EiadaName_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EiadaName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If
        ' The department list is filtered by type, so nothing opens until a type is chosen.
        If OBJ.ToDec(EiadaTypeNo.Text) = 0 Then Exit Sub
        Dim F As New FrmSearch
        F.Query = "SELECT EiadaNo AS i, EiadaNo AS no, EiadaName AS name FROM TblEiada WHERE ISNULL(Del,0)<>1 AND EiadaTypeNo=" & OBJ.ToDec(EiadaTypeNo.Text)
        F.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـقـسـم"
        F.ShowDialog()
        If F.ReturnedNo <> 0 Then
            ' Setting EiadaNo fires EiadaNo_TextChanged and Fill_Grid, so the grid switches to
            ' this department's saved rows and drops any unsaved additions.
            EiadaNo.Text = F.ReturnedNo
            EiadaName.Text = F.ReturnedName
        End If
    End Sub
    Private Sub EiadaName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EiadaName.KeyDown
        If (e.KeyCode = Keys.Enter And EiadaName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EiadaName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) Then
            If EiadaName.Properties.TextEditStyle Then
                EiadaName.Text = ""
                EiadaNo.Text = ""
            End If
        End If
    End Sub
    Private Sub EiadaName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EiadaName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        If EiadaName.Properties.TextEditStyle Then EiadaName_ButtonClick(Nothing, Nothing)
    End Sub
    Private Sub EiadaTypeNo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EiadaTypeNo.TextChanged
        ' The service column is shown only when the type number is 1; the stored ItemID is kept
        ' either way.
        If OBJ.ToDec(EiadaTypeNo.Text) = 1 Then
            GridView1.Columns.ColumnByName("colItemName").Visible = True
            GridView1.BestFitColumns()
        Else
            GridView1.Columns.ColumnByName("colItemName").Visible = False
            GridView1.BestFitColumns()
        End If
        ' Clearing EiadaNo fires its TextChanged too, so the grid reloads with no department
        ' chosen.
        EiadaNo.Text = ""
        EiadaName.Text = ""
    End Sub
    Private Sub EiadaNo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EiadaNo.TextChanged
        Fill_Grid()
    End Sub
    Private Sub GridView1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GridView1.DoubleClick
        Dim ea As DevExpress.Utils.DXMouseEventArgs = TryCast(e, DevExpress.Utils.DXMouseEventArgs)
        Dim info As GridHitInfo = TryCast(sender, GridView).CalcHitInfo(ea.Location)
        If info.InRow Then
            ' A click outside any column gives "N/A", which matches no case and does nothing.
            Select Case If(info.Column Is Nothing, "N/A", info.Column.Name)
                Case "colItemName"
                    Dim F As New FrmSearch
                    ' Lists only services of the current department that have IsKashf = 1. The
                    ' choice is written to the focused row, which the double-click has just
                    ' focused.
                    F.Query = "SELECT ItemID AS i, ItemID AS no, ItemName AS name FROM TblItem a WHERE EiadaNo=" & OBJ.ToDec(EiadaNo.Text) & " AND IsKashf=1"
                    F.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـخـدمـة"
                    F.ShowDialog()
                    If F.ReturnedNo <> 0 Then
                        GridView1.SetFocusedRowCellValue(colItemID, F.ReturnedNo)
                        GridView1.SetFocusedRowCellValue(colItemName, F.ReturnedName)
                    End If
            End Select
        End If
    End Sub
    Private Sub GridView1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GridView1.KeyDown
        If e.KeyCode = Keys.Delete Then
            ' AcceptChanges right after DeleteRow removes the row from MyDt outright. The database
            ' changes only when BtnSave passes the remaining rows.
            GridView1.DeleteRow(GridView1.FocusedRowHandle)
            MyDt.AcceptChanges()
        End If
    End Sub
    Private Sub GridView1_RowCountChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GridView1.RowCountChanged
        ' Renumbers IDNumber as 1 to n in view order after any add or delete; for example,
        ' deleting the second of three rows leaves rows numbered 1 and 2.
        For i As Integer = 0 To GridView1.RowCount - 1
            GridView1.SetRowCellValue(i, G_IDNumber, (i + 1))
        Next
    End Sub
    ''' <summary>
    ''' F10 and F11 both save, F12 deletes the whole department list, F1 clears, and F2 prints; each
    ''' shortcut runs the matching button handler with no sender.
    ''' </summary>
    Private Sub FrmCompany_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F10 Then
            BtnSave_Click(Nothing, Nothing)
            Exit Sub
        End If
        If e.KeyCode = Keys.F11 Then
            BtnSave_Click(Nothing, Nothing)
            Exit Sub
        End If
        If e.KeyCode = Keys.F12 Then
            BtnDelete_Click(Nothing, Nothing)
            Exit Sub
        End If
        If e.KeyCode = Keys.F1 Then
            BtnNew_Click(Nothing, Nothing)
            Exit Sub
        End If
        If e.KeyCode = Keys.F2 Then
            BtnPrint_Click(Nothing, Nothing)
            Exit Sub
        End If
        ' Esc closes only with no modifier keys and only when VelratoEscClose allows it.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Me.Close()
            Exit Sub
        End If
    End Sub
#End Region

End Class
