' Drives the lookup fields of a two-sided form: an "ma" account, a "da" account that may instead
' hold a party still waiting for a ledger account, a project and a cost center. Each field follows
' one pattern. ButtonClick opens a search dialog and copies the chosen ID and name back. KeyDown
' turns arrows or an empty Enter into that dialog, and Back or Delete into clearing. Click opens
' the dialog for non-typing editors. FormType_Number 21 or 22 decides which side feeds the mobile
' and limit fields, and which side defaults to the user's cashbox.
Partial Public Class FrmEsalHajez
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Tree_ma"

    Private Sub TreeName_ma_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeName_ma.ButtonClick
        ' The delete button is routed into the Delete key path so clearing lives in one place. The
        ' mark is later checked by ConsumeDeleteButtonClick in TreeName_ma_Click.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_ma_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        ' With a configured parent, the dialog lists only direct children of the two configured
        ' parents. Without one, it lists only leaf accounts, meaning IDs that never appear as a
        ' TreeParentID.
        If Sheet_EsalHajezTreeID_ma <> 0 Then
            TempFrmSearchTree_ma.SQLConditional = "WHERE (TreeParentID=" & Sheet_EsalHajezTreeID_ma & " OR TreeParentID=" & Sheet_EsalHajezTreeID_ma2 & ")"
        Else
            TempFrmSearchTree_ma.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
        End If
        ' For users whose cashbox search is restricted, the base query is blanked and the filter
        ' is replaced outright, so the parent filter above does not apply to them.
        If TelvaBexModule.IsUserKhazenaSearchRestricted("AllowChangeEsalKhazena") Then
            TempFrmSearchTree_ma.SQLQuery = ""
            TempFrmSearchTree_ma.SQLConditional = TelvaBexModule.UserKhazenaSearchCondition("AllowChangeEsalKhazena", "a")
        End If
        TempFrmSearchTree_ma.ChildOnly = False
        TempFrmSearchTree_ma.SelectedTreeCostID = OBJ.ToDec(TreeCostID_ma.Text)
        ' When the program setting TreeType is 1, the dialog's grid is grouped by account type.
        If ProgDr("TreeType") = 1 Then
            CType(TempFrmSearchTree_ma.GridView1, DevExpress.XtraGrid.Views.Base.ColumnView).Columns.ColumnByName("colTreeType").GroupIndex = 0
        End If
        TempFrmSearchTree_ma.RememberStateKey = "FrmEsalHajez|Tree_ma"
        TempFrmSearchTree_ma.ShowDialog()
        ' A cancelled or empty selection ends here and leaves every field as it was.
        If TempFrmSearchTree_ma.TreeID <> Nothing Then
            TreeID_ma.Text = TempFrmSearchTree_ma.TreeID
            TreeName_ma.Text = TempFrmSearchTree_ma.TreeName

            ' In form type 21 the contact and limit come from the da account even though the ma
            ' side changed; in type 22 they come from the ma account. The mobile is the country
            ' code joined to the number without its leading zero, e.g. ContCode '+218' with
            ' MobileNo '0912345678' gives '+218912345678'. The limit comes from the non-deleted
            ' linked customer group with the highest CustomerGroupID.
            If FormType_Number = 21 Then
                Dim TreeQuery_da = "SELECT ContCode + CASE WHEN LEFT(MobileNo, 1) = '0' THEN SUBSTRING(MobileNo, 2, LEN(MobileNo) - 1) ELSE MobileNo END AS MobileNo FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_da.Text)
                Dim TreeMelsavelQuery_da = "SELECT CustomerMaxMelsavel FROM TblCustomerGroup WHERE CustomerGroupID=(SELECT TOP(1) CustomerGroupID FROM TblCustomerGroupTree WHERE TreeID=" & OBJ.ToDec(TreeID_da.Text) & " AND Del<>1 ORDER BY CustomerGroupID DESC ) "
                MobileNo.Text = OBJ.GetValue(TreeQuery_da, "MobileNo")
                CustomerMaxMelsavel.Text = OBJ.GetValue(TreeMelsavelQuery_da, "CustomerMaxMelsavel")
            ElseIf FormType_Number = 22 Then
                Dim TreeQuery_ma = "SELECT ContCode + CASE WHEN LEFT(MobileNo, 1) = '0' THEN SUBSTRING(MobileNo, 2, LEN(MobileNo) - 1) ELSE MobileNo END AS MobileNo FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_ma.Text)
                Dim TreeMelsavelQuery_ma = "SELECT CustomerMaxMelsavel FROM TblCustomerGroup WHERE CustomerGroupID=(SELECT TOP(1) CustomerGroupID FROM TblCustomerGroupTree WHERE TreeID=" & OBJ.ToDec(TreeID_ma.Text) & " AND Del<>1 ORDER BY CustomerGroupID DESC ) "
                MobileNo.Text = OBJ.GetValue(TreeQuery_ma, "MobileNo")
                CustomerMaxMelsavel.Text = OBJ.GetValue(TreeMelsavelQuery_ma, "CustomerMaxMelsavel")
            End If
            ' In form type 22 an empty da side defaults to the cashbox on the user's row, and an
            ' existing da choice is kept.
            If FormType_Number = 22 Then
                If IsNothing(UserDr) = False Then
                    If OBJ.ToDec(UserDr("KhazenaID")) <> 0 Then
                        If OBJ.ToDec(TreeID_da.Text) = 0 Then
                            TreeID_da.Text = UserDr("KhazenaID")
                            TreeName_da.Text = OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_da.Text), "TreeName")
                        End If
                    End If
                End If
            End If
            ' SetTreeMelsavel receives the ma account here, whichever side supplied the contact
            ' fields.
            SetTreeMelsavel(OBJ.ToDec(TreeID_ma.Text))
        End If
    End Sub

    Private Sub TreeName_ma_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeName_ma.KeyDown
        ' And binds tighter than Or, so this reads (Enter with an empty name) or Up or Down. Enter
        ' on a filled name does not reopen the dialog.
        If e.KeyCode = Keys.Enter And TreeName_ma.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_ma_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso TreeName_ma.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            TreeName_ma.Text = ""
            TreeID_ma.Text = ""
            ' Form type 22 also clears the second mobile and the note; type 21 leaves them.
            If FormType_Number = 21 Then
                MobileNo.Text = ""
                CustomerMaxMelsavel.Text = ""
            ElseIf FormType_Number = 22 Then
                MobileNo.Text = ""
                TreeMobile1.Text = ""
                TreeNote.Text = ""
                CustomerMaxMelsavel.Text = ""
            End If
        End If
        ' Enter still moves focus even after the dialog opened above. It goes to the cost center
        ' when that is enabled, otherwise to Save in form type 21; in type 22 focus stays here.
        If e.KeyCode = Keys.Enter Then
            If TreeCostName_ma.Enabled Then
                TreeCostName_ma.Select()
            Else
                If FormType_Number = 21 Then
                    BtnSave.Select()
                ElseIf FormType_Number = 22 Then
                End If
            End If
        End If
    End Sub

    Private Sub TreeName_ma_Click(sender As Object, e As EventArgs) Handles TreeName_ma.Click
        ' Returns early when ConsumeDeleteButtonClick reports the mark set by the delete-button
        ' path in TreeName_ma_ButtonClick, so that press does not also open the dialog.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If TreeName_ma.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            TreeName_ma_ButtonClick(Nothing, Nothing)
        End If
    End Sub

