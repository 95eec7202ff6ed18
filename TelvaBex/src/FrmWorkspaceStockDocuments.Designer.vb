<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmWorkspaceStockDocuments
    Inherits FrmWorkspaceSales

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        Me.Name = "FrmWorkspaceStockDocuments"
        Me.ResumeLayout(False)
    End Sub
End Class
