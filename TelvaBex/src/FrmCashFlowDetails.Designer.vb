<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCashFlowDetails
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFinancialStatements))
        Me.GridControlDetails = New DevExpress.XtraGrid.GridControl()
        Me.GridViewDetails = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colDocumentDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colQaidID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentTypeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeNum = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeCostName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStatement = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCashIn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colCashOut = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colNetAmount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PanelButtons = New DevExpress.XtraEditors.PanelControl()
        Me.BtnOpenQaid = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.GridControlDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelButtons, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridControlDetails
        '
        Me.GridControlDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControlDetails.Location = New System.Drawing.Point(0, 0)
        Me.GridControlDetails.MainView = Me.GridViewDetails
        Me.GridControlDetails.Name = "GridControlDetails"
        Me.GridControlDetails.Size = New System.Drawing.Size(1184, 606)
        Me.GridControlDetails.TabIndex = 0
        Me.GridControlDetails.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewDetails})
        '
        'GridViewDetails
        '
        Me.GridViewDetails.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colDocumentDate, Me.colQaidID, Me.colDocumentNo, Me.colDocumentTypeName, Me.colTreeNum, Me.colTreeName, Me.colTreeCostName, Me.colStatement, Me.colCashIn, Me.colCashOut, Me.colNetAmount, Me.colDocumentType})
        Me.GridViewDetails.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFullFocus
        Me.GridViewDetails.GridControl = Me.GridControlDetails
        Me.GridViewDetails.Name = "GridViewDetails"
        Me.GridViewDetails.OptionsBehavior.Editable = False
        Me.GridViewDetails.OptionsBehavior.ReadOnly = True
        Me.GridViewDetails.OptionsFind.AlwaysVisible = True
        Me.GridViewDetails.OptionsFind.FindNullPrompt = "اكتب للبحث في التفاصيل..."
        Me.GridViewDetails.OptionsFind.ShowFindButton = False
        Me.GridViewDetails.OptionsFind.ShowClearButton = False
        Me.GridViewDetails.OptionsFind.FindDelay = 300
        Me.GridViewDetails.GroupFormat = "[#image]{0}: {1}  {2}"
        Me.GridViewDetails.GroupSummary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridGroupSummaryItem(DevExpress.Data.SummaryItemType.Sum, "CashIn", Nothing, "داخل {0:n3}"), New DevExpress.XtraGrid.GridGroupSummaryItem(DevExpress.Data.SummaryItemType.Sum, "CashOut", Nothing, "خارج {0:n3}"), New DevExpress.XtraGrid.GridGroupSummaryItem(DevExpress.Data.SummaryItemType.Sum, "NetAmount", Nothing, "الصافي {0:#,##0.000;(#,##0.000)}")})
        Me.GridViewDetails.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewDetails.OptionsView.ShowFooter = True
        Me.GridViewDetails.OptionsView.ShowGroupPanel = False
        Me.GridViewDetails.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDetails.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDetails.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDetails.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDetails.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDetails.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDetails.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDetails.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewDetails.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewDetails.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colDocumentDate
        '
        Me.colDocumentDate.Caption = "التاريخ"
        Me.colDocumentDate.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.colDocumentDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colDocumentDate.FieldName = "DocumentDate"
        Me.colDocumentDate.Name = "colDocumentDate"
        Me.colDocumentDate.SortIndex = 1
        Me.colDocumentDate.SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
        Me.colDocumentDate.Visible = True
        Me.colDocumentDate.VisibleIndex = 0
        Me.colDocumentDate.Width = 85
        '
        'colQaidID
        '
        Me.colQaidID.Caption = "رقم القيد"
        Me.colQaidID.AppearanceCell.Options.UseTextOptions = True
        Me.colQaidID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colQaidID.AppearanceHeader.Options.UseTextOptions = True
        Me.colQaidID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colQaidID.FieldName = "QaidID"
        Me.colQaidID.Name = "colQaidID"
        Me.colQaidID.Visible = True
        Me.colQaidID.VisibleIndex = 1
        Me.colQaidID.Width = 75
        '
        'colDocumentNo
        '
        Me.colDocumentNo.Caption = "رقم المستند"
        Me.colDocumentNo.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentNo.FieldName = "DocumentNo"
        Me.colDocumentNo.Name = "colDocumentNo"
        Me.colDocumentNo.Visible = True
        Me.colDocumentNo.VisibleIndex = 2
        Me.colDocumentNo.Width = 85
        '
        'colDocumentTypeName
        '
        Me.colDocumentTypeName.Caption = "نوع المستند"
        Me.colDocumentTypeName.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentTypeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentTypeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentTypeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentTypeName.FieldName = "DocumentTypeName"
        Me.colDocumentTypeName.Name = "colDocumentTypeName"
        Me.colDocumentTypeName.Visible = True
        Me.colDocumentTypeName.VisibleIndex = 3
        Me.colDocumentTypeName.Width = 105
        '
        'colTreeNum
        '
        Me.colTreeNum.Caption = "رقم الحساب"
        Me.colTreeNum.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeNum.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeNum.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeNum.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeNum.FieldName = "TreeNum"
        Me.colTreeNum.Name = "colTreeNum"
        Me.colTreeNum.Visible = True
        Me.colTreeNum.VisibleIndex = 4
        Me.colTreeNum.Width = 85
        '
        'colTreeName
        '
        Me.colTreeName.Caption = "الحساب المقابل"
        Me.colTreeName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.FieldName = "TreeName"
        Me.colTreeName.GroupIndex = 0
        Me.colTreeName.Name = "colTreeName"
        Me.colTreeName.Visible = True
        Me.colTreeName.VisibleIndex = 5
        Me.colTreeName.Width = 155
        '
        'colTreeCostName
        '
        Me.colTreeCostName.Caption = "مركز التكلفة"
        Me.colTreeCostName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeCostName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeCostName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeCostName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeCostName.FieldName = "TreeCostName"
        Me.colTreeCostName.Name = "colTreeCostName"
        Me.colTreeCostName.Visible = True
        Me.colTreeCostName.VisibleIndex = 6
        Me.colTreeCostName.Width = 105
        '
        'colStatement
        '
        Me.colStatement.Caption = "البيان"
        Me.colStatement.AppearanceCell.Options.UseTextOptions = True
        Me.colStatement.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStatement.AppearanceHeader.Options.UseTextOptions = True
        Me.colStatement.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStatement.FieldName = "Statement"
        Me.colStatement.Name = "colStatement"
        Me.colStatement.Visible = True
        Me.colStatement.VisibleIndex = 7
        Me.colStatement.Width = 190
        '
        'colCashIn
        '
        Me.colCashIn.Caption = "تدفق داخل"
        Me.colCashIn.AppearanceCell.Options.UseTextOptions = True
        Me.colCashIn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCashIn.AppearanceHeader.Options.UseTextOptions = True
        Me.colCashIn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCashIn.DisplayFormat.FormatString = "n3"
        Me.colCashIn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colCashIn.FieldName = "CashIn"
        Me.colCashIn.Name = "colCashIn"
        Me.colCashIn.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "CashIn", "إجمالي الداخل {0:n3}")})
        Me.colCashIn.Visible = True
        Me.colCashIn.VisibleIndex = 8
        Me.colCashIn.Width = 150
        '
        'colCashOut
        '
        Me.colCashOut.Caption = "تدفق خارج"
        Me.colCashOut.AppearanceCell.Options.UseTextOptions = True
        Me.colCashOut.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCashOut.AppearanceHeader.Options.UseTextOptions = True
        Me.colCashOut.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCashOut.DisplayFormat.FormatString = "n3"
        Me.colCashOut.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colCashOut.FieldName = "CashOut"
        Me.colCashOut.Name = "colCashOut"
        Me.colCashOut.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "CashOut", "إجمالي الخارج {0:n3}")})
        Me.colCashOut.Visible = True
        Me.colCashOut.VisibleIndex = 9
        Me.colCashOut.Width = 150
        '
        'colNetAmount
        '
        Me.colNetAmount.Caption = "صافي التدفق"
        Me.colNetAmount.AppearanceCell.Options.UseTextOptions = True
        Me.colNetAmount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colNetAmount.AppearanceHeader.Options.UseTextOptions = True
        Me.colNetAmount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colNetAmount.DisplayFormat.FormatString = "#,##0.000;(#,##0.000)"
        Me.colNetAmount.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom
        Me.colNetAmount.FieldName = "NetAmount"
        Me.colNetAmount.Name = "colNetAmount"
        Me.colNetAmount.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "NetAmount", "صافي التدفق {0:#,##0.000;(#,##0.000)}")})
        Me.colNetAmount.Visible = True
        Me.colNetAmount.VisibleIndex = 10
        Me.colNetAmount.Width = 150
        '
        'colDocumentType
        '
        Me.colDocumentType.FieldName = "DocumentType"
        Me.colDocumentType.Name = "colDocumentType"
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.BtnOpenQaid)
        Me.PanelButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelButtons.Location = New System.Drawing.Point(0, 606)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(1184, 45)
        Me.PanelButtons.TabIndex = 1
        '
        'BtnOpenQaid
        '
        Me.BtnOpenQaid.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnOpenQaid.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnOpenQaid.ImageOptions.SvgImage = CType(resources.GetObject("IconCash"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnOpenQaid.ImageOptions.SvgImageSize = New System.Drawing.Size(28, 28)
        Me.BtnOpenQaid.Location = New System.Drawing.Point(1131, 2)
        Me.BtnOpenQaid.Name = "BtnOpenQaid"
        Me.BtnOpenQaid.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnOpenQaid.Size = New System.Drawing.Size(51, 41)
        Me.BtnOpenQaid.TabIndex = 0
        Me.BtnOpenQaid.ToolTip = "فتح القيد المالي"
        '
        'FrmCashFlowDetails
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1184, 661)
        Me.Controls.Add(Me.GridControlDetails)
        Me.Controls.Add(Me.PanelButtons)
        Me.MinimizeBox = False
        Me.Name = "FrmCashFlowDetails"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "تفاصيل التدفقات النقدية"
        CType(Me.GridControlDetails, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewDetails, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelButtons, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GridControlDetails As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewDetails As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colDocumentDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colQaidID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentTypeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeNum As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeCostName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colStatement As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCashIn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCashOut As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colNetAmount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PanelButtons As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnOpenQaid As DevExpress.XtraEditors.SimpleButton
End Class
