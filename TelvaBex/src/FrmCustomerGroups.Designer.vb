<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCustomerGroups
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCustomerGroups))
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl3 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.CustomerEstehqaqDay = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl15 = New DevExpress.XtraEditors.LabelControl()
        Me.CustomerMaxMelsavel = New DevExpress.XtraEditors.TextEdit()
        Me.FatoraSarType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.FatoraAddSarNisba = New DevExpress.XtraEditors.TextEdit()
        Me.CustomerGroupID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.CustomerGroupName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnRemoveTreeFromGroup = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAddTreeToGroup = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupInVisibleField = New DevExpress.XtraEditors.GroupControl()
        Me.Del = New DevExpress.XtraEditors.LabelControl()
        Me.SaveUser = New DevExpress.XtraEditors.LabelControl()
        Me.SaveTime = New DevExpress.XtraEditors.LabelControl()
        Me.SaveDate = New DevExpress.XtraEditors.LabelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupControl4 = New DevExpress.XtraEditors.GroupControl()
        Me.SaveStatus = New TelvaBex.SilaSaveStatusBar()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colTreeID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeParentID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeNum = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeNumDoted = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeLevel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeMelsavel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeParentName = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl3.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.CustomerEstehqaqDay.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CustomerMaxMelsavel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FatoraSarType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FatoraAddSarNisba.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CustomerGroupID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CustomerGroupName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupInVisibleField.SuspendLayout()
        CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl4.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.GroupControl3)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl1.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(706, 195)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "بيانات مجموعة العملاء"
        '
        'GroupControl3
        '
        Me.GroupControl3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupControl3.Controls.Add(Me.GroupControl2)
        Me.GroupControl3.Controls.Add(Me.CustomerGroupID)
        Me.GroupControl3.Controls.Add(Me.LabelControl2)
        Me.GroupControl3.Controls.Add(Me.LabelControl1)
        Me.GroupControl3.Controls.Add(Me.CustomerGroupName)
        Me.GroupControl3.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupControl3.Location = New System.Drawing.Point(-75, 22)
        Me.GroupControl3.Name = "GroupControl3"
        Me.GroupControl3.Size = New System.Drawing.Size(779, 171)
        Me.GroupControl3.TabIndex = 5
        Me.GroupControl3.Text = "بيانات الإيـصـال"
        '
        'GroupControl2
        '
        Me.GroupControl2.Controls.Add(Me.LabelControl3)
        Me.GroupControl2.Controls.Add(Me.CustomerEstehqaqDay)
        Me.GroupControl2.Controls.Add(Me.LabelControl15)
        Me.GroupControl2.Controls.Add(Me.CustomerMaxMelsavel)
        Me.GroupControl2.Controls.Add(Me.FatoraSarType)
        Me.GroupControl2.Controls.Add(Me.LabelControl7)
        Me.GroupControl2.Controls.Add(Me.LabelControl5)
        Me.GroupControl2.Controls.Add(Me.FatoraAddSarNisba)
        Me.GroupControl2.Location = New System.Drawing.Point(79, 69)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(697, 99)
        Me.GroupControl2.TabIndex = 4
        Me.GroupControl2.Text = "إعدادات المجموعة"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(75, 33)
        Me.LabelControl3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(71, 13)
        Me.LabelControl3.TabIndex = 24
        Me.LabelControl3.Text = "أيام الإستحقاق :"
        '
        'CustomerEstehqaqDay
        '
        Me.CustomerEstehqaqDay.EnterMoveNextControl = True
        Me.CustomerEstehqaqDay.Location = New System.Drawing.Point(3, 28)
        Me.CustomerEstehqaqDay.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CustomerEstehqaqDay.Name = "CustomerEstehqaqDay"
        Me.CustomerEstehqaqDay.Properties.Appearance.Options.UseTextOptions = True
        Me.CustomerEstehqaqDay.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CustomerEstehqaqDay.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CustomerEstehqaqDay.Size = New System.Drawing.Size(66, 22)
        Me.CustomerEstehqaqDay.TabIndex = 25
        '
        'LabelControl15
        '
        Me.LabelControl15.Location = New System.Drawing.Point(276, 33)
        Me.LabelControl15.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl15.Name = "LabelControl15"
        Me.LabelControl15.Size = New System.Drawing.Size(68, 13)
        Me.LabelControl15.TabIndex = 22
        Me.LabelControl15.Text = "سقف التعامل :"
        '
        'CustomerMaxMelsavel
        '
        Me.CustomerMaxMelsavel.EnterMoveNextControl = True
        Me.CustomerMaxMelsavel.Location = New System.Drawing.Point(152, 28)
        Me.CustomerMaxMelsavel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.CustomerMaxMelsavel.Name = "CustomerMaxMelsavel"
        Me.CustomerMaxMelsavel.Properties.Appearance.Options.UseTextOptions = True
        Me.CustomerMaxMelsavel.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CustomerMaxMelsavel.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CustomerMaxMelsavel.Size = New System.Drawing.Size(118, 22)
        Me.CustomerMaxMelsavel.TabIndex = 23
        '
        'FatoraSarType
        '
        Me.FatoraSarType.EditValue = ""
        Me.FatoraSarType.EnterMoveNextControl = True
        Me.FatoraSarType.Location = New System.Drawing.Point(484, 28)
        Me.FatoraSarType.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.FatoraSarType.Name = "FatoraSarType"
        Me.FatoraSarType.Properties.Appearance.Options.UseTextOptions = True
        Me.FatoraSarType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FatoraSarType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FatoraSarType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FatoraSarType.Properties.Items.AddRange(New Object() {"السعر الأول", "السعر الثاني", "سعر التكلفة", "أخر سعر بيع"})
        Me.FatoraSarType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.FatoraSarType.Size = New System.Drawing.Size(105, 22)
        Me.FatoraSarType.TabIndex = 1
        Me.FatoraSarType.TabStop = False
        Me.FatoraSarType.Tag = "index"
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(414, 33)
        Me.LabelControl7.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(64, 13)
        Me.LabelControl7.TabIndex = 2
        Me.LabelControl7.Text = "نسبة الزيادة :"
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(595, 33)
        Me.LabelControl5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(60, 13)
        Me.LabelControl5.TabIndex = 0
        Me.LabelControl5.Text = "نوع الإدخـال :"
        '
        'FatoraAddSarNisba
        '
        Me.FatoraAddSarNisba.EditValue = "0 %"
        Me.FatoraAddSarNisba.Location = New System.Drawing.Point(351, 28)
        Me.FatoraAddSarNisba.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.FatoraAddSarNisba.Name = "FatoraAddSarNisba"
        Me.FatoraAddSarNisba.Properties.Appearance.Options.UseTextOptions = True
        Me.FatoraAddSarNisba.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FatoraAddSarNisba.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.FatoraAddSarNisba.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.FatoraAddSarNisba.Properties.MaxLength = 50
        Me.FatoraAddSarNisba.Properties.ReadOnly = True
        Me.FatoraAddSarNisba.Size = New System.Drawing.Size(57, 22)
        Me.FatoraAddSarNisba.TabIndex = 3
        Me.FatoraAddSarNisba.TabStop = False
        Me.FatoraAddSarNisba.ToolTip = "إضـافة نسبـة فـوق السـعر المحدد في نوع الإدخـال"
        '
        'CustomerGroupID
        '
        Me.CustomerGroupID.EnterMoveNextControl = True
        Me.CustomerGroupID.Location = New System.Drawing.Point(563, 11)
        Me.CustomerGroupID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.CustomerGroupID.Name = "CustomerGroupID"
        Me.CustomerGroupID.Properties.ReadOnly = True
        Me.CustomerGroupID.Size = New System.Drawing.Size(105, 22)
        Me.CustomerGroupID.TabIndex = 1
        Me.CustomerGroupID.TabStop = False
        Me.CustomerGroupID.ToolTip = "رقم العملية"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(673, 45)
        Me.LabelControl2.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(97, 13)
        Me.LabelControl2.TabIndex = 2
        Me.LabelControl2.Text = "اسم مجموعة العملاء :"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(673, 16)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(95, 13)
        Me.LabelControl1.TabIndex = 0
        Me.LabelControl1.Text = "رقم مجموعة العملاء :"
        '
        'CustomerGroupName
        '
        Me.CustomerGroupName.EnterMoveNextControl = True
        Me.CustomerGroupName.Location = New System.Drawing.Point(82, 40)
        Me.CustomerGroupName.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.CustomerGroupName.Name = "CustomerGroupName"
        Me.CustomerGroupName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CustomerGroupName.Size = New System.Drawing.Size(586, 22)
        Me.CustomerGroupName.TabIndex = 3
        Me.CustomerGroupName.Tag = "*"
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnRemoveTreeFromGroup)
        Me.PanelControl1.Controls.Add(Me.BtnAddTreeToGroup)
        Me.PanelControl1.Controls.Add(Me.GroupInVisibleField)
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnDelete)
        Me.PanelControl1.Controls.Add(Me.BtnSave)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 499)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(706, 45)
        Me.PanelControl1.TabIndex = 4
        '
        'BtnRemoveTreeFromGroup
        '
        Me.BtnRemoveTreeFromGroup.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnRemoveTreeFromGroup.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnRemoveTreeFromGroup.ImageOptions.SvgImage = CType(resources.GetObject("BtnRemoveTreeFromGroup.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnRemoveTreeFromGroup.Location = New System.Drawing.Point(398, 2)
        Me.BtnRemoveTreeFromGroup.Name = "BtnRemoveTreeFromGroup"
        Me.BtnRemoveTreeFromGroup.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRemoveTreeFromGroup.Size = New System.Drawing.Size(51, 41)
        Me.BtnRemoveTreeFromGroup.TabIndex = 7
        Me.BtnRemoveTreeFromGroup.TabStop = False
        Me.BtnRemoveTreeFromGroup.ToolTip = "إزالة حساب"
        '
        'BtnAddTreeToGroup
        '
        Me.BtnAddTreeToGroup.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnAddTreeToGroup.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnAddTreeToGroup.ImageOptions.SvgImage = CType(resources.GetObject("BtnAddTreeToGroup.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnAddTreeToGroup.Location = New System.Drawing.Point(449, 2)
        Me.BtnAddTreeToGroup.Name = "BtnAddTreeToGroup"
        Me.BtnAddTreeToGroup.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAddTreeToGroup.Size = New System.Drawing.Size(51, 41)
        Me.BtnAddTreeToGroup.TabIndex = 6
        Me.BtnAddTreeToGroup.TabStop = False
        Me.BtnAddTreeToGroup.ToolTip = "إضافة حساب"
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
        Me.BtnPrint.Location = New System.Drawing.Point(500, 2)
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
        Me.BtnNew.Location = New System.Drawing.Point(551, 2)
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
        Me.BtnDelete.Location = New System.Drawing.Point(602, 2)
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
        Me.BtnSave.Location = New System.Drawing.Point(653, 2)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnSave.TabIndex = 0
        Me.BtnSave.ToolTip = "تخزين (F10)"
        '
        'GroupControl4
        '
        Me.GroupControl4.Controls.Add(Me.GridControl1)
        Me.GroupControl4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl4.Location = New System.Drawing.Point(0, 195)
        Me.GroupControl4.Name = "GroupControl4"
        Me.GroupControl4.Size = New System.Drawing.Size(706, 304)
        Me.GroupControl4.TabIndex = 5
        Me.GroupControl4.Text = "أسماء الحسابات"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Location = New System.Drawing.Point(2, 22)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(702, 280)
        Me.GridControl1.TabIndex = 69
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.Row.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colTreeID, Me.colTreeParentID, Me.colTreeNum, Me.colTreeNumDoted, Me.colTreeName, Me.colTreeType, Me.colTreeLevel, Me.colTreeMelsavel, Me.colTreeParentName})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(0, 418, 0, 243)
        Me.GridView1.DetailHeight = 267
        Me.GridView1.FixedLineWidth = 1
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.GroupFormat = "[#image]{1} {2}"
        Me.GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.ReadOnly = True
        Me.GridView1.OptionsFind.FindNullPrompt = "أدخل رقـم أو اسـم الـحسـاب للـبـحـث..."
        Me.GridView1.OptionsView.EnableAppearanceEvenRow = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'colTreeID
        '
        Me.colTreeID.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID.FieldName = "TreeID"
        Me.colTreeID.MinWidth = 16
        Me.colTreeID.Name = "colTreeID"
        Me.colTreeID.OptionsColumn.AllowFocus = False
        Me.colTreeID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeID.OptionsColumn.AllowMove = False
        Me.colTreeID.OptionsColumn.AllowShowHide = False
        Me.colTreeID.OptionsColumn.ReadOnly = True
        Me.colTreeID.Width = 64
        '
        'colTreeParentID
        '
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
        '
        'colTreeNum
        '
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
        '
        'colTreeNumDoted
        '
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
        '
        'colTreeName
        '
        Me.colTreeName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName.Caption = "اسـم الـحسـاب"
        Me.colTreeName.FieldName = "TreeName"
        Me.colTreeName.MinWidth = 16
        Me.colTreeName.Name = "colTreeName"
        Me.colTreeName.OptionsColumn.AllowFocus = False
        Me.colTreeName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeName.OptionsColumn.AllowMove = False
        Me.colTreeName.OptionsColumn.AllowShowHide = False
        Me.colTreeName.OptionsColumn.ReadOnly = True
        Me.colTreeName.Visible = True
        Me.colTreeName.VisibleIndex = 3
        Me.colTreeName.Width = 308
        '
        'colTreeType
        '
        Me.colTreeType.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeType.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeType.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeType.Caption = "نـوع الـحسـاب"
        Me.colTreeType.FieldName = "TreeType"
        Me.colTreeType.MinWidth = 80
        Me.colTreeType.Name = "colTreeType"
        Me.colTreeType.OptionsColumn.AllowFocus = False
        Me.colTreeType.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeType.OptionsColumn.AllowMove = False
        Me.colTreeType.OptionsColumn.AllowShowHide = False
        Me.colTreeType.OptionsColumn.ReadOnly = True
        Me.colTreeType.Visible = True
        Me.colTreeType.VisibleIndex = 1
        Me.colTreeType.Width = 80
        '
        'colTreeLevel
        '
        Me.colTreeLevel.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeLevel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeLevel.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeLevel.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeLevel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeLevel.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeLevel.FieldName = "TreeLevel"
        Me.colTreeLevel.MinWidth = 17
        Me.colTreeLevel.Name = "colTreeLevel"
        Me.colTreeLevel.OptionsColumn.AllowFocus = False
        Me.colTreeLevel.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeLevel.OptionsColumn.AllowMove = False
        Me.colTreeLevel.OptionsColumn.AllowShowHide = False
        Me.colTreeLevel.OptionsColumn.ReadOnly = True
        Me.colTreeLevel.Width = 64
        '
        'colTreeMelsavel
        '
        Me.colTreeMelsavel.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeMelsavel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeMelsavel.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeMelsavel.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeMelsavel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeMelsavel.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeMelsavel.Caption = "الرصيد"
        Me.colTreeMelsavel.FieldName = "TreeMelsavel"
        Me.colTreeMelsavel.MinWidth = 110
        Me.colTreeMelsavel.Name = "colTreeMelsavel"
        Me.colTreeMelsavel.OptionsColumn.AllowFocus = False
        Me.colTreeMelsavel.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeMelsavel.OptionsColumn.AllowMove = False
        Me.colTreeMelsavel.OptionsColumn.AllowShowHide = False
        Me.colTreeMelsavel.OptionsColumn.ReadOnly = True
        Me.colTreeMelsavel.Width = 110
        '
        'colTreeParentName
        '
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
        Me.colTreeParentName.VisibleIndex = 2
        Me.colTreeParentName.Width = 110
        '
        'FrmCustomerGroups
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(706, 544)
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.RecordIdControlName = "CustomerGroupID"
        Me.SaveStatus.RecordTitleControlName = "CustomerGroupName"
        Me.SaveStatus.TrackedInputControlNames = "CustomerGroupName;CustomerMaxMelsavel;CustomerEstehqaqDay;FatoraSarType;FatoraAddSarNisba"
        Me.Controls.Add(Me.GroupControl4)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.PanelControl1)
        Me.Controls.Add(Me.GroupControl1)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmCustomerGroups"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "الحسابات"
        Me.Text = "مجموعات العملاء"
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl3.ResumeLayout(False)
        Me.GroupControl3.PerformLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.CustomerEstehqaqDay.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CustomerMaxMelsavel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FatoraSarType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FatoraAddSarNisba.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CustomerGroupID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CustomerGroupName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupInVisibleField.ResumeLayout(False)
        Me.GroupInVisibleField.PerformLayout()
        CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl4.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents CustomerGroupID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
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
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FatoraAddSarNisba As DevExpress.XtraEditors.TextEdit
    Friend WithEvents FatoraSarType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupControl3 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupControl4 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colTreeID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeParentID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeNum As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeNumDoted As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeLevel As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeMelsavel As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeParentName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents CustomerGroupName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BtnRemoveTreeFromGroup As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAddTreeToGroup As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl15 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CustomerMaxMelsavel As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CustomerEstehqaqDay As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SaveStatus As SilaSaveStatusBar
End Class
