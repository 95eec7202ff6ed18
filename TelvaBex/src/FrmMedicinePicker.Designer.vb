<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMedicinePicker
    Inherits DevExpress.XtraEditors.XtraForm

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMedicinePicker))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.SearchBar = New System.Windows.Forms.TableLayoutPanel()
        Me.SearchLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SearchText = New DevExpress.XtraEditors.ButtonEdit()
        Me.SelectedOnly = New DevExpress.XtraEditors.CheckEdit()
        Me.SelectionCount = New DevExpress.XtraEditors.LabelControl()
        Me.Grid = New DevExpress.XtraGrid.GridControl()
        Me.View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colPick = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSecondName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemCode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBalance = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUsed = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PickRepository = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnAddSelected = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClearSelection = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SearchDelay = New System.Windows.Forms.Timer(Me.components)
        CType(Me.SearchText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SelectedOnly.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.View, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PickRepository, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SearchBar.SuspendLayout()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "اختيار الأدوية من الصيدلية"
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "ابحث بالاسم أو الكود أو الباركود، وحدّد ما تريد من الأدوية ثم «إضافة المحدد»؛ الجرعة والتكرار والمدة تُكتب في الوصفة."
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.SearchBar.Name = "SearchBar"
        Me.SearchBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.SearchBar.Height = 40
        Me.SearchBar.Padding = New System.Windows.Forms.Padding(2, 2, 2, 4)
        Me.SearchBar.ColumnCount = 4
        Me.SearchBar.RowCount = 1
        Me.SearchBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.SearchBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SearchBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.SearchBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.SearchBar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SearchLabel.Name = "SearchLabel"
        Me.SearchLabel.Text = "اسم الدواء أو كوده :"
        Me.SearchLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.SearchLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.SearchLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SearchLabel.Appearance.Options.UseTextOptions = True
        Me.SearchText.Name = "SearchText"
        Me.SearchText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchText.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SearchText.Properties.AutoHeight = False
        Me.SearchText.Properties.NullValuePrompt = "اكتب حرفين أو أكثر، مثل Paracetamol أو Amox"
        Me.SearchText.Properties.Buttons.Clear()
        Me.SearchText.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Search))
        Me.SearchText.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear))
        Me.SearchText.ToolTip = "البحث في أدوية فئة «الصيدلية»: الاسم، الاسم الثاني، الكود، الباركود"
        Me.SelectedOnly.Name = "SelectedOnly"
        Me.SelectedOnly.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SelectedOnly.Properties.Caption = "المحدد فقط"
        Me.SelectionCount.Name = "SelectionCount"
        Me.SelectionCount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SelectionCount.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.SelectionCount.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SelectionCount.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SelectionCount.Appearance.Options.UseTextOptions = True
        Me.SelectionCount.Text = "المحدد: 0"
        Me.SearchBar.Controls.Add(Me.SearchLabel, 0, 0)
        Me.SearchBar.Controls.Add(Me.SearchText, 1, 0)
        Me.SearchBar.Controls.Add(Me.SelectedOnly, 2, 0)
        Me.SearchBar.Controls.Add(Me.SelectionCount, 3, 0)
        Me.Grid.Name = "Grid"
        Me.Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grid.MainView = Me.View
        Me.Grid.ViewCollection.Add(Me.View)
        Me.Grid.RepositoryItems.Add(Me.PickRepository)
        Me.PickRepository.Name = "PickRepository"
        Me.View.Name = "View"
        Me.View.GridControl = Me.Grid
        Me.View.OptionsBehavior.Editable = True
        Me.View.OptionsView.ShowGroupPanel = False
        Me.View.OptionsView.ShowIndicator = False
        Me.View.OptionsView.ShowFooter = True
        Me.View.OptionsView.ColumnAutoWidth = True
        Me.View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.View.OptionsCustomization.AllowGroup = False
        Me.View.RowHeight = 28
        Me.colPick.Name = "colPick"
        Me.colPick.FieldName = "Pick"
        Me.colPick.Caption = "اختيار"
        Me.colPick.Visible = True
        Me.colPick.VisibleIndex = 0
        Me.colPick.Width = 60
        Me.colPick.MinWidth = 55
        Me.colPick.ColumnEdit = Me.PickRepository
        Me.colItemName.Name = "colItemName"
        Me.colItemName.FieldName = "ItemName"
        Me.colItemName.Caption = "الدواء"
        Me.colItemName.Visible = True
        Me.colItemName.VisibleIndex = 1
        Me.colItemName.Width = 320
        Me.colItemName.MinWidth = 200
        Me.colSecondName.Name = "colSecondName"
        Me.colSecondName.FieldName = "ItemSecondName"
        Me.colSecondName.Caption = "الاسم الثاني"
        Me.colSecondName.Visible = True
        Me.colSecondName.VisibleIndex = 2
        Me.colSecondName.Width = 180
        Me.colSecondName.MinWidth = 120
        Me.colItemCode.Name = "colItemCode"
        Me.colItemCode.FieldName = "ItemCode"
        Me.colItemCode.Caption = "الكود"
        Me.colItemCode.Visible = True
        Me.colItemCode.VisibleIndex = 3
        Me.colItemCode.Width = 110
        Me.colItemCode.MinWidth = 90
        Me.colUnitName.Name = "colUnitName"
        Me.colUnitName.FieldName = "UnitName"
        Me.colUnitName.Caption = "الوحدة"
        Me.colUnitName.Visible = True
        Me.colUnitName.VisibleIndex = 4
        Me.colUnitName.Width = 80
        Me.colUnitName.MinWidth = 70
        Me.colBalance.Name = "colBalance"
        Me.colBalance.FieldName = "Balance"
        Me.colBalance.Caption = "الرصيد"
        Me.colBalance.Visible = True
        Me.colBalance.VisibleIndex = 5
        Me.colBalance.Width = 80
        Me.colBalance.MinWidth = 70
        Me.colUsed.Name = "colUsed"
        Me.colUsed.FieldName = "UsedCount"
        Me.colUsed.Caption = "وصفاتك"
        Me.colUsed.Visible = True
        Me.colUsed.VisibleIndex = 6
        Me.colUsed.Width = 80
        Me.colUsed.MinWidth = 70
        Me.colItemID.Name = "colItemID"
        Me.colItemID.FieldName = "ItemID"
        Me.colItemID.Visible = False
        Me.View.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colPick, Me.colItemName, Me.colSecondName, Me.colItemCode, Me.colUnitName, Me.colBalance, Me.colUsed, Me.colItemID})
        Me.colUsed.ToolTip = "عدد مرات وصفك لهذا الدواء؛ الأكثر وصفًا يظهر أولًا"
        Me.colItemName.Summary.Add(DevExpress.Data.SummaryItemType.Count, "ItemName", "النتائج: {0:n0}")
        Me.colBalance.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colBalance.DisplayFormat.FormatString = "n0"
        Me.colPick.OptionsColumn.AllowEdit = True
        Me.colPick.OptionsColumn.ShowInCustomizationForm = True
        Me.colPick.AppearanceHeader.Options.UseTextOptions = True
        Me.colPick.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colPick.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colPick.AppearanceCell.Options.UseTextOptions = True
        Me.colPick.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colPick.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.OptionsColumn.AllowEdit = False
        Me.colItemName.OptionsColumn.ShowInCustomizationForm = True
        Me.colItemName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSecondName.OptionsColumn.AllowEdit = False
        Me.colSecondName.OptionsColumn.ShowInCustomizationForm = True
        Me.colSecondName.AppearanceHeader.Options.UseTextOptions = True
        Me.colSecondName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSecondName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSecondName.AppearanceCell.Options.UseTextOptions = True
        Me.colSecondName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSecondName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCode.OptionsColumn.AllowEdit = False
        Me.colItemCode.OptionsColumn.ShowInCustomizationForm = True
        Me.colItemCode.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCode.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCode.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCode.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCode.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCode.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUnitName.OptionsColumn.AllowEdit = False
        Me.colUnitName.OptionsColumn.ShowInCustomizationForm = True
        Me.colUnitName.AppearanceHeader.Options.UseTextOptions = True
        Me.colUnitName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUnitName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUnitName.AppearanceCell.Options.UseTextOptions = True
        Me.colUnitName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUnitName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colBalance.OptionsColumn.AllowEdit = False
        Me.colBalance.OptionsColumn.ShowInCustomizationForm = True
        Me.colBalance.AppearanceHeader.Options.UseTextOptions = True
        Me.colBalance.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBalance.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colBalance.AppearanceCell.Options.UseTextOptions = True
        Me.colBalance.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBalance.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUsed.OptionsColumn.AllowEdit = False
        Me.colUsed.OptionsColumn.ShowInCustomizationForm = True
        Me.colUsed.AppearanceHeader.Options.UseTextOptions = True
        Me.colUsed.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUsed.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUsed.AppearanceCell.Options.UseTextOptions = True
        Me.colUsed.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUsed.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemID.OptionsColumn.AllowEdit = False
        Me.colItemID.OptionsColumn.ShowInCustomizationForm = False
        Me.colItemID.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemID.AppearanceCell.Options.UseTextOptions = True
        Me.colItemID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.View.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.View.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.View.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.View.Appearance.Row.Options.UseTextOptions = True
        Me.View.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.View.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.View.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.View.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.View.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Body.Controls.Add(Me.Grid)
        Me.Body.Controls.Add(Me.SearchBar)
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.Commands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Commands.WrapContents = False
        Me.BtnAddSelected.Name = "BtnAddSelected"
        Me.BtnAddSelected.AccessibleName = "إضافة المحدد"
        Me.BtnAddSelected.Text = "إضافة المحدد"
        Me.BtnAddSelected.ToolTip = "إضافة الأدوية المحددة إلى الوصفة (F10)"
        Me.BtnAddSelected.Size = New System.Drawing.Size(110, 41)
        Me.BtnAddSelected.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnAddSelected.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAddSelected.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnAddSelected.Appearance.Options.UseFont = True
        Me.BtnAddSelected.ImageOptions.SvgImage = CType(resources.GetObject("BtnAddSelected.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnAddSelected.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnAddSelected.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnClearSelection.Name = "BtnClearSelection"
        Me.BtnClearSelection.AccessibleName = "مسح التحديد"
        Me.BtnClearSelection.Text = "مسح التحديد"
        Me.BtnClearSelection.ToolTip = "إلغاء تحديد كل الأدوية"
        Me.BtnClearSelection.Size = New System.Drawing.Size(110, 41)
        Me.BtnClearSelection.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnClearSelection.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClearSelection.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnClearSelection.Appearance.Options.UseFont = True
        Me.BtnClearSelection.ImageOptions.SvgImage = CType(resources.GetObject("BtnClearSelection.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnClearSelection.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnClearSelection.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnAddSelected, Me.BtnClearSelection})
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "اضغط مربع «اختيار» أو مفتاح المسافة لتحديد الدواء، والنقر المزدوج يضيفه مباشرة."
        Me.SearchDelay.Interval = 300
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(980, 620)
        Me.MinimumSize = New System.Drawing.Size(860, 520)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.OS_png
        Me.Name = "FrmMedicinePicker"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "المستشفى | اختيار الأدوية"
        CType(Me.PickRepository, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SelectedOnly.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SearchText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SearchBar.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As Windows.Forms.Panel
    Friend WithEvents SearchBar As Windows.Forms.TableLayoutPanel
    Friend WithEvents SearchLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SearchText As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents SelectedOnly As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents SelectionCount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Grid As DevExpress.XtraGrid.GridControl
    Friend WithEvents View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colPick As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSecondName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemCode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUnitName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBalance As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUsed As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PickRepository As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents Commands As Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnAddSelected As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClearSelection As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SearchDelay As Windows.Forms.Timer
End Class
