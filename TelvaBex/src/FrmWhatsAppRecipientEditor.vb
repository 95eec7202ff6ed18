''' <summary>
''' A modal dialog that collects a recipient name and phone number and reports them as a model plus
''' a commit action of Save, SaveAndAddAnother or Cancel. The constructors fill the text boxes from
''' the supplied model and set the commit result to Cancel, so any close that bypasses Commit
''' reports Cancel. RequestAccountPhone reuses the form in an account-phone mode:
''' ConfigureAccountPhoneRequest runs before the dialog is shown, makes the name read-only, hides
''' add-another and makes Commit normalize the phone. Commit validates the input and closes with OK,
''' while Esc closes with Cancel but keeps the typed values.
''' </summary>
Friend Class FrmWhatsAppRecipientEditor

    Private _result As VelratoWhatsAppRecipientEditModel
    Private _commitResult As VelratoWhatsAppRecipientEditResult
    Private _accountPhoneRequestMode As Boolean

    Public Sub New()
        InitializeComponent()

        _result = New VelratoWhatsAppRecipientEditModel()
        _commitResult = New VelratoWhatsAppRecipientEditResult(VelratoWhatsAppDialogCommitAction.Cancel, _result)
    End Sub

    Friend Sub New(initialValue As VelratoWhatsAppRecipientEditModel)
        Me.New()

        ' A Nothing argument keeps the empty model created by the parameterless constructor, so
        ' the text boxes end up empty.
        If initialValue IsNot Nothing Then _result = initialValue.Copy()
        TxtName.Text = If(_result.Name, String.Empty)
        TxtPhone.Text = If(_result.Phone, String.Empty)
        ' Rebuilt here because _result may have been replaced above, and the earlier Cancel result
        ' still wraps the old model.
        _commitResult = New VelratoWhatsAppRecipientEditResult(VelratoWhatsAppDialogCommitAction.Cancel, _result)
    End Sub

    Friend Shared Function RequestAccountPhone(owner As IWin32Window, accountName As String) As String
        Dim model As New VelratoWhatsAppRecipientEditModel With {
            .Name = If(accountName, String.Empty),
            .Phone = String.Empty
        }

        Using dialog As New FrmWhatsAppRecipientEditor(model)
            dialog.ConfigureAccountPhoneRequest()

            Dim result As DialogResult = If(owner Is Nothing,
                dialog.ShowDialog(),
                dialog.ShowDialog(owner))

            ' Only Commit sets OK, and in this mode it has already normalized the phone, so every
            ' other way of closing, including Esc, returns Nothing.
            If result <> DialogResult.OK Then Return Nothing
            Return dialog.Result.Phone
        End Using
    End Function

    Friend Sub ConfigureAccountPhoneRequest()
        ' Shown and Commit read this flag to move focus to the phone box, choose the warning text
        ' and normalize the number.
        _accountPhoneRequestMode = True
        Text = "أدخل رقم هاتف هذا الحساب"
        RecipientHeaderGroup.Text = "أدخل رقم هاتف هذا الحساب"
        LblHeaderDescription.Text = "أدخل الرقم بصيغته المحلية أو الدولية للمتابعة بالإرسال."
        TxtName.Properties.ReadOnly = True
        TxtName.TabStop = False
        BtnAcceptAndAddAnother.Visible = False
        BtnAccept.Text = "متابعة"
        BtnAccept.ToolTip = "اعتماد الرقم لهذه الرسالة"
    End Sub

    Private Sub FrmWhatsAppRecipientEditor_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' In this mode the name box is read-only and skipped by Tab, so focus goes straight to the
        ' phone box.
        If _accountPhoneRequestMode Then TxtPhone.Focus()
    End Sub

    Friend ReadOnly Property Result() As VelratoWhatsAppRecipientEditModel
        Get
            Return _result.Copy()
        End Get
    End Property

    Friend ReadOnly Property CommitResult() As VelratoWhatsAppRecipientEditResult
        Get
            Return New VelratoWhatsAppRecipientEditResult(_commitResult.Action, _commitResult.Model)
        End Get
    End Property

    Private Sub BtnAccept_Click(sender As Object, e As EventArgs) Handles BtnAccept.Click
        Commit(VelratoWhatsAppDialogCommitAction.Save)
    End Sub

    Private Sub BtnAcceptAndAddAnother_Click(sender As Object, e As EventArgs) Handles BtnAcceptAndAddAnother.Click
        Commit(VelratoWhatsAppDialogCommitAction.SaveAndAddAnother)
    End Sub

    Private Sub Commit(action As VelratoWhatsAppDialogCommitAction)

        Dim value As New VelratoWhatsAppRecipientEditModel With {
            .Name = TxtName.Text.Trim(),
            .Phone = TxtPhone.Text.Trim()
        }

        ' On failure the dialog stays open and focus moves to the phone box, even if the name was
        ' the missing value.
        If Not value.HasRequiredValues() Then
            DevExpress.XtraEditors.XtraMessageBox.Show(Me,
                If(_accountPhoneRequestMode, "أدخل رقم هاتف هذا الحساب للمتابعة.", "أدخل رقم واتساب للمستلم."),
                If(_accountPhoneRequestMode, "أدخل رقم هاتف هذا الحساب", "إضافة مستلم"),
                MessageBoxButtons.OK,
                MessageBoxIcon.Exclamation)
            TxtPhone.Focus()
            Return
        End If

        If _accountPhoneRequestMode Then
            Try
                ' Only ArgumentException is reported as an invalid number, and any other exception
                ' from NormalizePhone propagates out of the click handler.
                value.Phone = SilaWhatsAppCenterPresenter.NormalizePhone(String.Empty, value.Phone)
            Catch ex As ArgumentException
                DevExpress.XtraEditors.XtraMessageBox.Show(Me,
                    "رقم الهاتف غير صالح. أدخل رقمًا محليًا مثل 0912345678 أو رقمًا دوليًا يبدأ بعلامة +.",
                    "أدخل رقم هاتف هذا الحساب",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Exclamation)
                TxtPhone.Focus()
                TxtPhone.SelectAll()
                Return
            End Try
        End If

        ' _result changes only on a successful commit, so Result returns the constructor's model
        ' after a cancel.
        _result = value
        _commitResult = New VelratoWhatsAppRecipientEditResult(action, value)
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub CloseFromEsc()
        Dim value As New VelratoWhatsAppRecipientEditModel With {
            .Name = TxtName.Text.Trim(),
            .Phone = TxtPhone.Text.Trim()
        }
        ' A cancel still carries the trimmed text, so a caller can read what was typed while
        ' Result keeps the earlier model.
        _commitResult = New VelratoWhatsAppRecipientEditResult(VelratoWhatsAppDialogCommitAction.Cancel, value)
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub FrmWhatsAppRecipientEditor_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Only a bare Escape closes the dialog, and only when VelratoEscClose.ShouldClose allows
        ' it; marking the key handled stops further processing of that key.
        If e.KeyCode = Keys.Escape AndAlso
           e.Modifiers = Keys.None AndAlso
           VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            CloseFromEsc()
        End If

    End Sub

End Class
