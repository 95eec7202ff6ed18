' Shows a schema readiness result in a modal dialog, with the summary above the technical details,
' and lets the user copy both or close with Escape.
Imports DevExpress.XtraEditors

''' <summary>
''' نافذة تفصيلية تعرض ملخص ورسالة التشخيص التفصيلية لجاهزية النظام الطبي
''' </summary>
Public Class FrmMedicalDiagnostics

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Does nothing for a Nothing result; the Using block disposes the form once the modal dialog
    ''' closes.
    ''' </summary>
    Public Shared Sub ShowDetails(owner As IWin32Window, result As MedicalSchemaReadinessResult)
        If result Is Nothing Then
            Exit Sub
        End If

        Using frm As New FrmMedicalDiagnostics()
            frm.SummaryLabel.Text = result.UserMessage
            frm.Details.Text = result.TechnicalDetails
            frm.ShowDialog(owner)
        End Using
    End Sub

    Private Sub CopyDetails(sender As Object, e As EventArgs) Handles BtnCopy.Click
        Try
            ' Copies the summary, a line break, then the details; any failure shows a message
            ' suggesting manual copying instead.
            Clipboard.SetText(SummaryLabel.Text & Environment.NewLine & Details.Text)
        Catch
            XtraMessageBox.Show(Me, "تعذر النسخ الآن. يمكنك تحديد النص ونسخه من مربع التفاصيل.", "تفاصيل", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub CloseDetails(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

End Class
