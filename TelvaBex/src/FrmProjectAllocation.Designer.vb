Imports DevExpress.Data
Imports DevExpress.Drawing
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ButtonPanel
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.Utils

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmProjectAllocation
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents HeaderLabel As LabelControl
    Friend WithEvents DescriptionLabel As LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents Grid As DevExpress.XtraGrid.GridControl
    Friend WithEvents View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents FiltersGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Filters As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DateFromLabel As LabelControl
    Friend WithEvents DateFrom As DateEdit
    Friend WithEvents DateToLabel As LabelControl
    Friend WithEvents DateTo As DateEdit
    Friend WithEvents DocumentKindLabel As LabelControl
    Friend WithEvents DocumentKind As ComboBoxEdit
    Friend WithEvents TreeCostNameLabel As LabelControl
    Friend WithEvents TreeCostName As ComboBoxEdit
    Friend WithEvents TreeCostID As TextEdit
    Friend WithEvents FilterProjectNameLabel As LabelControl
    Friend WithEvents FilterProjectName As ComboBoxEdit
    Friend WithEvents FilterProjectID As TextEdit
    Friend WithEvents UntaggedOnly As CheckEdit
    Friend WithEvents TargetGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Target As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TargetProjectNameLabel As LabelControl
    Friend WithEvents TargetProjectName As ComboBoxEdit
    Friend WithEvents TargetProjectID As TextEdit
    Friend WithEvents TargetProjectItemID As TextEdit
    Friend WithEvents SelectionLabel As LabelControl
    Friend WithEvents GridGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents CommandPanel As PanelControl
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClear As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAssign As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSearch As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As LabelControl

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmProjectAllocation))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.Grid = New DevExpress.XtraGrid.GridControl()
        Me.View = New DevExpress.XtraGrid.Views.Grid.GridView()
        '
        'FiltersGroup
        '
        Me.FiltersGroup = New DevExpress.XtraEditors.GroupControl()
        Me.Filters = New System.Windows.Forms.TableLayoutPanel()
        Me.DateFromLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DateFrom = New DevExpress.XtraEditors.DateEdit()
        Me.DateToLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DateTo = New DevExpress.XtraEditors.DateEdit()
        Me.DocumentKindLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DocumentKind = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeCostNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.FilterProjectNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.FilterProjectName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.FilterProjectID = New DevExpress.XtraEditors.TextEdit()
        Me.UntaggedOnly = New DevExpress.XtraEditors.CheckEdit()
        '
        'TargetGroup
        '
        Me.TargetGroup = New DevExpress.XtraEditors.GroupControl()
        Me.Target = New System.Windows.Forms.TableLayoutPanel()
        Me.TargetProjectNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.TargetProjectName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TargetProjectID = New DevExpress.XtraEditors.TextEdit()
        Me.TargetProjectItemID = New DevExpress.XtraEditors.TextEdit()
        Me.SelectionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.GridGroup = New DevExpress.XtraEditors.GroupControl()
        Me.CommandPanel = New DevExpress.XtraEditors.PanelControl()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClear = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAssign = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSearch = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.View, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FiltersGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FiltersGroup.SuspendLayout()
        Me.Filters.SuspendLayout()
        CType(Me.TargetGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TargetGroup.SuspendLayout()
        Me.Target.SuspendLayout()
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
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "تخصيص المشاريع"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "أسند مستندات قائمة إلى مشروع أو أزل المشروع منها بالجملة. يتغير وسم المشروع فقط؛ المبالغ والحسابات ومراكز التكلفة لا تتغير."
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
        Me.View.OptionsSelection.MultiSelect = True
        Me.View.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect
        Me.View.OptionsSelection.CheckBoxSelectorColumnWidth = 34
        Me.View.OptionsView.ShowGroupPanel = False
        Me.View.OptionsView.ShowIndicator = False
        Me.View.OptionsView.ColumnAutoWidth = True
        Me.View.OptionsView.ShowFooter = True
        Me.View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.View.OptionsCustomization.AllowGroup = False
        Me.View.OptionsFind.AlwaysVisible = True
        Me.View.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.View.OptionsFind.FindNullPrompt = "ابحث برقم المستند أو الحساب أو المشروع..."
        Me.View.OptionsFind.ShowClearButton = True
        Me.View.OptionsFind.ShowFindButton = False
        Me.View.OptionsFind.FindFilterColumns = "DocumentNo;PartyName;ProjectName;SheetName"
        Me.View.RowHeight = 28
        '
        'Columns
        '
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colKind", .FieldName = "Kind", .Visible = False})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colDocumentID", .FieldName = "DocumentID", .Visible = False})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colDocumentType", .FieldName = "DocumentType", .Visible = False})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colProjectID", .FieldName = "ProjectID", .Visible = False})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colKindName", .FieldName = "KindName", .Caption = "النوع", .Visible = True, .VisibleIndex = 0, .Width = 70, .MinWidth = 60})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colSheetName", .FieldName = "SheetName", .Caption = "الدفتر", .Visible = True, .VisibleIndex = 1, .Width = 150, .MinWidth = 110})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colDocumentNo", .FieldName = "DocumentNo", .Caption = "رقم المستند", .Visible = True, .VisibleIndex = 2, .Width = 90, .MinWidth = 70})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colDocumentDate", .FieldName = "DocumentDate", .Caption = "التاريخ", .Visible = True, .VisibleIndex = 3, .Width = 95, .MinWidth = 90})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colPartyName", .FieldName = "PartyName", .Caption = "الحساب / البيان", .Visible = True, .VisibleIndex = 4, .Width = 210, .MinWidth = 140})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colAmount", .FieldName = "Amount", .Caption = "القيمة", .Visible = True, .VisibleIndex = 5, .Width = 110, .MinWidth = 90})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colTreeCostName", .FieldName = "TreeCostName", .Caption = "مركز التكلفة", .Visible = True, .VisibleIndex = 6, .Width = 130, .MinWidth = 100})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colProjectName", .FieldName = "ProjectName", .Caption = "المشروع الحالي", .Visible = True, .VisibleIndex = 7, .Width = 170, .MinWidth = 120})
        Me.View.Columns("DocumentDate").DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.View.Columns("DocumentDate").DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.View.Columns("Amount").DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.View.Columns("Amount").DisplayFormat.FormatString = "#,##0.000"
        Me.View.Columns("KindName").Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Count, "KindName", "العدد: {0}"))
        For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {Me.View.Appearance.HeaderPanel, Me.View.Appearance.Row, Me.View.Appearance.FooterPanel}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In Me.View.Columns
            For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {column.AppearanceHeader, column.AppearanceCell}
                appearance.Options.UseTextOptions = True
                appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            Next
        Next
        '
        'GridGroup
        '
        ConfigureGroup(Me.GridGroup, "GridGroup", "المستندات")
        Me.GridGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridGroup.Controls.Add(Me.Grid)
        '
        'FiltersGroup
        '
        ConfigureGroup(Me.FiltersGroup, "FiltersGroup", "خيارات البحث")
        Me.FiltersGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.FiltersGroup.Height = 104
        '
        'Filters
        '
        Me.Filters.Name = "Filters"
        Me.Filters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Filters.Padding = New System.Windows.Forms.Padding(8, 4, 8, 2)
        Me.Filters.ColumnCount = 6
        Me.Filters.RowCount = 2
        Me.Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 34.0!))
        Me.Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.0!))
        Me.Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.0!))
        For Row As Integer = 0 To 1
            Me.Filters.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Next
        ConfigureLabel(Me.DateFromLabel, "DateFromLabel", "الفترة من :")
        ConfigureDate(Me.DateFrom, "DateFrom", "بداية السجلات")
        ConfigureLabel(Me.DateToLabel, "DateToLabel", "إلى :")
        ConfigureDate(Me.DateTo, "DateTo", "حتى اليوم")
        ConfigureLabel(Me.DocumentKindLabel, "DocumentKindLabel", "نوع المستند :")
        ConfigureEditor(Me.DocumentKind, "DocumentKind")
        Me.DocumentKind.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DocumentKind.Properties.Items.AddRange(New Object() {"كل المستندات", "الفواتير", "الإيصالات", "القيود اليدوية", "أوامر العمل"})
        ConfigureLabel(Me.TreeCostNameLabel, "TreeCostNameLabel", "مركز التكلفة :")
        ConfigurePicker(Me.TreeCostName, "TreeCostName", "قصر البحث على مركز تكلفة (اختياري)")
        ConfigureHiddenId(Me.TreeCostID, "TreeCostID")
        ConfigureLabel(Me.FilterProjectNameLabel, "FilterProjectNameLabel", "المشروع الحالي :")
        ConfigurePicker(Me.FilterProjectName, "FilterProjectName", "قصر البحث على مستندات مشروع (اختياري)")
        ConfigureHiddenId(Me.FilterProjectID, "FilterProjectID")
        Me.UntaggedOnly.Name = "UntaggedOnly"
        Me.UntaggedOnly.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UntaggedOnly.Margin = New System.Windows.Forms.Padding(4)
        Me.UntaggedOnly.Properties.Caption = "غير المخصص لمشروع فقط"
        Me.UntaggedOnly.ToolTip = "المستندات التي لم يُسند لها مشروع بعد"
        Me.Filters.Controls.Add(Me.DateFromLabel, 0, 0)
        Me.Filters.Controls.Add(Me.DateFrom, 1, 0)
        Me.Filters.Controls.Add(Me.DateToLabel, 2, 0)
        Me.Filters.Controls.Add(Me.DateTo, 3, 0)
        Me.Filters.Controls.Add(Me.DocumentKindLabel, 4, 0)
        Me.Filters.Controls.Add(Me.DocumentKind, 5, 0)
        Me.Filters.Controls.Add(Me.TreeCostNameLabel, 0, 1)
        Me.Filters.Controls.Add(Me.TreeCostName, 1, 1)
        Me.Filters.Controls.Add(Me.FilterProjectNameLabel, 2, 1)
        Me.Filters.Controls.Add(Me.FilterProjectName, 3, 1)
        Me.Filters.Controls.Add(Me.UntaggedOnly, 5, 1)
        Me.FiltersGroup.Controls.Add(Me.Filters)
        Me.FiltersGroup.Controls.Add(Me.TreeCostID)
        Me.FiltersGroup.Controls.Add(Me.FilterProjectID)
        '
        'TargetGroup
        '
        ConfigureGroup(Me.TargetGroup, "TargetGroup", "المشروع المطلوب")
        Me.TargetGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.TargetGroup.Height = 68
        '
        'Target
        '
        Me.Target.Name = "Target"
        Me.Target.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Target.Padding = New System.Windows.Forms.Padding(8, 4, 8, 2)
        Me.Target.ColumnCount = 3
        Me.Target.RowCount = 1
        Me.Target.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.Target.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Target.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Target.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        ConfigureLabel(Me.TargetProjectNameLabel, "TargetProjectNameLabel", "المشروع :")
        ConfigurePicker(Me.TargetProjectName, "TargetProjectName", "المشروع الذي يُسند إلى المستندات المحددة")
        ConfigureHiddenId(Me.TargetProjectID, "TargetProjectID")
        ConfigureHiddenId(Me.TargetProjectItemID, "TargetProjectItemID")
        ConfigureLabel(Me.SelectionLabel, "SelectionLabel", "المحدد: 0 مستند")
        Me.SelectionLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.Target.Controls.Add(Me.TargetProjectNameLabel, 0, 0)
        Me.Target.Controls.Add(Me.TargetProjectName, 1, 0)
        Me.Target.Controls.Add(Me.SelectionLabel, 2, 0)
        Me.TargetGroup.Controls.Add(Me.Target)
        Me.TargetGroup.Controls.Add(Me.TargetProjectID)
        Me.TargetGroup.Controls.Add(Me.TargetProjectItemID)
        '
        'Body
        '
        Me.Body.Controls.Add(Me.GridGroup)
        Me.Body.Controls.Add(Me.TargetGroup)
        Me.Body.Controls.Add(Me.FiltersGroup)
        '
        'CommandPanel
        '
        Me.CommandPanel.Name = "CommandPanel"
        Me.CommandPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CommandPanel.MinimumSize = New System.Drawing.Size(0, 45)
        Me.CommandPanel.MaximumSize = New System.Drawing.Size(0, 45)
        Me.CommandPanel.Size = New System.Drawing.Size(1080, 45)
        ConfigureIconCommand(Me.BtnPrint, "BtnPrint", "طباعة المستندات المعروضة (F12)", resources)
        ConfigureIconCommand(Me.BtnClear, "BtnClear", "إزالة المشروع من المستندات المحددة", resources)
        ConfigureIconCommand(Me.BtnAssign, "BtnAssign", "تخصيص المشروع للمستندات المحددة (F10)", resources)
        ConfigureIconCommand(Me.BtnSearch, "BtnSearch", "بحث (F5)", resources)
        Me.BtnSearch.TabStop = True
        Me.CommandPanel.Controls.Add(Me.BtnPrint)
        Me.CommandPanel.Controls.Add(Me.BtnClear)
        Me.CommandPanel.Controls.Add(Me.BtnAssign)
        Me.CommandPanel.Controls.Add(Me.BtnSearch)
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "حدد خيارات البحث ثم «بحث»، وحدد المستندات بالمربعات، واختر المشروع المطلوب ثم «تخصيص»."
        '
        'FrmProjectAllocation
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1080, 680)
        Me.MinimumSize = New System.Drawing.Size(940, 600)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.CommandPanel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmProjectAllocation"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "الحسابات | تخصيص المشاريع"
        CType(Me.View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Filters.ResumeLayout(False)
        CType(Me.FiltersGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FiltersGroup.ResumeLayout(False)
        Me.Target.ResumeLayout(False)
        CType(Me.TargetGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TargetGroup.ResumeLayout(False)
        CType(Me.GridGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GridGroup.ResumeLayout(False)
        CType(Me.CommandPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CommandPanel.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Private Shared Sub ConfigureGroup(ByVal group As DevExpress.XtraEditors.GroupControl, ByVal name As String, ByVal caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New System.Windows.Forms.Padding(2)
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    Private Shared Sub ConfigureLabel(ByVal label As DevExpress.XtraEditors.LabelControl, ByVal name As String, ByVal text As String)
        label.Name = name
        label.Text = text
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Margin = New System.Windows.Forms.Padding(3)
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.Options.UseTextOptions = True
    End Sub

    Private Shared Sub ConfigureEditor(ByVal editor As DevExpress.XtraEditors.BaseEdit, ByVal name As String)
        editor.Name = name
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Dim text As DevExpress.XtraEditors.TextEdit = TryCast(editor, DevExpress.XtraEditors.TextEdit)
        If text IsNot Nothing Then
            text.Properties.AutoHeight = False
            text.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            text.Properties.Appearance.Options.UseTextOptions = True
        End If
    End Sub

    Private Shared Sub ConfigurePicker(ByVal editor As DevExpress.XtraEditors.ComboBoxEdit, ByVal name As String, ByVal hint As String)
        ConfigureEditor(editor, name)
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        editor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        editor.ToolTip = hint
    End Sub

    Private Shared Sub ConfigureHiddenId(ByVal editor As DevExpress.XtraEditors.TextEdit, ByVal name As String)
        editor.Name = name
        editor.Visible = False
        editor.TabStop = False
        editor.Properties.ReadOnly = True
    End Sub

    Private Shared Sub ConfigureDate(ByVal editor As DevExpress.XtraEditors.DateEdit, ByVal name As String, ByVal prompt As String)
        ConfigureEditor(editor, name)
        editor.EditValue = Nothing
        editor.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        editor.Properties.NullValuePrompt = prompt
        editor.Properties.Mask.EditMask = "yyyy-MM-dd"
        editor.Properties.Mask.UseMaskAsDisplayFormat = True
        editor.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        editor.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        editor.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        editor.Properties.EditFormat.FormatString = "yyyy-MM-dd"
    End Sub

    Private Shared Sub ConfigureIconCommand(ByVal button As DevExpress.XtraEditors.SimpleButton, ByVal name As String, ByVal hint As String, ByVal resources As System.ComponentModel.ComponentResourceManager)
        button.Name = name
        button.AccessibleName = hint
        button.ToolTip = hint
        button.Dock = System.Windows.Forms.DockStyle.Right
        button.Size = New System.Drawing.Size(51, 41)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        button.ImageOptions.SvgImage = CType(resources.GetObject(name & ".ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        button.TabStop = False
    End Sub

End Class
