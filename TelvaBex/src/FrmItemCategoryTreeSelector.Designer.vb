<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmItemCategoryTreeSelector
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim componentResourceManager As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmItemCategoryTreeSelector))
        SearchCategory = New DevExpress.XtraEditors.SearchControl()
        TreeListCategories = New DevExpress.XtraTreeList.TreeList()
        CategoryText = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        TreeCategoryID = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        TreeCategoryParentID = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        TreeCategoryName = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        TreeCategoryCode = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        TreeCategoryHierarchyCode = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        TreeCategoryPath = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        TreeCategoryStatus = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Body = New Windows.Forms.Panel()
        PanelControlCommands = New Windows.Forms.TableLayoutPanel()
        BtnCancel = New DevExpress.XtraEditors.SimpleButton()
        BtnSelect = New DevExpress.XtraEditors.SimpleButton()
        BtnAddSubCategory = New DevExpress.XtraEditors.SimpleButton()
        CType(SearchCategory.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeListCategories, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(CategoryText, System.ComponentModel.ISupportInitialize).BeginInit()
        PanelControlCommands.SuspendLayout()
        SuspendLayout()
        ' 
        ' SearchCategory
        ' 
        SearchCategory.Client = TreeListCategories
        SearchCategory.Dock = Windows.Forms.DockStyle.Top
        SearchCategory.Location = New Point(0, 0)
        SearchCategory.Name = "SearchCategory"
        SearchCategory.Properties.Appearance.Font = New Font("Segoe UI", 10F)
        SearchCategory.Properties.Appearance.Options.UseFont = True
        SearchCategory.Properties.AutoHeight = False
        SearchCategory.Properties.Client = TreeListCategories
        SearchCategory.Properties.NullValuePrompt = "ابحث باسم الفئة أو الكود أو المسار..."
        SearchCategory.Properties.ShowClearButton = True
        SearchCategory.Size = New Size(920, 38)
        SearchCategory.TabIndex = 0
        ' 
        ' TreeListCategories
        ' 
        TreeListCategories.Appearance.FocusedRow.Options.UseTextOptions = True
        TreeListCategories.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeListCategories.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TreeListCategories.Appearance.HeaderPanel.Options.UseTextOptions = True
        TreeListCategories.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeListCategories.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TreeListCategories.Appearance.Row.Font = New Font("Segoe UI", 9.75F)
        TreeListCategories.Appearance.Row.Options.UseFont = True
        TreeListCategories.Appearance.Row.Options.UseTextOptions = True
        TreeListCategories.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeListCategories.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TreeListCategories.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {TreeCategoryID, TreeCategoryParentID, TreeCategoryName, TreeCategoryCode, TreeCategoryPath, TreeCategoryStatus, TreeCategoryHierarchyCode})
        TreeListCategories.Dock = Windows.Forms.DockStyle.Fill
        TreeListCategories.KeyFieldName = "CategoryID"
        TreeListCategories.Location = New Point(0, 38)
        TreeListCategories.Name = "TreeListCategories"
        CategoryText.Name = "CategoryText"
        CategoryText.WordWrap = True
        CategoryText.ScrollBars = ScrollBars.None
        TreeListCategories.RepositoryItems.Add(CategoryText)
        TreeListCategories.OptionsBehavior.AutoNodeHeight = True
        TreeListCategories.OptionsBehavior.ExpandNodesOnFiltering = True
        TreeListCategories.OptionsBehavior.AllowExpandOnDblClick = False
        TreeListCategories.OptionsBehavior.Editable = False
        TreeListCategories.OptionsBehavior.ReadOnly = True
        TreeListCategories.OptionsFilter.ExpandNodesOnFiltering = True
        TreeListCategories.OptionsFilter.FilterMode = CType(4, DevExpress.XtraTreeList.FilterMode)
        TreeListCategories.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        TreeListCategories.OptionsFind.ExpandNodesOnSearch = DevExpress.Utils.DefaultBoolean.True
        TreeListCategories.OptionsFind.FindFilterColumns = "CategoryName;CategoryCode;DisplayPath;DisplayHierarchyCode"
        TreeListCategories.OptionsFind.FindMode = DevExpress.XtraTreeList.FindMode.Always
        TreeListCategories.OptionsFind.FindNullPrompt = "ابحث باسم الفئة أو الكود أو المسار..."
        TreeListCategories.OptionsFind.ShowClearButton = True
        TreeListCategories.OptionsFind.ShowFindButton = False
        TreeListCategories.OptionsSelection.EnableAppearanceFocusedCell = False
        TreeListCategories.HorzScrollVisibility = DevExpress.XtraTreeList.ScrollVisibility.Never
        TreeListCategories.OptionsView.AutoWidth = True
        TreeListCategories.OptionsView.FocusRectStyle = DevExpress.XtraTreeList.DrawFocusRectStyle.RowFullFocus
        TreeListCategories.OptionsView.ShowIndicator = False
        TreeListCategories.ParentFieldName = "ParentCategoryID"
        TreeListCategories.RightToLeft = Windows.Forms.RightToLeft.Yes
        TreeListCategories.Size = New Size(920, 557)
        TreeListCategories.TabIndex = 1
        ' 
        ' TreeCategoryID
        ' 
        TreeCategoryID.FieldName = "CategoryID"
        TreeCategoryID.Name = "TreeCategoryID"
        TreeCategoryID.OptionsColumn.AllowFocus = False
        TreeCategoryID.OptionsColumn.ReadOnly = True
        TreeCategoryID.OptionsColumn.ShowInCustomizationForm = False
        TreeCategoryID.Visible = False
        ' 
        ' TreeCategoryParentID
        ' 
        TreeCategoryParentID.FieldName = "ParentCategoryID"
        TreeCategoryParentID.Name = "TreeCategoryParentID"
        TreeCategoryParentID.OptionsColumn.AllowFocus = False
        TreeCategoryParentID.OptionsColumn.ReadOnly = True
        TreeCategoryParentID.OptionsColumn.ShowInCustomizationForm = False
        TreeCategoryParentID.Visible = False
        ' 
        ' TreeCategoryName
        ' 
        TreeCategoryName.Caption = "اسم الفئة"
        TreeCategoryName.AppearanceCell.Options.UseTextOptions = True
        TreeCategoryName.ColumnEdit = CategoryText
        TreeCategoryName.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        TreeCategoryName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeCategoryName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TreeCategoryName.AppearanceHeader.Options.UseTextOptions = True
        TreeCategoryName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeCategoryName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TreeCategoryName.FieldName = "CategoryName"
        TreeCategoryName.MinWidth = 220
        TreeCategoryName.Name = "TreeCategoryName"
        TreeCategoryName.OptionsColumn.AllowEdit = False
        TreeCategoryName.OptionsColumn.ReadOnly = True
        TreeCategoryName.Visible = True
        TreeCategoryName.VisibleIndex = 1
        TreeCategoryName.Width = 240
        ' 
        ' TreeCategoryCode
        ' 
        TreeCategoryCode.Caption = "الكود"
        TreeCategoryCode.FieldName = "CategoryCode"
        TreeCategoryCode.MinWidth = 110
        TreeCategoryCode.Name = "TreeCategoryCode"
        TreeCategoryCode.OptionsColumn.AllowEdit = False
        TreeCategoryCode.OptionsColumn.FixedWidth = True
        TreeCategoryCode.OptionsColumn.ReadOnly = True
        TreeCategoryCode.OptionsColumn.ShowInCustomizationForm = False
        TreeCategoryCode.Visible = False
        TreeCategoryCode.VisibleIndex = -1
        TreeCategoryCode.Width = 110
        ' 
        ' TreeCategoryHierarchyCode
        ' 
        TreeCategoryHierarchyCode.Caption = "رقم الفئة"
        TreeCategoryHierarchyCode.AppearanceCell.Options.UseTextOptions = True
        TreeCategoryHierarchyCode.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeCategoryHierarchyCode.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TreeCategoryHierarchyCode.AppearanceHeader.Options.UseTextOptions = True
        TreeCategoryHierarchyCode.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeCategoryHierarchyCode.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TreeCategoryHierarchyCode.FieldName = "DisplayHierarchyCode"
        TreeCategoryHierarchyCode.MinWidth = 180
        TreeCategoryHierarchyCode.Name = "TreeCategoryHierarchyCode"
        TreeCategoryHierarchyCode.OptionsColumn.AllowEdit = False
        TreeCategoryHierarchyCode.OptionsColumn.FixedWidth = True
        TreeCategoryHierarchyCode.OptionsColumn.ReadOnly = True
        TreeCategoryHierarchyCode.Visible = True
        TreeCategoryHierarchyCode.VisibleIndex = 0
        TreeCategoryHierarchyCode.Width = 180
        ' 
        ' TreeCategoryPath
        ' 
        TreeCategoryPath.Caption = "مسار الفئة الأب"
        TreeCategoryPath.AppearanceCell.Options.UseTextOptions = True
        TreeCategoryPath.ColumnEdit = CategoryText
        TreeCategoryPath.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        TreeCategoryPath.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeCategoryPath.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TreeCategoryPath.AppearanceHeader.Options.UseTextOptions = True
        TreeCategoryPath.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        TreeCategoryPath.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        TreeCategoryPath.FieldName = "ParentDisplayPath"
        TreeCategoryPath.MinWidth = 260
        TreeCategoryPath.Name = "TreeCategoryPath"
        TreeCategoryPath.OptionsColumn.AllowEdit = False
        TreeCategoryPath.OptionsColumn.ReadOnly = True
        TreeCategoryPath.Visible = True
        TreeCategoryPath.VisibleIndex = 2
        TreeCategoryPath.Width = 330
        ' 
        ' TreeCategoryStatus
        ' 
        TreeCategoryStatus.Caption = "الحالة"
        TreeCategoryStatus.FieldName = "DisplayStatus"
        TreeCategoryStatus.MinWidth = 90
        TreeCategoryStatus.Name = "TreeCategoryStatus"
        TreeCategoryStatus.OptionsColumn.AllowEdit = False
        TreeCategoryStatus.OptionsColumn.FixedWidth = True
        TreeCategoryStatus.OptionsColumn.ReadOnly = True
        TreeCategoryStatus.OptionsColumn.ShowInCustomizationForm = False
        TreeCategoryStatus.Visible = False
        TreeCategoryStatus.VisibleIndex = -1
        TreeCategoryStatus.Width = 58
        ' 
        ' HeaderLabel
        ' 
        HeaderLabel.Name = "HeaderLabel"
        HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        HeaderLabel.Dock = Windows.Forms.DockStyle.Top
        HeaderLabel.Height = 34
        HeaderLabel.Padding = New Windows.Forms.Padding(10, 0, 10, 0)
        HeaderLabel.Appearance.Font = New Font("Segoe UI", 11F, FontStyle.Bold)
        HeaderLabel.Appearance.Options.UseFont = True
        HeaderLabel.Appearance.Options.UseTextOptions = True
        HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        HeaderLabel.Text = "اختيار الفئة"
        ' 
        ' StatusLabel
        ' 
        StatusLabel.Name = "StatusLabel"
        StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        StatusLabel.Dock = Windows.Forms.DockStyle.Bottom
        StatusLabel.Height = 32
        StatusLabel.Padding = New Windows.Forms.Padding(10, 0, 10, 0)
        StatusLabel.Appearance.Options.UseTextOptions = True
        StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        StatusLabel.Text = "اختر فئة من الدليل."
        ' 
        ' Body
        ' 
        Body.Name = "Body"
        Body.Dock = Windows.Forms.DockStyle.Fill
        Body.Padding = New Windows.Forms.Padding(6, 2, 6, 2)
        Body.Controls.Add(TreeListCategories)
        Body.Controls.Add(SearchCategory)
        ' 
        ' PanelControlCommands
        ' 
        PanelControlCommands.Name = "PanelControlCommands"
        PanelControlCommands.Dock = Windows.Forms.DockStyle.Bottom
        PanelControlCommands.Height = 49
        PanelControlCommands.Padding = New Windows.Forms.Padding(4)
        PanelControlCommands.RightToLeft = Windows.Forms.RightToLeft.Yes
        PanelControlCommands.ColumnCount = 4
        PanelControlCommands.RowCount = 1
        PanelControlCommands.RowStyles.Add(New Windows.Forms.RowStyle(Windows.Forms.SizeType.Percent, 100F))
        PanelControlCommands.ColumnStyles.Add(New Windows.Forms.ColumnStyle(Windows.Forms.SizeType.Absolute, 148F))
        PanelControlCommands.ColumnStyles.Add(New Windows.Forms.ColumnStyle(Windows.Forms.SizeType.AutoSize))
        PanelControlCommands.ColumnStyles.Add(New Windows.Forms.ColumnStyle(Windows.Forms.SizeType.Absolute, 148F))
        PanelControlCommands.ColumnStyles.Add(New Windows.Forms.ColumnStyle(Windows.Forms.SizeType.Percent, 100F))
        ' 
        ' BtnSelect
        ' 
        BtnSelect.Name = "BtnSelect"
        BtnSelect.Text = "اختيار"
        BtnSelect.ToolTip = "تأكيد اختيار الفئات (Enter)"
        BtnSelect.AccessibleName = "اختيار"
        BtnSelect.Appearance.Font = New Font("Segoe UI", 9.5F)
        BtnSelect.Appearance.Options.UseFont = True
        BtnSelect.Margin = New Windows.Forms.Padding(2, 0, 2, 0)
        BtnSelect.Anchor = Windows.Forms.AnchorStyles.Top Or Windows.Forms.AnchorStyles.Right
        BtnSelect.Size = New Size(144, 41)
        BtnSelect.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnSelect.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        BtnSelect.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnSelect.ImageOptions.SvgImage = CType(componentResourceManager.GetObject("IconSave"), DevExpress.Utils.Svg.SvgImage)
        BtnSelect.TabIndex = 0
        PanelControlCommands.Controls.Add(BtnSelect, 0, 0)
        ' 
        ' BtnAddSubCategory
        ' 
        BtnAddSubCategory.Name = "BtnAddSubCategory"
        BtnAddSubCategory.Text = "فئة فرعية جديدة"
        BtnAddSubCategory.ToolTip = "إضافة فئة فرعية تحت الفئة المحددة"
        BtnAddSubCategory.AccessibleName = "فئة فرعية جديدة"
        BtnAddSubCategory.Appearance.Font = New Font("Segoe UI", 9.5F)
        BtnAddSubCategory.Appearance.Options.UseFont = True
        BtnAddSubCategory.Margin = New Windows.Forms.Padding(2, 0, 2, 0)
        BtnAddSubCategory.Anchor = Windows.Forms.AnchorStyles.Top Or Windows.Forms.AnchorStyles.Right
        BtnAddSubCategory.Size = New Size(144, 41)
        BtnAddSubCategory.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnAddSubCategory.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        BtnAddSubCategory.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnAddSubCategory.ImageOptions.SvgImage = CType(componentResourceManager.GetObject("IconAddSubCategory"), DevExpress.Utils.Svg.SvgImage)
        BtnAddSubCategory.TabIndex = 1
        PanelControlCommands.Controls.Add(BtnAddSubCategory, 1, 0)
        ' 
        ' BtnCancel
        ' 
        BtnCancel.Name = "BtnCancel"
        BtnCancel.Text = "إغلاق"
        BtnCancel.ToolTip = "الرجوع دون اختيار (Esc)"
        BtnCancel.AccessibleName = "إغلاق"
        BtnCancel.Appearance.Font = New Font("Segoe UI", 9.5F)
        BtnCancel.Appearance.Options.UseFont = True
        BtnCancel.Margin = New Windows.Forms.Padding(2, 0, 2, 0)
        BtnCancel.Anchor = Windows.Forms.AnchorStyles.Top Or Windows.Forms.AnchorStyles.Right
        BtnCancel.Size = New Size(144, 41)
        BtnCancel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnCancel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        BtnCancel.ImageOptions.SvgImageSize = New Size(20, 20)
        BtnCancel.ImageOptions.SvgImage = CType(componentResourceManager.GetObject("IconBack"), DevExpress.Utils.Svg.SvgImage)
        BtnCancel.TabIndex = 2
        PanelControlCommands.Controls.Add(BtnCancel, 2, 0)
        ' 
        ' FrmItemCategoryTreeSelector
        ' 
        BtnAddSubCategory.Visible = False
        Font = New Font("Segoe UI", 9F)
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = Windows.Forms.AutoScaleMode.Font
        ClientSize = New Size(920, 640)
        Controls.Add(Body)
        Controls.Add(StatusLabel)
        Controls.Add(PanelControlCommands)
        Controls.Add(HeaderLabel)
        IconOptions.Image = My.Resources.Resources.OS_png
        KeyPreview = True
        AcceptButton = BtnSelect
        CancelButton = BtnCancel
        MinimizeBox = False
        MinimumSize = New Size(760, 520)
        Name = "FrmItemCategoryTreeSelector"
        RightToLeft = Windows.Forms.RightToLeft.Yes
        RightToLeftLayout = True
        ShowInTaskbar = False
        StartPosition = Windows.Forms.FormStartPosition.CenterParent
        Text = "الأصناف | اختيار الفئة"
        WindowState = Windows.Forms.FormWindowState.Normal
        CType(SearchCategory.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(CategoryText, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TreeListCategories, System.ComponentModel.ISupportInitialize).EndInit()
        PanelControlCommands.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

    Friend WithEvents SearchCategory As DevExpress.XtraEditors.SearchControl
    Friend WithEvents CategoryText As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
    Friend WithEvents TreeListCategories As DevExpress.XtraTreeList.TreeList
    Friend WithEvents TreeCategoryID As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TreeCategoryParentID As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TreeCategoryName As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TreeCategoryCode As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TreeCategoryHierarchyCode As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TreeCategoryPath As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TreeCategoryStatus As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As Windows.Forms.Panel
    Friend WithEvents PanelControlCommands As Windows.Forms.TableLayoutPanel
    Friend WithEvents BtnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSelect As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAddSubCategory As DevExpress.XtraEditors.SimpleButton
End Class