#End Region

#Region "Party_da"

    ' في عميل مرتبط بحساب شجرة، استلام من الخزينة يقبل الطرفين Id واسم الشجرة:
    ' شجرة موجودة تُستعمل مباشرة، وأستاذ مرتبط بغير ذلك يُؤجَّل. إن لم يكن
    ' الأستاذ المساعد مفعّلاً لا يُؤجَّل أبداً: نبقى على تجربة الشجرة الخالصة.

    ''' <summary>يُحوَّل من مُنتقي الأستاذ المساعد إلى الطرف المؤجَّل.</summary>
    Private Sub AcceptPendingParty(picker As FrmSearchTree)
        ' Nothing changes unless the picker returned both a party and its control account. A
        ' cancel therefore keeps the previous da value and any earlier pending party.
        If picker Is Nothing OrElse picker.SelectedPartyID <= 0 OrElse
           picker.SelectedControlTreeID <= 0 Then Exit Sub
        ' The da ID is emptied because there is no posting account yet. Meanwhile RuleTreeIdDa
        ' falls back to the pending control account.
        TreeID_da.Text = ""
        TreeName_da.Text = VelratoPartyLinkService.PendingDisplayName(
            OBJ.SQLconn.ConnectionString, picker.SelectedControlTreeID, picker.SelectedPartyName)
        MobileNo.Text = ""
        TreeMobile1.Text = ""
        TreeNote.Text = ""
        CustomerMaxMelsavel.Text = ""
        ' Name keeps the trimmed display text so later checks can tell whether the user has since
        ' typed over or cleared the field.
        _pendingPartyDa = New PendingPartySide With {.PartyID = picker.SelectedPartyID,
                                                    .ControlTreeID = picker.SelectedControlTreeID,
                                                    .Name = TreeName_da.Text.Trim()}
        WelvezoAlsefa.SelectedIndex = If(TreeName_da.Text.Contains("شركة"), 1, 0) ' تصنيف الطرف الملزم
    End Sub

    ''' <summary>
    ''' Supplies the account rules should use for the da side: the chosen account, else the pending
    ''' party's control account, else 0. Example: TreeID_da empty with a party pending under control
    ''' account 150 gives 150.
    ''' </summary>
    Private Function RuleTreeIdDa() As Long
        If OBJ.ToDec(TreeID_da.Text) <> 0 Then Return OBJ.ToDec(TreeID_da.Text)
        If _pendingPartyDa IsNot Nothing Then Return _pendingPartyDa.ControlTreeID
        Return 0
    End Function

    ''' <summary>
    ''' Returns False only when the sub-ledger service is off while a party is still pending. If
    ''' PeekPostingAccount reports an account above 0, the form switches to that account. Otherwise
    ''' the party stays pending for ResolvePendingParties.
    ''' </summary>
    Private Function ValidatePendingParties() As Boolean
        If _pendingPartyDa Is Nothing Then Return True
        ' A typed real ID or an edited name means the user overrode the pending party, so it is
        ' discarded rather than resolved. E.g. a stored Name 'X' with the field now blank drops
        ' it.
        If OBJ.ToDec(TreeID_da.Text) <> 0 OrElse TreeName_da.Text.Trim() <> _pendingPartyDa.Name Then
            _pendingPartyDa = Nothing
            Return True
        End If
        ' The party may have been picked while the service was active. If it is off now, the check
        ' fails with a message asking for an account from the list.
        If Not VelratoPartyLinkService.Active() Then
            DevExpress.XtraEditors.XtraMessageBox.Show("الأستاذ المساعد غير مفعّل الآن؛ اختر حسابًا من القائمة.", _
                            "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        Dim accountID = VelratoPartyLinkService.PeekPostingAccount(OBJ.SQLconn.ConnectionString,
                                                                _pendingPartyDa.PartyID, _pendingPartyDa.ControlTreeID)
        If accountID > 0 Then
            _pendingPartyDa = Nothing
            TreeID_da.Text = accountID.ToString(System.Globalization.CultureInfo.InvariantCulture)
            TreeName_da.Text = OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & accountID, "TreeName")
        End If
        Return True
    End Function

    ''' <summary>
    ''' Turns the pending party into a posting account through ResolvePostingAccount, passing an
    ''' empty string and the current user number. It then writes the account's ID and name into the
    ''' da fields.
    ''' </summary>
    Private Function ResolvePendingParties() As Boolean
        If _pendingPartyDa Is Nothing Then Return True
        Dim sideDa = _pendingPartyDa
        ' Cleared first so every early return and the success path leave nothing pending; only the
        ' failure branch puts it back.
        _pendingPartyDa = Nothing
        ' Same override test as in ValidatePendingParties: a typed ID or an edited name wins, and
        ' the party is dropped without resolving.
        If OBJ.ToDec(TreeID_da.Text) <> 0 OrElse TreeName_da.Text.Trim <> sideDa.Name Then
            Return True
        End If
        Try
            Dim postingAccountID = VelratoPartyLinkService.ResolvePostingAccount(OBJ.SQLconn.ConnectionString,
                                                                            sideDa.PartyID, sideDa.ControlTreeID, "",
                                                                            VelratoPartyLinkService.CurrentUserNumber())
            TreeID_da.Text = postingAccountID.ToString(System.Globalization.CultureInfo.InvariantCulture)
            TreeName_da.Text = OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & postingAccountID, "TreeName")
        Catch ex As Exception
            ' Restoring the party lets a later attempt resolve it again, and the False result
            ' tells the caller to stop.
            _pendingPartyDa = sideDa
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmEsalHajez.ResolvePendingParties",
                                                        Me, ex.Message, MessageBoxIcon.Exclamation, "")
            Return False
        End Try
        Return True
    End Function

    Private Sub TreeName_da_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeName_da.ButtonClick
        ' Same parent-or-leaf filter as the ma picker, but this side has no restricted-cashbox
        ' override.
        If Sheet_EsalHajezTreeID_da <> 0 Then
            TempFrmSearchTree_da.SQLConditional = "WHERE (TreeParentID=" & Sheet_EsalHajezTreeID_da & " OR TreeParentID=" & Sheet_EsalHajezTreeID_da2 & ")"
        Else
            TempFrmSearchTree_da.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
        End If
        ' استلام من الخزينة: شجرة أو طرف — نبحر الشجرة مع الأطراف المرتبطة.
        TempFrmSearchTree_da.SubLedgerRole = VelratoSubLedgerPickRole.Party
        TempFrmSearchTree_da.SubLedgerTypeHint = "Customer"
        TempFrmSearchTree_da.AllowParties = VelratoPartyLinkService.Active()
        TempFrmSearchTree_da.ChildOnly = False
        TempFrmSearchTree_da.SelectedTreeCostID = OBJ.ToDec(TreeCostID_ma.Text)
        If ProgDr("TreeType") = 1 Then
            CType(TempFrmSearchTree_da.GridView1, DevExpress.XtraGrid.Views.Base.ColumnView).Columns.ColumnByName("colTreeType").GroupIndex = 0
        End If
        TempFrmSearchTree_da.RememberStateKey = "FrmEsalHajez|Tree_da"
        TempFrmSearchTree_da.ShowDialog()
        ' No account was chosen. AcceptPendingParty either records a selected party or, after a
        ' cancel, does nothing.
        If TempFrmSearchTree_da.TreeID = Nothing Then
            AcceptPendingParty(TempFrmSearchTree_da)
            Exit Sub
        End If
        ' Choosing a real account discards any earlier pending party.
        _pendingPartyDa = Nothing
        TreeID_da.Text = TempFrmSearchTree_da.TreeID
        TreeName_da.Text = TempFrmSearchTree_da.TreeName

        ' As in the ma picker, type 21 reads contact data from the da account and type 22 from the
        ' ma account. TreeMobile1 turns the international prefix into a local leading zero, e.g.
        ' '+218912345678' becomes '0912345678'.
        If FormType_Number = 21 Then
            Dim TreeQuery_da = "SELECT ContCode + CASE WHEN LEFT(MobileNo, 1) = '0' THEN SUBSTRING(MobileNo, 2, LEN(MobileNo) - 1) ELSE MobileNo END AS MobileNo FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_da.Text)
            Dim TreeMelsavelQuery_da = "SELECT CustomerMaxMelsavel FROM TblCustomerGroup WHERE CustomerGroupID=(SELECT TOP(1) CustomerGroupID FROM TblCustomerGroupTree WHERE TreeID=" & OBJ.ToDec(TreeID_da.Text) & " AND Del<>1 ORDER BY CustomerGroupID DESC ) "
            MobileNo.Text = OBJ.GetValue(TreeQuery_da, "MobileNo")
            TreeMobile1.Text = MobileNo.Text.Replace("+218", "0")
            TreeNote.Text = OBJ.GetValue("SELECT TreeNote FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_da.Text), "TreeNote")
            CustomerMaxMelsavel.Text = OBJ.GetValue(TreeMelsavelQuery_da, "CustomerMaxMelsavel")
        ElseIf FormType_Number = 22 Then
            Dim TreeQuery_ma = "SELECT ContCode + CASE WHEN LEFT(MobileNo, 1) = '0' THEN SUBSTRING(MobileNo, 2, LEN(MobileNo) - 1) ELSE MobileNo END AS MobileNo FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_ma.Text)
            Dim TreeMelsavelQuery_ma = "SELECT CustomerMaxMelsavel FROM TblCustomerGroup WHERE CustomerGroupID=(SELECT TOP(1) CustomerGroupID FROM TblCustomerGroupTree WHERE TreeID=" & OBJ.ToDec(TreeID_ma.Text) & " AND Del<>1 ORDER BY CustomerGroupID DESC ) "
            MobileNo.Text = OBJ.GetValue(TreeQuery_ma, "MobileNo")
            TreeMobile1.Text = MobileNo.Text.Replace("+218", "0")
            TreeNote.Text = OBJ.GetValue("SELECT TreeNote FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_ma.Text), "TreeNote")
            CustomerMaxMelsavel.Text = OBJ.GetValue(TreeMelsavelQuery_ma, "CustomerMaxMelsavel")
        End If
        ' Mirror of the ma picker: in form type 21 an empty ma side defaults to the user's
        ' cashbox.
        If FormType_Number = 21 Then
            If IsNothing(UserDr) = False Then
                If OBJ.ToDec(UserDr("KhazenaID")) <> 0 Then
                    If OBJ.ToDec(TreeID_ma.Text) = 0 Then
                        TreeID_ma.Text = UserDr("KhazenaID")
                        TreeName_ma.Text = OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_ma.Text), "TreeName")
                    End If
                End If
            End If
        End If
        ' Unlike the ma picker, SetTreeMelsavel gets the da account here.
        SetTreeMelsavel(OBJ.ToDec(TreeID_da.Text))
        ' A name containing the Arabic word for company selects index 1, and any other name
        ' selects index 0. AcceptPendingParty applies the same rule to parties.
        If TreeName_da.Text.Contains("شركة") Then
            WelvezoAlsefa.SelectedIndex = 1
        Else
            WelvezoAlsefa.SelectedIndex = 0
        End If
    End Sub

    Private Sub TreeName_da_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeName_da.KeyDown
        ' Same precedence as the ma KeyDown: (Enter with an empty name) or Up or Down. This side
        ' has no Enter focus move.
        If e.KeyCode = Keys.Enter And TreeName_da.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_da_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso TreeName_da.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            TreeName_da.Text = ""
            TreeID_da.Text = ""
            ' Type 21 clears the second mobile and the note as well, the reverse of the ma side,
            ' following which side's account supplies contact data in each type.
            If FormType_Number = 21 Then
                MobileNo.Text = ""
                TreeMobile1.Text = ""
                TreeNote.Text = ""
                CustomerMaxMelsavel.Text = ""
            ElseIf FormType_Number = 22 Then
                MobileNo.Text = ""
                CustomerMaxMelsavel.Text = ""
            End If
        End If
    End Sub

    Private Sub TreeName_da_Click(sender As Object, e As EventArgs) Handles TreeName_da.Click
        ' There is no ConsumeDeleteButtonClick check here, since this editor's ButtonClick has no
        ' delete-button branch.
        If TreeName_da.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            TreeName_da_ButtonClick(Nothing, Nothing)
        End If
    End Sub
