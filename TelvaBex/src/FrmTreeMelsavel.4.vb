' Provides the lookup combo boxes and the WhatsApp debt-claim command of the tree balance form.
' The currency and tree-group combo boxes open a FrmSearch dialog on click, on a button press or
' on the arrow keys, and clear on Backspace or Delete. A delete-button press is forwarded to the
' key handler and flagged so that the Click which follows it is ignored. The WhatsApp command
' takes the claim rows built from GridView1, lets the user review the template, fills in missing
' phone numbers per account, filters and enqueues the claims, starts the delivery worker and
' reports counts, offering a manual SMS route when something fails.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Partial Public Class FrmTreeMelsavel
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The delete button is handled as a Delete key press, and MarkDeleteButtonClick flags the
    ''' sender so that CurrName_Click consumes the Click raised by the same press instead of
    ''' reopening the search.
    ''' </summary>
    Private Sub CurrName_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles CurrName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            CurrName_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Delete))
            Return
        End If

        ' A read-only editor never opens the search, so a locked document cannot change its
        ' currency.
        If CurrName.ReadOnly = False Then
            Dim FrmSearch As New FrmSearch()
            FrmSearch.Query = "SELECT CurrID AS i, CurrID AS no, CurrName AS name, CurrCost AS Col5, CurrSarf AS Col6 FROM TblCurrency WHERE Del<>1"
            FrmSearch.GridView1.Columns.ColumnByName("colName").Caption = "العـمـلــة"
            FrmSearch.GridView1.Columns.ColumnByName("colCol5").Visible = True
            FrmSearch.GridView1.Columns.ColumnByName("colCol5").Caption = "سعر التكلفة"
            FrmSearch.GridView1.Columns.ColumnByName("colCol5").Width = 80
            FrmSearch.GridView1.Columns.ColumnByName("colCol6").Visible = True
            FrmSearch.GridView1.Columns.ColumnByName("colCol6").Caption = "سعر الصرف"
            FrmSearch.GridView1.Columns.ColumnByName("colCol6").Width = 80
            FrmSearch.GridView1.Columns.ColumnByName("colCol6").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
            FrmSearch.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
            FrmSearch.ShowDialog()
            ' A ReturnedNo of 0 means no row was picked, so CurrID and CurrName keep their earlier
            ' values.
            If Not FrmSearch.ReturnedNo = 0 Then
                CurrID.Text = FrmSearch.ReturnedNo
                CurrName.Text = FrmSearch.ReturnedName
            End If
        End If
    End Sub
    Private Sub CurrName_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles CurrName.KeyDown
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ' Up and Down open the currency search just as the button does; the sender and event
            ' arguments are passed as Nothing.
            CurrName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' In Standard style the user types freely, so Backspace and Delete keep their normal
            ' editing effect. In the other styles they clear both the hidden CurrID and the
            ' displayed name together.
            If CurrName.ReadOnly = False AndAlso CurrName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                CurrID.Text = ""
                CurrName.Text = ""
            End If
        End If
    End Sub
    Private Sub CurrName_Click(sender As Object, e As System.EventArgs) Handles CurrName.Click
        ' Returns early when this Click comes from the delete button, because CurrName_ButtonClick
        ' has already cleared the fields.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Return
        End If

        If CurrName.Properties.TextEditStyle <> TextEditStyles.Standard Then
            CurrName_ButtonClick(Nothing, Nothing)
        End If
    End Sub
    Private Sub CurrID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CurrID.TextChanged
        Dim c As System.Drawing.Color
        ' A nonzero CurrID shows the currency as chosen by greying the name box.
        If OBJ.ToDec(CurrID.Text, Nothing) <> 0 Then
            CurrName.BackColor = Drawing.Color.DarkGray
        Else
            CurrName.BackColor = c
        End If
        If OBJ.ToDec(CurrID.Text, Nothing) = 0 Then c = CurrName.BackColor
    End Sub

    Private Sub TreeGroup_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles TreeGroup.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeGroup_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Delete))
            Return
        End If

        ' TryCast lets this handler serve any ComboBoxEdit wired to it; any other sender is
        ' ignored.
        Dim Cb As DevExpress.XtraEditors.ComboBoxEdit = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        If Not IsNothing(Cb) Then
            Dim FrmSearch As New FrmSearch
            ' Lists the distinct non-empty values of the TblTree column named like the combo box,
            ' taken only from children of the current TreeID, so the combo's Name must match a
            ' column. Since i and no are fixed at 0, a pick is detected through ReturnedName
            ' rather than ReturnedNo.
            FrmSearch.Query = "SELECT DISTINCT i=0, no=0, " + Cb.Name + " AS name FROM TblTree WHERE " + Cb.Name + " IS NOT NULL AND " + Cb.Name + "<>'' AND TreeParentID=" & OBJ.ToDec(TreeID.Text, Nothing)
            ' The combo's Tag supplies the column caption.
            FrmSearch.GridView1.Columns.ColumnByName("colName").Caption = Cb.Tag
            FrmSearch.ShowDialog()
            If FrmSearch.ReturnedName <> "" Then
                Cb.Text = FrmSearch.ReturnedName
                Cb.Select()
            End If
        End If
    End Sub
    Private Sub TreeGroup_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TreeGroup.KeyDown
        Dim Cb As DevExpress.XtraEditors.ComboBoxEdit = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        If Not IsNothing(Cb) Then
            ' And binds tighter than Or, so this reads as (Return with blank text) or Up or Down;
            ' Return on a filled box does nothing here.
            If e.KeyCode = Keys.Return And Cb.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
                TreeGroup_ButtonClick(sender, Nothing)
            ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
                If Cb.Properties.TextEditStyle <> TextEditStyles.Standard Then
                    Cb.Text = ""
                End If
            End If
        End If
    End Sub
    Private Sub TreeGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TreeGroup.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Return
        End If

        ' Unlike CurrName_Click, this opens the search on the clicked combo itself, found through
        ' the sender.
        Dim Cb As DevExpress.XtraEditors.ComboBoxEdit = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        If Not IsNothing(Cb) Then
            If Cb.Properties.TextEditStyle <> TextEditStyles.Standard Then
                TreeGroup_ButtonClick(sender, Nothing)
            End If
        End If
    End Sub
    ''' <summary>
    ''' A stored value that is blank or "0" counts as unset. A missing ProgDr, a missing column or
    ''' any read error falls back to the built-in default template.
    ''' </summary>
    Private Function GetLastMelsavelSmsTemplate() As String
        Try
            If Not IsNothing(ProgDr) AndAlso ProgDr.Table.Columns.Contains("SMSLastMelsavelMessage") Then
                Dim SavedTemplate As String = Convert.ToString(ProgDr("SMSLastMelsavelMessage")).Trim()
                If SavedTemplate <> "" AndAlso SavedTemplate <> "0" Then Return SavedTemplate
            End If
        Catch
        End Try

        Return SMS_Sender.BuildDefaultMelsavelSmsTemplate()
    End Function
    ''' <summary>
    ''' Doubling single quotes keeps the template inside the N'...' Unicode literal; for example,
    ''' it's becomes it''s. When no positive IDNumber is found, the UPDATE has no WHERE clause and
    ''' writes every row of TblProgSetting.
    ''' </summary>
    Private Function SaveLastMelsavelSmsTemplate(ByVal MessageTemplate As String) As Boolean
        Try
            Dim SafeTemplate As String = If(MessageTemplate, "").Replace("'", "''")
            Dim SaveSql As String = "UPDATE TblProgSetting SET SMSLastMelsavelMessage=N'" + SafeTemplate + "'"
            Dim ProgID As Decimal = 0
            If Not IsNothing(ProgDr) AndAlso ProgDr.Table.Columns.Contains("IDNumber") Then ProgID = OBJ.ToDec(ProgDr("IDNumber"), Nothing)
            If ProgID <> 0 Then SaveSql += " WHERE IDNumber=" & ProgID
            ' OBJ.SqlCommand reports failure as a non-empty string, not by throwing.
            ERR = OBJ.SqlCommand(SaveSql, False)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure(
                    "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                    ERR,
                    "FrmTreeMelsavel.SaveLastMelsavelSmsTemplate",
                    Me,
                    MessageBoxIcon.Exclamation)
                Return False
            End If

            ' Updating the in-memory ProgDr lets GetLastMelsavelSmsTemplate return the new text
            ' without reloading the settings row.
            If Not IsNothing(ProgDr) AndAlso ProgDr.Table.Columns.Contains("SMSLastMelsavelMessage") Then ProgDr("SMSLastMelsavelMessage") = MessageTemplate

            VelratoReadOnlyDataLoader.ClearSessionCache()
            Return True
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex,
                "FrmTreeMelsavel.SaveLastMelsavelSmsTemplate",
                Me,
                ex.Message,
                MessageBoxIcon.Exclamation,
                "")
        End Try
        Return False
    End Function
    Private Sub BtnSendWhatsApp_Click(sender As Object, e As EventArgs) Handles BtnSendWhatsApp.Click
        ' Claims are built only from a grid whose balance output is current and complete. The busy
        ' flag keeps a second click from starting a parallel batch while the first is still
        ' running.
        If Not BalanceOutputIsCurrent() OrElse Not _balanceReport.AllComplete Then Return
        If _whatsAppDebtCommandBusy Then Return
        If Not GlobalVariables.FormAccess("الواتساب", False) Then
            XtraMessageBox.Show("عذراً... ترخيصك لا يدعم خدمة واتساب.", "مطالبات واتساب", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        If Not VelratoWhatsAppAccessPolicy.HasCurrentBarPermission(VelratoWorkspaceAuthorizationService.CurrentUserNumber()) Then
            XtraMessageBox.Show("ليس لديك صلاحية استخدام واتساب.", "مطالبات واتساب", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim MelsavelRows As List(Of VelratoSmsDebtRow) = SMS_Sender.BuildMelsavelSMSRowsFromGridView(GridView1)
        If MelsavelRows.Count = 0 Then
            XtraMessageBox.Show("لا توجد بيانات للإضافة.", "مطالبات واتساب", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim OwnerIdentity As Decimal
        ' The program settings row must give a positive IDNumber, because the runtime stores the
        ' last WhatsApp template under that owner identity.
        If ProgDr Is Nothing OrElse ProgDr.Table Is Nothing OrElse Not ProgDr.Table.Columns.Contains("IDNumber") OrElse IsDBNull(ProgDr("IDNumber")) OrElse Not Decimal.TryParse(Convert.ToString(ProgDr("IDNumber")), OwnerIdentity) OrElse OwnerIdentity <= 0D Then
            XtraMessageBox.Show("تعذر تحديد إعدادات البرنامج الحالية. أعد فتح النظام ثم حاول مجددًا.", "مطالبات واتساب", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' When the runtime cannot be composed, nothing has been queued, so the SMS fallback is
        ' offered without the duplicate warning.
        Dim Composition As SilaWhatsAppRuntimeCreateResult = VelratoWhatsAppRuntimeComposition.TryCreate(Nothing, Nothing)
        If Not Composition.Succeeded Then
            XtraMessageBox.Show(Composition.UserMessageArabic, "مطالبات واتساب", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            OfferManualSmsFallback(False)
            Return
        End If

        Dim QueuedCount As Integer = 0
        Dim SkippedCount As Integer = 0
        Dim FailedCount As Integer = 0
        Dim RuntimeStartRequested As Boolean = False
        Dim AccountNumbersSavedCount As Integer = 0
        Dim AccountNumbersNotSavedDueToPermission As Integer = 0

        ' The busy flag and the disabled button are set only after every early exit above, and the
        ' Finally block below restores them on every path, including the Returns inside the Try.
        _whatsAppDebtCommandBusy = True
        BtnSendWhatsApp.Enabled = False
        ' Using disposes the runtime whichever way the batch ends, including a cancelled review or
        ' an aborted phone prompt.
        Using Runtime As SilaWhatsAppCenterRuntime = Composition.Runtime
            Try
                Dim ReviewBox As New FrmMultiLineInputBox
                ReviewBox.Text = "مراجعة مطالبة واتساب"
                ReviewBox.LblText.Text = "الرجاء مراجعة أو تعديل نص رسالة واتساب..."
                Dim LastTemplate As String = Runtime.ReadWhatsAppLastMelsavelMessage(OwnerIdentity)
                ReviewBox.TempReturnedText = If(String.IsNullOrWhiteSpace(LastTemplate), SMS_Sender.BuildDefaultMelsavelSmsTemplate(), LastTemplate)
                ReviewBox.ShowDialog()
                ' The review dialog reports cancellation by returning the literal text "Cancel".
                If ReviewBox.TempReturnedText = "Cancel" Then Return

                Dim WhatsAppTemplate As String = If(ReviewBox.TempReturnedText, String.Empty).Trim()
                If WhatsAppTemplate = String.Empty Then
                    XtraMessageBox.Show("لا يمكن إضافة مطالبة بدون نص.", "مطالبات واتساب", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If

                ' The template is saved before any claim is built, so it persists even when the
                ' batch is later abandoned.
                Runtime.SaveWhatsAppLastMelsavelMessage(OwnerIdentity, WhatsAppTemplate)

                Dim ClaimInputs As New List(Of SilaWhatsAppDebtClaimInput)
                ' Caches the phone resolved for each account so that an account appearing on
                ' several rows prompts the user only once.
                Dim ResolvedNumbersByAccount As New Dictionary(Of Long, String)
                Dim RowPosition As Integer = 0
                For GridRowHandle As Integer = 0 To GridView1.DataRowCount - 1
                    ' Grid data rows and MelsavelRows are paired by position, as the sender walks the
                    ' same data rows. Data rows beyond MelsavelRows.Count are not claimed.
                    If RowPosition >= MelsavelRows.Count Then Exit For

                    Dim DebtRow As VelratoSmsDebtRow = MelsavelRows(RowPosition)
                    RowPosition += 1
                    ' Each row gets its own message by filling the reviewed template with that
                    ' row's values.
                    DebtRow.SMS_CustomMessage = SMS_Sender.BuildMelsavelSmsTemplateMessage(DebtRow, WhatsAppTemplate, "")
                    Dim AccountId As Long
                    ' A blank or non-numeric colTreeID leaves AccountId at 0. Such a row skips the
                    ' phone lookup and is later enqueued with a null account id.
                    Long.TryParse(Convert.ToString(GridView1.GetRowCellValue(GridRowHandle, colTreeID)), AccountId)
                    Dim Phone As String = DebtRow.SMS_MobileNo
                    ' Short-circuiting matters here: when no phone is needed, the row's own number
                    ' is kept. When one is needed and the account was resolved earlier,
                    ' TryGetValue overwrites Phone with the cached number.
                    If AccountId > 0 AndAlso
                       SilaWhatsAppRecipientPhoneWorkflow.NeedsPhone(String.Empty, Phone) AndAlso
                       Not ResolvedNumbersByAccount.TryGetValue(AccountId, Phone) Then
                        Dim AccountPhone As SilaWhatsAppAccountPhone = Runtime.ReadAccountPhone(AccountId)
                        ' If the number cannot be resolved, for example because the user dismisses
                        ' the editor, the whole batch ends with nothing queued, since enqueuing
                        ' happens only after this loop.
                        If Not SilaWhatsAppRecipientPhoneWorkflow.TryResolve(AccountPhone.CountryCode, AccountPhone.MobileNo, DebtRow.SMS_TreeName, Function(AccountName) FrmWhatsAppRecipientEditor.RequestAccountPhone(Me, AccountName), Phone) Then Return
                        ResolvedNumbersByAccount(AccountId) = Phone
                    End If
                    ' For example, account 1205 at grid row handle 3 gets the durable id
                    ' "Debt:1205:3", so rows of the same account stay distinct.
                    ClaimInputs.Add(New SilaWhatsAppDebtClaimInput With {
                        .DurableId = "Debt:" & AccountId.ToString() & ":" & GridRowHandle.ToString(),
                        .AccountId = AccountId,
                        .Name = DebtRow.SMS_TreeName,
                        .Phone = Phone,
                        .Message = DebtRow.SMS_CustomMessage
                    })
                Next

                ' Prepare splits the preview into Eligible and Excluded claims; the excluded ones
                ' are reported through BuildWhatsAppDebtExclusionSummary.
                Dim Preparation As VelratoWhatsAppDebtPreparation = VelratoWhatsAppDebtClaimService.Prepare(
                    VelratoWhatsAppDebtClaimService.CreatePreview(ClaimInputs))
                SkippedCount = Preparation.Excluded.Count
                If Preparation.Eligible.Count = 0 Then
                    XtraMessageBox.Show("لا توجد مطالبات مؤهلة للإضافة إلى قائمة واتساب." + vbCrLf + BuildWhatsAppDebtExclusionSummary(Preparation.Excluded), "مطالبات واتساب", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                For Each Claim In Preparation.Eligible
                    ' Each enqueue is isolated, so one failing claim is counted and marked Failed
                    ' without stopping the rest.
                    Try
                        Dim Job As SilaWhatsAppOutboxJob = Runtime.Enqueue(
                            Claim.RequestId,
                            Claim.RecipientE164,
                            Claim.Message,
                            "DebtStatement",
                            Claim.DurableId,
                            Nothing,
                            Nothing,
                            Nothing,
                            If(Claim.AccountId > 0, New Long?(Claim.AccountId), New Long?))
                        Claim.Outcome = "Queued"
                        QueuedCount += 1
                        ' Enqueue may also save the resolved number to the account, or report that
                        ' this user lacks the permission to do so; both cases are counted for the
                        ' summary.
                        If Job.AccountPhoneWasSaved Then AccountNumbersSavedCount += 1
                        If Job.AccountPhoneSaveDenied Then AccountNumbersNotSavedDueToPermission += 1
                    Catch
                        Claim.Outcome = "Failed"
                        FailedCount += 1
                    End Try
                Next

                Dim AppHostStartResult As SilaWhatsAppApplicationWorkerStartResult = Nothing
                ' The worker host is started only when at least one claim was queued.
                If QueuedCount > 0 Then
                    RuntimeStartRequested = True
                    AppHostStartResult = VelratoWhatsAppApplicationWorkerHost.EnsureStarted()
                End If
                ' The delivery note stays empty when no start was attempted or the worker is
                ' running; otherwise it carries the host's own message.
                Dim DeliveryNote As String = If(AppHostStartResult Is Nothing OrElse AppHostStartResult.IsRunning, "", vbCrLf & AppHostStartResult.UserMessageArabic)
                XtraMessageBox.Show(
                    "تمت الإضافة إلى القائمة: " & QueuedCount.ToString() & vbCrLf &
                    "مستبعدة: " & SkippedCount.ToString() & vbCrLf &
                    BuildWhatsAppDebtExclusionSummary(Preparation.Excluded) & vbCrLf &
                    "تعذر إضافتها: " & FailedCount.ToString() & vbCrLf &
                    "أرقام حُفظت في الحسابات: " & AccountNumbersSavedCount.ToString() &
                    If(AccountNumbersNotSavedDueToPermission = 0, "",
                        vbCrLf & "لم تُحفظ بعض الأرقام لعدم توفر صلاحية تعديل الحسابات.") &
                    DeliveryNote,
                    "مطالبات واتساب",
                    MessageBoxButtons.OK,
                    If(FailedCount = 0 AndAlso (AppHostStartResult Is Nothing OrElse AppHostStartResult.IsRunning), MessageBoxIcon.Information, MessageBoxIcon.Warning))
                ' The fallback warns about duplicates only when part of the batch already went to
                ' WhatsApp.
                If FailedCount > 0 Then OfferManualSmsFallback(QueuedCount > 0)
            Catch ex As Exception
                ' RuntimeStartRequested shows that the failure came after claims were queued, so
                ' the message tells the user that the queued messages remain saved.
                Dim RuntimeNote As String = If(RuntimeStartRequested,
                    vbCrLf & "تعذر تشغيل خدمة الإرسال بعد حفظ الرسائل. ستبقى الرسائل محفوظة في القائمة ويمكن إعادة تشغيل الخدمة من مركز واتساب.",
                    String.Empty)
                XtraMessageBox.Show(
                    "تعذر إكمال مطالبات واتساب." & vbCrLf &
                    "تمت الإضافة إلى القائمة: " & QueuedCount.ToString() & vbCrLf &
                    "مستبعدة: " & SkippedCount.ToString() & vbCrLf &
                    "تعذر إضافتها: " & FailedCount.ToString() & RuntimeNote,
                    "مطالبات واتساب",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Warning)
                OfferManualSmsFallback(QueuedCount > 0)
            Finally
                BtnSendWhatsApp.Enabled = True
                _whatsAppDebtCommandBusy = False
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Only InvalidPhone is counted as invalid, and Duplicate and DuplicateIdentity as duplicates;
    ''' other outcomes are in neither count. A null list gives zeros.
    ''' </summary>
    Private Function BuildWhatsAppDebtExclusionSummary(
        ByVal excluded As IEnumerable(Of SilaWhatsAppDebtClaimOutcome)) As String
        Dim ValidationFailures As Integer = 0
        Dim DuplicateFailures As Integer = 0
        If excluded IsNot Nothing Then
            For Each Row In excluded
                Dim Outcome As String = If(Row.Outcome, String.Empty)
                If Outcome = "InvalidPhone" Then
                    ValidationFailures += 1
                ElseIf Outcome = "Duplicate" OrElse Outcome = "DuplicateIdentity" Then
                    DuplicateFailures += 1
                End If
            Next
        End If

        Return "رقم غير صالح: " & ValidationFailures.ToString() &
            vbCrLf & "مكرر: " & DuplicateFailures.ToString()
    End Function

    ''' <summary>
    ''' Sends nothing itself; answering Yes only moves focus to BtnSendSMS so the user can pick the
    ''' SMS route by hand.
    ''' </summary>
    Private Sub OfferManualSmsFallback(ByVal partialWhatsAppQueue As Boolean)
        Dim AmbiguityNote As String =
            If(partialWhatsAppQueue, vbCrLf & "تنبيه: بعض الرسائل أضيفت إلى واتساب؛ راجع النتائج قبل إرسال SMS لتجنب التكرار.", String.Empty)
        Dim Answer As DialogResult = XtraMessageBox.Show(
            "لن يتم التحويل إلى SMS تلقائيًا." & AmbiguityNote & vbCrLf &
            "هل تريد الانتقال إلى زر SMS لاختياره يدويًا؟",
            "خيار SMS يدوي",
            MessageBoxButtons.YesNo,
            MessageBoxIcon.Question)
        If Answer = DialogResult.Yes Then
            BtnSendSMS.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Awaiting the search keeps the form responsive while account balances load.
    ''' </summary>
    Private Async Sub BtnSearch_Click(sender As Object, e As EventArgs) Handles BtnSearch.Click
        Await SearchAccountBalancesAsync()
    End Sub
End Class
