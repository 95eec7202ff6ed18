<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMultiLineInputBox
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
        Me.BtnOK = New DevExpress.XtraEditors.SimpleButton()
        Me.LblText = New DevExpress.XtraEditors.LabelControl()
        Me.ReturnedText = New DevExpress.XtraEditors.MemoEdit()
        CType(Me.ReturnedText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnOK
        '
        Me.BtnOK.Location = New System.Drawing.Point(103, 135)
        Me.BtnOK.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(87, 25)
        Me.BtnOK.TabIndex = 1
        Me.BtnOK.Text = "Ok"
        '
        'LblText
        '
        Me.LblText.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblText.Appearance.Options.UseFont = True
        Me.LblText.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblText.Location = New System.Drawing.Point(10, -5)
        Me.LblText.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LblText.Name = "LblText"
        Me.LblText.Size = New System.Drawing.Size(305, 30)
        Me.LblText.TabIndex = 0
        Me.LblText.Text = "نص الرسالة"
        '
        'ReturnedText
        '
        Me.ReturnedText.EditValue = ""
        Me.ReturnedText.Location = New System.Drawing.Point(12, 30)
        Me.ReturnedText.Name = "ReturnedText"
        Me.ReturnedText.Size = New System.Drawing.Size(372, 92)
        Me.ReturnedText.TabIndex = 6
        '
        'FrmMultiLineInputBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(396, 171)
        Me.Controls.Add(Me.ReturnedText)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.LblText)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.IconOptions.ShowIcon = False
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmMultiLineInputBox"
        Me.Opacity = 0.9R
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.ReturnedText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BtnOK As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LblText As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReturnedText As DevExpress.XtraEditors.MemoEdit
End Class
