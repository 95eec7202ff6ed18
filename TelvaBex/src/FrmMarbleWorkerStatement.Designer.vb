<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMarbleWorkerStatement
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMarbleWorkerStatement))
        Me.components = New System.ComponentModel.Container()
        Me.GroupFilter = New DevExpress.XtraEditors.GroupControl()
        Me.LblWorkerName = New DevExpress.XtraEditors.LabelControl()
        Me.WorkerName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.WorkerID = New DevExpress.XtraEditors.TextEdit()
        Me.LblPeriodFrom = New DevExpress.XtraEditors.LabelControl()
        Me.PeriodFrom = New DevExpress.XtraEditors.DateEdit()
        Me.LblPeriodTo = New DevExpress.XtraEditors.LabelControl()
        Me.PeriodTo = New DevExpress.XtraEditors.DateEdit()
        Me.GroupStatement = New DevExpress.XtraEditors.GroupControl()
        Me.GridControlStatement = New DevExpress.XtraGrid.GridControl()
        Me.GridViewStatement = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colFatoraID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSheetID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colQaidID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colJournalSheetID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSourceKind = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colInvoiceDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colInvoiceNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colServiceName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEdges = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colQuantity = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUnit = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colNetServiceAmount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWageRate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colWageAmount = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PanelBottom = New DevExpress.XtraEditors.PanelControl()
        Me.BtnSearch = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAccount = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDailyWage = New DevExpress.XtraEditors.SimpleButton()
        Me.LblTotal = New DevExpress.XtraEditors.LabelControl()
        CType(Me.GroupFilter, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WorkerName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WorkerID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PeriodFrom.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PeriodTo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupStatement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControlStatement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridViewStatement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupFilter
        '
        Me.GroupFilter.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GroupFilter.Appearance.Options.UseFont = True
        Me.GroupFilter.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.GroupFilter.AppearanceCaption.Options.UseFont = True
        Me.GroupFilter.Name = "GroupFilter"
        Me.GroupFilter.Location = New System.Drawing.Point(0, 0)
        Me.GroupFilter.Size = New System.Drawing.Size(1120, 106)
        Me.GroupFilter.Text = "الفني والفترة"
        Me.GroupFilter.Dock = System.Windows.Forms.DockStyle.Top
        '
        'LblWorkerName
        '
        Me.LblWorkerName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblWorkerName.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblWorkerName.Appearance.Options.UseFont = True
        Me.LblWorkerName.Name = "LblWorkerName"
        Me.LblWorkerName.Location = New System.Drawing.Point(720, 27)
        Me.LblWorkerName.Size = New System.Drawing.Size(380, 22)
        Me.LblWorkerName.Text = "الفني :"
        Me.GroupFilter.Controls.Add(Me.LblWorkerName)
        Me.LblWorkerName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblWorkerName.Appearance.Options.UseTextOptions = True
        Me.LblWorkerName.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblWorkerName.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'WorkerName
        '
        Me.WorkerName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.WorkerName.Properties.Appearance.Options.UseFont = True
        Me.WorkerName.Name = "WorkerName"
        Me.WorkerName.Location = New System.Drawing.Point(720, 54)
        Me.WorkerName.Size = New System.Drawing.Size(380, 30)
        Me.GroupFilter.Controls.Add(Me.WorkerName)
        Me.WorkerName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WorkerName.ToolTip = "اختر الفني لعرض مصنعياته"
        Me.WorkerName.Properties.AutoHeight = False
        Me.WorkerName.Properties.Appearance.Options.UseTextOptions = True
        Me.WorkerName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WorkerName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WorkerName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.WorkerName.Properties.Buttons.Clear()
        Me.WorkerName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        '
        'WorkerID
        '
        Me.WorkerID.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.WorkerID.Properties.Appearance.Options.UseFont = True
        Me.WorkerID.Name = "WorkerID"
        Me.WorkerID.Location = New System.Drawing.Point(0, 0)
        Me.WorkerID.Size = New System.Drawing.Size(10, 10)
        Me.GroupFilter.Controls.Add(Me.WorkerID)
        Me.WorkerID.Visible = False
        Me.WorkerID.Enabled = False
        '
        'LblPeriodFrom
        '
        Me.LblPeriodFrom.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblPeriodFrom.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblPeriodFrom.Appearance.Options.UseFont = True
        Me.LblPeriodFrom.Name = "LblPeriodFrom"
        Me.LblPeriodFrom.Location = New System.Drawing.Point(370, 27)
        Me.LblPeriodFrom.Size = New System.Drawing.Size(330, 22)
        Me.LblPeriodFrom.Text = "من تاريخ :"
        Me.GroupFilter.Controls.Add(Me.LblPeriodFrom)
        Me.LblPeriodFrom.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblPeriodFrom.Appearance.Options.UseTextOptions = True
        Me.LblPeriodFrom.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblPeriodFrom.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'PeriodFrom
        '
        Me.PeriodFrom.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.PeriodFrom.Properties.Appearance.Options.UseFont = True
        Me.PeriodFrom.Name = "PeriodFrom"
        Me.PeriodFrom.Location = New System.Drawing.Point(370, 54)
        Me.PeriodFrom.Size = New System.Drawing.Size(330, 30)
        Me.GroupFilter.Controls.Add(Me.PeriodFrom)
        Me.PeriodFrom.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PeriodFrom.ToolTip = "من تاريخ :"
        Me.PeriodFrom.Properties.AutoHeight = False
        Me.PeriodFrom.Properties.Appearance.Options.UseTextOptions = True
        Me.PeriodFrom.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PeriodFrom.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PeriodFrom.Properties.Buttons.Clear()
        Me.PeriodFrom.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.PeriodFrom.Properties.CalendarTimeProperties.Buttons.Clear()
        Me.PeriodFrom.Properties.CalendarTimeProperties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.PeriodFrom.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.PeriodFrom.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.PeriodFrom.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.PeriodFrom.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.PeriodFrom.Properties.Mask.EditMask = "yyyy-MM-dd"
        '
        'LblPeriodTo
        '
        Me.LblPeriodTo.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblPeriodTo.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblPeriodTo.Appearance.Options.UseFont = True
        Me.LblPeriodTo.Name = "LblPeriodTo"
        Me.LblPeriodTo.Location = New System.Drawing.Point(20, 27)
        Me.LblPeriodTo.Size = New System.Drawing.Size(330, 22)
        Me.LblPeriodTo.Text = "إلى تاريخ :"
        Me.GroupFilter.Controls.Add(Me.LblPeriodTo)
        Me.LblPeriodTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblPeriodTo.Appearance.Options.UseTextOptions = True
        Me.LblPeriodTo.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblPeriodTo.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'PeriodTo
        '
        Me.PeriodTo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.PeriodTo.Properties.Appearance.Options.UseFont = True
        Me.PeriodTo.Name = "PeriodTo"
        Me.PeriodTo.Location = New System.Drawing.Point(20, 54)
        Me.PeriodTo.Size = New System.Drawing.Size(330, 30)
        Me.GroupFilter.Controls.Add(Me.PeriodTo)
        Me.PeriodTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PeriodTo.ToolTip = "إلى تاريخ :"
        Me.PeriodTo.Properties.AutoHeight = False
        Me.PeriodTo.Properties.Appearance.Options.UseTextOptions = True
        Me.PeriodTo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PeriodTo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PeriodTo.Properties.Buttons.Clear()
        Me.PeriodTo.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.PeriodTo.Properties.CalendarTimeProperties.Buttons.Clear()
        Me.PeriodTo.Properties.CalendarTimeProperties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.PeriodTo.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.PeriodTo.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.PeriodTo.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.PeriodTo.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.PeriodTo.Properties.Mask.EditMask = "yyyy-MM-dd"
        '
        'GroupStatement
        '
        Me.GroupStatement.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GroupStatement.Appearance.Options.UseFont = True
        Me.GroupStatement.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.GroupStatement.AppearanceCaption.Options.UseFont = True
        Me.GroupStatement.Name = "GroupStatement"
        Me.GroupStatement.Text = "حركة المصنعيات — انقر مرتين لفتح الفاتورة"
        Me.GroupStatement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControlStatement.Name = "GridControlStatement"
        Me.GridControlStatement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupStatement.Controls.Add(Me.GridControlStatement)
        '
        'GridViewStatement
        '
        Me.GridViewStatement.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewStatement.Appearance.Row.Options.UseFont = True
        Me.GridViewStatement.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.GridViewStatement.Appearance.HeaderPanel.Options.UseFont = True
        Me.GridViewStatement.Appearance.FooterPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewStatement.Appearance.FooterPanel.Options.UseFont = True
        Me.GridViewStatement.Appearance.GroupRow.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewStatement.Appearance.GroupRow.Options.UseFont = True
        Me.GridViewStatement.Appearance.GroupRow.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewStatement.Appearance.GroupFooter.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewStatement.Appearance.GroupFooter.Options.UseFont = True
        Me.GridViewStatement.Appearance.GroupFooter.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewStatement.Appearance.GroupPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewStatement.Appearance.GroupPanel.Options.UseFont = True
        Me.GridViewStatement.Appearance.GroupPanel.Options.UseTextOptions = True
        Me.GridViewStatement.Appearance.GroupPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewStatement.Appearance.GroupPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewStatement.Appearance.GroupPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewStatement.Appearance.GroupButton.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewStatement.Appearance.GroupButton.Options.UseFont = True
        Me.GridViewStatement.Appearance.GroupButton.Options.UseTextOptions = True
        Me.GridViewStatement.Appearance.GroupButton.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewStatement.Appearance.GroupButton.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewStatement.Appearance.GroupButton.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewStatement.Appearance.FilterPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewStatement.Appearance.FilterPanel.Options.UseFont = True
        Me.GridViewStatement.Appearance.FilterPanel.Options.UseTextOptions = True
        Me.GridViewStatement.Appearance.FilterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewStatement.Appearance.FilterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewStatement.Appearance.FilterPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewStatement.Appearance.FocusedRow.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewStatement.Appearance.FocusedRow.Options.UseFont = True
        Me.GridViewStatement.Appearance.FocusedRow.Options.UseTextOptions = True
        Me.GridViewStatement.Appearance.FocusedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewStatement.Appearance.FocusedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewStatement.Appearance.FocusedRow.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewStatement.Appearance.SelectedRow.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.GridViewStatement.Appearance.SelectedRow.Options.UseFont = True
        Me.GridViewStatement.Appearance.SelectedRow.Options.UseTextOptions = True
        Me.GridViewStatement.Appearance.SelectedRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewStatement.Appearance.SelectedRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewStatement.Appearance.SelectedRow.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewStatement.RowHeight = 26
        Me.GridViewStatement.ColumnPanelRowHeight = 26
        Me.GridViewStatement.GroupRowHeight = 26
        Me.GridViewStatement.OptionsView.ColumnHeaderAutoHeight = DevExpress.Utils.DefaultBoolean.False
        Me.GridViewStatement.Appearance.Row.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewStatement.Appearance.HeaderPanel.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.GridViewStatement.Name = "GridViewStatement"
        Me.GridControlStatement.MainView = Me.GridViewStatement
        Me.GridViewStatement.GridControl = Me.GridControlStatement
        Me.GridControlStatement.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridViewStatement})
        Me.GridViewStatement.OptionsBehavior.Editable = False
        Me.GridViewStatement.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridViewStatement.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridViewStatement.OptionsView.ColumnAutoWidth = True
        Me.GridViewStatement.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
        Me.GridViewStatement.OptionsView.ShowGroupPanel = False
        Me.GridViewStatement.OptionsView.ShowAutoFilterRow = True
        Me.GridViewStatement.OptionsView.ShowFooter = False
        Me.GridViewStatement.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridViewStatement.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewStatement.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewStatement.Appearance.Row.Options.UseTextOptions = True
        Me.GridViewStatement.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewStatement.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewStatement.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.GridViewStatement.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewStatement.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewStatement.Appearance.GroupRow.Options.UseTextOptions = True
        Me.GridViewStatement.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewStatement.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridViewStatement.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.GridViewStatement.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridViewStatement.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colFatoraID
        '
        Me.colFatoraID.Name = "colFatoraID"
        Me.colFatoraID.FieldName = "FatoraID"
        Me.colFatoraID.Caption = "الهوية"
        Me.colFatoraID.Width = 40
        Me.colFatoraID.MinWidth = 40
        Me.colFatoraID.OptionsColumn.AllowEdit = False
        Me.colFatoraID.OptionsColumn.ReadOnly = True
        Me.colFatoraID.Visible = False
        Me.colFatoraID.OptionsColumn.ShowInCustomizationForm = False
        Me.colFatoraID.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraID.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colSheetID
        '
        Me.colSheetID.Name = "colSheetID"
        Me.colSheetID.FieldName = "SheetID"
        Me.colSheetID.Caption = "المستند"
        Me.colSheetID.Width = 40
        Me.colSheetID.MinWidth = 40
        Me.colSheetID.OptionsColumn.AllowEdit = False
        Me.colSheetID.OptionsColumn.ReadOnly = True
        Me.colSheetID.Visible = False
        Me.colSheetID.OptionsColumn.ShowInCustomizationForm = False
        Me.colSheetID.AppearanceCell.Options.UseTextOptions = True
        Me.colSheetID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSheetID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSheetID.AppearanceHeader.Options.UseTextOptions = True
        Me.colSheetID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSheetID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colQaidID
        '
        Me.colQaidID.AppearanceCell.Options.UseTextOptions = True
        Me.colQaidID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colQaidID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colQaidID.AppearanceHeader.Options.UseTextOptions = True
        Me.colQaidID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colQaidID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colQaidID.Name = "colQaidID"
        Me.colQaidID.FieldName = "QaidID"
        Me.colQaidID.Visible = False
        Me.colQaidID.OptionsColumn.AllowEdit = False
        Me.colQaidID.OptionsColumn.ReadOnly = True
        Me.colQaidID.OptionsColumn.ShowInCustomizationForm = False
        '
        'colJournalSheetID
        '
        Me.colJournalSheetID.AppearanceCell.Options.UseTextOptions = True
        Me.colJournalSheetID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colJournalSheetID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colJournalSheetID.AppearanceHeader.Options.UseTextOptions = True
        Me.colJournalSheetID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colJournalSheetID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colJournalSheetID.Name = "colJournalSheetID"
        Me.colJournalSheetID.FieldName = "JournalSheetID"
        Me.colJournalSheetID.Visible = False
        Me.colJournalSheetID.OptionsColumn.AllowEdit = False
        Me.colJournalSheetID.OptionsColumn.ReadOnly = True
        Me.colJournalSheetID.OptionsColumn.ShowInCustomizationForm = False
        '
        'colSourceKind
        '
        Me.colSourceKind.AppearanceCell.Options.UseTextOptions = True
        Me.colSourceKind.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceKind.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSourceKind.AppearanceHeader.Options.UseTextOptions = True
        Me.colSourceKind.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSourceKind.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSourceKind.Name = "colSourceKind"
        Me.colSourceKind.FieldName = "SourceKind"
        Me.colSourceKind.Visible = False
        Me.colSourceKind.OptionsColumn.AllowEdit = False
        Me.colSourceKind.OptionsColumn.ReadOnly = True
        Me.colSourceKind.OptionsColumn.ShowInCustomizationForm = False
        '
        'colInvoiceDate
        '
        Me.colInvoiceDate.Name = "colInvoiceDate"
        Me.colInvoiceDate.FieldName = "InvoiceDate"
        Me.colInvoiceDate.Caption = "التاريخ"
        Me.colInvoiceDate.Width = 110
        Me.colInvoiceDate.MinWidth = 90
        Me.colInvoiceDate.OptionsColumn.AllowEdit = False
        Me.colInvoiceDate.OptionsColumn.ReadOnly = True
        Me.colInvoiceDate.Visible = True
        Me.colInvoiceDate.OptionsColumn.ShowInCustomizationForm = True
        Me.colInvoiceDate.VisibleIndex = 0
        Me.colInvoiceDate.AppearanceCell.Options.UseTextOptions = True
        Me.colInvoiceDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colInvoiceDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colInvoiceDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colInvoiceDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colInvoiceDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colInvoiceNumber
        '
        Me.colInvoiceNumber.Name = "colInvoiceNumber"
        Me.colInvoiceNumber.FieldName = "InvoiceNumber"
        Me.colInvoiceNumber.Caption = "المستند"
        Me.colInvoiceNumber.Width = 100
        Me.colInvoiceNumber.MinWidth = 90
        Me.colInvoiceNumber.OptionsColumn.AllowEdit = False
        Me.colInvoiceNumber.OptionsColumn.ReadOnly = True
        Me.colInvoiceNumber.Visible = True
        Me.colInvoiceNumber.OptionsColumn.ShowInCustomizationForm = True
        Me.colInvoiceNumber.VisibleIndex = 1
        Me.colInvoiceNumber.AppearanceCell.Options.UseTextOptions = True
        Me.colInvoiceNumber.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colInvoiceNumber.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colInvoiceNumber.AppearanceHeader.Options.UseTextOptions = True
        Me.colInvoiceNumber.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colInvoiceNumber.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colServiceName
        '
        Me.colServiceName.Name = "colServiceName"
        Me.colServiceName.FieldName = "ServiceName"
        Me.colServiceName.Caption = "المصنعية"
        Me.colServiceName.Width = 250
        Me.colServiceName.MinWidth = 150
        Me.colServiceName.OptionsColumn.AllowEdit = False
        Me.colServiceName.OptionsColumn.ReadOnly = True
        Me.colServiceName.Visible = True
        Me.colServiceName.OptionsColumn.ShowInCustomizationForm = True
        Me.colServiceName.VisibleIndex = 2
        Me.colServiceName.AppearanceCell.Options.UseTextOptions = True
        Me.colServiceName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colServiceName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colServiceName.AppearanceHeader.Options.UseTextOptions = True
        Me.colServiceName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colServiceName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colEdges
        '
        Me.colEdges.Name = "colEdges"
        Me.colEdges.FieldName = "EdgesText"
        Me.colEdges.Caption = "الحواف"
        Me.colEdges.Width = 210
        Me.colEdges.MinWidth = 90
        Me.colEdges.OptionsColumn.AllowEdit = False
        Me.colEdges.OptionsColumn.ReadOnly = True
        Me.colEdges.Visible = True
        Me.colEdges.OptionsColumn.ShowInCustomizationForm = True
        Me.colEdges.VisibleIndex = 3
        Me.colEdges.AppearanceCell.Options.UseTextOptions = True
        Me.colEdges.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEdges.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEdges.AppearanceHeader.Options.UseTextOptions = True
        Me.colEdges.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEdges.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colQuantity
        '
        Me.colQuantity.Name = "colQuantity"
        Me.colQuantity.FieldName = "Quantity"
        Me.colQuantity.Caption = "الكمية"
        Me.colQuantity.Width = 90
        Me.colQuantity.MinWidth = 90
        Me.colQuantity.OptionsColumn.AllowEdit = False
        Me.colQuantity.OptionsColumn.ReadOnly = True
        Me.colQuantity.Visible = True
        Me.colQuantity.OptionsColumn.ShowInCustomizationForm = True
        Me.colQuantity.VisibleIndex = 4
        Me.colQuantity.AppearanceCell.Options.UseTextOptions = True
        Me.colQuantity.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colQuantity.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colQuantity.AppearanceHeader.Options.UseTextOptions = True
        Me.colQuantity.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colQuantity.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colQuantity.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colQuantity.DisplayFormat.FormatString = "n3"
        '
        'colUnit
        '
        Me.colUnit.Name = "colUnit"
        Me.colUnit.FieldName = "UnitName"
        Me.colUnit.Caption = "الوحدة"
        Me.colUnit.Width = 100
        Me.colUnit.MinWidth = 90
        Me.colUnit.OptionsColumn.AllowEdit = False
        Me.colUnit.OptionsColumn.ReadOnly = True
        Me.colUnit.Visible = True
        Me.colUnit.OptionsColumn.ShowInCustomizationForm = True
        Me.colUnit.VisibleIndex = 5
        Me.colUnit.AppearanceCell.Options.UseTextOptions = True
        Me.colUnit.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUnit.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUnit.AppearanceHeader.Options.UseTextOptions = True
        Me.colUnit.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUnit.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colNetServiceAmount
        '
        Me.colNetServiceAmount.Name = "colNetServiceAmount"
        Me.colNetServiceAmount.FieldName = "NetServiceAmount"
        Me.colNetServiceAmount.Caption = "صافي المصنعية"
        Me.colNetServiceAmount.Width = 165
        Me.colNetServiceAmount.MinWidth = 90
        Me.colNetServiceAmount.OptionsColumn.AllowEdit = False
        Me.colNetServiceAmount.OptionsColumn.ReadOnly = True
        Me.colNetServiceAmount.Visible = True
        Me.colNetServiceAmount.OptionsColumn.ShowInCustomizationForm = True
        Me.colNetServiceAmount.VisibleIndex = 6
        Me.colNetServiceAmount.AppearanceCell.Options.UseTextOptions = True
        Me.colNetServiceAmount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colNetServiceAmount.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colNetServiceAmount.AppearanceHeader.Options.UseTextOptions = True
        Me.colNetServiceAmount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colNetServiceAmount.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colNetServiceAmount.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colNetServiceAmount.DisplayFormat.FormatString = "n3"
        '
        'colWageRate
        '
        Me.colWageRate.Name = "colWageRate"
        Me.colWageRate.FieldName = "WageRateText"
        Me.colWageRate.Caption = "تعريف الأجر"
        Me.colWageRate.Width = 175
        Me.colWageRate.MinWidth = 145
        Me.colWageRate.OptionsColumn.AllowEdit = False
        Me.colWageRate.OptionsColumn.ReadOnly = True
        Me.colWageRate.Visible = True
        Me.colWageRate.OptionsColumn.ShowInCustomizationForm = True
        Me.colWageRate.VisibleIndex = 7
        Me.colWageRate.AppearanceCell.Options.UseTextOptions = True
        Me.colWageRate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWageRate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWageRate.AppearanceHeader.Options.UseTextOptions = True
        Me.colWageRate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWageRate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'colWageAmount
        '
        Me.colWageAmount.Name = "colWageAmount"
        Me.colWageAmount.FieldName = "WageAmount"
        Me.colWageAmount.Caption = "أجر الفني"
        Me.colWageAmount.Width = 145
        Me.colWageAmount.MinWidth = 125
        Me.colWageAmount.OptionsColumn.AllowEdit = False
        Me.colWageAmount.OptionsColumn.ReadOnly = True
        Me.colWageAmount.Visible = True
        Me.colWageAmount.OptionsColumn.ShowInCustomizationForm = True
        Me.colWageAmount.VisibleIndex = 8
        Me.colWageAmount.AppearanceCell.Options.UseTextOptions = True
        Me.colWageAmount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWageAmount.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWageAmount.AppearanceHeader.Options.UseTextOptions = True
        Me.colWageAmount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colWageAmount.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colWageAmount.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colWageAmount.DisplayFormat.FormatString = "n3"
        Me.GridViewStatement.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colFatoraID, Me.colSheetID, Me.colQaidID, Me.colJournalSheetID, Me.colSourceKind, Me.colInvoiceDate, Me.colInvoiceNumber, Me.colServiceName, Me.colEdges, Me.colQuantity, Me.colUnit, Me.colNetServiceAmount, Me.colWageRate, Me.colWageAmount})
        Me.colInvoiceDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colInvoiceDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        '
        'PanelBottom
        '
        Me.PanelBottom.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.PanelBottom.Appearance.Options.UseFont = True
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Location = New System.Drawing.Point(0, 635)
        Me.PanelBottom.Size = New System.Drawing.Size(1120, 45)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        '
        'BtnSearch
        '
        Me.BtnSearch.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.BtnSearch.Appearance.Options.UseFont = True
        Me.BtnSearch.Name = "BtnSearch"
        Me.BtnSearch.Text = ""
        Me.BtnSearch.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSearch.ToolTip = "عرض كشف المصنعيات"
        Me.BtnSearch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSearch.ImageOptions.SvgImage = CType(resources.GetObject("BtnSearch.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSearch.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnSearch.Size = New System.Drawing.Size(51, 41)
        '
        'BtnPrint
        '
        Me.BtnPrint.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.BtnPrint.Appearance.Options.UseFont = True
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.Text = ""
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ToolTip = "طباعة كشف المصنعيات"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnPrint.Size = New System.Drawing.Size(51, 41)
        '
        'BtnAccount
        '
        Me.BtnAccount.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.BtnAccount.Appearance.Options.UseFont = True
        Me.BtnAccount.Name = "BtnAccount"
        Me.BtnAccount.Text = ""
        Me.BtnAccount.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnAccount.ToolTip = "فتح كشف حساب الفني وسنداته"
        Me.BtnAccount.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAccount.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnAccount.ImageOptions.SvgImage = CType(resources.GetObject("BtnAccount.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnAccount.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnAccount.Size = New System.Drawing.Size(51, 41)
        '
        'BtnDailyWage
        '
        Me.BtnDailyWage.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.BtnDailyWage.Appearance.Options.UseFont = True
        Me.BtnDailyWage.Name = "BtnDailyWage"
        Me.BtnDailyWage.Text = ""
        Me.BtnDailyWage.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDailyWage.ToolTip = "تسجيل يومية للفني"
        Me.BtnDailyWage.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDailyWage.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnDailyWage.ImageOptions.SvgImage = CType(resources.GetObject("BtnDailyWage.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDailyWage.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnDailyWage.Size = New System.Drawing.Size(51, 41)
        '
        'LblTotal
        '
        Me.LblTotal.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblTotal.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.LblTotal.Appearance.Options.UseFont = True
        Me.LblTotal.Name = "LblTotal"
        Me.LblTotal.Location = New System.Drawing.Point(18, 7)
        Me.LblTotal.Size = New System.Drawing.Size(700, 28)
        Me.LblTotal.Text = "إجمالي أجر الفني : 0"
        Me.PanelBottom.Controls.Add(Me.LblTotal)
        Me.LblTotal.Appearance.Options.UseTextOptions = True
        Me.LblTotal.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblTotal.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PanelBottom.Controls.Add(Me.BtnDailyWage)
        Me.PanelBottom.Controls.Add(Me.BtnAccount)
        Me.PanelBottom.Controls.Add(Me.BtnPrint)
        Me.PanelBottom.Controls.Add(Me.BtnSearch)
        Me.BtnSearch.TabIndex = 0
        Me.BtnPrint.TabIndex = 1
        Me.BtnAccount.TabIndex = 2
        Me.BtnDailyWage.TabIndex = 3
        '
        'FrmMarbleWorkerStatement
        '
        Me.Controls.Add(Me.GroupStatement)
        Me.Controls.Add(Me.GroupFilter)
        Me.Controls.Add(Me.PanelBottom)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1120, 680)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.MinimumSize = New System.Drawing.Size(1136, 660)
        Me.KeyPreview = True
        Me.Name = "FrmMarbleWorkerStatement"
        Me.Text = "كشف مصنعيات الفني"
        CType(Me.PanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridViewStatement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControlStatement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupStatement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PeriodTo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PeriodFrom.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WorkerID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WorkerName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupFilter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReportFilterLayout = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportFilterRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportQuickFilters = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportLayoutFilterButton = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportAdvancedSummary = New DevExpress.XtraEditors.LabelControl()
        Me.ReportLayoutSummary = New DevExpress.XtraLayout.LayoutControlItem()
        Me.BtnReportFilters = New DevExpress.XtraEditors.SimpleButton()
        Me.ReportResultsHost = New DevExpress.XtraEditors.PanelControl()
        Me.ReportFilterDrawer = New DevExpress.XtraEditors.PanelControl()
        Me.ReportDrawerHeader = New DevExpress.XtraEditors.PanelControl()
        Me.ReportDrawerHeaderLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.ReportDrawerTitle = New DevExpress.XtraEditors.LabelControl()
        Me.BtnPinReportFilters = New DevExpress.XtraEditors.CheckButton()
        Me.ReportDrawerViewport = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.ReportDrawerLayout = New DevExpress.XtraLayout.LayoutControl()
        Me.ReportDrawerRoot = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.ReportDrawerSpace = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.ReportLayoutWorkerName = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutPeriodFrom = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ReportLayoutPeriodTo = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.ReportFilterLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportFilterRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportQuickFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutFilterButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportResultsHost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportFilterDrawer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportDrawerSpace, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutWorkerName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutPeriodFrom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportLayoutPeriodTo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReportFilterLayout.SuspendLayout()
        Me.ReportDrawerLayout.SuspendLayout()
        Me.ReportResultsHost.SuspendLayout()
        Me.ReportFilterDrawer.SuspendLayout()
        Me.ReportDrawerHeader.SuspendLayout()
        Me.ReportDrawerViewport.SuspendLayout()
        '
        'ReportFilterLayout
        '
        Me.ReportFilterLayout.Name = "ReportFilterLayout"
        Me.ReportFilterLayout.Root = Me.ReportFilterRoot
        Me.ReportFilterLayout.OptionsFocus.EnableAutoTabOrder = False
        Me.ReportFilterLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportFilterLayout.AutoSize = False
        Me.ReportFilterLayout.Size = New System.Drawing.Size(840, 82)
        Me.ReportFilterLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportFilterLayout.AllowCustomization = False
        '
        'ReportFilterRoot
        '
        Me.ReportFilterRoot.Name = "ReportFilterRoot"
        Me.ReportFilterRoot.TextVisible = False
        Me.ReportFilterRoot.GroupBordersVisible = False
        Me.ReportFilterRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        Me.ReportFilterRoot.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportFilterRoot.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 100.0R}})
        Me.ReportFilterRoot.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 40.0R}, New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 22.0R}})
        '
        'ReportQuickFilters
        '
        Me.ReportQuickFilters.Name = "ReportQuickFilters"
        Me.ReportQuickFilters.Text = ""
        Me.ReportQuickFilters.TextVisible = False
        Me.ReportQuickFilters.GroupBordersVisible = False
        Me.ReportQuickFilters.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.ReportQuickFilters.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table
        Me.ReportQuickFilters.OptionsTableLayoutGroup.ColumnDefinitions.AddRange(New DevExpress.XtraLayout.ColumnDefinition() {New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Percent, .Width = 33.3333R}, New DevExpress.XtraLayout.ColumnDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Width = 140.0R}})
        Me.ReportQuickFilters.OptionsTableLayoutGroup.RowDefinitions.AddRange(New DevExpress.XtraLayout.RowDefinition() {New DevExpress.XtraLayout.RowDefinition() With {.SizeType = System.Windows.Forms.SizeType.Absolute, .Height = 34.0R}})
        '
        'WorkerName
        '
        Me.ReportFilterLayout.Controls.Add(Me.WorkerName)
        Me.WorkerName.Dock = System.Windows.Forms.DockStyle.None
        Me.WorkerName.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.WorkerName.TabIndex = 0
        Me.WorkerName.TabStop = True
        Me.ReportLayoutWorkerName.Name = "ReportLayoutWorkerName"
        Me.ReportLayoutWorkerName.Control = Me.WorkerName
        Me.ReportLayoutWorkerName.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutWorkerName.Text = "الفني :"
        Me.ReportLayoutWorkerName.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutWorkerName.TextToControlDistance = 6
        Me.ReportLayoutWorkerName.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutWorkerName.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutWorkerName.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutWorkerName.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutWorkerName.TextSize = New System.Drawing.Size(68, 18)
        Me.WorkerName.Properties.Appearance.Options.UseTextOptions = True
        Me.WorkerName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.WorkerName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutWorkerName.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 2, 2)
        Me.ReportLayoutWorkerName.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutWorkerName.OptionsTableLayoutItem.ColumnIndex = 0
        Me.WorkerName.Visible = True
        Me.WorkerName.Properties.AutoHeight = True
        '
        'PeriodFrom
        '
        Me.ReportFilterLayout.Controls.Add(Me.PeriodFrom)
        Me.PeriodFrom.Dock = System.Windows.Forms.DockStyle.None
        Me.PeriodFrom.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.PeriodFrom.TabIndex = 1
        Me.PeriodFrom.TabStop = True
        Me.ReportLayoutPeriodFrom.Name = "ReportLayoutPeriodFrom"
        Me.ReportLayoutPeriodFrom.Control = Me.PeriodFrom
        Me.ReportLayoutPeriodFrom.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutPeriodFrom.Text = "من تاريخ :"
        Me.ReportLayoutPeriodFrom.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutPeriodFrom.TextToControlDistance = 6
        Me.ReportLayoutPeriodFrom.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutPeriodFrom.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutPeriodFrom.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutPeriodFrom.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutPeriodFrom.TextSize = New System.Drawing.Size(68, 18)
        Me.PeriodFrom.Properties.Appearance.Options.UseTextOptions = True
        Me.PeriodFrom.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PeriodFrom.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutPeriodFrom.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutPeriodFrom.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutPeriodFrom.OptionsTableLayoutItem.ColumnIndex = 1
        Me.PeriodFrom.Visible = True
        Me.PeriodFrom.Properties.AutoHeight = True
        '
        'PeriodTo
        '
        Me.ReportFilterLayout.Controls.Add(Me.PeriodTo)
        Me.PeriodTo.Dock = System.Windows.Forms.DockStyle.None
        Me.PeriodTo.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.PeriodTo.TabIndex = 2
        Me.PeriodTo.TabStop = True
        Me.ReportLayoutPeriodTo.Name = "ReportLayoutPeriodTo"
        Me.ReportLayoutPeriodTo.Control = Me.PeriodTo
        Me.ReportLayoutPeriodTo.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutPeriodTo.Text = "إلى تاريخ :"
        Me.ReportLayoutPeriodTo.TextLocation = DevExpress.Utils.Locations.Left
        Me.ReportLayoutPeriodTo.TextToControlDistance = 6
        Me.ReportLayoutPeriodTo.AppearanceItemCaption.Options.UseTextOptions = True
        Me.ReportLayoutPeriodTo.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.ReportLayoutPeriodTo.AppearanceItemCaption.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutPeriodTo.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.ReportLayoutPeriodTo.TextSize = New System.Drawing.Size(68, 18)
        Me.PeriodTo.Properties.Appearance.Options.UseTextOptions = True
        Me.PeriodTo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PeriodTo.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutPeriodTo.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutPeriodTo.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutPeriodTo.OptionsTableLayoutItem.ColumnIndex = 2
        Me.PeriodTo.Visible = True
        Me.PeriodTo.Properties.AutoHeight = True
        '
        'BtnReportFilters
        '
        Me.ReportFilterLayout.Controls.Add(Me.BtnReportFilters)
        Me.BtnReportFilters.Name = "BtnReportFilters"
        Me.BtnReportFilters.Text = "الفلاتر"
        Me.BtnReportFilters.ToolTip = "إظهار أو إخفاء فلاتر التقرير"
        Me.BtnReportFilters.TabIndex = 3
        Me.BtnReportFilters.TabStop = True
        Me.BtnReportFilters.Size = New System.Drawing.Size(126, 41)
        Me.BtnReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportFilterImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnReportFilters.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.BtnReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnReportFilters.ImageOptions.ImageToTextIndent = 6
        Me.ReportLayoutFilterButton.Name = "ReportLayoutFilterButton"
        Me.ReportLayoutFilterButton.Control = Me.BtnReportFilters
        Me.ReportLayoutFilterButton.ContentVertAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportLayoutFilterButton.TextVisible = False
        Me.ReportLayoutFilterButton.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 4, 2, 2)
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.RowIndex = 0
        Me.ReportLayoutFilterButton.OptionsTableLayoutItem.ColumnIndex = 3
        Me.ReportQuickFilters.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportLayoutWorkerName, Me.ReportLayoutPeriodFrom, Me.ReportLayoutPeriodTo, Me.ReportLayoutFilterButton})
        Me.ReportQuickFilters.OptionsTableLayoutItem.RowIndex = 0
        '
        'ReportAdvancedSummary
        '
        Me.ReportFilterLayout.Controls.Add(Me.ReportAdvancedSummary)
        Me.ReportAdvancedSummary.Name = "ReportAdvancedSummary"
        Me.ReportAdvancedSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ReportAdvancedSummary.Appearance.Options.UseTextOptions = True
        Me.ReportAdvancedSummary.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportAdvancedSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ReportAdvancedSummary.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.ReportAdvancedSummary.Text = "حدد الفلاتر ثم اضغط بحث"
        Me.ReportAdvancedSummary.TabIndex = 4
        Me.ReportLayoutSummary.Name = "ReportLayoutSummary"
        Me.ReportLayoutSummary.Control = Me.ReportAdvancedSummary
        Me.ReportLayoutSummary.TextVisible = False
        Me.ReportLayoutSummary.Padding = New DevExpress.XtraLayout.Utils.Padding(4, 24, 0, 0)
        Me.ReportLayoutSummary.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ReportLayoutSummary.MinSize = New System.Drawing.Size(80, 22)
        Me.ReportLayoutSummary.MaxSize = New System.Drawing.Size(0, 22)
        Me.ReportLayoutSummary.OptionsTableLayoutItem.RowIndex = 1
        Me.ReportFilterRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportQuickFilters, Me.ReportLayoutSummary})
        Me.ReportDrawerSpace.Name = "ReportDrawerSpace"
        Me.ReportDrawerSpace.AllowHotTrack = False
        Me.ReportDrawerSpace.Size = New System.Drawing.Size(360, 10)
        Me.ReportDrawerRoot.Name = "ReportDrawerRoot"
        Me.ReportDrawerRoot.Text = ""
        Me.ReportDrawerRoot.TextVisible = False
        Me.ReportDrawerRoot.GroupBordersVisible = False
        Me.ReportDrawerRoot.Padding = New DevExpress.XtraLayout.Utils.Padding(12, 12, 4, 4)
        Me.ReportDrawerRoot.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.ReportDrawerSpace})
        Me.ReportDrawerLayout.Name = "ReportDrawerLayout"
        Me.ReportDrawerLayout.Root = Me.ReportDrawerRoot
        Me.ReportDrawerLayout.OptionsFocus.EnableAutoTabOrder = False
        Me.ReportDrawerLayout.AllowCustomization = False
        Me.ReportDrawerLayout.AutoScroll = False
        Me.ReportDrawerLayout.AutoSize = True
        Me.ReportDrawerLayout.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ReportDrawerLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerLayout.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDrawerLayout.Size = New System.Drawing.Size(360, 337)
        Me.ReportDrawerViewport.Name = "ReportDrawerViewport"
        Me.ReportDrawerViewport.AutoScroll = True
        Me.ReportDrawerViewport.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ReportDrawerViewport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportDrawerViewport.Size = New System.Drawing.Size(368, 337)
        Me.ReportDrawerViewport.Controls.Add(Me.ReportDrawerLayout)
        Me.ReportDrawerTitle.Name = "ReportDrawerTitle"
        Me.ReportDrawerTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Default
        Me.ReportDrawerTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.ReportDrawerTitle.Appearance.Options.UseFont = True
        Me.ReportDrawerTitle.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.ReportDrawerTitle.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerTitle.Padding = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerTitle.Text = "فلاتر التقرير"
        Me.ReportDrawerTitle.Appearance.Options.UseTextOptions = True
        Me.ReportDrawerTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ReportDrawerTitle.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnPinReportFilters.Name = "BtnPinReportFilters"
        Me.BtnPinReportFilters.Text = ""
        Me.BtnPinReportFilters.AccessibleName = "تثبيت لوحة الفلاتر"
        Me.BtnPinReportFilters.ToolTip = "إبقاء لوحة الفلاتر مفتوحة عند النقر خارجها"
        Me.BtnPinReportFilters.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnPinReportFilters.Margin = New System.Windows.Forms.Padding(6, 2, 0, 2)
        Me.BtnPinReportFilters.Size = New System.Drawing.Size(28, 28)
        Me.BtnPinReportFilters.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPinReportFilters.ImageOptions.SvgImage = CType(resources.GetObject("ReportPinImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPinReportFilters.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.BtnPinReportFilters.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnPinReportFilters.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.None
        Me.BtnPinReportFilters.ImageOptions.ImageToTextIndent = 0
        Me.ReportDrawerHeaderLayout.Name = "ReportDrawerHeaderLayout"
        Me.ReportDrawerHeaderLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportDrawerHeaderLayout.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerHeaderLayout.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.ReportDrawerHeaderLayout.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportDrawerHeaderLayout.ColumnCount = 3
        Me.ReportDrawerHeaderLayout.RowCount = 1
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.ReportDrawerHeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportDrawerHeaderLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportDrawerHeaderLayout.Controls.Add(Me.ReportDrawerTitle, 0, 0)
        Me.ReportDrawerHeaderLayout.Controls.Add(Me.BtnPinReportFilters, 1, 0)
        Me.ReportDrawerHeader.Name = "ReportDrawerHeader"
        Me.ReportDrawerHeader.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportDrawerHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReportDrawerHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.ReportDrawerHeader.Size = New System.Drawing.Size(368, 32)
        Me.ReportDrawerHeader.Controls.Add(Me.ReportDrawerHeaderLayout)
        Me.ReportFilterDrawer.Name = "ReportFilterDrawer"
        Me.ReportFilterDrawer.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportFilterDrawer.Dock = System.Windows.Forms.DockStyle.Left
        Me.ReportFilterDrawer.Size = New System.Drawing.Size(384, 384)
        Me.ReportFilterDrawer.Padding = New System.Windows.Forms.Padding(8, 8, 8, 8)
        Me.ReportFilterDrawer.Visible = False
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerViewport)
        Me.ReportFilterDrawer.Controls.Add(Me.ReportDrawerHeader)
        Me.ReportResultsHost.Name = "ReportResultsHost"
        Me.ReportResultsHost.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReportResultsHost.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReportResultsHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportResultsHost.Size = New System.Drawing.Size(840, 400)
        Me.ReportResultsHost.Padding = New System.Windows.Forms.Padding(16, 16, 16, 16)
        Me.ReportResultsHost.Controls.Add(Me.GroupStatement)
        Me.GroupStatement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupStatement.Visible = True
        Me.ReportResultsHost.Controls.Add(Me.ReportFilterDrawer)
        Me.GroupFilter.Visible = False
        Me.GroupFilter.Dock = System.Windows.Forms.DockStyle.None
        Me.GroupFilter.Size = New System.Drawing.Size(1, 1)
        Me.Controls.Add(Me.ReportFilterLayout)
        Me.Controls.Add(Me.ReportResultsHost)
        Me.Controls.SetChildIndex(Me.ReportFilterLayout, 1)
        Me.Controls.SetChildIndex(Me.ReportResultsHost, 0)
        Me.PanelBottom.SendToBack()
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.KeyPreview = True
        CType(Me.ReportLayoutPeriodTo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutPeriodFrom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutWorkerName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerSpace, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerLayout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportDrawerHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterDrawer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportResultsHost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportLayoutFilterButton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportQuickFilters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterRoot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReportFilterLayout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReportDrawerViewport.ResumeLayout(False)
        Me.ReportDrawerHeader.ResumeLayout(False)
        Me.ReportFilterDrawer.ResumeLayout(False)
        Me.ReportResultsHost.ResumeLayout(False)
        Me.ReportDrawerLayout.ResumeLayout(False)
        Me.ReportDrawerLayout.PerformLayout()
        Me.ReportFilterLayout.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents GroupFilter As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LblWorkerName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WorkerName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents WorkerID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblPeriodFrom As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PeriodFrom As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LblPeriodTo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PeriodTo As DevExpress.XtraEditors.DateEdit
    Friend WithEvents GroupStatement As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GridControlStatement As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewStatement As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colFatoraID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSheetID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colQaidID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colJournalSheetID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSourceKind As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInvoiceDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInvoiceNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colServiceName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEdges As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colQuantity As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUnit As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colNetServiceAmount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWageRate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWageAmount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PanelBottom As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnSearch As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAccount As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDailyWage As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LblTotal As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReportFilterLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportFilterRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportQuickFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportLayoutFilterButton As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportAdvancedSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReportLayoutSummary As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents BtnReportFilters As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ReportResultsHost As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportFilterDrawer As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportDrawerHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportDrawerHeaderLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ReportDrawerTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnPinReportFilters As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ReportDrawerViewport As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents ReportDrawerLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportDrawerRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportDrawerSpace As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents ReportLayoutWorkerName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutPeriodFrom As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutPeriodTo As DevExpress.XtraLayout.LayoutControlItem
End Class
