' Loads and saves one account card in the account tree form. Loading attaches helper behaviours
' and checks licence access, which differs when a parent is preset. It then sets up editors and
' grid columns from program and user settings, resets the card through BtnNew_Click and applies
' any pending name or type held in shared temp fields. Saving branches on whether TreeID is zero.
' A new account reserves a number under its parent, is inserted, has duplicate numbers repaired,
' gets its payroll fields saved and can take over the parent's movements; an existing account is
' updated, stamped with the editing user and time, and its HideTree flag is copied down its
' branch. Both paths log to user history, clear the account-class cache, and then either return
' the saved ID to the caller or reset the card.
Imports DevExpress.XtraEditors

Partial Public Class FrmTree
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub FrmFile_Load(sender As Object, e As EventArgs)
        ' All setup runs inside the scope returned by RecordStatus.BeginLoading. The Using block
        ' disposes it however the method leaves, including the early Exit Sub after a licence
        ' refusal.
        Using RecordStatus.BeginLoading()
            SilaSecretAccount.Attach(Me, ClassificationEditor, TreeID)
            ' The quick actions get a factory, not a snapshot, so TreeID, the trimmed name and the
            ' owner are read each time an action builds its context.
            SilaAccountQuickActions.Attach(TreeName, TreeID, Function() New SilaAccountQuickActionContext With {
                .TreeID = OBJ.ToDec(TreeID.Text, Nothing),
                .TreeName = TreeName.Text.Trim(),
                .Owner = Me
            }, {"BarTree"})

            ' With no preset parent, the form's own Tag decides access. With a preset parent,
            ' either the accounts form permission or the EntryLicensePermission licence is enough.
            ' Each refusal warns, closes the form and stops setup.
            If TempParentTreeID = 0 Then
                If Not GlobalVariables.FormAccess(Me.Tag, False) Then
                    XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.Close()
                    Exit Sub
                End If
            ElseIf TempParentTreeID <> 0 Then
                ' AndAlso short-circuits, so a blank EntryLicensePermission leaves licenseAllowed
                ' False without calling the licence service.
                Dim licenseAllowed As Boolean = Not String.IsNullOrWhiteSpace(EntryLicensePermission) AndAlso VelratoModuleAccessService.PermissionLicenseAllowed(EntryLicensePermission, False)
                If Not GlobalVariables.FormAccess("الحسابات", False) AndAlso Not licenseAllowed Then
                    XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.Close()
                    Exit Sub
                End If
            End If

            ' In Buffered mode with a 300 ms delay, TreeName raises EditValueChanged once typing
            ' pauses rather than on every keystroke.
            TreeName.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Buffered
            TreeName.Properties.EditValueChangedDelay = 300
            ' When ProgDr TreeType is 1 the type is typed freely. Otherwise the text box is hidden
            ' and the type can only be picked from the five fixed entries added here.
            If ProgDr("TreeType") = 1 Then
                TreeType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
            Else
                TreeType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
                TreeType.Properties.Items.Add("ميزانية")
                TreeType.Properties.Items.Add("أرباح وخسائر")
                TreeType.Properties.Items.Add("متاجرة")
                TreeType.Properties.Items.Add("تشغيل")
                TreeType.Properties.Items.Add("حسابات ختامية")
            End If
            ' The service tab appears only when the preset parent is the account held in TreeDr
            ' TreeID_Customer and ProgDr SystemEdit_Service is 1.
            If TempParentTreeID = OBJ.ToDec(TreeDr("TreeID_Customer"), Nothing) Then
                If ProgDr("SystemEdit_Service") = 1 Then
                    XtraTabPage_Service.PageVisible = True
                End If
            End If

            fillCounturyCodes()

            If TempParentTreeID <> 0 Then
                ShowAllTree.Visible = True
            End If
            ConfigureSubLedgerChart()
            InitializeAccountClassPicker()

            ' The cost-centre name is locked and its column hidden when the user lacks cost-centre
            ' form access or the user row has ChangeTreeCost 0. Otherwise it is enabled, and
            ' outside FrmChartOfAccounts its column is shown at the position colTreeGroup
            ' currently holds.
            If Not GlobalVariables.FormAccess("مراكز التكلفة", False) OrElse Not IsNothing(UserDr) AndAlso UserDr("ChangeTreeCost") = 0 Then
                TreeCostName.Enabled = False
                TreeList1.Columns.ColumnByName(colTreeCostName.Name).Visible = False
            Else
                TreeCostName.Enabled = True
                If Not TypeOf Me Is FrmChartOfAccounts Then
                    TreeList1.Columns.ColumnByName(colTreeCostName.Name).Visible = True
                    TreeList1.Columns.ColumnByName(colTreeCostName.Name).VisibleIndex = TreeList1.Columns.ColumnByName(colTreeGroup.Name).VisibleIndex
                End If
            End If

            ' FrmChartOfAccounts handles its balance columns through GuardChartBalanceColumns.
            ' Other forms hide colTreeMelsavel when ShowSarPay is 0, when trees show as cost
            ' centres and a cost centre is set, or in a multi-currency system. Moving the column
            ' is disabled in either case.
            If TypeOf Me Is FrmChartOfAccounts Then
                GuardChartBalanceColumns()
            ElseIf Not IsNothing(UserDr) AndAlso UserDr("ShowSarPay") = 0 Or (ProgDr("ShowTreeAsTreeCost") = 1 And OBJ.ToDec(TreeCostID.Text, Nothing) <> 0) Or IsSysMultiCurr = True Then
                TreeList1.Columns.ColumnByName(colTreeMelsavel.Name).Visible = False
                TreeList1.Columns.ColumnByName(colTreeMelsavel.Name).OptionsColumn.AllowMove = False
            Else
                TreeList1.Columns.ColumnByName(colTreeMelsavel.Name).Visible = True
                TreeList1.Columns.ColumnByName(colTreeMelsavel.Name).OptionsColumn.AllowMove = False
            End If
            ' The card is reset before the pending TempTreeName and TempTreeType are applied, so
            ' the reset does not wipe them. Each is cleared after use so a later opening does not
            ' inherit it.
            BtnNew_Click(Nothing, Nothing)
            If TempTreeName <> "" Then
                TreeName.Text = TempTreeName
                TempTreeName = ""
            End If
            If TempTreeType <> "" Then
                TreeType.Text = TempTreeType
                TempTreeType = ""
            End If
            UpdateFixedAssetTreeButtonState()
        End Using
    End Sub

    Private Sub BtnSave_Click(sender As System.Object, e As System.EventArgs) Handles BtnSave.Click
        ' Branch databases may refuse changes to seeded account cards. That check comes before any
        ' validation or write.
        If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseSeededCard(Me, SilaBranchCard.Account, OBJ.ToDec(TreeID.Text, Nothing)) Then
            Exit Sub
        End If

        Dim saveOperation As SilaSaveStatusOperation = Nothing
        Dim saveHadError As Boolean = False
        Dim saveChangedData As Boolean = False
        ' Type and name are the only required fields; blank or whitespace-only values stop the
        ' save before anything is written.
        If TreeType.Text.Trim = "" OrElse TreeName.Text.Trim = "" Then
            XtraMessageBox.Show("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' Defaults are filled in before either path writes: the system currency when the currency
        ' is zero or blank, and a fixed contact code when none is set.
        If OBJ.ToDec(TreeCurrID.Text, Nothing) = 0 Then TreeCurrID.Text = SysCurrID
        If IsNothing(ContCode.EditValue) OrElse ContCode.EditValue = "" OrElse ContCode.Text = "" Then
            ContCode.EditValue = "+218"
            ContCode.Text = "+218"
        End If

        ' If both switches are off, both are turned on, so an account is never stored with both
        ' off.
        If Not IsDa.IsOn And Not IsMa.IsOn Then
            IsDa.IsOn = True
            IsMa.IsOn = True
        End If
        ' This applies only to a new account (TreeID 0). BlocksSubLedgerChild rejects a child
        ' under a sub-ledger total account, and nothing has been written yet.
        If OBJ.ToDec(TreeID.Text, Nothing) = 0 AndAlso BlocksSubLedgerChild(OBJ.ToDec(TreeParentID.Text, Nothing)) Then
            XtraMessageBox.Show("هذا حساب إجمالي للأستاذ المساعد؛ أضف حساباته التحليلية من شاشة «الحسابات التحليلية»، أو فعّل «عرض التحليلية» أولًا.",
                                "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If OBJ.ToDec(TreeID.Text, Nothing) = 0 Then
            ' ====================================== Insert New Record =============================================================
            SaveUser.Text = User
            SaveDate.Text = Format(Now, SysDateFormat)
            SaveTime.Text = Format(Now, "HH:mm:ss")

            Dim isSuspectDublicate As Boolean = False
            ' A zero parent makes a root account, so the parent fields, number and level are
            ' cleared to zero or empty before a number is reserved.
            If OBJ.ToDec(TreeParentID.Text, Nothing) = 0 Then
                TreeParentID.Text = 0
                TreeParentNum.Text = ""
                TreeNum.Text = ""
                TreeParentLevel.Text = 0
                TreeLevel.Text = 0
            ElseIf OBJ.ToDec(TreeParentID.Text, Nothing) <> 0 Then
                ' If the parent already has rows in TblQaid, the user must agree to move them to
                ' the new child or the save is abandoned. Agreeing sets isSuspectDublicate, which
                ' triggers MoveTreeHaraka after the insert.
                If OBJ.CheckRecordExsist("SELECT TOP(1) TreeID FROM TblQaid  WHERE TreeID=" & OBJ.ToDec(TreeParentID.Text, Nothing)) = True Then
                    ' There is operations related to this Tree
                    If XtraMessageBox.Show("يـوجد حـركـة لـهذا الحسـاب, هـل تريد نقلها للحساب الفرعي الجديد ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
                        XtraMessageBox.Show("لا يـمـكن إضـافة فـرع, يـوجد حـركـة لـهذا الحسـاب", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    Else
                        isSuspectDublicate = True
                    End If
                End If
                ' The child sits one level below its parent, so a parent at level 3 gives 4. A
                ' level of 10 or more is rejected next and the card is reset, so a parent at level
                ' 9 cannot get a child.
                TreeLevel.Text = OBJ.ToDec(TreeParentLevel.Text, Nothing) + 1
            End If
            ' Check Branch Level
            If OBJ.ToDec(TreeLevel.Text, Nothing) >= 10 Then
                XtraMessageBox.Show("لا يـمـكن إضـافة فـرع جديد لـهذا الحساب لتجاوزه الحد الأقصى", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                BtnNew_Click(Nothing, Nothing)
                Exit Sub
            End If
            ' The number is reserved from the parent ID and parent number. An error message aborts
            ' before any insert, and the Using block below disposes the reservation on every exit.
            Dim numberReservation As SilaTreeNumberReservation = SilaTreeNumberReservation.Reserve(OBJ.SQLconn.ConnectionString, OBJ.ToDec(TreeParentID.Text, Nothing), TreeParentNum.Text.Trim())
            If numberReservation.ErrorMessage <> "" Then
                XtraMessageBox.Show(numberReservation.ErrorMessage, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Using numberReservation
                TreeNum.Text = numberReservation.TreeNum
                TreeNumDoted.Text = numberReservation.TreeNumDoted
                ' Validation runs after the reserved number is copied into TreeNum and
                ' TreeNumDoted, so it checks that value.
                If Not ValidateTreeNumberBeforeSave() Then Exit Sub
                Dim insertOperation As SilaSaveStatusOperation = RecordStatus.BeginOperation()
                ' The insert takes its values from this form's controls and stamps the user ID. An
                ' error, or an identity that converts to zero, marks the status as edited or stops
                ' the save.
                Dim insertResult As VelratoIdentityInsertResult = OBJ.AddNewRowByTableNameWithIdentityCached("TblTree", "TreeID", OBJ.ToDec(User, Nothing), Me, 0, 0)
                ERR = insertResult.ErrorMessage
                If ERR <> "" Then
                    saveHadError = True
                    RecordStatus.ReportEdited()
                End If
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & vbCrLf & ERR.Trim(), "FrmTree.BtnSave_Click", Me, MessageBoxIcon.Error)
                    Exit Sub
                End If
                TreeID.Text = insertResult.Identity
                If ERR <> "" OrElse OBJ.ToDec(TreeID.Text, Nothing) = 0 Then
                    XtraMessageBox.Show("لم يتم حفظ السجل, لـم يتم الحصول على رقم حـسـاب", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                Dim numberingResult As SilaTreeNumbering.Result = Nothing
                ' The new TreeID is passed back to the reservation, which may renumber the row. A
                ' returned result is copied into the number fields so the history text uses the
                ' final number.
                Dim repairError As String = numberReservation.RepairDuplicateAfterInsert(OBJ.ToDec(TreeID.Text, Nothing), numberingResult)
                If repairError <> "" Then
                    saveHadError = True
                    RecordStatus.ReportEdited()
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يُثبَّت رقم الحساب" & vbCrLf & repairError.Trim(), "FrmTree.BtnSave_Click", Me, MessageBoxIcon.Error)
                    Exit Sub
                End If
                If numberingResult IsNot Nothing Then
                    TreeNum.Text = numberingResult.TreeNum
                    TreeNumDoted.Text = numberingResult.TreeNumDoted
                End If
                ' When the base record is reported saved, a second operation opens for the
                ' remaining steps and is reported at the end.
                If RecordStatus.ReportSaved(insertOperation, "تم حفظ بيانات الحساب الأساسية") Then saveOperation = RecordStatus.BeginOperation()
            End Using

            ' Payroll fields are saved only after TreeID holds the new identity. A failure shows
            ' the error and stops, leaving the inserted account in place.
            ERR = SaveEmployeePayrollFieldsExplicitly()
            If ERR <> "" Then
                saveHadError = True
                RecordStatus.ReportEdited()
            End If
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ بيانات المرتبات" & vbCrLf & ERR.Trim(), "FrmTree.BtnSave_Click", Me, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' Moving the parent's movements sets saveChangedData, which suppresses the final saved
            ' report. A failed move shows the error but does not exit, so the add is still logged.
            If isSuspectDublicate = True Then
                saveChangedData = True
                ERR = MoveTreeHaraka(OBJ.ToDec(TreeID.Text, Nothing), OBJ.ToDec(TreeParentID.Text, Nothing))
                If ERR.Trim <> "" Then
                    saveHadError = True
                    RecordStatus.ReportEdited()
                End If
                If ERR.Trim <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "خطأ في نقل حركة الحساب" & vbCrLf & ERR.Trim(), "FrmTree.BtnSave_Click", Me, MessageBoxIcon.Error)
                Else
                    XtraMessageBox.Show("تم نقل حركة الحساب بنجاح", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' Refresh Added Tree
                    SetTreeMelsavel(OBJ.ToDec(TreeID.Text, Nothing))
                    ' Refresh Old Parent Tree (Refresh Melsavel if Merged With Haraka)
                    SetTreeMelsavel(OBJ.ToDec(TreeParentID.Text, Nothing))
                    Dim Quid As String = "نقل حركة الحساب  " & _
                          "[ " & TreeParentNum.Text & " - " & TreeParentName.Text.Trim() & " ]" & " إلى " & " [ " & TreeNum.Text & " - " & TreeName.Text.Trim() & " ]" & " عند الساعة: " & Now & " "
                    SetUserHistory(0, 0, "نقل حركة حساب", Quid)
                End If
            End If
            Dim Quid1 As String = "إضافة الحساب " & _
                  "[ " & TreeNum.Text & " - " & TreeName.Text.Trim() & " ]  " & _
                  "عند الساعة: " & Now & " "
            SetUserHistory(0, 0, "إضافة حساب", Quid1)
            ' The account-class cache is cleared after the insert so class lookups see the new
            ' account; the update path does the same.
            SilaAccountClassService.ClearCache()
        Else
            ' Edits are blocked only when a user row exists and its ChEditHaraka is 0; a missing
            ' UserDr allows them.
            If Not IsNothing(UserDr) AndAlso UserDr("ChEditHaraka") = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' Check Branch Level
            If OBJ.ToDec(TreeLevel.Text, Nothing) >= 10 Then
                XtraMessageBox.Show("لا يـمـكن إضـافة فـرع جديد لـهذا الحساب لتجاوزه الحد الأقصى", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                BtnNew_Click(Nothing, Nothing)
                Exit Sub
            End If
            If Not ValidateTreeNumberBeforeSave() Then Exit Sub
            ' ====================================== Update Old Record =============================================================
            If Not IsNothing(e) Then
                ' The confirmation appears only when e is not Nothing, so calls made in code with
                ' a Nothing e skip the prompt.
                If XtraMessageBox.Show("هـل تريد تأكيد تعديل الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
                    Exit Sub
                End If
            End If

            Dim updateOperation As SilaSaveStatusOperation = RecordStatus.BeginOperation()
            ' UpdateRowByQuery writes the form's values into the TblTree row selected by the
            ' current TreeID.
            ERR = OBJ.UpdateRowByQuery("SELECT * FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text, Nothing), Me)
            If ERR <> "" Then
                saveHadError = True
                RecordStatus.ReportEdited()
            End If
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم تعديل السجل" & vbCrLf & ERR.Trim(), "FrmTree.BtnSave_Click", Me, MessageBoxIcon.Error)
                Exit Sub
            End If
            If RecordStatus.ReportSaved(updateOperation, "تم تعديل بيانات الحساب الأساسية") Then saveOperation = RecordStatus.BeginOperation()
            ERR = SaveEmployeePayrollFieldsExplicitly()
            If ERR <> "" Then
                saveHadError = True
                RecordStatus.ReportEdited()
            End If
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ بيانات المرتبات" & vbCrLf & ERR.Trim(), "FrmTree.BtnSave_Click", Me, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' The edit stamp is written separately with a fixed yyyy-MM-dd date, while the insert
            ' path formats SaveDate with SysDateFormat.
            Dim strSql As String = "UPDATE TblTree SET " & _
            "EditUser=" & OBJ.ToDec(User, Nothing) & ", " & _
            "EditDate='" & Format(Now, "yyyy-MM-dd") & "', " & _
            "EditTime='" & Format(Now, "HH:mm:ss") & "' " & _
            "WHERE TreeID=" & OBJ.ToDec(TreeID.Text, Nothing)
            ERR = OBJ.SqlCommand(strSql, False)
            If ERR <> "" Then
                saveHadError = True
                RecordStatus.ReportEdited()
            End If
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم تعديل السجل" & vbCrLf & ERR.Trim(), "FrmTree.BtnSave_Click", Me, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' SubLevel picks the ViewTree column to match. TreeLevel 2 gives SubLevel 3, and the
            ' filter becomes TreeID_3 equal to this account's ID.
            Dim SubLevel As Object = OBJ.ToDec(TreeLevel.Text, Nothing) + 1
            ' Math.Abs keeps the flag non-negative, so a True that converts to -1 is written as 1.
            Dim strSqlH As Object = "UPDATE TblTree SET " & _
            "HideTree=" & Math.Abs(OBJ.ToDec(HideTree.IsOn, Nothing)) & " " & _
            "WHERE TreeID IN (SELECT TreeID FROM ViewTree WHERE TreeID_" & SubLevel & "=" & OBJ.ToDec(TreeID.Text, Nothing) & ")"
            ERR = OBJ.SqlCommand(strSqlH, False)
            If ERR <> "" Then
                saveHadError = True
                RecordStatus.ReportEdited()
            End If
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم تعديل السجل" & vbCrLf & ERR.Trim(), "FrmTree.BtnSave_Click", Me, MessageBoxIcon.Error)
                Exit Sub
            End If

            Dim Quid As String = "تعديل بيانات الحساب " & _
                  "[ " & TreeNum.Text & " - " & TreeName.Text.Trim() & " ]  " & _
                  "عند الساعة: " & Now & " "
            SetUserHistory(0, 0, "تعديل حساب", Quid)
            SilaAccountClassService.ClearCache()
        End If

        ' The final saved report fires only when no step failed, no movements were moved and a
        ' follow-up operation was opened.
        If Not saveHadError AndAlso Not saveChangedData AndAlso saveOperation IsNot Nothing Then RecordStatus.ReportSaved(saveOperation, "تم الحفظ")
        ' SavedTreeID holds the saved account's ID for callers and for
        ' SilaSecretAccount.AfterCardSaved.
        SavedTreeID = OBJ.ToDec(TreeID.Text, Nothing)
        SilaSecretAccount.AfterCardSaved(Me, SavedTreeID)
        ' When the caller asked for the saved account, the form closes with OK. Otherwise the card
        ' is reset for the next entry.
        If ReturnSavedTreeOnSave Then
            DialogResult = DialogResult.OK
            Close()
            Exit Sub
        End If
        BtnNew_Click(Nothing, Nothing)
    End Sub
End Class
