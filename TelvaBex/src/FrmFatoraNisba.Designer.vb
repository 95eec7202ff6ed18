<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmFatoraNisba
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFatoraNisba))
        Me.BtnImageEdit = New DevExpress.XtraEditors.Repository.RepositoryItemImageEdit()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colIDNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeParentID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeNum = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeNumDoted = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTreeParentName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colNisbaQema = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colNisbaNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GroupControl4 = New DevExpress.XtraEditors.GroupControl()
        Me.GroupNisba = New DevExpress.XtraEditors.GroupControl()
        Me.FatoraID = New DevExpress.XtraEditors.LabelControl()
        Me.DocumentType = New DevExpress.XtraEditors.LabelControl()
        Me.BtnRemoveNisba = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAddNisba = New DevExpress.XtraEditors.SimpleButton()
        Me.NisbaQema = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl22 = New DevExpress.XtraEditors.LabelControl()
        Me.NisbaNote = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl23 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl24 = New DevExpress.XtraEditors.LabelControl()
        Me.IDNumber = New DevExpress.XtraEditors.TextEdit()
        Me.TreeID = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TotalQema = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.BtnPrevInvoice = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNextInvoice = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl4.SuspendLayout()
        CType(Me.GroupNisba, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupNisba.SuspendLayout()
        CType(Me.NisbaQema.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NisbaNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IDNumber.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalQema.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnImageEdit
        '
        Me.BtnImageEdit.AutoHeight = False
        Me.BtnImageEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown)})
        Me.BtnImageEdit.Name = "BtnImageEdit"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Location = New System.Drawing.Point(0, 80)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(780, 423)
        Me.GridControl1.TabIndex = 3
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Appearance.ColumnFilterButton.Options.UseTextOptions = True
        Me.GridView1.Appearance.ColumnFilterButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.ColumnFilterButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.ColumnFilterButtonActive.Options.UseTextOptions = True
        Me.GridView1.Appearance.ColumnFilterButtonActive.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.ColumnFilterButtonActive.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.CustomizationFormHint.Options.UseTextOptions = True
        Me.GridView1.Appearance.CustomizationFormHint.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.CustomizationFormHint.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.DetailTip.Options.UseTextOptions = True
        Me.GridView1.Appearance.DetailTip.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.DetailTip.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Empty.Options.UseTextOptions = True
        Me.GridView1.Appearance.Empty.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Empty.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.EvenRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FilterCloseButton.Options.UseTextOptions = True
        Me.GridView1.Appearance.FilterCloseButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FilterCloseButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FilterPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FixedLine.Options.UseTextOptions = True
        Me.GridView1.Appearance.FixedLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FixedLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FocusedCell.Options.UseTextOptions = True
        Me.GridView1.Appearance.FocusedCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FocusedCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FocusedRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupButton.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HideSelectionRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.HideSelectionRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HideSelectionRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HorzLine.Options.UseTextOptions = True
        Me.GridView1.Appearance.HorzLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HorzLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.HotTrackedRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.HotTrackedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HotTrackedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.NoSearchResults.Options.UseTextOptions = True
        Me.GridView1.Appearance.NoSearchResults.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.NoSearchResults.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.OddRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Preview.Options.UseTextOptions = True
        Me.GridView1.Appearance.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.RowSeparator.Options.UseTextOptions = True
        Me.GridView1.Appearance.RowSeparator.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.RowSeparator.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.SelectedRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.TopNewRow.Options.UseTextOptions = True
        Me.GridView1.Appearance.TopNewRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.TopNewRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.VertLine.Options.UseTextOptions = True
        Me.GridView1.Appearance.VertLine.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.VertLine.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.ViewCaption.Options.UseTextOptions = True
        Me.GridView1.Appearance.ViewCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.ViewCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.EvenRow.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.EvenRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.EvenRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.FilterPanel.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.FooterPanel.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.GroupFooter.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.GroupRow.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.Lines.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.Lines.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.Lines.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.OddRow.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.OddRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.OddRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.Preview.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.Preview.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.Preview.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.Row.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colIDNumber, Me.colTreeID, Me.colTreeParentID, Me.colTreeNum, Me.colTreeNumDoted, Me.colTreeName, Me.colTreeParentName, Me.colNisbaQema, Me.colNisbaNote})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(0, 418, 0, 243)
        Me.GridView1.DetailHeight = 267
        Me.GridView1.FixedLineWidth = 1
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.GroupFormat = "[#image]{1} {2}"
        Me.GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.ReadOnly = True
        Me.GridView1.OptionsFind.FindNullPrompt = "أدخل رقـم أو اسـم الـحسـاب للـبـحـث..."
        Me.GridView1.OptionsView.EnableAppearanceEvenRow = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowFooter = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'colIDNumber
        '
        Me.colIDNumber.Caption = "IDNumber"
        Me.colIDNumber.FieldName = "IDNumber"
        Me.colIDNumber.Name = "colIDNumber"
        Me.colIDNumber.OptionsColumn.AllowFocus = False
        Me.colIDNumber.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colIDNumber.OptionsColumn.AllowMove = False
        Me.colIDNumber.OptionsColumn.AllowShowHide = False
        Me.colIDNumber.OptionsColumn.ReadOnly = True
        '
        'colTreeID
        '
        Me.colTreeID.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeID.FieldName = "TreeID"
        Me.colTreeID.MinWidth = 16
        Me.colTreeID.Name = "colTreeID"
        Me.colTreeID.OptionsColumn.AllowFocus = False
        Me.colTreeID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeID.OptionsColumn.AllowMove = False
        Me.colTreeID.OptionsColumn.AllowShowHide = False
        Me.colTreeID.OptionsColumn.ReadOnly = True
        Me.colTreeID.Width = 64
        '
        'colTreeParentID
        '
        Me.colTreeParentID.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeParentID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeParentID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeParentID.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeParentID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeParentID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeParentID.FieldName = "TreeParentID"
        Me.colTreeParentID.MinWidth = 16
        Me.colTreeParentID.Name = "colTreeParentID"
        Me.colTreeParentID.OptionsColumn.AllowFocus = False
        Me.colTreeParentID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeParentID.OptionsColumn.AllowMove = False
        Me.colTreeParentID.OptionsColumn.AllowShowHide = False
        Me.colTreeParentID.OptionsColumn.ReadOnly = True
        Me.colTreeParentID.Width = 37
        '
        'colTreeNum
        '
        Me.colTreeNum.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeNum.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeNum.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeNum.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeNum.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeNum.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeNum.Caption = "رقـم الـحسـاب"
        Me.colTreeNum.FieldName = "TreeNum"
        Me.colTreeNum.MaxWidth = 75
        Me.colTreeNum.MinWidth = 80
        Me.colTreeNum.Name = "colTreeNum"
        Me.colTreeNum.OptionsColumn.AllowFocus = False
        Me.colTreeNum.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeNum.OptionsColumn.AllowMove = False
        Me.colTreeNum.OptionsColumn.AllowShowHide = False
        Me.colTreeNum.OptionsColumn.ReadOnly = True
        Me.colTreeNum.Visible = True
        Me.colTreeNum.VisibleIndex = 0
        Me.colTreeNum.Width = 80
        '
        'colTreeNumDoted
        '
        Me.colTreeNumDoted.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeNumDoted.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeNumDoted.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeNumDoted.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeNumDoted.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeNumDoted.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeNumDoted.FieldName = "TreeNumDoted"
        Me.colTreeNumDoted.MinWidth = 17
        Me.colTreeNumDoted.Name = "colTreeNumDoted"
        Me.colTreeNumDoted.OptionsColumn.AllowFocus = False
        Me.colTreeNumDoted.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeNumDoted.OptionsColumn.AllowMove = False
        Me.colTreeNumDoted.OptionsColumn.AllowShowHide = False
        Me.colTreeNumDoted.OptionsColumn.ReadOnly = True
        Me.colTreeNumDoted.Width = 81
        '
        'colTreeName
        '
        Me.colTreeName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName.Caption = "اسـم الـحسـاب"
        Me.colTreeName.FieldName = "TreeName"
        Me.colTreeName.MinWidth = 16
        Me.colTreeName.Name = "colTreeName"
        Me.colTreeName.OptionsColumn.AllowFocus = False
        Me.colTreeName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeName.OptionsColumn.AllowMove = False
        Me.colTreeName.OptionsColumn.AllowShowHide = False
        Me.colTreeName.OptionsColumn.ReadOnly = True
        Me.colTreeName.Visible = True
        Me.colTreeName.VisibleIndex = 2
        Me.colTreeName.Width = 203
        '
        'colTreeParentName
        '
        Me.colTreeParentName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeParentName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeParentName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeParentName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeParentName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeParentName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeParentName.Caption = "الحساب الرئيسي"
        Me.colTreeParentName.FieldName = "TreeParentName"
        Me.colTreeParentName.MinWidth = 110
        Me.colTreeParentName.Name = "colTreeParentName"
        Me.colTreeParentName.OptionsColumn.AllowFocus = False
        Me.colTreeParentName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colTreeParentName.OptionsColumn.AllowMove = False
        Me.colTreeParentName.OptionsColumn.AllowShowHide = False
        Me.colTreeParentName.OptionsColumn.ReadOnly = True
        Me.colTreeParentName.Visible = True
        Me.colTreeParentName.VisibleIndex = 1
        Me.colTreeParentName.Width = 181
        '
        'colNisbaQema
        '
        Me.colNisbaQema.AppearanceCell.Options.UseTextOptions = True
        Me.colNisbaQema.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colNisbaQema.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colNisbaQema.AppearanceHeader.Options.UseTextOptions = True
        Me.colNisbaQema.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colNisbaQema.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colNisbaQema.Caption = "القيـمة"
        Me.colNisbaQema.FieldName = "NisbaQema"
        Me.colNisbaQema.Name = "colNisbaQema"
        Me.colNisbaQema.OptionsColumn.AllowFocus = False
        Me.colNisbaQema.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colNisbaQema.OptionsColumn.AllowMove = False
        Me.colNisbaQema.OptionsColumn.AllowShowHide = False
        Me.colNisbaQema.OptionsColumn.ReadOnly = True
        Me.colNisbaQema.Visible = True
        Me.colNisbaQema.VisibleIndex = 3
        Me.colNisbaQema.Width = 163
        '
        'colNisbaNote
        '
        Me.colNisbaNote.AppearanceCell.Options.UseTextOptions = True
        Me.colNisbaNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colNisbaNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colNisbaNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colNisbaNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colNisbaNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colNisbaNote.Caption = "البــيـــان"
        Me.colNisbaNote.FieldName = "NisbaNote"
        Me.colNisbaNote.MinWidth = 250
        Me.colNisbaNote.Name = "colNisbaNote"
        Me.colNisbaNote.OptionsColumn.AllowFocus = False
        Me.colNisbaNote.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colNisbaNote.OptionsColumn.AllowMove = False
        Me.colNisbaNote.OptionsColumn.AllowShowHide = False
        Me.colNisbaNote.OptionsColumn.ReadOnly = True
        Me.colNisbaNote.Visible = True
        Me.colNisbaNote.VisibleIndex = 4
        Me.colNisbaNote.Width = 250
        '
        'GroupControl4
        '
        Me.GroupControl4.Controls.Add(Me.GroupNisba)
        Me.GroupControl4.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl4.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl4.Name = "GroupControl4"
        Me.GroupControl4.Size = New System.Drawing.Size(780, 80)
        Me.GroupControl4.TabIndex = 2
        Me.GroupControl4.Text = "بيانات الحسـاب"
        '
        'GroupNisba
        '
        Me.GroupNisba.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupNisba.Controls.Add(Me.FatoraID)
        Me.GroupNisba.Controls.Add(Me.DocumentType)
        Me.GroupNisba.Controls.Add(Me.BtnRemoveNisba)
        Me.GroupNisba.Controls.Add(Me.BtnAddNisba)
        Me.GroupNisba.Controls.Add(Me.NisbaQema)
        Me.GroupNisba.Controls.Add(Me.LabelControl22)
        Me.GroupNisba.Controls.Add(Me.NisbaNote)
        Me.GroupNisba.Controls.Add(Me.LabelControl23)
        Me.GroupNisba.Controls.Add(Me.LabelControl24)
        Me.GroupNisba.Controls.Add(Me.IDNumber)
        Me.GroupNisba.Controls.Add(Me.TreeID)
        Me.GroupNisba.Controls.Add(Me.TreeName)
        Me.GroupNisba.Dock = System.Windows.Forms.DockStyle.Right
        Me.GroupNisba.Location = New System.Drawing.Point(1, 22)
        Me.GroupNisba.Name = "GroupNisba"
        Me.GroupNisba.ShowCaption = False
        Me.GroupNisba.Size = New System.Drawing.Size(777, 56)
        Me.GroupNisba.TabIndex = 0
        '
        'FatoraID
        '
        Me.FatoraID.Location = New System.Drawing.Point(619, 2)
        Me.FatoraID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.FatoraID.Name = "FatoraID"
        Me.FatoraID.Size = New System.Drawing.Size(43, 13)
        Me.FatoraID.TabIndex = 13
        Me.FatoraID.Tag = "SkipDirtyEvent"
        Me.FatoraID.Text = "FatoraID"
        Me.FatoraID.Visible = False
        '
        'DocumentType
        '
        Me.DocumentType.Location = New System.Drawing.Point(538, 2)
        Me.DocumentType.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.DocumentType.Name = "DocumentType"
        Me.DocumentType.Size = New System.Drawing.Size(72, 13)
        Me.DocumentType.TabIndex = 13
        Me.DocumentType.Tag = "SkipDirtyEvent"
        Me.DocumentType.Text = "DocumentType"
        Me.DocumentType.Visible = False
        '
        'BtnRemoveNisba
        '
        Me.BtnRemoveNisba.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnRemoveNisba.Appearance.Options.UseFont = True
        Me.BtnRemoveNisba.ImageOptions.Image = CType(resources.GetObject("BtnRemoveNisba.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnRemoveNisba.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnRemoveNisba.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnRemoveNisba.Location = New System.Drawing.Point(4, 18)
        Me.BtnRemoveNisba.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnRemoveNisba.Name = "BtnRemoveNisba"
        Me.BtnRemoveNisba.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRemoveNisba.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnRemoveNisba.Size = New System.Drawing.Size(22, 22)
        Me.BtnRemoveNisba.TabIndex = 0
        Me.BtnRemoveNisba.TabStop = False
        Me.BtnRemoveNisba.ToolTip = "مسح بيانات المنتج"
        '
        'BtnAddNisba
        '
        Me.BtnAddNisba.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAddNisba.Appearance.Options.UseFont = True
        Me.BtnAddNisba.ImageOptions.Image = CType(resources.GetObject("BtnAddNisba.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnAddNisba.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnAddNisba.Location = New System.Drawing.Point(29, 18)
        Me.BtnAddNisba.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnAddNisba.Name = "BtnAddNisba"
        Me.BtnAddNisba.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAddNisba.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnAddNisba.Size = New System.Drawing.Size(22, 22)
        Me.BtnAddNisba.TabIndex = 12
        Me.BtnAddNisba.ToolTip = "إختيار المنتج"
        '
        'NisbaQema
        '
        Me.NisbaQema.EnterMoveNextControl = True
        Me.NisbaQema.Location = New System.Drawing.Point(345, 18)
        Me.NisbaQema.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.NisbaQema.Name = "NisbaQema"
        Me.NisbaQema.Properties.Appearance.Options.UseTextOptions = True
        Me.NisbaQema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.NisbaQema.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.NisbaQema.Size = New System.Drawing.Size(106, 22)
        Me.NisbaQema.TabIndex = 9
        Me.NisbaQema.Tag = ""
        Me.NisbaQema.ToolTip = "النسبـة % - القيمـة"
        '
        'LabelControl22
        '
        Me.LabelControl22.Location = New System.Drawing.Point(457, 23)
        Me.LabelControl22.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.LabelControl22.Name = "LabelControl22"
        Me.LabelControl22.Size = New System.Drawing.Size(45, 13)
        Me.LabelControl22.TabIndex = 8
        Me.LabelControl22.Text = "القيـمــة :"
        '
        'NisbaNote
        '
        Me.NisbaNote.EnterMoveNextControl = True
        Me.NisbaNote.Location = New System.Drawing.Point(55, 18)
        Me.NisbaNote.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.NisbaNote.Name = "NisbaNote"
        Me.NisbaNote.Size = New System.Drawing.Size(197, 22)
        Me.NisbaNote.TabIndex = 11
        Me.NisbaNote.Tag = "*"
        '
        'LabelControl23
        '
        Me.LabelControl23.Location = New System.Drawing.Point(257, 23)
        Me.LabelControl23.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.LabelControl23.Name = "LabelControl23"
        Me.LabelControl23.Size = New System.Drawing.Size(103, 13)
        Me.LabelControl23.TabIndex = 10
        Me.LabelControl23.Text = "الـبـــيــــــــــــــــــــان :"
        '
        'LabelControl24
        '
        Me.LabelControl24.Location = New System.Drawing.Point(689, 23)
        Me.LabelControl24.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl24.Name = "LabelControl24"
        Me.LabelControl24.Size = New System.Drawing.Size(69, 13)
        Me.LabelControl24.TabIndex = 5
        Me.LabelControl24.Text = "اسم الحساب :"
        '
        'IDNumber
        '
        Me.IDNumber.EnterMoveNextControl = True
        Me.IDNumber.Location = New System.Drawing.Point(754, 18)
        Me.IDNumber.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.IDNumber.Name = "IDNumber"
        Me.IDNumber.Properties.ReadOnly = True
        Me.IDNumber.Size = New System.Drawing.Size(12, 22)
        Me.IDNumber.TabIndex = 6
        Me.IDNumber.TabStop = False
        Me.IDNumber.ToolTip = "IDNumber"
        Me.IDNumber.Visible = False
        '
        'TreeID
        '
        Me.TreeID.EnterMoveNextControl = True
        Me.TreeID.Location = New System.Drawing.Point(673, 18)
        Me.TreeID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID.Name = "TreeID"
        Me.TreeID.Properties.ReadOnly = True
        Me.TreeID.Size = New System.Drawing.Size(12, 22)
        Me.TreeID.TabIndex = 6
        Me.TreeID.TabStop = False
        Me.TreeID.ToolTip = "رقم العملية"
        Me.TreeID.Visible = False
        '
        'TreeName
        '
        Me.TreeName.EnterMoveNextControl = True
        Me.TreeName.Location = New System.Drawing.Point(522, 18)
        Me.TreeName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName.Name = "TreeName"
        Me.TreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName.Size = New System.Drawing.Size(163, 22)
        Me.TreeName.TabIndex = 7
        Me.TreeName.Tag = ""
        '
        'TotalQema
        '
        Me.TotalQema.EnterMoveNextControl = True
        Me.TotalQema.Location = New System.Drawing.Point(250, 473)
        Me.TotalQema.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.TotalQema.Name = "TotalQema"
        Me.TotalQema.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalQema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalQema.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalQema.Size = New System.Drawing.Size(96, 22)
        Me.TotalQema.TabIndex = 11
        Me.TotalQema.Tag = ""
        Me.TotalQema.ToolTip = "النسبـة % - القيمـة"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(350, 478)
        Me.LabelControl1.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(82, 13)
        Me.LabelControl1.TabIndex = 10
        Me.LabelControl1.Text = "إجمالي القيـمــة :"
        '
        'BtnPrevInvoice
        '
        Me.BtnPrevInvoice.ImageOptions.SvgImage = Global.DevExpress.Images.ImageResourceCache.Default.GetSvgImage("svgimages/arrows/next.svg")
        Me.BtnPrevInvoice.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnPrevInvoice.Location = New System.Drawing.Point(102, 471)
        Me.BtnPrevInvoice.Name = "BtnPrevInvoice"
        Me.BtnPrevInvoice.Size = New System.Drawing.Size(88, 26)
        Me.BtnPrevInvoice.TabIndex = 12
        Me.BtnPrevInvoice.Text = "السابق"
        Me.BtnPrevInvoice.ToolTip = "نسب الفاتورة السابقة (Page Up)"
        '
        'BtnNextInvoice
        '
        Me.BtnNextInvoice.ImageOptions.SvgImage = Global.DevExpress.Images.ImageResourceCache.Default.GetSvgImage("svgimages/arrows/prev.svg")
        Me.BtnNextInvoice.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnNextInvoice.Location = New System.Drawing.Point(8, 471)
        Me.BtnNextInvoice.Name = "BtnNextInvoice"
        Me.BtnNextInvoice.Size = New System.Drawing.Size(88, 26)
        Me.BtnNextInvoice.TabIndex = 13
        Me.BtnNextInvoice.Text = "التالي"
        Me.BtnNextInvoice.ToolTip = "نسب الفاتورة التالية (Page Down)"
        '
        'FrmFatoraNisba
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(780, 503)
        Me.Controls.Add(Me.BtnPrevInvoice)
        Me.Controls.Add(Me.BtnNextInvoice)
        Me.Controls.Add(Me.TotalQema)
        Me.Controls.Add(Me.LabelControl1)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.GroupControl4)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmFatoraNisba"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "الفواتير"
        Me.Text = "نسـب على الفاتورة"
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl4.ResumeLayout(False)
        CType(Me.GroupNisba, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupNisba.ResumeLayout(False)
        Me.GroupNisba.PerformLayout()
        CType(Me.NisbaQema.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NisbaNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IDNumber.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalQema.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtnImageEdit As DevExpress.XtraEditors.Repository.RepositoryItemImageEdit
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colIDNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeParentID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeNum As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeNumDoted As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeParentName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colNisbaQema As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colNisbaNote As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GroupControl4 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupNisba As DevExpress.XtraEditors.GroupControl
    Friend WithEvents BtnRemoveNisba As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAddNisba As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents NisbaQema As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl22 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents NisbaNote As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl23 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl24 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents IDNumber As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents FatoraID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DocumentType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TotalQema As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnPrevInvoice As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNextInvoice As DevExpress.XtraEditors.SimpleButton

End Class
