' Handles the entry line of FrmQaidMaly: it keeps the foreign amount pair Currma and Currda apart,
' mirrors them into ma and da through the CurrSarf multiplier, and lets a double-click on ma or da
' set the local value, which recomputes CurrSarf. The account pickers set up the shared
' TempFrmSearchTree dialog, show it and copy its result back into the form. When the general
' picker returns a linked party instead of an account, the party is held in the _editorPending
' fields. QaidEditorApplyPendingParty copies it onto a line draft only while
' QaidEditorPendingActive still holds.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Runs when focus leaves either amount box, so one side is kept and the other zeroed. Example:
    ''' Currma 0 and Currda -5 give Currda 5.000 and lock Currma. If both are zero or both are
    ''' nonzero, both are reset to 0.000 and both are unlocked.
    ''' </summary>
    Private Sub ma_da_Leave(sender As Object, e As EventArgs) Handles Currda.Leave, Currma.Leave

        Dim TextBox As DevExpress.XtraEditors.TextEdit = TryCast(sender, DevExpress.XtraEditors.TextEdit)
        If IsNothing(TextBox) Then Exit Sub
        ' The box is rewritten first, so the checks below read the value that CalcQema returned
        ' and not the raw text.
        TextBox.Text = OBJ.ToDec(CalcQema(TextBox.Text.Trim), "n3")

        If OBJ.ToDec(Currma.Text, Nothing) = 0 And OBJ.ToDec(Currda.Text, Nothing) <> 0 Then
            Currma.Text = "0.000"
            ' Math.Abs drops any sign, so the side holding the value decides direction and the
            ' amount stays positive.
            Currda.Text = OBJ.ToDec(Math.Abs(OBJ.ToDec(Currda.Text, Nothing)), "n3")
            Currma.ReadOnly = True
            Currda.ReadOnly = False
        ElseIf OBJ.ToDec(Currda.Text, Nothing) = 0 And OBJ.ToDec(Currma.Text, Nothing) <> 0 Then
            Currda.Text = "0.000"
            Currma.Text = OBJ.ToDec(Math.Abs(OBJ.ToDec(Currma.Text, Nothing)), "n3")
            Currma.ReadOnly = False
            Currda.ReadOnly = True
        Else
            Currda.Text = "0.000"
            Currma.Text = "0.000"
            Currma.ReadOnly = False
            Currda.ReadOnly = False
        End If

    End Sub

    Private Sub Currma_TextChanged(sender As Object, e As EventArgs) Handles Currma.TextChanged
        ' Keeps ma equal to Currma × CurrSarf; for example 10 × 3.5 gives 35.000. Writing only on
        ' a mismatch avoids a needless assignment to ma.Text.
        If OBJ.ToDec(ma.Text, Nothing) <> OBJ.ToDec(Currma.Text, Nothing) * OBJ.ToDec(CurrSarf.Text, Nothing) Then
            ma.Text = OBJ.ToDec(OBJ.ToDec(Currma.Text, Nothing) * OBJ.ToDec(CurrSarf.Text, Nothing), "n3")
        End If
    End Sub
    Private Sub Currda_TextChanged(sender As Object, e As EventArgs) Handles Currda.TextChanged
        ' Same rule as Currma_TextChanged for the da side: da is Currda × CurrSarf.
        If OBJ.ToDec(da.Text, Nothing) <> OBJ.ToDec(Currda.Text, Nothing) * OBJ.ToDec(CurrSarf.Text, Nothing) Then
            da.Text = OBJ.ToDec(OBJ.ToDec(Currda.Text, Nothing) * OBJ.ToDec(CurrSarf.Text, Nothing), "n3")
        End If
    End Sub

    Private Sub ma_DoubleClick(sender As Object, e As EventArgs) Handles ma.DoubleClick
        ' Runs only for a nonzero foreign amount in a currency other than SysCurrID. This also
        ' keeps the division below from using a zero Currma.
        If OBJ.ToDec(Currma.Text, Nothing) <> 0 And OBJ.ToDec(CurrID.Text, Nothing) <> SysCurrID Then
            Dim NewValue As String = XtraInputBox.Show("الـرجـاء إدخـال القيمة المقابلة بـ [ " & SysCurrName & " ] ...", "القيمة", OBJ.ToDec(ma.Text, Nothing))

            If Not IsNothing(NewValue) Then
                If NewValue.ToString.Trim <> "" Then
                    NewValue = CalcQema(NewValue)
                    ma.Text = OBJ.ToDec(NewValue, "n3")
                    ' The rate is worked back from the entered local value. Entering 35 against
                    ' Currma 10 gives CurrSarf 3.5000.
                    CurrSarf.Text = OBJ.ToDec(OBJ.ToDec(NewValue, Nothing) / OBJ.ToDec(Currma.Text, Nothing), "n4")

                    ' CurrName carries a " - rate" suffix. Text before the last " - " is kept and
                    ' the suffix replaced, so repeated edits do not stack rates.
                    If CurrName.Text.Contains(" - ") Then
                        CurrName.Text = CurrName.Text.Substring(0, CurrName.Text.LastIndexOf(" - ")).Trim & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
                    Else
                        CurrName.Text = CurrName.Text & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
                    End If

                    ' Focus goes to the next field the user must fill: the cost centre if it is
                    ' editable, then the account name if no TreeID is set, and otherwise Note with
                    ' its text selected.
                    If TreeCostName.ReadOnly = False Then
                        TreeCostName.Select()
                    ElseIf OBJ.ToDec(TreeID.Text, Nothing) = 0 Then
                        TreeName.Select()
                    Else
                        Note.Select()
                        Note.SelectAll()
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub da_DoubleClick(sender As Object, e As EventArgs) Handles da.DoubleClick
        ' Same as ma_DoubleClick, but works on da and Currda.
        If OBJ.ToDec(Currda.Text, Nothing) <> 0 And OBJ.ToDec(CurrID.Text, Nothing) <> SysCurrID Then
            Dim NewValue As String = XtraInputBox.Show("الـرجـاء إدخـال القيمة المقابلة بـ [ " & SysCurrName & " ] ...", "القيمة", OBJ.ToDec(da.Text, Nothing))

            If Not IsNothing(NewValue) Then
                If NewValue.ToString.Trim <> "" Then
                    NewValue = CalcQema(NewValue)
                    da.Text = OBJ.ToDec(NewValue, "n3")
                    ' Currda is nonzero here because of the guard above, so the division is
                    ' defined.
                    CurrSarf.Text = OBJ.ToDec(OBJ.ToDec(NewValue, Nothing) / OBJ.ToDec(Currda.Text, Nothing), "n4")

                    ' For example, "Name - 3.5000" re-rated to 3.6 becomes "Name - 3.6000".
                    If CurrName.Text.Contains(" - ") Then
                        CurrName.Text = CurrName.Text.Substring(0, CurrName.Text.LastIndexOf(" - ")).Trim & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
                    Else
                        CurrName.Text = CurrName.Text & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
                    End If

                    If TreeCostName.ReadOnly = False Then
                        TreeCostName.Select()
                    ElseIf OBJ.ToDec(TreeID.Text, Nothing) = 0 Then
                        TreeName.Select()
                    Else
                        Note.Select()
                        Note.SelectAll()
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub KhazenaMelsavel_Leave(sender As Object, e As EventArgs) Handles KhazenaMelsavelAlbaky.Leave
        ' Only reformats the typed balance; it does not check or recompute it.
        KhazenaMelsavelAlbaky.Text = OBJ.ToDec(KhazenaMelsavelAlbaky.Text, "n3")
    End Sub

    ''' <summary>
    ''' Records a party picked in the search dialog in place of an account. A zero or negative party
    ''' or control-tree ID is ignored, which covers a dialog closed without choosing anything.
    ''' </summary>
    Private Sub QaidEditorAcceptPendingParty(partyID As Long,
                                              partyName As String,
                                              controlTreeID As Long)
        If partyID <= 0 Then Exit Sub
        If controlTreeID <= 0 Then Exit Sub
        _editorPendingPartyID = partyID
        _editorPendingControlTreeID = controlTreeID
        ' The name is stored trimmed because QaidEditorPendingActive compares it with the trimmed
        ' TreeName text.
        _editorPendingPartyName = (partyName & "").Trim
        ' TreeID is cleared so the line has no real account. QaidEditorPendingActive requires this
        ' zero TreeID.
        TreeID.Text = ""
        TreeName.Text = partyName
        If TreeCostName.ReadOnly = False Then
            TreeCostName.Select()
        Else
            Note.Select()
            Note.SelectAll()
        End If
    End Sub

    ''' <summary>
    ''' Only resets the fields. TreeName and TreeID are left as they are.
    ''' </summary>
    Private Sub QaidEditorClearPendingParty()
        _editorPendingPartyID = 0
        _editorPendingControlTreeID = 0
        _editorPendingPartyName = ""
    End Sub

    Friend Function QaidEditorPendingActive() As Boolean
        ' The party stays active only while no account ID is set and the name box still shows the
        ' accepted party. Typing another name or clearing the box disables it without clearing the
        ' fields.
        Return _editorPendingPartyID > 0 _
            AndAlso _editorPendingControlTreeID > 0 _
            AndAlso OBJ.ToDec(TreeID.Text, Nothing) = 0 _
            AndAlso TreeName.Text.Trim = _editorPendingPartyName
    End Function

    Friend Sub QaidEditorApplyPendingParty(line As VelratoQaidLineDraft)
        If line Is Nothing Then Exit Sub
        ' A line that already has an account never takes the pending party. In that case PartyID
        ' and PendingControlTreeID are zeroed, but PartyName is left unchanged.
        If line.TreeID <= 0 AndAlso QaidEditorPendingActive() Then
            line.PartyID = _editorPendingPartyID
            line.PartyName = _editorPendingPartyName
            line.PendingControlTreeID = _editorPendingControlTreeID
        Else
            line.PartyID = 0
            line.PendingControlTreeID = 0
        End If
    End Sub

    Private Sub TreeName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeName.ButtonClick
        ' The delete button clears the field through TreeName_KeyDown. Marking the click lets
        ' TreeName_Click consume it, so the search dialog does not also open.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        QaidGridPrepareTreeSearchDialog()

        ' In the BarQaidTaswya mode the list is limited to the children of the Khazena or Bank
        ' root taken from TreeDr. For any other type QueryTreeID stays 0, so the query asks for
        ' TreeParentID=0.
        If BarQaidTaswya = True Then
            Dim QueryTreeID As Long = 0
            If BarQaidTaswya_Type = "QaidTaswyaKhazena" Then
                QueryTreeID = OBJ.ToDec(TreeDr("TreeID_Khazena"), Nothing)
            ElseIf BarQaidTaswya_Type = "QaidTaswyaCard" Then
                QueryTreeID = OBJ.ToDec(TreeDr("TreeID_Bank"), Nothing)
            End If
            Dim SQLQuery As String = "SELECT *, ISNULL( (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeParentID), TreeName) AS TreeParentName FROM TblTree a WHERE TreeParentID=" & QueryTreeID
            TempFrmSearchTree.SQLQuery = SQLQuery
            Dim scopeWhere As String = ""
            If BarQaidTaswya_Type = "QaidTaswyaKhazena" Then
                scopeWhere = UserKhazenaSearchCondition("AllowChangeEsalKhazena", "a")
            ElseIf BarQaidTaswya_Type = "QaidTaswyaCard" Then
                scopeWhere = UserKhazenaSearchCondition("AllowChangeCardKhazena", "a")
            End If
            ' A user scope condition replaces the fixed query: SQLQuery is emptied and the
            ' condition is passed through SQLConditional instead.
            If scopeWhere <> "" Then
                TempFrmSearchTree.SQLQuery = ""
                TempFrmSearchTree.SQLConditional = scopeWhere
            End If
        Else
            ' Outside the BarQaidTaswya mode only leaf accounts are offered, meaning accounts that
            ' are no row's TreeParentID. Parties are offered as well when the party link service
            ' is active.
            TempFrmSearchTree.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
            TempFrmSearchTree.SubLedgerRole = VelratoSubLedgerPickRole.General
            TempFrmSearchTree.AllowParties = VelratoPartyLinkService.Active()

        End If
        TempFrmSearchTree.ChildOnly = False
        TempFrmSearchTree.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text, Nothing)

        If ProgDr("TreeType") = 1 Then
            TempFrmSearchTree.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        End If
        ' Each picker has its own key, so the dialog's saved state for this field is kept apart
        ' from the one for TreeName_Erad.
        TempFrmSearchTree.RememberStateKey = "FrmQaidMaly|Tree"

        TempFrmSearchTree.ShowDialog()

        ' A zero TreeID means no account was returned. This is either a cancel or a party pick,
        ' and QaidEditorAcceptPendingParty tells the two apart by the IDs.
        If TempFrmSearchTree.TreeID = 0 Then
            If BarQaidTaswya = False Then
                ' A linked party accepted — surface on the Name combo.
                QaidEditorAcceptPendingParty(TempFrmSearchTree.SelectedPartyID,
                                              TempFrmSearchTree.SelectedPartyName,
                                              TempFrmSearchTree.SelectedControlTreeID)
            End If
        Else
            ' Real tree picked — drop any pending party binding.
            QaidEditorClearPendingParty()

            If BarQaidTaswya = False Then
                SetTreeMelsavel(OBJ.ToDec(TempFrmSearchTree.TreeID, Nothing))
            End If

            If BarQaidTaswya = True Then
                Dim ControlTree As Long = 0
                If BarQaidTaswya_Type = "QaidTaswyaKhazena" Then
                    ControlTree = OBJ.ToDec(TreeDr("TreeID_EradKhazena"), Nothing)
                ElseIf BarQaidTaswya_Type = "QaidTaswyaCard" Then
                    ControlTree = OBJ.ToDec(TreeDr("TreeID_EradCard"), Nothing)
                End If

                ' An account equal to the mode's Erad control account from TreeDr is refused, and
                ' the form is left unchanged.
                If OBJ.ToDec(ControlTree, Nothing) = OBJ.ToDec(TempFrmSearchTree.TreeID, Nothing) Then
                    XtraMessageBox.Show("لا يـمكن إختيار نفس الحسـاب", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    Dim PickedTreeMelsavel As Decimal = OBJ.ToDec(TempFrmSearchTree.TreeMelsavel, Nothing)
                    ' In date mode the balance returned by the dialog is replaced by one computed
                    ' up to the chosen date.
                    If IsQaidTaswyaDateMode() Then
                        PickedTreeMelsavel = GetQaidTaswyaTreeMelsavelUntil(OBJ.ToDec(TempFrmSearchTree.TreeID, Nothing))
                    End If
                    ' The zero-balance test is taken before the refresh below, and the notice is
                    ' shown only after the form has been updated.
                    Dim IsZeroBalanceAccount = (PickedTreeMelsavel = 0)
                    TreeID.Text = TempFrmSearchTree.TreeID
                    TreeName.Text = TempFrmSearchTree.TreeName
                    TreeID_QaidTaswya = TempFrmSearchTree.TreeID
                    SetTreeMelsavel(OBJ.ToDec(TreeID.Text, Nothing))

                    GroupGarmetraAmal.Visible = False
                    ' The user amount box is shown only when SettlementTable is hidden, so the two
                    ' do not overlap.
                    TxtUserKhazenaQema.Visible = Not SettlementTable.Visible
                    ChKhazenaQemaDate.Visible = True
                    TxtUserKhazenaQema.BringToFront()
                    ChKhazenaQemaDate.BringToFront()
                    TxtUserKhazenaQema.Text = ""
                    TxtUserKhazenaQema.Tag = ""
                    LabelMa.Text = "القيمــة :"
                    Currda.ReadOnly = False
                    Currda.Select()

                    ' Passing TreeID back through OBJ.ToDec puts it in number form before the
                    ' balance refresh reads it.
                    TreeID.Text = OBJ.ToDec(TreeID.Text, Nothing)
                    RefreshQaidTaswyaMelsavel(TempFrmSearchTree.TreeName)

                    If IsZeroBalanceAccount Then
                        XtraMessageBox.Show("رصيد الحساب صفر؛ تُسجَّل التسوية زيادةً كاملة.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If

                    ' An empty amount takes focus first because the adjustment cannot be saved
                    ' without a value.
                    If OBJ.ToDec(Currda.Text, Nothing) = 0 Then
                        Currda.Select()
                        Currda.SelectAll()
                    ElseIf TreeCostName.ReadOnly = False Then
                        TreeCostName.Select()
                    ElseIf OBJ.ToDec(TreeID.Text, Nothing) = 0 Then
                        TreeName.Select()
                    Else
                        Note.Select()
                        Note.SelectAll()
                    End If
                End If

            Else
                TreeID.Text = TempFrmSearchTree.TreeID
                TreeName.Text = TempFrmSearchTree.TreeName

                If TreeCostName.ReadOnly = False Then
                    TreeCostName.Select()
                ElseIf OBJ.ToDec(TreeID.Text, Nothing) = 0 Then
                    TreeName.Select()
                Else
                    Note.Select()
                    Note.SelectAll()
                End If

            End If
        End If
    End Sub

    Private Sub TreeName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeName.KeyDown
        ' Enter opens the search only when the box is empty, while Up and Down always open it. The
        ' Enter check below runs after the dialog returns, so a pick made this way also moves
        ' focus onward.
        If (e.KeyCode = Keys.Enter And TreeName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Back and Delete clear the name and ID only when the editor does not allow free
            ' typing. In Standard style these keys edit the text as usual.
            If TreeName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                TreeName.Text = ""
                TreeID.Text = ""
            End If
        End If

        If e.KeyCode = Keys.Enter And TreeName.Text.Trim <> "" Then
            ' With a name but no TreeID, for example a pending party or unmatched text, focus
            ' stays on TreeName instead of moving on.
            If OBJ.ToDec(TreeID.Text, Nothing) = 0 Then
                TreeName.Select()
            Else
                If GarmetraAmalName.Enabled = True Then
                    GarmetraAmalName.Select()
                Else
                    Note.Select()
                    Note.SelectAll()
                End If
            End If
        End If
    End Sub

    Private Sub TreeName_Click(sender As Object, e As EventArgs) Handles TreeName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        ' In non-Standard style a click opens the search dialog unless the click came from the
        ' delete button.
        If TreeName.Properties.TextEditStyle <> TextEditStyles.Standard Then TreeName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub TreeName_Erad_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeName_Erad.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_Erad_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        ' Uses the same query setup as TreeName_ButtonClick. Outside the BarQaidTaswya mode it
        ' sets no party option and does not call QaidGridPrepareTreeSearchDialog.
        If BarQaidTaswya = True Then
            Dim QueryTreeID As Long = 0
            If BarQaidTaswya_Type = "QaidTaswyaKhazena" Then
                QueryTreeID = OBJ.ToDec(TreeDr("TreeID_Khazena"), Nothing)
            ElseIf BarQaidTaswya_Type = "QaidTaswyaCard" Then
                QueryTreeID = OBJ.ToDec(TreeDr("TreeID_Bank"), Nothing)
            End If
            Dim SQLQuery As String = "SELECT *, ISNULL( (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeParentID), TreeName) AS TreeParentName FROM TblTree a WHERE TreeParentID=" & QueryTreeID
            TempFrmSearchTree.SQLQuery = SQLQuery
            Dim scopeWhere As String = ""
            If BarQaidTaswya_Type = "QaidTaswyaKhazena" Then
                scopeWhere = UserKhazenaSearchCondition("AllowChangeEsalKhazena", "a")
            ElseIf BarQaidTaswya_Type = "QaidTaswyaCard" Then
                scopeWhere = UserKhazenaSearchCondition("AllowChangeCardKhazena", "a")
            End If
            If scopeWhere <> "" Then
                TempFrmSearchTree.SQLQuery = ""
                TempFrmSearchTree.SQLConditional = scopeWhere
            End If
        Else
            TempFrmSearchTree.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
            TempFrmSearchTree.SubLedgerRole = VelratoSubLedgerPickRole.General
        End If
        TempFrmSearchTree.ChildOnly = False
        TempFrmSearchTree.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text, Nothing)

        If ProgDr("TreeType") = 1 Then
            TempFrmSearchTree.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        End If
        TempFrmSearchTree.RememberStateKey = "FrmQaidMaly|Tree_Erad"

        TempFrmSearchTree.ShowDialog()

        ' Only a real account is copied back. A cancel leaves TreeID_Erad and TreeName_Erad as
        ' they were, and no pending party is recorded for this field.
        If TempFrmSearchTree.TreeID <> 0 Then
            TreeID_Erad.Text = TempFrmSearchTree.TreeID
            TreeName_Erad.Text = TempFrmSearchTree.TreeName
        End If
    End Sub

End Class
