' Searches operation records by department type, department, doctor, service, patient, cost
' centre, shift and either an operation-number range or a date range, then shows the rows in a
' grid and prints them as a report. The search, new, print and grid handlers share the MyDt table
' and the grid built from it. The pickers form a chain: changing the department type clears the
' department and doctor, changing the department clears the doctor and service, and changing the
' doctor clears the service. Each picker follows one pattern: ButtonClick opens a FrmSearch list,
' KeyDown sends Enter, Up and Down to that list and Back or Delete to clearing, and Click opens
' the list unless the delete button has already handled the click.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraSplashScreen
Partial Public Class FrmHarakatAmalyat
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Builds the WHERE clause from the filter fields. A field adds a condition only when OBJ.ToDec
    ''' gives a non-zero value, so an empty field or a zero means no filter on that column.
    ''' </summary>
    Private Sub btn_Search_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Search.Click
        SplashScreenManager.ShowDefaultWaitForm()
        Try
        Dim filter As String = ""

        If OBJ.ToDec(EiadaTypeNo.Text) <> 0 Then
            filter &= " AND a.EiadaTypeNo=" & OBJ.ToDec(EiadaTypeNo.Text)
        End If
        If OBJ.ToDec(EiadaNo.Text) <> 0 Then
            filter &= " AND a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text)
        End If
        If OBJ.ToDec(DocNo.Text) <> 0 Then
            filter &= " AND b.DocNo =" & OBJ.ToDec(DocNo.Text)
        End If

        If OBJ.ToDec(ItemID.Text) <> 0 Then
            filter &= " AND (a.ItemID=" & OBJ.ToDec(ItemID.Text) & ")"

        End If
        ' Any operation-number bound takes priority over the date range: it empties both date
        ' editors so the date condition below is skipped. For example, from 100 and to 0 gives
        ' only "a.AmalyaNo>=100", and any dates entered are cleared.
        If OBJ.ToDec(from_amalya.Text) <> 0 And OBJ.ToDec(to_amalya.Text) <> 0 Then
            FromDate.EditValue = Nothing
            ToDate.EditValue = Nothing
            filter &= " AND a.AmalyaNo>=" & OBJ.ToDec(from_amalya.Text) & " AND a.AmalyaNo<=" & OBJ.ToDec(to_amalya.Text)
        ElseIf OBJ.ToDec(from_amalya.Text) <> 0 Then
            FromDate.EditValue = Nothing
            ToDate.EditValue = Nothing
            filter &= " AND a.AmalyaNo>=" & OBJ.ToDec(from_amalya.Text)
        ElseIf OBJ.ToDec(to_amalya.Text) <> 0 Then
            FromDate.EditValue = Nothing
            ToDate.EditValue = Nothing
            filter &= " AND a.AmalyaNo<=" & OBJ.ToDec(to_amalya.Text)
        End If
        ' The date range applies only when both dates are set, and each date is sent as yyyy-MM-dd
        ' text.
        If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then
            filter &= " AND a.SaveDate BETWEEN'" & Format(FromDate.EditValue, "yyyy-MM-dd") & "'" & " AND '" & Format(ToDate.EditValue, "yyyy-MM-dd") & "' "

        End If
        If OBJ.ToDec(TreeCostID.Text) <> 0 Then
            ' The cost centre matches operations whose QaidID belongs to a TblQaid row with that
            ' TreeCostID that is not marked deleted.
            filter &= " AND a.QaidID IN (SELECT QaidID FROM TblQaid WHERE TreeCostID=" & OBJ.ToDec(TreeCostID.Text) & " AND Del<>1)"
        End If
        If OBJ.ToDec(SickNo.Text) <> 0 Then


            filter &= " AND e.SickNo =" & OBJ.ToDec(SickNo.Text)
        End If
        ' The shift helper returns the shift condition, written against the alias "a", and it is
        ' appended to the other conditions.
        filter &= VelratoHospitalShiftGuard.BuildShiftFilter(CmbShift, "a")


        ' Doctor, company, service and user names come from TOP(1) subqueries, so a missing match
        ' gives NULL instead of dropping the row. DocAlqema comes back as text formatted with
        ' three decimals.
        Dim sel As String = "SELECT b.IDNumber, a.SaveDate, a.AmalyaNo, c.EiadaName, b.DocType, (SELECT TOP(1) DocName FROM TblDoctor WHERE DocNo=b.DocNo) AS DocName, (SELECT TOP(1) ComName FROM TblCompany WHERE ComNo=a.ComNo) AS ComName, (SELECT TOP(1) ItemName FROM TblItem WHERE ItemID=a.ItemID) AS ItemName, e.SickName, FORMAT(b.DocAlqema, 'n3') AS DocAlqema, (SELECT TOP(1) UserName FROM TblUser WHERE UserNo=a.SaveUser) AS SaveUserName "
        ' Inner joins keep only operations that have a movement row, a department and a patient.
        Dim frm As String = "FROM TblAlamalyat a JOIN TblAlamalyatHaraka b ON a.AmalyaNo =b.AmalyaNo JOIN TblEiada c ON a.EiadaNo =c.EiadaNo JOIN TblSick e ON a.SickNo =e.SickNo "
        Dim whr As String = "WHERE a.Del<>1  " & filter & " "
        ' Newest operation numbers come first.
        Dim SqlTxt As String = sel & frm & whr & "ORDER BY b.AmalyaNo DESC"
        MyDt = OBJ.GetDataTable(SqlTxt)
        ' A NULL doctor or company name is replaced with placeholder text before binding, so those
        ' grid cells are never blank.
        For I = 0 To MyDt.Rows.Count - 1
            If IsDBNull(MyDt.Rows(I)("DocName")) Then MyDt.Rows(I)("DocName") = "بدون"
            If IsDBNull(MyDt.Rows(I)("ComName")) Then MyDt.Rows(I)("ComName") = "-"
        Next
        GridControl1.DataSource = MyDt
        GridView1.BestFitColumns()
        Finally
            SplashScreenManager.CloseDefaultWaitForm()
        End Try
        ' This is reached only after a successful search, and it leaves focus on printing.
        BtnPrint.Select()
    End Sub

    ''' <summary>
    ''' Resets the form, reapplies the user's shift and cost centre settings, then runs the search.
    ''' </summary>
    Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnNew.Click
        OBJ.ClearControls(Me, "CLEAR")
        ' The existing table is cleared in place, so the grid keeps the same data source until the
        ' search rebinds it.
        If Not IsNothing(MyDt) Then MyDt.Clear()
        VelratoHospitalShiftGuard.FillShiftFilterCombo(CmbShift, "TblAlamalyat")
        If User <> 0 Then
            ' Users without ChangeTreeCost permission cannot edit the cost centre. If a user has a
            ' default cost centre, it is filled in, and setting TreeCostID.Text raises
            ' cost_num_TextChanged, which fills in the name.
            If UserDr("ChangeTreeCost") = 0 Then
                TreeCostID.ReadOnly = True
            End If
            If Not IsDBNull(UserDr("TreeCostID")) AndAlso OBJ.ToDec(UserDr("TreeCostID")) <> 0 Then
                TreeCostID.Text = OBJ.ToDec(UserDr("TreeCostID"))
            End If
        End If
        SilaReportDimensions.ResetCostCenterFilter(TreeCostID, TreeCostName)
        ' Runs the search right away with the restored defaults.
        btn_Search_Click(Nothing, Nothing)
    End Sub

    Private Sub BtnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPrint.Click
        ' Does nothing when the grid shows no rows.
        If GridView1.RowCount = 0 Then
            Exit Sub
        End If
        ' The report table is built from the grid view, not from MyDt.
        Dim dt As DataTable = OBJ.GetDtFromGridView(GridView1)
        Dim report As New Rpt_harakat_amalyat
        VelratoReportBranding.ApplyFooter(report)
        report.DataSource = dt

        ' SumTotal adds the DocAlqema text of every row as decimals and passes the result through
        ' OBJ.ToDec with the "n3" format.
        report.Parameters("SumTotal").Value = OBJ.ToDec(dt.AsEnumerable().Sum(Function(x) Convert.ToDecimal(x("DocAlqema"))), "n3")
        dt.DefaultView.Sort = "AmalyaNo DESC"
        report.Parameters("UserName").Value = User
        report.CreateDocument()
        FrmReport.docViewer.DocumentSource = report
        FrmReport.docViewer.Refresh()
        FrmReport.ShowDialog()
        ' Records the print in the user history, with the form title and the current time.
        SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ]" & "  عند الساعة: " & Now & " ")
    End Sub
    Private Sub ItemName_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemName.ButtonClick
        ' The delete button marks the click and reuses the Delete-key path to clear the service.
        ' The mark lets ItemName_Click ignore that same click.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ItemName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        Try
            Dim frm As New FrmSearch
            ' The service list is limited to the selected department. With no department chosen,
            ' ToDec gives 0 and the query asks for EiadaNo=0.
            frm.Query = "SELECT ItemID AS i, ItemID AS no, ItemName AS name FROM TblItem WHERE EiadaNo=" & OBJ.ToDec(EiadaNo.Text)
            frm.GridView1.Columns.ColumnByName("colName").Caption = "اسم الخدمة"
            frm.ShowDialog()
            ' A ReturnedNo of 0 means nothing was chosen, so the previous selection is kept.
            If frm.ReturnedNo = 0 Then Exit Sub
            ItemID.Text = frm.ReturnedNo
            ItemName.Text = frm.ReturnedName

        Catch ex As Exception
            ' Any failure while picking clears both the service number and name.
            ItemID.Text = ""
            ItemName.Text = ""
        End Try
    End Sub
 
    Private Sub ItemName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ItemName.KeyDown
        ' And binds tighter than Or, so Enter opens the list only when the text is empty, while Up
        ' and Down always open it.
        If e.KeyCode = Keys.Return And ItemName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ItemName_ButtonClick(Nothing, Nothing) : Exit Sub
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' With the Standard edit style the text is typed freely, so Back and Delete keep their
            ' normal editing role and do not clear the pair.
            If ItemName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
            ItemName.Text = ""
            ItemID.Text = ""
        End If
    End Sub
    Private Sub ItemName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ItemName.Click
        ' Skips a click that the delete button has already handled in ItemName_ButtonClick.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If ItemName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
        ItemName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub EiadaTypeName_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EiadaTypeName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaTypeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Dim frm As New FrmSearch
        frm.Query = "SELECT EiadaTypeNo AS i, EiadaTypeNo AS no, EiadaTypeName AS name FROM TblEiadaType"
        frm.GridView1.Columns.ColumnByName("colName").Caption = "نوع القسم"
        frm.ShowDialog()

        If frm.ReturnedNo = 0 Then Exit Sub
        EiadaTypeNo.Text = frm.ReturnedNo
        EiadaTypeName.Text = frm.ReturnedName
    
    End Sub
    Private Sub EiadaTypeName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EiadaTypeName.KeyDown
        If e.KeyCode = Keys.Return And EiadaTypeName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EiadaTypeName_ButtonClick(Nothing, Nothing) : Exit Sub
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If EiadaTypeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
            EiadaTypeName.Text = ""
            EiadaTypeNo.Text = ""
 
        End If
    End Sub
    Private Sub EiadaTypeName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EiadaTypeName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If EiadaTypeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
        EiadaTypeName_ButtonClick(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' A new department type makes the chosen department and doctor stale, so both are cleared.
    ''' </summary>
    Private Sub EiadaTypeNo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EiadaTypeNo.TextChanged
        EiadaNo.Text = ""
        EiadaName.Text = ""
        DocNo.Text = ""
        DocName.Text = ""
   
    End Sub
    Private Sub EiadaName_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EiadaName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        ' The department list needs a department type, and it lists only departments of that type.
        If OBJ.ToDec(EiadaTypeNo.Text) = 0 Then Exit Sub
        Dim frm As New FrmSearch
        frm.Query = "SELECT EiadaNo AS i, EiadaNo AS no, EiadaName AS name FROM TblEiada WHERE EiadaTypeNo=" & OBJ.ToDec(EiadaTypeNo.Text)
        frm.GridView1.Columns.ColumnByName("colName").Caption = "اسم القسم"
        frm.ShowDialog()

        If frm.ReturnedNo = 0 Then Exit Sub
        EiadaNo.Text = frm.ReturnedNo
        EiadaName.Text = frm.ReturnedName
    End Sub
    Private Sub EiadaName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EiadaName.KeyDown
        If e.KeyCode = Keys.Return And EiadaName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EiadaName_ButtonClick(Nothing, Nothing) : Exit Sub
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If EiadaName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
            EiadaName.Text = ""
            EiadaNo.Text = ""
 
        End If
    End Sub
    Private Sub EiadaName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EiadaName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If EiadaName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
        EiadaName_ButtonClick(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' A new department clears the doctor and service, which both depend on it.
    ''' </summary>
    Private Sub EiadaNo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EiadaNo.TextChanged
        DocNo.Text = ""
        DocName.Text = ""
        ItemID.Text = ""
        ItemName.Text = ""
    End Sub
    Private Sub DocName_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles DocName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            DocName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        If OBJ.ToDec(EiadaNo.Text) = 0 Then Exit Sub
        Dim frm As New FrmSearch
        ' Lists only doctors linked to the selected department through TblDocEiada.
        frm.Query = "SELECT a.DocNo AS i, a.DocNo AS no, b.DocName AS name FROM TblDocEiada a JOIN TblDoctor b ON a.DocNo =b.DocNo WHERE a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text)
        frm.GridView1.Columns.ColumnByName("colName").Caption = "اسم الطبيب"
        frm.ShowDialog()

        If frm.ReturnedNo = 0 Then Exit Sub
        DocNo.Text = frm.ReturnedNo
        DocName.Text = frm.ReturnedName
        ' After a doctor is chosen, focus moves on to the service picker.
        ItemName.Select()
    End Sub
    Private Sub DocName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DocName.KeyDown
        If e.KeyCode = Keys.Return And DocName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            DocName_ButtonClick(Nothing, Nothing) : Exit Sub
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If DocName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
            DocName.Text = ""
            DocNo.Text = ""

        End If
    End Sub
    Private Sub DocName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DocName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If DocName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
        DocName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' A new doctor clears the chosen service.
    ''' </summary>
    Private Sub DocNo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DocNo.TextChanged
        ItemID.Text = ""
        ItemName.Text = ""
    End Sub

    Private Sub GridView1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GridView1.DoubleClick
        SplashScreenManager.ShowDefaultWaitForm()
        Dim frm As New FrmAlamalyat
        ' The operation number is read from the display text of the focused row's G_amalya_no
        ' column and passed to FrmAlamalyat, which is shown modally.
        frm.SelectedAmalyaNo = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(G_amalya_no))
        frm.MinimizeBox = False
        frm.ShowDialog()
        frm.Frm_load = 1
    End Sub
  
    Private Sub GridView1_RowCountChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GridView1.RowCountChanged
        ' Renumbers the IDNumber column 1 to n each time the row count changes, so the serial
        ' numbers follow the grid's row order.
        For I1 = 0 To GridView1.RowCount - 1
            GridView1.SetRowCellValue(I1, Me.G_IDNumber, I1 + 1)
        Next
    End Sub
    ''' <summary>
    ''' On leaving the cost-centre name, an empty name clears the ID. Otherwise FrmSearchTree is
    ''' given the typed text. If that alone yields a TreeParentID, the match is accepted without a
    ''' dialog; if not, the dialog is shown, and cancelling clears both fields.
    ''' </summary>
    Private Sub cost_nam_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeCostName.Leave
        If TreeCostName.Text.Trim = "" Then
            TreeCostID.Text = ""
            Exit Sub
        End If
        Dim frm As New FrmSearchTree
        frm.TxtSearch.Text = TreeCostName.Text
        If frm.TreeParentID <> 0 Then
            TreeCostName.Text = frm.TreeName
            ' The ID is the text before the first "-". This matches the "ID-name" form built in
            ' cost_num_TextChanged; for example "15-X" gives 15.
            TreeCostID.Text = TreeCostName.Text.Split("-")(0)

        Else
            frm.ShowDialog()
            If frm.TreeParentID <> 0 Then
                TreeCostName.Text = frm.TreeName
                TreeCostID.Text = TreeCostName.Text.Split("-")(0)

            Else
                TreeCostName.Text = ""
                TreeCostID.Text = ""
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the name as "ID-name" from TblTreeCost whenever the ID changes. A zero ID or an
    ''' unknown ID empties the name. Setting the ID in the handlers above raises this again and
    ''' refreshes the name from the database.
    ''' </summary>
    Private Sub cost_num_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TreeCostID.TextChanged
        If OBJ.ToDec(TreeCostID.Text) = 0 Then
            TreeCostName.Text = ""
        Else
            Dim tt As String = OBJ.GetValue("SELECT TOP(1) TreeCostName FROM TblTreeCost WHERE TreeCostID=" & OBJ.ToDec(TreeCostID.Text), "TreeCostName")
            If tt <> "" Then
                TreeCostName.Text = TreeCostID.Text & "-" & tt
            Else
                TreeCostName.Text = ""
            End If
        End If
    End Sub
    Private Sub cost_nam_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeCostName.Enter
        TreeCostName.SelectAll()
    End Sub
    ''' <summary>
    ''' Same lookup as leaving the name field, except that an empty name still goes through the
    ''' search dialog.
    ''' </summary>
    Private Sub btn_search_hesab_cost_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSearchTreeCost.Click
        Dim fr As New FrmSearchTree
        fr.TxtSearch.Text = TreeCostName.Text
        If fr.TreeParentID <> 0 Then
            TreeCostName.Text = fr.TreeName
            TreeCostID.Text = TreeCostName.Text.Split("-")(0)
        Else
            fr.ShowDialog()
            If fr.TreeParentID <> 0 Then
                TreeCostName.Text = fr.TreeName
                TreeCostID.Text = TreeCostName.Text.Split("-")(0)
            Else
                TreeCostName.Text = ""
                TreeCostID.Text = ""
            End If
        End If
    End Sub
End Class
