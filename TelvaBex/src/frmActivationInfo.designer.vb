<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmActivationInfo
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmActivationInfo))
        Me.pnlResetFooter = New DevExpress.XtraEditors.PanelControl()
        Me.pnlLicenseBody = New System.Windows.Forms.Panel()
        Me.BtnSuspend = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSupportReport = New DevExpress.XtraEditors.SimpleButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LBLPLAN = New System.Windows.Forms.Label()
        Me.ProgressPanel1 = New DevExpress.XtraWaitForm.ProgressPanel()
        Me.SimpleButton1 = New DevExpress.XtraEditors.SimpleButton()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.SeparatorControl1 = New DevExpress.XtraEditors.SeparatorControl()
        Me.lbllogo = New System.Windows.Forms.Label()
        Me.SeparatorControl4 = New DevExpress.XtraEditors.SeparatorControl()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TrmFadeIn = New System.Windows.Forms.Timer(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.LBLACTIVATIONOWNER = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.LBLPCSERIAL = New System.Windows.Forms.TextBox()
        Me.LBLACTIVATIONCODE = New System.Windows.Forms.TextBox()
        Me.LBLACTIVATIONSTATUS = New System.Windows.Forms.TextBox()
        Me.LBLACTIVATIONTYPE = New System.Windows.Forms.TextBox()
        Me.LBLREMAINDAYS = New System.Windows.Forms.TextBox()
        Me.LBLEXPIREDATE = New System.Windows.Forms.TextBox()
        Me.LabelAgrement = New System.Windows.Forms.Label()
        Me.LBLPLAN_Details = New System.Windows.Forms.Label()
        CType(Me.SeparatorControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SeparatorControl4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlResetFooter
        '
        CType(Me.pnlResetFooter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlResetFooter.SuspendLayout()
        '
        'pnlLicenseBody
        '
        Me.pnlLicenseBody.SuspendLayout()
        Me.pnlLicenseBody.Name = "pnlLicenseBody"
        Me.pnlLicenseBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLicenseBody.AutoScroll = True
        Me.pnlLicenseBody.AutoScrollMinSize = New System.Drawing.Size(449, 577)
        Me.pnlLicenseBody.Size = New System.Drawing.Size(449, 577)
        Me.pnlLicenseBody.TabIndex = 0
        '
        'pnlResetFooter
        '
        Me.pnlResetFooter.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlResetFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlResetFooter.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.pnlResetFooter.Size = New System.Drawing.Size(449, 45)
        Me.pnlResetFooter.Name = "pnlResetFooter"
        Me.pnlResetFooter.TabIndex = 502
        Me.pnlResetFooter.Controls.Add(Me.BtnSuspend)
        Me.pnlResetFooter.Controls.Add(Me.BtnSupportReport)
        '
        'BtnSupportReport
        '
        Me.BtnSupportReport.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.BtnSupportReport.Appearance.Options.UseFont = True
        Me.BtnSupportReport.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnSupportReport.Location = New System.Drawing.Point(6, 2)
        Me.BtnSupportReport.Name = "BtnSupportReport"
        Me.BtnSupportReport.Size = New System.Drawing.Size(150, 41)
        Me.BtnSupportReport.TabIndex = 1
        Me.BtnSupportReport.Text = "نسخ تقرير الدعم"
        Me.BtnSupportReport.ToolTip = "نسخ بيانات التشخيص إلى الحافظة لإرسالها لدعم سيلا"
        Me.BtnSupportReport.ImageOptions.SvgImage = CType(resources.GetObject("BtnSupportReport.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSupportReport.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnSupportReport.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        '
        'BtnSuspend
        '
        Me.BtnSuspend.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnSuspend.Name = "BtnSuspend"
        Me.BtnSuspend.TabIndex = 0
        Me.BtnSuspend.Text = "إلغاء تفعيل هذا الجهاز"
        Me.BtnSuspend.ToolTip = "إلغاء تفعيل هذا الجهاز أولاً، ثم إيقاف الكود له لدى سيلا"
        Me.BtnSuspend.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Default
        Me.BtnSuspend.ImageOptions.SvgImage = CType(resources.GetObject("BtnSuspend.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSuspend.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnSuspend.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 16.0!)
        Me.Label1.Location = New System.Drawing.Point(14, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label1.Size = New System.Drawing.Size(0, 30)
        Me.Label1.TabIndex = 467
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LBLPLAN
        '
        Me.LBLPLAN.Cursor = System.Windows.Forms.Cursors.Help
        Me.LBLPLAN.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.LBLPLAN.Location = New System.Drawing.Point(6, 39)
        Me.LBLPLAN.Name = "LBLPLAN"
        Me.LBLPLAN.Size = New System.Drawing.Size(437, 25)
        Me.LBLPLAN.TabIndex = 466
        Me.LBLPLAN.Text = "الباقة: "
        Me.LBLPLAN.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ProgressPanel1
        '
        Me.ProgressPanel1.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.ProgressPanel1.Appearance.Options.UseBackColor = True
        Me.ProgressPanel1.Location = New System.Drawing.Point(141, 130)
        Me.ProgressPanel1.LookAndFeel.SkinName = "Office 2016 Black"
        Me.ProgressPanel1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.ProgressPanel1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ProgressPanel1.Name = "ProgressPanel1"
        Me.ProgressPanel1.ShowCaption = False
        Me.ProgressPanel1.ShowDescription = False
        Me.ProgressPanel1.Size = New System.Drawing.Size(30, 35)
        Me.ProgressPanel1.TabIndex = 465
        Me.ProgressPanel1.Text = "ProgressPanel1"
        Me.ProgressPanel1.Visible = False
        '
        'SimpleButton1
        '
        Me.SimpleButton1.AllowFocus = False
        Me.SimpleButton1.Appearance.Font = New System.Drawing.Font("Segoe UI", 7.8!)
        Me.SimpleButton1.Appearance.Options.UseFont = True
        Me.SimpleButton1.AppearanceHovered.Font = New System.Drawing.Font("Segoe UI", 7.0!)
        Me.SimpleButton1.AppearanceHovered.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.SimpleButton1.AppearanceHovered.Options.UseFont = True
        Me.SimpleButton1.AppearanceHovered.Options.UseForeColor = True
        Me.SimpleButton1.AppearancePressed.Font = New System.Drawing.Font("Segoe UI", 7.8!)
        Me.SimpleButton1.AppearancePressed.Options.UseFont = True
        Me.SimpleButton1.Location = New System.Drawing.Point(176, 133)
        Me.SimpleButton1.LookAndFeel.SkinName = "DevExpress Dark Style"
        Me.SimpleButton1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.SimpleButton1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SimpleButton1.Name = "SimpleButton1"
        Me.SimpleButton1.Size = New System.Drawing.Size(96, 29)
        Me.SimpleButton1.TabIndex = 464
        Me.SimpleButton1.Text = "تحديث الاشتراك"
        '
        'lblVersion
        '
        Me.lblVersion.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblVersion.Location = New System.Drawing.Point(6, 12)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(437, 25)
        Me.lblVersion.TabIndex = 463
        Me.lblVersion.Text = "الإصدار :"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label2.Location = New System.Drawing.Point(343, 317)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 15)
        Me.Label2.TabIndex = 481
        Me.Label2.Text = "حالة التفعيل :"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label3.Location = New System.Drawing.Point(343, 413)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(82, 15)
        Me.Label3.TabIndex = 479
        Me.Label3.Text = "تاريخ الانتهاء :"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label6.Location = New System.Drawing.Point(343, 381)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(78, 15)
        Me.Label6.TabIndex = 477
        Me.Label6.Text = "المدة المتبقية :"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label4.Location = New System.Drawing.Point(343, 349)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(86, 15)
        Me.Label4.TabIndex = 473
        Me.Label4.Text = "نوع التفعيل :"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label50
        '
        Me.Label50.AutoSize = True
        Me.Label50.BackColor = System.Drawing.Color.Transparent
        Me.Label50.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label50.Location = New System.Drawing.Point(343, 285)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(80, 15)
        Me.Label50.TabIndex = 469
        Me.Label50.Text = "كود التفعيل :"
        Me.Label50.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.BackColor = System.Drawing.Color.Transparent
        Me.Label48.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label48.Location = New System.Drawing.Point(343, 253)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(79, 15)
        Me.Label48.TabIndex = 468
        Me.Label48.Text = "سيريال هذا الجهاز :"
        Me.Label48.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SeparatorControl1
        '
        Me.SeparatorControl1.LineThickness = 2
        Me.SeparatorControl1.Location = New System.Drawing.Point(12, 216)
        Me.SeparatorControl1.LookAndFeel.SkinName = "DevExpress Dark Style"
        Me.SeparatorControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.SeparatorControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SeparatorControl1.Name = "SeparatorControl1"
        Me.SeparatorControl1.Padding = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.SeparatorControl1.Size = New System.Drawing.Size(429, 19)
        Me.SeparatorControl1.TabIndex = 487
        '
        'lbllogo
        '
        Me.lbllogo.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lbllogo.Location = New System.Drawing.Point(61, 527)
        Me.lbllogo.Name = "lbllogo"
        Me.lbllogo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbllogo.Size = New System.Drawing.Size(326, 20)
        Me.lbllogo.TabIndex = 491
        Me.lbllogo.Text = "© 2026 VELRATO Technology. All Rights Reserved"
        Me.lbllogo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SeparatorControl4
        '
        Me.SeparatorControl4.LineThickness = 2
        Me.SeparatorControl4.Location = New System.Drawing.Point(12, 450)
        Me.SeparatorControl4.LookAndFeel.SkinName = "DevExpress Dark Style"
        Me.SeparatorControl4.LookAndFeel.UseDefaultLookAndFeel = False
        Me.SeparatorControl4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SeparatorControl4.Name = "SeparatorControl4"
        Me.SeparatorControl4.Padding = New System.Windows.Forms.Padding(8, 7, 8, 7)
        Me.SeparatorControl4.Size = New System.Drawing.Size(429, 19)
        Me.SeparatorControl4.TabIndex = 492
        '
        'TrmFadeIn
        '
        Me.TrmFadeIn.Enabled = True
        Me.TrmFadeIn.Interval = 15
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'PictureBox3
        '
        Me.PictureBox3.Enabled = False
        Me.PictureBox3.Image = My.Resources.Resources.Velrato_Logo
        Me.PictureBox3.Location = New System.Drawing.Point(6, 477)
        Me.PictureBox3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(437, 45)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox3.TabIndex = 494
        Me.PictureBox3.TabStop = False
        '
        'LBLACTIVATIONOWNER
        '
        Me.LBLACTIVATIONOWNER.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LBLACTIVATIONOWNER.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.LBLACTIVATIONOWNER.ForeColor = System.Drawing.Color.Silver
        Me.LBLACTIVATIONOWNER.Location = New System.Drawing.Point(12, 179)
        Me.LBLACTIVATIONOWNER.Name = "LBLACTIVATIONOWNER"
        Me.LBLACTIVATIONOWNER.ReadOnly = True
        Me.LBLACTIVATIONOWNER.Size = New System.Drawing.Size(326, 23)
        Me.LBLACTIVATIONOWNER.TabIndex = 495
        Me.LBLACTIVATIONOWNER.TabStop = False
        Me.LBLACTIVATIONOWNER.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label7.Location = New System.Drawing.Point(343, 183)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(80, 15)
        Me.Label7.TabIndex = 499
        Me.Label7.Text = "صاحب التفعيل :"
        '
        'LBLPCSERIAL
        '
        Me.LBLPCSERIAL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LBLPCSERIAL.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.LBLPCSERIAL.ForeColor = System.Drawing.Color.Silver
        Me.LBLPCSERIAL.Location = New System.Drawing.Point(12, 249)
        Me.LBLPCSERIAL.Name = "LBLPCSERIAL"
        Me.LBLPCSERIAL.ReadOnly = True
        Me.LBLPCSERIAL.Size = New System.Drawing.Size(326, 23)
        Me.LBLPCSERIAL.TabIndex = 495
        Me.LBLPCSERIAL.TabStop = False
        Me.LBLPCSERIAL.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'LBLACTIVATIONCODE
        '
        Me.LBLACTIVATIONCODE.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LBLACTIVATIONCODE.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.LBLACTIVATIONCODE.ForeColor = System.Drawing.Color.Silver
        Me.LBLACTIVATIONCODE.Location = New System.Drawing.Point(12, 281)
        Me.LBLACTIVATIONCODE.Name = "LBLACTIVATIONCODE"
        Me.LBLACTIVATIONCODE.ReadOnly = True
        Me.LBLACTIVATIONCODE.Size = New System.Drawing.Size(326, 23)
        Me.LBLACTIVATIONCODE.TabIndex = 495
        Me.LBLACTIVATIONCODE.TabStop = False
        Me.LBLACTIVATIONCODE.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'LBLACTIVATIONSTATUS
        '
        Me.LBLACTIVATIONSTATUS.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LBLACTIVATIONSTATUS.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.LBLACTIVATIONSTATUS.ForeColor = System.Drawing.Color.Silver
        Me.LBLACTIVATIONSTATUS.Location = New System.Drawing.Point(12, 313)
        Me.LBLACTIVATIONSTATUS.Name = "LBLACTIVATIONSTATUS"
        Me.LBLACTIVATIONSTATUS.ReadOnly = True
        Me.LBLACTIVATIONSTATUS.Size = New System.Drawing.Size(326, 23)
        Me.LBLACTIVATIONSTATUS.TabIndex = 495
        Me.LBLACTIVATIONSTATUS.TabStop = False
        Me.LBLACTIVATIONSTATUS.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'LBLACTIVATIONTYPE
        '
        Me.LBLACTIVATIONTYPE.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LBLACTIVATIONTYPE.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.LBLACTIVATIONTYPE.ForeColor = System.Drawing.Color.Silver
        Me.LBLACTIVATIONTYPE.Location = New System.Drawing.Point(12, 345)
        Me.LBLACTIVATIONTYPE.Name = "LBLACTIVATIONTYPE"
        Me.LBLACTIVATIONTYPE.ReadOnly = True
        Me.LBLACTIVATIONTYPE.Size = New System.Drawing.Size(326, 23)
        Me.LBLACTIVATIONTYPE.TabIndex = 495
        Me.LBLACTIVATIONTYPE.TabStop = False
        Me.LBLACTIVATIONTYPE.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'LBLREMAINDAYS
        '
        Me.LBLREMAINDAYS.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LBLREMAINDAYS.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.LBLREMAINDAYS.ForeColor = System.Drawing.Color.Silver
        Me.LBLREMAINDAYS.Location = New System.Drawing.Point(12, 377)
        Me.LBLREMAINDAYS.Name = "LBLREMAINDAYS"
        Me.LBLREMAINDAYS.ReadOnly = True
        Me.LBLREMAINDAYS.Size = New System.Drawing.Size(326, 23)
        Me.LBLREMAINDAYS.TabIndex = 495
        Me.LBLREMAINDAYS.TabStop = False
        Me.LBLREMAINDAYS.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'LBLEXPIREDATE
        '
        Me.LBLEXPIREDATE.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LBLEXPIREDATE.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.LBLEXPIREDATE.ForeColor = System.Drawing.Color.Silver
        Me.LBLEXPIREDATE.Location = New System.Drawing.Point(12, 409)
        Me.LBLEXPIREDATE.Name = "LBLEXPIREDATE"
        Me.LBLEXPIREDATE.ReadOnly = True
        Me.LBLEXPIREDATE.Size = New System.Drawing.Size(326, 23)
        Me.LBLEXPIREDATE.TabIndex = 495
        Me.LBLEXPIREDATE.TabStop = False
        Me.LBLEXPIREDATE.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'LabelAgrement
        '
        Me.LabelAgrement.Font = New System.Drawing.Font("Segoe UI", 9.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelAgrement.Location = New System.Drawing.Point(61, 548)
        Me.LabelAgrement.Name = "LabelAgrement"
        Me.LabelAgrement.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelAgrement.Size = New System.Drawing.Size(326, 20)
        Me.LabelAgrement.TabIndex = 500
        Me.LabelAgrement.Text = "الشروط والأحكام وإتفاقية الإستخدام"
        Me.LabelAgrement.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LabelAgrement.Visible = False
        '
        'LBLPLAN_Details
        '
        Me.LBLPLAN_Details.Cursor = System.Windows.Forms.Cursors.Help
        Me.LBLPLAN_Details.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.LBLPLAN_Details.Location = New System.Drawing.Point(6, 68)
        Me.LBLPLAN_Details.Name = "LBLPLAN_Details"
        Me.LBLPLAN_Details.Size = New System.Drawing.Size(437, 58)
        Me.LBLPLAN_Details.TabIndex = 501
        Me.LBLPLAN_Details.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmActivationInfo
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(449, 622)
        Me.Controls.Add(Me.pnlLicenseBody)
        Me.Controls.Add(Me.pnlResetFooter)
        Me.pnlLicenseBody.Controls.Add(Me.LBLPLAN_Details)
        Me.pnlLicenseBody.Controls.Add(Me.LabelAgrement)
        Me.pnlLicenseBody.Controls.Add(Me.LBLEXPIREDATE)
        Me.pnlLicenseBody.Controls.Add(Me.LBLREMAINDAYS)
        Me.pnlLicenseBody.Controls.Add(Me.LBLACTIVATIONTYPE)
        Me.pnlLicenseBody.Controls.Add(Me.LBLACTIVATIONSTATUS)
        Me.pnlLicenseBody.Controls.Add(Me.LBLACTIVATIONCODE)
        Me.pnlLicenseBody.Controls.Add(Me.LBLPCSERIAL)
        Me.pnlLicenseBody.Controls.Add(Me.LBLACTIVATIONOWNER)
        Me.pnlLicenseBody.Controls.Add(Me.Label7)
        Me.pnlLicenseBody.Controls.Add(Me.PictureBox3)
        Me.pnlLicenseBody.Controls.Add(Me.SeparatorControl4)
        Me.pnlLicenseBody.Controls.Add(Me.lbllogo)
        Me.pnlLicenseBody.Controls.Add(Me.SeparatorControl1)
        Me.pnlLicenseBody.Controls.Add(Me.Label2)
        Me.pnlLicenseBody.Controls.Add(Me.Label3)
        Me.pnlLicenseBody.Controls.Add(Me.Label6)
        Me.pnlLicenseBody.Controls.Add(Me.Label4)
        Me.pnlLicenseBody.Controls.Add(Me.Label50)
        Me.pnlLicenseBody.Controls.Add(Me.Label48)
        Me.pnlLicenseBody.Controls.Add(Me.Label1)
        Me.pnlLicenseBody.Controls.Add(Me.LBLPLAN)
        Me.pnlLicenseBody.Controls.Add(Me.ProgressPanel1)
        Me.pnlLicenseBody.Controls.Add(Me.SimpleButton1)
        Me.pnlLicenseBody.Controls.Add(Me.lblVersion)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "frmActivationInfo"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "بيانات التفعيل"
        CType(Me.SeparatorControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SeparatorControl4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlResetFooter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlResetFooter.ResumeLayout(False)
        Me.pnlLicenseBody.ResumeLayout(False)
        Me.pnlLicenseBody.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pnlResetFooter As DevExpress.XtraEditors.PanelControl
    Friend WithEvents pnlLicenseBody As System.Windows.Forms.Panel
    Friend WithEvents BtnSuspend As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSupportReport As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LBLPLAN As System.Windows.Forms.Label
    Friend WithEvents ProgressPanel1 As DevExpress.XtraWaitForm.ProgressPanel
    Friend WithEvents SimpleButton1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents SeparatorControl1 As DevExpress.XtraEditors.SeparatorControl
    Friend WithEvents lbllogo As System.Windows.Forms.Label
    Friend WithEvents SeparatorControl4 As DevExpress.XtraEditors.SeparatorControl
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Private WithEvents TrmFadeIn As System.Windows.Forms.Timer
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents LBLACTIVATIONOWNER As Windows.Forms.TextBox
    Friend WithEvents Label7 As Windows.Forms.Label
    Friend WithEvents LBLPCSERIAL As Windows.Forms.TextBox
    Friend WithEvents LBLACTIVATIONCODE As Windows.Forms.TextBox
    Friend WithEvents LBLACTIVATIONSTATUS As Windows.Forms.TextBox
    Friend WithEvents LBLACTIVATIONTYPE As Windows.Forms.TextBox
    Friend WithEvents LBLREMAINDAYS As Windows.Forms.TextBox
    Friend WithEvents LBLEXPIREDATE As Windows.Forms.TextBox
    Friend WithEvents LabelAgrement As Windows.Forms.Label
    Friend WithEvents LBLPLAN_Details As Windows.Forms.Label
End Class
