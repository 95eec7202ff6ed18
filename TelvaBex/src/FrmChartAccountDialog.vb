' A dialog form whose keyboard shortcuts trigger its save buttons: F10 or Ctrl+S clicks
' SaveAccount, and Ctrl+Enter clicks SaveAndNewAccount.
Imports DevExpress.XtraEditors

Friend NotInheritable Class FrmChartAccountDialog
    Inherits XtraForm

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
        Me.ApplyDesignerRuntimeLayout()
    End Sub

    ''' <summary>
    ''' Returning True marks the key as handled, so the focused control never receives it; any other
    ''' key goes to the base handling.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        If keyData = Keys.F10 OrElse keyData = (Keys.Control Or Keys.S) Then
            SaveAccount.PerformClick()
            Return True
        End If

        If keyData = (Keys.Control Or Keys.Enter) Then
            SaveAndNewAccount.PerformClick()
            Return True
        End If

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub ApplyDesignerRuntimeLayout()
        ' Layout and visual styling are intentionally kept in the WinForms designer.
    End Sub
End Class
