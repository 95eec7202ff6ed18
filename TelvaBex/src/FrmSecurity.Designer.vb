Partial Class FrmSecurity
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSecurity))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPageRibbonPermissions = New DevExpress.XtraTab.XtraTabPage()
        Me.TreeListPermissions = New DevExpress.XtraTreeList.TreeList()
        Me.colPermissionAllowed = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.RepositoryPermissionCheck = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.colPermissionCaption = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colPermissionType = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colPermissionFieldName = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.XtraTabPageSheet = New DevExpress.XtraTab.XtraTabPage()
        Me.BtnRemoveSheet = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAddSheet = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colSheetID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSheetName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentTypeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.XtraTabPageMain = New DevExpress.XtraTab.XtraTabPage()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.PolicyEditors = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.UserSarType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.TempAlkhasmNisba = New DevExpress.XtraEditors.TextEdit()
        Me.LabelHospitalKhasmType = New DevExpress.XtraEditors.LabelControl()
        Me.AlkhasmType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelHospitalKhasmNisba = New DevExpress.XtraEditors.LabelControl()
        Me.AlkhasmNisba = New DevExpress.XtraEditors.TextEdit()
        Me.GroupHomeSections = New DevExpress.XtraEditors.GroupControl()
        Me.HomeEditors = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelHomeSections = New DevExpress.XtraEditors.LabelControl()
        Me.ChHomeCollapsedApps = New DevExpress.XtraEditors.CheckEdit()
        Me.ChHomeCollapsedGroupShortcuts = New DevExpress.XtraEditors.CheckEdit()
        Me.ChHomeCollapsedShortcuts = New DevExpress.XtraEditors.CheckEdit()
        Me.ChHomeCollapsedQuick = New DevExpress.XtraEditors.CheckEdit()
        Me.GroupControl3 = New DevExpress.XtraEditors.GroupControl()
        Me.HeaderEditors = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelPermissionTemplate = New DevExpress.XtraEditors.LabelControl()
        Me.PermissionTemplateCombo = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ChALLPermation = New DevExpress.XtraEditors.CheckEdit()
        Me.HiddenFields = New DevExpress.XtraEditors.GroupControl()
        Me.GroupNo = New DevExpress.XtraEditors.TextEdit()
        Me.CurrAlkhasmNisba = New DevExpress.XtraEditors.LabelControl()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.SaveStatus = New SilaSaveStatusBar()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_add_user = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnShowUser = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPermissionExplorer = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCopyGroup = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPasteGroup = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.XtraTabPageRibbonPermissions.SuspendLayout()
        CType(Me.TreeListPermissions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryPermissionCheck, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabPageSheet.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabPageMain.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        Me.PolicyEditors.SuspendLayout()
        CType(Me.UserSarType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TempAlkhasmNisba.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AlkhasmType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AlkhasmNisba.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupHomeSections, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupHomeSections.SuspendLayout()
        Me.HomeEditors.SuspendLayout()
        CType(Me.ChHomeCollapsedApps.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChHomeCollapsedGroupShortcuts.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChHomeCollapsedShortcuts.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChHomeCollapsedQuick.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl3.SuspendLayout()
        Me.HeaderEditors.SuspendLayout()
        CType(Me.GroupName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PermissionTemplateCombo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChALLPermation.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HiddenFields, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.HiddenFields.SuspendLayout()
        CType(Me.GroupNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = PolicyRowHeight
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "صلاحيات المستخدمين"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = HomeNoteRowHeight
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "اختر المجموعة أو اكتب اسمًا جديدًا، ثم حدّد تطبيقاتها ووظائفها وإجراءاتها وسياسا" &
    "تها ودفاترها؛ لا يُحفظ شيء قبل «تخزين»."
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabControl1.Location = New System.Drawing.Point(0, 0)
        Me.XtraTabControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.XtraTabControl1.MultiLine = DevExpress.Utils.DefaultBoolean.[True]
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.XtraTabPageRibbonPermissions
        Me.XtraTabControl1.Size = New System.Drawing.Size(1164, 513)
        Me.XtraTabControl1.TabIndex = 2
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPageRibbonPermissions, Me.XtraTabPageMain, Me.XtraTabPageSheet})
        Me.XtraTabControl1.TabStop = False
        '
        'XtraTabPageRibbonPermissions
        '
        Me.ConfigurePage(Me.XtraTabPageRibbonPermissions, "XtraTabPageRibbonPermissions", "صلاحيات النظام", "PermTabSvg", resources)
        Me.XtraTabPageRibbonPermissions.Controls.Add(Me.TreeListPermissions)
        '
        'TreeListPermissions
        '
        Me.TreeListPermissions.Appearance.BandPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.BandPanel.Options.UseFont = True
        Me.TreeListPermissions.Appearance.Caption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.Caption.Options.UseFont = True
        Me.TreeListPermissions.Appearance.CustomizationFormHint.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.CustomizationFormHint.Options.UseFont = True
        Me.TreeListPermissions.Appearance.Empty.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.Empty.Options.UseFont = True
        Me.TreeListPermissions.Appearance.EvenRow.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.EvenRow.Options.UseFont = True
        Me.TreeListPermissions.Appearance.FilterPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.FilterPanel.Options.UseFont = True
        Me.TreeListPermissions.Appearance.FixedLine.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.FixedLine.Options.UseFont = True
        Me.TreeListPermissions.Appearance.FocusedCell.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.FocusedCell.Options.UseFont = True
        Me.TreeListPermissions.Appearance.FocusedRow.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.FocusedRow.Options.UseFont = True
        Me.TreeListPermissions.Appearance.FooterPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.FooterPanel.Options.UseFont = True
        Me.TreeListPermissions.Appearance.GroupButton.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.GroupButton.Options.UseFont = True
        Me.TreeListPermissions.Appearance.GroupFooter.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.GroupFooter.Options.UseFont = True
        Me.TreeListPermissions.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.HeaderPanel.Options.UseFont = True
        Me.TreeListPermissions.Appearance.HeaderPanelBackground.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.HeaderPanelBackground.Options.UseFont = True
        Me.TreeListPermissions.Appearance.HideSelectionRow.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.HideSelectionRow.Options.UseFont = True
        Me.TreeListPermissions.Appearance.HorzLine.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.HorzLine.Options.UseFont = True
        Me.TreeListPermissions.Appearance.HotTrackedRow.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.HotTrackedRow.Options.UseFont = True
        Me.TreeListPermissions.Appearance.OddRow.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.OddRow.Options.UseFont = True
        Me.TreeListPermissions.Appearance.Preview.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.Preview.Options.UseFont = True
        Me.TreeListPermissions.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.Row.Options.UseFont = True
        Me.TreeListPermissions.Appearance.SelectedRow.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.SelectedRow.Options.UseFont = True
        Me.TreeListPermissions.Appearance.Separator.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.Separator.Options.UseFont = True
        Me.TreeListPermissions.Appearance.TopNewRow.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.TopNewRow.Options.UseFont = True
        Me.TreeListPermissions.Appearance.TreeLine.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.TreeLine.Options.UseFont = True
        Me.TreeListPermissions.Appearance.VertLine.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeListPermissions.Appearance.VertLine.Options.UseFont = True
        Me.TreeListPermissions.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.colPermissionAllowed, Me.colPermissionCaption, Me.colPermissionType, Me.colPermissionFieldName})
        Me.TreeListPermissions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeListPermissions.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.TreeListPermissions.Location = New System.Drawing.Point(0, 0)
        Me.TreeListPermissions.Name = "TreeListPermissions"
        Me.TreeListPermissions.OptionsBehavior.EditorShowMode = DevExpress.XtraTreeList.TreeListEditorShowMode.MouseDown
        Me.TreeListPermissions.OptionsFind.AlwaysVisible = True
        Me.TreeListPermissions.OptionsFind.FindNullPrompt = "ابحث باسم الصلاحية أو الصفحة أو المجموعة..."
        Me.TreeListPermissions.OptionsFind.ShowFindButton = False
        Me.TreeListPermissions.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.TreeListPermissions.OptionsView.FocusRectStyle = DevExpress.XtraTreeList.DrawFocusRectStyle.RowFocus
        Me.TreeListPermissions.OptionsView.ShowIndicator = False
        Me.TreeListPermissions.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryPermissionCheck})
        Me.TreeListPermissions.RowHeight = 32
        Me.TreeListPermissions.Size = New System.Drawing.Size(932, 453)
        Me.TreeListPermissions.TabIndex = 0
        '
        'colPermissionAllowed
        '
        Me.colPermissionAllowed.AppearanceCell.Options.UseTextOptions = True
        Me.colPermissionAllowed.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colPermissionAllowed.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colPermissionAllowed.AppearanceHeader.Options.UseTextOptions = True
        Me.colPermissionAllowed.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colPermissionAllowed.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colPermissionAllowed.Caption = "مفعل"
        Me.colPermissionAllowed.ColumnEdit = Me.RepositoryPermissionCheck
        Me.colPermissionAllowed.FieldName = "Allowed"
        Me.colPermissionAllowed.Name = "colPermissionAllowed"
        Me.colPermissionAllowed.Visible = True
        Me.colPermissionAllowed.VisibleIndex = 0
        Me.colPermissionAllowed.Width = 70
        '
        'RepositoryPermissionCheck
        '
        Me.RepositoryPermissionCheck.AutoHeight = False
        Me.RepositoryPermissionCheck.Name = "RepositoryPermissionCheck"
        '
        'colPermissionCaption
        '
        Me.colPermissionCaption.AppearanceCell.Options.UseTextOptions = True
        Me.colPermissionCaption.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colPermissionCaption.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colPermissionCaption.AppearanceHeader.Options.UseTextOptions = True
        Me.colPermissionCaption.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colPermissionCaption.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colPermissionCaption.Caption = "الصلاحية"
        Me.colPermissionCaption.FieldName = "Caption"
        Me.colPermissionCaption.Name = "colPermissionCaption"
        Me.colPermissionCaption.OptionsColumn.AllowEdit = False
        Me.colPermissionCaption.Visible = True
        Me.colPermissionCaption.VisibleIndex = 1
        Me.colPermissionCaption.Width = 420
        '
        'colPermissionType
        '
        Me.colPermissionType.AppearanceCell.Options.UseTextOptions = True
        Me.colPermissionType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colPermissionType.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colPermissionType.AppearanceHeader.Options.UseTextOptions = True
        Me.colPermissionType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colPermissionType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colPermissionType.Caption = "النوع"
        Me.colPermissionType.FieldName = "PermissionType"
        Me.colPermissionType.Name = "colPermissionType"
        Me.colPermissionType.OptionsColumn.AllowEdit = False
        Me.colPermissionType.Visible = True
        Me.colPermissionType.VisibleIndex = 2
        Me.colPermissionType.Width = 120
        '
        'colPermissionFieldName
        '
        Me.colPermissionFieldName.AppearanceCell.Options.UseTextOptions = True
        Me.colPermissionFieldName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colPermissionFieldName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colPermissionFieldName.AppearanceHeader.Options.UseTextOptions = True
        Me.colPermissionFieldName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colPermissionFieldName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colPermissionFieldName.Caption = "FieldName"
        Me.colPermissionFieldName.FieldName = "FieldName"
        Me.colPermissionFieldName.Name = "colPermissionFieldName"
        Me.colPermissionFieldName.OptionsColumn.AllowEdit = False
        '
        'XtraTabPageSheet
        '
        Me.ConfigurePage(Me.XtraTabPageSheet, "XtraTabPageSheet", "الدفـاتـر", "TabBooksSvg", resources)
        Me.XtraTabPageSheet.Controls.Add(Me.BtnRemoveSheet)
        Me.XtraTabPageSheet.Controls.Add(Me.BtnAddSheet)
        Me.XtraTabPageSheet.Controls.Add(Me.GroupControl1)
        Me.XtraTabPageSheet.PageVisible = False
        '
        'BtnRemoveSheet
        '
        Me.BtnRemoveSheet.Name = "BtnRemoveSheet"
        Me.BtnRemoveSheet.TabIndex = 31
        Me.BtnRemoveSheet.TabStop = False
        '
        'BtnAddSheet
        '
        Me.BtnAddSheet.Name = "BtnAddSheet"
        Me.BtnAddSheet.TabIndex = 30
        Me.BtnAddSheet.TabStop = False
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.GridControl1)
        Me.GroupControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupControl1.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(796, 453)
        Me.GroupControl1.TabIndex = 1
        Me.GroupControl1.Text = "الدفـاتـر"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(2, 22)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(792, 429)
        Me.GridControl1.TabIndex = 2
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colSheetID, Me.colSheetName, Me.colDocumentTypeName})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(67, 239, 264, 334)
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsPrint.PrintDetails = True
        Me.GridView1.OptionsPrint.PrintFilterInfo = True
        Me.GridView1.OptionsPrint.PrintPreview = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        '
        'colSheetID
        '
        Me.colSheetID.AppearanceCell.Options.UseTextOptions = True
        Me.colSheetID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSheetID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSheetID.AppearanceHeader.Options.UseTextOptions = True
        Me.colSheetID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSheetID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSheetID.Caption = "رقم الدفتر"
        Me.colSheetID.FieldName = "SheetID"
        Me.colSheetID.Name = "colSheetID"
        Me.colSheetID.OptionsColumn.AllowFocus = False
        Me.colSheetID.Width = 150
        '
        'colSheetName
        '
        Me.colSheetName.AppearanceCell.Options.UseTextOptions = True
        Me.colSheetName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSheetName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSheetName.AppearanceHeader.Options.UseTextOptions = True
        Me.colSheetName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSheetName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSheetName.Caption = "اسم الدفتر"
        Me.colSheetName.FieldName = "SheetName"
        Me.colSheetName.Name = "colSheetName"
        Me.colSheetName.OptionsColumn.AllowFocus = False
        Me.colSheetName.OptionsColumn.ReadOnly = True
        Me.colSheetName.Visible = True
        Me.colSheetName.VisibleIndex = 1
        Me.colSheetName.Width = 438
        '
        'colDocumentTypeName
        '
        Me.colDocumentTypeName.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentTypeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentTypeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentTypeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentTypeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentTypeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentTypeName.Caption = "نوع الدفتر"
        Me.colDocumentTypeName.FieldName = "DocumentTypeName"
        Me.colDocumentTypeName.Name = "colDocumentTypeName"
        Me.colDocumentTypeName.OptionsColumn.AllowFocus = False
        Me.colDocumentTypeName.OptionsColumn.ReadOnly = True
        Me.colDocumentTypeName.Visible = True
        Me.colDocumentTypeName.VisibleIndex = 0
        Me.colDocumentTypeName.Width = 211
        '
        'XtraTabPageMain
        '
        Me.ConfigurePage(Me.XtraTabPageMain, "XtraTabPageMain", "سياسات الدور", "TabPoliciesSvg", resources)
        Me.XtraTabPageMain.Controls.Add(Me.GroupHomeSections)
        Me.XtraTabPageMain.Controls.Add(Me.GroupControl2)
        '
        'GroupControl2
        '
        Me.ConfigureGroup(Me.GroupControl2, "GroupControl2", "سياسات وقيم الدور")
        Me.GroupControl2.Controls.Add(Me.PolicyEditors)
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl2.Height = Me.GroupHeight(68)
        Me.GroupControl2.TabIndex = 155
        '
        'PolicyEditors
        '
        Me.PolicyEditors.Name = "PolicyEditors"
        Me.PolicyEditors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PolicyEditors.Padding = New System.Windows.Forms.Padding(8, 2, 8, 2)
        Me.PolicyEditors.ColumnCount = 4
        Me.PolicyEditors.RowCount = 3
        Me.PolicyEditors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.PolicyEditors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.PolicyEditors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.PolicyEditors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.PolicyEditors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.PolicyEditors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.PolicyEditors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'LabelControl2
        '
        Me.ConfigureCaption(Me.LabelControl2, "LabelControl2", "نوع الإدخـال :")
        '
        'UserSarType
        '
        Me.ConfigureEditor(Me.UserSarType, "UserSarType")
        Me.UserSarType.EditValue = "الـكـل"
        Me.UserSarType.Properties.Appearance.Options.UseTextOptions = True
        Me.UserSarType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.UserSarType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.UserSarType.Properties.AutoHeight = False
        Me.UserSarType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.UserSarType.Properties.Items.AddRange(New Object() {"الـكـل", "السعر الأول", "السعر الثاني", "السعر الثالث", "سعر التكلفة", "أخر سعر بيع"})
        Me.UserSarType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.UserSarType.TabIndex = 176
        Me.UserSarType.TabStop = False
        Me.UserSarType.Tag = "index"
        '
        'LabelControl1
        '
        Me.ConfigureCaption(Me.LabelControl1, "LabelControl1", "نسبـة الخـصـم المسموحة :")
        '
        'TempAlkhasmNisba
        '
        Me.ConfigureEditor(Me.TempAlkhasmNisba, "TempAlkhasmNisba")
        Me.TempAlkhasmNisba.EnterMoveNextControl = True
        Me.TempAlkhasmNisba.Properties.Appearance.Options.UseTextOptions = True
        Me.TempAlkhasmNisba.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TempAlkhasmNisba.Properties.AutoHeight = False
        Me.TempAlkhasmNisba.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TempAlkhasmNisba.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TempAlkhasmNisba.Properties.MaxLength = 50
        Me.TempAlkhasmNisba.TabIndex = 164
        '
        'LabelHospitalKhasmType
        '
        Me.ConfigureCaption(Me.LabelHospitalKhasmType, "LabelHospitalKhasmType", "نوع خصم المستشفى :")
        '
        'AlkhasmType
        '
        Me.ConfigureEditor(Me.AlkhasmType, "AlkhasmType")
        Me.AlkhasmType.EnterMoveNextControl = True
        Me.AlkhasmType.Properties.Appearance.Options.UseTextOptions = True
        Me.AlkhasmType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AlkhasmType.Properties.AutoHeight = False
        Me.AlkhasmType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.AlkhasmType.Properties.Items.AddRange(New Object() {"خصم على الكل", "خصم نسبة القسم", "خصم نسبة الطبيب"})
        Me.AlkhasmType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.AlkhasmType.TabIndex = 187
        Me.AlkhasmType.Tag = "index"
        '
        'LabelHospitalKhasmNisba
        '
        Me.ConfigureCaption(Me.LabelHospitalKhasmNisba, "LabelHospitalKhasmNisba", "نسبة خصم المستشفى :")
        '
        'AlkhasmNisba
        '
        Me.ConfigureEditor(Me.AlkhasmNisba, "AlkhasmNisba")
        Me.AlkhasmNisba.EditValue = "0 %"
        Me.AlkhasmNisba.EnterMoveNextControl = True
        Me.AlkhasmNisba.Properties.Appearance.Options.UseTextOptions = True
        Me.AlkhasmNisba.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AlkhasmNisba.Properties.AutoHeight = False
        Me.AlkhasmNisba.Properties.MaxLength = 10
        Me.AlkhasmNisba.TabIndex = 188
        '
        'PolicyEditors placement
        '
        Me.PolicyEditors.Controls.Add(Me.LabelControl2, 0, 0)
        Me.PolicyEditors.Controls.Add(Me.UserSarType, 1, 0)
        Me.PolicyEditors.Controls.Add(Me.LabelControl1, 2, 0)
        Me.PolicyEditors.Controls.Add(Me.TempAlkhasmNisba, 3, 0)
        Me.PolicyEditors.Controls.Add(Me.LabelHospitalKhasmType, 0, 1)
        Me.PolicyEditors.Controls.Add(Me.AlkhasmType, 1, 1)
        Me.PolicyEditors.Controls.Add(Me.LabelHospitalKhasmNisba, 2, 1)
        Me.PolicyEditors.Controls.Add(Me.AlkhasmNisba, 3, 1)
        '
        'GroupHomeSections
        '
        Me.ConfigureGroup(Me.GroupHomeSections, "GroupHomeSections", "أقسام الشاشة الرئيسية للمجموعة")
        Me.GroupHomeSections.Controls.Add(Me.HomeEditors)
        Me.GroupHomeSections.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupHomeSections.Height = Me.GroupHeight(60)
        Me.GroupHomeSections.TabIndex = 191
        '
        'HomeEditors
        '
        Me.HomeEditors.Name = "HomeEditors"
        Me.HomeEditors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HomeEditors.Padding = New System.Windows.Forms.Padding(8, 2, 8, 2)
        Me.HomeEditors.ColumnCount = 4
        Me.HomeEditors.RowCount = 3
        Me.HomeEditors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.HomeEditors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.HomeEditors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.HomeEditors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.HomeEditors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.HomeEditors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.HomeEditors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'LabelHomeSections
        '
        Me.LabelHomeSections.Name = "LabelHomeSections"
        Me.LabelHomeSections.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelHomeSections.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelHomeSections.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelHomeSections.Appearance.Options.UseTextOptions = True
        Me.LabelHomeSections.TabIndex = 0
        Me.LabelHomeSections.Text = "الأقسام المحددة تظهر مطوية لأعضاء المجموعة عند الدخول، ويفتحها أي عضو بنقرة على " &
    "عنوانها."
        '
        'ChHomeCollapsedApps
        '
        Me.ConfigureCheck(Me.ChHomeCollapsedApps, "ChHomeCollapsedApps", "تطبيقات العمل", 1)
        '
        'ChHomeCollapsedGroupShortcuts
        '
        Me.ConfigureCheck(Me.ChHomeCollapsedGroupShortcuts, "ChHomeCollapsedGroupShortcuts", "اختصارات المجموعة", 2)
        '
        'ChHomeCollapsedShortcuts
        '
        Me.ConfigureCheck(Me.ChHomeCollapsedShortcuts, "ChHomeCollapsedShortcuts", "اختصاراتي", 3)
        '
        'ChHomeCollapsedQuick
        '
        Me.ConfigureCheck(Me.ChHomeCollapsedQuick, "ChHomeCollapsedQuick", "أوامر سريعة", 4)
        '
        'HomeEditors placement
        '
        Me.HomeEditors.Controls.Add(Me.LabelHomeSections, 0, 0)
        Me.HomeEditors.SetColumnSpan(Me.LabelHomeSections, 4)
        Me.HomeEditors.Controls.Add(Me.ChHomeCollapsedApps, 0, 1)
        Me.HomeEditors.Controls.Add(Me.ChHomeCollapsedGroupShortcuts, 1, 1)
        Me.HomeEditors.Controls.Add(Me.ChHomeCollapsedShortcuts, 2, 1)
        Me.HomeEditors.Controls.Add(Me.ChHomeCollapsedQuick, 3, 1)
        '
        'GroupControl3
        '
        Me.GroupControl3.Name = "GroupControl3"
        Me.GroupControl3.ShowCaption = False
        Me.GroupControl3.Text = "GroupControl3"
        Me.GroupControl3.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl3.Height = 46
        Me.GroupControl3.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupControl3.Controls.Add(Me.HeaderEditors)
        Me.GroupControl3.Controls.Add(Me.HiddenFields)
        Me.GroupControl3.TabIndex = 140
        '
        'HeaderEditors
        '
        Me.HeaderEditors.Name = "HeaderEditors"
        Me.HeaderEditors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HeaderEditors.Padding = New System.Windows.Forms.Padding(8, 3, 8, 3)
        Me.HeaderEditors.ColumnCount = 5
        Me.HeaderEditors.RowCount = 2
        Me.HeaderEditors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.HeaderEditors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.HeaderEditors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.HeaderEditors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.HeaderEditors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.HeaderEditors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.HeaderEditors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'LabelControl3
        '
        Me.ConfigureCaption(Me.LabelControl3, "LabelControl3", "الـمـجـمـوعـة :")
        '
        'GroupName
        '
        Me.ConfigureEditor(Me.GroupName, "GroupName")
        Me.GroupName.Properties.Appearance.Options.UseTextOptions = True
        Me.GroupName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GroupName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GroupName.Properties.AutoComplete = False
        Me.GroupName.Properties.AutoHeight = False
        Me.GroupName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.GroupName.TabIndex = 151
        Me.GroupName.TabStop = False
        Me.GroupName.Tag = "SKIP"
        '
        'LabelPermissionTemplate
        '
        Me.ConfigureCaption(Me.LabelPermissionTemplate, "LabelPermissionTemplate", "اقتراح جاهز :")
        '
        'PermissionTemplateCombo
        '
        Me.ConfigureEditor(Me.PermissionTemplateCombo, "PermissionTemplateCombo")
        Me.PermissionTemplateCombo.Properties.Appearance.Options.UseTextOptions = True
        Me.PermissionTemplateCombo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PermissionTemplateCombo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PermissionTemplateCombo.Properties.AutoHeight = False
        Me.PermissionTemplateCombo.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PermissionTemplateCombo.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PermissionTemplateCombo.TabIndex = 154
        Me.PermissionTemplateCombo.TabStop = False
        Me.PermissionTemplateCombo.Tag = "SKIP"
        '
        'ChALLPermation
        '
        Me.ChALLPermation.Name = "ChALLPermation"
        Me.ChALLPermation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChALLPermation.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ChALLPermation.Properties.Caption = "كـل الصلاحيات"
        Me.ChALLPermation.TabIndex = 139
        Me.ChALLPermation.Tag = "CLEAR"
        '
        'HeaderEditors placement
        '
        Me.HeaderEditors.Controls.Add(Me.LabelControl3, 0, 0)
        Me.HeaderEditors.Controls.Add(Me.GroupName, 1, 0)
        Me.HeaderEditors.Controls.Add(Me.LabelPermissionTemplate, 2, 0)
        Me.HeaderEditors.Controls.Add(Me.PermissionTemplateCombo, 3, 0)
        Me.HeaderEditors.Controls.Add(Me.ChALLPermation, 4, 0)
        '
        'HiddenFields
        '
        Me.HiddenFields.Name = "HiddenFields"
        Me.HiddenFields.ShowCaption = False
        Me.HiddenFields.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.HiddenFields.Height = 0
        Me.HiddenFields.Visible = False
        Me.HiddenFields.Controls.Add(Me.GroupNo)
        Me.HiddenFields.Controls.Add(Me.CurrAlkhasmNisba)
        '
        'GroupNo
        '
        Me.GroupNo.Name = "GroupNo"
        Me.GroupNo.Properties.Appearance.Options.UseTextOptions = True
        Me.GroupNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GroupNo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GroupNo.TabIndex = 152
        Me.GroupNo.TabStop = False
        Me.GroupNo.Visible = False
        '
        'CurrAlkhasmNisba
        '
        Me.CurrAlkhasmNisba.Name = "CurrAlkhasmNisba"
        Me.CurrAlkhasmNisba.TabIndex = 165
        Me.CurrAlkhasmNisba.Text = "CurrAlkhasmNisba"
        Me.CurrAlkhasmNisba.Visible = False
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.TabIndex = 5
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
        Me.Commands.TabIndex = 158
        '
        'BtnSave
        '
        Me.ConfigureCommand(Me.BtnSave, "BtnSave", "تخزين", "تخزين المجموعة بصلاحياتها وسياساتها ودفاترها (F10)", "SaveSvg", resources, CommandWidth)
        '
        'BtnDelete
        '
        Me.ConfigureCommand(Me.BtnDelete, "BtnDelete", "حذف", "حذف المجموعة المختارة (F12)", "DeleteSvg", resources, CommandWidth)
        '
        'BtnNew
        '
        Me.ConfigureCommand(Me.BtnNew, "BtnNew", "جديد", "مجموعة جديدة فارغة (F1)", "NewSvg", resources, CommandWidth)
        '
        'btn_add_user
        '
        Me.ConfigureCommand(Me.btn_add_user, "btn_add_user", "المستخدمون", "بطاقة المستخدم: إنشاء مستخدم في المجموعة المختارة أو تعديل مستخدم (F2)", "UsersSvg", resources, CommandWidth)
        '
        'BtnShowUser
        '
        Me.ConfigureCommand(Me.BtnShowUser, "BtnShowUser", "الأعضاء", "عرض المستخدمين في المجموعة", "MembersSvg", resources, CommandWidth)
        '
        'BtnPermissionExplorer
        '
        Me.ConfigureCommand(Me.BtnPermissionExplorer, "BtnPermissionExplorer", "المستكشف", "مستكشف الصلاحيات: لماذا تظهر الصلاحية أو تختفي لمستخدم معيّن (F3)", "ExplorerSvg", resources, CommandWidth)
        '
        'BtnCopyGroup
        '
        Me.ConfigureCommand(Me.BtnCopyGroup, "BtnCopyGroup", "نسخ المجموعة", "نسخ هذه المجموعة: الصلاحيات والسياسات والدفاتر، للصقها في مجموعة أخرى", "GroupCopySvg", resources, CommandWidth)
        '
        'BtnPasteGroup
        '
        Me.ConfigureCommand(Me.BtnPasteGroup, "BtnPasteGroup", "لصق هنا", "لصق في هذه المجموعة: تختار الصلاحيات أو السياسات أو الدفاتر من المجموعة المنسوخة (" &
    "لا يُحفظ شيء قبل «تخزين»)", "GroupPasteSvg", resources, CommandWidth)
        '
        'Commands
        '
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnSave, Me.BtnDelete, Me.BtnNew, Me.btn_add_user, Me.BtnShowUser, Me.BtnPermissionExplorer, Me.BtnCopyGroup, Me.BtnPasteGroup})
        '
        'FrmSecurity
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1180, 680)
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.IsSettings = True
        Me.SaveStatus.RecordIdControlName = "GroupNo"
        Me.SaveStatus.RecordTitleControlName = "GroupName"
        Me.SaveStatus.TrackedInputControlNames = "GroupName;GridControl1"
        Me.Controls.Add(Me.XtraTabControl1)
        Me.Controls.Add(Me.GroupControl3)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MaximizeBox = True
        Me.MinimizeBox = True
        Me.MinimumSize = New System.Drawing.Size(1068, 600)
        Me.Name = "FrmSecurity"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "الصلاحيات | صلاحيات المستخدمين"
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.XtraTabPageRibbonPermissions.ResumeLayout(False)
        CType(Me.TreeListPermissions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryPermissionCheck, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabPageSheet.ResumeLayout(False)
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabPageMain.ResumeLayout(False)
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.PolicyEditors.ResumeLayout(False)
        CType(Me.UserSarType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TempAlkhasmNisba.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AlkhasmType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AlkhasmNisba.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupHomeSections, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupHomeSections.ResumeLayout(False)
        Me.HomeEditors.ResumeLayout(False)
        CType(Me.ChHomeCollapsedApps.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChHomeCollapsedGroupShortcuts.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChHomeCollapsedShortcuts.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChHomeCollapsedQuick.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl3.ResumeLayout(False)
        Me.HeaderEditors.ResumeLayout(False)
        CType(Me.GroupName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PermissionTemplateCombo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChALLPermation.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HiddenFields, System.ComponentModel.ISupportInitialize).EndInit()
        Me.HiddenFields.ResumeLayout(False)
        CType(Me.GroupNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Commands.ResumeLayout(False)
        Me.InitializePermissionWorkbench()
        Me.ResumeLayout(False)

    End Sub

End Class
