<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSuspendLicenseCredentials
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Me.ClearCredentials()
            If (components IsNot Nothing) Then
                components.Dispose()
            End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSuspendLicenseCredentials))
        Me.components = New System.ComponentModel.Container()
        Me.pnlFooter = New DevExpress.XtraEditors.PanelControl()
        Me.BtnConfirm = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.tableCredentials = New System.Windows.Forms.TableLayoutPanel()
        Me.LblDescription = New DevExpress.XtraEditors.LabelControl()
        Me.LblAdminUserName = New DevExpress.XtraEditors.LabelControl()
        Me.LblAdminPassword = New DevExpress.XtraEditors.LabelControl()
        Me.TxtAdminUserName = New DevExpress.XtraEditors.TextEdit()
        Me.TxtAdminPassword = New DevExpress.XtraEditors.TextEdit()
        CType(Me.pnlFooter, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtAdminUserName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtAdminPassword.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFooter.SuspendLayout()
        Me.tableCredentials.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlFooter
        '
        Me.pnlFooter.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlFooter.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.pnlFooter.Size = New System.Drawing.Size(520, 45)
        Me.pnlFooter.Name = "pnlFooter"
        Me.pnlFooter.TabIndex = 1
        Me.pnlFooter.Controls.Add(Me.BtnConfirm)
        Me.pnlFooter.Controls.Add(Me.BtnCancel)
        '
        'BtnConfirm
        '
        Me.BtnConfirm.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnConfirm.Size = New System.Drawing.Size(160, 41)
        Me.BtnConfirm.Name = "BtnConfirm"
        Me.BtnConfirm.Text = "متابعة الإيقاف"
        Me.BtnConfirm.TabIndex = 0
        Me.BtnConfirm.ToolTip = "المتابعة باستخدام حساب إدارة خادم التفعيل"
        Me.BtnConfirm.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnConfirm.ImageOptions.SvgImage = CType(resources.GetObject("BtnConfirm.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnConfirm.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnConfirm.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        '
        'BtnCancel
        '
        Me.BtnCancel.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnCancel.Size = New System.Drawing.Size(110, 41)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Text = "إلغاء"
        Me.BtnCancel.TabIndex = 1
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.ToolTip = "إلغاء دون إيقاف الكود"
        Me.BtnCancel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCancel.ImageOptions.SvgImage = CType(resources.GetObject("BtnCancel.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnCancel.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnCancel.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        '
        'tableCredentials
        '
        Me.tableCredentials.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tableCredentials.Padding = New System.Windows.Forms.Padding(12)
        Me.tableCredentials.ColumnCount = 2
        Me.tableCredentials.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 155.0!))
        Me.tableCredentials.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tableCredentials.RowCount = 3
        Me.tableCredentials.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tableCredentials.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tableCredentials.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.tableCredentials.Name = "tableCredentials"
        Me.tableCredentials.TabIndex = 0
        Me.tableCredentials.Controls.Add(Me.LblDescription, 0, 0)
        Me.tableCredentials.SetColumnSpan(Me.LblDescription, 2)
        Me.tableCredentials.Controls.Add(Me.LblAdminUserName, 0, 1)
        Me.tableCredentials.Controls.Add(Me.TxtAdminUserName, 1, 1)
        Me.tableCredentials.Controls.Add(Me.LblAdminPassword, 0, 2)
        Me.tableCredentials.Controls.Add(Me.TxtAdminPassword, 1, 2)
        '
        'LblDescription
        '
        Me.LblDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblDescription.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LblDescription.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblDescription.Appearance.Options.UseTextOptions = True
        Me.LblDescription.Text = "حساب إدارة خادم التفعيل فقط، وليس حساب الدخول إلى سيلا أو كلمة مرور الكود. لن تُ" &
    "حفظ بيانات الحساب."
        Me.LblDescription.Name = "LblDescription"
        '
        'LblAdminUserName
        '
        Me.LblAdminUserName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblAdminUserName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblAdminUserName.Text = "اسم حساب الإدارة :"
        Me.LblAdminUserName.Name = "LblAdminUserName"
        '
        'LblAdminPassword
        '
        Me.LblAdminPassword.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblAdminPassword.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblAdminPassword.Text = "كلمة مرور الإدارة :"
        Me.LblAdminPassword.Name = "LblAdminPassword"
        '
        'TxtAdminUserName
        '
        Me.TxtAdminUserName.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtAdminUserName.Name = "TxtAdminUserName"
        Me.TxtAdminUserName.TabIndex = 0
        Me.TxtAdminUserName.EnterMoveNextControl = True
        Me.TxtAdminUserName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtAdminUserName.ToolTip = "اسم مستخدم SQL المخوّل بإدارة التفعيل"
        '
        'TxtAdminPassword
        '
        Me.TxtAdminPassword.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtAdminPassword.Name = "TxtAdminPassword"
        Me.TxtAdminPassword.TabIndex = 1
        Me.TxtAdminPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtAdminPassword.Properties.UseSystemPasswordChar = True
        Me.TxtAdminPassword.ToolTip = "كلمة مرور حساب إدارة خادم التفعيل"
        '
        'frmSuspendLicenseCredentials
        '
        Me.AcceptButton = Me.BtnConfirm
        Me.CancelButton = Me.BtnCancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(520, 233)
        Me.Controls.Add(Me.tableCredentials)
        Me.Controls.Add(Me.pnlFooter)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSuspendLicenseCredentials"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "حساب إدارة خادم التفعيل"
        CType(Me.pnlFooter, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtAdminUserName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtAdminPassword.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFooter.ResumeLayout(False)
        Me.tableCredentials.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlFooter As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnConfirm As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents tableCredentials As TableLayoutPanel
    Friend WithEvents LblDescription As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblAdminUserName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblAdminPassword As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtAdminUserName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtAdminPassword As DevExpress.XtraEditors.TextEdit
End Class
