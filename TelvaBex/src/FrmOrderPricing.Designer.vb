<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmOrderPricing
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmOrderPricing))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.ScopeGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ScopeTable = New System.Windows.Forms.TableLayoutPanel()
        Me.CustomerCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CustomerValue = New DevExpress.XtraEditors.LabelControl()
        Me.WorkOrderCaption = New DevExpress.XtraEditors.LabelControl()
        Me.WorkOrderValue = New DevExpress.XtraEditors.LabelControl()
        Me.PricingGrid = New DevExpress.XtraGrid.GridControl()
        Me.PricingView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDeliveredQty = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colProducedQty = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colPrice = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTotal = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PriceEdit = New DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClose = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.ScopeGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ScopeGroup.SuspendLayout()
        Me.ScopeTable.SuspendLayout()
        CType(Me.PricingGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PricingView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PriceEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "تسعير أمر البيع"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "حدّد سعر الأصناف غير المسعَّرة في هذا الأمر قبل إنشاء الفاتورة؛ السعر بوحدة سطر " & _
            "الأمر."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'ScopeGroup
        '
        Me.ScopeGroup.Name = "ScopeGroup"
        Me.ScopeGroup.Text = "بيانات الأمر"
        Me.ScopeGroup.Padding = New System.Windows.Forms.Padding(2)
        Me.ScopeGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.ScopeGroup.AppearanceCaption.Options.UseFont = True
        Me.ScopeGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.ScopeGroup.Height = 64
        '
        'ScopeTable
        '
        Me.ScopeTable.Name = "ScopeTable"
        Me.ScopeTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScopeTable.Padding = New System.Windows.Forms.Padding(4, 2, 4, 0)
        Me.ScopeTable.ColumnCount = 4
        Me.ScopeTable.RowCount = 1
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ScopeTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        ConfigureCaption(Me.CustomerCaption, "CustomerCaption", "العميل :")
        ConfigureValue(Me.CustomerValue, "CustomerValue", "—")
        ConfigureCaption(Me.WorkOrderCaption, "WorkOrderCaption", "أمر العمل :")
        ConfigureValue(Me.WorkOrderValue, "WorkOrderValue", "—")
        Me.ScopeTable.Controls.Add(Me.CustomerCaption, 0, 0)
        Me.ScopeTable.Controls.Add(Me.CustomerValue, 1, 0)
        Me.ScopeTable.Controls.Add(Me.WorkOrderCaption, 2, 0)
        Me.ScopeTable.Controls.Add(Me.WorkOrderValue, 3, 0)
        Me.ScopeGroup.Controls.Add(Me.ScopeTable)
        '
        'PricingGrid
        '
        Me.PricingGrid.Name = "PricingGrid"
        Me.PricingGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PricingGrid.Margin = New System.Windows.Forms.Padding(0, 4, 0, 0)
        Me.PricingGrid.MainView = Me.PricingView
        Me.PricingGrid.ViewCollection.Add(Me.PricingView)
        Me.PricingGrid.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.PriceEdit})
        '
        'PricingView
        '
        Me.PricingView.Name = "PricingView"
        Me.PricingView.GridControl = Me.PricingGrid
        Me.PricingView.OptionsBehavior.Editable = True
        Me.PricingView.OptionsView.ShowGroupPanel = False
        Me.PricingView.OptionsView.ShowIndicator = False
        Me.PricingView.OptionsView.ColumnAutoWidth = True
        Me.PricingView.OptionsView.ShowFooter = True
        Me.PricingView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.PricingView.OptionsCustomization.AllowGroup = False
        Me.PricingView.OptionsFind.AlwaysVisible = True
        Me.PricingView.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.PricingView.OptionsFind.FindNullPrompt = "ابحث بالصنف..."
        Me.PricingView.OptionsFind.ShowFindButton = False
        Me.PricingView.OptionsFind.FindFilterColumns = "ItemName"
        Me.PricingView.RowHeight = 26
        ConfigureColumn(Me.colItemName, "colItemName", "ItemName", "الصنف", 0, 260, 160, False)
        ConfigureColumn(Me.colUnitName, "colUnitName", "UnitName", "الوحدة", 1, 100, 80, False)
        ConfigureColumn(Me.colDeliveredQty, "colDeliveredQty", "DeliveredQty", "المسلَّم غير المفوتر", 2, 140, 110, False)
        ConfigureColumn(Me.colProducedQty, "colProducedQty", "ProducedQty", "المنتجة", 3, 105, 90, False)
        ConfigureColumn(Me.colPrice, "colPrice", "Price", "السعر", 4, 120, 100, True)
        ConfigureColumn(Me.colTotal, "colTotal", "Total", "الإجمالي", 5, 120, 100, False)
        Me.colDeliveredQty.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colDeliveredQty.DisplayFormat.FormatString = "n3"
        Me.colProducedQty.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colProducedQty.DisplayFormat.FormatString = "n3"
        Me.colPrice.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colPrice.DisplayFormat.FormatString = "n2"
        Me.colTotal.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colTotal.DisplayFormat.FormatString = "n2"
        Me.colDeliveredQty.Summary.Add(DevExpress.Data.SummaryItemType.Sum, "DeliveredQty", "{0:n3}")
        Me.colProducedQty.Summary.Add(DevExpress.Data.SummaryItemType.Sum, "ProducedQty", "{0:n3}")
        Me.colTotal.Summary.Add(DevExpress.Data.SummaryItemType.Sum, "Total", "{0:n2}")
        '
        'PriceEdit
        '
        Me.PriceEdit.Name = "PriceEdit"
        Me.PriceEdit.IsFloatValue = True
        Me.PriceEdit.MinValue = 0D
        Me.PriceEdit.MaxValue = New Decimal(New Integer() {999999999, 0, 0, 0})
        Me.PriceEdit.Increment = 1D
        Me.PriceEdit.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.PriceEdit.DisplayFormat.FormatString = "n2"
        Me.PriceEdit.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.PriceEdit.EditFormat.FormatString = "n2"
        Me.PriceEdit.Buttons.Clear()
        Me.PriceEdit.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Up))
        Me.PriceEdit.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Down))
        Me.colPrice.ColumnEditName = "PriceEdit"
        Me.PricingView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colItemName, Me.colUnitName, Me.colDeliveredQty, Me.colProducedQty, Me.colPrice, Me.colTotal})
        '
        'Appearance defaults: centred text everywhere.
        '
        Me.PricingView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.PricingView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PricingView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PricingView.Appearance.Row.Options.UseTextOptions = True
        Me.PricingView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PricingView.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PricingView.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.PricingView.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PricingView.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'Body children.
        '
        Me.Body.Controls.Add(Me.PricingGrid)
        Me.Body.Controls.Add(Me.ScopeGroup)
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
        ConfigureCommand(Me.BtnSave, "BtnSave", "حفظ الأسعار ومتابعة", "حفظ الأسعار على سطور الأمر وإعادة تقييم استلامات الإنتاج وقيودها في معاملة واح" & _
                         "دة", "PriceSvg", resources, 180)
        ConfigureCommand(Me.BtnClose, "BtnClose", "إغلاق", "إغلاق النافذة دون تغيير شيء", "CloseSvg", resources, 180)
        Me.Commands.Controls.Add(Me.BtnSave)
        Me.Commands.Controls.Add(Me.BtnClose)
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "جاري التحميل..."
        '
        'FrmOrderPricing
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 540)
        Me.MinimumSize = New System.Drawing.Size(860, 460)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmOrderPricing"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "الفواتير"
        Me.Text = "تسعير أمر البيع"
        CType(Me.PriceEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PricingView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PricingGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ScopeTable.ResumeLayout(False)
        CType(Me.ScopeGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ScopeGroup.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents ScopeGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ScopeTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CustomerCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CustomerValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WorkOrderCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WorkOrderValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PricingGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents PricingView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUnitName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDeliveredQty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colProducedQty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPrice As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTotal As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PriceEdit As DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
