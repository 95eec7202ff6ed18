<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmChooseBranch
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmChooseBranch))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.GridGroup = New DevExpress.XtraEditors.GroupControl()
        Me.Grid = New DevExpress.XtraGrid.GridControl()
        Me.View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.CommandPanel = New DevExpress.XtraEditors.PanelControl()
        Me.BtnEnter = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.GridGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GridGroup.SuspendLayout()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.View, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CommandPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CommandPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "اختيار الفرع"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "اختر الفرع الذي تعمل فيه الآن؛ تُسجَّل مستنداتك عليه وتظهر لك دفاتره ومخازنه."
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
        Me.View.OptionsView.ShowGroupPanel = False
        Me.View.OptionsView.ShowIndicator = False
        Me.View.OptionsView.ColumnAutoWidth = True
        Me.View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.View.OptionsCustomization.AllowGroup = False
        Me.View.RowHeight = 32
        '
        'colBranchID
        '
        Me.colBranchID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBranchID.Name = "colBranchID"
        Me.colBranchID.FieldName = "BranchID"
        Me.colBranchID.Visible = False
        Me.View.Columns.Add(Me.colBranchID)
        '
        'colBranchNo
        '
        Me.colBranchNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBranchNo.Name = "colBranchNo"
        Me.colBranchNo.FieldName = "BranchNo"
        Me.colBranchNo.Caption = "الكود"
        Me.colBranchNo.Visible = True
        Me.colBranchNo.VisibleIndex = 0
        Me.colBranchNo.Width = 80
        Me.colBranchNo.MinWidth = 60
        Me.View.Columns.Add(Me.colBranchNo)
        '
        'colBranchName
        '
        Me.colBranchName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBranchName.Name = "colBranchName"
        Me.colBranchName.FieldName = "BranchName"
        Me.colBranchName.Caption = "الفرع"
        Me.colBranchName.Visible = True
        Me.colBranchName.VisibleIndex = 1
        Me.colBranchName.Width = 220
        Me.colBranchName.MinWidth = 150
        Me.View.Columns.Add(Me.colBranchName)
        '
        'colBranchAddress
        '
        Me.colBranchAddress = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBranchAddress.Name = "colBranchAddress"
        Me.colBranchAddress.FieldName = "BranchAddress"
        Me.colBranchAddress.Caption = "العنوان"
        Me.colBranchAddress.Visible = True
        Me.colBranchAddress.VisibleIndex = 2
        Me.colBranchAddress.Width = 240
        Me.colBranchAddress.MinWidth = 120
        Me.View.Columns.Add(Me.colBranchAddress)
        '
        'heads (centered)
        '
        Me.colBranchID.AppearanceHeader.Options.UseTextOptions = True
        Me.colBranchID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBranchID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colBranchID.AppearanceCell.Options.UseTextOptions = True
        Me.colBranchID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBranchID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center

        Me.colBranchNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colBranchNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBranchNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colBranchNo.AppearanceCell.Options.UseTextOptions = True
        Me.colBranchNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBranchNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center

        Me.colBranchName.AppearanceHeader.Options.UseTextOptions = True
        Me.colBranchName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBranchName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colBranchName.AppearanceCell.Options.UseTextOptions = True
        Me.colBranchName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBranchName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center

        Me.colBranchAddress.AppearanceHeader.Options.UseTextOptions = True
        Me.colBranchAddress.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBranchAddress.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colBranchAddress.AppearanceCell.Options.UseTextOptions = True
        Me.colBranchAddress.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBranchAddress.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center

        '
        'GridGroup
        '
        Me.GridGroup.Name = "GridGroup"
        Me.GridGroup.Text = "الفروع المتاحة لك"
        Me.GridGroup.Padding = New System.Windows.Forms.Padding(2)
        Me.GridGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.GridGroup.AppearanceCaption.Options.UseFont = True
        Me.GridGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridGroup.Controls.Add(Me.Grid)
        '
        'CommandPanel
        '
        Me.CommandPanel.Name = "CommandPanel"
        Me.CommandPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CommandPanel.MinimumSize = New System.Drawing.Size(0, 45)
        Me.CommandPanel.MaximumSize = New System.Drawing.Size(0, 45)
        Me.CommandPanel.Size = New System.Drawing.Size(620, 45)
        '
        'BtnEnter
        '
        Me.BtnEnter.Name = "BtnEnter"
        Me.BtnEnter.AccessibleName = "دخول بالفرع المحدد (Enter)"
        Me.BtnEnter.ToolTip = "دخول بالفرع المحدد (Enter)"
        Me.BtnEnter.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnEnter.Size = New System.Drawing.Size(51, 41)
        Me.BtnEnter.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnEnter.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnEnter.ImageOptions.SvgImage = CType(resources.GetObject("BtnEnter.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnEnter.TabStop = False
        Me.BtnEnter.TabStop = True
        Me.CommandPanel.Controls.Add(Me.BtnEnter)
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "انقر على الفرع مرتين أو اضغط Enter. يمكنك التبديل لاحقًا من شريط الحالة أسفل الشاشة الرئيسية."
        '
        'FrmChooseBranch
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(620, 400)
        Me.MinimumSize = New System.Drawing.Size(560, 360)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.Controls.Add(Me.GridGroup)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.CommandPanel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmChooseBranch"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "تسجيل الدخول | اختيار الفرع"
        CType(Me.View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GridGroup.ResumeLayout(False)
        CType(Me.CommandPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CommandPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GridGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Grid As DevExpress.XtraGrid.GridControl
    Friend WithEvents View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents CommandPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnEnter As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents colBranchID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBranchNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBranchName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBranchAddress As DevExpress.XtraGrid.Columns.GridColumn
End Class
