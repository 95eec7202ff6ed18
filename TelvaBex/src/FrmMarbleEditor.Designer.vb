Partial Class FrmMarbleEditor
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMarbleEditor))
        Me.components = New System.ComponentModel.Container()
        Me.UnitIcons = New DevExpress.Utils.SvgImageCollection(Me.components)
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.GroupLines = New DevExpress.XtraEditors.GroupControl()
        Me.GridControlLines = New DevExpress.XtraGrid.GridControl()
        Me.GridViewLines = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colLineKey = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineLength = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineWidth = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineCount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineThickness = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineArea = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineParcel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineOps = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineOpsAmount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.LineDimRepository = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.LineCountRepository = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.LineParcelRepository = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.GroupEdges = New DevExpress.XtraEditors.GroupControl()
        Me.EdgeDrawing = New TelvaBex.VelratoMarbleEdgeControl()
        Me.PanelPresets = New DevExpress.XtraEditors.PanelControl()
        Me.BtnLengthOne = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnLengthTwo = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnWidthOne = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnWidthTwo = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnLengthWidth = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnLengthTwoWidths = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAllEdges = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClearEdges = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupOperations = New DevExpress.XtraEditors.GroupControl()
        Me.PanelCutWage = New DevExpress.XtraEditors.PanelControl()
        Me.CutLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.LblCut = New DevExpress.XtraEditors.LabelControl()
        Me.CutTechnician = New DevExpress.XtraEditors.LookUpEdit()
        Me.LblCutRate = New DevExpress.XtraEditors.LabelControl()
        Me.CutRate = New DevExpress.XtraEditors.TextEdit()
        Me.LblCutArea = New DevExpress.XtraEditors.LabelControl()
        Me.CutArea = New DevExpress.XtraEditors.TextEdit()
        Me.LblCutEdges = New DevExpress.XtraEditors.LabelControl()
        Me.CutEdgesBox = New DevExpress.XtraEditors.TextEdit()
        Me.CutManualQuantity = New DevExpress.XtraEditors.TextEdit()
        Me.LblCutAmount = New DevExpress.XtraEditors.LabelControl()
        Me.CutAmount = New DevExpress.XtraEditors.TextEdit()
        Me.CutNote = New DevExpress.XtraEditors.LabelControl()
        Me.GridControlOperations = New DevExpress.XtraGrid.GridControl()
        Me.GridViewOperations = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colOperationID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colServiceItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEdgesValue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colServiceName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEdges = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSalesUnit = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colQuantity = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSellingPrice = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSellingAmount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTechnicianName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWageRate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWageUnit = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWageAmount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ServiceLookup = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.QuantityRepository = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.PriceRepository = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.UnitRepository = New DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox()
        Me.WageUnitRepository = New DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox()
        Me.TechnicianLookup = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnConfirm = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNewRow = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDeleteRow = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnApplyToLines = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSketchNotes = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.UnitIcons, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupLines, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupLines.SuspendLayout()
        CType(Me.GridControlLines, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewLines, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LineDimRepository, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LineCountRepository, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LineParcelRepository, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupEdges, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupEdges.SuspendLayout()
        CType(Me.PanelPresets, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelPresets.SuspendLayout()
        CType(Me.GroupOperations, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupOperations.SuspendLayout()
        CType(Me.PanelCutWage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelCutWage.SuspendLayout()
        Me.CutLayout.SuspendLayout()
        CType(Me.CutTechnician.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CutRate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CutArea.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CutEdgesBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CutManualQuantity.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CutAmount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControlOperations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewOperations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ServiceLookup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.QuantityRepository, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PriceRepository, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UnitRepository, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WageUnitRepository, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TechnicianLookup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'UnitIcons
        '
        Me.UnitIcons.ImageSize = New System.Drawing.Size(16, 16)
        Me.UnitIcons.Add("linear", CType(resources.GetObject("UnitIcon.linear"), DevExpress.Utils.Svg.SvgImage))
        Me.UnitIcons.Add("area", CType(resources.GetObject("UnitIcon.area"), DevExpress.Utils.Svg.SvgImage))
        Me.UnitIcons.Add("piece", CType(resources.GetObject("UnitIcon.piece"), DevExpress.Utils.Svg.SvgImage))
        Me.UnitIcons.Add("operation", CType(resources.GetObject("UnitIcon.operation"), DevExpress.Utils.Svg.SvgImage))
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Text = DefaultTitleText
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Text = "اكتب المقاس، حدّد الحواف من الرسم أو الأزرار، ثم أدخل المصنعيات سطرًا سطرًا كالق" &
    "يد."
        '
        'GroupLines
        '
        Me.GroupLines.Name = "GroupLines"
        Me.GroupLines.Text = DefaultLinesCaption
        Me.GroupLines.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupLines.Height = 94
        Me.GroupLines.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupLines.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.GroupLines.AppearanceCaption.Options.UseFont = True
        '
        'GridControlLines
        '
        Me.GridControlLines.Name = "GridControlLines"
        Me.GridControlLines.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControlLines.TabIndex = 0
        Me.GridControlLines.MainView = Me.GridViewLines
        Me.GridControlLines.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.LineDimRepository, Me.LineCountRepository, Me.LineParcelRepository})
        Me.GridControlLines.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewLines})
        '
        'LineDimRepository
        '
        Me.LineDimRepository.Name = "LineDimRepository"
        Me.LineDimRepository.AutoHeight = False
        Me.LineDimRepository.Appearance.Options.UseTextOptions = True
        Me.LineDimRepository.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        '
        'LineCountRepository
        '
        Me.LineCountRepository.Name = "LineCountRepository"
        Me.LineCountRepository.AutoHeight = False
        Me.LineCountRepository.Appearance.Options.UseTextOptions = True
        Me.LineCountRepository.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        '
        'LineParcelRepository
        '
        Me.LineParcelRepository.Name = "LineParcelRepository"
        Me.LineParcelRepository.AutoHeight = False
        Me.LineParcelRepository.Appearance.Options.UseTextOptions = True
        Me.LineParcelRepository.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        '
        'GridViewLines
        '
        Me.GridViewLines.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewLines.Appearance.Row.Options.UseFont = True
        Me.GridViewLines.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewLines.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewLines.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewLines.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.GridViewLines.Appearance.HeaderPanel.Options.UseFont = True
        Me.GridViewLines.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewLines.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewLines.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewLines.Appearance.SelectedRow.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewLines.Appearance.SelectedRow.Options.UseFont = True
        Me.GridViewLines.Appearance.SelectedRow.Options.UseTextOptions = True
        Me.GridViewLines.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewLines.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewLines.Name = "GridViewLines"
        Me.GridViewLines.GridControl = Me.GridControlLines
        Me.GridViewLines.RowHeight = 26
        Me.GridViewLines.ColumnPanelRowHeight = 26
        Me.GridViewLines.OptionsBehavior.Editable = True
        Me.GridViewLines.OptionsNavigation.EnterMoveNextColumn = True
        Me.GridViewLines.OptionsSelection.MultiSelect = True
        Me.GridViewLines.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect
        Me.GridViewLines.OptionsSelection.CheckBoxSelectorColumnWidth = 32
        Me.GridViewLines.OptionsSelection.ShowCheckBoxSelectorInColumnHeader = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridViewLines.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewLines.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.GridViewLines.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridViewLines.OptionsView.ColumnAutoWidth = True
        Me.GridViewLines.OptionsView.ShowGroupPanel = False
        Me.GridViewLines.OptionsView.ShowIndicator = False
        Me.GridViewLines.OptionsView.ShowFooter = False
        Me.GridViewLines.OptionsCustomization.AllowGroup = False
        Me.GridViewLines.OptionsCustomization.AllowSort = False
        Me.GridViewLines.OptionsCustomization.AllowFilter = False
        Me.GridViewLines.OptionsCustomization.AllowColumnMoving = False
        Me.GridViewLines.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
        '
        'GroupLines.Controls
        '
        Me.GroupLines.Controls.Add(Me.GridControlLines)
        '
        'colLineKey
        '
        Me.colLineKey.Name = "colLineKey"
        Me.colLineKey.FieldName = "LineKey"
        Me.colLineKey.Caption = "المفتاح"
        Me.colLineKey.Visible = False
        Me.colLineKey.OptionsColumn.AllowEdit = False
        Me.colLineKey.OptionsColumn.ShowInCustomizationForm = False
        '
        'colLineNo
        '
        Me.colLineNo.Name = "colLineNo"
        Me.colLineNo.FieldName = "RowNumber"
        Me.colLineNo.Caption = "#"
        Me.colLineNo.Visible = True
        Me.colLineNo.VisibleIndex = 0
        Me.colLineNo.Width = 50
        Me.colLineNo.MinWidth = 44
        Me.colLineNo.OptionsColumn.AllowEdit = False
        Me.colLineNo.OptionsColumn.ReadOnly = True
        Me.colLineNo.AppearanceCell.Options.UseTextOptions = True
        Me.colLineNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colLineNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colLineNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colLineLength
        '
        Me.colLineLength.Name = "colLineLength"
        Me.colLineLength.FieldName = "LengthCm"
        Me.colLineLength.Caption = "الطول سم"
        Me.colLineLength.ColumnEdit = Me.LineDimRepository
        Me.colLineLength.Visible = True
        Me.colLineLength.VisibleIndex = 1
        Me.colLineLength.Width = 95
        Me.colLineLength.MinWidth = 80
        Me.colLineLength.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colLineLength.DisplayFormat.FormatString = "0.###"
        Me.colLineLength.DisplayFormat.Format = System.Globalization.CultureInfo.InvariantCulture
        Me.colLineLength.AppearanceCell.Options.UseTextOptions = True
        Me.colLineLength.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineLength.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colLineLength.AppearanceHeader.Options.UseTextOptions = True
        Me.colLineLength.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineLength.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colLineWidth
        '
        Me.colLineWidth.Name = "colLineWidth"
        Me.colLineWidth.FieldName = "WidthCm"
        Me.colLineWidth.Caption = "العرض سم"
        Me.colLineWidth.ColumnEdit = Me.LineDimRepository
        Me.colLineWidth.Visible = True
        Me.colLineWidth.VisibleIndex = 2
        Me.colLineWidth.Width = 95
        Me.colLineWidth.MinWidth = 80
        Me.colLineWidth.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colLineWidth.DisplayFormat.FormatString = "0.###"
        Me.colLineWidth.DisplayFormat.Format = System.Globalization.CultureInfo.InvariantCulture
        Me.colLineWidth.AppearanceCell.Options.UseTextOptions = True
        Me.colLineWidth.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineWidth.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colLineWidth.AppearanceHeader.Options.UseTextOptions = True
        Me.colLineWidth.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineWidth.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colLineCount
        '
        Me.colLineCount.Name = "colLineCount"
        Me.colLineCount.FieldName = "PieceCount"
        Me.colLineCount.Caption = "العدد"
        Me.colLineCount.ColumnEdit = Me.LineCountRepository
        Me.colLineCount.Visible = True
        Me.colLineCount.VisibleIndex = 3
        Me.colLineCount.Width = 70
        Me.colLineCount.MinWidth = 60
        Me.colLineCount.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colLineCount.DisplayFormat.FormatString = "0"
        Me.colLineCount.DisplayFormat.Format = System.Globalization.CultureInfo.InvariantCulture
        Me.colLineCount.AppearanceCell.Options.UseTextOptions = True
        Me.colLineCount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineCount.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colLineCount.AppearanceHeader.Options.UseTextOptions = True
        Me.colLineCount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineCount.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colLineThickness
        '
        Me.colLineThickness.Name = "colLineThickness"
        Me.colLineThickness.FieldName = "ThicknessCm"
        Me.colLineThickness.Caption = "السمك سم"
        Me.colLineThickness.ColumnEdit = Me.LineDimRepository
        Me.colLineThickness.Visible = True
        Me.colLineThickness.VisibleIndex = 4
        Me.colLineThickness.Width = 90
        Me.colLineThickness.MinWidth = 76
        Me.colLineThickness.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colLineThickness.DisplayFormat.FormatString = "0.###"
        Me.colLineThickness.DisplayFormat.Format = System.Globalization.CultureInfo.InvariantCulture
        Me.colLineThickness.AppearanceCell.Options.UseTextOptions = True
        Me.colLineThickness.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineThickness.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colLineThickness.AppearanceHeader.Options.UseTextOptions = True
        Me.colLineThickness.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineThickness.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colLineArea
        '
        Me.colLineArea.Name = "colLineArea"
        Me.colLineArea.FieldName = "AreaText"
        Me.colLineArea.Caption = "المساحة م²"
        Me.colLineArea.Visible = True
        Me.colLineArea.VisibleIndex = 5
        Me.colLineArea.Width = 100
        Me.colLineArea.MinWidth = 84
        Me.colLineArea.OptionsColumn.AllowEdit = False
        Me.colLineArea.OptionsColumn.ReadOnly = True
        Me.colLineArea.AppearanceCell.Options.UseTextOptions = True
        Me.colLineArea.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineArea.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colLineArea.AppearanceHeader.Options.UseTextOptions = True
        Me.colLineArea.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineArea.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colLineParcel
        '
        Me.colLineParcel.Name = "colLineParcel"
        Me.colLineParcel.FieldName = "ParcelReference"
        Me.colLineParcel.Caption = "مرجع الطرد"
        Me.colLineParcel.ColumnEdit = Me.LineParcelRepository
        Me.colLineParcel.Visible = True
        Me.colLineParcel.VisibleIndex = 6
        Me.colLineParcel.Width = 170
        Me.colLineParcel.MinWidth = 110
        Me.colLineParcel.AppearanceCell.Options.UseTextOptions = True
        Me.colLineParcel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineParcel.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colLineParcel.AppearanceHeader.Options.UseTextOptions = True
        Me.colLineParcel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineParcel.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colLineOps
        '
        Me.colLineOps.Name = "colLineOps"
        Me.colLineOps.FieldName = "OpsCount"
        Me.colLineOps.Caption = "المصنعيات"
        Me.colLineOps.Visible = True
        Me.colLineOps.VisibleIndex = 7
        Me.colLineOps.Width = 90
        Me.colLineOps.MinWidth = 76
        Me.colLineOps.OptionsColumn.AllowEdit = False
        Me.colLineOps.OptionsColumn.ReadOnly = True
        Me.colLineOps.AppearanceCell.Options.UseTextOptions = True
        Me.colLineOps.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineOps.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colLineOps.AppearanceHeader.Options.UseTextOptions = True
        Me.colLineOps.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineOps.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colLineOpsAmount
        '
        Me.colLineOpsAmount.Name = "colLineOpsAmount"
        Me.colLineOpsAmount.FieldName = "OpsAmount"
        Me.colLineOpsAmount.Caption = "مبلغ المصنعيات"
        Me.colLineOpsAmount.Visible = True
        Me.colLineOpsAmount.VisibleIndex = 8
        Me.colLineOpsAmount.Width = 115
        Me.colLineOpsAmount.MinWidth = 100
        Me.colLineOpsAmount.OptionsColumn.AllowEdit = False
        Me.colLineOpsAmount.OptionsColumn.ReadOnly = True
        Me.colLineOpsAmount.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colLineOpsAmount.DisplayFormat.FormatString = "n3"
        Me.colLineOpsAmount.DisplayFormat.Format = System.Globalization.CultureInfo.InvariantCulture
        Me.colLineOpsAmount.AppearanceCell.Options.UseTextOptions = True
        Me.colLineOpsAmount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineOpsAmount.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colLineOpsAmount.AppearanceHeader.Options.UseTextOptions = True
        Me.colLineOpsAmount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineOpsAmount.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'GridViewLines.Columns
        '
        Me.GridViewLines.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colLineKey, Me.colLineNo, Me.colLineLength, Me.colLineWidth, Me.colLineCount, Me.colLineThickness, Me.colLineArea, Me.colLineParcel, Me.colLineOps, Me.colLineOpsAmount})
        '
        'GroupEdges
        '
        Me.GroupEdges.Name = "GroupEdges"
        Me.GroupEdges.Text = "حدّد حواف السطر المحدد من الرسم أو الأزرار"
        Me.GroupEdges.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupEdges.Height = 180
        Me.GroupEdges.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.GroupEdges.AppearanceCaption.Options.UseFont = True
        '
        'EdgeDrawing
        '
        Me.EdgeDrawing.Name = "EdgeDrawing"
        Me.EdgeDrawing.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EdgeDrawing.AccessibleName = "رسم القطعة، الأسهم أو النقر لاختيار الحواف"
        Me.EdgeDrawing.TabStop = True
        Me.EdgeDrawing.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        '
        'PanelPresets
        '
        Me.PanelPresets.Name = "PanelPresets"
        Me.PanelPresets.Dock = System.Windows.Forms.DockStyle.Right
        Me.PanelPresets.Size = New System.Drawing.Size(418, 156)
        '
        'BtnLengthOne
        '
        Me.BtnLengthOne.Name = "BtnLengthOne"
        Me.BtnLengthOne.Location = New System.Drawing.Point(8, 8)
        Me.BtnLengthOne.Size = New System.Drawing.Size(196, 32)
        Me.BtnLengthOne.Text = "1-ط"
        Me.BtnLengthOne.ToolTip = "طول واحد (1-ط) — الرقم 1"
        Me.BtnLengthOne.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnLengthOne.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnLengthOne.ImageOptions.SvgImage = CType(resources.GetObject("BtnLengthOne.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnLengthOne.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnLengthOne.Tag = "1"
        '
        'BtnLengthTwo
        '
        Me.BtnLengthTwo.Name = "BtnLengthTwo"
        Me.BtnLengthTwo.Location = New System.Drawing.Point(212, 8)
        Me.BtnLengthTwo.Size = New System.Drawing.Size(196, 32)
        Me.BtnLengthTwo.Text = "2-ط"
        Me.BtnLengthTwo.ToolTip = "طولان (2-ط) — الرقم 2"
        Me.BtnLengthTwo.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnLengthTwo.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnLengthTwo.ImageOptions.SvgImage = CType(resources.GetObject("BtnLengthTwo.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnLengthTwo.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnLengthTwo.Tag = "3"
        '
        'BtnWidthOne
        '
        Me.BtnWidthOne.Name = "BtnWidthOne"
        Me.BtnWidthOne.Location = New System.Drawing.Point(8, 45)
        Me.BtnWidthOne.Size = New System.Drawing.Size(196, 32)
        Me.BtnWidthOne.Text = "1-ع"
        Me.BtnWidthOne.ToolTip = "عرض واحد (1-ع) — الرقم 3"
        Me.BtnWidthOne.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnWidthOne.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnWidthOne.ImageOptions.SvgImage = CType(resources.GetObject("BtnWidthOne.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnWidthOne.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnWidthOne.Tag = "4"
        '
        'BtnWidthTwo
        '
        Me.BtnWidthTwo.Name = "BtnWidthTwo"
        Me.BtnWidthTwo.Location = New System.Drawing.Point(212, 45)
        Me.BtnWidthTwo.Size = New System.Drawing.Size(196, 32)
        Me.BtnWidthTwo.Text = "2-ع"
        Me.BtnWidthTwo.ToolTip = "عرضان (2-ع) — الرقم 4"
        Me.BtnWidthTwo.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnWidthTwo.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnWidthTwo.ImageOptions.SvgImage = CType(resources.GetObject("BtnWidthTwo.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnWidthTwo.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnWidthTwo.Tag = "12"
        '
        'BtnLengthWidth
        '
        Me.BtnLengthWidth.Name = "BtnLengthWidth"
        Me.BtnLengthWidth.Location = New System.Drawing.Point(8, 82)
        Me.BtnLengthWidth.Size = New System.Drawing.Size(196, 32)
        Me.BtnLengthWidth.Text = "1-ط، 1-ع"
        Me.BtnLengthWidth.ToolTip = "طول وعرض (1-ط، 1-ع) — الرقم 5"
        Me.BtnLengthWidth.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnLengthWidth.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnLengthWidth.ImageOptions.SvgImage = CType(resources.GetObject("BtnLengthWidth.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnLengthWidth.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnLengthWidth.Tag = "5"
        '
        'BtnLengthTwoWidths
        '
        Me.BtnLengthTwoWidths.Name = "BtnLengthTwoWidths"
        Me.BtnLengthTwoWidths.Location = New System.Drawing.Point(212, 82)
        Me.BtnLengthTwoWidths.Size = New System.Drawing.Size(196, 32)
        Me.BtnLengthTwoWidths.Text = "1-ط، 2-ع"
        Me.BtnLengthTwoWidths.ToolTip = "طول وعرضان (1-ط، 2-ع) — الرقم 6"
        Me.BtnLengthTwoWidths.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnLengthTwoWidths.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnLengthTwoWidths.ImageOptions.SvgImage = CType(resources.GetObject("BtnLengthTwoWidths.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnLengthTwoWidths.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnLengthTwoWidths.Tag = "13"
        '
        'BtnAllEdges
        '
        Me.BtnAllEdges.Name = "BtnAllEdges"
        Me.BtnAllEdges.Location = New System.Drawing.Point(8, 119)
        Me.BtnAllEdges.Size = New System.Drawing.Size(196, 32)
        Me.BtnAllEdges.Text = "كل الحواف الأربعة"
        Me.BtnAllEdges.ToolTip = "كل الحواف الأربعة (2-ط، 2-ع) — الرقم 7"
        Me.BtnAllEdges.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAllEdges.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnAllEdges.ImageOptions.SvgImage = CType(resources.GetObject("BtnAllEdges.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnAllEdges.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnAllEdges.Tag = "15"
        '
        'BtnClearEdges
        '
        Me.BtnClearEdges.Name = "BtnClearEdges"
        Me.BtnClearEdges.Location = New System.Drawing.Point(212, 119)
        Me.BtnClearEdges.Size = New System.Drawing.Size(196, 32)
        Me.BtnClearEdges.Text = "مسح التحديد"
        Me.BtnClearEdges.ToolTip = "مسح التحديد — الرقم 8"
        Me.BtnClearEdges.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClearEdges.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnClearEdges.ImageOptions.SvgImage = CType(resources.GetObject("BtnClearEdges.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnClearEdges.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnClearEdges.Tag = "0"
        '
        'PanelPresets.Controls
        '
        Me.PanelPresets.Controls.Add(Me.BtnLengthOne)
        Me.PanelPresets.Controls.Add(Me.BtnLengthTwo)
        Me.PanelPresets.Controls.Add(Me.BtnWidthOne)
        Me.PanelPresets.Controls.Add(Me.BtnWidthTwo)
        Me.PanelPresets.Controls.Add(Me.BtnLengthWidth)
        Me.PanelPresets.Controls.Add(Me.BtnLengthTwoWidths)
        Me.PanelPresets.Controls.Add(Me.BtnAllEdges)
        Me.PanelPresets.Controls.Add(Me.BtnClearEdges)
        '
        'GroupEdges.Controls
        '
        Me.GroupEdges.Controls.Add(Me.EdgeDrawing)
        Me.GroupEdges.Controls.Add(Me.PanelPresets)
        '
        'GroupOperations
        '
        Me.GroupOperations.Name = "GroupOperations"
        Me.GroupOperations.Text = "مصنعيات هذه المجموعة"
        Me.GroupOperations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupOperations.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.GroupOperations.AppearanceCaption.Options.UseFont = True
        '
        'GridControlOperations
        '
        Me.GridControlOperations.Name = "GridControlOperations"
        Me.GridControlOperations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControlOperations.TabIndex = 5
        Me.GridControlOperations.MainView = Me.GridViewOperations
        Me.GridControlOperations.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.ServiceLookup, Me.QuantityRepository, Me.PriceRepository, Me.UnitRepository, Me.WageUnitRepository, Me.TechnicianLookup})
        Me.GridControlOperations.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewOperations})
        '
        'ServiceLookup
        '
        Me.ServiceLookup.Name = "ServiceLookup"
        Me.ServiceLookup.AutoHeight = False
        Me.ServiceLookup.DisplayMember = "ServiceName"
        Me.ServiceLookup.ValueMember = "ServiceItemID"
        Me.ServiceLookup.NullText = ""
        Me.ServiceLookup.SearchMode = DevExpress.XtraEditors.Controls.SearchMode.AutoFilter
        Me.ServiceLookup.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
        Me.ServiceLookup.ImmediatePopup = True
        Me.ServiceLookup.ShowHeader = False
        Me.ServiceLookup.PopupWidth = 340
        Me.ServiceLookup.Buttons.Clear()
        Me.ServiceLookup.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis)})
        Me.ServiceLookup.Buttons(1).ToolTip = "بحث في المصنعيات"
        Me.ServiceLookup.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ServiceName", "المصنعية", 230), New DevExpress.XtraEditors.Controls.LookUpColumnInfo("UnitText", "الوحدة", 70)})
        '
        'QuantityRepository
        '
        Me.QuantityRepository.Name = "QuantityRepository"
        Me.QuantityRepository.AutoHeight = False
        Me.QuantityRepository.Appearance.Options.UseTextOptions = True
        Me.QuantityRepository.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        '
        'PriceRepository
        '
        Me.PriceRepository.Name = "PriceRepository"
        Me.PriceRepository.AutoHeight = False
        Me.PriceRepository.Appearance.Options.UseTextOptions = True
        Me.PriceRepository.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        '
        'UnitRepository
        '
        Me.UnitRepository.Name = "UnitRepository"
        Me.UnitRepository.AutoHeight = False
        Me.UnitRepository.SmallImages = Me.UnitIcons
        Me.UnitRepository.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.UnitRepository.Buttons.Clear()
        Me.UnitRepository.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.UnitRepository.Items.AddRange(New DevExpress.XtraEditors.Controls.ImageComboBoxItem() {New DevExpress.XtraEditors.Controls.ImageComboBoxItem("متر طولي", 0, 0), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("م²", 1, 1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("قطعة", 2, 2), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("عملية", 3, 3)})
        '
        'WageUnitRepository
        '
        Me.WageUnitRepository.Name = "WageUnitRepository"
        Me.WageUnitRepository.AutoHeight = False
        Me.WageUnitRepository.SmallImages = Me.UnitIcons
        Me.WageUnitRepository.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.WageUnitRepository.Buttons.Clear()
        Me.WageUnitRepository.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.WageUnitRepository.Items.AddRange(New DevExpress.XtraEditors.Controls.ImageComboBoxItem() {New DevExpress.XtraEditors.Controls.ImageComboBoxItem("متر طولي", 0, 0), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("م²", 1, 1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("قطعة", 2, 2), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("عملية", 3, 3)})
        '
        'TechnicianLookup
        '
        Me.TechnicianLookup.Name = "TechnicianLookup"
        Me.TechnicianLookup.AutoHeight = False
        Me.TechnicianLookup.DisplayMember = "TechnicianName"
        Me.TechnicianLookup.ValueMember = "TechnicianTreeID"
        Me.TechnicianLookup.NullText = ""
        Me.TechnicianLookup.PopupWidth = 400
        Me.TechnicianLookup.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TechnicianLookup.Buttons.Clear()
        Me.TechnicianLookup.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.TechnicianLookup.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("TechnicianName", "الفني", 160), New DevExpress.XtraEditors.Controls.LookUpColumnInfo("RateText", "التعريفة", 190)})
        '
        'GridViewOperations
        '
        Me.GridViewOperations.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewOperations.Appearance.Row.Options.UseFont = True
        Me.GridViewOperations.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.GridViewOperations.Appearance.HeaderPanel.Options.UseFont = True
        Me.GridViewOperations.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewOperations.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewOperations.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewOperations.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewOperations.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewOperations.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewOperations.Appearance.FocusedRow.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewOperations.Appearance.FocusedRow.Options.UseFont = True
        Me.GridViewOperations.Appearance.FocusedRow.Options.UseTextOptions = True
        Me.GridViewOperations.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewOperations.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewOperations.Appearance.SelectedRow.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewOperations.Appearance.SelectedRow.Options.UseFont = True
        Me.GridViewOperations.Appearance.SelectedRow.Options.UseTextOptions = True
        Me.GridViewOperations.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewOperations.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewOperations.Appearance.FooterPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewOperations.Appearance.FooterPanel.Options.UseFont = True
        Me.GridViewOperations.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewOperations.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewOperations.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewOperations.Appearance.GroupRow.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewOperations.Appearance.GroupRow.Options.UseFont = True
        Me.GridViewOperations.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridViewOperations.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewOperations.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewOperations.Appearance.GroupFooter.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewOperations.Appearance.GroupFooter.Options.UseFont = True
        Me.GridViewOperations.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridViewOperations.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewOperations.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewOperations.Name = "GridViewOperations"
        Me.GridViewOperations.GridControl = Me.GridControlOperations
        Me.GridViewOperations.RowHeight = 26
        Me.GridViewOperations.ColumnPanelRowHeight = 26
        Me.GridViewOperations.OptionsBehavior.Editable = True
        Me.GridViewOperations.OptionsNavigation.EnterMoveNextColumn = True
        Me.GridViewOperations.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewOperations.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridViewOperations.OptionsView.ColumnAutoWidth = True
        Me.GridViewOperations.OptionsView.ShowGroupPanel = False
        Me.GridViewOperations.OptionsView.ShowIndicator = False
        Me.GridViewOperations.OptionsView.ShowFooter = False
        Me.GridViewOperations.OptionsCustomization.AllowGroup = False
        Me.GridViewOperations.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
        '
        'GroupOperations.Controls
        '
        Me.GroupOperations.Controls.Add(Me.GridControlOperations)
        '
        'PanelCutWage
        '
        Me.PanelCutWage.Name = "PanelCutWage"
        Me.PanelCutWage.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelCutWage.Height = 36
        Me.PanelCutWage.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelCutWage.TabIndex = 0
        Me.PanelCutWage.Visible = False
        '
        'CutLayout
        '
        Me.CutLayout.Name = "CutLayout"
        Me.CutLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CutLayout.Padding = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.CutLayout.ColumnCount = 12
        Me.CutLayout.RowCount = 1
        Me.CutLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 46.0F))
        Me.CutLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0F))
        Me.CutLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 78.0F))
        Me.CutLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0F))
        Me.CutLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 86.0F))
        Me.CutLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 64.0F))
        Me.CutLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 46.0F))
        Me.CutLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 76.0F))
        Me.CutLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 78.0F))
        Me.CutLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 66.0F))
        Me.CutLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0F))
        Me.CutLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        Me.CutLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        '
        'LblCut
        '
        Me.LblCut.Name = "LblCut"
        Me.LblCut.Text = "القص :"
        Me.LblCut.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LblCut.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblCut.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LblCut.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblCut.Appearance.Options.UseFont = True
        Me.LblCut.Appearance.Options.UseTextOptions = True
        Me.LblCut.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblCut.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'CutTechnician
        '
        Me.CutTechnician.Name = "CutTechnician"
        Me.CutTechnician.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CutTechnician.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.CutTechnician.TabIndex = 0
        Me.CutTechnician.ToolTip = "فني القص لهذه القطعة"
        Me.CutTechnician.Properties.AutoHeight = False
        Me.CutTechnician.Properties.DisplayMember = "TechnicianName"
        Me.CutTechnician.Properties.ValueMember = "TechnicianTreeID"
        Me.CutTechnician.Properties.NullText = "اختر فني القص"
        Me.CutTechnician.Properties.ShowHeader = False
        Me.CutTechnician.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.CutTechnician.Properties.Buttons.Clear()
        Me.CutTechnician.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.CutTechnician.Properties.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("TechnicianName", "الفني", 190)})
        Me.CutTechnician.Properties.Appearance.Options.UseTextOptions = True
        Me.CutTechnician.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CutTechnician.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'LblCutRate
        '
        Me.LblCutRate.Name = "LblCutRate"
        Me.LblCutRate.Text = "الأجر / م² :"
        Me.LblCutRate.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LblCutRate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblCutRate.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LblCutRate.Appearance.Options.UseTextOptions = True
        Me.LblCutRate.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblCutRate.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'CutRate
        '
        Me.CutRate.Name = "CutRate"
        Me.CutRate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CutRate.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.CutRate.TabStop = False
        Me.CutRate.ToolTip = "أجر القص لكل متر مربع، أو نسبة من صافي سطر الرخام"
        Me.CutRate.Properties.AutoHeight = False
        Me.CutRate.Properties.ReadOnly = True
        Me.CutRate.Properties.Appearance.Options.UseTextOptions = True
        Me.CutRate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CutRate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'LblCutArea
        '
        Me.LblCutArea.Name = "LblCutArea"
        Me.LblCutArea.Text = "المساحة / م² :"
        Me.LblCutArea.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LblCutArea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblCutArea.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LblCutArea.Appearance.Options.UseTextOptions = True
        Me.LblCutArea.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblCutArea.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'CutArea
        '
        Me.CutArea.Name = "CutArea"
        Me.CutArea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CutArea.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.CutArea.TabStop = False
        Me.CutArea.ToolTip = "مساحة القطعة بالمتر المربع"
        Me.CutArea.Properties.AutoHeight = False
        Me.CutArea.Properties.ReadOnly = True
        Me.CutArea.Properties.Appearance.Options.UseTextOptions = True
        Me.CutArea.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CutArea.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'LblCutEdges
        '
        Me.LblCutEdges.Name = "LblCutEdges"
        Me.LblCutEdges.Text = "الحواف :"
        Me.LblCutEdges.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LblCutEdges.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblCutEdges.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LblCutEdges.Appearance.Options.UseTextOptions = True
        Me.LblCutEdges.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblCutEdges.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'CutEdgesBox
        '
        Me.CutEdgesBox.Name = "CutEdgesBox"
        Me.CutEdgesBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CutEdgesBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.CutEdgesBox.TabStop = True
        Me.CutEdgesBox.ToolTip = "حواف القص — اضغط 1 إلى 8 ثم Enter"
        Me.CutEdgesBox.Properties.AutoHeight = False
        Me.CutEdgesBox.Properties.ReadOnly = True
        Me.CutEdgesBox.Properties.NullValuePrompt = "اضغط 1 — 8"
        Me.CutEdgesBox.Properties.NullValuePromptShowForEmptyValue = True
        Me.CutEdgesBox.Properties.Appearance.Options.UseTextOptions = True
        Me.CutEdgesBox.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CutEdgesBox.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'CutManualQuantity
        '
        Me.CutManualQuantity.Name = "CutManualQuantity"
        Me.CutManualQuantity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CutManualQuantity.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.CutManualQuantity.ToolTip = "كمية القص المكتوبة بدل المحسوبة — اتركها فارغة للحساب التلقائي"
        Me.CutManualQuantity.Properties.AutoHeight = False
        Me.CutManualQuantity.Properties.NullValuePrompt = "كمية يدوية"
        Me.CutManualQuantity.Properties.NullValuePromptShowForEmptyValue = True
        Me.CutManualQuantity.Properties.Appearance.Options.UseTextOptions = True
        Me.CutManualQuantity.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CutManualQuantity.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'LblCutAmount
        '
        Me.LblCutAmount.Name = "LblCutAmount"
        Me.LblCutAmount.Text = "المستحق :"
        Me.LblCutAmount.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LblCutAmount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblCutAmount.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.LblCutAmount.Appearance.Options.UseTextOptions = True
        Me.LblCutAmount.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblCutAmount.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'CutAmount
        '
        Me.CutAmount.Name = "CutAmount"
        Me.CutAmount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CutAmount.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.CutAmount.TabStop = False
        Me.CutAmount.ToolTip = "أجر القص المستحق للفني على هذه القطعة"
        Me.CutAmount.Properties.AutoHeight = False
        Me.CutAmount.Properties.ReadOnly = True
        Me.CutAmount.Properties.Appearance.Options.UseTextOptions = True
        Me.CutAmount.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CutAmount.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'CutNote
        '
        Me.CutNote.Name = "CutNote"
        Me.CutNote.Text = ""
        Me.CutNote.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.CutNote.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CutNote.Margin = New System.Windows.Forms.Padding(6, 4, 3, 4)
        Me.CutNote.Appearance.Options.UseTextOptions = True
        Me.CutNote.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.CutNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'CutLayout.Controls
        '
        Me.CutLayout.Controls.Add(Me.LblCut, 0, 0)
        Me.CutLayout.Controls.Add(Me.CutTechnician, 1, 0)
        Me.CutLayout.Controls.Add(Me.LblCutRate, 2, 0)
        Me.CutLayout.Controls.Add(Me.CutRate, 3, 0)
        Me.CutLayout.Controls.Add(Me.LblCutArea, 4, 0)
        Me.CutLayout.Controls.Add(Me.CutArea, 5, 0)
        Me.CutLayout.Controls.Add(Me.LblCutEdges, 6, 0)
        Me.CutLayout.Controls.Add(Me.CutEdgesBox, 7, 0)
        Me.CutLayout.Controls.Add(Me.CutManualQuantity, 8, 0)
        Me.CutLayout.Controls.Add(Me.LblCutAmount, 9, 0)
        Me.CutLayout.Controls.Add(Me.CutAmount, 10, 0)
        Me.CutLayout.Controls.Add(Me.CutNote, 11, 0)
        '
        'PanelCutWage.Controls
        '
        Me.PanelCutWage.Controls.Add(Me.CutLayout)
        '
        'GroupOperations.Controls
        '
        Me.GroupOperations.Controls.Add(Me.PanelCutWage)
        '
        'colOperationID
        '
        Me.colOperationID.Name = "colOperationID"
        Me.colOperationID.FieldName = "OperationID"
        Me.colOperationID.Caption = "الهوية"
        Me.colOperationID.Visible = False
        Me.colOperationID.OptionsColumn.AllowEdit = False
        Me.colOperationID.OptionsColumn.ShowInCustomizationForm = False
        Me.colOperationID.AppearanceCell.Options.UseTextOptions = True
        Me.colOperationID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colOperationID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colOperationID.AppearanceHeader.Options.UseTextOptions = True
        Me.colOperationID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colOperationID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colServiceItemID
        '
        Me.colServiceItemID.Name = "colServiceItemID"
        Me.colServiceItemID.FieldName = "ServiceItemID"
        Me.colServiceItemID.Caption = "رقم الصنف"
        Me.colServiceItemID.Visible = False
        Me.colServiceItemID.OptionsColumn.AllowEdit = False
        Me.colServiceItemID.OptionsColumn.ShowInCustomizationForm = False
        Me.colServiceItemID.AppearanceCell.Options.UseTextOptions = True
        Me.colServiceItemID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colServiceItemID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colServiceItemID.AppearanceHeader.Options.UseTextOptions = True
        Me.colServiceItemID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colServiceItemID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colEdgesValue
        '
        Me.colEdgesValue.Name = "colEdgesValue"
        Me.colEdgesValue.FieldName = "Edges"
        Me.colEdgesValue.Caption = "قيمة الحواف"
        Me.colEdgesValue.Visible = False
        Me.colEdgesValue.OptionsColumn.AllowEdit = False
        Me.colEdgesValue.OptionsColumn.ShowInCustomizationForm = False
        Me.colEdgesValue.AppearanceCell.Options.UseTextOptions = True
        Me.colEdgesValue.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEdgesValue.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEdgesValue.AppearanceHeader.Options.UseTextOptions = True
        Me.colEdgesValue.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEdgesValue.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colServiceName
        '
        Me.colServiceName.Name = "colServiceName"
        Me.colServiceName.FieldName = "ServiceItemID"
        Me.colServiceName.Caption = "المصنعية"
        Me.colServiceName.ColumnEdit = Me.ServiceLookup
        Me.colServiceName.Visible = True
        Me.colServiceName.VisibleIndex = 0
        Me.colServiceName.Width = 170
        Me.colServiceName.MinWidth = 130
        Me.colServiceName.AppearanceCell.Options.UseTextOptions = True
        Me.colServiceName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colServiceName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colServiceName.AppearanceHeader.Options.UseTextOptions = True
        Me.colServiceName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colServiceName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colEdges
        '
        Me.colEdges.Name = "colEdges"
        Me.colEdges.FieldName = "EdgesText"
        Me.colEdges.Caption = "الحواف"
        Me.colEdges.Visible = True
        Me.colEdges.VisibleIndex = 1
        Me.colEdges.Width = 170
        Me.colEdges.MinWidth = 110
        Me.colEdges.OptionsColumn.AllowEdit = False
        Me.colEdges.OptionsColumn.ReadOnly = True
        Me.colEdges.AppearanceCell.Options.UseTextOptions = True
        Me.colEdges.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEdges.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEdges.AppearanceHeader.Options.UseTextOptions = True
        Me.colEdges.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEdges.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colSalesUnit
        '
        Me.colSalesUnit.Name = "colSalesUnit"
        Me.colSalesUnit.FieldName = "SalesUnit"
        Me.colSalesUnit.Caption = "الوحدة"
        Me.colSalesUnit.ColumnEdit = Me.UnitRepository
        Me.colSalesUnit.Visible = True
        Me.colSalesUnit.VisibleIndex = 2
        Me.colSalesUnit.Width = 112
        Me.colSalesUnit.MinWidth = 105
        Me.colSalesUnit.OptionsColumn.AllowEdit = False
        Me.colSalesUnit.OptionsColumn.ReadOnly = True
        Me.colSalesUnit.AppearanceCell.Options.UseTextOptions = True
        Me.colSalesUnit.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSalesUnit.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSalesUnit.AppearanceHeader.Options.UseTextOptions = True
        Me.colSalesUnit.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSalesUnit.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colQuantity
        '
        Me.colQuantity.Name = "colQuantity"
        Me.colQuantity.FieldName = "Quantity"
        Me.colQuantity.Caption = "الكمية"
        Me.colQuantity.ColumnEdit = Me.QuantityRepository
        Me.colQuantity.Visible = True
        Me.colQuantity.VisibleIndex = 3
        Me.colQuantity.Width = 90
        Me.colQuantity.MinWidth = 80
        Me.colQuantity.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colQuantity.DisplayFormat.FormatString = "0.###"
        Me.colQuantity.DisplayFormat.Format = System.Globalization.CultureInfo.InvariantCulture
        Me.colQuantity.AppearanceCell.Options.UseTextOptions = True
        Me.colQuantity.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colQuantity.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colQuantity.AppearanceHeader.Options.UseTextOptions = True
        Me.colQuantity.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colQuantity.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colSellingPrice
        '
        Me.colSellingPrice.Name = "colSellingPrice"
        Me.colSellingPrice.FieldName = "SellingPrice"
        Me.colSellingPrice.Caption = "سعر الزبون"
        Me.colSellingPrice.ColumnEdit = Me.PriceRepository
        Me.colSellingPrice.Visible = True
        Me.colSellingPrice.VisibleIndex = 4
        Me.colSellingPrice.Width = 95
        Me.colSellingPrice.MinWidth = 85
        Me.colSellingPrice.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colSellingPrice.DisplayFormat.FormatString = "0.###"
        Me.colSellingPrice.DisplayFormat.Format = System.Globalization.CultureInfo.InvariantCulture
        Me.colSellingPrice.AppearanceCell.Options.UseTextOptions = True
        Me.colSellingPrice.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSellingPrice.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSellingPrice.AppearanceHeader.Options.UseTextOptions = True
        Me.colSellingPrice.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSellingPrice.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colSellingAmount
        '
        Me.colSellingAmount.Name = "colSellingAmount"
        Me.colSellingAmount.FieldName = "SellingAmount"
        Me.colSellingAmount.Caption = "الإجمالي"
        Me.colSellingAmount.Visible = True
        Me.colSellingAmount.VisibleIndex = 5
        Me.colSellingAmount.Width = 95
        Me.colSellingAmount.MinWidth = 85
        Me.colSellingAmount.OptionsColumn.AllowEdit = False
        Me.colSellingAmount.OptionsColumn.ReadOnly = True
        Me.colSellingAmount.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colSellingAmount.DisplayFormat.FormatString = "n3"
        Me.colSellingAmount.DisplayFormat.Format = System.Globalization.CultureInfo.InvariantCulture
        Me.colSellingAmount.AppearanceCell.Options.UseTextOptions = True
        Me.colSellingAmount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSellingAmount.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSellingAmount.AppearanceHeader.Options.UseTextOptions = True
        Me.colSellingAmount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSellingAmount.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colTechnicianName
        '
        Me.colTechnicianName.Name = "colTechnicianName"
        Me.colTechnicianName.FieldName = "TechnicianTreeID"
        Me.colTechnicianName.Caption = "الفني"
        Me.colTechnicianName.ColumnEdit = Me.TechnicianLookup
        Me.colTechnicianName.Visible = True
        Me.colTechnicianName.VisibleIndex = 6
        Me.colTechnicianName.Width = 170
        Me.colTechnicianName.MinWidth = 130
        Me.colTechnicianName.AppearanceCell.Options.UseTextOptions = True
        Me.colTechnicianName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTechnicianName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTechnicianName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTechnicianName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTechnicianName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colWageRate
        '
        Me.colWageRate.Name = "colWageRate"
        Me.colWageRate.FieldName = "WageRateText"
        Me.colWageRate.Caption = "التعريفة"
        Me.colWageRate.Visible = True
        Me.colWageRate.VisibleIndex = 7
        Me.colWageRate.Width = 150
        Me.colWageRate.MinWidth = 105
        Me.colWageRate.OptionsColumn.AllowEdit = False
        Me.colWageRate.OptionsColumn.ReadOnly = True
        Me.colWageRate.AppearanceCell.Options.UseTextOptions = True
        Me.colWageRate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWageRate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWageRate.AppearanceHeader.Options.UseTextOptions = True
        Me.colWageRate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWageRate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colWageUnit
        '
        Me.colWageUnit.Name = "colWageUnit"
        Me.colWageUnit.FieldName = "WageUnit"
        Me.colWageUnit.Caption = "وحدة الأجر"
        Me.colWageUnit.ColumnEdit = Me.WageUnitRepository
        Me.colWageUnit.Visible = True
        Me.colWageUnit.VisibleIndex = 8
        Me.colWageUnit.Width = 90
        Me.colWageUnit.MinWidth = 80
        Me.colWageUnit.AppearanceCell.Options.UseTextOptions = True
        Me.colWageUnit.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWageUnit.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWageUnit.AppearanceHeader.Options.UseTextOptions = True
        Me.colWageUnit.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWageUnit.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colWageAmount
        '
        Me.colWageAmount.Name = "colWageAmount"
        Me.colWageAmount.FieldName = "WageAmount"
        Me.colWageAmount.Caption = "الأجر التقديري"
        Me.colWageAmount.Visible = True
        Me.colWageAmount.VisibleIndex = 9
        Me.colWageAmount.Width = 105
        Me.colWageAmount.MinWidth = 90
        Me.colWageAmount.OptionsColumn.AllowEdit = False
        Me.colWageAmount.OptionsColumn.ReadOnly = True
        Me.colWageAmount.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colWageAmount.DisplayFormat.FormatString = "n3"
        Me.colWageAmount.DisplayFormat.Format = System.Globalization.CultureInfo.InvariantCulture
        Me.colWageAmount.AppearanceCell.Options.UseTextOptions = True
        Me.colWageAmount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWageAmount.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWageAmount.AppearanceHeader.Options.UseTextOptions = True
        Me.colWageAmount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWageAmount.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'GridViewOperations.Columns
        '
        Me.GridViewOperations.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colOperationID, Me.colServiceItemID, Me.colEdgesValue, Me.colServiceName, Me.colEdges, Me.colSalesUnit, Me.colQuantity, Me.colSellingPrice, Me.colSellingAmount, Me.colTechnicianName, Me.colWageRate, Me.colWageUnit, Me.colWageAmount})
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Text = "المصنعيات : 0"
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.Commands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Commands.WrapContents = False
        '
        'BtnConfirm
        '
        Me.BtnConfirm.Name = "BtnConfirm"
        Me.BtnConfirm.AccessibleName = "تأكيد التفاصيل"
        Me.BtnConfirm.Text = "تأكيد التفاصيل"
        Me.BtnConfirm.ToolTip = "تأكيد المقاسات والمصنعيات وإعادتها إلى الفاتورة — Ctrl+Enter"
        Me.BtnConfirm.Size = New System.Drawing.Size(128, 41)
        Me.BtnConfirm.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnConfirm.TabIndex = 6
        Me.BtnConfirm.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnConfirm.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnConfirm.Appearance.Options.UseFont = True
        Me.BtnConfirm.ImageOptions.SvgImage = LoadSvg(resources, "ConfirmSvg")
        Me.BtnConfirm.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnConfirm.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnNewRow
        '
        Me.BtnNewRow.Name = "BtnNewRow"
        Me.BtnNewRow.AccessibleName = "سطر جديد"
        Me.BtnNewRow.Text = "سطر جديد"
        Me.BtnNewRow.ToolTip = "إضافة سطر مصنعية جديد — Insert"
        Me.BtnNewRow.Size = New System.Drawing.Size(128, 41)
        Me.BtnNewRow.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnNewRow.TabIndex = 7
        Me.BtnNewRow.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNewRow.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnNewRow.Appearance.Options.UseFont = True
        Me.BtnNewRow.ImageOptions.SvgImage = LoadSvg(resources, "NewRowSvg")
        Me.BtnNewRow.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnNewRow.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnDeleteRow
        '
        Me.BtnDeleteRow.Name = "BtnDeleteRow"
        Me.BtnDeleteRow.AccessibleName = "حذف السطر"
        Me.BtnDeleteRow.Text = "حذف السطر"
        Me.BtnDeleteRow.ToolTip = "حذف السطر المحدد من الشبكة (Delete)"
        Me.BtnDeleteRow.Size = New System.Drawing.Size(128, 41)
        Me.BtnDeleteRow.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnDeleteRow.TabIndex = 8
        Me.BtnDeleteRow.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDeleteRow.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnDeleteRow.Appearance.Options.UseFont = True
        Me.BtnDeleteRow.ImageOptions.SvgImage = LoadSvg(resources, "DeleteRowSvg")
        Me.BtnDeleteRow.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnDeleteRow.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnCancel
        '
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.AccessibleName = "إلغاء"
        Me.BtnCancel.Text = "إلغاء"
        Me.BtnCancel.ToolTip = "إغلاق دون حفظ — Esc"
        Me.BtnCancel.Size = New System.Drawing.Size(128, 41)
        Me.BtnCancel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnCancel.TabIndex = 9
        Me.BtnCancel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCancel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnCancel.Appearance.Options.UseFont = True
        Me.BtnCancel.ImageOptions.SvgImage = LoadSvg(resources, "CancelSvg")
        Me.BtnCancel.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnCancel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'Commands.Controls (يمين → يسار: تأكيد، سطر جديد، حذف السطر)
        '
        Me.Commands.Controls.Add(Me.BtnConfirm)
        Me.Commands.Controls.Add(Me.BtnNewRow)
        Me.Commands.Controls.Add(Me.BtnDeleteRow)
        '
        'BtnSketchNotes — ملاحظات مرسومة على القطعة
        ' تُضاف بعد الثلاثة قبل إضافة «إلغاء/تطبيق على البنود» ليبقى الزران الجانبيان
        ' في أقصى اليسار (ترتيب الشاشة هنا RTL).
        '
        Me.BtnSketchNotes.Name = "BtnSketchNotes"
        Me.BtnSketchNotes.AccessibleName = "ملاحظات الرسم"
        Me.BtnSketchNotes.Text = "ملاحظات الرسم"
        Me.BtnSketchNotes.ToolTip = "ملاحظات مرسومة على القطعة تظهر في ورقة التشغيل — أو انقر القطعة مرتين"
        Me.BtnSketchNotes.Size = New System.Drawing.Size(150, 41)
        Me.BtnSketchNotes.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnSketchNotes.TabIndex = 11
        Me.BtnSketchNotes.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSketchNotes.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnSketchNotes.Appearance.Options.UseFont = True
        Me.BtnSketchNotes.ImageOptions.SvgImage = FrmMarbleSketchNotes.LoadIcon("svgimages/diagramicons/connector.svg")
        Me.BtnSketchNotes.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnSketchNotes.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.Commands.Controls.Add(Me.BtnSketchNotes)
        '
        'BtnApplyToLines (في اليسار: إلغاء ثم تطبيق على البنود المحددة)
        '
        Me.BtnApplyToLines.Name = "BtnApplyToLines"
        Me.BtnApplyToLines.AccessibleName = "تطبيق على البنود المحددة"
        Me.BtnApplyToLines.Text = "تطبيق على البنود المحددة"
        Me.BtnApplyToLines.ToolTip = "نسخ صف المصنعية المحدد إلى البنود المعلَّمة بعلامة صح، كلٌّ بمقاساته"
        Me.BtnApplyToLines.Size = New System.Drawing.Size(212, 41)
        Me.BtnApplyToLines.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnApplyToLines.TabIndex = 10
        Me.BtnApplyToLines.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnApplyToLines.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnApplyToLines.Appearance.Options.UseFont = True
        Me.BtnApplyToLines.ImageOptions.SvgImage = LoadSvg(resources, "ApplyLinesSvg")
        Me.BtnApplyToLines.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnApplyToLines.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.Commands.Controls.Add(Me.BtnCancel)
        Me.Commands.Controls.Add(Me.BtnApplyToLines)
        '
        'FrmMarbleEditor
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1180, 686)
        Me.MinimumSize = New System.Drawing.Size(1008, 700)
        '
        'Controls
        '
        Me.Controls.Add(Me.GroupOperations)
        Me.Controls.Add(Me.GroupEdges)
        Me.Controls.Add(Me.GroupLines)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmMarbleEditor"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = DefaultTitleText

        CType(Me.TechnicianLookup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WageUnitRepository, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnitRepository, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PriceRepository, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.QuantityRepository, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ServiceLookup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewOperations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControlOperations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CutAmount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CutManualQuantity.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CutEdgesBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CutArea.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CutRate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CutTechnician.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CutLayout.ResumeLayout(False)
        CType(Me.PanelCutWage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelCutWage.ResumeLayout(False)
        CType(Me.GroupOperations, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupOperations.ResumeLayout(False)
        CType(Me.PanelPresets, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelPresets.ResumeLayout(False)
        CType(Me.GroupEdges, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupEdges.ResumeLayout(False)
        CType(Me.LineParcelRepository, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LineCountRepository, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LineDimRepository, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewLines, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControlLines, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupLines.ResumeLayout(False)
        CType(Me.GroupLines, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnitIcons, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
