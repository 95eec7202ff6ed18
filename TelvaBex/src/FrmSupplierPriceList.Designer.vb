<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmSupplierPriceList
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSupplierPriceList))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.Grid = New DevExpress.XtraGrid.GridControl()
        Me.View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.EditorsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.Editors = New System.Windows.Forms.TableLayoutPanel()
        Me.SupplierNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SupplierName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ItemNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ItemName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.UnitLabel = New DevExpress.XtraEditors.LabelControl()
        Me.UnitEditor = New DevExpress.XtraEditors.LookUpEdit()
        Me.PriceLabel = New DevExpress.XtraEditors.LabelControl()
        Me.PriceEditor = New DevExpress.XtraEditors.TextEdit()
        Me.CurrencyLabel = New DevExpress.XtraEditors.LabelControl()
        Me.CurrencyEditor = New DevExpress.XtraEditors.LookUpEdit()
        Me.MinQtyLabel = New DevExpress.XtraEditors.LabelControl()
        Me.MinQtyEditor = New DevExpress.XtraEditors.TextEdit()
        Me.FromDateLabel = New DevExpress.XtraEditors.LabelControl()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.ToDateLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.NoteLabel = New DevExpress.XtraEditors.LabelControl()
        Me.NoteEditor = New DevExpress.XtraEditors.TextEdit()
        Me.HiddenFields = New DevExpress.XtraEditors.GroupControl()
        Me.AgreementID = New DevExpress.XtraEditors.TextEdit()
        Me.SupplierID = New DevExpress.XtraEditors.TextEdit()
        Me.ItemID = New DevExpress.XtraEditors.TextEdit()
        Me.GridGroup = New DevExpress.XtraEditors.GroupControl()
        Me.CommandPanel = New DevExpress.XtraEditors.PanelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.colID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSupplierName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colPrice = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCurrName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMinQty = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFromDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colToDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStateCaption = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colNote = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.View, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EditorsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EditorsGroup.SuspendLayout()
        Me.Editors.SuspendLayout()
        CType(Me.HiddenFields, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.HiddenFields.SuspendLayout()
        CType(Me.SupplierName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UnitEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PriceEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurrencyEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MinQtyEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NoteEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AgreementID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SupplierID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GridGroup.SuspendLayout()
        CType(Me.CommandPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CommandPanel.SuspendLayout()
        Me.Body.SuspendLayout()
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
        Me.HeaderLabel.Text = "اتفاقيات أسعار الموردين"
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
        Me.DescriptionLabel.Text = "السعر المتفق مع كل مورد لكل صنف، بحد أدنى للكمية وفترة سريان. يُقترح في أمر الشر" & _
    "اء من طلب الشراء ويظهر في مقارنة العروض."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'Grid
        '
        Me.Grid.Name = "Grid"
        Me.Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grid.MainView = Me.View
        Me.Grid.ViewCollection.Add(Me.View)
        '
        'View
        '
        Me.View.Name = "View"
        Me.View.GridControl = Me.Grid
        Me.View.OptionsBehavior.Editable = False
        Me.View.OptionsView.ShowGroupPanel = False
        Me.View.OptionsView.ShowIndicator = False
        Me.View.OptionsView.ColumnAutoWidth = True
        Me.View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.View.OptionsCustomization.AllowGroup = False
        Me.View.OptionsFind.AlwaysVisible = True
        Me.View.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.View.OptionsFind.FindNullPrompt = "ابحث بالمورد أو الصنف أو الحالة..."
        Me.View.OptionsFind.ShowClearButton = True
        Me.View.OptionsFind.ShowFindButton = False
        Me.View.OptionsFind.FindFilterColumns = "SupplierName;ItemName;StateCaption;Note"
        Me.View.RowHeight = 28
        Me.View.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.View.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.View.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.View.Appearance.Row.Options.UseTextOptions = True
        Me.View.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.View.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.View.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.View.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.View.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colID
        '
        Me.colID.Name = "colID"
        Me.colID.FieldName = "ID"
        Me.colID.Caption = "المفتاح"
        Me.colID.Visible = False
        Me.colID.Width = 60
        Me.colID.MinWidth = 50
        Me.colID.AppearanceHeader.Options.UseTextOptions = True
        Me.colID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colID.AppearanceCell.Options.UseTextOptions = True
        Me.colID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colSupplierName
        '
        Me.colSupplierName.Name = "colSupplierName"
        Me.colSupplierName.FieldName = "SupplierName"
        Me.colSupplierName.Caption = "المورد"
        Me.colSupplierName.Visible = True
        Me.colSupplierName.VisibleIndex = 0
        Me.colSupplierName.Width = 190
        Me.colSupplierName.MinWidth = 130
        Me.colSupplierName.AppearanceHeader.Options.UseTextOptions = True
        Me.colSupplierName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSupplierName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSupplierName.AppearanceCell.Options.UseTextOptions = True
        Me.colSupplierName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSupplierName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSupplierName.Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Count, "SupplierName", "العدد: {0}"))
        '
        'colItemName
        '
        Me.colItemName.Name = "colItemName"
        Me.colItemName.FieldName = "ItemName"
        Me.colItemName.Caption = "الصنف"
        Me.colItemName.Visible = True
        Me.colItemName.VisibleIndex = 1
        Me.colItemName.Width = 210
        Me.colItemName.MinWidth = 140
        Me.colItemName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colUnitName
        '
        Me.colUnitName.Name = "colUnitName"
        Me.colUnitName.FieldName = "UnitName"
        Me.colUnitName.Caption = "الوحدة"
        Me.colUnitName.Visible = True
        Me.colUnitName.VisibleIndex = 2
        Me.colUnitName.Width = 80
        Me.colUnitName.MinWidth = 70
        Me.colUnitName.AppearanceHeader.Options.UseTextOptions = True
        Me.colUnitName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUnitName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUnitName.AppearanceCell.Options.UseTextOptions = True
        Me.colUnitName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUnitName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colPrice
        '
        Me.colPrice.Name = "colPrice"
        Me.colPrice.FieldName = "Price"
        Me.colPrice.Caption = "السعر المتفق"
        Me.colPrice.Visible = True
        Me.colPrice.VisibleIndex = 3
        Me.colPrice.Width = 100
        Me.colPrice.MinWidth = 90
        Me.colPrice.AppearanceHeader.Options.UseTextOptions = True
        Me.colPrice.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colPrice.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colPrice.AppearanceCell.Options.UseTextOptions = True
        Me.colPrice.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colPrice.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colPrice.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colPrice.DisplayFormat.FormatString = "n3"
        '
        'colCurrName
        '
        Me.colCurrName.Name = "colCurrName"
        Me.colCurrName.FieldName = "CurrName"
        Me.colCurrName.Caption = "العملة"
        Me.colCurrName.Visible = True
        Me.colCurrName.VisibleIndex = 4
        Me.colCurrName.Width = 80
        Me.colCurrName.MinWidth = 70
        Me.colCurrName.AppearanceHeader.Options.UseTextOptions = True
        Me.colCurrName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCurrName.AppearanceCell.Options.UseTextOptions = True
        Me.colCurrName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCurrName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colMinQty
        '
        Me.colMinQty.Name = "colMinQty"
        Me.colMinQty.FieldName = "MinQty"
        Me.colMinQty.Caption = "الحد الأدنى"
        Me.colMinQty.Visible = True
        Me.colMinQty.VisibleIndex = 5
        Me.colMinQty.Width = 85
        Me.colMinQty.MinWidth = 75
        Me.colMinQty.AppearanceHeader.Options.UseTextOptions = True
        Me.colMinQty.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMinQty.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMinQty.AppearanceCell.Options.UseTextOptions = True
        Me.colMinQty.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMinQty.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMinQty.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colMinQty.DisplayFormat.FormatString = "n3"
        '
        'colFromDate
        '
        Me.colFromDate.Name = "colFromDate"
        Me.colFromDate.FieldName = "FromDate"
        Me.colFromDate.Caption = "من تاريخ"
        Me.colFromDate.Visible = True
        Me.colFromDate.VisibleIndex = 6
        Me.colFromDate.Width = 95
        Me.colFromDate.MinWidth = 90
        Me.colFromDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colFromDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFromDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFromDate.AppearanceCell.Options.UseTextOptions = True
        Me.colFromDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFromDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFromDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colFromDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        '
        'colToDate
        '
        Me.colToDate.Name = "colToDate"
        Me.colToDate.FieldName = "ToDate"
        Me.colToDate.Caption = "إلى تاريخ"
        Me.colToDate.Visible = True
        Me.colToDate.VisibleIndex = 7
        Me.colToDate.Width = 95
        Me.colToDate.MinWidth = 90
        Me.colToDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colToDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colToDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colToDate.AppearanceCell.Options.UseTextOptions = True
        Me.colToDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colToDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colToDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colToDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        '
        'colStateCaption
        '
        Me.colStateCaption.Name = "colStateCaption"
        Me.colStateCaption.FieldName = "StateCaption"
        Me.colStateCaption.Caption = "الحالة"
        Me.colStateCaption.Visible = True
        Me.colStateCaption.VisibleIndex = 8
        Me.colStateCaption.Width = 80
        Me.colStateCaption.MinWidth = 70
        Me.colStateCaption.AppearanceHeader.Options.UseTextOptions = True
        Me.colStateCaption.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStateCaption.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colStateCaption.AppearanceCell.Options.UseTextOptions = True
        Me.colStateCaption.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStateCaption.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colNote
        '
        Me.colNote.Name = "colNote"
        Me.colNote.FieldName = "Note"
        Me.colNote.Caption = "ملاحظة"
        Me.colNote.Visible = True
        Me.colNote.VisibleIndex = 9
        Me.colNote.Width = 160
        Me.colNote.MinWidth = 100
        Me.colNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colNote.AppearanceCell.Options.UseTextOptions = True
        Me.colNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'View
        '
        Me.View.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colID, Me.colSupplierName, Me.colItemName, Me.colUnitName, Me.colPrice, Me.colCurrName, Me.colMinQty, Me.colFromDate, Me.colToDate, Me.colStateCaption, Me.colNote})
        '
        'GridGroup
        '
        Me.GridGroup.Name = "GridGroup"
        Me.GridGroup.Text = "سجل الاتفاقيات"
        Me.GridGroup.Padding = New System.Windows.Forms.Padding(2)
        Me.GridGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.GridGroup.AppearanceCaption.Options.UseFont = True
        Me.GridGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridGroup.Controls.Add(Me.Grid)
        '
        'EditorsGroup
        '
        Me.EditorsGroup.Name = "EditorsGroup"
        Me.EditorsGroup.Text = "بيانات الاتفاقية"
        Me.EditorsGroup.Padding = New System.Windows.Forms.Padding(2)
        Me.EditorsGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.EditorsGroup.AppearanceCaption.Options.UseFont = True
        Me.EditorsGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.EditorsGroup.Height = 208
        '
        'Editors
        '
        Me.Editors.Name = "Editors"
        Me.Editors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Editors.Padding = New System.Windows.Forms.Padding(8, 6, 8, 4)
        Me.Editors.ColumnCount = 4
        Me.Editors.RowCount = 6
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'SupplierNameLabel
        '
        Me.SupplierNameLabel.Name = "SupplierNameLabel"
        Me.SupplierNameLabel.Text = "المورد :"
        Me.SupplierNameLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SupplierNameLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.SupplierNameLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.SupplierNameLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SupplierNameLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.SupplierNameLabel.Appearance.Options.UseTextOptions = True
        '
        'SupplierName
        '
        Me.SupplierName.Name = "SupplierName"
        Me.SupplierName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SupplierName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SupplierName.Properties.AutoHeight = False
        Me.SupplierName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SupplierName.Properties.Appearance.Options.UseTextOptions = True
        Me.SupplierName.Properties.Buttons.Clear()
        Me.SupplierName.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete))
        Me.SupplierName.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.SupplierName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SupplierName.ToolTip = "المورد صاحب الاتفاقية"
        '
        'ItemNameLabel
        '
        Me.ItemNameLabel.Name = "ItemNameLabel"
        Me.ItemNameLabel.Text = "الصنف :"
        Me.ItemNameLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ItemNameLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.ItemNameLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ItemNameLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemNameLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ItemNameLabel.Appearance.Options.UseTextOptions = True
        '
        'ItemName
        '
        Me.ItemName.Name = "ItemName"
        Me.ItemName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ItemName.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ItemName.Properties.AutoHeight = False
        Me.ItemName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemName.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemName.Properties.Buttons.Clear()
        Me.ItemName.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete))
        Me.ItemName.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.ItemName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ItemName.ToolTip = "الصنف المتفق على سعره"
        '
        'UnitLabel
        '
        Me.UnitLabel.Name = "UnitLabel"
        Me.UnitLabel.Text = "الوحدة :"
        Me.UnitLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UnitLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.UnitLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.UnitLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.UnitLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.UnitLabel.Appearance.Options.UseTextOptions = True
        '
        'UnitEditor
        '
        Me.UnitEditor.Name = "UnitEditor"
        Me.UnitEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UnitEditor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.UnitEditor.Properties.AutoHeight = False
        Me.UnitEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.UnitEditor.Properties.Appearance.Options.UseTextOptions = True
        Me.UnitEditor.Properties.Buttons.Clear()
        Me.UnitEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete))
        Me.UnitEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.UnitEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.UnitEditor.Properties.ValueMember = "UnitID"
        Me.UnitEditor.Properties.DisplayMember = "UnitName"
        Me.UnitEditor.Properties.NullText = "الوحدة الأساسية"
        Me.UnitEditor.Properties.ShowHeader = False
        Me.UnitEditor.Properties.ShowFooter = False
        Me.UnitEditor.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("UnitName", "الوحدة الأساسية"))
        Me.UnitEditor.ToolTip = "وحدة السعر والحد الأدنى؛ فارغ = الوحدة الأساسية للصنف"
        '
        'PriceLabel
        '
        Me.PriceLabel.Name = "PriceLabel"
        Me.PriceLabel.Text = "السعر المتفق :"
        Me.PriceLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PriceLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.PriceLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PriceLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PriceLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.PriceLabel.Appearance.Options.UseTextOptions = True
        '
        'PriceEditor
        '
        Me.PriceEditor.Name = "PriceEditor"
        Me.PriceEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PriceEditor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PriceEditor.Properties.AutoHeight = False
        Me.PriceEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PriceEditor.Properties.Appearance.Options.UseTextOptions = True
        Me.PriceEditor.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.PriceEditor.Properties.Mask.EditMask = "n3"
        Me.PriceEditor.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.PriceEditor.ToolTip = "سعر الوحدة المختارة بالعملة المختارة"
        '
        'CurrencyLabel
        '
        Me.CurrencyLabel.Name = "CurrencyLabel"
        Me.CurrencyLabel.Text = "العملة :"
        Me.CurrencyLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CurrencyLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.CurrencyLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.CurrencyLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CurrencyLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CurrencyLabel.Appearance.Options.UseTextOptions = True
        '
        'CurrencyEditor
        '
        Me.CurrencyEditor.Name = "CurrencyEditor"
        Me.CurrencyEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CurrencyEditor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.CurrencyEditor.Properties.AutoHeight = False
        Me.CurrencyEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CurrencyEditor.Properties.Appearance.Options.UseTextOptions = True
        Me.CurrencyEditor.Properties.Buttons.Clear()
        Me.CurrencyEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete))
        Me.CurrencyEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.CurrencyEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CurrencyEditor.Properties.ValueMember = "CurrID"
        Me.CurrencyEditor.Properties.DisplayMember = "CurrName"
        Me.CurrencyEditor.Properties.NullText = "عملة الأساس"
        Me.CurrencyEditor.Properties.ShowHeader = False
        Me.CurrencyEditor.Properties.ShowFooter = False
        Me.CurrencyEditor.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("CurrName", "عملة الأساس"))
        Me.CurrencyEditor.ToolTip = "فارغ = عملة الأساس"
        '
        'MinQtyLabel
        '
        Me.MinQtyLabel.Name = "MinQtyLabel"
        Me.MinQtyLabel.Text = "الحد الأدنى للكمية :"
        Me.MinQtyLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MinQtyLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.MinQtyLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.MinQtyLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.MinQtyLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.MinQtyLabel.Appearance.Options.UseTextOptions = True
        '
        'MinQtyEditor
        '
        Me.MinQtyEditor.Name = "MinQtyEditor"
        Me.MinQtyEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MinQtyEditor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MinQtyEditor.Properties.AutoHeight = False
        Me.MinQtyEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.MinQtyEditor.Properties.Appearance.Options.UseTextOptions = True
        Me.MinQtyEditor.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.MinQtyEditor.Properties.Mask.EditMask = "n3"
        Me.MinQtyEditor.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.MinQtyEditor.ToolTip = "السعر يسري من هذه الكمية فأكثر في السطر (بالوحدة المختارة)؛ 0 = أي كمية"
        '
        'FromDateLabel
        '
        Me.FromDateLabel.Name = "FromDateLabel"
        Me.FromDateLabel.Text = "من تاريخ :"
        Me.FromDateLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FromDateLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.FromDateLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.FromDateLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.FromDateLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.FromDateLabel.Appearance.Options.UseTextOptions = True
        '
        'FromDate
        '
        Me.FromDate.Name = "FromDate"
        Me.FromDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FromDate.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.FromDate.Properties.AutoHeight = False
        Me.FromDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FromDate.Properties.Appearance.Options.UseTextOptions = True
        Me.FromDate.Properties.Buttons.Clear()
        Me.FromDate.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete))
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.Clear()
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete))
        Me.FromDate.EditValue = Nothing
        Me.FromDate.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.FromDate.Properties.NullValuePrompt = "من الآن"
        Me.FromDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.FromDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.FromDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.FromDate.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.FromDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.FromDate.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.FromDate.ToolTip = "بداية السريان؛ فارغ = من الآن"
        '
        'ToDateLabel
        '
        Me.ToDateLabel.Name = "ToDateLabel"
        Me.ToDateLabel.Text = "إلى تاريخ :"
        Me.ToDateLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToDateLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.ToDateLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ToDateLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ToDateLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ToDateLabel.Appearance.Options.UseTextOptions = True
        '
        'ToDate
        '
        Me.ToDate.Name = "ToDate"
        Me.ToDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToDate.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ToDate.Properties.AutoHeight = False
        Me.ToDate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ToDate.Properties.Appearance.Options.UseTextOptions = True
        Me.ToDate.Properties.Buttons.Clear()
        Me.ToDate.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete))
        Me.ToDate.Properties.CalendarTimeProperties.Buttons.Clear()
        Me.ToDate.Properties.CalendarTimeProperties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete))
        Me.ToDate.EditValue = Nothing
        Me.ToDate.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.ToDate.Properties.NullValuePrompt = "بلا نهاية"
        Me.ToDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.ToDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.ToDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ToDate.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.ToDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ToDate.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.ToDate.ToolTip = "نهاية السريان؛ فارغ = بلا نهاية"
        '
        'NoteLabel
        '
        Me.NoteLabel.Name = "NoteLabel"
        Me.NoteLabel.Text = "ملاحظة :"
        Me.NoteLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NoteLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.NoteLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.NoteLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.NoteLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.NoteLabel.Appearance.Options.UseTextOptions = True
        '
        'NoteEditor
        '
        Me.NoteEditor.Name = "NoteEditor"
        Me.NoteEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NoteEditor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.NoteEditor.Properties.AutoHeight = False
        Me.NoteEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.NoteEditor.Properties.Appearance.Options.UseTextOptions = True
        Me.NoteEditor.Properties.MaxLength = 400
        Me.NoteEditor.Properties.NullValuePrompt = "اختياري: رقم العقد أو شروط الدفع"
        '
        'Editors
        '
        Me.Editors.Controls.Add(Me.SupplierNameLabel, 0, 0)
        Me.Editors.Controls.Add(Me.SupplierName, 1, 0)
        Me.Editors.Controls.Add(Me.ItemNameLabel, 2, 0)
        Me.Editors.Controls.Add(Me.ItemName, 3, 0)
        Me.Editors.Controls.Add(Me.UnitLabel, 0, 1)
        Me.Editors.Controls.Add(Me.UnitEditor, 1, 1)
        Me.Editors.Controls.Add(Me.PriceLabel, 2, 1)
        Me.Editors.Controls.Add(Me.PriceEditor, 3, 1)
        Me.Editors.Controls.Add(Me.CurrencyLabel, 0, 2)
        Me.Editors.Controls.Add(Me.CurrencyEditor, 1, 2)
        Me.Editors.Controls.Add(Me.MinQtyLabel, 2, 2)
        Me.Editors.Controls.Add(Me.MinQtyEditor, 3, 2)
        Me.Editors.Controls.Add(Me.FromDateLabel, 0, 3)
        Me.Editors.Controls.Add(Me.FromDate, 1, 3)
        Me.Editors.Controls.Add(Me.ToDateLabel, 2, 3)
        Me.Editors.Controls.Add(Me.ToDate, 3, 3)
        Me.Editors.Controls.Add(Me.NoteLabel, 0, 4)
        Me.Editors.Controls.Add(Me.NoteEditor, 1, 4)
        Me.Editors.SetColumnSpan(Me.NoteEditor, 3)
        '
        'EditorsGroup
        '
        Me.EditorsGroup.Controls.Add(Me.Editors)
        '
        'HiddenFields
        '
        Me.HiddenFields.Name = "HiddenFields"
        Me.HiddenFields.ShowCaption = False
        Me.HiddenFields.Visible = False
        Me.HiddenFields.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.HiddenFields.Height = 0
        '
        'AgreementID
        '
        Me.AgreementID.Name = "AgreementID"
        Me.AgreementID.Visible = False
        Me.AgreementID.TabStop = False
        Me.AgreementID.Properties.ReadOnly = True
        '
        'SupplierID
        '
        Me.SupplierID.Name = "SupplierID"
        Me.SupplierID.Visible = False
        Me.SupplierID.TabStop = False
        Me.SupplierID.Properties.ReadOnly = True
        '
        'ItemID
        '
        Me.ItemID.Name = "ItemID"
        Me.ItemID.Visible = False
        Me.ItemID.TabStop = False
        Me.ItemID.Properties.ReadOnly = True
        '
        'HiddenFields
        '
        Me.HiddenFields.Controls.Add(Me.AgreementID)
        Me.HiddenFields.Controls.Add(Me.SupplierID)
        Me.HiddenFields.Controls.Add(Me.ItemID)
        '
        'EditorsGroup
        '
        Me.EditorsGroup.Controls.Add(Me.HiddenFields)
        '
        'Body
        '
        Me.Body.Controls.Add(Me.GridGroup)
        Me.Body.Controls.Add(Me.EditorsGroup)
        '
        'CommandPanel
        '
        Me.CommandPanel.Name = "CommandPanel"
        Me.CommandPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CommandPanel.MinimumSize = New System.Drawing.Size(0, 45)
        Me.CommandPanel.MaximumSize = New System.Drawing.Size(0, 45)
        Me.CommandPanel.Size = New System.Drawing.Size(1100, 45)
        '
        'BtnPrint
        '
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.AccessibleName = "طباعة (F12): سجل الاتفاقيات"
        Me.BtnPrint.ToolTip = "طباعة (F12): سجل الاتفاقيات"
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.Size = New System.Drawing.Size(51, 41)
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnPrint.TabStop = False
        '
        'BtnNew
        '
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.AccessibleName = "جديد (F1)"
        Me.BtnNew.ToolTip = "جديد (F1)"
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.Size = New System.Drawing.Size(51, 41)
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnNew.TabStop = False
        '
        'BtnDelete
        '
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.AccessibleName = "حذف (F11)"
        Me.BtnDelete.ToolTip = "حذف (F11)"
        Me.BtnDelete.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDelete.Size = New System.Drawing.Size(51, 41)
        Me.BtnDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDelete.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnDelete.TabStop = False
        '
        'BtnSave
        '
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.AccessibleName = "تخزين (F10)"
        Me.BtnSave.ToolTip = "تخزين (F10)"
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnSave.TabStop = False
        Me.BtnSave.TabStop = True
        '
        'CommandPanel
        '
        Me.CommandPanel.Controls.Add(Me.BtnPrint)
        Me.CommandPanel.Controls.Add(Me.BtnNew)
        Me.CommandPanel.Controls.Add(Me.BtnDelete)
        Me.CommandPanel.Controls.Add(Me.BtnSave)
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
        Me.StatusLabel.Text = "اختر اتفاقية من السجل لتعديلها، أو «جديد» لاتفاقية جديدة. المحذوفة لا تُقترح في الأو" & _
    "امر."
        '
        'FrmSupplierPriceList
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1100, 680)
        Me.MinimumSize = New System.Drawing.Size(980, 600)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.CommandPanel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmSupplierPriceList"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "المشتريات | اتفاقيات أسعار الموردين"
        Me.Tag = "الفواتير"
        CType(Me.View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SupplierName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnitEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PriceEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrencyEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MinQtyEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NoteEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AgreementID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SupplierID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HiddenFields, System.ComponentModel.ISupportInitialize).EndInit()
        Me.HiddenFields.ResumeLayout(False)
        Me.Editors.ResumeLayout(False)
        CType(Me.EditorsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EditorsGroup.ResumeLayout(False)
        CType(Me.GridGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GridGroup.ResumeLayout(False)
        CType(Me.CommandPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CommandPanel.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents Grid As DevExpress.XtraGrid.GridControl
    Friend WithEvents View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents EditorsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Editors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SupplierNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SupplierName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ItemNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents UnitLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UnitEditor As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents PriceLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PriceEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CurrencyLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CurrencyEditor As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents MinQtyLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MinQtyEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents FromDateLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FromDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ToDateLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ToDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents NoteLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents NoteEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents HiddenFields As DevExpress.XtraEditors.GroupControl
    Friend WithEvents AgreementID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SupplierID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GridGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents CommandPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents colID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSupplierName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUnitName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPrice As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCurrName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMinQty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFromDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colToDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colStateCaption As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colNote As DevExpress.XtraGrid.Columns.GridColumn
End Class
