<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMessageComboBox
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMessageComboBox))
        Me.lbl_text = New DevExpress.XtraEditors.LabelControl()
        Me.BtnOK = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.Btn3 = New DevExpress.XtraEditors.SimpleButton()
        Me.PictureEdit1 = New DevExpress.XtraEditors.PictureEdit()
        Me.MessageComboboxName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.MessageComboboxID = New DevExpress.XtraEditors.TextEdit()
        CType(Me.PictureEdit1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MessageComboboxName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MessageComboboxID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lbl_text
        '
        Me.lbl_text.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lbl_text.Appearance.Options.UseFont = True
        Me.lbl_text.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lbl_text.Location = New System.Drawing.Point(10, 17)
        Me.lbl_text.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lbl_text.Name = "lbl_text"
        Me.lbl_text.Size = New System.Drawing.Size(305, 30)
        Me.lbl_text.TabIndex = 0
        Me.lbl_text.Text = "نص الرسالة"
        '
        'BtnOK
        '
        Me.BtnOK.Location = New System.Drawing.Point(10, 90)
        Me.BtnOK.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(87, 25)
        Me.BtnOK.TabIndex = 1
        Me.BtnOK.Text = "&Ok"
        '
        'BtnCancel
        '
        Me.BtnCancel.Location = New System.Drawing.Point(103, 90)
        Me.BtnCancel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(87, 25)
        Me.BtnCancel.TabIndex = 2
        Me.BtnCancel.Text = "&Cancel"
        '
        'Btn3
        '
        Me.Btn3.Location = New System.Drawing.Point(195, 90)
        Me.Btn3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Btn3.Name = "Btn3"
        Me.Btn3.Size = New System.Drawing.Size(87, 25)
        Me.Btn3.TabIndex = 3
        Me.Btn3.Text = "Btn3"
        Me.Btn3.Visible = False
        '
        'PictureEdit1
        '
        Me.PictureEdit1.EditValue = resources.GetObject("PictureEdit1.EditValue")
        Me.PictureEdit1.Location = New System.Drawing.Point(321, 2)
        Me.PictureEdit1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PictureEdit1.Name = "PictureEdit1"
        Me.PictureEdit1.Properties.AllowFocused = False
        Me.PictureEdit1.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.PictureEdit1.Properties.Appearance.Options.UseBackColor = True
        Me.PictureEdit1.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PictureEdit1.Properties.InitialImageOptions.Image = CType(resources.GetObject("PictureEdit1.Properties.InitialImageOptions.Image"), System.Drawing.Image)
        Me.PictureEdit1.Properties.ShowEditMenuItem = DevExpress.Utils.DefaultBoolean.[False]
        Me.PictureEdit1.Properties.ShowMenu = False
        Me.PictureEdit1.Properties.ShowZoomSubMenu = DevExpress.Utils.DefaultBoolean.[False]
        Me.PictureEdit1.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        Me.PictureEdit1.Size = New System.Drawing.Size(60, 60)
        Me.PictureEdit1.TabIndex = 5
        '
        'MessageComboboxName
        '
        Me.MessageComboboxName.EditValue = ""
        Me.MessageComboboxName.Location = New System.Drawing.Point(10, 56)
        Me.MessageComboboxName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MessageComboboxName.Name = "MessageComboboxName"
        Me.MessageComboboxName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.MessageComboboxName.Properties.Appearance.Options.UseFont = True
        Me.MessageComboboxName.Properties.Appearance.Options.UseTextOptions = True
        Me.MessageComboboxName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.MessageComboboxName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.MessageComboboxName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.[Delete]), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.MessageComboboxName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.MessageComboboxName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.MessageComboboxName.Size = New System.Drawing.Size(305, 26)
        Me.MessageComboboxName.TabIndex = 14
        Me.MessageComboboxName.TabStop = False
        Me.MessageComboboxName.Tag = "*"
        Me.MessageComboboxName.ToolTip = "الحساب المالي للبطاقة المصرفية"
        '
        'MessageComboboxID
        '
        Me.MessageComboboxID.Location = New System.Drawing.Point(12, 58)
        Me.MessageComboboxID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.MessageComboboxID.Name = "MessageComboboxID"
        Me.MessageComboboxID.Properties.ReadOnly = True
        Me.MessageComboboxID.Size = New System.Drawing.Size(12, 22)
        Me.MessageComboboxID.TabIndex = 15
        Me.MessageComboboxID.TabStop = False
        Me.MessageComboboxID.Tag = "CLEAR"
        Me.MessageComboboxID.Visible = False
        '
        'FrmMessageComboBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(396, 128)
        Me.Controls.Add(Me.MessageComboboxID)
        Me.Controls.Add(Me.MessageComboboxName)
        Me.Controls.Add(Me.PictureEdit1)
        Me.Controls.Add(Me.Btn3)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.lbl_text)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.IconOptions.ShowIcon = False
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmMessageComboBox"
        Me.Opacity = 0.9R
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.PictureEdit1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MessageComboboxName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MessageComboboxID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lbl_text As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnOK As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn3 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PictureEdit1 As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents MessageComboboxName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents MessageComboboxID As DevExpress.XtraEditors.TextEdit
End Class
