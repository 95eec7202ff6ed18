' A dialog collects an administrator user name and password and returns OK only after both are
' filled. Any other close clears the text boxes, so callers should read AdminUserName and
' AdminPassword only after an OK result.
Imports System.Windows.Forms

Public Class frmSuspendLicenseCredentials

    Public ReadOnly Property AdminUserName As String
        Get
            Return TxtAdminUserName.Text.Trim()
        End Get
    End Property

    Public ReadOnly Property AdminPassword As String
        Get
            ' The password is not trimmed, so leading or trailing spaces stay part of it.
            Return TxtAdminPassword.Text
        End Get
    End Property

    Public Sub ClearCredentials()
        If TxtAdminPassword IsNot Nothing Then
            TxtAdminPassword.Text = String.Empty
        End If
        If TxtAdminUserName IsNot Nothing Then
            TxtAdminUserName.Text = String.Empty
        End If
    End Sub

    Private Sub BtnConfirm_Click(sender As Object, e As EventArgs) Handles BtnConfirm.Click
        ' A user name made only of spaces fails here because the property trims it, while the
        ' password check below accepts spaces.
        If String.IsNullOrWhiteSpace(AdminUserName) Then
            TxtAdminUserName.ErrorText = "أدخل اسم حساب إدارة خادم التفعيل"
            TxtAdminUserName.Focus()
            Return
        End If

        If String.IsNullOrEmpty(AdminPassword) Then
            TxtAdminPassword.ErrorText = "أدخل كلمة مرور حساب الإدارة"
            TxtAdminPassword.Focus()
            Return
        End If

        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub frmSuspendLicenseCredentials_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If DialogResult <> DialogResult.OK Then
            ClearCredentials()
        End If
    End Sub

End Class
