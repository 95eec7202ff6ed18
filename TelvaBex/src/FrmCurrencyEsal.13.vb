' Handles the currency side of a currency receipt form. It covers picking the currency for the
' "_da" side, resetting it from the keyboard, tinting balance grid rows, copying a balance into
' the amount, opening an account statement and toggling the review lock. A currency pick runs in a
' fixed order: rate prefill, then cost by FormType_Number (19 or 20), then amount recalculation,
' then balance text, and finally focus on the amount. Shared state such as FormType_Number,
' Sheet_EsalCurrID, ProgDr and UserDr drives the branches. After the statement dialog or a lock
' change, the document is reloaded through EsalID_KeyDown.
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Partial Public Class FrmCurrencyEsal
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' A press on the delete button is marked on the sender so the Click that follows is swallowed
    ''' in CurrName_Click, then handled as a Delete key, which keeps the reset logic in
    ''' CurrName_KeyDown only.
    ''' </summary>
    Private Sub CurrName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles CurrName_da.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            CurrName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If
        ' A locked document stops here before any field changes.
        If VelratoDocumentEditState.BlockIfLocked(Me) Then Exit Sub
        ' Zero is only a default; both branches below replace it with the value
        ' ApplyCurrencyRatePrefill returns.
        Dim Rate As Object = OBJ.ToDec(0, Nothing)
        Dim CurrName As String = CurrName_da.Text.Trim
        '.................................
        If CurrName_da.ReadOnly = False Then
            ' An editable currency opens the search dialog; a read-only one recomputes rate and
            ' cost from the existing CurrID_da instead.
            Dim Frm As New FrmSearch
            ' Rows with Del=1 are left out, and both i and no carry CurrID.
            Frm.Query = "SELECT CurrID AS i, CurrID AS no, CurrName AS name, CurrCost AS Col5, CurrSarf AS Col6 FROM TblCurrency WHERE Del<>1"
            '===================
            Frm.GridView1.Columns.ColumnByName("colName").Caption = "العـمـلــة"
            '===================
            Frm.GridView1.Columns.ColumnByName("colCol5").Visible = True
            Frm.GridView1.Columns.ColumnByName("colCol5").Caption = "سعر التكلفة"
            Frm.GridView1.Columns.ColumnByName("colCol5").Width = 80
            '===================
            Frm.GridView1.Columns.ColumnByName("colCol6").Visible = True
            Frm.GridView1.Columns.ColumnByName("colCol6").Caption = "سعر الصرف"
            Frm.GridView1.Columns.ColumnByName("colCol6").Width = 80
            '===================
            Frm.GridView1.Columns.ColumnByName("colCol6").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Left
            Frm.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Left
            '===================
            Try
                Frm.ShowDialog()
                ' A ReturnedNo of 0 means nothing was chosen, so focus moves to the amount and the
                ' recalculation and balance refresh below are skipped.
                If Frm.ReturnedNo = 0 Then
                    CurrEsalAlQema_da.Select()
                    CurrEsalAlQema_da.SelectAll()
                    Exit Sub
                End If
                Rate = ApplyCurrencyRatePrefill(Frm.ReturnedNo, CurrSarf_da)
                ' Type 20 takes the stored CurrCost with three decimals, while type 19 uses the
                ' returned rate with four. Any other type leaves CurrCost_da unchanged.
                If FormType_Number = 20 Then
                    CurrCost_da.Text = OBJ.ToDec(OBJ.GetValue("SELECT CurrCost FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(Frm.ReturnedNo, Nothing), "CurrCost"), "n3")
                ElseIf FormType_Number = 19 Then
                    CurrCost_da.Text = OBJ.ToDec(Rate, "n4")
                End If
                ' The name box shows "name - rate", for example a rate of 1.25 gives "name -
                ' 1.2500". Other handlers rely on this and take the text before "-" as the
                ' currency name.
                CurrID_da.Text = Frm.ReturnedNo
                CurrName_da.Text = Frm.ReturnedName & " - " & OBJ.ToDec(CurrSarf_da.Text, "n4")
            Finally
                ' Finally disposes the dialog even when filling the fields throws.
                Frm.Dispose()
            End Try
        Else
            Rate = ApplyCurrencyRatePrefill(CurrID_da.Text, CurrSarf_da)
            If FormType_Number = 20 Then
                CurrCost_da.Text = OBJ.ToDec(OBJ.GetValue("SELECT CurrCost FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(CurrID_da.Text, Nothing), "CurrCost"), "n3")
            ElseIf FormType_Number = 19 Then
                CurrCost_da.Text = OBJ.ToDec(Rate, "n4")
            End If
            ' The name is not rebuilt here; SyncCurrNameRateText refreshes it from the rate box.
            SyncCurrNameRateText(CurrName_da, CurrSarf_da)
        End If
        '.................................
        CurrEsalAlQema_da_TextChanged(Nothing, Nothing)

        '============ مبدئياً نلعب علي الرصيد فقط ==============
        If FormType_Number = 20 Then
            ' Both form types currently set the same balance text on both sides; other types leave
            ' these boxes unchanged.
            TreeMelsavel_ma.Text = CurrencyBranchBalanceText()
            TreeMelsavel_da.Text = CurrencyBranchBalanceText()
        ElseIf FormType_Number = 19 Then
            TreeMelsavel_ma.Text = CurrencyBranchBalanceText()
            TreeMelsavel_da.Text = CurrencyBranchBalanceText()
        End If
        '=======================================================
        SelectAmountAfterCurrencyPick(CurrEsalAlQema_da, CurrSarf_da)
    End Sub

    Private Sub CurrName_KeyDown(sender As Object, e As KeyEventArgs) Handles CurrName_da.KeyDown
        Dim CurrName As String

        ' Enter, Up and Down all open the currency picker, just as a click does.
        If e.KeyCode = Keys.Enter Or
            e.KeyCode = Keys.Up Or
            e.KeyCode = Keys.Down Then
            CurrName_ButtonClick(Nothing, Nothing)

        ElseIf e.KeyCode = Keys.Back Or
        e.KeyCode = Keys.Delete Then
            ' A read-only currency cannot be reset; the attempt is only reported.
            If CurrName_da.ReadOnly Then
                VelratoDocumentEditState.NotifyAttempt(Me)
                Exit Sub
            End If
            ' The reset runs only when the editor is not in plain typing style, since in Standard
            ' style Backspace and Delete edit the text normally.
            If CurrName_da.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                '.................................
                If Sheet_EsalCurrID <> 0 Then
                    CurrName = OBJ.GetValue($"SELECT CurrName FROM TblCurrency WHERE CurrID={Sheet_EsalCurrID}", "CurrName")
                    CurrSarf_da.Text = OBJ.ToDec(StoredCurrencyRateOrOne(Sheet_EsalCurrID), "n4")
                    CurrName_da.Text = CurrName & " - " & OBJ.ToDec(CurrSarf_da.Text, "n4")
                    CurrID_da.Text = Sheet_EsalCurrID
                    ' Once the field is locked, a later Delete or Backspace ends at the read-only
                    ' check above.
                    CurrName_da.ReadOnly = True
                Else
                    CurrSarf_da.Text = OBJ.ToDec(1, "n4")
                    CurrName_da.Text = SysCurrName & " - " & OBJ.ToDec(CurrSarf_da.Text, "n4")
                    CurrID_da.Text = SysCurrID
                End If
                '.................................
            End If
        End If
    End Sub

    Private Sub CurrName_Click(sender As Object, e As EventArgs) Handles CurrName_da.Click
        ' This skips the Click raised right after a delete-button press, so the picker does not
        ' open.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If CurrName_da.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            CurrName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub CurrName_EditValueChanged(sender As Object, e As EventArgs) Handles CurrName_da.EditValueChanged
        SyncCurrNameRateText(CurrName_da, CurrSarf_da)
    End Sub

    ''' <summary>
    ''' A currency other than the one in ProgDr("CurrID") tints the name box dark gray; a match
    ''' clears the tint.
    ''' </summary>
    Private Sub CurrID_TextChanged(sender As Object, e As EventArgs) Handles CurrID_da.TextChanged

        If OBJ.ToDec(CurrID_da.Text, Nothing) <> ProgDr("CurrID") Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(CurrName_da, Color.DarkGray)
        Else
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(CurrName_da, Nothing)
        End If
    End Sub

    Private Sub GridView1_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridView1.RowStyle
        ' With no rows, or on negative handles such as group or new-item rows, there is no data
        ' value to test, so the default style is kept.
        If GridView1.RowCount = 0 Or e.RowHandle < 0 Then Exit Sub
        ' A negative value gets a translucent green gradient (alpha 150) and a positive one a
        ' coral gradient. Zero sets BackColor2 equal to BackColor, so no gradient shows.
        If VelratoNumberDisplayHooks.ReceiptLegacyValue(GridView1, e.RowHandle, Function(v) OBJ.ToDec(v, Nothing)) < 0 Then
            e.Appearance.BackColor2 = Color.FromArgb(150, Color.LightGreen)
        ElseIf VelratoNumberDisplayHooks.ReceiptLegacyValue(GridView1, e.RowHandle, Function(v) OBJ.ToDec(v, Nothing)) > 0 Then
            e.Appearance.BackColor2 = Color.FromArgb(150, Color.LightCoral)
        Else
            e.Appearance.BackColor2 = e.Appearance.BackColor
        End If
    End Sub

    Private Sub GridView2_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridView2.RowStyle
        ' Uses the same sign-to-colour rule as GridView1, but for the second grid.
        If GridView2.RowCount = 0 Or e.RowHandle < 0 Then Exit Sub
        If VelratoNumberDisplayHooks.ReceiptLegacyValue(GridView2, e.RowHandle, Function(v) OBJ.ToDec(v, Nothing)) < 0 Then
            e.Appearance.BackColor2 = Color.FromArgb(150, Color.LightGreen)
        ElseIf VelratoNumberDisplayHooks.ReceiptLegacyValue(GridView2, e.RowHandle, Function(v) OBJ.ToDec(v, Nothing)) > 0 Then
            e.Appearance.BackColor2 = Color.FromArgb(150, Color.LightCoral)
        Else
            e.Appearance.BackColor2 = e.Appearance.BackColor
        End If
    End Sub

    Private Sub GridControl1_DoubleClick(sender As Object, e As EventArgs) Handles GridControl1.DoubleClick
        If VelratoDocumentEditState.BlockIfLocked(Me) Then Exit Sub
        If GridView1.IsDataRow(GridView1.FocusedRowHandle) Then
            ' Only a row whose currency matches the selected name, taken as the text before "-",
            ' copies its balance. For example, a balance of -250 fills the amount with 250.
            If GridView1.GetFocusedRowCellDisplayText("CurrName") = CurrName_da.Text.Split("-")(0).Trim Then
                ' False requests the "_da" side balance; the "_ma" handler passes True.
                CurrEsalAlQema_da.Text = Math.Abs(CurrencyReceiptBusinessBalance(False))
                CurrEsalAlQema_da.Select()
                CurrEsalAlQema_da.SelectAll()
            End If
        End If
    End Sub

    Private Sub GridControl2_DoubleClick(sender As Object, e As EventArgs) Handles GridControl2.DoubleClick
        If VelratoDocumentEditState.BlockIfLocked(Me) Then Exit Sub
        If GridView2.IsDataRow(GridView2.FocusedRowHandle) Then
            If GridView2.GetFocusedRowCellDisplayText("CurrName") = CurrName_ma.Text.Split("-")(0).Trim Then
                CurrEsalAlQema_ma.Text = Math.Abs(CurrencyReceiptBusinessBalance(True))
                CurrEsalAlQema_ma.Select()
                CurrEsalAlQema_ma.SelectAll()
            End If
        End If
    End Sub

    Private Sub BtnKashfHesab_da_Click(sender As Object, e As EventArgs) Handles BtnKashfHesab_da.Click
        ' When UserDr is Nothing the permission check is skipped and the statement opens.
        If UserDr IsNot Nothing AndAlso UserDr("BarTreeHaraka") = 0 Then
            XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim Frm As New FrmTreeHaraka
        Frm.SelectedTreeID = OBJ.ToDec(TreeID_da.Text, Nothing)
        Frm.SelectedCurrID = OBJ.ToDec(CurrID_da.Text, Nothing)
        ' The currency name is passed without the " - rate" suffix.
        Frm.SelectedCurrName = CurrName_da.Text.Split("-")(0).Trim
        Frm.MinimizeBox = False
        Frm.ShowDialog(Me)
        Frm.Dispose()
        ' Reloads the displayed document after the statement closes, but only when a receipt
        ' number is loaded.
        If OBJ.ToDec(EsalID.Text, Nothing) <> 0 Then EsalID_KeyDown(Nothing, Nothing, False)
    End Sub

    Private Sub BtnKashfHesab_ma_Click(sender As Object, e As EventArgs) Handles BtnKashfHesab_ma.Click
        If UserDr IsNot Nothing AndAlso UserDr("BarTreeHaraka") = 0 Then
            XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim Frm As New FrmTreeHaraka
        ' Mirrors the "_da" handler, using the "_ma" tree, currency and name boxes.
        Frm.SelectedTreeID = OBJ.ToDec(TreeID_ma.Text, Nothing)
        Frm.SelectedCurrID = OBJ.ToDec(CurrID_ma.Text, Nothing)
        Frm.SelectedCurrName = CurrName_ma.Text.Split("-")(0).Trim
        Frm.MinimizeBox = False
        Frm.ShowDialog(Me)
        Frm.Dispose()
        If OBJ.ToDec(EsalID.Text, Nothing) <> 0 Then EsalID_KeyDown(Nothing, Nothing, False)
    End Sub

    Private Sub BtnSave_MouseDown(sender As Object, e As MouseEventArgs) Handles BtnSave.MouseDown
        ' A right-click on Save is a shortcut to the lock toggle.
        If e.Button = MouseButtons.Right Then
            DonDocumentLable_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub DonDocumentLable_Click(sender As Object, e As EventArgs) Handles DonDocumentLable.Click
        If UserDr IsNot Nothing AndAlso
            Not SilaPermissionEvaluator.CanLockDocument(SilaPermissionCatalog.ReceiptPermissionKey(FormType_Number, "Lock")) Then
            XtraMessageBox.Show("عذرًا... لا تملك صلاحية «قفل وفتح» هذا النوع من المستندات.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' QaidDon holds the current review state for the document's entry in TblQaidNo.
        Dim QaidDON As Object = OBJ.ToDec(OBJ.GetValue("SELECT QaidDon FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(QaidID.Text, Nothing), "QaidDon"), Nothing)
        Dim sql As String
        Dim MSG As String = ""
        Dim State As Byte = 0

        ' A value of 0 becomes locked (1) and 1 becomes unlocked (0); MSG names the action for
        ' both the prompt and the history entry.
        If QaidDON = 0 Then
            MSG = "مـراجـعـة وقفل الحركة"
            State = 1
        ElseIf QaidDON = 1 Then
            MSG = "إلغـاء مـراجـعـة الحركة"
            State = 0
        End If
        If XtraMessageBox.Show("هـل تريد تأكيد " & MSG & " للمستند المعروض ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub
        '...................

        Try
            ' Failures to show or close the wait form are ignored, so they never block the update.
            DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm(Nothing, Nothing)
        Catch : End Try

        Dim QaidIdValue As Object = OBJ.ToDec(QaidID.Text, Nothing)
        ' Writes the toggled state directly for this QaidID; the ID is numeric because it comes
        ' from ToDec.
        sql = "UPDATE TblQaidNo SET QaidDon=" & State & " WHERE QaidID=" & QaidIdValue
        OBJ.SqlCommand(sql, False)
        ' Logs the action with the form title, receipt number and current time.
        SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text, Nothing), MSG, MSG & " [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(EsalID.Text, Nothing) & " ]   عند الساعة: " & Now & " ")
        ' Reloads the document so the screen reflects the new lock state.
        EsalID_KeyDown(Nothing, Nothing, False)
        Try
            DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
        Catch : End Try
    End Sub


End Class
