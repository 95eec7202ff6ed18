<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmSubLedgerSetup
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSubLedgerSetup))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.SettingsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.UseSubLedgerToggle = New DevExpress.XtraEditors.ToggleSwitch()
        Me.CompanyModeEditor = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ModeHintLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ControlsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ControlsGrid = New DevExpress.XtraGrid.GridControl()
        Me.ControlsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.PartyTypeRepository = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.GroupsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.GroupsGrid = New DevExpress.XtraGrid.GridControl()
        Me.GroupsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GroupModeRepository = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSuggest = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAdd = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNewType = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRemove = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCheck = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SaveStatus = New TelvaBex.SilaSaveStatusBar()
        Dim SettingsTable As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Dim lblCompany As DevExpress.XtraEditors.LabelControl = New DevExpress.XtraEditors.LabelControl()
        Dim lblMode As DevExpress.XtraEditors.LabelControl = New DevExpress.XtraEditors.LabelControl()
        CType(Me.SettingsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SettingsGroup.SuspendLayout()
        CType(Me.UseSubLedgerToggle.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CompanyModeEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ControlsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ControlsGroup.SuspendLayout()
        CType(Me.ControlsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ControlsView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PartyTypeRepository, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupsGroup.SuspendLayout()
        CType(Me.GroupsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupsView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupModeRepository, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "إعداد دفتر الأستاذ المساعد"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "سجّل الحسابات الإجمالية مثل «مدينون النشاط» و«الموردين»؛ حساباتها التحليلية تُدار من شاشة «الحسابات التحليلية» وتُطوى في الدليل والميزان دون أي تغيير في القيود."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'SettingsGroup
        '
        ConfigureGroup(Me.SettingsGroup, "SettingsGroup", "إعداد الشركة")
        Me.SettingsGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.SettingsGroup.Height = 104
        '
        'SettingsTable
        '
        SettingsTable.Name = "SettingsTable"
        SettingsTable.Dock = System.Windows.Forms.DockStyle.Fill
        SettingsTable.Padding = New System.Windows.Forms.Padding(8, 6, 8, 2)
        SettingsTable.ColumnCount = 5
        SettingsTable.RowCount = 2
        SettingsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        SettingsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 190.0!))
        SettingsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 220.0!))
        SettingsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 240.0!))
        SettingsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        SettingsTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        SettingsTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        lblCompany.Text = "الأستاذ المساعد :"
        lblMode.Text = "نمط خانة العميل/المورد :"
        For Each settingsLabel As DevExpress.XtraEditors.LabelControl In New DevExpress.XtraEditors.LabelControl() {lblCompany, lblMode}
            settingsLabel.Anchor = System.Windows.Forms.AnchorStyles.Right
        Next
        '
        'UseSubLedgerToggle
        '
        Me.UseSubLedgerToggle.Name = "UseSubLedgerToggle"
        Me.UseSubLedgerToggle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UseSubLedgerToggle.Properties.OnText = "مفعّل"
        Me.UseSubLedgerToggle.Properties.OffText = "غير مفعّل"
        Me.UseSubLedgerToggle.ToolTip = "عند التفعيل تُخفى الحسابات التحليلية من شاشة الدليل العامة، وتظهر شاشة «الحسابات التحليلية» وطي الميزان، وخانة «الحساب الإجمالي» في منتقي الحساب. الإطفاء يعيد كل شيء كما كان فورًا."
        '
        'CompanyModeEditor
        '
        Me.CompanyModeEditor.Name = "CompanyModeEditor"
        Me.CompanyModeEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CompanyModeEditor.Properties.AutoHeight = False
        Me.CompanyModeEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CompanyModeEditor.Properties.Buttons.Clear()
        Me.CompanyModeEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.CompanyModeEditor.Properties.Items.AddRange(New Object() {"حر", "تحليلي فقط", "الإجمالي أولًا"})
        Me.CompanyModeEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CompanyModeEditor.Properties.Appearance.Options.UseTextOptions = True
        Me.CompanyModeEditor.ToolTip = "يطبق على خانة العميل/المورد في الفواتير والإيصالات بكل دفاترها. في القيد يبقى الحساب الإجمالي اختياريًا، ونمط مجموعة الصلاحيات يضيّق ولا يوسّع."
        '
        'ModeHintLabel
        '
        Me.ModeHintLabel.Name = "ModeHintLabel"
        Me.ModeHintLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ModeHintLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.ModeHintLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ModeHintLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.ModeHintLabel.Appearance.Options.UseTextOptions = True
        Me.ModeHintLabel.Text = "حر: الحساب الإجمالي اختياري ويُختار تلقائيًا، و«كل الحسابات» متاحة. تحليلي فقط: الحسابات التحليلية للأنواع المسموحة. الإجمالي أولًا: يُختار الحساب الإجمالي ثم الحساب التحليلي تحته."
        '
        'SettingsTable header
        '
        SettingsTable.Controls.Add(lblCompany, 0, 0)
        SettingsTable.Controls.Add(Me.UseSubLedgerToggle, 1, 0)
        SettingsTable.Controls.Add(lblMode, 2, 0)
        SettingsTable.Controls.Add(Me.CompanyModeEditor, 3, 0)
        SettingsTable.Controls.Add(Me.ModeHintLabel, 0, 1)
        SettingsTable.SetColumnSpan(Me.ModeHintLabel, 5)
        Me.SettingsGroup.Controls.Add(SettingsTable)
        '
        'ControlsGroup
        '
        ConfigureGroup(Me.ControlsGroup, "ControlsGroup", "الحسابات الإجمالية")
        Me.ControlsGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ControlsGroup.Margin = New System.Windows.Forms.Padding(0, 4, 0, 4)
        '
        'PartyTypeRepository
        '
        Me.PartyTypeRepository.Name = "PartyTypeRepository"
        Me.PartyTypeRepository.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PartyTypeRepository.Buttons.Clear()
        Me.PartyTypeRepository.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.PartyTypeRepository.Items.AddRange(New Object() {"عملاء", "موردون", "موظفون", "مندوبون", "مدينون آخرون", "دائنون مختلفون", "شركاء", "مصروفات", "إيرادات", "عهد وسلف", "مقاولون ومشاريع"})
        Me.PartyTypeRepository.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PartyTypeRepository.Appearance.Options.UseTextOptions = True
        '
        'ControlsGrid
        '
        Me.ControlsGrid.Name = "ControlsGrid"
        Me.ControlsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ControlsGrid.MainView = Me.ControlsView
        Me.ControlsGrid.RepositoryItems.Add(Me.PartyTypeRepository)
        Me.ControlsGrid.ViewCollection.Add(Me.ControlsView)
        '
        'ControlsView
        '
        Me.ControlsView.Name = "ControlsView"
        Me.ControlsView.GridControl = Me.ControlsGrid
        Me.ControlsView.OptionsView.ShowGroupPanel = False
        Me.ControlsView.OptionsView.ShowIndicator = False
        Me.ControlsView.OptionsView.ColumnAutoWidth = True
        Me.ControlsView.OptionsView.RowAutoHeight = True
        Me.ControlsView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.ControlsView.OptionsCustomization.AllowGroup = False
        Me.ControlsView.OptionsBehavior.Editable = True
        Me.ControlsView.RowHeight = 28
        Me.ControlsView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colControlTreeID", .FieldName = "TreeID", .Visible = False})
        Me.ControlsView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colControlTreeNum", .FieldName = "TreeNum", .Caption = "رقم الحساب", .Visible = True, .VisibleIndex = 0, .Width = 110, .MinWidth = 90})
        Me.ControlsView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colControlTreeName", .FieldName = "TreeName", .Caption = "الحساب الإجمالي", .Visible = True, .VisibleIndex = 1, .Width = 220, .MinWidth = 160})
        Me.ControlsView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colControlLevel", .FieldName = "TreeLevel", .Caption = "المستوى", .Visible = True, .VisibleIndex = 2, .Width = 70, .MinWidth = 70})
        Me.ControlsView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colControlPartyType", .FieldName = "PartyTypeCaption", .Caption = "نوع الحسابات", .Visible = True, .VisibleIndex = 3, .Width = 130, .MinWidth = 110, .ColumnEdit = Me.PartyTypeRepository})
        Me.ControlsView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colControlPartyCount", .FieldName = "PartyCount", .Caption = "عدد الحسابات", .Visible = True, .VisibleIndex = 4, .Width = 80, .MinWidth = 70})
        Me.ControlsView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colControlStatus", .FieldName = "Status", .Caption = "نتيجة الفحص", .Visible = True, .VisibleIndex = 5, .Width = 330, .MinWidth = 200})
        For Each col As DevExpress.XtraGrid.Columns.GridColumn In Me.ControlsView.Columns
            col.OptionsColumn.AllowEdit = (col.FieldName = "PartyTypeCaption")
            col.OptionsColumn.ReadOnly = (col.FieldName <> "PartyTypeCaption")
        Next
        Me.ControlsView.Columns.ColumnByFieldName("Status").AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        CenterGrid(Me.ControlsView)
        Me.ControlsGroup.Controls.Add(Me.ControlsGrid)
        '
        'GroupsGroup
        '
        ConfigureGroup(Me.GroupsGroup, "GroupsGroup", "نمط الاختيار لكل مجموعة صلاحيات")
        Me.GroupsGroup.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupsGroup.Height = 176
        '
        'GroupModeRepository
        '
        Me.GroupModeRepository.Name = "GroupModeRepository"
        Me.GroupModeRepository.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.GroupModeRepository.Buttons.Clear()
        Me.GroupModeRepository.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.GroupModeRepository.Items.AddRange(New Object() {"يتبع الشركة", "حر", "تحليلي فقط", "الإجمالي أولًا"})
        Me.GroupModeRepository.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GroupModeRepository.Appearance.Options.UseTextOptions = True
        '
        'GroupsGrid
        '
        Me.GroupsGrid.Name = "GroupsGrid"
        Me.GroupsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupsGrid.MainView = Me.GroupsView
        Me.GroupsGrid.RepositoryItems.Add(Me.GroupModeRepository)
        Me.GroupsGrid.ViewCollection.Add(Me.GroupsView)
        '
        'GroupsView
        '
        Me.GroupsView.Name = "GroupsView"
        Me.GroupsView.GridControl = Me.GroupsGrid
        Me.GroupsView.OptionsView.ShowGroupPanel = False
        Me.GroupsView.OptionsView.ShowIndicator = False
        Me.GroupsView.OptionsView.ColumnAutoWidth = True
        Me.GroupsView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GroupsView.OptionsCustomization.AllowGroup = False
        Me.GroupsView.OptionsBehavior.Editable = True
        Me.GroupsView.RowHeight = 26
        Me.GroupsView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colGroupNo", .FieldName = "GroupNo", .Caption = "رقم المجموعة", .Visible = True, .VisibleIndex = 0, .Width = 100, .MinWidth = 90})
        Me.GroupsView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colGroupName", .FieldName = "GroupName", .Caption = "مجموعة الصلاحيات", .Visible = True, .VisibleIndex = 1, .Width = 260, .MinWidth = 160})
        Me.GroupsView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colGroupMode", .FieldName = "PickModeCaption", .Caption = "نمط اختيار الحساب", .Visible = True, .VisibleIndex = 2, .Width = 180, .MinWidth = 140, .ColumnEdit = Me.GroupModeRepository})
        For Each col As DevExpress.XtraGrid.Columns.GridColumn In Me.GroupsView.Columns
            col.OptionsColumn.AllowEdit = (col.FieldName = "PickModeCaption")
            col.OptionsColumn.ReadOnly = (col.FieldName <> "PickModeCaption")
        Next
        CenterGrid(Me.GroupsView)
        Me.GroupsGroup.Controls.Add(Me.GroupsGrid)
        '
        'Body panel arrangement: grid fills the middle, groups docks bottom, settings top
        '
        Me.Body.Controls.Add(Me.ControlsGroup)
        Me.Body.Controls.Add(Me.GroupsGroup)
        Me.Body.Controls.Add(Me.SettingsGroup)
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
        ConfigureCommand(Me.BtnSave, "BtnSave", "حفظ", "حفظ إعداد الشركة والحسابات الإجمالية وأنماط المجموعات", "SaveSvg", resources, 95)
        ConfigureCommand(Me.BtnSuggest, "BtnSuggest", "اقتراح الحسابات", "إضافة حسابات العملاء والموردين من إعدادات الدليل ودفاتر المستندات", "SuggestSvg", resources, 140)
        ConfigureCommand(Me.BtnAdd, "BtnAdd", "إضافة حساب", "اختيار حساب إجمالي من دليل الحسابات", "AddSvg", resources, 120)
        ConfigureCommand(Me.BtnNewType, "BtnNewType", "نوع جديد", "إضافة نوع حسابات تحليلية خاص بشركتك إلى قائمة «نوع الحسابات»", "NewSvg", resources, 120)
        ConfigureCommand(Me.BtnRemove, "BtnRemove", "إزالة", "إزالة الحساب المختار من القائمة (لا يُحذف من الدليل)", "DeleteSvg", resources, 90)
        ConfigureCommand(Me.BtnCheck, "BtnCheck", "فحص المطابقة", "فتح تقرير الأستاذ المساعد على تبويب المطابقة", "CheckSvg", resources, 125)
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnSave, Me.BtnSuggest, Me.BtnAdd, Me.BtnNewType, Me.BtnRemove, Me.BtnCheck})
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "ابدأ بـ«اقتراح الحسابات»، راجع نتيجة الفحص، ثم فعّل الأستاذ المساعد واحفظ."
        '
        'FrmSubLedgerSetup
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        '
        'SaveStatus
        '
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.IsSettings = True
        Me.SaveStatus.TrackedInputControlNames = "UseSubLedgerToggle;CompanyModeEditor"
        '
        'FrmSubLedgerSetup
        '
        Me.ClientSize = New System.Drawing.Size(1000, 668)
        Me.MinimumSize = New System.Drawing.Size(900, 608)
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmSubLedgerSetup"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "الحسابات"
        Me.Text = "الحسابات | إعداد الأستاذ المساعد"
        CType(Me.GroupModeRepository, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupsGroup.ResumeLayout(False)
        CType(Me.PartyTypeRepository, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ControlsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ControlsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ControlsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ControlsGroup.ResumeLayout(False)
        CType(Me.CompanyModeEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UseSubLedgerToggle.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SettingsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SettingsGroup.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Private Shared Sub ConfigureGroup(group As DevExpress.XtraEditors.GroupControl, name As String, caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New System.Windows.Forms.Padding(2)
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    Private Shared Sub CenterGrid(view As DevExpress.XtraGrid.Views.Grid.GridView)
        For Each app As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {view.Appearance.HeaderPanel, view.Appearance.Row}
            app.Options.UseTextOptions = True
            app.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            app.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
        For Each col As DevExpress.XtraGrid.Columns.GridColumn In view.Columns
            For Each app As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {col.AppearanceHeader, col.AppearanceCell}
                app.Options.UseTextOptions = True
                app.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                app.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            Next
        Next
    End Sub

    Private Shared Sub ConfigureCommand(button As DevExpress.XtraEditors.SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager, width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New System.Drawing.Size(width, 41)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(iconKey))))
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As Panel
    Friend WithEvents SettingsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents UseSubLedgerToggle As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents CompanyModeEditor As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ModeHintLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ControlsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ControlsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents ControlsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents PartyTypeRepository As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents GroupsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents GroupsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GroupModeRepository As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSuggest As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAdd As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNewType As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRemove As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCheck As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveStatus As SilaSaveStatusBar
End Class
