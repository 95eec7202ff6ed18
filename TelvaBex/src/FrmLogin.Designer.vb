Imports DevExpress.XtraEditors

Partial Class FrmLogin
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmLogin))
        Me.BtnClose = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnChangePass = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnEnter = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnShowPass = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.UserName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.UserPass = New DevExpress.XtraEditors.TextEdit()
        Me.UserNo = New DevExpress.XtraEditors.TextEdit()
        Me.GroupControl3 = New DevExpress.XtraEditors.GroupControl()
        Me.PictureEditUser = New DevExpress.XtraEditors.PictureEdit()
        Me.BtnPriceCheacker = New DevExpress.XtraEditors.SimpleButton()
        Me.Btn0 = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDel = New DevExpress.XtraEditors.SimpleButton()
        Me.Btn1 = New DevExpress.XtraEditors.SimpleButton()
        Me.Btn2 = New DevExpress.XtraEditors.SimpleButton()
        Me.Btn3 = New DevExpress.XtraEditors.SimpleButton()
        Me.Btn4 = New DevExpress.XtraEditors.SimpleButton()
        Me.Btn5 = New DevExpress.XtraEditors.SimpleButton()
        Me.Btn6 = New DevExpress.XtraEditors.SimpleButton()
        Me.Btn7 = New DevExpress.XtraEditors.SimpleButton()
        Me.Btn8 = New DevExpress.XtraEditors.SimpleButton()
        Me.Btn9 = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnBackUp = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnHelp = New DevExpress.XtraEditors.SimpleButton()
        Me.SideBottom = New DevExpress.XtraEditors.SidePanel()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.UserName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UserPass.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UserNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl3.SuspendLayout()
        CType(Me.PictureEditUser.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SideBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtnClose
        '
        Me.BtnClose.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.BtnClose.Appearance.Options.UseFont = True
        Me.BtnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnClose.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.Default
        Me.BtnClose.ImageOptions.SvgImage = CType(resources.GetObject("BtnClose.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnClose.Location = New System.Drawing.Point(14, 130)
        Me.BtnClose.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClose.Size = New System.Drawing.Size(96, 34)
        Me.BtnClose.TabIndex = 7
        Me.BtnClose.TabStop = False
        Me.BtnClose.Text = "الخروج"
        '
        'BtnChangePass
        '
        Me.BtnChangePass.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.BtnChangePass.Appearance.Options.UseFont = True
        Me.BtnChangePass.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.Default
        Me.BtnChangePass.ImageOptions.SvgImage = CType(resources.GetObject("BtnChangePass.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnChangePass.Location = New System.Drawing.Point(115, 130)
        Me.BtnChangePass.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnChangePass.Name = "BtnChangePass"
        Me.BtnChangePass.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnChangePass.Size = New System.Drawing.Size(144, 34)
        Me.BtnChangePass.TabIndex = 6
        Me.BtnChangePass.TabStop = False
        Me.BtnChangePass.Text = "تغيير كلمــة المرور"
        '
        'BtnEnter
        '
        Me.BtnEnter.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.BtnEnter.Appearance.Options.UseFont = True
        Me.BtnEnter.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.Default
        Me.BtnEnter.ImageOptions.SvgImage = CType(resources.GetObject("BtnEnter.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnEnter.Location = New System.Drawing.Point(269, 130)
        Me.BtnEnter.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnEnter.Name = "BtnEnter"
        Me.BtnEnter.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnEnter.Size = New System.Drawing.Size(128, 34)
        Me.BtnEnter.TabIndex = 2
        Me.BtnEnter.Text = "تسجيـل الدخول"
        '
        'BtnShowPass
        '
        Me.BtnShowPass.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.BtnShowPass.ImageOptions.SvgImage = CType(resources.GetObject("BtnShowPass.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnShowPass.Location = New System.Drawing.Point(6, 76)
        Me.BtnShowPass.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnShowPass.Name = "BtnShowPass"
        Me.BtnShowPass.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnShowPass.Size = New System.Drawing.Size(35, 28)
        Me.BtnShowPass.TabIndex = 7
        Me.BtnShowPass.TabStop = False
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.UserName)
        Me.GroupControl1.Controls.Add(Me.UserPass)
        Me.GroupControl1.Controls.Add(Me.BtnShowPass)
        Me.GroupControl1.Controls.Add(Me.UserNo)
        Me.GroupControl1.Location = New System.Drawing.Point(7, 11)
        Me.GroupControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(395, 113)
        Me.GroupControl1.TabIndex = 76
        Me.GroupControl1.Text = "بيانات تسجيل الدخول"
        '
        'UserName
        '
        Me.UserName.Location = New System.Drawing.Point(6, 33)
        Me.UserName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.UserName.Name = "UserName"
        Me.UserName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.UserName.Properties.Appearance.Options.UseFont = True
        Me.UserName.Properties.Appearance.Options.UseTextOptions = True
        Me.UserName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.UserName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.UserName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.UserName.Properties.MaxLength = 14
        Me.UserName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.UserName.Size = New System.Drawing.Size(384, 28)
        Me.UserName.TabIndex = 0
        Me.UserName.TabStop = False
        Me.UserName.Tag = "index"
        Me.UserName.ToolTip = "اسم الـمـسـتـخدم - User Name"
        '
        'UserPass
        '
        Me.UserPass.EnterMoveNextControl = True
        Me.UserPass.Location = New System.Drawing.Point(46, 73)
        Me.UserPass.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.UserPass.Name = "UserPass"
        Me.UserPass.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.UserPass.Properties.Appearance.Options.UseFont = True
        Me.UserPass.Properties.Appearance.Options.UseTextOptions = True
        Me.UserPass.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.UserPass.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.UserPass.Properties.UseSystemPasswordChar = True
        Me.UserPass.Size = New System.Drawing.Size(344, 28)
        Me.UserPass.TabIndex = 1
        Me.UserPass.TabStop = False
        Me.UserPass.ToolTip = "كـلـمـة الـمرور - UserName"
        '
        'UserNo
        '
        Me.UserNo.EnterMoveNextControl = True
        Me.UserNo.Location = New System.Drawing.Point(293, 36)
        Me.UserNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.UserNo.Name = "UserNo"
        Me.UserNo.Properties.Appearance.Options.UseTextOptions = True
        Me.UserNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.UserNo.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.UserNo.Properties.MaxLength = 14
        Me.UserNo.Size = New System.Drawing.Size(91, 22)
        Me.UserNo.TabIndex = 1
        Me.UserNo.TabStop = False
        '
        'GroupControl3
        '
        Me.GroupControl3.Controls.Add(Me.PictureEditUser)
        Me.GroupControl3.Controls.Add(Me.BtnPriceCheacker)
        Me.GroupControl3.Controls.Add(Me.Btn0)
        Me.GroupControl3.Controls.Add(Me.BtnDel)
        Me.GroupControl3.Controls.Add(Me.Btn1)
        Me.GroupControl3.Controls.Add(Me.Btn2)
        Me.GroupControl3.Controls.Add(Me.Btn3)
        Me.GroupControl3.Controls.Add(Me.Btn4)
        Me.GroupControl3.Controls.Add(Me.Btn5)
        Me.GroupControl3.Controls.Add(Me.Btn6)
        Me.GroupControl3.Controls.Add(Me.Btn7)
        Me.GroupControl3.Controls.Add(Me.Btn8)
        Me.GroupControl3.Controls.Add(Me.Btn9)
        Me.GroupControl3.Location = New System.Drawing.Point(410, 11)
        Me.GroupControl3.Name = "GroupControl3"
        Me.GroupControl3.Size = New System.Drawing.Size(178, 199)
        Me.GroupControl3.TabIndex = 77
        Me.GroupControl3.Text = "لوحـة الأرقـــام"
        '
        'PictureEditUser
        '
        Me.PictureEditUser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureEditUser.EditValue = resources.GetObject("PictureEditUser.EditValue")
        Me.PictureEditUser.Location = New System.Drawing.Point(2, 22)
        Me.PictureEditUser.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PictureEditUser.Name = "PictureEditUser"
        Me.PictureEditUser.Properties.AllowFocused = False
        Me.PictureEditUser.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.PictureEditUser.Properties.Appearance.Options.UseBackColor = True
        Me.PictureEditUser.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PictureEditUser.Properties.InitialImageOptions.Image = CType(resources.GetObject("PictureEditUser.Properties.InitialImageOptions.Image"), System.Drawing.Image)
        Me.PictureEditUser.Properties.ShowEditMenuItem = DevExpress.Utils.DefaultBoolean.[False]
        Me.PictureEditUser.Properties.ShowMenu = False
        Me.PictureEditUser.Properties.ShowZoomSubMenu = DevExpress.Utils.DefaultBoolean.[False]
        Me.PictureEditUser.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        Me.PictureEditUser.Size = New System.Drawing.Size(174, 175)
        Me.PictureEditUser.TabIndex = 1054
        '
        'BtnPriceCheacker
        '
        Me.BtnPriceCheacker.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnPriceCheacker.Appearance.Options.UseFont = True
        Me.BtnPriceCheacker.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BtnPriceCheacker.ImageOptions.Image = CType(resources.GetObject("BtnPriceCheacker.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnPriceCheacker.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPriceCheacker.Location = New System.Drawing.Point(30, 166)
        Me.BtnPriceCheacker.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnPriceCheacker.Name = "BtnPriceCheacker"
        Me.BtnPriceCheacker.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnPriceCheacker.Size = New System.Drawing.Size(40, 40)
        Me.BtnPriceCheacker.TabIndex = 28
        Me.BtnPriceCheacker.TabStop = False
        Me.BtnPriceCheacker.Text = "كاشف الأسعار"
        '
        'Btn0
        '
        Me.Btn0.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn0.Appearance.Options.UseFont = True
        Me.Btn0.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Btn0.ImageOptions.Image = Global.TelvaBex.My.Resources.Resources.icons8_0_48
        Me.Btn0.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.Btn0.Location = New System.Drawing.Point(79, 166)
        Me.Btn0.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.Btn0.Name = "Btn0"
        Me.Btn0.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.Btn0.Size = New System.Drawing.Size(40, 40)
        Me.Btn0.TabIndex = 27
        Me.Btn0.TabStop = False
        Me.Btn0.Text = "0"
        '
        'BtnDel
        '
        Me.BtnDel.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnDel.Appearance.Options.UseFont = True
        Me.BtnDel.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BtnDel.ImageOptions.Image = Global.TelvaBex.My.Resources.Resources.icons8_backspace_24
        Me.BtnDel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnDel.Location = New System.Drawing.Point(128, 166)
        Me.BtnDel.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnDel.Name = "BtnDel"
        Me.BtnDel.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnDel.Size = New System.Drawing.Size(40, 40)
        Me.BtnDel.TabIndex = 26
        Me.BtnDel.TabStop = False
        Me.BtnDel.Text = "Del"
        '
        'Btn1
        '
        Me.Btn1.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn1.Appearance.Options.UseFont = True
        Me.Btn1.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Btn1.ImageOptions.Image = Global.TelvaBex.My.Resources.Resources.icons8_1_48
        Me.Btn1.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.Btn1.Location = New System.Drawing.Point(30, 120)
        Me.Btn1.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.Btn1.Name = "Btn1"
        Me.Btn1.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.Btn1.Size = New System.Drawing.Size(40, 40)
        Me.Btn1.TabIndex = 25
        Me.Btn1.TabStop = False
        Me.Btn1.Text = "1"
        '
        'Btn2
        '
        Me.Btn2.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn2.Appearance.Options.UseFont = True
        Me.Btn2.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Btn2.ImageOptions.Image = Global.TelvaBex.My.Resources.Resources.icons8_2_48
        Me.Btn2.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.Btn2.Location = New System.Drawing.Point(79, 120)
        Me.Btn2.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.Btn2.Name = "Btn2"
        Me.Btn2.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.Btn2.Size = New System.Drawing.Size(40, 40)
        Me.Btn2.TabIndex = 24
        Me.Btn2.TabStop = False
        Me.Btn2.Text = "2"
        '
        'Btn3
        '
        Me.Btn3.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn3.Appearance.Options.UseFont = True
        Me.Btn3.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Btn3.ImageOptions.Image = Global.TelvaBex.My.Resources.Resources.icons8_3_48
        Me.Btn3.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.Btn3.Location = New System.Drawing.Point(128, 120)
        Me.Btn3.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.Btn3.Name = "Btn3"
        Me.Btn3.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.Btn3.Size = New System.Drawing.Size(40, 40)
        Me.Btn3.TabIndex = 23
        Me.Btn3.TabStop = False
        Me.Btn3.Text = "3"
        '
        'Btn4
        '
        Me.Btn4.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn4.Appearance.Options.UseFont = True
        Me.Btn4.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Btn4.ImageOptions.Image = Global.TelvaBex.My.Resources.Resources.icons8_4_48
        Me.Btn4.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.Btn4.Location = New System.Drawing.Point(30, 74)
        Me.Btn4.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.Btn4.Name = "Btn4"
        Me.Btn4.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.Btn4.Size = New System.Drawing.Size(40, 40)
        Me.Btn4.TabIndex = 22
        Me.Btn4.TabStop = False
        Me.Btn4.Text = "4"
        '
        'Btn5
        '
        Me.Btn5.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn5.Appearance.Options.UseFont = True
        Me.Btn5.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Btn5.ImageOptions.Image = Global.TelvaBex.My.Resources.Resources.icons8_5_48
        Me.Btn5.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.Btn5.Location = New System.Drawing.Point(79, 74)
        Me.Btn5.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.Btn5.Name = "Btn5"
        Me.Btn5.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.Btn5.Size = New System.Drawing.Size(40, 40)
        Me.Btn5.TabIndex = 21
        Me.Btn5.TabStop = False
        Me.Btn5.Text = "5"
        '
        'Btn6
        '
        Me.Btn6.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn6.Appearance.Options.UseFont = True
        Me.Btn6.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Btn6.ImageOptions.Image = Global.TelvaBex.My.Resources.Resources.icons8_6_48
        Me.Btn6.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.Btn6.Location = New System.Drawing.Point(128, 74)
        Me.Btn6.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.Btn6.Name = "Btn6"
        Me.Btn6.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.Btn6.Size = New System.Drawing.Size(40, 40)
        Me.Btn6.TabIndex = 20
        Me.Btn6.TabStop = False
        Me.Btn6.Text = "6"
        '
        'Btn7
        '
        Me.Btn7.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn7.Appearance.Options.UseFont = True
        Me.Btn7.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Btn7.ImageOptions.Image = Global.TelvaBex.My.Resources.Resources.icons8_7_48
        Me.Btn7.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.Btn7.Location = New System.Drawing.Point(30, 28)
        Me.Btn7.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.Btn7.Name = "Btn7"
        Me.Btn7.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.Btn7.Size = New System.Drawing.Size(40, 40)
        Me.Btn7.TabIndex = 19
        Me.Btn7.TabStop = False
        Me.Btn7.Text = "7"
        '
        'Btn8
        '
        Me.Btn8.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn8.Appearance.Options.UseFont = True
        Me.Btn8.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Btn8.ImageOptions.Image = Global.TelvaBex.My.Resources.Resources.icons8_8_48
        Me.Btn8.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.Btn8.Location = New System.Drawing.Point(79, 28)
        Me.Btn8.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.Btn8.Name = "Btn8"
        Me.Btn8.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.Btn8.Size = New System.Drawing.Size(40, 40)
        Me.Btn8.TabIndex = 18
        Me.Btn8.TabStop = False
        Me.Btn8.Text = "8"
        '
        'Btn9
        '
        Me.Btn9.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn9.Appearance.Options.UseFont = True
        Me.Btn9.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Btn9.ImageOptions.Image = Global.TelvaBex.My.Resources.Resources.icons8_9_48
        Me.Btn9.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.Btn9.Location = New System.Drawing.Point(128, 28)
        Me.Btn9.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.Btn9.Name = "Btn9"
        Me.Btn9.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.Btn9.Size = New System.Drawing.Size(40, 40)
        Me.Btn9.TabIndex = 17
        Me.Btn9.TabStop = False
        Me.Btn9.Text = "9"
        '
        'BtnBackUp
        '
        Me.BtnBackUp.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.BtnBackUp.Appearance.Options.UseFont = True
        Me.BtnBackUp.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.Default
        Me.BtnBackUp.ImageOptions.SvgImage = CType(resources.GetObject("BtnBackUp.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnBackUp.Location = New System.Drawing.Point(115, 176)
        Me.BtnBackUp.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnBackUp.Name = "BtnBackUp"
        Me.BtnBackUp.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnBackUp.Size = New System.Drawing.Size(144, 34)
        Me.BtnBackUp.TabIndex = 1050
        Me.BtnBackUp.TabStop = False
        Me.BtnBackUp.Tag = ""
        Me.BtnBackUp.Text = "النـسـخ الإحتـيـاطي"
        Me.BtnBackUp.ToolTip = "النسخ الإحتياطي والإستعادة"
        '
        'BtnHelp
        '
        Me.BtnHelp.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.BtnHelp.Appearance.Options.UseFont = True
        Me.BtnHelp.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.Default
        Me.BtnHelp.ImageOptions.SvgImage = CType(resources.GetObject("BtnHelp.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnHelp.ImageOptions.SvgImageSize = New System.Drawing.Size(32, 32)
        Me.BtnHelp.Location = New System.Drawing.Point(269, 176)
        Me.BtnHelp.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnHelp.Name = "BtnHelp"
        Me.BtnHelp.Visible = False
        Me.BtnHelp.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnHelp.Size = New System.Drawing.Size(128, 34)
        Me.BtnHelp.TabIndex = 1052
        Me.BtnHelp.TabStop = False
        Me.BtnHelp.Tag = ""
        Me.BtnHelp.Text = "الــدعـم الفـنـــي"
        Me.BtnHelp.ToolTip = "الــدعـم الفـنـــي عن بعــد"
        '
        'SideBottom
        '
        Me.SideBottom.BorderThickness = 0
        Me.SideBottom.Controls.Add(Me.LabelControl1)
        Me.SideBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SideBottom.Location = New System.Drawing.Point(0, 221)
        Me.SideBottom.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideBottom.Name = "SideBottom"
        Me.SideBottom.Size = New System.Drawing.Size(602, 40)
        Me.SideBottom.TabIndex = 1053
        Me.SideBottom.TabStop = False
        '
        'LabelControl1
        '
        Me.LabelControl1.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.LabelControl1.Appearance.Options.UseFont = True
        Me.LabelControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelControl1.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelControl1.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelControl1.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LabelControl1.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelControl1.Location = New System.Drawing.Point(602, 0)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(0, 17)
        Me.LabelControl1.TabIndex = 72
        '
        'FrmLogin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.BtnClose
        Me.KeyPreview = True
        Me.ClientSize = New System.Drawing.Size(602, 261)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupControl3)
        Me.Controls.Add(Me.SideBottom)
        Me.Controls.Add(Me.BtnHelp)
        Me.Controls.Add(Me.BtnBackUp)
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.BtnClose)
        Me.Controls.Add(Me.BtnChangePass)
        Me.Controls.Add(Me.BtnEnter)
        Me.FormBorderEffect = DevExpress.XtraEditors.FormBorderEffect.Shadow
        Me.IconOptions.Image = CType(resources.GetObject("FrmLogin.IconOptions.Image"), System.Drawing.Image)
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmLogin"
        Me.Opacity = 0.95R
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "تـسـجـيـل الـدخـول"
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.UserName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UserPass.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UserNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl3.ResumeLayout(False)
        CType(Me.PictureEditUser.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SideBottom.ResumeLayout(False)
        Me.SideBottom.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
