<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmBranchDocCompare
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmBranchDocCompare))
        Me.components = New System.ComponentModel.Container()
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.Sides = New System.Windows.Forms.TableLayoutPanel()
        Me.CompanyGroup = New DevExpress.XtraEditors.GroupControl()
        Me.CompanyGrid = New DevExpress.XtraGrid.GridControl()
        Me.CompanyView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColCoSection = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColCoField = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColCoValue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BranchGroup = New DevExpress.XtraEditors.GroupControl()
        Me.BranchGrid = New DevExpress.XtraGrid.GridControl()
        Me.BranchView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColBrSection = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColBrField = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColBrValue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.TableLayoutPanel()
        Me.ApplyButton = New DevExpress.XtraEditors.SimpleButton()
        Me.KeepButton = New DevExpress.XtraEditors.SimpleButton()
        Me.CloseButton = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.CompanyGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CompanyGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CompanyView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Sides.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.HeaderLabel.Text = "قارن النسختين"
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.DescriptionLabel.Text = "غُيِّر هذا المستند في الشركة أثناء انقطاع الفرع. اختر النسخة الصحيحة."
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.Body.Controls.Add(Me.Sides)
        '
        'Sides
        '
        Me.Sides.Name = "Sides"
        Me.Sides.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Sides.ColumnCount = 2
        Me.Sides.RowCount = 1
        Me.Sides.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Sides.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.Sides.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Sides.Controls.Add(Me.CompanyGroup, 0, 0)
        Me.Sides.Controls.Add(Me.BranchGroup, 1, 0)
        '
        'CompanyGroup
        '
        Me.CompanyGroup.Name = "CompanyGroup"
        Me.CompanyGroup.Text = "نسخة الشركة الآن"
        Me.CompanyGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CompanyGroup.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.CompanyGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.CompanyGroup.AppearanceCaption.Options.UseFont = True
        Me.CompanyGroup.Controls.Add(Me.CompanyGrid)
        '
        'CompanyGrid
        '
        Me.CompanyGrid.Name = "CompanyGrid"
        Me.CompanyGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CompanyGrid.MainView = Me.CompanyView
        Me.CompanyGrid.ViewCollection.Add(Me.CompanyView)
        '
        'CompanyView
        '
        Me.CompanyView.Name = "CompanyView"
        Me.CompanyView.GridControl = Me.CompanyGrid
        Me.CompanyView.OptionsBehavior.Editable = False
        Me.CompanyView.OptionsBehavior.ReadOnly = True
        Me.CompanyView.OptionsView.ShowGroupPanel = False
        Me.CompanyView.OptionsView.ShowIndicator = False
        Me.CompanyView.OptionsView.RowAutoHeight = False
        Me.CompanyView.OptionsView.ColumnAutoWidth = True
        Me.CompanyView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.CompanyView.OptionsCustomization.AllowGroup = False
        Me.CompanyView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.CompanyView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColCoSection, Me.ColCoField, Me.ColCoValue})
        Me.CompanyView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.CompanyView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CompanyView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CompanyView.Appearance.Row.Options.UseTextOptions = True
        Me.CompanyView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CompanyView.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'ColCoSection
        '
        Me.ColCoSection.Name = "ColCoSection"
        Me.ColCoSection.FieldName = "Section"
        Me.ColCoSection.Caption = "البند"
        Me.ColCoSection.Visible = True
        Me.ColCoSection.VisibleIndex = 0
        Me.ColCoSection.Width = 150
        Me.ColCoSection.MinWidth = 70
        Me.ColCoSection.AppearanceHeader.Options.UseTextOptions = True
        Me.ColCoSection.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCoSection.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ColCoSection.AppearanceCell.Options.UseTextOptions = True
        Me.ColCoSection.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCoSection.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'ColCoField
        '
        Me.ColCoField.Name = "ColCoField"
        Me.ColCoField.FieldName = "Field"
        Me.ColCoField.Caption = "الحقل"
        Me.ColCoField.Visible = True
        Me.ColCoField.VisibleIndex = 1
        Me.ColCoField.Width = 110
        Me.ColCoField.MinWidth = 70
        Me.ColCoField.AppearanceHeader.Options.UseTextOptions = True
        Me.ColCoField.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCoField.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ColCoField.AppearanceCell.Options.UseTextOptions = True
        Me.ColCoField.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCoField.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'ColCoValue
        '
        Me.ColCoValue.Name = "ColCoValue"
        Me.ColCoValue.FieldName = "Value"
        Me.ColCoValue.Caption = "القيمة"
        Me.ColCoValue.Visible = True
        Me.ColCoValue.VisibleIndex = 2
        Me.ColCoValue.Width = 170
        Me.ColCoValue.MinWidth = 70
        Me.ColCoValue.AppearanceHeader.Options.UseTextOptions = True
        Me.ColCoValue.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCoValue.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ColCoValue.AppearanceCell.Options.UseTextOptions = True
        Me.ColCoValue.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCoValue.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'BranchGroup
        '
        Me.BranchGroup.Name = "BranchGroup"
        Me.BranchGroup.Text = "نسخة الفرع"
        Me.BranchGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BranchGroup.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.BranchGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.BranchGroup.AppearanceCaption.Options.UseFont = True
        Me.BranchGroup.Controls.Add(Me.BranchGrid)
        '
        'BranchGrid
        '
        Me.BranchGrid.Name = "BranchGrid"
        Me.BranchGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BranchGrid.MainView = Me.BranchView
        Me.BranchGrid.ViewCollection.Add(Me.BranchView)
        '
        'BranchView
        '
        Me.BranchView.Name = "BranchView"
        Me.BranchView.GridControl = Me.BranchGrid
        Me.BranchView.OptionsBehavior.Editable = False
        Me.BranchView.OptionsBehavior.ReadOnly = True
        Me.BranchView.OptionsView.ShowGroupPanel = False
        Me.BranchView.OptionsView.ShowIndicator = False
        Me.BranchView.OptionsView.RowAutoHeight = False
        Me.BranchView.OptionsView.ColumnAutoWidth = True
        Me.BranchView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.BranchView.OptionsCustomization.AllowGroup = False
        Me.BranchView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.BranchView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColBrSection, Me.ColBrField, Me.ColBrValue})
        Me.BranchView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.BranchView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BranchView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BranchView.Appearance.Row.Options.UseTextOptions = True
        Me.BranchView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BranchView.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'ColBrSection
        '
        Me.ColBrSection.Name = "ColBrSection"
        Me.ColBrSection.FieldName = "Section"
        Me.ColBrSection.Caption = "البند"
        Me.ColBrSection.Visible = True
        Me.ColBrSection.VisibleIndex = 0
        Me.ColBrSection.Width = 150
        Me.ColBrSection.MinWidth = 70
        Me.ColBrSection.AppearanceHeader.Options.UseTextOptions = True
        Me.ColBrSection.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColBrSection.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ColBrSection.AppearanceCell.Options.UseTextOptions = True
        Me.ColBrSection.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColBrSection.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'ColBrField
        '
        Me.ColBrField.Name = "ColBrField"
        Me.ColBrField.FieldName = "Field"
        Me.ColBrField.Caption = "الحقل"
        Me.ColBrField.Visible = True
        Me.ColBrField.VisibleIndex = 1
        Me.ColBrField.Width = 110
        Me.ColBrField.MinWidth = 70
        Me.ColBrField.AppearanceHeader.Options.UseTextOptions = True
        Me.ColBrField.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColBrField.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ColBrField.AppearanceCell.Options.UseTextOptions = True
        Me.ColBrField.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColBrField.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'ColBrValue
        '
        Me.ColBrValue.Name = "ColBrValue"
        Me.ColBrValue.FieldName = "Value"
        Me.ColBrValue.Caption = "القيمة"
        Me.ColBrValue.Visible = True
        Me.ColBrValue.VisibleIndex = 2
        Me.ColBrValue.Width = 170
        Me.ColBrValue.MinWidth = 70
        Me.ColBrValue.AppearanceHeader.Options.UseTextOptions = True
        Me.ColBrValue.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColBrValue.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ColBrValue.AppearanceCell.Options.UseTextOptions = True
        Me.ColBrValue.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColBrValue.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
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
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.RowCount = 1
        Me.Commands.ColumnCount = 4
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Commands.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Commands.Controls.Add(Me.ApplyButton, 0, 0)
        Me.Commands.Controls.Add(Me.KeepButton, 1, 0)
        Me.Commands.Controls.Add(Me.CloseButton, 2, 0)
        '
        'ApplyButton
        '
        Me.ApplyButton.Name = "ApplyButton"
        Me.ApplyButton.AccessibleName = "اعتمد نسخة الفرع"
        Me.ApplyButton.Text = "اعتمد نسخة الفرع"
        Me.ApplyButton.ToolTip = "يطبّق تعديل الفرع على المستند في الشركة بدل نسخة الشركة الحالية، كأنه عُدِّل في ا" &
    "لشركة"
        Me.ApplyButton.Size = New System.Drawing.Size(160, 41)
        Me.ApplyButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.ApplyButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.ApplyButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.ApplyButton.Appearance.Options.UseFont = True
        Me.ApplyButton.ImageOptions.SvgImage = CType(resources.GetObject("ApplyButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ApplyButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.ApplyButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        '
        'KeepButton
        '
        Me.KeepButton.Name = "KeepButton"
        Me.KeepButton.AccessibleName = "أبقِ نسخة الشركة"
        Me.KeepButton.Text = "أبقِ نسخة الشركة"
        Me.KeepButton.ToolTip = "يُبقي المستند في الشركة كما هو الآن ولا يطبّق تعديل الفرع عليه"
        Me.KeepButton.Size = New System.Drawing.Size(160, 41)
        Me.KeepButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.KeepButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.KeepButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.KeepButton.Appearance.Options.UseFont = True
        Me.KeepButton.ImageOptions.SvgImage = CType(resources.GetObject("KeepButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.KeepButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.KeepButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        '
        'CloseButton
        '
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.AccessibleName = "إغلاق"
        Me.CloseButton.Text = "إغلاق"
        Me.CloseButton.ToolTip = "إغلاق النافذة دون اختيار؛ يبقى الطلب في مركز المزامنة"
        Me.CloseButton.Size = New System.Drawing.Size(160, 41)
        Me.CloseButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.CloseButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.CloseButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.CloseButton.Appearance.Options.UseFont = True
        Me.CloseButton.ImageOptions.SvgImage = CType(resources.GetObject("CloseButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.CloseButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.CloseButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        '
        'FrmBranchDocCompare
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1100, 640)
        Me.MinimumSize = New System.Drawing.Size(940, 520)
        Me.CancelButton = Me.CloseButton
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.Name = "FrmBranchDocCompare"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "مركز المزامنة | قارن النسختين"
        CType(Me.CompanyGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CompanyGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CompanyView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Body.ResumeLayout(False)
        Me.Sides.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents Sides As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CompanyGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents CompanyGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents CompanyView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColCoSection As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCoField As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCoValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BranchGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents BranchGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents BranchView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColBrSection As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColBrField As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColBrValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ApplyButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents KeepButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CloseButton As DevExpress.XtraEditors.SimpleButton
End Class
