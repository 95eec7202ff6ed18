' Holds the hospital service invoice form's logic for the pay method, the financial lock, and
' cash/card settlement. ApplyHospitalFinancialLockUi asks VelratoHospitalFinancialLock for the
' invoice's lock state and sets the lock marker and the Save/Delete buttons from it.
' DonDocumentLable_Click, also reached by right-clicking Save, toggles the linked journal's
' reviewed state and then reloads the invoice. PromptHospitalSettlementCore opens FrmSadad to
' split the paid amount into cash and card and leaves the result in the HospitalSettlement*
' fields. The snapshot helpers read and compare saved invoice columns so callers can tell whether
' a row changed.
Imports DevExpress.XtraEditors

Partial Public Class FrmSickFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Maps the pay method to 0 for cash, 1 for deferred and 2 for card. SelectedIndex is used
    ''' first. When the index is outside 0–2, the trimmed EditValue text is matched against the
    ''' Arabic labels instead. Returns -1 if neither matches.
    ''' </summary>
    Private Function CurrentPayMethodValue() As Integer
        Select Case PayMethod.SelectedIndex
            Case 0
                Return 0
            Case 1
                Return 1
            Case 2
                Return 2
        End Select

        Select Case If(PayMethod.EditValue, "").ToString().Trim()
            Case "آجل"
                Return 1
            Case "بطاقة"
                Return 2
            Case "نقدي"
                Return 0
        End Select

        Return -1
    End Function

    ''' <summary>
    ''' The financial lock marker falls back to DonDocumentLable, so the lock UI code can set its
    ''' Text, ToolTip and Visible without a null check.
    ''' </summary>
    Private Sub EnsureHospitalFinancialLockMarker()
        If HospitalFinancialLockMarker Is Nothing Then
            HospitalFinancialLockMarker = DonDocumentLable
        End If
    End Sub

    ''' <summary>
    ''' Clicking the lock badge behaves as if the marker itself was clicked.
    ''' </summary>
    Private Sub StateLockBadgeClick(sender As Object, e As EventArgs)
        If HospitalFinancialLockMarker IsNot Nothing Then
            HospitalFinancialLockMarker.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Bails out while the form is closing, because the lock lookup and the control writes would
    ''' then run against disposed controls.
    ''' </summary>
    Private Sub ApplyHospitalFinancialLockUi()
        If IsDisposed OrElse Disposing Then Return

        EnsureHospitalFinancialLockMarker()

        ' An unsaved invoice (ID 0) or an unknown document type has nothing to lock, so the
        ' markers are hidden and editing is allowed. Only BtnSave is re-enabled in this branch,
        ' and that is skipped in deletion recovery mode.
        If OBJ.ToDec(FatoraID.Text) = 0 OrElse CLng(OBJ.ToDec(DocumentType_Sheet)) = 0 Then
            HospitalFinancialLockBlocksEditing = False
            StateVerifiedLock.Visible = False
            HospitalFinancialLockMarker.Visible = False
            If Not MedicalDeletionRecoveryMode Then
                BtnSave.Enabled = True
            End If
            Return
        End If

        ' Both ID values pass through OBJ.ToDec and are then converted to Long. A null transaction
        ' argument is passed.
        Dim lockResult As VelratoHospitalFinancialLock.LockResult =
            VelratoHospitalFinancialLock.EvaluateForDocument(OBJ.SQLconn, Nothing,
                CLng(DocumentType_Sheet), CLng(OBJ.ToDec(FatoraID.Text)))

        ' The verified badge appears only for a confirmed lock. Whether editing is blocked is
        ' decided separately for the current user from the same result.
        StateVerifiedLock.Visible = (lockResult.State = VelratoHospitalFinancialLock.LockState.Locked)
        HospitalFinancialLockBlocksEditing = VelratoHospitalFinancialLock.BlocksEditingForUser(CLng(OBJ.ToDec(User)),
            lockResult)

        If lockResult.State = VelratoHospitalFinancialLock.LockState.Locked Then
            HospitalFinancialLockMarker.Text = "مستند مقفـل !!"
            HospitalFinancialLockMarker.ToolTip =
                "قـيـد مـراجـع — الـمـسـتـنـد مـقـفـل مـالـيـاً. اضغط لإلغاء المراجعة وفك القفل"
            HospitalFinancialLockMarker.Visible = True
        ElseIf lockResult.State = VelratoHospitalFinancialLock.LockState.LockedUnknown Then
            HospitalFinancialLockMarker.Text = "تعذّر التحقق !!"
            HospitalFinancialLockMarker.ToolTip = "تعـذّر الـتـحـقـق مـن الـقـيـد — الـحـفـظ والـحـذف مـوقـوفـان"
            HospitalFinancialLockMarker.Visible = True
        Else
            HospitalFinancialLockMarker.Visible = False
        End If

        ' A blocking lock always disables Save and Delete. Otherwise they are re-enabled, except
        ' in deletion recovery mode, where their current state is left alone.
        If HospitalFinancialLockBlocksEditing Then
            BtnSave.Enabled = False
            BtnDelete.Enabled = False
        ElseIf Not MedicalDeletionRecoveryMode Then
            BtnSave.Enabled = True
            BtnDelete.Enabled = True
        End If
    End Sub

    Private Sub BtnSave_MouseDown(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles BtnSave.MouseDown
        ' A right-click on Save is a shortcut for the review/lock toggle. It runs with null sender
        ' and args.
        If e.Button = MouseButtons.Right Then DonDocumentLable_Click(Nothing, Nothing)
    End Sub

    Private Sub DonDocumentLable_Click(sender As System.Object, e As System.EventArgs) Handles DonDocumentLable.Click
        ' Order mode, doctor users and unsaved invoices cannot toggle review. These return
        ' silently, before any permission message.
        If MedicalOrderMode Then Return
        If MedicalFinancialVisibility.IsDoctorUser() Then Return
        If OBJ.ToDec(FatoraID.Text) = 0 Then Return

        ' A first coarse check: with a user row loaded, holding neither the lock nor the unlock
        ' permission rejects the request right away. With no user row, permissions are not
        ' checked.
        If IsNothing(UserDr) = False AndAlso _
           SilaPermissionEvaluator.CanLockDocument("hospital.invoice.lock") = False AndAlso _
           SilaPermissionEvaluator.CanLockDocument("hospital.invoice.unlock") = False Then
            XtraMessageBox.Show("عذرًا... لا تملك صلاحية «قفل وفتح» هذا النوع من المستندات.", "رسـالة",
                                 Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            Return
        End If

        ' The journal entry is found through the invoice's TblKhedma row. A missing or empty
        ' QaidID comes back from ToDec as 0 and stops the toggle.
        Dim QaidID As Object = OBJ.ToDec(OBJ.GetValue("SELECT QaidID FROM TblKhedma WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text), "QaidID"))

        If QaidID = 0 Then XtraMessageBox.Show("لا يوجد قيد مرتبط بهذه الفاتورة", "رسـالة", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning) : Return

        Dim QaidDon As Object = OBJ.ToDec(OBJ.GetValue("SELECT QaidDon FROM TblQaidNo WHERE QaidID=" & QaidID, "QaidDon"))
        ' LockActionFor turns the current QaidDon flag into the action that comes next. That
        ' action, lower-cased, becomes the suffix of the permission key, e.g.
        ' "hospital.invoice.unlock" when the string is "Unlock".
        Dim nextState As String = VelratoDocumentStateAction.LockActionFor(CLng(QaidDon))
        If IsNothing(UserDr) = False AndAlso _
           SilaPermissionEvaluator.CanLockDocument("hospital.invoice." & nextState.ToLowerInvariant()) = False Then
            XtraMessageBox.Show("عذرًا... لا تملك صلاحية «" & If(nextState = "Unlock", "فتح القفل", "قفل وفتح") & "» هذا النوع من المستندات.",
                                 "رسـالة",
                                 Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            Return
        End If

        ' QaidDon = 1 is treated as already reviewed, so the confirmation asks to cancel the
        ' review. Any other value asks to review and lock.
        Dim Msg As String = If(QaidDon = 1, "إلغـاء مـراجـعـة الحركة", "مـراجـعـة وقفل الحركة")
        If XtraMessageBox.Show("هـل تريد تأكيد " & Msg & " للمستند المعروض ؟", "رسـالة", Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Question) = DialogResult.No Then
            Return
        End If

        Dim JournalMsg As String = ""
        ' The toggle returns the new reviewed state, or a negative value on failure with an
        ' optional message in JournalMsg. The 5000 argument is passed through unchanged.
        Dim newState As Integer = VelratoHospitalFinancialScope.TryToggleJournalReviewed(OBJ.SQLconn, CLng(QaidID), 5000, JournalMsg)
        If newState < 0 Then
            XtraMessageBox.Show(If(JournalMsg.Trim = "", "تعذر تبديل مراجعة القيد الآن", JournalMsg),
                                 "رسـالة", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            Return
        End If
        ' The history text is rebuilt from the state actually returned, not from the earlier
        ' guess, so the log shows the real outcome.
        Msg = If(newState = 1, "مـراجـعـة وقفل الحركة", "إلغـاء مـراجـعـة الحركة")

        SetUserHistory(0, 0, Msg, Msg & " [ فاتورة خدمة ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]   عند الساعة: " & Now & " ")
        ' Reloads the invoice through its key handler so the form shows the new lock state.
        FatoraID_KeyDown(Nothing, Nothing)
    End Sub

    Private Function PromptHospitalSettlement() As Boolean
        ' Plain new-invoice call: no edit context and no stored split.
        Return PromptHospitalSettlementCore(False, 0D, 0L, False, 0D, 0D, 0D)
    End Function

    Private Function PromptHospitalSettlementCore(Optional editContext As Boolean = False,
                                                  Optional storedCardAmount As Decimal = 0D,
                                                  Optional storedCardTreeID As Long = 0L,
                                                  Optional storedSplitKnown As Boolean = False,
                                                  Optional originalTotal As Decimal = 0D,
                                                  Optional originalPaid As Decimal = 0D,
                                                  Optional originalDiscount As Decimal = 0D) As Boolean
        ' Settlement fields are cleared first. Every early exit therefore leaves
        ' HospitalSettlementApplied False, and the caller keeps the totals already on the form.
        HospitalSettlementApplied = False
        HospitalSettlementCashAmount = 0D
        HospitalSettlementCardAmount = 0D
        HospitalSettlementCardTreeID = 0

        If MedicalOrderMode Then Return True
        ' Deferred invoices never open the settlement screen. Card invoices skip it only when new.
        ' Preliminary bookings and order mode also skip it and count as success.
        If CurrentPayMethodValue() = 1 Then Return True
        If CurrentPayMethodValue() = 2 AndAlso Not editContext Then Return True
        If visit_type.Text = "حجز مبدئي" Then Return True

        Dim cardPrefillAmount As Decimal = 0D
        Dim cardPrefillTreeID As Long = 0L
        Dim cardPrefillUnavailable As Boolean = False

        If editContext Then
            ' When the saved split is known, it prefills the card part. For an older card invoice
            ' with no saved split, the whole paid amount is offered as card against the account
            ' that could be resolved.
            If storedSplitKnown Then
                cardPrefillAmount = storedCardAmount
                cardPrefillTreeID = storedCardTreeID
            ElseIf CurrentPayMethodValue() = 2 Then
                Dim resolveError As String = ""
                cardPrefillTreeID = ResolveHistoricCardPrefillAccount(CLng(OBJ.ToDec(FatoraID.Text)), resolveError)
                If resolveError <> "" Then
                    XtraMessageBox.Show(resolveError, "خــطــأ",
                                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
                ' No resolvable account leaves card prefill at 0. The user is warned, and the
                ' dialog result is later required to name both a card amount and an account.
                cardPrefillUnavailable = (cardPrefillTreeID <= 0)
                If cardPrefillUnavailable Then
                    XtraMessageBox.Show(
                        "لا توجد تفصيلة سداد أو حساب تحصيل مؤكد لهذه الفاتورة البطاقية القديمة. اختر حساب البطاقة ومبلغها صراحةً داخل شاشة السداد قبل الحفظ.",
                        "مراجعة السداد التاريخي",
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    cardPrefillAmount = Math.Max(OBJ.ToDec(total_almadfo.Text), 0D)
                End If
            End If

            ' Card prefill is capped at the paid total. For example, a stored card of 120 against
            ' 100 paid becomes 100, so cash shows 0.
            If cardPrefillAmount > OBJ.ToDec(total_almadfo.Text) Then
                cardPrefillAmount = CDec(OBJ.ToDec(total_almadfo.Text))
            End If
        End If

        Using frmsadad As New FrmSadad
        frmsadad.HospitalEscapeCancels = True
        frmsadad.CurrFatoraTotal.Text = OBJ.ToDec(total.Text, "n3")
        frmsadad.CurrFatoraAlkhasm.Text = OBJ.ToDec(alkhasm.Text, "n3")
        frmsadad.CurrFatoraAlsafy.Text = OBJ.ToDec(OBJ.ToDec(total.Text) - OBJ.ToDec(alkhasm.Text), "n3")
        ' Cash is shown as paid minus card prefill, never below zero. For example, 100 paid with
        ' 30 on card shows 70 cash and 30 card.
        frmsadad.CurrFatoraAlmadfo.Text = OBJ.ToDec(Math.Max(OBJ.ToDec(total_almadfo.Text) - cardPrefillAmount, 0D), "n3")
        frmsadad.CurrFatoraAlmadfoCard.Text = OBJ.ToDec(cardPrefillAmount, "n3")

        ' Card account precedence is: prefill, then the user's CardKhazenaID, then TreeDr's
        ' TreeID_HospitalVisa if that column exists, then TreeID_CardKhazena. Once the
        ' HospitalVisa column exists, its value is used even when it is 0. After an unavailable
        ' prefill, the account defaults are skipped so the user must pick one.
        Dim initialCardTreeID As Long = 0L
        If cardPrefillTreeID <> 0 Then
            initialCardTreeID = cardPrefillTreeID
        ElseIf Not cardPrefillUnavailable AndAlso IsNothing(UserDr) = False AndAlso OBJ.ToDec(UserDr("CardKhazenaID")) <> 0 Then
            initialCardTreeID = OBJ.ToDec(UserDr("CardKhazenaID"))
        ElseIf Not cardPrefillUnavailable AndAlso IsNothing(TreeDr) = False AndAlso TreeDr.Table.Columns.Contains("TreeID_HospitalVisa") Then
            initialCardTreeID = OBJ.ToDec(TreeDr("TreeID_HospitalVisa"))
        ElseIf Not cardPrefillUnavailable AndAlso IsNothing(TreeDr) = False Then
            initialCardTreeID = OBJ.ToDec(TreeDr("TreeID_CardKhazena"))
        End If
        If initialCardTreeID <> 0 Then
            frmsadad.TreeID_Card.Text = initialCardTreeID.ToString(Globalization.CultureInfo.InvariantCulture)
            frmsadad.TreeName_Card.Text = OBJ.GetValue("SELECT (TreeNum + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=" & initialCardTreeID, "TreeName")
        End If

        ' Both DialogResult.OK and SadadOK are required. Escape cancels because
        ' HospitalEscapeCancels is set.
        If frmsadad.ShowDialog <> DialogResult.OK OrElse frmsadad.SadadOK = False Then
            XtraMessageBox.Show("تم إلغـاء عملية الـسـداد. لـم يـتـم الـحـفـظ", "رسـالة",
                               Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            Return False
        End If

        Dim cashAmount As Object = OBJ.ToDec(frmsadad.CurrFatoraAlmadfo.Text)
        Dim cardAmount As Object = OBJ.ToDec(frmsadad.CurrFatoraAlmadfoCard.Text)
        Dim cardTreeID As Long = OBJ.ToDec(frmsadad.TreeID_Card.Text)

        ' An older card invoice without a resolvable account cannot be re-saved until the dialog
        ' gives a positive card amount and a card account.
        If cardPrefillUnavailable AndAlso (cardAmount <= 0 OrElse cardTreeID <= 0) Then
            XtraMessageBox.Show(
                "لا يمكن إعادة حفظ فاتورة البطاقة التاريخية دون تصنيف مبلغ البطاقة واختيار حسابها صراحةً",
                "مراجعة السداد التاريخي",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If cashAmount < 0 OrElse cardAmount < 0 Then
            XtraMessageBox.Show("لا يمكن حفظ قيم سداد سالبة", "خــطــأ",
                               Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            Return False
        End If

        If cardAmount > 0 AndAlso cardTreeID = 0 Then
            XtraMessageBox.Show("لا يمكن حفظ مبلغ البطاقة بدون اختيار حساب البطاقة", "خــطــأ",
                               Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            Return False
        End If

        Dim cashDiscountAmount As Object = OBJ.ToDec(frmsadad.CurrFatoraAlkhasm.Text)

        ' Holds true only when an older, unsplit invoice comes back exactly as prefilled: cash,
        ' card, account, discount, total and paid all match within 0.0005. Example: originalPaid
        ' 100 with card prefill 100 expects cash 0 and card 100 on the same account.
        Dim historicSplitUnchanged As Object = editContext AndAlso Not storedSplitKnown AndAlso Not cardPrefillUnavailable AndAlso
           Math.Abs(cashAmount - Math.Max(originalPaid - cardPrefillAmount, 0D)) < 0.0005D AndAlso
           Math.Abs(cardAmount - cardPrefillAmount) < 0.0005D AndAlso
           (cardAmount = 0D OrElse cardTreeID = cardPrefillTreeID) AndAlso
           (Math.Abs(cashDiscountAmount - originalDiscount) < 0.0005D AndAlso Math.Abs(OBJ.ToDec(total.Text) - originalTotal) < 0.0005D) AndAlso
           Math.Abs(OBJ.ToDec(total_almadfo.Text) - originalPaid) < 0.0005D

        ' Any other change to an older split must be confirmed as a new split. The default button
        ' is No.
        If editContext AndAlso Not storedSplitKnown AndAlso Not historicSplitUnchanged AndAlso Not cardPrefillUnavailable AndAlso
           DevExpress.XtraEditors.XtraMessageBox.Show(
               "توزيع السداد التاريخي لهذه الفاتورة غير محفوظ. هل تؤكد اعتماد توزيع النقد والبطاقة الظاهر الآن كتوزيع جديد؟",
               "تأكيد تصنيف السداد",
               MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
            Return False
        End If

        ' The discount entered in the dialog is written back to the form even when the split is
        ' left as it was.
        If Math.Abs(cashDiscountAmount - OBJ.ToDec(alkhasm.Text)) > 0 Then alkhasm.Text = OBJ.ToDec(cashDiscountAmount, "n3")

        ' An unchanged historical split returns without marking a settlement, so the stored
        ' payment rows are not rewritten.
        If historicSplitUnchanged Then
            Return True
        End If

        HospitalSettlementCashAmount = CDec(cashAmount)
        HospitalSettlementCardAmount = CDec(cardAmount)
        HospitalSettlementCardTreeID = cardTreeID
        HospitalSettlementApplied = True

        ' The paid total becomes cash plus card, so it matches the split now held in the
        ' settlement fields.
        total_almadfo.Text = OBJ.ToDec(cashAmount + cardAmount, "n3")
        Return True
        End Using
    End Function

    Private Function ResolveHistoricCardPrefillAccount(fatoraID As Long, ByRef reviewError As String) As Long
        reviewError = ""

        ' The legacy resolver is tried first, using the form's journal ID. The TreeDr columns are
        ' used only if it found nothing and reported no error. An error leaves the result 0, and
        ' the message is returned to the caller.
        Dim cardTreeID As Long = ResolveLegacyCardCollectionAccount(fatoraID, CDec(OBJ.ToDec(QaidID.Text)), reviewError)
        If cardTreeID = 0 AndAlso reviewError = "" AndAlso TreeDr IsNot Nothing Then
            If TreeDr.Table.Columns.Contains("TreeID_HospitalVisa") Then
                cardTreeID = OBJ.ToDec(TreeDr("TreeID_HospitalVisa"))
            End If
            If cardTreeID = 0 AndAlso TreeDr.Table.Columns.Contains("TreeID_CardKhazena") Then
                cardTreeID = OBJ.ToDec(TreeDr("TreeID_CardKhazena"))
            End If
        End If

        Return cardTreeID
    End Function

    ''' <summary>
    ''' Two unknown splits count as unchanged. Otherwise amounts are compared within 0.0005, and
    ''' card accounts must match exactly.
    ''' </summary>
    Private Function HospitalSettlementSplitChanged(before As VelratoHospitalSettlement.SettlementSplit,
                                                    after As VelratoHospitalSettlement.SettlementSplit) As Boolean
        If before.SplitKnown <> after.SplitKnown Then Return True
        If Not before.SplitKnown Then Return False
        If Math.Abs(before.CashAmount - after.CashAmount) > 0.0005D Then Return True
        If Math.Abs(before.CardAmount - after.CardAmount) > 0.0005D Then Return True
        Return before.CardTreeID <> after.CardTreeID
    End Function

    ''' <summary>
    ''' Reads the saved, non-deleted invoice row with a parameterised query. Anything other than
    ''' exactly one row, or any exception, returns Nothing with readError set rather than throwing.
    ''' </summary>
    Private Function ReadHospitalInvoiceSaveSnapshot(invoiceID As Long, ByRef readError As String) As DataRow
        readError = ""

        Try
            Dim snapshotTable As New DataTable()
            Using cmd As New SqlClient.SqlCommand(
                "SELECT TOP(1) Total, TotalAlmadfo, Alkhasm, EsalNo, QaidID, ShiftID, PayMethod " &
                "FROM TblKhedma WHERE FatoraID=@id AND ISNULL(Del,0)<>1",
                OBJ.SQLconn)
                cmd.Parameters.AddWithValue("@id", invoiceID)
                Using adp As New SqlClient.SqlDataAdapter(cmd)
                    adp.Fill(snapshotTable)
                End Using
            End Using

            If snapshotTable.Rows.Count <> 1 Then
                readError = "invoice row not found"
                Return Nothing
            End If

            Return snapshotTable.Rows(0)
        Catch ex As Exception
            readError = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A missing row on either side counts as changed. Columns are compared with Object.Equals, so
    ''' two DBNull values compare as equal.
    ''' </summary>
    Private Function HospitalInvoiceSaveSnapshotChanged(before As DataRow, after As DataRow) As Boolean
        If before Is Nothing OrElse after Is Nothing Then Return True

        Dim compareColumns As String() = {"Total", "TotalAlmadfo", "Alkhasm", "EsalNo", "QaidID", "ShiftID", "PayMethod"}
        For Each columnName As String In compareColumns
            If Not Object.Equals(before(columnName), after(columnName)) Then
                Return True
            End If
        Next
        Return False
    End Function

End Class
