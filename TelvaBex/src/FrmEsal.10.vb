' Saves the receipt shown on the form. A long chain of guards comes first: branch refusal,
' lifecycle lock, permissions, shift, required parties and amounts, distinct accounts, driver
' data, project budget, cost centers, customer limits and account nature. Each guard shows a
' message and returns early. The form fields are then normalized, and the receipt is either
' inserted as a new row or updated in place under an edit lock. Journal entries, the invoice link
' and settlement status follow, after which the form redisplays the receipt. Form-level state is
' shared with other members and read or cleared here: pending parties, TempFatora values and the
' selected driver booking.
Imports DevExpress.XtraEditors

Partial Public Class FrmEsal
    Inherits XtraForm

#Region "الحفظ"


    ''' <summary>
    ''' The handler can be re-entered with the same arguments through DeferWhileFastSaving. When e
    ''' is Nothing, the edit confirmation on the update path is skipped.
    ''' </summary>
    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        ' Set only on the update path. The Finally block disposes it, so the edit lock is released
        ' on every early Return and on any exception.
        Dim editLock As IDisposable = Nothing
        Try
            ' A fast save may already be running. In that case this handler is queued to run again
            ' later with the same arguments, and nothing else happens now.
            If DeferWhileFastSaving(Sub() BtnSave_Click(sender, e)) Then Return

            ' REFUSE semantics for multi-branch seed-protected documents.
            If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseSeededDocument(Me, SilaBranchHeader.Receipt, CLng(OBJ.ToDec(EsalID.Text, Nothing)), DocumentType_Sheet) Then
                Return
            End If
            ' Answered documents are refused the same way as seeded ones. Both refusal checks
            ' apply only when the database is a branch database.
            If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseAnsweredDocument(Me, SilaBranchHeader.Receipt, CLng(OBJ.ToDec(EsalID.Text, Nothing)), DocumentType_Sheet) Then
                Return
            End If

            ' CanEdit receives the receipt ID, the wait state, whether the done label is visible
            ' and the form type. When it returns False, the user is told to suspend and unlock the
            ' document first.
            If Not SilaReceiptLifecycle.CanEdit(CLng(OBJ.ToDec(EsalID.Text, Nothing)), CLng(OBJ.ToDec(DocumentWait.Text, Nothing)), DonDocumentLable.Visible, FormType_Number) Then
                XtraMessageBox.Show(Me, "علّق المستند وفك قفله قبل تعديله، وتأكد من صلاحية التعديل.", "حالة المستند", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            ' The action name depends on whether the ID is zero (a new receipt) and on the wait
            ' state. The message wording uses the create verb only when the action is "Create".
            Dim workflowAction As String = VelratoDocumentStateAction.EditActionFor(OBJ.ToDec(EsalID.Text, Nothing) = 0, OBJ.ToDec(DocumentWait.Text, Nothing))
            If Not SilaPermissionEvaluator.CanExecuteReceipt(FormType_Number, workflowAction, True) Then
                XtraMessageBox.Show("عذرًا... ليست لديك صلاحية " & If(workflowAction = "Create", "إنشاء", "تعديل") & " هذا الإيصال.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            ' An ID of zero means a new receipt, which uses the new-shift preparation; existing
            ' receipts use their own variant. If either returns False, the save stops.
            If OBJ.ToDec(EsalID.Text, Nothing) = 0 Then
                If Not PrepareShiftForSave() Then Return
            Else
                If Not PrepareShiftForExistingReceiptSave() Then Return
            End If

            ' Approve permission is checked only when a user row exists. When UserDr is Nothing,
            ' this guard passes.
            If Not IsNothing(UserDr) AndAlso Not SilaPermissionEvaluator.CanExecuteReceipt(FormType_Number, "Approve", False) Then XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return

            If Not ValidatePendingParties() Then Return

            ' A side counts as filled when its TreeID is nonzero or a pending party waits to be
            ' created for it. The amount and discount must not both be zero; for example, amount 0
            ' with discount 5 passes.
            If ((OBJ.ToDec(TreeID_da.Text, Nothing) = 0 AndAlso _pendingPartyDa Is Nothing) Or (OBJ.ToDec(TreeID_ma.Text, Nothing) = 0 AndAlso _pendingPartyMa Is Nothing)) Or (OBJ.ToDec(CurrEsalAlQema.Text, Nothing) = 0 And OBJ.ToDec(CurrEsalAlkhasm.Text, Nothing) = 0) Then XtraMessageBox.Show("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return


            ' Choosing the same account on both sides is refused only when the two cost centers
            ' are also equal. Different cost centers let it through.
            If IsSameReceiptAccount() AndAlso OBJ.ToDec(TreeCostID_da.Text, Nothing) = OBJ.ToDec(TreeCostID_ma.Text, Nothing) Then
                XtraMessageBox.Show("لا يمكن إختـيار نفس الحساب في الإيصـال", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            ' In driver-payment mode, both the net amount and the city must be nonzero.
            If Sheet_ChEsalSarfDriver = 1 Then
                If OBJ.ToDec(WelvezoSafy.Text, Nothing) = 0 Or OBJ.ToDec(WelvezoNaqlCityID.Text, Nothing) = 0 Then XtraMessageBox.Show("الرجـاء التأكد من إدخال كافة البيانات السائق", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
            End If

            ' A project is demanded if either rule account requires one. The budget check then
            ' uses the local amount EsalAlQema together with the document type and ID.
            If Not SilaDimensionUi.EnsureRequiredProjectForAny(New Long() {RuleTreeIdMa(), RuleTreeIdDa()}, ProjectID, ProjectName, ProjectItemID) Then
                Return
            End If
            If Not SilaDimensionUi.ConfirmProjectItemBudget(Me, ProjectItemID, RuleTreeIdMa(), RuleTreeIdDa(),
                                               CDec(OBJ.ToDec(EsalAlQema.Text, Nothing)), 0D,
                                               CLng(OBJ.ToDec(DocumentType_Sheet, Nothing)), CLng(OBJ.ToDec(EsalID.Text, Nothing))) Then
                Return
            End If

            ' This applies when the EnterTreeCost setting is 1 and either cost center is empty.
            ' Users without access to the cost-center form, or with ChangeTreeCost 0, are refused.
            ' Other users are offered the picker and re-checked after picking. Answering No lets
            ' the save continue without cost centers.
            If OBJ.ToDec(ProgDr("EnterTreeCost"), Nothing) = 1 And (OBJ.ToDec(TreeCostID_da.Text, Nothing) = 0 Or OBJ.ToDec(TreeCostID_ma.Text, Nothing) = 0) Then
                If FormAccess("مراكز التكلفة", False) = False OrElse Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("ChangeTreeCost"), Nothing) = 0 Then
                    XtraMessageBox.Show("الرجـاء إختـيار مراكز التكلفة أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                Else
                    If XtraMessageBox.Show("هل تريد إختـيار مركز التكلفة أولا ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        TreeCostName_da_ButtonClick(Nothing, Nothing)
                        If OBJ.ToDec(ProgDr("EnterTreeCost"), Nothing) = 1 And (OBJ.ToDec(TreeCostID_da.Text, Nothing) = 0 Or OBJ.ToDec(TreeCostID_ma.Text, Nothing) = 0) Then Return
                    End If
                End If
            End If


            ' Each amount box is rewritten with its parsed numeric value, so the row writes below
            ' read normalized numbers rather than raw input.
            CurrEsalAlQema.Text = OBJ.ToDec(CurrEsalAlQema.Text, Nothing)
            CurrEsalAlkhasm.Text = OBJ.ToDec(CurrEsalAlkhasm.Text, Nothing)
            EsalAlQema.Text = OBJ.ToDec(EsalAlQema.Text, Nothing)
            EsalAlkhasm.Text = OBJ.ToDec(EsalAlkhasm.Text, Nothing)
            CurrID.Text = OBJ.ToDec(CurrID.Text, Nothing)

            ' A blank or zero SaveUser is filled with the current user. New receipts overwrite it
            ' again later anyway.
            If OBJ.ToDec(SaveUser.Text, Nothing) = 0 Then SaveUser.Text = User
            'أقصي قيمة للرصيد من حساب العميل
            If FormType_Number = 8 Then
                ' The limit is converted by dividing by the rate in CurrSarf. Example: limit -1000
                ' at rate 4 gives -250. A balance of 100 minus an amount of 400 is -300, which is
                ' below -250, so the limit is exceeded.
                If OBJ.ToDec(TreeID_da.Text, Nothing) <> 0 AndAlso OBJ.ToDec(CustomerMaxMelsavel.Text, Nothing) <> 0 Then
                    Dim Dolar_CustomerMaxMelsavel As Object = OBJ.ToDec(CustomerMaxMelsavel.Text, Nothing) / OBJ.ToDec(CurrSarf.Text, Nothing)
                    ' For type 8 the amount is taken off the balance; only a negative limit is a
                    ' floor, exceeded when the result falls below the converted limit.
                    If Dolar_CustomerMaxMelsavel < 0 AndAlso (ReceiptBusinessBalance(False) - OBJ.ToDec(CurrEsalAlQema.Text, Nothing)) < Dolar_CustomerMaxMelsavel Then
                        ' SkipMaxMelsavel = 0 refuses outright. No user row, or a nonzero flag, only
                        ' asks for confirmation.
                        If Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("SkipMaxMelsavel"), Nothing) = 0 Then
                            XtraMessageBox.Show("لقد تجاوز هذا الحساب سقـف التعامل, الرجاء التأكد", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
                        Else
                            If XtraMessageBox.Show("لقد تجاوز هذا الحساب سقـف التعامل, هل تريد الإستمرار ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Return
                        End If
                    End If
                End If
                ' In restaurant mode, the credit-side account may sit under the customer root
                ' account. Any resulting balance below zero then counts as over the limit. The
                ' same SkipMaxMelsavel rule decides between refusing and asking.
                If OBJ.ToDec(ProgDr("SystemEdit_Resturant"), Nothing) = 1 AndAlso ParentTreeIdForRules(TreeID_da, _pendingPartyDa) = OBJ.ToDec(TreeDr("TreeID_Customer"), Nothing) AndAlso (ReceiptBusinessBalance(False) - OBJ.ToDec(CurrEsalAlQema.Text, Nothing)) < 0 Then
                    If Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("SkipMaxMelsavel"), Nothing) = 0 Then
                        XtraMessageBox.Show("لقد تجاوز هذا الإيـصال سقـف قـيمة, الرجاء التأكد", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
                    Else
                        If XtraMessageBox.Show("لقد تجاوز هذا الإيـصال سقـف قـيمة, هل تريد الإستمرار ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Return
                    End If
                End If
            ElseIf FormType_Number = 9 Then
                ' Form type 9 adds the amount to the debit-side balance and compares the result
                ' with the converted limit. Unlike type 8, the sign of the limit is not checked.
                ' Example: limit 2000 at rate 2 gives 1000. A balance of 900 plus 200 is 1100,
                ' which is over.
                If OBJ.ToDec(TreeID_ma.Text, Nothing) <> 0 AndAlso OBJ.ToDec(CustomerMaxMelsavel.Text, Nothing) <> 0 Then
                    Dim Dolar_CustomerMaxMelsavel As Object = OBJ.ToDec(CustomerMaxMelsavel.Text, Nothing) / OBJ.ToDec(CurrSarf.Text, Nothing)
                    If (ReceiptBusinessBalance(True) + OBJ.ToDec(CurrEsalAlQema.Text, Nothing)) > (Dolar_CustomerMaxMelsavel) Then
                        If Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("SkipMaxMelsavel"), Nothing) = 0 Then
                            XtraMessageBox.Show("لقد تجاوز هذا الحساب سقـف التعامل, الرجاء التأكد", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
                        Else
                            If XtraMessageBox.Show("لقد تجاوز هذا الحساب سقـف التعامل, هل تريد الإستمرار ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Return
                        End If
                    End If
                End If
                ' This is the restaurant-mode counterpart for type 9. When the debit-side parent
                ' is the customer root, any positive resulting balance is over the limit.
                If OBJ.ToDec(ProgDr("SystemEdit_Resturant"), Nothing) = 1 AndAlso ParentTreeIdForRules(TreeID_ma, _pendingPartyMa) = OBJ.ToDec(TreeDr("TreeID_Customer"), Nothing) AndAlso (ReceiptBusinessBalance(True) + OBJ.ToDec(CurrEsalAlQema.Text, Nothing)) > 0 Then
                    If Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("SkipMaxMelsavel"), Nothing) = 0 Then
                        XtraMessageBox.Show("لقد تجاوز هذا الإيـصال سقـف قـيمة, الرجاء التأكد", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
                    Else
                        If XtraMessageBox.Show("لقد تجاوز هذا الإيـصال سقـف قـيمة, هل تريد الإستمرار ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Return
                    End If
                End If
            End If

            ' The nature check runs only for users whose AllowSkipTreeNature is 0. A pending party
            ' with no ID yet has no TblTree row, so it is treated as allowed (1). Otherwise the
            ' debit account's IsMa and the credit account's IsDa are read, and a zero in either
            ' blocks the save.
            If Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("AllowSkipTreeNature"), Nothing) = 0 Then
                Dim TreeMa As Object
                If _pendingPartyMa IsNot Nothing AndAlso OBJ.ToDec(TreeID_ma.Text, Nothing) = 0 Then
                    TreeMa = 1D
                Else
                    TreeMa = OBJ.ToDec(OBJ.GetValue("SELECT IsMa FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_ma.Text, Nothing), "IsMa"), Nothing)
                End If
                Dim TreeDa As Object
                If _pendingPartyDa IsNot Nothing AndAlso OBJ.ToDec(TreeID_da.Text, Nothing) = 0 Then
                    TreeDa = 1D
                Else
                    TreeDa = OBJ.ToDec(OBJ.GetValue("SELECT IsDa FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_da.Text, Nothing), "IsDa"), Nothing)
                End If
                If TreeMa = 0 Then XtraMessageBox.Show("طبيعة هذا الحساب دائنة لايمكن إنشاء هذا القيد, الرجاء التأكد", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
                If TreeDa = 0 Then XtraMessageBox.Show("طبيعة هذا الحساب مدينة لايمكن إنشاء هذا القيد, الرجاء التأكد", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return
            End If

            ' The delete flag is captured before Del is cleared, so the history entry can record
            ' an undelete. Clearing it makes the saved row active. New receipts also start with
            ' DocumentWait 0.
            Dim WasDeleted As Boolean = OBJ.ToDec(Del.Text, Nothing) = 1
            Del.Text = 0
            If OBJ.ToDec(EsalID.Text, Nothing) = 0 Then DocumentWait.Text = 0

            ' For driver payments, the note is rebuilt from the selected booking. Booking type 0
            ' lists the load as a bag count. Type 1 lists the weight card, load, price, total,
            ' percentage and net.
            If FormType_Number = 9 And Sheet_ChEsalSarfDriver = 1 Then
                If SelectedWelvezoHajezType = 0 Then
                    Dim WelvezoNote As String = "دفع مستحقات نقل عن: " & TempNote &
                        vbNewLine & "اسم السائق: " & WelvezoDriverName.Text &
                        " | الحمولة: " & SelectedWelvezoHajezKmia & " كيس" &
                        " | الفاتورة: " & WelvezoFatoraNo.Text &
                        " | العنوان: " & WelvezoNaqlCityName.Text
                    EsalNote.Text = WelvezoNote
                ElseIf SelectedWelvezoHajezType = 1 Then
                    Dim WelvezoNote As String = "دفع مستحقات نقل عن: " & TempNote &
                        vbNewLine & "اسم السائق: " & WelvezoDriverName.Text &
                        " | بطاقة الوزن: " & WelvezoAlwaznCard.Text &
                        " | الحمولة: " & WelvezoHomola.Text &
                        " | الفاتورة: " & WelvezoFatoraNo.Text &
                        " | العنوان: " & WelvezoNaqlCityName.Text &
                        " | السعر: " & WelvezoNaqlListPrice.Text &
                        " | الإجمالي: " & WelvezoTotal.Text &
                        " | النسبة: " & WelvezoNisba.Text &
                        " | الصافي: " & WelvezoSafy.Text
                    EsalNote.Text = WelvezoNote
                End If
            End If

            'Remove symbol 
            EsalNote.Text = EsalNote.Text.Trim.Replace(",", " ").Replace("'", " ")

            ' When fast save can be used and starts, it takes over the rest of the work. Otherwise
            ' pending parties are created only now, after every guard has passed, so a refused
            ' save creates none.
            If CanUseFastSave() AndAlso StartFastSave() Then Return
            If Not ResolvePendingParties() Then Return

            ' True when the receipt already had an ID before this save. It is passed to the
            ' settlement refresh below.
            Dim IsAdd = OBJ.ToDec(EsalID.Text, Nothing) > 0

            If OBJ.ToDec(EsalID.Text, Nothing) = 0 Then
                ' A blank document number comes from NextOrClassic for this document type. Its
                ' fallback is the serial following the DocumentNo of the same-type receipt with
                ' the highest EsalID.
                If DocumentNo.Text.Trim = "" Then DocumentNo.Text = VelratoDocumentNumbering.NextOrClassic(CLng(OBJ.ToDec(DocumentType_Sheet, Nothing)), TelvaBexModule.GetNextSerial(OBJ.GetValue("SELECT TOP(1) DocumentNo FROM TblEsal a WHERE EsalID<>" & OBJ.ToDec(EsalID.Text, Nothing) & "  AND DocumentType=" & DocumentType_Sheet & " ORDER BY EsalID DESC", "DocumentNo")), Nothing)

                Dim DebitAdditions As String
                ' The invoice, invoice-type and expense links are copied from the form-level Temp
                ' values into the bound controls, so the inserted row carries them.
                FatoraID.Text = OBJ.ToDec(TempFatoraID, Nothing)
                FatoraType.Text = OBJ.ToDec(TempFatoraType, Nothing)
                FatoraMasrofID.Text = OBJ.ToDec(TempFatoraMasrofID, Nothing)
                RaiseLevelToSource()
                ItemID.Text = OBJ.ToDec(TempItemID, Nothing)
                SaveUser.Text = User
                SaveDate.Text = Format(Now, SysDateFormat)
                SaveTime.Text = Format(Now, "HH:mm:ss")
                DocumentType.Text = DocumentType_Sheet
                ' An insert takes three steps. First a TblEsalNo row is added with SaveUser. Next
                ' the new ID is read as the highest EsalID for this user. Finally the TblEsal row
                ' is added from the form's controls.
                ERR = OBJ.AddFieldRow(TblEsalNo, New Dictionary(Of String, Object) From {{"SaveUser", User}})
                If ERR.Trim <> "" Then
                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmEsal.BtnSave_Click", Me, ERR, "")
                Else
                    EsalID.Text = OBJ.GetMaxID(TblEsalNo, "EsalID", "WHERE SaveUser=" & User)
                    If DocumentNo.Text.Trim = "" Then DocumentNo.Text = EsalID.Text.Trim
                End If
                ' An ID that is still zero means the header row was not obtained, so nothing else
                ' is written.
                If OBJ.ToDec(EsalID.Text, Nothing) = 0 Then FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmEsal.BtnSave_Click", Me, ERR, "") : Return
                ERR = OBJ.AddNewRowByTableName("TblEsal", Me, False, Nothing)
                If ERR <> "" Then FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmEsal.BtnSave_Click", Me, ERR, "")
                IsEsalSaved = True
                '---------------------------------------------------------------- User History ----------------------------------------------------------------------
                DebitAdditions = "الحساب المدين: [ " & TreeName_ma.Text & " ]  - الحساب الدائن: [ " & TreeName_da.Text & " ]  - القيمة: [ " & OBJ.ToDec(CurrEsalAlQema.Text, "0.000") & " ]  - الخصم: [ " & OBJ.ToDec(CurrEsalAlkhasm.Text, "0.000") & " ]  - البيان: [ " & EsalNote.Text.Trim & " ]   "
                Dim Des As String = "إنشاء [ " & LblTitel.Text & " ] جديد برقم: [ " & OBJ.ToDec(EsalID.Text, Nothing) & " ] بتاريخ: [ " & DocumentDate.Text & " ] كالتالي:-  " & DebitAdditions & " عند الساعة: " & Now & "  "
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text, Nothing), "إيصال جديد", Des)
            Else
                If DocumentNo.Text.Trim = "" Then DocumentNo.Text = EsalID.Text.Trim
                FatoraID.Text = OBJ.ToDec(TempFatoraID, Nothing)
                FatoraType.Text = OBJ.ToDec(TempFatoraType, Nothing)
                ItemID.Text = OBJ.ToDec(TempItemID, Nothing)


                ' Editing an existing receipt also needs EditDraft permission. This is checked
                ' after the invoice fields are copied but before anything is written.
                If Not SilaPermissionEvaluator.CanExecuteReceipt(FormType_Number, "EditDraft", True) Then XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return

                If Not IsNothing(e) AndAlso XtraMessageBox.Show("هـل تريد تأكيد تعديل الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Return
                ' The edit lock is taken only after the user confirms. It spans the row update,
                ' the journal save and the settlement refresh until Finally releases it.
                editLock = SilaReceiptLifecycle.BeginEdit(OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(EsalID.Text, Nothing)), CLng(DocumentType_Sheet), CLng(FormType_Number))
                ClassificationEditor.FlushPending()
                ' Pending classification changes are flushed first. The editor's level is then
                ' reloaded from the stored value for this receipt's identity before the row is
                ' rewritten.
                ClassificationEditor.Level = SilaDocumentClassificationChange.ReadStoredLevel(New VelratoDocumentClassificationIdentity("receipt", CLng(OBJ.ToDec(EsalID.Text, Nothing)), CLng(OBJ.ToDec(DocumentType_Sheet, Nothing))))
                ' The form's values are written into the matching TblEsal row. The following
                ' UPDATE then clears the delete fields and stamps the editor, date and time, so an
                ' undeleted receipt comes back as active.
                ERR = OBJ.UpdateRowByQuery("SELECT TOP(1) * FROM TblEsal a WHERE EsalID=" & OBJ.ToDec(EsalID.Text, Nothing) & "  AND DocumentType=" & DocumentType_Sheet, Me)
                If ERR <> "" Then FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmEsal.BtnSave_Click", Me, ERR, "") : Return
                Dim SQLcmd As String = "UPDATE TblEsal SET Del=0, EditUser=" & User & ", EditDate='" & Format(Now, "yyyy-MM-dd") & "', EditTime='" & Format(Now, "HH:mm:ss") & "', DeleteUser=NULL, DeleteDate=NULL, DeleteTime=NULL WHERE EsalID=" & OBJ.ToDec(EsalID.Text, Nothing) & "  AND DocumentType=" & DocumentType_Sheet & ""
                ERR = OBJ.SqlCommand(SQLcmd, False)
                If ERR <> "" Then FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmEsal.BtnSave_Click", Me, ERR, "") : Return

                '---------------------------------------------------------------- User History ----------------------------------------------------------------------
                Dim DebitAdditions As String
                DebitAdditions = "الحساب المدين: [ " & TreeName_ma.Text & " ]  - الحساب الدائن: [ " & TreeName_da.Text & " ]  - القيمة: [ " & OBJ.ToDec(CurrEsalAlQema.Text, "0.000") & " ]  - الخصم: [ " & OBJ.ToDec(CurrEsalAlkhasm.Text, "0.000") & " ]  - البيان: [ " & EsalNote.Text.Trim & " ]   "
                ' WasDeleted picks the history wording: an undelete entry for a previously deleted
                ' receipt, an ordinary edit entry otherwise.
                If WasDeleted Then
                    Dim Des As String = "إلغاء حذف [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(EsalID.Text, Nothing) & " ]  إلى:- " & DebitAdditions & " عند الساعة: " & Now & "  "
                    SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text, Nothing), "إلغاء حذف إيصال", Des)
                Else
                    Dim Des As String = "تعديل [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(EsalID.Text, Nothing) & " ]  إلى:- " & DebitAdditions & " عند الساعة: " & Now & "  "
                    SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text, Nothing), "تعديل إيصال", Des)
                End If
            End If

            ' For a type-0 driver booking, the source receipt named by SelectedWelvezoEsalID and
            ' SelectedWelvezoDocumentType is stamped with this payment receipt's ID and type.
            If FormType_Number = 9 And Sheet_ChEsalSarfDriver = 1 And SelectedWelvezoHajezType = 0 Then
                Dim sql = "UPDATE  TblEsal SET EsalSarfWelvezoDriver=" & OBJ.ToDec(EsalID.Text, Nothing) & ", EsalSarfTypeWelvezoDriver=" & OBJ.ToDec(DocumentType_Sheet, Nothing) & " WHERE EsalID=" & OBJ.ToDec(SelectedWelvezoEsalID, Nothing) & " AND DocumentType=" & SelectedWelvezoDocumentType & ""
                OBJ.SqlCommand(sql, False)
            End If

            ' Journal entries are written after the header row exists. The invoice link is saved
            ' only when both the temporary invoice ID and type are nonzero.
            SaveTblQaid()
            If TempFatoraID <> 0 And TempFatoraType <> 0 Then SaveEsalAndFatora((TempFatoraID), (TempFatoraType), False)

            ' Settlement status is refreshed from the committed receipt. The returned changes are
            ' shown only after the receipt has been redisplayed.
            Dim settlementChanges As List(Of VelratoInvoiceSettlementStatus.SettlementChange) = VelratoInvoiceSettlementStatus.RefreshForReceiptCommitted(
                CLng(OBJ.ToDec(EsalID.Text, Nothing)), CLng(DocumentType_Sheet), CBool(IsAdd), Nothing)

            ' The saved flag is true whenever an ID exists. The ID key handler then runs with no
            ' event and True.
            _receiptEditSaved = OBJ.ToDec(EsalID.Text, Nothing) > 0
            EsalID_KeyDown(Nothing, Nothing, True)
            ShowSettlementNote(settlementChanges)
            BtnSave.Select()
            ' The temporary invoice ID is cleared after use, so a later save from this form does
            ' not link the same invoice again.
            TempFatoraID = 0
            ' This block runs only in restaurant mode and only when the form has MinimizeBox off.
            ' If the party's balance is now zero, every journal entry touching that account is
            ' marked QaidDon=1 and a review entry is logged. The form then closes.
            If OBJ.ToDec(ProgDr("SystemEdit_Resturant"), Nothing) = 1 AndAlso MinimizeBox = False Then


                If FormType_Number = 8 Then ' Da
                    If ReceiptBusinessBalance(False) = 0D Then
                        OBJ.SqlCommand("UPDATE TblQaidNo SET QaidDon=1 WHERE QaidID IN (SELECT QaidID FROM TblQaid WHERE TreeID=" & OBJ.ToDec(TreeID_da.Text, Nothing) & ")", False)
                        SetUserHistory(0, 0, "مـراجـعـة وقفل الحركة", "مـراجـعـة وقفل الحركة [ " & TreeName_da.Text & " ]   عند الساعة: " & Now & " ")
                    End If
                ElseIf FormType_Number = 9 Then ' Ma
                    If ReceiptBusinessBalance(True) = 0D Then
                        OBJ.SqlCommand("UPDATE TblQaidNo SET QaidDon=1 WHERE QaidID IN (SELECT QaidID FROM TblQaid WHERE TreeID=" & OBJ.ToDec(TreeID_ma.Text, Nothing) & ")", False)
                        SetUserHistory(0, 0, "مـراجـعـة وقفل الحركة", "مـراجـعـة وقفل الحركة [ " & TreeName_ma.Text & " ]   عند الساعة: " & Now & " ")
                    End If
                End If
                Me.Close()
            End If
        Catch ex As Exception
            ' Any exception in the steps above ends here with a generic failure message. The lock
            ' is still released by Finally.
            FrmVelratoErrorDetails.ShowFailure("تعذر حفظ الإيصال. أعد تحميله للتحقق من حالته.", ex, "Receipt.Edit", Me, "", "")
        Finally
            If editLock IsNot Nothing Then editLock.Dispose()
        End Try
    End Sub


#End Region

End Class
