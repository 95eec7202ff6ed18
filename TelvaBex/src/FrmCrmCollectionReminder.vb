''' <summary>
''' نموذج صغير لتسجيل وعد السداد المتفق وإنشاء متابعة التحصيل لمسؤول الحساب، مع خيار إرسال مطالبة
''' واتساب (بقالب مطالبة الديون).
''' </summary>
Public Class FrmCrmCollectionReminder

    Private ReadOnly service As SilaCrmService
    Private ReadOnly crmPartyId As Long
    Private ReadOnly accountId As Long
    Private ReadOnly accountName As String
    Private ReadOnly balance As Decimal
    Private ReadOnly currencyName As String
    Private ReadOnly whatsappAllowed As Boolean
    Private createdFollowUpId As Long?

    Public Sub New(s As SilaCrmService, partyId As Long, partyName As String,
                   treeId As Long, treeName As String, partyBalance As Decimal, currName As String)
        Me.InitializeComponent()
        Me.service = s
        Me.crmPartyId = partyId
        Me.accountId = treeId
        ' A blank account name falls back to the party name, so the WhatsApp claim always has a
        ' name to address.
        Me.accountName = If(String.IsNullOrWhiteSpace(treeName), partyName, treeName)
        Me.balance = partyBalance
        Me.currencyName = currName

        ' The balance is shown with three decimal places, e.g. a balance of 1250.5 is displayed as
        ' 1,250.500 followed by the currency name.
        Me.PartyValue.Text = partyName & " — " & Me.balance.ToString("n3") & " " & currName
        ' The promised date defaults to one week after today, and the user can change it before
        ' saving.
        Me.PromisedEdit.DateTime = Date.Today.AddDays(7)

        ' إرسال الواتساب: صلاحية الإرسال + ترخيص الخدمة + الصلاحية الجارية، وله حساب مستهدف.
        Dim access As SilaCrmAccess = Me.service.GetAccess()
        Dim currentUserNumber As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        ' Sending needs three things: the CRM send right, the WhatsApp licence flag and the
        ' current user's bar permission. AndAlso stops at the first one that fails.
        Me.whatsappAllowed = access.CanSend AndAlso GlobalVariables.FormAccess("الواتساب", False) AndAlso
                             VelratoWhatsAppAccessPolicy.HasCurrentBarPermission(currentUserNumber)
        ' The checkbox is shown and enabled only when sending is allowed and there is a target
        ' account (accountId > 0), because the claim is sent to that account.
        Me.SendCheck.Visible = Me.whatsappAllowed AndAlso Me.accountId > 0
        Me.SendCheck.Enabled = Me.SendCheck.Visible

        Me.StatusLabel.Text = "حدد الموعد المتفق عليه ثم اضغط «حفظ»."
        VelratoCrmUi.Attach(Me, Nothing)
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        Try
            ' A date is required: an empty or DBNull value ends the save here, before any
            ' follow-up is created.
            If Me.PromisedEdit.EditValue Is Nothing OrElse IsDBNull(Me.PromisedEdit.EditValue) Then
                Throw New ArgumentException("حدد موعد السداد المتفق")
            End If
            ' Only the calendar date is kept, so any time of day picked in the editor is dropped.
            Dim promisedDate As Date = Me.PromisedEdit.DateTime.Date

            ' The follow-up is created only once per form. If a later step fails and the user
            ' clicks Save again, the stored id is reused instead of creating a duplicate
            ' follow-up.
            If Not Me.createdFollowUpId.HasValue Then
                Me.createdFollowUpId = Me.service.CreateCollectionFollowUp(Me.crmPartyId, promisedDate, Me.NoteEdit.Text)
            End If
            Dim followUpId As Long = Me.createdFollowUpId.Value

            Dim claimNote As String = ""
            ' Enabled and accountId are checked again with Checked, so a claim is sent only when
            ' the checkbox was really usable.
            If Me.SendCheck.Checked AndAlso Me.SendCheck.Enabled AndAlso Me.accountId > 0 Then
                claimNote = Me.SendDebtClaim()
            End If

            ' DialogResult is set to OK only after the follow-up exists and any claim step has
            ' returned, so the caller sees OK only on full success.
            Me.DialogResult = DialogResult.OK
            Me.StatusLabel.Text = "أُنشئت متابعة التحصيل رقم " & followUpId.ToString("n0") & " لوعد السداد " & promisedDate.ToString("yyyy/MM/dd") & If(claimNote = "", "", " — " & claimNote)
            Me.Close()
        Catch ex As Exception
            Me.StatusLabel.Text = ex.Message
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex,
                "FrmCrmCollectionReminder",
                Me,
                ex.Message,
                MessageBoxIcon.Hand,
                "")
        End Try
    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles BtnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns a short status note that is added to the save message. Missing licence, permission,
    ''' settings or runtime, or empty text, throw instead of returning.
    ''' </summary>
    Private Function SendDebtClaim() As String
        Dim queuedCount As Integer = 0
        Dim failedCount As Integer = 0
        ' The licence and permission are checked again at send time instead of relying on the flag
        ' computed in the constructor.
        If Not GlobalVariables.FormAccess("الواتساب", False) Then
            Throw New InvalidOperationException("ترخيصك لا يدعم خدمة واتساب")
        End If
        Dim currentUserNumber As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        If Not VelratoWhatsAppAccessPolicy.HasCurrentBarPermission(currentUserNumber) Then
            Throw New UnauthorizedAccessException("ليس لديك صلاحية استخدام واتساب")
        End If
        Dim programSettingsNumber As Decimal
        ' The program-settings number must come from a present, non-null IDNumber column that
        ' parses as a decimal greater than zero. Any failing step throws.
        If TelvaBexModule.ProgDr Is Nothing OrElse
           TelvaBexModule.ProgDr.Table Is Nothing OrElse
           Not TelvaBexModule.ProgDr.Table.Columns.Contains("IDNumber") OrElse
           IsDBNull(TelvaBexModule.ProgDr("IDNumber")) OrElse
           Not Decimal.TryParse(Convert.ToString(TelvaBexModule.ProgDr("IDNumber")), programSettingsNumber) OrElse
           programSettingsNumber <= 0D Then
            Throw New InvalidOperationException("تعذر تحديد إعدادات البرنامج الحالية. أعد فتح النظام ثم حاول مجددًا.")
        End If
        Dim whatsappRuntimeResult As SilaWhatsAppRuntimeCreateResult = VelratoWhatsAppRuntimeComposition.TryCreate(Nothing, Nothing)
        If Not whatsappRuntimeResult.Succeeded Then
            Throw New InvalidOperationException(whatsappRuntimeResult.UserMessageArabic)
        End If

        ' The Using block disposes the runtime after the enqueue loop and the worker start.
        Using whatsappRuntime As SilaWhatsAppCenterRuntime = whatsappRuntimeResult.Runtime
            Dim reviewedText As String
            Using frm As New FrmMultiLineInputBox()
                frm.Text = "مراجعة مطالبة واتساب"
                frm.LblText.Text = "الرجاء مراجعة أو تعديل نص رسالة واتساب..."
                Dim whatsAppText As String = whatsappRuntime.ReadWhatsAppLastMelsavelMessage(programSettingsNumber)
                ' The last saved claim text is offered for review. If none is stored, the default
                ' template is used.
                frm.TempReturnedText = If(String.IsNullOrWhiteSpace(whatsAppText), SMS_Sender.BuildDefaultMelsavelSmsTemplate(), whatsAppText)
                frm.ShowDialog()
                reviewedText = frm.TempReturnedText
            End Using
            ' Reviewed text equal to the literal "Cancel" counts as the user cancelling, so
            ' nothing is saved or sent.
            If reviewedText = "Cancel" Then
                Return "لم ترسل مطالبة واتساب."
            End If
            Dim message As String = If(reviewedText, String.Empty).Trim()
            If message = String.Empty Then
                Throw New ArgumentException("لا يمكن إضافة مطالبة بدون نص.")
            End If
            ' The reviewed text is saved before sending, so it becomes the starting text next
            ' time, even if no claim ends up queued.
            whatsappRuntime.SaveWhatsAppLastMelsavelMessage(programSettingsNumber, message)

            Dim debtRowModel As VelratoSmsDebtRow = New VelratoSmsDebtRow() With {
                .SMS_TreeName = Me.accountName,
                .SMS_TreeMelsavel = Me.balance,
                .SMS_CurrName = Me.currencyName
            }
            debtRowModel.SMS_CustomMessage = SMS_Sender.BuildMelsavelSmsTemplateMessage(debtRowModel, message, "")
            Dim phone As String = debtRowModel.SMS_MobileNo
            Dim accountPhone As SilaWhatsAppAccountPhone = whatsappRuntime.ReadAccountPhone(Me.accountId)
            ' When no usable phone is found, the account's stored country code and mobile number
            ' are tried first, then the user is asked through the recipient editor. Declining ends
            ' the claim without error.
            If SilaWhatsAppRecipientPhoneWorkflow.NeedsPhone(String.Empty, phone) AndAlso
               Not SilaWhatsAppRecipientPhoneWorkflow.TryResolve(accountPhone.CountryCode, accountPhone.MobileNo, accountName,
                                         Function(name As String) FrmWhatsAppRecipientEditor.RequestAccountPhone(Me, name),
                                         phone) Then
                Return "لم ترسل مطالبة واتساب."
            End If
            Dim previewItems As New List(Of SilaWhatsAppDebtClaimInput) From {
                New SilaWhatsAppDebtClaimInput() With {
                    .DurableId = "Debt:" & Me.accountId.ToString(Globalization.CultureInfo.InvariantCulture) & ":crm",
                    .AccountId = Me.accountId,
                    .Name = Me.accountName,
                    .Phone = phone,
                    .Message = debtRowModel.SMS_CustomMessage
                }
            }
            ' Preparation keeps only recipients with a valid number and documented contact
            ' consent. An empty result returns a note instead of throwing.
            Dim prepared As VelratoWhatsAppDebtPreparation = VelratoWhatsAppDebtClaimService.Prepare(VelratoWhatsAppDebtClaimService.CreatePreview(previewItems))
            If prepared.Eligible.Count = 0 Then
                Return "لا مطالبة واتساب مؤهلة (رقم غير صالح أو بلا موافقة تواصل موثقة)."
            End If
            For Each item As SilaWhatsAppDebtClaimOutcome In prepared.Eligible
                ' Each enqueue has its own Try, so one failure is counted and the loop goes on to
                ' the remaining items.
                Try
                    whatsappRuntime.Enqueue(item.RequestId, item.RecipientE164, item.Message, "DebtStatement", item.DurableId, Nothing, Nothing, Nothing, Me.accountId)
                    queuedCount += 1
                Catch
                    failedCount += 1
                End Try
            Next

            ' The background worker is started only when at least one message was queued.
            If queuedCount > 0 Then
                VelratoWhatsAppApplicationWorkerHost.EnsureStarted()
            End If
        End Using

        If queuedCount = 0 Then Return "تعذر إضافة مطالبة واتساب."
        ' With one item queued and none failed, the plain success note is returned. If some also
        ' failed, the note includes the failed count.
        Return If(failedCount = 0, "أُضيفت مطالبة واتساب إلى القائمة.", "أُضيفت مطالبة واتساب، وتعذر إضافة " & failedCount.ToString("n0") & ".")
    End Function

End Class
