' DevExpress user control marked as designer-generated, whose constructor only calls
' InitializeComponent.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class UcGeneralPhysicalChecklist
    Inherits DevExpress.XtraEditors.XtraUserControl

    Private updatingChecks As Boolean

    Private components As System.ComponentModel.IContainer

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
