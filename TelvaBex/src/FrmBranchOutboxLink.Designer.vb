<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmBranchOutboxLink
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmBranchOutboxLink))
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 309)
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.StatusLine = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.SaveButton = New DevExpress.XtraEditors.SimpleButton()
        Me.TestButton = New DevExpress.XtraEditors.SimpleButton()
        Me.CloseButton = New DevExpress.XtraEditors.SimpleButton()
        Me.Body = New System.Windows.Forms.Panel()
        Me.Fields = New System.Windows.Forms.TableLayoutPanel()
        Me.ServerLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ServerEdit = New DevExpress.XtraEditors.TextEdit()
        Me.DatabaseLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DatabaseEdit = New DevExpress.XtraEditors.TextEdit()
        Me.LoginLabel = New DevExpress.XtraEditors.LabelControl()
        Me.LoginEdit = New DevExpress.XtraEditors.TextEdit()
        Me.PasswordLabel = New DevExpress.XtraEditors.LabelControl()
        Me.PasswordEdit = New DevExpress.XtraEditors.TextEdit()
        Me.Commands.SuspendLayout()
        Me.Body.SuspendLayout()
        Me.Fields.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.HeaderLabel.Size = New System.Drawing.Size(484, 34)
        Me.HeaderLabel.Text = "ربط الشركة"
        '
        'StatusLine
        '
        Me.StatusLine.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.StatusLine.Appearance.Options.UseFont = True
        Me.StatusLine.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.StatusLine.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLine.Location = New System.Drawing.Point(0, 277)
        Me.StatusLine.Name = "StatusLine"
        Me.StatusLine.Padding = New System.Windows.Forms.Padding(10, 6, 10, 6)
        Me.StatusLine.Size = New System.Drawing.Size(484, 32)
        Me.StatusLine.Text = " "
        '
        'Commands
        '
        Me.Commands.Controls.Add(Me.SaveButton)
        Me.Commands.Controls.Add(Me.TestButton)
        Me.Commands.Controls.Add(Me.CloseButton)
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.Commands.Location = New System.Drawing.Point(0, 228)
        Me.Commands.Name = "Commands"
        Me.Commands.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Commands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Commands.Size = New System.Drawing.Size(484, 49)
        Me.Commands.TabIndex = 2
        Me.Commands.WrapContents = False
        '
        'SaveButton
        '
        Me.SaveButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.SaveButton.Appearance.Options.UseFont = True
        Me.SaveButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.SaveButton.ImageOptions.SvgImage = CType(resources.GetObject("SaveButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.SaveButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.SaveButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.SaveButton.Size = New System.Drawing.Size(124, 41)
        Me.SaveButton.TabIndex = 0
        Me.SaveButton.Text = "حفظ الربط"
        Me.SaveButton.ToolTip = "يحفظ الربط على هذا الجهاز مرة واحدة"
        '
        'TestButton
        '
        Me.TestButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.TestButton.Appearance.Options.UseFont = True
        Me.TestButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.TestButton.ImageOptions.SvgImage = CType(resources.GetObject("TestButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.TestButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.TestButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.TestButton.Name = "TestButton"
        Me.TestButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.TestButton.Size = New System.Drawing.Size(124, 41)
        Me.TestButton.TabIndex = 1
        Me.TestButton.Text = "جرّب الاتصال"
        Me.TestButton.ToolTip = "يجرّب الوصول إلى الشركة بما كتبته الآن، دون حفظ"
        '
        'CloseButton
        '
        Me.CloseButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.CloseButton.Appearance.Options.UseFont = True
        Me.CloseButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.CloseButton.ImageOptions.SvgImage = CType(resources.GetObject("CloseButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.CloseButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.CloseButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.CloseButton.Size = New System.Drawing.Size(124, 41)
        Me.CloseButton.TabIndex = 2
        Me.CloseButton.Text = "إغلاق"
        Me.CloseButton.ToolTip = "إغلاق دون حفظ"
        '
        'Body
        '
        Me.Body.Controls.Add(Me.Fields)
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Location = New System.Drawing.Point(0, 34)
        Me.Body.Name = "Body"
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 4, 6, 2)
        Me.Body.Size = New System.Drawing.Size(484, 194)
        Me.Body.TabIndex = 3
        '
        'Fields
        '
        Me.Fields.ColumnCount = 2
        Me.Fields.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.Fields.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Fields.Controls.Add(Me.ServerLabel, 0, 0)
        Me.Fields.Controls.Add(Me.ServerEdit, 1, 0)
        Me.Fields.Controls.Add(Me.DatabaseLabel, 0, 1)
        Me.Fields.Controls.Add(Me.DatabaseEdit, 1, 1)
        Me.Fields.Controls.Add(Me.LoginLabel, 0, 2)
        Me.Fields.Controls.Add(Me.LoginEdit, 1, 2)
        Me.Fields.Controls.Add(Me.PasswordLabel, 0, 3)
        Me.Fields.Controls.Add(Me.PasswordEdit, 1, 3)
        Me.Fields.Dock = System.Windows.Forms.DockStyle.Top
        Me.Fields.Location = New System.Drawing.Point(6, 4)
        Me.Fields.Name = "Fields"
        Me.Fields.RowCount = 5
        Me.Fields.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Fields.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Fields.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Fields.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Fields.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Fields.Size = New System.Drawing.Size(472, 168)
        Me.Fields.TabIndex = 0
        '
        'ServerLabel
        '
        Me.ServerLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ServerLabel.LookAndFeel.UseDefaultLookAndFeel = False
        Me.ServerLabel.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ServerLabel.Name = "ServerLabel"
        Me.ServerLabel.Size = New System.Drawing.Size(114, 26)
        Me.ServerLabel.Text = "محرك الشركة :"
        '
        'ServerEdit
        '
        Me.ServerEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ServerEdit.Location = New System.Drawing.Point(123, 7)
        Me.ServerEdit.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ServerEdit.Name = "ServerEdit"
        Me.ServerEdit.Properties.AutoHeight = False
        Me.ServerEdit.Size = New System.Drawing.Size(346, 26)
        Me.ServerEdit.StyleController = Nothing
        Me.ServerEdit.TabIndex = 0
        Me.ServerEdit.ToolTip = "اسم محرك قاعدة البيانات عند الشركة (كما يعطيه فني سيلا)"
        '
        'DatabaseLabel
        '
        Me.DatabaseLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DatabaseLabel.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.DatabaseLabel.Name = "DatabaseLabel"
        Me.DatabaseLabel.Size = New System.Drawing.Size(114, 26)
        Me.DatabaseLabel.TabIndex = 2
        Me.DatabaseLabel.Text = "قاعدة الشركة :"
        '
        'DatabaseEdit
        '
        Me.DatabaseEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DatabaseEdit.Location = New System.Drawing.Point(123, 41)
        Me.DatabaseEdit.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.DatabaseEdit.Name = "DatabaseEdit"
        Me.DatabaseEdit.Properties.AutoHeight = False
        Me.DatabaseEdit.Size = New System.Drawing.Size(346, 26)
        Me.DatabaseEdit.TabIndex = 1
        Me.DatabaseEdit.ToolTip = "اسم قاعدة بيانات الشركة"
        '
        'LoginLabel
        '
        Me.LoginLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LoginLabel.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LoginLabel.Name = "LoginLabel"
        Me.LoginLabel.Size = New System.Drawing.Size(114, 26)
        Me.LoginLabel.TabIndex = 4
        Me.LoginLabel.Text = "اسم الدخول :"
        '
        'LoginEdit
        '
        Me.LoginEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LoginEdit.Location = New System.Drawing.Point(123, 75)
        Me.LoginEdit.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LoginEdit.Name = "LoginEdit"
        Me.LoginEdit.Properties.AutoHeight = False
        Me.LoginEdit.Size = New System.Drawing.Size(346, 26)
        Me.LoginEdit.TabIndex = 2
        Me.LoginEdit.ToolTip = "مستخدم دخول لدى الشركة يملك حق الإرسال"
        '
        'PasswordLabel
        '
        Me.PasswordLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PasswordLabel.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PasswordLabel.Name = "PasswordLabel"
        Me.PasswordLabel.Size = New System.Drawing.Size(114, 26)
        Me.PasswordLabel.TabIndex = 6
        Me.PasswordLabel.Text = "كلمة المرور :"
        '
        'PasswordEdit
        '
        Me.PasswordEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PasswordEdit.Location = New System.Drawing.Point(123, 109)
        Me.PasswordEdit.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PasswordEdit.Name = "PasswordEdit"
        Me.PasswordEdit.Properties.AutoHeight = False
        Me.PasswordEdit.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(9679)
        Me.PasswordEdit.Size = New System.Drawing.Size(346, 26)
        Me.PasswordEdit.TabIndex = 3
        Me.PasswordEdit.ToolTip = "كلمة مرور مستخدم الدخول؛ تُحفظ محمية على هذا الجهاز"
        '
        'FrmBranchOutboxLink
        '
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLine)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.HeaderLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Margin = New System.Windows.Forms.Padding(3)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmBranchOutboxLink"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "خادم الفرع | ربط الشركة"
        Me.Commands.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Fields.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StatusLine As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TestButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CloseButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents Fields As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ServerLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ServerEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DatabaseLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DatabaseEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LoginLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LoginEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PasswordLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PasswordEdit As DevExpress.XtraEditors.TextEdit
End Class