#End Region

#Region "Project"

    Private Sub ProjectName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ProjectName.ButtonClick
        ' Same delete-button routing as the ma picker. The Delete path clears the project only
        ' when the editor is editable and enabled.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ProjectName_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        If ProjectName.ReadOnly = False AndAlso ProjectName.Enabled Then
            ' PickProjectAndItem fills ProjectID, ProjectName and ProjectItemID, and it is also
            ' handed the cost-center ID and name controls.
            SilaDimensionUi.PickProjectAndItem(ProjectID, ProjectName, ProjectItemID, New Control() {TreeCostID_ma, TreeCostName_ma})
        End If
    End Sub

    Private Sub ProjectName_KeyDown(sender As Object, e As KeyEventArgs) Handles ProjectName.KeyDown
        ' Only the arrow keys open the picker here; Enter does nothing on this field.
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ProjectName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso ProjectName.ReadOnly = False AndAlso ProjectName.Enabled Then
            SilaDimensionUi.ClearProject(ProjectID, ProjectName, ProjectItemID)
        End If
    End Sub

    Private Sub ProjectName_Click(sender As Object, e As EventArgs) Handles ProjectName.Click
        ' Unlike the other Click handlers, any click opens the picker, because the read-only and
        ' enabled check sits in ProjectName_ButtonClick.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        ProjectName_ButtonClick(Nothing, Nothing)
    End Sub
