Partial Class FrmMojmalDakhl
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart3()

        Me.colItemGroupID.OptionsColumn.ShowInCustomizationForm = False
        Me.colItemClassificationID.FieldName = "ItemFilterClassificationID"
        Me.colItemClassificationID.Name = "colItemClassificationID"
        Me.colItemClassificationID.OptionsColumn.AllowFocus = False
        Me.colItemClassificationID.OptionsColumn.AllowShowHide = False
        Me.colItemClassificationID.OptionsColumn.ReadOnly = True
        Me.colItemClassificationID.OptionsColumn.ShowInCustomizationForm = False
        Me.colItemName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.Caption = "اسم الصنف"
        Me.colItemName.FieldName = "ItemName"
        Me.colItemName.MinWidth = 150
        Me.colItemName.Name = "colItemName"
        Me.colItemName.OptionsColumn.AllowEdit = False
        Me.colItemName.OptionsColumn.AllowFocus = False
        Me.colItemName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemName.OptionsColumn.AllowShowHide = False
        Me.colItemName.OptionsColumn.ReadOnly = True
        Me.colItemName.Visible = True
        Me.colItemName.VisibleIndex = 3
        Me.colItemName.Width = 179
        Me.colCarIDNo.AppearanceCell.Options.UseTextOptions = True
        Me.colCarIDNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarIDNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarIDNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colCarIDNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarIDNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarIDNo.Caption = "رقم الهيكل"
        Me.colCarIDNo.FieldName = "CarIDNo"
        Me.colCarIDNo.MinWidth = 90
        Me.colCarIDNo.Name = "colCarIDNo"
        Me.colCarIDNo.OptionsColumn.AllowEdit = False
        Me.colCarIDNo.OptionsColumn.AllowFocus = False
        Me.colCarIDNo.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colCarIDNo.OptionsColumn.AllowShowHide = False
        Me.colCarIDNo.OptionsColumn.ReadOnly = True
        Me.colCarIDNo.Visible = True
        Me.colCarIDNo.VisibleIndex = 4
        Me.colCarIDNo.Width = 90
        Me.colKmia.AppearanceCell.Options.UseTextOptions = True
        Me.colKmia.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmia.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmia.AppearanceHeader.Options.UseTextOptions = True
        Me.colKmia.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmia.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmia.Caption = "الكمية"
        Me.colKmia.FieldName = "Kmia"
        Me.colKmia.MinWidth = 90
        Me.colKmia.Name = "colKmia"
        Me.colKmia.OptionsColumn.AllowEdit = False
        Me.colKmia.OptionsColumn.AllowFocus = False
        Me.colKmia.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colKmia.OptionsColumn.AllowShowHide = False
        Me.colKmia.OptionsColumn.ReadOnly = True
        Me.colKmia.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Kmia", "{0:0.##}")})
        Me.colKmia.Visible = True
        Me.colKmia.VisibleIndex = 5
        Me.colKmia.Width = 90
        Me.colUnitName.AppearanceCell.Options.UseTextOptions = True
        Me.colUnitName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUnitName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUnitName.AppearanceHeader.Options.UseTextOptions = True
        Me.colUnitName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUnitName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUnitName.Caption = "الوحدة"
        Me.colUnitName.FieldName = "UnitName"
        Me.colUnitName.MinWidth = 90
        Me.colUnitName.Name = "colUnitName"
        Me.colUnitName.OptionsColumn.AllowEdit = False
        Me.colUnitName.OptionsColumn.AllowFocus = False
        Me.colUnitName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colUnitName.OptionsColumn.AllowShowHide = False
        Me.colUnitName.OptionsColumn.ReadOnly = True
        Me.colUnitName.Visible = True
        Me.colUnitName.VisibleIndex = 6
        Me.colUnitName.Width = 90
        Me.colKmiaCost.AppearanceCell.Options.UseTextOptions = True
        Me.colKmiaCost.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaCost.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaCost.AppearanceHeader.Options.UseTextOptions = True
        Me.colKmiaCost.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaCost.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaCost.Caption = "إجمالي التكلفة"
        Me.colKmiaCost.FieldName = "KmiaCost"
        Me.colKmiaCost.MinWidth = 90
        Me.colKmiaCost.Name = "colKmiaCost"
        Me.colKmiaCost.OptionsColumn.AllowFocus = False
        Me.colKmiaCost.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colKmiaCost.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "KmiaCost", "{0:0.##}")})
        Me.colKmiaCost.Visible = True
        Me.colKmiaCost.VisibleIndex = 8
        Me.colMandobQema.AppearanceCell.Options.UseTextOptions = True
        Me.colMandobQema.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMandobQema.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMandobQema.AppearanceHeader.Options.UseTextOptions = True
        Me.colMandobQema.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMandobQema.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMandobQema.Caption = "عمولات السطر"
        Me.colMandobQema.FieldName = "MandobQema"
        Me.colMandobQema.MinWidth = 90
        Me.colMandobQema.Name = "colMandobQema"
        Me.colMandobQema.OptionsColumn.AllowFocus = False
        Me.colMandobQema.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colMandobQema.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "MandobQema", "{0:0.##}")})
        Me.colMandobQema.Visible = False
        ' 
        ' colAllocatedDiscountBase
        ' 
        Me.colAllocatedDiscountBase.Caption = "حصة خصم الفاتورة"
        Me.colAllocatedDiscountBase.AppearanceCell.Options.UseTextOptions = True
        Me.colAllocatedDiscountBase.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAllocatedDiscountBase.AppearanceHeader.Options.UseTextOptions = True
        Me.colAllocatedDiscountBase.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAllocatedDiscountBase.FieldName = "AllocatedDiscountBase"
        Me.colAllocatedDiscountBase.Name = "colAllocatedDiscountBase"
        Me.colAllocatedDiscountBase.MinWidth = 120
        Me.colAllocatedDiscountBase.Width = 140
        Me.colAllocatedDiscountBase.OptionsColumn.AllowEdit = False
        Me.colAllocatedDiscountBase.OptionsColumn.ReadOnly = True
        Me.colAllocatedDiscountBase.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colAllocatedDiscountBase.DisplayFormat.FormatString = "n3"
        Me.colAllocatedDiscountBase.Visible = False
        Me.colProfitDocumentTypeName.Caption = "نوع المستند"
        Me.colProfitDocumentTypeName.AppearanceCell.Options.UseTextOptions = True
        Me.colProfitDocumentTypeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colProfitDocumentTypeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colProfitDocumentTypeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colProfitDocumentTypeName.FieldName = "ProfitDocumentTypeName"
        Me.colProfitDocumentTypeName.Name = "colProfitDocumentTypeName"
        Me.colProfitDocumentTypeName.MinWidth = 100
        Me.colProfitDocumentTypeName.Width = 110
        Me.colProfitDocumentTypeName.OptionsColumn.AllowEdit = False
        Me.colProfitDocumentTypeName.OptionsColumn.ReadOnly = True
        Me.colProfitDocumentTypeName.Visible = True
        Me.colProfitDocumentTypeName.VisibleIndex = 1
        Me.colSar.AppearanceCell.Options.UseTextOptions = True
        Me.colSar.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSar.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSar.AppearanceHeader.Options.UseTextOptions = True
        Me.colSar.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSar.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSar.Caption = "إجمالي البيع"
        Me.colSar.FieldName = "Sar"
        Me.colSar.MinWidth = 90
        Me.colSar.Name = "colSar"
        Me.colSar.OptionsColumn.AllowEdit = False
        Me.colSar.OptionsColumn.AllowFocus = False
        Me.colSar.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colSar.OptionsColumn.AllowShowHide = False
        Me.colSar.OptionsColumn.ReadOnly = True
        Me.colSar.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Sar", "{0:0.##}")})
        Me.colSar.Visible = True
        Me.colSar.VisibleIndex = 7
        Me.colSar.Width = 90
        Me.colAlrebah.AppearanceCell.Options.UseTextOptions = True
        Me.colAlrebah.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAlrebah.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAlrebah.AppearanceHeader.Options.UseTextOptions = True
        Me.colAlrebah.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAlrebah.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAlrebah.Caption = "هامش الربح"
        Me.colAlrebah.FieldName = "Alrebah"
        Me.colAlrebah.MinWidth = 90
        Me.colAlrebah.Name = "colAlrebah"
        Me.colAlrebah.OptionsColumn.AllowFocus = False
        Me.colAlrebah.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colAlrebah.OptionsColumn.AllowShowHide = False
        Me.colAlrebah.OptionsColumn.ReadOnly = True
        Me.colAlrebah.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Alrebah", "{0:0.##}")})
        Me.colAlrebah.Visible = True
        Me.colAlrebah.VisibleIndex = 9
        Me.colAlrebah.Width = 90
        Me.colDocumentDate.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentDate.Caption = "التاريخ"
        Me.colDocumentDate.FieldName = "DocumentDate"
        Me.colDocumentDate.MinWidth = 90
        Me.colDocumentDate.Name = "colDocumentDate"
        Me.colDocumentDate.OptionsColumn.AllowFocus = False
        Me.colDocumentDate.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentDate.OptionsColumn.AllowShowHide = False
        Me.colDocumentDate.OptionsColumn.ReadOnly = True
        Me.colDocumentDate.Visible = True
        Me.colDocumentDate.VisibleIndex = 0
        Me.colDocumentDate.Width = 98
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
        Me.colItemAlraqmAltejary.OptionsColumn.AllowShowHide = False
        Me.colItemAlraqmAltejary.OptionsColumn.ReadOnly = True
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
        Me.colItemCarName.OptionsColumn.AllowShowHide = False
        Me.colItemCarName.OptionsColumn.ReadOnly = True
        Me.colItemCarModel.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCarModel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCarModel.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCarModel.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCarModel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCarModel.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCarModel.Caption = "موديل السيارة"
        Me.colItemCarModel.FieldName = "ItemCarModel"
        Me.colItemCarModel.Name = "colItemCarModel"
        Me.colItemCarModel.OptionsColumn.AllowFocus = False
        Me.colItemCarModel.OptionsColumn.AllowShowHide = False
        Me.colItemCarModel.OptionsColumn.ReadOnly = True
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
        Me.colItemGlassType.OptionsColumn.AllowShowHide = False
        Me.colItemGlassType.OptionsColumn.ReadOnly = True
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
        Me.colItemGlassColor.OptionsColumn.AllowShowHide = False
        Me.colItemGlassColor.OptionsColumn.ReadOnly = True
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
        Me.colItemAlmaqas.OptionsColumn.AllowShowHide = False
        Me.colItemAlmaqas.OptionsColumn.ReadOnly = True
        Me.colItemStoreName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemStoreName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemStoreName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemStoreName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemStoreName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemStoreName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemStoreName.Caption = "مكان التخزين"
        Me.colItemStoreName.FieldName = "ItemStoreName"
        Me.colItemStoreName.Name = "colItemStoreName"
        Me.colItemStoreName.OptionsColumn.AllowFocus = False
        Me.colItemStoreName.OptionsColumn.AllowShowHide = False
        Me.colItemStoreName.OptionsColumn.ReadOnly = True
        Me.colDocumentType.Caption = "DocumentType"
        Me.colDocumentType.FieldName = "DocumentType"
        Me.colDocumentType.Name = "colDocumentType"
        Me.colDocumentType.OptionsColumn.AllowFocus = False
        Me.colDocumentType.OptionsColumn.AllowShowHide = False
        Me.colDocumentType.OptionsColumn.ReadOnly = True
        '
        'SidePanel1
        '
        Me.SidePanel1.BorderThickness = 0
        Me.SidePanel1.Controls.Add(Me.GroupControl2)
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SidePanel1.Location = New System.Drawing.Point(0, 519)
        Me.SidePanel1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SidePanel1.Name = "SidePanel1"
        Me.SidePanel1.Size = New System.Drawing.Size(901, 41)
        Me.SidePanel1.TabIndex = 22
        Me.SidePanel1.Visible = False
        '
        'GroupControl2
        '
        Me.GroupControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupControl2.Controls.Add(Me.LabelControl3)
        Me.GroupControl2.Controls.Add(Me.TotalCost)
        Me.GroupControl2.Controls.Add(Me.TotalRebah)
        Me.GroupControl2.Controls.Add(Me.TotalPay)
        Me.GroupControl2.Controls.Add(Me.LabelControl13)
        Me.GroupControl2.Controls.Add(Me.LabelControl4)
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupControl2.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.ShowCaption = False
        Me.GroupControl2.Size = New System.Drawing.Size(901, 41)
        Me.GroupControl2.TabIndex = 0
        Me.GroupControl2.Text = "الـبـحـث"
        '
        'LabelControl3
        '
        Me.LabelControl3.Appearance.Options.UseFont = True
        Me.LabelControl3.Location = New System.Drawing.Point(803, 14)
        Me.LabelControl3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(88, 13)
        Me.LabelControl3.TabIndex = 0
        Me.LabelControl3.Text = "إجمالي الـمبـيـعـات :"
        '
        'TotalCost
        '
        Me.TotalCost.EditValue = ""
        Me.TotalCost.Location = New System.Drawing.Point(299, 9)
        Me.TotalCost.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TotalCost.Name = "TotalCost"
        Me.TotalCost.Properties.Appearance.Options.UseFont = True
        Me.TotalCost.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalCost.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalCost.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalCost.Properties.DisplayFormat.FormatString = "d"
        Me.TotalCost.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalCost.Properties.EditFormat.FormatString = "d"
        Me.TotalCost.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalCost.Properties.ReadOnly = True
        Me.TotalCost.Size = New System.Drawing.Size(206, 22)
        Me.TotalCost.TabIndex = 3
        Me.TotalCost.TabStop = False
        '
        'TotalRebah
        '
        Me.TotalRebah.EditValue = ""
        Me.TotalRebah.Location = New System.Drawing.Point(6, 9)
        Me.TotalRebah.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TotalRebah.Name = "TotalRebah"
        Me.TotalRebah.Properties.Appearance.Options.UseFont = True
        Me.TotalRebah.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalRebah.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalRebah.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalRebah.Properties.DisplayFormat.FormatString = "d"
        Me.TotalRebah.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalRebah.Properties.EditFormat.FormatString = "d"
        Me.TotalRebah.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalRebah.Properties.ReadOnly = True
        Me.TotalRebah.Size = New System.Drawing.Size(206, 22)
        Me.TotalRebah.TabIndex = 7
        Me.TotalRebah.TabStop = False
        '
        'TotalPay
        '
        Me.TotalPay.EditValue = ""
        Me.TotalPay.Location = New System.Drawing.Point(592, 9)
        Me.TotalPay.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TotalPay.Name = "TotalPay"
        Me.TotalPay.Properties.Appearance.Options.UseFont = True
        Me.TotalPay.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalPay.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalPay.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalPay.Properties.DisplayFormat.FormatString = "d"
        Me.TotalPay.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalPay.Properties.EditFormat.FormatString = "d"
        Me.TotalPay.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalPay.Properties.ReadOnly = True
        Me.TotalPay.Size = New System.Drawing.Size(206, 22)
        Me.TotalPay.TabIndex = 1
        Me.TotalPay.TabStop = False
        '
        'LabelControl13
        '
        Me.LabelControl13.Appearance.Options.UseFont = True
        Me.LabelControl13.Location = New System.Drawing.Point(217, 14)
        Me.LabelControl13.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl13.Name = "LabelControl13"
        Me.LabelControl13.Size = New System.Drawing.Size(73, 13)
        Me.LabelControl13.TabIndex = 6
        Me.LabelControl13.Text = "هامش الفواتير :"
        '
        'LabelControl4
        '
        Me.LabelControl4.Appearance.Options.UseFont = True
        Me.LabelControl4.Location = New System.Drawing.Point(510, 14)
        Me.LabelControl4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(73, 13)
        Me.LabelControl4.TabIndex = 2
        Me.LabelControl4.Text = "إجمالي التكلفة :"
        '
        'FrmMojmalDakhl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6F, 13F)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(840, 540)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.SidePanelTop)
        Me.Controls.Add(Me.PanelControl1)
        Me.SidePanel1.Visible = False
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.None
        Me.SidePanel1.Size = New System.Drawing.Size(1, 1)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmMojmalDakhl"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "الحسابات"
        Me.Text = "تقرير أرباح الفواتير"
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.SidePanelTop.ResumeLayout(False)
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.FromDateSada.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDateSada.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDateSada.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDateSada.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ShippingComID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ShippingComName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeID_Mandob.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_Mandob.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FatoraType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoreID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Group_Gartefen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_Gartefen.ResumeLayout(False)
        Me.Group_Gartefen.PerformLayout()
        CType(Me.ItemStoreName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemAlmaqas.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemGlassColor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemGlassType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemCarModel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemCarName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemAlraqmAltejary.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemAltasnef.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemGroup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemCategory.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtItemBarcode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SidePanel1.ResumeLayout(False)
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.TotalCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalRebah.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalPay.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportResultsHost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportFilterDrawer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportQuickFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFilterButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerSpace, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportFilterLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportFilterRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportPrimaryFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportAdvancedFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFromDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutToDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutStoreName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutItemName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutItemCategory, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutItemGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutItemAltasnef, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutTreeName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFatoraType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutTreeCostName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutBranchName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutTreeName_Mandob, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutShippingComName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFromDateSada, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutToDateSada, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutTxtItemBarcode, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutGroup_Gartefen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportLayoutTreeName.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutFatoraType.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportPrimaryFilters.Text = "تعريف الصنف"
        Me.ReportLayoutTreeCostName.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutProjectName.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutBranchName.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutTreeName_Mandob.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutShippingComName.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutFromDateSada.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportLayoutToDateSada.OptionsTableLayoutItem.ColumnSpan = 1
        Me.ReportAdvancedFilters.TextVisible = True
        Me.ReportAdvancedFilters.GroupBordersVisible = True
        Me.ReportFilterLayout.SuspendLayout()
        Me.ReportFilterLayout.Root = Me.ReportFilterRoot
        Me.ReportFilterLayout.OptionsFocus.EnableAutoTabOrder = False
        Me.ReportFilterRoot.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportFilterRoot.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100R}})
        Me.ReportFilterRoot.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 40R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 22R}})
        Me.ReportPrimaryFilters.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportAdvancedFilters.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportPrimaryFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportAdvancedFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportPrimaryFilters.Name = "ReportPrimaryFilters"
        Me.BtnSearchItem.Visible = False
        Me.BtnSearchItem.Dock = System.Windows.Forms.DockStyle.None
        Me.BtnSearchItem.ToolTip = "اختيار الصنف ضمن الفلاتر"
        Me.BtnSearchItem.TabStop = False
        Me.ReportPrimaryFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportPrimaryFilters.Location = New System.Drawing.Point(0, 0)
        Me.ReportPrimaryFilters.Size = New System.Drawing.Size(416, 240)
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100R}})
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34R}})
        Me.ReportPrimaryFilters.TextVisible = True
        Me.ReportPrimaryFilters.GroupBordersVisible = True
        Me.ReportFilterLayout.Controls.Add(Me.FromDate)
        Me.FromDate.Dock = System.Windows.Forms.DockStyle.None
        Me.FromDate.TabIndex = 0
        Me.ReportLayoutFromDate.Name = "ReportLayoutFromDate"
        Me.ReportLayoutFromDate.Control = Me.FromDate
        Me.FromDate.TabStop = True
        Me.ReportLayoutFromDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.Text = "من تاريخ :"
        Me.ReportLayoutFromDate.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutFromDate.TextToControlDistance = 6
        Me.ReportLayoutFromDate.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutFromDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutFromDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutFromDate.TextSize = New System.Drawing.Size(68, 18)
        Me.ReportLayoutFromDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 2, 2)
        Me.ReportLayoutFromDate.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportLayoutFromDate.OptionsTableLayoutItem.RowIndex = 0
        Me.FromDate.Properties.Appearance.Options.UseTextOptions = True
        Me.FromDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FromDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FromDate.ToolTip = "من تاريخ"
        Me.ReportFilterLayout.Controls.Add(Me.ToDate)
        Me.ToDate.Dock = System.Windows.Forms.DockStyle.None
        Me.ToDate.TabIndex = 1
        Me.ReportLayoutToDate.Name = "ReportLayoutToDate"
        Me.ReportLayoutToDate.Control = Me.ToDate
        Me.ToDate.TabStop = True
        Me.ReportLayoutToDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.Text = "إلى تاريخ :"
        Me.ReportLayoutToDate.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutToDate.TextToControlDistance = 6
        Me.ReportLayoutToDate.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutToDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutToDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutToDate.TextSize = New System.Drawing.Size(68, 18)
        Me.ReportLayoutToDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutToDate.OptionsTableLayoutItem.ColumnIndex = 1
        Me.ReportLayoutToDate.OptionsTableLayoutItem.RowIndex = 0
        Me.ToDate.Properties.Appearance.Options.UseTextOptions = True
        Me.ToDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ToDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ToDate.ToolTip = "إلى تاريخ"
        Me.ReportFilterLayout.Controls.Add(Me.StoreName)
        Me.StoreName.Dock = System.Windows.Forms.DockStyle.None
        Me.StoreName.TabIndex = 2
        Me.ReportLayoutStoreName.Name = "ReportLayoutStoreName"
        Me.ReportLayoutStoreName.Control = Me.StoreName
        Me.StoreName.TabStop = True
        Me.ReportLayoutStoreName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutStoreName.Text = "المخزن :"
        Me.ReportLayoutStoreName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutStoreName.TextToControlDistance = 6
        Me.ReportLayoutStoreName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutStoreName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutStoreName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutStoreName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutStoreName.TextSize = New System.Drawing.Size(68, 18)
        Me.ReportLayoutStoreName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutStoreName.OptionsTableLayoutItem.ColumnIndex = 2
        Me.ReportLayoutStoreName.OptionsTableLayoutItem.RowIndex = 0
        Me.StoreName.Properties.Appearance.Options.UseTextOptions = True
        Me.StoreName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StoreName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StoreName.ToolTip = "المخزن"
        Me.ReportDrawerLayout.Controls.Add(Me.ItemName)
        Me.ItemName.Dock = System.Windows.Forms.DockStyle.None
        Me.ItemName.TabIndex = 1
        Me.ReportLayoutItemName.Name = "ReportLayoutItemName"
        Me.ReportLayoutItemName.Control = Me.ItemName
        Me.ItemName.TabStop = True
        Me.ReportLayoutItemName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutItemName.Text = "الصنف :"
        Me.ReportLayoutItemName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutItemName.TextToControlDistance = 6
        Me.ReportLayoutItemName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutItemName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutItemName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutItemName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutItemName.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutItemName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ItemName.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemName.ToolTip = "الصنف"
        Me.ReportDrawerLayout.Controls.Add(Me.ItemCategory)
        Me.ItemCategory.Dock = System.Windows.Forms.DockStyle.None
        Me.ItemCategory.TabIndex = 2
        Me.ReportLayoutItemCategory.Name = "ReportLayoutItemCategory"
        Me.ReportLayoutItemCategory.Control = Me.ItemCategory
        Me.ItemCategory.TabStop = True
        Me.ReportLayoutItemCategory.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutItemCategory.Text = "الفئة :"
        Me.ReportLayoutItemCategory.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutItemCategory.TextToControlDistance = 6
        Me.ReportLayoutItemCategory.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutItemCategory.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutItemCategory.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutItemCategory.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutItemCategory.TextSize = New System.Drawing.Size(88, 18)
        Me.ReportLayoutItemCategory.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ItemCategory.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemCategory.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemCategory.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemCategory.ToolTip = "الفئة"
        Me.ReportDrawerLayout.Controls.Add(Me.ItemGroup)
        Me.ItemGroup.Dock = System.Windows.Forms.DockStyle.None
        Me.ItemGroup.TabIndex = 3
        Me.ReportLayoutItemGroup.Name = "ReportLayoutItemGroup"
        Me.ReportLayoutItemGroup.Control = Me.ItemGroup
        Me.ItemGroup.TabStop = True
        Me.ReportLayoutItemGroup.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutItemGroup.Text = "المجموعة :"
        Me.ReportLayoutItemGroup.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutItemGroup.TextToControlDistance = 6
        Me.ReportLayoutItemGroup.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutItemGroup.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutItemGroup.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
    End Sub

End Class
