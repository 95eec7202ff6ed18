<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmFixedAssetReports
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFixedAssetReports))
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.AssetReportFiltersLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.lblReportType = New DevExpress.XtraEditors.LabelControl()
        Me.ReportType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblFromDate = New DevExpress.XtraEditors.LabelControl()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.lblToDate = New DevExpress.XtraEditors.LabelControl()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.lblFixedAssetID = New DevExpress.XtraEditors.LabelControl()
        Me.FixedAssetID = New DevExpress.XtraEditors.TextEdit()
        Me.FixedAssetName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnShow = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SidePanelTop.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.ReportType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FixedAssetID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FixedAssetName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Location = New System.Drawing.Point(0, 67)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(931, 469)
        Me.GridControl1.TabIndex = 1
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedRow = True
        Me.GridView1.OptionsFind.AlwaysVisible = True
        Me.GridView1.OptionsView.ColumnAutoWidth = True
        Me.GridView1.OptionsPrint.PrintDetails = True
        Me.GridView1.OptionsPrint.PrintFilterInfo = True
        Me.GridView1.OptionsPrint.PrintPreview = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        '
        'SidePanelTop
        '
        Me.SidePanelTop.Controls.Add(Me.GroupControl1)
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanelTop.Location = New System.Drawing.Point(0, 0)
        Me.SidePanelTop.Name = "SidePanelTop"
        Me.SidePanelTop.Size = New System.Drawing.Size(931, 67)
        Me.SidePanelTop.TabIndex = 0
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.FixedAssetID)
        Me.GroupControl1.Controls.Add(Me.AssetReportFiltersLayout)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl1.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(931, 66)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "خيارات التقرير"
        '
        'lblReportType
        '
        Me.lblReportType.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblReportType.Appearance.Options.UseFont = True
        Me.lblReportType.Appearance.Options.UseTextOptions = True
        Me.lblReportType.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblReportType.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblReportType.Location = New System.Drawing.Point(862, 36)
        Me.lblReportType.Name = "lblReportType"
        Me.lblReportType.Size = New System.Drawing.Size(38, 13)
        Me.lblReportType.TabIndex = 0
        Me.lblReportType.Text = "التقرير :"
        '
        'ReportType
        '
        Me.ReportType.Location = New System.Drawing.Point(635, 31)
        Me.ReportType.Name = "ReportType"
        Me.ReportType.Properties.Appearance.Options.UseTextOptions = True
        Me.ReportType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReportType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ReportType.Size = New System.Drawing.Size(221, 22)
        Me.ReportType.TabIndex = 0
        Me.ReportType.ToolTip = "اختيار نوع تقرير الأصول"
        '
        'lblFromDate
        '
        Me.lblFromDate.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblFromDate.Appearance.Options.UseFont = True
        Me.lblFromDate.Appearance.Options.UseTextOptions = True
        Me.lblFromDate.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblFromDate.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblFromDate.Location = New System.Drawing.Point(315, 36)
        Me.lblFromDate.Name = "lblFromDate"
        Me.lblFromDate.Size = New System.Drawing.Size(45, 13)
        Me.lblFromDate.TabIndex = 1
        Me.lblFromDate.Text = "من تاريخ :"
        '
        'FromDate
        '
        Me.FromDate.EditValue = New Date(2026, 6, 21, 0, 0, 0, 0)
        Me.FromDate.Location = New System.Drawing.Point(187, 31)
        Me.FromDate.Name = "FromDate"
        Me.FromDate.Properties.Appearance.Options.UseTextOptions = True
        Me.FromDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FromDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FromDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.FromDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.FromDate.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.FromDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.FromDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.FromDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.FromDate.Size = New System.Drawing.Size(120, 22)
        Me.FromDate.TabIndex = 0
        Me.FromDate.ToolTip = "بداية فترة التقرير"
        '
        'lblToDate
        '
        Me.lblToDate.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblToDate.Appearance.Options.UseFont = True
        Me.lblToDate.Appearance.Options.UseTextOptions = True
        Me.lblToDate.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblToDate.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblToDate.Location = New System.Drawing.Point(133, 36)
        Me.lblToDate.Name = "lblToDate"
        Me.lblToDate.Size = New System.Drawing.Size(48, 13)
        Me.lblToDate.TabIndex = 2
        Me.lblToDate.Text = "إلى تاريخ :"
        '
        'ToDate
        '
        Me.ToDate.EditValue = New Date(2026, 6, 21, 0, 0, 0, 0)
        Me.ToDate.Location = New System.Drawing.Point(5, 31)
        Me.ToDate.Name = "ToDate"
        Me.ToDate.Properties.Appearance.Options.UseTextOptions = True
        Me.ToDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ToDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ToDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDate.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.ToDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ToDate.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.ToDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ToDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.ToDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.ToDate.Size = New System.Drawing.Size(120, 22)
        Me.ToDate.TabIndex = 0
        Me.ToDate.ToolTip = "نهاية فترة التقرير"
        '
        'lblFixedAssetID
        '
        Me.lblFixedAssetID.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold)
        Me.lblFixedAssetID.Appearance.Options.UseFont = True
        Me.lblFixedAssetID.Appearance.Options.UseTextOptions = True
        Me.lblFixedAssetID.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblFixedAssetID.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblFixedAssetID.Location = New System.Drawing.Point(595, 36)
        Me.lblFixedAssetID.Name = "lblFixedAssetID"
        Me.lblFixedAssetID.Size = New System.Drawing.Size(34, 13)
        Me.lblFixedAssetID.TabIndex = 3
        Me.lblFixedAssetID.Text = "الأصل :"
        '
        'FixedAssetID
        '
        Me.FixedAssetID.Enabled = False
        Me.FixedAssetID.Location = New System.Drawing.Point(547, 31)
        Me.FixedAssetID.Name = "FixedAssetID"
        Me.FixedAssetID.Properties.Appearance.Options.UseTextOptions = True
        Me.FixedAssetID.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FixedAssetID.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FixedAssetID.Size = New System.Drawing.Size(40, 22)
        Me.FixedAssetID.TabIndex = 0
        Me.FixedAssetID.TabStop = False
        Me.FixedAssetID.Visible = False
        '
        'FixedAssetName
        '
        Me.FixedAssetName.Location = New System.Drawing.Point(366, 31)
        Me.FixedAssetName.Name = "FixedAssetName"
        Me.FixedAssetName.Properties.Appearance.Options.UseTextOptions = True
        Me.FixedAssetName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FixedAssetName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FixedAssetName.Properties.AppearanceDropDown.Options.UseTextOptions = True
        Me.FixedAssetName.Properties.AppearanceDropDown.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FixedAssetName.Properties.AppearanceDropDown.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FixedAssetName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.FixedAssetName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.FixedAssetName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.FixedAssetName.Size = New System.Drawing.Size(221, 22)
        Me.FixedAssetName.TabIndex = 0
        Me.FixedAssetName.TabStop = False
        Me.FixedAssetName.ToolTip = "تصفية التقرير بأصل محدد"
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnRefresh)
        Me.PanelControl1.Controls.Add(Me.BtnShow)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 536)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(931, 45)
        Me.PanelControl1.TabIndex = 2
        '
        'BtnPrint
        '
        Me.BtnPrint.Appearance.Options.UseTextOptions = True
        Me.BtnPrint.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnPrint.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(776, 2)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(51, 41)
        Me.BtnPrint.TabIndex = 0
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طباعة (F9)"
        '
        'BtnRefresh
        '
        Me.BtnRefresh.Appearance.Options.UseTextOptions = True
        Me.BtnRefresh.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnRefresh.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnRefresh.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnRefresh.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnRefresh.ImageOptions.SvgImage = CType(resources.GetObject("BtnRefresh.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnRefresh.Location = New System.Drawing.Point(827, 2)
        Me.BtnRefresh.Name = "BtnRefresh"
        Me.BtnRefresh.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRefresh.Size = New System.Drawing.Size(51, 41)
        Me.BtnRefresh.TabIndex = 1
        Me.BtnRefresh.TabStop = False
        Me.BtnRefresh.ToolTip = "تحديث"
        '
        'BtnShow
        '
        Me.BtnShow.Appearance.Options.UseTextOptions = True
        Me.BtnShow.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnShow.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnShow.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnShow.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnShow.ImageOptions.SvgImage = CType(resources.GetObject("BtnShow.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnShow.Location = New System.Drawing.Point(878, 2)
        Me.BtnShow.Name = "BtnShow"
        Me.BtnShow.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnShow.Size = New System.Drawing.Size(51, 41)
        Me.BtnShow.TabIndex = 2
        Me.BtnShow.TabStop = False
        Me.BtnShow.ToolTip = "عرض التقرير"
        '
        'FrmFixedAssetReports
        '
        Me.Appearance.Options.UseFont = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(931, 581)
        Me.AssetReportFiltersLayout.ColumnCount = 8
        Me.AssetReportFiltersLayout.RowCount = 1
        Me.AssetReportFiltersLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.AssetReportFiltersLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AssetReportFiltersLayout.Name = "AssetReportFiltersLayout"
        Me.AssetReportFiltersLayout.Padding = New System.Windows.Forms.Padding(8, 3, 8, 5)
        Me.AssetReportFiltersLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.AssetReportFiltersLayout.TabIndex = 0
        Me.AssetReportFiltersLayout.TabStop = False
        Me.AssetReportFiltersLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 54.0!))
        Me.AssetReportFiltersLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.AssetReportFiltersLayout.Controls.Add(Me.lblReportType, 0, 0)
        Me.AssetReportFiltersLayout.Controls.Add(Me.ReportType, 1, 0)
        Me.lblReportType.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblReportType.TabStop = False
        Me.ReportType.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReportType.TabIndex = 0
        Me.ReportType.TabStop = True
        Me.AssetReportFiltersLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 48.0!))
        Me.AssetReportFiltersLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.AssetReportFiltersLayout.Controls.Add(Me.lblFixedAssetID, 2, 0)
        Me.AssetReportFiltersLayout.Controls.Add(Me.FixedAssetName, 3, 0)
        Me.lblFixedAssetID.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFixedAssetID.TabStop = False
        Me.FixedAssetName.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FixedAssetName.TabIndex = 1
        Me.FixedAssetName.TabStop = True
        Me.AssetReportFiltersLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 58.0!))
        Me.AssetReportFiltersLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.AssetReportFiltersLayout.Controls.Add(Me.lblFromDate, 4, 0)
        Me.AssetReportFiltersLayout.Controls.Add(Me.FromDate, 5, 0)
        Me.lblFromDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFromDate.TabStop = False
        Me.FromDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FromDate.TabIndex = 2
        Me.FromDate.TabStop = True
        Me.AssetReportFiltersLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 58.0!))
        Me.AssetReportFiltersLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.AssetReportFiltersLayout.Controls.Add(Me.lblToDate, 6, 0)
        Me.AssetReportFiltersLayout.Controls.Add(Me.ToDate, 7, 0)
        Me.lblToDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblToDate.TabStop = False
        Me.ToDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ToDate.TabIndex = 3
        Me.ToDate.TabStop = True
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.PanelControl1)
        Me.Controls.Add(Me.SidePanelTop)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmFixedAssetReports"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "الأصول الثابتة"
        Me.Text = "تقارير الأصول الثابتة"
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SidePanelTop.ResumeLayout(False)
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.ReportType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FixedAssetID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FixedAssetName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        '
        'ReportFilterLayout
        '
        Me.ReportFilterLayout = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportFilterRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportQuickFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportLayoutFilterButton = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportAdvancedSummary = New DevExpress.XtraEditors.LabelControl()
        Me.ReportLayoutSummary = New DevExpress.XtraLayout.LayoutControlItem()
        '
        'BtnReportFilters
        '
        Me.BtnReportFilters = New DevExpress.XtraEditors.SimpleButton()
        '
        'ReportResultsHost
        '
        Me.ReportResultsHost = New DevExpress.XtraEditors.PanelControl()
        '
        'ReportFilterDrawer
        '
        Me.ReportFilterDrawer = New DevExpress.XtraEditors.PanelControl()
        '
        'ReportDrawerHeader
        '
        Me.ReportDrawerHeader = New DevExpress.XtraEditors.PanelControl()
        Me.ReportDrawerHeaderLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ReportDrawerTitle = New DevExpress.XtraEditors.LabelControl()
        Me.BtnPinReportFilters = New DevExpress.XtraEditors.CheckButton()
        '
        'ReportDrawerViewport
        '
        Me.ReportDrawerViewport = New DevExpress.XtraEditors.XtraScrollableControl()
        '
        'ReportDrawerLayout
        '
        Me.ReportDrawerLayout = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportDrawerRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportPrimaryFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportDrawerSpace = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.ReportLayoutReportType = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutFromDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutToDate = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutFixedAssetName = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.ReportFilterLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportFilterRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportQuickFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFilterButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportResultsHost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportFilterDrawer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportPrimaryFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerSpace, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutReportType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFromDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutToDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFixedAssetName, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportFilterLayout.SuspendLayout()
        Me.ReportDrawerLayout.SuspendLayout()
        Me.ReportResultsHost.SuspendLayout()
        Me.ReportFilterDrawer.SuspendLayout()
        Me.ReportDrawerHeader.SuspendLayout()
        Me.ReportDrawerViewport.SuspendLayout()
        '
        'ReportFilterLayout
        '
        Me.ReportFilterLayout.Name = "ReportFilterLayout"
        Me.ReportFilterLayout.Root = Me.ReportFilterRoot
        Me.ReportFilterLayout.OptionsFocus.EnableAutoTabOrder = False
        Me.ReportFilterLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportFilterLayout.AutoSize = False
        Me.ReportFilterLayout.Size = New System.Drawing.Size(840, 82)
        Me.ReportFilterLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportFilterLayout.AllowCustomization = False
        '
        'ReportFilterRoot
        '
        Me.ReportFilterRoot.Name = "ReportFilterRoot"
        Me.ReportFilterRoot.TextVisible = False
        Me.ReportFilterRoot.GroupBordersVisible = False
        Me.ReportFilterRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        Me.ReportFilterRoot.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportFilterRoot.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}})
        Me.ReportFilterRoot.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 40.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 22.0R}})
        '
        'ReportQuickFilters
        '
        Me.ReportQuickFilters.Name = "ReportQuickFilters"
        Me.ReportQuickFilters.Text = ""
        Me.ReportQuickFilters.TextVisible = False
        Me.ReportQuickFilters.GroupBordersVisible = False
        Me.ReportQuickFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportQuickFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportQuickFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Width = 140.0R}})
        Me.ReportQuickFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}})
        '
        'ReportType
        '
        Me.ReportFilterLayout.Controls.Add(Me.ReportType)
        Me.ReportType.Dock = System.Windows.Forms.DockStyle.None
        Me.ReportType.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ReportType.TabIndex = 0
        Me.ReportType.TabStop = True
        '
        'ReportLayoutReportType
        '
        Me.ReportLayoutReportType.Name = "ReportLayoutReportType"
        Me.ReportLayoutReportType.Control = Me.ReportType
        Me.ReportLayoutReportType.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutReportType.Text = "التقرير :"
        Me.ReportLayoutReportType.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutReportType.TextToControlDistance = 6
        Me.ReportLayoutReportType.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutReportType.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutReportType.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutReportType.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutReportType.TextSize = New System.Drawing.Size(68, 18)
        Me.ReportType.Properties.Appearance.Options.UseTextOptions = True
        Me.ReportType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ReportType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutReportType.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 2, 2)
        Me.ReportLayoutReportType.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutReportType.OptionsTableLayoutItem.ColumnIndex = 0
        Me.ReportType.Visible = True
        '
        'FromDate
        '
        Me.ReportFilterLayout.Controls.Add(Me.FromDate)
        Me.FromDate.Dock = System.Windows.Forms.DockStyle.None
        Me.FromDate.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.FromDate.TabIndex = 1
        Me.FromDate.TabStop = True
        '
        'ReportLayoutFromDate
        '
        Me.ReportLayoutFromDate.Name = "ReportLayoutFromDate"
        Me.ReportLayoutFromDate.Control = Me.FromDate
        Me.ReportLayoutFromDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.Text = "من تاريخ :"
        Me.ReportLayoutFromDate.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutFromDate.TextToControlDistance = 6
        Me.ReportLayoutFromDate.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutFromDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutFromDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutFromDate.TextSize = New System.Drawing.Size(68, 18)
        Me.FromDate.Properties.Appearance.Options.UseTextOptions = True
        Me.FromDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FromDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFromDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutFromDate.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutFromDate.OptionsTableLayoutItem.ColumnIndex = 1
        Me.FromDate.Visible = True
        '
        'ToDate
        '
        Me.ReportFilterLayout.Controls.Add(Me.ToDate)
        Me.ToDate.Dock = System.Windows.Forms.DockStyle.None
        Me.ToDate.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ToDate.TabIndex = 2
        Me.ToDate.TabStop = True
        '
        'ReportLayoutToDate
        '
        Me.ReportLayoutToDate.Name = "ReportLayoutToDate"
        Me.ReportLayoutToDate.Control = Me.ToDate
        Me.ReportLayoutToDate.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.Text = "إلى تاريخ :"
        Me.ReportLayoutToDate.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutToDate.TextToControlDistance = 6
        Me.ReportLayoutToDate.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutToDate.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutToDate.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutToDate.TextSize = New System.Drawing.Size(68, 18)
        Me.ToDate.Properties.Appearance.Options.UseTextOptions = True
        Me.ToDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ToDate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutToDate.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutToDate.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutToDate.OptionsTableLayoutItem.ColumnIndex = 2
        Me.ToDate.Visible = True
        '
        'BtnReportFilters
        '
        Me.ReportFilterLayout.Controls.Add(Me.BtnReportFilters)
        Me.BtnReportFilters.Name = "BtnReportFilters"
        Me.BtnReportFilters.Text = "الفلاتر"
        Me.BtnReportFilters.ToolTip = "إظهار أو إخفاء فلاتر التقرير"
        Me.BtnReportFilters.TabIndex = 3
        Me.BtnReportFilters.TabStop = True
        Me.BtnReportFilters.Size = New System.Drawing.Size(126, 41)
        Me.BtnReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportFilterImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnReportFilters.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnReportFilters.ImageOptions.ImageToTextIndent = 6
        '
        'ReportLayoutFilterButton
        '
        Me.ReportLayoutFilterButton.Name = "ReportLayoutFilterButton"
        Me.ReportLayoutFilterButton.Control = Me.BtnReportFilters
        Me.ReportLayoutFilterButton.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFilterButton.TextVisible = False
        Me.ReportLayoutFilterButton.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.ColumnIndex = 3
        '
        'Add items to ReportQuickFilters
        '
        Me.ReportQuickFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutReportType, Me.ReportLayoutFromDate, Me.ReportLayoutToDate, Me.ReportLayoutFilterButton})
        Me.ReportQuickFilters.OptionsTableLayoutItem.RowIndex = 0
        '
        'ReportAdvancedSummary
        '
        Me.ReportFilterLayout.Controls.Add(Me.ReportAdvancedSummary)
        Me.ReportAdvancedSummary.Name = "ReportAdvancedSummary"
        Me.ReportAdvancedSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.ReportAdvancedSummary.Appearance.Options.UseTextOptions = True
        Me.ReportAdvancedSummary.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.[Near]
        Me.ReportAdvancedSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportAdvancedSummary.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.ReportAdvancedSummary.Text = "حدد الفلاتر ثم اضغط بحث"
        Me.ReportAdvancedSummary.TabIndex = 4
        '
        'ReportLayoutSummary
        '
        Me.ReportLayoutSummary.Name = "ReportLayoutSummary"
        Me.ReportLayoutSummary.Control = Me.ReportAdvancedSummary
        Me.ReportLayoutSummary.TextVisible = False
        Me.ReportLayoutSummary.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 0, 0)
        Me.ReportLayoutSummary.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutSummary.MinSize = New System.Drawing.Size(80, 22)
        Me.ReportLayoutSummary.MaxSize = New System.Drawing.Size(0, 22)
        Me.ReportLayoutSummary.OptionsTableLayoutItem.RowIndex = 1
        '
        'ReportFilterRoot
        '
        Me.ReportFilterRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportQuickFilters, Me.ReportLayoutSummary})
        '
        'ReportPrimaryFilters
        '
        Me.ReportPrimaryFilters.Name = "ReportPrimaryFilters"
        Me.ReportPrimaryFilters.Text = "بطاقة الأصل"
        Me.ReportPrimaryFilters.TextVisible = True
        Me.ReportPrimaryFilters.GroupBordersVisible = True
        Me.ReportPrimaryFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportPrimaryFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}})
        Me.ReportPrimaryFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}})
        '
        'FixedAssetName
        '
        Me.ReportDrawerLayout.Controls.Add(Me.FixedAssetName)
        Me.FixedAssetName.Dock = System.Windows.Forms.DockStyle.None
        Me.FixedAssetName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.FixedAssetName.TabIndex = 0
        Me.FixedAssetName.TabStop = True
        '
        'ReportLayoutFixedAssetName
        '
        Me.ReportLayoutFixedAssetName.Name = "ReportLayoutFixedAssetName"
        Me.ReportLayoutFixedAssetName.Control = Me.FixedAssetName
        Me.ReportLayoutFixedAssetName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFixedAssetName.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutFixedAssetName.MinSize = New System.Drawing.Size(80, 34)
        Me.ReportLayoutFixedAssetName.MaxSize = New System.Drawing.Size(0, 34)
        Me.ReportLayoutFixedAssetName.Text = "الأصل :"
        Me.ReportLayoutFixedAssetName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutFixedAssetName.TextToControlDistance = 6
        Me.ReportLayoutFixedAssetName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutFixedAssetName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutFixedAssetName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFixedAssetName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutFixedAssetName.TextSize = New System.Drawing.Size(88, 18)
        Me.FixedAssetName.Properties.Appearance.Options.UseTextOptions = True
        Me.FixedAssetName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FixedAssetName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFixedAssetName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutFixedAssetName.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutFixedAssetName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.FixedAssetName.Visible = True
        '
        'Add items to ReportPrimaryFilters
        '
        Me.ReportPrimaryFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutFixedAssetName})
        '
        'ReportDrawerSpace
        '
        Me.ReportDrawerSpace.Name = "ReportDrawerSpace"
        Me.ReportDrawerSpace.AllowHotTrack = False
        Me.ReportDrawerSpace.Size = New System.Drawing.Size(360, 10)
        '
        'ReportDrawerRoot
        '
        Me.ReportDrawerRoot.Name = "ReportDrawerRoot"
        Me.ReportDrawerRoot.Text = ""
        Me.ReportDrawerRoot.TextVisible = False
        Me.ReportDrawerRoot.GroupBordersVisible = False
        Me.ReportDrawerRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        Me.ReportDrawerRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportPrimaryFilters, Me.ReportDrawerSpace})
        '
        'ReportDrawerLayout
        '
        Me.ReportDrawerLayout.Name = "ReportDrawerLayout"
        Me.ReportDrawerLayout.Root = Me.ReportDrawerRoot
        Me.ReportDrawerLayout.OptionsFocus.EnableAutoTabOrder = False
        Me.ReportDrawerLayout.AllowCustomization = False
        Me.ReportDrawerLayout.AutoScroll = False
        Me.ReportDrawerLayout.AutoSize = True
        Me.ReportDrawerLayout.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ReportDrawerLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDrawerLayout.Size = New System.Drawing.Size(360, 337)
        '
        'ReportDrawerViewport
        '
        Me.ReportDrawerViewport.Name = "ReportDrawerViewport"
        Me.ReportDrawerViewport.AutoScroll = True
        Me.ReportDrawerViewport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ReportDrawerViewport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportDrawerViewport.Size = New System.Drawing.Size(368, 337)
        Me.ReportDrawerViewport.Controls.Add(Me.ReportDrawerLayout)
        '
        'ReportDrawerTitle
        '
        Me.ReportDrawerTitle.Name = "ReportDrawerTitle"
        Me.ReportDrawerTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ReportDrawerTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.ReportDrawerTitle.Appearance.Options.UseFont = True
        Me.ReportDrawerTitle.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.ReportDrawerTitle.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerTitle.Padding = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerTitle.Text = "فلاتر التقرير"
        Me.ReportDrawerTitle.Appearance.Options.UseTextOptions = True
        Me.ReportDrawerTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.[Near]
        Me.ReportDrawerTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'BtnPinReportFilters
        '
        Me.BtnPinReportFilters.Name = "BtnPinReportFilters"
        Me.BtnPinReportFilters.Text = ""
        Me.BtnPinReportFilters.AccessibleName = "تثبيت لوحة الفلاتر"
        Me.BtnPinReportFilters.ToolTip = "إبقاء لوحة الفلاتر مفتوحة عند النقر خارجها"
        Me.BtnPinReportFilters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnPinReportFilters.Margin = New System.Windows.Forms.Padding(6, 2, 0, 2)
        Me.BtnPinReportFilters.Size = New System.Drawing.Size(28, 28)
        Me.BtnPinReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPinReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportPinImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPinReportFilters.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnPinReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPinReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.None
        Me.BtnPinReportFilters.ImageOptions.ImageToTextIndent = 0
        '
        'ReportDrawerHeaderLayout
        '
        Me.ReportDrawerHeaderLayout.Name = "ReportDrawerHeaderLayout"
        Me.ReportDrawerHeaderLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportDrawerHeaderLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerHeaderLayout.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.ReportDrawerHeaderLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerHeaderLayout.ColumnCount = 3
        Me.ReportDrawerHeaderLayout.RowCount = 1
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportDrawerHeaderLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportDrawerHeaderLayout.Controls.Add(Me.ReportDrawerTitle, 0, 0)
        Me.ReportDrawerHeaderLayout.Controls.Add(Me.BtnPinReportFilters, 1, 0)
        Me.ReportDrawerHeader.Name = "ReportDrawerHeader"
        Me.ReportDrawerHeader.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReportDrawerHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDrawerHeader.Size = New System.Drawing.Size(368, 32)
        Me.ReportDrawerHeader.Controls.Add(Me.ReportDrawerHeaderLayout)
        '
        'ReportFilterDrawer
        '
        Me.ReportFilterDrawer.Name = "ReportFilterDrawer"
        Me.ReportFilterDrawer.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportFilterDrawer.Dock = System.Windows.Forms.DockStyle.Left
        Me.ReportFilterDrawer.Size = New System.Drawing.Size(384, 384)
        Me.ReportFilterDrawer.Padding = New System.Windows.Forms.Padding(8, 8, 8, 8)
        Me.ReportFilterDrawer.Visible = False
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerViewport)
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerHeader)
        '
        'ReportResultsHost
        '
        Me.ReportResultsHost.Name = "ReportResultsHost"
        Me.ReportResultsHost.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportResultsHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReportResultsHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportResultsHost.Size = New System.Drawing.Size(840, 400)
        Me.ReportResultsHost.Padding = New System.Windows.Forms.Padding(16, 16, 16, 16)
        Me.ReportResultsHost.Controls.Add(Me.GridControl1)
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Visible = True
        '
        'Add items to ReportResultsHost
        '
        Me.ReportResultsHost.Controls.Add(Me.ReportFilterDrawer)
        '
        'PanelControl1
        '
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Height = 45
        '
        'BtnShow
        '
        Me.BtnShow.Visible = True
        Me.BtnShow.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnShow.Size = New System.Drawing.Size(90, 41)
        Me.BtnShow.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnShow.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnShow.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnShow.Text = "بحث"
        Me.BtnShow.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnShow.ImageOptions.ImageToTextIndent = 6
        Me.BtnShow.ToolTip = "بحث"
        '
        'BtnPrint
        '
        Me.BtnPrint.Visible = True
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.Size = New System.Drawing.Size(96, 41)
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPrint.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnPrint.Text = "طباعة"
        Me.BtnPrint.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnPrint.ImageOptions.ImageToTextIndent = 6
        Me.BtnPrint.ToolTip = "طباعة (F9)"
        '
        'BtnRefresh
        '
        Me.BtnRefresh.Visible = True
        Me.BtnRefresh.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnRefresh.Size = New System.Drawing.Size(96, 41)
        Me.BtnRefresh.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRefresh.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnRefresh.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnRefresh.Text = "تحديث"
        Me.BtnRefresh.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnRefresh.ImageOptions.ImageToTextIndent = 6
        Me.BtnRefresh.ToolTip = "تحديث"
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnShow, 2)
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnPrint, 1)
        Me.PanelControl1.Controls.SetChildIndex(Me.BtnRefresh, 0)
        '
        'SidePanelTop
        '
        Me.SidePanelTop.Visible = False
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.None
        Me.SidePanelTop.Size = New System.Drawing.Size(1, 1)
        Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView1.GroupPanelText = "اسحب عنوان عمود هنا لتجميع النتائج"
        '
        'GridView1 header alignment
        '
        Me.GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Controls.Add(Me.ReportFilterLayout)
        Me.Controls.Add(Me.ReportResultsHost)
        Me.Controls.SetChildIndex(Me.ReportFilterLayout, 1)
        Me.Controls.SetChildIndex(Me.ReportResultsHost, 0)
        Me.PanelControl1.SendToBack()
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(640, 400)
        Me.ClientSize = New System.Drawing.Size(840, 540)
        CType(Me.ReportLayoutFixedAssetName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutToDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFromDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutReportType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerSpace, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportPrimaryFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerLayout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterDrawer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportResultsHost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFilterButton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportQuickFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterLayout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReportDrawerViewport.ResumeLayout(False)
        Me.ReportDrawerHeader.ResumeLayout(False)
        Me.ReportFilterDrawer.ResumeLayout(False)
        Me.ReportResultsHost.ResumeLayout(False)
        Me.ReportDrawerLayout.ResumeLayout(False)
        Me.ReportDrawerLayout.PerformLayout()
        Me.ReportFilterLayout.ResumeLayout(False)
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents SidePanelTop As DevExpress.XtraEditors.SidePanel
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblReportType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReportType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblFromDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FromDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents lblToDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ToDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents lblFixedAssetID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FixedAssetID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents FixedAssetName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnShow As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents AssetReportFiltersLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ReportFilterLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportFilterRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportQuickFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportLayoutFilterButton As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportAdvancedSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReportLayoutSummary As DevExpress.XtraLayout.LayoutControlItem

    Friend WithEvents BtnReportFilters As DevExpress.XtraEditors.SimpleButton

    Friend WithEvents ReportResultsHost As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportFilterDrawer As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportDrawerHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportDrawerHeaderLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ReportDrawerTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnPinReportFilters As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ReportDrawerViewport As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents ReportDrawerLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportDrawerRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportPrimaryFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportDrawerSpace As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents ReportLayoutReportType As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutFromDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutToDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutFixedAssetName As DevExpress.XtraLayout.LayoutControlItem
End Class
