<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmActivate
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso _entryCancellation IsNot Nothing Then
            _entryCancellation.Dispose()
        End If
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmActivate))
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.BtnSupport = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDeleteLicense = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRepairThisDevice = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton4 = New DevExpress.XtraEditors.SimpleButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.lbllogo = New System.Windows.Forms.Label()
        Me.BunifuElipse1 = New Bunifu.Framework.UI.BunifuElipse(Me.components)
        Me.TextSrial = New System.Windows.Forms.TextBox()
        Me.TXTUSERNAME = New System.Windows.Forms.TextBox()
        Me.txtonlinekey = New System.Windows.Forms.TextBox()
        Me.TXTPASSWORD = New System.Windows.Forms.TextBox()
        Me.LabelPassword = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.SeparatorControl1 = New DevExpress.XtraEditors.SeparatorControl()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.SimpleButton3 = New DevExpress.XtraEditors.SimpleButton()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.TrmFadeIn = New System.Windows.Forms.Timer(Me.components)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SeparatorControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'BtnSupport
        '
        Me.BtnSupport.AllowFocus = False
        Me.BtnSupport.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.BtnSupport.Appearance.Options.UseFont = True
        Me.BtnSupport.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnSupport.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnSupport.ImageOptions.SvgImage = CType(resources.GetObject("BtnSupport.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSupport.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnSupport.Location = New System.Drawing.Point(12, 529)
        Me.BtnSupport.Name = "BtnSupport"
        Me.BtnSupport.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSupport.Size = New System.Drawing.Size(38, 38)
        Me.BtnSupport.TabIndex = 452
        Me.BtnSupport.ToolTip = "فتح الدعم الفني"
        '
        'BtnDeleteLicense
        '
        Me.BtnDeleteLicense.AllowFocus = False
        Me.BtnDeleteLicense.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.BtnDeleteLicense.Appearance.Options.UseFont = True
        Me.BtnDeleteLicense.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.BtnDeleteLicense.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnDeleteLicense.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnDeleteLicense.ImageOptions.SvgImage = CType(resources.GetObject("BtnDeleteLicense.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDeleteLicense.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnDeleteLicense.Location = New System.Drawing.Point(140, 317)
        Me.BtnDeleteLicense.Name = "BtnDeleteLicense"
        Me.BtnDeleteLicense.Size = New System.Drawing.Size(148, 38)
        Me.BtnDeleteLicense.TabIndex = 453
        Me.BtnDeleteLicense.Text = "إلغاء تفعيل الجهاز"
        Me.BtnDeleteLicense.ToolTip = "إلغاء تفعيل هذا الجهاز أولاً، ثم إيقاف الكود له لدى سيلا"
        '
        'BtnRepairThisDevice
        '
        Me.BtnRepairThisDevice.Name = "BtnRepairThisDevice"
        Me.BtnRepairThisDevice.Text = "أصلح هذا الجهاز"
        Me.BtnRepairThisDevice.ToolTip = "التحقق من هوية هذا الجهاز وإصلاح بيانات التفعيل المحفوظة"
        Me.BtnRepairThisDevice.AccessibleName = Me.BtnRepairThisDevice.Text
        Me.BtnRepairThisDevice.Size = New System.Drawing.Size(142, 41)
        Me.BtnRepairThisDevice.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRepairThisDevice.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Using ms = New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("RepairDeviceSvg")))
            Me.BtnRepairThisDevice.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(ms)
        End Using
        '
        'SimpleButton4
        '
        Me.SimpleButton4.AllowFocus = False
        Me.SimpleButton4.Appearance.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(28, Byte), Integer), CType(CType(28, Byte), Integer), CType(CType(28, Byte), Integer))
        Me.SimpleButton4.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.2!)
        Me.SimpleButton4.Appearance.ForeColor = System.Drawing.Color.White
        Me.SimpleButton4.Appearance.Options.UseFont = True
        Me.SimpleButton4.Appearance.Options.UseForeColor = True
        Me.SimpleButton4.AppearanceHovered.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.SimpleButton4.AppearanceHovered.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.SimpleButton4.AppearanceHovered.Options.UseFont = True
        Me.SimpleButton4.AppearanceHovered.Options.UseForeColor = True
        Me.SimpleButton4.AppearancePressed.BackColor = System.Drawing.Color.FromArgb(CType(CType(45, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(48, Byte), Integer))
        Me.SimpleButton4.AppearancePressed.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(45, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(48, Byte), Integer))
        Me.SimpleButton4.AppearancePressed.Font = New System.Drawing.Font("Segoe UI", 10.2!)
        Me.SimpleButton4.AppearancePressed.ForeColor = System.Drawing.Color.Tan
        Me.SimpleButton4.AppearancePressed.Options.UseBackColor = True
        Me.SimpleButton4.AppearancePressed.Options.UseFont = True
        Me.SimpleButton4.AppearancePressed.Options.UseForeColor = True
        Me.SimpleButton4.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.SimpleButton4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SimpleButton4.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.SimpleButton4.Location = New System.Drawing.Point(294, 317)
        Me.SimpleButton4.LookAndFeel.SkinName = "Office 2016 Black"
        Me.SimpleButton4.LookAndFeel.UseDefaultLookAndFeel = False
        Me.SimpleButton4.Name = "SimpleButton4"
        Me.SimpleButton4.Size = New System.Drawing.Size(80, 38)
        Me.SimpleButton4.TabIndex = 450
        Me.SimpleButton4.Text = "تفعيل"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(9, 250)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(10, 13)
        Me.Label2.TabIndex = 465
        Me.Label2.Text = " "
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(9, 216)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(10, 13)
        Me.Label1.TabIndex = 464
        Me.Label1.Text = " "
        '
        'Label27
        '
        Me.Label27.BackColor = System.Drawing.Color.Transparent
        Me.Label27.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label27.Location = New System.Drawing.Point(236, 427)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(249, 21)
        Me.Label27.TabIndex = 463
        Me.Label27.Text = "وستقاضى بأقصى عقوبة يتضمنها القانون."
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label28
        '
        Me.Label28.BackColor = System.Drawing.Color.Transparent
        Me.Label28.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label28.Location = New System.Drawing.Point(2, 398)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(484, 17)
        Me.Label28.TabIndex = 462
        Me.Label28.Text = "أو توزيع البرنامج أو أي جزء منه بشكل غير مرخص , قد تتسبب بعقوبات جنائية أو مدنية "
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label29
        '
        Me.Label29.BackColor = System.Drawing.Color.Transparent
        Me.Label29.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label29.Location = New System.Drawing.Point(9, 367)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(477, 17)
        Me.Label29.TabIndex = 461
        Me.Label29.Text = "تحذيــــر : هذا البرنامج محمي بموجب قوانين حقوق النشر والمعاهدات الدولية. إعادة إ" &
    "نتاج"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Segoe UI", 13.8!)
        Me.Label6.Location = New System.Drawing.Point(66, 112)
        Me.Label6.Name = "Label6"
        Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label6.Size = New System.Drawing.Size(22, 25)
        Me.Label6.TabIndex = 460
        Me.Label6.Text = "  "
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = My.Resources.Resources.icons8_security_configuration_80
        Me.PictureBox2.Location = New System.Drawing.Point(151, 8)
        Me.PictureBox2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(203, 98)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox2.TabIndex = 459
        Me.PictureBox2.TabStop = False
        '
        'lbllogo
        '
        Me.lbllogo.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lbllogo.Location = New System.Drawing.Point(89, 538)
        Me.lbllogo.Name = "lbllogo"
        Me.lbllogo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbllogo.Size = New System.Drawing.Size(326, 20)
        Me.lbllogo.TabIndex = 458
        Me.lbllogo.Text = "© 2026 VELRATO Technology. All Rights Reserved"
        Me.lbllogo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BunifuElipse1
        '
        Me.BunifuElipse1.ElipseRadius = 25
        Me.BunifuElipse1.TargetControl = Me
        '
        'TextSrial
        '
        Me.TextSrial.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextSrial.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.TextSrial.ForeColor = System.Drawing.Color.Silver
        Me.TextSrial.Location = New System.Drawing.Point(48, 179)
        Me.TextSrial.Name = "TextSrial"
        Me.TextSrial.ReadOnly = True
        Me.TextSrial.Size = New System.Drawing.Size(326, 23)
        Me.TextSrial.TabIndex = 447
        Me.TextSrial.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TXTUSERNAME
        '
        Me.TXTUSERNAME.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXTUSERNAME.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.TXTUSERNAME.Location = New System.Drawing.Point(48, 212)
        Me.TXTUSERNAME.Name = "TXTUSERNAME"
        Me.TXTUSERNAME.Size = New System.Drawing.Size(326, 23)
        Me.TXTUSERNAME.TabIndex = 448
        Me.TXTUSERNAME.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtonlinekey
        '
        Me.txtonlinekey.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtonlinekey.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.txtonlinekey.Location = New System.Drawing.Point(48, 246)
        Me.txtonlinekey.Name = "txtonlinekey"
        Me.txtonlinekey.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtonlinekey.Size = New System.Drawing.Size(326, 23)
        Me.txtonlinekey.TabIndex = 449
        Me.txtonlinekey.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TXTPASSWORD
        '
        Me.TXTPASSWORD.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXTPASSWORD.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.TXTPASSWORD.Location = New System.Drawing.Point(48, 277)
        Me.TXTPASSWORD.Name = "TXTPASSWORD"
        Me.TXTPASSWORD.PasswordChar = Global.Microsoft.VisualBasic.ChrW(9679)
        Me.TXTPASSWORD.Size = New System.Drawing.Size(326, 23)
        Me.TXTPASSWORD.TabIndex = 450
        Me.TXTPASSWORD.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'LabelPassword
        '
        Me.LabelPassword.AutoSize = True
        Me.LabelPassword.BackColor = System.Drawing.Color.Transparent
        Me.LabelPassword.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelPassword.Location = New System.Drawing.Point(379, 280)
        Me.LabelPassword.Name = "LabelPassword"
        Me.LabelPassword.Size = New System.Drawing.Size(110, 15)
        Me.LabelPassword.TabIndex = 466
        Me.LabelPassword.Text = "كلمة المرور (اختياري):"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label5.Location = New System.Drawing.Point(379, 249)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(97, 15)
        Me.Label5.TabIndex = 457
        Me.Label5.Text = "أدخل كود التفعيل :"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label13.Location = New System.Drawing.Point(379, 215)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(87, 15)
        Me.Label13.TabIndex = 455
        Me.Label13.Text = " اسم المستخدم :"
        '
        'SeparatorControl1
        '
        Me.SeparatorControl1.LineThickness = 1
        Me.SeparatorControl1.Location = New System.Drawing.Point(0, 147)
        Me.SeparatorControl1.LookAndFeel.SkinName = "DevExpress Dark Style"
        Me.SeparatorControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.SeparatorControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SeparatorControl1.Name = "SeparatorControl1"
        Me.SeparatorControl1.Padding = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.SeparatorControl1.Size = New System.Drawing.Size(509, 27)
        Me.SeparatorControl1.TabIndex = 454
        '
        'PictureBox3
        '
        Me.PictureBox3.Enabled = False
        Me.PictureBox3.Image = My.Resources.Resources.Velrato_Logo
        Me.PictureBox3.Location = New System.Drawing.Point(10, 471)
        Me.PictureBox3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(484, 58)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox3.TabIndex = 453
        Me.PictureBox3.TabStop = False
        '
        'SimpleButton3
        '
        Me.SimpleButton3.AllowFocus = False
        Me.SimpleButton3.Appearance.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(28, Byte), Integer), CType(CType(28, Byte), Integer), CType(CType(28, Byte), Integer))
        Me.SimpleButton3.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.2!)
        Me.SimpleButton3.Appearance.ForeColor = System.Drawing.Color.White
        Me.SimpleButton3.Appearance.Options.UseFont = True
        Me.SimpleButton3.Appearance.Options.UseForeColor = True
        Me.SimpleButton3.AppearanceHovered.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.SimpleButton3.AppearanceHovered.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.SimpleButton3.AppearanceHovered.Options.UseFont = True
        Me.SimpleButton3.AppearanceHovered.Options.UseForeColor = True
        Me.SimpleButton3.AppearancePressed.BackColor = System.Drawing.Color.FromArgb(CType(CType(45, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(48, Byte), Integer))
        Me.SimpleButton3.AppearancePressed.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(45, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(48, Byte), Integer))
        Me.SimpleButton3.AppearancePressed.Font = New System.Drawing.Font("Segoe UI", 10.2!)
        Me.SimpleButton3.AppearancePressed.ForeColor = System.Drawing.Color.Tan
        Me.SimpleButton3.AppearancePressed.Options.UseBackColor = True
        Me.SimpleButton3.AppearancePressed.Options.UseFont = True
        Me.SimpleButton3.AppearancePressed.Options.UseForeColor = True
        Me.SimpleButton3.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.SimpleButton3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SimpleButton3.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.SimpleButton3.Location = New System.Drawing.Point(48, 317)
        Me.SimpleButton3.LookAndFeel.SkinName = "Office 2016 Black"
        Me.SimpleButton3.LookAndFeel.UseDefaultLookAndFeel = False
        Me.SimpleButton3.Name = "SimpleButton3"
        Me.SimpleButton3.Size = New System.Drawing.Size(86, 38)
        Me.SimpleButton3.TabIndex = 451
        Me.SimpleButton3.Text = "خروج"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label4.Location = New System.Drawing.Point(379, 182)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(93, 15)
        Me.Label4.TabIndex = 456
        Me.Label4.Text = "سيريال الجهـــــــاز :"
        '
        'PictureBox1
        '
        Me.PictureBox1.Enabled = False
        Me.PictureBox1.Location = New System.Drawing.Point(37, 307)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(341, 55)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 452
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Visible = False
        '
        'TrmFadeIn
        '
        Me.TrmFadeIn.Enabled = True
        Me.TrmFadeIn.Interval = 15
        '
        'frmActivate
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(508, 574)
        Me.Controls.Add(Me.BtnSupport)
        Me.Controls.Add(Me.BtnDeleteLicense)
        Me.Controls.Add(Me.SimpleButton4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label27)
        Me.Controls.Add(Me.Label28)
        Me.Controls.Add(Me.Label29)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.lbllogo)
        Me.Controls.Add(Me.TextSrial)
        Me.Controls.Add(Me.TXTUSERNAME)
        Me.Controls.Add(Me.txtonlinekey)
        Me.Controls.Add(Me.TXTPASSWORD)
        Me.Controls.Add(Me.LabelPassword)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.SeparatorControl1)
        Me.Controls.Add(Me.BtnRepairThisDevice)
        Me.Controls.Add(Me.PictureBox3)
        Me.Controls.Add(Me.SimpleButton3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "frmActivate"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "برنامج سٍـيلا للتفعيل عبر الانترنت"
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SeparatorControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents BackgroundWorker1 As ComponentModel.BackgroundWorker
    Friend WithEvents ErrorProvider1 As ErrorProvider
    Friend WithEvents BtnSupport As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRepairThisDevice As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDeleteLicense As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton4 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Label27 As Label
    Friend WithEvents Label28 As Label
    Friend WithEvents Label29 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents lbllogo As Label
    Friend WithEvents TextSrial As TextBox
    Friend WithEvents TXTUSERNAME As TextBox
    Friend WithEvents txtonlinekey As TextBox
    Friend WithEvents TXTPASSWORD As TextBox
    Friend WithEvents LabelPassword As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents SeparatorControl1 As DevExpress.XtraEditors.SeparatorControl
    Friend WithEvents PictureBox3 As PictureBox
    Friend WithEvents SimpleButton3 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Label4 As Label
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents BunifuElipse1 As Bunifu.Framework.UI.BunifuElipse
    Private WithEvents TrmFadeIn As Timer
End Class
