''' <summary>
''' Message dialog that records the Name of whichever of its three buttons was clicked in
''' ResponseButton before closing; Escape closes it and leaves ResponseButton unset.
''' </summary>
Public Class FrmMessageList
    Public Property ResponseButton As String

    Private Sub Frm_Messg_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub btn_Click(sender As Object, e As EventArgs) Handles Btn1.Click, Btn2.Click, Btn3.Click
        Dim btn As DevExpress.XtraEditors.SimpleButton = TryCast(sender, DevExpress.XtraEditors.SimpleButton)
        ' Set the ResponseButton value to the name of the clicked button
        Me.ResponseButton = btn.Name
        Me.Close()
    End Sub


End Class
