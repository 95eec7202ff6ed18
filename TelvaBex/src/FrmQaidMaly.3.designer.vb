Partial Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart3()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmQaidMaly))
        '
        'BtnKashfHesab
        '
        Me.BtnKashfHesab.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnKashfHesab.Appearance.Options.UseFont = True
        Me.BtnKashfHesab.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnKashfHesab.ImageOptions.SvgImage = CType(resources.GetObject("BtnKashfHesab.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnKashfHesab.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnKashfHesab.Location = New System.Drawing.Point(6, 63)
        Me.BtnKashfHesab.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnKashfHesab.Name = "BtnKashfHesab"
        Me.BtnKashfHesab.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnKashfHesab.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnKashfHesab.Size = New System.Drawing.Size(24, 24)
        Me.BtnKashfHesab.TabIndex = 17
        Me.BtnKashfHesab.TabStop = False
        Me.BtnKashfHesab.ToolTip = "كشـف حسـاب"
        '
        'BtnAddTreeHesab
        '
        Me.BtnAddTreeHesab.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAddTreeHesab.Appearance.Options.UseFont = True
        Me.BtnAddTreeHesab.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnAddTreeHesab.ImageOptions.SvgImage = CType(resources.GetObject("BtnAddTreeHesab.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnAddTreeHesab.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnAddTreeHesab.Location = New System.Drawing.Point(35, 63)
        Me.BtnAddTreeHesab.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnAddTreeHesab.Name = "BtnAddTreeHesab"
        Me.BtnAddTreeHesab.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAddTreeHesab.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnAddTreeHesab.Size = New System.Drawing.Size(24, 24)
        Me.BtnAddTreeHesab.TabIndex = 16
        Me.BtnAddTreeHesab.TabStop = False
        Me.BtnAddTreeHesab.ToolTip = "إضـافة حسـاب في الدليل"
        '
        'TreeID
        '
        Me.TreeID.EnterMoveNextControl = True
        Me.TreeID.Location = New System.Drawing.Point(445, 63)
        Me.TreeID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID.Name = "TreeID"
        Me.TreeID.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.TreeID.Properties.Appearance.Options.UseFont = True
        Me.TreeID.Properties.ReadOnly = True
        Me.TreeID.Size = New System.Drawing.Size(12, 24)
        Me.TreeID.TabIndex = 13
        Me.TreeID.TabStop = False
        Me.TreeID.ToolTip = "رقم العملية"
        Me.TreeID.Visible = False
        '
        'LabelControl10
        '
        Me.LabelControl10.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelControl10.Appearance.Options.UseFont = True
        Me.LabelControl10.Location = New System.Drawing.Point(464, 34)
        Me.LabelControl10.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(37, 15)
        Me.LabelControl10.TabIndex = 4
        Me.LabelControl10.Text = "العملة :"
        '
        'GroupDefultCurrQema
        '
        Me.GroupDefultCurrQema.Controls.Add(Me.da)
        Me.GroupDefultCurrQema.Controls.Add(Me.LabelControl11)
        Me.GroupDefultCurrQema.Controls.Add(Me.LabelControl12)
        Me.GroupDefultCurrQema.Controls.Add(Me.ma)
        Me.GroupDefultCurrQema.Location = New System.Drawing.Point(2, 25)
        Me.GroupDefultCurrQema.Name = "GroupDefultCurrQema"
        Me.GroupDefultCurrQema.ShowCaption = False
        Me.GroupDefultCurrQema.Size = New System.Drawing.Size(302, 33)
        Me.GroupDefultCurrQema.TabIndex = 8
        Me.GroupDefultCurrQema.Text = "القيمة بالدينار"
        '
        'da
        '
        Me.da.EnterMoveNextControl = True
        Me.da.Location = New System.Drawing.Point(4, 4)
        Me.da.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.da.Name = "da"
        Me.da.Properties.Appearance.Options.UseTextOptions = True
        Me.da.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.da.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.da.Properties.AutoHeight = False
        Me.da.Properties.ReadOnly = True
        Me.da.Size = New System.Drawing.Size(110, 24)
        Me.da.TabIndex = 3
        Me.da.TabStop = False
        Me.da.Tag = "SkipDirtyEvent"
        '
        'LabelControl11
        '
        Me.LabelControl11.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelControl11.Appearance.Options.UseFont = True
        Me.LabelControl11.Location = New System.Drawing.Point(117, 9)
        Me.LabelControl11.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl11.Name = "LabelControl11"
        Me.LabelControl11.Size = New System.Drawing.Size(31, 15)
        Me.LabelControl11.TabIndex = 2
        Me.LabelControl11.Text = "دائن :"
        '
        'LabelControl12
        '
        Me.LabelControl12.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelControl12.Appearance.Options.UseFont = True
        Me.LabelControl12.Location = New System.Drawing.Point(263, 9)
        Me.LabelControl12.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Size = New System.Drawing.Size(35, 15)
        Me.LabelControl12.TabIndex = 0
        Me.LabelControl12.Text = "مدين :"
        '
        'ma
        '
        Me.ma.EnterMoveNextControl = True
        Me.ma.Location = New System.Drawing.Point(149, 4)
        Me.ma.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ma.Name = "ma"
        Me.ma.Properties.Appearance.Options.UseTextOptions = True
        Me.ma.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ma.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ma.Properties.AutoHeight = False
        Me.ma.Properties.ReadOnly = True
        Me.ma.Size = New System.Drawing.Size(110, 24)
        Me.ma.TabIndex = 1
        Me.ma.TabStop = False
        Me.ma.Tag = "SkipDirtyEvent"
        '
        'CurrSarf
        '
        Me.CurrSarf.EnterMoveNextControl = True
        Me.CurrSarf.Location = New System.Drawing.Point(325, 30)
        Me.CurrSarf.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.CurrSarf.Name = "CurrSarf"
        Me.CurrSarf.Properties.ReadOnly = True
        Me.CurrSarf.Size = New System.Drawing.Size(12, 22)
        Me.CurrSarf.TabIndex = 6
        Me.CurrSarf.TabStop = False
        Me.CurrSarf.Tag = "CLEAR"
        Me.CurrSarf.ToolTip = "رقم العملية"
        Me.CurrSarf.Visible = False
        '
        'TreeCostID
        '
        Me.TreeCostID.EnterMoveNextControl = True
        Me.TreeCostID.Location = New System.Drawing.Point(819, 63)
        Me.TreeCostID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeCostID.Name = "TreeCostID"
        Me.TreeCostID.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.TreeCostID.Properties.Appearance.Options.UseFont = True
        Me.TreeCostID.Properties.ReadOnly = True
        Me.TreeCostID.Size = New System.Drawing.Size(12, 24)
        Me.TreeCostID.TabIndex = 10
        Me.TreeCostID.TabStop = False
        Me.TreeCostID.ToolTip = "رقم العملية"
        Me.TreeCostID.Visible = False
        '
        'CurrID
        '
        Me.CurrID.EnterMoveNextControl = True
        Me.CurrID.Location = New System.Drawing.Point(444, 30)
        Me.CurrID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.CurrID.Name = "CurrID"
        Me.CurrID.Properties.ReadOnly = True
        Me.CurrID.Size = New System.Drawing.Size(12, 22)
        Me.CurrID.TabIndex = 5
        Me.CurrID.TabStop = False
        Me.CurrID.Tag = "CLEAR"
        Me.CurrID.ToolTip = "رقم العملية"
        Me.CurrID.Visible = False
        '
        'TreeCostName
        '
        Me.TreeCostName.EnterMoveNextControl = True
        Me.TreeCostName.Location = New System.Drawing.Point(515, 63)
        Me.TreeCostName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeCostName.Name = "TreeCostName"
        Me.TreeCostName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.TreeCostName.Properties.Appearance.Options.UseFont = True
        Me.TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeCostName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.TreeCostName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TreeCostName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeCostName.Size = New System.Drawing.Size(318, 24)
        Me.TreeCostName.TabIndex = 11
        Me.TreeCostName.Tag = "*"
        '
        'CurrName
        '
        Me.CurrName.EditValue = "الدينار - 1.0000"
        Me.CurrName.EnterMoveNextControl = True
        Me.CurrName.Location = New System.Drawing.Point(306, 29)
        Me.CurrName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CurrName.Name = "CurrName"
        Me.CurrName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.CurrName.Properties.Appearance.Options.UseFont = True
        Me.CurrName.Properties.Appearance.Options.UseTextOptions = True
        Me.CurrName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CurrName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CurrName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.CurrName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.CurrName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CurrName.Size = New System.Drawing.Size(151, 24)
        Me.CurrName.TabIndex = 7
        Me.CurrName.Tag = "CLEAR"
        '
        'LabelControl27
        '
        Me.LabelControl27.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelControl27.Appearance.Options.UseFont = True
        Me.LabelControl27.Location = New System.Drawing.Point(839, 68)
        Me.LabelControl27.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl27.Name = "LabelControl27"
        Me.LabelControl27.Size = New System.Drawing.Size(64, 15)
        Me.LabelControl27.TabIndex = 9
        Me.LabelControl27.Text = "مركز التكلفة :"
        '
        'Currda
        '
        Me.Currda.EditValue = ""
        Me.Currda.EnterMoveNextControl = True
        Me.Currda.Location = New System.Drawing.Point(515, 29)
        Me.Currda.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.Currda.Name = "Currda"
        Me.Currda.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Currda.Properties.Appearance.Options.UseFont = True
        Me.Currda.Properties.Appearance.Options.UseTextOptions = True
        Me.Currda.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Currda.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Currda.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Currda.Size = New System.Drawing.Size(141, 24)
        Me.Currda.TabIndex = 3
        Me.Currda.Tag = "SkipDirtyEvent"
        '
        'IDNumber
        '
        Me.IDNumber.EnterMoveNextControl = True
        Me.IDNumber.Location = New System.Drawing.Point(66, 63)
        Me.IDNumber.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.IDNumber.Name = "IDNumber"
        Me.IDNumber.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.IDNumber.Properties.Appearance.Options.UseFont = True
        Me.IDNumber.Properties.ReadOnly = True
        Me.IDNumber.Size = New System.Drawing.Size(27, 24)
        Me.IDNumber.TabIndex = 15
        Me.IDNumber.TabStop = False
        Me.IDNumber.ToolTip = "رقم العملية"
        Me.IDNumber.Visible = False
        '
        'BtnClearQaidRow
        '
        Me.BtnClearQaidRow.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnClearQaidRow.Appearance.Options.UseFont = True
        Me.BtnClearQaidRow.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnClearQaidRow.ImageOptions.SvgImage = CType(resources.GetObject("BtnClearQaidRow.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnClearQaidRow.Location = New System.Drawing.Point(6, 123)
        Me.BtnClearQaidRow.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnClearQaidRow.Name = "BtnClearQaidRow"
        Me.BtnClearQaidRow.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClearQaidRow.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnClearQaidRow.Size = New System.Drawing.Size(24, 24)
        Me.BtnClearQaidRow.TabIndex = 24
        Me.BtnClearQaidRow.TabStop = False
        Me.BtnClearQaidRow.ToolTip = "حـذف البيانات"
        '
        'LabelQaidProject
        '
        Me.LabelQaidProject.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelQaidProject.Appearance.Options.UseFont = True
        Me.LabelQaidProject.Location = New System.Drawing.Point(839, 128)
        Me.LabelQaidProject.Name = "LabelQaidProject"
        Me.LabelQaidProject.Size = New System.Drawing.Size(50, 13)
        Me.LabelQaidProject.TabIndex = 90
        Me.LabelQaidProject.Text = "المشروع :"
        Me.LabelQaidProject.Visible = False
        '
        'QaidProjectName
        '
        Me.QaidProjectName.Location = New System.Drawing.Point(515, 123)
        Me.QaidProjectName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.QaidProjectName.Name = "QaidProjectName"
        Me.QaidProjectName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.QaidProjectName.Properties.Appearance.Options.UseFont = True
        Me.QaidProjectName.Properties.Appearance.Options.UseTextOptions = True
        Me.QaidProjectName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.QaidProjectName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.QaidProjectName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.QaidProjectName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.QaidProjectName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.QaidProjectName.Size = New System.Drawing.Size(318, 24)
        Me.QaidProjectName.TabIndex = 91
        Me.QaidProjectName.TabStop = False
        Me.QaidProjectName.ToolTip = "مشروع هذا البند؛ يُكتب على سطر القيد"
        Me.QaidProjectName.Visible = False
        '
        'QaidProjectID
        '
        Me.QaidProjectID.EnterMoveNextControl = True
        Me.QaidProjectID.Location = New System.Drawing.Point(819, 123)
        Me.QaidProjectID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.QaidProjectID.Name = "QaidProjectID"
        Me.QaidProjectID.Properties.ReadOnly = True
        Me.QaidProjectID.Size = New System.Drawing.Size(12, 22)
        Me.QaidProjectID.TabIndex = 92
        Me.QaidProjectID.TabStop = False
        Me.QaidProjectID.Visible = False
        '
        'QaidProjectItemID
        '
        Me.QaidProjectItemID.EnterMoveNextControl = True
        Me.QaidProjectItemID.Location = New System.Drawing.Point(819, 123)
        Me.QaidProjectItemID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.QaidProjectItemID.Name = "QaidProjectItemID"
        Me.QaidProjectItemID.Properties.ReadOnly = True
        Me.QaidProjectItemID.Size = New System.Drawing.Size(12, 22)
        Me.QaidProjectItemID.TabIndex = 93
        Me.QaidProjectItemID.TabStop = False
        Me.QaidProjectItemID.Visible = False
        '
        'Note
        '
        Me.Note.EditValue = ""
        Me.Note.EnterMoveNextControl = True
        Me.Note.Location = New System.Drawing.Point(66, 122)
        Me.Note.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Note.Name = "Note"
        Me.Note.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.Note.Properties.Appearance.Options.UseFont = True
        Me.Note.Size = New System.Drawing.Size(767, 26)
        Me.Note.TabIndex = 23
        '
        'LabelControl9
        '
        Me.LabelControl9.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelControl9.Appearance.Options.UseFont = True
        Me.LabelControl9.Location = New System.Drawing.Point(839, 128)
        Me.LabelControl9.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(66, 15)
        Me.LabelControl9.TabIndex = 22
        Me.LabelControl9.Text = "البيان :"
        '
        'BtnAddQaidRow
        '
        Me.BtnAddQaidRow.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAddQaidRow.Appearance.Options.UseFont = True
        Me.BtnAddQaidRow.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnAddQaidRow.ImageOptions.SvgImage = CType(resources.GetObject("BtnAddQaidRow.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnAddQaidRow.Location = New System.Drawing.Point(35, 123)
        Me.BtnAddQaidRow.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnAddQaidRow.Name = "BtnAddQaidRow"
        Me.BtnAddQaidRow.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAddQaidRow.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnAddQaidRow.Size = New System.Drawing.Size(24, 24)
        Me.BtnAddQaidRow.TabIndex = 25
        '
        'LabelControl6
        '
        Me.LabelControl6.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelControl6.Appearance.Options.UseFont = True
        Me.LabelControl6.Location = New System.Drawing.Point(659, 34)
        Me.LabelControl6.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(31, 15)
        Me.LabelControl6.TabIndex = 2
        Me.LabelControl6.Text = "دائن :"
        '
        'LabelMa
        '
        Me.LabelMa.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelMa.Appearance.Options.UseFont = True
        Me.LabelMa.Location = New System.Drawing.Point(839, 34)
        Me.LabelMa.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelMa.Name = "LabelMa"
        Me.LabelMa.Size = New System.Drawing.Size(35, 15)
        Me.LabelMa.TabIndex = 0
        Me.LabelMa.Text = "مدين :"
        '
        'Currma
        '
        Me.Currma.EnterMoveNextControl = True
        Me.Currma.Location = New System.Drawing.Point(693, 29)
        Me.Currma.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.Currma.Name = "Currma"
        Me.Currma.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Currma.Properties.Appearance.Options.UseFont = True
        Me.Currma.Properties.Appearance.Options.UseTextOptions = True
        Me.Currma.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Currma.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Currma.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Currma.Size = New System.Drawing.Size(140, 24)
        Me.Currma.TabIndex = 1
        Me.Currma.Tag = "SkipDirtyEvent"
        '
        'TreeName
        '
        Me.TreeName.Location = New System.Drawing.Point(66, 63)
        Me.TreeName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName.Name = "TreeName"
        Me.TreeName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.TreeName.Properties.Appearance.Options.UseFont = True
        Me.TreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.TreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName.Size = New System.Drawing.Size(391, 24)
        Me.TreeName.TabIndex = 14
        Me.TreeName.Tag = "*"
        '
        'LabelControl5
        '
        Me.LabelControl5.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LabelControl5.Appearance.Options.UseFont = True
        Me.LabelControl5.Location = New System.Drawing.Point(464, 68)
        Me.LabelControl5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(46, 15)
        Me.LabelControl5.TabIndex = 12
        Me.LabelControl5.Text = "الحساب :"
        '
        'LabelBranch
        '
        Me.LabelBranch.Location = New System.Drawing.Point(186, 94)
        Me.LabelBranch.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelBranch.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.LabelBranch.Name = "LabelBranch"
        Me.LabelBranch.Size = New System.Drawing.Size(32, 13)
        Me.LabelBranch.TabIndex = 190
        Me.LabelBranch.Text = "الفرع :"
        Me.LabelBranch.Visible = False
        '
        'BranchName
        '
        Me.BranchName.Location = New System.Drawing.Point(12, 89)
        Me.BranchName.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BranchName.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.BranchName.Name = "BranchName"
        Me.BranchName.Properties.Appearance.Options.UseTextOptions = True
        Me.BranchName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BranchName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BranchName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.BranchName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.BranchName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BranchName.Size = New System.Drawing.Size(170, 22)
        Me.BranchName.TabIndex = 191
        Me.BranchName.TabStop = False
        Me.BranchName.ToolTip = "فرع المستند: فرع الجلسة تلقائيًا، ويُغيَّر بصلاحية «تغيير فرع المستند»"
        Me.BranchName.Visible = False
        '
        'BranchID
        '
        Me.BranchID.EnterMoveNextControl = True
        Me.BranchID.Location = New System.Drawing.Point(170, 89)
        Me.BranchID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.BranchID.Name = "BranchID"
        Me.BranchID.Properties.ReadOnly = True
        Me.BranchID.Size = New System.Drawing.Size(12, 22)
        Me.BranchID.TabIndex = 192
        Me.BranchID.TabStop = False
        Me.BranchID.Visible = False
        '
        'ReminderNote
        '
        Me.ReminderNote.EditValue = ""
        Me.ReminderNote.Location = New System.Drawing.Point(12, 89)
        Me.ReminderNote.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReminderNote.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.ReminderNote.Name = "ReminderNote"
        Me.ReminderNote.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ReminderNote.Size = New System.Drawing.Size(566, 22)
        Me.ReminderNote.TabIndex = 86
        Me.ReminderNote.TabStop = False
        Me.ReminderNote.Tag = "ملاحظة التذكير"
        '
        'SaveTime
        '
        Me.SaveTime.Location = New System.Drawing.Point(199, 27)
        Me.SaveTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SaveTime.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.SaveTime.Name = "SaveTime"
        Me.SaveTime.Properties.Appearance.Options.UseTextOptions = True
        Me.SaveTime.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SaveTime.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SaveTime.Properties.ReadOnly = True
        Me.SaveTime.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.SaveTime.Size = New System.Drawing.Size(64, 22)
        Me.SaveTime.TabIndex = 11
        Me.SaveTime.TabStop = False
        Me.SaveTime.Tag = "SkipDirtyEvent"
        '
        'BtnPrev
        '
        Me.BtnPrev.Appearance.Options.UseFont = True
        Me.BtnPrev.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.[Default]
        Me.BtnPrev.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrev.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrev.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrev.Location = New System.Drawing.Point(78, 3)
        Me.BtnPrev.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnPrev.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.BtnPrev.Name = "BtnPrev"
        Me.BtnPrev.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.BtnPrev.Size = New System.Drawing.Size(24, 17)
        Me.BtnPrev.TabIndex = 1
        Me.BtnPrev.TabStop = False
        Me.BtnPrev.ToolTip = "السابق (F5)"
        '
        'BtnNext
        '
        Me.BtnNext.Appearance.Options.UseFont = True
        Me.BtnNext.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.[Default]
        Me.BtnNext.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnNext.ImageOptions.SvgImage = CType(resources.GetObject("BtnNext.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNext.Location = New System.Drawing.Point(2, 3)
        Me.BtnNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnNext.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.BtnNext.Name = "BtnNext"
        Me.BtnNext.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.BtnNext.Size = New System.Drawing.Size(24, 17)
        Me.BtnNext.TabIndex = 3
        Me.BtnNext.TabStop = False
        Me.BtnNext.ToolTip = "التالي (F4)"
        '
        'QaidID
        '
        Me.QaidID.Location = New System.Drawing.Point(575, 27)
        Me.QaidID.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.QaidID.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.QaidID.Name = "QaidID"
        Me.QaidID.Properties.Appearance.Options.UseTextOptions = True
        Me.QaidID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.QaidID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.QaidID.Properties.ReadOnly = True
        Me.QaidID.Size = New System.Drawing.Size(80, 22)
        Me.QaidID.TabIndex = 6
        Me.QaidID.TabStop = False
        Me.QaidID.Tag = "SkipDirtyEvent"
        Me.QaidID.ToolTip = "رقم العملية"
        '
        'LabelControl13
        '
        Me.LabelControl13.Location = New System.Drawing.Point(662, 32)
        Me.LabelControl13.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl13.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.LabelControl13.Name = "LabelControl13"
        Me.LabelControl13.Size = New System.Drawing.Size(48, 13)
        Me.LabelControl13.TabIndex = 5
        Me.LabelControl13.Text = "رقم القيد :"
        '
        'BtnSearchQaid
        '
        Me.BtnSearchQaid.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnSearchQaid.Appearance.Options.UseFont = True
        Me.BtnSearchQaid.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.[Default]
        Me.BtnSearchQaid.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSearchQaid.ImageOptions.SvgImage = CType(resources.GetObject("BtnSearchQaid.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSearchQaid.Location = New System.Drawing.Point(718, 22)
        Me.BtnSearchQaid.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.BtnSearchQaid.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnSearchQaid.Name = "BtnSearchQaid"
        Me.BtnSearchQaid.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnSearchQaid.Size = New System.Drawing.Size(32, 32)
        Me.BtnSearchQaid.TabIndex = 4
        Me.BtnSearchQaid.TabStop = False
        Me.BtnSearchQaid.ToolTip = "البحث عـن القيـود الماليـة (F10)"
        '
        'DocumentDate
        '
        Me.DocumentDate.EditValue = Nothing
        Me.DocumentDate.Location = New System.Drawing.Point(267, 27)
        Me.DocumentDate.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.DocumentDate.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.DocumentDate.Name = "DocumentDate"
        Me.DocumentDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DocumentDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DocumentDate.Size = New System.Drawing.Size(98, 22)
        Me.DocumentDate.TabIndex = 10
        Me.DocumentDate.TabStop = False
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(371, 32)
        Me.LabelControl7.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl7.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(36, 13)
        Me.LabelControl7.TabIndex = 9
        Me.LabelControl7.Text = "التاريخ :"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(851, 66)
        Me.LabelControl4.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl4.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(52, 13)
        Me.LabelControl4.TabIndex = 13
        Me.LabelControl4.Text = "شرح القيد :"
        '
        'QaidMalyID
        '
        Me.QaidMalyID.Location = New System.Drawing.Point(0, 0)
        Me.QaidMalyID.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.QaidMalyID.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.QaidMalyID.Name = "QaidMalyID"
        Me.QaidMalyID.Properties.Appearance.Options.UseTextOptions = True
        Me.QaidMalyID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.QaidMalyID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.QaidMalyID.Properties.ReadOnly = True
        Me.QaidMalyID.Size = New System.Drawing.Size(104, 22)
        Me.QaidMalyID.TabIndex = 2
        Me.QaidMalyID.TabStop = False
        Me.QaidMalyID.Tag = "SkipDirtyEvent"
        Me.QaidMalyID.ToolTip = "رقم العملية"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(863, 32)
        Me.LabelControl1.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(65, 13)
        Me.LabelControl1.TabIndex = 0
        Me.LabelControl1.Text = "تسلسل القيد :"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(0, 303)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemQaidTree, Me.RepositoryItemQaidTreeCost, Me.RepositoryItemQaidProject, Me.RepositoryItemQaidProjectItem, Me.RepositoryItemQaidLineOptions, Me.RepositoryItemQaidCurrency, Me.RepositoryItemQaidGarmetraAmal, Me.RepositoryItemQaidGarmetraAmalHarakaType, Me.RepositoryItemQaidLineDate})
        Me.GridControl1.Size = New System.Drawing.Size(938, 218)
        Me.GridControl1.TabIndex = 102
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colIDNumber, Me.colGridIndex, Me.colQaidID, Me.colQaidMalyID, Me.colDocumentType, Me.colDocumentID, Me.colDocumentWait, Me.colDel, Me.colCurrma, Me.colCurrda, Me.colCurrID, Me.colCurrName, Me.colCurrSarf, Me.colma, Me.colda, Me.colTreeID, Me.colTreeParentName, Me.colTreeName, Me.colPartyName, Me.colTreeCostName, Me.colProjectName, Me.colProjectItemName, Me.colGarmetraAmalName, Me.colGarmetraAmalHarakaType, Me.colNote, Me.colLineDate, Me.colGarmetraAmalID, Me.colLineOptions})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(67, 239, 264, 334)
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.EditorShowMode = DevExpress.Utils.EditorShowMode.MouseDown
        Me.GridView1.OptionsFind.AlwaysVisible = True
        Me.GridView1.OptionsFind.FindNullPrompt = "ابحث في سطور القيد..."
        Me.GridView1.OptionsFind.ShowClearButton = False
        Me.GridView1.OptionsFind.ShowFindButton = False
        Me.GridView1.OptionsPrint.PrintDetails = True
        Me.GridView1.OptionsPrint.PrintFilterInfo = True
        Me.GridView1.OptionsPrint.PrintPreview = True
        Me.GridView1.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.None
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'colIDNumber
        '
        Me.colIDNumber.AppearanceCell.Options.UseTextOptions = True
        Me.colIDNumber.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colIDNumber.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colIDNumber.AppearanceHeader.Options.UseTextOptions = True
        Me.colIDNumber.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colIDNumber.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colIDNumber.Caption = "IDNumber"
        Me.colIDNumber.FieldName = "IDNumber"
        Me.colIDNumber.Name = "colIDNumber"
        Me.colIDNumber.OptionsColumn.ShowInCustomizationForm = False
        Me.colIDNumber.OptionsColumn.AllowEdit = False
        Me.colIDNumber.OptionsColumn.AllowFocus = False
        Me.colIDNumber.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colIDNumber.OptionsColumn.AllowIncrementalSearch = False
        Me.colIDNumber.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.colIDNumber.OptionsColumn.AllowMove = False
        Me.colIDNumber.OptionsColumn.AllowShowHide = False
        Me.colIDNumber.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colIDNumber.OptionsColumn.ReadOnly = True
        '
        'colGridIndex
        '
        Me.colGridIndex.AppearanceCell.Options.UseTextOptions = True
        Me.colGridIndex.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGridIndex.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGridIndex.AppearanceHeader.Options.UseTextOptions = True
        Me.colGridIndex.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGridIndex.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGridIndex.Caption = "م"
        Me.colGridIndex.DisplayFormat.FormatString = "#"
        Me.colGridIndex.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colGridIndex.FieldName = "GridIndex"
        Me.colGridIndex.Name = "colGridIndex"
        Me.colGridIndex.OptionsColumn.AllowFocus = False
        Me.colGridIndex.OptionsColumn.ReadOnly = True
        Me.colGridIndex.Visible = True
        Me.colGridIndex.VisibleIndex = 0
        Me.colGridIndex.MinWidth = 40
        Me.colGridIndex.OptionsColumn.FixedWidth = True
        Me.colGridIndex.Width = 40
        '
        'colQaidID
        '
        Me.colQaidID.AppearanceCell.Options.UseTextOptions = True
        Me.colQaidID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colQaidID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colQaidID.AppearanceHeader.Options.UseTextOptions = True
        Me.colQaidID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colQaidID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colQaidID.Caption = "QaidID"
        Me.colQaidID.FieldName = "QaidID"
        Me.colQaidID.Name = "colQaidID"
        Me.colQaidID.OptionsColumn.ShowInCustomizationForm = False
        Me.colQaidID.OptionsColumn.AllowEdit = False
        Me.colQaidID.OptionsColumn.AllowFocus = False
        Me.colQaidID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colQaidID.OptionsColumn.AllowIncrementalSearch = False
        Me.colQaidID.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.colQaidID.OptionsColumn.AllowMove = False
        Me.colQaidID.OptionsColumn.AllowShowHide = False
        Me.colQaidID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colQaidID.OptionsColumn.ReadOnly = True
        '
        'colQaidMalyID
        '
        Me.colQaidMalyID.Caption = "QaidMalyID"
        Me.colQaidMalyID.FieldName = "QaidMalyID"
        Me.colQaidMalyID.Name = "colQaidMalyID"
        Me.colQaidMalyID.OptionsColumn.ShowInCustomizationForm = False
        Me.colQaidMalyID.OptionsColumn.AllowEdit = False
        Me.colQaidMalyID.OptionsColumn.AllowFocus = False
        Me.colQaidMalyID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colQaidMalyID.OptionsColumn.AllowIncrementalSearch = False
        Me.colQaidMalyID.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[False]
        Me.colQaidMalyID.OptionsColumn.AllowMove = False
        Me.colQaidMalyID.OptionsColumn.AllowShowHide = False
        Me.colQaidMalyID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colQaidMalyID.OptionsColumn.ReadOnly = True
        '
        'colDocumentType
        '
        Me.colDocumentType.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentType.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center

    End Sub

End Class
