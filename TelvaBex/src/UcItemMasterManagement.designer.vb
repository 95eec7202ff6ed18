Partial Class UcItemMasterManagement
    Inherits DevExpress.XtraEditors.XtraUserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UcItemMasterManagement))
        Me.XtraTabControlMasters = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPageCategories = New DevExpress.XtraTab.XtraTabPage()
        Me.TreeListCategories = New DevExpress.XtraTreeList.TreeList()
        Me.TreeCategoryID = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.TreeCategoryParentID = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.TreeCategoryName = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.TreeCategoryCode = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.TreeCategoryLegacyCode = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.TreeCategoryPath = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.TreeCategorySortOrder = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.TreeCategoryStatus = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.TreeCategoryPrinters = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.CategoryMenuManager = New DevExpress.XtraBars.BarManager(Me.components)
        Me.CategoryTreeContextMenu = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.MenuCategoryAddSibling = New DevExpress.XtraBars.BarButtonItem()
        Me.MenuCategoryAddRoot = New DevExpress.XtraBars.BarButtonItem()
        Me.MenuCategoryAddChild = New DevExpress.XtraBars.BarButtonItem()
        Me.MenuCategoryEdit = New DevExpress.XtraBars.BarButtonItem()
        Me.PanelCategoryEditor = New DevExpress.XtraEditors.PanelControl()
        Me.TableCategoryEditor = New System.Windows.Forms.TableLayoutPanel()
        Me.LblCategoryCode = New DevExpress.XtraEditors.LabelControl()
        Me.TxtCategoryCode = New DevExpress.XtraEditors.TextEdit()
        Me.LblCategoryName = New DevExpress.XtraEditors.LabelControl()
        Me.TxtCategoryName = New DevExpress.XtraEditors.TextEdit()
        Me.LblCategoryParent = New DevExpress.XtraEditors.LabelControl()
        Me.CboCategoryParent = New DevExpress.XtraEditors.ButtonEdit()
        Me.LblCategorySortOrder = New DevExpress.XtraEditors.LabelControl()
        Me.SpnCategorySortOrder = New DevExpress.XtraEditors.SpinEdit()
        Me.LblCategoryPath = New DevExpress.XtraEditors.LabelControl()
        Me.TxtCategoryPath = New DevExpress.XtraEditors.TextEdit()
        Me.ChkCategoryActive = New DevExpress.XtraEditors.CheckEdit()
        Me.TxtCategoryID = New DevExpress.XtraEditors.TextEdit()
        Me.TxtCategoryParentID = New DevExpress.XtraEditors.TextEdit()
        Me.GroupControlCategoryPrinters = New DevExpress.XtraEditors.GroupControl()
        Me.TableCategoryPrinters = New System.Windows.Forms.TableLayoutPanel()
        Me.LblCategoryTalabyaPrinter = New DevExpress.XtraEditors.LabelControl()
        Me.CboCategoryTalabyaPrinter = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblCategoryBarPrinter = New DevExpress.XtraEditors.LabelControl()
        Me.CboCategoryBarPrinter = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.PanelCategoryCommands = New DevExpress.XtraEditors.PanelControl()
        Me.TableCategoryCommands = New System.Windows.Forms.TableLayoutPanel()
        Me.BtnCategoryDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCategoryNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCategorySave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCategoryStop = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCategoryBack = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabPageSeries = New DevExpress.XtraTab.XtraTabPage()
        Me.GridControlSeries = New DevExpress.XtraGrid.GridControl()
        Me.GridViewSeries = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColSeriesID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColSeriesCode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColSeriesName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColSeriesPrefix = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColSeriesSuffix = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColSeriesDigitCount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColSeriesNextNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColSeriesDefault = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColSeriesAllowManual = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColSeriesStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PanelSeriesEditor = New DevExpress.XtraEditors.PanelControl()
        Me.TableSeriesEditor = New System.Windows.Forms.TableLayoutPanel()
        Me.LblSeriesCode = New DevExpress.XtraEditors.LabelControl()
        Me.TxtSeriesCode = New DevExpress.XtraEditors.TextEdit()
        Me.LblSeriesName = New DevExpress.XtraEditors.LabelControl()
        Me.TxtSeriesName = New DevExpress.XtraEditors.TextEdit()
        Me.LblSeriesPrefix = New DevExpress.XtraEditors.LabelControl()
        Me.TxtSeriesPrefix = New DevExpress.XtraEditors.TextEdit()
        Me.LblSeriesSuffix = New DevExpress.XtraEditors.LabelControl()
        Me.TxtSeriesSuffix = New DevExpress.XtraEditors.TextEdit()
        Me.LblSeriesDigitCount = New DevExpress.XtraEditors.LabelControl()
        Me.SpnSeriesDigitCount = New DevExpress.XtraEditors.SpinEdit()
        Me.LblSeriesNextNumber = New DevExpress.XtraEditors.LabelControl()
        Me.SpnSeriesNextNumber = New DevExpress.XtraEditors.SpinEdit()
        Me.ChkSeriesDefault = New DevExpress.XtraEditors.CheckEdit()
        Me.ChkSeriesAllowManual = New DevExpress.XtraEditors.CheckEdit()
        Me.ChkSeriesActive = New DevExpress.XtraEditors.CheckEdit()
        Me.LblSeriesPreview = New DevExpress.XtraEditors.LabelControl()
        Me.TxtSeriesID = New DevExpress.XtraEditors.TextEdit()
        Me.PanelSeriesCommands = New DevExpress.XtraEditors.PanelControl()
        Me.BtnSeriesNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSeriesSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSeriesStop = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSeriesBack = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabPageStores = New DevExpress.XtraTab.XtraTabPage()
        Me.GridControlStores = New DevExpress.XtraGrid.GridControl()
        Me.GridViewStores = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColStoreID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColStoreName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColStoreTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColStoreBranchName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PanelStoreEditor = New DevExpress.XtraEditors.PanelControl()
        Me.TableStoreEditor = New System.Windows.Forms.TableLayoutPanel()
        Me.LblStoreName = New DevExpress.XtraEditors.LabelControl()
        Me.TxtStoreName = New DevExpress.XtraEditors.TextEdit()
        Me.LblStoreTree = New DevExpress.XtraEditors.LabelControl()
        Me.CboStoreTree = New DevExpress.XtraEditors.ButtonEdit()
        Me.LblStoreBranch = New DevExpress.XtraEditors.LabelControl()
        Me.CboStoreBranch = New DevExpress.XtraEditors.ButtonEdit()
        Me.TxtStoreBranchID = New DevExpress.XtraEditors.TextEdit()
        Me.LblCategorySeries = New DevExpress.XtraEditors.LabelControl()
        Me.CboCategorySeries = New DevExpress.XtraEditors.ButtonEdit()
        Me.TxtCategorySeriesID = New DevExpress.XtraEditors.TextEdit()
        Me.TxtStoreID = New DevExpress.XtraEditors.TextEdit()
        Me.TxtStoreTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.PanelStoreCommands = New DevExpress.XtraEditors.PanelControl()
        Me.TableStoreCommands = New System.Windows.Forms.TableLayoutPanel()
        Me.BtnStoreSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnStoreNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnStoreDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnStoreBack = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabPageGroups = New DevExpress.XtraTab.XtraTabPage()
        Me.GridControlGroups = New DevExpress.XtraGrid.GridControl()
        Me.GridViewGroups = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColGroupID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColGroupCode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColGroupName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColGroupStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PanelGroupEditor = New DevExpress.XtraEditors.PanelControl()
        Me.TableGroupEditor = New System.Windows.Forms.TableLayoutPanel()
        Me.LblGroupCode = New DevExpress.XtraEditors.LabelControl()
        Me.TxtGroupCode = New DevExpress.XtraEditors.TextEdit()
        Me.LblGroupName = New DevExpress.XtraEditors.LabelControl()
        Me.TxtGroupName = New DevExpress.XtraEditors.TextEdit()
        Me.ChkGroupActive = New DevExpress.XtraEditors.CheckEdit()
        Me.TxtGroupID = New DevExpress.XtraEditors.TextEdit()
        Me.PanelGroupCommands = New DevExpress.XtraEditors.PanelControl()
        Me.BtnGroupNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnGroupSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnGroupStop = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnGroupBack = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabPageClassifications = New DevExpress.XtraTab.XtraTabPage()
        Me.GridControlClassifications = New DevExpress.XtraGrid.GridControl()
        Me.GridViewClassifications = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColClassificationID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColClassificationGroupID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColClassificationCode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColClassificationName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColClassificationGroupName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColClassificationStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PanelClassificationEditor = New DevExpress.XtraEditors.PanelControl()
        Me.TableClassificationEditor = New System.Windows.Forms.TableLayoutPanel()
        Me.LblClassificationCode = New DevExpress.XtraEditors.LabelControl()
        Me.TxtClassificationCode = New DevExpress.XtraEditors.TextEdit()
        Me.LblClassificationName = New DevExpress.XtraEditors.LabelControl()
        Me.TxtClassificationName = New DevExpress.XtraEditors.TextEdit()
        Me.LblClassificationGroup = New DevExpress.XtraEditors.LabelControl()
        Me.CboClassificationGroup = New DevExpress.XtraEditors.ButtonEdit()
        Me.ChkClassificationActive = New DevExpress.XtraEditors.CheckEdit()
        Me.TxtClassificationID = New DevExpress.XtraEditors.TextEdit()
        Me.TxtClassificationGroupID = New DevExpress.XtraEditors.TextEdit()
        Me.PanelClassificationCommands = New DevExpress.XtraEditors.PanelControl()
        Me.BtnClassificationNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClassificationSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClassificationStop = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClassificationBack = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.CategoryMenuManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CategoryTreeContextMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XtraTabControlMasters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControlMasters.SuspendLayout()
        Me.XtraTabPageCategories.SuspendLayout()
        CType(Me.TreeListCategories, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelCategoryEditor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelCategoryEditor.SuspendLayout()
        Me.TableCategoryEditor.SuspendLayout()
        CType(Me.TxtCategoryCode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtCategoryName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CboCategoryParent.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpnCategorySortOrder.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtCategoryPath.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkCategoryActive.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtCategoryID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtCategoryParentID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControlCategoryPrinters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControlCategoryPrinters.SuspendLayout()
        Me.TableCategoryPrinters.SuspendLayout()
        CType(Me.CboCategoryTalabyaPrinter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CboCategoryBarPrinter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelCategoryCommands, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelCategoryCommands.SuspendLayout()
        Me.XtraTabPageSeries.SuspendLayout()
        CType(Me.GridControlSeries, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewSeries, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelSeriesEditor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelSeriesEditor.SuspendLayout()
        Me.TableSeriesEditor.SuspendLayout()
        CType(Me.TxtSeriesCode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtSeriesName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtSeriesPrefix.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtSeriesSuffix.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpnSeriesDigitCount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SpnSeriesNextNumber.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkSeriesDefault.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkSeriesAllowManual.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkSeriesActive.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtSeriesID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelSeriesCommands, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelSeriesCommands.SuspendLayout()
        Me.XtraTabPageStores.SuspendLayout()
        CType(Me.GridControlStores, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewStores, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelStoreEditor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelStoreEditor.SuspendLayout()
        Me.TableStoreEditor.SuspendLayout()
        CType(Me.TxtStoreName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CboStoreTree.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CboStoreBranch.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtStoreBranchID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CboCategorySeries.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtCategorySeriesID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtStoreID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtStoreTreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelStoreCommands, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelStoreCommands.SuspendLayout()
        Me.TableStoreCommands.SuspendLayout()
        Me.XtraTabPageGroups.SuspendLayout()
        CType(Me.GridControlGroups, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewGroups, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelGroupEditor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelGroupEditor.SuspendLayout()
        Me.TableGroupEditor.SuspendLayout()
        CType(Me.TxtGroupCode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtGroupName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkGroupActive.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtGroupID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelGroupCommands, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelGroupCommands.SuspendLayout()
        Me.XtraTabPageClassifications.SuspendLayout()
        CType(Me.GridControlClassifications, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewClassifications, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelClassificationEditor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelClassificationEditor.SuspendLayout()
        Me.TableClassificationEditor.SuspendLayout()
        CType(Me.TxtClassificationCode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtClassificationName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CboClassificationGroup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkClassificationActive.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtClassificationID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtClassificationGroupID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelClassificationCommands, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelClassificationCommands.SuspendLayout()
        Me.SuspendLayout()
        '
        'XtraTabControlMasters
        '
        Me.XtraTabControlMasters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabControlMasters.Location = New System.Drawing.Point(0, 0)
        Me.XtraTabControlMasters.Name = "XtraTabControlMasters"
        Me.XtraTabControlMasters.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.XtraTabControlMasters.SelectedTabPage = Me.XtraTabPageCategories
        Me.XtraTabControlMasters.Size = New System.Drawing.Size(450, 696)
        Me.XtraTabControlMasters.TabIndex = 0
        Me.XtraTabControlMasters.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPageCategories, Me.XtraTabPageStores})
        '
        'XtraTabPageCategories
        '
        Me.XtraTabPageCategories.Controls.Add(Me.TreeListCategories)
        Me.XtraTabPageCategories.Controls.Add(Me.GroupControlCategoryPrinters)
        Me.XtraTabPageCategories.Controls.Add(Me.PanelCategoryEditor)
        Me.XtraTabPageCategories.Controls.Add(Me.PanelCategoryCommands)
        Me.XtraTabPageCategories.Name = "XtraTabPageCategories"
        Me.XtraTabPageCategories.Size = New System.Drawing.Size(448, 672)
        Me.XtraTabPageCategories.Text = "الفئات"
        Me.XtraTabPageCategories.ImageOptions.SvgImage = CType(resources.GetObject("XtraTabPageCategories.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.XtraTabPageCategories.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'TreeListCategories
        '
        Me.TreeListCategories.Appearance.FooterPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.TreeListCategories.Appearance.FooterPanel.Options.UseFont = True
        Me.TreeListCategories.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.TreeListCategories.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeListCategories.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeListCategories.Appearance.GroupButton.Options.UseTextOptions = True
        Me.TreeListCategories.Appearance.GroupButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeListCategories.Appearance.GroupButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeListCategories.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.TreeListCategories.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeListCategories.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeListCategories.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.TreeListCategories.Appearance.HeaderPanel.Options.UseFont = True
        Me.TreeListCategories.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.TreeListCategories.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeListCategories.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeListCategories.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.TreeListCategories.Appearance.Row.Options.UseFont = True
        Me.TreeListCategories.Appearance.Row.Options.UseTextOptions = True
        Me.TreeListCategories.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeListCategories.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeListCategories.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.TreeCategoryID, Me.TreeCategoryParentID, Me.TreeCategoryCode, Me.TreeCategoryName, Me.TreeCategoryPath, Me.TreeCategorySortOrder, Me.TreeCategoryStatus, Me.TreeCategoryLegacyCode, Me.TreeCategoryPrinters})
        '
        'TreeCategoryLegacyCode
        '
        Me.TreeCategoryLegacyCode.FieldName = "CategoryCode"
        Me.TreeCategoryLegacyCode.Name = "TreeCategoryLegacyCode"
        Me.TreeCategoryLegacyCode.MinWidth = 90
        Me.TreeCategoryLegacyCode.OptionsColumn.ShowInCustomizationForm = False
        Me.TreeListCategories.OptionsFind.FindFilterColumns = "CategoryName;DisplayHierarchyCode;CategoryCode;DisplayPath"
        Me.TreeListCategories.OptionsMenu.EnableNodeMenu = False
        Me.TreeListCategories.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeListCategories.HorzScrollVisibility = DevExpress.XtraTreeList.ScrollVisibility.Never
        Me.TreeListCategories.KeyFieldName = "CategoryID"
        Me.TreeListCategories.Location = New System.Drawing.Point(0, 78)
        Me.TreeListCategories.Name = "TreeListCategories"
        Me.TreeListCategories.OptionsBehavior.Editable = False
        Me.TreeListCategories.OptionsFind.AlwaysVisible = True
        Me.TreeListCategories.OptionsFind.FindMode = DevExpress.XtraTreeList.FindMode.Always
        Me.TreeListCategories.OptionsFind.FindNullPrompt = "أدخل الكود أو الاسم للبحث..."
        Me.TreeListCategories.OptionsFind.ShowFindButton = False
        Me.TreeListCategories.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.TreeListCategories.OptionsView.AutoWidth = True
        Me.TreeListCategories.OptionsView.FocusRectStyle = DevExpress.XtraTreeList.DrawFocusRectStyle.RowFullFocus
        Me.TreeListCategories.OptionsView.ShowIndicator = False
        Me.TreeListCategories.ParentFieldName = "ParentCategoryID"
        Me.TreeListCategories.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeListCategories.Size = New System.Drawing.Size(448, 549)
        Me.TreeListCategories.TabIndex = 2
        '
        'TreeCategoryID
        '
        Me.TreeCategoryID.Caption = "المعرف"
        Me.TreeCategoryID.FieldName = "CategoryID"
        Me.TreeCategoryID.Name = "TreeCategoryID"
        Me.TreeCategoryID.MinWidth = 90
        Me.TreeCategoryID.OptionsColumn.ShowInCustomizationForm = False
        '
        'TreeCategoryParentID
        '
        Me.TreeCategoryParentID.Caption = "معرف الأصل"
        Me.TreeCategoryParentID.FieldName = "ParentCategoryID"
        Me.TreeCategoryParentID.Name = "TreeCategoryParentID"
        Me.TreeCategoryParentID.MinWidth = 90
        Me.TreeCategoryParentID.OptionsColumn.ShowInCustomizationForm = False
        '
        'TreeCategoryName
        '
        Me.TreeCategoryName.Caption = "الاسم"
        Me.TreeCategoryName.AppearanceCell.Options.UseTextOptions = True
        Me.TreeCategoryName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCategoryName.AppearanceHeader.Options.UseTextOptions = True
        Me.TreeCategoryName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCategoryName.FieldName = "CategoryName"
        Me.TreeCategoryName.MinWidth = 130
        Me.TreeCategoryName.Name = "TreeCategoryName"
        Me.TreeCategoryName.Visible = True
        Me.TreeCategoryName.VisibleIndex = 1
        Me.TreeCategoryName.Width = 135
        '
        'TreeCategoryCode
        '
        Me.TreeCategoryCode.Caption = "كود الفئة"
        Me.TreeCategoryCode.FieldName = "DisplayHierarchyCode"
        Me.TreeCategoryCode.MinWidth = 180
        Me.TreeCategoryCode.Name = "TreeCategoryCode"
        Me.TreeCategoryCode.OptionsColumn.FixedWidth = True
        Me.TreeCategoryCode.Visible = True
        Me.TreeCategoryCode.VisibleIndex = 0
        Me.TreeCategoryCode.Width = 180
        Me.TreeCategoryCode.AppearanceCell.Options.UseTextOptions = True
        Me.TreeCategoryCode.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCategoryCode.AppearanceHeader.Options.UseTextOptions = True
        Me.TreeCategoryCode.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        '
        'TreeCategoryPath
        '
        Me.TreeCategoryPath.Caption = "مسار الفئة الأب"
        Me.TreeCategoryPath.FieldName = "ParentDisplayPath"
        Me.TreeCategoryPath.MinWidth = 110
        Me.TreeCategoryPath.Name = "TreeCategoryPath"
        Me.TreeCategoryPath.Visible = False
        Me.TreeCategoryPath.OptionsColumn.ShowInCustomizationForm = False
        Me.TreeCategoryPath.VisibleIndex = -1
        Me.TreeCategoryPath.Width = 120
        '
        'TreeCategorySortOrder
        '
        Me.TreeCategorySortOrder.Caption = "الترتيب"
        Me.TreeCategorySortOrder.FieldName = "SortOrder"
        Me.TreeCategorySortOrder.MinWidth = 52
        Me.TreeCategorySortOrder.Name = "TreeCategorySortOrder"
        Me.TreeCategorySortOrder.OptionsColumn.FixedWidth = True
        Me.TreeCategorySortOrder.Visible = False
        Me.TreeCategorySortOrder.OptionsColumn.ShowInCustomizationForm = False
        Me.TreeCategorySortOrder.VisibleIndex = -1
        Me.TreeCategorySortOrder.Width = 52
        '
        'TreeCategoryStatus
        '
        Me.TreeCategoryStatus.Caption = "الحالة"
        Me.TreeCategoryStatus.FieldName = "IsActive"
        Me.TreeCategoryStatus.Name = "TreeCategoryStatus"
        Me.TreeCategoryStatus.MinWidth = 90
        Me.TreeCategoryStatus.OptionsColumn.ShowInCustomizationForm = False
        Me.TreeCategoryStatus.Visible = False
        Me.TreeCategoryStatus.VisibleIndex = -1
        '
        'TreeCategoryPrinters
        '
        Me.TreeCategoryPrinters.Caption = "الطابعات"
        Me.TreeCategoryPrinters.AppearanceCell.Options.UseTextOptions = True
        Me.TreeCategoryPrinters.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCategoryPrinters.AppearanceHeader.Options.UseTextOptions = True
        Me.TreeCategoryPrinters.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeCategoryPrinters.FieldName = "PrinterSummary"
        Me.TreeCategoryPrinters.Name = "TreeCategoryPrinters"
        Me.TreeCategoryPrinters.MinWidth = 90
        Me.TreeCategoryPrinters.OptionsColumn.ShowInCustomizationForm = False
        Me.TreeCategoryPrinters.Visible = False
        Me.TreeCategoryPrinters.VisibleIndex = -1
        '
        'CategoryMenuManager
        '
        Me.CategoryMenuManager.Form = Me
        Me.CategoryMenuManager.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.MenuCategoryAddRoot, Me.MenuCategoryEdit, Me.MenuCategoryAddChild, Me.MenuCategoryAddSibling})
        Me.CategoryMenuManager.MaxItemId = 6
        '
        'CategoryTreeContextMenu
        '
        Me.CategoryTreeContextMenu.Manager = Me.CategoryMenuManager
        Me.CategoryTreeContextMenu.Name = "CategoryTreeContextMenu"
        Me.CategoryTreeContextMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.MenuCategoryAddRoot), New DevExpress.XtraBars.LinkPersistInfo(Me.MenuCategoryEdit), New DevExpress.XtraBars.LinkPersistInfo(Me.MenuCategoryAddChild), New DevExpress.XtraBars.LinkPersistInfo(Me.MenuCategoryAddSibling)})
        '
        'MenuCategoryAddSibling
        '
        Me.MenuCategoryAddSibling.Name = "MenuCategoryAddSibling"
        Me.MenuCategoryAddSibling.Caption = "إضافة فئة في نفس المستوى"
        Me.MenuCategoryAddSibling.Id = 1
        Me.MenuCategoryAddSibling.ImageOptions.SvgImage = CType(resources.GetObject("MenuCategoryAddSibling.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.MenuCategoryAddSibling.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        '
        'MenuCategoryAddRoot
        '
        Me.MenuCategoryAddRoot.Name = "MenuCategoryAddRoot"
        Me.MenuCategoryAddRoot.Caption = "إضافة فئة رئيسية"
        Me.MenuCategoryAddRoot.Id = 0
        Me.MenuCategoryAddRoot.ImageOptions.SvgImage = CType(resources.GetObject("MenuCategoryAddRoot.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.MenuCategoryAddRoot.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        '
        'MenuCategoryAddChild
        '
        Me.MenuCategoryAddChild.Name = "MenuCategoryAddChild"
        Me.MenuCategoryAddChild.Caption = "إضافة فئة فرعية"
        Me.MenuCategoryAddChild.Id = 2
        Me.MenuCategoryAddChild.ImageOptions.SvgImage = CType(resources.GetObject("MenuCategoryAddChild.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.MenuCategoryAddChild.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        '
        'MenuCategoryEdit
        '
        Me.MenuCategoryEdit.Name = "MenuCategoryEdit"
        Me.MenuCategoryEdit.Caption = "تعديل الفئة"
        Me.MenuCategoryEdit.Id = 3
        Me.MenuCategoryEdit.ImageOptions.SvgImage = CType(resources.GetObject("MenuCategoryEdit.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.MenuCategoryEdit.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        '
        'PanelCategoryEditor
        '
        Me.PanelCategoryEditor.Controls.Add(Me.TableCategoryEditor)
        Me.PanelCategoryEditor.Controls.Add(Me.TxtCategoryID)
        Me.PanelCategoryEditor.Controls.Add(Me.TxtCategoryParentID)
        Me.PanelCategoryEditor.Controls.Add(Me.LblCategoryParent)
        Me.PanelCategoryEditor.Controls.Add(Me.CboCategoryParent)
        Me.PanelCategoryEditor.Controls.Add(Me.LblCategorySortOrder)
        Me.PanelCategoryEditor.Controls.Add(Me.SpnCategorySortOrder)
        Me.PanelCategoryEditor.Controls.Add(Me.LblCategoryPath)
        Me.PanelCategoryEditor.Controls.Add(Me.TxtCategoryPath)
        Me.PanelCategoryEditor.Controls.Add(Me.ChkCategoryActive)
        Me.PanelCategoryEditor.Controls.Add(Me.TxtCategorySeriesID)
        Me.PanelCategoryEditor.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelCategoryEditor.Location = New System.Drawing.Point(0, 0)
        Me.PanelCategoryEditor.Name = "PanelCategoryEditor"
        Me.PanelCategoryEditor.Size = New System.Drawing.Size(448, 110)
        Me.PanelCategoryEditor.TabIndex = 0
        '
        'TableCategoryEditor
        '
        Me.TableCategoryEditor.ColumnCount = 2
        Me.TableCategoryEditor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 88.0!))
        Me.TableCategoryEditor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableCategoryEditor.Controls.Add(Me.LblCategoryCode, 0, 0)
        Me.TableCategoryEditor.Controls.Add(Me.TxtCategoryCode, 1, 0)
        Me.TableCategoryEditor.Controls.Add(Me.LblCategoryName, 0, 1)
        Me.TableCategoryEditor.Controls.Add(Me.TxtCategoryName, 1, 1)
        Me.TableCategoryEditor.Controls.Add(Me.LblCategorySeries, 0, 2)
        Me.TableCategoryEditor.Controls.Add(Me.CboCategorySeries, 1, 2)
        Me.TableCategoryEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableCategoryEditor.Name = "TableCategoryEditor"
        Me.TableCategoryEditor.Padding = New System.Windows.Forms.Padding(4)
        Me.TableCategoryEditor.RowCount = 3
        Me.TableCategoryEditor.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33!))
        Me.TableCategoryEditor.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33!))
        Me.TableCategoryEditor.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.34!))
        Me.TableCategoryEditor.TabIndex = 0
        '
        'LblCategoryCode
        '
        Me.LblCategoryCode.Appearance.Options.UseTextOptions = True
        Me.LblCategoryCode.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblCategoryCode.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblCategoryCode.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblCategoryCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblCategoryCode.Location = New System.Drawing.Point(355, 7)
        Me.LblCategoryCode.Name = "LblCategoryCode"
        Me.LblCategoryCode.Size = New System.Drawing.Size(82, 28)
        Me.LblCategoryCode.TabIndex = 0
        Me.LblCategoryCode.Text = "الكود :"
        '
        'TxtCategoryCode
        '
        Me.TxtCategoryCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtCategoryCode.Location = New System.Drawing.Point(225, 7)
        Me.TxtCategoryCode.Name = "TxtCategoryCode"
        Me.TxtCategoryCode.Properties.MaxLength = 30
        Me.TxtCategoryCode.Properties.ReadOnly = True
        Me.TxtCategoryCode.Size = New System.Drawing.Size(124, 22)
        Me.TxtCategoryCode.TabIndex = 0
        '
        'LblCategoryName
        '
        Me.LblCategoryName.Appearance.Options.UseTextOptions = True
        Me.LblCategoryName.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblCategoryName.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblCategoryName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblCategoryName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblCategoryName.Location = New System.Drawing.Point(137, 7)
        Me.LblCategoryName.Name = "LblCategoryName"
        Me.LblCategoryName.Size = New System.Drawing.Size(82, 28)
        Me.LblCategoryName.TabIndex = 1
        Me.LblCategoryName.Text = "الاسم :"
        '
        'TxtCategoryName
        '
        Me.TxtCategoryName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtCategoryName.Location = New System.Drawing.Point(7, 7)
        Me.TxtCategoryName.Name = "TxtCategoryName"
        Me.TxtCategoryName.Properties.MaxLength = 200
        Me.TxtCategoryName.Size = New System.Drawing.Size(124, 22)
        Me.TxtCategoryName.TabIndex = 1
        '
        'LblCategorySeries
        '
        Me.LblCategorySeries.Appearance.Options.UseTextOptions = True
        Me.LblCategorySeries.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblCategorySeries.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblCategorySeries.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblCategorySeries.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblCategorySeries.Location = New System.Drawing.Point(355, 73)
        Me.LblCategorySeries.Name = "LblCategorySeries"
        Me.LblCategorySeries.Size = New System.Drawing.Size(82, 30)
        Me.LblCategorySeries.TabIndex = 2
        Me.LblCategorySeries.Text = "تسلسل الأرقام :"
        '
        'CboCategorySeries
        '
        Me.CboCategorySeries.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CboCategorySeries.Location = New System.Drawing.Point(7, 73)
        Me.CboCategorySeries.Name = "CboCategorySeries"
        Me.CboCategorySeries.Properties.Appearance.Options.UseTextOptions = True
        Me.CboCategorySeries.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CboCategorySeries.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.CboCategorySeries.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CboCategorySeries.Size = New System.Drawing.Size(342, 22)
        Me.CboCategorySeries.TabIndex = 2
        Me.CboCategorySeries.ToolTip = "تسلسل أكواد الأصناف الجديدة في هذه الفئة (اختياري؛ الفارغ يرث من الفئة الأب ثم ا" &
    "لافتراضي). + لإضافة أو تعديل تسلسل"
        '
        'TxtCategorySeriesID
        '
        Me.TxtCategorySeriesID.Location = New System.Drawing.Point(26, 2)
        Me.TxtCategorySeriesID.Name = "TxtCategorySeriesID"
        Me.TxtCategorySeriesID.Size = New System.Drawing.Size(10, 22)
        Me.TxtCategorySeriesID.TabIndex = 9
        Me.TxtCategorySeriesID.TabStop = False
        Me.TxtCategorySeriesID.Visible = False
        '
        'LblCategoryParent
        '
        Me.LblCategoryParent.Appearance.Options.UseTextOptions = True
        Me.LblCategoryParent.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblCategoryParent.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblCategoryParent.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblCategoryParent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblCategoryParent.Location = New System.Drawing.Point(355, 41)
        Me.LblCategoryParent.Name = "LblCategoryParent"
        Me.LblCategoryParent.Visible = False
        Me.LblCategoryParent.Size = New System.Drawing.Size(82, 28)
        Me.LblCategoryParent.TabIndex = 2
        Me.LblCategoryParent.Text = "الفئة الأصل :"
        '
        'CboCategoryParent
        '
        Me.CboCategoryParent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CboCategoryParent.Location = New System.Drawing.Point(225, 41)
        Me.CboCategoryParent.Name = "CboCategoryParent"
        Me.CboCategoryParent.Visible = False
        Me.CboCategoryParent.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.CboCategoryParent.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CboCategoryParent.Size = New System.Drawing.Size(124, 22)
        Me.CboCategoryParent.TabIndex = 2
        '
        'LblCategorySortOrder
        '
        Me.LblCategorySortOrder.Appearance.Options.UseTextOptions = True
        Me.LblCategorySortOrder.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblCategorySortOrder.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblCategorySortOrder.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblCategorySortOrder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblCategorySortOrder.Location = New System.Drawing.Point(137, 41)
        Me.LblCategorySortOrder.Name = "LblCategorySortOrder"
        Me.LblCategorySortOrder.Visible = False
        Me.LblCategorySortOrder.Size = New System.Drawing.Size(82, 28)
        Me.LblCategorySortOrder.TabIndex = 3
        Me.LblCategorySortOrder.Text = "الترتيب :"
        '
        'SpnCategorySortOrder
        '
        Me.SpnCategorySortOrder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpnCategorySortOrder.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.SpnCategorySortOrder.Location = New System.Drawing.Point(7, 41)
        Me.SpnCategorySortOrder.Name = "SpnCategorySortOrder"
        Me.SpnCategorySortOrder.Visible = False
        Me.SpnCategorySortOrder.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SpnCategorySortOrder.Properties.IsFloatValue = False
        Me.SpnCategorySortOrder.Properties.MaskSettings.Set("mask", "N0")
        Me.SpnCategorySortOrder.Properties.MaxValue = New Decimal(New Integer() {2147483647, 0, 0, 0})
        Me.SpnCategorySortOrder.Size = New System.Drawing.Size(124, 22)
        Me.SpnCategorySortOrder.TabIndex = 3
        '
        'LblCategoryPath
        '
        Me.LblCategoryPath.Appearance.Options.UseTextOptions = True
        Me.LblCategoryPath.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblCategoryPath.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblCategoryPath.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblCategoryPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblCategoryPath.Location = New System.Drawing.Point(355, 75)
        Me.LblCategoryPath.Name = "LblCategoryPath"
        Me.LblCategoryPath.Visible = False
        Me.LblCategoryPath.Size = New System.Drawing.Size(82, 30)
        Me.LblCategoryPath.TabIndex = 4
        Me.LblCategoryPath.Text = "المسار :"
        '
        'TxtCategoryPath
        '
        Me.TxtCategoryPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtCategoryPath.Location = New System.Drawing.Point(137, 75)
        Me.TxtCategoryPath.Name = "TxtCategoryPath"
        Me.TxtCategoryPath.Visible = False
        Me.TxtCategoryPath.Properties.ReadOnly = True
        Me.TxtCategoryPath.Size = New System.Drawing.Size(212, 22)
        Me.TxtCategoryPath.TabIndex = 4
        '
        'ChkCategoryActive
        '
        Me.ChkCategoryActive.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChkCategoryActive.Location = New System.Drawing.Point(7, 75)
        Me.ChkCategoryActive.Name = "ChkCategoryActive"
        Me.ChkCategoryActive.Properties.Caption = "نشط"
        Me.ChkCategoryActive.Size = New System.Drawing.Size(124, 30)
        Me.ChkCategoryActive.TabIndex = 5
        Me.ChkCategoryActive.Visible = False
        '
        'TxtCategoryID
        '
        Me.TxtCategoryID.Location = New System.Drawing.Point(2, 2)
        Me.TxtCategoryID.Name = "TxtCategoryID"
        Me.TxtCategoryID.Size = New System.Drawing.Size(10, 22)
        Me.TxtCategoryID.TabIndex = 1
        Me.TxtCategoryID.Visible = False
        '
        'TxtCategoryParentID
        '
        Me.TxtCategoryParentID.Location = New System.Drawing.Point(14, 2)
        Me.TxtCategoryParentID.Name = "TxtCategoryParentID"
        Me.TxtCategoryParentID.Size = New System.Drawing.Size(10, 22)
        Me.TxtCategoryParentID.TabIndex = 2
        Me.TxtCategoryParentID.Visible = False
        '
        'GroupControlCategoryPrinters
        '
        Me.GroupControlCategoryPrinters.Controls.Add(Me.TableCategoryPrinters)
        Me.GroupControlCategoryPrinters.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControlCategoryPrinters.Location = New System.Drawing.Point(0, 78)
        Me.GroupControlCategoryPrinters.Name = "GroupControlCategoryPrinters"
        Me.GroupControlCategoryPrinters.Size = New System.Drawing.Size(448, 96)
        Me.GroupControlCategoryPrinters.TabIndex = 1
        Me.GroupControlCategoryPrinters.Text = "طابعات المطعم (تورث للفئات الفرعية)"
        Me.GroupControlCategoryPrinters.Visible = False
        '
        'TableCategoryPrinters
        '
        Me.TableCategoryPrinters.ColumnCount = 2
        Me.TableCategoryPrinters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 88.0!))
        Me.TableCategoryPrinters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableCategoryPrinters.Controls.Add(Me.LblCategoryTalabyaPrinter, 0, 0)
        Me.TableCategoryPrinters.Controls.Add(Me.CboCategoryTalabyaPrinter, 1, 0)
        Me.TableCategoryPrinters.Controls.Add(Me.LblCategoryBarPrinter, 0, 1)
        Me.TableCategoryPrinters.Controls.Add(Me.CboCategoryBarPrinter, 1, 1)
        Me.TableCategoryPrinters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableCategoryPrinters.Name = "TableCategoryPrinters"
        Me.TableCategoryPrinters.Padding = New System.Windows.Forms.Padding(4)
        Me.TableCategoryPrinters.RowCount = 2
        Me.TableCategoryPrinters.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableCategoryPrinters.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableCategoryPrinters.TabIndex = 0
        '
        'LblCategoryTalabyaPrinter
        '
        Me.LblCategoryTalabyaPrinter.Appearance.Options.UseTextOptions = True
        Me.LblCategoryTalabyaPrinter.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblCategoryTalabyaPrinter.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblCategoryTalabyaPrinter.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblCategoryTalabyaPrinter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblCategoryTalabyaPrinter.Location = New System.Drawing.Point(355, 7)
        Me.LblCategoryTalabyaPrinter.Name = "LblCategoryTalabyaPrinter"
        Me.LblCategoryTalabyaPrinter.Size = New System.Drawing.Size(82, 28)
        Me.LblCategoryTalabyaPrinter.TabIndex = 0
        Me.LblCategoryTalabyaPrinter.Text = "طابعة الطلبية :"
        '
        'CboCategoryTalabyaPrinter
        '
        Me.CboCategoryTalabyaPrinter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CboCategoryTalabyaPrinter.EnterMoveNextControl = True
        Me.CboCategoryTalabyaPrinter.Location = New System.Drawing.Point(7, 7)
        Me.CboCategoryTalabyaPrinter.Name = "CboCategoryTalabyaPrinter"
        Me.CboCategoryTalabyaPrinter.Properties.Appearance.Options.UseTextOptions = True
        Me.CboCategoryTalabyaPrinter.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CboCategoryTalabyaPrinter.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CboCategoryTalabyaPrinter.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CboCategoryTalabyaPrinter.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CboCategoryTalabyaPrinter.Size = New System.Drawing.Size(342, 22)
        Me.CboCategoryTalabyaPrinter.TabIndex = 0
        Me.CboCategoryTalabyaPrinter.ToolTip = "طابعة المطبخ لهذه الفئة؛ «بدون» تعني وراثة طابعة الفئة الأعلى"
        '
        'LblCategoryBarPrinter
        '
        Me.LblCategoryBarPrinter.Appearance.Options.UseTextOptions = True
        Me.LblCategoryBarPrinter.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblCategoryBarPrinter.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblCategoryBarPrinter.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblCategoryBarPrinter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblCategoryBarPrinter.Location = New System.Drawing.Point(355, 41)
        Me.LblCategoryBarPrinter.Name = "LblCategoryBarPrinter"
        Me.LblCategoryBarPrinter.Size = New System.Drawing.Size(82, 28)
        Me.LblCategoryBarPrinter.TabIndex = 1
        Me.LblCategoryBarPrinter.Text = "طابعة البار :"
        '
        'CboCategoryBarPrinter
        '
        Me.CboCategoryBarPrinter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CboCategoryBarPrinter.EnterMoveNextControl = True
        Me.CboCategoryBarPrinter.Location = New System.Drawing.Point(7, 41)
        Me.CboCategoryBarPrinter.Name = "CboCategoryBarPrinter"
        Me.CboCategoryBarPrinter.Properties.Appearance.Options.UseTextOptions = True
        Me.CboCategoryBarPrinter.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CboCategoryBarPrinter.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CboCategoryBarPrinter.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CboCategoryBarPrinter.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CboCategoryBarPrinter.Size = New System.Drawing.Size(342, 22)
        Me.CboCategoryBarPrinter.TabIndex = 1
        Me.CboCategoryBarPrinter.ToolTip = "طابعة البار لهذه الفئة؛ «بدون» تعني وراثة طابعة الفئة الأعلى"
        '
        'PanelCategoryCommands
        '
        Me.PanelCategoryCommands.Controls.Add(Me.TableCategoryCommands)
        Me.TableCategoryCommands.ColumnCount = 4
        Me.TableCategoryCommands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableCategoryCommands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableCategoryCommands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableCategoryCommands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableCategoryCommands.RowCount = 1
        Me.TableCategoryCommands.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableCategoryCommands.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TableCategoryCommands.Dock = System.Windows.Forms.DockStyle.Right
        Me.TableCategoryCommands.Name = "TableCategoryCommands"
        Me.TableCategoryCommands.Size = New System.Drawing.Size(228, 47)
        Me.TableCategoryCommands.Controls.Add(Me.BtnCategorySave, 0, 0)
        Me.TableCategoryCommands.Controls.Add(Me.BtnCategoryNew, 1, 0)
        Me.TableCategoryCommands.Controls.Add(Me.BtnCategoryDelete, 2, 0)
        Me.TableCategoryCommands.Controls.Add(Me.BtnCategoryBack, 3, 0)
        Me.PanelCategoryCommands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelCategoryCommands.Location = New System.Drawing.Point(0, 627)
        Me.PanelCategoryCommands.Name = "PanelCategoryCommands"
        Me.PanelCategoryCommands.Size = New System.Drawing.Size(448, 51)
        Me.PanelCategoryCommands.TabIndex = 3
        '
        'BtnCategoryNew
        '
        Me.BtnCategoryNew.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnCategoryNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnCategoryNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnCategoryNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnCategoryNew.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnCategoryNew.Location = New System.Drawing.Point(340, 2)
        Me.BtnCategoryNew.Name = "BtnCategoryNew"
        Me.BtnCategoryNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCategoryNew.Size = New System.Drawing.Size(51, 41)
        Me.BtnCategoryNew.TabIndex = 1
        Me.BtnCategoryNew.ToolTip = "إضافة فئة رئيسية جديدة"
        '
        'BtnCategorySave
        '
        Me.BtnCategorySave.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnCategorySave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnCategorySave.ImageOptions.SvgImage = CType(resources.GetObject("BtnCategorySave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnCategorySave.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnCategorySave.Location = New System.Drawing.Point(393, 2)
        Me.BtnCategorySave.Name = "BtnCategorySave"
        Me.BtnCategorySave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCategorySave.Size = New System.Drawing.Size(51, 41)
        Me.BtnCategorySave.TabIndex = 0
        Me.BtnCategorySave.ToolTip = "حفظ"
        '
        'BtnCategoryStop
        '
        Me.BtnCategoryStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnCategoryStop.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnCategoryStop.ImageOptions.SvgImage = CType(resources.GetObject("BtnCategoryStop.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnCategoryStop.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnCategoryStop.Location = New System.Drawing.Point(287, 2)
        Me.BtnCategoryStop.Name = "BtnCategoryStop"
        Me.BtnCategoryStop.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCategoryStop.Size = New System.Drawing.Size(51, 41)
        Me.BtnCategoryStop.TabIndex = 2
        Me.BtnCategoryStop.ToolTip = "إيقاف"
        Me.BtnCategoryStop.Visible = False
        '
        'BtnCategoryDelete
        '
        Me.BtnCategoryDelete.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnCategoryDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnCategoryDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnCategoryDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnCategoryDelete.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnCategoryDelete.Name = "BtnCategoryDelete"
        Me.BtnCategoryDelete.Size = New System.Drawing.Size(51, 41)
        Me.BtnCategoryDelete.TabIndex = 2
        Me.BtnCategoryDelete.ToolTip = "حذف الفئة غير المرتبطة"
        Me.BtnCategoryDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        '
        'BtnCategoryBack
        '
        Me.BtnCategoryBack.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnCategoryBack.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnCategoryBack.ImageOptions.SvgImage = CType(resources.GetObject("BtnCategoryBack.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnCategoryBack.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnCategoryBack.Location = New System.Drawing.Point(234, 2)
        Me.BtnCategoryBack.Name = "BtnCategoryBack"
        Me.BtnCategoryBack.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCategoryBack.Size = New System.Drawing.Size(51, 41)
        Me.BtnCategoryBack.TabIndex = 3
        Me.BtnCategoryBack.ToolTip = "رجوع"
        '
        'XtraTabPageSeries
        '
        Me.XtraTabPageSeries.Controls.Add(Me.GridControlSeries)
        Me.XtraTabPageSeries.Controls.Add(Me.PanelSeriesEditor)
        Me.XtraTabPageSeries.Controls.Add(Me.PanelSeriesCommands)
        Me.XtraTabPageSeries.Name = "XtraTabPageSeries"
        Me.XtraTabPageSeries.Size = New System.Drawing.Size(448, 672)
        Me.XtraTabPageSeries.Text = "سلاسل الأرقام"
        Me.XtraTabPageSeries.ImageOptions.SvgImage = CType(resources.GetObject("XtraTabPageSeries.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.XtraTabPageSeries.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'GridControlSeries
        '
        Me.GridControlSeries.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControlSeries.Location = New System.Drawing.Point(0, 160)
        Me.GridControlSeries.MainView = Me.GridViewSeries
        Me.GridControlSeries.Name = "GridControlSeries"
        Me.GridControlSeries.Size = New System.Drawing.Size(448, 467)
        Me.GridControlSeries.TabIndex = 1
        Me.GridControlSeries.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewSeries})
        '
        'GridViewSeries
        '
        Me.GridViewSeries.Appearance.FooterPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewSeries.Appearance.FooterPanel.Options.UseFont = True
        Me.GridViewSeries.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewSeries.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSeries.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSeries.Appearance.GroupFooter.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewSeries.Appearance.GroupFooter.Options.UseFont = True
        Me.GridViewSeries.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridViewSeries.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSeries.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSeries.Appearance.GroupRow.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewSeries.Appearance.GroupRow.Options.UseFont = True
        Me.GridViewSeries.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridViewSeries.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSeries.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSeries.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.GridViewSeries.Appearance.HeaderPanel.Options.UseFont = True
        Me.GridViewSeries.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewSeries.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSeries.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSeries.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewSeries.Appearance.Row.Options.UseFont = True
        Me.GridViewSeries.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewSeries.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewSeries.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewSeries.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColSeriesID, Me.ColSeriesCode, Me.ColSeriesName, Me.ColSeriesPrefix, Me.ColSeriesSuffix, Me.ColSeriesDigitCount, Me.ColSeriesNextNumber, Me.ColSeriesDefault, Me.ColSeriesAllowManual, Me.ColSeriesStatus})
        Me.GridViewSeries.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.GridViewSeries.GridControl = Me.GridControlSeries
        Me.GridViewSeries.Name = "GridViewSeries"
        Me.GridViewSeries.OptionsBehavior.Editable = False
        Me.GridViewSeries.OptionsFind.AlwaysVisible = True
        Me.GridViewSeries.OptionsFind.FindMode = DevExpress.XtraEditors.FindMode.Always
        Me.GridViewSeries.OptionsFind.FindNullPrompt = "أدخل الكود أو الاسم للبحث..."
        Me.GridViewSeries.OptionsFind.ShowFindButton = False
        Me.GridViewSeries.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewSeries.OptionsView.ColumnAutoWidth = False
        Me.GridViewSeries.OptionsView.ShowAutoFilterRow = True
        Me.GridViewSeries.OptionsView.ShowGroupPanel = False
        Me.GridViewSeries.OptionsView.ShowIndicator = False
        '
        'ColSeriesID
        '
        Me.ColSeriesID.Caption = "المعرف"
        Me.ColSeriesID.FieldName = "SeriesID"
        Me.ColSeriesID.Name = "ColSeriesID"
        Me.ColSeriesID.MinWidth = 90
        Me.ColSeriesID.OptionsColumn.AllowEdit = False
        Me.ColSeriesID.OptionsColumn.ShowInCustomizationForm = False
        '
        'ColSeriesCode
        '
        Me.ColSeriesCode.Caption = "الكود"
        Me.ColSeriesCode.AppearanceCell.Options.UseTextOptions = True
        Me.ColSeriesCode.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColSeriesCode.AppearanceHeader.Options.UseTextOptions = True
        Me.ColSeriesCode.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColSeriesCode.FieldName = "SeriesCode"
        Me.ColSeriesCode.Name = "ColSeriesCode"
        Me.ColSeriesCode.MinWidth = 90
        Me.ColSeriesCode.OptionsColumn.AllowEdit = False
        Me.ColSeriesCode.Visible = True
        Me.ColSeriesCode.VisibleIndex = 0
        '
        'ColSeriesName
        '
        Me.ColSeriesName.Caption = "السلسلة"
        Me.ColSeriesName.AppearanceCell.Options.UseTextOptions = True
        Me.ColSeriesName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColSeriesName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColSeriesName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColSeriesName.FieldName = "SeriesName"
        Me.ColSeriesName.Name = "ColSeriesName"
        Me.ColSeriesName.MinWidth = 90
        Me.ColSeriesName.OptionsColumn.AllowEdit = False
        Me.ColSeriesName.Visible = True
        Me.ColSeriesName.VisibleIndex = 1
        Me.ColSeriesName.Width = 110
        '
        'ColSeriesPrefix
        '
        Me.ColSeriesPrefix.Caption = "البادئة"
        Me.ColSeriesPrefix.AppearanceCell.Options.UseTextOptions = True
        Me.ColSeriesPrefix.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColSeriesPrefix.AppearanceHeader.Options.UseTextOptions = True
        Me.ColSeriesPrefix.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColSeriesPrefix.FieldName = "Prefix"
        Me.ColSeriesPrefix.Name = "ColSeriesPrefix"
        Me.ColSeriesPrefix.MinWidth = 90
        Me.ColSeriesPrefix.OptionsColumn.AllowEdit = False
        Me.ColSeriesPrefix.Visible = True
        Me.ColSeriesPrefix.VisibleIndex = 2
        Me.ColSeriesPrefix.Width = 62
        '
        'ColSeriesSuffix
        '
        Me.ColSeriesSuffix.Caption = "اللاحقة"
        Me.ColSeriesSuffix.AppearanceCell.Options.UseTextOptions = True
        Me.ColSeriesSuffix.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColSeriesSuffix.AppearanceHeader.Options.UseTextOptions = True
        Me.ColSeriesSuffix.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColSeriesSuffix.FieldName = "Suffix"
        Me.ColSeriesSuffix.Name = "ColSeriesSuffix"
        Me.ColSeriesSuffix.MinWidth = 90
        Me.ColSeriesSuffix.OptionsColumn.AllowEdit = False
        Me.ColSeriesSuffix.Visible = True
        Me.ColSeriesSuffix.VisibleIndex = 3
        Me.ColSeriesSuffix.Width = 62
        '
        'ColSeriesDigitCount
        '
        Me.ColSeriesDigitCount.Caption = "الخانات"
        Me.ColSeriesDigitCount.AppearanceCell.Options.UseTextOptions = True
        Me.ColSeriesDigitCount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColSeriesDigitCount.AppearanceHeader.Options.UseTextOptions = True
        Me.ColSeriesDigitCount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColSeriesDigitCount.FieldName = "DigitCount"
        Me.ColSeriesDigitCount.Name = "ColSeriesDigitCount"
        Me.ColSeriesDigitCount.MinWidth = 90
        Me.ColSeriesDigitCount.OptionsColumn.AllowEdit = False
        Me.ColSeriesDigitCount.Visible = True
        Me.ColSeriesDigitCount.VisibleIndex = 4
        Me.ColSeriesDigitCount.Width = 55
        '
        'ColSeriesNextNumber
        '
        Me.ColSeriesNextNumber.Caption = "التالي"
        Me.ColSeriesNextNumber.AppearanceCell.Options.UseTextOptions = True
        Me.ColSeriesNextNumber.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColSeriesNextNumber.AppearanceHeader.Options.UseTextOptions = True
        Me.ColSeriesNextNumber.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColSeriesNextNumber.FieldName = "NextNumber"
        Me.ColSeriesNextNumber.Name = "ColSeriesNextNumber"
        Me.ColSeriesNextNumber.MinWidth = 90
        Me.ColSeriesNextNumber.OptionsColumn.AllowEdit = False
        Me.ColSeriesNextNumber.Visible = True
        Me.ColSeriesNextNumber.VisibleIndex = 5
        Me.ColSeriesNextNumber.Width = 72
        '
        'ColSeriesDefault
        '
        Me.ColSeriesDefault.Caption = "افتراضية"
        Me.ColSeriesDefault.AppearanceCell.Options.UseTextOptions = True
        Me.ColSeriesDefault.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColSeriesDefault.AppearanceHeader.Options.UseTextOptions = True
        Me.ColSeriesDefault.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColSeriesDefault.FieldName = "IsDefault"
        Me.ColSeriesDefault.Name = "ColSeriesDefault"
        Me.ColSeriesDefault.MinWidth = 90
        Me.ColSeriesDefault.OptionsColumn.AllowEdit = False
        Me.ColSeriesDefault.Visible = True
        Me.ColSeriesDefault.VisibleIndex = 6
        Me.ColSeriesDefault.Width = 60
        '
        'ColSeriesAllowManual
        '
        Me.ColSeriesAllowManual.Caption = "يدوي"
        Me.ColSeriesAllowManual.AppearanceCell.Options.UseTextOptions = True
        Me.ColSeriesAllowManual.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColSeriesAllowManual.AppearanceHeader.Options.UseTextOptions = True
        Me.ColSeriesAllowManual.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColSeriesAllowManual.FieldName = "AllowManual"
        Me.ColSeriesAllowManual.Name = "ColSeriesAllowManual"
        Me.ColSeriesAllowManual.MinWidth = 90
        Me.ColSeriesAllowManual.OptionsColumn.AllowEdit = False
        Me.ColSeriesAllowManual.Visible = True
        Me.ColSeriesAllowManual.VisibleIndex = 7
        Me.ColSeriesAllowManual.Width = 55
        '
        'ColSeriesStatus
        '
        Me.ColSeriesStatus.Caption = "الحالة"
        Me.ColSeriesStatus.AppearanceCell.Options.UseTextOptions = True
        Me.ColSeriesStatus.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColSeriesStatus.AppearanceHeader.Options.UseTextOptions = True
        Me.ColSeriesStatus.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColSeriesStatus.FieldName = "IsActive"
        Me.ColSeriesStatus.Name = "ColSeriesStatus"
        Me.ColSeriesStatus.MinWidth = 90
        Me.ColSeriesStatus.OptionsColumn.AllowEdit = False
        Me.ColSeriesStatus.Visible = True
        Me.ColSeriesStatus.VisibleIndex = 8
        Me.ColSeriesStatus.Width = 58
        '
        'PanelSeriesEditor
        '
        Me.PanelSeriesEditor.Controls.Add(Me.TableSeriesEditor)
        Me.PanelSeriesEditor.Controls.Add(Me.TxtSeriesID)
        Me.PanelSeriesEditor.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelSeriesEditor.Location = New System.Drawing.Point(0, 0)
        Me.PanelSeriesEditor.Name = "PanelSeriesEditor"
        Me.PanelSeriesEditor.Size = New System.Drawing.Size(448, 160)
        Me.PanelSeriesEditor.TabIndex = 0
        '
        'TableSeriesEditor
        '
        Me.TableSeriesEditor.ColumnCount = 4
        Me.TableSeriesEditor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 88.0!))
        Me.TableSeriesEditor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableSeriesEditor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 88.0!))
        Me.TableSeriesEditor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableSeriesEditor.Controls.Add(Me.LblSeriesCode, 0, 0)
        Me.TableSeriesEditor.Controls.Add(Me.TxtSeriesCode, 1, 0)
        Me.TableSeriesEditor.Controls.Add(Me.LblSeriesName, 2, 0)
        Me.TableSeriesEditor.Controls.Add(Me.TxtSeriesName, 3, 0)
        Me.TableSeriesEditor.Controls.Add(Me.LblSeriesPrefix, 0, 1)
        Me.TableSeriesEditor.Controls.Add(Me.TxtSeriesPrefix, 1, 1)
        Me.TableSeriesEditor.Controls.Add(Me.LblSeriesSuffix, 2, 1)
        Me.TableSeriesEditor.Controls.Add(Me.TxtSeriesSuffix, 3, 1)
        Me.TableSeriesEditor.Controls.Add(Me.LblSeriesDigitCount, 0, 2)
        Me.TableSeriesEditor.Controls.Add(Me.SpnSeriesDigitCount, 1, 2)
        Me.TableSeriesEditor.Controls.Add(Me.LblSeriesNextNumber, 2, 2)
        Me.TableSeriesEditor.Controls.Add(Me.SpnSeriesNextNumber, 3, 2)
        Me.TableSeriesEditor.Controls.Add(Me.ChkSeriesDefault, 0, 3)
        Me.TableSeriesEditor.Controls.Add(Me.ChkSeriesAllowManual, 1, 3)
        Me.TableSeriesEditor.Controls.Add(Me.ChkSeriesActive, 2, 3)
        Me.TableSeriesEditor.Controls.Add(Me.LblSeriesPreview, 0, 4)
        Me.TableSeriesEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableSeriesEditor.Location = New System.Drawing.Point(2, 2)
        Me.TableSeriesEditor.Name = "TableSeriesEditor"
        Me.TableSeriesEditor.Padding = New System.Windows.Forms.Padding(4)
        Me.TableSeriesEditor.RowCount = 5
        Me.TableSeriesEditor.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableSeriesEditor.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableSeriesEditor.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableSeriesEditor.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableSeriesEditor.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableSeriesEditor.Size = New System.Drawing.Size(444, 156)
        Me.TableSeriesEditor.TabIndex = 0
        '
        'LblSeriesCode
        '
        Me.LblSeriesCode.Appearance.Options.UseTextOptions = True
        Me.LblSeriesCode.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblSeriesCode.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblSeriesCode.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblSeriesCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblSeriesCode.Location = New System.Drawing.Point(355, 7)
        Me.LblSeriesCode.Name = "LblSeriesCode"
        Me.LblSeriesCode.Size = New System.Drawing.Size(82, 23)
        Me.LblSeriesCode.TabIndex = 0
        Me.LblSeriesCode.Text = "الكود :"
        '
        'TxtSeriesCode
        '
        Me.TxtSeriesCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtSeriesCode.Location = New System.Drawing.Point(225, 7)
        Me.TxtSeriesCode.Name = "TxtSeriesCode"
        Me.TxtSeriesCode.Properties.MaxLength = 30
        Me.TxtSeriesCode.Properties.ReadOnly = True
        Me.TxtSeriesCode.Size = New System.Drawing.Size(124, 22)
        Me.TxtSeriesCode.TabIndex = 0
        '
        'LblSeriesName
        '
        Me.LblSeriesName.Appearance.Options.UseTextOptions = True
        Me.LblSeriesName.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblSeriesName.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblSeriesName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblSeriesName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblSeriesName.Location = New System.Drawing.Point(137, 7)
        Me.LblSeriesName.Name = "LblSeriesName"
        Me.LblSeriesName.Size = New System.Drawing.Size(82, 23)
        Me.LblSeriesName.TabIndex = 1
        Me.LblSeriesName.Text = "الاسم :"
        '
        'TxtSeriesName
        '
        Me.TxtSeriesName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtSeriesName.Location = New System.Drawing.Point(7, 7)
        Me.TxtSeriesName.Name = "TxtSeriesName"
        Me.TxtSeriesName.Properties.MaxLength = 200
        Me.TxtSeriesName.Size = New System.Drawing.Size(124, 22)
        Me.TxtSeriesName.TabIndex = 1
        '
        'LblSeriesPrefix
        '
        Me.LblSeriesPrefix.Appearance.Options.UseTextOptions = True
        Me.LblSeriesPrefix.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblSeriesPrefix.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblSeriesPrefix.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblSeriesPrefix.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblSeriesPrefix.Location = New System.Drawing.Point(355, 36)
        Me.LblSeriesPrefix.Name = "LblSeriesPrefix"
        Me.LblSeriesPrefix.Size = New System.Drawing.Size(82, 23)
        Me.LblSeriesPrefix.TabIndex = 2
        Me.LblSeriesPrefix.Text = "البادئة :"
        '
        'TxtSeriesPrefix
        '
        Me.TxtSeriesPrefix.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtSeriesPrefix.Location = New System.Drawing.Point(225, 36)
        Me.TxtSeriesPrefix.Name = "TxtSeriesPrefix"
        Me.TxtSeriesPrefix.Properties.MaxLength = 20
        Me.TxtSeriesPrefix.Size = New System.Drawing.Size(124, 22)
        Me.TxtSeriesPrefix.TabIndex = 2
        '
        'LblSeriesSuffix
        '
        Me.LblSeriesSuffix.Appearance.Options.UseTextOptions = True
        Me.LblSeriesSuffix.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblSeriesSuffix.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblSeriesSuffix.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblSeriesSuffix.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblSeriesSuffix.Location = New System.Drawing.Point(137, 36)
        Me.LblSeriesSuffix.Name = "LblSeriesSuffix"
        Me.LblSeriesSuffix.Size = New System.Drawing.Size(82, 23)
        Me.LblSeriesSuffix.TabIndex = 3
        Me.LblSeriesSuffix.Text = "اللاحقة :"
        '
        'TxtSeriesSuffix
        '
        Me.TxtSeriesSuffix.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtSeriesSuffix.Location = New System.Drawing.Point(7, 36)
        Me.TxtSeriesSuffix.Name = "TxtSeriesSuffix"
        Me.TxtSeriesSuffix.Properties.MaxLength = 20
        Me.TxtSeriesSuffix.Size = New System.Drawing.Size(124, 22)
        Me.TxtSeriesSuffix.TabIndex = 3
        '
        'LblSeriesDigitCount
        '
        Me.LblSeriesDigitCount.Appearance.Options.UseTextOptions = True
        Me.LblSeriesDigitCount.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblSeriesDigitCount.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblSeriesDigitCount.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblSeriesDigitCount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblSeriesDigitCount.Location = New System.Drawing.Point(355, 65)
        Me.LblSeriesDigitCount.Name = "LblSeriesDigitCount"
        Me.LblSeriesDigitCount.Size = New System.Drawing.Size(82, 23)
        Me.LblSeriesDigitCount.TabIndex = 4
        Me.LblSeriesDigitCount.Text = "عدد الخانات :"
        '
        'SpnSeriesDigitCount
        '
        Me.SpnSeriesDigitCount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpnSeriesDigitCount.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.SpnSeriesDigitCount.Location = New System.Drawing.Point(225, 65)
        Me.SpnSeriesDigitCount.Name = "SpnSeriesDigitCount"
        Me.SpnSeriesDigitCount.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SpnSeriesDigitCount.Properties.IsFloatValue = False
        Me.SpnSeriesDigitCount.Properties.MaskSettings.Set("mask", "N0")
        Me.SpnSeriesDigitCount.Properties.MaxValue = New Decimal(New Integer() {50, 0, 0, 0})
        Me.SpnSeriesDigitCount.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.SpnSeriesDigitCount.Size = New System.Drawing.Size(124, 22)
        Me.SpnSeriesDigitCount.TabIndex = 4
        '
        'LblSeriesNextNumber
        '
        Me.LblSeriesNextNumber.Appearance.Options.UseTextOptions = True
        Me.LblSeriesNextNumber.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblSeriesNextNumber.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblSeriesNextNumber.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblSeriesNextNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblSeriesNextNumber.Location = New System.Drawing.Point(137, 65)
        Me.LblSeriesNextNumber.Name = "LblSeriesNextNumber"
        Me.LblSeriesNextNumber.Size = New System.Drawing.Size(82, 23)
        Me.LblSeriesNextNumber.TabIndex = 5
        Me.LblSeriesNextNumber.Text = "الرقم التالي :"
        '
        'SpnSeriesNextNumber
        '
        Me.SpnSeriesNextNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SpnSeriesNextNumber.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.SpnSeriesNextNumber.Location = New System.Drawing.Point(7, 65)
        Me.SpnSeriesNextNumber.Name = "SpnSeriesNextNumber"
        Me.SpnSeriesNextNumber.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SpnSeriesNextNumber.Properties.IsFloatValue = False
        Me.SpnSeriesNextNumber.Properties.MaskSettings.Set("mask", "N0")
        Me.SpnSeriesNextNumber.Properties.MaxValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.SpnSeriesNextNumber.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.SpnSeriesNextNumber.Size = New System.Drawing.Size(124, 22)
        Me.SpnSeriesNextNumber.TabIndex = 5
        '
        'ChkSeriesDefault
        '
        Me.ChkSeriesDefault.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChkSeriesDefault.Location = New System.Drawing.Point(355, 94)
        Me.ChkSeriesDefault.Name = "ChkSeriesDefault"
        Me.ChkSeriesDefault.Properties.Caption = "افتراضية"
        Me.ChkSeriesDefault.Size = New System.Drawing.Size(82, 23)
        Me.ChkSeriesDefault.TabIndex = 6
        '
        'ChkSeriesAllowManual
        '
        Me.ChkSeriesAllowManual.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChkSeriesAllowManual.Location = New System.Drawing.Point(225, 94)
        Me.ChkSeriesAllowManual.Name = "ChkSeriesAllowManual"
        Me.ChkSeriesAllowManual.Properties.Caption = "سماح يدوي"
        Me.ChkSeriesAllowManual.Size = New System.Drawing.Size(124, 23)
        Me.ChkSeriesAllowManual.TabIndex = 7
        '
        'ChkSeriesActive
        '
        Me.ChkSeriesActive.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChkSeriesActive.Location = New System.Drawing.Point(137, 94)
        Me.ChkSeriesActive.Name = "ChkSeriesActive"
        Me.ChkSeriesActive.Properties.Caption = "نشطة"
        Me.ChkSeriesActive.Size = New System.Drawing.Size(82, 23)
        Me.ChkSeriesActive.TabIndex = 8
        '
        'LblSeriesPreview
        '
        Me.LblSeriesPreview.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblSeriesPreview.Appearance.Options.UseFont = True
        Me.LblSeriesPreview.Appearance.Options.UseTextOptions = True
        Me.LblSeriesPreview.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblSeriesPreview.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblSeriesPreview.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.TableSeriesEditor.SetColumnSpan(Me.LblSeriesPreview, 4)
        Me.LblSeriesPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblSeriesPreview.Location = New System.Drawing.Point(7, 123)
        Me.LblSeriesPreview.Name = "LblSeriesPreview"
        Me.LblSeriesPreview.Size = New System.Drawing.Size(430, 26)
        Me.LblSeriesPreview.TabIndex = 9
        Me.LblSeriesPreview.Text = "المعاينة: —"
        '
        'TxtSeriesID
        '
        Me.TxtSeriesID.Location = New System.Drawing.Point(2, 2)
        Me.TxtSeriesID.Name = "TxtSeriesID"
        Me.TxtSeriesID.Size = New System.Drawing.Size(10, 22)
        Me.TxtSeriesID.TabIndex = 1
        Me.TxtSeriesID.Visible = False
        '
        'PanelSeriesCommands
        '
        Me.PanelSeriesCommands.Controls.Add(Me.BtnSeriesNew)
        Me.PanelSeriesCommands.Controls.Add(Me.BtnSeriesSave)
        Me.PanelSeriesCommands.Controls.Add(Me.BtnSeriesStop)
        Me.PanelSeriesCommands.Controls.Add(Me.BtnSeriesBack)
        Me.PanelSeriesCommands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelSeriesCommands.Location = New System.Drawing.Point(0, 627)
        Me.PanelSeriesCommands.Name = "PanelSeriesCommands"
        Me.PanelSeriesCommands.Size = New System.Drawing.Size(448, 45)
        Me.PanelSeriesCommands.TabIndex = 2
        '
        'BtnSeriesNew
        '
        Me.BtnSeriesNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnSeriesNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSeriesNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnSeriesNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSeriesNew.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnSeriesNew.Location = New System.Drawing.Point(340, 2)
        Me.BtnSeriesNew.Name = "BtnSeriesNew"
        Me.BtnSeriesNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSeriesNew.Size = New System.Drawing.Size(51, 41)
        Me.BtnSeriesNew.TabIndex = 0
        Me.BtnSeriesNew.ToolTip = "جديد"
        '
        'BtnSeriesSave
        '
        Me.BtnSeriesSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnSeriesSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSeriesSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSeriesSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSeriesSave.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnSeriesSave.Location = New System.Drawing.Point(393, 2)
        Me.BtnSeriesSave.Name = "BtnSeriesSave"
        Me.BtnSeriesSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSeriesSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnSeriesSave.TabIndex = 1
        Me.BtnSeriesSave.ToolTip = "حفظ"
        '
        'BtnSeriesStop
        '
        Me.BtnSeriesStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnSeriesStop.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSeriesStop.ImageOptions.SvgImage = CType(resources.GetObject("BtnSeriesStop.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSeriesStop.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnSeriesStop.Location = New System.Drawing.Point(287, 2)
        Me.BtnSeriesStop.Name = "BtnSeriesStop"
        Me.BtnSeriesStop.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSeriesStop.Size = New System.Drawing.Size(51, 41)
        Me.BtnSeriesStop.TabIndex = 2
        Me.BtnSeriesStop.ToolTip = "إيقاف"
        '
        'BtnSeriesBack
        '
        Me.BtnSeriesBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnSeriesBack.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSeriesBack.ImageOptions.SvgImage = CType(resources.GetObject("BtnSeriesBack.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSeriesBack.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnSeriesBack.Location = New System.Drawing.Point(234, 2)
        Me.BtnSeriesBack.Name = "BtnSeriesBack"
        Me.BtnSeriesBack.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSeriesBack.Size = New System.Drawing.Size(51, 41)
        Me.BtnSeriesBack.TabIndex = 3
        Me.BtnSeriesBack.ToolTip = "رجوع"
        '
        'XtraTabPageStores
        '
        Me.XtraTabPageStores.Controls.Add(Me.GridControlStores)
        Me.XtraTabPageStores.Controls.Add(Me.PanelStoreEditor)
        Me.XtraTabPageStores.Controls.Add(Me.PanelStoreCommands)
        Me.XtraTabPageStores.Name = "XtraTabPageStores"
        Me.XtraTabPageStores.Size = New System.Drawing.Size(448, 672)
        Me.XtraTabPageStores.Text = "المخازن"
        Me.XtraTabPageStores.ImageOptions.SvgImage = CType(resources.GetObject("XtraTabPageStores.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.XtraTabPageStores.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'GridControlStores
        '
        Me.GridControlStores.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControlStores.Location = New System.Drawing.Point(0, 78)
        Me.GridControlStores.MainView = Me.GridViewStores
        Me.GridControlStores.Name = "GridControlStores"
        Me.GridControlStores.Size = New System.Drawing.Size(448, 543)
        Me.GridControlStores.TabIndex = 1
        Me.GridControlStores.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewStores})
        '
        'GridViewStores
        '
        Me.GridViewStores.Appearance.FooterPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewStores.Appearance.FooterPanel.Options.UseFont = True
        Me.GridViewStores.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewStores.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewStores.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewStores.Appearance.GroupFooter.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewStores.Appearance.GroupFooter.Options.UseFont = True
        Me.GridViewStores.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridViewStores.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewStores.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewStores.Appearance.GroupRow.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewStores.Appearance.GroupRow.Options.UseFont = True
        Me.GridViewStores.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridViewStores.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewStores.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewStores.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.GridViewStores.Appearance.HeaderPanel.Options.UseFont = True
        Me.GridViewStores.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewStores.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewStores.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewStores.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewStores.Appearance.Row.Options.UseFont = True
        Me.GridViewStores.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewStores.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewStores.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewStores.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColStoreID, Me.ColStoreName, Me.ColStoreTreeName, Me.ColStoreBranchName})
        Me.GridViewStores.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.GridViewStores.GridControl = Me.GridControlStores
        Me.GridViewStores.Name = "GridViewStores"
        Me.GridViewStores.OptionsBehavior.Editable = False
        Me.GridViewStores.OptionsFind.AlwaysVisible = True
        Me.GridViewStores.OptionsFind.FindMode = DevExpress.XtraEditors.FindMode.Always
        Me.GridViewStores.OptionsFind.FindNullPrompt = "أدخل اسم المخزن للبحث..."
        Me.GridViewStores.OptionsFind.ShowFindButton = False
        Me.GridViewStores.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewStores.OptionsView.ColumnAutoWidth = True
        Me.GridViewStores.OptionsView.ShowAutoFilterRow = True
        Me.GridViewStores.OptionsView.ShowGroupPanel = False
        Me.GridViewStores.OptionsView.ShowIndicator = False
        '
        'ColStoreID
        '
        Me.ColStoreID.Caption = "المعرف"
        Me.ColStoreID.FieldName = "StoreID"
        Me.ColStoreID.Name = "ColStoreID"
        Me.ColStoreID.MinWidth = 90
        Me.ColStoreID.OptionsColumn.AllowEdit = False
        Me.ColStoreID.OptionsColumn.ShowInCustomizationForm = False
        '
        'ColStoreName
        '
        Me.ColStoreName.Caption = "المخزن"
        Me.ColStoreName.AppearanceCell.Options.UseTextOptions = True
        Me.ColStoreName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColStoreName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColStoreName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColStoreName.FieldName = "StoreName"
        Me.ColStoreName.Name = "ColStoreName"
        Me.ColStoreName.MinWidth = 130
        Me.ColStoreName.OptionsColumn.AllowEdit = False
        Me.ColStoreName.Visible = True
        Me.ColStoreName.VisibleIndex = 0
        Me.ColStoreName.Width = 220
        '
        'ColStoreTreeName
        '
        Me.ColStoreTreeName.Caption = "حساب المخزن"
        Me.ColStoreTreeName.AppearanceCell.Options.UseTextOptions = True
        Me.ColStoreTreeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColStoreTreeName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColStoreTreeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColStoreTreeName.FieldName = "StoreTreeName"
        Me.ColStoreTreeName.Name = "ColStoreTreeName"
        Me.ColStoreTreeName.MinWidth = 90
        Me.ColStoreTreeName.OptionsColumn.AllowEdit = False
        Me.ColStoreTreeName.Visible = True
        Me.ColStoreTreeName.VisibleIndex = 1
        Me.ColStoreTreeName.Width = 220
        '
        'ColStoreBranchName
        '
        Me.ColStoreBranchName.Caption = "الفرع"
        Me.ColStoreBranchName.AppearanceCell.Options.UseTextOptions = True
        Me.ColStoreBranchName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColStoreBranchName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColStoreBranchName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColStoreBranchName.FieldName = "BranchName"
        Me.ColStoreBranchName.Name = "ColStoreBranchName"
        Me.ColStoreBranchName.MinWidth = 90
        Me.ColStoreBranchName.OptionsColumn.AllowEdit = False
        Me.ColStoreBranchName.Width = 150
        '
        'PanelStoreEditor
        '
        Me.PanelStoreEditor.Controls.Add(Me.TableStoreEditor)
        Me.PanelStoreEditor.Controls.Add(Me.TxtStoreID)
        Me.PanelStoreEditor.Controls.Add(Me.TxtStoreTreeID)
        Me.PanelStoreEditor.Controls.Add(Me.TxtStoreBranchID)
        Me.PanelStoreEditor.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelStoreEditor.Location = New System.Drawing.Point(0, 0)
        Me.PanelStoreEditor.Name = "PanelStoreEditor"
        Me.PanelStoreEditor.Size = New System.Drawing.Size(448, 78)
        Me.PanelStoreEditor.TabIndex = 0
        '
        'TableStoreEditor
        '
        Me.TableStoreEditor.ColumnCount = 2
        Me.TableStoreEditor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 88.0!))
        Me.TableStoreEditor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableStoreEditor.Controls.Add(Me.LblStoreName, 0, 0)
        Me.TableStoreEditor.Controls.Add(Me.TxtStoreName, 1, 0)
        Me.TableStoreEditor.Controls.Add(Me.LblStoreTree, 0, 1)
        Me.TableStoreEditor.Controls.Add(Me.CboStoreTree, 1, 1)
        Me.TableStoreEditor.Controls.Add(Me.LblStoreBranch, 0, 2)
        Me.TableStoreEditor.Controls.Add(Me.CboStoreBranch, 1, 2)
        Me.TableStoreEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableStoreEditor.Location = New System.Drawing.Point(2, 2)
        Me.TableStoreEditor.Name = "TableStoreEditor"
        Me.TableStoreEditor.Padding = New System.Windows.Forms.Padding(4)
        Me.TableStoreEditor.RowCount = 3
        Me.TableStoreEditor.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableStoreEditor.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableStoreEditor.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.TableStoreEditor.Size = New System.Drawing.Size(444, 74)
        Me.TableStoreEditor.TabIndex = 0
        '
        'LblStoreName
        '
        Me.LblStoreName.Appearance.Options.UseTextOptions = True
        Me.LblStoreName.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblStoreName.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblStoreName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblStoreName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblStoreName.Location = New System.Drawing.Point(355, 7)
        Me.LblStoreName.Name = "LblStoreName"
        Me.LblStoreName.Size = New System.Drawing.Size(82, 28)
        Me.LblStoreName.TabIndex = 0
        Me.LblStoreName.Text = "اسم المخزن :"
        '
        'TxtStoreName
        '
        Me.TxtStoreName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtStoreName.Location = New System.Drawing.Point(7, 7)
        Me.TxtStoreName.Name = "TxtStoreName"
        Me.TxtStoreName.Properties.MaxLength = 200
        Me.TxtStoreName.Size = New System.Drawing.Size(342, 22)
        Me.TxtStoreName.TabIndex = 0
        '
        'LblStoreTree
        '
        Me.LblStoreTree.Appearance.Options.UseTextOptions = True
        Me.LblStoreTree.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblStoreTree.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblStoreTree.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblStoreTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblStoreTree.Location = New System.Drawing.Point(355, 41)
        Me.LblStoreTree.Name = "LblStoreTree"
        Me.LblStoreTree.Size = New System.Drawing.Size(82, 28)
        Me.LblStoreTree.TabIndex = 1
        Me.LblStoreTree.Text = "حساب المخزن :"
        '
        'CboStoreTree
        '
        Me.CboStoreTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CboStoreTree.Location = New System.Drawing.Point(7, 41)
        Me.CboStoreTree.Name = "CboStoreTree"
        Me.CboStoreTree.Properties.Appearance.Options.UseTextOptions = True
        Me.CboStoreTree.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CboStoreTree.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CboStoreTree.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.CboStoreTree.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CboStoreTree.Size = New System.Drawing.Size(342, 22)
        Me.CboStoreTree.TabIndex = 1
        Me.CboStoreTree.ToolTip = "حساب المخزون المرتبط بالمخزن (+ لإضافة حساب مخزون جديد)"
        '
        'LblStoreBranch
        '
        Me.LblStoreBranch.Appearance.Options.UseTextOptions = True
        Me.LblStoreBranch.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblStoreBranch.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblStoreBranch.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblStoreBranch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblStoreBranch.Name = "LblStoreBranch"
        Me.LblStoreBranch.Size = New System.Drawing.Size(82, 28)
        Me.LblStoreBranch.TabIndex = 2
        Me.LblStoreBranch.Text = "فرع المخزن :"
        Me.LblStoreBranch.Visible = False
        '
        'CboStoreBranch
        '
        Me.CboStoreBranch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CboStoreBranch.Name = "CboStoreBranch"
        Me.CboStoreBranch.Properties.Appearance.Options.UseTextOptions = True
        Me.CboStoreBranch.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CboStoreBranch.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CboStoreBranch.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.CboStoreBranch.Properties.NullValuePrompt = "كل الفروع"
        Me.CboStoreBranch.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CboStoreBranch.Size = New System.Drawing.Size(342, 22)
        Me.CboStoreBranch.TabIndex = 2
        Me.CboStoreBranch.ToolTip = "فرع المخزن: يظهر المخزن لمستخدمي هذا الفرع فقط؛ فارغ = مخزن مشترك لكل الفروع"
        Me.CboStoreBranch.Visible = False
        '
        'TxtStoreID
        '
        Me.TxtStoreID.Location = New System.Drawing.Point(2, 2)
        Me.TxtStoreID.Name = "TxtStoreID"
        Me.TxtStoreID.Size = New System.Drawing.Size(10, 22)
        Me.TxtStoreID.TabIndex = 1
        Me.TxtStoreID.Visible = False
        '
        'TxtStoreTreeID
        '
        Me.TxtStoreTreeID.Location = New System.Drawing.Point(14, 2)
        Me.TxtStoreTreeID.Name = "TxtStoreTreeID"
        Me.TxtStoreTreeID.Size = New System.Drawing.Size(10, 22)
        Me.TxtStoreTreeID.TabIndex = 2
        Me.TxtStoreTreeID.Visible = False
        '
        'TxtStoreBranchID
        '
        Me.TxtStoreBranchID.Location = New System.Drawing.Point(26, 2)
        Me.TxtStoreBranchID.Name = "TxtStoreBranchID"
        Me.TxtStoreBranchID.Size = New System.Drawing.Size(10, 22)
        Me.TxtStoreBranchID.TabIndex = 3
        Me.TxtStoreBranchID.Visible = False
        '
        'PanelStoreCommands
        '
        Me.PanelStoreCommands.Controls.Add(Me.TableStoreCommands)
        Me.TableStoreCommands.ColumnCount = 4
        Me.TableStoreCommands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableStoreCommands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableStoreCommands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableStoreCommands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableStoreCommands.RowCount = 1
        Me.TableStoreCommands.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableStoreCommands.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TableStoreCommands.Dock = System.Windows.Forms.DockStyle.Right
        Me.TableStoreCommands.Name = "TableStoreCommands"
        Me.TableStoreCommands.Size = New System.Drawing.Size(228, 47)
        Me.TableStoreCommands.Controls.Add(Me.BtnStoreSave, 0, 0)
        Me.TableStoreCommands.Controls.Add(Me.BtnStoreNew, 1, 0)
        Me.TableStoreCommands.Controls.Add(Me.BtnStoreDelete, 2, 0)
        Me.TableStoreCommands.Controls.Add(Me.BtnStoreBack, 3, 0)
        Me.PanelStoreCommands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelStoreCommands.Location = New System.Drawing.Point(0, 621)
        Me.PanelStoreCommands.Name = "PanelStoreCommands"
        Me.PanelStoreCommands.Size = New System.Drawing.Size(448, 51)
        Me.PanelStoreCommands.TabIndex = 2
        '
        'BtnStoreSave
        '
        Me.BtnStoreSave.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnStoreSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnStoreSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnStoreSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnStoreSave.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnStoreSave.Location = New System.Drawing.Point(393, 2)
        Me.BtnStoreSave.Name = "BtnStoreSave"
        Me.BtnStoreSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnStoreSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnStoreSave.TabIndex = 0
        Me.BtnStoreSave.ToolTip = "حفظ"
        '
        'BtnStoreNew
        '
        Me.BtnStoreNew.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnStoreNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnStoreNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnStoreNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnStoreNew.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnStoreNew.Location = New System.Drawing.Point(340, 2)
        Me.BtnStoreNew.Name = "BtnStoreNew"
        Me.BtnStoreNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnStoreNew.Size = New System.Drawing.Size(51, 41)
        Me.BtnStoreNew.TabIndex = 1
        Me.BtnStoreNew.ToolTip = "جديد"
        '
        'BtnStoreDelete
        '
        Me.BtnStoreDelete.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnStoreDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnStoreDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnStoreDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnStoreDelete.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnStoreDelete.Location = New System.Drawing.Point(287, 2)
        Me.BtnStoreDelete.Name = "BtnStoreDelete"
        Me.BtnStoreDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnStoreDelete.Size = New System.Drawing.Size(51, 41)
        Me.BtnStoreDelete.TabIndex = 2
        Me.BtnStoreDelete.ToolTip = "حذف المخزن غير المرتبط"
        '
        'BtnStoreBack
        '
        Me.BtnStoreBack.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnStoreBack.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnStoreBack.ImageOptions.SvgImage = CType(resources.GetObject("BtnStoreBack.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnStoreBack.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnStoreBack.Location = New System.Drawing.Point(234, 2)
        Me.BtnStoreBack.Name = "BtnStoreBack"
        Me.BtnStoreBack.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnStoreBack.Size = New System.Drawing.Size(51, 41)
        Me.BtnStoreBack.TabIndex = 3
        Me.BtnStoreBack.ToolTip = "رجوع"
        '
        'XtraTabPageGroups
        '
        Me.XtraTabPageGroups.Controls.Add(Me.GridControlGroups)
        Me.XtraTabPageGroups.Controls.Add(Me.PanelGroupEditor)
        Me.XtraTabPageGroups.Controls.Add(Me.PanelGroupCommands)
        Me.XtraTabPageGroups.ImageOptions.SvgImage = LoadSvg(resources, "TabGroupsSvg")
        Me.XtraTabPageGroups.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.XtraTabPageGroups.Name = "XtraTabPageGroups"
        Me.XtraTabPageGroups.Size = New System.Drawing.Size(448, 665)
        Me.XtraTabPageGroups.Text = "المجموعات"
        '
        'GridControlGroups
        '
        Me.GridControlGroups.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControlGroups.Location = New System.Drawing.Point(0, 84)
        Me.GridControlGroups.MainView = Me.GridViewGroups
        Me.GridControlGroups.Name = "GridControlGroups"
        Me.GridControlGroups.Size = New System.Drawing.Size(448, 536)
        Me.GridControlGroups.TabIndex = 1
        Me.GridControlGroups.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewGroups})
        '
        'GridViewGroups
        '
        Me.GridViewGroups.Appearance.FooterPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewGroups.Appearance.FooterPanel.Options.UseFont = True
        Me.GridViewGroups.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewGroups.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewGroups.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewGroups.Appearance.GroupFooter.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewGroups.Appearance.GroupFooter.Options.UseFont = True
        Me.GridViewGroups.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridViewGroups.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewGroups.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewGroups.Appearance.GroupRow.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewGroups.Appearance.GroupRow.Options.UseFont = True
        Me.GridViewGroups.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridViewGroups.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewGroups.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewGroups.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.GridViewGroups.Appearance.HeaderPanel.Options.UseFont = True
        Me.GridViewGroups.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewGroups.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewGroups.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewGroups.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewGroups.Appearance.Row.Options.UseFont = True
        Me.GridViewGroups.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewGroups.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewGroups.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewGroups.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColGroupID, Me.ColGroupCode, Me.ColGroupName, Me.ColGroupStatus})
        Me.GridViewGroups.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.GridViewGroups.GridControl = Me.GridControlGroups
        Me.GridViewGroups.Name = "GridViewGroups"
        Me.GridViewGroups.OptionsBehavior.Editable = False
        Me.GridViewGroups.OptionsFind.AlwaysVisible = True
        Me.GridViewGroups.OptionsFind.FindMode = DevExpress.XtraEditors.FindMode.Always
        Me.GridViewGroups.OptionsFind.FindNullPrompt = "أدخل الكود أو الاسم للبحث..."
        Me.GridViewGroups.OptionsFind.ShowFindButton = False
        Me.GridViewGroups.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewGroups.OptionsView.ColumnAutoWidth = False
        Me.GridViewGroups.OptionsView.ShowAutoFilterRow = True
        Me.GridViewGroups.OptionsView.ShowGroupPanel = False
        Me.GridViewGroups.OptionsView.ShowIndicator = False
        '
        'ColGroupID
        '
        Me.ColGroupID.Caption = "المعرف"
        Me.ColGroupID.FieldName = "ItemGroupID"
        Me.ColGroupID.Name = "ColGroupID"
        Me.ColGroupID.OptionsColumn.AllowEdit = False
        Me.ColGroupID.OptionsColumn.ShowInCustomizationForm = False
        '
        'ColGroupCode
        '
        Me.ColGroupCode.Caption = "الكود"
        Me.ColGroupCode.AppearanceCell.Options.UseTextOptions = True
        Me.ColGroupCode.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColGroupCode.AppearanceHeader.Options.UseTextOptions = True
        Me.ColGroupCode.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColGroupCode.FieldName = "GroupCode"
        Me.ColGroupCode.Name = "ColGroupCode"
        Me.ColGroupCode.OptionsColumn.AllowEdit = False
        Me.ColGroupCode.Visible = True
        Me.ColGroupCode.VisibleIndex = 0
        Me.ColGroupCode.Width = 110
        '
        'ColGroupName
        '
        Me.ColGroupName.Caption = "اسم المجموعة"
        Me.ColGroupName.AppearanceCell.Options.UseTextOptions = True
        Me.ColGroupName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColGroupName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColGroupName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColGroupName.FieldName = "GroupName"
        Me.ColGroupName.Name = "ColGroupName"
        Me.ColGroupName.OptionsColumn.AllowEdit = False
        Me.ColGroupName.Visible = True
        Me.ColGroupName.VisibleIndex = 1
        Me.ColGroupName.Width = 240
        '
        'ColGroupStatus
        '
        Me.ColGroupStatus.Caption = "الحالة"
        Me.ColGroupStatus.AppearanceCell.Options.UseTextOptions = True
        Me.ColGroupStatus.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColGroupStatus.AppearanceHeader.Options.UseTextOptions = True
        Me.ColGroupStatus.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColGroupStatus.FieldName = "IsActive"
        Me.ColGroupStatus.Name = "ColGroupStatus"
        Me.ColGroupStatus.OptionsColumn.AllowEdit = False
        Me.ColGroupStatus.Visible = True
        Me.ColGroupStatus.VisibleIndex = 2
        Me.ColGroupStatus.Width = 94
        '
        'PanelGroupEditor
        '
        Me.PanelGroupEditor.Controls.Add(Me.TableGroupEditor)
        Me.PanelGroupEditor.Controls.Add(Me.TxtGroupID)
        Me.PanelGroupEditor.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelGroupEditor.Location = New System.Drawing.Point(0, 0)
        Me.PanelGroupEditor.Name = "PanelGroupEditor"
        Me.PanelGroupEditor.Size = New System.Drawing.Size(448, 84)
        Me.PanelGroupEditor.TabIndex = 0
        '
        'TableGroupEditor
        '
        Me.TableGroupEditor.ColumnCount = 4
        Me.TableGroupEditor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 88.0!))
        Me.TableGroupEditor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableGroupEditor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 88.0!))
        Me.TableGroupEditor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableGroupEditor.Controls.Add(Me.LblGroupCode, 0, 0)
        Me.TableGroupEditor.Controls.Add(Me.TxtGroupCode, 1, 0)
        Me.TableGroupEditor.Controls.Add(Me.LblGroupName, 2, 0)
        Me.TableGroupEditor.Controls.Add(Me.TxtGroupName, 3, 0)
        Me.TableGroupEditor.Controls.Add(Me.ChkGroupActive, 3, 1)
        Me.TableGroupEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableGroupEditor.Location = New System.Drawing.Point(2, 2)
        Me.TableGroupEditor.Name = "TableGroupEditor"
        Me.TableGroupEditor.Padding = New System.Windows.Forms.Padding(4)
        Me.TableGroupEditor.RowCount = 2
        Me.TableGroupEditor.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableGroupEditor.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableGroupEditor.Size = New System.Drawing.Size(444, 80)
        Me.TableGroupEditor.TabIndex = 0
        '
        'LblGroupCode
        '
        Me.LblGroupCode.Appearance.Options.UseTextOptions = True
        Me.LblGroupCode.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblGroupCode.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblGroupCode.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblGroupCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblGroupCode.Location = New System.Drawing.Point(7, 7)
        Me.LblGroupCode.Name = "LblGroupCode"
        Me.LblGroupCode.Size = New System.Drawing.Size(82, 30)
        Me.LblGroupCode.TabIndex = 0
        Me.LblGroupCode.Text = "الكود :"
        '
        'TxtGroupCode
        '
        Me.TxtGroupCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtGroupCode.Location = New System.Drawing.Point(95, 7)
        Me.TxtGroupCode.Name = "TxtGroupCode"
        Me.TxtGroupCode.Properties.MaxLength = 30
        Me.TxtGroupCode.Size = New System.Drawing.Size(124, 22)
        Me.TxtGroupCode.TabIndex = 0
        '
        'LblGroupName
        '
        Me.LblGroupName.Appearance.Options.UseTextOptions = True
        Me.LblGroupName.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblGroupName.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblGroupName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblGroupName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblGroupName.Location = New System.Drawing.Point(225, 7)
        Me.LblGroupName.Name = "LblGroupName"
        Me.LblGroupName.Size = New System.Drawing.Size(82, 30)
        Me.LblGroupName.TabIndex = 1
        Me.LblGroupName.Text = "الاسم :"
        '
        'TxtGroupName
        '
        Me.TxtGroupName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtGroupName.Location = New System.Drawing.Point(313, 7)
        Me.TxtGroupName.Name = "TxtGroupName"
        Me.TxtGroupName.Properties.MaxLength = 200
        Me.TxtGroupName.Size = New System.Drawing.Size(124, 22)
        Me.TxtGroupName.TabIndex = 1
        '
        'ChkGroupActive
        '
        Me.ChkGroupActive.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChkGroupActive.Location = New System.Drawing.Point(313, 43)
        Me.ChkGroupActive.Name = "ChkGroupActive"
        Me.ChkGroupActive.Properties.Caption = "نشط"
        Me.ChkGroupActive.Size = New System.Drawing.Size(124, 30)
        Me.ChkGroupActive.TabIndex = 2
        '
        'TxtGroupID
        '
        Me.TxtGroupID.Location = New System.Drawing.Point(2, 2)
        Me.TxtGroupID.Name = "TxtGroupID"
        Me.TxtGroupID.Size = New System.Drawing.Size(10, 22)
        Me.TxtGroupID.TabIndex = 1
        Me.TxtGroupID.Visible = False
        '
        'PanelGroupCommands
        '
        Me.PanelGroupCommands.Controls.Add(Me.BtnGroupNew)
        Me.PanelGroupCommands.Controls.Add(Me.BtnGroupSave)
        Me.PanelGroupCommands.Controls.Add(Me.BtnGroupStop)
        Me.PanelGroupCommands.Controls.Add(Me.BtnGroupBack)
        Me.PanelGroupCommands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelGroupCommands.Location = New System.Drawing.Point(0, 620)
        Me.PanelGroupCommands.Name = "PanelGroupCommands"
        Me.PanelGroupCommands.Size = New System.Drawing.Size(448, 45)
        Me.PanelGroupCommands.TabIndex = 2
        '
        'BtnGroupNew
        '
        Me.BtnGroupNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnGroupNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnGroupNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnGroupNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnGroupNew.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnGroupNew.Location = New System.Drawing.Point(340, 2)
        Me.BtnGroupNew.Name = "BtnGroupNew"
        Me.BtnGroupNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnGroupNew.Size = New System.Drawing.Size(51, 41)
        Me.BtnGroupNew.TabIndex = 0
        Me.BtnGroupNew.ToolTip = "جديد"
        '
        'BtnGroupSave
        '
        Me.BtnGroupSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnGroupSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnGroupSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnGroupSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnGroupSave.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnGroupSave.Location = New System.Drawing.Point(393, 2)
        Me.BtnGroupSave.Name = "BtnGroupSave"
        Me.BtnGroupSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnGroupSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnGroupSave.TabIndex = 1
        Me.BtnGroupSave.ToolTip = "حفظ"
        '
        'BtnGroupStop
        '
        Me.BtnGroupStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnGroupStop.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnGroupStop.ImageOptions.SvgImage = CType(resources.GetObject("BtnGroupStop.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnGroupStop.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnGroupStop.Location = New System.Drawing.Point(287, 2)
        Me.BtnGroupStop.Name = "BtnGroupStop"
        Me.BtnGroupStop.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnGroupStop.Size = New System.Drawing.Size(51, 41)
        Me.BtnGroupStop.TabIndex = 2
        Me.BtnGroupStop.ToolTip = "إيقاف"
        '
        'BtnGroupBack
        '
        Me.BtnGroupBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnGroupBack.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnGroupBack.ImageOptions.SvgImage = CType(resources.GetObject("BtnGroupBack.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnGroupBack.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnGroupBack.Location = New System.Drawing.Point(234, 2)
        Me.BtnGroupBack.Name = "BtnGroupBack"
        Me.BtnGroupBack.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnGroupBack.Size = New System.Drawing.Size(51, 41)
        Me.BtnGroupBack.TabIndex = 3
        Me.BtnGroupBack.ToolTip = "رجوع"
        '
        'XtraTabPageClassifications
        '
        Me.XtraTabPageClassifications.Controls.Add(Me.GridControlClassifications)
        Me.XtraTabPageClassifications.Controls.Add(Me.PanelClassificationEditor)
        Me.XtraTabPageClassifications.Controls.Add(Me.PanelClassificationCommands)
        Me.XtraTabPageClassifications.ImageOptions.SvgImage = LoadSvg(resources, "TabClassificationsSvg")
        Me.XtraTabPageClassifications.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.XtraTabPageClassifications.Name = "XtraTabPageClassifications"
        Me.XtraTabPageClassifications.Size = New System.Drawing.Size(448, 665)
        Me.XtraTabPageClassifications.Text = "التصنيفات"
        '
        'GridControlClassifications
        '
        Me.GridControlClassifications.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControlClassifications.Location = New System.Drawing.Point(0, 108)
        Me.GridControlClassifications.MainView = Me.GridViewClassifications
        Me.GridControlClassifications.Name = "GridControlClassifications"
        Me.GridControlClassifications.Size = New System.Drawing.Size(448, 512)
        Me.GridControlClassifications.TabIndex = 1
        Me.GridControlClassifications.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewClassifications})
        '
        'GridViewClassifications
        '
        Me.GridViewClassifications.Appearance.FooterPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewClassifications.Appearance.FooterPanel.Options.UseFont = True
        Me.GridViewClassifications.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewClassifications.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewClassifications.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewClassifications.Appearance.GroupFooter.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewClassifications.Appearance.GroupFooter.Options.UseFont = True
        Me.GridViewClassifications.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridViewClassifications.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewClassifications.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewClassifications.Appearance.GroupRow.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewClassifications.Appearance.GroupRow.Options.UseFont = True
        Me.GridViewClassifications.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridViewClassifications.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewClassifications.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewClassifications.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.GridViewClassifications.Appearance.HeaderPanel.Options.UseFont = True
        Me.GridViewClassifications.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewClassifications.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewClassifications.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewClassifications.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewClassifications.Appearance.Row.Options.UseFont = True
        Me.GridViewClassifications.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewClassifications.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewClassifications.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewClassifications.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColClassificationID, Me.ColClassificationGroupID, Me.ColClassificationCode, Me.ColClassificationName, Me.ColClassificationGroupName, Me.ColClassificationStatus})
        Me.GridViewClassifications.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.GridViewClassifications.GridControl = Me.GridControlClassifications
        Me.GridViewClassifications.Name = "GridViewClassifications"
        Me.GridViewClassifications.OptionsBehavior.Editable = False
        Me.GridViewClassifications.OptionsFind.AlwaysVisible = True
        Me.GridViewClassifications.OptionsFind.FindMode = DevExpress.XtraEditors.FindMode.Always
        Me.GridViewClassifications.OptionsFind.FindNullPrompt = "أدخل الكود أو الاسم للبحث..."
        Me.GridViewClassifications.OptionsFind.ShowFindButton = False
        Me.GridViewClassifications.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewClassifications.OptionsView.ColumnAutoWidth = False
        Me.GridViewClassifications.OptionsView.ShowAutoFilterRow = True
        Me.GridViewClassifications.OptionsView.ShowGroupPanel = False
        Me.GridViewClassifications.OptionsView.ShowIndicator = False
        '
        'ColClassificationID
        '
        Me.ColClassificationID.Caption = "المعرف"
        Me.ColClassificationID.FieldName = "ItemClassificationID"
        Me.ColClassificationID.Name = "ColClassificationID"
        Me.ColClassificationID.OptionsColumn.AllowEdit = False
        Me.ColClassificationID.OptionsColumn.ShowInCustomizationForm = False
        '
        'ColClassificationGroupID
        '
        Me.ColClassificationGroupID.Caption = "معرف المجموعة"
        Me.ColClassificationGroupID.FieldName = "ItemGroupID"
        Me.ColClassificationGroupID.Name = "ColClassificationGroupID"
        Me.ColClassificationGroupID.OptionsColumn.AllowEdit = False
        Me.ColClassificationGroupID.OptionsColumn.ShowInCustomizationForm = False
        '
        'ColClassificationCode
        '
        Me.ColClassificationCode.Caption = "الكود"
        Me.ColClassificationCode.AppearanceCell.Options.UseTextOptions = True
        Me.ColClassificationCode.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColClassificationCode.AppearanceHeader.Options.UseTextOptions = True
        Me.ColClassificationCode.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColClassificationCode.FieldName = "ClassificationCode"
        Me.ColClassificationCode.Name = "ColClassificationCode"
        Me.ColClassificationCode.OptionsColumn.AllowEdit = False
        Me.ColClassificationCode.Visible = True
        Me.ColClassificationCode.VisibleIndex = 0
        Me.ColClassificationCode.Width = 82
        '
        'ColClassificationName
        '
        Me.ColClassificationName.Caption = "التصنيف"
        Me.ColClassificationName.AppearanceCell.Options.UseTextOptions = True
        Me.ColClassificationName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColClassificationName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColClassificationName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColClassificationName.FieldName = "ClassificationName"
        Me.ColClassificationName.Name = "ColClassificationName"
        Me.ColClassificationName.OptionsColumn.AllowEdit = False
        Me.ColClassificationName.Visible = True
        Me.ColClassificationName.VisibleIndex = 1
        Me.ColClassificationName.Width = 150
        '
        'ColClassificationGroupName
        '
        Me.ColClassificationGroupName.Caption = "المجموعة"
        Me.ColClassificationGroupName.AppearanceCell.Options.UseTextOptions = True
        Me.ColClassificationGroupName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColClassificationGroupName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColClassificationGroupName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColClassificationGroupName.FieldName = "GroupName"
        Me.ColClassificationGroupName.Name = "ColClassificationGroupName"
        Me.ColClassificationGroupName.OptionsColumn.AllowEdit = False
        Me.ColClassificationGroupName.Visible = True
        Me.ColClassificationGroupName.VisibleIndex = 2
        Me.ColClassificationGroupName.Width = 130
        '
        'ColClassificationStatus
        '
        Me.ColClassificationStatus.Caption = "الحالة"
        Me.ColClassificationStatus.AppearanceCell.Options.UseTextOptions = True
        Me.ColClassificationStatus.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColClassificationStatus.AppearanceHeader.Options.UseTextOptions = True
        Me.ColClassificationStatus.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColClassificationStatus.FieldName = "IsActive"
        Me.ColClassificationStatus.Name = "ColClassificationStatus"
        Me.ColClassificationStatus.OptionsColumn.AllowEdit = False
        Me.ColClassificationStatus.Visible = True
        Me.ColClassificationStatus.VisibleIndex = 3
        Me.ColClassificationStatus.Width = 82
        '
        'PanelClassificationEditor
        '
        Me.PanelClassificationEditor.Controls.Add(Me.TableClassificationEditor)
        Me.PanelClassificationEditor.Controls.Add(Me.TxtClassificationID)
        Me.PanelClassificationEditor.Controls.Add(Me.TxtClassificationGroupID)
        Me.PanelClassificationEditor.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelClassificationEditor.Location = New System.Drawing.Point(0, 0)
        Me.PanelClassificationEditor.Name = "PanelClassificationEditor"
        Me.PanelClassificationEditor.Size = New System.Drawing.Size(448, 108)
        Me.PanelClassificationEditor.TabIndex = 0
        '
        'TableClassificationEditor
        '
        Me.TableClassificationEditor.ColumnCount = 4
        Me.TableClassificationEditor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 88.0!))
        Me.TableClassificationEditor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableClassificationEditor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 88.0!))
        Me.TableClassificationEditor.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableClassificationEditor.Controls.Add(Me.LblClassificationCode, 0, 0)
        Me.TableClassificationEditor.Controls.Add(Me.TxtClassificationCode, 1, 0)
        Me.TableClassificationEditor.Controls.Add(Me.LblClassificationName, 2, 0)
        Me.TableClassificationEditor.Controls.Add(Me.TxtClassificationName, 3, 0)
        Me.TableClassificationEditor.Controls.Add(Me.LblClassificationGroup, 0, 1)
        Me.TableClassificationEditor.Controls.Add(Me.CboClassificationGroup, 1, 1)
        Me.TableClassificationEditor.Controls.Add(Me.ChkClassificationActive, 3, 1)
        Me.TableClassificationEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableClassificationEditor.Location = New System.Drawing.Point(2, 2)
        Me.TableClassificationEditor.Name = "TableClassificationEditor"
        Me.TableClassificationEditor.Padding = New System.Windows.Forms.Padding(4)
        Me.TableClassificationEditor.RowCount = 2
        Me.TableClassificationEditor.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableClassificationEditor.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableClassificationEditor.Size = New System.Drawing.Size(444, 104)
        Me.TableClassificationEditor.TabIndex = 0
        '
        'LblClassificationCode
        '
        Me.LblClassificationCode.Appearance.Options.UseTextOptions = True
        Me.LblClassificationCode.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblClassificationCode.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblClassificationCode.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblClassificationCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblClassificationCode.Location = New System.Drawing.Point(7, 7)
        Me.LblClassificationCode.Name = "LblClassificationCode"
        Me.LblClassificationCode.Size = New System.Drawing.Size(82, 42)
        Me.LblClassificationCode.TabIndex = 0
        Me.LblClassificationCode.Text = "الكود :"
        '
        'TxtClassificationCode
        '
        Me.TxtClassificationCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtClassificationCode.Location = New System.Drawing.Point(95, 7)
        Me.TxtClassificationCode.Name = "TxtClassificationCode"
        Me.TxtClassificationCode.Properties.MaxLength = 30
        Me.TxtClassificationCode.Size = New System.Drawing.Size(124, 22)
        Me.TxtClassificationCode.TabIndex = 0
        '
        'LblClassificationName
        '
        Me.LblClassificationName.Appearance.Options.UseTextOptions = True
        Me.LblClassificationName.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblClassificationName.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblClassificationName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblClassificationName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblClassificationName.Location = New System.Drawing.Point(225, 7)
        Me.LblClassificationName.Name = "LblClassificationName"
        Me.LblClassificationName.Size = New System.Drawing.Size(82, 42)
        Me.LblClassificationName.TabIndex = 1
        Me.LblClassificationName.Text = "الاسم :"
        '
        'TxtClassificationName
        '
        Me.TxtClassificationName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtClassificationName.Location = New System.Drawing.Point(313, 7)
        Me.TxtClassificationName.Name = "TxtClassificationName"
        Me.TxtClassificationName.Properties.MaxLength = 200
        Me.TxtClassificationName.Size = New System.Drawing.Size(124, 22)
        Me.TxtClassificationName.TabIndex = 1
        '
        'LblClassificationGroup
        '
        Me.LblClassificationGroup.Appearance.Options.UseTextOptions = True
        Me.LblClassificationGroup.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblClassificationGroup.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblClassificationGroup.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblClassificationGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblClassificationGroup.Location = New System.Drawing.Point(7, 55)
        Me.LblClassificationGroup.Name = "LblClassificationGroup"
        Me.LblClassificationGroup.Size = New System.Drawing.Size(82, 42)
        Me.LblClassificationGroup.TabIndex = 2
        Me.LblClassificationGroup.Text = "المجموعة :"
        '
        'CboClassificationGroup
        '
        Me.TableClassificationEditor.SetColumnSpan(Me.CboClassificationGroup, 2)
        Me.CboClassificationGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CboClassificationGroup.Location = New System.Drawing.Point(95, 55)
        Me.CboClassificationGroup.Name = "CboClassificationGroup"
        Me.CboClassificationGroup.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.CboClassificationGroup.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CboClassificationGroup.Size = New System.Drawing.Size(212, 22)
        Me.CboClassificationGroup.TabIndex = 2
        '
        'ChkClassificationActive
        '
        Me.ChkClassificationActive.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChkClassificationActive.Location = New System.Drawing.Point(313, 55)
        Me.ChkClassificationActive.Name = "ChkClassificationActive"
        Me.ChkClassificationActive.Properties.Caption = "نشط"
        Me.ChkClassificationActive.Size = New System.Drawing.Size(124, 42)
        Me.ChkClassificationActive.TabIndex = 3
        '
        'TxtClassificationID
        '
        Me.TxtClassificationID.Location = New System.Drawing.Point(2, 2)
        Me.TxtClassificationID.Name = "TxtClassificationID"
        Me.TxtClassificationID.Size = New System.Drawing.Size(10, 22)
        Me.TxtClassificationID.TabIndex = 1
        Me.TxtClassificationID.Visible = False
        '
        'TxtClassificationGroupID
        '
        Me.TxtClassificationGroupID.Location = New System.Drawing.Point(14, 2)
        Me.TxtClassificationGroupID.Name = "TxtClassificationGroupID"
        Me.TxtClassificationGroupID.Size = New System.Drawing.Size(10, 22)
        Me.TxtClassificationGroupID.TabIndex = 2
        Me.TxtClassificationGroupID.Visible = False
        '
        'PanelClassificationCommands
        '
        Me.PanelClassificationCommands.Controls.Add(Me.BtnClassificationNew)
        Me.PanelClassificationCommands.Controls.Add(Me.BtnClassificationSave)
        Me.PanelClassificationCommands.Controls.Add(Me.BtnClassificationStop)
        Me.PanelClassificationCommands.Controls.Add(Me.BtnClassificationBack)
        Me.PanelClassificationCommands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelClassificationCommands.Location = New System.Drawing.Point(0, 620)
        Me.PanelClassificationCommands.Name = "PanelClassificationCommands"
        Me.PanelClassificationCommands.Size = New System.Drawing.Size(448, 45)
        Me.PanelClassificationCommands.TabIndex = 2
        '
        'BtnClassificationNew
        '
        Me.BtnClassificationNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnClassificationNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnClassificationNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnClassificationNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnClassificationNew.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnClassificationNew.Location = New System.Drawing.Point(340, 2)
        Me.BtnClassificationNew.Name = "BtnClassificationNew"
        Me.BtnClassificationNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClassificationNew.Size = New System.Drawing.Size(51, 41)
        Me.BtnClassificationNew.TabIndex = 0
        Me.BtnClassificationNew.ToolTip = "جديد"
        '
        'BtnClassificationSave
        '
        Me.BtnClassificationSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnClassificationSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnClassificationSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnClassificationSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnClassificationSave.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnClassificationSave.Location = New System.Drawing.Point(393, 2)
        Me.BtnClassificationSave.Name = "BtnClassificationSave"
        Me.BtnClassificationSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClassificationSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnClassificationSave.TabIndex = 1
        Me.BtnClassificationSave.ToolTip = "حفظ"
        '
        'BtnClassificationStop
        '
        Me.BtnClassificationStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnClassificationStop.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnClassificationStop.ImageOptions.SvgImage = CType(resources.GetObject("BtnClassificationStop.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnClassificationStop.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnClassificationStop.Location = New System.Drawing.Point(287, 2)
        Me.BtnClassificationStop.Name = "BtnClassificationStop"
        Me.BtnClassificationStop.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClassificationStop.Size = New System.Drawing.Size(51, 41)
        Me.BtnClassificationStop.TabIndex = 2
        Me.BtnClassificationStop.ToolTip = "إيقاف"
        '
        'BtnClassificationBack
        '
        Me.BtnClassificationBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnClassificationBack.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnClassificationBack.ImageOptions.SvgImage = CType(resources.GetObject("BtnClassificationBack.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnClassificationBack.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnClassificationBack.Location = New System.Drawing.Point(234, 2)
        Me.BtnClassificationBack.Name = "BtnClassificationBack"
        Me.BtnClassificationBack.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClassificationBack.Size = New System.Drawing.Size(51, 41)
        Me.BtnClassificationBack.TabIndex = 3
        Me.BtnClassificationBack.ToolTip = "رجوع"
        '
        'UcItemMasterManagement
        '
        Me.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Appearance.Options.UseFont = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.XtraTabControlMasters)
        Me.Name = "UcItemMasterManagement"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Size = New System.Drawing.Size(450, 696)
        CType(Me.CategoryTreeContextMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CategoryMenuManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XtraTabControlMasters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControlMasters.ResumeLayout(False)
        Me.XtraTabPageCategories.ResumeLayout(False)
        CType(Me.TreeListCategories, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelCategoryEditor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelCategoryEditor.ResumeLayout(False)
        Me.TableCategoryEditor.ResumeLayout(False)
        Me.TableCategoryEditor.PerformLayout()
        CType(Me.TxtCategoryCode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtCategoryName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CboCategoryParent.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpnCategorySortOrder.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtCategoryPath.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkCategoryActive.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtCategoryID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtCategoryParentID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CboCategoryTalabyaPrinter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CboCategoryBarPrinter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableCategoryPrinters.ResumeLayout(False)
        CType(Me.GroupControlCategoryPrinters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControlCategoryPrinters.ResumeLayout(False)
        CType(Me.PanelCategoryCommands, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelCategoryCommands.ResumeLayout(False)
        Me.XtraTabPageSeries.ResumeLayout(False)
        CType(Me.GridControlSeries, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewSeries, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelSeriesEditor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelSeriesEditor.ResumeLayout(False)
        Me.TableSeriesEditor.ResumeLayout(False)
        Me.TableSeriesEditor.PerformLayout()
        CType(Me.TxtSeriesCode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtSeriesName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtSeriesPrefix.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtSeriesSuffix.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpnSeriesDigitCount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SpnSeriesNextNumber.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkSeriesDefault.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkSeriesAllowManual.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkSeriesActive.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtSeriesID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelSeriesCommands, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelSeriesCommands.ResumeLayout(False)
        Me.XtraTabPageStores.ResumeLayout(False)
        CType(Me.GridControlStores, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewStores, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelStoreEditor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelStoreEditor.ResumeLayout(False)
        Me.TableStoreEditor.ResumeLayout(False)
        Me.TableStoreEditor.PerformLayout()
        CType(Me.TxtStoreName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CboStoreTree.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CboStoreBranch.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtStoreBranchID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CboCategorySeries.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtCategorySeriesID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtStoreID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtStoreTreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelStoreCommands, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelStoreCommands.ResumeLayout(False)
        Me.TableStoreCommands.ResumeLayout(False)
        Me.XtraTabPageGroups.ResumeLayout(False)
        CType(Me.GridControlGroups, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewGroups, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelGroupEditor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelGroupEditor.ResumeLayout(False)
        Me.TableGroupEditor.ResumeLayout(False)
        Me.TableGroupEditor.PerformLayout()
        CType(Me.TxtGroupCode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtGroupName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkGroupActive.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtGroupID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelGroupCommands, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelGroupCommands.ResumeLayout(False)
        Me.XtraTabPageClassifications.ResumeLayout(False)
        CType(Me.GridControlClassifications, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewClassifications, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelClassificationEditor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelClassificationEditor.ResumeLayout(False)
        Me.TableClassificationEditor.ResumeLayout(False)
        Me.TableClassificationEditor.PerformLayout()
        CType(Me.TxtClassificationCode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtClassificationName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CboClassificationGroup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkClassificationActive.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtClassificationID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtClassificationGroupID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelClassificationCommands, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelClassificationCommands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
