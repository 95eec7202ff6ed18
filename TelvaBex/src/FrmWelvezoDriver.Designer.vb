<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmWelvezoDriver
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmWelvezoDriver))
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colWelvezoDriverID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWelvezoDriverNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWelvezoDriverName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWelvezoDriverGroup = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWelvezoDriverAltasnef = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWelvezoDriverAlwasf = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWelvezoDriverDetails = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWelvezoDriverTreeID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWelvezoDriverTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        Me.DriverCar2No = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl()
        Me.DriverCarNo = New DevExpress.XtraEditors.TextEdit()
        Me.WelvezoDriverNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl55 = New DevExpress.XtraEditors.LabelControl()
        Me.WelvezoDriverTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.WelvezoDriverTreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl41 = New DevExpress.XtraEditors.LabelControl()
        Me.WelvezoDriverAltasnef = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.WelvezoDriverAlwasf = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.WelvezoDriverGroup = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.HideWelvezoDriver = New DevExpress.XtraEditors.ToggleSwitch()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.WelvezoDriverID = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.WelvezoDriverName = New DevExpress.XtraEditors.TextEdit()
        Me.WelvezoDriverDetails = New DevExpress.XtraEditors.MemoExEdit()
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.SaveStatus = New SilaSaveStatusBar()
        Me.BtnArsheef = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupInVisibleField = New DevExpress.XtraEditors.GroupControl()
        Me.Del = New DevExpress.XtraEditors.LabelControl()
        Me.SaveUser = New DevExpress.XtraEditors.LabelControl()
        Me.SaveTime = New DevExpress.XtraEditors.LabelControl()
        Me.SaveDate = New DevExpress.XtraEditors.LabelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.colDriverCar2No = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDriverCarNo = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.DriverCar2No.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DriverCarNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WelvezoDriverNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WelvezoDriverTreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WelvezoDriverTreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WelvezoDriverAltasnef.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WelvezoDriverAlwasf.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WelvezoDriverGroup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HideWelvezoDriver.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WelvezoDriverID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WelvezoDriverName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WelvezoDriverDetails.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SidePanelTop.SuspendLayout()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupInVisibleField.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colWelvezoDriverID, Me.colWelvezoDriverNo, Me.colWelvezoDriverName, Me.colWelvezoDriverGroup, Me.colWelvezoDriverAltasnef, Me.colWelvezoDriverAlwasf, Me.colWelvezoDriverDetails, Me.colWelvezoDriverTreeID, Me.colWelvezoDriverTreeName, Me.colDriverCarNo, Me.colDriverCar2No})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(67, 239, 264, 334)
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsFind.AlwaysVisible = True
        Me.GridView1.OptionsPrint.PrintDetails = True
        Me.GridView1.OptionsPrint.PrintFilterInfo = True
        Me.GridView1.OptionsPrint.PrintPreview = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        '
        'colWelvezoDriverID
        '
        Me.colWelvezoDriverID.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoDriverID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoDriverID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoDriverID.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoDriverID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoDriverID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoDriverID.Caption = "رقم السائق"
        Me.colWelvezoDriverID.FieldName = "WelvezoDriverID"
        Me.colWelvezoDriverID.Name = "colWelvezoDriverID"
        Me.colWelvezoDriverID.OptionsColumn.AllowFocus = False
        Me.colWelvezoDriverID.OptionsColumn.ReadOnly = True
        Me.colWelvezoDriverID.Visible = True
        Me.colWelvezoDriverID.VisibleIndex = 0
        Me.colWelvezoDriverID.Width = 85
        '
        'colWelvezoDriverNo
        '
        Me.colWelvezoDriverNo.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoDriverNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoDriverNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoDriverNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoDriverNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoDriverNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoDriverNo.Caption = "رمز السائق"
        Me.colWelvezoDriverNo.FieldName = "WelvezoDriverNo"
        Me.colWelvezoDriverNo.Name = "colWelvezoDriverNo"
        Me.colWelvezoDriverNo.OptionsColumn.AllowFocus = False
        Me.colWelvezoDriverNo.OptionsColumn.ReadOnly = True
        '
        'colWelvezoDriverName
        '
        Me.colWelvezoDriverName.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoDriverName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoDriverName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoDriverName.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoDriverName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoDriverName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoDriverName.Caption = "اسم السائق"
        Me.colWelvezoDriverName.FieldName = "WelvezoDriverName"
        Me.colWelvezoDriverName.Name = "colWelvezoDriverName"
        Me.colWelvezoDriverName.OptionsColumn.AllowFocus = False
        Me.colWelvezoDriverName.OptionsColumn.ReadOnly = True
        Me.colWelvezoDriverName.Visible = True
        Me.colWelvezoDriverName.VisibleIndex = 1
        Me.colWelvezoDriverName.Width = 189
        '
        'colWelvezoDriverGroup
        '
        Me.colWelvezoDriverGroup.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoDriverGroup.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoDriverGroup.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoDriverGroup.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoDriverGroup.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoDriverGroup.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoDriverGroup.Caption = "المجموعة"
        Me.colWelvezoDriverGroup.FieldName = "WelvezoDriverGroup"
        Me.colWelvezoDriverGroup.Name = "colWelvezoDriverGroup"
        Me.colWelvezoDriverGroup.OptionsColumn.AllowFocus = False
        Me.colWelvezoDriverGroup.OptionsColumn.ReadOnly = True
        Me.colWelvezoDriverGroup.Visible = True
        Me.colWelvezoDriverGroup.VisibleIndex = 2
        Me.colWelvezoDriverGroup.Width = 88
        '
        'colWelvezoDriverAltasnef
        '
        Me.colWelvezoDriverAltasnef.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoDriverAltasnef.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoDriverAltasnef.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoDriverAltasnef.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoDriverAltasnef.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoDriverAltasnef.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoDriverAltasnef.Caption = "التصنيف"
        Me.colWelvezoDriverAltasnef.FieldName = "WelvezoDriverAltasnef"
        Me.colWelvezoDriverAltasnef.Name = "colWelvezoDriverAltasnef"
        Me.colWelvezoDriverAltasnef.OptionsColumn.AllowFocus = False
        Me.colWelvezoDriverAltasnef.OptionsColumn.ReadOnly = True
        Me.colWelvezoDriverAltasnef.Visible = True
        Me.colWelvezoDriverAltasnef.VisibleIndex = 3
        Me.colWelvezoDriverAltasnef.Width = 88
        '
        'colWelvezoDriverAlwasf
        '
        Me.colWelvezoDriverAlwasf.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoDriverAlwasf.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoDriverAlwasf.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoDriverAlwasf.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoDriverAlwasf.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoDriverAlwasf.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoDriverAlwasf.Caption = "الوصف"
        Me.colWelvezoDriverAlwasf.FieldName = "WelvezoDriverAlwasf"
        Me.colWelvezoDriverAlwasf.Name = "colWelvezoDriverAlwasf"
        Me.colWelvezoDriverAlwasf.OptionsColumn.AllowFocus = False
        Me.colWelvezoDriverAlwasf.OptionsColumn.ReadOnly = True
        Me.colWelvezoDriverAlwasf.Width = 94
        '
        'colWelvezoDriverDetails
        '
        Me.colWelvezoDriverDetails.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoDriverDetails.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoDriverDetails.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoDriverDetails.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoDriverDetails.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoDriverDetails.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoDriverDetails.Caption = "بيانات اضافية"
        Me.colWelvezoDriverDetails.FieldName = "WelvezoDriverDetails"
        Me.colWelvezoDriverDetails.Name = "colWelvezoDriverDetails"
        Me.colWelvezoDriverDetails.OptionsColumn.AllowFocus = False
        Me.colWelvezoDriverDetails.OptionsColumn.ReadOnly = True
        Me.colWelvezoDriverDetails.Visible = True
        Me.colWelvezoDriverDetails.VisibleIndex = 6
        Me.colWelvezoDriverDetails.Width = 95
        '
        'colWelvezoDriverTreeID
        '
        Me.colWelvezoDriverTreeID.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoDriverTreeID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoDriverTreeID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoDriverTreeID.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoDriverTreeID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoDriverTreeID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoDriverTreeID.Caption = "WelvezoDriverTreeID"
        Me.colWelvezoDriverTreeID.FieldName = "WelvezoDriverTreeID"
        Me.colWelvezoDriverTreeID.Name = "colWelvezoDriverTreeID"
        Me.colWelvezoDriverTreeID.OptionsColumn.AllowFocus = False
        Me.colWelvezoDriverTreeID.OptionsColumn.ReadOnly = True
        Me.colWelvezoDriverTreeID.OptionsColumn.ShowInCustomizationForm = False
        '
        'colWelvezoDriverTreeName
        '
        Me.colWelvezoDriverTreeName.AppearanceCell.Options.UseTextOptions = True
        Me.colWelvezoDriverTreeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoDriverTreeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoDriverTreeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colWelvezoDriverTreeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWelvezoDriverTreeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWelvezoDriverTreeName.Caption = "اسم الحساب"
        Me.colWelvezoDriverTreeName.FieldName = "WelvezoDriverTreeName"
        Me.colWelvezoDriverTreeName.Name = "colWelvezoDriverTreeName"
        Me.colWelvezoDriverTreeName.OptionsColumn.AllowFocus = False
        Me.colWelvezoDriverTreeName.OptionsColumn.ReadOnly = True
        Me.colWelvezoDriverTreeName.Width = 135
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(0, 202)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(720, 314)
        Me.GridControl1.TabIndex = 1
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.LabelControl12)
        Me.GroupControl1.Controls.Add(Me.DriverCar2No)
        Me.GroupControl1.Controls.Add(Me.LabelControl14)
        Me.GroupControl1.Controls.Add(Me.DriverCarNo)
        Me.GroupControl1.Controls.Add(Me.WelvezoDriverNo)
        Me.GroupControl1.Controls.Add(Me.LabelControl55)
        Me.GroupControl1.Controls.Add(Me.WelvezoDriverTreeID)
        Me.GroupControl1.Controls.Add(Me.WelvezoDriverTreeName)
        Me.GroupControl1.Controls.Add(Me.LabelControl41)
        Me.GroupControl1.Controls.Add(Me.WelvezoDriverAltasnef)
        Me.GroupControl1.Controls.Add(Me.LabelControl7)
        Me.GroupControl1.Controls.Add(Me.WelvezoDriverAlwasf)
        Me.GroupControl1.Controls.Add(Me.LabelControl4)
        Me.GroupControl1.Controls.Add(Me.WelvezoDriverGroup)
        Me.GroupControl1.Controls.Add(Me.LabelControl3)
        Me.GroupControl1.Controls.Add(Me.HideWelvezoDriver)
        Me.GroupControl1.Controls.Add(Me.LabelControl5)
        Me.GroupControl1.Controls.Add(Me.WelvezoDriverID)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Controls.Add(Me.LabelControl2)
        Me.GroupControl1.Controls.Add(Me.WelvezoDriverName)
        Me.GroupControl1.Controls.Add(Me.WelvezoDriverDetails)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupControl1.Location = New System.Drawing.Point(1, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(719, 202)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "بيانات السائق"
        '
        'LabelControl12
        '
        Me.LabelControl12.Location = New System.Drawing.Point(416, 146)
        Me.LabelControl12.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Size = New System.Drawing.Size(69, 13)
        Me.LabelControl12.TabIndex = 22
        Me.LabelControl12.Text = "رقم المقطورة :"
        '
        'DriverCar2No
        '
        Me.DriverCar2No.EnterMoveNextControl = True
        Me.DriverCar2No.Location = New System.Drawing.Point(301, 141)
        Me.DriverCar2No.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DriverCar2No.Name = "DriverCar2No"
        Me.DriverCar2No.Properties.Appearance.Options.UseTextOptions = True
        Me.DriverCar2No.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DriverCar2No.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DriverCar2No.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.DriverCar2No.Size = New System.Drawing.Size(110, 22)
        Me.DriverCar2No.TabIndex = 23
        Me.DriverCar2No.Tag = ""
        '
        'LabelControl14
        '
        Me.LabelControl14.Location = New System.Drawing.Point(613, 146)
        Me.LabelControl14.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl14.Name = "LabelControl14"
        Me.LabelControl14.Size = New System.Drawing.Size(58, 13)
        Me.LabelControl14.TabIndex = 20
        Me.LabelControl14.Text = "رقم السيارة :"
        '
        'DriverCarNo
        '
        Me.DriverCarNo.EnterMoveNextControl = True
        Me.DriverCarNo.Location = New System.Drawing.Point(499, 141)
        Me.DriverCarNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DriverCarNo.Name = "DriverCarNo"
        Me.DriverCarNo.Properties.Appearance.Options.UseTextOptions = True
        Me.DriverCarNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DriverCarNo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DriverCarNo.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.DriverCarNo.Size = New System.Drawing.Size(108, 22)
        Me.DriverCarNo.TabIndex = 21
        Me.DriverCarNo.Tag = ""
        '
        'WelvezoDriverNo
        '
        Me.WelvezoDriverNo.EnterMoveNextControl = True
        Me.WelvezoDriverNo.Location = New System.Drawing.Point(301, 28)
        Me.WelvezoDriverNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.WelvezoDriverNo.Name = "WelvezoDriverNo"
        Me.WelvezoDriverNo.Properties.Appearance.Options.UseTextOptions = True
        Me.WelvezoDriverNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WelvezoDriverNo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WelvezoDriverNo.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.WelvezoDriverNo.Size = New System.Drawing.Size(110, 22)
        Me.WelvezoDriverNo.TabIndex = 4
        Me.WelvezoDriverNo.Tag = "ItemAdadInForma"
        '
        'LabelControl55
        '
        Me.LabelControl55.Location = New System.Drawing.Point(415, 33)
        Me.LabelControl55.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl55.Name = "LabelControl55"
        Me.LabelControl55.Size = New System.Drawing.Size(78, 13)
        Me.LabelControl55.TabIndex = 3
        Me.LabelControl55.Text = "الرقم التسلسلي :"
        '
        'WelvezoDriverTreeID
        '
        Me.WelvezoDriverTreeID.EnterMoveNextControl = True
        Me.WelvezoDriverTreeID.Location = New System.Drawing.Point(595, 85)
        Me.WelvezoDriverTreeID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.WelvezoDriverTreeID.Name = "WelvezoDriverTreeID"
        Me.WelvezoDriverTreeID.Properties.ReadOnly = True
        Me.WelvezoDriverTreeID.Size = New System.Drawing.Size(12, 22)
        Me.WelvezoDriverTreeID.TabIndex = 11
        Me.WelvezoDriverTreeID.TabStop = False
        Me.WelvezoDriverTreeID.ToolTip = "رقم العملية"
        Me.WelvezoDriverTreeID.Visible = False
        '
        'WelvezoDriverTreeName
        '
        Me.WelvezoDriverTreeName.EnterMoveNextControl = True
        Me.WelvezoDriverTreeName.Location = New System.Drawing.Point(301, 85)
        Me.WelvezoDriverTreeName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.WelvezoDriverTreeName.Name = "WelvezoDriverTreeName"
        Me.WelvezoDriverTreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.WelvezoDriverTreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WelvezoDriverTreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WelvezoDriverTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.WelvezoDriverTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.WelvezoDriverTreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.WelvezoDriverTreeName.Size = New System.Drawing.Size(306, 22)
        Me.WelvezoDriverTreeName.TabIndex = 12
        Me.WelvezoDriverTreeName.Tag = "WelvezoDriverAltasnef"
        '
        'LabelControl41
        '
        Me.LabelControl41.Location = New System.Drawing.Point(613, 90)
        Me.LabelControl41.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl41.Name = "LabelControl41"
        Me.LabelControl41.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl41.TabIndex = 10
        Me.LabelControl41.Text = "اسم الحساب :"
        '
        'WelvezoDriverAltasnef
        '
        Me.WelvezoDriverAltasnef.EnterMoveNextControl = True
        Me.WelvezoDriverAltasnef.Location = New System.Drawing.Point(6, 85)
        Me.WelvezoDriverAltasnef.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.WelvezoDriverAltasnef.Name = "WelvezoDriverAltasnef"
        Me.WelvezoDriverAltasnef.Properties.Appearance.Options.UseTextOptions = True
        Me.WelvezoDriverAltasnef.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WelvezoDriverAltasnef.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WelvezoDriverAltasnef.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.WelvezoDriverAltasnef.Size = New System.Drawing.Size(232, 22)
        Me.WelvezoDriverAltasnef.TabIndex = 14
        Me.WelvezoDriverAltasnef.Tag = "التصنيف"
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(244, 90)
        Me.LabelControl7.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(47, 13)
        Me.LabelControl7.TabIndex = 13
        Me.LabelControl7.Text = "التصنيف :"
        '
        'WelvezoDriverAlwasf
        '
        Me.WelvezoDriverAlwasf.EditValue = ""
        Me.WelvezoDriverAlwasf.EnterMoveNextControl = True
        Me.WelvezoDriverAlwasf.Location = New System.Drawing.Point(6, 114)
        Me.WelvezoDriverAlwasf.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.WelvezoDriverAlwasf.Name = "WelvezoDriverAlwasf"
        Me.WelvezoDriverAlwasf.Properties.Appearance.Options.UseTextOptions = True
        Me.WelvezoDriverAlwasf.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WelvezoDriverAlwasf.Size = New System.Drawing.Size(601, 21)
        Me.WelvezoDriverAlwasf.TabIndex = 16
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(613, 118)
        Me.LabelControl4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(41, 13)
        Me.LabelControl4.TabIndex = 15
        Me.LabelControl4.Text = "الوصف :"
        '
        'WelvezoDriverGroup
        '
        Me.WelvezoDriverGroup.EnterMoveNextControl = True
        Me.WelvezoDriverGroup.Location = New System.Drawing.Point(6, 57)
        Me.WelvezoDriverGroup.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.WelvezoDriverGroup.Name = "WelvezoDriverGroup"
        Me.WelvezoDriverGroup.Properties.Appearance.Options.UseTextOptions = True
        Me.WelvezoDriverGroup.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WelvezoDriverGroup.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WelvezoDriverGroup.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.WelvezoDriverGroup.Size = New System.Drawing.Size(232, 22)
        Me.WelvezoDriverGroup.TabIndex = 9
        Me.WelvezoDriverGroup.Tag = "المجموعة"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(244, 62)
        Me.LabelControl3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(49, 13)
        Me.LabelControl3.TabIndex = 8
        Me.LabelControl3.Text = "المجموعة :"
        '
        'HideWelvezoDriver
        '
        Me.HideWelvezoDriver.EnterMoveNextControl = True
        Me.HideWelvezoDriver.Location = New System.Drawing.Point(106, 27)
        Me.HideWelvezoDriver.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.HideWelvezoDriver.Name = "HideWelvezoDriver"
        Me.HideWelvezoDriver.Properties.AutoWidth = True
        Me.HideWelvezoDriver.Properties.OffText = "إخـفـاء الـحـســـاب"
        Me.HideWelvezoDriver.Properties.OnText = "إخـفـاء الـحـســـاب"
        Me.HideWelvezoDriver.Size = New System.Drawing.Size(132, 24)
        Me.HideWelvezoDriver.TabIndex = 5
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(613, 175)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(70, 13)
        Me.LabelControl5.TabIndex = 17
        Me.LabelControl5.Text = "بيانات إضافية :"
        '
        'WelvezoDriverID
        '
        Me.WelvezoDriverID.EnterMoveNextControl = True
        Me.WelvezoDriverID.Location = New System.Drawing.Point(502, 28)
        Me.WelvezoDriverID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.WelvezoDriverID.Name = "WelvezoDriverID"
        Me.WelvezoDriverID.Properties.ReadOnly = True
        Me.WelvezoDriverID.Size = New System.Drawing.Size(105, 22)
        Me.WelvezoDriverID.TabIndex = 2
        Me.WelvezoDriverID.TabStop = False
        Me.WelvezoDriverID.ToolTip = "رقم العملية"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(613, 33)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(56, 13)
        Me.LabelControl1.TabIndex = 1
        Me.LabelControl1.Text = "رقم السائق :"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(613, 62)
        Me.LabelControl2.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(58, 13)
        Me.LabelControl2.TabIndex = 6
        Me.LabelControl2.Text = "اسم السائق :"
        '
        'WelvezoDriverName
        '
        Me.WelvezoDriverName.EnterMoveNextControl = True
        Me.WelvezoDriverName.Location = New System.Drawing.Point(301, 57)
        Me.WelvezoDriverName.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.WelvezoDriverName.Name = "WelvezoDriverName"
        Me.WelvezoDriverName.Size = New System.Drawing.Size(306, 22)
        Me.WelvezoDriverName.TabIndex = 7
        Me.WelvezoDriverName.Tag = "*"
        '
        'WelvezoDriverDetails
        '
        Me.WelvezoDriverDetails.EnterMoveNextControl = True
        Me.WelvezoDriverDetails.Location = New System.Drawing.Point(6, 170)
        Me.WelvezoDriverDetails.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.WelvezoDriverDetails.Name = "WelvezoDriverDetails"
        Me.WelvezoDriverDetails.Properties.Appearance.Options.UseFont = True
        Me.WelvezoDriverDetails.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.WelvezoDriverDetails.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.WelvezoDriverDetails.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.WelvezoDriverDetails.Size = New System.Drawing.Size(601, 22)
        Me.WelvezoDriverDetails.TabIndex = 18
        '
        'SidePanelTop
        '
        Me.SidePanelTop.BorderThickness = 0
        Me.SidePanelTop.Controls.Add(Me.GroupControl1)
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanelTop.Location = New System.Drawing.Point(0, 0)
        Me.SidePanelTop.Name = "SidePanelTop"
        Me.SidePanelTop.Size = New System.Drawing.Size(720, 202)
        Me.SidePanelTop.TabIndex = 32
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnArsheef)
        Me.PanelControl1.Controls.Add(Me.GroupInVisibleField)
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnDelete)
        Me.PanelControl1.Controls.Add(Me.BtnSave)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 516)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(720, 45)
        Me.PanelControl1.TabIndex = 33
        '
        'BtnArsheef
        '
        Me.BtnArsheef.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnArsheef.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnArsheef.ImageOptions.SvgImage = CType(resources.GetObject("BtnArsheef.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnArsheef.Location = New System.Drawing.Point(463, 2)
        Me.BtnArsheef.Name = "BtnArsheef"
        Me.BtnArsheef.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnArsheef.Size = New System.Drawing.Size(51, 41)
        Me.BtnArsheef.TabIndex = 91
        Me.BtnArsheef.TabStop = False
        Me.BtnArsheef.ToolTip = "الأرشيف الإلكتروني"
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
        Me.BtnPrint.Location = New System.Drawing.Point(514, 2)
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
        Me.BtnNew.Location = New System.Drawing.Point(565, 2)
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
        Me.BtnDelete.Location = New System.Drawing.Point(616, 2)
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
        Me.BtnSave.Location = New System.Drawing.Point(667, 2)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnSave.TabIndex = 0
        Me.BtnSave.ToolTip = "تخزين (F10)"
        '
        'colDriverCar2No
        '
        Me.colDriverCar2No.AppearanceCell.Options.UseTextOptions = True
        Me.colDriverCar2No.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDriverCar2No.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDriverCar2No.AppearanceHeader.Options.UseTextOptions = True
        Me.colDriverCar2No.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDriverCar2No.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDriverCar2No.Caption = "رقم المقطورة"
        Me.colDriverCar2No.FieldName = "DriverCar2No"
        Me.colDriverCar2No.Name = "colDriverCar2No"
        Me.colDriverCar2No.OptionsColumn.AllowFocus = False
        Me.colDriverCar2No.OptionsColumn.ReadOnly = True
        Me.colDriverCar2No.Visible = True
        Me.colDriverCar2No.VisibleIndex = 4
        Me.colDriverCar2No.Width = 83
        '
        'colDriverCarNo
        '
        Me.colDriverCarNo.AppearanceCell.Options.UseTextOptions = True
        Me.colDriverCarNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDriverCarNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDriverCarNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colDriverCarNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDriverCarNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDriverCarNo.Caption = "رقم السيارة"
        Me.colDriverCarNo.FieldName = "DriverCarNo"
        Me.colDriverCarNo.Name = "colDriverCarNo"
        Me.colDriverCarNo.OptionsColumn.AllowFocus = False
        Me.colDriverCarNo.OptionsColumn.ReadOnly = True
        Me.colDriverCarNo.Visible = True
        Me.colDriverCarNo.VisibleIndex = 5
        Me.colDriverCarNo.Width = 64
        '
        'FrmWelvezoDriver
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(720, 561)
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.RecordIdControlName = "WelvezoDriverID"
        Me.SaveStatus.RecordNumberControlName = "WelvezoDriverNo"
        Me.SaveStatus.RecordTitleControlName = "WelvezoDriverName"
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.PanelControl1)
        Me.Controls.Add(Me.SidePanelTop)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmWelvezoDriver"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = ""
        Me.Text = "السائقين"
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.DriverCar2No.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DriverCarNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoDriverNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoDriverTreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoDriverTreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoDriverAltasnef.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoDriverAlwasf.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoDriverGroup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HideWelvezoDriver.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoDriverID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoDriverName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WelvezoDriverDetails.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SidePanelTop.ResumeLayout(False)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupInVisibleField.ResumeLayout(False)
        Me.GroupInVisibleField.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colWelvezoDriverID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWelvezoDriverName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents WelvezoDriverID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WelvezoDriverName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HideWelvezoDriver As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents WelvezoDriverAltasnef As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WelvezoDriverAlwasf As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WelvezoDriverGroup As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WelvezoDriverTreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WelvezoDriverTreeName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl41 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WelvezoDriverNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl55 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents colWelvezoDriverNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWelvezoDriverGroup As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWelvezoDriverAltasnef As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWelvezoDriverAlwasf As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWelvezoDriverDetails As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWelvezoDriverTreeID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWelvezoDriverTreeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SidePanelTop As DevExpress.XtraEditors.SidePanel
    Friend WithEvents WelvezoDriverDetails As DevExpress.XtraEditors.MemoExEdit
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents SaveStatus As SilaSaveStatusBar
    Friend WithEvents BtnArsheef As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupInVisibleField As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Del As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveUser As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveTime As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl12 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DriverCar2No As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl14 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DriverCarNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents colDriverCarNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDriverCar2No As DevExpress.XtraGrid.Columns.GridColumn
End Class
