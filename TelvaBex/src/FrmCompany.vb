' Maintains insurance company records in TblCompany and, for each newly added company, creates a
' matching account under a configured parent in the TblTree account tree. Save picks insert or
' update by checking whether a non-deleted row with the shown ComNo exists. After an insert it
' reads back the highest ComNo and TreeID to link the two rows. Delete only flags the row with
' Del=1, and every listing query filters such rows out. After save or delete, BtnNew_Click resets
' the form, reloads the grid and insurer list and proposes the next number.
Imports DevExpress.XtraEditors

Public Class FrmCompany
    Public Property Frm_load As Long = 0

    Private Sub FrmCompany_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Reuses the New handler so the form opens with the grid filled, the insurer list loaded
        ' and a proposed ComNo.
        BtnNew_Click(Nothing, Nothing)
    End Sub
    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        'التأكد من انه تم تحديد الشركة
        If OBJ.ToDec(ComNo.Text) = 0 Then
            Exit Sub
        End If
        'التأكد من انه تم تحديد اسم الشركة
        If (com_tamen_name.Text.Trim = "") Then
            XtraMessageBox.Show("الرجـاء إدخـال اسـم شركة الـتأمـيـن أولاً", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        'التأكد من انه تم تحديد اسم الشركة
        If (ComName.Text.Trim = "") Then
            XtraMessageBox.Show("الرجـاء إدخـال اسـم الـشـركـة الـمؤمـنـة أولاً", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        'التأكد من صحة هاتف الشركة
        If mobile.Text.Length > 0 And mobile.Text.Length < 9 Then
            XtraMessageBox.Show("الرجـاء التـأكـد مـن رقـم هـاتـف شركة التأمين", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            mobile.Select()
            mobile.SelectAll()
            Exit Sub
        End If

        ' The representative name and phone must be given together or left out together; one
        ' without the other is refused.
        If (mandob_name.Text <> "" And mandob_mobile.Text = "") Or (mandob_name.Text = "" And mandob_mobile.Text <> "") Then
            XtraMessageBox.Show("الرجـاء التـأكـد مـن بـيـانـات الـمنـدوب", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            mandob_name.Select()
            mandob_name.SelectAll()
            Exit Sub
        End If

        'التأكد من صحة هاتف المندوب
        If mandob_mobile.Text.Length > 0 And mandob_mobile.Text.Length < 9 Then
            XtraMessageBox.Show("الرجـاء التـأكـد مـن رقـم هـاتـف الـمنـدوب", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            mandob_mobile.Select()
            mandob_mobile.SelectAll()
            Exit Sub
        End If

        ' This existence check picks the path. With no non-deleted row for this ComNo, the company
        ' is inserted with a new tree account. Otherwise it is updated after confirmation. A
        ' soft-deleted row with the same number takes the insert path.
        If OBJ.CheckRecordExsist("SELECT * FROM TblCompany WHERE ComNo=" & OBJ.ToDec(ComNo.Text) & " AND ISNULL(Del,0)<>1") = False Then
            ' The parent account comes from the TreeID_HospitalCompany field of TreeDr. Without a
            ' matching TblTree row no company can be added, and this check happens before anything
            ' is written.
            Dim PDT As DataTable = OBJ.GetDataTable("SELECT * FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeDr("TreeID_HospitalCompany")))
            If IsNothing(PDT) Or PDT.Rows.Count = 0 Then
                XtraMessageBox.Show("لا يـمـكن إنشاء حسـاب لـشركة الـتأمين هـذه لأن حسـاب الشركات غير محدد في شجرة الحسابات", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            Dim ParentTreeDr As DataRow = PDT.Rows(0)
            ' AddNewRowByTableName takes its values from the form's controls, so the company row
            ' is stored before the tree account is built. A later failure leaves it without the
            ' TreeID set further down.
            ERR = OBJ.AddNewRowByTableName("TblCompany", Me, False, Nothing)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmCompany.BtnSave_Click", Me, MessageBoxIcon.Exclamation)
            Else
                ' The inserted ComNo is taken as the current maximum, replacing the number
                ' proposed by BtnNew_Click.
                Dim NewComNo As Double = OBJ.GetMaxID("TblCompany", "ComNo", "")
                ComNo.Text = NewComNo
                'إضافة الشركة إلى شـجـرة الـحـسـابات
                Dim TreeID As Object = ParentTreeDr("TreeID")
                Dim TreeNum As Object = ParentTreeDr("TreeNum")
                Dim TreeLevel As Object = ParentTreeDr("TreeLevel")
                Dim Val As Integer = 0
                Dim TreeType As Object = ParentTreeDr("TreeType")
                Dim IsSimpleNature As String = ""
                Dim TreeName As String = com_tamen_name.Text.Trim
                Dim MelsavelFirstMa As Double = 0
                Dim MelsavelFirstDa As Double = 0
                Dim TreeNote As String = ""
                Dim ContCode As String = ""
                Dim MobileNo As String = ""
                Dim TreeAddress As String = ""
                Dim TreeDetails As String = ""
                Dim TreeGroup As String = ""
                Dim CostID As Integer = 0

                ' Child count plus one, used as the sequence when the parent has no children or is
                ' the root.
                Dim NewNo As Object = OBJ.ToDec(OBJ.GetValue("SELECT COUNT(TreeNum) AS TreeNum FROM TblTree WHERE TreeParentID=" & OBJ.ToDec(TreeID), "TreeNum")) + 1

                ' The largest existing child number, compared as bigint so "1210" sorts above
                ' "129"; empty when the parent has no children.
                Dim NewNo2 As String = "SELECT TOP(1) TreeNum AS TreeNum FROM TblTree WHERE TreeParentID=" & OBJ.ToDec(TreeID) & " ORDER BY CAST(TreeNum AS bigint) DESC "
                Dim NewNo22 As String = OBJ.GetValue(NewNo2, "TreeNum")
                Dim FirstCode As String
                ' With no parent the account number is just the sequence: 3 existing root children
                ' give "4".
                If OBJ.ToDec(TreeID) = 0 Then
                    TreeID = 0
                    TreeNum = ""
                    IsSimpleNature = ""
                    TreeLevel = 0
                    FirstCode = 0
                    Val = 0
                    IsSimpleNature = NewNo
                    FirstCode = NewNo
                ElseIf OBJ.ToDec(TreeID) <> 0 Then
                    Val = OBJ.ToDec(TreeLevel) + 1
                    If NewNo22.Trim = "" Then
                        ' First child of parent "12": count 0 gives NewNo 1, and the number
                        ' becomes "12" & "00" & "1" = "12001".
                        IsSimpleNature = TreeNum & "00" & NewNo
                        FirstCode = TreeNum & "-" & NewNo
                    Else
                        Dim StrIsSimpleNature As String = NewNo22.ToString
                        ' The parent prefix is stripped from the largest child number before
                        ' GetNextSerial builds the suffix. With parent "12" and largest child
                        ' "12005", GetNextSerial gets "005" and the result is "12" followed by its
                        ' output.
                        Dim RetStr As String = If(StrIsSimpleNature.StartsWith(TreeNum.ToString()), StrIsSimpleNature.Substring(TreeNum.ToString().Length), StrIsSimpleNature)
                        ' When the largest child equals the parent number, stripping leaves
                        ' nothing, so the parent number itself is passed on.
                        If RetStr = "" Then
                            RetStr = TreeNum
                        End If
                        IsSimpleNature = TreeNum & GetNextSerial(RetStr)
                        FirstCode = IsSimpleNature.Replace(TreeNum, TreeNum & "-")
                    End If
                End If
                ' A number that converts to zero aborts the tree insert with an error instead of
                ' writing the account.
                If OBJ.ToDec(IsSimpleNature) <> 0 Then
                    ERR = ""

                    ' The new account sits one level under the parent and uses the parent's
                    ' TreeType and the system currency. It starts with zero opening balances and
                    ' HideTree 0.
                    Dim row As New Dictionary(Of String, Object) From {
                        {"TreeParentID", TreeID},
                        {"TreeLevel", Val},
                        {"TreeNum", IsSimpleNature},
                        {"TreeName", TreeName},
                        {"TreeType", TreeType},
                        {"MelsavelFirstMa", MelsavelFirstMa},
                        {"MelsavelFirstDa", MelsavelFirstDa},
                        {"TreeNote", TreeNote},
                        {"ContCode", ContCode},
                        {"MobileNo", MobileNo},
                        {"TreeAddress", TreeAddress},
                        {"TreeDetails", TreeDetails},
                        {"HideTree", 0},
                        {"TreeCurrID", SysCurrID},
                        {"TreeCostID", CostID},
                        {"TreeGroup", TreeGroup},
                        {"SaveUser", User},
                        {"SaveDate", Format(Now, "yyyy-MM-dd")},
                        {"SaveTime", Format(Now, "HH:mm:ss")}
                    }
                    ' ERR gains a leading newline even on success; the Trim checks below remove it
                    ' so only real error text counts.
                    ERR &= vbNewLine & OBJ.AddFieldRow("TblTree", row)
                    If ERR.Trim <> "" Then
                        ERR &= "لم يتم حفظ السجل"
                    End If
                Else
                    ERR &= "تم إلغاء حفظ السجل, رقم حـسـاب غير صالح"
                End If
                If ERR.Trim <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ بعض السجلات" & vbNewLine & ERR.Trim, "FrmCompany.BtnSave_Click", Me, MessageBoxIcon.Error)
                Else
                    ' The new account's TreeID is read back as the highest TreeID under the same
                    ' parent, which assumes the row just added has the largest value there.
                    Dim NewTreeID As Double = OBJ.GetMaxID("TblTree", "TreeID", " WHERE TreeParentID=" & OBJ.ToDec(TreeID))
                    ' Linking the company to its account also stamps the save user, date and time
                    ' and sets Del to 0.
                    Dim Doon As String = "UPDATE TblCompany SET TreeID=" & NewTreeID & ", SaveUser=" & User & ", SaveDate='" & Format(Now, "yyyy-MM-dd") & "', SaveTime='" & Format(Now, "HH:mm:ss") & "', Del=0 WHERE ComNo=" & NewComNo
                    OBJ.SqlCommand(Doon, False)
                    XtraMessageBox.Show("تم حفظ الحسابات  بنجاح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    SetUserHistory(0, OBJ.ToDec(ComNo.Text), "إضافة شركة تأمين", "إضافة شركة تأمين [ " & OBJ.ToDec(ComNo.Text) & " - " & ComName.Text.Trim & " ]  عند الساعة: " & Now & " ")
                End If
            End If

        Else
            ' The default button is No, so pressing Enter cancels the update.
            If XtraMessageBox.Show("هل تريد تأكـيـد التعديل ؟", "تأكيد التعديل", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                Exit Sub
            End If
            ' UpdateRowByTableName writes the form's control values to the row keyed by ComNo.
            ERR = OBJ.UpdateRowByTableName("TblCompany", "ComNo", OBJ.ToDec(ComNo.Text), Me, False, False, Nothing)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmCompany.BtnSave_Click", Me, MessageBoxIcon.Exclamation)
            Else
                Dim Doon As String
                Doon = "UPDATE TblCompany SET EditUser=" & User & ", EditDate='" & Format(Now, "yyyy-MM-dd") & "', EditTime='" & Format(Now, "HH:mm:ss") & "' WHERE ComNo=" & OBJ.ToDec(ComNo.Text)
                OBJ.SqlCommand(Doon, False)
                SetUserHistory(0, OBJ.ToDec(ComNo.Text), "تعديل شركة تأمين", "تعديل شركة تأمين [ " & OBJ.ToDec(ComNo.Text) & " - " & ComName.Text.Trim & " ]  عند الساعة: " & Now & " ")
                ' The linked account is renamed to the insurer name. TreeID here is the form
                ' control loaded with the record, not the local variable of the insert path.
                ' Single quotes are doubled for the N'' literal.
                ERR = OBJ.SqlCommand("UPDATE TblTree SET TreeName=N'" & com_tamen_name.Text.Trim.Replace("'", "''") & "' WHERE TreeID=" & OBJ.ToDec(TreeID.Text), False)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmCompany.BtnSave_Click", Me, MessageBoxIcon.Exclamation)
                End If
            End If
        End If
        ' Runs after the insert or update attempt whether it succeeded or showed an error, so the
        ' form is reset either way.
        BtnNew_Click(Nothing, Nothing)
    End Sub
    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        ' With ComNo zero the click does nothing.
        If OBJ.ToDec(ComNo.Text) <> 0 Then
            'التأكد من انه تم تحديد اسم الشركة
            If (ComName.Text.Trim = "") Then
                XtraMessageBox.Show("الرجـاء إدخـال اسـم الشركة الـمؤمـنـة أولاً", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            If XtraMessageBox.Show("هل تريد تأكـيـد الـحـذف ؟", "تأكيد الـحـذف", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                Exit Sub
            End If
            Dim Doon As String
            ' Soft delete: the row stays in TblCompany with Del=1 and delete stamps, and no
            ' TblTree row is changed here.
            Doon = "UPDATE TblCompany SET Del=1, DeleteUser=" & User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE ComNo=" & OBJ.ToDec(ComNo.Text)
            ERR = OBJ.SqlCommand(Doon, False)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmCompany.BtnDelete_Click", Me, MessageBoxIcon.Exclamation)
            Else
                SetUserHistory(0, OBJ.ToDec(ComNo.Text), "حذف شركة تأمين", "حذف شركة تأمين [ " & OBJ.ToDec(ComNo.Text) & " - " & ComName.Text.Trim & " ]  عند الساعة: " & Now & " ")
            End If
            BtnNew_Click(Nothing, Nothing)
        End If
    End Sub
    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        OBJ.ClearControls(Me, "CLEAR")
        ' The grid and insurer list show only rows where Del is not 1; a null Del counts as not
        ' deleted.
        OBJ.FillDataGrid(GridControl1, "SELECT * FROM TblCompany WHERE ISNULL(Del,0)<>1 ORDER BY ComNo", False)
        OBJ.FillDxList(com_tamen_name, "SELECT DISTINCT ComTamenName FROM TblCompany WHERE ISNULL(Del,0)<>1", "ComTamenName")
        ' Proposes the next number as max+1; an insert later re-reads the maximum rather than
        ' keeping this value.
        ComNo.Text = OBJ.GetMaxID("TblCompany", "ComNo", "") + 1
        com_tamen_name.Select()
    End Sub
    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Dim FrameInfo As New VelratoReportFrameInfo With {
            .Title = SilaGridPrint.TitleFromCaption(Me.Text),
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now
        }
        ' Previews the grid as currently displayed, titled from the form caption.
        SilaGridPrint.ShowPreview(GridView1.GridControl, FrameInfo)
        SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ]  عند الساعة: " & Now & " ")
    End Sub
    Private Sub com_tamen_name_SelectedIndexChanged(sender As Object, e As EventArgs) Handles com_tamen_name.SelectedIndexChanged
        If com_tamen_name.Text.Trim <> "" Then
            ' Lists the companies under the chosen insurer, with ComNo carried as each item's
            ' value for com_name_SelectedIndexChanged.
            OBJ.FillDxList(ComName, "SELECT * FROM TblCompany WHERE ISNULL(Del,0)<>1 AND ComTamenName=N'" & com_tamen_name.Text.Trim.Replace("'", "''") & "'", "ComName", "ComNo")
        Else
            ComName.Properties.Items.Clear()
        End If
    End Sub
    Private Sub com_name_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComName.SelectedIndexChanged
        Try
            ' Loads the chosen company into the form's controls. Any failure, such as no selected
            ' item, is ignored and the form keeps its contents.
            OBJ.GetDataRowByQuery("SELECT * FROM TblCompany WHERE ComNo=" & ComName.SelectedItem.Value1 & " AND ISNULL(Del,0)<>1", Me)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub GridView_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try
            OBJ.ClearControls(Me, "CLEAR")
            ' Because the form is cleared first, a double-click on a row without ComNo leaves a
            ' blank form.
            If GridView1.GetFocusedRowCellValue(G_com_no) = Nothing Then
                Exit Sub
            End If
            OBJ.GetDataRowByQuery("SELECT * FROM TblCompany WHERE ComNo=" & GridView1.GetFocusedRowCellValue(G_com_no) & " AND ISNULL(Del,0)<>1", Me)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmCompany.GridView_DoubleClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub
    ''' <summary>
    ''' F10 and F11 both save; Escape closes only without modifiers and when VelratoEscClose allows it.
    ''' </summary>
    Private Sub FrmCompany_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Besides F10/F11 and Escape, F12 deletes, F1 starts a new entry and F2 prints.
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
        ElseIf e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None Then
            If VelratoEscClose.ShouldClose(Me) Then
                e.Handled = True
                Me.Close()
            End If
        End If
    End Sub
End Class
