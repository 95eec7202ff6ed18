' Handles the events of a form built around GridView1. Double-clicking a row opens that row's
' record in a modal form, and each path first checks a permission flag in UserDr. Each time the
' grid's row count changes, the rows not marked deleted are grouped into five totals by payment
' method and private/company flags, and the G_i sequence column is renumbered. Rows flagged in
' G_del are tinted, F1, F2 and Escape run the new, print and close actions, and the two
' private/company checkboxes are kept from both being cleared.
Imports DevExpress.XtraGrid.Views.Grid
Imports ZaldaTor.Core

Partial Public Class FrmHarakatEsteqbal
    Inherits DevExpress.XtraEditors.XtraForm


    Private Sub GridView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridView1.DoubleClick

        Dim ea As DevExpress.Utils.DXMouseEventArgs = TryCast(e, DevExpress.Utils.DXMouseEventArgs)
        Dim View As GridView = TryCast(sender, GridView)
        ' The hit test finds whether the double-click landed on a data row and in which column.
        ' Clicks on headers or empty space fall through and do nothing.
        Dim info As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = View.CalcHitInfo(ea.Location)
        If info.InRow Then
            ' A hit with no column is treated as "N/A", so the entry form opens only from the
            ' colQaidID cell. Any other cell of the row goes to the invoice branch.
            If (If(info.Column Is Nothing, "N/A", info.Column.Name) = "colQaidID") Then
                If GridView1.GetFocusedRowCellDisplayText(colQaidID) = "" Then
                    Exit Sub
                End If
                ' The permission check runs only when UserDr is set, and a flag value of 0 blocks
                ' access. With no user row, the form opens unchecked.
                If (Not IsNothing(UserDr)) Then
                    If (UserDr("BarQaidMaly") = 0) Then
                        DevExpress.XtraEditors.XtraMessageBox.Show("ليس لديك الصلاحيات اللازمة, للمزيد من المعلومات إتصل بمشرف النظام", "الأمأن", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                End If
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm()
                Dim QH As New FrmQaidMaly
                ' The sheet type and id are set before ShowDialog so the entry form has them when
                ' it loads. It is disposed once the modal dialog returns.
                QH.DocumentType_Sheet = 9
                QH.QaidID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colQaidID))
                QH.MinimizeBox = False
                QH.ShowDialog()
                QH.Dispose()

            Else
                ' An invoice opens only for a row with a non-zero invoice id whose G_del is not 1.
                ' And evaluates both conditions.
                If (OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colFatoraID)) <> 0 And OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(G_del)) <> 1) Then
                    If (Not IsNothing(UserDr)) Then
                        If (UserDr("BarHospitalKhedma") = 0) Then
                            DevExpress.XtraEditors.XtraMessageBox.Show("ليس لديك الصلاحيات اللازمة, للمزيد من المعلومات إتصل بمشرف النظام", "الأمأن", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Exit Sub
                        End If
                    End If
                    DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm()
                    Dim F As New FrmSickFatora
                    F.FatType = "Main_Fat"
                    F.FatNo = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colFatoraID))
                    F.MinimizeBox = False
                    F.ShowDialog()
                    F.Frm_load = 1
                    F.Dispose()


                End If
            End If
        End If


    End Sub

    Private Sub GridView1_RowCountChanged(sender As Object, e As EventArgs) Handles GridView1.RowCountChanged

        ' Any failure here, such as a null Del, PayMethod or amount, is caught, and the totals
        ' are cleared.
        Try

            ' All totals are built from the grid's current rows, and only rows with Del = 0 are
            ' counted.
            Dim dt = OBJ.GetDtFromGridView(GridView1)
            Dim query = From r In dt.AsEnumerable()
                        Where Convert.ToInt32(r("Del")) = 0
                        Select r

            ' Private cash rows are PayMethod 0 with only ChPrivate set. Deferred private rows are
            ' PayMethod 1. Company cash rows are PayMethod 0 with only ChCompany set. Sum over no
            ' rows gives 0, shown as 0.000.
            Dim query_0 = From r In query
                          Where Convert.ToInt32(r("PayMethod")) = 0 AndAlso Convert.ToInt32(r("ChPrivate")) = 1 AndAlso Convert.ToInt32(r("ChCompany")) = 0
                          Select r

            Dim TotalNaqdyMared = query_0.Sum(Function(x) Convert.ToDecimal(x("TotalAlmadfo")))

            If Not IsDBNull(TotalNaqdyMared) Then
                TxtSumNaqdyPrivate.Text = Format(TotalNaqdyMared, "n3")
            Else
                TxtSumNaqdyPrivate.Text = OBJ.ToDec(0, "n3")
            End If

            Dim query_1 = From r In query
                          Where Convert.ToInt32(r("PayMethod")) = 1 AndAlso Convert.ToInt32(r("ChPrivate")) = 1 AndAlso Convert.ToInt32(r("ChCompany")) = 0
                          Select r

            Dim TotalAjelMared = query_1.Sum(Function(x) Convert.ToDecimal(x("Alsafy")))

            If Not IsDBNull(TotalAjelMared) Then
                TxtSumAjelPrivate.Text = Format(TotalAjelMared, "n3")
            Else
                TxtSumAjelPrivate.Text = OBJ.ToDec(0, "n3")
            End If


            Dim query_2 = From r In query
                          Where Convert.ToInt32(r("PayMethod")) = 0 AndAlso Convert.ToInt32(r("ChPrivate")) = 0 AndAlso Convert.ToInt32(r("ChCompany")) = 1
                          Select r

            Dim TotalNaqdyShari = query_2.Sum(Function(x) Convert.ToDecimal(x("TotalAlmadfo")))

            If Not IsDBNull(TotalNaqdyShari) Then
                TxtSumNaqdyCompany.Text = Format(TotalNaqdyShari, "n3")
            Else
                TxtSumNaqdyCompany.Text = OBJ.ToDec(0, "n3")
            End If

            ' Every company row counts here whatever its PayMethod, so a company cash row adds to
            ' both the cash and Albaqy totals.
            Dim query_3 = From r In query
                          Where Convert.ToInt32(r("ChCompany")) = 1
                          Select r


            Dim TotalAjelShari = query_3.Sum(Function(x) Convert.ToDecimal(x("Albaqy")))

            If Not IsDBNull(TotalAjelShari) Then
                TxtSumAjelCompany.Text = Format(TotalAjelShari, "n3")
            Else
                TxtSumAjelCompany.Text = OBJ.ToDec(0, "n3")
            End If

            ' Example: undeleted row A is private cash with TotalAlmadfo 10 and Alsafy 10. Row B
            ' is company with PayMethod 1, Albaqy 4 and Alsafy 6. The boxes then show 10.000,
            ' 0.000, 0.000, 4.000 and 16.000.
            Dim total_2 = query.Sum(Function(x) Convert.ToDecimal(x("Alsafy")))
            If Not IsDBNull(total_2) Then
                TxtSumAll.Text = Format(total_2, "n3")
            Else
                TxtSumAll.Text = OBJ.ToDec(0, "n3")
            End If

        Catch ex As Exception
            TxtSumNaqdyPrivate.Text = ""
            TxtSumAjelPrivate.Text = ""
            TxtSumNaqdyCompany.Text = ""
            TxtSumAjelCompany.Text = ""
            TxtSumAll.Text = ""
        End Try
        ' Renumbering runs after the Try block, so G_i gets 1, 2, 3… even when the totals failed.
        Dim i As Integer
        For i = 0 To GridView1.RowCount - 1
            GridView1.SetRowCellValue(i, G_i, i + 1)
        Next
    End Sub

    Private Sub GridView1_RowStyle(sender As Object, e As RowStyleEventArgs) Handles GridView1.RowStyle
        ' Negative handles belong to group and other non-data rows, which keep their default look.
        If GridView1.RowCount = 0 Or e.RowHandle < 0 Then Exit Sub


        If Not IsDBNull(GridView1.GetRowCellDisplayText(e.RowHandle, G_del)) AndAlso GridView1.GetRowCellDisplayText(e.RowHandle, G_del) = "1" Then
            ' Alpha 150 makes the coral semi-transparent over the base colour.
            e.Appearance.BackColor2 = Color.FromArgb(150, Color.LightCoral)

        Else
            ' Matching BackColor2 to BackColor removes the gradient, so rows not marked deleted
            ' show no tint.
            e.Appearance.BackColor2 = e.Appearance.BackColor

        End If
    End Sub

    Private Sub FrmHarakatEsteqbal_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If (e.KeyCode = Keys.F2) Then
            BtnPrint_Click(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.F1) Then
            BtnNew_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None Then
            ' Escape closes the form only when the helper agrees, and marking the key handled
            ' stops further processing.
            If VelratoEscClose.ShouldClose(Me) Then
                e.Handled = True
                Me.Close()
            End If
        End If


    End Sub

    Private Sub ch_private_company_CheckedChanged(sender As Object, e As EventArgs) Handles ch_private.CheckedChanged, ch_company.CheckedChanged
        ' If the user clears both boxes, both are checked again. Setting them re-enters this
        ' handler, but the condition is then false.
        If ch_private.Checked = False And ch_company.Checked = False Then
            ch_private.Checked = True
            ch_company.Checked = True
        End If
    End Sub
End Class
