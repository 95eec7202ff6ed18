' Implements the receipt form's delete, new-receipt, print-check and journal double-click
' handlers, all reading the loaded receipt from EsalID.Text and QaidID.Text and the sheet and form
' type from DocumentType_Sheet and FormType_Number. Delete runs its guards in a fixed order:
' deferral, branch refusals, empty id, permission, then confirmation. Only after those does it
' soft-delete the receipt and its journal rows. If none of those updates failed, it unlinks
' dependent receipts, records history, refreshes settlements and reloads the form. New-receipt
' resets the controls inside a loading scope with the programmatic-update flag raised, then fills
' in the default cost centers and currency. The print helpers choose the balance line and recheck
' that a captured snapshot still matches this form, company and user.
Imports DevExpress.XtraEditors

Partial Public Class FrmEsal
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BtnDelete_Click(sender As System.Object, e As System.EventArgs) Handles BtnDelete.Click
        ' DeferWhileFastSaving receives a lambda that repeats this same click; when it returns
        ' True, the click stops here instead of running now.
        If DeferWhileFastSaving(Sub() BtnDelete_Click(sender, e)) Then Exit Sub
        ' Both branch refusals run before the empty-id check, so they also see a zero id.
        If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseSeededDocument(Me, SilaBranchHeader.Receipt, OBJ.ToDec(EsalID.Text, Nothing), DocumentType_Sheet, True) Then Exit Sub
        If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseAnsweredDocument(Me, SilaBranchHeader.Receipt, OBJ.ToDec(EsalID.Text, Nothing), DocumentType_Sheet, True) Then Exit Sub


        ' A zero receipt id ends the delete silently, with no message.
        If OBJ.ToDec(EsalID.Text, Nothing) = 0 Then
            Exit Sub
        End If

        If Not SilaPermissionEvaluator.CanExecuteReceipt(FormType_Number, "Delete", True) Then
            XtraMessageBox.Show("عذرًا... ليست لديك صلاحية حذف هذا الإيصال.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If XtraMessageBox.Show("هـل تريد تأكيد حذف الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
            Exit Sub
        End If

        ' This is a soft delete: the row is flagged Del=1 and stamped with the user, date and
        ' time. Matching on DocumentType as well leaves any receipt with the same EsalID under
        ' another sheet type untouched.
        Dim SQLTxt As String = "UPDATE TblEsal SET Del=1, DeleteUser=" & User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE EsalID=" & OBJ.ToDec(EsalID.Text, Nothing) & " AND DocumentType=" & DocumentType_Sheet & ""
        ' ERR collects the returned text of all three updates. All three run even if an earlier
        ' one fails, and any non-blank text counts as failure.
        ERR = OBJ.SqlCommand(SQLTxt, False)

        ' The receipt's journal header and its lines are flagged deleted by the same QaidID.
        ERR += OBJ.SqlCommand("UPDATE TblQaid SET Del=1 WHERE QaidID=" & OBJ.ToDec(QaidID.Text, Nothing), False)
        ERR += OBJ.SqlCommand("UPDATE TblQaidNo SET Del=1 WHERE QaidID=" & OBJ.ToDec(QaidID.Text, Nothing), False)

        ' On failure, the unlinking, history, settlement refresh and reload below are all skipped.
        ' The updates that already succeeded stay applied.
        If ERR.Trim() <> "" Then
            FrmVelratoErrorDetails.ShowFailure(
                 "تعذر إكمال الحذف. أعد فتح المستند للتحقق من حالته وصلاحيتك قبل تكرار العملية.",
                 New InvalidOperationException(ERR),
                 "FrmEsal.BtnDelete_Click",
                 Me,
                 ERR,
                 "")
            Exit Sub
        End If

        ' Clears the driver link on other receipts that point at this receipt id and sheet type.
        ' This update's result is not added to ERR and is not checked.
        OBJ.SqlCommand("UPDATE  TblEsal SET EsalSarfWelvezoDriver=0, EsalSarfTypeWelvezoDriver=0 WHERE EsalSarfWelvezoDriver=" & OBJ.ToDec(EsalID.Text, Nothing) & " AND EsalSarfTypeWelvezoDriver=" & DocumentType_Sheet & " ", False)
        SetTreeMelsavelByQaid(OBJ.ToDec(QaidID.Text, Nothing))
        SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text, Nothing), "حذف إيصال", "حذف [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(EsalID.Text, Nothing) & " ]  عند الساعة:  " & Now & "  ")
        ' Settlement changes are computed while EsalID.Text still holds the deleted id. The note
        ' is shown only after the reload at 48.
        Dim settlementChanges As List(Of VelratoInvoiceSettlementStatus.SettlementChange) =
            VelratoInvoiceSettlementStatus.RefreshForReceiptCommitted(OBJ.ToDec(EsalID.Text, Nothing), DocumentType_Sheet, True, Nothing)
        EsalID_KeyDown(Nothing, Nothing, True)
        ShowSettlementNote(settlementChanges)
        TempFatoraID = 0
    End Sub

    Private Sub BtnNew_Click(sender As System.Object, e As System.EventArgs) Handles BtnNew.Click
        ' The deleted-document display is reset before the deferral and permission checks, so it
        ' is cleared even when the click goes no further.
        SilaDeletedDocumentUi.Apply(Me, False)

        ' Deferral is bypassed while IsLoadingEsal is set, so calls made during a receipt load run
        ' immediately.
        If Not IsLoadingEsal AndAlso DeferWhileFastSaving(Sub() BtnNew_Click(sender, e)) Then Exit Sub

        ' The create permission is checked only when e is not Nothing, so calls passing Nothing
        ' skip the check and its prompt.
        If Not IsNothing(e) AndAlso Not SilaPermissionEvaluator.CanExecuteReceipt(FormType_Number, "Create", True) Then
            XtraMessageBox.Show("عذرًا... ليست لديك صلاحية إنشاء هذا الإيصال.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' The loading scope is disposed and the previous IsProgrammaticUpdate value is restored in
        ' Finally, even if a reset step throws. Restoring the old value rather than False keeps a
        ' nested call from clearing an outer caller's flag.
        Dim IsLoading As IDisposable = SaveStatus.BeginLoading()
        Dim previousProgrammaticUpdate As Boolean = IsProgrammaticUpdate
        IsProgrammaticUpdate = True
        Try
            OBJ.ClearControls(Me, "CLEAR")
            SilaDimensionUi.ResetDocumentBranch(BranchID, BranchName, _sheetBranchId)
            ClearReceiptPartySelection(True)
            ClearReceiptPartySelection(False)
            FocusReceiptStart()
            ' The save fields are blanked first, then the date and time are set to the current
            ' moment.
            SaveUser.Text = DBNull.Value.ToString
            SaveDate.Text = DBNull.Value.ToString
            SaveTime.Text = DBNull.Value.ToString

            DocumentType.Text = DocumentType_Sheet
            SaveDate.Text = Format(Now, SysDateFormat)
            SaveTime.Text = Format(Now, "HH:mm:ss")
            CurrEsalAlQema.Text = "0.000"

            ' Each side takes its own sheet default first, otherwise the user's non-zero
            ' TreeCostID. Example: ma default 5, da unset, user TreeCostID 3 gives ma=5 and da=3.
            ' With no sheet defaults at all, both sides take the user's value.
            If Sheet_EsalTreeCostID_ma <> Nothing Or Sheet_EsalTreeCostID_da <> Nothing Then
                If Sheet_EsalTreeCostID_ma <> Nothing Then
                    TreeCostID_ma.Text = Sheet_EsalTreeCostID_ma
                    TreeCostName_ma.Text = GetStaticTreeCostName(Sheet_EsalTreeCostID_ma)
                ElseIf Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("TreeCostID"), Nothing) <> 0 Then
                    TreeCostID_ma.Text = UserDr("TreeCostID")
                    TreeCostName_ma.Text = GetStaticTreeCostName(UserDr("TreeCostID"))
                End If

                If Sheet_EsalTreeCostID_da <> Nothing Then
                    TreeCostID_da.Text = Sheet_EsalTreeCostID_da
                    TreeCostName_da.Text = GetStaticTreeCostName(Sheet_EsalTreeCostID_da)
                ElseIf Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("TreeCostID"), Nothing) <> 0 Then
                    TreeCostID_da.Text = UserDr("TreeCostID")
                    TreeCostName_da.Text = GetStaticTreeCostName(UserDr("TreeCostID"))
                End If

            ElseIf Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("TreeCostID"), Nothing) <> 0 Then
                TreeCostID_da.Text = UserDr("TreeCostID")
                TreeCostID_ma.Text = UserDr("TreeCostID")
                Dim costName As String = GetStaticTreeCostName(UserDr("TreeCostID"))
                TreeCostName_da.Text = costName
                TreeCostName_ma.Text = costName
            End If

            ' The cost-center name editors are locked when the cost-center form is inaccessible or
            ' ChangeTreeCost is 0. With no UserDr, form access alone decides.
            If Not GlobalVariables.FormAccess("مراكز التكلفة", False) OrElse (Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("ChangeTreeCost"), Nothing) = 0) Then
                TreeCostName_da.Enabled = False
                TreeCostName_ma.Enabled = False
            Else
                TreeCostName_da.Enabled = True
                TreeCostName_ma.Enabled = True
            End If

            ' The sheet's driver setting wins over the program-wide HideTreeMelsavel and also
            ' switches to the Welvezo tab.
            If Sheet_ChEsalSarfDriver = 1 Then
                ChHideTreeMelsavel.Checked = True
                XtraTabControl1.SelectedTabPage = XtraTabPageWelvezo
            ElseIf ProgDr("HideTreeMelsavel") = 1 Then
                ChHideTreeMelsavel.Checked = True
            End If

            ' A sheet currency uses its stored rate, or 1, and locks the name editor. Otherwise
            ' the system currency is used at rate 1. The name shows the rate in n4, e.g. "… -
            ' 1.0000".
            If Sheet_EsalCurrID <> Nothing Then
                Dim CurrName As String = GetStaticCurrencyName(Sheet_EsalCurrID)
                CurrSarf.Text = OBJ.ToDec(StoredCurrencyRateOrOne(Sheet_EsalCurrID), "n4")
                Me.CurrName.Text = CurrName & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
                CurrID.Text = Sheet_EsalCurrID
                Me.CurrName.ReadOnly = True
            Else
                CurrSarf.Text = OBJ.ToDec(1, "n4")
                Me.CurrName.Text = SysCurrName & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
                CurrID.Text = SysCurrID
            End If
            GroupDefultCurrQema.Visible = False
            ' Called directly with Nothing arguments so the fields that depend on the currency are
            ' recomputed for the values just set.
            CurrID_EditValueChanged(Nothing, Nothing)
            GroupDefultCurrQema.Text = "القيمة بـ : " & SysCurrName

            DocumentDate.EditValue = Now.Date

            ' The admission number is prefilled only for hospital receipts of form type 8 that
            ' have a selected admission and are allowed to link it.
            If IsHospitalEsal AndAlso FormType_Number = 8 AndAlso SelectedEnterNo <> 0 AndAlso HospitalAdmissionLinkAllowed() Then
                EnterNo.Text = SelectedEnterNo
            End If

            GridControl1.DataSource = Nothing
            GridControl2.DataSource = Nothing

            BtnSave.Enabled = True
            BtnDelete.Enabled = True
            DeletedDocumentLable.Visible = False
            DonDocumentLable.Visible = False
            BtnWaithigEsalMesg.Visible = False

            SkipSetCurrSarf = False
            SkipSetNisba = False

        Finally
            IsProgrammaticUpdate = previousProgrammaticUpdate
            IsLoading.Dispose()
        End Try
        ' Reported only after the loading scope has closed, and never while an existing receipt is
        ' being loaded.
        If Not IsLoadingEsal Then SaveStatus.ReportNew()
    End Sub

    Private Sub ApplyReceiptBranchBalanceOutputPolicy(
            ByVal report As DevExpress.XtraReports.UI.XtraReport,
            ByVal balance As SilaScopedAccountBalanceResult,
            ByVal currencyName As String,
            ByVal hideBalance As Boolean)
        ' Passes no fallback, so the balance line prints only when a current, complete balance is
        ' available.
        ApplyReceiptBranchBalanceOutputPolicyWithFallback(report, balance, currencyName, hideBalance, Nothing)
    End Sub

    Private Sub ApplyReceiptBranchBalanceOutputPolicyWithFallback(
            ByVal report As DevExpress.XtraReports.UI.XtraReport,
            ByVal balance As SilaScopedAccountBalanceResult,
            ByVal currencyName As String,
            ByVal hideBalance As Boolean,
            ByVal fallbackAmount As Decimal?)
        If report Is Nothing Then
            Throw New ArgumentNullException(NameOf(report))
        End If

        ' A balance counts as current only if it is not hidden, present, complete and passes
        ' IsCurrent.
        Dim hasCurrentBalance As Boolean =
            Not hideBalance _
            AndAlso balance IsNot Nothing _
            AndAlso balance.IsComplete _
            AndAlso SilaScopedAccountBalance.IsCurrent(balance)
        Dim hasFallback As Boolean = fallbackAmount.HasValue

        ' hideBalance hides the line even when a fallback amount exists.
        If hideBalance OrElse (Not hasCurrentBalance AndAlso Not hasFallback) Then
            VelratoCustomerPrintFields.HideUnavailableBalance(report)
            Exit Sub
        End If

        ' Zero or positive means owed by the party and is shown in red. Negative means owed to
        ' them and is shown in green. Example: -12.5 prints "-12.500" with the second wording,
        ' keeping its sign.
        Dim Blns As Decimal = If(hasCurrentBalance, balance.Amount.Value, fallbackAmount.Value)
        Dim RecTreeMelsavel As String = If(Blns >= 0, "الرصيد عليكـم عند طباعة الإيصال : [ ", "الرصيد لـكـم عند طباعة الإيصال : [ ") _
            & Blns.ToString("n3") & " ] " & currencyName
        ' Only a live balance gets a branch prefix; a fallback amount prints without one.
        Dim BranchName As String = If(hasCurrentBalance, SilaScopedAccountBalance.PrintBranchName(balance), "")
        If BranchName <> "" Then
            BranchName &= " — "
        End If
        report.Parameters("LblTreeMelsavel").Value = BranchName & RecTreeMelsavel

        ' The search includes nested controls. If the label is missing, the parameter is still set
        ' but the color is left unchanged.
        Dim label = TryCast(report.FindControl("XrLblTreeMelsavel", True), DevExpress.XtraReports.UI.XRLabel)
        If label Is Nothing Then
            Exit Sub
        End If
        label.ForeColor = If(Blns >= 0, System.Drawing.Color.Red, System.Drawing.Color.Green)
    End Sub

    Private Function ReceiptPrintSnapshotAllowed(
            ByVal table As DataTable,
            ByVal receiptID As Long,
            ByVal sheetID As Long,
            ByVal receiptType As Long,
            ByVal userNo As Long,
            ByVal sourceConnection As String) As Boolean
        ' The snapshot must be exactly one row and the form must not be disposed.
        If IsDisposed OrElse table Is Nothing OrElse table.Rows.Count <> 1 Then
            Return False
        End If
        ' The snapshot's user, receipt id, sheet id and receipt type must all equal the form's
        ' current values, so a print prepared for another receipt or user is refused.
        If CLng(User) <> userNo OrElse
           OBJ.ToDec(EsalID.Text, Nothing) <> receiptID OrElse
           OBJ.ToDec(DocumentType_Sheet, Nothing) <> sheetID OrElse
           CLng(FormType_Number) <> receiptType Then
            Return False
        End If
        ' An ordinal comparison with the current company source rejects snapshots taken under a
        ' different company connection.
        If String.IsNullOrWhiteSpace(sourceConnection) OrElse
           Not String.Equals(sourceConnection, VelratoReadOnlyDataLoader.CaptureCompanySource(), StringComparison.Ordinal) Then
            Return False
        End If

        Dim context As VelratoPermissionContext = Nothing
        If Not VelratoReceiptPrintRecordContext.TryCreate(
            table.Rows(0), receiptID, sheetID, receiptType, context) Then
            Return False
        End If
        ' Permission is rechecked against the Print key, using a context built from the snapshot
        ' row.
        Return SilaPermissionEvaluator.Evaluate(
            SilaPermissionCatalog.ReceiptPermissionKey(receiptType, "Print"),
            context, False).ExecuteAllowed
    End Function

    Private Sub QaidID_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles QaidID.DoubleClick
        ' Users whose BarQaidMaly is 0 are refused; with no UserDr, the check is skipped.
        If Not IsNothing(UserDr) AndAlso UserDr("BarQaidMaly") = 0 Then
            XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If OBJ.ToDec(QaidID.Text, Nothing) <> 0 Then
            Dim FormRep As New FrmQaidMaly
            FormRep.SelectedQaidID = OBJ.ToDec(QaidID.Text, Nothing) : FormRep.MinimizeBox = False
            ' The journal form is opened modally with sheet and form type 11 and disposed once it
            ' closes.
            FormRep.DocumentType_Sheet = 11 : FormRep.FormType_Number = 11
            FormRep.ShowDialog() : FormRep.Dispose()
            ' When User converts to 0, the user is prompted for a journal number after the dialog
            ' closes. A cancelled or empty answer leaves QaidID unchanged.
            If OBJ.ToDec(User, Nothing) = 0 Then
                Dim Pass As String = XtraInputBox.Show("الـرجـاء إدخـال رقـم القيد...", "رقم القيد", "")
                If IsNothing(Pass) OrElse Pass = "" Then
                    Exit Sub
                End If
                QaidID.Text = OBJ.ToDec(Pass, Nothing)
            End If
        End If
    End Sub
End Class
