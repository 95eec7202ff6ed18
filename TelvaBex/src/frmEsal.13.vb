' Runs the receipt form's Next navigation, the local-currency arithmetic for its amount and
' discount fields, and the debit (ma) and credit (da) account pickers of the party sub-ledger.
' Each picked control account, with an optional party, goes through
' ApplyReceiptFinancialSelection. It stores a PendingPartySide in _selectedReceiptParty* and,
' while no posting account is resolved, in _pendingParty*. It then fills the tree edits and calls
' SyncReceiptPartyUi to show or hide the party row. RestoreReceiptPartySelections rebuilds those
' fields from the saved posting accounts when the form is shown, and
' ValidateReceiptFinancialSelection rechecks them against book roots and permissions.
Partial Public Class FrmEsal
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BtnNext_Click(sender As Object, e As EventArgs) Handles BtnNext.Click
        ' If a fast save is still running, the click is deferred and replayed later through this
        ' same handler, so navigation never loads a record over a save in progress.
        If DeferWhileFastSaving(Sub() BtnNext_Click(sender, e)) Then Return
        Try

            ' The filter is built once and used by both queries. It limits records to the branch
            ' scope, then to the user's own receipts unless the permission allows seeing others.
            ' When the user has a cost center, both the debit and the credit cost centers must
            ' equal it.
            Dim where As String = VelratoBranchScope.DocumentCondition("BranchID")

            If IsNothing(UserDr) = False AndAlso Not SilaPermissionEvaluator.ShowsOtherUsersReceipts(FormType_Number) Then where += " AND SaveUser=" & User

            If IsNothing(UserDr) = False AndAlso TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("TreeCostID")) <> 0 Then where &= " AND a.TreeCostID_ma=" & TelvaBexModule.OBJ.ToDec(UserDr("TreeCostID")) & " AND a.TreeCostID_da=" & TelvaBexModule.OBJ.ToDec(UserDr("TreeCostID"))

            Dim nextEsalID As Integer = 0


            ' An empty or zero EsalID jumps to the lowest matching receipt. Otherwise the
            ' ascending order puts the nearest higher ID first, so 57 moves to the next visible ID
            ' above 57, skipping IDs filtered out.
            If TelvaBexModule.OBJ.ToDec(EsalID.Text) = 0 Then
                nextEsalID = TelvaBexModule.OBJ.ToDec(TelvaBexModule.OBJ.GetValue("SELECT TOP(1) EsalID FROM TblEsal a WHERE 1=1 AND DocumentType=" & DocumentType_Sheet & where & " ORDER BY EsalID", "EsalID"))
            Else
                Dim SQL As String = "SELECT EsalID FROM TblEsal a WHERE EsalID>" & TelvaBexModule.OBJ.ToDec(EsalID.Text) & " AND DocumentType=" & DocumentType_Sheet & where & " ORDER BY EsalID"
                nextEsalID = TelvaBexModule.OBJ.ToDec(TelvaBexModule.OBJ.GetValue(SQL, "EsalID"))

            End If
            ' Zero means no record was found, so the form stays on the current receipt.
            If nextEsalID = 0 Then Return


            BtnNext.Enabled = False
            EsalID.Text = nextEsalID
            ' Calling the EsalID key handler directly loads the chosen receipt. The button stays
            ' disabled while that runs, so repeated clicks cannot stack loads.
            EsalID_KeyDown(Nothing, Nothing, False)

            BtnNext.Enabled = True

        Catch ex As Exception
            ' The button is re-enabled here as well, since an exception during loading would
            ' otherwise leave it disabled.
            BtnNext.Enabled = True
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.",
                                            ex, "FrmEsal.BtnNext_Click", Me, ex.Message, "")
        End Try

    End Sub

    Private Sub EsalAlQema_Leave(sender As Object, e As EventArgs) Handles CurrEsalAlkhasm.Leave, CurrEsalAlQema.Leave
        Dim TXT As DevExpress.XtraEditors.TextEdit = TryCast(sender, DevExpress.XtraEditors.TextEdit)
        If IsNothing(TXT) = False Then
            ' When the field loses focus, its text is evaluated by CalcQema and rewritten with
            ' three decimals, so the stored text is always a plain number.
            TXT.Text = TelvaBexModule.OBJ.ToDec(TelvaBexModule.CalcQema(TXT.Text.Trim), "n3")
        End If
    End Sub

    Private Sub _Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles CurrEsalAlkhasm.Enter, CurrEsalAlQema.Enter
        Dim TXT As DevExpress.XtraEditors.TextEdit = TryCast(sender, DevExpress.XtraEditors.TextEdit)
        TXT.Select()
        TXT.SelectAll()
    End Sub


    Private Sub EsalAlQema_KeyPress(sender As Object, e As KeyPressEventArgs) Handles CurrEsalAlkhasm.KeyPress, CurrEsalAlQema.KeyPress

    End Sub

    Private Sub WelvezoHomola_KeyPress(sender As Object, e As KeyPressEventArgs) Handles WelvezoHomola.KeyPress
        ' AllowDicemal is given a precision argument of 3, matching the n3 format the amount
        ' fields use.
        TelvaBexModule.OBJ.AllowDicemal(TelvaBexModule.AccessPort, e, 3)
    End Sub

    Private Sub CurrEsalAlQema_TextChanged(sender As Object, e As EventArgs) Handles CurrEsalAlQema.TextChanged
        ' SkipSetCurrSarf lets callers set the currency amount without triggering the words text
        ' or the local-amount recalculation.
        If SkipSetCurrSarf = True Then Return
        If TelvaBexModule.OBJ.ToDec(CurrEsalAlQema.Text) = 0 Then
            AlqemaText.Text = ""
        Else
            ' The amount is written out in words, using the part of CurrName before the first "-"
            ' as the currency word and "جزء" for the fraction.
            AlqemaText.Text = TelvaBexModule.OBJ.NumericStrings(TelvaBexModule.OBJ.ToDec(CurrEsalAlQema.Text), CurrName.Text.Split("-"c)(0), "جزء")
        End If

        ' Local amount = currency amount × exchange rate, for example 100 × 3.75 = 375.000. It is
        ' skipped when the rate is zero. Writing only on a mismatch avoids re-raising EsalAlQema's
        ' change events for an unchanged value.
        If TelvaBexModule.OBJ.ToDec(CurrSarf.Text) <> 0 AndAlso TelvaBexModule.OBJ.ToDec(EsalAlQema.Text) <> TelvaBexModule.OBJ.ToDec(CurrEsalAlQema.Text) * TelvaBexModule.OBJ.ToDec(CurrSarf.Text) Then

            EsalAlQema.Text = TelvaBexModule.OBJ.ToDec(TelvaBexModule.OBJ.ToDec(CurrEsalAlQema.Text) * TelvaBexModule.OBJ.ToDec(CurrSarf.Text), "n3")


        End If


    End Sub

    Private Sub CurrEsalAlkhasm_TextChanged(sender As Object, e As EventArgs) Handles CurrEsalAlkhasm.TextChanged
        ' Unlike the amount, there is no zero-rate guard here, so a zero rate sets the local
        ' discount to 0.000.
        If TelvaBexModule.OBJ.ToDec(EsalAlkhasm.Text) <> TelvaBexModule.OBJ.ToDec(CurrEsalAlkhasm.Text) * TelvaBexModule.OBJ.ToDec(CurrSarf.Text) Then
            EsalAlkhasm.Text = TelvaBexModule.OBJ.ToDec(TelvaBexModule.OBJ.ToDec(CurrEsalAlkhasm.Text) * TelvaBexModule.OBJ.ToDec(CurrSarf.Text), "n3")
        End If
    End Sub

    Private Sub AcceptPendingParty(picker As FrmSearchTree, idEdit As Control, nameEdit As Control, melsavelEdit As Control, isDebitSide As Boolean)
        ' Nothing happens unless the picker returned a control account.
        If picker Is Nothing OrElse picker.SelectedControlTreeID <= 0 Then Return

        Dim side = If(isDebitSide, _selectedReceiptPartyMa, _selectedReceiptPartyDa)
        Dim partyID = picker.SelectedPartyID
        Dim partyName = picker.SelectedPartyName

        ' عند الاستعلام صراحةً عن بطاقة نأخذها كما اختارها، فإن تعذّر ذلك نرجع
        ' إلى البطاقة المتوقعة لدعم الاستعلام عن الحساب المالي.
        If partyID <= 0 AndAlso side IsNot Nothing AndAlso side.ControlTreeID = picker.SelectedControlTreeID Then
            partyID = side.PartyID
            partyName = side.PartyName
        End If

        ' If there is still no party after falling back to the side's previous selection, the
        ' control account is applied alone. The party picker then opens at once so a card can be
        ' chosen under it.
        ApplyReceiptFinancialSelection(isDebitSide, picker.SelectedControlTreeID, partyID, partyName)
        If partyID <= 0 Then ChooseReceiptParty(isDebitSide)
    End Sub

    Private Sub ConfigureReceiptAccountPicker(picker As FrmSearchTree, isDebitSide As Boolean)
        ' Every restriction is reset first, so settings left over from a previous use of the same
        ' picker cannot leak into this side.
        picker.PrepareForDialog(Nothing)

        picker.SubLedgerRole = VelratoSubLedgerPickRole.General
        picker.SubLedgerTypeHint = ""
        picker.AllowParties = False
        picker.FinancialAccountsOnly = False
        picker.AllowedAccountRoots = Nothing
        picker.BookAccountRoots = Nothing
        picker.DefaultSearchConditional = ""

        ' Book-root limits are applied unless the user is under the cash-box search restriction
        ' and this is the restricted side: debit on form types 8 and 12, or credit on type 9. In
        ' that restricted case the picker keeps the reset defaults.
        If Not TelvaBexModule.IsUserKhazenaSearchRestricted("AllowChangeEsalKhazena") _
