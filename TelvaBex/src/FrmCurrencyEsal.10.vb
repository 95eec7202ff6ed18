' Keeps the amount, rate, total and cost text boxes of the _ma and _da sides of FrmCurrencyEsal in
' step as the user types, and turns parties picked in FrmSearchTree into posting accounts.
' FormType_Number picks the live side: 19 drives _ma and calls FollowPurchaseCashFromCounter, 20
' drives _da and calls FollowSaleCashFromCounter. The TextChanged handlers share the
' SkipSetCurrSarf flag: a handler acting on focused input raises it before writing other fields,
' so their handlers return at once, and clears it in Finally. Leave handlers evaluate typed text
' through CalcQema and round it. AcceptPendingParty stores pending parties, ValidatePendingParties
' checks them and ResolvePendingParties turns them into accounts, the last two running _ma before
' _da.
Imports DevExpress.XtraEditors
Imports System.Globalization

Partial Public Class FrmCurrencyEsal
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Runs when CurrEsalAlQema_da loses focus, whatever the handler name says. It rounds the typed
    ''' value to three decimals. On form 19 it copies EsalAlQema_ma into EsalAlQema_da and derives
    ''' the _da rate as total over amount, through CurrencyRateOrOne; for example, 150 over 100
    ''' gives 1.5000. Form 20 only refreshes the sale cash.
    ''' </summary>
    Private Sub EsalAlQema_da_Leave(sender As Object, e As EventArgs) Handles CurrEsalAlQema_da.Leave
        Dim txtEdit As DevExpress.XtraEditors.TextEdit = TryCast(sender, DevExpress.XtraEditors.TextEdit)
        If IsNothing(txtEdit) Then Exit Sub
        txtEdit.Text = OBJ.ToDec(CalcQema(txtEdit.Text.Trim), "n3")

        If FormType_Number = 19 Then
            Me.EsalAlQema_da.Text = Me.EsalAlQema_ma.Text
            ' A zero amount is skipped, so no division is tried and the rate keeps its old value.
            If OBJ.ToDec(CurrEsalAlQema_da.Text) <> 0 Then
                Dim CurrSarf As Object = OBJ.ToDec(OBJ.ToDec(EsalAlQema_da.Text) / OBJ.ToDec(CurrEsalAlQema_da.Text), "n4")
                If CurrSarf <> 0 Then
                    CurrSarf_da.Text = CurrencyRateOrOne(CurrID_da.Text, CurrSarf)
                End If
            End If

            SyncCurrNameRateText(CurrName_da, CurrSarf_da)

        ElseIf FormType_Number = 20 Then

            FollowSaleCashFromCounter()
        End If
    End Sub

    ''' <summary>
    ''' Selects the whole value on entry, so typing replaces it.
    ''' </summary>
    Private Sub da_Enter(sender As Object, e As EventArgs) Handles CurrEsalAlQema_da.Enter
        Dim da As TextEdit = TryCast(sender, TextEdit)
        da.Select()
        da.SelectAll()
    End Sub

    Private Sub EsalAlQema_KeyPress(sender As Object, e As KeyPressEventArgs) Handles CurrEsalAlQema_da.KeyPress
    End Sub

    ''' <summary>
    ''' Fills AlqemaText_da with the amount in words, or clears it on zero. The currency name is the
    ''' part of CurrName_da before the first hyphen.
    ''' </summary>
    Private Sub CurrEsalAlQema_da_TextChanged(sender As Object, e As EventArgs) Handles CurrEsalAlQema_da.TextChanged
        If SkipSetCurrSarf = True Then Exit Sub
        If OBJ.ToDec(CurrEsalAlQema_da.Text) = 0 Then
            AlqemaText_da.Text = ""
        Else
            AlqemaText_da.Text = OBJ.NumericStrings(OBJ.ToDec(CurrEsalAlQema_da.Text), CurrName_da.Text.Split("-")(0), "جزء")
        End If
        ' EsalAlQema_da is corrected only when it no longer equals amount times rate. Form 19
        ' copies the _ma total; form 20 recomputes it, for example 100 × 1.5 = 150.000. A zero
        ' rate leaves the total alone.
        If OBJ.ToDec(CurrSarf_da.Text) <> 0 Then
            If OBJ.ToDec(EsalAlQema_da.Text) <> OBJ.ToDec(CurrEsalAlQema_da.Text) * OBJ.ToDec(CurrSarf_da.Text) Then
                If FormType_Number = 19 Then
                    EsalAlQema_da.Text = EsalAlQema_ma.Text
                ElseIf FormType_Number = 20 Then
                    EsalAlQema_da.Text = OBJ.ToDec(OBJ.ToDec(CurrEsalAlQema_da.Text) * OBJ.ToDec(CurrSarf_da.Text), "n3")
                End If
            End If
        End If

        ' The cost total is recomputed on every change, even when the rate is zero.
        SumCurrCost_da.Text = OBJ.ToDec(OBJ.ToDec(CurrEsalAlQema_da.Text) * OBJ.ToDec(CurrCost_da.Text), "n3")
    End Sub

    Private Sub CurrCost_TextChanged(sender As Object, e As EventArgs) Handles CurrCost_da.TextChanged
        If SkipSetCurrSarf = True Then Exit Sub
        ' Compares before writing, so an unchanged product does not rewrite the field.
        If OBJ.ToDec(SumCurrCost_da.Text) <> OBJ.ToDec(CurrCost_da.Text) * OBJ.ToDec(CurrEsalAlQema_da.Text) Then
            SumCurrCost_da.Text = OBJ.ToDec(OBJ.ToDec(CurrCost_da.Text) * OBJ.ToDec(CurrEsalAlQema_da.Text), "n3")
        End If
    End Sub

    Private Sub CurrSarf_da_TextChanged(sender As Object, e As EventArgs) Handles CurrSarf_da.TextChanged
        If SkipSetCurrSarf = True Then Exit Sub
        If FormType_Number = 20 Then
            UpdateForeignRateHint()
        End If
        ' ContainsFocus limits the recalculation to a rate the user is typing. A rate written by
        ' code only refreshes the hint on form 20.
        If FormType_Number = 20 AndAlso CurrSarf_da.ContainsFocus Then
            ' Raised before the writes below, so the guarded TextChanged handlers they trigger
            ' return early instead of recomputing the rate back from the total.
            SkipSetCurrSarf = True
            Try
                If OBJ.ToDec(CurrSarf_da.Text) <> 0 Then
                    SyncCurrNameRateText(CurrName_da, CurrSarf_da)
                    EsalAlQema_da.Text = OBJ.ToDec(OBJ.ToDec(CurrEsalAlQema_da.Text) * OBJ.ToDec(CurrSarf_da.Text), "n3")
                    FollowSaleCashFromCounter()
                End If
            Finally
                ' Cleared in Finally, so an exception in the follow-up calls cannot leave every
                ' guarded handler disabled.
                SkipSetCurrSarf = False
            End Try
        End If
    End Sub

    Private Sub CurrSarf_da_Leave(sender As Object, e As EventArgs) Handles CurrSarf_da.Leave
        If FormType_Number <> 20 Then Exit Sub
        If CurrSarf_da.Text.Trim = "" Then Exit Sub
        ' Evaluates the entry with CalcQema and keeps four decimals. An empty box stays empty
        ' instead of becoming zero.
        CurrSarf_da.Text = OBJ.ToDec(CalcQema(CurrSarf_da.Text.Trim), "n4")
    End Sub

    Private Sub ForeignCounterEsalAlQema_da_TextChanged(sender As Object, e As EventArgs) Handles EsalAlQema_da.TextChanged
        If SkipSetCurrSarf = True Then Exit Sub
        If FormType_Number = 20 AndAlso EsalAlQema_da.ContainsFocus Then
            SkipSetCurrSarf = True
            Try
                ' Works the rate backwards from a total the user types: rate = total / amount, for
                ' example 150 / 100 = 1.5000. It is skipped for a zero or negative amount and for
                ' the system currency. A non-positive result is also discarded.
                If OBJ.ToDec(CurrEsalAlQema_da.Text) > 0 AndAlso Not IsSystemCurrency(CurrID_da.Text) Then
                    Dim qemat_asal As Object = OBJ.ToDec(OBJ.ToDec(EsalAlQema_da.Text) / OBJ.ToDec(CurrEsalAlQema_da.Text), "n4")
                    If OBJ.ToDec(qemat_asal) > 0 Then
                        CurrSarf_da.Text = qemat_asal
                        SyncCurrNameRateText(CurrName_da, CurrSarf_da)
                    End If
                End If
                ' The sale cash follows even when no new rate was set.
                FollowSaleCashFromCounter()
            Finally
                SkipSetCurrSarf = False
            End Try
        End If
    End Sub

    Private Sub ForeignCounterEsalAlQema_da_Leave(sender As Object, e As EventArgs) Handles EsalAlQema_da.Leave
        If FormType_Number <> 20 Then Exit Sub
        If EsalAlQema_da.Text.Trim = "" Then Exit Sub
        ' Totals are rounded to three decimals; rates elsewhere are rounded to four.
        EsalAlQema_da.Text = OBJ.ToDec(CalcQema(EsalAlQema_da.Text.Trim), "n3")
    End Sub

    Private Sub CurrSarf_ma_TextChanged(sender As Object, e As EventArgs) Handles CurrSarf_ma.TextChanged
        If SkipSetCurrSarf = True Then Exit Sub
        If FormType_Number = 19 Then
            UpdateForeignRateHint()
        End If
        If FormType_Number = 19 AndAlso CurrSarf_ma.ContainsFocus Then
            SkipSetCurrSarf = True
            Try
                If OBJ.ToDec(CurrSarf_ma.Text) <> 0 Then
                    SyncCurrNameRateText(CurrName_ma, CurrSarf_ma)
                    ' On form 19 the unit cost follows the rate, so CurrCost_ma and both totals
                    ' are rewritten under the guard. For example, amount 200 at rate 0.75 gives
                    ' EsalAlQema_ma and SumCurrCost_ma of 150.000.
                    CurrCost_ma.Text = OBJ.ToDec(CurrSarf_ma.Text, "n4")
                    EsalAlQema_ma.Text = OBJ.ToDec(OBJ.ToDec(CurrEsalAlQema_ma.Text) * OBJ.ToDec(CurrSarf_ma.Text), "n3")
                    SumCurrCost_ma.Text = OBJ.ToDec(OBJ.ToDec(CurrEsalAlQema_ma.Text) * OBJ.ToDec(CurrCost_ma.Text), "n3")
                    FollowPurchaseCashFromCounter()
                End If
            Finally
                SkipSetCurrSarf = False
            End Try
        End If
    End Sub

    Private Sub CurrSarf_ma_Leave(sender As Object, e As EventArgs) Handles CurrSarf_ma.Leave
        If FormType_Number <> 19 Then Exit Sub
        If CurrSarf_ma.Text.Trim = "" Then Exit Sub
        CurrSarf_ma.Text = OBJ.ToDec(CalcQema(CurrSarf_ma.Text.Trim), "n4")
    End Sub


    Private Sub ForeignCounterEsalAlQema_ma_TextChanged(sender As Object, e As EventArgs) Handles EsalAlQema_ma.TextChanged
        If SkipSetCurrSarf = True Then Exit Sub
        If FormType_Number = 19 AndAlso EsalAlQema_ma.ContainsFocus Then
            SkipSetCurrSarf = True
            Try
                If OBJ.ToDec(CurrEsalAlQema_ma.Text) > 0 AndAlso Not IsSystemCurrency(CurrID_ma.Text) Then
                    Dim qemat_asal As Object = OBJ.ToDec(OBJ.ToDec(EsalAlQema_ma.Text) / OBJ.ToDec(CurrEsalAlQema_ma.Text), "n4")
                    If OBJ.ToDec(qemat_asal) > 0 Then
                        CurrSarf_ma.Text = qemat_asal
                        SyncCurrNameRateText(CurrName_ma, CurrSarf_ma)
                    End If
                End If
                ' Cost and cost total are refreshed even when no rate was derived, using whatever
                ' rate CurrSarf_ma already holds.
                CurrCost_ma.Text = OBJ.ToDec(CurrSarf_ma.Text, "n4")
                SumCurrCost_ma.Text = OBJ.ToDec(OBJ.ToDec(CurrEsalAlQema_ma.Text) * OBJ.ToDec(CurrCost_ma.Text), "n3")
                FollowPurchaseCashFromCounter()
            Finally
                SkipSetCurrSarf = False
            End Try
        End If
    End Sub

    Private Sub ForeignCounterEsalAlQema_ma_Leave(sender As Object, e As EventArgs) Handles EsalAlQema_ma.Leave
        If FormType_Number <> 19 Then Exit Sub
        If EsalAlQema_ma.Text.Trim = "" Then Exit Sub
        EsalAlQema_ma.Text = OBJ.ToDec(CalcQema(EsalAlQema_ma.Text.Trim), "n3")
    End Sub

    ''' <summary>
    ''' Stores a party picked in FrmSearchTree; nothing happens unless both its party ID and control
    ''' tree ID are positive. The ID box is blanked and the name box shows the service's display
    ''' name. The entry goes to _pendingPartyMa when isDebitSide is set, otherwise to
    ''' _pendingPartyDa.
    ''' </summary>
    Private Sub AcceptPendingParty(picker As FrmSearchTree, idEdit As Control, nameEdit As Control, melsavelEdit As Control, isDebitSide As Boolean)
        If picker Is Nothing OrElse picker.SelectedPartyID <= 0 OrElse picker.SelectedControlTreeID <= 0 Then Exit Sub
        idEdit.Text = ""
        nameEdit.Text = VelratoPartyLinkService.PendingDisplayName(OBJ.SQLconn.ConnectionString, picker.SelectedControlTreeID, picker.SelectedPartyName)

        melsavelEdit.Text = CurrencyBranchBalanceText()
        ' AndAlso binds tighter than OrElse, so MobileNo clears for the isDebitSide side on form
        ' 19 or the other side on form 20.
        If isDebitSide AndAlso FormType_Number = 19 OrElse (Not isDebitSide) AndAlso FormType_Number = 20 Then
            MobileNo.Text = ""
        End If

        Dim pending As New PendingPartySide With {.PartyID = picker.SelectedPartyID,
                                                 .ControlTreeID = picker.SelectedControlTreeID,
                                                 .Name = nameEdit.Text.Trim()}
        If isDebitSide Then
            _pendingPartyMa = pending
        Else
            _pendingPartyDa = pending
        End If
    End Sub

    ''' <summary>
    ''' Returns the typed TreeID_ma when it is nonzero, otherwise the pending party's control tree,
    ''' otherwise 0.
    ''' </summary>
    Private Function RuleTreeIdMa() As Long
        If OBJ.ToDec(TreeID_ma.Text) <> 0 Then Return CLng(OBJ.ToDec(TreeID_ma.Text))
        If _pendingPartyMa IsNot Nothing Then Return _pendingPartyMa.ControlTreeID
        Return 0
    End Function

    ''' <summary>
    ''' Same order as RuleTreeIdMa, for the _da side.
    ''' </summary>
    Private Function RuleTreeIdDa() As Long
        If OBJ.ToDec(TreeID_da.Text) <> 0 Then Return CLng(OBJ.ToDec(TreeID_da.Text))
        If _pendingPartyDa IsNot Nothing Then Return _pendingPartyDa.ControlTreeID
        Return 0
    End Function

    ''' <summary>
    ''' Returns False only when a pending party is still in use and the link service is inactive.
    ''' The entry is dropped once the user types an ID or changes the name. If PeekPostingAccount
    ''' finds an account, its ID, name and balance replace the entry; otherwise the entry stays for
    ''' ResolvePendingSide.
    ''' </summary>
    Private Function ValidatePendingSide(ByRef pending As PendingPartySide,
                                         idEdit As Control, nameEdit As Control, melsavelEdit As Control) As Boolean
        If pending Is Nothing Then Return True
        If OBJ.ToDec(idEdit.Text) <> 0 OrElse nameEdit.Text.Trim <> pending.Name Then
            pending = Nothing
            Return True
        End If
        If Not VelratoPartyLinkService.Active() Then
            XtraMessageBox.Show("الأستاذ المساعد غير مفعّل الآن؛ اختر حسابًا من القائمة.", "رسـالة",
                                           MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Dim accId As Long = VelratoPartyLinkService.PeekPostingAccount(OBJ.SQLconn.ConnectionString, pending.PartyID, pending.ControlTreeID)
        If accId > 0 Then
            pending = Nothing
            idEdit.Text = accId.ToString(CultureInfo.InvariantCulture)
            nameEdit.Text = OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & accId, "TreeName")
            melsavelEdit.Text = CurrencyBranchBalanceText()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Stops after a failing _ma side, so the _da side is then neither checked nor filled.
    ''' </summary>
    Private Function ValidatePendingParties() As Boolean
        If Not ValidatePendingSide(_pendingPartyMa, TreeID_ma, TreeName_ma, TreeMelsavel_ma) Then Return False
        Return ValidatePendingSide(_pendingPartyDa, TreeID_da, TreeName_da, TreeMelsavel_da)
    End Function

    ''' <summary>
    ''' The pending entry is cleared before resolving, so a side the user has since changed is
    ''' simply dropped. On any exception the snapshot is put back so a later call can retry, the
    ''' error is shown, and False is returned.
    ''' </summary>
    Private Function ResolvePendingSide(ByRef pending As PendingPartySide,
                                        idEdit As Control, nameEdit As Control) As Boolean
        If pending Is Nothing Then Return True
        Dim snap As PendingPartySide = pending
        pending = Nothing
        If OBJ.ToDec(idEdit.Text) <> 0 OrElse nameEdit.Text.Trim <> snap.Name Then Return True
        Try
            Dim accId As Long = VelratoPartyLinkService.ResolvePostingAccount(OBJ.SQLconn.ConnectionString, snap.PartyID, snap.ControlTreeID, "", VelratoPartyLinkService.CurrentUserNumber())
            idEdit.Text = accId.ToString(CultureInfo.InvariantCulture)
            nameEdit.Text = OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & accId, "TreeName")
            Return True
        Catch ex As Exception
            pending = snap
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmCurrencyEsal.ResolvePendingSide", Me, ex.Message, MessageBoxIcon.Warning, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A failure on _ma leaves _da untouched, with its pending entry still set.
    ''' </summary>
    Private Function ResolvePendingParties() As Boolean
        If Not ResolvePendingSide(_pendingPartyMa, TreeID_ma, TreeName_ma) Then Return False
        Return ResolvePendingSide(_pendingPartyDa, TreeID_da, TreeName_da)
    End Function

End Class
