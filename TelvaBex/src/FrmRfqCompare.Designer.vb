<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmRfqCompare
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmRfqCompare))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.SuppliersGroup = New DevExpress.XtraEditors.GroupControl()
        Me.SuppliersGrid = New DevExpress.XtraGrid.GridControl()
        Me.SuppliersView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colSupplierName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSupplierLead = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSupplierTerms = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSupplierValid = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSupplierNote = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSupplierPriced = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.LeadDaysEditor = New DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit()
        Me.ValidUntilEditor = New DevExpress.XtraEditors.Repository.RepositoryItemDateEdit()
        Me.LinesGroup = New DevExpress.XtraEditors.GroupControl()
        Me.LinesGrid = New DevExpress.XtraGrid.GridControl()
        Me.LinesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colLineItem = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineUnit = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineQty = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineRequestPrice = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineLastPrice = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineAverageCost = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineLastSupplier = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineAgreed = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLineChosen = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ChosenEditor = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.PriceEditor = New DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnAddSupplier = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRemoveSupplier = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSaveQuotes = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCheapest = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOneSupplier = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnGenerate = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRfqRequest = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClose = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.SuppliersGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuppliersGroup.SuspendLayout()
        CType(Me.SuppliersGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SuppliersView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LeadDaysEditor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ValidUntilEditor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ValidUntilEditor.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LinesGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LinesGroup.SuspendLayout()
        CType(Me.LinesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LinesView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChosenEditor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PriceEditor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.AutoSizeMode = CType(1, DevExpress.XtraEditors.LabelAutoSizeMode)
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "عروض الموردين والمقارنة"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.AutoSizeMode = CType(1, DevExpress.XtraEditors.LabelAutoSizeMode)
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "أضف الموردين المرشحين وسجّل سعر كل مورد لكل صنف، ثم اختر مورد كل سطر وولّد أوامر" & _
    " الشراء. الأرخص لكل سطر والأسرع توريدًا ملوّنان."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'SuppliersGroup
        '
        Me.SuppliersGroup.Name = "SuppliersGroup"
        Me.SuppliersGroup.Text = "الموردون المرشحون وشروط عروضهم"
        Me.SuppliersGroup.Padding = New System.Windows.Forms.Padding(2)
        Me.SuppliersGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.SuppliersGroup.AppearanceCaption.Options.UseFont = True
        Me.SuppliersGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.SuppliersGroup.Height = 190
        '
        'SuppliersGrid
        '
        Me.SuppliersGrid.Name = "SuppliersGrid"
        Me.SuppliersGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SuppliersGrid.MainView = Me.SuppliersView
        Me.SuppliersGrid.ViewCollection.Add(Me.SuppliersView)
        Me.SuppliersGrid.RepositoryItems.Add(Me.LeadDaysEditor)
        Me.SuppliersGrid.RepositoryItems.Add(Me.ValidUntilEditor)
        '
        'SuppliersView
        '
        Me.SuppliersView.Name = "SuppliersView"
        Me.SuppliersView.GridControl = Me.SuppliersGrid
        Me.SuppliersView.OptionsView.ShowGroupPanel = False
        Me.SuppliersView.OptionsView.ShowIndicator = False
        Me.SuppliersView.OptionsView.ColumnAutoWidth = True
        Me.SuppliersView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.SuppliersView.OptionsCustomization.AllowGroup = False
        Me.SuppliersView.RowHeight = 26
        '
        'LeadDaysEditor
        '
        Me.LeadDaysEditor.Name = "LeadDaysEditor"
        Me.LeadDaysEditor.IsFloatValue = False
        Me.LeadDaysEditor.MinValue = 0D
        Me.LeadDaysEditor.MaxValue = 3650D
        Me.LeadDaysEditor.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        '
        'ValidUntilEditor
        '
        Me.ValidUntilEditor.Name = "ValidUntilEditor"
        Me.ValidUntilEditor.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.ValidUntilEditor.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ValidUntilEditor.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.ValidUntilEditor.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ValidUntilEditor.EditFormat.FormatString = "yyyy-MM-dd"
        '
        'colSupplierName
        '
        Me.colSupplierName.Name = "colSupplierName"
        Me.colSupplierName.FieldName = "SupplierName"
        Me.colSupplierName.Caption = "المورد"
        Me.colSupplierName.AppearanceCell.Options.UseTextOptions = True
        Me.colSupplierName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSupplierName.AppearanceHeader.Options.UseTextOptions = True
        Me.colSupplierName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSupplierName.OptionsColumn.AllowEdit = False
        Me.colSupplierName.Visible = True
        Me.colSupplierName.VisibleIndex = 0
        Me.colSupplierName.Width = 240
        Me.colSupplierName.MinWidth = 160
        '
        'colSupplierLead
        '
        Me.colSupplierLead.Name = "colSupplierLead"
        Me.colSupplierLead.FieldName = "LeadDays"
        Me.colSupplierLead.Caption = "مدة التوريد (أيام)"
        Me.colSupplierLead.AppearanceCell.Options.UseTextOptions = True
        Me.colSupplierLead.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSupplierLead.AppearanceHeader.Options.UseTextOptions = True
        Me.colSupplierLead.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSupplierLead.ColumnEdit = Me.LeadDaysEditor
        Me.colSupplierLead.Visible = True
        Me.colSupplierLead.VisibleIndex = 1
        Me.colSupplierLead.Width = 110
        Me.colSupplierLead.MinWidth = 100
        '
        'colSupplierTerms
        '
        Me.colSupplierTerms.Name = "colSupplierTerms"
        Me.colSupplierTerms.FieldName = "PaymentTerms"
        Me.colSupplierTerms.Caption = "شروط الدفع"
        Me.colSupplierTerms.AppearanceCell.Options.UseTextOptions = True
        Me.colSupplierTerms.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSupplierTerms.AppearanceHeader.Options.UseTextOptions = True
        Me.colSupplierTerms.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSupplierTerms.Visible = True
        Me.colSupplierTerms.VisibleIndex = 2
        Me.colSupplierTerms.Width = 160
        Me.colSupplierTerms.MinWidth = 120
        '
        'colSupplierValid
        '
        Me.colSupplierValid.Name = "colSupplierValid"
        Me.colSupplierValid.FieldName = "ValidUntil"
        Me.colSupplierValid.Caption = "صالح حتى"
        Me.colSupplierValid.AppearanceCell.Options.UseTextOptions = True
        Me.colSupplierValid.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSupplierValid.AppearanceHeader.Options.UseTextOptions = True
        Me.colSupplierValid.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSupplierValid.ColumnEdit = Me.ValidUntilEditor
        Me.colSupplierValid.Visible = True
        Me.colSupplierValid.VisibleIndex = 3
        Me.colSupplierValid.Width = 110
        Me.colSupplierValid.MinWidth = 100
        '
        'colSupplierNote
        '
        Me.colSupplierNote.Name = "colSupplierNote"
        Me.colSupplierNote.FieldName = "Note"
        Me.colSupplierNote.Caption = "ملاحظة"
        Me.colSupplierNote.AppearanceCell.Options.UseTextOptions = True
        Me.colSupplierNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSupplierNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colSupplierNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSupplierNote.Visible = True
        Me.colSupplierNote.VisibleIndex = 4
        Me.colSupplierNote.Width = 200
        Me.colSupplierNote.MinWidth = 120
        '
        'colSupplierPriced
        '
        Me.colSupplierPriced.Name = "colSupplierPriced"
        Me.colSupplierPriced.FieldName = "PricedLines"
        Me.colSupplierPriced.Caption = "أصناف مسعّرة"
        Me.colSupplierPriced.AppearanceCell.Options.UseTextOptions = True
        Me.colSupplierPriced.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSupplierPriced.AppearanceHeader.Options.UseTextOptions = True
        Me.colSupplierPriced.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSupplierPriced.OptionsColumn.AllowEdit = False
        Me.colSupplierPriced.Visible = True
        Me.colSupplierPriced.VisibleIndex = 5
        Me.colSupplierPriced.Width = 100
        Me.colSupplierPriced.MinWidth = 90
        '
        'SuppliersView
        '
        Me.SuppliersView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colSupplierName, Me.colSupplierLead, Me.colSupplierTerms, Me.colSupplierValid, Me.colSupplierNote, Me.colSupplierPriced})
        '
        'SuppliersGroup
        '
        Me.SuppliersGroup.Controls.Add(Me.SuppliersGrid)
        '
        'LinesGroup
        '
        Me.LinesGroup.Name = "LinesGroup"
        Me.LinesGroup.Text = "المقارنة: صف لكل صنف وعمود لكل مورد"
        Me.LinesGroup.Padding = New System.Windows.Forms.Padding(2)
        Me.LinesGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.LinesGroup.AppearanceCaption.Options.UseFont = True
        Me.LinesGroup.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'LinesGrid
        '
        Me.LinesGrid.Name = "LinesGrid"
        Me.LinesGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LinesGrid.MainView = Me.LinesView
        Me.LinesGrid.ViewCollection.Add(Me.LinesView)
        Me.LinesGrid.RepositoryItems.Add(Me.ChosenEditor)
        Me.LinesGrid.RepositoryItems.Add(Me.PriceEditor)
        '
        'LinesView
        '
        Me.LinesView.Name = "LinesView"
        Me.LinesView.GridControl = Me.LinesGrid
        Me.LinesView.OptionsView.ShowGroupPanel = False
        Me.LinesView.OptionsView.ShowIndicator = False
        Me.LinesView.OptionsView.ColumnAutoWidth = True
        Me.LinesView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.LinesView.OptionsCustomization.AllowGroup = False
        Me.LinesView.RowHeight = 26
        Me.LinesView.ColumnPanelRowHeight = 40
        '
        'colLineItem
        '
        Me.colLineItem.Name = "colLineItem"
        Me.colLineItem.FieldName = "ItemName"
        Me.colLineItem.Caption = "الصنف"
        Me.colLineItem.AppearanceCell.Options.UseTextOptions = True
        Me.colLineItem.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineItem.AppearanceHeader.Options.UseTextOptions = True
        Me.colLineItem.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineItem.OptionsColumn.AllowEdit = False
        Me.colLineItem.Visible = True
        Me.colLineItem.VisibleIndex = 0
        Me.colLineItem.Width = 210
        Me.colLineItem.MinWidth = 140
        '
        'colLineUnit
        '
        Me.colLineUnit.Name = "colLineUnit"
        Me.colLineUnit.FieldName = "UnitName"
        Me.colLineUnit.Caption = "الوحدة"
        Me.colLineUnit.AppearanceCell.Options.UseTextOptions = True
        Me.colLineUnit.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineUnit.AppearanceHeader.Options.UseTextOptions = True
        Me.colLineUnit.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineUnit.OptionsColumn.AllowEdit = False
        Me.colLineUnit.Visible = True
        Me.colLineUnit.VisibleIndex = 1
        Me.colLineUnit.Width = 80
        Me.colLineUnit.MinWidth = 60
        '
        'colLineQty
        '
        Me.colLineQty.Name = "colLineQty"
        Me.colLineQty.FieldName = "Qty"
        Me.colLineQty.Caption = "الكمية"
        Me.colLineQty.AppearanceCell.Options.UseTextOptions = True
        Me.colLineQty.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineQty.AppearanceHeader.Options.UseTextOptions = True
        Me.colLineQty.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineQty.OptionsColumn.AllowEdit = False
        Me.colLineQty.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colLineQty.DisplayFormat.FormatString = "n3"
        Me.colLineQty.Visible = True
        Me.colLineQty.VisibleIndex = 2
        Me.colLineQty.Width = 80
        Me.colLineQty.MinWidth = 60
        '
        'colLineRequestPrice
        '
        Me.colLineRequestPrice.Name = "colLineRequestPrice"
        Me.colLineRequestPrice.FieldName = "RequestPrice"
        Me.colLineRequestPrice.Caption = "سعر الطلب"
        Me.colLineRequestPrice.AppearanceCell.Options.UseTextOptions = True
        Me.colLineRequestPrice.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineRequestPrice.AppearanceHeader.Options.UseTextOptions = True
        Me.colLineRequestPrice.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineRequestPrice.OptionsColumn.AllowEdit = False
        Me.colLineRequestPrice.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colLineRequestPrice.DisplayFormat.FormatString = "n3"
        Me.colLineRequestPrice.Visible = True
        Me.colLineRequestPrice.VisibleIndex = 3
        Me.colLineRequestPrice.Width = 90
        Me.colLineRequestPrice.MinWidth = 70
        '
        'colLineLastPrice
        '
        Me.colLineLastPrice.Name = "colLineLastPrice"
        Me.colLineLastPrice.FieldName = "LastPrice"
        Me.colLineLastPrice.Caption = "آخر سعر شراء"
        Me.colLineLastPrice.AppearanceCell.Options.UseTextOptions = True
        Me.colLineLastPrice.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineLastPrice.AppearanceHeader.Options.UseTextOptions = True
        Me.colLineLastPrice.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineLastPrice.OptionsColumn.AllowEdit = False
        Me.colLineLastPrice.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colLineLastPrice.DisplayFormat.FormatString = "n3"
        Me.colLineLastPrice.Visible = True
        Me.colLineLastPrice.VisibleIndex = 4
        Me.colLineLastPrice.Width = 100
        Me.colLineLastPrice.MinWidth = 80
        '
        'colLineAverageCost
        '
        Me.colLineAverageCost.Name = "colLineAverageCost"
        Me.colLineAverageCost.FieldName = "AverageCost"
        Me.colLineAverageCost.Caption = "متوسط التكلفة"
        Me.colLineAverageCost.AppearanceCell.Options.UseTextOptions = True
        Me.colLineAverageCost.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineAverageCost.AppearanceHeader.Options.UseTextOptions = True
        Me.colLineAverageCost.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineAverageCost.OptionsColumn.AllowEdit = False
        Me.colLineAverageCost.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colLineAverageCost.DisplayFormat.FormatString = "n3"
        Me.colLineAverageCost.Visible = True
        Me.colLineAverageCost.VisibleIndex = 5
        Me.colLineAverageCost.Width = 100
        Me.colLineAverageCost.MinWidth = 80
        '
        'colLineLastSupplier
        '
        Me.colLineLastSupplier.Name = "colLineLastSupplier"
        Me.colLineLastSupplier.FieldName = "LastSupplier"
        Me.colLineLastSupplier.Caption = "آخر مورد"
        Me.colLineLastSupplier.AppearanceCell.Options.UseTextOptions = True
        Me.colLineLastSupplier.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineLastSupplier.AppearanceHeader.Options.UseTextOptions = True
        Me.colLineLastSupplier.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineLastSupplier.OptionsColumn.AllowEdit = False
        Me.colLineLastSupplier.Visible = True
        Me.colLineLastSupplier.VisibleIndex = 6
        Me.colLineLastSupplier.Width = 140
        Me.colLineLastSupplier.MinWidth = 100
        '
        'colLineAgreed
        '
        Me.colLineAgreed.Name = "colLineAgreed"
        Me.colLineAgreed.FieldName = "AgreedPrice"
        Me.colLineAgreed.Caption = "السعر المتفق"
        Me.colLineAgreed.AppearanceCell.Options.UseTextOptions = True
        Me.colLineAgreed.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineAgreed.AppearanceHeader.Options.UseTextOptions = True
        Me.colLineAgreed.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineAgreed.OptionsColumn.AllowEdit = False
        Me.colLineAgreed.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colLineAgreed.DisplayFormat.FormatString = "n3"
        Me.colLineAgreed.Visible = True
        Me.colLineAgreed.VisibleIndex = 7
        Me.colLineAgreed.Width = 100
        Me.colLineAgreed.MinWidth = 80
        '
        'colLineChosen
        '
        Me.colLineChosen.Name = "colLineChosen"
        Me.colLineChosen.FieldName = "ChosenID"
        Me.colLineChosen.Caption = "المورد المختار"
        Me.colLineChosen.AppearanceCell.Options.UseTextOptions = True
        Me.colLineChosen.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineChosen.AppearanceHeader.Options.UseTextOptions = True
        Me.colLineChosen.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLineChosen.ColumnEdit = Me.ChosenEditor
        Me.colLineChosen.Visible = True
        Me.colLineChosen.VisibleIndex = 8
        Me.colLineChosen.Width = 170
        Me.colLineChosen.MinWidth = 120
        '
        'LinesView
        '
        Me.LinesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colLineItem, Me.colLineUnit, Me.colLineQty, Me.colLineRequestPrice, Me.colLineLastPrice, Me.colLineAverageCost, Me.colLineLastSupplier, Me.colLineAgreed, Me.colLineChosen})
        '
        'LinesGroup
        '
        Me.LinesGroup.Controls.Add(Me.LinesGrid)
        '
        'ChosenEditor
        '
        Me.ChosenEditor.Name = "ChosenEditor"
        Me.ChosenEditor.DisplayMember = "SupplierName"
        Me.ChosenEditor.ValueMember = "SupplierTreeID"
        Me.ChosenEditor.ShowHeader = False
        Me.ChosenEditor.ShowFooter = False
        Me.ChosenEditor.NullText = "بلا مورد"
        Me.ChosenEditor.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ChosenEditor.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("SupplierName", "المورد"))
        Me.ChosenEditor.Buttons.Clear()
        Me.ChosenEditor.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines)))
        Me.ChosenEditor.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines)))
        '
        'PriceEditor
        '
        Me.PriceEditor.Name = "PriceEditor"
        Me.PriceEditor.MinValue = 0D
        Me.PriceEditor.MaxValue = 999999999D
        Me.PriceEditor.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.PriceEditor.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.PriceEditor.DisplayFormat.FormatString = "n3"
        Me.PriceEditor.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.PriceEditor.EditFormat.FormatString = "n3"
        '
        'Body
        '
        Me.Body.Controls.Add(Me.LinesGroup)
        Me.Body.Controls.Add(Me.SuppliersGroup)
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.Commands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Commands.WrapContents = False
        Me.Commands.Controls.Add(Me.BtnGenerate)
        Me.Commands.Controls.Add(Me.BtnCheapest)
        Me.Commands.Controls.Add(Me.BtnOneSupplier)
        Me.Commands.Controls.Add(Me.BtnSaveQuotes)
        Me.Commands.Controls.Add(Me.BtnAddSupplier)
        Me.Commands.Controls.Add(Me.BtnRemoveSupplier)
        Me.Commands.Controls.Add(Me.BtnRfqRequest)
        Me.Commands.Controls.Add(Me.BtnClose)
        '
        'BtnAddSupplier
        '
        Me.BtnAddSupplier.Name = "BtnAddSupplier"
        Me.BtnAddSupplier.AccessibleName = "إضافة مورد"
        Me.BtnAddSupplier.Text = "إضافة مورد"
        Me.BtnAddSupplier.ToolTip = "إضافة مورد مرشح لهذا الطلب"
        Me.BtnAddSupplier.Size = New System.Drawing.Size(132, 41)
        Me.BtnAddSupplier.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnAddSupplier.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAddSupplier.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnAddSupplier.Appearance.Options.UseFont = True
        Me.BtnAddSupplier.ImageOptions.SvgImage = CType(resources.GetObject("BtnAddSupplier.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnAddSupplier.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnAddSupplier.ImageOptions.Location = CType(3, DevExpress.XtraEditors.ImageLocation)
        '
        'BtnRemoveSupplier
        '
        Me.BtnRemoveSupplier.Name = "BtnRemoveSupplier"
        Me.BtnRemoveSupplier.AccessibleName = "حذف مورد"
        Me.BtnRemoveSupplier.Text = "حذف مورد"
        Me.BtnRemoveSupplier.ToolTip = "حذف المورد المحدد وعرضه من الطلب"
        Me.BtnRemoveSupplier.Size = New System.Drawing.Size(132, 41)
        Me.BtnRemoveSupplier.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnRemoveSupplier.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRemoveSupplier.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnRemoveSupplier.Appearance.Options.UseFont = True
        Me.BtnRemoveSupplier.ImageOptions.SvgImage = CType(resources.GetObject("BtnRemoveSupplier.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnRemoveSupplier.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnRemoveSupplier.ImageOptions.Location = CType(3, DevExpress.XtraEditors.ImageLocation)
        '
        'BtnSaveQuotes
        '
        Me.BtnSaveQuotes.Name = "BtnSaveQuotes"
        Me.BtnSaveQuotes.AccessibleName = "حفظ العروض"
        Me.BtnSaveQuotes.Text = "حفظ العروض"
        Me.BtnSaveQuotes.ToolTip = "حفظ أسعار الموردين وشروطهم (F10)"
        Me.BtnSaveQuotes.Size = New System.Drawing.Size(132, 41)
        Me.BtnSaveQuotes.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnSaveQuotes.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSaveQuotes.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnSaveQuotes.Appearance.Options.UseFont = True
        Me.BtnSaveQuotes.ImageOptions.SvgImage = CType(resources.GetObject("BtnSaveQuotes.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSaveQuotes.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnSaveQuotes.ImageOptions.Location = CType(3, DevExpress.XtraEditors.ImageLocation)
        '
        'BtnCheapest
        '
        Me.BtnCheapest.Name = "BtnCheapest"
        Me.BtnCheapest.AccessibleName = "الأرخص لكل سطر"
        Me.BtnCheapest.Text = "الأرخص لكل سطر"
        Me.BtnCheapest.ToolTip = "اختيار المورد الأرخص لكل صنف (عند التعادل الأسرع توريدًا)"
        Me.BtnCheapest.Size = New System.Drawing.Size(132, 41)
        Me.BtnCheapest.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnCheapest.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCheapest.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnCheapest.Appearance.Options.UseFont = True
        Me.BtnCheapest.ImageOptions.SvgImage = CType(resources.GetObject("BtnCheapest.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnCheapest.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnCheapest.ImageOptions.Location = CType(3, DevExpress.XtraEditors.ImageLocation)
        '
        'BtnOneSupplier
        '
        Me.BtnOneSupplier.Name = "BtnOneSupplier"
        Me.BtnOneSupplier.AccessibleName = "مورد واحد"
        Me.BtnOneSupplier.Text = "مورد واحد"
        Me.BtnOneSupplier.ToolTip = "اختيار مورد واحد لكل الأصناف"
        Me.BtnOneSupplier.Size = New System.Drawing.Size(132, 41)
        Me.BtnOneSupplier.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnOneSupplier.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnOneSupplier.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnOneSupplier.Appearance.Options.UseFont = True
        Me.BtnOneSupplier.ImageOptions.SvgImage = CType(resources.GetObject("BtnOneSupplier.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnOneSupplier.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnOneSupplier.ImageOptions.Location = CType(3, DevExpress.XtraEditors.ImageLocation)
        '
        'BtnGenerate
        '
        Me.BtnGenerate.Name = "BtnGenerate"
        Me.BtnGenerate.AccessibleName = "توليد الأوامر"
        Me.BtnGenerate.Text = "توليد الأوامر"
        Me.BtnGenerate.ToolTip = "توليد أمر شراء معلّق لكل مورد مختار بأصنافه وأسعار عرضه"
        Me.BtnGenerate.Size = New System.Drawing.Size(132, 41)
        Me.BtnGenerate.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnGenerate.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnGenerate.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnGenerate.Appearance.Options.UseFont = True
        Me.BtnGenerate.ImageOptions.SvgImage = CType(resources.GetObject("BtnGenerate.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnGenerate.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnGenerate.ImageOptions.Location = CType(3, DevExpress.XtraEditors.ImageLocation)
        '
        'BtnRfqRequest
        '
        Me.BtnRfqRequest.Name = "BtnRfqRequest"
        Me.BtnRfqRequest.AccessibleName = "طلب عرض للمورد"
        Me.BtnRfqRequest.Text = "طلب عرض للمورد"
        Me.BtnRfqRequest.ToolTip = "طلب عرض أسعار للمورد المحدد بأصناف الطلب وكمياتها بلا أسعار: معاينة للطباعة أو ا" & _
    "لإرسال بواتساب"
        Me.BtnRfqRequest.Size = New System.Drawing.Size(132, 41)
        Me.BtnRfqRequest.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnRfqRequest.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRfqRequest.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnRfqRequest.Appearance.Options.UseFont = True
        Me.BtnRfqRequest.ImageOptions.SvgImage = CType(resources.GetObject("BtnRfqRequest.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnRfqRequest.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnRfqRequest.ImageOptions.Location = CType(3, DevExpress.XtraEditors.ImageLocation)
        '
        'BtnClose
        '
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.AccessibleName = "إغلاق"
        Me.BtnClose.Text = "إغلاق"
        Me.BtnClose.ToolTip = "إغلاق النافذة"
        Me.BtnClose.Size = New System.Drawing.Size(132, 41)
        Me.BtnClose.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnClose.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClose.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnClose.Appearance.Options.UseFont = True
        Me.BtnClose.ImageOptions.SvgImage = CType(resources.GetObject("BtnClose.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnClose.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnClose.ImageOptions.Location = CType(3, DevExpress.XtraEditors.ImageLocation)
        '
        'StatusLabel
        '
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.AutoSizeMode = CType(1, DevExpress.XtraEditors.LabelAutoSizeMode)
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "أضف موردًا ثم سجّل أسعاره في عمود اسمه."
        '
        'FrmRfqCompare
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1180, 680)
        Me.MinimumSize = New System.Drawing.Size(1100, 560)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmRfqCompare"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "المشتريات | عروض الموردين والمقارنة"
        CType(Me.PriceEditor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChosenEditor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LinesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LinesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LinesGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LinesGroup.ResumeLayout(False)
        CType(Me.ValidUntilEditor.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ValidUntilEditor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LeadDaysEditor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SuppliersView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SuppliersGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SuppliersGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SuppliersGroup.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As Panel
    Friend WithEvents SuppliersGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents SuppliersGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents SuppliersView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colSupplierName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSupplierLead As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSupplierTerms As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSupplierValid As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSupplierNote As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSupplierPriced As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents LeadDaysEditor As DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit
    Friend WithEvents ValidUntilEditor As DevExpress.XtraEditors.Repository.RepositoryItemDateEdit
    Friend WithEvents LinesGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LinesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents LinesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colLineItem As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineUnit As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineQty As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineRequestPrice As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineLastPrice As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineAverageCost As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineLastSupplier As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineAgreed As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineChosen As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ChosenEditor As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents PriceEditor As DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents BtnAddSupplier As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRemoveSupplier As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSaveQuotes As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCheapest As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOneSupplier As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnGenerate As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRfqRequest As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