#End Region

#Region "TreeCost"
    Private Sub TreeCostName_ma_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeCostName_ma.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostName_ma_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        If TreeCostName_ma.ReadOnly = False Then
            Dim TreeCostName_maText = TreeCostName_ma.Text.Trim
            Dim TreeCostFrm As FrmTreeCost = New FrmTreeCost()
            TreeCostFrm.FormBorderStyle = FormBorderStyle.FixedToolWindow
            ' The Using block disposes the cost-center form even on the early Exit Sub when
            ' nothing was returned.
            Using TreeCostFrm
                TreeCostFrm.ShowDialog()
                ' ReturnedNo equal to Nothing means the dialog closed without a choice, so the
                ' current cost center is kept.
                If TreeCostFrm.ReturnedNo = Nothing Then
                    Exit Sub
                End If
                TreeCostID_ma.Text = TreeCostFrm.ReturnedNo
                TreeCostName_ma.Text = TreeCostFrm.ReturnedName
            End Using
            TreeCostName_maText = TreeCostName_ma.Text.Trim
        End If
    End Sub
    Private Sub TreeCostName_ma_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeCostName_ma.KeyDown
        ' Precedence reads (Enter and an empty name and setting EnterTreeCost = 1) or Up or Down.
        ' With that setting off, Enter on an empty field skips the picker and only moves focus.
        If e.KeyCode = Keys.Enter And TreeCostName_ma.Text.Trim = "" And ProgDr("EnterTreeCost") = 1 Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeCostName_ma_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso TreeCostName_ma.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            TreeCostName_ma.Text = ""
            TreeCostID_ma.Text = ""
        End If
        ' Enter continues to Save in form type 21 or to EsalAlQema in type 22, whether or not the
        ' picker opened.
        If e.KeyCode = Keys.Enter Then
            If FormType_Number = 21 Then
                BtnSave.Select()
            ElseIf FormType_Number = 22 Then
                EsalAlQema.Select()
            End If
        End If
    End Sub

    Private Sub TreeCostName_Click(sender As Object, e As EventArgs) Handles TreeCostName_ma.Click
        ' Same delete-button pairing as TreeName_ma_Click, so the delete press does not also open
        ' the cost-center dialog.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If TreeCostName_ma.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            TreeCostName_ma_ButtonClick(Nothing, Nothing)
        End If
    End Sub
#End Region

End Class
