<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSadad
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSadad))
        Me.CurrFatoraTotal = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.CurrFatoraAlkhasm = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.CurrFatoraAlsafy = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.CurrFatoraAlmadfo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.CurrFatoraAlbaqy = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.BtnOk = New DevExpress.XtraEditors.SimpleButton()
        Me.CurrAlkhasmNisba = New DevExpress.XtraEditors.TextEdit()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.BtnComma = New DevExpress.XtraEditors.SimpleButton()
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
        Me.TreeID_Card = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_Card = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeID_Cash = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_Cash = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.BtnPay = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.CurrFatoraAlmadfoCard = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        CType(Me.CurrFatoraTotal.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurrFatoraAlkhasm.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurrFatoraAlsafy.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurrFatoraAlmadfo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurrFatoraAlbaqy.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurrAlkhasmNisba.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.TreeID_Card.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_Card.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeID_Cash.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_Cash.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.CurrFatoraAlmadfoCard.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CurrFatoraTotal
        '
        Me.CurrFatoraTotal.Location = New System.Drawing.Point(14, 24)
        Me.CurrFatoraTotal.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CurrFatoraTotal.Name = "CurrFatoraTotal"
        Me.CurrFatoraTotal.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.CurrFatoraTotal.Properties.Appearance.Options.UseFont = True
        Me.CurrFatoraTotal.Properties.Appearance.Options.UseTextOptions = True
        Me.CurrFatoraTotal.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CurrFatoraTotal.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CurrFatoraTotal.Properties.ReadOnly = True
        Me.CurrFatoraTotal.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CurrFatoraTotal.Size = New System.Drawing.Size(160, 26)
        Me.CurrFatoraTotal.TabIndex = 1
        Me.CurrFatoraTotal.TabStop = False
        Me.CurrFatoraTotal.Tag = "*"
        '
        'LabelControl3
        '
        Me.LabelControl3.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.LabelControl3.Appearance.Options.UseFont = True
        Me.LabelControl3.Location = New System.Drawing.Point(181, 28)
        Me.LabelControl3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(63, 19)
        Me.LabelControl3.TabIndex = 0
        Me.LabelControl3.Text = "الإجـمالــي :"
        '
        'CurrFatoraAlkhasm
        '
        Me.CurrFatoraAlkhasm.EnterMoveNextControl = True
        Me.CurrFatoraAlkhasm.Location = New System.Drawing.Point(84, 55)
        Me.CurrFatoraAlkhasm.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CurrFatoraAlkhasm.Name = "CurrFatoraAlkhasm"
        Me.CurrFatoraAlkhasm.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.CurrFatoraAlkhasm.Properties.Appearance.Options.UseFont = True
        Me.CurrFatoraAlkhasm.Properties.Appearance.Options.UseTextOptions = True
        Me.CurrFatoraAlkhasm.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CurrFatoraAlkhasm.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CurrFatoraAlkhasm.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CurrFatoraAlkhasm.Size = New System.Drawing.Size(90, 26)
        Me.CurrFatoraAlkhasm.TabIndex = 3
        Me.CurrFatoraAlkhasm.Tag = "*"
        '
        'LabelControl1
        '
        Me.LabelControl1.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.LabelControl1.Appearance.Options.UseFont = True
        Me.LabelControl1.Location = New System.Drawing.Point(180, 59)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(64, 19)
        Me.LabelControl1.TabIndex = 2
        Me.LabelControl1.Text = "الــخـــصــــم :"
        '
        'CurrFatoraAlsafy
        '
        Me.CurrFatoraAlsafy.Location = New System.Drawing.Point(14, 86)
        Me.CurrFatoraAlsafy.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CurrFatoraAlsafy.Name = "CurrFatoraAlsafy"
        Me.CurrFatoraAlsafy.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.CurrFatoraAlsafy.Properties.Appearance.Options.UseFont = True
        Me.CurrFatoraAlsafy.Properties.Appearance.Options.UseTextOptions = True
        Me.CurrFatoraAlsafy.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CurrFatoraAlsafy.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CurrFatoraAlsafy.Properties.ReadOnly = True
        Me.CurrFatoraAlsafy.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CurrFatoraAlsafy.Size = New System.Drawing.Size(160, 26)
        Me.CurrFatoraAlsafy.TabIndex = 7
        Me.CurrFatoraAlsafy.TabStop = False
        Me.CurrFatoraAlsafy.Tag = "*"
        '
        'LabelControl2
        '
        Me.LabelControl2.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.LabelControl2.Appearance.Options.UseFont = True
        Me.LabelControl2.Location = New System.Drawing.Point(181, 90)
        Me.LabelControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(63, 19)
        Me.LabelControl2.TabIndex = 6
        Me.LabelControl2.Text = "الــصــافـي :"
        '
        'CurrFatoraAlmadfo
        '
        Me.CurrFatoraAlmadfo.EnterMoveNextControl = True
        Me.CurrFatoraAlmadfo.Location = New System.Drawing.Point(14, 117)
        Me.CurrFatoraAlmadfo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CurrFatoraAlmadfo.Name = "CurrFatoraAlmadfo"
        Me.CurrFatoraAlmadfo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.CurrFatoraAlmadfo.Properties.Appearance.Options.UseFont = True
        Me.CurrFatoraAlmadfo.Properties.Appearance.Options.UseTextOptions = True
        Me.CurrFatoraAlmadfo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CurrFatoraAlmadfo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CurrFatoraAlmadfo.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CurrFatoraAlmadfo.Size = New System.Drawing.Size(123, 26)
        Me.CurrFatoraAlmadfo.TabIndex = 9
        Me.CurrFatoraAlmadfo.Tag = "*"
        '
        'LabelControl4
        '
        Me.LabelControl4.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LabelControl4.Appearance.Options.UseFont = True
        Me.LabelControl4.Location = New System.Drawing.Point(143, 121)
        Me.LabelControl4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(102, 19)
        Me.LabelControl4.TabIndex = 8
        Me.LabelControl4.Text = "المدفوع - نـقـدي :"
        '
        'CurrFatoraAlbaqy
        '
        Me.CurrFatoraAlbaqy.Location = New System.Drawing.Point(46, 184)
        Me.CurrFatoraAlbaqy.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CurrFatoraAlbaqy.Name = "CurrFatoraAlbaqy"
        Me.CurrFatoraAlbaqy.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.CurrFatoraAlbaqy.Properties.Appearance.Options.UseFont = True
        Me.CurrFatoraAlbaqy.Properties.Appearance.Options.UseTextOptions = True
        Me.CurrFatoraAlbaqy.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CurrFatoraAlbaqy.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CurrFatoraAlbaqy.Properties.ReadOnly = True
        Me.CurrFatoraAlbaqy.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CurrFatoraAlbaqy.Size = New System.Drawing.Size(128, 26)
        Me.CurrFatoraAlbaqy.TabIndex = 13
        Me.CurrFatoraAlbaqy.TabStop = False
        Me.CurrFatoraAlbaqy.Tag = "*"
        '
        'LabelControl5
        '
        Me.LabelControl5.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.LabelControl5.Appearance.Options.UseFont = True
        Me.LabelControl5.Location = New System.Drawing.Point(180, 188)
        Me.LabelControl5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(64, 19)
        Me.LabelControl5.TabIndex = 12
        Me.LabelControl5.Text = "الــبــاقــــــي :"
        '
        'BtnOk
        '
        Me.BtnOk.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!, System.Drawing.FontStyle.Bold)
        Me.BtnOk.Appearance.Options.UseFont = True
        Me.BtnOk.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BtnOk.ImageOptions.Image = My.Resources.Resources.icons8_confirm_48
        Me.BtnOk.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnOk.Location = New System.Drawing.Point(9, 211)
        Me.BtnOk.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnOk.Name = "BtnOk"
        Me.BtnOk.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.BtnOk.Size = New System.Drawing.Size(146, 40)
        Me.BtnOk.TabIndex = 15
        Me.BtnOk.Text = "إعتماد الفـاتـورة"
        '
        'CurrAlkhasmNisba
        '
        Me.CurrAlkhasmNisba.EditValue = ""
        Me.CurrAlkhasmNisba.EnterMoveNextControl = True
        Me.CurrAlkhasmNisba.Location = New System.Drawing.Point(14, 55)
        Me.CurrAlkhasmNisba.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.CurrAlkhasmNisba.Name = "CurrAlkhasmNisba"
        Me.CurrAlkhasmNisba.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.CurrAlkhasmNisba.Properties.Appearance.Options.UseFont = True
        Me.CurrAlkhasmNisba.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.CurrAlkhasmNisba.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.CurrAlkhasmNisba.Properties.MaxLength = 50
        Me.CurrAlkhasmNisba.Size = New System.Drawing.Size(70, 26)
        Me.CurrAlkhasmNisba.TabIndex = 4
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.BtnComma)
        Me.GroupControl1.Controls.Add(Me.Btn0)
        Me.GroupControl1.Controls.Add(Me.BtnDel)
        Me.GroupControl1.Controls.Add(Me.Btn1)
        Me.GroupControl1.Controls.Add(Me.Btn2)
        Me.GroupControl1.Controls.Add(Me.Btn3)
        Me.GroupControl1.Controls.Add(Me.Btn4)
        Me.GroupControl1.Controls.Add(Me.Btn5)
        Me.GroupControl1.Controls.Add(Me.BtnOk)
        Me.GroupControl1.Controls.Add(Me.Btn6)
        Me.GroupControl1.Controls.Add(Me.Btn7)
        Me.GroupControl1.Controls.Add(Me.Btn8)
        Me.GroupControl1.Controls.Add(Me.Btn9)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupControl1.Location = New System.Drawing.Point(256, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(159, 289)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "لوحـة الأرقـــام"
        '
        'BtnComma
        '
        Me.BtnComma.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnComma.Appearance.Options.UseFont = True
        Me.BtnComma.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BtnComma.ImageOptions.Image = My.Resources.Resources.icons8_comma_24
        Me.BtnComma.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnComma.Location = New System.Drawing.Point(9, 166)
        Me.BtnComma.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnComma.Name = "BtnComma"
        Me.BtnComma.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnComma.Size = New System.Drawing.Size(40, 40)
        Me.BtnComma.TabIndex = 9
        Me.BtnComma.TabStop = False
        Me.BtnComma.Text = "."
        '
        'Btn0
        '
        Me.Btn0.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn0.Appearance.Options.UseFont = True
        Me.Btn0.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Btn0.ImageOptions.Image = My.Resources.Resources.icons8_0_48
        Me.Btn0.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.Btn0.Location = New System.Drawing.Point(58, 166)
        Me.Btn0.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.Btn0.Name = "Btn0"
        Me.Btn0.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.Btn0.Size = New System.Drawing.Size(40, 40)
        Me.Btn0.TabIndex = 10
        Me.Btn0.TabStop = False
        Me.Btn0.Text = "0"
        '
        'BtnDel
        '
        Me.BtnDel.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnDel.Appearance.Options.UseFont = True
        Me.BtnDel.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BtnDel.ImageOptions.Image = My.Resources.Resources.icons8_backspace_24
        Me.BtnDel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnDel.Location = New System.Drawing.Point(107, 166)
        Me.BtnDel.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnDel.Name = "BtnDel"
        Me.BtnDel.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnDel.Size = New System.Drawing.Size(40, 40)
        Me.BtnDel.TabIndex = 11
        Me.BtnDel.TabStop = False
        Me.BtnDel.Text = "Del"
        '
        'Btn1
        '
        Me.Btn1.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn1.Appearance.Options.UseFont = True
        Me.Btn1.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Btn1.ImageOptions.Image = My.Resources.Resources.icons8_1_48
        Me.Btn1.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.Btn1.Location = New System.Drawing.Point(9, 28)
        Me.Btn1.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.Btn1.Name = "Btn1"
        Me.Btn1.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.Btn1.Size = New System.Drawing.Size(40, 40)
        Me.Btn1.TabIndex = 0
        Me.Btn1.TabStop = False
        Me.Btn1.Text = "1"
        '
        'Btn2
        '
        Me.Btn2.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn2.Appearance.Options.UseFont = True
        Me.Btn2.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Btn2.ImageOptions.Image = My.Resources.Resources.icons8_2_48
        Me.Btn2.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.Btn2.Location = New System.Drawing.Point(58, 28)
        Me.Btn2.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.Btn2.Name = "Btn2"
        Me.Btn2.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.Btn2.Size = New System.Drawing.Size(40, 40)
        Me.Btn2.TabIndex = 1
        Me.Btn2.TabStop = False
        Me.Btn2.Text = "2"
        '
        'Btn3
        '
        Me.Btn3.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn3.Appearance.Options.UseFont = True
        Me.Btn3.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Btn3.ImageOptions.Image = My.Resources.Resources.icons8_3_48
        Me.Btn3.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.Btn3.Location = New System.Drawing.Point(107, 28)
        Me.Btn3.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.Btn3.Name = "Btn3"
        Me.Btn3.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.Btn3.Size = New System.Drawing.Size(40, 40)
        Me.Btn3.TabIndex = 2
        Me.Btn3.TabStop = False
        Me.Btn3.Text = "3"
        '
        'Btn4
        '
        Me.Btn4.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn4.Appearance.Options.UseFont = True
        Me.Btn4.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Btn4.ImageOptions.Image = My.Resources.Resources.icons8_4_48
        Me.Btn4.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.Btn4.Location = New System.Drawing.Point(9, 74)
        Me.Btn4.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.Btn4.Name = "Btn4"
        Me.Btn4.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.Btn4.Size = New System.Drawing.Size(40, 40)
        Me.Btn4.TabIndex = 3
        Me.Btn4.TabStop = False
        Me.Btn4.Text = "4"
        '
        'Btn5
        '
        Me.Btn5.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn5.Appearance.Options.UseFont = True
        Me.Btn5.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Btn5.ImageOptions.Image = My.Resources.Resources.icons8_5_48
        Me.Btn5.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.Btn5.Location = New System.Drawing.Point(58, 74)
        Me.Btn5.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.Btn5.Name = "Btn5"
        Me.Btn5.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.Btn5.Size = New System.Drawing.Size(40, 40)
        Me.Btn5.TabIndex = 4
        Me.Btn5.TabStop = False
        Me.Btn5.Text = "5"
        '
        'Btn6
        '
        Me.Btn6.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn6.Appearance.Options.UseFont = True
        Me.Btn6.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Btn6.ImageOptions.Image = My.Resources.Resources.icons8_6_48
        Me.Btn6.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.Btn6.Location = New System.Drawing.Point(107, 74)
        Me.Btn6.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.Btn6.Name = "Btn6"
        Me.Btn6.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.Btn6.Size = New System.Drawing.Size(40, 40)
        Me.Btn6.TabIndex = 5
        Me.Btn6.TabStop = False
        Me.Btn6.Text = "6"
        '
        'Btn7
        '
        Me.Btn7.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn7.Appearance.Options.UseFont = True
        Me.Btn7.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Btn7.ImageOptions.Image = My.Resources.Resources.icons8_7_48
        Me.Btn7.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.Btn7.Location = New System.Drawing.Point(9, 120)
        Me.Btn7.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.Btn7.Name = "Btn7"
        Me.Btn7.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.Btn7.Size = New System.Drawing.Size(40, 40)
        Me.Btn7.TabIndex = 6
        Me.Btn7.TabStop = False
        Me.Btn7.Text = "7"
        '
        'Btn8
        '
        Me.Btn8.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn8.Appearance.Options.UseFont = True
        Me.Btn8.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Btn8.ImageOptions.Image = My.Resources.Resources.icons8_8_48
        Me.Btn8.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.Btn8.Location = New System.Drawing.Point(58, 120)
        Me.Btn8.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.Btn8.Name = "Btn8"
        Me.Btn8.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.Btn8.Size = New System.Drawing.Size(40, 40)
        Me.Btn8.TabIndex = 7
        Me.Btn8.TabStop = False
        Me.Btn8.Text = "8"
        '
        'Btn9
        '
        Me.Btn9.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn9.Appearance.Options.UseFont = True
        Me.Btn9.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Btn9.ImageOptions.Image = My.Resources.Resources.icons8_9_48
        Me.Btn9.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.Btn9.Location = New System.Drawing.Point(107, 120)
        Me.Btn9.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.Btn9.Name = "Btn9"
        Me.Btn9.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.Btn9.Size = New System.Drawing.Size(40, 40)
        Me.Btn9.TabIndex = 8
        Me.Btn9.TabStop = False
        Me.Btn9.Text = "9"
        '
        'TreeID_Card
        '
        Me.TreeID_Card.EditValue = ""
        Me.TreeID_Card.EnterMoveNextControl = True
        Me.TreeID_Card.Location = New System.Drawing.Point(238, 218)
        Me.TreeID_Card.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_Card.Name = "TreeID_Card"
        Me.TreeID_Card.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.TreeID_Card.Properties.Appearance.Options.UseFont = True
        Me.TreeID_Card.Properties.ReadOnly = True
        Me.TreeID_Card.Size = New System.Drawing.Size(12, 26)
        Me.TreeID_Card.TabIndex = 12
        Me.TreeID_Card.TabStop = False
        Me.TreeID_Card.ToolTip = "رقم العملية"
        Me.TreeID_Card.Visible = False
        '
        'TreeName_Card
        '
        Me.TreeName_Card.EditValue = ""
        Me.TreeName_Card.Location = New System.Drawing.Point(14, 218)
        Me.TreeName_Card.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_Card.Name = "TreeName_Card"
        Me.TreeName_Card.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.TreeName_Card.Properties.Appearance.Options.UseFont = True
        Me.TreeName_Card.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_Card.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_Card.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_Card.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.TreeName_Card.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TreeName_Card.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_Card.Size = New System.Drawing.Size(236, 26)
        Me.TreeName_Card.TabIndex = 13
        Me.TreeName_Card.TabStop = False
        Me.TreeName_Card.Tag = "*"
        Me.TreeName_Card.ToolTip = "الحساب المالي للبطاقة المصرفية"
        '
        'TreeID_Cash
        '
        Me.TreeID_Cash.EditValue = ""
        Me.TreeID_Cash.Location = New System.Drawing.Point(238, 250)
        Me.TreeID_Cash.Name = "TreeID_Cash"
        Me.TreeID_Cash.Properties.ReadOnly = True
        Me.TreeID_Cash.Size = New System.Drawing.Size(12, 26)
        Me.TreeID_Cash.TabIndex = 15
        Me.TreeID_Cash.TabStop = False
        Me.TreeID_Cash.Visible = False
        '
        'TreeName_Cash
        '
        Me.TreeName_Cash.EditValue = ""
        Me.TreeName_Cash.Location = New System.Drawing.Point(14, 250)
        Me.TreeName_Cash.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_Cash.Name = "TreeName_Cash"
        Me.TreeName_Cash.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.TreeName_Cash.Properties.Appearance.Options.UseFont = True
        Me.TreeName_Cash.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_Cash.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_Cash.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_Cash.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeName_Cash.Properties.NullValuePrompt = "الخزينة"
        Me.TreeName_Cash.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TreeName_Cash.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_Cash.Size = New System.Drawing.Size(236, 26)
        Me.TreeName_Cash.TabIndex = 16
        Me.TreeName_Cash.TabStop = False
        Me.TreeName_Cash.ToolTip = "الخزينة التي يدخلها المدفوع النقدي"
        '
        'GroupControl2
        '
        Me.GroupControl2.Controls.Add(Me.TreeID_Cash)
        Me.GroupControl2.Controls.Add(Me.TreeName_Cash)
        Me.GroupControl2.Controls.Add(Me.TreeID_Card)
        Me.GroupControl2.Controls.Add(Me.BtnPay)
        Me.GroupControl2.Controls.Add(Me.TreeName_Card)
        Me.GroupControl2.Controls.Add(Me.LabelControl6)
        Me.GroupControl2.Controls.Add(Me.CurrFatoraTotal)
        Me.GroupControl2.Controls.Add(Me.LabelControl3)
        Me.GroupControl2.Controls.Add(Me.CurrAlkhasmNisba)
        Me.GroupControl2.Controls.Add(Me.LabelControl1)
        Me.GroupControl2.Controls.Add(Me.CurrFatoraAlkhasm)
        Me.GroupControl2.Controls.Add(Me.CurrFatoraAlbaqy)
        Me.GroupControl2.Controls.Add(Me.LabelControl2)
        Me.GroupControl2.Controls.Add(Me.LabelControl5)
        Me.GroupControl2.Controls.Add(Me.CurrFatoraAlsafy)
        Me.GroupControl2.Controls.Add(Me.CurrFatoraAlmadfoCard)
        Me.GroupControl2.Controls.Add(Me.LabelControl7)
        Me.GroupControl2.Controls.Add(Me.CurrFatoraAlmadfo)
        Me.GroupControl2.Controls.Add(Me.LabelControl4)
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupControl2.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(256, 289)
        Me.GroupControl2.TabIndex = 1
        Me.GroupControl2.Text = "بيانات السداد"
        '
        'BtnPay
        '
        Me.BtnPay.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnPay.Appearance.Options.UseFont = True
        Me.BtnPay.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BtnPay.ImageOptions.Image = CType(resources.GetObject("BtnPay.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnPay.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPay.Location = New System.Drawing.Point(14, 185)
        Me.BtnPay.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnPay.Name = "BtnPay"
        Me.BtnPay.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.BtnPay.Size = New System.Drawing.Size(25, 25)
        Me.BtnPay.TabIndex = 14
        Me.BtnPay.TabStop = False
        Me.BtnPay.ToolTip = "سداد كامل القيمة"
        '
        'LabelControl6
        '
        Me.LabelControl6.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.LabelControl6.Appearance.Options.UseFont = True
        Me.LabelControl6.Location = New System.Drawing.Point(17, 58)
        Me.LabelControl6.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(12, 20)
        Me.LabelControl6.TabIndex = 5
        Me.LabelControl6.Text = "%"
        '
        'CurrFatoraAlmadfoCard
        '
        Me.CurrFatoraAlmadfoCard.EditValue = ""
        Me.CurrFatoraAlmadfoCard.EnterMoveNextControl = True
        Me.CurrFatoraAlmadfoCard.Location = New System.Drawing.Point(14, 150)
        Me.CurrFatoraAlmadfoCard.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CurrFatoraAlmadfoCard.Name = "CurrFatoraAlmadfoCard"
        Me.CurrFatoraAlmadfoCard.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CurrFatoraAlmadfoCard.Properties.Appearance.ForeColor = System.Drawing.Color.SteelBlue
        Me.CurrFatoraAlmadfoCard.Properties.Appearance.Options.UseFont = True
        Me.CurrFatoraAlmadfoCard.Properties.Appearance.Options.UseForeColor = True
        Me.CurrFatoraAlmadfoCard.Properties.Appearance.Options.UseTextOptions = True
        Me.CurrFatoraAlmadfoCard.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CurrFatoraAlmadfoCard.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CurrFatoraAlmadfoCard.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CurrFatoraAlmadfoCard.Size = New System.Drawing.Size(123, 26)
        Me.CurrFatoraAlmadfoCard.TabIndex = 11
        Me.CurrFatoraAlmadfoCard.Tag = "*"
        Me.CurrFatoraAlmadfoCard.ToolTip = "النقر مرتين لإدخال قيمة مدفوع البطاقة"
        '
        'LabelControl7
        '
        Me.LabelControl7.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.LabelControl7.Appearance.Options.UseFont = True
        Me.LabelControl7.Location = New System.Drawing.Point(142, 154)
        Me.LabelControl7.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(107, 19)
        Me.LabelControl7.TabIndex = 10
        Me.LabelControl7.Text = "المدفوع - مصرف :"
        Me.LabelControl7.ToolTip = "النقر مرتين لإدخال قيمة مدفوع المصرف"
        '
        'FrmSadad
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(418, 289)
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.GroupControl2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FrmSadad"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "السداد"
        CType(Me.CurrFatoraTotal.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrFatoraAlkhasm.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrFatoraAlsafy.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrFatoraAlmadfo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrFatoraAlbaqy.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrAlkhasmNisba.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.TreeID_Card.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_Card.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeID_Cash.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_Cash.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.CurrFatoraAlmadfoCard.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents CurrFatoraTotal As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CurrFatoraAlkhasm As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CurrFatoraAlsafy As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CurrFatoraAlmadfo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CurrFatoraAlbaqy As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnOk As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CurrAlkhasmNisba As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents BtnComma As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn0 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn2 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn3 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn4 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn5 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn6 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn7 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn8 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Btn9 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnPay As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CurrFatoraAlmadfoCard As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeID_Card As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_Card As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TreeID_Cash As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName_Cash As DevExpress.XtraEditors.ComboBoxEdit
End Class
