' Handles the two account pickers of a currency receipt form, the _ma side and the _da side, whose
' roles swap between form type 19 and form type 20: in each type one side searches party accounts
' and the other searches cash boxes, which can be limited to the user's allowed boxes. The button,
' the Up/Down keys, Enter on empty text or a click on the editor open the search dialog. A picked
' account fills its ID, name and balance text, and the party side's mobile number. On a new
' receipt, or after the user confirms, it also fills the account's default currency with its rate
' and cost. The delete button or Back/Delete clear the side instead, and Enter moves focus along
' the entry order; a completed pick ends by queuing a branch balance refresh.
Imports DevExpress.XtraEditors

Partial Public Class FrmCurrencyEsal
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Opens the account search for the _ma side and applies the result. In form 20 this side is
    ''' the cash box and in form 19 the party, so the search filter, the mobile-number source and
    ''' the default cash box all depend on FormType_Number.
    ''' </summary>
    Private Sub TreeName_ma_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeName_ma.ButtonClick
        ' The editor's delete button clears the side through the KeyDown path; the click is marked
        ' first so the Click handler that follows can recognise it and not reopen the search.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_ma_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If
        ' Stays Nothing when a saved receipt already uses the account's currency, which skips the
        ' whole currency block below.
        Dim MasterCurrID As Long?
        ' With a configured parent account the search lists only that parent's direct children;
        ' otherwise it lists only leaf accounts, those that are no row's TreeParentID.
        If Sheet_EsalTreeID_ma <> 0 Then
            TempFrmSearchTree_ma.SQLConditional = "WHERE TreeParentID=" & Sheet_EsalTreeID_ma
        Else
            TempFrmSearchTree_ma.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
        End If

        ' For a restricted user on the cash-box side, the filter set above is replaced outright by
        ' the user's allowed cash-box condition on alias a, and SQLQuery is cleared.
        If FormType_Number = 20 AndAlso IsUserKhazenaSearchRestricted("AllowChangeEsalKhazena") Then
            TempFrmSearchTree_ma.SQLQuery = ""
            TempFrmSearchTree_ma.SQLConditional = UserKhazenaSearchCondition("AllowChangeEsalKhazena", "a")
        ElseIf FormType_Number = 19 Then
            TempFrmSearchTree_ma.SubLedgerRole = VelratoSubLedgerPickRole.Party
            TempFrmSearchTree_ma.AllowParties = VelratoPartyLinkService.Active()
        End If

        TempFrmSearchTree_ma.ChildOnly = False
        TempFrmSearchTree_ma.SelectedTreeCostID = OBJ.ToDec(TreeCostID_ma.Text, Nothing)
        ' Groups the search grid by account type when the program setting TreeType is 1.
        If ProgDr("TreeType") = 1 Then
            TempFrmSearchTree_ma.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        End If
        TempFrmSearchTree_ma.RememberStateKey = "FrmCurrencyEsal|Tree_ma"
        TempFrmSearchTree_ma.ShowDialog()
        ' A TreeID of 0 means no ledger account came back; a pending party from the dialog may
        ' still be accepted, and the rest of the method, including the balance queue, is skipped.
        If TempFrmSearchTree_ma.TreeID = 0 Then
            AcceptPendingParty(TempFrmSearchTree_ma, TreeID_ma, TreeName_ma, TreeMelsavel_ma, True)
            Return
        End If
        ' A real account replaces any pending party held for this side.
        _pendingPartyMa = Nothing
        TreeID_ma.Text = TempFrmSearchTree_ma.TreeID
        TreeName_ma.Text = TempFrmSearchTree_ma.TreeName
        If FormType_Number = 20 Then
            TreeMelsavel_ma.Text = CurrencyBranchBalanceText()
        ElseIf FormType_Number = 19 Then
            TreeMelsavel_ma.Text = CurrencyBranchBalanceText()
        End If
        ' The mobile number always comes from the party side: TreeID_da in form 20, TreeID_ma in
        ' form 19. The query prefixes ContCode and drops one leading zero, so for text values
        ' '966' and '0501234567' give '966501234567'.
        If FormType_Number = 20 Then
            MobileNo.Text = OBJ.GetValue("SELECT ContCode + CASE WHEN LEFT(MobileNo, 1) = '0' THEN SUBSTRING(MobileNo, 2, LEN(MobileNo) - 1) ELSE MobileNo END AS MobileNo FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_da.Text, Nothing), "MobileNo")
        ElseIf FormType_Number = 19 Then
            MobileNo.Text = OBJ.GetValue("SELECT ContCode + CASE WHEN LEFT(MobileNo, 1) = '0' THEN SUBSTRING(MobileNo, 2, LEN(MobileNo) - 1) ELSE MobileNo END AS MobileNo FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_ma.Text, Nothing), "MobileNo")
        End If
        ' A new receipt (EsalID 0) takes the account's default currency at once; a saved receipt
        ' whose currency differs asks first, and answering No leaves the currency, the default
        ' cash box and the balance queue untouched.
        If OBJ.ToDec(EsalID.Text, Nothing) = 0 Then
            MasterCurrID = TempFrmSearchTree_ma.TreeCurrID
        ElseIf OBJ.ToDec(EsalID.Text, Nothing) <> 0 AndAlso TempFrmSearchTree_ma.TreeCurrID <> OBJ.ToDec(CurrID_ma.Text, Nothing) Then
            If XtraMessageBox.Show("هـل تريد إختيار العملة الإفتراضية للحساب ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = System.Windows.Forms.DialogResult.No Then Exit Sub
            MasterCurrID = TempFrmSearchTree_ma.TreeCurrID
        End If
        If Not IsNothing(MasterCurrID) Then
            CurrID_ma.Text = MasterCurrID
            Dim TempCurr As Object
            TempCurr = OBJ.ToDec(OBJ.GetValue("SELECT CurrSarf FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(CurrID_ma.Text, Nothing), "CurrSarf"), "n4")
            Dim CurrName As String
            CurrName = OBJ.GetValue("SELECT CurrName FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(CurrID_ma.Text, Nothing), "CurrName")
            CurrName_ma.Text = CurrName & " - " & OBJ.ToDec(CurrSarf_ma.Text, "n4")
            ' The rate prefill works on CurrSarf_ma and returns the value that form 19 uses as the
            ' currency cost.
            TempCurr = ApplyCurrencyRatePrefill(CurrID_ma.Text, CurrSarf_ma)
            ' Form 20 takes the cost from TblCurrency.CurrCost; form 19 uses the value returned by
            ' the prefill.
            If FormType_Number = 20 Then
                CurrCost_ma.Text = OBJ.ToDec(OBJ.GetValue("SELECT CurrCost FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(CurrID_ma.Text, Nothing), "CurrCost"), "n4")
            ElseIf FormType_Number = 19 Then
                CurrCost_ma.Text = OBJ.ToDec(TempCurr, "n4")
            End If

            ' Rebuilt after the prefill so the label reads as name - rate, the rate taken from
            ' CurrSarf_ma with four decimals.
            CurrName_ma.Text = CurrName & " - " & OBJ.ToDec(CurrSarf_ma.Text, "n4")
            ' Runs the amount's TextChanged handler directly, with Nothing for sender and args, so
            ' the amount logic reruns against the new rate without the text changing.
            CurrEsalAlQema_ma_TextChanged(Nothing, Nothing)
            If FormType_Number = 20 Then
                TreeMelsavel_ma.Text = CurrencyBranchBalanceText()
                TreeMelsavel_ma.Text = CurrencyBranchBalanceText()
            ElseIf FormType_Number = 19 Then
                TreeMelsavel_ma.Text = CurrencyBranchBalanceText()
                TreeMelsavel_ma.Text = CurrencyBranchBalanceText()
            End If
            SelectAmountAfterCurrencyPick(CurrEsalAlQema_ma, CurrSarf_ma)
        End If
        ' In form 19 the _da side is the cash box; if the user has a default cash box and that
        ' side is still empty it is filled in, so an already chosen box is never overwritten.
        If FormType_Number = 19 AndAlso Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("KhazenaID"), Nothing) <> 0 AndAlso OBJ.ToDec(TreeID_da.Text, Nothing) = 0 Then
            TreeID_da.Text = UserDr("KhazenaID")
            TreeName_da.Text = OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_da.Text, Nothing), "TreeName")
            If FormType_Number = 19 Then
                TreeMelsavel_da.Text = CurrencyBranchBalanceText()
            ElseIf FormType_Number = 20 Then
                TreeMelsavel_da.Text = CurrencyBranchBalanceText()
            End If
        End If
        ' Queued once, at the end of a completed pick, after either side's fields may have
        ' changed.
        QueueCurrencyBranchBalances()
    End Sub
    ''' <summary>
    ''' Focuses the posting action when it is visible, enabled and shows exactly the caption
    ''' compared here, otherwise the save button; used when Enter leaves the cash-box field.
    ''' </summary>
    Private Sub SelectSaveButton()
        If ReceiptPostingAction.Visible AndAlso ReceiptPostingAction.Enabled AndAlso ReceiptPostingAction.Text = "اعتماد المستند" Then
            ReceiptPostingAction.Select()
        Else
            BtnSave.Select()
        End If
    End Sub
    ''' <summary>
    ''' Up, Down, or Enter on empty text open the search; Back or Delete clear this side only when
    ''' the editor is not in Standard (free-typing) style.
    ''' </summary>
    Private Sub TreeName_ma_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeName_ma.KeyDown
        If (e.KeyCode = Keys.Enter And TreeName_ma.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_ma_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If TreeName_ma.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                TreeName_ma.Text = ""
                TreeID_ma.Text = ""
                TreeMelsavel_ma.Text = ""
                ' In form 20 this is the cash-box side, so the party's mobile number stays.
                If FormType_Number = 19 Then
                    MobileNo.Text = ""
                End If
            End If
        End If
        ' Checked separately from the block above, so Enter on an empty field first runs the
        ' search and then still moves focus.
        If e.KeyCode = Keys.Enter Then
            If TreeCostName_ma.Enabled Then
                TreeCostName_ma.Select()
            Else
                ' In form 20 _ma is the cash box and Enter goes to saving; in form 19 it goes to
                ' the currency when the multi-currency permission is granted, otherwise straight
                ' to the amount.
                If FormType_Number = 20 Then
                    SelectSaveButton()
                ElseIf FormType_Number = 19 Then
                    If GlobalVariables.FormAccess("تعدد العملات", False) Then
                        CurrName_ma.Select()
                    Else
                        CurrEsalAlQema_ma.Select()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Opens the search on click unless the click belongs to a delete-button press already handled
    ''' in ButtonClick or the editor allows free typing.
    ''' </summary>
    Private Sub TreeName_ma_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeName_ma.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If TreeName_ma.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then TreeName_ma_ButtonClick(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Mirror of the _ma picker for the _da side with the roles swapped: form 19 limits this side
    ''' to the user's cash boxes and form 20 searches parties here.
    ''' </summary>
    Private Sub TreeName_da_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeName_da.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_da_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If
        Dim MasterCurrID As Long?
        If Sheet_EsalTreeID_da <> 0 Then
            TempFrmSearchTree_da.SQLConditional = "WHERE TreeParentID=" & Sheet_EsalTreeID_da
        Else
            TempFrmSearchTree_da.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
        End If

        If FormType_Number = 19 AndAlso IsUserKhazenaSearchRestricted("AllowChangeEsalKhazena") Then
            TempFrmSearchTree_da.SQLQuery = ""
            TempFrmSearchTree_da.SQLConditional = UserKhazenaSearchCondition("AllowChangeEsalKhazena", "a")
        ElseIf FormType_Number = 20 Then
            TempFrmSearchTree_da.SubLedgerRole = VelratoSubLedgerPickRole.Party
            TempFrmSearchTree_da.AllowParties = VelratoPartyLinkService.Active()
        End If

        TempFrmSearchTree_da.ChildOnly = False
        TempFrmSearchTree_da.SelectedTreeCostID = OBJ.ToDec(TreeCostID_da.Text, Nothing)
        If ProgDr("TreeType") = 1 Then
            TempFrmSearchTree_da.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        End If
        TempFrmSearchTree_da.RememberStateKey = "FrmCurrencyEsal|Tree_da"
        TempFrmSearchTree_da.ShowDialog()
        If TempFrmSearchTree_da.TreeID = 0 Then
            ' The False flag tells AcceptPendingParty this is the _da side, matching the True
            ' passed for _ma.
            AcceptPendingParty(TempFrmSearchTree_da, TreeID_da, TreeName_da, TreeMelsavel_da, False)
            Return
        End If
        _pendingPartyDa = Nothing
        TreeID_da.Text = TempFrmSearchTree_da.TreeID
        TreeName_da.Text = TempFrmSearchTree_da.TreeName
        If FormType_Number = 19 Then
            TreeMelsavel_da.Text = CurrencyBranchBalanceText()
        ElseIf FormType_Number = 20 Then
            TreeMelsavel_da.Text = CurrencyBranchBalanceText()
        End If
        ' Same party-side rule as in the _ma picker, so in form 19 picking the cash box here
        ' re-reads the mobile number of TreeID_ma.
        If FormType_Number = 20 Then
            MobileNo.Text = OBJ.GetValue("SELECT ContCode + CASE WHEN LEFT(MobileNo, 1) = '0' THEN SUBSTRING(MobileNo, 2, LEN(MobileNo) - 1) ELSE MobileNo END AS MobileNo FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_da.Text, Nothing), "MobileNo")
        ElseIf FormType_Number = 19 Then
            MobileNo.Text = OBJ.GetValue("SELECT ContCode + CASE WHEN LEFT(MobileNo, 1) = '0' THEN SUBSTRING(MobileNo, 2, LEN(MobileNo) - 1) ELSE MobileNo END AS MobileNo FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_ma.Text, Nothing), "MobileNo")
        End If
        If OBJ.ToDec(EsalID.Text, Nothing) = 0 Then
            MasterCurrID = TempFrmSearchTree_da.TreeCurrID
        ElseIf OBJ.ToDec(EsalID.Text, Nothing) <> 0 AndAlso TempFrmSearchTree_da.TreeCurrID <> OBJ.ToDec(CurrID_da.Text, Nothing) Then
            If XtraMessageBox.Show("هـل تريد إختيار العملة الإفتراضية للحساب ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = System.Windows.Forms.DialogResult.No Then Exit Sub
            MasterCurrID = TempFrmSearchTree_da.TreeCurrID
        End If
        If Not IsNothing(MasterCurrID) Then
            CurrID_da.Text = MasterCurrID
            Dim TempCurr As Object
            TempCurr = OBJ.ToDec(OBJ.GetValue("SELECT CurrSarf FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(CurrID_da.Text, Nothing), "CurrSarf"), "n4")
            Dim CurrName As String
            CurrName = OBJ.GetValue("SELECT CurrName FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(CurrID_da.Text, Nothing), "CurrName")
            CurrName_da.Text = CurrName & " - " & OBJ.ToDec(CurrSarf_da.Text, "n4")
            TempCurr = ApplyCurrencyRatePrefill(CurrID_da.Text, CurrSarf_da)

            If FormType_Number = 20 Then
                CurrCost_da.Text = OBJ.ToDec(OBJ.GetValue("SELECT CurrCost FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(CurrID_da.Text, Nothing), "CurrCost"), "n4")
            ElseIf FormType_Number = 19 Then
                CurrCost_da.Text = OBJ.ToDec(TempCurr, "n4")
            End If
            CurrName_da.Text = CurrName & " - " & OBJ.ToDec(CurrSarf_da.Text, "n4")
            CurrEsalAlQema_da_TextChanged(Nothing, Nothing)
            ' A currency change on this side refreshes the balance texts of both sides.
            If FormType_Number = 20 Then
                TreeMelsavel_ma.Text = CurrencyBranchBalanceText()
                TreeMelsavel_da.Text = CurrencyBranchBalanceText()
            ElseIf FormType_Number = 19 Then
                TreeMelsavel_ma.Text = CurrencyBranchBalanceText()
                TreeMelsavel_da.Text = CurrencyBranchBalanceText()
            End If
            SelectAmountAfterCurrencyPick(CurrEsalAlQema_da, CurrSarf_da)
        End If
        ' Form 20 counterpart of the default cash-box fill: an empty _ma side gets the user's
        ' KhazenaID.
        If FormType_Number = 20 AndAlso Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("KhazenaID"), Nothing) <> 0 AndAlso OBJ.ToDec(TreeID_ma.Text, Nothing) = 0 Then
            TreeID_ma.Text = UserDr("KhazenaID")
            TreeName_ma.Text = OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_ma.Text, Nothing), "TreeName")
            If FormType_Number = 20 Then
                TreeMelsavel_ma.Text = CurrencyBranchBalanceText()
            ElseIf FormType_Number = 19 Then
                TreeMelsavel_ma.Text = CurrencyBranchBalanceText()
            End If
        End If
        QueueCurrencyBranchBalances()
    End Sub
    ''' <summary>
    ''' Same search and clearing keys as the _ma editor; the mobile number is cleared only in form
    ''' 20, where this side is the party.
    ''' </summary>
    Private Sub TreeName_da_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeName_da.KeyDown
        If (e.KeyCode = Keys.Enter And TreeName_da.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_da_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If TreeName_da.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                TreeName_da.Text = ""
                TreeID_da.Text = ""
                TreeMelsavel_da.Text = ""
                ' In form 19 this is the cash-box side, so the party's mobile number stays.
                If FormType_Number = 20 Then
                    MobileNo.Text = ""
                End If
            End If
        End If
        If e.KeyCode = Keys.Enter Then
            If TreeCostName_da.Enabled Then
                TreeCostName_da.Select()
            Else
                ' Enter order mirrors the _ma side: in form 20 this party side leads to currency
                ' or amount, in form 19 this cash-box side leads to saving.
                If FormType_Number = 20 Then
                    If GlobalVariables.FormAccess("تعدد العملات", False) Then
                        CurrName_da.Select()
                    Else
                        CurrEsalAlQema_da.Select()
                    End If
                ElseIf FormType_Number = 19 Then
                    SelectSaveButton()
                End If
            End If
        End If
    End Sub
    Private Sub TreeName_da_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeName_da.Click
        ' A click that follows a delete-button press is consumed here so clearing the field does
        ' not also open the search.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If TreeName_da.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then TreeName_da_ButtonClick(Nothing, Nothing)
    End Sub

End Class
