Imports DevExpress.Utils
Imports DevExpress.XtraEditors

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmCloudAdministration
    Inherits XtraForm

    Private Sub InitializeComponent()
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(FrmCloudAdministration))
        Me.rootLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.editorLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.commandsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.footerLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.heading = New DevExpress.XtraEditors.LabelControl()
        Me.statusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.customerLabel = New DevExpress.XtraEditors.LabelControl()
        Me.phoneLabel = New DevExpress.XtraEditors.LabelControl()
        Me.companyLabel = New DevExpress.XtraEditors.LabelControl()
        Me.daysLabel = New DevExpress.XtraEditors.LabelControl()
        Me.customerEditor = New DevExpress.XtraEditors.TextEdit()
        Me.phoneEditor = New DevExpress.XtraEditors.TextEdit()
        Me.companyEditor = New DevExpress.XtraEditors.TextEdit()
        Me.daysEditor = New DevExpress.XtraEditors.SpinEdit()
        Me.companiesGrid = New DevExpress.XtraGrid.GridControl()
        Me.companiesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.saveButton = New DevExpress.XtraEditors.SimpleButton()
        Me.resetButton = New DevExpress.XtraEditors.SimpleButton()
        Me.newButton = New DevExpress.XtraEditors.SimpleButton()
        Me.deleteDatabaseButton = New DevExpress.XtraEditors.SimpleButton()
        Me.deleteCompanyButton = New DevExpress.XtraEditors.SimpleButton()
        Me.deleteCustomerButton = New DevExpress.XtraEditors.SimpleButton()
        Me.continueButton = New DevExpress.XtraEditors.SimpleButton()
        Me.unlinkButton = New DevExpress.XtraEditors.SimpleButton()
        Me.SuspendLayout()
        '
        'rootLayout
        '
        Me.rootLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rootLayout.Padding = New System.Windows.Forms.Padding(18)
        Me.rootLayout.ColumnCount = 1
        Me.rootLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.rootLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.rootLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 154.0!))
        Me.rootLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.rootLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 104.0!))
        Me.rootLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 104.0!))
        Me.rootLayout.RowCount = 5
        Me.rootLayout.Controls.Add(Me.heading, 0, 0)
        Me.heading.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rootLayout.Controls.Add(Me.editorLayout, 0, 1)
        Me.editorLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rootLayout.Controls.Add(Me.companiesGrid, 0, 2)
        Me.companiesGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rootLayout.Controls.Add(Me.commandsLayout, 0, 3)
        Me.commandsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rootLayout.Controls.Add(Me.footerLayout, 0, 4)
        Me.footerLayout.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'heading
        '
        Me.heading.Text = "إدارة العميل والشركات — سيلا ERP"
        Me.heading.Appearance.Font = New System.Drawing.Font("Segoe UI", 15.0!)
        Me.heading.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.heading.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.heading.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'editorLayout
        '
        Me.editorLayout.ColumnCount = 4
        Me.editorLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.editorLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.editorLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 112.0!))
        Me.editorLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.editorLayout.RowCount = 2
        Me.editorLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.editorLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        '
        'customerLabel
        '
        Me.customerLabel.Text = "اسم العميل"
        Me.customerLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.customerLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.customerLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.customerLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.customerLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.editorLayout.Controls.Add(Me.customerLabel, 0, 0)
        Me.editorLayout.Controls.Add(Me.customerEditor, 1, 0)
        Me.customerEditor.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.customerEditor.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.customerEditor.Margin = New System.Windows.Forms.Padding(4, 10, 4, 10)
        '
        'phoneLabel
        '
        Me.phoneLabel.Text = "رقم الهاتف"
        Me.phoneLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.phoneLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.phoneLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.phoneLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.phoneLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.editorLayout.Controls.Add(Me.phoneLabel, 2, 0)
        Me.editorLayout.Controls.Add(Me.phoneEditor, 3, 0)
        Me.phoneEditor.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.phoneEditor.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.phoneEditor.Margin = New System.Windows.Forms.Padding(4, 10, 4, 10)
        '
        'companyLabel
        '
        Me.companyLabel.Text = "اسم النشاط"
        Me.companyLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.companyLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.companyLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.companyLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.companyLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.editorLayout.Controls.Add(Me.companyLabel, 0, 1)
        Me.editorLayout.Controls.Add(Me.companyEditor, 1, 1)
        Me.companyEditor.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.companyEditor.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.companyEditor.Margin = New System.Windows.Forms.Padding(4, 10, 4, 10)
        '
        'daysLabel
        '
        Me.daysLabel.Text = "مدة التجربة بالأيام"
        Me.daysLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.daysLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.daysLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.daysLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.daysLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.editorLayout.Controls.Add(Me.daysLabel, 2, 1)
        Me.editorLayout.Controls.Add(Me.daysEditor, 3, 1)
        Me.daysEditor.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.daysEditor.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.daysEditor.Margin = New System.Windows.Forms.Padding(4, 10, 4, 10)
        Me.customerEditor.Properties.MaxLength = 200
        Me.companyEditor.Properties.MaxLength = 200
        Me.phoneEditor.Properties.MaxLength = 80
        Me.phoneEditor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.daysEditor.Properties.MinValue = 1D
        Me.daysEditor.Properties.MaxValue = 365D
        Me.daysEditor.Properties.IsFloatValue = False
        Me.daysEditor.Value = 15D
        '
        'companiesGrid
        '
        Me.companiesGrid.MainView = Me.companiesView
        Me.companiesGrid.ViewCollection.Add(Me.companiesView)
        Me.companiesView.GridControl = Me.companiesGrid
        Dim colName As New DevExpress.XtraGrid.Columns.GridColumn() With {.FieldName = "CompanyName", .Caption = "الشركة / النشاط", .Visible = True, .Width = 280}
        Me.companiesView.Columns.Add(colName)
        Dim colStatus As New DevExpress.XtraGrid.Columns.GridColumn() With {.FieldName = "Lifecycle", .Caption = "الحالة", .Visible = True, .Width = 100}
        Me.companiesView.Columns.Add(colStatus)
        Dim colExpiry As New DevExpress.XtraGrid.Columns.GridColumn() With {.FieldName = "TrialExpiresUtc", .Caption = "انتهاء التجربة", .Visible = True, .Width = 160}
        Me.companiesView.Columns.Add(colExpiry)
        SilaGridAlignment.CenterAllColumns(Me.companiesView)
        Me.companiesView.OptionsBehavior.Editable = False
        Me.companiesView.OptionsDetail.EnableMasterViewMode = False
        Me.companiesView.OptionsView.ShowGroupPanel = False
        Me.companiesView.OptionsView.ShowIndicator = False
        Me.companiesView.OptionsView.ColumnAutoWidth = True
        Me.companiesView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.companiesView.RowHeight = 36
        Me.companiesView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.companiesView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.companiesView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.companiesView.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.companiesView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.companiesView.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.companiesView.Appearance.Row.Options.UseTextOptions = True
        Me.companiesView.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.companiesView.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.companiesView.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.companiesView.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.companiesView.Appearance.FooterPanel.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.companiesView.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.companiesView.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.companiesView.Appearance.GroupRow.Options.UseTextOptions = True
        Me.companiesView.Appearance.GroupRow.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.companiesView.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.companiesView.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.companiesView.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.companiesView.Appearance.GroupFooter.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        '
        'commandsLayout
        '
        Me.commandsLayout.ColumnCount = 3
        Me.commandsLayout.RowCount = 2
        Me.commandsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.commandsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.commandsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.commandsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.commandsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.commandsLayout.Controls.Add(Me.saveButton, 0, 0)
        Me.saveButton.Text = "حفظ الأسماء"
        Me.saveButton.Tag = "Rename"
        Me.commandsLayout.Controls.Add(Me.resetButton, 1, 0)
        Me.resetButton.Text = "إعادة تهيئة القاعدة"
        Me.resetButton.Tag = "Reset"
        Me.commandsLayout.Controls.Add(Me.newButton, 2, 0)
        Me.newButton.Text = "قاعدة جديدة"
        Me.newButton.Tag = "Create"
        Me.commandsLayout.Controls.Add(Me.deleteDatabaseButton, 0, 1)
        Me.deleteDatabaseButton.Text = "حذف قاعدة البيانات"
        Me.deleteDatabaseButton.Tag = "DeleteDatabase"
        Me.commandsLayout.Controls.Add(Me.deleteCompanyButton, 1, 1)
        Me.deleteCompanyButton.Text = "حذف الشركة نهائيًا"
        Me.deleteCompanyButton.Tag = "DeleteCompany"
        Me.commandsLayout.Controls.Add(Me.deleteCustomerButton, 2, 1)
        Me.deleteCustomerButton.Text = "حذف العميل نهائيًا"
        Me.deleteCustomerButton.Tag = "DeleteCustomer"
        Me.footerLayout.ColumnCount = 2
        Me.footerLayout.RowCount = 2
        Me.footerLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 65.0!))
        Me.footerLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.footerLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.footerLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.footerLayout.Controls.Add(Me.statusLabel, 0, 0)
        Me.footerLayout.SetColumnSpan(Me.statusLabel, 2)
        Me.footerLayout.Controls.Add(Me.continueButton, 1, 1)
        Me.footerLayout.Controls.Add(Me.unlinkButton, 0, 1)
        Me.unlinkButton.Text = "إلغاء الارتباط من هذا الجهاز"
        Me.unlinkButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.unlinkButton.Margin = New System.Windows.Forms.Padding(4)
        Me.unlinkButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.unlinkButton.ImageOptions.SvgImage = CType(resources.GetObject("unlinkButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.unlinkButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.unlinkButton.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.unlinkButton.ToolTip = "إزالة الربط من الجهاز فقط، حتى عند تعذر الاتصال بالسيرفر."
        Me.unlinkButton.Enabled = False
        Me.continueButton.Text = "تحديث البيانات"
        Me.statusLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.statusLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.statusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.statusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.statusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.saveButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.saveButton.Margin = New System.Windows.Forms.Padding(4)
        Me.saveButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.saveButton.ImageOptions.SvgImage = CType(resources.GetObject("saveButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.saveButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.saveButton.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.resetButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.resetButton.Margin = New System.Windows.Forms.Padding(4)
        Me.resetButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.resetButton.ImageOptions.SvgImage = CType(resources.GetObject("resetButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.resetButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.resetButton.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.newButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.newButton.Margin = New System.Windows.Forms.Padding(4)
        Me.newButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.newButton.ImageOptions.SvgImage = CType(resources.GetObject("newButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.newButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.newButton.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.deleteDatabaseButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.deleteDatabaseButton.Margin = New System.Windows.Forms.Padding(4)
        Me.deleteDatabaseButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.deleteDatabaseButton.ImageOptions.SvgImage = CType(resources.GetObject("deleteDatabaseButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.deleteDatabaseButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.deleteDatabaseButton.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.deleteCompanyButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.deleteCompanyButton.Margin = New System.Windows.Forms.Padding(4)
        Me.deleteCompanyButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.deleteCompanyButton.ImageOptions.SvgImage = CType(resources.GetObject("deleteCompanyButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.deleteCompanyButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.deleteCompanyButton.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.deleteCustomerButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.deleteCustomerButton.Margin = New System.Windows.Forms.Padding(4)
        Me.deleteCustomerButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.deleteCustomerButton.ImageOptions.SvgImage = CType(resources.GetObject("deleteCustomerButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.deleteCustomerButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.deleteCustomerButton.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.continueButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.continueButton.Margin = New System.Windows.Forms.Padding(4)
        Me.continueButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.continueButton.ImageOptions.SvgImage = CType(resources.GetObject("continueButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.continueButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.continueButton.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        '
        'FrmCloudAdministration
        '
        Me.Controls.Add(Me.rootLayout)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(780, 560)
        Me.MinimumSize = New System.Drawing.Size(780, 590)
        Me.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "إدارة سيلا — العميل والشركات"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents rootLayout As TableLayoutPanel
    Friend WithEvents editorLayout As TableLayoutPanel
    Friend WithEvents commandsLayout As TableLayoutPanel
    Friend WithEvents footerLayout As TableLayoutPanel
    Friend WithEvents heading As LabelControl
    Friend WithEvents statusLabel As LabelControl
    Friend WithEvents customerLabel As LabelControl
    Friend WithEvents phoneLabel As LabelControl
    Friend WithEvents companyLabel As LabelControl
    Friend WithEvents daysLabel As LabelControl
    Friend WithEvents customerEditor As TextEdit
    Friend WithEvents phoneEditor As TextEdit
    Friend WithEvents companyEditor As TextEdit
    Friend WithEvents daysEditor As SpinEdit
    Friend WithEvents companiesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents companiesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents saveButton As SimpleButton
    Friend WithEvents resetButton As SimpleButton
    Friend WithEvents newButton As SimpleButton
    Friend WithEvents deleteDatabaseButton As SimpleButton
    Friend WithEvents deleteCompanyButton As SimpleButton
    Friend WithEvents deleteCustomerButton As SimpleButton
    Friend WithEvents continueButton As SimpleButton
    Friend WithEvents unlinkButton As SimpleButton
End Class
