<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmFinancialStatementDetails
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <Global.System.Diagnostics.DebuggerNonUserCode()> _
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
    <Global.System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim ComponentResourceManager As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFinancialStatements))
        Me.TitleLabel = New DevExpress.XtraEditors.LabelControl()
        Me.GridDetails = New DevExpress.XtraGrid.GridControl()
        Me.ViewDetails = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColQaid = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColDocument = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColTreeNum = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColCost = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColDebit = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColCredit = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PanelClassification = New DevExpress.XtraEditors.PanelControl()
        Me.BtnSaveClassification = New DevExpress.XtraEditors.SimpleButton()
        Me.MovementNote = New DevExpress.XtraEditors.TextEdit()
        Me.MovementType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblMovementNote = New DevExpress.XtraEditors.LabelControl()
        Me.LblMovementType = New DevExpress.XtraEditors.LabelControl()
        Me.PanelActions = New DevExpress.XtraEditors.PanelControl()
        Me.BtnOpenQaid = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.GridDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ViewDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelClassification, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelClassification.SuspendLayout()
        CType(Me.MovementNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MovementType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelActions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelActions.SuspendLayout()
        Me.SuspendLayout()
        '
        'TitleLabel
        '
        Me.TitleLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.TitleLabel.Appearance.Options.UseFont = True
        Me.TitleLabel.Appearance.Options.UseTextOptions = True
        Me.TitleLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TitleLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.TitleLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.TitleLabel.Size = New System.Drawing.Size(984, 38)
        Me.TitleLabel.Text = "تفاصيل بند القائمة المالية"
        '
        'GridDetails
        '
        Me.GridDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridDetails.Location = New System.Drawing.Point(0, 38)
        Me.GridDetails.MainView = Me.ViewDetails
        Me.GridDetails.Size = New System.Drawing.Size(984, 478)
        Me.GridDetails.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ViewDetails})
        '
        'ViewDetails
        '
        Me.ViewDetails.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColDate, Me.ColQaid, Me.ColDocument, Me.ColTreeNum, Me.ColTreeName, Me.ColCost, Me.ColDebit, Me.ColCredit, Me.ColNote})
        Me.ViewDetails.OptionsBehavior.Editable = False
        Me.ViewDetails.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.ViewDetails.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.ViewDetails.OptionsView.ColumnAutoWidth = False
        Me.ViewDetails.OptionsView.ShowAutoFilterRow = False
        Me.ViewDetails.OptionsFind.AlwaysVisible = True
        Me.ViewDetails.OptionsFind.FindNullPrompt = "اكتب للبحث في التفاصيل..."
        Me.ViewDetails.OptionsFind.ShowFindButton = False
        Me.ViewDetails.OptionsFind.ShowClearButton = False
        Me.ViewDetails.OptionsFind.FindDelay = 300
        Me.ViewDetails.OptionsView.ShowFooter = True
        Me.ViewDetails.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewDetails.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ViewDetails.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewDetails.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ViewDetails.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewDetails.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ViewDetails.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewDetails.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ViewDetails.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewDetails.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'ColDate
        '
        Me.ConfigureColumn(Me.ColDate, "التاريخ", "DocumentDate", 100, 0)
        Me.ColDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.ColDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        '
        'ColQaid
        '
        Me.ConfigureColumn(Me.ColQaid, "رقم القيد", "QaidID", 90, 1)
        '
        'ColDocument
        '
        Me.ConfigureColumn(Me.ColDocument, "رقم المستند", "DocumentNo", 110, 2)
        '
        'ColTreeNum
        '
        Me.ConfigureColumn(Me.ColTreeNum, "رقم الحساب", "TreeNum", 100, 3)
        '
        'ColTreeName
        '
        Me.ConfigureColumn(Me.ColTreeName, "الحساب", "TreeName", 210, 4)
        '
        'ColCost
        '
        Me.ConfigureColumn(Me.ColCost, "مركز التكلفة", "TreeCostName", 160, 5)
        '
        'ColDebit
        '
        Me.ConfigureColumn(Me.ColDebit, "مدين", "ma", 110, 6)
        Me.ColDebit.DisplayFormat.FormatString = "#,##0.000;(#,##0.000)"
        Me.ColDebit.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom
        Me.ColDebit.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "ma", "إجمالي المدين {0:#,##0.000;(#,##0.000)}")})
        Me.ColDebit.MinWidth = 130
        '
        'ColCredit
        '
        Me.ConfigureColumn(Me.ColCredit, "دائن", "da", 110, 7)
        Me.ColCredit.DisplayFormat.FormatString = "#,##0.000;(#,##0.000)"
        Me.ColCredit.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom
        Me.ColCredit.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "da", "إجمالي الدائن {0:#,##0.000;(#,##0.000)}")})
        Me.ColCredit.MinWidth = 130
        '
        'ColNote
        '
        Me.ConfigureColumn(Me.ColNote, "البيان", "Note", 260, 8)
        '
        'PanelClassification
        '
        Me.PanelClassification.Controls.Add(Me.BtnSaveClassification)
        Me.PanelClassification.Controls.Add(Me.MovementNote)
        Me.PanelClassification.Controls.Add(Me.MovementType)
        Me.PanelClassification.Controls.Add(Me.LblMovementNote)
        Me.PanelClassification.Controls.Add(Me.LblMovementType)
        Me.PanelClassification.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelClassification.Location = New System.Drawing.Point(0, 38)
        Me.PanelClassification.Name = "PanelClassification"
        Me.PanelClassification.Size = New System.Drawing.Size(984, 46)
        Me.PanelClassification.TabIndex = 2
        Me.PanelClassification.Visible = False
        '
        'BtnSaveClassification
        '
        Me.BtnSaveClassification.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnSaveClassification.Appearance.Options.UseFont = True
        Me.BtnSaveClassification.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.BtnSaveClassification.ImageOptions.SvgImage = CType(ComponentResourceManager.GetObject("IconSave"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSaveClassification.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnSaveClassification.Location = New System.Drawing.Point(12, 2)
        Me.BtnSaveClassification.Name = "BtnSaveClassification"
        Me.BtnSaveClassification.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSaveClassification.Size = New System.Drawing.Size(120, 41)
        Me.BtnSaveClassification.Text = "حفظ التصنيف"
        Me.BtnSaveClassification.ToolTip = "حفظ تصنيف حركة حقوق الملكية"
        '
        'MovementNote
        '
        Me.MovementNote.Location = New System.Drawing.Point(175, 12)
        Me.MovementNote.Name = "MovementNote"
        Me.MovementNote.Size = New System.Drawing.Size(316, 22)
        '
        'MovementType
        '
        Me.MovementType.Location = New System.Drawing.Point(584, 12)
        Me.MovementType.Name = "MovementType"
        Me.MovementType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.MovementType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.MovementType.Size = New System.Drawing.Size(244, 22)
        '
        'LblMovementNote
        '
        Me.LblMovementNote.Location = New System.Drawing.Point(500, 15)
        Me.LblMovementNote.Name = "LblMovementNote"
        Me.LblMovementNote.Text = "ملاحظة:"
        '
        'LblMovementType
        '
        Me.LblMovementType.Location = New System.Drawing.Point(840, 15)
        Me.LblMovementType.Name = "LblMovementType"
        Me.LblMovementType.Text = "نوع حركة الملكية:"
        '
        'PanelActions
        '
        Me.PanelActions.Controls.Add(Me.BtnOpenQaid)
        Me.PanelActions.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelActions.Size = New System.Drawing.Size(984, 45)
        '
        'BtnOpenQaid
        '
        Me.ConfigureButton(Me.BtnOpenQaid, "فتح القيد", "فتح القيد المالي للسطر المحدد", CType(ComponentResourceManager.GetObject("IconCash"), DevExpress.Utils.Svg.SvgImage))
        '
        'FrmFinancialStatementDetails
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(984, 561)
        Me.Controls.Add(Me.GridDetails)
        Me.Controls.Add(Me.PanelClassification)
        Me.Controls.Add(Me.PanelActions)
        Me.Controls.Add(Me.TitleLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmFinancialStatementDetails"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "تفاصيل بند القائمة المالية"
        CType(Me.GridDetails, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ViewDetails, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelClassification, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelClassification.ResumeLayout(False)
        Me.PanelClassification.PerformLayout()
        CType(Me.MovementNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MovementType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelActions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelActions.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TitleLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GridDetails As DevExpress.XtraGrid.GridControl
    Friend WithEvents ViewDetails As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColQaid As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDocument As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColTreeNum As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColTreeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCost As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDebit As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCredit As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColNote As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PanelClassification As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnSaveClassification As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents MovementNote As DevExpress.XtraEditors.TextEdit
    Friend WithEvents MovementType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblMovementNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblMovementType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PanelActions As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnOpenQaid As DevExpress.XtraEditors.SimpleButton
End Class
