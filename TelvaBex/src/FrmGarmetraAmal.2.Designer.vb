Partial Class FrmGarmetraAmal
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart2()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmGarmetraAmal))
        Me.BtnGarmetraAmalTahmelCost.ImageOptions.SvgImage = CType(resources.GetObject("BtnGarmetraAmalTahmelCost.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnGarmetraAmalTahmelCost.Location = New System.Drawing.Point(118, 2)
        Me.BtnGarmetraAmalTahmelCost.Name = "BtnGarmetraAmalTahmelCost"
        Me.BtnGarmetraAmalTahmelCost.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnGarmetraAmalTahmelCost.Size = New System.Drawing.Size(51, 41)
        Me.BtnGarmetraAmalTahmelCost.TabIndex = 41
        Me.BtnGarmetraAmalTahmelCost.TabStop = False
        Me.BtnGarmetraAmalTahmelCost.ToolTip = "تحميل أمر العمل بتكلفة الصنع الإضافية"
        Me.BtnAmalCostTahmel.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnAmalCostTahmel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnAmalCostTahmel.ImageOptions.SvgImage = CType(resources.GetObject("BtnAmalCostTahmel.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnAmalCostTahmel.Location = New System.Drawing.Point(67, 2)
        Me.BtnAmalCostTahmel.Name = "BtnAmalCostTahmel"
        Me.BtnAmalCostTahmel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAmalCostTahmel.Size = New System.Drawing.Size(51, 41)
        Me.BtnAmalCostTahmel.TabIndex = 42
        Me.BtnAmalCostTahmel.TabStop = False
        Me.BtnAmalCostTahmel.ToolTip = "تحميل قيمة تكلفة العمـل على أمر العمل"
        Me.BtnGarmetraAmalClose.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnGarmetraAmalClose.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnGarmetraAmalClose.ImageOptions.SvgImage = CType(resources.GetObject("BtnGarmetraAmalClose.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnGarmetraAmalClose.Location = New System.Drawing.Point(16, 2)
        Me.BtnGarmetraAmalClose.Name = "BtnGarmetraAmalClose"
        Me.BtnGarmetraAmalClose.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnGarmetraAmalClose.Size = New System.Drawing.Size(51, 41)
        Me.BtnGarmetraAmalClose.TabIndex = 40
        Me.BtnGarmetraAmalClose.TabStop = False
        Me.BtnGarmetraAmalClose.ToolTip = "إنجـاز وتسليـم أمر العمل"
        Me.BtnEsal.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnEsal.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnEsal.ImageOptions.SvgImage = CType(resources.GetObject("BtnEsal.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnEsal.Location = New System.Drawing.Point(638, 2)
        Me.BtnEsal.Name = "BtnEsal"
        Me.BtnEsal.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnEsal.Size = New System.Drawing.Size(51, 41)
        Me.BtnEsal.TabIndex = 38
        Me.BtnEsal.TabStop = False
        Me.BtnEsal.ToolTip = "إيصال مالي"
        Me.BtnArsheef.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnArsheef.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnArsheef.ImageOptions.SvgImage = CType(resources.GetObject("BtnArsheef.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnArsheef.Location = New System.Drawing.Point(689, 2)
        Me.BtnArsheef.Name = "BtnArsheef"
        Me.BtnArsheef.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnArsheef.Size = New System.Drawing.Size(51, 41)
        Me.BtnArsheef.TabIndex = 4
        Me.BtnArsheef.TabStop = False
        Me.BtnArsheef.ToolTip = "الأرشيف الإلكتروني"
        Me.BtnGarmetraAmalReport.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnGarmetraAmalReport.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnGarmetraAmalReport.ImageOptions.SvgImage = CType(resources.GetObject("BtnGarmetraAmalReport.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnGarmetraAmalReport.Location = New System.Drawing.Point(740, 2)
        Me.BtnGarmetraAmalReport.Name = "BtnGarmetraAmalReport"
        Me.BtnGarmetraAmalReport.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnGarmetraAmalReport.Size = New System.Drawing.Size(51, 41)
        Me.BtnGarmetraAmalReport.TabIndex = 6
        Me.BtnGarmetraAmalReport.TabStop = False
        Me.BtnGarmetraAmalReport.ToolTip = "تقرير أوامر العمــل"
        Me.GroupInVisibleField.Controls.Add(Me.LabelControl18)
        Me.GroupInVisibleField.Controls.Add(Me.QaidID_GarmetraAmalClose)
        Me.GroupInVisibleField.Controls.Add(Me.Label1)
        Me.GroupInVisibleField.Controls.Add(Me.QaidID_GarmetraAmalCost)
        Me.GroupInVisibleField.Controls.Add(Me.FatoraType)
        Me.GroupInVisibleField.Controls.Add(Me.FatoraID)
        Me.GroupInVisibleField.Controls.Add(Me.TreeMelsavel)
        Me.GroupInVisibleField.Controls.Add(Me.MobileNo)
        Me.GroupInVisibleField.Controls.Add(Me.DocumentType)
        Me.GroupInVisibleField.Controls.Add(Me.Del)
        Me.GroupInVisibleField.Controls.Add(Me.SaveUser)
        Me.GroupInVisibleField.Controls.Add(Me.SaveTime)
        Me.GroupInVisibleField.Controls.Add(Me.SaveDate)
        Me.GroupInVisibleField.Dock = System.Windows.Forms.DockStyle.Left
        Me.GroupInVisibleField.Location = New System.Drawing.Point(2, 2)
        Me.GroupInVisibleField.Name = "GroupInVisibleField"
        Me.GroupInVisibleField.ShowCaption = False
        Me.GroupInVisibleField.Size = New System.Drawing.Size(14, 41)
        Me.GroupInVisibleField.TabIndex = 5
        Me.GroupInVisibleField.Visible = False
        Me.LabelControl18.Location = New System.Drawing.Point(369, 24)
        Me.LabelControl18.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.LabelControl18.Name = "LabelControl18"
        Me.LabelControl18.Size = New System.Drawing.Size(113, 13)
        Me.LabelControl18.TabIndex = 32
        Me.LabelControl18.Text = "QaidID_GarmetraAmalClose"
        Me.QaidID_GarmetraAmalClose.Location = New System.Drawing.Point(134, 24)
        Me.QaidID_GarmetraAmalClose.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.QaidID_GarmetraAmalClose.Name = "QaidID_GarmetraAmalClose"
        Me.QaidID_GarmetraAmalClose.Size = New System.Drawing.Size(113, 13)
        Me.QaidID_GarmetraAmalClose.TabIndex = 32
        Me.QaidID_GarmetraAmalClose.Text = "QaidID_GarmetraAmalClose"
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(251, 24)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(115, 13)
        Me.Label1.TabIndex = 31
        Me.Label1.Tag = ""
        Me.Label1.Text = "QaidID_GarmetraAmalCost"
        Me.QaidID_GarmetraAmalCost.AutoSize = True
        Me.QaidID_GarmetraAmalCost.Location = New System.Drawing.Point(16, 24)
        Me.QaidID_GarmetraAmalCost.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.QaidID_GarmetraAmalCost.Name = "QaidID_GarmetraAmalCost"
        Me.QaidID_GarmetraAmalCost.Size = New System.Drawing.Size(115, 13)
        Me.QaidID_GarmetraAmalCost.TabIndex = 31
        Me.QaidID_GarmetraAmalCost.Tag = ""
        Me.QaidID_GarmetraAmalCost.Text = "QaidID_GarmetraAmalCost"
        Me.FatoraType.Location = New System.Drawing.Point(429, 8)
        Me.FatoraType.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.FatoraType.Name = "FatoraType"
        Me.FatoraType.Size = New System.Drawing.Size(55, 13)
        Me.FatoraType.TabIndex = 30
        Me.FatoraType.Text = "FatoraType"
        Me.FatoraID.Location = New System.Drawing.Point(381, 8)
        Me.FatoraID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.FatoraID.Name = "FatoraID"
        Me.FatoraID.Size = New System.Drawing.Size(44, 13)
        Me.FatoraID.TabIndex = 30
        Me.FatoraID.Text = "FatoraID"
        Me.TreeMelsavel.Location = New System.Drawing.Point(322, 8)
        Me.TreeMelsavel.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeMelsavel.Name = "TreeMelsavel"
        Me.TreeMelsavel.Size = New System.Drawing.Size(51, 13)
        Me.TreeMelsavel.TabIndex = 30
        Me.TreeMelsavel.Text = "TreeMelsavel"
        Me.MobileNo.AutoSize = True
        Me.MobileNo.Location = New System.Drawing.Point(267, 8)
        Me.MobileNo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.MobileNo.Name = "MobileNo"
        Me.MobileNo.Size = New System.Drawing.Size(58, 13)
        Me.MobileNo.TabIndex = 29
        Me.MobileNo.Tag = ""
        Me.MobileNo.Text = "MobileNo"
        Me.DocumentType.Location = New System.Drawing.Point(191, 8)
        Me.DocumentType.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.DocumentType.Name = "DocumentType"
        Me.DocumentType.Size = New System.Drawing.Size(75, 13)
        Me.DocumentType.TabIndex = 10
        Me.DocumentType.Text = "DocumentType"
        Me.Del.Location = New System.Drawing.Point(16, 8)
        Me.Del.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.Del.Name = "Del"
        Me.Del.Size = New System.Drawing.Size(17, 13)
        Me.Del.TabIndex = 4
        Me.Del.Text = "Del"
        Me.SaveUser.Location = New System.Drawing.Point(36, 8)
        Me.SaveUser.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SaveUser.Name = "SaveUser"
        Me.SaveUser.Size = New System.Drawing.Size(46, 13)
        Me.SaveUser.TabIndex = 0
        Me.SaveUser.Text = "SaveUser"
        Me.SaveTime.Location = New System.Drawing.Point(139, 8)
        Me.SaveTime.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SaveTime.Name = "SaveTime"
        Me.SaveTime.Size = New System.Drawing.Size(46, 13)
        Me.SaveTime.TabIndex = 2
        Me.SaveTime.Text = "SaveTime"
        Me.SaveDate.Location = New System.Drawing.Point(87, 8)
        Me.SaveDate.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.SaveDate.Name = "SaveDate"
        Me.SaveDate.Size = New System.Drawing.Size(47, 13)
        Me.SaveDate.TabIndex = 1
        Me.SaveDate.Text = "SaveDate"
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(791, 2)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(51, 41)
        Me.BtnPrint.TabIndex = 3
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طباعة (F12)"
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(842, 2)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(51, 41)
        Me.BtnNew.TabIndex = 2
        Me.BtnNew.TabStop = False
        Me.BtnNew.ToolTip = "جديد (F1)"
        Me.BtnDelete.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDelete.Location = New System.Drawing.Point(893, 2)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDelete.Size = New System.Drawing.Size(51, 41)
        Me.BtnDelete.TabIndex = 1
        Me.BtnDelete.TabStop = False
        Me.BtnDelete.ToolTip = "حذف (F11)"
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(944, 2)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnSave.TabIndex = 0
        Me.BtnSave.ToolTip = "تخزين (F10)"
        Me.GroupControl5.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupControl5.Controls.Add(Me.GroupControl2)
        Me.GroupControl5.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl5.Location = New System.Drawing.Point(2, 22)
        Me.GroupControl5.Name = "GroupControl5"
        Me.GroupControl5.ShowCaption = False
        Me.GroupControl5.Size = New System.Drawing.Size(997, 271)
        Me.GroupControl5.TabIndex = 75
        Me.GroupControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupControl2.Controls.Add(Me.BranchID)
        Me.GroupControl2.Controls.Add(Me.BranchName)
        Me.GroupControl2.Controls.Add(Me.LabelBranch)
        Me.GroupControl2.Controls.Add(Me.ProjectID)
        Me.GroupControl2.Controls.Add(Me.ProjectItemID)
        Me.GroupControl2.Controls.Add(Me.ProjectName)
        Me.GroupControl2.Controls.Add(Me.LabelProject)
        Me.GroupControl2.Controls.Add(Me.LabelControl21)
        Me.GroupControl2.Controls.Add(Me.GarmetraAmalType)
        Me.GroupControl2.Controls.Add(Me.AmarAmalNote)
        Me.GroupControl2.Controls.Add(Me.DefultCurrName2)
        Me.GroupControl2.Controls.Add(Me.GarmetraAmalCostQema)
        Me.GroupControl2.Controls.Add(Me.LabelControl12)
        Me.GroupControl2.Controls.Add(Me.LabelControl20)
        Me.GroupControl2.Controls.Add(Me.DefultCurrName1)
        Me.GroupControl2.Controls.Add(Me.DefultAsasUnit)
        Me.GroupControl2.Controls.Add(Me.LabelControl9)
        Me.GroupControl2.Controls.Add(Me.LabelControl19)
        Me.GroupControl2.Controls.Add(Me.GarmetraAmalCost)
        Me.GroupControl2.Controls.Add(Me.GarmetraAmalTahmelValue)
        Me.GroupControl2.Controls.Add(Me.GroupEntaj)
        Me.GroupControl2.Controls.Add(Me.AsasAltahmel)
        Me.GroupControl2.Controls.Add(Me.LabelControl17)
        Me.GroupControl2.Controls.Add(Me.LabelControl16)
        Me.GroupControl2.Controls.Add(Me.BtnKashfHesab)
        Me.GroupControl2.Controls.Add(Me.AltahmelQema)
        Me.GroupControl2.Controls.Add(Me.BtnAddTreeName)
        Me.GroupControl2.Controls.Add(Me.EntajLine)
        Me.GroupControl2.Controls.Add(Me.LabelControl15)
        Me.GroupControl2.Controls.Add(Me.GarmetraAmalDateClose)
        Me.GroupControl2.Controls.Add(Me.LabelControl14)
        Me.GroupControl2.Controls.Add(Me.LabelReminderDate)
        Me.GroupControl2.Controls.Add(Me.ReminderDate)
        Me.GroupControl2.Controls.Add(Me.ReminderTime)
        Me.GroupControl2.Controls.Add(Me.LabelReminderNote)
        Me.GroupControl2.Controls.Add(Me.ReminderNote)
        Me.GroupControl2.Controls.Add(Me.DocumentNo)
        Me.GroupControl2.Controls.Add(Me.LabelControl13)
        Me.GroupControl2.Controls.Add(Me.GarmetraAmalDateFinish)
        Me.GroupControl2.Controls.Add(Me.GarmetraAmalDateStart)
        Me.GroupControl2.Controls.Add(Me.BtnPrev)
        Me.GroupControl2.Controls.Add(Me.BtnNext)
        Me.GroupControl2.Controls.Add(Me.GarmetraAmalID)
        Me.GroupControl2.Controls.Add(Me.GarmetraAmalTasnef)
        Me.GroupControl2.Controls.Add(Me.GarmetraAmalName)
        Me.GroupControl2.Controls.Add(Me.TextEdit2)
        Me.GroupControl2.Controls.Add(Me.GarmetraAmalTime)
        Me.GroupControl2.Controls.Add(Me.LabelControl2)
        Me.GroupControl2.Controls.Add(Me.LabelControl6)
        Me.GroupControl2.Controls.Add(Me.LabelControl1)
        Me.GroupControl2.Controls.Add(Me.LabelControl11)
        Me.GroupControl2.Controls.Add(Me.LabelControl10)
        Me.GroupControl2.Controls.Add(Me.GarmetraAmalState)
        Me.GroupControl2.Controls.Add(Me.LabelControl8)
        Me.GroupControl2.Controls.Add(Me.DocumentDate)
        Me.GroupControl2.Controls.Add(Me.LabelControl3)
        Me.GroupControl2.Controls.Add(Me.LabelControl7)
        Me.GroupControl2.Controls.Add(Me.LabelControl4)
        Me.GroupControl2.Controls.Add(Me.TextEdit1)
        Me.GroupControl2.Controls.Add(Me.AmarAmalWasf)
        Me.GroupControl2.Controls.Add(Me.LabelControl5)
        Me.GroupControl2.Controls.Add(Me.TreeID)
        Me.GroupControl2.Controls.Add(Me.BtnSearchFatora)
        Me.GroupControl2.Controls.Add(Me.LabelControl27)
        Me.GroupControl2.Controls.Add(Me.TreeCostID)
        Me.GroupControl2.Controls.Add(Me.TreeCostName)
        Me.GroupControl2.Controls.Add(Me.TreeName)
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupControl2.Location = New System.Drawing.Point(1, 0)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.ShowCaption = False
        Me.GroupControl2.Size = New System.Drawing.Size(996, 271)
        Me.GroupControl2.TabIndex = 0
        Me.LabelControl21.Location = New System.Drawing.Point(178, 149)
        Me.LabelControl21.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.LabelControl21.Name = "LabelControl21"
        Me.LabelControl21.Size = New System.Drawing.Size(78, 13)
        Me.LabelControl21.TabIndex = 59
        Me.LabelControl21.Text = "تكلفة أمر العمل :"
        Me.GarmetraAmalType.EnterMoveNextControl = True
        Me.GarmetraAmalType.Location = New System.Drawing.Point(7, 9)
        Me.GarmetraAmalType.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.GarmetraAmalType.Name = "GarmetraAmalType"
        Me.GarmetraAmalType.Properties.Appearance.Options.UseTextOptions = True
        Me.GarmetraAmalType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GarmetraAmalType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GarmetraAmalType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.GarmetraAmalType.Properties.Items.AddRange(New Object() {"أمر عمل صناعي", "أمر عمل خدمي"})
        Me.GarmetraAmalType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.GarmetraAmalType.Size = New System.Drawing.Size(165, 22)
        Me.GarmetraAmalType.TabIndex = 5
        Me.GarmetraAmalType.Tag = "index"
        Me.GarmetraAmalCostQema.EnterMoveNextControl = True
        Me.GarmetraAmalCostQema.Location = New System.Drawing.Point(7, 144)
        Me.GarmetraAmalCostQema.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GarmetraAmalCostQema.Name = "GarmetraAmalCostQema"
        Me.GarmetraAmalCostQema.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GarmetraAmalCostQema.Properties.Appearance.Options.UseFont = True
        Me.GarmetraAmalCostQema.Properties.Appearance.Options.UseTextOptions = True
        Me.GarmetraAmalCostQema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GarmetraAmalCostQema.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GarmetraAmalCostQema.Properties.ReadOnly = True
        Me.GarmetraAmalCostQema.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GarmetraAmalCostQema.Size = New System.Drawing.Size(165, 22)
        Me.GarmetraAmalCostQema.TabIndex = 15
        Me.GarmetraAmalCostQema.TabStop = False
        Me.GarmetraAmalCostQema.Tag = ""
        Me.GarmetraAmalCostQema.ToolTip = "التكلفة الإجمالية لأمر العمل"
        Me.DefultCurrName2.EditValue = "دينار ليبي"
        Me.DefultCurrName2.EnterMoveNextControl = True
        Me.DefultCurrName2.Location = New System.Drawing.Point(120, 241)
        Me.DefultCurrName2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DefultCurrName2.Name = "DefultCurrName2"
        Me.DefultCurrName2.Properties.Appearance.Options.UseTextOptions = True
        Me.DefultCurrName2.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DefultCurrName2.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DefultCurrName2.Properties.ReadOnly = True
        Me.DefultCurrName2.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.DefultCurrName2.Size = New System.Drawing.Size(57, 22)
        Me.DefultCurrName2.TabIndex = 54
        Me.DefultCurrName2.TabStop = False
        Me.DefultCurrName2.Tag = "CLEAR"
        Me.DefultCurrName2.Visible = False
        Me.LabelControl20.Location = New System.Drawing.Point(178, 14)
        Me.LabelControl20.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.LabelControl20.Name = "LabelControl20"
        Me.LabelControl20.Size = New System.Drawing.Size(69, 13)
        Me.LabelControl20.TabIndex = 57
        Me.LabelControl20.Text = "نوع أمر العمل :"
        Me.DefultAsasUnit.EditValue = "دينار ليبي"
        Me.DefultAsasUnit.EnterMoveNextControl = True
        Me.DefultAsasUnit.Location = New System.Drawing.Point(404, 241)
        Me.DefultAsasUnit.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DefultAsasUnit.Name = "DefultAsasUnit"
        Me.DefultAsasUnit.Properties.Appearance.Options.UseTextOptions = True
        Me.DefultAsasUnit.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DefultAsasUnit.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DefultAsasUnit.Properties.ReadOnly = True
        Me.DefultAsasUnit.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.DefultAsasUnit.Size = New System.Drawing.Size(80, 22)
        Me.DefultAsasUnit.TabIndex = 8
        Me.DefultAsasUnit.TabStop = False
        Me.DefultAsasUnit.Tag = "CLEAR"
        Me.GarmetraAmalCost.EnterMoveNextControl = True
        Me.GarmetraAmalCost.Location = New System.Drawing.Point(326, 144)
        Me.GarmetraAmalCost.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.GarmetraAmalCost.Name = "GarmetraAmalCost"
        Me.GarmetraAmalCost.Properties.Appearance.Options.UseTextOptions = True
        Me.GarmetraAmalCost.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GarmetraAmalCost.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GarmetraAmalCost.Size = New System.Drawing.Size(127, 22)
        Me.GarmetraAmalCost.TabIndex = 14
        Me.GarmetraAmalCost.Tag = ""
        Me.LabelControl19.Location = New System.Drawing.Point(311, 246)
        Me.LabelControl19.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.LabelControl19.Name = "LabelControl19"
        Me.LabelControl19.Size = New System.Drawing.Size(77, 13)
        Me.LabelControl19.TabIndex = 53
        Me.LabelControl19.Text = "التكلفة المحملة :"
        Me.LabelControl9.Location = New System.Drawing.Point(459, 149)
        Me.LabelControl9.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(85, 13)
        Me.LabelControl9.TabIndex = 39
        Me.LabelControl9.Text = "التكلفة التقديرية :"
        Me.GarmetraAmalTahmelValue.EnterMoveNextControl = True
        Me.GarmetraAmalTahmelValue.Location = New System.Drawing.Point(485, 241)
        Me.GarmetraAmalTahmelValue.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.GarmetraAmalTahmelValue.Name = "GarmetraAmalTahmelValue"
        Me.GarmetraAmalTahmelValue.Properties.Appearance.Options.UseTextOptions = True
        Me.GarmetraAmalTahmelValue.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GarmetraAmalTahmelValue.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GarmetraAmalTahmelValue.Size = New System.Drawing.Size(115, 22)
        Me.GarmetraAmalTahmelValue.TabIndex = 7
        Me.GarmetraAmalTahmelValue.TabStop = False
        Me.GarmetraAmalTahmelValue.Tag = "CLEAR"
        Me.GarmetraAmalTahmelValue.ToolTip = "عدد الوحدات الفعلية لأمر العمل/ حسب أساس التحميل المحدد"
        Me.GroupEntaj.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupEntaj.Controls.Add(Me.ItemID)
        Me.GroupEntaj.Controls.Add(Me.ItemType)
        Me.GroupEntaj.Controls.Add(Me.LabelControl44)
        Me.GroupEntaj.Controls.Add(Me.BtnEntajSearchItem)
        Me.GroupEntaj.Controls.Add(Me.Sar)
        Me.GroupEntaj.Controls.Add(Me.BtnEntajClearItemDetails)
        Me.GroupEntaj.Controls.Add(Me.Sum)
        Me.GroupEntaj.Controls.Add(Me.StoreID)
        Me.GroupEntaj.Controls.Add(Me.StoreName)
        Me.GroupEntaj.Controls.Add(Me.LabelControl45)
        Me.GroupEntaj.Controls.Add(Me.Kmia)
        Me.GroupEntaj.Controls.Add(Me.UnitID)
        Me.GroupEntaj.Controls.Add(Me.FatoraKmia)
        Me.GroupEntaj.Controls.Add(Me.UnitKmia)
        Me.GroupEntaj.Controls.Add(Me.UnitName)
        Me.GroupEntaj.Controls.Add(Me.ItemName)
        Me.GroupEntaj.Location = New System.Drawing.Point(2, 200)
        Me.GroupEntaj.Name = "GroupEntaj"
        Me.GroupEntaj.ShowCaption = False
        Me.GroupEntaj.Size = New System.Drawing.Size(991, 36)
        Me.GroupEntaj.TabIndex = 55
        Me.ItemID.EnterMoveNextControl = True
        Me.ItemID.Location = New System.Drawing.Point(869, 7)
        Me.ItemID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ItemID.Name = "ItemID"
        Me.ItemID.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemID.Properties.ReadOnly = True
        Me.ItemID.Size = New System.Drawing.Size(12, 22)
        Me.ItemID.TabIndex = 17
        Me.ItemID.TabStop = False
        Me.ItemID.ToolTip = "رقم العملية"
        Me.ItemID.Visible = False
        Me.ItemType.Location = New System.Drawing.Point(856, 7)
        Me.ItemType.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ItemType.Name = "ItemType"
        Me.ItemType.Properties.ReadOnly = True
        Me.ItemType.Size = New System.Drawing.Size(12, 22)
        Me.ItemType.TabIndex = 33
        Me.ItemType.TabStop = False
        Me.ItemType.Tag = ""
        Me.ItemType.Visible = False
        Me.LabelControl44.Location = New System.Drawing.Point(896, 12)
        Me.LabelControl44.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl44.Name = "LabelControl44"
        Me.LabelControl44.Size = New System.Drawing.Size(54, 13)
        Me.LabelControl44.TabIndex = 31
        Me.LabelControl44.Text = "اسم المنتج :"
        Me.BtnEntajSearchItem.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnEntajSearchItem.Appearance.Options.UseFont = True
        Me.BtnEntajSearchItem.ImageOptions.Image = CType(resources.GetObject("BtnEntajSearchItem.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnEntajSearchItem.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnEntajSearchItem.Location = New System.Drawing.Point(648, 7)
        Me.BtnEntajSearchItem.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnEntajSearchItem.Name = "BtnEntajSearchItem"
        Me.BtnEntajSearchItem.Visible = False
        Me.BtnEntajSearchItem.TabStop = False
        Me.BtnEntajSearchItem.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnEntajSearchItem.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnEntajSearchItem.Size = New System.Drawing.Size(22, 22)
        Me.BtnEntajSearchItem.TabIndex = 57
        Me.BtnEntajSearchItem.TabStop = False
        Me.BtnEntajSearchItem.ToolTip = "إختيار المنتج"
        Me.Sar.EnterMoveNextControl = True
        Me.Sar.Location = New System.Drawing.Point(305, 7)
        Me.Sar.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Sar.Name = "Sar"
        Me.Sar.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Sar.Properties.Appearance.Options.UseFont = True
        Me.Sar.Properties.Appearance.Options.UseTextOptions = True
        Me.Sar.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Sar.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Sar.Properties.ReadOnly = True
        Me.Sar.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Sar.Size = New System.Drawing.Size(94, 22)
        Me.Sar.TabIndex = 3
        Me.Sar.TabStop = False
        Me.Sar.Tag = ""
        Me.Sar.ToolTip = "تكلفة الوحدة"
        Me.BtnEntajClearItemDetails.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnEntajClearItemDetails.Appearance.Options.UseFont = True
        Me.BtnEntajClearItemDetails.ImageOptions.Image = CType(resources.GetObject("BtnEntajClearItemDetails.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnEntajClearItemDetails.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnEntajClearItemDetails.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnEntajClearItemDetails.Location = New System.Drawing.Point(5, 7)
        Me.BtnEntajClearItemDetails.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnEntajClearItemDetails.Name = "BtnEntajClearItemDetails"
        Me.BtnEntajClearItemDetails.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnEntajClearItemDetails.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnEntajClearItemDetails.Size = New System.Drawing.Size(22, 22)
        Me.BtnEntajClearItemDetails.TabIndex = 52
        Me.BtnEntajClearItemDetails.TabStop = False
        Me.BtnEntajClearItemDetails.ToolTip = "مسح بيانات المنتج"
        Me.Sum.EnterMoveNextControl = True
        Me.Sum.Location = New System.Drawing.Point(176, 7)
        Me.Sum.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Sum.Name = "Sum"
        Me.Sum.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Sum.Properties.Appearance.Options.UseFont = True
        Me.Sum.Properties.Appearance.Options.UseTextOptions = True
        Me.Sum.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Sum.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Sum.Properties.ReadOnly = True
        Me.Sum.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Sum.Size = New System.Drawing.Size(127, 22)
        Me.Sum.TabIndex = 4
        Me.Sum.TabStop = False
        Me.Sum.Tag = ""
        Me.Sum.ToolTip = "التكلفة الإجمالية للمنتج"
        Me.StoreID.Location = New System.Drawing.Point(161, 7)
        Me.StoreID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.StoreID.Name = "StoreID"
        Me.StoreID.Properties.ReadOnly = True
        Me.StoreID.Size = New System.Drawing.Size(12, 22)
        Me.StoreID.TabIndex = 42
        Me.StoreID.TabStop = False
        Me.StoreID.Tag = ""
        Me.StoreID.Visible = False
        Me.StoreName.EnterMoveNextControl = True
        Me.StoreName.Location = New System.Drawing.Point(30, 7)
        Me.StoreName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.StoreName.Name = "StoreName"
        Me.StoreName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StoreName.Properties.Appearance.Options.UseFont = True
        Me.StoreName.Properties.Appearance.Options.UseTextOptions = True
        Me.StoreName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StoreName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StoreName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis)})
        Me.StoreName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.StoreName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.StoreName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.StoreName.Size = New System.Drawing.Size(145, 22)
        Me.StoreName.TabIndex = 5
        Me.StoreName.Tag = ""
        Me.StoreName.ToolTip = "مخزن الإنتاج التام"
        Me.LabelControl45.Location = New System.Drawing.Point(604, 12)
        Me.LabelControl45.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl45.Name = "LabelControl45"
        Me.LabelControl45.Size = New System.Drawing.Size(37, 13)
        Me.LabelControl45.TabIndex = 34
        Me.LabelControl45.Text = "الوحدة :"
        Me.Kmia.Location = New System.Drawing.Point(470, 7)
        Me.Kmia.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.Kmia.Name = "Kmia"
        Me.Kmia.Properties.ReadOnly = True
        Me.Kmia.Size = New System.Drawing.Size(12, 22)
        Me.Kmia.TabIndex = 1
        Me.Kmia.TabStop = False
        Me.Kmia.Tag = ""
        Me.Kmia.Visible = False
        Me.UnitID.Location = New System.Drawing.Point(586, 7)
        Me.UnitID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.UnitID.Name = "UnitID"
        Me.UnitID.Properties.ReadOnly = True
        Me.UnitID.Size = New System.Drawing.Size(12, 22)
        Me.UnitID.TabIndex = 35
        Me.UnitID.TabStop = False
        Me.UnitID.Tag = ""
        Me.UnitID.Visible = False
        Me.FatoraKmia.EnterMoveNextControl = True
        Me.FatoraKmia.Location = New System.Drawing.Point(402, 7)
        Me.FatoraKmia.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.FatoraKmia.Name = "FatoraKmia"
        Me.FatoraKmia.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FatoraKmia.Properties.Appearance.Options.UseFont = True
        Me.FatoraKmia.Properties.Appearance.Options.UseTextOptions = True
        Me.FatoraKmia.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FatoraKmia.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FatoraKmia.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FatoraKmia.Size = New System.Drawing.Size(80, 22)
        Me.FatoraKmia.TabIndex = 2
        Me.FatoraKmia.Tag = ""
        Me.UnitKmia.Location = New System.Drawing.Point(575, 7)
        Me.UnitKmia.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.UnitKmia.Name = "UnitKmia"
        Me.UnitKmia.Properties.ReadOnly = True
        Me.UnitKmia.Size = New System.Drawing.Size(12, 22)
        Me.UnitKmia.TabIndex = 36
        Me.UnitKmia.TabStop = False
        Me.UnitKmia.Tag = ""
        Me.UnitKmia.Visible = False
        Me.UnitName.EnterMoveNextControl = True
        Me.UnitName.Location = New System.Drawing.Point(483, 7)
        Me.UnitName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.UnitName.Name = "UnitName"
        Me.UnitName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UnitName.Properties.Appearance.Options.UseFont = True
        Me.UnitName.Properties.Appearance.Options.UseTextOptions = True
        Me.UnitName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.UnitName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.UnitName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis)})
        Me.UnitName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.UnitName.Size = New System.Drawing.Size(115, 22)
        Me.UnitName.TabIndex = 1
        Me.UnitName.Tag = ""
        Me.ItemName.EditValue = ""
        Me.ItemName.EnterMoveNextControl = True
        Me.ItemName.Location = New System.Drawing.Point(648, 7)
        Me.ItemName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemName.Name = "ItemName"
        Me.ItemName.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ItemName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ItemName.Size = New System.Drawing.Size(244, 22)
        Me.ItemName.TabIndex = 0
        Me.ItemName.Tag = ""
        Me.ItemName.ToolTip = "اسـم المنتج"
        Me.AsasAltahmel.EditValue = "عدد الوحدات المنتجة"
        Me.AsasAltahmel.EnterMoveNextControl = True
        Me.AsasAltahmel.Location = New System.Drawing.Point(679, 241)
        Me.AsasAltahmel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.AsasAltahmel.Name = "AsasAltahmel"
        Me.AsasAltahmel.Properties.Appearance.Options.UseFont = True
        Me.AsasAltahmel.Properties.Appearance.Options.UseTextOptions = True
        Me.AsasAltahmel.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AsasAltahmel.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.AsasAltahmel.Properties.Items.AddRange(New Object() {"عدد الوحدات المنتجة", "تكلفة المواد الأولية المباشرة", "تكلفة العمل المباشر", "عدد ساعات العمل المباشرة", "عدد ساعات تشغيل الآلات"})
        Me.AsasAltahmel.Properties.MaxLength = 14
        Me.AsasAltahmel.Properties.ReadOnly = True
        Me.AsasAltahmel.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.AsasAltahmel.Size = New System.Drawing.Size(215, 22)
        Me.AsasAltahmel.TabIndex = 6
        Me.AsasAltahmel.TabStop = False
        Me.AsasAltahmel.Tag = "index"
        Me.LabelControl17.Appearance.Options.UseFont = True
        Me.LabelControl17.Location = New System.Drawing.Point(606, 246)
        Me.LabelControl17.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl17.Name = "LabelControl17"
        Me.LabelControl17.Size = New System.Drawing.Size(65, 13)
        Me.LabelControl17.TabIndex = 19
        Me.LabelControl17.Text = "عدد الوحدات :"
        Me.DefultCurrName1.EditValue = "دينار ليبي"
        Me.DefultCurrName1.EnterMoveNextControl = True
        Me.DefultCurrName1.Location = New System.Drawing.Point(269, 144)
        Me.DefultCurrName1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DefultCurrName1.Name = "DefultCurrName1"
        Me.DefultCurrName1.Properties.Appearance.Options.UseTextOptions = True
        Me.DefultCurrName1.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DefultCurrName1.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DefultCurrName1.Properties.ReadOnly = True
        Me.DefultCurrName1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.DefultCurrName1.Size = New System.Drawing.Size(57, 22)
        Me.DefultCurrName1.TabIndex = 41
        Me.DefultCurrName1.TabStop = False
        Me.DefultCurrName1.Tag = "CLEAR"
        Me.LabelControl16.Appearance.Options.UseFont = True
        Me.LabelControl16.Location = New System.Drawing.Point(898, 246)
        Me.LabelControl16.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl16.Name = "LabelControl16"
        Me.LabelControl16.Size = New System.Drawing.Size(71, 13)
        Me.LabelControl16.TabIndex = 19
        Me.LabelControl16.Text = "أساس التحميل :"
        Me.BtnKashfHesab.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnKashfHesab.Appearance.Options.UseFont = True
        Me.BtnKashfHesab.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnKashfHesab.ImageOptions.SvgImage = CType(resources.GetObject("BtnKashfHesab.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnKashfHesab.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnKashfHesab.Location = New System.Drawing.Point(269, 36)
        Me.BtnKashfHesab.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnKashfHesab.Name = "BtnKashfHesab"
        Me.BtnKashfHesab.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnKashfHesab.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnKashfHesab.Size = New System.Drawing.Size(22, 22)
        Me.BtnKashfHesab.TabIndex = 33
        Me.BtnKashfHesab.TabStop = False
        Me.BtnKashfHesab.ToolTip = "كشـف حسـاب"
        Me.AltahmelQema.EnterMoveNextControl = True
        Me.AltahmelQema.Location = New System.Drawing.Point(178, 241)
        Me.AltahmelQema.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.AltahmelQema.Name = "AltahmelQema"
        Me.AltahmelQema.Properties.Appearance.Options.UseTextOptions = True
        Me.AltahmelQema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AltahmelQema.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AltahmelQema.Properties.ReadOnly = True
        Me.AltahmelQema.Size = New System.Drawing.Size(127, 22)
        Me.AltahmelQema.TabIndex = 9
        Me.AltahmelQema.TabStop = False
        Me.AltahmelQema.Tag = "CLEAR"
        Me.AltahmelQema.ToolTip = "تكلفة الصنع الإضافية المحملة"
        Me.BtnAddTreeName.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAddTreeName.Appearance.Options.UseFont = True
        Me.BtnAddTreeName.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnAddTreeName.ImageOptions.SvgImage = CType(resources.GetObject("BtnAddTreeName.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnAddTreeName.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnAddTreeName.Location = New System.Drawing.Point(291, 36)
        Me.BtnAddTreeName.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnAddTreeName.Name = "BtnAddTreeName"
        Me.BtnAddTreeName.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAddTreeName.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnAddTreeName.Size = New System.Drawing.Size(22, 22)
        Me.BtnAddTreeName.TabIndex = 32
        Me.BtnAddTreeName.TabStop = False
        Me.BtnAddTreeName.ToolTip = "إضافة حسـاب"
        Me.EntajLine.EnterMoveNextControl = True
        Me.EntajLine.Location = New System.Drawing.Point(554, 117)
        Me.EntajLine.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.EntajLine.Name = "EntajLine"
        Me.EntajLine.Properties.Appearance.Options.UseTextOptions = True
        Me.EntajLine.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EntajLine.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EntajLine.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.EntajLine.Size = New System.Drawing.Size(339, 22)
        Me.EntajLine.TabIndex = 2
        Me.EntajLine.Tag = "*"
        Me.LabelControl15.Location = New System.Drawing.Point(899, 122)
        Me.LabelControl15.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.LabelControl15.Name = "LabelControl15"
        Me.LabelControl15.Size = New System.Drawing.Size(40, 13)
        Me.LabelControl15.TabIndex = 14
        Me.LabelControl15.Text = "القـســم :"
        Me.GarmetraAmalDateClose.EditValue = Nothing
        Me.GarmetraAmalDateClose.EnterMoveNextControl = True
        Me.GarmetraAmalDateClose.Location = New System.Drawing.Point(7, 117)
        Me.GarmetraAmalDateClose.Name = "GarmetraAmalDateClose"
        Me.GarmetraAmalDateClose.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.GarmetraAmalDateClose.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.GarmetraAmalDateClose.Properties.ReadOnly = True
        Me.GarmetraAmalDateClose.Size = New System.Drawing.Size(165, 22)
        Me.GarmetraAmalDateClose.TabIndex = 13
        Me.GarmetraAmalDateClose.TabStop = False
        Me.LabelControl14.Location = New System.Drawing.Point(178, 122)
        Me.LabelControl14.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl14.Name = "LabelControl14"
        Me.LabelControl14.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl14.TabIndex = 49
        Me.LabelControl14.Text = "تاريخ الـقفـل :"
        Me.LabelReminderDate.Location = New System.Drawing.Point(900, 177)
        Me.LabelReminderDate.Name = "LabelReminderDate"
        Me.LabelReminderDate.Size = New System.Drawing.Size(64, 13)
        Me.LabelReminderDate.TabIndex = 79
        Me.LabelReminderDate.Text = "تاريخ التذكير :"
        Me.ReminderDate.EditValue = Nothing
        Me.ReminderDate.EnterMoveNextControl = True
        Me.ReminderDate.Location = New System.Drawing.Point(624, 172)
        Me.ReminderDate.Name = "ReminderDate"
        Me.ReminderDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ReminderDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ReminderDate.Size = New System.Drawing.Size(270, 22)
        Me.ReminderDate.TabIndex = 77
        Me.ReminderDate.TabStop = False
        Me.ReminderDate.Tag = "تاريخ التذكير"
        Me.ReminderTime.EditValue = Nothing
        Me.ReminderTime.Location = New System.Drawing.Point(554, 172)
        Me.ReminderTime.Name = "ReminderTime"
        Me.ReminderTime.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.[True]
        Me.ReminderTime.Properties.Appearance.Options.UseTextOptions = True
        Me.ReminderTime.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReminderTime.Properties.Mask.EditMask = "HH:mm"
        Me.ReminderTime.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.ReminderTime.Properties.NullText = "الوقت"
        Me.ReminderTime.Size = New System.Drawing.Size(64, 22)
        Me.ReminderTime.TabIndex = 400
        Me.ReminderTime.TabStop = False
        Me.ReminderTime.Tag = "وقت التذكير"
        Me.ReminderTime.ToolTip = "وقت التذكير: بلا وقت يُنبَّه في التاسعة صباحًا، وبوقت يُنبَّه قبله بالدقائق المحد" &
            "دة في الإعدادات"
        Me.LabelReminderNote.Location = New System.Drawing.Point(459, 177)
        Me.LabelReminderNote.Name = "LabelReminderNote"
        Me.LabelReminderNote.Size = New System.Drawing.Size(75, 13)
        Me.LabelReminderNote.TabIndex = 80
        Me.LabelReminderNote.Text = "ملاحظة التذكير :"
        Me.LabelProject.Location = New System.Drawing.Point(457, 177)
        Me.LabelProject.Name = "LabelProject"
        Me.LabelProject.Size = New System.Drawing.Size(47, 13)
        Me.LabelProject.TabIndex = 90
        Me.LabelProject.Text = "المشروع :"
        Me.LabelProject.Visible = False
        Me.ProjectName.Location = New System.Drawing.Point(269, 172)
        Me.ProjectName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ProjectName.Name = "ProjectName"
        Me.ProjectName.Properties.Appearance.Options.UseTextOptions = True
        Me.ProjectName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ProjectName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ProjectName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis)})
        Me.ProjectName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ProjectName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ProjectName.Size = New System.Drawing.Size(184, 22)
        Me.ProjectName.TabIndex = 91
        Me.ProjectName.TabStop = False
        Me.ProjectName.ToolTip = "المشروع الذي يتبعه أمر العمل"
        Me.ProjectName.Visible = False
        Me.ProjectID.EnterMoveNextControl = True
        Me.ProjectID.Location = New System.Drawing.Point(441, 172)
        Me.ProjectID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ProjectID.Name = "ProjectID"
        Me.ProjectID.Properties.ReadOnly = True
        Me.ProjectID.Size = New System.Drawing.Size(12, 22)
        Me.ProjectID.TabIndex = 92
        Me.ProjectID.TabStop = False
        Me.ProjectID.Visible = False
        Me.ProjectItemID.EnterMoveNextControl = True
        Me.ProjectItemID.Location = New System.Drawing.Point(441, 172)
        Me.ProjectItemID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.ProjectItemID.Name = "ProjectItemID"
        Me.ProjectItemID.Properties.ReadOnly = True
        Me.ProjectItemID.Size = New System.Drawing.Size(12, 22)
        Me.ProjectItemID.TabIndex = 92
        Me.ProjectItemID.TabStop = False
        Me.ProjectItemID.Visible = False
        Me.ReminderNote.EditValue = ""
        Me.ReminderNote.Location = New System.Drawing.Point(7, 172)
        Me.ReminderNote.Name = "ReminderNote"
        Me.ReminderNote.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ReminderNote.Size = New System.Drawing.Size(446, 22)
        Me.ReminderNote.TabIndex = 78
        Me.ReminderNote.TabStop = False
        Me.ReminderNote.Tag = "ملاحظة التذكير"
        Me.DocumentNo.EnterMoveNextControl = True
        Me.DocumentNo.Location = New System.Drawing.Point(269, 63)
        Me.DocumentNo.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.DocumentNo.Name = "DocumentNo"
        Me.DocumentNo.Properties.Appearance.Options.UseTextOptions = True
        Me.DocumentNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DocumentNo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DocumentNo.Size = New System.Drawing.Size(184, 22)
        Me.DocumentNo.TabIndex = 8
        Me.DocumentNo.Tag = ""
        Me.LabelControl13.Location = New System.Drawing.Point(457, 68)
        Me.LabelControl13.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.LabelControl13.Name = "LabelControl13"
        Me.LabelControl13.Size = New System.Drawing.Size(78, 13)
        Me.LabelControl13.TabIndex = 37
        Me.LabelControl13.Text = "الرقم التسلسلي :"
        Me.GarmetraAmalDateFinish.EditValue = Nothing
        Me.GarmetraAmalDateFinish.EnterMoveNextControl = True
        Me.GarmetraAmalDateFinish.Location = New System.Drawing.Point(269, 117)
        Me.GarmetraAmalDateFinish.Name = "GarmetraAmalDateFinish"
        Me.GarmetraAmalDateFinish.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.GarmetraAmalDateFinish.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.GarmetraAmalDateFinish.Properties.ReadOnly = True
        Me.GarmetraAmalDateFinish.Size = New System.Drawing.Size(184, 22)
        Me.GarmetraAmalDateFinish.TabIndex = 12
        Me.GarmetraAmalDateFinish.TabStop = False
        Me.GarmetraAmalDateStart.EditValue = Nothing
        Me.GarmetraAmalDateStart.EnterMoveNextControl = True
        Me.GarmetraAmalDateStart.Location = New System.Drawing.Point(7, 91)
        Me.GarmetraAmalDateStart.Name = "GarmetraAmalDateStart"
        Me.GarmetraAmalDateStart.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.GarmetraAmalDateStart.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.GarmetraAmalDateStart.Size = New System.Drawing.Size(165, 22)
        Me.GarmetraAmalDateStart.TabIndex = 11
        Me.BtnPrev.Appearance.Options.UseFont = True
        Me.BtnPrev.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BtnPrev.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrev.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrev.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrev.Location = New System.Drawing.Point(869, 12)
        Me.BtnPrev.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnPrev.Name = "BtnPrev"
        Me.BtnPrev.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.BtnPrev.Size = New System.Drawing.Size(24, 17)
        Me.BtnPrev.TabIndex = 2
        Me.BtnPrev.TabStop = False
        Me.BtnPrev.ToolTip = "السابق (F5)"
        Me.BtnNext.Appearance.Options.UseFont = True
        Me.BtnNext.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BtnNext.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnNext.ImageOptions.SvgImage = CType(resources.GetObject("BtnNext.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNext.Location = New System.Drawing.Point(776, 12)
        Me.BtnNext.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnNext.Name = "BtnNext"
        Me.BtnNext.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[False]
        Me.BtnNext.Size = New System.Drawing.Size(24, 17)
        Me.BtnNext.TabIndex = 5
        Me.BtnNext.TabStop = False
        Me.BtnNext.ToolTip = "التالي (F4)"
        Me.GarmetraAmalID.EnterMoveNextControl = True
        Me.GarmetraAmalID.Location = New System.Drawing.Point(775, 9)
        Me.GarmetraAmalID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.GarmetraAmalID.Name = "GarmetraAmalID"
        Me.GarmetraAmalID.Properties.Appearance.Options.UseTextOptions = True
        Me.GarmetraAmalID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GarmetraAmalID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GarmetraAmalID.Properties.ReadOnly = True
        Me.GarmetraAmalID.Size = New System.Drawing.Size(119, 22)
        Me.GarmetraAmalID.TabIndex = 0
        Me.GarmetraAmalID.TabStop = False
        Me.GarmetraAmalID.Tag = "CLEAR"
        Me.GarmetraAmalID.ToolTip = "رقم العملية"
        Me.LabelControl12.Location = New System.Drawing.Point(899, 149)
        Me.LabelControl12.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Size = New System.Drawing.Size(70, 13)
        Me.LabelControl12.TabIndex = 51
        Me.LabelControl12.Text = "بيانات إضافية :"
        Me.GarmetraAmalTasnef.EnterMoveNextControl = True
        Me.GarmetraAmalTasnef.Location = New System.Drawing.Point(7, 36)
        Me.GarmetraAmalTasnef.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.GarmetraAmalTasnef.Name = "GarmetraAmalTasnef"
        Me.GarmetraAmalTasnef.Properties.Appearance.Options.UseTextOptions = True
        Me.GarmetraAmalTasnef.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GarmetraAmalTasnef.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GarmetraAmalTasnef.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.GarmetraAmalTasnef.Size = New System.Drawing.Size(165, 22)
        Me.GarmetraAmalTasnef.TabIndex = 7
        Me.GarmetraAmalTasnef.Tag = "*"
        Me.GarmetraAmalName.EnterMoveNextControl = True
        Me.GarmetraAmalName.Location = New System.Drawing.Point(554, 36)
        Me.GarmetraAmalName.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.GarmetraAmalName.Name = "GarmetraAmalName"
        Me.GarmetraAmalName.Size = New System.Drawing.Size(340, 22)
        Me.GarmetraAmalName.TabIndex = 0
        Me.GarmetraAmalName.Tag = "*"
        Me.TextEdit2.EditValue = "يـوم/ أيـام"
        Me.TextEdit2.Location = New System.Drawing.Point(269, 91)
        Me.TextEdit2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TextEdit2.Name = "TextEdit2"
        Me.TextEdit2.Properties.Appearance.Options.UseTextOptions = True
        Me.TextEdit2.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TextEdit2.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TextEdit2.Properties.ReadOnly = True
        Me.TextEdit2.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TextEdit2.Size = New System.Drawing.Size(53, 22)
        Me.TextEdit2.TabIndex = 44
        Me.TextEdit2.TabStop = False
        Me.TextEdit2.Tag = "CLEAR"
        Me.GarmetraAmalTime.EnterMoveNextControl = True
        Me.GarmetraAmalTime.Location = New System.Drawing.Point(323, 91)
        Me.GarmetraAmalTime.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.GarmetraAmalTime.Name = "GarmetraAmalTime"
        Me.GarmetraAmalTime.Properties.Appearance.Options.UseTextOptions = True
        Me.GarmetraAmalTime.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GarmetraAmalTime.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GarmetraAmalTime.Size = New System.Drawing.Size(130, 22)
        Me.GarmetraAmalTime.TabIndex = 10
        Me.GarmetraAmalTime.Tag = ""
        Me.LabelControl2.Location = New System.Drawing.Point(899, 41)
        Me.LabelControl2.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(70, 13)
        Me.LabelControl2.TabIndex = 10
        Me.LabelControl2.Text = "اسم أمر العمل :"
        Me.LabelControl6.Location = New System.Drawing.Point(457, 96)
        Me.LabelControl6.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(68, 13)
        Me.LabelControl6.TabIndex = 42
        Me.LabelControl6.Text = "الوقت المقدر :"
        Me.LabelControl1.Location = New System.Drawing.Point(899, 14)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(68, 13)
        Me.LabelControl1.TabIndex = 1
        Me.LabelControl1.Text = "رقم أمر العمل :"
        Me.LabelControl11.Location = New System.Drawing.Point(457, 122)
        Me.LabelControl11.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl11.Name = "LabelControl11"
        Me.LabelControl11.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl11.TabIndex = 47
        Me.LabelControl11.Text = "تاريخ النهاية :"
        Me.LabelControl10.Location = New System.Drawing.Point(178, 96)
        Me.LabelControl10.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl10.TabIndex = 45
        Me.LabelControl10.Text = "تاريخ البداية :"
        Me.GarmetraAmalState.EditValue = "أمر عمل معلق"
        Me.GarmetraAmalState.EnterMoveNextControl = True
        Me.GarmetraAmalState.Location = New System.Drawing.Point(269, 9)
        Me.GarmetraAmalState.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GarmetraAmalState.Name = "GarmetraAmalState"
        Me.GarmetraAmalState.Properties.Appearance.Options.UseFont = True
        Me.GarmetraAmalState.Properties.Appearance.Options.UseTextOptions = True
        Me.GarmetraAmalState.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GarmetraAmalState.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.GarmetraAmalState.Properties.Items.AddRange(New Object() {"أمر عمل معلق", "أمر عمل تحت الإنجاز", "أمر عمل مـنجز", "أمر عمل موقوف"})
        Me.GarmetraAmalState.Properties.MaxLength = 14
        Me.GarmetraAmalState.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.GarmetraAmalState.Size = New System.Drawing.Size(184, 22)
        Me.GarmetraAmalState.TabIndex = 4
        Me.GarmetraAmalState.TabStop = False
        Me.GarmetraAmalState.Tag = "index"
        Me.LabelControl8.Appearance.Options.UseFont = True
        Me.LabelControl8.Location = New System.Drawing.Point(457, 14)
        Me.LabelControl8.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(71, 13)
        Me.LabelControl8.TabIndex = 24
        Me.LabelControl8.Text = "حالة أمر العمل :"
        Me.DocumentDate.EditValue = Nothing
        Me.DocumentDate.EnterMoveNextControl = True
        Me.DocumentDate.Location = New System.Drawing.Point(606, 9)
        Me.DocumentDate.Name = "DocumentDate"
        Me.DocumentDate.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.DocumentDate.Properties.Appearance.Options.UseFont = True
        Me.DocumentDate.Properties.Appearance.Options.UseTextOptions = True
        Me.DocumentDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DocumentDate.Properties.DisplayFormat.FormatString = "dd/MM/yyyy"
        Me.DocumentDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DocumentDate.Properties.EditFormat.FormatString = "dd/MM/yyyy"
        Me.DocumentDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DocumentDate.Properties.Mask.EditMask = "dd/MM/yyyy"
        Me.DocumentDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.DocumentDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DocumentDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DocumentDate.Size = New System.Drawing.Size(85, 22)
        Me.DocumentDate.TabIndex = 2
        Me.DocumentDate.TabStop = False
        Me.LabelControl3.Location = New System.Drawing.Point(178, 41)
        Me.LabelControl3.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(86, 13)
        Me.LabelControl3.TabIndex = 27
        Me.LabelControl3.Text = "تصنيف أمر العمل :"
        Me.LabelControl7.Location = New System.Drawing.Point(697, 14)
        Me.LabelControl7.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(36, 13)
        Me.LabelControl7.TabIndex = 7
        Me.LabelControl7.Text = "التاريخ :"
        Me.LabelControl4.Location = New System.Drawing.Point(899, 68)
        Me.LabelControl4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(80, 13)
        Me.LabelControl4.TabIndex = 12
        Me.LabelControl4.Text = "وصف أمر العمل :"
        Me.TextEdit1.EnterMoveNextControl = True
        Me.TextEdit1.Location = New System.Drawing.Point(554, 9)
        Me.TextEdit1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TextEdit1.Name = "TextEdit1"
        Me.TextEdit1.Properties.Appearance.Options.UseTextOptions = True
        Me.TextEdit1.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TextEdit1.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TextEdit1.Properties.ReadOnly = True
        Me.TextEdit1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TextEdit1.Size = New System.Drawing.Size(51, 22)
        Me.TextEdit1.TabIndex = 9
        Me.TextEdit1.TabStop = False
        Me.TextEdit1.Tag = ""
        Me.AmarAmalWasf.EditValue = ""
        Me.AmarAmalWasf.Location = New System.Drawing.Point(554, 64)
        Me.AmarAmalWasf.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.AmarAmalWasf.Name = "AmarAmalWasf"
        Me.AmarAmalWasf.Properties.Appearance.Options.UseTextOptions = True
        Me.AmarAmalWasf.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AmarAmalWasf.Size = New System.Drawing.Size(340, 49)
        Me.AmarAmalWasf.TabIndex = 1
        Me.AmarAmalWasf.ToolTip = "شرح تفصيلي للعمل المطلوب، يتضمن الخطوات أو النتيجة النهائية المرجوة."
        Me.LabelControl5.Location = New System.Drawing.Point(457, 41)
        Me.LabelControl5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl5.TabIndex = 29
        Me.LabelControl5.Text = "اسم الحساب :"
        Me.TreeID.EnterMoveNextControl = True
        Me.TreeID.Location = New System.Drawing.Point(441, 36)
        Me.TreeID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID.Name = "TreeID"
        Me.TreeID.Properties.ReadOnly = True
        Me.TreeID.Size = New System.Drawing.Size(12, 22)
        Me.TreeID.TabIndex = 30
        Me.TreeID.TabStop = False
        Me.TreeID.ToolTip = "رقم العملية"
        Me.TreeID.Visible = False
        Me.BtnSearchFatora.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnSearchFatora.Appearance.Options.UseFont = True
        Me.BtnSearchFatora.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BtnSearchFatora.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSearchFatora.ImageOptions.SvgImage = CType(resources.GetObject("BtnSearchFatora.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSearchFatora.Location = New System.Drawing.Point(740, 4)
        Me.BtnSearchFatora.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnSearchFatora.Name = "BtnSearchFatora"
        Me.BtnSearchFatora.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnSearchFatora.Size = New System.Drawing.Size(32, 32)
        Me.BtnSearchFatora.TabIndex = 1
        Me.BtnSearchFatora.TabStop = False
        Me.BtnSearchFatora.ToolTip = "البحث عـن الفواتـيـر"
        Me.LabelControl27.Location = New System.Drawing.Point(178, 68)
        Me.LabelControl27.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl27.Name = "LabelControl27"
        Me.LabelControl27.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl27.TabIndex = 34
        Me.LabelControl27.Text = "مركز التكلفة :"
        Me.TreeCostID.EnterMoveNextControl = True
        Me.TreeCostID.Location = New System.Drawing.Point(160, 63)
        Me.TreeCostID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeCostID.Name = "TreeCostID"
        Me.TreeCostID.Properties.ReadOnly = True
        Me.TreeCostID.Size = New System.Drawing.Size(12, 22)
        Me.TreeCostID.TabIndex = 35
        Me.TreeCostID.TabStop = False
        Me.TreeCostID.ToolTip = "رقم العملية"
        Me.TreeCostID.Visible = False
        Me.TreeCostName.EnterMoveNextControl = True
        Me.TreeCostName.Location = New System.Drawing.Point(7, 63)
        Me.TreeCostName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeCostName.Name = "TreeCostName"
        Me.TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCostName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeCostName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis)})
        Me.TreeCostName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeCostName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeCostName.Size = New System.Drawing.Size(165, 22)
        Me.TreeCostName.TabIndex = 9
        Me.TreeCostName.Tag = ""
        Me.TreeName.EnterMoveNextControl = True
        Me.TreeName.Location = New System.Drawing.Point(315, 36)
        Me.TreeName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName.Name = "TreeName"
        Me.TreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis)})
        Me.TreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName.Size = New System.Drawing.Size(138, 22)
        Me.TreeName.TabIndex = 6
        Me.TreeName.Tag = ""
        Me.LabelBranch.Location = New System.Drawing.Point(708, 149)
        Me.LabelBranch.Name = "LabelBranch"
        Me.LabelBranch.Size = New System.Drawing.Size(32, 13)
        Me.LabelBranch.TabIndex = 190
        Me.LabelBranch.Text = "الفرع :"
        Me.LabelBranch.Visible = False
        Me.BranchName.Location = New System.Drawing.Point(554, 144)
        Me.BranchName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BranchName.Name = "BranchName"
        Me.BranchName.Properties.Appearance.Options.UseTextOptions = True
        Me.BranchName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BranchName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BranchName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis)})
        Me.BranchName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.BranchName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BranchName.Size = New System.Drawing.Size(150, 22)
        Me.BranchName.TabIndex = 191
        Me.BranchName.TabStop = False
        Me.BranchName.ToolTip = "فرع المستند: فرع الجلسة تلقائيًا، ويُغيَّر بصلاحية «تغيير فرع المستند»"
        Me.BranchName.Visible = False
        Me.BranchID.EnterMoveNextControl = True
        Me.BranchID.Location = New System.Drawing.Point(692, 144)
        Me.BranchID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.BranchID.Name = "BranchID"
        Me.BranchID.Properties.ReadOnly = True
        Me.BranchID.Size = New System.Drawing.Size(12, 22)
        Me.BranchID.TabIndex = 192
        Me.BranchID.TabStop = False
        Me.BranchID.Visible = False
        Me.AmarAmalNote.EnterMoveNextControl = True
        Me.AmarAmalNote.Location = New System.Drawing.Point(554, 144)
        Me.AmarAmalNote.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.AmarAmalNote.Name = "AmarAmalNote"
        Me.AmarAmalNote.Size = New System.Drawing.Size(340, 22)
        Me.AmarAmalNote.TabIndex = 3
        Me.AmarAmalNote.Tag = ""
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.BarFatoraEstelam, Me.BarFatoraEntaj, Me.BarFatoraSarf, Me.BarGarmetraAmalTahmeel, Me.BarFatoraTemp, Me.BarGarmetraAmalClose, Me.BarAmalCost})
        Me.BarManager1.MaxItemId = 12
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Manager = Me.BarManager1
        Me.barDockControlTop.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.barDockControlTop.Size = New System.Drawing.Size(1003, 0)
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 640)
        Me.barDockControlBottom.Manager = Me.BarManager1
        Me.barDockControlBottom.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.barDockControlBottom.Size = New System.Drawing.Size(1003, 0)
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Manager = Me.BarManager1
        Me.barDockControlLeft.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 640)
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(1003, 0)
        Me.barDockControlRight.Manager = Me.BarManager1
        Me.barDockControlRight.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 640)
        Me.BarFatoraEstelam.Caption = "إذن استلام"
        Me.BarFatoraEstelam.Id = 0
        Me.BarFatoraEstelam.ImageOptions.SvgImage = CType(resources.GetObject("BarFatoraEstelam.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarFatoraEstelam.Name = "BarFatoraEstelam"
        Me.BarFatoraEntaj.Caption = "فاتورة تصنيع"
        Me.BarFatoraEntaj.Id = 1
        Me.BarFatoraEntaj.ImageOptions.SvgImage = CType(resources.GetObject("BarFatoraEntaj.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarFatoraEntaj.Name = "BarFatoraEntaj"
        Me.BarFatoraSarf.Caption = "إذن صرف"
        Me.BarFatoraSarf.Id = 6
        Me.BarFatoraSarf.ImageOptions.SvgImage = CType(resources.GetObject("BarFatoraSarf.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarFatoraSarf.Name = "BarFatoraSarf"
        Me.BarGarmetraAmalTahmeel.Caption = "تحمل أمر العمل بتكلفة الصنع الإضافية"
        Me.BarGarmetraAmalTahmeel.Id = 8
        Me.BarGarmetraAmalTahmeel.ImageOptions.SvgImage = CType(resources.GetObject("BarGarmetraAmalTahmeel.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarGarmetraAmalTahmeel.Name = "BarGarmetraAmalTahmeel"
        Me.BarFatoraTemp.Caption = "الفاتورة المبدئية"
        Me.BarFatoraTemp.Id = 9
        Me.BarFatoraTemp.ImageOptions.SvgImage = CType(resources.GetObject("BarFatoraTemp.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarFatoraTemp.Name = "BarFatoraTemp"
        Me.BarGarmetraAmalClose.Caption = "إنجاز وتسليم أمر العمل"
        Me.BarGarmetraAmalClose.Id = 10
        Me.BarGarmetraAmalClose.ImageOptions.SvgImage = CType(resources.GetObject("BarGarmetraAmalClose.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarGarmetraAmalClose.Name = "BarGarmetraAmalClose"
        Me.BarAmalCost.Caption = "تحميل قيمة تكلفة العمـل"
        Me.BarAmalCost.Id = 11
        Me.BarAmalCost.ImageOptions.SvgImage = CType(resources.GetObject("BarAmalCost.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarAmalCost.Name = "BarAmalCost"
        Me.PopupMenu1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.BarFatoraSarf, True), New DevExpress.XtraBars.LinkPersistInfo(Me.BarFatoraEstelam), New DevExpress.XtraBars.LinkPersistInfo(Me.BarFatoraEntaj), New DevExpress.XtraBars.LinkPersistInfo(Me.BarFatoraTemp), New DevExpress.XtraBars.LinkPersistInfo(Me.BarGarmetraAmalTahmeel, True), New DevExpress.XtraBars.LinkPersistInfo(Me.BarAmalCost), New DevExpress.XtraBars.LinkPersistInfo(Me.BarGarmetraAmalClose)})
        Me.PopupMenu1.Manager = Me.BarManager1
        Me.PopupMenu1.Name = "PopupMenu1"
        Me.XtraTabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabControl1.Location = New System.Drawing.Point(0, 0)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.XtraTabPageGarmetraAmal
        Me.XtraTabControl1.Size = New System.Drawing.Size(1003, 640)
        Me.XtraTabControl1.TabIndex = 0
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPageGarmetraAmal, Me.XtraTabPageAmalCost})
        Me.XtraTabControl1.TabStop = False
        Me.XtraTabPageGarmetraAmal.Controls.Add(Me.GroupControl1)
        Me.XtraTabPageGarmetraAmal.ImageOptions.SvgImage = LoadSvg(resources, "TabWorkOrderSvg")
        Me.XtraTabPageGarmetraAmal.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.XtraTabPageGarmetraAmal.Name = "XtraTabPageGarmetraAmal"
        Me.XtraTabPageGarmetraAmal.Size = New System.Drawing.Size(1001, 614)
        Me.XtraTabPageGarmetraAmal.Text = "بطاقة أمر عمـل"
        Me.XtraTabPageAmalCost.Controls.Add(Me.GridControl2)
        Me.XtraTabPageAmalCost.Controls.Add(Me.GroupControl4)
        Me.XtraTabPageAmalCost.ImageOptions.SvgImage = LoadSvg(resources, "TabWorkCostSvg")
        Me.XtraTabPageAmalCost.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.XtraTabPageAmalCost.Name = "XtraTabPageAmalCost"
        Me.XtraTabPageAmalCost.Size = New System.Drawing.Size(1001, 614)
        Me.XtraTabPageAmalCost.Text = "تـكلـفـة العمـل"
        Me.GridControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl2.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl2.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl2.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl2.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl2.Location = New System.Drawing.Point(0, 103)
        Me.GridControl2.MainView = Me.GridView2
        Me.GridControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl2.Name = "GridControl2"
        Me.GridControl2.Size = New System.Drawing.Size(1001, 511)
        Me.GridControl2.TabIndex = 1
        Me.GridControl2.TabStop = False
        Me.GridControl2.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView2})
        Me.GridView2.Appearance.Row.Options.UseTextOptions = True
        Me.GridView2.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.AppearancePrint.Row.Options.UseTextOptions = True
        Me.GridView2.AppearancePrint.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView2.AppearancePrint.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView2.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colIDNumber, Me.colAmalTreeID, Me.colTreeParentID, Me.colTreeNum, Me.colTreeNumDoted, Me.colAmalTreeName, Me.colTreeParentName, Me.colAmalQema, Me.colAmalNote})
        Me.GridView2.CustomizationFormBounds = New System.Drawing.Rectangle(0, 418, 0, 243)
        Me.GridView2.DetailHeight = 267
        Me.GridView2.FixedLineWidth = 1
        Me.GridView2.GridControl = Me.GridControl2
        Me.GridView2.GroupFormat = "[#image]{1} {2}"
        Me.GridView2.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView2.Name = "GridView2"
        Me.GridView2.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView2.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView2.OptionsBehavior.ReadOnly = True
        Me.GridView2.OptionsFind.FindNullPrompt = "أدخل رقـم أو اسـم الـحسـاب للـبـحـث..."
        Me.GridView2.OptionsView.EnableAppearanceEvenRow = True
        Me.GridView2.OptionsView.ShowAutoFilterRow = True
        Me.GridView2.OptionsView.ShowGroupPanel = False
        Me.colIDNumber.Caption = "IDNumber"
        Me.colIDNumber.FieldName = "IDNumber"
        Me.colIDNumber.Name = "colIDNumber"
        Me.colIDNumber.OptionsColumn.AllowFocus = False
        Me.colIDNumber.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colIDNumber.OptionsColumn.AllowMove = False
        Me.colIDNumber.OptionsColumn.AllowShowHide = False
        Me.colIDNumber.OptionsColumn.ReadOnly = True
        Me.colAmalTreeID.AppearanceCell.Options.UseTextOptions = True
        Me.colAmalTreeID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAmalTreeID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAmalTreeID.AppearanceHeader.Options.UseTextOptions = True
        Me.colAmalTreeID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAmalTreeID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAmalTreeID.FieldName = "TreeID"
        Me.colAmalTreeID.MinWidth = 16
        Me.colAmalTreeID.Name = "colAmalTreeID"
        Me.colAmalTreeID.OptionsColumn.AllowFocus = False
        Me.colAmalTreeID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colAmalTreeID.OptionsColumn.AllowMove = False
        Me.colAmalTreeID.OptionsColumn.AllowShowHide = False
        Me.colAmalTreeID.OptionsColumn.ReadOnly = True
        Me.colAmalTreeID.Width = 64
        Me.colTreeParentID.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeParentID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeParentID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeParentID.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeParentID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeParentID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeParentID.FieldName = "TreeParentID"
        Me.colTreeParentID.MinWidth = 16
        Me.colTreeParentID.Name = "colTreeParentID"
        Me.colTreeParentID.OptionsColumn.AllowFocus = False
        Me.colTreeParentID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeParentID.OptionsColumn.AllowMove = False
        Me.colTreeParentID.OptionsColumn.AllowShowHide = False
        Me.colTreeParentID.OptionsColumn.ReadOnly = True
        Me.colTreeParentID.Width = 37
        Me.colTreeNum.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeNum.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeNum.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeNum.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeNum.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeNum.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeNum.Caption = "رقـم الـحسـاب"
        Me.colTreeNum.FieldName = "TreeNum"
        Me.colTreeNum.MaxWidth = 80
        Me.colTreeNum.MinWidth = 80
        Me.colTreeNum.Name = "colTreeNum"
        Me.colTreeNum.OptionsColumn.AllowFocus = False
        Me.colTreeNum.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeNum.OptionsColumn.AllowMove = False
        Me.colTreeNum.OptionsColumn.AllowShowHide = False
        Me.colTreeNum.OptionsColumn.ReadOnly = True
        Me.colTreeNum.Visible = True
        Me.colTreeNum.VisibleIndex = 0
        Me.colTreeNum.Width = 80
        Me.colTreeNumDoted.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeNumDoted.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeNumDoted.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeNumDoted.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeNumDoted.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeNumDoted.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeNumDoted.FieldName = "TreeNumDoted"
        Me.colTreeNumDoted.MinWidth = 17
        Me.colTreeNumDoted.Name = "colTreeNumDoted"
        Me.colTreeNumDoted.OptionsColumn.AllowFocus = False
        Me.colTreeNumDoted.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeNumDoted.OptionsColumn.AllowMove = False
        Me.colTreeNumDoted.OptionsColumn.AllowShowHide = False
        Me.colTreeNumDoted.OptionsColumn.ReadOnly = True
        Me.colTreeNumDoted.Width = 81
        Me.colAmalTreeName.AppearanceCell.Options.UseTextOptions = True
        Me.colAmalTreeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAmalTreeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAmalTreeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colAmalTreeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAmalTreeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAmalTreeName.Caption = "اسـم الـحسـاب"
        Me.colAmalTreeName.FieldName = "TreeName"
        Me.colAmalTreeName.MinWidth = 16
        Me.colAmalTreeName.Name = "colAmalTreeName"
        Me.colAmalTreeName.OptionsColumn.AllowFocus = False
        Me.colAmalTreeName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colAmalTreeName.OptionsColumn.AllowMove = False
        Me.colAmalTreeName.OptionsColumn.AllowShowHide = False
        Me.colAmalTreeName.OptionsColumn.ReadOnly = True
        Me.colAmalTreeName.Visible = True
        Me.colAmalTreeName.VisibleIndex = 2
        Me.colAmalTreeName.Width = 203
        Me.colTreeParentName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeParentName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeParentName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeParentName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeParentName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeParentName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeParentName.Caption = "الحساب الرئيسي"
        Me.colTreeParentName.FieldName = "TreeParentName"
        Me.colTreeParentName.MinWidth = 110
        Me.colTreeParentName.Name = "colTreeParentName"
        Me.colTreeParentName.OptionsColumn.AllowFocus = False
        Me.colTreeParentName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeParentName.OptionsColumn.AllowMove = False
        Me.colTreeParentName.OptionsColumn.AllowShowHide = False
        Me.colTreeParentName.OptionsColumn.ReadOnly = True
        Me.colTreeParentName.Visible = True
        Me.colTreeParentName.VisibleIndex = 1
        Me.colTreeParentName.Width = 181
        Me.colAmalQema.AppearanceCell.Options.UseTextOptions = True
        Me.colAmalQema.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAmalQema.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAmalQema.AppearanceHeader.Options.UseTextOptions = True
        Me.colAmalQema.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAmalQema.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAmalQema.Caption = "القيـمة"
        Me.colAmalQema.FieldName = "AmalQema"
        Me.colAmalQema.Name = "colAmalQema"
        Me.colAmalQema.OptionsColumn.AllowFocus = False
        Me.colAmalQema.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colAmalQema.OptionsColumn.AllowMove = False
        Me.colAmalQema.OptionsColumn.AllowShowHide = False
        Me.colAmalQema.OptionsColumn.ReadOnly = True
        Me.colAmalQema.Visible = True
        Me.colAmalQema.VisibleIndex = 3
        Me.colAmalQema.Width = 163
        Me.colAmalNote.AppearanceCell.Options.UseTextOptions = True
        Me.colAmalNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAmalNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAmalNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colAmalNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAmalNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAmalNote.Caption = "البــيـــان"
        Me.colAmalNote.FieldName = "AmalNote"
        Me.colAmalNote.MinWidth = 250
        Me.colAmalNote.Name = "colAmalNote"
        Me.colAmalNote.OptionsColumn.AllowFocus = False
        Me.colAmalNote.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colAmalNote.OptionsColumn.AllowMove = False
        Me.colAmalNote.OptionsColumn.AllowShowHide = False
        Me.colAmalNote.OptionsColumn.ReadOnly = True
        Me.colAmalNote.Visible = True
        Me.colAmalNote.VisibleIndex = 4
        Me.colAmalNote.Width = 250
        Me.GroupControl4.Controls.Add(Me.GroupAmalCost)
        Me.GroupControl4.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl4.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl4.Name = "GroupControl4"
        Me.GroupControl4.Size = New System.Drawing.Size(1001, 103)
        Me.GroupControl4.TabIndex = 0
        Me.GroupControl4.Text = "بيانات أمر العمل"
        Me.GroupAmalCost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupAmalCost.Controls.Add(Me.BtnRemoveAmalCost)
        Me.GroupAmalCost.Controls.Add(Me.BtnAddAmalCost)
        Me.GroupAmalCost.Controls.Add(Me.AmalQema)
        Me.GroupAmalCost.Controls.Add(Me.LabelControl22)
        Me.GroupAmalCost.Controls.Add(Me.AmalNote)
        Me.GroupAmalCost.Controls.Add(Me.LabelControl23)
        Me.GroupAmalCost.Controls.Add(Me.LabelControl24)
        Me.GroupAmalCost.Controls.Add(Me.IDNumber)
        Me.GroupAmalCost.Controls.Add(Me.AmalTreeID)
        Me.GroupAmalCost.Controls.Add(Me.AmalTreeName)
        Me.GroupAmalCost.Controls.Add(Me.GarmetraAmalName_2)
        Me.GroupAmalCost.Controls.Add(Me.LabelControl35)
        Me.GroupAmalCost.Controls.Add(Me.LabelControl43)
        Me.GroupAmalCost.Controls.Add(Me.AmarAmalWasf_2)
        Me.GroupAmalCost.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupAmalCost.Location = New System.Drawing.Point(3, 22)
        Me.GroupAmalCost.Name = "GroupAmalCost"
        Me.GroupAmalCost.ShowCaption = False
        Me.GroupAmalCost.Size = New System.Drawing.Size(996, 79)
        Me.GroupAmalCost.TabIndex = 0
        Me.BtnRemoveAmalCost.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnRemoveAmalCost.Appearance.Options.UseFont = True
        Me.BtnRemoveAmalCost.ImageOptions.Image = CType(resources.GetObject("BtnRemoveAmalCost.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnRemoveAmalCost.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnRemoveAmalCost.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnRemoveAmalCost.Location = New System.Drawing.Point(12, 41)
        Me.BtnRemoveAmalCost.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnRemoveAmalCost.Name = "BtnRemoveAmalCost"
        Me.BtnRemoveAmalCost.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRemoveAmalCost.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnRemoveAmalCost.Size = New System.Drawing.Size(22, 22)
        Me.BtnRemoveAmalCost.TabIndex = 0
        Me.BtnRemoveAmalCost.TabStop = False
        Me.BtnRemoveAmalCost.ToolTip = "مسح بيانات المنتج"
        Me.BtnAddAmalCost.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAddAmalCost.Appearance.Options.UseFont = True
        Me.BtnAddAmalCost.ImageOptions.Image = CType(resources.GetObject("BtnAddAmalCost.ImageOptions.Image"), System.Drawing.Image)
    End Sub

End Class
