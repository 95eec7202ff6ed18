<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmPermissionExplorer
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPermissionExplorer))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.FilterGroup = New DevExpress.XtraEditors.GroupControl()
        Me.FilterEditors = New System.Windows.Forms.TableLayoutPanel()
        Me.LblUser = New DevExpress.XtraEditors.LabelControl()
        Me.UserLookup = New DevExpress.XtraEditors.LookUpEdit()
        Me.LblSearch = New DevExpress.XtraEditors.LabelControl()
        Me.SearchBox = New DevExpress.XtraEditors.TextEdit()
        Me.DeniedOnly = New DevExpress.XtraEditors.CheckEdit()
        Me.XtraTabControlExplorer = New DevExpress.XtraTab.XtraTabControl()
        Me.TabPageUser = New DevExpress.XtraTab.XtraTabPage()
        Me.GridControlExplain = New DevExpress.XtraGrid.GridControl()
        Me.GridViewExplain = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColApp = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColCaption = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColReason = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColFields = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColKey = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.TabPageEquivalence = New DevExpress.XtraTab.XtraTabPage()
        Me.GridControlEquivalence = New DevExpress.XtraGrid.GridControl()
        Me.GridViewEquivalence = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColDiffType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColDiffName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColDiffCaption = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColDiffDescription = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColDiffFields = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColDiffKey = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.LblEquivalenceSummary = New DevExpress.XtraEditors.LabelControl()
        Me.LblSummary = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCopyReport = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCheckEquivalence = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnReconcile = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnEnableV2 = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnShadowMode = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.FilterGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FilterGroup.SuspendLayout()
        Me.FilterEditors.SuspendLayout()
        CType(Me.UserLookup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SearchBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DeniedOnly.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XtraTabControlExplorer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControlExplorer.SuspendLayout()
        Me.TabPageUser.SuspendLayout()
        CType(Me.GridControlExplain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewExplain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageEquivalence.SuspendLayout()
        CType(Me.GridControlEquivalence, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewEquivalence, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "مستكشف الصلاحيات"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "اختر مستخدمًا لتعرف لماذا تظهر له كل صلاحية أو تُخفى عنه، وافحص تطابق نظام الصلاح" &
    "يات الجديد مع الحالي قبل تفعيله."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'FilterGroup
        '
        ConfigureGroup(Me.FilterGroup, "FilterGroup", "المستخدم والبحث")
        Me.FilterGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.FilterGroup.Height = GroupHeight(1)
        '
        'FilterEditors
        '
        Me.FilterEditors.Name = "FilterEditors"
        Me.FilterEditors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FilterEditors.Padding = New System.Windows.Forms.Padding(8, 2, 8, 2)
        Me.FilterEditors.ColumnCount = 5
        Me.FilterEditors.RowCount = 2
        Me.FilterEditors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.FilterEditors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.FilterEditors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.FilterEditors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.FilterEditors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.FilterEditors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.FilterEditors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'LblUser
        '
        ConfigureCaption(Me.LblUser, "LblUser", "المستخدم :")
        '
        'UserLookup
        '
        Me.UserLookup.Name = "UserLookup"
        Me.UserLookup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UserLookup.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.UserLookup.Properties.AutoHeight = False
        Me.UserLookup.Properties.Buttons.Clear()
        Me.UserLookup.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.UserLookup.Properties.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("UserName", "المستخدم")})
        Me.UserLookup.Properties.DisplayMember = "UserName"
        Me.UserLookup.Properties.NullText = ""
        Me.UserLookup.Properties.ShowFooter = False
        Me.UserLookup.Properties.ShowHeader = False
        Me.UserLookup.Properties.ValueMember = "UserNo"
        Me.UserLookup.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.UserLookup.Properties.Appearance.Options.UseTextOptions = True
        Me.UserLookup.TabIndex = 0
        Me.UserLookup.ToolTip = "المستخدم الذي تُشرح صلاحياته"
        '
        'LblSearch
        '
        ConfigureCaption(Me.LblSearch, "LblSearch", "بحث :")
        '
        'SearchBox
        '
        Me.SearchBox.Name = "SearchBox"
        Me.SearchBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SearchBox.Properties.AutoHeight = False
        Me.SearchBox.Properties.NullValuePrompt = "اسم الصلاحية أو التطبيق أو العمود القديم"
        Me.SearchBox.TabIndex = 1
        '
        'DeniedOnly
        '
        Me.DeniedOnly.Name = "DeniedOnly"
        Me.DeniedOnly.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DeniedOnly.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.DeniedOnly.Properties.Caption = "غير المسموح فقط"
        Me.DeniedOnly.TabIndex = 2
        '
        'FilterEditors row placement
        '
        Me.FilterEditors.Controls.Add(Me.LblUser, 0, 0)
        Me.FilterEditors.Controls.Add(Me.UserLookup, 1, 0)
        Me.FilterEditors.Controls.Add(Me.LblSearch, 2, 0)
        Me.FilterEditors.Controls.Add(Me.SearchBox, 3, 0)
        Me.FilterEditors.Controls.Add(Me.DeniedOnly, 4, 0)
        Me.FilterGroup.Controls.Add(Me.FilterEditors)
        '
        'XtraTabControlExplorer
        '
        Me.XtraTabControlExplorer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabControlExplorer.Name = "XtraTabControlExplorer"
        Me.XtraTabControlExplorer.TabIndex = 1
        Me.XtraTabControlExplorer.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.TabPageUser, Me.TabPageEquivalence})
        Me.XtraTabControlExplorer.SelectedTabPage = Me.TabPageUser
        '
        'TabPageUser
        '
        ConfigurePage(Me.TabPageUser, "TabPageUser", "صلاحيات المستخدم", "TabUserPermissionsSvg", resources)
        Me.TabPageUser.Controls.Add(Me.GridControlExplain)
        '
        'GridControlExplain
        '
        Me.GridControlExplain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControlExplain.MainView = Me.GridViewExplain
        Me.GridControlExplain.Name = "GridControlExplain"
        Me.GridControlExplain.TabIndex = 0
        Me.GridControlExplain.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewExplain})
        '
        'GridViewExplain
        '
        Me.GridViewExplain.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColApp, Me.ColCaption, Me.ColStatus, Me.ColReason, Me.ColFields, Me.ColKey})
        Me.GridViewExplain.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridViewExplain.GridControl = Me.GridControlExplain
        Me.GridViewExplain.Name = "GridViewExplain"
        Me.GridViewExplain.OptionsBehavior.Editable = False
        Me.GridViewExplain.OptionsCustomization.AllowGroup = False
        Me.GridViewExplain.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewExplain.OptionsView.ShowGroupPanel = False
        Me.GridViewExplain.OptionsView.ShowIndicator = False
        Me.GridViewExplain.RowHeight = 28
        '
        'ColApp
        '
        Me.ColApp.Caption = "التطبيق"
        Me.ColApp.AppearanceCell.Options.UseTextOptions = True
        Me.ColApp.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColApp.AppearanceHeader.Options.UseTextOptions = True
        Me.ColApp.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColApp.FieldName = "AppCaption"
        Me.ColApp.Name = "ColApp"
        Me.ColApp.Visible = True
        Me.ColApp.VisibleIndex = 0
        Me.ColApp.Width = 130
        Me.ColApp.MinWidth = 90
        '
        'ColCaption
        '
        Me.ColCaption.Caption = "الصلاحية"
        Me.ColCaption.AppearanceCell.Options.UseTextOptions = True
        Me.ColCaption.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCaption.AppearanceHeader.Options.UseTextOptions = True
        Me.ColCaption.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCaption.FieldName = "FullCaption"
        Me.ColCaption.Name = "ColCaption"
        Me.ColCaption.Visible = True
        Me.ColCaption.VisibleIndex = 1
        Me.ColCaption.Width = 320
        Me.ColCaption.MinWidth = 180
        '
        'ColStatus
        '
        Me.ColStatus.Caption = "الحالة"
        Me.ColStatus.AppearanceCell.Options.UseTextOptions = True
        Me.ColStatus.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColStatus.AppearanceHeader.Options.UseTextOptions = True
        Me.ColStatus.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColStatus.FieldName = "Status"
        Me.ColStatus.Name = "ColStatus"
        Me.ColStatus.Visible = True
        Me.ColStatus.VisibleIndex = 2
        Me.ColStatus.Width = 85
        Me.ColStatus.MinWidth = 70
        '
        'ColReason
        '
        Me.ColReason.Caption = "السبب"
        Me.ColReason.AppearanceCell.Options.UseTextOptions = True
        Me.ColReason.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColReason.AppearanceHeader.Options.UseTextOptions = True
        Me.ColReason.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColReason.FieldName = "ReasonText"
        Me.ColReason.Name = "ColReason"
        Me.ColReason.Visible = True
        Me.ColReason.VisibleIndex = 3
        Me.ColReason.Width = 320
        Me.ColReason.MinWidth = 180
        '
        'ColFields
        '
        Me.ColFields.Caption = "العمود القديم"
        Me.ColFields.AppearanceCell.Options.UseTextOptions = True
        Me.ColFields.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColFields.AppearanceHeader.Options.UseTextOptions = True
        Me.ColFields.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColFields.FieldName = "LegacyFields"
        Me.ColFields.Name = "ColFields"
        Me.ColFields.Visible = True
        Me.ColFields.VisibleIndex = 4
        Me.ColFields.Width = 150
        Me.ColFields.MinWidth = 100
        '
        'ColKey
        '
        Me.ColKey.Caption = "المفتاح"
        Me.ColKey.AppearanceCell.Options.UseTextOptions = True
        Me.ColKey.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColKey.AppearanceHeader.Options.UseTextOptions = True
        Me.ColKey.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColKey.FieldName = "PermissionKey"
        Me.ColKey.Name = "ColKey"
        Me.ColKey.Visible = True
        Me.ColKey.VisibleIndex = 5
        Me.ColKey.Width = 190
        Me.ColKey.MinWidth = 120
        '
        'TabPageEquivalence
        '
        ConfigurePage(Me.TabPageEquivalence, "TabPageEquivalence", "التطابق قبل تفعيل النظام الجديد", "TabEquivalenceSvg", resources)
        Me.TabPageEquivalence.Controls.Add(Me.GridControlEquivalence)
        Me.TabPageEquivalence.Controls.Add(Me.LblEquivalenceSummary)
        '
        'GridControlEquivalence
        '
        Me.GridControlEquivalence.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControlEquivalence.MainView = Me.GridViewEquivalence
        Me.GridControlEquivalence.Name = "GridControlEquivalence"
        Me.GridControlEquivalence.TabIndex = 1
        Me.GridControlEquivalence.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewEquivalence})
        '
        'GridViewEquivalence
        '
        Me.GridViewEquivalence.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColDiffType, Me.ColDiffName, Me.ColDiffCaption, Me.ColDiffDescription, Me.ColDiffFields, Me.ColDiffKey})
        Me.GridViewEquivalence.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridViewEquivalence.GridControl = Me.GridControlEquivalence
        Me.GridViewEquivalence.Name = "GridViewEquivalence"
        Me.GridViewEquivalence.OptionsBehavior.Editable = False
        Me.GridViewEquivalence.OptionsCustomization.AllowGroup = False
        Me.GridViewEquivalence.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewEquivalence.OptionsSelection.MultiSelect = True
        Me.GridViewEquivalence.OptionsView.ShowGroupPanel = False
        Me.GridViewEquivalence.OptionsView.ShowIndicator = False
        Me.GridViewEquivalence.RowHeight = 28
        '
        'ColDiffType
        '
        Me.ColDiffType.Caption = "النوع"
        Me.ColDiffType.AppearanceCell.Options.UseTextOptions = True
        Me.ColDiffType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDiffType.AppearanceHeader.Options.UseTextOptions = True
        Me.ColDiffType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDiffType.FieldName = "TargetType"
        Me.ColDiffType.Name = "ColDiffType"
        Me.ColDiffType.Visible = True
        Me.ColDiffType.VisibleIndex = 0
        Me.ColDiffType.Width = 70
        Me.ColDiffType.MinWidth = 60
        '
        'ColDiffName
        '
        Me.ColDiffName.Caption = "المجموعة أو المستخدم"
        Me.ColDiffName.AppearanceCell.Options.UseTextOptions = True
        Me.ColDiffName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDiffName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColDiffName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDiffName.FieldName = "TargetName"
        Me.ColDiffName.Name = "ColDiffName"
        Me.ColDiffName.Visible = True
        Me.ColDiffName.VisibleIndex = 1
        Me.ColDiffName.Width = 150
        Me.ColDiffName.MinWidth = 120
        '
        'ColDiffCaption
        '
        Me.ColDiffCaption.Caption = "الصلاحية"
        Me.ColDiffCaption.AppearanceCell.Options.UseTextOptions = True
        Me.ColDiffCaption.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDiffCaption.AppearanceHeader.Options.UseTextOptions = True
        Me.ColDiffCaption.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDiffCaption.FieldName = "FullCaption"
        Me.ColDiffCaption.Name = "ColDiffCaption"
        Me.ColDiffCaption.Visible = True
        Me.ColDiffCaption.VisibleIndex = 2
        Me.ColDiffCaption.Width = 270
        Me.ColDiffCaption.MinWidth = 160
        '
        'ColDiffDescription
        '
        Me.ColDiffDescription.Caption = "ما سيتغير"
        Me.ColDiffDescription.AppearanceCell.Options.UseTextOptions = True
        Me.ColDiffDescription.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDiffDescription.AppearanceHeader.Options.UseTextOptions = True
        Me.ColDiffDescription.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDiffDescription.FieldName = "Description"
        Me.ColDiffDescription.Name = "ColDiffDescription"
        Me.ColDiffDescription.Visible = True
        Me.ColDiffDescription.VisibleIndex = 3
        Me.ColDiffDescription.Width = 290
        Me.ColDiffDescription.MinWidth = 160
        '
        'ColDiffFields
        '
        Me.ColDiffFields.Caption = "العمود القديم"
        Me.ColDiffFields.AppearanceCell.Options.UseTextOptions = True
        Me.ColDiffFields.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDiffFields.AppearanceHeader.Options.UseTextOptions = True
        Me.ColDiffFields.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDiffFields.FieldName = "LegacyFields"
        Me.ColDiffFields.Name = "ColDiffFields"
        Me.ColDiffFields.Visible = True
        Me.ColDiffFields.VisibleIndex = 4
        Me.ColDiffFields.Width = 150
        Me.ColDiffFields.MinWidth = 100
        '
        'ColDiffKey
        '
        Me.ColDiffKey.Caption = "المفتاح"
        Me.ColDiffKey.AppearanceCell.Options.UseTextOptions = True
        Me.ColDiffKey.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDiffKey.AppearanceHeader.Options.UseTextOptions = True
        Me.ColDiffKey.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDiffKey.FieldName = "PermissionKey"
        Me.ColDiffKey.Name = "ColDiffKey"
        Me.ColDiffKey.Visible = True
        Me.ColDiffKey.VisibleIndex = 5
        Me.ColDiffKey.Width = 190
        Me.ColDiffKey.MinWidth = 120
        '
        'LblEquivalenceSummary
        '
        Me.LblEquivalenceSummary.Appearance.Options.UseTextOptions = True
        Me.LblEquivalenceSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblEquivalenceSummary.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LblEquivalenceSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblEquivalenceSummary.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblEquivalenceSummary.Name = "LblEquivalenceSummary"
        Me.LblEquivalenceSummary.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.LblEquivalenceSummary.Height = 44
        Me.LblEquivalenceSummary.TabIndex = 0
        Me.LblEquivalenceSummary.Text = "اضغط «فحص التطابق» لمعرفة ما سيتغير لو فُعّل نظام الصلاحيات الجديد."
        '
        'Center grid column text
        '
        Dim gridViews As DevExpress.XtraGrid.Views.Grid.GridView() = {GridViewExplain, GridViewEquivalence}
        For Each view As DevExpress.XtraGrid.Views.Grid.GridView In gridViews
            CenterGridText(view)
        Next
        '
        'Body panel layout
        '
        Me.Body.Controls.Add(Me.XtraTabControlExplorer)
        Me.Body.Controls.Add(Me.FilterGroup)
        '
        'LblSummary
        '
        Me.LblSummary.Name = "LblSummary"
        Me.LblSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblSummary.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LblSummary.Height = 32
        Me.LblSummary.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.LblSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblSummary.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LblSummary.Appearance.Options.UseTextOptions = True
        Me.LblSummary.TabIndex = 5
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
        'BtnRefresh
        '
        ConfigureCommand(Me.BtnRefresh, "BtnRefresh", "تحديث", "تحديث صلاحيات المستخدم المختار (F5)", "RefreshSvg", resources, 124)
        '
        'BtnCopyReport
        '
        ConfigureCommand(Me.BtnCopyReport, "BtnCopyReport", "نسخ التقرير", "نسخ التقرير الظاهر لإرساله إلى الدعم", "CopyReportSvg", resources, 124)
        '
        'BtnCheckEquivalence
        '
        ConfigureCommand(Me.BtnCheckEquivalence, "BtnCheckEquivalence", "فحص التطابق", "فحص ما سيتغير لو فُعّل نظام الصلاحيات الجديد", "CheckSvg", resources, 124)
        '
        'BtnReconcile
        '
        ConfigureCommand(Me.BtnReconcile, "BtnReconcile", "مطابقة المحدد", "مطابقة الفروق المحددة: تُكتب قيمة النظام الجديد في مجموعة الصلاحيات الحالية", "ReconcileSvg", resources, 124)
        '
        'BtnEnableV2
        '
        ConfigureCommand(Me.BtnEnableV2, "BtnEnableV2", "تفعيل الجديد", "تفعيل نظام الصلاحيات الجديد بعد فحص تطابق نظيف", "EnableSvg", resources, 124)
        '
        'BtnShadowMode
        '
        ConfigureCommand(Me.BtnShadowMode, "BtnShadowMode", "العودة للحالي", "الرجوع إلى نظام الصلاحيات الحالي (وضع الظل)", "ShadowSvg", resources, 124)
        '
        'Commands
        '
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnRefresh, Me.BtnCopyReport, Me.BtnCheckEquivalence, Me.BtnReconcile, Me.BtnEnableV2, Me.BtnShadowMode})
        '
        'FrmPermissionExplorer
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1180, 700)
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.LblSummary)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(980, 600)
        Me.Name = "FrmPermissionExplorer"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "الإعدادات | مستكشف الصلاحيات"
        CType(Me.FilterGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FilterGroup.ResumeLayout(False)
        Me.FilterEditors.ResumeLayout(False)
        CType(Me.UserLookup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SearchBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DeniedOnly.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XtraTabControlExplorer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControlExplorer.ResumeLayout(False)
        Me.TabPageUser.ResumeLayout(False)
        CType(Me.GridControlExplain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewExplain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageEquivalence.ResumeLayout(False)
        CType(Me.GridControlEquivalence, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewEquivalence, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As Panel
    Friend WithEvents FilterGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents FilterEditors As TableLayoutPanel
    Friend WithEvents LblUser As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UserLookup As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LblSearch As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SearchBox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DeniedOnly As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LblSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCopyReport As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCheckEquivalence As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnReconcile As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnEnableV2 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnShadowMode As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents XtraTabControlExplorer As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents TabPageUser As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridControlExplain As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewExplain As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColApp As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCaption As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColReason As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColFields As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColKey As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TabPageEquivalence As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents LblEquivalenceSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GridControlEquivalence As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewEquivalence As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColDiffType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDiffName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDiffCaption As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDiffDescription As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDiffFields As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDiffKey As DevExpress.XtraGrid.Columns.GridColumn
End Class
