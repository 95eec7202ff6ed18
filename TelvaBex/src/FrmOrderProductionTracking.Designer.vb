Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmOrderProductionTracking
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmOrderProductionTracking))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl
        Me.Body = New System.Windows.Forms.Panel
        Me.ScopeGroup = New DevExpress.XtraEditors.GroupControl
        Me.ScopeTable = New System.Windows.Forms.TableLayoutPanel
        Me.BookCaption = New DevExpress.XtraEditors.LabelControl
        Me.CustomerCaption = New DevExpress.XtraEditors.LabelControl
        Me.ItemCaption = New DevExpress.XtraEditors.LabelControl
        Me.BranchCaption = New DevExpress.XtraEditors.LabelControl
        Me.FromCaption = New DevExpress.XtraEditors.LabelControl
        Me.ToCaption = New DevExpress.XtraEditors.LabelControl
        Me.StateCaption = New DevExpress.XtraEditors.LabelControl
        Me.LinesCaption = New DevExpress.XtraEditors.LabelControl
        Me.BookEditor = New DevExpress.XtraEditors.LookUpEdit
        Me.CustomerEditor = New DevExpress.XtraEditors.ButtonEdit
        Me.ItemEditor = New DevExpress.XtraEditors.ButtonEdit
        Me.BranchEditor = New DevExpress.XtraEditors.LookUpEdit
        Me.FromDate = New DevExpress.XtraEditors.DateEdit
        Me.ToDate = New DevExpress.XtraEditors.DateEdit
        Me.StateEditor = New DevExpress.XtraEditors.ComboBoxEdit
        Me.LinesEditor = New DevExpress.XtraEditors.ComboBoxEdit
        Me.TrackingGrid = New DevExpress.XtraGrid.GridControl
        Me.TrackingView = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.colOrderNo = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colOrderDate = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colExpectedDate = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colCustomerName = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colWorkOrderName = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colUnitName = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colOrdered = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colProduced = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colUnderProcess = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colRemaining = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colInStoreForOrder = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDelivered = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colDeliveredNotBilled = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colBilled = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colOrderPrice = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colBilledValue = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colStateCaption = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colTonsProduced = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colTonsRemaining = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colItemMasaha = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colItemKham1Wazn = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colItemKham2Wazn = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colItemKham3Wazn = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colItemTadlee = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colItemSenf = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colItemAltol = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colItemAlard = New DevExpress.XtraGrid.Columns.GridColumn
        Me.colItemAlertefa = New DevExpress.XtraGrid.Columns.GridColumn
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel
        Me.BtnShow = New DevExpress.XtraEditors.SimpleButton
        Me.BtnOpen = New DevExpress.XtraEditors.SimpleButton
        Me.BtnWorkOrder = New DevExpress.XtraEditors.SimpleButton
        Me.BtnProduce = New DevExpress.XtraEditors.SimpleButton
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton
        Me.BtnExcel = New DevExpress.XtraEditors.SimpleButton
        Me.BtnClose = New DevExpress.XtraEditors.SimpleButton
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl
        CType(Me.ScopeGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ScopeGroup.SuspendLayout()
        Me.ScopeTable.SuspendLayout()
        CType(Me.BookEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CustomerEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StateEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LinesEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TrackingGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TrackingView, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.HeaderLabel.Text = "متابعة أوامر البيع والتشغيل"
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
        Me.DescriptionLabel.Text = "كل صنف في أوامر البيع: المطلوب والمنتج وتحت التشغيل والمتبقي وما في المخزن والم" & _
            "صروف والمفوتر. النقر المزدوج يفتح الأمر."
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
        Me.ScopeGroup.Text = "نطاق المتابعة"
        Me.ScopeGroup.Padding = New System.Windows.Forms.Padding(2)
        Me.ScopeGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.ScopeGroup.AppearanceCaption.Options.UseFont = True
        Me.ScopeGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.ScopeGroup.Height = 92
        '
        'ScopeTable
        '
        Me.ScopeTable.Name = "ScopeTable"
        Me.ScopeTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScopeTable.Padding = New System.Windows.Forms.Padding(4, 2, 4, 0)
        Me.ScopeTable.ColumnCount = 8
        Me.ScopeTable.RowCount = 2
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 13.0!))
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.0!))
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.0!))
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.0!))
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.0!))
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.0!))
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.0!))
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.0!))
        Me.ScopeTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.ScopeTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        '
        'Caption labels
        '
        ConfigureCaption(Me.BookCaption, "BookCaption", "الدفتر :")
        ConfigureCaption(Me.CustomerCaption, "CustomerCaption", "العميل :")
        ConfigureCaption(Me.ItemCaption, "ItemCaption", "الصنف :")
        ConfigureCaption(Me.BranchCaption, "BranchCaption", "الفرع :")
        ConfigureCaption(Me.FromCaption, "FromCaption", "من تاريخ :")
        ConfigureCaption(Me.ToCaption, "ToCaption", "إلى تاريخ :")
        ConfigureCaption(Me.StateCaption, "StateCaption", "حالة الأمر :")
        ConfigureCaption(Me.LinesCaption, "LinesCaption", "السطور :")
        '
        'BookEditor
        '
        Me.BookEditor.Name = "BookEditor"
        Me.BookEditor.Properties.NullText = "كل الدفاتر"
        Me.BookEditor.Properties.DisplayMember = "SheetName"
        Me.BookEditor.Properties.ValueMember = "SheetID"
        Me.BookEditor.Properties.ShowHeader = False
        Me.BookEditor.Properties.ShowFooter = False
        Me.BookEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.BookEditor.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("SheetName", "الدفتر"))
        Me.BookEditor.Properties.Buttons.Clear()
        Me.BookEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.BookEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear))
        Me.BookEditor.ToolTip = "دفاتر أوامر البيع؛ فارغ = كل الدفاتر"
        '
        'CustomerEditor
        '
        Me.CustomerEditor.Name = "CustomerEditor"
        Me.CustomerEditor.Properties.NullValuePrompt = "كل العملاء"
        Me.CustomerEditor.Properties.NullValuePromptShowForEmptyValue = True
        Me.CustomerEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.CustomerEditor.Properties.Buttons.Clear()
        Me.CustomerEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis))
        Me.CustomerEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear))
        Me.CustomerEditor.ToolTip = "اختر العميل من شاشة الحسابات؛ فارغ = كل العملاء"
        '
        'ItemEditor
        '
        Me.ItemEditor.Name = "ItemEditor"
        Me.ItemEditor.Properties.NullValuePrompt = "كل الأصناف"
        Me.ItemEditor.Properties.NullValuePromptShowForEmptyValue = True
        Me.ItemEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ItemEditor.Properties.Buttons.Clear()
        Me.ItemEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis))
        Me.ItemEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear))
        Me.ItemEditor.ToolTip = "اختر الصنف من شاشة بحث الأصناف؛ فارغ = كل الأصناف"
        '
        'BranchEditor
        '
        Me.BranchEditor.Name = "BranchEditor"
        Me.BranchEditor.Properties.NullText = "كل الفروع"
        Me.BranchEditor.Properties.DisplayMember = "BranchName"
        Me.BranchEditor.Properties.ValueMember = "BranchID"
        Me.BranchEditor.Properties.ShowHeader = False
        Me.BranchEditor.Properties.ShowFooter = False
        Me.BranchEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.BranchEditor.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("BranchName", "الفرع"))
        Me.BranchEditor.Properties.Buttons.Clear()
        Me.BranchEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.BranchEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear))
        Me.BranchEditor.ToolTip = "فارغ = كل الفروع"
        '
        'FromDate
        '
        Me.FromDate.Name = "FromDate"
        Me.FromDate.ToolTip = "تاريخ الأمر من"
        Me.FromDate.Properties.Buttons.Clear()
        Me.FromDate.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.Clear()
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.FromDate.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.FromDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.FromDate.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.FromDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        '
        'ToDate
        '
        Me.ToDate.Name = "ToDate"
        Me.ToDate.ToolTip = "تاريخ الأمر إلى"
        Me.ToDate.Properties.Buttons.Clear()
        Me.ToDate.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.ToDate.Properties.CalendarTimeProperties.Buttons.Clear()
        Me.ToDate.Properties.CalendarTimeProperties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.ToDate.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.ToDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ToDate.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.ToDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        '
        'StateEditor
        '
        Me.StateEditor.Name = "StateEditor"
        Me.StateEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.StateEditor.Properties.Buttons.Clear()
        Me.StateEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.StateEditor.Properties.Items.AddRange(New Object() {"المفتوحة", "المغلقة", "الكل"})
        Me.StateEditor.ToolTip = "المفتوحة = مسودة أو مؤكَّدة؛ المغلقة = مغلقة أو ملغاة"
        '
        'LinesEditor
        '
        Me.LinesEditor.Name = "LinesEditor"
        Me.LinesEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.LinesEditor.Properties.Buttons.Clear()
        Me.LinesEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.LinesEditor.Properties.Items.AddRange(New Object() {"أصناف الإنتاج", "كل السطور"})
        Me.LinesEditor.ToolTip = "أصناف الإنتاج فقط (الأصناف المصنّعة) أو كل سطور الأمر"
        '
        'Configure editors
        '
        ConfigureScopeEditor(Me.BookEditor)
        ConfigureScopeEditor(Me.CustomerEditor)
        ConfigureScopeEditor(Me.ItemEditor)
        ConfigureScopeEditor(Me.BranchEditor)
        ConfigureScopeEditor(Me.FromDate)
        ConfigureScopeEditor(Me.ToDate)
        ConfigureScopeEditor(Me.StateEditor)
        ConfigureScopeEditor(Me.LinesEditor)
        '
        'ScopeTable
        '
        Me.ScopeTable.Controls.Add(Me.BookCaption, 0, 0)
        Me.ScopeTable.Controls.Add(Me.CustomerCaption, 1, 0)
        Me.ScopeTable.Controls.Add(Me.ItemCaption, 2, 0)
        Me.ScopeTable.Controls.Add(Me.BranchCaption, 3, 0)
        Me.ScopeTable.Controls.Add(Me.FromCaption, 4, 0)
        Me.ScopeTable.Controls.Add(Me.ToCaption, 5, 0)
        Me.ScopeTable.Controls.Add(Me.StateCaption, 6, 0)
        Me.ScopeTable.Controls.Add(Me.LinesCaption, 7, 0)
        Me.ScopeTable.Controls.Add(Me.BookEditor, 0, 1)
        Me.ScopeTable.Controls.Add(Me.CustomerEditor, 1, 1)
        Me.ScopeTable.Controls.Add(Me.ItemEditor, 2, 1)
        Me.ScopeTable.Controls.Add(Me.BranchEditor, 3, 1)
        Me.ScopeTable.Controls.Add(Me.FromDate, 4, 1)
        Me.ScopeTable.Controls.Add(Me.ToDate, 5, 1)
        Me.ScopeTable.Controls.Add(Me.StateEditor, 6, 1)
        Me.ScopeTable.Controls.Add(Me.LinesEditor, 7, 1)
        Me.ScopeGroup.Controls.Add(Me.ScopeTable)
        '
        'TrackingGrid
        '
        Me.TrackingGrid.Name = "TrackingGrid"
        Me.TrackingGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TrackingGrid.Margin = New System.Windows.Forms.Padding(0, 4, 0, 0)
        Me.TrackingGrid.MainView = Me.TrackingView
        Me.TrackingGrid.ViewCollection.Add(Me.TrackingView)
        '
        'TrackingView
        '
        Me.TrackingView.Name = "TrackingView"
        Me.TrackingView.GridControl = Me.TrackingGrid
        Me.TrackingView.OptionsBehavior.Editable = False
        Me.TrackingView.OptionsView.ShowGroupPanel = False
        Me.TrackingView.OptionsView.ShowIndicator = False
        Me.TrackingView.OptionsView.ColumnAutoWidth = False
        Me.TrackingView.OptionsView.ShowFooter = True
        Me.TrackingView.OptionsView.ColumnHeaderAutoHeight = DevExpress.Utils.DefaultBoolean.True
        Me.TrackingView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.TrackingView.OptionsCustomization.AllowGroup = False
        '
        'FindPanel
        '
        Me.TrackingView.OptionsFind.AlwaysVisible = True
        Me.TrackingView.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.TrackingView.OptionsFind.FindNullPrompt = "ابحث برقم الأمر أو العميل أو الصنف أو أمر العمل..."
        Me.TrackingView.OptionsFind.ShowFindButton = False
        Me.TrackingView.OptionsFind.FindFilterColumns = "OrderNo;CustomerName;ItemName;WorkOrderName"
        Me.TrackingView.RowHeight = 26
        '
        'Columns
        '
        ConfigureColumn(Me.colOrderNo, "colOrderNo", "OrderNo", "رقم الأمر", 0, 75, 60)
        ConfigureColumn(Me.colOrderDate, "colOrderDate", "OrderDate", "تاريخ الأمر", 1, 90, 80)
        ConfigureColumn(Me.colExpectedDate, "colExpectedDate", "ExpectedDate", "التاريخ المتوقع", 2, 95, 80)
        ConfigureColumn(Me.colCustomerName, "colCustomerName", "CustomerName", "العميل", 3, 150, 90)
        ConfigureColumn(Me.colWorkOrderName, "colWorkOrderName", "WorkOrderName", "أمر العمل", 4, 140, 90)
        ConfigureColumn(Me.colItemName, "colItemName", "ItemName", "الصنف", 5, 170, 100)
        ConfigureColumn(Me.colUnitName, "colUnitName", "UnitName", "الوحدة", 6, 65, 50)
        ConfigureColumn(Me.colOrdered, "colOrdered", "Ordered", "المطلوبة", 7, 80, 60)
        ConfigureColumn(Me.colProduced, "colProduced", "Produced", "المنتجة", 8, 80, 60)
        ConfigureColumn(Me.colUnderProcess, "colUnderProcess", "UnderProcess", "تحت التشغيل", 9, 85, 65)
        ConfigureColumn(Me.colRemaining, "colRemaining", "Remaining", "المتبقية", 10, 80, 60)
        ConfigureColumn(Me.colInStoreForOrder, "colInStoreForOrder", "InStoreForOrder", "بالمخزن لأمر البيع", 11, 110, 75)
        ConfigureColumn(Me.colDelivered, "colDelivered", "Delivered", "المصروفة", 12, 80, 60)
        ConfigureColumn(Me.colDeliveredNotBilled, "colDeliveredNotBilled", "DeliveredNotBilled", "غير المفوترة", 13, 90, 65)
        ConfigureColumn(Me.colBilled, "colBilled", "Billed", "المفوترة", 14, 80, 60)
        ConfigureColumn(Me.colOrderPrice, "colOrderPrice", "OrderPrice", "سعر الأمر", 15, 85, 65)
        ConfigureColumn(Me.colBilledValue, "colBilledValue", "BilledValue", "قيمة المفوتر", 16, 95, 70)
        ConfigureColumn(Me.colStateCaption, "colStateCaption", "StateCaption", "حالة الأمر", 17, 80, 60)
        ConfigureColumn(Me.colTonsProduced, "colTonsProduced", "TonsProduced", "أطنان المنتجة", 18, 95, 75)
        ConfigureColumn(Me.colTonsRemaining, "colTonsRemaining", "TonsRemaining", "أطنان المتبقية", 19, 95, 75)
        ConfigureColumn(Me.colItemMasaha, "colItemMasaha", "ItemMasaha", "المساحة", 20, 80, 65)
        ConfigureColumn(Me.colItemKham1Wazn, "colItemKham1Wazn", "ItemKham1Wazn", "وزن خام الطبقة الخارجية", 21, 120, 90)
        ConfigureColumn(Me.colItemKham2Wazn, "colItemKham2Wazn", "ItemKham2Wazn", "وزن خام الطبقة الداخلية", 22, 120, 90)
        ConfigureColumn(Me.colItemKham3Wazn, "colItemKham3Wazn", "ItemKham3Wazn", "وزن خام الزقزاق", 23, 110, 85)
        ConfigureColumn(Me.colItemTadlee, "colItemTadlee", "ItemTadlee", "التظليع", 24, 90, 70)
        ConfigureColumn(Me.colItemSenf, "colItemSenf", "ItemSenf", "صنف المنتج", 25, 100, 75)
        ConfigureColumn(Me.colItemAltol, "colItemAltol", "ItemAltol", "الطول", 26, 70, 55)
        ConfigureColumn(Me.colItemAlard, "colItemAlard", "ItemAlard", "العرض", 27, 70, 55)
        ConfigureColumn(Me.colItemAlertefa, "colItemAlertefa", "ItemAlertefa", "الإرتفاع", 28, 70, 55)
        '
        'Column formats & summaries
        '
        Me.colOrderDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colOrderDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.colExpectedDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colExpectedDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        ConfigureQuantity(Me.colOrdered, "OrderedBase")
        ConfigureQuantity(Me.colProduced, "ProducedBase")
        ConfigureQuantity(Me.colUnderProcess, "UnderProcessBase")
        ConfigureQuantity(Me.colRemaining, "RemainingBase")
        ConfigureQuantity(Me.colInStoreForOrder, "InStoreForOrderBase")
        ConfigureQuantity(Me.colDelivered, "DeliveredBase")
        ConfigureQuantity(Me.colDeliveredNotBilled, "DeliveredNotBilledBase")
        ConfigureQuantity(Me.colBilled, "BilledBase")
        ConfigureQuantity(Me.colTonsProduced, "TonsProduced")
        ConfigureQuantity(Me.colTonsRemaining, "TonsRemaining")
        ConfigureNumber(Me.colOrderPrice)
        ConfigureQuantity(Me.colBilledValue, "BilledValue")
        For Each numericColumn As GridColumn In {Me.colItemMasaha, Me.colItemKham1Wazn, Me.colItemKham2Wazn, Me.colItemKham3Wazn, Me.colItemAltol, Me.colItemAlard, Me.colItemAlertefa}
            ConfigureNumber(numericColumn)
        Next
        Me.colOrderNo.Summary.Add(DevExpress.Data.SummaryItemType.Count, "OrderNo", "العدد: {0:n0}")
        '
        'Gallalor columns start hidden; they are shown when the loaded data carries the Gallalor flag.
        '
        For Each gallalorColumn As GridColumn In {Me.colTonsProduced, Me.colTonsRemaining, Me.colItemMasaha, Me.colItemKham1Wazn, Me.colItemKham2Wazn, _
            Me.colItemKham3Wazn, Me.colItemTadlee, Me.colItemSenf, Me.colItemAltol, Me.colItemAlard, Me.colItemAlertefa}
            gallalorColumn.Visible = False
        Next
        Me.TrackingView.Columns.AddRange(New GridColumn() {Me.colOrderNo, Me.colOrderDate, Me.colExpectedDate, Me.colCustomerName, Me.colWorkOrderName, _
            Me.colItemName, Me.colUnitName, Me.colOrdered, Me.colProduced, Me.colUnderProcess, Me.colRemaining, _
            Me.colInStoreForOrder, Me.colDelivered, Me.colDeliveredNotBilled, Me.colBilled, Me.colOrderPrice, _
            Me.colBilledValue, Me.colStateCaption, Me.colTonsProduced, Me.colTonsRemaining, Me.colItemMasaha, _
            Me.colItemKham1Wazn, Me.colItemKham2Wazn, Me.colItemKham3Wazn, Me.colItemTadlee, Me.colItemSenf, _
            Me.colItemAltol, Me.colItemAlard, Me.colItemAlertefa})
        '
        'Alignment
        '
        Me.TrackingView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.TrackingView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TrackingView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TrackingView.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.TrackingView.Appearance.Row.Options.UseTextOptions = True
        Me.TrackingView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TrackingView.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TrackingView.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.TrackingView.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TrackingView.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'Body
        '
        Me.Body.Controls.Add(Me.TrackingGrid)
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
        '
        'Command Buttons
        '
        ConfigureCommand(Me.BtnShow, "BtnShow", "عرض", "تحميل سطور أوامر البيع للنطاق المحدد (F11)", "FindSvg", resources, 110)
        ConfigureCommand(Me.BtnOpen, "BtnOpen", "فتح الأمر", "فتح أمر البيع المحدد (أو النقر المزدوج)", "OpenSvg", resources, 110)
        ConfigureCommand(Me.BtnWorkOrder, "BtnWorkOrder", "أمر العمل", "فتح أمر العمل المرتبط بهذا الأمر (يُنشأ مرة واحدة إن لم يوجد وأوامر العمل مفعّلة)", "WorkOrderSvg", resources, 110)
        ConfigureCommand(Me.BtnProduce, "BtnProduce", "تسجيل إنتاج", "تسجيل إنتاج أصناف هذا الأمر: يُنشئ إذن استلام إنتاج معلّقًا يعتمده أمين المخزن", "ProduceSvg", resources, 110)
        ConfigureCommand(Me.BtnPrint, "BtnPrint", "طباعة", "معاينة وطباعة الشبكة", "PrintSvg", resources, 110)
        ConfigureCommand(Me.BtnExcel, "BtnExcel", "تصدير Excel", "تصدير الشبكة إلى Excel", "ExcelSvg", resources, 110)
        ConfigureCommand(Me.BtnClose, "BtnClose", "إغلاق", "إغلاق النافذة (Esc)", "CloseSvg", resources, 110)
        Me.Commands.Controls.Add(Me.BtnShow)
        Me.Commands.Controls.Add(Me.BtnOpen)
        Me.Commands.Controls.Add(Me.BtnWorkOrder)
        Me.Commands.Controls.Add(Me.BtnProduce)
        Me.Commands.Controls.Add(Me.BtnPrint)
        Me.Commands.Controls.Add(Me.BtnExcel)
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
        Me.StatusLabel.Text = "حدد النطاق ثم اضغط «عرض»."
        '
        'FrmOrderProductionTracking
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1180, 680)
        Me.MinimumSize = New System.Drawing.Size(980, 560)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmOrderProductionTracking"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "الفواتير"
        Me.Text = "المبيعات والتصنيع | متابعة أوامر البيع والتشغيل"
        CType(Me.TrackingView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TrackingGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LinesEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StateEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CustomerEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BookEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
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
    Friend WithEvents BookCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CustomerCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BranchCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FromCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ToCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StateCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LinesCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BookEditor As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents CustomerEditor As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents ItemEditor As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents BranchEditor As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents FromDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ToDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents StateEditor As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LinesEditor As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TrackingGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents TrackingView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colOrderNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colOrderDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colExpectedDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCustomerName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWorkOrderName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUnitName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colOrdered As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colProduced As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUnderProcess As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colRemaining As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInStoreForOrder As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDelivered As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDeliveredNotBilled As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBilled As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colOrderPrice As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBilledValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colStateCaption As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTonsProduced As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTonsRemaining As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemMasaha As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemKham1Wazn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemKham2Wazn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemKham3Wazn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemTadlee As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemSenf As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemAltol As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemAlard As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemAlertefa As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnShow As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOpen As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnWorkOrder As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnProduce As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnExcel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl

End Class
