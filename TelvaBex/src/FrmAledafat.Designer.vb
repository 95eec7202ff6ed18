<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAledafat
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAledafat))
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSar = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GroupControl3 = New DevExpress.XtraEditors.GroupControl()
        Me.Btnx = New DevExpress.XtraEditors.SimpleButton()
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
        Me.TxtEdafat = New DevExpress.XtraEditors.MemoEdit()
        Me.TxtEdafatSar = New DevExpress.XtraEditors.LabelControl()
        Me.BtnOk = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton1 = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl3.SuspendLayout()
        CType(Me.TxtEdafat.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GridView1
        '
        Me.GridView1.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.75!)
        Me.GridView1.Appearance.HeaderPanel.Options.UseFont = True
        Me.GridView1.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridView1.Appearance.Row.Options.UseFont = True
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.EvenRow.Options.UseFont = True
        Me.GridView1.AppearancePrint.EvenRow.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.FilterPanel.Options.UseFont = True
        Me.GridView1.AppearancePrint.FilterPanel.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.FooterPanel.Options.UseFont = True
        Me.GridView1.AppearancePrint.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.GroupFooter.Options.UseFont = True
        Me.GridView1.AppearancePrint.GroupFooter.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.GroupRow.Options.UseFont = True
        Me.GridView1.AppearancePrint.GroupRow.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.HeaderPanel.Options.UseFont = True
        Me.GridView1.AppearancePrint.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.Lines.Options.UseFont = True
        Me.GridView1.AppearancePrint.Lines.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.Lines.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.Lines.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.OddRow.Options.UseFont = True
        Me.GridView1.AppearancePrint.OddRow.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.Preview.Options.UseFont = True
        Me.GridView1.AppearancePrint.Preview.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.Row.Options.UseFont = True
        Me.GridView1.AppearancePrint.Row.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colItemID, Me.colItemSar, Me.colItemName})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(0, 418, 0, 197)
        Me.GridView1.DetailHeight = 216
        Me.GridView1.FixedLineWidth = 1
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.ReadOnly = True
        Me.GridView1.OptionsEditForm.PopupEditFormWidth = 686
        Me.GridView1.OptionsPrint.EnableAppearanceEvenRow = True
        Me.GridView1.OptionsPrint.PrintFooter = False
        Me.GridView1.OptionsPrint.PrintGroupFooter = False
        Me.GridView1.OptionsPrint.PrintVertLines = False
        Me.GridView1.OptionsView.EnableAppearanceEvenRow = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.GridView1.SortInfo.AddRange(New DevExpress.XtraGrid.Columns.GridColumnSortInfo() {New DevExpress.XtraGrid.Columns.GridColumnSortInfo(Me.colItemName, DevExpress.Data.ColumnSortOrder.Ascending)})
        '
        'colItemID
        '
        Me.colItemID.AppearanceCell.Options.UseTextOptions = True
        Me.colItemID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemID.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemID.Caption = "رقم الصنف"
        Me.colItemID.FieldName = "ItemID"
        Me.colItemID.MinWidth = 16
        Me.colItemID.Name = "colItemID"
        Me.colItemID.OptionsColumn.AllowEdit = False
        Me.colItemID.OptionsColumn.AllowFocus = False
        Me.colItemID.OptionsColumn.AllowShowHide = False
        Me.colItemID.OptionsColumn.ReadOnly = True
        Me.colItemID.Width = 60
        '
        'colItemSar
        '
        Me.colItemSar.AppearanceCell.Options.UseTextOptions = True
        Me.colItemSar.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSar.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSar.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemSar.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSar.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSar.Caption = "السعر"
        Me.colItemSar.FieldName = "ItemSar"
        Me.colItemSar.Name = "colItemSar"
        Me.colItemSar.OptionsColumn.AllowEdit = False
        Me.colItemSar.OptionsColumn.AllowFocus = False
        Me.colItemSar.OptionsColumn.AllowShowHide = False
        Me.colItemSar.OptionsColumn.ReadOnly = True
        Me.colItemSar.Visible = True
        Me.colItemSar.VisibleIndex = 1
        '
        'colItemName
        '
        Me.colItemName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.Caption = "الإضـــــــــافــــــــــات"
        Me.colItemName.FieldName = "ItemName"
        Me.colItemName.MinWidth = 16
        Me.colItemName.Name = "colItemName"
        Me.colItemName.OptionsColumn.AllowEdit = False
        Me.colItemName.OptionsColumn.AllowFocus = False
        Me.colItemName.OptionsColumn.AllowShowHide = False
        Me.colItemName.OptionsColumn.ReadOnly = True
        Me.colItemName.Visible = True
        Me.colItemName.VisibleIndex = 0
        Me.colItemName.Width = 163
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Location = New System.Drawing.Point(0, 114)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(343, 285)
        Me.GridControl1.TabIndex = 69
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GroupControl3
        '
        Me.GroupControl3.Controls.Add(Me.BtnOk)
        Me.GroupControl3.Controls.Add(Me.Btnx)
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
        Me.GroupControl3.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupControl3.Location = New System.Drawing.Point(343, 114)
        Me.GroupControl3.Name = "GroupControl3"
        Me.GroupControl3.Size = New System.Drawing.Size(155, 285)
        Me.GroupControl3.TabIndex = 70
        Me.GroupControl3.Text = "لوحـة الأرقـــام"
        '
        'Btnx
        '
        Me.Btnx.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btnx.Appearance.Options.UseFont = True
        Me.Btnx.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Btnx.Enabled = False
        Me.Btnx.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.Btnx.ImageOptions.SvgImage = CType(resources.GetObject("Btnx.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.Btnx.Location = New System.Drawing.Point(9, 166)
        Me.Btnx.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.Btnx.Name = "Btnx"
        Me.Btnx.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.Btnx.Size = New System.Drawing.Size(40, 40)
        Me.Btnx.TabIndex = 28
        Me.Btnx.TabStop = False
        Me.Btnx.Text = "×"
        '
        'Btn0
        '
        Me.Btn0.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn0.Appearance.Options.UseFont = True
        Me.Btn0.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Btn0.ImageOptions.Image = My.Resources.Resources.icons8_0_48
        Me.Btn0.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.Btn0.Location = New System.Drawing.Point(58, 166)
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
        Me.BtnDel.ImageOptions.Image = My.Resources.Resources.icons8_backspace_24
        Me.BtnDel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnDel.Location = New System.Drawing.Point(107, 166)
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
        Me.Btn1.ImageOptions.Image = My.Resources.Resources.icons8_1_48
        Me.Btn1.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.Btn1.Location = New System.Drawing.Point(9, 28)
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
        Me.Btn2.ImageOptions.Image = My.Resources.Resources.icons8_2_48
        Me.Btn2.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.Btn2.Location = New System.Drawing.Point(58, 28)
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
        Me.Btn3.ImageOptions.Image = My.Resources.Resources.icons8_3_48
        Me.Btn3.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.Btn3.Location = New System.Drawing.Point(107, 28)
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
        Me.Btn4.ImageOptions.Image = My.Resources.Resources.icons8_4_48
        Me.Btn4.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.Btn4.Location = New System.Drawing.Point(9, 74)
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
        Me.Btn5.ImageOptions.Image = My.Resources.Resources.icons8_5_48
        Me.Btn5.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.Btn5.Location = New System.Drawing.Point(58, 74)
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
        Me.Btn6.ImageOptions.Image = My.Resources.Resources.icons8_6_48
        Me.Btn6.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.Btn6.Location = New System.Drawing.Point(107, 74)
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
        Me.Btn7.ImageOptions.Image = My.Resources.Resources.icons8_7_48
        Me.Btn7.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.Btn7.Location = New System.Drawing.Point(9, 120)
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
        Me.Btn8.ImageOptions.Image = My.Resources.Resources.icons8_8_48
        Me.Btn8.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.Btn8.Location = New System.Drawing.Point(58, 120)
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
        Me.Btn9.ImageOptions.Image = My.Resources.Resources.icons8_9_48
        Me.Btn9.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.Btn9.Location = New System.Drawing.Point(107, 120)
        Me.Btn9.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.Btn9.Name = "Btn9"
        Me.Btn9.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.Btn9.Size = New System.Drawing.Size(40, 40)
        Me.Btn9.TabIndex = 17
        Me.Btn9.TabStop = False
        Me.Btn9.Text = "9"
        '
        'TxtEdafat
        '
        Me.TxtEdafat.Dock = System.Windows.Forms.DockStyle.Top
        Me.TxtEdafat.EditValue = ""
        Me.TxtEdafat.Location = New System.Drawing.Point(0, 0)
        Me.TxtEdafat.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TxtEdafat.Name = "TxtEdafat"
        Me.TxtEdafat.Properties.AllowFocused = False
        Me.TxtEdafat.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 12.0!)
        Me.TxtEdafat.Properties.Appearance.ForeColor = System.Drawing.Color.Black
        Me.TxtEdafat.Properties.Appearance.Options.UseFont = True
        Me.TxtEdafat.Properties.Appearance.Options.UseForeColor = True
        Me.TxtEdafat.Properties.MaxLength = 14
        Me.TxtEdafat.Properties.ReadOnly = True
        Me.TxtEdafat.Size = New System.Drawing.Size(498, 114)
        Me.TxtEdafat.TabIndex = 65
        Me.TxtEdafat.TabStop = False
        '
        'TxtEdafatSar
        '
        Me.TxtEdafatSar.Location = New System.Drawing.Point(409, 101)
        Me.TxtEdafatSar.Name = "TxtEdafatSar"
        Me.TxtEdafatSar.Size = New System.Drawing.Size(76, 13)
        Me.TxtEdafatSar.TabIndex = 71
        Me.TxtEdafatSar.Text = "LabelEdafatSar"
        Me.TxtEdafatSar.Visible = False
        '
        'BtnOk
        '
        Me.BtnOk.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!, System.Drawing.FontStyle.Bold)
        Me.BtnOk.Appearance.Options.UseFont = True
        Me.BtnOk.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BtnOk.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnOk.ImageOptions.ImageToTextIndent = 5
        Me.BtnOk.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnOk.ImageOptions.SvgImage = CType(resources.GetObject("BtnOk.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnOk.Location = New System.Drawing.Point(5, 210)
        Me.BtnOk.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnOk.Name = "BtnOk"
        Me.BtnOk.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnOk.Size = New System.Drawing.Size(149, 49)
        Me.BtnOk.TabIndex = 32
        Me.BtnOk.TabStop = False
        Me.BtnOk.Tag = "Ok"
        Me.BtnOk.Text = "حفـظ [Enter]"
        '
        'SimpleButton1
        '
        Me.SimpleButton1.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SimpleButton1.Appearance.Options.UseFont = True
        Me.SimpleButton1.ButtonStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.SimpleButton1.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.SimpleButton1.ImageOptions.SvgImage = CType(resources.GetObject("SimpleButton1.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.SimpleButton1.Location = New System.Drawing.Point(1, 73)
        Me.SimpleButton1.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.SimpleButton1.Name = "SimpleButton1"
        Me.SimpleButton1.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.SimpleButton1.Size = New System.Drawing.Size(40, 40)
        Me.SimpleButton1.TabIndex = 72
        Me.SimpleButton1.TabStop = False
        Me.SimpleButton1.ToolTip = "حفـظ [Enter]"
        '
        'FrmAledafat
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(498, 399)
        Me.Controls.Add(Me.SimpleButton1)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.GroupControl3)
        Me.Controls.Add(Me.TxtEdafat)
        Me.Controls.Add(Me.TxtEdafatSar)
        Me.FormBorderEffect = DevExpress.XtraEditors.FormBorderEffect.Glow
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.IconOptions.ShowIcon = False
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmAledafat"
        Me.Opacity = 0.9R
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "شـاشة الإضـافــات"
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl3.ResumeLayout(False)
        CType(Me.TxtEdafat.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

End Sub
    Friend WithEvents item_name As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colItemID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GroupControl3 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Btnx As DevExpress.XtraEditors.SimpleButton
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
    Friend WithEvents colItemSar As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TxtEdafat As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents TxtEdafatSar As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnOk As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton1 As DevExpress.XtraEditors.SimpleButton
End Class
