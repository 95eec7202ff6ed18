' Event handlers that reload the account/party search grid after a sub-ledger setup change, a
' "more results" request, a search-text edit or Enter, or the creation of a new party or account.
' Paging is reset before each full reload, while "more results" instead continues each source from
' its saved next offset and marks the reload as an appended page. Every awaited refresh is
' followed by an IsFormUnavailable check, because the form may be gone by the time it returns.
' Cancelled searches are swallowed silently, and other failures are shown only while the form is
' still available.
Imports DevExpress.XtraEditors
Imports DevExpress.Utils

Partial Public Class FrmSearchTree
    Inherits XtraForm

    Private Async Sub LinkSubLedgerSetup_HyperlinkClick(sender As Object, e As HyperlinkClickEventArgs) Handles LinkSubLedgerSetup.HyperlinkClick
        If Not SearchCompanyUnchanged() Then
            Exit Sub
        End If
        ' The setup dialog opens only if the current search company is unchanged and this
        ' permission check passes.
        If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarSubLedgerSetup", False) Then
            Exit Sub
        End If
        Using frm As New FrmSubLedgerSetup
            frm.ShowDialog(Me)
        End Using
        ' The flag is cleared so that EnsureSubLedgerScope resolves again, since the dialog may
        ' have changed the sub-ledger setup.
        _subLedgerResolved = False
        EnsureSubLedgerScope()
        ResetSearchPaging()
        Try
            Await RefreshCurrentGridAsync(True)
        Catch ex As OperationCanceledException
        Catch ex As Exception
            If IsFormUnavailable() Then
                Exit Sub
            End If
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSearchTree.LinkSubLedgerSetup_HyperlinkClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Async Sub BtnMoreResults_Click(sender As Object, e As EventArgs) Handles BtnMoreResults.Click
        Await LoadMoreResultsAsync()
    End Sub

    Private Async Function LoadMoreResultsAsync() As Task
        If IsFormUnavailable() Then Exit Function
        ' The focused row is captured so that the user's position can be restored after the extra
        ' rows arrive.
        Dim currentHandle As Integer = GridView1.FocusedRowHandle
        ' Continue each source from its OWN position — a symmetric +1
        ' would let the faster source drown the other's rows under a burst.
        _accountPageOffset = _nextAccountPageOffset
        ' Account and party sources each resume from their own next offset rather than a shared
        ' counter.
        _partyPageOffset = _nextPartyPageOffset
        _appendPage = True
        ' The button is disabled to block repeat clicks during the load, and this method
        ' re-enables it only on a non-cancellation failure.
        BtnMoreResults.Enabled = False
        Try
            Await RefreshCurrentGridAsync(True)
            If IsFormUnavailable() Then Exit Function
            GridView1.FocusedRowHandle = currentHandle
        Catch ex As OperationCanceledException
        Catch ex As Exception
            If Not IsFormUnavailable() Then
                BtnMoreResults.Enabled = True
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSearchTree.LoadMoreResultsAsync", Me, ex.Message, MessageBoxIcon.Warning, "")
            End If
        End Try
    End Function

    Private Async Sub TxtSearch_EditValueChanged(sender As Object, e As EventArgs) Handles TxtSearch.EditValueChanged
        ' Edits made before the form has finished loading trigger nothing, not even a paging
        ' reset.
        If Me.FormLoadOk Then
            ResetSearchPaging()
            ' Search-as-you-type runs only when this program setting equals 1; otherwise the
            ' search waits for Enter in TxtSearch_KeyDown.
            If ProgDr("SearchWithOutEnter") = 1 Then
                Try
                    Await SearchTreeAsync(True)
                Catch ex As OperationCanceledException
                    ' The next edit or Enter owns the cancelled search.
                Catch ex As ObjectDisposedException
                    ' Runtime host teardown raced the awaited search; there is
                    ' no live form or grid left to alert.
                Catch ex As Exception
                    If Not IsFormUnavailable() Then
                        FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSearchTree.TxtSearch_EditValueChanged", Me, ex.Message, MessageBoxIcon.Warning, "")
                    End If
                End Try
            End If
            ' The control may have been disposed during the awaited search, so the Tag is cleared
            ' only while it still exists.
            If Not TxtSearch Is Nothing AndAlso Not TxtSearch.IsDisposed Then
                TxtSearch.Tag = ""
            End If
        End If
    End Sub

    Private Async Sub TxtSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtSearch.KeyDown
        If e.KeyCode = Keys.Enter Then
            Try
                Await SearchTreeAsync(False)
            Catch ex As OperationCanceledException
                ' The next edit or Enter owns the cancelled search.
            Catch ex As ObjectDisposedException
                ' The user can press Enter as the form is making the final
                ' runtime disposal; the search has no live host left to serve.
            Catch ex As Exception
                If Not IsFormUnavailable() Then
                    FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSearchTree.TxtSearch_KeyDown", Me, ex.Message, MessageBoxIcon.Warning, "")
                End If
            End Try
        End If
    End Sub

    Private Async Sub BtnAddTreeName_Click(sender As Object, e As EventArgs) Handles BtnAddTreeName.Click
        Dim createdTreeId As Long = 0
        ' The party dialog is used only when parties are allowed, the form is not limited to
        ' financial accounts, and the party link service is active.
        If Me.AllowParties AndAlso Not Me.FinancialAccountsOnly AndAlso VelratoPartyLinkService.Active() Then
            Using partyForm As New FrmParty With {
                .PresetName = Me.TxtSearch.Text,
                .ReturnSavedPartyOnSave = True,
                .EntryPermission = Me.PickerPartyAddPermission()}
                ' A party counts as created only on OK with a positive ID. It is stored negated,
                ' so party 42 is located as -42 in the TreeID column.
                If partyForm.ShowDialog(Me) = DialogResult.OK AndAlso partyForm.SavedPartyID > 0 Then
                    Me.TxtSearch.Text = partyForm.PartyName.Text
                    createdTreeId = -partyForm.SavedPartyID
                End If
            End Using
        Else
            Dim createdId As Long
            Dim targetSubLedger As SilaSubLedgerControl = SelectedSubLedgerControl()
            ' Without a party dialog, a new party is created under the selected sub-ledger if one
            ' is selected; otherwise a plain account is created.
            If targetSubLedger IsNot Nothing Then
                createdId = CreatePartyUnder(Me, targetSubLedger, Me.TxtSearch.Text)
            Else
                createdId = CreateAccount(Me, Me.TxtSearch.Text)
            End If
            If createdId > 0 Then
                ' The saved name is read back from TblTree so that the search text matches what
                ' was stored, not what was typed.
                Dim createdName As DataTable = OBJ.GetDataTable("SELECT TreeName FROM TblTree WHERE TreeID=" & createdId)
                If createdName IsNot Nothing AndAlso createdName.Rows.Count > 0 Then
                    Me.TxtSearch.Text = Convert.ToString(createdName.Rows(0).Item(0))
                End If
                createdTreeId = createdId
            End If
        End If
        ' The creation dialogs are modal, so the form may have become unavailable before the
        ' refresh starts.
        If IsFormUnavailable() Then Exit Sub
        ResetSearchPaging()
        Try
            Await RefreshCurrentGridAsync(True)
        Catch ex As OperationCanceledException
            Exit Sub
        Catch ex As Exception
            If Not IsFormUnavailable() Then
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSearchTree.BtnAddTreeName_Click", Me, ex.Message, MessageBoxIcon.Warning, "")
            End If
            Exit Sub
        End Try
        If IsFormUnavailable() Then Exit Sub
        If createdTreeId <> 0 Then
            ' A zero ID means nothing was created. A negative handle means the new row is not
            ' among the loaded rows, so focus stays put.
            Dim rowHandle As Integer = GridView1.LocateByValue(colTreeID.FieldName, createdTreeId)
            If rowHandle >= 0 Then
                GridView1.FocusedRowHandle = rowHandle
            End If
        End If
        ' Focus returns to the search box with its text selected, so the next keystrokes replace
        ' it.
        TxtSearch.Select()
        TxtSearch.SelectAll()
    End Sub
End Class
