' Saves the receipt shown on the FrmEsalHajez form into TblEsal. The save button handler runs a
' fixed chain of guards: fast-save deferral, branch-database refusals, permissions, required
' fields, phone length, amount or note, pending parties, account, project and cost-center checks.
' Any failed guard returns before anything is written. It then normalizes the form fields, fills a
' default note and may hand off to the fast-save path. Otherwise it inserts a new row when EsalID
' is 0 or updates and undeletes the existing one. Both branches then call SaveTblQaid, reload
' through EsalID_KeyDown and apply the print-after-save and new-after-save program settings.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.Properties
Imports Microsoft.VisualBasic.ApplicationServices
Imports Newtonsoft.Json.Linq
Imports PrivaFen
Imports ZaldaTor.BaseApplication
Imports ZaldaTor.SilaWorkSpace
Imports TelvaBex.TelvaBexModule

Partial Public Class FrmEsalHajez
    Inherits XtraForm

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        ' The lambda replays this same click with the original sender and e. When
        ' DeferWhileFastSaving returns True, nothing below runs now.
        If DeferWhileFastSaving(Sub() BtnSave_Click(sender, e)) Then Return
        If Not BtnSave.Enabled Then
            VelratoDocumentEditState.NotifyAttempt(Me)
            Return
        End If
        If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseSeededDocument(Me, SilaBranchHeader.Receipt, OBJ.ToDec(EsalID.Text), DocumentType_Sheet) Then Return
        If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseAnsweredDocument(Me, SilaBranchHeader.Receipt, OBJ.ToDec(EsalID.Text), DocumentType_Sheet) Then Return
        ' The permission check applies only when a user row is loaded. With UserDr set to Nothing,
        ' saving is not blocked here.
        If Not IsNothing(UserDr) Then
            If UserDr("BarAllowConfirmGarmetraAmal") = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
        End If
        ' A zero transport value forces the driver-cost switch off. That switch later decides the
        ' commission prefix of the note and the company-account requirement.
        If OBJ.ToDec(WelvezoNaqlQema.Text) = 0 Then
            ChDriverCost.IsOn = False
        End If
        Dim NameIsEmpty As Boolean = TreeName_da.Text.Trim = ""
        ' Both mobiles must be blank to fail this check, so one number is enough.
        Dim MobileIsEmpty As Boolean = TreeMobile1.Text.Trim = "" And TreeMobile2.Text.Trim = ""
        Dim AccountIsEmpty As Boolean = OBJ.ToDec(TreeID_ma.Text) = 0
        ' A transport city requires TreeNote to be filled. Without a city, TreeNote may stay
        ' empty.
        Dim AlqainNaql As Boolean = OBJ.ToDec(WelvezoNaqlCityID.Text) <> 0 And TreeNote.Text.Trim = ""
        Dim DataIsEmpty As Boolean = NameIsEmpty Or MobileIsEmpty Or AccountIsEmpty Or AlqainNaql
        If DataIsEmpty Then
            XtraMessageBox.Show("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        ' And binds tighter than Or, so each non-blank mobile is tested on its own. For example,
        ' "0912345" (7 characters) in either box rejects the save, while a blank second box
        ' passes.
        If TreeMobile1.Text.Trim <> "" And TreeMobile1.Text.Trim.Count < 10 Or TreeMobile2.Text.Trim <> "" And TreeMobile2.Text.Trim.Count < 10 Then
            XtraMessageBox.Show("الرجـاء التأكد من إدخال رقم الهاتف بشكل كامل", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        ' A receipt with zero amount and zero discount is still accepted when it carries a note.
        ' It is rejected only when all three are empty.
        Dim qymaIsEmpty As Boolean = OBJ.ToDec(EsalAlQema.Text) = 0 And OBJ.ToDec(EsalAlkhasm.Text) = 0
        Dim NoteIsEmpty As Boolean = EsalNote.Text.Trim = ""
        If qymaIsEmpty And NoteIsEmpty Then
            XtraMessageBox.Show("الرجـاء التأكد من إدخال كافة بيان الإيصال", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        If Not ValidatePendingParties() Then Return
        ' Index 1 of both WelvezoHajezType and WelvezoAlsefa requires an existing credit account.
        ' A party that is only pending cannot be used there.
        If _pendingPartyDa IsNot Nothing AndAlso WelvezoHajezType.SelectedIndex = 1 AndAlso WelvezoAlsefa.SelectedIndex = 1 Then
            XtraMessageBox.Show("نقل الشركة بالسائب يحتاج حساب الشركة الناقلة؛ اختر حسابها من القائمة أو سجّله أولًا.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        ' In the same type and transport case with driver cost on, an unset credit account opens
        ' the account picker before returning.
        If WelvezoHajezType.SelectedIndex = 1 And WelvezoAlsefa.SelectedIndex = 1 And ChDriverCost.IsOn And OBJ.ToDec(TreeID_da.Text) = 0 Then
            XtraMessageBox.Show("الرجـاء التأكد من إدخال اسم الشركـة أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            TreeName_da_ButtonClick(Nothing, Nothing)
            Return
        End If
        ' This applies only when no pending credit party exists. Matching debit and credit account
        ' IDs reject the save.
        If _pendingPartyDa Is Nothing AndAlso OBJ.ToDec(TreeID_da.Text) = OBJ.ToDec(TreeID_ma.Text) AndAlso OBJ.ToDec(TreeCostID_ma.Text) = OBJ.ToDec(TreeCostID_ma.Text) Then
            XtraMessageBox.Show("لا يمكن إختـيار نفس الحساب في الإيصـال", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        If Not SilaDimensionUi.EnsureRequiredProjectForAny(New Long() {OBJ.ToDec(TreeID_ma.Text), RuleTreeIdDa()}, ProjectID, ProjectName, ProjectItemID) Then Return
        If Not SilaDimensionUi.ConfirmProjectItemBudget(Me, ProjectItemID, OBJ.ToDec(TreeID_ma.Text), RuleTreeIdDa(), OBJ.ToDec(EsalAlQema.Text), 0, OBJ.ToDec(DocumentType_Sheet), OBJ.ToDec(EsalID.Text)) Then Return
        ' The Yes/No prompt is reached only when the user may edit cost centers. Yes re-tests the
        ' same unchanged condition, which is still true, so it exits and lets the user pick a
        ' center. No continues and saves without a center.
        If ProgDr("EnterTreeCost") = 1 And (OBJ.ToDec(TreeCostID_ma.Text) = 0 Or OBJ.ToDec(OBJ.ToDec(TreeCostID_ma.Text)) = 0) Then
            If Not GlobalVariables.FormAccess("مراكز التكلفة", False) OrElse (Not IsNothing(UserDr) AndAlso UserDr("ChangeTreeCost") = 0) Then
                XtraMessageBox.Show("الرجـاء إختـيار مراكز التكلفة أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            If XtraMessageBox.Show("هل تريد إختـيار مركز التكلفة أولا ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                If ProgDr("EnterTreeCost") = 1 And (OBJ.ToDec(TreeCostID_ma.Text) = 0 Or OBJ.ToDec(OBJ.ToDec(TreeCostID_ma.Text)) = 0) Then
                    Exit Sub
                End If
            End If
        End If

        ' Writing the decimal back turns blank or formatted input into a plain number before the
        ' row is stored.
        EsalAlQema.Text = OBJ.ToDec(EsalAlQema.Text)
        EsalAlkhasm.Text = OBJ.ToDec(EsalAlkhasm.Text)
        If OBJ.ToDec(SaveUser.Text) = 0 Then
            SaveUser.Text = User
        End If
        ' The deleted flag is captured before Del is cleared, because saving also restores a
        ' deleted receipt. The history branch further down depends on this value.
        Dim WasDeleted As Boolean = OBJ.ToDec(Del.Text) = 1
        Del.Text = 0
        DocumentWait.Text = 0
        If OBJ.ToDec(WelvezoReturnQaidID.Text) = 0 Then
            WelvezoReturnQaidID.Text = 0
        End If
        If OBJ.ToDec(EsalSarfWelvezoDriver.Text) = 0 Then
            EsalSarfWelvezoDriver.Text = 0
        End If
        If OBJ.ToDec(EsalSarfTypeWelvezoDriver.Text) = 0 Then
            EsalSarfTypeWelvezoDriver.Text = 0
        End If
        If OBJ.ToDec(EsalAlQema.Text) = 0 Then
            EsalAlQema.Text = 0
        End If
        If OBJ.ToDec(EsalAlkhasm.Text) = 0 Then
            EsalAlkhasm.Text = 0
        End If
        ' For the same type and transport case with a chosen company, the company account becomes
        ' the driver-share account. Otherwise the sheet's default account is used.
        If WelvezoHajezType.SelectedIndex = 1 And WelvezoAlsefa.SelectedIndex = 1 And OBJ.ToDec(TreeID_da.Text) <> 0 Then
            TreeID_DriverNisba.Text = OBJ.ToDec(TreeID_da.Text)
        Else
            TreeID_DriverNisba.Text = OBJ.ToDec(Sheet_TreeID_DriverNisba)
        End If

        Dim ennawa_naql As String = ""
        ' When driver cost is off, the generated note is prefixed with the commission word.
        If ChDriverCost.IsOn = False Then
            ennawa_naql = " عمولة "
        End If
        ' A note is generated only when a value exists and the user left the note blank.
        If (OBJ.ToDec(EsalAlQema.Text) <> 0 Or OBJ.ToDec(EsalAlkhasm.Text) <> 0) And EsalNote.Text.Trim = "" Then
            Dim nawaa_naql As String = ""
            If WelvezoHajezType.SelectedIndex = 0 Then
                nawaa_naql = "كيس"
                ' Quantity is doubled into bags. For example, 12.5 becomes "25.00".
                Dim kmia_s As String = OBJ.ToDec(OBJ.ToDec(WelvezoHajezKmia.Text) * 2, "0.00")
                EsalNote.Text = " " & ennawa_naql & " نقل عدد [ " & kmia_s & " " & nawaa_naql & " ] اسمنت إلى " & WelvezoNaqlCityName.Text
            ElseIf WelvezoHajezType.SelectedIndex = 1 Then
                nawaa_naql = "طن"
                If WelvezoAlsefa.SelectedIndex = 1 Then
                    Dim kmia_s As String = OBJ.ToDec(OBJ.ToDec(WelvezoHajezKmia.Text), "0.00")
                    EsalNote.Text = " " & ennawa_naql & "نقل عدد [ " & kmia_s & " " & nawaa_naql & " ] اسمنت إلى " & WelvezoNaqlCityName.Text
                ElseIf WelvezoAlsefa.SelectedIndex = 0 Then
                    EsalNote.Text = "دفعة تحت الحساب عن " & ennawa_naql & " نقل كمية اسمنت"
                    If WelvezoNaqlCityName.Text.Trim <> "" Then
                        EsalNote.Text += " إلى " & WelvezoNaqlCityName.Text
                    End If
                End If
            End If
        End If

        ' Commas and single quotes are removed before the note is stored and copied into the
        ' history text.
        EsalNote.Text = EsalNote.Text.Trim.Replace(",", "").Replace("'", "")

        ' This runs after all validation and normalization, so the fast path sees the final field
        ' values. The argument tells StartFastSave whether a real click (non-Nothing e) started
        ' the save.
        If CanUseFastSave() AndAlso StartFastSave(Not IsNothing(e)) Then Return
        If Not ResolvePendingParties() Then Return
        If OBJ.ToDec(EsalID.Text) = 0 Then
            If DocumentNo.Text.Trim = "" Then
                ' EsalID is 0 here, so the filter keeps every receipt of this document type. The
                ' query takes the DocumentNo of the highest EsalID as the base for the next
                ' serial.
                Dim MaxCodeQry As String = "SELECT TOP(1) DocumentNo FROM TblEsal a WHERE EsalID<>" & OBJ.ToDec(EsalID.Text) & "  AND DocumentType=" & DocumentType_Sheet & " ORDER BY EsalID DESC"
                DocumentNo.Text = VelratoDocumentNumbering.NextOrClassic(OBJ.ToDec(DocumentType_Sheet), GetNextSerial(OBJ.GetValue(MaxCodeQry, "DocumentNo")), Nothing)
            End If

            ' The pending invoice, expense and item links held in the Temp variables are copied
            ' into the form before the row is written.
            FatoraID.Text = OBJ.ToDec(TempFatoraID)
            FatoraType.Text = OBJ.ToDec(TempFatoraType)
            FatoraMasrofID.Text = OBJ.ToDec(TempFatoraMasrofID)
            ItemID.Text = OBJ.ToDec(TempItemID)

            SaveUser.Text = User
            SaveDate.Text = Format(Now, SysDateFormat)
            SaveTime.Text = Format(Now, "HH:mm:ss")

            DocumentType.Text = DocumentType_Sheet
            ' A stub row holding only SaveUser is inserted first. Its new EsalID is then read back
            ' as this user's highest EsalID, so the logic relies on that row being the user's
            ' newest.
            ERR = OBJ.AddFieldRow(TblEsalNo, New Dictionary(Of String, Object)() From {
            {"SaveUser", User}})
            If ERR.Trim <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & vbCrLf & ERR.Trim, "FrmEsalHajez.BtnSave_Click", Me, MessageBoxIcon.Hand)
            Else
                EsalID.Text = OBJ.GetMaxID(TblEsalNo, "EsalID", "WHERE SaveUser=" & User)
                ' If numbering produced nothing, the new EsalID doubles as the document number.
                If DocumentNo.Text.Trim = "" Then
                    DocumentNo.Text = EsalID.Text.Trim
                End If
            End If
            ' After a failed stub insert, EsalID is still 0, so this check also stops the save
            ' before TblEsal is touched.
            If OBJ.ToDec(EsalID.Text) = 0 Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "خطأ في حفظ السجل" & vbCrLf & ERR.Trim, "FrmEsalHajez.BtnSave_Click", Me, MessageBoxIcon.Hand)
                Exit Sub
            End If
            ' The TblEsal row is written only after EsalID and DocumentNo are set on the form.
            ERR = OBJ.AddNewRowByTableName("TblEsal", Me, False, Nothing)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & vbCrLf & ERR.Trim, "FrmEsalHajez.BtnSave_Click", Me, MessageBoxIcon.Hand)
                Exit Sub
            End If
            IsEsalSaved = True

            Dim ShabkatArsheed As String = "الحساب المدين: [ " & TreeName_ma.Text & " ]  - الحساب الدائن: [ " & TreeName_da.Text & " ]  - القيمة: [ " & OBJ.ToDec(EsalAlQema.Text, "0.000") & " ]  - الخصم: [ " & OBJ.ToDec(EsalAlkhasm.Text, "0.000") & " ]  - البيان: [ " & EsalNote.Text.Trim & " ]   "
            Dim BayanTaded As String = "إنشاء [ " & LblTitel.Text & " ] جديد برقم: [ " & OBJ.ToDec(EsalID.Text) & " ] بتاريخ: [ " & DocumentDate.Text & " ] كالتالي:-  " & ShabkatArsheed & " عند الساعة: " & Now & "  "
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text), "إيصال جديد", BayanTaded)
        Else
            ' The same DocumentNo fallback and Temp link copy as for a new receipt are applied on
            ' edit.
            If DocumentNo.Text.Trim = "" Then
                DocumentNo.Text = EsalID.Text.Trim
            End If
            FatoraID.Text = OBJ.ToDec(TempFatoraID)
            FatoraType.Text = OBJ.ToDec(TempFatoraType)
            FatoraMasrofID.Text = OBJ.ToDec(TempFatoraMasrofID)
            ItemID.Text = OBJ.ToDec(TempItemID)
            ' Editing needs its own permission on top of the confirm permission checked at the
            ' start.
            If Not IsNothing(UserDr) Then
                If UserDr("ChEditHaraka") = 0 Then
                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If
            ' Calls made from code pass e as Nothing and skip the confirmation prompt.
            If Not IsNothing(e) Then
                If XtraMessageBox.Show("هـل تريد تأكيد تعديل الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
            End If

            ' Pending classification edits are flushed, then the editor's level is reloaded from
            ' storage for this receipt's identity.
            ClassificationEditor.FlushPending()
            ClassificationEditor.Level = SilaDocumentClassificationChange.ReadStoredLevel(New VelratoDocumentClassificationIdentity("receipt", OBJ.ToDec(EsalID.Text), OBJ.ToDec(DocumentType_Sheet)))

            ERR = OBJ.UpdateRowByQuery("SELECT TOP(1) * FROM TblEsal a WHERE EsalID=" & OBJ.ToDec(EsalID.Text) & "  AND DocumentType=" & DocumentType_Sheet, Me)

            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم تعديل السجل" & vbCrLf & ERR.Trim, "FrmEsalHajez.BtnSave_Click", Me, MessageBoxIcon.Hand)
                Exit Sub
            End If

            ' This runs after the row update. It clears the deleted state and its delete stamps
            ' and records the edit user, date and time, which is how saving undeletes a receipt.
            Dim CMD As String = "UPDATE TblEsal SET Del=0, EditUser=" & User & ", EditDate='" & Format(Now, "yyyy-MM-dd") & "', EditTime='" & Format(Now, "HH:mm:ss") & "', DeleteUser=NULL, DeleteDate=NULL, DeleteTime=NULL WHERE EsalID=" & OBJ.ToDec(EsalID.Text) & "  AND DocumentType=" & DocumentType_Sheet & ""
            ERR = OBJ.SqlCommand(CMD, False)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & vbCrLf & ERR.Trim, "FrmEsalHajez.BtnSave_Click", Me, MessageBoxIcon.Hand)
                Exit Sub
            End If
            ' An edited receipt is marked unprinted. Any error from this statement is ignored.
            OBJ.SqlCommand("UPDATE  TblEsal SET EsalPrinted=0 WHERE Del<>1 AND EsalID=" & OBJ.ToDec(EsalID.Text) & " AND DocumentType=" & DocumentType_Sheet & "", False)

            Dim ShabkatArsheed As String = "الحساب المدين: [ " & TreeName_ma.Text & " ]  - الحساب الدائن: [ " & TreeName_da.Text & " ]  - القيمة: [ " & OBJ.ToDec(EsalAlQema.Text, "0.000") & " ]  - الخصم: [ " & OBJ.ToDec(EsalAlkhasm.Text, "0.000") & " ]  - البيان: [ " & EsalNote.Text.Trim & " ]   "
            ' WasDeleted, read before Del was reset, chooses between an undelete entry and an edit
            ' entry in the user history.
            If WasDeleted Then
                Dim BayanTaded As String = "إلغاء حذف [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(EsalID.Text) & " ]  إلى:- " & ShabkatArsheed & " عند الساعة: " & Now & "  "
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text), "إلغاء حذف إيصال", BayanTaded)
            Else
                Dim BayanTaded As String = "تعديل [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(EsalID.Text) & " ]  إلى:- " & ShabkatArsheed & " عند الساعة: " & Now & "  "
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text), "تعديل إيصال", BayanTaded)
            End If
        End If

        ' Runs for both new and edited receipts, once the TblEsal row exists and EsalID is known.
        SaveTblQaid()

        ' The EsalID key handler is re-run with its third argument True after storing.
        EsalID_KeyDown(Nothing, Nothing, True)
        BtnSave.Select()
        ' The invoice link is cleared so the next receipt on this form does not inherit it.
        TempFatoraID = 0
        ' Printing after save happens only for real clicks, while the new-after-save setting
        ' applies to every call.
        If Not IsNothing(e) Then
            If ProgDr("PrintAfterSave") = 1 Then
                BtnPrint_MouseDown(Nothing, Nothing)
            End If
        End If
        If ProgDr("NewAfterSave") = 1 Then
            BtnNew_Click(Nothing, Nothing)
        End If
    End Sub
End Class
