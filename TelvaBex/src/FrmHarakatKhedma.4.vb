' Prints a grouped report of service movement rows and runs the lookup editors for saving user,
' service item and department type that feed its filters. The print handler turns the filter
' controls into a SQL condition string and runs a query grouped by department and item. It fills
' the report's total, discount and caption parameters, shows the report modally and then logs the
' print. Each lookup works the same way: its button opens FrmSearch and stores the chosen number
' beside the name, Back or Delete clears both, and Click or the arrow keys reopen the search.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports ZaldaTor.Core

Partial Public Class FrmHarakatKhedma
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Buttom Print_2_Kheedma>"
    ''' <summary>
    ''' Each filter is added only when its control holds a value, so any editor whose value ToDec
    ''' turns into 0 adds no condition.
    ''' </summary>
    Private Sub BtnPrint_2_Click(sender As System.Object, e As System.EventArgs) Handles BtnPrint_2.Click
        Dim sqlWhere As String = ""
        ' The user filter reads Tag rather than Text, because the user lookup stores the number in
        ' Tag and shows the name in Text.
        If OBJ.ToDec(SaveUserName.Tag) <> 0 Then
            sqlWhere &= " AND b.SaveUser=" & OBJ.ToDec(SaveUserName.Tag) & " "
        End If
        If OBJ.ToDec(EiadaTypeNo.Text) <> 0 Then
            sqlWhere &= " AND a.EiadaTypeNo=" & OBJ.ToDec(EiadaTypeNo.Text)
        End If
        If OBJ.ToDec(EiadaNo.Text) <> 0 Then
            sqlWhere &= " AND a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text)
        End If
        If OBJ.ToDec(DocNo.Text) <> 0 Then
            sqlWhere &= " AND a.DocNo =" & OBJ.ToDec(DocNo.Text)
        End If
        If CmbAlfatra.SelectedIndex > 0 Then
            ' Index 0 of the period combo means no filter. Quotes are doubled so the chosen text
            ' stays inside the N'...' literal.
            sqlWhere &= " AND b.VisitFatra=N'" & CmbAlfatra.Text.Trim.Replace("'", "''") & "'"
        End If
        If CmbPayMethod.SelectedIndex > 0 Then
            ' PayMethod is compared to the combo index minus one, so entry 1 matches 0 and entry 2
            ' matches 1; entry 0 means no filter.
            sqlWhere &= " AND b.PayMethod=" & CmbPayMethod.SelectedIndex - 1
        End If
        ' The query is narrowed only when exactly one of the two boxes is checked; both checked or
        ' neither leaves private and company rows together.
        If ch_private.Checked = True And ch_company.Checked = False Then
            sqlWhere &= " AND (b.ChPrivate=1 AND b.ChCompany=0)"
        ElseIf ch_company.Checked = True And ch_private.Checked = False Then
            sqlWhere &= " AND (b.ChPrivate=0 AND b.ChCompany=1)"
        End If
        If OBJ.ToDec(ItemID.Text) <> 0 Then
            sqlWhere &= " AND a.ItemID=" & OBJ.ToDec(ItemID.Text)
        End If

        ' Any invoice bound clears both date editors, so the date test below adds nothing. For
        ' example, 100 to 150 keeps FatoraID 100 through 150 inclusive, whatever dates were
        ' entered, and the cleared dates stay cleared on the form.
        If OBJ.ToDec(from_fat.Text) <> 0 And OBJ.ToDec(to_fat.Text) <> 0 Then
            FromDate.EditValue = Nothing
            ToDate.EditValue = Nothing
            sqlWhere &= " AND a.FatoraID>=" & OBJ.ToDec(from_fat.Text) & " AND a.FatoraID<=" & OBJ.ToDec(to_fat.Text)
        ElseIf OBJ.ToDec(from_fat.Text) <> 0 Then
            FromDate.EditValue = Nothing
            ToDate.EditValue = Nothing
            sqlWhere &= " AND a.FatoraID>=" & OBJ.ToDec(from_fat.Text)
        ElseIf OBJ.ToDec(to_fat.Text) <> 0 Then
            FromDate.EditValue = Nothing
            ToDate.EditValue = Nothing
            sqlWhere &= " AND a.FatoraID<=" & OBJ.ToDec(to_fat.Text)
        End If
        ' A date range applies only when both ends are set, compared as yyyy-MM-dd strings with an
        ' inclusive BETWEEN.
        If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then
            sqlWhere &= " AND b.SaveDate BETWEEN'" & Format(FromDate.EditValue, "yyyy-MM-dd") & "' AND '" & Format(ToDate.EditValue, "yyyy-MM-dd") & "' "
        End If
        If OBJ.ToDec(TreeCostID.Text) <> 0 Then
            sqlWhere &= " AND a.TreeCostID=" & OBJ.ToDec(TreeCostID.Text)
        End If
        If OBJ.ToDec(SickNo.Text) <> 0 Then
            sqlWhere &= " AND e.SickNo =" & OBJ.ToDec(SickNo.Text)
        End If
        If FatoraNote.Text.Trim <> "" Then
            sqlWhere &= " AND b.FatoraNote=N'" & FatoraNote.Text.Trim.Replace("'", "''") & "'"
        End If
        ' The shift condition comes from CmbShift and is written against alias b, the TblKhedma
        ' side of the join.
        sqlWhere &= VelratoHospitalShiftGuard.BuildShiftFilter(CmbShift, "b")

        ' FORMAT returns the aggregates as text, which is why the totals further down convert each
        ' value back with Convert.ToDecimal.
        Dim SqlCols As String = "SELECT c.EiadaName, a.ItemID, a.ItemName, FORMAT(SUM(a.Kmia), '0.000') AS Kmia, FORMAT(AVG(a.CurrSar), 'n3') AS CurrSar, FORMAT(SUM(a.Sum), 'n3') AS Sum "
        Dim SqlFrom As String = "FROM TblFatoraHaraka a JOIN TblKhedma b ON a.FatoraID=b.FatoraID JOIN TblEiada c ON a.EiadaNo =c.EiadaNo JOIN TblSick e ON b.SickNo =e.SickNo "
        ' Rows are always limited to fat_khedma lines, one VisitType value is excluded, and a NULL
        ' HideRow counts as visible.
        Dim SqlWhr As String = "WHERE a.HospitalInfo=N'fat_khedma' " & sqlWhere & " AND VisitType<>N'حجز مبدئي' AND (a.HideRow=0 OR a.HideRow IS NULL) "
        ' Grouping by department name as well as item means an item sold under two departments
        ' prints as two lines, all ordered by item name.
        Dim sql As String = SqlCols & SqlFrom & SqlWhr & "GROUP BY c.EiadaName, a.ItemID, a.ItemName ORDER BY a.ItemName"
        Dim dt As DataTable = OBJ.GetDataTable(sql)
        ' With no matching rows the handler returns, so no report is shown and no history entry is
        ' written.
        If dt.Rows.Count = 0 Then Exit Sub
        'خاص بنتائج الاشعة بحيث يتم تغيير أسم الطبيب في حالة تحليل عينة اذ تكون قيمتة بدون وكذلك اسم الشركة في حالة كانت قيمتة null 
        For i As Integer = 0 To MyDt.Rows.Count - 1
            If IsDBNull(MyDt.Rows(i)("DocName")) Then
                MyDt.Rows(i)("DocName") = "بدون"
            End If
            If IsDBNull(MyDt.Rows(i)("ComName")) Then
                MyDt.Rows(i)("ComName") = "-"
            End If
        Next
        'خاص بنتائج الاشعة بحيث يتم تغيير أسم الطبيب في حالة تحليل عينة اذ تكون قيمتة بدون وكذلك اسم الشركة في حالة كانت قيمتة null

        Dim rpt As New Rpt_harakat_khedma_group
        VelratoReportBranding.ApplyFooter(rpt)
        rpt.DataSource = dt
        rpt.Parameters("SumTotal").Value = OBJ.ToDec(dt.AsEnumerable().Sum(Function(x) Convert.ToDecimal(x("Sum"))), "n3")
        rpt.Parameters("SumKmia").Value = OBJ.ToDec(dt.AsEnumerable().Sum(Function(x) Convert.ToDecimal(x("Kmia"))), "n3")
        ' The discount total comes from the rows in GridView1, not from the query. ToTable(True,
        ' ...) keeps distinct FatoraID/Alkhasm pairs, so an invoice spread over three grid rows
        ' with Alkhasm 5 adds 5, not 15.
        Dim dt2 As DataTable = OBJ.GetDtFromGridView(GridView1)
        dt2.DefaultView.Sort = "FatoraID DESC"
        dt2 = dt2.DefaultView.ToTable(True, "FatoraID", "Alkhasm")
        rpt.Parameters("SumAlkhasm").Value = OBJ.ToDec(dt2.AsEnumerable().Sum(Function(x) Convert.ToDecimal(x("Alkhasm"))), "n3")
        rpt.Parameters("UserName").Value = User
        ' The caption repeats the filter chain with the same tests, joining each active filter's
        ' label with a pipe.
        Dim title As String = ""
        If OBJ.ToDec(SaveUserName.Tag) <> 0 Then
            title &= " | اسم المستخدم: " & SaveUserName.Text
        End If
        If OBJ.ToDec(EiadaTypeNo.Text) <> 0 Then
            title &= " | نوع القسم : " & EiadaTypeName.Text
        End If
        If OBJ.ToDec(EiadaNo.Text) <> 0 Then
            title &= " | اسم القسم : " & EiadaName.Text
        End If
        If OBJ.ToDec(DocNo.Text) <> 0 Then
            title &= " | اسم الدكتور : " & DocName.Text
        End If
        If CmbAlfatra.SelectedIndex > 0 Then
            title &= " | الفترة : " & CmbAlfatra.Text
        End If
        If CmbPayMethod.SelectedIndex > 0 Then
            title &= " | طريقة الدفع : " & CmbPayMethod.Text
        End If
        If ch_private.Checked = True And ch_company.Checked = False Then
            title &= " | نوع المعاملة : خاص"
        ElseIf ch_company.Checked = True And ch_private.Checked = False Then
            title &= " | نوع المعاملة : شركة"
        End If
        If OBJ.ToDec(ItemID.Text) <> 0 Then
            title &= " | اسم الخدمة : " & ItemName.Text
        End If
        If OBJ.ToDec(from_fat.Text) <> 0 And OBJ.ToDec(to_fat.Text) <> 0 Then
            title &= " | من فاتورة: " & OBJ.ToDec(from_fat.Text) & " إلي فاتورة: " & OBJ.ToDec(to_fat.Text)
        ElseIf OBJ.ToDec(from_fat.Text) <> 0 Then
            title &= " | من فاتورة: " & OBJ.ToDec(from_fat.Text)
        ElseIf OBJ.ToDec(to_fat.Text) <> 0 Then
            FromDate.EditValue = Nothing
            ToDate.EditValue = Nothing
            title &= " | إلي فاتورة: " & OBJ.ToDec(to_fat.Text)
        End If
        ' The date part appears only when no invoice bound was given, because the invoice branches
        ' above cleared both dates.
        If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then
            title &= " | من تاريخ: " & Format(FromDate.EditValue, "yyyy-MM-dd") & " إلي تاريخ: " & Format(ToDate.EditValue, "yyyy-MM-dd")
        End If
        If OBJ.ToDec(TreeCostID.Text) <> 0 Then
            title &= " | مركز التكلفة : " & TreeCostName.Text
        End If
        If OBJ.ToDec(SickNo.Text) <> 0 Then
            title &= " | اسم المريض : " & SickName.Text
        End If
        If FatoraNote.Text.Trim <> "" Then
            title &= " | ملاحظة الفاتورة : " & FatoraNote.Text.Trim
        End If
        rpt.Parameters("titel").Value = title
        ' The document is built before it is handed to the viewer. ShowDialog blocks, so the
        ' history entry is written only after the preview closes.
        rpt.CreateDocument()
        FrmReport.docViewer.DocumentSource = rpt
        FrmReport.docViewer.Refresh()
        FrmReport.ShowDialog()
        SetUserHistory(0, 0, "طباعة تقرير مجمع", "طباعة [ " & Me.Text & " المجمع ]  عند الساعة: " & Now() & " ")
    End Sub
