' Handles picking the invoice's main account, second account and project from lookup fields. A
' button click on the main or second account field opens a shared tree picker. Before it does, the
' handler fills in a default root account when none is set, builds the picker's filter from the
' form type and tree mode, and keeps the root it chose in the sheet field for later clicks. For a
' saved invoice, each account choice is written to the user history. Key presses and plain clicks
' on the account fields call the button handlers. The delete button first marks the click and then
' sends a synthetic Delete key, which clears the linked fields, so the next Click handler consumes
' the mark instead of reopening the picker.
Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm


    Private Sub TreeName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeName.ButtonClick
        ' The delete button only clears the fields through the Delete branch of TreeName_KeyDown
        ' and never opens the picker. Marking the click here lets TreeName_Click exit when
        ' ConsumeDeleteButtonClick returns True.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        'btn Clicked Event
        Try
            ' This guard also covers calls from TreeName_KeyDown and TreeName_Click, which pass
            ' Nothing for both arguments.
            If TreeName.ReadOnly Then Exit Sub

            ' In hotel mode, and only for users with room-management access, a room must be chosen
            ' before the account. The handler opens the room picker and drops this account
            ' selection.
            If Sheet_Fatora_Hotel = 1 Then
                If GlobalVariables.FormAccess("إدارة الغرف") = True Then
                    If OBJ.ToDec(RoomID.Text) = 0 Then
                        DevExpress.XtraEditors.XtraMessageBox.Show("يجب إختيـار الغرفة أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        RoomName_ButtonClick(Nothing, Nothing)
                        Exit Sub
                    End If
                End If
            End If

            Dim TreeNameOld As String
            Dim TreeNameNew As String
            TreeNameOld = TreeName.Text.Trim()
            ' Form types 1, 3, 5, 15 and 17 are treated as sales and get the Customer hint. Types
            ' 2, 4, 6, 13, 14, 16 and 18 are purchases and get the Supplier hint. Any other type
            ' leaves the picker's previous hint in place.
            TempFrmSearchTree.SubLedgerRole = VelratoSubLedgerPickRole.Party
            If FormType_Number = 1 Or FormType_Number = 3 Or FormType_Number = 5 Or FormType_Number = 17 Or FormType_Number = 15 Then
                TempFrmSearchTree.SubLedgerTypeHint = "Customer"
            ElseIf FormType_Number = 2 Or FormType_Number = 4 Or FormType_Number = 6 Or FormType_Number = 13 Or FormType_Number = 18 Or FormType_Number = 14 Or FormType_Number = 16 Then
                TempFrmSearchTree.SubLedgerTypeHint = "Supplier"
            End If

            ' This block only ever fills Sheet_TreeID_FatoraTree, and the value persists on the
            ' sheet. For example, on form type 4 with FatoraTree = 0, it takes
            ' Sheet_TreeID_Supplier. If only FatoraTree2 is 0, nothing changes.
            If Sheet_TreeID_FatoraTree = 0 Or Sheet_TreeID_FatoraTree2 = 0 Then
                Dim IsSales As Boolean
                Dim IsBuys As Boolean
                IsSales = FormType_Number = 1 Or FormType_Number = 3 Or FormType_Number = 5 Or FormType_Number = 17 Or FormType_Number = 15
                IsBuys = FormType_Number = 2 Or FormType_Number = 4 Or FormType_Number = 6 Or FormType_Number = 13 Or FormType_Number = 18 Or FormType_Number = 14 Or FormType_Number = 16
                If IsSales = True Then
                    If Sheet_TreeID_FatoraTree = 0 Then
                        Sheet_TreeID_FatoraTree = Sheet_TreeID_Customer
                    End If
                ElseIf IsBuys = True Then
                    If Sheet_TreeID_FatoraTree = 0 Then
                        Sheet_TreeID_FatoraTree = Sheet_TreeID_Supplier
                    End If
                End If
            End If
            ' Tree mode 1 filters on the direct parent, and other modes filter on TreeID_3. With
            ' roots 12 and 0, the mode 1 filter is "WHERE ( TreeParentID=12 OR TreeParentID=0)".
            If ProgDr("TreeType") = 1 Then
                TempFrmSearchTree.SQLConditional = "WHERE ( TreeParentID=" & Sheet_TreeID_FatoraTree & " OR TreeParentID=" & Sheet_TreeID_FatoraTree2 & ")"
                TempFrmSearchTree.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text)
            Else
                TempFrmSearchTree.SQLConditional = "WHERE (TreeID_3=" & Sheet_TreeID_FatoraTree & " OR TreeID_3=" & Sheet_TreeID_FatoraTree2 & " )"
                TempFrmSearchTree.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text)
            End If
            TempFrmSearchTree.ChildOnly = False
            TempFrmSearchTree.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text)
            ' For customer or supplier picks, explicitly set invoice roots take priority over the
            ' two card roots.
            Select Case TempFrmSearchTree.SubLedgerTypeHint
                Case "Customer", "Supplier"
                    If _explicitInvoiceAccountRoots IsNot Nothing AndAlso _explicitInvoiceAccountRoots.Length > 0 Then
                        TempFrmSearchTree.UseRestrictedDocumentRoots(_explicitInvoiceAccountRoots)
                    Else
                        TempFrmSearchTree.UseDocumentCardRoots(Sheet_TreeID_FatoraTree, Sheet_TreeID_FatoraTree2)
                    End If
            End Select
            ' Parties are offered only when the party link service is active and a Customer or
            ' Supplier hint is set.
            TempFrmSearchTree.AllowParties = VelratoPartyLinkService.Active() AndAlso TempFrmSearchTree.SubLedgerTypeHint <> ""
            ' The picker's remembered state is kept per form type, for example "FrmFatora|3|Tree".
            TempFrmSearchTree.RememberStateKey = "FrmFatora|" & FormType_Number & "|Tree"
            TempFrmSearchTree.ShowDialog()
            ' When the picker returns a party with no account, the posting account is resolved
            ' from the party and its control account. The name lookup expects a TblTree row for
            ' that ID; without one, the Catch reports the error and ends the handler with nothing filled.
            If TempFrmSearchTree.TreeID = 0 AndAlso TempFrmSearchTree.SelectedPartyID > 0 AndAlso TempFrmSearchTree.SelectedControlTreeID > 0 Then
                Dim PostingTreeID As Long = VelratoPartyLinkService.ResolvePostingAccount(OBJ.SQLconn.ConnectionString, TempFrmSearchTree.SelectedPartyID, TempFrmSearchTree.SelectedControlTreeID, TempFrmSearchTree.SubLedgerTypeHint, VelratoPartyLinkService.CurrentUserNumber())
                TempFrmSearchTree.TreeID = PostingTreeID
                TempFrmSearchTree.TreeName = VelratoPartyLinkService.AccountDisplayName(OBJ.SQLconn.ConnectionString, PostingTreeID, Convert.ToString(OBJ.GetDataTable("SELECT CONVERT(nvarchar(100),TreeNum)+N' - '+TreeName AS Name FROM TblTree WHERE TreeID=" & PostingTreeID).Rows(0).Item(0)))
            End If
            ' A TreeID of 0 after the dialog means nothing was chosen, so the form fields and
            ' history stay untouched.
            If TempFrmSearchTree.TreeID = 0 Then Exit Sub
            TreeID.Text = TempFrmSearchTree.TreeID
            TreeName.Text = TempFrmSearchTree.TreeName
            ApplyFatoraTreeInfo(False, True, True, True)

            ' Focus moves to the store field when no store is set yet. Otherwise the barcode is
            ' cleared and focused, ready for item entry.
            If OBJ.ToDec(StoreID.Text) = 0 Then
                StoreName.Select()
            Else
                ItemBarcode.Text = ""
                ItemBarcode.Select()
            End If

            ' In restaurant mode, an empty note takes the text between the first and second
            ' hyphens of the account name, plus the mobile number. For example, "105 - Ali" gives
            ' " Ali" followed by two spaces and the mobile, with "+218" replaced by "0".
            If FatoraNote.Text.Trim = "" Then
                If Sheet_Fatora_Resturant = 1 Then
                    If TreeName.Text.Contains("-") = True Then
                        FatoraNote.Text = TreeName.Text.Trim.Split("-")(1)
                        FatoraNote.Text += "  " & MobileNo.Text.Trim.Replace("+218", "0")
                    End If
                End If
            End If

            ' History is written only for an invoice that already has an ID. It is written even
            ' when the same account is picked again, because old and new names are not compared.
            TreeNameNew = TreeName.Text.Trim()
            If OBJ.ToDec(FatoraID.Text) <> 0 Then
                Dim Str1 As String
                Str1 = "تعديل اسم الحساب في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ] "
                Str1 += " من: [ " & TreeNameOld & " ] إلى: [ " & TreeNameNew & " ]  عند الساعة: " & Now & " "
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تعديل اسم حساب", Str1)
            End If

            If Sheet_Fatora_DeviceFix = 1 Then 'بيانات العميل في الصيانة الأجهزة
                ' Split("-")(1) needs a "-" in the name. Without one the whole name is used.
                DeviceCustomerName.Text = If(TreeName.Text.Contains("-"), TreeName.Text.Trim.Split("-")(1), TreeName.Text.Trim)
                DeviceCustomerMobile.Text = MobileNo.Text.Trim.Replace("+218", "0")
            End If

            If OBJ.ToDec(ShippingComID.Text) <> 0 Then 'بيانات الشحن
                ' Split with a count of 2 keeps everything after the first hyphen. "7-Ali-Omar"
                ' gives "Ali-Omar" here, while the device field above would get "Ali". The mobile
                ' is copied only when IsNumeric accepts it.
                ShippingCustomerName.Text = If(TreeName.Text.Contains("-"), TreeName.Text.Trim.Split(New Char() {"-"c}, 2)(1), TreeName.Text.Trim)
                If IsNumeric(MobileNo.Text.Trim) = False Then
                    ShippingCustomerMobile.Text = ""
                Else
                    ShippingCustomerMobile.Text = MobileNo.Text.Trim.Replace("+218", "0")
                End If
                ' The address is filled from the account only when it is empty, so an address the
                ' user typed is kept.
                If ShippingAdress.Text.Trim = "" Then
                    ApplyFatoraTreeInfo(False, False, False, True)
                End If
                XtraTabPageShipping.PageVisible = True
            End If

        Catch ex As Exception
            ' Any failure in the selection flow, including a missing TblTree row for a resolved
            ' posting account, is shown to the user. Fields set before the failure stay as they
            ' are.
            DevExpress.XtraEditors.XtraMessageBox.Show(ex.Message, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub TreeName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeName.KeyDown
        ' Enter on an empty field, Up or Down opens the picker. Backspace or Delete clears the
        ' account, balance, mobile and credit-limit fields, but only when the editor is not in
        ' Standard (free typing) style.
        If (e.KeyCode = Keys.Enter And TreeName.Text.Trim() = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then 'Back Space
            If TreeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                TreeName.Text = ""
                TreeID.Text = ""
                TreeMelsavel.Text = ""
                MobileNo.Text = ""
                CustomerMaxMelsavel.Text = ""
            End If
        End If

    End Sub

    Private Sub TreeName_Click(sender As Object, e As EventArgs) Handles TreeName.Click
        ' A click produced by the delete button is consumed here, so the picker stays closed after
        ' clearing.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If TreeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            TreeName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The balance box is coloured by sign: positive is LightCoral and negative is MediumSeaGreen.
    ''' Zero is painted with gridColor. TryCast means a sender that is not a TextEdit gives Nothing.
    ''' </summary>
    Private Sub TreeMelsavel_TextChanged(sender As Object, e As EventArgs) Handles TreeMelsavel.TextChanged
        Dim MyTxb As DevExpress.XtraEditors.TextEdit
        Dim gridColor As System.Drawing.Color
        MyTxb = TryCast(sender, DevExpress.XtraEditors.TextEdit)

        If OBJ.ToDec(MyTxb.Text) > 0 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(MyTxb, Color.LightCoral)
        ElseIf OBJ.ToDec(MyTxb.Text) < 0 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(MyTxb, Color.MediumSeaGreen)
        Else
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(MyTxb, gridColor)
        End If
        If OBJ.ToDec(MyTxb.Text) = 0 Then
            gridColor = MyTxb.BackColor
        End If

    End Sub

    Private Sub TreeID_TextChanged(sender As Object, e As EventArgs) Handles TreeID.TextChanged
        ' Index 2 of FatoraType is never changed here. Otherwise an empty or zero account selects
        ' index 0 and any account selects index 1, so clearing the account with Delete switches to
        ' index 0.
        If FatoraType.SelectedIndex <> 2 Then
            If OBJ.ToDec(TreeID.Text) = 0 Then
                FatoraType.SelectedIndex = 0
            Else
                FatoraType.SelectedIndex = 1
            End If
        End If

    End Sub

    ''' <summary>
    ''' This handler follows the same flow as the main account one, but with a single root,
    ''' Sheet_TreeID_FatoraTreeMasrof. It sets no sub-ledger hint, does no party resolution and
    ''' fills no follow-on fields.
    ''' </summary>
    Private Sub TreeName_Ma_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeName_2.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_Ma_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        ' Any exception here ends the handler with no message shown.
        Try
            If TreeName_2.ReadOnly Then Exit Sub

            Dim TreeNameOld As String
            Dim TreeNameNew As String
            TreeNameOld = TreeName_2.Text.Trim()
            ' The chosen default root is stored on the sheet, so later clicks reuse it without
            ' recalculating.
            If Sheet_TreeID_FatoraTreeMasrof = 0 Then
                Dim IsSales As Boolean
                Dim IsBuys As Boolean
                IsSales = FormType_Number = 1 Or FormType_Number = 3 Or FormType_Number = 5 Or FormType_Number = 17 Or FormType_Number = 15
                IsBuys = FormType_Number = 2 Or FormType_Number = 4 Or FormType_Number = 6 Or FormType_Number = 13 Or FormType_Number = 18 Or FormType_Number = 14 Or FormType_Number = 16
                If IsSales = True Then
                    If Sheet_TreeID_FatoraTreeMasrof = 0 Then
                        Sheet_TreeID_FatoraTreeMasrof = Sheet_TreeID_Customer
                    End If
                ElseIf IsBuys = True Then
                    If Sheet_TreeID_FatoraTreeMasrof = 0 Then
                        Sheet_TreeID_FatoraTreeMasrof = Sheet_TreeID_Supplier
                    End If
                End If
            End If
            If ProgDr("TreeType") = 1 Then
                TempFrmSearchTree_2.SQLConditional = "WHERE ( TreeParentID=" & Sheet_TreeID_FatoraTreeMasrof & " )"
                TempFrmSearchTree_2.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text)
            Else
                TempFrmSearchTree_2.SQLConditional = "WHERE (TreeID_3=" & Sheet_TreeID_FatoraTreeMasrof & " )"
                TempFrmSearchTree_2.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text)
            End If
            ' Restricted roots apply only when the second root is the customer or supplier root.
            ' An explicit second root takes priority over the card root.
            If Sheet_TreeID_FatoraTreeMasrof > 0 Then
                If Sheet_TreeID_FatoraTreeMasrof = Sheet_TreeID_Customer OrElse Sheet_TreeID_FatoraTreeMasrof = Sheet_TreeID_Supplier Then
                    If _explicitSecondAccountRoot > 0 Then
                        TempFrmSearchTree_2.UseRestrictedDocumentRoots(_explicitSecondAccountRoot)
                    Else
                        TempFrmSearchTree_2.UseDocumentCardRoots(Sheet_TreeID_FatoraTreeMasrof)
                    End If
                End If
            End If
            TempFrmSearchTree_2.ChildOnly = False
            TempFrmSearchTree_2.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text)
            ' The state key differs from the main picker's, for example "FrmFatora|2|Tree_2", so
            ' each picker remembers its own position.
            TempFrmSearchTree_2.RememberStateKey = "FrmFatora|" & CStr(FormType_Number) & "|Tree_2"
            TempFrmSearchTree_2.ShowDialog()
            If TempFrmSearchTree_2.TreeID = 0 Then Exit Sub
            TreeID_2.Text = TempFrmSearchTree_2.TreeID
            TreeName_2.Text = TempFrmSearchTree_2.TreeName

            TreeNameNew = TreeName_2.Text.Trim()
            ' The history entry uses its own action text, so second-account changes can be told
            ' apart from main-account changes.
            If OBJ.ToDec(FatoraID.Text) <> 0 Then
                Dim Str1 As String
                Str1 = "تعديل اسم الحساب الثاني في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ] "
                Str1 += " من: [ " & TreeNameOld & " ] إلى: [ " & TreeNameNew & " ]  عند الساعة: " & Now & " "
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تعديل اسم حساب ثاني", Str1)
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub TreeName_Ma_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeName_2.KeyDown
        ' This matches TreeName_KeyDown, except that only the second account's name and ID are
        ' cleared.
        If (e.KeyCode = Keys.Enter And TreeName_2.Text.Trim() = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_Ma_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then 'Back Space
            If TreeName_2.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                TreeName_2.Text = ""
                TreeID_2.Text = ""
            End If
        End If

    End Sub

    Private Sub TreeName_Ma_Click(sender As Object, e As EventArgs) Handles TreeName_2.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If TreeName_2.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            TreeName_Ma_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub ProjectName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ProjectName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ProjectName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        ' When the cost centre is editable, its controls are passed to the picker along with the
        ' project fields. Otherwise only the project and project item are passed. The form is
        ' marked dirty whenever the picker is opened, even if nothing is chosen.
        If ProjectName.ReadOnly = False AndAlso ProjectName.Enabled = True Then
            If TreeCostName.ReadOnly OrElse TreeCostName.Enabled = False Then
                SilaDimensionUi.PickProjectAndItem(ProjectID, ProjectName, ProjectItemID)
            Else
                SilaDimensionUi.PickProjectAndItem(ProjectID, ProjectName, ProjectItemID, TreeCostID, TreeCostName)
            End If
            Me.is_Dirty = True
        End If
    End Sub

End Class