OrElse Not (isDebitSide AndAlso (FormType_Number = 8 OrElse FormType_Number = 12) _
OrElse Not isDebitSide AndAlso FormType_Number = 9) Then
            Dim roots = ReceiptBookRoots(isDebitSide)
            If Not VelratoPartyLinkService.Active() Then
                If roots.Length > 0 Then
                    ' Without party linking, the previous condition is kept as the default and the
                    ' search is narrowed to leaf accounts, meaning accounts that are no account's
                    ' parent.
                    picker.DefaultSearchConditional = picker.SQLConditional
                    picker.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
                End If
            Else
                ' With party linking, only financial (control) accounts are listed, parties are
                ' allowed, and any book roots are handed to the picker instead of a SQL filter.
                picker.AllowParties = True
                picker.FinancialAccountsOnly = True
                picker.SQLConditional = ""
                If roots.Length > 0 Then
                    picker.BookAccountRoots = roots
                    picker.SQLConditional = ""
                End If
            End If
        End If
    End Sub

    Private Function ReceiptBookRoots(isDebitSide As Boolean) As Long()
        Dim values = If(isDebitSide,
                        New Long() {Sheet_EsalTreeID_ma, Sheet_EsalTreeID_ma2},
                        New Long() {Sheet_EsalTreeID_da, Sheet_EsalTreeID_da2})
        ' Non-positive and duplicate roots are dropped, so {5, 5} gives {5} and {0, 7} gives {7}.
        ' An empty result means the book places no restriction.
        Return values.Where(Function(id) id > 0).Distinct().ToArray()
    End Function

    Private Sub ApplyReceiptFinancialSelection(isDebitSide As Boolean, controlID As Long, partyID As Long, partyName As String)
        ' The previous selection is captured before it is overwritten, so it can be compared with
        ' the new one further down.
        Dim selectedSide = If(isDebitSide, _selectedReceiptPartyMa, _selectedReceiptPartyDa)
        Dim treeIDEdit = If(isDebitSide, TreeID_ma, TreeID_da)
        Dim treeNameEdit = If(isDebitSide, TreeName_ma, TreeName_da)
        Dim treeMelsavelEdit = If(isDebitSide, TreeMelsavel_ma, TreeMelsavel_da)

        Dim treeName As String = Convert.ToString(OBJ.GetValue("SELECT CONVERT(nvarchar(100),TreeNum)+N' - '+TreeName AS Name FROM dbo.TblTree WHERE TreeID=" & controlID.ToString(Globalization.CultureInfo.InvariantCulture) & " AND ISNULL(Del,0)=0", "Name"))
        ' An unknown or deleted control account leaves the side unchanged.
        If treeName = "" Then Return

        If partyID > 0 Then
            ' The party name is always re-read from the database. A missing or deleted party turns
            ' the selection into control-account-only (PartyID 0).
            partyName = Convert.ToString(OBJ.GetValue("SELECT PartyName FROM dbo.TblParty WHERE PartyID=" & partyID.ToString(Globalization.CultureInfo.InvariantCulture) & " AND Del=0", "PartyName"))
            If String.IsNullOrWhiteSpace(partyName) Then partyID = 0
        End If

        Dim selection As New PendingPartySide With {.ControlTreeID = controlID, .PartyID = partyID, .PartyName = partyName, .Name = treeName}
        ' A posting account is looked up only when there is a party. The selection stays pending
        ' whenever none is found, and TreeID stays blank.
        Dim targetID = If(partyID > 0, VelratoPartyLinkService.PeekPostingAccount(OBJ.SQLconn.ConnectionString, partyID, controlID), 0)

        If isDebitSide Then
            _selectedReceiptPartyMa = selection
            _pendingPartyMa = If(targetID > 0, Nothing, selection)
        Else
            _selectedReceiptPartyDa = selection
            _pendingPartyDa = If(targetID > 0, Nothing, selection)
        End If

        treeIDEdit.Text = If(targetID > 0, targetID.ToString(Globalization.CultureInfo.InvariantCulture), "")
        treeNameEdit.Text = treeName
        ' The balance shown is for the resolved posting account in the current currency, or 0.000
        ' when none has been resolved yet.
        treeMelsavelEdit.Text = If(targetID > 0, OBJ.ToDec(SelectTreeMelsavelByCurrency(targetID, OBJ.ToDec(CurrID.Text), ""), "n3"), "0.000")
        SyncReceiptPartyUi(isDebitSide)

        ' Only a real change of control account or party marks the receipt as edited. Re-applying
        ' the same choice, for example during restore, leaves the status alone.
        If selectedSide Is Nothing OrElse selectedSide.ControlTreeID <> selection.ControlTreeID OrElse selectedSide.PartyID <> selection.PartyID Then ReceiptSelectionStatusChanged(Nothing, EventArgs.Empty)
        ' Contact details come from the counterpart side, credit on types 8 and 12 and debit on
        ' type 9. They are applied even when targetID is 0.
        If (isDebitSide AndAlso FormType_Number = 9) OrElse (Not isDebitSide AndAlso (FormType_Number = 8 OrElse FormType_Number = 12)) Then ApplyTreeContactInfo(targetID)
    End Sub

    Private Sub ReceiptSelectionStatusChanged(sender As Object, e As EventArgs) Handles ProjectID.EditValueChanged, ProjectItemID.EditValueChanged, TreeID_da.EditValueChanged, TreeID_ma.EditValueChanged, TreeCostID_da.EditValueChanged, BranchID.EditValueChanged, TreeCostID_ma.EditValueChanged, CurrID.EditValueChanged, WelvezoDriverID.EditValueChanged, WelvezoNaqlCityID.EditValueChanged
        ' Edits are reported only for user changes on a visible form. Loading a receipt and
        ' programmatic updates set these controls without marking it dirty.
        If Me.Visible AndAlso Not IsLoadingEsal AndAlso Not IsProgrammaticUpdate Then SaveStatus.ReportEdited()
    End Sub

    Private Sub SyncReceiptPartyUi(isDebitSide As Boolean)
        Dim selectedSide = If(isDebitSide, _selectedReceiptPartyMa, _selectedReceiptPartyDa)
        Dim partyEdit = If(isDebitSide, PartyName_ma, PartyName_da)
        Dim partyLabel = If(isDebitSide, LabelPartyMa, LabelPartyDa)
        Dim accountGrid = If(isDebitSide, AccountGridMa, AccountGridDa)
        Dim groupControl = If(isDebitSide, GroupMa, GroupDa)
        Dim accountLabel = If(isDebitSide, LabelControl2, LabelControl5)
        ' The group's original height is captured once, with 0 meaning not yet captured. Later
        ' resizes then add to the base height instead of compounding.
        If isDebitSide AndAlso _receiptBaseHeightMa = 0 Then _receiptBaseHeightMa = groupControl.Height
        If Not isDebitSide AndAlso _receiptBaseHeightDa = 0 Then _receiptBaseHeightDa = groupControl.Height

        ' A selection with PartyID 0 still counts, so the party row is shown, empty, while a card
        ' is still awaited.
        Dim hasParty As Boolean = selectedSide IsNot Nothing

        ' التسمية تصف ما يُختار فعلاً، وشريط البطاقة مخفي حتى يُختار حساب مالي فيظهر.
        accountLabel.Text = If(VelratoPartyLinkService.Active(), "الحساب المالي :", "اسم الحساب :")

        partyEdit.Visible = hasParty
        partyLabel.Visible = hasParty
        partyEdit.Text = If(hasParty, selectedSide.PartyName, "")
        ' The party row takes row 0's height or collapses to 0. With a base of 120 and rows of 28,
        ' the group becomes 148 or stays at 120.
        accountGrid.RowStyles(1).Height = If(hasParty, accountGrid.RowStyles(0).Height, 0)
        groupControl.Height = If(isDebitSide, _receiptBaseHeightMa, _receiptBaseHeightDa) + CInt(accountGrid.RowStyles(1).Height)
        If hasParty Then
            Dim treeNameEdit = If(isDebitSide, TreeName_ma, TreeName_da)
            treeNameEdit.Text = selectedSide.Name
        End If
        SyncReceiptRows()
    End Sub

    Private Sub ChooseReceiptParty(isDebitSide As Boolean)
        Dim side = If(isDebitSide, _selectedReceiptPartyMa, _selectedReceiptPartyDa)
        ' The party picker needs a control account on this side, so nothing opens without one.
        If side Is Nothing Then Return

        ' The picker lists only party cards under this side's control account. It gets this side's
        ' cost center and book roots, and its state is remembered separately for ma and da.
        Using picker As New FrmSearchTree With {.SubLedgerRole = VelratoSubLedgerPickRole.General, .AllowParties = True, .PartyCardsOnly = True, .InitialSubLedgerControlID = side.ControlTreeID}
            picker.SelectedTreeCostID = OBJ.ToDec(If(isDebitSide, TreeCostID_ma.Text, TreeCostID_da.Text))
            Dim roots = ReceiptBookRoots(isDebitSide)
            picker.AllowedAccountRoots = New Long() {side.ControlTreeID}
            If roots.Length > 0 Then
                picker.BookAccountRoots = roots
            End If
            picker.RememberStateKey = "FrmEsal|Party|" & If(isDebitSide, "ma", "da")
            picker.ShowDialog(Me)
            ' A cancelled or empty pick keeps the current selection.
            If picker.SelectedPartyID <= 0 Then Return
            ApplyReceiptFinancialSelection(isDebitSide, side.ControlTreeID, picker.SelectedPartyID, picker.SelectedPartyName)
        End Using
    End Sub

    Private Sub ReceiptParty_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles PartyName_ma.ButtonClick, PartyName_da.ButtonClick
        Dim isDebitSide As Boolean = sender Is PartyName_ma
        Dim side = If(isDebitSide, _selectedReceiptPartyMa, _selectedReceiptPartyDa)
        If side Is Nothing Then Return
        ' The delete button removes only the party. The control account stays, and the side
        ' becomes pending again.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then ApplyReceiptFinancialSelection(isDebitSide, side.ControlTreeID, 0, "") : Return
        ChooseReceiptParty(isDebitSide)
    End Sub

    Private Sub ReceiptParty_KeyDown(sender As Object, e As KeyEventArgs) Handles PartyName_ma.KeyDown, PartyName_da.KeyDown
        Dim isDebitSide As Boolean = sender Is PartyName_ma
        Dim side = If(isDebitSide, _selectedReceiptPartyMa, _selectedReceiptPartyDa)
        If side Is Nothing Then Return
        ' Delete or Backspace clears the party, and the arrow keys open the picker. Both consume
        ' the key.
        If e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back Then ApplyReceiptFinancialSelection(isDebitSide, side.ControlTreeID, 0, "") : e.Handled = True : Return
        If e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Up Then ChooseReceiptParty(isDebitSide) : e.Handled = True : Return
        If e.KeyCode = Keys.Enter Then
            Dim edit = If(isDebitSide, PartyName_ma, PartyName_da)
            If edit.Text.Trim = "" Then ChooseReceiptParty(isDebitSide)
            ' Enter on an empty field opens the picker first. If it is still empty afterwards, the
            ' key is swallowed.
            If edit.Text.Trim = "" Then e.Handled = True : e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub ClearReceiptPartySelection(isDebitSide As Boolean)
        If isDebitSide Then
            _selectedReceiptPartyMa = Nothing
            ' The pending entry is cleared together with the selection, so no unresolved party
            ' remains for this side.
            _pendingPartyMa = Nothing
        Else
            _selectedReceiptPartyDa = Nothing
            _pendingPartyDa = Nothing
        End If
        SyncReceiptPartyUi(isDebitSide)
    End Sub

    Private Sub RestoreReceiptPartySelections()
        ' With party linking off, no party state is kept on either side.
        If Not VelratoPartyLinkService.Active() Then
            ClearReceiptPartySelection(True)
            ClearReceiptPartySelection(False)
            Return
        End If

        For Each isDebitSide In New Boolean() {True, False}
            Dim targetID As Long = OBJ.ToDec(If(isDebitSide, TreeID_ma.Text, TreeID_da.Text))
            If targetID <= 0 Then Continue For

            Dim targetText = targetID.ToString(Globalization.CultureInfo.InvariantCulture)
            ' A SELECT without FROM always returns exactly one row, so Rows(0) exists. The saved
            ' posting account is mapped back to its party and its control account.
            Dim row = OBJ.GetDataTable("SELECT " & VelratoPartyLinkService.PartyIdentitySql(targetText, False) & " AS PartyID," & VelratoPartyLinkService.PartyIdentitySql(targetText, True) & " AS ControlID")
            Dim partyID As Long = OBJ.ToDec(row.Rows(0)("PartyID"))
            Dim controlID As Long = OBJ.ToDec(row.Rows(0)("ControlID"))
            If partyID > 0 AndAlso controlID > 0 Then
                ' An empty name is fine here, because ApplyReceiptFinancialSelection re-reads it
                ' whenever PartyID > 0.
                ApplyReceiptFinancialSelection(isDebitSide, controlID, partyID, "")
            Else
                ClearReceiptPartySelection(isDebitSide)
            End If
        Next
    End Sub

    Private Sub ReceiptParty_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        RestoreReceiptPartySelections()
    End Sub

    Private Function ValidateReceiptFinancialSelection(isDebitSide As Boolean) As Boolean
        Dim selectedSide = If(isDebitSide, _selectedReceiptPartyMa, _selectedReceiptPartyDa)
        ' A side with no party selection is validated as a plain book account.
        If selectedSide Is Nothing Then Return ValidateReceiptPlainBookAccount(isDebitSide)
        If Not VelratoPartyLinkService.Active() Then
            DevExpress.XtraEditors.XtraMessageBox.Show("الأستاذ المساعد غير مفعّل الآن؛ اختر الحساب من جديد.", "رسالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        Dim treeIDEdit = If(isDebitSide, TreeID_ma, TreeID_da)
        Dim treeNameEdit = If(isDebitSide, TreeName_ma, TreeName_da)
        Dim partyEdit = If(isDebitSide, PartyName_ma, PartyName_da)

        ' The control account must be among the eligible controls for the General role.
        Dim hasEligibleControl As Boolean = VelratoPartyLinkService.EligibleControls(VelratoSubLedgerPickPolicy.ResolveFor(OBJ.SQLconn.ConnectionString, VelratoSubLedgerPickRole.General, "", ""), VelratoSubLedgerPickRole.General, "").Any(Function(control) control.TreeID = selectedSide.ControlTreeID)
        Dim roots As Long() = ReceiptBookRoots(isDebitSide)

        ' Unless the user may override the book group, the control account must be a book root or
        ' one of its descendants. The recursive CTE walks down from the roots, at most 100 levels
        ' deep.
        If hasEligibleControl AndAlso roots.Length > 0 AndAlso Not SilaFinancialTxnRights.CanOverrideBookGroup(OBJ.SQLconn.ConnectionString, OBJ.ToDec(User)) Then
            Dim treeAvailable = OBJ.ToDec(OBJ.GetValue("WITH permitted AS(SELECT TreeID FROM dbo.TblTree WHERE TreeID IN(" & String.Join(",", roots) & ") UNION ALL SELECT t.TreeID FROM dbo.TblTree t JOIN permitted p ON t.TreeParentID=p.TreeID) SELECT COUNT(*) AS N FROM permitted WHERE TreeID=" & selectedSide.ControlTreeID.ToString() & " OPTION(MAXRECURSION 100)", "N")) > 0
            hasEligibleControl = treeAvailable
        End If

        Dim controlTreeID As Long = OBJ.ToDec(treeIDEdit.Text)
        Dim costCenterID As Long = OBJ.ToDec(If(isDebitSide, TreeCostID_ma.Text, TreeCostID_da.Text))

        ' Both the control account and a distinct posting account must pass the selection
        ' predicate. Control 40 with posting 412 checks "40,412" and expects 2. A blank posting
        ' account, or one equal to 40, checks "40" and expects 1.
        Dim treeIDs As String = If(controlTreeID > 0 AndAlso controlTreeID <> selectedSide.ControlTreeID, selectedSide.ControlTreeID.ToString() & "," & controlTreeID.ToString(), selectedSide.ControlTreeID.ToString())
        Dim validCount As Object = OBJ.ToDec(OBJ.GetValue("SELECT COUNT(*) AS N FROM dbo.TblTree a WHERE a.TreeID IN(" & treeIDs & ") AND ISNULL(a.Del,0)=0" & FrmSearchTree.NativeSelectionPredicate(1, SilaPermissionEvaluator.CanExecuteLegacyField("ShowHideTree", UserDr Is Nothing), ProgDr IsNot Nothing AndAlso OBJ.ToDec(ProgDr("ShowTreeAsTreeCost")) = 1, costCenterID, False), "N"))

        If Not hasEligibleControl OrElse validCount <> If(controlTreeID > 0 AndAlso controlTreeID <> selectedSide.ControlTreeID, 2, 1) Then
            DevExpress.XtraEditors.XtraMessageBox.Show("الحساب المختار لم يعد متاحًا ضمن نطاق الدفتر وصلاحياتك. اختر حسابًا ماليًا مسموحًا.", "رسالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            treeNameEdit.Select()
            Return False
        End If
        ' A control account without a party card is rejected even when it passes every other
        ' check.
        If selectedSide.PartyID <= 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show("اختر بطاقة في «الأستاذ المساعد» للحساب المالي المحدد.", "رسالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            partyEdit.Select()
            Return False
        End If

        Return True
    End Function
End Class
