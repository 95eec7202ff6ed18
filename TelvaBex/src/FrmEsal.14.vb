' Checks, completes and places the two account sides of a receipt (the _ma and _da controls),
' opens the account picker for the _ma side, lays out the optional header rows and drives
' Enter-key navigation. Account rules run as COUNT queries against dbo.TblTree. A side chosen as a
' party rather than a concrete account stays in a pending object: ValidatePendingParties previews
' its posting account, and ResolvePendingParties obtains it from VelratoPartyLinkService.
' SyncReceiptRows places the header cells and then calls GrowReceiptWindow, which tracks the
' height it has already added so that repeated syncs apply only the change. The Enter chain is
' built once, on first read, and reused by the load, shown and focus handlers.
Imports DevExpress.Data.Filtering
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class FrmEsal
    Inherits DevExpress.XtraEditors.XtraForm

    Private Function ValidateReceiptPlainBookAccount(isDebitSide As Boolean) As Boolean
        ' isDebitSide True reads the _ma account and False reads the _da account; a zero or
        ' negative ID means no account is chosen, so there is nothing to reject.
        Dim accountID As Long = CLng(OBJ.ToDec(If(isDebitSide, TreeID_ma.Text, TreeID_da.Text), Nothing))
        If accountID <= 0 Then Return True
        Dim validAccount As Boolean
        ' The restricted search rule covers the _ma side on form types 8 and 12 and the _da side
        ' on form type 9. A count of exactly 1 means the account matches the user's own search
        ' condition.
        If ((isDebitSide AndAlso (FormType_Number = 8 OrElse FormType_Number = 12)) OrElse (Not isDebitSide AndAlso FormType_Number = 9)) AndAlso IsUserKhazenaSearchRestricted("AllowChangeEsalKhazena") Then
            validAccount = OBJ.ToDec(OBJ.GetValue("SELECT COUNT(*) AS N FROM dbo.TblTree " & UserKhazenaSearchCondition("AllowChangeEsalKhazena", "a") &
                " AND TreeID=" & accountID.ToString(System.Globalization.CultureInfo.InvariantCulture), "N"), Nothing) = 1
        ElseIf SilaFinancialTxnRights.CanOverrideBookGroup(OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(User, Nothing))) Then
            ' A user allowed to override the book group skips the root check entirely.
            Return True
        Else
            Dim roots = ReceiptBookRoots(isDebitSide)
            ' An empty root list means the book places no limit on this side.
            If roots.Length = 0 Then Return True
            ' Only direct children of a root (matched on TreeParentID) pass, so a deeper
            ' descendant counts 0. IDs are formatted with the invariant culture so the SQL literal
            ' has no locale separators.
            validAccount = OBJ.ToDec(OBJ.GetValue("SELECT COUNT(*) AS N FROM dbo.TblTree WHERE TreeID=" &
                accountID.ToString(System.Globalization.CultureInfo.InvariantCulture) & " AND TreeParentID IN(" & String.Join(",", roots) & ")", "N"), Nothing) = 1
        End If
        ' On rejection the focus returns to the name editor of the same side so the user can pick
        ' again, and the caller receives False.
        If Not validAccount Then
            XtraMessageBox.Show("الحساب المختار لم يعد متاحًا ضمن نطاق الدفتر وصلاحياتك. اختر حسابًا مسموحًا.", "رسالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            If isDebitSide Then
                TreeName_ma.Select()
            Else
                TreeName_da.Select()
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Account ID used by rules on the _ma side: the typed account when it is nonzero, otherwise
    ''' the control account of a pending party, otherwise 0.
    ''' </summary>
    Private Function RuleTreeIdMa() As Long
        If OBJ.ToDec(TreeID_ma.Text, Nothing) <> 0 Then Return CLng(OBJ.ToDec(TreeID_ma.Text, Nothing))
        If _pendingPartyMa IsNot Nothing Then Return _pendingPartyMa.ControlTreeID
        Return 0
    End Function
    ''' <summary>
    ''' Same fallback order as RuleTreeIdMa, for the _da side.
    ''' </summary>
    Private Function RuleTreeIdDa() As Long
        If OBJ.ToDec(TreeID_da.Text, Nothing) <> 0 Then Return CLng(OBJ.ToDec(TreeID_da.Text, Nothing))
        If _pendingPartyDa IsNot Nothing Then Return _pendingPartyDa.ControlTreeID
        Return 0
    End Function
    Private Function ParentTreeIdForRules(idEdit As Control, pending As PendingPartySide) As Decimal
        ' With no account typed but a party pending, the party's control account itself serves as
        ' the parent; otherwise the parent of the typed account is looked up.
        If OBJ.ToDec(idEdit.Text, Nothing) = 0 AndAlso pending IsNot Nothing Then Return pending.ControlTreeID
        Return SilaAccountCardMembership.ParentID(OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(idEdit.Text, Nothing)))
    End Function

    Private Function IsSameReceiptAccount() As Boolean
        If _pendingPartyMa IsNot Nothing AndAlso _pendingPartyDa IsNot Nothing Then
            ' Two pending parties match only when both the party and its control account are
            ' equal.
            Return _pendingPartyMa.PartyID = _pendingPartyDa.PartyID AndAlso _pendingPartyMa.ControlTreeID = _pendingPartyDa.ControlTreeID
        End If
        ' A pending party on one side and a concrete account on the other never count as the same.
        If _pendingPartyMa IsNot Nothing OrElse _pendingPartyDa IsNot Nothing Then Return False
        ' With nothing pending the typed IDs are compared, so two empty sides (0 = 0) also count
        ' as the same.
        Return OBJ.ToDec(TreeID_da.Text, Nothing) = OBJ.ToDec(TreeID_ma.Text, Nothing)
    End Function

    Private Function ValidatePendingSide(ByRef pending As PendingPartySide, idEdit As Control, nameEdit As Control,
                                         melsavelEdit As Control, isDebitSide As Boolean) As Boolean
        If pending Is Nothing Then Return True
        ' If the user typed an ID or edited the name after picking the party, the pending
        ' selection is stale. It is dropped through ByRef, which clears the caller's field, and
        ' the side passes.
        If OBJ.ToDec(idEdit.Text, Nothing) <> 0 OrElse nameEdit.Text.Trim() <> pending.Name Then
            pending = Nothing
            Return True
        End If
        If Not VelratoPartyLinkService.Active() Then
            XtraMessageBox.Show("الأستاذ المساعد غير مفعّل الآن؛ اختر حسابًا من القائمة.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        ' This is only a preview. A result above 0 means a posting account already exists, so the
        ' side becomes that concrete account now. Otherwise the party stays pending for
        ' ResolvePendingSide.
        Dim resolved As Long = VelratoPartyLinkService.PeekPostingAccount(OBJ.SQLconn.ConnectionString,
                                                                       pending.PartyID, pending.ControlTreeID)
        If resolved > 0 Then
            pending = Nothing
            idEdit.Text = resolved.ToString(System.Globalization.CultureInfo.InvariantCulture)
            ' The display name prefers the selected party's own name and falls back to the tree
            ' display name of the resolved account.
            nameEdit.Text = If(If(isDebitSide, _selectedReceiptPartyMa, _selectedReceiptPartyDa) Is Nothing,
                               GetTreeDisplayName(CObj(resolved), False),
                               If(isDebitSide, _selectedReceiptPartyMa, _selectedReceiptPartyDa).Name)
            melsavelEdit.Text = ReceiptBranchBalanceText(isDebitSide)
            ' Contact info follows the opposite pairing from the book check: the _ma side on form
            ' type 9, the _da side on form types 8 and 12.
            If (isDebitSide AndAlso FormType_Number = 9) OrElse (Not isDebitSide AndAlso (FormType_Number = 8 OrElse FormType_Number = 12)) Then
                ApplyTreeContactInfo(resolved)
            End If
        End If
        Return True
    End Function

    Private Function ValidatePendingParties() As Boolean
        ' The financial selection of both sides is checked before any pending party. The _ma side
        ' then runs before _da, and a failure stops before _da is touched.
        If Not ValidateReceiptFinancialSelection(True) OrElse Not ValidateReceiptFinancialSelection(False) Then Return False
        If Not ValidatePendingSide(_pendingPartyMa, TreeID_ma, TreeName_ma, TreeMelsavel_ma, True) Then Return False
        Return ValidatePendingSide(_pendingPartyDa, TreeID_da, TreeName_da, TreeMelsavel_da, False)
    End Function

    Private Function ResolvePendingSide(ByRef pending As PendingPartySide, idEdit As Control, nameEdit As Control) As Boolean
        If pending Is Nothing Then Return True
        Dim p = pending
        ' The pending field is cleared up front, so both the stale path and the success path leave
        ' nothing pending. Only the failure path puts it back, which lets a later save retry.
        pending = Nothing
        ' A typed ID or an edited name means the party choice no longer applies; it is discarded
        ' without resolving.
        If OBJ.ToDec(idEdit.Text, Nothing) <> 0 OrElse nameEdit.Text.Trim() <> p.Name Then Return True
        Try
            Dim acctID As Long = VelratoPartyLinkService.ResolvePostingAccount(OBJ.SQLconn.ConnectionString,
                                                                            p.PartyID, p.ControlTreeID, "",
                                                                            VelratoPartyLinkService.CurrentUserNumber())
            idEdit.Text = acctID.ToString(System.Globalization.CultureInfo.InvariantCulture)
            nameEdit.Text = p.Name
            Return True
        Catch ex As Exception
            ' The pending party is restored so the side stays unresolved, and the error details
            ' are shown.
            pending = p
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال اختيار الحساب التحليلي. راجع الحساب الرئيسي والصلاحيات ثم أعد المحاولة.", ex, "FrmEsal.ResolvePendingSide", Me, "", "")
            Return False
        End Try
    End Function

    Private Function ResolvePendingParties() As Boolean
        ' If the _ma side fails, the _da side is left pending and untouched.
        If Not ResolvePendingSide(_pendingPartyMa, TreeID_ma, TreeName_ma) Then Return False
        Return ResolvePendingSide(_pendingPartyDa, TreeID_da, TreeName_da)
    End Function

    Private Sub TreeName_ma_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles TreeName_ma.ButtonClick
        ' The delete button is routed to the KeyDown handler as a Delete key press, and no search
        ' dialog opens.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_ma_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        ' With a book account set, the search lists children of either of two parents; without one
        ' it lists only accounts that are no row's parent.
        If Sheet_EsalTreeID_ma <> 0 Then
            TempFrmSearchTree_ma.SQLConditional = "WHERE (TreeParentID=" & Sheet_EsalTreeID_ma & " OR TreeParentID=" & Sheet_EsalTreeID_ma2 & ")"
        Else
            TempFrmSearchTree_ma.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
        End If
        ' For a restricted user on form types 8 and 12, the query is cleared and the user's own
        ' condition replaces the book filter set above.
        If (FormType_Number = 8 OrElse FormType_Number = 12) AndAlso IsUserKhazenaSearchRestricted("AllowChangeEsalKhazena") Then
            TempFrmSearchTree_ma.SQLQuery = ""
            TempFrmSearchTree_ma.SQLConditional = UserKhazenaSearchCondition("AllowChangeEsalKhazena", "a")
        End If
        If FormType_Number = 9 Then
            ' Receipt account code segment is always general.
            TempFrmSearchTree_ma.SubLedgerRole = VelratoSubLedgerPickRole.General
            TempFrmSearchTree_ma.SubLedgerTypeHint = ""
            TempFrmSearchTree_ma.AllowParties = VelratoPartyLinkService.Active()
        End If
        TempFrmSearchTree_ma.ChildOnly = False
        TempFrmSearchTree_ma.SelectedTreeCostID = CLng(OBJ.ToDec(TreeCostID_ma.Text, Nothing))
        ' A program setting of 1 groups the picker's results by tree type.
        If TelvaBexModule.ProgDr("TreeType") = 1 Then
            TempFrmSearchTree_ma.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        End If
        ConfigureReceiptAccountPicker(TempFrmSearchTree_ma, True)
        ' The state key keeps this picker's dialog state separate from other pickers.
        TempFrmSearchTree_ma.RememberStateKey = "FrmEsal|Tree_ma"
        TempFrmSearchTree_ma.ShowDialog(Me)
        ' A TreeID of 0 means the dialog returned no concrete account. The result goes to
        ' AcceptPendingParty as a possible party pick, and the rest of the handler is skipped.
        If TempFrmSearchTree_ma.TreeID = 0 Then AcceptPendingParty(TempFrmSearchTree_ma, TreeID_ma, TreeName_ma, TreeMelsavel_ma, True) : Exit Sub
        ' A concrete account replaces any party selection held for this side.
        ClearReceiptPartySelection(True)
        TreeID_ma.Text = TempFrmSearchTree_ma.TreeID
        TreeName_ma.Text = TempFrmSearchTree_ma.TreeName
        If OBJ.ToDec(CurrID.Text, Nothing) = SysCurrID Then
            TreeMelsavel_ma.Text = ReceiptBranchBalanceText(True)
        Else
            TreeMelsavel_ma.Text = ReceiptBranchBalanceText(True)
        End If
        If FormType_Number = 8 Or FormType_Number = 12 Then
            ApplyTreeContactInfo(TreeID_da.Text)
        ElseIf FormType_Number = 9 Then
            ApplyTreeContactInfo(TreeID_ma.Text)
        End If
        If FormType_Number = 9 Then
            Dim CurrencyIDForAccount As Long?
            ' A new receipt (EsalID 0) takes the account's currency silently. A saved receipt asks
            ' only when the currencies differ. Answering No ends the handler, so SetTreeMelsavel is
            ' not reached either.
            If OBJ.ToDec(EsalID.Text, Nothing) = 0 Then
                ' A new receipt (EsalID 0) takes the account's currency without asking; a saved
                ' receipt with the same currency leaves CurrencyIDForAccount empty, so nothing
                ' changes.
                CurrencyIDForAccount = TempFrmSearchTree_ma.TreeCurrID
            ElseIf OBJ.ToDec(EsalID.Text, Nothing) <> 0 AndAlso TempFrmSearchTree_ma.TreeCurrID <> OBJ.ToDec(CurrID.Text, Nothing) Then
                If XtraMessageBox.Show("هـل تريد إختيار العملة الإفتراضية للحساب ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then Exit Sub
                CurrencyIDForAccount = TempFrmSearchTree_ma.TreeCurrID
            End If
            If Not IsNothing(CurrencyIDForAccount) Then
                ' The previous currency is kept so the switch can be rolled back if no rate is
                ' confirmed.
                Dim previousCurrID As String = CurrID.Text
                Dim previousCurrName As String = CurrName.Text
                CurrID.Text = CurrencyIDForAccount.Value
                Dim rate As Object = OBJ.ToDec(OBJ.GetValue("SELECT CurrSarf FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(CurrID.Text, Nothing), "CurrSarf"), "n4")
                Dim currencyName As String = GetStaticCurrencyName(CurrID.Text)
                CurrName.Text = currencyName & " - " & OBJ.ToDec(rate, "n4")
                If Not IsSystemCurrency(CurrID.Text) Then
                    ' For a non-system currency the rate goes through ResolveDocumentCurrencyRate.
                    ' Nothing means it was not confirmed, so both currency fields revert and the
                    ' handler ends before any balances are refreshed.
                    rate = ResolveDocumentCurrencyRate(Me, CurrID.Text, CurrName.Text, CDec(OBJ.ToDec(rate, Nothing)), False)
                    If IsNothing(rate) Then
                        CurrID.Text = previousCurrID
                        CurrName.Text = previousCurrName
                        Exit Sub
                    End If
                Else
                    ' The system currency always uses a rate of 1.
                    rate = 1
                End If
                CurrSarf.Text = OBJ.ToDec(rate, "n4")
                CurrName.Text = currencyName & " - " & OBJ.ToDec(rate, "n4")
            End If
            ' On form type 9, a user with a default KhazenaID gets it filled into the _da side,
            ' but only while that side is still empty.
            If Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("KhazenaID"), Nothing) <> 0 AndAlso OBJ.ToDec(TreeID_da.Text, Nothing) = 0 Then
                TreeID_da.Text = UserDr("KhazenaID")
                TreeName_da.Text = GetTreeDisplayName(TreeID_da.Text, False)
                If OBJ.ToDec(CurrID.Text, Nothing) = SysCurrID Then
                    TreeMelsavel_da.Text = ReceiptBranchBalanceText(False)
                Else
                    TreeMelsavel_da.Text = ReceiptBranchBalanceText(False)
                End If
            End If
            ' Balances are refreshed after any currency change, so they reflect the final
            ' currency.
            RefreshReceiptCurrencyBalances(CLng(OBJ.ToDec(TreeID_ma.Text, Nothing)))
        End If
        SetTreeMelsavel(CLng(OBJ.ToDec(TreeID_ma.Text, Nothing)))
    End Sub

    Private Function ReceiptWorkArea() As Rectangle
        ' A cached work area takes precedence; otherwise the working area of the screen showing
        ' the form is used.
        If Not _receiptWorkArea.IsEmpty Then Return _receiptWorkArea
        Return Screen.FromControl(Me).WorkingArea
    End Function

    Private Sub PlaceReceiptHeaderCell(cell As Control, column As Integer, row As Integer, span As Integer)
        ReceiptIdentityHeader.SetRow(cell, row)
        ReceiptIdentityHeader.SetColumn(cell, column)
        ReceiptIdentityHeader.SetColumnSpan(cell, span)
    End Sub

    Private Sub SyncReceiptHeaderPair(row As Integer, firstLabel As Control, firstEditor As Control,
                                      secondLabel As Control, secondEditor As Control)
        ' With both editors visible, the four controls fill columns 0 to 3. With one visible, its
        ' label takes column 0 and its editor spans columns 1 to 3. With neither, the row height
        ' is set to 0, which hides the row.
        Dim first = firstEditor.Visible
        Dim second = secondEditor.Visible
        If first AndAlso second Then
            PlaceReceiptHeaderCell(firstLabel, 0, row, 1)
            PlaceReceiptHeaderCell(firstEditor, 1, row, 1)
            PlaceReceiptHeaderCell(secondLabel, 2, row, 1)
            PlaceReceiptHeaderCell(secondEditor, 3, row, 1)
        ElseIf first Then
            PlaceReceiptHeaderCell(firstLabel, 0, row, 1)
            PlaceReceiptHeaderCell(firstEditor, 1, row, 3)
        ElseIf second Then
            PlaceReceiptHeaderCell(secondLabel, 0, row, 1)
            PlaceReceiptHeaderCell(secondEditor, 1, row, 3)
        End If
        ReceiptIdentityHeader.RowStyles(row).SizeType = System.Windows.Forms.SizeType.Absolute
        ReceiptIdentityHeader.RowStyles(row).Height = If(first OrElse second, ReceiptHeaderRowHeight, 0.0F)
    End Sub

    Private Function ReceiptOptionalRowsHeight() As Integer
        ' Extra height is header rows 3 and 4, plus row 1 of both account grids, plus the hospital
        ' group and its vertical margins when it is visible.
        Dim extra As Integer = CInt(ReceiptIdentityHeader.RowStyles(3).Height) + CInt(ReceiptIdentityHeader.RowStyles(4).Height)
        extra += CInt(AccountGridDa.RowStyles(1).Height) + CInt(AccountGridMa.RowStyles(1).Height)
        If GroupHospital.Visible Then extra += GroupHospital.Height + GroupHospital.Margin.Vertical
        Return extra
    End Function

    Private Sub SyncReceiptRows()
        ' The flag blocks reentry while a sync is running, and the row count check protects the
        ' indexing of rows 3 and 4 below.
        If IsDisposed OrElse Disposing OrElse _receiptRowsSyncing OrElse ReceiptIdentityHeader.RowStyles.Count < 5 Then Return
        _receiptRowsSyncing = True
        Try
            ' Layout is suspended while cells move and resumed with a full layout pass before the
            ' window height is measured.
            ReceiptIdentityHeader.SuspendLayout()
            Try
                SyncReceiptHeaderPair(3, LabelProject, ProjectName, LabelBranch, BranchName)
                SyncReceiptHeaderPair(4, LabelControl37, GarmetraAmalName, LabelControl56, GarmetraAmalHarakaType)
            Finally
                ReceiptIdentityHeader.ResumeLayout(True)
            End Try

            GrowReceiptWindow(ReceiptOptionalRowsHeight())
        Finally
            _receiptRowsSyncing = False
        End Try
    End Sub

    Private Sub GrowReceiptWindow(extra As Integer)
        ' The designer's minimum height is captured on the first call only, so later calls measure
        ' from the same base.
        If _receiptBaseMinHeight = 0 Then _receiptBaseMinHeight = MinimumSize.Height
        Dim workArea As Rectangle = ReceiptWorkArea()
        Dim targetMinHeight As Integer = Math.Min(_receiptBaseMinHeight + extra, workArea.Height)
        ' extra is a total, and _receiptGrownBy is the height already added. For example, with a
        ' base of 500, a height of 520, extra 60 and nothing grown, delta is 60 and the target is
        ' max(580, 560) = 580, capped to the work area. If extra later drops to 0, delta is -60
        ' and the height returns to 520.
        Dim delta As Integer = extra - _receiptGrownBy
        Dim previousHeight As Integer = Height
        Dim targetHeight As Integer = Math.Min(Math.Max(previousHeight + delta, targetMinHeight), workArea.Height)

        If MinimumSize.Height <> targetMinHeight Then MinimumSize = New Size(MinimumSize.Width, targetMinHeight)
        ' Only a normal window is resized. While maximized or minimized the counter is unchanged,
        ' so a later call in the normal state applies the whole pending difference.
        If delta <> 0 AndAlso WindowState = FormWindowState.Normal Then
            ' When the clamps leave the height unchanged, the change is 0 and the counter stays
            ' the same.
            If targetHeight = Height Then
                _receiptGrownBy += Height - previousHeight
                Exit Sub
            End If
            Height = targetHeight
            _receiptGrownBy += Height - previousHeight
            ' Before the form is shown, a center-screen form is re-centered on its new size.
            ' Otherwise a form whose bottom now passes the work area moves up, never above its
            ' top.
            If StartPosition = FormStartPosition.CenterScreen AndAlso Not Visible Then
                Location = New Point(workArea.Left + (workArea.Width - Width) \ 2,
                                     workArea.Top + (workArea.Height - Height) \ 2)
            ElseIf Bottom > workArea.Bottom Then
                Top = Math.Max(workArea.Top, workArea.Bottom - Height)
            End If
        End If
    End Sub

    ' One Enter progression for the whole receipt; the currency stop is allowed
    ' only with multi-currency access.
    Private ReadOnly Property ReceiptChain As SilaEnterChain
        Get
            ' Stops follow this order, and the transport fields are appended after EsalNote in
            ' control-tree order. Reaching the end calls SelectSaveButton, and ReceiptStopAllowed
            ' filters each stop.
            If _enterChain Is Nothing Then
                Dim stops As New List(Of Control) From {
                    ProjectName, BranchName, GarmetraAmalName, GarmetraAmalHarakaType,
                    TreeName_da, PartyName_da, TreeCostName_da,
                    TreeName_ma, PartyName_ma, TreeCostName_ma,
                    CurrName, CurrEsalAlQema, CurrEsalAlkhasm, EsalNote
                }
                AddReceiptTransportFields(XtraTabPageWelvezo, stops)
                _enterChain = New SilaEnterChain(Me, stops, AddressOf SelectSaveButton, AddressOf ReceiptStopAllowed)
                _enterChain.AddMover(DocumentNo)
            End If
            Return _enterChain
        End Get
    End Property

    Private Sub AddReceiptTransportFields(host As Control, fields As List(Of Control))
        ' Each BaseEdit at any depth is collected, and containers are searched recursively,
        ' including ones that are editors themselves.
        For Each child As Control In host.Controls
            If TypeOf child Is BaseEdit Then fields.Add(child)
            If child.HasChildren Then AddReceiptTransportFields(child, fields)
        Next
    End Sub

    Private Function ReceiptStopAllowed(field As Control) As Boolean
        ' The currency name is a stop only for users with multi-currency access; every other field
        ' is allowed.
        If ReferenceEquals(field, CurrName) Then Return FormAccess("تعدد العملات", False)
        Return True
    End Function

    Private Sub AttachReceiptEnterChain(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Reading the property builds the chain when the form loads rather than on first use.
        Dim chain As SilaEnterChain = ReceiptChain
    End Sub

    ' Focuses the first blank badge, otherwise the receipt's main account field.
    Private Sub ReceiptStartFocusAfterShown(sender As Object, e As EventArgs) Handles Me.Shown
        ' This acts only when the default focus landed on one of the account name fields; any
        ' other active control is left as it is.
        If Not ReferenceEquals(ActiveControl, TreeName_da) AndAlso Not ReferenceEquals(ActiveControl, TreeName_ma) Then Exit Sub
        FocusReceiptStart()
    End Sub

    Private Sub FocusReceiptStart()
        Dim chain As SilaEnterChain = ReceiptChain
        Dim stops As List(Of Control) = chain.Stops()
        Dim badges() As Control = {ProjectName, BranchName, GarmetraAmalName, GarmetraAmalHarakaType}

        ' Stops are walked in chain order, so the first blank badge is the earliest one in Enter
        ' order.
        For Each field As Control In stops
            If badges.Contains(field) AndAlso String.IsNullOrWhiteSpace(field.Text) Then
                chain.FocusStop(field)
                Exit Sub
            End If
        Next

        ' Form type 9 starts on the _ma account and others on _da. If that field is not a stop,
        ' the first account name found in the stops is used instead.
        Dim start As Control = If(FormType_Number = 9, CType(TreeName_ma, Control), TreeName_da)
        If Not stops.Contains(start) Then
            Dim accountField As Control = stops.FirstOrDefault(Function(c) ReferenceEquals(c, TreeName_ma) OrElse ReferenceEquals(c, TreeName_da))
            If accountField IsNot Nothing Then start = accountField
        End If
        start.Select()
    End Sub

    Private Sub SelectSaveButton()
        ' At the end of the chain, the posting action wins when it is visible, enabled and showing
        ' the approve caption; otherwise Save, and if Save is unavailable, New.
        If ReceiptPostingAction.Visible AndAlso ReceiptPostingAction.Enabled AndAlso
           ReceiptPostingAction.Text = "اعتماد المستند" Then
            ReceiptPostingAction.Select()
            Exit Sub
        End If
        If BtnSave.Visible AndAlso BtnSave.Enabled Then
            BtnSave.Select()
        Else
            BtnNew.Select()
        End If
    End Sub

End Class
