<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmOrderProduce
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmOrderProduce))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.ScopeGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ScopeTable = New System.Windows.Forms.TableLayoutPanel()
        Me.CustomerCaption = New DevExpress.XtraEditors.LabelControl()
        Me.CustomerValue = New DevExpress.XtraEditors.LabelControl()
        Me.WorkOrderCaption = New DevExpress.XtraEditors.LabelControl()
        Me.WorkOrderValue = New DevExpress.XtraEditors.LabelControl()
        Me.StoreCaption = New DevExpress.XtraEditors.LabelControl()
        Me.StoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.EstelamTypeCaption = New DevExpress.XtraEditors.LabelControl()
        Me.EstelamTypeEditor = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BookCaption = New DevExpress.XtraEditors.LabelControl()
        Me.BookName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ProduceGrid = New DevExpress.XtraGrid.GridControl()
        Me.ProduceView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colOrderedQty = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colProducedQty = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colRemainingQty = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colThisQty = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ThisQtyEdit = New DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnCreate = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClose = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.ScopeGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ScopeGroup.SuspendLayout()
        Me.ScopeTable.SuspendLayout()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EstelamTypeEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BookName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProduceGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProduceView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ThisQtyEdit, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.HeaderLabel.Text = "تسجيل إنتاج"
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
        Me.DescriptionLabel.Text = "سجّل ما تم إنتاجه من أصناف هذا الأمر؛ يُنشأ إذن استلام إنتاج معلّقًا بكميات لا ت" &
    "تجاوز المتبقي للتصنيع."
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
        Me.ScopeGroup.Height = 128
        '
        'ScopeTable
        '
        Me.ScopeTable.Name = "ScopeTable"
        Me.ScopeTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScopeTable.Padding = New System.Windows.Forms.Padding(4, 2, 4, 0)
        Me.ScopeTable.ColumnCount = 4
        Me.ScopeTable.RowCount = 3
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ScopeTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.ScopeTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.ScopeTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        ConfigureCaption(Me.CustomerCaption, "CustomerCaption", "العميل :")
        ConfigureValue(Me.CustomerValue, "CustomerValue", "—")
        ConfigureCaption(Me.WorkOrderCaption, "WorkOrderCaption", "أمر العمل :")
        ConfigureValue(Me.WorkOrderValue, "WorkOrderValue", "—")
        ConfigureCaption(Me.StoreCaption, "StoreCaption", "المخزن :")
        Me.StoreName.Name = "StoreName"
        Me.StoreName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.StoreName.Properties.Buttons.Clear()
        Me.StoreName.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.StoreName.ToolTip = "مخزن الإنتاج التام الذي يستقبل الإنتاج؛ الافتراضي مخزن دفتر استلام الإنتاج"
        ConfigureScopeEditor(Me.StoreName)
        ConfigureCaption(Me.EstelamTypeCaption, "EstelamTypeCaption", "نوع الاستلام :")
        Me.EstelamTypeEditor.Name = "EstelamTypeEditor"
        Me.EstelamTypeEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.EstelamTypeEditor.Properties.Buttons.Clear()
        Me.EstelamTypeEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.EstelamTypeEditor.Properties.Items.AddRange(New Object() {"انتاج تام", "تحت التشغيل"})
        Me.EstelamTypeEditor.ToolTip = "انتاج تام = أصناف جاهزة للتسليم؛ تحت التشغيل = أصناف ما زالت في مرحلة تصنيع"
        ConfigureScopeEditor(Me.EstelamTypeEditor)
        ConfigureCaption(Me.BookCaption, "BookCaption", "دفتر الإنشاء :")
        Me.BookName.Name = "BookName"
        Me.BookName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.BookName.Properties.Buttons.Clear()
        Me.BookName.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.BookName.ToolTip = "دفتر إذن استلام الإنتاج داخل دورة الأوامر؛ لا يُختار إلا عند تعدد الدفاتر وبلا د" &
    "فتر محدد في «إعدادات النظام»"
        ConfigureScopeEditor(Me.BookName)
        Me.ScopeTable.Controls.Add(Me.CustomerCaption, 0, 0)
        Me.ScopeTable.Controls.Add(Me.CustomerValue, 1, 0)
        Me.ScopeTable.Controls.Add(Me.WorkOrderCaption, 2, 0)
        Me.ScopeTable.Controls.Add(Me.WorkOrderValue, 3, 0)
        Me.ScopeTable.Controls.Add(Me.StoreCaption, 0, 1)
        Me.ScopeTable.Controls.Add(Me.StoreName, 1, 1)
        Me.ScopeTable.Controls.Add(Me.EstelamTypeCaption, 2, 1)
        Me.ScopeTable.Controls.Add(Me.EstelamTypeEditor, 3, 1)
        Me.ScopeTable.Controls.Add(Me.BookCaption, 0, 2)
        Me.ScopeTable.Controls.Add(Me.BookName, 1, 2)
        Me.ScopeGroup.Controls.Add(Me.ScopeTable)
        '
        'ProduceGrid
        '
        Me.ProduceGrid.Name = "ProduceGrid"
        Me.ProduceGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ProduceGrid.Margin = New System.Windows.Forms.Padding(0, 4, 0, 0)
        Me.ProduceGrid.MainView = Me.ProduceView
        Me.ProduceGrid.ViewCollection.Add(Me.ProduceView)
        Me.ProduceGrid.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.ThisQtyEdit})
        '
        'ProduceView
        '
        Me.ProduceView.Name = "ProduceView"
        Me.ProduceView.GridControl = Me.ProduceGrid
        Me.ProduceView.OptionsBehavior.Editable = True
        Me.ProduceView.OptionsView.ShowGroupPanel = False
        Me.ProduceView.OptionsView.ShowIndicator = False
        Me.ProduceView.OptionsView.ColumnAutoWidth = True
        Me.ProduceView.OptionsView.ShowFooter = True
        Me.ProduceView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.ProduceView.OptionsCustomization.AllowGroup = False
        Me.ProduceView.OptionsFind.AlwaysVisible = True
        Me.ProduceView.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.ProduceView.OptionsFind.FindNullPrompt = "ابحث بالصنف..."
        Me.ProduceView.OptionsFind.ShowFindButton = False
        Me.ProduceView.OptionsFind.FindFilterColumns = "ItemName"
        Me.ProduceView.RowHeight = 26
        ConfigureColumn(Me.colItemName, "colItemName", "ItemName", "الصنف", 0, 260, 160, False)
        ConfigureColumn(Me.colUnitName, "colUnitName", "UnitName", "الوحدة", 1, 100, 80, False)
        ConfigureColumn(Me.colOrderedQty, "colOrderedQty", "OrderedQty", "المطلوبة", 2, 105, 90, False)
        ConfigureColumn(Me.colProducedQty, "colProducedQty", "ProducedQty", "المنتجة", 3, 105, 90, False)
        ConfigureColumn(Me.colRemainingQty, "colRemainingQty", "RemainingQty", "المتبقية", 4, 105, 90, False)
        ConfigureColumn(Me.colThisQty, "colThisQty", "ThisQty", "هذا الاستلام", 5, 120, 100, True)
        Me.colOrderedQty.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colOrderedQty.DisplayFormat.FormatString = "n3"
        Me.colProducedQty.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colProducedQty.DisplayFormat.FormatString = "n3"
        Me.colRemainingQty.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colRemainingQty.DisplayFormat.FormatString = "n3"
        Me.colOrderedQty.Summary.Add(DevExpress.Data.SummaryItemType.Sum, "OrderedQty", "{0:n3}")
        Me.colProducedQty.Summary.Add(DevExpress.Data.SummaryItemType.Sum, "ProducedQty", "{0:n3}")
        Me.colRemainingQty.Summary.Add(DevExpress.Data.SummaryItemType.Sum, "RemainingQty", "{0:n3}")
        Me.colThisQty.Summary.Add(DevExpress.Data.SummaryItemType.Sum, "ThisQty", "{0:n3}")
        Me.ThisQtyEdit.Name = "ThisQtyEdit"
        Me.ThisQtyEdit.IsFloatValue = True
        Me.ThisQtyEdit.MinValue = Decimal.Zero
        Me.ThisQtyEdit.MaxValue = New Decimal(999999999L)
        Me.ThisQtyEdit.Increment = Decimal.One
        Me.ThisQtyEdit.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.ThisQtyEdit.DisplayFormat.FormatString = "n3"
        Me.ThisQtyEdit.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.ThisQtyEdit.EditFormat.FormatString = "n3"
        Me.ThisQtyEdit.Buttons.Clear()
        Me.ThisQtyEdit.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.SpinUp))
        Me.ThisQtyEdit.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.SpinDown))
        '
        'colThisQty
        '
        Me.colThisQty.ColumnEditName = "ThisQtyEdit"
        '
        'ProduceView.Columns
        '
        Me.ProduceView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colItemName, Me.colUnitName, Me.colOrderedQty, Me.colProducedQty, Me.colRemainingQty, Me.colThisQty})
        Me.ProduceView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.ProduceView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ProduceView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ProduceView.Appearance.Row.Options.UseTextOptions = True
        Me.ProduceView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ProduceView.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ProduceView.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.ProduceView.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ProduceView.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'Body.Controls
        '
        Me.Body.Controls.Add(Me.ProduceGrid)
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
        ConfigureCommand(Me.BtnCreate, "BtnCreate", "إنشاء استلام الإنتاج", "إنشاء إذن استلام إنتاج معلّق بالكميات المسجلة؛ يعتمده أمين المخزن فيدخل الإنتاج الم" & _
                "خزن", "ProduceSvg", resources, 160)
        ConfigureCommand(Me.BtnClose, "BtnClose", "إغلاق", "إغلاق النافذة دون إنشاء شيء", "CloseSvg", resources, 160)
        Me.Commands.Controls.Add(Me.BtnCreate)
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
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "جاري التحميل..."
        '
        'FrmOrderProduce
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 560)
        Me.MinimumSize = New System.Drawing.Size(860, 480)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmOrderProduce"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "الفواتير"
        Me.Text = "تسجيل إنتاج"
        CType(Me.ThisQtyEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProduceView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProduceGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BookName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EstelamTypeEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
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
    Friend WithEvents StoreCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StoreName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents EstelamTypeCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EstelamTypeEditor As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BookCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BookName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ProduceGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents ProduceView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUnitName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colOrderedQty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colProducedQty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colRemainingQty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colThisQty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ThisQtyEdit As DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnCreate As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
