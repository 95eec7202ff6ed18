' Saves a currency purchase (form type 19) or sale (form type 20) receipt from the form. The click
' handler runs a chain of guards: fast-save deferral, branch refusals, the lifecycle edit check,
' party, amount, rate, account, charge, balance, project and cost-centre checks. Each guard can
' end the save with a message. It then fills blank numeric fields and builds a default note, and
' either inserts a new TblEsal row or updates the existing one under an edit guard. Charge lines
' are then stored, SaveTblQaid runs, and EsalID_KeyDown is called; the Finally block disposes the
' edit guard whenever one was taken.
Imports DevExpress.XtraEditors
Imports ZaldaTor.Core
Imports TelvaBex.Services.Esal
Imports TelvaBex.Core

Partial Public Class FrmCurrencyEsal
    Inherits XtraForm

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        ' Holds the guard returned by SilaReceiptLifecycle.BeginEdit; it stays Nothing for new
        ' receipts, so Finally disposes it only when an existing receipt was edited.
        Dim guard As IDisposable = Nothing
        Try
            ' The handler passes itself to DeferWhileFastSaving as a callback that re-enters with
            ' the same sender and e; a True result ends this pass.
            If DeferWhileFastSaving(Sub() BtnSave_Click(sender, e)) Then
                Return
            End If
            ' On a branch database the flag passed to RefuseChargeLines is 1 only when the charge
            ' grid exists and has lines, otherwise 0.
            If SilaBranchMode.IsBranchDatabase AndAlso
               SilaBranchMode.RefuseChargeLines(Me, OBJ.ToDec(EsalID.Text), DocumentType_Sheet, If(_chargeGrid Is Nothing OrElse Not _chargeGrid.HasLines, 0, 1), Nothing) Then Return
            If SilaBranchMode.IsBranchDatabase AndAlso
               SilaBranchMode.RefuseSeededDocument(Me, SilaBranchHeader.Receipt, OBJ.ToDec(EsalID.Text), DocumentType_Sheet) Then Return
            ' The lifecycle check gets the receipt ID (0 for a new receipt), its wait flag,
            ' whether DonDocumentLable is visible, and the form type.
            If Not SilaReceiptLifecycle.CanEdit(OBJ.ToDec(EsalID.Text), OBJ.ToDec(DocumentWait.Text), DonDocumentLable.Visible, FormType_Number) Then
                XtraMessageBox.Show(Me, "علّق المستند وفك قفله قبل تعديله، وتأكد من صلاحية التعديل.", "حالة المستند", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            If Not PrepareShiftForSave() Then Return
            ' تعليمات التـحديث
            If Not ValidatePendingParties() Then Return
            ' Each side needs a chosen account (TreeID above 0) or a pending party that
            ' ResolvePendingParties turns into an account later, and the _da currency amount must
            ' be non-zero. Or is used, so every operand is evaluated.
            If (OBJ.ToDec(TreeID_da.Text) = 0 AndAlso _pendingPartyDa Is Nothing) Or (OBJ.ToDec(TreeID_ma.Text) = 0 AndAlso _pendingPartyMa Is Nothing) Or OBJ.ToDec(CurrEsalAlQema_da.Text) = 0 Then
                XtraMessageBox.Show("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Return
            ElseIf OBJ.ToDec(CurrID_da.Text) = 0 Or OBJ.ToDec(CurrID_ma.Text) = 0 Then
                ' A missing currency on either side opens the currency picker before returning, so
                ' the user can pick it and press save again.
                XtraMessageBox.Show("الرجـاء التأكد من إختيار عملـة الإيـصـال", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : CurrName_ButtonClick(Nothing, Nothing) : Return
            End If
            ' A zero cost rate defaults to the exchange rate at four decimals, e.g. Sarf 3.75 with
            ' cost 0 gives cost 3.7500, so the next check fails only when the exchange rate is
            ' also zero.
            If OBJ.ToDec(CurrCost_da.Text) = 0 Then
                CurrCost_da.Text = OBJ.ToDec(CurrSarf_da.Text, "n4")
            End If
            If OBJ.ToDec(CurrCost_ma.Text) = 0 Then
                CurrCost_ma.Text = OBJ.ToDec(CurrSarf_ma.Text, "n4")
            End If

            If OBJ.ToDec(CurrCost_da.Text) = 0 Or OBJ.ToDec(CurrCost_ma.Text) = 0 Then
                XtraMessageBox.Show("الرجـاء التأكد من إدخال سعر تكلفة العملة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Return
            ElseIf OBJ.ToDec(CurrSarf_da.Text) = 0 Or OBJ.ToDec(CurrSarf_ma.Text) = 0 Then
                XtraMessageBox.Show("الرجـاء التأكد من إدخال سعر صـرف العملة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Return
            End If

            ' A sale needs TreeDr to name both the currency-difference gain and loss accounts; a
            ' missing TreeDr row blocks the save too.
            If FormType_Number = 20 Then
                If IsNothing(TreeDr) OrElse OBJ.ToDec(TreeDr("TreeID_CurrencyRebah")) = 0 OrElse OBJ.ToDec(TreeDr("TreeID_CurrencyKhasara")) = 0 Then
                    XtraMessageBox.Show("حدد حسابي أرباح وخسائر فروق العملة في «إعدادات دليـل الحسابات» قبل حفظ إذن البيع.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If
            End If

            ' Kept in a field because the charge save after the receipt row is written reads it
            ' again.
            _pendingChargeLines = ChargesLinesForSave()
            If _pendingChargeLines IsNot Nothing Then
                ' Validate returns an empty string when the lines pass, otherwise the message to
                ' show; it is told whether this is a purchase and the system currency ID.
                Dim chargeError = SilaCurrencyEsalChargeService.Validate(_pendingChargeLines, FormType_Number = 19, OBJ.ToDec(SysCurrID))
                If chargeError <> "" Then
                    XtraMessageBox.Show(chargeError, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If
                If Not SilaCurrencyEsalChargeService.TableExists(OBJ.SQLconn.ConnectionString) Then
                    XtraMessageBox.Show("حدّث قاعدة البيانات لاستخدام العمولات.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If
                ' A purchase whose net after loading the charges onto cost
                '  is zero or below is rejected.
                If FormType_Number = 19 Then
                    ' For a purchase, BuildLegs gives the adjustment loaded onto cost. E.g. an
                    ' EsalAlQema_ma of 1000 with LoadedAdjustment -1000 gives 0 and is rejected.
                    ' An adjustment of 0 skips the test.
                    Dim pinLegs = SilaCurrencyEsalChargeService.BuildLegs(_pendingChargeLines, True, OBJ.ToDec(SysCurrID))
                    If pinLegs.LoadedAdjustment <> 0 AndAlso
                       OBJ.ToDec(EsalAlQema_ma.Text) + pinLegs.LoadedAdjustment <= 0 Then
                        XtraMessageBox.Show("قيمة شراء العملة بعد تحميل العمولات على التكلفة صفر أو سالبة؛ راجع السطور أو ألغِ التحميل.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return
                    End If
                End If
            End If

            ' For a sale with an account and a positive amount, the amount is compared with the
            ' absolute balance from CurrencyReceiptBusinessBalance(False). E.g. a balance of -500
            ' becomes 500, so selling 600 prompts. Answering Yes continues the save.
            If FormType_Number = 20 AndAlso OBJ.ToDec(TreeID_da.Text) > 0 AndAlso OBJ.ToDec(CurrEsalAlQema_da.Text) > 0 Then
                Dim currencyBalance As Decimal = Math.Abs(CurrencyReceiptBusinessBalance(False))
                If OBJ.ToDec(CurrEsalAlQema_da.Text) > currencyBalance Then
                    If XtraMessageBox.Show("الكمية المباعة أكبر من رصيد العملة في الحساب. متابعة الحفظ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.No Then Return
                End If
            End If

            ' Both sides' local values must be exactly equal; e.g. 1000.00 against 999.99 stops
            ' the save.
            If OBJ.ToDec(EsalAlQema_ma.Text) <> OBJ.ToDec(EsalAlQema_da.Text) Then
                XtraMessageBox.Show("الرجاء التأكد من قيمة الإيصـال, القيمة غير متوازنة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Return
            End If

            ' Project dimension rules are checked against both accounts, then the project item
            ' budget against the _ma value.
            If Not SilaDimensionUi.EnsureRequiredProjectForAny(New Long() {RuleTreeIdMa(), RuleTreeIdDa()}, ProjectID, ProjectName, ProjectItemID) Then Return
            If Not SilaDimensionUi.ConfirmProjectItemBudget(Me, ProjectItemID, RuleTreeIdMa(), RuleTreeIdDa(), OBJ.ToDec(EsalAlQema_ma.Text), 0D, OBJ.ToDec(DocumentType_Sheet), OBJ.ToDec(EsalID.Text)) Then Return
            ' When settings require cost centres and either side lacks one, users without
            ' cost-centre access or the ChangeTreeCost permission are blocked. Others may open the
            ' picker, after which the condition is re-checked. Answering No continues without a
            ' cost centre.
            If ProgDr("EnterTreeCost") = 1 And (OBJ.ToDec(TreeCostID_da.Text) = 0 Or OBJ.ToDec(OBJ.ToDec(TreeCostID_ma.Text)) = 0) Then

                If Not FormAccess("مراكز التكلفة", False) OrElse (Not IsNothing(UserDr) AndAlso UserDr("ChangeTreeCost") = 0) Then
                    XtraMessageBox.Show("الرجـاء إختـيار مراكز التكلفة أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Return
                ElseIf XtraMessageBox.Show("هل تريد إختـيار مركز التكلفة أولا ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    TreeCostName_da_ButtonClick(Nothing, Nothing) : If ProgDr("EnterTreeCost") = 1 And (OBJ.ToDec(TreeCostID_da.Text) = 0 Or OBJ.ToDec(OBJ.ToDec(TreeCostID_ma.Text)) = 0) Then Return
                End If
            End If

            ' Blank numeric boxes get their numeric value from OBJ.ToDec, so the row written from
            ' the form carries numbers, not empty text.
            If CurrEsalAlQema_da.Text.Trim = "" Then CurrEsalAlQema_da.Text = OBJ.ToDec(CurrEsalAlQema_da.Text)
            If EsalAlQema_da.Text.Trim = "" Then EsalAlQema_da.Text = OBJ.ToDec(EsalAlQema_da.Text)
            If CurrCost_da.Text.Trim = "" Then CurrCost_da.Text = OBJ.ToDec(CurrCost_da.Text)
            If SumCurrCost_da.Text.Trim = "" Then SumCurrCost_da.Text = OBJ.ToDec(SumCurrCost_da.Text)
            If CurrID_da.Text.Trim = "" Then CurrID_da.Text = OBJ.ToDec(CurrID_da.Text)
            If CurrEsalAlQema_ma.Text.Trim = "" Then CurrEsalAlQema_ma.Text = OBJ.ToDec(CurrEsalAlQema_ma.Text)
            If EsalAlQema_ma.Text.Trim = "" Then EsalAlQema_ma.Text = OBJ.ToDec(EsalAlQema_ma.Text)
            If CurrCost_ma.Text.Trim = "" Then CurrCost_ma.Text = OBJ.ToDec(CurrCost_ma.Text)
            If SumCurrCost_ma.Text.Trim = "" Then SumCurrCost_ma.Text = OBJ.ToDec(SumCurrCost_ma.Text)
            If CurrID_ma.Text.Trim = "" Then CurrID_ma.Text = OBJ.ToDec(CurrID_ma.Text)

            If OBJ.ToDec(SaveUser.Text) = 0 Then SaveUser.Text = User
            ' Del is read before being reset to 0 so the history entry can tell an undelete from
            ' an ordinary edit; a new receipt also gets DocumentWait 0.
            Dim wasDeleted As Boolean = OBJ.ToDec(Del.Text) = 1
            Del.Text = 0 : If OBJ.ToDec(EsalID.Text) = 0 Then DocumentWait.Text = 0

            ' The default note takes the amount at three decimals, keeps the text before any "-"
            ' and strips commas; e.g. 1,250.500 becomes 1250.500.
            If EsalNote.Text.Trim = "" Then
                If FormType_Number = 20 Then
                    EsalNote.Text = "بيع: " & OBJ.ToDec(CurrEsalAlQema_da.Text, "n3").Split("-")(0).Replace(",", "") & " | " & CurrName_da.Text.Trim & "  لصالح: " & TreeName_ma.Text
                ElseIf FormType_Number = 19 Then
                    EsalNote.Text = "شراء: " & OBJ.ToDec(CurrEsalAlQema_ma.Text, "n3").Split("-")(0).Replace(",", "") & " | " & CurrName_ma.Text.Trim & "  لصالح: " & TreeName_da.Text
                End If
            End If
            ' Commas and apostrophes become spaces in every note, typed or generated.
            EsalNote.Text = EsalNote.Text.Trim().Replace(",", " ").Replace("'", " ")

            ' If a fast save starts, the rest of this handler is skipped. Otherwise pending
            ' parties become accounts only now, after every validation has passed.
            If CanUseFastSave() AndAlso StartFastSave() Then Return
            If Not ResolvePendingParties() Then Return

            If OBJ.ToDec(EsalID.Text) = 0 Then

                If DocumentNo.Text.Trim = "" Then
                    ' For a new receipt EsalID is 0, so the query takes the DocumentNo of the
                    ' highest-ID row of this document type; GetNextSerial derives the next serial,
                    ' which NextOrClassic then receives.
                    Dim Query As String = "SELECT TOP(1) DocumentNo FROM TblEsal a WHERE EsalID<>" & OBJ.ToDec(EsalID.Text) &
"  AND DocumentType=" & DocumentType_Sheet & " ORDER BY EsalID DESC"
                    DocumentNo.Text = VelratoDocumentNumbering.NextOrClassic(OBJ.ToDec(DocumentType_Sheet), GetNextSerial(OBJ.GetValue(Query, "DocumentNo")), Nothing)
                End If

                SaveUser.Text = User
                ' لا نترك حقل التاريخ أثناء الكتابة ثم نحفظ نصاً جزئياً كتاريخ العملية.
                SaveDate.Text = Format(Now, SysDateFormat)
                SaveTime.Text = Format(Now, "HH:mm:ss")
                DocumentType.Text = DocumentType_Sheet

                ' A row holding only SaveUser is added to TblEsalNo. The new EsalID is then read
                ' as the highest EsalID saved by this user.
                ERR = OBJ.AddFieldRow(TblEsalNo, New Dictionary(Of String, Object) From {{"SaveUser", User}})
                If ERR.Trim <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & vbNewLine & ERR.Trim(), "FrmCurrencyEsal.BtnSave_Click", Me, MessageBoxIcon.Error)
                Else
                    EsalID.Text = OBJ.GetMaxID(TblEsalNo, "EsalID", "WHERE SaveUser=" & User)
                    If DocumentNo.Text.Trim = "" Then DocumentNo.Text = EsalID.Text.Trim
                End If

                ' Without an ID the save stops before TblEsal is written; the message repeats any
                ' error from the TblEsalNo insert.
                If OBJ.ToDec(EsalID.Text) = 0 Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "خطأ في حفظ السجل" & vbNewLine & ERR.Trim(), "FrmCurrencyEsal.BtnSave_Click", Me, MessageBoxIcon.Error) : Return
                Else
                    ' The TblEsal row is built from the form's controls; IsEsalSaved is set only
                    ' after this insert reports no error.
                    ERR = OBJ.AddNewRowByTableName("TblEsal", Me, False, Nothing)
                    If ERR <> "" Then FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & vbNewLine & ERR.Trim(), "FrmCurrencyEsal.BtnSave_Click", Me, MessageBoxIcon.Error) : Return
                    IsEsalSaved = True ' True OK Data Saved -->

                    Dim details As String = "الحساب المدين: [ " & TreeName_ma.Text & " ]  - الحساب الدائن: [ " & TreeName_da.Text & " ]  - القيمة: [ " & OBJ.ToDec(CurrEsalAlQema_da.Text, "0.000") & " ]  - البيان: [ " & EsalNote.Text.Trim() & " ]   "
                    ' The history text records the receipt's ID and date, both accounts, the _da
                    ' currency amount at three decimals, the note, and the current time.
                    Dim Ms As String = "إنشاء [ " & LblTitel.Text & " ] جديد برقم: [ " & OBJ.ToDec(EsalID.Text) & " ] بتاريخ: [ " & DocumentDate.Text & " ] كالتالي:-  " & details & " عند الساعة: " & Now & "  " : SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text), "إيصال جديد", Ms)
                End If
            Else
                ' The confirmation prompt appears only when e is not Nothing, so calls made with a
                ' Nothing e skip it after the permission check.
                If DocumentNo.Text.Trim = "" Then DocumentNo.Text = EsalID.Text.Trim
                If Not SilaPermissionEvaluator.CanExecuteReceipt(FormType_Number, "EditDraft", True) Then
                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Return
                ElseIf Not IsNothing(e) AndAlso XtraMessageBox.Show("هـل تريد تأكيد تعديل الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.No Then
                    Return
                Else
                    ' The edit guard is taken first. Pending classification edits are then flushed
                    ' and the level reloaded from the stored value before the row is updated.
                    guard = SilaReceiptLifecycle.BeginEdit(OBJ.SQLconn.ConnectionString, OBJ.ToDec(EsalID.Text), DocumentType_Sheet, FormType_Number)
                    ClassificationEditor.FlushPending()
                    ClassificationEditor.Level = SilaDocumentClassificationChange.ReadStoredLevel(New VelratoDocumentClassificationIdentity("receipt", OBJ.ToDec(EsalID.Text), OBJ.ToDec(DocumentType_Sheet)))
                    ' The row is updated from the form, then a second command clears the delete
                    ' marks and stamps the edit user, date and time.
                    ERR = OBJ.UpdateRowByQuery("SELECT TOP(1) * FROM TblEsal a WHERE EsalID=" & OBJ.ToDec(EsalID.Text) & "  AND DocumentType=" & DocumentType_Sheet, Me) : If ERR <> "" Then FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم تعديل السجل" & vbNewLine & ERR.Trim(), "FrmCurrencyEsal.BtnSave_Click", Me, MessageBoxIcon.Error) : Return
                    ERR = OBJ.SqlCommand("UPDATE TblEsal SET Del=0, EditUser=" & User & ", EditDate='" & Format(Now(), "yyyy-MM-dd") & "', EditTime='" & Format(Now, "HH:mm:ss") & "', DeleteUser=NULL, DeleteDate=NULL, DeleteTime=NULL WHERE EsalID=" & OBJ.ToDec(EsalID.Text) & "  AND DocumentType=" & DocumentType_Sheet & "", False) : If ERR <> "" Then FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & vbNewLine & ERR.Trim(), "FrmCurrencyEsal.BtnSave_Click", Me, MessageBoxIcon.Error) : Return

                    Dim details As String = "الحساب المدين: [ " & TreeName_ma.Text & " ]  - القيمة المدينة: [ " & OBJ.ToDec(CurrEsalAlQema_ma.Text, "0.000") & " ]  - الحساب الدائن: [ " & TreeName_da.Text & " ]  - القيمة الدائنة: [ " & OBJ.ToDec(CurrEsalAlQema_da.Text, "0.000") & " ]  - البيان: [ " & EsalNote.Text.Trim() & " ]   "
                    ' wasDeleted selects between an undelete and an edit history entry; both
                    ' record both accounts and both currency amounts.
                    If wasDeleted Then
                        Dim Ms As String = "إلغاء حذف [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(EsalID.Text) & " ]  إلى:- " & details & " عند الساعة: " & Now & "  " : SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text), "إلغاء حذف إيصال", Ms)
                    Else
                        Dim Ms As String = "تعديل [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(EsalID.Text) & " ]  إلى:- " & details & " عند الساعة: " & Now & "  " : SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text), "تعديل إيصال", Ms)
                    End If
                End If
            End If

            ' Charges are stored when lines are pending or some were loaded before. With no
            ' pending lines an empty list is passed, and _chargeLoadedCount then holds the number
            ' of lines just saved.
            If _pendingChargeLines IsNot Nothing OrElse _chargeLoadedCount > 0 Then
                Try
                    SilaCurrencyEsalChargeService.Save(OBJ.SQLconn.ConnectionString, OBJ.ToDec(EsalID.Text),
                                                       OBJ.ToDec(DocumentType_Sheet), If(_pendingChargeLines, New List(Of SilaCurrencyEsalChargeLine)()), OBJ.ToDec(User))
                    _chargeLoadedCount = If(_pendingChargeLines Is Nothing, 0, _pendingChargeLines.Count)
                Catch ex As InvalidOperationException
                    XtraMessageBox.Show(ex.Message, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                Catch ex As Exception
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ العمولات والمصاريف" & vbNewLine & ex.Message, "FrmCurrencyEsal.BtnSave_Click", Me, MessageBoxIcon.Error)
                    Return
                End Try
            End If

            ' SaveTblQaid runs only after the receipt row and its charges are stored.
            ' _receiptEditSaved is set from a positive ID, then EsalID_KeyDown is called with
            ' True.
            SaveTblQaid()
            _receiptEditSaved = OBJ.ToDec(EsalID.Text) > 0
            EsalID_KeyDown(Nothing, Nothing, True)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر حفظ الإيصال. أعد تحميله للتحقق من حالته.", ex, "Receipt.Edit", Me, "", "")
        Finally
            ' The edit guard is disposed on every path, including early returns and exceptions.
            If guard IsNot Nothing Then guard.Dispose()
        End Try
    End Sub

End Class
