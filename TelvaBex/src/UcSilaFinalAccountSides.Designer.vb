<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcSilaFinalAccountSides
    Inherits DevExpress.XtraEditors.XtraUserControl

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UcSilaFinalAccountSides))
        Me.StatementViewport = New System.Windows.Forms.TableLayoutPanel()
        Me.StatementSheet = New System.Windows.Forms.Panel()
        Me.StatementTree = New DevExpress.XtraTreeList.TreeList()
        Me.StatementColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.PartialColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.TotalColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.LevelLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DisplayLevel = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ExpandButton = New DevExpress.XtraEditors.SimpleButton()
        Me.CollapseButton = New DevExpress.XtraEditors.SimpleButton()
        Me.DifferenceLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ExportButton = New DevExpress.XtraEditors.SimpleButton()
        Me.DesignButton = New DevExpress.XtraEditors.SimpleButton()
        Me.SuspendLayout()
        Me.StatementViewport.SuspendLayout()
        Me.StatementSheet.SuspendLayout()
        Me.Commands.SuspendLayout()
        CType(Me.DisplayLevel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatementTree, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Enabled = False
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Top
        Me.Commands.Height = 44
        Me.Commands.Padding = New System.Windows.Forms.Padding(8, 5, 8, 5)
        Me.Commands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.Commands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Commands.WrapContents = True
        '
        'LevelLabel
        '
        Me.LevelLabel.Name = "LevelLabel"
        Me.LevelLabel.Text = "مستوى العرض:"
        Me.LevelLabel.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.LevelLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LevelLabel.Appearance.Options.UseTextOptions = True
        Me.LevelLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LevelLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LevelLabel.Size = New System.Drawing.Size(86, 28)
        Me.LevelLabel.Margin = New System.Windows.Forms.Padding(2, 3, 3, 3)
        '
        'DisplayLevel
        '
        Me.DisplayLevel.Name = "DisplayLevel"
        Me.DisplayLevel.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.DisplayLevel.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DisplayLevel.Properties.AutoHeight = False
        Me.DisplayLevel.Properties.Buttons.Clear()
        Me.DisplayLevel.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Down))
        Me.DisplayLevel.Properties.NullText = ""
        Me.DisplayLevel.Size = New System.Drawing.Size(145, 28)
        Me.DisplayLevel.Margin = New System.Windows.Forms.Padding(3)
        Me.DisplayLevel.ToolTip = "اختر عدد مستويات الحسابات الظاهرة في هذه القائمة"
        Me.DisplayLevel.AccessibleName = "مستوى العرض"
        '
        'ExpandButton
        '
        Me.ExpandButton.Name = "ExpandButton"
        Me.ExpandButton.Text = "توسيع الكل"
        Me.ExpandButton.ToolTip = "إظهار تفاصيل جميع الحسابات"
        Me.ExpandButton.Size = New System.Drawing.Size(125, 28)
        Me.ExpandButton.ImageOptions.SvgImage = CType(resources.GetObject("ExpandSvg"), DevExpress.Utils.Svg.SvgImage)
        Me.ExpandButton.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.ExpandButton.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        '
        'CollapseButton
        '
        Me.CollapseButton.Name = "CollapseButton"
        Me.CollapseButton.Text = "طي الكل"
        Me.CollapseButton.ToolTip = "طي التفاصيل إلى المستوى الثاني"
        Me.CollapseButton.Size = New System.Drawing.Size(125, 28)
        Me.CollapseButton.ImageOptions.SvgImage = CType(resources.GetObject("CollapseSvg"), DevExpress.Utils.Svg.SvgImage)
        Me.CollapseButton.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.CollapseButton.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        '
        'ExportButton
        '
        Me.ExportButton.Name = "ExportButton"
        Me.ExportButton.Text = "تصدير إكسل"
        Me.ExportButton.ToolTip = "تصدير إكسل"
        Me.ExportButton.Size = New System.Drawing.Size(125, 28)
        Me.ExportButton.ImageOptions.SvgImage = CType(resources.GetObject("ExportSvg"), DevExpress.Utils.Svg.SvgImage)
        Me.ExportButton.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.ExportButton.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        '
        'DesignButton
        '
        Me.DesignButton.Name = "DesignButton"
        Me.DesignButton.Text = "تصميم التقرير"
        Me.DesignButton.ToolTip = "تصميم التقرير"
        Me.DesignButton.Size = New System.Drawing.Size(125, 28)
        Me.DesignButton.ImageOptions.SvgImage = CType(resources.GetObject("DesignSvg"), DevExpress.Utils.Svg.SvgImage)
        Me.DesignButton.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.DesignButton.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.DesignButton.Visible = False
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.LevelLabel,
                                                                           Me.DisplayLevel,
                                                                           Me.ExpandButton,
                                                                           Me.CollapseButton,
                                                                           Me.ExportButton,
                                                                           Me.DesignButton})
        '
        'DifferenceLabel
        '
        Me.DifferenceLabel.Name = "DifferenceLabel"
        Me.DifferenceLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DifferenceLabel.Padding = New System.Windows.Forms.Padding(8, 4, 8, 4)
        Me.DifferenceLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DifferenceLabel.Height = 30
        Me.DifferenceLabel.Visible = False
        '
        'StatementTree
        '
        Me.StatementTree.Name = "StatementTree"
        Me.StatementTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatementTree.KeyFieldName = "NodeId"
        Me.StatementTree.ParentFieldName = "ParentNodeId"
        Me.StatementTree.OptionsBehavior.Editable = False
        Me.StatementTree.OptionsView.ShowIndicator = False
        Me.StatementTree.OptionsView.ShowVertLines = False
        Me.StatementTree.OptionsView.ShowHorzLines = True
        Me.StatementTree.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.StatementTree.OptionsCustomization.AllowSort = False
        Me.StatementTree.RowHeight = 34
        Me.StatementTree.ColumnPanelRowHeight = 36
        Me.StatementTree.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.StatementTree.Appearance.Row.Options.UseFont = True
        Me.StatementTree.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 10.5!, System.Drawing.FontStyle.Bold)
        Me.StatementTree.Appearance.HeaderPanel.Options.UseFont = True
        '
        'StatementColumn
        '
        Me.StatementColumn.Name = "StatementColumn"
        Me.StatementColumn.FieldName = "Caption"
        Me.StatementColumn.Caption = "البيان"
        Me.StatementColumn.Width = 620
        Me.StatementColumn.VisibleIndex = 0
        Me.StatementColumn.MinWidth = 200
        Me.StatementColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StatementColumn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatementColumn.AppearanceCell.Options.UseTextOptions = True
        Me.StatementColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StatementColumn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatementColumn.AppearanceHeader.Options.UseTextOptions = True
        '
        'PartialColumn
        '
        Me.PartialColumn.Name = "PartialColumn"
        Me.PartialColumn.FieldName = "PartialAmount"
        Me.PartialColumn.Caption = "جزئي"
        Me.PartialColumn.Format.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.PartialColumn.MinWidth = 130
        Me.PartialColumn.Width = 130
        Me.PartialColumn.VisibleIndex = 1
        Me.PartialColumn.OptionsColumn.FixedWidth = True
        Me.PartialColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PartialColumn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PartialColumn.AppearanceCell.Options.UseTextOptions = True
        Me.PartialColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PartialColumn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PartialColumn.AppearanceHeader.Options.UseTextOptions = True
        '
        'TotalColumn
        '
        Me.TotalColumn.Name = "TotalColumn"
        Me.TotalColumn.FieldName = "TotalAmount"
        Me.TotalColumn.Caption = "كلي"
        Me.TotalColumn.Format.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.TotalColumn.MinWidth = 140
        Me.TotalColumn.Width = 140
        Me.TotalColumn.VisibleIndex = 2
        Me.TotalColumn.OptionsColumn.FixedWidth = True
        Me.TotalColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalColumn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalColumn.AppearanceCell.Options.UseTextOptions = True
        Me.TotalColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalColumn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalColumn.AppearanceHeader.Options.UseTextOptions = True
        Me.StatementTree.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {
            Me.StatementColumn,
            Me.PartialColumn,
            Me.TotalColumn})
        '
        'UcSilaFinalAccountSides
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "UcSilaFinalAccountSides"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Size = New System.Drawing.Size(1040, 560)
        Me.Padding = New System.Windows.Forms.Padding(10, 2, 10, 8)
        '
        'StatementViewport
        '
        Me.StatementViewport.Name = "StatementViewport"
        Me.StatementViewport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatementViewport.ColumnCount = 3
        Me.StatementViewport.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.StatementViewport.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 1000.0!))
        Me.StatementViewport.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.StatementViewport.RowCount = 1
        Me.StatementViewport.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'StatementSheet
        '
        Me.StatementSheet.Name = "StatementSheet"
        Me.StatementSheet.Margin = New System.Windows.Forms.Padding(0)
        Me.StatementSheet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatementSheet.Controls.Add(Me.StatementTree)
        Me.StatementSheet.Controls.Add(Me.DifferenceLabel)
        Me.StatementSheet.Controls.Add(Me.Commands)
        Me.StatementViewport.Controls.Add(Me.StatementSheet, 1, 0)
        Me.Controls.Add(Me.StatementViewport)
        CType(Me.StatementTree, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DisplayLevel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Commands.ResumeLayout(False)
        Me.Commands.PerformLayout()
        Me.StatementSheet.ResumeLayout(False)
        Me.StatementViewport.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents StatementViewport As System.Windows.Forms.TableLayoutPanel
    Private StatementSheet As System.Windows.Forms.Panel
    Friend WithEvents StatementTree As DevExpress.XtraTreeList.TreeList
    Friend WithEvents StatementColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents PartialColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TotalColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents LevelLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DisplayLevel As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ExpandButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CollapseButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DifferenceLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ExportButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DesignButton As DevExpress.XtraEditors.SimpleButton
End Class
