Imports DevExpress.XtraEditors.Controls

' The report's currency and book pickers and the grid's wheel and row colours, handled as the
' sibling movement reports handle theirs.
Partial Public Class FrmQaidHaraka

    Private Sub CurrName_KeyDown(sender As Object, e As KeyEventArgs) Handles CurrName.KeyDown
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            CurrName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If CurrName.ReadOnly OrElse CurrName.Properties.TextEditStyle = TextEditStyles.Standard Then Exit Sub
            CurrID.Text = ""
            CurrName.Text = ""
        End If
    End Sub

    Private Sub CurrName_Click(sender As Object, e As EventArgs) Handles CurrName.Click
        ' The click that follows a delete-button press was already handled by ButtonClick.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If CurrName.Properties.TextEditStyle <> TextEditStyles.Standard Then CurrName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub CurrID_TextChanged(sender As Object, e As EventArgs) Handles CurrID.TextChanged
        ' A chosen currency greys the currency box; none leaves it plain.
        VelratoWorkspaceThemeHelper.ApplySemanticBackground(CurrName, If(OBJ.ToDec(CurrID.Text, Nothing) <> 0, Color.DarkGray, Color.Empty))
    End Sub

    Private Sub SheetName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles SheetName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            SheetName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        If SheetName.ReadOnly Then Exit Sub
        ' A non-zero user only sees the books of the user's role groups.
        Dim StrU As String = ""
        If OBJ.ToDec(User, Nothing) <> 0 Then
            StrU = " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo IN (" & VelratoWorkspaceAuthorizationService.RoleGroupNumbersSql(OBJ.ToDec(User, Nothing)) & "))"
        End If
        Dim frm As New FrmSearch()
        frm.Query = "SELECT SheetID AS i, SheetID AS no, SheetName AS name FROM TblSheet WHERE ISNULL(Del,0)<>1" & StrU & VelratoBranchScope.ViewBookCondition("BranchID") & " ORDER BY SheetName "
        frm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
        frm.Height = 400
        frm.ShowDialog()
        ' A workspace that limits the report to its own books refuses any other book.
        If frm.ReturnedNo <> 0 AndAlso IsWorkspaceSheetAllowed(CInt(frm.ReturnedNo)) Then
            SheetID.Text = frm.ReturnedNo
            SheetName.Text = frm.ReturnedName
        End If
    End Sub

    Private Sub SheetName_KeyDown(sender As Object, e As KeyEventArgs) Handles SheetName.KeyDown
        If (e.KeyCode = Keys.Enter And SheetName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            SheetName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If Not SheetName.ReadOnly AndAlso SheetName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                SheetID.Text = ""
                SheetName.Text = ""
            End If
        End If
    End Sub

    Private Sub SheetName_Click(sender As Object, e As EventArgs) Handles SheetName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If SheetName.Properties.TextEditStyle <> TextEditStyles.Standard Then SheetName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub GridView1_MouseWheel(sender As Object, e As MouseEventArgs) Handles GridView1.MouseWheel
        ' The wheel moves the focused row by one, stopping at the first and last rows.
        If GridView1.RowCount > 0 Then
            GridView1.Focus()
            Dim currentRow As Integer = GridView1.FocusedRowHandle
            If e.Delta > 0 Then
                If currentRow > 0 Then GridView1.FocusedRowHandle = currentRow - 1
            ElseIf currentRow < GridView1.RowCount - 1 Then
                GridView1.FocusedRowHandle = currentRow + 1
            End If
            DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True
        End If
    End Sub

    Private Sub GridView1_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridView1.RowStyle
        If GridView1.RowCount = 0 Or e.RowHandle < 0 Then Exit Sub
        ' Pending entries take orange and reviewed (locked) entries green; the rest keep their own colour.
        If SilaGridCellValue.Number(GridView1, e.RowHandle, colDocumentWait) = 1 Then
            e.Appearance.BackColor2 = Color.FromArgb(150, Color.Orange)
        ElseIf SilaGridCellValue.Number(GridView1, e.RowHandle, colQaidDon) = 1 Then
            e.Appearance.BackColor2 = Color.FromArgb(150, Color.LightGreen)
        Else
            e.Appearance.BackColor2 = e.Appearance.BackColor
        End If
    End Sub

End Class
