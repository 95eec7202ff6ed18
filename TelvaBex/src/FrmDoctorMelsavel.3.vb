' Drives a doctors' report form. The three lookup fields cascade: an EiadaType choice clears the
' Eiada and doctor, an Eiada choice clears the doctor, and each search needs its parent chosen
' first. Print copies the grid's rows into Rpt_doctor_reased and builds a subtitle from the active
' filters. It then runs two queries against TblQaid, split by ComNo and PayMethod, to fill the
' SumNaqdy and SumAjel parameters. The cost-centre box and TreeCostID keep each other in step
' through the search-tree dialog, and F1, F2 and Escape are handled at form level.
#Region "Imports"
Imports DevExpress.Data.Filtering.Helpers
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraPrinting

#End Region
Partial Public Class FrmDoctorMelsavel
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Shows the report for the current grid contents, so the grid must already be loaded, and an
    ''' empty grid does nothing. The subtitle is built before the private/company checkboxes are
    ''' forced on below. With both unchecked or both checked, no transaction-type label is added.
    ''' </summary>
    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        If GridView1.RowCount = 0 Then Exit Sub
        Dim DtSource = OBJ.GetDtFromGridView(GridView1)
        Dim Rpt As New Rpt_doctor_reased()
        VelratoReportBranding.ApplyFooter(Rpt)
        Rpt.DataSource = DtSource
        Rpt.Parameters("Titel").Value = "تقرير يومية الأطباء للطبيب : " & DocName.Text
        Dim Titel2 As String = ""
        If OBJ.ToDec(EiadaTypeNo.Text) <> 0 Then Titel2 &= " | نوع القسم : " & EiadaTypeName.Text
        If OBJ.ToDec(EiadaNo.Text) <> 0 Then Titel2 &= " | اسم القسم : " & EiadaName.Text
        If OBJ.ToDec(DocNo.Text) <> 0 Then Titel2 &= " | اسم الدكتور : " & DocName.Text
        If CmbAlfatra.SelectedIndex > 0 Then Titel2 &= " | الفترة : " & CmbAlfatra.Text
        If CmbPayMethod.SelectedIndex > 0 Then Titel2 &= " | طريقة الدفع : " & CmbPayMethod.Text
        If ch_private.Checked = False And ch_company.Checked = False Then
        ElseIf ch_private.Checked And ch_company.Checked = False Then
            Titel2 &= " | نوع المعاملة : خاص"
        ElseIf ch_private.Checked = False And ch_company.Checked Then
            Titel2 &= " | نوع المعاملة : شركة"
        End If
        If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then
            Titel2 &= " | من تاريخ: " & Format(FromDate.EditValue, "yyyy-MM-dd") & " إلي تاريخ: " & Format(ToDate.EditValue, "yyyy-MM-dd")
        End If
        If OBJ.ToDec(TreeCostID.Text) <> 0 Then
            Titel2 &= " | مركز التكلفة : " & TreeCostName.Text
        End If
        ' St_ElaDrWhere and St_ajelWhere hold the same filters, except that only St_ElaDrWhere
        ' gets the date range. Both fragments are appended to each sum query, so every filter
        ' except the date appears twice there, and repeated AND terms don't change the result.
        Dim St_ElaDrWhere As String = ""
        Dim St_ajelWhere As String = ""
        If OBJ.ToDec(EiadaNo.Text) <> 0 Then
            St_ElaDrWhere &= " AND a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text)
            St_ajelWhere &= " AND b.EiadaNo =" & OBJ.ToDec(EiadaNo.Text)
        End If
        If OBJ.ToDec(DocNo.Text) <> 0 Then
            St_ElaDrWhere &= " AND a.DocNo =" & OBJ.ToDec(DocNo.Text)
            St_ajelWhere &= " AND b.DocNo =" & OBJ.ToDec(DocNo.Text)
        End If
        If CmbAlfatra.SelectedIndex > 0 Then
            St_ElaDrWhere &= " AND b.VisitFatra=N'" & CmbAlfatra.Text.Trim.Replace("'", "''") & "'"
            St_ajelWhere &= " AND b.VisitFatra=N'" & CmbAlfatra.Text.Trim.Replace("'", "''") & "'"
        End If
        If CmbPayMethod.SelectedIndex > 0 Then
            ' Combo index 0 means no filter, so the stored PayMethod is the index minus one. For
            ' example, index 1 filters PayMethod=0 and index 3 filters PayMethod=2.
            St_ElaDrWhere &= " AND b.PayMethod=" & CmbPayMethod.SelectedIndex - 1
            St_ajelWhere &= " AND b.PayMethod=" & CmbPayMethod.SelectedIndex - 1
        End If
        ' Treats "neither box checked" as "both". Setting the boxes here also fires
        ' ch_private_company_CheckedChanged, which finds them checked and does nothing.
        If Not ch_private.Checked And Not ch_company.Checked Then
            ch_private.Checked = True : ch_company.Checked = True
        End If
        If ch_private.Checked And ch_company.Checked Then
            St_ElaDrWhere &= " AND (b.ChPrivate=1 OR b.ChCompany=1)"
            St_ajelWhere &= " AND (b.ChPrivate=1 OR b.ChCompany=1)"
        ElseIf ch_private.Checked Then
            St_ElaDrWhere &= " AND (b.ChPrivate=1 AND b.ChCompany=0)"
            St_ajelWhere &= " AND (b.ChPrivate=1 AND b.ChCompany=0)"
        ElseIf ch_company.Checked Then
            St_ElaDrWhere &= " AND (b.ChPrivate=0 AND b.ChCompany=1)"
            St_ajelWhere &= " AND (b.ChPrivate=0 AND b.ChCompany=1)"
        End If
        If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then
            St_ElaDrWhere &= " AND b.SaveDate BETWEEN'" & Format(FromDate.EditValue, "yyyy-MM-dd") & "' AND '" & Format(ToDate.EditValue, "yyyy-MM-dd") & "' "
        End If
        If OBJ.ToDec(TreeCostID.Text) <> 0 Then
            St_ElaDrWhere &= " AND a.TreeCostID=" & OBJ.ToDec(TreeCostID.Text)
            St_ajelWhere &= " AND a.TreeCostID=" & OBJ.ToDec(TreeCostID.Text)
        End If
        ' The sums are taken only on the chosen doctor's TreeID account in TblDoctor. With no
        ' doctor chosen, the subquery looks up DocNo=0.
        Dim So_Tree As String = "(SELECT TOP(1) TreeID FROM TblDoctor WHERE DocNo=" & OBJ.ToDec(DocNo.Text) & ")"
        Dim FromText As String = "FROM TblFatoraHaraka a JOIN TblKhedma b  ON a.FatoraID=b.FatoraID "
        ' Rows with HideRow 0 or NULL count. Any other HideRow value is excluded from both sums.
        Dim W1 As String = "(a.HideRow=0 OR a.HideRow IS NULL) "
        ' Selects the QaidIDs of visible invoice lines with ComNo=0 and PayMethod 0 or 2. The
        ' second query below uses the NOT of this test, so together they split the rows. Rows
        ' where ComNo or PayMethod is NULL make both tests unknown and fall in neither sum.
        Dim QatId_Eladr As String = "SELECT b.QaidID " &
            FromText & "WHERE " & W1 & "AND b.ComNo=0 AND b.PayMethod IN (0, 2) " & St_ElaDrWhere & St_ajelWhere
        ' The result is the absolute value of the net da minus ma, formatted to three decimals.
        ' For example, da totals of 150 and ma totals of 200 give SUM = -50, which ABS turns into
        ' "50.000".
        Dim St_Eladr As String = "SELECT FORMAT(ABS(SUM(da-ma)),'n3') AS SumNaqdy FROM TblQaid WHERE TreeID=" & So_Tree & " AND Del<>1 AND QaidID IN (" & QatId_Eladr & " )"
        Rpt.Parameters("SumNaqdy").Value = OBJ.ToDec(OBJ.GetValue(St_Eladr, "SumNaqdy"), "n3")
        Dim QatId_Ajel As String = "SELECT b.QaidID " & FromText & "WHERE " & W1 & "AND NOT (b.ComNo=0 AND b.PayMethod IN (0, 2)) " & St_ElaDrWhere & St_ajelWhere
        Dim St_ajel As String = "SELECT FORMAT(ABS(SUM(da-ma)),'n3') AS SumAjel FROM TblQaid WHERE TreeID=" & So_Tree & " AND Del<>1 AND QaidID IN (" & QatId_Ajel & " )"
        Rpt.Parameters("SumAjel").Value = OBJ.ToDec(OBJ.GetValue(St_ajel, "SumAjel"), "n3")
        ' Ch_show_sum only toggles the report's totals table; the sums are computed either way.
        If Ch_show_sum.Checked = True Then Rpt.XrTableSum.Visible = True Else Rpt.XrTableSum.Visible = False
        Rpt.Parameters("titel2").Value = Titel2
        Rpt.Parameters("FromDate").Value = FromDate.EditValue
        Rpt.Parameters("ToDate").Value = ToDate.EditValue
        Rpt.Parameters("UserName").Value = User                 'User Property Value in Velrato User Name 
        Rpt.XrSumAlsafy.TextFormatString = "{0:n3}"
        Rpt.XrSumSumAlsafy.TextFormatString = "{0:n3}"
        ' The document is generated before the viewer gets it. ShowDialog blocks, so the history
        ' entry is written only after the report window closes.
        Rpt.CreateDocument()
        FrmReport.docViewer.DocumentSource = Rpt
        FrmReport.docViewer.Refresh()
        FrmReport.ShowDialog()
        SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ]  عند الساعة: " & Now & " ")
    End Sub

    Private Sub EiadaTypeName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles EiadaTypeName.ButtonClick
        ' The delete button and the normal button share this event. The keyboard and Click
        ' handlers call this method with Nothing for both arguments to open the search directly.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ' The clear button clears the name and number. The mark lets the Click that
            ' follows be ignored, so the search dialog does not open.
            EiadaTypeName.Text = "" : EiadaTypeNo.Text = ""
            Return
        End If
        ' FrmSearch runs the query, whose columns are aliased to i, no and name. A ReturnedNo of
        ' Nothing means the user picked nothing, and the fields stay as they were.
        Dim frm = New FrmSearch
        frm.Query = "SELECT EiadaTypeNo AS i, EiadaTypeNo AS no, EiadaTypeName AS name FROM TblEiadaType"
        frm.GridView1.Columns.ColumnByName("colName").Caption = "نوع القسم"
        frm.ShowDialog()
        If frm.ReturnedNo <> Nothing Then
            EiadaTypeNo.Text = frm.ReturnedNo
            EiadaTypeName.Text = frm.ReturnedName
        End If
    End Sub

    ''' <summary>
    ''' Enter on an empty box, Up or Down opens the search. Back and Delete clear both name and
    ''' number unless the editor uses the Standard text style, where typing is allowed and those
    ''' keys edit text normally.
    ''' </summary>
    Private Sub EiadaTypeName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EiadaTypeName.KeyDown
        If (e.KeyCode = Keys.Enter And EiadaTypeName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EiadaTypeName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) Then
            If EiadaTypeName.Properties.TextEditStyle = TextEditStyles.Standard Then Return
            EiadaTypeName.Text = ""
            EiadaTypeNo.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Returns early once after a delete-button press, using the mark set in ButtonClick, so
    ''' clearing doesn't reopen the search. In Standard text style, a click only places the caret.
    ''' </summary>
    Private Sub EiadaTypeName_Click(sender As Object, e As EventArgs) Handles EiadaTypeName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        If EiadaTypeName.Properties.TextEditStyle = TextEditStyles.Standard Then Return
        EiadaTypeName_ButtonClick(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Any change to the EiadaType number, including clearing it, invalidates the chosen Eiada and
    ''' doctor, because those lists depend on it.
    ''' </summary>
    Private Sub EiadaTypeNo_TextChanged(sender As Object, e As EventArgs) Handles EiadaTypeNo.TextChanged
        EiadaNo.Text = ""
        EiadaName.Text = ""
        DocNo.Text = ""
        DocName.Text = ""
    End Sub
    Private Sub EiadaName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles EiadaName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaName.Text = "" : EiadaNo.Text = ""
            Return
        End If
        ' Eiadas are listed per EiadaType, so nothing opens until a type is chosen.
        If OBJ.ToDec(EiadaTypeNo.Text) = 0 Then Exit Sub
        Dim frm = New FrmSearch
        frm.Query = "SELECT EiadaNo AS i, EiadaNo AS no, EiadaName AS name FROM TblEiada WHERE EiadaTypeNo=" & OBJ.ToDec(EiadaTypeNo.Text)
        frm.GridView1.Columns.ColumnByName("colName").Caption = "اسم القسم"
        frm.ShowDialog()
        If frm.ReturnedNo <> Nothing Then
            EiadaNo.Text = frm.ReturnedNo
            EiadaName.Text = frm.ReturnedName
        End If
    End Sub

    Private Sub EiadaName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EiadaName.KeyDown
        If (e.KeyCode = Keys.Enter And EiadaName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EiadaName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) Then
            If EiadaName.Properties.TextEditStyle = TextEditStyles.Standard Then Return
            EiadaName.Text = ""
            EiadaNo.Text = ""
        End If
    End Sub

    Private Sub EiadaName_Click(sender As Object, e As EventArgs) Handles EiadaName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        If EiadaName.Properties.TextEditStyle = TextEditStyles.Standard Then Return
        EiadaName_ButtonClick(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' A new Eiada invalidates the doctor, because the doctor list is filtered by Eiada.
    ''' </summary>
    Private Sub EiadaNo_TextChanged(sender As Object, e As EventArgs) Handles EiadaNo.TextChanged
        DocNo.Text = ""
        DocName.Text = ""
    End Sub

    Private Sub DocName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles DocName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            DocName.Text = "" : DocNo.Text = ""
            Return
        End If
        ' Only doctors linked to the chosen Eiada through TblDocEiada are offered, so an Eiada
        ' must be chosen first.
        If OBJ.ToDec(EiadaNo.Text) = 0 Then Exit Sub
        Dim frm = New FrmSearch
        frm.Query = "SELECT a.DocNo AS i, a.DocNo AS no, b.DocName AS name FROM TblDocEiada a JOIN TblDoctor b ON a.DocNo =b.DocNo WHERE a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text)
        frm.GridView1.Columns.ColumnByName("colName").Caption = "اسم الطبيب"
        frm.ShowDialog()
        If frm.ReturnedNo <> Nothing Then
            DocNo.Text = frm.ReturnedNo
            DocName.Text = frm.ReturnedName
        End If
    End Sub

    Private Sub DocName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DocName.KeyDown
        If (e.KeyCode = Keys.Enter And DocName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            DocName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) Then
            If DocName.Properties.TextEditStyle = TextEditStyles.Standard Then Return
            DocName.Text = ""
            DocNo.Text = ""
        End If
    End Sub

    Private Sub DocName_Click(sender As Object, e As EventArgs) Handles DocName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        If DocName.Properties.TextEditStyle = TextEditStyles.Standard Then Return
        DocName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Only rows whose G_fat_info text is "fat_khedma" open an invoice, using the G_DayName cell as
    ''' its number. Other rows ignore the double-click. Frm_load is set only after the invoice
    ''' dialog has closed.
    ''' </summary>
    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        If Not IsDBNull(GridView1.GetFocusedRowCellDisplayText(G_fat_info)) Then
            If GridView1.GetFocusedRowCellDisplayText(G_fat_info) <> "" Then
                If GridView1.GetFocusedRowCellDisplayText(G_fat_info) = "fat_khedma" Then
                    DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm()
                    Dim frm = New FrmSickFatora
                    frm.FatType = "Main_Fat"
                    frm.FatNo = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(G_DayName))
                    frm.MinimizeBox = False
                    frm.ShowDialog()
                    frm.Frm_load = 1
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Renumbers the G_IDNumber column from 1 every time the row count changes. For example, three
    ''' rows get 1, 2 and 3, even after rows are filtered out.
    ''' </summary>
    Private Sub GridView1_RowCountChanged(sender As Object, e As EventArgs) Handles GridView1.RowCountChanged
        For i = 0 To GridView1.RowCount - 1
            GridView1.SetRowCellValue(i, G_IDNumber, i + 1)
        Next
    End Sub
    ''' <summary>
    ''' Leaving an empty box clears the ID. Otherwise the typed text seeds FrmSearchTree. If
    ''' TreeParentID is already set once the search text is assigned, that result is taken without
    ''' showing the dialog. If nothing is chosen in the dialog, both fields are cleared.
    ''' </summary>
    Private Sub cost_nam_Leave(sender As Object, e As EventArgs) Handles TreeCostName.Leave
        If TreeCostName.Text.Trim = "" Then TreeCostID.Text = "" : Exit Sub
        Dim ord = New FrmSearchTree
        ord.TxtSearch.Text = TreeCostName.Text

        ' TreeName is expected to be in "ID-name" form, and the ID is the part before the first
        ' "-". For example, "105-Main" gives 105. Setting TreeCostID then fires
        ' cost_num_TextChanged, which rebuilds the name from TblTreeCost.
        If ord.TreeParentID <> Nothing Then TreeCostName.Text = ord.TreeName : TreeCostID.Text = TreeCostName.Text.Split("-")(0) : Exit Sub

        ord.ShowDialog()

        If ord.TreeParentID <> Nothing Then TreeCostName.Text = ord.TreeName : TreeCostID.Text = TreeCostName.Text.Split("-")(0) Else TreeCostName.Text = "" : TreeCostID.Text = ""
    End Sub
    ''' <summary>
    ''' Keeps the name box in step with the ID. A zero or non-numeric ID clears the name. An ID with
    ''' no row in TblTreeCost also clears the name, and a found row shows as "ID-name".
    ''' </summary>
    Private Sub cost_num_TextChanged(sender As Object, e As EventArgs) Handles TreeCostID.TextChanged
        Dim St, nam As String
        St = "" : nam = ""
        If OBJ.ToDec(TreeCostID.Text) = 0 Then TreeCostName.Text = "" : Exit Sub
        St = "SELECT TOP(1) TreeCostName FROM TblTreeCost WHERE TreeCostID=" & OBJ.ToDec(TreeCostID.Text)
        nam = OBJ.GetValue(St, "TreeCostName")
        If nam <> "" Then
            TreeCostName.Text = TreeCostID.Text & "-" & nam
        Else
            TreeCostName.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Selecting all text on entry means typing replaces the current cost centre instead of
    ''' appending to it.
    ''' </summary>
    Private Sub cost_nam_Enter(sender As Object, e As EventArgs) Handles TreeCostName.Enter
        TreeCostName.SelectAll()
    End Sub

    ''' <summary>
    ''' Does the same lookup as the Leave handler, but from the search button and without clearing
    ''' on empty text.
    ''' </summary>
    Private Sub btn_search_hesab_cost_Click(sender As Object, e As EventArgs) Handles BtnSearchTreeCost.Click
        Dim ord = New FrmSearchTree
        ord.TxtSearch.Text = TreeCostName.Text

        If ord.TreeParentID <> Nothing Then TreeCostName.Text = ord.TreeName : TreeCostID.Text = TreeCostName.Text.Split("-")(0) : Exit Sub

        ord.ShowDialog()

        If ord.TreeParentID <> Nothing Then TreeCostName.Text = ord.TreeName : TreeCostID.Text = TreeCostName.Text.Split("-")(0) Else TreeCostName.Text = "" : TreeCostID.Text = ""
    End Sub
    ''' <summary>
    ''' Shared by both checkboxes so at least one stays checked. Unchecking the last one re-checks
    ''' both, which means "all transaction types". Both assignments re-enter this handler, but the
    ''' condition is then false.
    ''' </summary>
    Private Sub ch_private_company_CheckedChanged(sender As Object, e As EventArgs) Handles ch_private.CheckedChanged, ch_company.CheckedChanged
        If Not ch_private.Checked And Not ch_company.Checked Then
            ch_private.Checked = True : ch_company.Checked = True
        End If
    End Sub
    ''' <summary>
    ''' F2 prints and F1 runs BtnNew_Click, each with Nothing arguments. Exit Sub stops a single key
    ''' press from triggering more than one action.
    ''' </summary>
    Private Sub FrmDoctorMelsavel_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F2 Then BtnPrint_Click(Nothing, Nothing) : Exit Sub
        If e.KeyCode = Keys.F1 Then BtnNew_Click(Nothing, Nothing) : Exit Sub
        ' Escape closes the form only with no modifier keys and only when VelratoEscClose allows
        ' it.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then e.Handled = True : Close() : Exit Sub
    End Sub
End Class
