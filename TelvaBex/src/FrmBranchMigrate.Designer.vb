<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmBranchMigrate
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmBranchMigrate))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.FiltersGroup = New DevExpress.XtraEditors.GroupControl()
        Me.Filters = New System.Windows.Forms.TableLayoutPanel()
        Me.DateFromLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DateFrom = New DevExpress.XtraEditors.DateEdit()
        Me.DateToLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DateTo = New DevExpress.XtraEditors.DateEdit()
        Me.MappingGroup = New DevExpress.XtraEditors.GroupControl()
        Me.MappingGrid = New DevExpress.XtraGrid.GridControl()
        Me.MappingView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.BranchLookup = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.PreviewGroup = New DevExpress.XtraEditors.GroupControl()
        Me.PreviewGrid = New DevExpress.XtraGrid.GridControl()
        Me.PreviewView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.CommandPanel = New DevExpress.XtraEditors.PanelControl()
        Me.BtnUndo = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnExecute = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPreview = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.FiltersGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FiltersGroup.SuspendLayout()
        Me.Filters.SuspendLayout()
        CType(Me.MappingGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MappingGroup.SuspendLayout()
        CType(Me.MappingGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MappingView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchLookup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PreviewGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PreviewGroup.SuspendLayout()
        CType(Me.PreviewGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PreviewView, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.HeaderLabel.Text = "نسخ الفرع من مراكز التكلفة"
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
        Me.DescriptionLabel.Text = "اختياري لمن كان يستعمل مركز التكلفة كفرع: يُكتب الفرع على المستندات القديمة التي بلا فر" &
    "ع فقط، بعد نسخة احتياطية، ولا يتغير مبلغ ولا حساب."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'BranchLookup
        '
        Me.BranchLookup.Name = "BranchLookup"
        Me.BranchLookup.AutoHeight = False
        Me.BranchLookup.DisplayMember = "BranchName"
        Me.BranchLookup.ValueMember = "BranchID"
        Me.BranchLookup.NullText = ""
        Me.BranchLookup.NullValuePrompt = "بلا فرع (لا يُنسخ)"
        Me.BranchLookup.ShowHeader = False
        Me.BranchLookup.ShowFooter = False
        Me.BranchLookup.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.BranchLookup.Buttons.Clear()
        Me.BranchLookup.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.BranchLookup.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("BranchName", "الفرع"))
        '
        'MappingGrid
        '
        Me.MappingGrid.Name = "MappingGrid"
        Me.MappingGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MappingGrid.MainView = Me.MappingView
        Me.MappingGrid.ViewCollection.Add(Me.MappingView)
        Me.MappingGrid.RepositoryItems.Add(Me.BranchLookup)
        '
        'MappingView
        '
        Me.MappingView.Name = "MappingView"
        Me.MappingView.GridControl = Me.MappingGrid
        Me.MappingView.OptionsView.ShowGroupPanel = False
        Me.MappingView.OptionsView.ShowIndicator = False
        Me.MappingView.OptionsView.ColumnAutoWidth = True
        Me.MappingView.OptionsCustomization.AllowGroup = False
        Me.MappingView.OptionsFind.AlwaysVisible = True
        Me.MappingView.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.MappingView.OptionsFind.FindNullPrompt = "ابحث باسم مركز التكلفة..."
        Me.MappingView.OptionsFind.ShowClearButton = True
        Me.MappingView.OptionsFind.ShowFindButton = False
        Me.MappingView.OptionsFind.FindFilterColumns = "TreeCostName;TreeCostNo"
        Me.MappingView.RowHeight = 28
        Me.MappingView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colMapTreeCostID", .FieldName = "TreeCostID", .Visible = False})
        Me.MappingView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colMapTreeCostNo", .FieldName = "TreeCostNo", .Caption = "رقم المركز", .Visible = True, .VisibleIndex = 0, .Width = 90, .MinWidth = 70})
        Me.MappingView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colMapTreeCostName", .FieldName = "TreeCostName", .Caption = "مركز التكلفة", .Visible = True, .VisibleIndex = 1, .Width = 260, .MinWidth = 160})
        Me.MappingView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colMapBranchID", .FieldName = "BranchID", .Caption = "الفرع الذي يُنسخ إليه", .Visible = True, .VisibleIndex = 2, .Width = 220, .MinWidth = 150, .ColumnEdit = Me.BranchLookup})
        Me.MappingView.Columns("TreeCostNo").OptionsColumn.AllowEdit = False
        Me.MappingView.Columns("TreeCostName").OptionsColumn.AllowEdit = False
        Call CenterColumns(Me.MappingView)
        Call ConfigureGroup(Me.MappingGroup, "MappingGroup", "ربط مراكز التكلفة بالفروع")
        Me.MappingGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MappingGroup.Controls.Add(Me.MappingGrid)
        '
        'PreviewGrid
        '
        Me.PreviewGrid.Name = "PreviewGrid"
        Me.PreviewGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PreviewGrid.MainView = Me.PreviewView
        Me.PreviewGrid.ViewCollection.Add(Me.PreviewView)
        '
        'PreviewView
        '
        Me.PreviewView.Name = "PreviewView"
        Me.PreviewView.GridControl = Me.PreviewGrid
        Me.PreviewView.OptionsBehavior.Editable = False
        Me.PreviewView.OptionsView.ShowGroupPanel = False
        Me.PreviewView.OptionsView.ShowIndicator = False
        Me.PreviewView.OptionsView.ColumnAutoWidth = True
        Me.PreviewView.OptionsView.ShowFooter = True
        Me.PreviewView.OptionsCustomization.AllowGroup = False
        Me.PreviewView.RowHeight = 26
        Me.PreviewView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colPreviewBranchID", .FieldName = "BranchID", .Visible = False})
        Me.PreviewView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colPreviewBranchName", .FieldName = "BranchName", .Caption = "الفرع", .Visible = True, .VisibleIndex = 0, .Width = 180, .MinWidth = 120})
        Me.PreviewView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colPreviewInvoices", .FieldName = "Invoices", .Caption = "فواتير", .Visible = True, .VisibleIndex = 1, .Width = 90, .MinWidth = 70})
        Me.PreviewView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colPreviewInvoiceLines", .FieldName = "InvoiceLines", .Caption = "سطور فواتير", .Visible = True, .VisibleIndex = 2, .Width = 100, .MinWidth = 80})
        Me.PreviewView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colPreviewReceipts", .FieldName = "Receipts", .Caption = "إيصالات", .Visible = True, .VisibleIndex = 3, .Width = 90, .MinWidth = 70})
        Me.PreviewView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colPreviewJournals", .FieldName = "Journals", .Caption = "قيود", .Visible = True, .VisibleIndex = 4, .Width = 90, .MinWidth = 70})
        Me.PreviewView.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colPreviewJournalLines", .FieldName = "JournalLines", .Caption = "سطور قيود", .Visible = True, .VisibleIndex = 5, .Width = 100, .MinWidth = 80})
        For Each totalName As String In New String() {"Invoices", "InvoiceLines", "Receipts", "Journals", "JournalLines"}
            Me.PreviewView.Columns(totalName).DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            Me.PreviewView.Columns(totalName).DisplayFormat.FormatString = "#,##0"
            Me.PreviewView.Columns(totalName).Summary.Add(New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, totalName, "{0:#,##0}"))
        Next
        Call CenterColumns(Me.PreviewView)
        Call ConfigureGroup(Me.PreviewGroup, "PreviewGroup", "المعاينة: ما سيُكتب عليه الفرع")
        Me.PreviewGroup.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PreviewGroup.Height = 180
        Me.PreviewGroup.Controls.Add(Me.PreviewGrid)
        '
        'FiltersGroup
        '
        Call ConfigureGroup(Me.FiltersGroup, "FiltersGroup", "الفترة (اختيارية)")
        Me.FiltersGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.FiltersGroup.Height = 70
        '
        'Filters
        '
        Me.Filters.Name = "Filters"
        Me.Filters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Filters.Padding = New System.Windows.Forms.Padding(8, 4, 8, 2)
        Me.Filters.ColumnCount = 5
        Me.Filters.RowCount = 1
        Me.Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.Filters.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        '
        'DateFromLabel
        '
        Call ConfigureLabel(Me.DateFromLabel, "DateFromLabel", "من تاريخ :")
        '
        'DateFrom
        '
        Call ConfigureDate(Me.DateFrom, "DateFrom", "كل السجلات")
        '
        'DateToLabel
        '
        Call ConfigureLabel(Me.DateToLabel, "DateToLabel", "إلى :")
        '
        'DateTo
        '
        Call ConfigureDate(Me.DateTo, "DateTo", "حتى اليوم")
        '
        'Filters controls
        '
        Me.Filters.Controls.Add(Me.DateFromLabel, 0, 0)
        Me.Filters.Controls.Add(Me.DateFrom, 1, 0)
        Me.Filters.Controls.Add(Me.DateToLabel, 2, 0)
        Me.Filters.Controls.Add(Me.DateTo, 3, 0)
        '
        'FiltersGroup control
        '
        Me.FiltersGroup.Controls.Add(Me.Filters)
        '
        'Body layout (fill above; filters then preview banded to the bottom)
        '
        Me.Body.Controls.Add(Me.MappingGroup)
        Me.Body.Controls.Add(Me.PreviewGroup)
        Me.Body.Controls.Add(Me.FiltersGroup)
        '
        'CommandPanel
        '
        Me.CommandPanel.Name = "CommandPanel"
        Me.CommandPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CommandPanel.MinimumSize = New System.Drawing.Size(0, 45)
        Me.CommandPanel.MaximumSize = New System.Drawing.Size(0, 45)
        Me.CommandPanel.Size = New System.Drawing.Size(980, 45)
        '
        'BtnUndo
        '
        Call ConfigureIconCommand(Me.BtnUndo, "BtnUndo", "التراجع عن آخر نسخ (F11)", resources)
        '
        'BtnExecute
        '
        Call ConfigureIconCommand(Me.BtnExecute, "BtnExecute", "تنفيذ النسخ بعد نسخة احتياطية (F10)", resources)
        '
        'BtnPreview
        '
        Call ConfigureIconCommand(Me.BtnPreview, "BtnPreview", "معاينة الأعداد (F5)", resources)
        Me.BtnPreview.TabStop = True
        '
        'CommandPanel buttons
        '
        Me.CommandPanel.Controls.Add(Me.BtnUndo)
        Me.CommandPanel.Controls.Add(Me.BtnExecute)
        Me.CommandPanel.Controls.Add(Me.BtnPreview)
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "اختر لكل مركز تكلفة فرعه، ثم «معاينة» (F5) لرؤية الأعداد قبل أي تنفيذ."
        '
        'FrmBranchMigrate
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(980, 640)
        Me.MinimumSize = New System.Drawing.Size(860, 620)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.CommandPanel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        Me.Name = "FrmBranchMigrate"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "الإعدادات | نسخ الفرع من مراكز التكلفة"
        CType(Me.BranchLookup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MappingView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MappingGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MappingGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MappingGroup.ResumeLayout(False)
        CType(Me.PreviewView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PreviewGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PreviewGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PreviewGroup.ResumeLayout(False)
        Me.Filters.ResumeLayout(False)
        CType(Me.FiltersGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FiltersGroup.ResumeLayout(False)
        CType(Me.CommandPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CommandPanel.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents FiltersGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Filters As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DateFromLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DateFrom As DevExpress.XtraEditors.DateEdit
    Friend WithEvents DateToLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DateTo As DevExpress.XtraEditors.DateEdit
    Friend WithEvents MappingGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents MappingGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents MappingView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents BranchLookup As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents PreviewGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PreviewGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents PreviewView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents CommandPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnUndo As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnExecute As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPreview As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
