' Event handlers for the tree account form, plus two shared validators. The lookup combo boxes
' share one pattern: a click, the drop button, Up/Down, or Enter on empty text opens FrmSearch
' over distinct values from TblTree, and Back/Delete clears the box. The cost center box works the
' same way but uses FrmTreeCost and also fills TreeCostID. Other handlers colour grid rows, derive
' payroll hour figures, and switch the keyboard language around CarIDNo. The renumbering helpers
' only check numbers and return a message; they change no controls.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Grid
Imports ZaldaTor
Partial Public Class FrmTree
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub CurrName_Click(sender As Object, e As EventArgs) Handles TreeCurrName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        ' With the Standard style the user types freely, so a click must not open the picker.
        If TreeCurrName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
        CurrName_ButtonClick(Nothing, Nothing)
    End Sub
    Private Sub CurrID_TextChanged(sender As Object, e As EventArgs) Handles TreeCurrID.TextChanged
        Dim CurrNameBach2 As Color
        ' Any currency other than SysCurrID gets a dark gray background on the name box.
        If OBJ.ToDec(TreeCurrID.Text) <> SysCurrID Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(TreeCurrName, Color.DarkGray)
        Else
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(TreeCurrName, CurrNameBach2)
        End If
        If OBJ.ToDec(TreeCurrID.Text) = 0 Then
            CurrNameBach2 = TreeCurrName.BackColor
        End If
    End Sub
    Private Sub TreeNat_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles TreeNat.ButtonClick, TreeLocation.ButtonClick, TreeCity.ButtonClick, TreeIdType.ButtonClick, TreeGroup.ButtonClick
        Dim Trg As DevExpress.XtraEditors.ComboBoxEdit
        Trg = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        If Not IsNothing(Trg) Then
            Using F As New FrmSearch()
            ' The control's Name is also the column name and its Tag is the grid caption, so
            ' renaming a control changes the query. Values are limited to rows under the same
            ' TreeParentID.
            F.Query = "SELECT DISTINCT i=0, no=0, " & Trg.Name & " AS name FROM TblTree WHERE " & Trg.Name & " IS NOT NULL AND " & Trg.Name & "<>'' AND TreeParentID=" & OBJ.ToDec(TreeParentID.Text)
            F.GridView1.Columns.ColumnByName("colName").Caption = Trg.Tag
            F.ShowDialog()
            If F.ReturnedName <> "" Then
                Trg.Text = F.ReturnedName
                Trg.Select()
            End If
            End Using
        End If
    End Sub
    Private Sub TreeNat_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeNat.KeyDown, TreeLocation.KeyDown, TreeCity.KeyDown, TreeIdType.KeyDown, TreeGroup.KeyDown
        Dim Trg As DevExpress.XtraEditors.ComboBoxEdit
        Trg = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        If Not IsNothing(Trg) Then
            ' Up or Down always opens the picker. Enter opens it only when the box is empty, so
            ' Enter on filled text does nothing here.
            If (e.KeyCode = Keys.Enter And Trg.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
                TreeNat_ButtonClick(sender, Nothing)
            ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso Trg.Properties.TextEditStyle <> TextEditStyles.Standard Then
                Trg.Text = ""
            End If
        End If
    End Sub
    Private Sub TreeNat_Click(sender As Object, e As EventArgs) Handles TreeNat.Click, TreeLocation.Click, TreeCity.Click, TreeIdType.Click, TreeGroup.Click
        Dim Trg As DevExpress.XtraEditors.ComboBoxEdit
        Trg = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        If Not IsNothing(Trg) Then
            If Trg.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
            TreeNat_ButtonClick(sender, Nothing)
        End If
    End Sub

    Private Sub GridView1_RowStyle(sender As Object, e As RowStyleEventArgs) Handles GridView1.RowStyle
        ' Skips group rows and other negative handles, and runs of the style event on an empty
        ' grid.
        If (GridView1.RowCount = 0 Or e.RowHandle < 0) Then Exit Sub
        ' The sign of the colMelsavel display text picks the colour. For example, "-12.5" gives
        ' green, "40" gives coral, and 0 copies BackColor so there is no gradient.
        If OBJ.ToDec(GridView1.GetRowCellDisplayText(e.RowHandle, colCurrMelsavel)) < 0 Then
            e.Appearance.BackColor2 = Color.FromArgb(150, Color.LightGreen)
        ElseIf OBJ.ToDec(GridView1.GetRowCellDisplayText(e.RowHandle, colCurrMelsavel)) > 0 Then
            e.Appearance.BackColor2 = Color.FromArgb(150, Color.LightCoral)
        Else
            e.Appearance.BackColor2 = e.Appearance.BackColor
        End If
    End Sub
    Private Sub BtnArsheef_Click(sender As Object, e As EventArgs) Handles BtnArsheef.Click
        Dim BID As Object = OBJ.ToDec(TreeID.Text)
        ' An account with no ID (zero) has no archive entry to attach to.
        If BID = 0 Then Exit Sub
        SilaArchiveLauncher.Open(Me, OBJ.ToDec(7777777), BID, "بيانات حسـاب", "", False, "إضـافـة مـسـتند | " & TreeName.Text)
    End Sub
    Private Sub CarColor_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles CarMoreInfo.ButtonClick, CarYearMade.ButtonClick, CarColor.ButtonClick, CarCountry.ButtonClick, CarName.ButtonClick, ItemGearBox.ButtonClick
        ' The delete button reuses the Delete-key clearing in CarColor_KeyDown. The mark lets
        ' CarColor_Click exit when ConsumeDeleteButtonClick returns True for the click that
        ' follows, so the picker does not reopen.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            CarColor_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Dim Trg As DevExpress.XtraEditors.ComboBoxEdit
        Trg = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)

        If Not IsNothing(Trg) Then
            Dim F As New FrmSearch()
            ' Unlike the TreeNat group, values come from all rows of TblTree, with no parent
            ' filter.
            F.Query = "SELECT DISTINCT i=0, no=0, " & Trg.Name & " AS name FROM TblTree WHERE " & Trg.Name & " IS NOT NULL AND " & Trg.Name & "<>'' "
            F.GridView1.Columns.ColumnByName("colName").Caption = Trg.Tag
            F.ShowDialog()
            If F.ReturnedName <> "" Then
                Trg.Text = F.ReturnedName
                Trg.Select()
            End If
        End If
    End Sub
    Private Sub CarColor_KeyDown(sender As Object, e As KeyEventArgs) Handles CarMoreInfo.KeyDown, CarYearMade.KeyDown, CarColor.KeyDown, CarCountry.KeyDown, CarName.KeyDown, ItemGearBox.KeyDown
        Dim Trg As DevExpress.XtraEditors.ComboBoxEdit
        Trg = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        If Not IsNothing(Trg) Then
            ' Enter on empty text opens the picker only when the program setting
            ' StopAutoSelectUnity is 1. Up and Down open it regardless.
            If ((ProgDr("StopAutoSelectUnity") = 1 AndAlso e.KeyCode = Keys.Enter) And Trg.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
                CarColor_ButtonClick(sender, Nothing)
            ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso Trg.Properties.TextEditStyle <> TextEditStyles.Standard Then
                Trg.Text = ""
            End If
        End If
    End Sub
    Private Sub CarColor_Click(sender As Object, e As EventArgs) Handles CarMoreInfo.Click, CarYearMade.Click, CarColor.Click, CarCountry.Click, CarName.Click, ItemGearBox.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        Dim Trg As DevExpress.XtraEditors.ComboBoxEdit
        Trg = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)

        If Not IsNothing(Trg) Then
            If Trg.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                Exit Sub
            Else
                CarColor_ButtonClick(sender, Nothing)
            End If
        End If
    End Sub

    Private Sub CarIDNo_TextChanged(sender As Object, e As EventArgs) Handles CarIDNo.TextChanged
        ' Setting Text moves the caret, so its position is saved before the text is rewritten in
        ' upper case and restored afterwards.
        Dim x As Integer = CarIDNo.SelectionStart
        CarIDNo.Text = System.Text.RegularExpressions.Regex.Replace(CarIDNo.Text.ToUpper, "", "")
        CarIDNo.SelectionStart = x
    End Sub
    Private Sub CarIDNo_Enter(sender As Object, e As EventArgs) Handles CarIDNo.Enter
        ' The user's input language is stored so CarIDNo_Leave can restore it. If Leave ever fires
        ' without a matching Enter, it restores whatever was last stored.
        UserDefultLanguage = InputLanguage.CurrentInputLanguage.Culture.TwoLetterISOLanguageName
        OBJ.ChangeLanguage("en")
    End Sub
    Private Sub CarIDNo_Leave(sender As Object, e As EventArgs) Handles CarIDNo.Leave
        OBJ.ChangeLanguage(UserDefultLanguage)
    End Sub
    Private Sub ShowAllTree_CheckedChanged(sender As Object, e As EventArgs) Handles ShowAllTree.CheckedChanged
        ' Reruns the name-change handler with no sender, so toggling the checkbox takes effect
        ' through the same path as editing the name.
        TreeName_EditValueChanged(Nothing, Nothing)
    End Sub
    Private Sub EmpDepart_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles EmpDepart.ButtonClick, EmpNickName.ButtonClick, EmpBank.ButtonClick, EmpPayrollGroup.ButtonClick
        Dim Trg As DevExpress.XtraEditors.ComboBoxEdit
        Trg = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)

        If Not IsNothing(Trg) Then
            Dim F As New FrmSearch()
            ' Same lookup as the car fields: the control name is used as the column, and no parent
            ' filter is applied.
            F.Query = "SELECT DISTINCT i=0, no=0, " & Trg.Name & " AS name FROM TblTree WHERE " & Trg.Name & " IS NOT NULL AND " & Trg.Name & "<>'' "
            F.GridView1.Columns.ColumnByName("colName").Caption = Trg.Tag
            F.ShowDialog()
            If F.ReturnedName <> "" Then
                Trg.Text = F.ReturnedName
                Trg.Select()
            End If
        End If
    End Sub
    Private Sub EmpDepart_KeyDown(sender As Object, e As KeyEventArgs) Handles EmpDepart.KeyDown, EmpNickName.KeyDown, EmpBank.KeyDown, EmpPayrollGroup.KeyDown
        Dim Trg As DevExpress.XtraEditors.ComboBoxEdit
        Trg = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        If Not IsNothing(Trg) Then
            ' The key rules match CarColor_KeyDown, including the StopAutoSelectUnity gate on
            ' Enter.
            If ((ProgDr("StopAutoSelectUnity") = 1 AndAlso e.KeyCode = Keys.Enter) And Trg.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
                EmpDepart_ButtonClick(sender, Nothing)
            ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso Trg.Properties.TextEditStyle <> TextEditStyles.Standard Then
                Trg.Text = ""
            End If
        End If
    End Sub
    Private Sub EmpDepart_Click(sender As Object, e As EventArgs) Handles EmpDepart.Click, EmpNickName.Click, EmpBank.Click, EmpPayrollGroup.Click
        Dim Trg As DevExpress.XtraEditors.ComboBoxEdit
        Trg = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)

        If Not IsNothing(Trg) Then
            If Trg.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                Exit Sub
            Else
                EmpDepart_ButtonClick(sender, Nothing)
            End If
        End If
    End Sub
    Private Sub EmpMoratab_EditValueChanged(sender As Object, e As EventArgs) Handles EmpHoures.EditValueChanged, EmpMoratab.EditValueChanged
        ' Zero hours is skipped to avoid dividing by zero. For example, a salary of 3000 over
        ' 173.3 hours gives 17.311, shown to three decimals in both hourly fields.
        If OBJ.ToDec(EmpHoures.Text) <> 0 Then
            EmpHouresMoratab.Text = OBJ.ToDec(OBJ.ToDec(EmpMoratab.Text) / OBJ.ToDec(EmpHoures.Text), "n3")
            EmpHouresPlusMoratab.Text = EmpHouresMoratab.Text
        End If
    End Sub
    Private Sub EmpHoures_Leave(sender As Object, e As EventArgs) Handles EmpHoures.Leave
        Dim Trg As DevExpress.XtraEditors.TextEdit
        Trg = TryCast(sender, DevExpress.XtraEditors.TextEdit)

        If Not IsNothing(Trg) Then
            ' The trimmed text goes through CalcQema and is then formatted to one decimal place.
            Trg.Text = OBJ.ToDec(CalcQema(Trg.Text.Trim), "0.0")
        End If
    End Sub
    Private Sub EmpHoures_DoubleClick(sender As Object, e As EventArgs) Handles EmpHoures.DoubleClick
        Dim Houers As Object = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال عدد ساعات العمل اليومية...", "عدد ساعات العمل اليومية", ""), "0.0")
        ' A blank or zero answer at either prompt cancels without touching EmpHoures.
        If Houers = 0 Then Exit Sub

        Dim DayInWeek As Object = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال عدد أيام العمل في الاسبوع...", "عدد أيام العمل في الاسبوع", ""), "0.0")
        If DayInWeek = 0 Then Exit Sub

        ' 4.333 is weeks per month (52/12). For example, 8 hours × 5 days × 4.333 = 173.32, shown
        ' as "173.3".
        EmpHoures.Text = OBJ.ToDec(Houers * DayInWeek * 4.333, "0.0")
    End Sub

    Private Sub TreeCostName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles TreeCostName.ButtonClick
        ' Same delete-button routing as CarColor_ButtonClick, so TreeCostName_Click can exit on
        ' the click that follows.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        ' Filters, find text, grouping and sorting on the grid are all reset before the cost
        ' center dialog opens.
        GridView1.ClearColumnsFilter()
        GridView1.ClearFindFilter()
        GridView1.ClearGrouping()
        GridView1.ClearSorting()
        TreeCostName.Text.Trim()

        Dim F As New FrmTreeCost()
        F.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
        F.ShowDialog()
        ' ReturnedNo 0 means nothing was chosen, so the existing ID and name are kept. Otherwise
        ' both are set together.
        If F.ReturnedNo <> 0 Then
            TreeCostID.Text = F.ReturnedNo
            TreeCostName.Text = F.ReturnedName
            TreeCostName.Text.Trim()
        End If
        F.Dispose()
    End Sub
    Private Sub TreeCostName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeCostName.KeyDown
        If (e.KeyCode = Keys.Enter And TreeCostName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeCostName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso Not TreeCostName.ReadOnly Then
            GridView1.ClearColumnsFilter()
            GridView1.ClearFindFilter()
            GridView1.ClearGrouping()
            GridView1.ClearSorting()
            ' The cost center is only cleared when the grid has no rows after its filters are
            ' removed, and when typing is disabled.
            If GridView1.RowCount <= 0 AndAlso TreeCostName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                TreeCostName.Text = ""
                TreeCostID.Text = ""
            End If
        End If
    End Sub
    Private Sub TreeCostName_Click(sender As Object, e As EventArgs) Handles TreeCostName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If TreeCostName.Properties.TextEditStyle <> TextEditStyles.Standard Then
            TreeCostName_ButtonClick(Nothing, Nothing)
        End If
    End Sub
    Private Sub TreeNote_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TreeNote.KeyPress
        Dim Trg As DevExpress.XtraEditors.MemoEdit
        Trg = TryCast(sender, DevExpress.XtraEditors.MemoEdit)
        If Not IsNothing(Trg) Then
            ' Enter without Shift is swallowed and moves focus to the next control in tab order.
            ' Shift+Enter still inserts a line break.
            If e.KeyChar = ChrW(Keys.Return) AndAlso My.Computer.Keyboard.ShiftKeyDown = False Then
                e.Handled = True
                Call SelectNextControl(Trg, True, True, True, True)
            End If
        End If
    End Sub

    Private Sub BtnAddTreeCost_Click(sender As Object, e As EventArgs) Handles BtnAddTreeCost.Click
        ' The rights check applies only when UserDr is loaded. If UserDr is Nothing, FrmTreeCost
        ' opens without a check.
        If Not IsNothing(UserDr) Then
            If UserDr.Item("BarTreeCost") = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
            End If
        End If
        Dim cf As New FrmTreeCost()
        cf.Show(Me)
    End Sub

    ''' <summary>
    ''' Computes the first and last child numbers when renumbering the childCount active children of
    ''' a parent. Both outputs and the message are reset first, so on failure the numbers are 0.
    ''' NumberStyles.None accepts digits only, with no sign, spaces or separators. For example,
    ''' parent "12", start "1201" and 5 children give 1201..1205.
    ''' </summary>
    Private Shared Function TryBuildTreeRenumberRange(parentNumber As String, startNumber As String, childCount As Integer, ByRef firstNumber As Long, ByRef lastNumber As Long, ByRef errorMessage As String) As Boolean
        firstNumber = 0
        lastNumber = 0
        errorMessage = ""

        Dim parent As String = If(parentNumber, "").Trim()
        Dim start As String = If(startNumber, "").Trim()

        Dim parseParent As Long
        If parent = "" OrElse Not Long.TryParse(parent, Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, parseParent) OrElse parseParent <= 0 Then
            errorMessage = "رقم الحساب الرئيسي غير صالح."
            Return False
        End If
        If childCount <= 0 Then
            errorMessage = "لا توجد حسابات فرعية نشطة لإعادة ترقيمها."
            Return False
        End If
        ' The prefix test is done on the strings, so the start must be longer than the parent and
        ' begin with its digits. Parent "12" with start "12" or "13" is rejected.
        If start.Length <= parent.Length OrElse Not start.StartsWith(parent, StringComparison.Ordinal) Then
            errorMessage = "يجب أن يبدأ رقم البداية برقم الحساب الرئيسي."
            Return False
        End If
        Dim startParse As Long
        If Not Long.TryParse(start, Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, startParse) OrElse startParse <= 0 Then
            errorMessage = "رقم البداية يجب أن يكون رقماً صحيحاً ضمن نطاق Int64."
            Return False
        End If

        Dim spare As Long = childCount - 1L
        ' For the children, the range needs childCount-1 more numbers after the start. This
        ' comparison rejects starts where adding them would overflow Int64.
        If startParse > Long.MaxValue - spare Then
            errorMessage = "نهاية نطاق الترقيم تتجاوز نطاق Int64."
            Return False
        End If
        Dim last As Long = startParse + spare
        ' The end must keep the parent prefix too. For example, parent "12", start "1298" and 5
        ' children end at 1302, which fails.
        If Not last.ToString(Globalization.CultureInfo.InvariantCulture).StartsWith(parent, StringComparison.Ordinal) Then
            errorMessage = "نهاية نطاق الترقيم لا تبدأ برقم الحساب الرئيسي."
            Return False
        End If

        firstNumber = startParse
        lastNumber = last
        Return True
    End Function

    ''' <summary>
    ''' Checks that the parent number still matches the expected one before renumbering. An empty
    ''' current value fails, and the comparison is an exact ordinal match after trimming.
    ''' </summary>
    Private Shared Function TryValidateTreeRenumberParent(expectedParentNumber As String, serverParentNumber As String, ByRef errorMessage As String) As Boolean
        errorMessage = ""
        Dim parent As String = If(expectedParentNumber, "").Trim()
        Dim current As String = If(serverParentNumber, "").Trim()
        If current = "" Then
            errorMessage = "لم يعد الحساب الرئيسي نشطاً."
            Return False
        End If
        If Not String.Equals(parent, current, StringComparison.Ordinal) Then
            errorMessage = "تغير رقم الحساب الرئيسي أثناء العملية؛ أعد المحاولة."
            Return False
        End If
        Return True
    End Function

End Class
