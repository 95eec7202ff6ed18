' Maintains the price categories in TblPrice: each one has a number, a name and a markup
' percentage, and is shown in a grid and a name list. Saving inserts or updates depending on
' whether a live row already holds the number. Deleting only sets Del=1 and records who deleted it
' and when. Every save or delete ends by calling BtnNew_Click, which clears the controls, reloads
' the grid and list, and proposes the next free number. The markup box is kept in an "n %" form by
' its TextChanged handler, and btn_nisba can fill it from two prices.
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils.VisualEffects
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors
Public Class FrmPrice

    Public Property Frm_load() As Long = 0

    ''' <summary>
    ''' Starts the form in the same cleared, refreshed state the New button gives, with a proposed
    ''' number already filled in.
    ''' </summary>
    Private Sub FrmPrice_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        BtnNew_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' A zero or unreadable number exits without a message. Validation messages stop the save and
    ''' leave the entered values in place.
    ''' </summary>
    Private Sub BtnSave_Click(sender As System.Object, e As System.EventArgs) Handles BtnSave.Click
        If OBJ.ToDec(PriceNo.Text, Nothing) = 0 Then Exit Sub
        If PriceName.Text.Trim() = "" Then
            DevExpress.XtraEditors.XtraMessageBox.Show("الرجـاء إدخـال اسـم الفئة السعرية أولاً", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If price_nisba.Text.Trim() = "" Then
            DevExpress.XtraEditors.XtraMessageBox.Show("الرجـاء إدخـال نـسـبـة الـزيـادة أولاً", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' The mode is chosen by whether a row with this number exists where Del is not 1. After
        ' BtnNew the number is max+1, so it is an insert. A number loaded from the grid or list
        ' makes it an update.
        If Not OBJ.CheckRecordExsist("SELECT * FROM TblPrice WHERE PriceNo=" & OBJ.ToDec(PriceNo.Text, Nothing) & " AND ISNULL(Del,0)<>1") Then
            ' The duplicate-markup check compares the box's text (such as "15 %") rather than a
            ' number.
            If OBJ.CheckRecordExsist("SELECT * FROM TblPrice WHERE PriceNisba=N'" & price_nisba.Text.Trim.Replace("'", "''") & "' AND ISNULL(Del,0)<>1") Then
                DevExpress.XtraEditors.XtraMessageBox.Show("عـذراً... تـوجـد فـئـة سـعرية بـنـفـس نـسـبـة الـزيادة", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                price_nisba.Select() : price_nisba.SelectAll() : Exit Sub
            End If
            ' A non-empty ERR means the insert failed, so the audit stamp and history entry are
            ' skipped.
            ERR = OBJ.AddNewRowByTableName("TblPrice", Me, False, Nothing)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmPrice.BtnSave_Click", Me, MessageBoxIcon.Exclamation)
            Else
                ' The audit stamp is a second statement written after the generic insert. It also
                ' forces Del=0 on the new row.
                Dim SqlStr As String = "UPDATE TblPrice SET " & _
                                        "SaveUser=" & TelvaBexModule.User & ", " & _
                                        "SaveDate='" & Format(Now, "yyyy-MM-dd") & "', " & _
                                        "SaveTime='" & Format(Now, "HH:mm:ss") & "', " & _
                                        "Del=0 " & _
                                        "WHERE PriceNo=" & OBJ.ToDec(PriceNo.Text, Nothing)
                OBJ.SqlCommand(SqlStr, False)
                SetUserHistory(0, OBJ.ToDec(PriceNo.Text, Nothing), "إضافة فئة سعرية", "إضافة فئة سعرية [ " & OBJ.ToDec(PriceNo.Text, Nothing) & " - " & PriceName.Text.Trim() & " ]  عند الساعة: " & Now() & " ")
            End If
        Else
            Using cn As New SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString)
                cn.Open()
                ' The check runs on its own connection and leaves out this category's own number.
                ' Without that exclusion, saving an unchanged markup would match itself and be
                ' refused.
                If VelratoStoreRepository.Scalar(cn, Nothing, "SELECT TOP(1) 1 FROM TblPrice WHERE PriceNisba=@PriceNisba AND PriceNo<>@PriceNo AND ISNULL(Del,0)<>1", "@PriceNisba", price_nisba.Text.Trim, "@PriceNo", OBJ.ToDec(PriceNo.Text, Nothing)) IsNot Nothing Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("عـذراً... تـوجـد فـئـة سـعرية بـنـفـس نـسـبـة الـزيادة", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    price_nisba.Select() : price_nisba.SelectAll() : Exit Sub
                End If
            End Using
            ' The confirmation defaults to No (Button2), so pressing Enter cancels the edit.
            If DevExpress.XtraEditors.XtraMessageBox.Show("هل تريد تأكـيـد التعديل ؟", "تأكيد التعديل", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then Exit Sub
            ERR = OBJ.UpdateRowByTableName("TblPrice", "PriceNo", OBJ.ToDec(PriceNo.Text, Nothing), Me, False, False, Nothing)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmPrice.BtnSave_Click", Me, MessageBoxIcon.Exclamation)
            Else
                Dim SqlStr As String = "UPDATE TblPrice SET " & _
                                        "EditUser=" & TelvaBexModule.User & ", " & _
                                        "EditDate='" & Format(Now, "yyyy-MM-dd") & "', " & _
                                        "EditTime='" & Format(Now, "HH:mm:ss") & "' " & _
                                        "WHERE PriceNo=" & OBJ.ToDec(PriceNo.Text, Nothing)
                OBJ.SqlCommand(SqlStr, False)
                SetUserHistory(0, OBJ.ToDec(PriceNo.Text, Nothing), "تعديل فئة سعرية", "تعديل فئة سعرية [ " & OBJ.ToDec(PriceNo.Text, Nothing) & " - " & PriceName.Text.Trim() & " ]  عند الساعة: " & Now() & " ")
            End If
        End If
        ' The form is reset even when ERR was reported, so the user has to reload the record to
        ' see its actual state.
        BtnNew_Click(Nothing, Nothing)
    End Sub

    Private Sub BtnDelete_Click(sender As System.Object, e As System.EventArgs) Handles BtnDelete.Click
        ' Number 1 is refused without a message, as is 0, so category 1 can never be deleted here.
        If OBJ.ToDec(PriceNo.Text, Nothing) = 0 Or OBJ.ToDec(PriceNo.Text, Nothing) = 1 Then Exit Sub
        If PriceName.Text.Trim() = "" Then
            DevExpress.XtraEditors.XtraMessageBox.Show("الرجـاء إدخـال اسـم الفئة السعرية أولاً", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' Any live TblDoctor row that references this PriceNo blocks the delete.
        If OBJ.CheckRecordExsist("SELECT * FROM TblDoctor WHERE PriceNo=" & OBJ.ToDec(PriceNo.Text, Nothing) & " AND ISNULL(Del,0)<>1") Then
            DevExpress.XtraEditors.XtraMessageBox.Show("لا يـمـكن حـذف هـذه الفئة السعرية لأن لـديـها حـركـة", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If DevExpress.XtraEditors.XtraMessageBox.Show("هل تريد تأكـيـد الـحـذف ؟", "تأكيد الـحـذف", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then Exit Sub
        ' This is a soft delete. The row stays in TblPrice with Del=1, and every query on this
        ' form filters those rows out.
        Dim SqlStr As String = "UPDATE TblPrice SET " & _
                                "Del=1, " & _
                                "DeleteUser=" & TelvaBexModule.User & ", " & _
                                "DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', " & _
                                "DeleteTime='" & Format(Now, "HH:mm:ss") & "' " & _
                                "WHERE PriceNo=" & OBJ.ToDec(PriceNo.Text, Nothing)
        ERR = OBJ.SqlCommand(SqlStr, False)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmPrice.BtnDelete_Click", Me, MessageBoxIcon.Exclamation)
        Else
            SetUserHistory(0, OBJ.ToDec(PriceNo.Text, Nothing), "حذف فئة سعرية", "حذف فئة سعرية [ " & OBJ.ToDec(PriceNo.Text, Nothing) & " - " & PriceName.Text.Trim() & " ]  عند الساعة: " & Now() & " ")
        End If
        BtnNew_Click(Nothing, Nothing)
    End Sub

    Private Sub BtnNew_Click(sender As System.Object, e As System.EventArgs) Handles BtnNew.Click
        OBJ.ClearControls(Me, "CLEAR")
        OBJ.FillDataGrid(GridControl1, "SELECT * FROM TblPrice WHERE ISNULL(Del,0)<>1 ORDER BY PriceNo", False)
        OBJ.FillDxList(PriceName, "SELECT * FROM TblPrice WHERE ISNULL(Del,0)<>1", "PriceName", "PriceNo")
        ' The next number is the current maximum plus one. With categories 1 to 4 on file, the
        ' form proposes 5.
        PriceNo.Text = OBJ.GetMaxID("TblPrice", "PriceNo", "") + 1
        PriceName.Select()
    End Sub

    Private Sub BtnPrint_Click(sender As System.Object, e As System.EventArgs) Handles BtnPrint.Click
        Dim frameInfo = New VelratoReportFrameInfo() With {
            .Title = SilaGridPrint.TitleFromCaption(Me.Text),
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now
        }
        SilaGridPrint.ShowPreview(GridView1.GridControl, frameInfo)
        SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ]  عند الساعة: " & Now() & " ")
    End Sub

    Private Sub PriceName_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles PriceName.SelectedIndexChanged
        ' Value1 of the chosen list item is used as the PriceNo key when loading that row into the
        ' controls.
        OBJ.GetDataRowByTabelName("TblPrice", "PriceNo", PriceName.SelectedItem.Value1, Me, False)
    End Sub

    Private Sub GridView_DoubleClick(sender As System.Object, e As System.EventArgs) Handles GridView1.DoubleClick
        Try
            ' The controls are cleared first, so if no row is focused the form is left blank.
            OBJ.ClearControls(Me, "CLEAR")
            If GridView1.GetFocusedRowCellValue(G_price_no) = Nothing Then Exit Sub
            OBJ.GetDataRowByQuery("SELECT * FROM TblPrice WHERE PriceNo=" & GridView1.GetFocusedRowCellValue(G_price_no) & " AND ISNULL(Del,0)<>1", Me)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmPrice.GridView_DoubleClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub price_alnisba_TextChanged(sender As System.Object, e As System.EventArgs) Handles price_nisba.TextChanged
        ' The " %" test also stops recursion, because setting Text below raises this event again.
        ' Once the suffix is present, later typing is not reformatted.
        If (price_nisba.Text = "" Or price_nisba.Text.Contains(" %")) Then Exit Sub
        ' Whatever comes before the first "%" becomes the number. Both "15" and "15%" become "15
        ' %".
        Dim x = OBJ.ToDec(price_nisba.Text.Split("%")(0), Nothing)
        Me.price_nisba.Text = x & " %"
        ' The caret is placed just before " %". For "15 %" (length 4) it lands at 2, right after
        ' the digits, so further typing goes in front of the suffix.
        Me.price_nisba.SelectionStart = Me.price_nisba.Text.Length - 2
    End Sub

    Private Sub txt_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles price_nisba.KeyPress
        Dim txt As TextEdit = TryCast(sender, TextEdit)
        ' Key filtering for the markup box is passed to AllowDicemal with the value 3.
        OBJ.AllowDicemal(txt, e, 3)
    End Sub

    Private Sub alnisba_nisba_Enter(sender As System.Object, e As System.EventArgs) Handles price_nisba.Enter
        price_nisba.SelectAll()
    End Sub

    ''' <summary>
    ''' F10 and F11 both save, F12 deletes, F1 starts a new entry and F2 prints. Escape with no
    ''' modifier keys closes the form only when VelratoEscClose.ShouldClose allows it.
    ''' </summary>
    Private Sub FrmCompany_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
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
        ElseIf e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True : Me.Close()
        End If
    End Sub


    Private Sub btn_nisba_Click(sender As System.Object, e As System.EventArgs) Handles btn_nisba.Click
        ' The two prompts ask for the required service price and then its original price. A zero
        ' or unreadable answer to either cancels, which also keeps the division below from
        ' dividing by zero.
        Dim asaas = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال الـسـعر الـمـطـلوب للـخـدمـة...", "الفئات السعرية", ""), Nothing)
        If asaas = 0 Then Exit Sub
        Dim asli = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال الـسـعر الأصـلي للـخـدمـة...", "الفئات السعرية", ""), Nothing)
        If asli = 0 Then Exit Sub
        ' The markup is the relative increase over the original price. With a required price of
        ' 115 and an original of 100, (115-100)/100 = 0.15, and the box is set to "15.000".
        ' TextChanged then appends the " %" suffix.
        Dim nisba As Decimal = (asaas - asli) / asli
        Me.price_nisba.Text = Format(nisba * 100, "n3")

    End Sub
End Class
