Partial Class FrmFatoraHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart2()
        Me.LabelControl5.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl5.TabIndex = 10
        Me.LabelControl5.Text = "اسم الحساب :"
        '
        'TreeName
        '
        Me.TreeName.EnterMoveNextControl = True
        Me.TreeName.Location = New System.Drawing.Point(339, 69)
        Me.TreeName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName.Name = "TreeName"
        Me.TreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.TreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName.Size = New System.Drawing.Size(500, 22)
        Me.TreeName.TabIndex = 12
        Me.TreeName.TabStop = False
        Me.TreeName.Tag = "*"
        '
        'FatoraSaarchType
        '
        Me.FatoraSaarchType.EditValue = "المستخدم الحالي فقط"
        Me.FatoraSaarchType.Location = New System.Drawing.Point(681, 33)
        Me.FatoraSaarchType.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.FatoraSaarchType.Name = "FatoraSaarchType"
        Me.FatoraSaarchType.Properties.Appearance.Options.UseTextOptions = True
        Me.FatoraSaarchType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FatoraSaarchType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FatoraSaarchType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FatoraSaarchType.Properties.Items.AddRange(New Object() {"المستخدم الحالي فقط", "جـمــيـــــــع المستخدمين"})
        Me.FatoraSaarchType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.FatoraSaarchType.Size = New System.Drawing.Size(158, 22)
        Me.FatoraSaarchType.TabIndex = 1
        Me.FatoraSaarchType.TabStop = False
        Me.FatoraSaarchType.Tag = "index"
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(847, 37)
        Me.LabelControl6.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(68, 13)
        Me.LabelControl6.TabIndex = 0
        Me.LabelControl6.Text = "عـرض فـواتيـر :"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(0, 200)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        '
        'LblLastManufactured
        '
        Me.LblLastManufactured.Name = "LblLastManufactured"
        Me.LblLastManufactured.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LblLastManufactured.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LblLastManufactured.Height = 22
        Me.LblLastManufactured.Appearance.ForeColor = System.Drawing.SystemColors.GrayText
        Me.LblLastManufactured.Appearance.Options.UseForeColor = True
        Me.LblLastManufactured.Appearance.Options.UseTextOptions = True
        Me.LblLastManufactured.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.LblLastManufactured.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblLastManufactured.Text = ""
        Me.LblLastManufactured.Visible = False
        '
        'ReportStatisticsHost
        '
        Me.ReportStatisticsHost.Name = "ReportStatisticsHost"
        Me.ReportStatisticsHost.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ReportStatisticsHost.Height = 48
        Me.ReportStatisticsHost.AutoScroll = True
        Me.ReportStatisticsHost.Visible = False
        '
        'GridControl1
        '
        Me.GridControl1.Size = New System.Drawing.Size(936, 287)
        Me.GridControl1.TabIndex = 0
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
        Me.GridView1.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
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
        Me.GridView1.AppearancePrint.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.GroupFooter.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colFatoraID, Me.colDocumentNo, Me.colSilaMfgStatus, Me.colDocumentType, Me.colDocumentTypeName, Me.colTreeID, Me.colTreeName, Me.colFatoraTotal, Me.colFatoraAlkhasm, Me.colFatoraAlsafy, Me.colMandobQema, Me.colFatoraRebah, Me.colUserID, Me.colSadadType, Me.colUserName, Me.colFatoraNote, Me.colFatoraDetailsNote, Me.colEstehqaqDate, Me.colDocumentDateSadad, Me.colCurrName, Me.colStoreName, Me.colTreeCostName, Me.colFatoraAlmadfo, Me.colFatoraAlbaqy, Me.colDocumentDateTime, Me.colDaysOverdue, Me.colDocumentWait, Me.colFatoraType, Me.colTreeName_Mandob, Me.colShippingComName, Me.colShippingCustomerName, Me.colShippingCustomerMobile, Me.colShippingAdress, Me.colShippingItemDetails, Me.colShippingKmia, Me.colShippingRajaa, Me.colShippingNote, Me.colProjectName, Me.colBranchName})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(67, 239, 264, 334)
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsPrint.PrintDetails = True
        Me.GridView1.OptionsPrint.PrintFilterInfo = True
        Me.GridView1.OptionsPrint.PrintPreview = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowFooter = True
        '
        'colFatoraID
        '
        Me.colFatoraID.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraID.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraID.Caption = "الرقم الآلي"
        Me.colFatoraID.FieldName = "FatoraID"
        Me.colFatoraID.MinWidth = 90
        Me.colFatoraID.Name = "colFatoraID"
        Me.colFatoraID.OptionsColumn.AllowFocus = False
        Me.colFatoraID.OptionsColumn.ReadOnly = True
        Me.colFatoraID.Visible = False
        Me.colFatoraID.Width = 90
        '
        'colDocumentNo
        '
        Me.colDocumentNo.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentNo.Caption = "رقم المستند"
        Me.colDocumentNo.FieldName = "DocumentNo"
        Me.colDocumentNo.MinWidth = 90
        Me.colDocumentNo.Name = "colDocumentNo"
        Me.colDocumentNo.OptionsColumn.AllowFocus = False
        Me.colDocumentNo.OptionsColumn.AllowShowHide = False
        Me.colDocumentNo.OptionsColumn.ReadOnly = True
        Me.colDocumentNo.Visible = True
        Me.colDocumentNo.VisibleIndex = 2
        Me.colDocumentNo.Width = 90
        '
        'colSilaMfgStatus
        '
        Me.colSilaMfgStatus.AppearanceCell.Options.UseTextOptions = True
        Me.colSilaMfgStatus.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSilaMfgStatus.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSilaMfgStatus.AppearanceHeader.Options.UseTextOptions = True
        Me.colSilaMfgStatus.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSilaMfgStatus.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSilaMfgStatus.Caption = "حالة التصنيع"
        Me.colSilaMfgStatus.FieldName = "SilaMfgStatus"
        Me.colSilaMfgStatus.MinWidth = 90
        Me.colSilaMfgStatus.Name = "colSilaMfgStatus"
        Me.colSilaMfgStatus.OptionsColumn.AllowEdit = False
        Me.colSilaMfgStatus.OptionsColumn.AllowFocus = False
        Me.colSilaMfgStatus.OptionsColumn.AllowShowHide = False
        Me.colSilaMfgStatus.OptionsColumn.ReadOnly = True
        Me.colSilaMfgStatus.Width = 100
        '
        'colDocumentType
        '
        Me.colDocumentType.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentType.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentType.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentType.Caption = "رقم الدفتر"
        Me.colDocumentType.FieldName = "DocumentType"
        Me.colDocumentType.Name = "colDocumentType"
        Me.colDocumentType.OptionsColumn.AllowFocus = False
        Me.colDocumentType.OptionsColumn.AllowShowHide = False
        Me.colDocumentType.OptionsColumn.ReadOnly = True
        '
        'colDocumentTypeName
        '
        Me.colDocumentTypeName.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentTypeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentTypeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentTypeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentTypeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentTypeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentTypeName.Caption = "نوع المستند"
        Me.colDocumentTypeName.FieldName = "DocumentTypeName"
        Me.colDocumentTypeName.MinWidth = 90
        Me.colDocumentTypeName.Name = "colDocumentTypeName"
        Me.colDocumentTypeName.OptionsColumn.AllowFocus = False
        Me.colDocumentTypeName.OptionsColumn.ReadOnly = True
        Me.colDocumentTypeName.Visible = True
        Me.colDocumentTypeName.VisibleIndex = 1
        Me.colDocumentTypeName.Width = 90
        '
        'colTreeID
        '
        Me.colTreeID.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID.Caption = "رقم الحساب"
        Me.colTreeID.FieldName = "TreeID"
        Me.colTreeID.Name = "colTreeID"
        Me.colTreeID.OptionsColumn.AllowFocus = False
        Me.colTreeID.OptionsColumn.AllowShowHide = False
        Me.colTreeID.Width = 48
        '
        'colTreeName
        '
        Me.colTreeName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName.Caption = "اسم الحساب"
        Me.colTreeName.FieldName = "TreeName"
        Me.colTreeName.MinWidth = 90
        Me.colTreeName.Name = "colTreeName"
        Me.colTreeName.OptionsColumn.AllowFocus = False
        Me.colTreeName.OptionsColumn.ReadOnly = True
        Me.colTreeName.Visible = True
        Me.colTreeName.VisibleIndex = 3
        Me.colTreeName.Width = 154
        '
        'colFatoraTotal
        '
        Me.colFatoraTotal.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraTotal.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraTotal.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraTotal.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraTotal.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraTotal.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraTotal.Caption = "الإجمالي"
        Me.colFatoraTotal.FieldName = "FatoraTotal"
        Me.colFatoraTotal.MinWidth = 90
        Me.colFatoraTotal.Name = "colFatoraTotal"
        Me.colFatoraTotal.OptionsColumn.AllowFocus = False
        Me.colFatoraTotal.OptionsColumn.ReadOnly = True
        Me.colFatoraTotal.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "FatoraTotal", "{0:N3}")})
        Me.colFatoraTotal.Visible = True
        Me.colFatoraTotal.VisibleIndex = 6
        '
        'colFatoraAlkhasm
        '
        Me.colFatoraAlkhasm.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraAlkhasm.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraAlkhasm.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraAlkhasm.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraAlkhasm.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraAlkhasm.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraAlkhasm.Caption = "الخصم"
        Me.colFatoraAlkhasm.FieldName = "FatoraAlkhasm"
        Me.colFatoraAlkhasm.MinWidth = 90
        Me.colFatoraAlkhasm.Name = "colFatoraAlkhasm"
        Me.colFatoraAlkhasm.OptionsColumn.AllowFocus = False
        Me.colFatoraAlkhasm.OptionsColumn.ReadOnly = True
        Me.colFatoraAlkhasm.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "FatoraAlkhasm", "{0:N3}")})
        Me.colFatoraAlkhasm.Visible = True
        Me.colFatoraAlkhasm.VisibleIndex = 7
        Me.colFatoraAlkhasm.Width = 90
        '
        'colFatoraAlsafy
        '
        Me.colFatoraAlsafy.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraAlsafy.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraAlsafy.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraAlsafy.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraAlsafy.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraAlsafy.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraAlsafy.Caption = "الصافي"
        Me.colFatoraAlsafy.FieldName = "FatoraAlsafy"
        Me.colFatoraAlsafy.MinWidth = 90
        Me.colFatoraAlsafy.Name = "colFatoraAlsafy"
        Me.colFatoraAlsafy.OptionsColumn.AllowFocus = False
        Me.colFatoraAlsafy.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "FatoraAlsafy", "{0:N3}")})
        Me.colFatoraAlsafy.Visible = True
        Me.colFatoraAlsafy.VisibleIndex = 8
        Me.colFatoraAlsafy.Width = 90
        '
        'colMandobQema
        '
        Me.colMandobQema.AppearanceCell.Options.UseTextOptions = True
        Me.colMandobQema.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMandobQema.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMandobQema.AppearanceHeader.Options.UseTextOptions = True
        Me.colMandobQema.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMandobQema.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMandobQema.Caption = "نسبة المبيعات"
        Me.colMandobQema.FieldName = "MandobQema"
        Me.colMandobQema.MinWidth = 90
        Me.colMandobQema.Name = "colMandobQema"
        Me.colMandobQema.OptionsColumn.AllowFocus = False
        Me.colMandobQema.OptionsColumn.ReadOnly = True
        Me.colMandobQema.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "MandobQema", "{0:N3}")})
        Me.colMandobQema.Visible = False
        '
        'colFatoraRebah
        '
        Me.colFatoraRebah.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraRebah.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraRebah.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraRebah.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraRebah.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraRebah.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraRebah.Caption = "هامش الربح"
        Me.colFatoraRebah.FieldName = "FatoraRebah"
        Me.colFatoraRebah.MinWidth = 90
        Me.colFatoraRebah.Name = "colFatoraRebah"
        Me.colFatoraRebah.OptionsColumn.AllowFocus = False
        Me.colFatoraRebah.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "FatoraRebah", "{0:N3}")})
        Me.colFatoraRebah.Visible = True
        Me.colFatoraRebah.VisibleIndex = 12
        Me.colFatoraRebah.Width = 90
        '
        'colUserID
        '
        Me.colUserID.AppearanceCell.Options.UseTextOptions = True
        Me.colUserID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUserID.AppearanceHeader.Options.UseTextOptions = True
        Me.colUserID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUserID.Caption = "رقم المستخدم"
        Me.colUserID.FieldName = "UserID"
        Me.colUserID.Name = "colUserID"
        Me.colUserID.OptionsColumn.AllowFocus = False
        Me.colUserID.OptionsColumn.AllowShowHide = False
        Me.colUserID.Width = 67
        '
        'colSadadType
        '
        Me.colSadadType.AppearanceCell.Options.UseTextOptions = True
        Me.colSadadType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSadadType.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSadadType.AppearanceHeader.Options.UseTextOptions = True
        Me.colSadadType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSadadType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSadadType.Caption = "نوع السداد"
        Me.colSadadType.FieldName = "SadadType"
        Me.colSadadType.MinWidth = 90
        Me.colSadadType.Name = "colSadadType"
        Me.colSadadType.OptionsColumn.AllowFocus = False
        Me.colSadadType.OptionsColumn.ReadOnly = True
        Me.colSadadType.Visible = True
        Me.colSadadType.VisibleIndex = 11
        Me.colSadadType.Width = 90
        '
        'colUserName
        '
        Me.colUserName.AppearanceCell.Options.UseTextOptions = True
        Me.colUserName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUserName.AppearanceHeader.Options.UseTextOptions = True
        Me.colUserName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUserName.Caption = "المستخدم"
        Me.colUserName.FieldName = "UserName"
        Me.colUserName.MinWidth = 90
        Me.colUserName.Name = "colUserName"
        Me.colUserName.OptionsColumn.AllowFocus = False
        Me.colUserName.OptionsColumn.ReadOnly = True
        Me.colUserName.Visible = True
        Me.colUserName.VisibleIndex = 13
        Me.colUserName.Width = 90
        '
        'colFatoraNote
        '
        Me.colFatoraNote.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraNote.Caption = "ملاحظات"
        Me.colFatoraNote.FieldName = "FatoraNote"
        Me.colFatoraNote.MinWidth = 90
        Me.colFatoraNote.Name = "colFatoraNote"
        Me.colFatoraNote.OptionsColumn.AllowFocus = False
        Me.colFatoraNote.OptionsColumn.ReadOnly = True
        Me.colFatoraNote.Visible = True
        Me.colFatoraNote.VisibleIndex = 14
        Me.colFatoraNote.Width = 90
        '
        'colFatoraDetailsNote
        '
        Me.colFatoraDetailsNote.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraDetailsNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraDetailsNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraDetailsNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraDetailsNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraDetailsNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraDetailsNote.Caption = "البيان"
        Me.colFatoraDetailsNote.FieldName = "FatoraDetailsNote"
        Me.colFatoraDetailsNote.MinWidth = 90
        Me.colFatoraDetailsNote.Name = "colFatoraDetailsNote"
        Me.colFatoraDetailsNote.OptionsColumn.AllowFocus = False
        Me.colFatoraDetailsNote.OptionsColumn.ReadOnly = True
        '
        'colEstehqaqDate
        '
        Me.colEstehqaqDate.AppearanceCell.Options.UseTextOptions = True
        Me.colEstehqaqDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEstehqaqDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEstehqaqDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colEstehqaqDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEstehqaqDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEstehqaqDate.Caption = "تاريخ الاستحقاق"
        Me.colEstehqaqDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colEstehqaqDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.colEstehqaqDate.FieldName = "EstehqaqDate"
        Me.colEstehqaqDate.MinWidth = 90
        Me.colEstehqaqDate.Name = "colEstehqaqDate"
        Me.colEstehqaqDate.OptionsColumn.AllowFocus = False
        Me.colEstehqaqDate.OptionsColumn.ReadOnly = True
        Me.colEstehqaqDate.Visible = False
        Me.colEstehqaqDate.Width = 90
        '
        'colDocumentDateSadad
        '
        Me.colDocumentDateSadad.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentDateSadad.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentDateSadad.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentDateSadad.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentDateSadad.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentDateSadad.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentDateSadad.Caption = "تاريخ السداد"
        Me.colDocumentDateSadad.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colDocumentDateSadad.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.colDocumentDateSadad.FieldName = "DocumentDateSadad"
        Me.colDocumentDateSadad.MinWidth = 90
        Me.colDocumentDateSadad.Name = "colDocumentDateSadad"
        Me.colDocumentDateSadad.OptionsColumn.AllowFocus = False
        Me.colDocumentDateSadad.OptionsColumn.ReadOnly = True
        Me.colDocumentDateSadad.Visible = False
        Me.colDocumentDateSadad.Width = 90
        '
        'colCurrName
        '
        Me.colCurrName.AppearanceCell.Options.UseTextOptions = True
        Me.colCurrName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCurrName.AppearanceHeader.Options.UseTextOptions = True
        Me.colCurrName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCurrName.Caption = "العملة"
        Me.colCurrName.FieldName = "CurrName"
        Me.colCurrName.MinWidth = 90
        Me.colCurrName.Name = "colCurrName"
        Me.colCurrName.OptionsColumn.AllowFocus = False
        Me.colCurrName.OptionsColumn.ReadOnly = True
        Me.colCurrName.Visible = False
        Me.colCurrName.Width = 90
        '
        'colStoreName
        '
        Me.colStoreName.AppearanceCell.Options.UseTextOptions = True
        Me.colStoreName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStoreName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colStoreName.AppearanceHeader.Options.UseTextOptions = True
        Me.colStoreName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStoreName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colStoreName.Caption = "المخزن"
        Me.colStoreName.FieldName = "StoreName"
        Me.colStoreName.MinWidth = 90
        Me.colStoreName.Name = "colStoreName"
        Me.colStoreName.OptionsColumn.AllowFocus = False
        Me.colStoreName.OptionsColumn.ReadOnly = True
        Me.colStoreName.Visible = False
        Me.colStoreName.Width = 100
        '
        'colTreeCostName
        '
        Me.colTreeCostName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeCostName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeCostName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeCostName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeCostName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeCostName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeCostName.Caption = "مركز التكلفة"
        Me.colTreeCostName.FieldName = "TreeCostName"
        Me.colTreeCostName.MinWidth = 90
        Me.colTreeCostName.Name = "colTreeCostName"
        Me.colTreeCostName.OptionsColumn.AllowFocus = False
        Me.colTreeCostName.OptionsColumn.ReadOnly = True
        Me.colTreeCostName.Visible = False
        Me.colTreeCostName.Width = 100
        '
        'colProjectName
        '
        Me.colProjectName.AppearanceCell.Options.UseTextOptions = True
        Me.colProjectName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colProjectName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colProjectName.AppearanceHeader.Options.UseTextOptions = True
        Me.colProjectName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colProjectName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colProjectName.Caption = "المشروع"
        Me.colProjectName.FieldName = "ProjectName"
        Me.colProjectName.MinWidth = 90
        Me.colProjectName.Name = "colProjectName"
        Me.colProjectName.OptionsColumn.AllowFocus = False
        Me.colProjectName.OptionsColumn.ReadOnly = True
        Me.colProjectName.Visible = True
        Me.colProjectName.VisibleIndex = 4
        Me.colProjectName.Width = 110
        '
        'colBranchName
        '
        Me.colBranchName.AppearanceCell.Options.UseTextOptions = True
        Me.colBranchName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBranchName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colBranchName.AppearanceHeader.Options.UseTextOptions = True
        Me.colBranchName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBranchName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colBranchName.Caption = "الفرع"
        Me.colBranchName.FieldName = "BranchName"
        Me.colBranchName.MinWidth = 90
        Me.colBranchName.Name = "colBranchName"
        Me.colBranchName.OptionsColumn.AllowFocus = False
        Me.colBranchName.OptionsColumn.ReadOnly = True
        Me.colBranchName.Visible = True
        Me.colBranchName.VisibleIndex = 5
        Me.colBranchName.Width = 100
        '
        'colFatoraAlmadfo
        '
        Me.colFatoraAlmadfo.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraAlmadfo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraAlmadfo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraAlmadfo.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraAlmadfo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraAlmadfo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraAlmadfo.Caption = "المدفوع"
        Me.colFatoraAlmadfo.FieldName = "FatoraAlmadfo"
        Me.colFatoraAlmadfo.MinWidth = 90
        Me.colFatoraAlmadfo.Name = "colFatoraAlmadfo"
        Me.colFatoraAlmadfo.VisibleIndex = 9
        Me.colFatoraAlmadfo.OptionsColumn.AllowFocus = False
        Me.colFatoraAlmadfo.OptionsColumn.ReadOnly = True
        Me.colFatoraAlmadfo.Visible = True
        Me.colFatoraAlmadfo.Width = 90
        '
        'colFatoraAlbaqy
        '
        Me.colFatoraAlbaqy.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraAlbaqy.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraAlbaqy.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraAlbaqy.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraAlbaqy.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraAlbaqy.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraAlbaqy.Caption = "المتبقي"
        Me.colFatoraAlbaqy.FieldName = "FatoraAlbaqy"
        Me.colFatoraAlbaqy.MinWidth = 90
        Me.colFatoraAlbaqy.Name = "colFatoraAlbaqy"
        Me.colFatoraAlbaqy.VisibleIndex = 10
        Me.colFatoraAlbaqy.OptionsColumn.AllowFocus = False
        Me.colFatoraAlbaqy.OptionsColumn.ReadOnly = True
        Me.colFatoraAlbaqy.Visible = True
        Me.colFatoraAlbaqy.Width = 90
        '
        'colDocumentDateTime
        '
        Me.colDocumentDateTime.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentDateTime.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentDateTime.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentDateTime.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentDateTime.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentDateTime.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentDateTime.Caption = "التاريخ"
        Me.colDocumentDateTime.FieldName = "DocumentDateTime"
        Me.colDocumentDateTime.MinWidth = 130
        Me.colDocumentDateTime.Name = "colDocumentDateTime"
        Me.colDocumentDateTime.OptionsColumn.AllowFocus = False
        Me.colDocumentDateTime.OptionsColumn.ReadOnly = True
        Me.colDocumentDateTime.Visible = True
        Me.colDocumentDateTime.VisibleIndex = 0
        Me.colDocumentDateTime.Width = 90
        '
        'colDaysOverdue
        '
        Me.colDaysOverdue.AppearanceCell.Options.UseTextOptions = True
        Me.colDaysOverdue.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDaysOverdue.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDaysOverdue.AppearanceHeader.Options.UseTextOptions = True
        Me.colDaysOverdue.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDaysOverdue.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDaysOverdue.Caption = "أيام الاستحقاق"
        Me.colDaysOverdue.FieldName = "DaysOverdue"
        Me.colDaysOverdue.MinWidth = 90
        Me.colDaysOverdue.Name = "colDaysOverdue"
        Me.colDaysOverdue.OptionsColumn.AllowFocus = False
        Me.colDaysOverdue.OptionsColumn.ReadOnly = True
        '
        'colDocumentWait
        '
        Me.colDocumentWait.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentWait.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentWait.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentWait.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentWait.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentWait.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentWait.Caption = "معلّقة"
        Me.colDocumentWait.FieldName = "DocumentWait"
        Me.colDocumentWait.Name = "colDocumentWait"
        Me.colDocumentWait.OptionsColumn.AllowFocus = False
        Me.colDocumentWait.OptionsColumn.AllowShowHide = False
        '
        'colFatoraType
        '
        Me.colFatoraType.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraType.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraType.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraType.Caption = "نوع الفاتورة"
        Me.colFatoraType.FieldName = "FatoraType"
        Me.colFatoraType.Name = "colFatoraType"
        Me.colFatoraType.OptionsColumn.AllowFocus = False
        Me.colFatoraType.OptionsColumn.AllowShowHide = False
        '
        'colTreeName_Mandob
        '
        Me.colTreeName_Mandob.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeName_Mandob.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName_Mandob.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName_Mandob.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeName_Mandob.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName_Mandob.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName_Mandob.Caption = "المندوب"
        Me.colTreeName_Mandob.FieldName = "TreeName_Mandob"
        Me.colTreeName_Mandob.MinWidth = 90
        Me.colTreeName_Mandob.Name = "colTreeName_Mandob"
        Me.colTreeName_Mandob.OptionsColumn.AllowFocus = False
        Me.colTreeName_Mandob.OptionsColumn.ReadOnly = True
        '
        'colShippingComName
        '
        Me.colShippingComName.AppearanceCell.Options.UseTextOptions = True
        Me.colShippingComName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colShippingComName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colShippingComName.AppearanceHeader.Options.UseTextOptions = True
        Me.colShippingComName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colShippingComName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colShippingComName.Caption = "التوصيل"
        Me.colShippingComName.FieldName = "ShippingComName"
        Me.colShippingComName.MinWidth = 90
        Me.colShippingComName.Name = "colShippingComName"
        Me.colShippingComName.OptionsColumn.AllowFocus = False
        Me.colShippingComName.OptionsColumn.ReadOnly = True
        '
        'colShippingCustomerName
        '
        Me.colShippingCustomerName.AppearanceCell.Options.UseTextOptions = True
        Me.colShippingCustomerName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colShippingCustomerName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colShippingCustomerName.AppearanceHeader.Options.UseTextOptions = True
        Me.colShippingCustomerName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colShippingCustomerName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colShippingCustomerName.Caption = "اسم العميل"
        Me.colShippingCustomerName.FieldName = "ShippingCustomerName"
        Me.colShippingCustomerName.MinWidth = 90
        Me.colShippingCustomerName.Name = "colShippingCustomerName"
        Me.colShippingCustomerName.OptionsColumn.AllowFocus = False
        Me.colShippingCustomerName.OptionsColumn.ReadOnly = True
        '
        'colShippingCustomerMobile
        '
        Me.colShippingCustomerMobile.AppearanceCell.Options.UseTextOptions = True
        Me.colShippingCustomerMobile.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colShippingCustomerMobile.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colShippingCustomerMobile.AppearanceHeader.Options.UseTextOptions = True
        Me.colShippingCustomerMobile.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colShippingCustomerMobile.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colShippingCustomerMobile.Caption = "رقم الهاتف"
        Me.colShippingCustomerMobile.FieldName = "ShippingCustomerMobile"
        Me.colShippingCustomerMobile.MinWidth = 90
        Me.colShippingCustomerMobile.Name = "colShippingCustomerMobile"
        Me.colShippingCustomerMobile.OptionsColumn.AllowFocus = False
        Me.colShippingCustomerMobile.OptionsColumn.ReadOnly = True
        '
        'colShippingAdress
        '
        Me.colShippingAdress.AppearanceCell.Options.UseTextOptions = True
        Me.colShippingAdress.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colShippingAdress.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colShippingAdress.AppearanceHeader.Options.UseTextOptions = True
        Me.colShippingAdress.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colShippingAdress.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colShippingAdress.Caption = "العنوان"
        Me.colShippingAdress.FieldName = "ShippingAdress"
        Me.colShippingAdress.MinWidth = 90
        Me.colShippingAdress.Name = "colShippingAdress"
        Me.colShippingAdress.OptionsColumn.AllowFocus = False
        Me.colShippingAdress.OptionsColumn.ReadOnly = True
        '
        'colShippingItemDetails
        '
        Me.colShippingItemDetails.AppearanceCell.Options.UseTextOptions = True
        Me.colShippingItemDetails.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colShippingItemDetails.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colShippingItemDetails.AppearanceHeader.Options.UseTextOptions = True
        Me.colShippingItemDetails.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colShippingItemDetails.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colShippingItemDetails.Caption = "تفاصيل الشخنة"
        Me.colShippingItemDetails.FieldName = "ShippingItemDetails"
        Me.colShippingItemDetails.MinWidth = 90
        Me.colShippingItemDetails.Name = "colShippingItemDetails"
        Me.colShippingItemDetails.OptionsColumn.AllowFocus = False
        Me.colShippingItemDetails.OptionsColumn.ReadOnly = True
        '
        'colShippingKmia
        '
        Me.colShippingKmia.AppearanceCell.Options.UseTextOptions = True
        Me.colShippingKmia.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colShippingKmia.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colShippingKmia.AppearanceHeader.Options.UseTextOptions = True
        Me.colShippingKmia.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colShippingKmia.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colShippingKmia.Caption = "العدد"
        Me.colShippingKmia.FieldName = "ShippingKmia"
        Me.colShippingKmia.MinWidth = 90
        Me.colShippingKmia.Name = "colShippingKmia"
        Me.colShippingKmia.OptionsColumn.AllowFocus = False
        Me.colShippingKmia.OptionsColumn.ReadOnly = True
        '
        'colShippingRajaa
        '
        Me.colShippingRajaa.AppearanceCell.Options.UseTextOptions = True
        Me.colShippingRajaa.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colShippingRajaa.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
    End Sub

End Class
