' Implements quick entry in the journal grid of FrmQaidMaly: opening lookup dialogs per column,
' clearing lookup cells, and filling amounts from a keyboard shortcut. Each handler acts on the
' focused draft line, or creates one with QaidQuickEnsureEntryDraft, and writes the picked IDs and
' display names straight onto that VelratoQaidLineDraft. QaidQuickOpenLookup is the hub. It
' commits any open editor, takes the Searching state in _qaidQuickState for the duration of the
' dialog, and re-finds the line by ClientKey afterwards. It then auto-saves, chains to the party
' lookup, or moves focus to the next column.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

        ''' <summary>
        ''' Lines with IDNumber 0 or less get the draft text color in the active editor, for example
        ''' IDNumber 0 becomes styled and IDNumber 12 does not. UseForeColor is switched off for
        ''' saved lines so a color left over from an earlier draft line does not carry into the
        ''' reused editor.
        ''' </summary>
        Friend Sub QaidQuickApplyActiveEditorStyle(Optional line As VelratoQaidLineDraft = Nothing)
            If Not _qaidQuickGridEnabled Then Return

            Dim editor = GridView1.ActiveEditor
            If editor Is Nothing Then Return

            If line Is Nothing Then line = QaidQuickCurrentLine()
            Dim styleActive = line IsNot Nothing AndAlso Not line.IDNumber > 0
            editor.Properties.Appearance.Options.UseForeColor = styleActive
            If styleActive Then editor.Properties.Appearance.ForeColor = QaidQuickDraftTextColor()
        End Sub

        ''' <summary>
        ''' Runs each time the grid shows an editor, so the style follows the focused row without
        ''' the caller passing a line.
        ''' </summary>
        Private Sub GridView1_QuickShownEditorStyle(sender As Object, e As System.EventArgs) Handles GridView1.ShownEditor
            QaidQuickApplyActiveEditorStyle()
        End Sub

        ''' <summary>
        ''' The column decides which picker runs. When _qaidSubLedgerApplied is set, a request for
        ''' the project item column opens the project picker instead. The method returns early when
        ''' the grid is disabled, the column is not editable, the open editor cannot be posted, or
        ''' another quick state is already active.
        ''' </summary>
        Friend Sub QaidQuickOpenLookup(column As GridColumn, allowMissingAmount As Boolean)
            If Object.ReferenceEquals(column, colProjectItemName) AndAlso _qaidSubLedgerApplied Then
                column = colProjectName
            End If

            If Not _qaidQuickGridEnabled OrElse column Is Nothing OrElse Not QaidQuickCanEditColumn(column) Then Return

            Dim line = QaidQuickCurrentLine()
            If line Is Nothing Then line = QaidQuickEnsureEntryDraft()

            ' The in-progress cell value is committed before a modal dialog takes focus; if
            ' posting fails the lookup is abandoned rather than opened over an invalid edit.
            If GridView1.ActiveEditor IsNot Nothing AndAlso Not GridView1.PostEditor() Then Return

            ' The Finally below always calls Complete, so a picker that throws cannot leave the
            ' grid stuck in the Searching state.
            If Not _qaidQuickState.TryBegin(VelratoQaidEntryState.Searching) Then Return

            Dim clientKey = line.ClientKey
            Dim accountAdvanced = False
            Try
                If column Is colTreeName Then
                    accountAdvanced = QaidQuickSelectAccount(line)
                    QaidQuickSetPartyName(line)
                ElseIf column Is colPartyName Then
                    accountAdvanced = QaidQuickSelectParty(line)
                ElseIf column Is colTreeCostName Then
                    QaidQuickSelectCostCenter(line)
                ElseIf column Is colProjectName Then
                    QaidQuickSelectProject(line)
                ElseIf column Is colProjectItemName Then
                    QaidQuickSelectProjectItem(line)
                ElseIf column Is colCurrName Then
                    QaidQuickSelectCurrency(line)
                ElseIf column Is colGarmetraAmalName Then
                    QaidQuickSelectWorkOrder(line)
                End If
            Finally
                _qaidQuickState.Complete()
            End Try

            ' The line is re-read from _qaidQuickBook by the client key captured before the
            ' dialog. If no line with that key is found there, nothing further runs.
            line = _qaidQuickBook.FindByClientKey(clientKey)
            If line Is Nothing Then Return

            ' An account pick that only chose a control account (PendingControlTreeID set, no
            ' PartyID yet) chains straight into the party lookup on the same line and skips the
            ' auto-save below.
            If accountAdvanced AndAlso Object.ReferenceEquals(column, colTreeName) AndAlso line.PendingControlTreeID > 0 AndAlso line.PartyID <= 0 Then
                QaidQuickFocusLine(line, colPartyName, True)
                QaidQuickOpenLookup(colPartyName, True)
                Return
            End If

            ' The line is auto-saved only when exactly one side holds an amount. For example,
            ' Currma 100 with Currda 0 passes the Xor; 100 on both sides, or 0 on both, does not.
            ' A failed save keeps focus on the reported issue instead of advancing.
            If accountAdvanced AndAlso
               (Object.ReferenceEquals(column, colTreeName) OrElse Object.ReferenceEquals(column, colPartyName)) AndAlso
               (line.TreeID > 0 OrElse line.HasPendingParty) AndAlso
               (line.Currma > 0D Xor line.Currda > 0D) Then
                Dim saveResult = QaidQuickSaveLine(line, True, True)
                If saveResult.Status <> SilaQaidLineSaveStatus.Saved Then
                    QaidQuickFocusSaveIssue(line, saveResult, column)
                    Return
                End If
            End If

            Dim focusColumn = column
            ' After a successful account or party pick, focus moves to the next column when
            ' QaidQuickNextColumn returns one; otherwise it stays on the current column.
            If accountAdvanced Then focusColumn = If(QaidQuickNextColumn(column), column)
            QaidQuickFocusLine(line, focusColumn, True)
        End Sub

        ''' <summary>
        ''' Returns True when the line changed. That happens when the user picked only a control
        ''' account, a control account with a party, or a plain account. In the first two cases the
        ''' values go through QaidQuickApplyPendingParty instead of TreeID.
        ''' </summary>
        Private Function QaidQuickSelectAccount(line As VelratoQaidLineDraft) As Boolean
            Using frm As New FrmSearchTree()
                ' This filter excludes every tree that appears as another tree's parent, so only
                ' leaf accounts are listed. It is cleared again below when the sub-ledger layout
                ' limits the list to financial accounts.
                frm.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
                frm.SubLedgerRole = VelratoSubLedgerPickRole.General
                If Not String.IsNullOrEmpty(_qaidQuickSearchSeed) Then
                    frm.InitialSearchText = _qaidQuickSearchSeed
                End If
                ' The search seed is consumed once, so a later lookup does not reopen with stale
                ' typed text.
                _qaidQuickSearchSeed = Nothing
                frm.AllowParties = QaidSubLedgerLayoutActive()
                frm.FinancialAccountsOnly = frm.AllowParties
                If frm.FinancialAccountsOnly Then frm.SQLConditional = ""
                frm.ChildOnly = False
                frm.SelectedTreeCostID = line.TreeCostID
                Try
                    ' Groups the picker by tree type when the program setting TreeType is 1. Any
                    ' failure here is ignored and the dialog still opens.
                    If OBJ.ToDec(ProgDr("TreeType")) = 1 Then frm.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
                Catch ex As Exception
                End Try
                frm.ShowDialog(Me)

                ' Checked in order: control account without party, control account with party,
                ' then a real TreeID. A dialog closed with none of these returns False and leaves
                ' the line untouched.
                If frm.TreeID <= 0 AndAlso frm.SelectedPartyID <= 0 AndAlso frm.SelectedControlTreeID > 0 Then
                    QaidQuickApplyPendingParty(line, 0, "", frm.SelectedControlTreeID)
                    Return True
                End If

                If frm.TreeID <= 0 AndAlso frm.SelectedPartyID > 0 AndAlso frm.SelectedControlTreeID > 0 Then
                    QaidQuickApplyPendingParty(line, frm.SelectedPartyID, frm.SelectedPartyName, frm.SelectedControlTreeID)
                    Return True
                End If

                If frm.TreeID <= 0 Then Return False

                line.TreeID = frm.TreeID
                line.TreeName = Convert.ToString(OBJ.GetValue("SELECT TreeNum+'-'+TreeName AS TreeName FROM TblTree WHERE TreeID=" & line.TreeID, "TreeName"))
                ' TreeParentName is built by SilaSubLedgerDisplay.ParentNameSql, which is given a
                ' fallback subquery that looks up the tree in TblTree through ViewTree.TreeID_3.
                line.TreeParentName = Convert.ToString(OBJ.GetValue("SELECT " & SilaSubLedgerDisplay.ParentNameSql(line.TreeID.ToString(Globalization.CultureInfo.InvariantCulture), "(SELECT TOP(1) TreeNum+'-'+TreeName FROM TblTree WHERE TreeID=(SELECT TOP(1) TreeID_3 FROM ViewTree WHERE TreeID=" & line.TreeID & "))") & " AS TreeName", "TreeName"))
                Return True
            End Using
        End Function

        ''' <summary>
        ''' Requires the sub-ledger layout and a control account already chosen on the line. The
        ''' party picker is limited to party cards under that control account.
        ''' </summary>
        Private Function QaidQuickSelectParty(line As VelratoQaidLineDraft) As Boolean
            If Not QaidSubLedgerLayoutActive() Then Return False

            If line.PendingControlTreeID <= 0 Then
                XtraMessageBox.Show("اختر الحساب المالي من عمود «الحساب» أولًا.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If

            Using frm As New FrmSearchTree()
                frm.SubLedgerRole = VelratoSubLedgerPickRole.General
                frm.AllowParties = True
                frm.PartyCardsOnly = True
                frm.InitialSubLedgerControlID = line.PendingControlTreeID
                frm.SelectedTreeCostID = line.TreeCostID
                frm.ShowDialog(Me)

                If frm.SelectedPartyID <= 0 Then Return False
                ' The control ID is captured before QaidQuickApplyPendingParty runs, so the same
                ' control account is passed in even though that call updates the line.
                Dim controlTreeId = line.PendingControlTreeID
                QaidQuickApplyPendingParty(line, frm.SelectedPartyID, frm.SelectedPartyName, controlTreeId)

                ' A party picked without a TreeID keeps whatever account name
                ' QaidQuickApplyPendingParty set.
                If frm.TreeID > 0 Then
                    line.TreeID = frm.TreeID
                    line.TreeName = frm.TreeName
                End If
                Return True
            End Using
        End Function

        ''' <summary>
        ''' The dialog is disposed in Finally, so the early Return on a cancelled pick still
        ''' releases it.
        ''' </summary>
        Private Sub QaidQuickSelectCostCenter(line As VelratoQaidLineDraft)
            If TreeCostName.ReadOnly Then Return
            Dim cost As New FrmTreeCost()
            cost.FormBorderStyle = FormBorderStyle.FixedToolWindow
            Try
                cost.ShowDialog(Me)
                If cost.ReturnedNo <= 0 Then Return
                line.TreeCostID = cost.ReturnedNo
                line.TreeCostName = cost.ReturnedName
            Finally
                cost.Dispose()
            End Try
        End Sub

        Private Sub QaidQuickSelectProject(line As VelratoQaidLineDraft)
            If Not QaidProjectName.Enabled OrElse QaidProjectName.ReadOnly Then Return
            Using project As New FrmProject()
                project.FormBorderStyle = FormBorderStyle.FixedToolWindow
                project.PickerShowItems = True
                project.ShowDialog(Me)
                ' This Return leaves the whole method, so the default cost-center step below runs
                ' only after a project was actually picked.
                If project.ReturnedNo <= 0 Then Return
                line.ProjectID = project.ReturnedNo
                line.ProjectName = project.ReturnedName
                line.ProjectItemID = project.ReturnedItemNo
                line.ProjectItemName = project.ReturnedItemName
            End Using

            ' A cost center already on the line is kept. Otherwise the project's DefaultTreeCostID
            ' is copied when it is greater than zero, together with its name (N'' when no cost
            ' center row matches).
            If line.TreeCostID = 0 AndAlso Not TreeCostName.ReadOnly Then
                Dim dt = OBJ.GetDataTable("SELECT TOP(1) ISNULL(p.DefaultTreeCostID,0) AS TreeCostID, ISNULL(c.TreeCostName,N'') AS TreeCostName FROM TblProject p LEFT JOIN TblTreeCost c ON c.TreeCostID=p.DefaultTreeCostID WHERE p.ProjectID=" & line.ProjectID)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso CLng(OBJ.ToDec(dt.Rows(0)("TreeCostID"))) > 0 Then
                    line.TreeCostID = CLng(OBJ.ToDec(dt.Rows(0)("TreeCostID")))
                    line.TreeCostName = Convert.ToString(dt.Rows(0)("TreeCostName"))
                End If
            End If
        End Sub

        Private Sub QaidQuickSelectProjectItem(line As VelratoQaidLineDraft)
            If Not QaidProjectName.Enabled OrElse QaidProjectName.ReadOnly Then Return
            ' With no project on the line, the project picker (which also offers items) runs
            ' instead of an item-only picker.
            If line.ProjectID <= 0 Then
                QaidQuickSelectProject(line)
                Return
            End If

            Using projectItem As New FrmProject()
                projectItem.FormBorderStyle = FormBorderStyle.FixedToolWindow
                projectItem.PickerShowItems = True
                projectItem.PickerProjectID = line.ProjectID
                projectItem.ShowDialog(Me)
                If projectItem.ReturnedNo <= 0 Then Return
                line.ProjectItemID = projectItem.ReturnedItemNo
                line.ProjectItemName = projectItem.ReturnedItemName
            End Using
        End Sub

        ''' <summary>
        ''' The rate is read from CurrSarf, then passed to ResolveDocumentCurrencyRate. That call
        ''' can replace the rate or cancel the pick with Nothing, and a cancel leaves the line's
        ''' currency unchanged.
        ''' </summary>
        Private Sub QaidQuickSelectCurrency(line As VelratoQaidLineDraft)
            Dim currency As New FrmSearch()
            currency.Query = "SELECT CurrID AS i, CurrID AS no, CurrName AS name, CurrCost AS Col5, CurrSarf AS Col6 FROM TblCurrency WHERE Del<>1"
            currency.GridView1.Columns.ColumnByName("colName").Caption = "العـمـلــة"
            currency.GridView1.Columns.ColumnByName("colCol5").Visible = True
            currency.GridView1.Columns.ColumnByName("colCol6").Visible = True
            Try
                currency.ShowDialog(Me)
                If currency.ReturnedNo <= 0 Then Return

                Dim rate = OBJ.ToDec(OBJ.GetValue("SELECT CurrSarf FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(currency.ReturnedNo), "CurrSarf"))
                Dim resolvedRate = ResolveDocumentCurrencyRate(Me, currency.ReturnedNo, currency.ReturnedName, CDec(OBJ.ToDec(rate)), False)
                If Not resolvedRate.HasValue Then Return
                rate = resolvedRate.Value
                line.CurrID = currency.ReturnedNo
                line.CurrSarf = CDec(rate)
                line.CurrName = QaidQuickCurrencyDisplay(currency.ReturnedName, CDec(rate))
            Finally
                currency.Dispose()
            End Try

            ' Reached only after a successful pick, because the Returns inside Try leave the
            ' method. Normalize is called with the new currency and rate on the line.
            VelratoQaidLineValidator.Normalize(line, QaidQuickValidationContext())
        End Sub

        Private Sub QaidQuickSelectWorkOrder(line As VelratoQaidLineDraft)
            If Not GarmetraAmalName.Enabled OrElse GarmetraAmalName.ReadOnly Then Return
            Dim workOrder As New FrmSearchGarmetraAmal()
            workOrder.DocumentTypeNumber = 7777
            Try
                workOrder.ShowDialog(Me)
                If workOrder.TempGarmetraAmalID <= 0 Then Return
                ' A work order whose state value is 3 is rejected with a warning, and the line
                ' keeps its previous work order.
                If OBJ.ToDec(workOrder.TempGarmetraAmalState) = 3 Then
                    XtraMessageBox.Show("أمر العمل هذا موقوف، الرجاء التأكد.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If
                line.GarmetraAmalID = workOrder.TempGarmetraAmalID
                line.GarmetraAmalState = CInt(OBJ.ToDec(workOrder.TempGarmetraAmalState))
                line.GarmetraAmalName = workOrder.TempGarmetraAmalID & " - " & workOrder.TempGarmetraAmalName
            Finally
                workOrder.Dispose()
            End Try

            ' Set only after a pick is accepted. Clearing the cell resets this to -1.
            line.GarmetraAmalHarakaType = 1

            ' Reads the order's account, cost center and project, filtering on the same document
            ' type 7777 that was passed to the picker. These values only fill gaps on the line.
            Dim dt = OBJ.GetDataTable("SELECT TOP(1) TreeID,TreeCostID,ISNULL(ProjectID,0) AS ProjectID FROM TblGarmetraAmal WHERE GarmetraAmalID=" & line.GarmetraAmalID & " AND DocumentType=7777")
            ' The project is copied only when the line has none and the project column is visible
            ' and enabled. The project item comes from SilaDimensionTags.WorkOrderProjectItemId,
            ' with an empty name when that returns zero or less.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso line.ProjectID = 0 AndAlso colProjectName.Visible AndAlso QaidProjectName.Enabled Then
                Dim projectId = CLng(OBJ.ToDec(dt.Rows(0)("ProjectID")))
                If projectId > 0 Then
                    line.ProjectID = projectId
                    line.ProjectName = SilaDimensionUi.ProjectName(projectId)
                    Dim projectItemId = SilaDimensionTags.WorkOrderProjectItemId(line.GarmetraAmalID)
                    line.ProjectItemID = projectItemId
                    line.ProjectItemName = If(projectItemId > 0, SilaDimensionUi.ProjectItemName(projectItemId), "")
                End If
            End If

            ' When the line has no account, both the account and the cost center come from the
            ' work order, so the order's cost center replaces one already chosen on the line.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso line.TreeID = 0 Then
                line.TreeID = CLng(OBJ.ToDec(dt.Rows(0)("TreeID")))
                line.TreeName = Convert.ToString(OBJ.GetValue("SELECT TreeNum+'-'+TreeName AS TreeName FROM TblTree WHERE TreeID=" & line.TreeID, "TreeName"))
                line.TreeCostID = CLng(OBJ.ToDec(dt.Rows(0)("TreeCostID")))
                line.TreeCostName = Convert.ToString(OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & line.TreeCostID, "TreeCostName"))
            End If
        End Sub

        ''' <summary>
        ''' Resets the focused lookup cell on the current line and returns True only when something
        ''' was cleared. A False result lets the caller handle the key in its normal way.
        ''' </summary>
        Private Function QaidQuickClearLookupCell() As Boolean
            If Not QaidQuickCanEdit() Then Return False

            Dim line = QaidQuickCurrentLine()
            Dim column = GridView1.FocusedColumn
            If line Is Nothing OrElse column Is Nothing Then Return False

            ' Clearing the account also drops the party and the pending control account, because a
            ' party has no meaning without one.
            If Object.ReferenceEquals(column, colTreeName) Then
                line.TreeID = 0
                line.TreeName = ""
                line.TreeParentName = ""
                line.PartyID = 0
                line.PartyName = ""
                line.PendingControlTreeID = 0
                Return True
            End If

            ' Clearing the party keeps PendingControlTreeID and shows the control account name
            ' again, so the party lookup can be reopened on the same control account.
            If Object.ReferenceEquals(column, colPartyName) Then
                If line.PendingControlTreeID <= 0 Then Return False
                line.TreeID = 0
                line.TreeName = line.TreeParentName
                line.PartyID = 0
                line.PartyName = ""
                Return True
            End If

            If Object.ReferenceEquals(column, colTreeCostName) Then
                line.TreeCostID = 0
                line.TreeCostName = ""
                Return True
            End If

            If Object.ReferenceEquals(column, colProjectName) Then
                If Not QaidProjectName.Enabled Then Return False
                line.ProjectID = 0
                line.ProjectName = ""
                line.ProjectItemID = 0
                line.ProjectItemName = ""
                Return True
            End If

            If Object.ReferenceEquals(column, colProjectItemName) Then
                If Not QaidProjectName.Enabled Then Return False
                line.ProjectItemID = 0
                line.ProjectItemName = ""
                Return True
            End If

            ' The currency cell is never left empty: it returns to the default currency at rate 1.
            If Object.ReferenceEquals(column, colCurrName) Then
                line.CurrID = QaidQuickDefaultCurrencyID()
                line.CurrSarf = 1D
                line.CurrName = QaidQuickCurrencyDisplay(QaidQuickDefaultCurrencyName(), line.CurrSarf)
                Return True
            End If

            If Object.ReferenceEquals(column, colGarmetraAmalName) Then
                line.GarmetraAmalID = 0
                line.GarmetraAmalName = ""
                line.GarmetraAmalState = 0
                line.GarmetraAmalHarakaType = -1
                Return True
            End If

            ' The date is cleared only while no editor is open, so an open date editor is left
            ' alone.
            If Object.ReferenceEquals(column, colLineDate) Then
                If GridView1.ActiveEditor IsNot Nothing Then Return False
                line.LineDate = Nothing
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Fills the line's amount from the account's TreeMelsavel. When the line has no account,
        ''' the account picker opens first. If the line still has no account after that, the method
        ''' returns True without touching the amounts.
        ''' </summary>
        Private Function QaidQuickHandleControlEnter(e As System.Windows.Forms.KeyEventArgs) As Boolean
            If Not QaidQuickCanEdit() Then Return False

            Dim line = QaidQuickCurrentLine()
            If line Is Nothing Then line = QaidQuickEnsureEntryDraft()

            Dim column = GridView1.FocusedColumn
            If line.TreeID <= 0 Then QaidQuickOpenLookup(colTreeName, True)
            If line.TreeID <= 0 Then Return True

            ' The focused amount column decides the side. Otherwise the sign decides: TreeMelsavel
            ' 250 fills Currda 250, and -250 fills Currma 250. Zero outside the amount columns
            ' changes nothing.
            Dim raseed = OBJ.ToDec(OBJ.GetValue("SELECT TreeMelsavel FROM TblTree WHERE TreeID=" & line.TreeID, "TreeMelsavel"))
            If column Is colCurrma OrElse column Is colma Then
                line.Currma = Math.Abs(raseed)
                line.Currda = 0D
            ElseIf column Is colCurrda OrElse column Is colda Then
                line.Currda = Math.Abs(raseed)
                line.Currma = 0D
            ElseIf raseed > 0D Then
                line.Currda = Math.Abs(raseed)
                line.Currma = 0D
            ElseIf raseed < 0D Then
                line.Currma = Math.Abs(raseed)
                line.Currda = 0D
            End If

            VelratoQaidLineValidator.Normalize(line, QaidQuickValidationContext())
            QaidQuickRefreshTotals()
            ' Focus stays on the column that had it, or goes to Currma when no column was focused.
            ' The key is marked handled so the grid does not also act on it.
            QaidQuickFocusLine(line, If(column, colCurrma), True)
            e.Handled = True
            e.SuppressKeyPress = True
            Return True
        End Function

        ''' <summary>
        ''' Fills the current line with the amount that balances the entry, taken from the
        ''' AlfarqAlmaly text. A difference of zero returns True and changes nothing. A CurrSarf of
        ''' 0 is treated as 1 so the division cannot fail.
        ''' </summary>
        Friend Function QaidQuickHandleBalanceShortcut(e As System.Windows.Forms.KeyEventArgs) As Boolean
            If Not QaidQuickCanEdit() Then Return False

            Dim line = QaidQuickCurrentLine()
            If line Is Nothing Then line = QaidQuickEnsureEntryDraft()
            Dim raseed = OBJ.ToDec(AlfarqAlmaly.Text)
            If raseed = 0D Then Return True
            If line.CurrSarf = 0D Then line.CurrSarf = 1D

            ' The difference is converted to line currency, and its sign picks the side. For
            ' example, -300 at rate 1.5 gives Currma 200, and +300 at the same rate gives Currda
            ' 200.
            If raseed < 0D Then
                line.Currma = CDec(Math.Abs(raseed / line.CurrSarf))
                line.Currda = 0D
            Else
                line.Currda = CDec(Math.Abs(raseed / line.CurrSarf))
                line.Currma = 0D
            End If

            ' When the line has no account, the account picker opens first. If the user still
            ' picks no account, the line is only refreshed in the totals and is not saved.
            If line.TreeID <= 0 Then QaidQuickOpenLookup(colTreeName, False)
            If line.TreeID > 0 Then
                Dim saveResult = QaidQuickSaveLine(line, True, True)
                ' A save that succeeds moves to a new entry line, and an incomplete save focuses
                ' the first issue from Currma. Any other status only refreshes the totals.
                If saveResult.Status = SilaQaidLineSaveStatus.Saved Then
                    QaidQuickMoveToNewEntry()
                ElseIf saveResult.Status = SilaQaidLineSaveStatus.Incomplete Then
                    QaidQuickFocusSaveIssue(line, saveResult, colCurrma)
                End If
            End If

            QaidQuickRefreshTotals()
            e.Handled = True
            e.SuppressKeyPress = True
            Return True
        End Function

End Class
