Imports System.IO
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base

Partial Class FrmItemJardMemo
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmItemJardMemo))
        Me.LblTitel = New DevExpress.XtraEditors.LabelControl()
        Me.ClassificationEditor = New VelratoDocumentClassificationEditor()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.MemoGroup = New DevExpress.XtraEditors.GroupControl()
        Me.MemoEditors = New System.Windows.Forms.TableLayoutPanel()
        Me.LblSheet = New DevExpress.XtraEditors.LabelControl()
        Me.SheetName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblStore = New DevExpress.XtraEditors.LabelControl()
        Me.StoreName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblTreeCost = New DevExpress.XtraEditors.LabelControl()
        Me.TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblSession = New DevExpress.XtraEditors.LabelControl()
        Me.SessionCell = New System.Windows.Forms.TableLayoutPanel()
        Me.SessionID = New DevExpress.XtraEditors.ButtonEdit()
        Me.BtnSearchSession = New DevExpress.XtraEditors.SimpleButton()
        Me.LblSessionStatus = New DevExpress.XtraEditors.LabelControl()
        Me.SessionStatusName = New DevExpress.XtraEditors.TextEdit()
        Me.LblSessionDate = New DevExpress.XtraEditors.LabelControl()
        Me.SessionDate = New DevExpress.XtraEditors.TextEdit()
        Me.CountGroup = New DevExpress.XtraEditors.GroupControl()
        Me.CountEditors = New System.Windows.Forms.TableLayoutPanel()
        Me.LblBarcode = New DevExpress.XtraEditors.LabelControl()
        Me.BarcodeCell = New System.Windows.Forms.TableLayoutPanel()
        Me.Txt_Barcode = New DevExpress.XtraEditors.TextEdit()
        Me.BtnSearchItem = New DevExpress.XtraEditors.SimpleButton()
        Me.LblUnit = New DevExpress.XtraEditors.LabelControl()
        Me.UnitName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblSlahia = New DevExpress.XtraEditors.LabelControl()
        Me.SlahiaDate = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblQty = New DevExpress.XtraEditors.LabelControl()
        Me.QtyCell = New System.Windows.Forms.TableLayoutPanel()
        Me.PhysicalKmia = New DevExpress.XtraEditors.TextEdit()
        Me.BtnSaveLine = New DevExpress.XtraEditors.SimpleButton()
        Me.LblScanMode = New DevExpress.XtraEditors.LabelControl()
        Me.ScanMode = New DevExpress.XtraEditors.RadioGroup()
        Me.LblItemName = New DevExpress.XtraEditors.LabelControl()
        Me.ItemName = New DevExpress.XtraEditors.TextEdit()
        Me.LblItemCategory = New DevExpress.XtraEditors.LabelControl()
        Me.ItemCategory = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblItemAlwasf = New DevExpress.XtraEditors.LabelControl()
        Me.ItemAlwasf = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblItemCost = New DevExpress.XtraEditors.LabelControl()
        Me.ItemCost = New DevExpress.XtraEditors.TextEdit()
        Me.LblItemMelsavel = New DevExpress.XtraEditors.LabelControl()
        Me.ItemMelsavel = New DevExpress.XtraEditors.TextEdit()
        Me.FilterBar = New System.Windows.Forms.TableLayoutPanel()
        Me.FilterCaption = New DevExpress.XtraEditors.LabelControl()
        Me.FilterAll = New DevExpress.XtraEditors.CheckButton()
        Me.FilterUncounted = New DevExpress.XtraEditors.CheckButton()
        Me.FilterCounted = New DevExpress.XtraEditors.CheckButton()
        Me.FilterShortage = New DevExpress.XtraEditors.CheckButton()
        Me.FilterSurplus = New DevExpress.XtraEditors.CheckButton()
        Me.FilterMatched = New DevExpress.XtraEditors.CheckButton()
        Me.FilterMoved = New DevExpress.XtraEditors.CheckButton()
        Me.BtnRefreshDiff = New DevExpress.XtraEditors.SimpleButton()
        Me.JardItemCategoryFilter = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.JardItemFilterGroup = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.JardItemFilterClassification = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.RepoQuantity = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.colItemCode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_ItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSlahiaDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBookUnit = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_PhysicalKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDiffUnit = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_ItemCost = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDiffValue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCountStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSaveState = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCategory = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemFilterGroup = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemFilterClassification = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCurrentStoreMelsavel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMovementAfterCount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSourceKind = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCountDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FooterBar = New System.Windows.Forms.TableLayoutPanel()
        Me.ProgressLabel = New DevExpress.XtraEditors.LabelControl()
        Me.CountProgress = New DevExpress.XtraEditors.ProgressBarControl()
        Me.ShortageLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SurplusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.NetLabel = New DevExpress.XtraEditors.LabelControl()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCreateBook = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOpenSession = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.DropDownButton()
        Me.BtnPasteExcel = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAutoFill = New DevExpress.XtraEditors.DropDownButton()
        Me.BtnDeleteLine = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnValueAudit = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCancelSession = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRestoreSession = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnApprove = New DevExpress.XtraEditors.SimpleButton()
        Me.PrintMenu = New DevExpress.Utils.Menu.DXPopupMenu(CType(Nothing, DevExpress.Utils.DPI.ScaleHelper))
        Me.PrintMemoItem = New DevExpress.Utils.Menu.DXMenuItem()
        Me.PrintSheetItem = New DevExpress.Utils.Menu.DXMenuItem()
        Me.PrintGroupItem = New DevExpress.Utils.Menu.DXMenuCheckItem()
        Me.AutoFillMenu = New DevExpress.Utils.Menu.DXPopupMenu(CType(Nothing, DevExpress.Utils.DPI.ScaleHelper))
        Me.AutoUncountedItem = New DevExpress.Utils.Menu.DXMenuItem()
        Me.AutoNegativeItem = New DevExpress.Utils.Menu.DXMenuItem()
        Me.AutoZeroItem = New DevExpress.Utils.Menu.DXMenuItem()
        Me.BtnAutoUncounted = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAutoNegative = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAutoZero = New DevExpress.XtraEditors.SimpleButton()
        Me.SaveStatus = New SilaSaveStatusBar()
        Me.HiddenFields = New System.Windows.Forms.Panel()
        Me.SheetID = New DevExpress.XtraEditors.TextEdit()
        Me.StoreID = New DevExpress.XtraEditors.TextEdit()
        Me.TreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.ItemID = New DevExpress.XtraEditors.TextEdit()
        Me.UnitID = New DevExpress.XtraEditors.TextEdit()
        Me.UnitKmia = New DevExpress.XtraEditors.TextEdit()
        Me.DocumentInfo = New DevExpress.XtraEditors.TextEdit()
        Me.ShiftID = New DevExpress.XtraEditors.LabelControl()
        Me.DeletedDocumentLable = New DevExpress.XtraEditors.SimpleButton()
        Me.SaveTimer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.MemoGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MemoGroup.SuspendLayout()
        Me.MemoEditors.SuspendLayout()
        CType(Me.SheetName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SessionCell.SuspendLayout()
        CType(Me.SessionID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SessionStatusName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SessionDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CountGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CountGroup.SuspendLayout()
        Me.CountEditors.SuspendLayout()
        Me.BarcodeCell.SuspendLayout()
        CType(Me.Txt_Barcode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UnitName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SlahiaDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.QtyCell.SuspendLayout()
        CType(Me.PhysicalKmia.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ScanMode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemCategory.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemAlwasf.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemMelsavel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FilterBar.SuspendLayout()
        CType(Me.JardItemCategoryFilter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.JardItemFilterGroup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.JardItemFilterClassification.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepoQuantity, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FooterBar.SuspendLayout()
        CType(Me.CountProgress.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Commands.SuspendLayout()
        Me.HiddenFields.SuspendLayout()
        CType(Me.SheetID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StoreID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UnitID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UnitKmia.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocumentInfo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.SuspendLayout()
        '
        'LblTitel
        '
        Me.LblTitel.Name = "LblTitel"
        Me.LblTitel.Dock = DockStyle.Top
        Me.LblTitel.AutoSizeMode = LabelAutoSizeMode.None
        Me.LblTitel.Height = 34
        Me.LblTitel.Padding = New Padding(10, 6, 44, 0)
        Me.LblTitel.Appearance.Font = New Font("Segoe UI", 11.0!, FontStyle.Bold)
        Me.LblTitel.Appearance.Options.UseFont = True
        Me.LblTitel.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.LblTitel.Appearance.Options.UseTextOptions = True
        Me.LblTitel.Cursor = Cursors.Hand
        Me.LblTitel.Text = "مذكرة الجرد"
        Me.LblTitel.ToolTip = "انقر مرتين لاختيار دفتر مذكرة جرد آخر"
        Me.LblTitel.TabIndex = 0
        '
        'ClassificationEditor
        '
        Me.ClassificationEditor.Name = "ClassificationEditor"
        Me.ClassificationEditor.Dock = DockStyle.Right
        Me.ClassificationEditor.Size = New Size(30, 28)
        Me.ClassificationEditor.Visible = False
        '
        'LblTitel
        '
        Me.LblTitel.Controls.Add(Me.ClassificationEditor)
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = DockStyle.Top
        Me.DescriptionLabel.AutoSizeMode = LabelAutoSizeMode.None
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New Padding(10, 0, 10, 4)
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "امسح الباركود أو اكتب الكمية في عمود «المعدود»؛ كل كمية تُحفظ وحدها، ولا يتغير المخزون حتى «ترحيل»."
        Me.DescriptionLabel.TabIndex = 1
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = DockStyle.Fill
        Me.Body.Padding = New Padding(6, 2, 6, 2)
        Me.Body.TabIndex = 2
        '
        'MemoGroup
        '
        Me.MemoGroup.Name = "MemoGroup"
        Me.MemoGroup.Text = "بيانات المذكرة"
        Me.MemoGroup.Dock = DockStyle.Top
        Me.MemoGroup.Height = 72
        Me.MemoGroup.AppearanceCaption.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        Me.MemoGroup.AppearanceCaption.Options.UseFont = True
        Me.MemoGroup.TabIndex = 0
        '
        'MemoEditors
        '
        Me.MemoEditors.Name = "MemoEditors"
        Me.MemoEditors.Dock = DockStyle.Fill
        Me.MemoEditors.Padding = New Padding(2, 0, 2, 0)
        Me.MemoEditors.ColumnCount = 12
        Me.MemoEditors.RowCount = 2
        Me.MemoEditors.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 120.0!))
        Me.MemoEditors.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 17.0!))
        Me.MemoEditors.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 64.0!))
        Me.MemoEditors.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 17.0!))
        Me.MemoEditors.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 92.0!))
        Me.MemoEditors.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 15.0!))
        Me.MemoEditors.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 88.0!))
        Me.MemoEditors.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 18.0!))
        Me.MemoEditors.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 112.0!))
        Me.MemoEditors.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 15.0!))
        Me.MemoEditors.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 86.0!))
        Me.MemoEditors.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 18.0!))
        Me.MemoEditors.RowStyles.Add(New RowStyle(SizeType.Absolute, 34.0!))
        Me.MemoEditors.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        Me.MemoEditors.TabIndex = 0
        '
        'LblSheet
        '
        Me.LblSheet.Name = "LblSheet"
        Me.LblSheet.AutoSizeMode = LabelAutoSizeMode.None
        Me.LblSheet.Margin = New Padding(3, 4, 3, 4)
        Me.LblSheet.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.LblSheet.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.LblSheet.Appearance.Options.UseTextOptions = True
        Me.LblSheet.Text = "الدفتر :"
        '
        'SheetName
        '
        Me.SheetName.Name = "SheetName"
        Me.SheetName.Size = New Size(120, 26)
        Me.SheetName.Margin = New Padding(3, 4, 3, 4)
        Me.SheetName.Properties.AutoHeight = False
        Me.SheetName.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        Me.SheetName.Properties.Appearance.Options.UseTextOptions = True
        Me.SheetName.Properties.Buttons.Clear()
        Me.SheetName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SheetName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SheetName.ToolTip = "دفتر المذكرة؛ للاختيار من دفتر آخر اضغط السهم"
        Me.SheetName.TabIndex = 0
        '
        'LblStore
        '
        Me.LblStore.Name = "LblStore"
        Me.LblStore.AutoSizeMode = LabelAutoSizeMode.None
        Me.LblStore.Dock = DockStyle.Fill
        Me.LblStore.Margin = New Padding(3, 4, 3, 4)
        Me.LblStore.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.LblStore.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.LblStore.Appearance.Options.UseTextOptions = True
        Me.LblStore.Text = "المخزن :"
        '
        'StoreName
        '
        Me.StoreName.Name = "StoreName"
        Me.StoreName.Dock = DockStyle.Fill
        Me.StoreName.Margin = New Padding(3, 4, 3, 4)
        Me.StoreName.Properties.AutoHeight = False
        Me.StoreName.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        Me.StoreName.Properties.Appearance.Options.UseTextOptions = True
        Me.StoreName.Properties.Buttons.Clear()
        Me.StoreName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.StoreName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.StoreName.ToolTip = "مخزن الجرد"
        Me.StoreName.TabIndex = 1
        '
        'LblTreeCost
        '
        Me.LblTreeCost.Name = "LblTreeCost"
        Me.LblTreeCost.AutoSizeMode = LabelAutoSizeMode.None
        Me.LblTreeCost.Dock = DockStyle.Fill
        Me.LblTreeCost.Margin = New Padding(3, 4, 3, 4)
        Me.LblTreeCost.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.LblTreeCost.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.LblTreeCost.Appearance.Options.UseTextOptions = True
        Me.LblTreeCost.Text = "مركز التكلفة :"
        '
        'TreeCostName
        '
        Me.TreeCostName.Name = "TreeCostName"
        Me.TreeCostName.Dock = DockStyle.Fill
        Me.TreeCostName.Margin = New Padding(3, 4, 3, 4)
        Me.TreeCostName.Properties.AutoHeight = False
        Me.TreeCostName.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        Me.TreeCostName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeCostName.Properties.Buttons.Clear()
        Me.TreeCostName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeCostName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeCostName.ToolTip = "مركز التكلفة"
        Me.TreeCostName.TabIndex = 2
        '
        'LblSession
        '
        Me.LblSession.Name = "LblSession"
        Me.LblSession.AutoSizeMode = LabelAutoSizeMode.None
        Me.LblSession.Dock = DockStyle.Fill
        Me.LblSession.Margin = New Padding(3, 4, 3, 4)
        Me.LblSession.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.LblSession.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.LblSession.Appearance.Options.UseTextOptions = True
        Me.LblSession.Text = "رقم المذكرة :"
        '
        'SessionCell
        '
        Me.SessionCell.Name = "SessionCell"
        Me.SessionCell.Dock = DockStyle.Fill
        Me.SessionCell.Margin = New Padding(0)
        Me.SessionCell.ColumnCount = 2
        Me.SessionCell.RowCount = 1
        Me.SessionCell.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.SessionCell.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 28.0!))
        Me.SessionCell.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        Me.SessionCell.TabIndex = 3
        '
        'SessionID
        '
        Me.SessionID.Name = "SessionID"
        Me.SessionID.Dock = DockStyle.Fill
        Me.SessionID.Margin = New Padding(3, 4, 1, 4)
        Me.SessionID.Properties.AutoHeight = False
        Me.SessionID.Properties.ReadOnly = True
        Me.SessionID.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        Me.SessionID.Properties.Appearance.Options.UseTextOptions = True
        Me.SessionID.Properties.Buttons.Clear()
        Dim sessionPrevButton As New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)
        sessionPrevButton.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrev.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        sessionPrevButton.ImageOptions.SvgImageSize = New Size(14, 14)
        sessionPrevButton.ToolTip = "المذكرة السابقة (F5)"
        sessionPrevButton.Tag = "Prev"
        sessionPrevButton.IsLeft = True
        Dim sessionNextButton As New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)
        sessionNextButton.ImageOptions.SvgImage = CType(resources.GetObject("BtnNext.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        sessionNextButton.ImageOptions.SvgImageSize = New Size(14, 14)
        sessionNextButton.ToolTip = "المذكرة التالية (F4)"
        sessionNextButton.Tag = "Next"
        sessionNextButton.IsLeft = False
        Me.SessionID.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {sessionPrevButton, sessionNextButton})
        Me.SessionID.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.SessionID.Properties.Mask.EditMask = "\d{0,12}"
        Me.SessionID.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.SessionID.Properties.NullValuePrompt = "جديدة"
        Me.SessionID.Properties.NullValuePromptShowForEmptyValue = True
        Me.SessionID.ToolTip = "رقم المذكرة؛ انقر مرتين لفتح مذكرة برقمها"
        Me.SessionID.TabStop = False
        Me.SessionID.TabIndex = 3
        '
        'BtnSearchSession
        '
        Me.BtnSearchSession.Name = "BtnSearchSession"
        Me.BtnSearchSession.Dock = DockStyle.Fill
        Me.BtnSearchSession.Margin = New Padding(1, 4, 3, 4)
        Me.BtnSearchSession.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSearchSession.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSearchSession.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("SearchSvg"))))
        Me.BtnSearchSession.ImageOptions.SvgImageSize = New Size(16, 16)
        Me.BtnSearchSession.ToolTip = "البحث عن مذكرات الجرد (F3)"
        Me.BtnSearchSession.TabStop = False
        '
        'SessionCell
        '
        Me.SessionCell.Controls.Add(Me.SessionID, 0, 0)
        Me.SessionCell.Controls.Add(Me.BtnSearchSession, 1, 0)
        '
        'LblSessionStatus
        '
        Me.LblSessionStatus.Name = "LblSessionStatus"
        Me.LblSessionStatus.AutoSizeMode = LabelAutoSizeMode.None
        Me.LblSessionStatus.Margin = New Padding(3, 4, 3, 4)
        Me.LblSessionStatus.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.LblSessionStatus.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.LblSessionStatus.Appearance.Options.UseTextOptions = True
        Me.LblSessionStatus.Text = "الحالة :"
        '
        'SessionStatusName
        '
        Me.SessionStatusName.Name = "SessionStatusName"
        Me.SessionStatusName.Size = New Size(120, 26)
        Me.SessionStatusName.Margin = New Padding(3, 4, 3, 4)
        Me.SessionStatusName.Properties.AutoHeight = False
        Me.SessionStatusName.Properties.ReadOnly = True
        Me.SessionStatusName.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        Me.SessionStatusName.Properties.Appearance.Options.UseTextOptions = True
        Me.SessionStatusName.TabStop = False
        Me.SessionStatusName.TabIndex = 4
        '
        'LblSessionDate
        '
        Me.LblSessionDate.Name = "LblSessionDate"
        Me.LblSessionDate.AutoSizeMode = LabelAutoSizeMode.None
        Me.LblSessionDate.Dock = DockStyle.Fill
        Me.LblSessionDate.Margin = New Padding(3, 4, 3, 4)
        Me.LblSessionDate.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.LblSessionDate.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.LblSessionDate.Appearance.Options.UseTextOptions = True
        Me.LblSessionDate.Text = "التاريخ :"
        '
        'SessionDate
        '
        Me.SessionDate.Name = "SessionDate"
        Me.SessionDate.Dock = DockStyle.Fill
        Me.SessionDate.Margin = New Padding(3, 4, 3, 4)
        Me.SessionDate.Properties.AutoHeight = False
        Me.SessionDate.Properties.ReadOnly = True
        Me.SessionDate.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        Me.SessionDate.Properties.Appearance.Options.UseTextOptions = True
        Me.SessionDate.ToolTip = "تاريخ إنشاء المذكرة، وتاريخ ترحيلها بعد الترحيل"
        Me.SessionDate.TabStop = False
        Me.SessionDate.TabIndex = 5
        '
        'MemoEditors
        '
        Me.MemoEditors.Controls.Add(Me.LblSession, 0, 0)
        Me.MemoEditors.Controls.Add(Me.SessionCell, 1, 0)
        Me.MemoEditors.Controls.Add(Me.LblStore, 2, 0)
        Me.MemoEditors.Controls.Add(Me.StoreName, 3, 0)
        Me.MemoEditors.SetColumnSpan(Me.StoreName, 3)
        Me.MemoEditors.Controls.Add(Me.LblTreeCost, 6, 0)
        Me.MemoEditors.Controls.Add(Me.TreeCostName, 7, 0)
        Me.MemoEditors.SetColumnSpan(Me.TreeCostName, 3)
        Me.MemoEditors.Controls.Add(Me.LblSessionDate, 10, 0)
        Me.MemoEditors.Controls.Add(Me.SessionDate, 11, 0)
        '
        'MemoGroup
        '
        Me.MemoGroup.Controls.Add(Me.MemoEditors)
        '
        'CountGroup
        '
        Me.CountGroup.Name = "CountGroup"
        Me.CountGroup.Text = "العدّ السريع"
        Me.CountGroup.Dock = DockStyle.Top
        Me.CountGroup.Height = 72
        Me.CountGroup.AppearanceCaption.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        Me.CountGroup.AppearanceCaption.Options.UseFont = True
        Dim itemDetailsButtonImageOptions As New DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions()
        itemDetailsButtonImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("ItemDetailsSvg"))))
        itemDetailsButtonImageOptions.SvgImageSize = New Size(16, 16)
        Me.CountGroup.CustomHeaderButtons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("بيانات الصنف", True, itemDetailsButtonImageOptions, DevExpress.XtraBars.Docking2010.ButtonStyle.CheckButton, "اسم الصنف وفئته ووصفه وتكلفته، لتعديل بطاقة الصنف مع العدّ", -1, True, Nothing, True, False, True, Nothing, -1)})
        Me.CountGroup.TabIndex = 1
        '
        'CountEditors
        '
        Me.CountEditors.Name = "CountEditors"
        Me.CountEditors.Dock = DockStyle.Fill
        Me.CountEditors.Padding = New Padding(2, 0, 2, 0)
        Me.CountEditors.ColumnCount = 12
        Me.CountEditors.RowCount = 3
        Me.CountEditors.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 120.0!))
        Me.CountEditors.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 17.0!))
        Me.CountEditors.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 64.0!))
        Me.CountEditors.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 17.0!))
        Me.CountEditors.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 92.0!))
        Me.CountEditors.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 15.0!))
        Me.CountEditors.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 88.0!))
        Me.CountEditors.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 18.0!))
        Me.CountEditors.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 112.0!))
        Me.CountEditors.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 15.0!))
        Me.CountEditors.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 86.0!))
        Me.CountEditors.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 18.0!))
        Me.CountEditors.RowStyles.Add(New RowStyle(SizeType.Absolute, 34.0!))
        Me.CountEditors.RowStyles.Add(New RowStyle(SizeType.Absolute, 0.0!))
        Me.CountEditors.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        Me.CountEditors.TabIndex = 0
        '
        'LblBarcode
        '
        Me.LblBarcode.Name = "LblBarcode"
        Me.LblBarcode.AutoSizeMode = LabelAutoSizeMode.None
        Me.LblBarcode.Dock = DockStyle.Fill
        Me.LblBarcode.Margin = New Padding(3, 4, 3, 4)
        Me.LblBarcode.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.LblBarcode.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.LblBarcode.Appearance.Options.UseTextOptions = True
        Me.LblBarcode.Text = "الباركود / الصنف :"
        '
        'BarcodeCell
        '
        Me.BarcodeCell.Name = "BarcodeCell"
        Me.BarcodeCell.Dock = DockStyle.Fill
        Me.BarcodeCell.Margin = New Padding(0)
        Me.BarcodeCell.ColumnCount = 2
        Me.BarcodeCell.RowCount = 1
        Me.BarcodeCell.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.BarcodeCell.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 30.0!))
        Me.BarcodeCell.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        Me.BarcodeCell.TabIndex = 0
        '
        'Txt_Barcode
        '
        Me.Txt_Barcode.Name = "Txt_Barcode"
        Me.Txt_Barcode.Dock = DockStyle.Fill
        Me.Txt_Barcode.Margin = New Padding(3, 4, 1, 4)
        Me.Txt_Barcode.Properties.AutoHeight = False
        Me.Txt_Barcode.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        Me.Txt_Barcode.Properties.Appearance.Options.UseTextOptions = True
        Me.Txt_Barcode.Properties.NullValuePrompt = "امسح الباركود أو اكتب رقم الصنف أو اسمه ثم Enter"
        Me.Txt_Barcode.ToolTip = "Enter فارغًا يفتح بحث الأصناف"
        Me.Txt_Barcode.TabIndex = 0
        '
        'BtnSearchItem
        '
        Me.BtnSearchItem.Name = "BtnSearchItem"
        Me.BtnSearchItem.Dock = DockStyle.Fill
        Me.BtnSearchItem.Margin = New Padding(1, 4, 3, 4)
        Me.BtnSearchItem.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSearchItem.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSearchItem.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("SearchSvg"))))
        Me.BtnSearchItem.ImageOptions.SvgImageSize = New Size(16, 16)
        Me.BtnSearchItem.ToolTip = "بحث الأصناف"
        Me.BtnSearchItem.TabStop = False
        '
        'BarcodeCell
        '
        Me.BarcodeCell.Controls.Add(Me.Txt_Barcode, 0, 0)
        Me.BarcodeCell.Controls.Add(Me.BtnSearchItem, 1, 0)
        '
        'LblUnit
        '
        Me.LblUnit.Name = "LblUnit"
        Me.LblUnit.AutoSizeMode = LabelAutoSizeMode.None
        Me.LblUnit.Dock = DockStyle.Fill
        Me.LblUnit.Margin = New Padding(3, 4, 3, 4)
        Me.LblUnit.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.LblUnit.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.LblUnit.Appearance.Options.UseTextOptions = True
        Me.LblUnit.Text = "الوحدة :"
        '
        'UnitName
        '
        Me.UnitName.Name = "UnitName"
        Me.UnitName.Dock = DockStyle.Fill
        Me.UnitName.Margin = New Padding(3, 4, 3, 4)
        Me.UnitName.Properties.AutoHeight = False
        Me.UnitName.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        Me.UnitName.Properties.Appearance.Options.UseTextOptions = True
        Me.UnitName.Properties.Buttons.Clear()
        Me.UnitName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.UnitName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.UnitName.ToolTip = "الوحدة التي عددت بها"
        Me.UnitName.TabIndex = 1
        '
        'LblSlahia
        '
        Me.LblSlahia.Name = "LblSlahia"
        Me.LblSlahia.AutoSizeMode = LabelAutoSizeMode.None
        Me.LblSlahia.Dock = DockStyle.Fill
        Me.LblSlahia.Margin = New Padding(3, 4, 3, 4)
        Me.LblSlahia.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.LblSlahia.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.LblSlahia.Appearance.Options.UseTextOptions = True
        Me.LblSlahia.Text = "الصلاحية :"
        '
        'SlahiaDate
        '
        Me.SlahiaDate.Name = "SlahiaDate"
        Me.SlahiaDate.Dock = DockStyle.Fill
        Me.SlahiaDate.Margin = New Padding(3, 4, 3, 4)
        Me.SlahiaDate.Properties.AutoHeight = False
        Me.SlahiaDate.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        Me.SlahiaDate.Properties.Appearance.Options.UseTextOptions = True
        Me.SlahiaDate.Properties.Buttons.Clear()
        Me.SlahiaDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus)})
        Me.SlahiaDate.Properties.Buttons(1).ToolTip = "إضافة تاريخ صلاحية جديد"
        Me.SlahiaDate.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SlahiaDate.ToolTip = "تاريخ الصلاحية للصنف المربوط بالصلاحية"
        Me.SlahiaDate.TabIndex = 2
        '
        'LblQty
        '
        Me.LblQty.Name = "LblQty"
        Me.LblQty.AutoSizeMode = LabelAutoSizeMode.None
        Me.LblQty.Dock = DockStyle.Fill
        Me.LblQty.Margin = New Padding(3, 4, 3, 4)
        Me.LblQty.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.LblQty.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.LblQty.Appearance.Options.UseTextOptions = True
        Me.LblQty.Text = "الكمية المعدودة :"
        '
        'QtyCell
        '
        Me.QtyCell.Name = "QtyCell"
        Me.QtyCell.Dock = DockStyle.Fill
        Me.QtyCell.Margin = New Padding(0)
        Me.QtyCell.ColumnCount = 2
        Me.QtyCell.RowCount = 1
        Me.QtyCell.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.QtyCell.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 30.0!))
        Me.QtyCell.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        Me.QtyCell.TabIndex = 3
        '
        'PhysicalKmia
        '
        Me.PhysicalKmia.Name = "PhysicalKmia"
        Me.PhysicalKmia.Dock = DockStyle.Fill
        Me.PhysicalKmia.Margin = New Padding(3, 4, 1, 4)
        Me.PhysicalKmia.Properties.AutoHeight = False
        Me.PhysicalKmia.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        Me.PhysicalKmia.Properties.Appearance.Options.UseTextOptions = True
        Me.PhysicalKmia.ToolTip = "Enter يحفظ السطر ويعيدك إلى الباركود"
        Me.PhysicalKmia.TabIndex = 0
        '
        'BtnSaveLine
        '
        Me.BtnSaveLine.Name = "BtnSaveLine"
        Me.BtnSaveLine.Dock = DockStyle.Fill
        Me.BtnSaveLine.Margin = New Padding(1, 4, 3, 4)
        Me.BtnSaveLine.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSaveLine.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSaveLine.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("SaveLineSvg"))))
        Me.BtnSaveLine.ImageOptions.SvgImageSize = New Size(16, 16)
        Me.BtnSaveLine.ToolTip = "حفظ السطر (F10)"
        Me.BtnSaveLine.TabStop = False
        '
        'QtyCell
        '
        Me.QtyCell.Controls.Add(Me.PhysicalKmia, 0, 0)
        Me.QtyCell.Controls.Add(Me.BtnSaveLine, 1, 0)
        '
        'LblScanMode
        '
        Me.LblScanMode.Name = "LblScanMode"
        Me.LblScanMode.AutoSizeMode = LabelAutoSizeMode.None
        Me.LblScanMode.Dock = DockStyle.Fill
        Me.LblScanMode.Margin = New Padding(3, 4, 3, 4)
        Me.LblScanMode.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.LblScanMode.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.LblScanMode.Appearance.Options.UseTextOptions = True
        Me.LblScanMode.Text = "مع كل مسح :"
        '
        'ScanMode
        '
        Me.ScanMode.Name = "ScanMode"
        Me.ScanMode.Dock = DockStyle.Fill
        Me.ScanMode.Margin = New Padding(3, 4, 3, 4)
        Me.ScanMode.Properties.AutoHeight = False
        Me.ScanMode.Properties.Columns = 2
        Me.ScanMode.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(0, "استبدال"), New DevExpress.XtraEditors.Controls.RadioGroupItem(1, "إضافة +1")})
        Me.ScanMode.ToolTip = "استبدال: تكتب الكمية بعد المسح. إضافة +1: كل مسح يضيف واحدًا ويُحفظ فورًا"
        Me.ScanMode.TabStop = False
        Me.ScanMode.TabIndex = 4
        '
        'LblItemName
        '
        Me.LblItemName.Name = "LblItemName"
        Me.LblItemName.Visible = False
        Me.LblItemName.AutoSizeMode = LabelAutoSizeMode.None
        Me.LblItemName.Dock = DockStyle.Fill
        Me.LblItemName.Margin = New Padding(3, 4, 3, 4)
        Me.LblItemName.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.LblItemName.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.LblItemName.Appearance.Options.UseTextOptions = True
        Me.LblItemName.Text = "اسم الصنف :"
        '
        'ItemName
        '
        Me.ItemName.Name = "ItemName"
        Me.ItemName.Visible = False
        Me.ItemName.Dock = DockStyle.Fill
        Me.ItemName.Margin = New Padding(3, 4, 3, 4)
        Me.ItemName.Properties.AutoHeight = False
        Me.ItemName.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        Me.ItemName.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemName.TabIndex = 5
        '
        'LblItemCategory
        '
        Me.LblItemCategory.Name = "LblItemCategory"
        Me.LblItemCategory.Visible = False
        Me.LblItemCategory.AutoSizeMode = LabelAutoSizeMode.None
        Me.LblItemCategory.Dock = DockStyle.Fill
        Me.LblItemCategory.Margin = New Padding(3, 4, 3, 4)
        Me.LblItemCategory.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.LblItemCategory.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.LblItemCategory.Appearance.Options.UseTextOptions = True
        Me.LblItemCategory.Text = "الفئة :"
        '
        'ItemCategory
        '
        Me.ItemCategory.Name = "ItemCategory"
        Me.ItemCategory.Visible = False
        Me.ItemCategory.Dock = DockStyle.Fill
        Me.ItemCategory.Margin = New Padding(3, 4, 3, 4)
        Me.ItemCategory.Properties.AutoHeight = False
        Me.ItemCategory.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        Me.ItemCategory.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemCategory.Properties.Buttons.Clear()
        Me.ItemCategory.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.ItemCategory.Properties.NullValuePrompt = "الفئة"
        Me.ItemCategory.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ItemCategory.TabIndex = 6
        '
        'LblItemAlwasf
        '
        Me.LblItemAlwasf.Name = "LblItemAlwasf"
        Me.LblItemAlwasf.Visible = False
        Me.LblItemAlwasf.AutoSizeMode = LabelAutoSizeMode.None
        Me.LblItemAlwasf.Dock = DockStyle.Fill
        Me.LblItemAlwasf.Margin = New Padding(3, 4, 3, 4)
        Me.LblItemAlwasf.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.LblItemAlwasf.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.LblItemAlwasf.Appearance.Options.UseTextOptions = True
        Me.LblItemAlwasf.Text = "الوصف :"
        '
        'ItemAlwasf
        '
        Me.ItemAlwasf.Name = "ItemAlwasf"
        Me.ItemAlwasf.Visible = False
        Me.ItemAlwasf.Dock = DockStyle.Fill
        Me.ItemAlwasf.Margin = New Padding(3, 4, 3, 4)
        Me.ItemAlwasf.Properties.AutoHeight = False
        Me.ItemAlwasf.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        Me.ItemAlwasf.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemAlwasf.Properties.Buttons.Clear()
        Me.ItemAlwasf.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ItemAlwasf.TabIndex = 7
        '
        'LblItemCost
        '
        Me.LblItemCost.Name = "LblItemCost"
        Me.LblItemCost.Visible = False
        Me.LblItemCost.AutoSizeMode = LabelAutoSizeMode.None
        Me.LblItemCost.Dock = DockStyle.Fill
        Me.LblItemCost.Margin = New Padding(3, 4, 3, 4)
        Me.LblItemCost.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.LblItemCost.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.LblItemCost.Appearance.Options.UseTextOptions = True
        Me.LblItemCost.Text = "التكلفة :"
        '
        'ItemCost
        '
        Me.ItemCost.Name = "ItemCost"
        Me.ItemCost.Visible = False
        Me.ItemCost.Dock = DockStyle.Fill
        Me.ItemCost.Margin = New Padding(3, 4, 3, 4)
        Me.ItemCost.Properties.AutoHeight = False
        Me.ItemCost.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        Me.ItemCost.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemCost.ToolTip = "تكلفة الوحدة الأساسية"
        Me.ItemCost.TabIndex = 8
        '
        'LblItemMelsavel
        '
        Me.LblItemMelsavel.Name = "LblItemMelsavel"
        Me.LblItemMelsavel.Visible = False
        Me.LblItemMelsavel.AutoSizeMode = LabelAutoSizeMode.None
        Me.LblItemMelsavel.Dock = DockStyle.Fill
        Me.LblItemMelsavel.Margin = New Padding(3, 4, 3, 4)
        Me.LblItemMelsavel.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        Me.LblItemMelsavel.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.LblItemMelsavel.Appearance.Options.UseTextOptions = True
        Me.LblItemMelsavel.Text = "الدفتري :"
        '
        'ItemMelsavel
        '
        Me.ItemMelsavel.Name = "ItemMelsavel"
        Me.ItemMelsavel.Visible = False
        Me.ItemMelsavel.Dock = DockStyle.Fill
        Me.ItemMelsavel.Margin = New Padding(3, 4, 3, 4)
        Me.ItemMelsavel.Properties.AutoHeight = False
        Me.ItemMelsavel.Properties.ReadOnly = True
        Me.ItemMelsavel.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        Me.ItemMelsavel.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemMelsavel.ToolTip = "رصيد الصنف في المخزن بالوحدة الأساسية"
        Me.ItemMelsavel.TabStop = False
        '
        'CountEditors
        '
        Me.CountEditors.Controls.Add(Me.LblBarcode, 0, 0)
        Me.CountEditors.Controls.Add(Me.BarcodeCell, 1, 0)
        Me.CountEditors.SetColumnSpan(Me.BarcodeCell, 3)
        Me.CountEditors.Controls.Add(Me.LblUnit, 4, 0)
        Me.CountEditors.Controls.Add(Me.UnitName, 5, 0)
        Me.CountEditors.Controls.Add(Me.LblSlahia, 6, 0)
        Me.CountEditors.Controls.Add(Me.SlahiaDate, 7, 0)
        Me.CountEditors.Controls.Add(Me.LblQty, 8, 0)
        Me.CountEditors.Controls.Add(Me.QtyCell, 9, 0)
        Me.CountEditors.Controls.Add(Me.LblScanMode, 10, 0)
        Me.CountEditors.Controls.Add(Me.ScanMode, 11, 0)
        '
        'CountEditors
        '
        Me.CountEditors.Controls.Add(Me.LblItemName, 0, 1)
        Me.CountEditors.Controls.Add(Me.ItemName, 1, 1)
        Me.CountEditors.SetColumnSpan(Me.ItemName, 3)
        Me.CountEditors.Controls.Add(Me.LblItemCategory, 4, 1)
        Me.CountEditors.Controls.Add(Me.ItemCategory, 5, 1)
        Me.CountEditors.Controls.Add(Me.LblItemAlwasf, 6, 1)
        Me.CountEditors.Controls.Add(Me.ItemAlwasf, 7, 1)
        Me.CountEditors.Controls.Add(Me.LblItemCost, 8, 1)
        Me.CountEditors.Controls.Add(Me.ItemCost, 9, 1)
        Me.CountEditors.Controls.Add(Me.LblItemMelsavel, 10, 1)
        Me.CountEditors.Controls.Add(Me.ItemMelsavel, 11, 1)
        '
        'CountGroup
        '
        Me.CountGroup.Controls.Add(Me.CountEditors)
        '
        'FilterBar
        '
        Me.FilterBar.Name = "FilterBar"
        Me.FilterBar.Dock = DockStyle.Top
        Me.FilterBar.Height = 40
        Me.FilterBar.Padding = New Padding(0, 4, 0, 2)
        Me.FilterBar.ColumnCount = 13
        Me.FilterBar.RowCount = 1
        Me.FilterBar.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Me.FilterBar.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Me.FilterBar.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Me.FilterBar.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Me.FilterBar.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Me.FilterBar.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Me.FilterBar.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Me.FilterBar.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Me.FilterBar.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 32.0!))
        Me.FilterBar.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.FilterBar.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 180.0!))
        Me.FilterBar.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 130.0!))
        Me.FilterBar.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 130.0!))
        Me.FilterBar.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        Me.FilterBar.TabIndex = 2
        '
        'FilterCaption
        '
        Me.FilterCaption.Name = "FilterCaption"
        Me.FilterCaption.Anchor = AnchorStyles.None
        Me.FilterCaption.Margin = New Padding(4, 0, 4, 0)
        Me.FilterCaption.Text = "عرض سريع :"
        '
        'FilterAll
        '
        Me.FilterAll.Name = "FilterAll"
        Me.FilterAll.GroupIndex = 1
        Me.FilterAll.AllowAllUnchecked = False
        Me.FilterAll.Anchor = AnchorStyles.None
        Me.FilterAll.Size = New Size(84, 30)
        Me.FilterAll.Margin = New Padding(2, 0, 2, 0)
        Me.FilterAll.Text = "الكل"
        Me.FilterAll.ToolTip = "كل أصناف المخزن"
        Me.FilterAll.TabStop = False
        '
        'FilterUncounted
        '
        Me.FilterUncounted.Name = "FilterUncounted"
        Me.FilterUncounted.GroupIndex = 1
        Me.FilterUncounted.AllowAllUnchecked = False
        Me.FilterUncounted.Anchor = AnchorStyles.None
        Me.FilterUncounted.Size = New Size(84, 30)
        Me.FilterUncounted.Margin = New Padding(2, 0, 2, 0)
        Me.FilterUncounted.Text = "غير مجرود"
        Me.FilterUncounted.ToolTip = "الأصناف التي لم تُعدّ بعد"
        Me.FilterUncounted.TabStop = False
        '
        'FilterCounted
        '
        Me.FilterCounted.Name = "FilterCounted"
        Me.FilterCounted.GroupIndex = 1
        Me.FilterCounted.AllowAllUnchecked = False
        Me.FilterCounted.Anchor = AnchorStyles.None
        Me.FilterCounted.Size = New Size(84, 30)
        Me.FilterCounted.Margin = New Padding(2, 0, 2, 0)
        Me.FilterCounted.Text = "مجرود"
        Me.FilterCounted.ToolTip = "الأصناف التي عددتها"
        Me.FilterCounted.TabStop = False
        '
        'FilterShortage
        '
        Me.FilterShortage.Name = "FilterShortage"
        Me.FilterShortage.GroupIndex = 1
        Me.FilterShortage.AllowAllUnchecked = False
        Me.FilterShortage.Anchor = AnchorStyles.None
        Me.FilterShortage.Size = New Size(84, 30)
        Me.FilterShortage.Margin = New Padding(2, 0, 2, 0)
        Me.FilterShortage.Text = "عجز"
        Me.FilterShortage.ToolTip = "ما وجدته أقل من رصيد الدفاتر"
        Me.FilterShortage.TabStop = False
        '
        'FilterSurplus
        '
        Me.FilterSurplus.Name = "FilterSurplus"
        Me.FilterSurplus.GroupIndex = 1
        Me.FilterSurplus.AllowAllUnchecked = False
        Me.FilterSurplus.Anchor = AnchorStyles.None
        Me.FilterSurplus.Size = New Size(84, 30)
        Me.FilterSurplus.Margin = New Padding(2, 0, 2, 0)
        Me.FilterSurplus.Text = "زيادة"
        Me.FilterSurplus.ToolTip = "ما وجدته أكثر من رصيد الدفاتر"
        Me.FilterSurplus.TabStop = False
        '
        'FilterMatched
        '
        Me.FilterMatched.Name = "FilterMatched"
        Me.FilterMatched.GroupIndex = 1
        Me.FilterMatched.AllowAllUnchecked = False
        Me.FilterMatched.Anchor = AnchorStyles.None
        Me.FilterMatched.Size = New Size(84, 30)
        Me.FilterMatched.Margin = New Padding(2, 0, 2, 0)
        Me.FilterMatched.Text = "مطابق"
        Me.FilterMatched.ToolTip = "ما عددته يساوي رصيد الدفاتر"
        Me.FilterMatched.TabStop = False
        '
        'FilterMoved
        '
        Me.FilterMoved.Name = "FilterMoved"
        Me.FilterMoved.GroupIndex = 1
        Me.FilterMoved.AllowAllUnchecked = False
        Me.FilterMoved.Anchor = AnchorStyles.None
        Me.FilterMoved.Size = New Size(84, 30)
        Me.FilterMoved.Margin = New Padding(2, 0, 2, 0)
        Me.FilterMoved.Text = "حركة بعد العد"
        Me.FilterMoved.ToolTip = "أصناف بيعت أو استُلمت بعد أن عددتها"
        Me.FilterMoved.TabStop = False
        '
        'FilterAll
        '
        Me.FilterAll.Checked = True
        '
        'BtnRefreshDiff
        '
        Me.BtnRefreshDiff.Name = "BtnRefreshDiff"
        Me.BtnRefreshDiff.Anchor = AnchorStyles.None
        Me.BtnRefreshDiff.Size = New Size(30, 30)
        Me.BtnRefreshDiff.Margin = New Padding(1, 0, 1, 0)
        Me.BtnRefreshDiff.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRefreshDiff.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnRefreshDiff.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("RefreshSvg"))))
        Me.BtnRefreshDiff.ImageOptions.SvgImageSize = New Size(16, 16)
        Me.BtnRefreshDiff.ToolTip = "تحديث الحركات بعد العد والجرد المرحّل"
        Me.BtnRefreshDiff.TabStop = False
        '
        'JardItemCategoryFilter
        '
        Me.JardItemCategoryFilter.Name = "JardItemCategoryFilter"
        Me.JardItemCategoryFilter.Dock = DockStyle.Fill
        Me.JardItemCategoryFilter.Margin = New Padding(3, 2, 3, 2)
        Me.JardItemCategoryFilter.Properties.AutoHeight = False
        Me.JardItemCategoryFilter.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        Me.JardItemCategoryFilter.Properties.Appearance.Options.UseTextOptions = True
        Me.JardItemCategoryFilter.Properties.Buttons.Clear()
        Me.JardItemCategoryFilter.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.JardItemCategoryFilter.Properties.NullValuePrompt = "كل الفئات"
        Me.JardItemCategoryFilter.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.JardItemCategoryFilter.ToolTip = "فلترة حسب الفئة"
        Me.JardItemCategoryFilter.TabStop = False
        '
        'JardItemFilterGroup
        '
        Me.JardItemFilterGroup.Name = "JardItemFilterGroup"
        Me.JardItemFilterGroup.Dock = DockStyle.Fill
        Me.JardItemFilterGroup.Margin = New Padding(3, 2, 3, 2)
        Me.JardItemFilterGroup.Properties.AutoHeight = False
        Me.JardItemFilterGroup.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        Me.JardItemFilterGroup.Properties.Appearance.Options.UseTextOptions = True
        Me.JardItemFilterGroup.Properties.Buttons.Clear()
        Me.JardItemFilterGroup.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.JardItemFilterGroup.Properties.NullValuePrompt = "كل المجموعات"
        Me.JardItemFilterGroup.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.JardItemFilterGroup.ToolTip = "فلترة حسب المجموعة"
        Me.JardItemFilterGroup.TabStop = False
        '
        'JardItemFilterClassification
        '
        Me.JardItemFilterClassification.Name = "JardItemFilterClassification"
        Me.JardItemFilterClassification.Dock = DockStyle.Fill
        Me.JardItemFilterClassification.Margin = New Padding(3, 2, 3, 2)
        Me.JardItemFilterClassification.Properties.AutoHeight = False
        Me.JardItemFilterClassification.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        Me.JardItemFilterClassification.Properties.Appearance.Options.UseTextOptions = True
        Me.JardItemFilterClassification.Properties.Buttons.Clear()
        Me.JardItemFilterClassification.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.JardItemFilterClassification.Properties.NullValuePrompt = "كل التصنيفات"
        Me.JardItemFilterClassification.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.JardItemFilterClassification.ToolTip = "فلترة حسب التصنيف"
        Me.JardItemFilterClassification.TabStop = False
        '
        'FilterBar
        '
        Me.FilterBar.Controls.Add(Me.FilterCaption, 0, 0)
        Me.FilterBar.Controls.Add(Me.FilterAll, 1, 0)
        Me.FilterBar.Controls.Add(Me.FilterUncounted, 2, 0)
        Me.FilterBar.Controls.Add(Me.FilterCounted, 3, 0)
        Me.FilterBar.Controls.Add(Me.FilterShortage, 4, 0)
        Me.FilterBar.Controls.Add(Me.FilterSurplus, 5, 0)
        Me.FilterBar.Controls.Add(Me.FilterMatched, 6, 0)
        Me.FilterBar.Controls.Add(Me.FilterMoved, 7, 0)
        Me.FilterBar.Controls.Add(Me.BtnRefreshDiff, 8, 0)
        Me.FilterBar.Controls.Add(Me.JardItemCategoryFilter, 10, 0)
        Me.FilterBar.Controls.Add(Me.JardItemFilterGroup, 11, 0)
        Me.FilterBar.Controls.Add(Me.JardItemFilterClassification, 12, 0)
        '
        'RepoQuantity
        '
        Me.RepoQuantity.Name = "RepoQuantity"
        Me.RepoQuantity.AutoHeight = False
        Me.RepoQuantity.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        Me.RepoQuantity.Appearance.Options.UseTextOptions = True
        '
        'GridControl1
        '
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Dock = DockStyle.Fill
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepoQuantity})
        Me.GridControl1.ViewCollection.AddRange(New BaseView() {Me.GridView1})
        Me.GridControl1.TabIndex = 3
        '
        'GridView1
        '
        Me.GridView1.Name = "GridView1"
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Columns.AddRange(New GridColumn() {Me.colItemCode, Me.G_ItemName, Me.colUnitName, Me.colSlahiaDate, Me.colBookUnit, Me.G_PhysicalKmia, Me.colDiffUnit, Me.G_ItemCost, Me.colDiffValue, Me.colCountStatus, Me.colSaveState, Me.colItemID, Me.colItemCategory, Me.colItemFilterGroup, Me.colItemFilterClassification, Me.colCurrentStoreMelsavel, Me.colMovementAfterCount, Me.colSourceKind, Me.colCountDate, Me.colNote})
        Me.GridView1.RowHeight = 28
        Me.GridView1.Appearance.Row.Font = New Font("Segoe UI", 9.5!)
        Me.GridView1.Appearance.Row.Options.UseFont = True
        Me.GridView1.Appearance.HeaderPanel.Font = New Font("Segoe UI", 9.0!, FontStyle.Bold)
        Me.GridView1.Appearance.HeaderPanel.Options.UseFont = True
        Me.GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = HorzAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = VertAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = VertAlignment.Center
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.FooterPanel.TextOptions.HAlignment = HorzAlignment.Center
        Me.GridView1.Appearance.FooterPanel.TextOptions.VAlignment = VertAlignment.Center
        Me.GridView1.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupRow.TextOptions.HAlignment = HorzAlignment.Center
        Me.GridView1.Appearance.GroupRow.TextOptions.VAlignment = VertAlignment.Center
        Me.GridView1.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupFooter.TextOptions.HAlignment = HorzAlignment.Center
        Me.GridView1.Appearance.GroupFooter.TextOptions.VAlignment = VertAlignment.Center
        Me.GridView1.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.GridView1.OptionsView.ShowIndicator = False
        Me.GridView1.OptionsView.ColumnAutoWidth = True
        Me.GridView1.OptionsView.EnableAppearanceEvenRow = False
        Me.GridView1.OptionsCustomization.AllowGroup = False
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView1.OptionsBehavior.Editable = True
        Me.GridView1.OptionsBehavior.EditorShowMode = EditorShowMode.MouseDownFocused
        Me.GridView1.OptionsNavigation.EnterMoveNextColumn = False
        Me.GridView1.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.GridView1.OptionsFind.FindFilterColumns = "ItemName;ItemCode"
        Me.GridView1.OptionsFind.FindNullPrompt = "ابحث باسم الصنف أو رمزه..."
        Me.GridView1.OptionsFind.ShowFindButton = False
        Me.GridView1.OptionsFind.AlwaysVisible = False
        '
        'colItemCode
        '
        Me.colItemCode.Name = "colItemCode"
        Me.colItemCode.FieldName = "ItemCode"
        Me.colItemCode.Caption = "الكود"
        Me.colItemCode.OptionsColumn.AllowEdit = False
        Me.colItemCode.OptionsColumn.ReadOnly = True
        Me.colItemCode.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        Me.colItemCode.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        Me.colItemCode.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCode.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        Me.colItemCode.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        Me.colItemCode.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCode.Width = 95
        Me.colItemCode.MinWidth = 80
        Me.colItemCode.Visible = True
        Me.colItemCode.VisibleIndex = 0
        '
        'G_ItemName
        '
        Me.G_ItemName.Name = "G_ItemName"
        Me.G_ItemName.FieldName = "ItemName"
        Me.G_ItemName.Caption = "الصنف"
        Me.G_ItemName.OptionsColumn.AllowEdit = False
        Me.G_ItemName.OptionsColumn.ReadOnly = True
        Me.G_ItemName.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        Me.G_ItemName.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        Me.G_ItemName.AppearanceHeader.Options.UseTextOptions = True
        Me.G_ItemName.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        Me.G_ItemName.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        Me.G_ItemName.AppearanceCell.Options.UseTextOptions = True
        Me.G_ItemName.Width = 300
        Me.G_ItemName.MinWidth = 170
        Me.G_ItemName.Visible = True
        Me.G_ItemName.VisibleIndex = 1
        '
        'colUnitName
        '
        Me.colUnitName.Name = "colUnitName"
        Me.colUnitName.FieldName = "UnitName"
        Me.colUnitName.Caption = "الوحدة"
        Me.colUnitName.OptionsColumn.AllowEdit = False
        Me.colUnitName.OptionsColumn.ReadOnly = True
        Me.colUnitName.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        Me.colUnitName.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        Me.colUnitName.AppearanceHeader.Options.UseTextOptions = True
        Me.colUnitName.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        Me.colUnitName.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        Me.colUnitName.AppearanceCell.Options.UseTextOptions = True
        Me.colUnitName.Width = 80
        Me.colUnitName.MinWidth = 70
        Me.colUnitName.Visible = True
        Me.colUnitName.VisibleIndex = 2
        '
        'colSlahiaDate
        '
        Me.colSlahiaDate.Name = "colSlahiaDate"
        Me.colSlahiaDate.FieldName = "SlahiaDate"
        Me.colSlahiaDate.Caption = "الصلاحية"
        Me.colSlahiaDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colSlahiaDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.colSlahiaDate.OptionsColumn.AllowEdit = False
        Me.colSlahiaDate.OptionsColumn.ReadOnly = True
        Me.colSlahiaDate.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        Me.colSlahiaDate.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        Me.colSlahiaDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colSlahiaDate.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        Me.colSlahiaDate.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        Me.colSlahiaDate.AppearanceCell.Options.UseTextOptions = True
        Me.colSlahiaDate.Width = 95
        Me.colSlahiaDate.MinWidth = 85
        Me.colSlahiaDate.Visible = True
        Me.colSlahiaDate.VisibleIndex = 3
        '
        'colBookUnit
        '
        Me.colBookUnit.Name = "colBookUnit"
        Me.colBookUnit.FieldName = "BookUnit"
        Me.colBookUnit.Caption = "الدفتري"
        Me.colBookUnit.ToolTip = "رصيد الدفاتر وقت العد بوحدة السطر"
        Me.colBookUnit.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colBookUnit.DisplayFormat.FormatString = "n3"
        Me.colBookUnit.OptionsColumn.AllowEdit = False
        Me.colBookUnit.OptionsColumn.ReadOnly = True
        Me.colBookUnit.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        Me.colBookUnit.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        Me.colBookUnit.AppearanceHeader.Options.UseTextOptions = True
        Me.colBookUnit.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        Me.colBookUnit.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        Me.colBookUnit.AppearanceCell.Options.UseTextOptions = True
        Me.colBookUnit.Width = 95
        Me.colBookUnit.MinWidth = 80
        Me.colBookUnit.Visible = True
        Me.colBookUnit.VisibleIndex = 4
        '
        'G_PhysicalKmia
        '
        Me.G_PhysicalKmia.Name = "G_PhysicalKmia"
        Me.G_PhysicalKmia.FieldName = "PhysicalKmia"
        Me.G_PhysicalKmia.Caption = "المعدود"
        Me.G_PhysicalKmia.ToolTip = "اكتب ما عددته ثم Enter للسطر التالي؛ يُحفظ في الخلفية"
        Me.G_PhysicalKmia.ColumnEdit = Me.RepoQuantity
        Me.G_PhysicalKmia.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.G_PhysicalKmia.DisplayFormat.FormatString = "n3"
        Me.G_PhysicalKmia.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        Me.G_PhysicalKmia.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        Me.G_PhysicalKmia.AppearanceHeader.Options.UseTextOptions = True
        Me.G_PhysicalKmia.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        Me.G_PhysicalKmia.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        Me.G_PhysicalKmia.AppearanceCell.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        Me.G_PhysicalKmia.AppearanceCell.Options.UseFont = True
        Me.G_PhysicalKmia.AppearanceCell.Options.UseTextOptions = True
        Me.G_PhysicalKmia.Width = 100
        Me.G_PhysicalKmia.MinWidth = 85
        Me.G_PhysicalKmia.Visible = True
        Me.G_PhysicalKmia.VisibleIndex = 5
        '
        'colDiffUnit
        '
        Me.colDiffUnit.Name = "colDiffUnit"
        Me.colDiffUnit.FieldName = "DiffUnit"
        Me.colDiffUnit.Caption = "الفرق"
        Me.colDiffUnit.ToolTip = "الزيادة موجبة والعجز سالب، بوحدة السطر"
        Me.colDiffUnit.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colDiffUnit.DisplayFormat.FormatString = "n3"
        Me.colDiffUnit.OptionsColumn.AllowEdit = False
        Me.colDiffUnit.OptionsColumn.ReadOnly = True
        Me.colDiffUnit.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        Me.colDiffUnit.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        Me.colDiffUnit.AppearanceHeader.Options.UseTextOptions = True
        Me.colDiffUnit.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        Me.colDiffUnit.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        Me.colDiffUnit.AppearanceCell.Options.UseTextOptions = True
        Me.colDiffUnit.Width = 90
        Me.colDiffUnit.MinWidth = 80
        Me.colDiffUnit.Visible = True
        Me.colDiffUnit.VisibleIndex = 6
        '
        'G_ItemCost
        '
        Me.G_ItemCost.Name = "G_ItemCost"
        Me.G_ItemCost.FieldName = "ItemCost"
        Me.G_ItemCost.Caption = "التكلفة"
        Me.G_ItemCost.ToolTip = "تكلفة الوحدة الأساسية"
        Me.G_ItemCost.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.G_ItemCost.DisplayFormat.FormatString = "n6"
        Me.G_ItemCost.OptionsColumn.AllowEdit = False
        Me.G_ItemCost.OptionsColumn.ReadOnly = True
        Me.G_ItemCost.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        Me.G_ItemCost.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        Me.G_ItemCost.AppearanceHeader.Options.UseTextOptions = True
        Me.G_ItemCost.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        Me.G_ItemCost.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        Me.G_ItemCost.AppearanceCell.Options.UseTextOptions = True
        Me.G_ItemCost.Width = 105
        Me.G_ItemCost.MinWidth = 90
        Me.G_ItemCost.Visible = True
        Me.G_ItemCost.VisibleIndex = 7
        '
        'colDiffValue
        '
        Me.colDiffValue.Name = "colDiffValue"
        Me.colDiffValue.FieldName = "DiffValue"
        Me.colDiffValue.Caption = "قيمة الفرق"
        Me.colDiffValue.ToolTip = "قيمة الزيادة موجبة وقيمة العجز سالبة"
        Me.colDiffValue.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colDiffValue.DisplayFormat.FormatString = "n3"
        Me.colDiffValue.OptionsColumn.AllowEdit = False
        Me.colDiffValue.OptionsColumn.ReadOnly = True
        Me.colDiffValue.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        Me.colDiffValue.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        Me.colDiffValue.AppearanceHeader.Options.UseTextOptions = True
        Me.colDiffValue.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        Me.colDiffValue.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        Me.colDiffValue.AppearanceCell.Options.UseTextOptions = True
        Me.colDiffValue.Width = 105
        Me.colDiffValue.MinWidth = 90
        Me.colDiffValue.Visible = True
        Me.colDiffValue.VisibleIndex = 8
        '
        'colCountStatus
        '
        Me.colCountStatus.Name = "colCountStatus"
        Me.colCountStatus.FieldName = "CountStatus"
        Me.colCountStatus.Caption = "الحالة"
        Me.colCountStatus.OptionsColumn.AllowEdit = False
        Me.colCountStatus.OptionsColumn.ReadOnly = True
        Me.colCountStatus.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        Me.colCountStatus.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        Me.colCountStatus.AppearanceHeader.Options.UseTextOptions = True
        Me.colCountStatus.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        Me.colCountStatus.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        Me.colCountStatus.AppearanceCell.Options.UseTextOptions = True
        Me.colCountStatus.Width = 90
        Me.colCountStatus.MinWidth = 80
        Me.colCountStatus.Visible = True
        Me.colCountStatus.VisibleIndex = 9
        '
        'colSaveState
        '
        Me.colSaveState.Name = "colSaveState"
        Me.colSaveState.FieldName = "SaveState"
        Me.colSaveState.Caption = "الحفظ"
        Me.colSaveState.ToolTip = "«محفوظ» بعد حفظ الكمية؛ «لم يُحفظ» مع السبب عند الوقوف على السطر"
        Me.colSaveState.OptionsColumn.AllowEdit = False
        Me.colSaveState.OptionsColumn.ReadOnly = True
        Me.colSaveState.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
        Me.colSaveState.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        Me.colSaveState.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        Me.colSaveState.AppearanceHeader.Options.UseTextOptions = True
        Me.colSaveState.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        Me.colSaveState.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        Me.colSaveState.AppearanceCell.Options.UseTextOptions = True
        Me.colSaveState.Width = 90
        Me.colSaveState.MinWidth = 80
        Me.colSaveState.Visible = True
        Me.colSaveState.VisibleIndex = 10
        '
        'colItemID
        '
        Me.colItemID.Name = "colItemID"
        Me.colItemID.FieldName = "ItemID"
        Me.colItemID.Caption = "رقم الصنف"
        Me.colItemID.OptionsColumn.AllowEdit = False
        Me.colItemID.OptionsColumn.ReadOnly = True
        Me.colItemID.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        Me.colItemID.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        Me.colItemID.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemID.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        Me.colItemID.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        Me.colItemID.AppearanceCell.Options.UseTextOptions = True
        Me.colItemID.Width = 80
        Me.colItemID.MinWidth = 70
        '
        'colItemCategory
        '
        Me.colItemCategory.Name = "colItemCategory"
        Me.colItemCategory.FieldName = "ItemCategory"
        Me.colItemCategory.Caption = "الفئة"
        Me.colItemCategory.OptionsColumn.AllowEdit = False
        Me.colItemCategory.OptionsColumn.ReadOnly = True
        Me.colItemCategory.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        Me.colItemCategory.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        Me.colItemCategory.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCategory.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        Me.colItemCategory.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        Me.colItemCategory.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCategory.Width = 180
        Me.colItemCategory.MinWidth = 120
        '
        'colItemFilterGroup
        '
        Me.colItemFilterGroup.Name = "colItemFilterGroup"
        Me.colItemFilterGroup.FieldName = "ItemFilterGroup"
        Me.colItemFilterGroup.Caption = "المجموعة"
        Me.colItemFilterGroup.OptionsColumn.AllowEdit = False
        Me.colItemFilterGroup.OptionsColumn.ReadOnly = True
        Me.colItemFilterGroup.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        Me.colItemFilterGroup.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        Me.colItemFilterGroup.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemFilterGroup.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        Me.colItemFilterGroup.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        Me.colItemFilterGroup.AppearanceCell.Options.UseTextOptions = True
        Me.colItemFilterGroup.Width = 120
        Me.colItemFilterGroup.MinWidth = 90
        '
        'colItemFilterClassification
        '
        Me.colItemFilterClassification.Name = "colItemFilterClassification"
        Me.colItemFilterClassification.FieldName = "ItemFilterClassification"
        Me.colItemFilterClassification.Caption = "التصنيف"
        Me.colItemFilterClassification.OptionsColumn.AllowEdit = False
        Me.colItemFilterClassification.OptionsColumn.ReadOnly = True
        Me.colItemFilterClassification.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        Me.colItemFilterClassification.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        Me.colItemFilterClassification.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemFilterClassification.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        Me.colItemFilterClassification.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        Me.colItemFilterClassification.AppearanceCell.Options.UseTextOptions = True
        Me.colItemFilterClassification.Width = 120
        Me.colItemFilterClassification.MinWidth = 90
        '
        'colCurrentStoreMelsavel
        '
        Me.colCurrentStoreMelsavel.Name = "colCurrentStoreMelsavel"
        Me.colCurrentStoreMelsavel.FieldName = "CurrentStoreMelsavel"
        Me.colCurrentStoreMelsavel.Caption = "الرصيد الحالي"
        Me.colCurrentStoreMelsavel.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colCurrentStoreMelsavel.DisplayFormat.FormatString = "n3"
        Me.colCurrentStoreMelsavel.OptionsColumn.AllowEdit = False
        Me.colCurrentStoreMelsavel.OptionsColumn.ReadOnly = True
        Me.colCurrentStoreMelsavel.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        Me.colCurrentStoreMelsavel.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        Me.colCurrentStoreMelsavel.AppearanceHeader.Options.UseTextOptions = True
        Me.colCurrentStoreMelsavel.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        Me.colCurrentStoreMelsavel.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        Me.colCurrentStoreMelsavel.AppearanceCell.Options.UseTextOptions = True
        Me.colCurrentStoreMelsavel.Width = 100
        Me.colCurrentStoreMelsavel.MinWidth = 85
        '
        'colMovementAfterCount
        '
        Me.colMovementAfterCount.Name = "colMovementAfterCount"
        Me.colMovementAfterCount.FieldName = "MovementAfterCount"
        Me.colMovementAfterCount.Caption = "صافي الحركة بعد العد"
        Me.colMovementAfterCount.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colMovementAfterCount.DisplayFormat.FormatString = "n3"
        Me.colMovementAfterCount.OptionsColumn.AllowEdit = False
        Me.colMovementAfterCount.OptionsColumn.ReadOnly = True
        Me.colMovementAfterCount.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        Me.colMovementAfterCount.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        Me.colMovementAfterCount.AppearanceHeader.Options.UseTextOptions = True
        Me.colMovementAfterCount.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        Me.colMovementAfterCount.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        Me.colMovementAfterCount.AppearanceCell.Options.UseTextOptions = True
        Me.colMovementAfterCount.Width = 125
        Me.colMovementAfterCount.MinWidth = 100
        '
        'colSourceKind
        '
        Me.colSourceKind.Name = "colSourceKind"
        Me.colSourceKind.FieldName = "SourceKind"
        Me.colSourceKind.Caption = "المصدر"
        Me.colSourceKind.OptionsColumn.AllowEdit = False
        Me.colSourceKind.OptionsColumn.ReadOnly = True
        Me.colSourceKind.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        Me.colSourceKind.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        Me.colSourceKind.AppearanceHeader.Options.UseTextOptions = True
        Me.colSourceKind.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        Me.colSourceKind.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        Me.colSourceKind.AppearanceCell.Options.UseTextOptions = True
        Me.colSourceKind.Width = 90
        Me.colSourceKind.MinWidth = 80
        '
        'colCountDate
        '
        Me.colCountDate.Name = "colCountDate"
        Me.colCountDate.FieldName = "CountDate"
        Me.colCountDate.Caption = "تاريخ العد"
        Me.colCountDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colCountDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.colCountDate.OptionsColumn.AllowEdit = False
        Me.colCountDate.OptionsColumn.ReadOnly = True
        Me.colCountDate.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        Me.colCountDate.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        Me.colCountDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colCountDate.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        Me.colCountDate.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        Me.colCountDate.AppearanceCell.Options.UseTextOptions = True
        Me.colCountDate.Width = 95
        Me.colCountDate.MinWidth = 85
        '
        'colNote
        '
        Me.colNote.Name = "colNote"
        Me.colNote.FieldName = "Note"
        Me.colNote.Caption = "ملاحظة"
        Me.colNote.OptionsColumn.AllowEdit = False
        Me.colNote.OptionsColumn.ReadOnly = True
        Me.colNote.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        Me.colNote.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        Me.colNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colNote.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        Me.colNote.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        Me.colNote.AppearanceCell.Options.UseTextOptions = True
        Me.colNote.Width = 160
        Me.colNote.MinWidth = 120
        '
        'FooterBar
        '
        Me.FooterBar.Name = "FooterBar"
        Me.FooterBar.Dock = DockStyle.Bottom
        Me.FooterBar.Height = 34
        Me.FooterBar.Padding = New Padding(2, 3, 2, 3)
        Me.FooterBar.ColumnCount = 6
        Me.FooterBar.RowCount = 1
        Me.FooterBar.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Me.FooterBar.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 220.0!))
        Me.FooterBar.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.FooterBar.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Me.FooterBar.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Me.FooterBar.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Me.FooterBar.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
        Me.FooterBar.TabIndex = 4
        '
        'ProgressLabel
        '
        Me.ProgressLabel.Name = "ProgressLabel"
        Me.ProgressLabel.Anchor = AnchorStyles.None
        Me.ProgressLabel.Margin = New Padding(6, 0, 6, 0)
        Me.ProgressLabel.Appearance.Font = New Font("Segoe UI", 9.0!, FontStyle.Bold)
        Me.ProgressLabel.Appearance.Options.UseFont = True
        Me.ProgressLabel.Text = "جُرد 0 من 0 (0%)"
        '
        'CountProgress
        '
        Me.CountProgress.Name = "CountProgress"
        Me.CountProgress.Dock = DockStyle.Fill
        Me.CountProgress.Margin = New Padding(4, 5, 4, 5)
        Me.CountProgress.Properties.Maximum = 100
        Me.CountProgress.Properties.ShowTitle = False
        Me.CountProgress.TabStop = False
        '
        'ShortageLabel
        '
        Me.ShortageLabel.Name = "ShortageLabel"
        Me.ShortageLabel.Anchor = AnchorStyles.None
        Me.ShortageLabel.Margin = New Padding(10, 0, 10, 0)
        Me.ShortageLabel.Text = "قيمة العجز: 0.000"
        '
        'SurplusLabel
        '
        Me.SurplusLabel.Name = "SurplusLabel"
        Me.SurplusLabel.Anchor = AnchorStyles.None
        Me.SurplusLabel.Margin = New Padding(10, 0, 10, 0)
        Me.SurplusLabel.Text = "قيمة الزيادة: 0.000"
        '
        'NetLabel
        '
        Me.NetLabel.Name = "NetLabel"
        Me.NetLabel.Anchor = AnchorStyles.None
        Me.NetLabel.Margin = New Padding(10, 0, 10, 0)
        Me.NetLabel.Appearance.Font = New Font("Segoe UI", 9.0!, FontStyle.Bold)
        Me.NetLabel.Appearance.Options.UseFont = True
        Me.NetLabel.Text = "الصافي: 0.000"
        '
        'FooterBar
        '
        Me.FooterBar.Controls.Add(Me.ProgressLabel, 0, 0)
        Me.FooterBar.Controls.Add(Me.CountProgress, 1, 0)
        Me.FooterBar.Controls.Add(Me.ShortageLabel, 3, 0)
        Me.FooterBar.Controls.Add(Me.SurplusLabel, 4, 0)
        Me.FooterBar.Controls.Add(Me.NetLabel, 5, 0)
        '
        'Body
        '
        Me.Body.Controls.Add(Me.GridControl1)
        Me.Body.Controls.Add(Me.FooterBar)
        Me.Body.Controls.Add(Me.FilterBar)
        Me.Body.Controls.Add(Me.CountGroup)
        Me.Body.Controls.Add(Me.MemoGroup)
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = DockStyle.Bottom
        Me.StatusLabel.AutoSizeMode = LabelAutoSizeMode.None
        Me.StatusLabel.Height = 30
        Me.StatusLabel.Padding = New Padding(10, 0, 10, 0)
        Me.StatusLabel.Appearance.TextOptions.VAlignment = VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "جاهز."
        Me.StatusLabel.TabIndex = 3
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New Padding(4)
        Me.Commands.FlowDirection = FlowDirection.RightToLeft
        Me.Commands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Commands.WrapContents = False
        Me.Commands.TabIndex = 4
        '
        'BtnNew
        '
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.Size = New Size(124, 41)
        Me.BtnNew.Margin = New Padding(2, 0, 2, 0)
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnNew.Appearance.Options.UseFont = True
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnNew.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("NewSvg"))))
        Me.BtnNew.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnNew.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BtnNew.Text = "جديد"
        Me.BtnNew.ToolTip = "مذكرة جديدة (F1)"
        Me.BtnNew.TabIndex = 0
        '
        'BtnOpenSession
        '
        Me.BtnOpenSession.Name = "BtnOpenSession"
        Me.BtnOpenSession.Size = New Size(124, 41)
        Me.BtnOpenSession.Margin = New Padding(2, 0, 2, 0)
        Me.BtnOpenSession.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnOpenSession.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnOpenSession.Appearance.Options.UseFont = True
        Me.BtnOpenSession.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnOpenSession.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("OpenSvg"))))
        Me.BtnOpenSession.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnOpenSession.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BtnOpenSession.Text = "فتح"
        Me.BtnOpenSession.ToolTip = "فتح مذكرة محفوظة (F3)"
        Me.BtnOpenSession.TabIndex = 1
        '
        'BtnPrint
        '
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.Size = New Size(124, 41)
        Me.BtnPrint.Margin = New Padding(14, 0, 2, 0)
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnPrint.Appearance.Options.UseFont = True
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPrint.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("PrintSvg"))))
        Me.BtnPrint.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnPrint.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.SplitButton
        Me.BtnPrint.ActAsDropDown = False
        Me.BtnPrint.DropDownControl = Me.PrintMenu
        Me.BtnPrint.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BtnPrint.Text = "طباعة"
        Me.BtnPrint.ToolTip = "طباعة المذكرة (F2). السهم: «ورقة العد». F12 يرحّل المسودة ثم يطبعها"
        Me.BtnPrint.TabIndex = 2
        '
        'BtnPasteExcel
        '
        Me.BtnPasteExcel.Name = "BtnPasteExcel"
        Me.BtnPasteExcel.Size = New Size(124, 41)
        Me.BtnPasteExcel.Margin = New Padding(2, 0, 2, 0)
        Me.BtnPasteExcel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPasteExcel.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnPasteExcel.Appearance.Options.UseFont = True
        Me.BtnPasteExcel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPasteExcel.ImageOptions.SvgImage = CType(resources.GetObject("BtnPasteExcel.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPasteExcel.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnPasteExcel.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BtnPasteExcel.Text = "لصق من Excel"
        Me.BtnPasteExcel.ToolTip = "لصق كميات الجرد من إكسل أو فتح ملف"
        Me.BtnPasteExcel.TabIndex = 3
        '
        'BtnAutoFill
        '
        Me.BtnAutoFill.Name = "BtnAutoFill"
        Me.BtnAutoFill.Size = New Size(124, 41)
        Me.BtnAutoFill.Margin = New Padding(2, 0, 2, 0)
        Me.BtnAutoFill.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAutoFill.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnAutoFill.Appearance.Options.UseFont = True
        Me.BtnAutoFill.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnAutoFill.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("AutoFillSvg"))))
        Me.BtnAutoFill.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnAutoFill.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.SplitButton
        Me.BtnAutoFill.ActAsDropDown = True
        Me.BtnAutoFill.DropDownControl = Me.AutoFillMenu
        Me.BtnAutoFill.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BtnAutoFill.Text = "تعبئة تلقائية"
        Me.BtnAutoFill.ToolTip = "تصفير غير المجرود، أو الأرصدة السالبة، أو تعليم أرصدة الصفر كمطابقة؛ مع معاينة قبل التنفيذ"
        Me.BtnAutoFill.TabIndex = 4
        '
        'BtnDeleteLine
        '
        Me.BtnDeleteLine.Name = "BtnDeleteLine"
        Me.BtnDeleteLine.Size = New Size(124, 41)
        Me.BtnDeleteLine.Margin = New Padding(2, 0, 2, 0)
        Me.BtnDeleteLine.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDeleteLine.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnDeleteLine.Appearance.Options.UseFont = True
        Me.BtnDeleteLine.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnDeleteLine.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("DeleteLineSvg"))))
        Me.BtnDeleteLine.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnDeleteLine.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BtnDeleteLine.Text = "حذف سطر"
        Me.BtnDeleteLine.ToolTip = "إلغاء عدّ الصنف المحدد (Delete)"
        Me.BtnDeleteLine.TabIndex = 5
        '
        'BtnValueAudit
        '
        Me.BtnValueAudit.Name = "BtnValueAudit"
        Me.BtnValueAudit.Size = New Size(124, 41)
        Me.BtnValueAudit.Margin = New Padding(14, 0, 2, 0)
        Me.BtnValueAudit.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnValueAudit.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnValueAudit.Appearance.Options.UseFont = True
        Me.BtnValueAudit.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnValueAudit.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("ValueAuditSvg"))))
        Me.BtnValueAudit.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnValueAudit.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BtnValueAudit.Text = "تدقيق القيمة"
        Me.BtnValueAudit.ToolTip = "تدقيق وتصحيح قيم الجرد التاريخية"
        Me.BtnValueAudit.TabIndex = 6
        '
        'BtnCancelSession
        '
        Me.BtnCancelSession.Name = "BtnCancelSession"
        Me.BtnCancelSession.Size = New Size(124, 41)
        Me.BtnCancelSession.Margin = New Padding(14, 0, 2, 0)
        Me.BtnCancelSession.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCancelSession.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnCancelSession.Appearance.Options.UseFont = True
        Me.BtnCancelSession.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnCancelSession.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("CancelDraftSvg"))))
        Me.BtnCancelSession.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnCancelSession.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BtnCancelSession.Text = "إلغاء"
        Me.BtnCancelSession.ToolTip = "إلغاء مسودة الجرد"
        Me.BtnCancelSession.TabIndex = 7
        '
        'BtnRestoreSession
        '
        Me.BtnRestoreSession.Name = "BtnRestoreSession"
        Me.BtnRestoreSession.Size = New Size(124, 41)
        Me.BtnRestoreSession.Margin = New Padding(14, 0, 2, 0)
        Me.BtnRestoreSession.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRestoreSession.Appearance.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        Me.BtnRestoreSession.Appearance.Options.UseFont = True
        Me.BtnRestoreSession.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnRestoreSession.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("RefreshSvg"))))
        Me.BtnRestoreSession.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnRestoreSession.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BtnRestoreSession.Text = "استرجاع"
        Me.BtnRestoreSession.ToolTip = "استرجاع المذكرة المحذوفة كمسودة"
        Me.BtnRestoreSession.Visible = False
        Me.BtnRestoreSession.TabIndex = 9
        '
        'BtnApprove
        '
        Me.BtnApprove.Name = "BtnApprove"
        Me.BtnApprove.Size = New Size(124, 41)
        Me.BtnApprove.Margin = New Padding(2, 0, 2, 0)
        Me.BtnApprove.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnApprove.Appearance.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        Me.BtnApprove.Appearance.Options.UseFont = True
        Me.BtnApprove.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnApprove.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("ApproveSvg"))))
        Me.BtnApprove.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnApprove.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BtnApprove.Text = "ترحيل"
        Me.BtnApprove.ToolTip = "ترحيل مذكرة الجرد (Ctrl+Enter). F12 يرحّل ثم يطبع"
        Me.BtnApprove.TabIndex = 8
        '
        'BtnCreateBook
        '
        Me.BtnCreateBook.Name = "BtnCreateBook"
        Me.BtnCreateBook.Size = New Size(124, 41)
        Me.BtnCreateBook.Margin = New Padding(2, 0, 2, 0)
        Me.BtnCreateBook.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCreateBook.Appearance.Font = New Font("Segoe UI", 9.5!)
        Me.BtnCreateBook.Appearance.Options.UseFont = True
        Me.BtnCreateBook.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnCreateBook.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("CreateBookSvg"))))
        Me.BtnCreateBook.ImageOptions.SvgImageSize = New Size(20, 20)
        Me.BtnCreateBook.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.BtnCreateBook.Text = "إنشاء دفتر"
        Me.BtnCreateBook.ToolTip = "إنشاء دفتر مذكرة الجرد لمجموعتك (يحتاج صلاحية «الدفاتر»)"
        Me.BtnCreateBook.Visible = False
        Me.BtnCreateBook.TabIndex = 10
        '
        'Commands
        '
        Me.Commands.Controls.Add(Me.BtnCreateBook)
        Me.Commands.Controls.Add(Me.BtnNew)
        Me.Commands.Controls.Add(Me.BtnOpenSession)
        Me.Commands.Controls.Add(Me.BtnPrint)
        Me.Commands.Controls.Add(Me.BtnPasteExcel)
        Me.Commands.Controls.Add(Me.BtnAutoFill)
        Me.Commands.Controls.Add(Me.BtnDeleteLine)
        Me.Commands.Controls.Add(Me.BtnValueAudit)
        Me.Commands.Controls.Add(Me.BtnCancelSession)
        Me.Commands.Controls.Add(Me.BtnRestoreSession)
        Me.Commands.Controls.Add(Me.BtnApprove)
        '
        'PrintMemoItem
        '
        Me.PrintMemoItem.Caption = "المذكرة"
        Me.PrintMemoItem.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("PrintMemoSvg"))))
        Me.PrintMemoItem.ImageOptions.SvgImageSize = New Size(16, 16)
        '
        'PrintSheetItem
        '
        Me.PrintSheetItem.Caption = "ورقة العد"
        Me.PrintSheetItem.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("PrintSheetSvg"))))
        Me.PrintSheetItem.ImageOptions.SvgImageSize = New Size(16, 16)
        '
        'PrintGroupItem
        '
        Me.PrintGroupItem.Caption = "تجميع حسب الفئة"
        Me.PrintGroupItem.BeginGroup = True
        Me.PrintGroupItem.CloseMenuOnClick = False
        Me.PrintGroupItem.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("GroupCategorySvg"))))
        Me.PrintGroupItem.ImageOptions.SvgImageSize = New Size(16, 16)
        '
        'PrintMenu
        '
        Me.PrintMenu.Items.Add(Me.PrintMemoItem)
        Me.PrintMenu.Items.Add(Me.PrintSheetItem)
        Me.PrintMenu.Items.Add(Me.PrintGroupItem)
        '
        'AutoUncountedItem
        '
        Me.AutoUncountedItem.Caption = "تصفير غير المجرود"
        Me.AutoUncountedItem.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("ZeroUncountedSvg"))))
        Me.AutoUncountedItem.ImageOptions.SvgImageSize = New Size(16, 16)
        '
        'AutoNegativeItem
        '
        Me.AutoNegativeItem.Caption = "تصفير الأرصدة السالبة"
        Me.AutoNegativeItem.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("ZeroNegativeSvg"))))
        Me.AutoNegativeItem.ImageOptions.SvgImageSize = New Size(16, 16)
        '
        'AutoZeroItem
        '
        Me.AutoZeroItem.Caption = "تعليم أرصدة الصفر كمطابقة"
        Me.AutoZeroItem.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("ZeroMatchSvg"))))
        Me.AutoZeroItem.ImageOptions.SvgImageSize = New Size(16, 16)
        '
        'AutoFillMenu
        '
        Me.AutoFillMenu.Items.Add(Me.AutoUncountedItem)
        Me.AutoFillMenu.Items.Add(Me.AutoNegativeItem)
        Me.AutoFillMenu.Items.Add(Me.AutoZeroItem)
        '
        'BtnAutoUncounted
        '
        Me.BtnAutoUncounted.Name = "BtnAutoUncounted"
        Me.BtnAutoUncounted.Text = "تصفير غير المجرود"
        Me.BtnAutoUncounted.ToolTip = "تصفير الأصناف غير المجرودة"
        '
        'BtnAutoNegative
        '
        Me.BtnAutoNegative.Name = "BtnAutoNegative"
        Me.BtnAutoNegative.Text = "تصفير الأرصدة السالبة"
        Me.BtnAutoNegative.ToolTip = "تصفير الأصناف السالبة"
        '
        'BtnAutoZero
        '
        Me.BtnAutoZero.Name = "BtnAutoZero"
        Me.BtnAutoZero.Text = "تعليم أرصدة الصفر كمطابقة"
        Me.BtnAutoZero.ToolTip = "تعليم أرصدة الصفر كمطابقة"
        '
        'components
        '
        Me.components.Add(Me.BtnAutoUncounted)
        Me.components.Add(Me.BtnAutoNegative)
        Me.components.Add(Me.BtnAutoZero)
        '
        'SaveStatus
        '
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.RecordIdControlName = "SessionID"
        Me.SaveStatus.RecordTitleControlName = "LblTitel"
        Me.SaveStatus.TrackedInputControlNames = "StoreName;TreeCostName;Txt_Barcode;ItemName;UnitName;PhysicalKmia;ItemCost;SlahiaDate;ItemAlwasf"
        Me.SaveStatus.TabIndex = 5
        '
        'HiddenFields
        '
        Me.HiddenFields.Name = "HiddenFields"
        Me.HiddenFields.Dock = DockStyle.Bottom
        Me.HiddenFields.Height = 0
        Me.HiddenFields.Visible = False
        '
        'SheetID
        '
        Me.SheetID.Name = "SheetID"
        '
        'StoreID
        '
        Me.StoreID.Name = "StoreID"
        '
        'TreeCostID
        '
        Me.TreeCostID.Name = "TreeCostID"
        '
        'ItemID
        '
        Me.ItemID.Name = "ItemID"
        '
        'UnitID
        '
        Me.UnitID.Name = "UnitID"
        '
        'UnitKmia
        '
        Me.UnitKmia.Name = "UnitKmia"
        '
        'DocumentInfo
        '
        Me.DocumentInfo.Name = "DocumentInfo"
        '
        'ShiftID
        '
        Me.ShiftID.Name = "ShiftID"
        Me.ShiftID.Text = "0"
        '
        'DeletedDocumentLable
        '
        Me.DeletedDocumentLable.Name = "DeletedDocumentLable"
        Me.DeletedDocumentLable.Text = "مستند محذوف"
        Me.DeletedDocumentLable.Visible = False
        '
        'HiddenFields
        '
        Me.HiddenFields.Controls.Add(Me.SheetID)
        Me.HiddenFields.Controls.Add(Me.StoreID)
        Me.HiddenFields.Controls.Add(Me.TreeCostID)
        Me.HiddenFields.Controls.Add(Me.ItemID)
        Me.HiddenFields.Controls.Add(Me.UnitID)
        Me.HiddenFields.Controls.Add(Me.UnitKmia)
        Me.HiddenFields.Controls.Add(Me.DocumentInfo)
        Me.HiddenFields.Controls.Add(Me.ShiftID)
        Me.HiddenFields.Controls.Add(Me.DeletedDocumentLable)
        Me.HiddenFields.Controls.Add(Me.LblSheet)
        Me.HiddenFields.Controls.Add(Me.SheetName)
        Me.HiddenFields.Controls.Add(Me.LblSessionStatus)
        Me.HiddenFields.Controls.Add(Me.SessionStatusName)
        '
        'SaveTimer
        '
        Me.SaveTimer.Interval = 450
        '
        'FrmItemJardMemo
        '
        Me.AutoScaleDimensions = New SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Font = New Font("Segoe UI", 9.0!)
        Me.ClientSize = New Size(1350, 729)
        Me.MinimumSize = New Size(1226, 680)
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.HiddenFields)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.LblTitel)
        Me.KeyPreview = True
        Me.Name = "FrmItemJardMemo"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.IconOptions.Image = My.Resources.OS_png
        Me.Tag = "المخزون"
        Me.Text = "مذكرة الجرد"
        Me.WindowState = FormWindowState.Maximized
        CType(Me.SheetID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoreID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnitID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnitKmia.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocumentInfo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.HiddenFields.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        CType(Me.CountProgress.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FooterBar.ResumeLayout(False)
        Me.FooterBar.PerformLayout()
        CType(Me.RepoQuantity, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.JardItemFilterClassification.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.JardItemFilterGroup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.JardItemCategoryFilter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FilterBar.ResumeLayout(False)
        Me.FilterBar.PerformLayout()
        CType(Me.ItemMelsavel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemAlwasf.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemCategory.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ScanMode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PhysicalKmia.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.QtyCell.ResumeLayout(False)
        CType(Me.SlahiaDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnitName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Txt_Barcode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BarcodeCell.ResumeLayout(False)
        Me.CountEditors.ResumeLayout(False)
        CType(Me.CountGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CountGroup.ResumeLayout(False)
        CType(Me.SessionDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SessionStatusName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SessionID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SessionCell.ResumeLayout(False)
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SheetName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MemoEditors.ResumeLayout(False)
        CType(Me.MemoGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MemoGroup.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

End Class
