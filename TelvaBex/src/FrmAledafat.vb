''' <summary>
''' Edits the add-on text and add-on price for one row of TblFatoraHaraka, the row picked by
''' TempFatoraIDNumber, which the caller sets along with the other Temp properties before showing
''' the form. Load copies those values into the text boxes and fills the grid with TblItem rows of
''' ItemType 4. Number-pad keys build a quantity in TempKmia, and a grid row click uses it to append
''' an item name and add its price. OK writes the text and adjusts Sum, while Del or Backspace wipes
''' everything back to the base price. ProgDr("SystemEdit_Resturant") = 1 changes the grid locking,
''' the text separator and how Sum is raised.
''' </summary>
Public Class FrmAledafat


    Public Property TempFatoraIDNumber As Long
    Public Property TempTxtEdafat As String
    ''' <summary>
    ''' Base unit price, written back to Sar when the add-ons are cleared.
    ''' </summary>
    Public Property TempItemSar As Decimal = 0D
    Public Property TempTxtEdafatSar As Decimal = 0D
    ''' <summary>
    ''' Quantity typed on the pad for the next grid pick; zero means none typed.
    ''' </summary>
    Private TempKmia As Decimal = 0D
    Private Sub Frm_NumberPad_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TxtEdafat.Text = TempTxtEdafat
        TxtEdafatSar.Text = TempTxtEdafatSar
        OBJ.FillDataGrid(GridControl1, "SELECT ItemID, ItemName, ItemSar FROM TblItem WHERE ItemType=4", False)
        ' In mode 1 the grid starts locked until a pad key unlocks it; otherwise the pad group is
        ' hidden.
        If ProgDr("SystemEdit_Resturant") = 1 Then
            GridControl1.Enabled = False
        Else
            GroupControl3.Visible = False
        End If
    End Sub

    Private Sub Btn_ok_Click(sender As Object, e As EventArgs) Handles BtnOk.Click
        TempTxtEdafat = vbNewLine & TxtEdafat.Text
        TempTxtEdafatSar = TxtEdafatSar.Text
        ' Doubling single quotes keeps the text inside the N'...' literal.
        ERR = OBJ.SqlCommand("UPDATE TblFatoraHaraka SET  ItemAledafat=N'" & TempTxtEdafat.Replace("'", "''") & "' WHERE IDNumber=" & TempFatoraIDNumber, False)
        ' Mode 1 adds the add-on total once; other modes add it per unit. With an add-on total of
        ' 5 and FatoraKmia 3, mode 1 adds 5 and the others add 15. Blank text resets Sum to
        ' CurrSar*FatoraKmia.
        If Not TempTxtEdafat.Trim = "" Then
            If ProgDr("SystemEdit_Resturant") = 1 Then
                ERR = OBJ.SqlCommand("UPDATE TblFatoraHaraka SET  Sum=Sum+" & OBJ.ToDec(TempTxtEdafatSar, Nothing) & " WHERE IDNumber=" & TempFatoraIDNumber, False)
            Else
                ERR = OBJ.SqlCommand("UPDATE TblFatoraHaraka SET  Sum=Sum+(" & OBJ.ToDec(TempTxtEdafatSar, Nothing) & "*FatoraKmia) WHERE IDNumber=" & TempFatoraIDNumber, False)
            End If
        Else
            ERR = OBJ.SqlCommand("UPDATE TblFatoraHaraka SET  Sum=CurrSar*FatoraKmia WHERE IDNumber=" & TempFatoraIDNumber, False)
        End If
        ' The form closes even after an error is shown.
        If ERR.Trim <> "" Then FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "خطأ في تعديل الكمية" & vbNewLine & ERR.Trim, "FrmAledafat.Btn_ok_Click", Me, MessageBoxIcon.Error)
        Close()
    End Sub

    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        Call Btn_ok_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Sar is restored before Sum is recomputed, so Sum uses the restored price. Errors from all
    ''' three updates are joined and shown once.
    ''' </summary>
    Public Sub DelTxtAledafat()
        TempKmia = 0
        TxtEdafat.Text = ""
        TempTxtEdafatSar = 0D
        TxtEdafatSar.Text = OBJ.ToDec(TempTxtEdafatSar, Nothing)
        TempTxtEdafat = TxtEdafat.Text
        TempTxtEdafatSar = TxtEdafatSar.Text
        ERR = OBJ.SqlCommand("UPDATE TblFatoraHaraka SET  ItemAledafat=N'' WHERE IDNumber=" & TempFatoraIDNumber, False)
        ERR &= OBJ.SqlCommand("UPDATE TblFatoraHaraka SET  Sar=" & OBJ.ToDec(TempItemSar, Nothing) & " WHERE IDNumber=" & TempFatoraIDNumber, False)
        ERR &= OBJ.SqlCommand("UPDATE TblFatoraHaraka SET  Sum=Sar*FatoraKmia WHERE IDNumber=" & TempFatoraIDNumber, False)
        If ERR.Trim <> "" Then FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "خطأ في تعديل الكمية" & vbNewLine & ERR.Trim, "FrmAledafat.DelTxtAledafat", Me, MessageBoxIcon.Error)
    End Sub
    Private Sub Number_Pad_Click(sender As Object, e As EventArgs) Handles Btnx.Click, Btn0.Click, BtnDel.Click, Btn1.Click, Btn2.Click, Btn3.Click, Btn4.Click, Btn5.Click, Btn6.Click, Btn7.Click, Btn8.Click, Btn9.Click
        Dim Num As DevExpress.XtraEditors.SimpleButton = TryCast(sender, DevExpress.XtraEditors.SimpleButton)
        If IsNothing(Num) Then Exit Sub
        ' The caret goes to the end, so appends never land mid-text.
        TxtEdafat.SelectionStart = TxtEdafat.Text.Length
        If Num.Text = "Del" Then
            DelTxtAledafat()
            Exit Sub
        ElseIf Num.Text = "×" Then
            Num.Text = " " & Num.Text
        End If
        ' Starts blank text with the same three-space indent RowClick adds after each newline.
        If TxtEdafat.Text.Trim = "" Then
            TxtEdafat.Text = "   "
        End If
        ' With a selection, the key replaces the whole text.
        If TxtEdafat.SelectionLength > 0 Then
            TxtEdafat.Text = Num.Text
        Else
            TxtEdafat.Text &= Num.Text
        End If
        ' In mode 1 this unlocks the grid for exactly one pick, because RowClick locks it again.
        GridControl1.Enabled = True
        If IsNumeric(Num.Text) Then
            ' The digit is concatenated, not added. If ToDec returns the bare digit, pressing 1
            ' then 2 gives 12.
            TempKmia &= OBJ.ToDec(Num.Text, Nothing)
        End If
    End Sub

    Private Sub GridView1_RowClick(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowClickEventArgs) Handles GridView1.RowClick
        Try
            If GridView1.GetFocusedRowCellValue("ItemID") = Nothing Then Exit Sub
            Dim TempAledafat As String = GridView1.GetFocusedRowCellDisplayText("ItemName")

            ' A name already in the text is skipped, but TempKmia is still reset below.
            If Not TxtEdafat.Text.Contains(TempAledafat) Then

                If TempKmia = 0 Then TempKmia = 1

                Dim Peresem As String = ""
                If ProgDr("SystemEdit_Resturant") = 1 Then
                    ' In mode 1, pad "2" then an item priced 3 gives "   2 × Name" and adds 6 to
                    ' the total.
                    Peresem = " × "
                End If
                TxtEdafat.Text &= Peresem & TempAledafat & vbNewLine & "   "
                TempTxtEdafatSar += OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText("ItemSar"), Nothing) * TempKmia

                If ProgDr("SystemEdit_Resturant") = 1 Then
                    GridControl1.Enabled = False
                End If

                TxtEdafatSar.Text = OBJ.ToDec(TempTxtEdafatSar, Nothing)
            End If
            TempKmia = 0
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmAledafat.GridView1_RowClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub
    ''' <summary>
    ''' Each wheel notch moves focus by one row, stopping at the first and last rows. Marking the
    ''' event handled stops the grid's own scrolling.
    ''' </summary>
    Private Sub GridView1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridView1.MouseWheel
        If GridView1.RowCount > 0 Then
            GridView1.Focus()
            Dim currentRowHandle As Integer = GridView1.FocusedRowHandle
            If e.Delta > 0 Then
                If currentRowHandle > 0 Then
                    GridView1.FocusedRowHandle = currentRowHandle - 1
                End If
            Else
                If currentRowHandle < GridView1.RowCount - 1 Then
                    GridView1.FocusedRowHandle = currentRowHandle + 1
                End If
            End If
            DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True
        End If
    End Sub

    Private Sub TxtEdafat_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtEdafat.KeyDown
        ' Backspace clears every add-on, not just one character.
        If e.KeyCode = Keys.Back Then
            DelTxtAledafat()
        End If
    End Sub
End Class