#End Region

#Region "SaveUserNo"

    ''' <summary>
    ''' The editor's delete button is routed through KeyDown with Delete, so clearing is done in one
    ''' place. MarkDeleteButtonClick lets the Click that follows skip reopening the search.
    ''' </summary>
    Private Sub SaveUserName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles SaveUserName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            SaveUserName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        Dim Fr As New FrmSearch()
        ' Only users with IsReception=1 are offered, each with a group name taken by a TOP(1)
        ' subquery on TblSecurity.
        Fr.Query = "SELECT UserNo AS i, UserNo AS no, UserName AS name, (SELECT TOP(1) GroupName FROM TblSecurity WHERE a.GroupNo=GroupNo) As colCol5 FROM TblUser a WHERE IsReception=1"
        Fr.GridView1.Columns.ColumnByName("colName").Caption = "اسم المستخدم"
        Fr.GridView1.Columns.ColumnByName("colCol5").Visible = True
        Fr.GridView1.Columns.ColumnByName("colCol5").Caption = "اسم المجموعة"
        Fr.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
        Fr.ShowDialog()
        ' A returned number of 0 means nothing was picked, and the previous selection stays.
        If Fr.ReturnedNo <> 0 Then
            SaveUserName.Tag = Fr.ReturnedNo
            SaveUserName.Text = Fr.ReturnedName
        End If
    End Sub
    Private Sub SaveUserName_KeyDown(sender As Object, e As KeyEventArgs) Handles SaveUserName.KeyDown
        ' Enter opens the search only when the editor is blank, while Up and Down always open it.
        If (e.KeyCode = Keys.Enter And SaveUserName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            SaveUserName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso SaveUserName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            SaveUserName.Tag = 0
            SaveUserName.Text = ""
        End If
    End Sub
    Private Sub SaveUserName_Click(sender As Object, e As EventArgs) Handles SaveUserName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        ' In Standard style a click does not open the search, so the user can type in the editor.
        If SaveUserName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            SaveUserName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

#End Region

#Region "بحث بتحديد اسم الخدمة"
    Private Sub ItemName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ItemName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        Try
            Dim Fr As New FrmSearch()
            ' Items are limited to the selected department; with no department chosen the
            ' condition becomes EiadaNo=0.
            Fr.Query = "SELECT ItemID AS i, ItemID AS no, ItemName AS name FROM TblItem WHERE EiadaNo=" & OBJ.ToDec(EiadaNo.Text)
            Fr.GridView1.Columns.ColumnByName("colName").Caption = "اسم الخدمة"
            Fr.ShowDialog()
            ' If nothing is returned, the current item is kept. Any exception during the search
            ' clears both the ID and the name.
            If Fr.ReturnedNo = Nothing Then Exit Sub
            ItemID.Text = Fr.ReturnedNo
            ItemName.Text = Fr.ReturnedName
        Catch ex As Exception
            ItemID.Text = ""
            ItemName.Text = ""
        End Try
    End Sub

    Private Sub ItemName_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemName.KeyDown
        If (e.KeyCode = Keys.Enter And ItemName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ItemName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso ItemName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            ItemName.Text = ""
            ItemID.Text = ""
        End If
    End Sub
    Private Sub ItemName_Click(sender As Object, e As EventArgs) Handles ItemName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If ItemName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            ItemName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

#End Region

#Region "بحث بتحديد اسم نوع القسم"
    Private Sub EiadaTypeName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EiadaTypeName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaTypeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        Dim Fr As New FrmSearch()
        Fr.Query = "SELECT EiadaTypeNo AS i, EiadaTypeNo AS no, EiadaTypeName AS name FROM TblEiadaType"
        Fr.GridView1.Columns.ColumnByName("colName").Caption = "نوع القسم"
        Fr.ShowDialog()
        ' As with the user lookup, a returned 0 keeps the department type already chosen.
        If Fr.ReturnedNo <> 0 Then
            EiadaTypeNo.Text = Fr.ReturnedNo
            EiadaTypeName.Text = Fr.ReturnedName
        End If
    End Sub
    Private Sub EiadaTypeName_KeyDown(sender As Object, e As KeyEventArgs) Handles EiadaTypeName.KeyDown
        If (e.KeyCode = Keys.Enter And EiadaTypeName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EiadaTypeName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso EiadaTypeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            EiadaTypeName.Text = ""
            EiadaTypeNo.Text = ""
        End If
    End Sub
    Private Sub EiadaTypeName_Click(sender As Object, e As EventArgs) Handles EiadaTypeName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If EiadaTypeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            EiadaTypeName_ButtonClick(Nothing, Nothing)
        End If
    End Sub
#End Region

End Class
