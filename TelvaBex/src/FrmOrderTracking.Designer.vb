Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmOrderTracking
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents components As System.ComponentModel.IContainer
    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents ScopeGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ScopeTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SideCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BookCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BranchCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FromCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ToCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StateCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LateCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SideEditor As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BookEditor As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents BranchEditor As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents FromDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ToDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents StateEditor As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LateOnly As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents QuickFilters As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents QuickCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ChipAll As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ChipFulfilWaiting As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ChipFulfilPartial As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ChipFulfilDone As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ChipBillWaiting As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ChipBillDone As DevExpress.XtraEditors.CheckButton
    Friend WithEvents OrdersGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents OrdersView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colDocumentNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSheetName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPartyName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colExpectedDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colOrderedValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFulfilledValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBilledValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colRemainingValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFulfilCaption As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBillCaption As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colStateCaption As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colOrderedQty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFulfilledQty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBilledQty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colRemainingQty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDifferenceQty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCompletionPercent As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineCount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLateDays As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridViewLevel1 As DevExpress.XtraGrid.GridLevelNode
    Friend WithEvents LinesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colLineItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineUnitName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineStoreName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineExpectedDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineOrdered As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineFulfilled As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineFulfilPending As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineBilled As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineRemaining As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineDifference As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineDeliveredNotBilled As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineCompletionPercent As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLinePrice As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineOrderedValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineRemainingValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineProduced As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineUnderProcess As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineInStoreForOrder As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineRemainingToProduce As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineOrderedTons As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineProducedTons As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineRemainingTons As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineTotalMasaha As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineMetrSar As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineItemMasaha As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineItemKham1Wazn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineItemKham2Wazn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineItemKham3Wazn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineItemTadlee As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineItemSenf As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineItemAltol As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineItemAlard As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineItemAlertefa As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnShow As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnExpand As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnTemplates As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOpen As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnExcel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmOrderTracking))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.ScopeGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ScopeTable = New System.Windows.Forms.TableLayoutPanel()
        Me.SideCaption = New DevExpress.XtraEditors.LabelControl()
        Me.BookCaption = New DevExpress.XtraEditors.LabelControl()
        Me.BranchCaption = New DevExpress.XtraEditors.LabelControl()
        Me.FromCaption = New DevExpress.XtraEditors.LabelControl()
        Me.ToCaption = New DevExpress.XtraEditors.LabelControl()
        Me.StateCaption = New DevExpress.XtraEditors.LabelControl()
        Me.LateCaption = New DevExpress.XtraEditors.LabelControl()
        Me.SideEditor = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BookEditor = New DevExpress.XtraEditors.LookUpEdit()
        Me.BranchEditor = New DevExpress.XtraEditors.LookUpEdit()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.StateEditor = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LateOnly = New DevExpress.XtraEditors.CheckEdit()
        Me.QuickFilters = New System.Windows.Forms.FlowLayoutPanel()
        Me.QuickCaption = New DevExpress.XtraEditors.LabelControl()
        Me.ChipAll = New DevExpress.XtraEditors.CheckButton()
        Me.ChipFulfilWaiting = New DevExpress.XtraEditors.CheckButton()
        Me.ChipFulfilPartial = New DevExpress.XtraEditors.CheckButton()
        Me.ChipFulfilDone = New DevExpress.XtraEditors.CheckButton()
        Me.ChipBillWaiting = New DevExpress.XtraEditors.CheckButton()
        Me.ChipBillDone = New DevExpress.XtraEditors.CheckButton()
        Me.OrdersGrid = New DevExpress.XtraGrid.GridControl()
        Me.OrdersView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colDocumentNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSheetName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colPartyName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colExpectedDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colOrderedValue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFulfilledValue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBilledValue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colRemainingValue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFulfilCaption = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBillCaption = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStateCaption = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colOrderedQty = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFulfilledQty = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBilledQty = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colRemainingQty = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDifferenceQty = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCompletionPercent = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineCount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLateDays = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridViewLevel1 = New DevExpress.XtraGrid.GridLevelNode()
        Me.LinesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colLineItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineUnitName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineStoreName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineExpectedDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineOrdered = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineFulfilled = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineFulfilPending = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineBilled = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineRemaining = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineDifference = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineDeliveredNotBilled = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineCompletionPercent = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLinePrice = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineOrderedValue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineRemainingValue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineProduced = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineUnderProcess = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineInStoreForOrder = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineRemainingToProduce = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineOrderedTons = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineProducedTons = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineRemainingTons = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineTotalMasaha = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineMetrSar = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineItemMasaha = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineItemKham1Wazn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineItemKham2Wazn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineItemKham3Wazn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineItemTadlee = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineItemSenf = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineItemAltol = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineItemAlard = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineItemAlertefa = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnShow = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnExpand = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnTemplates = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOpen = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnExcel = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClose = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.ScopeGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ScopeGroup.SuspendLayout()
        Me.ScopeTable.SuspendLayout()
        CType(Me.SideEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BookEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StateEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LateOnly.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OrdersGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OrdersView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LinesView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.QuickFilters.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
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
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "متابعة الأوامر"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "أوامر الشراء والبيع داخل دورة الأوامر: ما طُلب وما استُلم أو سُلّم وما فوتر والمتبق" & "ي (قيمًا بعملة الأساس). النقر المزدوج يفتح الأمر."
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
        Me.ScopeTable.ColumnCount = 7
        Me.ScopeTable.RowCount = 2
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.0!))
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.0!))
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 13.0!))
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 13.0!))
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 14.0!))
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 12.0!))
        Me.ScopeTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.ScopeTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        ConfigureCaption(Me.SideCaption, "SideCaption", "النوع :")
        ConfigureCaption(Me.BookCaption, "BookCaption", "الدفتر :")
        ConfigureCaption(Me.BranchCaption, "BranchCaption", "الفرع :")
        ConfigureCaption(Me.FromCaption, "FromCaption", "من تاريخ :")
        ConfigureCaption(Me.ToCaption, "ToCaption", "إلى تاريخ :")
        ConfigureCaption(Me.StateCaption, "StateCaption", "حالة الأمر :")
        ConfigureCaption(Me.LateCaption, "LateCaption", "التأخير :")
        '
        'SideEditor
        '
        Me.SideEditor.Name = "SideEditor"
        Me.SideEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SideEditor.Properties.Buttons.Clear()
        Me.SideEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph))
        Me.SideEditor.Properties.Items.AddRange(New Object() {"الكل", "المشتريات", "المبيعات"})
        Me.SideEditor.ToolTip = "أوامر الشراء أو أوامر البيع (التوريد) أو كلاهما"
        '
        'BookEditor
        '
        Me.BookEditor.Name = "BookEditor"
        Me.BookEditor.Properties.NullText = "كل الدفاتر"
        Me.BookEditor.Properties.DisplayMember = "SheetName"
        Me.BookEditor.Properties.ValueMember = "SheetID"
        Me.BookEditor.Properties.ShowHeader = False
        Me.BookEditor.Properties.ShowFooter = False
        Me.BookEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.BookEditor.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("SheetName", "الدفتر"))
        Me.BookEditor.Properties.Buttons.Clear()
        Me.BookEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph))
        Me.BookEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear))
        Me.BookEditor.ToolTip = "دفاتر الأوامر داخل الدورة؛ فارغ = كل الدفاتر"
        '
        'BranchEditor
        '
        Me.BranchEditor.Name = "BranchEditor"
        Me.BranchEditor.Properties.NullText = "كل الفروع"
        Me.BranchEditor.Properties.DisplayMember = "BranchName"
        Me.BranchEditor.Properties.ValueMember = "BranchID"
        Me.BranchEditor.Properties.ShowHeader = False
        Me.BranchEditor.Properties.ShowFooter = False
        Me.BranchEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.BranchEditor.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("BranchName", "الفرع"))
        Me.BranchEditor.Properties.Buttons.Clear()
        Me.BranchEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph))
        Me.BranchEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear))
        Me.BranchEditor.ToolTip = "فارغ = كل الفروع"
        '
        'FromDate
        '
        Me.FromDate.Name = "FromDate"
        Me.FromDate.ToolTip = "تاريخ الأمر من"
        Me.FromDate.Properties.Buttons.Clear()
        Me.FromDate.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph))
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.Clear()
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph))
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
        Me.ToDate.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph))
        Me.ToDate.Properties.CalendarTimeProperties.Buttons.Clear()
        Me.ToDate.Properties.CalendarTimeProperties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph))
        Me.ToDate.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.ToDate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ToDate.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.ToDate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        '
        'StateEditor
        '
        Me.StateEditor.Name = "StateEditor"
        Me.StateEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.StateEditor.Properties.Buttons.Clear()
        Me.StateEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph))
        Me.StateEditor.Properties.Items.AddRange(New Object() {"الكل", "مسودة", "مؤكَّد", "مغلق", "ملغى"})
        Me.StateEditor.ToolTip = "حالة الأمر"
        '
        'LateOnly
        '
        Me.LateOnly.Name = "LateOnly"
        Me.LateOnly.Properties.Caption = "المتأخرة فقط"
        Me.LateOnly.ToolTip = "أوامر مؤكدة لم يكتمل استلامها أو تسليمها ومضى تاريخها المتوقع"
        ConfigureScopeEditor(Me.SideEditor)
        ConfigureScopeEditor(Me.BookEditor)
        ConfigureScopeEditor(Me.BranchEditor)
        ConfigureScopeEditor(Me.FromDate)
        ConfigureScopeEditor(Me.ToDate)
        ConfigureScopeEditor(Me.StateEditor)
        Me.LateOnly.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LateOnly.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LateOnly.Properties.AutoHeight = False
        Me.ScopeTable.Controls.Add(Me.SideCaption, 0, 0)
        Me.ScopeTable.Controls.Add(Me.BookCaption, 1, 0)
        Me.ScopeTable.Controls.Add(Me.BranchCaption, 2, 0)
        Me.ScopeTable.Controls.Add(Me.FromCaption, 3, 0)
        Me.ScopeTable.Controls.Add(Me.ToCaption, 4, 0)
        Me.ScopeTable.Controls.Add(Me.StateCaption, 5, 0)
        Me.ScopeTable.Controls.Add(Me.LateCaption, 6, 0)
        Me.ScopeTable.Controls.Add(Me.SideEditor, 0, 1)
        Me.ScopeTable.Controls.Add(Me.BookEditor, 1, 1)
        Me.ScopeTable.Controls.Add(Me.BranchEditor, 2, 1)
        Me.ScopeTable.Controls.Add(Me.FromDate, 3, 1)
        Me.ScopeTable.Controls.Add(Me.ToDate, 4, 1)
        Me.ScopeTable.Controls.Add(Me.StateEditor, 5, 1)
        Me.ScopeTable.Controls.Add(Me.LateOnly, 6, 1)
        Me.ScopeGroup.Controls.Add(Me.ScopeTable)
        '
        'OrdersGrid
        '
        Me.OrdersGrid.Name = "OrdersGrid"
        Me.OrdersGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OrdersGrid.Margin = New System.Windows.Forms.Padding(0, 4, 0, 0)
        Me.OrdersGrid.MainView = Me.OrdersView
        Me.OrdersGrid.ViewCollection.Add(Me.OrdersView)
        Me.OrdersGrid.LevelTree.Nodes.AddRange(New DevExpress.XtraGrid.GridLevelNode() {Me.GridViewLevel1})
        Me.GridViewLevel1.LevelTemplate = Me.LinesView
        Me.GridViewLevel1.RelationName = "Lines"
        Me.OrdersGrid.ViewCollection.Add(Me.LinesView)
        '
        'OrdersView
        '
        Me.OrdersView.Name = "OrdersView"
        Me.OrdersView.GridControl = Me.OrdersGrid
        Me.OrdersView.OptionsBehavior.Editable = False
        Me.OrdersView.OptionsView.ShowGroupPanel = False
        Me.OrdersView.OptionsView.ShowIndicator = False
        Me.OrdersView.OptionsView.ColumnAutoWidth = True
        Me.OrdersView.OptionsView.ShowFooter = True
        Me.OrdersView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.OrdersView.OptionsCustomization.AllowGroup = False
        Me.OrdersView.OptionsDetail.EnableMasterViewMode = True
        Me.OrdersView.OptionsDetail.ShowDetailTabs = False
        Me.OrdersView.OptionsDetail.AllowExpandEmptyDetails = False
        Me.OrdersView.OptionsFind.AlwaysVisible = True
        Me.OrdersView.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.OrdersView.OptionsFind.FindNullPrompt = "ابحث بالرقم أو المورد أو العميل..."
        Me.OrdersView.OptionsFind.ShowFindButton = False
        Me.OrdersView.OptionsFind.FindFilterColumns = "DocumentNo;PartyName;SheetName"
        Me.OrdersView.RowHeight = 26
        ConfigureColumn(Me.colDocumentNo, "colDocumentNo", "DocumentNo", "الرقم", 0, 80, 70)
        ConfigureColumn(Me.colSheetName, "colSheetName", "SheetName", "الدفتر", 1, 130, 100)
        ConfigureColumn(Me.colPartyName, "colPartyName", "PartyName", "المورد / العميل", 2, 190, 140)
        ConfigureColumn(Me.colDocumentDate, "colDocumentDate", "DocumentDate", "التاريخ", 3, 95, 90)
        ConfigureColumn(Me.colExpectedDate, "colExpectedDate", "ExpectedDate", "التاريخ المتوقع", 4, 105, 95)
        ConfigureColumn(Me.colOrderedValue, "colOrderedValue", "OrderedValue", "قيمة المطلوب", 5, 105, 95)
        ConfigureColumn(Me.colFulfilledValue, "colFulfilledValue", "FulfilledValue", "قيمة المستلَم", 6, 105, 95)
        ConfigureColumn(Me.colBilledValue, "colBilledValue", "BilledValue", "قيمة المفوتر", 7, 105, 95)
        ConfigureColumn(Me.colRemainingValue, "colRemainingValue", "RemainingValue", "قيمة المتبقي", 8, 105, 95)
        ConfigureColumn(Me.colFulfilCaption, "colFulfilCaption", "FulfilCaption", "الاستلام / التسليم", 9, 125, 110)
        ConfigureColumn(Me.colBillCaption, "colBillCaption", "BillCaption", "حالة الفوترة", 10, 95, 85)
        ConfigureColumn(Me.colStateCaption, "colStateCaption", "StateCaption", "حالة الأمر", 11, 85, 80)
        ConfigureColumn(Me.colOrderedQty, "colOrderedQty", "OrderedQty", "المطلوبة", 12, 85, 65)
        ConfigureColumn(Me.colFulfilledQty, "colFulfilledQty", "FulfilledQty", "المنفَّذة", 13, 85, 65)
        ConfigureColumn(Me.colBilledQty, "colBilledQty", "BilledQty", "المفوترة", 14, 85, 65)
        ConfigureColumn(Me.colRemainingQty, "colRemainingQty", "RemainingQty", "المتبقية", 15, 85, 65)
        ConfigureColumn(Me.colDifferenceQty, "colDifferenceQty", "DifferenceQty", "الفرق", 16, 85, 65)
        ConfigureColumn(Me.colCompletionPercent, "colCompletionPercent", "CompletionPercent", "نسبة الإنجاز %", 17, 90, 70)
        ConfigureColumn(Me.colLineCount, "colLineCount", "LineCount", "عدد السطور", 18, 75, 60)
        ConfigureColumn(Me.colLateDays, "colLateDays", "LateDays", "أيام التأخير", 19, 85, 70)
        Me.colOrderedQty.Visible = False
        Me.colFulfilledQty.Visible = False
        Me.colBilledQty.Visible = False
        Me.colLineCount.Visible = False
        Me.colLateDays.Visible = False
        ConfigureNumber(Me.colOrderedQty)
        ConfigureNumber(Me.colFulfilledQty)
        ConfigureNumber(Me.colBilledQty)
        ConfigureNumber(Me.colRemainingQty)
        ConfigureAmount(Me.colDifferenceQty)
        ConfigureNumber(Me.colCompletionPercent)
        Me.colCompletionPercent.DisplayFormat.FormatString = "n1"
        ConfigureNumber(Me.colLineCount)
        ConfigureNumber(Me.colLateDays)
        Me.colDocumentDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colDocumentDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.colExpectedDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colExpectedDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        ConfigureAmount(Me.colOrderedValue)
        ConfigureAmount(Me.colFulfilledValue)
        ConfigureAmount(Me.colBilledValue)
        ConfigureAmount(Me.colRemainingValue)
        Me.colDocumentNo.Summary.Add(DevExpress.Data.SummaryItemType.Count, "DocumentNo", "العدد: {0:n0}")
        Me.OrdersView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colDocumentNo, Me.colSheetName, Me.colPartyName, Me.colDocumentDate, Me.colExpectedDate, Me.colOrderedValue, Me.colFulfilledValue, Me.colBilledValue, Me.colRemainingValue, Me.colFulfilCaption, Me.colBillCaption, Me.colStateCaption, Me.colOrderedQty, Me.colFulfilledQty, Me.colBilledQty, Me.colRemainingQty, Me.colDifferenceQty, Me.colCompletionPercent, Me.colLineCount, Me.colLateDays})
        Me.OrdersView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.OrdersView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.OrdersView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.OrdersView.Appearance.Row.Options.UseTextOptions = True
        Me.OrdersView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.OrdersView.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.OrdersView.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.OrdersView.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.OrdersView.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'LinesView
        '
        Me.LinesView.Name = "LinesView"
        Me.LinesView.GridControl = Me.OrdersGrid
        Me.LinesView.OptionsBehavior.Editable = False
        Me.LinesView.OptionsView.ShowGroupPanel = False
        Me.LinesView.OptionsView.ShowIndicator = False
        Me.LinesView.OptionsView.ColumnAutoWidth = True
        Me.LinesView.OptionsView.ShowFooter = True
        Me.LinesView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.LinesView.OptionsCustomization.AllowGroup = False
        Me.LinesView.OptionsPrint.PrintFooter = False
        ConfigureColumn(Me.colLineItemName, "colLineItemName", "ItemName", "الصنف", 0, 170, 100)
        ConfigureColumn(Me.colLineUnitName, "colLineUnitName", "UnitName", "الوحدة", 1, 65, 50)
        ConfigureColumn(Me.colLineStoreName, "colLineStoreName", "StoreName", "المخزن", 2, 90, 70)
        ConfigureColumn(Me.colLineExpectedDate, "colLineExpectedDate", "ExpectedDate", "التاريخ المتوقع", 3, 95, 85)
        ConfigureColumn(Me.colLineOrdered, "colLineOrdered", "Ordered", "المطلوبة", 4, 80, 60)
        ConfigureColumn(Me.colLineFulfilled, "colLineFulfilled", "Fulfilled", "المنفَّذة", 5, 85, 60)
        ConfigureColumn(Me.colLineFulfilPending, "colLineFulfilPending", "FulfilPending", "بانتظار الاعتماد", 6, 100, 70)
        ConfigureColumn(Me.colLineBilled, "colLineBilled", "Billed", "المفوترة", 7, 80, 60)
        ConfigureColumn(Me.colLineRemaining, "colLineRemaining", "Remaining", "المتبقية", 8, 80, 60)
        ConfigureColumn(Me.colLineDifference, "colLineDifference", "Difference", "الفرق", 9, 80, 60)
        ConfigureColumn(Me.colLineDeliveredNotBilled, "colLineDeliveredNotBilled", "DeliveredNotBilled", "المسلّمة غير المفوترة", 10, 115, 75)
        ConfigureColumn(Me.colLineCompletionPercent, "colLineCompletionPercent", "CompletionPercent", "نسبة الإنجاز %", 11, 90, 70)
        ConfigureColumn(Me.colLinePrice, "colLinePrice", "Price", "السعر", 12, 85, 65)
        ConfigureColumn(Me.colLineOrderedValue, "colLineOrderedValue", "OrderedValue", "قيمة المطلوب", 13, 100, 75)
        ConfigureColumn(Me.colLineRemainingValue, "colLineRemainingValue", "RemainingValue", "قيمة المتبقي", 14, 100, 75)
        ConfigureColumn(Me.colLineProduced, "colLineProduced", "Produced", "المنتجة", 15, 80, 60)
        ConfigureColumn(Me.colLineUnderProcess, "colLineUnderProcess", "UnderProcess", "تحت التشغيل", 16, 90, 65)
        ConfigureColumn(Me.colLineInStoreForOrder, "colLineInStoreForOrder", "InStoreForOrder", "بالمخزن للأمر", 17, 100, 70)
        ConfigureColumn(Me.colLineRemainingToProduce, "colLineRemainingToProduce", "RemainingToProduce", "المتبقي للإنتاج", 32, 100, 70)
        ConfigureColumn(Me.colLineOrderedTons, "colLineOrderedTons", "OrderedTons", "أطنان المطلوبة", 18, 95, 75)
        ConfigureColumn(Me.colLineProducedTons, "colLineProducedTons", "ProducedTons", "أطنان المنتجة", 19, 95, 75)
        ConfigureColumn(Me.colLineRemainingTons, "colLineRemainingTons", "RemainingTons", "أطنان المتبقية", 20, 95, 75)
        ConfigureColumn(Me.colLineTotalMasaha, "colLineTotalMasaha", "TotalMasaha", "إجمالي المساحة", 21, 100, 75)
        ConfigureColumn(Me.colLineMetrSar, "colLineMetrSar", "MetrSar", "سعر المتر", 22, 85, 65)
        ConfigureColumn(Me.colLineItemMasaha, "colLineItemMasaha", "ItemMasaha", "المساحة", 23, 80, 65)
        ConfigureColumn(Me.colLineItemKham1Wazn, "colLineItemKham1Wazn", "ItemKham1Wazn", "وزن خام الطبقة الخارجية", 24, 120, 90)
        ConfigureColumn(Me.colLineItemKham2Wazn, "colLineItemKham2Wazn", "ItemKham2Wazn", "وزن خام الطبقة الداخلية", 25, 120, 90)
        ConfigureColumn(Me.colLineItemKham3Wazn, "colLineItemKham3Wazn", "ItemKham3Wazn", "وزن خام الزقزاق", 26, 110, 85)
        ConfigureColumn(Me.colLineItemTadlee, "colLineItemTadlee", "ItemTadlee", "التظليع", 27, 90, 70)
        ConfigureColumn(Me.colLineItemSenf, "colLineItemSenf", "ItemSenf", "صنف المنتج", 28, 100, 75)
        ConfigureColumn(Me.colLineItemAltol, "colLineItemAltol", "ItemAltol", "الطول", 29, 70, 55)
        ConfigureColumn(Me.colLineItemAlard, "colLineItemAlard", "ItemAlard", "العرض", 30, 70, 55)
        ConfigureColumn(Me.colLineItemAlertefa, "colLineItemAlertefa", "ItemAlertefa", "الإرتفاع", 31, 70, 55)
        Me.colLineExpectedDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colLineExpectedDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        ConfigureQuantity(Me.colLineOrdered, "OrderedBase")
        ConfigureQuantity(Me.colLineFulfilled, "FulfilledBase")
        ConfigureQuantity(Me.colLineFulfilPending, "FulfilPendingBase")
        ConfigureQuantity(Me.colLineBilled, "BilledBase")
        ConfigureQuantity(Me.colLineRemaining, "RemainingBase")
        ConfigureQuantity(Me.colLineDifference, "DifferenceBase")
        ConfigureQuantity(Me.colLineDeliveredNotBilled, "DeliveredNotBilledBase")
        ConfigureQuantity(Me.colLineProduced, "ProducedBase")
        ConfigureQuantity(Me.colLineUnderProcess, "UnderProcessBase")
        ConfigureQuantity(Me.colLineInStoreForOrder, "InStoreForOrderBase")
        ConfigureQuantity(Me.colLineRemainingToProduce, "RemainingToProduceBase")
        ConfigureQuantity(Me.colLineOrderedTons, "OrderedTons")
        ConfigureQuantity(Me.colLineProducedTons, "ProducedTons")
        ConfigureQuantity(Me.colLineRemainingTons, "RemainingTons")
        ConfigureQuantity(Me.colLineTotalMasaha, "TotalMasaha")
        ConfigureNumber(Me.colLineCompletionPercent)
        Me.colLineCompletionPercent.DisplayFormat.FormatString = "n1"
        ConfigureNumber(Me.colLinePrice)
        ConfigureNumber(Me.colLineMetrSar)
        ConfigureNumber(Me.colLineItemMasaha)
        ConfigureNumber(Me.colLineItemKham1Wazn)
        ConfigureNumber(Me.colLineItemKham2Wazn)
        ConfigureNumber(Me.colLineItemKham3Wazn)
        ConfigureNumber(Me.colLineItemAltol)
        ConfigureNumber(Me.colLineItemAlard)
        ConfigureNumber(Me.colLineItemAlertefa)
        Me.colLineOrderedValue.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colLineOrderedValue.DisplayFormat.FormatString = "n3"
        Me.colLineOrderedValue.Summary.Add(DevExpress.Data.SummaryItemType.Sum, "OrderedValue", "{0:n3}")
        Me.colLineRemainingValue.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colLineRemainingValue.DisplayFormat.FormatString = "n3"
        Me.colLineRemainingValue.Summary.Add(DevExpress.Data.SummaryItemType.Sum, "RemainingValue", "{0:n3}")
        Me.colLineStoreName.Visible = False
        Me.colLineExpectedDate.Visible = False
        Me.colLineFulfilPending.Visible = False
        Me.colLineDeliveredNotBilled.Visible = False
        Me.colLineOrderedValue.Visible = False
        Me.colLineProduced.Visible = False
        Me.colLineUnderProcess.Visible = False
        Me.colLineInStoreForOrder.Visible = False
        Me.colLineRemainingToProduce.Visible = False
        Me.colLineOrderedTons.Visible = False
        Me.colLineOrderedTons.OptionsColumn.AllowShowHide = False
        Me.colLineProducedTons.Visible = False
        Me.colLineProducedTons.OptionsColumn.AllowShowHide = False
        Me.colLineRemainingTons.Visible = False
        Me.colLineRemainingTons.OptionsColumn.AllowShowHide = False
        Me.colLineTotalMasaha.Visible = False
        Me.colLineTotalMasaha.OptionsColumn.AllowShowHide = False
        Me.colLineMetrSar.Visible = False
        Me.colLineMetrSar.OptionsColumn.AllowShowHide = False
        Me.colLineItemMasaha.Visible = False
        Me.colLineItemMasaha.OptionsColumn.AllowShowHide = False
        Me.colLineItemKham1Wazn.Visible = False
        Me.colLineItemKham1Wazn.OptionsColumn.AllowShowHide = False
        Me.colLineItemKham2Wazn.Visible = False
        Me.colLineItemKham2Wazn.OptionsColumn.AllowShowHide = False
        Me.colLineItemKham3Wazn.Visible = False
        Me.colLineItemKham3Wazn.OptionsColumn.AllowShowHide = False
        Me.colLineItemTadlee.Visible = False
        Me.colLineItemTadlee.OptionsColumn.AllowShowHide = False
        Me.colLineItemSenf.Visible = False
        Me.colLineItemSenf.OptionsColumn.AllowShowHide = False
        Me.colLineItemAltol.Visible = False
        Me.colLineItemAltol.OptionsColumn.AllowShowHide = False
        Me.colLineItemAlard.Visible = False
        Me.colLineItemAlard.OptionsColumn.AllowShowHide = False
        Me.colLineItemAlertefa.Visible = False
        Me.colLineItemAlertefa.OptionsColumn.AllowShowHide = False
        Me.LinesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colLineItemName, Me.colLineUnitName, Me.colLineStoreName, Me.colLineExpectedDate, Me.colLineOrdered, Me.colLineFulfilled, Me.colLineFulfilPending, Me.colLineBilled, Me.colLineRemaining, Me.colLineDifference, Me.colLineDeliveredNotBilled, Me.colLineCompletionPercent, Me.colLinePrice, Me.colLineOrderedValue, Me.colLineRemainingValue, Me.colLineProduced, Me.colLineUnderProcess, Me.colLineInStoreForOrder, Me.colLineRemainingToProduce, Me.colLineOrderedTons, Me.colLineProducedTons, Me.colLineRemainingTons, Me.colLineTotalMasaha, Me.colLineMetrSar, Me.colLineItemMasaha, Me.colLineItemKham1Wazn, Me.colLineItemKham2Wazn, Me.colLineItemKham3Wazn, Me.colLineItemTadlee, Me.colLineItemSenf, Me.colLineItemAltol, Me.colLineItemAlard, Me.colLineItemAlertefa})
        Me.LinesView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.LinesView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LinesView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LinesView.Appearance.Row.Options.UseTextOptions = True
        Me.LinesView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LinesView.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LinesView.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.LinesView.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LinesView.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'QuickFilters
        '
        Me.QuickFilters.Name = "QuickFilters"
        Me.QuickFilters.Dock = System.Windows.Forms.DockStyle.Top
        Me.QuickFilters.Height = 40
        Me.QuickFilters.Padding = New System.Windows.Forms.Padding(2, 4, 2, 2)
        Me.QuickFilters.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.QuickFilters.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.QuickFilters.WrapContents = False
        '
        'QuickCaption
        '
        Me.QuickCaption.Name = "QuickCaption"
        Me.QuickCaption.Text = "عرض سريع :"
        Me.QuickCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.QuickCaption.Size = New System.Drawing.Size(78, 32)
        Me.QuickCaption.Margin = New System.Windows.Forms.Padding(2, 0, 4, 0)
        Me.QuickCaption.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.QuickCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.QuickCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.QuickCaption.Appearance.Options.UseTextOptions = True
        ConfigureChip(Me.ChipAll, "ChipAll", "الكل", "كل الأوامر المحمّلة للنطاق", "ChipAllSvg", resources)
        ConfigureChip(Me.ChipFulfilWaiting, "ChipFulfilWaiting", "بانتظار التنفيذ", "أوامر مؤكدة لم يكتمل استلامها أو تسليمها", "ChipFulfilWaitingSvg", resources)
        ConfigureChip(Me.ChipFulfilPartial, "ChipFulfilPartial", "منفَّذ جزئيًا", "أوامر استُلم أو سُلّم جزء من كمياتها", "ChipFulfilPartialSvg", resources)
        ConfigureChip(Me.ChipFulfilDone, "ChipFulfilDone", "منفَّذ بالكامل", "أوامر اكتمل استلامها أو تسليمها", "ChipFulfilDoneSvg", resources)
        ConfigureChip(Me.ChipBillWaiting, "ChipBillWaiting", "بانتظار الفوترة", "أوامر استُلم أو سُلّم منها ما لم يُفوتر بعد", "ChipBillWaitingSvg", resources)
        ConfigureChip(Me.ChipBillDone, "ChipBillDone", "مفوتر بالكامل", "أوامر فُوترت كل كمياتها", "ChipBillDoneSvg", resources)
        Me.ChipAll.Checked = True
        Me.QuickFilters.Controls.Add(Me.QuickCaption)
        Me.QuickFilters.Controls.Add(Me.ChipAll)
        Me.QuickFilters.Controls.Add(Me.ChipFulfilWaiting)
        Me.QuickFilters.Controls.Add(Me.ChipFulfilPartial)
        Me.QuickFilters.Controls.Add(Me.ChipFulfilDone)
        Me.QuickFilters.Controls.Add(Me.ChipBillWaiting)
        Me.QuickFilters.Controls.Add(Me.ChipBillDone)
        Me.Body.Controls.Add(Me.OrdersGrid)
        Me.Body.Controls.Add(Me.QuickFilters)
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
        ConfigureCommand(Me.BtnShow, "BtnShow", "عرض", "تحميل الأوامر للنطاق المحدد (F11)", "FindSvg", resources, 110)
        ConfigureCommand(Me.BtnOpen, "BtnOpen", "فتح الأمر", "فتح الأمر المحدد (أو النقر المزدوج)؛ النقر الأيمن يفتح مستنداته المرتبطة", "OpenSvg", resources, 110)
        ConfigureCommand(Me.BtnExpand, "BtnExpand", "توسيع الكل", "فتح تفاصيل سطور كل الأوامر المعروضة أو طيّها", "DetailedSvg", resources, 110)
        ConfigureCommand(Me.BtnTemplates, "BtnTemplates", "القوالب", "حفظ تصميم العرض وتفاصيله كقالب باسم واحد وتحميله لاحقًا", "TemplatesSvg", resources, 110)
        ConfigureCommand(Me.BtnExcel, "BtnExcel", "تصدير Excel", "تصدير الشبكة إلى Excel (مع تفاصيل السطور عند توسيع أي أمر)", "ExcelSvg", resources, 110)
        ConfigureCommand(Me.BtnPrint, "BtnPrint", "طباعة", "معاينة وطباعة الشبكة (مع تفاصيل السطور عند توسيع أي أمر)", "PrintSvg", resources, 110)
        ConfigureCommand(Me.BtnClose, "BtnClose", "إغلاق", "إغلاق النافذة", "CloseSvg", resources, 110)
        Me.Commands.Controls.Add(Me.BtnShow)
        Me.Commands.Controls.Add(Me.BtnOpen)
        Me.Commands.Controls.Add(Me.BtnExpand)
        Me.Commands.Controls.Add(Me.BtnTemplates)
        Me.Commands.Controls.Add(Me.BtnExcel)
        Me.Commands.Controls.Add(Me.BtnPrint)
        Me.Commands.Controls.Add(Me.BtnClose)
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "حدد النطاق ثم اضغط «عرض»."
        '
        'FrmOrderTracking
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
        Me.Name = "FrmOrderTracking"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "الفواتير"
        Me.Text = "المشتريات والمبيعات | متابعة الأوامر"
        CType(Me.OrdersView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LinesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OrdersGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LateOnly.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StateEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BookEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SideEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ScopeTable.ResumeLayout(False)
        CType(Me.ScopeGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ScopeGroup.ResumeLayout(False)
        Me.QuickFilters.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
