<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmItemJardValueAudit
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmItemJardValueAudit))
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colDocumentDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSheetName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStoreName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnitKmia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBaseItemCost = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colRecordedItemCost = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colRecordedValue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCorrectValue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDifferenceValue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSourceQaidID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCorrectionQaidID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCorrectionStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnCorrect = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(0, 0)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(1184, 666)
        Me.GridControl1.TabIndex = 0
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
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colDocumentDate, Me.colDocumentNo, Me.colSheetName, Me.colStoreName, Me.colItemName, Me.colUnitName, Me.colUnitKmia, Me.colBaseItemCost, Me.colRecordedItemCost, Me.colRecordedValue, Me.colCorrectValue, Me.colDifferenceValue, Me.colSourceQaidID, Me.colCorrectionQaidID, Me.colCorrectionStatus})
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsBehavior.ReadOnly = True
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView1.OptionsView.ColumnAutoWidth = False
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowFooter = True
        Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        '
        'colDocumentDate
        '
        Me.colDocumentDate.Caption = "التاريخ"
        Me.colDocumentDate.FieldName = "DocumentDate"
        Me.colDocumentDate.Visible = True
        Me.colDocumentDate.VisibleIndex = 0
        Me.colDocumentDate.Width = 90
        '
        'colDocumentNo
        '
        Me.colDocumentNo.Caption = "رقم المستند"
        Me.colDocumentNo.FieldName = "DocumentNo"
        Me.colDocumentNo.Visible = True
        Me.colDocumentNo.VisibleIndex = 1
        Me.colDocumentNo.Width = 95
        '
        'colSheetName
        '
        Me.colSheetName.Caption = "الدفتر"
        Me.colSheetName.FieldName = "SheetName"
        Me.colSheetName.Visible = True
        Me.colSheetName.VisibleIndex = 2
        Me.colSheetName.Width = 120
        '
        'colStoreName
        '
        Me.colStoreName.Caption = "المخزن"
        Me.colStoreName.FieldName = "StoreName"
        Me.colStoreName.Visible = True
        Me.colStoreName.VisibleIndex = 3
        Me.colStoreName.Width = 110
        '
        'colItemName
        '
        Me.colItemName.Caption = "الصنف"
        Me.colItemName.FieldName = "ItemName"
        Me.colItemName.Visible = True
        Me.colItemName.VisibleIndex = 4
        Me.colItemName.Width = 170
        '
        'colUnitName
        '
        Me.colUnitName.Caption = "الوحدة"
        Me.colUnitName.FieldName = "UnitName"
        Me.colUnitName.Visible = True
        Me.colUnitName.VisibleIndex = 5
        Me.colUnitName.Width = 80
        '
        'colUnitKmia
        '
        Me.colUnitKmia.Caption = "المعامل"
        Me.colUnitKmia.FieldName = "UnitKmia"
        Me.colUnitKmia.Visible = True
        Me.colUnitKmia.VisibleIndex = 6
        Me.colUnitKmia.Width = 75
        '
        'colBaseItemCost
        '
        Me.colBaseItemCost.Caption = "تكلفة الأساس"
        Me.colBaseItemCost.FieldName = "BaseItemCost"
        Me.colBaseItemCost.Visible = True
        Me.colBaseItemCost.VisibleIndex = 7
        Me.colBaseItemCost.Width = 90
        '
        'colRecordedItemCost
        '
        Me.colRecordedItemCost.Caption = "التكلفة المسجلة"
        Me.colRecordedItemCost.FieldName = "RecordedItemCost"
        Me.colRecordedItemCost.Visible = True
        Me.colRecordedItemCost.VisibleIndex = 8
        Me.colRecordedItemCost.Width = 100
        '
        'colRecordedValue
        '
        Me.colRecordedValue.Caption = "القيمة المسجلة"
        Me.colRecordedValue.FieldName = "RecordedValue"
        Me.colRecordedValue.Visible = True
        Me.colRecordedValue.VisibleIndex = 9
        Me.colRecordedValue.Width = 100
        '
        'colCorrectValue
        '
        Me.colCorrectValue.Caption = "القيمة الصحيحة"
        Me.colCorrectValue.FieldName = "CorrectValue"
        Me.colCorrectValue.Visible = True
        Me.colCorrectValue.VisibleIndex = 10
        Me.colCorrectValue.Width = 100
        '
        'colDifferenceValue
        '
        Me.colDifferenceValue.Caption = "فرق التصحيح"
        Me.colDifferenceValue.FieldName = "DifferenceValue"
        Me.colDifferenceValue.Visible = True
        Me.colDifferenceValue.VisibleIndex = 11
        Me.colDifferenceValue.Width = 100
        '
        'colSourceQaidID
        '
        Me.colSourceQaidID.Caption = "القيد الأصلي"
        Me.colSourceQaidID.FieldName = "SourceQaidID"
        Me.colSourceQaidID.Visible = True
        Me.colSourceQaidID.VisibleIndex = 12
        Me.colSourceQaidID.Width = 85
        '
        'colCorrectionQaidID
        '
        Me.colCorrectionQaidID.Caption = "قيد التصحيح"
        Me.colCorrectionQaidID.FieldName = "CorrectionQaidID"
        Me.colCorrectionQaidID.Visible = True
        Me.colCorrectionQaidID.VisibleIndex = 13
        Me.colCorrectionQaidID.Width = 90
        '
        'colCorrectionStatus
        '
        Me.colCorrectionStatus.Caption = "الحالة"
        Me.colCorrectionStatus.FieldName = "CorrectionStatus"
        Me.colCorrectionStatus.Visible = True
        Me.colCorrectionStatus.VisibleIndex = 14
        Me.colCorrectionStatus.Width = 190
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnCorrect)
        Me.PanelControl1.Controls.Add(Me.BtnRefresh)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 666)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(1184, 45)
        Me.PanelControl1.TabIndex = 1
        '
        'BtnCorrect
        '
        Me.BtnCorrect.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnCorrect.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnCorrect.ImageOptions.SvgImage = CType(resources.GetObject("BtnCorrect.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnCorrect.Location = New System.Drawing.Point(1080, 2)
        Me.BtnCorrect.Name = "BtnCorrect"
        Me.BtnCorrect.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCorrect.Size = New System.Drawing.Size(51, 41)
        Me.BtnCorrect.TabIndex = 1
        Me.BtnCorrect.ToolTip = "إنشاء قيد تصحيح القيمة"
        '
        'BtnRefresh
        '
        Me.BtnRefresh.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnRefresh.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnRefresh.ImageOptions.SvgImage = CType(resources.GetObject("BtnRefresh.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnRefresh.Location = New System.Drawing.Point(1131, 2)
        Me.BtnRefresh.Name = "BtnRefresh"
        Me.BtnRefresh.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRefresh.Size = New System.Drawing.Size(51, 41)
        Me.BtnRefresh.TabIndex = 0
        Me.BtnRefresh.ToolTip = "تحديث"
        '
        'FrmItemJardValueAudit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1184, 711)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.PanelControl1)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.IconOptions.Image = My.Resources.OS_png
        Me.MinimumSize = New System.Drawing.Size(1000, 600)
        Me.Name = "FrmItemJardValueAudit"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "تدقيق وتصحيح قيم الجرد"
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCorrect As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents colDocumentDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSheetName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colStoreName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUnitName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUnitKmia As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBaseItemCost As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colRecordedItemCost As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colRecordedValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCorrectValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDifferenceValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSourceQaidID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCorrectionQaidID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCorrectionStatus As DevExpress.XtraGrid.Columns.GridColumn

End Class
