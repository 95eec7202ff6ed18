<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmWelvezoNaqlList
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmWelvezoNaqlList))
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl3 = New DevExpress.XtraEditors.GroupControl()
        Me.WelvezoNaqlListAlwasf = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.WelvezoNaqlListNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl55 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.BtnClearWelvezoList = New DevExpress.XtraEditors.SimpleButton()
        Me.IDNumber = New DevExpress.XtraEditors.TextEdit()
        Me.BtnRemoveWelvezoNaqlCity = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAddWelvezoNaqlCity = New DevExpress.XtraEditors.SimpleButton()
        Me.WelvezoNaqlCityID = New DevExpress.XtraEditors.TextEdit()
        Me.TextEdit2 = New DevExpress.XtraEditors.TextEdit()
        Me.TxtWasnName = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl16 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl()
        Me.WelvezoNaqlQema = New DevExpress.XtraEditors.TextEdit()
        Me.WelvezoHajezKmia = New DevExpress.XtraEditors.TextEdit()
        Me.WelvezoNaqlCityName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.WelvezoNaqlListID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.WelvezoHajezType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.WelvezoNaqlListName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl4 = New DevExpress.XtraEditors.GroupControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colIDNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWelvezoNaqlListID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWelvezoNaqlListNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWelvezoNaqlListName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWelvezoNaqlCityName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWelvezoNaqlQema = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWelvezoHajezKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWelvezoNaqlListTreeID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWelvezoNaqlListTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.GroupInVisibleField = New DevExpress.XtraEditors.GroupControl()
        Me.Del = New DevExpress.XtraEditors.LabelControl()
        Me.SaveUser = New DevExpress.XtraEditors.LabelControl()
        Me.SaveTime = New DevExpress.XtraEditors.LabelControl()
        Me.SaveDate = New DevExpress.XtraEditors.LabelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl3.SuspendLayout()
        CType(Me.WelvezoNaqlListAlwasf.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WelvezoNaqlListNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.IDNumber.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WelvezoNaqlCityID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextEdit2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtWasnName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WelvezoNaqlQema.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WelvezoHajezKmia.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WelvezoNaqlCityName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WelvezoNaqlListID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WelvezoHajezType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WelvezoNaqlListName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl4.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupInVisibleField.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.GroupControl3)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl1.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(760, 195)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "بيانات قائمة النقل"
        '
        'GroupControl3
        '
        Me.GroupControl3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupControl3.Controls.Add(Me.WelvezoNaqlListAlwasf)
        Me.GroupControl3.Controls.Add(Me.LabelControl4)
        Me.GroupControl3.Controls.Add(Me.WelvezoNaqlListNo)
        Me.GroupControl3.Controls.Add(Me.LabelControl55)
        Me.GroupControl3.Controls.Add(Me.GroupControl2)
        Me.GroupControl3.Controls.Add(Me.WelvezoNaqlListID)
        Me.GroupControl3.Controls.Add(Me.LabelControl2)
        Me.GroupControl3.Controls.Add(Me.LabelControl5)
        Me.GroupControl3.Controls.Add(Me.LabelControl1)
        Me.GroupControl3.Controls.Add(Me.WelvezoHajezType)
        Me.GroupControl3.Controls.Add(Me.WelvezoNaqlListName)
        Me.GroupControl3.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupControl3.Location = New System.Drawing.Point(0, 22)
        Me.GroupControl3.Name = "GroupControl3"
        Me.GroupControl3.Size = New System.Drawing.Size(758, 171)
        Me.GroupControl3.TabIndex = 5
        Me.GroupControl3.Text = "بيانات الإيـصـال"
        '
        'WelvezoNaqlListAlwasf
        '
        Me.WelvezoNaqlListAlwasf.EditValue = ""
        Me.WelvezoNaqlListAlwasf.EnterMoveNextControl = True
        Me.WelvezoNaqlListAlwasf.Location = New System.Drawing.Point(5, 66)
        Me.WelvezoNaqlListAlwasf.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.WelvezoNaqlListAlwasf.Name = "WelvezoNaqlListAlwasf"
        Me.WelvezoNaqlListAlwasf.Properties.Appearance.Options.UseTextOptions = True
        Me.WelvezoNaqlListAlwasf.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WelvezoNaqlListAlwasf.Size = New System.Drawing.Size(660, 40)
        Me.WelvezoNaqlListAlwasf.TabIndex = 9
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(671, 74)
        Me.LabelControl4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(41, 13)
        Me.LabelControl4.TabIndex = 8
        Me.LabelControl4.Text = "الوصف :"
        '
        'WelvezoNaqlListNo
        '
        Me.WelvezoNaqlListNo.EnterMoveNextControl = True
        Me.WelvezoNaqlListNo.Location = New System.Drawing.Point(239, 9)
        Me.WelvezoNaqlListNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.WelvezoNaqlListNo.Name = "WelvezoNaqlListNo"
        Me.WelvezoNaqlListNo.Properties.Appearance.Options.UseTextOptions = True
        Me.WelvezoNaqlListNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WelvezoNaqlListNo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WelvezoNaqlListNo.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.WelvezoNaqlListNo.Size = New System.Drawing.Size(227, 22)
        Me.WelvezoNaqlListNo.TabIndex = 3
        Me.WelvezoNaqlListNo.TabStop = False
        Me.WelvezoNaqlListNo.Tag = "ItemAdadInForma"
        '
        'LabelControl55
        '
        Me.LabelControl55.Location = New System.Drawing.Point(470, 14)
        Me.LabelControl55.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl55.Name = "LabelControl55"
        Me.LabelControl55.Size = New System.Drawing.Size(78, 13)
        Me.LabelControl55.TabIndex = 2
        Me.LabelControl55.Text = "الرقم التسلسلي :"
        '
        'GroupControl2
        '
        Me.GroupControl2.Controls.Add(Me.BtnClearWelvezoList)
        Me.GroupControl2.Controls.Add(Me.IDNumber)
        Me.GroupControl2.Controls.Add(Me.BtnRemoveWelvezoNaqlCity)
        Me.GroupControl2.Controls.Add(Me.BtnAddWelvezoNaqlCity)
        Me.GroupControl2.Controls.Add(Me.WelvezoNaqlCityID)
        Me.GroupControl2.Controls.Add(Me.TextEdit2)
        Me.GroupControl2.Controls.Add(Me.TxtWasnName)
        Me.GroupControl2.Controls.Add(Me.LabelControl16)
        Me.GroupControl2.Controls.Add(Me.LabelControl14)
        Me.GroupControl2.Controls.Add(Me.WelvezoNaqlQema)
        Me.GroupControl2.Controls.Add(Me.WelvezoHajezKmia)
        Me.GroupControl2.Controls.Add(Me.WelvezoNaqlCityName)
        Me.GroupControl2.Controls.Add(Me.LabelControl3)
        Me.GroupControl2.Location = New System.Drawing.Point(0, 111)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(754, 59)
        Me.GroupControl2.TabIndex = 10
        Me.GroupControl2.Text = "إعدادات القائمة"
        '
        'BtnClearWelvezoList
        '
        Me.BtnClearWelvezoList.ImageOptions.Image = CType(resources.GetObject("BtnClearWelvezoList.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnClearWelvezoList.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnClearWelvezoList.Location = New System.Drawing.Point(2, 27)
        Me.BtnClearWelvezoList.Name = "BtnClearWelvezoList"
        Me.BtnClearWelvezoList.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClearWelvezoList.Size = New System.Drawing.Size(24, 24)
        Me.BtnClearWelvezoList.TabIndex = 12
        Me.BtnClearWelvezoList.TabStop = False
        Me.BtnClearWelvezoList.ToolTip = "جديد"
        '
        'IDNumber
        '
        Me.IDNumber.EnterMoveNextControl = True
        Me.IDNumber.Location = New System.Drawing.Point(241, 28)
        Me.IDNumber.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.IDNumber.Name = "IDNumber"
        Me.IDNumber.Properties.ReadOnly = True
        Me.IDNumber.Size = New System.Drawing.Size(12, 22)
        Me.IDNumber.TabIndex = 7
        Me.IDNumber.TabStop = False
        Me.IDNumber.ToolTip = "IDNumber"
        Me.IDNumber.Visible = False
        '
        'BtnRemoveWelvezoNaqlCity
        '
        Me.BtnRemoveWelvezoNaqlCity.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnRemoveWelvezoNaqlCity.Appearance.Options.UseFont = True
        Me.BtnRemoveWelvezoNaqlCity.ImageOptions.Image = CType(resources.GetObject("BtnRemoveWelvezoNaqlCity.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnRemoveWelvezoNaqlCity.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnRemoveWelvezoNaqlCity.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnRemoveWelvezoNaqlCity.Location = New System.Drawing.Point(27, 28)
        Me.BtnRemoveWelvezoNaqlCity.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnRemoveWelvezoNaqlCity.Name = "BtnRemoveWelvezoNaqlCity"
        Me.BtnRemoveWelvezoNaqlCity.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRemoveWelvezoNaqlCity.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnRemoveWelvezoNaqlCity.Size = New System.Drawing.Size(22, 22)
        Me.BtnRemoveWelvezoNaqlCity.TabIndex = 11
        Me.BtnRemoveWelvezoNaqlCity.TabStop = False
        Me.BtnRemoveWelvezoNaqlCity.ToolTip = "مسح بيانات المدينة"
        '
        'BtnAddWelvezoNaqlCity
        '
        Me.BtnAddWelvezoNaqlCity.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAddWelvezoNaqlCity.Appearance.Options.UseFont = True
        Me.BtnAddWelvezoNaqlCity.ImageOptions.Image = CType(resources.GetObject("BtnAddWelvezoNaqlCity.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnAddWelvezoNaqlCity.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnAddWelvezoNaqlCity.Location = New System.Drawing.Point(52, 28)
        Me.BtnAddWelvezoNaqlCity.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnAddWelvezoNaqlCity.Name = "BtnAddWelvezoNaqlCity"
        Me.BtnAddWelvezoNaqlCity.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAddWelvezoNaqlCity.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnAddWelvezoNaqlCity.Size = New System.Drawing.Size(22, 22)
        Me.BtnAddWelvezoNaqlCity.TabIndex = 10
        Me.BtnAddWelvezoNaqlCity.ToolTip = "إختيار المدينة"
        '
        'WelvezoNaqlCityID
        '
        Me.WelvezoNaqlCityID.EnterMoveNextControl = True
        Me.WelvezoNaqlCityID.Location = New System.Drawing.Point(653, 28)
        Me.WelvezoNaqlCityID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.WelvezoNaqlCityID.Name = "WelvezoNaqlCityID"
        Me.WelvezoNaqlCityID.Properties.ReadOnly = True
        Me.WelvezoNaqlCityID.Size = New System.Drawing.Size(12, 22)
        Me.WelvezoNaqlCityID.TabIndex = 1
        Me.WelvezoNaqlCityID.TabStop = False
        Me.WelvezoNaqlCityID.Tag = "CLEAR"
        Me.WelvezoNaqlCityID.ToolTip = "رقم العملية"
        Me.WelvezoNaqlCityID.Visible = False
        '
        'TextEdit2
        '
        Me.TextEdit2.EditValue = "دينار ليبي"
        Me.TextEdit2.EnterMoveNextControl = True
        Me.TextEdit2.Location = New System.Drawing.Point(81, 28)
        Me.TextEdit2.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TextEdit2.Name = "TextEdit2"
        Me.TextEdit2.Properties.Appearance.Options.UseTextOptions = True
        Me.TextEdit2.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TextEdit2.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TextEdit2.Properties.ReadOnly = True
        Me.TextEdit2.Size = New System.Drawing.Size(66, 22)
        Me.TextEdit2.TabIndex = 9
        Me.TextEdit2.TabStop = False
        Me.TextEdit2.Tag = "CLEAR"
        '
        'TxtWasnName
        '
        Me.TxtWasnName.EditValue = "قنطار"
        Me.TxtWasnName.EnterMoveNextControl = True
        Me.TxtWasnName.Location = New System.Drawing.Point(324, 28)
        Me.TxtWasnName.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TxtWasnName.Name = "TxtWasnName"
        Me.TxtWasnName.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtWasnName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtWasnName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtWasnName.Properties.ReadOnly = True
        Me.TxtWasnName.Size = New System.Drawing.Size(77, 22)
        Me.TxtWasnName.TabIndex = 5
        Me.TxtWasnName.TabStop = False
        '
        'LabelControl16
        '
        Me.LabelControl16.Location = New System.Drawing.Point(260, 33)
        Me.LabelControl16.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl16.Name = "LabelControl16"
        Me.LabelControl16.Size = New System.Drawing.Size(55, 13)
        Me.LabelControl16.TabIndex = 6
        Me.LabelControl16.Text = "قيمة النقل :"
        '
        'LabelControl14
        '
        Me.LabelControl14.Location = New System.Drawing.Point(491, 33)
        Me.LabelControl14.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl14.Name = "LabelControl14"
        Me.LabelControl14.Size = New System.Drawing.Size(55, 13)
        Me.LabelControl14.TabIndex = 3
        Me.LabelControl14.Text = "الكــمــيــــــة :"
        '
        'WelvezoNaqlQema
        '
        Me.WelvezoNaqlQema.EnterMoveNextControl = True
        Me.WelvezoNaqlQema.Location = New System.Drawing.Point(147, 28)
        Me.WelvezoNaqlQema.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.WelvezoNaqlQema.Name = "WelvezoNaqlQema"
        Me.WelvezoNaqlQema.Properties.Appearance.Options.UseTextOptions = True
        Me.WelvezoNaqlQema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WelvezoNaqlQema.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WelvezoNaqlQema.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.WelvezoNaqlQema.Size = New System.Drawing.Size(107, 22)
        Me.WelvezoNaqlQema.TabIndex = 8
        Me.WelvezoNaqlQema.Tag = "*"
        '
        'WelvezoHajezKmia
        '
        Me.WelvezoHajezKmia.EnterMoveNextControl = True
        Me.WelvezoHajezKmia.Location = New System.Drawing.Point(401, 28)
        Me.WelvezoHajezKmia.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.WelvezoHajezKmia.Name = "WelvezoHajezKmia"
        Me.WelvezoHajezKmia.Properties.Appearance.Options.UseTextOptions = True
        Me.WelvezoHajezKmia.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WelvezoHajezKmia.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WelvezoHajezKmia.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.WelvezoHajezKmia.Size = New System.Drawing.Size(84, 22)
        Me.WelvezoHajezKmia.TabIndex = 4
        Me.WelvezoHajezKmia.Tag = "*"
        '
        'WelvezoNaqlCityName
        '
        Me.WelvezoNaqlCityName.EnterMoveNextControl = True
        Me.WelvezoNaqlCityName.Location = New System.Drawing.Point(552, 28)
        Me.WelvezoNaqlCityName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.WelvezoNaqlCityName.Name = "WelvezoNaqlCityName"
        Me.WelvezoNaqlCityName.Properties.Appearance.Options.UseTextOptions = True
        Me.WelvezoNaqlCityName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WelvezoNaqlCityName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WelvezoNaqlCityName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)})
        Me.WelvezoNaqlCityName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.WelvezoNaqlCityName.Size = New System.Drawing.Size(113, 22)
        Me.WelvezoNaqlCityName.TabIndex = 2
        Me.WelvezoNaqlCityName.Tag = "*"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(669, 33)
        Me.LabelControl3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(79, 13)
        Me.LabelControl3.TabIndex = 0
        Me.LabelControl3.Text = "الجـهـة/ المدينــة :"
        '
        'WelvezoNaqlListID
        '
        Me.WelvezoNaqlListID.EnterMoveNextControl = True
        Me.WelvezoNaqlListID.Location = New System.Drawing.Point(560, 9)
        Me.WelvezoNaqlListID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.WelvezoNaqlListID.Name = "WelvezoNaqlListID"
        Me.WelvezoNaqlListID.Properties.ReadOnly = True
        Me.WelvezoNaqlListID.Size = New System.Drawing.Size(105, 22)
        Me.WelvezoNaqlListID.TabIndex = 1
        Me.WelvezoNaqlListID.TabStop = False
        Me.WelvezoNaqlListID.ToolTip = "رقم العملية"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(670, 43)
        Me.LabelControl2.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(79, 13)
        Me.LabelControl2.TabIndex = 4
        Me.LabelControl2.Text = "اسم قائمة النقل :"
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(180, 43)
        Me.LabelControl5.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(50, 13)
        Me.LabelControl5.TabIndex = 6
        Me.LabelControl5.Text = "نوع الحجز :"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(670, 14)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(77, 13)
        Me.LabelControl1.TabIndex = 0
        Me.LabelControl1.Text = "رقم قائمة النقل :"
        '
        'WelvezoHajezType
        '
        Me.WelvezoHajezType.EnterMoveNextControl = True
        Me.WelvezoHajezType.Location = New System.Drawing.Point(5, 38)
        Me.WelvezoHajezType.Name = "WelvezoHajezType"
        Me.WelvezoHajezType.Properties.Appearance.Options.UseTextOptions = True
        Me.WelvezoHajezType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WelvezoHajezType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WelvezoHajezType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.WelvezoHajezType.Properties.Items.AddRange(New Object() {"مكيس", "سائب"})
        Me.WelvezoHajezType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.WelvezoHajezType.Size = New System.Drawing.Size(169, 22)
        Me.WelvezoHajezType.TabIndex = 7
        Me.WelvezoHajezType.Tag = "index"
        '
        'WelvezoNaqlListName
        '
        Me.WelvezoNaqlListName.EnterMoveNextControl = True
        Me.WelvezoNaqlListName.Location = New System.Drawing.Point(239, 38)
        Me.WelvezoNaqlListName.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.WelvezoNaqlListName.Name = "WelvezoNaqlListName"
        Me.WelvezoNaqlListName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.WelvezoNaqlListName.Size = New System.Drawing.Size(426, 22)
        Me.WelvezoNaqlListName.TabIndex = 5
        Me.WelvezoNaqlListName.Tag = "*"
        '
        'GroupControl4
        '
        Me.GroupControl4.Controls.Add(Me.GridControl1)
        Me.GroupControl4.Controls.Add(Me.PanelControl1)
        Me.GroupControl4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl4.Location = New System.Drawing.Point(0, 195)
        Me.GroupControl4.Name = "GroupControl4"
        Me.GroupControl4.Size = New System.Drawing.Size(760, 349)
        Me.GroupControl4.TabIndex = 0
        Me.GroupControl4.Text = "أسماء المدن"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(2, 22)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(756, 280)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colIDNumber, Me.colWelvezoNaqlListID, Me.colWelvezoNaqlListNo, Me.colWelvezoNaqlListName, Me.colWelvezoNaqlCityName, Me.colWelvezoNaqlQema, Me.colWelvezoHajezKmia, Me.colWelvezoNaqlListTreeID, Me.colWelvezoNaqlListTreeName})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(67, 239, 264, 334)
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsFind.AlwaysVisible = True
        Me.GridView1.OptionsPrint.PrintDetails = True
        Me.GridView1.OptionsPrint.PrintFilterInfo = True
        Me.GridView1.OptionsPrint.PrintPreview = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        '
        'colIDNumber
        '
        Me.colIDNumber.Caption = "IDNumber"
        Me.colIDNumber.FieldName = "IDNumber"
        Me.colIDNumber.Name = "colIDNumber"
        Me.colIDNumber.OptionsColumn.AllowShowHide = False
        Me.colIDNumber.OptionsColumn.ShowInCustomizationForm = False
        '
        'colWelvezoNaqlListID
        '
        Me.colWelvezoNaqlListID.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoNaqlListID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoNaqlListID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoNaqlListID.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoNaqlListID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoNaqlListID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoNaqlListID.Caption = "رقم قائمة النقل"
        Me.colWelvezoNaqlListID.FieldName = "WelvezoNaqlListID"
        Me.colWelvezoNaqlListID.Name = "colWelvezoNaqlListID"
        Me.colWelvezoNaqlListID.OptionsColumn.AllowFocus = False
        Me.colWelvezoNaqlListID.OptionsColumn.ReadOnly = True
        Me.colWelvezoNaqlListID.Visible = True
        Me.colWelvezoNaqlListID.VisibleIndex = 0
        Me.colWelvezoNaqlListID.Width = 91
        '
        'colWelvezoNaqlListNo
        '
        Me.colWelvezoNaqlListNo.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoNaqlListNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoNaqlListNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoNaqlListNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoNaqlListNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoNaqlListNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoNaqlListNo.Caption = "رمز قائمة النقل"
        Me.colWelvezoNaqlListNo.FieldName = "WelvezoNaqlListNo"
        Me.colWelvezoNaqlListNo.Name = "colWelvezoNaqlListNo"
        Me.colWelvezoNaqlListNo.OptionsColumn.AllowFocus = False
        Me.colWelvezoNaqlListNo.OptionsColumn.ReadOnly = True
        '
        'colWelvezoNaqlListName
        '
        Me.colWelvezoNaqlListName.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoNaqlListName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoNaqlListName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoNaqlListName.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoNaqlListName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoNaqlListName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoNaqlListName.Caption = "اسم قائمة النقل"
        Me.colWelvezoNaqlListName.FieldName = "WelvezoNaqlListName"
        Me.colWelvezoNaqlListName.Name = "colWelvezoNaqlListName"
        Me.colWelvezoNaqlListName.OptionsColumn.AllowFocus = False
        Me.colWelvezoNaqlListName.OptionsColumn.ReadOnly = True
        Me.colWelvezoNaqlListName.Visible = True
        Me.colWelvezoNaqlListName.VisibleIndex = 1
        Me.colWelvezoNaqlListName.Width = 202
        '
        'colWelvezoNaqlCityName
        '
        Me.colWelvezoNaqlCityName.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoNaqlCityName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoNaqlCityName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoNaqlCityName.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoNaqlCityName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoNaqlCityName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoNaqlCityName.Caption = "الجـهـة/ المدينــة"
        Me.colWelvezoNaqlCityName.FieldName = "WelvezoNaqlCityName"
        Me.colWelvezoNaqlCityName.Name = "colWelvezoNaqlCityName"
        Me.colWelvezoNaqlCityName.OptionsColumn.AllowFocus = False
        Me.colWelvezoNaqlCityName.OptionsColumn.ReadOnly = True
        Me.colWelvezoNaqlCityName.Visible = True
        Me.colWelvezoNaqlCityName.VisibleIndex = 2
        Me.colWelvezoNaqlCityName.Width = 94
        '
        'colWelvezoNaqlQema
        '
        Me.colWelvezoNaqlQema.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoNaqlQema.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoNaqlQema.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoNaqlQema.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoNaqlQema.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoNaqlQema.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoNaqlQema.Caption = "قيمة النقل"
        Me.colWelvezoNaqlQema.FieldName = "WelvezoNaqlQema"
        Me.colWelvezoNaqlQema.Name = "colWelvezoNaqlQema"
        Me.colWelvezoNaqlQema.OptionsColumn.AllowFocus = False
        Me.colWelvezoNaqlQema.OptionsColumn.ReadOnly = True
        Me.colWelvezoNaqlQema.Visible = True
        Me.colWelvezoNaqlQema.VisibleIndex = 4
        Me.colWelvezoNaqlQema.Width = 94
        '
        'colWelvezoHajezKmia
        '
        Me.colWelvezoHajezKmia.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoHajezKmia.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoHajezKmia.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoHajezKmia.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoHajezKmia.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoHajezKmia.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoHajezKmia.Caption = "الكمية"
        Me.colWelvezoHajezKmia.FieldName = "WelvezoHajezKmia"
        Me.colWelvezoHajezKmia.Name = "colWelvezoHajezKmia"
        Me.colWelvezoHajezKmia.OptionsColumn.AllowFocus = False
        Me.colWelvezoHajezKmia.OptionsColumn.ReadOnly = True
        Me.colWelvezoHajezKmia.Visible = True
        Me.colWelvezoHajezKmia.VisibleIndex = 3
        Me.colWelvezoHajezKmia.Width = 107
        '
        'colWelvezoNaqlListTreeID
        '
        Me.colWelvezoNaqlListTreeID.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoNaqlListTreeID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoNaqlListTreeID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoNaqlListTreeID.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoNaqlListTreeID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoNaqlListTreeID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoNaqlListTreeID.Caption = "WelvezoNaqlCityID"
        Me.colWelvezoNaqlListTreeID.FieldName = "WelvezoNaqlCityID"
        Me.colWelvezoNaqlListTreeID.Name = "colWelvezoNaqlListTreeID"
        Me.colWelvezoNaqlListTreeID.OptionsColumn.AllowFocus = False
        Me.colWelvezoNaqlListTreeID.OptionsColumn.ReadOnly = True
        Me.colWelvezoNaqlListTreeID.OptionsColumn.ShowInCustomizationForm = False
        '
        'colWelvezoNaqlListTreeName
        '
        Me.colWelvezoNaqlListTreeName.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoNaqlListTreeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoNaqlListTreeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoNaqlListTreeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoNaqlListTreeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoNaqlListTreeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoNaqlListTreeName.Caption = "اسم الحساب"
        Me.colWelvezoNaqlListTreeName.FieldName = "WelvezoNaqlCityName"
        Me.colWelvezoNaqlListTreeName.Name = "colWelvezoNaqlListTreeName"
        Me.colWelvezoNaqlListTreeName.OptionsColumn.AllowFocus = False
        Me.colWelvezoNaqlListTreeName.OptionsColumn.ReadOnly = True
        Me.colWelvezoNaqlListTreeName.Width = 135
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.GroupInVisibleField)
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnDelete)
        Me.PanelControl1.Controls.Add(Me.BtnSave)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(2, 302)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(756, 45)
        Me.PanelControl1.TabIndex = 70
        '
        'GroupInVisibleField
        '
        Me.GroupInVisibleField.Controls.Add(Me.Del)
        Me.GroupInVisibleField.Controls.Add(Me.SaveUser)
        Me.GroupInVisibleField.Controls.Add(Me.SaveTime)
        Me.GroupInVisibleField.Controls.Add(Me.SaveDate)
        Me.GroupInVisibleField.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupInVisibleField.Location = New System.Drawing.Point(2, 2)
        Me.GroupInVisibleField.Name = "GroupInVisibleField"
        Me.GroupInVisibleField.ShowCaption = False
        Me.GroupInVisibleField.Size = New System.Drawing.Size(220, 41)
        Me.GroupInVisibleField.TabIndex = 5
        Me.GroupInVisibleField.Visible = False
        '
        'Del
        '
        Me.Del.Location = New System.Drawing.Point(16, 10)
        Me.Del.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.Del.Name = "Del"
        Me.Del.Size = New System.Drawing.Size(17, 13)
        Me.Del.TabIndex = 4
        Me.Del.Text = "Del"
        '
        'SaveUser
        '
        Me.SaveUser.Location = New System.Drawing.Point(36, 10)
        Me.SaveUser.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SaveUser.Name = "SaveUser"
        Me.SaveUser.Size = New System.Drawing.Size(46, 13)
        Me.SaveUser.TabIndex = 0
        Me.SaveUser.Text = "SaveUser"
        '
        'SaveTime
        '
        Me.SaveTime.Location = New System.Drawing.Point(139, 10)
        Me.SaveTime.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SaveTime.Name = "SaveTime"
        Me.SaveTime.Size = New System.Drawing.Size(46, 13)
        Me.SaveTime.TabIndex = 2
        Me.SaveTime.Text = "SaveTime"
        '
        'SaveDate
        '
        Me.SaveDate.Location = New System.Drawing.Point(87, 10)
        Me.SaveDate.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SaveDate.Name = "SaveDate"
        Me.SaveDate.Size = New System.Drawing.Size(47, 13)
        Me.SaveDate.TabIndex = 1
        Me.SaveDate.Text = "SaveDate"
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(550, 2)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(51, 41)
        Me.BtnPrint.TabIndex = 4
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طباعة (F12)"
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(601, 2)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(51, 41)
        Me.BtnNew.TabIndex = 3
        Me.BtnNew.TabStop = False
        Me.BtnNew.ToolTip = "جديد (F1)"
        '
        'BtnDelete
        '
        Me.BtnDelete.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDelete.Location = New System.Drawing.Point(652, 2)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDelete.Size = New System.Drawing.Size(51, 41)
        Me.BtnDelete.TabIndex = 2
        Me.BtnDelete.TabStop = False
        Me.BtnDelete.ToolTip = "حذف (F11)"
        '
        'BtnSave
        '
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(703, 2)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnSave.TabIndex = 0
        Me.BtnSave.ToolTip = "تخزين (F10)"
        '
        'FrmWelvezoNaqlList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(760, 544)
        Me.Controls.Add(Me.GroupControl4)
        Me.Controls.Add(Me.GroupControl1)
        Me.IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmWelvezoNaqlList"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "الحسابات"
        Me.Text = "قوائم النقل"
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl3.ResumeLayout(False)
        Me.GroupControl3.PerformLayout()
        CType(Me.WelvezoNaqlListAlwasf.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoNaqlListNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.IDNumber.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoNaqlCityID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextEdit2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtWasnName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoNaqlQema.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoHajezKmia.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoNaqlCityName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoNaqlListID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoHajezType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoNaqlListName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl4.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupInVisibleField.ResumeLayout(False)
        Me.GroupInVisibleField.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents WelvezoNaqlListID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupControl3 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupControl4 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents WelvezoNaqlListName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents GroupInVisibleField As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Del As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveUser As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveTime As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents WelvezoNaqlListNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl55 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WelvezoNaqlCityID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TextEdit2 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtWasnName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl16 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl14 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WelvezoNaqlQema As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WelvezoHajezKmia As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WelvezoHajezType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents WelvezoNaqlCityName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WelvezoNaqlListAlwasf As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colWelvezoNaqlListID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWelvezoNaqlListNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWelvezoNaqlListName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWelvezoNaqlCityName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWelvezoNaqlQema As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWelvezoHajezKmia As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWelvezoNaqlListTreeID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWelvezoNaqlListTreeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BtnRemoveWelvezoNaqlCity As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAddWelvezoNaqlCity As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents IDNumber As DevExpress.XtraEditors.TextEdit
    Friend WithEvents colIDNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BtnClearWelvezoList As DevExpress.XtraEditors.SimpleButton
End Class
