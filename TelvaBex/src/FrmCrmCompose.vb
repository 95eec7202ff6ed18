' Composes a WhatsApp message to one contact of a CRM record and queues it for sending. The
' constructor loads the record, the contacts of its party and the message templates, then enables
' Send only if the customer-only check passes. Choosing a template fills the message body by
' replacing its brace placeholders. Send re-reads the data, checks the text, shows a review box,
' locks the inputs and queues the message under the form's fixed request id, then starts the
' sending worker.
Imports DevExpress.XtraEditors
Imports System.Data.SqlClient
Imports System.IO
Public Class FrmCrmCompose
    Private ReadOnly service As SilaCrmService
    Private ReadOnly kind As String
    Private ReadOnly id As Long
    Private ReadOnly entityName As String
    ''' <summary>
    ''' Created once per form instance, so every Send retry on this form queues under the same
    ''' reference.
    ''' </summary>
    Private ReadOnly requestId As Guid = Guid.NewGuid()
    ''' <summary>
    ''' An empty string means no attachment.
    ''' </summary>
    Private selectedPath As String = ""
    ''' <summary>
    ''' Set once queuing starts, so later failures add a note that the user can retry with the same
    ''' reference.
    ''' </summary>
    Private attempted As Boolean

    Public Sub New(s As SilaCrmService, entityKind As String, entityId As Long)
        InitializeComponent()
        service = s
        kind = entityKind
        id = entityId
        Dim item = service.Read(kind, id)
        ' A Party record is its own party; any other kind uses its PartyId column. For example, a
        ' record with PartyId 7 lists the contacts of party 7.
        Dim partyId = If(kind = "Party", id, CLng(item("PartyId")))
        entityName = CStr(item("Name"))
        ContactsEdit.Properties.DataSource = service.List("Contact", partyId, False, "")
        ContactsEdit.Properties.DisplayMember = "Name"
        ContactsEdit.Properties.ValueMember = "ID"
        Dim templates = service.List("Lookup", 0L, False, "")
        templates.DefaultView.RowFilter = "Kind='Template'"
        ' ToTable copies only the rows that pass the Kind='Template' filter into a new table.
        TemplatesEdit.Properties.DataSource = templates.DefaultView.ToTable()
        TemplatesEdit.Properties.DisplayMember = "Name"
        TemplatesEdit.Properties.ValueMember = "ID"
        ApplyCustomerOnlyRule(partyId)
        VelratoCrmUi.Attach(Me, Nothing)
    End Sub

    Private Sub ApplyCustomerOnlyRule(partyId As Long)
        Dim ok = False
        Dim reason = ""
        Try
            ' Any exception from opening the connection or from the check leaves ok False and
            ' keeps the exception message as the reason.
            Using cn = service.OpenForCustomerFile()
                ok = SilaCrmService.CustomerOnlyAllowed(cn, partyId, Nothing)
            End Using
        Catch ex As Exception
            reason = ex.Message
        End Try
        BtnSend.Enabled = ok
        ' An empty reason means the check ran and refused, so the customers-only notice is shown.
        ' Otherwise the notice says the check could not be made.
        If Not ok Then StatusLabel.Text = If(reason = "", "الإرسال من علاقات العملاء للعملاء فقط.", "تعذر التحقق من نوع العميل قبل الإرسال: " & reason)
    End Sub

    Private Sub TemplatesEdit_EditValueChanged(sender As Object, e As EventArgs) Handles TemplatesEdit.EditValueChanged
        Dim row = TryCast(TemplatesEdit.GetSelectedDataRow(), DataRowView)
        If row Is Nothing Then Return
        Dim name = ContactsEdit.Text
        ' Without a chosen contact, the name placeholder stays in the text. The body is rebuilt
        ' only when the template changes, so picking a contact afterwards does not update it.
        MessageEdit.Text = Convert.ToString(row("Body")).Replace("{الاسم}", If(ContactsEdit.EditValue Is Nothing, "{الاسم}", name)).Replace("{الموضوع}", entityName).Replace("{المنشأة}", TelvaBexModule.SysCompanyName).Replace("{الموظف}", "مستخدم " & VelratoWorkspaceAuthorizationService.CurrentUserNumber().ToString())
    End Sub

    Private Sub BtnAttach_Click(sender As Object, e As EventArgs) Handles BtnAttach.Click
        Using d As New OpenFileDialog()
            d.Filter = "مستند أو صورة|*.pdf;*.png;*.jpg;*.jpeg;*.docx;*.xlsx"
            d.Title = "اختر المرفق المسموح بمشاركته"
            ' Cancelling the dialog keeps any earlier attachment.
            If d.ShowDialog(Me) = DialogResult.OK Then
                selectedPath = d.FileName
                AttachmentValue.Text = Path.GetFileName(selectedPath)
            End If
        End Using
    End Sub

    Private Sub BtnRemoveAttach_Click(sender As Object, e As EventArgs) Handles BtnRemoveAttach.Click
        selectedPath = ""
        AttachmentValue.Text = "لا يوجد مرفق"
    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles BtnCancel.Click
        Close()
    End Sub

    Private Sub BtnSend_Click(sender As Object, e As EventArgs) Handles BtnSend.Click
        Try
            ' Re-reads the record before sending; the result is discarded, and any exception
            ' aborts the send.
            service.Read(kind, id)
            ' A null edit value converts to 0.
            Dim contactId = Convert.ToInt64(ContactsEdit.EditValue)
            Dim contact = service.Read("Contact", contactId)
            If SilaCrmRules.HasUnresolvedTokens(MessageEdit.Text) Then Throw New ArgumentException("أكمل الخانات بين الأقواس قبل الإرسال")
            Dim att = If(selectedPath = "", Nothing, SilaCrmDesktop.MakeAttachment(selectedPath))

            Dim review = ContactsEdit.Text & Environment.NewLine & Convert.ToString(contact("WhatsApp")) & Environment.NewLine & Environment.NewLine & MessageEdit.Text & Environment.NewLine & "المرفق: " & AttachmentValue.Text
            ' Any answer other than OK returns without queuing or changing state.
            If DevExpress.XtraEditors.XtraMessageBox.Show(Me, review, "مراجعة الإرسال", MessageBoxButtons.OKCancel) <> DialogResult.OK Then Return
            Dim runtimeResult = VelratoWhatsAppRuntimeComposition.TryCreate(Nothing, Nothing)
            If Not runtimeResult.Succeeded Then Throw New InvalidOperationException(runtimeResult.UserMessageArabic)
            attempted = True
            ' Inputs are locked so that a retry under the same request id sends the same content.
            ContactsEdit.Enabled = False
            TemplatesEdit.Enabled = False
            MessageEdit.Properties.ReadOnly = True
            BtnAttach.Enabled = False
            BtnRemoveAttach.Enabled = False
            Using runtime = runtimeResult.Runtime
                ' Tags the message with the source "CRM." plus the kind, and a reference of record
                ' id and contact id, such as "42:9". The Using block disposes the runtime once the
                ' message is queued.
                runtime.Enqueue(requestId, Convert.ToString(contact("WhatsApp")), MessageEdit.Text, "CRM." & kind, id.ToString() & ":" & contactId.ToString(), Nothing, Nothing, att, Nothing)
            End Using
            Dim workerStatus = VelratoWhatsAppApplicationWorkerHost.EnsureStarted()
            ' The message is already queued, so only the wording depends on whether the worker is
            ' running.
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, If(workerStatus.IsRunning, "أضيفت الرسالة إلى الطابور. راقب حالتها في سجل الرسائل.", "أضيفت الرسالة إلى الطابور؛ جهاز الإرسال يحتاج تشغيلًا أو مراجعة إعداداته."), "واتساب")
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmCrmCompose.New", Me, ex.Message & If(attempted, Environment.NewLine & "يمكن إعادة المحاولة هنا بنفس مرجع الطلب؛ راجع السجل قبل إنشاء رسالة جديدة.", ""), MessageBoxIcon.Error, "")
        End Try
    End Sub

End Class
