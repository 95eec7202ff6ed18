' Runs the patient-case form's delete, reset and load actions, plus helpers for entering the name,
' place of residence and age. A case loads through SickNo_KeyDown or GridView1_DoubleClick. Both
' save the requested number, reset the form with BtnNew_Click, fill the controls from
' BuildSickLoadQuery through OBJ.GetDataRowByQuery, then warn if a case with its own account tree
' node has a name that differs from that node's name. The form-level flags Skip_Fill_Grid and
' Skip_Checked let a caller stop the reset from re-running the grid search or from resetting the
' checkbox flag itself. BirthDate and age_yer update each other, and BirthDate.Tag set to Dont_Do
' stops the echo back.
Imports DevExpress.XtraEditors

Partial Public Class FrmSick
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        ' A zero SickNo means no case is loaded, so there is nothing to delete.
        If OBJ.ToDec(SickNo.Text) = 0 Then Exit Sub
        ' User 0 skips the permission check; any other user needs a nonzero ChDeleteSick flag on
        ' UserDr.
        If User <> 0 AndAlso UserDr("ChDeleteSick") = 0 Then
            Dim msg = "لـيـس لـديـك الـصلاحـيـات اللازمـة لـتـنـفـيـذ هـذا الإجـراء"
            ' The warning appears only for a real click; a call with Nothing event args returns
            ' silently.
            If Not IsNothing(e) Then
                Call XtraMessageBox.Show(msg, "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            Exit Sub
        End If
        If SickName.Text.Trim = "" Then Call XtraMessageBox.Show("الرجــاء إخــتــيــار الحـالة أولاً", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub


        ' Deletion is blocked if the case's tree node, unless it is the shared
        ' TreeID_HospitalOutsideEiada node, has live TblQaid rows, or if any live TblKhedma row
        ' carries this SickNo. Rows with Del=1 are ignored in both checks.
        Dim HasFatora1 = OBJ.ToDec(TreeID.Text) <> TreeDr("TreeID_HospitalOutsideEiada") AndAlso OBJ.CheckRecordExsist("Select QaidID FROM TblQaid WHERE TreeID=" & OBJ.ToDec(TreeID.Text) & " AND ISNULL(Del,0)<>1")
        Dim HasFatora2 = OBJ.CheckRecordExsist("Select FatoraID FROM TblKhedma WHERE SickNo=" & OBJ.ToDec(SickNo.Text) & " AND ISNULL(Del,0)<>1")
        If HasFatora1 OrElse HasFatora2 Then
            Call XtraMessageBox.Show("لا يـمـكن حـذف هـذه الحـالة لأن لـديــها حــركــة", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
        End If

        ' Button2 makes No the default, so pressing Enter cancels the delete.
        If XtraMessageBox.Show("هل تريد تأكـيــد الـحـذف ؟", "تأكيد الـحـذف", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then Exit Sub
        ' A case with its own tree node (nonzero and not the shared node) is rechecked for entries
        ' and has its node hidden as well. Every later statement runs only while ERR is empty, so
        ' the first failure stops the rest. Nothing here undoes statements that already ran, which
        ' is why the failure message asks the user to reread the record.
        If OBJ.ToDec(TreeID.Text) <> 0 AndAlso OBJ.ToDec(TreeID.Text) <> TreeDr("TreeID_HospitalOutsideEiada") Then
            Dim HasMord = OBJ.CheckRecordExsist("Select * FROM TblQaid WHERE TreeID=" & OBJ.ToDec(TreeID.Text) & " AND ISNULL(Del,0)<>1")
            If HasMord Then Call XtraMessageBox.Show("لا يـمـكن حـذف هـذا الـحـسـاب لأن لـديـه حـركـة", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
            ' This is a soft delete: rows keep their data and get Del=1 with the deleting user,
            ' the date as yyyy-MM-dd and the time as HH:mm:ss.
            Dim Sql = "UPDATE TblSick SET Del=1, DeleteUser=" & User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE SickNo=" & OBJ.ToDec(SickNo.Text)
            ERR = OBJ.SqlCommand(Sql)
            Dim Sql1 = "UPDATE TblSickNo SET Del=1, DeleteUser=" & User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE SickNo=" & OBJ.ToDec(SickNo.Text)
            If ERR = "" Then ERR = OBJ.SqlCommand(Sql1)
            Dim Sql2 = "UPDATE TblFingerPrint SET Del=1, DeleteUser=" & User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE SickNo=" & OBJ.ToDec(SickNo.Text)
            If ERR = "" Then ERR = OBJ.SqlCommand(Sql2)

            ' HideTree=1 hides the case's own account node instead of removing it.
            If ERR = "" Then ERR = OBJ.SqlCommand("UPDATE TblTree SET HideTree=1 WHERE TreeID=" & OBJ.ToDec(TreeID.Text))
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure(
                    "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                    ERR,
                    "FrmSick.BtnDelete_Click",
                    Me,
                    MessageBoxIcon.Exclamation)
            End If
        Else
            ' The node here is zero or the shared one, so the tree is left untouched and only the
            ' three case tables are flagged.
            Dim Sql1 = "UPDATE TblSickNo SET Del=1, DeleteUser=" & User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE SickNo=" & OBJ.ToDec(SickNo.Text)
            ERR = OBJ.SqlCommand(Sql1)
            Dim Sql = "UPDATE TblSick SET Del=1, DeleteUser=" & User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE SickNo=" & OBJ.ToDec(SickNo.Text)
            If ERR = "" Then ERR = OBJ.SqlCommand(Sql)
            Dim Sql2 = "UPDATE TblFingerPrint SET Del=1, DeleteUser=" & User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE SickNo=" & OBJ.ToDec(SickNo.Text)
            If ERR = "" Then ERR = OBJ.SqlCommand(Sql2)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure(
                    "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                    ERR,
                    "FrmSick.BtnDelete_Click",
                    Me,
                    MessageBoxIcon.Exclamation)
            End If
        End If

        ' The form is reset after both branches, even when ERR reported a failure.
        Call BtnNew_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Clears the form for a new case and is also used as the reset step before each load.
    ''' </summary>
    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        Try
            Grp_name.Enabled = False
            mobile_search.Select() : mobile_search.SelectAll()
            ' If Skip_Checked was already True, the caller owns that flag and it stays True.
            ' Otherwise it is raised only while the two checkboxes are cleared and then lowered
            ' again.
            Dim Skip = False
            If Skip_Checked = True Then Skip = True
            If Skip = False Then Skip_Checked = True
            ChPrivate.Checked = False : ChCompany.Checked = False : btn_company_card.Enabled = False
            If Skip = False Then Skip_Checked = False
            BtnSave.Enabled = True : btn_edit.Enabled = False
            ' Loads done from the grid set Skip_Fill_Grid so the grid keeps its current rows.
            If Skip_Fill_Grid = False Then
                QueueSickSearch("")
            End If
            OBJ.ClearControls(Me, "CLEAR")
            ' Setting this default fires BirthDate_EditValueChanged, which refills age_yer from
            ' it.
            BirthDate.EditValue = New Date(Now.Year, 1, 1)
            Del.Text = "0"
            ' New cases start on the shared TreeID_HospitalOutsideEiada node, not on a node of
            ' their own.
            TreeID.Text = TreeDr("TreeID_HospitalOutsideEiada")
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Opens the company card only for a case saved in TblSick, then reloads the case. Nothing args
    ''' pass SickNo_KeyDown's Enter check.
    ''' </summary>
    Private Sub btn_company_card_Click(sender As Object, e As EventArgs) Handles btn_company_card.Click
        If OBJ.CheckRecordExsist("SELECT * FROM TblSick WHERE SickNo=" & OBJ.ToDec(SickNo.Text)) = False Then XtraMessageBox.Show("عـذراً... هـذه الحـالة غـيـر مـوجـود", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
        Dim Frm As New FrmCompanyCard
        Frm.SickNo.Text = OBJ.ToDec(SickNo.Text)
        Frm.ShowDialog()
        SickNo_KeyDown(Nothing, Nothing)
    End Sub
    Private Sub mobile_search_Enter(sender As Object, e As EventArgs) Handles mobile_search.Enter
        mobile_search.SelectAll()
    End Sub

    ''' <summary>
    ''' Enter, or a call with Nothing args, loads the focused row's case and moves focus to
    ''' btn_sick_fatora.
    ''' </summary>
    Private Sub GridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridView1.KeyDown
        If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then

            If GridView1.RowCount = 0 Then Exit Sub
            If IsNothing(GridView1.GetFocusedRowCellValue(colSickNo)) Then Exit Sub

            SickNo.Text = GridView1.GetFocusedRowCellValue(colSickNo)
            Call SickNo_KeyDown(Nothing, Nothing)
            btn_sick_fatora.Select()
        End If
    End Sub


    ''' <summary>
    ''' Loads the case typed in SickNo when Enter is pressed, or when called with Nothing args.
    ''' </summary>
    Private Sub SickNo_KeyDown(sender As Object, e As KeyEventArgs) Handles SickNo.KeyDown
        If e Is Nothing OrElse e.KeyCode = Keys.Enter Then
            Try
                ' The number is read before BtnNew_Click, because that reset clears SickNo. For
                ' example, with "15" typed, NewNo keeps 15 and the query still loads case 15.
                Dim NewNo As Object = OBJ.ToDec(SickNo.Text)
                SickName.Tag = "CLEAR"
                Call BtnNew_Click(Nothing, Nothing)
                SickName.Tag = ""
                ' A zero or blank number leaves the form freshly cleared.
                If OBJ.ToDec(NewNo) = 0 Then Exit Sub

                OBJ.GetDataRowByQuery(BuildSickLoadQuery(NewNo), Me)

                ' A case with an EmpID that still sits on the shared node is passed to
                ' add_tree_num.
                If OBJ.ToDec(EmpID.Text) <> 0 AndAlso TreeID.Text = TreeDr("TreeID_HospitalOutsideEiada") Then
                    add_tree_num()
                End If
                Dim SickNoTrue = (OBJ.ToDec(SickNo.Text) <> 0)
                Dim NotHospitalOutsideEiada = (OBJ.ToDec(TreeID.Text) <> TreeDr("TreeID_HospitalOutsideEiada"))
                ' The warning fires when the case has its own node and the node name is blank or
                ' differs after trimming. For example, SickName "A B" against TreeName "A C" on
                ' node 500 warns.
                Dim NameNotEqual As Boolean = (TreeID.Text.Trim = "" OrElse TreeName.Text.Trim = "" OrElse SickName.Text.Trim <> TreeName.Text.Trim)
                If SickNoTrue AndAlso NotHospitalOutsideEiada AndAlso NameNotEqual Then
                    Call XtraMessageBox.Show("يوجد خـطأ في بيانات حسـاب المريض المالي, الرجاء التأكد", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
                SickName.Select()
                SickName.SelectAll()
                ' Save is turned off after loading, because SickNo_TextChanged turns it back on
                ' whenever the number becomes nonzero.
                BtnSave.Enabled = False
            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailureWithSeverity(
                    "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.",
                    ex,
                    "FrmSick.SickNo_KeyDown",
                    Me,
                    ex.Message,
                    MessageBoxIcon.Exclamation,
                    "")
            End Try
        End If

    End Sub


    ''' <summary>
    ''' Opens the search with the current SickNo text as its starting value.
    ''' </summary>
    Private Sub SickNo_DoubleClick(sender As Object, e As EventArgs) Handles SickNo.DoubleClick
        OpenSickSearch(SickNo.Text)

    End Sub

    ''' <summary>
    ''' A zero SickNo shows the split-name group and makes SickName editable, unless a grid load is
    ''' running. A loaded number locks SickName and hides the group.
    ''' </summary>
    Private Sub SickNo_TextChanged(sender As Object, e As EventArgs) Handles SickNo.TextChanged
        If OBJ.ToDec(SickNo.Text) = 0 And Not Skip_Fill_Grid Then
            SickName.ReadOnly = False
            Grp_name.Visible = True
        Else
            SickName.ReadOnly = True
            BtnSave.Enabled = True
            btn_edit.Enabled = False
            Grp_name.Visible = False
        End If
    End Sub

    Private Sub EmpID_DoubleClick(sender As Object, e As EventArgs) Handles EmpID.DoubleClick
        OpenSickSearch(EmpID.Text)
    End Sub

    ''' <summary>
    ''' Offers up to 50 distinct non-empty places from live cases in alphabetical order. Columns i
    ''' and no carry the same row number.
    ''' </summary>
    Private Sub SickPlace_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles SickPlace.ButtonClick
        Dim Frm As New FrmSearch
        Dim Sql = "SELECT TOP(50) ROW_NUMBER() OVER(ORDER BY SickPlace) AS i, ROW_NUMBER() OVER(ORDER BY SickPlace) AS no, SickPlace AS name FROM (SELECT DISTINCT SickPlace FROM TblSick WHERE SickPlace IS NOT NULL AND SickPlace<>N'' AND Del<>1) a ORDER BY SickPlace"
        Frm.Query = Sql
        Frm.GridView1.Columns.ColumnByName("colName").Caption = "مكان الإقامة"
        Frm.ShowDialog()
        ' A blank pick leaves the typed place unchanged.
        If Frm.ReturnedName.Trim <> "" Then SickPlace.Text = Frm.ReturnedName
    End Sub

    Private Sub SickPlace_KeyDown(sender As Object, e As KeyEventArgs) Handles SickPlace.KeyDown
        ' In VB, And binds tighter than Or, so this reads as (Enter on an empty field) or Up or
        ' Down.
        If e.KeyCode = Keys.Enter And SickPlace.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            SickPlace_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub SickName_Leave(sender As Object, e As EventArgs) Handles SickName.Leave
        SickName.Text = OBJ.Check_name(SickName.Text)
    End Sub

    ''' <summary>
    ''' Rebuilds the full name from the four parts with single spaces between them. Empty parts
    ''' leave extra spaces before Check_name runs; for example, "Ali", "", "Hasan", "" gives "Ali
    ''' Hasan ".
    ''' </summary>
    Private Sub name_EditValueChanged(sender As Object, e As EventArgs) Handles name_1.EditValueChanged, name_2.EditValueChanged, name_3.EditValueChanged, name_4.EditValueChanged
        SickName.Text = name_1.Text.Trim & " " & name_2.Text.Trim & " " & name_3.Text.Trim & " " & name_4.Text.Trim
        SickName.Text = OBJ.Check_name(SickName.Text)
    End Sub


    Private Sub name_Leave(sender As Object, e As EventArgs) Handles name_4.Leave, name_3.Leave, name_2.Leave, name_1.Leave
        Dim T As TextEdit = TryCast(sender, TextEdit)
        T.Text = OBJ.Check_name(T.Text.Trim())
    End Sub
    ''' <summary>
    ''' Space jumps to the next part with the caret at its end, but not from name_4. When the part
    ''' is exactly ام or بن, focus stays and the space is typed into the same box. Backspace in an
    ''' empty part jumps back, except from name_1.
    ''' </summary>
    Private Sub name_KeyDown(sender As Object, e As KeyEventArgs) Handles name_4.KeyDown, name_3.KeyDown, name_2.KeyDown, name_1.KeyDown
        Dim T As TextEdit = TryCast(sender, TextEdit)
        If e.KeyCode = Keys.Space Then
            If T.Text.Trim() = "ام" Or T.Text.Trim() = "بن" Then
            Else

                If T.Name = "name_1" Then name_2.Select() : name_2.SelectionStart = name_2.Text.Length : Exit Sub
                If T.Name = "name_2" Then name_3.Select() : name_3.SelectionStart = name_3.Text.Length : Exit Sub
                If T.Name = "name_3" Then name_4.Select() : name_4.SelectionStart = name_4.Text.Length : Exit Sub
            End If
        ElseIf e.KeyCode = Keys.Back Then
            If T.Text.Trim() = "" Then
                If T.Name = "name_2" Then name_1.Select() : name_1.SelectionStart = name_1.Text.Length : Exit Sub
                If T.Name = "name_3" Then name_2.Select() : name_2.SelectionStart = name_2.Text.Length : Exit Sub
                If T.Name = "name_4" Then name_3.Select() : name_3.SelectionStart = name_3.Text.Length : Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works like SickNo_KeyDown, but loads from the focused grid row with Skip_Fill_Grid raised
    ''' during the reset so the grid's rows survive. Both flags are lowered again on the error path
    ''' too.
    ''' </summary>
    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try
            If GridView1.GetFocusedRowCellValue(colSickNo) = Nothing Then Exit Sub
            SickName.Tag = "CLEAR"
            Dim NewNo As Object = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colSickNo))
            ' While this flag is True, SickNo_TextChanged locks SickName and hides the name group
            ' even before a number arrives.
            Skip_Fill_Grid = True
            Call BtnNew_Click(Nothing, Nothing)
            Dim sick_query As String = BuildSickLoadQuery(NewNo)
            OBJ.GetDataRowByQuery(sick_query, Me)
            Dim SickNoTrue As Boolean = (OBJ.ToDec(SickNo.Text) <> 0)
            Dim NotHospitalOutsideEiada As Boolean = (OBJ.ToDec(TreeID.Text) <> OBJ.ToDec(TreeDr("TreeID_HospitalOutsideEiada")))
            Dim NameNotEqual As Boolean = (TreeID.Text.Trim = "" OrElse TreeName.Text.Trim = "" OrElse SickName.Text.Trim <> TreeName.Text.Trim)
            If SickNoTrue AndAlso NotHospitalOutsideEiada AndAlso NameNotEqual Then
                Call XtraMessageBox.Show("يوجد خـطأ في بيانات حسـاب المريض المالي, الرجاء التأكد", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            Skip_Fill_Grid = False
            SickName.Tag = ""
            SickName.Select()
            SickName.SelectAll()
            BtnSave.Enabled = False
            ' Focus returns to the grid so the user can keep browsing rows.
            GridControl1.Select()
        Catch ex As Exception
            Skip_Fill_Grid = False
            SickName.Tag = ""
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.",
                ex,
                "FrmSick.GridView1_DoubleClick",
                Me,
                ex.Message,
                MessageBoxIcon.Exclamation,
                "")
        End Try
    End Sub


    Private Sub BirthDate_EditValueChanged(sender As Object, e As EventArgs) Handles BirthDate.EditValueChanged
        Try
            ' Dont_Do marks changes made by age_Leave, so the approximate date does not overwrite
            ' the age the user typed.
            If BirthDate.Tag = "Dont_Do" Then Exit Sub
            If IsNothing(BirthDate.EditValue) Then Exit Sub
            Dim BirthDateDt = CDate(BirthDate.EditValue)
            age_yer.Text = VelratoPatientAge.ArabicDisplayFromBirthDate(BirthDateDt, Now)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Turns the typed age into a month count stored in AgeMonths, rewrites age_yer in display form
    ''' and sets an approximate BirthDate. The warning text describes the input as years.months with
    ''' months from 0 to 11; for example, 1.3 means one year and three months.
    ''' </summary>
    Private Sub age_Leave(sender As Object, e As EventArgs) Handles age_yer.Leave
        Try
            Dim txt = age_yer.Text.Trim
            If txt = "" Then Exit Sub

            Dim total_months As Integer
            If Not VelratoPatientAge.TryParseInput(txt, total_months) Then
                XtraMessageBox.Show("أدخـل الـعـمـر بصيغة سنة.شهر والـشـهـر مـن 0 إلى 11. مثال: 1.3 = سنة و3 شهور، و5 = خمس سنوات.", "الـعـمـر", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                age_yer.Select() : age_yer.SelectAll()
                Exit Sub
            End If

            ' The invariant culture keeps the stored month count free of locale digit or grouping
            ' formatting.
            AgeMonths.Text = total_months.ToString(Globalization.CultureInfo.InvariantCulture)
            age_yer.Text = VelratoPatientAge.ArabicDisplayFromMonths(total_months)

            Dim approximateBirthDate = VelratoPatientAge.ApproximateBirthDate(total_months, Now)
            ' The tag is set before the value changes and cleared afterwards, so
            ' BirthDate_EditValueChanged skips this one change.
            BirthDate.Tag = "Dont_Do"
            BirthDate.EditValue = approximateBirthDate
            BirthDate.Tag = ""
        Catch ex As Exception
        End Try
    End Sub

    Private Sub age_Enter(sender As Object, e As EventArgs) Handles age_yer.Enter
        With TryCast(sender, DevExpress.XtraEditors.TextEdit)
            .SelectAll()
        End With
    End Sub

    ''' <summary>
    ''' The age and guarantor-mobile boxes share one key filter through OBJ.AllowDicemal with 3 as
    ''' its argument.
    ''' </summary>
    Private Sub txt_KeyPress(sender As Object, e As KeyPressEventArgs) Handles age_yer.KeyPress, KafilMobile.KeyPress
        Dim T As TextEdit = TryCast(sender, TextEdit)
        OBJ.AllowDicemal(T, e, 3)
    End Sub

    Private Sub age_yer_TextChanged(sender As Object, e As EventArgs) Handles age_yer.TextChanged
        Dim v = age_yer.Text
        If String.IsNullOrWhiteSpace(v) Then Exit Sub
    End Sub

End Class
