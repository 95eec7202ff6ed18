Imports DevExpress.XtraEditors

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmWorkspaceHomePage
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        pnlHomeHost = New DevExpress.XtraEditors.PanelControl()
        CType(pnlHomeHost, System.ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' pnlHomeHost
        ' 
        pnlHomeHost.Appearance.BackColor = Color.White
        pnlHomeHost.Appearance.Options.UseBackColor = True
        pnlHomeHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        pnlHomeHost.Dock = DockStyle.Fill
        pnlHomeHost.Location = New Point(0, 0)
        pnlHomeHost.Name = "pnlHomeHost"
        pnlHomeHost.Size = New Size(1180, 720)
        pnlHomeHost.TabIndex = 0

        ' 
        ' FrmWorkspaceHomePage
        ' 
        Appearance.BackColor = Color.White
        Appearance.Options.UseBackColor = True
        AutoScaleMode = AutoScaleMode.None
        ClientSize = New Size(1180, 720)
        Controls.Add(pnlHomeHost)
        FormBorderStyle = FormBorderStyle.None
        KeyPreview = True
        Name = "FrmWorkspaceHomePage"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        Text = "الرئيسية"
        CType(pnlHomeHost, System.ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

    Friend WithEvents pnlHomeHost As PanelControl
End Class
