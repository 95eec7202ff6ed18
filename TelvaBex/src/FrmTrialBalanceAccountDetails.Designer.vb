<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmTrialBalanceAccountDetails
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmTrialBalanceAccountDetails))
        GroupSummary = New DevExpress.XtraEditors.GroupControl()
        LblAccount = New DevExpress.XtraEditors.LabelControl()
        LblSummary = New DevExpress.XtraEditors.LabelControl()
        LblReconciliation = New DevExpress.XtraEditors.LabelControl()
        GridDetails = New DevExpress.XtraGrid.GridControl()
        ViewDetails = New DevExpress.XtraGrid.Views.Grid.GridView()
        ColDocumentDate = New DevExpress.XtraGrid.Columns.GridColumn()
        ColDocumentNo = New DevExpress.XtraGrid.Columns.GridColumn()
        ColQaidID = New DevExpress.XtraGrid.Columns.GridColumn()
        ColDocumentType = New DevExpress.XtraGrid.Columns.GridColumn()
        ColNote = New DevExpress.XtraGrid.Columns.GridColumn()
        ColDebit = New DevExpress.XtraGrid.Columns.GridColumn()
        ColCredit = New DevExpress.XtraGrid.Columns.GridColumn()
        ColIDNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        ColDocumentID = New DevExpress.XtraGrid.Columns.GridColumn()
        RepositoryNote = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        PanelActions = New DevExpress.XtraEditors.PanelControl()
        BtnClose = New DevExpress.XtraEditors.SimpleButton()
        CType(GroupSummary, ComponentModel.ISupportInitialize).BeginInit()
        GroupSummary.SuspendLayout()
        CType(GridDetails, ComponentModel.ISupportInitialize).BeginInit()
        CType(ViewDetails, ComponentModel.ISupportInitialize).BeginInit()
        CType(RepositoryNote, ComponentModel.ISupportInitialize).BeginInit()
        CType(PanelActions, ComponentModel.ISupportInitialize).BeginInit()
        PanelActions.SuspendLayout()
        SuspendLayout()
        ' 
        ' GroupSummary
        ' 
        GroupSummary.Controls.Add(LblAccount)
        GroupSummary.Controls.Add(LblSummary)
        GroupSummary.Controls.Add(LblReconciliation)
        GroupSummary.Dock = DockStyle.Top
        GroupSummary.Location = New Point(0, 0)
        GroupSummary.Name = "GroupSummary"
        GroupSummary.Size = New Size(1064, 112)
        GroupSummary.TabIndex = 0
        GroupSummary.Text = "تفاصيل حركة الحساب"
        ' 
        ' LblAccount
        ' 
        LblAccount.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        LblAccount.Appearance.Font = New Font("Segoe UI", 10F, FontStyle.Bold)
        LblAccount.Appearance.Options.UseFont = True
        LblAccount.Appearance.Options.UseTextOptions = True
        LblAccount.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        LblAccount.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        LblAccount.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LblAccount.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        LblAccount.Location = New Point(12, 26)
        LblAccount.Name = "LblAccount"
        LblAccount.Size = New Size(1040, 27)
        LblAccount.TabIndex = 0
        LblAccount.Text = "الحساب"
        ' 
        ' LblSummary
        ' 
        LblSummary.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        LblSummary.Appearance.Options.UseTextOptions = True
        LblSummary.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        LblSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        LblSummary.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LblSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        LblSummary.Location = New Point(12, 54)
        LblSummary.Name = "LblSummary"
        LblSummary.Size = New Size(1040, 26)
        LblSummary.TabIndex = 1
        LblSummary.Text = "الفترة | مدين: 0.000 | دائن: 0.000"
        ' 
        ' LblReconciliation
        ' 
        LblReconciliation.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        LblReconciliation.Appearance.Options.UseTextOptions = True
        LblReconciliation.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        LblReconciliation.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        LblReconciliation.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        LblReconciliation.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        LblReconciliation.Location = New Point(12, 81)
        LblReconciliation.Name = "LblReconciliation"
        LblReconciliation.Size = New Size(1040, 24)
        LblReconciliation.TabIndex = 2
        LblReconciliation.Text = "الحركة مطابقة لنتيجة الحساب المحمّلة"
        ' 
        ' GridDetails
        ' 
        GridDetails.Dock = DockStyle.Fill
        GridDetails.Location = New Point(0, 112)
        GridDetails.MainView = ViewDetails
        GridDetails.Name = "GridDetails"
        GridDetails.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {RepositoryNote})
        GridDetails.Size = New Size(1064, 464)
        GridDetails.TabIndex = 1
        GridDetails.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {ViewDetails})
        ' 
        ' ViewDetails
        ' 
        ViewDetails.Appearance.HeaderPanel.Options.UseTextOptions = True
        ViewDetails.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ViewDetails.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ViewDetails.Appearance.Row.Options.UseTextOptions = True
        ViewDetails.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ViewDetails.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ViewDetails.Appearance.FooterPanel.Options.UseTextOptions = True
        ViewDetails.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ViewDetails.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ViewDetails.Appearance.GroupRow.Options.UseTextOptions = True
        ViewDetails.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ViewDetails.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ViewDetails.Appearance.GroupFooter.Options.UseTextOptions = True
        ViewDetails.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ViewDetails.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ViewDetails.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {ColDocumentDate, ColDocumentNo, ColQaidID, ColDocumentType, ColNote, ColDebit, ColCredit, ColIDNumber, ColDocumentID})
        ViewDetails.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        ViewDetails.GridControl = GridDetails
        ViewDetails.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Always
        ViewDetails.Name = "ViewDetails"
        ViewDetails.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.False
        ViewDetails.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False
        ViewDetails.OptionsBehavior.Editable = False
        ViewDetails.OptionsBehavior.ReadOnly = True
        ViewDetails.OptionsCustomization.AllowGroup = False
        ViewDetails.OptionsFind.AlwaysVisible = True
        ViewDetails.OptionsFind.FindNullPrompt = "ابحث في المستند أو القيد أو البيان…"
        ViewDetails.OptionsFind.FindMode = DevExpress.XtraEditors.FindMode.Always
        ViewDetails.OptionsFind.ShowFindButton = False
        ViewDetails.OptionsFind.ShowClearButton = False
        ViewDetails.OptionsSelection.EnableAppearanceFocusedCell = False
        ViewDetails.OptionsView.ColumnAutoWidth = False
        ViewDetails.OptionsView.RowAutoHeight = True
        ViewDetails.OptionsView.ShowAutoFilterRow = True
        ViewDetails.OptionsView.ShowFooter = True
        ViewDetails.OptionsView.ShowGroupPanel = False
        ' 
        ' ColDocumentDate
        ' 
        ColDocumentDate.AppearanceCell.Options.UseTextOptions = True
        ColDocumentDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ColDocumentDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ColDocumentDate.AppearanceHeader.Options.UseTextOptions = True
        ColDocumentDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ColDocumentDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ColDocumentDate.Caption = "التاريخ"
        ColDocumentDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        ColDocumentDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        ColDocumentDate.FieldName = "DocumentDate"
        ColDocumentDate.MinWidth = 100
        ColDocumentDate.Name = "ColDocumentDate"
        ColDocumentDate.OptionsColumn.AllowEdit = False
        ColDocumentDate.OptionsColumn.ReadOnly = True
        ColDocumentDate.Visible = True
        ColDocumentDate.VisibleIndex = 0
        ColDocumentDate.Width = 110
        ' 
        ' ColDocumentNo
        ' 
        ColDocumentNo.AppearanceCell.Options.UseTextOptions = True
        ColDocumentNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ColDocumentNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ColDocumentNo.AppearanceHeader.Options.UseTextOptions = True
        ColDocumentNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ColDocumentNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ColDocumentNo.Caption = "المستند"
        ColDocumentNo.FieldName = "DocumentNo"
        ColDocumentNo.MinWidth = 100
        ColDocumentNo.Name = "ColDocumentNo"
        ColDocumentNo.OptionsColumn.AllowEdit = False
        ColDocumentNo.OptionsColumn.ReadOnly = True
        ColDocumentNo.Visible = True
        ColDocumentNo.VisibleIndex = 1
        ColDocumentNo.Width = 110
        ' 
        ' ColQaidID
        ' 
        ColQaidID.AppearanceCell.Options.UseTextOptions = True
        ColQaidID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ColQaidID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ColQaidID.AppearanceHeader.Options.UseTextOptions = True
        ColQaidID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ColQaidID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ColQaidID.Caption = "رقم القيد"
        ColQaidID.FieldName = "QaidID"
        ColQaidID.MinWidth = 85
        ColQaidID.Name = "ColQaidID"
        ColQaidID.OptionsColumn.AllowEdit = False
        ColQaidID.OptionsColumn.ReadOnly = True
        ColQaidID.Visible = True
        ColQaidID.VisibleIndex = 2
        ColQaidID.Width = 100
        ' 
        ' ColDocumentType
        ' 
        ColDocumentType.AppearanceCell.Options.UseTextOptions = True
        ColDocumentType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ColDocumentType.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ColDocumentType.AppearanceHeader.Options.UseTextOptions = True
        ColDocumentType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ColDocumentType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ColDocumentType.Caption = "نوع المستند"
        ColDocumentType.FieldName = "DocumentType"
        ColDocumentType.MinWidth = 110
        ColDocumentType.Name = "ColDocumentType"
        ColDocumentType.OptionsColumn.AllowEdit = False
        ColDocumentType.OptionsColumn.ReadOnly = True
        ColDocumentType.Visible = True
        ColDocumentType.VisibleIndex = 3
        ColDocumentType.Width = 110
        ' 
        ' ColNote
        ' 
        ColNote.AppearanceCell.Options.UseTextOptions = True
        ColNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ColNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ColNote.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        ColNote.AppearanceHeader.Options.UseTextOptions = True
        ColNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ColNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ColNote.Caption = "البيان"
        ColNote.ColumnEdit = RepositoryNote
        ColNote.FieldName = "Note"
        ColNote.MinWidth = 230
        ColNote.Name = "ColNote"
        ColNote.OptionsColumn.AllowEdit = False
        ColNote.OptionsColumn.ReadOnly = True
        ColNote.Visible = True
        ColNote.VisibleIndex = 4
        ColNote.Width = 350
        ' 
        ' ColDebit
        ' 
        ColDebit.AppearanceCell.Options.UseTextOptions = True
        ColDebit.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ColDebit.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ColDebit.AppearanceHeader.Options.UseTextOptions = True
        ColDebit.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ColDebit.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ColDebit.Caption = "مدين"
        ColDebit.DisplayFormat.FormatString = "n3"
        ColDebit.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        ColDebit.FieldName = "ma"
        ColDebit.MinWidth = 110
        ColDebit.Name = "ColDebit"
        ColDebit.OptionsColumn.AllowEdit = False
        ColDebit.OptionsColumn.ReadOnly = True
        ColDebit.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "ma", "{0:n3}")})
        ColDebit.Visible = True
        ColDebit.VisibleIndex = 5
        ColDebit.Width = 110
        ' 
        ' ColCredit
        ' 
        ColCredit.AppearanceCell.Options.UseTextOptions = True
        ColCredit.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ColCredit.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ColCredit.AppearanceHeader.Options.UseTextOptions = True
        ColCredit.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ColCredit.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ColCredit.Caption = "دائن"
        ColCredit.DisplayFormat.FormatString = "n3"
        ColCredit.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        ColCredit.FieldName = "da"
        ColCredit.MinWidth = 110
        ColCredit.Name = "ColCredit"
        ColCredit.OptionsColumn.AllowEdit = False
        ColCredit.OptionsColumn.ReadOnly = True
        ColCredit.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "da", "{0:n3}")})
        ColCredit.Visible = True
        ColCredit.VisibleIndex = 6
        ColCredit.Width = 110
        ' 
        ' ColIDNumber
        ' 
        ColIDNumber.AppearanceCell.Options.UseTextOptions = True
        ColIDNumber.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ColIDNumber.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ColIDNumber.AppearanceHeader.Options.UseTextOptions = True
        ColIDNumber.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ColIDNumber.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ColIDNumber.FieldName = "IDNumber"
        ColIDNumber.Name = "ColIDNumber"
        ColIDNumber.OptionsColumn.AllowEdit = False
        ColIDNumber.OptionsColumn.ReadOnly = True
        ColIDNumber.OptionsColumn.ShowInCustomizationForm = False
        ' 
        ' ColDocumentID
        ' 
        ColDocumentID.AppearanceCell.Options.UseTextOptions = True
        ColDocumentID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ColDocumentID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ColDocumentID.AppearanceHeader.Options.UseTextOptions = True
        ColDocumentID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        ColDocumentID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ColDocumentID.FieldName = "DocumentID"
        ColDocumentID.Name = "ColDocumentID"
        ColDocumentID.OptionsColumn.AllowEdit = False
        ColDocumentID.OptionsColumn.ReadOnly = True
        ColDocumentID.OptionsColumn.ShowInCustomizationForm = False
        ' 
        ' RepositoryNote
        ' 
        RepositoryNote.Appearance.Options.UseTextOptions = True
        RepositoryNote.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        RepositoryNote.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        RepositoryNote.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        RepositoryNote.Name = "RepositoryNote"
        RepositoryNote.ReadOnly = True
        ' 
        ' PanelActions
        ' 
        PanelActions.Controls.Add(BtnClose)
        PanelActions.Dock = DockStyle.Bottom
        PanelActions.Location = New Point(0, 576)
        PanelActions.MaximumSize = New Size(0, 45)
        PanelActions.MinimumSize = New Size(0, 45)
        PanelActions.Name = "PanelActions"
        PanelActions.Size = New Size(1064, 45)
        PanelActions.TabIndex = 2
        ' 
        ' BtnClose
        ' 
        BtnClose.DialogResult = DialogResult.Cancel
        BtnClose.Dock = DockStyle.Right
        BtnClose.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        BtnClose.ImageOptions.SvgImage = CType(resources.GetObject("BtnClose.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        BtnClose.ImageOptions.SvgImageSize = New Size(24, 24)
        BtnClose.Location = New Point(1011, 2)
        BtnClose.Name = "BtnClose"
        BtnClose.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        BtnClose.Size = New Size(51, 41)
        BtnClose.TabIndex = 0
        BtnClose.ToolTip = "إغلاق تفاصيل الحساب"
        ' 
        ' FrmTrialBalanceAccountDetails
        ' 
        AutoScaleDimensions = New SizeF(96F, 96F)
        AutoScaleMode = AutoScaleMode.Dpi
        CancelButton = BtnClose
        ClientSize = New Size(1064, 621)
        Controls.Add(GridDetails)
        Controls.Add(PanelActions)
        Controls.Add(GroupSummary)
        Font = New Font("Segoe UI", 10F)
        IconOptions.Image = My.Resources.Resources.OS_png
        KeyPreview = True
        MinimizeBox = False
        MinimumSize = New Size(850, 480)
        Name = "FrmTrialBalanceAccountDetails"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Text = "تفاصيل حركة الحساب"
        GridDetails.Font = New Font("Segoe UI", 10F)
        GroupSummary.AppearanceCaption.Font = New Font("Segoe UI", 10F, FontStyle.Bold)
        GroupSummary.AppearanceCaption.Options.UseFont = True
        Dim appearanceList0 = New DevExpress.Utils.AppearanceObject() {ViewDetails.Appearance.HeaderPanel, ViewDetails.Appearance.Row, ViewDetails.Appearance.FooterPanel, ViewDetails.Appearance.GroupRow, ViewDetails.Appearance.GroupFooter, RepositoryNote.Appearance, LblSummary.Appearance, LblReconciliation.Appearance}
        For Each appearance0 In appearanceList0
            appearance0.Font = New Font("Segoe UI", 10F)
            appearance0.Options.UseFont = True
        Next
        For Each column0 As DevExpress.XtraGrid.Columns.GridColumn In ViewDetails.Columns
            column0.AppearanceCell.Font = New Font("Segoe UI", 10F)
            column0.AppearanceCell.Options.UseFont = True
            column0.AppearanceHeader.Font = New Font("Segoe UI", 10F)
            column0.AppearanceHeader.Options.UseFont = True
        Next
        CType(GroupSummary, ComponentModel.ISupportInitialize).EndInit()
        GroupSummary.ResumeLayout(False)
        CType(GridDetails, ComponentModel.ISupportInitialize).EndInit()
        CType(ViewDetails, ComponentModel.ISupportInitialize).EndInit()
        CType(RepositoryNote, ComponentModel.ISupportInitialize).EndInit()
        CType(PanelActions, ComponentModel.ISupportInitialize).EndInit()
        PanelActions.ResumeLayout(False)
        ResumeLayout(False)
    End Sub
    Friend WithEvents GroupSummary As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LblAccount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblReconciliation As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GridDetails As DevExpress.XtraGrid.GridControl
    Friend WithEvents ViewDetails As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColDocumentDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDocumentNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColQaidID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDocumentType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColNote As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDebit As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCredit As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColIDNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDocumentID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryNote As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
    Friend WithEvents PanelActions As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton
End Class
