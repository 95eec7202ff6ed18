' Modal dialog that collects a required rejection note for a lab sample. Callers use the shared
' Ask or AskFor, which return True and pass back the trimmed note through the ByRef argument only
' when the dialog closes with OK. Reject or Ctrl+Enter refuses a blank note with a warning, while
' Cancel or Escape returns False and leaves the caller's note untouched.
Imports DevExpress.XtraEditors

''' <summary>
''' نافذة الرفض واجبة الملاحظة: لا يُعاد رفض عينة بدون سبب مفهوم يحفظه المختبر
''' ويراه على سطر العينة في قائمة الرفض. يوافق الأسلوب المركزي البصري بلا تغيير.
''' </summary>
Public Class FrmLabRejectNote

    ''' <summary>
    ''' Set only by RejectClicked after validation, so it stays empty unless a note was accepted.
    ''' </summary>
    Private writtenNote As String = String.Empty

    Public ReadOnly Property NoteText As String
        Get
            Return writtenNote
        End Get
    End Property

    Public Shared Function Ask(ByVal owner As IWin32Window, ByRef note As String) As Boolean
        Return AskFor(owner, String.Empty, note)
    End Function

    Public Shared Function AskFor(ByVal owner As IWin32Window, ByVal subject As String,
                                  ByRef note As String) As Boolean
        Using dlg As New FrmLabRejectNote
            If Not String.IsNullOrWhiteSpace(subject) Then
                ' The header changes only for a non-blank subject; Ask passes an empty one, so the
                ' default header stays.
                dlg.HeaderLabel.Text = "رفض العينة — " & subject.Trim
            End If
            If dlg.ShowDialog(owner) <> DialogResult.OK Then Return False
            note = dlg.NoteText
            Return True
        End Using
    End Function

    Private Sub NoteShown(sender As Object, e As EventArgs) Handles Me.Shown
        NoteEditor.Select()
    End Sub

    Private Sub RejectClicked(sender As Object, e As EventArgs) Handles BtnReject.Click
        Dim value = If(NoteEditor.Text, String.Empty).Trim
        If value.Length = 0 Then
            SilaLabChrome.SetGuidance(StatusLabel,
                                      "اكتب ملاحظة الرفض أولًا.",
                                      LabGuidanceKind.Warning)
            NoteEditor.Select()
            Return
        End If
        writtenNote = value
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub CancelClicked(sender As Object, e As EventArgs) Handles BtnCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        If keyData = Keys.Escape Then
            DialogResult = DialogResult.Cancel
            Close()
            Return True
        End If
        If keyData = (Keys.Control Or Keys.Enter) Then
            ' Goes through the same check as the button, so a blank note still keeps the dialog
            ' open.
            RejectClicked(Me, EventArgs.Empty)
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

End Class
