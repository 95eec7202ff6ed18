<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmItemShortcutManager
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmItemShortcutManager))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.ScopeGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ScopeTable = New System.Windows.Forms.TableLayoutPanel()
        Me.SheetCaption = New DevExpress.XtraEditors.LabelControl()
        Me.SheetSelector = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.SplitHost = New System.Windows.Forms.TableLayoutPanel()
        Me.PagesGroup = New DevExpress.XtraEditors.GroupControl()
        Me.PagesGrid = New DevExpress.XtraGrid.GridControl()
        Me.PagesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colPgID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colPgName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colPgColorText = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colPgOrder = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ButtonsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ButtonsGrid = New DevExpress.XtraGrid.GridControl()
        Me.ButtonsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colBtnID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBtnPageID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBtnItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBtnItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBtnCaption = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBtnColorText = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBtnOrder = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.ItemCommands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnNewPage = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRename = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnColor = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDeletePage = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnUp = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDown = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAddItems = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAddCategory = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCreateCategoryPages = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDeleteButton = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCopySet = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDeleteSet = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClose = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.ScopeGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ScopeGroup.SuspendLayout()
        Me.ScopeTable.SuspendLayout()
        CType(Me.SheetSelector.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitHost.SuspendLayout()
        CType(Me.PagesGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PagesGroup.SuspendLayout()
        CType(Me.PagesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PagesView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ButtonsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ButtonsGroup.SuspendLayout()
        CType(Me.ButtonsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ButtonsView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.ItemCommands.SuspendLayout()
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
        Me.HeaderLabel.Text = "إدارة اختصارات الأصناف"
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
        Me.DescriptionLabel.Text = "اختر مجموعة الشركة أو دفتر المبيعات لترتيب صفحات الاختصارات وأصنافها."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.Body.Controls.Add(Me.SplitHost)
        Me.Body.Controls.Add(Me.ScopeGroup)
        '
        'ScopeGroup
        '
        ConfigureGroup(Me.ScopeGroup, "ScopeGroup", "مجموعة الاختصارات")
        Me.ScopeGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.ScopeGroup.Height = 72
        '
        'ScopeTable
        '
        Me.ScopeTable.Name = "ScopeTable"
        Me.ScopeTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScopeTable.Padding = New System.Windows.Forms.Padding(4, 2, 4, 0)
        Me.ScopeTable.ColumnCount = 2
        Me.ScopeTable.RowCount = 2
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 140.0!))
        Me.ScopeTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ScopeTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.ScopeTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'SheetCaption
        '
        Me.SheetCaption.Name = "SheetCaption"
        Me.SheetCaption.Text = "مجموعة الاختصارات :"
        Me.SheetCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.SheetCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SheetCaption.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.SheetCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.SheetCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SheetCaption.Appearance.Options.UseTextOptions = True
        Me.SheetCaption.ToolTip = "«كل الدفاتر (الشركة)» مجموعة واحدة لكل الدفاتر؛ واختيار دفتر يعرض مجموعته الخاصة" &
    " إن وجدت"
        '
        'SheetSelector
        '
        Me.SheetSelector.Name = "SheetSelector"
        Me.SheetSelector.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SheetSelector.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.SheetSelector.Properties.AutoHeight = False
        Me.SheetSelector.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SheetSelector.Properties.Buttons.Clear()
        Me.SheetSelector.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.SheetSelector.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SheetSelector.Properties.Appearance.Options.UseTextOptions = True
        Me.SheetSelector.ToolTip = "«كل الدفاتر (الشركة)» مجموعة واحدة لكل الدفاتر؛ واختيار دفتر يعرض مجموعته الخاصة" &
    " إن وجدت"
        Me.ScopeTable.Controls.Add(Me.SheetCaption, 0, 0)
        Me.ScopeTable.Controls.Add(Me.SheetSelector, 1, 0)
        Me.ScopeGroup.Controls.Add(Me.ScopeTable)
        '
        'SplitHost
        '
        Me.SplitHost.Name = "SplitHost"
        Me.SplitHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitHost.Padding = New System.Windows.Forms.Padding(0)
        Me.SplitHost.ColumnCount = 2
        Me.SplitHost.RowCount = 1
        Me.SplitHost.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 42.0!))
        Me.SplitHost.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 58.0!))
        Me.SplitHost.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SplitHost.Controls.Add(Me.PagesGroup, 0, 0)
        Me.SplitHost.Controls.Add(Me.ButtonsGroup, 1, 0)
        '
        'PagesGroup
        '
        ConfigureGroup(Me.PagesGroup, "PagesGroup", "صفحات المجموعة")
        Me.PagesGroup.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'PagesGrid
        '
        Me.PagesGrid.Name = "PagesGrid"
        Me.PagesGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PagesGrid.MainView = Me.PagesView
        Me.PagesGrid.ViewCollection.Add(Me.PagesView)
        '
        'PagesView
        '
        Me.PagesView.Name = "PagesView"
        Me.PagesView.GridControl = Me.PagesGrid
        ConfigureReadOnlyView(Me.PagesView)
        AddColumn(Me.PagesView, "colPgID", "PageID", "", 0, 0, False)
        AddColumn(Me.PagesView, "colPgName", "PageName", "اسم الصفحة", 200, 140, True)
        AddColumn(Me.PagesView, "colPgColorText", "ColorText", "اللون", 90, 70, True)
        AddColumn(Me.PagesView, "colPgOrder", "DisplayOrder", "الترتيب", 70, 60, True)
        CenterGrid(Me.PagesView)
        Me.PagesGroup.Controls.Add(Me.PagesGrid)
        '
        'ButtonsGroup
        '
        ConfigureGroup(Me.ButtonsGroup, "ButtonsGroup", "اختصارات الصفحة المحددة")
        Me.ButtonsGroup.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'ButtonsGrid
        '
        Me.ButtonsGrid.Name = "ButtonsGrid"
        Me.ButtonsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ButtonsGrid.MainView = Me.ButtonsView
        Me.ButtonsGrid.ViewCollection.Add(Me.ButtonsView)
        '
        'ButtonsView
        '
        Me.ButtonsView.Name = "ButtonsView"
        Me.ButtonsView.GridControl = Me.ButtonsGrid
        ConfigureReadOnlyView(Me.ButtonsView)
        AddColumn(Me.ButtonsView, "colBtnID", "ButtonID", "", 0, 0, False)
        AddColumn(Me.ButtonsView, "colBtnPageID", "PageID", "", 0, 0, False)
        AddColumn(Me.ButtonsView, "colBtnOrder", "DisplayOrder", "الترتيب", 70, 60, True)
        AddColumn(Me.ButtonsView, "colBtnItemID", "ItemID", "رقم الصنف", 90, 80, True)
        AddColumn(Me.ButtonsView, "colBtnItemName", "ItemName", "اسم الصنف", 230, 160, True)
        AddColumn(Me.ButtonsView, "colBtnCaption", "CaptionText", "النص البديل", 190, 140, True)
        AddColumn(Me.ButtonsView, "colBtnColorText", "ColorText", "اللون", 90, 70, True)
        CenterGrid(Me.ButtonsView)
        Me.ButtonsGroup.Controls.Add(Me.ButtonsGrid)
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
        'BtnNewPage
        '
        ConfigureCommand(Me.BtnNewPage, "BtnNewPage", "صفحة جديدة", "إضافة صفحة إلى المجموعة المعروضة", "NewPageSvg", resources, 122)
        '
        'BtnRename
        '
        ConfigureCommand(Me.BtnRename, "BtnRename", "إعادة تسمية", "تغيير اسم الصفحة المحددة", "RenameSvg", resources, 122)
        '
        'BtnColor
        '
        ConfigureCommand(Me.BtnColor, "BtnColor", "لون", "تغيير لون الصفحة أو الاختصار المحدد", "ColorSvg", resources, 122)
        '
        'BtnDeletePage
        '
        ConfigureCommand(Me.BtnDeletePage, "BtnDeletePage", "حذف الصفحة", "حذف الصفحة المحددة وكل اختصاراتها", "DeletePageSvg", resources, 122)
        '
        'BtnUp
        '
        ConfigureCommand(Me.BtnUp, "BtnUp", "أعلى", "تحريك الصف المحدد خطوة للأعلى", "UpSvg", resources, 122)
        '
        'BtnDown
        '
        ConfigureCommand(Me.BtnDown, "BtnDown", "أسفل", "تحريك الصف المحدد خطوة للأسفل", "DownSvg", resources, 122)
        '
        'BtnAddItems
        '
        ConfigureCommand(Me.BtnAddItems, "BtnAddItems", "إضافة أصناف", "اختيار أصناف وإضافتها إلى الصفحة المحددة", "AddItemsSvg", resources, 172)
        '
        'BtnAddCategory
        '
        ConfigureCommand(Me.BtnAddCategory, "BtnAddCategory", "إضافة تصنيف كامل", "إضافة كل أصناف تصنيف إلى الصفحة المحددة", "AddCategorySvg", resources, 172)
        '
        'BtnCreateCategoryPages
        '
        ConfigureCommand(Me.BtnCreateCategoryPages, "BtnCreateCategoryPages", "إنشاء صفحات من الفئات", "اختيار الفئات لإنشاء صفحات تضم أصناف كل فئة وفروعها", "CategoryPagesSvg", resources, 172)
        '
        'BtnDeleteButton
        '
        ConfigureCommand(Me.BtnDeleteButton, "BtnDeleteButton", "حذف الاختصار", "حذف الاختصار المحدد من الصفحة", "DeleteButtonSvg", resources, 172)
        '
        'BtnCopySet
        '
        ConfigureCommand(Me.BtnCopySet, "BtnCopySet", "نسخ المجموعة", "نسخ صفحات مجموعة الشركة وأزرارها إلى هذا الدفتر", "CopySetSvg", resources, 122)
        '
        'BtnDeleteSet
        '
        ConfigureCommand(Me.BtnDeleteSet, "BtnDeleteSet", "حذف المجموعة", "حذف مجموعة هذا الدفتر فيعود إلى مجموعة الشركة", "DeleteSetSvg", resources, 122)
        '
        'BtnClose
        '
        ConfigureCommand(Me.BtnClose, "BtnClose", "إغلاق", "إغلاق النافذة", "CloseSvg", resources, 122)
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnNewPage, Me.BtnRename, Me.BtnColor, Me.BtnDeletePage, Me.BtnUp, Me.BtnDown, Me.BtnCopySet, Me.BtnDeleteSet, Me.BtnClose})
        '
        'ItemCommands
        '
        Me.ItemCommands.Name = "ItemCommands"
        Me.ItemCommands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ItemCommands.Height = 49
        Me.ItemCommands.Padding = New System.Windows.Forms.Padding(4)
        Me.ItemCommands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.ItemCommands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ItemCommands.WrapContents = False
        Me.ItemCommands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnAddItems, Me.BtnAddCategory, Me.BtnCreateCategoryPages, Me.BtnDeleteButton})
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "اختر مجموعة الاختصارات ثم أضف الصفحات والاختصارات."
        '
        'FrmItemShortcutManager
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1180, 640)
        Me.MinimumSize = New System.Drawing.Size(1158, 560)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.ItemCommands)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmItemShortcutManager"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "الاختصارات"
        Me.Text = "الاختصارات | إدارة اختصارات الأصناف"
        CType(Me.ButtonsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ButtonsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ButtonsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ButtonsGroup.ResumeLayout(False)
        CType(Me.PagesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PagesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PagesGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PagesGroup.ResumeLayout(False)
        Me.SplitHost.ResumeLayout(False)
        CType(Me.SheetSelector.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ScopeTable.ResumeLayout(False)
        CType(Me.ScopeGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ScopeGroup.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.ItemCommands.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As Panel
    Friend WithEvents ScopeGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ScopeTable As TableLayoutPanel
    Friend WithEvents SheetCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SheetSelector As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents SplitHost As TableLayoutPanel
    Friend WithEvents PagesGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PagesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents PagesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colPgID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPgName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPgColorText As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPgOrder As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ButtonsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ButtonsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents ButtonsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colBtnID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBtnPageID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBtnItemID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBtnItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBtnCaption As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBtnColorText As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBtnOrder As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents ItemCommands As FlowLayoutPanel
    Friend WithEvents BtnNewPage As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRename As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnColor As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDeletePage As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnUp As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDown As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAddItems As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAddCategory As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCreateCategoryPages As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDeleteButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCopySet As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDeleteSet As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
