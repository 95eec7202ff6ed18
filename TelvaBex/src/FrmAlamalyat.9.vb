' Handles the operation-entry form's pickers, its grid of participating doctors, and its register
' of saved operations. Choosing a clinic clears the service, and choosing a service fills the
' operation value. That value and the doctors' amounts feed UpdateOperationTotals, which shows how
' the value splits between the doctors and the clinic. The register tab lists operations for a
' date range, and opening one puts its number in AmalyaNo and hands off to AmalyaNo_KeyDown.
' Function keys and Insert are routed through the form's KeyDown handler.
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmAlamalyat
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub EiadaName_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EiadaName.ButtonClick
        ' The delete button clears the field through the KeyDown path. Marking the press lets
        ' EiadaName_Click, which checks ConsumeDeleteButtonClick first, exit instead of reopening
        ' the search.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        ' The clinic list is filtered by the clinic type, so nothing opens until OBJ.ToDec of
        ' EiadaTypeNo is nonzero.
        If OBJ.ToDec(EiadaTypeNo.Text) = 0 Then Exit Sub

        Dim fr As New FrmSearch
        fr.Query = "SELECT EiadaNo AS i, EiadaNo AS no, EiadaName AS name FROM TblEiada " &
                   "WHERE ISNULL(Del,0)<>1 AND EiadaTypeNo=" & OBJ.ToDec(EiadaTypeNo.Text)
        fr.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـقـسـم"
        fr.ShowDialog()

        ' ReturnedNo is used as a Boolean, so a zero result (nothing picked) leaves both fields
        ' unchanged.
        If fr.ReturnedNo Then
            EiadaNo.Text = fr.ReturnedNo
            EiadaName.Text = fr.ReturnedName
        End If
    End Sub

    Private Sub EiadaName_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles EiadaName.KeyDown
        ' Enter opens the search only on an empty field, so Enter on a filled field does nothing
        ' here. Up and Down always open it. Callers pass Nothing as the event arguments, and the
        ' handlers accept that.
        If ((e.KeyCode = Keys.Enter And EiadaName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down) Then
            EiadaName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) Then
            ' Clearing EiadaNo also fires EiadaNo_TextChanged, which empties the service fields.
            If EiadaName.Properties.TextEditStyle Then
                EiadaName.Text = "" : EiadaNo.Text = ""
            End If
        End If
    End Sub

    Private Sub EiadaName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EiadaName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        Dim textEditStyle As Boolean = EiadaName.Properties.TextEditStyle
        If textEditStyle Then EiadaName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' A service belongs to one clinic, so any change to the clinic number, including clearing it,
    ''' drops the chosen service. The alqema value is left as it was.
    ''' </summary>
    Private Sub EiadaNo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EiadaNo.TextChanged
        ItemID.Text = ""
        ItemName.Text = ""
    End Sub

    Private Sub ItemName_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ItemName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Try
            Dim fr As New FrmSearch
            ' Services are restricted to the current clinic. The price is formatted with three
            ' decimals into colCol5 and comes back as ReturnedCol5.
            fr.Query = "SELECT ItemID AS i, ItemID AS no, ItemName AS name, FORMAT(ItemSar, 'n3') As colCol5 FROM TblItem WHERE EiadaNo=" & OBJ.ToDec(EiadaNo.Text)
            fr.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـخـدمـة"
            fr.GridView1.Columns.ColumnByName("colCol5").Visible = True
            fr.GridView1.Columns.ColumnByName("colCol5").Caption = "سعر الخدمة"
            fr.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
            fr.ShowDialog()
            If fr.ReturnedNo = 0 Then Exit Sub

            ItemID.Text = fr.ReturnedNo
            ItemName.Text = fr.ReturnedName
            ' Setting alqema fires alqema_EditValueChanged, which copies the value to almadfo and
            ' refreshes the totals.
            alqema.Text = fr.ReturnedCol5
        Catch ex As Exception
            ' Any failure while picking leaves the service empty rather than half filled.
            ItemID.Text = ""
            ItemName.Text = ""
        End Try
    End Sub

    Private Sub ItemName_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles ItemName.KeyDown
        If ((e.KeyCode = Keys.Enter And ItemName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down) Then
            ItemName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) Then
            If ItemName.Properties.TextEditStyle Then
                ItemName.Text = ""
                ItemID.Text = ""
            End If
        End If
    End Sub


    Private Sub ItemName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ItemName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        Dim textEditStyle As Boolean = ItemName.Properties.TextEditStyle
        If textEditStyle Then ItemName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub btn_add_doc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_add_doc.Click
        ' Doctors' shares only make sense against an operation value, so an empty or zero value
        ' stops here and focuses alqema.
        If OBJ.ToDec(alqema.Text) = 0 Then
            StatusLabel.Text = "اكتب قيمة العملية أولًا، ثم أضف الأطباء المشاركين."
            alqema.Select() : Exit Sub
        End If
        Dim fr As New FrmSearchListEditor
        fr.RightToLeft = RightToLeft
        fr.RightToLeftLayout = True
        fr.Text = "الـبـحـث" : fr.Frm_load = 1 : fr.ItemCaption = "الصفة"
        fr.Query = "SELECT IDNumber AS i, IDNumber AS no, DocType AS name, ISNULL(Del,0) AS Del FROM TblDocType WHERE ISNULL(Del,0)<>1"
        fr.Tbl_Name = "TblDocType" : fr.Col_Id = "IDNumber" : fr.Col_Name = "DocType"
        ' The {0} placeholder takes a doctor-type ID. The editor can use it to see whether that
        ' type is already referenced by saved operation movements.
        fr.InUseQuery = "SELECT TOP(1) IDNumber FROM TblAlamalyatHaraka WHERE ISNULL(Del,0)<>1 AND DocType=(SELECT DocType FROM TblDocType WHERE IDNumber={0})"
        fr.ShowDialog()



        If fr.ReturnedNo = 0 Then Exit Sub

        ' A row is added only once MyDt exists. Otherwise the chosen type is silently dropped.
        If Not IsNothing(MyDt) Then
            Dim row = MyDt.NewRow
            row("IDNumber") = 0
            ' This gives the next sequence number, for example 3 when two rows are shown.
            ' GridView1_RowCountChanged renumbers every row afterwards anyway.
            row("IDNumber") = GridView1.RowCount + 1
            row("AmalyaNo") = 0
            row("DocType") = ""
            row("DocType") = fr.ReturnedName
            row("DocNo") = 0
            row("DocName") = ""
            ' The new doctor starts with a zero share, so the totals are unchanged until an amount
            ' is typed.
            row("DocAlqema") = OBJ.ToDec(0, "n3")
            MyDt.Rows.Add(row)
            GridControl1.RefreshDataSource()
            GridControl1.DataSource = MyDt
            btn_add_doc.Select()
        End If
    End Sub

    Private Sub alqema_EditValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles alqema.EditValueChanged
        almadfo.Text = alqema.Text
        UpdateOperationTotals()
    End Sub
    Private Sub GridView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridView1.DoubleClick
        ' GridView1 raises DoubleClick with DXMouseEventArgs, which supplies the click point for
        ' the hit test.
        Dim dxme As DevExpress.Utils.DXMouseEventArgs = TryCast(e, DevExpress.Utils.DXMouseEventArgs)
        Dim gridView As GridView = TryCast(sender, GridView)
        Dim hInfo As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = gridView.CalcHitInfo(dxme.Location)
        If hInfo.InRow Then
            Dim column As String = If(hInfo.Column Is Nothing, "N/A", hInfo.Column.Name)
            ' Both pickers below depend on a chosen clinic, so double-clicks are ignored until
            ' EiadaNo is nonzero.
            If OBJ.ToDec(EiadaNo.Text) = 0 Then Exit Sub


            If column = "G_doc_type" Then
                Dim fr As New FrmSearchListEditor
                fr.RightToLeft = RightToLeft
                fr.RightToLeftLayout = True
                fr.Text = "الـبـحـث" : fr.Frm_load = 1 : fr.ItemCaption = "الصفة"
                fr.Query = "SELECT IDNumber AS i, IDNumber AS no, DocType AS name, ISNULL(Del,0) AS Del FROM TblDocType WHERE ISNULL(Del,0)<>1"
                fr.Tbl_Name = "TblDocType" : fr.Col_Id = "IDNumber" : fr.Col_Name = "DocType"
                fr.InUseQuery = "SELECT TOP(1) IDNumber FROM TblAlamalyatHaraka WHERE ISNULL(Del,0)<>1 AND DocType=(SELECT DocType FROM TblDocType WHERE IDNumber={0})"
                fr.ShowDialog()
                If fr.ReturnedNo = 0 Then Exit Sub
                GridView1.SetFocusedRowCellValue(G_doc_type, fr.ReturnedName)
            ElseIf column = "colDocName" Then
                Dim fr As New FrmSearch
                ' Only doctors linked to this clinic through TblDocEiada are offered. Rows deleted
                ' on either side of the join are excluded.
                Dim sql = "SELECT a.DocNo AS i, a.DocNo AS no, b.DocName AS name FROM " &
                        "TblDocEiada a JOIN TblDoctor b " &
                        "ON a.DocNo =b.DocNo WHERE ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1 " &
                        "AND a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text)
                fr.Query = sql
                fr.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـطـبـيـب"
                fr.ShowDialog()

                If fr.ReturnedNo Then
                    GridView1.SetFocusedRowCellValue(colDocNo, fr.ReturnedNo)
                    GridView1.SetFocusedRowCellValue(colDocName, fr.ReturnedName)
                End If
            End If
        End If
    End Sub

    Private Sub GridView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GridView1.KeyDown
        If e.KeyCode = Keys.Delete Then
            ' AcceptChanges right after deleting commits the removal, so the row leaves MyDt.Rows
            ' instead of staying there in the Deleted state.
            GridView1.DeleteRow(GridView1.FocusedRowHandle)
            MyDt.AcceptChanges()
        End If
    End Sub

    Private Sub GridView1_FocusedColumnChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedColumnChangedEventArgs) Handles GridView1.FocusedColumnChanged
        If IsNothing(e.PrevFocusedColumn) Then Exit Sub
        ' When the user leaves the amount column, a nonzero amount is rewritten in three-decimal
        ' form. Zero or empty text is left alone.
        If e.PrevFocusedColumn.Name = "G_doc_alqema" Then
            If OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(e.PrevFocusedColumn)) <> 0 Then
                Dim num = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(e.PrevFocusedColumn), "n3")
                GridView1.SetFocusedRowCellValue(e.PrevFocusedColumn, num)
            End If
        End If
    End Sub

    Private Sub GridView1_FocusedRowChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridView1.FocusedRowChanged
        ' This does the same reformatting for the row being left, so moving up or down also
        ' normalises the amount just typed.
        If OBJ.ToDec(GridView1.GetRowCellDisplayText(e.PrevFocusedRowHandle, G_doc_alqema)) <> 0 Then
            Dim num = OBJ.ToDec(GridView1.GetRowCellDisplayText(e.PrevFocusedRowHandle, G_doc_alqema), "n3")
            GridView1.SetRowCellValue(e.PrevFocusedRowHandle, G_doc_alqema, num)
        End If
    End Sub

    Private Sub GridView1_RowCountChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridView1.RowCountChanged
        ' Handles run from 0 to RowCount-1, so the numbers restart at 1 after every add or delete.
        ' For example, deleting the second of three rows leaves rows numbered 1 and 2.
        For I = 0 To GridView1.RowCount - 1
            GridView1.SetRowCellValue(I, G_IDNumber, I + 1)
        Next
        UpdateOperationTotals()
    End Sub

    Private Sub GridView1_CellValueChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles GridView1.CellValueChanged
        ' Only a change in the amount column affects the split, so other cell edits skip the
        ' recalculation.
        If e.Column Is G_doc_alqema Then UpdateOperationTotals()
    End Sub

    Private Sub UpdateOperationTotals()
        ' This can be reached from value-change events before the label exists, so it returns
        ' quietly in that case.
        If TotalsLabel Is Nothing Then Exit Sub
        Dim operationValue As Decimal = OBJ.ToDec(alqema.Text)
        Dim doctorsShare As Decimal = 0
        Dim doctorsCount As Integer = 0
        If Not MyDt Is Nothing AndAlso MyDt.Columns.Contains("DocAlqema") Then
            For Each dr As DataRow In MyDt.Rows
                ' Rows still marked Deleted (not yet accepted) are neither summed nor counted.
                If dr.RowState = DataRowState.Deleted Then Continue For
                doctorsShare += OBJ.ToDec(dr("DocAlqema"))
                doctorsCount += 1
            Next
        End If
        If doctorsCount = 0 Then
            TotalsLabel.Text = "قيمة العملية: " & operationValue.ToString("n3") & "   |   أضف الأطباء المشاركين بزر «إضافة طبيب» (Ins)."
        Else
            ' The clinic's share is the operation value minus the summed doctors' amounts. For
            ' example, 1000 with doctors at 300 and 200 shows 500. No lower bound is applied, so
            ' shares above the value give a negative figure.
            TotalsLabel.Text = "قيمة العملية: " & operationValue.ToString("n3") & "   |   نصيب الأطباء (" & doctorsCount & "): " & doctorsShare.ToString("n3") & "   |   نصيب العيادة: " & (operationValue - doctorsShare).ToString("n3")
        End If
    End Sub


    Private Sub BindOperationsRegister()
        Try
            ' An empty date picker falls back to the last 30 days ending today.
            Dim fromDate As Date = If(RegisterFromDate.EditValue IsNot Nothing, CDate(RegisterFromDate.EditValue), Now.Date.AddDays(-30))
            Dim toDate As Date = If(RegisterToDate.EditValue IsNot Nothing, CDate(RegisterToDate.EditValue), Now.Date)
            Dim sql As String = "SELECT a.AmalyaNo, a.SaveDate, a.EnterNo, a.Alqema, " &
                "ISNULL(a.QaidID,0) AS QaidID, ISNULL(a.Note,N'') AS Note, " &
                "ISNULL(s.SickName,N'') AS SickName, ISNULL(d.EiadaName,N'') AS EiadaName, " &
                "ISNULL(i.ItemName,N'') AS ItemName " &
                "FROM TblAlamalyat a " &
                "LEFT JOIN TblSick s ON s.SickNo=a.SickNo " &
                "LEFT JOIN TblEiada d ON d.EiadaNo=a.EiadaNo " &
                "LEFT JOIN TblItem i ON i.ItemID=a.ItemID " &
                "WHERE ISNULL(a.Del,0)<>1 AND a.SaveDate BETWEEN '" & Format(fromDate, "yyyy-MM-dd") & "' AND '" & Format(toDate, "yyyy-MM-dd") & "' " &
                "ORDER BY a.AmalyaNo DESC"
            Dim tblList = OBJ.GetDataTable(sql)
            RegisterGrid.DataSource = tblList
            RegisterCount.Text = "العمليات في الفترة: " & If(tblList Is Nothing, 0, tblList.Rows.Count)
            ' After reloading, the operation currently open in AmalyaNo is refocused and scrolled
            ' into view if it falls inside the range.
            Dim selectedOperation As Long = OBJ.ToDec(AmalyaNo.Text)
            If selectedOperation > 0 Then
                Dim rowHandle As Integer = RegisterView.LocateByValue("AmalyaNo", selectedOperation)
                If rowHandle >= 0 Then
                    RegisterView.FocusedRowHandle = rowHandle
                    RegisterView.MakeRowVisible(rowHandle)
                End If
            End If
        Catch ex As Exception
            ' A load failure is reported in the count label instead of being raised.
            RegisterCount.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmAlamalyat.BindOperationsRegister", "تعذر تحميل السجل: " & ex.Message)
        End Try
    End Sub

    Private Sub RegisterDatesChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RegisterFromDate.EditValueChanged, RegisterToDate.EditValueChanged
        ' Skips reloading while bindingRegisterDates is set, before the window handle exists, or
        ' while the register tab is hidden.
        If bindingRegisterDates OrElse Not IsHandleCreated OrElse Not TabRegister.PageVisible Then Exit Sub
        BindOperationsRegister()
    End Sub


    Private Sub OpenRegisterOperation()
        ' A missing or non-positive number means no real row is focused, so nothing opens.
        Dim amalyaNumber As Long = OBJ.ToDec(RegisterView.GetFocusedRowCellValue("AmalyaNo"))
        If amalyaNumber <= 0 Then Exit Sub
        AmalyaNo.Text = amalyaNumber
        ' Loading the operation is delegated to AmalyaNo_KeyDown with no event arguments, and only
        ' then does the view switch to the operation tab.
        AmalyaNo_KeyDown(Nothing, Nothing)
        Tabs.SelectedTabPage = TabOperation
    End Sub

    Private Sub RegisterView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles RegisterView.DoubleClick
        ' RegisterView's DoubleClick is handled with plain EventArgs, so the hit point comes from
        ' the current cursor position converted to grid coordinates.
        Dim hitInfo As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = RegisterView.CalcHitInfo(RegisterGrid.PointToClient(MousePosition))
        If hitInfo.InRow OrElse hitInfo.InRowCell Then OpenRegisterOperation()
    End Sub

    Private Sub RegisterView_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles RegisterView.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Marking the key handled keeps the grid's own Enter handling from also acting on it.
            e.Handled = True
            OpenRegisterOperation()
        End If
    End Sub

    Private Sub BtnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSearch.Click
        If Not TabRegister.PageVisible Then Exit Sub
        ' The register is reloaded with the current dates each time, then the find panel opens for
        ' text search within it.
        Tabs.SelectedTabPage = TabRegister
        BindOperationsRegister()
        RegisterView.ShowFindPanel()
        RegisterGrid.Select()
    End Sub
    ''' <summary>
    ''' Me.KeyDown sees keys pressed in child controls only when the form previews keys. F2 and F12
    ''' both print, and F3 works only while BtnSearch is visible.
    ''' </summary>
    Private Sub FrmCompany_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F10 Then
            BtnSave_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F11 Then
            BtnDelete_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F12 Then
            BtnPrint_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F1 Then
            BtnNew_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F2 Then
            BtnPrint_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F3 Then
            If BtnSearch.Visible Then
                BtnSearch.PerformClick()
            End If
        ElseIf e.KeyCode = Keys.Insert Then
            ' Insert adds a doctor only on the operation tab and only when no grid cell is being
            ' edited, so typing inside a cell is not interrupted.
            If Not GridView1.IsEditing AndAlso Tabs.SelectedTabPage Is TabOperation Then btn_add_doc.PerformClick()
        ElseIf e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub
End Class
