' Locates and steps through TblGarmetraAmal rows of DocumentType 7777, and handles the form's
' editor behaviour around them. Every lookup path ends by putting the ID into GarmetraAmalID.Text
' and calling GarmetraAmalID_KeyDown(Nothing, Nothing), so that handler must accept null
' arguments. The paths are typed ID, document number, the search dialog and Prev/Next. The by-ID
' and Prev/Next lookups share a visibility rule: when a user row exists and the workorders.order
' permission hides other users' documents, rows are limited to the user's SaveUser, widened to
' rows with a TreeID when ProgDr SystemEdit_Resturant is 1. The rest fills pickers from saved
' values, derives the finish date and the allocation amount, and opens receipt, customer and
' statement dialogs for the order's TreeID.
Imports DevExpress.XtraEditors
Partial Public Class FrmGarmetraAmal
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Loads a typed ID only if a non-deleted row of type 7777 exists within the visibility scope.
    ''' The scope here uses the TreeCostID shown on the form, not the one on UserDr, and adds no
    ''' branch condition.
    ''' </summary>
    Private Sub GarmetraAmalID_DoubleClick(sender As Object, e As EventArgs) Handles GarmetraAmalID.DoubleClick
        Dim TempSearch = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال رقـم أمر العمل...", "الـبـحـث عـن أمر العمل", ""))
        ' A result of 0 ends the lookup without any message.
        If TempSearch = 0 Then Exit Sub

        Dim whereCondition As String = ""

        If Not IsNothing(UserDr) Then
            If Not SilaPermissionEvaluator.ShowsOtherUsersDocuments("workorders.order") Then
                ' With SystemEdit_Resturant set to 1, rows that have a TreeID stay visible even
                ' when another user saved them; otherwise only the user's own rows match.
                If ProgDr("SystemEdit_Resturant") = 1 Then
                    whereCondition &= " AND ( SaveUser=" & User & " OR TreeID IS NOT NULL )"
                Else
                    whereCondition &= " AND SaveUser=" & User
                End If
            End If
        End If

        ' A nonzero TreeCostID on the form narrows the match, so an order under a different
        ' TreeCostID is reported as not found.
        If OBJ.ToDec(OBJ.ToDec(TreeCostID.Text)) <> 0 Then
            whereCondition &= " AND TreeCostID=" & OBJ.ToDec(OBJ.ToDec(TreeCostID.Text))

        End If

        Dim TestCode As String = "SELECT GarmetraAmalID FROM TblGarmetraAmal WHERE GarmetraAmalID=" & OBJ.ToDec(TempSearch) & "  AND DocumentType=7777" & whereCondition & " AND Del<>1 "
        ' The query only confirms the row exists; the ID passed on is the typed one, not a value
        ' read back.
        If OBJ.CheckRecordExsist(TestCode) Then
            GarmetraAmalID.Text = TempSearch
            GarmetraAmalID_KeyDown(Nothing, Nothing)
        Else
            XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم أمر العمل", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Matches on DocumentNo with no SaveUser or TreeCostID filter, unlike the by-ID lookup. A
    ''' Nothing or empty entry ends it.
    ''' </summary>
    Private Sub DocumentNo_DoubleClick(sender As Object, e As EventArgs) Handles DocumentNo.DoubleClick
        Dim TempSearch As String = XtraInputBox.Show("الـرجـاء إدخـال رقـم المستند...", "الـبـحـث عـن أمر عمل", "")
        If IsNothing(TempSearch) OrElse TempSearch = "" Then Exit Sub

        ' Quotes are doubled so the typed text stays inside the N'' literal. If several orders
        ' share a document number, the highest GarmetraAmalID comes first.
        Dim TestCode As String = "SELECT GarmetraAmalID FROM TblGarmetraAmal WHERE DocumentNo=N'" & TempSearch.Replace("'", "''") & "' AND DocumentType=7777 AND Del<>1 ORDER BY GarmetraAmalID DESC"

        Dim TempGarmetraAmalID = OBJ.ToDec(OBJ.GetValue(TestCode, "GarmetraAmalID"))
        ' 0 stands for no match here, as it does in the other lookups of this class.
        If (TempGarmetraAmalID <> 0) Then
            GarmetraAmalID.Text = TempGarmetraAmalID
            GarmetraAmalID_KeyDown(Nothing, Nothing)
        Else
            XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم المستند", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub BtnSearchFatora_Click(sender As Object, e As EventArgs) Handles BtnSearchFatora.Click
        ' The dialog lists type 7777 including deleted documents, so this path can open an order
        ' that both typed lookups reject. A TempGarmetraAmalID left at 0 means no choice was made.
        Dim SearchFrm = New FrmSearchGarmetraAmal
        SearchFrm.DocumentTypeNumber = 7777
        SearchFrm.IncludeDeletedDocuments = True
        SearchFrm.ShowDialog()
        If SearchFrm.TempGarmetraAmalID = 0 Then Exit Sub

        GarmetraAmalID.Text = SearchFrm.TempGarmetraAmalID
        GarmetraAmalID_KeyDown(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Moves to the nearest lower ID in scope. The scope starts from the branch condition, adds the
    ''' same SaveUser rule as the by-ID lookup, then takes TreeCostID from UserDr rather than from
    ''' the form. Example: with IDs 5, 9 and 12 in scope and 9 shown, Prev loads 5; with 5 shown
    ''' nothing lower exists, so the form goes to a new document.
    ''' </summary>
    Private Sub BtnPrev_Click(sender As Object, e As EventArgs) Handles BtnPrev.Click
        Try
            Dim TempConditionUField As String = VelratoBranchScope.DocumentCondition("BranchID")
            If Not IsNothing(UserDr) AndAlso Not SilaPermissionEvaluator.ShowsOtherUsersDocuments("workorders.order") Then
                If ProgDr("SystemEdit_Resturant") = 1 Then
                    TempConditionUField &= " AND ( SaveUser=" & User & " OR TreeID IS NOT NULL )"
                Else
                    TempConditionUField &= " AND SaveUser=" & User
                End If
            End If
            ' A TreeCostID of 0 on the user row leaves TreeCostID unfiltered.
            If Not IsNothing(UserDr) AndAlso UserDr("TreeCostID") <> 0 Then TempConditionUField &= " AND TreeCostID=" & OBJ.ToDec(UserDr("TreeCostID"))


            Dim TempFatID As Integer = 0
            If OBJ.ToDec(GarmetraAmalID.Text) = 0 Then
                ' With no current order, stepping back starts from the highest GarmetraAmalID in scope.
                ' Del is not filtered in either direction.
                Dim QTempFatID As String = "SELECT TOP(1) GarmetraAmalID FROM TblGarmetraAmal WHERE 1=1 AND DocumentType=7777" & TempConditionUField & " ORDER BY GarmetraAmalID DESC"
                TempFatID = OBJ.ToDec(OBJ.GetValue(QTempFatID, "GarmetraAmalID"))
            Else
                ' The nearest lower GarmetraAmalID in scope comes first.
                Dim QTempFatID As String = "SELECT GarmetraAmalID FROM TblGarmetraAmal WHERE GarmetraAmalID<" & OBJ.ToDec(GarmetraAmalID.Text) & " AND DocumentType=7777" & TempConditionUField & " ORDER BY GarmetraAmalID DESC"
                TempFatID = OBJ.ToDec(OBJ.GetValue(QTempFatID, "GarmetraAmalID"))
            End If
            ' Finding no neighbour, including when nothing is in scope, switches to a new document
            ' through BtnNew_Click instead of staying on the current order.
            If TempFatID = 0 Then
                BtnNew_Click(Nothing, Nothing)
            Else
                ' The button is disabled while the order loads so further clicks are ignored
                ' mid-load; the Catch re-enables it if loading throws.
                BtnPrev.Enabled = False
                GarmetraAmalID.Text = TempFatID
                GarmetraAmalID_KeyDown(Nothing, Nothing)
                BtnPrev.Enabled = True
            End If
        Catch ex As Exception
            BtnPrev.Enabled = True
            XtraMessageBox.Show(ex.Message, "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Mirror of BtnPrev_Click with the comparison and sort reversed. Example: with IDs 5, 9 and 12
    ''' in scope and 9 shown, Next loads 12; with 12 shown it goes to a new document.
    ''' </summary>
    Private Sub BtnNext_Click(sender As Object, e As EventArgs) Handles BtnNext.Click
        Try
            Dim TempConditionUField As String = VelratoBranchScope.DocumentCondition("BranchID")
            If Not IsNothing(UserDr) AndAlso Not SilaPermissionEvaluator.ShowsOtherUsersDocuments("workorders.order") Then
                If ProgDr("SystemEdit_Resturant") = 1 Then
                    TempConditionUField &= " AND ( SaveUser=" & User & " OR TreeID IS NOT NULL )"
                Else
                    TempConditionUField &= " AND SaveUser=" & User
                End If
            End If
            If Not IsNothing(UserDr) AndAlso UserDr("TreeCostID") <> 0 Then TempConditionUField &= " AND TreeCostID=" & OBJ.ToDec(UserDr("TreeCostID"))

            Dim TempFatID As Integer = 0
            If OBJ.ToDec(GarmetraAmalID.Text) = 0 Then
                ' With no current order, stepping forward starts from the lowest GarmetraAmalID in
                ' scope.
                Dim QTempFatID As String = "SELECT TOP(1) GarmetraAmalID FROM TblGarmetraAmal WHERE 1=1 AND DocumentType=7777" & TempConditionUField & " ORDER BY GarmetraAmalID"
                TempFatID = OBJ.ToDec(OBJ.GetValue(QTempFatID, "GarmetraAmalID"))
            Else
                ' Ascending order puts the nearest higher GarmetraAmalID first.
                Dim QTempFatID As String = "SELECT GarmetraAmalID FROM TblGarmetraAmal WHERE GarmetraAmalID>" & OBJ.ToDec(GarmetraAmalID.Text) & " AND DocumentType=7777" & TempConditionUField & " ORDER BY GarmetraAmalID"
                TempFatID = OBJ.ToDec(OBJ.GetValue(QTempFatID, "GarmetraAmalID"))
            End If
            If TempFatID = 0 Then
                BtnNew_Click(Nothing, Nothing)
            Else
                BtnNext.Enabled = False
                GarmetraAmalID.Text = TempFatID
                GarmetraAmalID_KeyDown(Nothing, Nothing)
                BtnNext.Enabled = True
            End If
        Catch ex As Exception
            BtnNext.Enabled = True
            XtraMessageBox.Show(ex.Message, "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Offers each distinct non-empty category text already saved in TblGarmetraAmal, across all
    ''' document types and users. The i and no columns are constant zeros; only name comes back,
    ''' through ReturnedName.
    ''' </summary>
    Private Sub GarmetraAmalTasnef_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles GarmetraAmalTasnef.ButtonClick
        Dim SearchFrm As New FrmSearch
        SearchFrm.Query = "SELECT DISTINCT i=0, no=0, GarmetraAmalTasnef AS name FROM TblGarmetraAmal WHERE GarmetraAmalTasnef IS NOT NULL AND GarmetraAmalTasnef<>'' "
        SearchFrm.GridView1.Columns.ColumnByName("colName").Caption = "تصنيف أمر العمل"
        SearchFrm.ShowDialog()
        ' An empty ReturnedName means nothing was picked, so the current text is kept.
        If SearchFrm.ReturnedName = "" Then Exit Sub
        GarmetraAmalTasnef.Text = SearchFrm.ReturnedName
    End Sub

    Private Sub GarmetraAmalTasnef_KeyDown(sender As Object, e As KeyEventArgs) Handles GarmetraAmalTasnef.KeyDown
        ' And binds tighter than Or, so this reads as ((setting is 1 and Enter) and blank text) or
        ' Up or Down. Up and Down always open the picker, while Enter opens it only when
        ' StopAutoSelectUnity is 1 and the box is empty.
        If (ProgDr("StopAutoSelectUnity") = 1 AndAlso e.KeyCode = Keys.Enter) And GarmetraAmalTasnef.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            GarmetraAmalTasnef_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Back and Delete wipe the whole text only when the editor is not in Standard style,
            ' where the text cannot be edited directly.
            If GarmetraAmalTasnef.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then GarmetraAmalTasnef.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Outside Standard style, a click anywhere on the box opens the picker.
    ''' </summary>
    Private Sub GarmetraAmalTasnef_Click(sender As Object, e As EventArgs) Handles GarmetraAmalTasnef.Click
        If GarmetraAmalTasnef.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then GarmetraAmalTasnef_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Same picker as the category one, over distinct EntajLine values from every saved row.
    ''' </summary>
    Private Sub EntajLine_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EntajLine.ButtonClick
        Dim SearchFrm As New FrmSearch
        SearchFrm.Query = "SELECT DISTINCT i=0, no=0, EntajLine AS name FROM TblGarmetraAmal WHERE EntajLine IS NOT NULL AND EntajLine<>'' "
        SearchFrm.GridView1.Columns.ColumnByName("colName").Caption = "القـسـم"
        SearchFrm.ShowDialog()
        If SearchFrm.ReturnedName = "" Then Exit Sub
        EntajLine.Text = SearchFrm.ReturnedName
    End Sub

    ''' <summary>
    ''' Same key rules as GarmetraAmalTasnef_KeyDown, applied to EntajLine.
    ''' </summary>
    Private Sub EntajLine_KeyDown(sender As Object, e As KeyEventArgs) Handles EntajLine.KeyDown
        If (ProgDr("StopAutoSelectUnity") = 1 AndAlso e.KeyCode = Keys.Enter) And EntajLine.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EntajLine_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If EntajLine.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then EntajLine.Text = ""
        End If
    End Sub

    Private Sub EntajLine_Click(sender As Object, e As EventArgs) Handles EntajLine.Click
        If EntajLine.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then EntajLine_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' One handler filters keys for three numeric editors through OBJ.AllowDicemal; the TryCast
    ''' guard skips any sender that is not a TextEdit.
    ''' </summary>
    Private Sub GarmetraAmalTime_KeyPress(sender As Object, e As KeyPressEventArgs) Handles GarmetraAmalTime.KeyPress, GarmetraAmalCost.KeyPress, GarmetraAmalTahmelValue.KeyPress
        Dim TempTextEdit As DevExpress.XtraEditors.TextEdit = TryCast(sender, DevExpress.XtraEditors.TextEdit)
        If IsNothing(TempTextEdit) Then Return
        OBJ.AllowDicemal(TempTextEdit, e, 3)
    End Sub

    ''' <summary>
    ''' Keeps start, duration in days and finish in step, running on changes to either the duration
    ''' or the start. Example: a start at noon on the 10th with a duration of 2.5 gives a finish at
    ''' midnight starting the 13th.
    ''' </summary>
    Private Sub GarmetraAmalDateStart_EditValueChanged(sender As Object, e As EventArgs) Handles GarmetraAmalTime.EditValueChanged, GarmetraAmalDateStart.EditValueChanged
        If OBJ.ToDec(GarmetraAmalTime.Text) <> 0 AndAlso IsDate(GarmetraAmalDateStart.EditValue) Then
            GarmetraAmalDateFinish.EditValue = CDate(GarmetraAmalDateStart.EditValue).AddDays(OBJ.ToDec(GarmetraAmalTime.Text))
        ElseIf OBJ.ToDec(GarmetraAmalTime.Text) <> 0 AndAlso Not IsDate(GarmetraAmalDateStart.EditValue) Then
            GarmetraAmalDateStart.EditValue = Now
            GarmetraAmalDateFinish.EditValue = CDate(GarmetraAmalDateStart.EditValue).AddDays(OBJ.ToDec(GarmetraAmalTime.Text))
        Else
            ' A zero or blank duration clears all three fields, so a start date picked before any
            ' duration is entered is wiped at once.
            GarmetraAmalTime.Text = ""
            GarmetraAmalDateStart.EditValue = Nothing
            GarmetraAmalDateFinish.EditValue = Nothing
        End If
    End Sub

    Private Sub AmarAmalWasf_KeyPress(sender As Object, e As KeyPressEventArgs) Handles AmarAmalWasf.KeyPress, AmarAmalNote.KeyPress
        Dim TempMemo As DevExpress.XtraEditors.MemoEdit = TryCast(sender, DevExpress.XtraEditors.MemoEdit)
        If IsNothing(TempMemo) Then Return
        ' Plain Enter moves focus to the next control, and Handled keeps the newline out of the
        ' memo; Shift+Enter still inserts a line break.
        If e.KeyChar = ChrW(Keys.Enter) AndAlso Not My.Computer.Keyboard.ShiftKeyDown Then
            e.Handled = True
            SelectNextControl(TempMemo, True, True, True, True)
        End If
    End Sub

    Private Sub AmarAmalWasf_Enter(sender As Object, e As EventArgs) Handles AmarAmalWasf.Enter, AmarAmalNote.Enter
        Dim TempMemo As DevExpress.XtraEditors.MemoEdit = TryCast(sender, DevExpress.XtraEditors.MemoEdit)
        If IsNothing(TempMemo) Then Return
        ' Puts the caret after the existing text when the memo gains focus.
        TempMemo.SelectionStart = TempMemo.Text.Length + 1
    End Sub

    ''' <summary>
    ''' Turns each wheel event into a one-row move of the focused row, up for a positive Delta and
    ''' down otherwise, stopping at the first and last rows. Marking the DX args Handled stops the
    ''' grid's own scrolling; an empty grid keeps the default wheel behaviour.
    ''' </summary>
    Private Sub GridView1_MouseWheel(sender As Object, e As MouseEventArgs) Handles GridView1.MouseWheel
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

    Private Sub BtnEsal_Click(sender As Object, e As EventArgs) Handles BtnEsal.Click
        ' Needs both a TreeID and a loaded order; otherwise nothing opens.
        If OBJ.ToDec(TreeID.Text) = 0 OrElse OBJ.ToDec(GarmetraAmalID.Text) = 0 Then Exit Sub
        Dim MsgFrm As New FrmMessage
        MsgFrm.Text = "الإيصال المـالي"
        MsgFrm.lbl_text.Text = "الـرجـاء إخـتـيار نـوع الإيصـال الـمطـلـوب"
        MsgFrm.Btn1.Text = "إيصـال قبـض"
        MsgFrm.Btn2.Text = "إيـصـال دفـع"
        MsgFrm.Btn3.Text = "إلغـاء"
        MsgFrm.ShowDialog(Me)
        ' Btn1 opens a FrmEsal of FormType_Number 8 and Btn2 one of type 9. Each is prefilled with
        ' the order's TreeID, a zero amount and a note naming TreeName, and each checks its own
        ' user permission column only when a user row exists. Any other response opens nothing.
        If MsgFrm.ResponseButton = "Btn1" Then
            If Not IsNothing(UserDr) AndAlso UserDr("BarEsalQabd") = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            Dim frm = New FrmEsal()
            frm.Name = "إيـصـال قـبـض"
            frm.Text = "إيـصـال قـبـض"
            frm.FormType_Number = 8
            frm.MinimizeBox = False
            frm.TempTreeID = TreeID.Text
            frm.TempAlqema = OBJ.ToDec(0, "n3")
            frm.TempNote = "استلام مبلغ من " & TreeName.Text
            frm.ShowDialog(Me)
        ElseIf MsgFrm.ResponseButton = "Btn2" Then
            If Not IsNothing(UserDr) AndAlso UserDr("BarEsalSarf") = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            Dim frm = New FrmEsal()
            frm.Name = "إيـصـال دفـع"
            frm.Text = "إيـصـال دفـع"
            frm.FormType_Number = 9
            frm.MinimizeBox = False
            frm.TempTreeID = TreeID.Text
            frm.TempAlqema = OBJ.ToDec(0, "n3")
            frm.TempNote = "دفـع مبلغ إلى " & TreeName.Text
            frm.ShowDialog(Me)
        End If
        ' Reloads the order after the dialog closes, whichever button was chosen; a permission
        ' refusal exits before reaching this.
        GarmetraAmalID_KeyDown(Nothing, Nothing)
    End Sub

    Private Sub BtnAddTreeName_Click(sender As Object, e As EventArgs) Handles BtnAddTreeName.Click
        If Not IsNothing(UserDr) AndAlso Not SilaPermissionEvaluator.EvaluateLegacyField("BarCustomer", True) Then
            XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' A returned TreeID of 0 ends the handler with the form unchanged.
        Dim TempTreeID As Long = SilaPartyCardRouting.OpenCardOrParty(Me, "BarCustomer", OBJ.ToDec(TreeDr("TreeID_Customer")), "")
        If TempTreeID = 0 Then Exit Sub
        ' With no customer on the order yet, the returned TreeID is filled in directly, shown as
        ' TreeNum-TreeName from TblTree, and the balance text is refreshed. With one already set,
        ' the TreeName picker opens instead and the returned ID is not applied here.
        If OBJ.ToDec(TreeID.Text) = 0 Then
            TreeID.Text = TempTreeID
            TreeName.Text = OBJ.GetValue("SELECT (TreeNum + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text), "TreeName")
            TreeMelsavel.Text = WorkOrderBranchBalanceText()
        Else
            TreeName_ButtonClick(Nothing, Nothing)
        End If
        TreeName.Select()
    End Sub

    Private Sub BtnKashfHesab_Click(sender As Object, e As EventArgs) Handles BtnKashfHesab.Click
        If Not IsNothing(UserDr) AndAlso UserDr("BarTreeHaraka") = 0 Then
            XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim TreeHarakaFrm As New FrmTreeHaraka
        ' A set TreeID opens the statement for that account; otherwise the statement is opened by
        ' this order's ID and document type 7777.
        If OBJ.ToDec(TreeID.Text) <> 0 Then
            TreeHarakaFrm.SelectedTreeID = OBJ.ToDec(TreeID.Text)
        Else
            TreeHarakaFrm.TempGarmetraAmalID = OBJ.ToDec(GarmetraAmalID.Text)
            TreeHarakaFrm.TempGarmetraAmalDocumentType = 7777
        End If
        TreeHarakaFrm.MinimizeBox = False
        TreeHarakaFrm.ShowDialog(Me)
    End Sub

    Private Sub AsasAltahmel_SelectedIndexChanged(sender As Object, e As EventArgs) Handles AsasAltahmel.SelectedIndexChanged
        ' Index 0, and indexes 1 and 2 (which use the system currency name), set a unit label and
        ' lock the value. Indexes 3 and 4 set another label and unlock it for typing. Any other
        ' index, such as -1 with nothing selected, changes nothing.
        If AsasAltahmel.SelectedIndex = 0 Then
            DefultAsasUnit.Text = "وحدة"
            GarmetraAmalTahmelValue.ReadOnly = True
        ElseIf AsasAltahmel.SelectedIndex = 1 Or AsasAltahmel.SelectedIndex = 2 Then
            DefultAsasUnit.Text = SysCurrName
            GarmetraAmalTahmelValue.ReadOnly = True
        ElseIf AsasAltahmel.SelectedIndex = 3 Or AsasAltahmel.SelectedIndex = 4 Then
            DefultAsasUnit.Text = "ساعة"
            GarmetraAmalTahmelValue.ReadOnly = False
        End If
    End Sub

    Private Sub GarmetraAmalTahmelValue_Leave(sender As Object, e As EventArgs) Handles GarmetraAmalTahmelValue.Leave
        ' Recomputes only while the value is editable, which AsasAltahmel_SelectedIndexChanged
        ' allows for indexes 3 and 4.
        If GarmetraAmalTahmelValue.ReadOnly = True Then Exit Sub
        ' AltahmelQema is EntajCostQema divided by WahadatAsasAltahmel, times the typed value,
        ' formatted n3. Example: EntajCostQema 800 and WahadatAsasAltahmel 8 give 100 per unit, so
        ' a value of 2.5 yields 250.000. A zero value or a zero divisor clears the result instead
        ' of dividing.
        If OBJ.ToDec(GarmetraAmalTahmelValue.Text) <> 0 AndAlso OBJ.ToDec(ProgDr("WahadatAsasAltahmel")) <> 0 Then
            Dim TempEntajCostOneDay = OBJ.ToDec(ProgDr("EntajCostQema")) / OBJ.ToDec(ProgDr("WahadatAsasAltahmel"))
            AltahmelQema.Text = OBJ.ToDec(TempEntajCostOneDay * OBJ.ToDec(GarmetraAmalTahmelValue.Text), "n3")
        Else
            AltahmelQema.Text = ""
        End If
    End Sub


End Class
