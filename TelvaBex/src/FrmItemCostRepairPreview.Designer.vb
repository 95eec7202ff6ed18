<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmItemCostRepairPreview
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmItemCostRepairPreview))
        Me.TopPanel = New DevExpress.XtraEditors.PanelControl()
        Me.LblApplicable = New DevExpress.XtraEditors.LabelControl()
        Me.LblDifference = New DevExpress.XtraEditors.LabelControl()
        Me.LblRows = New DevExpress.XtraEditors.LabelControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColCurrentCost = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColExpectedCost = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColDifference = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColItemMelsavel = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColCalculationMode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColCanApply = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BottomPanel = New DevExpress.XtraEditors.PanelControl()
        Me.BtnApply = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.TopPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TopPanel.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BottomPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BottomPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'TopPanel
        '
        Me.TopPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.TopPanel.Controls.Add(Me.LblApplicable)
        Me.TopPanel.Controls.Add(Me.LblDifference)
        Me.TopPanel.Controls.Add(Me.LblRows)
        Me.TopPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.TopPanel.Location = New System.Drawing.Point(0, 0)
        Me.TopPanel.Name = "TopPanel"
        Me.TopPanel.Size = New System.Drawing.Size(1080, 54)
        Me.TopPanel.TabIndex = 0
        '
        'LblApplicable
        '
        Me.LblApplicable.Appearance.Options.UseTextOptions = True
        Me.LblApplicable.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblApplicable.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblApplicable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblApplicable.Location = New System.Drawing.Point(360, 0)
        Me.LblApplicable.Name = "LblApplicable"
        Me.LblApplicable.Size = New System.Drawing.Size(360, 54)
        Me.LblApplicable.TabIndex = 1
        Me.LblApplicable.Text = "القابل للتصحيح: 0"
        '
        'LblDifference
        '
        Me.LblDifference.Appearance.Options.UseTextOptions = True
        Me.LblDifference.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblDifference.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblDifference.Dock = System.Windows.Forms.DockStyle.Left
        Me.LblDifference.Location = New System.Drawing.Point(0, 0)
        Me.LblDifference.Name = "LblDifference"
        Me.LblDifference.Size = New System.Drawing.Size(360, 54)
        Me.LblDifference.TabIndex = 2
        Me.LblDifference.Text = "صافي فرق التكلفة: 0.000"
        '
        'LblRows
        '
        Me.LblRows.Appearance.Options.UseTextOptions = True
        Me.LblRows.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblRows.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblRows.Dock = System.Windows.Forms.DockStyle.Right
        Me.LblRows.Location = New System.Drawing.Point(720, 0)
        Me.LblRows.Name = "LblRows"
        Me.LblRows.Size = New System.Drawing.Size(360, 54)
        Me.LblRows.TabIndex = 0
        Me.LblRows.Text = "الفروقات المعروضة: 0"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(0, 54)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(1080, 551)
        Me.GridControl1.TabIndex = 1
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColItemID, Me.ColItemName, Me.ColCurrentCost, Me.ColExpectedCost, Me.ColDifference, Me.ColItemMelsavel, Me.ColCalculationMode, Me.ColStatus, Me.ColCanApply})
        Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsBehavior.ReadOnly = True
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView1.OptionsView.ColumnAutoWidth = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowFooter = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'ColItemID
        '
        Me.ColItemID.Caption = "رقم الصنف"
        Me.ColItemID.AppearanceCell.Options.UseTextOptions = True
        Me.ColItemID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColItemID.AppearanceHeader.Options.UseTextOptions = True
        Me.ColItemID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColItemID.FieldName = "ItemID"
        Me.ColItemID.Name = "ColItemID"
        Me.ColItemID.MinWidth = 70
        Me.ColItemID.Visible = True
        Me.ColItemID.VisibleIndex = 0
        Me.ColItemID.Width = 90
        '
        'ColItemName
        '
        Me.ColItemName.Caption = "اسم الصنف"
        Me.ColItemName.AppearanceCell.Options.UseTextOptions = True
        Me.ColItemName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColItemName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColItemName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColItemName.FieldName = "ItemName"
        Me.ColItemName.Name = "ColItemName"
        Me.ColItemName.MinWidth = 220
        Me.ColItemName.Visible = True
        Me.ColItemName.VisibleIndex = 1
        Me.ColItemName.Width = 260
        '
        'ColCurrentCost
        '
        Me.ColCurrentCost.Caption = "التكلفة الحالية"
        Me.ColCurrentCost.AppearanceCell.Options.UseTextOptions = True
        Me.ColCurrentCost.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCurrentCost.AppearanceHeader.Options.UseTextOptions = True
        Me.ColCurrentCost.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCurrentCost.DisplayFormat.FormatString = "n3"
        Me.ColCurrentCost.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.ColCurrentCost.FieldName = "CurrentCost"
        Me.ColCurrentCost.Name = "ColCurrentCost"
        Me.ColCurrentCost.MinWidth = 90
        Me.ColCurrentCost.Visible = True
        Me.ColCurrentCost.VisibleIndex = 2
        Me.ColCurrentCost.Width = 105
        '
        'ColExpectedCost
        '
        Me.ColExpectedCost.Caption = "التكلفة الصحيحة"
        Me.ColExpectedCost.AppearanceCell.Options.UseTextOptions = True
        Me.ColExpectedCost.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColExpectedCost.AppearanceHeader.Options.UseTextOptions = True
        Me.ColExpectedCost.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColExpectedCost.DisplayFormat.FormatString = "n3"
        Me.ColExpectedCost.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.ColExpectedCost.FieldName = "ExpectedCost"
        Me.ColExpectedCost.Name = "ColExpectedCost"
        Me.ColExpectedCost.MinWidth = 90
        Me.ColExpectedCost.Visible = True
        Me.ColExpectedCost.VisibleIndex = 3
        Me.ColExpectedCost.Width = 105
        '
        'ColDifference
        '
        Me.ColDifference.Caption = "الفرق"
        Me.ColDifference.AppearanceCell.Options.UseTextOptions = True
        Me.ColDifference.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDifference.AppearanceHeader.Options.UseTextOptions = True
        Me.ColDifference.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDifference.DisplayFormat.FormatString = "n3"
        Me.ColDifference.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.ColDifference.FieldName = "Difference"
        Me.ColDifference.Name = "ColDifference"
        Me.ColDifference.MinWidth = 85
        Me.ColDifference.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Difference", "{0:n3}")})
        Me.ColDifference.Visible = True
        Me.ColDifference.VisibleIndex = 4
        Me.ColDifference.Width = 100
        '
        'ColItemMelsavel
        '
        Me.ColItemMelsavel.Caption = "الرصيد"
        Me.ColItemMelsavel.AppearanceCell.Options.UseTextOptions = True
        Me.ColItemMelsavel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColItemMelsavel.AppearanceHeader.Options.UseTextOptions = True
        Me.ColItemMelsavel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColItemMelsavel.DisplayFormat.FormatString = "n3"
        Me.ColItemMelsavel.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.ColItemMelsavel.FieldName = "ItemMelsavel"
        Me.ColItemMelsavel.Name = "ColItemMelsavel"
        Me.ColItemMelsavel.MinWidth = 85
        Me.ColItemMelsavel.Visible = True
        Me.ColItemMelsavel.VisibleIndex = 5
        Me.ColItemMelsavel.Width = 90
        '
        'ColCalculationMode
        '
        Me.ColCalculationMode.Caption = "طريقة الحساب"
        Me.ColCalculationMode.AppearanceCell.Options.UseTextOptions = True
        Me.ColCalculationMode.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCalculationMode.AppearanceHeader.Options.UseTextOptions = True
        Me.ColCalculationMode.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColCalculationMode.FieldName = "CalculationMode"
        Me.ColCalculationMode.Name = "ColCalculationMode"
        Me.ColCalculationMode.MinWidth = 110
        Me.ColCalculationMode.Visible = True
        Me.ColCalculationMode.VisibleIndex = 6
        Me.ColCalculationMode.Width = 120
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
        Me.ColStatus.MinWidth = 120
        Me.ColStatus.Visible = True
        Me.ColStatus.VisibleIndex = 7
        Me.ColStatus.Width = 170
        '
        'ColCanApply
        '
        Me.ColCanApply.FieldName = "CanApply"
        Me.ColCanApply.Name = "ColCanApply"
        Me.ColCanApply.OptionsColumn.ShowInCustomizationForm = False
        '
        'BottomPanel
        '
        Me.BottomPanel.Controls.Add(Me.BtnApply)
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomPanel.Location = New System.Drawing.Point(0, 605)
        Me.BottomPanel.Name = "BottomPanel"
        Me.BottomPanel.Size = New System.Drawing.Size(1080, 45)
        Me.BottomPanel.TabIndex = 2
        '
        'BtnApply
        '
        Me.BtnApply.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnApply.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnApply.ImageOptions.SvgImage = CType(resources.GetObject("BtnApply.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnApply.Location = New System.Drawing.Point(976, 2)
        Me.BtnApply.Name = "BtnApply"
        Me.BtnApply.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnApply.Size = New System.Drawing.Size(51, 41)
        Me.BtnApply.TabIndex = 0
        Me.BtnApply.ToolTip = "تطبيق تصحيح تكلفة الأصناف"
        '
        'FrmItemCostRepairPreview
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.KeyPreview = True
        Me.ClientSize = New System.Drawing.Size(1080, 650)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.BottomPanel)
        Me.Controls.Add(Me.TopPanel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(900, 560)
        Me.Name = "FrmItemCostRepairPreview"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "معاينة تصحيح تكلفة الأصناف"
        CType(Me.TopPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TopPanel.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BottomPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BottomPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TopPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents LblApplicable As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblDifference As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblRows As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColItemID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCurrentCost As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColExpectedCost As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDifference As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColItemMelsavel As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCalculationMode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCanApply As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BottomPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnApply As DevExpress.XtraEditors.SimpleButton
End Class
