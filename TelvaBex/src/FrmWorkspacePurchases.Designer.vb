<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmWorkspacePurchases
    Inherits FrmWorkspaceSales

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        Me.Name = "FrmWorkspacePurchases"
        Me.ResumeLayout(False)
    End Sub
End Class
