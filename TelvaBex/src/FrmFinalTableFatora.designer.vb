Partial Class FrmFinalTableFatora
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFinalTableFatora))
        Me.BtnImageEdit = New DevExpress.XtraEditors.Repository.RepositoryItemImageEdit()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupSetCost = New DevExpress.XtraEditors.GroupControl()
        Me.BtnKashfHesab = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.TextAlmadfoo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeMelsavel = New DevExpress.XtraEditors.TextEdit()
        Me.FinalBalanceScopeLabel = New DevExpress.XtraEditors.LabelControl()
        Me.BtnResetFatora = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnEsal = New DevExpress.XtraEditors.SimpleButton()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colGridIndex = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colIDNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDefultItemBarcode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSlahiaDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMaxUnitKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCurrSar = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridItemAlKhasm = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCost = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSum = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStoreID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGroup = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAltasnef = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlwasf = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSar = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAledafat = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStoreName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCarIDNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemHasSerialNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSarPay = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSarPayJ = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colKmiaNisba = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemKmiaNisba = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemPartNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemModel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemSecondName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemMadeYear = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemStoreName2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlraqmAltejary = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCarName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCarModel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGlassType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemGlassColor = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemAlmaqas = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMontajItemNisba = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemOnPay = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentType = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.GroupSetCost, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupSetCost.SuspendLayout()
        CType(Me.TextAlmadfoo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeMelsavel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnImageEdit
        '
        Me.BtnImageEdit.AutoHeight = False
        Me.BtnImageEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)})
        Me.BtnImageEdit.Name = "BtnImageEdit"
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.GroupSetCost)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl1.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(836, 64)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "فواتير الحساب منذ آخر تصفير — على مستوى الشركة"
        '
        'GroupSetCost
        '
        Me.GroupSetCost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupSetCost.Controls.Add(Me.BtnKashfHesab)
        Me.GroupSetCost.Controls.Add(Me.LabelControl1)
        Me.GroupSetCost.Controls.Add(Me.TextAlmadfoo)
        Me.GroupSetCost.Controls.Add(Me.LabelControl5)
        Me.GroupSetCost.Controls.Add(Me.TreeMelsavel)
        Me.GroupSetCost.Controls.Add(Me.FinalBalanceScopeLabel)
        Me.GroupSetCost.Controls.Add(Me.BtnResetFatora)
        Me.GroupSetCost.Controls.Add(Me.BtnPrint)
        Me.GroupSetCost.Controls.Add(Me.BtnEsal)
        Me.GroupSetCost.Location = New System.Drawing.Point(0, 23)
        Me.GroupSetCost.Name = "GroupSetCost"
        Me.GroupSetCost.ShowCaption = False
        Me.GroupSetCost.Size = New System.Drawing.Size(836, 40)
        '
        'FinalBalanceScopeLabel
        '
        Me.FinalBalanceScopeLabel.Name = "FinalBalanceScopeLabel"
        Me.FinalBalanceScopeLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.FinalBalanceScopeLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.FinalBalanceScopeLabel.Size = New System.Drawing.Size(836, 24)
        Me.FinalBalanceScopeLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.FinalBalanceScopeLabel.Appearance.Options.UseFont = True
        Me.FinalBalanceScopeLabel.Appearance.Options.UseTextOptions = True
        Me.FinalBalanceScopeLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FinalBalanceScopeLabel.Text = "رصيد فرع العمل"
        Me.FinalBalanceScopeLabel.Visible = False
        Me.GroupSetCost.TabIndex = 1
        '
        'BtnKashfHesab
        '
        Me.BtnKashfHesab.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.BtnKashfHesab.Appearance.Options.UseFont = True
        Me.BtnKashfHesab.ImageOptions.SvgImage = CType(resources.GetObject("BtnKashfHesab.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnKashfHesab.Location = New System.Drawing.Point(410, 3)
        Me.BtnKashfHesab.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BtnKashfHesab.Name = "BtnKashfHesab"
        Me.BtnKashfHesab.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnKashfHesab.Size = New System.Drawing.Size(38, 34)
        Me.BtnKashfHesab.TabIndex = 47
        Me.BtnKashfHesab.ToolTip = "كشف حساب"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(340, 14)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(46, 13)
        Me.LabelControl1.TabIndex = 46
        Me.LabelControl1.Text = "المدفـوع :"
        '
        'TextAlmadfoo
        '
        Me.TextAlmadfoo.Location = New System.Drawing.Point(199, 9)
        Me.TextAlmadfoo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TextAlmadfoo.Name = "TextAlmadfoo"
        Me.TextAlmadfoo.Properties.Appearance.Options.UseTextOptions = True
        Me.TextAlmadfoo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TextAlmadfoo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TextAlmadfoo.Properties.ReadOnly = True
        Me.TextAlmadfoo.Size = New System.Drawing.Size(135, 22)
        Me.TextAlmadfoo.TabIndex = 45
        Me.TextAlmadfoo.TabStop = False
        Me.TextAlmadfoo.ToolTip = "تقدير المدفوع على مستوى الشركة: مجموع الفواتير المعروضة ناقص رصيد الحساب على مست" &
    "وى الشركة"
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(153, 14)
        Me.LabelControl5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(39, 13)
        Me.LabelControl5.TabIndex = 44
        Me.LabelControl5.Text = "الرصيد :"
        '
        'TreeMelsavel
        '
        Me.TreeMelsavel.Location = New System.Drawing.Point(12, 9)
        Me.TreeMelsavel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeMelsavel.Name = "TreeMelsavel"
        Me.TreeMelsavel.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeMelsavel.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeMelsavel.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeMelsavel.Properties.ReadOnly = True
        Me.TreeMelsavel.Size = New System.Drawing.Size(135, 22)
        Me.TreeMelsavel.TabIndex = 43
        Me.TreeMelsavel.TabStop = False
        Me.TreeMelsavel.ToolTip = "رصيد الحساب الحالي في فرع العمل؛ مقترحات القبض والتسوية تخص الشركة"
        '
        'BtnResetFatora
        '
        Me.BtnResetFatora.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.BtnResetFatora.Appearance.Options.UseFont = True
        Me.BtnResetFatora.ImageOptions.SvgImage = CType(resources.GetObject("BtnResetFatora.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnResetFatora.Location = New System.Drawing.Point(454, 3)
        Me.BtnResetFatora.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BtnResetFatora.Name = "BtnResetFatora"
        Me.BtnResetFatora.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnResetFatora.Size = New System.Drawing.Size(119, 34)
        Me.BtnResetFatora.TabIndex = 39
        Me.BtnResetFatora.Text = "تسوية الفـاتــورة"
        Me.BtnResetFatora.ToolTip = "تصفير أو إلغاء الفاتورة"
        '
        'BtnPrint
        '
        Me.BtnPrint.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.BtnPrint.Appearance.Options.UseFont = True
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(576, 3)
        Me.BtnPrint.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(130, 34)
        Me.BtnPrint.TabIndex = 38
        Me.BtnPrint.Text = "طبـاعــة الفـاتـورة"
        '
        'BtnEsal
        '
        Me.BtnEsal.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.BtnEsal.Appearance.Options.UseFont = True
        Me.BtnEsal.ImageOptions.SvgImage = CType(resources.GetObject("BtnEsal.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnEsal.Location = New System.Drawing.Point(712, 3)
        Me.BtnEsal.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BtnEsal.Name = "BtnEsal"
        Me.BtnEsal.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnEsal.Size = New System.Drawing.Size(119, 34)
        Me.BtnEsal.TabIndex = 36
        Me.BtnEsal.Text = "سـداد الفـاتــورة"
        Me.BtnEsal.ToolTip = "إستلام قيمة الفاتورة"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(0, 88)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(836, 507)
        Me.GridControl1.TabIndex = 1
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Appearance.ColumnFilterButton.Options.UseTextOptions = True
        Me.GridView1.Appearance.ColumnFilterButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.ColumnFilterButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.ColumnFilterButtonActive.Options.UseTextOptions = True
        Me.GridView1.Appearance.ColumnFilterButtonActive.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.ColumnFilterButtonActive.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.CustomizationFormHint.Options.UseTextOptions = True
        Me.GridView1.Appearance.CustomizationFormHint.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.CustomizationFormHint.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.DetailTip.Options.UseTextOptions = True
        Me.GridView1.Appearance.DetailTip.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.DetailTip.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Empty.Options.UseTextOptions = True
        Me.GridView1.Appearance.Empty.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Empty.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.EvenRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FilterCloseButton.Options.UseTextOptions = True
        Me.GridView1.Appearance.FilterCloseButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FilterCloseButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FilterPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FixedLine.Options.UseTextOptions = True
        Me.GridView1.Appearance.FixedLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FixedLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FocusedCell.Options.UseTextOptions = True
        Me.GridView1.Appearance.FocusedCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FocusedCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FocusedRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupButton.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridView1.Appearance.HeaderPanel.Options.UseFont = True
        Me.GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HideSelectionRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.HideSelectionRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HideSelectionRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HorzLine.Options.UseTextOptions = True
        Me.GridView1.Appearance.HorzLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HorzLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HotTrackedRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.HotTrackedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HotTrackedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.NoSearchResults.Options.UseTextOptions = True
        Me.GridView1.Appearance.NoSearchResults.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.NoSearchResults.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.OddRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Preview.Options.UseTextOptions = True
        Me.GridView1.Appearance.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.GridView1.Appearance.Row.Options.UseFont = True
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.RowSeparator.Options.UseTextOptions = True
        Me.GridView1.Appearance.RowSeparator.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.RowSeparator.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.SelectedRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.TopNewRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.TopNewRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.TopNewRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.VertLine.Options.UseTextOptions = True
        Me.GridView1.Appearance.VertLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.VertLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.GridView1.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.ViewCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.EvenRow.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.FilterPanel.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.GroupFooter.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.GroupRow.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.Lines.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.Lines.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.Lines.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.OddRow.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.Preview.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.Row.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colGridIndex, Me.colIDNumber, Me.colFatoraID, Me.colItemID, Me.colDefultItemBarcode, Me.colItemName, Me.colSlahiaDate, Me.colUnitID, Me.colUnitName, Me.colUnitKmia, Me.colFatoraKmia, Me.colMaxUnitKmia, Me.colKmia, Me.colCurrSar, Me.GridItemAlKhasm, Me.colItemCost, Me.colSum, Me.colStoreID, Me.colItemGroup, Me.colItemAltasnef, Me.colItemAlwasf, Me.colItemSar, Me.colItemAledafat, Me.colStoreName, Me.colCarIDNo, Me.colItemHasSerialNumber, Me.colItemSarPay, Me.colItemSarPayJ, Me.colKmiaNisba, Me.colItemKmiaNisba, Me.colItemPartNumber, Me.colItemModel, Me.colItemSecondName, Me.colItemMadeYear, Me.colItemStoreName2, Me.colItemAlraqmAltejary, Me.colItemCarName, Me.colItemCarModel, Me.colItemGlassType, Me.colItemGlassColor, Me.colItemAlmaqas, Me.colMontajItemNisba, Me.colItemOnPay, Me.colDocumentType})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(67, 239, 264, 334)
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsCustomization.AllowFilter = False
        Me.GridView1.OptionsCustomization.AllowGroup = False
        Me.GridView1.OptionsFind.AllowFindPanel = False
        Me.GridView1.OptionsPrint.PrintDetails = True
        Me.GridView1.OptionsPrint.PrintFilterInfo = True
        Me.GridView1.OptionsPrint.PrintPreview = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowFooter = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'colGridIndex
        '
        Me.colGridIndex.AppearanceCell.Options.UseTextOptions = True
        Me.colGridIndex.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGridIndex.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGridIndex.AppearanceHeader.Options.UseTextOptions = True
        Me.colGridIndex.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colGridIndex.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colGridIndex.Caption = "ت.م"
        Me.colGridIndex.FieldName = "GridIndex"
        Me.colGridIndex.Name = "colGridIndex"
        Me.colGridIndex.OptionsColumn.AllowEdit = False
        Me.colGridIndex.OptionsColumn.AllowFocus = False
        Me.colGridIndex.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colGridIndex.OptionsColumn.AllowIncrementalSearch = False
        Me.colGridIndex.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[True]
        Me.colGridIndex.OptionsColumn.AllowMove = False
        Me.colGridIndex.OptionsColumn.AllowShowHide = False
        Me.colGridIndex.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colGridIndex.OptionsColumn.ReadOnly = True
        Me.colGridIndex.OptionsFilter.AllowFilter = False
        Me.colGridIndex.Width = 33
        '
        'colIDNumber
        '
        Me.colIDNumber.Caption = "IDNumber"
        Me.colIDNumber.FieldName = "IDNumber"
        Me.colIDNumber.Name = "colIDNumber"
        Me.colIDNumber.OptionsColumn.AllowEdit = False
        Me.colIDNumber.OptionsColumn.AllowFocus = False
        Me.colIDNumber.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colIDNumber.OptionsColumn.AllowIncrementalSearch = False
        Me.colIDNumber.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[True]
        Me.colIDNumber.OptionsColumn.AllowMove = False
        Me.colIDNumber.OptionsColumn.AllowShowHide = False
        Me.colIDNumber.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colIDNumber.OptionsColumn.ReadOnly = True
        Me.colIDNumber.OptionsFilter.AllowFilter = False
        '
        'colFatoraID
        '
        Me.colFatoraID.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraID.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraID.Caption = "رقم الفاتورة"
        Me.colFatoraID.FieldName = "FatoraID"
        Me.colFatoraID.Name = "colFatoraID"
        Me.colFatoraID.OptionsColumn.AllowFocus = False
        Me.colFatoraID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colFatoraID.OptionsColumn.ReadOnly = True
        Me.colFatoraID.Visible = True
        Me.colFatoraID.VisibleIndex = 0
        Me.colFatoraID.Width = 72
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
        Me.colItemID.MaxWidth = 75
        Me.colItemID.MinWidth = 75
        Me.colItemID.Name = "colItemID"
        Me.colItemID.OptionsColumn.AllowFocus = False
        Me.colItemID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemID.OptionsColumn.ReadOnly = True
        Me.colItemID.OptionsFilter.AllowFilter = False
        Me.colItemID.Visible = True
        Me.colItemID.VisibleIndex = 1
        '
        'colDefultItemBarcode
        '
        Me.colDefultItemBarcode.AppearanceCell.Options.UseTextOptions = True
        Me.colDefultItemBarcode.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDefultItemBarcode.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDefultItemBarcode.AppearanceHeader.Options.UseTextOptions = True
        Me.colDefultItemBarcode.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDefultItemBarcode.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDefultItemBarcode.Caption = "الباركود"
        Me.colDefultItemBarcode.FieldName = "DefultItemBarcode"
        Me.colDefultItemBarcode.MaxWidth = 100
        Me.colDefultItemBarcode.Name = "colDefultItemBarcode"
        Me.colDefultItemBarcode.OptionsColumn.AllowFocus = False
        Me.colDefultItemBarcode.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colDefultItemBarcode.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colDefultItemBarcode.OptionsColumn.ReadOnly = True
        Me.colDefultItemBarcode.OptionsFilter.AllowFilter = False
        '
        'colItemName
        '
        Me.colItemName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.Caption = "اسم الصنف"
        Me.colItemName.FieldName = "ItemName"
        Me.colItemName.MinWidth = 85
        Me.colItemName.Name = "colItemName"
        Me.colItemName.OptionsColumn.AllowFocus = False
        Me.colItemName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemName.OptionsColumn.ReadOnly = True
        Me.colItemName.OptionsFilter.AllowFilter = False
        Me.colItemName.Visible = True
        Me.colItemName.VisibleIndex = 2
        Me.colItemName.Width = 204
        '
        'colSlahiaDate
        '
        Me.colSlahiaDate.AppearanceCell.Options.UseTextOptions = True
        Me.colSlahiaDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSlahiaDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSlahiaDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colSlahiaDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSlahiaDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSlahiaDate.Caption = "الصلاحية"
        Me.colSlahiaDate.FieldName = "SlahiaDate"
        Me.colSlahiaDate.MaxWidth = 85
        Me.colSlahiaDate.MinWidth = 85
        Me.colSlahiaDate.Name = "colSlahiaDate"
        Me.colSlahiaDate.OptionsColumn.AllowFocus = False
        Me.colSlahiaDate.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colSlahiaDate.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colSlahiaDate.OptionsColumn.ReadOnly = True
        Me.colSlahiaDate.OptionsFilter.AllowFilter = False
        Me.colSlahiaDate.Width = 85
        '
        'colUnitID
        '
        Me.colUnitID.Caption = "UnitID"
        Me.colUnitID.FieldName = "UnitID"
        Me.colUnitID.Name = "colUnitID"
        Me.colUnitID.OptionsColumn.AllowEdit = False
        Me.colUnitID.OptionsColumn.AllowFocus = False
        Me.colUnitID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colUnitID.OptionsColumn.AllowIncrementalSearch = False
        Me.colUnitID.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[True]
        Me.colUnitID.OptionsColumn.AllowMove = False
        Me.colUnitID.OptionsColumn.AllowShowHide = False
        Me.colUnitID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colUnitID.OptionsColumn.ReadOnly = True
        Me.colUnitID.OptionsFilter.AllowFilter = False
        '
        'colUnitName
        '
        Me.colUnitName.AppearanceCell.Options.UseTextOptions = True
        Me.colUnitName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUnitName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUnitName.AppearanceHeader.Options.UseTextOptions = True
        Me.colUnitName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUnitName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUnitName.Caption = "الوحدة"
        Me.colUnitName.FieldName = "UnitName"
        Me.colUnitName.MaxWidth = 100
        Me.colUnitName.MinWidth = 85
        Me.colUnitName.Name = "colUnitName"
        Me.colUnitName.OptionsColumn.AllowFocus = False
        Me.colUnitName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colUnitName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colUnitName.OptionsColumn.ReadOnly = True
        Me.colUnitName.OptionsFilter.AllowFilter = False
        Me.colUnitName.Visible = True
        Me.colUnitName.VisibleIndex = 3
        Me.colUnitName.Width = 100
        '
        'colUnitKmia
        '
        Me.colUnitKmia.Caption = "UnitKmia"
        Me.colUnitKmia.FieldName = "UnitKmia"
        Me.colUnitKmia.Name = "colUnitKmia"
        Me.colUnitKmia.OptionsColumn.AllowEdit = False
        Me.colUnitKmia.OptionsColumn.AllowFocus = False
        Me.colUnitKmia.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colUnitKmia.OptionsColumn.AllowIncrementalSearch = False
        Me.colUnitKmia.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[True]
        Me.colUnitKmia.OptionsColumn.AllowMove = False
        Me.colUnitKmia.OptionsColumn.AllowShowHide = False
        Me.colUnitKmia.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colUnitKmia.OptionsColumn.ReadOnly = True
        Me.colUnitKmia.OptionsFilter.AllowFilter = False
        '
        'colFatoraKmia
        '
        Me.colFatoraKmia.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraKmia.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraKmia.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraKmia.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraKmia.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraKmia.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraKmia.Caption = "الكمية"
        Me.colFatoraKmia.FieldName = "FatoraKmia"
        Me.colFatoraKmia.MaxWidth = 100
        Me.colFatoraKmia.MinWidth = 85
        Me.colFatoraKmia.Name = "colFatoraKmia"
        Me.colFatoraKmia.OptionsColumn.AllowFocus = False
        Me.colFatoraKmia.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colFatoraKmia.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colFatoraKmia.OptionsColumn.ReadOnly = True
        Me.colFatoraKmia.OptionsFilter.AllowFilter = False
        Me.colFatoraKmia.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "FatoraKmia", "{0:0.###}")})
        Me.colFatoraKmia.Visible = True
        Me.colFatoraKmia.VisibleIndex = 4
        Me.colFatoraKmia.Width = 100
        '
        'colMaxUnitKmia
        '
        Me.colMaxUnitKmia.AppearanceCell.Options.UseTextOptions = True
        Me.colMaxUnitKmia.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMaxUnitKmia.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMaxUnitKmia.AppearanceHeader.Options.UseTextOptions = True
        Me.colMaxUnitKmia.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMaxUnitKmia.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMaxUnitKmia.Caption = "الكمية بالوحدة"
        Me.colMaxUnitKmia.FieldName = "MaxUnitKmia"
        Me.colMaxUnitKmia.MaxWidth = 100
        Me.colMaxUnitKmia.MinWidth = 85
        Me.colMaxUnitKmia.Name = "colMaxUnitKmia"
        Me.colMaxUnitKmia.OptionsColumn.AllowFocus = False
        Me.colMaxUnitKmia.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colMaxUnitKmia.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colMaxUnitKmia.OptionsColumn.ReadOnly = True
        Me.colMaxUnitKmia.Width = 85
        '
        'colKmia
        '
        Me.colKmia.AppearanceCell.Options.UseTextOptions = True
        Me.colKmia.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmia.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmia.AppearanceHeader.Options.UseTextOptions = True
        Me.colKmia.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmia.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmia.Caption = "Kmia=FatoraKmia*UnitKmia"
        Me.colKmia.FieldName = "Kmia"
        Me.colKmia.Name = "colKmia"
        Me.colKmia.OptionsColumn.AllowEdit = False
        Me.colKmia.OptionsColumn.AllowFocus = False
        Me.colKmia.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colKmia.OptionsColumn.AllowIncrementalSearch = False
        Me.colKmia.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[True]
        Me.colKmia.OptionsColumn.AllowMove = False
        Me.colKmia.OptionsColumn.AllowShowHide = False
        Me.colKmia.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colKmia.OptionsColumn.ReadOnly = True
        Me.colKmia.OptionsFilter.AllowFilter = False
        Me.colKmia.Width = 57
        '
        'colCurrSar
        '
        Me.colCurrSar.AppearanceCell.Options.UseTextOptions = True
        Me.colCurrSar.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrSar.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCurrSar.AppearanceHeader.Options.UseTextOptions = True
        Me.colCurrSar.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrSar.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCurrSar.Caption = "السعر"
        Me.colCurrSar.FieldName = "CurrSar"
        Me.colCurrSar.MaxWidth = 100
        Me.colCurrSar.MinWidth = 85
        Me.colCurrSar.Name = "colCurrSar"
        Me.colCurrSar.OptionsColumn.AllowFocus = False
        Me.colCurrSar.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colCurrSar.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colCurrSar.OptionsColumn.ReadOnly = True
        Me.colCurrSar.OptionsFilter.AllowFilter = False
        Me.colCurrSar.Visible = True
        Me.colCurrSar.VisibleIndex = 5
        Me.colCurrSar.Width = 100
        '
        'GridItemAlKhasm
        '
        Me.GridItemAlKhasm.AppearanceCell.Options.UseTextOptions = True
        Me.GridItemAlKhasm.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridItemAlKhasm.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridItemAlKhasm.AppearanceHeader.Options.UseTextOptions = True
        Me.GridItemAlKhasm.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridItemAlKhasm.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridItemAlKhasm.Caption = "الخصم"
        Me.GridItemAlKhasm.FieldName = "ItemAlKhasm"
        Me.GridItemAlKhasm.Name = "GridItemAlKhasm"
        Me.GridItemAlKhasm.OptionsColumn.AllowEdit = False
        Me.GridItemAlKhasm.OptionsColumn.AllowFocus = False
        Me.GridItemAlKhasm.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridItemAlKhasm.OptionsColumn.AllowIncrementalSearch = False
        Me.GridItemAlKhasm.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridItemAlKhasm.OptionsColumn.AllowMove = False
        Me.GridItemAlKhasm.OptionsColumn.AllowShowHide = False
        Me.GridItemAlKhasm.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridItemAlKhasm.OptionsColumn.ReadOnly = True
        Me.GridItemAlKhasm.OptionsFilter.AllowFilter = False
        Me.GridItemAlKhasm.Width = 72
        '
        'colItemCost
        '
        Me.colItemCost.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCost.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCost.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCost.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCost.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCost.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCost.Caption = "سعر التكلفة - دينار"
        Me.colItemCost.FieldName = "ItemCost"
        Me.colItemCost.MaxWidth = 110
        Me.colItemCost.MinWidth = 105
        Me.colItemCost.Name = "colItemCost"
        Me.colItemCost.OptionsColumn.AllowFocus = False
        Me.colItemCost.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemCost.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemCost.OptionsColumn.ReadOnly = True
        Me.colItemCost.OptionsFilter.AllowFilter = False
        Me.colItemCost.Width = 110
        '
        'colSum
        '
        Me.colSum.AppearanceCell.Options.UseTextOptions = True
        Me.colSum.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSum.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSum.AppearanceHeader.Options.UseTextOptions = True
        Me.colSum.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSum.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSum.Caption = "المجموع"
        Me.colSum.FieldName = "Sum"
        Me.colSum.MaxWidth = 100
        Me.colSum.MinWidth = 85
        Me.colSum.Name = "colSum"
        Me.colSum.OptionsColumn.AllowFocus = False
        Me.colSum.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colSum.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colSum.OptionsColumn.ReadOnly = True
        Me.colSum.OptionsFilter.AllowFilter = False
        Me.colSum.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Sum", "{0:n3}")})
        Me.colSum.Visible = True
        Me.colSum.VisibleIndex = 6
        Me.colSum.Width = 100
        '
        'colStoreID
        '
        Me.colStoreID.AppearanceCell.Options.UseTextOptions = True
        Me.colStoreID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStoreID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colStoreID.AppearanceHeader.Options.UseTextOptions = True
        Me.colStoreID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStoreID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colStoreID.Caption = "StoreID"
        Me.colStoreID.FieldName = "StoreID"
        Me.colStoreID.Name = "colStoreID"
        Me.colStoreID.OptionsColumn.AllowEdit = False
        Me.colStoreID.OptionsColumn.AllowFocus = False
        Me.colStoreID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colStoreID.OptionsColumn.AllowIncrementalSearch = False
        Me.colStoreID.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[True]
        Me.colStoreID.OptionsColumn.AllowMove = False
        Me.colStoreID.OptionsColumn.AllowShowHide = False
        Me.colStoreID.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colStoreID.OptionsColumn.ReadOnly = True
        Me.colStoreID.OptionsFilter.AllowFilter = False
        '
        'colItemGroup
        '
        Me.colItemGroup.AppearanceCell.Options.UseTextOptions = True
        Me.colItemGroup.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemGroup.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemGroup.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemGroup.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemGroup.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemGroup.Caption = "المجموعة"
        Me.colItemGroup.FieldName = "ItemGroup"
        Me.colItemGroup.Name = "colItemGroup"
        Me.colItemGroup.OptionsColumn.AllowFocus = False
        Me.colItemGroup.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemGroup.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemGroup.OptionsColumn.ReadOnly = True
        Me.colItemGroup.OptionsFilter.AllowFilter = False
        '
        'colItemAltasnef
        '
        Me.colItemAltasnef.AppearanceCell.Options.UseTextOptions = True
        Me.colItemAltasnef.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAltasnef.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAltasnef.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemAltasnef.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAltasnef.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAltasnef.Caption = "التصنيف"
        Me.colItemAltasnef.FieldName = "ItemAltasnef"
        Me.colItemAltasnef.Name = "colItemAltasnef"
        Me.colItemAltasnef.OptionsColumn.AllowFocus = False
        Me.colItemAltasnef.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemAltasnef.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemAltasnef.OptionsColumn.ReadOnly = True
        Me.colItemAltasnef.OptionsFilter.AllowFilter = False
        '
        'colItemAlwasf
        '
        Me.colItemAlwasf.AppearanceCell.Options.UseTextOptions = True
        Me.colItemAlwasf.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAlwasf.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAlwasf.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemAlwasf.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAlwasf.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAlwasf.Caption = "الوصف"
        Me.colItemAlwasf.FieldName = "ItemAlwasf"
        Me.colItemAlwasf.Name = "colItemAlwasf"
        Me.colItemAlwasf.OptionsColumn.AllowFocus = False
        Me.colItemAlwasf.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemAlwasf.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemAlwasf.OptionsColumn.ReadOnly = True
        Me.colItemAlwasf.OptionsFilter.AllowFilter = False
        '
        'colItemSar
        '
        Me.colItemSar.Caption = "colItemSar"
        Me.colItemSar.FieldName = "ItemSar"
        Me.colItemSar.Name = "colItemSar"
        Me.colItemSar.OptionsColumn.AllowEdit = False
        Me.colItemSar.OptionsColumn.AllowFocus = False
        Me.colItemSar.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemSar.OptionsColumn.AllowIncrementalSearch = False
        Me.colItemSar.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemSar.OptionsColumn.AllowMove = False
        Me.colItemSar.OptionsColumn.AllowShowHide = False
        Me.colItemSar.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemSar.OptionsColumn.ReadOnly = True
        '
        'colItemAledafat
        '
        Me.colItemAledafat.AppearanceCell.Options.UseTextOptions = True
        Me.colItemAledafat.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAledafat.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAledafat.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemAledafat.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAledafat.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAledafat.Caption = "ItemAledafat"
        Me.colItemAledafat.FieldName = "ItemAledafat"
        Me.colItemAledafat.Name = "colItemAledafat"
        Me.colItemAledafat.OptionsColumn.AllowEdit = False
        Me.colItemAledafat.OptionsColumn.AllowFocus = False
        Me.colItemAledafat.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemAledafat.OptionsColumn.AllowIncrementalSearch = False
        Me.colItemAledafat.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemAledafat.OptionsColumn.AllowMove = False
        Me.colItemAledafat.OptionsColumn.AllowShowHide = False
        Me.colItemAledafat.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemAledafat.OptionsColumn.ReadOnly = True
        '
        'colStoreName
        '
        Me.colStoreName.AppearanceCell.Options.UseTextOptions = True
        Me.colStoreName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStoreName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colStoreName.AppearanceHeader.Options.UseTextOptions = True
        Me.colStoreName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStoreName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colStoreName.Caption = "اسم المخزن"
        Me.colStoreName.FieldName = "StoreName"
        Me.colStoreName.MinWidth = 85
        Me.colStoreName.Name = "colStoreName"
        Me.colStoreName.OptionsColumn.AllowFocus = False
        Me.colStoreName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colStoreName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colStoreName.OptionsColumn.ReadOnly = True
        Me.colStoreName.Width = 100
        '
        'colCarIDNo
        '
        Me.colCarIDNo.AppearanceCell.Options.UseTextOptions = True
        Me.colCarIDNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarIDNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarIDNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colCarIDNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarIDNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarIDNo.Caption = "رقم الهيكل"
        Me.colCarIDNo.FieldName = "CarIDNo"
        Me.colCarIDNo.Name = "colCarIDNo"
        Me.colCarIDNo.OptionsColumn.AllowFocus = False
        Me.colCarIDNo.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colCarIDNo.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colCarIDNo.OptionsColumn.ReadOnly = True
        '
        'colItemHasSerialNumber
        '
        Me.colItemHasSerialNumber.Caption = "ItemHasSerialNumber"
        Me.colItemHasSerialNumber.FieldName = "ItemHasSerialNumber"
        Me.colItemHasSerialNumber.Name = "colItemHasSerialNumber"
        Me.colItemHasSerialNumber.OptionsColumn.AllowEdit = False
        Me.colItemHasSerialNumber.OptionsColumn.AllowFocus = False
        Me.colItemHasSerialNumber.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemHasSerialNumber.OptionsColumn.AllowIncrementalSearch = False
        Me.colItemHasSerialNumber.OptionsColumn.AllowMerge = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemHasSerialNumber.OptionsColumn.AllowMove = False
        Me.colItemHasSerialNumber.OptionsColumn.AllowShowHide = False
        Me.colItemHasSerialNumber.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemHasSerialNumber.OptionsColumn.ReadOnly = True
        '
        'colItemSarPay
        '
        Me.colItemSarPay.AppearanceCell.Options.UseTextOptions = True
        Me.colItemSarPay.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSarPay.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSarPay.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemSarPay.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSarPay.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSarPay.Caption = "السعر الأول"
        Me.colItemSarPay.FieldName = "ItemSarPay"
        Me.colItemSarPay.MaxWidth = 100
        Me.colItemSarPay.MinWidth = 85
        Me.colItemSarPay.Name = "colItemSarPay"
        Me.colItemSarPay.OptionsColumn.AllowFocus = False
        Me.colItemSarPay.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemSarPay.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemSarPay.OptionsColumn.ReadOnly = True
        '
        'colItemSarPayJ
        '
        Me.colItemSarPayJ.AppearanceCell.Options.UseTextOptions = True
        Me.colItemSarPayJ.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSarPayJ.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSarPayJ.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemSarPayJ.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSarPayJ.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSarPayJ.Caption = "السعر الثاني"
        Me.colItemSarPayJ.FieldName = "ItemSarPayJ"
        Me.colItemSarPayJ.MaxWidth = 100
        Me.colItemSarPayJ.MinWidth = 85
        Me.colItemSarPayJ.Name = "colItemSarPayJ"
        Me.colItemSarPayJ.OptionsColumn.AllowFocus = False
        Me.colItemSarPayJ.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemSarPayJ.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemSarPayJ.OptionsColumn.ReadOnly = True
        '
        'colKmiaNisba
        '
        Me.colKmiaNisba.Caption = "KmiaNisba"
        Me.colKmiaNisba.FieldName = "KmiaNisba"
        Me.colKmiaNisba.Name = "colKmiaNisba"
        Me.colKmiaNisba.OptionsColumn.AllowShowHide = False
        '
        'colItemKmiaNisba
        '
        Me.colItemKmiaNisba.Caption = "ItemKmiaNisba"
        Me.colItemKmiaNisba.FieldName = "ItemKmiaNisba"
        Me.colItemKmiaNisba.Name = "colItemKmiaNisba"
        Me.colItemKmiaNisba.OptionsColumn.AllowShowHide = False
        '
        'colItemPartNumber
        '
        Me.colItemPartNumber.AppearanceCell.Options.UseTextOptions = True
        Me.colItemPartNumber.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemPartNumber.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemPartNumber.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemPartNumber.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemPartNumber.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemPartNumber.Caption = "رقم القطعة"
        Me.colItemPartNumber.FieldName = "ItemPartNumber"
        Me.colItemPartNumber.Name = "colItemPartNumber"
        Me.colItemPartNumber.OptionsColumn.AllowFocus = False
        Me.colItemPartNumber.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemPartNumber.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemPartNumber.OptionsColumn.ReadOnly = True
        '
        'colItemModel
        '
        Me.colItemModel.AppearanceCell.Options.UseTextOptions = True
        Me.colItemModel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemModel.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemModel.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemModel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemModel.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemModel.Caption = "الموديل"
        Me.colItemModel.FieldName = "ItemModel"
        Me.colItemModel.Name = "colItemModel"
        Me.colItemModel.OptionsColumn.AllowFocus = False
        Me.colItemModel.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemModel.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemModel.OptionsColumn.ReadOnly = True
        '
        'colItemSecondName
        '
        Me.colItemSecondName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemSecondName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSecondName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSecondName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemSecondName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSecondName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSecondName.Caption = "الاسم التجاري"
        Me.colItemSecondName.FieldName = "ItemSecondName"
        Me.colItemSecondName.Name = "colItemSecondName"
        Me.colItemSecondName.OptionsColumn.AllowFocus = False
        Me.colItemSecondName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemSecondName.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemSecondName.OptionsColumn.ReadOnly = True
        '
        'colItemMadeYear
        '
        Me.colItemMadeYear.AppearanceCell.Options.UseTextOptions = True
        Me.colItemMadeYear.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemMadeYear.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemMadeYear.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemMadeYear.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemMadeYear.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemMadeYear.Caption = "سنة الصنع"
        Me.colItemMadeYear.FieldName = "ItemMadeYear"
        Me.colItemMadeYear.Name = "colItemMadeYear"
        Me.colItemMadeYear.OptionsColumn.AllowFocus = False
        Me.colItemMadeYear.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemMadeYear.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemMadeYear.OptionsColumn.ReadOnly = True
        '
        'colItemStoreName2
        '
        Me.colItemStoreName2.AppearanceCell.Options.UseTextOptions = True
        Me.colItemStoreName2.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemStoreName2.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemStoreName2.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemStoreName2.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemStoreName2.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemStoreName2.Caption = "مكان التخزين"
        Me.colItemStoreName2.FieldName = "ItemStoreName"
        Me.colItemStoreName2.Name = "colItemStoreName2"
        Me.colItemStoreName2.OptionsColumn.AllowFocus = False
        Me.colItemStoreName2.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemStoreName2.OptionsColumn.ReadOnly = True
        '
        'colItemAlraqmAltejary
        '
        Me.colItemAlraqmAltejary.AppearanceCell.Options.UseTextOptions = True
        Me.colItemAlraqmAltejary.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAlraqmAltejary.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAlraqmAltejary.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemAlraqmAltejary.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAlraqmAltejary.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAlraqmAltejary.Caption = "الرقم التجاري"
        Me.colItemAlraqmAltejary.FieldName = "ItemAlraqmAltejary"
        Me.colItemAlraqmAltejary.Name = "colItemAlraqmAltejary"
        Me.colItemAlraqmAltejary.OptionsColumn.AllowFocus = False
        Me.colItemAlraqmAltejary.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemAlraqmAltejary.OptionsColumn.ReadOnly = True
        '
        'colItemCarName
        '
        Me.colItemCarName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCarName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCarName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCarName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCarName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCarName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCarName.Caption = "اسم السيارة"
        Me.colItemCarName.FieldName = "ItemCarName"
        Me.colItemCarName.Name = "colItemCarName"
        Me.colItemCarName.OptionsColumn.AllowFocus = False
        Me.colItemCarName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemCarName.OptionsColumn.ReadOnly = True
        '
        'colItemCarModel
        '
        Me.colItemCarModel.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCarModel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCarModel.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCarModel.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCarModel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCarModel.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCarModel.Caption = "الموديل"
        Me.colItemCarModel.FieldName = "ItemCarModel"
        Me.colItemCarModel.Name = "colItemCarModel"
        Me.colItemCarModel.OptionsColumn.AllowFocus = False
        Me.colItemCarModel.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemCarModel.OptionsColumn.ReadOnly = True
        '
        'colItemGlassType
        '
        Me.colItemGlassType.AppearanceCell.Options.UseTextOptions = True
        Me.colItemGlassType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemGlassType.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemGlassType.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemGlassType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemGlassType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemGlassType.Caption = "نوع الزجاج"
        Me.colItemGlassType.FieldName = "ItemGlassType"
        Me.colItemGlassType.Name = "colItemGlassType"
        Me.colItemGlassType.OptionsColumn.AllowFocus = False
        Me.colItemGlassType.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemGlassType.OptionsColumn.ReadOnly = True
        '
        'colItemGlassColor
        '
        Me.colItemGlassColor.AppearanceCell.Options.UseTextOptions = True
        Me.colItemGlassColor.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemGlassColor.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemGlassColor.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemGlassColor.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemGlassColor.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemGlassColor.Caption = "لون الزجاج"
        Me.colItemGlassColor.FieldName = "ItemGlassColor"
        Me.colItemGlassColor.Name = "colItemGlassColor"
        Me.colItemGlassColor.OptionsColumn.AllowFocus = False
        Me.colItemGlassColor.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemGlassColor.OptionsColumn.ReadOnly = True
        '
        'colItemAlmaqas
        '
        Me.colItemAlmaqas.AppearanceCell.Options.UseTextOptions = True
        Me.colItemAlmaqas.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAlmaqas.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAlmaqas.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemAlmaqas.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAlmaqas.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAlmaqas.Caption = "المقاس"
        Me.colItemAlmaqas.FieldName = "ItemAlmaqas"
        Me.colItemAlmaqas.Name = "colItemAlmaqas"
        Me.colItemAlmaqas.OptionsColumn.AllowFocus = False
        Me.colItemAlmaqas.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colItemAlmaqas.OptionsColumn.ReadOnly = True
        '
        'colMontajItemNisba
        '
        Me.colMontajItemNisba.AppearanceCell.Options.UseTextOptions = True
        Me.colMontajItemNisba.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajItemNisba.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajItemNisba.AppearanceHeader.Options.UseTextOptions = True
        Me.colMontajItemNisba.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajItemNisba.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajItemNisba.Caption = "نسبة المنتج"
        Me.colMontajItemNisba.FieldName = "MontajItemNisba"
        Me.colMontajItemNisba.MaxWidth = 100
        Me.colMontajItemNisba.MinWidth = 85
        Me.colMontajItemNisba.Name = "colMontajItemNisba"
        Me.colMontajItemNisba.OptionsColumn.AllowFocus = False
        Me.colMontajItemNisba.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[True]
        Me.colMontajItemNisba.OptionsColumn.ReadOnly = True
        '
        'colItemOnPay
        '
        Me.colItemOnPay.Caption = "ItemOnPay"
        Me.colItemOnPay.FieldName = "ItemOnPay"
        Me.colItemOnPay.Name = "colItemOnPay"
        Me.colItemOnPay.OptionsColumn.AllowShowHide = False
        Me.colItemOnPay.OptionsColumn.ShowInCustomizationForm = False
        '
        'colDocumentType
        '
        Me.colDocumentType.Caption = "colDocumentType"
        Me.colDocumentType.FieldName = "DocumentType"
        Me.colDocumentType.Name = "colDocumentType"
        Me.colDocumentType.OptionsColumn.AllowShowHide = False
        Me.colDocumentType.OptionsColumn.ShowInCustomizationForm = False
        '
        'FrmFinalTableFatora
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(836, 595)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.GroupControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmFinalTableFatora"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "الفواتير"
        Me.Text = "فــاتورة نهائيــة"
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.GroupSetCost, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupSetCost.ResumeLayout(False)
        Me.GroupSetCost.PerformLayout()
        CType(Me.TextAlmadfoo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeMelsavel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
