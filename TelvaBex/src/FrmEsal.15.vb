' Event handlers for a receipt-style form's lookup fields: two account pickers (suffixes _ma and
' _da), a project picker, two cost-center pickers, the balance color cue, the note box and the
' form's shortcut keys. Each picker follows one pattern: ButtonClick opens a search dialog,
' KeyDown opens it on Up/Down and clears it on Back/Delete, and Click opens it unless a
' delete-button click was just recorded. Picking the _da account can also switch the document
' currency and rate, and fill the _ma account from the user's KhazenaID. FormType_Number selects
' the search filter and the follow-up steps, with types 8, 9 and 12 handled separately.
Imports DevExpress.XtraEditors

Partial Public Class FrmEsal
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub TreeName_ma_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeName_ma.KeyDown
        ' And binds tighter than Or, so this opens the picker for Enter on an empty name, or for
        ' Up or Down whatever the text; Enter with text such as "abc" does nothing here.
        If e.KeyCode = Keys.Enter And TreeName_ma.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_ma_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' With the Standard edit style the user is typing in the field, so Back and Delete are
            ' left to edit the text instead of clearing the whole selection.
            If TreeName_ma.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
            ' The _ma side passes True and the _da side passes False, so each clear affects only
            ' its own side's party selection.
            ClearReceiptPartySelection(True)
            TreeName_ma.Text = "" : TreeID_ma.Text = ""
            TreeMelsavel_ma.Text = ""
            If FormType_Number = 8 Or FormType_Number = 12 Then
                MobileNo.Text = ""
                CustomerMaxMelsavel.Text = ""
            ElseIf FormType_Number = 9 Then
                MobileNo.Text = ""
                CustomerMaxMelsavel.Text = ""
            End If
        End If

        ' Only Enter on an empty name is swallowed, after the picker has already run, so the key
        ' goes no further; Enter over typed text keeps its normal behavior.
        If e.KeyCode = Keys.Enter And TreeName_ma.Text.Trim = "" Then e.Handled = True : e.SuppressKeyPress = True
    End Sub

    Private Sub TreeName_ma_Click(sender As Object, e As EventArgs) Handles TreeName_ma.Click
        ' ConsumeDeleteButtonClick pairs with MarkDeleteButtonClick in the ButtonClick handlers,
        ' so the Click that follows a delete-button press does not reopen the picker it just
        ' cleared.
        If Not VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            If TreeName_ma.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then TreeName_ma_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub TreeName_da_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeName_da.ButtonClick
        ' Remains Nothing unless the chosen account's currency is to be adopted; the currency
        ' block below runs only when it has a value.
        Dim SelectedTreeCurrID As Long? = Nothing

        ' The delete button is routed through KeyDown with Keys.Delete so clearing follows one
        ' path, and it is marked first so the following Click is ignored.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_da_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        ' A nonzero Sheet_EsalTreeID_da limits the search to children of Sheet_EsalTreeID_da or
        ' Sheet_EsalTreeID_da2; otherwise only accounts that are no row's TreeParentID, meaning
        ' leaf accounts, are listed.
        If Sheet_EsalTreeID_da <> 0 Then
            TempFrmSearchTree_da.SQLConditional = "WHERE (TreeParentID=" & Sheet_EsalTreeID_da & " OR TreeParentID=" & Sheet_EsalTreeID_da2 & ")"
        Else
            TempFrmSearchTree_da.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
        End If

        ' For form type 9 under this restriction, SQLQuery is emptied and the condition set just
        ' above is replaced entirely by the user's restriction condition.
        If FormType_Number = 9 AndAlso IsUserKhazenaSearchRestricted("AllowChangeEsalKhazena") Then
            TempFrmSearchTree_da.SQLQuery = ""
            TempFrmSearchTree_da.SQLConditional = UserKhazenaSearchCondition("AllowChangeEsalKhazena", "a")
        ElseIf FormType_Number = 8 Then
            TempFrmSearchTree_da.SubLedgerRole = VelratoSubLedgerPickRole.General
            TempFrmSearchTree_da.SubLedgerTypeHint = ""
            TempFrmSearchTree_da.AllowParties = VelratoPartyLinkService.Active()
        ElseIf FormType_Number = 12 Then
            TempFrmSearchTree_da.SubLedgerRole = VelratoSubLedgerPickRole.General
            TempFrmSearchTree_da.AllowParties = VelratoPartyLinkService.Active()
        End If

        TempFrmSearchTree_da.ChildOnly = False
        TempFrmSearchTree_da.SelectedTreeCostID = OBJ.ToDec(TreeCostID_da.Text)
        ' When ProgDr("TreeType") is 1, the search grid is grouped by its colTreeType column.
        If ProgDr("TreeType") = 1 Then TempFrmSearchTree_da.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        ConfigureReceiptAccountPicker(TempFrmSearchTree_da, False)
        TempFrmSearchTree_da.RememberStateKey = "FrmEsal|Tree_da"

        TempFrmSearchTree_da.ShowDialog(Me)
        ' A TreeID of 0 means no account came back; AcceptPendingParty gets the chance to fill the
        ' _da fields from a pending party before leaving.
        If TempFrmSearchTree_da.TreeID = 0 Then
            AcceptPendingParty(TempFrmSearchTree_da, TreeID_da, TreeName_da, TreeMelsavel_da, False)
            Exit Sub
        End If
        ClearReceiptPartySelection(False)
        TreeID_da.Text = TempFrmSearchTree_da.TreeID : TreeName_da.Text = TempFrmSearchTree_da.TreeName
        If OBJ.ToDec(CurrID.Text) = SysCurrID Then
            TreeMelsavel_da.Text = ReceiptBranchBalanceText(False)
        Else
            TreeMelsavel_da.Text = ReceiptBranchBalanceText(False)
        End If
        ' Types 8 and 12 load contact details from the new _da account, but type 9 loads them from
        ' the _ma account already on the form.
        If FormType_Number = 8 Or FormType_Number = 12 Then
            ApplyTreeContactInfo(TreeID_da.Text)
        ElseIf FormType_Number = 9 Then
            ApplyTreeContactInfo(TreeID_ma.Text)
        End If
        If FormType_Number = 8 Or FormType_Number = 12 Then
            ' A new document (EsalID 0) adopts the account's currency without asking; a saved one
            ' asks only when that currency differs from the current CurrID.
            If OBJ.ToDec(EsalID.Text) = 0 Then
                SelectedTreeCurrID = TempFrmSearchTree_da.TreeCurrID
            ElseIf OBJ.ToDec(EsalID.Text) <> 0 Then
                If TempFrmSearchTree_da.TreeCurrID <> OBJ.ToDec(CurrID.Text) Then
                    If XtraMessageBox.Show("هـل تريد إختيار العملة الإفتراضية للحساب ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.No Then
                        ' Answering No keeps the current currency. It also skips the cashbox
                        ' default, the currency balances and SetTreeMelsavel below, although the
                        ' account fields are already set.
                        Exit Sub
                    Else
                        SelectedTreeCurrID = TempFrmSearchTree_da.TreeCurrID
                    End If
                End If
            End If
            If IsNothing(SelectedTreeCurrID) = False Then
                ' The previous ID and name are saved so a cancelled rate prompt can restore them.
                Dim PrevCurrID As String = CurrID.Text : Dim PrevCurrName As String = CurrName.Text
                CurrID.Text = SelectedTreeCurrID.Value
                ' The stored CurrSarf for the new currency is read and formatted with "n4", and it
                ' is shown next to the static name right away.
                Dim NewCurrSarf As Object = OBJ.ToDec(OBJ.GetValue("SELECT CurrSarf FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(CurrID.Text), "CurrSarf"), "n4")
                Dim StaticCurrName As String = GetStaticCurrencyName(CurrID.Text)
                CurrName.Text = StaticCurrName & " - " & OBJ.ToDec(NewCurrSarf, "n4")
                ' For the system currency the rate is fixed at 1 with no prompt; for others
                ' ResolveDocumentCurrencyRate gets the stored rate as its starting value and
                ' returns the rate to use.
                If IsSystemCurrency(CurrID.Text) = False Then
                    ' A Nothing result restores the previous CurrID and CurrName and aborts
                    ' here, while CurrSarf keeps its previous value.
                    NewCurrSarf = ResolveDocumentCurrencyRate(Me, CurrID.Text, CurrName.Text, OBJ.ToDec(NewCurrSarf), False)
                    If IsNothing(NewCurrSarf) Then CurrID.Text = PrevCurrID : CurrName.Text = PrevCurrName : Exit Sub
                Else
                    NewCurrSarf = 1
                End If
                ' The rate field and the displayed name are both refreshed from the final rate, so
                ' CurrName reads as the static name, " - ", and that rate.
                CurrSarf.Text = OBJ.ToDec(NewCurrSarf, "n4")
                CurrName.Text = StaticCurrName & " - " & OBJ.ToDec(NewCurrSarf, "n4")
            End If

            ' The _ma account is filled from the user's KhazenaID only when the user row exists,
            ' the ID is nonzero and no _ma account is chosen yet, so a manual choice is never
            ' overwritten.
            If IsNothing(UserDr) = False AndAlso OBJ.ToDec(UserDr("KhazenaID")) <> 0 AndAlso OBJ.ToDec(TreeID_ma.Text) = 0 Then
                TreeID_ma.Text = UserDr("KhazenaID")
                TreeName_ma.Text = GetTreeDisplayName(TreeID_ma.Text, False)
                If OBJ.ToDec(CurrID.Text) = SysCurrID Then
                    TreeMelsavel_ma.Text = ReceiptBranchBalanceText(True)
                Else
                    TreeMelsavel_ma.Text = ReceiptBranchBalanceText(True)
                End If
            End If
            ' Currency balances are refreshed only for types 8 and 12; SetTreeMelsavel below runs
            ' for every form type that reaches the end.
            RefreshReceiptCurrencyBalances(OBJ.ToDec(TreeID_da.Text))
        End If
        SetTreeMelsavel(OBJ.ToDec(TreeID_da.Text))
    End Sub

    Private Sub TreeName_da_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeName_da.KeyDown
        If e.KeyCode = Keys.Enter And TreeName_da.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_da_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If TreeName_da.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
            ClearReceiptPartySelection(False)
            TreeName_da.Text = "" : TreeID_da.Text = ""
            TreeMelsavel_da.Text = ""
            If FormType_Number = 8 Or FormType_Number = 12 Then
                MobileNo.Text = ""
                CustomerMaxMelsavel.Text = ""
            ElseIf FormType_Number = 9 Then
                MobileNo.Text = ""
                CustomerMaxMelsavel.Text = ""
            End If
        End If

        If e.KeyCode = Keys.Enter And TreeName_da.Text.Trim = "" Then e.Handled = True : e.SuppressKeyPress = True
    End Sub

    Private Sub TreeName_da_Click(sender As Object, e As EventArgs) Handles TreeName_da.Click
        If Not VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            If TreeName_da.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then TreeName_da_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub ProjectName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ProjectName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ProjectName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        ' A read-only or disabled project field reports the blocked attempt instead of opening the
        ' picker.
        If ProjectName.ReadOnly OrElse ProjectName.Enabled = False Then
            VelratoDocumentEditState.NotifyAttempt(Me)
            Exit Sub
        End If

        ' The project picker also receives both cost-center pairs, so choosing a project can
        ' update them together.
        SilaDimensionUi.PickProjectAndItem(ProjectID, ProjectName, ProjectItemID, TreeCostID_ma, TreeCostName_ma, TreeCostID_da, TreeCostName_da)
    End Sub

    Private Sub ProjectName_KeyDown(sender As Object, e As KeyEventArgs) Handles ProjectName.KeyDown
        ' Enter has no effect here, unlike the account and cost-center pickers.
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ProjectName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Clearing obeys the same read-only and enabled check as the picker, so Back or Delete
            ' cannot empty a locked project.
            If Not ProjectName.ReadOnly AndAlso ProjectName.Enabled Then SilaDimensionUi.ClearProject(ProjectID, ProjectName, ProjectItemID)
        End If
    End Sub

    Private Sub ProjectName_Click(sender As Object, e As EventArgs) Handles ProjectName.Click
        ' The project field opens its picker on every plain click without checking its edit style.
        If Not VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then ProjectName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub TreeCostName_da_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeCostName_da.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostName_da_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        ' Only ReadOnly is checked here, unlike the project picker, which also checks Enabled.
        If TreeCostName_da.ReadOnly Then
            VelratoDocumentEditState.NotifyAttempt(Me)
            Exit Sub
        End If

        TreeCostName_da.Text.Trim()
        Dim FrmTreeCostdialog As New FrmTreeCost
        FrmTreeCostdialog.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        ' The Using block disposes the dialog even when the early Exit Sub runs after a cancel.
        Using FrmTreeCostdialog
            FrmTreeCostdialog.ShowDialog()
            ' A ReturnedNo of 0 means nothing was chosen, so the current cost center stays.
            If FrmTreeCostdialog.ReturnedNo = 0 Then Exit Sub
            TreeCostID_da.Text = FrmTreeCostdialog.ReturnedNo : TreeCostName_da.Text = FrmTreeCostdialog.ReturnedName
            ' The choice is copied to the _ma cost center only when it is empty, so one pick fills
            ' both sides on a new entry without overwriting an existing value.
            If OBJ.ToDec(TreeCostID_ma.Text) = 0 Then TreeCostID_ma.Text = FrmTreeCostdialog.ReturnedNo : TreeCostName_ma.Text = FrmTreeCostdialog.ReturnedName
        End Using
        TreeCostName_da.Text.Trim()
    End Sub

    Private Sub TreeCostName_da_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeCostName_da.KeyDown
        ' Enter on an empty field opens the picker only when ProgDr("EnterTreeCost") is 1; Up and
        ' Down always open it because Or binds looser than And.
        If e.KeyCode = Keys.Enter And TreeCostName_da.Text.Trim = "" And OBJ.ToDec(ProgDr("EnterTreeCost")) = 1 Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeCostName_da_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If TreeCostName_da.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
            ' Clearing removes only this side's cost center, while a pick copies to the other
            ' side.
            TreeCostName_da.Text = "" : TreeCostID_da.Text = ""
        End If
    End Sub

    Private Sub TreeCostName_da_Click(sender As Object, e As EventArgs) Handles TreeCostName_da.Click
        If Not VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            If TreeCostName_da.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then TreeCostName_da_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub TreeCostName_ma_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeCostName_ma.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostName_ma_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If TreeCostName_ma.ReadOnly Then
            VelratoDocumentEditState.NotifyAttempt(Me)
            Exit Sub
        End If

        TreeCostName_ma.Text.Trim()
        Dim FrmTreeCostdialog As New FrmTreeCost
        FrmTreeCostdialog.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Using FrmTreeCostdialog
            FrmTreeCostdialog.ShowDialog()
            If FrmTreeCostdialog.ReturnedNo = 0 Then Exit Sub
            TreeCostID_ma.Text = FrmTreeCostdialog.ReturnedNo : TreeCostName_ma.Text = FrmTreeCostdialog.ReturnedName
            ' This mirrors the _da handler: the choice is copied to the _da cost center only when
            ' it is still empty.
            If OBJ.ToDec(TreeCostID_da.Text) = 0 Then TreeCostID_da.Text = FrmTreeCostdialog.ReturnedNo : TreeCostName_da.Text = FrmTreeCostdialog.ReturnedName
        End Using
        TreeCostName_ma.Text.Trim()
    End Sub

    Private Sub TreeCostName_ma_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeCostName_ma.KeyDown
        If e.KeyCode = Keys.Enter And TreeCostName_ma.Text.Trim = "" And OBJ.ToDec(ProgDr("EnterTreeCost")) = 1 Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeCostName_ma_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If TreeCostName_ma.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
            TreeCostName_ma.Text = "" : TreeCostID_ma.Text = ""
        End If
    End Sub

    Private Sub TreeCostName_Click(sender As Object, e As EventArgs) Handles TreeCostName_ma.Click
        If Not VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            If TreeCostName_ma.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then TreeCostName_ma_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub TreeMelsavel_TextChanged(sender As Object, e As System.EventArgs) Handles TreeMelsavel_da.TextChanged, TreeMelsavel_ma.TextChanged
        Dim Tmp As DevExpress.XtraEditors.TextEdit
        Dim BK_TreeMelsavel As System.Drawing.Color
        ' Only TreeMelsavel_da and TreeMelsavel_ma raise this event, so the cast always yields a
        ' TextEdit.
        Tmp = TryCast(sender, DevExpress.XtraEditors.TextEdit)
        ' A positive balance such as "150" turns the field LightCoral and a negative one such as
        ' "-20" MediumSeaGreen; zero gets the neutral color.
        If OBJ.ToDec(Tmp.Text) > 0 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(Tmp, Color.LightCoral)
        ElseIf OBJ.ToDec(Tmp.Text) < 0 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(Tmp, Color.MediumSeaGreen)
        Else
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(Tmp, BK_TreeMelsavel)
        End If
        If OBJ.ToDec(Tmp.Text) = 0 Then BK_TreeMelsavel = Tmp.BackColor
    End Sub

    Private Sub EsalNote_KeyPress(sender As Object, e As KeyPressEventArgs) Handles EsalNote.KeyPress
        ' منع إدراج سطر جديد عند الضغط على Enter
        If e.KeyChar = ChrW(Keys.Enter) AndAlso Not My.Computer.Keyboard.ShiftKeyDown Then
            e.Handled = True
        End If
    End Sub

    Private Sub RefreshReceiptNoteScroll(sender As Object, e As EventArgs) Handles EsalNote.TextChanged, EsalNote.SizeChanged
        ' Measuring is skipped while the box has no client area, for example before layout,
        ' because the width math below would have nothing to fit.
        If EsalNote.ClientSize.Width <= 0 OrElse EsalNote.ClientSize.Height <= 0 Then Exit Sub
        ' The 24-pixel allowance is taken off the client width before measuring, clamped to at
        ' least 1; a 300-pixel box is measured at 276.
        Dim TextWidth As Integer = Math.Max(EsalNote.ClientSize.Width - 24, 1)
        ' The appended space makes a trailing empty line still add to the measured height; the
        ' height is unbounded so only the wrap width limits the text.
        Dim MeasuredHeight As Integer = TextRenderer.MeasureText(EsalNote.Text & " ", EsalNote.Font, New Size(TextWidth, Integer.MaxValue), TextFormatFlags.TextBoxControl Or TextFormatFlags.WordBreak).Height
        ' The vertical bar appears once the text is taller than the client height less 6; in a
        ' 50-pixel box, text measuring 60 exceeds 44 and gets a scrollbar.
        Dim IsWrapping As System.Windows.Forms.ScrollBars = If(MeasuredHeight > EsalNote.ClientSize.Height - 6, System.Windows.Forms.ScrollBars.Vertical, System.Windows.Forms.ScrollBars.None)
        ' Assigning only on change avoids resetting the scrollbar property on every keystroke.
        If EsalNote.Properties.ScrollBars <> IsWrapping Then EsalNote.Properties.ScrollBars = IsWrapping
    End Sub

    Private Sub EsalNote_Enter(sender As Object, e As EventArgs) Handles EsalNote.Enter
        ' نقل المؤشر لنهاية النص فور التركيز.
        EsalNote.SelectionStart = EsalNote.Text.Length + 1
    End Sub

    Private Sub FORM_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The function keys call their handlers directly, without checking whether the buttons are
        ' visible or enabled.
        If e.KeyCode = Keys.F1 Then
            BtnNew_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F4 Then
            BtnNext_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F5 Then
            BtnPrev_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F10 AndAlso Not e.Shift Then
            BtnSave_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F11 Then
            BtnDelete_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F12 Then
            ApproveThenPrint()
        ElseIf Not e.Handled AndAlso e.Control AndAlso e.KeyCode = Keys.S AndAlso BtnSave.Visible AndAlso BtnSave.Enabled Then
            BtnSave_Click(BtnSave, EventArgs.Empty)
        ElseIf Not e.Handled AndAlso e.Control AndAlso e.KeyCode = Keys.N AndAlso BtnNew.Visible AndAlso BtnNew.Enabled Then
            BtnNew_Click(BtnNew, EventArgs.Empty)
        ElseIf e.KeyCode = Keys.Escape AndAlso VelratoEscClose.ShouldClose(Me) Then
            Me.Close()
        End If
    End Sub

End Class
