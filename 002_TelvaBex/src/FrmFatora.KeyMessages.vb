''' <summary>Windows message and virtual-key codes the invoice's message filters compare against.</summary>
Partial Public Class FrmFatora

    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_KEYUP As Integer = &H101
    Private Const WM_CHAR As Integer = &H102
    Private Const WM_SYSKEYDOWN As Integer = &H104
    Private Const WM_SYSKEYUP As Integer = &H105
    Private Const VK_RETURN As Integer = &HD
    Private Const VK_ESCAPE As Integer = &H1B

End Class
